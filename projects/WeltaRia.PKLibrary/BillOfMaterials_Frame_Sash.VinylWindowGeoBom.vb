' Builds the frame and sash cut-part lists of a multilevel bill of materials for one vinyl window
' or sliding door. VinylWindowGeoBom reads the unit's product flags, series, hinging and colour
' answers once, then takes each BOM section returned by CreateMLBList and fills the one named
' "Frame" and those with the listed "Sash" names. Every part follows the same path. Segments from
' the window configuration or from a sash's glass are sized by CalcCompLengths with a named
' settings set and passed through RotateCompSegments. Each becomes a MultilevelBomPart that goes
' through VinylPopulateGeoBomInstructionValues, is appended to the section's Parts and is tagged
' with "Part Type" and component-name instructions. Which part families appear depends on exact
' string comparisons of series, product type, hinging and colour answers, so a change in any of
' those front-end values silently drops or adds parts.
Imports System.Math
Imports WeltaRia
Imports TormeVex
Imports WeltaRia.PKLibrary.SharedLibrary


Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary


#Region " Windows "


    ''' <summary>
    ''' Adds parts to the BOM sections of oWindow in place and returns nothing. The flags and
    ''' answers read at the top are computed once per unit, so every section sees the same product
    ''' decisions. Nothing is added when the casement exclusion below applies, or when no
    ''' configuration segments come back for the unit. Within each section, parts are appended in
    ''' the order the blocks below run, and several blocks read parts created earlier in the same
    ''' section.
    ''' </summary>
    Public Sub VinylWindowGeoBom(ByRef oWindow As AWindow)

        ' EXCLUSIONS TO NOT RUN CODE COMPLETELY
        ' PRODUCT SELCTIONS AND CONFIGURATIONS

        Dim bDoublehung As Boolean
        Dim bDoubleSlider As Boolean
        Dim bSingleSlider As Boolean
        Dim bTripleSlider As Boolean
        Dim bPictureSlider As Boolean
        Dim bSingleHung As Boolean
        Dim bSlidingDoorTransom As Boolean

        ' BUILD COMPONENTS
        ' GET END PRODUCT AND CONFIGURATIONS

        Dim aConfigurations() As CompSegment

        ' GetConfigurationsCompSegs takes a WindowList, so the single unit is wrapped in a
        ' one-element array. Its result is the source segment set for every frame-section
        ' calculation below. Sash-section parts come from each sash's own glass segments instead.
        Dim aOneWindow(0) As AWindow
        aOneWindow(0) = oWindow

        aConfigurations = SharedLibrary.CalcComLengthHelpers.GetConfigurationsCompSegs(New WindowList(aOneWindow))

        ' Each flag comes from a CC_ helper on the whole unit. Later blocks combine them with
        ' series and product-type strings. Several tests use If/ElseIf chains, so a unit that
        ' somehow reports two types takes only the first matching branch in those chains.
        bDoublehung = CC_IsDoubleHung(oWindow)
        bDoubleSlider = CC_IsDoubleSlider(oWindow)
        bTripleSlider = CC_IsTripleSlider(oWindow)
        bPictureSlider = CC_IsPictureSlider(oWindow)
        bSingleHung = CC_IsSingleHung(oWindow)
        bSlidingDoorTransom = CC_IsSlidingDoorTransom(oWindow)
        bSingleSlider = CC_IsSingleSlider(oWindow)

        ' sColorDesc, the exterior colour answer, is appended to almost every part description.
        ' The interior colour and interior finish answers are used only for the laminate decisions
        ' on frame fillers, pocket fillers and astragals. sExteriorCoating is read only in the
        ' astragal block.
        Dim sColorDesc As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color")
        Dim sExteriorCoating As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating")
        Dim sInteriorColorDesc As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Color")
        Dim sInteriorFinishColor As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Finish")
        ' sCD_ProductName is used only to force bDoublehung on for two exact product names.
        ' sProductType is compared with the sliding door type names. sWindowSeries is compared
        ' with "Latitude Series" and "Windquest Series". Any other series skips every adapter,
        ' sill-track, filler and sliding door frame block.
        Dim sCD_ProductName As String = CustomString("ReturnWindowProductName", Nothing, oWindow)
        Dim sProductType As String = oWindow.ProductType.ToString
        ' Hinging serves two purposes in this method. For casements, "L" or "R" triggers the early
        ' exit. For sliding doors, codes such as "FA", "AF", "FF", "FAAFL" and "FAAFR" choose
        ' which panel gets which interlock, filler or astragal. sReverseOperation is read only by
        ' the slider frame filler logic.
        Dim sHinging As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
        Dim sReverseOperation As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Reverse Operation")
        Dim sWindowSeries As String = oWindow.SeriesName.ToString

        ' Radius-head and geometric units need two extra steps in the main frame block: a "Line
        ' Segment Name" instruction on each part, and a recalculation of cut lengths afterwards.
        Dim bRadiusHead As Boolean = CC_IsRadiusHead(oWindow)
        Dim bGeometric As Boolean = CC_IsGeometric(oWindow)
        Dim sGlazingBead As String = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glazing Bead")
        Dim bFenTechUnit As Boolean = CC_IsFenTechUnit(oWindow)
        Dim bCasement As Boolean = CC_IsCasement(oWindow)

        ' A casement hinged "L" or "R" that CC_IsFenTechUnit reports as a FenTech unit leaves the
        ' method before any BOM section is touched. Its sections are left exactly as CreateMLBList
        ' produced them.
        If (bCasement And (sHinging = "L" Or sHinging = "R") And bFenTechUnit) Then
            Exit Sub
        End If

        ' These two product names set bDoublehung even when CC_IsDoubleHung returned False. This
        ' feeds the double hung adapter and sill-slope blocks. Both names must match exactly,
        ' including the embedded quote characters in the first one.
        If (sCD_ProductName = "Double Hung-Replacement : 3 1/4"" Frame") Then
            bDoublehung = True
        End If

        If sCD_ProductName = "Double Hung" Then
            bDoublehung = True
        End If

        ' GET MASTER HARDWARE BOM LIST ORDERS

        If Not aConfigurations Is Nothing Then
            ' The Select matches each section's Name exactly. Sections with any other name get no
            ' parts from this method. The same window flags drive every pass, so the Frame block
            ' always runs in full, once per "Frame" section.
            For Each oMb As MultilevelBom In CreateMLBList(oWindow)
                Select Case oMb.Name

                    Case "Frame"

                        '*********************************************************************************************'
                        ' MAIN FRAME - START
                        '*********************************************************************************************'

                        Dim aSubs() As CompSegment = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(aConfigurations, VinylGetCompSettings_Frame(oWindow, oMb.Name, "Frame"))

                        ' Main frame: one part is made for every rotated configuration segment,
                        ' and its ID is "Frame-" plus the orientation text. For example, a segment
                        ' whose Orientation prints as "Head" gives ID "Frame-Head". Its
                        ' description is the section name, the orientation text from
                        ' GetPartOrientationDesc and the exterior colour.
                        For Each csCompSegment As CompSegment In RotateCompSegments(aSubs)
                            Dim oNewPart As New MultilevelBomPart("Frame-" & csCompSegment.Orientation.ToString, 1)
                            oNewPart.Description = oMb.Name & " " & GetPartOrientationDesc(oWindow, csCompSegment.Orientation.ToString, oMb.Name) & " " & sColorDesc
                            VinylPopulateGeoBomInstructionValues(oWindow, oNewPart, oMb, csCompSegment)
                            oMb.Parts.Add(oNewPart)

                            ' The segment's orientation text is stored as an instruction only for
                            ' radius-head or geometric units. These are the same units that have
                            ' their cut lengths recalculated after the loop.
                            If bRadiusHead Or bGeometric Then
                                AddNewPartInstruction(oNewPart, "Line Segment Name", csCompSegment.Orientation.ToString)
                            End If

                        Next

                        ' This recalculation runs only after the loop has appended every
                        ' main-frame part to oMb.Parts. It is called with the section and the
                        ' original configuration segments, not with aSubs.
                        If bRadiusHead Or bGeometric Then
                            VinylRecalulateGeometricRadiusFrameCutLengths(oWindow, oMb, aConfigurations)
                        End If

                        '*********************************************************************************************'
                        ' MAIN FRAME - END
                        '*********************************************************************************************'

                        '*********************************************************************************************'
                        ' START - FRAME IN SLIDER UNITS - NONE SDS PAINTED GLAZING BEAD
                        '*********************************************************************************************

                        ' IF VINYL DIRECT SET, SINGLE HUNG OR SINGLE SLIDER, OR PICTURE SLIDER W/SS, ADD GLAZING BEAD

                        If CC_IsVinylDirectSet(oWindow) Or ((bSingleHung And oWindow.Shape = 1) Or bSingleSlider Or bPictureSlider) Then

                            ' IF GLAZING BEAD IS INCLUDED IN THE QUOTE STRUCTURE FRONT END

                            If sGlazingBead <> "Not Included" Then

                                ' Frame-section glazing bead applies to vinyl direct-set units,
                                ' single hung units whose Shape is 1, and single or picture
                                ' sliders. Each qualifying sash of the unit adds its own set of
                                ' beads. The beads are appended to the Frame section, not to a
                                ' sash section, and only when the Glazing Bead answer is anything
                                ' other than "Not Included".
                                For Each oSash As AWindow In oWindow.SubUnits.GetByType(SubUnitTypes.Sash)

                                    ' IsCorrectGlassforSash is given the section name, here
                                    ' "Frame", and the sash sub-unit name. Only sashes it accepts
                                    ' contribute beads.
                                    If IsCorrectGlassforSash(oWindow, oMb.Name, oSash.SubUnitName) = True Then

                                        Dim aSashOnly(0) As AWindow
                                        aSashOnly(0) = oSash

                                        ' Glass segments come from the first glass entry of the
                                        ' sash, so the sash must have at least one. For any Shape
                                        ' other than 1, the segment set is replaced by DOSegments
                                        ' before lengths are built, so bead lengths follow that
                                        ' outline instead.
                                        Dim aGlass() As CompSegment = CalcComLengthHelpers.GetCompSegments(oSash.glass(0).GlassSegments, oSash.WindowType, oSash.Facing)

                                        If Not oSash.Shape = 1 Then
                                            aGlass = CalcComLengthHelpers.GetCompSegments(oSash.glass(0).DOSegments, oSash.WindowType, oSash.Facing)
                                        End If

                                        Dim sGlazingBeadName As String = "Glazing Bead"

                                        ' CYCLE THROUGH MAIN FRAME SEGMENTS AND ADD NEW PARTS

                                        Dim aGlass_SubSegs() As CompSegment = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(aGlass, VinylGetCompSettings_Glass(oSash, oMb.Name, "GlazingBead"))

                                        ' One bead part is made per rotated segment, with ID
                                        ' "GlazingBead-" plus the orientation. The orientation
                                        ' description is looked up under the name "Glazing Bead"
                                        ' rather than the section name.
                                        For Each cGlazingBeadSegment As CompSegment In RotateCompSegments(aGlass_SubSegs)

                                            Dim oNewPart As New MultilevelBomPart("GlazingBead-" & cGlazingBeadSegment.Orientation.ToString, 1)
                                            oNewPart.Description = sGlazingBeadName & " " & GetPartOrientationDesc(oWindow, cGlazingBeadSegment.Orientation.ToString, sGlazingBeadName) & " " & sColorDesc
                                            VinylPopulateGeoBomInstructionValues(oWindow, oNewPart, oMb, cGlazingBeadSegment)
                                            oMb.Parts.Add(oNewPart)

                                            Dim oPartType2Ins As New MultilevelBomInstruction("Part Type", "Glazing Bead")
                                            oNewPart.Instructions.Add(oPartType2Ins)

                                            ' Each bead also gets the "Part Type" instruction and
                                            ' the glazing bead component instructions added for
                                            ' this section.
                                            AddComponentPartsInstructions_GlazingBead(oNewPart, oMb)

                                        Next

                                    End If
                                Next
                            End If
                        End If

                        '*********************************************************************************************
                        ' SDS PAINTED PARTS
                        '*********************************************************************************************

                        ' SINGLE HUNG SDS PAINTED PARTS

                        If bSingleHung Then

                            ' Single hung meeting rail: lengths are built for every configuration
                            ' segment with the "FrameMeetingRail" settings, but only the segment
                            ' whose orientation prints "Sill" becomes a part. That part is
                            ' "FrameMeetingRail-Sill", carrying both the meeting rail and
                            ' pass-through kit component names.
                            aSubs = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(aConfigurations, VinylGetCompSettings_Frame(oWindow, oMb.Name, "FrameMeetingRail"))

                            For Each csCompSegment As CompSegment In RotateCompSegments(aSubs)

                                ' ADD FRAME_MEETINGRAIL FOR SINGLE HUNG

                                If csCompSegment.Orientation.ToString = "Sill" Then

                                    Dim oNewPart As New MultilevelBomPart("FrameMeetingRail-Sill", 1)
                                    oNewPart.Description = "Frame Meeting Rail" & " " & sColorDesc
                                    VinylPopulateGeoBomInstructionValues(oWindow, oNewPart, oMb, csCompSegment)
                                    oMb.Parts.Add(oNewPart)

                                    Dim oPartType2Ins As New MultilevelBomInstruction("Part Type", "Meeting Rails")
                                    oNewPart.Instructions.Add(oPartType2Ins)

                                    AddNewPartInstruction(oNewPart, "Component Part Name", "Meeting Rail")
                                    AddNewPartInstruction(oNewPart, "Component Part Name 2", "Pass Thru Kit")

                                End If
                            Next

                            '********************************************************************************************
                            ' SLIDERS SDS PAINTED PARTS
                            '*********************************************************************************************

                        ElseIf bSingleSlider Or bPictureSlider Then

                            ' ADD FRAME_MEETINGSTILE FOR SINGLE SLIDER

                            aSubs = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(aConfigurations, VinylGetCompSettings_Frame(oWindow, oMb.Name, "FrameMeetingStile"))

                            ' For single and picture sliders, lengths are built with the
                            ' "FrameMeetingStile" settings. The LeftSide segment always becomes a
                            ' meeting stile. The RightSide segment becomes a second stile only for
                            ' a picture slider, so a single slider gets one stile and a picture
                            ' slider gets two.
                            For Each csCompSegment As CompSegment In RotateCompSegments(aSubs)

                                If csCompSegment.Orientation.ToString = "LeftSide" Then

                                    Dim oNewPart As New MultilevelBomPart("FrameMeetingStile-LeftSide", 1)

                                    oNewPart.Description = "Frame Meeting Stile" & " " & sColorDesc

                                    ' For a picture slider, the left stile's description names its
                                    ' side so that it can be told apart from the right stile added
                                    ' below. This is set before the populate call, so that call
                                    ' sees the final description.
                                    If bPictureSlider Then
                                        oNewPart.Description = "Frame Meeting Stile Left" & " " & sColorDesc
                                    End If

                                    VinylPopulateGeoBomInstructionValues(oWindow, oNewPart, oMb, csCompSegment)
                                    oMb.Parts.Add(oNewPart)

                                    Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Meeting Rails")

                                    oNewPart.Instructions.Add(oPartType2InsMP1)

                                    AddNewPartInstruction(oNewPart, "Component Part Name", "Meeting Rail")
                                    AddNewPartInstruction(oNewPart, "Component Part Name 2", "Pass Thru Kit")

                                ElseIf csCompSegment.Orientation.ToString = "RightSide" And bPictureSlider Then

                                    ' The right stile exists only for picture sliders. It repeats
                                    ' the left stile's instructions with its own ID and
                                    ' description.
                                    Dim oNewPart As New MultilevelBomPart("FrameMeetingStile-RightSide", 1)

                                    oNewPart.Description = "Frame Meeting Stile Right" & " " & sColorDesc

                                    VinylPopulateGeoBomInstructionValues(oWindow, oNewPart, oMb, csCompSegment)
                                    oMb.Parts.Add(oNewPart)

                                    Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Meeting Rails")

                                    oNewPart.Instructions.Add(oPartType2InsMP1)

                                    AddNewPartInstruction(oNewPart, "Component Part Name", "Meeting Rail")
                                    AddNewPartInstruction(oNewPart, "Component Part Name 2", "Pass Thru Kit")

                                End If

                            Next
                        End If

                        '**********************************************************************************************
                        ' ADAPTER PARTS
                        '**********************************************************************************************

                        ' FRAME_ADAPTER FOR QUOTE RETURN DOUBLEHUNG : LATITUDE OR DOUBLEHUNG : WINDOQUEST FOR ANY UNIT

                        If (sWindowSeries = "Latitude Series" And (bDoublehung Or bSlidingDoorTransom)) Or (sWindowSeries = "Windquest Series" And bDoublehung) Then

                            aSubs = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(aConfigurations, VinylGetCompSettings_Frame(oWindow, oMb.Name, "FrameAdapter"))

                            ' Adapter branches for each segment. Head on a Latitude double hung
                            ' gives a head adapter. Sill on a Windquest double hung gives a sill
                            ' adapter. Any other segment becomes a jamb adapter only when the unit
                            ' is a sliding door transom. Example: a Latitude double hung that is
                            ' not a transom gets only "FrameAdapter-Head", while a Latitude
                            ' transom that is not double hung gets a "FrameAdapter-" part for
                            ' every segment.
                            For Each csCompSegment As CompSegment In RotateCompSegments(aSubs)

                                ' ADD FRAME_HEADADAPTER FOR QUOTE RETURN DOUBLEHUNG : LATITUDE

                                If csCompSegment.Orientation.ToString = "Head" And bDoublehung And sWindowSeries = "Latitude Series" Then

                                    Dim oNewPart As New MultilevelBomPart("FrameAdapter-Head", 1)
                                    oNewPart.Description = "Frame Head Adapter" & " " & sColorDesc

                                    VinylPopulateGeoBomInstructionValues(oWindow, oNewPart, oMb, csCompSegment)
                                    oMb.Parts.Add(oNewPart)

                                    Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Head Adapter")
                                    oNewPart.Instructions.Add(oPartType2InsMP1)

                                    AddNewPartInstruction(oNewPart, "Component Part Name", "Head Adapter")

                                    ' ADD FRAME_SILLADAPTER FOR QUOTE RETURN DOUBLEHUNG : WINDOQUEST

                                ElseIf csCompSegment.Orientation.ToString = "Sill" And bDoublehung And sWindowSeries = "Windquest Series" Then

                                    Dim oNewPart As New MultilevelBomPart("FrameAdapter-Sill", 1)
                                    oNewPart.Description = "Frame Adapter Sill" & " " & sColorDesc
                                    VinylPopulateGeoBomInstructionValues(oWindow, oNewPart, oMb, csCompSegment)
                                    oMb.Parts.Add(oNewPart)

                                    Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Sill Adapter")
                                    oNewPart.Instructions.Add(oPartType2InsMP1)
                                    AddNewPartInstruction(oNewPart, "Component Part Name", "Frame Sill Adapter")

                                Else
                                    ' ADD FRAME_JAMBADAPTER FOR SLIDINGDOORTRANSOM

                                    ' IF BSLIDINGDOORTRANSOM    

                                    If bSlidingDoorTransom Then

                                        ' The transom adapter ID carries the orientation. Its
                                        ' description uses the "Frame" orientation text, since
                                        ' every side receives the same adapter family.
                                        Dim oNewPart As New MultilevelBomPart("FrameAdapter-" & (csCompSegment.Orientation.ToString), 1)
                                        oNewPart.Description = "Frame Adapter" & " " & GetPartOrientationDesc(oWindow, csCompSegment.Orientation.ToString, "Frame") & " " & sColorDesc
                                        VinylPopulateGeoBomInstructionValues(oWindow, oNewPart, oMb, csCompSegment)
                                        oMb.Parts.Add(oNewPart)

                                        Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Jamb")

                                        ' The "Part Type" value starts as "Jamb" and is changed to
                                        ' "Head/Sill" for the horizontal segments before the
                                        ' instruction is added. Side segments keep "Jamb".
                                        If csCompSegment.Orientation.ToString = "Head" Or csCompSegment.Orientation.ToString = "Sill" Then
                                            oPartType2InsMP1.Value = ("Head/Sill")
                                        End If

                                        oNewPart.Instructions.Add(oPartType2InsMP1)

                                        AddNewPartInstruction(oNewPart, "Component Part Name", "Frame Adapter")

                                    End If

                                End If
                            Next
                        End If

                        '*********************************************************************************************
                        ' FRAME_SSILLADAPTER FOR SINGLE SLIDER AND SINGLE HUNG
                        '*********************************************************************************************

                        If sWindowSeries = "Windquest Series" And (bSingleSlider Or bSingleHung) Then

                            ' Windquest single sliders and single hungs get a sill adapter on the
                            ' Sill segment. Single sliders also get one on the LeftSide segment,
                            ' because a single hung skips LeftSide. Both parts share the ID
                            ' "FrameSillAdapter-Sill", and only the description tells the sill and
                            ' side pieces apart.
                            aSubs = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(aConfigurations, VinylGetCompSettings_Frame(oWindow, oMb.Name, "FrameSillAdapter"))

                            For Each csCompSegment As CompSegment In RotateCompSegments(aSubs)
                                If csCompSegment.Orientation.ToString = "Sill" Or ((csCompSegment.Orientation.ToString = "LeftSide") And bSingleHung = False) Then
                                    ' The description is chosen by the same tests as the outer If,
                                    ' so one of the two branches always applies here.
                                    Dim oNewPart As New MultilevelBomPart("FrameSillAdapter-Sill", 1)
                                    If csCompSegment.Orientation.ToString = "Sill" Then
                                        oNewPart.Description = "Frame Sill Adapter" & " " & sColorDesc
                                    ElseIf (csCompSegment.Orientation.ToString = "LeftSide") And bSingleHung = False Then
                                        oNewPart.Description = "Frame Side Adapter" & " " & sColorDesc
                                    End If
                                    VinylPopulateGeoBomInstructionValues(oWindow, oNewPart, oMb, csCompSegment)
                                    oMb.Parts.Add(oNewPart)

                                    Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Sill Adapter")
                                    oNewPart.Instructions.Add(oPartType2InsMP1)

                                    AddNewPartInstruction(oNewPart, "Component Part Name", "Sill Adapter")
                                    AddNewPartInstruction(oNewPart, "Component Part Name 2", "Frame Sill Adapter")
                                End If

                            Next

                            '*********************************************************************************************
                            ' SINGLE SLIDER ONLY
                            '*********************************************************************************************

                            If bSingleSlider Then

                                '*********************************************************************************************
                                ' SCREEN ADAPTER AND SASH STOP FOR SINGLE SLIDER
                                '*********************************************************************************************


                                Dim aSubs_SH1() As CompSegment = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(aConfigurations, VinylGetCompSettings_Frame(oWindow, oMb.Name, "FrameScreenAdapter"))

                                ' ADD FRAME_SCREENADAPTER FOR SINGLE SLIDER

                                For Each csCompSegment As CompSegment In RotateCompSegments(aSubs_SH1)

                                    If csCompSegment.Orientation.ToString = "LeftSide" Then

                                        Dim oNewPart As New MultilevelBomPart("FrameScreenAdapter-LeftSide", 1)
                                        oNewPart.Description = "Frame Screen Adapter" & " " & sColorDesc
                                        VinylPopulateGeoBomInstructionValues(oWindow, oNewPart, oMb, csCompSegment)

                                        oMb.Parts.Add(oNewPart)

                                        Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Screen Adapter")
                                        oNewPart.Instructions.Add(oPartType2InsMP1)

                                        AddNewPartInstruction(oNewPart, "Component Part Name", "Screen Adapter")
                                    End If
                                Next

                                ' The sash stop uses a separate length calculation with the
                                ' "FrameSashStop" settings, so its cut length can differ from that
                                ' of the screen adapter on the same side.
                                Dim aSubs_SH2() As CompSegment = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(aConfigurations, VinylGetCompSettings_Frame(oWindow, oMb.Name, "FrameSashStop"))

                                For Each csCompSegment As CompSegment In RotateCompSegments(aSubs_SH2)

                                    ' ADD FRAME_SASHSTOP FOR SINGLE SLIDER

                                    If csCompSegment.Orientation.ToString = "LeftSide" Then

                                        Dim oNewPart As New MultilevelBomPart("FrameSashStop-LeftSide", 1)
                                        oNewPart.Description = "Frame Sash Stop" & " " & sColorDesc
                                        VinylPopulateGeoBomInstructionValues(oWindow, oNewPart, oMb, csCompSegment)

                                        oMb.Parts.Add(oNewPart)

                                        Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Sash Stop")
                                        oNewPart.Instructions.Add(oPartType2InsMP1)

                                        AddNewPartInstruction(oNewPart, "Component Part Name", "Sash Stop")

                                    End If
                                Next

                            End If
                            '*********************************************************************************************
                            ' FRAME_SILLCOVER FOR SINGLE SLIDER UNITS WITH SILL ADAPTER
                            '*********************************************************************************************

                            Dim aSubs_SS1() As CompSegment = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(aConfigurations, VinylGetCompSettings_Frame(oWindow, oMb.Name, "FrameSillCover"))

                            ' The sill cover sits inside the Windquest single slider or single
                            ' hung block, outside the single slider test, so single hung units in
                            ' that series get it too. Only the Sill segment produces a part.
                            For Each csCompSegment As CompSegment In RotateCompSegments(aSubs_SS1)

                                If csCompSegment.Orientation.ToString = "Sill" Then
                                    Dim oNewPart As New MultilevelBomPart("FrameSillCover-Sill", 1)
                                    oNewPart.Description = "Frame Sill Cover" & " " & sColorDesc
                                    VinylPopulateGeoBomInstructionValues(oWindow, oNewPart, oMb, csCompSegment)
                                    oMb.Parts.Add(oNewPart)

                                    Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Sill Cover")
                                    oNewPart.Instructions.Add(oPartType2InsMP1)
                                    AddNewPartInstruction(oNewPart, "Component Part Name", "Sill Cover")
                                End If

                            Next

                        End If

                        '*********************************************************************************************
                        ' FRAME_SILLSLOPE FOR DOUBLE HUNG UNITS WITH SILL ADAPTER
                        '*********************************************************************************************

                        If sWindowSeries = "Windquest Series" And bDoublehung Then

                            ' Windquest double hungs get a sloped sill on the Sill segment. This
                            ' is an If/ElseIf with the Latitude slider block, so a unit takes at
                            ' most one of the two.
                            aSubs = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(aConfigurations, VinylGetCompSettings_Frame(oWindow, oMb.Name, "FrameSillSlope"))

                            For Each csCompSegment As CompSegment In RotateCompSegments(aSubs)
                                If csCompSegment.Orientation.ToString = "Sill" Then
                                    Dim oNewPart As New MultilevelBomPart("FrameSillSlope-Sill", 1)
                                    oNewPart.Description = "Frame Sill Slope" & " " & sColorDesc
                                    VinylPopulateGeoBomInstructionValues(oWindow, oNewPart, oMb, csCompSegment)
                                    oMb.Parts.Add(oNewPart)

                                    Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Sloped Sill")
                                    oNewPart.Instructions.Add(oPartType2InsMP1)
                                    AddNewPartInstruction(oNewPart, "Component Part Name", "Sloped Sill")
                                End If

                            Next

                            '*********************************************************************************************
                            ' FRAME_SILLTRACK,FRAME_WEPTRACKstr & FRAME_FILLER FOR DOUBLE SLIDER UNITS - FRONT LOAD
                            '*********************************************************************************************

                        ElseIf sWindowSeries = "Latitude Series" And (bDoubleSlider Or bTripleSlider Or bSingleSlider Or bPictureSlider) Then

                            ' Every Latitude slider type gets an interior sill track on the Sill
                            ' segment. A double slider also gets an exterior sill track built from
                            ' the same segment, so both tracks receive the same populated length
                            ' values.
                            aSubs = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(aConfigurations, VinylGetCompSettings_Frame(oWindow, oMb.Name, "FrameSillTrack"))

                            For Each csCompSegment As CompSegment In RotateCompSegments(aSubs)
                                If csCompSegment.Orientation.ToString = "Sill" Then
                                    Dim oNewPart As New MultilevelBomPart("FrameSillTrack-Sill", 1)
                                    oNewPart.Description = "Frame Sill Track Interior" & " " & sColorDesc
                                    VinylPopulateGeoBomInstructionValues(oWindow, oNewPart, oMb, csCompSegment)
                                    oMb.Parts.Add(oNewPart)


                                    Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Sill Track")
                                    oNewPart.Instructions.Add(oPartType2InsMP1)
                                    AddNewPartInstruction(oNewPart, "Component Part Name", "Sill Track")

                                    If sWindowSeries = "Latitude Series" And bDoubleSlider Then
                                        Dim oNewPart2 As New MultilevelBomPart("FrameSillTrackExterior-Sill", 1)
                                        oNewPart2.Description = "Frame Sill Track Exterior" & " " & sColorDesc
                                        VinylPopulateGeoBomInstructionValues(oWindow, oNewPart2, oMb, csCompSegment)
                                        oMb.Parts.Add(oNewPart2)

                                        Dim oPartType2InsMP2 As New MultilevelBomInstruction("Part Type", "Sill Track")
                                        oNewPart2.Instructions.Add(oPartType2InsMP2)
                                        AddNewPartInstruction(oNewPart2, "Component Part Name", "Sill Track")
                                    End If
                                End If
                            Next

                            ' Frame fillers apply only to double and triple sliders.
                            ' oFrameFillerInteriorPart keeps the last interior filler created, and
                            ' the exterior filler block and laminate mirroring below depend on it.
                            If bDoubleSlider Or bTripleSlider Then

                                Dim aSubs_TSFiller() As CompSegment = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(aConfigurations, VinylGetCompSettings_Frame(oWindow, oMb.Name, "FrameFillerInterior"))

                                Dim oFrameFillerInteriorPart As MultilevelBomPart = Nothing

                                ' ADD FRAME_FILLER FOR BOTH DOUBLE AND TRIPLE SLIDER
                                ' IF REVERSE OPERATION, REVERSE OPERATION CODE

                                For Each csCompSegment As CompSegment In RotateCompSegments(aSubs_TSFiller)

                                    ' Triple sliders get an interior filler on all four sides.
                                    ' Double sliders get one side only: LeftSide normally, or
                                    ' RightSide when "Reverse Operation" is exactly "Yes". Every
                                    ' filler carries the "Sash Stop" component name.
                                    If bTripleSlider And (csCompSegment.Orientation.ToString = "Sill" Or csCompSegment.Orientation.ToString = "Head") Then

                                        ' ORIENTATION Lengths in Filler Quad/Triple Picture Slider

                                        oFrameFillerInteriorPart = New MultilevelBomPart("FrameFillerInterior-" & (csCompSegment.Orientation.ToString), 1)
                                        ' For triple slider head and sill, the populate call runs
                                        ' while the description still reads "Frame Filler
                                        ' Exterior". The description is replaced by "Frame Filler"
                                        ' afterwards, so the part keeps the later text.
                                        oFrameFillerInteriorPart.Description = "Frame Filler Exterior" & " " & GetPartOrientationDesc(oWindow, csCompSegment.Orientation.ToString, "Frame") & " " & sColorDesc
                                        VinylPopulateGeoBomInstructionValues(oWindow, oFrameFillerInteriorPart, oMb, csCompSegment)
                                        oFrameFillerInteriorPart.Description = "Frame Filler" & " " & GetPartOrientationDesc(oWindow, csCompSegment.Orientation.ToString, "Frame") & " " & sColorDesc
                                        oMb.Parts.Add(oFrameFillerInteriorPart)

                                        Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Frame Filler")
                                        oFrameFillerInteriorPart.Instructions.Add(oPartType2InsMP1)

                                        AddNewPartInstruction(oFrameFillerInteriorPart, "Component Part Name", "Sash Stop")

                                    ElseIf bTripleSlider And (csCompSegment.Orientation.ToString = "LeftSide" Or csCompSegment.Orientation.ToString = "RightSide") Then

                                        ' ORIENTATION Lengths in Filler Quad/Triple Picture Slider

                                        oFrameFillerInteriorPart = New MultilevelBomPart("FrameFillerInterior-" & (csCompSegment.Orientation.ToString), 1)

                                        oFrameFillerInteriorPart.Description = "Frame Filler Interior" & " " & GetPartOrientationDesc(oWindow, csCompSegment.Orientation.ToString, "Frame") & " " & sColorDesc
                                        VinylPopulateGeoBomInstructionValues(oWindow, oFrameFillerInteriorPart, oMb, csCompSegment)
                                        oMb.Parts.Add(oFrameFillerInteriorPart)

                                        Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Frame Filler")
                                        oFrameFillerInteriorPart.Instructions.Add(oPartType2InsMP1)

                                        AddNewPartInstruction(oFrameFillerInteriorPart, "Component Part Name", "Sash Stop")

                                    ElseIf bDoubleSlider And (csCompSegment.Orientation.ToString = "LeftSide" And Not sReverseOperation = "Yes") Then

                                        ' ORIENTATION Lengths in DoubleSliderTransomStandard

                                        oFrameFillerInteriorPart = New MultilevelBomPart("FrameFillerInterior-" & (csCompSegment.Orientation.ToString), 1)
                                        oFrameFillerInteriorPart.Description = "Frame Filler Interior" & " " & GetPartOrientationDesc(oWindow, csCompSegment.Orientation.ToString, "Frame") & " " & sColorDesc
                                        VinylPopulateGeoBomInstructionValues(oWindow, oFrameFillerInteriorPart, oMb, csCompSegment)
                                        oMb.Parts.Add(oFrameFillerInteriorPart)

                                        Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Frame Filler")
                                        oFrameFillerInteriorPart.Instructions.Add(oPartType2InsMP1)
                                        AddNewPartInstruction(oFrameFillerInteriorPart, "Component Part Name", "Sash Stop")

                                    ElseIf bDoubleSlider And (csCompSegment.Orientation.ToString = "RightSide" And sReverseOperation = "Yes") Then

                                        ' ORIENTATION Lengths in DoubleSliderTransomStandard

                                        oFrameFillerInteriorPart = New MultilevelBomPart("FrameFillerInterior-" & (csCompSegment.Orientation.ToString), 1)
                                        oFrameFillerInteriorPart.Description = "Frame Filler Interior" & " " & GetPartOrientationDesc(oWindow, csCompSegment.Orientation.ToString, "Frame") & " " & sColorDesc
                                        VinylPopulateGeoBomInstructionValues(oWindow, oFrameFillerInteriorPart, oMb, csCompSegment)
                                        oMb.Parts.Add(oFrameFillerInteriorPart)

                                        Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Frame Filler")
                                        oFrameFillerInteriorPart.Instructions.Add(oPartType2InsMP1)
                                        AddNewPartInstruction(oFrameFillerInteriorPart, "Component Part Name", "Sash Stop")

                                    End If

                                Next
                                ' Double sliders with a laminate interior colour, other than
                                ' "White Ash Laminate", get a second interior filler for the
                                ' opposite side. The last interior filler is copied when its
                                ' description contains "Side". Example: if its description
                                ' contains "Left", every "Left" in it becomes "Right", including
                                ' any inside the colour text. If it has no "Left", every "Right"
                                ' becomes "Left".
                                If bDoubleSlider And sInteriorColorDesc.Contains("Laminate") And sInteriorColorDesc <> "White Ash Laminate" And Not oFrameFillerInteriorPart Is Nothing Then
                                    If oFrameFillerInteriorPart.Description.Contains("Side") Then
                                        ' The copy reuses the source part's ID and Value, so the
                                        ' mirrored filler has the same part ID and length
                                        ' instructions as the original. Only the description
                                        ' differs.
                                        Dim oNewPart2 As New MultilevelBomPart(oFrameFillerInteriorPart.ID, oFrameFillerInteriorPart.Value)
                                        oNewPart2.Description = oFrameFillerInteriorPart.Description
                                        If oNewPart2.Description.Contains("Left") Then
                                            oNewPart2.Description = oNewPart2.Description.Replace("Left", "Right")
                                        Else
                                            oNewPart2.Description = oNewPart2.Description.Replace("Right", "Left")
                                        End If
                                        ' Every instruction of the source filler is added to the
                                        ' copy, including the populated length values and the
                                        ' "Part Type" and component name entries.
                                        For Each oIns As MultilevelBomInstruction In oFrameFillerInteriorPart.Instructions
                                            oNewPart2.Instructions.Add(oIns)
                                        Next
                                        oMb.Parts.Add(oNewPart2)

                                    End If

                                End If

                                '*********************************************************************************************
                                ' FRAME_FILLER - EXTERIOR LOCATION FOR DOUBLE AND TRIPLE SLIDER
                                ' IF REVERSE OPERATION, REVERSE OPERATION CODE
                                aSubs_TSFiller = CalcComLengthHelpers.CalcCompLengths(aConfigurations, VinylGetCompSettings_Frame(oWindow, oMb.Name, "FrameFillerExterior"))

                                ' Exterior fillers reuse aSubs_TSFiller with the
                                ' "FrameFillerExterior" settings. Triple sliders skip their side
                                ' segments. Their head and sill segments match none of the double
                                ' slider branches either, so only double sliders receive an
                                ' exterior filler.
                                Dim oFrameFillerExteriorPart As MultilevelBomPart = Nothing

                                For Each csCompSegment As CompSegment In RotateCompSegments(aSubs_TSFiller)

                                    If bTripleSlider And (csCompSegment.Orientation.ToString = "LeftSide" Or csCompSegment.Orientation.ToString = "RightSide") Then
                                        Continue For

                                    ElseIf bDoubleSlider And (csCompSegment.Orientation.ToString = "RightSide" And Not sReverseOperation = "Yes") Then

                                        ' ORIENTATION Lengths in DoubleSliderTransomStandard

                                        oFrameFillerExteriorPart = New MultilevelBomPart("FrameFillerExterior-" & (csCompSegment.Orientation.ToString), 1)
                                        oFrameFillerExteriorPart.Description = "Frame Filler Exterior" & " " & GetPartOrientationDesc(oWindow, csCompSegment.Orientation.ToString, "Frame") & " " & sColorDesc
                                        VinylPopulateGeoBomInstructionValues(oWindow, oFrameFillerExteriorPart, oMb, csCompSegment)
                                        oMb.Parts.Add(oFrameFillerExteriorPart)

                                        ' The exterior filler is always added to the section. It
                                        ' receives "Part Type" and "Frame Filler" component
                                        ' instructions only if an interior filler was created
                                        ' earlier in this pass.
                                        If Not oFrameFillerInteriorPart Is Nothing Then

                                            Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Frame Filler")
                                            oFrameFillerExteriorPart.Instructions.Add(oPartType2InsMP1)
                                            AddNewPartInstruction(oFrameFillerExteriorPart, "Component Part Name", "Frame Filler")

                                        End If

                                    ElseIf bDoubleSlider And (csCompSegment.Orientation.ToString = "LeftSide" And sReverseOperation = "Yes") Then

                                        ' ORIENTATION Lengths in DoubleSliderTransomStandard

                                        oFrameFillerExteriorPart = New MultilevelBomPart("FrameFillerExterior-" & (csCompSegment.Orientation.ToString), 1)
                                        oFrameFillerExteriorPart.Description = "Frame Filler Exterior" & " " & GetPartOrientationDesc(oWindow, csCompSegment.Orientation.ToString, "Frame") & " " & sColorDesc
                                        VinylPopulateGeoBomInstructionValues(oWindow, oFrameFillerExteriorPart, oMb, csCompSegment)
                                        oMb.Parts.Add(oFrameFillerExteriorPart)

                                        If Not oFrameFillerInteriorPart Is Nothing Then


                                            Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Frame Filler")
                                            oFrameFillerExteriorPart.Instructions.Add(oPartType2InsMP1)

                                            AddNewPartInstruction(oFrameFillerExteriorPart, "Component Part Name", "Frame Filler")

                                        End If

                                    End If

                                Next
                            End If

                        End If

                        '*********************************************************************************************
                        ' FRAME_SILLTRACK,FRAME_WEPTRACKstr & FRAME_FILLER FOR SLIDING DOOR UNITS - FRONT LOAD
                        '*********************************************************************************************

                        If sProductType = "SingleSlidingDoor" And sWindowSeries = "Latitude Series" And Not oWindow.BaseProductType.ToString = "DirectSet" Then

                            ' For single sliding doors in the Latitude series whose base product
                            ' type isn't DirectSet, every segment returned with the
                            ' "FramePocketFiller" settings becomes a pocket filler. Every segment
                            ' returned with the "FrameSashRetainer" settings becomes a sash
                            ' retainer. No orientation filter is applied to either.
                            aSubs = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(aConfigurations, VinylGetCompSettings_Frame(oWindow, oMb.Name, "FramePocketFiller"))

                            ' ADD FramePocketFiller - Both Sides

                            For Each csCompSegment As CompSegment In RotateCompSegments(aSubs)

                                ' The ID and description carry the orientation, so each side gets
                                ' a separately named part. Only a "Part Type" instruction is
                                ' added, with no component name.
                                Dim oNewPart As New MultilevelBomPart("FramePocketFiller-" & (csCompSegment.Orientation.ToString), 1)
                                oNewPart.Description = "Frame Pocket Filler" & " " & GetPartOrientationDesc(oWindow, csCompSegment.Orientation.ToString, "Frame") & " " & sColorDesc
                                VinylPopulateGeoBomInstructionValues(oWindow, oNewPart, oMb, csCompSegment)
                                oMb.Parts.Add(oNewPart)


                                Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Frame Filler")
                                oNewPart.Instructions.Add(oPartType2InsMP1)

                            Next

                            ' ADD FRAME_SASHRETAINER FOR SLIDING DOOR (ALL SIZES) AND LATITUDE

                            Dim aSubs2() As CompSegment = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(aConfigurations, VinylGetCompSettings_Frame(oWindow, oMb.Name, "FrameSashRetainer"))

                            For Each csCompSegment As CompSegment In RotateCompSegments(aSubs2)

                                Dim oNewPart As New MultilevelBomPart("FrameSashRetainer-" & (csCompSegment.Orientation.ToString), 1)
                                oNewPart.Description = "Frame Sash Retainer" & " " & GetPartOrientationDesc(oWindow, csCompSegment.Orientation.ToString, "Frame") & " " & sColorDesc
                                VinylPopulateGeoBomInstructionValues(oWindow, oNewPart, oMb, csCompSegment)
                                oMb.Parts.Add(oNewPart)

                                Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Sash Retainer")
                                oNewPart.Instructions.Add(oPartType2InsMP1)

                            Next


                        End If
                        '*********************************************************************************************
                        ' SLIDING DOOR ONLY
                        '*********************************************************************************************

                        If sWindowSeries = "Latitude Series" And (sProductType = "DoubleSlidingDoor" Or sProductType = "QuadSlidingDoor") Then

                            ' SLIDING DOOR FORMED OPTION

                            If Not sHinging = "FF" Then

                                ' Latitude double and quad sliding doors with any hinging other
                                ' than "FF" get a sill track on the Sill segment, a pocket filler,
                                ' and a screen track on the Sill segment. "FF" hinging takes the
                                ' fixed-panel branch below instead.
                                aSubs = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(aConfigurations, VinylGetCompSettings_Frame(oWindow, oMb.Name, "FrameSillTrack"))

                                ' ADD FRAME_SILLTRACK FOR SLIDING DOOR ALL SIZES AND LATITUDE
                                ' 64563 is weps unit track. SITL64563FD00

                                For Each csCompSegment As CompSegment In RotateCompSegments(aSubs)

                                    If csCompSegment.Orientation.ToString = "Sill" Then

                                        Dim oNewPart As New MultilevelBomPart("FrameSillTrack-Sill", 1)
                                        oNewPart.Description = "Frame Sill Track" & " " & sColorDesc
                                        VinylPopulateGeoBomInstructionValues(oWindow, oNewPart, oMb, csCompSegment)
                                        oMb.Parts.Add(oNewPart)

                                        Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Sill Track")
                                        oNewPart.Instructions.Add(oPartType2InsMP1)
                                        AddNewPartInstruction(oNewPart, "Component Part Name", "Sill Track")


                                        ' This check reads whatever ID is on the part after the
                                        ' populate and instruction calls. The constructor set it
                                        ' to "FrameSillTrack-Sill", so the swap happens only if
                                        ' those calls replaced it. String.Replace changes every
                                        ' "Beige" in the description to "White".
                                        If oNewPart.ID = "64563" And oNewPart.Description.Contains("Beige") Then
                                            oNewPart.Description = oNewPart.Description.Replace("Beige", "White")
                                        End If

                                    End If

                                Next

                                ' ADD FRAME_POCKETFILLER FOR DOUBLE AND QUAD
                                ' 64523 is pocket filler. SIPF64523TF00

                                Dim aSubs1() As CompSegment = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(aConfigurations, VinylGetCompSettings_Frame(oWindow, oMb.Name, "FramePocketFiller"))

                                ' Despite its name, oPartType2InsMP2 holds the pocket filler part
                                ' made on the current side, if any.
                                Dim oPartType2InsMP2 As MultilevelBomPart = Nothing

                                For Each csCompSegment As CompSegment In RotateCompSegments(aSubs1)

                                    ' A pocket filler is added only for the "Interior Laminate"
                                    ' finish. Quad doors get both LeftSide and RightSide pieces.
                                    ' Double doors get LeftSide when hinging is "FA" or RightSide
                                    ' when hinging is "AF". Example: a double door hinged "AF"
                                    ' with a laminate interior adds only
                                    ' "FramePocketFiller-RightSide".
                                    If csCompSegment.Orientation.ToString = "LeftSide" And sInteriorFinishColor = "Interior Laminate" And (sProductType = "QuadSlidingDoor" Or (sProductType = "DoubleSlidingDoor" And sHinging = "FA")) Then

                                        ' IF INTERIOR LAMINATE AND QUADSLIDING SO SEND JAMB PIECE - LEFT ORIENTATION - DOUBLE SLIDING LEFT HINGE

                                        oPartType2InsMP2 = New MultilevelBomPart("FramePocketFiller-" & (csCompSegment.Orientation.ToString), 1)
                                        oPartType2InsMP2.Description = "Frame Pocket Filler" & " " & GetPartOrientationDesc(oWindow, csCompSegment.Orientation.ToString, "Frame") & " " & sColorDesc
                                        VinylPopulateGeoBomInstructionValues(oWindow, oPartType2InsMP2, oMb, csCompSegment)
                                        oMb.Parts.Add(oPartType2InsMP2)

                                        Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Frame Filler")
                                        oPartType2InsMP2.Instructions.Add(oPartType2InsMP1)

                                        ' As with the sill track, the Beige-to-White swap depends
                                        ' on the part's ID having become exactly "64523" during
                                        ' the preceding calls.
                                        If oPartType2InsMP2.ID = "64523" And oPartType2InsMP2.Description.Contains("Beige") Then
                                            oPartType2InsMP2.Description = oPartType2InsMP2.Description.Replace("Beige", "White")
                                        End If

                                    ElseIf csCompSegment.Orientation.ToString = "RightSide" And sInteriorFinishColor = "Interior Laminate" And (sProductType = "QuadSlidingDoor" Or (sProductType = "DoubleSlidingDoor" And sHinging = "AF")) Then

                                        ' IF INT LAMINATE && QUADSLIDING SO SEND JAMB PIECE - RIGHT ORIENTATION - DOUBLE SLIDING RIGHT HINGE

                                        oPartType2InsMP2 = New MultilevelBomPart("FramePocketFiller-" & (csCompSegment.Orientation.ToString), 1)
                                        oPartType2InsMP2.Description = "Frame Pocket Filler" & " " & GetPartOrientationDesc(oWindow, csCompSegment.Orientation.ToString, "Frame") & " " & sColorDesc
                                        VinylPopulateGeoBomInstructionValues(oWindow, oPartType2InsMP2, oMb, csCompSegment)
                                        oMb.Parts.Add(oPartType2InsMP2)

                                        Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Frame Filler")
                                        oPartType2InsMP2.Instructions.Add(oPartType2InsMP1)

                                        If oPartType2InsMP2.ID = "64523" And oPartType2InsMP2.Description.Contains("Beige") Then
                                            oPartType2InsMP2.Description = oPartType2InsMP2.Description.Replace("Beige", "White")
                                        End If

                                    End If

                                Next

                                ' ADD FRAME_SCREENTRACK FOR STANDARD DOUBLE/QUAD
                                Dim aSubs2() As CompSegment = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(aConfigurations, VinylGetCompSettings_Frame(oWindow, oMb.Name, "FrameScreenTrack"))

                                ' The screen track is built from its own "FrameScreenTrack"
                                ' settings and is added for the Sill segment only.
                                For Each csCompSegment As CompSegment In RotateCompSegments(aSubs2)

                                    If csCompSegment.Orientation.ToString = "Sill" Then

                                        Dim oNewPart As New MultilevelBomPart("FrameScreenTrack-Sill", 1)
                                        oNewPart.Description = "Frame Screen Track" & " " & sColorDesc
                                        VinylPopulateGeoBomInstructionValues(oWindow, oNewPart, oMb, csCompSegment)
                                        oMb.Parts.Add(oNewPart)

                                        Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Screen Track")
                                        oNewPart.Instructions.Add(oPartType2InsMP1)

                                        AddNewPartInstruction(oNewPart, "Component Part Name", "Screen Track")

                                    End If

                                Next


                                ' IF SLIDING DOOR VINYL DIRECT SET - FIXED PANEL CONDITION

                            ElseIf sHinging = "FF" Then

                                ' ADD FRAME_FIXEDPANELFRAMEADAPTER - INTERIOR

                                aSubs = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(aConfigurations, VinylGetCompSettings_Frame(oWindow, oMb.Name, "FixedPanelFrameAdapter"))

                                Dim oFixedPanelFrameAdapterPart As MultilevelBomPart = Nothing

                                For Each csCompSegment As CompSegment In RotateCompSegments(aSubs)

                                    If csCompSegment.Orientation.ToString = "Sill" Then

                                        ' Only the Sill segment produces the adapter. Its fixed ID
                                        ' "FixedPanelFrameAdapter" carries no orientation suffix.
                                        oFixedPanelFrameAdapterPart = New MultilevelBomPart("FixedPanelFrameAdapter", 1)
                                        oFixedPanelFrameAdapterPart.Description = "Frame Adapter" & " " & GetPartOrientationDesc(oWindow, csCompSegment.Orientation.ToString, "Frame") & " " & sColorDesc
                                        VinylPopulateGeoBomInstructionValues(oWindow, oFixedPanelFrameAdapterPart, oMb, csCompSegment)
                                        oMb.Parts.Add(oFixedPanelFrameAdapterPart)

                                        Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Frame Adapter")
                                        oFixedPanelFrameAdapterPart.Instructions.Add(oPartType2InsMP1)

                                    End If

                                Next

                                ' INTERIOR FRAME_FIXEDPANELFRAMEFILLER
                                Dim aSubs1() As CompSegment = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(aConfigurations, VinylGetCompSettings_Frame(oWindow, oMb.Name, "FixedPanelFrameFiller"))

                                Dim oFixedPanelFrameFillerPart As MultilevelBomPart = Nothing

                                For Each csCompSegment As CompSegment In RotateCompSegments(aSubs1)

                                    ' Head, Sill and RightSide each add a filler, so up to three
                                    ' parts share the single ID "FixedPanelFrameFiller". Only
                                    ' their descriptions and populated values tell them apart.
                                    ' LeftSide gets none.
                                    If csCompSegment.Orientation.ToString = "Head" Or csCompSegment.Orientation.ToString = "Sill" Or csCompSegment.Orientation.ToString = "RightSide" Then

                                        oFixedPanelFrameFillerPart = New MultilevelBomPart("FixedPanelFrameFiller", 1)
                                        oFixedPanelFrameFillerPart.Description = "Frame Filler" & " " & GetPartOrientationDesc(oWindow, csCompSegment.Orientation.ToString, "Frame") & " " & sColorDesc
                                        VinylPopulateGeoBomInstructionValues(oWindow, oFixedPanelFrameFillerPart, oMb, csCompSegment)
                                        oMb.Parts.Add(oFixedPanelFrameFillerPart)

                                        Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Frame Filler")
                                        oFixedPanelFrameFillerPart.Instructions.Add(oPartType2InsMP1)

                                    End If

                                Next

                                ' ADD FRAME_SCREENTRACKFRAMEFILLER
                                ' SCRT5182LD01

                                Dim aSubs2() As CompSegment = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(aConfigurations, VinylGetCompSettings_Frame(oWindow, oMb.Name, "ScreenTrackFrameFiller"))

                                Dim oScreenTrackFrameFiller As MultilevelBomPart = Nothing

                                For Each csCompSegment As CompSegment In RotateCompSegments(aSubs2)

                                    ' No orientation filter is applied here: every segment
                                    ' returned with the "ScreenTrackFrameFiller" settings adds a
                                    ' part, and all of them share one ID.
                                    oScreenTrackFrameFiller = New MultilevelBomPart("ScreenTrackFrameFiller", 1)
                                    oScreenTrackFrameFiller.Description = "Frame Screen Track Filler" & " " & GetPartOrientationDesc(oWindow, csCompSegment.Orientation.ToString, "Frame") & " " & sColorDesc
                                    VinylPopulateGeoBomInstructionValues(oWindow, oScreenTrackFrameFiller, oMb, csCompSegment)
                                    oMb.Parts.Add(oScreenTrackFrameFiller)

                                    Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Screen Track Filler")
                                    oScreenTrackFrameFiller.Instructions.Add(oPartType2InsMP1)

                                Next

                            End If

                        End If

                        '*********************************************************************************************'
                        ' START - MAIN SASH 
                        '*********************************************************************************************'

                    Case "Sash", "Sash - Top", "Sash - Bottom", "Sash - Left", "Sash - Right", "Sash - Center", "Sash - Center/Left", "Sash - Center/Right"

                        ' BUILD COMPONENTS
                        ' GET END PRODUCT AND CONFIGURATIONS

                        For Each oSash As AWindow In oWindow.SubUnits.GetByType(SubUnitTypes.Sash)

                            ' In a sash section, only sashes that IsCorrectGlassforSash matches to
                            ' this section name contribute parts. For example, the "Sash - Left"
                            ' section takes parts only from the sash sub-unit paired with that
                            ' name.
                            If IsCorrectGlassforSash(oWindow, oMb.Name, oSash.SubUnitName) = True Then

                                Dim aSashOnly(0) As AWindow
                                aSashOnly(0) = oSash

                                '*********************************************************************************************
                                ' ADD SASH PARTS
                                '*********************************************************************************************

                                ' GET END PRODUCT AND CONFIGURATIONS FROM SASH SUBUNIT
                                Dim aGlass As CompSegment() = CalcComLengthHelpers.GetCompSegments(oSash.glass(0).GlassSegments, oSash.WindowType, oSash.Facing)

                                ' BUILD COMPONENTS FOR SASH
                                Dim aBuiltSashComps() As CompSegment = CalcComLengthHelpers.CalcCompLengths(aGlass, VinylGetCompSettings_Glass(oSash, oMb.Name, "SashPart"))

                                ' Each sash part ID is the result of VinylGetPartIDLookupDesc for
                                ' "SashPart", this orientation and the section, followed by "-"
                                ' and the orientation. The description uses the section name for
                                ' the orientation text.
                                For Each csCompSegment As CompSegment In RotateCompSegments(aBuiltSashComps)

                                    ' CYCLE THROUGH SASH SEGMENTS AND ADD NEW PARTS

                                    Dim oNewPart As New MultilevelBomPart(VinylGetPartIDLookupDesc(oWindow, "SashPart", csCompSegment.Orientation.ToString, oMb.Name) & "-" & (csCompSegment.Orientation.ToString), 1)

                                    oNewPart.Description = "Sash" & " " & GetPartOrientationDesc(oWindow, csCompSegment.Orientation.ToString, oMb.Name) & " " & sColorDesc

                                    VinylPopulateGeoBomInstructionValues(oWindow, oNewPart, oMb, csCompSegment)
                                    oMb.Parts.Add(oNewPart)

                                Next

                                '*********************************************************************************************'
                                ' GLAZING BEAD BOM SECTION
                                '*********************************************************************************************'

                                ' IF SLIDING DOOR, USE GLASS SEGS, IF NOT, SDS

                                If Not oSash.Shape = 1 Then
                                    ' From here on, for any Shape other than 1, aGlass holds the
                                    ' DOSegments outline. The glazing bead, interlock and astragal
                                    ' lengths below are all built from that set.
                                    aGlass = CalcComLengthHelpers.GetCompSegments(oSash.glass(0).DOSegments, oSash.WindowType, oSash.Facing)

                                End If

                                ' IF GLAZING BEAD IS INCLUDED IN THE QUOTE STRUCTURE FRONT END

                                If sGlazingBead <> ("Not Included") Then

                                    ' Sash glazing bead is skipped only when the answer is exactly
                                    ' "Not Included". Every other answer, including an empty one,
                                    ' adds beads.
                                    Dim sGlazingBeadName As String = "Glazing Bead"

                                    ' BUILD COMPONENTS FOR GLAZING BEAD

                                    Dim aBuiltGlazingBeadComps() As CompSegment = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(aGlass, VinylGetCompSettings_Glass(oSash, oMb.Name, "GlazingBead"))

                                    ' CYCLE THROUGH GLAZING BEAD SEGMENTS AND ADD NEW PARTS

                                    For Each csCompSegment As CompSegment In RotateCompSegments(aBuiltGlazingBeadComps)

                                        ' These beads have the same ID pattern and instructions as
                                        ' the frame-section beads, but they come from the sash
                                        ' being processed and land in this sash section.
                                        Dim oNewPart As New MultilevelBomPart("GlazingBead-" & csCompSegment.Orientation.ToString, 1)
                                        oNewPart.Description = sGlazingBeadName & " " & GetPartOrientationDesc(oWindow, csCompSegment.Orientation.ToString, sGlazingBeadName) & " " & sColorDesc
                                        VinylPopulateGeoBomInstructionValues(oWindow, oNewPart, oMb, csCompSegment)
                                        oMb.Parts.Add(oNewPart)

                                        Dim oPartType2Ins As New MultilevelBomInstruction("Part Type", "Glazing Bead")
                                        oNewPart.Instructions.Add(oPartType2Ins)

                                        AddComponentPartsInstructions_GlazingBead(oNewPart, oMb)

                                        ' The "Ship Loose Glazing Bead" flag is added only when
                                        ' the answer is exactly "Included" and
                                        ' CC_IsSubUnitIncludedGlass is true for this sash.
                                        If sGlazingBead = "Included" And CC_IsSubUnitIncludedGlass(oSash) Then
                                            AddNewPartInstruction(oNewPart, "Ship Loose Glazing Bead", "True")
                                        End If

                                    Next

                                End If

                                '*********************************************************************************************'
                                ' INTERLOCKS FOR SLIDING DOOR AND SLIDING DOOR W/FIG CASEMENT
                                '*********************************************************************************************'

                                If sProductType = "DoubleSlidingDoor" Or sProductType = "QuadSlidingDoor" Then

                                    ' ACTIVE BOTH SEND ONE PIECE FOR LEFT SIDE AND THE OTHER RIGHT
                                    ' QUAD SLIDING IS EITHER SASH_LEFT OR SASH_RIGHT INACTIVE (RIGHT PREFERRED)

                                    If (sProductType = "QuadSlidingDoor" And (oMb.Name = "Sash - Left" Or oMb.Name = "Sash - Right")) _
                                      Or (sProductType = "DoubleSlidingDoor" And (((sHinging = "FA" Or sHinging = "FF") And oMb.Name = "Sash - Left") Or (sHinging = "AF" And oMb.Name = "Sash - Right"))) Then

                                        ' ORIENTATION Lengths in DoubleSlidingDoor

                                        Dim aInactiveInterlock() As CompSegment = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(aGlass, VinylGetCompSettings_Glass(oSash, oMb.Name, "SashInterlockInActive"))

                                        ' Inactive interlocks go on quad door outer sashes ("Sash
                                        ' - Left" or "Sash - Right"), and on double doors to the
                                        ' left sash for "FA" or "FF" hinging or the right sash for
                                        ' "AF". Only the edge facing the other panel gets a part.
                                        ' Example: double "FA" gives "Sash - Left" an inactive
                                        ' interlock on its RightSide.
                                        For Each csCompSegment As CompSegment In RotateCompSegments(aInactiveInterlock)

                                            Dim oNewPart As MultilevelBomPart = Nothing

                                            ' A right sash takes its LeftSide segment and a left
                                            ' sash its RightSide segment, so each sash receives
                                            ' exactly one inactive interlock.
                                            If csCompSegment.Orientation.ToString = "LeftSide" And oMb.Name = "Sash - Right" Then

                                                oNewPart = New MultilevelBomPart("SashInterlock-LeftSide", 1)
                                                oNewPart.Description = "Sash Interlock Inactive" & " " & sColorDesc
                                                VinylPopulateGeoBomInstructionValues(oWindow, oNewPart, oMb, csCompSegment)
                                                oMb.Parts.Add(oNewPart)

                                                Dim oPartType3InsMP1 As New MultilevelBomInstruction("Part Type", "Fixed Sash Interlock")
                                                oNewPart.Instructions.Add(oPartType3InsMP1)
                                                AddNewPartInstruction(oNewPart, "Component Part Name", "Fixed Interlock")

                                            ElseIf csCompSegment.Orientation.ToString = "RightSide" And oMb.Name = "Sash - Left" Then

                                                oNewPart = New MultilevelBomPart("SashInterlock-RightSide", 1)
                                                oNewPart.Description = "Sash Interlock Inactive" & " " & sColorDesc
                                                VinylPopulateGeoBomInstructionValues(oWindow, oNewPart, oMb, csCompSegment)
                                                oMb.Parts.Add(oNewPart)

                                                Dim oPartType3InsMP1 As New MultilevelBomInstruction("Part Type", "Fixed Sash Interlock")
                                                oNewPart.Instructions.Add(oPartType3InsMP1)
                                                AddNewPartInstruction(oNewPart, "Component Part Name", "Fixed Interlock")

                                            End If

                                        Next

                                    ElseIf (sProductType = "QuadSlidingDoor" And (oMb.Name = "Sash - Center/Left" Or oMb.Name = "Sash - Center/Right")) _
                                          Or (sProductType = "DoubleSlidingDoor" And ((sHinging = "AF" And oMb.Name = "Sash - Left") Or ((sHinging = "FA" Or sHinging = "FF") And oMb.Name = "Sash - Right"))) Then

                                        ' ORIENTATION Lengths in DoubleSlidingDoor

                                        Dim aActiveInterlock() As CompSegment = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(aGlass, VinylGetCompSettings_Glass(oSash, oMb.Name, "SashInterlockActive"))

                                        ' Active interlocks go on quad door centre sashes, and on
                                        ' double doors to the left sash for "AF" or the right sash
                                        ' for "FA" or "FF". Continuing the "FA" example, "Sash -
                                        ' Right" gets an active interlock on its LeftSide. For a
                                        ' quad, "Sash - Center/Left" gets one on its RightSide and
                                        ' "Sash - Center/Right" on its LeftSide.
                                        For Each csCompSegment As CompSegment In RotateCompSegments(aActiveInterlock)

                                            Dim oNewPart As MultilevelBomPart = Nothing

                                            If csCompSegment.Orientation.ToString = "LeftSide" And (oMb.Name = "Sash - Right" Or oMb.Name = "Sash - Center/Right") Then

                                                oNewPart = New MultilevelBomPart("SashInterlock-LeftSide", 1)
                                                oNewPart.Description = "Sash Interlock Active" & " " & sColorDesc
                                                VinylPopulateGeoBomInstructionValues(oWindow, oNewPart, oMb, csCompSegment)
                                                oMb.Parts.Add(oNewPart)

                                                Dim oPartType3InsMP1 As New MultilevelBomInstruction("Part Type", "Active Sash Interlock")
                                                oNewPart.Instructions.Add(oPartType3InsMP1)

                                                AddNewPartInstruction(oNewPart, "Component Part Name", "Active Interlock")

                                            ElseIf csCompSegment.Orientation.ToString = "RightSide" And (oMb.Name = "Sash - Left" Or oMb.Name = "Sash - Center/Left") Then

                                                oNewPart = New MultilevelBomPart("SashInterlock-RightSide", 1)
                                                oNewPart.Description = "Sash Interlock Active" & " " & sColorDesc
                                                VinylPopulateGeoBomInstructionValues(oWindow, oNewPart, oMb, csCompSegment)
                                                oMb.Parts.Add(oNewPart)

                                                Dim oPartType3InsMP1 As New MultilevelBomInstruction("Part Type", "Active Sash Interlock")
                                                oNewPart.Instructions.Add(oPartType3InsMP1)

                                                AddNewPartInstruction(oNewPart, "Component Part Name", "Active Interlock")

                                            End If

                                        Next

                                    End If

                                    '*********************************************************************************************'
                                    ' QUAD ASTRAGAL
                                    '*********************************************************************************************'

                                    If (sProductType = "QuadSlidingDoor" And oMb.Name = "Sash - Center/Left" And sHinging = "FAAFR") _
                                        Or (sProductType = "QuadSlidingDoor" And oMb.Name = "Sash - Center/Right" And sHinging = "FAAFL") Then

                                        ' ORIENTATION Lengths in Quad Sliding Door
                                        ' 64568 is 7/8 astragal - SIAC64568FD00ALSD. Stain Coated.
                                        ' Loose Astragal = Yes code to be sent. Not ship loose astragal code.

                                        Dim aSegments() As CompSegment = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(aGlass, VinylGetCompSettings_Glass(oSash, oMb.Name, "SashAstragal"))

                                        ' Quad astragal applies only to "Sash - Center/Left" with
                                        ' hinging "FAAFR", or to "Sash - Center/Right" with
                                        ' "FAAFL". In each case, only the edge toward the other
                                        ' centre sash, RightSide or LeftSide, gets the part. That
                                        ' same edge also received the active interlock above.
                                        For Each csCompSegment As CompSegment In RotateCompSegments(aSegments)

                                            If (csCompSegment.Orientation.ToString = "RightSide" And oMb.Name = "Sash - Center/Left") _
                                              Or (csCompSegment.Orientation.ToString = "LeftSide" And oMb.Name = "Sash - Center/Right") Then

                                                ' The astragal ID "SashAstragal-" carries the
                                                ' orientation and may be replaced with
                                                ' "CustomAstragal" below when its cut and part
                                                ' lengths differ.
                                                Dim oNewPart As New MultilevelBomPart("SashAstragal" & "-" & (csCompSegment.Orientation.ToString), 1)
                                                oNewPart.Description = "Sash Astragal" & " " & sColorDesc
                                                VinylPopulateGeoBomInstructionValues(oWindow, oNewPart, oMb, csCompSegment)
                                                oMb.Parts.Add(oNewPart)

                                                Dim oPartType2InsMP1 As New MultilevelBomInstruction("Part Type", "Sash Astragal")
                                                oNewPart.Instructions.Add(oPartType2InsMP1)

                                                ' An exterior coating answer of "Yes" or an interior
                                                ' laminate finish replaces the whole description
                                                ' with "Sash Astragal Pine", which drops the colour
                                                ' suffix.
                                                If sExteriorCoating = "Yes" Or sInteriorFinishColor = "Interior Laminate" Then

                                                    oNewPart.Description = "Sash Astragal Pine"

                                                    ' The "Color" instruction is changed to "Pine" only
                                                    ' for interior laminate, and only if the populate
                                                    ' call created it. Coating alone keeps the populated
                                                    ' colour.
                                                    If Not oNewPart.Instructions("Color") Is Nothing And sInteriorFinishColor = "Interior Laminate" Then


                                                        oNewPart.Instructions("Color").Value = "Pine"

                                                        If sInteriorColorDesc.Contains("Laminate") Then
                                                            ' The interior finish colour is derived from the
                                                            ' answer text. For example, "Oak Laminate" becomes
                                                            ' "Oak Stain" through a plain substring replacement
                                                            ' of "Laminate".
                                                            Dim oNewIns As New MultilevelBomInstruction("Interior Finish Color", Replace(sInteriorColorDesc, "Laminate", "Stain"))
                                                            oNewPart.Instructions.Add(oNewIns)
                                                        End If
                                                    End If

                                                End If

                                                ' Every astragal is marked with "Loose Astragal" set
                                                ' to "Yes", whatever its finish.
                                                Dim oPartType2InsMP5 As New MultilevelBomInstruction("Loose Astragal", "Yes")
                                                oNewPart.Instructions.Add(oPartType2InsMP5)
                                                AddNewPartInstruction(oNewPart, "Component Part Name", "Astragal")

                                                ' In the Latitude series, an astragal whose "Cut
                                                ' Length" differs from its "Part Length" becomes a
                                                ' special-order custom part. Both instructions must
                                                ' exist, and the check reads them as set by the
                                                ' earlier calls.
                                                If sWindowSeries = "Latitude Series" AndAlso (Not oNewPart.Instructions("Cut Length") Is Nothing And Not oNewPart.Instructions("Part Length") Is Nothing) Then
                                                    If Not oNewPart.Instructions("Cut Length").Value = oNewPart.Instructions("Part Length").Value Then
                                                        ' The ID changes to "CustomAstragal", the part is
                                                        ' flagged SpecialOrder, and Value is set to 1. The
                                                        ' part length then takes the cut length, so both
                                                        ' instructions agree afterwards.
                                                        oNewPart.ID = "CustomAstragal"
                                                        oNewPart.SpecialOrder = True
                                                        oNewPart.Value = 1


                                                        If Not oNewPart.Instructions("Part Length") Is Nothing And Not oNewPart.Instructions("Cut Length") Is Nothing Then
                                                            oNewPart.Instructions("Part Length").Value = oNewPart.Instructions("Cut Length").Value
                                                        End If
                                                        ' The fractional-inch pair is copied separately and
                                                        ' only when both of its instructions exist. If
                                                        ' either is missing, the fractional part length
                                                        ' keeps its previous value.
                                                        If Not oNewPart.Instructions("Part Length (Fractional Inches)") Is Nothing And Not oNewPart.Instructions("Cut Length (Fractional Inches)") Is Nothing Then
                                                            oNewPart.Instructions("Part Length (Fractional Inches)").Value = oNewPart.Instructions("Cut Length (Fractional Inches)").Value
                                                        End If
                                                    End If
                                                End If

                                            End If

                                        Next

                                    End If
                                End If
                            End If
                        Next

                End Select
            Next
        End If
    End Sub


#End Region


End Class
