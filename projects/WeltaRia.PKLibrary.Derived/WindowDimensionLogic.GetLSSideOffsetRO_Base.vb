' Works out left and right side offsets for sliding units from the first window's pocket, sill and
' track answers, the tip-to-tip dimensions and the motorized sub-units, and prepares a windowset
' before its windows are filled. Each offset method reads the windowset and writes its results
' through two ByRef Single arguments; a side whose pocket value matches none of its cases keeps
' whatever value the caller passed in. The offset methods also rename the wrapping's overall width
' and height questions. GetAvailableTipToTipMeasurementTypes extends the base list of measurement
' types. BeforeWindowSetFillWindows runs mull filtering, the base fill step, per-window grow-size
' flag handling and then a fixed sequence of dimension setters.
Partial Public Class WindowDimensionLogic
    Inherits NonCS_DimensionLogic

    ''' <summary>
    ''' Shared base value added on non-pocket sides and folded into pocket-side sums by both LS
    ''' methods, so changing it shifts every such result.
    ''' </summary>
    Private Function GetLSSideOffsetRO_Base() As Single
        'BackOffice3 # 5053
        Return 0.5
    End Function
    ''' <summary>
    ''' Nothing is written unless the "TipToTip Measurement Type" dimension exists and has a current
    ''' answer. For example, with Rough Opening, "Pocket on Both Sides", a tip-to-tip width of 120,
    ''' a summed overlap of 2 and 4 panels: (120 + 2 - 0.75) / 4 = 30.3125, and with hinging "LR"
    ''' the left offset becomes -(30.3125 + 1 + 0.5) = -31.8125.
    ''' </summary>
    Private Sub GetLSSideOffsetsRO(ByVal SourceWindowset As AWindowset, ByRef sLeftOffset As Single, ByRef sRightOffset As Single)
        'This is the common code between the FILLWINDOWS and the RECALCULATE commands
        Dim TipToTipWidth As Single = 0
        ' A missing width dimension leaves TipToTipWidth at 0, which forces the largest-panel
        ' branch below.
        If Not SourceWindowset.Dimensions.Item("TipToTip Width") Is Nothing Then
            TipToTipWidth = SourceWindowset.Dimensions.Item("TipToTip Width").Value
        End If
        If Not SourceWindowset.Dimensions.Item("TipToTip Measurement Type") Is Nothing AndAlso Not SourceWindowset.Dimensions.Item("TipToTip Measurement Type").CurrentAnswer Is Nothing Then
            'BEGIN Case #: 4382 12/30/2009
            Dim firstWindow As AWindow = SourceWindowset.Windows(0)
            'Backoffice #  4434
            Dim BOQuestionName As String = "Unit"
            Dim BOAnswerName As String = "Pocket"
            ' The pocket value comes from the first window's "Unit" question group, so Windows(0)
            ' must exist before this point.
            Dim ReturnStringForBO As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(firstWindow, BOQuestionName, BOAnswerName, True)
            Dim PocketType As String = ReturnStringForBO
            'END Case #: 4382 12/30/2009
            Dim PanelCount As Single = 0
            ' The panel count stays 0 when the layout question is missing; it becomes the divisor
            ' further down, and a Single division by zero yields infinity or NaN rather than
            ' raising an error.
            If (Not SourceWindowset Is Nothing) AndAlso (Not SourceWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing) Then
                PanelCount = SourceWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
            End If
            Dim MotorizedList As New WindowList()
            If Not SourceWindowset.Windows(0) Is Nothing Then
                ' The motorized sub-units are matched by position with the characters of
                ' HingingChar: entry 0 pairs with character 1, and so on.
                MotorizedList = SourceWindowset.Windows(0).SubUnits.GetByType(SubUnitTypes.Motorized)
            End If
            ' Each character of this string marks one motorized panel's side. Only "L" and "R"
            ' count, and Mid returns "" past the end of the string, so any extra panels are
            ' ignored.
            Dim HingingChar As String = CSSharedFunctions.CustomString("ReturnLSUnitHinging", SourceWindowset.Windows(0).ParentCommon, SourceWindowset.Windows(0))
            Dim LeftOffset As Single = 0
            Dim RightOffset As Single = 0
            ' Non-short-circuit And evaluates every operand. The branch needs a "Rough Opening"
            ' back-end answer, GrowSize off and a positive width.
            If (SourceWindowset.Dimensions.Item("TipToTip Measurement Type").CurrentAnswerBackendName = "Rough Opening" And SourceWindowset.GrowSize = False) And TipToTipWidth > 0 Then
                'If it is Rough Opening then it has to be translated to a Frame Width with the total of all overlaps included.
                Dim Overlap As Single = 0

                ' Adds the right connector overlap of every panel except the last. With 3 panels,
                ' panels 0 and 1 contribute.
                For index As Integer = 0 To MotorizedList.Count - 1
                    'DO NOT go through the loop for the last index because that panel will never have 2 sashes, only the first panel will.
                    If index <> MotorizedList.Count - 1 Then
                        'Add the overlap to the next window.
                        Overlap += LibraryObject.RunPKLibraryClassFunction(1010, "WindowDimensionFiltering_LiftAndSlide", "CSGetRightConnectorOverlap", MotorizedList(index))
                    End If
                Next
                Dim OverallFrameWidth As Single = TipToTipWidth
                OverallFrameWidth += Overlap

                ' Backoffice4434
                Select Case PocketType
                    ' Both pockets remove 0.75 in total. A single ISV pocket removes 0.375 +
                    ' 1.46875 + 0.5 = 2.34375, and any other value removes nothing.
                    Case "Pocket on Both Sides" 'Note: we may just be able to check if containst "2 Sashes" or not.
                        OverallFrameWidth -= 0.75
                    Case "Pocket on Left - ISV", "Pocket on Right - ISV"
                        OverallFrameWidth -= 0.375
                        OverallFrameWidth -= (1.46875 + GetLSSideOffsetRO_Base())
                    Case Else 'We have no pockets.
                End Select
                Dim MotoizedOverallWidth As Single = OverallFrameWidth / PanelCount
                ' Floors down to a multiple of 0.03125; for example 30.33 becomes 30.3125.
                Dim MotorizedFlooredValue As Single = SharedLibrary.MathHelpers.Round(MotoizedOverallWidth, 0.03125, CommonLibrary.GeneralMath.RoundDirection.Floor)

                ' Every panel gets the same floored width here, so the hinging characters only
                ' decide which side or sides receive it.
                For index As Integer = 0 To MotorizedList.Count - 1
                    Dim FirstChar As String = Mid(HingingChar, index + 1, 1)
                    If FirstChar = "L" Then
                        LeftOffset = MotorizedFlooredValue
                    ElseIf FirstChar = "R" Then
                        RightOffset = MotorizedFlooredValue
                    End If
                Next
            Else
                'get the width of the largest panels on the left and right sides.
                For index As Integer = 0 To MotorizedList.Count - 1
                    'left and right panels can be compared without an overlap.
                    Dim LeftRight As String = Mid(HingingChar, index + 1, 1)
                    ' Without a rough-opening conversion, each side takes the widest motorized
                    ' panel hinged to it; a side with no panel stays at 0.
                    If LeftRight = "L" Then
                        If MotorizedList(index).Width > LeftOffset Then
                            LeftOffset = MotorizedList(index).Width
                        End If
                    ElseIf LeftRight = "R" Then
                        If MotorizedList(index).Width > RightOffset Then
                            RightOffset = MotorizedList(index).Width
                        End If
                    End If
                Next
            End If

            Select Case PocketType
                Case "Pocket on Left - ISV", "Pocket on Both Sides"
                    ' A pocket side gets a negative offset of panel width + 1 + base, while a
                    ' non-pocket side gets the positive base alone; pocket values outside these
                    ' cases leave the ByRef argument untouched.
                    sLeftOffset = -(LeftOffset + 1 + GetLSSideOffsetRO_Base())
                Case "Pocket on Right - ISV", "No Pocket(s)"
                    sLeftOffset = GetLSSideOffsetRO_Base()
            End Select

            Select Case PocketType
                Case "Pocket on Right - ISV", "Pocket on Both Sides"
                    sRightOffset = -(RightOffset + 1 + GetLSSideOffsetRO_Base())
                Case "Pocket on Left - ISV", "No Pocket(s)"
                    sRightOffset = GetLSSideOffsetRO_Base()
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Offsets are only written for sill types containing "Recessed Weep" or "Flush Mount Weep",
    ''' and those also rename the wrapping's width and height questions to sill-prep labels. Any
    ''' other sill type restores the standard labels and leaves both offsets as passed in.
    ''' </summary>
    Private Sub GetLSSideOffsetsUD(ByVal SourceWindowset As AWindowset, ByRef sLeftOffset As Single, ByRef sRightOffset As Single)
        'Look to see if we are doing a recessed weep or flush mount weep, if so we need to calculate the offset.
        'We need to do the same for GetLSSideOffsets so break this out into a function
        ' Case #: 4382 12/30/2009
        Dim SillType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindowset.Windows(0), "Unit", "Sill Type", True)
        Dim PrimaryPanel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindowset.Windows(0), "Unit", "Primary Panel", True)
        Dim Pocket As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindowset.Windows(0), "Unit", "Pocket", True)
        Dim WidthQuestion As Question = Nothing
        Dim HeightQuestion As Question = Nothing
        ' Without a parent wrapping both questions stay Nothing, and the renaming steps below are
        ' skipped.
        If Not SourceWindowset.Windows(0).ParentWrapping Is Nothing Then
            WidthQuestion = SourceWindowset.Windows(0).ParentWrapping.QuestionGroups.FindQuestion("Overall Unit Dimension Width")
            HeightQuestion = SourceWindowset.Windows(0).ParentWrapping.QuestionGroups.FindQuestion("Overall Unit Dimension Height")
        End If
        If SillType.Contains("Recessed Weep") Or SillType.Contains("Flush Mount Weep") Then
            Dim TotalWeepLength As Single = 0
            ' CSng converts the back-end string and raises InvalidCastException if the answer is
            ' not numeric.
            Dim TotalNumberTracks As Single = CSng(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindowset.Windows(0), "Unit", "Total Number of Tracks", False))
            Dim LeftTracks As Single = CSng(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindowset.Windows(0), "Unit", "Number of LH Tracks", False))
            Dim RightTracks As Single = CSng(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindowset.Windows(0), "Unit", "Number of RH Tracks", False))
            ' A non-ISV primary panel uses all tracks. Otherwise the smaller side's track count is
            ' subtracted; equal counts take the first ElseIf. For example, 4 total with 3 left and
            ' 1 right gives 3.
            If (PrimaryPanel <> "Left Panel - ISV") And (PrimaryPanel <> "Right Panel - ISV") Then
                TotalWeepLength = TotalNumberTracks
            ElseIf LeftTracks >= RightTracks Then
                TotalWeepLength = TotalNumberTracks - RightTracks
            ElseIf RightTracks >= LeftTracks Then
                TotalWeepLength = TotalNumberTracks - LeftTracks
            End If
            Dim multiplier As Single = 0.5
            If SillType.Contains("Recessed Weep") Or SillType.Contains("Flush Mount Weep") Then
                multiplier = 1.0
            End If
            ' With a weep length of 3 and a multiplier of 1.0, a pocket side gets 3 + 2 = 5 and a
            ' non-pocket side gets 3 + 1 + 0.5 = 4.5.
            Select Case Pocket
                Case "Pocket on Left - ISV", "Pocket on Both Sides"
                    sLeftOffset = (TotalWeepLength * multiplier) + 2
                Case "Pocket on Right - ISV", "No Pocket(s)"
                    sLeftOffset = (TotalWeepLength * multiplier) + 1 + GetLSSideOffsetRO_Base()
            End Select
            Select Case Pocket
                Case "Pocket on Right - ISV", "Pocket on Both Sides"
                    sRightOffset = (TotalWeepLength * multiplier) + 2
                Case "Pocket on Left - ISV", "No Pocket(s)"
                    sRightOffset = (TotalWeepLength * multiplier) + 1 + GetLSSideOffsetRO_Base()
            End Select
            If Not WidthQuestion Is Nothing Then
                WidthQuestion.DisplayName = "Sill Prep Rough Opening Width"
            End If
            If Not HeightQuestion Is Nothing Then
                HeightQuestion.DisplayName = "Sill Prep Rough Opening Height"
            End If
        Else
            If Not WidthQuestion Is Nothing Then
                WidthQuestion.DisplayName = "Overall Unit Dimension Width"
            End If
            If Not HeightQuestion Is Nothing Then
                HeightQuestion.DisplayName = "Overall Unit Dimension Height"
            End If
            'end 4536
        End If
    End Sub
    ''' <summary>
    ''' Always renames the overall questions to daylight-frame labels and zeroes both offsets. Only
    ''' pocket types other than "No Pocket(s)" with an answered measurement type then get negative
    ''' offsets. The cases match only OSV pocket values, so ISV values leave both offsets at 0.
    ''' </summary>
    Private Sub GetMSSideOffsetsUD(ByVal SourceWindowset As AWindowset, ByRef sLeftOffset As Single, ByRef sRightOffset As Single)
        'This is the common code between the FILLWINDOWS and the RECALCULATE commands
        Dim WidthQuestion As Question = Nothing
        Dim HeightQuestion As Question = Nothing
        If Not SourceWindowset.Windows(0).ParentWrapping Is Nothing Then
            WidthQuestion = SourceWindowset.Windows(0).ParentWrapping.QuestionGroups.FindQuestion("Overall Unit Dimension Width")
            HeightQuestion = SourceWindowset.Windows(0).ParentWrapping.QuestionGroups.FindQuestion("Overall Unit Dimension Height")
        End If
        If Not WidthQuestion Is Nothing Then
            WidthQuestion.DisplayName = "Overall Daylight Frame Width"
        End If
        If Not HeightQuestion Is Nothing Then
            HeightQuestion.DisplayName = "Overall Daylight Frame Height"
        End If
        sLeftOffset = 0
        sRightOffset = 0
        Dim PocketType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindowset.Windows(0), "Unit", "Pocket", True)
        'Installation with no pocket does not need adjustments.
        If PocketType <> "No Pocket(s)" Then
            Dim TipToTipWidth As Single = 0
            If SourceWindowset.Dimensions.Item("TipToTip Width") IsNot Nothing Then
                TipToTipWidth = SourceWindowset.Dimensions.Item("TipToTip Width").Value
            End If
            ' This constant is deducted once per pocket and is also subtracted again when the
            ' daylight width is built.
            Dim Overlap As Single = 2.28125
            If Not SourceWindowset.Dimensions.Item("TipToTip Measurement Type") Is Nothing Then 'nothing means it is actually overall daylight frame.
                If Not SourceWindowset.Dimensions.Item("TipToTip Measurement Type").CurrentAnswer Is Nothing Then
                    Dim PanelCount As Single = 0
                    If (Not SourceWindowset Is Nothing) AndAlso (Not SourceWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing) Then
                        PanelCount = SourceWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
                    End If
                    Dim MotorizedList As New WindowList()
                    If Not SourceWindowset.Windows(0) Is Nothing Then
                        MotorizedList = SourceWindowset.Windows(0).SubUnits.GetByType(SubUnitTypes.Motorized)
                    End If
                    Dim SashWidth As Single = 0
                    ' For example, with Brickmould, both pockets, a width of 100, no internal
                    ' overlap and 4 panels: (100 - 4.5625) / 4 = 23.859375, giving a daylight
                    ' width of 3.15625 + 23.859375 - 2.28125 = 24.734375, which is applied
                    ' negatively to both sides.
                    If (SourceWindowset.Dimensions.Item("TipToTip Measurement Type").CurrentAnswerBackendName = "Brickmould" And SourceWindowset.GrowSize = False) And TipToTipWidth > 0 Then
                        Dim InternalOverlap As Single = 0
                        For index As Integer = 0 To MotorizedList.Count - 1
                            'DO NOT go through the loop for the last index because that panel will never have 2 sashes, only the first panel will.
                            If index <> MotorizedList.Count - 1 Then
                                'Add the overlap to the next window.
                                InternalOverlap += LibraryObject.RunPKLibraryClassFunction(1010, "WindowDimensionFiltering_LiftAndSlide", "CSGetRightConnectorOverlap", MotorizedList(index))
                            End If
                        Next
                        Dim OverallFrameWidth As Single = TipToTipWidth
                        OverallFrameWidth += InternalOverlap

                        Select Case PocketType
                            Case "Pocket on Both Sides" 'Note: we may just be able to check if containst "2 Sashes" or not.
                                OverallFrameWidth -= (Overlap * 2)
                            Case "Pocket on Left - OSV", "Pocket on Right - OSV"
                                OverallFrameWidth -= Overlap
                                OverallFrameWidth -= 1.0625
                            Case Else 'We have no pockets.
                        End Select
                        SashWidth = OverallFrameWidth / PanelCount
                    Else
                        ' Takes only the first motorized window's width; an empty list leaves
                        ' SashWidth at 0, so the daylight width becomes 3.15625 - 2.28125 = 0.875.
                        For Each motorizedWindow As AWindow In MotorizedList
                            SashWidth = motorizedWindow.Width
                            Exit For
                        Next
                    End If
                    Dim OverallDaylightFrameWidth As Single = 3.15625 + SashWidth - Overlap
                    Select Case PocketType
                        Case "Pocket on Left - OSV", "Pocket on Both Sides"
                            sLeftOffset = -OverallDaylightFrameWidth
                    End Select
                    Select Case PocketType
                        Case "Pocket on Right - OSV", "Pocket on Both Sides"
                            sRightOffset = -OverallDaylightFrameWidth
                    End Select
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Starts from the base dictionary and adds "Rough Opening", and "Brickmould" where allowed,
    ''' only for units that are not pocket windows, sash kits or the replacement-sash model and
    ''' whose group holds exactly one windowset. Dictionary.Add throws if the base already contains
    ''' either key.
    ''' </summary>
    Public Overrides Function GetAvailableTipToTipMeasurementTypes(ByVal SourceWindowset As AWindowset) As Dictionary(Of String, Boolean)
        'this code was moved from filterwindowdimensions because calc code was using a function in filterWD.
        Dim dimensions As Dictionary(Of String, Boolean) = MyBase.GetAvailableTipToTipMeasurementTypes(SourceWindowset)
        'validate available measurement types
        Dim IsPocketWindow As Boolean = False
        Dim IsSashKit As Boolean = False
        Dim IsReplacementSash As Boolean = False

        If CSSharedFunctions.CC_IsPocketWindow(SourceWindowset.Windows(0)) Then
            IsPocketWindow = True
        End If
        If CSSharedFunctions.CC_IsSashKit(SourceWindowset.Windows(0)) Then
            IsSashKit = True
        End If
        ' The doubled quote inside the literal is an escaped quote character, part of the model
        ' name being compared.
        If CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindowset.Windows(0), "Unit", "Model", True) = "Replacement : 1 7/16"" Sash" Then
            IsReplacementSash = True
        End If

        Dim IsNotComponentPart As Boolean = False
        Dim IsLiftAndSlide As Boolean = CSSharedFunctions.CC_IsLiftandSlide(SourceWindowset.Windows(0))
        Dim IsMSS As Boolean = CSSharedFunctions.CC_IsMultiSlide(SourceWindowset.Windows(0))
        Dim UnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindowset.Windows(0), "Unit", "Unit Type", True)
        Dim ComponentPartKind As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindowset.Windows(0), "Unit", "Component Part Type", True)

        ' Marks non-LS, non-MS units whose unit type is outside the listed kinds; such units are
        ' offered "Rough Opening" but not "Brickmould".
        If Not IsLiftAndSlide And Not IsMSS AndAlso Not (UnitType = "" Or UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Frame Only" Or (UnitType = "Component Part Kit" And ComponentPartKind = "Exterior Casing/Accessories")) Then
            IsNotComponentPart = True
        End If

        If Not IsPocketWindow AndAlso Not IsSashKit AndAlso Not IsReplacementSash AndAlso SourceWindowset IsNot Nothing AndAlso SourceWindowset.ParentWindowGroup IsNot Nothing AndAlso SourceWindowset.ParentWindowGroup.WindowSets.Count = 1 Then
            dimensions.Add("Rough Opening", True)
            If Not IsNotComponentPart Then dimensions.Add("Brickmould", True)
        End If
        Return dimensions
    End Function
    ''' <summary>
    ''' Order matters: mulls are cleaned and filtered before the base fill step runs. The per-window
    ''' grow-size flags are settled next, then barn and round shapes are forced off, and only then
    ''' do the dimension setters and wrapping updates run.
    ''' </summary>
    Public Overrides Sub BeforeWindowSetFillWindows(ByVal windowset As AWindowset)
        RemoveInvalidMulls(windowset.ParentWindowGroup)
        If BB_IsBowBay(windowset) Then
            BB_BowBayFiltering(Nothing, Nothing, windowset)
        End If

        If Not windowset.ParentWindowGroup Is Nothing Then
            For Each currentMull As Mull In windowset.mulls
                ' Runs library function 210 once per mull, with the group, the windowset and the
                ' mull.
                LibraryObject.RunPKLibraryClassFunction(210, "WindowQuestionFiltering", "MullFiltering", windowset.ParentWindowGroup, windowset, currentMull)
            Next
        End If

        'Case 4888 
        'Some times for windowsets the beforewindowsetfillwindows is getting called twice . 
        MyBase.BeforeWindowSetFillWindows(windowset)
        ' Mirror mulls are hidden after the base call, so this setting holds whatever the base
        ' step sets.
        If Not windowset Is Nothing Then windowset.MirrorMullsVisible = False

        ' Excluded windows, including every "Advantage Series" window, which skips the whole If
        ' block, fall through to SkipCode. There a pending KeepGrowVisible flag becomes GrowSize =
        ' True. Remaining windows may set KeepGrowVisible and then skip SkipCode, so the final
        ' flags depend on window order.
        For Each _Window As Window In windowset.Windows

            Dim SashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(_Window, "Unit", "Sash Material", True)

            'Added Case 5190
            'Added the Glass Frame Insert to conditional statements.
            If _Window.SeriesName <> "Advantage Series" Then
                If (CSSharedFunctions.CC_IsExteriorDoor(_Window) = True And (_Window.SeriesName = "Classic Series" Or SashMaterial = "Fiberglass" Or SashMaterial.Contains("Steel") Or (CSSharedFunctions.CC_IsFSCExteriorDoor(_Window) = True And _Window.SeriesName = "Ultra Series"))) Then
                    GoTo SkipCode
                ElseIf ((CSSharedFunctions.CC_IsFSCSlidingDoor(_Window) = True Or CSSharedFunctions.CC_IsFSCSwingingDoorTransom(_Window) = True Or CSSharedFunctions.CC_IsFSCSlidingDoorTransom(_Window)) And _Window.SeriesName = "Ultra Series") Then
                    GoTo SkipCode
                ElseIf CSSharedFunctions.CC_IsVinyl(_Window) = True And _Window.Shape = WindowTypes.CircleWStandardLegs And _Window.ParentWindowset.Name.Contains("Half Circle w/o Legs") Then
                    GoTo SkipCode
                ElseIf CSSharedFunctions.CC_IsLinealBulkParts(_Window) = True Then
                    GoTo SkipCode
                ElseIf CSSharedFunctions.CC_IsComponentPartsOtherComponent(_Window) Then
                    GoTo SkipCode
                ElseIf CSSharedFunctions.CC_IsCornerSection(_Window) Then
                    GoTo SkipCode
                ElseIf CSSharedFunctions.CC_IsStandAloneComponentParts(_Window) = True AndAlso Not (CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(_Window) Or CSSharedFunctions.CC_IsStandAloneComponentPartsScreen(_Window) Or CSSharedFunctions.CC_IsStandAloneComponentPartsPanelInsert(_Window)) Then
                    GoTo SkipCode
                Else
                    ' Reaching this Else means the sliding-door test above was false, so the right
                    ' side of the OrElse holds and the flag logic runs for every window that gets
                    ' here.
                    If (CSSharedFunctions.CC_IsExteriorDoor(_Window) = True And Not (_Window.SeriesName = "Classic Series" Or SashMaterial = "Fiberglass" Or SashMaterial.Contains("Steel") Or (CSSharedFunctions.CC_IsFSCExteriorDoor(_Window) = True And _Window.SeriesName = "Ultra Series"))) OrElse Not ((CSSharedFunctions.CC_IsFSCSlidingDoor(_Window) = True Or CSSharedFunctions.CC_IsFSCSwingingDoorTransom(_Window) = True Or CSSharedFunctions.CC_IsFSCSlidingDoorTransom(_Window)) And _Window.SeriesName = "Ultra Series") Then
                        ' The flag is only raised when GrowSize is already on, so a window
                        ' reaching SkipCode later turns it back into GrowSize = True.
                        If Not windowset.KeepGrowVisible And windowset.GrowSize Then
                            windowset.KeepGrowVisible = True
                        End If
                    End If
                    Continue For
                End If
            End If
SkipCode:
            If windowset.KeepGrowVisible = True Then
                windowset.KeepGrowVisible = False
                windowset.GrowSize = True
            End If
        Next
        ' Barn and round windowsets always end with both grow flags off, overriding whatever the
        ' window loop decided.
        If windowset.Shape = WindowTypes.Barn Or windowset.Shape = WindowTypes.Round Then
            If windowset.KeepGrowVisible = True Or windowset.GrowSize = True Then
                windowset.KeepGrowVisible = False
                windowset.GrowSize = False
            End If
        End If
        ' These setters run in this fixed order on the same windowset, after the grow flags are
        ' final.
        SetEllipseShortSide(windowset)
        SetPocketWindowDimensions(windowset)
        SetSashKitDimensions(windowset)
        SetLooseComponentGlassDimensions(windowset)
        SetLooseComponentScreenDimensions(windowset)
        SetLooseComponentPanelInsertDimensions(windowset)
        SetBarnSashDimensions(windowset)
        SetLiftSlideDimensions(windowset)
        SetMultiSlideDimensions(windowset)
        SetIndividualPanelDimensionsFDFWMS(windowset)
        ' Iterating a separate list means that changes to the ParentWrapping collection inside the
        ' loop do not disturb the iteration; a missing or empty wrapping skips the loop.
        Dim _WrappingList As New WrappingList
        If Not windowset.ParentWrapping Is Nothing AndAlso windowset.ParentWrapping.Count > 0 Then
            _WrappingList.AddRange(windowset.ParentWrapping)
        End If
        For Each _wrapping As AVSAWrapping In _WrappingList
            ' Each wrapping is updated with the flag True.
            SetWrappingOverallDimensionValues(_wrapping, True)
        Next
    End Sub

End Class
