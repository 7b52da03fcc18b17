' Stand-in for a drawing of the CAD host and its survey database, read from a plain XML file:
' <drawing name=""> holds <surface id="" name="" description="" type=""> elements with
' <breakline name="">x,y,z x,y,z ...</breakline>, and <project name="" path="" guid=""> elements
' with <figure name="" breakline="true|false" inDrawing="true|false">x,y,z ...</figure>.
Imports System.Globalization
Imports System.Xml.Linq
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.Survey
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AECC.Interop.UiSurvey

Namespace HostStub
    ''' <summary>A named polyline of x (easting), y (northing), z (elevation) vertices.</summary>
    Public Class Breakline
        Public Property Name As String
        Public ReadOnly Vertices As New List(Of Double())

        Friend Sub ReadFrom(e As XElement)
            Name = CStr(e.Attribute("name"))
            For Each vertex In e.Value.Split({" "c, ControlChars.Lf, ControlChars.Cr, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                Vertices.Add(vertex.Split(","c).Select(Function(v) Double.Parse(v, CultureInfo.InvariantCulture)).ToArray())
            Next
        End Sub
    End Class

    Public Class Surface
        Implements IAeccSurface

        Public Property Name As String Implements IAeccSurface.Name
        Public Property Description As String Implements IAeccSurface.Description
        Public Property Type As AeccSurfaceType Implements IAeccSurface.Type
        Public Property ObjectID As Long Implements IAeccSurface.ObjectID
        Public ReadOnly Breaklines As New List(Of Breakline)

        Public ReadOnly Property DisplayName As String Implements IAeccSurface.DisplayName
            Get
                Return Name
            End Get
        End Property
    End Class

    Public Class Figure
        Inherits Breakline
        Implements IAeccSurveyFigure

        Public Property InDrawing As Boolean
        Public Property IsBreakline As Boolean Implements IAeccSurveyFigure.IsBreakline

        Public ReadOnly Property FigureName As String Implements IAeccSurveyFigure.Name
            Get
                Return Name
            End Get
        End Property

        Public Function IsInDrawing(database As Object) As Boolean Implements IAeccSurveyFigure.IsInDrawing
            Return InDrawing AndAlso database IsNot Nothing
        End Function
    End Class

    Public Class SurveyProject
        Implements IAeccSurveyProject

        Public Property Name As String Implements IAeccSurveyProject.Name
        Public Property Path As String Implements IAeccSurveyProject.Path
        Public Property ProjectGUID As String Implements IAeccSurveyProject.ProjectGUID
        Public Property IsOpen As Boolean
        Public ReadOnly FigureList As New List(Of Figure)

        Public ReadOnly Property Figures As IEnumerable(Of IAeccSurveyFigure) Implements IAeccSurveyProject.Figures
            Get
                Return FigureList
            End Get
        End Property

        Public Sub OpenEx(readOnlyAccess As Boolean) Implements IAeccSurveyProject.OpenEx
            IsOpen = True
        End Sub

        Public Sub Close() Implements IAeccSurveyProject.Close
            IsOpen = False
        End Sub
    End Class

    ''' <summary>The open drawing: the land document and database, and the survey document.</summary>
    Public Class Drawing
        Implements IAeccDocument, IAeccDatabase, IAeccSurveyDocument

        Public Property Name As String Implements IAeccDocument.Name
        Public ReadOnly SurfaceList As New List(Of Surface)
        Public ReadOnly ProjectList As New List(Of SurveyProject)

        Public Shared Function Load(path As String) As Drawing
            Dim root = XDocument.Load(path).Root
            Dim drawing As New Drawing With {.Name = CStr(root.Attribute("name"))}
            For Each e In root.Elements("surface")
                Dim surface As New Surface With {
                    .Name = CStr(e.Attribute("name")), .Description = CStr(e.Attribute("description")),
                    .Type = [Enum].Parse(GetType(AeccSurfaceType), CStr(e.Attribute("type"))),
                    .ObjectID = CLng(e.Attribute("id"))}
                For Each b In e.Elements("breakline")
                    Dim line As New Breakline
                    line.ReadFrom(b)
                    surface.Breaklines.Add(line)
                Next
                drawing.SurfaceList.Add(surface)
            Next
            For Each e In root.Elements("project")
                Dim project As New SurveyProject With {
                    .Name = CStr(e.Attribute("name")), .Path = CStr(e.Attribute("path")), .ProjectGUID = CStr(e.Attribute("guid"))}
                For Each f In e.Elements("figure")
                    Dim figure As New Figure With {.IsBreakline = CBool(f.Attribute("breakline")), .InDrawing = CBool(f.Attribute("inDrawing"))}
                    figure.ReadFrom(f)
                    project.FigureList.Add(figure)
                Next
                drawing.ProjectList.Add(project)
            Next
            Return drawing
        End Function

        Public ReadOnly Property Database As IAeccDatabase Implements IAeccDocument.Database
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Surfaces As IEnumerable(Of IAeccSurface) Implements IAeccDatabase.Surfaces
            Get
                Return SurfaceList
            End Get
        End Property

        Public ReadOnly Property Projects As IEnumerable(Of IAeccSurveyProject) Implements IAeccSurveyDocument.Projects
            Get
                Return ProjectList
            End Get
        End Property
    End Class
End Namespace
