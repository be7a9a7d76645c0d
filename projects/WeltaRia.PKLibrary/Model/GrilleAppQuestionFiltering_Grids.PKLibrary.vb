' What the grille filters call and no part holds, written from their callers.

''' <summary>Joins a pattern's grille bars for the CNC: their segments in one list, in the bars' order.</summary>
Public Class GrilleBarRemoval

    Private ReadOnly m_oConfig As ParadigmPlusAppConfig

    Public Sub New(ByVal Config As ParadigmPlusAppConfig)
        m_oConfig = Config
    End Sub

    ''' <summary>The segments of all the bars, as one list for the named layer.</summary>
    Public Function CombineGrilleBars(ByVal Bars As GrilleBarList, ByVal LayerName As String) As SegmentList
        Dim oSegments As New SegmentList
        For Each oBar As GrilleBar In Bars
            oSegments.AddRange(oBar.GrilleBarSegments)
        Next
        Return oSegments
    End Function

End Class

''' <summary>A named group of a grille bill of materials' lines.</summary>
Public Class BOMGroup

    Public ReadOnly Name As String

    Public Sub New(ByVal Name As String)
        Me.Name = Name
    End Sub

End Class

Partial Public Class GeneralShapeParametric

    ''' <summary>Copies of the shape's components moved by (X, Y); the shape itself is unchanged.</summary>
    Public Function GetTranslatedComponents(ByVal X As Double, ByVal Y As Double) As IComponent()
        Using oMove As New System.Drawing.Drawing2D.Matrix
            oMove.Translate(CSng(X), CSng(Y))
            Return Components.Select(Function(c) c.GetTransformedComponent(oMove)).ToArray()
        End Using
    End Function

End Class
