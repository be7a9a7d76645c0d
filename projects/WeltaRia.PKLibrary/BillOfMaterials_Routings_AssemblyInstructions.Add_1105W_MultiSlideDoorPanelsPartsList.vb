' Tags bill-of-materials parts and assemblies with named instructions that drive four shop
' documents: a multi-slide door panel parts list (1105W), a sliding patio frame assembly schedule
' (1104W), interior and exterior PDL cut lists (1089W/1090W) and a PDL cart label (1119W). Each
' routine reads existing instructions such as Part Class, Part Type, Profile, Color and Cut
' Length, decides whether a part qualifies, and then adds instructions through the
' AddNewPartInstruction and AddNewAssemblyInstruction helpers or by adding a
' MultilevelBomInstruction directly. The 1105W and PDL cut-list routines work on one part at a
' time. The 1104W routine walks all parts of one assembly and numbers them in order, then writes
' line-item summaries onto the parent's first BOM entry. The 1119W routine scans one assembly and
' then calls itself for every sub-assembly.
Imports System.Convert
Imports System.String
Imports ZALDETIA.Find_and_ReplaceAddIn
Imports ZALDETIA.Find_and_ReplaceAddIn.Find_and_ReplaceAddIn
Imports WeltaRia

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region "IMPLEMENTATION"

#Region "MultiSlide BOM Components"

    ''' <summary>
    ''' Filters one part and, if it qualifies, tags it for the 1105W list. The part passes only if
    ''' its class is Wood Part or Aluminum Extrusion and its type is one of the listed types.
    ''' BU-profile parts that are mill-colored or whose ID is Anodized-Linetec are then dropped. A
    ''' passing part gets a grouping instruction, a Sort Parts code and a Part Type Sort. Its
    ''' assembly may also get Panel Installation and Panel Hardware instructions.
    ''' </summary>
    Private Sub Add_1105W_MultiSlideDoorPanelsPartsList(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom, ByVal oPart As TormeVex.MultilevelBomPart)
        Dim sPartClass As String = ""
        Dim sPartType As String = ""
        Dim sProfile As String = ""
        Dim bAddInstruction As Boolean
        Dim oPartInstruction As TormeVex.MultilevelBomInstruction
        sPartClass = ""
        sPartType = ""
        sProfile = ""
        ' A missing instruction leaves its string empty. An empty class fails the class test
        ' below, so a part without Part Class is never tagged.
        If Not oPart.Instructions.Item("Part Class") Is Nothing Then
            sPartClass = oPart.Instructions.Item("Part Class").Value
        End If
        If Not oPart.Instructions.Item("Part Type") Is Nothing Then
            sPartType = oPart.Instructions.Item("Part Type").Value
        End If
        If Not oPart.Instructions.Item("Profile") Is Nothing Then
            sProfile = oPart.Instructions.Item("Profile").Value
        End If

        bAddInstruction = True
        'Aluminum Parts that are not Extrusions - DO NOT Add. 
        If sPartClass = "Wood Part" Or sPartClass = "Aluminum Extrusion" Then
            bAddInstruction = True
        Else
            ' Jumping to Peanut skips everything below, including the assembly-level instructions.
            ' An assembly therefore gets those only when at least one of its parts passes both
            ' filters and the BU filter.
            GoTo Peanut
        End If

        'Part Type exceptions and the rest covers
        Select Case sPartType
            ' The empty Case bodies let each listed type continue to the steps below; only Case
            ' Else exits.
            Case "Meeting Stile Filler Active"
                'Part exisit in SDS
            Case "Sash Weatherstrip"
            Case "Foam Corner Support"
            Case "Sill Weather Channel"
            Case "Panel Rollers"
            Case "Mortise Latch"
            Case "Aluminum Stationary Sash Bracket"
            Case "Interlock Weatherstrip"
            Case "Interlock Cover"
            Case "Astragal Weatherstrip"
            Case "Door Panel Extrusion"
            Case "Door Panel Cladding"
            Case "Bottom of Interlock Pad"
            Case "Top of Interlock Pad"
            Case "Bottom Rail Track End Pad"
            Case "Panel Roller"
            Case "Panel Roller Boot"
            Case "Rail Plug"
            Case "Stile Plug"
        Case Else
            GoTo Peanut
        End Select

        'By pass the bAddInstruction due to sash hinging
        If oAssembly.Name = "Sash - Center/Left" Or oAssembly.Name = "Sash - Center/Right" Then
            If Not oAssembly.Instructions.Item("Panel Hinging") Is Nothing Then
                If oAssembly.Instructions.Item("Panel Hinging").Value = "Active" Then
                    Dim tmp As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
                End If
            End If
        End If

        'Rework for filtering anodized part for BU primary material
        If sProfile.StartsWith("BU") Then
            ' The BU filter applies only when the profile begins with "BU". For example, profile
            ' "BU100" with Color "Mill" gets no instructions at all, because every later step sits
            ' inside the bAddInstruction test.
            If Not oPart.Instructions.Item("Color") Is Nothing Then
                If oPart.Instructions.Item("Color").Value = "Mill" Then
                    bAddInstruction = False
                End If
            End If
            If oPart.ID = "Anodized-Linetec" Then
                bAddInstruction = False
            End If
        End If

        If bAddInstruction Then
            ' Grouping By Part Type
            Dim sPartTypeFixed As String
            sPartTypeFixed = sPartType
            If sPartType = "Rail" And oPart.Description.Contains("Top") Then sPartTypeFixed = "Top Rail"
            If sPartType = "Rail" And oPart.Description.Contains("Bottom") Then sPartTypeFixed = "Bottom Rail"
            If sPartType = "Stile" And oPart.Description.Contains("Left") Then sPartTypeFixed = "Left Stile"
            If sPartType = "Stile" And oPart.Description.Contains("Right") Then sPartTypeFixed = "Right Stile"
            ' The Glass test runs last, so it overrides any grouping set above. For example, a
            ' Door Panel Extrusion whose description contains "Glass" is grouped as "Glass".
            If oPart.Description.Contains("Glass") Then sPartTypeFixed = "Glass"
            oPartInstruction = New TormeVex.MultilevelBomInstruction("1105W - Multi Slide Door Panel Parts List", sPartTypeFixed)
            ' Adding only when no instruction of that name exists means a second pass over the
            ' same part keeps the grouping from the first pass.
            If oPart.Instructions.Item(oPartInstruction.Name) Is Nothing Then
                oPart.Instructions.Add(oPartInstruction)
            End If
            Select Case sPartType
                Case "Top Rail"
                    AddNewPartInstruction(oPart, "Sort Parts", CStr(10))
                Case "Bottom Rail", "Rail"
                    AddNewPartInstruction(oPart, "Sort Parts", CStr(20))
                Case "Left Stile"
                    AddNewPartInstruction(oPart, "Sort Parts", CStr(30))
                Case "Right Stile", "Stile"
                    AddNewPartInstruction(oPart, "Sort Parts", CStr(40))
                Case "Door Panel Extrusion", "Door Panel Cladding"
                    ' Position words are tested in a fixed order: Left, then Right, then Head or
                    ' Top, then Sill or Bottom. A description such as "Left Bottom Cladding"
                    ' therefore gets 50, because Left matches first. A description with none of
                    ' the words gets 90.
                    If oPart.Description.Contains("Left") Then
                        AddNewPartInstruction(oPart, "Sort Parts", CStr(50))
                    ElseIf oPart.Description.Contains("Right") Then
                        AddNewPartInstruction(oPart, "Sort Parts", CStr(60))
                    ElseIf oPart.Description.Contains("Head") Or oPart.Description.Contains("Top") Then
                        AddNewPartInstruction(oPart, "Sort Parts", CStr(70))
                    ElseIf oPart.Description.Contains("Sill") Or oPart.Description.Contains("Bottom") Then
                        AddNewPartInstruction(oPart, "Sort Parts", CStr(80))
                    Else
                        AddNewPartInstruction(oPart, "Sort Parts", CStr(90))
                    End If
                Case "Glazing Bead"
                    ' Glazing beads use the same word order as above, with codes 100 to 140.
                    If oPart.Description.Contains("Left") Then
                        AddNewPartInstruction(oPart, "Sort Parts", CStr(100))
                    ElseIf oPart.Description.Contains("Right") Then
                        AddNewPartInstruction(oPart, "Sort Parts", CStr(110))
                    ElseIf oPart.Description.Contains("Head") Or oPart.Description.Contains("Top") Then
                        AddNewPartInstruction(oPart, "Sort Parts", CStr(120))
                    ElseIf oPart.Description.Contains("Sill") Or oPart.Description.Contains("Bottom") Then
                        AddNewPartInstruction(oPart, "Sort Parts", CStr(130))
                    Else
                        AddNewPartInstruction(oPart, "Sort Parts", CStr(140))
                    End If
                Case "Sash Interlock"
                    AddNewPartInstruction(oPart, "Sort Parts", CStr(150))
                Case "Sash Interlock Cover"
                    AddNewPartInstruction(oPart, "Sort Parts", CStr(160))
                Case "Extruded Meeting Stile Cover"
                    AddNewPartInstruction(oPart, "Sort Parts", CStr(170))
                Case "Astragal"
                    AddNewPartInstruction(oPart, "Sort Parts", CStr(180))
                Case "Astragal Base"
                    AddNewPartInstruction(oPart, "Sort Parts", CStr(185))
                Case "Astragal Margin Cover"
                    AddNewPartInstruction(oPart, "Sort Parts", CStr(190))
                Case Else
                    ' Any part type without its own case gets 1000, the largest code in this list.
                    AddNewPartInstruction(oPart, "Sort Parts", CStr(1000))
            End Select
            'Part Type Sort 1
            If oPart.Instructions.Item("Part Type Sort") Is Nothing Then
                ' The Part Type Sort of "1" is written only if the part has none yet, so a value
                ' set elsewhere is kept.
                AddNewPartInstruction(oPart, "Part Type Sort", "1")
            End If
            '============================================================================================================================
            'NOTES: Mull Applied on CC tab at WC Bug #3915 rollback instruction added as fix.
            If Not oAssembly.Instructions.Item("Panel Hinging") Is Nothing Then
                'Rev 001 Changes ITEM #58 in Attachment BUG#3841, only Fixed Sidelight insatllation
                '========================================================================================

                ' SCRUM#3663 'Frame Assembly' = 'Frame Setup and Stationary Panel(s) Installed' and Sash PB is Fixed/Side Light OG'n41883 
                '========================================================================================================================

                If Not oAssembly.Instructions.Item("Frame Assembly") Is Nothing Then
                    ' Panel Hinging is known to exist here because of the enclosing test, so
                    ' reading its Value cannot hit a missing instruction. Panel Installation is
                    ' set once, only for Sidelite or Fixed panels when Frame Assembly has exactly
                    ' this value, and an existing value is never replaced.
                    If oAssembly.Instructions.Item("Frame Assembly").Value = "Frame Setup and Stationary Panel(s) Installed" Then
                        If oAssembly.Instructions.Item("Panel Installation") Is Nothing And _
                        (oAssembly.Instructions.Item("Panel Hinging").Value = "Sidelite" Or oAssembly.Instructions.Item("Panel Hinging").Value = "Fixed") Then
                            AddNewAssemblyInstruction(oAssembly, "Panel Installation", "Stationary Panel Installed")
                        End If
                    End If
                End If
                'End of Rev 001 Changes


                ' SCRUM#4 - Panel Hardware is required to filled in MultSlide Model
                If Not oAssembly.Instructions.Item("Door Hardware") Is Nothing Then
                    ' Contains matches substrings, so any hinging value that includes "Active"
                    ' qualifies. The assembly's Door Hardware value is copied into Panel Hardware
                    ' only when Panel Hardware is still absent.
                    If oAssembly.Instructions.Item("Panel Hinging").Value.Contains("Active") = True And oAssembly.Instructions.Item("Panel Hardware") Is Nothing Then
                        AddNewAssemblyInstruction(oAssembly, "Panel Hardware", oAssembly.Instructions.Item("Door Hardware").Value)
                    End If
                End If
            End If
        End If
' Common exit label for parts rejected by the class or part-type filters.
Peanut:
    End Sub

    'Part Instructions needs to have Ship Loose = No for any where in value; else DO NOT Add in any cases. e.g: 5 x 20  Groups split within each PR# assembly per part type
    Private Sub Add_1104W_SlidingPatioFrameAssemblySchedule(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom)
        'Key                 Value
        '===============================================================================
        'Sort Parts         n = 0... increasing value when line item is Not ship loose 
        'Part Type Sort     A = Frame
        '                   B = Extension Jamb
        '                   C = Exterior/Interior Casing/Accessories
        '                   D = Mull Components
        '                   E = Other Assemblies
        '                   F = Hardware Runner

        Dim i As Integer = 0
        ' Processes every part of one assembly for the 1104W schedule. Parts whose Ship Loose
        ' value is "Yes" are skipped entirely. For the rest, listed hardware types and the two
        ' Bradedor IDs are excluded from the schedule. Every remaining part gets a finish
        ' instruction, a Part Type Sort, a running Sort Parts number and, for profiles 2520 and
        ' 2525, a Route Location.
        Dim oPart As TormeVex.MultilevelBomPart
        Dim bAddInstruction As Boolean
        Dim sPartClass As String
        Dim sPartType As String
        Dim sPartOrient As String
        Dim sAppliedTo As String
        Dim oPartInstruction As TormeVex.MultilevelBomInstruction
        Dim sPartTypeSort As String
        Dim bIs2WD As Boolean
        Dim bIs3WD As Boolean
        Dim bIs4WD As Boolean
        Dim dblProfileCutLength As Single
        Dim dblRouteLocation As Single

        For Each oPart In oAssembly.Parts
            ' Ship-loose parts are not counted in i, so the Sort Parts numbers stay consecutive
            ' across the parts that are scheduled.
            Dim sSLVal As String = GetInstructionValues(oPart.Instructions.Item("Ship Loose"))
            If sSLVal <> "Yes" Then
                sPartClass = ""
                sPartType = ""
                sPartOrient = ""
                sAppliedTo = ""

                '===============================================================================
                ' Instructions Exceptions
                '===============================================================================
                If Not oPart.Instructions.Item("Part Class") Is Nothing Then
                    sPartClass = oPart.Instructions.Item("Part Class").Value
                End If
                If Not oPart.Instructions.Item("Part Type") Is Nothing Then
                    sPartType = oPart.Instructions.Item("Part Type").Value
                End If
                If Not oPart.Instructions.Item("Part Orientation") Is Nothing Then
                    sPartOrient = oPart.Instructions.Item("Part Orientation").Value
                End If
                If Not oPart.Instructions.Item("Applied To") Is Nothing Then
                    sAppliedTo = oPart.Instructions.Item("Applied To").Value
                End If
                bAddInstruction = False
                Select Case sPartType
                    Case "HandleSet", "Dummy Handleset", "Astragal Plug", "Auxiliary Security Lock", _
                         "Auxiliary Security Lock Keeper", "Corner Key", "Strike", "End Key", _
                         "Surface Mount Keeper", "Keeper Shim", "Sill End Key Left", "Sill End Key Right", _
                         "Dust Block", "Panel Bumper", "Rail Plug", "Parting Stop Foam Plug", _
                         "Handle Set", "Paint"
                        ' Setting the flag to True here keeps the part out of the schedule,
                        ' because the schedule block below runs only when the flag is False.
                        bAddInstruction = True
                End Select

                'Check for Paint 
                If oPart.ID = "Bradedor Labor" Or oPart.ID = "Bradedor Overhead" Then
                    bAddInstruction = True
                End If

                '===============================================================================
                'ANODIZED
                '===============================================================================
                'Check for Anodized
                If sPartClass = "Aluminum Extrusion" Then
                    ' The color suffix is added to every aluminum extrusion that is not ship
                    ' loose, including excluded hardware. The Contains check stops a repeat run
                    ' from appending the color twice. For example, "Sill" with Color "Bronze"
                    ' becomes "Sill Bronze".
                    If Not oPart.Instructions.Item("Color") Is Nothing Then
                        If Not oPart.Description.Contains(oPart.Instructions.Item("Color").Value) Then
                            oPart.Description += " " & oPart.Instructions.Item("Color").Value
                        End If
                    End If
                End If

                'check values for the rest below
                If Not bAddInstruction Then

                    '===============================================================================
                    'INSTRUCTION
                    '===============================================================================
                    oPartInstruction = New TormeVex.MultilevelBomInstruction("1104W - Sliding Patio Frame Assembly Schedule", "Unfinished")
                    If sPartClass = "Wood Part" Then
                        'Check for Finished codes/colors
                        'Wood wouldn't be finished without a box with color
                        If Not oPart.Instructions.Item("Color") Is Nothing Then
                            ' A wood part is marked Finished only when it has a Color that is
                            ' neither empty nor "Unfinished". Otherwise it keeps the default
                            ' value, Unfinished.
                            If Not oPart.Instructions.Item("Color").Value = "Unfinished" And oPart.Instructions.Item("Color").Value.Length > 0 Then
                                oPartInstruction.Value = "Finished"
                            End If
                        End If
                    End If

                    'part assembly sort
                    sPartTypeSort = ""
                    ' The letter prefix orders assembly groups. For example, assembly "Frame" with
                    ' Profile "2520" gives "A-Frame-2520". Any assembly whose name contains "Mull
                    ' " collapses to "D-Mull Components-2520". A part with no Profile gets just
                    ' "F".
                    If Not oPart.Instructions.Item("Profile") Is Nothing Then
                        If oAssembly.Name = "Frame" Then
                            sPartTypeSort += "A" + "-" + oAssembly.Name
                        ElseIf oAssembly.Name.Contains("Extension Jamb") Then
                            sPartTypeSort += "B" + "-" + oAssembly.Name
                        ElseIf oAssembly.Name = "Exterior Casing/Accessories" Or oAssembly.Name = "Interior Casing/Accessories" Then
                            sPartTypeSort += "C" + "-" + oAssembly.Name
                        ElseIf oAssembly.Name.Contains("Mull ") Then
                            sPartTypeSort += "D" + "-Mull Components"
                        Else
                            sPartTypeSort += "E" + "-" + oAssembly.Name
                        End If
                        sPartTypeSort += "-" + oPart.Instructions.Item("Profile").Value
                    ElseIf oPart.Instructions.Item("Profile") Is Nothing Then
                        sPartTypeSort += "F" 'Hardware Runner
                    End If

                    '===============================================================================
                    'ADD PART TYPE SORT 
                    '===============================================================================
                    AddNewPartInstruction(oPart, "Part Type Sort", sPartTypeSort)
                    '===============================================================================
                    'ADD PART INSTRUCTION
                    '===============================================================================
                    oPart.Instructions.Add(oPartInstruction)
                    ' i starts at 0 on each call, so numbering restarts for every assembly. The
                    ' third scheduled part of an assembly gets "2".
                    AddNewPartInstruction(oPart, "Sort Parts", CStr(i))
                    i += 1

                    '===============================================================================
                    'Profile 2520 Route Location
                    '===============================================================================
                    If Not oPart.Instructions.Item("Profile") Is Nothing Then
                        If Not oPart.Instructions.Item("Cut Length") Is Nothing Then
                            ' The width checks are tested in the order two, three, four below; the
                            ' first true one decides the offset.
                            bIs2WD = CC_IsTwoWide(oWindow)
                            bIs3WD = CC_IsThreeWide(oWindow)
                            bIs4WD = CC_IsFourWide(oWindow)
                            Select Case oPart.Instructions.Item("Profile").Value
                                Case "2520"
                                    dblRouteLocation = 0
                                    ' CSng throws if the Cut Length value is not numeric text.
                                    dblProfileCutLength = CSng(oPart.Instructions.Item("Cut Length").Value)
                                    If bIs2WD Then
                                        ' For example, a cut length of 48 on a two-wide unit gives
                                        ' 24 - 1.84375 = 22.15625. On a three-wide unit it gives
                                        ' 16 + 2.28125 = 18.28125. On a four-wide unit it gives 12
                                        ' - 0.5625 = 11.4375.
                                        dblRouteLocation = ((dblProfileCutLength / 2) - 1.84375)
                                    ElseIf bIs3WD Then
                                        dblRouteLocation = ((dblProfileCutLength / 3) + 2.28125)
                                    ElseIf bIs4WD Then
                                        dblRouteLocation = ((dblProfileCutLength / 4) - 0.5625)
                                    End If
                                    ' If none of the width checks is true, the location stays 0
                                    ' and "0" is written. CStr formats the number using the
                                    ' current culture.
                                    AddNewPartInstruction(oPart, "Route Location", CStr(dblRouteLocation))
                                Case "2525"
                                    dblRouteLocation = 0
                                    dblProfileCutLength = CSng(oPart.Instructions.Item("Cut Length").Value)
                                    If bIs2WD Then
                                        dblRouteLocation = ((dblProfileCutLength / 2) - 1.84375)
                                    ElseIf bIs3WD Then
                                        dblRouteLocation = ((dblProfileCutLength / 3) + 2.28125)
                                    ElseIf bIs4WD Then
                                        ' Profile 2525 differs from 2520 only in the four-wide
                                        ' offset. A cut length of 48 gives 12 - 2.03125 = 9.96875.
                                        dblRouteLocation = ((dblProfileCutLength / 4) - 2.03125)
                                    End If
                                    AddNewPartInstruction(oPart, "Route Location", CStr(dblRouteLocation))
                            End Select
                        End If
                    End If
                End If
            End If
        Next
        ' Line-item summaries are built only when the parent's first BOM entry is the "Parent
        ' Window Assembly Instructions" assembly.
        If Not oWindow.ParentCommon.MultiLevelBOM Is Nothing Then
            If oWindow.ParentCommon.MultiLevelBOM.Count > 0 Then
                If oWindow.ParentCommon.MultiLevelBOM(0).Name = "Parent Window Assembly Instructions" Then
                    If Not oWindow.ParentCommon Is Nothing Then
                        Dim sHinging As String = ""
                        Dim sHardware As String = ""
                        Dim sProductCodes As String = ""
                        Dim oWind As WeltaRia.AWindow
                        For Each oWind In oWindow.ParentCommon.Windows
                            ' Only sliding-door windows that have at least one BOM entry
                            ' contribute. Values are read from each window's first BOM entry.
                            If CC_IsSlidingDoor(oWind) Then
                                If Not oWind.MultiLevelBOM Is Nothing Then
                                    If oWind.MultiLevelBOM.Count > 0 Then
                                        If Not oWind.MultiLevelBOM(0).Instructions.Item("Hinging") Is Nothing Then
                                            ' Values are joined with ", " in window order. For
                                            ' example, two doors with hinging "Active" and "Fixed"
                                            ' give "Active, Fixed".
                                            If sHinging = "" Then
                                                sHinging = oWind.MultiLevelBOM(0).Instructions.Item("Hinging").Value
                                            Else
                                                sHinging += ", " & oWind.MultiLevelBOM(0).Instructions.Item("Hinging").Value
                                            End If
                                        End If
                                        If Not oWind.MultiLevelBOM(0).Instructions.Item("Door Hardware") Is Nothing Then
                                            If sHardware = "" Then
                                                sHardware = oWind.MultiLevelBOM(0).Instructions.Item("Door Hardware").Value
                                            Else
                                                sHardware += ", " & oWind.MultiLevelBOM(0).Instructions.Item("Door Hardware").Value
                                            End If
                                        End If
                                        If Not oWind.MultiLevelBOM(0).Instructions.Item("Product Code") Is Nothing Then
                                            If sProductCodes = "" Then
                                                sProductCodes = oWind.MultiLevelBOM(0).Instructions.Item("Product Code").Value
                                            Else
                                                sProductCodes += ", " & oWind.MultiLevelBOM(0).Instructions.Item("Product Code").Value
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        If oWindow.ParentCommon.MultiLevelBOM(0).Instructions.Item("Line Item Hinging") Is Nothing Then
                            ' Each summary is written only when absent, so the first call for any
                            ' window under this parent sets it and later calls leave it unchanged.
                            ' If no sliding door supplied a value, an empty string is written.
                            AddNewAssemblyInstruction(oWindow.ParentCommon.MultiLevelBOM(0), "Line Item Hinging", sHinging)
                        End If
                        If oWindow.ParentCommon.MultiLevelBOM(0).Instructions.Item("Line Item Door Hardware") Is Nothing Then
                            AddNewAssemblyInstruction(oWindow.ParentCommon.MultiLevelBOM(0), "Line Item Door Hardware", sHardware)
                        End If
                        If oWindow.ParentCommon.MultiLevelBOM(0).Instructions.Item("Line Item Product Codes") Is Nothing Then
                            AddNewAssemblyInstruction(oWindow.ParentCommon.MultiLevelBOM(0), "Line Item Product Codes", sProductCodes)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

#End Region

#Region "PDL Part Components"

    '   Situation: Exterior cut on interior PDL; Interior cut on exterior PD
    '   PDL Cut Lists Instructions – Wood (1089/1090)
    '   Extrusion  
    '   Exterior (1090W)
    '   Aluminum extrusion(40 parts)
    '   Has a length (not route list)
    '   Extrusion with Profile
    '   Wood (1089 1090)
    '   Has a height and and width (not a route list)
    '   Is not a wood kit(F#Vo0407)
    '   Is not a split detail layout partAstragal
    '   Item175 Remove B8807, B8803, B8804

    Private Sub Add_1089W_InteriorPDLPartsCutList(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom, ByVal oPart As TormeVex.MultilevelBomPart, ByVal strProductionLine As String)
        ' Any part with both Cut Length and Profile gets the 1089W instruction, valued with the
        ' production line passed in. A new instruction is added on every call, without checking
        ' for an existing one.
        If Not oPart.Instructions.Item("Cut Length") Is Nothing And Not oPart.Instructions.Item("Profile") Is Nothing Then
            Dim oInstruction As TormeVex.MultilevelBomInstruction
            oInstruction = New TormeVex.MultilevelBomInstruction("1089W - Interior PDL Parts Cut List", strProductionLine)
            oPart.Instructions.Add(oInstruction)
        End If
    End Sub

    Private Sub Add_1090W_ExteriorPDLPartsCutList(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom, ByVal oPart As TormeVex.MultilevelBomPart, ByVal strProductionLine As String)
        ' The 1090W instruction requires Cut Length, Profile, an Aluminum Extrusion class and a
        ' Bar Size (Fractional Inches) instruction.
        If Not oPart.Instructions.Item("Cut Length") Is Nothing And Not oPart.Instructions.Item("Profile") Is Nothing Then
            If Not oPart.Instructions.Item("Part Class") Is Nothing Then
                If oPart.Instructions.Item("Part Class").Value = "Aluminum Extrusion" Then
                    If Not oPart.Instructions.Item("Bar Size (Fractional Inches)") Is Nothing Then
                        Select Case oPart.Instructions.Item("Profile").Value
                            ' Profiles B8807, B8803 and B8804 match empty cases and so get no
                            ' instruction; every other profile falls to Case Else.
                            Case "B8807"
                            Case "B8803"
                            Case "B8804"
                            Case Else
                                Dim oInstruction As TormeVex.MultilevelBomInstruction
                                oInstruction = New TormeVex.MultilevelBomInstruction("1090W - Exterior PDL Parts Cut List", strProductionLine)
                                oPart.Instructions.Add(oInstruction)
                        End Select
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds the 1119W cart label to bar parts of assemblies with the Bradedor PDL route code, then
    ''' repeats for every sub-assembly.
    ''' </summary>
    Private Sub Add_1119W_PDLCartLabel(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom)
        '**NOTE - Does not add label for BOM parts on OT or RC tabs** 
        '-Part Instruction added to lineal material parts with word 'PDL' 
        'in the part description. 
        '-Part is added once per part per assembly
        '-Lineal part is identified (rates 1 or 2 and has a profile) and will 
        'add a 'Lite Bar Qty' instruction for each unique instance of the word 
        '‘PDL’ on the part line in Paradigm in the Parts BOM.  (Woodclad part 
        'WC652 will have a ‘Lite Bar Qty’  of 2 as this part contains TWO types 
        'of lineal material grilles as evidenced by the two instances where the 
        'word ‘PDL’ is found in the part line.
        '***Note Add labels to assemblies only if the any exists in the structure of:
        'Bradedor PDL
        If BOM_CheckRouteCodeExist(oAssembly, "Bradedor PDL") Then
            ' The production line from the Sash question is preferred. If it is empty, the Unit
            ' question's value is used.
            Dim sPDL As String = GetProductionLine_Units_Wood(oWindow, "Sash")

            If sPDL.Length = 0 Then
                sPDL = GetProductionLine_Units_Wood(oWindow, "Unit")
            End If
            If CC_IsComponentPartsPDLKit(oWindow) Then
                ' Leaving here also skips the recursive loop at the end, so no sub-assembly below
                ' this one is labeled.
                Exit Sub
            End If

            Dim bBoolInterBar As Boolean = False
            Dim bBoolExteBar As Boolean = False
            Dim oPart As TormeVex.MultilevelBomPart
            Dim PartInstruct As TormeVex.MultilevelBomInstruction

            ' The first pass checks whether the assembly holds any interior bar. A part counts as
            ' interior if its Bar Location is "Interior" or if it is a Wood Part of type K-Bar.
            For Each oPart In oAssembly.Parts
                If GetInstructionValues(oPart.Instructions.Item("Bar Location")) = "Interior" Or _
                            (GetInstructionValues(oPart.Instructions.Item("Part Type")) = "K-Bar" And _
                             GetInstructionValues(oPart.Instructions.Item("Part Class")) = "Wood Part") Then
                    bBoolInterBar = True
                Else
                    bBoolExteBar = True
                End If
            Next

            For Each oPart In oAssembly.Parts
                ' If any interior bar exists, only parts whose Bar Location is "Interior" are
                ' labeled. Otherwise only "Exterior" parts are labeled. In an assembly named
                ' K-Bar, every part is labeled. In all cases the part needs both Cut Length and
                ' Profile. For example, an assembly with one interior and two exterior bars labels
                ' only the interior one.
                If ((bBoolInterBar And GetInstructionValues(oPart.Instructions.Item("Bar Location")) = "Interior") Or _
                    (Not bBoolInterBar And GetInstructionValues(oPart.Instructions.Item("Bar Location")) = "Exterior") Or _
                        oAssembly.Name = "K-Bar") AndAlso (Not oPart.Instructions.Item("Cut Length") Is Nothing And Not oPart.Instructions.Item("Profile") Is Nothing) Then
                    ' Each qualifying part gets a new label instruction valued with the production
                    ' line chosen above. No check is made for an existing label.
                    PartInstruct = New TormeVex.MultilevelBomInstruction("1119W - PDL Cart Label", sPDL)
                    oPart.Instructions.Add(PartInstruct)
                End If
            Next
        End If

        'Creating a new condition to call itself to be used recursively to check parts of sub-assemblies after the parts of window assembly
        Dim oSubAssy As TormeVex.MultilevelBom

        ' Recursion runs whether or not this assembly had the route code, so labels can be added
        ' at any depth of the BOM tree.
        For Each oSubAssy In oAssembly
            Add_1119W_PDLCartLabel(oWindow, oSubAssy)
        Next
    End Sub

#End Region
#End Region

End Class
