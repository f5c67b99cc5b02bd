' Rebuilds and inspects the PCI comparison rows of a GL card. The rebuild action deletes the
' selected header's existing PCI rows, groups its card rows by customer, partner type and connect
' info, and writes one comparison row per group with the card balance, the PCI balance summed by
' raw SQL, and their difference. The other actions act on selected comparison rows, opening PCI
' details, GL details or attachments for the same customer and key values, or reconfiguring PCI
' for each selection. The InitWork, DoWork and FinalWork events report progress around the long
' loops.
Imports Microsoft.VisualBasic
Imports System
Imports System.Linq
Imports System.Windows.Forms
Imports DevExpress.Data.Filtering
Imports DevExpress.Utils
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Editors

Partial Public Class GLCardVC
    Inherits ViewController

    Private Sub aGLCardsQueryPCI_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aGLCardsQueryPCI.Execute
        ' Only the first selected object is used, and TryCast yields Nothing when it is not a
        ' header, which the check below handles.
        Dim zHeader As GLCardsHeader = TryCast(View.SelectedObjects(0), GLCardsHeader)
        Dim zObjectSpace As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)

        Dim zUOW As New UnitOfWork(zObjectSpace.Session.DataLayer)
        ' A separate unit of work serves the per-group SUM queries, so they run outside the
        ' session that is deleting and creating rows.
        Dim zUOW_SubQuery As New UnitOfWork(zObjectSpace.Session.DataLayer)

        If zHeader Is Nothing Then
            Return
        End If

        ' The header is reloaded into zUOW so the deletion and the new rows below all belong to
        ' one session.
        zHeader = zUOW.GetObjectByKey(Of GLCardsHeader)(zHeader.Oid)

        ' Old comparison rows are removed and committed first, so rerunning the action replaces
        ' them instead of adding a second set.
        zUOW.Delete(zHeader.GLCardsRowsPCI)
        zUOW.CommitChanges()

        ' Each group yields one result with the summed HUF debit and credit of the header's card
        ' rows for one customer, partner type and connect info.
        Dim zGLCardsRows_GroupPCI_Query = From _GLCardsRows As GLCardsRows In New XPQuery(Of GLCardsRows)(zUOW)
                                          Where _GLCardsRows.GLCardsHeader.Oid = zHeader.Oid
                                          Group _GLCardsRows By _GLCardsRows.GLRows.Customer,
                                               _GLCardsRows.GLRows.PartnerType,
                                               _GLCardsRows.GLRows.ConnectInfo
                                          Into g = Group
                                          Select Customers = Customer, PartnerType, ConnectInfo, DebitAmountHUF = g.Sum(Function(inv) inv.DebitAmountHUF), CreditAmountHUF = g.Sum(Function(inv) inv.CreditAmountHUF)

        ' The group count sets the progress range, and each group raises DoWork once.
        RaiseEvent InitWork(1, 1, zGLCardsRows_GroupPCI_Query.Count)

        For Each zRowsGroup In zGLCardsRows_GroupPCI_Query
            RaiseEvent DoWork()

            Dim zGLCardsRPCI As New GLCardsRowsPCI(zUOW)
            zGLCardsRPCI.GLCardsHeader = zHeader

            zGLCardsRPCI.Customers = zRowsGroup.Customers
            zGLCardsRPCI.PartnerType = zRowsGroup.PartnerType
            zGLCardsRPCI.ConnectInfo = zRowsGroup.ConnectInfo
            ' Rounding is away from zero, so 2500.5 is stored as 2501 and -2500.5 as -2501.
            zGLCardsRPCI.BallanceHUF_Card_Debit = Math.Round(zRowsGroup.DebitAmountHUF, 0, MidpointRounding.AwayFromZero)
            zGLCardsRPCI.BallanceHUF_Card_Credit = Math.Round(zRowsGroup.CreditAmountHUF, 0, MidpointRounding.AwayFromZero)

            'Szállítók esetében a TartozásHUF=KövetelésHUF-Tartozás
            If zRowsGroup.PartnerType = ePartnerType.ePayabels Then
                ' For payables the balance is credit minus debit: a debit of 1000.4 and a credit
                ' of 2500.5 round to 1000 and 2501, giving 1501.
                zGLCardsRPCI.BallanceHUF_Card = Math.Round(zRowsGroup.CreditAmountHUF, 0, MidpointRounding.AwayFromZero) - Math.Round(zRowsGroup.DebitAmountHUF, 0, MidpointRounding.AwayFromZero)
            Else
                zGLCardsRPCI.BallanceHUF_Card = Math.Round(zRowsGroup.DebitAmountHUF, 0, MidpointRounding.AwayFromZero) - Math.Round(zRowsGroup.CreditAmountHUF, 0, MidpointRounding.AwayFromZero)
            End If

            ' The PCI side uses the header's source and DateTo, so it covers the same customer key
            ' up to the card's closing date.
            zGLCardsRPCI.BallanceHUF_PCI = GetPCIBallance(zUOW_SubQuery, zHeader.CustomersFrom, zRowsGroup.Customers, zRowsGroup.PartnerType, zRowsGroup.ConnectInfo, zHeader.DateTo)
            ' Both sides are already whole numbers, so the difference is card minus PCI and is
            ' zero when they match.
            zGLCardsRPCI.DifferentHUF = Math.Round(zGLCardsRPCI.BallanceHUF_Card - zGLCardsRPCI.BallanceHUF_PCI, 0, MidpointRounding.AwayFromZero)

            ' Committing inside the loop saves each comparison row as soon as it is built.
            zUOW.CommitChanges()
        Next zRowsGroup
        RaiseEvent FinalWork()

        ' The refresh runs only when its action is enabled, so the list shows the newly created
        ' rows.
        If Frame.GetController(Of RefreshController).RefreshAction.Enabled Then
            Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        End If

    End Sub

    ''' <summary>
    ''' Returns the rounded sum of BallanceHUF in PCIDetail for one source, customer, partner type
    ''' and connect info, counting entries executed up to and including the close date.
    ''' </summary>
    Private Function GetPCIBallance(_uow As UnitOfWork, _CustomersFrom As CustomersFrom, _Customers As Customers, _PartnerType As ePartnerType, _ConnectInfo As String, _DateClose As Date) As Double
        Dim zSelect As String = ""
        Dim zSelectResultSet As DevExpress.Xpo.DB.SelectedData
        Dim zResultRow As DevExpress.Xpo.DB.SelectStatementResultRow
        Dim zValue As Double

        ' A group with no customer, or a header with no source, gets a PCI balance of 0, so its
        ' difference equals its card balance.
        If _Customers Is Nothing Then
            Return 0
        End If

        If _CustomersFrom Is Nothing Then
            Return 0
        End If

        Select Case GLOBAL_SQLType
            Case eSQLType.MSSQL, eSQLType.MySQL
                zSelect = " SELECT SUM(t1.BallanceHUF)"
                zSelect += " FROM PCIDetail t1"
                zSelect += " WHERE t1.PartnerType=" & _PartnerType
                zSelect += String.Format(" AND t1.CustomersFrom='{0}'", _CustomersFrom.Oid)
                zSelect += String.Format(" AND t1.Customers='{0}'", _Customers.Oid)
                ' A null connect info is compared as an empty string, and single quotes are
                ' doubled so the value stays one SQL literal.
                zSelect += String.Format(" AND t1.ConnectInfo='{0}'", If(_ConnectInfo, "").Replace("'", "''"))
                ' The bound is the day after the close date with a strict less-than. For a
                ' month-end close date this becomes the first day of the next month, so every
                ' entry on the close date is included whatever its time part.
                zSelect += String.Format(" AND t1.DateExecution<'{0}-{1}-{2}'", _DateClose.AddDays(1).Year, _DateClose.AddDays(1).Month, _DateClose.AddDays(1).Day)
            Case eSQLType.PostgreSQL

        End Select

        zSelectResultSet = _uow.ExecuteQuery(zSelect)
        zValue = 0
        If zSelectResultSet.ResultSet.Length > 0 Then
            ' The SUM query returns a single row, so the loop keeps its one aggregate value.
            For Each zResultRow In zSelectResultSet.ResultSet(0).Rows
                zValue = CDbl(zResultRow.Values(0))
            Next zResultRow
        End If

        Return Math.Round(zValue, 0, MidpointRounding.AwayFromZero)

    End Function


    ''' <summary>
    ''' Opens the PCI detail view for the selected comparison row's source, customer, partner type
    ''' and connect info, in a new object space.
    ''' </summary>
    Private Sub aViewPCIDGroup_GLCrads_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewPCIDGroup_GLCrads.Execute

        Dim zObjectSpace As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim currentObject As GLCardsRowsPCI = TryCast(View.SelectedObjects(0), GLCardsRowsPCI)

        ViewPDCI.ViewPDCIDetail(zObjectSpace, Application, e, currentObject.GLCardsHeader.CustomersFrom, currentObject.Customers, currentObject.PartnerType, currentObject.ConnectInfo)
    End Sub

    ''' <summary>
    ''' Opens the GL details for the same keys as the PCI detail action.
    ''' </summary>
    Private Sub aViewPCIDGroup_GLDetails_GLCards_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewPCIDGroup_GLDetails_GLCards.Execute

        Dim zObjectSpace As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim currentObject As GLCardsRowsPCI = TryCast(View.SelectedObjects(0), GLCardsRowsPCI)

        ViewPDCI.ViewGLDetails(zObjectSpace, Application, e, currentObject.GLCardsHeader.CustomersFrom, currentObject.Customers, currentObject.PartnerType, currentObject.ConnectInfo)

    End Sub

    ''' <summary>
    ''' Opens attachments for the row's source, customer and connect info, using the current view's
    ''' object space and frame.
    ''' </summary>
    Private Sub aViewAttachments_GLCards_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewAttachments_GLCards.Execute

        Dim zObjectSpace As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim currentObject As GLCardsRowsPCI = TryCast(View.SelectedObjects(0), GLCardsRowsPCI)

        ViewAttachments.ViewAttachments(os, Frame, currentObject.GLCardsHeader.CustomersFrom, currentObject.Customers, currentObject.ConnectInfo, "", Nothing)
    End Sub

    ''' <summary>
    ''' Reruns the PCI reconfiguration for every selected comparison row, sharing one unit of work
    ''' across all of them.
    ''' </summary>
    Private Sub aPCICheckDetail_GLCardsRowsPCI_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aPCICheckDetail_GLCardsRowsPCI.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim zUOW As New UnitOfWork(os.Session.DataLayer)
        Dim currentObject As GLCardsRowsPCI = TryCast(View.SelectedObjects(0), GLCardsRowsPCI)

        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
        ' The loop reassigns currentObject to each selected object in turn, so the first-selection
        ' value read above is replaced.
        For Each currentObject In View.SelectedObjects
            RaiseEvent DoWork()

            GLFunctions.ReconfigurePCI(zUOW, currentObject.GLCardsHeader.CustomersFrom, currentObject.Customers, currentObject.PartnerType, currentObject.ConnectInfo)
        Next

        RaiseEvent FinalWork()

    End Sub

End Class
