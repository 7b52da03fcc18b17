Imports System.IO

''' <summary>
''' Does the CAD host's part: opens a drawing (the path given, else the sample beside this program)
''' in the host stand-in and starts the report as the host does.
''' </summary>
Module Program
    <STAThread>
    Sub Main(args As String())
        Dim drawing As String = If(args.Length > 0, args(0), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample.xml"))
        ' A path that names no file opens no drawing, so the report's own message shows.
        If File.Exists(drawing) Then Global.Autodesk.AutoCAD.ApplicationServices.Application.OpenDrawing(drawing)
        UI_BreakingCheck.BreaklineCheck_RunReport()
    End Sub
End Module
