' Stand-in for the CAD host's land interop: the document, its database and its surfaces.
Namespace Autodesk.AECC.Interop.Land
    ''' <summary>
    ''' This stub defines only TIN and grid; the host's enum also lists TIN and grid volume
    ''' surfaces, which Drawing.Load cannot parse here.
    ''' </summary>
    Public Enum AeccSurfaceType
        aeccTinSurface
        aeccGridSurface
    End Enum

    Public Interface IAeccDatabase
        ReadOnly Property Surfaces As IEnumerable(Of IAeccSurface)
    End Interface

    Public Interface IAeccSurface
        ReadOnly Property Name As String
        ReadOnly Property DisplayName As String
        ReadOnly Property Description As String
        ReadOnly Property Type As AeccSurfaceType
        ReadOnly Property ObjectID As Long
    End Interface
End Namespace

Namespace Autodesk.AECC.Interop.UiLand
    Public Interface IAeccDocument
        ReadOnly Property Name As String
        ReadOnly Property Database As Global.Autodesk.AECC.Interop.Land.IAeccDatabase
    End Interface

    Public Interface IAeccApplication
        Sub Init(app As Object)
        ReadOnly Property ActiveDocument As IAeccDocument
    End Interface

    Public Class AeccApplication
        Implements IAeccApplication

        Private mHost As Global.Autodesk.AutoCAD.Interop.AcadApplication

        Public Sub Init(app As Object) Implements IAeccApplication.Init
            mHost = app
        End Sub

        Public ReadOnly Property ActiveDocument As IAeccDocument Implements IAeccApplication.ActiveDocument
            Get
                Return mHost.ActiveDrawing
            End Get
        End Property
    End Class
End Namespace
