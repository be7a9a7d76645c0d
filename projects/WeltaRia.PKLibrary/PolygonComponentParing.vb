''' <summary>
''' Polygon component paring. To store the polygon and its related component.
''' </summary>
''' <remarks></remarks>
Public Structure PolygonComponentParing

#Region "  Variables  "

    Public Polygon As AAdvacnedDrawingParametric
    Public Component As IComponent

#End Region

#Region "  Constructor  "

    ''' <summary>
    ''' New polygon and a component.
    ''' </summary>
    ''' <param name="NewPolygon">The polygon we want to link the component too.</param>
    ''' <param name="NewComponent">The componenet we want to link to the polygon.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal NewPolygon As AAdvacnedDrawingParametric, ByVal NewComponent As IComponent)
        ' No checks are made, so either field may be Nothing; a default structure holds
        ' Nothing in both.
        Polygon = NewPolygon
        Component = NewComponent
    End Sub

#End Region

End Structure
