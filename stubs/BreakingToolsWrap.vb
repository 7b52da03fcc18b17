' Stand-in for the CAD host's breaking-tools module: checks the segments of breaklines against
' the rules and lists every segment that breaks one.
Imports System.Globalization
Imports Autodesk.AutoCAD.Interop
Imports HostStub

Namespace BreakingToolsWrap
    Public Class CheckParameter
        Public maxLength As Double
        Public maxDeltaZ As Double
        Public minElev As Double
        Public maxElev As Double
    End Class

    ''' <summary>One segment that breaks a rule; numbers with "." and three decimals.</summary>
    Public Class SegmentCheckData
        Public breaklineName As String
        Public startNorthing As String
        Public startEasting As String
        Public startElevation As String
        Public endNorthing As String
        Public endEasting As String
        Public endElevation As String
        Public problem As String
    End Class

    Public Class BreakingTools
        Private Shared ReadOnly Property ActiveDrawing As Drawing
            Get
                Return CType(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication, AcadApplication).ActiveDrawing
            End Get
        End Property

        ''' <summary>Checks the breaklines of the surface with the given object ID.</summary>
        Public Shared Sub getSurfacesCheckReport(surfaceId As IntPtr, param As CheckParameter, result As List(Of SegmentCheckData))
            For Each surface In ActiveDrawing.SurfaceList.Where(Function(s) s.ObjectID = surfaceId.ToInt64())
                For Each line In surface.Breaklines
                    checkBreakline(line, param, result)
                Next
            Next
        End Sub

        ''' <summary>Checks the breakline figures of the survey project with the given GUID.</summary>
        Public Shared Sub getSurveyDBCheckReport(projectGuid As String, param As CheckParameter, result As List(Of SegmentCheckData))
            For Each project In ActiveDrawing.ProjectList.Where(Function(p) p.ProjectGUID = projectGuid)
                For Each figure In project.FigureList.Where(Function(f) f.IsBreakline)
                    checkBreakline(figure, param, result)
                Next
            Next
        End Sub

        ''' <summary>Checks every breakline figure inserted in the open drawing.</summary>
        Public Shared Sub getSurveyFigCheckReport(param As CheckParameter, result As List(Of SegmentCheckData))
            Dim drawing = ActiveDrawing
            For Each project In drawing.ProjectList
                For Each figure In project.FigureList.Where(Function(f) f.IsBreakline AndAlso f.IsInDrawing(drawing))
                    checkBreakline(figure, param, result)
                Next
            Next
        End Sub

        Private Shared Sub checkBreakline(line As Breakline, param As CheckParameter, result As List(Of SegmentCheckData))
            For i = 1 To line.Vertices.Count - 1
                Dim p0 = line.Vertices(i - 1), p1 = line.Vertices(i)
                Dim problems As New List(Of String)
                If Math.Sqrt((p1(0) - p0(0)) ^ 2 + (p1(1) - p0(1)) ^ 2) > param.maxLength Then problems.Add("Length above maximum")
                If Math.Abs(p1(2) - p0(2)) > param.maxDeltaZ Then problems.Add("Elevation change above maximum")
                If Math.Min(p0(2), p1(2)) < param.minElev Then problems.Add("Elevation below minimum")
                If Math.Max(p0(2), p1(2)) > param.maxElev Then problems.Add("Elevation above maximum")
                If problems.Count > 0 Then
                    result.Add(New SegmentCheckData With {
                        .breaklineName = line.Name,
                        .startNorthing = format(p0(1)), .startEasting = format(p0(0)), .startElevation = format(p0(2)),
                        .endNorthing = format(p1(1)), .endEasting = format(p1(0)), .endElevation = format(p1(2)),
                        .problem = String.Join("; ", problems)})
                End If
            Next
        End Sub

        Private Shared Function format(value As Double) As String
            Return value.ToString("F3", CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace
