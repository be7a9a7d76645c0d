Imports WeltaRia

Partial Public Class WindowDimensionLogic
    Inherits NonCS_DimensionLogic

#Region "Sash Split Dimension Logic"
    Public Overrides Sub SashSplitDimensionLogic(ByVal SourceWindowset As AWindowset, ByVal SourceWindow As AWindow)
        '---69341
        '---Set the Lower Glass Height Dimension so that is it not visible.  
        '---This is leftover from the initial Inline Fixes to get SOLNEVO-4600 working.
        Dim TempLowerGlassHeightD As Dimension = SourceWindow.Dimensions("Lower Glass Height")
        ' Lower Glass Height is hidden first and shown again only in the strip branch below, when
        ' no Sash Split value exists.
        If Not TempLowerGlassHeightD Is Nothing Then
            TempLowerGlassHeightD.Visible = False
        End If


        ' For these strip products the base sash split logic is skipped. Only the renamed "Custom
        ' Sash Split" (Bottom Glass Percentage) is handled here.
        If SourceWindow.ProductType = ProductTypes.s34Strip Or SourceWindow.ProductType = ProductTypes.s34StripCV Then
            '---we do not need to call the base sash split logic because this is done by drid for the unit sash split(lower & upper glass).  But we do need to take
            '---care of the renamed Sash Split dimension -> Bottom Glass Percentage

            'If we have not been set by the drid then we need to use the unit sash split value from gd
            '   unit sash split - This value is in % and represents that lower glass
            If Not SourceWindow.Dimensions("Custom Sash Split") Is Nothing Then
                If Not SourceWindow.Dimensions("Sash Split") Is Nothing Then
                    ' A positive Sash Split is a fraction, so it is copied into Custom Sash Split
                    ' as a percentage (0.25 becomes 25) and hidden.
                    If SourceWindow.Dimensions("Sash Split").Value > 0 Then
                        'set the current Custom Sash Split value based on the value in the old regular Sash Split field
                        SourceWindow.Dimensions("Custom Sash Split").Value = SourceWindow.Dimensions("Sash Split").Value * 100
                        SourceWindow.Dimensions("Custom Sash Split").Visible = False
                    Else
                        ' With no Sash Split value, the user enters Bottom Glass Percentage
                        ' directly, and Lower Glass Height is shown again.
                        SourceWindow.Dimensions("Custom Sash Split").Visible = True
                        'unit sash split - This value is in % and represents that lower glass
                        If Not TempLowerGlassHeightD Is Nothing Then
                            TempLowerGlassHeightD.Visible = True
                        End If
                    End If
                    SourceWindow.Dimensions("Custom Sash Split").DisplayName = "Bottom Glass Percentage"

                    'set the Sash Split to be visible so DRID 2113 is not fired
                    SourceWindow.Dimensions("Sash Split").Visible = True
                End If
            End If
        ElseIf Not CSSharedFunctions.CC_IsSlidingDoor(SourceWindow) Then
            ' Sliding doors skip the base logic and get their split from the door branches below.
            Call MyBase.SashSplitDimensionLogic(SourceWindowset, SourceWindow)
        End If

        ' The model back-end value selects the "Replacement", "Royal" and "Glastra" variants
        ' below.
        Dim SlidingTypeS As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)

        'Begin DRID 6201
        '----------------------------------------------------------------------------------------------------------------------------------
        'Default the Sash Split to (width/4)/ ((width / 4)*2)
        'This will result in a distribution x as the main sash and y as the other 3 sashes for a 4 sash*slider
        'Window x y y y
        '
        '----------------------------------------------------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '2/14/2012 - Do not default the Sash in V = Max(0.1154166667, 0.8W + 2.0406666668(FB) - 3.7066666667) Replacement Window 3 1/4 Forgent 2.0 and
        ' V = Max(0.1154166667, 0.8W + 1.59625(FB) - 4.641875) Replacement Window 3 1/4 Forgent 1.0



        'Begin check for Triple Slider or Triple Picture Slider in IF statement
        If (CSSharedFunctions.CC_IsVinyl(SourceWindow) And (CSSharedFunctions.CC_IsTripleSlider(SourceWindow) _
        Or CSSharedFunctions.CC_IsPictureSlider(SourceWindow))) _
        Or CSSharedFunctions.CC_IsForgentTripleSlidingWindow(SourceWindow) Then

            ' Every triple and picture branch defaults the split only while it is below 0.3333, so
            ' a value of a third or more is kept. Forgent triple sliding windows are tested first
            ' because they enter this block whether or not they are vinyl.
            If CSSharedFunctions.CC_IsForgentTripleSlidingWindow(SourceWindow) And SourceWindow.Dimensions("Sash Split").Value < (0.3333) Then
                If CSSharedFunctions.CC_IsForgent2_0(SourceWindow) Then
                    SourceWindow.Dimensions("Sash Split").Value = (((SourceWindow.Width / 4) - 2.4375) / _
                                                                 ((((SourceWindow.Width / 4) - 2.4375) * 2) + ((SourceWindow.Width / 2) - 4.890625)))

                Else
                    SourceWindow.Dimensions("Sash Split").Value = (((SourceWindow.Width / 4) - 2.46875) / _
                                                                 ((((SourceWindow.Width / 4) - 2.46875) * 2) + ((SourceWindow.Width / 2) - 4.90625)))

                End If


            ElseIf CSSharedFunctions.CC_IsTripleSlider(SourceWindow) And (Not SlidingTypeS = "Replacement : 3 1/4"" Frame") And _
                   SourceWindow.Dimensions("Sash Split").Value < (0.3333) Then

                SourceWindow.Dimensions("Sash Split").Value = (((SourceWindow.Width / 4) - 2.5625) / _
                                                             ((((SourceWindow.Width / 4) - 2.5625) * 2) + ((SourceWindow.Width / 2) - 0.3125)))


            ElseIf CSSharedFunctions.CC_IsTripleSlider(SourceWindow) And (SlidingTypeS = "Replacement : 3 1/4"" Frame") And _
                SourceWindow.Dimensions("Sash Split").Value < (0.3333) Then

                SourceWindow.Dimensions("Sash Split").Value = (((SourceWindow.Width / 4) - 1.78125) / _
                                                             ((((SourceWindow.Width / 4) - 1.78125) * 2) + ((SourceWindow.Width / 2) - 3.5625)))

            ElseIf CSSharedFunctions.CC_IsPictureSlider(SourceWindow) And SourceWindow.Dimensions("Sash Split").Value < (0.3333) Then

                SourceWindow.Dimensions("Sash Split").Value = (((SourceWindow.Width / 4) - 2.625) / _
                                                             ((((SourceWindow.Width / 4) - 2.625) * 2) + ((SourceWindow.Width / 2) - 0.6875)))

            End If
            'End check for Triple Slider or Triple Picture Slider in IF statement

            'Begin check for Triple Sliding in IF statement
        ElseIf CSSharedFunctions.CC_IsTripleSliding(SourceWindow) Then

            ' This is reached only when the vinyl triple, picture slider and Forgent triple cases
            ' above did not apply.
            If SourceWindow.Dimensions("Sash Split").Value < (0.3333) Then

                SourceWindow.Dimensions("Sash Split").Value = (((SourceWindow.Width / 4) - 3.09375) / _
                                                             ((((SourceWindow.Width / 4) - 3.09375) * 2) + ((SourceWindow.Width / 2) - 1.1875)))

            End If
            'End check for Triple Sliding in IF statement

            'Begin check for Triple Slider in IF statement
        ElseIf CSSharedFunctions.CC_IsTripleSlider(SourceWindow) And Not CSSharedFunctions.CC_IsVinyl(SourceWindow) Then

            '4/24/2012 - SOLNEVO-4670: If the user selects a Call Width in
            '   this section of code, the Sash Split dimension should be defaulted.
            '   The value is determined by the Call Width dimension.
            '       The Call Width dimension has the format similar of: ##-Precut##-1/8"
            '       The selected value of the Call Width dimension is in e.g: 14-Precut
            '   The GUI restriction this initiates is that once this is defaulted AND the width changes AND the 
            '       Call Width dimension is left as is, the sash split is not defaulted.
            '   This behavior is accepted since the Call Width was selected and not defaulted originally.
            '   So, if the user needs to default the sash split, they
            '       can just reselect the same Call Width value from the Call Width dimension to default the sash split.

            If SourceWindow.Dimensions("Sash Split").Value < 0.3333 Then

                ' Stays False when Call Width is missing, hidden, unanswered or "Custom". In that
                ' case the width-based default is used instead.
                Dim IsCallWidthVisibleAndValid As Boolean = False


                Dim SelectedCallWidth As String = ""
                If Not SourceWindow.Dimensions("Call Width") Is Nothing Then
                    ' And and AndAlso share one precedence level and run left to right.
                    ' DisplayName is therefore read only after the null and visibility checks both
                    ' pass.
                    If Not SourceWindow.Dimensions("Call Width").CurrentAnswer Is Nothing And _
                       SourceWindow.Dimensions("Call Width").Visible = True AndAlso _
                       Not (SourceWindow.Dimensions("Call Width").CurrentAnswer.DisplayName = "Custom") Then

                        IsCallWidthVisibleAndValid = True
                        SelectedCallWidth = SourceWindow.Dimensions("Call Width").CurrentAnswer.DisplayName

                    End If
                End If


                'If the Call Width dimension is visible and != "Custom", then use the CAlled Width to calculate the Sash Split 
                'else (the Call Width is not visible or the call width dimension is = "Custom"), default the Sash Split as normal.
                If IsCallWidthVisibleAndValid And SelectedCallWidth.Length > 2 Then
                    Dim CalledWidthValue As Single = 0.0F
                    If IsNumeric(SelectedCallWidth.Substring(0, 2)) = True Then
                        CalledWidthValue = SelectedCallWidth.Substring(0, 2)
                    End If


                    Dim MovingProductWidth As Single = SourceWindow.Width - 7.75F - (CalledWidthValue * 2)
                    If SlidingTypeS = "Royal" Then
                        MovingProductWidth = SourceWindow.Width - 8 - (CalledWidthValue * 2)
                    End If
                    ' The doubled call width is subtracted and added back, so the split is
                    ' CalledWidthValue / (Width - 7.75), or Width - 8 for "Royal". Example:
                    ' "14-Precut" at Width 60 gives 14 / 52.25, about 0.268.
                    Dim FullSizeWidth As Single = MovingProductWidth + (CalledWidthValue * 2)
                    Dim SashSplitValue As Single = CalledWidthValue / FullSizeWidth

                    SourceWindow.Dimensions("Sash Split").Value = SashSplitValue

                Else    'end sash split defaulting from the called width.

                    'If we get here then either:
                    '   The called width is not visible
                    '   The called width is visible but is equal to "Custom"
                    '   The called width is too short to hold a width value

                    'Now when then default the Sash Split as normal.
                    SourceWindow.Dimensions("Sash Split").Value = (((SourceWindow.Width / 4) - 1.875) / _
                                                                 ((((SourceWindow.Width / 4) - 1.875) * 2) + ((SourceWindow.Width / 2) - 4)))

                End If
            End If 'end sash split defaulting.

            'End check for Triple Slider in IF statement
        ElseIf CSSharedFunctions.CC_IsSlidingDoor(SourceWindow) And Not CSSharedFunctions.CC_IsVinyl(SourceWindow) And Not CSSharedFunctions.IsStileAndRailOverlapProduct(SourceWindow) Then
            Dim hingingCurrentBEValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)
            ' Custom Sash Split is set as a width here, not a ratio. Example: Width 72 gives 18
            ' for AFA and 24 otherwise.
            If hingingCurrentBEValue = "AFA" Then
                '---AFA Hinging is typically just called a Sliding Door.  The sash split should be 50% 
                'dfor a 2 sash narrow/narrow configuration if not AFA the use the config with a wide and two narrow sashes
                SourceWindow.Dimensions("Custom Sash Split").Value = (SourceWindow.Width / 4)
            Else
                SourceWindow.Dimensions("Custom Sash Split").Value = (SourceWindow.Width / 3)
            End If
        ElseIf CSSharedFunctions.CC_IsSlidingDoor(SourceWindow) And SlidingTypeS = "Complementary Forgent - Glastra" Then
            If Not SourceWindow.Dimensions("Custom Sash Split") Is Nothing Then
                ' Only the "Complementary Forgent - Glastra" model gets -1 here. Other vinyl or
                ' overlap sliding doors keep their current Custom Sash Split.
                SourceWindow.Dimensions("Custom Sash Split").Value = -1
            End If
        End If  'End Begin check for Triple Slider in IF statement

    End Sub
#End Region

#Region "Frame & Call Sizes"

    ''' <summary>
    ''' Frame size = call size + add-on to standard. A call size of 0 or less, such as -1 for hidden
    ''' or -98 for NA, leaves the frame size unchanged.
    ''' </summary>
    Protected Overrides Sub SyncCallSizeToFrameSize(ByVal SourceWindow As AWindow)
        Dim radiusModified As Boolean = False
        Dim CallWidth As Dimension = SourceWindow.Dimensions("Call Width")
        Dim CallHeight As Dimension = SourceWindow.Dimensions("Call Height")
        Dim FrameWidth As Dimension
        Dim FrameHeight As Dimension
        Dim FrameWidthAddOnToStandardForDimensionings,
            FrameHeightAddOnToStandardForDimensionings As Single
        Call GetFrameWidthHeightAddonToStandard(SourceWindow, FrameWidthAddOnToStandardForDimensionings, FrameHeightAddOnToStandardForDimensionings)

        'BEGINFIX SOLNEVO-12707
        'ANGLE WINDOWS ANSWER LIST FOR CALL SIZES WERE DEACTIVATED SO, IF CALL WIDTH AND/OR CALL HEIGHT ARE -1 IT MEANS
        'THAT IS NOT VISIBLE. THIS SHOPULD IGNORE THAT CASE. ON THE OTHER HAND, IF CALL WIDTH/HEIGHT IS -98 IT MEANS NA
        'AND FRAME WIDTH/HEIGHT SHOULD BE SET TO -98 ALSO.
        If Not CallWidth Is Nothing AndAlso CallWidth.Value > 0 Then 'SOLNEVO-12707 CODE CHANGED FROM: If Not CallWidth Is Nothing Then
            FrameWidth = SourceWindow.Dimensions("Frame Width")
            If Not FrameWidth Is Nothing Then

                Dim NewFrameWidth As Single = CallWidth.Value + FrameWidthAddOnToStandardForDimensionings
                ' radiusModified accumulates over width, height and the half-round overrides, so
                ' the drawing is regenerated at most once, at the end.
                radiusModified = (radiusModified) Or _
                                 (Not (NewFrameWidth = FrameWidth.Value))
                FrameWidth.Value = NewFrameWidth

                'begin fix SOLNEVO-12044
                If CC_IsFoldingDoorOrWindow(SourceWindow) Or _
                        CC_IsMultiSlide(SourceWindow) Then
                    ' Folding and multi-slide units pass the frame width as both arguments to
                    ' refresh the individual panel dimensions before the stile and rail update.
                    BeforeWindowDimensionChangeLogic_IndividualPanelDimension(FrameWidth, FrameWidth, SourceWindow)
                    UpdateStileAndRailPanelDimensions(SourceWindow)
                Else
                    UpdateStileAndRailPanelDimensions(SourceWindow)
                End If

            End If
            'ENDFIX SOLNEVO-12707 CODE CHANGE ABOVE FROM: If Not CallWidth Is Nothing Then
        End If
        If Not CallHeight Is Nothing AndAlso CallHeight.Value > 0 Then
            FrameHeight = SourceWindow.Dimensions("Frame Height")
            If Not FrameHeight Is Nothing Then

                Dim NewFrameHeight As Single = CallHeight.Value + FrameHeightAddOnToStandardForDimensionings
                radiusModified = (radiusModified) Or _
                                 (Not (NewFrameHeight = FrameHeight.Value))

                FrameHeight.Value = NewFrameHeight

                'begin fix SOLNEVO-12044
                If CC_IsFoldingDoorOrWindow(SourceWindow) Or _
                        CC_IsMultiSlide(SourceWindow) Then
                    BeforeWindowDimensionChangeLogic_IndividualPanelDimension(FrameHeight, FrameHeight, SourceWindow)
                    UpdateStileAndRailPanelDimensions(SourceWindow)
                Else
                    UpdateStileAndRailPanelDimensions(SourceWindow)
                End If
            End If
        End If

        'TYPICAL WOOD OR VINYL HALF ROUND? (THINK EARLY STATOR AND/OR INDITOR) SOLNEVO-11370
        Call SetNominalSize(SourceWindow)

        If Not CallHeight Is Nothing AndAlso Not CallHeight.CurrentAnswer Is Nothing Then
            If CallHeight.CurrentAnswer.BackendName = "Standard Vinyl True RO Half Round1" Then
                FrameHeight = SourceWindow.Dimensions("Frame Height")
                If Not FrameHeight Is Nothing Then
                    ' The half-round height comes from the width, not the call height. Example:
                    ' Width 48 gives 23.75.
                    Dim NewFrameHeight As Single = SourceWindow.Width / 2 - 0.25F
                    radiusModified = (radiusModified) Or _
                                     (Not (NewFrameHeight = FrameHeight.Value))
                    FrameHeight.Value = NewFrameHeight
                End If
            ElseIf CallHeight.CurrentAnswer.BackendName = "True Box Size Half Round2" Then
                FrameHeight = SourceWindow.Dimensions("Frame Height")
                If Not FrameHeight Is Nothing Then
                    ' Example: Width 48 gives 24.
                    Dim NewFrameHeight As Single = SourceWindow.Width / 2
                    radiusModified = (radiusModified) Or _
                                     (Not (NewFrameHeight = FrameHeight.Value))
                    FrameHeight.Value = NewFrameHeight
                End If
            End If
        End If

        If radiusModified Then
            Dim TempADP As AAdvacnedDrawingParametric = GetADP(SourceWindow)
            If Not IsNothing(TempADP) Then
                ' This is generated from the window that changed, before SourceWindow is moved to
                ' its root.
                GenerateFromWindow(SourceWindow)
                ' SourceWindow is ByVal, so walking up to the root does not change the caller's
                ' reference. The size test below uses the root window.
                While Not SourceWindow.ParentWindow Is Nothing
                    SourceWindow = SourceWindow.ParentWindow
                End While
                'TFS - 8086 : Referential Window like Support for Unit and SubWindow
                If (SourceWindow.Width > 0 And SourceWindow.Height > 0) Or _
                SourceWindow.SubUnitType <> SubUnitTypes.NotSet Then
                    TempADP.Recalculate()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' This is the reverse of SyncCallSizeToFrameSize. It picks the call-size answer that matches
    ''' the current frame size, and only for the axes whose custom property flag is set.
    ''' </summary>
    Protected Overrides Sub SyncFrameSizeToCallSize(ByVal SourceWindow As AWindow)
        Dim FrameWidthAddOnToStandardForDimensionings,
            FrameHeightAddOnToStandardForDimensionings As Single
        Call GetFrameWidthHeightAddonToStandard(SourceWindow, FrameWidthAddOnToStandardForDimensionings, FrameHeightAddOnToStandardForDimensionings)
        Dim ModifyWidth As Boolean = False
        Dim ModifyHeight As Boolean = False
        ' The property may be absent. It is read through CBool only after the Nothing check.
        If Not IsNothing(SharedLibrary.GetCustomWindowProperty(SourceWindow, "SyncFrameWidthToCallWidth")) Then
            ModifyWidth = CBool(SharedLibrary.GetCustomWindowProperty(SourceWindow, "SyncFrameWidthToCallWidth"))
        End If
        If Not IsNothing(SharedLibrary.GetCustomWindowProperty(SourceWindow, "SyncFrameHeightToCallHeight")) Then
            ModifyHeight = CBool(SharedLibrary.GetCustomWindowProperty(SourceWindow, "SyncFrameHeightToCallHeight"))
        End If

        If ModifyWidth = True Then
            Dim CallWidthDim As Dimension = SourceWindow.Dimensions("Call Width")
            If Not CallWidthDim Is Nothing Then
                Dim FrameWidthValue As Single = SourceWindow.Dimensions.GetDimensionValue("Frame Width")
                If FrameWidthValue <> (CallWidthDim.Value + FrameWidthAddOnToStandardForDimensionings) Then
                    ' A negative frame size paired with a call size of 0 or -1 is a not-applicable
                    ' pair. It is left alone, so the call answer is not reset to -99.
                    Dim ReverseNA As Boolean = ((FrameWidthValue < 0) And ((CallWidthDim.Value = 0) Or (CallWidthDim.Value = -1))) '-89134
                    If Not ReverseNA Then
                        Call StatusLogging.WriteSimpleLogMessage("<BeforeWindowSetFillWindows -> SyncCallSizeToFrameSize>" & _
                                                                 "  Call Width Dimension ""Call Width"" Updated To Syncronized With Frame Width Dimension ""Frame Width""", "", StatusErrorLevels.Status_Log)
                        ' The answer is reset to -99 before the search. If no visible answer
                        ' matches, the call size stays at -99.
                        Call SharedLibrary.QnAHelpers.SetDimensionCurrentAnswer(CallWidthDim, -99)


                        For Each CallWidthAns As Answer In CallWidthDim.Answers
                            If CallWidthAns.Visible Then
                                ' Exact Single equality is used, so an answer matches only if its
                                ' value plus the add-on equals the frame size exactly. The first
                                ' visible match wins.
                                If (CallWidthAns.FloatValue + FrameWidthAddOnToStandardForDimensionings) = FrameWidthValue Then
                                    CallWidthDim.CurrentAnswer = CallWidthAns
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        End If

        If ModifyHeight = True Then
            Dim CallHeightDim As Dimension = SourceWindow.Dimensions("Call Height")
            If Not CallHeightDim Is Nothing Then
                Dim FrameHeightValue As Single = SourceWindow.Dimensions.GetDimensionValue("Frame Height")
                If FrameHeightValue <> (CallHeightDim.Value + FrameHeightAddOnToStandardForDimensionings) Then
                    Dim ReverseNA As Boolean = ((FrameHeightValue < 0) And ((CallHeightDim.Value = 0) Or (CallHeightDim.Value = -1)))
                    If Not ReverseNA Then
                        Call StatusLogging.WriteSimpleLogMessage("<BeforeWindowSetFillWindows -> SyncCallSizeToFrameSize>" & _
                                                                 "  Call Height Dimension ""Call Height"" Updated To Syncronized With Frame Height Dimension ""Frame Height""", "", StatusErrorLevels.Status_Log)
                        Call SharedLibrary.QnAHelpers.SetDimensionCurrentAnswer(CallHeightDim, -99)


                        For Each CallHeightAns As Answer In CallHeightDim.Answers
                            If CallHeightAns.Visible Then
                                If (CallHeightAns.FloatValue + FrameHeightAddOnToStandardForDimensionings) = FrameHeightValue Then
                                    CallHeightDim.CurrentAnswer = CallHeightAns
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        End If

        ' Both flags are cleared even when no sync ran. Each reverse sync runs only once per
        ' request that sets the flag.
        SharedLibrary.SetCustomWindowProperty(SourceWindow, "SyncFrameWidthToCallWidth", False)
        SharedLibrary.SetCustomWindowProperty(SourceWindow, "SyncFrameHeightToCallHeight", False)
    End Sub

#End Region

End Class
