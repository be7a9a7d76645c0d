' Builds vinyl extrusion bill-of-materials entries for one sub-mull group of a window wrapping.
' The first method adds a frame groove filler part for each perimeter segment to the "Interior
' Casing/Accessories" BOM, then sets that BOM's cart name. The second adds head or sill frame
' expander parts to a new "Exterior Casing/Accessories" BOM, which is then either merged into an
' existing frame sub-BOM or added as its own BOM. Both methods start from the common object's
' first window, exit unless it leads its sub-mull group, and read wrapping answers from the
' "Casing-Jambs-Trim" question group. Both then compute comp segment lengths from wrapping comp
' settings and rotate the segments before creating parts segment by segment.
Imports WeltaRia.VSAPKLibrary
Imports ZALDETIA.Language
Imports TormeVex
Imports WeltaRia.PKLibrary.SharedLibrary.CalcComLengthHelpers

Partial Public Class BillOfMaterials_Wrapping
    Inherits WeltaRia.VSAPKLibrary


#Region "Vinyl Extruded Part Helper Functions"

#Region "Casing Parts"
    ''' <summary>
    ''' Creates one groove filler part per rotated comp segment of the group. The part number,
    ''' description and length/width offset adjustments are chosen from the unit family and the
    ''' "Frame Groove Filler" answer.
    ''' </summary>
    Private Sub VinylAddForgentJambFillerParts(ByVal common As AVSACommon)

        ' IsNot compares references, so the work below only proceeds when the common object's
        ' first window is the same object listed first in the group's window list.
        Dim SMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(common.Windows.Item(0))
        'only run once per SMG
        If SMG.WIDs.Item(0) IsNot common.Windows.Item(0) Then Exit Sub

        Dim MBom As MultilevelBom = Nothing
        ' An existing BOM of this name is reused so its parts and these fillers share one BOM. A
        ' newly created one is only attached to the common object after the segment loop.
        If common.MultiLevelBOM("Interior Casing/Accessories") Is Nothing Then
            MBom = New MultilevelBom("Interior Casing/Accessories", 1)
        Else
            MBom = common.MultiLevelBOM("Interior Casing/Accessories")
        End If

        Dim Is_Casement As Boolean
        Dim Is_Awning As Boolean
        Dim Is_CasementAwning_Picture As Boolean
        Dim Is_Forgent_CasementAwningDirectSet As Boolean
        Dim Is_DoubleHung As Boolean
        Dim Is_DoubleHung_Studio As Boolean
        Dim Is_Forgent_DH As Boolean
        Dim Is_Forgent_Slider As Boolean
        Dim Is_Forgent_TripleSlider As Boolean
        Dim Jamb_Base_Answer As String
        Dim Jamb_Depth_Answer As String
        Dim Jamb_Width As Single

        Dim Frame_Width As Single
        Dim CompSegmentArray() As CompSegment
        Dim Rotated_CompSegments() As CompSegment

        Dim BaseColor As String

        Dim SpeciesFinishColor As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim InteriorSFCinfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo

        Dim UnitSeries As String = common.Windows(0).SeriesName.ToString

        Jamb_Depth_Answer = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth", True)
        Jamb_Base_Answer = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Base", False)

        Dim OtherJambDepth_Answer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Other Jamb Depth", True)
        ' An "Other" jamb depth is replaced by the free-entry depth, so Frac2Num receives a
        ' fractional text rather than the word "Other".
        If Jamb_Depth_Answer = "Other" Then Jamb_Depth_Answer = OtherJambDepth_Answer
        Jamb_Width = CommonConstants.Frac2Num(Jamb_Depth_Answer)
        Frame_Width = CommonConstants.Frac2Num(Jamb_Base_Answer)

        CompSegmentArray = CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(SMG.WIDs, False, False, True)
        ' Without comp segments the method returns before creating any part, attaching any BOM or
        ' adding a cart name.
        If CompSegmentArray Is Nothing Then Exit Sub
        ' Lengths are calculated with the "Extension Jamb" comp settings for this BOM and then
        ' rotated. The loop below treats the rotated array as a ring of neighbouring perimeter
        ' segments.
        Rotated_CompSegments = CSSharedFunctions.RotateCompSegments(SharedLibrary.CalcComLengthHelpers.CalcCompLengths(CompSegmentArray, VinylGetWrappingCompSettings(common, MBom, "Extension Jamb")))

        Dim Performance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0), "Performance", "Performance", True)
        Dim Jambs_Retention As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jambs Applied", True)

        Dim LengthOffset As Single = 0
        Dim WidthOffset As Single = 0
        Dim HeightOffset As Single = 0
        Dim MulledSubtype As String = ""
        Dim JambOrientation As String = ""
        Dim DatabasePID As String = ""

        Is_Casement = CSSharedFunctions.CC_IsCasement(common.Windows(0))
        Is_Awning = CSSharedFunctions.CC_IsAwning(common.Windows(0))
        Is_CasementAwning_Picture = CSSharedFunctions.CC_IsCasementAwningPicture(common.Windows(0))
        Is_Forgent_CasementAwningDirectSet = CSSharedFunctions.CC_IsForgentCasementAwningDirectSet(common.Windows(0))
        Is_DoubleHung = CSSharedFunctions.CC_IsDoubleHung(common.Windows(0))
        Is_Forgent_Slider = CSSharedFunctions.CC_IsForgentSlidingWindow(common.Windows(0))
        Is_DoubleHung_Studio = CSSharedFunctions.CC_IsDoubleHungStudio(common.Windows(0))
        Is_Forgent_DH = CSSharedFunctions.CC_IsForgentDoubleHungDirectSet(common.Windows(0))
        Is_Forgent_TripleSlider = CSSharedFunctions.CC_IsForgentTripleSlidingWindow(common.Windows(0))
        Dim Is_RadiusHead As Boolean = False
        ' Stops at the first radius-head window, since one is enough to set the flag.
        For Each AWindow As AWindow In SMG.WIDs
            If CSSharedFunctions.CC_IsRadiusHead(AWindow) Then
                Is_RadiusHead = True
                Exit For
            End If
        Next
        Dim Is_ReplacementFW As Boolean = False
        ' Any external vendor unit in the group switches every segment to the replacement comp
        ' settings and the 4.0 length offset further down.
        For Each AWindow As AWindow In SMG.WIDs
            If CSSharedFunctions.CC_IsExternalVendorUnit(AWindow) Then
                Is_ReplacementFW = True
            End If
        Next

        Dim BomInstructions As New MultilevelBomInstructionList
        Dim CompSetts As New CompSettings

        Dim CurrentExteriorColor As String = ""
        Dim CurrentInteriorColor As String = ""
        Dim CurrentInteriorFinish As String = ""

        Dim thisWindow = common.Windows(0)
        Dim ProdCD As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", thisWindow.ParentCommon, thisWindow)

        Dim UnitModelType As String = ""

        Dim FrameWidth As Single = 0
        Dim ExteriorSFCinfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        InteriorSFCinfo = CSSharedFunctions.GetSpeciesFinishColorDescription(thisWindow, "Frame", "Interior", True)
        ExteriorSFCinfo = CSSharedFunctions.GetSpeciesFinishColorDescription(thisWindow, "Frame", "Exterior", True)

        Dim ExteriorColorQA As String = ""
        Dim InteriorOverlay As String = ""
        Dim DBProdD As String = ""
        BaseColor = CSSharedFunctions.GetSpeciesFinishColorDescription(thisWindow, "Frame", "Exterior", True).BaseColor
        CurrentInteriorFinish = CSSharedFunctions.GetSpeciesFinishColorDescription(thisWindow, "Frame", "Interior", True).Finish
        CurrentExteriorColor = CSSharedFunctions.GetSpeciesFinishColorDescription(thisWindow, "Frame", "Exterior", True).Color
        CurrentInteriorColor = CSSharedFunctions.GetSpeciesFinishColorDescription(thisWindow, "Frame", "Interior", True).Color

        UnitModelType = CSSharedFunctions.GetQuestionCurrentBackEndValue(thisWindow, "Unit", "Model", True)
        Dim Is_Wedge_Fin As Boolean
        Is_Wedge_Fin = False

        Dim Is_FenTech As Boolean
        Is_FenTech = False


        ' Each segment's previous and next neighbours wrap around the array. With four segments,
        ' index 0's previous is index 3, and index 3's next is index 0.
        For PartCounter As Integer = 0 To Rotated_CompSegments.Length - 1
            Dim EndSegment As String = Rotated_CompSegments(PartCounter).Orientation.ToString
            Dim PreviousSegment As String
            Dim NextSegment As String
            Dim NextPartCounter As Integer = PartCounter + 1
            ' Roll the index around to beginning
            If PartCounter - 1 < 0 Then PreviousSegment = Rotated_CompSegments(Rotated_CompSegments.Length - 1).Orientation.ToString Else PreviousSegment = Rotated_CompSegments(PartCounter - 1).Orientation.ToString
            If NextPartCounter > Rotated_CompSegments.Length - 1 Then NextPartCounter = 0
            NextSegment = Rotated_CompSegments(NextPartCounter).Orientation.ToString

            Dim SegmentLengthOffset As Single = 0
            Dim CalcCutLength As Single = 0
            Dim SegmentWidthOffset As Single = 0
            Dim SegHeightOffset As Single = 0
            Dim SegmentCalcPartLength As Single = 0
            Dim SegmentCalcPartWidth As Single = 0

            Dim SegmentLengthOffsetAdjust As Single = 0
            Dim SegmentWidthOffsetAdjust As Single = 0
            Dim PreviousSegmentLengthOffsetAdjust As Single = 0
            Dim PreviousSegWidthOffsetAdjust As Single = 0

            Dim TempSegDescription As String
            Dim FrameGrooved As Object = 0
            Dim GrooveLengthOffset As Single = 0
            Dim GrooveWidthOffset As Single = 0

            If EndSegment = "LeftSide" Then
                GrooveLengthOffset = FrameGrooved
                GrooveWidthOffset = 0
            ElseIf EndSegment = "RightSide" Then
                GrooveLengthOffset = 0
                GrooveWidthOffset = FrameGrooved
            Else
                GrooveLengthOffset = 0
                GrooveWidthOffset = 0
            End If

            Dim SegListOrientation As String = ""

            ' Only Head, Sill, LeftSide and RightSide map to an orientation. Any other segment
            ' orientation leaves an empty Orientation instruction value.
            Select Case EndSegment
                Case "Head", "Sill"
                    SegListOrientation = "Horizontal"
                Case "LeftSide", "RightSide"
                    SegListOrientation = "Vertical"
            End Select

            Dim InteriorColour As String = ""
            ' A two-tone text "exterior | base | interior" is built only when the interior colour
            ' contains one of the four listed names and the exterior colour differs from the base
            ' colour. For example, exterior "White", base "Tan" and interior "Bronze" give "White
            ' | Tan | Bronze". Otherwise the interior colour is used only if it equals the base
            ' colour, and the colour is left empty in every other case.
            If (CurrentInteriorColor.Contains("Midnight") Or CurrentInteriorColor.Contains("Bronze") Or CurrentInteriorColor.Contains("Silver") Or CurrentInteriorColor.Contains("Moondance")) And Not (CurrentExteriorColor = BaseColor) Then
                InteriorColour = CurrentExteriorColor + " | " + BaseColor + " | " + CurrentInteriorColor
            ElseIf CurrentInteriorColor = BaseColor Then
                InteriorColour = BaseColor
            End If

            ' The Forgent 2.0 tests come first, so a Forgent 2.0 unit with a "Flush" answer gets
            ' MW122 even if it is also a casement. Any combination not matched, such as a stepped
            ' casement, falls through to MW042.
            Dim Jamb_Grooved_Filler As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Frame Groove Filler", True)
            If CSSharedFunctions.CC_IsForgent2_0(thisWindow) AndAlso Jamb_Grooved_Filler = "Flush" Then
                DatabasePID = "MW122"
                DBProdD = "DH Flush Frame Groove Filler"
            ElseIf CSSharedFunctions.CC_IsForgent2_0(thisWindow) AndAlso Jamb_Grooved_Filler = "Stepped" Then
                DatabasePID = "MW112"
                DBProdD = "DH Stepped Frame Groove Filler"
            ElseIf (Is_Casement Or Is_Awning Or Is_CasementAwning_Picture Or Is_Forgent_CasementAwningDirectSet) AndAlso Jamb_Grooved_Filler = "Flush" Then
                DatabasePID = "MW121"
                DBProdD = "CS Flush Frame Groove Filler"
            Else
                DatabasePID = "MW042"
                DBProdD = "Accessory Groove Filler"
            End If
            ' Each segment produces a quantity of one filler part.
            Dim AlternatePartLength As Single = 1
            TempSegDescription = CSSharedFunctions.BOM_CreatePartDescription(DBProdD, "", InteriorColour, EndSegment, False)
            ' For casement and awning families, the length adjustments are the same for the
            ' previous and current segment in every case, and the width adjustment is applied only
            ' to the MW042 filler. Units in neither this family nor the double-hung/slider family
            ' keep all four adjustments at zero.
            If Is_Casement Or Is_Awning Or Is_CasementAwning_Picture Or Is_Forgent_CasementAwningDirectSet Then
                If DatabasePID = "MW042" Then
                    PreviousSegmentLengthOffsetAdjust = -0.462875F
                    PreviousSegWidthOffsetAdjust = -0.484375F
                    SegmentLengthOffsetAdjust = -0.462875F
                    SegmentWidthOffsetAdjust = -0.484375F
                Else
                    PreviousSegmentLengthOffsetAdjust = -0.462875F
                    PreviousSegWidthOffsetAdjust = 0
                    SegmentLengthOffsetAdjust = -0.462875F
                    SegmentWidthOffsetAdjust = 0
                End If
            ElseIf Is_DoubleHung Or Is_DoubleHung_Studio Or Is_Forgent_DH Or Is_Forgent_Slider Or Is_Forgent_TripleSlider Then
                ' Forgent 2.0 double-hung and slider units get a smaller length adjustment and no
                ' width adjustment. Other units in this family get both.
                If CSSharedFunctions.CC_IsForgent2_0(thisWindow) Then
                    PreviousSegmentLengthOffsetAdjust = -0.572250F
                    PreviousSegWidthOffsetAdjust = 0
                    SegmentLengthOffsetAdjust = -0.572250F
                    SegmentWidthOffsetAdjust = 0
                Else
                    PreviousSegmentLengthOffsetAdjust = -0.94725F
                    PreviousSegWidthOffsetAdjust = -0.984375F
                    SegmentLengthOffsetAdjust = -0.94725F
                    SegmentWidthOffsetAdjust = -0.984375F
                End If
            End If

            BomInstructions.Add(New MultilevelBomInstruction("Quantity", AlternatePartLength))
            BomInstructions.Add(New MultilevelBomInstruction("Color", InteriorColour))
            BomInstructions.Add(New MultilevelBomInstruction("Orientation", SegListOrientation))
            'Ship Loose for uneven combination
            If SMG.Mulls.Count >= 1 AndAlso CSSharedFunctions.CC_IsFieldMull(thisWindow) Then
                BomInstructions.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
            End If

            ' Replacement geometry varies the code strings by segment orientation, and the sill
            ' uses different trailing codes from the head and sides. These segments also get a 4.0
            ' length offset, while non-replacement parts keep an offset of 0.
            If Is_ReplacementFW Then
                If EndSegment = "Head" Then
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.709,
                              0.709,
                              0.709,
                              0.709,
                              PreviousSegmentLengthOffsetAdjust,
                              PreviousSegWidthOffsetAdjust,
                              SegmentLengthOffsetAdjust,
                              SegmentWidthOffsetAdjust,
                              "HD", "HD", "HD", "", "HD", "HD",
                              "",
                             "", "SL", "SL", "", "SL",
                             "HD", "SL", CompSetts, 0, 0, 0, 0)
                ElseIf EndSegment = "LeftSide" Or EndSegment = "RightSide" Then
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.709,
                            0.709,
                            0.709,
                            0.709,
                            PreviousSegmentLengthOffsetAdjust,
                            PreviousSegWidthOffsetAdjust,
                            SegmentLengthOffsetAdjust,
                            SegmentWidthOffsetAdjust,
                            "HD", "HD", "HD", "", "HD", "HD",
                            "",
                           "", "SL", "SL", "", "SL",
                           "HD", "SL", CompSetts, 0, 0, 0, 0)
                ElseIf EndSegment = "Sill" Then
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.709,
                            0.709,
                            0.709,
                            0.709,
                            PreviousSegmentLengthOffsetAdjust,
                            PreviousSegWidthOffsetAdjust,
                            SegmentLengthOffsetAdjust,
                            SegmentWidthOffsetAdjust,
                            "HD", "HD", "HD", "", "HD", "HD",
                            "",
                           "", "SL", "SL", "", "HD",
                           "HD", "", CompSetts, 0, 0, 0, 0)
                End If
                SegmentLengthOffset = 4.0
            Else
                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.709,
                           0.709,
                           0.709,
                           0.709,
                           PreviousSegmentLengthOffsetAdjust,
                           PreviousSegWidthOffsetAdjust,
                           SegmentLengthOffsetAdjust,
                           SegmentWidthOffsetAdjust,
                            "",
                            "",
                            "",
                            "HD",
                            "",
                             "",
                             "",
                              "",
                            "",
                            "",
                            "SL",
                             "",
                            "",
                            "",
                           CompSetts, 0, 0, 0, 0)
            End If

            ' The part is created from the comp settings just filled in. The full rotated segment
            ' array and the current segment are passed so the length can be derived relative to
            ' the neighbouring segments.
            Call CSSharedFunctions.CreatePartGeoBOM_CreatePart(TempSegDescription, DatabasePID,
                "Vinyl Extrusion", DBProdD, SegmentLengthOffset,
                CompSetts, common.Windows(0), MBom, Rotated_CompSegments, Rotated_CompSegments(PartCounter), BomInstructions)

        Next

        'Add in accessories when no casing parts
        If common.MultiLevelBOM("Interior Casing/Accessories") Is Nothing Then
            ' The BOM is only attached when it was newly created above, so a reused BOM is not
            ' added a second time.
            common.MultiLevelBOM.Add(MBom)
        End If
        Dim CartName As String = ""
        ' With mulls, the cart is "Applied | Interior" only if a casing mull exists and no
        ' external-vendor mull is also present. For example, mulls {Casing,
        ' Mulled_to_External_Vendor_Product} give "Loose | Interior". Vendor-only groups and
        ' groups with other mull types also go loose, and groups without mulls are applied.
        If SMG.Mulls.Count >= 1 Then
            Dim Is_Double As Boolean = False
            Dim Is_Casing As Boolean = False
            Dim Is_CasingC As Boolean = False
            Dim Is_Double_C As Boolean = False
            For Each thismull As Mull In SMG.Mulls
                If thismull.MullType = MullTypes.Mulled_to_External_Vendor_Product Then
                    Is_CasingC = True
                End If
                If thismull.MullType = MullTypes.Casing Then
                    Is_Casing = True
                End If
                If Is_CasingC And Is_Casing Then
                    Is_Double = True
                End If
            Next
            If (Is_Casing Or Is_Double_C) And Not Is_Double Then
                CartName = "Applied | Interior"
            Else
                CartName = "Loose | Interior"
            End If
        Else
            CartName = "Applied | Interior"
        End If

        ' The cart name goes onto the BOM's own instruction list, not onto individual parts, so it
        ' also applies to parts already in a reused BOM.
        Dim MBomCartApplied As New MultilevelBomInstruction("Cart Name", CartName)
        MBom.Instructions.Add(MBomCartApplied)

    End Sub
#End Region
#End Region


#Region "New Extruded Part Helper Functions"
    ''' <summary>
    ''' Adds either head or jamb expander part inorder to accomodate for jamb depth
    ''' adjustments.
    ''' </summary>
    ''' <param name="common">Common object.</param>
    ''' <remarks></remarks>
    Private Sub VinylAddReplacementUnitFrameExpanderParts(ByVal common As AVSACommon)

        ' Exits unless the common object's first window is the same object that leads its sub-mull
        ' group, so the expander parts are built once per group.
        Dim SMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(common.Windows.Item(0))
        'only run once per SMG
        If SMG.WIDs.Item(0) IsNot common.Windows.Item(0) Then Exit Sub
        ' The "Replacement Prep" answer decides which segments get an expander. Text containing
        ' "Head" enables the head part, and text containing "Expander" enables the sill part.
        Dim CasingPartsAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Replacement Prep", True)


        Dim rotated_complengths() As CompSegment

        Dim TrimColorA, TrimColorB As String

        Dim ExteriorColorA As String
        Dim InteriorColorB As String
        Dim InteriorFinishB As String
        Dim JambType As String
        Dim SeriesA As String
        Dim m_PartDesc2A As String
        Dim JambWidthForFF As String
        Dim JambWidthForID As String
        Dim unitmodeltype As String
        Dim JambFrameWidth As String
        Dim JambBase As String
        Dim InteriorSFCinfo_FF As String

        ' Colours and finish come from the first window's own species-finish-color questions, not
        ' from the wrapping.
        ExteriorColorA = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Exterior Color", True)
        InteriorColorB = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Interior Color", True)
        InteriorFinishB = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Interior Finish", True)
        unitmodeltype = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Model", True)
        JambBase = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Base", False)
        TrimColorA = ExteriorColorA
        SeriesA = common.Windows(0).SeriesName.ToString
        JambWidthForFF = ""
        JambFrameWidth = "0"
        InteriorSFCinfo_FF = ""
        m_PartDesc2A = ""
        JambWidthForID = SeriesA
        JambType = ""
        TrimColorB = ExteriorColorA
        Dim HeightinstructNoHead As New MultilevelBomInstruction("Part Type", "Frame Expander")
        Dim HeightinstructHead As New MultilevelBomInstruction("Part Type", "Head Expander")

        ' A sliding door anywhere in the group suppresses the sill expander and the frame sub-BOM
        ' merge below.
        Dim Is_SlidingDoor As Boolean = False
        For Each AWindow As AWindow In SMG.WIDs
            If CSSharedFunctions.CC_IsSlidingDoor(AWindow) Then
                Is_SlidingDoor = True
            End If
        Next
        ' The model is relabelled only for a Replacement unit with a 3 1/4" jamb base in the
        ' Latitude Series. The new label is appended to the head lookup ID and selects the "Head
        ' Expander" part type.
        If unitmodeltype = "Replacement" And JambBase = "3 1/4""" And SeriesA = "Latitude Series" Then
            unitmodeltype = "Replacement : 3 1/4"" Frame"
        End If
        ' Returns before any exterior BOM is created when the group has no comp segments.
        rotated_complengths = CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(SMG.WIDs), False, False, True)
        If rotated_complengths Is Nothing Then Exit Sub
        Dim MBom As New MultilevelBom("Exterior Casing/Accessories", 1)
        ' Segment lengths use the "Sill Frame Expander" comp settings against the new exterior
        ' BOM.
        rotated_complengths = CSSharedFunctions.RotateCompSegments(SharedLibrary.CalcComLengthHelpers.CalcCompLengths(rotated_complengths, VinylGetWrappingCompSettings(common, MBom, "Sill Frame Expander")))

        For Each Segment As CompSegment In rotated_complengths

            Dim CasingPart As New MultilevelBomPart("FrameExpander", 1)

            Dim EndSegment As String = Segment.Orientation.ToString

            ' In Visual Basic And binds tighter than Or, so this reads as (Head and answer
            ' contains "Head") or (Sill and answer contains "Expander" and not a sliding door).
            ' The sliding-door test therefore only limits the sill part.
            If EndSegment = "Head" And CasingPartsAnswer.Contains("Head") Or EndSegment = "Sill" And CasingPartsAnswer.Contains("Expander") And Not Is_SlidingDoor Then

                CasingPart.Description = "Frame Expander" + " " + EndSegment + " " + TrimColorA
                MBom.Parts.Add(CasingPart)
                JambWidthForID = SeriesA
                If unitmodeltype = "Replacement : 3 1/4"" Frame" And EndSegment = "Head" Then JambWidthForID = JambWidthForID + "-" + unitmodeltype
                JambType = EndSegment + " Frame Expander"
                ' Three lookups run in sequence. Attribute group 214 maps the series ID and
                ' "<segment> Frame Expander" to a profile. Group 215 filtered by that profile
                ' gives Attr2 as the part length. Group 215 with profile, length and trim colour
                ' then gives the part ID.
                JambWidthForFF = CommonConstants.PK_LookupAttribute(common.Windows(0), "214", JambWidthForID, JambType, "-")
                ' Single quotes in the profile text are doubled so it can sit inside the quoted
                ' SQL literal.
                InteriorSFCinfo_FF = "SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = 215 AND Attr1 = '" & Replace(JambWidthForFF, "'", "''") & "'"
                JambFrameWidth = DataLookupAttr(InteriorSFCinfo_FF, "Attr2")

                ' Lamination needs both a laminated profile in group 215 and an "Interior
                ' Laminate" finish. Any answer containing "Frame Expander" turns it off. When
                ' laminated, the trim colour becomes exterior/interior, for example
                ' "White/Cherry".
                Dim Is_Laminated As Boolean = VinylCheckforLaminatedParts(JambWidthForFF, "215") And InteriorFinishB = "Interior Laminate"
                If CasingPartsAnswer.Contains("Frame Expander") Then
                    Is_Laminated = False
                End If
                TrimColorB = ExteriorColorA
                If Is_Laminated AndAlso InteriorFinishB = "Interior Laminate" Then
                    TrimColorB &= "/" & InteriorColorB
                End If

                m_PartDesc2A = CommonConstants.PK_LookupAttribute(common.Windows(0), "215", JambWidthForFF, JambFrameWidth, TrimColorB)

                AddBomPartInstruction(CasingPart, MBom, "Profile", JambWidthForFF)
                AddBomPartInstruction(CasingPart, MBom, "Part Length", JambFrameWidth)
                AddBomPartInstruction(CasingPart, MBom, "Quantity", 1)
                AddBomPartInstruction(CasingPart, MBom, "Color", ExteriorColorA)

                If Is_Laminated Then
                    AddBomPartInstruction(CasingPart, MBom, "Interior Laminate", InteriorColorB)
                    AddBomPartInstruction(CasingPart, MBom, "Interior Color", InteriorColorB)
                End If
                ' Geometry instructions are populated before the ratio below is read, because the
                ' ratio needs the "Cut Length" instruction alongside "Part Length".
                VinylPopulateGeoBomInstructionValues(common.Windows(0), CasingPart, MBom, Segment)
                CasingPart.ID = m_PartDesc2A

                Dim CutL As Single
                Dim PartL As Single
                Dim tmpValue As Single
                ' The part value is cut length divided by part length; for example, a 72 cut from
                ' a 144 stock length gives 0.5. When the ratio prints as Infinity, as with a zero
                ' part length and a nonzero cut, the value is left unchanged.
                If IsNumeric(CasingPart.Instructions.Item("Part Length").Value) And IsNumeric(CasingPart.Instructions.Item("Cut Length").Value) Then
                    CutL = CSng(CasingPart.Instructions.Item("Cut Length").Value)
                    PartL = CSng(CasingPart.Instructions.Item("Part Length").Value)
                    tmpValue = CutL / PartL
                    If CStr(tmpValue) <> "Infinity" Then
                        CasingPart.Value = CSng(CStr(tmpValue))
                    End If
                End If

                ' Only the head of a relabelled 3 1/4" replacement frame is typed "Head Expander".
                ' Every other expander is typed "Frame Expander".
                If EndSegment = "Head" And unitmodeltype = "Replacement : 3 1/4"" Frame" Then
                    CasingPart.Instructions.Add(HeightinstructHead)
                Else
                    CasingPart.Instructions.Add(HeightinstructNoHead)
                End If
            End If

        Next
        Dim MullIsVendor As Boolean

        MullIsVendor = False
        ' Stops at the first external-vendor mull, since one is enough to set the flag.
        For Each MainMull As Mull In SMG.Mulls
            If MainMull.MullType = MullTypes.Mulled_to_External_Vendor_Product Then
                MullIsVendor = True
                Exit For
            End If
        Next


        ' Any FenTech unit in the group sets this flag, which blocks the merge below.
        Dim IsReplacement As Boolean = False
        For Each AWindow As AWindow In SMG.WIDs
            If CSSharedFunctions.CC_IsFenTechUnit(AWindow) Then
                IsReplacement = True
            End If
        Next

        ' When merging is allowed, every expander part is copied into the first sub-BOM, across
        ' the windows' BOMs, whose name contains "Frame". The method then returns, so the exterior
        ' BOM is not added. If no such sub-BOM exists, the loops finish and the exterior BOM is
        ' added instead.
        If CasingPartsAnswer.Contains("Expander") And Not Is_SlidingDoor And Not MullIsVendor And Not IsReplacement Then
            For Each w As AWindow In common.Windows
                For Each VinylSubBom As MultilevelBom In w.MultiLevelBOM
                    For Each Vinylpart As MultilevelBom In VinylSubBom
                        If Vinylpart.Name.Contains("Frame") Then
                            For Each BomPart As MultilevelBomPart In MBom.Parts
                                Vinylpart.Parts.Add(BomPart)
                            Next
                            Exit Sub
                        End If
                    Next

                Next
            Next
            common.MultiLevelBOM.Add(MBom)
        Else
            common.MultiLevelBOM.Add(MBom)
            ' With a vendor mull, each expander is marked as not applied and shipped loose with
            ' the exterior casing and accessories.
            If MullIsVendor Then
                For Each BomPart As MultilevelBomPart In MBom.Parts
                    AddBomPartInstruction(BomPart, MBom, "Accessory Applied", "No")
                    AddBomPartInstruction(BomPart, MBom, "Loose Exterior Casing/Accessories", "Yes")
                Next
            End If
        End If


    End Sub
#End Region
End Class
