' Stand-in for the CAD host's application: its module list, its help and the open drawing.
Namespace Autodesk.AutoCAD.Interop
    Public Interface IAcadApplication
        Function ListArx() As String()
        Sub LoadArx(name As String)
    End Interface

    Public Class AcadApplication
        Implements IAcadApplication

        Private ReadOnly mLoadedArx As New List(Of String)
        ''' <summary>The drawing open in the host, Nothing when none is.</summary>
        Public ActiveDrawing As Global.HostStub.Drawing

        Public Function ListArx() As String() Implements IAcadApplication.ListArx
            Return mLoadedArx.ToArray()
        End Function

        Public Sub LoadArx(name As String) Implements IAcadApplication.LoadArx
            mLoadedArx.Add(name)
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices
    Public NotInheritable Class Application
        Private Shared ReadOnly mApp As New Global.Autodesk.AutoCAD.Interop.AcadApplication

        Public Shared ReadOnly Property AcadApplication As Object
            Get
                Return mApp
            End Get
        End Property

        ''' <summary>The host's help; here a line naming the topic on the console.</summary>
        Public Shared Sub InvokeHelp(file As String, topic As String)
            Console.WriteLine("Help: " & topic)
        End Sub

        ''' <summary>Opens a drawing file (XML, see example/Sample.xml) as the active document.</summary>
        Public Shared Sub OpenDrawing(path As String)
            mApp.ActiveDrawing = Global.HostStub.Drawing.Load(path)
        End Sub

        Public Shared Sub CloseDrawing()
            mApp.ActiveDrawing = Nothing
        End Sub
    End Class
End Namespace
