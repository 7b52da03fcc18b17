Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports HostApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Strings = BreakingReports.My.Resources.LocalizedStrings

''' <summary>
''' Harness turns off parallel runs because every test shares the host application's one static
''' instance and its open drawing. Each test therefore opens or closes a drawing before it starts.
''' </summary>
Public Class DialogTests
    <Fact>
    Public Sub OpensWithDefaultsAndLoadsBreakingToolsOnce()
        ' The dialog is opened twice so that the check after the loop can show that a second start
        ' does not load the module again.
        For run = 1 To 2
            RunDialog(
                Sub(d)
                    ' NumericUpDown.Value is Decimal, hence the D literals. The order is maximum
                    ' length, elevation change, minimum elevation, maximum elevation.
                    Assert.Equal({100D, 1000D, 0D, 100D}, {d.numericMaxLength.Value, d.numericDeltaZ.Value, d.numericMinElev.Value, d.numericMaxElev.Value})
                    Assert.Equal(3, d.numericMaxElev.DecimalPlaces)
                    Assert.Equal(Strings.BreakingCheck_ToolTip_MinElev, d.ReportToolTip.GetToolTip(d.numericMinElev))
                    Assert.True(d.Group_CheckList.Radio_SurveyDB.Checked)
                End Sub)
        Next
        Dim host = CType(HostApp.AcadApplication, Global.Autodesk.AutoCAD.Interop.IAcadApplication)
        ' ListArx returns every name passed to LoadArx, repeats included, and the list lives in a
        ' shared static application. The count of one therefore covers every dialog opened so far
        ' in the run, not only these two.
        Assert.Equal(1, host.ListArx().Count(Function(a) a = "aeccuibreakingtools.arx"))
    End Sub

    <Fact>
    Public Sub WithoutDrawingShowsInitErrorAndNoDialog()
        ' With no active drawing the report must stop at a message box. Messages fails the test if
        ' the dialog itself opens.
        HostApp.CloseDrawing()
        Dim texts = Messages(AddressOf UI_BreakingCheck.BreaklineCheck_RunReport)
        ' Messages adds each form's title first and then its private string fields, so the title
        ' comes first.
        Assert.Equal(Strings.C3D_Msg_Title, texts.First())
        Assert.Contains(Strings.C3D_Msg_InitErr, texts)
    End Sub

    <Fact>
    Public Sub ListsProjectsInsertedBreaklineFiguresAndTinSurfaces()
        RunDialog(
            Sub(d)
                Dim list = d.Group_CheckList.ListView_CheckSource
                ' Each row is its subitems joined with "|". A leading "|" means the first column's
                ' text is empty. The expected rows come from TestDrawing.xml.
                Dim rows = Function() list.Items.Cast(Of ListViewItem)().Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text))).ToArray()
                Assert.Equal({"|Topo|/surveys/Topo", "|Stake|/surveys/Stake"}, rows())
                Assert.True(list.CheckBoxes)

                ' Passing False leaves select-all unchecked after ChooseMode switches the mode.
                ChooseMode(d, d.Group_CheckList.Radio_SurveyFig, False)
                Assert.Equal({"EOP", "CL"}, rows())
                Assert.Equal(2, list.Columns.Count)
                ' Or on Booleans does not short-circuit. The assertion fails if either the check
                ' boxes or select-all is enabled.
                Assert.False(list.CheckBoxes Or d.Group_CheckList.CheckBox_SelectAll.Enabled)

                ChooseMode(d, d.Group_CheckList.Radio_Surface, False)
                Assert.Equal({"|Road|Main road", "|Pond|Pond bed"}, rows())
                ' And here requires both the check boxes and select-all to be on.
                Assert.True(list.CheckBoxes And d.Group_CheckList.CheckBox_SelectAll.Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub SelectAllChecksAndUnchecksEveryRow()
        RunDialog(
            Sub(d)
                Dim items = d.Group_CheckList.ListView_CheckSource.Items.Cast(Of ListViewItem)()
                ' One row is checked first, so select-all must check the remaining rows rather
                ' than invert them. Clearing select-all must then uncheck every row, this one
                ' included.
                items.First().Checked = True
                d.Group_CheckList.CheckBox_SelectAll.Checked = True
                Assert.True(items.All(Function(i) i.Checked))
                d.Group_CheckList.CheckBox_SelectAll.Checked = False
                Assert.True(items.All(Function(i) Not i.Checked))
            End Sub)
    End Sub

    <Fact>
    Public Sub MinAboveMaxKeepsFocusAndShowsErrorUntilFixed()
        RunDialog(
            Sub(d)
                ' Moving focus to another box is what runs the box's validation. The test expects
                ' an invalid value to keep the focus and set the error.
                d.numericMinElev.Focus()
                ' 200 is above the default maximum elevation of 100 asserted in the first test.
                d.numericMinElev.Value = 200
                d.numericMaxLength.Focus()
                Assert.True(d.numericMinElev.Focused)
                Assert.Equal(Strings.Breakingcheck_UI_MinLessMax, d.ErrorProvider_Settings.GetError(d.numericMinElev))
                ' 50 lies between the minimum limit 0 and the maximum 100, so the error must
                ' clear.
                d.numericMinElev.Value = 50
                d.numericMaxLength.Focus()
                Assert.Equal("", d.ErrorProvider_Settings.GetError(d.numericMinElev))

                d.numericMaxElev.Focus()
                ' 10 is below the minimum, which is now 50 rather than the default 0.
                d.numericMaxElev.Value = 10
                d.numericMaxLength.Focus()
                Assert.True(d.numericMaxElev.Focused)
                Assert.Equal(Strings.BreakingCheck_UI_MaxGreaterMin, d.ErrorProvider_Settings.GetError(d.numericMaxElev))
                ' 60 is above the current minimum of 50, so the error must clear.
                d.numericMaxElev.Value = 60
                d.numericMaxLength.Focus()
                Assert.Equal("", d.ErrorProvider_Settings.GetError(d.numericMaxElev))
            End Sub)
    End Sub

    <Fact>
    Public Sub SaveButtonOpensDialogAndPathStartsAsHtmlInTemp()
        RunDialog(
            Sub(d)
                ' GetTempPath ends with a separator and GetDirectoryName gives the folder without
                ' one, so the trailing '/' is trimmed before comparing.
                Assert.Equal(Path.GetTempPath().TrimEnd("/"c), Path.GetDirectoryName(d.TextBox_SaveReport.Text))
                Assert.Equal(".html", Path.GetExtension(d.TextBox_SaveReport.Text))
                Dim opened As Form = Nothing
                ' WithForms catches the window that the button opens and closes it after the
                ' handler runs, so the click does not block the test.
                WithForms(AddressOf d.Button_Save.PerformClick, Sub(f) opened = f)
                Assert.Equal(GetType(CommonDialog), opened.GetType().DeclaringType)
            End Sub)
    End Sub

    <Fact>
    Public Sub HelpButtonAndF1OpenTheTopic()
        ' Application.InvokeHelp writes "Help: " and the topic to the console, so the console is
        ' captured. Finally restores it even when an assertion fails.
        Dim output As New StringWriter
        Dim console = System.Console.Out
        System.Console.SetOut(output)
        Try
            RunDialog(
                Sub(d)
                    d.Button_Help.PerformClick()
                    ' OnHelpRequested is protected, so reflection calls it the way an F1 press
                    ' would.
                    GetType(Control).GetMethod("OnHelpRequested", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(d, {New HelpEventArgs(Drawing.Point.Empty)})
                End Sub)
        Finally
            System.Console.SetOut(console)
        End Try
        ' Two lines are expected, one from the button and one from F1. Trim removes the carriage
        ' return left by splitting only on line feeds.
        Assert.Equal(2, output.ToString().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Count(Function(l) l.Trim() = "Help: IDH_AECC_SURFACE_BREAKLINE_CHECK_REPORT_DLG"))
    End Sub

    <Fact>
    Public Sub DoneAndEscCloseTheDialog()
        RunDialog(
            Sub(d)
                ' The handler still runs inside WithForms, so Visible shows whether Done has
                ' closed the dialog.
                d.Button_Done.PerformClick()
                Assert.False(d.Visible)
            End Sub)
        RunDialog(
            Sub(d)
                ' ProcessDialogKey is protected, so reflection passes Escape to it as the form's
                ' own key handling would.
                GetType(Form).GetMethod("ProcessDialogKey", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(d, {Keys.Escape})
                Assert.False(d.Visible)
            End Sub)
    End Sub
End Class
