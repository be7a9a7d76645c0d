' Builds the multilevel bill of materials for a vinyl window or door unit from its geometry,
' adding cut parts, reinforcement, glazing and hardware items to each BOM of the top-level window.
' The method first works out which windows share this window's frame, collects that frame's mulls,
' and derives the outline comp segments of the combined opening. It then walks every BOM returned
' by CreateMLBList. The "Frame" BOM gets jambs, sills, shims, reinforcement, integral mull parts,
' screen channel and direct-set glazing. Sash and panel BOMs get stiles and rails, reinforcement,
' glazing bead, spline, astragal and kick-panel parts. Each part follows the same order: comp
' settings, then CalcCompLengths, then RotateCompSegments, then a new part with instructions, then
' VinylPopulateGeoBomInstructionValues_Teutonic for its geometry values.
Option Strict Off
Option Explicit On

Imports System
Imports System.Math
Imports WeltaRia.VSACommon
Imports WeltaRia.VSAWrapped
Imports System.Windows.Forms
Imports TormeVex
Imports TormeVex.MultilevelBom
Imports TormeVex.MultilevelBomInstruction
Imports TormeVex.MultilevelBomPart
Imports WeltaRia.PKLibrary.SharedLibrary.CalcComLengthHelpers

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary

#Region "Custom Code"
#Region "Vinyl WindowGeoBom_Teutonic"
    ''' <summary>
    ''' oWindow is the unit being priced. Every part is written into the MultiLevelBOM collections
    ''' it already holds, and the only other output is the optional special-order item placed in its
    ''' "Unit" BOM.
    ''' </summary>
    Public Sub VinylWindowGeoBom_Teutonic(ByRef oWindow As AWindow)
        ' Only the top-level window, whose SubUnitName is empty, generates parts. Glass subunits
        ' are reached later through oWindow.SubUnits, so calling this for a subunit would
        ' duplicate that work.
        If oWindow.SubUnitName <> "" Then Return

        Dim isDevServer As Boolean = CC_IsUserOnDevServer(oWindow)
        Dim FrameGroups As FrameGroupCollection
        Dim fg_Index As Integer
        Dim FrameIndex As Integer
        Dim fg As FrameGroup
        Dim aW As AWindow
        Dim winComplist As WindowList
        Dim FrameWindows As WindowList
        Dim FrameMulls As MullList
        Dim frameInstructions As MultilevelBomInstructionList
        Dim frame_mlb As MultilevelBomPart
        ' The radius glazing bead special-order item is added here at unit level, not to the Frame
        ' BOM, so it is fetched once up front.
        Dim unitBOM As MultilevelBom = oWindow.MultiLevelBOM.Item("Unit")
        Dim BOM As MultilevelBom
        ' A one-element window list used only for the screen channel, so screen parts follow this
        ' window's own outline and not the whole shared frame.
        Dim configWindows() As AWindow = {oWindow}
        Dim CompSegs() As CompSegment = Nothing
        Dim StartValue As Single
        Dim CC_WindInFrameList As String
        Dim intergalMullSashBarSpacer As String
        Dim isRadiusHead As Boolean
        Dim isGeometric As Boolean
        Dim isFenTech As Boolean
        Dim intergalMullAllcoation As Boolean
        Dim prodModelName As String
        Dim modelName As String
        Dim doorSill As String
        Dim ColorExt, ColorExtSash, ColorExtDisp As String
        Dim CC_BaseColor As String
        Dim combinedColor As String
        Dim part_number As String
        Dim CC_Glazing As String
        Dim PartProfile As String
        Dim PartWeight As String
        Dim currentAnswer As String
        Dim aFrame_mlb, aRebar_Mlb, Panel2_mlb, Panel3_mlb, Related_item As MultilevelBom
        Dim rohei, rowid As Single
        Dim comSeg As CompSegment()
        Dim cc_addtional_Startboundry_Compseg As CompSegment()
        Dim hingeVal As String
        Dim Screen As String
        Dim glassCount As Single
        Dim ans As Answer
        Dim mull_Integeral As Mull
        Dim mull_Integeral_2 As Mull
        Dim mull_Integeral_3 As Mull
        Dim CC_PerformanceType As String
        Dim CC_ProdName As String
        Dim CC_UnitType As String
        Dim Number_Of_Panels_Wide As Single
        Dim CC_AstragalPartNumber As String
        Dim CC_AstrangalCompSeg As CompSegment()
        Dim Sash_part_Name As String
        Dim temp1 As Single
        Dim CC_Subunit_Type As String
        Dim CC_PanelToRemove As Boolean
        Dim CC_2WPanel2 As Boolean
        Dim CC_3WPanel2 As Boolean
        Dim CC_3WPanel3 As Boolean
        Dim CC_4WPanel1 As Boolean
        Dim CC_CC_2WidePanels As Boolean
        Dim CC_CC_3WidePanels As Boolean
        Dim CC_CC_4WidePanels As Boolean
        Dim CC_RemoveAssemblyInstr As MultilevelBomInstruction
        Dim insValue As MultilevelBomInstruction
        Dim CC_FrameCutPartsMLB As MultilevelBom
        Dim CC_FrameSubPart As MultilevelBomPart
        Dim Sash_mlb As MultilevelBom
        Dim SubPart As MultilevelBomPart

        CompSegs = Nothing
        intergalMullAllcoation = False
        winComplist = New WindowList
        FrameIndex = 0
        ' fg_Index counts groups from 1 and FrameIndex stores it minus one, so a window found in
        ' the third group gives fg_Index 3 and FrameIndex 2, a zero-based index into FrameGroups.
        FrameGroups = GetCommonFrameGroups(oWindow)
        fg_Index = 0

        'Find the frame group that holds this window
        If Not FrameGroups Is Nothing AndAlso FrameGroups.Count > 0 Then
            For Each fg In FrameGroups
                fg_Index = fg_Index + 1
                ' The Exit For below ends only this inner scan of one group's windows. The outer
                ' loop carries on over the remaining groups.
                For Each aW In fg.WIDs
                    If aW Is oWindow Then
                        FrameIndex = fg_Index - 1
                        winComplist = fg.WIDs
                        Exit For
                    End If
                Next
            Next
        Else
            ' With no frame groups the window frames itself alone. FrameIndex stays 0, but
            ' FrameGroups is not indexed later in that case because of the same Count guard.
            winComplist.Add(oWindow)
        End If

        If Not oWindow.ParentCommon Is Nothing AndAlso oWindow.ParentCommon.Mulls.Count > 0 Then
            ' When the parent common has mulls, the frame window list is rebuilt from the current
            ' list so that windows joined by integral mulls are included in the rough opening and
            ' summaries.
            winComplist = BuildIntergralMullWindowList_Teutonic(oWindow, oWindow.ParentCommon, winComplist)
        End If

        CC_WindInFrameList = ""
        For Each aW In winComplist
            ' Each window adds its visual indicator and a separator. For windows A and B this
            ' gives "A, B, " before the trailing separator is trimmed to "A, B". An empty list
            ' leaves "".
            CC_WindInFrameList = CC_WindInFrameList & aW.VisualIndicator & ", "
        Next
        If CC_WindInFrameList.EndsWith(", ") Then
            CC_WindInFrameList = CC_WindInFrameList.Remove(CC_WindInFrameList.Length - 2, 2)
        End If

        ' Starting from an empty list keeps the later Count check and the tilt-slide Add calls
        ' working when the group has no mulls.
        FrameMulls = New MullList
        If Not FrameGroups Is Nothing AndAlso FrameGroups.Count > 0 Then
            If Not FrameGroups(FrameIndex) Is Nothing AndAlso FrameGroups(FrameIndex).Mulls.Count > 0 Then
                FrameMulls = FrameGroups(FrameIndex).Mulls
            End If
            If Not FrameGroups(FrameIndex) Is Nothing AndAlso oWindow IsNot FrameGroups(FrameIndex).WIDs(0) Then
                ' Any window other than the first one in its frame group sets this flag, and the
                ' Frame case then skips all frame member parts. Only one window per shared frame
                ' emits the jambs, sills and reinforcement.
                intergalMullAllcoation = True
            End If
        End If

        ' Outline segments of every window in the frame list. These drive the frame, shim,
        ' reinforcement, astragal and kick-panel lengths.
        CompSegs = GetConfigurationsCompSegs(winComplist)

        'Windows on the bottom row of the frame
        FrameWindows = New WindowList
        StartValue = 0
        For Each aW In winComplist
            ' Bottom-row windows are those whose StartY matches 0 within the tolerance of
            ' SinglesAreEqual. Their indicators later label sill parts through "Part for Units".
            If CommonConstants.SinglesAreEqual(aW.StartY, StartValue) Then
                FrameWindows.Add(aW)
            End If
        Next

        frameInstructions = New MultilevelBomInstructionList
        intergalMullSashBarSpacer = ""
        ' Produces the same comma-separated form as the frame summary, but only for the bottom
        ' row. For bottom windows A and B it gives "A, B".
        For Each aW In FrameWindows
            If intergalMullSashBarSpacer <> "" Then
                intergalMullSashBarSpacer &= ", "
            End If
            intergalMullSashBarSpacer &= aW.VisualIndicator
        Next

        ' This first exterior color is replaced inside the BOM loop by the combined film/base
        ' color, so part descriptions use the combined value.
        ColorExt = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True, "")
        CC_ProdName = CustomString("ReturnWindowProductName", Nothing, oWindow)
        prodModelName = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        doorSill = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")
        modelName = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Style", True, "")

        isRadiusHead = CC_IsRadiusHead(oWindow)
        isGeometric = CC_IsGeometric(oWindow)
        isFenTech = CC_IsFenTechUnit(oWindow)

        PartProfile = ""
        PartWeight = ""

        CC_PerformanceType = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
        CC_UnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")

        Number_Of_Panels_Wide = 0
        If Not oWindow.ParentWindowset Is Nothing AndAlso Not oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing Then
            ' Stays 0 when there is no windowset or no layout question. Zero matches none of the
            ' 1, 2, 3 or 4 panel branches below, so reinforcement IDs get no hand suffix and
            ' panel-count-based cut lengths stay 0.
            Number_Of_Panels_Wide = oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
        End If

        ' Sliding products leave after the questions are read and before any part is created.
        If CC_ProdName.Contains("Sliding") Then
            Return
        End If

        If Not CompSegs Is Nothing Then

            ' Each BOM gets fresh holder assemblies. They are attached to that BOM at the end of
            ' the iteration only if they gained parts.
            For Each BOM In CreateMLBList(oWindow, Nothing)

                'Create MLBs for all modules based on configuration
                aFrame_mlb = New MultilevelBom("Screen Receiver", 1)
                ' Holders: screen channel parts go under "Screen Receiver", rebar under "Rebar",
                ' and astragals under "Astragal". The kick panel insert is populated against the
                ' "Kick Panel Insert" holder but added directly to the BOM.
                aRebar_Mlb = New MultilevelBom("Rebar", 1)
                Panel2_mlb = New MultilevelBom("Astragal", 1)
                Panel3_mlb = New MultilevelBom("Kick Panel Insert", 1)

                CC_Glazing = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glazing Bead", True, "")
                ColorExtSash = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Film Frame Color", True, "")
                CC_BaseColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Base Color", True, "")

                ColorExtDisp = ""
                combinedColor = ""
                part_number = ""

                'An interior film color is shown ahead of the base color
                If Not ColorExtSash = "" And Not ColorExtSash = "None" Then
                    combinedColor = ColorExtSash & " | " & CC_BaseColor
                Else
                    combinedColor = CC_BaseColor
                End If

                ' The suffix is appended to loose glazing bead IDs for glass-only orders. "Silver
                ' | Cloud" gives "3S0" and plain "Sahara" gives "6". Any unlisted combination
                ' leaves part_number empty, so the ID stays unchanged.
                Select Case combinedColor
                    Case "Cloud"
                        part_number = "3"
                    Case "Midnight | Cloud"
                        part_number = "3M0"
                    Case "Silver | Cloud"
                        part_number = "3S0"
                    Case "Bronze | Cloud"
                        part_number = "3Z0"
                    Case "Sahara"
                        part_number = "6"
                    Case "Midnight | Sahara"
                        part_number = "6M0"
                    Case "Silver | Sahara"
                        part_number = "6S0"
                    Case "Bronze | Sahara"
                        part_number = "6Z0"
                End Select

                ' From here on, descriptions and color instructions use the combined string, for
                ' example "Midnight | Cloud", and not the raw exterior color answer.
                ColorExtDisp = combinedColor
                ColorExt = combinedColor

                ' Only "Frame" and the listed sash and panel names add parts. Any other BOM name
                ' passes through, and its empty holders are not attached.
                Select Case BOM.Name
                    Case "Frame"

                        ' Exit Sub leaves the whole method, not just this BOM. A glass-only order
                        ' without included glazing bead gets nothing for this BOM or for any BOM
                        ' that comes after it in the list.
                        If CC_UnitType = "Glass Only" And Not CC_Glazing = "Included" Then
                            Exit Sub
                        End If

                        AddNewAssembyInstruction(BOM, "Windows In Current Frame Summary", CC_WindInFrameList)

                        ' The rough opening is computed over the whole frame list, so every window
                        ' sharing the frame reports the same width and height.
                        rowid = CalculatRoughOpening_Teutonic(winComplist, "Width")
                        rohei = CalculatRoughOpening_Teutonic(winComplist, "Height")

                        AddNewAssembyInstruction(BOM, "Manawa Rough Opening Width", CStr(rowid))
                        AddNewAssembyInstruction(BOM, "Manawa Rough Opening Height", CStr(rohei))

                        If intergalMullAllcoation = False Then

                            'Windows In Current Frame Summary:
                            'for a given frame get all the windows within the frame and list the hinging of each window
                            Dim winframelist As String = ""
                            ' Each window adds the display name of its Hinging answer. A window
                            ' without a Unit group or Hinging question counts as "Stationary". A
                            ' question with no current answer adds nothing. Two windows, one
                            ' hinged "Left" and one with no question, give "Left, Stationary".
                            For Each win As AWindow In winComplist
                                If Not win.QuestionGroups.Item("Unit") Is Nothing AndAlso Not win.QuestionGroups.Item("Unit").Questions.Item("Hinging") Is Nothing Then
                                    If Not win.QuestionGroups.Item("Unit").Questions.Item("Hinging").CurrentAnswer Is Nothing Then
                                        winframelist = winframelist & win.QuestionGroups.Item("Unit").Questions.Item("Hinging").CurrentAnswer.DisplayName & ", "
                                    End If
                                Else
                                    winframelist = winframelist & "Stationary, "
                                End If
                            Next
                            If winframelist.EndsWith(", ") Then
                                winframelist = winframelist.Remove(winframelist.Length - 2, 2)
                            End If

                            AddNewAssembyInstruction(BOM, "Frame Hinging", winframelist)

                            ' The frame members come from the combined outline. CalcCompLengths
                            ' applies the "Frame" settings and RotateCompSegments sets the order.
                            ' Each resulting segment becomes one part, whose profile key is its
                            ' orientation plus " Jamb", for example "LeftSide Jamb".
                            comSeg = CalcCompLengths(CompSegs, VinylGetCompSettings_Frame_Teutonic(oWindow, BOM.Name, "Frame"))
                            cc_addtional_Startboundry_Compseg = RotateCompSegments(comSeg)

                            For Each comp As CompSegment In cc_addtional_Startboundry_Compseg

                                PartProfile = GetPartProfileInfo_Teutonic(oWindow, comp.Orientation.ToString() & " Jamb", "Profile")
                                PartWeight = GetPartProfileInfo_Teutonic(oWindow, comp.Orientation.ToString() & " Jamb", "Weight")

                                frame_mlb = New MultilevelBomPart(PartProfile, 1)

                                ' Swinging and entrance doors with the thermally broken aluminum
                                ' sill swap the vinyl sill for an aluminum extrusion. Its cut
                                ' length is the window width less 3.78125, so a 36 wide unit gives
                                ' 32.21875.
                                If comp.Orientation = Orientation.Sill And doorSill = "Thermally Broken Aluminum Sill" And (CC_ProdName = "Swinging Door" Or CC_ProdName = "Entrance Door") Then

                                    frame_mlb.Description = "Aluminum Sill"
                                    AddNewPartInstruction(frame_mlb, "Part Type", "Aluminum Sill")
                                    AddNewPartInstruction(frame_mlb, "Part Class", "Aluminum Extrusion")
                                    AddNewPartInstruction(frame_mlb, "Profile Weight", PartWeight)
                                    AddNewPartInstruction(frame_mlb, "Cut length", CStr(oWindow.Width - 3.78125))
                                    VinylPopulateGeoBomInstructionValues_Teutonic(oWindow, frame_mlb, BOM, comp, "N/A")

                                ElseIf comp.Orientation = Orientation.Sill And doorSill = "ADA-compliant w/ Thermal Break" And (CC_ProdName = "Swinging Door" Or CC_ProdName = "Entrance Door") Then

                                    ' The ADA sill is cut to the full window width, so 36 stays
                                    ' 36, and it is populated with an "N/A" point of view like the
                                    ' aluminum sill.
                                    frame_mlb.Description = "ADA Sill"
                                    AddNewPartInstruction(frame_mlb, "Part Type", "ADA Sill")
                                    AddNewPartInstruction(frame_mlb, "Part Class", "Aluminum Extrusion")
                                    AddNewPartInstruction(frame_mlb, "Profile Weight", PartWeight)
                                    AddNewPartInstruction(frame_mlb, "Cut length", CStr(oWindow.Width))
                                    VinylPopulateGeoBomInstructionValues_Teutonic(oWindow, frame_mlb, BOM, comp, "N/A")
                                Else

                                    ' For the vinyl members the description joins the BOM name,
                                    ' the orientation text, the model and the combined color. The
                                    ' "Sill" test below depends on that orientation text.
                                    frame_mlb.Description = BOM.Name & " " & GetPartOrientationDesc(oWindow, comp.Orientation.ToString(), BOM.Name) & " " & prodModelName & " " & ColorExt

                                    AddNewPartInstruction(frame_mlb, "Part Type", "Head/Side Jamb")
                                    AddNewPartInstruction(frame_mlb, "Part Class", "Vinyl Extrusion")
                                    AddNewPartInstruction(frame_mlb, "Profile Weight", PartWeight)
                                    ' Only sill members list the bottom-row windows they sit
                                    ' under.
                                    If frame_mlb.Description.Contains("Sill") Then
                                        AddNewPartInstruction(frame_mlb, "Part for Units", intergalMullSashBarSpacer)
                                    End If

                                    VinylPopulateGeoBomInstructionValues_Teutonic(oWindow, frame_mlb, BOM, comp, "Interior/Exterior")

                                    ' With an ADA sill on a door, the side jambs are cut to the
                                    ' rough opening height less 0.875 (0.5 plus 0.375). A rough
                                    ' height of 82 gives 81.125. This instruction is added after
                                    ' the geometry values are populated.
                                    If (comp.Orientation = Orientation.LeftSide Or comp.Orientation = Orientation.RightSide) And doorSill = "ADA-compliant w/ Thermal Break" And (CC_ProdName = "Swinging Door" Or CC_ProdName = "Entrance Door") Then
                                        AddNewPartInstruction(frame_mlb, "Cut length", CStr((rohei - 0.5) - 0.375))
                                    End If
                                End If

                                BOM.Parts.Add(frame_mlb)

                                Dim CC_Part_Type_Assembly As String = GetInstructionValues(frame_mlb.Instructions.Item("Part Type"))

                                '"start and end Line Segments"
                                If isRadiusHead = True Or isGeometric = True Then
                                    AddNewPartInstruction(frame_mlb, "Line Segment Name", comp.Orientation.ToString())
                                End If

                            Next

                            ' The same outline is recomputed with shim settings, but only the sill
                            ' segment can yield a part, and only under the door or tilt-slide
                            ' condition below.
                            comSeg = CalcCompLengths(CompSegs, VinylGetCompSettings_Frame_Teutonic(oWindow, BOM.Name, "Slopped Glazing Shim"))

                            cc_addtional_Startboundry_Compseg = RotateCompSegments(comSeg)

                            For Each comp As CompSegment In cc_addtional_Startboundry_Compseg
                                ' The grouping in parentheses matters. A sill shim is made for
                                ' swinging or entrance doors whose sill answer is "Frame all 4
                                ' Sides", and for every Tilt-Slide Door whatever its sill answer.
                                If comp.Orientation = Orientation.Sill And (((CC_ProdName = "Swinging Door" Or CC_ProdName = "Entrance Door") And doorSill = "Frame all 4 Sides") Or CC_ProdName = "Tilt-Slide Door") Then
                                    Dim CC_Part_Color_Info As String = ""
                                    PartProfile = GetPartProfileInfo_Teutonic(oWindow, comp.Orientation.ToString() & " Slopped Glazing Shim", "Profile")
                                    PartWeight = GetPartProfileInfo_Teutonic(oWindow, comp.Orientation.ToString() & " Slopped Glazing Shim", "Weight")
                                    ' Only sill segments pass the test above, so the fixed "Sill
                                    ' Slopped Glazing Shim" key is the same key the profile and
                                    ' weight lookups build.
                                    CC_Part_Color_Info = GetPartProfileInfo_Teutonic(oWindow, "Sill Slopped Glazing Shim", "Color Information")
                                    frame_mlb = New MultilevelBomPart(PartProfile, 1)

                                    frame_mlb.Description = "Slopped Glazing Shim"
                                    AddNewPartInstruction(frame_mlb, "Part Type", "Slopped Glazing Shim")
                                    AddNewPartInstruction(frame_mlb, "Part Class", "Vinyl Extrusion")
                                    AddNewPartInstruction(frame_mlb, "Color Information", CC_Part_Color_Info)

                                    AddNewPartInstruction(frame_mlb, "Profile Weight", PartWeight)
                                    AddNewPartInstruction(frame_mlb, "Part Number", PartProfile)
                                    ' The shim is cut to the window width less 3.543, so a 36 wide
                                    ' unit gives 32.457.
                                    AddNewPartInstruction(frame_mlb, "Cut Length", CStr(oWindow.Width - 3.543))

                                    VinylPopulateGeoBomInstructionValues_Teutonic(oWindow, frame_mlb, BOM, comp, "N/A")
                                    BOM.Parts.Add(frame_mlb)
                                End If
                            Next

                            ' Glass-only units skip frame reinforcement and integral mull
                            ' allocation.
                            If CC_UnitType <> "Glass Only" Then

                                comSeg = CalcCompLengths(CompSegs, VinylGetCompSettings_Frame_Teutonic(oWindow, BOM.Name, "Frame Reinforcement"))

                                cc_addtional_Startboundry_Compseg = RotateCompSegments(comSeg)

                                For Each comp As CompSegment In cc_addtional_Startboundry_Compseg
                                    'no reinforcement under an aluminum door sill
                                    If Not (comp.Orientation = Orientation.Sill And doorSill = "Thermally Broken Aluminum Sill" And (CC_ProdName = "Swinging Door" Or CC_ProdName = "Entrance Door")) Then

                                        ' Each remaining side gets one reinforcement length from
                                        ' the single "Frame Reinforcement" profile. The
                                        ' aluminum-sill door sill is excluded because that side is
                                        ' not vinyl.
                                        PartProfile = GetPartProfileInfo_Teutonic(oWindow, "Frame Reinforcement", "Profile")
                                        PartWeight = GetPartProfileInfo_Teutonic(oWindow, "Frame Reinforcement", "Weight")
                                        frame_mlb = New MultilevelBomPart(PartProfile, 1)

                                        frame_mlb.Description = "Frame Reinforcement" & " " & GetPartOrientationDesc(oWindow, comp.Orientation.ToString(), BOM.Name)
                                        AddNewPartInstruction(frame_mlb, "Profile Weight", PartWeight)
                                        AddNewPartInstruction(frame_mlb, "Part Class", "Rebar")
                                        AddNewPartInstruction(frame_mlb, "Part Type", "Frame Rebar")
                                        ' Reinforcement is populated against and stored in the
                                        ' rebar holder, not in the Frame BOM parts. That keeps it
                                        ' out of the frame cut-part sweep further down.
                                        VinylPopulateGeoBomInstructionValues_Teutonic(oWindow, frame_mlb, aRebar_Mlb, comp, "None")
                                        aRebar_Mlb.Parts.Add(frame_mlb)

                                        Dim CC_Part_Type_Reinforcement As String = GetInstructionValues(frame_mlb.Instructions.Item("Part Type"))

                                        '"start and end Line Segments"
                                        If isRadiusHead = True Or isGeometric = True Then
                                            AddNewPartInstruction(frame_mlb, "Line Segment Name", comp.Orientation.ToString())
                                        End If
                                    End If
                                Next

                                'For tilt-slide adds an integral mull to the frame between the glass panels
                                If CC_ProdName = "Tilt-Slide Door" Then
                                    ' One integral mull goes between each pair of glass panes, so
                                    ' 2 panes give 1 mull and 4 panes give 3. The nested blocks
                                    ' stop at three mulls, so 5 or more panes still give 3.
                                    glassCount = oWindow.glass.Count - 1
                                    If glassCount > 0 Then
                                        mull_Integeral = New Mull
                                        ' The answer backend name carries the mull width.
                                        ' Commercial Performance units use the wider value. The
                                        ' same Answer and MullOption objects are shared by every
                                        ' mull created here.
                                        ans = New Answer
                                        ans.BackendName = "3 3/8"" (86mm)"
                                        If CC_PerformanceType = "Commercial Performance" Then
                                            ans.BackendName = "4 5/8"" (118mm)"
                                        End If
                                        Dim MullOpt As New MullOption
                                        MullOpt.BackendName = "Integral Mull"
                                        mull_Integeral.SelectedMullOption = MullOpt

                                        mull_Integeral.CurrentAnswer = ans
                                        ' Each mull runs the full window height with zero width,
                                        ' so it acts as a vertical divider inside the frame.
                                        mull_Integeral.Height = oWindow.Height
                                        mull_Integeral.Width = 0

                                        FrameMulls.Add(mull_Integeral)

                                        If glassCount >= 2 Then
                                            mull_Integeral_2 = New Mull
                                            mull_Integeral_2.CurrentAnswer = ans
                                            mull_Integeral_2.Height = oWindow.Height
                                            mull_Integeral_2.Width = 0
                                            mull_Integeral_2.SelectedMullOption = MullOpt

                                            FrameMulls.Add(mull_Integeral_2)

                                            If glassCount >= 3 Then

                                                mull_Integeral_3 = New Mull
                                                mull_Integeral_3.CurrentAnswer = ans
                                                mull_Integeral_3.Height = oWindow.Height
                                                mull_Integeral_3.Width = 0
                                                mull_Integeral_3.SelectedMullOption = MullOpt

                                                FrameMulls.Add(mull_Integeral_3)

                                            End If
                                        End If

                                    End If

                                End If
                                ' Runs when the frame group already had mulls or tilt-slide mulls
                                ' were just added. The frame list is passed so that parts can be
                                ' allocated across the windows sharing the frame.
                                If FrameMulls.Count > 0 Then
                                    VinylAllocateIntegralMullFrameParts_Teutonic2(oWindow, BOM, FrameMulls, winComplist)
                                End If

                            End If
                        End If

                        Screen = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")
                        ' This glazing bead assembly is created for every Frame BOM. It is
                        ' attached only if the direct-set branch below gives it parts.
                        Related_item = New MultilevelBom("Glazing Bead", 1)
                        ' A screen channel is built only when the Screen answer is "Screen" and
                        ' the product name does not contain "Door".
                        If Screen = "Screen" And CustomString("ReturnWindowProductName", Nothing, oWindow).Contains("Door") = False Then

                            Dim winlist2 As WindowList = New WindowList(configWindows)
                            ' Screen segments come from this window alone through configWindows,
                            ' unlike the frame members, which use the shared frame outline.
                            Dim screenCompSegs() As CompSegment = GetConfigurationsCompSegs(winlist2)
                            comSeg = CalcCompLengths(screenCompSegs, VinylGetCompSettings_Frame_Teutonic(oWindow, BOM.Name, "Frame Screen Channel"))

                            cc_addtional_Startboundry_Compseg = RotateCompSegments(comSeg)

                            For Each comp As CompSegment In cc_addtional_Startboundry_Compseg
                                ' Head and sill use the horizontal channel profile. Both sides use
                                ' the vertical profile.
                                If comp.Orientation = Orientation.Head Or comp.Orientation = Orientation.Sill Then
                                    PartProfile = GetPartProfileInfo_Teutonic(oWindow, "Horizontal Screen Channel", "Profile")
                                    PartWeight = GetPartProfileInfo_Teutonic(oWindow, "Horizontal Screen Channel", "Weight")
                                Else
                                    PartProfile = GetPartProfileInfo_Teutonic(oWindow, "Vertical Screen Channel", "Profile")
                                    PartWeight = GetPartProfileInfo_Teutonic(oWindow, "Vertical Screen Channel", "Weight")
                                End If
                                frame_mlb = New MultilevelBomPart(PartProfile, 1)

                                frame_mlb.Description = "Screen Channel" & " " & GetPartOrientationDesc(oWindow, comp.Orientation.ToString(), BOM.Name)

                                AddNewPartInstruction(frame_mlb, "Profile Weight", PartWeight)
                                AddNewPartInstruction(frame_mlb, "Part Class", "Rebar")
                                AddNewPartInstruction(frame_mlb, "Part Type", "Screen Channel")
                                AddNewPartInstruction(frame_mlb, "Unit Location ID", oWindow.VisualIndicator)
                                ' Here the part goes into the screen holder before its geometry is
                                ' populated, with an "Exterior" point of view. That holder is
                                ' attached to the BOM at the end of the iteration.
                                aFrame_mlb.Parts.Add(frame_mlb)

                                VinylPopulateGeoBomInstructionValues_Teutonic(oWindow, frame_mlb, aFrame_mlb, comp, "Exterior")

                                '"start and end Line Segments"
                                If isRadiusHead = True Or isGeometric = True Then
                                    AddNewPartInstruction(frame_mlb, "Line Segment Name", comp.Orientation.ToString())
                                End If

                            Next

                            ' A single fastener line with a fixed quantity of 14 is added per
                            ' screen assembly, whatever the channel lengths.
                            frame_mlb = New MultilevelBomPart("935180", 1)
                            frame_mlb.Description = "Pan Head Fastener For Screen Channel"
                            AddNewPartInstruction(frame_mlb, "Part Type", "Fastener")
                            AddNewPartInstruction(frame_mlb, "Quantity", CStr(14))
                            AddNewPartInstruction(frame_mlb, "Unit Location ID", oWindow.VisualIndicator)
                            aFrame_mlb.Parts.Add(frame_mlb)

                        End If

                        ' Direct-set units glaze into the frame, so the Frame BOM also gets
                        ' glazing bead and spline for each glass subunit that
                        ' IsCorrectGlassforSash assigns to this BOM.
                        If CC_IsVinylDirectSet(oWindow) Then
                            Dim CC_GlazingBeadAttached As Boolean = False
                            For Each CC_SubUnit_Glass As AWindow In oWindow.SubUnits.GetByType(SubUnitTypes.Glass)
                                If IsCorrectGlassforSash(oWindow, BOM.Name, CC_SubUnit_Glass.SubUnitName) = True Then

                                    Dim winList_Glass() As AWindow = {CC_SubUnit_Glass}

                                    ' Bead and spline lengths follow the first glass entry of the
                                    ' subunit, together with its window type and facing.
                                    Dim glassConfig_Comseg() As CompSegment = GetCompSegments(CC_SubUnit_Glass.glass(0).GlassSegments, CC_SubUnit_Glass.WindowType, CC_SubUnit_Glass.Facing)
                                    comSeg = CalcCompLengths(glassConfig_Comseg, VinylGetCompSettings_Glass_Teutonic(CC_SubUnit_Glass, BOM.Name, "Glazing Bead"))
                                    Dim glazingConfig As CompSegment() = RotateCompSegments(comSeg)

                                    'Glazing bead faces the exterior on blast units and below integral mulls over exterior doors
                                    Dim pointOfView As String = "Interior"
                                    ' Blast performance puts the bead on the exterior. Otherwise
                                    ' the bead is exterior only when an integral mull below this
                                    ' window has an exterior door beneath it, and interior in
                                    ' every other case.
                                    If GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "").Contains("Blast") Then
                                        pointOfView = "Exterior"
                                    Else
                                        For Each bottomMull As Mull In oWindow.BottomMulls
                                            If Not bottomMull.SelectedMullOption Is Nothing Then
                                                Select Case bottomMull.SelectedMullOption.BackendName
                                                    Case "Integral Mull"
                                                        For Each bottomWindow As AWindow In bottomMull.BottomWindows
                                                            If CC_IsExteriorDoor(bottomWindow) Then
                                                                pointOfView = "Exterior"
                                                            End If
                                                        Next
                                                End Select
                                            End If
                                        Next
                                    End If

                                    For Each comp As CompSegment In glazingConfig

                                        PartProfile = GetPartProfileInfo_Teutonic(oWindow, "Glazing Bead", "Profile")
                                        PartWeight = GetPartProfileInfo_Teutonic(oWindow, "Glazing Bead", "Weight")
                                        If isRadiusHead And comp.Orientation.ToString() = "Head" Then
                                            frame_mlb = New MultilevelBomPart(PartProfile, 1)
                                        Else
                                            frame_mlb = New MultilevelBomPart(GetPartProfileInfo_Teutonic(oWindow, "Glazing Bead", "Profile"), 1)
                                        End If

                                        ' Glass-only orders with glazing included get a loose
                                        ' bead. Its ID is the bead profile followed by the color
                                        ' suffix, so "Silver | Cloud" appends "3S0". This replaces
                                        ' the part built just above.
                                        If CC_Glazing = "Included" And CC_UnitType = "Glass Only" Then
                                            frame_mlb = New MultilevelBomPart(GetPartProfileInfo_Teutonic(oWindow, "Glazing Bead", "Profile"), 1)
                                            frame_mlb.ID = frame_mlb.ID & part_number
                                            AddNewPartInstruction(frame_mlb, "Color", ColorExtDisp)
                                            AddNewPartInstruction(frame_mlb, "Loose Glazing Bead", "Yes")
                                        End If

                                        frame_mlb.Description = "Glazing Bead " & GetPartOrientationDesc(oWindow, comp.Orientation.ToString(), "Glazing Bead") & " " & ColorExtDisp

                                        AddNewPartInstruction(frame_mlb, "Color", ColorExtDisp)
                                        AddNewPartInstruction(frame_mlb, "Profile Weight", PartWeight)
                                        AddNewPartInstruction(frame_mlb, "Part Class", "Vinyl Extrusion")
                                        AddNewPartInstruction(frame_mlb, "Part Type", "Glazing Bead")
                                        AddNewPartInstruction(frame_mlb, "Point Of View", pointOfView)
                                        AddNewPartInstruction(frame_mlb, "Exterior Color", ColorExt)
                                        AddNewPartInstruction(frame_mlb, "Unit Location ID", oWindow.VisualIndicator)

                                        ' Head and sill beads are marked "H" and both sides "V".
                                        ' The enum names are compared as text.
                                        Select Case comp.Orientation.ToString()
                                            Case "Head", "Sill"
                                                AddNewPartInstruction(frame_mlb, "Part Orientation Abbreviation", "H")
                                            Case "LeftSide", "RightSide"
                                                AddNewPartInstruction(frame_mlb, "Part Orientation Abbreviation", "V")
                                        End Select

                                        ' Beads collect in the shared glazing bead assembly and
                                        ' not in the Frame BOM parts, so the frame cut-part sweep
                                        ' below never copies them.
                                        Related_item.Parts.Add(frame_mlb)
                                        AddComponentPartsInstructions_GlazingBead(frame_mlb, Related_item)

                                        VinylPopulateGeoBomInstructionValues_Teutonic(oWindow, frame_mlb, Related_item, comp, pointOfView)
                                        Dim CC_GlazingBead_CompootString As String = GetInstructionValues(frame_mlb.Instructions.Item("Part Type"))

                                    Next

                                    ' This block must run before the flag is set below. Both
                                    ' blocks test the same flag, so the special-order item and the
                                    ' assembly attachment happen together on the first subunit
                                    ' that yields beads, and neither happens again.
                                    If Related_item.Parts.Count > 0 AndAlso Not CC_GlazingBeadAttached Then

                                        ' This special-order item is added to the unit BOM, not to
                                        ' the frame BOM, once when the bead assembly has parts.
                                        Dim cc_radius_glazingbead_spacer As New MultilevelBomPart("WindowComponent-Fentech", 1)
                                        cc_radius_glazingbead_spacer.Description = "Radius Bead purchased from Fentech"

                                        ' The special-order item goes into the unit-level BOM so
                                        ' that it appears once per unit and not once per frame
                                        ' part.
                                        unitBOM.Parts.Add(cc_radius_glazingbead_spacer)

                                        cc_radius_glazingbead_spacer.SpecialOrder = True
                                    End If

                                    If Related_item.Parts.Count > 0 AndAlso Not CC_GlazingBeadAttached Then
                                        ' The assembly is attached once. Later matching glass
                                        ' subunits still add their beads to the same Related_item,
                                        ' which is already attached.
                                        BOM.Add(Related_item)
                                        CC_GlazingBeadAttached = True
                                        AddNewAssembyInstruction(Related_item, "Unit Location ID", oWindow.VisualIndicator)

                                        ' The subunit-inclusion flag is copied from the parent BOM
                                        ' so that the bead assembly is included or excluded
                                        ' together with it.
                                        If Not BOM.Instructions("Is Subunit Included") Is Nothing Then
                                            AddNewAssembyInstruction(Related_item, "Is Subunit Included", BOM.Instructions("Is Subunit Included").Value)
                                        End If

                                    End If

                                    ' Splines reuse the bead segments but go straight into the
                                    ' Frame BOM. That makes them candidates for the Frame Cut
                                    ' Parts sweep, since their descriptions lack "Frame".
                                    For Each comp As CompSegment In glazingConfig

                                        PartProfile = GetPartProfileInfo_Teutonic(oWindow, "Glazing Spline", "Profile")
                                        PartWeight = GetPartProfileInfo_Teutonic(oWindow, "Glazing Spline", "Weight")
                                        frame_mlb = New MultilevelBomPart(GetPartProfileInfo_Teutonic(oWindow, "Glazing Spline", "Profile"), 1)

                                        frame_mlb.Description = "Glazing Spline " & GetPartOrientationDesc(oWindow, comp.Orientation.ToString(), "Glazing Spline")

                                        AddNewPartInstruction(frame_mlb, "Profile Weight", PartWeight)
                                        AddNewPartInstruction(frame_mlb, "Part Class", "Vinyl Extrusion")
                                        AddNewPartInstruction(frame_mlb, "Part Type", "Glazing Spline")
                                        AddComponentPartsInstructions_GlazingBead(frame_mlb, BOM)
                                        AddNewPartInstruction(frame_mlb, "Unit Location ID", oWindow.VisualIndicator)

                                        VinylPopulateGeoBomInstructionValues_Teutonic(oWindow, frame_mlb, BOM, comp, "None")
                                        BOM.Parts.Add(frame_mlb)
                                        ' The length is read after population, so it reflects the
                                        ' populated "Cut Length". Value becomes that length
                                        ' divided by 12, so 48 gives 4.
                                        Dim CC_Lengthy As String = CStr(GetInstructionValues_Numeric(frame_mlb.Instructions("Cut Length")))
                                        frame_mlb.Value = CDbl(CC_Lengthy) / 12

                                    Next
                                End If
                            Next
                        End If

                        ' Frame Cut Parts
                        CC_RemoveAssemblyInstr = New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
                        ' For Complete Unit and Frame Only orders, every BOM part whose
                        ' description lacks "Frame" is copied into "Frame Cut Parts" and the
                        ' original is tagged with the RemoveAssembly instruction. Jambs described
                        ' as "Frame ..." stay, while aluminum or ADA sills, shims and splines are
                        ' copied.
                        If CC_UnitType = "Complete Unit" Or CC_UnitType = "Frame Only" Then
                            CC_FrameCutPartsMLB = New MultilevelBom("Frame Cut Parts", 1)
                            For Each frame_mlb In BOM.Parts
                                If Not frame_mlb.Description.Contains("Frame") Then
                                    CC_FrameSubPart = New MultilevelBomPart
                                    ' CopyBOMParts fills the new part from frame_mlb, and its
                                    ' return value is what gets added to the cut-parts list.
                                    CC_FrameSubPart = CopyBOMParts(CC_FrameSubPart, frame_mlb)
                                    CC_FrameCutPartsMLB.Parts.Add(CC_FrameSubPart)
                                    ' The single instruction instance built above is added to
                                    ' every tagged part.
                                    frame_mlb.Instructions.Add(CC_RemoveAssemblyInstr)
                                End If
                            Next
                            ' The cut-parts assembly is attached only when at least one part was
                            ' copied.
                            If CC_FrameCutPartsMLB.Parts.Count > 0 Then
                                BOM.Add(CC_FrameCutPartsMLB)
                            End If
                        End If

                    Case "Sash", "Sash - Left", "Sash - Right", "Sash - Center", "Sash - Center/Left", "Sash - Center/Right", "Panel 1", "Panel 2", "Panel 3", "Panel 4"

                        ' Each sash or panel BOM gets its own glazing bead assembly, separate from
                        ' the frame one.
                        Related_item = New MultilevelBom("Glazing Bead", 1)
                        For Each CC_SubUnit_Sash As AWindow In oWindow.SubUnits.GetByType(SubUnitTypes.Glass)
                            ' Hinging and lock-stile instructions are added to the BOM once for
                            ' each glass subunit that matches it.
                            If IsCorrectGlassforSash(oWindow, BOM.Name, CC_SubUnit_Sash.SubUnitName) = True Then

                                AddSashHingingInstruction_Teutonic(oWindow, BOM)
                                AddLockStileLocationTeutonic(oWindow, BOM)

                                Dim winList_Glass() As AWindow = {CC_SubUnit_Sash}

                                ' Sash members are sized from the glass outline with "Sash Part"
                                ' settings, not from the frame outline.
                                Dim glassConfig_Comseg() As CompSegment = GetCompSegments(CC_SubUnit_Sash.glass(0).GlassSegments, CC_SubUnit_Sash.WindowType, CC_SubUnit_Sash.Facing)
                                comSeg = CalcCompLengths(glassConfig_Comseg, VinylGetCompSettings_Glass_Teutonic(CC_SubUnit_Sash, BOM.Name, "Sash Part"))

                                Dim sashConfig As CompSegment() = RotateCompSegments(comSeg)

                                For Each comp As CompSegment In sashConfig

                                    PartProfile = GetPartProfileInfo_Teutonic(oWindow, "Sash", "Profile")
                                    PartWeight = GetPartProfileInfo_Teutonic(oWindow, "Sash", "Weight")
                                    frame_mlb = New MultilevelBomPart(PartProfile, 1)

                                    Sash_part_Name = ""
                                    ' Names containing "Panel" are checked first, so "Panel 2"
                                    ' gives "Panel". Names such as "Sash - Left" give "Sash".
                                    If BOM.Name.Contains("Panel") = True Then
                                        Sash_part_Name = "Panel"
                                    ElseIf BOM.Name.Contains("Sash") = True Then
                                        Sash_part_Name = "Sash"
                                    End If
                                    frame_mlb.Description = Sash_part_Name & " " & GetPartOrientationDesc(oWindow, comp.Orientation.ToString(), BOM.Name) & " " & modelName & " " & ColorExt

                                    AddNewPartInstruction(frame_mlb, "Part Class", "Vinyl Extrusion")
                                    AddNewPartInstruction(frame_mlb, "Part Type", "Stile/Rail")
                                    AddNewPartInstruction(frame_mlb, "Profile Weight", PartWeight)

                                    temp1 = 0

                                    ' Swinging door stiles get a height-based cut length of height
                                    ' less 4.72123 plus 0.25. A height of 80 gives 75.52877.
                                    If CC_ProdName = "Swinging Door" Then
                                        If (comp.Orientation = Orientation.LeftSide Or comp.Orientation = Orientation.RightSide) Then

                                            temp1 = (oWindow.Height - 4.72123) + 0.25
                                            AddNewPartInstruction(frame_mlb, "Cut Length", CStr(temp1))

                                        End If
                                    End If
                                    VinylPopulateGeoBomInstructionValues_Teutonic(oWindow, frame_mlb, BOM, comp, "Interior/Exterior")

                                    ' The number of weep slots in the bottom rail follows its
                                    ' populated cut length. Up to 34 gives two, up to 55 gives
                                    ' three, and anything longer gives four. A length of 40 sets
                                    ' weeps 1 to 3 to "Yes" and weep 4 to "No".
                                    If frame_mlb.Description.Contains("Rail Bottom") Then
                                        'weep slots by cut length of the bottom rail
                                        temp1 = GetInstructionValues_Numeric(frame_mlb.Instructions("Cut Length"))
                                        Select Case temp1
                                            Case Is <= 34
                                                AddNewPartInstruction(frame_mlb, "Weep # 1", "Yes")
                                                AddNewPartInstruction(frame_mlb, "Weep # 2", "Yes")
                                                AddNewPartInstruction(frame_mlb, "Weep # 3", "No")
                                                AddNewPartInstruction(frame_mlb, "Weep # 4", "No")
                                            Case Is <= 55
                                                AddNewPartInstruction(frame_mlb, "Weep # 1", "Yes")
                                                AddNewPartInstruction(frame_mlb, "Weep # 2", "Yes")
                                                AddNewPartInstruction(frame_mlb, "Weep # 3", "Yes")
                                                AddNewPartInstruction(frame_mlb, "Weep # 4", "No")
                                            Case Else
                                                AddNewPartInstruction(frame_mlb, "Weep # 1", "Yes")
                                                AddNewPartInstruction(frame_mlb, "Weep # 2", "Yes")
                                                AddNewPartInstruction(frame_mlb, "Weep # 3", "Yes")
                                                AddNewPartInstruction(frame_mlb, "Weep # 4", "Yes")
                                        End Select
                                    End If
                                    BOM.Parts.Add(frame_mlb)
                                Next

                                ' Reinforcement uses the same glass outline with "Sash
                                ' Reinforcement" settings.
                                comSeg = CalcCompLengths(glassConfig_Comseg, VinylGetCompSettings_Glass_Teutonic(CC_SubUnit_Sash, BOM.Name, "Sash Reinforcement"))

                                sashConfig = RotateCompSegments(comSeg)

                                For Each comp As CompSegment In sashConfig

                                    PartProfile = GetPartProfileInfo_Teutonic(oWindow, "Sash Reinforcement", "Profile")
                                    PartWeight = GetPartProfileInfo_Teutonic(oWindow, "Sash Reinforcement", "Weight")
                                    frame_mlb = New MultilevelBomPart(PartProfile, 1)

                                    Sash_part_Name = ""
                                    If BOM.Name.Contains("Panel") = True Then
                                        Sash_part_Name = "Panel"
                                    ElseIf BOM.Name.Contains("Sash") = True Then
                                        Sash_part_Name = "Sash"
                                    End If

                                    frame_mlb.Description = Sash_part_Name & " " & "Reinforcement" & " " & GetPartOrientationDesc(oWindow, comp.Orientation.ToString(), BOM.Name)

                                    ' On doors the reinforcement ID gets a hand suffix. On a
                                    ' single panel hinged "L" the right stile gets "R", and on one
                                    ' hinged "R" the left stile gets "L". On a two-wide door Panel
                                    ' 1's right stile gets "R" and Panel 2's left stile gets "L".
                                    ' Every other segment keeps the plain profile ID.
                                    If CC_ProdName = "Swinging Door" Or CC_ProdName = "Entrance Door" Then
                                        hingeVal = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
                                        'the reinforcement ID gets an L or an R for the hinge-side stile
                                        If Number_Of_Panels_Wide = 1 And hingeVal = "L" And comp.Orientation = Orientation.RightSide Then
                                            frame_mlb.ID = frame_mlb.ID & "R"
                                        ElseIf Number_Of_Panels_Wide = 1 And hingeVal = "R" And comp.Orientation = Orientation.LeftSide Then
                                            frame_mlb.ID = frame_mlb.ID & "L"
                                        ElseIf Number_Of_Panels_Wide = 2 And BOM.Name = "Panel 1" And comp.Orientation = Orientation.RightSide Then
                                            frame_mlb.ID = frame_mlb.ID & "R"
                                        ElseIf Number_Of_Panels_Wide = 2 And BOM.Name = "Panel 2" And comp.Orientation = Orientation.LeftSide Then
                                            frame_mlb.ID = frame_mlb.ID & "L"
                                        End If
                                    End If

                                    AddNewPartInstruction(frame_mlb, "Profile Weight", PartWeight)
                                    AddNewPartInstruction(frame_mlb, "Part Class", "Rebar")
                                    AddNewPartInstruction(frame_mlb, "Part Type", Sash_part_Name & " Rebar")

                                    ' Tilt-slide rails are cut to width divided by the panel count
                                    ' less a per-count constant, and stiles to height less
                                    ' 11.34375. At width 120 and three panels the rails are 40
                                    ' less 10.04344, or 29.95656. A panel count other than 2, 3 or
                                    ' 4 leaves the rails at 0.
                                    If CC_ProdName = "Tilt-Slide Door" Then

                                        Dim iPanelSashAreaW As Single = 0
                                        If comp.Orientation = Orientation.Head Or comp.Orientation = Orientation.Sill Then
                                            If Number_Of_Panels_Wide = 2 Then
                                                iPanelSashAreaW = ((oWindow.Width / 2) - 10.36912)
                                            End If
                                            If Number_Of_Panels_Wide = 3 Then
                                                iPanelSashAreaW = ((oWindow.Width / 3) - 10.04344)
                                            ElseIf Number_Of_Panels_Wide = 4 Then
                                                iPanelSashAreaW = ((oWindow.Width / 4) - 9.87353)
                                            End If
                                        Else
                                            iPanelSashAreaW = oWindow.Height - 11.34375
                                        End If

                                        AddNewPartInstruction(frame_mlb, "Cut Length", CStr(iPanelSashAreaW))
                                    End If
                                    ' On swinging doors a single panel's rails are width less
                                    ' 7.12512, so 36 gives 28.87488, and a double door's rails are
                                    ' half the width less 6.12513. Stiles are height less 5.75123
                                    ' with either metal sill, otherwise height less 7.12512.
                                    If CC_ProdName = "Swinging Door" Then
                                        Dim iPanelSashAreaH As Single = 0
                                        If comp.Orientation = Orientation.Head Or comp.Orientation = Orientation.Sill Then
                                            If Number_Of_Panels_Wide = 1 Then
                                                iPanelSashAreaH = (oWindow.Width - 7.12512)
                                            ElseIf Number_Of_Panels_Wide = 2 Then
                                                iPanelSashAreaH = ((oWindow.Width / 2) - 6.12513)
                                            End If
                                        Else
                                            If doorSill = "ADA-compliant w/ Thermal Break" Or doorSill = "Thermally Broken Aluminum Sill" Then
                                                iPanelSashAreaH = oWindow.Height - 5.75123
                                            Else
                                                iPanelSashAreaH = oWindow.Height - 7.12512
                                            End If

                                        End If
                                        AddNewPartInstruction(frame_mlb, "Cut Length", CStr(iPanelSashAreaH))

                                    End If
                                    ' Sash reinforcement, like frame reinforcement, is populated
                                    ' against and stored in the rebar holder.
                                    VinylPopulateGeoBomInstructionValues_Teutonic(oWindow, frame_mlb, aRebar_Mlb, comp, "None")

                                    aRebar_Mlb.Parts.Add(frame_mlb)

                                Next
                                ' Bead lengths come from the glass outline with "Glazing Bead"
                                ' settings.
                                comSeg = CalcCompLengths(glassConfig_Comseg, VinylGetCompSettings_Glass_Teutonic(CC_SubUnit_Sash, BOM.Name, "Glazing Bead"))

                                Dim glazingConfig As CompSegment() = RotateCompSegments(comSeg)

                                For Each comp As CompSegment In glazingConfig

                                    PartProfile = GetPartProfileInfo_Teutonic(oWindow, "Glazing Bead", "Profile")
                                    PartWeight = GetPartProfileInfo_Teutonic(oWindow, "Glazing Bead", "Weight")
                                    frame_mlb = New MultilevelBomPart(GetPartProfileInfo_Teutonic(oWindow, "Glazing Bead", "Profile"), 1)

                                    frame_mlb.Description = "Glazing Bead" & " " & GetPartOrientationDesc(oWindow, comp.Orientation.ToString(), "Glazing Bead") & " " & ColorExt

                                    AddNewPartInstruction(frame_mlb, "Profile Weight", PartWeight)
                                    AddNewPartInstruction(frame_mlb, "Part Class", "Vinyl Extrusion")
                                    AddNewPartInstruction(frame_mlb, "Part Type", "Glazing Bead")
                                    AddNewPartInstruction(frame_mlb, "Exterior Color", ColorExt)

                                    AddComponentPartsInstructions_GlazingBead(frame_mlb, BOM)

                                    ' Sash beads face the exterior only on Blast-performance
                                    ' Tilt-Turn units. The integral mull check done in the Frame
                                    ' case does not apply here.
                                    Dim CC_PointOfView As String = "Interior"
                                    If CC_ProdName = "Tilt-Turn" Then
                                        If GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "").Contains("Blast") Then
                                            CC_PointOfView = "Exterior"
                                        End If
                                    End If
                                    AddNewPartInstruction(frame_mlb, "Point Of View", CC_PointOfView)

                                    Select Case comp.Orientation.ToString()
                                        Case "Head", "Sill"
                                            AddNewPartInstruction(frame_mlb, "Part Orientation Abbreviation", "H")
                                        Case "LeftSide", "RightSide"
                                            AddNewPartInstruction(frame_mlb, "Part Orientation Abbreviation", "V")
                                    End Select

                                    Related_item.Parts.Add(frame_mlb)
                                    AddComponentPartsInstructions_GlazingBead(frame_mlb, Related_item)
                                    VinylPopulateGeoBomInstructionValues_Teutonic(oWindow, frame_mlb, Related_item, comp, CC_PointOfView)

                                Next

                                ' The bead assembly is attached when it holds parts, and it
                                ' inherits the parent BOM's subunit-inclusion flag.
                                If Related_item.Parts.Count > 0 Then
                                    BOM.Add(Related_item)

                                    If Not BOM.Instructions("Is Subunit Included") Is Nothing Then
                                        AddNewAssembyInstruction(Related_item, "Is Subunit Included", BOM.Instructions("Is Subunit Included").Value)
                                    End If

                                End If

                                ' Splines go straight into the sash BOM, where the "Glazing" sweep
                                ' below copies them into the cut-parts assembly. Their Value is
                                ' the cut length divided by 12.
                                For Each comp As CompSegment In glazingConfig

                                    PartProfile = GetPartProfileInfo_Teutonic(oWindow, "Glazing Spline", "Profile")
                                    PartWeight = GetPartProfileInfo_Teutonic(oWindow, "Glazing Spline", "Weight")
                                    frame_mlb = New MultilevelBomPart(GetPartProfileInfo_Teutonic(oWindow, "Glazing Spline", "Profile"), 1)

                                    frame_mlb.Description = "Glazing Spline" & " " & GetPartOrientationDesc(oWindow, comp.Orientation.ToString(), "Glazing Spline")

                                    AddNewPartInstruction(frame_mlb, "Profile Weight", PartWeight)
                                    AddNewPartInstruction(frame_mlb, "Part Class", "Vinyl Extrusion")
                                    AddNewPartInstruction(frame_mlb, "Part Type", "Glazing Spline")
                                    AddComponentPartsInstructions_GlazingBead(frame_mlb, BOM)

                                    VinylPopulateGeoBomInstructionValues_Teutonic(oWindow, frame_mlb, BOM, comp, "None")
                                    BOM.Parts.Add(frame_mlb)
                                    Dim CC_Lengthy As String = CStr(GetInstructionValues_Numeric(frame_mlb.Instructions("Cut Length")))
                                    frame_mlb.Value = CDbl(CC_Lengthy) / 12

                                Next

                                ' On exterior doors an astragal is added to one panel. Hinging
                                ' "AL" puts it on Panel 2's left side, and "AR" puts it on Panel
                                ' 1's right side. Any other hinging adds none.
                                If CC_IsExteriorDoor(oWindow) Then
                                    Dim CC_AstragalBool As Boolean
                                    CC_AstragalBool = False
                                    Dim CC_Hinging As String
                                    CC_Hinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
                                    Dim CC_AstragalHinging_OrientationHand_String As String

                                    CC_AstragalHinging_OrientationHand_String = ""
                                    Select Case CC_Hinging
                                        Case "AL"
                                            If BOM.Name = "Panel 2" Then
                                                CC_AstragalBool = True
                                            End If
                                            CC_AstragalHinging_OrientationHand_String = "LeftSide"
                                        Case "AR"
                                            If BOM.Name = "Panel 1" Then
                                                CC_AstragalBool = True
                                            End If
                                            CC_AstragalHinging_OrientationHand_String = "RightSide"
                                    End Select
                                    If CC_AstragalBool = True Then
                                        comSeg = CalcCompLengths(CompSegs, VinylGetCompSettings_Frame_Teutonic(oWindow, BOM.Name, "Astragal"))
                                        CC_AstrangalCompSeg = RotateCompSegments(comSeg)
                                        For Each comp As CompSegment In CC_AstrangalCompSeg

                                            ' Only the segment on the chosen hand becomes an
                                            ' astragal. Other segments from the astragal settings
                                            ' are ignored.
                                            If comp.Orientation.ToString() = CC_AstragalHinging_OrientationHand_String Then
                                                PartProfile = GetPartProfileInfo_Teutonic(oWindow, "Astragal", "Profile")
                                                PartWeight = GetPartProfileInfo_Teutonic(oWindow, "Astragal", "Weight")
                                                frame_mlb = New MultilevelBomPart(GetPartProfileInfo_Teutonic(oWindow, "Astragal", "Profile"), 1)
                                                frame_mlb.Description = "Astragal " & GetPartOrientationDesc(oWindow, comp.Orientation.ToString(), "Astragal") & ColorExt

                                                AddNewPartInstruction(frame_mlb, "Profile Weight", PartWeight)
                                                AddNewPartInstruction(frame_mlb, "Part Class", "Vinyl Extrusion")
                                                AddNewPartInstruction(frame_mlb, "Part Type", "Astragal")
                                                AddNewPartInstruction(frame_mlb, "Exterior Color", ColorExt)

                                                VinylPopulateGeoBomInstructionValues_Teutonic(oWindow, frame_mlb, Panel2_mlb, comp, "Interior/Exterior")
                                                Panel2_mlb.Parts.Add(frame_mlb)

                                                ' The end cap part number depends on the color. The
                                                ' exact strings "Beige" and "Sand" pick their own
                                                ' numbers, and every other value uses the default.
                                                ' The test is against the combined color string.
                                                CC_AstragalPartNumber = "2543153"
                                                If ColorExt = "Beige" Then
                                                    CC_AstragalPartNumber = "2543155"
                                                End If
                                                If ColorExt = "Sand" Then
                                                    CC_AstragalPartNumber = "2543156"
                                                End If

                                                ' End caps are one line with quantity 2 in the panel
                                                ' BOM itself, while the astragal goes into the
                                                ' "Astragal" holder.
                                                frame_mlb = New MultilevelBomPart(CC_AstragalPartNumber, 2)

                                                frame_mlb.Description = "End Caps Left & Right " & ColorExt
                                                AddNewPartInstruction(frame_mlb, "Part Class", "Vinyl Component")
                                                AddNewPartInstruction(frame_mlb, "Part Type", "End Cap")
                                                AddNewPartInstruction(frame_mlb, "Quantity", CStr(2))
                                                AddNewPartInstruction(frame_mlb, "Exterior Color", ColorExt)
                                                AddNewPartInstruction(frame_mlb, "Component Part Name", "End Cap")

                                                BOM.Parts.Add(frame_mlb)
                                            End If

                                        Next

                                    End If

                                    ' ChrW(34) is a double quote, so the question looked up is 12"
                                    ' Bottom Rail. A "Yes" answer adds the kick panel insert and
                                    ' rebar, and the sweep for ADA doors.
                                    currentAnswer = GetQuestionCurrentBackEndValue(oWindow, "Unit", "12" & ChrW(34) & " Bottom Rail", True, "")
                                    If currentAnswer = "Yes" Then
                                        comSeg = CalcCompLengths(CompSegs, VinylGetCompSettings_Frame_Teutonic(oWindow, BOM.Name, "Kick Panel Insert"))
                                        cc_addtional_Startboundry_Compseg = RotateCompSegments(comSeg)
                                        Dim cc_addtional_startboundry As CompSegment
                                        ' Only the first sill segment is used. Exit For stops
                                        ' after it, so each kick panel part appears once.
                                        For Each cc_addtional_startboundry In cc_addtional_Startboundry_Compseg
                                            If cc_addtional_startboundry.Orientation = Orientation.Sill Then
                                                PartProfile = "541600"
                                                PartWeight = CStr(0.5)
                                                ' Quantity 2 is carried in the constructor, the
                                                ' Value and the Quantity instruction.
                                                frame_mlb = New MultilevelBomPart(PartProfile, 2)
                                                frame_mlb.Value = 2
                                                frame_mlb.Description = "Kick Panel Insert"
                                                AddNewPartInstruction(frame_mlb, "Profile Weight", PartWeight)
                                                AddNewPartInstruction(frame_mlb, "Part Class", "Vinyl Extrusion")
                                                AddNewPartInstruction(frame_mlb, "Part Type", "Kick Panel Insert")
                                                AddNewPartInstruction(frame_mlb, "Quantity", CStr(2))
                                                VinylPopulateGeoBomInstructionValues_Teutonic(oWindow, frame_mlb, Panel3_mlb, cc_addtional_startboundry, "Interior/Exterior")
                                                BOM.Parts.Add(frame_mlb)
                                                Exit For
                                            End If
                                        Next
                                        comSeg = CalcCompLengths(CompSegs, VinylGetCompSettings_Frame_Teutonic(oWindow, BOM.Name, "Kick Panel Rebar"))
                                        cc_addtional_Startboundry_Compseg = RotateCompSegments(comSeg)
                                        Dim cc_addtional_startboundry1 As CompSegment
                                        For Each cc_addtional_startboundry1 In cc_addtional_Startboundry_Compseg
                                            If cc_addtional_startboundry1.Orientation = Orientation.Sill Then
                                                PartProfile = "244536"
                                                PartWeight = CStr(0.5)
                                                frame_mlb = New MultilevelBomPart(PartProfile, 2)
                                                frame_mlb.Description = "Kick Panel Rebar"
                                                AddNewPartInstruction(frame_mlb, "Profile Weight", PartWeight)
                                                AddNewPartInstruction(frame_mlb, "Part Class", "Rebar")
                                                AddNewPartInstruction(frame_mlb, "Part Type", "Sash Rebar")
                                                AddNewPartInstruction(frame_mlb, "Quantity", CStr(2))
                                                ' The kick panel rebar is populated against the
                                                ' rebar holder but added directly to the panel BOM.
                                                VinylPopulateGeoBomInstructionValues_Teutonic(oWindow, frame_mlb, aRebar_Mlb, cc_addtional_startboundry1, "None")
                                                BOM.Parts.Add(frame_mlb)
                                                Exit For
                                            End If
                                        Next

                                        ' The bottom sweep is added only for swinging or entrance
                                        ' doors with the ADA sill, and only on the sill segment.
                                        If doorSill = "ADA-compliant w/ Thermal Break" And (CC_ProdName = "Swinging Door" Or CC_ProdName = "Entrance Door") Then

                                            comSeg = CalcCompLengths(CompSegs, VinylGetCompSettings_Frame_Teutonic(oWindow, BOM.Name, "Bottom Sweep"))
                                            cc_addtional_Startboundry_Compseg = RotateCompSegments(comSeg)
                                            Dim CC_RotBottomSweepCompSeg As CompSegment
                                            For Each CC_RotBottomSweepCompSeg In cc_addtional_Startboundry_Compseg
                                                If CC_RotBottomSweepCompSeg.Orientation = Orientation.Sill Then
                                                    PartProfile = "601245"
                                                    PartWeight = CStr(0.5)
                                                    frame_mlb = New MultilevelBomPart(PartProfile, 1)
                                                    frame_mlb.Description = "Bottom Sweep"
                                                    AddNewPartInstruction(frame_mlb, "Profile Weight", PartWeight)
                                                    AddNewPartInstruction(frame_mlb, "Part Class", "Vinyl Extrusion")
                                                    AddNewPartInstruction(frame_mlb, "Part Type", "Bottom Sweep")
                                                    AddNewPartInstruction(frame_mlb, "Quantity", CStr(1))
                                                    VinylPopulateGeoBomInstructionValues_Teutonic(oWindow, frame_mlb, BOM, CC_RotBottomSweepCompSeg, "Exterior")
                                                    BOM.Parts.Add(frame_mlb)
                                                    Exit For
                                                End If
                                            Next

                                        End If

                                    End If
                                End If

                                ' Runs once per matching glass subunit, after that subunit's
                                ' stiles, reinforcement, glazing and door parts have been added.
                                AddTotalSashWeigthInstruction_Teutonic(oWindow, BOM)

                            End If
                        Next

                        ' Manage if left or right panel needed.
                        CC_Subunit_Type = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sub Unit Type", True, "")
                        ' For Sash Only orders, each Sub Unit Type answer sets exactly one flag.
                        ' "Right" sets CC_PanelToRemove, "Left" CC_4WPanel1, "Center" CC_3WPanel3,
                        ' "Left Center" CC_2WPanel2, and "Right Center" CC_3WPanel2.
                        CC_PanelToRemove = False
                        CC_4WPanel1 = False
                        CC_2WPanel2 = False
                        CC_3WPanel2 = False
                        CC_3WPanel3 = False

                        CC_CC_2WidePanels = CC_IsTwoWide(oWindow)
                        CC_CC_3WidePanels = CC_IsThreeWide(oWindow)
                        CC_CC_4WidePanels = CC_IsFourWide(oWindow)

                        If (CC_UnitType = "Sash Only" AndAlso CC_Subunit_Type = "Right") Then
                            CC_PanelToRemove = True
                        ElseIf (CC_UnitType = "Sash Only" AndAlso CC_Subunit_Type = "Left") Then
                            CC_4WPanel1 = True
                        ElseIf (CC_UnitType = "Sash Only" AndAlso CC_Subunit_Type = "Center") Then
                            CC_3WPanel3 = True
                        ElseIf (CC_UnitType = "Sash Only" AndAlso CC_Subunit_Type = "Left Center") Then
                            CC_2WPanel2 = True
                        ElseIf (CC_UnitType = "Sash Only" AndAlso CC_Subunit_Type = "Right Center") Then
                            CC_3WPanel2 = True
                        End If

                        ' A fresh RemoveAssembly instruction for this BOM, shared by every part
                        ' tagged below.
                        insValue = New MultilevelBomInstruction("RemoveAssembly", "#$%&%")

                        ' The empty default keeps the Count check safe when neither name test
                        ' matches. A cut-parts assembly is built for any Complete Unit, any BOM
                        ' whose name contains "Sash", Sash Only "All", and the listed panel and
                        ' width matches. A "Right" subunit keeps Panel 2 on a two-wide unit or
                        ' Panel 4 on a four-wide unit, and a "Center" subunit on a three-wide unit
                        ' keeps Panel 2.
                        Sash_mlb = New MultilevelBom

                        'Limit List to Panels (subunits) of the appropriate size
                        If (CC_UnitType = "Complete Unit") Or (CC_PanelToRemove = True AndAlso BOM.Name = "Panel 2" AndAlso CC_CC_2WidePanels = True) Or (CC_PanelToRemove = True AndAlso BOM.Name = "Panel 4" AndAlso CC_CC_4WidePanels = True) Or
                            (CC_4WPanel1 = True AndAlso BOM.Name = "Panel 1" AndAlso CC_CC_2WidePanels = True) Or (CC_4WPanel1 = True AndAlso BOM.Name = "Panel 1" AndAlso CC_CC_4WidePanels = True) Or (CC_3WPanel3 = True AndAlso BOM.Name = "Panel 2" AndAlso CC_CC_3WidePanels = True) Or
                            (CC_2WPanel2 = True AndAlso BOM.Name = "Panel 2" AndAlso CC_CC_4WidePanels = True) Or (CC_3WPanel2 = True AndAlso BOM.Name = "Panel 3" AndAlso CC_CC_4WidePanels = True) Or (CC_UnitType = "Sash Only" AndAlso CC_Subunit_Type = "All") Or (BOM.Name.Contains("Sash")) Then
                            ' The assembly is named after the BOM kind, "Panel Cut Parts" or "Sash
                            ' Cut Parts".
                            If BOM.Name.Contains("Panel") Then
                                Sash_mlb = New MultilevelBom("Panel Cut Parts", 1)
                            ElseIf BOM.Name.Contains("Sash") Then
                                Sash_mlb = New MultilevelBom("Sash Cut Parts", 1)
                            End If
                            For Each frame_mlb In BOM.Parts
                                ' Beads sit in the separate glazing bead assembly, so the parts
                                ' matched here are the splines, whose descriptions start with
                                ' "Glazing Spline". Each is copied and the original is tagged for
                                ' removal.
                                If frame_mlb.Description.Contains("Glazing") Then
                                    SubPart = New MultilevelBomPart
                                    SubPart = CopyBOMParts(SubPart, frame_mlb)
                                    Sash_mlb.Parts.Add(SubPart)
                                    frame_mlb.Instructions.Add(insValue)
                                End If
                            Next

                            ' Attached only when something was copied, and it inherits the
                            ' parent's subunit-inclusion flag.
                            If Sash_mlb.Parts.Count > 0 Then
                                BOM.Add(Sash_mlb)

                                If Not BOM.Instructions("Is Subunit Included") Is Nothing Then
                                    AddNewAssembyInstruction(Sash_mlb, "Is Subunit Included", BOM.Instructions("Is Subunit Included").Value)
                                End If

                            End If
                        End If
                End Select

                ' Holders are attached after the Select so that every case can fill them. The
                ' screen, astragal and kick panel holders get a location ID, but the rebar holder
                ' does not.
                If aFrame_mlb.Parts.Count > 0 Then
                    BOM.Add(aFrame_mlb)
                    AddNewAssembyInstruction(aFrame_mlb, "Unit Location ID", oWindow.VisualIndicator)
                End If

                If aRebar_Mlb.Parts.Count > 0 Then
                    BOM.Add(aRebar_Mlb)
                End If

                If Panel2_mlb.Parts.Count > 0 Then
                    BOM.Add(Panel2_mlb)
                    AddNewAssembyInstruction(Panel2_mlb, "Unit Location ID", oWindow.VisualIndicator)
                End If

                If Panel3_mlb.Parts.Count > 0 Then
                    BOM.Add(Panel3_mlb)
                    AddNewAssembyInstruction(Panel3_mlb, "Unit Location ID", oWindow.VisualIndicator)
                End If
            Next
        End If
    End Sub
#End Region
#End Region

End Class
