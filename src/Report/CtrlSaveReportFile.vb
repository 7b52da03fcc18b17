Imports System.IO

Namespace Report
    ''' <summary>
    ''' The save path box and its "..." button; the format follows the path's extension.
    ''' </summary>
    Public Class CtrlSaveReportFile
        Private ReadOnly mTextBox As TextBox

        ''' <summary>
        ''' The constructor puts a default path in the temp folder into the box, so the format
        ''' starts as HTML. It also ties the button's Click to Button_Click for as long as the
        ''' button lives.
        ''' </summary>
        Public Sub New(ByVal textBox As TextBox, ByVal button As Button)
            mTextBox = textBox
            mTextBox.Text = Path.Combine(Path.GetTempPath(), "BreaklineCheckReport.html")
            AddHandler button.Click, AddressOf Button_Click
        End Sub

        Public ReadOnly Property SavePath As String
            Get
                Return mTextBox.Text
            End Get
        End Property

        Public ReadOnly Property ReportFileType As ReportFileType
            Get
                ' The extension is compared without regard to case, so "Report.CSV" gives CSV. No
                ' extension, or any other one such as ".htm", gives HTML.
                Select Case Path.GetExtension(SavePath).ToLowerInvariant()
                    Case ".txt"
                        Return Report.ReportFileType.TXT
                    Case ".csv"
                        Return Report.ReportFileType.CSV
                    Case Else
                        Return Report.ReportFileType.HTML
                End Select
            End Get
        End Property

        Private Sub Button_Click(ByVal sender As Object, ByVal e As EventArgs)
            Using dialog As New SaveFileDialog
                dialog.Filter = My.Resources.LocalizedStrings.CtrlSaveReportFile_Filter
                ' FilterIndex counts from 1 while the enum starts at HTML = 0, so TXT (1) picks
                ' the second entry. This takes the resource filter's entries to be in the enum's
                ' order.
                dialog.FilterIndex = ReportFileType + 1
                dialog.FileName = SavePath
                ' Cancel leaves the path as it was.
                If dialog.ShowDialog() = DialogResult.OK Then mTextBox.Text = dialog.FileName
            End Using
        End Sub
    End Class
End Namespace
