' Builds the frame bill of materials for a multi-slide door unit by reading the unit's
' configuration answers and adding purchased, extruded, wood and weatherstrip parts to oAssembly.
' Control runs straight down one method: configuration reads, then head, sill and side track
' assemblies priced by cut length, pocket followers, exterior nosings and nail fins, interior
' trims, per-track jamb and sill covers, screen track pieces, weatherstrip and a crate. The pocket
' answer, corner-section flag, frame thickness and tip-to-tip offsets steer most branches. One
' instruction list is filled just before each part call, and a last pass fills geometry values for
' parts left without a cut length.
Imports System.Text.RegularExpressions
Imports System.Math
Imports WeltaRia
Imports System.Data.OleDb
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports TormeVex

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary


#Region "Create Bill of Materials VinylVertical 50-50"

    ''' <summary>
    ''' Adds every frame part for one multi-slide unit to oAssembly. oWindow supplies the size, edge
    ''' coordinates, glass subunits and configuration answers. FrameSegments is read only by the
    ''' final loop, which derives component lengths for parts that received no explicit "Cut
    ''' Length". Parts are added in a fixed order: head, sill, sides, followers, nosings, fins,
    ''' trims, covers, screen, weatherstrip, crate. Calls that look parts up by position in
    ''' oAssembly.Parts therefore see them in that order.
    ''' </summary>
    Private Sub CreateBOMParts_MultiSlideDoorFrame(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal FrameSegments() As CompSegment)

        Dim bIsCornerSection As Boolean
        Dim deviceOffsets As OffsetSettings
        ' Shared by every part call in the method. Each block adds its instructions just before
        ' the call that receives them. The list is cleared by the method itself only after the
        ' head and sill assemblies, and it is replaced with a new list only in the separate
        ' sill-nosing branch.
        Dim oInstructions As New MultilevelBomInstructionList
        Dim oPartList As WindowList
        Dim iTDC As Integer
        Dim iNumberOfLeftPanels As Integer
        Dim iNumberOfRightPanels As Integer
        Dim iNumberOfPanels As Integer
        Dim iFixedPanelStartPosition As Integer
        Dim iFixedPanelEndPosition As Integer
        Dim iMovingPanelStartPosition As Integer
        Dim iMovingPanelEndPosition As Integer
        Dim oFrameSpeciesColorFinishInfo As MilenixSpeciesFinishColorInfo
        Dim oSashSpeciesColorFinishInfo As MilenixSpeciesFinishColorInfo
        Dim sFrameThickness As String
        Dim sVintage As String
        Dim sDoorHardware As String
        Dim sFlushExtensionCount As String
        Dim sScreenType As String
        Dim sLockHeight As String
        Dim sUnitType As String

        Dim dTopTrackProfileCutLength As Single
        Dim dBottomTrackProfileCutLength As Single
        Dim dSideTrackProfileCutLength As Single
        Dim sSashProduct As String
        Dim sProductSequenceCode As String
        Dim iPocketConfig As Integer
        Dim sSillNosingOffset As String

        Dim sCutDescription As String
        Dim sCutDescriptionLength As String
        Dim sCutDescriptionSize As String
        Dim sCutDescriptionHinging As String
        Dim sCutDescriptionTrack As String

        Dim bShowLeftTrackStiffeners As Boolean
        Dim bShowRightTrackStiffeners As Boolean
        Dim dLeftTrackStiffenerLength As Double
        Dim dRightTrackStiffenerLength As Double

        Dim dSillNosingLength As Single
        Dim sSillNosingLength As String

        Dim iCurrentTrackDoorCount As Integer

        Dim dCutLength As Single
        Dim dCutLength_Track As Single
        Dim dFixedLockOffset As Single
        Dim dLeftUnit_LookStileOffset As Single
        Dim dRightUnit_LookStileOffset As Single
        Dim dMeetingRailToTrackDimension As Single
        Dim sPocketConfig As String
        Dim sTotalNumberOfTracks As String
        Dim sSillAndHead As String
        Dim sScreenMaterial As String
        Dim sScreenMountingLocation As String
        Dim sDoorHandleType As String
        Dim sFrameSpecies As String
        Dim sInteriorSashSpecies As String
        Dim sExteriorSashSpecies As String
        Dim sExteriorFrameColor As String
        Dim sFinishType As String
        Dim sColorKBCode As String
        Dim sColorAbbreviations As String
        Dim sColor_QAS As String
        Dim sFinishDescription_Interior As String
        Dim sFinishDescription_Exterior As String
        Dim sExteriorFrameColor_Interior As String
        Dim sCutDescriptionFrameSize As String
        Dim bHasLeftSillTenon As Boolean
        Dim bHasRightSillTenon As Boolean
        Dim dSillNosingPrice As Single
        Dim sLeftUnit_LookStileOffset As String
        Dim sRightUnit_LookStileOffset As String
        Dim sSillNosingOffset_Tenon As String
        Dim sInstructions As String
        Dim dInterlockCutLength As Single
        Dim dPartWidth As Single
        Dim dQuantity As Single
        Dim iLeftMeetingRail As Integer
        Dim iRightMeetingRail As Integer
        Dim dMeetingRailOSVStartPosition As Single
        Dim dMeetingRailOSVEndPosition As Single
        Dim dMeetingRailOSVSillStartPosition As Single
        Dim dMeetingRailOSVSillEndPosition As Single
        Dim CompSegments() As CompSegment
        Dim RotatedCompSegments() As CompSegment


        'Track Info
        Dim sInstallationGuidePage As String
        ' The sequence code is computed once and passed as strProductSequence to every part
        ' created through the lookup helper, so all purchased parts of this unit share it.
        sProductSequenceCode = CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)

        dFixedLockOffset = 0
        dLeftUnit_LookStileOffset = 0
        dRightUnit_LookStileOffset = 0
        dMeetingRailToTrackDimension = 0

        ' Tip-to-tip offsets for the window come through the library's dynamic class-function
        ' call. LeftSideOffset and RightSideOffset feed the pre-drill positions, sill-nosing
        ' offsets, stiffener and nail-fin lengths, and head trim offsets. TopOffset feeds the side
        ' stucco nosings. The result is read many times and never changed.
        deviceOffsets = LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetTipToTipOffsetsWindow", {oWindow.ParentWindowset, TipToTipTypes.ProductTipToTip, oWindow})
        oPartList = New WindowList
        ' Holds only the glass subunits. The follower, trim and weatherstrip lengths read
        ' Item(0).Height, and the meeting-rail loop reads Item(index).StartX and EndX. Any pocket
        ' configuration, or more than one track, therefore relies on this list holding the indexed
        ' panels.
        oPartList = oWindow.SubUnits.GetByType(SubUnitTypes.Glass)

        iTDC = 0
        ' Two panels is the fallback when the windowset or its "Number of Panels Wide" question is
        ' absent. A present answer replaces it, converted from the question's float value to
        ' Integer by the implicit conversion.
        iNumberOfPanels = 2
        If CBool(Not (oWindow.ParentWindowset Is Nothing)) Then
            If CBool(Not (oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing)) Then
                iNumberOfPanels = oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
            End If
        End If
        ' The left and right panel counts name the track numbers printed in the side-track
        ' descriptions. They also set the glass indices used to place the meeting-rail covers. The
        ' right count decides the installation guide page as well.
        iNumberOfLeftPanels = CustomValue("ReturnMultiSlideDoor_NumberOfLeftPanels", oWindow.ParentCommon, oWindow)
        iNumberOfRightPanels = CustomValue("ReturnMultiSlideDoor_NumberOfRightPanels", oWindow.ParentCommon, oWindow)

        ' iPocketConfig counts pocketed sides. Both sides gives 2 and either single side gives 1.
        ' Any other answer, including an empty one, leaves 0, which means no pocket. Later code
        ' tests only whether it is above zero.
        iPocketConfig = 0
        sPocketConfig = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pocket", True)
        Select Case sPocketConfig
            Case "Pocket on Both Sides"
                iPocketConfig = 2
            Case "Pocket on Left - OSV"
                iPocketConfig = 1
            Case "Pocket on Right - OSV"
                iPocketConfig = 1
        End Select


        'Product Attributes
        sSashProduct = CustomString("ReturnLSUnitHinging", oWindow.ParentCommon, oWindow)


        'Unit Track Info
        sTotalNumberOfTracks = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Total Number of Tracks", False)

        iTDC = 0

        ' iTDC stays 0 when the track answer is not numeric. In that case the description reads "0
        ' Track", the thermal-break cost multiplier is zero, the meeting-rail loop does not run
        ' and the sill weatherstrip quantity is 0.
        If CBool(IsNumeric(sTotalNumberOfTracks)) Then iTDC = CInt(sTotalNumberOfTracks)


        ' The corner flag shortens the sill and left side. It also removes the head assembly,
        ' right side, right fin, head stucco nosing, nail fin, head trim, right jamb trim, crate
        ' and all meeting-rail jamb covers.
        bIsCornerSection = CC_IsCornerSection(oWindow)

        sFrameThickness = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness", True)

        sSillAndHead = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Base Frame/Sill", True)
        sDoorHardware = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Hardware", True)
        ' The doubled quote is VB's escape for a literal inch mark inside the question name. The
        ' answer is later checked with IsNumeric before being used as a loop count.
        sFlushExtensionCount = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Interior Flush Extensions (1/2"" each)", True)

        sScreenMaterial = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True)
        sScreenMountingLocation = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen Mounting Location", True)

        sDoorHandleType = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Handle Type", True)
        ' The screen type is matched by substring in the lock-prep branches ("Custom", "Flush",
        ' "Lever" and others) and by exact value in the screen track section. The exact values
        ' choose the profile numbers.
        sScreenType = CustomString("ReturnPleatedRetractableSlidingScreenType", oWindow.ParentCommon, oWindow)

        sVintage = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True)
        sLockHeight = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Lock Height", True)
        sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)

        ' For field-service units the "Replacement Item" answer replaces "Unit Type". A "Sill
        ' Only" replacement therefore tags the sill parts with a "Sill" parent assembly below.
        If CC_IsFieldService(oWindow) Then
            sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item", True)
        End If

        ' This call must come before the reads below. The five species, color and finish values
        ' are taken back out of oAssembly.Instructions by name after this call has added them.
        AddSpeciesFinishAssemblyInstructions_Frames_All(oWindow, oAssembly)

        sFrameSpecies = GetInstructionValues(oAssembly.Instructions.Item("Frame Species"))
        sInteriorSashSpecies = GetInstructionValues(oAssembly.Instructions.Item("Interior Species"))
        sExteriorSashSpecies = GetInstructionValues(oAssembly.Instructions.Item("Exterior Species"))
        sExteriorFrameColor = GetInstructionValues(oAssembly.Instructions.Item("Exterior Frame Color"))
        sFinishType = GetInstructionValues(oAssembly.Instructions.Item("Finish Type"))

        ' Both lookups use the "Frame" component. The sash-named variable actually holds the frame
        ' interior info, so the interior finish description comes from the frame, not from the
        ' sash.
        oFrameSpeciesColorFinishInfo = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)
        oSashSpeciesColorFinishInfo = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)

        sColorKBCode = oFrameSpeciesColorFinishInfo.ColorCode
        sColorAbbreviations = oFrameSpeciesColorFinishInfo.ColorAbbreviation
        sColor_QAS = oFrameSpeciesColorFinishInfo.Color_QA
        sFinishDescription_Interior = oSashSpeciesColorFinishInfo.ColorFinish
        sFinishDescription_Exterior = oFrameSpeciesColorFinishInfo.ColorFinish

        ' The exterior frame color is copied into the "interior" color name. Every wood trim,
        ' follower trim and screen cover below is colored with the exterior frame color.
        sExteriorFrameColor_Interior = sExteriorFrameColor

        iFixedPanelStartPosition = 1
        iMovingPanelEndPosition = 1

        If iNumberOfLeftPanels > 0 Then
            iFixedPanelStartPosition = iNumberOfLeftPanels
        End If

        If iNumberOfRightPanels > 0 Then
            iMovingPanelEndPosition = iNumberOfRightPanels
        End If

        iFixedPanelEndPosition = iNumberOfPanels - iFixedPanelStartPosition + 1
        iMovingPanelStartPosition = iNumberOfPanels - iMovingPanelEndPosition + 1

        sCutDescription = ""
        dCutLength = 0

        dCutLength_Track = 0

        sCutDescriptionLength = "Frame Width: " & FormatLengthForSlideWorksPO(oWindow.Width)
        sCutDescriptionSize = "Frame Height: " & FormatLengthForSlideWorksPO(oWindow.Height)
        sCutDescriptionFrameSize = "Frame Size: " & FormatLengthForSlideWorksPO(oWindow.Width) & " x " & FormatLengthForSlideWorksPO(oWindow.Height)

        sCutDescriptionHinging = "Hinging: " & sSashProduct
        ' iTDC is concatenated as text, so three tracks yields "3 Track". That string is part of
        ' the track part names passed to the costing call, so the costing lookup depends on its
        ' exact wording.
        sCutDescriptionTrack = iTDC & " Track"


        dTopTrackProfileCutLength = 0
        dBottomTrackProfileCutLength = 0
        dSideTrackProfileCutLength = 0

        ' The corner section uses fixed profile allowances. The bottom value (1.3125) shortens the
        ' side track, left fin and covers. The side value, which depends on whether the series is
        ' the one named, shortens the sill track. Both stay 0 for non-corner units.
        If bIsCornerSection Then
            dBottomTrackProfileCutLength = 1.3125
            If oWindow.SeriesName = "VistaLuxe Collection" Then
                dSideTrackProfileCutLength = 3.9375
            Else
                dSideTrackProfileCutLength = 4.109375
            End If
        End If

        'Build the head track
        If Not bIsCornerSection Then

            ' The head track length is the frame width minus 1.875. For a 144 wide frame that
            ' gives 142.125. The cost is looked up by part name and length; with a thermal break,
            ' that strip's per-length cost is added once per track.
            dCutLength = oWindow.Width - 1.875
            dCutLength_Track = GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Head, " & sFrameThickness & ", " & sCutDescriptionTrack, dCutLength)
            If sSillAndHead = "Bronze w/ Thermal Break" Then
                ' The thermal-break cost is multiplied by iTDC. With 3 tracks and a strip costing
                ' 10 at this length, 30 is added to the head price.
                dCutLength_Track = dCutLength_Track + (GetSlideWorksCutToLengthPartCosting(oWindow, "Thermal Break, Head", dCutLength) * iTDC)
            End If

            ' The description is built in pieces with an open parenthesis after the frame
            ' thickness. Each later append must keep the closing "), " in place so the text stays
            ' balanced.
            sCutDescription = "Cut Length: " & FormatLengthForSlideWorksPO(dCutLength) & ", Frame Info: " & sCutDescriptionTrack & " (" & sFrameThickness
            '1/4" Overlap is in the part itself, leave it out of the description
            If sFrameThickness = "2 1/4""" Then
                sCutDescription = sCutDescription & " w/ Center Track Legs Removed"
            End If
            sCutDescription = sCutDescription & "), " & sSillAndHead

            'Pre-Drill for LOSV Lock Request
            If sPocketConfig = "Pocket on Left - OSV" Or sPocketConfig = "Pocket on Both Sides" Then
                ' The pre-drill position is the negated side offset minus 1.9375 plus 0.5625, that
                ' is -offset - 1.375. With LeftSideOffset -3 this gives 3 - 1.375 = 1.625 measured
                ' from the left side. The sill uses +0.8125 instead, giving 1.875 for the same
                ' offset.
                sCutDescription = sCutDescription & ", Pre-Drill for LOSV Post Interlock @ " & FormatLengthForSlideWorksPO(-deviceOffsets.LeftSideOffset - (0.625 + 1.3125) + 0.5625) & " (from LOSV)"
            End If

            If sPocketConfig = "Pocket on Right - OSV" Or sPocketConfig = "Pocket on Both Sides" Then
                sCutDescription = sCutDescription & ", Pre-Drill for ROSV Post Interlock @ " & FormatLengthForSlideWorksPO(-deviceOffsets.RightSideOffset - (0.625 + 1.3125) + 0.5625) & " (from ROSV)"
            End If

            sCutDescription = sCutDescription & ", w/ Track Weatherstrip" & ", (Reference " & sCutDescriptionFrameSize & ", " & sCutDescriptionHinging & ")"

            ' Price and Cost both carry the same summed cut-to-length value. The lead time is a
            ' fixed 15, and Cut Length records the raw length so the final geometry pass skips
            ' this part.
            oInstructions.Add(New MultilevelBomInstruction("Vendor", "SlideWorks"))
            oInstructions.Add(New MultilevelBomInstruction("PurchaseDescription", "Multi Slide Head Assembly, " & sCutDescription))
            oInstructions.Add(New MultilevelBomInstruction("Price", ConvertPriceFromSingleToString(dCutLength_Track)))
            oInstructions.Add(New MultilevelBomInstruction("Cost", ConvertPriceFromSingleToString(dCutLength_Track)))
            oInstructions.Add(New MultilevelBomInstruction("Purchased Leadtime", 15))
            oInstructions.Add(New MultilevelBomInstruction("Cut Length", dCutLength))

            CreatePartByLookup(oAssembly, "DoorComponent", "BHDMS", "DoorComponent-SlideWorks", "Multi Slide Head Assembly", 1, strPartType:="Head Assembly", strProductSequence:=sProductSequenceCode, oInstructionList:=oInstructions)

            ' The description and the list are reset here so that nothing from the head assembly
            ' leaks into the sill assembly built next. The head block is skipped for corners, so
            ' the sill then starts from the same empty state.
            sCutDescription = ""
            oInstructions.Clear()
        End If


        'Build the sill track
        dCutLength = oWindow.Width - 1.875
        If bIsCornerSection Then
            ' For a corner the sill is width minus (0.9375 + side allowance). A 100 wide frame
            ' with the 4.109375 allowance gives 100 - 5.046875 = 94.953125. Otherwise the sill
            ' matches the head at width minus 1.875.
            dCutLength = oWindow.Width - (0.625 + 0.3125 + dSideTrackProfileCutLength)
        End If

        dCutLength_Track = GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Sill, " & sFrameThickness & ", " & sCutDescriptionTrack, dCutLength)
        If sSillAndHead = "Bronze w/ Thermal Break" Then
            dCutLength_Track = dCutLength_Track + (GetSlideWorksCutToLengthPartCosting(oWindow, "Thermal Break, Sill", dCutLength) * iTDC)
        End If

        sCutDescription = "Cut Length: " & FormatLengthForSlideWorksPO(dCutLength) & ", Frame Info: " & sCutDescriptionTrack & " (" & sFrameThickness
        '1/4" Overlap is in the part itself, leave it out of the description
        If sFrameThickness = "2 1/4""" Then
            ' On the thicker frame the sill description names extra profiles on the inside instead
            ' of the head's removed center legs. The open parenthesis from the line above is
            ' closed on the next line.
            sCutDescription = sCutDescription & " w/ A-50577/56807 on ISV"
        End If
        sCutDescription = sCutDescription & "), " & sSillAndHead

        If sPocketConfig = "Pocket on Left - OSV" Or sPocketConfig = "Pocket on Both Sides" Then
            sCutDescription = sCutDescription & ", Pre-Drill for LOSV Post Interlock @ " & FormatLengthForSlideWorksPO(-deviceOffsets.LeftSideOffset - (0.625 + 1.3125) + 0.8125) & " (from LOSV)"
        End If

        If sPocketConfig = "Pocket on Right - OSV" Or sPocketConfig = "Pocket on Both Sides" Then
            sCutDescription = sCutDescription & ", Pre-Drill for ROSV Post Interlock @ " & FormatLengthForSlideWorksPO(-deviceOffsets.RightSideOffset - (0.625 + 1.3125) + 0.8125) & " (from ROSV)"
        End If

        sCutDescription = sCutDescription & ", w/o Track Weatherstrip"

        ' Both stiffener flags are set true here, so the nosing block that follows runs. The left
        ' flag then chooses how the exterior sill nosing is supplied, and both flags add the
        ' nosing notch text to the side tracks.
        bShowLeftTrackStiffeners = True
        bShowRightTrackStiffeners = True

        If bShowLeftTrackStiffeners = True Or bShowRightTrackStiffeners = True Then
            ' The nosing profile named in the description depends only on frame thickness: one
            ' profile string for the standard frame and another for the thicker one.
            sSillNosingOffset = "A-56808"
            If sFrameThickness = "2 1/4""" Then
                sSillNosingOffset = "A-56792"
            End If

            ' Each side of the sill nosing extends 0.25 past the track by default. A corner drops
            ' the right extension to 0 and removes the right tenon.
            dLeftUnit_LookStileOffset = 0.25
            dRightUnit_LookStileOffset = 0.25

            bHasLeftSillTenon = True
            bHasRightSillTenon = True

            If bIsCornerSection Then
                dRightUnit_LookStileOffset = 0
                bHasRightSillTenon = False
            End If

            If sPocketConfig = "Pocket on Left - OSV" Or sPocketConfig = "Pocket on Both Sides" Then
                ' On a pocket side the nosing offset becomes the side offset plus 1.9375 minus 2,
                ' that is offset - 0.0625. For LeftSideOffset 3 it is 2.9375. That side also loses
                ' its tenon.
                dLeftUnit_LookStileOffset = deviceOffsets.LeftSideOffset + (0.625 + 1.3125) - 2
                bHasLeftSillTenon = False
            End If

            If sPocketConfig = "Pocket on Right - OSV" Or sPocketConfig = "Pocket on Both Sides" Then
                dRightUnit_LookStileOffset = deviceOffsets.RightSideOffset + (0.625 + 1.3125) - 2
                bHasRightSillTenon = False
            End If


            bShowLeftTrackStiffeners = True
            If Not bShowLeftTrackStiffeners And (bHasLeftSillTenon Or bHasRightSillTenon) Then bShowLeftTrackStiffeners = False
            If Not bShowLeftTrackStiffeners Then bHasLeftSillTenon = False
            If Not bShowLeftTrackStiffeners Then bHasRightSillTenon = False

            ' The nosing length is the sill cut length plus both side extensions. A 142.125 sill
            ' with the default 0.25 on each side gives 142.625. With a left pocket offset of
            ' 2.9375 it gives 145.3125.
            dSillNosingLength = dCutLength + dLeftUnit_LookStileOffset + dRightUnit_LookStileOffset

            ' The nosing is priced on its own longer length, not on the sill track length. That
            ' price is either folded into the sill assembly or used on its own separate part.
            dSillNosingPrice = GetSlideWorksCutToLengthPartCosting(oWindow, "Exterior Sill Nosing, " & sFrameThickness, dSillNosingLength)
            sSillNosingLength = FormatLengthForSlideWorksPO(dSillNosingLength)
            sLeftUnit_LookStileOffset = FormatLengthForSlideWorksPO(dLeftUnit_LookStileOffset)
            ' Positive offsets get a leading "+" so the text shows direction. Zero and negative
            ' values keep whatever the formatter returns, so a corner's right offset prints
            ' without a sign.
            If dLeftUnit_LookStileOffset > 0 Then sLeftUnit_LookStileOffset = "+" & sLeftUnit_LookStileOffset
            sRightUnit_LookStileOffset = FormatLengthForSlideWorksPO(dRightUnit_LookStileOffset)
            If dRightUnit_LookStileOffset > 0 Then sRightUnit_LookStileOffset = "+" & sRightUnit_LookStileOffset

            sSillNosingOffset_Tenon = ""
            ' This builds one phrase for both ends. With both tenons present it reads "Tenon to
            ' accept C-50588 on LOSV & ROSV". With neither it reads "No Tenon on LOSV & ROSV".
            ' Mixed cases name each end separately, for example "No Tenon on LOSV, Tenon to accept
            ' C-50588 on ROSV".
            If bHasLeftSillTenon Then
                sSillNosingOffset_Tenon = sSillNosingOffset_Tenon & "Tenon to accept C-50588 on LOSV"
            Else
                sSillNosingOffset_Tenon = sSillNosingOffset_Tenon & "No Tenon on LOSV"
            End If

            ' When the flags are equal, the left phrase covers both ends. The two ElseIf branches
            ' are reached only when the right flag differs from the left one.
            If bHasLeftSillTenon = bHasRightSillTenon Then
                sSillNosingOffset_Tenon = sSillNosingOffset_Tenon & " & ROSV"
            ElseIf bHasRightSillTenon Then
                sSillNosingOffset_Tenon = sSillNosingOffset_Tenon & ", Tenon to accept C-50588 on ROSV"
            ElseIf bHasRightSillTenon = False Then
                sSillNosingOffset_Tenon = sSillNosingOffset_Tenon & ", No Tenon on ROSV"
            End If

            'Create Sill Nosing
            If bShowLeftTrackStiffeners = True Then
                dCutLength_Track = dCutLength_Track + dSillNosingPrice + GetSlideWorksCutToLengthPartCosting(oWindow, "Exterior Sill Nosing, Applied", dSillNosingLength)
                sCutDescription = sCutDescription & ", w/ " & sSillNosingOffset & " on OSV (No Weep Holes, Sill Nosing Length: " & sSillNosingLength & ", LOSV Offset: " & sLeftUnit_LookStileOffset & ", ROSV Offset: " & sRightUnit_LookStileOffset & ", " & sSillNosingOffset_Tenon & ")"
            Else
                ' A new list is assigned here instead of clearing the shared one. The sill
                ' assembly instructions added afterwards then go onto this new list object.
                oInstructions = New MultilevelBomInstructionList
                sInstructions = sSillNosingOffset & ", Cut Length: " & sSillNosingLength & " (No Weep Holes, " & sSillNosingOffset_Tenon & "), Frame Info: " & sFrameThickness
                sInstructions = sInstructions & ", (Reference " & sCutDescriptionFrameSize & ", " & sCutDescriptionHinging & ", Sill Track Length: " & FormatLengthForSlideWorksPO(dCutLength) & ", LOSV Offset from Track: " & sLeftUnit_LookStileOffset & ", ROSV Offset from Track: " & sRightUnit_LookStileOffset & ")"

                ' Adding a "Sill" parent instruction for "Sill Only" units groups this nosing
                ' under the sill. The same rule is applied to the sill assembly just below.
                If sUnitType = "Sill Only" Then oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                oInstructions.Add(New MultilevelBomInstruction("Vendor", "SlideWorks"))
                oInstructions.Add(New MultilevelBomInstruction("PurchaseDescription", "Multi Slide Exterior Sill Nosing, " & sInstructions))
                oInstructions.Add(New MultilevelBomInstruction("Price", ConvertPriceFromSingleToString(dSillNosingPrice)))
                oInstructions.Add(New MultilevelBomInstruction("Cost", ConvertPriceFromSingleToString(dSillNosingPrice)))
                oInstructions.Add(New MultilevelBomInstruction("Purchased Leadtime", 15))
                oInstructions.Add(New MultilevelBomInstruction("Cut Length", dSillNosingLength))

                CreatePartByLookup(oAssembly, "DoorComponent", "BHDMS", "DoorComponent-SlideWorks", "Multi Slide Exterior Sill Nosing", 1, strProductSequence:=sProductSequenceCode, oInstructionList:=oInstructions)
            End If
        End If

        If sUnitType = "Sill Only" Then oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
        ' The frame-size and hinging reference is always the last clause of the sill description,
        ' after any nosing text.
        sCutDescription = sCutDescription & ", (Reference " & sCutDescriptionFrameSize & ", " & sCutDescriptionHinging & ")"

        oInstructions.Add(New MultilevelBomInstruction("Vendor", "SlideWorks"))
        oInstructions.Add(New MultilevelBomInstruction("PurchaseDescription", "Multi Slide Sill Assembly, " & sCutDescription))
        oInstructions.Add(New MultilevelBomInstruction("Price", ConvertPriceFromSingleToString(dCutLength_Track)))
        oInstructions.Add(New MultilevelBomInstruction("Cost", ConvertPriceFromSingleToString(dCutLength_Track)))
        oInstructions.Add(New MultilevelBomInstruction("Purchased Leadtime", 15))
        oInstructions.Add(New MultilevelBomInstruction("Cut Length", dCutLength))

        ' The sill assembly is always created, for corner and non-corner units alike. Its price is
        ' the track cost, plus any thermal-break cost and, when folded in, the nosing costs.
        CreatePartByLookup(oAssembly, "DoorComponent", "BHDMS", "DoorComponent-SlideWorks", "Multi Slide Sill Assembly", 1, strPartType:="Sill Assembly", strProductSequence:=sProductSequenceCode, oInstructionList:=oInstructions)

        ' The description and list are reset again here, so the left side track starts from an
        ' empty state just as the sill did.
        sCutDescription = ""
        oInstructions.Clear()

        'Build the side tracks
        dCutLength = oWindow.Height
        ' The side track length is the full frame height. On a corner it is the height minus the
        ' 1.3125 bottom allowance, so 96 becomes 94.6875.
        If bIsCornerSection Then dCutLength = oWindow.Height - dBottomTrackProfileCutLength

        dCutLength_Track = GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Side, " & sFrameThickness & ", " & sCutDescriptionTrack, dCutLength)

        sCutDescription = "Cut Length: " & FormatLengthForSlideWorksPO(dCutLength) & ", Frame Info: " & sCutDescriptionTrack & " (" & sFrameThickness & ")"

        ' A pocket side gets a bumper on the track numbered by the left panel count, plus the
        ' bumper cost. It gets no weatherstrip and no lock prep, and the nosing notch is not added
        ' either.
        If sPocketConfig = "Pocket on Left - OSV" Or sPocketConfig = "Pocket on Both Sides" Then
            'No Weatherstrip on pocket jamb
            sCutDescription = sCutDescription & ", Bronze w/o Thermal Break, Pocket, Bumper on Track# " & iNumberOfLeftPanels & " (ISV)"
            dCutLength_Track = dCutLength_Track + GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Side Bumper", dCutLength)

        Else
            ' On a non-pocket side with a bronze thermal-break sill, the break is noted only on
            ' the inside track and its cost is added. Otherwise the sill/head answer is repeated
            ' as-is.
            If sSillAndHead = "Bronze w/ Thermal Break" Then
                sCutDescription = sCutDescription & ", Bronze w/ Thermal Break Only on Track# " & iNumberOfLeftPanels & " (ISV)"
                dCutLength_Track = dCutLength_Track + GetSlideWorksCutToLengthPartCosting(oWindow, "Thermal Break, Side", dCutLength)
            Else
                sCutDescription = sCutDescription & ", " & sSillAndHead
            End If

            sCutDescription = sCutDescription & ", Non-Pocket, Panel on Track# " & iNumberOfLeftPanels & " (ISV), w/ Track Weatherstrip"
            dCutLength_Track = dCutLength_Track + GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Side Weatherstrip", dCutLength)

            'changed to startwith to account for the suffix C
            If sSashProduct.StartsWith("S") And sSashProduct <> "S" Then
                'If for some reason an offset is not found in the database
                'AIM will add in a custom route for the lock channel

                sCutDescription = sCutDescription & ", Stationary Lock Prep"
                dCutLength_Track = dCutLength_Track + GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Side Lock Route", dCutLength)

            ElseIf sSashProduct = "S" Or sDoorHardware = "No Lock - No Prep" Or sDoorHardware = "No Lock - Custom Prep" Or _
               sScreenType.Contains("Custom") Or sLockHeight = "16"" Lock Height" Or sLockHeight = "54"" Lock Height" Then
                sCutDescription = sCutDescription & ", No Lock Prep"

            ElseIf sDoorHardware.Contains("Single Point") Then
                'Lock Location changes when screen type is "Flush to Frame"
                sCutDescription = sCutDescription & ", Single Point Lock Prep"
                If sScreenType.Contains("Flush") Then sCutDescription = sCutDescription & " For Flush"
                ' An empty handle type, or one of the listed older handle values, maps to the
                ' pre-#218 lock location. Any other value maps to the #218 location. The
                ' dual-point list below also includes "#918".
                If sDoorHandleType = "" Or sDoorHandleType = "Current Construction" Or sDoorHandleType = "#218 Lock Location" Or sDoorHandleType = "#220" Or sDoorHandleType = "Pre-#220" Then
                    sCutDescription = sCutDescription & ", Pre-#218 Lock Location"
                Else
                    sCutDescription = sCutDescription & ", #218 Lock Location"
                End If

                dCutLength_Track = dCutLength_Track + GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Side Lock Route", dCutLength)

            ElseIf sDoorHardware.Contains("Dual Point") Then
                'Lock Location changes when screen type is "Flush to Frame"
                sCutDescription = sCutDescription & ", Dual Point Lock Prep"
                ' On the left side both screen suffixes are separate Ifs, so a screen type
                ' containing both words appends both suffixes. The right side uses ElseIf and
                ' appends at most one.
                If sScreenType.Contains("Flush") Then sCutDescription = sCutDescription & " For Flush"
                If sScreenType.Contains("Madison") Then sCutDescription = sCutDescription & " For Madison"

                'Could be #918 instead of #218
                If sDoorHandleType = "" Or sDoorHandleType = "Current Construction" Or sDoorHandleType = "#218 Lock Location" Or sDoorHandleType = "#918" Or sDoorHandleType = "#220" Or sDoorHandleType = "Pre-#220" Then
                    sCutDescription = sCutDescription & ", Pre-#218 Lock Location"
                Else
                    sCutDescription = sCutDescription & ", #218 Lock Location"
                End If

                dCutLength_Track = dCutLength_Track + GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Side Lock Route", dCutLength)

            Else
                'If for some reason an offset is not found in the database
                'AIM will add in a custom route for the lock channel

                sCutDescription = sCutDescription & ", Active Lock Prep"
                ' For active prep, only the first matching screen keyword (Lever, then Flush, then
                ' the third name) adds a suffix. Screen types matching none of them get no suffix.
                If sScreenType.Contains("Lever") Then
                    sCutDescription = sCutDescription & " For Lever"
                ElseIf sScreenType.Contains("Flush") Then
                    sCutDescription = sCutDescription & " For Flush"
                ElseIf sScreenType.Contains("Dallas") Then
                    sCutDescription = sCutDescription & " For Dallas"
                End If
                dCutLength_Track = dCutLength_Track + GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Side Lock Route", dCutLength)
            End If

            ' The notch is requested only on non-pocket sides, because this line sits inside the
            ' non-pocket branch.
            If bShowLeftTrackStiffeners Then sCutDescription = sCutDescription & ", Notch to Accept Sill Nosing"

        End If

        'If the side track is part of a corner section the verbiage for the head is changed
        If bIsCornerSection Then
            sCutDescription = sCutDescription & ", No Head Dado"
        End If

        sCutDescription = sCutDescription & ", (Reference " & sCutDescriptionFrameSize & ", " & sCutDescriptionHinging & ")"


        oInstructions.Add(New MultilevelBomInstruction("Vendor", "SlideWorks"))
        oInstructions.Add(New MultilevelBomInstruction("PurchaseDescription", "Multi Slide Left Side (OSV) Assembly, " & sCutDescription))
        oInstructions.Add(New MultilevelBomInstruction("Price", ConvertPriceFromSingleToString(dCutLength_Track)))
        oInstructions.Add(New MultilevelBomInstruction("Cost", ConvertPriceFromSingleToString(dCutLength_Track)))
        oInstructions.Add(New MultilevelBomInstruction("Purchased Leadtime", 15))
        oInstructions.Add(New MultilevelBomInstruction("Cut Length", dCutLength))

        ' The left side assembly is always created. Its price adds the side track cost to
        ' whichever bumper, thermal break, weatherstrip and lock-route costs the branches above
        ' chose.
        CreatePartByLookup(oAssembly, "DoorComponent", "BHDMS", "DoorComponent-SlideWorks", "Multi Slide Left Side Assembly", 1, strPartType:="Side Assembly", strProductSequence:=sProductSequenceCode, oInstructionList:=oInstructions)


        ' The right side is skipped for corners. Its list is not cleared after the left side part,
        ' unlike after the head and sill.
        If Not bIsCornerSection Then
            dCutLength = oWindow.Height
            dCutLength_Track = GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Side, " & sFrameThickness & ", " & sCutDescriptionTrack, dCutLength)

            sCutDescription = "Cut Length: " & FormatLengthForSlideWorksPO(dCutLength) & ", Frame Info: " & sCutDescriptionTrack & " (" & sFrameThickness & ")"

            ' This mirrors the left side, but it tests the right pocket and prints the right panel
            ' count as the track number.
            If sPocketConfig = "Pocket on Right - OSV" Or sPocketConfig = "Pocket on Both Sides" Then
                sCutDescription = sCutDescription & ", Bronze w/o Thermal Break, Pocket, Bumper on Track# " & iNumberOfRightPanels & " (ISV)"
                dCutLength_Track = dCutLength_Track + GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Side Bumper", dCutLength)

            Else
                If sSillAndHead = "Bronze w/ Thermal Break" Then
                    sCutDescription = sCutDescription & ", Bronze w/ Thermal Break Only on Track# " & iNumberOfRightPanels & " (ISV)"
                    dCutLength_Track = dCutLength_Track + GetSlideWorksCutToLengthPartCosting(oWindow, "Thermal Break, Side", dCutLength)
                Else
                    sCutDescription = sCutDescription & ", " & sSillAndHead
                End If

                sCutDescription = sCutDescription & ", Non-Pocket, Panel on Track# " & iNumberOfRightPanels & " (ISV), w/ Track Weatherstrip"
                dCutLength_Track = dCutLength_Track + GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Side Weatherstrip", dCutLength)


                'changed to endwith to account for the suffix C
                If sSashProduct.EndsWith("S") And sSashProduct <> "S" Then
                    'If for some reason a route is not found in the AIM database
                    'AIM will add in a custom route for the lock channel

                    sCutDescription = sCutDescription & ", Stationary Lock Prep"
                    dCutLength_Track = dCutLength_Track + GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Side Lock Route", dCutLength)

                ElseIf sSashProduct = "S" Or sDoorHardware = "No Lock - No Prep" Or sDoorHardware = "No Lock - Custom Prep" Or _
                   sScreenType.Contains("Custom") Or sLockHeight = "16"" Lock Height" Or sLockHeight = "54"" Lock Height" Then
                    sCutDescription = sCutDescription & ", No Lock Prep"

                ElseIf sDoorHardware.Contains("Single Point") Then
                    'Lock Location changes when screen type is "Flush to Frame"
                    sCutDescription = sCutDescription & ", Single Point Lock Prep"
                    If sScreenType.Contains("Flush") Then sCutDescription = sCutDescription & " For Flush"

                    'Need to add a part if the lock channel is on opposite side sill
                    If sDoorHandleType = "" Or sDoorHandleType = "Current Construction" Or sDoorHandleType = "#218 Lock Location" Or sDoorHandleType = "#220" Or sDoorHandleType = "Pre-#220" Then
                        sCutDescription = sCutDescription & ", Pre-#218 Lock Location"
                    Else
                        sCutDescription = sCutDescription & ", #218 Lock Location"
                    End If

                    dCutLength_Track = dCutLength_Track + GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Side Lock Route", dCutLength)


                ElseIf sDoorHardware.Contains("Dual Point") Then
                    'Lock Location changes when screen type is "Flush to Frame"
                    sCutDescription = sCutDescription & ", Dual Point Lock Prep"
                    ' Unlike the left side, at most one screen suffix is appended here because
                    ' ElseIf is used.
                    If sScreenType.Contains("Flush") Then
                        sCutDescription = sCutDescription & " For Flush"
                    ElseIf sScreenType.Contains("Madison") Then
                        sCutDescription = sCutDescription & " For Madison"
                    End If

                    'Need to add a part if the lock channel is on opposite side sill for now everything is being put in
                    If sDoorHandleType = "" Or sDoorHandleType = "Current Construction" Or sDoorHandleType = "#218 Lock Location" Or sDoorHandleType = "#918" Or sDoorHandleType = "#220" Or sDoorHandleType = "Pre-#220" Then
                        sCutDescription = sCutDescription & ", Pre-#218 Lock Location"
                    Else
                        sCutDescription = sCutDescription & ", #218 Lock Location"
                    End If

                    dCutLength_Track = dCutLength_Track + GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Side Lock Route", dCutLength)


                Else
                    'Lock Location changes when screen type is "Flush to Frame"
                    sCutDescription = sCutDescription & ", Active Lock Prep"

                    If sScreenType.Contains("Lever") Then
                        sCutDescription = sCutDescription & " For Lever"
                    ElseIf sScreenType.Contains("Flush") Then
                        sCutDescription = sCutDescription & " For Flush"
                    ElseIf sScreenType.Contains("Dallas") Then
                        sCutDescription = sCutDescription & " For Dallas"
                    End If

                    dCutLength_Track = dCutLength_Track + GetSlideWorksCutToLengthPartCosting(oWindow, "Track Assy, Side Lock Route", dCutLength)
                End If

                If bShowRightTrackStiffeners Then sCutDescription = sCutDescription & ", Notch to Accept Sill Nosing"

            End If

            sCutDescription = sCutDescription & ", (Reference " & sCutDescriptionFrameSize & ", " & sCutDescriptionHinging & ")"


            oInstructions.Add(New MultilevelBomInstruction("Vendor", "SlideWorks"))
            oInstructions.Add(New MultilevelBomInstruction("PurchaseDescription", "Multi Slide Right Side (OSV) Assembly, " & sCutDescription))
            oInstructions.Add(New MultilevelBomInstruction("Price", ConvertPriceFromSingleToString(dCutLength_Track)))
            oInstructions.Add(New MultilevelBomInstruction("Cost", ConvertPriceFromSingleToString(dCutLength_Track)))
            oInstructions.Add(New MultilevelBomInstruction("Purchased Leadtime", 15))
            oInstructions.Add(New MultilevelBomInstruction("Cut Length", dCutLength))

            CreatePartByLookup(oAssembly, "DoorComponent", "BHDMS", "DoorComponent-SlideWorks", "Multi Slide Right Side Assembly", 1, strPartType:="Side Assembly", strProductSequence:=sProductSequenceCode, oInstructionList:=oInstructions)
        End If

        ' A pocket on the left adds a follower/interlock assembly sized from the first glass
        ' panel. A glass height of 90 gives a follower of 89.125 and an interlock of 88.125. The
        ' price is looked up on the follower length only.
        If sPocketConfig = "Pocket on Both Sides" Or sPocketConfig = "Pocket on Left - OSV" Then
            'Door Follower/Interlocks (0.875 inches shorter than outside stile)
            dCutLength = oPartList.Item(0).Height - 0.875
            dCutLength_Track = GetSlideWorksCutToLengthPartCosting(oWindow, "Follower/Interlock Assy, Follower", dCutLength)

            'Interlock Cut Length = Cut Length - 1.875" (DC591)
            dInterlockCutLength = oPartList.Item(0).Height - 1.875

            sCutDescription = "Follower Cut Length: " & FormatLengthForSlideWorksPO(dCutLength) & ", Interlock Cut Length: " & FormatLengthForSlideWorksPO(dInterlockCutLength) & ", Frame Info: (Reference " & sCutDescriptionFrameSize & ", " & sCutDescriptionHinging & ")"


            oInstructions.Add(New MultilevelBomInstruction("Vendor", "SlideWorks"))
            oInstructions.Add(New MultilevelBomInstruction("PurchaseDescription", "Multi Slide Left Side (OSV) Follower/Interlock Assembly, " & sCutDescription))
            oInstructions.Add(New MultilevelBomInstruction("Price", ConvertPriceFromSingleToString(dCutLength_Track)))
            oInstructions.Add(New MultilevelBomInstruction("Cost", ConvertPriceFromSingleToString(dCutLength_Track)))
            oInstructions.Add(New MultilevelBomInstruction("Purchased Leadtime", 15))
            oInstructions.Add(New MultilevelBomInstruction("Cut Length", dCutLength))

            CreatePartByLookup(oAssembly, "DoorComponent", "BHDMS", "DoorComponent-SlideWorks", "Multi Slide Left Side Follower/Interlock Assembly", 1, strPartType:="Follower/Interlock Assembly", strProductSequence:=sProductSequenceCode, oInstructionList:=oInstructions)

            dCutLength = oPartList.Item(0).Height - 0.875

            ' The trim width is 1.5 for one track or none. For more tracks, the thicker frame uses
            ' 3 per track minus 2.109375 (3 tracks give 6.890625), and other frames use 2.5 per
            ' track minus 2.125 (3 tracks give 5.375).
            dPartWidth = 1.5

            If iTDC > 1 Then
                If sFrameThickness = "2 1/4""" Then
                    dPartWidth = (iTDC * 3) - 2.109375

                Else
                    dPartWidth = (iTDC * 2.5) - 2.125
                End If
            End If

            ' The arguments after the part identity are name/value pairs, with "-" pairs as
            ' fillers. The trim takes the exterior frame color, the interior species, the computed
            ' width and the same length as the follower.
            AddPartsAndInstructions(oWindow, oAssembly, oAssembly, "", _
                               "Panel Follower Trim", 1, "6612", "Panel Follower Trim", "-", _
                               "Quantity", "1", "Profile", "6612", _
                               "Cut Length", dCutLength, "-", "-", _
                               "Color", sExteriorFrameColor_Interior, "Interior Species", sInteriorSashSpecies, "-", "-", _
                               "Part Width", dPartWidth, "Part Class", "Wood Part", "Part Type", "Panel Follower Trim")


            'Panel Follower Weatherstrip
            dCutLength = oPartList.Item(0).Height
            oInstructions.Add(New MultilevelBomInstruction("Cut Length", dCutLength))
            oInstructions.Add(New MultilevelBomInstruction("Part Orientation", "Vertical"))

            CreatePartByLookup(oAssembly, "Weatherstrip", "B5204", "5154120", "Panel Follower Weatherstrip", 1, strProductSequence:=sProductSequenceCode, oInstructionList:=oInstructions)

        End If

        ' The right pocket repeats the left follower, trim and weatherstrip parts with identical
        ' lengths. Both sides read glass panel 0, so a two-pocket unit gets two matching sets.
        If sPocketConfig = "Pocket on Both Sides" Or sPocketConfig = "Pocket on Right - OSV" Then
            'Door Follower/Interlocks (0.875 inches shorter than outside stile)
            dCutLength = oPartList.Item(0).Height - 0.875
            dCutLength_Track = GetSlideWorksCutToLengthPartCosting(oWindow, "Follower/Interlock Assy, Follower", dCutLength)

            'Interlock Cut Length = Cut Length - 1.875" (DC591)
            dInterlockCutLength = oPartList.Item(0).Height - 1.875

            sCutDescription = "Follower Cut Length: " & FormatLengthForSlideWorksPO(dCutLength) & ", Interlock Cut Length: " & FormatLengthForSlideWorksPO(dInterlockCutLength) & ", Frame Info: (Reference " & sCutDescriptionFrameSize & ", " & sCutDescriptionHinging & ")"


            oInstructions.Add(New MultilevelBomInstruction("Vendor", "SlideWorks"))
            oInstructions.Add(New MultilevelBomInstruction("PurchaseDescription", "Multi Slide Right Side (OSV) Follower/Interlock Assembly, " & sCutDescription))
            oInstructions.Add(New MultilevelBomInstruction("Price", ConvertPriceFromSingleToString(dCutLength_Track)))
            oInstructions.Add(New MultilevelBomInstruction("Cost", ConvertPriceFromSingleToString(dCutLength_Track)))
            oInstructions.Add(New MultilevelBomInstruction("Purchased Leadtime", 15))
            oInstructions.Add(New MultilevelBomInstruction("Cut Length", dCutLength))

            CreatePartByLookup(oAssembly, "DoorComponent", "BHDMS", "DoorComponent-SlideWorks", "Multi Slide Right Side Follower/Interlock Assembly", 1, strPartType:="Follower/Interlock Assembly", strProductSequence:=sProductSequenceCode, oInstructionList:=oInstructions)


            'Panel Follower Trim
            dCutLength = oPartList.Item(0).Height - 0.875
            dPartWidth = 1.5

            If iTDC > 1 Then
                If sFrameThickness = "2 1/4""" Then
                    dPartWidth = (iTDC * 3) - 2.109375

                Else
                    dPartWidth = (iTDC * 2.5) - 2.125
                End If
            End If

            AddPartsAndInstructions(oWindow, oAssembly, oAssembly, "", _
                               "Panel Follower Trim", 1, "6612", "Panel Follower Trim", "-", _
                               "Quantity", "1", "Profile", "6612", _
                               "Cut Length", dCutLength, "-", "-", _
                               "Color", sExteriorFrameColor_Interior, "Interior Species", sInteriorSashSpecies, "-", "-", _
                               "Part Width", dPartWidth, "Part Class", "Wood Part", "Part Type", "Panel Follower Trim")


            'Panel Follower Weatherstrip
            dCutLength = oPartList.Item(0).Height

            oInstructions.Add(New MultilevelBomInstruction("Cut Length", dCutLength))
            oInstructions.Add(New MultilevelBomInstruction("Part Orientation", "Vertical"))

            CreatePartByLookup(oAssembly, "Weatherstrip", "B5204", "5154120", "Panel Follower Weatherstrip", 1, strProductSequence:=sProductSequenceCode, oInstructionList:=oInstructions)

        End If

        ' Setup a profile group
        If Not bIsCornerSection Then
            ' The stiffener lengths start from the tip-to-tip side offsets. On a pocket side they
            ' are reduced by 1.3125, so an offset of 3 becomes 1.6875.
            dLeftTrackStiffenerLength = deviceOffsets.LeftSideOffset
            If sPocketConfig = "Pocket on Both Sides" Or sPocketConfig = "Pocket on Left - OSV" Then dLeftTrackStiffenerLength = dLeftTrackStiffenerLength - 1.3125
            dRightTrackStiffenerLength = deviceOffsets.RightSideOffset
            If sPocketConfig = "Pocket on Both Sides" Or sPocketConfig = "Pocket on Right - OSV" Then dRightTrackStiffenerLength = dRightTrackStiffenerLength - 1.3125

            'outer frame post interlock for coastal
            If sFrameThickness = "2 1/4""" Then

            Else
                'Left side stiffener located relative to the frame on the building side
                oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                oInstructions.Add(New MultilevelBomInstruction("Color", sExteriorFrameColor))
                oInstructions.Add(New MultilevelBomInstruction("Finish Type", sFinishType))
                oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sColorKBCode))
                oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviations))
                oInstructions.Add(New MultilevelBomInstruction("Color_QA", sColor_QAS))

                ' The head nosing is mitered at both ends and carries the aluminum color
                ' instructions added just above. The two stiffener lengths are passed in the two
                ' side-extension positions.
                CreatePartsWithDimensions("Stucco Nosing Head", "50588", "Head", 0, 0, dLeftTrackStiffenerLength, 0, dRightTrackStiffenerLength, "Miter", "Miter", "Stucco Nosing", oWindow, oAssembly, oInstructions)

                'Nail Fin
                dCutLength = oWindow.Width + dLeftTrackStiffenerLength + dRightTrackStiffenerLength - (0.75)

                dCutLength_Track = GetSlideWorksCutToLengthPartCosting(oWindow, "Nail Fin", dCutLength)
                sCutDescription = "Cut Length: " & FormatLengthForSlideWorksPO(dCutLength) & ", Frame Info: (Reference " & sCutDescriptionFrameSize & ", " & sCutDescriptionHinging & ")"
                oInstructions.Add(New MultilevelBomInstruction("Vendor", "SlideWorks"))
                oInstructions.Add(New MultilevelBomInstruction("PurchaseDescription", "Multi Slide Head Nail Fin, " & sCutDescription))
                oInstructions.Add(New MultilevelBomInstruction("Price", ConvertPriceFromSingleToString(dCutLength_Track)))
                oInstructions.Add(New MultilevelBomInstruction("Cost", ConvertPriceFromSingleToString(dCutLength_Track)))
                oInstructions.Add(New MultilevelBomInstruction("Purchased Leadtime", 15))
                oInstructions.Add(New MultilevelBomInstruction("Cut Length", dCutLength))

                CreatePartByLookup(oAssembly, "DoorComponent", "BHDMS", "DoorComponent-SlideWorks", "Multi Slide Head Nail Fin", 1, strPartType:="Nail Fin", strProductSequence:=sProductSequenceCode, oInstructionList:=oInstructions)
            End If
        End If

        ' Setup a profile group
        If sPocketConfig = "Pocket on Both Sides" Or sPocketConfig = "Pocket on Left - OSV" Then


            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            oInstructions.Add(New MultilevelBomInstruction("Color", sExteriorFrameColor))
            oInstructions.Add(New MultilevelBomInstruction("Finish Type", sFinishType))
            oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sColorKBCode))
            oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviations))
            oInstructions.Add(New MultilevelBomInstruction("Color_QA", sColor_QAS))

            CreatePartsWithDimensions("Post Interlock LeftSide", "50584", "LeftSide", 0, 0, 0, 0.015625, 0, "LapHeadThrough", "LapSillThrough", "Post Interlock", oWindow, oAssembly, oInstructions)

        Else
            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            oInstructions.Add(New MultilevelBomInstruction("Color", sExteriorFrameColor))
            oInstructions.Add(New MultilevelBomInstruction("Finish Type", sFinishType))
            oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sColorKBCode))
            oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviations))
            oInstructions.Add(New MultilevelBomInstruction("Color_QA", sColor_QAS))

            ' A corner left nosing passes the negative bottom allowance and laps through the head.
            ' The non-corner version passes TopOffset and is mitered at the head to meet the head
            ' nosing.
            If bIsCornerSection Then
                'Left side stiffener located relative to the frame on the building side
                CreatePartsWithDimensions("Stucco Nosing LeftSide", "50588", "LeftSide", 0, 0, 0, -dBottomTrackProfileCutLength, 0, "LapHeadThrough", "LapSillThrough", "Stucco Nosing", oWindow, oAssembly, oInstructions)
            Else

                CreatePartsWithDimensions("Stucco Nosing LeftSide", "50588", "LeftSide", 0, 0, 0, deviceOffsets.TopOffset, 0, "Miter", "LapSillThrough", "Stucco Nosing", oWindow, oAssembly, oInstructions)
            End If
        End If
        'Left Side Fin
        'Default to not bronze fins
        If sPocketConfig = "Pocket on Both Sides" Or sPocketConfig = "Pocket on Left - OSV" Then
            ' The left fin is height + 0.015625 on a pocket side, height - 1.3125 on a corner, and
            ' height - 0.625 otherwise. For a 96 high frame these are 96.015625, 94.6875 and
            ' 95.375.
            dCutLength = oWindow.Height + 0.015625
        Else
            If bIsCornerSection Then
                dCutLength = oWindow.Height - dBottomTrackProfileCutLength
            Else
                dCutLength = oWindow.Height - 0.625
            End If
        End If
        dCutLength_Track = GetSlideWorksCutToLengthPartCosting(oWindow, "Nail Fin", dCutLength)
        sCutDescription = "Cut Length: " & FormatLengthForSlideWorksPO(dCutLength) & ", Frame Info: (Reference " & sCutDescriptionFrameSize & ", " & sCutDescriptionHinging & ")"
        oInstructions.Add(New MultilevelBomInstruction("Vendor", "SlideWorks"))
        oInstructions.Add(New MultilevelBomInstruction("PurchaseDescription", "Multi Slide Left Side (OSV) Nail Fin, " & sCutDescription))
        oInstructions.Add(New MultilevelBomInstruction("Price", ConvertPriceFromSingleToString(dCutLength_Track)))
        oInstructions.Add(New MultilevelBomInstruction("Cost", ConvertPriceFromSingleToString(dCutLength_Track)))
        oInstructions.Add(New MultilevelBomInstruction("Purchased Leadtime", 15))
        oInstructions.Add(New MultilevelBomInstruction("Cut Length", dCutLength))

        sCutDescription = sCutDescription & ", (Reference " & sCutDescriptionFrameSize & ", " & sCutDescriptionHinging & ")"
        CreatePartByLookup(oAssembly, "DoorComponent", "BHDMS", "DoorComponent-SlideWorks", "Multi Slide Left Side Nail Fin", 1, strPartType:="Nail Fin", strProductSequence:=sProductSequenceCode, oInstructionList:=oInstructions)

        ' The right post interlock or nosing and the right fin are built only for non-corner
        ' units. They mirror the left side's pocket test and lengths, and no corner case is
        ' needed.
        If Not bIsCornerSection Then
            ' Setup a profile group
            If sPocketConfig = "Pocket on Both Sides" Or sPocketConfig = "Pocket on Right - OSV" Then


                oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                oInstructions.Add(New MultilevelBomInstruction("Color", sExteriorFrameColor))
                oInstructions.Add(New MultilevelBomInstruction("Finish Type", sFinishType))
                oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sColorKBCode))
                oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviations))
                oInstructions.Add(New MultilevelBomInstruction("Color_QA", sColor_QAS))

                CreatePartsWithDimensions("Post Interlock RightSide", "50584", "RightSide", 0, 0, 0, 0.015625, 0, "LapHeadThrough", "LapSillThrough", "Post Interlock", oWindow, oAssembly, oInstructions)
            Else
                oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                oInstructions.Add(New MultilevelBomInstruction("Color", sExteriorFrameColor))
                oInstructions.Add(New MultilevelBomInstruction("Finish Type", sFinishType))
                oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sColorKBCode))
                oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviations))
                oInstructions.Add(New MultilevelBomInstruction("Color_QA", sColor_QAS))

                CreatePartsWithDimensions("Stucco Nosing RightSide", "50588", "RightSide", 0, 0, 0, deviceOffsets.TopOffset, 0, "Miter", "LapSillThrough", "Stucco Nosing", oWindow, oAssembly, oInstructions)
            End If

            'Right Side Fin
            'Default to not bronze fins
            If sPocketConfig = "Pocket on Both Sides" Or sPocketConfig = "Pocket on Right - OSV" Then
                dCutLength = oWindow.Height + 0.015625
                dCutLength_Track = GetSlideWorksCutToLengthPartCosting(oWindow, "Nail Fin", dCutLength)
            Else
                dCutLength = oWindow.Height - 0.625
                dCutLength_Track = GetSlideWorksCutToLengthPartCosting(oWindow, "Nail Fin", dCutLength)
            End If
            sCutDescription = "Cut Length: " & FormatLengthForSlideWorksPO(dCutLength) & ", Frame Info: (Reference " & sCutDescriptionFrameSize & ", " & sCutDescriptionHinging & ")"
            oInstructions.Add(New MultilevelBomInstruction("Vendor", "SlideWorks"))
            oInstructions.Add(New MultilevelBomInstruction("PurchaseDescription", "Multi Slide Right Side (OSV) Nail Fin, " & sCutDescription))
            oInstructions.Add(New MultilevelBomInstruction("Price", ConvertPriceFromSingleToString(dCutLength_Track)))
            oInstructions.Add(New MultilevelBomInstruction("Cost", ConvertPriceFromSingleToString(dCutLength_Track)))
            oInstructions.Add(New MultilevelBomInstruction("Purchased Leadtime", 15))
            oInstructions.Add(New MultilevelBomInstruction("Cut Length", dCutLength))

            sCutDescription = sCutDescription & ", (Reference " & sCutDescriptionFrameSize & ", " & sCutDescriptionHinging & ")"
            CreatePartByLookup(oAssembly, "DoorComponent", "BHDMS", "DoorComponent-SlideWorks", "Multi Slide Right Side Nail Fin", 1, strPartType:="Nail Fin", strProductSequence:=sProductSequenceCode, oInstructionList:=oInstructions)
        End If

        'Interior Sill Nosing

        oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
        oInstructions.Add(New MultilevelBomInstruction("Color", "Black"))
        oInstructions.Add(New MultilevelBomInstruction("Finish Type", "Anodized"))

        If bIsCornerSection Then
            CreatePartsWithDimensions("Interior Sill Nosing", "BU668", "Sill", 0, 0, -1.53125, 0, -dBottomTrackProfileCutLength, "LapHeadThrough", "LapSillThrough", "Interior Sill Nosing", oWindow, oAssembly, oInstructions)

        Else
            CreatePartsWithDimensions("Interior Sill Nosing", "BU668", "Sill", 0, 0, -1.53125, 0, -1.53125, "LapHeadThrough", "LapSillThrough", "Interior Sill Nosing", oWindow, oAssembly, oInstructions)
        End If

        ' One extension is created for each count in the answer, so "2" gives two extensions. A
        ' non-numeric or empty answer gives none. The extension cap below is always created
        ' exactly once.
        If IsNumeric(sFlushExtensionCount) Then
            For iCurrentTrackDoorCount = 1 To CInt(sFlushExtensionCount)
                oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                oInstructions.Add(New MultilevelBomInstruction("Color", "Black"))
                oInstructions.Add(New MultilevelBomInstruction("Finish Type", "Anodized"))

                If bIsCornerSection Then
                    CreatePartsWithDimensions("Interior Flush Sill Nosing Extension", "BU644", "Sill", 0, 0, -1.53125, 0, -dBottomTrackProfileCutLength, "LapHeadThrough", "LapSillThrough", "Interior Flush Sill Nosing Extension", oWindow, oAssembly, oInstructions)
                Else
                    CreatePartsWithDimensions("Interior Flush Sill Nosing Extension", "BU644", "Sill", 0, 0, -1.53125, 0, -1.53125, "LapHeadThrough", "LapSillThrough", "Interior Flush Sill Nosing Extension", oWindow, oAssembly, oInstructions)
                End If
            Next
        End If
        oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
        oInstructions.Add(New MultilevelBomInstruction("Color", "Black"))
        oInstructions.Add(New MultilevelBomInstruction("Finish Type", "Anodized"))

        If bIsCornerSection Then
            CreatePartsWithDimensions("Interior Flush Sill Nosing Extension Cap", "BU643", "Sill", 0, 0, -1.53125, 0, -dBottomTrackProfileCutLength, "LapHeadThrough", "LapSillThrough", "Interior Flush Sill Nosing Extension Cap", oWindow, oAssembly, oInstructions)
        Else
            CreatePartsWithDimensions("Interior Flush Sill Nosing Extension Cap", "BU643", "Sill", 0, 0, -1.53125, 0, -1.53125, "LapHeadThrough", "LapSillThrough", "Interior Flush Sill Nosing Extension Cap", oWindow, oAssembly, oInstructions)
        End If

        If Not bIsCornerSection Then
            ' The installation page string is passed where other calls pass a profile number. It
            ' is "2501", or "2503" when there is exactly one right panel and at least one pocket.
            sInstallationGuidePage = "2501"
            If iNumberOfRightPanels = 1 And iPocketConfig > 0 Then sInstallationGuidePage = "2503"

            ' The head trim extends by the side offsets, each reduced by 2.25 on a pocket side. An
            ' offset of 3 therefore becomes 0.75 there.
            dLeftUnit_LookStileOffset = deviceOffsets.LeftSideOffset
            If sPocketConfig = "Pocket on Both Sides" Or sPocketConfig = "Pocket on Left - OSV" Then dLeftUnit_LookStileOffset = dLeftUnit_LookStileOffset - (1.3125 + 0.9375)


            dRightUnit_LookStileOffset = deviceOffsets.RightSideOffset
            If sPocketConfig = "Pocket on Both Sides" Or sPocketConfig = "Pocket on Right - OSV" Then dRightUnit_LookStileOffset = dRightUnit_LookStileOffset - (1.3125 + 0.9375)

            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oInstructions.Add(New MultilevelBomInstruction("Interior Species", sInteriorSashSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            oInstructions.Add(New MultilevelBomInstruction("Color", sExteriorFrameColor_Interior))

            CreatePartsWithDimensions("Interior Head Trim", sInstallationGuidePage, "Head", 0, 0, dLeftUnit_LookStileOffset, 0, dRightUnit_LookStileOffset, "LapHeadThrough", "LapSillThrough", "Interior Trim", oWindow, oAssembly, oInstructions)

        End If


        'Left Interior Jamb

        If Not (sPocketConfig = "Pocket on Both Sides" Or sPocketConfig = "Pocket on Left - OSV") Then
            sInstallationGuidePage = "2502"
            If iNumberOfRightPanels = 1 And iPocketConfig > 0 Then sInstallationGuidePage = "2504"

            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oInstructions.Add(New MultilevelBomInstruction("Interior Species", sInteriorSashSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            oInstructions.Add(New MultilevelBomInstruction("Color", sExteriorFrameColor_Interior))

            CreatePartsWithDimensions("Interior LeftSide Jamb Trim", sInstallationGuidePage, "LeftSide", 0, -0.75, 0, -1.859375, 0, "LapHeadThrough", "LapSillThrough", "Interior Trim", oWindow, oAssembly, oInstructions)
        End If

        If Not bIsCornerSection Then      'Added code for corner

            If Not (sPocketConfig = "Pocket on Both Sides" Or sPocketConfig = "Pocket on Right - OSV") Then
                sInstallationGuidePage = "2502"
                If iNumberOfRightPanels = 1 And iPocketConfig > 0 Then sInstallationGuidePage = "2504"
                oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oInstructions.Add(New MultilevelBomInstruction("Interior Species", sInteriorSashSpecies))
                oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                oInstructions.Add(New MultilevelBomInstruction("Color", sExteriorFrameColor_Interior))

                CreatePartsWithDimensions("Interior RightSide Jamb Trim", sInstallationGuidePage, "RightSide", 0, -0.75, 0, -1.859375, 0, "LapHeadThrough", "LapSillThrough", "Interior Trim", oWindow, oAssembly, oInstructions)
            End If
        End If

        ' Track 1 is skipped, so covers are produced for tracks 2 through iTDC. Each pass starts
        ' its cover ends at fixed insets from the window's StartX/EndX (1.59375 for the head,
        ' 0.96875 for the sill) before the panel positions may override them.
        For iCurrentTrackDoorCount = 1 To iTDC
            If iCurrentTrackDoorCount > 1 Then 'Start at one's top corners
                dMeetingRailOSVStartPosition = oWindow.StartX + 1.59375
                dMeetingRailOSVEndPosition = oWindow.EndX - 1.59375
                dMeetingRailOSVSillStartPosition = oWindow.StartX + 0.96875
                dMeetingRailOSVSillEndPosition = oWindow.EndX - 0.96875

                If bIsCornerSection Then
                    dMeetingRailOSVSillEndPosition = oWindow.EndX - dBottomTrackProfileCutLength
                End If

                ' When the left side has at least as many panels as the current track number, the
                ' cover end is taken from a glass panel. With 3 left panels and track 2, it uses
                ' panel index 1 and starts 0.03125 past its EndX. Otherwise a left jamb cover of
                ' the frame's width is added.
                If iNumberOfLeftPanels >= iCurrentTrackDoorCount Then
                    iLeftMeetingRail = iNumberOfLeftPanels - iCurrentTrackDoorCount
                    dMeetingRailOSVStartPosition = oPartList.Item(iLeftMeetingRail).EndX + 0.03125
                    dMeetingRailOSVSillStartPosition = oPartList.Item(iLeftMeetingRail).EndX + 0.03125

                ElseIf sFrameThickness = "2 1/4""" Then
                    'Left jamb cover 2-1/4" wide
                    oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                    oInstructions.Add(New MultilevelBomInstruction("Color", sExteriorFrameColor))
                    oInstructions.Add(New MultilevelBomInstruction("Finish Type", sFinishType))
                    oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sColorKBCode))
                    oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviations))
                    oInstructions.Add(New MultilevelBomInstruction("Color_QA", sColor_QAS))

                    CreatePartsWithDimensions("2 1/4"" Jamb Cover LeftSide", "50579", "LeftSide", 0, -0.78125, 0, -1.890625, 0, "LapHeadThrough", "LapSillThrough", "Jamb Cover", oWindow, oAssembly, oInstructions)

                Else
                    'Left jamb cover 1-3/4" wide
                    oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                    oInstructions.Add(New MultilevelBomInstruction("Color", sExteriorFrameColor))
                    oInstructions.Add(New MultilevelBomInstruction("Finish Type", sFinishType))
                    oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sColorKBCode))
                    oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviations))
                    oInstructions.Add(New MultilevelBomInstruction("Color_QA", sColor_QAS))

                    CreatePartsWithDimensions("1 3/4"" Jamb Cover LeftSide", "50598", "LeftSide", 0, -0.78125, 0, -1.890625, 0, "LapHeadThrough", "LapSillThrough", "Jamb Cover", oWindow, oAssembly, oInstructions)
                End If

                ' The right end uses panel index (left count + track - 1). With 3 left panels and
                ' track 2 that is index 4, and the cover ends 0.03125 before its StartX. Without
                ' enough right panels, a non-corner unit gets a right jamb cover instead.
                If iNumberOfRightPanels >= iCurrentTrackDoorCount Then
                    iRightMeetingRail = iNumberOfLeftPanels + iCurrentTrackDoorCount - 1
                    dMeetingRailOSVEndPosition = oPartList.Item(iRightMeetingRail).StartX - 0.03125
                    dMeetingRailOSVSillEndPosition = oPartList.Item(iRightMeetingRail).StartX - 0.03125

                ElseIf Not bIsCornerSection Then
                    'Right jamb cover 2-1/4" wide
                    If sFrameThickness = "2 1/4""" Then
                        oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                        oInstructions.Add(New MultilevelBomInstruction("Color", sExteriorFrameColor))
                        oInstructions.Add(New MultilevelBomInstruction("Finish Type", sFinishType))
                        oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sColorKBCode))
                        oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviations))
                        oInstructions.Add(New MultilevelBomInstruction("Color_QA", sColor_QAS))

                        CreatePartsWithDimensions("2 1/4"" Jamb Cover RightSide", "50579", "RightSide", 0, -0.78125, 0, -1.890625, 0, "LapHeadThrough", "LapSillThrough", "Jamb Cover", oWindow, oAssembly, oInstructions)
                        'Right jamb cover 1-3/4" wide
                    Else
                        oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                        oInstructions.Add(New MultilevelBomInstruction("Color", sExteriorFrameColor))
                        oInstructions.Add(New MultilevelBomInstruction("Finish Type", sFinishType))
                        oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sColorKBCode))
                        oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviations))
                        oInstructions.Add(New MultilevelBomInstruction("Color_QA", sColor_QAS))

                        CreatePartsWithDimensions("1 3/4"" Jamb Cover RightSide", "50598", "RightSide", 0, -0.78125, 0, -1.890625, 0, "LapHeadThrough", "LapSillThrough", "Jamb Cover", oWindow, oAssembly, oInstructions)

                    End If
                End If

                If Not bIsCornerSection Then
                    'Jamb covers 2-1/4" wide
                    If sFrameThickness = "2 1/4""" Then
                        oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                        oInstructions.Add(New MultilevelBomInstruction("Color", sExteriorFrameColor))
                        oInstructions.Add(New MultilevelBomInstruction("Finish Type", sFinishType))
                        oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sColorKBCode))
                        oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviations))
                        oInstructions.Add(New MultilevelBomInstruction("Color_QA", sColor_QAS))

                        ' The head cover offsets are the negated distances from each window edge
                        ' to the cover ends. With StartX 0 and a start of 1.59375, the left
                        ' argument is -1.59375.
                        CreatePartsWithDimensions("2 1/4"" Jamb Cover Head", "50579", "Head", 0, 0, -(dMeetingRailOSVStartPosition - oWindow.StartX), 0, -(oWindow.EndX - dMeetingRailOSVEndPosition), "LapHeadThrough", "LapSillThrough", "Jamb Cover", oWindow, oAssembly, oInstructions)
                        'Jamb covers 1-3/4" wide
                    Else
                        oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                        oInstructions.Add(New MultilevelBomInstruction("Color", sExteriorFrameColor))
                        oInstructions.Add(New MultilevelBomInstruction("Finish Type", sFinishType))
                        oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sColorKBCode))
                        oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviations))
                        oInstructions.Add(New MultilevelBomInstruction("Color_QA", sColor_QAS))

                        CreatePartsWithDimensions("1 3/4"" Jamb Cover Head", "50598", "Head", 0, 0, -(dMeetingRailOSVStartPosition - oWindow.StartX), 0, -(oWindow.EndX - dMeetingRailOSVEndPosition), "LapHeadThrough", "LapSillThrough", "Jamb Cover", oWindow, oAssembly, oInstructions)

                    End If
                End If

                ' Sill covers use the sill positions, which a corner pulls in by the bottom
                ' allowance on the right. The same cover call is repeated with identical
                ' arguments.
                oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                oInstructions.Add(New MultilevelBomInstruction("Color", "Black"))
                oInstructions.Add(New MultilevelBomInstruction("Finish Type", "Anodized"))
                'Changed to BU643 from 50581
                CreatePartsWithDimensions("Sill Cover", "BU643", "Sill", 0, 0, -(dMeetingRailOSVSillStartPosition - oWindow.StartX), 0, -(oWindow.EndX - dMeetingRailOSVSillEndPosition), "LapHeadThrough", "LapSillThrough", "Sill Cover", oWindow, oAssembly, oInstructions)

                oInstructions.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                oInstructions.Add(New MultilevelBomInstruction("Color", "Black"))
                oInstructions.Add(New MultilevelBomInstruction("Finish Type", "Anodized"))
                'Changed to BU643 from 50581
                CreatePartsWithDimensions("Sill Cover", "BU643", "Sill", 0, 0, -(dMeetingRailOSVSillStartPosition - oWindow.StartX), 0, -(oWindow.EndX - dMeetingRailOSVSillEndPosition), "LapHeadThrough", "LapSillThrough", "Sill Cover", oWindow, oAssembly, oInstructions)

            End If
        Next


        'Screen
        If sScreenMaterial.Contains("Pleated Retractable Sliding Screen") Then

            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oInstructions.Add(New MultilevelBomInstruction("Interior Species", sInteriorSashSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            oInstructions.Add(New MultilevelBomInstruction("Color", sExteriorFrameColor_Interior))
            CreatePartsWithDimensions("Screen Track Cover Head", "2560", "Head", 0, 0, -0.6875, 0, -0.6875, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oInstructions)


            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oInstructions.Add(New MultilevelBomInstruction("Interior Species", "Oak"))
            oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            oInstructions.Add(New MultilevelBomInstruction("Color", sExteriorFrameColor_Interior))
            If sScreenType = "Brio T-Kit" Then
                CreatePartsWithDimensions("Screen Track Cover Sill", "2557", "Sill", 0, 0, -0.6875, 0, -0.6875, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oInstructions)
            ElseIf sScreenType = "Genius ZigZag" Then
                CreatePartsWithDimensions("Screen Track Cover Sill", "2559", "Sill", 0, 0, 0, 0, 0, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oInstructions)
            End If

            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oInstructions.Add(New MultilevelBomInstruction("Interior Species", sInteriorSashSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            oInstructions.Add(New MultilevelBomInstruction("Color", sExteriorFrameColor_Interior))
            If sScreenType = "Brio T-Kit" Then
                CreatePartsWithDimensions("Screen Track Cover LeftSide", "2550", "LeftSide", 0, -1.1875, 0, -3, 0, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oInstructions)
            ElseIf sScreenType = "Genius ZigZag" Then
                CreatePartsWithDimensions("Screen Track Cover LeftSide", "2572", "LeftSide", 0, -0.75, 0, -3, 0, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oInstructions)
            End If

            oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oInstructions.Add(New MultilevelBomInstruction("Interior Species", sInteriorSashSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            oInstructions.Add(New MultilevelBomInstruction("Color", sExteriorFrameColor_Interior))
            If sScreenType = "Brio T-Kit" Then
                CreatePartsWithDimensions("Screen Track Cover RightSide", "2550", "RightSide", 0, -1.1875, 0, -3, 0, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oInstructions)
            ElseIf sScreenType = "Genius ZigZag" Then
                CreatePartsWithDimensions("Screen Track Cover RightSide", "2572", "RightSide", 0, -0.75, 0, -3, 0, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oInstructions)
            End If

            ' A lever handle adds head, sill and side fillers, with the sill profile varied by
            ' frame thickness for the first screen type. Without a lever handle, only a sill
            ' filler is added.
            If sDoorHandleType.Contains("Lever") Then

                oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oInstructions.Add(New MultilevelBomInstruction("Interior Species", sInteriorSashSpecies))
                oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                oInstructions.Add(New MultilevelBomInstruction("Color", sExteriorFrameColor_Interior))
                If sScreenType = "Brio T-Kit" Then
                    CreatePartsWithDimensions("Screen Track Filler Head", "2552", "Head", 0, 0, -0.6875, 0, -0.6875, "LapHeadThrough", "LapSillThrough", "Screen Track Filler", oWindow, oAssembly, oInstructions)
                ElseIf sScreenType = "Genius ZigZag" Then
                    CreatePartsWithDimensions("Screen Track Filler Head", "2561", "Head", 0, 0, -0.6875, 0, -0.6875, "LapHeadThrough", "LapSillThrough", "Screen Track Filler", oWindow, oAssembly, oInstructions)
                End If

                oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oInstructions.Add(New MultilevelBomInstruction("Interior Species", "Oak"))
                oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                If sScreenType = "Brio T-Kit" Then
                    'Default if there is no frame thickness
                    If sFrameThickness = "2 1/4""" Then
                        CreatePartsWithDimensions("Screen Track Filler Sill", "2558", "Sill", 0, 0, -0.6875, 0, -0.6875, "LapHeadThrough", "LapSillThrough", "Screen Track Filler", oWindow, oAssembly, oInstructions)
                    Else
                        CreatePartsWithDimensions("Screen Track Filler Sill", "2555", "Sill", 0, 0, -0.6875, 0, -0.6875, "LapHeadThrough", "LapSillThrough", "Screen Track Filler", oWindow, oAssembly, oInstructions)
                    End If
                ElseIf sScreenType = "Genius ZigZag" Then
                    CreatePartsWithDimensions("Screen Track Filler Sill", "2562", "Sill", 0, 0, 0, 0, 0, "LapHeadThrough", "LapSillThrough", "Screen Track Filler", oWindow, oAssembly, oInstructions)
                End If

                oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oInstructions.Add(New MultilevelBomInstruction("Interior Species", sInteriorSashSpecies))
                oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                oInstructions.Add(New MultilevelBomInstruction("Color", sExteriorFrameColor_Interior))
                If sScreenType = "Brio T-Kit" Then
                    CreatePartsWithDimensions("Screen Track Filler LeftSide", "2553", "LeftSide", 0, -1.875, 0, -3, 0, "LapHeadThrough", "LapSillThrough", "Screen Track Filler", oWindow, oAssembly, oInstructions)
                ElseIf sScreenType = "Genius ZigZag" Then
                    CreatePartsWithDimensions("Screen Track Filler LeftSide", "2561", "LeftSide", 0, -0.75, 0, -2, 0, "LapHeadThrough", "LapSillThrough", "Screen Track Filler", oWindow, oAssembly, oInstructions)
                End If

                oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oInstructions.Add(New MultilevelBomInstruction("Interior Species", sInteriorSashSpecies))
                oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                oInstructions.Add(New MultilevelBomInstruction("Color", sExteriorFrameColor_Interior))
                If sScreenType = "Brio T-Kit" Then
                    CreatePartsWithDimensions("Screen Track Filler RightSide", "2553", "RightSide", 0, -1.875, 0, -3, 0, "LapHeadThrough", "LapSillThrough", "Screen Track Filler", oWindow, oAssembly, oInstructions)
                ElseIf sScreenType = "Genius ZigZag" Then
                    CreatePartsWithDimensions("Screen Track Filler RightSide", "2561", "RightSide", 0, -0.75, 0, -2, 0, "LapHeadThrough", "LapSillThrough", "Screen Track Filler", oWindow, oAssembly, oInstructions)
                End If

            Else

                oInstructions.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oInstructions.Add(New MultilevelBomInstruction("Interior Species", "Oak"))
                oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                If sScreenType = "Brio T-Kit" Then
                    'Default if there is no frame thickness
                    If sFrameThickness = "2 1/4""" Then
                        CreatePartsWithDimensions("Screen Track Filler Sill", "2556", "Sill", 0, 0, -0.6875, 0, -0.6875, "LapHeadThrough", "LapSillThrough", "Screen Track Filler", oWindow, oAssembly, oInstructions)
                    Else
                        CreatePartsWithDimensions("Screen Track Filler Sill", "2554", "Sill", 0, 0, -0.6875, 0, -0.6875, "LapHeadThrough", "LapSillThrough", "Screen Track Filler", oWindow, oAssembly, oInstructions)
                    End If
                ElseIf sScreenType = "Genius ZigZag" Then
                    CreatePartsWithDimensions("Screen Track Filler Sill", "2559", "Sill", 0, 0, 0, 0, 0, "LapHeadThrough", "LapSillThrough", "Screen Track Filler", oWindow, oAssembly, oInstructions)
                End If
            End If
        End If

        ' The sill weatherstrip length follows the sill track: width minus 1.875, or width minus
        ' 1.9375 on a corner. Four pieces are ordered per track, so 3 tracks give 12.
        dCutLength = oWindow.Width - 1.875
        If bIsCornerSection Then dCutLength = oWindow.Width - 0.625 - 1.3125

        dQuantity = iTDC * 4

        oInstructions.Add(New MultilevelBomInstruction("Cut Length", dCutLength))
        CreatePartByLookup(oAssembly, "Weatherstrip", "B5210", "5153510", "Sill Weatherstrip", dQuantity, strProductSequence:=sProductSequenceCode, oInstructionList:=oInstructions)

        If sPocketConfig = "Pocket on Both Sides" Or sPocketConfig = "Pocket on Left - OSV" Then
            ' The post interlock weatherstrip is the height + 0.015625 - 2.75. For 96 that is
            ' 93.265625. The quantity passed is the length divided by 12 and then by 1000, about
            ' 0.00777 here, while the pad is a quantity of 1.
            dCutLength = oWindow.Height + 0.015625 - 2.75
            dQuantity = 1

            oInstructions.Add(New MultilevelBomInstruction("Cut Length", dCutLength))
            oInstructions.Add(New MultilevelBomInstruction("Quantity", dQuantity))

            CreatePartByLookup(oAssembly, "Weatherstrip", "B5212", "5154340", "Left Side Post Interlock Weatherstrip", (dCutLength * dQuantity) / 12 / 1000, strProductSequence:=sProductSequenceCode, oInstructionList:=oInstructions)
            CreatePartByLookup(oAssembly, "Weatherstrip", "B5209", "5153670", "Left Side Post Interlock Pad", 1, "Black", strProductSequence:=sProductSequenceCode, oInstructionList:=oInstructions)
        End If

        If sPocketConfig = "Pocket on Both Sides" Or sPocketConfig = "Pocket on Right - OSV" Then
            dCutLength = oWindow.Height + 0.015625 - 2.75
            dQuantity = 1

            oInstructions.Add(New MultilevelBomInstruction("Cut Length", dCutLength))
            oInstructions.Add(New MultilevelBomInstruction("Quantity", dQuantity))

            CreatePartByLookup(oAssembly, "Weatherstrip", "B5212", "5154340", "Right Side Post Interlock Weatherstrip", (dCutLength * dQuantity) / 12 / 1000, strProductSequence:=sProductSequenceCode, oInstructionList:=oInstructions)
            CreatePartByLookup(oAssembly, "Weatherstrip", "B5209", "5153670", "Right Side Post Interlock Pad", 1, "Black", strProductSequence:=sProductSequenceCode, oInstructionList:=oInstructions)

        End If

        ' The crate is sized by the longest frame part: the height (plus 0.015625 when any pocket
        ' exists), or the width if that is larger. A 96 high, 144 wide unit gives 144.
        If Not bIsCornerSection Then
            dCutLength = oWindow.Height
            If iPocketConfig > 0 Then dCutLength = dCutLength + 0.015625
            If dCutLength < oWindow.Width Then dCutLength = oWindow.Width

            dCutLength_Track = GetSlideWorksCutToLengthPartCosting(oWindow, "Crate", dCutLength)

            sCutDescription = "Longest Part: " & FormatLengthForSlideWorksPO(dCutLength) & _
                ", Frame Info: " & sFrameThickness & ", " & sCutDescriptionTrack & _
                ", (Reference " & sCutDescriptionFrameSize & ", " & sCutDescriptionHinging & ")"

            oInstructions.Add(New MultilevelBomInstruction("Vendor", "SlideWorks"))
            oInstructions.Add(New MultilevelBomInstruction("PurchaseDescription", "Multi Slide Crate, " & sCutDescription))
            oInstructions.Add(New MultilevelBomInstruction("Price", ConvertPriceFromSingleToString(dCutLength_Track)))
            oInstructions.Add(New MultilevelBomInstruction("Cost", ConvertPriceFromSingleToString(dCutLength_Track)))

            oInstructions.Add(New MultilevelBomInstruction("Purchased Leadtime", 15))

            CreatePartByLookup(oAssembly, "DoorComponent", "BHDMS", "DoorComponent-SlideWorks", "Multi Slide Crate", 1, strPartType:="Crate", strProductSequence:=sProductSequenceCode, oInstructionList:=oInstructions)
        End If


        'Rotated Comp Segments - DO NOT STATIC THIS VALUE.  IT WILL CHANGE
        For Each oPart As MultilevelBomPart In oAssembly.Parts
            If CBool(oPart.Instructions.Item("Cut Length") Is Nothing) Then
                CompSegments = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(FrameSegments, WoodGetFrameCompSettings(oAssembly, oPart))

                RotatedCompSegments = RotateCompSegments(CompSegments)

                WoodPopulateGeoBomInstructionValues(oWindow, oAssembly, oPart, RotatedCompSegments)
            End If
        Next

    End Sub
#End Region

End Class
