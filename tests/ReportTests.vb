Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Xunit
Imports Strings = BreakingReports.My.Resources.LocalizedStrings

''' <summary>
''' Each test runs the check dialog through RunDialog, selects what to check, builds a report and
''' compares its text with the expected title, header lines, table rows and dialog messages.
''' </summary>
Public Class ReportTests
    ' The segments of Road's breakline that break the rules with max delta Z 5: a segment at a limit
    ' (length 100, delta Z 5, elevation 0 or 100) breaks none.
    Private Shared ReadOnly RoadRows As String() = {
        "Edge, ""north""|80.000|60.000|5.000|80.000|60.000|100.000|Elevation change above maximum",
        "Edge, ""north""|80.000|60.000|100.000|181.000|60.000|100.000|Length above maximum",
        "Edge, ""north""|181.000|60.000|100.000|190.000|60.000|101.000|Elevation above maximum",
        "Edge, ""north""|190.000|60.000|101.000|195.000|60.000|-1.000|Elevation change above maximum; Elevation below minimum; Elevation above maximum"}

    ''' <summary>The table rows of a TXT report, cells joined by "|".</summary>
    Private Shared Function Rows(text As String) As String()
        ' Splits on CRLF or LF and drops empty lines, keeps only lines that hold a tab (table
        ' rows), then turns tabs into "|"; for example "EOP\t0.000" becomes "EOP|0.000".
        Return text.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(l) l.Contains(vbTab)).Select(Function(l) l.Replace(vbTab, "|")).ToArray()
    End Function

    <Fact>
    Public Sub SurfaceReportListsEveryBrokenSegmentOfCheckedTinSurfaces()
        RunDialog(
            Sub(d)
                ChooseMode(d, d.Group_CheckList.Radio_Surface, False)
                ' Before any surface is checked, no report is returned and the no-surface message
                ' is shown.
                Assert.Contains(Strings.BreakingCheckList_Msg_NoSurface, Messages(Sub() Assert.Null(CreateReport(d, ".txt"))))
                ' The delta Z of 5 is the limit that the Road rows above were worked out with.
                d.numericDeltaZ.Value = 5
                d.Group_CheckList.CheckBox_SelectAll.Checked = True
                Dim text = CreateReport(d, ".txt")
                ' Splitting without dropping empty entries makes the first two lines exactly the
                ' title and the created-by line with the current user name.
                Assert.Equal({Strings.BreakingCheck_Html_Title, Strings.ReportWriter_CreatedBy & Environment.UserName}, text.Split({vbCrLf, vbLf}, StringSplitOptions.None).Take(2))
                Assert.Contains(Strings.BreakingCheck_Html_SurfaceName & " Pond", text)
                Assert.Contains(Strings.BreakingCheck_UI_Label_MaxDeltaZ & "5.000", text)
                ' Skip(1) passes over Road's header row, so the next four rows must be Road's
                ' broken segments in order.
                Assert.Equal(RoadRows, Rows(text).Skip(1).Take(4))
                Assert.Equal(RoadRows.Length + 2, Rows(text).Length) ' Road's and Pond's header rows; Pond breaks no rule
            End Sub)
    End Sub

    <Fact>
    Public Sub SurveyDatabaseReportChecksEachCheckedProjectsBreaklineFigures()
        RunDialog(
            Sub(d)
                ' With no project checked, no report is returned and the no-survey-database
                ' message is shown.
                Assert.Contains(Strings.BreakingCheckList_Msg_NoSurveyDB, Messages(Sub() Assert.Null(CreateReport(d, ".txt"))))
                d.Group_CheckList.ListView_CheckSource.Items(0).Checked = True
                Dim text = CreateReport(d, ".txt")
                Assert.Contains(Strings.BreakingCheck_Html_SurveyDBPath & " /surveys/Topo", text)
                ' After the header row come exactly these two figures: one only too long, one only
                ' too low.
                Assert.Equal({"EOP|0.000|0.000|50.000|200.000|0.000|50.000|Length above maximum",
                              "BANK|0.000|0.000|-5.000|0.000|1.000|-5.000|Elevation below minimum"}, Rows(text).Skip(1))
            End Sub)
    End Sub

    <Fact>
    Public Sub SurveyFigureReportChecksFiguresInsertedInTheDrawing()
        RunDialog(
            Sub(d)
                ChooseMode(d, d.Group_CheckList.Radio_SurveyFig)
                Dim text = CreateReport(d, ".txt")
                Assert.Contains(Strings.BreakingCheck_Html_DrawingName & " Test.dwg", text)
                ' Only the first cell of each row is compared, so this checks which figures are
                ' listed and in what order.
                Assert.Equal({"EOP", "CL"}, Rows(text).Skip(1).Select(Function(r) r.Split("|"c)(0)))
                Assert.Equal(3, d.ProgressBar_Creating.Maximum)
            End Sub)
        ' A drawing with no child elements gives the figure mode nothing to check, so the second
        ' run must show the no-figure message.
        Dim empty = Path.Combine(Path.GetTempPath(), "EmptyDrawing.xml")
        File.WriteAllText(empty, "<drawing name=""Empty.dwg"" />")
        RunDialog(
            Sub(d)
                ChooseMode(d, d.Group_CheckList.Radio_SurveyFig)
                Assert.Contains(Strings.BreakingCheckList_Msg_NoSurveyFig, Messages(Sub() Assert.Null(CreateReport(d, ".txt"))))
            End Sub, empty)
    End Sub

    <Fact>
    Public Sub SavesTheSameReportAsHtmlTxtAndCsv()
        RunDialog(
            Sub(d)
                ChooseMode(d, d.Group_CheckList.Radio_Surface)
                d.numericDeltaZ.Value = 5
                Dim html = CreateReport(d, ".html")
                ' In HTML the quotes become &quot; and the comma stays inside the single cell.
                Assert.Contains("<td align=""left"">Edge, &quot;north&quot;</td>", html)
                ' The upper-case ".CSV" extension must still give CSV output.
                Dim lines = CreateReport(d, ".CSV").Split({vbCrLf, vbLf}, StringSplitOptions.None)
                ' The CSV form of the first cell: quoted because it holds a comma, with its inner
                ' quotes doubled.
                Dim quoted = """Edge, """"north"""""""
                ' Each expected CSV line is a Road row with its first cell swapped for the quoted
                ' form and "|" replaced by ",".
                Assert.Equal(RoadRows.Select(Function(r) quoted & r.Substring(r.IndexOf("|"c)).Replace("|", ",")), lines.Where(Function(l) l.StartsWith(quoted)))
                ' The title appears as a line of its own in the CSV output.
                Assert.Contains(Strings.BreakingCheck_Html_Title, lines)
            End Sub)
    End Sub

    <Fact>
    Public Sub ProgressRunsThroughCountedStepsAndIsResetAlsoOnFailure()
        RunDialog(
            Sub(d)
                ChooseMode(d, d.Group_CheckList.Radio_Surface)
                CreateReport(d, ".txt")
                ' After a successful run, the progress bar keeps its step count of 5 and its value
                ' is back at 0.
                Assert.Equal({5, 0}, {d.ProgressBar_Creating.Maximum, d.ProgressBar_Creating.Value})
                d.Group_CheckList.ListView_CheckSource.Items(1).Checked = False
                ' The folder named by a new GUID does not exist, so saving to this path fails.
                Dim missing = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "report.txt")
                d.TextBox_SaveReport.Text = missing
                ' The null check skips messages without text; one message must name the failed
                ' path.
                Assert.Contains(Messages(AddressOf d.Button_CreateReport.PerformClick), Function(m) m IsNot Nothing AndAlso m.Contains(missing))
                ' With the second source unchecked the step count drops to 3, and the value is
                ' reset to 0 even though saving failed.
                Assert.Equal({3, 0}, {d.ProgressBar_Creating.Maximum, d.ProgressBar_Creating.Value})
                Assert.False(File.Exists(missing))
            End Sub)
    End Sub

    <Fact>
    Public Sub IntlSettingChangeSwitchesTheDecimalSeparator()
        ' The old LC_ALL value is kept so that Finally can restore it.
        Dim before = Environment.GetEnvironmentVariable("LC_ALL")
        ' The "intl" text goes in the LParam of the settings-change message (&H1A), which marks a
        ' change to regional settings.
        Dim intl = Marshal.StringToHGlobalAuto("intl")
        Try
            RunDialog(
                Sub(d)
                    ChooseMode(d, d.Group_CheckList.Radio_SurveyFig)
                    For Each locale In {"de_DE.UTF-8", "en_US.UTF-8"}
                        Environment.SetEnvironmentVariable("LC_ALL", locale)
                        ' WndProc is not public, so reflection is needed to hand it the
                        ' settings-change message.
                        GetType(UI_BreakingCheck).GetMethod("WndProc", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(d, {Message.Create(d.Handle, &H1A, IntPtr.Zero, intl)})
                        ' German formats decimals with a comma and US English with a point.
                        Dim separator = If(locale.StartsWith("de"), ",", ".")
                        Assert.Contains("EOP|0" & separator & "000|0" & separator & "000|50" & separator & "000", String.Join(vbLf, Rows(CreateReport(d, ".txt"))))
                    Next
                End Sub)
        Finally
            Environment.SetEnvironmentVariable("LC_ALL", before)
            ' After LC_ALL is restored, the cached culture is refreshed once more so that later
            ' tests see the restored locale.
            LocalizationUtilities.UpdateCachedCultureInfo(Message.Create(IntPtr.Zero, &H1A, IntPtr.Zero, intl))
            ' The unmanaged string is freed only after its last use in the message above.
            Marshal.FreeHGlobal(intl)
        End Try
    End Sub
End Class
