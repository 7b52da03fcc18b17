Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions

Namespace Report
    ''' <summary>
    ''' Saves a report written by ReportWriter in the chosen format.
    ''' </summary>
    Public Class ReportConverter
        ' Headings, lines of text and table rows, in the order of the document.
        Private Shared ReadOnly BlockPattern As New Regex("<(h[1-6]|p|tr)\b[^>]*>(.*?)</\1>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        Private Shared ReadOnly CellPattern As New Regex("<(td|th)\b[^>]*>(.*?)</\1>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        Private Shared ReadOnly TagPattern As New Regex("<[^>]*>")

        Public Shared Function GetRandomTempHtmlPath() As String
            Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".html")
        End Function

        ''' <summary>
        ''' HTML is saved as written; TXT has one line per heading, line of text or table row, cells
        ''' separated by tabs; CSV has one record per heading, line of text or table row.
        ''' </summary>
        Public Shared Sub GenerateReportFileFromHTML(ByVal htmlPath As String, ByVal savePath As String, ByVal fileType As ReportFileType)
            If fileType = ReportFileType.HTML Then
                File.Copy(htmlPath, savePath, True)
                Return
            End If

            Dim output As New List(Of String)
            For Each block As Match In BlockPattern.Matches(File.ReadAllText(htmlPath))
                Dim fields As New List(Of String)
                If block.Groups(1).Value.ToLowerInvariant() = "tr" Then
                    For Each cell As Match In CellPattern.Matches(block.Groups(2).Value)
                        fields.Add(plainText(cell.Groups(2).Value))
                    Next
                Else
                    fields.Add(plainText(block.Groups(2).Value))
                End If

                If fileType = ReportFileType.CSV Then
                    output.Add(String.Join(",", fields.Select(AddressOf csvField)))
                Else
                    output.Add(String.Join(vbTab, fields))
                End If
            Next
            File.WriteAllLines(savePath, output, System.Text.Encoding.UTF8)
        End Sub

        Private Shared Function plainText(ByVal html As String) As String
            Return WebUtility.HtmlDecode(TagPattern.Replace(html, ""))
        End Function

        Private Shared Function csvField(ByVal value As String) As String
            If value.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) < 0 Then Return value
            Return """" & value.Replace("""", """""") & """"
        End Function
    End Class
End Namespace
