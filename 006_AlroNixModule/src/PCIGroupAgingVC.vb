' Rebuilds the PCIGroupAging table from PCIGroup records and lets the user open attachments or
' registry data for a chosen aging row. The generate action first deletes every existing aging row
' with dialect-specific SQL. It then loads the groups that have an invoice header or a registry
' header and creates one aging row per group. Each row's balance is split into due-date buckets,
' using the hold or bank-transfer rows when there are any and the group's own payment date
' otherwise. Progress is reported through the InitWork, DoWork and FinalWork events, and the view
' is refreshed at the end so the new rows appear.
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports System.ServiceModel
Imports Newtonsoft.Json
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports System
Imports System.Linq
Imports System.Xml.Serialization
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Data.Filtering

Partial Public Class PCIGroupAgingVC
    Inherits DevExpress.ExpressApp.ViewController

    Public Sub New()

        InitializeComponent()
        ' Wires the designer-created actions to this controller, so it must follow
        ' InitializeComponent, which builds the components container.
        RegisterActions(components)

    End Sub

    ''' <summary>
    ''' Raised once before the loop with minimum 1, step 1 and the number of groups as maximum, so a
    ''' listener can size a progress bar.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)

    ''' <summary>
    ''' Raised once per group, before that group's aging row is built.
    ''' </summary>
    Public Event DoWork()

    ''' <summary>
    ''' Raised after the loop, before the final commit and disposal.
    ''' </summary>
    Public Event FinalWork()

    Private Sub aGeneratePCIGroupAging_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGeneratePCIGroupAging.Execute

        ' Work goes through a new object space and a UnitOfWork on its data layer, not through the
        ' view's own object space, so the list only shows the new rows after the refresh at the
        ' end.
        Dim os As XPObjectSpace = Application.CreateObjectSpace()
        Dim uow As New DevExpress.Xpo.UnitOfWork(os.Session.DataLayer)

        Dim aging As PCIGroupAging
        Dim groupItem As PCIGroup

        Dim sql As String = ""

        ' The delete statement is chosen per database dialect; PostgreSQL needs the table name in
        ' double quotes to match its mixed-case identifier.
        Select Case GLOBAL_SQLType
            Case eSQLType.MySQL
                sql = "delete from PCIGroupAging"
            Case eSQLType.PostgreSQL
                sql = "delete from ""PCIGroupAging"""
            Case eSQLType.MSSQL
                sql = "delete from PCIGroupAging"
        End Select

        ' The table is cleared and committed before any new row is created, so repeated runs
        ' replace the previous result instead of adding to it.
        uow.ExecuteNonQuery(sql)
        uow.CommitChanges()

        ' Only groups with an invoice header or a registry header are loaded; a group with both is
        ' handled by the invoice branch below.
        Dim pcigroups As XPCollection(Of PCIGroup) = New XPCollection(Of PCIGroup)(uow, CriteriaOperator.Parse("isnull(InvoiceHeader)=False or isnull(RegistryHeader)=False"))

        RaiseEvent InitWork(1, 1, pcigroups.Count)

        For Each groupItem In pcigroups
            RaiseEvent DoWork()

            aging = New PCIGroupAging(uow)

            aging.PCIGroup = groupItem
            aging.CustomersFrom = groupItem.CustomersFrom
            aging.Customers = groupItem.Customers
            aging.PartnerType = groupItem.PartnerType
            aging.DateExecution = groupItem.DateExecution_Account
            aging.DatePayment = groupItem.DatePayment_Account
            aging.DateCreated = groupItem.DateCreated_Account
            aging.ConnectInfo = groupItem.ConnectInfo
            aging.CurrencyName = groupItem.CurrencyName_Account
            aging.AmountHUF_Account = groupItem.AmountHUF_Account
            ' Both hold totals start at zero because the loops below add to them with +=.
            aging.AmountHUF_Account_Hold = 0
            aging.AmountHUF_Account_Normal = 0
            aging.BallanceHUF = groupItem.BallanceHUF

            ' The comparison uses the current time as well as the date, so a payment date earlier
            ' today already counts as expired.
            If aging.DatePayment < Now Then
                aging.IsExpired = True
            Else
                aging.IsExpired = False
            End If

            If Not groupItem.InvoiceHeader Is Nothing Then 'Számlás partner
                ' Loads the hold rows that belong to this group's invoice header.
                Dim holds As XPCollection(Of InvoiceHold) = New XPCollection(Of InvoiceHold)(uow, CriteriaOperator.Parse("InvoiceHeader=?", groupItem.InvoiceHeader))

                ' Set to True as soon as one hold row exists; it decides whether buckets come from
                ' the hold rows or from the group's own payment date.
                Dim isroot As Boolean = False

                ' The first pass only sums AmountHUF by row type; rows whose type is neither Hold
                ' nor Normal add to neither total.
                For Each hold As InvoiceHold In holds 'Csak a hold soroknál számítok.
                    isroot = True

                    If hold.RowType = eHoldRowType.Hold Then
                        aging.AmountHUF_Account_Hold += hold.AmountHUF
                    End If
                    If hold.RowType = eHoldRowType.Normal Then
                        aging.AmountHUF_Account_Normal += hold.AmountHUF
                    End If

                Next

                If isroot Then 'Volt hold sor.

                    ' The second pass buckets each hold row by its own payment date, and rows in
                    ' the same bucket add up. For example, holds due in 10 and 20 days with HUF
                    ' balances 100 and 50 give F02_30HUF = 150.
                    For Each hold As InvoiceHold In holds
                        ' The day count is positive when the hold's payment date lies after now
                        ' and zero or negative when it is due or past.
                        Dim day As Long = DateDiff(DateInterval.Day, Now, hold.DatePayment)

                        ' A hold row due today (day 0) or already past due goes to the expired
                        ' bucket.
                        If (day >= 1) And (day <= 30) Then
                            ' Only rows with a positive HUF balance are counted, and the DEV
                            ' amount uses the same HUF test, so a row with a HUF balance of zero
                            ' or less adds nothing to either currency.
                            If hold.BallanceHUF > 0 Then
                                aging.F02_30HUF += hold.BallanceHUF
                            End If
                            If hold.BallanceHUF > 0 Then
                                aging.F02_30DEV += hold.BallanceDEV
                            End If

                        ElseIf (day >= 31) And (day <= 90) Then
                            If hold.BallanceHUF > 0 Then
                                aging.F03_90HUF += hold.BallanceHUF
                            End If
                            If hold.BallanceHUF > 0 Then
                                aging.F03_90DEV += hold.BallanceDEV
                            End If

                        ElseIf (day >= 91) And (day <= 365) Then
                            If hold.BallanceHUF > 0 Then
                                aging.F04_1YEARHUF += hold.BallanceHUF
                            End If
                            If hold.BallanceHUF > 0 Then
                                aging.F04_1YEARDEV += hold.BallanceDEV
                            End If

                        ElseIf (day >= 366) And (day <= 730) Then
                            If hold.BallanceHUF > 0 Then
                                aging.F05_2YEARHUF += hold.BallanceHUF
                            End If
                            If hold.BallanceHUF > 0 Then
                                aging.F05_2YEARDEV += hold.BallanceDEV
                            End If

                        ElseIf (day >= 731) And (day <= 1095) Then
                            If hold.BallanceHUF > 0 Then
                                aging.F06_3YEARHUF += hold.BallanceHUF
                            End If
                            If hold.BallanceHUF > 0 Then
                                aging.F06_3YEARDEV += hold.BallanceDEV
                            End If

                        ElseIf (day >= 1096) And (day <= 2190) Then
                            If hold.BallanceHUF > 0 Then
                                aging.F07_6YEARHUF += hold.BallanceHUF
                            End If
                            If hold.BallanceHUF > 0 Then
                                aging.F07_6YEARDEV += hold.BallanceDEV
                            End If

                        ElseIf (day > 2190) Then
                            If hold.BallanceHUF > 0 Then
                                aging.F08_6PLUSYEARHUF += hold.BallanceHUF
                            End If
                            If hold.BallanceHUF > 0 Then
                                aging.F08_6PLUSYEARDEV += hold.BallanceDEV
                            End If

                        ElseIf (day <= 0) Then
                            If hold.BallanceHUF > 0 Then
                                aging.F01_EXPIREDHUF += hold.BallanceHUF
                            End If
                            If hold.BallanceHUF > 0 Then
                                aging.F01_EXPIREDDEV += hold.BallanceDEV
                            End If

                        End If
                    Next
                End If

                If Not isroot Then 'Nincs hold sor.
                    ' With no hold rows, the whole group balance goes into the single bucket
                    ' chosen by the group's own payment date, assigned rather than added. Day 0
                    ' goes to the expired bucket here too.
                    Dim day As Long = DateDiff(DateInterval.Day, Now, aging.DatePayment)

                    If (day >= 1) And (day <= 30) Then
                        ' DEV comes from the group and HUF from the aging row, which was copied
                        ' from the group's BallanceHUF above, so both reflect the group totals.
                        aging.F02_30DEV = groupItem.BallanceDEV
                        aging.F02_30HUF = aging.BallanceHUF

                    ElseIf (day >= 31) And (day <= 90) Then
                        aging.F03_90DEV = groupItem.BallanceDEV
                        aging.F03_90HUF = aging.BallanceHUF

                    ElseIf (day >= 91) And (day <= 365) Then
                        aging.F04_1YEARDEV = groupItem.BallanceDEV
                        aging.F04_1YEARHUF = aging.BallanceHUF

                    ElseIf (day >= 366) And (day <= 730) Then
                        aging.F05_2YEARDEV = groupItem.BallanceDEV
                        aging.F05_2YEARHUF = aging.BallanceHUF

                    ElseIf (day >= 731) And (day <= 1095) Then
                        aging.F06_3YEARDEV = groupItem.BallanceDEV
                        aging.F06_3YEARHUF = aging.BallanceHUF

                    ElseIf (day >= 1096) And (day <= 2190) Then
                        aging.F07_6YEARDEV = groupItem.BallanceDEV
                        aging.F07_6YEARHUF = aging.BallanceHUF

                    ElseIf (day > 2190) Then
                        aging.F08_6PLUSYEARDEV = groupItem.BallanceDEV
                        aging.F08_6PLUSYEARHUF = aging.BallanceHUF

                    ElseIf (day <= 0) Then
                        aging.F01_EXPIREDDEV = groupItem.BallanceDEV
                        aging.F01_EXPIREDHUF = aging.BallanceHUF

                    End If

                End If

            ElseIf Not groupItem.RegistryHeader Is Nothing Then
                ' Registry groups are handled the same way as invoice groups, but against the
                ' bank-transfer rows of the registry header.
                Dim regholds As XPCollection(Of RegistryBankTransfer) = New XPCollection(Of RegistryBankTransfer)(uow, CriteriaOperator.Parse("RegistryHeader=?", groupItem.RegistryHeader))

                Dim isroot As Boolean = False

                ' As in the invoice branch, this pass only totals AmountHUF per row type and
                ' records whether any row exists.
                For Each hold As RegistryBankTransfer In regholds 'Csak a hold soroknál számítok.
                    isroot = True

                    If hold.RowType = eHoldRowType.Hold Then
                        aging.AmountHUF_Account_Hold += hold.AmountHUF
                    End If
                    If hold.RowType = eHoldRowType.Normal Then
                        aging.AmountHUF_Account_Normal += hold.AmountHUF
                    End If

                Next

                If isroot Then 'Volt hold sor.

                    ' Each bank-transfer row is bucketed by its own payment date, and only rows
                    ' with a positive HUF balance add to the HUF and DEV totals.
                    For Each hold As RegistryBankTransfer In regholds
                        ' The sign convention is the same as for invoice holds: positive means the
                        ' payment is still ahead.
                        Dim day As Long = DateDiff(DateInterval.Day, Now, hold.DatePayment)

                        If (day >= 1) And (day <= 30) Then
                            If hold.BallanceHUF > 0 Then
                                aging.F02_30HUF += hold.BallanceHUF
                            End If
                            If hold.BallanceHUF > 0 Then
                                aging.F02_30DEV += hold.BallanceDEV
                            End If

                        ElseIf (day >= 31) And (day <= 90) Then
                            If hold.BallanceHUF > 0 Then
                                aging.F03_90HUF += hold.BallanceHUF
                            End If
                            If hold.BallanceHUF > 0 Then
                                aging.F03_90DEV += hold.BallanceDEV
                            End If

                        ElseIf (day >= 91) And (day <= 365) Then
                            If hold.BallanceHUF > 0 Then
                                aging.F04_1YEARHUF += hold.BallanceHUF
                            End If
                            If hold.BallanceHUF > 0 Then
                                aging.F04_1YEARDEV += hold.BallanceDEV
                            End If

                        ElseIf (day >= 366) And (day <= 730) Then
                            If hold.BallanceHUF > 0 Then
                                aging.F05_2YEARHUF += hold.BallanceHUF
                            End If
                            If hold.BallanceHUF > 0 Then
                                aging.F05_2YEARDEV += hold.BallanceDEV
                            End If

                        ElseIf (day >= 731) And (day <= 1095) Then
                            If hold.BallanceHUF > 0 Then
                                aging.F06_3YEARHUF += hold.BallanceHUF
                            End If
                            If hold.BallanceHUF > 0 Then
                                aging.F06_3YEARDEV += hold.BallanceDEV
                            End If

                        ElseIf (day >= 1096) And (day <= 2190) Then
                            If hold.BallanceHUF > 0 Then
                                aging.F07_6YEARHUF += hold.BallanceHUF
                            End If
                            If hold.BallanceHUF > 0 Then
                                aging.F07_6YEARDEV += hold.BallanceDEV
                            End If

                        ElseIf (day > 2190) Then
                            If hold.BallanceHUF > 0 Then
                                aging.F08_6PLUSYEARHUF += hold.BallanceHUF
                            End If
                            If hold.BallanceHUF > 0 Then
                                aging.F08_6PLUSYEARDEV += hold.BallanceDEV
                            End If

                        ElseIf (day <= 0) Then
                            If hold.BallanceHUF > 0 Then
                                aging.F01_EXPIREDHUF += hold.BallanceHUF
                            End If
                            If hold.BallanceHUF > 0 Then
                                aging.F01_EXPIREDDEV += hold.BallanceDEV
                            End If

                        End If
                    Next
                End If

                ' With no bank-transfer rows, the full group balance is assigned to the single
                ' bucket picked by the group's payment date.
                If Not isroot Then 'Nincs hold sor.
                    Dim day As Long = DateDiff(DateInterval.Day, Now, aging.DatePayment)

                    If (day >= 1) And (day <= 30) Then
                        aging.F02_30DEV = groupItem.BallanceDEV
                        aging.F02_30HUF = aging.BallanceHUF

                    ElseIf (day >= 31) And (day <= 90) Then
                        aging.F03_90DEV = groupItem.BallanceDEV
                        aging.F03_90HUF = aging.BallanceHUF

                    ElseIf (day >= 91) And (day <= 365) Then
                        aging.F04_1YEARDEV = groupItem.BallanceDEV
                        aging.F04_1YEARHUF = aging.BallanceHUF

                    ElseIf (day >= 366) And (day <= 730) Then
                        aging.F05_2YEARDEV = groupItem.BallanceDEV
                        aging.F05_2YEARHUF = aging.BallanceHUF

                    ElseIf (day >= 731) And (day <= 1095) Then
                        aging.F06_3YEARDEV = groupItem.BallanceDEV
                        aging.F06_3YEARHUF = aging.BallanceHUF

                    ElseIf (day >= 1096) And (day <= 2190) Then
                        aging.F07_6YEARDEV = groupItem.BallanceDEV
                        aging.F07_6YEARHUF = aging.BallanceHUF

                    ElseIf (day > 2190) Then
                        aging.F08_6PLUSYEARDEV = groupItem.BallanceDEV
                        aging.F08_6PLUSYEARHUF = aging.BallanceHUF

                    ElseIf (day <= 0) Then
                        aging.F01_EXPIREDDEV = groupItem.BallanceDEV
                        aging.F01_EXPIREDHUF = aging.BallanceHUF

                    End If

                End If

            Else

                ' Groups with neither header are bucketed by the group's own payment date, as in
                ' the no-hold cases.
                Dim day As Long = DateDiff(DateInterval.Day, Now, aging.DatePayment)

                If (day >= 1) And (day <= 30) Then
                    aging.F02_30DEV = groupItem.BallanceDEV
                    aging.F02_30HUF = aging.BallanceHUF

                ElseIf (day >= 31) And (day <= 90) Then
                    aging.F03_90DEV = groupItem.BallanceDEV
                    aging.F03_90HUF = aging.BallanceHUF

                ElseIf (day >= 91) And (day <= 365) Then
                    aging.F04_1YEARDEV = groupItem.BallanceDEV
                    aging.F04_1YEARHUF = aging.BallanceHUF

                ElseIf (day >= 366) And (day <= 730) Then
                    aging.F05_2YEARDEV = groupItem.BallanceDEV
                    aging.F05_2YEARHUF = aging.BallanceHUF

                ElseIf (day >= 731) And (day <= 1095) Then
                    aging.F06_3YEARDEV = groupItem.BallanceDEV
                    aging.F06_3YEARHUF = aging.BallanceHUF

                ElseIf (day >= 1096) And (day <= 2190) Then
                    aging.F07_6YEARDEV = groupItem.BallanceDEV
                    aging.F07_6YEARHUF = aging.BallanceHUF

                ElseIf (day > 2190) Then
                    aging.F08_6PLUSYEARDEV = groupItem.BallanceDEV
                    aging.F08_6PLUSYEARHUF = aging.BallanceHUF

                ElseIf (day < 0) Then
                    aging.F01_EXPIREDDEV = aging.BallanceDEV
                    aging.F01_EXPIREDHUF = aging.BallanceHUF


                End If

            End If

            ' Committing after each group saves every aging row as soon as its buckets are filled.
            uow.CommitChanges()

        Next

        RaiseEvent FinalWork()

        ' Final commit for anything still pending; the unit of work and object space are disposed
        ' afterwards, so nothing may use them past this point.
        uow.CommitChanges()
        uow.Dispose()
        os.Dispose()

        ' Running the frame's refresh action reloads the list, so it shows the rows written
        ' through the separate unit of work.
        Dim rcRefresh As DevExpress.ExpressApp.SystemModule.RefreshController = Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController)()
        rcRefresh.RefreshAction.DoExecute()

    End Sub

    ''' <summary>
    ''' Opens the attachments tied to the first selected aging row's customer source, customer and
    ''' connection info.
    ''' </summary>
    Private Sub aViewAttachmentsPCIGroupAging_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewAttachmentsPCIGroupAging.Execute

        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' Takes the first selected object; if it is not a PCIGroupAging, TryCast yields Nothing
        ' and the action does nothing.
        Dim obj As PCIGroupAging = TryCast(View.SelectedObjects(0), PCIGroupAging)

        If Not obj Is Nothing Then
            ' The empty string and Nothing are passed for the last two parameters of
            ' ViewAttachments.
            ViewAttachments.ViewAttachments(os, Frame, obj.CustomersFrom, obj.Customers, obj.ConnectInfo, "", Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Opens the registry view for the first selected aging row, using the same customer source,
    ''' customer and connection info as the attachments action.
    ''' </summary>
    Private Sub aViewRegistryPCIGroupAging_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewRegistryPCIGroupAging.Execute

        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim obj As PCIGroupAging = TryCast(View.SelectedObjects(0), PCIGroupAging)

        If Not obj Is Nothing Then
            ' The action's event arguments are passed on along with the application, unlike the
            ' attachments call, which gets the frame.
            ViewRegistry.ViewRegistry(os, Application, e, obj.CustomersFrom, obj.Customers, obj.ConnectInfo)
        End If

    End Sub

End Class
