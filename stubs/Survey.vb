' Stand-in for the CAD host's survey interop: the survey document, its projects and figures.
Namespace Autodesk.AECC.Interop.Survey
    Public Interface IAeccSurveyProject
        ReadOnly Property Name As String
        ReadOnly Property Path As String
        ReadOnly Property ProjectGUID As String
        ReadOnly Property Figures As IEnumerable(Of IAeccSurveyFigure)
        Sub OpenEx(readOnlyAccess As Boolean)
        Sub Close()
    End Interface

    Public Interface IAeccSurveyFigure
        ReadOnly Property Name As String
        ReadOnly Property IsBreakline As Boolean
        Function IsInDrawing(database As Object) As Boolean
    End Interface
End Namespace

Namespace Autodesk.AECC.Interop.UiSurvey
    Public Interface IAeccSurveyDocument
        ReadOnly Property Projects As IEnumerable(Of Global.Autodesk.AECC.Interop.Survey.IAeccSurveyProject)
    End Interface

    Public Interface IAeccSurveyApplication
        Sub Init(app As Object)
        ReadOnly Property ActiveDocument As IAeccSurveyDocument
    End Interface

    Public Class AeccSurveyApplication
        Implements IAeccSurveyApplication

        Private mHost As Global.Autodesk.AutoCAD.Interop.AcadApplication

        Public Sub Init(app As Object) Implements IAeccSurveyApplication.Init
            mHost = app
        End Sub

        Public ReadOnly Property ActiveDocument As IAeccSurveyDocument Implements IAeccSurveyApplication.ActiveDocument
            Get
                Return mHost.ActiveDrawing
            End Get
        End Property
    End Class
End Namespace
