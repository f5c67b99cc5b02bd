' Opens the document that belongs to an owner, customer and document number. It first looks for a
' stored registry file and opens it if one matches. Otherwise it shows a report preview of the
' matching invoice. After either branch, and independently of it, it also opens the file of a
' GLMixed entry. Stored files are written to the system temp folder under their own file name and
' handed to the operating system's default program through Process.Start. Invoice previews go
' through the frame's ReportServiceController, so the frame passed in must host that controller.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Validation

Imports DevExpress
Imports DevExpress.Xpo
Imports DevExpress.Xpo.Metadata
Imports DevExpress.Xpo.DB

Imports DevExpress.ExpressApp
Imports System.IO
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering.Helpers
Imports DevExpress.XtraReports.UI
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.Persistent.BaseImpl

Public Module ViewAttachments

    Public Sub ViewAttachments(ByVal _ObjectSpace As XPObjectSpace, ByVal _Frame As Frame, ByVal _CustomersFrom As CustomersFrom, _
                  ByVal _Customers As Customers, ByVal _DocumentNumber As String, _
                  Optional ByVal _DocumentNumberProforma As String = "", _
                  Optional ByVal _GLMixed As GLMixed = Nothing)

        ' Both lookups run before any branch. FindObject returns a match or Nothing, and when both
        ' a registry header and an invoice exist, the registry file takes precedence.
        Dim _RegistryHeader As RegistryHeader = _ObjectSpace.FindObject(Of RegistryHeader) _
            ((CriteriaOperator.Parse("CustomersFrom=? and Customers=? and DocumentNumber=?", _CustomersFrom, _Customers, _DocumentNumber)))

        Dim _InvoiceHeader As InvoiceHeader = _ObjectSpace.FindObject(Of InvoiceHeader) _
            ((CriteriaOperator.Parse("CustomersFrom=? and Customers=? and DocumentNumber=?", _CustomersFrom, _Customers, _DocumentNumber)))

        ' If no invoice carries this document number, the proforma number passed in is tried
        ' against DocumentNumberProforma instead.
        If _InvoiceHeader Is Nothing Then
            _InvoiceHeader = _ObjectSpace.FindObject(Of InvoiceHeader) _
                ((CriteriaOperator.Parse("CustomersFrom=? and Customers=? and DocumentNumberProforma=?", _CustomersFrom, _Customers, _DocumentNumberProforma)))
        End If

        If _RegistryHeader IsNot Nothing Then

            ' The temp path uses only the stored file name, and FileMode.Create truncates any
            ' existing file, so opening another file with the same name overwrites the earlier
            ' copy.
            Dim tempfile As String = Path.Combine(System.IO.Path.GetTempPath(), Path.GetFileName(_RegistryHeader.DocumentFile.FileName))
            Dim tempStream As Stream = New FileStream(tempfile, FileMode.Create)
            _RegistryHeader.DocumentFile.SaveToStream(tempStream)
            tempStream.Close()
            Process.Start(tempfile)
        Else
            If _InvoiceHeader IsNot Nothing Then
                Dim _CurrencyName As CurrencyName = _InvoiceHeader.CurrencyName
                If _InvoiceHeader IsNot Nothing Then
                    Dim _ReportData As ReportData = _InvoiceHeader.InvoiceType.ReportData
                    Dim _ReportData_DEV As ReportData = _InvoiceHeader.InvoiceType.ReportData_DEV
                    Dim _ReportData_DEV_EU As ReportData = _InvoiceHeader.InvoiceType.ReportData_DEV_EU

                    ' A preview opens only when a report layout exists for the invoice currency:
                    ' ReportData for HUF, or ReportData_DEV for any other currency. When the
                    ' needed layout is missing, nothing is shown for the invoice.
                    If (_CurrencyName.ShortName = "HUF" AndAlso _ReportData IsNot Nothing) OrElse (_CurrencyName.ShortName <> "HUF" AndAlso _ReportData_DEV IsNot Nothing) Then


                        If _CurrencyName.ShortName = "HUF" Then
                            _Frame.GetController(Of ReportServiceController)().ShowPreview(_ReportData, CriteriaOperator.Parse("InvoiceHeader=?", _InvoiceHeader), True)
                        ElseIf _ReportData_DEV IsNot Nothing Then
                            _Frame.GetController(Of ReportServiceController)().ShowPreview(_ReportData_DEV, CriteriaOperator.Parse("InvoiceHeader=?", _InvoiceHeader), True)
                        End If


                    End If

                End If
            End If
        End If
        ' This runs after whichever branch above was taken, so a GLMixed file can open in addition
        ' to the registry file or the invoice preview.
        If _GLMixed IsNot Nothing Then
            If _GLMixed.DocumentFile IsNot Nothing Then
                ProcessDocument(_GLMixed.DocumentFile)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Saves a FileData's content to the temp folder under its own file name and opens it with the
    ''' program the operating system associates with that file type.
    ''' </summary>
    Private Sub ProcessDocument(ByVal _DocumentFile As FileData)
        Dim tempfile As String = Path.Combine(System.IO.Path.GetTempPath(), Path.GetFileName(_DocumentFile.FileName))
        Dim tempStream As Stream = New FileStream(tempfile, FileMode.Create)
        _DocumentFile.SaveToStream(tempStream)
        tempStream.Close()
        Process.Start(tempfile)
    End Sub


End Module
