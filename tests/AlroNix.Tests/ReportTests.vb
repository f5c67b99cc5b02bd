' Builds two invoices of two rows each under a newly stored report, prints the first one through
' GeneratePDFs with that report, and then searches the PDF bytes for what must appear and what
' must not.
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' Printing: a stored report, found by its name, run for an invoice as the invoice jobs print it
''' (InvoiceHeader.GeneratePDFs, criteria of the invoice) gives a PDF holding that invoice's rows only.
''' </summary>
Public Class ReportTests
    <Fact>
    Public Sub InvoicePdfListsTheRowsOfItsInvoiceOnly()
        ' A random eight-character mark keeps the report name and the invoice numbers unique in
        ' the shared database, so FindObject and the text checks meet only this run's data.
        Dim mark As String = "R" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Using app = TestDatabase.UpdatedApplication(), os = TestDatabase.NewObjectSpace(app)
            Dim report = os.CreateObject(Of ReportData)()
            report.Name = mark
            report.DataTypeName = "InvoiceRows"
            Dim invoices As New List(Of InvoiceHeader)
            For Each doc As String In {"A", "B"}
                Dim invoice = os.CreateObject(Of InvoiceHeader)()
                invoice.DocumentNumber = mark & "/" & doc
                invoice.PrintCopy = 1
                For i As Integer = 1 To 2
                    Dim row = os.CreateObject(Of InvoiceRows)()
                    row.InvoiceHeader = invoice
                    row.Description = "row" & doc & i
                Next
                invoices.Add(invoice)
            Next
            os.CommitChanges()
            Dim found = os.FindObject(Of ReportData)(CriteriaOperator.Parse("Name=?", mark))
            invoices(0).GeneratePDFs(os, invoices(0), True, found)
            ' Code page 28591 decodes one character per byte, so the PDF's operators and string
            ' literals can be searched as plain text.
            Dim pdf As String = Text.Encoding.GetEncoding(28591).GetString(invoices(0).PDF_Original.Content)
            ' The mark must appear as a PDF string literal: in parentheses, shown by the Tj text
            ' operator.
            Assert.Contains("(" & mark & ") Tj", pdf)
            Assert.Contains("Document Number: " & mark & "/A", pdf)
            Assert.Contains("rowA1", pdf)
            Assert.Contains("rowA2", pdf)
            Assert.DoesNotContain("rowB", pdf)
            Assert.DoesNotContain(mark & "/B", pdf)
        End Using
    End Sub
End Class
