Imports System.Text

''' <summary>
''' Finds fields between a start and end character in RTF text, strips their formatting codes, and
''' records each raw field with its cleaned text.
''' </summary>
Public Class RTFMergeFieldCleaner


    Public Function CleanDocument(ByVal rtfSring As String, Optional ByVal detectStartChar As Char = "["c, Optional ByVal detectEndChar As Char = "]"c) As String

        ''begin timer
        Dim StartTime As Date = Date.Now
        bcounter = 0
        '' create both a stringbuilder buffer and a main stringbuild object 
        '' the buffer is used to keep a copy of the original intact

        Dim sbBuffer As New StringBuilder(rtfSring)
        ' Fields are searched in sbBuffer and swapped in sbMain, so replacements never shift the
        ' positions the search relies on.
        Dim sbMain As New StringBuilder(sbBuffer.ToString)

        Dim tempField As String() = New String(1) {}

        Dim counter As Integer = 0

        Do


            '' assign each RTF merge field to the temp field array
            '' on value(0) will be the raw field  [data\data_to_rtf(0x07,2,|er3|#13|*|)]
            '' on value(1) will be the clened RTF   [er      3 * ]

            tempField = ReturnNextRtfString(sbBuffer, detectStartChar, detectEndChar, True)

            ''if it gets nothing back then exit the loop
            If tempField(0) Is Nothing Then Exit Do

            ''do the swap

            sbMain.Replace(tempField(0), tempField(1))

            ''save results to an internal storage

            ReDim Preserve _ArrayOfFields(1, counter)
            ' Row 0 holds the raw field and row 1 its cleaned text, one column per field; ReDim
            ' Preserve can only grow this last dimension.
            _ArrayOfFields(0, counter) = tempField(0)
            _ArrayOfFields(1, counter) = tempField(1)
            counter += 1
        Loop

        ''End Timer
        processedinmillisecconds = CInt((Date.Now - StartTime).TotalMilliseconds)
        Return sbMain.ToString
    End Function

    Public Function CleanDocument(ByRef sb As StringBuilder, Optional ByVal detectStartChar As Char = "["c, Optional ByVal detectEndChar As Char = "]"c) As StringBuilder

        ''begin timer
        Dim StartTime As Date = Date.Now
        bcounter = 0

        Dim sbMain As New StringBuilder(sb.ToString)

        Dim counter As Integer = 0

        Dim tempField As String() = New String(1) {}

        Do
            ' sb is only read here; the cleaned text goes to a new builder.
            tempField = ReturnNextRtfString(sb, detectStartChar, detectEndChar, True)

            ''if it gets nothing back then exit the loop
            If tempField(0) Is Nothing Then Exit Do

            ''do the swap

            sbMain.Replace(tempField(0), tempField(1))

            ''save results to an internal storage

            ReDim Preserve _ArrayOfFields(1, counter)
            _ArrayOfFields(0, counter) = tempField(0)
            _ArrayOfFields(1, counter) = tempField(1)
            counter += 1
        Loop

        ''End Timer
        processedinmillisecconds = CInt((Date.Now - StartTime).TotalMilliseconds)
        Return sbMain
    End Function

#Region "Properties"
    Public ReadOnly Property ArrayOfFields As String(,)
        Get
            Return _ArrayOfFields
        End Get
    End Property
    Public ReadOnly Property MilliseccondsItTookToProcess As Integer
        Get
            Return processedinmillisecconds
        End Get
    End Property

#End Region
    Private _ArrayOfFields As String(,)
    Private bcounter As Integer
    Private processedinmillisecconds As Integer

    Private Function ReturnNextRtfString(ByRef sb As StringBuilder, ByVal startchar As Char, ByVal endchar As Char, Optional ByVal autoclean As Boolean = False) As String()
        Dim startSearchingFrom As Integer
        Dim startkey As Integer = -1
        Dim endkey As Integer

        Dim aryReturn(1) As String
        ' bcounter is kept on the instance, so each call resumes after the last end character
        ' found and returns the next field.
        startSearchingFrom = bcounter

        For x As Integer = startSearchingFrom To sb.Length - 1
            ' The last start character before an end character wins, so in "[a[b]" the field is
            ' "[b]".
            If sb(x) = startchar Then startkey = x
            If sb(x) = endchar Then
                endkey = x + 1
                ''''    When an end  char has been found the counter is incremented  
                bcounter = x + 1
            End If

            If startkey >= 0 AndAlso endkey > startkey Then
                If autoclean Then
                    aryReturn(1) = CleanRtfString(sb.ToString.Substring(startkey, endkey - startkey))
                    aryReturn(0) = sb.ToString.Substring(startkey, endkey - startkey)
                    Return aryReturn
                End If
                aryReturn(0) = sb.ToString.Substring(startkey, endkey - startkey)
                Return aryReturn
            End If
        Next
        ' With no field found both entries stay Nothing, which ends the caller's loop.
        Return aryReturn
    End Function

    Private Function CleanRtfString(ByRef rtfstring As String) As String
        Dim inputsb As New StringBuilder(rtfstring)
        Dim outputsb As New StringBuilder

        For k As Integer = 0 To inputsb.Length

            ' Spaces and control characters, code 32 or below, are never copied.
            If Asc(inputsb(k)) > 32 Then
                If Not inputsb(k) = "|" Then
                    If Not inputsb(k) = "\" Then
                        If Not inputsb(k) = "{" Then
                            If Not inputsb(k) = "}" Then
                                outputsb.Append(inputsb(k))
                            End If
                        End If
                    End If

                End If
            End If

            If (k + 1) >= inputsb.Length Then Exit For

            ' A backslash or brace ahead turns everything up to the next space into bars, so a
            ' control word such as \b0 is dropped whole.
            If inputsb(k + 1) = "\" OrElse inputsb(k + 1) = "{" OrElse inputsb(k + 1) = "}" Then
                For x As Integer = k + 1 To inputsb.Length - 1
                    If inputsb(x) = " "c Then Exit For
                    inputsb(x) = "|"c
                Next
            End If
        Next
        outputsb.Replace("|", "")
        Return outputsb.ToString
    End Function


End Class
