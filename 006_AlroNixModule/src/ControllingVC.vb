' Restricts the standard list actions on two specific views and provides two bulk actions that
' build and refresh Controlling entries. OnActivated switches off the new, clone, link/unlink and
' delete controllers for those views, and OnDeactivated switches the same ones back on under the
' same key. Both bulk actions report progress by raising InitWork, then one DoWork per processed
' object, then FinalWork. One action runs ReconfigureGroup over every Controlling entry in the
' view's object space. The other copies the current year's chart of accounts into Controlling
' entries and their year records, using a separate object space.
Imports System
Imports System.Linq
Imports System.Xml.Serialization
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Templates
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Data.Filtering
Public Partial Class ControllingVC
    Inherits ViewController

    Public Sub New()
        MyBase.New()
        ' The ViewController constructor intializes the Actions and their default values.
        ' Methods InitializeComponent and InitializeDefaults (both are called from the constructor) can be overriden to change the default Actions definition.
        ' Register your Actions in the ActionContainer here, if you want to reuse them in other Controllers.
        '
        ' Do not change the ViewController's Type http://documentation.devexpress.com/#Xaf/CustomDocument3284.
        ' In other cases, the IModelRuleCreateActionForControllerType and IModelActionControllerTypes Model interfaces will not work correctly.
        InitializeComponent()
        ' Runs after InitializeComponent so that the actions it set up exist when they are
        ' registered.
        Me.RegisterActions(components)
    End Sub
#Region "Restrict in Generic view"
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
        If View.Id = "HCategory_Children_ListView" Then
            ' Each controller is switched off under the empty-string key, and OnDeactivated sets
            ' that same key back to True. The key must stay identical in both places or the
            ' controllers remain off after leaving the view.
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
        End If
        ' On the lookup list only creating and cloning are switched off.
        If View.Id = "Controlling_LookupListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        If View.Id = "HCategory_Children_ListView" Then
            ' Mirrors OnActivated item for item, so the controllers the frame shares are usable
            ' again in the next view.
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
        End If
        If View.Id = "Controlling_LookupListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
        End If

    End Sub
#End Region
    ''' <summary>
    ''' InitWork always receives 1 for _Minimum and _Step and the object count for _Maximum. With no
    ''' objects, _Maximum is 0 and FinalWork follows without any DoWork.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()
    Private Sub aReCreateControlling_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aReCreateControlling.Execute
        ' Validation on save is switched off so the single commit below is not stopped by rule
        ' checks on the reconfigured objects. It is switched back on after FinalWork.
        Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", False)

        Dim _currObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' Loads every Controlling in the view's session with no filter, so the loop covers all
        ' entries, not only those shown in the view.
        Dim _objects As New XPCollection(Of Controlling)(_currObjectSpace.Session)


        RaiseEvent InitWork(1, 1, _objects.Count)

        For Each _actObj As Controlling In _objects
            RaiseEvent DoWork()
            _actObj.ReconfigureGroup(_currObjectSpace, _actObj, True)
        Next
        ' A single commit saves the whole batch after every entry has been reconfigured.
        _currObjectSpace.CommitChanges()
        RaiseEvent FinalWork()
        Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", True)

    End Sub
    Private Sub aGenerateControllingfromChartOfAccounts_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGenerateControllingfromChartOfAccounts.Execute

        'Schritt 1. Abgleich und Übergabe von ChartOfAccounts nach Controlling
        Dim _objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        ' Only accounts whose AccountYear equals the current calendar year are copied. The work
        ' runs in its own object space, which is disposed at the end.
        Dim _objects As XPCollection(Of ChartOfAccounts) = New XPCollection(Of ChartOfAccounts)(_objectSpace.Session, CriteriaOperator.Parse("AccountYear=?", Now.Date.Year))
        Dim _actObj As ChartOfAccounts
        Dim _ControllingToReturn As Controlling
        Dim _ControllingParentTest As Controlling = Nothing
        Dim _ControllingYear As ControllingYear

        ' Accounts are processed in ascending AccountNumber order, and this order decides which
        ' entries already exist when a parent is looked up by name.
        _objects.Sorting.Add(New SortProperty("AccountNumber", DevExpress.Xpo.DB.SortingDirection.Ascending))
        RaiseEvent InitWork(1, 1, _objects.Count)
        For Each _actObj In _objects
            RaiseEvent DoWork()
            'Gehört hier zum Verkaufsbuch noch Forderungen Verbindlichkeiten
            _ControllingToReturn = _objectSpace.FindObject(Of Controlling)(CriteriaOperator.Parse("Name=?", _actObj.Name))
            ' Entries are matched by Name, so an existing name updates that entry instead of
            ' adding a duplicate. Two accounts with the same name both write into one entry.
            If _ControllingToReturn Is Nothing Then
                _ControllingToReturn = _objectSpace.CreateObject(Of Controlling)
            End If
            _ControllingToReturn.Name = _actObj.Name 'Forderungen Verbindlichkeiten
            ' Cleared on each pass so that a parent found for the previous account is not carried
            ' over.
            _ControllingParentTest = Nothing
            'Parent Forderung LuL
            If (Not _actObj.Parent Is Nothing) Then
                _ControllingParentTest = _objectSpace.FindObject(Of Controlling)(CriteriaOperator.Parse("Name=?", _actObj.Parent.Name))
            End If

            ' When no Controlling carries the parent's name, the entry keeps whatever Parent it
            ' already had.
            If Not _ControllingParentTest Is Nothing Then
                _ControllingToReturn.Parent = _ControllingParentTest
            End If

            ' Commits the entry before the ControllingYear query below, which filters on it, and
            ' before later accounts look it up by name as a parent.
            _objectSpace.CommitChanges()

            Dim _ControllingYearTest As XPCollection(Of ControllingYear) = New XPCollection(Of ControllingYear)(_objectSpace.Session, CriteriaOperator.Parse("Controlling=? And AccountYear=?", _ControllingToReturn, Now.Date.Year))
            ' A year record is created only when the entry has none for the current year.
            If _ControllingYearTest.Count <= 0 Then
                _ControllingYear = _objectSpace.CreateObject(Of ControllingYear)
                _ControllingYear.Controlling = _ControllingToReturn
                _ControllingYear.AccountYear = Now.Date.Year
                _ControllingYear.ChartOfAccounts = _actObj
                ' Both account references point to the same account.
                _ControllingYear.ChartOfAccounts2 = _actObj
            End If

            'Bestimmung ob Zu- oder Abflussposition
            Select Case Mid(_actObj.AccountNumber, 1, 1)
                Case "5", "8" 'Ausgaben und Investitionen
                    _ControllingToReturn.Controllingdirection = eControllingDirection.eOut
                Case "9"  'Einnahmen
                    _ControllingToReturn.Controllingdirection = eControllingDirection.eIn
                Case Else
                    _ControllingToReturn.Controllingdirection = eControllingDirection.eNotSet
            End Select

            ' Saves the direction and any new year record for this account.
            _objectSpace.CommitChanges()
        Next

        ' FinalWork is raised only after the last commit and the disposal of the private object
        ' space.
        _objectSpace.CommitChanges()
        _objectSpace.Dispose()
        RaiseEvent FinalWork()
    End Sub

End Class
