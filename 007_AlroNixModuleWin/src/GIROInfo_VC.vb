' Imports rows from a user-chosen spreadsheet into GIROInfo records, adding only IDs that are not
' already known. The action handler reads the sheet through OLE DB into four parallel lists, one
' per column. It then walks the ID list, looks each ID up in the view's object space, and creates
' an object only when none is found. All new objects are committed once at the end. The shared
' wait form is driven in order: Initwork once, DoWork for each row, then FinalWork.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.XtraEditors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB.Helpers
Imports System.Data.OleDb
Imports DevExpress.Data.Linq.Helpers


Partial Public Class GIROInfo_VC
    Inherits ViewController

    Sub New()
        MyBase.New()
        InitializeComponent()
        ' Register the actions in this controller in the Outlook Inspired and Pers-Action UI Elements 
        ' You can override this behavior by moving controllers into arbitrary XtraTabPages in the DesignTimeTabs.xml file. 
        ' For more information, follow the URL:
        ' http://documentation.devexpress.com/#Xaf/CustomDocument3078
        Me.RegisterActions(components)
        ' Perform various tasks depending on the target View.
    End Sub
    Private _WaitFormClass As New WaitFormClass
    Private Sub aGIROInfo_ImportXLS_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGIROInfo_ImportXLS.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _StringConnection As String = ""
        ' The four lists are parallel: index ik selects the same sheet row in each, so they are
        ' always filled together.
        Dim al_GIROID As ArrayList = New ArrayList
        Dim al_ShortName As ArrayList = New ArrayList
        Dim al_Addres As ArrayList = New ArrayList
        Dim al_City As ArrayList = New ArrayList
        Dim [of] As OpenFileDialog = New OpenFileDialog
        [of].Filter = "xls Files (.xls)|*.xls|xlsx Files (.xlsx)|*.xlsx|All Files (*.*)|*.*"
        [of].FilterIndex = 1
        ' If the dialog is cancelled or the name is empty, nothing is read, and the loop below
        ' runs zero times.
        If [of].ShowDialog = Windows.Forms.DialogResult.OK And Not String.IsNullOrEmpty([of].FileName) Then
            Dim sizeFile As String = [of].FileName
            _StringConnection = "Provider=Microsoft.ACE.OLEDB.12.0;"
            _StringConnection &= "Data Source=" & sizeFile.ToString() & ";"
            _StringConnection &= "Extended Properties=""Excel 12.0 Xml;HDR=YES;"""
            Dim conn As OleDbConnection = New OleDbConnection(_StringConnection)
            Dim cmd As OleDbCommand = New OleDbCommand
            Dim _RowCount As Long = 0
            Try
                ' The sheet must carry the file's base name; for example, Giro.xlsx is queried as
                ' select * from [Giro$].
                Dim strQuery As String = "select * from [" & System.IO.Path.GetFileNameWithoutExtension(sizeFile) & "$]"
                cmd.CommandTimeout = 60
                cmd.Connection = conn
                cmd.CommandType = CommandType.Text
                cmd.CommandText = strQuery
                conn.Open()
                If conn.State = ConnectionState.Open Then
                    Dim rea As OleDbDataReader = cmd.ExecuteReader(CommandBehavior.SingleResult)
                    ' With HDR=YES the first sheet row is taken as headers, and columns are read
                    ' by position 0 to 3.
                    While rea.Read
                        If Not String.IsNullOrEmpty(rea(0).ToString) Then
                            al_GIROID.Add(rea(0).ToString)
                            al_ShortName.Add(rea(1).ToString)
                            al_Addres.Add(rea(2).ToString)
                            al_City.Add(rea(3).ToString)
                        End If
                    End While
                    rea.Close()
                End If
                conn.Close()
            Catch ex As Exception
                MsgBox(ex.Message)
                ' Clearing only the ID list is enough to cancel the import, because the loop
                ' iterates that list alone.
                al_GIROID.Clear()
                conn.Close()
            End Try

        End If
        _WaitFormClass.Initwork(1, 1, al_GIROID.Count)

        Dim ik As Long = 0
        For Each st As String In al_GIROID
            _WaitFormClass.DoWork()
            ' Passing True also searches objects created earlier in this run, so an ID that
            ' repeats in the file yields one record.
            Dim os_GIROInfo As GIROInfo = os.FindObject(Of GIROInfo)(CriteriaOperator.Parse("GIROID=?", al_GIROID(ik)), True)
            If os_GIROInfo Is Nothing Then
                os_GIROInfo = New GIROInfo(os.Session)
                With os_GIROInfo
                    .GIROID = al_GIROID(ik)
                    .ShortName =al_ShortName(ik)
                    ' Address and city are joined with one space; for example, "Main 1" and "Town"
                    ' give "Main 1 Town". Existing records are left unchanged.
                    .Address = al_Addres(ik) + " " + al_City(ik)
                   
                End With
            End If
            ik += 1
        Next
        ' A single commit saves every new object, after all rows are processed.
        os.CommitChanges()
        _WaitFormClass.FinalWork()
    End Sub
End Class
