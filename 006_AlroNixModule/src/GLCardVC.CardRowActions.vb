' Handles the row-level actions of a ledger card view. These actions print the selected card
' header through a named report, and open attachments, registry, connection details or the source
' document for a selected card row. They also bulk-edit the ledger rows behind the selected card
' rows. Each popup action works in two steps: CustomizePopupWindowParams builds a parameter object
' in a fresh object space and shows it in a detail view, then Execute reads that object back from
' the popup and applies it in this view's own object space before committing. Long loops report
' progress by raising InitWork, DoWork and FinalWork, in that order. The make-connection pair sets
' noselect to True while its popup is open and resets it to False after Execute.
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo

Partial Public Class GLCardVC
    Inherits ViewController



    ''' <summary>
    ''' Previews the report stored under a fixed name, filtered to the first selected object;
    ''' nothing happens when that object is not a GLCardsHeader.
    ''' </summary>
    Private Sub aGLCardsPrint_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGLCardsPrint.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim report As DevExpress.Persistent.BaseImpl.ReportData
        Dim selObj As GLCardsHeader
        selObj = TryCast(View.SelectedObjects(0), GLCardsHeader)
        If Not selObj Is Nothing Then
            ' The report is looked up by its Name in the view's object space, so renaming the
            ' stored report makes the action fail with the message below.
            report = os.FindObject(Of DevExpress.Persistent.BaseImpl.ReportData)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Name=?", "Főkönyvi karton"))
            If report IsNot Nothing Then
                Me.Frame.GetController(Of DevExpress.ExpressApp.Reports.ReportServiceController).ShowPreview(report, DevExpress.Data.Filtering.CriteriaOperator.Parse("GLCardsHeader=?", selObj), True)
            Else
                ' UserFriendlyException shows the text to the user as a plain message.
                Throw New UserFriendlyException("Nincs beállítva a Főkönyvi karton nyomtatvány !")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Forwards the first selected card row's customer source, customer and connection info to
    ''' ViewAttachments, with an empty string and Nothing for the last two arguments.
    ''' </summary>
    Private Sub aViewAttachments_Cards_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewAttachments_Cards.Execute
        Dim CustomersFrom As CustomersFrom
        Dim Customers As Customers
        Dim ConnectionInfo As String

        Dim xRow As GLCardsRows = TryCast(View.SelectedObjects(0), GLCardsRows)

        CustomersFrom = xRow.CustomersForm
        Customers = xRow.Customers
        ConnectionInfo = xRow.ConnectionInfo
        ViewAttachments.ViewAttachments(CType(View.ObjectSpace, XPObjectSpace), Me.Frame, CustomersFrom, Customers, ConnectionInfo, "", Nothing)
    End Sub

    ''' <summary>
    ''' Same selection pattern as the attachments action, but it hands the application and the event
    ''' args to ViewRegistry so that it can show its own view.
    ''' </summary>
    Private Sub aViewRegistry_Cards_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewRegistry_Cards.Execute
        Dim CustomersFrom As CustomersFrom
        Dim Customers As Customers
        Dim ConnectionInfo As String

        Dim xRow As GLCardsRows = TryCast(View.SelectedObjects(0), GLCardsRows)

        CustomersFrom = xRow.CustomersForm
        Customers = xRow.Customers
        ConnectionInfo = xRow.ConnectionInfo
        ViewRegistry.ViewRegistry(CType(View.ObjectSpace, XPObjectSpace), Me.Application, e, CustomersFrom, Customers, ConnectionInfo)
    End Sub

    ''' <summary>
    ''' Builds the GLRowsCheck parameter object in a new object space and preselects the
    ''' chart-of-accounts year. It uses the year of the row's GL header execution date, or the
    ''' server's current year from GetSQLTime when no ledger row is selected.
    ''' </summary>
    Private Sub aGLCardsChangeParam_CustomizePopupWindowParams(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aGLCardsChangeParam.CustomizePopupWindowParams

        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim vobj As GLRowsCheck
        vobj = os.CreateObject(Of GLRowsCheck)()
        Dim xRow As GLCardsRows = TryCast(View.SelectedObjects(0), GLCardsRows)
        If Not xRow Is Nothing AndAlso Not xRow.GLRows Is Nothing Then
            vobj.ChartOfAccountsYear = os.FindObject(Of ChartOfAccountsYear)(DevExpress.Data.Filtering.CriteriaOperator.Parse("AccountYear=?", xRow.GLRows.GLHeader.DateExecution.Year))
        Else
            vobj.ChartOfAccountsYear = os.FindObject(Of ChartOfAccountsYear)(DevExpress.Data.Filtering.CriteriaOperator.Parse("AccountYear=?", GeneralFunction.GetSQLTime(os.Session).Year))
        End If
        e.View = Application.CreateDetailView(os, "GLRowsCheck_DetailView", False, vobj)

    End Sub

    ''' <summary>
    ''' Applies the popup's non-empty choices to the ledger row behind every selected card row.
    ''' </summary>
    Private Sub aGLCardsChangeParam_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aGLCardsChangeParam.Execute

        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim xrowsCheck As GLRowsCheck
        xrowsCheck = TryCast(e.PopupWindow.View.SelectedObjects(0), GLRowsCheck)

        Dim xRows As GLRows
        Dim xCardsRows As GLCardsRows
        Dim i As Long = 0
        Dim Controlling As Controlling
        If Not xrowsCheck.Controlling Is Nothing Then
            ' Each chosen reference is fetched again by Oid into this view's object space, because
            ' the popup object belongs to a different object space. The True argument lets
            ' FindObject also see uncommitted objects.
            Controlling = os.FindObject(Of Controlling)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=?", xrowsCheck.Controlling.Oid), True)
            ' Only leaf controlling items are accepted; one that has children throws before any
            ' row is changed.
            If Controlling.Children.Count > 0 Then
                Throw New System.Exception(String.Format("Nem gyermekobjektum. <<{0}>> Csak gyermekobjektum választható ki !", Controlling.Name))
            End If
        Else
            Controlling = Nothing
        End If
        Dim JobNumberObjects As JobNumberObjects
        If Not xrowsCheck.JobNumberObjects Is Nothing Then
            JobNumberObjects = os.FindObject(Of JobNumberObjects)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=?", xrowsCheck.JobNumberObjects.Oid), True)
        Else
            JobNumberObjects = Nothing
        End If
        Dim CostHolder As CostHolder
        If Not xrowsCheck.CostHolder Is Nothing Then
            CostHolder = os.FindObject(Of CostHolder)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=?", xrowsCheck.CostHolder.Oid), True)
        Else
            CostHolder = Nothing
        End If
        Dim CostPlace As CostPlace
        If Not xrowsCheck.CostPlace Is Nothing Then
            CostPlace = os.FindObject(Of CostPlace)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=?", xrowsCheck.CostPlace.Oid), True)
        Else
            CostPlace = Nothing
        End If
        Dim UniqueObjects As UniqueObjects
        If Not xrowsCheck.UniqueObjects Is Nothing Then
            UniqueObjects = os.FindObject(Of UniqueObjects)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=?", xrowsCheck.UniqueObjects.Oid), True)
        Else
            UniqueObjects = Nothing
        End If

        Dim DebitChartOfAccounts As ChartOfAccounts
        If Not xrowsCheck.DebitChartOfAccounts Is Nothing Then
            DebitChartOfAccounts = os.FindObject(Of ChartOfAccounts)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=?", xrowsCheck.DebitChartOfAccounts.Oid), True)
        Else
            DebitChartOfAccounts = Nothing
        End If

        Dim CreditChartOfAccounts As ChartOfAccounts
        If Not xrowsCheck.CreditChartOfAccounts Is Nothing Then
            CreditChartOfAccounts = os.FindObject(Of ChartOfAccounts)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=?", xrowsCheck.CreditChartOfAccounts.Oid), True)
        Else
            CreditChartOfAccounts = Nothing
        End If


        ' Checks that the debit and credit accounts differ, before the loop, so an invalid pair
        ' changes no rows.
        If Not DebitChartOfAccounts Is Nothing And Not CreditChartOfAccounts Is Nothing Then
            If DebitChartOfAccounts.Oid = CreditChartOfAccounts.Oid Then
                Throw New Exception("*A tartozik és a követel számlaszám NEM lehet azonos !")
            End If
        End If


        Dim xFrame As NestedFrame

        ' The count given to InitWork is every selected row, including rows later skipped for
        ' having no GLRows.
        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)

        ' A field left empty in the popup keeps the row's existing value; only non-null choices
        ' overwrite.
        For Each xCardsRows In Me.View.SelectedObjects
            i = i + 1
            RaiseEvent DoWork()

            xRows = xCardsRows.GLRows
            If xRows Is Nothing = False Then
                If Not Controlling Is Nothing Then
                    xRows.Controlling = Controlling
                End If
                If Not JobNumberObjects Is Nothing Then
                    xRows.JobNumberObjects = JobNumberObjects
                End If
                If Not CostHolder Is Nothing Then
                    xRows.CostHolder = CostHolder
                End If
                If Not CostPlace Is Nothing Then
                    xRows.CostPlace = CostPlace
                End If
                If Not UniqueObjects Is Nothing Then
                    xRows.UniqueObjects = UniqueObjects
                End If

                If Not DebitChartOfAccounts Is Nothing Then
                    xRows.DebitChartOfAccounts = DebitChartOfAccounts
                End If
                If Not CreditChartOfAccounts Is Nothing Then
                    xRows.CreditChartOfAccounts = CreditChartOfAccounts
                End If
                xRows.Save()
            End If

            ' Commits in batches of 100. For example, with 250 selected rows it commits after rows
            ' 100 and 200, and the final commit below writes the remaining 50.
            If (i Mod 100) = 0 Then os.CommitChanges()
        Next

        os.CommitChanges()
        RaiseEvent FinalWork()

        ' When hosted in a nested frame, the frame view's object space is refreshed so that it
        ' shows the saved changes.
        xFrame = TryCast(Frame, DevExpress.ExpressApp.NestedFrame)
        If xFrame IsNot Nothing Then
            Dim xView As DevExpress.ExpressApp.View
            xView = xFrame.View
            xView.ObjectSpace.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Ledger rows with a payable or receivable partner get the connection-divide view, with the
    ''' customer fetched into the new object space and the partner type filled in. Other rows get
    ''' the plain divide view, which carries only the row Oid. When there is no ledger row, e.View
    ''' is never set.
    ''' </summary>
    Private Sub aGLCardsDivideRows_CustomizePopupWindowParams(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aGLCardsDivideRows.CustomizePopupWindowParams
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim vobj As GLRowsDivideH = os.CreateObject(Of GLRowsDivideH)()
        Dim xcardsrows As GLCardsRows = TryCast(View.SelectedObjects(0), GLCardsRows)

        If Not xcardsrows.GLRows Is Nothing Then
            If xcardsrows.GLRows.PartnerType = ePartnerType.ePayabels Or xcardsrows.GLRows.PartnerType = ePartnerType.eReceivables Then
                vobj.GLRows_Oid = xcardsrows.GLRows.Oid
                vobj.row_Customers = os.GetObject(Of Customers)(xcardsrows.GLRows.Customer)
                vobj.row_PartnerType = xcardsrows.GLRows.PartnerType
                e.View = Application.CreateDetailView(os, "GLRowsDivideH_DetailView_ConnectionDivide", False, vobj)
            Else
                vobj.GLRows_Oid = xcardsrows.GLRows.Oid
                e.View = Application.CreateDetailView(os, "GLRowsDivideH_DetailView", False, vobj)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Delegates the split to GLRows.DivideRows in this view's object space. It then flags the card
    ''' row as divided and commits both together.
    ''' </summary>
    Private Sub aGLCardsDivideRows_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aGLCardsDivideRows.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim xDivideH As GLRowsDivideH = TryCast(e.PopupWindow.View.SelectedObjects(0), GLRowsDivideH)
        Dim xcardsrows As GLCardsRows = TryCast(View.SelectedObjects(0), GLCardsRows)
        Dim xrows As GLRows = xcardsrows.GLRows
        If Not xrows Is Nothing Then
            xrows.DivideRows(os, xrows, xDivideH, True)
            xcardsrows.IsDivided = True
            xcardsrows.Save()
            os.CommitChanges()
        End If
    End Sub

    ''' <summary>
    ''' Uses the existing PartnerConnectionInfoCleanUp_PopupWindow if there is one, since "Oid=Oid"
    ''' matches any object; otherwise it creates one. It stores the first selected card row's
    ''' connection info and commits, so the popup edits a persisted object.
    ''' </summary>
    Private Sub aGLCardsMakeConnection_CustomizePopupWindowParams(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aGLCardsMakeConnection.CustomizePopupWindowParams
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim xpci As PartnerConnectionInfoCleanUp_PopupWindow
        Dim xcardrows As GLCardsRows = TryCast(View.SelectedObjects(0), GLCardsRows)
        xpci = os.FindObject(Of PartnerConnectionInfoCleanUp_PopupWindow)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=Oid"), True)
        If xpci Is Nothing Then
            xpci = os.CreateObject(Of PartnerConnectionInfoCleanUp_PopupWindow)()
        End If
        xpci.ConnectInfo = xcardrows.ConnectionInfo
        xpci.Save()
        os.CommitChanges()
        noselect = True
        e.View = Application.CreateDetailView(os, xpci, True)

    End Sub

    Private Sub aGLCardsMakeConnection_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aGLCardsMakeConnection.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim xPci As PartnerConnectionInfoCleanUp_PopupWindow = TryCast(e.PopupWindow.View.SelectedObjects(0), PartnerConnectionInfoCleanUp_PopupWindow)

        Dim xRow As GLCardsRows


        ' Only rows whose header is a bank, cash, compensation or mixed document are updated;
        ' others are skipped without notice. The ledger row and the card row get the same
        ' ConnectInfo, which keeps the two in step.
        For Each xRow In selection
            If Not xRow.GLRows Is Nothing Then
            Select Case xRow.GLRows.GLHeader.GLDocumentType
                Case eGLDocumentType.eGLBank, eGLDocumentType.eGLCassa, eGLDocumentType.eGLCompensation, eGLDocumentType.eGLMixed
                    If Not xRow.GLRows Is Nothing Then
                        xRow.GLRows.ConnectInfo = xPci.ConnectInfo
                        xRow.GLRows.Save()

                        xRow.ConnectionInfo = xPci.ConnectInfo
                        xRow.Save()
                    End If
            End Select
            End If

        Next
        ' One commit covers all updated rows. The view is then refreshed and noselect is reset,
        ' ending what the customize step began.
        os.CommitChanges()
        View.Refresh()
        noselect = False

    End Sub

    ''' <summary>
    ''' Opens the ledger header in its own new object space, so edits in that detail view are kept
    ''' apart from this list's object space.
    ''' </summary>
    Private Sub aGLCardsOpenDocument_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGLCardsOpenDocument.Execute
        Dim xOs As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim xGLcardsRows As GLCardsRows = TryCast(View.SelectedObjects(0), GLCardsRows)
        If Not xGLcardsRows Is Nothing AndAlso Not xGLcardsRows.GLRows Is Nothing Then
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(xOs, xOs.GetObject(Of GLHeader)(xGLcardsRows.GLRows.GLHeader))
        End If

    End Sub

    ''' <summary>
    ''' Empty hook; a derived controller can override it to restyle disabled editors.
    ''' </summary>
    Protected Overridable Sub CustomizeDisabledEditorsAppearance(ByVal e As ApplyAppearanceEventArgs)
    End Sub
    ''' <summary>
    ''' Calls the hook only when the applied appearance disables the item.
    ''' </summary>
    Private Sub appearanceController_AppearanceApplied(ByVal sender As Object, ByVal e As ApplyAppearanceEventArgs)
        If e.AppearanceObject.Enabled = Not True Then
            CustomizeDisabledEditorsAppearance(e)
        End If
    End Sub

    Private Sub appearanceController_CustomApplyAppearance(ByVal sender As Object, ByVal e As ApplyAppearanceEventArgs)
        Dim selectedCardRows As GLCardsRows = TryCast(e.ContextObjects(0), GLCardsRows)
        If e.ItemType = "Action" Then

        End If
    End Sub

    ''' <summary>
    ''' Leaves when there is no ledger row. Otherwise it passes the header's customer source and the
    ''' row's customer, partner type and connect info to ViewPDCIDetail, using a new object space.
    ''' </summary>
    Private Sub aViewPCIDetail_GLCard_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewPCIDetail_GLCard.Execute
        Dim xOs As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim xGLcardsRows As GLCardsRows = TryCast(View.SelectedObjects(0), GLCardsRows)
        If xGLcardsRows Is Nothing OrElse xGLcardsRows.GLRows Is Nothing Then Exit Sub

        ViewPDCI.ViewPDCIDetail(xOs, Me.Application, e, xGLcardsRows.GLRows.GLHeader.CustomersFrom, xGLcardsRows.GLRows.Customer, xGLcardsRows.GLRows.PartnerType, xGLcardsRows.GLRows.ConnectInfo)
    End Sub

    Private Sub aPCICheckDetail_GLCard_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aPCICheckDetail_GLCard.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' The work runs in a UnitOfWork on the view's data layer, apart from the view's object
        ' space, and the Using block disposes it after the loop.
        Using uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)

        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
        Dim xcardrows As GLCardsRows
        For Each xcardrows In View.SelectedObjects
            RaiseEvent DoWork()
            If Not xcardrows.GLRows Is Nothing Then
                ' Runs ReconfigurePCI once per selected row that has a ledger row, so two rows
                ' sharing the same customer and connect info trigger it twice.
                GLFunctions.ReconfigurePCI(uow, xcardrows.GLRows.GLHeader.CustomersFrom, xcardrows.GLRows.Customer, xcardrows.GLRows.PartnerType, xcardrows.GLRows.ConnectInfo)
            End If
        Next
        RaiseEvent FinalWork()
        End Using

    End Sub


End Class
