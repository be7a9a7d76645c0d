' Builds manufacturing instructions for a window's multilevel bill of materials by attaching named
' instruction entries to frame assemblies, to their "Frame Hardware" children and to individual
' parts. Each method reads the window's configuration through GetQuestionCurrentBackEndValue and
' CSSharedFunctions.CustomString. Each returns early when the assembly or configuration does not
' qualify, and otherwise adds MultilevelBomInstruction objects keyed by a schedule name. The 1124M
' and 1278M methods both require the window's first top-level BOM to carry a "Product Sequence"
' instruction, and both add a "Hardware Applied" entry to the assembly. The 1124M method also
' picks a hardware image file for each "Frame Hardware" child from the product, model text, sill,
' performance, panel count and handing, while the 1122M method labels a single part from its
' description and the assembly name.
Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits WeltaRia.VSAPKLibrary

#Region "Frame Instructions "

#Region "1124M Teutonic Frame Hardware Schedule"

    ''' <summary>
    ''' Adds the 1124M schedule instruction to a frame assembly, with the product sequence code of
    ''' the window's first top-level BOM as its value, plus a "Hardware Applied" entry. When
    ''' CC_IsUserOnDevServer returns True, it also walks the assembly's children and gives each
    ''' "Frame Hardware" child that holds Hardware-class parts a "1124M Image" instruction naming an
    ''' image file. Every exit comes before the first Add, so a fixed unit, "S" handing, "No"
    ''' hardware, an empty BOM list, a name without "Frame" or a missing "Product Sequence" leaves
    ''' the assembly untouched.
    ''' </summary>
    Private Sub Add_1124M_TeutonicFrameHardwareSchedule(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom)
        ' wP_Hinging holds the product name, not the hinging answer. It is compared with "Fixed"
        ' here and later drives the Select Case ("Entrance Door", "Swinging Door", "Tilt-Turn",
        ' "Tilt-Slide Door"), so any other product name still gets the schedule instructions but
        ' never an image.
        Dim wP_Hinging As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
        If wP_Hinging = "Fixed" Then Exit Sub
        ' The "Hinging" question's value is stored as wP_Handing and is the handing code that the
        ' image rules test, e.g. "AR", "AL", "TNR" or "FFAL".
        Dim wP_Handing As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
        Dim wP_Hardware As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "With Hardware")
        ' Guards the MultiLevelBOM(0) index below; with no top-level BOM there is nowhere to read
        ' the Product Sequence from.
        If oWindow.MultiLevelBOM.Count = 0 Then Exit Sub
        ' String.Contains is case-sensitive, so an assembly named "Sash Frame" qualifies but one
        ' named "frame" does not.
        If oAssembly.Name.Contains("Frame") = False Then Exit Sub
        If wP_Handing = "S" Then Exit Sub
        If wP_Hardware = "No" Then Exit Sub
        Dim CoreBom As TormeVex.MultilevelBom = oWindow.MultiLevelBOM(0)
        ' The instruction lookup is tested for Nothing before its Value is read two lines below;
        ' reading Value on Nothing would raise a NullReferenceException.
        If CoreBom.Instructions("Product Sequence") Is Nothing Then Exit Sub
        ' Performance text is mostly matched with Contains, and the branch order below decides
        ' which test wins when a text contains several keywords; Commercial is generally tested
        ' before Impact.
        Dim wP_Performance As String = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance")
        Dim Product_Sequence_Code As String = CoreBom.Instructions("Product Sequence").Value
        ' The schedule goes on the frame assembly itself, with the product sequence code as its
        ' value, whereas the 1278M method attaches its schedule to each "Frame Hardware" child
        ' instead.
        Dim MI As TormeVex.MultilevelBomInstruction = New TormeVex.MultilevelBomInstruction("1124M - Teutonic Frame Hardware Schedule", Product_Sequence_Code)
        oAssembly.Instructions.Add(MI)
        ' Because "No" has already returned above, this block only adds an instruction when
        ' wP_Hardware is "Yes", and then records "Hardware Applied". Any other answer, including
        ' an empty one, adds no Hardware Applied instruction.
        If wP_Hardware = "No" Or wP_Hardware = "Yes" Then
            Dim Hardware_Check As TormeVex.MultilevelBomInstruction = New TormeVex.MultilevelBomInstruction("Hardware Applied", "No Hardware")
            If wP_Hardware = "Yes" Then Hardware_Check.Value = "Hardware Applied"
            oAssembly.Instructions.Add(Hardware_Check)
        End If

        Dim CC_Check As Boolean = False
        ' The image-selection pass below runs only when CC_IsUserOnDevServer returns True for this
        ' window; otherwise the method ends after the schedule and Hardware Applied instructions.
        CC_Check = CSSharedFunctions.CC_IsUserOnDevServer(oWindow)
        If CC_Check = True Then

            Dim Image_Download As String = ""
            ' The sill type is read from oWindow.ParentWrapping rather than from oWindow. It is
            ' tested both with Contains ("Aluminum", "ADA") and with exact equality to "Frame all
            ' 4 Sides".
            Dim Sill_Type As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill")
            ' wP_Language1 holds the "Model" answer. The image rules act only when it contains
            ' "North American" or "Europe". In the Swinging Door, Tilt-Turn and Tilt-Slide Door
            ' branches the North American test comes first, so a model text containing both takes
            ' the North American path.
            Dim wP_Language1 As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
            ' Number_Of_Panels stays 0 when there is no parent windowset or no "Number of Panels
            ' Wide" layout question. With 0, a swinging door falls into the multi-panel "French"
            ' images, and a tilt-slide door matches no panel count and gets no image.
            Dim Number_Of_Panels As Single = 0.0F
            If oWindow.ParentWindowset IsNot Nothing Then
                ' CurrentFloatValue is converted to Single and compared with the exact values 1,
                ' 2, 3 and 4 below, so a fractional answer such as 2.5 matches none of them.
                If oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then Number_Of_Panels = CType(oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue, Single)
            End If

            ' Image_Download is declared outside this loop and is cleared for each "Frame
            ' Hardware" child, so a child only gets a 1124M Image instruction when it has
            ' Hardware parts of its own.
            For Each oBom As TormeVex.MultilevelBom In oAssembly
                ' Only BOMs enumerated from oAssembly whose Name is exactly "Frame Hardware" are
                ' examined; the match is case-sensitive and allows no extra text.
                If oBom.Name = "Frame Hardware" Then
                    Image_Download = ""
                    ' The image choice depends only on window-level values read before this loop,
                    ' never on the part itself. Every Hardware part in a child therefore selects
                    ' the same file, and later iterations just reassign the same value.
                    For Each oBomPart As TormeVex.MultilevelBomPart In oBom.Parts
                        ' The Part Class value is checked for Nothing before it is compared, and
                        ' only the exact value "Hardware" leads into the image rules.
                        Dim PartClassString As String = GetInstructionValues(oBomPart.Instructions("Part Class"))
                        If PartClassString IsNot Nothing Then
                            If PartClassString = "Hardware" Then
                                ' Each pass assigns at most one file name. When no combination
                                ' matches, Image_Download keeps its cleared value and this child
                                ' gets no image instruction.
                                Select Case wP_Hinging
                                    Case "Entrance Door"
                                        ' Entrance doors are handled only for models containing
                                        ' "Europe" and only for sills containing "Aluminum" or
                                        ' "ADA". Handing is tested with Contains, R before L, so
                                        ' "AR" selects the HR file, and a code containing both
                                        ' letters also goes to the HR file.
                                        If wP_Language1.Contains("Europe") Then
                                            If Sill_Type.Contains("Aluminum") Then
                                                If wP_Handing.Contains("R") Then
                                                    Image_Download = "Entrance Door Panic Hrdw Alum Sill HR OSV.jpg"
                                                Else
                                                    If wP_Handing.Contains("L") Then Image_Download = "Entrance Door Panic Hrdw Alum Sill HL OSV.jpg"
                                                End If
                                            Else
                                                ' Aluminum is tested first, so a sill text
                                                ' containing both "Aluminum" and "ADA" uses the
                                                ' aluminum images.
                                                If Sill_Type.Contains("ADA") Then
                                                    If wP_Handing.Contains("R") Then
                                                        Image_Download = "Entrance Door Panic Hrdw Ada Sill HR OSV.jpg"
                                                    Else
                                                        If wP_Handing.Contains("L") Then Image_Download = "Entrance Door Panic Hrdw Ada Sill HL OSV.jpg"
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Case "Swinging Door"
                                        ' Swinging doors split first on model text, then on panel
                                        ' count (exactly 1 versus anything else), then on sill:
                                        ' any text containing "Aluminum", or exactly "Frame all 4
                                        ' Sides". Other sill types get no image.
                                        If wP_Language1.Contains("North American") Then
                                            ' One panel uses the "Outswing" files; every other
                                            ' count, including the default 0, uses the "French"
                                            ' files further down.
                                            If Number_Of_Panels = 1.0F Then
                                                If Sill_Type.Contains("Aluminum") Then
                                                    ' In the single-panel aluminum-sill case only
                                                    ' Commercial performance gets an image; Impact and
                                                    ' hurricane-zone texts leave Image_Download empty.
                                                    If wP_Performance.Contains("Commercial") Then
                                                        If wP_Handing = "AR" Then
                                                            Image_Download = "Outswing Frame Hrdw HR OSV.jpg"
                                                        Else
                                                            If wP_Handing = "AL" Then Image_Download = "Outswing Frame Hrdw HL OSV.jpg"
                                                        End If
                                                    End If
                                                Else
                                                    ' Both the sill and the handing are compared exactly
                                                    ' here, so only "AR" and "AL" select a file; a code
                                                    ' such as "TNR" or "R" selects nothing.
                                                    If Sill_Type = "Frame all 4 Sides" Then
                                                        If wP_Handing = "AR" Then
                                                            ' Commercial is checked before Impact, so a
                                                            ' performance text containing both takes the plain
                                                            ' file. A text containing "High Velocity Hurricane
                                                            ' Zone" selects the Impact variant.
                                                            If wP_Performance.Contains("Commercial") Then
                                                                Image_Download = "Outswing Frame Hrdw HR OSV.jpg"
                                                            Else
                                                                If wP_Performance.Contains("Impact") Or wP_Performance.Contains("High Velocity Hurricane Zone") Then Image_Download = "Outswing Frame Hrdw HR OSV Impact.jpg"
                                                            End If
                                                        Else
                                                            If wP_Handing = "AL" Then
                                                                If wP_Performance.Contains("Commercial") Then
                                                                    Image_Download = "Outswing Frame Hrdw HL OSV.jpg"
                                                                Else
                                                                    If wP_Performance.Contains("Impact") Or wP_Performance.Contains("High Velocity Hurricane Zone") Then Image_Download = "Outswing Frame Hrdw HL OSV Impact.jpg"
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                ' Multi-panel example: North American model, 2
                                                ' panels, sill text containing "Aluminum",
                                                ' performance "Commercial" and handing "AL" give
                                                ' "French Aluminum Sill Frame Hrdw Primary Left
                                                ' OSV.jpg".
                                                If Sill_Type.Contains("Aluminum") Then
                                                    If wP_Performance.Contains("Commercial") Then
                                                        If wP_Handing = "AR" Then
                                                            Image_Download = "French Aluminum Sill Frame Hrdw Primary Right OSV.jpg"
                                                        Else
                                                            If wP_Handing = "AL" Then Image_Download = "French Aluminum Sill Frame Hrdw Primary Left OSV.jpg"
                                                        End If
                                                    Else
                                                        If wP_Performance.Contains("Impact") Or wP_Performance.Contains("High Velocity Hurricane Zone") Then
                                                            If wP_Handing = "AR" Then
                                                                Image_Download = "French Frame Hrdw Primary Right OSV Impact.jpg"
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    ' With a "Frame all 4 Sides" sill, both the
                                                    ' Commercial case and the Impact/hurricane-zone case
                                                    ' choose between "French Frame" files by exact "AR"
                                                    ' or "AL" handing.
                                                    If Sill_Type = "Frame all 4 Sides" Then
                                                        If wP_Performance.Contains("Commercial") Then
                                                            If wP_Handing = "AR" Then
                                                                Image_Download = "French Frame Hrdw Primary Left OSV.jpg"
                                                            Else
                                                                If wP_Handing = "AL" Then Image_Download = "French Frame Hrdw Primary Right OSV.jpg"
                                                            End If
                                                        Else
                                                            If wP_Performance.Contains("Impact") Or wP_Performance.Contains("High Velocity Hurricane Zone") Then
                                                                If wP_Handing = "AR" Then
                                                                    Image_Download = "French Frame Hrdw Primary Left OSV Impact.jpg"
                                                                Else
                                                                    If wP_Handing = "AL" Then Image_Download = "French Frame Hrdw Primary Right OSV Impact.jpg"
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Else
                                            ' The European swinging-door rules differ from the
                                            ' North American ones in three ways. Single-panel
                                            ' aluminum sills test handing with
                                            ' Contains("R")/Contains("L") instead of exact
                                            ' "AR"/"AL". Single-panel "Frame all 4 Sides" sills
                                            ' cover only Commercial. Multi-panel aluminum sills
                                            ' choose by handing alone, with no performance test.
                                            If wP_Language1.Contains("Europe") Then
                                                If Number_Of_Panels = 1.0F Then
                                                    If Sill_Type.Contains("Aluminum") Then
                                                        If wP_Performance.Contains("Commercial") Then
                                                            If wP_Handing.Contains("R") Then
                                                                Image_Download = "Outswing Frame Hrdw HR OSV.jpg"
                                                            Else
                                                                If wP_Handing.Contains("L") Then Image_Download = "Outswing Frame Hrdw HL OSV.jpg" 'HL
                                                            End If
                                                        End If
                                                    Else
                                                        If Sill_Type = "Frame all 4 Sides" Then
                                                            If wP_Performance.Contains("Commercial") Then
                                                                If wP_Handing = "AR" Then
                                                                    Image_Download = "Outswing Frame Hrdw HR OSV.jpg"
                                                                Else
                                                                    If wP_Handing = "AL" Then Image_Download = "Outswing Frame Hrdw HL OSV.jpg" 'HL
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    If Sill_Type.Contains("Aluminum") Then
                                                        If wP_Handing = "AR" Then
                                                            Image_Download = "French Aluminum Sill Frame Hrdw Primary Right OSV.jpg" 'HR
                                                        Else
                                                            If wP_Handing = "AL" Then Image_Download = "French Aluminum Sill Frame Hrdw Primary Left OSV.jpg" 'HL
                                                        End If
                                                    Else
                                                        If Sill_Type = "Frame all 4 Sides" Then
                                                            If wP_Performance.Contains("Commercial") Then
                                                                If wP_Handing = "AR" Then
                                                                    Image_Download = "French Frame Hrdw Primary Left OSV.jpg"
                                                                Else
                                                                    If wP_Handing = "AL" Then Image_Download = "French Frame Hrdw Primary Right OSV.jpg" 'HL
                                                                End If
                                                            Else
                                                                If wP_Performance.Contains("Impact") Or wP_Performance.Contains("High Velocity Hurricane Zone") Then
                                                                    If wP_Handing = "AR" Then
                                                                        Image_Download = "French Frame Hrdw Primary Left OSV Impact.jpg"
                                                                    Else
                                                                        If wP_Handing = "AL" Then Image_Download = "French Frame Hrdw Primary Right OSV Impact.jpg" 'HL
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Case "Tilt-Turn"
                                        ' Tilt-turn images depend only on model text, performance
                                        ' and handing; sill and panel count are ignored.
                                        ' Commercial or hurricane-zone text maps seven codes (TNR,
                                        ' TNL, SMTNR, SMTNL, IR, IL, VH), Impact maps only TNR and
                                        ' TNL, and exactly "Blast Mitigation" maps TNR and TNL to
                                        ' the BRG2 files.
                                        If wP_Language1.Contains("North American") Then
                                            ' Unlike the swinging-door rules, hurricane-zone text
                                            ' here joins the Commercial list rather than the
                                            ' Impact files, and Commercial is tested in the same
                                            ' condition.
                                            If wP_Performance.Contains("Commercial") Or wP_Performance.Contains("High Velocity Hurricane Zone") Then
                                                If wP_Handing = "TNR" Then
                                                    Image_Download = "Tilt Turn Frame Hardware Right.jpg"
                                                Else
                                                    If wP_Handing = "TNL" Then
                                                        Image_Download = "Tilt Turn Frame Hardware Left.jpg"
                                                    Else
                                                        If wP_Handing = "SMTNR" Then
                                                            Image_Download = "Sill Mounted Frame TurnTilt HR ISV.jpg"
                                                        Else
                                                            If wP_Handing = "SMTNL" Then
                                                                Image_Download = "Sill Mounted Frame TurnTilt HL ISV.jpg"
                                                            Else
                                                                If wP_Handing = "IR" Then
                                                                    Image_Download = "Turn Frame Hardware Right.jpg"
                                                                Else
                                                                    If wP_Handing = "IL" Then
                                                                        Image_Download = "Turn Frame Hardware Left.jpg"
                                                                    Else
                                                                        If wP_Handing = "VH" Then
                                                                            Image_Download = "Hopper Frame Hrdw.jpg"
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                ' Reached only when the performance text contains
                                                ' neither "Commercial" nor "High Velocity Hurricane
                                                ' Zone". For example, "Impact" with "TNR" yields
                                                ' "Tilt Turn Impact RH.jpg", while "Impact" with
                                                ' "IR" yields nothing.
                                                If wP_Performance.Contains("Impact") Then
                                                    If wP_Handing = "TNR" Then
                                                        Image_Download = "Tilt Turn Impact RH.jpg"
                                                    Else
                                                        If wP_Handing = "TNL" Then
                                                            Image_Download = "Tilt Turn Impact LH.jpg"
                                                        End If
                                                    End If
                                                Else
                                                    ' The comparison is exact, so a performance text
                                                    ' with anything beyond "Blast Mitigation" matches no
                                                    ' tilt-turn file.
                                                    If wP_Performance = "Blast Mitigation" Then
                                                        If wP_Handing = "TNR" Then
                                                            Image_Download = "Tilt Turn Frame Hardware Right BRG2.jpg"
                                                        Else
                                                            If wP_Handing = "TNL" Then
                                                                Image_Download = "Tilt Turn Frame Hardware Left BRG2.jpg"
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Else
                                            ' The European tilt-turn rules pick the same file as
                                            ' the North American ones for every combination of
                                            ' performance and handing. Keeping the two in step
                                            ' means editing both lists.
                                            If wP_Language1.Contains("Europe") Then
                                                If wP_Performance.Contains("Commercial") Or wP_Performance.Contains("High Velocity Hurricane Zone") Then
                                                    If wP_Handing = "TNR" Then
                                                        Image_Download = "Tilt Turn Frame Hardware Right.jpg"
                                                    Else
                                                        If wP_Handing = "TNL" Then
                                                            Image_Download = "Tilt Turn Frame Hardware Left.jpg"
                                                        Else
                                                            If wP_Handing = "SMTNR" Then
                                                                Image_Download = "Sill Mounted Frame TurnTilt HR ISV.jpg"
                                                            Else
                                                                If wP_Handing = "SMTNL" Then
                                                                    Image_Download = "Sill Mounted Frame TurnTilt HL ISV.jpg"
                                                                Else
                                                                    If wP_Handing = "IR" Then
                                                                        Image_Download = "Turn Frame Hardware Right.jpg"
                                                                    Else
                                                                        If wP_Handing = "IL" Then
                                                                            Image_Download = "Turn Frame Hardware Left.jpg"
                                                                        Else
                                                                            If wP_Handing = "VH" Then
                                                                                Image_Download = "Hopper Frame Hrdw.jpg"
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    If wP_Performance.Contains("Impact") Then
                                                        If wP_Handing = "TNR" Then
                                                            Image_Download = "Tilt Turn Impact RH.jpg"
                                                        Else
                                                            If wP_Handing = "TNL" Then
                                                                Image_Download = "Tilt Turn Impact LH.jpg"
                                                            End If
                                                        End If
                                                    Else
                                                        If wP_Performance = "Blast Mitigation" Then
                                                            If wP_Handing = "TNR" Then
                                                                Image_Download = "Tilt Turn Frame Hardware Right BRG2.jpg"
                                                            Else
                                                                If wP_Handing = "TNL" Then
                                                                    Image_Download = "Tilt Turn Frame Hardware Left BRG2.jpg"
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Case "Tilt-Slide Door"
                                        ' Tilt-slide doors choose by panel count first. Two panels
                                        ' use AF/FA handing with a plain or Impact file chosen by
                                        ' performance, three panels use the FFA/FAF codes with an
                                        ' L or R suffix, and four panels use FAAFL/FAAFR.
                                        ' Performance is ignored for three and four panels.
                                        If wP_Language1.Contains("North American") Then
                                            If Number_Of_Panels = 2.0F Then
                                                ' "Standard", "Commercial" or "High Velocity" text
                                                ' selects the plain file and is checked before
                                                ' Impact, so "High Velocity Hurricane Zone" never
                                                ' reaches the Impact files here.
                                                If wP_Performance.Contains("Standard") Or wP_Performance.Contains("Commercial") Or wP_Performance.Contains("High Velocity") Then
                                                    If wP_Handing = "AF" Then
                                                        Image_Download = "TS 2 Panel Door Frame AF ISV.jpg"
                                                    Else
                                                        If wP_Handing = "FA" Then
                                                            Image_Download = "TS 2 Panel Door Frame FA ISV.jpg"
                                                        End If
                                                    End If
                                                Else
                                                    If wP_Performance.Contains("Impact") Then
                                                        If wP_Handing = "AF" Then
                                                            Image_Download = "TS 2 Panel Door Frame Impact AF ISV.jpg"
                                                        Else
                                                            If wP_Handing = "FA" Then
                                                                Image_Download = "TS 2 Panel Door Frame Impact FA ISV.jpg"
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                ' Handing codes are compared exactly: for example,
                                                ' "FAFR" selects "TS 3 Panel Door Frame FAF Right
                                                ' ISV.jpg", and a code not in the list leaves no
                                                ' image.
                                                If Number_Of_Panels = 3.0F Then
                                                    If wP_Handing = "FFAL" Then
                                                        Image_Download = "TS 3 Panel Door Frame FFA Left ISV.jpg"
                                                    Else
                                                        If wP_Handing = "FAFL" Then
                                                            Image_Download = "TS 3 Panel Door Frame FAF Left ISV.jpg"
                                                        Else
                                                            If wP_Handing = "FFAR" Then ' Possible Handing from Older Brio Windowsets.
                                                                Image_Download = "TS 3 Panel Door Frame FFA Right ISV.jpg"
                                                            Else
                                                                If wP_Handing = "FAFR" Then
                                                                    Image_Download = "TS 3 Panel Door Frame FAF Right ISV.jpg"
                                                                Else
                                                                    If wP_Handing = "AFFR" Then
                                                                        Image_Download = "TS 3 Panel Door Frame AFF Right ISV.jpg"
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    If Number_Of_Panels = 4.0F Then
                                                        If wP_Handing = "FAAFL" Then
                                                            Image_Download = "TS 4 Panel Door Frame FAAF Left ISV.jpg"
                                                        Else
                                                            If wP_Handing = "FAAFR" Then
                                                                Image_Download = "TS 4 Panel Door Frame FAAF Right ISV.jpg"
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Else
                                            ' European tilt-slide doors follow the same two-panel
                                            ' and four-panel rules as the North American branch
                                            ' above.
                                            If wP_Language1.Contains("Europe") Then
                                                If Number_Of_Panels = 2.0F Then
                                                    If wP_Performance.Contains("Standard") Or wP_Performance.Contains("Commercial") Or wP_Performance.Contains("High Velocity") Then
                                                        If wP_Handing = "AF" Then
                                                            Image_Download = "TS 2 Panel Door Frame AF ISV.jpg"
                                                        Else
                                                            If wP_Handing = "FA" Then
                                                                Image_Download = "TS 2 Panel Door Frame FA ISV.jpg"
                                                            End If
                                                        End If
                                                    Else
                                                        If wP_Performance.Contains("Impact") Then
                                                            If wP_Handing = "AF" Then
                                                                Image_Download = "TS 2 Panel Door Frame Impact AF ISV.jpg"
                                                            Else
                                                                If wP_Handing = "FA" Then
                                                                    Image_Download = "TS 2 Panel Door Frame Impact FA ISV.jpg"
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    If Number_Of_Panels = 3.0F Then
                                                        If wP_Handing = "FFAL" Then
                                                            Image_Download = "TS 3 Panel Door Frame FFA Left ISV.jpg"
                                                        Else
                                                            If wP_Handing = "FAFL" Then
                                                                Image_Download = "TS 3 Panel Door Frame FAF Left ISV.jpg"
                                                            Else
                                                                If wP_Handing = "FFAR" Then ' Possible Handing from Older Brio Windowsets.
                                                                    Image_Download = "TS 3 Panel Door Frame FFA Right ISV.jpg"
                                                                Else
                                                                    If wP_Handing = "FAFR" Then
                                                                        Image_Download = "TS 3 Panel Door Frame FAF Right ISV.jpg"
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    Else
                                                        If Number_Of_Panels = 4.0F Then
                                                            If wP_Handing = "FAAFL" Then
                                                                Image_Download = "TS 4 Panel Door Frame FAAF Left ISV.jpg"
                                                            Else
                                                                If wP_Handing = "FAAFR" Then
                                                                    Image_Download = "TS 4 Panel Door Frame FAAF Right ISV.jpg"
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                End Select
                            End If
                        End If
                    Next
                    ' The image instruction goes on the "Frame Hardware" child, not on oAssembly.
                    ' An empty value means no rule matched for this child, and nothing is added.
                    If Image_Download <> "" Then
                        oBom.Instructions.Add(New TormeVex.MultilevelBomInstruction("1124M Image", Image_Download))
                    End If
                End If
            Next
        End If
    End Sub

#End Region

#Region "1278M Casement Frame Hardware Schedule"

    ''' <summary>
    ''' Adds the 1278M schedule to every "Frame Hardware" child of a frame assembly, with the value
    ''' from CustomString "ReturnProductSequenceCodeFrame", and then records "Hardware Applied" on
    ''' the assembly itself. It has the same early exits as the 1124M method plus a "Stationary"
    ''' check on the assembly's own "Hinging" instruction, and it selects no images.
    ''' </summary>
    Private Sub Add_1278M_CasementFrameHardwareSchedule(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom)
        Dim wP_Hinging As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
        If wP_Hinging = "Fixed" Then Exit Sub
        Dim wP_Handing As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
        Dim wP_Hardware As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "With Hardware")
        ' This hinging value comes from the assembly's instruction list rather than a window
        ' question, and it is read before the BOM and name guards. It lets a stationary assembly
        ' exit even when the window's "Hinging" answer is not "S".
        Dim wP_Handing_International As String = GetInstructionValues(oAssembly.Instructions("Hinging"))
        If oWindow.MultiLevelBOM.Count = 0 Then Exit Sub
        If oAssembly.Name.Contains("Frame") = False Then Exit Sub
        ' Either condition alone stops the method: the window-level "S" code or the assembly-level
        ' "Stationary" value.
        If wP_Handing = "S" Or wP_Handing_International = "Stationary" Then Exit Sub
        If wP_Hardware = "No" Then Exit Sub
        Dim CoreBom As TormeVex.MultilevelBom = oWindow.MultiLevelBOM(0)
        ' The schedule's value comes from this CustomString call with oWindow.ParentCommon, not
        ' from the "Product Sequence" instruction. That instruction must still exist, because the
        ' next line exits when it is missing.
        Dim wP_Handing_SAP As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)
        If CoreBom.Instructions("Product Sequence") Is Nothing Then Exit Sub
        Dim wP_Performance As String = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance")
        ' If the assembly has no child named exactly "Frame Hardware", the schedule is attached
        ' nowhere, but the Hardware Applied entry below is still added.
        Dim MI As TormeVex.MultilevelBomInstruction = New TormeVex.MultilevelBomInstruction("1278M - Casement Frame Hardware Schedule", wP_Handing_SAP)
        For Each oBom As TormeVex.MultilevelBom In oAssembly
            If oBom.Name = "Frame Hardware" Then
                oBom.Instructions.Add(MI)
            End If
        Next
        ' As in the 1124M method, "No" has already returned above, so this block records "Hardware
        ' Applied" only when the answer is "Yes".
        If wP_Hardware = "No" Or wP_Hardware = "Yes" Then
            Dim Hardware_Check As TormeVex.MultilevelBomInstruction = New TormeVex.MultilevelBomInstruction("Hardware Applied", "No Hardware")
            If wP_Hardware = "Yes" Then Hardware_Check.Value = "Hardware Applied"
            oAssembly.Instructions.Add(Hardware_Check)
        End If

    End Sub

#End Region

#Region "1122M Saw Parts List"

    ''' <summary>
    ''' Tags one part with a "1122M - Saw Parts List" instruction whose value is a group label built
    ''' from the assembly name and words in the part description. There is no early exit, so the
    ''' instruction is added on every call. Its value is empty when the assembly is neither "Frame"
    ''' nor a sash/panel, or when the part is a sill and the sill type is "Thermally Broken Aluminum
    ''' Sill".
    ''' </summary>
    Private Sub Add_1122M_SawPartsList(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom, ByVal oPart As TormeVex.MultilevelBomPart)

        Dim wP_InstructionValue_Append As String = ""
        Dim wP_Hinging As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)

        ' The match is exact, so an assembly named "Sash Frame" fails this test and is then
        ' checked for "Sash" or "Panel" instead.
        If oAssembly.Name = "Frame" Then
            Dim wP_Sill_Type As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill")
            wP_InstructionValue_Append = " Frame"
            ' Head/Sill is tested before Left/Right, so a description such as "Left Sill" counts
            ' as head/sill. A head part gives " Head/Sill" for any sill type other than "Thermally
            ' Broken Aluminum Sill" and " Head" for that type; parts matching neither test keep "
            ' Frame".
            If (oPart.Description.Contains("Head") Or oPart.Description.Contains("Sill")) Then
                If wP_Sill_Type <> "Thermally Broken Aluminum Sill" Then wP_InstructionValue_Append = " Head/Sill" Else wP_InstructionValue_Append = " Head"
            Else
                If (oPart.Description.Contains("Left") Or oPart.Description.Contains("Right")) Then wP_InstructionValue_Append = " Jambs"
            End If
            ' This runs after the branch above, so it overrides it. With a "Thermally Broken
            ' Aluminum Sill", a part described "Sill" first gets " Head" and then ends with an
            ' empty value.
            If oPart.Description.Contains("Sill") And wP_Sill_Type = "Thermally Broken Aluminum Sill" Then wP_InstructionValue_Append = ""
        ElseIf (oAssembly.Name.Contains("Sash") Or oAssembly.Name.Contains("Panel")) Then

            ' Like the frame labels, these values start with a space. " Sash" stays for parts
            ' whose description contains neither "Rail" nor "Stile".
            wP_InstructionValue_Append = " Sash"

            ' Rail is checked first, so a description containing both "Rail" and "Stile" gives "
            ' Rails".
            If (oPart.Description.Contains("Rail")) Then
                wP_InstructionValue_Append = " Rails"
            ElseIf (oPart.Description.Contains("Stile")) Then
                wP_InstructionValue_Append = " Stiles"
            End If

        End If

        ' The instruction is attached to the part itself, not to the assembly. Its value may be
        ' empty, as traced above.
        Dim MI As TormeVex.MultilevelBomInstruction = New TormeVex.MultilevelBomInstruction("1122M - Saw Parts List", wP_InstructionValue_Append)
        oPart.Instructions.Add(MI)

    End Sub

#End Region

#End Region

End Class
