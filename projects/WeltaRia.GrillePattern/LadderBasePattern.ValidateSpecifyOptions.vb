' Checks the custom specify answers on one glass of a ladder grille and rewrites them so the bar
' spacings fit the opening. ValidateSpecifyOptions loads opening extents and bar thicknesses,
' turns the Changed questions into held flags, and applies preset spacings for several ladder
' types. For daylight and continuous types it shares the length left after held spacings equally
' among the others; for baseline and unit types it writes equal coordinates when nothing is held.
' When held spacings use up the opening, it clears the flags, restores the joinery overrides and
' calls itself again under the RecallValidateSpecifyOptions flag.
Imports ZALDETIA.BasePatternLibrary
Imports ZALDETIA.PatternLibrary.ApplicationException
Imports WeltaRia
Imports TormeVex
Imports TormeVex.CommonUtilities
Imports ZALDETIA.WindowClassLibrary

Partial Public MustInherit Class LadderBasePattern
    Inherits PatternLibrary

    ''' <summary>
    ''' Validates custom specify values and corrects them if they are out of range
    ''' </summary>
    ''' <param name="SourceGlass">Glass where grille pattern has been applied</param>
    ''' <param name="ChangedQuestion">Question that was changed, or Nothing</param>
    ''' <param name="OrigQuestion">Question as it was before the change, or Nothing</param>
    ''' <remarks>The method calls itself again when the bar values have to be reset
    ''' because the written spacings no longer fit the opening.
    ''' </remarks>
    Public Overrides Sub ValidateSpecifyOptions(ByVal SourceGlass As Glass, ByVal ChangedQuestion As Question, ByVal OrigQuestion As Question)
        'Recall this sub until ladder with correct width is found
        Dim NumberVBars As Integer
        Dim NumberHBars As Integer
        Dim LowerNumberVBars As Integer
        Dim NumberWideForThisPattern As Integer
        Dim NumberHighForThisPattern As Integer

        ' LadderWidth and LadderHeight are used as the coordinate where the opening starts, and
        ' the BWRatio pair as its length: the far end is written as LadderWidth +
        ' LadderWidthBWRatio, and the length left for spacings is LadderWidthBWRatio less bar
        ' thickness and held spacings.
        Dim LadderWidth As Single
        Dim LadderHeight As Single
        Dim LadderWidthBWRatio As Single
        Dim LadderHeightBWRatio As Single

        ' OSDW and LadderWidthDORatio come from the last glass of the window and are read only in
        ' the vertical CL offset below; OSDH and LadderHeightDORatio are filled by the same pair
        ' of calls.
        Dim OSDW As Single
        Dim OSDH As Single
        Dim LadderWidthDORatio As Single
        Dim LadderHeightDORatio As Single

        ' Sums of bar thickness from TotalBarWidths. The High totals add up vertical bars and are
        ' set against widths, the Wide totals add up horizontal bars and are set against heights;
        ' the ForCL totals use the copies that are zeroed under equal centre-line division.
        Dim TotalBarHigh As Single
        Dim TotalBarWide As Single
        Dim TotalBarHighForCL As Single
        Dim TotalBarWideForCL As Single
        Dim TotalBarHighForProCraf As Single

        ' ThisBarThickness is the bar that ends the spacing being walked and LastBarThickness the
        ' bar that starts it; BarThicknessIndex is the next unread entry of BarThicknessList, so
        ' each list entry is consumed at most once per walk.
        Dim BarThickness As Single
        Dim BarThicknessForCL As Single
        Dim ThisBarThickness As Single
        Dim LastBarThickness As Single
        Dim BarThicknessIndex As Integer
        Dim BarThicknessList As List(Of BarToThickness)

        ' VBL and HBL hold one thickness per vertical and horizontal bar and are read with
        ' zero-based indexes (bar for spacing LI uses LI - 1), while spacings and flags run from
        ' index 1.
        Dim VBL() As Single
        Dim HBL() As Single
        ' HLV copies the vertical thicknesses and VLV the horizontal ones; under equal centre-line
        ' division both copies are zeroed, so arithmetic on them treats the bars as having no
        ' width.
        Dim HLV() As Single
        Dim VLV() As Single
        ' SpecifyLocations holds spacings as clear gaps while they are summed and shared, then is
        ' turned back into the question's form before writing; OrigSpecifyLocations keeps the
        ' values from before sharing for when a result is refused.
        Dim SpecifyLocations() As Single
        Dim OrigSpecifyLocations() As Single

        ' Held-flag arrays indexed from 1, one entry per spacing: BFV for upper verticals, LBVBC
        ' for lower-sash verticals, BFH for horizontals. HBC is scratch space for mirroring
        ' horizontal flags, and BarChanged refers to BFV or LBVBC during the current sash pass.
        Dim BFV() As Boolean = Nothing
        Dim BFH() As Boolean
        Dim LBVBC() As Boolean
        Dim HBC() As Boolean
        Dim BarChanged() As Boolean

        ' JoineryType is read once and its DivisionStartPoint and four LightSpeed offsets may be
        ' overwritten below; DivStartPoint and the Orig offsets keep the values that are put back
        ' before each return.
        Dim JoineryType As LadderBasePattern.JoineryInfoLadder
        Dim DivStartPoint As BasePatternLibrary.DivisionStartPointEnum
        Dim OrigLightSpeed_HeadOffset As Single
        Dim OrigLightSpeed_LeftOffset As Single
        Dim OrigLightSpeed_SillOffset As Single
        Dim OrigLightSpeed_RightOffset As Single
        ' True only when the override below was applied; every restore block is guarded by it, so
        ' offsets are never rewritten when nothing was changed.
        Dim CustomSpecifyDLOTypesUseTrueDLO As Boolean

        ' ValidateFirstWideHigh means every Changed flag of the current group is cleared.
        ' ValidateSecondWideHigh True means only flags of hidden Specify questions are cleared;
        ' False in the non-first branch means existing flags are read untouched.
        Dim ValidateFirstWideHigh As Boolean
        Dim ValidateSecondWideHigh As Boolean
        Dim SpecifyDirectionChanged As Boolean
        ' SpecifyAllBars and SpecifyAllBarsFromUnit stay True only when no flag in the group is
        ' set, which is the single case where the coordinate types regenerate coordinates.
        Dim SpecifyAllBars As Boolean
        Dim SpecifyAllBarsFromUnit As Boolean

        ' Built from Prairie_Craftsman_Size less half a CL bar and less the margin between the
        ' opening end and the window edge; they become preset spacings for the upper and lower
        ' sash prairie ladders.
        Dim LowerSashSpacingOffsetForCL As Single
        Dim VisualSpacingOffsetForCL As Single
        Dim VerticalBarWideLocation As Single
        Dim HorizontalBarHighLocation As Single

        Dim GrilleBarSpacingQuestion As Question
        Dim GrilleBarSpacing As Single

        Dim SpecifyType As String
        Dim SpecifyDirection As String
        Dim HorizontalDirection As String

        ' SpecifyModeEndPointY first accumulates the held spacings of a group and is then turned
        ' into the length left for the unheld ones; IWCount counts held spacings first and unheld
        ' ones afterwards.
        Dim SpecifyModeEndPointY As Single
        Dim EqualSpacing As Single
        Dim IWCount As Integer
        Dim NumberOfBars As Integer
        Dim LI As Integer
        ' CC selects the sash pass, 0 for the upper verticals and 1 for the lower ones; CS is the
        ' question number when horizontals are walked in reverse, and LI is the general loop
        ' index.
        Dim CC As Integer
        Dim CS As Integer
        ' VSIndex and HSIndex are the numbers parsed off the end of an edited Specify question's
        ' name.
        Dim VSIndex As Integer
        Dim HSIndex As Integer

        Dim lastGlassOfWindow As Glass

        BFH = Nothing
        LBVBC = Nothing
        BarThicknessList = Nothing
        BarThickness = 0.0
        ThisBarThickness = 0.0
        LastBarThickness = 0.0
        BarThicknessIndex = 0

        ' The joinery settings for this glass drive every later branch: ladder type, division
        ' type, the reference used with Number Wide and Number High, and the prairie sizes.
        JoineryType = Me.GetJoineryTypeForPatternLadder(SourceGlass)
        DivStartPoint = JoineryType.DivisionStartPoint

        ' Saved before the override so each restore block can write the original start point and
        ' offsets back.
        OrigLightSpeed_HeadOffset = JoineryType.LightSpeed_HeadOffset
        OrigLightSpeed_LeftOffset = JoineryType.LightSpeed_LeftOffset
        OrigLightSpeed_SillOffset = JoineryType.LightSpeed_SillOffset
        OrigLightSpeed_RightOffset = JoineryType.LightSpeed_RightOffset

        CustomSpecifyDLOTypesUseTrueDLO = False
        ' The override has to happen before GetDOWidth and GetDOHeight run, because those calls
        ' receive JoineryType and the opening extents are then measured with Window as start point
        ' and zero offsets.
        If ShouldCustomSpecifyDLOTypesUseTrueDLO(SourceGlass, JoineryType) Then
            JoineryType.DivisionStartPoint = BasePatternLibrary.DivisionStartPointEnum.Window 'overload JoineryType DivisionStartPoint to Window ensures correct DLO Width/Height values are used
            JoineryType.LightSpeed_HeadOffset = 0
            JoineryType.LightSpeed_LeftOffset = 0
            JoineryType.LightSpeed_SillOffset = 0
            JoineryType.LightSpeed_RightOffset = 0

            CustomSpecifyDLOTypesUseTrueDLO = True
        End If

        ' BarThickness is the single thickness used for every lower-sash bar; BarThicknessForCL
        ' drops to zero under equal centre-line division, so every half-bar term built from it
        ' vanishes.
        BarThickness = Me.Grilleapp.BarThickness

        If JoineryType.IsDivisionTypeEqualCenterLines Then
            BarThicknessForCL = 0
        Else
            BarThicknessForCL = Me.Grilleapp.BarThickness
        End If

        ' Fills LadderWidth and LadderWidthBWRatio, then LadderHeight and LadderHeightBWRatio, for
        ' this glass using the possibly overridden JoineryType.
        Call GetDOWidth(SourceGlass, Me.window, LadderWidth, LadderWidthBWRatio, JoineryType)
        Call GetDOHeight(SourceGlass, Me.window, LadderHeight, LadderHeightBWRatio, JoineryType)

        ' Gives each flag array a bound before the counts are known; all three are sized again
        ' once NumberVBars, LowerNumberVBars and NumberHBars are read.
        If BFV Is Nothing Or BFH Is Nothing Or LBVBC Is Nothing Then
            ReDim BFV(0)
            ReDim BFH(0)
            ReDim LBVBC(0)
        End If

        ' The True call supplies NumberVBars, NumberHBars and LowerNumberVBars, which size the
        ' flag arrays and the spacing loops; the False call supplies the per-pattern counts handed
        ' to the thickness lookups, and receives LowerNumberVBars as set by the first call.
        Call GetDivisionWideHigh(SourceGlass, NumberVBars, NumberHBars, True, LowerNumberVBars)
        Call GetDivisionWideHigh(SourceGlass, NumberWideForThisPattern, NumberHighForThisPattern, False, LowerNumberVBars)

        ' One thickness per bar for the per-pattern counts; later loops guard their fallback reads
        ' with LI <= UBound so a short array is not overrun.
        VBL = getBarthickness(SourceGlass, "Vertical", NumberWideForThisPattern, False)
        HBL = getBarthickness(SourceGlass, "Horizontal", NumberHighForThisPattern, False)

        ' Clone gives separate arrays, so zeroing the copies leaves VBL and HBL holding real
        ' thicknesses for the steps that need them.
        HLV = VBL.Clone
        VLV = HBL.Clone
        If JoineryType.IsDivisionTypeEqualCenterLines Then
            For LI = 0 To UBound(HLV)
                HLV(LI) = 0
            Next
            For LI = 0 To UBound(VLV)
                VLV(LI) = 0
            Next
        End If

        ' TotalBarHighForCL and TotalBarWideForCL are what the baseline and unit branches use; the
        ' daylight branch replaces them with sums taken from the thickness list when that list has
        ' entries.
        TotalBarHigh = TotalBarWidths(VBL, False, JoineryType)
        TotalBarWide = TotalBarWidths(HBL, False, JoineryType)
        TotalBarHighForCL = TotalBarWidths(HLV, False, JoineryType)
        TotalBarWideForCL = TotalBarWidths(VLV, False, JoineryType)

        'Last Glass of window
        lastGlassOfWindow = Me.window.glass.Item(Me.window.glass.Count - 1)
        ' Measures the last glass of the window with the same JoineryType; only the width result
        ' and its ratio feed the vertical CL offset.
        Call GetDOWidth(lastGlassOfWindow, Me.window, OSDW, LadderWidthDORatio, JoineryType)
        Call GetDOHeight(lastGlassOfWindow, Me.window, OSDH, LadderHeightDORatio, JoineryType)

        ' Example: Prairie_Craftsman_Size 6, bar 1 without centre lines, window Height 40,
        ' LadderHeight 4, StartY 0, LadderHeightBWRatio 34. The margin beyond the opening is 40 -
        ' (4 - 0 + 34) = 2, so the offset is 6 - 0.5 - 2 = 3.5.
        LowerSashSpacingOffsetForCL = JoineryType.Prairie_Craftsman_Size - BarThicknessForCL / 2 - (Me.window.Height - (LadderHeight - Me.window.StartY + LadderHeightBWRatio))
        ' Same form across the width, but measured against the last glass's opening, so the margin
        ' is the window width beyond the end of that glass's opening.
        VisualSpacingOffsetForCL = JoineryType.Prairie_Craftsman_Size - BarThicknessForCL / 2 - (Me.window.Width - (OSDW - Me.window.StartX + LadderWidthDORatio))
        ' Fallbacks when the margin exceeds the size: first measure against LadderWidth alone; if
        ' that is still negative, reuse the lower sash offset, which can itself be negative.
        If VisualSpacingOffsetForCL < 0 Then
            VisualSpacingOffsetForCL = JoineryType.Prairie_Craftsman_Size - BarThicknessForCL / 2 - LadderWidth
            If VisualSpacingOffsetForCL < 0 Then
                VisualSpacingOffsetForCL = LowerSashSpacingOffsetForCL
            End If
        End If

        ' Upper and lower sash prairie ladders starting at the bar end move the location back
        ' another half CL bar; under equal centre lines that half is zero and both branches give
        ' the same value.
        If (JoineryType.LadderType = LadderType.UpperSashPrairie OrElse JoineryType.LadderType = LadderType.LowerSashPrairie) And JoineryType.DivisionStartPoint = BasePatternLibrary.DivisionStartPointEnum.BarEnd Then
            VerticalBarWideLocation = VisualSpacingOffsetForCL - BarThicknessForCL / 2
        Else
            VerticalBarWideLocation = VisualSpacingOffsetForCL
        End If

        ' A change of specify type or direction can reverse the order in which horizontal spacings
        ' are numbered, so the held flags are then mirrored end for end and SetSpecifyValues is
        ' run.
        If ChangedQuestion IsNot Nothing _
        AndAlso (ChangedQuestion.BackendName = "Custom Specify Type" Or ChangedQuestion.BackendName = "Custom Specify Direction") AndAlso IsNothing(OrigQuestion) = False Then
            SpecifyDirectionChanged = False
            ' Only a switch between Daylight Opening and its top-to-bottom variant counts as a
            ' type change here; other type switches leave the flags as they are.
            If ChangedQuestion.CurrentStringValue = "Daylight Opening (Left to Right, Top to Bottom)" And OrigQuestion.CurrentStringValue = "Daylight Opening" Then
                SpecifyDirectionChanged = True
            ElseIf ChangedQuestion.CurrentStringValue = "Daylight Opening" And OrigQuestion.CurrentStringValue = "Daylight Opening (Left to Right, Top to Bottom)" Then
                SpecifyDirectionChanged = True
            ElseIf ChangedQuestion.BackendName = "Custom Specify Direction" Then
                ' A direction change counts only when one value contains Top to Bottom and the
                ' other Bottom to Top; a change of the left/right part alone does not.
                If (InStr(ChangedQuestion.CurrentStringValue, "Top to Bottom") > 0 And InStr(OrigQuestion.CurrentStringValue, "Bottom to Top") > 0) _
                  Or (InStr(OrigQuestion.CurrentStringValue, "Top to Bottom") > 0 And InStr(ChangedQuestion.CurrentStringValue, "Bottom to Top") > 0) Then
                    SpecifyDirectionChanged = True
                End If
            End If
            If SpecifyDirectionChanged Then
                If SourceGlass.Questions.Item("Custom Specify Type").CurrentStringValue = "CL Coordinates from OS Glass (Baseline)" _
                Or SourceGlass.Questions.Item("Custom Specify Type").CurrentStringValue = "CL Coordinates from OS Unit" Then
                    ' The two coordinate types get one entry fewer, matching their loops that
                    ' write Horizontal Specify 1 to UBound - 1. Index 0 is unused in both sizes.
                    ReDim HBC(NumberHBars - 1)
                Else
                    ReDim HBC(NumberHBars)
                End If
                ' A missing Changed question leaves its entry at the default False, which is then
                ' written to the mirrored question.
                For LI = 1 To UBound(HBC)
                    If Not SourceGlass.Questions.Item("Horizontal Changed " & CStr(LI)) Is Nothing Then
                        If SourceGlass.Questions.Item("Horizontal Changed " & CStr(LI)).CurrentStringValue = "True" Then
                            HBC(LI) = True
                        Else
                            HBC(LI) = False
                        End If
                    End If
                Next
                For LI = 1 To UBound(HBC)
                    If Not SourceGlass.Questions.Item("Horizontal Changed " & CStr(LI)) Is Nothing Then
                        ' Question LI receives the flag from the opposite end: with UBound 3 and
                        ' flags True, False, False, questions 1 to 3 become False, False, True.
                        SourceGlass.Questions.Item("Horizontal Changed " & CStr(LI)).SetCurrentStringValueAndAnsweredBy(HBC(UBound(HBC) - (LI - 1)).ToString, AnsweredBy.ValidateSpecifyPattern)
                    End If
                Next
                ' SetSpecifyValues runs only after the mirrored flags are written, so it sees them
                ' in the new order.
                SetSpecifyValues(SourceGlass)
            End If

        End If

        ' Three near-identical blocks follow, one each for upper verticals, lower verticals and
        ' horizontals; each decides whether to clear its Changed questions and then reads them
        ' into its flag array.
        ValidateSecondWideHigh = True

        ValidateFirstWideHigh = False
        ' With a Specify division type, a new Number Wide or switching the horizontal bars to or
        ' from None clears every upper vertical flag, so all upper spacings are shared again.
        If InStr(SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue, "Specify") > 0 Then
            If Not (ChangedQuestion Is Nothing) Then
                If ChangedQuestion.BackendName = "Number Wide" Then
                    ValidateFirstWideHigh = True
                ElseIf ChangedQuestion.BackendName = "Horizontal Bars" Then
                    If ChangedQuestion.CurrentStringValue = "None" Or OrigQuestion.CurrentStringValue = "None" Then
                        ValidateFirstWideHigh = True
                    End If
                End If
            End If

        Else
            ' Without a Specify division type, flags are cleared unless AlwaysUseCustomSpecify is
            ' set, and the hidden-question pass is switched off for all three groups.
            If JoineryType.AlwaysUseCustomSpecify Then
            Else
                ValidateFirstWideHigh = True
            End If
            ValidateSecondWideHigh = False
        End If

        ' Sized to NumberVBars with every entry False; an entry becomes True only from a True
        ' Changed question, from the edited question, or from a preset below.
        ReDim BFV(NumberVBars)

        If ValidateFirstWideHigh Then

            LI = 1
            ' Walks indexes from 1 until the first name with no question, so it clears every
            ' consecutive Changed question, even beyond NumberVBars.
            Do While Not (SourceGlass.Questions("Vertical Changed " & CStr(LI)) Is Nothing)

                SourceGlass.Questions("Vertical Changed " & CStr(LI)) _
                .SetCurrentStringValueAndAnsweredBy("False", AnsweredBy.ValidateSpecifyPattern)

                LI = LI + 1

            Loop

        Else

            If Not JoineryType.AlwaysUseCustomSpecify AndAlso Not ValidateSecondWideHigh Then
            ElseIf Not ValidateSecondWideHigh Then
                'Don't over-ride visible setting for BFV to false if we are only
                'validating the values for change.  This can happen only if
                'the Always use specify routine is used for validation
                GoTo WriteBarWidth
            End If

            ' A spacing whose Specify question is hidden cannot stay held, so its Changed question
            ' is set to False before the flags are read.
            LI = 1
            Do While Not (SourceGlass.Questions("Vertical Changed " & CStr(LI)) Is Nothing)

                If Not SourceGlass.Questions("Vertical Specify " & CStr(LI)) Is Nothing _
                AndAlso SourceGlass.Questions("Vertical Specify " & CStr(LI)).Visible = False Then
                    SourceGlass.Questions("Vertical Changed " & CStr(LI)) _
                    .SetCurrentStringValueAndAnsweredBy("False", AnsweredBy.ValidateSpecifyPattern)
                End If

                LI = LI + 1

            Loop

        End If
WriteBarWidth:
        ' Copies the Changed questions into BFV; entries without a question stay False.
        For LI = 1 To UBound(BFV)
            If Not SourceGlass.Questions("Vertical Changed " & CStr(LI)) Is Nothing Then
                If SourceGlass.Questions("Vertical Changed " & CStr(LI)).CurrentStringValue = "True" Then
                    BFV(LI) = True
                Else
                    BFV(LI) = False
                End If

            End If
        Next

        ' Lower-sash version: a new Lower Number Wide or a switch of the horizontal bars to or
        ' from None clears the lower flags.
        ValidateFirstWideHigh = False
        If InStr(SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue, "Specify") > 0 Then
            If Not (ChangedQuestion Is Nothing) Then
                If ChangedQuestion.BackendName = "Lower Number Wide" Then
                    ValidateFirstWideHigh = True
                ElseIf ChangedQuestion.BackendName = "Horizontal Bars" Then
                    If ChangedQuestion.CurrentStringValue = "None" Or OrigQuestion.CurrentStringValue = "None" Then
                        ValidateFirstWideHigh = True
                    End If
                End If
            End If

        Else
            If JoineryType.AlwaysUseCustomSpecify Then
            Else
                ValidateFirstWideHigh = True
            End If
            ValidateSecondWideHigh = False
        End If

        ' Sized to LowerNumberVBars; when that is 0 the read loop below does nothing and the lower
        ' pass works on an empty group.
        ReDim LBVBC(LowerNumberVBars)

        If ValidateFirstWideHigh Then

            LI = 1
            Do While Not (SourceGlass.Questions("Lower Vertical Changed " & CStr(LI)) Is Nothing)

                SourceGlass.Questions("Lower Vertical Changed " & CStr(LI)) _
                .SetCurrentStringValueAndAnsweredBy("False", AnsweredBy.ValidateSpecifyPattern)

                LI = LI + 1

            Loop

        Else

            If Not JoineryType.AlwaysUseCustomSpecify AndAlso Not ValidateSecondWideHigh Then
            ElseIf Not ValidateSecondWideHigh Then
                'Don't over-ride visible setting for BFV to false if we are only
                'validating the values for change.  This can happen only if
                'the Always use specify routine is used for validation
                GoTo WriteLowerBarWidth
            End If

            ' Hidden lower Specify questions lose their held state, as in the upper block.
            LI = 1
            Do While Not (SourceGlass.Questions("Lower Vertical Changed " & CStr(LI)) Is Nothing)

                If Not SourceGlass.Questions("Lower Vertical Specify " & CStr(LI)) Is Nothing _
                AndAlso SourceGlass.Questions("Lower Vertical Specify " & CStr(LI)).Visible = False Then
                    SourceGlass.Questions("Lower Vertical Changed " & CStr(LI)) _
                    .SetCurrentStringValueAndAnsweredBy("False", AnsweredBy.ValidateSpecifyPattern)
                End If

                LI = LI + 1

            Loop

        End If
WriteLowerBarWidth:
        For LI = 1 To UBound(LBVBC)
            If Not SourceGlass.Questions("Lower Vertical Changed " & CStr(LI)) Is Nothing Then
                If SourceGlass.Questions("Lower Vertical Changed " & CStr(LI)).CurrentStringValue = "True" Then
                    LBVBC(LI) = True
                Else
                    LBVBC(LI) = False
                End If

            End If
        Next

        ' Horizontal version: a new Number High or switching the vertical bars to or from None
        ' clears the horizontal flags.
        ValidateFirstWideHigh = False
        If InStr(SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue, "Specify") > 0 Then
            If Not (ChangedQuestion Is Nothing) Then
                If ChangedQuestion.BackendName = "Number High" Then
                    ValidateFirstWideHigh = True
                ElseIf ChangedQuestion.BackendName = "Vertical Bars" Then
                    If ChangedQuestion.CurrentStringValue = "None" Or OrigQuestion.CurrentStringValue = "None" Then
                        ValidateFirstWideHigh = True
                    End If
                End If
            End If

        Else
            If JoineryType.AlwaysUseCustomSpecify Then
            Else
                ValidateFirstWideHigh = True
            End If
            ValidateSecondWideHigh = False
        End If

        ' Sized to NumberHBars and filled from the Horizontal Changed questions at WriteBarHigh.
        ReDim BFH(NumberHBars)

        If ValidateFirstWideHigh Then

            LI = 1
            Do While Not (SourceGlass.Questions("Horizontal Changed " & CStr(LI)) Is Nothing)

                SourceGlass.Questions("Horizontal Changed " & CStr(LI)) _
                .SetCurrentStringValueAndAnsweredBy("False", AnsweredBy.ValidateSpecifyPattern)

                LI = LI + 1

            Loop

        Else

            If Not JoineryType.AlwaysUseCustomSpecify AndAlso Not ValidateSecondWideHigh Then
            ElseIf Not ValidateSecondWideHigh Then
                'Don't over-ride visible setting for BFV to false if we are only
                'validating the values for change.  This can happen only if
                'the Always use specify routine is used for validation
                GoTo WriteBarHigh
            End If

            LI = 1
            Do While Not (SourceGlass.Questions("Horizontal Changed " & CStr(LI)) Is Nothing)

                If Not SourceGlass.Questions("Horizontal Specify " & CStr(LI)) Is Nothing _
                AndAlso SourceGlass.Questions("Horizontal Specify " & CStr(LI)).Visible = False Then
                    SourceGlass.Questions("Horizontal Changed " & CStr(LI)) _
                    .SetCurrentStringValueAndAnsweredBy("False", AnsweredBy.ValidateSpecifyPattern)
                End If

                LI = LI + 1

            Loop

        End If

WriteBarHigh:
        For LI = 1 To UBound(BFH)
            If Not SourceGlass.Questions("Horizontal Changed " & CStr(LI)) Is Nothing Then
                If SourceGlass.Questions("Horizontal Changed " & CStr(LI)).CurrentStringValue = "True" Then
                    BFH(LI) = True
                Else
                    BFH(LI) = False
                End If

            End If
        Next

        ' The spacing the user just edited counts as held for this run, even when its Changed
        ' question still reads False.
        If Not (ChangedQuestion Is Nothing) Then
            ' Lower Vertical is tested first because a lower-sash name also contains Vertical and
            ' would otherwise mark an upper flag. Only exact Specify names match; an edited name
            ' such as Vertical Changed 2 contains Vertical but marks nothing.
            If InStr(ChangedQuestion.BackendName, "Lower Vertical") > 0 Then
                LI = 1
                Do While Not SourceGlass.Questions.Item("Lower Vertical Specify " & CStr(LI)) Is Nothing
                    If "Lower Vertical Specify " & CStr(LI) = ChangedQuestion.BackendName Then
                        LBVBC(LI) = True
                        Exit Do
                    End If
                    LI = LI + 1
                Loop

            ElseIf InStr(ChangedQuestion.BackendName, "Vertical") > 0 Then
                LI = 1
                Do While Not SourceGlass.Questions.Item("Vertical Specify " & CStr(LI)) Is Nothing
                    If "Vertical Specify " & CStr(LI) = ChangedQuestion.BackendName Then
                        BFV(LI) = True
                        Exit Do
                    End If
                    LI = LI + 1
                Loop

            End If

            ' Checked independently; a name with Horizontal contains neither vertical test string,
            ' so only this loop can match it.
            If InStr(ChangedQuestion.BackendName, "Horizontal") > 0 Then
                LI = 1
                Do While Not SourceGlass.Questions.Item("Horizontal Specify " & CStr(LI)) Is Nothing
                    If "Horizontal Specify " & CStr(LI) = ChangedQuestion.BackendName Then
                        BFH(LI) = True
                        Exit Do
                    End If
                    LI = LI + 1
                Loop

            End If
        End If

        ' Presets run only when AlwaysUseCustomSpecify is off and, except for the last horizontal
        ' case, when the division type is not Custom Specify; they write spacings and mark them
        ' held.
        If JoineryType.AlwaysUseCustomSpecify = False Then
            ' Empress forces the Daylight Opening type with a bottom-to-top direction, then fills
            ' verticals from First and Second Bar Spacing around one unheld gap at Ladder Count
            ' Left + 1.
            If JoineryType.LadderType = LadderType.Empress And Not (SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue = "Custom Specify") Then
                SourceGlass.Questions.Item("Custom Specify Type").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.Item("Custom Specify Type").Answers.Item("Daylight Opening"), AnsweredBy.ValidateSpecifyPattern)
                SourceGlass.Questions.Item("Custom Specify Direction").SetCurrentAnswerByAnswerNameAndAnsweredBy("Left to Right, Bottom to Top", AnsweredBy.ValidateSpecifyPattern)

                ' Example with NumberVBars 5, Ladder Count Left 2 and a Vertical Bars value
                ' containing both Left and Right: spacing 1 gets First Bar Spacing, 2 Second, 3 is
                ' left unheld, 4 Second, 5 First.
                For LI = 1 To NumberVBars
                    If InStr(SourceGlass.Questions.Item("Vertical Bars").CurrentStringValue, "Left") > 0 And LI = 1 Then
                        SourceGlass.Questions.Item("Vertical Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions.Item("First Bar Spacing").CurrentFloatValue, AnsweredBy.ValidateSpecifyPattern)
                        BFV(LI) = True
                    ElseIf InStr(SourceGlass.Questions.Item("Vertical Bars").CurrentStringValue, "Left") > 0 And LI <= SourceGlass.Questions.Item("Ladder Count Left").CurrentFloatValue Then
                        SourceGlass.Questions.Item("Vertical Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions.Item("Second Bar Spacing").CurrentFloatValue, AnsweredBy.ValidateSpecifyPattern)
                        BFV(LI) = True
                    ElseIf LI = SourceGlass.Questions.Item("Ladder Count Left").CurrentFloatValue + 1 Then
                        If Not SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue = "Custom Specify" Then
                            BFV(LI) = False
                        End If
                    ElseIf InStr(SourceGlass.Questions.Item("Vertical Bars").CurrentStringValue, "Right") > 0 And LI = NumberVBars Then
                        SourceGlass.Questions.Item("Vertical Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions.Item("First Bar Spacing").CurrentFloatValue, AnsweredBy.ValidateSpecifyPattern)
                        BFV(LI) = True
                    ElseIf InStr(SourceGlass.Questions.Item("Vertical Bars").CurrentStringValue, "Right") > 0 And LI > SourceGlass.Questions.Item("Ladder Count Left").CurrentFloatValue + 1 And LI <= NumberVBars Then
                        SourceGlass.Questions.Item("Vertical Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions.Item("Second Bar Spacing").CurrentFloatValue, AnsweredBy.ValidateSpecifyPattern)
                        BFV(LI) = True

                    ElseIf Not SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue = "Custom Specify" Then
                        ' Any other spacing is released so the equal share sets it.
                        BFV(LI) = False

                    End If

                Next
            ElseIf JoineryType.LadderType = LadderType.Frank And Not (SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue = "Custom Specify") Then
                ' Frank holds only the end spacings at Prairie_Craftsman_Size and writes TRUE to
                ' their Changed questions; middle spacings keep whatever flag was read earlier.
                For LI = 1 To NumberVBars
                    If InStr(SourceGlass.Questions.Item("Vertical Bars").CurrentStringValue, "Left") > 0 And LI = 1 Then
                        SourceGlass.Questions.Item("Vertical Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(JoineryType.Prairie_Craftsman_Size, AnsweredBy.ValidateSpecifyPattern)
                        ' On the normal path the final flag write replaces this uppercase TRUE
                        ' with BFV(LI).ToString.
                        SourceGlass.Questions.Item("Vertical Changed " & CStr(LI)).SetCurrentStringValueAndAnsweredBy("TRUE", AnsweredBy.ValidateSpecifyPattern)
                        BFV(LI) = True
                    ElseIf InStr(SourceGlass.Questions.Item("Vertical Bars").CurrentStringValue, "Right") > 0 And LI = NumberVBars Then
                        SourceGlass.Questions.Item("Vertical Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(JoineryType.Prairie_Craftsman_Size, AnsweredBy.ValidateSpecifyPattern)
                        SourceGlass.Questions.Item("Vertical Changed " & CStr(LI)).SetCurrentStringValueAndAnsweredBy("TRUE", AnsweredBy.ValidateSpecifyPattern)
                        BFV(LI) = True
                    ElseIf Not SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue = "Custom Specify" Then
                    End If

                Next
            ElseIf JoineryType.IsDivisionTypePrairie And (Not (JoineryType.LadderType = LadderType.TopOnly) And Not (JoineryType.LadderType = LadderType.NewEngland)) And Not (SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue = "Custom Specify") Then
                ' Other prairie types, apart from TopOnly and NewEngland, hold the end spacings at
                ' Prairie_Craftsman_Size and release the middle ones.
                For LI = 1 To NumberVBars
                    If InStr(SourceGlass.Questions.Item("Vertical Bars").CurrentStringValue, "Left") > 0 And LI = 1 Then
                        SourceGlass.Questions.Item("Vertical Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(JoineryType.Prairie_Craftsman_Size, AnsweredBy.ValidateSpecifyPattern)
                        ' Upper and lower sash prairie ladders overwrite that size with the CL
                        ' offset computed above.
                        Select Case JoineryType.LadderType
                            Case LadderType.UpperSashPrairie, LadderType.LowerSashPrairie
                                SourceGlass.Questions.Item("Vertical Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(VisualSpacingOffsetForCL, AnsweredBy.ValidateSpecifyPattern)
                        End Select
                        BFV(LI) = True
                    ElseIf InStr(SourceGlass.Questions.Item("Vertical Bars").CurrentStringValue, "Right") > 0 And LI = NumberVBars Then
                        SourceGlass.Questions.Item("Vertical Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(JoineryType.Prairie_Craftsman_Size, AnsweredBy.ValidateSpecifyPattern)
                        Select Case JoineryType.LadderType
                            Case LadderType.UpperSashPrairie, LadderType.LowerSashPrairie
                                SourceGlass.Questions.Item("Vertical Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(VisualSpacingOffsetForCL, AnsweredBy.ValidateSpecifyPattern)
                        End Select
                        BFV(LI) = True
                    ElseIf Not SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue = "Custom Specify" Then
                        BFV(LI) = False
                    End If

                Next
            End If

        End If

        ' Horizontal presets in the same style; the ends depend on Horizontal Bars containing
        ' Bottom or Top, and the bottom spacing is number 1.
        If JoineryType.AlwaysUseCustomSpecify = False Then

            ' Empress example with NumberHBars 5, Ladder Count Sill 2 and both Bottom and Top:
            ' spacing 1 First, 2 Second, 3 unheld, 4 Second, 5 First Bar Spacing.
            If JoineryType.LadderType = LadderType.Empress And Not (SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue = "Custom Specify") Then
                SourceGlass.Questions.Item("Custom Specify Type").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.Item("Custom Specify Type").Answers.Item("Daylight Opening"), AnsweredBy.ValidateSpecifyPattern)
                SourceGlass.Questions.Item("Custom Specify Direction").SetCurrentAnswerByAnswerNameAndAnsweredBy("Left to Right, Bottom to Top", AnsweredBy.ValidateSpecifyPattern)

                For LI = 1 To NumberHBars

                    If InStr(SourceGlass.Questions.Item("Horizontal Bars").CurrentStringValue, "Bottom") > 0 And LI = 1 Then
                        SourceGlass.Questions.Item("Horizontal Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions.Item("First Bar Spacing").CurrentFloatValue, AnsweredBy.ValidateSpecifyPattern)
                        BFH(LI) = True
                    ElseIf InStr(SourceGlass.Questions.Item("Horizontal Bars").CurrentStringValue, "Bottom") > 0 And LI <= SourceGlass.Questions.Item("Ladder Count Sill").CurrentFloatValue Then
                        SourceGlass.Questions.Item("Horizontal Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions.Item("Second Bar Spacing").CurrentFloatValue, AnsweredBy.ValidateSpecifyPattern)
                        BFH(LI) = True
                    ElseIf LI = SourceGlass.Questions.Item("Ladder Count Sill").CurrentFloatValue + 1 Then
                        If Not SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue = "Custom Specify" Then
                            BFH(LI) = False
                        End If
                    ElseIf InStr(SourceGlass.Questions.Item("Horizontal Bars").CurrentStringValue, "Top") > 0 And LI = NumberHBars Then
                        SourceGlass.Questions.Item("Horizontal Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions.Item("First Bar Spacing").CurrentFloatValue, AnsweredBy.ValidateSpecifyPattern)
                        BFH(LI) = True
                    ElseIf InStr(SourceGlass.Questions.Item("Horizontal Bars").CurrentStringValue, "Top") > 0 And LI > SourceGlass.Questions.Item("Ladder Count Sill").CurrentFloatValue + 1 And LI <= NumberHBars Then
                        SourceGlass.Questions.Item("Horizontal Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions.Item("Second Bar Spacing").CurrentFloatValue, AnsweredBy.ValidateSpecifyPattern)
                        BFH(LI) = True
                    ElseIf Not SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue = "Custom Specify" Then
                        BFH(LI) = False
                    End If
                Next

            ElseIf JoineryType.IsDivisionTypePrairie And (JoineryType.LadderType = LadderType.TopOnly Or JoineryType.LadderType = LadderType.BottomOnly Or JoineryType.LadderType = LadderType.NewEngland) And Not (SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue = "Custom Specify") Then
                ' Top-only, bottom-only and New England prairie ladders hold only the first
                ' horizontal spacing, whose value depends on Prairie_Craftsman_StartEndPoint; all
                ' others are released.
                SourceGlass.Questions.Item("Custom Specify Type").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.Item("Custom Specify Type").Answers.Item("Daylight Opening"), AnsweredBy.ValidateSpecifyPattern)
                SourceGlass.Questions.Item("Custom Specify Direction").SetCurrentAnswerByAnswerNameAndAnsweredBy("Left to Right, Bottom to Top", AnsweredBy.ValidateSpecifyPattern)

                For LI = 1 To NumberHBars
                    If LI = 1 Then
                        ' A start/end point matched by no Case leaves the first spacing at its
                        ' current value, but it is still marked held.
                        Select Case JoineryType.Prairie_Craftsman_StartEndPoint
                            Case Prairie_Craftsman_StartEndPoints.DaylightOpening_DaylightOpening
                                ' Opening length less Grille Bar Spacing less the whole first bar,
                                ' e.g. 30 - 4 - 1 = 25; the TopOfBar case uses the same formula.
                                SourceGlass.Questions.Item("Horizontal Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(LadderHeightBWRatio - SourceGlass.Questions.Item("Grille Bar Spacing").CurrentFloatValue - HBL(LI - 1), AnsweredBy.ValidateSpecifyPattern)
                            Case Prairie_Craftsman_StartEndPoints.OutsideUnit_CenterOfBar
                                'ensure bar location will always be bottom of glass
                                HorizontalBarHighLocation = Me.window.StartY + Me.window.Height - SourceGlass.Questions.Item("Grille Bar Spacing").CurrentFloatValue - HBL(LI - 1) / 2
                                ' The bar centre is placed Grille Bar Spacing plus half a bar
                                ' inside the far window edge; if that point lies strictly inside
                                ' this glass's daylight opening the value is taken relative to
                                ' LadderHeight, otherwise relative to DOHeight.
                                If HorizontalBarHighLocation > SourceGlass.DOStartY And HorizontalBarHighLocation < (SourceGlass.DOStartY + SourceGlass.DOHeight) Then
                                    SourceGlass.Questions.Item("Horizontal Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(Me.window.StartY + Me.window.Height - SourceGlass.Questions.Item("Grille Bar Spacing").CurrentFloatValue - LadderHeight - HBL(LI - 1) / 2, AnsweredBy.ValidateSpecifyPattern)
                                Else
                                    SourceGlass.Questions.Item("Horizontal Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(SourceGlass.DOHeight - SourceGlass.Questions.Item("Grille Bar Spacing").CurrentFloatValue - HBL(LI - 1) / 2, AnsweredBy.ValidateSpecifyPattern)
                                End If
                            Case Prairie_Craftsman_StartEndPoints.DaylightOpening_CenterOfBar
                                ' As the daylight case but only half the first bar is taken off,
                                ' e.g. 30 - 4 - 0.5 = 25.5.
                                SourceGlass.Questions.Item("Horizontal Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(LadderHeightBWRatio - SourceGlass.Questions.Item("Grille Bar Spacing").CurrentFloatValue - HBL(LI - 1) / 2, AnsweredBy.ValidateSpecifyPattern)
                            Case Prairie_Craftsman_StartEndPoints.ActualGlass_CenterOfBar
                                ' Measured against the glass height, less the part of the glass
                                ' before the opening, LadderHeight - StartY.
                                SourceGlass.Questions.Item("Horizontal Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Height - SourceGlass.Questions.Item("Grille Bar Spacing").CurrentFloatValue - HBL(LI - 1) / 2 - (LadderHeight - SourceGlass.StartY), AnsweredBy.ValidateSpecifyPattern)
                            Case Prairie_Craftsman_StartEndPoints.DaylightOpening_TopOfBar
                                SourceGlass.Questions.Item("Horizontal Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(LadderHeightBWRatio - SourceGlass.Questions.Item("Grille Bar Spacing").CurrentFloatValue - HBL(LI - 1), AnsweredBy.ValidateSpecifyPattern)
                        End Select

                        BFH(LI) = True
                    Else
                        BFH(LI) = False
                    End If
                Next
            ElseIf JoineryType.LadderType = LadderType.Frank And Not (SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue = "Custom Specify") Then
                ' Frank horizontals: the bottom and top end spacings are held at
                ' Prairie_Craftsman_Size with Changed set to TRUE, and middle flags stay as read.
                SourceGlass.Questions.Item("Custom Specify Type").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.Item("Custom Specify Type").Answers.Item("Daylight Opening"), AnsweredBy.ValidateSpecifyPattern)
                SourceGlass.Questions.Item("Custom Specify Direction").SetCurrentAnswerByAnswerNameAndAnsweredBy("Left to Right, Bottom to Top", AnsweredBy.ValidateSpecifyPattern)

                For LI = 1 To NumberHBars

                    If InStr(SourceGlass.Questions.Item("Horizontal Bars").CurrentStringValue, "Bottom") > 0 And LI = 1 Then
                        SourceGlass.Questions.Item("Horizontal Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(JoineryType.Prairie_Craftsman_Size, AnsweredBy.ValidateSpecifyPattern)
                        SourceGlass.Questions.Item("Horizontal Changed " & CStr(LI)).SetCurrentStringValueAndAnsweredBy("TRUE", AnsweredBy.ValidateSpecifyPattern)
                        BFH(LI) = True
                    ElseIf InStr(SourceGlass.Questions.Item("Horizontal Bars").CurrentStringValue, "Top") > 0 And LI = NumberHBars Then
                        SourceGlass.Questions.Item("Horizontal Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(JoineryType.Prairie_Craftsman_Size, AnsweredBy.ValidateSpecifyPattern)
                        SourceGlass.Questions.Item("Horizontal Changed " & CStr(LI)).SetCurrentStringValueAndAnsweredBy("TRUE", AnsweredBy.ValidateSpecifyPattern)
                        BFH(LI) = True
                    ElseIf Not SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue = "Custom Specify" Then
                    End If

                Next
            ElseIf (JoineryType.IsDivisionTypePrairie And Not (SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue = "Custom Specify")) _
            Or JoineryType.LadderType = LadderType.UpperSashPrairie _
            Or JoineryType.LadderType = LadderType.BottomOnly _
            Or JoineryType.LadderType = LadderType.LowerSashPrairie Then
                ' Also reached by upper sash prairie, lower sash prairie and bottom-only ladders
                ' under Custom Specify, since those three are Or-ed outside the Custom Specify
                ' test.
                SourceGlass.Questions.Item("Custom Specify Type").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.Item("Custom Specify Type").Answers.Item("Daylight Opening"), AnsweredBy.ValidateSpecifyPattern)
                SourceGlass.Questions.Item("Custom Specify Direction").SetCurrentAnswerByAnswerNameAndAnsweredBy("Left to Right, Bottom to Top", AnsweredBy.ValidateSpecifyPattern)

                ' Sash prairie ladders: spacing 1 comes from the Checkrail Spacing answer, spacing
                ' 2 (with Bottom) is VerticalBarWideLocation, and the last (with Top) is the lower
                ' sash CL offset.
                If JoineryType.LadderType = LadderType.UpperSashPrairie OrElse JoineryType.LadderType = LadderType.LowerSashPrairie Then
                    'Handle these style ladder types
                    For LI = 1 To NumberHBars

                        GrilleBarSpacingQuestion = SourceGlass.Questions.Item("Grille Bar Spacing")
                        If Not IsNothing(GrilleBarSpacingQuestion) Then
                            GrilleBarSpacing = GrilleBarSpacingQuestion.CurrentFloatValue
                        End If

                        ' Branch order matters when NumberHBars is 2 with Bottom and Top: spacing
                        ' 2 takes VerticalBarWideLocation, never the lower sash offset.
                        If LI = 1 Then
                            ' Window height less checkrail spacing, half a CL bar and
                            ' LadderHeight, e.g. 40 - 18 - 0.5 - 4 = 17.5.
                            SourceGlass.Questions.Item("Horizontal Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(Me.window.Height - SourceGlass.Questions.Item("Checkrail Spacing").CurrentFloatValue - BarThicknessForCL / 2 - LadderHeight, AnsweredBy.ValidateSpecifyPattern)
                            BFH(LI) = True
                        ElseIf LI = 2 And InStr(SourceGlass.Questions.Item("Horizontal Bars").CurrentStringValue, "Bottom") > 0 Then
                            SourceGlass.Questions.Item("Horizontal Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(VerticalBarWideLocation, AnsweredBy.ValidateSpecifyPattern)
                            BFH(LI) = True

                        ElseIf LI = NumberHBars And InStr(SourceGlass.Questions.Item("Horizontal Bars").CurrentStringValue, "Top") > 0 Then
                            SourceGlass.Questions.Item("Horizontal Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(LowerSashSpacingOffsetForCL, AnsweredBy.ValidateSpecifyPattern)
                            BFH(LI) = True

                        ElseIf Not SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue = "Custom Specify" Then
                            BFH(LI) = False
                        End If
                    Next
                Else
                    'Handle these style ladder types
                    For LI = 1 To NumberHBars
                        ' Remaining prairie and bottom-only cases hold the bottom and top end
                        ' spacings at Prairie_Craftsman_Size and release the rest unless Custom
                        ' Specify is chosen.
                        If InStr(SourceGlass.Questions.Item("Horizontal Bars").CurrentStringValue, "Bottom") > 0 And LI = 1 Then
                            SourceGlass.Questions.Item("Horizontal Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(JoineryType.Prairie_Craftsman_Size, AnsweredBy.ValidateSpecifyPattern)
                            BFH(LI) = True
                        ElseIf InStr(SourceGlass.Questions.Item("Horizontal Bars").CurrentStringValue, "Top") > 0 And LI = NumberHBars Then
                            SourceGlass.Questions.Item("Horizontal Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(JoineryType.Prairie_Craftsman_Size, AnsweredBy.ValidateSpecifyPattern)
                            BFH(LI) = True
                        ElseIf Not SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue = "Custom Specify" Then
                            BFH(LI) = False
                        End If
                    Next

                End If
            End If
        End If

        ' Read after the presets, so a type they forced is seen by the Select below.
        SpecifyType = SourceGlass.Questions.Item("Custom Specify Type").CurrentStringValue
        ' Without a direction question the direction follows the type: bottom to top, or top to
        ' bottom for the top-to-bottom daylight variant.
        If Not SourceGlass.Questions.Item("Custom Specify Direction") Is Nothing Then
            SpecifyDirection = SourceGlass.Questions.Item("Custom Specify Direction").CurrentStringValue
        Else
            SpecifyDirection = "Left to Right, Bottom to Top"
            If SpecifyType = "Daylight Opening (Left to Right, Top to Bottom)" Then
                SpecifyDirection = "Left to Right, Top to Bottom"
            End If
        End If

        Select Case SpecifyType
            ' Daylight and continuous types: answers become clear gaps, held gaps are summed, the
            ' remainder is shared equally among the rest, and results are converted back and
            ' written. Verticals run once per sash, then horizontals once.
            Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"

                ' Pass 0 uses BFV and names without prefix; pass 1 uses LBVBC and names starting
                ' with Lower.
                For CC = 0 To 1
                    If CC = 0 Then
                        NumberOfBars = NumberVBars
                    Else
                        NumberOfBars = LowerNumberVBars
                    End If

                    ' One entry per spacing from index 1; the thickness lookups get Length - 2 as
                    ' their count, e.g. NumberOfBars 4 gives entries 1 to 4 and a count of 3.
                    ReDim SpecifyLocations(NumberOfBars)

                    If CC = 0 Then
                        'Upper Sash Bars
                        HorizontalDirection = ""
                        BarChanged = BFV
                        ' The reading walk's list is built from HLV, the copy zeroed under centre
                        ' lines; the lower sash gets no list.
                        BarThicknessList = GetActualBarThicknessAndLocation(SourceGlass, JoineryType, "Vertical", NumberWideForThisPattern, SpecifyLocations.Length - 2, HLV, Nothing, True)
                    Else
                        'Lower Sash Bars
                        HorizontalDirection = "Lower "
                        BarChanged = LBVBC
                        BarThicknessList = Nothing
                    End If
                    'Calculate Bar Locations
                    BarThicknessIndex = 0
                    ThisBarThickness = 0
                    LastBarThickness = 0

                    ' Walks spacings in order; before converting spacing LI it finds the bar that
                    ' ends it and the bar that starts it.
                    For LI = 1 To UBound(SpecifyLocations)
                        'Look up bar thickness from barthickness list if available
                        If CC = 0 Then
                            If Not BarThicknessList Is Nothing Then
                                ' Skips zero-thickness entries, takes the next positive one, and
                                ' moves BarThicknessIndex past it so the next spacing resumes
                                ' there; the previous entry becomes LastBarThickness only if it is
                                ' positive.
                                For ListIndex As Integer = BarThicknessIndex To BarThicknessList.Count - 1
                                    If BarThicknessList(ListIndex).BarThickness > 0 Then
                                        ThisBarThickness = BarThicknessList(ListIndex).BarThickness
                                        If ListIndex > 0 AndAlso BarThicknessList(ListIndex - 1).BarThickness > 0 Then
                                            LastBarThickness = BarThicknessList(ListIndex - 1).BarThickness
                                        End If
                                        'next time we start off with the next barthickness
                                        'since we have found the bar thickness here already,
                                        'we should not look for bar thickness twice
                                        BarThicknessIndex = ListIndex + 1
                                        Exit For
                                    End If
                                Next
                            ElseIf LI <= UBound(HLV) Then
                                ' Fallback without a list: HLV(LI - 1) ends this spacing;
                                ' LastBarThickness is read from HLV only from spacing 3 on and
                                ' otherwise carries over from the previous iteration.
                                ThisBarThickness = HLV(LI - 1)
                                If LI - 2 > 0 Then
                                    LastBarThickness = HLV(LI - 2)
                                End If
                            End If
                        End If

                        ' The first spacing runs from the opening start to the first bar:
                        ' coordinate types shift the written centre coordinate by the glass or
                        ' window start less LadderWidth, then remove half the bar.
                        If LI = 1 Then
                            If InStr(SpecifyType, "Daylight") > 0 Then
                                ' Daylight values are already gaps and are copied unchanged at
                                ' every position.
                                SpecifyLocations(LI) = SourceGlass.Questions.Item(HorizontalDirection & "Vertical Specify " & CStr(LI)).CurrentFloatValue
                            ElseIf InStr(SpecifyType, "Glass") > 0 Then
                                ' Example: value 10, glass StartX 2, LadderWidth 3, bar 1 gives 10
                                ' + 2 - 3 - 0.5 = 8.5 from opening start to bar edge.
                                SpecifyLocations(LI) = SourceGlass.Questions.Item(HorizontalDirection & "Vertical Specify " & CStr(LI)).CurrentFloatValue + SourceGlass.StartX - LadderWidth - ThisBarThickness / 2
                            Else
                                SpecifyLocations(LI) = SourceGlass.Questions.Item(HorizontalDirection & "Vertical Specify " & CStr(LI)).CurrentFloatValue + Me.window.StartX - LadderWidth - ThisBarThickness / 2
                            End If

                        ElseIf LI = UBound(SpecifyLocations) Then
                            If InStr(SpecifyType, "Daylight") > 0 Then
                                SpecifyLocations(LI) = SourceGlass.Questions.Item(HorizontalDirection & "Vertical Specify " & CStr(LI)).CurrentFloatValue
                            ElseIf InStr(SpecifyType, "Glass") > 0 Then
                                ' The last spacing runs from the last bar to the opening end: the
                                ' opening end (LadderWidth + LadderWidthBWRatio) less the glass
                                ' end is added and half the previous bar removed.
                                SpecifyLocations(LI) = SourceGlass.Questions.Item(HorizontalDirection & "Vertical Specify " & CStr(LI)).CurrentFloatValue + (LadderWidth + LadderWidthBWRatio) - SourceGlass.StartX - SourceGlass.Width - LastBarThickness / 2
                            Else
                                SpecifyLocations(LI) = SourceGlass.Questions.Item(HorizontalDirection & "Vertical Specify " & CStr(LI)).CurrentFloatValue + (LadderWidth + LadderWidthBWRatio) - Me.window.StartX - Me.window.Width - LastBarThickness / 2
                            End If
                        Else
                            If InStr(SpecifyType, "Daylight") > 0 Then
                                SpecifyLocations(LI) = SourceGlass.Questions.Item(HorizontalDirection & "Vertical Specify " & CStr(LI)).CurrentFloatValue
                            ElseIf InStr(SpecifyType, "Glass") > 0 Then
                                ' Middle spacings are read as centre-to-centre distances, so half
                                ' of each neighbouring bar is taken off; 12 between two bars of 1
                                ' gives 11.
                                SpecifyLocations(LI) = SourceGlass.Questions.Item(HorizontalDirection & "Vertical Specify " & CStr(LI)).CurrentFloatValue - LastBarThickness / 2 - ThisBarThickness / 2
                            Else
                                SpecifyLocations(LI) = SourceGlass.Questions.Item(HorizontalDirection & "Vertical Specify " & CStr(LI)).CurrentFloatValue - LastBarThickness / 2 - ThisBarThickness / 2
                            End If

                        End If
                        ' The bar ending this spacing starts the next one.
                        LastBarThickness = ThisBarThickness

                    Next

                    ' Copy taken after reading but before sharing; Clone makes a new array, so
                    ' later writes to SpecifyLocations do not reach it.
                    OrigSpecifyLocations = SpecifyLocations.Clone

                    'Verticals
                    If Not (ChangedQuestion Is Nothing) AndAlso ChangedQuestion.DisplayName.Contains("Vertical Specify") AndAlso ChangedQuestion.BackendName.StartsWith(HorizontalDirection & "Vertical Specify ") AndAlso Not OrigQuestion Is Nothing AndAlso OrigSpecifyLocations.Length > 1 Then
                        ' Only an edit of this pass's own names matches, since the prefix includes
                        ' Lower in pass 1; the index is the number after the prefix, e.g. Vertical
                        ' Specify 3 gives 3.
                        VSIndex = Integer.Parse(ChangedQuestion.BackendName.Remove(0, (HorizontalDirection & "Vertical Specify ").Length))
                        ' Puts the question's value from before the edit into the copy, so a
                        ' refused result brings that earlier value back.
                        OrigSpecifyLocations(VSIndex) = OrigQuestion.CurrentFloatValue
                    End If

                    SpecifyModeEndPointY = 0
                    IWCount = 0

                    If CC = 0 Then
                        ' The summing walk for the upper sash uses VBL, the real thicknesses, not
                        ' the zeroed copy.
                        BarThicknessList = GetActualBarThicknessAndLocation(SourceGlass, JoineryType, "Vertical", NumberWideForThisPattern, SpecifyLocations.Length - 2, VBL, Nothing, True)
                    End If

                    BarThicknessIndex = 0
                    ThisBarThickness = 0
                    LastBarThickness = 0

                    'Calculation the True Width
                    For LI = 1 To UBound(BarChanged)

                        If Not BarThicknessList Is Nothing Then

                            For ListIndex As Integer = BarThicknessIndex To BarThicknessList.Count - 1
                                If BarThicknessList(ListIndex).BarThickness > 0 Then
                                    ThisBarThickness = BarThicknessList(ListIndex).BarThickness
                                    If ListIndex > 0 AndAlso BarThicknessList(ListIndex - 1).BarThickness > 0 Then
                                        LastBarThickness = BarThicknessList(ListIndex - 1).BarThickness
                                    End If
                                    BarThicknessIndex = ListIndex + 1
                                    Exit For
                                End If
                            Next

                        ElseIf LI <= UBound(VBL) AndAlso CC = 0 Then
                            ThisBarThickness = VBL(LI - 1)
                            If LI - 2 > 0 Then
                                LastBarThickness = VBL(LI - 2)
                            End If
                        ElseIf CC = 1 Then
                            ' Every lower-sash bar uses the application's BarThickness for both
                            ' neighbours.
                            ThisBarThickness = BarThickness
                            LastBarThickness = BarThickness
                        End If
                        ' Adds each held spacing; under equal centre lines with a daylight type,
                        ' half-bar terms are also added so the sum spans from bar centre to bar
                        ' centre.
                        If BarChanged(LI) = True Then
                            SpecifyModeEndPointY = SpecifyModeEndPointY + SpecifyLocations(LI)

                            'Quick fix for ladder count
                            If JoineryType.IsDivisionTypeEqualCenterLines And InStr(SpecifyType, "Daylight") > 0 Then

                                ' Example: held spacing 1 of 8 beside a bar of 1 adds 8.5; a held
                                ' middle spacing of 10 between bars of 1 adds 11.
                                If LI = 1 Then
                                    SpecifyModeEndPointY = SpecifyModeEndPointY + ThisBarThickness / 2
                                ElseIf LI = UBound(BarChanged) Then
                                    SpecifyModeEndPointY = SpecifyModeEndPointY + LastBarThickness / 2
                                Else
                                    SpecifyModeEndPointY = SpecifyModeEndPointY + (ThisBarThickness / 2 + LastBarThickness / 2)
                                End If
                            End If

                            IWCount = IWCount + 1
                        End If
                        LastBarThickness = ThisBarThickness
                    Next
                    If CC = 0 Then
                        ' Upper bar total is the sum of thicknesses in the HLV-based list; when
                        ' the list is empty the TotalBarWidths value stays.
                        BarThicknessList = GetActualBarThicknessAndLocation(SourceGlass, JoineryType, "Vertical", NumberWideForThisPattern, SpecifyLocations.Length - 2, HLV, Nothing, True)
                        If Not BarThicknessList Is Nothing AndAlso BarThicknessList.Count > 0 Then
                            TotalBarHighForCL = 0
                            For Each VertBar As BarToThickness In BarThicknessList
                                TotalBarHighForCL = TotalBarHighForCL + VertBar.BarThickness
                            Next
                        End If
                    Else
                        ' Lower sash: BarThicknessForCL times the bar count, e.g. 5 entries and
                        ' 0.75 give 0.75 * 3 = 2.25; it is zero under equal centre lines.
                        TotalBarHighForCL = BarThicknessForCL * (SpecifyLocations.Length - 2)
                    End If

                    ' Length left for the unheld spacings; e.g. LadderWidthBWRatio 30, bars 2.25,
                    ' held 10 leaves 17.75.
                    SpecifyModeEndPointY = LadderWidthBWRatio - TotalBarHighForCL - SpecifyModeEndPointY
                    ' Resets when more than one spacing is held and all of them are, or when held
                    ' spacings leave no length in a positive opening; a single spacing that is
                    ' held passes the first test.
                    If (IWCount > 1 AndAlso IWCount = NumberOfBars) OrElse (SpecifyModeEndPointY <= 0 AndAlso LadderWidthBWRatio > 0) Then

                        ReDim BarChanged(NumberOfBars)

                        ' Sets Changed questions 1 to NumberOfBars + 1 of this sash to False; the
                        ' ReDim above leaves BarChanged all False.
                        For LI = 0 To UBound(BarChanged)
                            SourceGlass.Questions.Item(HorizontalDirection & "Vertical Changed " & CStr(LI + 1)).SetCurrentStringValueAndAnsweredBy("False", AnsweredBy.ValidateSpecifyPattern)
                        Next

                        ' Overrides are restored before recursing so the nested call starts from
                        ' the original values and can apply the override again itself.
                        If CustomSpecifyDLOTypesUseTrueDLO Then
                            JoineryType.DivisionStartPoint = DivStartPoint
                            JoineryType.LightSpeed_HeadOffset = OrigLightSpeed_HeadOffset
                            JoineryType.LightSpeed_LeftOffset = OrigLightSpeed_LeftOffset
                            JoineryType.LightSpeed_SillOffset = OrigLightSpeed_SillOffset
                            JoineryType.LightSpeed_RightOffset = OrigLightSpeed_RightOffset
                        End If

                        ' Recursion guard: on a first reset the flag is set and the call repeats
                        ' with the same edit; a reset inside that call repeats once with no edit,
                        ' and a reset in that third call makes no further call, so at most three
                        ' levels run.
                        If RecallValidateSpecifyOptions = True Then
                            If Not ChangedQuestion Is Nothing AndAlso Not OrigQuestion Is Nothing Then

                                Call ValidateSpecifyOptions(SourceGlass, Nothing, Nothing)

                            End If
                        Else
                            RecallValidateSpecifyOptions = True

                            Call ValidateSpecifyOptions(SourceGlass, ChangedQuestion, OrigQuestion)
                        End If
                        ' Cleared once the nested call returns; Exit Sub then skips the remaining
                        ' passes and this call's final flag writes.
                        RecallValidateSpecifyOptions = False
                        Exit Sub

                    End If

                    ' Now the count of unheld spacings; when it is zero nothing is shared or
                    ' written for this sash.
                    IWCount = NumberOfBars - IWCount

                    If IWCount > 0 Then

                        ' Equal share per unheld spacing, e.g. 17.75 over 3 gives about 5.917.
                        EqualSpacing = SpecifyModeEndPointY / IWCount
                        BarThicknessIndex = 0
                        ThisBarThickness = 0
                        LastBarThickness = 0

                        If CC = 0 Then
                            BarThicknessList = GetActualBarThicknessAndLocation(SourceGlass, JoineryType, "Vertical", NumberWideForThisPattern, SpecifyLocations.Length - 2, VBL, Nothing, True)
                        End If

                        ' Gives unheld spacings the share, then turns every entry, held or not,
                        ' back into the question's form by reversing the reading step.
                        For LI = 1 To UBound(BarChanged)
                            If BarChanged(LI) = False And UBound(SpecifyLocations) >= LI Then

                                SpecifyLocations(LI) = EqualSpacing

                            End If
                            If CC = 0 Then

                                If Not BarThicknessList Is Nothing Then
                                    For ListIndex As Integer = BarThicknessIndex To BarThicknessList.Count - 1
                                        If BarThicknessList(ListIndex).BarThickness > 0 Then
                                            ThisBarThickness = BarThicknessList(ListIndex).BarThickness

                                            If ListIndex > 0 AndAlso BarThicknessList(ListIndex - 1).BarThickness > 0 Then
                                                LastBarThickness = BarThicknessList(ListIndex - 1).BarThickness
                                            End If
                                            BarThicknessIndex = ListIndex + 1
                                            Exit For
                                        End If

                                    Next
                                ElseIf LI <= UBound(HLV) AndAlso CC = 0 Then
                                    ThisBarThickness = HLV(LI - 1)
                                    If LI - 2 > 0 Then
                                        LastBarThickness = HLV(LI - 2)
                                    End If
                                End If
                            ElseIf CC = 1 Then
                                ThisBarThickness = BarThickness
                                LastBarThickness = BarThickness
                            End If

                            'Update Specify Values
                            If InStr(SpecifyType, "Daylight") > 0 Then
                                ' Daylight with equal centre lines: the share is centre to centre,
                                ' so half bars come off unheld spacings only; held entries keep
                                ' the values read from their questions.
                                If JoineryType.IsDivisionTypeEqualCenterLines And Not BarChanged(LI) Then
                                    If LI = 1 Then
                                        SpecifyLocations(LI) -= ThisBarThickness / 2
                                    ElseIf LI = UBound(BarChanged) Then
                                        SpecifyLocations(LI) -= LastBarThickness / 2
                                    Else
                                        SpecifyLocations(LI) -= (LastBarThickness / 2 + ThisBarThickness / 2)
                                    End If
                                End If

                            ElseIf InStr(SpecifyType, "Glass") > 0 Then
                                ' Glass type: Equal_Daylights reverses the full reading step, half
                                ' bars included; other division types only shift the two end
                                ' spacings by glass and opening bounds, with no half-bar terms.
                                If JoineryType.DivisionType = LadderBasePattern.DivisionType.Equal_Daylights Then
                                    If LI = 1 Then
                                        ' Inverse of the reading example: 8.5 - 2 + 3 + 0.5 = 10.
                                        SpecifyLocations(LI) = SpecifyLocations(LI) - SourceGlass.StartX + LadderWidth + ThisBarThickness / 2
                                    ElseIf LI = UBound(BarChanged) Then
                                        SpecifyLocations(LI) = SpecifyLocations(LI) - (LadderWidth + LadderWidthBWRatio) + SourceGlass.StartX + SourceGlass.Width + LastBarThickness / 2
                                    Else
                                        SpecifyLocations(LI) = SpecifyLocations(LI) + LastBarThickness / 2 + ThisBarThickness / 2
                                    End If
                                Else
                                    If LI = 1 Then
                                        SpecifyLocations(LI) = SpecifyLocations(LI) - SourceGlass.StartX + LadderWidth
                                    ElseIf LI = UBound(BarChanged) Then
                                        SpecifyLocations(LI) = SpecifyLocations(LI) - (LadderWidth + LadderWidthBWRatio) + SourceGlass.StartX + SourceGlass.Width
                                    End If
                                End If
                            Else
                                ' Unit type: the full inverse applies unless division is equal
                                ' centre lines, when only the two ends are shifted by window and
                                ' opening bounds.
                                If Not JoineryType.IsDivisionTypeEqualCenterLines Then
                                    If LI = 1 Then
                                        SpecifyLocations(LI) = SpecifyLocations(LI) - Me.window.StartX + LadderWidth + ThisBarThickness / 2
                                    ElseIf LI = UBound(BarChanged) Then
                                        SpecifyLocations(LI) = SpecifyLocations(LI) - (LadderWidth + LadderWidthBWRatio) + Me.window.StartX + Me.window.Width + LastBarThickness / 2
                                    Else
                                        SpecifyLocations(LI) += (LastBarThickness / 2 + ThisBarThickness / 2)
                                    End If
                                Else
                                    If LI = 1 Then
                                        SpecifyLocations(LI) = SpecifyLocations(LI) - Me.window.StartX + LadderWidth
                                    ElseIf LI = UBound(BarChanged) Then
                                        SpecifyLocations(LI) = SpecifyLocations(LI) - (LadderWidth + LadderWidthBWRatio) + Me.window.StartX + Me.window.Width
                                    End If
                                End If
                            End If

                            LastBarThickness = ThisBarThickness
                        Next
                        'Validations For prairie
                        Dim MinBT As Single = Me.Grilleapp.MinDistance
                        ' MinBT starts as the application's MinDistance; prairie and bottom-only
                        ' ladders use MinPrairieCraftsmanSize instead and raise short end
                        ' spacings.
                        If JoineryType.IsDivisionTypePrairie Or JoineryType.LadderType = LadderBasePattern.LadderType.BottomOnly Then

                            MinBT = JoineryType.MinPrairieCraftsmanSize
                            For LI = 1 To UBound(SpecifyLocations)
                                If LI = 1 Or LI = UBound(SpecifyLocations) Then
                                    ' Example: MinPrairieCraftsmanSize 2, Prairie_Craftsman_Size
                                    ' 3, first spacing 1.5 becomes 3 and then 2, because the
                                    ' minimum is positive; with a minimum of 0 only negative ends
                                    ' change, to the size.
                                    If SpecifyLocations(LI) < MinBT Then
                                        SpecifyLocations(LI) = JoineryType.Prairie_Craftsman_Size
                                        If JoineryType.MinPrairieCraftsmanSize > 0 Then
                                            SpecifyLocations(LI) = JoineryType.MinPrairieCraftsmanSize
                                        End If
                                    End If
                                End If
                            Next

                        End If

                        Dim NeedRecalculation As Boolean = False
                        ' Any spacing still under MinBT marks the result as unusable.
                        For LI = 1 To UBound(SpecifyLocations)
                            If SpecifyLocations(LI) < MinBT Then
                                NeedRecalculation = True
                                Exit For
                            End If
                        Next

                        ' A refused result is replaced only when the call came from an edit; the
                        ' pre-sharing copy, with the edited entry at its earlier value, is then
                        ' written. Without an edit the values are written as computed.
                        If NeedRecalculation AndAlso (Not ChangedQuestion Is Nothing And Not OrigQuestion Is Nothing) Then
                            SpecifyLocations = OrigSpecifyLocations
                        End If

                        'Write data
                        For LI = 1 To UBound(SpecifyLocations)
                            ' Writes every spacing of the sash, held ones included.
                            SourceGlass.Questions.Item(HorizontalDirection & "Vertical Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(SpecifyLocations(LI), AnsweredBy.ValidateSpecifyPattern)
                        Next

                    End If

                Next

                'Handle glass which has at least one bar vertically.
                If JoineryType.LadderType = LadderBasePattern.LadderType.Frank AndAlso SourceGlass.Width < SourceGlass.Height Then
                    ' Frank on a glass taller than wide: the first vertical spacing whose Changed
                    ' question reads FALSE in any letter case, since presets write TRUE, supplies
                    ' the horizontal spacing; if none is found it stays at its initial zero.
                    LI = 1
                    Do While Not SourceGlass.Questions.Item("Vertical Specify " & CStr(LI)) Is Nothing
                        If UCase(SourceGlass.Questions.Item("Vertical Changed " & CStr(LI)).CurrentStringValue) = "FALSE" Then
                            TotalBarHighForProCraf = SourceGlass.Questions.Item("Vertical Specify " & CStr(LI)).CurrentFloatValue
                            Exit Do
                        End If
                        LI = LI + 1
                    Loop

                    ' Applied only while two such spacings plus Prairie_Craftsman_Size stay under
                    ' half the glass height, e.g. 4 * 2 + 3 = 11 < 15 for height 30.
                    If JoineryType.LadderType = LadderBasePattern.LadderType.Frank And TotalBarHighForProCraf * 2 + JoineryType.Prairie_Craftsman_Size < SourceGlass.Height / 2 Then

                        SourceGlass.Questions.Item("Custom Specify Type").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.Item("Custom Specify Type").Answers.Item("Daylight Opening"), AnsweredBy.ValidateSpecifyPattern)

                        ' Skips the bottom and top end spacings and holds the remaining last three
                        ' indexes at that spacing, e.g. NumberHBars 6 with Bottom and Top sets 4
                        ' and 5; they count as held in the horizontal pass below.
                        For LI = 1 To NumberHBars
                            If InStr(SourceGlass.Questions.Item("Horizontal Bars").CurrentStringValue, "Bottom") > 0 And LI = 1 Then
                            ElseIf InStr(SourceGlass.Questions.Item("Horizontal Bars").CurrentStringValue, "Top") > 0 And LI = NumberHBars Then
                            ElseIf LI > NumberHBars - 3 AndAlso Not SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue = "Custom Specify" Then
                                SourceGlass.Questions.Item("Horizontal Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(TotalBarHighForProCraf, AnsweredBy.ValidateSpecifyPattern)
                                SourceGlass.Questions.Item("Horizontal Changed " & CStr(LI)).SetCurrentStringValueAndAnsweredBy("TRUE", AnsweredBy.ValidateSpecifyPattern)
                                BFH(LI) = True
                            End If

                        Next
                    End If

                End If

                ' Horizontal pass for the same types, run once; the spacing array is rebuilt with
                ' NumberHBars entries.
                NumberOfBars = NumberHBars
                ReDim SpecifyLocations(NumberOfBars)

                ' The VLV-based list sets the horizontal bar total, replacing the TotalBarWidths
                ' value only when the list has entries.
                BarThicknessList = GetActualBarThicknessAndLocation(SourceGlass, JoineryType, "Horizontal", NumberHighForThisPattern, SpecifyLocations.Length - 2, VLV, Nothing, True)

                If Not BarThicknessList Is Nothing AndAlso BarThicknessList.Count > 0 Then
                    TotalBarWideForCL = 0
                    For Each HorzBar As BarToThickness In BarThicknessList
                        TotalBarWideForCL = TotalBarWideForCL + HorzBar.BarThickness
                    Next
                End If

                ' For top-to-bottom directions VLV and the list are reversed so thicknesses are
                ' taken in the order the spacings are walked.
                If InStr(SpecifyDirection, "Bottom to Top") = 0 Then
                    Array.Reverse(VLV)
                    If Not BarThicknessList Is Nothing Then
                        BarThicknessList.Reverse()
                    End If
                End If

                BarThicknessIndex = 0
                ThisBarThickness = 0
                LastBarThickness = 0

                For LI = 1 To UBound(SpecifyLocations)
                    ' LI is the walking position and picks the end conversion; CS is the question
                    ' number, so top to bottom with 4 spacings walks questions 4, 3, 2, 1.
                    If InStr(SpecifyDirection, "Bottom to Top") > 0 Then
                        CS = LI
                    Else
                        CS = UBound(SpecifyLocations) + 1 - LI
                    End If
                    If Not BarThicknessList Is Nothing Then
                        For ListIndex As Integer = BarThicknessIndex To BarThicknessList.Count - 1
                            If BarThicknessList(ListIndex).BarThickness > 0 Then
                                ThisBarThickness = BarThicknessList(ListIndex).BarThickness
                                If ListIndex > 0 AndAlso BarThicknessList(ListIndex - 1).BarThickness > 0 Then
                                    LastBarThickness = BarThicknessList(ListIndex - 1).BarThickness
                                End If
                                BarThicknessIndex = ListIndex + 1
                                Exit For
                            End If

                        Next
                    ElseIf LI <= UBound(VLV) Then
                        ThisBarThickness = VLV(LI - 1)
                        If LI - 2 > 0 Then
                            LastBarThickness = VLV(LI - 2)
                        End If
                    End If

                    If LI = 1 Then
                        If InStr(SpecifyType, "Daylight") > 0 Then
                            SpecifyLocations(CS) = SourceGlass.Questions.Item("Horizontal Specify " & CStr(CS)).CurrentFloatValue
                        ElseIf InStr(SpecifyType, "Glass") > 0 Then
                            SpecifyLocations(CS) = SourceGlass.Questions.Item("Horizontal Specify " & CStr(CS)).CurrentFloatValue + SourceGlass.StartY - LadderHeight - ThisBarThickness / 2
                        Else
                            SpecifyLocations(CS) = SourceGlass.Questions.Item("Horizontal Specify " & CStr(CS)).CurrentFloatValue + Me.window.StartY - LadderHeight - ThisBarThickness / 2
                        End If

                    ElseIf LI = UBound(SpecifyLocations) Then
                        If InStr(SpecifyType, "Daylight") > 0 Then
                            SpecifyLocations(CS) = SourceGlass.Questions.Item("Horizontal Specify " & CStr(CS)).CurrentFloatValue
                        ElseIf InStr(SpecifyType, "Glass") > 0 Then
                            SpecifyLocations(CS) = SourceGlass.Questions.Item("Horizontal Specify " & CStr(CS)).CurrentFloatValue + (LadderHeight + LadderHeightBWRatio) - SourceGlass.StartY - SourceGlass.Height - LastBarThickness / 2
                        Else
                            SpecifyLocations(CS) = SourceGlass.Questions.Item("Horizontal Specify " & CStr(CS)).CurrentFloatValue + (LadderHeight + LadderHeightBWRatio) - Me.window.StartY - Me.window.Height - LastBarThickness / 2
                        End If
                    Else
                        If InStr(SpecifyType, "Daylight") > 0 Then
                            SpecifyLocations(CS) = SourceGlass.Questions.Item("Horizontal Specify " & CStr(CS)).CurrentFloatValue
                        Else
                            ' Glass and unit middle spacings both take off half of each
                            ' neighbouring bar.
                            SpecifyLocations(CS) = SourceGlass.Questions.Item("Horizontal Specify " & CStr(CS)).CurrentFloatValue - LastBarThickness / 2 - ThisBarThickness / 2
                        End If

                    End If
                    LastBarThickness = ThisBarThickness
                Next

                OrigSpecifyLocations = SpecifyLocations.Clone

                ' Records the pre-edit value of an edited horizontal spacing in the copy; no
                ' prefix is needed since horizontals form one group.
                If Not (ChangedQuestion Is Nothing) AndAlso ChangedQuestion.DisplayName.Contains("Horizontal Specify") AndAlso Not OrigQuestion Is Nothing AndAlso OrigSpecifyLocations.Length > 1 Then
                    HSIndex = Integer.Parse(ChangedQuestion.BackendName.Remove(0, "Horizontal Specify ".Length))
                    OrigSpecifyLocations(HSIndex) = OrigQuestion.CurrentFloatValue
                End If

                SpecifyModeEndPointY = 0
                IWCount = 0

                ' The summing walk uses the real HBL thicknesses, and for top to bottom the new
                ' list is reversed; VLV is reversed a second time, returning to its original
                ' order.
                BarThicknessList = GetActualBarThicknessAndLocation(SourceGlass, JoineryType, "Horizontal", NumberHighForThisPattern, SpecifyLocations.Length - 2, HBL, Nothing, True)

                If InStr(SpecifyDirection, "Bottom to Top") = 0 Then
                    Array.Reverse(VLV)
                    If Not BarThicknessList Is Nothing Then
                        BarThicknessList.Reverse()
                    End If
                End If

                BarThicknessIndex = 0
                ThisBarThickness = 0
                LastBarThickness = 0

                ' Sums held horizontal spacings by question number, with the same centre-line
                ' half-bar terms as the verticals.
                For LI = 1 To UBound(BFH)
                    'Look up bar thickness from barthickness list if available
                    If Not BarThicknessList Is Nothing Then
                        For ListIndex As Integer = BarThicknessIndex To BarThicknessList.Count - 1
                            If BarThicknessList(ListIndex).BarThickness > 0 Then
                                ThisBarThickness = BarThicknessList(ListIndex).BarThickness
                                If ListIndex > 0 AndAlso BarThicknessList(ListIndex - 1).BarThickness > 0 Then
                                    LastBarThickness = BarThicknessList(ListIndex - 1).BarThickness
                                End If
                                BarThicknessIndex = ListIndex + 1
                                Exit For
                            End If

                        Next
                    ElseIf LI <= UBound(HBL) Then
                        ThisBarThickness = HBL(LI - 1)
                        If LI - 2 > 0 Then
                            LastBarThickness = HBL(LI - 2)
                        End If
                    End If
                    If BFH(LI) = True Then
                        SpecifyModeEndPointY = SpecifyModeEndPointY + SpecifyLocations(LI)
                        If JoineryType.IsDivisionTypeEqualCenterLines And InStr(SpecifyType, "Daylight") > 0 Then

                            If LI = 1 Then
                                SpecifyModeEndPointY = SpecifyModeEndPointY + ThisBarThickness / 2
                            ElseIf LI = UBound(BFH) Then
                                SpecifyModeEndPointY = SpecifyModeEndPointY + LastBarThickness / 2
                            Else
                                SpecifyModeEndPointY = SpecifyModeEndPointY + (LastBarThickness / 2 + ThisBarThickness / 2)
                            End If
                        End If
                        IWCount = IWCount + 1
                    End If
                    LastBarThickness = ThisBarThickness
                Next
                ' Length left for the unheld horizontal spacings, formed as in the vertical case.
                SpecifyModeEndPointY = LadderHeightBWRatio - TotalBarWideForCL - SpecifyModeEndPointY

                ' Same reset rule and recursion guard as the verticals; Horizontal Changed
                ' questions 1 to NumberOfBars + 1 are cleared.
                If (IWCount > 1 AndAlso IWCount = NumberOfBars) OrElse (SpecifyModeEndPointY <= 0 AndAlso LadderHeightBWRatio > 0) Then

                    ReDim BFH(NumberOfBars)

                    For LI = 0 To UBound(BFH)
                        SourceGlass.Questions.Item("Horizontal Changed " & CStr(LI + 1)).SetCurrentStringValueAndAnsweredBy("False", AnsweredBy.ValidateSpecifyPattern)
                    Next

                    If CustomSpecifyDLOTypesUseTrueDLO Then
                        JoineryType.DivisionStartPoint = DivStartPoint
                        JoineryType.LightSpeed_HeadOffset = OrigLightSpeed_HeadOffset
                        JoineryType.LightSpeed_LeftOffset = OrigLightSpeed_LeftOffset
                        JoineryType.LightSpeed_SillOffset = OrigLightSpeed_SillOffset
                        JoineryType.LightSpeed_RightOffset = OrigLightSpeed_RightOffset
                    End If

                    If RecallValidateSpecifyOptions = True Then
                        If Not ChangedQuestion Is Nothing AndAlso Not OrigQuestion Is Nothing Then

                            Call ValidateSpecifyOptions(SourceGlass, Nothing, Nothing)

                        End If
                    Else
                        RecallValidateSpecifyOptions = True

                        Call ValidateSpecifyOptions(SourceGlass, ChangedQuestion, OrigQuestion)
                    End If
                    RecallValidateSpecifyOptions = False
                    Exit Sub

                End If
                IWCount = NumberOfBars - IWCount

                If IWCount > 0 Then
                    EqualSpacing = SpecifyModeEndPointY / IWCount
                    ThisBarThickness = 0
                    LastBarThickness = 0
                    BarThicknessIndex = 0

                    BarThicknessList = GetActualBarThicknessAndLocation(SourceGlass, JoineryType, "Horizontal", NumberHighForThisPattern, SpecifyLocations.Length - 2, HBL, Nothing, True)

                    ' Walks in direction order: unheld question CS takes the share, then is
                    ' converted back with end terms chosen by LI.
                    For LI = 1 To UBound(BFH)
                        If InStr(SpecifyDirection, "Bottom to Top") > 0 Then
                            CS = LI
                        Else
                            CS = UBound(BFH) + 1 - LI
                        End If

                        If BFH(CS) = False And UBound(SpecifyLocations) >= CS Then
                            SpecifyLocations(CS) = EqualSpacing
                        End If

                        If Not BarThicknessList Is Nothing Then
                            For ListIndex As Integer = BarThicknessIndex To BarThicknessList.Count - 1
                                If BarThicknessList(ListIndex).BarThickness > 0 Then
                                    ThisBarThickness = BarThicknessList(ListIndex).BarThickness
                                    If ListIndex > 0 AndAlso BarThicknessList(ListIndex - 1).BarThickness > 0 Then
                                        LastBarThickness = BarThicknessList(ListIndex - 1).BarThickness
                                    End If
                                    BarThicknessIndex = ListIndex + 1
                                    Exit For
                                End If

                            Next
                        ElseIf LI <= UBound(HBL) Then
                            ThisBarThickness = HBL(LI - 1)
                            If LI - 2 > 0 Then
                                LastBarThickness = HBL(LI - 2)
                            End If
                        End If

                        'Update Specify Values
                        If InStr(SpecifyType, "Daylight") > 0 Then
                            If JoineryType.IsDivisionTypeEqualCenterLines And BFH(CS) = False Then
                                If LI = 1 Then
                                    SpecifyLocations(CS) -= ThisBarThickness / 2
                                ElseIf LI = UBound(BFH) Then
                                    SpecifyLocations(CS) -= LastBarThickness / 2
                                Else
                                    SpecifyLocations(CS) -= (LastBarThickness / 2 + ThisBarThickness / 2)
                                End If
                            End If

                        ElseIf InStr(SpecifyType, "Glass") > 0 Then

                            ' Unlike the vertical pass, prairie division also takes the full
                            ' inverse here.
                            If JoineryType.DivisionType = LadderBasePattern.DivisionType.Equal_Daylights OrElse JoineryType.IsDivisionTypePrairie Then
                                If LI = 1 Then
                                    SpecifyLocations(CS) = SpecifyLocations(CS) - SourceGlass.StartY + LadderHeight + ThisBarThickness / 2
                                ElseIf LI = UBound(BFH) Then
                                    SpecifyLocations(CS) = SpecifyLocations(CS) - (LadderHeight + LadderHeightBWRatio) + SourceGlass.StartY + SourceGlass.Height + LastBarThickness / 2
                                Else
                                    SpecifyLocations(CS) = SpecifyLocations(CS) + LastBarThickness / 2 + ThisBarThickness / 2
                                End If
                            Else
                                If LI = 1 Then
                                    SpecifyLocations(CS) = SpecifyLocations(CS) - SourceGlass.StartY + LadderHeight
                                ElseIf LI = UBound(BFH) Then
                                    SpecifyLocations(CS) = SpecifyLocations(CS) - (LadderHeight + LadderHeightBWRatio) + SourceGlass.StartY + SourceGlass.Height
                                End If
                            End If
                        Else
                            ' The unit branch here tests Equal_Daylights or prairie rather than
                            ' equal centre lines.
                            If JoineryType.DivisionType = LadderBasePattern.DivisionType.Equal_Daylights OrElse JoineryType.IsDivisionTypePrairie Then
                                If LI = 1 Then
                                    SpecifyLocations(CS) = SpecifyLocations(CS) - Me.window.StartY + LadderHeight + ThisBarThickness / 2
                                ElseIf LI = UBound(BFH) Then
                                    SpecifyLocations(CS) = SpecifyLocations(CS) - (LadderHeight + LadderHeightBWRatio) + Me.window.StartY + Me.window.Height + LastBarThickness / 2
                                Else
                                    SpecifyLocations(CS) += (LastBarThickness / 2 + ThisBarThickness / 2)
                                End If
                            Else
                                If LI = 1 Then
                                    SpecifyLocations(CS) = SpecifyLocations(CS) - Me.window.StartY + LadderHeight
                                ElseIf LI = UBound(BFH) Then
                                    SpecifyLocations(CS) = SpecifyLocations(CS) - (LadderHeight + LadderHeightBWRatio) + Me.window.StartY + Me.window.Height
                                End If
                            End If

                        End If

                        LastBarThickness = ThisBarThickness
                    Next
                    'Validations For prairie
                    Dim MinBT As Single = Me.Grilleapp.MinDistance
                    ' End clamping and refusal follow the vertical rules, applied to horizontal
                    ' spacings 1 and NumberHBars.
                    If JoineryType.IsDivisionTypePrairie Or JoineryType.LadderType = LadderBasePattern.LadderType.BottomOnly Then

                        MinBT = JoineryType.MinPrairieCraftsmanSize
                        For LI = 1 To UBound(SpecifyLocations)
                            If LI = 1 Or LI = UBound(SpecifyLocations) Then
                                If SpecifyLocations(LI) < MinBT Then
                                    SpecifyLocations(LI) = JoineryType.Prairie_Craftsman_Size
                                    If JoineryType.MinPrairieCraftsmanSize > 0 Then
                                        SpecifyLocations(LI) = JoineryType.MinPrairieCraftsmanSize
                                    End If
                                End If
                            End If
                        Next

                    End If

                    Dim NeedRecalculation As Boolean = False
                    For LI = 1 To UBound(SpecifyLocations)
                        If SpecifyLocations(LI) < MinBT Then
                            NeedRecalculation = True
                            Exit For
                        End If
                    Next

                    If NeedRecalculation AndAlso (Not ChangedQuestion Is Nothing And Not OrigQuestion Is Nothing) Then
                        SpecifyLocations = OrigSpecifyLocations
                    End If

                    'Write data
                    For LI = 1 To UBound(SpecifyLocations)
                        ' Writes horizontal spacings by question number.
                        SourceGlass.Questions.Item("Horizontal Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(SpecifyLocations(LI), AnsweredBy.ValidateSpecifyPattern)
                    Next
                End If

            ' Baseline coordinates from the glass: coordinates of a group are regenerated at equal
            ' spacing only when none of its spacings is held; held groups keep their written
            ' values.
            Case "CL Coordinates from OS Glass (Baseline)"

                For CC = 0 To 1

                    If CC = 0 Then
                        'Upper Sash Bars
                        HorizontalDirection = ""
                        BarChanged = BFV
                    Else
                        'Lower Sash Bars
                        HorizontalDirection = "Lower "
                        BarChanged = LBVBC
                    End If

                    SpecifyAllBars = True

                    For LI = 1 To UBound(BarChanged)
                        If BarChanged(LI) = True Then
                            SpecifyAllBars = False
                            Exit For
                        End If
                    Next

                    If SpecifyAllBars Then
                        ' Glass reference divides the free length by Number Wide, other references
                        ' by Number Wide + 1; 30 free with 3 gives 10 or 7.5.
                        If JoineryType.NumberWideReference = WideHighReference.Glass Then
                            EqualSpacing = (LadderWidthBWRatio - TotalBarHighForCL) / SourceGlass.Questions.Item(HorizontalDirection & "Number Wide").CurrentFloatValue
                        Else
                            EqualSpacing = (LadderWidthBWRatio - TotalBarHighForCL) / (SourceGlass.Questions.Item(HorizontalDirection & "Number Wide").CurrentFloatValue + 1)
                        End If

                        ' First coordinate lies one spacing past the opening start, measured from
                        ' the glass start to the first bar centre; LadderWidth 2, StartX 0,
                        ' spacing 10 and a zero bar give 12.
                        SourceGlass.Questions.Item(HorizontalDirection & "Vertical Specify 1").SetCurrentFloatValueAndAnsweredBy(EqualSpacing - SourceGlass.StartX + LadderWidth + HLV(0) / 2, AnsweredBy.ValidateSpecifyPattern)

                        ' Each later coordinate adds a spacing and half of both neighbouring bars
                        ' to the previous written value, so coordinates 2 to UBound - 1 are
                        ' chained, e.g. 12 then 22.
                        For LI = 2 To UBound(BarChanged) - 1
                            SourceGlass.Questions.Item(HorizontalDirection & "Vertical Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions.Item(HorizontalDirection & "Vertical Specify " & CStr(LI - 1)).CurrentFloatValue + EqualSpacing + HLV(LI - 2) / 2 + HLV(LI - 1) / 2, AnsweredBy.ValidateSpecifyPattern)
                        Next
                    End If

                Next

                'Calculate Horizontals
                SpecifyAllBars = True
                For LI = 1 To UBound(BFH)
                    If BFH(LI) = True Then
                        SpecifyAllBars = False
                        Exit For
                    End If
                Next

                ' Horizontal version with Number High, VLV and StartY, filling Horizontal Specify
                ' 1 to UBound - 1.
                If SpecifyAllBars Then

                    If JoineryType.NumberHighReference = WideHighReference.Glass Then
                        EqualSpacing = (LadderHeightBWRatio - TotalBarWideForCL) / SourceGlass.Questions.Item("Number High").CurrentFloatValue
                    Else
                        EqualSpacing = (LadderHeightBWRatio - TotalBarWideForCL) / (SourceGlass.Questions.Item("Number High").CurrentFloatValue + 1)
                    End If

                    SourceGlass.Questions.Item("Horizontal Specify 1").SetCurrentFloatValueAndAnsweredBy(EqualSpacing - SourceGlass.StartY + LadderHeight + VLV(0) / 2, AnsweredBy.ValidateSpecifyPattern)

                    For LI = 2 To UBound(BFH) - 1
                        SourceGlass.Questions.Item("Horizontal Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions.Item("Horizontal Specify " & CStr(LI - 1)).CurrentFloatValue + EqualSpacing + VLV(LI - 2) / 2 + VLV(LI - 1) / 2, AnsweredBy.ValidateSpecifyPattern)
                    Next
                End If

            ' Unit coordinates: same as the baseline case, but measured from the window start
            ' instead of the glass start.
            Case "CL Coordinates from OS Unit"

                For CC = 0 To 1

                    If CC = 0 Then
                        'Upper Sash Bars
                        HorizontalDirection = ""
                        BarChanged = BFV
                    Else
                        'Lower Sash Bars
                        HorizontalDirection = "Lower "
                        BarChanged = LBVBC
                    End If

                    SpecifyAllBarsFromUnit = True

                    For LI = 1 To UBound(BarChanged)
                        If BarChanged(LI) = True Then
                            SpecifyAllBarsFromUnit = False
                            Exit For
                        End If
                    Next

                    If SpecifyAllBarsFromUnit Then
                        If JoineryType.NumberWideReference = WideHighReference.Glass Then
                            EqualSpacing = (LadderWidthBWRatio - TotalBarHighForCL) / SourceGlass.Questions.Item(HorizontalDirection & "Number Wide").CurrentFloatValue
                        Else
                            EqualSpacing = (LadderWidthBWRatio - TotalBarHighForCL) / (SourceGlass.Questions.Item(HorizontalDirection & "Number Wide").CurrentFloatValue + 1)
                        End If

                        ' LadderWidth 2, spacing 10, a zero bar and window StartX 1 give 2 + 10 +
                        ' 0 - 1 = 11.
                        SourceGlass.Questions.Item(HorizontalDirection & "Vertical Specify 1").SetCurrentFloatValueAndAnsweredBy(LadderWidth + EqualSpacing + HLV(0) / 2 - Me.window.StartX, AnsweredBy.ValidateSpecifyPattern)

                        For LI = 2 To UBound(BarChanged) - 1
                            SourceGlass.Questions.Item(HorizontalDirection & "Vertical Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions.Item(HorizontalDirection & "Vertical Specify " & CStr(LI - 1)).CurrentFloatValue + EqualSpacing + HLV(LI - 2) / 2 + HLV(LI - 1) / 2, AnsweredBy.ValidateSpecifyPattern)
                        Next
                    End If

                Next

                'Calculate Horizontals
                SpecifyAllBarsFromUnit = True
                For LI = 1 To UBound(BFH)
                    If BFH(LI) = True Then
                        SpecifyAllBarsFromUnit = False
                        Exit For
                    End If
                Next

                If SpecifyAllBarsFromUnit Then

                    If JoineryType.NumberHighReference = WideHighReference.Glass Then
                        EqualSpacing = (LadderHeightBWRatio - TotalBarWideForCL) / SourceGlass.Questions.Item("Number High").CurrentFloatValue
                    Else
                        EqualSpacing = (LadderHeightBWRatio - TotalBarWideForCL) / (SourceGlass.Questions.Item("Number High").CurrentFloatValue + 1)
                    End If

                    ' The horizontal unit position is LadderHeight plus one spacing plus half
                    ' the first bar. Like the vertical unit position, the window StartY is
                    ' subtracted.
                    SourceGlass.Questions.Item("Horizontal Specify 1").SetCurrentFloatValueAndAnsweredBy(LadderHeight + EqualSpacing + VLV(0) / 2 - Me.window.StartY, AnsweredBy.ValidateSpecifyPattern)

                    For LI = 2 To UBound(BFH) - 1
                        SourceGlass.Questions.Item("Horizontal Specify " & CStr(LI)).SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions.Item("Horizontal Specify " & CStr(LI - 1)).CurrentFloatValue + EqualSpacing + VLV(LI - 2) / 2 + VLV(LI - 1) / 2, AnsweredBy.ValidateSpecifyPattern)
                    Next
                End If

        End Select

        ' Final write of all three flag arrays as True or False, so presets and the edited-spacing
        ' mark persist; index 0 is skipped and missing questions are passed over.
        For LI = 1 To UBound(BFV)
            If Not SourceGlass.Questions.Item("Vertical Changed " & CStr(LI)) Is Nothing Then
                SourceGlass.Questions.Item("Vertical Changed " & CStr(LI)).SetCurrentStringValueAndAnsweredBy(BFV(LI).ToString, AnsweredBy.ValidateSpecifyPattern)
            End If
        Next

        For LI = 1 To UBound(LBVBC)
            If Not SourceGlass.Questions.Item("Lower Vertical Changed " & CStr(LI)) Is Nothing Then
                SourceGlass.Questions.Item("Lower Vertical Changed " & CStr(LI)).SetCurrentStringValueAndAnsweredBy(LBVBC(LI).ToString, AnsweredBy.ValidateSpecifyPattern)
            End If
        Next

        For LI = 1 To UBound(BFH)
            If Not SourceGlass.Questions.Item("Horizontal Changed " & CStr(LI)) Is Nothing Then
                SourceGlass.Questions.Item("Horizontal Changed " & CStr(LI)).SetCurrentStringValueAndAnsweredBy(BFH(LI).ToString, AnsweredBy.ValidateSpecifyPattern)
            End If
        Next

        ' Restores the joinery overrides on the normal path, as the reset paths do before
        ' recursing.
        If CustomSpecifyDLOTypesUseTrueDLO Then
            JoineryType.DivisionStartPoint = DivStartPoint
            JoineryType.LightSpeed_HeadOffset = OrigLightSpeed_HeadOffset
            JoineryType.LightSpeed_LeftOffset = OrigLightSpeed_LeftOffset
            JoineryType.LightSpeed_SillOffset = OrigLightSpeed_SillOffset
            JoineryType.LightSpeed_RightOffset = OrigLightSpeed_RightOffset
        End If

    End Sub 'ValidateSpecifyOptions

End Class
