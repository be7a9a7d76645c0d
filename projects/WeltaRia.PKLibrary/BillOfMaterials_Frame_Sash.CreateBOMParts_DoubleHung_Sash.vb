' Builds the bill-of-materials parts for one sash, top or bottom, of a double-hung window and adds
' them to the MultilevelBom passed in. Configuration answers and species, finish and colour data
' are read once; then the sash's glass sub-unit is picked and its component segments are derived.
' A first pass over the rotated segments adds exterior cover or cladding extrusions. A second
' pass, possibly over a rebuilt rectangular segment set, adds the wood rails and stiles and then
' the per-material hardware, interlocks and weatherstrips. One shared instruction list and one
' oSetting variable are handed to every part-creating call, and the assembly's parts are sorted
' once at the end.
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.DBLibrary
Imports ZALDETIA.PKLibrary.SharedLibrary
Imports ZALDETIA.[Interface]

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

    ''' <summary>
    ''' oAssembly.Name is expected to be exactly "Sash - Top" or "Sash - Bottom". The sub-unit
    ''' search only assigns a sash for those two names, and most later branches test them exactly or
    ''' through Contains("Top") and Contains("Bottom").
    ''' </summary>
    Private Sub CreateBOMParts_DoubleHung_Sash(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As MultilevelBom, ByVal oSegs As CompSegment())

        ' DirectCast throws InvalidCastException unless ParentCommon is a VSACommon. oCommon is
        ' later used to get the product sequence code and, through oCommon.Windows(0), as the
        ' window that many hardware parts are built against.
        Dim oCommon As VSACommon = DirectCast(oWindow.ParentCommon, VSACommon)

        Dim oCompSegs As CompSegment()
        Dim i As Integer
        Dim oBotSash As AWindow
        ' This single instruction list is shared by every part created below. Each part-creating
        ' call receives this same object, so any entries still present in it when a later part is
        ' made travel with that part too.
        Dim oInstructions As New MultilevelBomInstructionList
        Dim oExterior As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim oInterior As CSSharedFunctions.MilenixSpeciesFinishColorInfo

        ' The product sequence code is only consumed by the CreatePartByLookup calls further down:
        ' pile and bulb weatherstrips, ogee lugs and the hardware channel.
        Dim sProductSequenceCode As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeSash", oCommon, oWindow)

        ' The series flags are exact, case-sensitive string matches. A series name spelled
        ' differently leaves them False, which disables the Clad branch of the first pass and
        ' sends Sterling and Majesta to their non-Ultra tables in the second.
        Dim blnHeritage As Boolean = (oWindow.SeriesName.ToString() = "Heritage Series")
        Dim blnClassic As Boolean = (oWindow.SeriesName.ToString() = "Classic Series")
        Dim blnUltra As Boolean = (oWindow.SeriesName.ToString() = "Ultra Series")

        ' The Model answer becomes the material family that selects every shape table below
        ' (Sterling, XL Sterling, Majesta, Traditional, Old World). The Sash Material answer
        ' (Extruded, Clad, Wood) picks between cover extrusion, cladding and wood-only handling. A
        ' Model value matching no Case label gets no material-specific parts, only the wood rails
        ' and stiles with the default shape.
        Dim sSashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        Dim sSashMaterialType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")
        Dim sPerformance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
        Dim vProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
        Dim sSashInst As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")

        '1-14-09 Pocket Window is a separate BEV, not an addon
        If vProductName = "Pocket Window" Then
            ' Replacing the Model value sends a pocket window down the "Pocket Window" branch of
            ' every material Select Case below, whatever its Model answer was.
            sSashMaterial = "Pocket Window"
        End If

        'Get Sash information
        oBotSash = Nothing
        ' i counts the glass sub-units visited so far and is 1 on the first. The sash is therefore
        ' picked by its position in the sub-unit list, not by any property of the sub-unit.
        i = 0

        ' The top sash takes the first glass sub-unit and the bottom sash takes the second. With
        ' any other assembly name, or with too few glass sub-units, the loop ends with oBotSash
        ' still Nothing, and dereferencing it in the CalcCompLengths statement throws a
        ' NullReferenceException. oBotSash holds the chosen sash for both top and bottom
        ' assemblies.
        For Each osubWindow As WeltaRia.AWindow In CommonConstants.FindSubUnits(oWindow, "Glass")
            i += 1
            Select Case oAssembly.Name
                Case "Sash - Top"
                    ' Continue For passes over every sub-unit except the first, and the first one
                    ' exits the loop. So for the top assembly the chosen sash is the first glass
                    ' sub-unit.
                    If i <> 1 Then Continue For
                    oBotSash = osubWindow
                    Exit For
                Case "Sash - Bottom"
                    If i = 2 Then
                        oBotSash = osubWindow
                        Exit For
                    End If
            End Select
        Next

        ' Segments come from the first glass entry of the chosen sash, using its window type and
        ' facing, and CalcCompLengths receives them with Nothing as its second argument. Both
        ' passes iterate this array unless the radius-in-square-out rebuild replaces it.
        oCompSegs = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(SharedLibrary.CalcComLengthHelpers.GetCompSegments(oBotSash.glass(0).GlassSegments, oBotSash.WindowType, oBotSash.Facing), Nothing)

        ' Get Material,Color,Finish, etc details
        AddSpeciesFinishAssemblyInstructions_WindowSash(oBotSash, oAssembly)

        Dim sTRPosition As String = "" 'tenon routing position
        Dim sInstruction As String = ""

        ' sExtColor and sExtFinish are the assembly-level values. The per-segment sSashExtColor
        ' and sSashExtFinish in each pass are derived from them, and several extrusion parts
        ' record these unmodified values directly.
        Dim sIntSpecies As String = GetInstructionValues(oAssembly.Instructions("Interior Species"))
        Dim sExtSpecies As String = GetInstructionValues(oAssembly.Instructions("Exterior Species"))
        Dim sExtColor As String = GetInstructionValues(oAssembly.Instructions("Exterior Color"))
        Dim sExtFinish As String = GetInstructionValues(oAssembly.Instructions("Finish Type"))

        Dim sOgeeValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Ogee Lugs", True, "")
        Dim sWindowHrdwr As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Hardware", True, "")
        Dim sSashPlough As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Sash Plough", True, "")
        Dim sBRailWS As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Bottom Rail Weatherstrip Profile", True, "")

        oExterior = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True)
        oInterior = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True)

        ' The colour code, abbreviation and QA value are all taken from the exterior description.
        ' These three are what every extrusion part below records under the Milenix Color Code,
        ' Color Abbreviation and Color_QA instructions.
        Dim sIntColorCode As String = oExterior.ColorCode
        Dim sIntColorAbbr As String = oExterior.ColorAbbreviation
        Dim sIntColorQA As String = oExterior.Color_QA
        Dim sExtColor2 As String = oInterior.ColorFinish
        Dim sExt_IntFinish As String = oExterior.ColorFinish

        ' sIntExtColors is the colour written on wood rails, stiles and inserts. It is the
        ' interior ColorFinish alone; for Heritage Series or Wood sash material, the exterior
        ' ColorFinish is appended after a slash. For example, interior "Natural" with exterior
        ' "Primed" gives "Natural/Primed".
        Dim sIntExtColors As String = sExtColor2

        If oWindow.SeriesName = "Heritage Series" Or sSashMaterialType = "Wood" Then
            sIntExtColors = sIntExtColors & "/" & sExt_IntFinish
        End If

        ' There are three square-out flags, and all three act only on the top sash. optSquareHead
        ' rebuilds the top sash segments as a rectangle and strips its head rail tenon
        ' adjustments. optSquareStile puts top stiles in length rounding group 6. optSquareRail
        ' adds a top rail insert.
        Dim optSquareHead As Boolean = CSSharedFunctions.CC_IsRadiusInSquareOut(oWindow)
        Dim optSquareStile As Boolean = CSSharedFunctions.CC_IsSegmentInSquareOut(oWindow)
        Dim optSquareRail As Boolean = CSSharedFunctions.CC_IsHalfInSquareOut(oWindow)

        ' These part-building variables are declared outside both loops, so a value set for one
        ' segment stays for the next unless a branch assigns it again. For example, a segment
        ' whose orientation is none of Head, Sill, LeftSide or RightSide keeps the sGeoType the
        ' previous segment left.
        Dim sShape As String = ""
        Dim optCloneParts As String = ""
        Dim sGeoType As String = ""
        Dim sPartDetails As String = ""
        ' i_Swap holds the computed cut length for the weatherstrips and the hardware channel that
        ' are built by lookup; it is recomputed from the sash width each time it is used.
        Dim i_Swap As Single = 0
        Dim sCustomMaterial As String = ""
        Dim oSetting As CompSettings = Nothing

        ' The rotated array replaces oCompSegs. The second pass therefore also iterates it unless
        ' the square-head rebuild replaces it again, and it is the array handed to every
        ' CreatePart call alongside the current segment.
        oCompSegs = CSSharedFunctions.RotateCompSegments(oCompSegs)
        For Each oCompSeg As CompSegment In oCompSegs

            ' Get Default material values for exterior color, exterior finish
            ' This logic applies to all cases and is a precaution against "no"
            ' values being found by step 3
            Dim sSashExtColor As String = sExtColor
            ' Strips the " K-Kron2" suffix, including its leading space, from the colour name, so
            ' "Bronze K-Kron2" becomes "Bronze". A colour that contains "K-Kron2" without the
            ' leading space is left unchanged.
            If sSashExtColor.Contains(" K-Kron2") Then
                sSashExtColor = sSashExtColor.Replace(" K-Kron2", "")
            End If
            Dim sSashExtFinish As String = sExtFinish

            ' These tests use the unmodified sExtColor, so a stripped K-Kron2 suffix still selects
            ' the fluoropolymer finish. Primed or Unfinished colours take precedence and set both
            ' colour and finish to "Primed". Otherwise a K-Kron2 colour, an empty finish or an
            ' "Unfinished" finish becomes "70% Fluoropolymer". For example, "Bronze K-Kron2" with
            ' finish "" gives colour "Bronze" and finish "70% Fluoropolymer".
            If sExtColor.Contains("Primed") Or sExtColor.Contains("Unfinished") Then
                sSashExtColor = "Primed"
                sSashExtFinish = "Primed"
            ElseIf sExtColor.Contains("K-Kron2") Or sExtFinish = "" Or sExtFinish = "Unfinished" Then
                sSashExtFinish = "70% Fluoropolymer"
            End If

            ' We use the default values from above unless those values are overridden
            ' by Step 3 selections.
            Dim sStepExtFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sterling Sash Extrusion Finish", True, "")
            Dim sStepExtColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sterling Sash Extrusion Color", True, "")

            ' Step 3 overrides only as a pair. If either the finish answer or the colour answer is
            ' empty, both derived defaults from above are kept.
            If sStepExtFinish <> "" And sStepExtColor <> "" Then
                sSashExtColor = sStepExtColor
                sSashExtFinish = sStepExtFinish
            End If

            ' The orientation name (Head, Sill, LeftSide, RightSide) selects the shape and length
            ' values. Any other name matches no Case, so its lengths stay zero and shape and type
            ' carry over from the previous segment.
            Dim sCurrentUnit As String = oCompSeg.Orientation.ToString()
            ' These values are reset to zero for every segment, so any length the tables below do
            ' not assign reaches CreatePartGeoBOM_GetCompSettings as 0 rather than as an earlier
            ' segment's value.
            Dim dblRouteLength As Single = 0
            Dim dblTenonRoute As Single = 0
            Dim dblCSPTopTenonAdj As Single = 0
            Dim dblCSPTopExtAdj As Single = 0
            Dim dblCSPBotTenonAdj As Single = 0
            Dim dblLengthCSPTopExt As Single = 0
            Dim dblLengthCSPTopTenon As Single = 0
            Dim dblLengthCSPBotExt As Single = 0
            Dim dblLengthCSPBotTenon As Single = 0

            ' Extruded sashes get one "Sash Cover" part per segment. Sterling, XL Sterling and
            ' Pocket Window share one table. The default is shape BU306 with -0.25 tenon lengths.
            ' Stiles get 1.109375 (top) or 1.296875 (bottom) extension lengths. The bottom head is
            ' a fiberglass B5181 with 1.1015625 tenon lengths and a K-Kron2 finish.
            If sSashMaterialType = "Extruded" Then
                sGeoType = "Sash Cover"
                sCustomMaterial = "Aluminum Extrusion"
                Select Case sSashMaterial
                    Case "Sterling", "XL Sterling"
                        sShape = "BU306"
                        dblLengthCSPTopTenon = -0.25F
                        dblLengthCSPBotTenon = -0.25F
                        ' The top head and top sill match empty Cases and so keep the BU306 shape
                        ' and -0.25 tenon lengths set above; only the stiles receive extension
                        ' lengths.
                        If oAssembly.Name = "Sash - Top" Then
                            Select Case sCurrentUnit
                                Case "Head"
                                Case "Sill"
                                Case "LeftSide", "RightSide"
                                    dblLengthCSPTopExt = 1.109375F
                                    dblLengthCSPBotExt = 1.109375F
                            End Select
                        ElseIf oAssembly.Name = "Sash - Bottom" Then
                            Select Case sCurrentUnit
                                Case "Head"
                                    sShape = "B5181"
                                    sCustomMaterial = "Fiberglass"
                                    sSashExtFinish = "K-Kron2"
                                    dblLengthCSPTopTenon = 1.1015625F
                                    dblLengthCSPBotTenon = 1.1015625F
                                    ' Species instructions are added only for the fiberglass
                                    ' bottom head, ahead of the colour instructions that every
                                    ' cover part receives after the Select.
                                    oInstructions.Add(New MultilevelBomInstruction("Interior Species", sIntSpecies))
                                    oInstructions.Add(New MultilevelBomInstruction("Exterior Species", sExtSpecies))
                                Case "Sill"
                                    sShape = "BU310"
                                Case "LeftSide", "RightSide"
                                    dblLengthCSPTopExt = 1.296875F
                                    dblLengthCSPBotExt = 1.296875F
                            End Select
                        End If

                    ' Majesta sets no default shape before its Select. Every Case assigns one, so
                    ' a segment with an unlisted orientation reuses the previous segment's sShape,
                    ' or an empty string on the first segment.
                    Case "Majesta"
                        If oAssembly.Name = "Sash - Top" Then
                            Select Case sCurrentUnit
                                Case "Head"
                                    sShape = "BU881"
                                    dblLengthCSPTopTenon = -0.265625F
                                    dblLengthCSPBotTenon = -0.265625F
                                Case "Sill"
                                    sShape = "BU881"
                                    dblLengthCSPTopTenon = -0.265625F
                                    dblLengthCSPBotTenon = -0.265625F
                                Case "LeftSide", "RightSide"
                                    sShape = "BU881"
                                    dblLengthCSPTopExt = 1.453125F
                                    dblLengthCSPBotExt = 1.453125F
                            End Select
                        ElseIf oAssembly.Name = "Sash - Bottom" Then
                            Select Case sCurrentUnit
                                Case "Head"
                                    sShape = "BU883"
                                    dblLengthCSPTopTenon = 1.15625F
                                    dblLengthCSPBotTenon = 1.15625F
                                Case "Sill"
                                    sShape = "BU882"
                                    dblLengthCSPTopTenon = -0.265625F
                                    dblLengthCSPBotTenon = -0.265625F
                                Case "LeftSide", "RightSide"
                                    sShape = "BU881"
                                    dblLengthCSPTopExt = 1.5625F
                                    dblLengthCSPBotExt = 1.5625F
                            End Select
                        End If

                    ' Pocket Window repeats the Sterling extruded table value for value, including
                    ' the fiberglass B5181 bottom head with its species instructions.
                    Case "Pocket Window"
                        sShape = "BU306"
                        dblLengthCSPTopTenon = -0.25F
                        dblLengthCSPBotTenon = -0.25F
                        If oAssembly.Name = "Sash - Top" Then
                            Select Case sCurrentUnit
                                Case "Head"
                                Case "Sill"
                                Case "LeftSide", "RightSide"
                                    dblLengthCSPTopExt = 1.109375F
                                    dblLengthCSPBotExt = 1.109375F
                            End Select
                        ElseIf oAssembly.Name = "Sash - Bottom" Then
                            Select Case sCurrentUnit
                                Case "Head"
                                    sShape = "B5181"
                                    sCustomMaterial = "Fiberglass"
                                    sSashExtFinish = "K-Kron2"
                                    dblLengthCSPTopTenon = 1.1015625F
                                    dblLengthCSPBotTenon = 1.1015625F
                                    oInstructions.Add(New MultilevelBomInstruction("Interior Species", sIntSpecies))
                                    oInstructions.Add(New MultilevelBomInstruction("Exterior Species", sExtSpecies))
                                Case "Sill"
                                    sShape = "BU310"
                                Case "LeftSide", "RightSide"
                                    dblLengthCSPTopExt = 1.296875F
                                    dblLengthCSPBotExt = 1.296875F
                            End Select
                        End If

                End Select

                ' The description uses the unstripped sExtColor. The two checkrail cases below
                ' replace the description entirely; the other cases keep it and only add a saw
                ' part type.
                sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", sExtColor, sCurrentUnit, True)
                'Special case for sashes, we need to identify them as checkrail cover
                If oAssembly.Name.Contains("Top") And sCurrentUnit = "Sill" Then
                    ' The top sill and the bottom head are the members this code names checkrail
                    ' covers. Each assembly name and orientation pair matches at most one branch.
                    ' A segment matching none, such as an unlisted orientation, gets no Saw Part
                    ' Type instruction.
                    sPartDetails = "Top Checkrail Cover " & sExtColor
                    ' The top head and top sill both get the "Top Rail / Checkrail" saw part type.
                    ' Stiles get "Top Stile" or "Bottom Stile" through Contains("Side"), which
                    ' matches both LeftSide and RightSide.
                    oInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Top Rail / Checkrail"))
                ElseIf oAssembly.Name.Contains("Bottom") And sCurrentUnit = "Head" Then
                    sPartDetails = "Bottom Checkrail Cover " & sExtColor
                    oInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Bottom Checkrail"))
                ElseIf oAssembly.Name.Contains("Top") And sCurrentUnit = "Head" Then
                    oInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Top Rail / Checkrail"))
                ElseIf oAssembly.Name.Contains("Top") And sCurrentUnit.Contains("Side") Then
                    oInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Top Stile"))
                ElseIf oAssembly.Name.Contains("Bottom") And sCurrentUnit = "Sill" Then
                    oInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Bottom Rail"))
                ElseIf oAssembly.Name.Contains("Bottom") And sCurrentUnit.Contains("Side") Then
                    oInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Bottom Stile"))
                End If

                ' The finish comes from sSashExtFinish: the K-Kron2 set in the table on the bottom
                ' head, and elsewhere the derived default or Step 3 finish. The colour is always
                ' the unstripped assembly colour.
                oInstructions.Add(New MultilevelBomInstruction("Color", sExtColor))
                oInstructions.Add(New MultilevelBomInstruction("Finish Type", sSashExtFinish))
                oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sIntColorCode))
                oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sIntColorAbbr))
                oInstructions.Add(New MultilevelBomInstruction("Color_QA", sIntColorQA))
                ' Only the four length values vary by shape. The four adjustments are zero and
                ' both custom material slots are "SD". The oSetting variable given here is the one
                ' passed to CreatePart on the next line, so the two calls stay paired and in this
                ' order.
                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, dblLengthCSPTopExt, dblLengthCSPTopTenon, dblLengthCSPBotExt, dblLengthCSPBotTenon,
                                               "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oSetting)
                ' The cover part is built against oWindow. It receives the whole segment array,
                ' the current segment and the shared instruction list, with "Aluminum Extrusion"
                ' or "Fiberglass" as the material chosen above.
                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, sCustomMaterial, sGeoType, 0F, oSetting, oWindow, oAssembly, oCompSegs, oCompSeg, oInstructions)

            ElseIf sSashMaterialType = "Clad" Then

                '*****************************************************************************************
                '***********ULTRA TRADITIONAL CASE ********************************************************
                '*****************************************************************************************
                If blnUltra And sSashMaterial = "Traditional" Then
                    ' Clad sashes get cladding only for the Ultra or Classic series with the
                    ' Traditional model; every other clad combination, and the Wood material type,
                    ' adds nothing in this pass. The two series share every length except the top
                    ' sill tenon (1.224 Ultra, 1.194 Classic) and differ in shape prefix, BU0
                    ' versus B00.
                    sGeoType = "Sash Cladding"
                    sCustomMaterial = "Aluminum Extrusion"
                    If oAssembly.Name = "Sash - Top" Then
                        Select Case sCurrentUnit
                            Case "Head"
                                'BU024 Ultra Rafter
                                sShape = "BU024"
                                dblLengthCSPTopTenon = 1.261F
                                dblLengthCSPBotTenon = 1.261F
                            Case "Sill"
                                sShape = "BU026"
                                dblLengthCSPTopTenon = 1.224F
                                dblLengthCSPBotTenon = 1.224F
                            Case "LeftSide", "RightSide"
                                'BU022 Ultra Side Rafter
                                sShape = "BU022"
                                dblLengthCSPTopExt = 1.4335F
                                dblLengthCSPBotExt = 1.4335F
                        End Select
                    ElseIf oAssembly.Name = "Sash - Bottom" Then
                        Select Case sCurrentUnit
                            Case "Head"
                                'BU028 Ultra Upper
                                sShape = "BU028"
                                dblLengthCSPTopTenon = 1.24F
                                dblLengthCSPBotTenon = 1.24F
                            Case "Sill"
                                'BU029 Ultra Lower
                                sShape = "BU029"
                                dblLengthCSPTopTenon = 1.194F
                                dblLengthCSPBotTenon = 1.194F
                            Case "LeftSide", "RightSide"
                                'BU022 Ultra Side Rafter
                                sShape = "BU022"
                                dblLengthCSPTopExt = 1.4453125F
                                dblLengthCSPBotExt = 1.4453125F
                        End Select
                    End If

                    ' The description uses the fixed "Cladding" type with False as its last
                    ' argument, unlike the cover path, which passes sGeoType and True. The Ultra
                    ' branch records no Tenon Type and always uses the derived finish.
                    sPartDetails = CSSharedFunctions.BOM_CreatePartDescription("Cladding", "", sExtColor, sCurrentUnit, False)
                    oInstructions.Add(New MultilevelBomInstruction("Color", sExtColor))
                    oInstructions.Add(New MultilevelBomInstruction("Finish Type", sSashExtFinish))
                    oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sIntColorCode))
                    oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sIntColorAbbr))
                    oInstructions.Add(New MultilevelBomInstruction("Color_QA", sIntColorQA))
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, dblLengthCSPTopExt, dblLengthCSPTopTenon, dblLengthCSPBotExt, dblLengthCSPBotTenon,
                                                "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oSetting)
                    CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, sCustomMaterial, sGeoType, 0F, oSetting, oWindow, oAssembly, oCompSegs, oCompSeg, oInstructions)

                ElseIf blnClassic And sSashMaterial = "Traditional" Then
                    sGeoType = "Sash Cladding"
                    sCustomMaterial = "Aluminum Extrusion"
                    If oAssembly.Name = "Sash - Top" Then
                        Select Case sCurrentUnit
                            Case "Head"
                                sShape = "B0024"
                                dblLengthCSPTopTenon = 1.261F
                                dblLengthCSPBotTenon = 1.261F
                            Case "Sill"
                                sShape = "B0026"
                                dblLengthCSPTopTenon = 1.194F
                                dblLengthCSPBotTenon = 1.194F
                            Case "LeftSide", "RightSide"
                                sShape = "B0022"
                                dblLengthCSPTopExt = 1.4335F
                                dblLengthCSPBotExt = 1.4335F
                        End Select
                    ElseIf oAssembly.Name = "Sash - Bottom" Then
                        Select Case sCurrentUnit
                            Case "Head"
                                sShape = "B0028"
                                dblLengthCSPTopTenon = 1.24F
                                dblLengthCSPBotTenon = 1.24F
                            Case "Sill"
                                sShape = "B0029"
                                dblLengthCSPTopTenon = 1.194F
                                dblLengthCSPBotTenon = 1.194F
                            Case "LeftSide", "RightSide"
                                sShape = "B0022"
                                dblLengthCSPTopExt = 1.4453125F
                                dblLengthCSPBotExt = 1.4453125F
                        End Select
                    End If

                    ' The tenon type code starts with "T" or "B" for the top or bottom sash, and
                    ' "LS" or "RS" is appended for the left or right stile. A bottom LeftSide
                    ' segment gives "BLS"; a top Head or Sill gives plain "T".
                    Dim sTenonType As String = "T"
                    If oAssembly.Name.Contains("Bottom") Then
                        sTenonType = "B"
                    End If
                    If sCurrentUnit.Contains("Left") Then
                        sTenonType &= "LS"
                    End If
                    If sCurrentUnit.Contains("Right") Then
                        sTenonType &= "RS"
                    End If
                    oInstructions.Add(New MultilevelBomInstruction("Tenon Type", sTenonType))

                    Dim sCladFinish As String = sSashExtFinish
                    ' Every shape this branch assigns begins with B0, so the swap turns on finish
                    ' and colour. A Polyester finish with Hartford Green in any letter case is
                    ' recorded as Baked Enamel. Only the Finish Type instruction changes;
                    ' sSashExtFinish itself stays as it was.
                    If sShape.StartsWith("B0") And sSashExtFinish = "Polyester" And sExtColor.ToUpper() = "HARTFORD GREEN" Then
                        sCladFinish = "Baked Enamel"
                    End If

                    sPartDetails = CSSharedFunctions.BOM_CreatePartDescription("Cladding", "", sExtColor, sCurrentUnit, False)
                    oInstructions.Add(New MultilevelBomInstruction("Color", sExtColor))
                    oInstructions.Add(New MultilevelBomInstruction("Finish Type", sCladFinish))
                    oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sIntColorCode))
                    oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sIntColorAbbr))
                    oInstructions.Add(New MultilevelBomInstruction("Color_QA", sIntColorQA))
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, dblLengthCSPTopExt, dblLengthCSPTopTenon, dblLengthCSPBotExt, dblLengthCSPBotTenon,
                                                "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oSetting)
                    CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, sCustomMaterial, sGeoType, 0F, oSetting, oWindow, oAssembly, oCompSegs, oCompSeg, oInstructions)
                End If

            End If
        Next

        'For a radius in square out top sash the wood parts are built from a square shape of the sash
        If optSquareHead And oAssembly.Name = "Sash - Top" Then
            ' For a radius-in-square-out top sash, the wood pass uses a plain rectangle with the
            ' sash's start point, width and height instead of its real segments. The rectangle is
            ' wrapped in a new Window inside a one-element WindowList, and the segments derived
            ' from it replace oCompSegs for the rest of the routine, including every CreatePart
            ' call.
            Dim oShapeParametric As GeneralShapeParametric = Nothing
            oShapeParametric = New GeneralShapeParametric()
            Dim oShapeWindow As New Window()
            oShapeParametric.Shape = ExtendedShapes.Rectangle
            oShapeParametric.StartX = oBotSash.StartX
            oShapeParametric.StartY = oBotSash.StartY
            oShapeParametric.Width = oBotSash.Width
            oShapeParametric.Height = oBotSash.Height
            ' GenerateComponentsFromShape runs only after the shape type, start point and both
            ' dimensions are set, so the generated components describe this rectangle.
            oShapeParametric.GenerateComponentsFromShape()
            oShapeWindow.ADP = oShapeParametric
            Dim oShapeWindows(0) As Window
            oShapeWindows(0) = oShapeWindow
            oCompSegs = SharedLibrary.CalcComLengthHelpers.GetConfigurationsCompSegs(New WindowList(oShapeWindows), True, True, False)
        End If

        ' The second pass makes one wood part per segment. It then adds, for that same segment,
        ' the Majesta checkrail filler bead and the top or bottom sash hardware, so parts are
        ' appended in segment order.
        For Each oCompSeg As CompSegment In oCompSegs

            ' This repeats the first pass's per-segment colour and finish derivation. In this pass
            ' the derived values feed the BU349/BU309 interlocks and the Majesta checkrail
            ' interlocks BU885 and BU886.
            Dim sSashExtColor As String = sExtColor
            If sSashExtColor.Contains(" K-Kron2") Then
                sSashExtColor = sSashExtColor.Replace(" K-Kron2", "")
            End If
            Dim sSashExtFinish As String = sExtFinish

            If sExtColor.Contains("Primed") Or sExtColor.Contains("Unfinished") Then
                sSashExtColor = "Primed"
                sSashExtFinish = "Primed"
            ElseIf sExtColor.Contains("K-Kron2") Or sExtFinish = "" Or sExtFinish = "Unfinished" Then
                sSashExtFinish = "70% Fluoropolymer"
            End If

            Dim sStepExtFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sterling Sash Extrusion Finish", True, "")
            Dim sStepExtColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sterling Sash Extrusion Color", True, "")

            If sStepExtFinish <> "" And sStepExtColor <> "" Then
                sSashExtColor = sStepExtColor
                sSashExtFinish = sStepExtFinish
            End If

            Dim sCurrentUnit As String = oCompSeg.Orientation.ToString()
            Dim dblRouteLength As Single = 0
            Dim dblCSPTopExtAdj As Single = 0
            Dim dblCSPTopTenonAdj As Single = 0
            Dim dblCSPBotExtAdj As Single = 0
            Dim dblCSPBotTenonAdj As Single = 0
            Dim dblLengthCSPTopExt As Single = 0
            Dim dblLengthCSPTopTenon As Single = 0
            Dim dblLengthCSPBotExt As Single = 0
            Dim dblLengthCSPBotTenon As Single = 0

            ' These are the defaults used when no table overrides them: all four adjustment
            ' parameters start at 0.984375, and the part width equals dblCSPTopExtAdjTenon. The
            ' tables reassign dblCSPTopTenonAdjTenon, dblCSPTopExtAdjExt and dblCSPTopTenonAdjExt,
            ' but never dblCSPTopExtAdjTenon, so that one stays 0.984375.
            Dim dblCSPTopExtAdjTenon As Single = 0.984375F
            Dim dblCSPTopTenonAdjTenon As Single = 0.984375F
            Dim dblCSPTopExtAdjExt As Single = 0.984375F
            Dim dblCSPTopTenonAdjExt As Single = 0.984375F

            Dim dblPartWidth As Single = dblCSPTopExtAdjTenon
            ' Shape 9998 is kept by any material without a table entry, such as Old World or an
            ' unexpected Model answer. Such sashes still get rails and stiles with the 0.984375
            ' defaults.
            sShape = "9998"

            Select Case sSashMaterial
                Case "Sterling", "XL Sterling"
                    ' Sterling and XL Sterling choose between an Ultra table and a non-Ultra
                    ' table. In both, the top sash sets the interior tenon adjustment to 0.984375
                    ' and the bottom to 0.875. The exterior adjustment differs per sash, for
                    ' example 1.046875 on the Ultra top and 2.5625 on the Ultra bottom.
                    If blnUltra Then
                        If oAssembly.Name = "Sash - Top" Then
                            dblCSPTopTenonAdjTenon = 0.984375F
                            dblCSPTopExtAdjExt = 1.046875F
                            Select Case sCurrentUnit
                                Case "Head"
                                    sShape = "1304"
                                    dblCSPTopTenonAdjExt = 0.96875F
                                Case "Sill"
                                    sShape = "1306"
                                Case "LeftSide"
                                    sShape = "1336"
                                Case "RightSide"
                                    sShape = "1336"
                            End Select
                        ElseIf oAssembly.Name = "Sash - Bottom" Then
                            dblCSPTopTenonAdjTenon = 0.875F
                            dblCSPTopExtAdjExt = 2.5625F
                            Select Case sCurrentUnit
                                Case "Head"
                                    sShape = "1308"
                                Case "Sill"
                                    sShape = "1302"
                                    dblCSPTopTenonAdjExt = 0.96875F
                                Case "LeftSide"
                                    sShape = "1336"
                                Case "RightSide"
                                    sShape = "1336"
                            End Select
                        End If
                    ElseIf oAssembly.Name = "Sash - Top" Then
                        ' The non-Ultra top sets the exterior tenon adjustment to 0.96875 for
                        ' every member up front, and the sill alone puts it back to 0.984375. This
                        ' is the reverse of the Ultra top, where only the head changes it.
                        dblCSPTopTenonAdjTenon = 0.984375F
                        dblCSPTopExtAdjExt = 1.125F
                        dblCSPTopTenonAdjExt = 0.96875F
                        Select Case sCurrentUnit
                            Case "Head"
                                sShape = "1320"
                            Case "Sill"
                                sShape = "1322"
                                dblCSPTopTenonAdjExt = 0.984375F
                            Case "LeftSide"
                                sShape = "1343"
                            Case "RightSide"
                                sShape = "1343"
                        End Select
                    ElseIf oAssembly.Name = "Sash - Bottom" Then
                        dblCSPTopTenonAdjTenon = 0.875F
                        dblCSPTopExtAdjExt = 2.776F
                        Select Case sCurrentUnit
                            Case "Head"
                                sShape = "1328"
                            Case "Sill"
                                sShape = "1330"
                                dblCSPTopTenonAdjExt = 0.96875F
                            Case "LeftSide"
                                sShape = "1343"
                            Case "RightSide"
                                sShape = "1343"
                        End Select
                    End If

                ' Traditional is the only material whose part width is set per member: 1.765625 by
                ' default, 2.34375 on the top head, 1.625 on the top sill and bottom head, and
                ' 3.3125 on the bottom sill. The rail and stile step below keeps these widths only
                ' for Traditional.
                Case "Traditional"
                    Select Case oAssembly.Name
                        Case "Sash - Top"
                            dblCSPTopTenonAdjTenon = 1.71875F
                            dblCSPTopExtAdjExt = 1.0F
                            dblCSPTopTenonAdjExt = 1.140625F
                            dblPartWidth = 1.765625F
                            Select Case sCurrentUnit
                                Case "Head"
                                    sShape = "1393"
                                    ' The plough answer swaps the profile. A top head becomes 1396
                                    ' when the answer contains "No" or "Bottom"; a bottom sill
                                    ' becomes 1395 when it contains "No" or "Top". Contains is
                                    ' case-sensitive, so a lower-case "no" does not switch.
                                    If sSashPlough.Contains("No") Or sSashPlough.Contains("Bottom") Then
                                        sShape = "1396"
                                    End If
                                    dblPartWidth = 2.34375F
                                    dblCSPTopTenonAdjExt = 0.875F
                                Case "Sill"
                                    sShape = "1305"
                                    dblPartWidth = 1.625F
                                Case "LeftSide"
                                    sShape = "1394"
                                Case "RightSide"
                                    sShape = "1394"
                            End Select
                        Case "Sash - Bottom"
                            dblCSPTopTenonAdjTenon = 0.6875F
                            dblCSPTopExtAdjExt = 2.6875F
                            dblCSPTopTenonAdjExt = 1.140625F
                            dblPartWidth = 1.765625F
                            Select Case sCurrentUnit
                                Case "Head"
                                    sShape = "1391"
                                    dblPartWidth = 1.625F
                                Case "Sill"
                                    sShape = "1392"
                                    If sSashPlough.Contains("No") Or sSashPlough.Contains("Top") Then
                                        sShape = "1395"
                                    End If
                                    dblPartWidth = 3.3125F
                                    dblCSPTopTenonAdjExt = 0.875F
                                Case "LeftSide"
                                    sShape = "1394"
                                Case "RightSide"
                                    sShape = "1394"
                            End Select
                    End Select

                ' The Majesta Ultra and non-Ultra tables differ in shapes (1408–1412 versus
                ' 1403–1407) and in a few adjustments. Examples are the bottom interior tenon
                ' (0.93125 versus 1.09375) and the top exterior (1.438 versus 1.5).
                Case "Majesta"
                    If blnUltra Then
                        If oAssembly.Name = "Sash - Top" Then
                            dblCSPTopTenonAdjTenon = 2.375F
                            dblCSPTopExtAdjExt = 1.438F
                            dblCSPTopTenonAdjExt = 1.484375F
                            Select Case sCurrentUnit
                                Case "Head"
                                    sShape = "1408"
                                Case "Sill"
                                    sShape = "1409"
                                Case "LeftSide"
                                    sShape = "1412"
                                Case "RightSide"
                                    sShape = "1412"
                            End Select
                        ElseIf oAssembly.Name = "Sash - Bottom" Then
                            dblCSPTopTenonAdjTenon = 0.93125F
                            dblCSPTopExtAdjExt = 3.26F
                            dblCSPTopTenonAdjExt = 1.484375F
                            Select Case sCurrentUnit
                                Case "Head"
                                    sShape = "1410"
                                Case "Sill"
                                    sShape = "1411"
                                Case "LeftSide"
                                    sShape = "1412"
                                Case "RightSide"
                                    sShape = "1412"
                            End Select
                        End If
                    ElseIf oAssembly.Name = "Sash - Top" Then
                        dblCSPTopTenonAdjTenon = 2.375F
                        dblCSPTopExtAdjExt = 1.5F
                        dblCSPTopTenonAdjExt = 1.484375F
                        Select Case sCurrentUnit
                            Case "Head"
                                sShape = "1403"
                            Case "Sill"
                                sShape = "1404"
                                dblCSPTopTenonAdjExt = 1.5F
                            Case "LeftSide"
                                sShape = "1407"
                            Case "RightSide"
                                sShape = "1407"
                        End Select
                    ElseIf oAssembly.Name = "Sash - Bottom" Then
                        dblCSPTopTenonAdjTenon = 1.09375F
                        dblCSPTopExtAdjExt = 3.26F
                        dblCSPTopTenonAdjExt = 1.484375F
                        Select Case sCurrentUnit
                            Case "Head"
                                sShape = "1405"
                                dblCSPTopTenonAdjExt = 1.5F
                            Case "Sill"
                                sShape = "1406"
                            Case "LeftSide"
                                sShape = "1407"
                            Case "RightSide"
                                sShape = "1407"
                        End Select
                    End If

                ' Pocket Window uses the same adjustments as Ultra Sterling, but the top sill and
                ' bottom head use 1332 and 1334 instead of 1306 and 1308.
                Case "Pocket Window"
                    If oAssembly.Name = "Sash - Top" Then
                        dblCSPTopTenonAdjTenon = 0.984375F
                        dblCSPTopExtAdjExt = 1.046875F
                        Select Case sCurrentUnit
                            Case "Head"
                                sShape = "1304"
                                dblCSPTopTenonAdjExt = 0.96875F
                            Case "Sill"
                                sShape = "1332"
                            Case "LeftSide"
                                sShape = "1336"
                            Case "RightSide"
                                sShape = "1336"
                        End Select
                    ElseIf oAssembly.Name = "Sash - Bottom" Then
                        dblCSPTopTenonAdjTenon = 0.875F
                        dblCSPTopExtAdjExt = 2.5625F
                        Select Case sCurrentUnit
                            Case "Head"
                                sShape = "1334"
                            Case "Sill"
                                sShape = "1302"
                                dblCSPTopTenonAdjExt = 0.96875F
                            Case "LeftSide"
                                sShape = "1336"
                            Case "RightSide"
                                sShape = "1336"
                        End Select
                    End If

                ' Old World matches here but assigns nothing, so it keeps shape 9998 and every
                ' default adjustment.
                Case "Old World"
            End Select

            'Rail and stile length adjustments
            Select Case sCurrentUnit
                ' Rails and stiles are computed identically; only sGeoType and the square-out
                ' special cases differ. Each length is its adjustment plus 0.125, and the
                ' adjustments are passed negated. For a Traditional top head, the lengths are
                ' 1.125, 1.0, 1.84375 and 1.0, and the adjustments passed are -1.0, -0.875,
                ' -1.71875 and -0.875.
                Case "Head", "Sill"
                    sGeoType = "Rail"
                    If sSashMaterial <> "Traditional" Then
                        ' For every material except Traditional, this sets the width to 0.984375,
                        ' since dblCSPTopExtAdjTenon is never reassigned by the tables.
                        dblPartWidth = dblCSPTopExtAdjTenon
                    End If
                    dblCSPTopExtAdj = dblCSPTopExtAdjExt
                    dblCSPTopTenonAdj = dblCSPTopTenonAdjExt
                    ' The bottom exterior adjustment takes the interior tenon value, and both
                    ' tenon adjustments share the exterior tenon value, so only three distinct
                    ' numbers fill the four adjustment slots.
                    dblCSPBotExtAdj = dblCSPTopTenonAdjTenon
                    dblCSPBotTenonAdj = dblCSPTopTenonAdjExt
                    dblLengthCSPTopExt = CSng(dblCSPTopExtAdjExt + 0.125)
                    dblLengthCSPTopTenon = CSng(dblCSPTopTenonAdjExt + 0.125)
                    dblLengthCSPBotExt = CSng(dblCSPTopTenonAdjTenon + 0.125)
                    dblLengthCSPBotTenon = CSng(dblCSPTopTenonAdjExt + 0.125)
                    If sCurrentUnit = "Head" And optSquareHead And oAssembly.Name = "Sash - Top" Then
                        ' A radius-in-square-out top head is cut from the rebuilt rectangle with
                        ' no tenon adjustment. The tenon lengths drop to the bare 0.125 and both
                        ' tenon adjustments to 0, while the extension values are kept.
                        dblLengthCSPTopTenon = 0.125F
                        dblLengthCSPBotTenon = 0.125F
                        dblCSPTopTenonAdj = 0F
                        dblCSPBotTenonAdj = 0F
                    End If
                Case "LeftSide", "RightSide"
                    sGeoType = "Stile"
                    If sSashMaterial <> "Traditional" Then
                        dblPartWidth = dblCSPTopExtAdjTenon
                    End If
                    dblCSPTopExtAdj = dblCSPTopExtAdjExt
                    dblCSPTopTenonAdj = dblCSPTopTenonAdjExt
                    dblCSPBotExtAdj = dblCSPTopTenonAdjTenon
                    dblCSPBotTenonAdj = dblCSPTopTenonAdjExt
                    dblLengthCSPTopExt = CSng(dblCSPTopExtAdjExt + 0.125)
                    dblLengthCSPTopTenon = CSng(dblCSPTopTenonAdjExt + 0.125)
                    dblLengthCSPBotExt = CSng(dblCSPTopTenonAdjTenon + 0.125)
                    dblLengthCSPBotTenon = CSng(dblCSPTopTenonAdjExt + 0.125)
                    If optSquareStile And oAssembly.Name = "Sash - Top" Then
                        ' Top-sash stiles of a segment-in-square-out window are tagged with length
                        ' rounding group "6". The instruction enters the shared list before the
                        ' wood part is created, so that part receives it.
                        oInstructions.Add(New MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", CStr(6)))
                    End If
            End Select

            ' sGeoType is Rail or Stile from the step above, or the previous segment's type for an
            ' unmatched orientation. The checkrail members are renamed as in the first pass, but
            ' with the interior species in place of the colour.
            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, sIntSpecies, "", sCurrentUnit, True)
            If oAssembly.Name.Contains("Top") And sCurrentUnit = "Sill" Then
                sPartDetails = "Top Checkrail " & sIntSpecies
            ElseIf oAssembly.Name.Contains("Bottom") And sCurrentUnit = "Head" Then
                sPartDetails = "Bottom Checkrail " & sIntSpecies
            End If
            ' The part width is written through CStr of the Single, so 0.984375 becomes
            ' "0.984375". CStr formats with the current culture, so the decimal separator follows
            ' that culture.
            oInstructions.Add(New MultilevelBomInstruction("Part Width", CStr(dblPartWidth)))
            oInstructions.Add(New MultilevelBomInstruction("Interior Species", sIntSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Exterior Species", sExtSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Color", sIntExtColors))
            ' Rails get the head and sill custom material codes HD and SL; stiles get SD at both
            ' ends. The adjustments are negated here, whereas the insert below passes them
            ' unnegated.
            If sCurrentUnit = "Head" Or sCurrentUnit = "Sill" Then
                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(-dblCSPTopExtAdj, -dblCSPTopTenonAdj, -dblCSPBotExtAdj, -dblCSPBotTenonAdj, dblLengthCSPTopExt, dblLengthCSPTopTenon, dblLengthCSPBotExt, dblLengthCSPBotTenon,
                                            "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oSetting)
            Else
                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(-dblCSPTopExtAdj, -dblCSPTopTenonAdj, -dblCSPBotExtAdj, -dblCSPBotTenonAdj, dblLengthCSPTopExt, dblLengthCSPTopTenon, dblLengthCSPBotExt, dblLengthCSPBotTenon,
                                            "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oSetting)
            End If
            ' The wood part is built against oWindow, with the segment array in use for this pass,
            ' the current segment and the shared instruction list.
            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Wood Part", sGeoType, 0F, oSetting, oWindow, oAssembly, oCompSegs, oCompSeg, oInstructions)

            'Add the Top Rail Insert for a half in square out top sash
            If optSquareRail And sCurrentUnit = "Head" And oAssembly.Name = "Sash - Top" Then
                ' A half-in-square-out top sash gets an insert on the head, created right after
                ' the head rail. Its width and length both equal 0.625 minus the rail's part
                ' width; a Sterling head of 0.984375 gives -0.359375. The four adjustments are
                ' passed positive, and both custom material slots are SD.
                Dim sCustomMaterialST As String = "SD" 'Custom Materials for Insert part
                Dim sCustomMaterialED As String = "SD" 'Custom Materials
                Dim dblInsertWidth As Single = CSng(0.625 - dblPartWidth) 'less the width of the top rail
                Dim dblInsertLength As Single = dblInsertWidth

                ' The description is the head rail's own, with "Rail" replaced by "Rail Insert".
                ' Replace is case-sensitive and changes every occurrence of "Rail" in the text.
                sPartDetails = Replace(sPartDetails, "Rail", "Rail Insert")
                oInstructions.Add(New MultilevelBomInstruction("Part Width", CStr(dblPartWidth)))
                oInstructions.Add(New MultilevelBomInstruction("Interior Species", sIntSpecies))
                oInstructions.Add(New MultilevelBomInstruction("Exterior Species", sExtSpecies))
                oInstructions.Add(New MultilevelBomInstruction("Color", sIntExtColors))

                dblInsertWidth = CSng(0.625 - dblPartWidth)
                dblInsertLength = dblInsertWidth
                Dim dblInsertOffset As Single = 0F
                Dim dblRadius As Single = 0F

                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(dblCSPTopExtAdj, dblCSPTopTenonAdj, dblCSPBotExtAdj, dblCSPBotTenonAdj, dblLengthCSPTopExt, dblLengthCSPTopTenon, dblLengthCSPBotExt, dblLengthCSPBotTenon,
                                            "", "", "", sCustomMaterialED, "", "", "", "", "", "", sCustomMaterialST, "", "", "", oSetting, dblRadius, dblInsertWidth, dblInsertOffset, dblInsertLength)

                ' CreatePart's Boolean result gates the radius instruction. That instruction is
                ' attached to the last entry of oAssembly.Parts, taken to be the insert just
                ' added; the final Sort has not yet run, so insertion order still holds. The value
                ' is the sash's DLO Radius plus 0.625, so 18 gives "18.625". A missing dimension,
                ' or a value of 0 or less, adds nothing.
                If CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Wood Part", sGeoType, 0F, oSetting, oWindow, oAssembly, oCompSegs, oCompSeg, oInstructions) Then
                    Dim oSashTopDim As Dimension = oBotSash.Dimensions("DLO Radius")
                    If oSashTopDim IsNot Nothing AndAlso oSashTopDim.Value > 0 Then
                        AddNewPartInstruction(oAssembly.Parts(oAssembly.Parts.Count - 1), "Radius", CStr(oSashTopDim.Value + 0.625))
                    End If
                End If
            End If

            'Checkrail filler bead for the Majesta top sash
            If sSashMaterial = "Majesta" And oAssembly.Name = "Sash - Top" And sCurrentUnit = "Sill" Then
                ' The Majesta top sill gets a checkrail filler bead. Its shape depends on the
                ' glass thickness answer, the glazing bead answer and whether the head is a radius
                ' head.
                Dim WndBead As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glazing Bead", True, "")
                Dim WndGlassThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness", True, "")
                Dim optPocketWindow As Boolean = False
                Dim optSquareSides As Boolean = False
                Dim blnRadiusHead As Boolean = CSSharedFunctions.CC_IsRadiusHead(oWindow)
                Dim blnOnDevServer As Boolean = CSSharedFunctions.CC_IsUserOnDevServer(oWindow)
                Dim blnOnTestServer As Boolean = CSSharedFunctions.CC_IsUserOnTestServer(oWindow)

                ' Both optSquareSides and optPocketWindow are simply the negation of the
                ' radius-head test, so they are either both True or both False.
                If Not blnRadiusHead Then optSquareSides = True
                If Not blnRadiusHead Then optPocketWindow = True

                sGeoType = "Checkrail Filler Bead"
                sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, sIntSpecies, "", sCurrentUnit, True)

                'Determine what type of bead is called for
                If WndGlassThickness = "Double Glazed" Then
                    ' The choice reduces to four outcomes for double glazing. Without a radius
                    ' head, a Secure Glazed or Impact bead gives 1139 and any other bead gives
                    ' 6333; with a radius head the result is 1413. Any other thickness gives 6337
                    ' without a radius head and 1414 with one.
                    If (WndBead = "Secure Glazed" Or WndBead = "Impact") And optPocketWindow Then
                        sShape = "1139"
                    ElseIf optSquareSides Then
                        sShape = "6333"
                    Else
                        sShape = "1413"
                    End If
                Else
                    If optSquareSides Then
                        sShape = "6337"
                    Else
                        sShape = "1414"
                    End If
                End If

                ' Only the tenon lengths, 1.15625, are set; the extension lengths and all
                ' adjustments are zero. The colour is the interior ColorFinish (sExtColor2), not
                ' the combined wood colour.
                dblLengthCSPTopTenon = 1.15625F
                dblLengthCSPBotTenon = 1.15625F
                oInstructions.Add(New MultilevelBomInstruction("Interior Species", sIntSpecies))
                oInstructions.Add(New MultilevelBomInstruction("Color", sExtColor2))

                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 0F, dblLengthCSPTopTenon, 0F, dblLengthCSPBotTenon,
                                            "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oSetting)
                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Wood Part", sGeoType, 0F, oSetting, oWindow, oAssembly, oCompSegs, oCompSeg, oInstructions)
            End If

            'Top sash hardware, interlocks and weatherstrips
            If oAssembly.Name = "Sash - Top" Then
                ' Hardware for the top sash is chosen by material and orientation, and each If
                ' below is independent, so one segment can get several parts. For example, a
                ' Sterling extruded sill with "Zone 4" performance gets rebar, an interlock and
                ' foam weatherstrip, and no pile weatherstrip, because its performance contains
                ' "Zone".
                Select Case sSashMaterial
                    Case "Sterling", "XL Sterling"
                        ' The Contains("Sterling") test is always True inside this Case. Rebar
                        ' therefore depends on the Extruded material type, a performance
                        ' containing "Zone 4" or "High Velocity", and the sill orientation.
                        If sSashMaterial.Contains("Sterling") And sSashMaterialType = "Extruded" And (sPerformance.Contains("Zone 4") Or sPerformance.Contains("High Velocity")) And sCurrentUnit = "Sill" Then
                            sGeoType = "Rebar"
                            sShape = "BU343"
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "", sCurrentUnit, True)
                            ' Rebar gets -0.6875 tenon lengths, no custom material codes, and is
                            ' built against oWindow.
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 0F, -0.6875F, 0F, -0.6875F,
                                                        "", "", "", "", "", "", "", "", "", "", "", "", "", "", oSetting)
                            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Aluminum Extrusion", sGeoType, 0F, oSetting, oWindow, oAssembly, oCompSegs, oCompSeg, oInstructions)
                        End If

                        If sCurrentUnit = "Head" And sSashMaterial.Contains("Sterling") Then
                            sGeoType = "Weather Seal"
                            sShape = "B5177"
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "Beige", sCurrentUnit, False)
                            oInstructions.Add(New MultilevelBomInstruction("Color", "Beige"))
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 0F, 1.109375F, 0F, 1.109375F,
                                                        "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oSetting)
                            ' The weather seal, interlocks and most hardware below pass
                            ' oCommon.Windows(0), the parent's first window, to CreatePart,
                            ' whereas the wood parts and the rebar pass oWindow.
                            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Vinyl Component", sGeoType, 0F, oSetting, oCommon.Windows(0), oAssembly, oCompSegs, oCompSeg, oInstructions)
                        End If

                        If sCurrentUnit = "Sill" Then
                            sGeoType = "Interlock"
                            ' ProperCase turns "MIDNIGHT BLACK" into "Midnight Black", so the
                            ' case-sensitive Contains tests below match however the colour was
                            ' capitalised.
                            Dim sInterlockColor As String = StrConv(sExtColor, VbStrConv.ProperCase)

                            ' The interlock shape is BU349 for Extruded with a Zone performance
                            ' and B5160 for Extruded otherwise. For other material types it is
                            ' BU309 with a Zone performance and B5159 otherwise.
                            If sSashMaterialType = "Extruded" And sPerformance.Contains("Zone") Then
                                sShape = "BU349"
                            ElseIf sSashMaterialType = "Extruded" Then
                                sShape = "B5160"
                            ElseIf sPerformance.Contains("Zone") Then
                                sShape = "BU309"
                            Else
                                sShape = "B5159"
                            End If

                            oInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Interlock"))
                            ' The aluminium interlocks BU349 and BU309 take the derived sash
                            ' extrusion colour and finish plus the exterior colour codes. The
                            ' fiberglass B5160 and B5159 take a mapped colour, a fixed K-Kron2
                            ' finish and the species. All four get quantity 1 and 1.1015625 tenon
                            ' lengths.
                            If sShape = "BU349" Or sShape = "BU309" Then
                                'BU349 and BU309 are built in the extrusion color
                                sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", sSashExtColor, sCurrentUnit, False)
                                oInstructions.Add(New MultilevelBomInstruction("Color", sSashExtColor))
                                oInstructions.Add(New MultilevelBomInstruction("Finish Type", sSashExtFinish))
                                oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sIntColorCode))
                                oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sIntColorAbbr))
                                oInstructions.Add(New MultilevelBomInstruction("Color_QA", sIntColorQA))
                                oInstructions.Add(New MultilevelBomInstruction("Quantity", CStr(1)))
                                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 0F, 1.1015625F, 0F, 1.1015625F,
                                                            "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oSetting)
                                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Aluminum Extrusion", sGeoType, 0F, oSetting, oCommon.Windows(0), oAssembly, oCompSegs, oCompSeg, oInstructions)
                            Else
                                ' Fiberglass interlock colours fold into two stock colours. Any
                                ' name containing Abalone, Cloud or White becomes Ultra Pure
                                ' White, and any containing Midnight, Onyx or Corbeau becomes Coal
                                ' Black; others pass through in proper case. Because the first
                                ' rule runs first, a name matching both sets ends as Ultra Pure
                                ' White.
                                If (sShape = "B5160" Or sShape = "B5159") And (sInterlockColor.Contains("Abalone") Or sInterlockColor.Contains("Cloud") Or sInterlockColor.Contains("White")) Then
                                    sInterlockColor = "Ultra Pure White"
                                End If
                                If (sShape = "B5160" Or sShape = "B5159") And (sInterlockColor.Contains("Midnight") Or sInterlockColor.Contains("Onyx") Or sInterlockColor.Contains("Corbeau")) Then
                                    sInterlockColor = "Coal Black"
                                End If
                                sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", sInterlockColor, sCurrentUnit, False)
                                oInstructions.Add(New MultilevelBomInstruction("Color", sInterlockColor))
                                oInstructions.Add(New MultilevelBomInstruction("Finish Type", "K-Kron2"))
                                oInstructions.Add(New MultilevelBomInstruction("Interior Species", sIntSpecies))
                                oInstructions.Add(New MultilevelBomInstruction("Exterior Species", sExtSpecies))
                                oInstructions.Add(New MultilevelBomInstruction("Quantity", CStr(1)))
                                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 0F, 1.1015625F, 0F, 1.1015625F,
                                                           "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oSetting)
                                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Fiberglass", sGeoType, 0F, oSetting, oCommon.Windows(0), oAssembly, oCompSegs, oCompSeg, oInstructions)
                            End If
                        End If

                        'Foam weatherstrip
                        If sSashMaterial.Contains("Sterling") And sCurrentUnit = "Sill" Then
                            ' Foam weatherstrip is added to every Sterling or XL Sterling top
                            ' sill, whatever the material type or performance, with 1.1015625
                            ' tenon lengths.
                            sGeoType = "Foam Weatherstrip"
                            sShape = "B5174"
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "", sCurrentUnit, False)
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 0F, 1.1015625F, 0F, 1.1015625F,
                                                        "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oSetting)
                            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Weatherstrip", sGeoType, 0F, oSetting, oCommon.Windows(0), oAssembly, oCompSegs, oCompSeg, oInstructions)
                        End If

                        If sSashMaterial.Contains("Sterling") And sCurrentUnit = "Sill" And Not sPerformance.Contains("Zone") Then
                            ' Pile weatherstrip is created by lookup rather than from the segment
                            ' geometry. It has a fixed 1.25 cut length and a 0.208 usage factor,
                            ' so it does not depend on the sash width.
                            sGeoType = "Pile Weatherstrip"
                            sShape = "B5147"
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "", sCurrentUnit, False)
                            oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(1.25)))
                            CreatePartByLookup(oAssembly, "Weatherstrip", sShape, "5127960", sPartDetails, 0.208F, "", sGeoType, sProductSequenceCode, oInstructions, Nothing)
                        End If

                        If sSashMaterial.Contains("Sterling") And sOgeeValue = "Yes" And sCurrentUnit = "Sill" Then
                            ' Ogee lugs come as a right and a left part, each made by lookup with
                            ' a usage of 1.0. Wood sashes use shape 9813 with a 2.5 cut length and
                            ' Pine, or the real exterior species when the exterior finish is
                            ' "Unfinished". Extruded sashes use 9811 with a 2.25 cut length and
                            ' rename "70% Fluoropolymer" to "K-Kron2". Clad sashes get no lugs.
                            If sSashMaterialType = "Wood" Then
                                sGeoType = "Sash OG Lug STR DH"
                                sShape = "9813"
                                Dim sExtShape As String = "Pine"
                                If sExt_IntFinish = "Unfinished" Then
                                    sExtShape = sExtSpecies
                                End If
                                oInstructions.Add(New MultilevelBomInstruction("Exterior Species", sExtShape))
                                oInstructions.Add(New MultilevelBomInstruction("Color", sExt_IntFinish))
                                oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(2.5)))
                                CreatePartByLookup(oAssembly, "Wood Part", sShape, sShape, "OG Lug Right", 1.0F, "", sGeoType, sProductSequenceCode, oInstructions, Nothing)
                                ' Before the left lug is made, its own Exterior Species, Color and
                                ' Cut Length entries are added to the shared list, after the right
                                ' lug has been created.
                                oInstructions.Add(New MultilevelBomInstruction("Exterior Species", sExtShape))
                                oInstructions.Add(New MultilevelBomInstruction("Color", sExt_IntFinish))
                                oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(2.5)))
                                CreatePartByLookup(oAssembly, "Wood Part", sShape, sShape, "OG Lug Left", 1.0F, "", sGeoType, sProductSequenceCode, oInstructions, Nothing)
                            ElseIf sSashMaterialType = "Extruded" Then
                                sGeoType = "Sash OG Lug STR DH"
                                sShape = "9811"
                                Dim sExtShape As String = "Pine"
                                Dim sExtColorShape As String = Replace(sExt_IntFinish, "70% Fluoropolymer", "K-Kron2")
                                oInstructions.Add(New MultilevelBomInstruction("Exterior Species", sExtShape))
                                oInstructions.Add(New MultilevelBomInstruction("Color", sExtColorShape))
                                oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(2.25)))
                                CreatePartByLookup(oAssembly, "Wood Part", sShape, sShape, "OG Lug Right", 1.0F, "", sGeoType, sProductSequenceCode, oInstructions, Nothing)
                                oInstructions.Add(New MultilevelBomInstruction("Exterior Species", sExtShape))
                                oInstructions.Add(New MultilevelBomInstruction("Color", sExtColorShape))
                                oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(2.25)))
                                CreatePartByLookup(oAssembly, "Wood Part", sShape, sShape, "OG Lug Left", 1.0F, "", sGeoType, sProductSequenceCode, oInstructions, Nothing)
                            End If
                        End If

                    Case "Traditional"
                        ' Traditional top weatherstrips are cut from the sash width: width + 2.0
                        ' on the head and width + 2.5 on the sill, so a 30-wide sash gives 32 and
                        ' 32.5. Both use the same lookup key and a usage of 1.0.
                        If sCurrentUnit = "Head" Then
                            sGeoType = "Wstp Bulb Alroc BK DH"
                            sShape = "B5046"
                            i_Swap = oBotSash.Width + 2.0F
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "", sCurrentUnit, False)
                            oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(i_Swap)))
                            CreatePartByLookup(oAssembly, "Weatherstrip", sShape, "5002220", sPartDetails, 1.0F, "", sGeoType, sProductSequenceCode, oInstructions, Nothing)
                        End If
                        If sCurrentUnit = "Sill" Then
                            sGeoType = "Wstp Bulb Alroc BK DH"
                            sShape = "B5046"
                            i_Swap = CSng(oBotSash.Width + 2.5)
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "", sCurrentUnit, False)
                            oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(i_Swap)))
                            CreatePartByLookup(oAssembly, "Weatherstrip", sShape, "5002220", sPartDetails, 1.0F, "", sGeoType, sProductSequenceCode, oInstructions, Nothing)
                        End If

                    Case "Majesta"
                        If sCurrentUnit = "Head" Then
                            ' On the Majesta top head, an Extruded sash first gets a vinyl top
                            ' rail cap. Every Majesta top head then gets a B5156 bulb
                            ' weatherstrip, and a Wood sash gets a second identical B5156, so a
                            ' Wood head has two.
                            If sSashMaterialType = "Extruded" Then
                                sGeoType = "Top Rail Cap PVC MJ"
                                sShape = "B5811"
                                sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "", "", False)
                                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 0F, 1.625F, 0F, 1.625F,
                                                         "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oSetting)
                                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Vinyl", sGeoType, 0F, oSetting, oCommon.Windows(0), oAssembly, oCompSegs, oCompSeg, oInstructions)
                            End If
                            sGeoType = "Bulb Wstp w/L-Base STR"
                            sShape = "B5156"
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "", sCurrentUnit, False)
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 0F, 1.75F, 0F, 1.75F,
                                                       "", "", "", "", "", "", "", "", "", "", "", "", "", "", oSetting)
                            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Weatherstrip", sGeoType, 0F, oSetting, oCommon.Windows(0), oAssembly, oCompSegs, oCompSeg, oInstructions)
                            If sSashMaterialType = "Wood" Then
                                sGeoType = "Bulb Wstp w/L-Base STR"
                                sShape = "B5156"
                                sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "", sCurrentUnit, False)
                                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 0F, 1.75F, 0F, 1.75F,
                                                            "", "", "", "", "", "", "", "", "", "", "", "", "", "", oSetting)
                                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Weatherstrip", sGeoType, 0F, oSetting, oCommon.Windows(0), oAssembly, oCompSegs, oCompSeg, oInstructions)
                            End If
                        End If
                        If sCurrentUnit = "LeftSide" Or sCurrentUnit = "RightSide" Then
                            sGeoType = "Bulb Wstp W/L-Base MJ"
                            sShape = "B5819"
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "", sCurrentUnit, False)
                            ' The side weatherstrips put their lengths in the extension slots
                            ' (1.625 for B5819 and 2.0625 for B5183) and leave the tenon lengths
                            ' at zero, the opposite of the rail hardware.
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 1.625F, 0F, 1.625F, 0F, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oSetting)
                            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Vinyl", sGeoType, 0F, oSetting, oCommon.Windows(0), oAssembly, oCompSegs, oCompSeg, oInstructions)

                            sGeoType = "Wstp Secondary Stile MJ"
                            sShape = "B5183"
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "", sCurrentUnit, False)
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 2.0625F, 0F, 2.0625F, 0F, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oSetting)
                            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Weatherstrip", sGeoType, 0F, oSetting, oCommon.Windows(0), oAssembly, oCompSegs, oCompSeg, oInstructions)
                        End If
                        If sCurrentUnit = "Sill" Then
                            ' On the Majesta top sill, an Extruded sash adds a BU884 interlock in
                            ' the assembly colour and finish. Every Majesta top sill then gets
                            ' BU885 in the derived sash extrusion colour and finish, a B5817 screw
                            ' cover and a B5183 weatherstrip.
                            If sSashMaterialType = "Extruded" Then
                                sGeoType = "X-AL Intrlk Top US MJ"
                                sShape = "BU884"
                                sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", sExtColor, "", False)
                                oInstructions.Add(New MultilevelBomInstruction("Color", sExtColor))
                                oInstructions.Add(New MultilevelBomInstruction("Finish Type", sExtFinish))
                                oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sIntColorCode))
                                oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sIntColorAbbr))
                                oInstructions.Add(New MultilevelBomInstruction("Color_QA", sIntColorQA))
                                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 0F, 1.625F, 0F, 1.625F,
                                                            "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oSetting)
                                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Aluminum Extrusion", sGeoType, 0F, oSetting, oCommon.Windows(0), oAssembly, oCompSegs, oCompSeg, oInstructions)
                            End If
                            sGeoType = "X-AL Intrlk Top Checkrl MJ"
                            sShape = "BU885"
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", sSashExtColor, "", False)
                            oInstructions.Add(New MultilevelBomInstruction("Color", sSashExtColor))
                            oInstructions.Add(New MultilevelBomInstruction("Finish Type", sSashExtFinish))
                            oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sIntColorCode))
                            oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sIntColorAbbr))
                            oInstructions.Add(New MultilevelBomInstruction("Color_QA", sIntColorQA))
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 0F, 1.15625F, 0F, 1.15625F,
                                                        "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oSetting)
                            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Aluminum Extrusion", sGeoType, 0F, oSetting, oCommon.Windows(0), oAssembly, oCompSegs, oCompSeg, oInstructions)

                            sGeoType = "Intrlk Screw Cover PVC MJ"
                            sShape = "B5817"
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "", "", False)
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 0F, 1.15625F, 0F, 1.15625F,
                                                            "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oSetting)
                            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Vinyl", sGeoType, 0F, oSetting, oCommon.Windows(0), oAssembly, oCompSegs, oCompSeg, oInstructions)

                            sGeoType = "Wstp Secondary Stile MJ"
                            sShape = "B5183"
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "", "", False)
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 0F, 1.15625F, 0F, 1.15625F,
                                                        "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oSetting)
                            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Weatherstrip", sGeoType, 0F, oSetting, oCommon.Windows(0), oAssembly, oCompSegs, oCompSeg, oInstructions)
                        End If

                    Case "Pocket Window"
                        ' The Pocket Window top sill gets a fixed BU340 aluminium interlock in the
                        ' assembly colour and finish, plus foam weatherstrip and, outside Zone
                        ' performance, pile weatherstrip. Its head gets the B5177 weather seal
                        ' without a Color instruction.
                        If sCurrentUnit = "Sill" Then
                            sGeoType = "Interlock"
                            sCustomMaterial = "Aluminum Extrusion"
                            sShape = "BU340"
                            oInstructions.Add(New MultilevelBomInstruction("Saw Part Type", "Interlock"))

                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", sExtColor, sCurrentUnit, False)
                            oInstructions.Add(New MultilevelBomInstruction("Color", sExtColor))
                            oInstructions.Add(New MultilevelBomInstruction("Finish Type", sExtFinish))
                            oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sIntColorCode))
                            oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sIntColorAbbr))
                            oInstructions.Add(New MultilevelBomInstruction("Color_QA", sIntColorQA))

                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 0F, 1.1015625F, 0F, 1.1015625F,
                                                       "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oSetting)
                            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Aluminum Extrusion", sGeoType, 0F, oSetting, oCommon.Windows(0), oAssembly, oCompSegs, oCompSeg, oInstructions)
                        End If
                        If sCurrentUnit = "Head" Then
                            sGeoType = "Weather Seal"
                            sShape = "B5177"
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "Beige", sCurrentUnit, False)
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 0F, 1.109375F, 0F, 1.109375F,
                                                          "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oSetting)
                            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Vinyl Component", sGeoType, 0F, oSetting, oCommon.Windows(0), oAssembly, oCompSegs, oCompSeg, oInstructions)
                        End If

                        If sCurrentUnit = "Sill" Then
                            'Foam weatherstrip
                            sGeoType = "Foam Weatherstrip"
                            sShape = "B5174"
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "", sCurrentUnit, False)
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 0F, 1.1015625F, 0F, 1.1015625F,
                                                              "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oSetting)
                            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Weatherstrip", sGeoType, 0F, oSetting, oCommon.Windows(0), oAssembly, oCompSegs, oCompSeg, oInstructions)
                        End If

                        If sCurrentUnit = "Sill" And Not sPerformance.Contains("Zone") Then
                            sGeoType = "Pile Weatherstrip"
                            sShape = "B5147"
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "", sCurrentUnit, False)
                            oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(1.25)))
                            CreatePartByLookup(oAssembly, "Weatherstrip", sShape, "5127960", sPartDetails, 0.208F, "", sGeoType, sProductSequenceCode, oInstructions, Nothing)
                        End If
                End Select
            End If

            'Bottom sash hardware, interlocks and weatherstrips
            If oAssembly.Name = "Sash - Bottom" Then
                Select Case sSashMaterial
                    Case "Sterling", "XL Sterling"
                        ' Only XL Sterling stiles get the stainless reinforcement plate. Every
                        ' length and adjustment is zero, and it is built against oWindow.
                        If sSashMaterial = "XL Sterling" And sCurrentUnit.Contains("Side") Then
                            sGeoType = "Reinforcement Plate"
                            sShape = "BU370"
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "Stainless Steel", sCurrentUnit, True)
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 0F, 0F, 0F, 0F, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oSetting)
                            'Add the part to the unit
                            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Aluminum Extrusion", sGeoType, 0F, oSetting, oWindow, oAssembly, oCompSegs, oCompSeg, oInstructions)
                        End If

                        If sSashMaterial.Contains("Sterling") And sCurrentUnit.Contains("Head") Then
                            sGeoType = "Hardware Channel"
                            sShape = "B5132"

                            ' Any performance other than exactly "Standard Performance", including
                            ' an empty answer, switches to the aluminium BU333 channel in
                            ' Champagne Anodized. Only B5132 goes through the stock-length table
                            ' below.
                            If sPerformance <> "Standard Performance" Then
                                sShape = "BU333"
                                oInstructions.Add(New MultilevelBomInstruction("Color", "Champagne Anodized"))
                                oInstructions.Add(New MultilevelBomInstruction("Finish Type", "Anodized"))
                            End If
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "", sCurrentUnit, True)

                            If sShape = "B5132" Then
                                ' The channel cut length is width + 2.21875, compared exactly
                                ' against a table of stock lengths. Since 2.21875 is 71/32, a
                                ' whole-number width such as 26 gives exactly 28.21875 and
                                ' matches. Any width that lands outside the listed values leaves
                                ' optCloneParts empty.
                                i_Swap = CSng(oBotSash.Width + 2.21875)
                                ' optCloneParts is declared outside both loops, so it is reset
                                ' here; otherwise it would still hold an earlier match.
                                optCloneParts = ""
                                If i_Swap = 18.21875 Then optCloneParts = "5120030"
                                If i_Swap = 22.21875 Then optCloneParts = "5120470"
                                If i_Swap = 26.21875 Then optCloneParts = "5119990"
                                If i_Swap = 28.21875 Then optCloneParts = "5120590"
                                If i_Swap = 30.21875 Then optCloneParts = "5120830"
                                If i_Swap = 32.21875 Then optCloneParts = "5119040"
                                If i_Swap = 34.21875 Then optCloneParts = "5120370"
                                If i_Swap = 38.21875 Then optCloneParts = "5120710"
                                If i_Swap = 42.21875 Then optCloneParts = "5120930"
                            End If
                            If sShape = "B5132" And optCloneParts <> "" Then
                                oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(i_Swap)))
                                oInstructions.Add(New MultilevelBomInstruction("Part Length", CStr(i_Swap)))
                                CreatePartByLookup(oAssembly, "Vinyl Component", sShape, optCloneParts, sPartDetails, 1.0F, "", sGeoType, sProductSequenceCode, oInstructions, Nothing)

                            ElseIf sShape = "B5132" Then
                                oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(i_Swap)))
                                oInstructions.Add(New MultilevelBomInstruction("Quantity", CStr(1)))
                                ' Unmatched lengths fall back to a generic stock part with usage
                                ' factor cut length / 144. A width of 25 gives 27.21875 / 144 ≈
                                ' 0.189.
                                Dim sglUsageFactor As Single = i_Swap / 144.0F
                                CreatePartByLookup(oAssembly, "Vinyl Component", sShape, "5120940", sPartDetails, sglUsageFactor, "", sGeoType, sProductSequenceCode, oInstructions, Nothing)

                            ElseIf sShape = "BU333" Then
                                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 0F, 1.109375F, 0F, 1.109375F,
                                                              "", "", "", "", "", "", "", "", "", "", "", "", "", "", oSetting)
                                ' The BU333 channel is built from the segment geometry with
                                ' 1.109375 tenon lengths and no custom material codes, against
                                ' oWindow.
                                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Aluminum Extrusion", sGeoType, 0F, oSetting, oWindow, oAssembly, oCompSegs, oCompSeg, oInstructions)
                            End If
                        End If
                        ' Every Sterling or XL Sterling bottom sill gets a B5175 weatherstrip with
                        ' 1.1015625 tenon lengths and head and sill codes HD and SL.
                        If sCurrentUnit = "Sill" Then
                            sGeoType = "Weatherstrip"
                            sShape = "B5175"
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "", sCurrentUnit, True)
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 0F, 1.1015625F, 0F, 1.1015625F,
                                                              "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oSetting)
                            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Weatherstrip", sGeoType, 0F, oSetting, oCommon.Windows(0), oAssembly, oCompSegs, oCompSeg, oInstructions)
                        End If

                    Case "Traditional"
                        If sCurrentUnit = "Sill" Then
                            sGeoType = "Wstp Bulb Alroc BK DH"
                            sShape = "B5046"
                            ' A "High Bulb" answer switches the shape from B5046 to B5091. Both
                            ' use a width + 2.0 cut length and the same lookup key.
                            If sBRailWS = "High Bulb" Then
                                sShape = "B5091"
                            End If
                            i_Swap = oBotSash.Width + 2.0F
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "", sCurrentUnit, False)
                            oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(i_Swap)))
                            CreatePartByLookup(oAssembly, "Weatherstrip", sShape, "5161020", sPartDetails, 1.0F, "", sGeoType, sProductSequenceCode, oInstructions, Nothing)
                        End If

                    Case "Majesta"
                        If sCurrentUnit = "Head" Then
                            ' On the Majesta bottom head, only a Wood sash adds the BU886
                            ' checkrail interlock in the derived sash extrusion colour. Every
                            ' Majesta bottom head then gets the B5817 screw cover and a B5156 bulb
                            ' weatherstrip.
                            If sSashMaterialType = "Wood" Then
                                sGeoType = "X-AL Intrlk Bottom Checkrl MJ"
                                sShape = "BU886"
                                sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", sSashExtColor, "", False)
                                oInstructions.Add(New MultilevelBomInstruction("Color", sSashExtColor))
                                oInstructions.Add(New MultilevelBomInstruction("Finish Type", sSashExtFinish))
                                oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sIntColorCode))
                                oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sIntColorAbbr))
                                oInstructions.Add(New MultilevelBomInstruction("Color_QA", sIntColorQA))
                                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 0F, 1.15625F, 0F, 1.15625F,
                                                    "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oSetting)
                                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Aluminum Extrusion", sGeoType, 0F, oSetting, oCommon.Windows(0), oAssembly, oCompSegs, oCompSeg, oInstructions)
                            End If

                            sGeoType = "Intrlk Screw Cover PVC MJ"
                            sShape = "B5817"
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "", sCurrentUnit, False)
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 0F, 1.15625F, 0F, 1.15625F,
                                                              "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oSetting)
                            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Vinyl", sGeoType, 0F, oSetting, oCommon.Windows(0), oAssembly, oCompSegs, oCompSeg, oInstructions)

                            sGeoType = "Bulb Wstp w/L-Base STR"
                            sShape = "B5156"
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "", sCurrentUnit, False)
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 0F, 1.75F, 0F, 1.75F,
                                                        "", "", "", "", "", "", "", "", "", "", "", "", "", "", oSetting)
                            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Weatherstrip", sGeoType, 0F, oSetting, oCommon.Windows(0), oAssembly, oCompSegs, oCompSeg, oInstructions)
                        End If

                        If sCurrentUnit = "LeftSide" Or sCurrentUnit = "RightSide" Then
                            sGeoType = "Bulb Wstp W/L-Base MJ"
                            sShape = "B5819"
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "", sCurrentUnit, False)
                            ' The bottom side B5819 uses 2.625 extension lengths and leaves the
                            ' second custom material slot empty, where the other side parts use
                            ' SD. The B5183 beside it uses 2.34375.
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 2.625F, 0F, 2.625F, 0F, "", "", "", "SD", "", "", "", "", "", "", "", "", "", "", oSetting)
                            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Vinyl", sGeoType, 0F, oSetting, oCommon.Windows(0), oAssembly, oCompSegs, oCompSeg, oInstructions)

                            sGeoType = "Wstp Secondary Stile MJ"
                            sShape = "B5183"
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "", sCurrentUnit, False)
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 2.34375F, 0F, 2.34375F, 0F, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oSetting)
                            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Weatherstrip", sGeoType, 0F, oSetting, oCommon.Windows(0), oAssembly, oCompSegs, oCompSeg, oInstructions)
                        End If

                        If sCurrentUnit = "Sill" Then
                            ' The Majesta bottom sill gets B5183 and B5156, both with 1.75 tenon
                            ' lengths.
                            sGeoType = "Wstp Secondary Stile MJ"
                            sShape = "B5183"
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "", sCurrentUnit, False)
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 0F, 1.75F, 0F, 1.75F,
                                                        "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oSetting)
                            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Weatherstrip", sGeoType, 0F, oSetting, oCommon.Windows(0), oAssembly, oCompSegs, oCompSeg, oInstructions)

                            sGeoType = "Bulb Wstp w/L-Base STR"
                            sShape = "B5156"
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "", sCurrentUnit, False)
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 0F, 1.75F, 0F, 1.75F,
                                                    "", "", "", "", "", "", "", "", "", "", "", "", "", "", oSetting)
                            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Weatherstrip", sGeoType, 0F, oSetting, oCommon.Windows(0), oAssembly, oCompSegs, oCompSeg, oInstructions)
                        End If

                    Case "Pocket Window"
                        ' The Pocket Window bottom sill gets the same B5175 weatherstrip as the
                        ' Sterling bottom sill, with identical lengths and codes.
                        If sCurrentUnit = "Sill" Then
                            sGeoType = "Weatherstrip"
                            sShape = "B5175"
                            sPartDetails = CSSharedFunctions.BOM_CreatePartDescription(sGeoType, "", "", sCurrentUnit, True)
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0F, 0F, 0F, 0F, 0F, 1.1015625F, 0F, 1.1015625F,
                                                              "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oSetting)
                            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDetails, sShape, "Weatherstrip", sGeoType, 0F, oSetting, oCommon.Windows(0), oAssembly, oCompSegs, oCompSeg, oInstructions)
                        End If

                End Select
            End If
        Next

        ' Sorting runs once, after every part from both passes has been added; the radius
        ' instruction above relies on the parts staying in insertion order until this point. The
        ' final order is whatever the part collection's sort comparison defines.
        oAssembly.Parts.Sort()

    End Sub

End Class
