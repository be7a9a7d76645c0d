' Runs a long sequence of independent mulling checks over the assembly in common and the optional
' sub-mull group oSMG, and reports each broken rule through AddWindowLimitation_Hard, _Soft,
' _ManufacturerNote or _Sizing_Overrideable. Each check follows the same pattern: reset a Boolean
' flag, scan units, mulls or question answers, then emit its message once the scan is done. Most
' jamb, trim and casing answers come through CSSharedFunctions.GetQuestionCurrentBackEndValue on
' the first unit's ParentWrapping, so the whole assembly shares those answers. bHardLimit and
' bAtLeastOneInvalidUnitSize are shared across checks and reset before each reuse. The
' invalid-size scan must run first, because the flush-mull and corner checks read its result
' before that flag is reused for other meanings.
Imports System.Math
Imports System.Collections.Generic
Imports WeltaRia.LBLibrary
Imports WeltaRia.CalculationsLibrary
Imports WeltaRia.PKLibrary.MullHelpers

Partial Public Class CalcLimitations
    Inherits GeneratedScript_CalcLimitations

    ''' <summary>
    ''' Appends limitations for one assembly. When oSMG is Nothing, each check that needs a sub-mull
    ''' group is skipped, while the checks over common.Windows and common.Mulls still run.
    ''' strOverrideSize is never assigned here; it is only handed ByRef to each
    ''' AddWindowLimitation_Sizing_Overrideable call. Many checks read common.Windows(0) without
    ''' testing the count, so the caller is expected to pass at least one unit.
    ''' </summary>
    Private Sub CalculateLimitations_MullsAndMulling(ByVal common As VSACommon, ByVal oSMG As SubMullGroup, ByRef strOverrideSize As String)


        ' Per-check flag, reset to False before every check. Despite its name, several checks use
        ' it to trigger a soft or manufacturer note rather than a hard limitation.
        Dim bHardLimit As Boolean = False
        ' Used only by the narrow mull-post check, where it records a height mismatch between left
        ' and right units rather than anything about a top mull.
        Dim bHasTopVMull As Boolean = False
        ' Holds only the reinforced-mull sizing text used in the height check near the end.
        Dim strMsg As String = ""

        ' Starts as "some unit has a non-positive size" and gates the flush-mull and corner
        ' checks. From the push-out check onward it is reset and reused as a second hard-limit
        ' flag, so a new check that needs the size meaning must be placed before that point.
        Dim bAtLeastOneInvalidUnitSize As Boolean = False 'added for re-approval

        'Add in check for invalid sizes 
        Dim p As Integer
        ' Any unit with width or height at or below zero sets the flag. For example, 36 by 0 sets
        ' it and 36 by 48 does not. An empty Windows list leaves it False.
        For p = 0 To common.Windows.Count - 1
            If common.Windows(p).Width <= 0 Or common.Windows(p).Height <= 0 Then
                bAtLeastOneInvalidUnitSize = True
            End If
        Next

        ' The first unit's series alone selects every series-specific block below. Other units'
        ' series are not consulted, and the comparisons are exact string matches.
        Dim sSeries As String = common.Windows(0).SeriesName.ToString
        If sSeries = "Forgent Series" Then
            'special check for oversized field mulls
            If Not (oSMG Is Nothing) AndAlso bAtLeastOneInvalidUnitSize = False Then
                bHardLimit = False
                '1. Check to see if we are a FLUSH MULL on the field mull
                Dim bHasFlushMull As Boolean = False
                ' Only a mull whose type is FieldMull and whose option backend name is exactly
                ' "Flush Mull" counts. The first match ends the search.
                Dim md As Mull
                For Each md In oSMG.Mulls
                    If md.MullType = MullTypes.FieldMull Then
                        If md.SelectedMullOption.BackendName = "Flush Mull" Then
                            bHasFlushMull = True
                            Exit For
                        End If
                    End If
                Next
                '2. If Flush Mull, perform additional checks
                If bHasFlushMull = True Then
                    Dim UDWidth As Single
                    Dim UDHeight As Single
                    ' Overall width and height come from CustomValue, keyed by the group's first
                    ' unit. Both limits are strict: 114 wide by 101 high passes, while 114.25 wide
                    ' flags. The result is reported as a soft note even though the flag is named
                    ' bHardLimit.
                    UDWidth = CustomValue("GetSMGOverallUDWidth", common, oSMG.WIDs(0))
                    UDHeight = CustomValue("GetSMGOverallUDHeight", common, oSMG.WIDs(0))
                    If UDWidth > 114 Or UDHeight > 101 Then
                        bHardLimit = True
                    End If
                End If
            End If
            If bHardLimit Then AddWindowLimitation_Soft("Note: Field mull is over 114"" in width and/or 101"" in height, please contact Milenix using Quote Help on this mull configuration.", common)
        End If

        If sSeries = "Ultra Series" Then
            'Fancy Min Width Calc Stuff
            Dim smg As MullList = ValidateApproval_GetAllFactoryFieldMulls(common)
            ' Each mull is judged on its own: the flag is reset per mull, and a qualifying mull
            ' gets its own hard message naming its VisualIndicator.
            For Each m As Mull In smg
                bHardLimit = False
                If m.SelectedMullOption IsNot Nothing AndAlso m.SelectedMullOption.BackendName = "Standard Mull" Then
                    ' Units on all four sides of the standard mull are pooled into a fresh list.
                    ' If any one of them satisfies CC_UnitUses2Extension, this mull needs the
                    ' wider spread mull.
                    Dim winList As New WindowList
                    If m.TopWindows.Count > 0 Then winList.AddRange(m.TopWindows)
                    If m.BottomWindows.Count > 0 Then winList.AddRange(m.BottomWindows)
                    If m.LeftWindows.Count > 0 Then winList.AddRange(m.LeftWindows)
                    If m.RightWindows.Count > 0 Then winList.AddRange(m.RightWindows)
                    For Each windo As Window In winList
                        If CC_UnitUses2Extension(windo) Then bHardLimit = True
                    Next
                End If
                If bHardLimit Then AddWindowLimitation_Hard("Must have minimum 1/4"" spread mull for Mull " & m.VisualIndicator & " due to 2"" extension being used for selected Jamb Depth.", common)
            Next
        End If
        ' Reset so the Ultra-series result cannot leak into the mull-post checks that follow.
        bHardLimit = False

        bHasTopVMull = False
        'Narrow Mull Post Limit
        If sSeries = "Forgent Series" Then
            'Get all factory mulls
            Dim smg As MullList = ValidateApproval_GetAllFactoryFieldMulls(common)
            ' Both flags are reset per mull, so one mull can receive both the width message and
            ' the height message, and clean mulls receive neither.
            For Each m As Mull In smg
                bHardLimit = False
                bHasTopVMull = False
                'check all mulls that are Narrow Mull Post
                If m.SelectedMullOption IsNot Nothing AndAlso m.SelectedMullOption.BackendName = "Narrow (Mull Post)" Then
                    Dim winList As New WindowList
                    'check for top/bottom mulls of the Mull Post Supply equal widths to mull
                    If m.TopWindows.Count > 0 And m.BottomWindows.Count > 0 Then
                        ' Only the first top unit and the first bottom unit are compared, using
                        ' exact Single equality. For example, 35.5 against 35.5 passes, while 35.5
                        ' against 35.25 flags; further units on those sides are ignored. The check
                        ' runs only when both sides have units.
                        If m.TopWindows(0).Width = m.BottomWindows(0).Width Then
                        Else
                            bHardLimit = True
                        End If
                    End If
                    'check for left/right mulls of the Mull Post Supply equal heights to mull
                    If m.LeftWindows.Count > 0 And m.RightWindows.Count > 0 Then
                        ' Same rule for the first left and first right units' heights. A mismatch
                        ' is stored in bHasTopVMull, which drives the equal-height message.
                        If m.LeftWindows(0).Height = m.RightWindows(0).Height Then
                        Else
                            bHasTopVMull = True
                        End If
                    End If
                End If
                If bHardLimit Then AddWindowLimitation_Hard("Narrow (Mull Post) for Mull " & m.VisualIndicator & " must have equal width units.", common)
                If bHasTopVMull Then AddWindowLimitation_Hard("Narrow (Mull Post) for Mull " & m.VisualIndicator & " must have equal height units.", common)
            Next
        End If
        'end
        bHardLimit = False
        'Narrow Mull Post Supply w/Midnight or Bronze Interior for Forgent - AAMA 414 Process
        If sSeries = "Forgent Series" Then
            'Get all factory mulls
            Dim smg As MullList = ValidateApproval_GetAllFactoryFieldMulls(common)
            ' Only narrow mull posts with at least one left unit are examined. bHardLimit is not
            ' reset inside this loop, so once any mull trips it, a single message is added after
            ' all mulls are scanned.
            For Each m As Mull In smg
                'check all mulls that are Narrow Mull Post
                If m.SelectedMullOption IsNot Nothing AndAlso m.SelectedMullOption.BackendName = "Narrow (Mull Post)" AndAlso m.LeftWindows.Count > 0 Then
                    Dim winList As New WindowList

                    ' added for new framed factory mulled code
                    winList.AddRange(m.LeftWindows)
                    winList.AddRange(m.RightWindows)

                    winList.AddRange(m.TopWindows)
                    winList.AddRange(m.BottomWindows)

                    ' Units from all four sides are checked. The interior film frame color is read
                    ' from each unit itself, not from the wrapping.
                    For Each windo As AWindow In winList
                        Dim InteriorMC As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(windo, "Species-Finish-Color", "Interior Film Frame Color", True)
                        ' In a single-line If, the Exit For after the colon belongs to the Then
                        ' clause, so it runs only on a match and leaves only the unit loop; the
                        ' outer mull loop continues.
                        If InteriorMC = "Midnight" Or InteriorMC = "Bronze" Then bHardLimit = True : Exit For
                    Next
                End If
            Next
            If bHardLimit Then AddWindowLimitation_Hard("Narrow (Mull Post) is not available with Interior Midnight/Bronze.", common)
        End If
        bHardLimit = False
        Dim bHasV707Mull As Boolean = False
        Dim bHasReinforcedHalfInchVMANull As Boolean = False
        'Reinforced Half Inch Vertically Mounted Aluminum Mull and V707 Mull limitations
        If sSeries = "Forgent Series" Then
            'Get all factory mulls
            Dim smg As MullList = ValidateApproval_GetAllFactoryFieldMulls(common)
            Dim bHasMixV707ReinforceVMA As Boolean = False
            Dim heightPastInstallationClips As Boolean = False
            Dim jambDepthNumber As Double = 0.0
            Dim InstallationClips As String
            Dim FrameGrooveFiller As String
            Dim otherJambDepth As String
            Dim jambDepth2 As String
            Dim jambsApplied As String

            ' Installation clips, groove filler, other jamb depth, jamb depth, jambs applied and
            ' installation prep are all read from the first unit's wrapping, one value per
            ' assembly.
            InstallationClips = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Installation Clips", True)
            FrameGrooveFiller = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Frame Groove Filler", True)
            otherJambDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Other Jamb Depth", True)
            'getting jamb depth and checking if it is other or not
            jambDepth2 = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)
            ' jambDepthNumber stays 0 unless the Jamb Depth answer is "Other". The "greater than
            ' 7" rule can therefore fire only for a custom depth, for example when Frac2Num turns
            ' the custom text into 7.25.
            If jambDepth2 = "Other" Then
                jambDepthNumber = Frac2Num(otherJambDepth)
            End If
            jambsApplied = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied", True)
            Dim InstallationPrep As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Installation Prep", True)
            ' ElseIf makes each mull count toward at most one of the two flags. The flags
            ' accumulate across mulls, so a V707 on one mull and a reinforced half-inch mull on
            ' another sets both.
            For Each m As Mull In smg
                'check for V707 and Reinforced 1/2" mulls
                If m.SelectedMullOption IsNot Nothing AndAlso m.SelectedMullOption.BackendName = "V707" Then
                    bHasV707Mull = True
                ElseIf m.SelectedMullOption IsNot Nothing AndAlso m.SelectedMullOption.BackendName = "Reinforced 1/2"" Mull" Then
                    bHasReinforcedHalfInchVMANull = True
                End If
            Next
            'If both exist in mull, set flag to true
            If bHasV707Mull = True And bHasReinforcedHalfInchVMANull = True Then bHasMixV707ReinforceVMA = True
            'For Reinforced Half Inch Vertically Mounted Aluminum Mull show the limitation
            'if the jamb depth is greater than 7, and jambsApplied is showing Yes
            If bHasReinforcedHalfInchVMANull = True And jambDepthNumber > 7.0 And jambsApplied = "Yes" Then
                heightPastInstallationClips = True
                If InstallationPrep.Contains("Drill") Then
                    heightPastInstallationClips = False
                End If

            End If

            ' The mix message and the jamb message are independent, so one assembly can receive
            ' both.
            If bHasMixV707ReinforceVMA = True Then
                AddWindowLimitation_Hard("Cannot mix V707 and Reinforced 1/2"" Mulls ", common)
            End If
            If heightPastInstallationClips = True Then
                AddWindowLimitation_Hard("Jambs greater than 7"" can't be applied with a Reinforced 1/2"" Mull", common)
            End If

        End If

        bHardLimit = False
        'field mull with factory mull mixing
        If common.Windows.Count > 0 Then
            ' For every unit, builds its factory-mulled window list through
            ' CreateFactoryMullWindowList (last argument True) and compares every ordered pair in
            ' it, including a unit with itself. The work per unit therefore grows with the square
            ' of that list's size.
            For Each wo As AWindow In common.Windows
                Dim factoryMulllist As WindowList = CreateFactoryMullWindowList(common.Windows, wo, True)
                For Each window1 As Window In factoryMulllist
                    For Each window2 As Window In factoryMulllist
                        ' The four calls pair opposite sides (left with right, right with left,
                        ' top with bottom, bottom with top) and ask about "FieldMull". A pair is
                        ' skipped only when all four return False; any other result sets the flag.
                        ' The flag is never reset inside these loops, so one message covers the
                        ' whole assembly.
                        If (VerifyCommonMull(window1.LeftMulls, window2.RightMulls, "FieldMull", True) = False) Then
                            If (VerifyCommonMull(window1.RightMulls, window2.LeftMulls, "FieldMull", True) = False) Then
                                If (VerifyCommonMull(window1.TopMulls, window2.BottomMulls, "FieldMull", True) = False) Then
                                    If (VerifyCommonMull(window1.BottomMulls, window2.TopMulls, "FieldMull", True) = False) Then
                                        Continue For
                                    End If
                                End If
                            End If
                        End If
                        bHardLimit = True
                    Next
                Next
            Next
        End If

        If bHardLimit Then AddWindowLimitation_Hard("Cannot have a Field Mull within a Factory Mulled Assembly.  Please select different mulling options for the Assembly.", common)

        bHardLimit = False
        ' Any corner-configured unit in the group turns on the side count. Without a group, or
        ' with an invalid unit size, the check is skipped.
        If Not oSMG Is Nothing AndAlso bAtLeastOneInvalidUnitSize = False Then
            Dim bHasCornerUnits As Boolean = False
            'check the type of unit

            For Each aw As AWindow In oSMG.WIDs
                If aw.ProductConfiguration = ProductConfigurations.CornerUnit Then
                    bHasCornerUnits = True
                    Exit For
                End If
            Next
            'Only check for >3 sides if there is a corner unit on the bottom Mull field mull
            If bHasCornerUnits = True Then
                'Special Forgent Corner Unit Limitation; some units don't seem to get factory mulled, but we are only checking for 3-sided and higher
                'the top also has a special limitation.  We need to look for number of sides greater than 3 on left/right across a top unit
                Dim windowsListsPerSide As List(Of WindowList) = CSSharedFunctions.Corner_GetWindowListsPerSideFromSMG(oSMG)
                ' More than three per-side lists from Corner_GetWindowListsPerSideFromSMG is a
                ' hard limit. With four sides both this message and the drawing note below fire;
                ' with three sides only the note fires.
                If windowsListsPerSide.Count > 3 Then
                    'hard limit
                    bHardLimit = True
                End If
            End If
        End If
        If bHardLimit Then AddWindowLimitation_Hard("Cannot have more than 3 sides in Corner Unit configurations.", common)

        'Add a manufacturer note if there are more than 2 sides to draw Corner unit configurations
        bHardLimit = False
        ' Repeats the corner-unit detection with the same gates. The side lists are fetched again
        ' rather than reused from the check above.
        If Not oSMG Is Nothing AndAlso bAtLeastOneInvalidUnitSize = False Then
            Dim bHasCornerUnits As Boolean = False
            'check the type of unit

            For Each aw As AWindow In oSMG.WIDs
                If aw.ProductConfiguration = ProductConfigurations.CornerUnit Then
                    bHasCornerUnits = True
                    Exit For
                End If
            Next
            'Only check for >2 sides if there is a corner unit on the bottom Mull field mull
            If bHasCornerUnits = True Then
                Dim windowsListsPerSide As List(Of WindowList) = CSSharedFunctions.Corner_GetWindowListsPerSideFromSMG(oSMG)
                ' More than two sides hides the overhead view on the drawing, so a manufacturer
                ' note is added, not a hard limit.
                If windowsListsPerSide.Count > 2 Then
                    'hard limit
                    bHardLimit = True
                End If
            End If
        End If
        If bHardLimit Then AddWindowLimitation_ManufacturerNote("Corner Overhead View & Dimensions have been hidden on the drawing. Please verify dimensions & corner locations.", common)

        'Added in renewal from old validation (removed in the re-write)
        bHardLimit = False
        ' Corner-geometry results. All three are set by the pass below and emitted together after
        ' it; each message appears at most once.
        Dim bMullsCrossOverCornerMullWithOtherCornerPosition As Boolean = False
        Dim bHasInvalidUnitOverUnitWithCornerJambBetweenIt As Boolean = False
        Dim bHasInvalidStackedCornerUnitsWithDifferentCornerAngle As Boolean = False

        'Jamb Depth (for corner jamb sizes greater than 12")
        If Not oSMG Is Nothing AndAlso Not oSMG.WIDs Is Nothing AndAlso Not oSMG.Mulls Is Nothing Then
            Dim defaultJambSize As Single = 12
            Dim jambDepth As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)
            ' A jamb depth that parses to zero or less makes the geometry fall back to the unit's
            ' own frame depth further down.
            Dim jambDepthNum As Single = Frac2Num(jambDepth)

            'Gather any and all non-corner unit mulls
            Dim bHasCornerUnits As Boolean = False

            For Each aw As AWindow In oSMG.WIDs
                If aw.ProductConfiguration = ProductConfigurations.CornerUnit Then
                    bHasCornerUnits = True
                    Exit For
                End If
            Next
            ' The geometry runs only when the group holds a corner unit and every unit size is
            ' positive.
            If bHasCornerUnits = True And bAtLeastOneInvalidUnitSize = False Then

                Dim oMullList As New MullList
                Dim CornerMullsToProcess As New List(Of Object())

                ' Vertical, non-visual mulls are split into two lists. Corner options get a
                ' computed position, depth, type and angle in CornerMullsToProcess; every other
                ' vertical mull, including one with no selected option, goes to oMullList for the
                ' crossing test.
                For Each m As Mull In oSMG.Mulls
                    If m.MullOrientation = MullOrientations.Vertical And m.MullType <> MullTypes.VisualMull Then
                        If m.SelectedMullOption IsNot Nothing AndAlso m.SelectedMullOption.BackendName.Contains("Corner") Then
                            ' Corner position example: StartX 40 and Width 4 with no Side 1 width
                            ' answer gives 42. A Side 1 answer of 1.5 gives 41.5. A zero-width
                            ' mull keeps 40.
                            Dim cornerX As Single = m.StartX

                            If m.Width > 0 Then
                                Dim side1CornerMullWidthQuestion As ExtensibleMullQuestion = m.QuestionsForSelectedOption("Side 1 Corner Mull Width")
                                If Not side1CornerMullWidthQuestion Is Nothing Then
                                    If side1CornerMullWidthQuestion.CurrentFloatValue >= 0 Then
                                        cornerX = cornerX + side1CornerMullWidthQuestion.CurrentFloatValue
                                    Else
                                        cornerX = cornerX + m.Width / 2
                                    End If
                                Else
                                    cornerX = cornerX + m.Width / 2
                                End If

                            End If

                            ' Defaults used when the corner mull has no left unit: depth 12, empty
                            ' unit type, angle 90. These defaults still take part in the crossing
                            ' and stacked-angle tests.
                            Dim cornerY As Single = 12
                            Dim cornerUnitType As String = ""
                            Dim cornerAngle As Single = 90

                            If m.LeftWindows.Count > 0 Then
                                Dim aUnit As AWindow = m.LeftWindows(0)
                                'Pull unit type
                                Dim cornerUnitTypeDim As Dimension = aUnit.ParentWindowset.Dimensions("Corner Unit Type")
                                ' The unit type is taken only when the dimension exists, is
                                ' visible and has an answer; otherwise the empty string is kept
                                ' and must equal the other mull's type in the stacked test.
                                If Not cornerUnitTypeDim Is Nothing AndAlso cornerUnitTypeDim.Visible AndAlso Not cornerUnitTypeDim.CurrentAnswer Is Nothing Then
                                    cornerUnitType = cornerUnitTypeDim.CurrentAnswerBackendName
                                End If

                                'Pull Corner angle
                                Dim cornerAngleDim As Dimension = aUnit.ParentWindowset.Dimensions("Corner Angle")
                                Dim cornerAngleCustomDim As Dimension = aUnit.ParentWindowset.Dimensions("Custom Corner Angle")
                                If Not cornerAngleDim Is Nothing AndAlso Not cornerAngleDim.CurrentAnswer Is Nothing Then
                                    ' A non-negative angle value is used directly. A negative
                                    ' value takes the custom angle, but only if that dimension is
                                    ' visible; otherwise the 90 default stays.
                                    If cornerAngleDim.Value >= 0 Then
                                        cornerAngle = cornerAngleDim.Value
                                    Else
                                        'other
                                        If Not cornerAngleCustomDim Is Nothing AndAlso cornerAngleCustomDim.Visible Then
                                            cornerAngle = cornerAngleCustomDim.Value
                                        End If
                                    End If
                                End If

                                'Get frame Depth
                                Dim frameDepth As Single = CSSharedFunctions.BB_ReturnFrameDepth(aUnit.ParentWindowset)
                                Dim frameProjection As Single = CSSharedFunctions.Corner_ReturnFrameProjection(aUnit.ParentWindowset)
                                Dim trueFrameDepth As Single = frameDepth

                                ' With a chosen jamb depth, the wall depth is jamb plus frame
                                ' projection; otherwise it is the frame depth from
                                ' BB_ReturnFrameDepth.
                                If jambDepthNum > 0 Then
                                    trueFrameDepth = jambDepthNum + frameProjection
                                End If

                                ' sin(90 - a/2) / sin(a/2) equals cot(a/2), so cornerY is depth
                                ' times cot(angle/2). For 90 degrees and depth 5, cot 45 = 1 gives
                                ' 5; for 135 degrees, cot 67.5 ≈ 0.414 gives about 2.07; for 60
                                ' degrees, about 8.66.
                                cornerY = Sin(SharedLibrary.MathHelpers.ConvertDegreesToRadians(90 - (cornerAngle / 2))) * trueFrameDepth / Sin(SharedLibrary.MathHelpers.ConvertDegreesToRadians(cornerAngle / 2))
                            Else
                                'assume 90
                            End If

                            ' Array layout: index 0 is the mull, 1 is cornerX, 2 is cornerY, 3 is
                            ' the unit type and 4 is the angle. Both reading loops below depend on
                            ' this order.
                            CornerMullsToProcess.Add(New Object() {m, cornerX, cornerY, cornerUnitType, cornerAngle})
                        Else
                            ' This Else pairs with the "Corner" option test, not with the
                            ' orientation test, so only vertical non-visual mulls ever reach
                            ' oMullList.
                            oMullList.Add(m)
                        End If
                    End If
                Next

                'loop through sets
                For x As Integer = 0 To CornerMullsToProcess.Count - 1
                    ' Each corner mull is unpacked and run through three tests: units crossing or
                    ' crowding it, non-corner mulls crossing it, and other corner mulls stacked at
                    ' the same X.
                    Dim mul As Mull = CType(CornerMullsToProcess(x)(0), Mull)
                    Dim mullCornerY As Single = CType(CornerMullsToProcess(x)(2), Single)
                    Dim mullCornerX As Single = CType(CornerMullsToProcess(x)(1), Single)
                    Dim mullCornerUnitType As String = CType(CornerMullsToProcess(x)(3), String)
                    Dim mullCornerAngle As Single = CType(CornerMullsToProcess(x)(4), Single)

                    For Each aW As AWindow In oSMG.WIDs
                        Dim unitStartX As Single
                        Dim unitEndX As Single
                        ' Held as Object, so the result is converted when it is tested below and
                        ' compared with False.
                        Dim bCornerOnLeft As Object
                        Dim bCornerOnRight As Object
                        unitStartX = aW.StartX
                        unitEndX = aW.EndX

                        'Check all sides for corners, then dismmis if the mull is on their unchecked side
                        'This code is unnecessary, Left/Right/Top/Bottom windows can't exist for more than one unit at a time except in SMG due to no 3 Sided units
                        bCornerOnLeft = CC_IsCornerOnLeftSide(aW)
                        bCornerOnRight = CC_IsCornerOnRightSide(aW)
                        ' A unit that itself has a corner on a side is widened by the boxed corner
                        ' mull width on that side before any distance is measured.
                        If bCornerOnLeft Then
                            unitStartX = unitStartX - CSSharedFunctions.Corner_ReturnBoxedCornerMullWidth(aW.ParentWindowset)
                        End If

                        If bCornerOnRight Then
                            unitEndX = unitEndX + CSSharedFunctions.Corner_ReturnBoxedCornerMullWidth(aW.ParentWindowset)
                        End If

                        ' Strict crossing. With cornerX 100, a unit spanning 90 to 110 flags,
                        ' while one spanning 90 to 100 does not, because an edge equal within
                        ' SinglesAreEqual counts as sharing the corner.
                        If SinglesAreEqual(unitStartX, mullCornerX) = False And (unitStartX < mullCornerX) And SinglesAreEqual(unitEndX, mullCornerX) = False And (unitEndX > mullCornerX) Then
                            bMullsCrossOverCornerMullWithOtherCornerPosition = True
                        End If

                        'also if it is available for overhead level to have crosssing than add checks here
                        'check overhead for crossing
                        If SinglesAreEqual(unitEndX, mullCornerX) Or unitEndX < mullCornerX Then
                            If (mullCornerX - unitEndX < mullCornerY) And bCornerOnRight = False Then
                                bHasInvalidUnitOverUnitWithCornerJambBetweenIt = True
                            End If
                            If (mullCornerX - unitStartX < mullCornerY) Then
                                bHasInvalidUnitOverUnitWithCornerJambBetweenIt = True
                            End If
                        End If
                        ' Mirror of the left-side rule for units starting at or right of the
                        ' corner; a unit's own left-side corner excuses only the near-edge gap.
                        If SinglesAreEqual(unitStartX, mullCornerX) Or unitStartX > mullCornerX Then
                            If (unitStartX - mullCornerX < mullCornerY) And bCornerOnLeft = False Then
                                bHasInvalidUnitOverUnitWithCornerJambBetweenIt = True
                            End If
                            If (unitEndX - mullCornerX < mullCornerY) Then
                                bHasInvalidUnitOverUnitWithCornerJambBetweenIt = True
                            End If
                        End If

                    Next

                    'check all mulls that cross the path of invalid angle (or path all together)
                    For Each m As Mull In oMullList
                        ' Unlike units, a non-corner mull also flags when either end merely
                        ' touches the corner position. With cornerX 100, a mull from 100 to 130
                        ' flags.
                        If SinglesAreEqual(m.StartX, mullCornerX) Or SinglesAreEqual(m.EndX, mullCornerX) Or (m.StartX < mullCornerX And m.EndX > mullCornerX) Then
                            bMullsCrossOverCornerMullWithOtherCornerPosition = True
                        End If
                    Next

                    'look for a corner unit below going up then down and on the top therse backends
                    For y As Integer = 0 To CornerMullsToProcess.Count - 1
                        Dim mullTO As Mull = CType(CornerMullsToProcess(y)(0), Mull)
                        Dim mullOtherCornerY As Single = CType(CornerMullsToProcess(y)(2), Single)
                        Dim mullOtherCornerX As Single = CType(CornerMullsToProcess(y)(1), Single)
                        Dim mullOtherCornerUnitType As String = CType(CornerMullsToProcess(y)(3), String)
                        Dim mullOtherCornerAngle As Single = CType(CornerMullsToProcess(y)(4), Single)

                        ' Another corner mull whose cornerX matches within SinglesAreEqual must
                        ' have the same unit type and the exact same angle. The Exit For leaves
                        ' only the inner loop, and the flag stays set.
                        If Not mul Is mullTO Then
                            If SinglesAreEqual(mullCornerX, mullOtherCornerX) Then
                                If mullCornerUnitType = mullOtherCornerUnitType And mullCornerAngle = mullOtherCornerAngle Then
                                    'equals
                                Else
                                    bHasInvalidStackedCornerUnitsWithDifferentCornerAngle = True
                                    Exit For
                                End If
                            End If
                        End If

                    Next

                Next

            End If
        End If

        If bMullsCrossOverCornerMullWithOtherCornerPosition Then
            AddWindowLimitation_Hard("Units/Mulls are not allowed to cross over a Corner Mull unless it shares the same centered corner location.", common)
        End If
        If bHasInvalidUnitOverUnitWithCornerJambBetweenIt Then
            ' The edge-in-wall result is overrideable and goes through strOverrideSize; the other
            ' two corner results are hard limits.
            AddWindowLimitation_Sizing_Overrideable("Units sizing/positioning with the selected jamb size will cause an edge of a unit to end within the adjacent corner wall.", common, strOverrideSize)
        End If
        If bHasInvalidStackedCornerUnitsWithDifferentCornerAngle Then
            AddWindowLimitation_Hard("Stacked Corner Units must have the same Corner Angle.", common)
        End If

        'Steel Stiffener depth against the selected Jamb Depth
        If common.Windows.Count > 0 Then
            ' The stiffener check uses ValidateApproval_GetAllFactoryFieldMulls rather than oSMG,
            ' and reads the jamb depth from the first unit's wrapping.
            Dim mulListFactory As MullList = ValidateApproval_GetAllFactoryFieldMulls(common)

            Dim jambDepthStr As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)
            Dim jambDepthNum As Single = Frac2Num(jambDepthStr)
            Dim FlushInteriorSelection As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Flush Interior Look", True)
            ' A flush interior look reduces the usable depth by 5/16. For example, a 4-9/16 jamb
            ' (4.5625) becomes 4.25.
            If FlushInteriorSelection = "Yes" Then
                'Adjusts jamb depth along with the flush select mull 
                jambDepthNum = jambDepthNum - 5 / 16
            End If
            'if they have selected a jamb depth
            If jambDepthNum > 0 Then
                For Each mc As Mull In mulListFactory
                    bHardLimit = False
                    If mc.SelectedMullOption IsNot Nothing Then
                        If mc.SelectedMullOption.BackendName = "Steel Stiffener" Then
                            Dim stiffenerDepth As Single = 0
                            ' Only the two depth answers are recognised, mapped to 5.5625 and
                            ' 6.5625. Any other answer leaves 0 and skips the comparison.
                            If mc.CurrentAnswer IsNot Nothing AndAlso mc.CurrentAnswer.BackendName.Contains("5-1/2"" Depth") Then
                                stiffenerDepth = 5.5625
                            ElseIf mc.CurrentAnswer IsNot Nothing AndAlso mc.CurrentAnswer.BackendName.Contains("6-1/2"" Depth") Then
                                stiffenerDepth = 6.5625
                            End If

                            If stiffenerDepth > 0 Then
                                ' Strict comparison: a 5.5625 jamb with the 5-1/2 stiffener
                                ' passes, while 5.5 flags. Each failing mull gets its own message.
                                If jambDepthNum < stiffenerDepth Then bHardLimit = True
                            End If
                        End If
                    End If
                    If bHardLimit Then AddWindowLimitation_Hard("Steel Stiffener Depth for Mull " & mc.VisualIndicator & " is too large for selected Jamb Depth.", common)
                Next
            End If
        End If

        bHardLimit = False
        Dim bNeedsSDMCApproval As Boolean = False
        Dim bJambSizeWillNeed3375ModSash As Boolean = False
        Dim bJambSizeWillNeed2Seventy6ModSash As Boolean = False
        Dim bIsVistaLuxeFrenchSeries As Boolean = False

        Dim bHasSDMC As Boolean = False

        ' Needs units, a group with non-null WIDs and at least one mull; otherwise both jamb-size
        ' flags stay False.
        If common.Windows.Count > 0 AndAlso Not oSMG Is Nothing AndAlso Not oSMG.WIDs Is Nothing AndAlso Not oSMG.Mulls Is Nothing AndAlso oSMG.Mulls.Count > 0 Then


            ' Any group unit whose series matches and which CC_IsComplementaryProducts rejects
            ' enables the casing-depth rules.
            For Each windo As AWindow In oSMG.WIDs
                If windo.SeriesName = "VistaLuxe Collection" Then
                    If Not CC_IsComplementaryProducts(windo) Then bIsVistaLuxeFrenchSeries = True
                End If
            Next

            If bIsVistaLuxeFrenchSeries = True Then

                Dim jambDepthStr As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)
                Dim jambDepthNum As Single = Frac2Num(jambDepthStr)

                ' At or below 2.8125 (2-13/16), none of the casing-depth rules run, so a shallow
                ' jamb raises neither message.
                If jambDepthNum > 2.8125 Then
                    Dim SDMCMullMessage As String = ""

                    Dim bHasSteelStiffener_Or_SpreadMull As Boolean = False
                    Dim bHasSDMC_At9Sixteenths As Boolean = False

                    For Each m As Mull In oSMG.Mulls
                        If m.SelectedMullOption IsNot Nothing Then

                            'Mull(s) are Steel mullion and/or Spread or combination (mulls will approved differently)
                            If m.SelectedMullOption.BackendName = "Steel Stiffener" Or m.SelectedMullOption.BackendName = "Spread Mull" Then
                                bHasSteelStiffener_Or_SpreadMull = True
                            End If

                            ' The casing label is reset per mull and filled only when the question
                            ' and its answer are both visible.
                            SDMCMullMessage = ""
                            Dim sdmcQ As ExtensibleMullQuestion = m.QuestionsForSelectedOption("Interior Mull Casing")
                            If Not sdmcQ Is Nothing AndAlso sdmcQ.Visible AndAlso Not sdmcQ.CurrentAnswer Is Nothing AndAlso sdmcQ.CurrentAnswer.Visible Then
                                SDMCMullMessage = sdmcQ.CurrentAnswer.DisplayName
                            End If

                            ' Stripping the wrapper lets Frac2Num parse it. "Standard (13/16)"
                            ' becomes "13/16", which is 0.8125, above 0.5625, so bHasSDMC is set.
                            ' A 9/16 casing equals 0.5625 and does not set it. bHasSDMC is never
                            ' reset, so any one mull decides.
                            SDMCMullMessage = Replace(SDMCMullMessage, "Standard (", "")
                            SDMCMullMessage = Replace(SDMCMullMessage, ")", "")

                            Dim sdmcCurrentInch As Single = Frac2Num(SDMCMullMessage)
                            If sdmcCurrentInch > 0.5625 Then bHasSDMC = True
                            If sdmcCurrentInch = 0.5625 Then bHasSDMC_At9Sixteenths = True

                        End If

                    Next


                    'Mulls were found
                    If bHasSteelStiffener_Or_SpreadMull = True Then

                        Dim change13SixteenthsTo1and1eighth As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Modify Interior Mull Casing", True)

                        ' With this particular modify answer, only the 3.375 minimum applies,
                        ' whatever the casing size.
                        If change13SixteenthsTo1and1eighth = "Yes, Pre-#420 Options" Then

                            If jambDepthNum < 3.375 Then
                                bJambSizeWillNeed3375ModSash = True
                            End If

                        Else

                            'if this not pre #420
                            'just leave like it was and give the right warings/errors
                            If jambDepthNum < 3.375 And bHasSDMC = False Then
                                bJambSizeWillNeed3375ModSash = True
                            ElseIf jambDepthNum < 3.625 And bHasSDMC = True Then
                                '3 5/8 Jamb Depth Required
                                bJambSizeWillNeed2Seventy6ModSash = True
                            End If

                        End If

                    End If 'has Steel Stiffener and/or Spread Mull

                End If

            End If 'If bIsVistaLuxeFrenchSeries = True Then

        End If

        If bJambSizeWillNeed3375ModSash Then AddWindowLimitation_Hard("Minimum 3 3/8"" Jamb Depth Required for Spread and/or Steel Mulls with 9/16"" Interior Mull Casing.  Please select a different Jamb Depth.", common)
        If bJambSizeWillNeed2Seventy6ModSash Then AddWindowLimitation_Hard("Minimum 3 5/8"" Jamb Depth Required for Spread and/or Steel Mulls with 13/16"" Interior Mull Casing.  Please select a different Jamb Depth.", common)
        If bNeedsSDMCApproval = True Then AddWindowLimitation_Sizing_Overrideable("9/16"" Interior Mull casing requires Approval.", common, strOverrideSize)

        bHardLimit = False
        If common.Windows.Count > 0 Then

            Dim bHasDoorsOrTransoms As Boolean = False
            Dim highestDoorOrTransom As Single = 0.0

            'Get a sill for all the doors
            If Not oSMG Is Nothing AndAlso Not oSMG.WIDs Is Nothing Then
                ' Finds the largest StartY among the group's doors. For doors at 0 and 2,
                ' highestDoorOrTransom ends at 2.
                For Each w As AWindow In oSMG.WIDs
                    If CC_IsDoor(w) Then
                        If bHasDoorsOrTransoms = False Then
                            highestDoorOrTransom = w.StartY
                            bHasDoorsOrTransoms = True
                        Else
                            'Assumes all doors and transoms are at the same level
                            If Not SinglesAreEqual(highestDoorOrTransom, w.StartY) Then
                                If w.StartY > highestDoorOrTransom Then
                                    highestDoorOrTransom = w.StartY
                                End If

                            End If
                        End If

                    End If
                Next
            End If
            If bHasDoorsOrTransoms = True Then
                ' Every unit in common.Windows, not just the group, is compared. Any StartY below
                ' the highest door's StartY, beyond SinglesAreEqual tolerance, flags, including
                ' the lower door itself in the 0 and 2 example.
                For Each w As AWindow In common.Windows
                    If Not SinglesAreEqual(highestDoorOrTransom, w.StartY) Then
                        If w.StartY < highestDoorOrTransom Then bHardLimit = True
                    End If

                Next

            End If
        End If

        If bHardLimit Then AddWindowLimitation_Hard("Units are not allowed to be positioned lower than a Door Sill within a Factory or Field mull.", common)

        bHardLimit = False
        If common.Windows.Count > 0 Then

            Dim doorSill As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)
            Dim bottomWindowLevelSill As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Floor Sill on Bottommost Window(s)", True)
            ' Requires "No Floor Sill" for the bottom windows and a non-empty door sill answer.
            If bottomWindowLevelSill = "No Floor Sill" And Not doorSill = "" Then
                Dim numberOfVisiblesInDoorSillQuestion As Integer = 0
                'for hard limiy get # of visible in my extension
                Dim cg As QuestionGroup = common.Windows(0).ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
                If Not cg Is Nothing Then
                    Dim sillQ As Question = cg.Questions("Floor Sill on Bottommost Window(s)")
                    If Not sillQ Is Nothing Then
                        numberOfVisiblesInDoorSillQuestion = sillQ.VisibleAnswerCount
                    End If
                End If
                ' More than one visible answer on the floor sill question triggers the
                ' recommendation note.
                If numberOfVisiblesInDoorSillQuestion > 1 Then bHardLimit = True
            End If
        End If

        If bHardLimit Then
            AddWindowLimitation_ManufacturerNote("Milenix recommends selection of the floor sill option for the bottommost windows for a consistent look and alignment at the sill for both interior and exterior as well as ease of interior trim.", common)
        End If

        'Push Out/Mixing Limit 
        bHardLimit = False
        ' From here the flag is reused as a second hard-limit flag for the mixing checks; its size
        ' meaning no longer applies.
        bAtLeastOneInvalidUnitSize = False
        If Not oSMG Is Nothing AndAlso Not oSMG.WIDs Is Nothing Then
            Dim bHasPushOutCasement As Boolean = False
            Dim bHasOtherNormalCasement As Boolean = False
            Dim bHasPushOutCasementInCornerUnit As Boolean = False

            For Each w As AWindow In oSMG.WIDs
                If CC_IsCasementProduct(w) Then
                    Dim sUnitModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Unit", "Model", True)
                    ' Push-out models are matched exactly. The other group matches two exact
                    ' crank-out names or any model containing "EP" or "XL".
                    If sUnitModel = "Push Out" Or sUnitModel = "Match Push Out Profile" Then
                        bHasPushOutCasement = True
                    ElseIf sUnitModel = "Crank Out" Or sUnitModel = "Match Crank Out Profile" Or sUnitModel.Contains("EP") Or sUnitModel.Contains("XL") Then
                        bHasOtherNormalCasement = True
                    End If

                    ' Set for any casement in a corner configuration, whatever its model.
                    If w.ProductConfiguration = ProductConfigurations.CornerUnit Then
                        bHasPushOutCasementInCornerUnit = True
                    End If
                End If
            Next
            ' A push-out mix is a hard limit when a corner-unit casement is present; otherwise it
            ' is only a manufacturer note to confirm.
            If bHasOtherNormalCasement = True And bHasPushOutCasement = True Then
                If bHasPushOutCasementInCornerUnit = True Then
                    bAtLeastOneInvalidUnitSize = True
                Else
                    bHardLimit = True
                End If
            End If

        End If

        If bHardLimit Then AddWindowLimitation_ManufacturerNote("Push Out Profile/Unit(s) have been mulled to Non-Push Out Profile/Unit(s).  Please confirm the mixing of unit(s)/profile(s).", common)
        If bAtLeastOneInvalidUnitSize Then AddWindowLimitation_Hard("Push Out Profile/Unit(s) have been mulled to Non-Push Out Profile/Unit(s).  Mixing of unit(s)/profile(s) is not available.", common)


        'EP Limitation
        bHardLimit = False
        bAtLeastOneInvalidUnitSize = False
        If Not oSMG Is Nothing AndAlso Not oSMG.WIDs Is Nothing Then
            Dim bHasEPProfileCasement As Boolean = False
            Dim bHasOtherNormalCasement As Boolean = False
            Dim bHasEPCasementInCornerUnit As Boolean = False

            For Each w As AWindow In oSMG.WIDs
                If CC_IsCasementProduct(w) Then
                    Dim sUnitModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Unit", "Model", True)

                    ' "EP" is tested first, so a model containing both "EP" and "Push Out" counts
                    ' only as EP.
                    If sUnitModel.Contains("EP") Then
                        bHasEPProfileCasement = True
                    ElseIf sUnitModel.Contains("Crank Out") Or sUnitModel.Contains("Push Out") Then
                        bHasOtherNormalCasement = True
                    End If

                    If w.ProductConfiguration = ProductConfigurations.CornerUnit Then
                        bHasEPCasementInCornerUnit = True
                    End If
                End If
            Next
            ' Same pattern as push-out: a corner casement turns the mix into a hard limit,
            ' otherwise it becomes a note.
            If bHasOtherNormalCasement = True And bHasEPProfileCasement = True Then
                If bHasEPCasementInCornerUnit = True Then
                    bAtLeastOneInvalidUnitSize = True
                Else
                    bHardLimit = True
                End If
            End If
        End If

        If bHardLimit Then AddWindowLimitation_ManufacturerNote("EP Profile/Unit(s) have been mulled to Non-EP Profile/Unit(s).  Please confirm the mixing of unit(s)/profile(s).", common)
        If bAtLeastOneInvalidUnitSize Then AddWindowLimitation_Hard("EP Profile/Unit(s) have been mulled to Non-EP Profile/Unit(s).  Mixing of unit(s)/profile(s) with EP is not available.", common)

        'XL Limitation
        bHardLimit = False
        If Not oSMG Is Nothing AndAlso Not oSMG.WIDs Is Nothing Then
            Dim bHasXLProfileCasement As Boolean = False
            Dim bHasOtherNormalCasement As Boolean = False

            For Each w As AWindow In oSMG.WIDs
                If CC_IsCasementProduct(w) Then
                    Dim sUnitModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Unit", "Model", True)

                    ' Unlike the EP and push-out checks, an XL mix is always a hard limit, with no
                    ' corner-unit branch.
                    If sUnitModel.Contains("XL") Then
                        bHasXLProfileCasement = True
                    ElseIf sUnitModel.Contains("Crank Out") Or sUnitModel.Contains("Push Out") Then
                        bHasOtherNormalCasement = True
                    End If
                End If
            Next
            If bHasOtherNormalCasement = True And bHasXLProfileCasement = True Then
                bHardLimit = True
            End If
        End If

        If bHardLimit Then AddWindowLimitation_Hard("XL Profile/Unit(s) have been mulled to Non-XL Profile/Unit(s).  Mixing of unit(s)/profile(s) with XL is not available.", common)

        'Forgent Complementary Glastra/SDPH w/Wood Mixing Limitation
        bHardLimit = False
        If Not oSMG Is Nothing AndAlso Not oSMG.WIDs Is Nothing Then
            Dim bHasComplementaryGlastraProduct As Boolean = False
            Dim bHasComplementaryWoodProduct As Boolean = False

            For Each w As AWindow In oSMG.WIDs
                ' Only sliding doors and their transoms are read, and the two complementary model
                ' names are matched exactly; both present is a hard limit.
                If CC_IsFSCSlidingDoor(w) Or CC_IsFSCSlidingDoorTransom(w) Then
                    Dim sUnitModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Unit", "Model", True)
                    If sUnitModel = "Complementary Forgent - Glastra" Then
                        bHasComplementaryGlastraProduct = True
                    ElseIf sUnitModel = "Complementary Forgent - Wood" Then
                        bHasComplementaryWoodProduct = True
                    End If
                End If
            Next
            If bHasComplementaryGlastraProduct = True And bHasComplementaryWoodProduct = True Then
                bHardLimit = True
            End If
        End If

        If bHardLimit Then AddWindowLimitation_Hard("Complementary Forgent - Glastra have been mulled to Complementary Forgent - Wood.  Mixing of unit(s)/profile(s) is not available.", common)

        'Confirmation of Different Sticking Profile with Craftsman vs. Non-Craftsman
        bHardLimit = False
        If Not oSMG Is Nothing AndAlso Not oSMG.WIDs Is Nothing Then
            Dim bHasCraftsmanDoor As Boolean = False
            Dim bHasNonCraftsmanDoor As Boolean = False
            For Each w As AWindow In oSMG.WIDs
                If CC_IsExteriorDoor(w) Then
                    Dim sUnitModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Unit", "Model", True)
                    ' Models containing the first string count as one style and those containing
                    ' either of the other two as the other; both present gives a note about
                    ' mismatched panel profiles.
                    If sUnitModel.Contains("Craftsman") Then
                        bHasCraftsmanDoor = True
                    ElseIf sUnitModel.Contains("Heritage") Or sUnitModel.Contains("Ultra") Then
                        bHasNonCraftsmanDoor = True
                    End If
                End If
            Next
            If bHasCraftsmanDoor = True And bHasNonCraftsmanDoor = True Then
                bHardLimit = True
            End If
        End If

        If bHardLimit Then AddWindowLimitation_ManufacturerNote("Craftsman doors are mulled with Non-Craftsman doors. The panel sticking profiles will not match between the different models.", common)

        'Accent Plus/2.0 vs. Non-Accent Plus/2.0 limitation
        Dim bHasMixAccentPlusVistaLuxeWithNonAccentPlusVistaLuxe As Boolean = False
        Dim bHasAccentPlusVistaLuxe As Boolean = False
        Dim bHasMixInswingFloorSillAndAccentPlusVistaLuxe As Boolean = False
        Dim bHasMixOutswingFloorSillAndNonAccentPlusVistaLuxe As Boolean = False
        Dim bHasTransomsOrDoors As Boolean = False

        bHardLimit = False
        bAtLeastOneInvalidUnitSize = False

        'checks that the oSMG is not nothing and has at least one unit
        If Not oSMG Is Nothing AndAlso Not oSMG.WIDs Is Nothing AndAlso oSMG.WIDs.Count > 0 Then

            'checks and gets the answer for the -Accent Plus/2.0 vs. Non-Accent
            For Each w As AWindow In oSMG.WIDs
                'we have limitation for VL french series only
                If CC_IsVistaLuxe(w) Then
                    'check  for unit model answer is Accent Plus or Accent 2.0
                    Dim frameStyleAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Unit", "Frame Style", True)
                    ' Either of the two exact frame styles counts as Accent; any other frame style
                    ' on such a unit sets the "mix" flag. Both flags True therefore means the two
                    ' kinds are mulled together.
                    If frameStyleAnswer = "Accent Plus" Or frameStyleAnswer = "Accent 2.0" Then
                        bHasAccentPlusVistaLuxe = True
                    Else
                        bHasMixAccentPlusVistaLuxeWithNonAccentPlusVistaLuxe = True
                    End If

                    ' Only units with a floor sill that
                    ' CC_IsVistaLuxeFloorSillToMatchComplementary accepts enable the floor sill
                    ' rules below.
                    If CC_IsWindowWithFloorSill(w) Then
                        If CC_IsVistaLuxeFloorSillToMatchComplementary(w) Then
                            bHasTransomsOrDoors = True
                        End If
                    End If
                End If
            Next

            'Accent Plus/2.0 and Non-Accent Plus/2.0 units mulled together
            If bHasMixAccentPlusVistaLuxeWithNonAccentPlusVistaLuxe = True And bHasAccentPlusVistaLuxe = True Then
                bHardLimit = True
            End If

            If bHasTransomsOrDoors = True Then

                ' The floor answer is read from the group's first unit wrapping. "Inswing" is
                ' tested first, so an answer containing both words gets only the inswing rule.
                Dim floorAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(0).ParentWrapping, "Casing-Jambs-Trim", "Floor Sill on Bottommost Window(s)", True)
                'add limitation for Inswing and Outswing with accent 1.0
                'do same for the outswing
                If floorAnswer.Contains("Inswing") = True And bHasAccentPlusVistaLuxe = True Then
                    bHasMixInswingFloorSillAndAccentPlusVistaLuxe = True
                ElseIf floorAnswer.Contains("Outswing") = True And bHasMixAccentPlusVistaLuxeWithNonAccentPlusVistaLuxe = True Then
                    bHasMixOutswingFloorSillAndNonAccentPlusVistaLuxe = True
                End If
            End If

        End If

        'all the limitation notes below. first 2 for no matter what floor is selected
        If bHardLimit = True Then AddWindowLimitation_Hard("Accent Plus/2.0 Unit(s) have been mulled to Non-Accent Plus/2.0 Unit(s).  Mixing of unit(s) frame styles with Accent Plus/2.0 is not available.", common)

        If bHasMixInswingFloorSillAndAccentPlusVistaLuxe = True Then AddWindowLimitation_Hard("Mixing of Inswing Floor Sills and Accent 2.0 Unit(s) is not available for this Vintage.  Please adjust the Floor Sill and/or Frame Style option(s) as desired.", common)

        If bHasMixOutswingFloorSillAndNonAccentPlusVistaLuxe = True Then AddWindowLimitation_Hard("Mixing of Outswing Floor Sills and Non-Accent 2.0 Unit(s) is not available for this Vintage.  Please adjust the Floor Sill and/or Frame Style option(s) as desired.", common)
        'Visual Mull Warning Note

        bHardLimit = False
        ' Stops at the first visual mull on any side of any unit; each Exit For after a side check
        ' leaves the outer unit loop once the flag is set.
        For x As Integer = 0 To common.Windows.Count - 1
            If Not common.Windows(x).LeftMulls Is Nothing Then
                For Each m As Mull In common.Windows(x).LeftMulls
                    If m.MullType = MullTypes.VisualMull Then bHardLimit = True : Exit For
                Next
            End If
            If bHardLimit Then Exit For
            If Not common.Windows(x).RightMulls Is Nothing Then
                For Each m As Mull In common.Windows(x).RightMulls
                    If m.MullType = MullTypes.VisualMull Then bHardLimit = True : Exit For
                Next
            End If
            If bHardLimit Then Exit For
            If Not common.Windows(x).TopMulls Is Nothing Then
                For Each m As Mull In common.Windows(x).TopMulls
                    If m.MullType = MullTypes.VisualMull Then bHardLimit = True : Exit For
                Next
            End If
            If bHardLimit Then Exit For
            If Not common.Windows(x).BottomMulls Is Nothing Then
                For Each m As Mull In common.Windows(x).BottomMulls
                    If m.MullType = MullTypes.VisualMull Then bHardLimit = True : Exit For
                Next
            End If
        Next
        If bHardLimit Then AddWindowLimitation_ManufacturerNote("Unit(s) selected to have a Visual Mull will not be factory mulled and if intended for field mulling applications, DO NOT automatically include mulling accessories.  Mulling accessories must be ordered separately.", common)

        ' The first unit decides whether this applies. The height h comes from the factory-mulled
        ' list built around that unit, as returned by GetTotalWindowListWidthHeight.
        If CC_IsLatitude(common.Windows(0)) Then
            Dim w As Single = 0
            Dim h As Single = 0
            Dim wl As WindowList = CreateFactoryMullWindowList(common.Windows, common.Windows(0), True)
            GetTotalWindowListWidthHeight(wl, w, h)
            For Each m As Mull In common.Mulls
                If m.SelectedMullOption.BackendName = "Standard Mull" And m.MullOrientation = MullOrientations.Vertical Then
                    ' Strict: a height of 84 passes and 84.5 flags. The message is added once for
                    ' each vertical standard mull in common.Mulls, so several such mulls produce
                    ' repeats.
                    If h > 84 Then 'last check said this was have to be MORE than 84...=84 is ok
                        strMsg = "Combination (mulled) units exceeding 7' in height require selection of a reinforced mull."
                        AddWindowLimitation_Sizing_Overrideable(strMsg, common, strOverrideSize)
                    End If
                End If
            Next

        End If

        'Mulling for Vinyl Only limitation for exterior door or door transom products
        bHardLimit = False
        For x As Integer = 0 To common.Windows.Count - 1
            If CC_IsVinyl(common.Windows(x)) Then
                ' Only vinyl exterior doors and swinging-door transoms are examined; a field mull
                ' on any side of one raises the warranty note. Scanning stops at the first hit.
                If CC_IsExteriorDoor(common.Windows(x)) Or CC_IsSwingingDoorTransom(common.Windows(x)) Then
                    If Not common.Windows(x).LeftMulls Is Nothing Then
                        For Each m As Mull In common.Windows(x).LeftMulls
                            If m.MullType = MullTypes.FieldMull Then bHardLimit = True : Exit For
                        Next
                    End If
                    If bHardLimit Then Exit For
                    If Not common.Windows(x).RightMulls Is Nothing Then
                        For Each m As Mull In common.Windows(x).RightMulls
                            If m.MullType = MullTypes.FieldMull Then bHardLimit = True : Exit For
                        Next
                    End If
                    If bHardLimit Then Exit For
                    If Not common.Windows(x).TopMulls Is Nothing Then
                        For Each m As Mull In common.Windows(x).TopMulls
                            If m.MullType = MullTypes.FieldMull Then bHardLimit = True : Exit For
                        Next
                    End If
                    If bHardLimit Then Exit For
                    If Not common.Windows(x).BottomMulls Is Nothing Then
                        For Each m As Mull In common.Windows(x).BottomMulls
                            If m.MullType = MullTypes.FieldMull Then bHardLimit = True : Exit For
                        Next
                    End If
                End If
            End If
        Next
        If bHardLimit Then AddWindowLimitation_ManufacturerNote("Installation that does not follow recommended mulling practices may void the warranty of these products.  Please review product mulling restrictions and contact Milenix Vinyl Customer Service with questions.", common)


        'Code added to show proper limitation when FSC, SDPH Units/Mulls substituted
        Dim strmessagetext As String = ""
        Dim hasstackedunitlocation As Boolean = False
        Dim hasthreewide As Boolean = False
        Dim boxMullIndex As New List(Of String)
        Dim strBottommostWindoAbbrev As String = ""
        Dim boolMix As Boolean = False
        ' Runs only when the first unit is a sliding door or transom with this exact complementary
        ' model.
        If (CC_IsFSCSlidingDoor(common.Windows(0)) = True Or CC_IsFSCSlidingDoorTransom(common.Windows(0))) And CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Model", True) = "Complementary Forgent - Glastra" Then

            ' The same unit scan runs once per horizontal mull, so the result depends only on
            ' whether any horizontal mull exists. Stacking means a unit has top and bottom mulls
            ' and neither one is visual.
            For Each m As Mull In common.Mulls
                If m.MullOrientation = MullOrientations.Horizontal Then
                    For x As Integer = 0 To common.Windows.Count - 1
                        If common.Windows(x).TopMulls.Count > 0 And common.Windows(x).BottomMulls.Count > 0 Then
                            If common.Windows(x).TopMull.MullType <> MullTypes.VisualMull And common.Windows(x).BottomMull.MullType <> MullTypes.VisualMull Then
                                hasstackedunitlocation = True
                            End If
                        End If
                        ' Also evaluated only inside the horizontal-mull loop, so the header note
                        ' needs at least one horizontal mull.
                        If CC_IsThreeWide(common.Windows(x)) Or CC_IsFourWide(common.Windows(x)) Then
                            hasthreewide = True
                        End If
                    Next
                End If
            Next

            ' Only the first vertical mull is processed; the Exit For after it ends the loop, and
            ' Continue For skips non-vertical mulls. Any unit with a hinging answer sets
            ' bHardLimit before the combination test below can clear it.
            For Each m As Mull In common.Mulls
                If m.MullOrientation = MullOrientations.Vertical Then
                    For x As Integer = 0 To common.Windows.Count - 1
                        Dim hingingPerSI As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(x), "Unit", "Hinging", True)
                        strmessagetext = hingingPerSI
                        If strmessagetext IsNot Nothing Then
                            bHardLimit = True
                            ' A unit with no left mull and one right mull adds its hinging once
                            ' per unit on the mull's left side. One left and no right, or one on
                            ' each side, adds it once per unit on the mull's right side.
                            If common.Windows(x).LeftMulls.Count = 0 And common.Windows(x).RightMulls.Count = 1 Then
                                For Each window As AWindow In m.LeftWindows
                                    boxMullIndex.Add(strmessagetext)
                                Next
                            End If
                            If common.Windows(x).LeftMulls.Count = 1 And common.Windows(x).RightMulls.Count = 0 Then
                                For Each window As AWindow In m.RightWindows
                                    boxMullIndex.Add(strmessagetext)
                                Next
                            End If
                            If common.Windows(x).LeftMulls.Count = 1 And common.Windows(x).RightMulls.Count = 1 Then
                                For Each window As AWindow In m.RightWindows
                                    boxMullIndex.Add(strmessagetext)
                                Next
                            End If
                        End If
                    Next
                    Exit For
                Else
                    Continue For
                End If
            Next
            ' Joins the collected hinging values with " | " and strips trailing separators. For
            ' example, "AF" then "SDLT" gives "AF | SDLT | ", which is trimmed to "AF | SDLT".
            For Each abbrevList As String In boxMullIndex
                strBottommostWindoAbbrev += abbrevList & " | "
            Next
            While strBottommostWindoAbbrev.EndsWith(" | ")
                If strBottommostWindoAbbrev.EndsWith(" | ") Then
                    strBottommostWindoAbbrev = strBottommostWindoAbbrev.Remove(strBottommostWindoAbbrev.Length - 3, 3)
                End If
            End While

            ' With no hinging collected and no stacking, there is nothing to limit.
            If strBottommostWindoAbbrev = "" And hasstackedunitlocation = False Then
                bHardLimit = False
            End If
            ' The listed hinging sequences are permitted and clear the flag, for example "AF |
            ' SDLT". Stacking still raises the hard limit on its own.
            Select Case strBottommostWindoAbbrev
                Case "SDLT | SDLT", "AF | SDLT", "AF | SDLT | SDLT", "SDLT | FA", "SDLT | SDLT | FA", "FAFR | SDLT", "SDLT | FAFR", "FAFL | SDLT", "SDLT | FAFL"
                    bHardLimit = False
            End Select
            If bHardLimit = True Or hasstackedunitlocation = True Then
                AddWindowLimitation_Hard("Mulled assembly exceeds mulling limitations for the Complementary Forgent - Glastra Sliding Door.", common)
            End If
            ' The header recommendation is independent of the hard limit.
            If hasthreewide = True Then
                AddWindowLimitation_ManufacturerNote("Milenix recommends the use of a header above the door for this large expanse.", common)
            End If
        End If

        bHardLimit = False
        ' A steel stiffener on any side of any unit sets the flag. Exit For leaves only the side
        ' loop, but the flag stays set, and both notes are added once.
        For x As Integer = 0 To common.Windows.Count - 1
            If Not common.Windows(x).LeftMulls Is Nothing Then
                For Each m As Mull In common.Windows(x).LeftMulls
                    If Not m.SelectedMullOption Is Nothing Then
                        If m.SelectedMullOption.BackendName = "Steel Stiffener" Then
                            bHardLimit = True
                            Exit For
                        End If
                    End If
                Next
            End If

            If Not common.Windows(x).RightMulls Is Nothing Then
                For Each m As Mull In common.Windows(x).RightMulls
                    If Not m.SelectedMullOption Is Nothing Then
                        If m.SelectedMullOption.BackendName = "Steel Stiffener" Then
                            bHardLimit = True
                            Exit For
                        End If
                    End If
                Next
            End If
            If Not common.Windows(x).TopMulls Is Nothing Then
                For Each m As Mull In common.Windows(x).TopMulls
                    If Not m.SelectedMullOption Is Nothing Then
                        If m.SelectedMullOption.BackendName = "Steel Stiffener" Then
                            bHardLimit = True
                            Exit For
                        End If
                    End If
                Next
            End If
            If Not common.Windows(x).BottomMulls Is Nothing Then
                For Each m As Mull In common.Windows(x).BottomMulls
                    If Not m.SelectedMullOption Is Nothing Then
                        If m.SelectedMullOption.BackendName = "Steel Stiffener" Then
                            bHardLimit = True
                            Exit For
                        End If
                    End If
                Next
            End If
        Next


        If bHardLimit Then
            AddWindowLimitation_ManufacturerNote("Steel Stiffener selected. Milenix recommends adding an additional 1/2"" to the standard rough opening.", common)
            AddWindowLimitation_ManufacturerNote("Steel Stiffeners require specialized attachment anchors connecting the mull to the rough opening.  Anchors are shipped loose.  See installation instructions which are shipped with the anchors.", common)
        End If

        bHardLimit = False
        ' Applies only to the tested series with at least one non-visual mull in the group.
        If sSeries = "VistaLuxe Collection" Then
            If Not oSMG Is Nothing AndAlso Not oSMG.Mulls Is Nothing Then
                Dim bHasmulls As Boolean = False
                For Each mull1 As Mull In oSMG.Mulls
                    If mull1.MullType <> MullTypes.VisualMull Then bHasmulls = True
                Next

                If bHasmulls = True Then
                    Dim sdmcQG As QuestionGroup = common.Windows(0).ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
                    If Not sdmcQG Is Nothing Then
                        Dim wtomulQ As Question = sdmcQG.Questions("Window to Window Interior Mull Casing")
                        Dim wtoDQ As Question = sdmcQG.Questions("Window to Door Interior Mull Casing")
                        Dim dtodQ As Question = sdmcQG.Questions("Door to Door Interior Mull Casing")
                        ' Fires when any of the three casing questions is still answered by
                        ' default while the modify question is visible, answered with a visible
                        ' answer, and not answered by default; the result is a soft note to review
                        ' the casings.
                        If (Not wtomulQ Is Nothing AndAlso wtomulQ.AnsweredBy = AnsweredBy.Default) OrElse (Not wtoDQ Is Nothing AndAlso wtoDQ.AnsweredBy = AnsweredBy.Default) OrElse (Not dtodQ Is Nothing AndAlso dtodQ.AnsweredBy = AnsweredBy.Default) Then

                            Dim modifySDMCQ As Question = sdmcQG.Questions("Modify Interior Mull Casing")
                            If Not modifySDMCQ Is Nothing AndAlso modifySDMCQ.Visible AndAlso Not modifySDMCQ.CurrentAnswer Is Nothing AndAlso modifySDMCQ.CurrentAnswer.Visible AndAlso modifySDMCQ.AnsweredBy <> AnsweredBy.Default Then
                                bHardLimit = True
                            End If

                        End If

                    End If
                End If
            End If
        End If

        If bHardLimit Then AddWindowLimitation_Soft("Note: Interior Mull Casing Options may have changed since original configuration.  Please review the Interior Mull Casing Options prior to sending to Milenix.", common)

        'Mull Kit Limitations
        'Check for at least one Mull selection when Mull Kit option is selected and at least one Mull Kit selection when mulls require
        bHardLimit = False
        bAtLeastOneInvalidUnitSize = False

        If Not oSMG Is Nothing AndAlso Not oSMG.WIDs Is Nothing AndAlso Not oSMG.Mulls Is Nothing Then
            Dim bHasKitOption As Boolean = False

            For Each w1 As AWindow In oSMG.WIDs
                ' Field-service units report their kind through "Replacement Item" instead of
                ' "Unit Type". Any group unit equal to "Mull Kit" enables the kit rules.
                Dim unitType1 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(w1, "Unit", "Unit Type", True)

                If CC_IsFieldService(w1) Then
                    unitType1 = CSSharedFunctions.GetQuestionCurrentBackEndValue(w1, "Unit", "Replacement Item", True)
                End If

                If unitType1 = "Mull Kit" Then
                    bHasKitOption = True
                    Exit For
                End If
            Next

            If bHasKitOption Then
                Dim bMullKitSet As Integer = 0
                ' Counts the mulls whose kit question visibly answers "Specify". Each such mull
                ' must visibly answer "Yes" to at least one of the stiffener, stiffener hardware
                ' or casing questions, or the first hard limit fires.
                For Each m1 As Mull In oSMG.Mulls
                    Dim mullKitQuestion As ExtensibleMullQuestion = m1.QuestionsForSelectedOption("Include Mull Kit For This Mull")
                    If Not mullKitQuestion Is Nothing AndAlso mullKitQuestion.Visible AndAlso Not mullKitQuestion.CurrentAnswer Is Nothing AndAlso mullKitQuestion.CurrentAnswer.Visible Then
                        If mullKitQuestion.CurrentAnswerBackendName = "Specify" Then

                            bMullKitSet = bMullKitSet + 1
                            Dim bCounter As Integer = 0
                            Dim steelStiffenerQ As ExtensibleMullQuestion = m1.QuestionsForSelectedOption("Include Steel Stiffener")
                            If Not steelStiffenerQ Is Nothing AndAlso steelStiffenerQ.Visible AndAlso Not steelStiffenerQ.CurrentAnswer Is Nothing AndAlso steelStiffenerQ.CurrentAnswer.Visible AndAlso steelStiffenerQ.CurrentAnswerBackendName = "Yes" Then
                                bCounter = bCounter + 1
                            End If
                            Dim steelStiffeningHardwareQ As ExtensibleMullQuestion = m1.QuestionsForSelectedOption("Include Steel Stiffener Hardware")
                            If Not steelStiffeningHardwareQ Is Nothing AndAlso steelStiffeningHardwareQ.Visible AndAlso Not steelStiffeningHardwareQ.CurrentAnswer Is Nothing AndAlso steelStiffeningHardwareQ.CurrentAnswer.Visible AndAlso steelStiffeningHardwareQ.CurrentAnswerBackendName = "Yes" Then
                                bCounter = bCounter + 1
                            End If
                            Dim SDMCQ As ExtensibleMullQuestion = m1.QuestionsForSelectedOption("Include Mull Casing/Cover")
                            If Not SDMCQ Is Nothing AndAlso SDMCQ.Visible AndAlso Not SDMCQ.CurrentAnswer Is Nothing AndAlso SDMCQ.CurrentAnswer.Visible AndAlso SDMCQ.CurrentAnswerBackendName = "Yes" Then
                                bCounter = bCounter + 1
                            End If
                            If bCounter = 0 Then bHardLimit = True
                        End If
                    End If
                Next

                ' When the kit option is chosen but no mull specifies a kit, the second hard limit
                ' fires; the two messages are independent.
                If bMullKitSet = 0 Then
                    bAtLeastOneInvalidUnitSize = True
                End If

            End If
        End If

        If bHardLimit Then AddWindowLimitation_Hard("Must include at least one set of mull parts for each Mull with a Mull Kit", common)
        If bAtLeastOneInvalidUnitSize Then AddWindowLimitation_Hard("Must include a Mull Kit for at least one mull when the Mull Kit option is selected", common)

        'Full Screen /w top rail lowering hardware
        bHardLimit = False
        If Not oSMG Is Nothing AndAlso Not oSMG.WIDs Is Nothing Then
            For Each w1 As AWindow In oSMG.WIDs

                Dim FullScreenAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(w1, "Hardware-Accessories", "Retractable Screen with Recessed Head Location", True)
                ' Any non-visual mull above a unit that has this screen answered "Yes" is a hard
                ' limit.
                Dim bHasFullScreen As Boolean = FullScreenAnswer = "Yes"
                If bHasFullScreen Then
                    For Each m1 As Mull In w1.TopMulls
                        If m1.MullType <> MullTypes.VisualMull Then bHardLimit = True
                    Next
                End If
            Next
        End If
        If bHardLimit Then AddWindowLimitation_Hard("Cannot mull above a unit that has a Retractable Screen with a Recessed Head Location", common)

        'Wood Adapter for Drywall (Painted & Caulked) is required when using mulls
        bHardLimit = False
        Dim bSpradMulltFieldMullsCornerMulls As Boolean = False

        ' Read from the first unit's wrapping. With this adapter and the tested series, the jamb
        ' note is always added.
        Dim intDrywallAdapter As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Interior Frame Prep", True)
        If intDrywallAdapter = "Include Wood Adapter for Drywall Return" Then
            If common.Windows(0).SeriesName = "VistaLuxe Collection" Then
                bHardLimit = True
                If Not oSMG Is Nothing AndAlso Not oSMG.Mulls Is Nothing Then
                    For Each m As Mull In oSMG.Mulls
                        If Not m.SelectedMullOption Is Nothing Then
                            Dim strmullsize As String = ""
                            Dim sdmcQ As ExtensibleMullQuestion = m.QuestionsForSelectedOption("Interior Mull Casing")
                            If Not sdmcQ Is Nothing AndAlso sdmcQ.Visible AndAlso Not sdmcQ.CurrentAnswer Is Nothing AndAlso sdmcQ.CurrentAnswer.Visible Then
                                strmullsize = sdmcQ.CurrentAnswer.DisplayName
                            End If
                            strmullsize = Replace(strmullsize, "Standard (", "")
                            strmullsize = Replace(strmullsize, ")", "")
                            ' Casings whose stripped label is empty or exactly 5/16 are skipped;
                            ' the first larger one, such as "Standard (9/16)" becoming "9/16",
                            ' sets the loose-casing note and ends the scan.
                            If strmullsize = "" Or strmullsize = "5/16""" Then Continue For
                            bSpradMulltFieldMullsCornerMulls = True
                            Exit For

                        End If
                    Next
                End If
            End If
        End If

        If bHardLimit Then AddWindowLimitation_ManufacturerNote("The Jamb Depth shown does not include the Wood Adapter for Drywall Return. Please add 3/8"" to get the Intermediate Jamb Size before Drywall is applied.", common)
        If bSpradMulltFieldMullsCornerMulls Then AddWindowLimitation_ManufacturerNote("Interior Mull Casings with a thickness greater than 5/16"" will be cut long and sent out loose for field application to get proper trim/fit when a Wood Adapter for Drywall is selected.", common)
    End Sub

End Class
