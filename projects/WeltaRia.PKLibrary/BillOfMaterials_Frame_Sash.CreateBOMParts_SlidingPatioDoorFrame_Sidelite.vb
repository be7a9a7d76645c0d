' Builds the frame bill of materials for the sidelite of a sliding patio door and adds every part
' to oAssembly. The parts are wood jambs, extension-jamb buildups and stops, a fiberglass door
' sill, and series-specific aluminum cladding or extrusions, created through
' CreatePartsWithDimensions or CreatePartByLookup. Question answers and species and color
' instructions are read first, then each part is preceded by a run of instructions on a single
' bomInstList that is passed to every creation call. Only the window that is first in oPK.Windows
' also gets the sill trim nosing, with a cut length found by walking right across mullions, plus
' the sill end and corner keys. A final pass gives every part still lacking a Cut Length its
' geometry from the frame segments, resizes head and sill parts for three-wide units, and sorts
' the parts.
Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Adds the sidelite frame parts for oWindow to oAssembly and returns nothing. FrameSegments is
    ''' used only in the final pass, to derive lengths for parts that have no Cut Length by then.
    ''' Two-wide and four-wide units return before anything is written, and so does a unit whose
    ''' Hinging answer is "AFA". Both exits come before
    ''' AddSpeciesFinishAssemblyInstructions_Frames_All, so in those cases this method adds no part
    ''' or instruction to oAssembly.
    ''' </summary>
    Private Sub CreateBOMParts_SlidingPatioDoorFrame_Sidelite(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom, ByVal FrameSegments() As CompSegment)
        Dim bIsOneWide As Boolean = CSSharedFunctions.CC_IsOneWide(oWindow)
        Dim bIsTwoWide As Boolean = CSSharedFunctions.CC_IsTwoWide(oWindow)
        Dim bIsThreeWide As Boolean = CSSharedFunctions.CC_IsThreeWide(oWindow)
        Dim bIsFourWide As Boolean = CSSharedFunctions.CC_IsFourWide(oWindow)

        ' Two-wide and four-wide layouts leave before any question lookup, so none of the parts
        ' below are created for them; only three-wide units get the delivery sequence and the
        ' head/sill resize further down.
        If bIsTwoWide = True Or bIsFourWide = True Then Exit Sub

        Dim oPK As WeltaRia.VSACommon
        Dim bIsCladProfile As Boolean
        Dim sReturnValue As String

        ' oPK supplies the Windows list that decides which window owns the shared sill parts, the
        ' wrapping question groups used for overall widths, and the context for every offsets
        ' lookup.
        oPK = oWindow.ParentCommon
        Dim sSeriesName As String
        sSeriesName = oWindow.SeriesName.ToString

        ' sReturnValue is set to an empty string before each lookup, so every call receives it
        ' empty rather than holding the previous answer.
        sReturnValue = ""
        ' Unit questions are read from oWindow itself, while the casing and horn questions below
        ' are read from oWindow.ParentWrapping.
        Dim sUnitInteriorExterior As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, sReturnValue)
        sReturnValue = ""
        Dim sUnitFrameThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness", True, sReturnValue)

        ' The frame product sequence code is used only by the end-key and corner-key lookups in
        ' the first-window block.
        Dim strFrameProductSequence As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)
        sReturnValue = ""
        ' Extended Horns and its custom size drive both the horn instructions on the sill and the
        ' horn length added at each sill end; "No" or an empty answer means no horns.
        Dim sExtendedHornsWindow1 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Extended Horns", True, sReturnValue)
        sReturnValue = ""
        Dim sExtendedHornsSizeWindow1 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Custom Extended Horns Size", True, sReturnValue)
        sReturnValue = ""
        ' Clad profile counts as true only when the answer is exactly "Yes"; any other value,
        ' including empty, is false, and then only the series decides the sill offset.
        bIsCladProfile = CBool(CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile", True, sReturnValue) = "Yes")
        sReturnValue = ""
        ' The exterior casing answer matters only for Heritage Series, where "No Casing" fixes the
        ' jamb allowance on the sill at 1.125.
        Dim sExtCasingLookup As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, sReturnValue)

        ' The "AFA" exit follows the lookups but still precedes every instruction and part write,
        ' so an AFA unit produces nothing from this method.
        If sUnitInteriorExterior = "AFA" Then Exit Sub

        ' Width of the first sub-unit of type Unit; the loop leaves after one item, so later
        ' sub-units are ignored. With no such sub-unit the width stays 0, and the three-wide
        ' head/sill length at the end becomes 0 * 2 - 1/2 = -0.5.
        Dim sglThirdWindowWidth As Single = 0.0
        Dim oUnit3 As WeltaRia.Window
        For Each oUnit3 In oWindow.SubUnits.GetByType(WeltaRia.SubUnitTypes.Unit)
            sglThirdWindowWidth = oUnit3.Width
            Exit For
        Next

        Dim sPartProfile As String
        sPartProfile = ""
        Dim sngWindowWidth As Single = oWindow.Width
        Dim sngWindowHeight As Single = oWindow.Height

        ' Runs before Frame Species, Interior Species, Exterior Species and Exterior Frame Color
        ' are read back from oAssembly.Instructions just below.
        AddSpeciesFinishAssemblyInstructions_Frames_All(oWindow, oAssembly)

        ' One instruction list is created here and handed to every part-creation call; it is never
        ' re-created in this method, so each block adds its entries onto whatever state the
        ' previous call left in the list.
        Dim bomInstList As TormeVex.MultilevelBomInstructionList
        bomInstList = New TormeVex.MultilevelBomInstructionList

        ' These species strings are copied onto the instruction list of each wood part; the
        ' extension jambs and stops replace Exterior Species with "-", and the blindstops replace
        ' Interior Species with "-".
        Dim sFrameSpecies As String = GetInstructionValues(oAssembly.Instructions("Frame Species"))
        Dim sInteriorSpecies As String = GetInstructionValues(oAssembly.Instructions("Interior Species"))
        Dim sExteriorSpecies As String = GetInstructionValues(oAssembly.Instructions("Exterior Species"))
        Dim sExteriorFrameColor As String = GetInstructionValues(oAssembly.Instructions("Exterior Frame Color"))
        Dim ThreeWide As Boolean = bIsThreeWide

        Dim oExteriorFrameColor As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim oInteriorFrameColor As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        ' Color info is fetched separately for the exterior and interior frame faces; the exterior
        ' one also supplies the code, abbreviation and QA values placed on the aluminum parts.
        oExteriorFrameColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)
        oInteriorFrameColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)

        Dim sExteriorFrameColorCode As String = oExteriorFrameColor.ColorCode
        Dim sExteriorFrameColorAbbrev As String = oExteriorFrameColor.ColorAbbreviation
        Dim sExteriorFrameColor_QA As String = oExteriorFrameColor.Color_QA
        Dim sInteriorFrameColor As String = oInteriorFrameColor.ColorFinish
        Dim sExteriorFrameFinish As String = oExteriorFrameColor.ColorFinish

        ' Default colors: extension jambs and interior stops use the interior frame color,
        ' blindstops use the Exterior Frame Color instruction, and the wood jambs use the interior
        ' color.
        Dim sInteriorJambExtensionColor As String = sInteriorFrameColor
        Dim sBlindstopColor As String = sExteriorFrameColor
        Dim sInteriorBlindstopProfileColor As String = sInteriorFrameColor

        ' Heritage Series with a non-empty exterior finish gets two-tone jambs: an interior color
        ' "White" and an exterior finish "Bronze" give the jamb color "White/Bronze", and the
        ' blindstop takes "Bronze" alone. Other series, or an empty finish, keep the defaults.
        If sSeriesName = "Heritage Series" And sExteriorFrameFinish <> "" Then
            sInteriorBlindstopProfileColor = sInteriorBlindstopProfileColor & "/" & sExteriorFrameFinish
            sBlindstopColor = sExteriorFrameFinish
        End If

        Dim interiorSpecies As String = sInteriorSpecies
        If (sInteriorSpecies.Contains("Fir") = True) Or (sInteriorSpecies.Contains("Pine") = True) Or (sInteriorSpecies = "Oak") Then
            interiorSpecies = "Oak"
        Else
            interiorSpecies = sInteriorSpecies
        End If

        ' Each wood part follows the same steps: look up the profile for a part name, fetch its
        ' offsets for an orientation key, load the instructions, then create the part. The head
        ' jamb takes HeadT as its thickness.
        sPartProfile = GetPartProfile_Frame_SlidingPatioDoor_Sidelite(oWindow, "Frame Head Jamb")
        Dim hdrFrame As CompSettings
        hdrFrame = GetOffsets_Frame_SlidingPatioDoor_Sidelite(oPK, "Head", sPartProfile)

        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Wood Part"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Frame Species", sFrameSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Interior Species", sInteriorSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Exterior Species", sExteriorSpecies))
        ' The head and side jambs use sInteriorBlindstopProfileColor, which is the two-tone value
        ' for Heritage Series and the plain interior color otherwise.
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color", sInteriorBlindstopProfileColor))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
        ' The offsets are passed in sill, left, head, right order, followed by the head and sill
        ' end-joint types from the same CompSettings; the name just before oWindow is the part
        ' category.
        CreatePartsWithDimensions("Frame Head Jamb Sidelite", sPartProfile, "Head", hdrFrame.HeadT, hdrFrame.SillO, hdrFrame.LeftSideO, hdrFrame.HeadO, hdrFrame.RightSideO, hdrFrame.RectHead.ToString, hdrFrame.RectSill.ToString, "Head Jamb", oWindow, oAssembly, bomInstList)

        ' One profile lookup and one offsets lookup keyed "LeftSide" serve both side jambs; the
        ' left jamb takes LeftSideT and the right jamb below takes RightSideT from the same
        ' settings.
        sPartProfile = GetPartProfile_Frame_SlidingPatioDoor_Sidelite(oWindow, "Frame Side Jamb")
        Dim leftFrame As CompSettings
        leftFrame = GetOffsets_Frame_SlidingPatioDoor_Sidelite(oPK, "LeftSide", sPartProfile)

        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Wood Part"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Frame Species", sFrameSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Interior Species", sInteriorSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Exterior Species", sExteriorSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color", sInteriorBlindstopProfileColor))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
        CreatePartsWithDimensions("Frame Left Side Jamb Sidelite", sPartProfile, "LeftSide", leftFrame.LeftSideT, leftFrame.SillO, leftFrame.LeftSideO, leftFrame.HeadO, leftFrame.RightSideO, leftFrame.RectHead.ToString, leftFrame.RectSill.ToString, "Side Jamb", oWindow, oAssembly, bomInstList)

        ' The right side jamb gets the same instructions and offsets as the left and differs only
        ' in its part name, the "RightSide" orientation and the RightSideT thickness.
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Wood Part"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Frame Species", sFrameSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Interior Species", sInteriorSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Exterior Species", sExteriorSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color", sInteriorBlindstopProfileColor))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
        CreatePartsWithDimensions("Frame Right Side Jamb Sidelite", sPartProfile, "RightSide", leftFrame.RightSideT, leftFrame.SillO, leftFrame.LeftSideO, leftFrame.HeadO, leftFrame.RightSideO, leftFrame.RectHead.ToString, leftFrame.RectSill.ToString, "Side Jamb", oWindow, oAssembly, bomInstList)

        ' Extension jamb buildups are interior-only, so their Exterior Species is "-" and their
        ' color is the interior jamb extension color. The two Component Part Name entries group
        ' the four pieces into one complete set.
        sPartProfile = GetPartProfile_Frame_SlidingPatioDoor_Sidelite(oWindow, "Frame Head Extension Jamb Buildup")
        Dim hdrFrameBuildup As CompSettings
        hdrFrameBuildup = GetOffsets_Frame_SlidingPatioDoor_Sidelite(oPK, "Head", sPartProfile)

        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Wood Part"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Frame Species", sFrameSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Interior Species", sInteriorSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Exterior Species", "-"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color", sInteriorJambExtensionColor))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Component Part Name", "Extension Jamb Base-Complete Set"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Component Part Name 2", "Extension Jamb Base-Head"))
        CreatePartsWithDimensions("Frame Head Extension Jamb Buildup Sidelite", sPartProfile, "Head", hdrFrameBuildup.HeadT, hdrFrameBuildup.SillO, hdrFrameBuildup.LeftSideO, hdrFrameBuildup.HeadO, hdrFrameBuildup.RightSideO, hdrFrameBuildup.RectHead.ToString, hdrFrameBuildup.RectSill.ToString, "Head Extension Jamb Buildup", oWindow, oAssembly, bomInstList)

        ' The sill buildup uses the "Sill" offsets with SillT; its category is "Extension Jamb
        ' Buildup", the same as the side pieces, not a sill-specific one.
        sPartProfile = GetPartProfile_Frame_SlidingPatioDoor_Sidelite(oWindow, "Frame Sill Extension Jamb Buildup")
        Dim sillFrameBuildup As CompSettings
        sillFrameBuildup = GetOffsets_Frame_SlidingPatioDoor_Sidelite(oPK, "Sill", sPartProfile)

        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Wood Part"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Frame Species", sFrameSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Interior Species", sInteriorSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Exterior Species", "-"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color", sInteriorJambExtensionColor))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Component Part Name", "Extension Jamb Base-Complete Set"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Component Part Name 2", "Extension Jamb Base-Sill"))
        CreatePartsWithDimensions("Frame Sill Extension Jamb Buildup Sidelite", sPartProfile, "Sill", sillFrameBuildup.SillT, sillFrameBuildup.SillO, sillFrameBuildup.LeftSideO, sillFrameBuildup.HeadO, sillFrameBuildup.RightSideO, sillFrameBuildup.RectHead.ToString, sillFrameBuildup.RectSill.ToString, "Extension Jamb Buildup", oWindow, oAssembly, bomInstList)

        ' As with the jambs, the side buildup offsets are fetched once under "LeftSide" and reused
        ' for the right piece with RightSideT.
        sPartProfile = GetPartProfile_Frame_SlidingPatioDoor_Sidelite(oWindow, "Frame Side Extension Jamb Buildup")
        Dim leftFrameBuildup As CompSettings
        leftFrameBuildup = GetOffsets_Frame_SlidingPatioDoor_Sidelite(oPK, "LeftSide", sPartProfile)

        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Wood Part"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Frame Species", sFrameSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Interior Species", sInteriorSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Exterior Species", "-"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color", sInteriorJambExtensionColor))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Component Part Name", "Extension Jamb Base-Complete Set"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Component Part Name 2", "Extension Jamb Base-Left"))
        CreatePartsWithDimensions("Frame Left Side Extension Jamb Buildup Sidelite", sPartProfile, "LeftSide", leftFrameBuildup.LeftSideT, leftFrameBuildup.SillO, leftFrameBuildup.LeftSideO, leftFrameBuildup.HeadO, leftFrameBuildup.RightSideO, leftFrameBuildup.RectHead.ToString, leftFrameBuildup.RectSill.ToString, "Extension Jamb Buildup", oWindow, oAssembly, bomInstList)

        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Wood Part"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Frame Species", sFrameSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Interior Species", sInteriorSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Exterior Species", "-"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color", sInteriorJambExtensionColor))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Component Part Name", "Extension Jamb Base-Complete Set"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Component Part Name 2", "Extension Jamb Base-Right"))
        CreatePartsWithDimensions("Frame Right Side Extension Jamb Buildup Sidelite", sPartProfile, "RightSide", leftFrameBuildup.RightSideT, leftFrameBuildup.SillO, leftFrameBuildup.LeftSideO, leftFrameBuildup.HeadO, leftFrameBuildup.RightSideO, leftFrameBuildup.RectHead.ToString, leftFrameBuildup.RectSill.ToString, "Extension Jamb Buildup", oWindow, oAssembly, bomInstList)

        ' Interior stops follow the extension-jamb pattern, with interior species and color,
        ' grouped under "Interior Stop-Complete Set".
        sPartProfile = GetPartProfile_Frame_SlidingPatioDoor_Sidelite(oWindow, "Frame Head Stop Interior")
        Dim hdrFrameInteriorStop As CompSettings
        hdrFrameInteriorStop = GetOffsets_Frame_SlidingPatioDoor_Sidelite(oPK, "Head", sPartProfile)

        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Wood Part"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Frame Species", sFrameSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Interior Species", sInteriorSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Exterior Species", "-"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color", sInteriorJambExtensionColor))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Component Part Name", "Interior Stop-Complete Set"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Component Part Name 2", "Interior Stop-Head"))
        CreatePartsWithDimensions("Frame Head Stop Interior Sidelite", sPartProfile, "Head", hdrFrameInteriorStop.HeadT, hdrFrameInteriorStop.SillO, hdrFrameInteriorStop.LeftSideO, hdrFrameInteriorStop.HeadO, hdrFrameInteriorStop.RightSideO, hdrFrameInteriorStop.RectHead.ToString, hdrFrameInteriorStop.RectSill.ToString, "Interior Stop", oWindow, oAssembly, bomInstList)

        ' The sill interior stop gets no Component Part Name entries, unlike the head and side
        ' stops.
        sPartProfile = GetPartProfile_Frame_SlidingPatioDoor_Sidelite(oWindow, "Frame Sill Stop Interior")
        Dim sillFrameInteriorStop As CompSettings
        sillFrameInteriorStop = GetOffsets_Frame_SlidingPatioDoor_Sidelite(oPK, "Sill", sPartProfile)

        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Wood Part"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Frame Species", sFrameSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Interior Species", sInteriorSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Exterior Species", "-"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color", sInteriorJambExtensionColor))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
        CreatePartsWithDimensions("Frame Sill Stop Interior Sidelite", sPartProfile, "Sill", sillFrameInteriorStop.SillT, sillFrameInteriorStop.SillO, sillFrameInteriorStop.LeftSideO, sillFrameInteriorStop.HeadO, sillFrameInteriorStop.RightSideO, sillFrameInteriorStop.RectHead.ToString, sillFrameInteriorStop.RectSill.ToString, "Interior Stop", oWindow, oAssembly, bomInstList)

        ' A second sill interior stop with the same part name is created from the fixed profile
        ' "1076", with offsets fetched afresh for that profile, so two sill stop parts are added.
        sPartProfile = "1076"
        sillFrameInteriorStop = GetOffsets_Frame_SlidingPatioDoor_Sidelite(oPK, "Sill", sPartProfile)

        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Wood Part"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Frame Species", sFrameSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Interior Species", sInteriorSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Exterior Species", "-"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color", sInteriorJambExtensionColor))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
        CreatePartsWithDimensions("Frame Sill Stop Interior Sidelite", sPartProfile, "Sill", sillFrameInteriorStop.SillT, sillFrameInteriorStop.SillO, sillFrameInteriorStop.LeftSideO, sillFrameInteriorStop.HeadO, sillFrameInteriorStop.RightSideO, sillFrameInteriorStop.RectHead.ToString, sillFrameInteriorStop.RectSill.ToString, "Interior Stop", oWindow, oAssembly, bomInstList)

        ' The side interior stops share one offsets lookup under "LeftSide" for both the left and
        ' right pieces.
        sPartProfile = GetPartProfile_Frame_SlidingPatioDoor_Sidelite(oWindow, "Frame Side Stop Interior")
        Dim leftFrameInteriorStop As CompSettings
        leftFrameInteriorStop = GetOffsets_Frame_SlidingPatioDoor_Sidelite(oPK, "LeftSide", sPartProfile)

        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Wood Part"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Frame Species", sFrameSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Interior Species", sInteriorSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Exterior Species", "-"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color", sInteriorJambExtensionColor))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Component Part Name", "Interior Stop-Complete Set"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Component Part Name 2", "Interior Stop-Left"))
        CreatePartsWithDimensions("Frame Left Side Stop Interior Sidelite", sPartProfile, "LeftSide", leftFrameInteriorStop.LeftSideT, leftFrameInteriorStop.SillO, leftFrameInteriorStop.LeftSideO, leftFrameInteriorStop.HeadO, leftFrameInteriorStop.RightSideO, leftFrameInteriorStop.RectHead.ToString, leftFrameInteriorStop.RectSill.ToString, "Interior Stop", oWindow, oAssembly, bomInstList)

        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Wood Part"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Frame Species", sFrameSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Interior Species", sInteriorSpecies))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Exterior Species", "-"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color", sInteriorJambExtensionColor))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Component Part Name", "Interior Stop-Complete Set"))
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Component Part Name 2", "Interior Stop-Right"))
        CreatePartsWithDimensions("Frame Right Side Stop Interior Sidelite", sPartProfile, "RightSide", leftFrameInteriorStop.RightSideT, leftFrameInteriorStop.SillO, leftFrameInteriorStop.LeftSideO, leftFrameInteriorStop.HeadO, leftFrameInteriorStop.RightSideO, leftFrameInteriorStop.RectHead.ToString, leftFrameInteriorStop.RectSill.ToString, "Interior Stop", oWindow, oAssembly, bomInstList)

        ' Exterior stops (blindstops) are created only for Heritage and Classic series. They carry
        ' the exterior species with Interior Species "-" and use sBlindstopColor, which for
        ' Heritage may be the exterior finish.
        If (sSeriesName = "Heritage Series") Or (sSeriesName = "Classic Series") Then

            sPartProfile = GetPartProfile_Frame_SlidingPatioDoor_Sidelite(oWindow, "Frame Head Stop Exterior")
            Dim hdrFrameExteriorStop As CompSettings
            hdrFrameExteriorStop = GetOffsets_Frame_SlidingPatioDoor_Sidelite(oPK, "Head", sPartProfile)

            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Wood Part"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Frame Species", sFrameSpecies))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Interior Species", "-"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Exterior Species", sExteriorSpecies))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color", sBlindstopColor))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Component Part Name", "Blindstop-Complete Set"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Component Part Name 2", "Blindstop-Head"))
            CreatePartsWithDimensions("Frame Head Stop Exterior Sidelite", sPartProfile, "Head", hdrFrameExteriorStop.HeadT, hdrFrameExteriorStop.SillO, hdrFrameExteriorStop.LeftSideO, hdrFrameExteriorStop.HeadO, hdrFrameExteriorStop.RightSideO, hdrFrameExteriorStop.RectHead.ToString, hdrFrameExteriorStop.RectSill.ToString, "Exterior Stop", oWindow, oAssembly, bomInstList)

            ' The left and right blindstops share the offsets fetched once under "LeftSide", each
            ' taking its own side thickness.
            sPartProfile = GetPartProfile_Frame_SlidingPatioDoor_Sidelite(oWindow, "Frame Side Stop Exterior")
            Dim leftFrameExteriorStop As CompSettings
            leftFrameExteriorStop = GetOffsets_Frame_SlidingPatioDoor_Sidelite(oPK, "LeftSide", sPartProfile)

            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Wood Part"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Frame Species", sFrameSpecies))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Interior Species", "-"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Exterior Species", sExteriorSpecies))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color", sBlindstopColor))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Component Part Name", "Blindstop-Complete Set"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Component Part Name 2", "Blindstop-Left"))
            CreatePartsWithDimensions("Frame Left Side Stop Exterior Sidelite", sPartProfile, "LeftSide", leftFrameExteriorStop.LeftSideT, leftFrameExteriorStop.SillO, leftFrameExteriorStop.LeftSideO, leftFrameExteriorStop.HeadO, leftFrameExteriorStop.RightSideO, leftFrameExteriorStop.RectHead.ToString, leftFrameExteriorStop.RectSill.ToString, "Exterior Stop", oWindow, oAssembly, bomInstList)

            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Wood Part"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Frame Species", sFrameSpecies))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Interior Species", "-"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Exterior Species", sExteriorSpecies))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color", sBlindstopColor))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Component Part Name", "Blindstop-Complete Set"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Component Part Name 2", "Blindstop-Right"))
            CreatePartsWithDimensions("Frame Right Side Stop Exterior Sidelite", sPartProfile, "RightSide", leftFrameExteriorStop.RightSideT, leftFrameExteriorStop.SillO, leftFrameExteriorStop.LeftSideO, leftFrameExteriorStop.HeadO, leftFrameExteriorStop.RightSideO, leftFrameExteriorStop.RectHead.ToString, leftFrameExteriorStop.RectSill.ToString, "Exterior Stop", oWindow, oAssembly, bomInstList)

        End If

        'Door Sill
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Fiberglass Component"))
        ' The door sill is created for every window that reaches this point, before the
        ' first-window check. It uses the fixed profile B1709, thickness 0.75, and -1.0625 offsets
        ' on the left and right.
        bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Sill"))
        CreatePartsWithDimensions("Door Sill", "B1709", "Sill", 0.75F, 0.0#, -1.0625F, 0.0#, -1.0625F, "LapSideThrough", "LapSideThrough", "Door Sill", oWindow, oAssembly, bomInstList)

        ' This is a reference comparison: only the window that is the first entry of oPK.Windows
        ' adds the sill trim nosing, its length and the sill keys, so those parts appear once
        ' however many windows share the parent.
        If (oWindow Is oPK.Windows(0)) Then

            ' Parent Assembly and Part Class are added again here for the sill trim nosing; the
            ' horn entries below go onto the same list before that call.
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Sill"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))

            'Extended Horns
            If (sExtendedHornsWindow1 <> "No") And (sExtendedHornsWindow1 <> "") Then
                ' The custom horn size is added only when Extended Horns itself is set, so a
                ' custom size on its own places no instruction.
                bomInstList.Add(New TormeVex.MultilevelBomInstruction("Extended Horns", sExtendedHornsWindow1))

                If (sExtendedHornsSizeWindow1 <> "") Then

                    bomInstList.Add(New TormeVex.MultilevelBomInstruction("Custom Extended Horns Size", sExtendedHornsSizeWindow1))

                End If
            End If

            ' The sill trim profile is B1701 by default and B1712 when the frame thickness answer
            ' is exactly 2 1/4 followed by a double-quote character.
            sPartProfile = "B1701"
            If sUnitFrameThickness = "2 1/4""" Then
                sPartProfile = "B1712"
            End If

            ' sglSillOffset is subtracted from each sill end allowance below. It is 1/32 for
            ' Classic, Ultra and VistaLuxe series or any clad profile, and 0 otherwise.
            Dim sglSillOffset As Single
            sglSillOffset = 0

            If (sSeriesName = "Classic Series") Or (sSeriesName = "Ultra Series") Or (sSeriesName = "VistaLuxe Collection") Or (bIsCladProfile = True) Then
                sglSillOffset = 1 / 32
            End If


            ' The nosing's length from this call is not final. A computed Cut Length is attached
            ' to it after the length calculation below, and parts with a Cut Length skip the
            ' geometry pass at the end.
            CreatePartsWithDimensions("Sill Trim Nosing", sPartProfile, "Sill", 0.375F, 0.0#, 0.0#, 0.0#, 0.0#, "LapSillThrough", "LapHeadThrough", "Sill Trim Nosing", oWindow, oAssembly, bomInstList)
            Dim mullGroup As MullHelpers.SubMullGroup
            ' The sub-mull group comes from the first window of the parent, which inside this
            ' block is oWindow itself.
            mullGroup = MullHelpers.GetSMGFromWindow(oPK.Windows(0))

            Dim oMull As WeltaRia.Mull
            Dim bHasCenterMull As Boolean = False

            ' A center mull means any prehung meeting-rail mull that is horizontal and starts at Y
            ' 0; it only decides whether the horn description naming the units is added.
            For Each oMull In mullGroup.Mulls
                If oMull.MullType = MullTypes.Meeting_Rail_Prehung And oMull.StartY = 0 And oMull.MullOrientation = MullOrientations.Horizontal Then
                    bHasCenterMull = True
                End If
            Next

            ' Both widths start as the window width. A visible, positive answer in the wrapping's
            ' Overall Dimensions group replaces each one, and if a question appears more than once
            ' the last match wins.
            Dim sngWidth As New Single
            Dim sngFrameWidth As New Single
            sngWidth = oWindow.Width
            sngFrameWidth = oWindow.Width

            Dim oQuestionGroup As WeltaRia.QuestionGroup
            Dim oQuestion As WeltaRia.Question

            For Each oQuestionGroup In oPK.WrappingQuestionGroups
                If (oQuestionGroup.Name = "Overall Dimensions") Then
                    For Each oQuestion In oQuestionGroup.Questions
                        If (oQuestion.BackendName = "Overall Unit Dimension Width") And (oQuestion.CurrentFloatValue > 0) And (oQuestion.Visible = True) Then
                            sngWidth = oQuestion.CurrentFloatValue
                        ElseIf (oQuestion.BackendName = "Overall Frame Width") And (oQuestion.CurrentFloatValue > 0) And (oQuestion.Visible = True) Then
                            sngFrameWidth = oQuestion.CurrentFloatValue
                        End If
                    Next
                End If
            Next

            Dim sWIDs_Window1 As String
            sWIDs_Window1 = ""
            ' Label of the first unit in the mull group, or empty when that entry is Nothing.
            If mullGroup.WIDs(0) Is Nothing = False Then
                sWIDs_Window1 = mullGroup.WIDs(0).VisualIndicator
            End If

            ' Label of the far-right unit: the last unit in the group whose StartY is 0 and whose
            ' EndX equals the frame width exactly, as a Single comparison; empty if none matches.
            Dim sWIDs_Window3 As String
            sWIDs_Window3 = ""
            Dim oAWindow As WeltaRia.AWindow
            For Each oAWindow In mullGroup.WIDs
                If (oAWindow.StartY = 0) And (oAWindow.EndX = sngFrameWidth) Then
                    sWIDs_Window3 = oAWindow.VisualIndicator
                End If
            Next

            ' The description pairs the first and far-right labels, for labels A and C reading
            ' "Extend Horns on Units A and C"; it is added only with both a center mull and horns
            ' selected.
            If (bHasCenterMull = True) And (sExtendedHornsWindow1 <> "No") And (sExtendedHornsWindow1 <> "") Then
                AddNewAssembyInstruction(oAssembly, "Extended Horns Description", "Extend Horns on Units " & sWIDs_Window1 & " and " & sWIDs_Window3)
            End If

            ' The jamb allowance per end is half the difference between overall unit width and
            ' frame width: 75.5 and 73.25 give (75.5 - 73.25) / 2 = 1.125. With no overriding
            ' answers both widths equal the window width and the allowance is 0.
            Dim sngJamb As New Single
            sngJamb = ((sngWidth - sngFrameWidth) / 2)

            ' Heritage Series without exterior casing always uses 1.125, whatever the width
            ' difference.
            If (sSeriesName = "Heritage Series") And (sExtCasingLookup = "No Casing") Then
                sngJamb = 1.125
            End If

            Dim sngHornSize As New Single
            sngHornSize = 0

            ' The horn size per end is 6 for the fixed "6 on Each Side" option. A custom size
            ' containing a double quote then overrides it: the quote is stripped and the rest is
            ' converted to a decimal rounded to the nearest 1/64. A custom size without a quote
            ' leaves the value unchanged.
            If (sExtendedHornsWindow1 <> "No") And (sExtendedHornsWindow1 <> "") Then
                If (sExtendedHornsWindow1 = "6"" on Each Side") Then
                    sngHornSize = 6
                End If

                If (sExtendedHornsSizeWindow1 <> "") Then
                    If (sExtendedHornsSizeWindow1.Contains(ChrW(34))) Then
                        Dim sHornSize As String = sExtendedHornsSizeWindow1.Replace(ChrW(34), "")
                        sngHornSize = TormeVex.GeneralMath.ConvertFractionToDecimal(sHornSize, 1 / 64, TormeVex.GeneralMath.RoundDirection.Nearest)
                    End If
                End If
            End If

            Dim sngCornerDeduct1 As New Single
            Dim sngCornerDeduct3 As New Single
            sngCornerDeduct1 = 0.0
            sngCornerDeduct3 = 0.0

            ' Sill end allowances apply only at the outer edges: the left one when this window
            ' starts at X 0, the right one when the last window in oPK.Windows ends exactly at the
            ' frame width. With jamb 1.125, horn 6 and offset 1/32, each end gets 1.125 + 6 -
            ' 0.03125 = 7.09375.
            If oPK.Windows(oPK.Windows.Count - 1) Is Nothing = False Then

                If (oWindow.StartX = 0) Then
                    ' With no jamb, no horns and a 1/32 offset this adds -0.03125, so the sill
                    ' comes out slightly shorter than the spanned widths.
                    sngCornerDeduct1 = sngCornerDeduct1 + sngJamb + sngHornSize - sglSillOffset
                End If

                If (oPK.Windows(oPK.Windows.Count - 1).EndX = sngFrameWidth) Then
                    sngCornerDeduct3 = sngCornerDeduct3 + sngJamb + sngHornSize - sglSillOffset
                End If
            End If

            ' The sill runs from this window across its right-hand neighbours, starting from the
            ' window width plus both end allowances. With 7.09375 at each end, a 36 window, a 0.5
            ' mullion and a second 36 window, it gives 36 + 7.09375 + 7.09375 + 0.5 + 36 =
            ' 86.6875.
            Dim sngSillLength As New Single
            sngSillLength = oWindow.Width + sngCornerDeduct1 + sngCornerDeduct3

            ' Each step adds a right mull only when its type is Mullion, then the width of the
            ' first window to its right. Stepping stops at the first missing mull, non-Mullion
            ' mull or missing window, and after four steps at most.
            If (oWindow.RightMull Is Nothing = False) Then
                If (oWindow.RightMull.MullType = MullTypes.Mullion) Then

                    sngSillLength = sngSillLength + oWindow.RightMull.Width

                    Dim oAWindow1 As WeltaRia.AWindow
                    If oWindow.RightMull.RightWindows(0) Is Nothing = False Then
                        oAWindow1 = oWindow.RightMull.RightWindows(0)
                        sngSillLength = sngSillLength + oAWindow1.Width

                        If (oAWindow1.RightMull Is Nothing = False) Then
                            If (oAWindow1.RightMull.MullType = MullTypes.Mullion) Then

                                sngSillLength = sngSillLength + oAWindow1.RightMull.Width

                                Dim oAWindow3 As WeltaRia.AWindow
                                ' The same step repeats for windows further right; only
                                ' RightWindows(0) is followed, so any other window beside a mull
                                ' is not counted.
                                If oAWindow1.RightMull.RightWindows(0) Is Nothing = False Then
                                    oAWindow3 = oAWindow1.RightMull.RightWindows(0)
                                    sngSillLength = sngSillLength + oAWindow3.Width

                                    If (oAWindow3.RightMull Is Nothing = False) Then
                                        If (oAWindow3.RightMull.MullType = MullTypes.Mullion) Then

                                            sngSillLength = sngSillLength + oAWindow3.RightMull.Width

                                            Dim oAWindow5 As WeltaRia.AWindow
                                            If oAWindow3.RightMull.RightWindows(0) Is Nothing = False Then
                                                oAWindow5 = oAWindow3.RightMull.RightWindows(0)
                                                sngSillLength = sngSillLength + oAWindow5.Width

                                                If (oAWindow5.RightMull Is Nothing = False) Then
                                                    If (oAWindow5.RightMull.MullType = MullTypes.Mullion) Then

                                                        sngSillLength = sngSillLength + oAWindow5.RightMull.Width

                                                        Dim oAWindow7 As WeltaRia.AWindow
                                                        If oAWindow5.RightMull.RightWindows(0) Is Nothing = False Then
                                                            oAWindow7 = oAWindow5.RightMull.RightWindows(0)
                                                            sngSillLength = sngSillLength + oAWindow7.Width
                                                        End If
                                                    End If

                                                End If
                                            End If

                                        End If
                                    End If
                                End If

                            End If
                        End If
                    End If


                End If

            End If

            ' Cut Length goes to whichever part is last in oAssembly.Parts at this point, so no
            ' part creation may be placed between the nosing call and here. The value is the
            ' Single converted with CStr.
            AddNewPartInstruction(oAssembly.Parts(oAssembly.Parts.Count - 1), "Cut Length", CStr(sngSillLength))

            'End Keys
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Sill"))
            ' A left and a right sill end key are looked up from the BHDGP group, each with
            ' quantity 1 and the frame product sequence code.
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Hardware"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Quantity", CStr(1)))
            CreatePartByLookup(oAssembly, "Hardware", "BHDGP", "5075510", "End Key Sill Left", 1, "", "End Key Sill", strFrameProductSequence, bomInstList, Nothing)

            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Sill"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Hardware"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Quantity", CStr(1)))
            CreatePartByLookup(oAssembly, "Hardware", "BHDGP", "5075580", "End Key Sill Right", 1, "", "End Key Sill", strFrameProductSequence, bomInstList, Nothing)

            ' Ultra and VistaLuxe add two end keys and two corner keys from the BHDUG group; the
            ' quantity is given both as an instruction and as the numeric argument.
            If (sSeriesName = "Ultra Series") Or (sSeriesName = "VistaLuxe Collection") Then

                bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Sill"))
                bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Hardware"))
                bomInstList.Add(New TormeVex.MultilevelBomInstruction("Quantity", CStr(2)))
                CreatePartByLookup(oAssembly, "Hardware", "BHDUG", "5585380", "End Key Ultra", 2, "", "End Key", strFrameProductSequence, bomInstList, Nothing)

                bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Sill"))
                bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Hardware"))
                bomInstList.Add(New TormeVex.MultilevelBomInstruction("Quantity", CStr(2)))
                CreatePartByLookup(oAssembly, "Hardware", "BHDUG", "5585610", "Corner Key Ultra", 2, "", "Corner Key", strFrameProductSequence, bomInstList, Nothing)


            End If

        End If


        ' Classic series adds aluminum cladding in the exterior frame color with its code,
        ' abbreviation and QA value. Head and side claddings use profile B0004 with the Polyester
        ' finish, and blindstop claddings use BU019 with the 70% Fluoropolymer finish.
        If sSeriesName = "Classic Series" Then

            Dim sAluminumFinishTypeInt As String = "Polyester"
            Dim sAluminumFinishTypeExt As String = "70% Fluoropolymer"

            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color", sExteriorFrameColor))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Finish Type", sAluminumFinishTypeInt))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Milenix Color Code", sExteriorFrameColorCode))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color Abbreviation", sExteriorFrameColorAbbrev))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color_QA", sExteriorFrameColor_QA))

            ' The cladding head has -0.0625 offsets at the left and right with lap ends; the side
            ' claddings below have -0.09375 at the sill and head with lap-through ends.
            CreatePartsWithDimensions("Cladding Head", "B0004", "Head", 0.875, 0.0#, -0.0625, 0.0#, -0.0625, "LapSillThrough", "LapHeadThrough", "Frame Extrusion", oWindow, oAssembly, bomInstList)

            'Extrusions - Interior
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color", sExteriorFrameColor))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Finish Type", sAluminumFinishTypeInt))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Milenix Color Code", sExteriorFrameColorCode))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color Abbreviation", sExteriorFrameColorAbbrev))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color_QA", sExteriorFrameColor_QA))
            CreatePartsWithDimensions("Cladding Left Side Jamb", "B0004", "LeftSide", 0.875, -0.09375, 0.0#, -0.09375, 0.0#, "LapSideThrough", "LapSideThrough", "Frame Extrusion", oWindow, oAssembly, bomInstList)

            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color", sExteriorFrameColor))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Finish Type", sAluminumFinishTypeInt))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Milenix Color Code", sExteriorFrameColorCode))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color Abbreviation", sExteriorFrameColorAbbrev))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color_QA", sExteriorFrameColor_QA))
            CreatePartsWithDimensions("Cladding Right Side Jamb", "B0004", "RightSide", 0.875, -0.09375, 0.0#, -0.09375, 0.0#, "LapSideThrough", "LapSideThrough", "Frame Extrusion", oWindow, oAssembly, bomInstList)

            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color", sExteriorFrameColor))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Finish Type", sAluminumFinishTypeExt))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Milenix Color Code", sExteriorFrameColorCode))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color Abbreviation", sExteriorFrameColorAbbrev))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color_QA", sExteriorFrameColor_QA))
            ' The blindstop cladding head is mitered at both ends. The sides pair a miter with a
            ' lap-through, mirrored between left and right, and are offset -0.757813 at sill and
            ' head.
            CreatePartsWithDimensions("Blindstop Cladding Head", "BU019", "Head", 0.875, 0.0#, -1.078125, 0.0#, -1.078125, "Miter", "Miter", "Blindstop Cladding ", oWindow, oAssembly, bomInstList)

            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color", sExteriorFrameColor))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Finish Type", sAluminumFinishTypeExt))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Milenix Color Code", sExteriorFrameColorCode))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color Abbreviation", sExteriorFrameColorAbbrev))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color_QA", sExteriorFrameColor_QA))
            CreatePartsWithDimensions("Blindstop Cladding Left Side", "BU019", "LeftSide", 0.875, -0.757813, 0.0#, -0.757813, 0.0#, "LapSillThrough", "Miter", "Blindstop Cladding ", oWindow, oAssembly, bomInstList)

            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color", sExteriorFrameColor))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Finish Type", sAluminumFinishTypeExt))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Milenix Color Code", sExteriorFrameColorCode))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color Abbreviation", sExteriorFrameColorAbbrev))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color_QA", sExteriorFrameColor_QA))
            CreatePartsWithDimensions("Blindstop Cladding Right Side", "BU019", "RightSide", 0.875, -0.757813, 0.0#, -0.757813, 0.0#, "Miter", "LapSillThrough", "Blindstop Cladding ", oWindow, oAssembly, bomInstList)

        ElseIf (sSeriesName = "Ultra Series") Or (sSeriesName = "VistaLuxe Collection") Then

            ' Ultra and VistaLuxe extrusions use BU700, or BU722 for a 2 1/4 inch frame; this is
            ' the same thickness test as the sill trim nosing.
            sPartProfile = "BU700"
            If sUnitFrameThickness = "2 1/4""" Then
                sPartProfile = "BU722"
            End If

            ' The finish type defaults to 70% Fluoropolymer, but any Finish Type instruction
            ' already on oAssembly replaces it.
            Dim sFinishType As String
            sFinishType = "70% Fluoropolymer"
            If (Not oAssembly.Instructions("Finish Type") Is Nothing) Then
                sFinishType = oAssembly.Instructions("Finish Type").Value
            End If

            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color", sExteriorFrameColor))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Finish Type", sFinishType))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Milenix Color Code", sExteriorFrameColorCode))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color Abbreviation", sExteriorFrameColorAbbrev))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color_QA", sExteriorFrameColor_QA))

            ' Three-wide units tag each extrusion with delivery sequence "2"; the instruction is
            ' added per part, so it is repeated for the head and both sides.
            If ThreeWide = True Then
                bomInstList.Add(New TormeVex.MultilevelBomInstruction("Delivery Sequence", "2"))
            End If
            ' The head extrusion has a thickness and sill and head offsets of 1.6875, with miters
            ' at both ends. The sides use -0.1875 at the sill, a mitered head end and a
            ' lap-through at the sill end.
            CreatePartsWithDimensions("Head Extrusion", sPartProfile, "Head", 1.6875, 1.6875, 0.0#, 1.6875, 0.0#, "Miter", "Miter", "Frame Extrusion", oWindow, oAssembly, bomInstList)

            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color", sExteriorFrameColor))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Finish Type", sFinishType))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Milenix Color Code", sExteriorFrameColorCode))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color Abbreviation", sExteriorFrameColorAbbrev))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color_QA", sExteriorFrameColor_QA))
            If ThreeWide = True Then
                bomInstList.Add(New TormeVex.MultilevelBomInstruction("Delivery Sequence", "2"))
            End If
            CreatePartsWithDimensions("Left Side Extrusion", sPartProfile, "LeftSide", 1.6875, -0.1875, 1.6875, 0.0#, 1.6875, "Miter", "LapSillThrough", "Frame Extrusion", oWindow, oAssembly, bomInstList)

            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color", sExteriorFrameColor))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Finish Type", sFinishType))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Milenix Color Code", sExteriorFrameColorCode))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color Abbreviation", sExteriorFrameColorAbbrev))
            bomInstList.Add(New TormeVex.MultilevelBomInstruction("Color_QA", sExteriorFrameColor_QA))
            If ThreeWide = True Then
                bomInstList.Add(New TormeVex.MultilevelBomInstruction("Delivery Sequence", "2"))
            End If
            CreatePartsWithDimensions("Right Side Extrusion", sPartProfile, "RightSide", 1.6875, -0.1875, 1.6875, 0.0#, 1.6875, "Miter", "LapSillThrough", "Frame Extrusion", oWindow, oAssembly, bomInstList)

        End If


        ' Geometry pass over every part in oAssembly: parts that already carry a Cut Length, such
        ' as the sill trim nosing sized above, are left as they are, and all others get their
        ' lengths from the frame segments.
        Dim prt As TormeVex.MultilevelBomPart
        For Each prt In oAssembly.Parts
            If (prt.Instructions("Cut Length") Is Nothing) Then
                ' CalcCompLengths receives the whole FrameSegments array with this part's comp
                ' settings; the result is rotated by RotateCompSegments before
                ' WoodPopulateGeoBomInstructionValues writes it onto the part.
                Dim tempFrameSegments() As CompSegment = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(FrameSegments, WoodGetFrameCompSettings(oAssembly, prt))
                Dim RotatedFrameSegments() As CompSegment = CSSharedFunctions.RotateCompSegments(tempFrameSegments)

                WoodPopulateGeoBomInstructionValues(oWindow, oAssembly, prt, RotatedFrameSegments)

                ' The AFA test is always true here, since the method already returned for AFA
                ' units. For three-wide units, the head/sill length is built from the first
                ' sub-unit width: 35.75 gives 35.75 * 2 - 0.5 = 71, which
                ' ChangeHorizontalFrame_PartLengths_3WideSlidingPatioDoor turns into the stored
                ' Cut Length.
                If ThreeWide = True And (sUnitInteriorExterior <> "AFA") Then
                    ' Only parts left by the populate step with Part Orientation, Cut Length and
                    ' Profile all present are eligible; jambs and other orientations keep their
                    ' populated values.
                    If (Not prt.Instructions("Part Orientation") Is Nothing) And (Not prt.Instructions("Cut Length") Is Nothing) And (Not prt.Instructions("Profile") Is Nothing) Then
                        Select Case prt.Instructions("Part Orientation").Value
                            Case "Head", "Sill"

                                Dim sngNewCutLength_HeadSill As Single
                                sngNewCutLength_HeadSill = (sglThirdWindowWidth * 2) - (1 / 2)
                                prt.Instructions("Cut Length").Value = CStr(ChangeHorizontalFrame_PartLengths_3WideSlidingPatioDoor(oWindow, prt, sngNewCutLength_HeadSill))

                        End Select
                    End If
                End If
            End If
        Next

        Dim prt2 As TormeVex.MultilevelBomPart
        For Each prt2 In oAssembly.Parts
            Dim sDeliverySequence As String = ""
            If (Not prt2.Instructions("Part Class") Is Nothing) Then
                sDeliverySequence = prt2.Instructions("Part Class").Value
            End If
        Next

        ' Sorting runs last, after the Cut Length was attached to the part found at the end of the
        ' list, so that lookup still saw creation order.
        oAssembly.Parts.Sort()

    End Sub


End Class
