Imports System.IO
Imports System.Net

Namespace Report
    ''' <summary>
    ''' Writes a report as an HTML file, element by element; text is HTML-encoded.
    ''' </summary>
    Public Class ReportWriter
        ''' <summary>
        ''' One writer serves the whole report. HtmlEnd closes it, so nothing may be rendered after
        ''' HtmlEnd.
        ''' </summary>
        Private ReadOnly mWriter As StreamWriter

        Public Sub New(ByVal fileName As String)
            ' False overwrites a file already at fileName instead of appending. The file exists
            ' from here on, before HtmlBegin writes anything.
            mWriter = New StreamWriter(fileName, False, System.Text.Encoding.UTF8)
        End Sub

        ''' <summary>
        ''' The page is well formed only when the calls come as HtmlBegin, RenderHeader, BodyBegin,
        ''' content, BodyEnd, HtmlEnd. Nothing in this class enforces that order.
        ''' </summary>
        Public Sub HtmlBegin()
            mWriter.WriteLine("<!DOCTYPE html>")
            mWriter.WriteLine("<html>")
        End Sub

        ''' <summary>
        ''' Closes the html element and the file.
        ''' </summary>
        Public Sub HtmlEnd()
            mWriter.WriteLine("</html>")
            mWriter.Close()
        End Sub

        Public Sub RenderHeader(ByVal title As String)
            ' The charset named here matches the UTF-8 encoding given to the writer in the
            ' constructor.
            mWriter.WriteLine("<head><meta charset=""utf-8"" /><title>" & WebUtility.HtmlEncode(title) & "</title></head>")
        End Sub

        Public Sub BodyBegin()
            mWriter.WriteLine("<body>")
        End Sub

        Public Sub BodyEnd()
            mWriter.WriteLine("</body>")
        End Sub

        Public Sub RenderH(ByVal text As String, ByVal level As Integer, ByVal align As String)
            ' level is written as given, so only 1 to 6 makes a heading that ReportConverter's
            ' block pattern picks up. An align of Nothing leaves the attribute out.
            mWriter.WriteLine("<h" & level & attribute("align", align) & ">" & WebUtility.HtmlEncode(text) & "</h" & level & ">")
        End Sub

        ''' <summary>
        ''' Who made the report: the user's name.
        ''' </summary>
        Public Sub RenderUserSetting()
            ' The line goes through RenderLine, so the user's name is HTML-encoded and written as
            ' a plain paragraph.
            RenderLine(My.Resources.LocalizedStrings.ReportWriter_CreatedBy & Environment.UserName, False)
        End Sub

        ''' <summary>
        ''' When the report was made: the date and time.
        ''' </summary>
        Public Sub RenderDateInfo()
            ' DateTime.Now.ToString() uses the current culture's format, so the text depends on
            ' the machine's settings.
            RenderLine(My.Resources.LocalizedStrings.ReportWriter_Date & DateTime.Now.ToString(), False)
        End Sub

        Public Sub RenderHr()
            mWriter.WriteLine("<hr />")
        End Sub

        Public Sub RenderBr()
            mWriter.WriteLine("<br />")
        End Sub

        Public Sub RenderLine(ByVal text As String, ByVal bold As Boolean)
            Dim encoded As String = WebUtility.HtmlEncode(text)
            ' The bold tags are added after encoding, so they stay markup while the text's own
            ' characters are escaped. For example, "A<B" with bold becomes <p><b>A&lt;B</b></p>.
            If bold Then encoded = "<b>" & encoded & "</b>"
            mWriter.WriteLine("<p>" & encoded & "</p>")
        End Sub

        Public Sub TableBegin(ByVal border As String, ByVal width As String)
            ' Both values are strings written as given, so TableBegin("1", "100%") writes <table
            ' border="1" width="100%">.
            mWriter.WriteLine("<table" & attribute("border", border) & attribute("width", width) & ">")
        End Sub

        Public Sub TableEnd()
            mWriter.WriteLine("</table>")
        End Sub

        Public Sub TrBegin()
            ' Write, not WriteLine, keeps each cell that RenderTd writes on the row's line; TrEnd
            ' then ends that line.
            mWriter.Write("<tr>")
        End Sub

        Public Sub TrEnd()
            mWriter.WriteLine("</tr>")
        End Sub

        ''' <summary>
        ''' A header cell when isHeader is set; an attribute given as Nothing is not written.
        ''' </summary>
        Public Sub RenderTd(ByVal text As String, ByVal isHeader As Boolean, ByVal align As String,
                            ByVal width As String, ByVal colSpan As String, ByVal rowSpan As String,
                            ByVal bgColor As String, ByVal cssClass As String)
            ' Only the tag name changes with isHeader; the attributes and the encoded text are
            ' written the same way for both.
            Dim tag As String = If(isHeader, "th", "td")
            mWriter.Write("<" & tag & attribute("align", align) & attribute("width", width) &
                          attribute("colspan", colSpan) & attribute("rowspan", rowSpan) &
                          attribute("bgcolor", bgColor) & attribute("class", cssClass) & ">" &
                          WebUtility.HtmlEncode(text) & "</" & tag & ">")
        End Sub

        Private Shared Function attribute(ByVal name As String, ByVal value As String) As String
            ' Only Nothing drops the attribute. An empty string is still written, so
            ' attribute("align", "") gives align="".
            If value Is Nothing Then Return ""
            ' The value is encoded, so a quote inside it becomes &quot; and cannot end the
            ' attribute early.
            Return " " & name & "=""" & WebUtility.HtmlEncode(value) & """"
        End Function
    End Class
End Namespace
