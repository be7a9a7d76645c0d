' Builds the bill of materials for one sash of a sliding or triple sliding window. The method
' reads the unit's answers and the sash colours, picks the glass opening whose position matches
' the sash assembly name, and walks that opening's rotated segments. For each segment it adds a
' rail or stile, then the interlocks, receptors, glazing beads, covers and shims that the sash
' name, model and hinging call for, all through CreatePartByLookup. Most cut lengths come from
' GetCutLengthForgentTripleSlidingAndSlidingWindow, keyed on designation, orientation and finite
' name. After the loop, depending on Unit Type and Sub Unit Type, matching parts are copied into a
' Sash Cut Parts group with nested Rebar, Glazing Bead and Glazing Bead Receptor groups, and each
' part that is copied is marked with one shared RemoveAssembly instruction.
Imports WeltaRia.Logicode
Imports WeltaRia.PartLogic
Imports WeltaRia.VSACommon
Imports TormeVex
Imports WeltaRia.ParadigmPlusConstants
Imports WeltaRia.WindowClassLibrary
Imports WeltaRia.ClassLibrary
Imports WeltaRia.PKLibrary.SharedLibrary
Imports WeltaRia.PKLibrary.SharedLibrary.CalcComLengthHelpers

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Adds one sash's parts to oAssembly and then groups its cut parts into sub-assemblies.
    ''' oAssembly.Name must be "Sash - Left" or "Sash - Right", or "Sash - Center" on a triple
    ''' slider. The name selects both the glass opening and which part branches run. Every part is
    ''' created with the shared instruction list and the same sProductSequenceCode.
    ''' </summary>
    Private Sub CreateBOMParts_Forgent_SlidingWindow_Sash(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oSegs() As CompSegment)
        ' oCommon is used only to reach Windows(0), the first window of the order, for the two
        ' component part type questions. Every other question in this method is read from oWindow
        ' itself, so a change to oWindow's answers never moves the component part type.
        Dim oCommon As VSACommon = oWindow.ParentCommon
        ' sUnit is assigned only after the segment loop, from the Unit Type question. There it
        ' decides whether any of the cut-part groups are built, so it has no effect on which parts
        ' are created.
        Dim sUnit As String, sSubUnitType As String, sProductLine As String, sModel As String, sPerformance As String
        Dim sProductCode As String, sComponentPartType As String
        Dim sFrameColor As String, sSashColor As String, sSpecies As String, sBasecolor As String, sFinish As String
        Dim sSashFinish As String, sSashColor_I As String, sSashVinylColor As String, sPartType As String, sKey As String, sFIELDVALUE As String
        ' oCompLengths first holds the calculated segments of the chosen opening and is then
        ' replaced by its rotated form, so the loop sees only the rotated list. iGlassCount counts
        ' every glass opening visited, whether or not it matches.
        Dim oCompLengths() As CompSegment, iGlassCount As Integer, oGlassOpening As AWindow
        'Instruction List
        Dim oInstructionList As New MultilevelBomInstructionList, oInstLine As MultilevelBomInstruction
        ' The exterior record is passed first and the interior second to every colour lookup
        ' below. The later reads of base colour, finish, species and interior colour call
        ' GetSpeciesFinishColorDescription again rather than reading these two records.
        Dim oSashInteriorColorBasecoat As MilenixSpeciesFinishColorInfo, oSashExteriorColorBasecoat As MilenixSpeciesFinishColorInfo
        Dim fWindowHeight As Single, fWindowWidth As Single, fLength As Single
        Dim oInstructions As MultilevelBomInstructionList, fQuantity As Single

        Dim iFacing As Integer
        Dim oPreviousSegment As CompSegment
        Dim fPartLength As Single
        Dim fPartWidth As Single
        Dim fExtensionLength As Single
        Dim fPartHeight As Single
        Dim fOffset As Single
        Dim fPartQuantity As Single
        Dim fPartDepth As Single
        Dim fPartThickness As Single
        Dim fHeadLength As Single
        Dim fSillLength As Single
        Dim fSideLength As Single
        Dim fCheckRailLength As Single
        Dim fTrimLength As Single
        Dim fCutAllowance As Single
        ' Only the Orientation of each segment is read in the loop; the segment's own length is
        ' never used for a cut length.
        Dim oCurrentSegment As CompSegment
        Dim iSegmentCount As Integer

        Dim sOrientation As String
        Dim sDescription As String
        ' sFinite and sLetterDesignation are shared by every branch of the segment loop. sFinite
        ' goes into the description, the cut-length lookup key and CreatePartByLookup, and
        ' sLetterDesignation is passed as the part's designation. Each branch sets both before it
        ' builds a part, so a new branch has to do the same or it inherits the previous part's
        ' values.
        Dim sFiniteType As String
        Dim sFinite As String
        Dim sLetterDesignation As String
        Dim sFinishMaterial As String
        ' Computed once and passed to every part created below.
        Dim sProductSequenceCode As String = CustomString("ReturnProductSequenceCodeSash", oWindow.ParentCommon, oWindow)

        'Instruction Lines
        Dim oParentAssemblyInstLine As MultilevelBomInstruction
        Dim oComponentPartTypeInstLine As MultilevelBomInstruction
        Dim oSashLengthInstLine As MultilevelBomInstruction
        ' Typed as MultilevelBomPart rather than as an instruction. Whenever a part has to carry
        ' the glazing bead instructions, this is pointed at the part most recently added to
        ' oAssembly and is reassigned for each such flag.
        Dim oGlazingBeadRequiredInstLine As MultilevelBomPart
        Dim oGlassStopLengthInstLine As MultilevelBomInstruction
        Dim oInteriorFilmColorInstLine As MultilevelBomInstruction
        Dim oExteriorFilmColorInstLine As MultilevelBomInstruction
        Dim oInteriorFinishInstLine As MultilevelBomInstruction
        Dim oProductLineInstLine As MultilevelBomInstruction
        Dim oModelInstLine As MultilevelBomInstruction
        Dim oSpeciesInstLine As MultilevelBomInstruction
        Dim oHingingInstLine As MultilevelBomInstruction
        Dim oFrameColorInstLine As MultilevelBomInstruction
        Dim oSubUnitTypeInstLine As MultilevelBomInstruction
        Dim oPerformanceInstLine As MultilevelBomInstruction
        ' Only the exact values "AF" and "FA" are tested. Any other hinging text, an empty answer
        ' included, takes the Else side of each hinging test. On a two-panel unit that matches FA
        ' in every part choice except the right sash's cover rule, where it matches AF, and the
        ' meeting stiles then keep the plain "Stile" name.
        Dim sHingeing As String
        Dim sSashColorForWood As String = ""
        ' The glass opening chosen for this sash. Its first glass supplies the segments, and it is
        ' also what AddSpeciesFinishAssemblyInstructions_WindowSash receives instead of oWindow.
        Dim oSashWindow As AWindow
        Dim bHasInteriorLite As Boolean
        Dim sPartOrientation As String
        Dim sGBRVinylColor As String
        Dim sComponentPart As String = ""
        Dim oWoodSashBOMpart As MultilevelBomPart

        ' Read from the first window of the order, not from oWindow, so every sash of the order
        ' sees the same value.
        sComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Component Part Type", True)
        ' Unlike the component part type, Sub Unit Type is read from oWindow. It is compared with
        ' "Left", "Right" and "Center" to pick the one sash whose parts get glazing bead
        ' instructions, and with "Left & Right" and "All" when the grouping after the loop is
        ' decided.
        sSubUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sub Unit Type", True)

        sPerformance = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True)
        ' The model is tested only with Contains. A model containing "Glastra/Wood" takes the wood
        ' branches and one containing only "Glastra" the vinyl branches. Any other model gets just
        ' its rails, stiles and shims, plus the two stile interlocks of a centre sash.
        sModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        ' The two records hold the base colour, finish and colour fields for the sash interior and
        ' exterior. They feed only the three colour lookups and the non-wood sash finish below.
        oSashInteriorColorBasecoat = GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True)
        oSashExteriorColorBasecoat = GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True)
        ' The three lookups use the same exterior and interior colours and differ only in format.
        ' sSashColor_I feeds rails and stiles, sSashColor most interlocks, and sSashVinylColor
        ' some vinyl interlocks after the suffix trim below.
        sSashColor_I = CreateBOMParts_ForgentColor_LookUp(oSashExteriorColorBasecoat, oSashInteriorColorBasecoat, "Film | Base Color | Film")
        ' Cleared here and reassigned by the model test further down in both of its branches,
        ' before any part reads it.
        sSashFinish = ""
        ' This is the format without film on the last position. It colours the plain interlocks:
        ' the wood interlocks, the non-triple vinyl interlock of the left sash, the AF vinyl
        ' interlock of the right sash, and both interlocks of a centre sash.
        sSashColor = CreateBOMParts_ForgentColor_LookUp(oSashExteriorColorBasecoat, oSashInteriorColorBasecoat, "Film | Base Color | No Film")

        sSashVinylColor = CreateBOMParts_ForgentColor_LookUp(oSashExteriorColorBasecoat, oSashInteriorColorBasecoat, "Base Color | Film")
        If sSashVinylColor.EndsWith("Midnight") Then
            ' Removes the last 11 characters. "Midnight" is 8 of them, so the three characters
            ' before it go as well. A value shorter than 11 characters makes String.Remove throw
            ' ArgumentOutOfRangeException.
            sSashVinylColor = sSashVinylColor.Remove(sSashVinylColor.Length - 11, 11)
        End If
        ' Runs after the Midnight trim, so a value already shortened there is tested again.
        ' "Bronze" is 6 characters but 9 are removed; for example, a 20-character value ending in
        ' Bronze keeps its first 11 characters.
        If sSashVinylColor.EndsWith("Bronze") Then
            sSashVinylColor = sSashVinylColor.Remove(sSashVinylColor.Length - 9, 9)
        End If

        sBasecolor = GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True).BaseColor
        sFinish = GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True).Finish
        ' The species is the interior Finish field. It is reused as the "Interior Finish"
        ' instruction on rails, stiles, receptors and interlocks.
        sSpecies = GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True).Finish
        ' sFIELDVALUE is the interior Color field. It is read only by the wood branch of the sash
        ' finish below, where it comes before the species.
        sFIELDVALUE = GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True).Color
        sProductLine = CustomString("ReturnWindowProductName", Nothing, oWindow)
        sHingeing = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
        ' Contains("Wood") also matches "Glastra/Wood". Wood models join the interior colour and
        ' species, so "Natural" and "Pine" give "Natural Pine". Other models use the
        ' base-colour/film lookup, the same value sSashVinylColor holds before its trim.
        If sModel.Contains("Wood") Then
            sSashFinish = sFIELDVALUE & " " & sSpecies
        Else
            sSashFinish = CreateBOMParts_ForgentColor_LookUp(oSashExteriorColorBasecoat, oSashInteriorColorBasecoat, "Base Color | Film")
        End If
        ' Cleared before the search so that a failed match leaves Nothing. The count starts at
        ' zero so the first opening visited is numbered 1.
        oSashWindow = Nothing
        iGlassCount = 0

        ' Picks the glass opening for this sash by where it falls in the order FindSubUnits
        ' returns. On a triple slider Left is the 1st, Center the 2nd and Right the 3rd; otherwise
        ' Left is the 1st and Right the 2nd. Which sash gets which opening depends entirely on
        ' that order.
        For Each oGlassOpening In FindSubUnits(oWindow, "Glass")
            iGlassCount += 1
            If CC_IsForgentTripleSlidingWindow(oWindow) Then
                ' A name that has a Case here but is not at this position falls through, and the
                ' loop moves on to the next opening.
                Select Case oAssembly.Name
                    Case "Sash - Left"
                        If iGlassCount = 1 Then
                            oSashWindow = oGlassOpening
                            ' Exit For stops at the first match, so later openings are not visited
                            ' and each name maps to a single opening.
                            Exit For
                        End If
                    Case "Sash - Center"
                        ' On a triple the centre sash takes the second opening, so it never shares
                        ' an opening with the left sash at 1 or the right sash at 3.
                        If iGlassCount = 2 Then
                            oSashWindow = oGlassOpening
                            Exit For
                        End If
                    Case "Sash - Right"
                        If iGlassCount = 3 Then
                            oSashWindow = oGlassOpening
                            Exit For
                        End If
                End Select
            Else
                Select Case oAssembly.Name
                    Case "Sash - Left"
                        If iGlassCount = 1 Then
                            oSashWindow = oGlassOpening
                            Exit For
                        End If
                    Case "Sash - Right"
                        ' On a two-panel unit the right sash takes the second opening. A third
                        ' opening, if FindSubUnits returns one, is never chosen here.
                        If iGlassCount = 2 Then
                            oSashWindow = oGlassOpening
                            Exit For
                        End If

                End Select
            End If

        Next
        ' oSashWindow is still Nothing here when no glass sub-unit matched the assembly name and
        ' position. That happens with "Sash - Center" on a two-panel unit, or with fewer glass
        ' openings than the position asks for, and this call then throws a NullReferenceException.
        ' Only the first glass of the chosen opening supplies the segments.
        oCompLengths = CalcCompLengths(GetCompSegments(oSashWindow.glass(0).GlassSegments, oSashWindow.WindowType, oSashWindow.Facing), Nothing)
        '**** SPECIES FINISH COLOR INSTRUSTIONS *******
        AddSpeciesFinishAssemblyInstructions_WindowSash(oSashWindow, oAssembly)
        '******* INSTRUCTION LISTS ******
        fWindowHeight = oWindow.Height
        ' Only the height feeds parts: the two interlocks whose length is computed in this method.
        fWindowWidth = oWindow.Width
        ' These start values are overwritten before any part reads them. sLetterDesignation is set
        ' again at the top of every segment, and each branch sets sFinite, sDescription, fLength
        ' and fQuantity itself before building a part.
        sLetterDesignation = ""
        sFiniteType = ""
        sFinite = ""
        sDescription = ""
        fLength = 0
        sOrientation = ""
        fQuantity = 0
        bHasInteriorLite = False
        If oAssembly.Name = "Sash - Left" Then bHasInteriorLite = True
        Dim oSash As CompSettings = Nothing
        ' The per-segment loop runs over the rotated list, so parts are appended to oAssembly in
        ' that order.
        oCompLengths = RotateCompSegments(oCompLengths)
        ' Each segment passes through two stages: first its rail or stile, then the part set for
        ' the sash named by oAssembly.Name. An assembly whose name is not one of the three exact
        ' names still gets rails and stiles through the Contains tests, but no parts from the
        ' second stage. For example, "Sash - Left 2" gets its rails and stiles and nothing more.
        For Each oCurrentSegment In oCompLengths
            ' Orientation is compared as text. Any value other than Head, Sill, LeftSide and
            ' RightSide leaves sPartType empty and matches none of the part branches.
            sPartOrientation = oCurrentSegment.Orientation.ToString()
            fPartLength = 0 : fPartQuantity = 0 : fPartWidth = 0 : fPartDepth = 0 : fPartThickness = 0 : fHeadLength = 0 : fSillLength = 0
            fSideLength = 0 : fCheckRailLength = 0 : fExtensionLength = 0 : fOffset = 0 : fTrimLength = 0 : fCutAllowance = 0
            fPartHeight = fExtensionLength
            ' Cleared on each pass so a segment with an unknown orientation does not carry the
            ' previous segment's Horizontal or Vertical into the Orientation lines of its shims or
            ' beads.
            sPartType = ""
            ' sPartType holds the axis, Horizontal or Vertical, and goes into the "Orientation"
            ' instructions and some descriptions. The raw name stays in sPartOrientation for
            ' lookups, most descriptions and the "Part Orientation" line.
            Select Case sPartOrientation
                Case "Head", "Sill"
                    sPartType = "Horizontal"
                Case "LeftSide", "RightSide"
                    sPartType = "Vertical"
            End Select
            ' Reset on every segment because the per-sash branches below overwrite it with other
            ' designations.
            sLetterDesignation = "MW004"
            ' Rails use the same MW004 designation as stiles. Head and sill differ only in the
            ' finite name, which changes the description and the part lookup but not the
            ' cut-length key.
            If sPartOrientation = "Head" Or sPartOrientation = "Sill" Then
                sFinite = "Rail"
                sDescription = BOM_CreatePartDescription(sFinite, "", sSashColor_I, "", False)
                ' Cut lengths come from the lookup keyed on designation, orientation and finite
                ' name; the segment lengths in oCompLengths do not feed them.
                fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                ' One part per segment. For example, four segments Head, Sill, LeftSide and
                ' RightSide give one top rail, one bottom rail and two stiles.
                fQuantity = 1
                ' oInstructionList is the single list declared at the top and is never replaced in
                ' this method. Every CreatePartByLookup call receives that same instance after the
                ' new lines are appended to it.
                oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                ' sSpecies is the interior Finish field read earlier. Rails and stiles carry it as
                ' their "Interior Finish" whatever the model.
                oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sSpecies))
                ' Concatenating a Single with "" converts it using the current culture. A cut
                ' length such as 44.625 is therefore written with that culture's decimal
                ' separator.
                oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                ' The quantity is turned into text the same way, so 1 becomes "1".
                oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                ' Rails and stiles are the only parts given a "Part Orientation" line, holding the
                ' raw name such as "Head". The next line holds the axis.
                oInstructionList.Add(New MultilevelBomInstruction("Part Orientation", sPartOrientation))
                oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                ' This holds for all three sash names, so Head always becomes "Top Rail" and Sill
                ' always becomes "Bottom Rail". The cut length above was already looked up under
                ' the plain "Rail" name; only the description and part lookup below use the new
                ' name.
                If (oAssembly.Name.Contains("Left") Or oAssembly.Name.Contains("Right") Or oAssembly.Name.Contains("Center")) And sPartOrientation = "Head" Then
                    ' Renamed after the cut length was looked up, so the top and bottom rails
                    ' share the "Rail" lookup key and are told apart only by orientation.
                    sFinite = "Top Rail"
                End If
                If (oAssembly.Name.Contains("Left") Or oAssembly.Name.Contains("Right") Or oAssembly.Name.Contains("Center")) And sPartOrientation = "Sill" Then
                    sFinite = "Bottom Rail"
                End If
                ' Rebuilt after the rail rename so the description carries Top Rail or Bottom
                ' Rail.
                sDescription = BOM_CreatePartDescription(sFinite, "", sSashColor_I, "", False)
                ' The rail is created in sSashColor_I, the "Film | Base Color | Film" format, and
                ' filed as a "Vinyl Extrusion". The designation is passed twice, as both lookup
                ' keys.
                CreatePartByLookup(oAssembly, "Vinyl Extrusion", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashColor_I, sFinite, sProductSequenceCode, oInstructionList, Nothing)

            ElseIf sPartOrientation = "LeftSide" Or sPartOrientation = "RightSide" Then
                ' Starts as the plain name. The hinging and triple rules below rename only the
                ' left sash's RightSide, the right sash's LeftSide, or either stile of a centre
                ' sash.
                sFinite = "Stile"
                ' With hinging "AF", the left sash's right stile is the Lock Stile and the right
                ' sash's left stile is the Keeper Stile; "FA" swaps the two names. Every other
                ' stile, and every stile under any other hinging value, stays "Stile" unless the
                ' triple rule below changes it.
                If sHingeing = "AF" Then
                    If oAssembly.Name.Contains("Left") And sPartOrientation = "RightSide" Then
                        sFinite = "Lock Stile"
                    ElseIf oAssembly.Name.Contains("Right") And sPartOrientation = "LeftSide" Then
                        sFinite = "Keeper Stile"
                    End If
                ElseIf sHingeing = "FA" Then
                    If oAssembly.Name.Contains("Left") And sPartOrientation = "RightSide" Then
                        sFinite = "Keeper Stile"
                    ElseIf oAssembly.Name.Contains("Right") And sPartOrientation = "LeftSide" Then
                        sFinite = "Lock Stile"
                    End If
                End If

                ' Runs after the hinging rules, so on a triple slider it overrides them. The outer
                ' sashes' meeting stiles become Lock Stiles and both centre stiles become Keeper
                ' Stiles, whatever the hinging value.
                If CC_IsForgentTripleSlidingWindow(oWindow) Then
                    If oAssembly.Name.Contains("Left") And sPartOrientation = "RightSide" Then
                        sFinite = "Lock Stile"
                    ElseIf oAssembly.Name.Contains("Right") And sPartOrientation = "LeftSide" Then
                        sFinite = "Lock Stile"
                    ElseIf oAssembly.Name.Contains("Center") And (sPartOrientation = "LeftSide" Or sPartOrientation = "RightSide") Then
                        sFinite = "Keeper Stile"
                    End If
                End If

                ' Looked up only after the stile name is settled, because the finite name is part
                ' of the lookup key.
                fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                ' Stiles take the same instruction lines as rails. Only the finite name, its
                ' description and its looked-up length differ.
                fQuantity = 1
                oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sSpecies))
                oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                oInstructionList.Add(New MultilevelBomInstruction("Part Orientation", sPartOrientation))
                oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                ' Built after the name is settled. For example, the left sash's right stile under
                ' AF on a two-panel unit gets a description with "Lock Stile".
                sDescription = BOM_CreatePartDescription(sFinite, "", sSashColor_I, "", False)
                ' Created in the same format and category as the rails, so both rails and both
                ' stiles share sSashColor_I.
                CreatePartByLookup(oAssembly, "Vinyl Extrusion", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashColor_I, sFinite, sProductSequenceCode, oInstructionList, Nothing)
            End If
            ' Exact name comparison from here on, unlike the Contains tests used for the rails and
            ' stiles.
            If oAssembly.Name = "Sash - Left" Then
                ' "Glastra/Wood" must be tested before plain "Glastra". Contains("Glastra") also
                ' matches the wood model, so swapping the two branches would give wood sashes the
                ' vinyl part set.
                If sModel.Contains("Glastra/Wood") Then
                    ' Only the left sash's meeting stile gets an interlock or receptor. Head, sill
                    ' and the left side go straight to the glazing bead receptor below.
                    If sPartOrientation = "RightSide" Then
                        ' The left sash's meeting stile gets the interlock receptor and the wood
                        ' lift piece when hinging is AF or the unit is a triple. Otherwise it gets
                        ' the plain interlock. The right-sash branch uses the opposite test, so on
                        ' a two-panel unit one sash carries the interlock and the other the
                        ' receptor, while on a triple both outer sashes carry the receptor.
                        If sHingeing = "AF" Or CC_IsForgentTripleSlidingWindow(oWindow) Then
                            sLetterDesignation = "MW030"
                            sFinite = "Interlock Receptor"
                            ' The receptor is always "Sahara", whatever the sash colour.
                            sDescription = BOM_CreatePartDescription(sFinite, "", "Sahara", sPartType, False)
                            ' The receptor's cut length is looked up under MW030 and RightSide. It
                            ' is not computed from the unit height like the plain interlock in the
                            ' Else path.
                            fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                            fQuantity = 1
                            ' The receptor's lines carry a fixed "Color" of Sahara but no
                            ' "Interior Finish", unlike the rails and stiles.
                            oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oInstructionList.Add(New MultilevelBomInstruction("Color", "Sahara"))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                            oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, "Sahara", sFinite, sProductSequenceCode, oInstructionList, Nothing)
                            ' Set straight after the receptor is created, so the lift is the next
                            ' part on this stile and the two come as a pair.
                            sLetterDesignation = "1449"
                            ' The lift is a wood part in the sash finish with species fixed to
                            ' Pine.
                            sFinite = "CheckRail Lift"
                            ' For wood models sSashFinish is the interior colour followed by the
                            ' species, so the lift's description and colour follow the interior
                            ' finish rather than the vinyl colour.
                            sDescription = BOM_CreatePartDescription(sFinite, "", sSashFinish, sPartType, False)
                            fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                            fQuantity = 1
                            oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oInstructionList.Add(New MultilevelBomInstruction("Color", sSashFinish))
                            ' The same sSashFinish text goes into both "Color" and "Interior
                            ' Finish" for the lift.
                            oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                            ' Every "Wood Part" this method creates carries a Species line of
                            ' Pine, whatever sSpecies holds.
                            oInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            ' Filed as a "Wood Part" rather than a vinyl extrusion, which
                            ' separates the lift from the receptor added just before it.
                            CreatePartByLookup(oAssembly, "Wood Part", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashFinish, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                        Else
                            ' Reached under FA or any other non-AF hinging on a two-panel unit.
                            ' The left sash then carries the plain MW012 interlock on its meeting
                            ' stile.
                            sLetterDesignation = "MW012"
                            sFinite = "Interlock"
                            sDescription = BOM_CreatePartDescription(sFinite, "", sSashColor, sPartType, False)
                            ' This interlock length is computed here rather than looked up: unit
                            ' height less 3.375. For example, a height of 48 gives 44.625. It uses
                            ' the height of oWindow, not of the sash opening.
                            fLength = (fWindowHeight - 3.375)
                            fQuantity = 1
                            oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            ' This interlock carries sSpecies as its Interior Finish and
                            ' sSashColor as its Color, so its two colour inputs come from
                            ' different lookups.
                            oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sSpecies))
                            oInstructionList.Add(New MultilevelBomInstruction("Color", sSashColor))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                            oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            ' Unlike the receptor path, this adds a single part to the meeting
                            ' stile.
                            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashColor, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                        End If

                    End If
                    ' The receptor is always Gray, and a wood left sash gets one on all four
                    ' segments.
                    sLetterDesignation = "MW020"
                    sFinite = "Glazing Bead Receptor"
                    ' The receptor is built separately for head/sill and for sides so that each
                    ' gets its own looked-up length. Both paths use the same MW020 designation and
                    ' finite name.
                    If sPartOrientation = "Head" Or sPartOrientation = "Sill" Then
                        ' The description's fourth argument is the raw orientation, such as
                        ' "Head", whereas the interlocks above pass the axis from sPartType.
                        sDescription = BOM_CreatePartDescription(sFinite, "", "Gray", sPartOrientation, False)
                        fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                        fQuantity = 1
                        ' The receptor's Interior Finish is sSpecies, as on the rails and stiles,
                        ' while its colour is fixed to Gray.
                        oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sSpecies))
                        oInstructionList.Add(New MultilevelBomInstruction("Color", "Gray"))
                        oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                        oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, "Gray", sFinite, sProductSequenceCode, oInstructionList, Nothing)
                        ' sComponentPartType was read from the first window of the order. The
                        ' replacement question is read only while the value is still empty; once
                        ' it returns text, that value is kept for every later segment and branch
                        ' in this call.
                        If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                        ' Only the sash named by Sub Unit Type gets the glazing bead instructions.
                        ' That is "Left" in this branch, "Right" in the right-sash branch and
                        ' "Center" in the centre branch.
                        If sComponentPartType = "Glazing Bead" AndAlso sSubUnitType = "Left" Then
                            ' The part to flag is taken as the last entry of oAssembly.Parts, so
                            ' this must stay directly after the CreatePartByLookup call that adds
                            ' it. Any part added in between would receive the glazing bead
                            ' instructions instead. On an empty Parts list, Count - 1 is -1 and
                            ' the index throws.
                            oGlazingBeadRequiredInstLine = oAssembly.Parts(oAssembly.Parts.Count - 1)
                            ' The helper receives the flagged part and the assembly. The four
                            ' lines that follow are added straight to that part's own
                            ' Instructions, not to the shared oInstructionList.
                            AddComponentPartsInstructions_GlazingBead(oGlazingBeadRequiredInstLine, oAssembly)
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Color", "Gray"))
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            ' fLength still holds the receptor's looked-up length here, so the
                            ' flagged part's Cut Length matches the one in the shared list.
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                        End If

                    ElseIf sPartOrientation = "LeftSide" Or sPartOrientation = "RightSide" Then
                        ' Reuses the sFinite and sLetterDesignation set above the orientation
                        ' test, so head, sill and side receptors share one designation.
                        sDescription = BOM_CreatePartDescription(sFinite, "", "Gray", sPartOrientation, False)
                        fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                        fQuantity = 1
                        ' The side receptors of the left sash add no "Color" line to the shared
                        ' list. Gray reaches the part through the colour argument, and a flagged
                        ' part gets its own Color line.
                        oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sSpecies))
                        oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                        oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, "Gray", sFinite, sProductSequenceCode, oInstructionList, Nothing)
                        ' Same lazy read and same "Left" test as for head and sill, so on a
                        ' flagged left sash all four receptors carry the glazing bead lines.
                        If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                        If sComponentPartType = "Glazing Bead" AndAlso sSubUnitType = "Left" Then
                            oGlazingBeadRequiredInstLine = oAssembly.Parts(oAssembly.Parts.Count - 1)
                            AddComponentPartsInstructions_GlazingBead(oGlazingBeadRequiredInstLine, oAssembly)
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Color", "Gray"))
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                        End If
                    End If
                    ' Cover profile for the left sash: with AF hinging or a triple slider, every
                    ' side uses 1448. Otherwise head, sill and left side use 1448 and the right
                    ' side uses 1124.
                    If sHingeing = "AF" Or CC_IsForgentTripleSlidingWindow(oWindow) Then
                        sLetterDesignation = "1448"
                        sFinite = "Glazing Bead Cover"
                        ' Built once before the orientation split and shared by all four covers of
                        ' this path.
                        sDescription = BOM_CreatePartDescription(sFinite, "", sSashFinish, sPartOrientation, False)
                        ' Head and sill covers are cut to their own looked-up lengths. Under AF or
                        ' a triple the side covers below use the same 1448 designation.
                        If sPartOrientation = "Head" Or sPartOrientation = "Sill" Then
                            fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                            fQuantity = 1
                            oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            ' The cover's Interior Finish is sSashFinish, not sSpecies, so it
                            ' follows the wood interior colour and species together.
                            oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                            oInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            ' The cover is a wood part, so it goes in under "Wood Part" with
                            ' sSashFinish as its colour.
                            CreatePartByLookup(oAssembly, "Wood Part", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashFinish, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                            ' sComponentPartType may already have been filled by an earlier part
                            ' in this call. In that case the replacement question is not read
                            ' again.
                            If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                            If sComponentPartType = "Glazing Bead" AndAlso sSubUnitType = "Left" Then
                                ' Same last-part rule as for the receptor; this flags the cover
                                ' just added.
                                oGlazingBeadRequiredInstLine = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                ' The flag adds five lines here: Interior Finish, Cut Length,
                                ' Quantity, Species and Orientation. There is no Gray Color line
                                ' as on the receptors.
                                AddComponentPartsInstructions_GlazingBead(oGlazingBeadRequiredInstLine, oAssembly)
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            End If
                        ElseIf sPartOrientation = "LeftSide" Or sPartOrientation = "RightSide" Then
                            ' Both sides share this path, so under AF or on a triple each stile of
                            ' the left sash gets a 1448 cover.
                            fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                            fQuantity = 1
                            oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                            oInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            ' Same wood part call as for head and sill, with the side's own
                            ' looked-up length.
                            CreatePartByLookup(oAssembly, "Wood Part", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashFinish, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                            If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                            If sComponentPartType = "Glazing Bead" AndAlso sSubUnitType = "Left" Then
                                oGlazingBeadRequiredInstLine = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                AddComponentPartsInstructions_GlazingBead(oGlazingBeadRequiredInstLine, oAssembly)
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Orientation", sPartType))

                            End If
                        End If
                    Else

                        ' Reached under FA or any other hinging on a two-panel unit. The
                        ' designation starts as 1448 and changes to 1124 only on the right side
                        ' further down.
                        sLetterDesignation = "1448"
                        sFinite = "Glazing Bead Cover"
                        ' Built before the orientation split and shared by all four segments of
                        ' this path.
                        sDescription = BOM_CreatePartDescription(sFinite, "", sSashFinish, sPartOrientation, False)
                        If sPartOrientation = "Head" Or sPartOrientation = "Sill" Then
                            fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                            fQuantity = 1
                            oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                            oInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            ' Head and sill covers in this path match those of the AF path: 1448,
                            ' looked up per orientation.
                            CreatePartByLookup(oAssembly, "Wood Part", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashFinish, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                            If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                            If sComponentPartType = "Glazing Bead" AndAlso sSubUnitType = "Left" Then
                                oGlazingBeadRequiredInstLine = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                AddComponentPartsInstructions_GlazingBead(oGlazingBeadRequiredInstLine, oAssembly)
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            End If
                        ElseIf sPartOrientation = "LeftSide" Then
                            fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                            fQuantity = 1
                            oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                            oInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            ' Filed as a wood part in sSashFinish, like the other covers.
                            CreatePartByLookup(oAssembly, "Wood Part", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashFinish, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                            If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                            If sComponentPartType = "Glazing Bead" AndAlso sSubUnitType = "Left" Then
                                oGlazingBeadRequiredInstLine = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                AddComponentPartsInstructions_GlazingBead(oGlazingBeadRequiredInstLine, oAssembly)
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            End If
                        ElseIf sPartOrientation = "RightSide" Then
                            ' sDescription is still the one built for the 1448 cover, with the
                            ' same finite name; only the designation differs.
                            sLetterDesignation = "1124"
                            sFinite = "Glazing Bead Cover"
                            ' Looked up under 1124, so the right side's cover length can differ
                            ' from the 1448 covers even though its description is the same.
                            fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                            fQuantity = 1
                            oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                            oInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            ' The meeting stile's cover still goes in under "Wood Part" with
                            ' Species Pine.
                            CreatePartByLookup(oAssembly, "Wood Part", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashFinish, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                            If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                            If sComponentPartType = "Glazing Bead" AndAlso sSubUnitType = "Left" Then
                                oGlazingBeadRequiredInstLine = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                AddComponentPartsInstructions_GlazingBead(oGlazingBeadRequiredInstLine, oAssembly)
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            End If
                        End If
                    End If
                ElseIf sModel.Contains("Glastra") Then
                    ' Reached for models containing "Glastra" but not "Glastra/Wood", because the
                    ' wood test above runs first. Again only the meeting stile takes an interlock,
                    ' and the vinyl path adds no receptor or lift.
                    If sPartOrientation = "RightSide" Then
                        ' With AF hinging or a triple slider, the left sash's vinyl interlock
                        ' takes the trimmed vinyl colour; otherwise it takes sSashColor.
                        If sHingeing = "AF" Or CC_IsForgentTripleSlidingWindow(oWindow) Then
                            sLetterDesignation = "MW012"
                            sFinite = "Interlock"
                            ' In this path the description's fourth argument is the raw
                            ' orientation, while the Else path passes the axis.
                            sDescription = BOM_CreatePartDescription(sFinite, "", sSashVinylColor, sPartOrientation, False)
                            ' Unlike the wood left sash's plain interlock, both vinyl interlock
                            ' lengths are looked up rather than computed from the unit height.
                            fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                            fQuantity = 1
                            oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sSpecies))
                            ' The Color line, the description and the part colour all use the same
                            ' trimmed vinyl value, so they stay consistent.
                            oInstructionList.Add(New MultilevelBomInstruction("Color", sSashVinylColor))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                            oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashVinylColor, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                        Else
                            sLetterDesignation = "MW012"
                            sFinite = "Interlock"
                            sDescription = BOM_CreatePartDescription(sFinite, "", sSashColor, sPartType, False)
                            ' The Else path also looks its length up under MW012 and RightSide.
                            fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                            fQuantity = 1
                            oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sSpecies))
                            oInstructionList.Add(New MultilevelBomInstruction("Color", sSashColor))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                            oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            ' Here the colour argument is sSashColor, matching its Color line.
                            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashColor, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                        End If
                    End If
                    ' The MW040 bead goes on every segment of a vinyl left sash. Flagging it adds
                    ' nothing beyond AddComponentPartsInstructions_GlazingBead: no extra Color,
                    ' Cut Length or Quantity lines as in the wood branches.
                    sLetterDesignation = "MW040"
                    sFinite = "Glazing Bead"
                    If sPartOrientation = "Head" Or sPartOrientation = "Sill" Then
                        ' For vinyl models sSashFinish is the "Base Color | Film" lookup, the
                        ' untrimmed form of sSashVinylColor, so the MW040 bead is coloured with
                        ' that.
                        sDescription = BOM_CreatePartDescription(sFinite, "", sSashFinish, sPartOrientation, False)
                        fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                        fQuantity = 1
                        oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        ' The bead's lines carry "Color" but no "Interior Finish".
                        oInstructionList.Add(New MultilevelBomInstruction("Color", sSashFinish))
                        oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                        oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashFinish, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                        ' The vinyl branch adds no receptor, so on a vinyl left sash this bead is
                        ' where the replacement question can first be read.
                        If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                        If sComponentPartType = "Glazing Bead" AndAlso sSubUnitType = "Left" Then
                            ' Same last-part rule as in the wood branches. The bead just added is
                            ' the part that gets flagged.
                            oGlazingBeadRequiredInstLine = oAssembly.Parts(oAssembly.Parts.Count - 1)
                            AddComponentPartsInstructions_GlazingBead(oGlazingBeadRequiredInstLine, oAssembly)
                        End If

                    ElseIf sPartOrientation = "LeftSide" Or sPartOrientation = "RightSide" Then
                        ' The side beads repeat the head and sill steps with their own looked-up
                        ' lengths.
                        sDescription = BOM_CreatePartDescription(sFinite, "", sSashFinish, sPartOrientation, False)
                        fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                        fQuantity = 1
                        oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oInstructionList.Add(New MultilevelBomInstruction("Color", sSashFinish))
                        oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                        oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                        ' Same MW040 designation and sSashFinish colour as the head and sill
                        ' beads.
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashFinish, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                        If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                        If sComponentPartType = "Glazing Bead" AndAlso sSubUnitType = "Left" Then
                            oGlazingBeadRequiredInstLine = oAssembly.Parts(oAssembly.Parts.Count - 1)
                            AddComponentPartsInstructions_GlazingBead(oGlazingBeadRequiredInstLine, oAssembly)
                        End If
                    End If
                    If sPartOrientation = "Sill" Then
                    ElseIf sPartOrientation = "LeftSide" Then

                    End If
                End If

                ' Shims are added inside the per-segment loop and, for the left sash, after
                ' the model test, so every model gets them. Head, sill and two sides give four
                ' lines of quantity 8, which is 32 shims.
                sFinite = "Glass Shim"
                ' Every shim line uses the BDHMW designation and an empty colour, whatever the
                ' sash colour.
                sLetterDesignation = "BDHMW"
                ' The shim description has no colour or orientation, so all shim lines of a sash
                ' share one description.
                sDescription = BOM_CreatePartDescription(sFinite, "", "", "", False)
                ' Shim length and quantity are fixed rather than looked up. "1100000241" is
                ' passed as the second designation instead of repeating sLetterDesignation.
                fLength = 4
                fQuantity = 8

                ' The shims get only three lines, with no Orientation or Color.
                oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                ' Filed as a "Vinyl Component" with "1100000241" as the second lookup key. The
                ' quantity 8 is also passed as the part quantity.
                CreatePartByLookup(oAssembly, "Vinyl Component", sLetterDesignation, "1100000241", sDescription, fQuantity, "", sFinite, sProductSequenceCode, oInstructionList, Nothing)
                If sPartOrientation = "RightSide" Then
                End If

            ElseIf oAssembly.Name = "Sash - Right" Then
                ' The right-sash branches mirror the left ones, with the meeting stile on the left
                ' side and the glazing bead flags keyed on a Sub Unit Type of "Right".
                If sModel.Contains("Glastra/Wood") Then
                    ' The right sash's meeting stile is its left side.
                    If sPartOrientation = "LeftSide" Then
                        ' Interlock only for AF hinging on a two-panel unit. FA, any other hinging
                        ' value, or a triple slider sends the right sash to the receptor and lift
                        ' instead.
                        If sHingeing = "AF" And Not CC_IsForgentTripleSlidingWindow(oWindow) Then
                            ' With AF on a two-panel unit, the left sash takes the receptor and
                            ' lift and the right sash this interlock. Under FA the left sash
                            ' carries the interlock and the right sash the receptor and lift.
                            sLetterDesignation = "MW012"
                            sFinite = "Interlock"
                            sDescription = BOM_CreatePartDescription(sFinite, "", sSashColor, sPartType, False)
                            ' Same computed length as the left sash's interlock: unit height minus
                            ' 3.375, so 48 gives 44.625.
                            fLength = (fWindowHeight - 3.375)
                            fQuantity = 1
                            ' This interlock's lines have no "Interior Finish", unlike the left
                            ' sash's computed interlock.
                            oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oInstructionList.Add(New MultilevelBomInstruction("Color", sSashColor))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                            oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashColor, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                        Else
                            ' On a triple this path runs whatever the hinging, so a triple's right
                            ' sash has no plain interlock on this stile.
                            sLetterDesignation = "MW030"
                            sFinite = "Interlock Receptor"
                            sDescription = BOM_CreatePartDescription(sFinite, "", "Sahara", sPartType, False)
                            fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                            fQuantity = 1
                            oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oInstructionList.Add(New MultilevelBomInstruction("Color", "Sahara"))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                            oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, "Sahara", sFinite, sProductSequenceCode, oInstructionList, Nothing)
                            ' As on the left sash, the lift directly follows its receptor on the
                            ' same meeting stile.
                            sLetterDesignation = "1449"
                            sFinite = "CheckRail Lift"
                            sDescription = BOM_CreatePartDescription(sFinite, "", sSashFinish, sPartType, False)
                            ' Looked up under 1449 and LeftSide, the right sash's meeting stile,
                            ' whereas the left sash's lift is looked up under RightSide.
                            fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                            fQuantity = 1
                            oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oInstructionList.Add(New MultilevelBomInstruction("Color", sSashFinish))
                            oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                            oInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            CreatePartByLookup(oAssembly, "Wood Part", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashFinish, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                        End If
                    End If
                    ' Built before the orientation test and shared by all four segments of the
                    ' right sash.
                    sLetterDesignation = "MW020"
                    sFinite = "Glazing Bead Receptor"
                    sDescription = BOM_CreatePartDescription(sFinite, "", "Gray", sPartOrientation, False)
                    ' Head and sill receptors are cut to their own looked-up lengths; the sides
                    ' follow below.
                    If sPartOrientation = "Head" Or sPartOrientation = "Sill" Then
                        fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                        fQuantity = 1
                        oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sSpecies))
                        oInstructionList.Add(New MultilevelBomInstruction("Color", "Gray"))
                        oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                        oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, "Gray", sFinite, sProductSequenceCode, oInstructionList, Nothing)
                        If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                        ' The flag is keyed on "Right" here, so with a Sub Unit Type of "Left"
                        ' none of the right sash's parts get glazing bead lines.
                        If sComponentPartType = "Glazing Bead" AndAlso sSubUnitType = "Right" Then
                            oGlazingBeadRequiredInstLine = oAssembly.Parts(oAssembly.Parts.Count - 1)
                            AddComponentPartsInstructions_GlazingBead(oGlazingBeadRequiredInstLine, oAssembly)
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Color", "Gray"))
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                        End If
                    ElseIf sPartOrientation = "LeftSide" Or sPartOrientation = "RightSide" Then
                        ' Both stiles of the right sash get a receptor, the meeting stile
                        ' included.
                        fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                        fQuantity = 1
                        oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sSpecies))
                        ' Unlike the left sash's side receptors, these add a Gray Color line to
                        ' the shared list.
                        oInstructionList.Add(New MultilevelBomInstruction("Color", "Gray"))
                        oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                        oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, "Gray", sFinite, sProductSequenceCode, oInstructionList, Nothing)
                        If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                        If sComponentPartType = "Glazing Bead" AndAlso sSubUnitType = "Right" Then
                            oGlazingBeadRequiredInstLine = oAssembly.Parts(oAssembly.Parts.Count - 1)
                            AddComponentPartsInstructions_GlazingBead(oGlazingBeadRequiredInstLine, oAssembly)
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Color", "Gray"))
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                        End If
                    End If

                    ' Mirror of the left-sash cover rule, keyed on FA: with FA hinging or a triple
                    ' slider, every side uses 1448.
                    If sHingeing = "FA" Or CC_IsForgentTripleSlidingWindow(oWindow) Then
                        ' Under FA the right sash takes 1448 on all four segments while the left
                        ' sash takes 1124 on its meeting stile. Under AF it is the reverse.
                        sLetterDesignation = "1448"
                        sFinite = "Glazing Bead Cover"
                        sDescription = BOM_CreatePartDescription(sFinite, "", sSashFinish, sPartOrientation, False)
                        If sPartOrientation = "Head" Or sPartOrientation = "Sill" Then
                            fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                            fQuantity = 1
                            oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                            oInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            ' Same wood cover call as on the left sash, with the right sash's own
                            ' lengths.
                            CreatePartByLookup(oAssembly, "Wood Part", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashFinish, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                            If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                            If sComponentPartType = "Glazing Bead" AndAlso sSubUnitType = "Right" Then
                                oGlazingBeadRequiredInstLine = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                AddComponentPartsInstructions_GlazingBead(oGlazingBeadRequiredInstLine, oAssembly)
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            End If
                        ElseIf sPartOrientation = "LeftSide" Or sPartOrientation = "RightSide" Then
                            ' Both sides share this path, so under FA or on a triple each stile of
                            ' the right sash gets a 1448 cover.
                            fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                            fQuantity = 1
                            oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                            oInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            CreatePartByLookup(oAssembly, "Wood Part", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashFinish, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                            If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                            If sComponentPartType = "Glazing Bead" AndAlso sSubUnitType = "Right" Then
                                oGlazingBeadRequiredInstLine = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                AddComponentPartsInstructions_GlazingBead(oGlazingBeadRequiredInstLine, oAssembly)
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            End If
                        End If
                    Else

                        ' Otherwise head, sill and right side use 1448 and the left side uses
                        ' 1124.
                        If sPartOrientation = "Head" Or sPartOrientation = "Sill" Then
                            ' Each segment of this path sets its designation and builds its own
                            ' description, unlike the left sash's matching path, which builds one
                            ' description before the split.
                            sLetterDesignation = "1448"
                            sFinite = "Glazing Bead Cover"
                            sDescription = BOM_CreatePartDescription(sFinite, "", sSashFinish, sPartOrientation, False)

                            fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                            fQuantity = 1
                            oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                            oInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            CreatePartByLookup(oAssembly, "Wood Part", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashFinish, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                            If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                            If sComponentPartType = "Glazing Bead" AndAlso sSubUnitType = "Right" Then
                                oGlazingBeadRequiredInstLine = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                AddComponentPartsInstructions_GlazingBead(oGlazingBeadRequiredInstLine, oAssembly)
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            End If
                        ElseIf sPartOrientation = "RightSide" Then
                            ' The right side is the outer stile of the right sash and keeps 1448.
                            sLetterDesignation = "1448"
                            sFinite = "Glazing Bead Cover"
                            sDescription = BOM_CreatePartDescription(sFinite, "", sSashFinish, sPartOrientation, False)

                            fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                            fQuantity = 1
                            oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                            oInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            CreatePartByLookup(oAssembly, "Wood Part", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashFinish, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                            If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                            If sComponentPartType = "Glazing Bead" AndAlso sSubUnitType = "Right" Then
                                oGlazingBeadRequiredInstLine = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                AddComponentPartsInstructions_GlazingBead(oGlazingBeadRequiredInstLine, oAssembly)
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            End If
                        ElseIf sPartOrientation = "LeftSide" Then
                            ' The meeting stile's cover is the 1124 profile, looked up under that
                            ' designation for its own length.
                            sLetterDesignation = "1124"
                            sFinite = "Glazing Bead Cover"
                            sDescription = BOM_CreatePartDescription(sFinite, "", sSashFinish, sPartOrientation, False)
                            fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                            fQuantity = 1
                            oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                            oInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            CreatePartByLookup(oAssembly, "Wood Part", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashFinish, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                            If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                            If sComponentPartType = "Glazing Bead" AndAlso sSubUnitType = "Right" Then
                                oGlazingBeadRequiredInstLine = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                AddComponentPartsInstructions_GlazingBead(oGlazingBeadRequiredInstLine, oAssembly)
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            End If
                        End If
                    End If
                ElseIf sModel.Contains("Glastra") Then
                    ' Only the right sash's left side, its meeting stile, takes the vinyl
                    ' interlock.
                    If sPartOrientation = "LeftSide" Then
                        ' Colour rule is the reverse of the left sash: AF gives sSashColor and any
                        ' other hinging the trimmed vinyl colour. There is no triple check here,
                        ' so a triple slider follows its hinging value.
                        If sHingeing = "AF" Then
                            ' Both paths look the length up under MW012 and LeftSide. Neither adds
                            ' an Interior Finish line, unlike the left sash's vinyl interlocks.
                            sLetterDesignation = "MW012"
                            sFinite = "Interlock"
                            sDescription = BOM_CreatePartDescription(sFinite, "", sSashColor, sPartType, False)
                            fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                            fQuantity = 1
                            oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oInstructionList.Add(New MultilevelBomInstruction("Color", sSashColor))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                            oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            ' Filed with sSashColor as both the colour argument and the Color
                            ' line.
                            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashColor, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                        Else
                            sLetterDesignation = "MW012"
                            sFinite = "Interlock"
                            ' The trimmed vinyl colour is used for the description, the Color line
                            ' and the part colour alike.
                            sDescription = BOM_CreatePartDescription(sFinite, "", sSashVinylColor, sPartType, False)
                            fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                            fQuantity = 1
                            oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                            oInstructionList.Add(New MultilevelBomInstruction("Color", sSashVinylColor))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                            oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashVinylColor, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                        End If
                    End If
                    ' MW040 bead on every segment of a vinyl right sash, flagged the same way as
                    ' on the left sash.
                    sLetterDesignation = "MW040"
                    sFinite = "Glazing Bead"
                    If sPartOrientation = "Head" Or sPartOrientation = "Sill" Then
                        ' This head and sill description passes the axis, while the side beads
                        ' below pass the raw orientation.
                        sDescription = BOM_CreatePartDescription(sFinite, "", sSashFinish, sPartType, False)
                        fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                        fQuantity = 1
                        oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oInstructionList.Add(New MultilevelBomInstruction("Color", sSashFinish))
                        oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                        oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                        ' The bead is filed in sSashFinish, the same colour as the left sash's
                        ' vinyl beads.
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashFinish, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                        If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                        If sComponentPartType = "Glazing Bead" AndAlso sSubUnitType = "Right" Then
                            oGlazingBeadRequiredInstLine = oAssembly.Parts(oAssembly.Parts.Count - 1)
                            AddComponentPartsInstructions_GlazingBead(oGlazingBeadRequiredInstLine, oAssembly)
                        End If

                    ElseIf sPartOrientation = "LeftSide" Or sPartOrientation = "RightSide" Then
                        ' The side beads share MW040 with head and sill but get their own
                        ' looked-up lengths.
                        sDescription = BOM_CreatePartDescription(sFinite, "", sSashFinish, sPartOrientation, False)
                        fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                        fQuantity = 1
                        oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oInstructionList.Add(New MultilevelBomInstruction("Color", sSashFinish))
                        oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                        oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashFinish, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                        If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                        If sComponentPartType = "Glazing Bead" AndAlso sSubUnitType = "Right" Then
                            oGlazingBeadRequiredInstLine = oAssembly.Parts(oAssembly.Parts.Count - 1)
                            ' As on the left sash, the flagged bead gets only what the helper
                            ' adds.
                            AddComponentPartsInstructions_GlazingBead(oGlazingBeadRequiredInstLine, oAssembly)
                        End If
                    End If
                End If

                If sPartOrientation = "LeftSide" Then
                ElseIf sPartOrientation = "RightSide" Then
                End If

                ' The right sash's shims sit outside the model test, so every model gets them.
                ' Four segments give four lines of 8, which is 32 shims.
                sFinite = "Glass Shim"
                sLetterDesignation = "BDHMW"
                sDescription = BOM_CreatePartDescription(sFinite, "", "", "", False)
                fLength = 4
                fQuantity = 8

                ' Same three lines as the left sash's shims, again with no Orientation.
                oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                ' Same designation, second key and empty colour as the left sash's shims.
                CreatePartByLookup(oAssembly, "Vinyl Component", sLetterDesignation, "1100000241", sDescription, fQuantity, "", sFinite, sProductSequenceCode, oInstructionList, Nothing)

            ElseIf oAssembly.Name = "Sash - Center" Then
                ' The centre sash exists only on a triple slider, and its wood parts do not depend
                ' on hinging. Head and sill get the MW020 receptor and the 1448 cover; each side
                ' gets the receptor and the 1124 cover.
                If sModel.Contains("Glastra/Wood") Then
                    ' Wood centre sash parts. The receptor designation and name are set before the
                    ' orientation test and shared by all four segments.
                    sLetterDesignation = "MW020"
                    sFinite = "Glazing Bead Receptor"
                    ' Built before the orientation test, so the receptors on all four segments
                    ' share this description.
                    sDescription = BOM_CreatePartDescription(sFinite, "", "Gray", sPartOrientation, False)
                    If sPartOrientation = "Head" Or sPartOrientation = "Sill" Then
                        fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                        fQuantity = 1
                        oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sSpecies))
                        oInstructionList.Add(New MultilevelBomInstruction("Color", "Gray"))
                        oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                        oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, "Gray", sFinite, sProductSequenceCode, oInstructionList, Nothing)
                        If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                        ' The centre sash's flag is keyed on "Center".
                        If sComponentPartType = "Glazing Bead" AndAlso sSubUnitType = "Center" Then
                            oGlazingBeadRequiredInstLine = oAssembly.Parts(oAssembly.Parts.Count - 1)
                            AddComponentPartsInstructions_GlazingBead(oGlazingBeadRequiredInstLine, oAssembly)
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Color", "Gray"))
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                        End If

                        ' Added in the same head/sill pass as the receptor, so the flag check
                        ' below looks at the cover, the last part added.
                        sLetterDesignation = "1448"
                        sFinite = "Glazing Bead Cover"
                        sDescription = BOM_CreatePartDescription(sFinite, "", sSashFinish, sPartOrientation, False)
                        ' The cover length is looked up under 1448 with the current Head or Sill
                        ' orientation.
                        fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                        fQuantity = 1
                        oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                        oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                        oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                        oInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                        ' The cover is a wood part in sSashFinish, like the outer sashes' covers.
                        CreatePartByLookup(oAssembly, "Wood Part", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashFinish, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                        If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                        If sComponentPartType = "Glazing Bead" AndAlso sSubUnitType = "Center" Then
                            oGlazingBeadRequiredInstLine = oAssembly.Parts(oAssembly.Parts.Count - 1)
                            AddComponentPartsInstructions_GlazingBead(oGlazingBeadRequiredInstLine, oAssembly)
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Orientation", sPartType))
                        End If

                    ElseIf sPartOrientation = "LeftSide" Or sPartOrientation = "RightSide" Then
                        ' Each side gets two parts: the receptor, flagged if needed, and then the
                        ' 1124 cover, flagged in turn. The flag check runs right after each one,
                        ' so both can carry glazing bead lines.
                        fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                        fQuantity = 1
                        oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sSpecies))
                        oInstructionList.Add(New MultilevelBomInstruction("Color", "Gray"))
                        oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                        oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                        ' The side receptor uses the same Gray colour and MW020 designation as
                        ' head and sill.
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, "Gray", sFinite, sProductSequenceCode, oInstructionList, Nothing)
                        If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                        If sComponentPartType = "Glazing Bead" AndAlso sSubUnitType = "Center" Then
                            oGlazingBeadRequiredInstLine = oAssembly.Parts(oAssembly.Parts.Count - 1)
                            AddComponentPartsInstructions_GlazingBead(oGlazingBeadRequiredInstLine, oAssembly)
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Color", "Gray"))
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Orientation", sPartType))
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                        End If

                        sLetterDesignation = "1124"
                        sFinite = "Glazing Bead Cover"
                        sDescription = BOM_CreatePartDescription(sFinite, "", sSashFinish, sPartOrientation, False)
                        ' Looked up under 1124 with the side's own orientation, so left and right
                        ' covers can differ in length.
                        fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                        fQuantity = 1
                        oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                        oInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                        oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                        oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                        oInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                        ' The side cover goes in under "Wood Part" with Species Pine, like every
                        ' other cover.
                        CreatePartByLookup(oAssembly, "Wood Part", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashFinish, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                        If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                        If sComponentPartType = "Glazing Bead" AndAlso sSubUnitType = "Center" Then
                            oGlazingBeadRequiredInstLine = oAssembly.Parts(oAssembly.Parts.Count - 1)
                            AddComponentPartsInstructions_GlazingBead(oGlazingBeadRequiredInstLine, oAssembly)
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Interior Finish", sSashFinish))
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oGlazingBeadRequiredInstLine.Instructions.Add(New MultilevelBomInstruction("Orientation", sPartType))
                        End If
                    End If
                ElseIf sModel.Contains("Glastra") Then
                    ' There is no orientation test here, so the vinyl centre sash gets an MW040
                    ' bead on every segment.
                    sLetterDesignation = "MW040"
                    ' The vinyl centre sash uses the same MW040 bead designation as the outer
                    ' vinyl sashes.
                    sFinite = "Glazing Bead"
                    fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                    oInstructionList.Add(New MultilevelBomInstruction("Color", sSashFinish))
                    oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                    ' The description passes the raw orientation for all four segments.
                    sDescription = BOM_CreatePartDescription(sFinite, "", sSashFinish, sPartOrientation, False)
                    fQuantity = 1
                    oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                    oInstructionList.Add(New MultilevelBomInstruction("Color", sSashFinish))
                    oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                    oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                    oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                    ' Filed in sSashFinish, the base colour and film lookup used for non-wood
                    ' models.
                    CreatePartByLookup(oAssembly, "Vinyl Extrusion", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashFinish, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                    If sComponentPartType = "" Then sComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)
                    If sComponentPartType = "Glazing Bead" AndAlso sSubUnitType = "Center" Then
                        ' The flagged bead gets only what the helper adds, as on the outer vinyl
                        ' sashes.
                        oGlazingBeadRequiredInstLine = oAssembly.Parts(oAssembly.Parts.Count - 1)
                        AddComponentPartsInstructions_GlazingBead(oGlazingBeadRequiredInstLine, oAssembly)
                    End If
                End If
                ' Outside the model test, so both stiles of the centre sash get an interlock for
                ' every model, always in sSashColor.
                If sPartOrientation = "LeftSide" Or sPartOrientation = "RightSide" Then
                    ' Each stile of the centre sash gets MW012 in sSashColor. The length is looked
                    ' up, not computed from the unit height.
                    sLetterDesignation = "MW012"
                    sFinite = "Interlock"
                    sDescription = BOM_CreatePartDescription(sFinite, "", sSashColor, sPartType, False)
                    fLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sLetterDesignation, sPartOrientation, sFinite)
                    fQuantity = 1
                    oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                    ' Only Color, not Interior Finish, is added for these interlocks.
                    oInstructionList.Add(New MultilevelBomInstruction("Color", sSashColor))
                    oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                    oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                    oInstructionList.Add(New MultilevelBomInstruction("Orientation", sPartType))
                    ' Added after the model parts, so on a wood centre sash this interlock follows
                    ' the 1124 cover on each stile.
                    CreatePartByLookup(oAssembly, "Vinyl Extrusion", sLetterDesignation, sLetterDesignation, sDescription, fQuantity, sSashColor, sFinite, sProductSequenceCode, oInstructionList, Nothing)
                End If

                sFinite = "Glass Shim"
                sLetterDesignation = "BDHMW"
                ' Same shim description and designation as on the outer sashes.
                sDescription = BOM_CreatePartDescription(sFinite, "", "", "", False)
                fLength = 4
                ' The centre sash uses 2 shims per segment; four segments give 8.
                fQuantity = 2
                oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                oInstructionList.Add(New MultilevelBomInstruction("Cut Length", "" & fLength))
                oInstructionList.Add(New MultilevelBomInstruction("Quantity", "" & fQuantity))
                ' Same designation and second key as the outer sashes' shims; only the quantity
                ' differs.
                CreatePartByLookup(oAssembly, "Vinyl Component", sLetterDesignation, "1100000241", sDescription, fQuantity, "", sFinite, sProductSequenceCode, oInstructionList, Nothing)
            End If
        Next
        ' Read only now, after every part exists, because it governs only the grouping below.
        sUnit = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)

        ' At most one of these flags is set, and only for "Sash Only" units. A Sub Unit Type of
        ' "All" is tested directly in the condition below instead.
        Dim bHasRight As Boolean = False, bHasLeft As Boolean = False, bHasCenter As Boolean = False, bHasBoth As Boolean = False
        ' The chain stops at the first match and each test needs "Sash Only", so a complete unit
        ' sets none of the flags.
        If sUnit = "Sash Only" AndAlso sSubUnitType = "Right" Then
            bHasRight = True
        ElseIf sUnit = "Sash Only" AndAlso sSubUnitType = "Left" Then
            bHasLeft = True
        ElseIf sUnit = "Sash Only" AndAlso sSubUnitType = "Center" Then
            bHasCenter = True
        ElseIf sUnit = "Sash Only" AndAlso sSubUnitType = "Left & Right" Then
            ' "Left & Right" groups both outer sashes but not the centre sash. A centre sash is
            ' grouped only under "Center", "All" or a complete unit.
            bHasBoth = True
        End If
        ' This one instruction instance is attached to every original part that is copied into a
        ' group below, so any later change to it shows on all of them at once.
        oInstLine = New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
        ' Grouping runs for a complete unit, for the one sash named by Sub Unit Type, for both
        ' outer sashes under "Left & Right", or for every sash under "All". Any other unit type
        ' leaves all parts flat in oAssembly.
        If sUnit = "Complete Unit" _
        Or (bHasRight AndAlso oAssembly.Name = "Sash - Right") _
        Or (bHasLeft AndAlso oAssembly.Name = "Sash - Left") _
        Or (bHasCenter AndAlso oAssembly.Name = "Sash - Center") _
        Or (bHasBoth AndAlso (oAssembly.Name = "Sash - Left" Or oAssembly.Name = "Sash - Right")) _
        Or (sUnit = "Sash Only" AndAlso sSubUnitType = "All") Then
            '************************ CUT PARTS ASSEMBLY     ********************************
            Dim oSashCutParts As New MultilevelBom("Sash Cut Parts", 1)
            ' oAssembly.Parts is walked while only oSashCutParts is added to, so the collection
            ' being walked does not change during the loop.
            For Each oPart As MultilevelBomPart In oAssembly.Parts
                ' Selection is by substring of Description. "Bead" also catches receptors and
                ' covers, and "Interlock" also catches interlock receptors. Rails and stiles match
                ' none of these words and stay directly under oAssembly without oInstLine.
                ' Changing description text can move a part in or out of this group.
                If oPart.Description.Contains("CheckRail") Or oPart.Description.Contains("Glass Shim") Or oPart.Description.Contains("Bead") Or oPart.Description.Contains("WeatherStrip") Or oPart.Description.Contains("Rebar") Or oPart.Description.Contains("Interlock") Then
                    ' The new part is handed to CopyBOMParts and the part it returns is the one
                    ' kept and added.
                    Dim oSashPart As New MultilevelBomPart
                    oSashPart = CopyBOMParts(oSashPart, oPart)
                    oSashCutParts.Parts.Add(oSashPart)
                    ' The original stays in oAssembly and is marked with oInstLine. The copy goes
                    ' into the cut parts group with BOM_AddAssemblyForPart.
                    oPart.Instructions.Add(oInstLine)
                    ' Only the copy gets BOM_AddAssemblyForPart; the original gets the shared
                    ' RemoveAssembly line instead.
                    oSashPart.Instructions.Add(New MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                End If
            Next
            ' Empty groups are not attached. "Is Subunit Included" is passed down only when the
            ' parent assembly has that instruction.
            If oSashCutParts.Parts.Count > 0 Then
                ' Attached only after the loop, so the group holds every matching part before it
                ' joins oAssembly.
                oAssembly.Add(oSashCutParts)
                ' The instruction lookup is tested against Nothing before its Value is read.
                If oAssembly.Instructions.Item("Is Subunit Included") IsNot Nothing Then
                    AddNewAssembyInstruction(oSashCutParts, "Is Subunit Included", oAssembly.Instructions.Item("Is Subunit Included").Value)
                End If
            End If
            '**************************** REBAR ASSEMBLY ********************************
            Dim oSashRebarBOM As New MultilevelBom("Rebar", 1)
            ' Rebar copies are drawn from the cut parts group, not from oAssembly. This group is
            ' nested under Sash Cut Parts and gets neither BOM_AddAssemblyForPart nor Is Subunit
            ' Included, unlike the other groups.
            For Each oPart As MultilevelBomPart In oAssembly.Parts
                ' Finds Rebar among the originals but copies from the cut parts group, so only
                ' Rebar parts already copied there can reach this group.
                If oPart.Description.Contains("Rebar") Then
                    For Each oSashCutPart As MultilevelBomPart In oSashCutParts.Parts
                        If oSashCutPart.Description.Contains("Rebar") Then
                            Dim oRebarPart As New MultilevelBomPart
                            oRebarPart = CopyBOMParts(oRebarPart, oSashCutPart)
                            oSashRebarBOM.Parts.Add(oRebarPart)
                            ' The cut parts copy is marked with the same shared instruction that
                            ' marks the originals.
                            oSashCutPart.Instructions.Add(oInstLine)
                        End If
                    Next
                End If
            Next
            ' Nested one level below Sash Cut Parts rather than directly under oAssembly.
            If oSashRebarBOM.Parts.Count > 0 Then
                oSashCutParts.Add(oSashRebarBOM)
            End If
            '*************************** GLAZING BEAD COVERS ASSEMBLY *********************************
            Dim oGlazingBeadCoverAssemblyBOM As New MultilevelBom("Glazing Bead", 1)
            ' Only parts already in the cut parts group can land here. Covers are matched by
            ' description and MW040 beads by ID.
            For Each oSashCutsPart As MultilevelBomPart In oSashCutParts.Parts
                If oSashCutsPart.Description.Contains("Glazing Bead Cover") Or oSashCutsPart.ID = "MW040" Then
                    Dim oGlazingBeadPart As New MultilevelBomPart
                    ' Copied the same way as in the cut parts group, through CopyBOMParts on a
                    ' fresh part.
                    oGlazingBeadPart = CopyBOMParts(oGlazingBeadPart, oSashCutsPart)
                    oGlazingBeadCoverAssemblyBOM.Parts.Add(oGlazingBeadPart)
                    ' Marks the cut parts copy; the original in oAssembly was already marked when
                    ' the cut parts group was built.
                    oSashCutsPart.Instructions.Add(oInstLine)
                    ' As in the cut parts group, the new copy is marked for its own assembly while
                    ' its source is marked for removal.
                    oGlazingBeadPart.Instructions.Add(New MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                End If
            Next
            ' This group can hold parts only when the cut parts group is non-empty, and that group
            ' is then already attached to oAssembly.
            If oGlazingBeadCoverAssemblyBOM.Parts.Count > 0 Then
                oSashCutParts.Add(oGlazingBeadCoverAssemblyBOM)
                ' Is Subunit Included is read from the cut parts group here, not from oAssembly,
                ' so it is present only if it was passed down to that group.
                If oSashCutParts.Instructions.Item("Is Subunit Included") IsNot Nothing Then
                    AddNewAssembyInstruction(oGlazingBeadCoverAssemblyBOM, "Is Subunit Included", oSashCutParts.Instructions.Item("Is Subunit Included").Value)
                End If
            End If
            '*************************** GLAZING BEAD RECEPTOR ASSEMBLY *********************************
            Dim oGlazingBeadReceptorAssemblyBOM As New MultilevelBom("Glazing Bead Receptor", 1)
            ' Receptors get their own group. As with the covers, the original part and its cut
            ' parts copy now both carry oInstLine.
            For Each oSashCutsPart As MultilevelBomPart In oSashCutParts.Parts
                ' The cover group needs "Glazing Bead Cover" in the description or the MW040 ID. A
                ' receptor whose description has neither goes only into this group.
                If oSashCutsPart.Description.Contains("Glazing Bead Receptor") Then
                    Dim oGlazingBeadPart As New MultilevelBomPart
                    oGlazingBeadPart = CopyBOMParts(oGlazingBeadPart, oSashCutsPart)
                    ' Each receptor copy sits in this group, while its source stays in Sash Cut
                    ' Parts with the RemoveAssembly mark.
                    oGlazingBeadReceptorAssemblyBOM.Parts.Add(oGlazingBeadPart)
                    oSashCutsPart.Instructions.Add(oInstLine)
                    oGlazingBeadPart.Instructions.Add(New MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                End If
            Next
            If oGlazingBeadReceptorAssemblyBOM.Parts.Count > 0 Then
                oSashCutParts.Add(oGlazingBeadReceptorAssemblyBOM)
                ' As for the cover group, the value comes from Sash Cut Parts, so it reaches this
                ' group only if it reached that group first.
                If oSashCutParts.Instructions.Item("Is Subunit Included") IsNot Nothing Then
                    AddNewAssembyInstruction(oGlazingBeadReceptorAssemblyBOM, "Is Subunit Included", oSashCutParts.Instructions.Item("Is Subunit Included").Value)
                End If
            End If
        End If
    End Sub
End Class
