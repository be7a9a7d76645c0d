' Stamps assembly, routing and sort instructions onto the parts of a multilevel bill of materials
' for one window or door unit, driven by the answers stored on the unit's configuration. The frame
' and balance routines take an assembly, work out one value for it, write that value to each part,
' and then call themselves on every child assembly, so one call covers the whole subtree. The
' panel, loose-part and PDL routines take a single part and decide whether it gets an instruction
' and with what value. Each routine reads configuration through CSSharedFunctions and writes into
' each part's Instructions collection. Many writes first look the instruction up by name, and when
' a name is already present the existing value is kept.
Imports System.Collections.Generic
Imports WeltaRia.VSAPKLibrary

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits WeltaRia.VSAPKLibrary

#Region "Get Assembly Instructions"

#Region "Assembly - Sub Routine"

#Region "Frames"

#Region "1228W - Radius Door Frame Assembly"
    ''' <summary>
    ''' Recursive: the header value is built from this assembly's name and is applied to its parts
    ''' (with some per-part overrides inside a Frame assembly), and then every child assembly is
    ''' processed the same way with its own name.
    ''' </summary>
    Private Sub Add_1228W_RadiusDoorFrameAssembly(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom)
        ' These three values are read from the current assembly on every call, including for
        ' children, and they are used only as text inside the header value.
        Dim strFrameSize As String = GetInstructionValues(oAssembly.Instructions.Item("Box Size"))
        Dim fltSashOSMWidth As String = GetInstructionValues(oAssembly.Instructions.Item("Sash OSM Width (Fractional Inches)"))
        Dim fltSashOSMHeight As String = GetInstructionValues(oAssembly.Instructions.Item("Sash OSM Height (Fractional Inches)"))

        Dim strUnitNumber As String = oWindow.VisualIndicator
        Dim blnRadiusHead As Boolean = CSSharedFunctions.CC_IsRadiusHead(oWindow)
        ' The material answer is read from the parent wrapping, not the window, and it feeds both
        ' the exterior casing header and the installation clip override below.
        Dim strMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
        Dim strJambDepth As String
        Dim strInstructionValue As String = ""

        ' The branch order decides the result: the Contains("Frame") test runs first, so any name
        ' containing "Frame" gets the step 10 text even if it also contains "Sash". For example,
        ' unit "A1" with box size "36 x 80" gives "10 Frame - Unit A1 Frame Size 36 x 80". A name
        ' that matches no branch leaves the value empty.
        If oAssembly.Name.Contains("Frame") Then
            strInstructionValue = "10 Frame - Unit " & strUnitNumber & " Frame Size " & strFrameSize
        ElseIf oAssembly.Name.Contains("Sash") Then
            strInstructionValue = "20 " & oAssembly.Name & " - Unit " & strUnitNumber & " Sash OSM " & fltSashOSMWidth & " X " & fltSashOSMHeight
        ElseIf oAssembly.Name = "Exterior Casing/Accessories" Then
            strInstructionValue = "50 " & oAssembly.Name & " - " & strMaterial
        ElseIf oAssembly.Name.Contains("Extension Jambs") Then
            strJambDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
            strInstructionValue = "40 " & oAssembly.Name & " - " & strJambDepth
        ElseIf oAssembly.Name.StartsWith("Mull") Then
            strInstructionValue = "70 " & oAssembly.Name
        End If

        Dim intPartSortNumber As Integer
        ' An empty header means this assembly's parts get nothing, but the recursion below still
        ' runs for its children.
        If strInstructionValue <> "" Then
            ' The sequence restarts at 0 for each assembly, and it counts only the parts that are
            ' not skipped by the Continue For statements.
            intPartSortNumber = 0
            For Each oPart As CommonLibrary.MultilevelBomPart In oAssembly.Parts
                ' Checks to see if assembly is Exterior Casing, then Checks to see if Part is to be shipped Assembled
                If oAssembly.Name = "Exterior Casing/Accessories" Then
                    Dim strShipAssembled As String = GetInstructionValues(oPart.Instructions.Item("Ship Loose"))
                    If strShipAssembled = "Yes" Then Continue For
                End If

                ' The two labor and overhead IDs are skipped before any instruction is written,
                ' and they do not use up a sequence number.
                If oPart.ID = "Bradedor Labor" Or oPart.ID = "Bradedor Overhead" Then Continue For
                Dim strRoutingInstructionValue As String = ""
                Dim strClass As String = GetInstructionValues(oPart.Instructions.Item("Part Class"))
                Dim strType As String = GetInstructionValues(oPart.Instructions.Item("Part Type"))

                ' A part with a Profile gets a routing letter A to E chosen by assembly name,
                ' followed by its profile. A part without a Profile gets just "F".
                If oPart.Instructions.Item("Profile") IsNot Nothing Then
                    ' This is an exact "Frame" match, unlike the Contains test above, and here the
                    ' header is rewritten per part. It is first reset to the step 10 text so that
                    ' an override set for the previous part does not carry over.
                    If oAssembly.Name = "Frame" Then
                        strRoutingInstructionValue += "A-" & oAssembly.Name
                        strInstructionValue = "10 Frame - Unit " & strUnitNumber & " Frame Size " & strFrameSize
                        ' The checks run in this order: Weatherstrip class (30), then Installation
                        ' Clip type (50, with the material), then Hardware class (20). So a
                        ' Hardware-class installation clip gets 50.
                        If strClass = "Weatherstrip" Then
                            strInstructionValue = "30 Frame - Unit " & strUnitNumber & " Frame Size " & strFrameSize
                        ElseIf strType = "Installation Clip" Then
                            strInstructionValue = "50 " & oAssembly.Name & " - " & strMaterial
                        ElseIf strClass = "Hardware" Then
                            strInstructionValue = "20 Frame - Unit " & strUnitNumber & " Frame Size " & strFrameSize
                        End If

                    ElseIf oAssembly.Name.Contains("Extension Jamb") Then
                        strRoutingInstructionValue += "B-" & oAssembly.Name
                    ElseIf oAssembly.Name = "Exterior Casing/Accessories" Or oAssembly.Name = "Interior Casing/Accessories" Then
                        strRoutingInstructionValue += "C-" & oAssembly.Name
                    ElseIf oAssembly.Name.Contains("Mull ") Then
                        strRoutingInstructionValue += "D-" & "Mull Components"
                    Else
                        strRoutingInstructionValue += "E-" & oAssembly.Name
                    End If

                    ' For example, an "Extension Jambs" assembly with profile "P1" yields
                    ' "B-Extension Jambs-P1".
                    strRoutingInstructionValue = strRoutingInstructionValue + "-" & oPart.Instructions.Item("Profile").Value
                ElseIf oPart.Instructions.Item("Profile") Is Nothing Then
                    ' The same reset to step 10 is applied to profile-less Frame parts, so an
                    ' earlier override does not leak into them.
                    If oAssembly.Name = "Frame" Then strInstructionValue = "10 Frame - Unit " & strUnitNumber & " Frame Size " & strFrameSize
                    strRoutingInstructionValue += "F"
                End If

                ' Both sort instructions go to every part that was not skipped; the sequence value
                ' is the part's position among those parts.
                AddNewPartInstruction(oPart, "Part Type Sort", strRoutingInstructionValue)
                AddNewPartInstruction(oPart, "Sort Parts", intPartSortNumber)
                intPartSortNumber = intPartSortNumber + 1
                ' Parts that carry a Radius instruction still get the two sort instructions but
                ' never this assembly instruction, and a part that already has one keeps its first
                ' value.
                If (oPart.Instructions.Item("Radius") Is Nothing) AndAlso _
                    (oPart.Instructions.Item("1228W - Radius Door Frame Assembly") Is Nothing) Then
                    AddNewPartInstruction(oPart, "1228W - Radius Door Frame Assembly", strInstructionValue)
                End If
            Next
        End If

        ' The children are reached by enumerating the assembly itself. Recursion stops at
        ' assemblies with no children.
        For Each oSubAssembly As CommonLibrary.MultilevelBom In oAssembly
            Add_1228W_RadiusDoorFrameAssembly(oWindow, oSubAssembly)
        Next
    End Sub
#End Region

#End Region

#Region "Door"

#Region "1222W - Swing Door Panel Assembly"
    ''' <summary>
    ''' Works on one part: it first decides whether the part qualifies, then picks a routing step
    ''' and a two-digit sort key. It then attaches the panel assembly instruction plus, where they
    ''' apply, the radius parts list and mantel parts list instructions.
    ''' </summary>
    Private Sub Add_1222W_SwingDoorPanelAssembly(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oPart As CommonLibrary.MultilevelBomPart)
        Dim blnAddInstruction As Boolean
        Dim blnRadiusHead As Boolean
        Dim strPartType As String = ""
        Dim strPartClass As String = ""
        Dim strPartProfile As String = ""
        ' Missing instructions leave the three values as empty strings, so the Select Case and
        ' StartsWith tests below never run against Nothing.
        If oPart.Instructions.Item("Part Class") IsNot Nothing Then strPartClass = oPart.Instructions.Item("Part Class").Value
        If oPart.Instructions.Item("Part Type") IsNot Nothing Then strPartType = oPart.Instructions.Item("Part Type").Value
        If oPart.Instructions.Item("Profile") IsNot Nothing Then strPartProfile = oPart.Instructions.Item("Profile").Value
        blnRadiusHead = CSSharedFunctions.CC_IsRadiusHead(oWindow)
        blnAddInstruction = True
        ' Door panel extrusion and cladding parts qualify only on a radius-head unit. Either
        ' transom check overrides that and allows them again, and Paint parts are always excluded.
        Select Case strPartType
            Case "Door Panel Extrusion", "Door Panel Cladding"
                If Not blnRadiusHead Then blnAddInstruction = False
                If CSSharedFunctions.CC_IsVLID134Transom(oWindow) Or CSSharedFunctions.CC_IsVLID214Transom(oWindow) Then blnAddInstruction = True
            Case "Paint"
                blnAddInstruction = False
        End Select

        If (oPart.ID = "Bradedor Labor" Or oPart.ID = "Bradedor Overhead") Then blnAddInstruction = False
        ' A part whose profile begins with "BU" is excluded when its Color is "Mill" or when it
        ' has the one specific ID tested below.
        If strPartProfile.StartsWith("BU") Then
            If oPart.Instructions.Item("Color") IsNot Nothing Then
                If oPart.Instructions.Item("Color").Value = "Mill" Then blnAddInstruction = False
            End If
            If oPart.ID = "Anodized-Linetec" Then blnAddInstruction = False
        End If

        If blnAddInstruction Then
            Dim oBOMInstruction As CommonLibrary.MultilevelBomInstruction
            Dim oBOMInstruction2 As CommonLibrary.MultilevelBomInstruction

            ' These defaults remain for any part type and class not matched below. For example, a
            ' Hardware-free part of an unknown type routes to "90 - Misc" with sort "90".
            Dim strRoutingStep As String = "90 - Misc"
            Dim strPartTypeSort As String = "90"
            'Glass & Grids
            Select Case strPartType
                Case "Glass"
                    strRoutingStep = "10 - Glass"
                    ' On a radius-head unit, glass moves from step 10 to step 48; the sort key is
                    ' unaffected.
                    If blnRadiusHead Then
                        strRoutingStep = "48 - Glass"
                    End If
                    ' Contains is tested in ascending order, so "Glass 10" also matches "Glass 1"
                    ' and sorts as "01". Anything without a number 1 to 8 sorts as "09".
                    If oPart.Description.Contains("Glass 1") Then
                        strPartTypeSort = "01"
                    ElseIf oPart.Description.Contains("Glass 2") Then
                        strPartTypeSort = "02"
                    ElseIf oPart.Description.Contains("Glass 3") Then
                        strPartTypeSort = "03"
                    ElseIf oPart.Description.Contains("Glass 4") Then
                        strPartTypeSort = "04"
                    ElseIf oPart.Description.Contains("Glass 5") Then
                        strPartTypeSort = "05"
                    ElseIf oPart.Description.Contains("Glass 6") Then
                        strPartTypeSort = "06"
                    ElseIf oPart.Description.Contains("Glass 7") Then
                        strPartTypeSort = "07"
                    ElseIf oPart.Description.Contains("Glass 8") Then
                        strPartTypeSort = "08"
                    Else
                        strPartTypeSort = "09"
                    End If

                    'Stiles
                Case "Stile", "Left Stile", "Right Stile", _
                    "Intermediate Stile"
                    strRoutingStep = "20 - Stiles"
                    ' A plain "Stile" falls to Case Else and sorts "08". Numbered intermediate
                    ' stiles use Contains, so "Intermediate Stile 12" sorts "03".
                    Select Case strPartType
                        Case "Left Stile"
                            strPartTypeSort = "01"
                        Case "Right Stile"
                            strPartTypeSort = "02"
                        Case "Intermediate Stile"
                            If oPart.Description.Contains("Intermediate Stile 1") Then
                                strPartTypeSort = "03"
                            ElseIf oPart.Description.Contains("Intermediate Stile 2") Then
                                strPartTypeSort = "04"
                            ElseIf oPart.Description.Contains("Intermediate Stile 3") Then
                                strPartTypeSort = "05"
                            ElseIf oPart.Description.Contains("Intermediate Stile 4") Then
                                strPartTypeSort = "06"
                            Else
                                strPartTypeSort = "07"
                            End If
                        Case Else
                            strPartTypeSort = "08"
                    End Select

                    'Rails
                Case "Rail", "Top Rail", "Bottom Rail", "Intermediate Rail"
                    strRoutingStep = "30 - Rails"
                    ' This mirrors the stiles: top and bottom rails come first, and unnumbered or
                    ' plain rails come last.
                    Select Case strPartType
                        Case "Top Rail"
                            strPartTypeSort = "01"
                        Case "Bottom Rail"
                            strPartTypeSort = "02"
                        Case "Intermediate Rail"
                            If oPart.Description.Contains("Intermediate Rail 1") Then
                                strPartTypeSort = "03"
                            ElseIf oPart.Description.Contains("Intermediate Rail 2") Then
                                strPartTypeSort = "04"
                            ElseIf oPart.Description.Contains("Intermediate Rail 3") Then
                                strPartTypeSort = "05"
                            Else
                                strPartTypeSort = "06"
                            End If
                        Case Else
                            strPartTypeSort = "07"
                    End Select

                    'Wood Panels
                    '1-8 Wood Panels within the Door!
                Case "Wood Panel", "Flat Panel", "Raised Panel"
                    strRoutingStep = "40 - Wood Panels"
                    ' The Wood Panel type keeps the generic step name, while Flat Panel and Raised
                    ' Panel types get their own step text under the same 40 prefix.
                    If strPartType = "Flat Panel" Then
                        strRoutingStep = "40 - Flat Panels"
                    ElseIf strPartType = "Raised Panel" Then
                        strRoutingStep = "40 - Raised Panels"
                    End If
                    ' EndsWith, unlike Contains, keeps "Panel 10" from matching "Panel 1"; such a
                    ' part falls through and sorts "09".
                    If oPart.Description.EndsWith("Panel 1") Then
                        strPartTypeSort = "01"
                    ElseIf oPart.Description.EndsWith("Panel 2") Then
                        strPartTypeSort = "02"
                    ElseIf oPart.Description.EndsWith("Panel 3") Then
                        strPartTypeSort = "03"
                    ElseIf oPart.Description.EndsWith("Panel 4") Then
                        strPartTypeSort = "04"
                    ElseIf oPart.Description.EndsWith("Panel 5") Then
                        strPartTypeSort = "05"
                    ElseIf oPart.Description.EndsWith("Panel 6") Then
                        strPartTypeSort = "06"
                    ElseIf oPart.Description.EndsWith("Panel 7") Then
                        strPartTypeSort = "07"
                    ElseIf oPart.Description.EndsWith("Panel 8") Then
                        strPartTypeSort = "08"
                    Else
                        strPartTypeSort = "09"
                    End If

                    'Door Extrusion Panels
                Case "Door Panel Extrusion", "Door Panel Cladding", _
                "Sash Extrusion", "Sash Cladding"
                    ' For extrusion and cladding parts, the description alone chooses the group.
                    ' Stile is tested before Rail, so a description containing both is routed as a
                    ' stile. A description with none of the three words keeps "90 - Misc" and
                    ' "90".
                    If oPart.Description.Contains("Stile") = True Then
                        strRoutingStep = "25 - Stile Extrusions"
                        If oPart.Description.Contains("Left Stile") Then
                            strPartTypeSort = "01"
                        ElseIf oPart.Description.Contains("Right Stile") Then
                            strPartTypeSort = "02"
                        ElseIf oPart.Description.Contains("Intermediate Stile 1") Then
                            strPartTypeSort = "03"
                        ElseIf oPart.Description.Contains("Intermediate Stile 2") Then
                            strPartTypeSort = "04"
                        ElseIf oPart.Description.Contains("Intermediate Stile 3") Then
                            strPartTypeSort = "05"
                        ElseIf oPart.Description.Contains("Intermediate Stile 4") Then
                            strPartTypeSort = "06"
                        ElseIf oPart.Description.Contains("Intermediate Stile") Then
                            strPartTypeSort = "07"
                        Else
                            strPartTypeSort = "08"
                        End If
                    ElseIf oPart.Description.Contains("Rail") = True Then
                        strRoutingStep = "35 - Rail Extrusions"
                        If oPart.Description.Contains("Top Rail") Then
                            strPartTypeSort = "01"
                        ElseIf oPart.Description.Contains("Bottom Rail") Then
                            strPartTypeSort = "02"
                        ElseIf oPart.Description.Contains("Intermediate Rail 1") Then
                            strPartTypeSort = "03"
                        ElseIf oPart.Description.Contains("Intermediate Rail 2") Then
                            strPartTypeSort = "04"
                        ElseIf oPart.Description.Contains("Intermediate Rail 3") Then
                            strPartTypeSort = "05"
                        ElseIf oPart.Description.Contains("Intermediate Rail") Then
                            strPartTypeSort = "06"
                        Else
                            strPartTypeSort = "07"
                        End If
                    ElseIf oPart.Description.Contains("Wood Panel") Or oPart.Description.Contains("Flat Panel") Or oPart.Description.Contains("Raised Panel") Then
                        strRoutingStep = "45 - Wood Panel Extrusions"
                        If oPart.Description.Contains("Flat Panel") Then
                            strRoutingStep = "45 - Flat Panel Extrusions"
                        ElseIf oPart.Description.Contains("Raised Panel") Then
                            strRoutingStep = "45 - Raised Panel Extrusions"
                        End If

                        ' This uses the same EndsWith numbering as the plain panels, so only a
                        ' trailing digit from 1 to 8 gets its own key.
                        If oPart.Description.EndsWith("Panel 1") Then
                            strPartTypeSort = "01"
                        ElseIf oPart.Description.EndsWith("Panel 2") Then
                            strPartTypeSort = "02"
                        ElseIf oPart.Description.EndsWith("Panel 3") Then
                            strPartTypeSort = "03"
                        ElseIf oPart.Description.EndsWith("Panel 4") Then
                            strPartTypeSort = "04"
                        ElseIf oPart.Description.EndsWith("Panel 5") Then
                            strPartTypeSort = "05"
                        ElseIf oPart.Description.EndsWith("Panel 6") Then
                            strPartTypeSort = "06"
                        ElseIf oPart.Description.EndsWith("Panel 7") Then
                            strPartTypeSort = "07"
                        ElseIf oPart.Description.EndsWith("Panel 8") Then
                            strPartTypeSort = "08"
                        Else
                            strPartTypeSort = "09"
                        End If
                    End If

                    'Beads
                Case "Glazing Bead"
                    strRoutingStep = "50 - Glazing Bead"
                    ' Left is tested before Right, then Head or Top, then Sill or Bottom. So a
                    ' "Top Left" bead sorts "01".
                    If oPart.Description.Contains("Left") = True Then
                        strPartTypeSort = "01"
                    ElseIf oPart.Description.Contains("Right") = True Then
                        strPartTypeSort = "02"
                    ElseIf oPart.Description.Contains("Head") Or oPart.Description.Contains("Top") Then
                        strPartTypeSort = "03"
                    ElseIf oPart.Description.Contains("Sill") Or oPart.Description.Contains("Bottom") Then
                        strPartTypeSort = "04"
                    Else 'Other Glazing Bead
                        strPartTypeSort = "05"
                    End If

                    'PDL Bars
                Case "PDL Bar", "Interior PDL Bar"
                    strRoutingStep = "55 - PDL"
                    strPartTypeSort = "01"

                    'Astragal Margin Cover
                Case "Astragal Margin Cover"
                    strRoutingStep = "60 - Astragal Margin Cover"
                    strPartTypeSort = "01"

                Case Else
                    ' Part types not listed above are routed by part class instead. Classes other
                    ' than those listed keep the "90" defaults.
                    Select Case strPartClass
                        'Hardware
                        Case "Hardware"
                            strRoutingStep = "70 - Hardware"
                            ' Hinges sort after all other hardware ("02" against "01").
                            If strPartType.Contains("Hinge") Then
                                strPartTypeSort = "02"
                            Else
                                strPartTypeSort = "01"
                            End If

                            'Weatherstrip, Vinyl, and PVC
                        Case "Weatherstrip", "PVC Component", "Vinyl Component"
                            strRoutingStep = "80 - Weatherstrip/Vinyl/PVC"
                            strPartTypeSort = "01"
                    End Select
            End Select
            ' The routing step value is the same either way; on a radius-head unit only the
            ' instruction name changes to the 1219W name.
            oBOMInstruction = New CommonLibrary.MultilevelBomInstruction("1222W - Swing Door Panel Assembly", strRoutingStep)
            If blnRadiusHead Then oBOMInstruction.Name = "1219W - Radius Door Panel Assembly"

            ' A wood part that also carries a Radius instruction additionally gets the 1251W parts
            ' list instruction with the same routing step, unless it already has one.
            If oPart.Instructions.Item("Part Class") IsNot Nothing AndAlso _
                oPart.Instructions.Item("Part Class").Value = "Wood Part" AndAlso _
                oPart.Instructions.Item("Radius") IsNot Nothing Then

                oBOMInstruction2 = New CommonLibrary.MultilevelBomInstruction("1251W - Radius Door Panel Parts List", strRoutingStep)
                If oPart.Instructions.Item(oBOMInstruction2.Name) Is Nothing Then
                    oPart.Instructions.Add(oBOMInstruction2)
                End If

            End If
            ' Mantel parts also get a 1224W instruction. Its location comes from the description,
            ' with Interior tested before Exterior and "99 - Misc" used when neither appears.
            If strPartType = "Mantel" Or strPartType = "Mantel Support Block" Then

                Dim strRoutingLocation As String = "99 - Misc"
                If oPart.Description.Contains("Interior") Then
                    strRoutingLocation = "10 - Interior"
                ElseIf oPart.Description.Contains("Exterior") Then
                    strRoutingLocation = "20 - Exterior"
                End If
                Dim oBOMInstruction3 As New CommonLibrary.MultilevelBomInstruction("1224W - Door Mantel Parts List", strRoutingLocation)

                If oPart.Instructions.Item(oBOMInstruction3.Name) Is Nothing Then
                    oPart.Instructions.Add(oBOMInstruction3)
                End If
            End If

            ' An instruction already on the part under this name is left as it is, so a repeat
            ' call never overwrites the first routing step.
            If oPart.Instructions.Item(oBOMInstruction.Name) Is Nothing Then
                oPart.Instructions.Add(oBOMInstruction)
            End If

            ' The variable is reused for the sort key, and the same add-only-if-missing rule means
            ' a "Sort Parts" value written earlier wins.
            oBOMInstruction2 = New CommonLibrary.MultilevelBomInstruction("Sort Parts", strPartTypeSort)


            If oPart.Instructions.Item(oBOMInstruction2.Name) Is Nothing Then
                oPart.Instructions.Add(oBOMInstruction2)
            End If
        End If
    End Sub
#End Region

#End Region

#Region "Final Assembly"

#Region "1233W - Final Assembly Loose Parts List"

    ''' <summary>
    ''' The labor and overhead parts are excluded. Every other part gets the 1233W instruction with
    ''' a placeholder value "-", but only when the unit's Model answer is one of the two listed
    ''' values.
    ''' </summary>
    Private Sub Add_1233W_FinalAssemblyLoosePartsList(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oPart As CommonLibrary.MultilevelBomPart, ByVal strProductionLine As String)
        If oPart.ID = "Bradedor Labor" Or oPart.ID = "Bradedor Overhead" Then Return
        ' The model is read from the window itself, not from its parent wrapping as the frame
        ' routine does.
        Dim strModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        If strModel = "XL Sterling" Or strModel = "Majesta" Then
            Dim oBOMInstruction As New CommonLibrary.MultilevelBomInstruction("1233W - Final Assembly Loose Parts List", "-")
            oPart.Instructions.Add(oBOMInstruction)
        End If
    End Sub

#End Region

#Region "1234W - Final Assembly Loose Parts"

    ''' <summary>
    ''' This follows the same rules as the 1233W routine but adds the 1234W label instruction.
    ''' </summary>
    Private Sub Add_1234W_FinalAssemblyLoosePartLabel(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oPart As CommonLibrary.MultilevelBomPart, ByVal strProductionLine As String)
        If oPart.ID = "Bradedor Labor" Or oPart.ID = "Bradedor Overhead" Then Return
        Dim strModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        If strModel = "XL Sterling" Or strModel = "Majesta" Then
            Dim oBOMInstruction As New CommonLibrary.MultilevelBomInstruction("1234W - Final Assembly Loose Part Label", "-")
            oPart.Instructions.Add(oBOMInstruction)
        End If
    End Sub

#End Region

#Region "1270W - Double Hung Balance Parts List"

    ''' <summary>
    ''' Recursive: only assemblies named exactly "Balance" get instructions, but every child
    ''' assembly is visited regardless of its own name.
    ''' </summary>
    Private Sub Add_1270W_DoubleHungBalancePartsList(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom)
        If oAssembly.Name = "Balance" Then
            Dim strUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
            Dim blnSashKit As Boolean = CSSharedFunctions.CC_IsSashKit(oWindow)
            Dim alRouting As ArrayList = oAssembly.Routing
            Dim strJamblinerType As String = "Unit Jambliner"
            ' The later checks overwrite earlier ones. A non-rectangular shape with a sash kit or
            ' "Jambliner Only" ends as "Radius Loose Jambliner", a non-rectangular shape alone
            ' gives "Radius Unit Jambliner", and a rectangular unit with neither condition stays
            ' "Unit Jambliner".
            If blnSashKit Or strUnitType = "Jambliner Only" Then
                strJamblinerType = "Loose Jambliner"
            End If
            If oWindow.Shape <> WindowTypes.Rectangular Then
                strJamblinerType = "Radius Unit Jambliner"
            End If
            If (oWindow.Shape <> WindowTypes.Rectangular) And (blnSashKit Or strUnitType = "Jambliner Only") Then
                strJamblinerType = "Radius Loose Jambliner"
            End If

            ' All three balance instructions get the same jambliner type value.
            For Each oPart As CommonLibrary.MultilevelBomPart In oAssembly.Parts
                AddNewPartInstruction(oPart, "1270W - Double Hung Balance Parts List", strJamblinerType)
                AddNewPartInstruction(oPart, "1274W - Double Hung Balance Part Label", strJamblinerType)
                AddNewPartInstruction(oPart, "1280W - Double Hung Balance Cart Parts List", strJamblinerType)
                ' The route code and the lead time instruction are added when the check reports
                ' the code missing. Because the check sits inside the part loop, a Balance
                ' assembly with no parts gets neither.
                If Not CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, _
                                               "Bradedor Double Hung Balances") Then
                    CSSharedFunctions.BOM_AddRouteCodes(alRouting, _
                                  "Bradedor Double Hung Balances", _
                                  194, _
                                  0, _
                                                  0.0)
                    AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Double Hung Balances", 1)
                End If
            Next
        End If
        For Each oSubAssembly As CommonLibrary.MultilevelBom In oAssembly
            Add_1270W_DoubleHungBalancePartsList(oWindow, oSubAssembly)
        Next
    End Sub


#End Region


#Region "1272M PDL Cut Parts List"

    ''' <summary>
    ''' A part with no "Cut Length" instruction returns before anything is written.
    ''' </summary>
    Private Sub Add_1272M_PDL_CutPartsList(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oPart As CommonLibrary.MultilevelBomPart, ByVal strProductionLine As String)
        If oPart.Instructions.Item("Cut Length") Is Nothing Then Return
        'BRADEDOR Change Request: Add standard Instructions for all PDLs to have on lables
        Dim strCutLength As String = GetInstructionValues(oPart.Instructions.Item("Cut Length (Fractional Inches)"))
        If strCutLength <> "" Then
            Dim fltCutLengthrounded As Single
            Dim strCutLength_Rounded As String

            'Bradedor wants to round to nearest 1/16th and take off fractions on PDL's 
            strCutLength_Rounded = GetInstructionValues(oPart.Instructions.Item("Cut Length (Fractional Inches)"))
            ' The numeric length is rounded to the nearest multiple of 0.0625 (1/16) before being
            ' converted to fraction text, so 23.47 becomes 23.5.
            fltCutLengthrounded = GetInstructionValues_Numeric(oPart.Instructions.Item("Cut Length"))
            strCutLength_Rounded = CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(fltCutLengthrounded, 0.0625, CommonLibrary.GeneralMath.RoundDirection.Nearest))
            AddNewPartInstruction(oPart, "Cut Length (Rounded) (Fractional Inches)", strCutLength_Rounded)
        End If

        ' When the assembly lacks a Product Sequence, the one on the top BOM entry is added, but
        ' only if that entry exists, is named "Unit" and carries that instruction.
        If oAssembly.Instructions("Product Sequence") Is Nothing Then
            If oWindow.MultiLevelBOM.Count > 0 Then
                If oWindow.MultiLevelBOM(0).Name = "Unit" Then
                    If oWindow.MultiLevelBOM(0).Instructions.Item("Product Sequence") IsNot Nothing Then
                        oAssembly.Instructions.Add(oWindow.MultiLevelBOM(0).Instructions.Item("Product Sequence"))
                    End If
                End If
            End If
        End If
        ' The list instruction's value is the production line passed in, while the cart list
        ' instruction always gets the same fixed value.
        Dim oBOMInstruction As New CommonLibrary.MultilevelBomInstruction( _
           "1272M - PDL Cut Parts List", strProductionLine)
        oPart.Instructions.Add(oBOMInstruction)
        Dim oBOMInstruction2 As New CommonLibrary.MultilevelBomInstruction( _
            "1287M - Cut Parts Cart List", "Manawa Final Assembly")
        oPart.Instructions.Add(oBOMInstruction2)
        ' Color defaults to "N/A" only when the part has no Color instruction; an existing value
        ' is kept.
        If oPart.Instructions.Item("Color") Is Nothing Then
            Dim oBOMInstruction3 As New CommonLibrary.MultilevelBomInstruction( _
           "Color", "N/A")
            oPart.Instructions.Add(oBOMInstruction3)
        End If
        ' Point Of View defaults to "Exterior", or to "Interior" when the description contains
        ' that word, and only when the part has no Point Of View instruction yet.
        If oPart.Instructions.Item("Point Of View") Is Nothing Then
            Dim oBOMInstruction4 As New CommonLibrary.MultilevelBomInstruction( _
           "Point Of View", "Exterior")
            If oPart.Description.Contains("Interior") Then
                oBOMInstruction4.Value = "Interior"
            End If
            oPart.Instructions.Add(oBOMInstruction4)
        End If
    End Sub
#End Region

#End Region

#End Region

#End Region

End Class
