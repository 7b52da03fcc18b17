Imports System.IO
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Windows.Forms
Imports HostApp = Autodesk.AutoCAD.ApplicationServices.Application

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Plays the host and the user: opens a drawing in the host stand-in, starts the report as the
''' host does and works the forms that open.
''' </summary>
Public Module Harness
    Public ReadOnly TestDrawing As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TestDrawing.xml")

    ''' <summary>Runs action; each form that opens meanwhile goes to handler, then is closed.</summary>
    Public Sub WithForms(action As Action, handler As Action(Of Form))
        Dim seen As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form)())
        Dim failure As Exception = Nothing
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso Not seen.Contains(x)).ToList()
                    seen.Add(f)
                    timer.Stop()
                    Try
                        handler(f)
                    Catch ex As Exception
                        failure = If(failure, ex)
                    End Try
                    If Not f.IsDisposed Then f.Close()
                    ' A box left invalid by a failed check keeps the dialog open; end it all the same.
                    If f.Visible Then f.Dispose()
                    timer.Start()
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        If failure IsNot Nothing Then ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>Opens the drawing and the dialog as the host does, and works the dialog.</summary>
    Public Sub RunDialog(action As Action(Of UI_BreakingCheck), Optional drawing As String = Nothing)
        HostApp.OpenDrawing(If(drawing, TestDrawing))
        WithForms(AddressOf UI_BreakingCheck.BreaklineCheck_RunReport, Sub(f) action(DirectCast(f, UI_BreakingCheck)))
    End Sub

    ''' <summary>The title and texts of each message box that action shows.</summary>
    Public Function Messages(action As Action) As List(Of String)
        Dim texts As New List(Of String)
        WithForms(action,
            Sub(f)
                Xunit.Assert.IsNotType(Of UI_BreakingCheck)(f)
                texts.Add(f.Text)
                texts.AddRange(f.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).
                    Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) CStr(x.GetValue(f))))
            End Sub)
        Return texts
    End Function

    ''' <summary>Saves the report at a new temp path with this extension; the file's text, Nothing if none.</summary>
    Public Function CreateReport(dialog As UI_BreakingCheck, extension As String) As String
        Dim savePath = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & extension)
        dialog.TextBox_SaveReport.Text = savePath
        dialog.Button_CreateReport.PerformClick()
        Return If(File.Exists(savePath), File.ReadAllText(savePath), Nothing)
    End Function

    Public Sub ChooseMode(dialog As UI_BreakingCheck, radio As RadioButton, Optional checkAll As Boolean = True)
        radio.Checked = True
        dialog.Group_CheckList.CheckBox_SelectAll.Checked = False
        dialog.Group_CheckList.CheckBox_SelectAll.Checked = checkAll
    End Sub
End Module
