' Decides which answers the door screen question offers for the current window, and shows or hides
' the companion UltraScreen and Screen144 questions. Product flags are read first, and then a
' series of early exits lets only certain sliding or exterior door types through. A priority chain
' then picks a screen-type key, adds a suffix based on unit type, and looks the key up for each
' answer to set its visibility. Later steps depend on earlier ones, because visibility is
' overwritten several times. Each question's current answer is validated at the end. The second
' routine handles stand-alone component-part screens on their own, choosing a single answer by
' substring.
Imports WeltaRia
Imports WeltaRia.VSAPKLibrary
Imports System.Math
Imports TormeVex

Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits VSAPKLibrary


#Region "Screens"

    ''' <summary>
    ''' Screen must be set for anything to happen. UltraScreen and Screen144 are changed along with
    ''' it, and all three are validated before returning unless an early exit is taken.
    ''' </summary>
    Private Sub Filter_DRScreen(ByVal SourceWindow As AWindow, ByRef Screen As Question, ByRef UltraScreen As Question, ByRef Screen144 As Question)

        If Screen Is Nothing Then Exit Sub

        Dim IsPureCraftSeries As Boolean
        Dim IsStationaryUnit As Boolean
        Dim IsWindquestSeries As Boolean
        Dim Is4500Series As Boolean
        Dim IsExteriorDoor As Boolean
        Dim IsSasharatorDoor As Boolean
        Dim IsAllStat As Boolean
        Dim IsFSCSlidingDoor As Boolean
        Dim IsFrenchHinged As Boolean
        Dim IsComponentPartsStops As Boolean
        Dim IsComponentPartsConnectorJambs As Boolean
        Dim IsComponentPartsSillOnly As Boolean
        Dim Is700Series As Boolean
        Dim IsUltraSeries As Boolean
        Dim IsVistaLuxe As Boolean
        Dim IsVistaLuxeAL As Boolean
        Dim IsVivante As Boolean
        Dim IsPivotDoor As Boolean
        Dim IsTiltSlideDoor As Boolean
        Dim IsFoldingDoor As Boolean
        Dim IsMultSlideDoor As Boolean
        Dim IsCorner As Boolean
        Dim IsVirClipAvailable As Boolean
        Dim IsInUserDevServer As Boolean
        Dim IsVisibleSidelite As Boolean
        Dim IsStandAloneComponentPartsScreen As Boolean
        Dim isStandAloneComponentParts As Boolean

        ' Collects answer backend names for ValidateInternalAnswers; only "Retractable Screen" is
        ' ever added.
        Dim StCol As New List(Of String)
        ' Stays 0 when there is no parent windowset or no "Number of Panels Wide" question, so
        ' every ">= 2", "= 1" and "= 4" panel test below fails.
        Dim WidePanelAnswer As Single
        ' The chain below always assigns this, ending in "NO" at the latest, so the later "<>
        ' empty" checks always pass.
        Dim ScreenType As String = ""
        Dim PKControlAttributeResult As String = ""
        ' Despite its name, this holds the "Sash Material" answer and is compared with
        ' "Fiberglass".
        Dim PanelWidth As String
        Dim SashOperation As String
        Dim SashType As String
        Dim AvailableDoorType As String
        Dim DoorHinging As String
        Dim DRDoorHardware As String
        Dim DRSeries As String
        ' Declared as Object, so the string comparisons on it use late-bound equality.
        Dim Pocket As Object
        ' Both hold the text "Yes" or "No", not Boolean values, and are compared as strings
        ' further down.
        Dim PriceList As String
        Dim IsScreenBasePrice As String
        Dim StationaryPanels As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stationary Panels", True, "")
        Dim ComponentProduct As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Product", True, "")
        Dim RProductType As WindowTypes
        Dim IsModifyPanelAvailable As Boolean

        IsModifyPanelAvailable = True

        Is4500Series = CSSharedFunctions.CC_Is4500(SourceWindow)
        IsVistaLuxe = CSSharedFunctions.CC_IsVistaLuxe(SourceWindow)
        IsVistaLuxeAL = CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow)
        IsVivante = CSSharedFunctions.CC_IsVivante(SourceWindow)
        IsPivotDoor = CSSharedFunctions.CC_IsPivotDoor(SourceWindow)
        IsTiltSlideDoor = CSSharedFunctions.CC_IsTiltSlideDoor(SourceWindow)
        IsFoldingDoor = CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)
        IsMultSlideDoor = CSSharedFunctions.CC_IsMultiSlide(SourceWindow)
        IsCorner = CSSharedFunctions.CC_IsCornerSection(SourceWindow)
        IsInUserDevServer = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
        IsVisibleSidelite = CSSharedFunctions.CC_IsVentingSidelite(SourceWindow)
        IsStandAloneComponentPartsScreen = CSSharedFunctions.CC_IsStandAloneComponentPartsScreen(SourceWindow)
        isStandAloneComponentParts = CSSharedFunctions.CC_IsStandAloneComponentParts(SourceWindow)

        If Not SourceWindow.ParentWindowset Is Nothing Then
            If Not SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                WidePanelAnswer = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        'Set DR as exterior door
        If CSSharedFunctions.CC_IsExteriorDoor(SourceWindow) Then
            ' Exterior and sliding door are exclusive: the sliding check runs only when the
            ' exterior check fails, and the FSC flag is only tested for sliding doors.
            IsExteriorDoor = True
            'Set DR as Sliding door
        ElseIf CSSharedFunctions.CC_IsSlidingDoor(SourceWindow) Then
            IsSasharatorDoor = True
            If CSSharedFunctions.CC_IsFSCSlidingDoor(SourceWindow) Then
                IsFSCSlidingDoor = True
            End If
        End If

        If CSSharedFunctions.CC_IsFrenchHinged(SourceWindow) Then
            IsFrenchHinged = True
        End If

        ' Groups the door families this filter serves; without this flag (or with an
        ' all-stationary unit) the routine exits before choosing a screen type, unless it is a
        ' stand-alone parts screen.
        If IsExteriorDoor = True Or IsSasharatorDoor = True Or IsTiltSlideDoor = True Or IsFoldingDoor = True Or IsMultSlideDoor = True Then
            IsPureCraftSeries = True
        End If

        If CSSharedFunctions.CC_IsAllStat(SourceWindow) Then
            IsAllStat = True
        End If

        If CSSharedFunctions.CC_IsComponentPartsStops(SourceWindow) Then
            IsComponentPartsStops = True
        End If

        If CSSharedFunctions.CC_IsComponentPartsExtensionJambs(SourceWindow) Then
            IsComponentPartsConnectorJambs = True
        End If

        If CSSharedFunctions.CC_IsComponentPartsSillOnly(SourceWindow) Then
            IsComponentPartsSillOnly = True
        End If


        ' Only the first matching series substring sets a flag, so a name containing several of
        ' them counts only as the earliest.
        If SourceWindow.SeriesName.ToString.Contains("Latitude") Then
            Is700Series = True
        ElseIf SourceWindow.SeriesName.ToString.Contains("Windquest") Then
            IsWindquestSeries = True
        ElseIf SourceWindow.SeriesName.ToString.Contains("Ultra") Then
            IsUltraSeries = True
        End If

        If IsWindquestSeries Or Is700Series Or Is4500Series Then
            ' Clip availability depends only on these three series flags and feeds most of the
            ' screen-type branches.
            IsVirClipAvailable = True
        End If

        ' And binds tighter than Or, so this reads (any of the four product cases) And
        ' Screen.Visible, Or IsPivotDoor. A pivot door therefore always hides the screen and
        ' exits, even if the screen was already hidden.
        If (SourceWindow.SeriesName.ToString.Contains("Advantage") Or _
        CSSharedFunctions.CC_IsLiftandSlide(SourceWindow) Or _
        (IsFoldingDoor = True And StationaryPanels = "Yes") Or _
        (IsMultSlideDoor = True And IsAllStat = True)) And Screen.Visible = True Or _
        IsPivotDoor = True Then
            Screen.Visible = False
            Exit Sub
        End If

        If isStandAloneComponentParts = True Then
            ' This hides the screen but does not exit, so a stand-alone parts screen continues
            ' below and may be made visible again.
            Screen.Visible = False
        End If

        ' Only door-family units that are not all stationary, or stand-alone component-part
        ' screens, get past this point.
        If (IsPureCraftSeries = False Or IsAllStat = True) And IsStandAloneComponentPartsScreen = False Then
            Exit Sub
        End If

        PanelWidth = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")
        SashOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True, "")
        SashType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        ' Door sill comes from the parent wrapping, not from the window itself.
        AvailableDoorType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")
        Pocket = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Pocket", True, "")
        DRDoorHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True, "")
        DoorHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
        DRSeries = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Series", True, "")

        RProductType = SourceWindow.WindowType

        ' A Door window type marks the unit as stationary, which leaves both pricing flags at
        ' "No".
        If RProductType = WindowTypes.Door Then
            IsStationaryUnit = True
        End If

        PriceList = "No"
        IsScreenBasePrice = "No"
        If IsStationaryUnit = False Then
            PriceList = "Yes"
            IsScreenBasePrice = "Yes"
        End If

        'updated for #45544
        If IsExteriorDoor And (DoorHinging = "ASALL" Or DoorHinging = "ASARR" Or DoorHinging = "ASALR" Or DoorHinging = "ASARL") Then
            IsScreenBasePrice = "Yes"
        End If


        ' An exterior door with a chosen sill other than the two listed values cannot use the
        ' panel-modification screen types; an empty sill leaves availability as it was.
        If IsExteriorDoor = True And AvailableDoorType <> "" Then
            If AvailableDoorType <> "Aluminum" And AvailableDoorType <> "Adjustable Wood Cap" Then IsModifyPanelAvailable = False
        End If

        ' Answering "Yes" to a visible "Modify Panel Widths" dimension also turns off
        ' modified-panel screens. Each level is checked for Nothing or hidden before it is read.
        If IsExteriorDoor Then
            Dim ModPanelWidAns As Dimension = SourceWindow.Dimensions("Modify Panel Widths")


            If Not ModPanelWidAns Is Nothing Then
                If ModPanelWidAns.Visible Then
                    If Not ModPanelWidAns.CurrentAnswer Is Nothing Then
                        If ModPanelWidAns.CurrentAnswer.Visible Then
                            If ModPanelWidAns.CurrentAnswerBackendName = "Yes" Then
                                IsModifyPanelAvailable = False
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' The first matching branch wins, so order matters. Example: 2 panels, French hinged,
        ' inswing, no clip, modify available, non-fiberglass gives "SC7". The same unit with 3
        ' panels fails the "<> 3" test, passes the next two checks, and reaches the SC11 branch,
        ' whose (not French Or French And 3) test is true, so it gets "SC11".
        If IsVivante Or IsVistaLuxeAL = True Then
            ScreenType = "NO"

        ElseIf IsFoldingDoor = True Then
            ScreenType = "FD1" 'ESP_SC13

        ElseIf IsMultSlideDoor = True Then
            ' Any pocket configuration named here, or a corner section, rules out the multi-slide
            ' screen.
            If Pocket = "Pocket on Both Sides" Or Pocket = "Pocket on Left - OSV" Or Pocket = "Pocket on Right - OSV" Or IsCorner = True Then
                ScreenType = "NO" 'ESP_SC13
            Else
                ScreenType = "MS1" 'ESP_SC13 - Top Track Installed
            End If

        ElseIf SashOperation = "Inswing" And IsVistaLuxe = True And IsModifyPanelAvailable = True Then
            'added new screen for vistaluxe inswing sh.
            ScreenType = "SC8" 'ESP_SC8

            'Every one of these has an interior screen for all configurations up to 3 panels.
        ElseIf WidePanelAnswer >= 2 And IsFrenchHinged = True And SashOperation = "Inswing" And IsVirClipAvailable = False And IsModifyPanelAvailable = True And WidePanelAnswer <> 3 And PanelWidth <> "Fiberglass" Then
            ScreenType = "SC7" 'ESP_SC7
        ElseIf IsVirClipAvailable = False And IsModifyPanelAvailable = False Then
            ScreenType = "NO"
        ElseIf WidePanelAnswer = 1 And SashOperation = "Inswing" And IsVirClipAvailable = False And IsModifyPanelAvailable = True And PanelWidth <> "Fiberglass" And IsVisibleSidelite = False Then
            ScreenType = "SC8" 'ESP_SC14
        ElseIf WidePanelAnswer >= 2 And (IsFrenchHinged = False Or IsFrenchHinged = True And WidePanelAnswer = 3) And SashOperation = "Inswing" And IsVirClipAvailable = False And IsModifyPanelAvailable = True And PanelWidth <> "Fiberglass" Then
            ScreenType = "SC11" 'ESP_SC11
        ElseIf WidePanelAnswer >= 2 And IsSasharatorDoor = True And IsVirClipAvailable = True And IsWindquestSeries = False Then
            ScreenType = "SC6-V" 'ESP_SC11
        ElseIf WidePanelAnswer >= 2 And IsSasharatorDoor = True And IsVirClipAvailable = True And IsWindquestSeries = True Then
            ScreenType = "SC6-WQ" 'ESP_SC11
        ElseIf IsExteriorDoor = True And IsVirClipAvailable = True And IsWindquestSeries = False And WidePanelAnswer >= 2 And IsFrenchHinged = False Then
            ScreenType = "SC6-V2"
        ElseIf IsExteriorDoor = True And IsVirClipAvailable = True And IsWindquestSeries = False And Is4500Series = False Then
            ScreenType = "SC6-V3" 'ESP_SC6-V3
        ElseIf WidePanelAnswer >= 2 And IsSasharatorDoor = True And IsVirClipAvailable = False And IsUltraSeries = False And IsVistaLuxe = False Then
            ScreenType = "SC6" 'SC6

        ElseIf WidePanelAnswer >= 2 And IsSasharatorDoor = True And IsVirClipAvailable = False Then
            ScreenType = "SC6-U"
        ElseIf PanelWidth = "Fiberglass" And SashOperation <> "Outswing" Then
            ScreenType = "FG" 'ESP_FG

        ElseIf Is4500Series = True And (IsTiltSlideDoor = True Or (IsExteriorDoor = True And WidePanelAnswer = 2)) Then
            ScreenType = "4500SLD"
        ElseIf Is4500Series = True And (IsExteriorDoor = True And WidePanelAnswer = 1) Then
            ScreenType = "4500NO"

        ElseIf IsVisibleSidelite = True And (SashOperation = "Inswing" Or SashOperation = "Outswing" And DRDoorHardware = "706 Casement Multi-Point") Then
            ScreenType = "SC14" 'ESP_SC14
        ElseIf IsVisibleSidelite = True And SashOperation = "Outswing" And DRDoorHardware = "Single Point Pushout Locks" Then
            ScreenType = "SC15" 'ESP_SC15
        ElseIf IsVisibleSidelite = True And SashOperation = "Outswing" And DRDoorHardware.Contains("No Lock") Then
            ScreenType = "SC17" 'ESP_SC16

        ElseIf IsExteriorDoor = True And RProductType <> WindowTypes.Door And SashOperation = "Outswing" And IsVisibleSidelite = True Then
            ScreenType = "SC14" 'ESP_SC14

        ElseIf IsVisibleSidelite = True And SashOperation = "Outswing" And SashType = "Screen Only" Then
            ScreenType = "SC16"

            'Updated for Task 59377
        Else
            ScreenType = "NO"

        End If

        ' Applied after the chain, so it overrides any type chosen there for 4-panel French
        ' inswing exterior doors with either of the two hinging codes, and it shows UltraScreen.
        If WidePanelAnswer = 4 And IsExteriorDoor = True And IsFrenchHinged = True And SashOperation = "Inswing" And (DoorHinging = "SAASL" Or DoorHinging = "SAASR") Then
            ScreenType = "SC20" 'Is SC8 Screen with SC8 UW Screen
            UltraScreen.Visible = True
        End If

        ' Either prep answer being present hides UltraScreen again, undoing the SC20 step above.
        If Not Screen.Answers("Sliding Screen Prep") Is Nothing Then
            UltraScreen.Visible = False
        End If

        If Not Screen.Answers("Double Sliding Screen Prep") Is Nothing Then
            UltraScreen.Visible = False
        End If

        If ScreenType <> "" Then
            ' Example: "SC7" with unit type "Screen Only" becomes "SC7-LS". Since the type is
            ' never empty, even "NO" gets a suffix, such as "NO-NS".
            If SashType = "Screen Only" Then
                ScreenType = ScreenType & "-LS" 'Lite screen only does not require hinges, slider, or operating frame
            ElseIf SashType = "Sash Only" Or SashType = "Glass Only" Or SashType = "Grille Only" Then
                ScreenType = ScreenType & "-NS" 'No screen required if only selecting the sash, and no operating frame
            ElseIf SashType = "Frame Only" Then
                ScreenType = ScreenType & "-FRM"
            End If
        End If

        'Find Repair Answer Associated With Screentype Variable
        If ScreenType <> "" And Not Screen Is Nothing Then
            ' Every answer starts hidden; one is shown only when the attribute lookup for this
            ' type key and its backend name returns the text "True".
            Screen.HideAllAnswers()
            For Each SAnswer As Answer In Screen.Answers
                PKControlAttributeResult = CommonConstants.PK_LookupAttribute(SourceWindow, "136", ScreenType, SAnswer.BackendName, "-")
                If PKControlAttributeResult = "True" Then
                    SAnswer.Visible = True
                    ' Help images are set only on answers the lookup made visible. A swinging
                    ' screen's image depends on whether the unit is a venting sidelite.
                    If SAnswer.BackendName = "Sliding Screen" Then
                        SAnswer.HelpImage = "QA\Milenix\Images\Screens\SlidingScreen.jpg"
                    ElseIf SAnswer.BackendName = "Swinging Screen" And IsVisibleSidelite = True Then
                        SAnswer.HelpImage = "QA\Milenix\Images\Screens\PushOutSwingingScreen.jpg"
                    ElseIf SAnswer.BackendName = "Swinging Screen" Then
                        SAnswer.HelpImage = "QA\Milenix\Images\Screens\FrenchScreen.jpg"
                    End If
                End If
            Next
        End If

        'Need to change current answer incase translate has changed back end name.
        If IsFoldingDoor Then
            ' Moves a folding door's current "Retractable Screen" answer to the pleated answer
            ' when that answer exists.
            If Screen.CurrentAnswer Is Nothing = False Then
                If Screen.CurrentAnswerBackendName = "Retractable Screen" Then
                    If Screen.Answers("Pleated Retractable Sliding Screen") Is Nothing = False Then
                        Screen.CurrentAnswer = Screen.Answers("Pleated Retractable Sliding Screen")
                    End If
                End If
            End If
        End If

        'Script to remove sliding as an option aka sliding screen visible = false
        If IsExteriorDoor = True Then

            ' Only applies to exterior doors; both flags were set from the stationary test and the
            ' hinging codes earlier.
            If IsScreenBasePrice = "Yes" Then
                If Not Screen.Answers("Sliding Screen") Is Nothing Then
                    Screen.Answers("Sliding Screen").Visible = False
                End If

                If Not Screen.Answers("Sliding Screen Prep") Is Nothing Then
                    Screen.Answers("Sliding Screen Prep").Visible = False
                End If
            End If

            If PriceList = "Yes" And IsVisibleSidelite = False Then
                If Not Screen.Answers("Swinging Screen") Is Nothing Then
                    Screen.Answers("Swinging Screen").Visible = False
                End If
            End If
        End If

        ' Converts prep-only or no-prep answers to "No Screen" on sliding VistaLuxe doors, but
        ' only when "No Screen" is visible, so an answer hidden above is never selected.
        If CSSharedFunctions.QATranslate_IsTranslateAllowed(SourceWindow, 5) Then
            If IsVistaLuxe = True And IsSasharatorDoor = True Then
                If Not Screen.CurrentAnswer Is Nothing Then
                    If Screen.CurrentAnswerBackendName = "Prep Only" Or Screen.CurrentAnswerBackendName = "No Screen - No Prep" Then
                        If Not Screen.Answers("No Screen") Is Nothing Then
                            If Screen.Answers("No Screen").Visible = True Then Screen.CurrentAnswer = Screen.Answers("No Screen")
                        End If
                    End If
                End If
            End If
        End If

        ' Runs before the Screen answer is read back below, so the later logic sees the answer as
        ' it stands after this validation.
        ValidateCurrentQuestion(Screen, SourceWindow)

        'Determines whether or not we need to show the stops, connector jambs, or sill only UltraScreens.

        Dim PanelSashProduct As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen", True, "")
        Dim StationaryProduct As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")

        ' Reads as ((sliding or double sliding) And no clip) Or stand-alone parts screen;
        ' stand-alone parts take their model from the Component Parts section instead.
        If (PanelSashProduct = "Sliding Screen" Or PanelSashProduct = "Double Sliding Screen") And IsVirClipAvailable = False Or IsStandAloneComponentPartsScreen = True Then
            If IsStandAloneComponentPartsScreen = True Then
                StationaryProduct = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Model", True, "")
            End If
            UltraScreen.Visible = True

            ' Exterior doors cannot decline the UltraScreen option.
            If UltraScreen.Answers("No") Is Nothing = False And IsExteriorDoor = True Then
                UltraScreen.Answers.SetVisible(False, "No")
            End If

            ' And binds tighter than Or: Ultra FSC sliding doors, or the named stationary model on
            ' its own, lose the "Yes" answer.
            If IsUltraSeries = True And IsFSCSlidingDoor = True Or StationaryProduct = "Complementary Forgent - Wood" Then
                UltraScreen.Answers.SetVisible(False, "Yes") 'Don't allow full screen on sasharator ultra doors.  Also disable AWV
            End If

            ' A Viewport model swaps UltraScreen for the Screen144 question.
            If StationaryProduct = "Viewport" Then
                UltraScreen.Visible = False
                Screen144.Visible = True
            End If

        End If

        'Remove Retractable screen on stat units
        If Is4500Series And (IsExteriorDoor Or IsTiltSlideDoor) And (SashType = "Complete Unit" Or SashType = "Mull Kit") Then
            StCol.Add("Retractable Screen")
        End If

        'Remove screen for closed stiles on stat
        If SashType = "Frame Only" And (IsExteriorDoor And IsVisibleSidelite = False Or IsSasharatorDoor) Then
            Screen.Visible = False

            If Not UltraScreen Is Nothing Then
                UltraScreen.Visible = False
            End If

        End If

        If Not Screen Is Nothing Then
            ' Frame Only keeps the screen only when no clip is available, because the And binds to
            ' that term alone. Any other unit type outside the list hides it.
            If Not (SashType = "Screen Only" Or SashType = "Complete Unit" Or SashType = "Mull Kit" Or SashType = "Sill Only" Or SashType = "Frame Only" And IsVirClipAvailable = False) Then
                Screen.Visible = False
            End If

            If IsExteriorDoor And IsCorner Then
                Screen.Visible = False
            End If
        End If

        ' This must follow the hiding steps above, since it makes the screen visible again for
        ' folding-door connector jambs whatever they decided.
        If IsComponentPartsConnectorJambs And IsFoldingDoor Then
            Screen.Visible = True
        End If

        If Not UltraScreen Is Nothing And Not Screen Is Nothing Then
            ' Same unit-type test as for Screen but without "Sill Only", so a sill-only unit can
            ' keep Screen while UltraScreen is hidden.
            If Not (SashType = "Screen Only" Or SashType = "Complete Unit" Or SashType = "Mull Kit" Or SashType = "Frame Only" And IsVirClipAvailable = False) Then
                UltraScreen.Visible = False
            End If
        End If

        If IsComponentPartsStops Then
            If Not Screen.Answers("Prep Only") Is Nothing Then
                Screen.Answers("Prep Only").Visible = False
            End If
        End If

        ' Parsed as stand-alone And (sliding door screen Or (sliding door sliding screen And model
        ' is not Viewport) Or exterior door sliding screen). A particular component series then
        ' hides UltraScreen again.
        If IsStandAloneComponentPartsScreen And (ComponentProduct = "Sliding Door Screen" Or ComponentProduct = "Sliding Door Sliding Screen" And StationaryProduct <> "Viewport" Or ComponentProduct = "Exterior Door Sliding Screen") Then
            UltraScreen.Visible = True
            If ComponentProduct = "Exterior Door Sliding Screen" Then
                UltraScreen.Answers("No").Visible = False
            End If
            If DRSeries = "Teutonic Series" Then
                UltraScreen.Visible = False
            End If
        End If

        ' Passes the collected names, possibly none, together with the Screen question.
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, Screen, StCol)

        ValidateCurrentQuestion(Screen, SourceWindow)

        ' UltraScreen and Screen144 are validated last, after all their visibility changes.
        ValidateCurrentQuestion(UltraScreen, SourceWindow)
        ValidateCurrentQuestion(Screen144, SourceWindow)
    End Sub

    ''' <summary>
    ''' Only for stand-alone component-part screens. All answers are hidden, and then at most one is
    ''' shown by matching substrings of the component product, in order. Specific wrap and type
    ''' names are tested before the bare "Screen" catch-all, so "Oak Wrap Screen" shows the oak
    ''' answer rather than "Screen". If nothing matches, all answers stay hidden.
    ''' </summary>
    Private Sub Filter_Screen_StandAloneComponentPartsScreen(ByVal SourceWindow As AWindow, ByRef Screen As Question)
        If Screen Is Nothing Then Exit Sub
        If CSSharedFunctions.CC_IsStandAloneComponentPartsScreen(SourceWindow) = False Then Exit Sub
        Dim CPProduct As String
        Screen.Visible = True
        Screen.HideAllAnswers()

        ' Reads the component product through CommonConstants rather than CSSharedFunctions, which
        ' the other routine uses.
        CPProduct = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Product", True, "")

        If CPProduct.Contains("Pine Wrap Screen") Then
            Screen.Answers.SetVisible(True, "Pine Wrap Screen")
        ElseIf CPProduct.Contains("Alder Wrap Screen") Then
            Screen.Answers.SetVisible(True, "Alder Wrap Screen")
        ElseIf CPProduct.Contains("Oak Wrap Screen") Then
            Screen.Answers.SetVisible(True, "Oak Wrap Screen")
        ElseIf CPProduct.Contains("Fir Wrap Screen") Then
            Screen.Answers.SetVisible(True, "Fir Wrap Screen")
        ElseIf CPProduct.Contains("Mahogany Wrap Screen") Then
            Screen.Answers.SetVisible(True, "Mahogany Wrap Screen")
        ElseIf CPProduct.Contains("Maple Wrap Screen") Then
            Screen.Answers.SetVisible(True, "Maple Wrap Screen")
        ElseIf CPProduct.Contains("Full Screen") Then
            Screen.Answers.SetVisible(True, "Full Screen")
        ElseIf CPProduct.Contains("Half Screen") Then
            Screen.Answers.SetVisible(True, "Half Screen")
        ElseIf CPProduct.Contains("Swinging Screen") Then
            Screen.Answers.SetVisible(True, "Swinging Screen")
        ElseIf CPProduct.Contains("Sliding Screen") Then
            Screen.Answers.SetVisible(True, "Sliding Screen")
        ElseIf CPProduct.Contains("Retractable Screen") Then
            ' Retractable screens for folding or multi-slide products use the pleated answer; all
            ' others use the plain retractable answer.
            If CPProduct.Contains("Folding Door") Or CPProduct.Contains("Folding Window") Or CPProduct.Contains("Multi Slide Door") Then
                Screen.Answers.SetVisible(True, "Pleated Retractable Sliding Screen")
            Else
                Screen.Answers.SetVisible(True, "Retractable Screen")
            End If
        ElseIf CPProduct.Contains("Screen") Then
            Screen.Answers.SetVisible(True, "Screen")
        End If

        ' Called with no window, unlike the calls in the routine above.
        ValidateCurrentQuestion(Screen, Nothing)
    End Sub

#End Region

End Class
