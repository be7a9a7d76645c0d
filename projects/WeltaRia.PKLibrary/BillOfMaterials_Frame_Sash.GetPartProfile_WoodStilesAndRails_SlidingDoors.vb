' Picks the profile code string for one stile or rail of a sliding door panel, within the
' bill-of-materials class. It reads unit answers through GetQuestionCurrentBackEndValue, the hinge
' side and astragal location from the panel assembly's instructions, and the overall width from
' the part's own instructions. It then walks nested Select Case and If blocks keyed on subunit
' name, sash material, series, panel thickness, hinge side, automation and meeting stile brackets.
' Most extruded and 2 1/4 stile branches match the overall width against a short list of exact
' sizes. Any path that assigns nothing returns the fallback code 9999.
Imports TormeVex
Imports VB = Microsoft.VisualBasic
Imports WeltaRia.Query
Imports WeltaRia
Imports ZALDETIA.WindowClassLibrary


Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region "SPECIFIC PART PROFILE METHODS"

#Region "DOORS"
#Region "Standard Sliding Doors"

#Region "SLIDERS"
    '304001, 304003, 304004, 304053, 304010, 304101, 304103, 304104, 304153, 304110
    'Parts: Struck Stile, Pull Stile, Top Rail, Bottom Rail
    Private Function GetPartProfile_WoodStilesAndRails_SlidingDoors(ByVal oWindow As AWindow, _
                                                                   ByVal oParentSlab As AWindow, _
                                                                   ByVal oSubunit As AWindow, _
                                                                   ByVal oPanelAssembly As MultilevelBom, _
                                                                   ByVal oStileRailPart As MultilevelBomPart) As String
        ' Starts empty so the check at the end can tell whether any branch chose a profile; each
        ' path through the nested Ifs assigns at most one code.
        Dim sProfile As String = ""
        ' Unit Type and Vintage are read only for the stile test that chooses the notched
        ' astragal-side profiles; the top and bottom rail branches never consult them.
        Dim sUnitType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type")
        Dim sVintage As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage")
        ' Compared below against the exact text 2 1/4 followed by an inch mark; any other answer,
        ' including an empty one, sends each material branch to its non-2 1/4 choices.
        Dim sPanelThickness As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness")
        ' Sash Material must be exactly Wood, Clad or Extruded for any part to get a real profile;
        ' any other value falls through every Case and ends as 9999.
        Dim sSashMaterial As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material")
        ' The hinging answer is only searched with Contains for the FAAFR and FAAFL codes, and
        ' only in the Primary Active stile branches.
        Dim sUnitHinging As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", False)
        ' Any non-empty answer for Meeting Stile Brackets switches active panels to the
        ' hinge-mortise or hinge-prep variants; an empty answer keeps the plain active-panel
        ' variants.
        Dim sMittingStile As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Meeting Stile Brackets")
        ' Subtracted from the part's overall width in the loop below, once for outer members and
        ' twice for intermediate ones.
        Dim sStickingDimension As Single = GetSRPanelStickingWidth(oWindow)
        ' Hinge side comes from the panel assembly rather than the unit, so the result depends on
        ' which panel assembly is passed in; its text is tested both with Contains("Active") and
        ' with exact matches to Primary Active and Secondary Active.
        Dim sHingeSide As String = GetInstructionValues(oPanelAssembly.Instructions("Panel Hinging"))
        ' Astragal Location is compared to the subunit name, so it only affects a stile whose name
        ' equals it exactly, for example the Right Stile when the location reads Right Stile.
        Dim sAstragalLocation As String = GetInstructionValues(oPanelAssembly.Instructions("Astragal Location"))
        ' Counted as automated whenever the answer is neither No nor empty; the stile notching
        ' test requires the opposite, No or empty.
        Dim sPanelAutomation As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Panel Automation")
        ' Stays 0 if the part has none of the four width instructions. Then every exact-size test
        ' fails, so those branches end as 9999, while the wood non-2 1/4 rail branch gives 1704
        ' because 0 is below both of its thresholds.
        Dim sOARailWidth As Single = 0
        Dim sProfileWidth As Single = 0
        ' Scans the part's instructions for the first one named with one of the four width names;
        ' Exit For stops there, so any later width instruction on the same part is never read.
        For Each oInstruction As MultilevelBomInstruction In oStileRailPart.Instructions
            Select Case oInstruction.Name
                Case "Overall Rail Width", "Overall Stile Width"
                    ' CSng parses the text with the current culture and raises an exception on
                    ' non-numeric text, which ends the whole lookup without a profile.
                    sOARailWidth = CSng(oInstruction.Value)
                    ' Outer members lose one sticking width: an overall width of 3.0 with a
                    ' sticking width of 0.5 gives 2.5.
                    sProfileWidth = sOARailWidth - sStickingDimension
                    Exit For
                Case "Overall Intermediate Rail Width", "Overall Intermediate Stile Width"
                    sOARailWidth = CSng(oInstruction.Value)
                    ' Intermediate names subtract the sticking width twice: 3.0 overall with 0.5
                    ' sticking gives 2.0.
                    sProfileWidth = sOARailWidth - (sStickingDimension * 2)
                    Exit For
            End Select
        Next
        ' Only Top Rail, Head Rail, Bottom Rail, Sill Rail, Left Stile and Right Stile are
        ' handled, in pairs that share a branch; any other subunit name leaves the profile empty
        ' and yields 9999.
        Dim sSubunitName As String = oSubunit.SubUnitName
        Select Case sSubunitName
            Case "Top Rail", "Head Rail"
                ' Top rails split first on sash material; Wood and Extruded go on to test
                ' thickness, hinging and width, while Clad always gets the same code.
                Select Case sSashMaterial
                    Case "Wood"
                        ' For 2 1/4 wood panels the code depends on hinging and hardware, not
                        ' width. Automation is checked before brackets, so an automated active
                        ' panel gets 6960 even when meeting stile brackets are also chosen.
                        If sPanelThickness = "2 1/4""" Then
                            ' Contains matches both Primary Active and Secondary Active, so either
                            ' active hinge side takes this branch; any other hinge text gets 6852.
                            If sHingeSide.Contains("Active") Then
                                ' Both comparisons must hold, so an answer of Yes, or any other
                                ' non-empty answer except No, selects the automation variant.
                                If sPanelAutomation <> "No" And sPanelAutomation <> "" Then
                                    sProfile = "6960" 'Door_Slab_T_R_Ext_3.4675_2.5_Panel_Automation
                                Else
                                    If sMittingStile <> "" Then
                                        sProfile = "6926" 'Door Slab T R Ext 3.4675 2.5 hinge mortise
                                    Else
                                        sProfile = "6874" 'Door Slab T R Ext 3.4675 2.5
                                    End If
                                End If
                            Else
                                sProfile = "6852" 'Door_Slab_T_R_Ext_1.570
                            End If
                        Else
                            ' Tested from the larger threshold down, so a wide rail is not caught
                            ' by the smaller test: 8.0 gives 1712, 5.0 gives 1608, and 3.0 or an
                            ' unset 0 gives 1704. Pairing SinglesAreEqual with > makes each test
                            ' an at-least comparison, so exactly 7.5625 still gives 1712.
                            If SinglesAreEqual(sOARailWidth, 7.5625) Or sOARailWidth > 7.5625 Then
                                sProfile = "1712" 'Door_Slab_Top_wood
                            ElseIf SinglesAreEqual(sOARailWidth, 4.625) Or sOARailWidth > 4.625 Then
                                sProfile = "1608" 'Door TopRail paint_grade
                            Else
                                sProfile = "1704" 'Door Slab Top Rail
                            End If
                        End If
                    Case "Clad"
                        ' Clad top rails get 1704 whatever the thickness, hinging or width.
                        sProfile = "1704"   'Door Slab Top Rail
                    Case "Extruded"
                        ' The series check splits extruded top rails into two size families. The
                        ' named series uses rails 3.0 and 5.0 wide. Other series use 2.828125 (2
                        ' 13/16) and 4.65625 (4 21/32), plus 3.0 for automated active panels.
                        If oWindow.SeriesName = "VistaLuxe Collection" Then
                            If sPanelThickness = "2 1/4""" Then 'VistaLuxe
                                If sHingeSide.Contains("Active") Then
                                    If sPanelAutomation <> "No" And sPanelAutomation <> "" Then
                                        ' Widths are matched exactly, not by range; a width such
                                        ' as 4.0 matches neither size, leaves the profile empty
                                        ' and ends as 9999.
                                        If SinglesAreEqual(sOARailWidth, 3.0) Then
                                            sProfile = "6962" '6962 VistaLuxe_Door_Slab_Top_3in_Panel_w/Auto
                                        ElseIf SinglesAreEqual(sOARailWidth, 5.0) Then
                                            sProfile = "6964" '6964 VistaLuxe_Door_Slab_Top_5in_Panel_w/Auto
                                        End If
                                    Else
                                        If sMittingStile <> "" Then
                                            If SinglesAreEqual(sOARailWidth, 3.0) Then
                                                sProfile = "6936" '6936 VistaLuxe_Door_Slab_Top_Hinge_Prep_3in_Panel 
                                            ElseIf SinglesAreEqual(sOARailWidth, 5.0) Then
                                                sProfile = "6938" '6938 VistaLuxe_Door_Slab_Top_Hinge_Prep_5in_Panel
                                            End If
                                        Else
                                            If SinglesAreEqual(sOARailWidth, 3.0) Then
                                                sProfile = "6846" '6846 VistaLuxe_Door_Slab_Top_3in_Panel
                                            ElseIf SinglesAreEqual(sOARailWidth, 5.0) Then
                                                sProfile = "6873" '6873 VistaLuxe_Door_Slab_Top_5in_Panel
                                            End If
                                        End If
                                    End If
                                Else
                                    ' Non-active 2 1/4 panels in this series get the plain
                                    ' variants, chosen by width alone.
                                    If SinglesAreEqual(sOARailWidth, 3.0) Then
                                        sProfile = "6845" '6845 VistaLuxe_Door_Slab_Top_3in_Plain
                                    ElseIf SinglesAreEqual(sOARailWidth, 5.0) Then
                                        sProfile = "6847" '6847 VistaLuxe_Door_Slab_Top_5in_Plain
                                    End If
                                End If
                            Else
                                ' Panels that are not 2 1/4 ignore hinging, automation and
                                ' brackets here; only the width picks the code.
                                If SinglesAreEqual(sOARailWidth, 3.0) Then
                                    sProfile = "6866" '6866 VistaLuxe_Door_Slab_Top_3in
                                ElseIf SinglesAreEqual(sOARailWidth, 5.0) Then
                                    sProfile = "6868" '6868 VistaLuxe_Door_Slab_Top_5in
                                End If
                            End If
                        Else
                            If sPanelThickness = "2 1/4""" Then
                                If sHingeSide.Contains("Active") Then
                                    If sPanelAutomation <> "No" And sPanelAutomation <> "" Then
                                        ' Only this automated active branch accepts a 3.0 rail for
                                        ' these series; in every other branch of this family 3.0
                                        ' matches nothing, and the result is 9999.
                                        If SinglesAreEqual(sOARailWidth, 2.828125) Then
                                            sProfile = "6961" 'Door_Slab_Top_27_8121_wo_hinge_w_auto
                                        ElseIf SinglesAreEqual(sOARailWidth, 3.0) Then
                                            sProfile = "6840" 'Door_Slab_Top_3_w_panel_w_auto
                                        ElseIf SinglesAreEqual(sOARailWidth, 4.65625) Then
                                            sProfile = "6963" 'Door_Slab_Top_4559__wo_hinge_w_auto
                                        End If
                                    Else
                                        ' Without automation, any meeting stile bracket answer
                                        ' picks the hinge variant for the same two widths.
                                        If sMittingStile <> "" Then
                                            If SinglesAreEqual(sOARailWidth, 2.828125) Then
                                                sProfile = "6931" 'Door Slab Top 2 13/16 hinge 
                                            ElseIf SinglesAreEqual(sOARailWidth, 4.65625) Then
                                                sProfile = "6933" 'Door Slab Top 4 21/32 hinge
                                            End If
                                        Else
                                            If SinglesAreEqual(sOARailWidth, 2.828125) Then
                                                sProfile = "6840" 'Door Slab Top w/ Panel 
                                            ElseIf SinglesAreEqual(sOARailWidth, 4.65625) Then
                                                sProfile = "6859" 'Door Slab Top
                                            End If
                                        End If
                                    End If
                                Else
                                    ' Non-active panels skip both the automation and bracket tests
                                    ' and choose by width only.
                                    If SinglesAreEqual(sOARailWidth, 2.828125) Then
                                        sProfile = "6839" 'Door_Slab_Top_w_o_auto A-237
                                    ElseIf SinglesAreEqual(sOARailWidth, 4.65625) Then
                                        sProfile = "6858" 'Door_Slab_Top_4559__w_o_hinge_w_o_auto
                                    End If
                                End If
                            Else
                                If SinglesAreEqual(sOARailWidth, 2.828125) Then
                                    sProfile = "1765" 'Door Slab Top761
                                ElseIf SinglesAreEqual(sOARailWidth, 4.65625) Then
                                    sProfile = "1795" 'Door_Slab_Top_Ext_X_5384_Paint_Grade
                                End If
                            End If
                        End If
                End Select
            ' Bottom rails follow the same material, series and thickness structure as top rails
            ' but never consult panel automation; only hinge side and meeting stile brackets
            ' choose among the active-panel variants.
            Case "Bottom Rail", "Sill Rail"
                Select Case sSashMaterial
                    Case "Wood"
                        ' For 2 1/4 wood bottom rails the width is ignored: active panels get 6930
                        ' with brackets or 6853 without, and any other hinge text gets 6852.
                        If sPanelThickness = "2 1/4""" Then
                            If sHingeSide.Contains("Active") Then
                                If sMittingStile <> "" Then
                                    sProfile = "6930" 'Door_Slab_B_R_Ext_hinge_mortise
                                Else
                                    sProfile = "6853" 'Door Slab Bottom Rail w/ panel
                                End If
                            Else
                                sProfile = "6852" 'Door Slab Top Rail w/ Panel
                            End If
                        Else
                            ' Same at-least thresholds as the wood top rail: 7.5625 and up gives
                            ' 1712, 4.625 up to below 7.5625 gives 1608, and anything smaller,
                            ' including an unset 0, gives 1704.
                            If SinglesAreEqual(sOARailWidth, 7.5625) Or sOARailWidth > 7.5625 Then
                                sProfile = "1712" 'Door_Slab_Top_wood
                            ElseIf SinglesAreEqual(sOARailWidth, 4.625) Or sOARailWidth > 4.625 Then
                                sProfile = "1608" 'Door TopRail paint_grade
                            Else
                                sProfile = "1704" 'Door Slab Top Rail
                            End If
                        End If
                    Case "Clad"
                        ' Clad bottom rails share 1704 with clad top rails, whatever the width.
                        sProfile = "1704" 'JO_Sliding_Slab_B_R_x84
                    Case "Extruded"
                        ' Bottom rails add wider sizes to each family: 10.625 for the named
                        ' series, and 7.5625 (7 9/16) and 12.625 (12 5/8) for other series. The
                        ' middle size here is 4.53125 (4 17/32) rather than the top rail's
                        ' 4.65625, so a 4.65625 bottom rail matches nothing and gets 9999.
                        If oWindow.SeriesName = "VistaLuxe Collection" Then
                            If sPanelThickness = "2 1/4""" Then
                                If sHingeSide.Contains("Active") Then
                                    If sMittingStile <> "" Then
                                        ' The widths are listed in ascending order, but since each
                                        ' match is exact the order does not change which code is
                                        ' chosen.
                                        If SinglesAreEqual(sOARailWidth, 3.0) Then
                                            sProfile = "6936" '6936 VistaLuxe_Door_Slab_Top_Hinge_Prep_3in_Panel_1
                                        ElseIf SinglesAreEqual(sOARailWidth, 5.0) Then
                                            sProfile = "6937" '6937 VistaLuxe_Door_Slab_Bottom_hinge_prep_5in_Panel
                                        ElseIf SinglesAreEqual(sOARailWidth, 10.625) Then
                                            sProfile = "6939" '6939 VistaLuxe_Door_Slab_Bottom_w/Hinge_Prep_10in_Panel
                                        End If
                                    Else
                                        If SinglesAreEqual(sOARailWidth, 3.0) Then
                                            sProfile = "6846" '6846 VistaLuxe_Door_Slab_Top_3in_Panel
                                        ElseIf SinglesAreEqual(sOARailWidth, 5.0) Then
                                            sProfile = "6848" '6848 VistaLuxe_Door_Slab_Bottom_5in_PanelT-7702
                                        ElseIf SinglesAreEqual(sOARailWidth, 10.625) Then
                                            sProfile = "6850" '6850 VistaLuxe_Door_Slab_Bottom_10in_Panel
                                        End If
                                    End If
                                Else
                                    If SinglesAreEqual(sOARailWidth, 3.0) Then
                                        sProfile = "6845" '6845 VistaLuxe_Door_Slab_Top_3in_Plain
                                    ElseIf SinglesAreEqual(sOARailWidth, 5.0) Then
                                        sProfile = "6847" '6847 VistaLuxe_Door_Slab_Top_5in_Plain_T-7701
                                    ElseIf SinglesAreEqual(sOARailWidth, 10.625) Then
                                        sProfile = "6851" '6851 VistaLuxe_Door_Slab_Bottom_10in_Plain_T-7710
                                    End If
                                End If
                            Else
                                ' Panels that are not 2 1/4 choose by width alone, as for top
                                ' rails.
                                If SinglesAreEqual(sOARailWidth, 3.0) Then
                                    sProfile = "6866" '6866 VistaLuxe_Door_Slab_Top_3in
                                ElseIf SinglesAreEqual(sOARailWidth, 5.0) Then
                                    sProfile = "6868" '6868 VistaLuxe_Door_Slab_Top_5in
                                ElseIf SinglesAreEqual(sOARailWidth, 10.625) Then
                                    sProfile = "6870" '6870 VistaLuxe_Door_Slab_Bottom_10in
                                End If
                            End If
                        Else
                            ' Outside the named series, active 2 1/4 bottom rails choose first by
                            ' meeting stile brackets, then by one of four exact widths.
                            If sPanelThickness = "2 1/4""" Then
                                If sHingeSide.Contains("Active") Then
                                    If sMittingStile <> "" Then
                                        If SinglesAreEqual(sOARailWidth, 2.828125) Then
                                            sProfile = "6931" 'Door Slab Top 2 13/16 hinge
                                        ElseIf SinglesAreEqual(sOARailWidth, 4.53125) Then
                                            sProfile = "6925" 'Door_Slab_B_R_Ext_hinge_mortise
                                        ElseIf SinglesAreEqual(sOARailWidth, 7.5625) Then
                                            sProfile = "6934" 'Door Slab Bottom 7 9/16 hinge
                                        ElseIf SinglesAreEqual(sOARailWidth, 12.625) Then
                                            sProfile = "6935" 'Door Slab Bottom 12 5/8 hinge
                                        End If
                                    Else
                                        If SinglesAreEqual(sOARailWidth, 2.828125) Then
                                            sProfile = "6840" 'Door Slab Bottom w/ panel 
                                        ElseIf SinglesAreEqual(sOARailWidth, 4.53125) Then
                                            sProfile = "6842" 'Door Slab Bottom w/ panel 
                                        ElseIf SinglesAreEqual(sOARailWidth, 7.5625) Then
                                            sProfile = "6865" 'Door Slab Bottom w/ panel 
                                        ElseIf SinglesAreEqual(sOARailWidth, 12.625) Then
                                            sProfile = "6862" 'Door_Slab_Bottom_Ext_2_1-2inPanel_H
                                        End If
                                    End If
                                Else
                                    ' Non-active panels skip the bracket test and take the plain
                                    ' codes for the same four widths.
                                    If SinglesAreEqual(sOARailWidth, 2.828125) Then
                                        sProfile = "6839" 'Door_Slab_Top_w_o_auto A-237
                                    ElseIf SinglesAreEqual(sOARailWidth, 4.53125) Then
                                        sProfile = "6843" 'Door_Slab_Bottom_Ext_2_1-2;Bottom
                                    ElseIf SinglesAreEqual(sOARailWidth, 7.5625) Then
                                        sProfile = "6864" 'Door_Slab_Bottom_Ext_2_1-2in_Plain_H
                                    ElseIf SinglesAreEqual(sOARailWidth, 12.625) Then
                                        sProfile = "6863" 'Door_Slab_Bottom_Ext_2_1-2inPlain_H
                                    End If
                                End If
                            Else
                                If SinglesAreEqual(sOARailWidth, 2.828125) Then
                                    sProfile = "1765" 'Door Slab Top761
                                ElseIf SinglesAreEqual(sOARailWidth, 4.53125) Then
                                    sProfile = "6841" 'Door_Slab_B_R_Ext_1_25523
                                ElseIf SinglesAreEqual(sOARailWidth, 7.5625) Then
                                    sProfile = "1797" 'Door_Slab_Bottom_Ext_2_978_Paint_Grade
                                ElseIf SinglesAreEqual(sOARailWidth, 12.625) Then
                                    sProfile = "1401" 'Door_Bottom_B-13
                                End If
                            End If
                        End If
                End Select
            ' Stiles are the only parts whose code depends on the parent slab's size, the unit
            ' type, the vintage and the astragal location. Left Stile and Right Stile share one
            ' branch and are told apart only by Contains on the name where the hinging code
            ' matters.
            Case "Left Stile", "Right Stile"
                Select Case sSashMaterial
                    Case "Wood"
                        ' Wood stiles are tested further only when the panel is 2 1/4; otherwise
                        ' they get 1700 at any width.
                        If sPanelThickness = "2 1/4""" Then
                            ' The notched profile needs all three groups: the panel is Secondary
                            ' Active with the astragal on this very stile; the parent slab is
                            ' strictly wider than 48.25 or taller than 95.65625, or the unit type
                            ' is Complete Unit, or the vintage is one of the four listed; and
                            ' there is no automation. For example, astragal at Right Stile with a
                            ' 50 wide slab and automation No gives 6673 for the Right Stile, while
                            ' the Left Stile falls to Else.
                            If (sHingeSide = "Secondary Active" And sAstragalLocation = sSubunitName) _
                               And ((Not SinglesAreEqual(oParentSlab.Width, 48.25) AndAlso oParentSlab.Width > 48.25) Or (Not SinglesAreEqual(oParentSlab.Height, 95.65625) AndAlso oParentSlab.Height > 95.65625) _
                               Or sUnitType = "Complete Unit" Or sVintage = "#418" Or sVintage = "#918" Or sVintage = "#1218 Lock Location" Or sVintage = "#220") _
                               And (sPanelAutomation = "No" Or sPanelAutomation = "") Then
                                ' Wood notched stiles get 6673 whatever their width.
                                sProfile = "6673" '6673/73/43 Door_SLider_41minattach_Jamb_Door_Panel_Notched
                            Else
                                ' Only Primary Active panels can reach the active-prep codes;
                                ' Secondary Active panels that failed the notch test and any other
                                ' hinge text use the plain codes below.
                                If sHingeSide = "Primary Active" Then
                                    ' A Left Stile with FAAFR hinging and a Right Stile with FAAFL
                                    ' hinging get identical codes. Contains means the hinging
                                    ' answer only has to include the code somewhere in its text.
                                    If sSubunitName.Contains("Left") And sUnitHinging.Contains("FAAFR") Then
                                        ' 2.984375 is 2 63/64; any stile width other than this and
                                        ' 4.625 leaves the profile empty and ends as 9999.
                                        If SinglesAreEqual(sOARailWidth, 2.984375) Then
                                            sProfile = "6972" 'Door_Slab_Left_Less_Active_PV
                                        ElseIf SinglesAreEqual(sOARailWidth, 4.625) Then
                                            sProfile = "6967" 'Door_Slab_Left_Less_Active_PV
                                        End If
                                    ElseIf sSubunitName.Contains("Right") And sUnitHinging.Contains("FAAFL") Then
                                        If SinglesAreEqual(sOARailWidth, 2.984375) Then
                                            sProfile = "6972" 'Door_Slab_Left_Less_Active_PV
                                        ElseIf SinglesAreEqual(sOARailWidth, 4.625) Then
                                            sProfile = "6967" 'Door_Slab_Left_Less_Active_PV
                                        End If
                                    Else
                                        ' Both widths map to 6854 here, so the width only decides
                                        ' between 6854 and the 9999 fallback.
                                        If SinglesAreEqual(sOARailWidth, 2.984375) Then
                                            sProfile = "6854" '6854 Door Slab Left Less Active 
                                        ElseIf SinglesAreEqual(sOARailWidth, 4.625) Then
                                            sProfile = "6854" '6854 Door Slab Left Less Acive
                                        End If
                                    End If
                                Else
                                    If SinglesAreEqual(sOARailWidth, 2.984375) Then
                                        sProfile = "6854" '6854 Door Slab Left Less Active
                                    ElseIf SinglesAreEqual(sOARailWidth, 4.625) Then
                                        sProfile = "6854" '6854 Door Slab Left Less Active
                                    End If
                                End If
                            End If
                        Else
                            ' Wood stiles on panels other than 2 1/4 get 1700 without any width
                            ' test, the same code clad stiles get.
                            sProfile = "1700"   'Door_prepped_for_guide
                        End If
                    Case "Clad"
                        sProfile = "1700" 'Door_prepped_for_guide
                    Case "Extruded"
                        ' Extruded stiles use 3.125 and 5.125 wide for the named series and 3.0
                        ' and 4.625 for other series. These differ from the rail sizes, so, for
                        ' example, a 3.0 stile in the named series matches nothing and gets 9999.
                        If oWindow.SeriesName = "VistaLuxe Collection" Then
                            If sPanelThickness = "2 1/4""" Then
                                ' Same three-group notch test as the wood stile branch, but here
                                ' the notched code also depends on the stile width.
                                If (sHingeSide = "Secondary Active" And sAstragalLocation = sSubunitName) _
                                   And ((Not SinglesAreEqual(oParentSlab.Width, 48.25) AndAlso oParentSlab.Width > 48.25) Or (Not SinglesAreEqual(oParentSlab.Height, 95.65625) AndAlso oParentSlab.Height > 95.65625) _
                                   Or sUnitType = "Complete Unit" Or sVintage = "#418" Or sVintage = "#918" Or sVintage = "#1218 Lock Location" Or sVintage = "#220") _
                                   And (sPanelAutomation = "No" Or sPanelAutomation = "") Then
                                    If SinglesAreEqual(sOARailWidth, 3.125) Then
                                        sProfile = "6676" '6676 VistaLuxe_Door_Slab_Left_w/Active_3in_Panel_Notched
                                    ElseIf SinglesAreEqual(sOARailWidth, 5.125) Then
                                        sProfile = "6677" '6677 VistaLuxe_Door_Slab_Left_w/Auto_5in_Panel_Notched
                                    End If
                                Else
                                    If sHingeSide = "Primary Active" Then
                                        ' The mirrored pairing works as for wood stiles: Left with
                                        ' FAAFR or Right with FAAFL gets the active-prep codes,
                                        ' 6965 for 3.125 and 6970 for 5.125.
                                        If sSubunitName.Contains("Left") And sUnitHinging.Contains("FAAFR") Then
                                            If SinglesAreEqual(sOARailWidth, 3.125) Then
                                                sProfile = "6965" '6965 VistaLuxe_Door_Slab_Jambs_Active_Prep_3in_Panel
                                            ElseIf SinglesAreEqual(sOARailWidth, 5.125) Then
                                                sProfile = "6970" '6970 VistaLuxe_Door_Slab_Jambs_Active_Prep_5in_Panel
                                            End If
                                        ElseIf sSubunitName.Contains("Right") And sUnitHinging.Contains("FAAFL") Then
                                            If SinglesAreEqual(sOARailWidth, 3.125) Then
                                                sProfile = "6965" '6965 VistaLuxe_Door_Slab_Jambs_Active_Prep_3in_Panel
                                            ElseIf SinglesAreEqual(sOARailWidth, 5.125) Then
                                                sProfile = "6970" '6970 VistaLuxe_Door_Slab_Jambs_Active_Prep_5in_Panel
                                            End If
                                        Else
                                            ' Primary Active stiles without a matching hinging
                                            ' code get the same codes as stiles on non-primary
                                            ' panels.
                                            If SinglesAreEqual(sOARailWidth, 3.125) Then
                                                sProfile = "6844" '6844 VistaLuxe_Door_Slab_Left_w/Active_3in_Panel
                                            ElseIf SinglesAreEqual(sOARailWidth, 5.125) Then
                                                sProfile = "6849" '6849 VistaLuxe_Door_Slab_Left_w/Active_5in_Panel
                                            End If
                                        End If
                                    Else
                                        If SinglesAreEqual(sOARailWidth, 3.125) Then
                                            sProfile = "6844" '6844 VistaLuxe_Door_Slab_Left_w/Active_3in_Panel
                                        ElseIf SinglesAreEqual(sOARailWidth, 5.125) Then
                                            sProfile = "6849" '6849 VistaLuxe_Door_Slab_Left_w/Active_5in_Panel
                                        End If
                                    End If
                                End If
                            Else
                                ' Panels that are not 2 1/4 skip the notch and hinging tests and
                                ' choose by width alone.
                                If SinglesAreEqual(sOARailWidth, 3.125) Then
                                    sProfile = "6867" '6867 VistaLuxe_Door_Slab_Left_Less_Active_3in
                                ElseIf SinglesAreEqual(sOARailWidth, 5.125) Then
                                    sProfile = "6869" '6869 VistaLuxe_Door_Slab_Left_Less_Active_5in
                                End If
                            End If
                        Else
                            If sPanelThickness = "2 1/4""" Then
                                ' Other series repeat the same notch test, with stiles 3.0 and
                                ' 4.625 wide.
                                If (sHingeSide = "Secondary Active" And sAstragalLocation = sSubunitName) _
                                   And ((Not SinglesAreEqual(oParentSlab.Width, 48.25) AndAlso oParentSlab.Width > 48.25) Or (Not SinglesAreEqual(oParentSlab.Height, 95.65625) AndAlso oParentSlab.Height > 95.65625) _
                                   Or sUnitType = "Complete Unit" Or sVintage = "#418" Or sVintage = "#918" Or sVintage = "#1218 Lock Location" Or sVintage = "#220") _
                                   And (sPanelAutomation = "No" Or sPanelAutomation = "") Then
                                    If SinglesAreEqual(sOARailWidth, 3.0) Then
                                        sProfile = "6674" 'Door_Slab_Left_Act_w/Active_3_panel_D229
                                    ElseIf SinglesAreEqual(sOARailWidth, 4.625) Then
                                        sProfile = "6675" 'Door_Slab_Left_Act_w/Active_4_.625_panel_D229
                                    End If
                                Else
                                    If sHingeSide = "Primary Active" Then
                                        ' The same mirrored pairing gives 6969 for 3.0 and 6971
                                        ' for 4.625 wide stiles.
                                        If sSubunitName.Contains("Left") And sUnitHinging.Contains("FAAFR") Then
                                            If SinglesAreEqual(sOARailWidth, 3.0) Then
                                                sProfile = "6969" 'Door_Slab_jamb_Active_Prep_3_2_panel
                                            ElseIf SinglesAreEqual(sOARailWidth, 4.625) Then
                                                sProfile = "6971" 'Door_Slab_jamb_Active_Prep_3_2_panel
                                            End If
                                        ElseIf sSubunitName.Contains("Right") And sUnitHinging.Contains("FAAFL") Then
                                            If SinglesAreEqual(sOARailWidth, 3.0) Then
                                                sProfile = "6969" 'Door_Slab_jamb_Active_Prep_3_2_panel
                                            ElseIf SinglesAreEqual(sOARailWidth, 4.625) Then
                                                sProfile = "6971" 'Door_Slab_jamb_Active_Prep_3_2_panel
                                            End If
                                        Else
                                            If SinglesAreEqual(sOARailWidth, 3.0) Then
                                                sProfile = "6838" 'Door_6838_Slab_Left_w/Active_3in
                                            ElseIf SinglesAreEqual(sOARailWidth, 4.625) Then
                                                sProfile = "6857" 'Door_6857_Slab_Left_w/Active_3in
                                            End If
                                        End If
                                    Else
                                        If SinglesAreEqual(sOARailWidth, 3.0) Then
                                            sProfile = "6838" 'Door_6838_Slab_Left_w/Active_3in
                                        ElseIf SinglesAreEqual(sOARailWidth, 4.625) Then
                                            sProfile = "6857" 'Door_6857_Slab_Left_w/Active_3in
                                        End If
                                    End If
                                End If
                            Else
                                ' Non-2 1/4 panels outside the named series choose by width only;
                                ' widths other than 3.0 and 4.625 end as 9999.
                                If SinglesAreEqual(sOARailWidth, 3.0) Then
                                    sProfile = "1801" '1801 Door_Slab_L_R_camming_1.859
                                ElseIf SinglesAreEqual(sOARailWidth, 4.625) Then
                                    sProfile = "1798" '1798 Door_Slab_Left_Ext_1x4-5-8_Paint_Grade
                                End If
                            End If
                        End If
                End Select
        End Select
        ' Every path that matched no subunit name, material, width or other case arrives here with
        ' an empty string, so the caller always receives a non-empty code, with 9999 returned when
        ' no branch assigned one.
        If sProfile = "" Then
            sProfile = "9999"
        End If
        Return sProfile
    End Function
#End Region

#End Region

#End Region

#End Region

End Class
