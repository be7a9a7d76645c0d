' Decides whether one named bill-of-materials assembly stays in the build for a window or door. It
' returns True to keep the assembly and False to turn it off. The function first gathers the
' unit's answers through GetQuestionCurrentBackEndValue and a set of CC_ classification helpers,
' and derives a panel count and a construction-panel operation from them. A Select Case on the
' assembly name then applies that assembly's rules to a single flag that starts at True. Inside
' each case the If statements run top to bottom and every later assignment overrides the earlier
' ones, so their order decides which condition wins.
Imports System.Data.SqlClient
Imports System.Math
Imports WeltaRia
Imports WeltaRia.PKLibrary.Utilities
Imports TormeVex
Imports ZALDETIA.Utilities

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    ' Vista 4.0 Code
    Private Function ValidateAssembly(ByVal oWindow As AWindow, ByVal strProductTreeName As String, ByVal oAssembly As MultilevelBom, ByVal strAssemblyName As String) As Boolean
        ' Panel count that drives most cases. It stays 0 when the unit has no parent windowset or
        ' no panels-wide question, and then every Panel N, Astragal N and Construction Panel N
        ' check turns its assembly off.
        Dim sngNumPanels As Single
        ' Result flag: True keeps the assembly and False turns it off. Cases only reassign it, so
        ' a case that sets nothing returns True.
        Dim bokEndOfSubroutine As Boolean = True

        ' The parent windowset and the question must both exist before the value is read;
        ' otherwise the count keeps its default of 0.
        If Not oWindow.ParentWindowset Is Nothing Then
            If Not oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing Then
                sngNumPanels = oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        ' A pivot door counts as one panel, whatever the layout question says, unless a
        ' transom-frame answer below overrides it.
        If (CC_IsPivotDoor(oWindow) = True) Then sngNumPanels = 1 ' Force to 1 for LowESafe.

        ' Multi-sash transom answers run after the pivot rule and so win. For example, '3 Sash in
        ' 1 Frame' gives 3 even for a pivot door. Any other answer leaves the count unchanged.
        Dim strTransomFrame As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Sash In Transom Frame")
        If strTransomFrame = "2 Sash in 1 Frame" Then sngNumPanels = 2
        If strTransomFrame = "3 Sash in 1 Frame" Then sngNumPanels = 3
        If strTransomFrame = "4 Sash in 1 Frame" Then sngNumPanels = 4

        ' Vinyl flag read once here and reused by the Frame, Sash, Sash - Top, Sash - Left/Right
        ' and Jambliner cases.
        Dim bokIsVinyl As Boolean = CC_IsVinyl(oWindow)

        ' Series name compared against literal series values in the Frame, Sash - Left/Right,
        ' Screen, Astragal and Slider Window Tracks cases.
        Dim strSeriesName As String = oWindow.SeriesName.ToString()

        ' Sliding-patio flag used by the Frame, Sash - Left/Right and Screen cases, usually to
        ' force an assembly back on.
        Dim bokDuraliteSlidingPatio As Boolean = CC_IsRoyalPlastSlidingDoor(oWindow)

        ' Look for the correct sash material.
        Dim strSashMaterial As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material")
        Dim strFrameMaterial As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type")
        ' Hinge code shared by many cases; codes such as S, SDLT, AFA, ASSA and SAAS are tested
        ' literally.
        Dim strHinge As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")

        ' Set the Construction Panel Booleans based on the unit selected.
        Dim bokIsFenTech As Boolean = CC_IsFenTechUnit(oWindow)
        Dim bokIsFSCSD As Boolean = CC_IsFSCSlidingDoor(oWindow)
        Dim bokIsFSCSDT As Boolean = CC_IsFSCSlidingDoorTransom(oWindow)
        Dim bokIsSingleHung As Boolean = CC_IsSingleHung(oWindow)
        Dim bokIsCasement As Boolean = CC_IsCasement(oWindow)
        Dim bokIsForgent As Boolean = CC_IsForgent(oWindow)
        Dim bokRunFenTechBOM As Boolean = CC_RunFentechBOM(oWindow)
        Dim bokIsPocketWindow As Boolean = CC_IsPocketWindow(oWindow)
        ' Requires the casement, vinyl and FenTech flags all True plus hinge L or R; hinge S or
        ' any other code leaves it False. The Frame and Sash cases use it to force the assembly
        ' back on.
        Dim bokIsVinylCasement As Boolean = bokIsCasement And bokIsVinyl And bokIsFenTech And (strHinge = "L" Or strHinge = "R")
        ' Same pattern for single hung, but circle-shaped units are excluded. Only the Frame case
        ' reads it.
        Dim bokIsVinylSingleHung As Boolean = bokIsSingleHung And bokIsVinyl And bokIsFenTech And Not oWindow.Shape = WindowTypes.Circle

        ' Look for an astragal.
        Dim strAstragal As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Astragal")

        ' Look for the unit operation.
        Dim strOperation As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation")

        ' Look for the model name of the window.
        Dim strModelName As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")

        ' Checked in the Frame case together with a 'Complete Unit' unit type.
        Dim bokRehauSlidingPatio As Boolean = CC_IsRehauSlidingPatio(oWindow)

        ' Look for the unit type.
        Dim objUnitType As Object = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type")

        Dim strComponentPart As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part")
        Dim strComponentPartType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type")

        ' When the Unit 'Component Part Type' answer is empty, the replacement question supplies
        ' it instead.
        If strComponentPartType = "" Then strComponentPartType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Component Part Type")
        Dim strReplacementComponentPart As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Component Part")
        ' Component part falls back to the replacement answer the same way; it is read later only
        ' in the flanker screen case, where 'Screen Astragal' can re-enable the assembly.
        If strComponentPart = "" Then strComponentPart = strReplacementComponentPart

        ' Is this the ZALDETIA Development server?
        Dim strComputerName As String = Me.UserObject.UserName.ToString
        Dim bokOnDevServer As Boolean = CC_IsUserOnDevServer(oWindow)

        ' Look for French Casement.
        Dim bokFrenchCasement As Boolean = CC_IsFrenchCasement(oWindow)

        ' Screen answer used by every screen case; several tests treat an empty string as 'no
        ' screen'.
        Dim strScreenType As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen")
        Dim bokIsScreenPresent As Boolean = True
        ' Either jambliner answer meaning none marks the screen as absent. Only the Jambliner /
        ' Head-Sill Track case reads that flag, where it turns the assembly off.
        Dim strJamblinerYN As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "With Jambliner")
        Dim strJambliner As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Jambliner")

        ' This is temporary until the upgrade
        If strJamblinerYN = "No" Or strJambliner = "No Jambliner" Then bokIsScreenPresent = False

        ' Construction panels are considered only when this answer is exactly 'Yes'.
        Dim strConstructionPanelYN As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Include Construction Door Panel")
        ' The same Hinging question as strHinge, read again; this copy feeds only the
        ' construction-panel lookup.
        Dim strHingingShelving As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")

        ' Screens and Jambliners have been separated in VB4 but not in VB6
        Dim strSideliteOperation As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sidelite Operation")
        ' Overwritten by the lookup below whenever construction panels are included. Otherwise
        ' this default never decides anything, because the construction-panel cases check the
        ' 'Yes' answer first.
        Dim strConstructionPanel_Sidelite_Operation As String = "Active"

        If strConstructionPanelYN = "Yes" Then
            ' Position of this construction panel across the opening. It defaults to Left, which
            ' also covers Construction Panel 1 and any panel number beyond the current count.
            Dim strConstructionPosition As String = "Left"
            ' Positions are worked out only for complete units and frame-only units; every other
            ' unit type looks up with Left.
            If objUnitType = "Complete Unit" Or objUnitType = "Frame Only" Then
                ' Example: 'Construction Panel 3' on a 4-panel unit gives 'Right Center'.
                ' 'Construction Panel 3' on a 2-panel unit matches none of these lines and stays
                ' Left.
                If strAssemblyName = "Construction Panel 2" And sngNumPanels = 2 Then strConstructionPosition = "Right"
                If strAssemblyName = "Construction Panel 2" And sngNumPanels = 3 Then strConstructionPosition = "Center"
                If strAssemblyName = "Construction Panel 2" And sngNumPanels = 4 Then strConstructionPosition = "Left Center"

                If strAssemblyName = "Construction Panel 3" And sngNumPanels = 3 Then strConstructionPosition = "Right"
                If strAssemblyName = "Construction Panel 3" And sngNumPanels = 4 Then strConstructionPosition = "Right Center"

                If strAssemblyName = "Construction Panel 4" And sngNumPanels = 4 Then strConstructionPosition = "Right"
            End If

            ' The operation comes from a lookup keyed on hinging, the position above and the unit
            ' operation. Only the results 'Active' and 'Inactive' keep a construction panel in the
            ' construction-panel cases.
            strConstructionPanel_Sidelite_Operation = PK_LookupAttribute(oWindow, "287", strHingingShelving, strConstructionPosition, strOperation)
            ' Any sidelite operation containing 'Venting' forces 'Active', overriding the lookup
            ' result.
            If strSideliteOperation.Contains("Venting") Then strConstructionPanel_Sidelite_Operation = "Active"
        End If

        ' Each case adjusts the flag for one assembly name. Names not listed here fall through
        ' with the default True.
        Select Case strAssemblyName
            Case "Frame"
                '-----------------------------------------------------------
                ' Validate the frame assembly.
                '-----------------------------------------------------------
                If bokIsVinyl = True Then
                    ' And binds tighter than Or here. The frame is therefore turned off for any
                    ' FenTech or external-vendor unit, or for the listed series on a Sliding Door
                    ' tree; the series test does not need the other two.
                    If bokIsFenTech Or CC_IsExternalVendorUnit(oWindow) Or strSeriesName = "Windquest Series" And strProductTreeName = "Sliding Door" Then bokEndOfSubroutine = False
                    ' The next lines only ever set True, so any one of them re-enables the frame
                    ' after the rule above turned it off.
                    If bokIsFenTech And oWindow.SeriesName.ToString = "Windquest Series" Then bokEndOfSubroutine = True
                    If bokDuraliteSlidingPatio Then bokEndOfSubroutine = True
                    If bokRunFenTechBOM Then bokEndOfSubroutine = True
                    If bokIsVinylCasement Then bokEndOfSubroutine = True
                    If bokIsVinylSingleHung Then bokEndOfSubroutine = True
                    ' A sliding patio of this kind keeps the frame only as a complete unit; other
                    ' unit types keep whatever the rules above decided.
                    If bokRehauSlidingPatio And objUnitType = "Complete Unit" Then bokEndOfSubroutine = True

                    ' Determine if Complete unit is selected.
                    If (bokIsFenTech AndAlso ((bokIsFSCSD AndAlso strHinge = "SDLT") Or bokIsFSCSDT)) And objUnitType = "Complete Unit" Then bokEndOfSubroutine = True
                End If
                ' Overrides due to PT and BOM Service.
                ' Overrides due to Model location split.
                If strProductTreeName = "Sash Kits" Then
                    ' These checks run after the vinyl block and apply to every material. A Sash
                    ' Kits tree, or any sash material containing 'Steel', therefore turns the
                    ' frame off even when a vinyl rule turned it on.
                    bokEndOfSubroutine = False
                Else
                    ' Determine if Steel Sash was selected.
                    If strSashMaterial.Contains("Steel") Then bokEndOfSubroutine = False
                End If

            Case "Sash"
                '-----------------------------------------------------------
                ' Validate the sash assembly.
                '-----------------------------------------------------------
                If bokIsVinyl = True Then
                    ' For vinyl units the sash is turned off when any of these holds: a Casement
                    ' or Awnings tree hinged S where bokIsForgent is False, a Sliding Door with
                    ' more than one panel, a vinyl direct-set unit, or any FenTech unit. The
                    ' quoted double-hung replacement tree is exempt from all of them.
                    If ((((strProductTreeName = "Casement" Or strProductTreeName = "Awnings") And strHinge = "S" And (Not bokIsForgent))) Or (strProductTreeName = "Sliding Door" And sngNumPanels > 1) Or (CC_IsVinylDirectSet(oWindow)) Or bokIsFenTech) And (strProductTreeName <> "Double Hung Studio-Replacement : 1 7/16"" Sash") Then
                        bokEndOfSubroutine = False ' Turn off
                    ElseIf (((strProductTreeName = "Tilt-Slide Door") Or (strProductTreeName = "Swinging Door") Or (strProductTreeName = "Entrance Door")) And (sngNumPanels > 1)) Then
                        ' Reached only when the first condition fails. Multi-panel tilt-slide,
                        ' swinging and entrance doors turn the sash off, while a one-panel door
                        ' keeps it.
                        bokEndOfSubroutine = False ' Turn off
                    End If
                Else
                    ' Vinyl Blade Sash
                    If (Not bokIsVinyl) AndAlso (strFrameMaterial.Contains("Direct Set") Or CC_IsVistaLuxeCasementAwningDirectSet(oWindow)) Then
                        ' For non-vinyl units the sash turns off when the frame type contains
                        ' 'Direct Set' or the direct-set casement/awning helper returns True.
                        bokEndOfSubroutine = False ' Vinyl Sash
                    End If
                End If
                ' Applies to every material after the branches above. Double, triple and quad
                ' sliding door trees always turn off; the single sliding door tree turns off only
                ' when the FSC sliding-door helper returns True.
                If (strProductTreeName = "SingleSlidingDoor" AndAlso CC_IsFSCSlidingDoor(oWindow)) Or strProductTreeName = "DoubleSlidingDoor" Or strProductTreeName = "TripleSlidingDoor" Or strProductTreeName = "QuadSlidingDoor" Then
                    bokEndOfSubroutine = False ' Turn off - WS1831,32,33,34
                End If
                ' Last rule in the case, so a vinyl casement always keeps the sash, whatever the
                ' checks above decided.
                If bokIsVinylCasement = True Then bokEndOfSubroutine = True ' Turn on - VL1621, VL1622, VL1623, VL1630, VL1631
            Case "Sash - Center"
                '-----------------------------------------------------------
                ' Validate the sash - center assembly.
                '-----------------------------------------------------------
                ' Remove this assembly for picture sliders.
                If CC_IsPictureSlider(oWindow) Then
                    ' No later rule in this case sets True, so a picture slider always loses this
                    ' assembly.
                    bokEndOfSubroutine = False
                End If

                ' The listed sliding door trees drop the center sash; TripleSlidingDoor is not in
                ' this list and keeps it.
                If (strProductTreeName = "DoubleSlidingDoor") Or (strProductTreeName = "SingleSlidingDoor") Or (strProductTreeName = "QuadSlidingDoor") Then
                    bokEndOfSubroutine = False ' VL2831 and VL2430
                Else
                    ' Work on Sash - Center for Tilt-Slide, Swinging & Entrance Doors.
                    If ((strProductTreeName = "Tilt-Slide Door") Or (strProductTreeName = "Swinging Door") Or (strProductTreeName = "Entrance Door")) And (Not (sngNumPanels = 3)) Then
                        ' Door trees keep the center sash only with exactly 3 panels. For example,
                        ' 2 or 4 panels turn it off.
                        bokEndOfSubroutine = False
                    End If
                End If

            Case "Sash - Center/Left"
                '-----------------------------------------------------------
                ' Validate the sash - center/left assembly.
                '-----------------------------------------------------------

                If (strProductTreeName = "DoubleSlidingDoor") Or (strProductTreeName = "TripleSlidingDoor") Or (strProductTreeName = "SingleSlidingDoor") Then
                    ' The listed sliding door trees drop the center/left sash; QuadSlidingDoor is
                    ' not in this list and keeps it.
                    bokEndOfSubroutine = False ' VL2831,32 & VL2432
                Else
                    ' Work on Sash - Center/Left for Swinging & Entrance Doors.
                    If ((strProductTreeName = "Tilt-Slide Door") Or (strProductTreeName = "Swinging Door") Or (strProductTreeName = "Entrance Door")) And (Not (sngNumPanels = 4)) Then
                        ' Door trees keep the center/left sash only with exactly 4 panels.
                        bokEndOfSubroutine = False
                    End If
                End If

            Case "Sash - Center/Right"
                '-----------------------------------------------------------
                ' Validate the sash - center/right assembly.
                '-----------------------------------------------------------
                If strProductTreeName = "QuadSlidingDoor" Then
                    ' Quad sliding doors keep the center/right sash. This matches the default,
                    ' since nothing earlier in the case changes the flag.
                    bokEndOfSubroutine = True  ' VL2833
                ElseIf (strProductTreeName = "DoubleSlidingDoor") Or (strProductTreeName = "TripleSlidingDoor") Or (strProductTreeName = "SingleSlidingDoor") Then
                    bokEndOfSubroutine = False ' VL2830,31,35
                Else
                    ' Work on Sash - Center/Right for Swinging & Entrance Doors.
                    If ((strProductTreeName = "Tilt-Slide Door") Or (strProductTreeName = "Swinging Door") Or (strProductTreeName = "Entrance Door")) And (Not (sngNumPanels = 4)) Then
                        ' As for center/left, door trees keep this sash only with exactly 4
                        ' panels.
                        bokEndOfSubroutine = False
                    End If
                End If

            ' No rules for this name, so the bottom sash always returns True.
            Case "Sash - Bottom"
                '-----------------------------------------------------------
                ' Validate the sash - bottom assembly.
                '-----------------------------------------------------------

            Case "Sash - Top"
                '-----------------------------------------------------------
                ' Validate the sash - top assembly.
                '-----------------------------------------------------------

                ' WS1846
                If bokIsVinyl = True And strProductTreeName = "Single Hung" Then
                    ' Vinyl units on the Single Hung tree drop the top sash; every other
                    ' combination keeps it.
                    bokEndOfSubroutine = False
                End If
            Case "Sash - Left"
                '-----------------------------------------------------------
                ' Validate the sash - left assembly.
                '-----------------------------------------------------------
                Dim strReverse As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Reverse Operation")
                ' And binds tighter than Or, so the vinyl flag qualifies only the single-slider
                ' test. A vinyl single slider with reverse operation 'Yes', any SingleSlidingDoor
                ' tree, or the listed series on a Sliding Door tree turns the left sash off.
                If bokIsVinyl And (strProductTreeName = "Single Slider" And strReverse = "Yes") Or strProductTreeName = "SingleSlidingDoor" Or (strSeriesName = "Windquest Series" And strProductTreeName = "Sliding Door") Then
                    bokEndOfSubroutine = False ' WS1811
                ElseIf ((strProductTreeName = "Tilt-Slide Door") Or (strProductTreeName = "Swinging Door") Or (strProductTreeName = "Entrance Door")) And (sngNumPanels = 1) Then
                    ' Reached only when the test above fails: one-panel tilt-slide, swinging and
                    ' entrance doors drop the left sash.
                    bokEndOfSubroutine = False
                End If
                ' Runs last, so for this sliding-patio flag any tree except SingleSlidingDoor
                ' keeps the left sash, even if a rule above turned it off.
                If bokDuraliteSlidingPatio And strProductTreeName <> "SingleSlidingDoor" Then
                    bokEndOfSubroutine = True ' Turn on - VL4840, VL4740, VL4640
                End If

            Case "Sash - Right"
                '-----------------------------------------------------------
                ' Validate the sash - right assembly.
                '-----------------------------------------------------------
                Dim strreverse1 As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Reverse Operation")
                ' Mirror of the left-sash rule: reverse operation 'No' for a vinyl single slider,
                ' and the listed series on a DoubleSlidingDoor tree rather than Sliding Door.
                If bokIsVinyl And (strProductTreeName = "Single Slider" And strreverse1 = "No") Or strProductTreeName = "SingleSlidingDoor" Or (strSeriesName = "Windquest Series" And strProductTreeName = "DoubleSlidingDoor") Then
                    bokEndOfSubroutine = False ' WS1814
                ElseIf ((strProductTreeName = "Tilt-Slide Door") Or (strProductTreeName = "Swinging Door") Or (strProductTreeName = "Entrance Door")) And (sngNumPanels = 1) Then
                    ' One-panel doors drop the right sash as well, so for them neither side sash
                    ' is kept.
                    bokEndOfSubroutine = False
                End If
                If bokDuraliteSlidingPatio And strProductTreeName <> "SingleSlidingDoor" Then
                    ' Runs last, re-enabling the right sash for the sliding-patio flag on any tree
                    ' except SingleSlidingDoor.
                    bokEndOfSubroutine = True ' Turn on - VL4841, VL4741, VL4641
                End If

            ' Hinge codes made only of S letters, one to four of them, turn the screen off before
            ' the screen-type rules run.
            Case "Screen"
                '-----------------------------------------------------------
                ' Validate the screen assembly.
                '-----------------------------------------------------------
                If strHinge = "S" Or strHinge = "SS" Or strHinge = "SSS" Or strHinge = "SSSS" Then bokEndOfSubroutine = False

                ' A prep-only or no-screen choice turns the screen off unless the tree itself is
                ' 'Screen'. An empty answer counts too, and EndsWith('Prep') catches any prep
                ' choice not in the list.
                If (strScreenType = "Prep Only" Or strScreenType = "Full Screen Prep Only" Or strScreenType = "Half Screen Prep Only" Or strScreenType = "Swinging Screen Prep" Or strScreenType = "Retractable Screen Prep" Or strScreenType = "Sliding Screen Prep" Or strScreenType = "No Screen - No Prep" Or strScreenType = "No Screen" Or strScreenType.Length = 0 Or strScreenType.EndsWith("Prep")) And Not (strProductTreeName = "Screen") Then bokEndOfSubroutine = False

                ' Removal of Full Screen Choice and "None" Choice and logic for prep only screening.
                If strSeriesName = "Windquest Series" And strProductTreeName = "DoubleSlidingDoor" Or bokIsFenTech And Not bokIsSingleHung Then bokEndOfSubroutine = False

                ' Both listed triple-slider trees always drop the full screen assembly.
                If strProductTreeName = "Triple Sliders" Or strProductTreeName = "Triple Sliders-Replacement : 3 1/4"" Frame" Then bokEndOfSubroutine = False

                If strProductTreeName = "Picture Sliders" Then bokEndOfSubroutine = False ' Not in Vista Impact Bom.

                ' Lift and slide doors always drop this assembly, along with the picture sliders
                ' above.
                If strProductTreeName = "Lift and Slide Door" Then bokEndOfSubroutine = False
                ' French casements drop the full screen only when the swinging screen is chosen;
                ' the left/right screen case keeps the side screens in that case.
                If (bokFrenchCasement = True) And (strScreenType = "Swinging Screen") Then bokEndOfSubroutine = False

                ' This allows the Sliding Screen to be displayed.
                If (Not bokDuraliteSlidingPatio OrElse Not strProductTreeName = "SingleSlidingDoor") AndAlso bokDuraliteSlidingPatio And (strScreenType = "Sliding Screen") Then bokEndOfSubroutine = True

                ' The screen operation and a type returned by CustomString are used together
                ' below.
                Dim strHalfScreenOperation As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen Operation")
                Dim strHalfScreenType As String = CustomString("ReturnPleatedRetractableSlidingScreenType", oWindow.ParentCommon, oWindow)
                If strHalfScreenOperation = "Double" Then
                    ' A 'Double' screen operation with either of the two listed kit types turns
                    ' the screen off; any other operation skips this test.
                    If strHalfScreenType = "Brio T-Kit" Or strHalfScreenType = "Brio L-Kit" Then bokEndOfSubroutine = False

                End If
                ' Both outer AndAlso parts require a Triple or Quad Sliding Window tree. The
                ' middle part reads as Half Screen, or Retractable Screen, or Full Screen with the
                ' 'Traditional' model. The last part reads as Triple Or (Quad AndAlso hinge ASSA),
                ' so a triple window always qualifies and a quad window needs hinge ASSA.
                If (strProductTreeName = "Triple Sliding Window" Or strProductTreeName = "Quad Sliding Window") AndAlso _
                  (strScreenType = "Half Screen" Or strScreenType = "Retractable Screen" Or strScreenType = "Full Screen" And strModelName = "Traditional") _
                  AndAlso (strProductTreeName = "Triple Sliding Window" Or strProductTreeName = "Quad Sliding Window" AndAlso strHinge = "ASSA") Then
                    bokEndOfSubroutine = False
                End If
                ' A triple sliding door hinged AFA drops the full screen; the flanker case keeps
                ' screens only for that hinge.
                If (strProductTreeName = "TripleSlidingDoor" AndAlso strHinge = "AFA") Then
                    bokEndOfSubroutine = False
                End If
                ' Screen Pair on a triple sliding window of the type detected by
                ' CC_IsForgentTripleSlidingWindow turns the assembly off.
                If CC_IsForgentTripleSlidingWindow(oWindow) AndAlso strScreenType = "Screen Pair" Then bokEndOfSubroutine = False

            Case "Screen - Left", "Screen - Right"
                '-----------------------------------------------------------
                ' Validate the screen - left or right assembly.
                '-----------------------------------------------------------
                Dim strHalfScreenOperation As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen Operation")
                Dim strHalfScreenType As String = CustomString("ReturnPleatedRetractableSlidingScreenType", oWindow.ParentCommon, oWindow)
                ' Side screens turn off with an empty or 'Single' operation, or with a 'Double'
                ' operation of the one listed type, unless a French casement has a swinging
                ' screen. For example, 'Double' with any other type keeps them.
                If ((strHalfScreenOperation = "") OrElse strHalfScreenOperation.Contains("Single") OrElse (strHalfScreenOperation = "Double" AndAlso strHalfScreenType = "Genius ZigZag")) AndAlso Not (bokFrenchCasement = True AndAlso strScreenType = "Swinging Screen") Then bokEndOfSubroutine = False ' WS6852 & VL2408
                ' French casements keep the side screens only with 'Swinging Screen'; any other
                ' screen type turns them off.
                If bokFrenchCasement = True AndAlso Not (strScreenType = "Swinging Screen") Then bokEndOfSubroutine = False

            Case "Screen - Flanker Left", "Screen - Flanker Right", "Screen - w/Astragal"
                '-----------------------------------------------------------
                ' Validate the screen - flanker left or right assembly.
                '-----------------------------------------------------------
                ' Removal of Full Screen choice and "None" choice and make New prep only choice build Screen Prep parts only.
                If strScreenType = "Prep Only" Or strScreenType = "Full Screen Prep Only" Or strScreenType = "Half Screen Prep Only" Or strScreenType = "Swinging Screen Prep" Or strScreenType = "Retractable Screen Prep" Or strScreenType = "Sliding Screen Prep" Or strScreenType = "No Screen - No Prep" Or strScreenType = "No Screen" Then bokEndOfSubroutine = False
                ' The w/Astragal screen turns off for double, triple and single sliding door
                ' trees, and for any 2- or 3-panel unit whatever its tree.
                If strAssemblyName = "Screen - w/Astragal" And (strProductTreeName = "DoubleSlidingDoor" Or strProductTreeName = "TripleSlidingDoor" Or strProductTreeName = "SingleSlidingDoor" Or sngNumPanels = 2 Or sngNumPanels = 3) Then bokEndOfSubroutine = False
                If strProductTreeName = "Exterior Swinging Door" Then
                    ' For an Exterior Swinging Door this replaces every earlier result in both
                    ' directions. Only 4 panels with 'Double Sliding Screen' keep the assembly, so
                    ' the prep-only answers stop mattering for that tree.
                    If (sngNumPanels = 4) And (strScreenType = "Double Sliding Screen") Then bokEndOfSubroutine = True Else bokEndOfSubroutine = False
                End If
                ' This next line might need to go to it's own assembly.
                If strScreenType = "" Then bokEndOfSubroutine = False

                ' An empty screen type has just turned the assembly off, but a 'Screen Astragal'
                ' component part can switch it back on. OrElse binds looser than AndAlso, so any
                ' QuadSlidingDoor tree qualifies, as does an Exterior Swinging Door with 4 panels
                ' and 'Double Sliding Screen'.
                If strComponentPart = "Screen Astragal" Then
                    If strProductTreeName = "QuadSlidingDoor" OrElse strProductTreeName = "Exterior Swinging Door" AndAlso sngNumPanels = 4 AndAlso strScreenType = "Double Sliding Screen" Then bokEndOfSubroutine = True
                End If
                ' Added Triple Sliding Window.
                If (strProductTreeName = "Triple Sliding Window" Or strProductTreeName = "Quad Sliding Window") AndAlso strScreenType = "Full Screen" AndAlso Not (strModelName = "Traditional") Or (strProductTreeName = "Quad Sliding Window" AndAlso strHinge = "SAAS") Then
                    bokEndOfSubroutine = False
                End If
                ' no full screen option for triple sld door
                If strProductTreeName = "TripleSlidingDoor" Then
                    ' Triple sliding doors keep flanker screens only with hinge AFA; this line
                    ' only sets False, so it never re-enables them.
                    If Not (strHinge = "AFA") Then bokEndOfSubroutine = False
                End If
                ' And binds tighter than Or, so the assembly-name test guards only
                ' QuadSlidingDoor. Sliding Door, SingleSlidingDoor and DoubleSlidingDoor trees
                ' always turn off here, and a quad door keeps only its w/Astragal screen, even
                ' after the Screen Astragal rule above.
                If strProductTreeName = "Sliding Door" Or strProductTreeName = "SingleSlidingDoor" Or strProductTreeName = "DoubleSlidingDoor" Or strProductTreeName = "QuadSlidingDoor" And strAssemblyName <> "Screen - w/Astragal" Then
                    bokEndOfSubroutine = False
                End If

            Case "Jambliner", "Head / Sill Track Only"
                '-----------------------------------------------------------
                ' Validate the Jambliner assembly only.
                '-----------------------------------------------------------
                If bokIsVinyl Then bokEndOfSubroutine = False
                ' This test does not depend on material, so a missing jambliner turns these
                ' assemblies off for non-vinyl units as well.
                If Not (bokIsScreenPresent) Then bokEndOfSubroutine = False
            ' Panels 1 to 4 share one pattern: the assembly stays only when the count reaches its
            ' number, and sash material containing 'Steel' drops all four. For example, a 3-panel
            ' unit keeps Panels 1 to 3 and drops Panel 4.
            Case "Panel 1"
                '-----------------------------------------------------------
                ' Validate the Panel 1 assembly.
                '-----------------------------------------------------------
                If sngNumPanels < 1 Then bokEndOfSubroutine = False
                ' Determine if Steel Sash was selected.
                If strSashMaterial.Contains("Steel") Then bokEndOfSubroutine = False

                ' The two listed sliding patio trees drop Panel 1 when hinged SDLT.
                If (strProductTreeName = "Forgent Sliding Patio" Or strProductTreeName = "Teutonic Sliding Patio") AndAlso strHinge = "SDLT" Then bokEndOfSubroutine = False

            ' Needs at least 2 panels; the steel-sash check follows, as for Panel 1.
            Case "Panel 2"
                '-----------------------------------------------------------
                ' Validate the Panel 2 assembly.
                '-----------------------------------------------------------
                If sngNumPanels < 2 Then bokEndOfSubroutine = False

                ' Determine if Steel Sash was selected.
                If strSashMaterial.Contains("Steel") Then bokEndOfSubroutine = False
            Case "Panel 3"
                '-----------------------------------------------------------
                ' Validate the Panel 3 assembly.
                '-----------------------------------------------------------
                If sngNumPanels < 3 Then bokEndOfSubroutine = False

                ' Determine if Steel Sash was selected.
                If strSashMaterial.Contains("Steel") Then bokEndOfSubroutine = False
            Case "Panel 4"
                '-----------------------------------------------------------
                ' Validate the Panel 4 assembly.
                '-----------------------------------------------------------
                If sngNumPanels < 4 Then bokEndOfSubroutine = False

                ' Determine if Steel Sash was selected.
                If strSashMaterial.Contains("Steel") Then bokEndOfSubroutine = False
            ' Panels 5 to 16 check only the count; sash material is not tested. The count is a
            ' Single, so a value such as 4.5 keeps Panel 4 but drops Panel 5.
            Case "Panel 5"
                '-----------------------------------------------------------
                ' Validate the Panel 5 assembly.
                '-----------------------------------------------------------
                If sngNumPanels < 5 Then bokEndOfSubroutine = False
            Case "Panel 6"
                '-----------------------------------------------------------
                ' Validate the Panel 6 assembly.
                '-----------------------------------------------------------
                If sngNumPanels < 6 Then bokEndOfSubroutine = False
            Case "Panel 7"
                '-----------------------------------------------------------
                ' Validate the Panel 7 assembly.
                '-----------------------------------------------------------
                If sngNumPanels < 7 Then bokEndOfSubroutine = False
            Case "Panel 8"
                '-----------------------------------------------------------
                ' Validate the Panel 8 assembly.
                '-----------------------------------------------------------
                If sngNumPanels < 8 Then bokEndOfSubroutine = False
            Case "Panel 9"
                '-----------------------------------------------------------
                ' Validate the Panel 9 assembly.
                '-----------------------------------------------------------
                If sngNumPanels < 9 Then bokEndOfSubroutine = False
            Case "Panel 10"
                '-----------------------------------------------------------
                ' Validate the Panel 10 assembly.
                '-----------------------------------------------------------
                If sngNumPanels < 10 Then bokEndOfSubroutine = False
            Case "Panel 11"
                '-----------------------------------------------------------
                ' Validate the Panel 11 assembly.
                '-----------------------------------------------------------
                If sngNumPanels < 11 Then bokEndOfSubroutine = False
            Case "Panel 12"
                '-----------------------------------------------------------
                ' Validate the Panel 12 assembly.
                '-----------------------------------------------------------
                If sngNumPanels < 12 Then bokEndOfSubroutine = False
            Case "Panel 13"
                '-----------------------------------------------------------
                ' Validate the Panel 13 assembly.
                '-----------------------------------------------------------
                If sngNumPanels < 13 Then bokEndOfSubroutine = False
            Case "Panel 14"
                '-----------------------------------------------------------
                ' Validate the Panel 14 assembly.
                '-----------------------------------------------------------
                If sngNumPanels < 14 Then bokEndOfSubroutine = False
            Case "Panel 15"
                '-----------------------------------------------------------
                ' Validate the Panel 15 assembly.
                '-----------------------------------------------------------
                If sngNumPanels < 15 Then bokEndOfSubroutine = False
            Case "Panel 16"
                '-----------------------------------------------------------
                ' Validate the Panel 16 assembly.
                '-----------------------------------------------------------
                If sngNumPanels < 16 Then bokEndOfSubroutine = False
            Case "Construction Panel 1"
                '-----------------------------------------------------------
                ' Validate the Construction Panel 1 assembly.
                '-----------------------------------------------------------
                If (Not strConstructionPanelYN = "Yes") OrElse (Not strConstructionPanel_Sidelite_Operation = "Active" AndAlso Not strConstructionPanel_Sidelite_Operation = "Inactive") Then
                    bokEndOfSubroutine = False
                Else
                    ' Valid the assembly based on the number of panels.
                    If sngNumPanels < 1 Then bokEndOfSubroutine = False
                End If
            ' Same rule as Construction Panel 1, but at least 2 panels are required; panels 3 and
            ' 4 below need 3 and 4.
            Case "Construction Panel 2"
                '-----------------------------------------------------------
                ' Validate the Construction Panel 2 assembly.
                '-----------------------------------------------------------
                If (Not strConstructionPanelYN = "Yes") OrElse (Not strConstructionPanel_Sidelite_Operation = "Active" AndAlso Not strConstructionPanel_Sidelite_Operation = "Inactive") Then
                    bokEndOfSubroutine = False
                Else
                    ' Valid the assembly based on the number of panels.
                    If sngNumPanels < 2 Then bokEndOfSubroutine = False
                End If
            Case "Construction Panel 3"
                '-----------------------------------------------------------
                ' Validate the Construction Panel 3 assembly.
                '-----------------------------------------------------------
                If (Not strConstructionPanelYN = "Yes") OrElse (Not strConstructionPanel_Sidelite_Operation = "Active" AndAlso Not strConstructionPanel_Sidelite_Operation = "Inactive") Then
                    bokEndOfSubroutine = False
                Else
                    ' Valid the assembly based on the number of panels.
                    If sngNumPanels < 3 Then bokEndOfSubroutine = False
                End If
            Case "Construction Panel 4"
                '-----------------------------------------------------------
                ' Validate the Construction Panel 4 assembly.
                '-----------------------------------------------------------
                If (Not strConstructionPanelYN = "Yes") OrElse (Not strConstructionPanel_Sidelite_Operation = "Active" AndAlso Not strConstructionPanel_Sidelite_Operation = "Inactive") Then
                    bokEndOfSubroutine = False
                Else
                    ' Valid the assembly based on the number of panels.
                    If sngNumPanels < 4 Then bokEndOfSubroutine = False
                End If
            Case "Astragal"
                '-----------------------------------------------------------
                ' Add the astragal.
                '-----------------------------------------------------------
                ' Test to see if we have a closet door.
                ' Folding Door as Determined by finishing facility.
                bokEndOfSubroutine = False
                If CC_IsFoldingDoorOrWindow(oWindow) Then
                    Dim strLeftPanel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Left Panels")
                    Dim strRightPanel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Right Panels")

                    ' Both counts must be numeric and above zero. '2' and '1' keep the astragal,
                    ' while '0' or an empty answer leaves it off.
                    If IsNumeric(strLeftPanel) And IsNumeric(strRightPanel) Then
                        If CInt(strLeftPanel) > 0 And CInt(strRightPanel) > 0 Then
                            bokEndOfSubroutine = True

                        End If
                    End If
                ElseIf CC_IsMultiSlide(oWindow) Then
                    ' See if an astragal has been selected during finishing by checking for a Primary Panel.
                    Dim strSelection As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Primary Panel")
                    ' Any non-empty Primary Panel answer counts as an astragal selection.
                    If strSelection.Length > 0 Then bokEndOfSubroutine = True
                    ' Vista Luxe Multislide 
                ElseIf CC_IsExteriorDoor(oWindow) AndAlso oWindow.SeriesName = "VistaLuxe Collection" AndAlso sngNumPanels = 2 Then

                    ' An exterior door in the listed collection keeps the astragal only with
                    ' exactly 2 panels.
                    bokEndOfSubroutine = True
                End If
                ' Vivante Check
                If strSeriesName = "Vivante Windows and Doors" Then
                    ' Runs after every branch, so units in this series never get this astragal.
                    bokEndOfSubroutine = False
                End If
            ' Astragal N needs at least N+1 panels: Astragal 1 needs 2 and Astragal 3 needs 4. The
            ' same series exclusion follows in each of the three cases.
            Case "Astragal 1"
                '-----------------------------------------------------------
                ' Add multiple astragals. 
                '-----------------------------------------------------------
                If sngNumPanels < 2 Then bokEndOfSubroutine = False

                ' Make sure the astragal for Vivante is by grooved jamb.
                If strSeriesName = "Vivante Windows and Doors" Then
                    bokEndOfSubroutine = False
                End If
            Case "Astragal 2"
                '-----------------------------------------------------------
                ' Add multiple astragals. 
                '-----------------------------------------------------------
                If sngNumPanels < 3 Then bokEndOfSubroutine = False

                ' Make sure the astragal for Vivante is by grooved jamb.
                If strSeriesName = "Vivante Windows and Doors" Then
                    bokEndOfSubroutine = False
                End If
            Case "Astragal 3"
                '-----------------------------------------------------------
                ' Add multiple astragals. 
                '-----------------------------------------------------------
                If sngNumPanels < 4 Then bokEndOfSubroutine = False

                ' Make sure the astragal for Vivante is by grooved jamb.
                If strSeriesName = "Vivante Windows and Doors" Then
                    bokEndOfSubroutine = False
                End If
            Case "Accessory Pack"
                '-----------------------------------------------------------
                ' Add the hardware.  
                '-----------------------------------------------------------
                bokEndOfSubroutine = False
                ' The accessory pack starts off and is turned on by folding or multi-slide units.
                If CC_IsFoldingDoorOrWindow(oWindow) Then bokEndOfSubroutine = True
                If CC_IsMultiSlide(oWindow) Then bokEndOfSubroutine = True

                ' Grouping is ((double or single hung) AndAlso one of two model values) OrElse
                ' pocket window, so every pocket window keeps the pack whatever its model.
                If (CC_IsDoubleHung(oWindow) OrElse CC_IsSingleHung(oWindow)) AndAlso (strModelName = "XL Sterling" OrElse strModelName = "Majesta") OrElse bokIsPocketWindow Then ' Test to see if we have an XL Sterling or Majestic Double Hung.
                    bokEndOfSubroutine = True
                End If
            Case "Automation Kit"
                '-----------------------------------------------------------
                ' Add the automation kit. 
                '-----------------------------------------------------------
                bokEndOfSubroutine = False
                ' Starts off; multi-slide units and sliding doors turn the automation kit on.
                If CC_IsMultiSlide(oWindow) OrElse CC_IsSlidingDoor(oWindow) Then bokEndOfSubroutine = True
            Case "Pivot Hardware Kit"
                '-----------------------------------------------------------
                ' Add the pivot hardware. 
                '-----------------------------------------------------------
                bokEndOfSubroutine = False
                ' Pivot hardware is kept only when CC_IsVistaLuxeAL returns True.
                If CC_IsVistaLuxeAL(oWindow) Then bokEndOfSubroutine = True
            Case "Job Box"
                '-----------------------------------------------------------
                ' Add the job box. 
                '-----------------------------------------------------------

                bokEndOfSubroutine = False
                ' The job box follows the same single test as the pivot hardware kit.
                If CC_IsVistaLuxeAL(oWindow) Then bokEndOfSubroutine = True
            Case "Storm Window Combination"
                '-----------------------------------------------------------
                ' Add the storm window combination. 
                '-----------------------------------------------------------
                Dim strStormWindowCombination As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Storm Window Combination")
                bokEndOfSubroutine = False
                ' Only an exact 'Yes' answer keeps the storm window combination; an empty answer
                ' leaves it off.
                If strStormWindowCombination = "Yes" Then bokEndOfSubroutine = True

            Case "Slider Window Tracks"
                '-----------------------------------------------------------
                ' Add the slider window tracks. 
                '-----------------------------------------------------------

                If (strSeriesName = "Heritage Series" Or strSeriesName = "Classic Series" Or strSeriesName = "Ultra Series") AndAlso (strModelName = "Traditional") Then
                    bokEndOfSubroutine = True
                Else
                    bokEndOfSubroutine = False
                End If
        End Select

        ' Single exit point. The caller receives the flag as the matching case left it, or True
        ' when no case matched.
        Return bokEndOfSubroutine


    End Function
End Class
