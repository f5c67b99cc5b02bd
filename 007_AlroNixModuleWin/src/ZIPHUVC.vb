' Fills in an address's city and county from a postal-code table while the user types, and imports
' that table from an Excel sheet. When the address detail view activates, the controller hooks the
' ZipPostal editor; once its text control exists, each text change leaving four characters looks
' up a ZIPHU record and copies its City and County into the address. The import action reads the
' sheet twice through OLE DB, first to count usable rows for the wait form and then to collect
' three columns into parallel lists. It then adds missing ZIPHU and Country objects in its own
' object space, committed once at the end.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports AlroNix.[Module]
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.XtraEditors
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Editors

Partial Public Class ZIPHUVC
    Inherits ViewController

    <System.Diagnostics.DebuggerNonUserCode()>
    Sub New(ByVal Container As System.ComponentModel.IContainer)
        Me.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    ''' <summary>
    ''' Progress display shared by both read passes of the import; Initwork receives the row count
    ''' from the first pass, and DoWork advances it once per collected row.
    ''' </summary>
    Private _WaitFormClass As New WaitFormClass
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' Only the address detail view gets the lookup, and only its first ZipPostal editor is
        ' hooked.
        If View.Id = "Address_DetailView" Then
            For Each pe As PropertyEditor In DirectCast(View, DetailView).GetItems(Of PropertyEditor)()
                If pe.PropertyName = "ZipPostal" Then
                    AddHandler pe.ControlCreated, AddressOf editor_ControlCreated
                    Exit For
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' The editor's control does not exist when the view activates, so the TextChanged hook is
    ''' attached here, once the control has been created.
    ''' </summary>
    Private Sub editor_ControlCreated(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim view As PropertyEditor = DirectCast(sender, PropertyEditor)
        Dim control As Control = TryCast(view.Control, Control)
        AddHandler control.HandleCreated, AddressOf editorControl_HandleCreated
        Dim TE As TextEdit = TryCast(control, TextEdit)
        If TE IsNot Nothing Then
            AddHandler TE.TextChanged, AddressOf ZipPostal_TextChanged
        End If
    End Sub
    ''' <summary>
    ''' Only detaches itself, so it runs at most once per control.
    ''' </summary>
    Private Sub editorControl_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim control As Control = DirectCast(sender, Control)
        RemoveHandler control.HandleCreated, AddressOf editorControl_HandleCreated
    End Sub
    ''' <summary>
    ''' Expects the sender to be a StringEdit and the view's first selected object to be an Address;
    ''' shorter or longer text is ignored.
    ''' </summary>
    Private Sub ZipPostal_TextChanged(sender As Object, e As EventArgs)
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim Se As StringEdit = TryCast(sender, StringEdit)
        If Se.Text.Length = 4 Then
            ' Matches on Zip alone, so if several rows share a code, whichever FindObject returns
            ' supplies the values.
            Dim ZH As ZIPHU = os.FindObject(Of ZIPHU)(CriteriaOperator.Parse("Zip=?", Se.Text))
            If ZH IsNot Nothing Then
                Dim Address1 As Address = TryCast(View.SelectedObjects(0), Address)
                Address1.ZipPostal = Se.Text
                Address1.City = ZH.City
                ' The table's County value becomes the address's StateProvince.
                Address1.StateProvince = ZH.County
            End If
        End If
    End Sub
    ''' <summary>
    ''' Lists stay empty when the dialog is cancelled, so the creation loop below does nothing and
    ''' the commit has no changes to save.
    ''' </summary>
    Private Sub aAddress_LoadZIPHUFromXLS_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aAddress_LoadZIPHUFromXLS.Execute
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim ZIPArr As New ArrayList
        Dim CityArr As New ArrayList
        Dim CountyArr As New ArrayList
        Dim fileDialog As New OpenFileDialog
        fileDialog.Filter = "XLS file (.xls)|*.xls|XLSX file (.xlsx)|*.xlsx|All Files (*.*)|*.*"
        If fileDialog.ShowDialog = DialogResult.OK Then
            Dim FileName As String = fileDialog.FileName
            Dim cnstr1 As String = "Provider=Microsoft.ACE.OLEDB.12.0;"
            cnstr1 = cnstr1 & "Data Source=" & FileName.ToString & ";"
            ' HDR=YES makes the sheet's first row the column header instead of data.
            cnstr1 = cnstr1 & "Extended Properties=""Excel 12.0 Xml;HDR=YES;"""
            Dim m_conn As New System.Data.OleDb.OleDbConnection(cnstr1)
            Dim cmd As New System.Data.OleDb.OleDbCommand
            Dim _rec_mun As Int64 = 0
            Try
                ' Columns are read by position: 0 is the ZIP, 1 the city, 2 the county.
                Dim SelectString As String = "select * from [Munka1$]"
                cmd.CommandTimeout = 60
                cmd.Connection = m_conn
                cmd.CommandType = CommandType.Text
                cmd.CommandText = SelectString
                m_conn.Open()
                If m_conn.State = ConnectionState.Open Then
                    Dim ARowcount As Long = 0
                    Dim rdr1 As OleDb.OleDbDataReader = cmd.ExecuteReader(CommandBehavior.SingleResult)
                    Do While rdr1.Read
                        ' Counting uses the same filter as the collecting pass, so the wait form's
                        ' total matches the number of DoWork calls; rows with an empty first cell
                        ' or the text ZIP are skipped.
                        If rdr1.Item(0).ToString <> "" And rdr1.Item(0).ToString <> "ZIP" Then
                            ARowcount = ARowcount + 1
                        End If
                    Loop
                    rdr1.Close()
                    ' Runs the same command a second time, because the first reader has already
                    ' been consumed and closed.
                    Dim rdr As OleDb.OleDbDataReader = cmd.ExecuteReader(CommandBehavior.SingleResult)
                    _WaitFormClass.Initwork(1, 1, ARowcount)

                    Do While rdr.Read
                        If rdr.Item(0).ToString <> "" And rdr.Item(0).ToString <> "ZIP" Then
                            ZIPArr.Add(rdr.Item(0).ToString)
                            CityArr.Add(rdr.Item(1).ToString)
                            CountyArr.Add(rdr.Item(2).ToString)
                            _WaitFormClass.DoWork()
                            System.Windows.Forms.Application.DoEvents()
                        End If
                    Loop
                    rdr.Close()
                End If
                m_conn.Close()
            Catch ex As Exception
                MsgBox(ex.Message)
                m_conn.Close()
            End Try
            _WaitFormClass.FinalWork()
        End If
        ' i indexes the three parallel lists in step with the loop over ZIPArr.
        Dim i As Int64 = 0
        For Each item As String In ZIPArr
            System.Windows.Forms.Application.DoEvents()
            ' Passing True also searches objects created earlier in this loop but not yet
            ' committed, so a row repeated in the sheet, e.g. two identical lines, yields one
            ' ZIPHU.
            Dim ZH As ZIPHU = os.FindObject(Of ZIPHU)(CriteriaOperator.Parse("Zip=? AND City=? AND County=?", ZIPArr(i), CityArr(i), CountyArr(i)), True)
            If ZH Is Nothing Then
                ZH = os.CreateObject(Of ZIPHU)()
                With ZH
                    ' IDs follow list position: the third collected row gets ID 3, even when an
                    ' earlier row matched an existing record and created nothing.
                    .ID = i + 1
                    .Zip = ZIPArr(i)
                    .City = CityArr(i)
                    .County = CountyArr(i)
                End With
            End If
            ' Each distinct county name also becomes a Country object, again checked against
            ' uncommitted ones so a name is added once.
            Dim Country As Country = os.FindObject(Of Country)(CriteriaOperator.Parse("Name=?", CountyArr(i)), True)
            If Country Is Nothing Then
                Country = New Country(os.Session)
                With Country
                    .Name = CountyArr(i)
                End With
            End If
            i = i + 1
        Next
        _WaitFormClass.FinalWork()
        ' All created objects are saved in one commit, after which the private object space is
        ' released.
        os.CommitChanges()
        os.Dispose()
    End Sub
End Class
