' Decides, for one sub-mull group of a wrapping, whether the JambsApplied and JambsExact questions
' are shown and which JambsApplied answers are switched off. Validate_JambsAppliedExact first
' scans every window in the group and ORs per-unit checks into Boolean flags. It then reads the
' wrapping's jamb-depth answers to get the deepest jamb depth, and walks the group's mulls to
' settle three flags: ExactCasingFlag, ExactMixCasingFlag and MixCasingFlag. Those flags drive the
' answer visibility at the end, and both questions are validated only after that. The class is
' partial and inherits WeltaRia.VSAPKLibrary, whose inherited helpers
' (GetQuestionCurrentBackEndValue, the CC_Is checks, Frac2Num) supply the answers and unit checks
' used here.
Imports PK2.Infragistics.Win.UltraWinTabControl
Imports PK200
Imports [Interface]
Imports System.Text.RegularExpressions
Imports WeltaRia
Imports WeltaRia.VSAWrapping

Partial Public Class WrappingQuestionFiltering_Casing
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Both questions are passed ByRef and changed in place: their Visible property, some of their
    ''' answers' visibility, and then validation. SourceWrap supplies the wrapping-level casing
    ''' answers, and oSMG supplies the windows (WIDs) and mulls being judged.
    ''' </summary>
    Private Sub Validate_JambsAppliedExact(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef JambsApplied As Question, ByRef JambsExact As Question)
        ' If either question is missing, the method returns before touching anything, so neither
        ' question nor recalc list is changed.
        If JambsApplied Is Nothing Or JambsExact Is Nothing Then Exit Sub

        Dim Component_Back_Order As Boolean
        Dim UnderMix_Out As Boolean
        Dim slideDoor As Boolean
        Dim slideDoorTrans As Boolean
        Dim slideWindow As Boolean
        Dim slideWindowTrans As Boolean
        Dim caseAwnngPict As Boolean
        Dim caseAwnngPictTrans As Boolean
        Dim foldDoorWindow As Boolean
        Dim extJambsbyOthers As Boolean
        Dim JambsAcq As Boolean
        Dim LooseStops As Boolean
        Dim JambDepthGroup As String
        Dim vsaWindow As AWindow
        Dim StringObj As String
        Dim OperationAnswer As String
        Dim ModelAnswer As String
        Dim WallDruWndJambs As Boolean
        Dim WallDruCasgJambs As Boolean
        Dim ImpactMissileGroup As Boolean
        Dim InswingInBack As Boolean
        Dim SgitInBack As Boolean
        Dim InFilter_A As Boolean
        Dim InFilter_B As Boolean
        Dim VLEndTrimFrameThickness As Boolean
        Dim ReplacementFrame
        Dim InteriorFlushCasing As String
        Dim ApplyJamb As Boolean
        Dim MixCasingFlag As Boolean
        Dim ExactCasingFlag As Boolean
        Dim ExactMixCasingFlag As Boolean
        Dim CasgDoor As Boolean
        Dim VlxEndTrimInSet As Boolean
        Dim VlxSet As Boolean
        Dim VlEndTrim As Boolean
        Dim InFilter_C As Boolean
        Dim ForgntCasing As Boolean
        Dim vinylUnit As Boolean
        Dim SlideDoorOrSetHasClad2_25 As Boolean
        Dim SlidingDoorUnit As Boolean
        Dim HeritageSlidingDoorAttribute As String
        Dim VlxEndTrimInItOrUltra As Boolean
        Dim CatchStrGroup As String
        Dim DefaultJambDepth As String
        Dim UnitTypeAnswer As String
        Dim AllAnswer As String
        Dim JambDepth2 As String
        Dim JambDepth3 As String
        Dim JambBase As String
        Dim JambBuildUp As String
        Dim PrepID As String
        Dim StoolPrep As String
        Dim CasingStops As String
        Dim PrepInstall As String
        Dim WoodDepthCalc As Double
        Dim JambBaseCalc As Double
        Dim ExtJmbBaseCalc As Double
        Dim calcJambDepth2 As Double
        Dim calcJambDepth3 As Double
        Dim InteriorFrame As String
        Dim PrepInstall_A As String
        Dim ExtJamb_PocketFrame As Boolean
        Dim ExtJamb_BadgerSelected As Boolean
        Dim WinQstInsJambs As Boolean
        Dim TeutsInsJambs As Boolean
        Dim AccInsJb15 As Boolean
        Dim ExtJambFolding As Boolean
        Dim AccessoryPresent As Boolean
        Dim CornerMullPresent As Boolean
        Dim UnderMix_Out_C As Boolean
        Dim VlsaMullOptionBackendName As String


        ' Read once here, then used at two points: the "??" test that guards all the depth work
        ' and the JB group exclusion list for showing JambsExact.
        JambDepthGroup = GetJambDepthGroupID(SourceWrap, oSMG)

        ' WIDs(0) is read with no count check, so the group must hold at least one window. Unit
        ' Type is taken from this first window only, while most other answers below are read per
        ' unit.
        vsaWindow = oSMG.WIDs(0)

        UnitTypeAnswer = GetQuestionCurrentBackEndValue(vsaWindow, "Unit", "Unit Type")

        ' Every flag starts False except ApplyJamb, which starts True. In the loop, flags can only
        ' go from False to True, while ApplyJamb can only go from True to False.
        ExtJamb_PocketFrame = False
        JambsAcq = False
        slideDoor = False
        slideDoorTrans = False
        InswingInBack = False
        slideWindowTrans = False
        caseAwnngPict = False
        caseAwnngPictTrans = False
        VlxEndTrimInItOrUltra = False
        VlEndTrim = False
        VlxSet = False   '4554
        ExtJambFolding = False
        VlxEndTrimInSet = False
        slideWindow = False
        foldDoorWindow = False
        extJambsbyOthers = False
        ReplacementFrame = False
        WinQstInsJambs = False
        TeutsInsJambs = False
        ForgntCasing = False
        SgitInBack = False
        vinylUnit = False
        AccInsJb15 = False
        ExtJamb_BadgerSelected = False
        UnderMix_Out = False
        UnderMix_Out_C = False
        InFilter_B = False
        CasgDoor = False
        ApplyJamb = True
        LooseStops = False
        Component_Back_Order = False
        ImpactMissileGroup = False
        VLEndTrimFrameThickness = False
        SlideDoorOrSetHasClad2_25 = False
        InFilter_A = False
        InFilter_C = False

        ' Each flag ends True when any window in the group matches. Window order matters only
        ' where a cumulative flag is read inside the loop: JambsAcq below, and
        ' VlxEndTrimInItOrUltra in the transom check.
        For icntr = 0 To oSMG.WIDs.Count - 1
            If CC_IsExteriorDoor(oSMG.WIDs.Item(icntr)) Then ExtJamb_PocketFrame = True
            If CC_IsSwingingDoorTransom(oSMG.WIDs.Item(icntr)) Then ExtJambFolding = True
            If CC_IsVistaLuxeDirectSet(oSMG.WIDs.Item(icntr)) Then VlxSet = True   '4554

            If CC_IsSlidingDoor(oSMG.WIDs.Item(icntr)) Then slideDoor = True
            If CC_IsSlidingDoorTransom(oSMG.WIDs.Item(icntr)) Then slideDoorTrans = True
            If CC_IsInswingCasement(oSMG.WIDs.Item(icntr)) Or CC_IsInswingFrenchCasement(oSMG.WIDs.Item(icntr)) Then slideWindow = True
            If CC_IsTiltTurn(oSMG.WIDs.Item(icntr)) Then slideWindowTrans = True
            If CC_IsHeritage(oSMG.WIDs.Item(icntr)) Then caseAwnngPict = True
            If CC_IsUltra(oSMG.WIDs.Item(icntr)) Then caseAwnngPictTrans = True
            If CC_IsVistaLuxe(oSMG.WIDs.Item(icntr)) Then VlxEndTrimInItOrUltra = True
            If CC_IsVistaLuxe(oSMG.WIDs.Item(icntr)) And Not CC_IsComplementaryProducts(oSMG.WIDs.Item(icntr)) Then VlEndTrim = True
            If CC_IsMultiSlide(oSMG.WIDs.Item(icntr)) Then foldDoorWindow = True
            If CC_IsComponentPartsExtensionJambs(oSMG.WIDs.Item(icntr)) Then extJambsbyOthers = True
            If CC_IsVinyl(oSMG.WIDs.Item(icntr)) Then vinylUnit = True

            If CC_IsFoldingDoorOrWindow(oSMG.WIDs.Item(icntr)) Then JambsAcq = True
            If CC_IsComplementaryProducts(oSMG.WIDs.Item(icntr)) Then LooseStops = True

            If CC_IsCasement(oSMG.WIDs.Item(icntr)) Then UnderMix_Out = True
            If CC_IsAwning(oSMG.WIDs.Item(icntr)) Then UnderMix_Out_C = True
            If CC_IsAuthComponentBackOrder(oSMG.WIDs.Item(icntr)) Then Component_Back_Order = True
            If CC_IsCasementAwningPicture(oSMG.WIDs.Item(icntr)) Then InFilter_A = True
            If CC_IsUserOnDevServer(oSMG.WIDs.Item(icntr)) Then InFilter_C = True

            StringObj = GetQuestionCurrentBackEndValue(oSMG.WIDs.Item(icntr), "Performance", "Performance")

            ' A substring match, so any Performance answer containing "Impact Missile" sets
            ' ImpactMissileGroup.
            If StringObj.Contains("Impact Missile") Then ImpactMissileGroup = True

            OperationAnswer = GetQuestionCurrentBackEndValue(oSMG.WIDs.Item(icntr), "Unit", "Operation")

            ' InswingInBack becomes True if any unit is Inswing. ApplyJamb stays True only if
            ' every unit is Inswing, because one unit with another operation clears it for good.
            If OperationAnswer = "Inswing" Then
                InswingInBack = True
            Else
                ApplyJamb = False
            End If

            If oSMG.WIDs(icntr).ProductConfiguration = ProductConfigurations.AlgonquinSwingDoor Or _
               oSMG.WIDs(icntr).ProductConfiguration = ProductConfigurations.AlgonquinFrenchDoor Then
                SgitInBack = True
            End If

            StringObj = GetQuestionCurrentBackEndValue(oSMG.WIDs.Item(icntr), "Hardware-Accessories", "Screen Mounting Location")

            ' JambsAcq is cumulative, so this fires for a unit whose screen mounting is "Extension
            ' Jamb" only if that unit or an earlier one in WIDs order passed
            ' CC_IsFoldingDoorOrWindow.
            If JambsAcq And StringObj = "Extension Jamb" Then ExtJamb_BadgerSelected = True

            ModelAnswer = GetQuestionCurrentBackEndValue(oSMG.WIDs.Item(icntr), "Unit", "Model")

            ' An exact string match, including the embedded inch mark. Any other model wording
            ' leaves ReplacementFrame unchanged.
            If ModelAnswer = "Replacement : 3 1/4"" Frame" Then ReplacementFrame = True

            CatchStrGroup = oSMG.WIDs(icntr).SeriesName.ToString

            ' Each exact series-name match sets its own flag. Here: WinQstInsJambs, TeutsInsJambs,
            ' ForgntCasing and AccInsJb15.
            If CatchStrGroup = "Windquest Series" Then
                WinQstInsJambs = True
            End If

            If CatchStrGroup = "Teutonic Series" Then
                TeutsInsJambs = True
            End If

            If CatchStrGroup = "Forgent Series" Then
                ForgntCasing = True
            End If

            If CatchStrGroup = "Vivante Windows and Doors" Then
                AccInsJb15 = True
            End If

            ' And binds tighter than Or, so this reads (type contains "Door" and configuration
            ' lacks "Transom") or type contains "Sidelite". A sidelite sets CasgDoor even when its
            ' configuration names a transom.
            If oSMG.WIDs(icntr).ProductType.ToString.Contains("Door") And Not oSMG.WIDs(icntr).ProductConfiguration.ToString.Contains("Transom") _
                Or oSMG.WIDs(icntr).ProductType.ToString.Contains("Sidelite") Then
                CasgDoor = True
            End If

            ' VlxEndTrimInSet needs a CC_IsSwingingDoorTransom unit that is Inswing and either has
            ' the "Match Inswing Profile" model or follows some CC_IsVistaLuxe unit seen so far in
            ' the loop.
            If CC_IsSwingingDoorTransom(oSMG.WIDs.Item(icntr)) Then
                '// This sets If the casing should even be able to be applied

                If OperationAnswer = "Inswing" Then
                    If ModelAnswer = "Match Inswing Profile" Or VlxEndTrimInItOrUltra = True Then
                        VlxEndTrimInSet = True
                    End If
                End If
            End If

            StringObj = GetQuestionCurrentBackEndValue(oSMG.WIDs.Item(icntr), "Unit", "Frame Thickness")

            ' A frame thickness of exactly 2 1/4 inch on any unit sets VLEndTrimFrameThickness.
            ' The jamb-out-3 branch reads it to fall back from the fixed 5 depth limit to the
            ' jamb-base comparison.
            If StringObj = "2 1/4""" Then
                VLEndTrimFrameThickness = True
            End If

            SlidingDoorUnit = CC_IsSlidingDoor(oSMG.WIDs.Item(icntr))

            ' If the unit is a sliding door and of heritage series and not corporate catalog. These units need a cladPart.
            HeritageSlidingDoorAttribute = GetQuestionCurrentBackEndValue(oSMG.WIDs.Item(icntr), "Unit", "Clad Profile")
            ' Any Clad Profile answer other than exactly "Yes", including an empty one, counts
            ' here.
            If oSMG.WIDs.Item(icntr).SeriesName = "Heritage Series" And SlidingDoorUnit And HeritageSlidingDoorAttribute <> "Yes" Then
                SlideDoorOrSetHasClad2_25 = True
            End If

        Next

        InteriorFlushCasing = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Flush Interior Look")

        ' InFilter_B comes from the wrapping, not from a unit. Later it forces jambsExactFlag and
        ' hides the "No" answer of JambsExact.
        If InteriorFlushCasing = "Yes" Then
            InFilter_B = True
        End If

        AllAnswer = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb All Units Individually to Full Jamb Depth")


        ' These defaults are also the outcome when the depth condition below fails. In that case
        ' only MixCasingFlag is set, so only the "Mixed" answer is switched off at the end.
        ExactCasingFlag = False
        ExactMixCasingFlag = False
        MixCasingFlag = True

        ' Collects the names of answers whose visibility changed and must be recalculated. It is
        ' handed to ValidateInternalAnswers at the end.
        Dim recalcNeeded As New List(Of String)
        ' The whole depth and mull analysis runs only for the four listed unit types or when
        ' extJambsbyOthers is set. The jamb depth group must also differ from "??", unless a
        ' CC_IsMultiSlide unit is present.
        If (UnitTypeAnswer = "Complete Unit" _
                Or UnitTypeAnswer = "Mull Kit" _
                Or UnitTypeAnswer = "Frame Only" _
                Or UnitTypeAnswer = "Parts Only" _
                Or extJambsbyOthers) And (Not JambDepthGroup = "??" Or foldDoorWindow) Then

            ' The variable names do not match the questions: CasingStops holds the "Other Jamb
            ' Depth" answer and PrepID holds the "Casing Stops" answer.
            DefaultJambDepth = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Depth")
            JambDepth2 = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Depth 2")
            JambDepth3 = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Depth 3")
            JambBase = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Base", False)
            JambBuildUp = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Build-up")
            StoolPrep = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Stool Prep")
            CasingStops = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Other Jamb Depth")
            PrepID = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Casing Stops")
            InteriorFrame = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Interior Frame Prep")

            ' Resetting to 0 means an empty answer adds nothing. With all three depth answers
            ' empty, WoodDepthCalc stays 0 and cannot exceed a non-negative jamb base.
            WoodDepthCalc = 0
            JambBaseCalc = 0
            ExtJmbBaseCalc = 0

            ' WoodDepthCalc becomes the largest of the three jamb depth answers. If Frac2Num
            ' returns 4.5, 6.5 and 5 for them, WoodDepthCalc ends as 6.5.
            If Not DefaultJambDepth = "" Then
                WoodDepthCalc = Frac2Num(DefaultJambDepth)
            End If

            If Not JambDepth2 = "" Then
                calcJambDepth2 = Frac2Num(JambDepth2)
                If calcJambDepth2 > WoodDepthCalc Then
                    WoodDepthCalc = calcJambDepth2
                End If
            End If

            If Not JambDepth3 = "" Then
                calcJambDepth3 = Frac2Num(JambDepth3)
                If calcJambDepth3 > WoodDepthCalc Then
                    WoodDepthCalc = calcJambDepth3
                End If
            End If

            If Not JambBase = "" Then
                JambBaseCalc = Frac2Num(JambBase)
            End If

            If Not CasingStops = "" Then
                ExtJmbBaseCalc = Frac2Num(CasingStops)
            End If

            ' When ForgntCasing is set and Jamb Depth is "Other", the converted "Other Jamb Depth"
            ' value replaces the maximum outright, even if it is smaller.
            If ForgntCasing Then
                If DefaultJambDepth = "Other" Then
                    WoodDepthCalc = ExtJmbBaseCalc
                End If
            End If

            ' And binds tighter than Or, so there are two cases. Without a CC_IsMultiSlide unit,
            ' the depth must exceed the jamb base and the group must be outside JB5, JB6, JB15,
            ' JB20 and JB22. With one, a Jamb Build-up other than empty or "None" is enough.
            ' Example: no multi-slide, depth 6.5, base 4.5, group "JB9" passes.
            If foldDoorWindow = False And WoodDepthCalc > JambBaseCalc And Not (JambDepthGroup = "JB6" Or JambDepthGroup = "JB5" Or JambDepthGroup = "JB15" Or JambDepthGroup = "JB20" Or JambDepthGroup = "JB22") _
                Or foldDoorWindow And Not (JambBuildUp = "" Or JambBuildUp = "None") Then

                ' JambsExact stays hidden for vinyl groups and for groups that have both
                ' CC_IsTiltTurn and CC_IsUltra units with a 4 9/16 or 6 9/16 inch metal build-up.
                If Not (vinylUnit Or _
                        slideWindowTrans And caseAwnngPictTrans And (JambBuildUp = "4 9/16"" Metal" Or JambBuildUp = "6 9/16"" Metal")) Then
                    JambsExact.Visible = True
                End If


                ' JambsApplied is shown when none of the listed exclusions holds. It is also shown
                ' when a CC_IsVistaLuxe unit exists together with a casement, an awning, a direct
                ' set, or an exterior or swinging-transom door that has no Inswing unit. The last
                ' term is (ExtJamb_PocketFrame Or ExtJambFolding) And Not InswingInBack, because
                ' And binds tighter than Or.
                If Not (slideWindow Or _
                        ExtJamb_PocketFrame And InswingInBack Or _
                        VlxEndTrimInSet Or _
                        extJambsbyOthers Or _
                        slideWindowTrans And caseAwnngPictTrans And (JambBuildUp = "4 9/16"" Metal" Or JambBuildUp = "6 9/16"" Metal")) Or _
                        VlxEndTrimInItOrUltra And _
                        (UnderMix_Out Or UnderMix_Out_C Or VlxSet Or (ExtJamb_PocketFrame Or ExtJambFolding) And Not InswingInBack) Then

                    JambsApplied.Visible = True

                    '// Exiting..
                    If VlxEndTrimInItOrUltra And Not LooseStops Then
                        ' The jump leaves ExactCasingFlag and ExactMixCasingFlag False at this
                        ' point. The mull checks after the label still run and may set them.
                        GoTo ExitDoorsHandler
                    End If

                    '// Handles the cases and sets the ExactCasingFlag and ExactMixCasingFlag Variable to True
                    If slideDoor And _
                        caseAwnngPict And _
                        WoodDepthCalc <= 5 Then
                        ' The ElseIf chain stops at the first match. A sliding door set with a
                        ' CC_IsHeritage unit and depth 5 sets both flags; the same set at depth
                        ' 5.5 falls to the next branch and sets only ExactMixCasingFlag.
                        ExactCasingFlag = True
                        ExactMixCasingFlag = True
                    ElseIf slideDoor Or _
                           TeutsInsJambs Then
                        ExactMixCasingFlag = True
                    ElseIf vinylUnit And _
                           SgitInBack Then
                        ExactCasingFlag = True
                    ElseIf ReplacementFrame Then
                        ExactMixCasingFlag = True
                    ElseIf JambsAcq And _
                           ExtJamb_BadgerSelected Then
                        ExactCasingFlag = True
                    ElseIf foldDoorWindow Then
                        ExactMixCasingFlag = True
                    ElseIf PrepID = "Yes, Shipped Loose" And _
                           ForgntCasing Then
                        ExactMixCasingFlag = True
                    ElseIf ForgntCasing And _
                           ImpactMissileGroup And _
                           oSMG.WIDs.Count > 1 Then
                        ' Both installation answers are read only on this branch. A mull counts as
                        ' special below if either answer matches.
                        PrepInstall = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Prep for Installation")
                        PrepInstall_A = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Installation Prep")
                        '// For the following code block we need
                        '// 1. MullOptions
                        '// 2. XJBCasingInfo
                        '// 3. QuestionAnswers PrepInstall, PrepInstall_A

                        '/////////////////////////////////////////////
                        '/// ---- Code Block A ----------
                        '// Replaces a portion of the XJB's code | "prepare for install" and "install prep" are not TRUE | "Reinforced 1/2" Mull" = SELECTED MULL OPTION
                        '// Start of Code Block A

                        For Each oMull As Mull In oSMG.mulls
                            ' Cleared for each mull, so a mull with no selected option compares as
                            ' an empty name and takes the plain True branch.
                            VlsaMullOptionBackendName = ""
                            If oMull.SelectedMullOption IsNot Nothing Then
                                VlsaMullOptionBackendName = oMull.SelectedMullOption.BackendName
                            End If

                            ' Only the reinforced half-inch mull combined with one of these
                            ' installation answers depends on depth. Every other mull sets
                            ' ExactMixCasingFlag True. With no mulls at all, the loop does nothing
                            ' and the flag stays False.
                            If VlsaMullOptionBackendName = "Reinforced 1/2" & Chr(34) & " Mull" _
                                And (PrepInstall = "No (with Integral Fin)" _
                                    Or PrepInstall_A = "Drill for Installation Only") Then

                                ' Depth 7 or more keeps the flag set. Example: a depth of 6.5 with
                                ' this mull clears the flag and ends the loop, so later mulls are
                                ' not checked.
                                If WoodDepthCalc >= 7 Then
                                    ExactMixCasingFlag = True
                                Else
                                    ' A shallow reinforced mull clears the flag whatever the
                                    ' other mulls set.
                                    ExactMixCasingFlag = False
                                    Exit For
                                End If
                            Else
                                ExactMixCasingFlag = True
                            End If

                        Next '// Ends the For-Each loop cycling through all mulls

                        '// End of Code Block A
                        '/////////////////////////////////////////////
                    End If
                End If
            End If
' Reached both by falling through and by the GoTo above. Everything from here to the end of the
' outer If runs whenever the depth condition held.
ExitDoorsHandler:
            '// START - Checks for the full depth range.
            If (Not oSMG.mulls Is Nothing AndAlso oSMG.mulls.Count > 0) Then
                ' The test inside does not depend on the mull, so one FullDepthRange mull is
                ' enough. This can show JambsApplied even when the earlier condition kept it
                ' hidden.
                For Each oMull As Mull In oSMG.mulls
                    If oMull.MullType = MullTypes.FullDepthRange Then
                        '/////////////////////////////////////////////
                        '/// ---- Code Block B ----------

                        '// Start of Code Block B
                        If ((UnitTypeAnswer = "Complete Unit" _
                                Or UnitTypeAnswer = "Mull Kit" _
                                Or UnitTypeAnswer = "Frame Only" _
                                Or UnitTypeAnswer = "Parts Only") _
                            And (WoodDepthCalc >= JambBaseCalc) Or extJambsbyOthers) AndAlso (CasgDoor And ApplyJamb = False Or InteriorFrame = "Include Wood Adapter for Drywall Return") And VlxEndTrimInItOrUltra And Not LooseStops Then
                            ' And binds tighter than Or: a listed unit type with depth at least
                            ' the base, or extJambsbyOthers. It must also have a door without
                            ' all-Inswing units or the drywall-return frame prep, plus a
                            ' CC_IsVistaLuxe unit and no complementary product.
                            JambsApplied.Visible = True
                        End If
                        '// End of Code Block B
                        '/////////////////////////////////////////////

                    End If '// ends the If-Then condition searching for Full Depth Range Mulls

                Next '// ends the For-Each loop searching for Full Depth Range mulls in oSMG.Mulls
            End If
            '// END - Checks for the full depth range.

            ' Cycles through each Mull in the Mull Group, SubMullGroup.mulls - CCN MW601
            If (Not oSMG.mulls Is Nothing AndAlso oSMG.mulls.Count > 0) Then

                ' Both are reset before the scan, so only this group's mulls count.
                AccessoryPresent = False
                CornerMullPresent = False

                Dim panelList As New MullList

                For Each oMull As Mull In oSMG.mulls
                    If oMull.MullType <> MullTypes.NoMull Then ' If the mull isn't a NoMull

                        ' Only a Generic mull whose option is "Standard Mull" is not an accessory.
                        ' A Generic mull with no option, and any other non-NoMull type, sets
                        ' AccessoryPresent.
                        If oMull.MullType = MullTypes.Generic AndAlso (Not oMull.SelectedMullOption Is Nothing AndAlso oMull.SelectedMullOption.BackendName = "Standard Mull") Then
                            ' This is a standard mull. We need to require a parts mull for it to be "exact"
                        Else
                            AccessoryPresent = True
                        End If

                        ' panelList keeps only FullDepthRange mulls. A "Corner" anywhere in such a
                        ' mull's option name marks a corner mull.
                        If oMull.MullType = MullTypes.FullDepthRange Then
                            panelList.Add(oMull)
                            If oMull.SelectedMullOption IsNot Nothing AndAlso oMull.SelectedMullOption.BackendName.Contains("Corner") Then CornerMullPresent = True
                        End If
                    End If

                Next

                ' Only the first matching branch applies. An accessory with WinQstInsJambs, or a
                ' corner mull, sets ExactMixCasingFlag directly. The third branch needs at least
                ' one FullDepthRange mull and an "all units individually" answer that does not
                ' start with "Yes".
                If WinQstInsJambs And AccessoryPresent Then
                    'Jamb-out-1
                    ExactMixCasingFlag = True
                ElseIf CornerMullPresent Then
                    'Jamb-out-5
                    ExactMixCasingFlag = True
                ElseIf Not (AllAnswer.StartsWith("Yes")) AndAlso panelList.Count > 0 Then
                    ' jambsExactFlag is local and is only read by the test below. When it becomes
                    ' True, the Else branch there sets ExactMixCasingFlag.
                    Dim jambsExactFlag As Boolean = False
                    If InFilter_B Then
                        'Jamb-out-b1
                        jambsExactFlag = True
                    ElseIf Not (AccInsJb15 Or vinylUnit Or VlxEndTrimInItOrUltra And Not LooseStops Or (AllAnswer.StartsWith("Yes"))) Then
                        ' For sliding doors with a sliding transom or a non-complementary
                        ' CC_IsVistaLuxe unit, the clad case needs depth above 5. Otherwise the
                        ' depth must exceed the jamb base. Example: clad, no 2 1/4 inch frame,
                        ' depth 5.5 passes even if the base is 6.
                        If slideDoor And (slideDoorTrans Or VlEndTrim) Then
                            'Jamb-out-3
                            If SlideDoorOrSetHasClad2_25 And Not VLEndTrimFrameThickness Then
                                If WoodDepthCalc > 5 Then
                                    jambsExactFlag = True
                                End If
                            ElseIf WoodDepthCalc > JambBaseCalc Then
                                jambsExactFlag = True
                            End If
                        ElseIf ExtJamb_PocketFrame And Not InswingInBack And (ExtJambFolding Or UnderMix_Out Or UnderMix_Out_C Or InFilter_A) _
                            AndAlso WoodDepthCalc > JambBaseCalc Then
                            'Jamb-out-4
                            jambsExactFlag = True
                        End If
                    End If

                    ' The panel analysis runs only when no exact flag is set yet and a
                    ' CC_IsVistaLuxe unit exists without complementary products. Any other case
                    ' goes to the Else, which sets ExactMixCasingFlag.
                    If Not ExactCasingFlag And Not ExactMixCasingFlag And Not jambsExactFlag And (VlxEndTrimInItOrUltra And Not LooseStops) Then
                        ' Checks for a panel with no mull 050202

                        ' This creates the list of WindowLists from the list stored in the MilenixInteriorMullCasingInfo dictionary.
                        Dim jambs As Dictionary(Of Mull, CommonConstants.MilenixInteriorMullCasingInfo)
                        Dim wndLst As List(Of WindowList)
                        Dim SmgCntr As Integer
                        Dim connected As Boolean

                        WallDruCasgJambs = False
                        WallDruWndJambs = False

                        ' The mull casing info is fetched once and passed to the library call that
                        ' builds each window group.
                        jambs = GetInteriorMullCasingInfo(oSMG)

                        ' Gets a list of all of a SMG's WindowLists on each side
                        wndLst = Corner_GetWindowListsPerSideFromSMG(oSMG)
                        ' When no per-side lists come back, the whole group's windows are treated
                        ' as one side.
                        If wndLst.Count = 0 Then
                            wndLst.Add(oSMG.WIDs)
                        End If

                        ' Each side is split into groups. A window not found in any group built so
                        ' far seeds a new group through the library function, so every window
                        ' lands in a group once per side. windowFound stays True only when win is
                        ' not already in a group.
                        For SmgCntr = 0 To wndLst.Count - 1
                            Dim TempPanelList As New List(Of WindowList)
                            For Each win As AWindow In wndLst(SmgCntr)
                                Dim windowFound As Boolean = True
                                For Each wndList As WindowList In TempPanelList
                                    For Each wnd As AWindow In wndList
                                        If wnd Is win Then windowFound = False
                                    Next
                                Next
                                If windowFound Then
                                    TempPanelList.Add(CType(LibraryObject.RunPKLibraryClassFunction(1028, "BillOfMaterials_Wrapping", "WoodAddExtensionJambParts_CreateXJBWindowList", win, oSMG, wndLst(SmgCntr), jambs), WindowList))
                                End If
                            Next

                            For Each wndList As WindowList In TempPanelList

                                ' A single-window group marks WallDruWndJambs. For a larger group,
                                ' every pair of windows is checked for mulls that join them
                                ' left-to-right, right-to-left, top-to-bottom and bottom-to-top.
                                If wndList.Count = 1 Then
                                    WallDruWndJambs = True
                                ElseIf wndList.Count > 1 Then
                                    connected = False
                                    For leftMull = 0 To wndList.Count - 1
                                        If leftMull <> wndList.Count - 1 Then
                                            For rightMull = leftMull + 1 To wndList.Count - 1

                                                Dim smJambMulls As New MullList
                                                smJambMulls.AddRange(ReturnConnectedMulls(wndList.Item(leftMull).LeftMulls, wndList(rightMull).RightMulls))
                                                smJambMulls.AddRange(ReturnConnectedMulls(wndList.Item(leftMull).RightMulls, wndList(rightMull).LeftMulls))
                                                smJambMulls.AddRange(ReturnConnectedMulls(wndList.Item(leftMull).TopMulls, wndList(rightMull).BottomMulls))
                                                smJambMulls.AddRange(ReturnConnectedMulls(wndList.Item(leftMull).BottomMulls, wndList(rightMull).TopMulls))
                                                ' One FullDepthRange mull between any pair marks the
                                                ' group as connected. The group counts as connected
                                                ' even if other pairs are not joined.
                                                For Each smJamb As Mull In smJambMulls
                                                    If smJamb.MullType = MullTypes.FullDepthRange Then
                                                        connected = True
                                                    End If
                                                Next

                                            Next
                                        End If
                                    Next
                                    ' A connected group sets WallDruCasgJambs, and an unconnected
                                    ' one sets WallDruWndJambs. Across all sides both can end
                                    ' True.
                                    If connected Then
                                        WallDruCasgJambs = True
                                    Else
                                        WallDruWndJambs = True
                                    End If
                                End If

                            Next
                        Next

                        ' Any connected group sets ExactMixCasingFlag. When unconnected groups
                        ' also exist, MixCasingFlag can be cleared, but only under the InFilter_C
                        ' and user-name check.
                        If WallDruCasgJambs Then
                            ExactMixCasingFlag = True
                            If WallDruWndJambs Then
                                'Jamb-out-top.x
                                If InFilter_C AndAlso UserObject IsNot Nothing AndAlso UserObject.UserName = "jdoe" Then MixCasingFlag = False
                            Else
                                'Jamb-out-2.x
                            End If
                        End If

                    Else
                        ' Reached when an exact flag or jambsExactFlag is already set, or when no
                        ' CC_IsVistaLuxe unit exists without complementary products.
                        ExactMixCasingFlag = True
                    End If
                End If

                ' When both exact flags end up set and a CC_IsVistaLuxe unit is present, only
                ' ExactMixCasingFlag is kept. So at most the "Yes" answer is switched off, not
                ' "No".
                If VlxEndTrimInItOrUltra And ExactMixCasingFlag Then ExactCasingFlag = False

            End If ' Mull count

        End If  '// this is the end of the overall if-statement

        ' Each flag maps to one JambsApplied answer: ExactCasingFlag to "No", ExactMixCasingFlag
        ' to "Yes", MixCasingFlag to "Mixed (Apply Where Possible)". Each call passes False with
        ' that answer name.
        If ExactCasingFlag Then
            JambsApplied.Answers.SetVisible(False, "No")
        End If

        If ExactMixCasingFlag Then
            JambsApplied.Answers.SetVisible(False, "Yes")
        End If


        ' MixCasingFlag starts True and is cleared in one place only, so this call runs on almost
        ' every pass.
        If MixCasingFlag Then
            JambsApplied.Answers.SetVisible(False, "Mixed (Apply Where Possible)")
        End If
        ' Follows the same flag that forced jambsExactFlag above, and acts on JambsExact rather
        ' than JambsApplied.
        If InFilter_B Then
            JambsExact.Answers("No").Visible = False
        End If
        ' The back-order answer is looked up by name and skipped when absent. When it is shown,
        ' its name is the only entry this method adds to recalcNeeded.
        If ExactCasingFlag Then
            If Not JambsApplied.Answers("Component Back-Order") Is Nothing Then
                JambsApplied.Answers("Component Back-Order").Visible = False
            End If
        Else
            If Not JambsApplied.Answers("Component Back-Order") Is Nothing Then
                JambsApplied.Answers("Component Back-Order").Visible = True
                recalcNeeded.Add("Component Back-Order")
            End If

        End If
        ' Runs after every visibility change above, so validation sees the final answer set.
        ' Internal answers are checked against the first window only.
        ValidateInternalAnswers(oSMG.WIDs(0), JambsApplied, recalcNeeded)
        ' JambsApplied is validated with the wrapping and the group, while JambsExact uses the
        ' overload that takes only the question.
        ValidateCurrentQuestion(JambsApplied, SourceWrap, oSMG)
        ValidateCurrentQuestion(JambsExact)
    End Sub
End Class
