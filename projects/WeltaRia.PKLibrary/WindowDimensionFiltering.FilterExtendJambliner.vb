Imports WeltaRia.PKLibrary.CommonConstants
Partial Public Class WindowDimensionFiltering
    Inherits VSAPKLibrary

#Region "Dimension Filtering"

    ''' <summary>
    ''' For sash kits whose unit type is Complete Unit, Mull Kit or Jambliner Only, shows Extend
    ''' Jambliner. It also sets Jambliner Length to the calculated length plus the chosen extension
    ''' and locks it. Jambliner Excluded and non-sash-kit units are left untouched here.
    ''' </summary>
    Public Sub FilterExtendJambliner(ByVal Sourcewindow As AWindow)
        Dim SelectedUnitType As String
        Dim IsSashKit As Boolean

        'get the unit type (complete unit, jambliner only, jambliner excluded, mull kit)
        SelectedUnitType = GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Unit Type", True, "")

        'Allow the jambliner length to be extended if its a sash kit - this is for extrusions extending along thru fixed panels that would need to be covered up
        IsSashKit = CC_IsSashKit(Sourcewindow)
        If IsSashKit And _
            (SelectedUnitType = "Complete Unit" Or SelectedUnitType = "Mull Kit" Or SelectedUnitType = "Jambliner Only") Then
            Dim ModifyDimension As Dimension
            Dim RelatedDimensionFromAnswer As Dimension, ExtendAmount As String
            Dim DimensionValue As Single, ExtendIncreaseAmount As Single
            Dim JamblinerTotalLength As Single
            ModifyDimension = Sourcewindow.Dimensions("Extend Jambliner")
            If Not ModifyDimension Is Nothing Then
                'show the extend amount dimension
                ModifyDimension.Visible = True

                ' A missing current answer leaves ExtendAmount empty. Jambliner Length is then not
                ' made visible here.
                ExtendAmount = "" : RelatedDimensionFromAnswer = Nothing

                'related dimension to be modified is jambliner length
                RelatedDimensionFromAnswer = Sourcewindow.Dimensions("Jambliner Length")

                'filter related dimensions
                If Not ModifyDimension Is Nothing Then
                    If Not ModifyDimension.CurrentAnswer Is Nothing Then
                        ' The backend name carries the extension as a fraction string, which
                        ' Frac2Num converts below.
                        ExtendAmount = ModifyDimension.CurrentAnswer.BackendName
                    End If

                    'show the dimension except for when default or no extend amount
                    If Not ExtendAmount = "" And Not ExtendAmount = "No" AndAlso Not RelatedDimensionFromAnswer Is Nothing Then
                        RelatedDimensionFromAnswer.Visible = True
                    End If

                    If Not RelatedDimensionFromAnswer Is Nothing Then
                        'set the jambliner length to be the calculated length + extending value
                        DimensionValue = 999999
                        JamblinerTotalLength = 999999
                        ' A result of 0 means no calculated length. Jambliner Length is then
                        ' neither set nor locked.
                        ExtendIncreaseAmount = CustomValue("CalculateJamblinerLength", Sourcewindow.ParentCommon, Sourcewindow)
                        If Not ExtendIncreaseAmount = 0 Then
                            If Not ExtendIncreaseAmount = 0 Then
                                DimensionValue = Frac2Num(ExtendAmount)
                            End If
                            ' For example, a calculated length of 80 and an extension converting
                            ' to 1.5 give 81.5.
                            JamblinerTotalLength = ExtendIncreaseAmount + DimensionValue
                            RelatedDimensionFromAnswer.Value = JamblinerTotalLength
                            ' Locked because the value is derived from the calculated length and
                            ' the extension answer.
                            RelatedDimensionFromAnswer.Locked = True
                        End If
                    End If
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Shows or hides Modify Panel Widths and, when it is "Yes", filters each panel's call width
    ''' answers. Specified widths are kept in panel order only while they fit the available width.
    ''' The rest fall back to Calculate, and each Nominal Panel Width is locked unless its call is
    ''' Specify.
    ''' </summary>
    Private Sub ModifyPanelWidths(ByVal SourceWindow As AWindow)
        Dim ModifyDimension As Dimension
        Dim ModifyPanelWidthsAnswer As String
        Dim NumberofPanelsWide As Single
        'vinyl and vivante don't have interior panel calc length matching code
        Dim IsVinyl As Boolean
        Dim IsVivante As Boolean
        Dim IsExteriorDoor As Boolean

        'check if any of the panels have individual call widths
        ModifyDimension = SourceWindow.Dimensions("Modify Panel Widths")
        If Not ModifyDimension Is Nothing Then
            IsVinyl = CC_IsVinyl(SourceWindow)
            IsVivante = CC_IsVivante(SourceWindow)
            IsExteriorDoor = CC_IsExteriorDoor(SourceWindow)
            Dim IsOtherShape As Boolean = CC_IsOtherShape(SourceWindow)
            Dim ShowModifyPanelWidths As Boolean

            'get the performance answer
            ModifyPanelWidthsAnswer = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True, "")

            ' This stays 0 without a parent windowset or layout question. The "> 1" test then
            ' fails, and Modify Panel Widths is hidden.
            NumberofPanelsWide = 0

            'get the parent windowset
            If Not SourceWindow.ParentWindowset Is Nothing Then
                'get number of panels wide on the parent windowset (vivante)
                If Not SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                    NumberofPanelsWide = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                End If
            End If

            'get the panel windows
            Dim PanelWindowset As WindowList
            Dim ShowModifyPanelWidthsForNoCallDimensions As Boolean

            PanelWindowset = SourceWindow.SubUnits.GetByType(SubUnitTypes.Panel)
            ShowModifyPanelWidthsForNoCallDimensions = False
            ShowModifyPanelWidths = False
            'we generally want to show modify panel widths on exterior doors - but not on vinyl or vivante
            If IsExteriorDoor AndAlso NumberofPanelsWide > 1 AndAlso SourceWindow.Shape = WindowTypes.Rectangle AndAlso SourceWindow.ProductType.ToString.Contains("StileAndRailDoor") _
                    And Not (IsVinyl Or IsVivante) Then
                ' A multi-panel rectangular stile-and-rail exterior door, other than vinyl or
                ' Vivante, shows the dimension. Only performance other than Standard Performance
                ' narrows it to "No".
                ShowModifyPanelWidthsForNoCallDimensions = True
                If Not ModifyPanelWidthsAnswer = "Standard Performance" Then
                    ShowModifyPanelWidths = True
                End If
            End If

            'for other shapes - new dimension answer will not be shown for other shapes - skylight window
            If IsOtherShape Then
                ' This must follow the exterior door check, since it overrides a true result from
                ' there for other shapes.
                ShowModifyPanelWidthsForNoCallDimensions = False
            End If

            'for exterior doors with individual panels but without call dimensions - set this dimension and not set modify panel widths dimension to show individual panel calls
            'this needs to be checked before the code below that hides the whole dimension
            Dim CallWidthDimension As Dimension = SourceWindow.Dimensions("Call Width")
            ' A (Remod) or (Modular) call on either width or height limits the answers to "No",
            ' even at Standard Performance. Both checks must run before the visibility block below
            ' reads the flag.
            If Not CallWidthDimension Is Nothing Then
                If CallWidthDimension.Visible AndAlso Not CallWidthDimension.CurrentAnswer Is Nothing Then
                    'exterior door with panel window with individual panel calls
                    If CallWidthDimension.CurrentAnswer.DisplayName.Contains("(Remod)") OrElse CallWidthDimension.CurrentAnswer.DisplayName.Contains("(Modular)") Then
                        ShowModifyPanelWidths = True
                    End If
                End If
            End If
            Dim CallHeightDimension As Dimension = SourceWindow.Dimensions("Call Height")
            If Not CallHeightDimension Is Nothing Then
                If CallHeightDimension.Visible AndAlso Not CallHeightDimension.CurrentAnswer Is Nothing Then
                    'exterior door with panel window with individual panel calls
                    If CallHeightDimension.CurrentAnswer.DisplayName.Contains("(Remod)") OrElse CallHeightDimension.CurrentAnswer.DisplayName.Contains("(Modular)") Then
                        ShowModifyPanelWidths = True
                    End If
                End If
            End If

            If ShowModifyPanelWidthsForNoCallDimensions Then
                'unhide the filtered dimension out
                ModifyDimension.Visible = True
                ModifyDimension.Locked = False
                If ShowModifyPanelWidths Then
                    ' Only "No" is offered, so panel widths cannot be modified with individual
                    ' calls or non-standard performance.
                    ModifyDimension.Answers.HideAllAnswers()
                    ModifyDimension.Answers.SetVisible(True, "No")
                Else
                    'make sure all answers are shown
                    ModifyDimension.Answers.ShowAllAnswers()
                End If
            Else
                'showing a filtered dimension? If so hide it.
                ModifyDimension.Visible = False
            End If

            'other shapes, in order to facilitate no calls, shouldn't show this
            ValidateCurrentDimension(ModifyDimension, Nothing)

            'check to see if the panel width calcs need to change
            'default values
            Dim PanelWindowsTotalWidth As Single = 0

            'if modify panel widths is visible and yes - have to take into account panel stile thickness (perimeter frame, lead interlock 1, cnc post, lead interlock 2, etc.)
            If ModifyDimension.Visible AndAlso _
                    Not ModifyDimension.CurrentAnswer Is Nothing AndAlso _
                    ModifyDimension.CurrentAnswer.Visible AndAlso _
                    ModifyDimension.CurrentAnswerBackendName = "Yes" Then
                'will need to offset the face of the panels
                If IsExteriorDoor = True Then
                    'get total offset thickness with all the interlocks for each subunit
                    'take the opening width and subtract the total lock stile offset
                    Dim LockStileOffset As OffsetSettings
                    Dim FrameOffsetTotal As Single, CRExteriorStiles As Single
                    Dim CRInterlockWidths() As Double
                    Dim CRInterlockWidth As Double

                    'get the frame to panel offset totals as they overall affect the interior calcs
                    FrameOffsetTotal = 0
                    LockStileOffset = LibraryObject.RunPKLibraryClassFunction(1009, "WindowQuestionFiltering_PanelStyle", "GetFrameToPanelOffsets", New Object() {SourceWindow})
                    ' FrameOffsetTotal builds up as a negative adjustment. The frame-to-panel
                    ' offsets and every interlock width are subtracted here, and the total is
                    ' added to the unit width below.
                    FrameOffsetTotal = FrameOffsetTotal - LockStileOffset.LeftSideOffset
                    FrameOffsetTotal = FrameOffsetTotal - LockStileOffset.RightSideOffset

                    'get the interlock widths to offset in the total panel width calc
                    CRInterlockWidths = LibraryObject.RunPKLibraryClassFunction(1009, "WindowQuestionFiltering_PanelStyle", "GetInterlockWidths", New Object() {SourceWindow})

                    ' Nothing means there are no interlocks to remove, and the offset stays as the
                    ' frame offsets alone.
                    If Not CRInterlockWidths Is Nothing Then
                        For Each CRInterlockWidth In CRInterlockWidths
                            'remove interlock widths from the opening to calculate out the proper panel "opening" area
                            FrameOffsetTotal = FrameOffsetTotal - CRInterlockWidth
                        Next
                    End If

                    'the door openings will always remove opening size based on the stiles of each panel
                    CRExteriorStiles = 0
                    ' Only the first Left Stile and first Right Stile subunit of each panel are
                    ' counted. A panel without a stile subunit adds 0.
                    For i As Integer = 0 To PanelWindowset.Count - 1
                        Dim LeftStileInterlockOffset As Single, RightStileInterlockOffset As Single
                        Dim SubunitExists As Window, RightSubunitExists As Window
                        LeftStileInterlockOffset = 0 : RightStileInterlockOffset = 0

                        For Each SubunitExists In FindSubUnits(PanelWindowset(i), "Left Stile")
                            LeftStileInterlockOffset = GetSRLockStileOffset(SubunitExists, True)
                            Exit For
                        Next
                        For Each RightSubunitExists In FindSubUnits(PanelWindowset(i), "Right Stile")
                            RightStileInterlockOffset = GetSRLockStileOffset(RightSubunitExists, True)
                            Exit For
                        Next
                        CRExteriorStiles += LeftStileInterlockOffset + RightStileInterlockOffset

                    Next

                    ' For example, width 72, left and right offsets of 1 each, one interlock of 2,
                    ' and two panels with stile offsets of 4 and 4 give 72 + (-1 - 1 - 2) - 16 =
                    ' 52.
                    PanelWindowsTotalWidth = (SourceWindow.Width + FrameOffsetTotal) - CRExteriorStiles

                End If
            End If

            ' PanelWindowsTotalWidth stays 0 unless Modify Panel Widths is "Yes" on an exterior
            ' door. So on other units answered "Yes", any specified panel with a positive width
            ' fails the fit test below and is switched to Calculate.
            Dim CurrentValue As Single, MinimumPanelWidth As Single, NumberofPanelsUnfitted As Integer
            'default
            Dim HasCalculatedPanels As Boolean = False
            ' 6 is the width held back for each panel whose width has not been kept.
            MinimumPanelWidth = 6 : NumberofPanelsUnfitted = 0 : CurrentValue = 0
            Dim ModifyPanelWindowDimension As Dimension, RelatedPanelWidthDimension As Dimension

            'next go thru unfitted windows and redo - if less than available width keep with it
            'if not - keep going thru for default calcs - 6" minimum per panel
            For PanelIndex As Integer = 0 To PanelWindowset.Count - 1
                ModifyPanelWindowDimension = PanelWindowset(PanelIndex).Dimensions("Nominal Panel Call Width")
                RelatedPanelWidthDimension = PanelWindowset(PanelIndex).Dimensions("Nominal Panel Width")
                ' A panel missing either of its two width dimensions is skipped entirely. Neither
                ' dimension is shown or hidden for it.
                If Not ModifyPanelWindowDimension Is Nothing AndAlso Not RelatedPanelWidthDimension Is Nothing Then
                    'check if panel width's are to be filtered based on the modify panel widths answer
                    If ModifyDimension.Visible AndAlso _
                            Not ModifyDimension.CurrentAnswer Is Nothing AndAlso _
                            ModifyDimension.CurrentAnswer.Visible AndAlso _
                            ModifyDimension.CurrentAnswerBackendName = "Yes" Then
                        'if modify panel width's answer equals yes - show the modify and related dimension
                        ModifyPanelWindowDimension.Visible = True
                        ModifyPanelWindowDimension.Locked = False
                        ModifyPanelWindowDimension.Answers.ShowAllAnswers()
                        'special condition we check on the last iteration - nothing was calculated
                        'we only allow the calculate answer on the last panel
                        If PanelIndex = PanelWindowset.Count - 1 AndAlso _
                                            Not HasCalculatedPanels Then
                            ' Reaching the last panel with no Calculate answer so far forces it to
                            ' Calculate, so at least one panel takes the remaining width. This
                            ' depends on panels being visited in index order.
                            ModifyPanelWindowDimension.Answers.HideAllAnswers()
                            ModifyPanelWindowDimension.Answers.SetVisible(True, "Calculate")
                        End If

                        'validate the answers so we can actually go thru and test for calculate or specify
                        ValidateCurrentDimension(ModifyPanelWindowDimension, Nothing)

                        If ModifyPanelWindowDimension.Visible AndAlso _
                                 Not ModifyPanelWindowDimension.CurrentAnswer Is Nothing AndAlso _
                                 ModifyPanelWindowDimension.CurrentAnswer.Visible AndAlso _
                                 ModifyPanelWindowDimension.CurrentAnswerBackendName <> "Calculate" Then
                            'if not calculate - lets do the math to see if we can keep this as something other than calculate
                            'remove all fitted panels out of the width calcs so you don't keep resubtracting panels over and over again
                            If PanelWindowsTotalWidth - CurrentValue - (PanelWindowset.Count - NumberofPanelsUnfitted - 1) * MinimumPanelWidth >= RelatedPanelWidthDimension.Value Then
                                ' This counts panels whose own width was kept, and CurrentValue
                                ' sums their widths. Both feed the fit test for the panels that
                                ' follow.
                                NumberofPanelsUnfitted = NumberofPanelsUnfitted + 1
                                CurrentValue = CurrentValue + RelatedPanelWidthDimension.Value
                            Else
                                ' Where a panel has no Calculate answer, a specified width that
                                ' does not fit is left as it is.
                                If Not ModifyPanelWindowDimension.Answers("Calculate") Is Nothing Then
                                    ModifyPanelWindowDimension.CurrentAnswer = ModifyPanelWindowDimension.Answers("Calculate")
                                    ValidateCurrentDimension(ModifyPanelWindowDimension, Nothing)
                                End If
                            End If
                        End If
                        'a calculate was found - so mark it
                        If ModifyPanelWindowDimension.Visible AndAlso _
                                     Not ModifyPanelWindowDimension.CurrentAnswer Is Nothing AndAlso _
                                     ModifyPanelWindowDimension.CurrentAnswer.Visible AndAlso _
                                     ModifyPanelWindowDimension.CurrentAnswerBackendName = "Calculate" Then
                            HasCalculatedPanels = True
                        End If
                        'set the related dimension as unlocked - as it will be filtered
                        RelatedPanelWidthDimension.Visible = True
                        RelatedPanelWidthDimension.Locked = False
                        If ModifyPanelWindowDimension.Visible Then
                            If Not ModifyPanelWindowDimension.CurrentAnswer Is Nothing Then
                                If ModifyPanelWindowDimension.CurrentAnswer.Visible Then
                                    ' Only a visible Specify answer leaves Nominal Panel Width
                                    ' unlocked. Calculate, or any other answer, falls through and
                                    ' locks it.
                                    If ModifyPanelWindowDimension.CurrentAnswerBackendName = "Specify" Then
                                        'if specify and visible - keep the related dimension unlocked
                                        Continue For

                                    End If
                                End If
                            End If
                        End If

                        'otherwise lock the related dimension
                        RelatedPanelWidthDimension.Locked = True

                    Else
                        'hide the modify and related dimensions as users shouldn't be asked this
                        ModifyPanelWindowDimension.Visible = False
                        ' When panel widths are not being modified, both per-panel dimensions are
                        ' hidden rather than locked.
                        RelatedPanelWidthDimension.Visible = False
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Chooses which Modify Stiles and Rails answers are offered and which one is the default, from
    ''' model, sash material, panel style and performance. The branches are tested in order, and the
    ''' first match wins.
    ''' </summary>
    Private Sub ModifyStilesRails(ByVal SourceWindow As AWindow)
        Dim ModifyDimension As Dimension
        'get the modify stiles/rails dimension
        ModifyDimension = SourceWindow.Dimensions("Modify Stiles and Rails")
        If Not ModifyDimension Is Nothing Then
            Dim IsCraftsman As Boolean, IsExteriorDoor As Boolean
            Dim IsSlidingDoor As Boolean, IsVinyl As Boolean, AnswerString As String
            Dim IsUltra As Boolean, IsVistaLuxe As Boolean
            Dim GetAnswerBackendString As String, IsCornerSection As Boolean
            Dim IsMultiSlide As Boolean
            Dim SelectedModel As String
            Dim ShowModifyStileandRail As Boolean
            Dim SelectedSashMaterial As String, SelectedPerformanceLevel As String
            Dim SelectedPanelStyle As String, SelectedThick As String, SelectedFrameThick As String, SelectedNominalSize As String
            Dim SelectedSidelitesOp As String

            'get the selected model
            SelectedModel = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
            'get the performance level
            SelectedPerformanceLevel = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True, "")
            'get the selected sash material from the unit question group (Unit group has the question in all products - the sash in performance is only on bent framed doors - but would show more logic confusion
            SelectedSashMaterial = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")
            'get the selected panel style
            SelectedPanelStyle = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True, "")
            'get the answer for panel thickness
            SelectedThick = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Thickness", True, "")
            'get the answer for frame thickness
            SelectedFrameThick = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Thickness", True, "")
            'get the sidelite operation
            SelectedSidelitesOp = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sidelite Operation", True, "")
            'get the selected nominal size
            SelectedNominalSize = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Nominal Size", False, "")


            'check the model
            IsVinyl = CC_IsVinyl(SourceWindow)
            IsUltra = CC_IsUltra(SourceWindow)
            IsVistaLuxe = CC_IsVistaLuxe(SourceWindow)
            IsMultiSlide = CC_IsMultiSlide(SourceWindow)
            IsSlidingDoor = CC_IsSlidingDoor(SourceWindow)
            IsExteriorDoor = CC_IsExteriorDoor(SourceWindow)
            IsCraftsman = CC_IsFSCSlidingDoor(SourceWindow)
            Dim IsFSCExteriorDoor As Boolean = CC_IsFSCExteriorDoor(SourceWindow)
            IsCornerSection = CC_IsCornerSection(SourceWindow)
            Dim IsCGImyQ As Boolean = CC_IsCGImyQ(SourceWindow)
            'check the other models with special logic
            ShowModifyStileandRail = False
            ' This is true for any panel style other than blank, Full Lite, Custom, "Cross Rail
            ' at" or Configure Panel Style. The model must not be Craftsman, and the sash must be
            ' Wood or Extruded.
            If (Not (SelectedPanelStyle = "" Or SelectedPanelStyle = "Full Lite" Or SelectedPanelStyle.Contains("Custom") Or SelectedPanelStyle.Contains("Cross Rail at") Or SelectedPanelStyle = "Configure Panel Style")) And Not SelectedModel = "Craftsman" _
                    And (SelectedSashMaterial = "Wood" Or SelectedSashMaterial = "Extruded") Then
                ShowModifyStileandRail = True
            End If
            'clear out answer before assigning
            AnswerString = "No"

            'only for certain models
            If Not IsVinyl _
                 AndAlso SourceWindow.ProductType.ToString.Contains("StileAndRailDoor") _
                  AndAlso Not SelectedPanelStyle.Contains("Custom") _
                   AndAlso ((SelectedPanelStyle = "Full Lite" And Not SelectedSashMaterial = "Clad") _
                     Or IsSlidingDoor _
                      Or IsVistaLuxe _
                         Or ShowModifyStileandRail _
                             Or SelectedPanelStyle = "Configure Panel Style") Then
                'show the modify stile and rail dimension
                ModifyDimension.Visible = True
                ' All answers are hidden first. Each branch then re-shows only its extra options,
                ' and the chosen default is made visible after the branch.
                ModifyDimension.Answers.HideAllAnswers()
                ModifyDimension.Locked = False
                If IsCGImyQ And IsExteriorDoor Then
                    AnswerString = "Yes"
                ElseIf IsUltra And IsCraftsman Then
                    ' Impact or Hurricane Zone performance takes the wide stile default.
                    If SelectedPerformanceLevel.Contains("Impact") Or SelectedPerformanceLevel.Contains("Hurricane Zone") Then
                        AnswerString = "Wide Stiles"
                    Else
                        AnswerString = "Regular Stiles"
                    End If
                ElseIf IsUltra And IsFSCExteriorDoor Then
                    AnswerString = "No"
                ElseIf IsSlidingDoor And SelectedModel = "Viewport" Then
                    AnswerString = "Regular Stiles"
                ElseIf IsSlidingDoor And (SelectedModel = "Garden-Aire" Or SourceWindow.SeriesName = "VistaLuxe Collection") Then
                    'offsetting - if 4 panels wide - take out the wide stile option and answer
                    'go find the number of panels wide and get it in a variable
                    Dim PanelsWide As Single
                    PanelsWide = 0
                    If Not SourceWindow.ParentWindowset Is Nothing Then
                        'get number of panels wide on the parent windowset
                        If Not SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                            PanelsWide = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                        End If
                    End If
                    ' Clad sash always defaults to regular stiles, ahead of any performance rule.
                    If SelectedSashMaterial = "Clad" Then
                        AnswerString = "Regular Stiles"
                    ElseIf (SelectedPerformanceLevel.Contains("Impact") Or SelectedPerformanceLevel.Contains("Hurricane Zone")) And Not PanelsWide = 4 Then
                        AnswerString = "Wide Stiles"
                    ElseIf (SelectedPerformanceLevel.Contains("Impact") Or SelectedPerformanceLevel.Contains("Hurricane Zone")) And PanelsWide = 4 Then
                        AnswerString = "Regular Stiles"
                        ModifyDimension.Answers.SetVisible(True, "Wide Stiles")
                        ModifyDimension.Answers.SetVisible(True, "Yes")
                    ElseIf SelectedNominalSize = "Oversized" And (SelectedThick = "1 3/4""" Or SelectedFrameThick = "1 3/4""") And SourceWindow.Width > -1 And SourceWindow.Height > -1 Then
                        AnswerString = "Wide Stiles"
                        ModifyDimension.Answers.SetVisible(True, "Yes")
                    Else
                        AnswerString = "Regular Stiles"
                        ModifyDimension.Answers.SetVisible(True, "Wide Stiles")
                        ModifyDimension.Answers.SetVisible(True, "Yes")
                    End If
                ElseIf IsVistaLuxe = False And IsMultiSlide = True And IsCornerSection Then
                    AnswerString = "Yes"
                    ' Marking this as a default answer lets the check below keep a current answer
                    ' that is still visible.
                    ModifyDimension.AnsweredBy = AnsweredBy.Default
                ElseIf IsMultiSlide And IsCornerSection Or SelectedSidelitesOp.Contains("Direct Set") Then
                    AnswerString = "No"
                Else
                    AnswerString = "No"
                    ModifyDimension.Answers.SetVisible(True, "Yes")
                End If
                If Not AnswerString = "" Then
                    ModifyDimension.Answers.SetVisible(True, AnswerString)
                End If
            End If

            ' When the unit does not qualify above, "No" is still applied here. The dimension's
            ' visibility is left as it was.
            GetAnswerBackendString = AnswerString
            'set the current answer if one's not already set
            If Not GetAnswerBackendString = "" Then
                If Not ModifyDimension.Answers(GetAnswerBackendString) Is Nothing Then
                    If Not ModifyDimension.CurrentAnswer Is Nothing Then
                        If ModifyDimension.CurrentAnswer.Visible Then
                            ' A visible answer set by default, by the user or by the factory is
                            ' kept. A hidden or otherwise-set answer is replaced by the computed
                            ' default.
                            If ModifyDimension.AnsweredBy = AnsweredBy.Default Or ModifyDimension.AnsweredBy = AnsweredBy.User Or ModifyDimension.AnsweredBy = AnsweredBy.Factory Then
                                Exit Sub
                            End If
                        End If
                    End If
                    ModifyDimension.CurrentAnswer = ModifyDimension.Answers(GetAnswerBackendString)
                End If
            End If

        End If
    End Sub

    'makes sure that intermediate rails matches between defaults and allows panel windows to have their own intermediate rails
    Private Sub ModifyIntermediateRails(ByVal SourceWindow As AWindow)
        Dim ModifyDimension As Dimension
        ModifyDimension = SourceWindow.Dimensions("Modify Intermediate Rails")
        If Not ModifyDimension Is Nothing Then
            Dim SelectedModel As String, SelectedPerformanceLevel As String
            Dim IsVinyl As Boolean, IsVistaLuxe As Boolean, SelectedSashMaterial As String
            Dim GetAnswerBackendString As String, IsExteriorDoor As Boolean, SelectedPanelStyle As String
            Dim AnswerString As String
            Dim IsFoldingWindow As Boolean
            Dim HasIntermediateLocations As Boolean
            Dim SubWindow As AWindow, SubQuestionGroup As QuestionGroup
            Dim SubQuestion As Question

            'get the selected model
            SelectedModel = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
            'get the performance level
            SelectedPerformanceLevel = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True, "")
            'get the selected sash material from the unit question group (Unit group has the question in all products - the sash in performance is only on bent framed doors - but would show more logic confusion
            SelectedSashMaterial = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")
            SelectedPanelStyle = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True, "")

            IsVinyl = CC_IsVinyl(SourceWindow)
            IsVistaLuxe = CC_IsVistaLuxe(SourceWindow)
            IsExteriorDoor = CC_IsExteriorDoor(SourceWindow)
            IsFoldingWindow = CC_IsFoldingWindow(SourceWindow)
            ' This is only evaluated for Configure Panel Style, which is the only style whose test
            ' below reads it.
            HasIntermediateLocations = False

            'check if any of the sub windows have intermediate rails of their own
            If SelectedPanelStyle = "Configure Panel Style" Then
                ' Only sash subunits count. The first one with more than zero intermediate rails
                ' ends the search.
                For Each SubWindow In FindSubUnits(SourceWindow, "")
                    If SubWindow.SubUnitType = SubUnitTypes.Sash Then
                        SubQuestionGroup = SubWindow.QuestionGroups("General Sash Or Slab Options")
                        If Not SubQuestionGroup Is Nothing Then
                            SubQuestion = SubQuestionGroup.Questions("Number of Intermediate Rails")
                            If Not SubQuestion Is Nothing Then
                                If Not SubQuestion.CurrentAnswer Is Nothing Then
                                    If SubQuestion.CurrentFloatValue > 0 Then
                                        HasIntermediateLocations = True
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            AnswerString = "No"
            'show the modify intermediate rails dimension for stile and rail doors with cross rail panel styles
            If SourceWindow.ProductType.ToString.Contains("StileAndRailDoor") _
                    AndAlso Not IsVinyl _
                        AndAlso Not (SelectedPanelStyle = "Full Lite" Or SelectedPanelStyle = "Full Panel" Or SelectedPanelStyle.Contains("Custom") Or SelectedPanelStyle = "" Or SelectedPanelStyle.Contains("Cross Rail at") Or SelectedModel = "Craftsman" Or (SelectedPanelStyle = "Configure Panel Style" And Not HasIntermediateLocations)) Then
                Dim IsCGImyQ As Boolean = CC_IsCGImyQ(SourceWindow)
                ModifyDimension.Visible = True
                ModifyDimension.Answers.HideAllAnswers()
                ModifyDimension.Locked = False
                ' Impact and Hurricane Zone units are not offered "Yes", so the rails stay at the
                ' default for the style.
                If Not (SelectedPerformanceLevel.Contains("Impact") Or SelectedPerformanceLevel.Contains("Hurricane Zone")) Then
                    ModifyDimension.Answers.SetVisible(True, "Yes")
                End If
                ' Every case leaves exactly one default answer. Case Else falls back to "No",
                ' which is then made visible.
                Select Case SelectedPanelStyle
                    Case "1 Lite Over 1 Panel", "1 Lite Over 2 Panels", _
                        "1 Panel Over 1 Panel", "1 Panel Over 2 Panels", _
                        "1 Lite Over 1 Lite", "1 Lite Over Pet Portal"
                        If IsFoldingWindow Then
                            If IsVistaLuxe Then
                                AnswerString = "3"" Cross Rail"
                            Else
                                AnswerString = "4 5/8"" Cross Rail"
                            End If
                        Else
                            If IsVistaLuxe Then
                                AnswerString = "3"" Cross Rail at 24"""
                            ElseIf SelectedSashMaterial = "Extruded" Then
                                ' CGImyQ extruded doors get the single 35 5/16" location. Other
                                ' extruded doors can also pick 30" or 40".
                                If Not IsCGImyQ Then
                                    AnswerString = "4 5/8"" Cross Rail at 24"""
                                    ModifyDimension.Answers.SetVisible(True, "4 5/8"" Cross Rail at 30""")
                                    ModifyDimension.Answers.SetVisible(True, "8"" Cross Rail at 40""")
                                Else
                                    AnswerString = "8"" Cross Rail at 35 5/16"""
                                    ModifyDimension.Answers.SetVisible(True, "8"" Cross Rail at 35 5/16""")
                                End If
                            Else
                                AnswerString = "8"" Cross Rail at 40"""
                                ModifyDimension.Answers.SetVisible(True, "4 5/8"" Cross Rail at 24""")
                            End If
                        End If
                    Case "2 Lites Over 2 Panels", "2 Panels Over 2 Panels"
                        If IsFoldingWindow Then
                            AnswerString = "4 5/8"" Cross Rail"
                        Else
                            AnswerString = "8"" Cross Rail at 40"""
                        End If
                    Case "1 Lite Over Cross Buck Panels"
                        AnswerString = "8"" Cross Rail at 40"""
                        'Added for Window Panels
                    Case "1 Lite Over 1 Lite Over 1 Lite", "1 Lite Over 1 Lite Over 1 Lite Over 1 Lite"
                        AnswerString = "3"" Cross Rail"
                    Case "6 Panels"
                        If SelectedSashMaterial = "Extruded" Then
                            If IsFoldingWindow Then
                                AnswerString = "4 5/8"" Cross Rail"
                            Else
                                AnswerString = "8"" & 4 5/8"" Cross Rail"
                            End If
                        Else
                            If IsFoldingWindow Then
                                AnswerString = "4 1/2"" Cross Rail"
                            Else
                                AnswerString = "8"" & 4 1/2"" Cross Rail"
                            End If
                        End If
                    Case "8 Panels"
                        If SelectedSashMaterial = "Extruded" Then
                            AnswerString = "4 5/8"" Cross Rail"
                        Else
                            AnswerString = "4 1/2"" Cross Rail"
                        End If
                    Case "Configure Panel Style"
                        If IsVistaLuxe = True Then
                            AnswerString = "3"" Cross Rail"
                        ElseIf SelectedSashMaterial = "Extruded" Then
                            AnswerString = "4 5/8"" Cross Rail"
                        Else
                            AnswerString = "4 1/2"" Cross Rail"
                        End If
                    Case Else
                        AnswerString = "No"
                End Select
                If Not AnswerString = "" Then
                    ModifyDimension.Answers.SetVisible(True, AnswerString)
                End If
            End If

            GetAnswerBackendString = AnswerString
            'set the current answer if one's not already set
            If Not GetAnswerBackendString = "" Then
                If Not ModifyDimension.Answers(GetAnswerBackendString) Is Nothing Then
                    If Not ModifyDimension.CurrentAnswer Is Nothing Then
                        If ModifyDimension.CurrentAnswer.Visible Then
                            ' This follows the same keep rule as Modify Stiles and Rails. A
                            ' visible default, user or factory answer is left in place.
                            If ModifyDimension.AnsweredBy = AnsweredBy.Default Or ModifyDimension.AnsweredBy = AnsweredBy.User Or ModifyDimension.AnsweredBy = AnsweredBy.Factory Then
                                Exit Sub
                            End If
                        End If
                    End If
                    ModifyDimension.CurrentAnswer = ModifyDimension.Answers(GetAnswerBackendString)
                End If
            End If

        End If
    End Sub


    'shows the modify intermediate rail locations dimension when intermediate rails are modified
    Private Sub ModifyIntermediateRailLocations(ByVal SourceWindow As AWindow)
        Dim ModifyDimension As Dimension
        ModifyDimension = SourceWindow.Dimensions("Modify Intermediate Rail Locations")
        If Not ModifyDimension Is Nothing Then

            Dim AnswerString As String
            ' When Modify Intermediate Rails is not "Yes", this dimension is not shown here, but
            ' "No" is still applied as its default below.
            AnswerString = "No"

            'get the answer for modify intermediate rail
            Dim ModifyIntermediateRailDimension As Dimension
            ModifyIntermediateRailDimension = SourceWindow.Dimensions("Modify Intermediate Rails")

            'show the modify intermediate rail locations dimension when modify intermediate rails is answered yes
            If Not ModifyIntermediateRailDimension Is Nothing Then
                If ModifyIntermediateRailDimension.Visible Then
                    If Not ModifyIntermediateRailDimension.CurrentAnswer Is Nothing Then
                        If ModifyIntermediateRailDimension.CurrentAnswerBackendName = "Yes" Then
                            ModifyDimension.Visible = True
                            ModifyDimension.Answers.HideAllAnswers()
                            ModifyDimension.Locked = False

                            'check if any visible intermediate rail answer already has a location
                            Dim ShowDimension As Boolean, Answer As Answer
                            ShowDimension = True
                            ' This scans every visible rail answer, not just the current one. If
                            ' any of them already names a location, this dimension is forced to
                            ' "Yes" and "No" is not offered.
                            For Each Answer In ModifyIntermediateRailDimension.Answers
                                If Answer.Visible Then
                                    If Answer.BackendName.Contains("Cross Rail at") Then
                                        ShowDimension = False
                                        Exit For
                                    End If
                                End If
                            Next
                            If ShowDimension Then
                                AnswerString = "No"
                                ModifyDimension.Answers.SetVisible(True, "Yes")
                            Else
                                'a location is already defined which would mean modify intermediate rail locations should be answered yes
                                AnswerString = "Yes"
                            End If
                            If Not AnswerString = "" Then
                                ModifyDimension.Answers.SetVisible(True, AnswerString)
                            End If
                        End If
                    End If
                End If
            End If

            'set the current answer if one's not already set
            If Not AnswerString = "" Then
                ' A visible answer set by default, by the user or by the factory is kept.
                ' Otherwise the computed answer replaces it.
                If Not ModifyDimension.Answers(AnswerString) Is Nothing Then
                    If Not ModifyDimension.CurrentAnswer Is Nothing Then
                        If ModifyDimension.CurrentAnswer.Visible Then
                            If ModifyDimension.AnsweredBy = AnsweredBy.Default Or ModifyDimension.AnsweredBy = AnsweredBy.User Or ModifyDimension.AnsweredBy = AnsweredBy.Factory Then
                                Exit Sub
                            End If
                        End If
                    End If
                    ModifyDimension.CurrentAnswer = ModifyDimension.Answers(AnswerString)
                End If
            End If

        End If
    End Sub

#End Region

End Class
