' Recalculates cut lengths, cut angles and arch lengths for the frame bill of materials of vinyl
' geometric-radius windows, changing each frame part's instructions in place. Segment lengths are
' computed once and rotated, then each part with a cut length instruction is adjusted by window
' shape: arch-top shapes rewrite the radius head, the VE square arch also sets sill and side
' angles, and the irregular pentagon renames frame parts. After the shape step, each part's angle
' instructions are snapped to half degrees. Straight parts get a segment length plus a
' minimum-angle allowance, and cut lengths are rounded up to a sixteenth. ConvertRadiansToDegrees
' serves the head sweep-angle step.
Imports System.Math
Imports ZALDETIA.Debug
Imports WeltaRia
Imports TormeVex
Imports ZALDETIA.PK1.CommonLibrary.ProductLibrary
Imports ZALDETIA.PK100.CommonLibrary
Imports ZALDETIA.WindowLibrary
Imports ZALDETIA.PK1.ClassLibrary
Imports ZALDETIA.Visual.ExpressionInterpreter
Imports ZALDETIA.Windows.Forms

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary

#Region "Vinyl Specific Rules/Functionality"
#Region "Frame Part Related Calcs"

    ''' <summary>
    ''' Parts are changed directly through their instruction collections, so the order inside the
    ''' part loop matters. Shape-specific values are written first, then angles are rounded, and
    ''' only then are angle values read to choose the minimum-angle allowance and the final cut
    ''' length.
    ''' </summary>
    Private Sub VinylRecalulateGeometricRadiusFrameCutLengths(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal segments() As CompSegment)
        'This Sub calculate the Frame Head Bom part cut angles and lengths.  This must be done because the radius now extends below the rough opening, and we need to give the extra length.  This is done by understanding the slope of the head and using two triangles to get a cut length.
        If CSSharedFunctions.CC_IsFenTechUnit(oWindow) Then
            Exit Sub
        End If

        'Install this rule only for the Frames
        If oAssembly.Name <> "Frame" Then
            Exit Sub
        End If
        Dim rsw As CompSegment()
        Dim rswheader As CompSegment
        Dim ArchLength As Single
        Dim CutLengthFractionalInches As String
        Dim RadiusSweepAngleDegrees As Single
        Dim CutAngle1 As Single
        Dim CutAngle2 As Single
        Dim rswside As CompSegment
        Dim FrameStartX As Single
        Dim FrameStartY As Single
        Dim FrameEndX As Single
        Dim FrameEndY As Single
        Dim FrameRadius As Single
        Dim FrameShortSide As Single
        Dim FrameHalfWidth As Single
        Dim Deduction As Single
        Dim ActualHeight As Single
        Dim ProductionSillBomPart As MultilevelBomPart
        Dim ProductionPart As MultilevelBomPart
        Dim ProductionInstruction As MultilevelBomInstruction
        Dim FinalOutput As Single
        Dim HasAngle As Boolean
        Dim SegmentMatched As Boolean
        Dim Seg1 As Single
        Dim Seg1Rounded As Single
        Dim TotalMinAngleDeduction As Single
        Dim RoundedCutLength As Single

        ' The head arch length and the straight-part matching below both read CompLength and
        ' Orientation from this rotated array, so it must be built before the part loop.
        rsw = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(segments, Nothing)
        rsw = CSSharedFunctions.RotateCompSegments(rsw)

        ' Parts without a "Cut Length" instruction are skipped entirely, including the angle
        ' rounding and final round-up below.
        For Each ProductionPart In oAssembly.Parts
            If ProductionPart.Instructions("Cut Length") Is Nothing Then
                Continue For
            End If
            ' HasAngle is reset for each part, and only the arch-top branch can set it. When it is
            ' true, the minimum-angle step charges 1/8 for every angle regardless of its value.
            HasAngle = False
            ' Each listed shape has its own branch; any other shape goes straight to the common
            ' rounding steps after the Select.
            Select Case oWindow.Shape
                Case WindowTypes.GEOMETRICAL_ARCH_CIRCLE_TOP_ARCH_A_OR_B, WindowTypes.GEOMETRICAL_NARROW_AT_BASE_CIRCLE_TOP_ARCH_A_OR_B, WindowTypes.GEOMETRICAL_NARROW_AT_BASE_TRAPEZOID_TOP_ARCH_A_OR_B, WindowTypes.GEOMETRICAL_TRAPEZOID_TOP_ARCH_A_OR_B
                    For Each rswheader In rsw
                        ' The head is identified by segment orientation 3, a description
                        ' containing "Head" and an existing Radius instruction. That Radius
                        ' instruction also keeps this part out of the minimum-angle step later.
                        If rswheader.Orientation = 3 And ProductionPart.Description.Contains("Head") And ProductionPart.Instructions("Radius") IsNot Nothing Then
                            'Need to find this bot's assembly at the 45 degree cut....that is an arch length, convert radians to degrees
                            Deduction = 0
                            FrameStartX = oWindow.StartX
                            FrameEndX = oWindow.EndX
                            FrameStartY = oWindow.StartY
                            FrameEndY = oWindow.EndY
                            FrameShortSide = 0
                            ' Missing frame dimensions fall back to zero, so the height formulas
                            ' still run.
                            If oWindow.Dimensions("Frame Short Side") IsNot Nothing Then
                                FrameShortSide = oWindow.Dimensions("Frame Short Side").Value
                            End If
                            FrameRadius = 0
                            If oWindow.Dimensions("Frame Radius") IsNot Nothing Then
                                FrameRadius = oWindow.Dimensions("Frame Radius").Value
                            End If
                            FrameHalfWidth = Math.Sqrt((Math.Pow((FrameStartX - FrameEndX), 2) + Math.Pow((FrameEndY - FrameShortSide), 2))) / 2
                            Deduction = FrameRadius - Math.Sqrt(Math.Pow(FrameRadius, 2) - Math.Pow(FrameHalfWidth, 2))
                            ' The window's frame radius replaces whatever radius the part carried.
                            ProductionPart.Instructions("Radius").Value = FrameRadius

                            ActualHeight = 0
                            ' Shapes 16 and 18 take the window width as the cut length. Shapes 17
                            ' and 19 take the straight distance between frame start and end, less
                            ' the short side vertically, and any other shape in this Case leaves
                            ' zero. Example: StartX 0, EndX 30, StartY 0, EndY 50 and short side
                            ' 10 give Sqrt(900 + 1600) = 50.
                            If oWindow.Shape = 18 Or oWindow.Shape = 16 Then
                                ActualHeight = oWindow.Width
                            ElseIf oWindow.Shape = 19 Or oWindow.Shape = 17 Then
                                ActualHeight = Math.Sqrt((Math.Pow((FrameStartX - FrameEndX), 2) + Math.Pow((FrameEndY - FrameStartY - FrameShortSide), 2)))
                            End If
                            ' The height is snapped to 1/32 here and is rounded up again to 1/16
                            ' at the end of the part loop.
                            ActualHeight = GeneralMath.Round(ActualHeight, 0.03125, GeneralMath.RoundDirection.Towards_Nearest)
                            ProductionPart.Instructions("Cut Length").Value = ActualHeight
                            If ProductionPart.Instructions("Cut Length (Fractional Inches)") IsNot Nothing Then
                                ' The fractional text uses 1/64 resolution and appends an inch
                                ' mark.
                                CutLengthFractionalInches = GeneralMath.ConvertDecimalToFraction(ActualHeight, 0.015625, GeneralMath.RoundDirection.Towards_Nearest) & """"
                                ProductionPart.Instructions("Cut Length (Fractional Inches)").Value = CutLengthFractionalInches
                            End If
                            'ArchLength already intact, no need for calc
                            ArchLength = GeneralMath.Round(rswheader.CompLength, 0.03125, GeneralMath.RoundDirection.Towards_Nearest)
                            ' Arch length comes straight from the segment's computed length,
                            ' rounded to 1/32, and is stored as its own instruction.
                            AddBomPartInstruction(ProductionPart, oAssembly, "Arch Length", ArchLength)

                            RadiusSweepAngleDegrees = ConvertRadiansToDegrees(rswheader.RadiusSweepAngle)
                            If ProductionPart.Instructions("Cut Angle 1") IsNot Nothing Then
                                If IsNumeric(ProductionPart.Instructions("Cut Angle 1").Value) Then
                                    CutAngle1 = ProductionPart.Instructions("Cut Angle 1").Value
                                    ' Each existing numeric cut angle loses half the radius sweep
                                    ' and is rounded to a whole degree. Example: a sweep of 0.5
                                    ' radians is about 28.65 degrees, so a 45 degree cut becomes
                                    ' about 30.68, then 31.
                                    CutAngle1 = CutAngle1 - RadiusSweepAngleDegrees / 2
                                    CutAngle1 = GeneralMath.Round(CutAngle1, 1, GeneralMath.RoundDirection.Towards_Nearest)
                                    ProductionPart.Instructions("Cut Angle 1").Value = CutAngle1
                                End If
                            End If
                            If ProductionPart.Instructions("Cut Angle 2") IsNot Nothing Then
                                If IsNumeric(ProductionPart.Instructions("Cut Angle 2").Value) Then
                                    CutAngle2 = ProductionPart.Instructions("Cut Angle 2").Value
                                    CutAngle2 = CutAngle2 - RadiusSweepAngleDegrees / 2
                                    CutAngle2 = GeneralMath.Round(CutAngle2, 1, GeneralMath.RoundDirection.Towards_Nearest)
                                    ProductionPart.Instructions("Cut Angle 2").Value = CutAngle2
                                End If
                            End If
                        ElseIf rswheader.Orientation = 2 And ProductionPart.Description.Contains("Left") Or rswheader.Orientation = 4 And ProductionPart.Description.Contains("Right") Then
                            HasAngle = True
                        End If
                    Next

                ' The VE square arch writes the head radius, cut length and arch length as the
                ' arch-top case does, but sets constant cut angles and also changes sill and side
                ' parts.
                Case WindowTypes.VE_SQUARE_CIRCLE_TOP_ARCH_A_OR_B
                    For Each rswheader In rsw
                        If rswheader.Orientation = 3 And ProductionPart.Description.Contains("Head") And ProductionPart.Instructions("Radius") IsNot Nothing Then
                            'Need to find this bot's assembly at the 45 degree cut....that is an arch length, convert radians to degrees
                            Deduction = 0
                            FrameStartX = oWindow.StartX
                            FrameEndX = oWindow.EndX
                            FrameStartY = oWindow.StartY
                            FrameEndY = oWindow.EndY
                            FrameShortSide = 0
                            If oWindow.Dimensions("Frame Short Side") IsNot Nothing Then
                                FrameShortSide = oWindow.Dimensions("Frame Short Side").Value
                            End If
                            FrameRadius = 0
                            If oWindow.Dimensions("Frame Radius") IsNot Nothing Then
                                FrameRadius = oWindow.Dimensions("Frame Radius").Value
                            End If
                            FrameHalfWidth = Math.Sqrt((Math.Pow((FrameStartX - FrameEndX), 2) + Math.Pow((FrameEndY - FrameShortSide), 2))) / 2
                            Deduction = FrameRadius - Math.Sqrt(Math.Pow(FrameRadius, 2) - Math.Pow(FrameHalfWidth, 2))
                            ProductionPart.Instructions("Radius").Value = FrameRadius

                            ActualHeight = 0
                            ' Unlike the arch-top case, this height ignores StartY and always uses
                            ' the distance formula.
                            ActualHeight = Math.Sqrt((Math.Pow((FrameStartX - FrameEndX), 2) + Math.Pow((FrameEndY - FrameShortSide), 2)))
                            ActualHeight = GeneralMath.Round(ActualHeight, 0.03125, GeneralMath.RoundDirection.Towards_Nearest)
                            ProductionPart.Instructions("Cut Length").Value = ActualHeight
                            If ProductionPart.Instructions("Cut Length (Fractional Inches)") IsNot Nothing Then
                                CutLengthFractionalInches = GeneralMath.ConvertDecimalToFraction(ActualHeight, 0.015625, GeneralMath.RoundDirection.Towards_Nearest) & """"
                                ProductionPart.Instructions("Cut Length (Fractional Inches)").Value = CutLengthFractionalInches
                            End If
                            'ArchLength already intact, no need for calc
                            ArchLength = GeneralMath.Round(rswheader.CompLength, 0.03125, GeneralMath.RoundDirection.Towards_Nearest)
                            AddNewPartInstruction(ProductionPart, "Arch Length", ArchLength)

                            ' Both head cut angles are set to 1 rather than being reduced by the
                            ' sweep.
                            If ProductionPart.Instructions("Cut Angle 1") IsNot Nothing Then
                                ProductionPart.Instructions("Cut Angle 1").Value = 1
                            End If
                            If ProductionPart.Instructions("Cut Angle 2") IsNot Nothing Then
                                ProductionPart.Instructions("Cut Angle 2").Value = 1
                            End If

                            'Updating sill cut angles for VE bays only
                            For Each ProductionSillBomPart In oAssembly.Parts
                                ' This inner loop walks every part in the assembly, not just the
                                ' current one. Sill and side parts get 44 on Cut Angle 1 for
                                ' front-facing windows or on Cut Angle 2 for back-facing ones;
                                ' other facings change nothing.
                                If ProductionSillBomPart.Description.Contains("Sill") Then
                                    If oWindow.Facing = FacingTypes.FRONT Then
                                        If ProductionSillBomPart.Instructions("Cut Angle 1") IsNot Nothing Then ProductionSillBomPart.Instructions("Cut Angle 1").Value = 44
                                    ElseIf oWindow.Facing = FacingTypes.BACK Then
                                        If ProductionSillBomPart.Instructions("Cut Angle 2") IsNot Nothing Then ProductionSillBomPart.Instructions("Cut Angle 2").Value = 44
                                    End If
                                ElseIf ProductionSillBomPart.Description.Contains("Side") Then
                                    If oWindow.Facing = FacingTypes.FRONT Then
                                        If ProductionSillBomPart.Instructions("Cut Angle 1") IsNot Nothing Then ProductionSillBomPart.Instructions("Cut Angle 1").Value = 44
                                    ElseIf oWindow.Facing = FacingTypes.BACK Then
                                        If ProductionSillBomPart.Instructions("Cut Angle 2") IsNot Nothing Then ProductionSillBomPart.Instructions("Cut Angle 2").Value = 44
                                    End If
                                End If
                            Next
                        End If
                    Next

                Case WindowTypes.RSW_IRREGULAR_PENTAGON
                    'Part descriptions are "Start" and not sill/head, so special code to do lookup for oriented lengths
                    If ProductionPart.Description.StartsWith("Frame") Then
                        If ProductionPart.Description.Contains("Sill") Then
                            ProductionPart.Description = ProductionPart.Description.Replace("Sill", "Head/Side")
                        ElseIf ProductionPart.Description.Contains("Head ") Then
                            ProductionPart.Description = ProductionPart.Description.Replace("Head", "Head/Side")
                        ElseIf ProductionPart.Description.Contains("Left Side") Then
                            ProductionPart.Description = ProductionPart.Description.Replace("Left Side", "Head/Side")
                        ElseIf ProductionPart.Description.Contains("Right Side") Then
                            ProductionPart.Description = ProductionPart.Description.Replace("Right Side", "Head/Side")
                        End If
                    End If
            End Select

            'Loop through all angle instructions (this step is needed for the next few)
            For Each ProductionInstruction In ProductionPart.Instructions
                ' Every numeric instruction whose name contains "Angle" is snapped to the nearest
                ' half degree, so 44.3 becomes 44.5. The allowance thresholds below therefore see
                ' these rounded values.
                If ProductionInstruction.Name.Contains("Angle") And IsNumeric(ProductionInstruction.Value) Then
                    FinalOutput = CSng(ProductionInstruction.Value)
                    FinalOutput = GeneralMath.Round(FinalOutput, 0.5, GeneralMath.RoundDirection.Towards_Nearest)
                    ProductionInstruction.Value = FinalOutput
                End If
            Next

            'If there are no angles on Head Cut Length, then add minimum angle
            If ProductionPart.Instructions("Radius") Is Nothing Then
                ' Only straight parts reach this step: those with no Radius instruction, a Line
                ' Segment Name and a numeric Cut Length.
                If ProductionPart.Instructions("Line Segment Name") IsNot Nothing Then
                    If ProductionPart.Instructions("Cut Length") IsNot Nothing Then
                        If IsNumeric(ProductionPart.Instructions("Cut Length").Value) Then
                            For Each rswside In rsw
                                Seg1 = ProductionPart.Instructions("Cut Length").Value
                                ' The segment length is rounded to (3/16)/12, which is 1/64,
                                ' before it is compared.
                                Seg1Rounded = GeneralMath.Round(rswside.CompLength, (3 / 16) / 12, GeneralMath.RoundDirection.Towards_Nearest)
                                SegmentMatched = False
                                ' The segment's orientation number is compared as text against the
                                ' Line Segment Name value.
                                If rswside.Orientation.ToString = ProductionPart.Instructions("Line Segment Name").Value Then
                                    ' A match needs the same orientation and a difference of at
                                    ' most 0.3125 inch either way. The first test also
                                    ' matches a Cut Length exactly equal to the rounded
                                    ' segment.
                                    If Seg1 - Seg1Rounded <= 0.3125 And Seg1Rounded <= Seg1 Then
                                        SegmentMatched = True
                                    ElseIf Seg1Rounded - Seg1 <= 0.3125 And Seg1 < Seg1Rounded Then
                                        SegmentMatched = True
                                    End If
                                End If
                                If SegmentMatched Then
                                    ' The allowance is summed over all angle instructions of the
                                    ' part. A part with 45 and 90 degree cuts and HasAngle false
                                    ' gets 1/8 + 3/32 = 0.21875.
                                    TotalMinAngleDeduction = 0

                                    For Each ProductionInstruction In ProductionPart.Instructions
                                        If ProductionInstruction.Name.Contains("Angle") And IsNumeric(ProductionInstruction.Value) Then
                                            FinalOutput = CSng(ProductionInstruction.Value)

                                            ' Since angles are already on half degrees, the first
                                            ' band means 30 or less. HasAngle skips that band and
                                            ' forces the 1/8 band, even for square cuts.
                                            If FinalOutput < 30.5 And Not HasAngle Then
                                                'Since 30 degree min angle cuts are 3/16.
                                                TotalMinAngleDeduction = TotalMinAngleDeduction + (3 / 16)
                                            ElseIf FinalOutput < 65 Or HasAngle Then
                                                'Since 60 degree min angle cuts are 1/8.
                                                TotalMinAngleDeduction = TotalMinAngleDeduction + (1 / 8)
                                            Else
                                                'Since 90 degree min angle cuts are 3/32.
                                                TotalMinAngleDeduction = TotalMinAngleDeduction + (3 / 32)
                                            End If
                                        End If
                                    Next

                                    ' The cut length is rebuilt from the rounded segment, not from
                                    ' the old value. A 36 segment with the 0.21875 allowance
                                    ' becomes 36.21875, then 36.25 after the final round-up.
                                    ProductionPart.Instructions("Cut Length").Value = Seg1Rounded + TotalMinAngleDeduction
                                    ' Jumping out stops at the first matching segment, so later
                                    ' segments cannot overwrite the result.
                                    GoTo MinAngleLZBU2
                                End If
                            Next
                        End If
                    End If
                End If
            End If
' Every part reaching here with a numeric cut length, head parts included, is rounded up to a 1/16
' step. For example, 36.03125 becomes 36.0625, and the fractional text is rebuilt from the rounded
' value.
MinAngleLZBU2:
            'Rounding the cut length up to the nearest 16th inch(1/16")
            If ProductionPart.Instructions("Cut Length") IsNot Nothing Then
                If IsNumeric(ProductionPart.Instructions("Cut Length").Value) Then
                    RoundedCutLength = GeneralMath.Round(ProductionPart.Instructions("Cut Length").Value, 0.0625, GeneralMath.RoundDirection.Towards_Positive)
                    ProductionPart.Instructions("Cut Length").Value = RoundedCutLength
                    If ProductionPart.Instructions("Cut Length (Fractional Inches)") IsNot Nothing Then
                        CutLengthFractionalInches = GeneralMath.ConvertDecimalToFraction(RoundedCutLength, 0.015625, GeneralMath.RoundDirection.Towards_Nearest) & """"
                        ProductionPart.Instructions("Cut Length (Fractional Inches)").Value = CutLengthFractionalInches
                    End If
                End If
            End If
        Next

    End Sub

#End Region 'Frame Part Related Calcs

    ''' <summary>
    ''' Multiplies by 180/PI in Single precision, so PI/2 gives 90 and 0.5 radians gives about
    ''' 28.65.
    ''' </summary>
    Private Function ConvertRadiansToDegrees(RadianValue As Single) As Single
        Dim DegreeValue As Single
        DegreeValue = RadianValue * (180 / PI)
        Return DegreeValue
    End Function

#End Region 'Vinyl Specific Rules/Functionality

End Class
