' Four recursive routines walk one window's multilevel bill of materials and stamp station
' instructions onto its parts, one station per routine (1311W, 1312W, 1330W, 1331W). Each call
' first matches the assembly name to a station text whose leading number sets the group order. It
' then gives each qualifying part three instructions: a "Part Type Sort" grouping key, a "Sort
' Parts" position and the station text. After that it recurses into every child assembly with the
' same window. The position counter is local, so it restarts at zero for each assembly visited.
Imports WeltaRia
Imports TormeVex
Imports System.Math
Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region "Add BOM Instructions"

    ''' <summary>
    ''' The branches are tested in order, so a name containing both "Frame" and "Sash" takes the
    ''' frame branch. Only assemblies that match a branch get parts stamped, but the recursion at
    ''' the end still visits every child.
    ''' </summary>
    Private Sub Add_1311W_CasementFrameAssembly(ByVal oWindow As ParadigmPlus.AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom)
        ' Box Size is the frame text used when no frame group containing this window is found
        ' below.
        Dim sSizeText As String = GetInstructionValues(oAssembly.Instructions("Box Size"))
        Dim sSashCovingWidth As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
        Dim isSashKit As Boolean = CSSharedFunctions.CC_IsSashKit(oWindow)
        Dim sJambsApplied As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied", True, "")
        Dim sProductTreeName As String = CSSharedFunctions.CustomString("ReturnProductTreeName", Nothing, oWindow)
        ' The sash OSM sizes come from this assembly's own instructions, not from a parent's.
        Dim sOSMWidth As String = GetInstructionValues(oAssembly.Instructions("Sash OSM Width (Fractional Inches)"))
        Dim sOSMHeight As String = GetInstructionValues(oAssembly.Instructions("Sash OSM Height (Fractional Inches)"))
        Dim sExtJambDepth As String
        Dim sExtCasingSize As String
        Dim sUnitOverall As String
        Dim sOverallHeight As String
        Dim sOverallWidth As String
        Dim sInstructionValue As String = ""

        ' The frame size is the bounding box of every window in the frame group that holds this
        ' window, so a group of mulled units reports one overall size.
        If oAssembly.Name.Contains("Frame") Then
            sInstructionValue = "10 Frame - Frame Size " & sSizeText

            Dim oFrameGroups As FrameGroupCollection = CSSharedFunctions.GetCommonFrameGroups(oWindow)
            ' When there are no groups, or no group holds the window, the label keeps the Box Size
            ' text set above.
            If Not oFrameGroups Is Nothing AndAlso oFrameGroups.Count > 0 Then
                For Each oFrameGroup As FrameGroup In oFrameGroups
                    If oFrameGroup.WIDs.Contains(oWindow) Then
                        ' -999 marks a bound not yet set, so the first window in the group always
                        ' initialises all four bounds.
                        Dim iMinX As Single = -999
                        Dim iMinY As Single = -999
                        Dim iMaxX As Single = -999
                        Dim iMaxY As Single = -999
                        For Each oFrameWindow As Window In oFrameGroup.WIDs
                            If iMinX = -999 Or iMinX > oFrameWindow.StartX Then
                                iMinX = oFrameWindow.StartX
                            End If
                            If iMinY = -999 Or iMinY > oFrameWindow.StartY Then
                                iMinY = oFrameWindow.StartY
                            End If
                            ' Example: windows at StartX 0 with width 30 and at StartX 30 with
                            ' width 24 give minX 0 and maxX 54, so the overall width is 54.
                            If iMaxX = -999 Or iMaxX < (oFrameWindow.StartX + oFrameWindow.Width) Then
                                iMaxX = oFrameWindow.StartX + oFrameWindow.Width
                            End If
                            If iMaxY = -999 Or iMaxY < (oFrameWindow.StartY + oFrameWindow.Height) Then
                                iMaxY = oFrameWindow.StartY + oFrameWindow.Height
                            End If
                        Next

                        ' The span is rounded to the nearest 1/64 inch and followed by an inch
                        ' mark.
                        sOverallWidth = GeneralMath.ConvertDecimalToFraction(iMaxX - iMinX, (1 / 64), GeneralMath.RoundDirection.Nearest) & """"
                        sOverallHeight = GeneralMath.ConvertDecimalToFraction(iMaxY - iMinY, (1 / 64), GeneralMath.RoundDirection.Nearest) & """"

                        sInstructionValue = "10 Frame - Frame Size " & sOverallWidth & " X " & sOverallHeight
                        ' Only the first group containing the window is used.
                        Exit For
                    End If
                Next
            End If
        ElseIf oAssembly.Name.Contains("Sash") Then
            ' Example: an assembly named "Sash Left" with OSM values 24 and 36 produces "20 Sash
            ' Left - Sash OSM 24 X 36".
            sInstructionValue = "20 " & oAssembly.Name & " - Sash OSM " & sOSMWidth & " X " & sOSMHeight
        ElseIf oAssembly.Name = "Exterior Casing/Accessories" Then
            ' The casing size is read from the wrapping, while the overall unit dimensions come
            ' from this assembly's instructions.
            sExtCasingSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
            sInstructionValue = "50 " & oAssembly.Name & " -  " & sExtCasingSize
            sUnitOverall = GetInstructionValues(oAssembly.Instructions("Overall Unit Dimension Width (Fractional Inches)"))
            sOverallHeight = GetInstructionValues(oAssembly.Instructions("Overall Unit Dimension Height (Fractional Inches)"))
            sInstructionValue &= ", Overall Unit Dimension: " & sUnitOverall & " X " & sOverallHeight
        ElseIf oAssembly.Name.Contains("Extension Jambs") Then
            sExtJambDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
            sInstructionValue = "60 " & oAssembly.Name & " -  " & sExtJambDepth
        ElseIf oAssembly.Name.StartsWith("Mull") Then
            sInstructionValue = "70 " & oAssembly.Name
        ElseIf oAssembly.Name.Contains("Screen") Then
            sInstructionValue = "75 " & oAssembly.Name
        End If

        ' An empty label means the assembly matched no branch, so none of its own parts are
        ' stamped.
        If sInstructionValue <> "" Then
            Dim iPartCounter As Integer = 0
            For Each oPart As MultilevelBomPart In oAssembly.Parts
                ' Parts marked Ship Loose on the exterior casing are passed over, and they take no
                ' position number.
                If oAssembly.Name = "Exterior Casing/Accessories" AndAlso GetInstructionValues(oPart.Instructions("Ship Loose")) = "Yes" Then
                    Continue For
                End If

                ' The Mull Type test reads the assembly's instruction, not the part's, so a
                ' FieldMull assembly skips every one of its parts. The name test uses Contains,
                ' which is wider than the StartsWith("Mull") test that chose the label.
                If oAssembly.Name.Contains("Mull") AndAlso GetInstructionValues(oAssembly.Instructions("Mull Type")) = "FieldMull" Then
                    Continue For
                End If

                ' For Bay or Bow products whose jambs are not applied, extension jamb parts go to
                ' the 1207W ship-loose list instead. They get no sort key, no position and no
                ' 1311W instruction.
                If oAssembly.Name.Contains("Extension Jambs") And sJambsApplied = "No" And (sProductTreeName.Contains("Bay") Or sProductTreeName.Contains("Bow")) Then
                    AddNewPartInstruction(oPart, "1207W - Ship Loose Parts List", "10 - Extension Jambs")
                Else
                    ' Parts flagged as a loose hardware kit are left off the station entirely.
                    If GetInstructionValues(oPart.Instructions("Loose Marvel Hardware Kit")) = "Yes" Then
                        Continue For
                    End If

                    Dim sProfile As String = GetInstructionValues(oPart.Instructions("Profile"))
                    Dim sPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))

                    ' BPT profiles and the two Bradedor cost lines are left off the station list.
                    If sProfile = "BPT" Then
                        Continue For
                    ElseIf oPart.ID = "Bradedor Labor" Or oPart.ID = "Bradedor Overhead" Then
                        Continue For
                    End If

                    ' The key sorts by letter first: A is an assembly named exactly "Frame", B
                    ' extension jambs, C exterior or interior casing, D any mull, E anything else,
                    ' and F a part with no Profile instruction. Example: profile P in "Frame"
                    ' gives "A-Frame-P".
                    Dim sPartTypeSort As String = ""
                    If Not oPart.Instructions("Profile") Is Nothing Then
                        If oAssembly.Name = "Frame" Then
                            sPartTypeSort &= "A-" & oAssembly.Name
                        ElseIf oAssembly.Name.Contains("Extension Jamb") Then
                            sPartTypeSort &= "B-" & oAssembly.Name
                        ElseIf oAssembly.Name = "Exterior Casing/Accessories" Or oAssembly.Name = "Interior Casing/Accessories" Then
                            sPartTypeSort &= "C-" & oAssembly.Name
                        ElseIf oAssembly.Name.Contains("Mull ") Then
                            ' "Mull " with its trailing space matches names such as "Mull 2".
                            ' Every such assembly shares the single group "D-Mull Components",
                            ' followed by the profile.
                            sPartTypeSort &= "D-Mull Components"
                        Else
                            sPartTypeSort &= "E-" & oAssembly.Name
                        End If
                        sPartTypeSort &= "-" & oPart.Instructions("Profile").Value
                    ElseIf oPart.Instructions("Profile") Is Nothing Then
                        sPartTypeSort &= "F"
                    End If
                    AddNewPartInstruction(oPart, "Part Type Sort", sPartTypeSort)

                    ' The counter advances only for stamped parts, so the stamped parts of one
                    ' assembly are numbered 0, 1, 2 and so on with no gaps, in part order.
                    AddNewPartInstruction(oPart, "Sort Parts", iPartCounter)
                    iPartCounter += 1

                    AddNewPartInstruction(oPart, "1311W - Casement Frame Assembly", sInstructionValue)
                End If
            Next
        End If

        ' Depth-first, parent before children; each child is handled as a fresh call with its own
        ' label and counter.
        For Each oSubAssembly As MultilevelBom In oAssembly
            Add_1311W_CasementFrameAssembly(oWindow, oSubAssembly)
        Next
    End Sub


    ''' <summary>
    ''' Mirrors the 1311W routine but labels sash, hardware and glass assemblies with the glass
    ''' size. It also tags each matching assembly itself with the unit's visual indicator.
    ''' </summary>
    Private Sub Add_1312W_CasementSashAssembly(ByVal oWindow As ParadigmPlus.AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom)
        Dim sSizeText As String = GetInstructionValues(oAssembly.Instructions("Box Size"))
        Dim sOSMWidth As String = GetInstructionValues(oAssembly.Instructions("Sash OSM Width (Fractional Inches)"))
        Dim sOSMHeight As String = GetInstructionValues(oAssembly.Instructions("Sash OSM Height (Fractional Inches)"))
        ' The glass sizes are always read from the assembly being visited, even when the label's
        ' name comes from a parent sash.
        Dim sGlassWidth As String = GetInstructionValues(oAssembly.Instructions("Actual Glass Width (Fractional Inches)"))
        Dim sGlassHeight As String = GetInstructionValues(oAssembly.Instructions("Actual Glass Height (Fractional Inches)"))
        Dim sGlassOSM As String = GetInstructionValues(oAssembly.Instructions("Glass OSM"))
        Dim sExtCasingSize As String
        Dim sVisualUnit As String = oWindow.VisualIndicator
        Dim sInstructionValue As String = ""
        Dim sExtJambDepth As String
        Dim sOverallHeight As String
        Dim sOverallWidth As String

        If oAssembly.Name.Contains("Frame") Then
            sInstructionValue = "10 Frame - Frame Size " & sSizeText
        ElseIf oAssembly.Name.Contains("Sash") Or oAssembly.Name = "Hardware" Then
            ' When the parent assembly's name contains "Sash", its name heads the label, so
            ' hardware or glass nested in a sash is grouped under that sash.
            Dim oSashAssembly As MultilevelBom = CSSharedFunctions.BOM_GetParentAssembly(oWindow.ParentCommon, oAssembly)
            If Not oSashAssembly Is Nothing AndAlso oSashAssembly.Name.Contains("Sash") Then
                sOSMWidth = GetInstructionValues(oSashAssembly.Instructions("Sash OSM Width (Fractional Inches)"))
                sOSMHeight = GetInstructionValues(oSashAssembly.Instructions("Sash OSM Height (Fractional Inches)"))
                sInstructionValue = "20 " & oSashAssembly.Name & " - Unit " & sVisualUnit & " - Glass Size " & sGlassWidth & " X " & sGlassHeight
            End If

            ' With no sash parent, the assembly's own name is used instead, so the label is never
            ' left empty once this branch is taken.
            If sInstructionValue = "" Then
                sInstructionValue = "20 " & oAssembly.Name & " - Unit " & sVisualUnit & " - Glass Size " & sGlassWidth & " X " & sGlassHeight
            End If
        ElseIf oAssembly.Name.StartsWith("Glass") Then
            Dim oSashAssembly As MultilevelBom = CSSharedFunctions.BOM_GetParentAssembly(oWindow.ParentCommon, oAssembly)
            If Not oSashAssembly Is Nothing AndAlso oSashAssembly.Name.Contains("Sash") Then
                sOSMWidth = GetInstructionValues(oSashAssembly.Instructions("Sash OSM Width (Fractional Inches)"))
                sOSMHeight = GetInstructionValues(oSashAssembly.Instructions("Sash OSM Height (Fractional Inches)"))
                sInstructionValue = "20 " & oSashAssembly.Name & " - Unit " & sVisualUnit & " - Glass Size " & sGlassWidth & " X " & sGlassHeight
            End If

            If sInstructionValue = "" Then
                sInstructionValue = "20 " & oAssembly.Name & " - Unit " & sVisualUnit & " - Glass Size " & sGlassWidth & " X " & sGlassHeight
            End If
        ElseIf oAssembly.Name = "Exterior Casing/Accessories" Then
            sExtCasingSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
            sInstructionValue = "50 " & oAssembly.Name & " -  " & sExtCasingSize
            sOverallWidth = GetInstructionValues(oAssembly.Instructions("Overall Unit Dimension Width (Fractional Inches)"))
            sOverallHeight = GetInstructionValues(oAssembly.Instructions("Overall Unit Dimension Height (Fractional Inches)"))
            sInstructionValue &= ", Overall Unit Dimension: " & sOverallWidth & " X " & sOverallHeight
        ElseIf oAssembly.Name = "Extension Jambs" Then
            sExtJambDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
            sInstructionValue = "60 " & oAssembly.Name & " -  " & sExtJambDepth
        ElseIf oAssembly.Name.StartsWith("Mull") Then
            sInstructionValue = "70 " & oAssembly.Name
        ElseIf oAssembly.Name.Contains("PDL") Then
            sInstructionValue = "80 " & oAssembly.Name
        End If

        If sInstructionValue <> "" Then
            ' The assembly-level tag is added once per matching assembly, before any of its parts
            ' are looked at.
            AddNewAssemblyInstruction(oAssembly, "1312W - Casement Sash Assembly", "Unit " & oWindow.VisualIndicator.ToString)
            Dim iPartCounter As Integer = 0
            For Each oPart As MultilevelBomPart In oAssembly.Parts
                Dim sProfile As String = GetInstructionValues(oPart.Instructions("Profile"))
                Dim sPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))

                If sProfile = "BPT" Then
                    Continue For
                ElseIf Not oPart.Instructions("1312W - Casement Sash Assembly") Is Nothing Then
                    Continue For
                ElseIf oPart.ID = "Bradedor Labor" Or oPart.ID = "Bradedor Overhead" Then
                    Continue For
                End If

                ' Same A–F key as in the 1311W routine.
                Dim sPartTypeSort As String = ""
                If Not oPart.Instructions("Profile") Is Nothing Then
                    If oAssembly.Name = "Frame" Then
                        sPartTypeSort &= "A-" & oAssembly.Name
                    ElseIf oAssembly.Name.Contains("Extension Jamb") Then
                        sPartTypeSort &= "B-" & oAssembly.Name
                    ElseIf oAssembly.Name = "Exterior Casing/Accessories" Or oAssembly.Name = "Interior Casing/Accessories" Then
                        sPartTypeSort &= "C-" & oAssembly.Name
                    ElseIf oAssembly.Name.Contains("Mull ") Then
                        sPartTypeSort &= "D-Mull Components"
                    Else
                        sPartTypeSort &= "E-" & oAssembly.Name
                    End If
                    sPartTypeSort &= "-" & oPart.Instructions("Profile").Value
                ElseIf oPart.Instructions("Profile") Is Nothing Then
                    sPartTypeSort &= "F"
                End If
                AddNewPartInstruction(oPart, "Part Type Sort", sPartTypeSort)

                AddNewPartInstruction(oPart, "Sort Parts", iPartCounter)
                iPartCounter += 1

                AddNewPartInstruction(oPart, "1312W - Casement Sash Assembly", sInstructionValue)
            Next
        End If

        For Each oSubAssembly As MultilevelBom In oAssembly
            Add_1312W_CasementSashAssembly(oWindow, oSubAssembly)
        Next
    End Sub


    ''' <summary>
    ''' Covers only extension jamb and mull assemblies, and uses fixed labels rather than the
    ''' assembly name. Example: a jamb depth of 4 9/16 gives "60 Extension Jambs -  4 9/16".
    ''' </summary>
    Private Sub Add_1330W_CasementExtensionJambsAndCasingList(ByVal oWindow As ParadigmPlus.AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom)
        Dim sSizeText As String = GetInstructionValues(oAssembly.Instructions("Box Size"))
        Dim sSashCovingWidth As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
        Dim isSashKit As Boolean = CSSharedFunctions.CC_IsSashKit(oWindow)
        Dim sJambsApplied As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied", True, "")
        Dim sProductTreeName As String = CSSharedFunctions.CustomString("ReturnProductTreeName", Nothing, oWindow)
        Dim sOSMWidth As String = GetInstructionValues(oAssembly.Instructions("Sash OSM Width (Fractional Inches)"))
        Dim sOSMHeight As String = GetInstructionValues(oAssembly.Instructions("Sash OSM Height (Fractional Inches)"))
        Dim sExtJambDepth As String
        Dim sInstructionValue As String = ""

        If oAssembly.Name.Contains("Extension Jambs") Then
            sExtJambDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
            sInstructionValue = "60 Extension Jambs -  " & sExtJambDepth
        ElseIf oAssembly.Name.StartsWith("Mull") Then
            sInstructionValue = "70 Interior Mull Casing"
        End If

        If sInstructionValue <> "" Then
            Dim iPartCounter As Integer = 0
            For Each oPart As MultilevelBomPart In oAssembly.Parts
                ' Parts that CheckIfPartIsNormallyOnReports rejects are skipped before any other
                ' test.
                If Not CheckIfPartIsNormallyOnReports(oPart) Then Continue For

                If oAssembly.Name.Contains("Mull") AndAlso GetInstructionValues(oAssembly.Instructions("Mull Type")) = "FieldMull" Then
                    Continue For
                End If

                ' The same Bay/Bow ship-loose routing as in the 1311W routine; such parts get no
                ' 1330W instruction.
                If oAssembly.Name.Contains("Extension Jambs") And sJambsApplied = "No" And (sProductTreeName.Contains("Bay") Or sProductTreeName.Contains("Bow")) Then
                    AddNewPartInstruction(oPart, "1207W - Ship Loose Parts List", "10 - Extension Jambs")
                Else
                    Dim sProfile As String = GetInstructionValues(oPart.Instructions("Profile"))
                    Dim sPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))

                    If sProfile = "BPT" Then
                        Continue For
                    End If

                    ' Declared as Object so that a label replaced per part can be passed through
                    ' unchanged; by default it is the assembly's label.
                    Dim sInstructionSort As Object = sInstructionValue

                    ' Inside mull assemblies only Interior Mull Casing and Mull Filler parts are
                    ' stamped. Any other part is passed over without a position number.
                    If oAssembly.Name.Contains("Extension Jamb") Or sPartType = "Interior Mull Casing" Or sPartType = "Mull Filler" Then
                        Dim sPartTypeSort As String = ""
                        If Not oPart.Instructions("Profile") Is Nothing Then
                            If oAssembly.Name.Contains("Extension Jamb") Then
                                sPartTypeSort &= "B-" & oAssembly.Name
                            ElseIf oAssembly.Name = "Interior Casing/Accessories" Then
                                sPartTypeSort &= "C-" & oAssembly.Name
                            ElseIf oAssembly.Name.Contains("Mull ") Then
                                sPartTypeSort &= "D-Mull Components"
                            Else
                                sPartTypeSort &= "E-" & oAssembly.Name
                            End If
                            sPartTypeSort &= "-" & oPart.Instructions("Profile").Value

                            ' A Mull Filler with a Profile instruction is placed in its own "75
                            ' Mull Filler" group, between the 70 mull casing group and anything
                            ' numbered higher. A filler without a profile keeps the "70 Interior
                            ' Mull Casing" label.
                            If sPartType = "Mull Filler" Then
                                sInstructionSort = "75 Mull Filler"
                            End If
                        ElseIf oPart.Instructions("Profile") Is Nothing Then
                            ' Only parts with no Profile instruction reach here, so they get the
                            ' bare key "F".
                            sPartTypeSort &= "F"
                        End If
                        AddNewPartInstruction(oPart, "Part Type Sort", sPartTypeSort)

                        AddNewPartInstruction(oPart, "Sort Parts", iPartCounter)
                        iPartCounter += 1

                        AddNewPartInstruction(oPart, "1330W - Casement Extension Jambs And Casings List", sInstructionSort)
                    End If
                End If
            Next
        End If

        For Each oSubAssembly As MultilevelBom In oAssembly
            Add_1330W_CasementExtensionJambsAndCasingList(oWindow, oSubAssembly)
        Next
    End Sub


    ''' <summary>
    ''' Lists stops and covers. Frame and mull assemblies share the "10 Stops" group. Screen
    ''' assemblies give "75 Screen Covers", and sash assemblies do so only when the product tree
    ''' name is exactly "French Casement".
    ''' </summary>
    Private Sub Add_1331W_CasementStopsAndCoversList(ByVal oWindow As ParadigmPlus.AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom)
        Dim sSizeText As String = GetInstructionValues(oAssembly.Instructions("Box Size"))
        Dim sSashCovingWidth As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
        Dim isSashKit As Boolean = CSSharedFunctions.CC_IsSashKit(oWindow)
        Dim sJambsApplied As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied", True, "")
        Dim sProductTreeName As String = CSSharedFunctions.CustomString("ReturnProductTreeName", Nothing, oWindow)
        Dim sOSMWidth As String = GetInstructionValues(oAssembly.Instructions("Sash OSM Width (Fractional Inches)"))
        Dim sOSMHeight As String = GetInstructionValues(oAssembly.Instructions("Sash OSM Height (Fractional Inches)"))
        Dim sInstructionValue As String = ""

        If oAssembly.Name.Contains("Frame") Then
            sInstructionValue = "10 Stops"
        ElseIf oAssembly.Name.StartsWith("Mull") Then
            sInstructionValue = "10 Stops"
        ElseIf oAssembly.Name.Contains("Screen") Then
            sInstructionValue = "75 Screen Covers"
        ElseIf oAssembly.Name.Contains("Sash") And sProductTreeName = "French Casement" Then
            sInstructionValue = "80 Astragal French Casement"
        End If

        If sInstructionValue <> "" Then
            Dim iPartCounter As Integer = 0
            For Each oPart As MultilevelBomPart In oAssembly.Parts
                Dim sProfile As String = GetInstructionValues(oPart.Instructions("Profile"))
                Dim sPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))

                If sProfile = "BPT" Then
                    Continue For
                End If

                ' In French Casement sash assemblies only profile 4125 parts are kept; every other
                ' part is skipped before the part-type test.
                If oAssembly.Name.Contains("Sash") And sProductTreeName = "French Casement" Then
                    If sProfile <> "4125" Then
                        Continue For
                    End If
                End If

                ' A part is stamped only if its Part Type is one of the five listed or its profile
                ' is 4125. Profile 4125 qualifies in any matching assembly, not only in a sash.
                If sPartType = "Interior Stop" Or sPartType = "Screen Track Cover" Or sPartType = "Housing Cover" Or sPartType = "Side Track Cover" _
                    Or sPartType = "Pull Bar" Or sProfile = "4125" Then
                    Dim sPartTypeSort As String = ""
                    ' Only two groups are used here: A for an assembly named exactly "Frame", and
                    ' E for every other assembly, mulls and screens included. F is used for parts
                    ' with no profile.
                    If Not oPart.Instructions("Profile") Is Nothing Then
                        If oAssembly.Name = "Frame" Then
                            sPartTypeSort &= "A-" & oAssembly.Name
                        Else
                            sPartTypeSort &= "E-" & oAssembly.Name
                        End If
                        sPartTypeSort &= "-" & oPart.Instructions("Profile").Value
                    ElseIf oPart.Instructions("Profile") Is Nothing Then
                        sPartTypeSort &= "F"
                    End If
                    AddNewPartInstruction(oPart, "Part Type Sort", sPartTypeSort)

                    ' As in the other routines, positions count only the stamped parts of this
                    ' assembly and start again at zero for each child.
                    AddNewPartInstruction(oPart, "Sort Parts", iPartCounter)
                    iPartCounter += 1

                    AddNewPartInstruction(oPart, "1331W - Casement Stops And Covers List", sInstructionValue)
                End If
            Next
        End If

        ' Children are visited even when this assembly matched no label, so stops in nested frames
        ' or mulls are still found.
        For Each oSubAssembly As MultilevelBom In oAssembly
            Add_1331W_CasementStopsAndCoversList(oWindow, oSubAssembly)
        Next
    End Sub

#End Region

End Class
