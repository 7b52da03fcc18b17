' Collects four limits (maximum segment length, maximum elevation change, minimum and maximum
' elevation) and runs a breakline check on the source kind chosen in Group_CheckList: survey
' databases, survey figures or surfaces. Button_CreateReport_Click calls WriteHTMLReport, which
' calls createCheckReport to pick one of the three create*CheckReport methods. Each of those fills
' SegmentCheckResult sections with description lines and rows from
' BreakingToolsWrap.BreakingTools. AppendReport then renders each section as an HTML table, and
' the temp HTML is converted to the chosen save file and opened. The progress controller built in
' Load is shared state, advanced by the writer and by every source method, so Load must run before
' a report is created.
Imports BreakingToolsWrap
Imports System.ComponentModel
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.Survey

Public Class UI_BreakingCheck
    ''' <summary>
    ''' Created in Load and stepped from WriteHTMLReport and the per-source methods, so every step
    ''' during one report lands on the same bar.
    ''' </summary>
    Private ctlProgressBar As Report.CtrlProgressBar
    ''' <summary>
    ''' Supplies the final SavePath and ReportFileType that the temp HTML report is converted into.
    ''' </summary>
    Private ctlSaveReport As Report.CtrlSaveReportFile

    'breaklineName, startNorthing, startEasting, startElev, endNorthing, endEasting, endElev, problem
    Friend Class SegmentCheckResult
        ''' <summary>
        ''' Header lines rendered above this section's table: the source name and details followed
        ''' by the four limits used.
        ''' </summary>
        Public mDescriptions As New List(Of String) 'report description
        ''' <summary>
        ''' Rows filled by the BreakingToolsWrap calls; each entry becomes one table row, and an
        ''' empty list leaves a table with only the header row.
        ''' </summary>
        Public mCheckDatas As New List(Of SegmentCheckData)
    End Class

    ''' <summary>
    ''' entrance of the breakline check report
    ''' </summary>
    Public Shared Sub BreaklineCheck_RunReport()
        ' A fresh form instance is created and handed to the shared report runner, so the limits
        ' start from the defaults set in Load each time.
        Dim settings As New UI_BreakingCheck

        ReportUtilities.RunReport(settings)
    End Sub

    '''<summary>Setup dialog components for drawing.</summary>
    Private Sub UI_BreakingCheck_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'init breaklines segment
        numericMaxLength.Minimum = 0
        ' Minimum and Maximum are set before Value because NumericUpDown rejects a Value outside
        ' its current range; three decimal places make 100 display as 100.000.
        numericMaxLength.Maximum = Integer.MaxValue
        numericMaxLength.Value = 100
        numericMaxLength.DecimalPlaces = 3
        numericMaxLength.Increment = 100

        'init max delta Z
        numericDeltaZ.Minimum = 0
        numericDeltaZ.Maximum = Integer.MaxValue
        numericDeltaZ.Value = 1000
        numericDeltaZ.DecimalPlaces = 3
        numericDeltaZ.Increment = 100

        'init min elevation
        numericMinElev.Minimum = Integer.MinValue
        numericMinElev.Maximum = Integer.MaxValue
        ' Defaults of 0 for minimum and 100 for maximum elevation satisfy the min <= max check
        ' enforced by the Validating handlers below.
        numericMinElev.Value = 0
        numericMinElev.DecimalPlaces = 3
        numericMinElev.Increment = 100

        'init max elevation
        numericMaxElev.Minimum = Integer.MinValue
        numericMaxElev.Maximum = Integer.MaxValue
        numericMaxElev.Value = 100
        numericMaxElev.DecimalPlaces = 3
        numericMaxElev.Increment = 100

        ' The progress controller and save-file controller exist only after this point, so report
        ' creation depends on Load having run.
        ctlProgressBar = New Report.CtrlProgressBar
        ctlProgressBar.Initialize(ProgressBar_Creating, GroupBox_Progress)
        ctlSaveReport = New Report.CtrlSaveReportFile(TextBox_SaveReport, Button_Save)

        setToolTips()
    End Sub
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' The cached culture is refreshed on each window message before default handling, so later
        ' ConsiderLocalSettings calls format with current settings.
        LocalizationUtilities.UpdateCachedCultureInfo(m)
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Reads the controls' Decimal values at call time; each source method calls it again, so every
    ''' source is checked with the limits shown when the report starts.
    ''' </summary>
    Private Function getCheckParameter() As BreakingToolsWrap.CheckParameter
        Dim param As New BreakingToolsWrap.CheckParameter
        param.maxLength = Me.numericMaxLength.Value
        param.maxDeltaZ = Me.numericDeltaZ.Value
        param.maxElev = Me.numericMaxElev.Value
        param.minElev = Me.numericMinElev.Value

        Return param
    End Function

    ''' <summary>
    ''' localized string for tooltips
    ''' </summary>
    Private Sub setToolTips()
        ReportToolTip.SetToolTip(numericMaxLength, My.Resources.LocalizedStrings.BreakingCheck_ToolTip_MaxLen)
        ReportToolTip.SetToolTip(numericDeltaZ, My.Resources.LocalizedStrings.BreakingCheck_ToolTip_MaxDeltaZ)
        ReportToolTip.SetToolTip(numericMaxElev, My.Resources.LocalizedStrings.BreakingCheck_ToolTip_MaxElev)
        ReportToolTip.SetToolTip(numericMinElev, My.Resources.LocalizedStrings.BreakingCheck_ToolTip_MinElev)
    End Sub

    Private Sub Button_Help_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Help.Click
        ReportUtilities.OpenHelp(ReportUtilities.IDH_AECC_SURFACE_BREAKLINE_CHECK_REPORT_DLG)
    End Sub
    ''' <summary>
    ''' Help event triggered by pressing F1 or the Help button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="hlpevent"></param>
    Private Sub UI_HelpRequested(ByVal sender As Object, ByVal hlpevent As HelpEventArgs) Handles Me.HelpRequested
        Button_Help_Click(sender, hlpevent)
    End Sub

    Private Sub Button_Done_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_Done.Click
        Me.Close()
    End Sub
    Private Sub Button_CreateReport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_CreateReport.Click

        ' Stops before the progress bar starts if the check list says nothing can be created yet;
        ' the bar is sized one step above the list's own step count.
        If Not Group_CheckList.readyToCreate() Then Return
        'configure progress dialogs
        Me.ctlProgressBar.ProgressBegin(Group_CheckList.progressSteps() + 1)

        'get report in html path
        Dim strHtmlReportPath As String
        ' On any failure the bar is closed, the error is shown and the method returns before the
        ' browser step, so no report file opens.
        Try
            'output html file
            strHtmlReportPath = Report.ReportConverter.GetRandomTempHtmlPath()
            ' The full HTML is written to a random temp path first; only the converter writes to
            ' SavePath, in the chosen file type.
            WriteHTMLReport(strHtmlReportPath)

            ''render html template with scripts and generate file
            ''in txt or csv formatting
            Report.ReportConverter.GenerateReportFileFromHTML(strHtmlReportPath, ctlSaveReport.SavePath, ctlSaveReport.ReportFileType)

        Catch ex As Exception

            Me.ctlProgressBar.ProgressEnd()
            ReportUtilities.ACADMsgBox(ex.Message)
            Return
        End Try

        'open html file by default browser
        Me.ctlProgressBar.ProgressEnd()

        ' Opens the converted file at SavePath, not the temp HTML, and runs only when the Try
        ' block finished without an exception.
        ReportUtilities.OpenFileByDefaultBrowser(ctlSaveReport.SavePath)
    End Sub

    ''' <summary>
    ''' create HTML by calculation results
    ''' </summary>
    ''' <param name="fileName"></param>
    ''' <remarks></remarks>
    Private Sub WriteHTMLReport(ByVal fileName As String)
        ' Order matters: the header, title, user settings and date come first, then one progress
        ' step, then one section per check result, then the body and HTML are closed.
        Dim reportWriter As New Report.ReportWriter(fileName)

        reportWriter.HtmlBegin()

        ' Render header. Note: putting this early will allow browsers to start downloading Javascripts early
        reportWriter.RenderHeader(My.Resources.LocalizedStrings.BreakingCheck_Html_Title)
        reportWriter.BodyBegin()
        ' Output title and date
        reportWriter.RenderH(My.Resources.LocalizedStrings.BreakingCheck_Html_Title, 1, "center")
        reportWriter.RenderUserSetting()
        reportWriter.RenderDateInfo()

        Me.ctlProgressBar.PerformStep()

        ' All checks run here before any section is appended, so the source methods' progress
        ' steps happen first and the rendering loop adds one more step per section.
        Dim reportResults = createCheckReport()

        For Each result In reportResults
            AppendReport(reportWriter, result)
            Me.ctlProgressBar.PerformStep()
        Next

        ' Finish up and save
        reportWriter.BodyEnd()
        reportWriter.HtmlEnd()
    End Sub

    Private Sub AppendReport(ByVal oHtmlWriter As Report.ReportWriter, ByVal resTable As SegmentCheckResult)
        ' Each section is a rule, its description lines, a break and a full-width bordered table;
        ' the eight header cells must stay in the same order as the eight data cells below.
        oHtmlWriter.RenderHr()
        For Each desc In resTable.mDescriptions
            oHtmlWriter.RenderLine(desc, False)
        Next
        oHtmlWriter.RenderBr()
        oHtmlWriter.TableBegin("1", "100%")
        'render header row 
        oHtmlWriter.TrBegin()
        oHtmlWriter.RenderTd(My.Resources.LocalizedStrings.BreakingCheck_Html_Column_BreaklineName, True, "left", Nothing, Nothing, Nothing, Nothing, Nothing)
        oHtmlWriter.RenderTd(My.Resources.LocalizedStrings.BreakingCheck_Html_Column_StartNorthing, True, "left", Nothing, Nothing, Nothing, Nothing, Nothing)
        oHtmlWriter.RenderTd(My.Resources.LocalizedStrings.BreakingCheck_Html_Column_StartEasting, True, "left", Nothing, Nothing, Nothing, Nothing, Nothing)
        oHtmlWriter.RenderTd(My.Resources.LocalizedStrings.BreakingCheck_Html_Column_StartElev, True, "left", Nothing, Nothing, Nothing, Nothing, Nothing)
        oHtmlWriter.RenderTd(My.Resources.LocalizedStrings.BreakingCheck_Html_Column_EndNorthing, True, "left", Nothing, Nothing, Nothing, Nothing, Nothing)
        oHtmlWriter.RenderTd(My.Resources.LocalizedStrings.BreakingCheck_Html_Column_EndEasting, True, "left", Nothing, Nothing, Nothing, Nothing, Nothing)
        oHtmlWriter.RenderTd(My.Resources.LocalizedStrings.BreakingCheck_Html_Column_EndElevation, True, "left", Nothing, Nothing, Nothing, Nothing, Nothing)
        oHtmlWriter.RenderTd(My.Resources.LocalizedStrings.BreakingCheck_Html_Column_Problem, True, "left", Nothing, Nothing, Nothing, Nothing, Nothing)
        oHtmlWriter.TrEnd()

        ' Coordinates and elevations go through ConsiderLocalSettings for local number formatting,
        ' while the breakline name and the problem text are written as they are.
        For Each data In resTable.mCheckDatas
            oHtmlWriter.TrBegin()
            oHtmlWriter.RenderTd(data.breaklineName, False, "left", Nothing, Nothing, Nothing, Nothing, Nothing)
            oHtmlWriter.RenderTd(LocalizationUtilities.ConsiderLocalSettings(data.startNorthing), False, "left", Nothing, Nothing, Nothing, Nothing, Nothing)
            oHtmlWriter.RenderTd(LocalizationUtilities.ConsiderLocalSettings(data.startEasting), False, "left", Nothing, Nothing, Nothing, Nothing, Nothing)
            oHtmlWriter.RenderTd(LocalizationUtilities.ConsiderLocalSettings(data.startElevation), False, "left", Nothing, Nothing, Nothing, Nothing, Nothing)
            oHtmlWriter.RenderTd(LocalizationUtilities.ConsiderLocalSettings(data.endNorthing), False, "left", Nothing, Nothing, Nothing, Nothing, Nothing)
            oHtmlWriter.RenderTd(LocalizationUtilities.ConsiderLocalSettings(data.endEasting), False, "left", Nothing, Nothing, Nothing, Nothing, Nothing)
            oHtmlWriter.RenderTd(LocalizationUtilities.ConsiderLocalSettings(data.endElevation), False, "left", Nothing, Nothing, Nothing, Nothing, Nothing)
            oHtmlWriter.RenderTd(data.problem, False, "left", Nothing, Nothing, Nothing, Nothing, Nothing)
            oHtmlWriter.TrEnd()
        Next
        oHtmlWriter.TableEnd()
        oHtmlWriter.RenderBr()
    End Sub

    ''' <summary>
    ''' Only the first checked radio button is honoured; if none is checked the list stays empty and
    ''' the report holds only the title, settings and date.
    ''' </summary>
    Private Function createCheckReport() As List(Of SegmentCheckResult)
        Dim result As New List(Of SegmentCheckResult)
        If Group_CheckList.Radio_SurveyDB.Checked Then
            createSurveyDBCheckReport(result)
        ElseIf Group_CheckList.Radio_SurveyFig.Checked Then
            createSurveyFigCheckReport(result)
        ElseIf Group_CheckList.Radio_Surface.Checked Then
            createSurfacesCheckReport(result)
        End If

        Return result
    End Function


    ''' <summary>
    ''' Produces one section and one progress step per checked list item; each item's Tag must hold
    ''' an IAeccSurface, whose ObjectID is passed as an IntPtr to the wrapper that fills the rows.
    ''' </summary>
    Private Sub createSurfacesCheckReport(ByRef reportResults As List(Of SegmentCheckResult))
        For Each source As ListViewItem In Group_CheckList.ListView_CheckSource.CheckedItems
            Dim surf As IAeccSurface = CType(source.Tag, IAeccSurface)

            'desc
            Dim desc As New SegmentCheckResult
            desc.mDescriptions.Add(My.Resources.LocalizedStrings.BreakingCheck_Html_SurfaceName & " " & surf.Name)
            desc.mDescriptions.Add(My.Resources.LocalizedStrings.BreakingCheck_Html_SurfaceDesc & " " & surf.Description)
            addCheckRulesDescription(desc.mDescriptions)

            Dim surfObj As IntPtr = CType(surf.ObjectID, IntPtr)
            BreakingToolsWrap.BreakingTools.getSurfacesCheckReport(surfObj, getCheckParameter, desc.mCheckDatas)

            reportResults.Add(desc)

            Me.ctlProgressBar.PerformStep()
        Next
    End Sub

    ''' <summary>
    ''' Uses the controls' displayed Text rather than Value, so the report shows the formatted
    ''' figure, e.g. "100.000", appended directly after the label with no separator.
    ''' </summary>
    Private Sub addCheckRulesDescription(ByVal desc As List(Of String))
        desc.Add(My.Resources.LocalizedStrings.BreakingCheck_UI_Label_MaxLen & LocalizationUtilities.ConsiderLocalSettings(numericMaxLength.Text))
        desc.Add(My.Resources.LocalizedStrings.BreakingCheck_UI_Label_MaxDeltaZ & LocalizationUtilities.ConsiderLocalSettings(numericDeltaZ.Text))
        desc.Add(My.Resources.LocalizedStrings.BreakingCheck_UI_Label_MinElev & LocalizationUtilities.ConsiderLocalSettings(numericMinElev.Text))
        desc.Add(My.Resources.LocalizedStrings.BreakingCheck_UI_Label_MaxElev & LocalizationUtilities.ConsiderLocalSettings(numericMaxElev.Text))
    End Sub

    ''' <summary>
    ''' The survey figures of the current drawing form one section with one progress step; the
    ''' checked list items are not read in this case.
    ''' </summary>
    Private Sub createSurveyFigCheckReport(ByRef reportResults As List(Of SegmentCheckResult))
        Dim desc As New SegmentCheckResult
        desc.mDescriptions.Add(My.Resources.LocalizedStrings.BreakingCheck_Html_DrawingName & " " & ReportUtilities.AeccDoc.Name)
        addCheckRulesDescription(desc.mDescriptions)

        BreakingToolsWrap.BreakingTools.getSurveyFigCheckReport(getCheckParameter, desc.mCheckDatas)
        reportResults.Add(desc)

        Me.ctlProgressBar.PerformStep()
    End Sub

    ''' <summary>
    ''' Each checked survey database is opened before its check runs by ProjectGUID and closed after
    ''' its section is added, then one progress step is taken.
    ''' </summary>
    Private Sub createSurveyDBCheckReport(ByRef reportResults As List(Of SegmentCheckResult))
        For Each survey As ListViewItem In Group_CheckList.ListView_CheckSource.CheckedItems
            Dim surveyDB As IAeccSurveyProject = CType(survey.Tag, IAeccSurveyProject)
            surveyDB.OpenEx(True)

            Dim desc As New SegmentCheckResult
            desc.mDescriptions.Add(My.Resources.LocalizedStrings.BreakingCheck_Html_SurveyDBName & " " & surveyDB.Name)
            desc.mDescriptions.Add(My.Resources.LocalizedStrings.BreakingCheck_Html_SurveyDBPath & " " & surveyDB.Path)
            addCheckRulesDescription(desc.mDescriptions)

            BreakingToolsWrap.BreakingTools.getSurveyDBCheckReport(surveyDB.ProjectGUID, getCheckParameter, desc.mCheckDatas)
            reportResults.Add(desc)
            surveyDB.Close()

            Me.ctlProgressBar.PerformStep()
        Next
    End Sub

    ''' <summary>
    ''' A minimum above the maximum cancels the focus change, selects the text and shows the error;
    ''' equal values pass, while for example 150 against 100 is refused.
    ''' </summary>
    Private Sub numericMinElev_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles numericMinElev.Validating
        If numericMinElev.Value > numericMaxElev.Value Then
            e.Cancel = True
            Me.numericMinElev.Select(0, Me.numericMinElev.Text.Length)
            Me.ErrorProvider_Settings.SetError(Me.numericMinElev, My.Resources.LocalizedStrings.Breakingcheck_UI_MinLessMax)
        End If
    End Sub

    ''' <summary>
    ''' Validated fires only after Validating was not cancelled, so the error is cleared only once
    ''' the minimum is no longer above the maximum.
    ''' </summary>
    Private Sub numericMinElev_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles numericMinElev.Validated
        Me.ErrorProvider_Settings.SetError(Me.numericMinElev, "")
    End Sub


    ''' <summary>
    ''' Repeats the same comparison from the maximum's side, so lowering the maximum below the
    ''' minimum is caught in this field as well.
    ''' </summary>
    Private Sub numericMaxElev_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles numericMaxElev.Validating
        If numericMinElev.Value > numericMaxElev.Value Then
            e.Cancel = True
            Me.numericMaxElev.Select(0, Me.numericMaxElev.Text.Length)
            Me.ErrorProvider_Settings.SetError(Me.numericMaxElev, My.Resources.LocalizedStrings.BreakingCheck_UI_MaxGreaterMin)
        End If
    End Sub

    ''' <summary>
    ''' Clears only this field's error; any error shown on the minimum field is cleared by that
    ''' field's own Validated handler.
    ''' </summary>
    Private Sub numericMaxElev_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles numericMaxElev.Validated
        Me.ErrorProvider_Settings.SetError(Me.numericMaxElev, "")
    End Sub
End Class
