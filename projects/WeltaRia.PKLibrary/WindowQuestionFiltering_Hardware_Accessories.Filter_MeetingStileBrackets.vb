' Decides which hardware-accessory questions and answers a window shows: meeting stile brackets,
' auxiliary security lock, that lock's applied option, coastal hardware, operating locking
' hardware and operating hardware. Each filter gets the window and its question by reference and
' returns at once if the question is Nothing. Otherwise it reads current back-end answers of other
' questions and the CC_ product tests, sets Visible on the question or its answers, and finishes
' with ValidateCurrentQuestion. Two filters read answers to questions filtered here ("Meeting
' Stile Brackets" and "Auxiliary Security Lock"), so those current values feed later decisions.
' Where a filter only ever switches a question on, a question its conditions never reach keeps the
' visibility it had on entry.
Imports System.Math
Imports TormeVex.ArrayListFunctions
Imports TormeVex.CommandActionFunctions
Imports TormeVex.CommonConstants
Imports TormeVex.StringFunctions
Imports TormeVex.SystemFunctions
Imports WeltaRia

Imports WeltaRia.PKLibrary.CSSharedFunctions

Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits VSAPKLibrary


#Region " Methods "

#Region " Irregular Sub-Methods - These methods are called from the main MakeApplicable() sub-method, but are not called by the associated regular MakeApplicable() sub-method."

#Region " Hardware - Accessories Section "

    ''' <summary>
    ''' Shows the question only for multi-panel sliding doors with a 2 1/4" frame or panel in one of
    ''' three named series, and only when a component-part sub-unit is oversized or the unit-type or
    ''' four-wide tests hold. Wherever it shows the question it also hides the "White" answer. A
    ''' last check then hides the question for any unit type outside four allowed ones.
    ''' </summary>
    Private Sub Filter_MeetingStileBrackets(ByVal SourceWindow As AWindow, ByRef MeetingStileBrackets As Question)
        If MeetingStileBrackets Is Nothing Then Exit Sub
        Dim IsSlidingDoor As Boolean = CC_IsSlidingDoor(SourceWindow)
        Dim FrameThickness As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Thickness")
        Dim PanelThickness As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Thickness")
        Dim SubUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim Vintage As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage")
        Dim SeriesName As String = SourceWindow.SeriesName.ToString
        Dim Is4Wide214GA As Boolean = CC_Is4Wide214GAwithMeetingStileBracket(SourceWindow)
        ' Despite the name, this holds the panel count from the parent window set's layout. It
        ' stays 0 when there is no parent set or no such layout question, which makes the first
        ' block below fail its "> 1" test.
        Dim IsPanelFourWide As Single = 0

        If SourceWindow.ParentWindowSet IsNot Nothing Then
            If SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                IsPanelFourWide = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        ' VB's And evaluates every operand. For example, a two-wide Ultra Series sliding door with
        ' a 2 1/4" frame passes. A one-wide one, or one whose thicknesses are both other values,
        ' skips straight to the unit-type check.
        If IsSlidingDoor And IsPanelFourWide > 1 And (FrameThickness = "2 1/4""" Or PanelThickness = "2 1/4""") And (SeriesName = "Heritage Series" Or SeriesName = "Ultra Series" Or SeriesName = "VistaLuxe Collection") Then
            ' ParentCommon must exist, although the loop below only walks SubUnits.
            If SourceWindow.ParentCommon IsNot Nothing Then
                Dim Panel As AWindow
                Dim PanelWidthAdjustFlag As Integer
                Dim PanelHeightAdjustFlag As Integer
                ' If the window has no component-part sub-units, the loop body never runs. The
                ' question then keeps its entry visibility even for a Complete Unit.
                For Each Panel In SourceWindow.SubUnits.GetByType(WeltaRia.SubUnitTypes.ComponentPart)
                    ' SinglesAreEqual catches float rounding at the limit, so widths up to and
                    ' including 48.25 count as within range. A width of 48.3 sets the flag to 1.
                    If SinglesAreEqual(Panel.Width, 48.25!) OrElse Panel.Width <= 48.25! Then
                        PanelWidthAdjustFlag = 0
                    Else
                        PanelWidthAdjustFlag = 1
                    End If
                    ' The same rule applies to height against 95.65625: 95.65625 itself is within
                    ' range and anything larger sets the flag.
                    If SinglesAreEqual(Panel.Height, 95.65625!) OrElse Panel.Height <= 95.65625! Then
                        PanelHeightAdjustFlag = 0
                    Else
                        PanelHeightAdjustFlag = 1
                    End If
                    ' VB evaluates this Or bitwise, with True as -1, so any flag of 1 or any true
                    ' condition shows the question. A panel within limits moves on to the next
                    ' component-part sub-unit; the first one that shows the question exits.
                    If (PanelWidthAdjustFlag Or PanelHeightAdjustFlag Or SubUnitType = "Complete Unit" Or SubUnitType = "Mull Kit" Or Is4Wide214GA) = False Then
                        Continue For
                    Else
                        MeetingStileBrackets.Visible = True
                        MeetingStileBrackets.Answers.SetVisible(False, "White")
                        Exit For
                    End If
                Next
            End If
        End If


        ' This runs whether or not the first block ran. A unit type such as "Component Part Kit"
        ' hides the question even if an oversized panel had just shown it.
        If SubUnitType <> "Complete Unit" And SubUnitType <> "Mull Kit" And SubUnitType <> "Frame Only" And SubUnitType <> "Sash Only" Then
            MeetingStileBrackets.Visible = False
        End If

        ' Validation comes after every visibility change, so it sees the final state of the
        ' question and its answers.
        ValidateCurrentQuestion(MeetingStileBrackets)

    End Sub

    ''' <summary>
    ''' First a gate decides whether the question is visible at all. A chain then picks a code, and
    ''' each answer's BackendName is looked up against that code in attribute table "121". Only
    ''' answers whose lookup returns exactly "True" are shown.
    ''' </summary>
    Private Sub Filter_AuxiliarySecurityLockQuestion(ByVal SourceWindow As AWindow, ByRef AuxiliarySecurityLock As Question)

        If AuxiliarySecurityLock Is Nothing Then Exit Sub

        Dim Is4500 As Boolean = CC_Is4500(SourceWindow)
        Dim IsComponentPart As Boolean = CC_IsComponentParts(SourceWindow)
        Dim IsStdVinycasement As Boolean = False
        ' This flag simply mirrors CC_IsVinyl.
        If CC_IsVinyl(SourceWindow) Then IsStdVinycasement = True
        Dim IsForgent As Boolean = CC_IsForgent(SourceWindow)

        Dim IsVistaLuxeArch As Boolean = CC_IsVistaLuxeAL(SourceWindow)
        Dim IsSlidingDoor As Boolean = CC_IsSlidingDoor(SourceWindow)
        Dim Subunittype As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim SubUnitTypeValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type")
        Dim HingeType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging")
        Dim MeetingStileBrackets As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Meeting Stile Brackets")
        Dim VinylPerformance As String = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance")
        Dim WindowSeries As String = SourceWindow.SeriesName.ToString
        Dim ComponentPart As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part")
        Dim PanelWide As Single = 0

        Dim AuxiliaryLockVisibility As String = ""
        Dim BackEndValue As String = ""
        If SourceWindow.ParentWindowset IsNot Nothing Then
            If SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                PanelWide = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        ' The gate starts at "Yes", and any of the three checks below turns it to "No". When it is
        ' "No", the Else branch at the end hides the question.
        Dim VisibleValue As String = "Yes"

        If Is4500 = True And IsSlidingDoor = False Then
            VisibleValue = "No"
        End If

        If IsVistaLuxeArch = True Then
            VisibleValue = "No"
        End If

        If SourceWindow.ProductType.ToString.Contains(ProductTypes.VinylPatioDoor.ToString) And Not IsSlidingDoor Then
            VisibleValue = "No"
        End If

        ' Branches are tried in order and the first match wins. A 4500 or Forgent unit gets SP10
        ' when four panels wide and SP7 otherwise. A vinyl unit that is not a component part gets
        ' SP4. A non-empty meeting stile bracket answer sets the code "NO", which is still used as
        ' a lookup key.
        If VisibleValue = "Yes" Then
            If Is4500 = True Or IsForgent Then
                If PanelWide = 4 Then
                    AuxiliaryLockVisibility = "SP10"
                Else : AuxiliaryLockVisibility = "SP7"
                End If
            ElseIf IsStdVinycasement = True And Not IsComponentPart = True Then
                AuxiliaryLockVisibility = "SP4"
            ElseIf IsStdVinycasement = True And ComponentPart = "Footbolt with Keeper" Then
                AuxiliaryLockVisibility = "SP4-CP"
            ElseIf Not IsStdVinycasement = True And ComponentPart = "Security Lock" Then
                AuxiliaryLockVisibility = "SP-CP2"
            ElseIf MeetingStileBrackets <> "" Then
                AuxiliaryLockVisibility = "NO"
            Else
                ' This is the fallback: four panels wide gives SP8, and any other count gives SP7.
                If Not PanelWide = 4 Then
                    AuxiliaryLockVisibility = "SP7"
                ElseIf PanelWide = 4 Then
                    AuxiliaryLockVisibility = "SP8"
                End If
            End If
            ' And binds tighter than Or, so any one of three cases clears the code and hides every
            ' answer. They are a unit type outside Complete Unit, Mull Kit and Component Part Kit;
            ' Sash Only with sub unit type "All"; or a component part that is neither "Footbolt
            ' with Keeper" nor "Security Lock". Sash Only always meets the first case, so for it
            ' only the Teutonic step below can set a code again.
            If Not Subunittype = "Complete Unit" And Not Subunittype = "Mull Kit" And Not Subunittype = "Component Part Kit" Or Subunittype = "Sash Only" And SubUnitTypeValue = "All" Or _
                (IsComponentPart = True And ComponentPart <> "Footbolt with Keeper") And ComponentPart <> "Security Lock" Then
                AuxiliaryLockVisibility = ""
                AuxiliarySecurityLock.HideAllAnswers()
            End If

            ' For Teutonic sash-only units, four wide with All, Left Center or Right Center gives
            ' SP10. Two or three wide gives SP7 when table "288", keyed by hinging and sub unit
            ' type, returns "Active" or the sub unit type is "All". Any other case leaves the code
            ' empty, so the answers hidden above stay hidden.
            If WindowSeries = "Teutonic Series" And Subunittype = "Sash Only" Then
                If PanelWide = 4 And (SubUnitTypeValue = "All" Or SubUnitTypeValue = "Left Center" Or SubUnitTypeValue = "Right Center") Then
                    AuxiliaryLockVisibility = "SP10"
                ElseIf PanelWide = 2 Or PanelWide = 3 Then
                    Dim Meetingstilebracket As String = PK_LookupAttribute(SourceWindow, "288", HingeType, SubUnitTypeValue, "-")
                    If Meetingstilebracket = "Active" Or SubUnitTypeValue = "All" Then
                        AuxiliaryLockVisibility = "SP7"
                    End If
                End If
            End If

            If AuxiliaryLockVisibility <> "" And AuxiliarySecurityLock IsNot Nothing Then
                ' Every answer is hidden first, so only those the table approves for the chosen
                ' code end up visible.
                AuxiliarySecurityLock.HideAllAnswers()
                Dim Answer As Answer
                For Each Answer In _
                    AuxiliarySecurityLock.Answers
                    BackEndValue = PK_LookupAttribute(SourceWindow, "121", AuxiliaryLockVisibility, Answer.BackendName, "-")
                    If BackEndValue = "True" Then Answer.Visible = True
                    ' These overrides run inside the loop, after each answer's own lookup,
                    ' including the overridden answer's own pass. So the forced hide wins whatever
                    ' order the answers come in.
                    If WindowSeries = "Windquest Series" And VinylPerformance = "Non-Impact" Then If AuxiliarySecurityLock.Answers("Clay (Rustic)") IsNot Nothing Then AuxiliarySecurityLock.Answers("Clay (Rustic)").Visible = False
                    ' Contains matches any performance value with "Impact" in it, so "Non-Impact"
                    ' is excluded separately.
                    If Is4500 = True And VinylPerformance.Contains("Impact") And VinylPerformance <> "Non-Impact" Then If AuxiliarySecurityLock.Answers("No") IsNot Nothing Then AuxiliarySecurityLock.Answers("No").Visible = False
                Next
            End If
        Else
            ' A closed gate hides only the question itself. The visibility of its answers is left
            ' as it was.
            AuxiliarySecurityLock.Visible = False
        End If

        ValidateCurrentQuestion(AuxiliarySecurityLock)
    End Sub

    ''' <summary>
    ''' Shows the question only for 4500 sliding doors of unit type Complete Unit or Mull Kit whose
    ''' auxiliary security lock answer is "White" or "Clay (Rustic)". Otherwise it keeps its entry
    ''' visibility.
    ''' </summary>
    Private Sub Filter_AuxiliarySecurityLockAppliedQuestion(ByVal SourceWindow As AWindow, ByRef AuxiliarySecurityLockApplied As Question)
        If AuxiliarySecurityLockApplied Is Nothing Then Exit Sub
        Dim Is4500 As Boolean = CC_Is4500(SourceWindow)
        Dim IsSlidingDoor As Boolean = CC_IsSlidingDoor(SourceWindow)
        Dim SubUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim FrameAssembly As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Assembly")
        Dim AuxiliarySecurityLock As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Auxiliary Security Lock")

        ' In a single-line If, the statement after the colon belongs to Then. So "Yes" is hidden
        ' for "Frame Knocked Down" only when the question was just shown.
        If Is4500 And (SubUnitType = "Complete Unit" Or SubUnitType = "Mull Kit") And IsSlidingDoor And (AuxiliarySecurityLock = "White" Or AuxiliarySecurityLock = "Clay (Rustic)") Then AuxiliarySecurityLockApplied.Visible = True : If FrameAssembly = "Frame Knocked Down" Then AuxiliarySecurityLockApplied.Answers.SetVisible(False, "Yes")

        ValidateCurrentQuestion(AuxiliarySecurityLockApplied)

    End Sub

    ''' <summary>
    ''' Each rule overwrites the gate value, so later lines win over earlier ones. For example, a
    ''' vinyl Component Part Kit with "Keeper" is set to "No" by the unit-type rule, back to "Yes"
    ''' by the kit rule, and to "No" again only if door hardware is "Undecided". The gate can only
    ''' show the question; it never hides it.
    ''' </summary>
    Private Sub Filter_CoastalHardware(ByVal SourceWindow As AWindow, ByRef CoastalHardware As Question)
        If CoastalHardware Is Nothing Then Exit Sub
        Dim IsCasement As Boolean = CC_IsCasement(SourceWindow)
        Dim IsInswingCasement As Boolean = CC_IsInswingCasement(SourceWindow)
        Dim IsAwning As Boolean = CC_IsAwning(SourceWindow)
        Dim IsCasementBay As Boolean = CC_IsCasementBay(SourceWindow)
        Dim IsCasementBow As Boolean = CC_IsCasementBow(SourceWindow)
        Dim DoorHardware As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware")
        Dim HardwareApplied As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "With Hardware")
        Dim IsVistaLuxeArch As Boolean = CC_IsVistaLuxeAL(SourceWindow)
        Dim ComponentPart As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part")
        Dim SubunitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim Vintage As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage")
        Dim IsVinyl As Boolean = CC_IsVinyl(SourceWindow)
        Dim IsWindquest As Boolean = CC_IsWindquest(SourceWindow)
        Dim IsLatitude As Boolean = CC_IsLatitude(SourceWindow)
        Dim IsSlidingDoor As Boolean = CC_IsSlidingDoor(SourceWindow)
        Dim IsLooseFrameOrSash As Boolean = CC_IsLooseFrameOrSash(SourceWindow)
        Dim IsAllStat As Boolean = CC_IsAllStat(SourceWindow)
        Dim IsStatSash As Boolean = CC_IsStatSash(SourceWindow)
        Dim Is4500 As Boolean = CC_Is4500(SourceWindow)

        Dim VisibleValue As String = "Yes"

        ' "Single Point Prep" is matched with Contains, so any door hardware value that includes
        ' it closes the gate. The other values must match exactly.
        If DoorHardware = "Multi-Point Prep" Or DoorHardware.Contains("Single Point Prep") Or DoorHardware = "Dallas Multi-Point Prep" Or _
        DoorHardware = "Dual Point Flush Pull Prep" Or DoorHardware = "#404 Multi-Point Prep" Or DoorHardware = "Madison Dual Point Prep" Or DoorHardware = "No Lock - No Prep" Or DoorHardware = "No Lock - Display Bore Options" Then VisibleValue = "No"
        If (IsCasement Or IsAwning Or IsInswingCasement Or IsCasementBay Or IsCasementBow) And Not IsVinyl = True Then VisibleValue = "No"
        If SubunitType <> "Complete Unit" And SubunitType <> "Mull Kit" And SubunitType <> "Sash Only" And SubunitType <> "Frame Only" Then VisibleValue = "No"
        If HardwareApplied = "No" And IsLooseFrameOrSash Then VisibleValue = "No"
        If SubunitType = "Frame Only" And Not IsVinyl Then VisibleValue = "No"
        If IsStatSash Or IsAllStat Then VisibleValue = "No"
        If Is4500 = True Then VisibleValue = "No"
        If IsVistaLuxeArch = True Then VisibleValue = "No"
        If SourceWindow.ProductType.ToString.Contains(ProductTypes.VinylPatioDoor.ToString) And Not IsSlidingDoor Then VisibleValue = "No"
        If SubunitType = "Component Part Kit" And IsVinyl = True And (ComponentPart = "Hinge Arm LL" Or ComponentPart = "Hinge Arm UL" Or ComponentPart = "Hinge Arm" Or ComponentPart = "Hinge Track LL" Or ComponentPart = "Hinge Track UL" Or ComponentPart = "Keeper" Or ComponentPart = "Operator Bracket" Or ComponentPart = "Single Point Lock" Or ComponentPart = "Panel Rollers" Or ComponentPart = "10"" Egress Hinge Arm" Or ComponentPart = "10"" Hinge Arm" Or ComponentPart = "13"" Hinge Arm" Or ComponentPart = "Hinge Arm Pair") Then VisibleValue = "Yes"
        If SubunitType = "Component Part Kit" And IsVinyl = False And ComponentPart = "Panel Rollers" And Vintage = "Pre-#306" Then VisibleValue = "Yes"
        If Not CoastalHardware Is Nothing Then If DoorHardware = "Undecided" Then VisibleValue = "No"
        If Not CoastalHardware Is Nothing And VisibleValue = "Yes" Then CoastalHardware.Visible = True
        ' For Windquest sliding doors the "No" answer is hidden whatever the gate decided.
        If Not CoastalHardware Is Nothing Then If Not CoastalHardware.Answers("No") Is Nothing And IsWindquest And IsSlidingDoor Then CoastalHardware.Answers("No").Visible = False
        ' Both statements after the colon belong to Then. For Latitude sliders with dual-point
        ' hardware, "Yes" is hidden and "Yes - Rollers Only" is shown in its place.
        If Not CoastalHardware Is Nothing Then If IsLatitude And IsSlidingDoor And DoorHardware.Contains("Dual Point") Then CoastalHardware.Answers.SetVisible(False, "Yes") : CoastalHardware.Answers.SetVisible(True, "Yes - Rollers Only")

        ValidateCurrentQuestion(CoastalHardware)

    End Sub

    ''' <summary>
    ''' Shows the question only for Ultra crank-out casements or awnings of an allowed unit type
    ''' whose window hardware does not contain "Marvel". A price book below 4 blocks it.
    ''' </summary>
    Private Sub Filter_OperatingLockinglHardware(ByVal SourceWindow As AWindow, ByRef OperatingLockingHardware As Question)
        If OperatingLockingHardware Is Nothing Then Exit Sub
        Dim IsCasement As Boolean = CC_IsCasement(SourceWindow)
        Dim IsAwning As Boolean = CC_IsAwning(SourceWindow)
        Dim IsUltra As Boolean = CC_IsUltra(SourceWindow)
        Dim IsHeritage As Boolean = CC_IsHeritage(SourceWindow)
        Dim IsVistaLuxe As Boolean = CC_IsVistaLuxe(SourceWindow)
        Dim IsClassic As Boolean = CC_IsClassic(SourceWindow)
        Dim SubunitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim Vintage As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage")
        Dim Model As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
        Dim ApplyHardware As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Apply Hardware")
        Dim WindowHardware As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Hardware")
        ' Sash Only counts only when hardware is applied. Complete Unit, Mull Kit and Frame Only
        ' count on their own.
        Dim VALocking As Boolean = ((IsCasement Or IsAwning) And (SubunitType = "Complete Unit" Or SubunitType = "Mull Kit" Or SubunitType = "Frame Only" Or (SubunitType = "Sash Only" And ApplyHardware = "Yes")))

        ' The test passes when there is no quote or the price book is 4 or more, so book 3 blocks
        ' and book 4 allows. AndAlso keeps PriceBook from being read on a missing quote.
        If VALocking And Not (Not LibraryObject.Quote Is Nothing AndAlso LibraryObject.Quote.PriceBook < 4) Then
            If IsUltra And Model.Contains("Crank Out") And Not WindowHardware.Contains("Marvel") Then OperatingLockingHardware.Visible = True
        End If
        ValidateCurrentQuestion(OperatingLockingHardware)
    End Sub

    ''' <summary>
    ''' Uses a wider set of window types than the locking filter, including French casements, bays
    ''' and bows. It shows the question for Ultra, Heritage or Classic crank-outs without Marvel
    ''' hardware, or for VistaLuxe with "Standard - Encore". Four separate rules then remove the
    ''' "E-Gard Plus" answer.
    ''' </summary>
    Private Sub Filter_OperatingHardware(ByVal SourceWindow As AWindow, ByRef OperatingHardware As Question)
        If OperatingHardware Is Nothing Then Exit Sub
        Dim IsCasement As Boolean = CC_IsCasement(SourceWindow)
        Dim IsFrenchCasement As Boolean = CC_IsFrenchCasement(SourceWindow)
        Dim IsAwning As Boolean = CC_IsAwning(SourceWindow)
        Dim IsCasementBay As Boolean = CC_IsCasementBay(SourceWindow)
        Dim IsCasementBow As Boolean = CC_IsCasementBow(SourceWindow)
        Dim IsUltra As Boolean = CC_IsUltra(SourceWindow)
        Dim IsHeritage As Boolean = CC_IsHeritage(SourceWindow)
        Dim IsVistaLuxe As Boolean = CC_IsVistaLuxe(SourceWindow)
        Dim IsClassic As Boolean = CC_IsClassic(SourceWindow)
        Dim SubunitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim Vintage As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage")
        Dim Model As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
        Dim ApplyHardware As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Apply Hardware")
        Dim WindowHardware As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Hardware")
        Dim WindowType As WindowTypes = SourceWindow.WindowType
        Dim VALocking As Boolean = ((IsCasement Or IsFrenchCasement Or IsAwning Or IsCasementBay Or IsCasementBow) And (SubunitType = "Complete Unit" Or SubunitType = "Mull Kit" Or SubunitType = "Frame Only" Or (SubunitType = "Sash Only" And ApplyHardware = "Yes")))

        If VALocking = True Then
            If ((IsUltra Or IsHeritage Or IsClassic) And Model.Contains("Crank Out") And Not WindowHardware.Contains("Marvel")) Or (IsVistaLuxe And WindowHardware = "Standard - Encore") Then
                OperatingHardware.Visible = True
                ' Unlike the locking filter, a price book below 4 does not hide the question here.
                ' It only removes "E-Gard Plus" and marks the question as answered by the
                ' price-book rule.
                If (Not LibraryObject.Quote Is Nothing AndAlso LibraryObject.Quote.PriceBook < 4) Then
                    OperatingHardware.Answers.SetVisible(False, "E-Gard Plus")
                    OperatingHardware.AnsweredBy = AnsweredBy.ProgramAutomaticAutoPriceBook
                End If
                ' The width test is strict, so a 30-wide single-arm unit keeps "E-Gard Plus" and a
                ' 30.5-wide one loses it.
                If WindowHardware.Contains("Single Arm") And SourceWindow.Width > 30 Then OperatingHardware.Answers.SetVisible(False, "E-Gard Plus")
                If IsFrenchCasement Then OperatingHardware.Answers.SetVisible(False, "E-Gard Plus")
                If Model = "XL Crank Out" And (IsCasement Or IsCasementBay Or IsCasementBow) Then OperatingHardware.Answers.SetVisible(False, "E-Gard Plus")
            End If
            ' A split transom hides the question even if it was just shown. The check only runs
            ' inside the VALocking branch.
            If WindowType = WindowTypes.Split_Transom Then OperatingHardware.Visible = False
        End If
        ' Unlike the other filters, this one passes the window to validation as well.
        ValidateCurrentQuestion(OperatingHardware, SourceWindow)
    End Sub

#End Region

#End Region

#End Region

End Class
