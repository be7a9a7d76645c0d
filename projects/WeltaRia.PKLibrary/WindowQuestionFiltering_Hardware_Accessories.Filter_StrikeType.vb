' These procedures decide, for the window being configured, whether each strike and astragal
' hardware question is shown and which of its answers stay visible. Each one returns at once when
' its question is Nothing, reads the current back-end values of other questions by page and
' question name, and asks CSF predicates about the unit's configuration. It then sets the
' question's Visible to True when its rules hold, prunes individual answers, and ends with
' ValidateCurrentQuestion. None of them sets a question's Visible to False, so a question that
' fails its rules keeps the visibility it had on entry. They share no fields; every value is read
' fresh from SourceWindow.
Imports WeltaRia.Interface
Imports WeltaRia.Unmanaged
Imports System.Math
Imports WeltaRia
Imports CPL = WeltaRia.PKLibrary.CommonConstants
Imports CSF = WeltaRia.PKLibrary.CSSharedFunctions
Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits VSAPKLibrary

#Region "Global Variables"
#End Region

#Region "Page Specific Enhancement Procedures"

#Region "Child Question Procedures"

#Region "Toggle Astragal Child Question(s) Visibility"
    ''' <summary>
    ''' Filters Strike Type (for Astergal Door Types) question visiblity
    ''' </summary>
    ''' <param name="SourceWindow"></param>
    ''' <param name="StrikeType"></param>
    ''' <remarks></remarks>
    ''' 
    Private Sub Filter_StrikeType(ByVal SourceWindow As AWindow, ByRef StrikeType As Question)
        ' Every later step dereferences StrikeType, so a missing question ends the procedure
        ' before any lookups are made.
        If IsNothing(StrikeType) Then Exit Sub
        Dim DoorHardware As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True)
        Dim Boring As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Boring", True)
        Dim DeadlockBore As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Deadlock Bore", True)
        Dim UnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim SashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
        Dim IsAllStat As Boolean = CSF.CC_IsAllStat(SourceWindow)
        Dim IsStatSash As Boolean = CSF.CC_IsStatSash(SourceWindow)
        Dim IsTransom As Boolean = CSF.CC_IsTransom(SourceWindow)
        ' The decision is kept as the string "Yes" or "No". It starts at "No", so only the rule
        ' below can turn the question on.
        Dim ShowApplyStrikeQuestion As String = "No"

        ' VB's And and Or do not short-circuit, so every operand here is evaluated. The question
        ' is enabled for a non-transom fiberglass or steel sash with "No Lock - Display Bore
        ' Options" hardware and some Boring value other than empty or "None", as long as the unit
        ' is neither all-stationary nor a stationary sash.
        If Not IsTransom And (SashMaterial = "Fiberglass" Or SashMaterial.Contains("Steel")) And DoorHardware = "No Lock - Display Bore Options" And (Boring <> "" And Boring <> "None") And Not IsAllStat And Not IsStatSash Then
            ShowApplyStrikeQuestion = "Yes"
        End If

        ' This rule runs after the enabling rule and overrides it. Boring "No" passes the earlier
        ' check because it is neither empty nor "None". For Frame Only units, this is the case
        ' that switches the question back off when neither boring nor deadlock bore was chosen.
        If UnitType = "Frame Only" And (SashMaterial = "Fiberglass" Or SashMaterial.Contains("Steel")) And Boring = "No" And DeadlockBore = "No" Then
            ShowApplyStrikeQuestion = "No"
        End If

        If Not IsNothing(StrikeType) And ShowApplyStrikeQuestion = "Yes" Then
            StrikeType.Visible = True
            ' BOC - 2013.02.11 - Show Ansi and Single only if deadlock bore is None or No
            If Not IsNothing(StrikeType) And (DeadlockBore = "No Deadlock Bore" Or DeadlockBore = "No") Then
                ' With no deadlock bore ("No Deadlock Bore" or "No"), both on-center strikes are
                ' hidden. Each answer lookup is checked for Nothing, so a missing answer name is
                ' simply skipped.
                If Not IsNothing(StrikeType.Answers("4"" on Center")) Then
                    StrikeType.Answers("4"" on Center").Visible = False
                End If
                If Not IsNothing(StrikeType.Answers("5-1/2"" on Center")) Then
                    StrikeType.Answers("5-1/2"" on Center").Visible = False
                End If
            End If
            ' A steel sash that has a deadlock bore keeps only the 5-1/2" on-center answer. An
            ' empty DeadlockBore also lands here, because it is neither "No Deadlock Bore" nor
            ' "No".
            If SashMaterial.Contains("Steel") And Not (DeadlockBore = "No Deadlock Bore" Or DeadlockBore = "No") Then
                StrikeType.HideAllAnswers()
                If Not IsNothing(StrikeType.Answers("5-1/2"" on Center")) Then StrikeType.Answers("5-1/2"" on Center").Visible = True
            End If
            ' Unlike the steel rule, this rule leaves an empty DeadlockBore alone. Any other
            ' deadlock value hides Ansi and Single strikes. For example, a fiberglass sash with a
            ' deadlock bore keeps both on-center answers but loses these two. A steel sash has
            ' already been cut down to 5-1/2" on center, so this step changes nothing there.
            If Not IsNothing(StrikeType) And DeadlockBore <> "No Deadlock Bore" And DeadlockBore <> "No" And DeadlockBore <> "" Then
                If Not IsNothing(StrikeType.Answers("Ansi Strike")) Then
                    StrikeType.Answers("Ansi Strike").Visible = False
                End If
                If Not IsNothing(StrikeType.Answers("Single Strike")) Then
                    StrikeType.Answers("Single Strike").Visible = False
                End If
            End If
            ' EOC - 2013.02.11
        End If

        ' Validation runs on every path past the null check, whether or not the question was shown
        ' above.
        ValidateCurrentQuestion(StrikeType)
    End Sub

    ''' <summary>
    ''' Filters Apply New Strikekes (for Astergal Door Types) question visiblity
    ''' </summary>
    ''' <param name="SourceWindow"></param>
    ''' <param name="ApplyNewStrikes"></param>
    ''' <remarks></remarks>
    ''' 
    Private Sub Filter_ApplyNewStrikes(ByVal SourceWindow As AWindow, ByRef ApplyNewStrikes As Question)
        ' When no question is passed, the procedure returns before any lookups.
        If IsNothing(ApplyNewStrikes) Then Exit Sub
        Dim UnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim DoorHardware As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True)
        Dim PrepForStrikes As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Strike Prep", True)
        Dim IsSlidingDoor As Boolean = CSF.CC_IsSlidingDoor(SourceWindow)
        ' In VB, And binds tighter than Or, so inside the brackets "Single Point Prep" And Not
        ' IsSlidingDoor is a single term. Each of the other hardware values, or a Strike Prep of
        ' "Yes", enables the question regardless of sliding. For example, Astragal Only with
        ' Single Point Prep on a sliding door and Strike Prep "No" stays hidden, while Multi-Point
        ' Prep on the same door is shown.
        If UnitType = "Astragal Only" And (DoorHardware = "2 Point Flushbolt Prep" Or DoorHardware = "Multi-Point w/ 2 Point Flush Bolt Prep" Or
           DoorHardware = "Multi-Point Prep" Or DoorHardware = "Single Point Prep" And Not IsSlidingDoor Or PrepForStrikes = "Yes") Then
            ApplyNewStrikes.Visible = True
            ' For sliding doors, five finish answers are hidden. This is done only inside the
            ' branch that shows the question.
            If IsSlidingDoor Then
                ApplyNewStrikes.Answers("Rustic Umber").Visible = False
                ApplyNewStrikes.Answers("Stainless Steel").Visible = False
                ApplyNewStrikes.Answers("Antique Brass").Visible = False
                ApplyNewStrikes.Answers("Smoky Gray").Visible = False
                ApplyNewStrikes.Answers("Matte Black").Visible = False
            End If
        End If

        ValidateCurrentQuestion(ApplyNewStrikes)
    End Sub

    ''' <summary>
    ''' Filters Strike Prep On Astragal (for Astergal Door Types) question visiblity
    ''' </summary>
    ''' <param name="SourceWindow"></param>
    ''' <param name="StrikePrepOnAstragal"></param>
    ''' <remarks></remarks>
    ''' 
    Private Sub Filter_StrikePrepOnAstragal(ByVal SourceWindow As AWindow, ByRef StrikePrepOnAstragal As Question)
        ' When no question is passed, the procedure returns before any lookups.
        If IsNothing(StrikePrepOnAstragal) Then Exit Sub
        Dim UnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim DoorHardware As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True)

        ' The question is shown only for Sash Only units whose hardware is one of the two 2 Point
        ' Flushbolt Prep values.
        If UnitType = "Sash Only" And (DoorHardware = "2 Point Flushbolt Prep" Or DoorHardware = "2 Point Flushbolt Prep Apply Guts") Then
            StrikePrepOnAstragal.Visible = True
        End If

        ValidateCurrentQuestion(StrikePrepOnAstragal)
    End Sub

    ''' <summary>
    ''' Filters Prep For No Astragal With Gap (for Astergal Door Types) question visiblity
    ''' </summary>
    ''' <param name="SourceWindow"></param>
    ''' <param name="PrepForNoAstragalWithGap"></param>
    ''' <remarks></remarks>
    Private Sub Filter_PrepForNoAstragalWithGap(ByVal SourceWindow As AWindow, ByRef PrepForNoAstragalWithGap As Question)
        ' When no question is passed, the procedure returns before any lookups.
        If IsNothing(PrepForNoAstragalWithGap) Then Exit Sub
        Dim UnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim IsCommercialDoor As Boolean = CSF.CC_IsCommercialDoor(SourceWindow)
        Dim IsFoldingDoor As Boolean = CSF.CC_IsFoldingDoorOrWindow(SourceWindow)
        Dim IsMultiSlide As Boolean = CSF.CC_IsMultiSlide(SourceWindow)
        Dim IsSlidingDoor As Boolean = CSF.CC_IsSlidingDoor(SourceWindow)
        Dim IsVinyl As Boolean = CSF.CC_IsVinyl(SourceWindow)
        Dim IsFrenchHinged As Boolean = CSF.CC_IsFrenchHinged(SourceWindow)
        Dim IsTwoWide As Boolean = CSF.CC_IsTwoWide(SourceWindow)
        ' Both dimensions are fetched by name, and their current answers are read only if both
        ' exist.
        Dim CallWidthDimension As Dimension = SourceWindow.Dimensions("Call Width")
        Dim CallHeightDimension As Dimension = SourceWindow.Dimensions("Call Height")
        Dim CallWidthValue As String = ""
        Dim CallHeightValue As String = ""

        ' If either dimension has no current answer, both values stay "". An empty value is not
        ' "Custom", so a missing call size does not by itself keep the question hidden.
        If Not IsNothing(CallWidthDimension.CurrentAnswer) AndAlso Not IsNothing(CallHeightDimension.CurrentAnswer) Then
            CallWidthValue = SourceWindow.Dimensions("Call Width").CurrentAnswer.DisplayName
            CallHeightValue = SourceWindow.Dimensions("Call Height").CurrentAnswer.DisplayName
        End If

        ' The question is shown for a non-vinyl, French-hinged, two-wide Frame Only unit with
        ' standard, non-Custom call sizes, provided it is not a folding, multi-slide or sliding
        ' door.
        If IsFrenchHinged And IsTwoWide And Not IsVinyl And UnitType = "Frame Only" _
        And Not (CallWidthValue = "Custom" Or CallHeightValue = "Custom") _
        And Not (IsFoldingDoor Or IsMultiSlide Or IsSlidingDoor) Then
            PrepForNoAstragalWithGap.Visible = True
        End If

        ' Commercial doors are limited to the 1/2" gap answer. This runs whether or not the rule
        ' above made the question visible.
        If IsCommercialDoor Then
            PrepForNoAstragalWithGap.HideAllAnswers()
            PrepForNoAstragalWithGap.Answers("Prep for 1/2"" Gap").Visible = True
        End If

        ValidateCurrentQuestion(PrepForNoAstragalWithGap)
    End Sub

    ''' <summary>
    ''' Filters Astergal question visiblity
    ''' </summary>
    ''' <param name="SourceWindow"></param>
    ''' <param name="Astragal"></param>
    ''' <remarks></remarks>
    Private Sub Filter_Astragal(SourceWindow As AWindow, ByRef Astragal As Question)
        ' When no question is passed, the procedure returns before any lookups.
        If IsNothing(Astragal) Then Exit Sub
        Dim UnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim SubUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True)
        Dim Hinging As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)
        Dim Operation As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True)
        Dim DoorHardware As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True)
        Dim DeadBore As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Boring", True)
        Dim IsFoldingDoor As Boolean = CSF.CC_IsFoldingDoorOrWindow(SourceWindow)
        Dim IsMultiSlide As Boolean = CSF.CC_IsMultiSlide(SourceWindow)
        Dim IsSlidingDoor As Boolean = CSF.CC_IsSlidingDoor(SourceWindow)
        Dim IsCommercialDoor As Boolean = CSF.CC_IsCommercialDoor(SourceWindow)
        Dim IsVinyl As Boolean = CSF.CC_IsVinyl(SourceWindow)
        Dim IsFrenchHinged As Boolean = CSF.CC_IsFrenchHinged(SourceWindow)
        Dim IsTwoWide As Boolean = CSF.CC_IsTwoWide(SourceWindow)
        Dim IsThreeWide As Boolean = CSF.CC_IsThreeWide(SourceWindow)
        Dim IsFourWide As Boolean = CSF.CC_IsFourWide(SourceWindow)
        Dim IsInteriorSwingingDoor As Boolean = CSF.CC_IsInteriorSwingingDoor(SourceWindow)
        Dim IsAnyAstragal As Boolean = CSF.CC_IsAnyAstragal(SourceWindow)
        Dim IsVivante As Boolean = CSF.CC_IsVivante(SourceWindow)
        Dim IsVistaLuxeAL As Boolean = CSF.CC_IsVistaLuxeAL(SourceWindow)

        ' Interior swinging doors are treated as inswing. Here Operation is used only in the
        ' active/inactive lookup on the next line.
        If IsInteriorSwingingDoor Then
            Operation = "Inswing"
        End If
        ' The lookup result is used only in the Sash Only test below, where "Stationary" keeps the
        ' question hidden.
        Dim ActiveInactive As String = CPL.PK_LookupAttribute(SourceWindow, "287", Hinging, SubUnitType, Operation)

        ' Because And binds tighter than Or, this is three separate alternatives. The first needs
        ' IsAnyAstragal, excludes vinyl, multi-slide, sliding, Vivante and VistaLuxeAL, and covers
        ' Complete Unit, Mull Kit, or Astragal Only at two to four wide. The second covers Frame
        ' Only or Sill Only at two to four wide and French hinged. The third covers a
        ' French-hinged Sash Only that is not stationary. The second and third skip the
        ' exclusions, so a vinyl two-wide French-hinged Frame Only is still shown.
        If IsAnyAstragal And Not (IsVinyl Or IsMultiSlide Or IsSlidingDoor Or IsVivante Or IsVistaLuxeAL) And ((UnitType = "Complete Unit" Or UnitType = "Mull Kit") Or (UnitType = "Astragal Only" And (IsTwoWide Or IsThreeWide Or IsFourWide))) _
        Or ((UnitType = "Frame Only" Or UnitType = "Sill Only") And (IsTwoWide Or IsThreeWide Or IsFourWide) And IsFrenchHinged) _
        Or UnitType = "Sash Only" And IsFrenchHinged And ActiveInactive <> "Stationary" Then
            Astragal.Visible = True
        End If

        If Not IsNothing(Astragal) Then
            ' The three "No Astragal" gap answers stay visible only for no-lock hardware. That
            ' means "No Lock - No Prep", "No Lock - Custom Prep", or "No Lock - Display Bore
            ' Options" with Boring "None". Interior swinging doors hide them in every case. For
            ' example, Display Bore Options with any other Boring value hides them.
            If Not (DoorHardware = "No Lock - No Prep" Or DoorHardware = "No Lock - Custom Prep" _
            Or (DoorHardware = "No Lock - Display Bore Options" And DeadBore = "None")) _
            Or IsInteriorSwingingDoor Then
                If Not IsNothing(Astragal.Answers("No Astragal - 3/8"" Gap")) Then
                    Astragal.Answers("No Astragal - 3/8"" Gap").Visible = False
                End If
                ' BOC - 2013.02.08 - Hide typical options and show option for no lock - display bore
                If Not IsNothing(Astragal.Answers("No Astragal - 1/2"" Gap")) Then
                    Astragal.Answers("No Astragal - 1/2"" Gap").Visible = False
                End If
                If Not IsNothing(Astragal.Answers("No Astragal - Standard Gap Nominal 3/4""")) Then
                    Astragal.Answers("No Astragal - Standard Gap Nominal 3/4""").Visible = False
                End If
                ' EOC - 2013.02.08
            End If
            ' Whatever the hardware, a "No" answer is hidden whenever the question exists.
            If Not IsNothing(Astragal.Answers("No")) Then
                Astragal.Answers("No").Visible = False
            End If
            ' This step must come after the hiding above. It clears every answer and then re-shows
            ' the 1/2" gap answer for commercial doors, even when that answer was just hidden.
            If IsCommercialDoor Then
                Astragal.HideAllAnswers()
                Astragal.Answers("No Astragal - 1/2"" Gap").Visible = True
            End If
        End If

        ValidateCurrentQuestion(Astragal)
    End Sub

    ''' <summary>
    ''' Filters With Astragal (for No Astragal Door Types) question visiblity
    ''' </summary>
    ''' <param name="SourceWindow"></param>
    ''' <param name="WithAstragal"></param>
    ''' <remarks></remarks>
    Private Sub Filter_WithAstragal(SourceWindow As AWindow, ByRef WithAstragal As Question)
        ' When no question is passed, the procedure returns before any lookups.
        If IsNothing(WithAstragal) Then Exit Sub
        Dim IsStandAlonePartScreen As Boolean = CSF.CC_IsStandAloneComponentPartsScreen(SourceWindow)
        Dim IsFoldingDoor As Boolean = CSF.CC_IsFoldingDoorOrWindow(SourceWindow)
        Dim IsMultiSlide As Boolean = CSF.CC_IsMultiSlide(SourceWindow)
        Dim UnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim SubUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True)
        Dim PrimaryPanel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Primary Panel", True)
        Dim DoorHardware As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True)
        Dim ShowWithAstragals As Boolean = False

        ' BOC - 2013.05.03 - add component with no astragal limitation
        If (IsMultiSlide Or IsFoldingDoor) AndAlso UnitType = "Sash Only" AndAlso CSF.CC_IsCenterOpen(SourceWindow) Then
            ' A sub unit type of "All" shows the question without the sash-position comparison.
            If SubUnitType = "All" Then
                ShowWithAstragals = True
            ElseIf SubUnitType <> "" Then
                ' The sash position is taken from the leading digits of SubUnitType: two
                ' characters first, then one. For example, "10…" gives 10 and "3X…" gives 3. A
                ' non-numeric start leaves the position at 0.
                Dim SashNumberOrdering As Integer = 0
                If IsNumeric(Left(SubUnitType, 2)) Then
                    ' The two-character substring is converted implicitly from String to Integer.
                    SashNumberOrdering = Left(SubUnitType, 2)
                ElseIf IsNumeric(Left(SubUnitType, 1)) Then
                    SashNumberOrdering = Left(SubUnitType, 1)
                End If
                Dim SashLocationsWithAstragal As Integer = 0
                ' to be defective, door must have astragal at all sash locations acording to the masterfile
                If IsMultiSlide Then
                    ' compare sash locations solid panels and extras
                    Dim NumberOfPanels As Integer = CSF.CustomValue("ReturnMultiSlideDoor_NumberOfLeftPanels", SourceWindow.ParentCommon, SourceWindow)
                    ' For multi-slide doors, the expected astragal position is the left-panel
                    ' count from the custom value. A primary panel of "Left Panel - OSV" adds one
                    ' to it.
                    SashLocationsWithAstragal = NumberOfPanels
                    If PrimaryPanel = "Left Panel - OSV" Then SashLocationsWithAstragal = SashLocationsWithAstragal + 1
                ElseIf IsFoldingDoor Then
                    ' compare left panels and sash locations special to determine if without astragal
                    Dim SashLocationsSpecial As String
                    Dim NumberOfLeftPanelsSpecial As Integer = 0
                    ' For folding doors, the left-panel count comes from the Unit page answer. A
                    ' non-numeric answer leaves the count at 0.
                    SashLocationsSpecial = CPL.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Number of Left Panels", True)
                    If IsNumeric(SashLocationsSpecial) Then NumberOfLeftPanelsSpecial = SashLocationsSpecial
                    SashLocationsWithAstragal = NumberOfLeftPanelsSpecial
                    ' A primary panel containing "Left" adds one. With no primary panel, one is
                    ' added only for the odd counts 1, 3, 5 and 7. For example, 3 left panels and
                    ' no primary panel give position 4.
                    If PrimaryPanel.Contains("Left") Then
                        SashLocationsWithAstragal = SashLocationsWithAstragal + 1
                    ElseIf PrimaryPanel = "" Then
                        Select Case NumberOfLeftPanelsSpecial
                            Case 1, 3, 5, 7
                                SashLocationsWithAstragal = SashLocationsWithAstragal + 1
                        End Select
                    End If
                End If
                ' The question is shown only when the parsed sash position equals the computed
                ' position. In the example above, a sub unit type starting with "4" matches.
                If SashNumberOrdering = SashLocationsWithAstragal Then ShowWithAstragals = True
            End If
        End If
        ' BOC - 2013.02.15 - No lock has been removed as an option but legacy doors with no lock should have no needed astragal 
        If ShowWithAstragals Then
            WithAstragal.Visible = True
            ' The "No" answer remains only when the door hardware is "No Lock - No Prep" or has no
            ' value.
            If (IsFoldingDoor Or IsMultiSlide) And Not (DoorHardware = "No Lock - No Prep" Or DoorHardware = "") Then
                WithAstragal.Answers.SetVisible(False, "No")
            End If
        End If
        ' EOC - 2013.02.15
        ValidateCurrentQuestion(WithAstragal)
    End Sub

    ''' <summary>
    ''' Filters AstragalType question visiblity
    ''' </summary>
    ''' <param name="SourceWindow"></param>
    ''' <param name="AstragalType"></param>
    ''' <remarks></remarks>
    Private Sub Filter_AstragalType(ByVal SourceWindow As AWindow, ByRef AstragalType As Question)
        ' When no question is passed, the procedure returns before any lookups.
        If IsNothing(AstragalType) Then Exit Sub
        ' ShowAstragalTypes starts at "No", and only the unit-type rules below set it to "Yes".
        Dim ShowAstragalTypes As String = "No"
        Dim UnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim SubUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True)
        Dim Operation As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True)
        Dim Hinging As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)
        Dim SashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
        Dim Model As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        Dim Astragal As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Astragal", True)
        Dim Screen As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen", True)
        Dim PanelGrain As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Grain", True)
        Dim SeriesDescription As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Product", True)
        Dim IsExteriorDoor As Boolean = CSF.CC_IsExteriorDoor(SourceWindow)
        Dim IsCommercialDoor As Boolean = CSF.CC_IsCommercialDoor(SourceWindow)
        Dim IsVinyl As Boolean = CSF.CC_IsVinyl(SourceWindow)
        Dim IsVistaLuxe As Boolean = CSF.CC_IsVistaLuxe(SourceWindow)
        Dim IsVistaLuxeAL As Boolean = CSF.CC_IsVistaLuxeAL(SourceWindow)
        Dim IsTwoWide As Boolean = CSF.CC_IsTwoWide(SourceWindow)
        Dim IsThreeWide As Boolean = CSF.CC_IsThreeWide(SourceWindow)
        Dim IsFourWide As Boolean = CSF.CC_IsFourWide(SourceWindow)
        Dim IsFrenchHinged As Boolean = CSF.CC_IsFrenchHinged(SourceWindow)
        Dim IsInteriorDoor As Boolean = CSF.CC_IsInteriorDoor(SourceWindow)
        Dim IsNewKDoor As Boolean = CSF.CC_IsNewKDoorPanels(SourceWindow)
        Dim IsStandAlonePartScreen As Boolean = CSF.CC_IsStandAloneComponentPartsScreen(SourceWindow)
        Dim ComponentPartsSeries As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Series", True)

        ' A two-wide exterior door that is not French hinged is treated as having an astragal,
        ' whatever the Astragal answer says. This overrides only the local value.
        If IsTwoWide And Not IsFrenchHinged And IsExteriorDoor Then
            Astragal = "Yes"
        End If

        ' The result is compared only with "Inactive", in the Sash Only rule.
        Dim ActiveInactive As String = CPL.PK_LookupAttribute(SourceWindow, "287", Hinging, SubUnitType, Operation)

        ' Every unit type except Sill Only must pass this gate: an exterior inswing door that is
        ' neither vinyl nor VistaLuxeAL.
        If Not (IsVinyl Or IsVistaLuxeAL) And IsExteriorDoor And Operation = "Inswing" Then
            If UnitType = "Complete Unit" Or UnitType = "Mull Kit" Then
                ' Both halves require Astragal "Yes", so this comes down to two to four wide with
                ' an astragal. A one-wide unit never qualifies here.
                If (IsTwoWide And Astragal = "Yes") Or ((IsThreeWide Or IsFourWide) And Astragal = "Yes") Then
                    ShowAstragalTypes = "Yes"
                End If
            ElseIf UnitType = "Sash Only" Then
                ' Sash Only qualifies when it is either "All" and French hinged, or the inactive
                ' sash. It also needs Astragal "Yes" and must not be a commercial door.
                If UnitType = "Sash Only" And ((SubUnitType = "All" And IsFrenchHinged) Or ActiveInactive = "Inactive") And (Astragal = "Yes" And Not IsCommercialDoor) Then
                    ShowAstragalTypes = "Yes"
                End If
            ElseIf UnitType = "Frame Only" Then
                ' Frame Only ignores the Astragal answer. It needs a non-French two-wide unit, or
                ' any three- or four-wide unit, that is not a commercial door.
                If ((IsTwoWide And Not IsFrenchHinged) Or IsThreeWide Or IsFourWide) And Not IsCommercialDoor Then
                    ShowAstragalTypes = "Yes"
                End If
            ElseIf (UnitType = "Astragal Only" Or UnitType = "Stationary Astragal Only") And Not IsInteriorDoor Then
                ' Astragal Only and Stationary Astragal Only qualify for any door that is not an
                ' interior door.
                ShowAstragalTypes = "Yes"
            End If
        End If

        ' Sill Only skips the exterior and inswing gate. Any Astragal answer other than "No" or
        ' empty shows the question, except on VistaLuxeAL.
        If UnitType = "Sill Only" And Astragal <> "No" And Astragal <> "" And Not IsVistaLuxeAL Then
            ShowAstragalTypes = "Yes"
        End If

        If ShowAstragalTypes = "Yes" Then
            AstragalType.Visible = True
            ' Re-showing every answer clears hiding left from an earlier pass, before the pruning
            ' below. This happens only when the question is shown.
            AstragalType.ShowAllAnswers()
        End If

        If Not IsNothing(AstragalType) Then
            ' A sliding screen on an inswing door hides both low-profile answers.
            If Screen.Contains("Sliding") And Operation = "Inswing" Then
                If Not IsNothing(AstragalType.Answers("Wood Low Profile")) Then
                    AstragalType.Answers("Wood Low Profile").Visible = False
                End If
                If Not IsNothing(AstragalType.Answers("Aluminum Low Profile")) Then
                    AstragalType.Answers("Aluminum Low Profile").Visible = False
                End If
            End If
            If IsVistaLuxe Then
                ' VistaLuxe hides three profiles. If the sliding-screen rule above has also hidden
                ' Aluminum Low Profile, none of the four named profiles stays visible.
                If Not IsNothing(AstragalType.Answers("Wood Low Profile")) Then
                    AstragalType.Answers("Wood Low Profile").Visible = False
                End If
                If Not IsNothing(AstragalType.Answers("Wood High Profile")) Then
                    AstragalType.Answers("Wood High Profile").Visible = False
                End If
                If Not IsNothing(AstragalType.Answers("Aluminum High Profile")) Then
                    AstragalType.Answers("Aluminum High Profile").Visible = False
                End If
            Else
                ' The Craftsman rule applies only to models that are not VistaLuxe. It hides both
                ' aluminum answers.
                If Model = "Craftsman" Then
                    If Not IsNothing(AstragalType.Answers("Aluminum High Profile")) Then
                        AstragalType.Answers("Aluminum High Profile").Visible = False
                    End If
                    If Not IsNothing(AstragalType.Answers("Aluminum Low Profile")) Then
                        AstragalType.Answers("Aluminum Low Profile").Visible = False
                    End If
                End If
            End If
        End If

        ' Unlike the other procedures, this validation call also passes SourceWindow.
        ValidateCurrentQuestion(AstragalType, SourceWindow)
    End Sub

#End Region

#End Region

#End Region

End Class
