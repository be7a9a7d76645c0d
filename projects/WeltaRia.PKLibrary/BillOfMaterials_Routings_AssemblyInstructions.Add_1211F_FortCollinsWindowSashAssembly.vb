' Tags parts in multilevel bills of materials with report instructions for several production
' reports and schedules. Most routines walk an assembly's parts and check instruction values such
' as Part Class, Part Type, Profile and Ship Loose to decide whether a part belongs. They then
' attach a named instruction, either through AddNewPartInstruction or by adding a
' MultilevelBomInstruction directly. Many routines recurse by enumerating the MultilevelBom
' itself, which yields its sub-assemblies. The door panel and frame schedules skip parts that
' already carry the door parts list or CNC router instructions, so those two tags must be added to
' the same parts first.
Option Strict Off
Option Explicit On

Imports ZALDETIA.DataLayer
Imports ZALDETIA.ProgressDialog
Imports VB = Microsoft.VisualBasic
Imports WeltaRia
Imports TormeVex
Imports ZALDETIA.Wood.ParadigmPlus

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region " Add Assembly Instructions "


    ''' <summary>
    ''' Only direct parts of the assembly are visited; there is no recursion. The sort counter
    ''' advances only for wood parts, so for parts ordered wood, hardware, wood the two wood parts
    ''' get Sort Parts 1 and 2.
    ''' </summary>
    Private Sub Add_1211F_FortCollinsWindowSashAssembly(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

        Dim strProductionLine As String = GetProductionLine_Units_Wood(oWindow, "Unit")

        Dim intSortLevel As Integer = 0

        Dim oPart As MultilevelBomPart
        For Each oPart In oAssembly.Parts

            Dim strPartClass As String = ""
            ' A part without a Part Class instruction keeps the empty string and is treated as not
            ' being a wood part.
            If Not oPart.Instructions.Item("Part Class") Is Nothing Then
                strPartClass = oPart.Instructions.Item("Part Class").Value
            End If

            If strPartClass = "Wood Part" Then
                intSortLevel = intSortLevel + 1

                Dim strPartType As String = GetInstructionValues(oPart.Instructions.Item("Part Type"))

                AddNewPartInstruction(oPart, "Sort Parts", intSortLevel)
                AddNewPartInstruction(oPart, "1211F - Window Sash Assembly", "Parts")

                'Convert the Part Orientation to Prosys wording
                Dim oInstruction As MultilevelBomInstruction = oPart.Instructions.Item("Part Orientation")
                ' The orientation value is rewritten in place, so every later reader of this
                ' instruction sees the spaced wording. Values other than the two listed are left
                ' unchanged.
                If Not oInstruction Is Nothing Then
                    Select Case oInstruction.Value
                        Case "LeftSide"
                            oInstruction.Value = "Left Side"
                        Case "RightSide"
                            oInstruction.Value = "Right Side"
                    End Select
                End If
            End If

        Next
   
    End Sub
    ''' <summary>
    ''' This is the complement of the sash routine: every direct part whose class is not "Wood Part"
    ''' is taken, including parts with no Part Class instruction. Sort numbers count only those
    ''' parts, so for parts ordered wood, hardware, glass the hardware and glass parts get 1 and 2.
    ''' </summary>
    Private Sub Add_1214F_FortCollinsFinalingSchedule(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

        Dim strProductionLine As String = GetProductionLine_Units_Wood(oWindow, "Unit")

        Dim intSortLevel As Integer = 0

        Dim oPart As MultilevelBomPart
        For Each oPart In oAssembly.Parts

            Dim strPartClass As String = ""
            If Not oPart.Instructions.Item("Part Class") Is Nothing Then
                strPartClass = oPart.Instructions.Item("Part Class").Value
            End If

            If strPartClass <> "Wood Part" Then
                intSortLevel = intSortLevel + 1

                Dim strPartType As String = GetInstructionValues(oPart.Instructions.Item("Part Type"))

                AddNewPartInstruction(oPart, "Sort Parts", intSortLevel)
                AddNewPartInstruction(oPart, "1214F - Finaling Schedule", "Parts")

            End If

        Next

    End Sub


    ''' <summary>
    ''' Assemblies held at the common level are processed with the first window as their window, so
    ''' at least one window must exist. After that, each window's own assemblies are processed with
    ''' that window.
    ''' </summary>
    Public Sub Add_1215F_FortCollinsLooseCartPartsList(ByVal Common As AVSACommon)
        Dim oAssembly As MultilevelBom
        For Each oAssembly In Common.MultiLevelBOM
            Add_FortCollinsLoose(Common, Common.Windows(0), oAssembly)
        Next

        Dim oWindow As AWindow
        For Each oWindow In Common.Windows
            For Each oAssembly In oWindow.MultiLevelBOM
                Add_FortCollinsLoose(Common, oWindow, oAssembly)
            Next
        Next
    End Sub
    ''' <summary>
    ''' The assembly's own parts are handled first, then each sub-assembly in turn, so the whole
    ''' tree is covered depth first.
    ''' </summary>
    Private Sub Add_FortCollinsLoose(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        Dim oPart As MultilevelBomPart
        For Each oPart In oAssembly.Parts
            ' Every glazing bead gets the 1215F instruction with the value "TBD". The existence
            ' check stops an assembly with several beads from receiving the Fort Collins Loose
            ' route code more than once.
            If GetInstructionValues(oPart.Instructions.Item("Part Type")) = "Glazing Bead" Then
                AddNewPartInstruction(oPart, "1215F - Loose Carts Parts List", "TBD")
                If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Fort Collins Loose") = False Then
                    Dim arrBOMRouting As ArrayList = oAssembly.Routing
                    CSSharedFunctions.BOM_AddRouteCodes(arrBOMRouting, "Fort Collins Loose", 145, 0, 0)
                End If
            End If
        Next

        Dim oSubAssy As MultilevelBom
        For Each oSubAssy In oAssembly
            Add_FortCollinsLoose(Common, oWindow, oSubAssy)
        Next
    End Sub

#Region " VistaLuxe Mull Parts List "

    ''' <summary>
    ''' Unlike the sash routine, the counter advances for every part and not only for matches. So if
    ''' the only extension jamb is the third part, it gets Sort Parts 3. Parts without a Part Type
    ''' instruction are skipped. There is no recursion.
    ''' </summary>
    Private Sub Add_1164W_VistaLuxeExtensionJambPartsList(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

        Dim intSortLevel As Integer = 0

        Dim oPart As MultilevelBomPart
        For Each oPart In oAssembly.Parts
            intSortLevel = intSortLevel + 1

            If Not oPart.Instructions.Item("Part Type") Is Nothing Then
                If oPart.Instructions.Item("Part Type").Value = "Extension Jamb" Then
                    AddNewPartInstruction(oPart, "Sort Parts", intSortLevel)
                    AddNewPartInstruction(oPart, "1164W - VistaLuxe Extension Jamb Parts List", "Parts")

                    'Convert the Part Orientation to Prosys wording
                    Dim oInstruction As MultilevelBomInstruction = oPart.Instructions.Item("Part Orientation")
                    If Not oInstruction Is Nothing Then
                        Select Case oInstruction.Value
                            Case "LeftSide"
                                oInstruction.Value = "Left Side"
                            Case "RightSide"
                                oInstruction.Value = "Right Side"
                        End Select
                    End If
                End If
            End If

        Next
    End Sub
    ''' <summary>
    ''' Every direct part gets the 1165W instruction unless it is shipped loose or is one of the two
    ''' excluded labor and overhead IDs. The value is the assembly name with a class suffix. For
    ''' example, in an assembly named "Frame" a wood part gets "Frame - Wood", an extrusion gets
    ''' "Frame - Metal", and a vinyl part gets "Frame".
    ''' </summary>
    Private Sub Add_1165W_VistaLuxeMullPartsList(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        'I can't just add this report instruction to parts that are flagged for a mull because I will miss 
        'glass parts that need a label but are aren 
        'in the list of exceptions

        Dim oPart As MultilevelBomPart
        For Each oPart In oAssembly.Parts

            ' Ship Loose must equal "Yes" exactly to exclude a part. Any other value, or no
            ' instruction, keeps the part in.
            If (GetInstructionValues(oPart.Instructions.Item("Ship Loose")) <> "Yes") _
                AndAlso ((oPart.ID <> "Bradedor Labor") _
                And (oPart.ID <> "Bradedor Overhead")) Then

                Dim strInstructionValue As String = oAssembly.Name

                Select Case GetInstructionValues(oPart.Instructions.Item("Part Class"))
                    Case "Wood Part"
                        strInstructionValue = strInstructionValue & " - Wood"
                    Case "Aluminum Extrusion"
                        strInstructionValue = strInstructionValue & " - Metal"
                    Case Else
                        'leave it with the assembly name
                End Select

                Dim oInstruction As MultilevelBomInstruction
                oInstruction = New MultilevelBomInstruction("1165W - VistaLuxe Mull Parts List", strInstructionValue)
                oPart.Instructions.Add(oInstruction)
            End If

        Next
    End Sub
    ''' <summary>
    ''' Gathers, at every depth, the parts that carry a Flag for Mull instruction into the caller's
    ''' list. Only the presence of the instruction is tested, not its value. The helper's return
    ''' value is not needed because the list passed in is filled directly.
    ''' </summary>
    Private Sub Add_1165W_VistaLuxeMullPartsList_BuildPartsList(ByVal oAssembly As MultilevelBom, ByVal oPartsList As MultilevelBomPartList)

        GetAllPartsFromSubAssembliesWithInstruction(oAssembly, oPartsList, "Flag for Mull")

        Dim oSubAssembly As MultilevelBom
        For Each oSubAssembly In oAssembly
            Add_1165W_VistaLuxeMullPartsList_BuildPartsList(oSubAssembly, oPartsList)
        Next

    End Sub


    ''' <summary>
    ''' Looks only at the direct parts of the given assembly and does not descend. It adds matches
    ''' to the list passed in and returns that same list.
    ''' </summary>
    Private Function GetAllPartsFromSubAssembliesWithInstruction(ByVal oAssembly As MultilevelBom, _
     ByVal oPartsList As MultilevelBomPartList, ByVal strInstructionName As String) As MultilevelBomPartList

        Dim oPart As MultilevelBomPart

        For Each oPart In oAssembly.Parts
            If Not oPart.Instructions.Item(strInstructionName) Is Nothing Then
                oPartsList.Add(oPart)
            End If
        Next

        Return oPartsList

    End Function

    ''' <summary>
    ''' Recursion continues into every sub-assembly, including the ones that matched, so a Glass
    ''' assembly nested inside another Glass assembly is also collected. Matching uses exact name
    ''' equality, unlike the Contains tests used elsewhere in this class.
    ''' </summary>
    Private Function GetAllGlassAssembliesInBOM(ByVal oAssembly As MultilevelBom, _
   ByVal oAssemblyList As MultilevelBomList) As MultilevelBomList

        Dim oSubAssembly As MultilevelBom

        For Each oSubAssembly In oAssembly
            If oSubAssembly.Name = "Glass" Then
                oAssemblyList.Add(oSubAssembly)
            End If

            GetAllGlassAssembliesInBOM(oSubAssembly, oAssemblyList)
        Next

        Return oAssemblyList

    End Function

    ''' <summary>
    ''' Only the direct parts of the given assembly are examined; sub-assemblies are not visited.
    ''' Parts with no Part Class instruction are skipped.
    ''' </summary>
    Private Function GetAllExtrusionPartsFromSubAssemblies(ByVal oAssembly As MultilevelBom, _
     ByVal oExtrusionPartsList As MultilevelBomPartList) As MultilevelBomPartList

        Dim oPart As MultilevelBomPart

        For Each oPart In oAssembly.Parts
            If Not oPart.Instructions.Item("Part Class") Is Nothing Then
                If oPart.Instructions.Item("Part Class").Value = "Aluminum Extrusion" Then
                    oExtrusionPartsList.Add(oPart)
                End If
            End If
        Next

        Return oExtrusionPartsList

    End Function


#End Region 'VistaLuxe Mull Parts List

#Region " VistaLuxe Door Parts List "

    ''' <summary>
    ''' This one name is used both to write the 1111W instruction and to check for it in the panel
    ''' and frame schedules, so they must stay the same.
    ''' </summary>
    Private Function Add_1111W_ReportInstructionName() As String
        Dim strReportInstructionName As String = "1111W - VistaLuxe Door Parts List"
        Return strReportInstructionName
    End Function
    ''' <summary>
    ''' Aluminum Extrusion maps to "Group 1". Every other class, including an empty one from a
    ''' missing instruction, maps to "Group 2".
    ''' </summary>
    Private Function Add_1111W_ReportInstructionValue(ByVal strPartClass As String) As String
        Dim strValue As String = "Group 1"
        If strPartClass <> "Aluminum Extrusion" Then
            strValue = "Group 2"
        End If

        Return strValue
    End Function
    ''' <summary>
    ''' Parts of assemblies whose names start with "Sill" are skipped, but the recursion at the end
    ''' sits outside that test, so the sub-assemblies of a Sill assembly are still processed.
    ''' </summary>
    Private Sub Add_1111W_VistaLuxeDoorPartsList(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        'This report instruction includes parts from the following assemblies:
        'Door, Hardware, StopSash, and Transom directly off of them (not from within any subassemblies)
        'Core
        'Panels
        'Frame
        If Not oAssembly.Name.StartsWith("Sill") Then

            Dim oPart As MultilevelBomPart
            For Each oPart In oAssembly.Parts

                ' Ship-loose parts in this one assembly get no instruction at all, whether 1111W
                ' or 1170W.
                If (oAssembly.Name = "Exterior Casing/Accessories") _
                            AndAlso (GetInstructionValues(oPart.Instructions.Item("Ship Loose")) = "Yes") Then
                    'Remove "ship loose" parts in the Exterior Casings/Accessories assembly,
                    'they will be taken off the report parts list automatically.
                Else

                    Dim strPartClass As String = GetInstructionValues(oPart.Instructions.Item("Part Class"))
                    Dim strPartType As String = GetInstructionValues(oPart.Instructions.Item("Part Type"))
                    Dim strProfile As String = GetInstructionValues(oPart.Instructions.Item("Profile"))

                    ' Wood stiles and rails go only to the CNC router list and never get the 1111W
                    ' instruction.
                    If (strPartClass = "Wood Part" AndAlso (strPartType = "Stile" Or strPartType = "Rail" _
                        Or strPartType = "Intermediate Stile" Or strPartType = "Intermediate Rail")) _
                        Then
                        Add_1170W_VistaLuxeCNCRouterPartsList(oWindow, oAssembly, oPart)

                    ElseIf (strPartClass = "Aluminum Extrusion" And Not (strProfile = "BU653" Or strProfile = "BU662")) _
                         Or (strPartClass = "Vinyl Component" And (strPartType = "Interior Jamb Stop Holder" Or strPartType = "PVC Retaining Clip" Or strPartType = "Shipping Cover" _
                         Or strPartType = "Drip Cap" Or strPartType = "Nail Fin")) _
                        Or (strPartClass = "PVC Component" And (strPartType = "PDL Bar" Or strPartType = "Floor Sill Filler")) _
                        Or (strPartClass = "Wood Part" And (strPartType = "Extension Jamb" Or strPartType = "Interior Stop" Or strPartType = "Glazing Bead" _
                            Or strPartType = "Hinge Attachment Support Filler Block" Or oAssembly.Name.Contains("Astragal") Or oAssembly.Name.Contains("Sill"))) _
                        Or (strPartClass = "Weatherstrip" And Not (strProfile = "B5197")) Then

                        ' Under the long condition, wood parts qualify by type, or by sitting in
                        ' an assembly whose name contains Astragal, or contains Sill without
                        ' starting with it. Extrusions with profile BU653 or BU662 and
                        ' weatherstrip with profile B5197 are excluded.
                        AddNewPartInstruction(oPart, Add_1111W_ReportInstructionName, Add_1111W_ReportInstructionValue(strPartClass))

                        'Needed to add CNC router part to all statsash exterior door extension jambs
                        If strPartType = "Extension Jamb" AndAlso (CSSharedFunctions.CC_IsExteriorDoor(oWindow) And Not CSSharedFunctions.CC_IsAllStat(oWindow)) Then
                            ' Such an extension jamb ends up with both the 1111W and 1170W
                            ' instructions. Either one is enough to keep it off the panel and
                            ' frame assembly schedules.
                            Add_1170W_VistaLuxeCNCRouterPartsList(oWindow, oAssembly, oPart)
                        End If

                    End If



                End If
            Next

        End If

        ' This recursion runs for every assembly, including the Sill assemblies skipped above.
        Dim oSubAssembly As MultilevelBom
        For Each oSubAssembly In oAssembly
            Add_1111W_VistaLuxeDoorPartsList(oWindow, oSubAssembly)
        Next
    End Sub

#End Region 'VistaLuxe Door Parts List

#Region " VistaLuxe CNC Router Parts List "

    ''' <summary>
    ''' This name is shared by the writer and by the presence checks in the panel and frame
    ''' schedules.
    ''' </summary>
    Private Function Add_1170W_ReportInstructionName() As String
        Dim strReportInstructionName As String = "1170W - VistaLuxe CNC Router Parts List"
        Return strReportInstructionName

    End Function
    ''' <summary>
    ''' Every part passed in gets the same value, "Part"; the window and assembly do not affect the
    ''' result.
    ''' </summary>
    Private Sub Add_1170W_VistaLuxeCNCRouterPartsList(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByRef oPart As MultilevelBomPart)
        'This report instruction includes parts from the following assemblies:
        'Door, Hardware, StopSash, and Transom directly off of them (not from within any subassemblies)
        'Core
        'Panels
        'Frame

        'Add_1111W_VistaLuxeDoorPartsList has a statement instructing which parts get selected
        AddNewPartInstruction(oPart, Add_1170W_ReportInstructionName, "Part")

    End Sub

#End Region 'VistaLuxe CNC Router Parts List

#Region " VistaLuxe Door Panel Schedule "

    ''' <summary>
    ''' A part is scheduled only if it has neither the 1111W nor the 1170W instruction and its
    ''' profile is not BPT. The whole tree is visited.
    ''' </summary>
    Private Sub Add_1112W_VistaLuxeDoorPanelAssemblySchedule(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

        Dim oPart As MultilevelBomPart
        For Each oPart In oAssembly.Parts
            ' These flags are only meaningful after the door parts list routine has tagged the
            ' same parts.
            Dim bIs1111WPart As Boolean = Not oPart.Instructions.Item(Add_1111W_ReportInstructionName) Is Nothing
            Dim bIs1170WPart As Boolean = Not oPart.Instructions.Item(Add_1170W_ReportInstructionName) Is Nothing

            If Not bIs1111WPart And Not bIs1170WPart Then
                ' Exclude 1111W parts (select only assembly parts)
                ' Exclude CNC Router parts (they have no Assembly Instructions)

                Dim strProfile As String = GetInstructionValues(oPart.Instructions.Item("Profile"))
                If strProfile = "BPT" Then

                    'BPT glazing bead will not appear on assembly schedules, but seals will

                Else
                    Dim strPartType As String = GetInstructionValues(oPart.Instructions.Item("Part Type"))
                  

                    ' The tests run in order and the first match wins. For example, a glazing bead
                    ' in an assembly whose name contains "Glass" gets "01 Glass", not "02 Glazing
                    ' Bead". The two-digit prefixes order the groups when they are sorted as text.
                    Dim strPanelGroup As String = "04 Panel"
                    If oAssembly.Name.Contains("Glass") Then
                        strPanelGroup = "01 Glass"
                    ElseIf strPartType = "Glazing Bead" Then
                        strPanelGroup = "02 Glazing Bead"
                    ElseIf oAssembly.Name.Contains("Interior Grille Bars") Then
                        strPanelGroup = "03 PDL"
                    ElseIf oAssembly.Name.Contains("Astragal") Then
                        strPanelGroup = "05 Astragal"
                    End If

                    AddNewPartInstruction(oPart, "1112W - VistaLuxe Door Panel Assembly Schedule", strPanelGroup)

                End If
            End If
        Next

        Dim oSubAssembly As MultilevelBom
        For Each oSubAssembly In oAssembly
            Add_1112W_VistaLuxeDoorPanelAssemblySchedule(oWindow, oSubAssembly)
        Next

    End Sub

#End Region 'VistaLuxe Door Panel Schedule

#Region " VistaLuxe Door Frame Schedule "

    ''' <summary>
    ''' Both exits come before the recursion, so a Core or Sill assembly and all of its
    ''' sub-assemblies are left out. The door parts list routine, by contrast, still descends into
    ''' Sill assemblies.
    ''' </summary>
    Private Sub Add_1113W_VistaLuxeDoorFrameAssemblySchedule(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        If oAssembly.Name = "Core" Then Exit Sub
        If oAssembly.Name.StartsWith("Sill") Then Exit Sub

        Dim oPart As MultilevelBomPart

        For Each oPart In oAssembly.Parts
            Dim strProfile As String = GetInstructionValues(oPart.Instructions.Item("Profile"))
            If strProfile = "BPT" Then

                'BPT glazing bead will not appear on assembly schedules, but seals will

            Else

                Dim bIs1111WPart As Boolean = Not oPart.Instructions.Item(Add_1111W_ReportInstructionName) Is Nothing
                Dim bIs1170WPart As Boolean = Not oPart.Instructions.Item(Add_1170W_ReportInstructionName) Is Nothing

                ' The instruction value is the window's VisualIndicator, so every qualifying part
                ' of one unit carries the same value.
                If Not bIs1111WPart And Not bIs1170WPart Then
                    ' Exclude 1111W parts (select only assembly parts)
                    ' Exclude CNC Router parts (they have no Assembly Instructions)
                    AddNewPartInstruction(oPart, "1113W - VistaLuxe Door Frame Assembly Schedule", oWindow.VisualIndicator)
                End If

            End If
        Next

        Dim oSubAssembly As MultilevelBom
        For Each oSubAssembly In oAssembly
            Add_1113W_VistaLuxeDoorFrameAssemblySchedule(oWindow, oSubAssembly)
        Next


    End Sub

#End Region 'VistaLuxe Door Frame Schedule

#Region " Glass Move Label "

    ''' <summary>
    ''' Only assemblies whose names contain "Glass" are handled, and only their direct parts. Every
    ''' such part gets the label regardless of class, with the window's VisualIndicator as text.
    ''' </summary>
    Private Sub Add_1159W_GlassMoveLabel(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        If Not oAssembly.Name.Contains("Glass") Then Exit Sub
        Dim oPart As MultilevelBomPart
        For Each oPart In oAssembly.Parts
            Dim instInstruction As New MultilevelBomInstruction("1159W - Glass Move Label", oWindow.VisualIndicator.ToString)
            oPart.Instructions.Add(instInstruction)
        Next

    End Sub

#End Region 'Glass Move Label

#Region " Mull Before Paint Parts List "

    ''' <summary>
    ''' The cheap name test runs before CheckIfMullBeforePaintFrame, which checks every window in
    ''' the parent common. Nothing is added unless all three gates pass.
    ''' </summary>
    Private Sub Add_1313W_MullBeforePaintPartsList(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

        If Not CSSharedFunctions.CC_IsUserOnDevServer(oWindow) Then Exit Sub

        If oAssembly.Name.Contains("Frame") = False Then Exit Sub

        If CheckIfMullBeforePaintFrame(oWindow) = False Then Exit Sub

        Dim oPart As MultilevelBomPart
        For Each oPart In oAssembly.Parts

            Dim strPartClass As String = GetInstructionValues(oPart.Instructions.Item("Part Class"))

            If strPartClass = "Wood Part" Then
                Dim strInstructionValue As String = ""

                ' Only an assembly named exactly "Frame" gets a descriptive value. Other
                ' assemblies whose names contain Frame still tag their wood parts, but with an
                ' empty value. For example, unit A with Box Size 36 x 60 gives "10 Frame - Unit A
                ' Frame Size 36 x 60".
                If oAssembly.Name = "Frame" Then
                    Dim strFrameSize As String = GetInstructionValues(oAssembly.Instructions.Item("Box Size"))
                    strInstructionValue = "10 Frame - Unit " & oWindow.VisualIndicator & " Frame Size " & strFrameSize
                End If

                Dim oInstruction As MultilevelBomInstruction
                oInstruction = New MultilevelBomInstruction("1313W - Mull Before Paint Parts List", strInstructionValue)
                oPart.Instructions.Add(oInstruction)
            End If

        Next

    End Sub
    ''' <summary>
    ''' Returns True only for a Heritage Series window whose visible Unit Profile answer is DH134,
    ''' CSS or CSSPO, where some window in the same parent common is an exterior door, and where
    ''' this window's exterior frame finish is one of the two listed.
    ''' </summary>
    Private Function CheckIfMullBeforePaintFrame(ByVal oWindow As AWindow) As Boolean
        Dim bCheckIfMullBeforePaintFrame As Boolean = False

        Dim oVSAComm As VSACommon = oWindow.ParentCommon

        If oWindow.SeriesName = "Heritage Series" Then
            Dim strProfile As String = ""
            ' A missing or hidden Profile question leaves the profile empty, which makes the
            ' result False.
            If Not oWindow.QuestionGroups.Item("Unit") Is Nothing Then
                If Not oWindow.QuestionGroups.Item("Unit").Questions.Item("Profile") Is Nothing Then
                    If oWindow.QuestionGroups.Item("Unit").Questions.Item("Profile").Visible = True Then
                        strProfile = oWindow.QuestionGroups.Item("Unit").Questions.Item("Profile").CurrentStringValue.ToString
                    End If
                End If
            End If

            If strProfile = "DH134" Or strProfile = "CSS" Or strProfile = "CSSPO" Then
                Dim bUnitHasExteriorDoor As Boolean = False

                Dim oTempWindow As AWindow
                ' The loop does not stop at the first door found; the flag only records whether
                ' any window is an exterior door.
                For Each oTempWindow In oVSAComm.Windows
                    If CSSharedFunctions.CC_IsExteriorDoor(oTempWindow) = True Then
                        bUnitHasExteriorDoor = True
                    End If
                Next

                If bUnitHasExteriorDoor = True Then
                    ' The finish is looked up only after a door has been found, using this
                    ' window's exterior frame finish rather than the door's.
                    Dim oSpeciesFinishColorInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)

                    If oSpeciesFinishColorInfo.Finish = "K-Kron2" Or oSpeciesFinishColorInfo.Finish = "KP2 Primed" Then
                        bCheckIfMullBeforePaintFrame = True
                    End If
                End If
            End If
        End If

        Return bCheckIfMullBeforePaintFrame
    End Function


#End Region 'Mull Before Paint Parts List

#End Region 'Add Assembly Instructions

End Class
