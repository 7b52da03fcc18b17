' Drives a three-mode picker for report sources: survey databases, survey figures, or TIN
' surfaces. Choosing a radio button rebuilds ListView_CheckSource from scratch with that mode's
' columns and rows. Projects and figures come through ReportUtilities.AeccSurveyDoc, and surfaces
' come through ReportUtilities.AeccDb. Database and surface rows carry their source object in Tag
' and are chosen by checkbox, while figure rows hold only a name and have no checkbox.
' readyToCreate and progressSteps read the same list and radio state, so they reflect whichever
' mode was selected last.
Imports System.Windows.Forms.Application
Imports System.IO
Imports Autodesk.AECC.Interop.Survey
Imports Autodesk.AECC.Interop.Land

Public Class BreakingCheckList

    ''' <summary>
    ''' Shows a localized message and returns False when the selected mode has nothing to report,
    ''' and returns True if no radio button is checked. Figure mode counts all rows because its list
    ''' has no checkboxes, while the other modes count only checked rows.
    ''' </summary>
    Public Function readyToCreate() As Boolean
        ' return true if it's ok to go ahead to create report
        ' criteria: at least one object to report
        readyToCreate = True

        If Radio_SurveyFig.Checked Then
            If ListView_CheckSource.Items.Count = 0 Then
                ReportUtilities.ACADMsgBox(My.Resources.LocalizedStrings.BreakingCheckList_Msg_NoSurveyFig)
                readyToCreate = False
            End If
        ElseIf Radio_Surface.Checked Then
            If ListView_CheckSource.CheckedItems.Count = 0 Then
                ReportUtilities.ACADMsgBox(My.Resources.LocalizedStrings.BreakingCheckList_Msg_NoSurface)
                readyToCreate = False
            End If
        ElseIf Radio_SurveyDB.Checked Then
            If ListView_CheckSource.CheckedItems.Count = 0 Then
                ReportUtilities.ACADMsgBox(My.Resources.LocalizedStrings.BreakingCheckList_Msg_NoSurveyDB)
                readyToCreate = False
            End If
        End If


    End Function


    ''' <summary>
    ''' Database and surface modes take two steps per checked source, so three checked surfaces give
    ''' 6. Figure mode is a fixed 2, however many figures are listed.
    ''' </summary>
    Public Function progressSteps() As Integer

        If Radio_SurveyFig.Checked Then
            ' 2 steps
            progressSteps = 2
        Else
            progressSteps = ListView_CheckSource.CheckedItems.Count * 2
        End If

    End Function


    ''' <summary>
    ''' A radio button raises CheckedChanged both when it is cleared and when it is set, so only the
    ''' newly selected button's handler passes this test and rebuilds the list.
    ''' </summary>
    Private Sub Radio_SurveyDB_CheckedChanged(sender As Object, e As EventArgs) Handles Radio_SurveyDB.CheckedChanged
        If Radio_SurveyDB.Checked = True Then
            CheckBox_SelectAll.Enabled = True
            ' Clear removes columns as well as rows, so this mode's columns must be added again
            ' below.
            ListView_CheckSource.Clear()
            ListView_CheckSource.View = View.Details
            ListView_CheckSource.CheckBoxes = True
            ListView_CheckSource.FullRowSelect = True
            ListView_CheckSource.MultiSelect = True
            ListView_CheckSource.AutoArrange = False

            ListView_CheckSource.Columns.Add(My.Resources.LocalizedStrings.BreakingCheckList_Column_Include, 50, HorizontalAlignment.Left)
            ListView_CheckSource.Columns.Add(My.Resources.LocalizedStrings.BreakingCheckList_Column_Name, 100, HorizontalAlignment.Left)
            ListView_CheckSource.Columns.Add(My.Resources.LocalizedStrings.BreakingCheckList_Column_Path, 150, HorizontalAlignment.Left)
            For Each sp As IAeccSurveyProject In ReportUtilities.AeccSurveyDoc.Projects
                Dim newItem As New ListViewItem
                newItem.Tag = sp
                ' The item's own text stays empty under the Include column, which shows only the
                ' checkbox, and these subitems fill the Name and Path columns.
                newItem.SubItems.Add(sp.Name)
                newItem.SubItems.Add(sp.Path)

                ListView_CheckSource.Items.Add(newItem)
            Next
        End If
    End Sub

    Private Sub Radio_SurveyFig_CheckedChanged(sender As Object, e As EventArgs) Handles Radio_SurveyFig.CheckedChanged
        Dim sp As IAeccSurveyProject
        If Radio_SurveyFig.Checked Then
            ' CheckBox_SelectAll sets every row's check, and figure rows have none.
            CheckBox_SelectAll.Enabled = False
            ListView_CheckSource.Clear()
            ListView_CheckSource.View = View.Details
            ListView_CheckSource.CheckBoxes = False
            ListView_CheckSource.FullRowSelect = True
            ListView_CheckSource.MultiSelect = True
            ListView_CheckSource.AutoArrange = False

            ListView_CheckSource.Columns.Add(My.Resources.LocalizedStrings.BreakingCheckList_Column_Name, 100, HorizontalAlignment.Left)
            ListView_CheckSource.Columns.Add(My.Resources.LocalizedStrings.BreakingCheckList_Column_Description, 150, HorizontalAlignment.Left)
            For Each sp In ReportUtilities.AeccSurveyDoc.Projects
                ' Each project is opened to read its figures and is closed again before the next
                ' project is read.
                sp.OpenEx(True)
                For Each f As IAeccSurveyFigure In sp.Figures
                    ' Only breakline figures present in the current drawing are listed. The name
                    ' is stored as the item text with no Tag, so a reader of this list gets names
                    ' only.
                    If f.IsBreakline And f.IsInDrawing(ReportUtilities.AeccDb) Then
                        Dim newItem As New ListViewItem
                        newItem.Text = f.Name

                        ListView_CheckSource.Items.Add(newItem)
                    End If
                Next
                sp.Close()

            Next

        End If
    End Sub

    Private Sub Radio_Surface_CheckedChanged(sender As Object, e As EventArgs) Handles Radio_Surface.CheckedChanged
        If Radio_Surface.Checked = True Then
            CheckBox_SelectAll.Enabled = True
            ListView_CheckSource.Clear()
            ListView_CheckSource.View = View.Details
            ListView_CheckSource.CheckBoxes = True
            ListView_CheckSource.FullRowSelect = True
            ListView_CheckSource.MultiSelect = True
            ListView_CheckSource.AutoArrange = False

            ListView_CheckSource.Columns.Add(My.Resources.LocalizedStrings.BreakingCheckList_Column_Include, 50, HorizontalAlignment.Left)
            ListView_CheckSource.Columns.Add(My.Resources.LocalizedStrings.BreakingCheckList_Column_Name, 100, HorizontalAlignment.Left)
            ListView_CheckSource.Columns.Add(My.Resources.LocalizedStrings.BreakingCheckList_Column_Description, 150, HorizontalAlignment.Left)
            For Each s As IAeccSurface In ReportUtilities.AeccDb.Surfaces
                ' Only TIN surfaces are offered, and every other surface type is skipped.
                If s.Type = AeccSurfaceType.aeccTinSurface Then

                    Dim newItem As New ListViewItem
                    newItem.Tag = s
                    newItem.SubItems.Add(s.DisplayName)
                    newItem.SubItems.Add(s.Description)

                    ListView_CheckSource.Items.Add(newItem)
                End If
            Next
        End If
    End Sub

    Private Sub BreakingCheckList_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Returning here keeps the designer from running the Civil 3D queries behind the radio
        ' handlers. Checking Radio_SurveyDB below raises its CheckedChanged handler when the state
        ' changes, which fills the list with survey projects before the captions are set.
        If DesignMode Then Exit Sub
        ' set initial state
        Radio_SurveyDB.Checked = True
        Group_List.Text = My.Resources.LocalizedStrings.BreakingCheckList_Group_Title
        Radio_SurveyDB.Text = My.Resources.LocalizedStrings.BreakingCheckList_Radio_SurveyDB
        Radio_SurveyFig.Text = My.Resources.LocalizedStrings.BreakingCheckList_Radio_SurveyFig
        Radio_Surface.Text = My.Resources.LocalizedStrings.BreakingCheckList_Radio_Surface

        ToolTipCheckList.SetToolTip(Radio_SurveyDB, My.Resources.LocalizedStrings.BreakingCheckList_ToolTip_SurveyDB)
        ToolTipCheckList.SetToolTip(Radio_SurveyFig, My.Resources.LocalizedStrings.BreakingCheckList_ToolTip_SurveyFig)
        ToolTipCheckList.SetToolTip(Radio_Surface, My.Resources.LocalizedStrings.BreakingCheckList_ToolTip_Surface)

    End Sub

    ''' <summary>
    ''' Copies the box's state onto every row and overwrites any checks the user set on single rows.
    ''' </summary>
    Private Sub CheckBox_SelectAll_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_SelectAll.CheckedChanged
        For Each l As ListViewItem In Me.ListView_CheckSource.Items
            l.Checked = CheckBox_SelectAll.Checked
        Next
    End Sub
End Class
