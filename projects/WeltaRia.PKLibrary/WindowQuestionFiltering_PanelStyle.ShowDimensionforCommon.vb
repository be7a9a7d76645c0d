' Picks which dimensions a panel-style window shows, finds the overall dimension that matches a
' face dimension, and works out stile-and-rail offsets. ShowDimensionforCommon decides by matching
' the dimension's display name. GetOverallDimensionFromFace looks up a named dimension from the
' measurement kind and the window's sub-unit type. Each offset function first climbs ParentWindow
' to the topmost window. It then combines GetSRPanelStickingWidth with the series name or unit
' answers read from that top window.
Imports WeltaRia.PK200Library
Imports System.Math

Partial Public Class WindowQuestionFiltering_PanelStyle
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Decides only from DisplayName text, so a name missing from every Case list, or spelled
    ''' differently, returns False.
    ''' </summary>
    Private Function ShowDimensionforCommon(ByVal SourceWindow As AWindow, ByVal oDimension As Dimension) As Boolean

        'Common
        ' Lengths and Tube Intersection will not show for any window groups
        'Otherwise, Axis dimensions and Radius will show for all window groups
        Dim bShow As Boolean = False
        ' bShow2 is never assigned, so the location and length names below return False, the same
        ' as unmatched names.
        Dim bShow2 As Boolean = False
        Select Case oDimension.DisplayName
            Case "Call Width", "Frame Y-Axis", "Frame Width", "Frame Side Length", _
            "Left Pocket Width", "Bottom Bevel", "Frame Major Angle", _
            "Drop", "Frame Short Side", "Frame Radius", _
            "Call Height", _
            "Finished Opening Width", "Frame Radius Point Offset", _
            "Custom Sash Split", "Frame Minor Radius", _
            "Opening Width", "Frame Height", "Frame Pitched Head Length", _
            "Frame Minor Angle", "Custom Drop", "Frame Major Radius", _
            "Opening Height", "Frame Head Length", "Frame Pitch Offset", "Right Pocket Width", _
            "Frame Pitch Angle", "Frame X-Axis", _
            "Glass Width", "Glass Height", _
            "Individual Frame Height", "Individual Frame Width", _
            "Individual Panel Height", "Individual Panel Width", "Stile Width", "Rail Width", "Top Rail Width", "Overall Rail Width", "Overall Stile Width", "Overall Intermediate Rail Width", "Intermediate Rail Width", _
            "Overall Intermediate Stile Width", "Intermediate Stile Width", "Modify Stiles and Rails", _
                "Modify Intermediate Rails", "Modify Intermediate Rail Locations", "Modify Intermediate Stiles", _
             "Intermediate Rail Location from Bottom of Slab", "Modify Panel Widths", _
             "Nominal Panel Call Width", "Nominal Panel Width"
                bShow = True
            Case "Rail Face", "Stile Face", "Intermediate Rail Face", "Intermediate Stile Face"
                bShow = True
            Case "Slab Width", "Slab Height"
                bShow = True
            Case "Intermediate Rail Location Entry", "Intermediate Stile Location Entry", _
                "Intermediate Rail Location", "Intermediate Stile Location"
                bShow = bShow2
            Case "Rail Length", "Stile Length", "Intermediate Rail Length", "Intermediate Stile Length"
                bShow = bShow2
        End Select

        Return bShow
    End Function

    ''' <summary>
    ''' Returns Nothing unless the face has kind StileAndRailFace with a rail or stile sub-unit, or
    ''' kind IntermediateRailLocation on an intermediate rail, so callers must handle Nothing. For
    ''' example, a StileAndRailFace dimension on a Stile sub-unit yields the window's "Overall Stile
    ''' Width" dimension.
    ''' </summary>
    Private Function GetOverallDimensionFromFace(ByVal oWindow As WeltaRia.Window, ByVal oFaceD As WeltaRia.Dimension) As WeltaRia.Dimension
        Dim oD As WeltaRia.Dimension = Nothing
        Select Case oFaceD.MeasurementKind
            Case MeasurementTypes.RailWidth

            Case MeasurementTypes.StileAndRailFace
                Select Case oWindow.SubUnitType
                    Case SubUnitTypes.Rail
                        oD = oWindow.Dimensions("Overall Rail Width")
                    Case SubUnitTypes.Stile
                        oD = oWindow.Dimensions("Overall Stile Width")
                    Case SubUnitTypes.IntermediateRail
                        oD = oWindow.Dimensions("Overall Intermediate Rail Width")
                    Case SubUnitTypes.IntermediateStile
                        oD = oWindow.Dimensions("Overall Intermediate Stile Width")
                    Case SubUnitTypes.Panel

                End Select
            Case MeasurementTypes.StileWidth

            ' Intermediate stiles get no location counterpart here and return Nothing.
            Case MeasurementTypes.IntermediateRailLocation
                If oWindow.SubUnitType = SubUnitTypes.IntermediateRail Then
                    oD = oWindow.Dimensions("Intermediate Rail Location from Bottom of Slab")
                End If
            Case MeasurementTypes.ArgGlazingPanelStudLength
            Case Else
        End Select
        Return oD
    End Function

    ''' <summary>
    ''' A "Vivante Windows and Doors" series always gives 0.25, whatever the sticking width.
    ''' Otherwise a sticking width of exactly 0.4375 (7/16) gives 0.0625, and any other width, such
    ''' as 0.5, gives 0.125.
    ''' </summary>
    Public Function GetStile_And_RailGlassOffset(ByVal oW As Window) As Single
        'used for size today insert square protection channel or the square draft stop
        Dim dOffset As Single = 0.0
        Dim oTopParent As Window = oW
        ' Series name and unit questions belong to the outermost window, so nested sub-units walk
        ' up until ParentWindow is Nothing.
        Do Until oTopParent.ParentWindow Is Nothing
            oTopParent = oTopParent.ParentWindow
        Loop
        Dim dglassdiff As Single = GetSRPanelStickingWidth(oW)
        If oTopParent.SeriesName = "Vivante Windows and Doors" Then
            dOffset = 0.25
            Return dOffset
        End If

        ' 0.4375 is exactly representable as a Single, so this equality holds when the sticking
        ' width is that exact value.
        If dglassdiff = 0.4375 Then
            dOffset = 0.0625
        Else
            dOffset = 0.125
        End If

        Return dOffset
    End Function
    Public Function GetStile_And_RailPanelOffset(ByVal oW As Window) As Single
        'used for size today insert square protection channel or the square draft stop
        Dim dOffset As Single = 0.0
        Dim oTopParent As Window = oW
        Do Until oTopParent.ParentWindow Is Nothing
            oTopParent = oTopParent.ParentWindow
        Loop

        ' Each answer is read at "Unit" level from the top window, with "" as the default value.
        Dim sSashMat As String = GetQuestionCurrentBackEndValue(oTopParent, "Unit", "Sash Material", True, "")
        Dim sSashConst As String = GetQuestionCurrentBackEndValue(oTopParent, "Unit", "Sash Construction", True, "")
        Dim sPanelStyle As String = GetQuestionCurrentBackEndValue(oTopParent, "Unit", "Panel Style", True, "")

        'if offset is more than the .2 offset with the glass set to the sash because of the new glass height locations
        'we have to get the sash offset based on if we are using the 7/16 stiles/rails or not
        Dim dglassdiff As Single = GetSRPanelStickingWidth(oW)

        ' The 7/16 sticking width is checked first and gives 0.0625 before any material or
        ' construction test.
        If dglassdiff = 0.4375 Then
            dOffset = 0.0625
        ElseIf sSashMat = "Extruded" Or sSashConst.Contains("Fixed") Or sSashMat = "Wood" And sPanelStyle = "1 Lite Over 1 Lite" And sSashConst = "" Then
            dOffset = 0.125
        Else
            dOffset = 0.0625
        End If
        Return dOffset
    End Function


    ''' <summary>
    ''' The offset is the sticking width itself, passed through unchanged.
    ''' </summary>
    Public Function GetStile_And_RailGlazingBeadDetailOffset(ByVal oW As Window) As Single
        'use this as an offset so that the glazing bead detail will not be too small for modern glazings
        Dim dOffset As Single = GetSRPanelStickingWidth(oW)
        Return dOffset
    End Function

End Class
