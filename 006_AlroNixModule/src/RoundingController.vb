' Rounds stored numeric columns in the database each time a list view is activated. For each own
' member of the view's class whose model node reports AllowRounding, OnActivated builds an UPDATE
' statement in the dialect chosen by GLOBAL_SQLType and runs it directly through the session. A
' failing statement is written to ErrorLog, and the loop then moves on to the next member.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Utils

Public Class RoundingController
    Inherits ViewController(Of ListView)

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.new()

        'The Properties Window displays information about the selected item in the Designer.
        'To control which values will be displayed in the  Properties Window, use the Browsable attribute.

        'This call is required by the Visual Studio Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call. 
        RegisterActions(components)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Private components As System.ComponentModel.IContainer
    
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        Dim sSql As String = ""
        Dim ObjectSpace_Report As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)


        If View Is Nothing Then Return

        For Each fi As IModelMember In TryCast(View.Model, IModelObjectView).ModelClass.OwnMembers
            Dim DI = TryCast(fi, IModelMemberAllowSort)
            If DI IsNot Nothing Then
                If (DI.AllowRounding) Then
                    Try
                        ' MSSQL and MySQL get bare identifiers and PostgreSQL double-quoted ones;
                        ' any other GLOBAL_SQLType value runs no statement. The class ShortName
                        ' serves as the table name and the member Name as the column name.
                        Select Case GLOBAL_SQLType
                            Case eSQLType.MSSQL, eSQLType.MySQL
                                ' Example: class Invoice, member Amount and RoundingTo 2 give
                                ' UPDATE Invoice SET Amount=ROUND(Amount,2) WHERE
                                ' Amount<>ROUND(Amount,2). The WHERE clause limits the update to
                                ' rows not yet rounded, so repeated activations change nothing
                                ' further.
                                sSql = "UPDATE " & TryCast(View.Model, IModelObjectView).ModelClass.ShortName.ToString() & " SET " & fi.Name.ToString() & "=ROUND(" & fi.Name.ToString()
                                sSql += "," & DI.RoundingTo.ToString() + ") WHERE "
                                sSql += fi.Name.ToString() & "<>ROUND(" & fi.Name.ToString() & "," & DI.RoundingTo.ToString() + ")"
                                ObjectSpace_Report.Session.ExecuteNonQuery(sSql)
                            Case eSQLType.PostgreSQL
                                sSql = "UPDATE """ & TryCast(View.Model, IModelObjectView).ModelClass.ShortName.ToString() & """ SET """ & fi.Name.ToString() & """=ROUND(""" & fi.Name.ToString()
                                sSql += """," & DI.RoundingTo.ToString() + ") WHERE """
                                sSql += fi.Name.ToString() & """<>ROUND(""" & fi.Name.ToString() & """," & DI.RoundingTo.ToString() + ")"
                                ObjectSpace_Report.Session.ExecuteNonQuery(sSql)
                        End Select

                    Catch ex As Exception

                        ' The log entry has its own UnitOfWork on the same data layer, so it is
                        ' committed apart from the view's object space; its text is the exception
                        ' message followed by the SQL in parentheses.
                        Using objUOW As New UnitOfWork(ObjectSpace_Report.Session.DataLayer)
                            Dim objNewErrorLog As New ErrorLog(objUOW)
                            objNewErrorLog.Description = ex.Message.ToString & " (" & sSql & ")"
                            objNewErrorLog.Save()
                            objUOW.CommitChanges()
                        End Using
                    End Try
                End If
            End If
        Next
    End Sub

End Class
