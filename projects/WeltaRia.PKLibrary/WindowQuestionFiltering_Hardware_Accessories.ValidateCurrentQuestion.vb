' Validates one Q&A question for the hardware and accessories window, then works out a dynamic
' default for it. The shared QnAHelpers first clean the question's current answer and apply
' standard filtering. The defaulting step runs only when a source window is supplied and
' DynamicDefaulting_IsAnsweredByValid agrees. It then matches the question's BackendName against a
' long Select Case; each Case is gated by one or more DynamicDefaulting_IsDynamicDefaultingAllowed
' calls and reads the window's series, the CC_ product tests and other questions' answers through
' GetQuestionCurrentBackEndValue. Whatever string results, a specific answer, the 'Use Q&A Default
' Values' string or a blank, goes to DynamicDefaulting_SetDynamicDefault as the last step.
Imports WeltaRia
Imports ZALDETIA.Functions
Imports WeltaRia.COMMON_SharedFunctions

Partial Public Class WindowQuestionFiltering_Hardware_Accessories

    Inherits VSAPKLibrary

#Region "Validate Current Question"
    ''' <summary>
    ''' oQ is never reassigned in this body, only read and passed on. SourceWindow is optional:
    ''' leaving it Nothing limits the call to answer validation and standard filtering, with no
    ''' dynamic default set.
    ''' </summary>
    Private Sub ValidateCurrentQuestion(ByRef oQ As Question, Optional ByVal SourceWindow As Window = Nothing)
        ' A Nothing question skips everything, validation included, so the whole call does nothing
        ' in that case.
        If Not oQ Is Nothing Then

            'Handle extraneous values in answers
            'CR#135723 handled via CalculateFormula:ZALDETIA.PK005.DoorPerformance, which gets called from QnAHelpers.ApplyStandardFiltering()
            SharedLibrary.QnAHelpers.ValidateCurrentAnswerShared(oQ, SharedLibrary.IsNomenclatureBrand(Me))

            'Apply standard filtering
            SharedLibrary.QnAHelpers.ApplyStandardFiltering(oQ, Nothing)

            'Now apply default value per questions
            If Not SourceWindow Is Nothing AndAlso DynamicDefaulting_IsAnsweredByValid(oQ, SourceWindow) = True Then
                ' AndAlso short-circuits, so DynamicDefaulting_IsAnsweredByValid is never called
                ' with a Nothing window. The value starts blank; a branch that assigns nothing, an
                ' empty Case or an unmatched BackendName leaves it blank, and the blank still
                ' reaches DynamicDefaulting_SetDynamicDefault at the end.
                Dim sNewDefaultValue As String = ""
                ' BackendName is compared with literal names, and VB cases never fall through.
                ' Where a Case chains two allowance checks with ElseIf and different numeric
                ' arguments, the first check that returns True decides which rule set runs; the
                ' second set is tried only when the first check fails.
                Select Case oQ.BackendName
                    Case "Screen"
                        ' The numeric argument is passed through unchanged. When this check fails,
                        ' the Screen value stays blank instead of getting the Q&A-defaults string.
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 131) = True Then
                            ' Plain And evaluates both operands, so CC_IsExteriorDoor runs even
                            ' for windows in other series. The flag is True only for Latitude
                            ' windows that are also exterior doors.
                            Dim bUnitIsLatitudeSeries As Boolean = (SourceWindow.SeriesName = "Latitude Series") And CC_IsExteriorDoor(SourceWindow)
                            Dim bUnitIsTeutonicSeries As Boolean = (SourceWindow.SeriesName = "Teutonic Series")
                            ' The model answer is read once for the first test; the Sliding Screen
                            ' test further down reads the same answer again.
                            Dim sUnitModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")

                            ' Example: a Teutonic unit with any model other than 'Complementary
                            ' Forgent - Glastra' gets 'No Screen' here. A Teutonic unit with that
                            ' model skips this branch and goes on to the two tests below before it
                            ' can reach 'Sliding Screen'.
                            If (bUnitIsLatitudeSeries Or (bUnitIsTeutonicSeries And sUnitModel <> "Complementary Forgent - Glastra")) Then
                                sNewDefaultValue = "No Screen"
                            ElseIf CC_IsVinyl(SourceWindow) = False And (CC_IsExteriorDoor(SourceWindow) Or CC_IsFoldingDoorOrWindow(SourceWindow) Or CC_IsMultiSlide(SourceWindow)) = True Or GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Both Sash Stationary") = "Yes" Then
                                sNewDefaultValue = "No Screen - No Prep"
                            ElseIf (CC_IsSingleSliding(SourceWindow) Or CC_IsTripleSliding(SourceWindow)) Or CC_IsQuadSliding(SourceWindow) And (GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging") = "ASSA" Or GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging") = "SAAS") Then
                                sNewDefaultValue = "Half Screen"
                            ElseIf (SourceWindow.SeriesName = "Forgent Series") Or (SourceWindow.SeriesName = "Teutonic Series") And GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model") = "Complementary Forgent - Glastra" Then
                                sNewDefaultValue = "Sliding Screen"
                            Else
                                ' A unit matching none of the series or product tests gets the
                                ' literal Q&A-defaults string here rather than a blank.
                                sNewDefaultValue = "Use Q&A Default Values"
                            End If
                        End If
                    ' This allowance check, like several others below, omits the numeric argument.
                    Case "Retractable Screen Side Cover"
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow) = True Then
                            'IF Unit Model changed to a blank or a Non-Sliding Door Model then Retractable Screen Side Cover is Square
                            Dim sUnitModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
                            ' sStopProfileColor holds the Unit 'Stop Profile' answer, which is
                            ' compared with 'Square' in the next test.
                            Dim sStopProfileColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stop Profile")
                            ' String.Contains is ordinal and case-sensitive. Example: a blank
                            ' model gives False for Contains, so a blank model with a Square
                            ' profile gets 'Square'. An 'EP Push Out' model gets the Q&A-defaults
                            ' string whatever its profile.
                            If sUnitModel.Contains("Push Out") = False And sStopProfileColor = "Square" Then
                                sNewDefaultValue = "Square"
                            Else
                                sNewDefaultValue = "Use Q&A Default Values"
                            End If
                        End If
                    Case "Ultra Screen"
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 131) = True Then
                            ' This answer comes from the Component Parts section, not from
                            ' Hardware-Accessories or Unit.
                            Dim sComponentTypeAnswer As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Product")

                            ' Parsed as (not vinyl And sliding door) Or component product is
                            ' 'Sliding Door Sliding Screen'. A vinyl unit still gets 'No' when
                            ' that component answer matches.
                            If CC_IsVinyl(SourceWindow) = False And CC_IsSlidingDoor(SourceWindow) Or (sComponentTypeAnswer = "Sliding Door Sliding Screen") Then
                                'Changed to No for ultra screen all sizes ctp 442326
                                sNewDefaultValue = "No"
                            Else
                                ' Non-sliding, vinyl or other component combinations fall back to
                                ' the Q&A-defaults string.
                                sNewDefaultValue = "Use Q&A Default Values"
                            End If
                        End If
                    Case "Screen(s) Applied"
                        ' Two tiers with different numeric arguments. The second tier is tried
                        ' only when this first check returns False.
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 148) = True Then
                            'DynamicDefaulting_IsAnsweredByValid() Makes sure the answer has changed to a valid answer after a new Size, Series,
                            'or Model being picked.  However, that call happens after availability is done.  So, we wanted to put the call to the
                            'IsAnsweredByValid to the humanized method in front of all the calls that it happens to be somewhat tolerant of ordering.

                            Dim sHardwareAccessoriesScreen As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen")
                            ' This variable reads the Unit 'Model' answer, not a
                            ' Hardware-Accessories one. In the test that follows, And binds
                            ' tighter than Or, so every Windquest or Teutonic unit gets 'No'.
                            ' Other series need both a push-out or crank-out model and a
                            ' 'Retractable Screen' screen answer.
                            Dim sHardwareAccessoriesModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
                            'SR 052915 Issue #3 - Screen(s) Applied

                            If (SourceWindow.SeriesName = "Windquest Series") Or (SourceWindow.SeriesName = "Teutonic Series") Or ((sHardwareAccessoriesModel = "Push Out") Or (sHardwareAccessoriesModel = "EP Push Out") Or (sHardwareAccessoriesModel.Contains("Crank Out"))) And (sHardwareAccessoriesScreen = "Retractable Screen") Then
                                'Changed model issue New Design from Advantage to XL Sterling22 For CR#98223
                                sNewDefaultValue = "No"
                            ElseIf (SourceWindow.SeriesName = "Latitude Series") Or (SourceWindow.SeriesName = "Forgent Series") Then
                                ' Latitude and Forgent units get 'No' in this tier, whatever their
                                ' model or screen answer.
                                sNewDefaultValue = "No"
                            Else
                                sNewDefaultValue = "Use Q&A Default Values"
                            End If
                        ElseIf DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 131) = True Then
                            ' Reached only when the first allowance check failed and this one
                            ' passed. In this tier only the Windquest series gets 'No'; every
                            ' other series gets the Q&A-defaults string.
                            If (SourceWindow.SeriesName = "Windquest Series") Then
                                sNewDefaultValue = "No"
                            Else
                                sNewDefaultValue = "Use Q&A Default Values"
                            End If
                        End If
                    Case "Screen Mounting Location"
                        ' A unit that is neither folding nor multi-slide gets no assignment here
                        ' and reaches the final call blank.
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 218) = True Then
                            ' Folding is tested first, so a unit that is both folding and
                            ' multi-slide gets 'Extension Jamb'.
                            If CC_IsFoldingDoorOrWindow(SourceWindow) Then 'CR#98426
                                sNewDefaultValue = "Extension Jamb"
                            ElseIf CC_IsMultiSlide(SourceWindow) Then
                                ' The handle type comes from another Hardware-Accessories
                                ' question, so the result depends on that question's answer at the
                                ' time of this call.
                                Dim sHandleType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Handle Type")
                                ' Ordinal Contains: only a handle type containing 'Flush' with
                                ' that exact capitalization picks minimum clearance. A blank or
                                ' lever handle type gets maximum clearance.
                                If sHandleType.Contains("Flush") = True Then
                                    sNewDefaultValue = "Minimum Clearance (Typical for Flush Handle)"
                                Else
                                    sNewDefaultValue = "Maximum Clearance (Typical for Lever Handle)"
                                End If
                            End If
                            'Remains unanswered
                        End If
                        'Screen Track ****************************************************
                    Case "Screen Track"
                        ' This Case has no second tier; a failed check leaves the value blank.
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow) = True Then
                            Dim sUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
                            ' All three must hold: a 4500 unit, tilt-turn, and Unit Type 'Screen
                            ' Only'. Plain And evaluates all three tests every time.
                            If CC_Is4500(SourceWindow) And CC_IsTiltTurn(SourceWindow) And sUnitType = "Screen Only" Then
                                sNewDefaultValue = "No"
                            Else
                                sNewDefaultValue = "Use Q&A Default Values"
                            End If
                        End If
                        'Hinge Color ****************************************************
                    Case "Hinge Color"
                        ' First tier of the hinge color rules. The second tier, tried only when
                        ' this check fails, has no 4500 or VistaLuxe branches.
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 153) = True Then
                            'Changed to hinge color from Hardware Color
                            Dim sSelectedHingeColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")

                            ' The 4500 and VistaLuxe branches further down are reached only when
                            ' this test fails, that is, when the unit is vinyl or VistaLuxe.
                            If CC_IsVinyl(SourceWindow) = False And CC_IsVistaLuxe(SourceWindow) = False Then
                                ' Order matters: casement comes before folding, Advantage series
                                ' and exterior door. A casement exterior door therefore gets
                                ' 'Bright Brass', not a hinge-type-based color.
                                If CC_IsCasementProduct(SourceWindow) = True Then 'CR#103706 - Change default to Bright Brass
                                    sNewDefaultValue = "Bright Brass"
                                ElseIf CC_IsFoldingDoorOrWindow(SourceWindow) Then 'CR#98426
                                    'Leave unanswered
                                ElseIf SourceWindow.SeriesName = "Advantage Series" Then 'CR#102641/105870 Hardware change
                                    ' Advantage units that are not casement or folding get 'Satin
                                    ' Brass' even when they are exterior doors, because this test
                                    ' comes before the exterior-door one.
                                    sNewDefaultValue = "Satin Brass"
                                ElseIf CC_IsExteriorDoor(SourceWindow) Then
                                    Dim bUnitIsUltra As Boolean = CC_IsUltra(SourceWindow)
                                    Dim bUnitIsFSC As Boolean = CC_IsFSCExteriorDoor(SourceWindow)
                                    ' The hinge type answer drives both the finish choice and the
                                    ' 'Hinge Prep Only' choice below.
                                    Dim sHardwareAccessoriesHingeType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hinge Type")
                                    ' When the unit type is not 'Frame Only', the hinge type picks
                                    ' the finish: 'Adjustable Hinges' gives 'Gold Painted', any
                                    ' type containing 'Construction' gives 'Primed', and anything
                                    ' else, blank included, gives 'Solid Brass'.
                                    If sSelectedHingeColor <> "Frame Only" Then
                                        If sHardwareAccessoriesHingeType = "Adjustable Hinges" Then
                                            sNewDefaultValue = "Gold Painted"
                                        ElseIf sHardwareAccessoriesHingeType.Contains("Construction") Then
                                            sNewDefaultValue = "Primed"
                                        Else
                                            sNewDefaultValue = "Solid Brass"
                                        End If
                                    ElseIf sSelectedHingeColor = "Frame Only" Then
                                        ' For 'Frame Only', a real hinge type gives 'Hinge Prep
                                        ' Only'. 'No Hinges or Prep' or a blank hinge type leaves
                                        ' the value blank.
                                        If sHardwareAccessoriesHingeType <> "No Hinges or Prep" And sHardwareAccessoriesHingeType <> "" Then
                                            sNewDefaultValue = "Hinge Prep Only"
                                        End If
                                    End If
                                End If
                            ElseIf CC_Is4500(SourceWindow) = True Then
                                'Both sliding doors and windows at least
                                'WDS-150 TFS-408
                                'Plantation Shutters to be White (formal Arctic White) - just for 4500 sliding doors
                                If CC_IsExteriorDoor(SourceWindow) Then
                                    ' This branch is reached for 4500 units that are vinyl or
                                    ' VistaLuxe, and only exterior doors among them are defaulted.
                                    Dim sHardwareAccessoriesHardwareColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color")
                                    ' There is no Case Else: 'Medium Bronze' becomes 'Dark Brown',
                                    ' 'White' and 'Silver' copy across, and any other hardware
                                    ' color leaves the hinge color blank.
                                    Select Case sHardwareAccessoriesHardwareColor
                                        Case "White"
                                            sNewDefaultValue = "White"
                                        Case "Medium Bronze"
                                            sNewDefaultValue = "Dark Brown"
                                        Case "Silver"
                                            sNewDefaultValue = "Silver"
                                    End Select
                                End If
                            ElseIf CC_IsVistaLuxe(SourceWindow) = True Then
                                ' Only VistaLuxe exterior doors that are not 4500 reach here and
                                ' are defaulted. Other VistaLuxe units keep a blank value.
                                If CC_IsExteriorDoor(SourceWindow) Then
                                    'This applies to both sliders and casements on all sides of the window, unless it is a stationary or fixed sash, nethier one has hinges 
                                    Dim sHardwareAccessoriesHingeType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hinge Type")
                                    If sSelectedHingeColor <> "Frame Only" Then
                                        ' Contains matches any hinge type that names Residential
                                        ' or Leaf, for example the fiberglass '4" x 4" Residential
                                        ' Grade' value set by the Hinge Type Case below, which
                                        ' gets 'Black Painted'. Other hinge types stay blank.
                                        If sHardwareAccessoriesHingeType = "Adjustable Hinges" Or (sHardwareAccessoriesHingeType.Contains("Residential") Or sHardwareAccessoriesHingeType.Contains("Leaf")) Then
                                            sNewDefaultValue = "Black Painted"
                                            'New Default value is only changed for all the others and left unanswered for the ones that need to be answered. - For CR#98427 New Default Value changes
                                        End If
                                    ElseIf sSelectedHingeColor = "Frame Only" Then
                                        ' Same 'Frame Only' rule as in the non-vinyl branch: any
                                        ' real hinge type gives 'Hinge Prep Only', and none or
                                        ' blank stays empty.
                                        If sHardwareAccessoriesHingeType <> "No Hinges or Prep" And sHardwareAccessoriesHingeType <> "" Then
                                            sNewDefaultValue = "Hinge Prep Only"
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 141) = True Then
                            ' The second tier reads the unit type again and applies only to
                            ' non-vinyl units. It has no VistaLuxe exclusion, so non-vinyl
                            ' VistaLuxe units go through the same casement, folding, Advantage and
                            ' exterior-door tests.
                            Dim sSelectedHingeColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
                            If CC_IsVinyl(SourceWindow) = False Then
                                If CC_IsCasementProduct(SourceWindow) Then 'CR#103706 - Change default to Bright Brass
                                    sNewDefaultValue = "Bright Brass"
                                ElseIf CC_IsFoldingDoorOrWindow(SourceWindow) Then 'CR#98426
                                    'Leave unanswered
                                ElseIf SourceWindow.SeriesName = "Advantage Series" Then 'CR#102641/105870 Hardware change
                                    sNewDefaultValue = "Satin Brass"
                                ElseIf CC_IsExteriorDoor(SourceWindow) And sSelectedHingeColor <> "Frame Only" Then
                                    ' Same mapping as the first tier: 'Adjustable Hinges' gives
                                    ' gold painted, 'Construction' gives primed, and any other
                                    ' value, blank included, gives solid brass.
                                    Dim selectedHinge As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hinge Type")
                                    If selectedHinge = "Adjustable Hinges" Then
                                        sNewDefaultValue = "Gold Painted"
                                    ElseIf selectedHinge.Contains("Construction") Then
                                        sNewDefaultValue = "Primed"
                                    Else
                                        sNewDefaultValue = "Solid Brass"
                                    End If
                                End If
                            End If
                        End If
                        'Astragal Type ***************************************************
                    Case "Astragal Type"
                    ' The 'Astragal Type' Case just above has an empty body, and VB cases don't
                    ' fall through, so Astragal Type questions reach the final call with a blank
                    ' value. This Case handles only the margin cover.
                    Case "Astragal Margin Cover"
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 1004) = True Then
                            Dim bUnitIsVistaLuxe As Boolean = CC_IsVistaLuxe(SourceWindow)
                            Dim sUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
                            Dim sOperation As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation")
                            Dim sHinging As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging")

                            ' Parsed as ((unit type 'Astragal Only' or 'Sash Only') Or (VistaLuxe
                            ' And Hinging 'SS')) And 'Outswing'. Example: an outswing VistaLuxe
                            ' unit hinged SS gets 'No', while the same unit inswing stays blank.
                            If ((sUnitType = "Astragal Only" Or sUnitType = "Sash Only") Or bUnitIsVistaLuxe And sHinging = "SS") And (sOperation = "Outswing") Then
                                sNewDefaultValue = "No"
                            End If
                            'Remains unanswered
                        ElseIf DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) = True Then
                            ' This tier drops the VistaLuxe hinging test, so only the unit type
                            ' and an 'Outswing' operation can give 'No'.
                            Dim sUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
                            Dim sOperation As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation")

                            If (sUnitType = "Astragal Only" Or sUnitType = "Sash Only") And (sOperation = "Outswing") Then
                                sNewDefaultValue = "No"
                            End If
                        End If
                        'Operating Hardware ***********************************************
                    Case "Operating Hardware"
                        ' The two tiers exclude each other. When this check passes, the
                        ' Q&A-defaults string is used; 'Stainless Steel' is set only when it fails
                        ' and the zero-argument check passes.
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 460) = True Then
                            sNewDefaultValue = "Use Q&A Default Values"
                        ElseIf DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) = True Then
                            sNewDefaultValue = "Stainless Steel"
                        End If
                        'Window Hardware **************************************************
                    Case "Window Hardware"
                        ' This Case has no second tier or fallback: any unit that is not a
                        ' VistaLuxe casement stays blank.
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 1014) = True Then
                            Dim bUnitIsVistaLuxe As Boolean = CC_IsVistaLuxe(SourceWindow)
                            If bUnitIsVistaLuxe = True And CC_IsCasementProduct(SourceWindow) = True Then
                                'VistaLuxe Handle
                                sNewDefaultValue = "Standard Ashlar Handle"
                            End If
                        End If
                        'Door Hardware ****************************************************
                    Case "Door Hardware"
                        ' Three alternative gates: units that are neither multi-slide nor FSC
                        ' exterior doors use one allowance number, multi-slide units another, and
                        ' FSC exterior doors a third. OrElse stops at the first alternative that
                        ' passes, but every CC_ test joined by plain And inside an alternative is
                        ' evaluated. A unit that is both multi-slide and FSC can pass through
                        ' either of the last two alternatives.
                        If (CC_IsMultiSlide(SourceWindow) = False And CC_IsFSCExteriorDoor(SourceWindow) = False AndAlso DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 148)) OrElse _
                            (CC_IsMultiSlide(SourceWindow) AndAlso DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 341)) OrElse _
                           (CC_IsFSCExteriorDoor(SourceWindow) AndAlso DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 1011)) Then
                            ' The sash material is used only for non-sliding doors in the
                            ' bore-options branch. The Performance answer is used only for the
                            ' Teutonic impact test.
                            Dim sUnitSashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material")
                            Dim sPerformanceDoorSeries As String = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance")

                            'New Security Hardware Sizing being used for Door Lead Frames New Design, same CR#109663 released date April 18th 2019 For CR#95570
                            If CC_IsSlidingDoor(SourceWindow) Then
                                ' For sliding doors the series picks a preference list of lock
                                ' answers. A candidate is taken only if oQ.Answers yields it, it
                                ' is Visible, and its InfoLinkToolTipMessage is not the
                                ' authorized-team-members restriction message.
                                If SourceWindow.SeriesName = "Windquest Series" Then
                                    ' The IsNot Nothing guard covers a lookup that yields Nothing,
                                    ' so a series whose answer list lacks this name simply moves
                                    ' on to the prep candidate.
                                    If oQ.Answers("Dual Point w/o Keyed Cylinder") IsNot Nothing Then
                                        If oQ.Answers("Dual Point w/o Keyed Cylinder").Visible = True Then
                                            'tfs#166573
                                            If oQ.Answers("Dual Point w/o Keyed Cylinder").InfoLinkToolTipMessage Is Nothing OrElse oQ.Answers("Dual Point w/o Keyed Cylinder").InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                sNewDefaultValue = "Dual Point w/o Keyed Cylinder"
                                                ' The GoTo jumps to BypassDualCheck and skips the
                                                ' prep check below. Without it, a prep answer that
                                                ' also qualified would overwrite the lock answer
                                                ' just chosen.
                                                GoTo BypassDualCheck
                                            End If
                                        End If
                                    End If
                                    ' Reached only when the lock answer didn't qualify. If the
                                    ' prep answer fails too, the value stays blank and becomes the
                                    ' Q&A-defaults string at BypassDualCheck.
                                    If oQ.Answers("Dual Point Prep w/o Keyed Cylinder") IsNot Nothing Then
                                        If oQ.Answers("Dual Point Prep w/o Keyed Cylinder").Visible = True Then
                                            If oQ.Answers("Dual Point Prep w/o Keyed Cylinder").InfoLinkToolTipMessage Is Nothing OrElse oQ.Answers("Dual Point Prep w/o Keyed Cylinder").InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                sNewDefaultValue = "Dual Point Prep w/o Keyed Cylinder"
                                            End If
                                        End If
                                    End If
                                ElseIf SourceWindow.SeriesName = "VistaLuxe Collection" Then
                                    ' VistaLuxe Collection sliding doors have a single candidate.
                                    ' When it is absent, hidden or restricted, the value falls to
                                    ' the Q&A-defaults string.
                                    If oQ.Answers("Madison Dual Point Lock w/ Keyed Cylinder") IsNot Nothing Then
                                        If oQ.Answers("Madison Dual Point Lock w/ Keyed Cylinder").Visible = True Then
                                            If oQ.Answers("Madison Dual Point Lock w/ Keyed Cylinder").InfoLinkToolTipMessage Is Nothing OrElse oQ.Answers("Madison Dual Point Lock w/ Keyed Cylinder").InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                sNewDefaultValue = "Madison Dual Point Lock w/ Keyed Cylinder"
                                            End If
                                        End If
                                    End If
                                    'Ticket # 1236 "Default door lock to 3 point lock on Teutonic impact doors"
                                ElseIf SourceWindow.SeriesName = "Teutonic Series" Then
                                    ' Ordinal Contains, so the Performance answer must include
                                    ' 'Impact' with that capitalization. A non-impact Teutonic
                                    ' sliding door falls to the Q&A-defaults string.
                                    If sPerformanceDoorSeries.Contains("Impact") Then
                                        sNewDefaultValue = "3 Point Lock w/o Keyed Cylinder"
                                    End If
                                Else
                                    ' Every other sliding-door series tries four candidates in
                                    ' order: single point lock without keyed cylinder, the
                                    ' matching prep, plain single point lock, then plain single
                                    ' point prep. The first that qualifies wins and jumps to
                                    ' BypassSingleCheck.
                                    If oQ.Answers("Single Point Lock w/o Keyed Cylinder") IsNot Nothing Then
                                        If oQ.Answers("Single Point Lock w/o Keyed Cylinder").Visible = True Then
                                            'tfs#166573
                                            If oQ.Answers("Single Point Lock w/o Keyed Cylinder").InfoLinkToolTipMessage Is Nothing OrElse oQ.Answers("Single Point Lock w/o Keyed Cylinder").InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                sNewDefaultValue = "Single Point Lock w/o Keyed Cylinder"
                                                GoTo BypassSingleCheck
                                            End If
                                        End If
                                    End If
                                    If oQ.Answers("Single Point Prep w/o Keyed Cylinder") IsNot Nothing Then
                                        If oQ.Answers("Single Point Prep w/o Keyed Cylinder").Visible = True Then
                                            'tfs#166573
                                            If oQ.Answers("Single Point Prep w/o Keyed Cylinder").InfoLinkToolTipMessage Is Nothing OrElse oQ.Answers("Single Point Prep w/o Keyed Cylinder").InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                sNewDefaultValue = "Single Point Prep w/o Keyed Cylinder"
                                                GoTo BypassSingleCheck
                                            End If
                                        End If
                                    End If
                                    If oQ.Answers("Single Point Lock") IsNot Nothing Then
                                        If oQ.Answers("Single Point Lock").Visible = True Then
                                            'tfs#166573
                                            If oQ.Answers("Single Point Lock").InfoLinkToolTipMessage Is Nothing OrElse oQ.Answers("Single Point Lock").InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                sNewDefaultValue = "Single Point Lock"
                                                GoTo BypassSingleCheck
                                            End If
                                        End If
                                    End If
                                    If oQ.Answers("Single Point Prep") IsNot Nothing Then
                                        If oQ.Answers("Single Point Prep").Visible = True Then
                                            'tfs#166573
                                            If oQ.Answers("Single Point Prep").InfoLinkToolTipMessage Is Nothing OrElse oQ.Answers("Single Point Prep").InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                ' The last candidate needs no GoTo because
                                                ' BypassSingleCheck comes straight after it.
                                                sNewDefaultValue = "Single Point Prep"
                                            End If
                                        End If
                                    End If
' This label sits inside the Else branch, so a jump here goes on to BypassDualCheck and the blank
' check with no other assignments in between.
BypassSingleCheck:
                                End If
                            ElseIf sUnitSashMaterial = "Fiberglass" Or sUnitSashMaterial.Contains("Steel") Or CC_IsFSCExteriorDoor(SourceWindow) Then
                                'both Madison and Manistic will have Bore Options - (MadisonPrep) - (ManisticBoreOptions)
                                sNewDefaultValue = "No Lock - Display Bore Options"
                            End If
' Both sliding and non-sliding paths end here; the Windquest GoTo lands here directly.
BypassDualCheck:
                            ' Any path that chose nothing gets the Q&A-defaults string, so this
                            ' Case never passes a blank once its gate has passed. Examples are a
                            ' Windquest door with neither candidate available, or a non-sliding
                            ' door whose sash is neither fiberglass nor contains 'Steel' and that
                            ' is not an FSC exterior door.
                            If sNewDefaultValue = "" Then
                                sNewDefaultValue = "Use Q&A Default Values"
                            End If
                        End If
                        'Window Handle Type ***********************************************
                    Case "Window Handle Type"
                        ' Both branches assign the same string, so once the check passes, every
                        ' unit gets the Q&A-defaults string here.
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) = True Then
                            If CC_IsVistaLuxeAL(SourceWindow) Then
                                sNewDefaultValue = "Use Q&A Default Values"
                            Else
                                sNewDefaultValue = "Use Q&A Default Values"
                            End If
                        End If
                        'Door Handle Type *************************************************
                    Case "Door Handle Type"
                        ' First tier of the door handle rules. The second tier, with different
                        ' multi-slide rules, is tried only when this check fails.
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 1010) = True Then
                            'Default door handle type to Lever AND add LexingtonHW for ultra sliding door panel - CR#98112
                            If CC_IsMultiSlide(SourceWindow) = True Then
                                Dim sSelectedPocket As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Pocket")

                                'New Security Hardware Sizing being used for Door Lead Frames New Design, same CR#109663 released date April 18th 2019 For CR#95570
                                If (SourceWindow.SeriesName = "VistaLuxe Collection" And sSelectedPocket = "No Pocket(s)") = False Then
                                    ' Preference order: flush pull without keyed cylinder, lever
                                    ' without, flush with, the guts-only no-handle prep, then the
                                    ' plain no-handle prep. The first that exists, is Visible and
                                    ' is not restricted by the tooltip message wins and jumps to
                                    ' BypassMultiSlideCheck.
                                    If oQ.Answers("Flush Pull w/o Keyed Cylinder") IsNot Nothing Then
                                        If oQ.Answers("Flush Pull w/o Keyed Cylinder").Visible = True Then
                                            If oQ.Answers("Flush Pull w/o Keyed Cylinder").InfoLinkToolTipMessage Is Nothing OrElse oQ.Answers("Flush Pull w/o Keyed Cylinder").InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                sNewDefaultValue = "Flush Pull w/o Keyed Cylinder"
                                                GoTo BypassMultiSlideCheck
                                            End If
                                        End If
                                    End If
                                    If oQ.Answers("Lever w/o Keyed Cylinder") IsNot Nothing Then
                                        If oQ.Answers("Lever w/o Keyed Cylinder").Visible = True Then
                                            If oQ.Answers("Lever w/o Keyed Cylinder").InfoLinkToolTipMessage Is Nothing OrElse oQ.Answers("Lever w/o Keyed Cylinder").InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                sNewDefaultValue = "Lever w/o Keyed Cylinder"
                                                GoTo BypassMultiSlideCheck
                                            End If
                                        End If
                                    End If
                                    If oQ.Answers("Flush w/ Keyed Cylinder") IsNot Nothing Then
                                        If oQ.Answers("Flush w/ Keyed Cylinder").Visible = True Then
                                            If oQ.Answers("Flush w/ Keyed Cylinder").InfoLinkToolTipMessage Is Nothing OrElse oQ.Answers("Flush w/ Keyed Cylinder").InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                sNewDefaultValue = "Flush w/ Keyed Cylinder"
                                                GoTo BypassMultiSlideCheck
                                            End If
                                        End If
                                    End If
                                    If oQ.Answers("No Handle - Prep for Flush - Guts Only") IsNot Nothing Then
                                        If oQ.Answers("No Handle - Prep for Flush - Guts Only").Visible = True Then
                                            If oQ.Answers("No Handle - Prep for Flush - Guts Only").InfoLinkToolTipMessage Is Nothing OrElse oQ.Answers("No Handle - Prep for Flush - Guts Only").InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                sNewDefaultValue = "No Handle - Prep for Flush - Guts Only"
                                                GoTo BypassMultiSlideCheck
                                            End If
                                        End If
                                    End If
                                    If oQ.Answers("No Handle - Prep for Flush") IsNot Nothing Then
                                        If oQ.Answers("No Handle - Prep for Flush").Visible = True Then
                                            If oQ.Answers("No Handle - Prep for Flush").InfoLinkToolTipMessage Is Nothing OrElse oQ.Answers("No Handle - Prep for Flush").InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                ' Last candidate, so no jump is needed. If none
                                                ' qualify, the value stays blank and is replaced by
                                                ' the Q&A-defaults string after the label.
                                                sNewDefaultValue = "No Handle - Prep for Flush"
                                            End If
                                        End If
                                    End If
                                ElseIf SourceWindow.SeriesName = "VistaLuxe Collection" And sSelectedPocket = "No Pocket(s)" Then
                                    If oQ.Answers("Madison w/ Keyed Cylinder") IsNot Nothing Then
                                        If oQ.Answers("Madison w/ Keyed Cylinder").Visible = True Then
                                            If oQ.Answers("Madison w/ Keyed Cylinder").InfoLinkToolTipMessage Is Nothing OrElse oQ.Answers("Madison w/ Keyed Cylinder").InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                ' The only candidate for a VistaLuxe Collection unit
                                                ' with no pockets. If it doesn't qualify, the value
                                                ' becomes the Q&A-defaults string below.
                                                sNewDefaultValue = "Madison w/ Keyed Cylinder"
                                            End If
                                        End If
                                    End If
                                End If
' The label is inside the multi-slide branch, so reaching it skips the VistaLuxe and VistaLuxe AL
' tests that follow.
BypassMultiSlideCheck:
                            ElseIf CC_IsVistaLuxe(SourceWindow) Then
                                ' Non-multi-slide VistaLuxe units get 'Dallas'. VistaLuxe is
                                ' tested before VistaLuxe AL, so a unit passing both tests gets
                                ' 'Dallas'.
                                sNewDefaultValue = "Dallas"
                            ElseIf CC_IsVistaLuxeAL(SourceWindow) Then
                                sNewDefaultValue = "Use Q&A Default Values"
                            End If
                            ' Catches multi-slide units with no qualifying candidate and units
                            ' that are neither multi-slide nor VistaLuxe, giving them the
                            ' Q&A-defaults string.
                            If sNewDefaultValue = "" Then
                                sNewDefaultValue = "Use Q&A Default Values"
                            End If
                        ElseIf DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 216) = True Then
                            'Default door handle type to Lever AND add LexingtonHW for ultra sliding door panel - CR#98112
                            If CC_IsMultiSlide(SourceWindow) = True Then
                                'Security Hardware for Multi Sliding Within theis TempID Default value is Lever w/o Keyed Cylinder is answer : TFS # 148190 Null checking Earlier QA answers("Lever w/ Keyed Cylinder") IsNot Nothing but replacing with Lever w/o Keyed Cylinder

                                Dim sSelectedPocket As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Pocket")
                                ' In this tier only the three pocket answers listed enter the
                                ' candidate list, and it starts with the lever rather than the
                                ' flush pull. Example: 'Pocket on Left - OSV' with a visible,
                                ' unrestricted lever answer gets 'Lever w/o Keyed Cylinder'.
                                If sSelectedPocket = "Pocket on Both Sides" Or sSelectedPocket = "Pocket on Left - OSV" Or sSelectedPocket = "Pocket on Right - OSV" Then
                                    'New Security Hardware Sizing being used for Door Lead Frames New Design, same CR#109663 released date April 18th 2019 For CR#95570
                                    If oQ.Answers("Lever w/o Keyed Cylinder") IsNot Nothing Then
                                        If oQ.Answers("Lever w/o Keyed Cylinder").Visible = True Then
                                            If oQ.Answers("Lever w/o Keyed Cylinder").InfoLinkToolTipMessage Is Nothing OrElse oQ.Answers("Lever w/o Keyed Cylinder").InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                sNewDefaultValue = "Lever w/o Keyed Cylinder"
                                                GoTo BypassMultiSlideCheckFor2Pocket
                                            End If
                                        End If
                                    End If
                                    If oQ.Answers("Flush w/ Keyed Cylinder") IsNot Nothing Then
                                        If oQ.Answers("Flush w/ Keyed Cylinder").Visible = True Then
                                            If oQ.Answers("Flush w/ Keyed Cylinder").InfoLinkToolTipMessage Is Nothing OrElse oQ.Answers("Flush w/ Keyed Cylinder").InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                sNewDefaultValue = "Flush w/ Keyed Cylinder"
                                                GoTo BypassMultiSlideCheckFor2Pocket
                                            End If
                                        End If
                                    End If
                                    If oQ.Answers("No Handle - Prep for Flush - Guts Only") IsNot Nothing Then
                                        If oQ.Answers("No Handle - Prep for Flush - Guts Only").Visible = True Then
                                            If oQ.Answers("No Handle - Prep for Flush - Guts Only").InfoLinkToolTipMessage Is Nothing OrElse oQ.Answers("No Handle - Prep for Flush - Guts Only").InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                sNewDefaultValue = "No Handle - Prep for Flush - Guts Only"
                                                GoTo BypassMultiSlideCheckFor2Pocket
                                            End If
                                        End If
                                    End If
                                    If oQ.Answers("No Handle - Prep for Flush") IsNot Nothing Then
                                        If oQ.Answers("No Handle - Prep for Flush").Visible = True Then
                                            If oQ.Answers("No Handle - Prep for Flush").InfoLinkToolTipMessage Is Nothing OrElse oQ.Answers("No Handle - Prep for Flush").InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                ' Last pocketed candidate, so no jump is needed
                                                ' before the label.
                                                sNewDefaultValue = "No Handle - Prep for Flush"
                                            End If
                                        End If
                                    End If
                                ElseIf SourceWindow.SeriesName = "VistaLuxe Collection" Then
                                    ' Here any VistaLuxe Collection multi-slide unit whose pocket
                                    ' answer is not one of the three above tries the
                                    ' keyed-cylinder handle, not only 'No Pocket(s)'. Other series
                                    ' with other pocket answers stay blank until the check below.
                                    If oQ.Answers("Madison w/ Keyed Cylinder") IsNot Nothing Then
                                        If oQ.Answers("Madison w/ Keyed Cylinder").Visible = True Then
                                            If oQ.Answers("Madison w/ Keyed Cylinder").InfoLinkToolTipMessage Is Nothing OrElse oQ.Answers("Madison w/ Keyed Cylinder").InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                sNewDefaultValue = "Madison w/ Keyed Cylinder"
                                            End If
                                        End If
                                    End If
                                End If
' As in the first tier, the label sits inside the multi-slide branch, so a jump skips the
' VistaLuxe tests.
BypassMultiSlideCheckFor2Pocket:
                            ElseIf CC_IsVistaLuxe(SourceWindow) Then
                                sNewDefaultValue = "Dallas"
                            ElseIf CC_IsVistaLuxeAL(SourceWindow) Then
                                sNewDefaultValue = "Use Q&A Default Values"
                            End If
                            ' Gives the Q&A-defaults string to any unit the branches above left
                            ' blank in this tier.
                            If sNewDefaultValue = "" Then
                                sNewDefaultValue = "Use Q&A Default Values"
                            End If
                        End If
                        'With Head and Sill Track *****************************************
                    Case "With Head and Sill Track"
                        ' This Case has no second tier or numeric argument.
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow) = True Then
                            Dim sUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")

                            ' Exact match: only 'Sash Only' gets 'No'. Every other unit type,
                            ' blank included, gets the Q&A-defaults string.
                            If sUnitType = "Sash Only" Then
                                sNewDefaultValue = "No"
                            Else
                                sNewDefaultValue = "Use Q&A Default Values"
                            End If
                        End If
                    Case "Top Flush Bolts"
                        ' Non-folding units get a fixed 6" bolt. Folding units are sized from
                        ' their stiles below.
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 297) = True Then 'CR#109452
                            If CC_IsFoldingDoorOrWindow(SourceWindow) Then 'CR#102641 change to folding door
                                'CR#798 we want to base the dynamic default on the model and the frame height of the interior door. 08-02-18
                                'CR#98235 change bolt based on color - See spreadsheet ly 022816
                                If CC_RunQASizedBasedFiltering(SourceWindow) Then 'Making sure unit has stiles first.  This dynamic default has subunits as a requirement.
                                    ' Folding units are sized only when
                                    ' CC_RunQASizedBasedFiltering returns True; otherwise they
                                    ' stay blank. The stile locks color matters only for the
                                    ' tallest height bracket.
                                    Dim sStileLocksColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Stile Locks Color") 'Bright Brass is right now the default for all at category got moved to Chrome and others 1014946 TFS
                                    ' Only stile-type subunits are collected, and only the first
                                    ' one's height is used as the frame height.
                                    Dim subunitCol As WindowList = SourceWindow.SubUnits.GetByType(SubUnitTypes.Stile)
                                    If subunitCol.Count > 0 Then 'The collection is empty if there are no interior doors.
                                        Dim dFrameHeight As Single = subunitCol(0).Height
                                        ' Brackets: up to and including 82 gives 7 31/64", below
                                        ' 96 gives 17 23/32", below 102 gives 23 5/8", and 102 or
                                        ' more depends on color. Example: a height of exactly 96
                                        ' skips the second bracket and gets 23 5/8". A height of
                                        ' 110 with 'Chrome' locks gets 23 5/8"; with any other
                                        ' color it gets 39 3/8".
                                        If dFrameHeight <= 82 Then
                                            sNewDefaultValue = "7 31/64"""
                                        ElseIf dFrameHeight < 96 Then
                                            sNewDefaultValue = "17 23/32"""
                                        ElseIf dFrameHeight < 102 Then
                                            sNewDefaultValue = "23 5/8"""
                                        Else
                                            ' Exact comparisons: only 'Bright Brass' or 'Chrome'
                                            ' keep the shorter bolt on the tallest frames. A blank
                                            ' color gets 39 3/8".
                                            If sStileLocksColor = "Bright Brass" Or sStileLocksColor = "Chrome" Then
                                                sNewDefaultValue = "23 5/8"""
                                            Else
                                                sNewDefaultValue = "39 3/8"""
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                sNewDefaultValue = "6"""
                            End If
                        End If
                        'Bottom Flush Bolts *****************************************
                    Case "Bottom Flush Bolts"
                        'CR#798 we want to to base the dynamic default on the model and the frame height of the interior door. 08-02-18
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 1001) Then
                            ' Unlike the top bolts, the bottom bolts on folding units get a fixed
                            ' 7 31/64" with no stile or height check.
                            If CC_IsFoldingDoorOrWindow(SourceWindow) Then 'CR#102641 change to folding door
                                sNewDefaultValue = "7 31/64"""
                            Else
                                sNewDefaultValue = "6"""
                            End If
                        End If
                    Case "Flush Bolts Color"
                        'Flush Bolts Color CR#107406 removed SBR and added check for door then cold go to next Bug #117644-To change default from Solid Brass to blank for all products except DBD.
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 167) = True Then
                            ' Interior doors stay blank; every other unit that passes the check
                            ' gets 'Solid Brass'.
                            If CC_IsInteriorDoor(SourceWindow) = False Then
                                sNewDefaultValue = "Solid Brass"
                            End If
                        End If
                        'jambliner*****************************************
                    Case "Jambliner"
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 1027) Then
                            Dim sUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
                            Dim sUnitModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
                            ' Sash Only is tested before the model, so a Sash Only Sterling unit
                            ' gets 'No Jambliner'. Comparisons are exact, so 'XL Sterling' has to
                            ' be listed separately.
                            If sUnitType = "Sash Only" Then
                                sNewDefaultValue = "No Jambliner"
                            ElseIf (sUnitModel = "Sterling" Or sUnitModel = "XL Sterling") Then 'XL Design for CR#98223 17.1 Build
                                sNewDefaultValue = "Black"
                            Else
                                sNewDefaultValue = "Use Q&A Default Values"
                            End If
                        ElseIf DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 173) Then
                            ' The second tier keeps only the Sash Only rule. Sterling models get
                            ' the Q&A-defaults string here.
                            Dim sUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
                            If sUnitType = "Sash Only" Then
                                sNewDefaultValue = "No Jambliner"
                            Else
                                sNewDefaultValue = "Use Q&A Default Values"
                            End If
                        End If
                        'Door Strike Color **************************************
                    Case "Door Strike Color"
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 246) = True Then
                            Dim sHardwareColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color")
                            ' Maps the Hardware Color answer onto a strike color. Several PVD and
                            ' solid-metal finishes become 'Stainless Steel', and any unlisted
                            ' color, blank included, falls to 'Bright Brass'.
                            Select Case sHardwareColor
                                Case "Rustic Umber", "Dark Bronze - Solid Bronze", "Dark Oil Rubbed - Solid Brass"
                                    sNewDefaultValue = "Rustic Umber"
                                Case "Satin Nickel - PVD", "Antique Nickel - PVD", "Chrome - PVD", "Dull (Brushed) Chrome - PVD", "White Bronze - Solid Bronze", "Satin Nickel - Solid Brass", "Polished Chrome - Solid Brass"
                                    sNewDefaultValue = "Stainless Steel"
                                Case "Oil Rubbed"
                                    sNewDefaultValue = "Rustic Umber"
                                Case "Smoky Gray - PVD"
                                    sNewDefaultValue = "Smoky Gray"
                                ' Example: 'Flat Black - Solid Brass' and 'Matte Black/Brushed
                                ' Gold' both become 'Matte Black' in this tier.
                                Case "Matte Black", "Black", "Matte Black/Brushed Gold", "Matte Black - Solid Bronze", "Flat Black - Solid Brass" 'Dark bronze to flat Black 'ticket 117122 TFS NewDesign
                                    sNewDefaultValue = "Matte Black"
                                Case "Antique Brass"
                                    sNewDefaultValue = "Antique Brass"
                                    'Bright Brass for Siteline so ticket #1006 TFS Reopen 03/28/2018
                                Case Else
                                    sNewDefaultValue = "Bright Brass"
                            End Select
                        ElseIf DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 173) Then
                            Dim sHardwareColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color")
                            ' In this tier 'Matte Black' and 'Black' map to 'Rustic Umber' rather
                            ' than 'Matte Black'. The solid-brass and solid-bronze names are not
                            ' listed, so they fall to 'Bright Brass'.
                            Select Case sHardwareColor
                                Case "Rustic Umber", "Matte Black", "Black"
                                    sNewDefaultValue = "Rustic Umber"
                                Case "Satin Nickel - PVD", "Antique Nickel - PVD", "Chrome - PVD", "Dull (Brushed) Chrome - PVD"
                                    sNewDefaultValue = "Stainless Steel"
                                Case "Oil Rubbed"
                                    sNewDefaultValue = "Rustic Umber"
                                Case "Smoky Gray - PVD"
                                    sNewDefaultValue = "Smoky Gray"
                                Case Else
                                    sNewDefaultValue = "Bright Brass"
                            End Select
                        End If

                        'Check Rail Lock Color/Prep *****************************
                    Case "Check Rail Lock Color/Prep"
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow) = True Then
                            'CR#107596 Dynamic defaulting for check rail lock color based on selection for cylinder color
                            'CR#126811 Remove color dynamic default for checkrail lock color. Antique raised hampton for all
                            Dim sCylinderColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hoppe Lock Color")
                            ' The model answer limits the rule to one model; every other model
                            ' leaves this value blank.
                            Dim sModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
                            If sModel = "Majesta" Then 'Needs to be just for majesta - CR#126811 - 12-13-16
                                ' The lock color answer is copied as it stands, so a blank lock
                                ' color also gives a blank value.
                                sNewDefaultValue = sCylinderColor
                            End If
                        End If
                        'Sash Lift Handle Color *****************************
                    Case "Sash Lift Handle Color"
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow) = True Then 'CR#105968 #xs.146.11.010
                            Dim sSashLiftHandleColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color")
                            Dim sSashLiftHandleVLColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hoppe Lock Color")
                            Dim sModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")

                            ' Example: 'Dull (Brushed) Chrome' becomes 'Satin Nickel'. 'Oil
                            ' Rubbed' or a blank hardware color is copied across unchanged.
                            Select Case sSashLiftHandleColor
                                Case "Chrome", "Dull (Brushed) Chrome"
                                    sNewDefaultValue = "Satin Nickel"
                                Case Else
                                    sNewDefaultValue = sSashLiftHandleColor
                            End Select

                            ' This override runs after the Select Case, so for this model the lock
                            ' color answer replaces whatever the mapping produced.
                            If sModel = "Majesta" Then 'Needs to be just for majesta - CR#126811 - 12-13-16
                                sNewDefaultValue = sSashLiftHandleVLColor
                            End If

                        End If
                        'Sash Lift Handle Quantity ******************************
                    Case "Sash Lift Handle Quantity"
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow) = True Then
                            Dim sBottomSahses As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Bottom Sash Lift Handle(s)")

                            ' Uses the whole unit's Width, not the glass. Example: a width of 38
                            ' gives two per sash whatever the style. A width of exactly 37.5 or 30
                            ' with 'Square Style' gives one. A width of 30 with any other
                            ' non-curved style, blank included, stays blank.
                            If SourceWindow.Width > 37.5 Or (sBottomSahses = "Curved Style") Then
                                sNewDefaultValue = "2 Per Bottom Sash"
                            ElseIf (sBottomSahses = "Square Style" Or sBottomSahses = "Traditional Style") Then
                                sNewDefaultValue = "1 Per Bottom Sash"
                            End If
                            'Remains unanswered
                        End If
                        'Handle Color *****************************************
                    Case "Handle Color"
                        'Hinge Cover Color *************************************
                    Case "Hinge Cover Color"
                        'Auxiliary Security Lock *******************************
                    Case "Auxiliary Security Lock"
                        'Hardware Color *****************************************
                    Case "Hardware Color"
                        'Apply Hardware
                    Case "Apply Hardware"
                        ' The four Cases just above have empty bodies, so those questions reach
                        ' the final call with a blank value. Here only VistaLuxe units with Unit
                        ' Type 'Sash Only' get 'No'; everything else stays blank.
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow) = True Then
                            Dim sUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")

                            If CC_IsVistaLuxe(SourceWindow) And sUnitType = "Sash Only" Then
                                sNewDefaultValue = "No"
                            End If
                        End If
                        'Door Escutcheon Plate *******************************
                    Case "Door Escutcheon Plate"
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow) = True Then
                            ' Non-multi-slide units stay blank. Multi-slide units get 'Arch Top'
                            ' when VistaLuxe and the Q&A-defaults string otherwise.
                            If CC_IsMultiSlide(SourceWindow) = True Then
                                If CC_IsVistaLuxe(SourceWindow) = True Then
                                    sNewDefaultValue = "Arch Top"
                                Else
                                    sNewDefaultValue = "Use Q&A Default Values"
                                End If
                            End If
                        End If
                        'Finger Pull *********************************************
                    Case "Finger Pull", "Finger Pull - Primary Panel"
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 491) Then
                            ' This Case serves both 'Finger Pull' and 'Finger Pull - Primary
                            ' Panel'. Lift-and-slide units copy the Hardware Color answer as the
                            ' pull value, blank included.
                            If CC_IsLiftandSlide(SourceWindow) Then
                                '26369-Vista Luxe 9 Getting handles color as phantom brass not matched with paint color
                                Dim sPPHandle As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware Color")
                                Dim sSPHandle As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color")
                                sNewDefaultValue = sSPHandle
                            Else
                                sNewDefaultValue = "Use Q&A Default Values"
                            End If
                        End If
                        'Finger Pull - Secondary Panel***************************
                    Case "Finger Pull - Secondary Panel"
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 491) Then
                            If CC_IsLiftandSlide(SourceWindow) Then
                                '26369-Vista Luxe 9 Getting handles color as phantom brass not matched with paint color
                                Dim sSPHandle As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Finger Pull - Primary Panel")
                                sNewDefaultValue = sSPHandle
                            Else
                                sNewDefaultValue = "Use Q&A Default Values"
                            End If
                        End If
                        'Backset ***********************************************
                    Case "Backset"
                        ' Only the zero-argument allowance is checked. The widths and flags below
                        ' start at zero and False for each call.
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) = True Then
                            'VistaLuxe sliding door lock position Ver 01.13.00 Nov-21-2017 Tfs#100485
                            Dim dLeftStileWidth As Single = 0
                            Dim dRightStileWidth As Single = 0
                            Dim b3inLeft As Boolean = False
                            Dim b3inRight As Boolean = False
                            ' Scans every dimension of each 'Left Stile' subunit. A dimension
                            ' named 'Left Stile Width' or 'Stile Width' sets dLeftStileWidth, and
                            ' a later match overwrites an earlier one, across stiles too.
                            For Each oStile As Window In CommonConstants.FindSubUnits(SourceWindow, "Left Stile")
                                For Each oDimension As Dimension In oStile.Dimensions
                                    If oDimension.DisplayName = "Left Stile Width" Or oDimension.DisplayName = "Stile Width" Then
                                        dLeftStileWidth = oDimension.Value
                                    End If
                                    ' The 3" flag can rise only after a positive width has been
                                    ' read. A 3"-answered dimension scanned before any width in
                                    ' this subunit list is missed, unless an earlier stile already
                                    ' set the width. Any dimension's CurrentAnswer is tested, not
                                    ' only the width's.
                                    If dLeftStileWidth > 0 AndAlso oDimension.DisplayName IsNot Nothing AndAlso oDimension.CurrentAnswer IsNot Nothing AndAlso oDimension.CurrentAnswer.DisplayName.Contains("3""") Then
                                        b3inLeft = True
                                    End If
                                Next
                            Next
                            ' Mirrors the left-stile scan for 'Right Stile' subunits, with its own
                            ' width and flag.
                            For Each oStile As Window In CommonConstants.FindSubUnits(SourceWindow, "Right Stile")
                                For Each oDimension As Dimension In oStile.Dimensions
                                    If oDimension.DisplayName = "Right Stile Width" Or oDimension.DisplayName = "Stile Width" Then
                                        dRightStileWidth = oDimension.Value
                                    End If
                                    If dRightStileWidth > 0 AndAlso oDimension.DisplayName IsNot Nothing AndAlso oDimension.CurrentAnswer IsNot Nothing AndAlso oDimension.CurrentAnswer.DisplayName.Contains("3""") Then
                                        b3inRight = True
                                    End If
                                Next
                            Next
                            ' '45 mm' is set only when neither side found a 3" answer; a 3" stile
                            ' on either side leaves the value blank. With no stile subunits at
                            ' all, both flags stay False and '45 mm' is set.
                            If (b3inLeft Or b3inRight) = False Then
                                sNewDefaultValue = "45 mm"
                            End If
                        End If
                        'Hinge Type ********************************************
                    Case "Hinge Type"
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                            Dim sUnitSashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material")

                            ' Exact match, so only 'Fiberglass' gets the residential grade hinge.
                            ' The Door Hardware Case, by contrast, also accepts materials
                            ' containing 'Steel'.
                            If sUnitSashMaterial = "Fiberglass" Then
                                sNewDefaultValue = "4"" x 4"" Residential Grade"
                            Else
                                sNewDefaultValue = "Use Q&A Default Values"
                            End If
                        End If
                        'Class 5 Balance ***************************************
                    Case "Class 5 Balance"
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                            ' Needs exactly two glass items and a True result from size-based
                            ' filtering; otherwise the value stays blank.
                            If SourceWindow.glass.Count = 2 Then
                                If CC_RunQASizedBasedFiltering(SourceWindow) Then
                                    ' Width comes from the first glass only and is paired with
                                    ' both heights. Dividing by 144 turns square inches into
                                    ' square feet. Example: width 36 with heights 60 and 20 gives
                                    ' 36*60/144 = 15 > 12, so 'Yes'. Width 30 with heights 40 and
                                    ' 40 gives about 8.33 square feet and no side over 40, so the
                                    ' Q&A-defaults string.
                                    Dim sWidth As Single = SourceWindow.glass.Item(0).Width
                                    Dim sHeight1 As Single = SourceWindow.glass.Item(0).Height
                                    Dim sHeight2 As Single = SourceWindow.glass.Item(1).Height
                                    'Satisfied if either glass is over 40 in both ways or greater than 12 sq ft
                                    If (sWidth > 40 And sHeight1 > 40) Or (sWidth > 40 And sHeight2 > 40) Or (sWidth * sHeight1 / 144 > 12) Or (sWidth * sHeight2 / 144 > 12) Then
                                        sNewDefaultValue = "Yes"
                                    Else
                                        sNewDefaultValue = "Use Q&A Default Values"
                                    End If
                                End If
                            End If
                        End If
                        'Amount of Check Rail Locks ****************************
                    Case "Amount of Check Rail Locks"
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                            Dim sModel As String
                            Dim dWidth As Single
                            ' The model is read before the glass checks, so the lookup runs even
                            ' when the glass count or filtering ends the Case early.
                            sModel = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
                            If SourceWindow.glass.Count = 2 Then
                                If CC_RunQASizedBasedFiltering(SourceWindow) Then
                                    dWidth = SourceWindow.glass.Item(0).Width
                                    ' Example: two lites with the first 30 wide and the
                                    ' 'Traditional' model give '1'. A width of 34, or any other
                                    ' model, leaves the value blank.
                                    If dWidth <= 32 And sModel = "Traditional" Then
                                        sNewDefaultValue = "1"
                                    End If
                                End If
                            End If
                        End If
                        'Ogee Lugs *********************************************
                    Case "Ogee Lugs"
                        If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                            Dim sModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
                            ' Contains catches any model naming Sterling, for example 'XL
                            ' Sterling'. sNewDefaultValue is still blank here because no other
                            ' Case ran, so the inner test passes and 'No' is set.
                            If sModel.Contains("Sterling") Then
                                If sNewDefaultValue = "" Then sNewDefaultValue = "No"
                            End If
                        End If
                End Select
                ' Called for every question that passed the window and answered-by-valid gate,
                ' whichever Case ran. The value passed may be a specific answer, the Q&A-defaults
                ' string, a copied answer, or blank when no branch assigned one.
                DynamicDefaulting_SetDynamicDefault(oQ, sNewDefaultValue)
            End If
        End If
    End Sub

#End Region

End Class
