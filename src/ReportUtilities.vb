''' <summary>
''' Gives shared access to the running AutoCAD application and to Civil 3D land and survey COM
''' objects, plus a startup check, message boxes, and help and file launching. AeccApp and
''' AeccSurveyApp build and Init a new application wrapper on every read, so each read of AeccDoc,
''' AeccDb or AeccSurveyDoc starts from a fresh wrapper. RunReport is the entry path: InitCivil3D
''' requires an active document and database, makes sure the breaking tools ARX is loaded, and only
''' then shows the report form modally. Help and file launching swallow every exception, so callers
''' get no sign of failure.
''' </summary>
Friend Class ReportUtilities
    Public Const IDH_AECC_SURFACE_CROSSING_BREAKLINE_REPORT_DLG As String = "IDH_AECC_SURFACE_CROSSING_BREAKLINE_REPORT_DLG"
    Public Const IDH_AECC_SURFACE_BREAKLINE_CHECK_REPORT_DLG As String = "IDH_AECC_SURFACE_BREAKLINE_CHECK_REPORT_DLG"


    Public Declare Function GetUserDefaultLCID Lib "kernel32.dll" () As UInteger

    Public Shared ReadOnly Property AcadApp As Global.Autodesk.AutoCAD.Interop.IAcadApplication
        Get
            Return Global.Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        End Get
    End Property

    Public Shared ReadOnly Property AeccApp As Global.Autodesk.AECC.Interop.UiLand.IAeccApplication
        Get
            Dim app As New Global.Autodesk.AECC.Interop.UiLand.AeccApplication
            app.Init(AcadApp)

            Return app
        End Get
    End Property

    Public Shared ReadOnly Property AeccSurveyApp As Global.Autodesk.AECC.Interop.UiSurvey.IAeccSurveyApplication
        Get
            Dim app As New Global.Autodesk.AECC.Interop.UiSurvey.AeccSurveyApplication
            app.Init(AcadApp)

            Return app
        End Get
    End Property

    Public Shared ReadOnly Property AeccSurveyDoc As Global.Autodesk.AECC.Interop.UiSurvey.IAeccSurveyDocument
        Get
            Return AeccSurveyApp.ActiveDocument
        End Get
    End Property

    Public Shared ReadOnly Property AeccDoc As Global.Autodesk.AECC.Interop.UiLand.IAeccDocument
        Get
            Return AeccApp.ActiveDocument
        End Get
    End Property

    Public Shared ReadOnly Property AeccDb As Global.Autodesk.AECC.Interop.Land.IAeccDatabase
        Get
            Try
                ' Any exception, such as having no active document, becomes Nothing, and
                ' InitCivil3D treats Nothing as "not ready".
                Return AeccApp.ActiveDocument.Database
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    Public Shared Function InitCivil3D() As Boolean

        ' Or does not short-circuit, so AeccDb is read even when AeccDoc is Nothing. Its Try
        ' returns Nothing in that case instead of throwing.
        If IsNothing(AeccDoc) Or IsNothing(AeccDb) Then
            Return False
        End If
        LoadArxBreakingTools()
        Return True
    End Function

    Public Shared Sub ACADMsgBox(msg As String, Optional title As String = Nothing)
        If title Is Nothing Then
            title = My.Resources.LocalizedStrings.ReportUtilitie_Msg_Title
        End If
        ' The title falls back to the localized default when none is given.
        MsgBox(msg, MsgBoxStyle.OkOnly, title)
    End Sub

    Public Shared Sub RunReport(frm As Windows.Forms.Form)

        If Not ReportUtilities.InitCivil3D() Then
            ReportUtilities.ACADMsgBox(My.Resources.LocalizedStrings.C3D_Msg_InitErr, My.Resources.LocalizedStrings.C3D_Msg_Title)
            Return
        End If

        ' ShowDialog blocks until the user closes the form.
        frm.ShowDialog()
        frm = Nothing
    End Sub

    Private Shared Sub LoadArxBreakingTools()

        ' check arx's loaded
        Dim arxList As String() = AcadApp.ListArx
        Dim arxFound As Boolean = False
        For Each a As String In arxList
            ' The comparison is exact and case-sensitive against the names ListArx returns. A name
            ' differing only in case is not matched, and LoadArx is then called.
            If a = "aeccuibreakingtools.arx" Then
                arxFound = True
                Exit For
            End If
        Next
        'try to load
        If Not arxFound Then
            AcadApp.LoadArx("aeccuibreakingtools.arx")
        End If
    End Sub

    Public Shared Sub OpenHelp(topic As String)
        Try
            Global.Autodesk.AutoCAD.ApplicationServices.Application.InvokeHelp(String.Empty, topic)
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Sub OpenFileByDefaultBrowser(fileName As String)
        Try
            Process.Start(fileName)
        Catch ex As Exception

        End Try
    End Sub


End Class
