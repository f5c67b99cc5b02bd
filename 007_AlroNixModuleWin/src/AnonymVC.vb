' Overwrites organization and person data with random values. Each Organization gets a name made
' of two randomly picked ZIPHU city names, which is copied to FullName and to any address streets.
' Each Person gets first and last names drawn from rows of a _LastName table, plus an email built
' from them. Writes go through a separate UnitOfWork on the data layer of a new object space,
' while lookups use the view's ObjectSpace.
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo

Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo


Partial Public Class AnonymVC
    Inherits DevExpress.ExpressApp.ViewController

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' Switches the anonymize action off under the empty-string key whenever the controller
        ' activates, so it stays hidden until other code sets that key back to True.
        Me.Frame.GetController(Of AnonymVC).aAnonymData.Active.SetItemValue("", False)
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
    End Sub

    Protected Overrides Sub OnDeactivated()

        Me.Frame.GetController(Of AnonymVC).aAnonymData.Active.SetItemValue("", False)

        MyBase.OnDeactivated()
    End Sub

    Private Sub aAnonymData_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aAnonymData.Execute

        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace
        os = TryCast(Application.CreateObjectSpace(), XPObjectSpace)

        ' A UnitOfWork over the new object space's data layer lets the loops save outside the
        ' view's object space; both it and os are disposed at the end of the method.
        Dim unitOfWork As UnitOfWork = New UnitOfWork(os.Session.DataLayer)
        Dim col As XPCollection(Of Organization) = New XPCollection(Of Organization)(unitOfWork)

        For Each org As Organization In col
            ' Rnd() returns a value in [0,1), so the ID ranges from 0 to 3570; for example, 0.5
            ' gives 1785. When no ZIPHU has that ID, its city part becomes empty and the name
            ' keeps only the space separator.
            Dim Zip1 As ZIPHU = ObjectSpace.FindObject(Of ZIPHU)(CriteriaOperator.Parse("ID=?", Math.Round(Rnd() * 3570, 0, MidpointRounding.AwayFromZero)))
            Dim Zip2 As ZIPHU = ObjectSpace.FindObject(Of ZIPHU)(CriteriaOperator.Parse("ID=?", Math.Round(Rnd() * 3570, 0, MidpointRounding.AwayFromZero)))

            org.Name = String.Format("{0} {1}", If(Zip1 Is Nothing, "", Zip1.City), If(Zip2 Is Nothing, "", Zip2.City))
            org.FullName = org.Name
            If org.Address1 IsNot Nothing Then
                org.Address1.Street = org.Name
            End If
            If org.Address2 IsNot Nothing Then
                org.Address2.Street = org.Name
            End If

            ' Committing inside the loop saves each organization as soon as it is changed.
            unitOfWork.CommitChanges()
        Next org

        Dim col2 As XPCollection(Of Person) = New XPCollection(Of Person)(unitOfWork)
        For Each per As Person In col2
            Dim sLastNameOfOtherGender As String

            Dim sLastName As String

            ' Picks a random Oid from 0 to 9039 and reads that row's LastName with raw SQL; a
            ' missing row yields Nothing.
            sLastName = CType(CType(ObjectSpace, XPObjectSpace).Session.ExecuteScalar(String.Format("select LastName from _LastName where Oid={0}", Math.Round(Rnd() * 9039, 0, MidpointRounding.AwayFromZero))), String)

            sLastNameOfOtherGender = CType(CType(ObjectSpace, XPObjectSpace).Session.ExecuteScalar(String.Format("select LastName from _LastName where Oid={0}", Math.Round(Rnd() * 9039, 0, MidpointRounding.AwayFromZero))), String)

            per.LastName = sLastName
            ' The first name also comes from the _LastName table, so both names are random
            ' surnames; the email joins them as first.last at a fixed domain.
            per.FirstName = sLastNameOfOtherGender
            per.Email = String.Format("{0}.{1}@mail.example", sLastNameOfOtherGender, sLastName)

            unitOfWork.CommitChanges()
        Next

        unitOfWork.Dispose()
        os.Dispose()
    End Sub
End Class
