Option Strict Off
Option Explicit On

Imports WeltaRia.VSACommon
Imports WeltaRia.VSAPKLibrary
Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

#Region "Private Methods for Wrapping Surfaces"
    ''=================================================================================
    ''' <summary>
    ''' Checks the Left and Right windows (below header bar in a mull coursing) 
    ''' for a common shape.  If a common shape is found between them, then
    ''' that common shape is returned.
    ''' </summary>
    ''' <param name="Common">Common library object</param>
    ''' <param name="oMull">Mull whose left and right windows are checked</param>
    ''' <returns>String stating shape of the mull</returns>
    ''=================================================================================
    Private Function GetMullWindowSetShapeName(ByVal Common As VSACommon, ByVal oMull As Mull) As String

        'This subroutine identifies the shape enclosed by two mulls
        Dim RWind As AWindow
        Dim LWind As AWindow
        Dim LWindshape As String
        Dim RWindShape As String
        Dim MullSetShape As String = ""

        ' Either side lacking a window returns Nothing rather than an empty string, so callers
        ' must handle Nothing.
        If oMull.RightWindows.Count = 0 Or oMull.LeftWindows.Count = 0 Then
            Return Nothing
        Else
            ' Only the first window on each side is compared; any further windows are ignored.
            RWind = oMull.RightWindows.Item(0)
            ' Shapes are matched by their ToString text, so the names below must match that text
            ' exactly.
            RWindShape = RWind.Shape.ToString

            LWind = oMull.LeftWindows.Item(0)
            LWindshape = LWind.Shape.ToString

            If LWindshape = "QuarterEyebrowAboveSpringline" And RWindShape = "QuarterEyebrowAboveSpringline" Then
                MullSetShape = "EyebrowAboveSpringline"
            ElseIf (LWindshape = "QuarterEyebrowAboveSpringline" And RWindShape = "EyebrowAboveSpringline") Or (RWindShape = "QuarterEyebrowAboveSpringline" And LWindshape = "EyebrowAboveSpringline") Then
                MullSetShape = "EyebrowAboveSpringline"
            ElseIf LWindshape = "QuarterEyebrow" And RWindShape = "QuarterEyebrow" Then
                MullSetShape = "Eyebrow"
            ElseIf (LWindshape = "QuarterEyebrow" And (RWindShape = "QuarterEyebrowAboveSpringline" Or RWindShape = "EyebrowAboveSpringline")) Or (RWindShape = "QuarterEyebrow" And (LWindshape = "QuarterEyebrowAboveSpringline" Or LWindshape = "EyebrowAboveSpringline")) Then
                MullSetShape = "Eyebrow"
            ElseIf LWindshape = "QuarterRoundAboveSpringline" And RWindShape = "QuarterRoundAboveSpringline" Then
                MullSetShape = "HalfRoundAboveSpringline"
            ElseIf LWindshape = "QuarterRound" And RWindShape = "QuarterRound" Then
                MullSetShape = "HalfRound"
            ElseIf (LWindshape = "QuarterRound" And RWindShape = "QuarterRoundAboveSpringline") Or (RWindShape = "QuarterRound" And LWindshape = "QuarterRoundAboveSpringline") Then
                MullSetShape = "HalfRound"
            ElseIf LWindshape = "QuarterEllipseAboveSpringline" And RWindShape = "QuarterEllipseAboveSpringline" Then
                MullSetShape = "EllipseAboveSpringline"
            ElseIf LWindshape = "QuarterEllipse" And RWindShape = "QuarterEllipse" Then
                MullSetShape = "Ellipse"
            ElseIf LWindshape = "RightTriangle" And RWindShape = "RightTriangle" Then
                MullSetShape = "IsoscelesTriangle"
            ElseIf LWindshape = "Trapezoid" And RWindShape = "Trapezoid" Then
                MullSetShape = "Pentoid"
            ElseIf (LWindshape = "ClipCorner" And RWindShape = "RightTriangle") Or (RWindShape = "ClipCorner" And LWindshape = "RightTriangle") Then
                MullSetShape = "Trapezoid"
            ElseIf (LWindshape = "Trapezoid" And RWindShape = "RightTriangle") Or (RWindShape = "Trapezoid" And LWindshape = "RightTriangle") Then
                MullSetShape = "RightTriangle"
            ElseIf (LWindshape = "Pentoid" And RWindShape = "RightTriangle") Or (RWindShape = "Pentoid" And LWindshape = "RightTriangle") Then
                MullSetShape = "IsoscelesTriangle"
            ElseIf (LWindshape = "Pentoid" And RWindShape = "Trapezoid") Or (RWindShape = "Pentoid" And LWindshape = "Trapezoid") Then
                MullSetShape = "Pentoid"
            Else
                MullSetShape = LWindshape
            End If
        End If
        Return MullSetShape
    End Function
    ''=================================================================================
    ''' <summary>
    ''' If a mull is centered between the Left and Right windows, "Center" is returned.
    ''' If the center of the mully aligns with the center of the left window, then
    ''' "Left" is returned.  If the center of the mully aligns with the center of the
    ''' right window, then "Right" is returned.
    ''' </summary>
    ''' <param name="oMull">Mull whose position is checked</param>
    ''' <returns>String stating the mull position</returns>
    ''=================================================================================
    Private Function GetMullPosition(ByVal oMull As Mull) As String

        'This subroutine identifies the position of a mull between its windows
        Dim RWind As AWindow
        Dim LWind As AWindow
        Dim MullCenter, LWindCener, RWindCen As Single
        Dim MullSetPos As String = ""

        If oMull.RightWindows.Count = 0 Or oMull.LeftWindows.Count = 0 Then
            Return Nothing
        Else
            RWind = oMull.RightWindows.Item(0)
            LWind = oMull.LeftWindows.Item(0)
            ' Position is judged only from EndY values, compared with exact Single equality.
            MullCenter = oMull.EndY
            LWindCener = LWind.EndY
            RWindCen = RWind.EndY
            If MullCenter = LWindCener And MullCenter = RWindCen Then
                MullSetPos = "Center"
            ElseIf LWindCener < RWindCen And MullCenter = LWindCener Then
                MullSetPos = "Left"
            ElseIf LWindCener > RWindCen And MullCenter = RWindCen Then
                MullSetPos = "Right"
            Else
                MullSetPos = "Center"
            End If
        End If
        Return MullSetPos
    End Function
#End Region

End Class
