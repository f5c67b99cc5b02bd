' Adds a list-view action for Immovables in the Windows client that reads lot numbers and
' addresses from an Excel sheet and writes them onto existing records. The user picks a file, and
' the rows of the worksheet named Sheet are read through the ACE OLE DB provider into lists
' indexed together. Each row's first cell is then matched to a UniqueObjects record by Name, and
' from there to the Immovables that refers to it. Progress runs through the WaitFormClass,
' persistence validation is switched off for the import and back on in Finally, and unmatched
' names are reported after the commit.
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Utils
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Scheduler.Win
Imports DevExpress.XtraScheduler
Imports DevExpress.ExpressApp.Actions
Imports AlroNix.Module
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Validation
Imports DevExpress.ExpressApp.Security

Public Class ImmovablesVC
    Inherits AlroNix.Module.ImmovablesVC

    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Declared WithEvents so that the Handles clause on the execute method binds to it; it is
    ''' created inside components, and TargetObjectType and TypeOfView limit it to Immovables list
    ''' views.
    ''' </summary>
    Friend WithEvents aImmovables_ImportLotNumber As DevExpress.ExpressApp.Actions.SimpleAction

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aImmovables_ImportLotNumber = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aImmovables_ImportLotNumber
        '
        Me.aImmovables_ImportLotNumber.Caption = "aImmovables_ImportLotNumber"
        Me.aImmovables_ImportLotNumber.ConfirmationMessage = Nothing
        Me.aImmovables_ImportLotNumber.Id = "aImmovables_ImportLotNumber"
        Me.aImmovables_ImportLotNumber.ImageName = Nothing
        Me.aImmovables_ImportLotNumber.Shortcut = Nothing
        Me.aImmovables_ImportLotNumber.Tag = Nothing
        Me.aImmovables_ImportLotNumber.TargetObjectsCriteria = Nothing
        Me.aImmovables_ImportLotNumber.TargetObjectType = GetType(Immovables)
        Me.aImmovables_ImportLotNumber.TargetViewId = Nothing
        Me.aImmovables_ImportLotNumber.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aImmovables_ImportLotNumber.ToolTip = Nothing
        Me.aImmovables_ImportLotNumber.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
    End Sub

    ''' <summary>
    ''' Serves both the base controller's progress events and the direct calls made by the import
    ''' below.
    ''' </summary>
    Private _WaitFormClass As New WaitFormClass

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        'Specify a wait form class
        AddHandler DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        'Un-specify a wait form class
        RemoveHandler DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub

    ''' <summary>
    ''' Runs the whole import synchronously on the UI thread, from file dialog to commit and report.
    ''' </summary>
    Private Sub aImmovables_ImportLotNumber_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aImmovables_ImportLotNumber.Execute
        ' Validációk kikapcsolása
        Frame.GetController(Of PersistenceValidationController)().Active.SetItemValue("", False)
        ' Validation is disabled before the Try, so the Finally always re-enables it, even when
        ' the import throws; CommitChanges therefore saves without the persistence validation
        ' rules.
        Try

        ' The XPO object space supplies both the FindObject lookups and the session in which new
        ' Address objects are created.
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' Seven lists share one index: entry i of each holds cells 0 to 6 of the same sheet row,
        ' and they are filled or cleared together, so their counts always match.
        Dim ColName As ArrayList = New ArrayList
        Dim ColValue As ArrayList = New ArrayList
        Dim ColValue1 As ArrayList = New ArrayList
        Dim ColValue2 As ArrayList = New ArrayList
        Dim ColValue3 As ArrayList = New ArrayList
        Dim ColValue4 As ArrayList = New ArrayList
        Dim ColValue5 As ArrayList = New ArrayList

        ' Counts only rows whose name resolved to a UniqueObjects that no Immovables refers to;
        ' names with no UniqueObjects match are skipped silently.
        Dim Counter As Long = 0
        Dim NotFoundList As ArrayList = New ArrayList

        Dim MyFile As New OpenFileDialog()
        MyFile.Filter = "Xls Files (.xls)|*.xls|Xlsx Files (.xlsx)|*.xlsx|All Files (*.*)|*.*"

        ' Cancelling the dialog skips the read, the commit and the report altogether.
        If MyFile.ShowDialog() = DialogResult.OK Then
            If Not String.IsNullOrEmpty(MyFile.FileName) Then

                Dim filepath As String = MyFile.FileName
                ' Chr(34) wraps the extended properties in quotes because they contain semicolons,
                ' and HDR=YES treats the first sheet row as column headers, so Reader starts at
                ' the first data row.
                Dim ConnectionStringExcel As String = "Provider=Microsoft.ACE.OLEDB.12.0;"
                ConnectionStringExcel = ConnectionStringExcel & "Data Source=" & filepath.ToString & ";"
                ConnectionStringExcel = ConnectionStringExcel & "Extended Properties=" & Chr(34) & "Excel 12.0 Xml;HDR=YES;" & Chr(34)

                Dim ExcelConnection As New OleDbConnection(ConnectionStringExcel)
                Dim AdoCmdE As New OleDbCommand

                Dim SQL As String
                Dim Reader As OleDbDataReader

                'ID-k lekérdezése
                Dim rowscount As Long = 0
                Try
                    ' Reads the worksheet named Sheet; a workbook without such a sheet fails here
                    ' and ends up in the Catch below.
                    SQL = "select * from [Sheet$]" 'This means the reader will pull out the data from the first sheet
                    ' Timeout is in seconds.
                    AdoCmdE.CommandTimeout = 60
                    AdoCmdE.Connection = ExcelConnection
                    AdoCmdE.CommandType = CommandType.Text
                    AdoCmdE.CommandText = SQL

                    ExcelConnection.Open()
                    If ExcelConnection.State = ConnectionState.Open Then
                        ' Each cell is turned into text with ToString, so a DBNull cell becomes an
                        ' empty string and numeric cells arrive in their string form.
                        Reader = AdoCmdE.ExecuteReader(CommandBehavior.SingleResult)
                        While Reader.Read()
                            ' Rows with a blank first cell are dropped, so indexes in the lists no
                            ' longer line up with sheet row numbers.
                            If Not String.IsNullOrEmpty(Reader(0).ToString) Then
                                ColName.Add(Reader(0).ToString())
                                ColValue.Add(Reader(1).ToString())
                                ColValue1.Add(Reader(2).ToString())
                                ColValue2.Add(Reader(3).ToString())
                                ColValue3.Add(Reader(4).ToString())
                                ColValue4.Add(Reader(5).ToString())
                                ColValue5.Add(Reader(6).ToString())
                            End If
                        End While
                        Reader.Close()
                    End If
                    ExcelConnection.Close()
                Catch ex As Exception
                    ' On any read error the message is shown and all seven lists are emptied, so
                    ' the update loop runs zero times and only the commit, with nothing changed by
                    ' the import, follows.
                    MsgBox(ex.Message)
                    ExcelConnection.Close()
                    ColName.Clear()
                    ColValue.Clear()
                    ColValue1.Clear()
                    ColValue2.Clear()
                    ColValue3.Clear()
                    ColValue4.Clear()
                    ColValue5.Clear()
                End Try

                ' Sizes the progress display to the number of rows read; DoWork is then called
                ' once per row, whether or not it matched.
                _WaitFormClass.Initwork(0, 1, ColName.Count)

                For i As Integer = 0 To ColName.Count - 1
                    ' Name lookup against the object space; FindObject returns one object or
                    ' Nothing.
                    Dim UniqueObjects As UniqueObjects = os.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", ColName(i)))
                    If UniqueObjects IsNot Nothing Then
                        ' Only one Immovables per sheet row is updated, even if several refer to
                        ' the same UniqueObjects.
                        Dim RelatedImmovable As Immovables = os.FindObject(Of Immovables)(CriteriaOperator.Parse("UniqueObjects=?", UniqueObjects))
                        If RelatedImmovable IsNot Nothing Then
                            ' The fourth cell (index 3) always overwrites the lot number.
                            RelatedImmovable.LotNumber = ColValue2(i)
                            ' An address is built from cells 4, 5 and 6 (zip, city, street) only
                            ' when none exists; an existing address is never changed.
                            If RelatedImmovable.Address Is Nothing Then
                                Dim MyAddress As New Address(os.Session)
                                MyAddress.ZipPostal = ColValue3(i)
                                MyAddress.City = ColValue4(i)
                                MyAddress.Street = ColValue5(i)
                                RelatedImmovable.Address = MyAddress
                            End If
                        Else
                            Counter += 1
                            NotFoundList.Add(ColName(i))
                        End If
                    End If
                    _WaitFormClass.DoWork()
                Next
            End If

            ' Saves every pending change in the object space, new Address objects included; it
            ' also runs when the file name was empty or no rows were read.
            os.CommitChanges()
            _WaitFormClass.FinalWork()

            ' With names A and B unmatched, the list text becomes A, two line breaks, B, two line
            ' breaks, then one more line break, appended after the count.
            If Counter > 0 Then
                Dim NotFoundString As String = ""

                For Each item As String In NotFoundList
                    NotFoundString &= item & vbCrLf & vbCrLf
                Next
                NotFoundString &= vbCrLf

                MsgBox(String.Format("{0} db ingatlant nem lehet beazonosítani az egyedi azonosító alapján! {1}", Counter, NotFoundString))
            End If
        End If

        Catch
            ' Closes the progress display before rethrowing, so it is not left open; a bare Throw
            ' keeps the original stack trace.
            _WaitFormClass.FinalWork()
            Throw
        Finally
        ' Validációk visszakapcsolása
        Frame.GetController(Of PersistenceValidationController)().Active.SetItemValue("", True)
        End Try
    End Sub
End Class
