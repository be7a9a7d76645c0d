' Builds the exterior casing and accessory bill of materials for a mulled window group. It draws
' on the wrapping's Casing-Jambs-Trim answers and on the first window's exterior finish answers.
' The single method reads those answers, gets the group's component segments, and creates one
' dimensioned part per segment, skipping door sills. It then revisits every part to fill in
' lengths, orientation, color, stock length and quantity. Series-specific passes add brickmold
' supports, sill nose plugs, can fasteners or splash end plugs to the same MultilevelBom, which
' then gets a cart name and is appended to common.MultiLevelBOM. Local strings such as ecType,
' ecAssembly and ecExterior are reassigned along the way and steer the later passes.
Option Strict Off
Imports TormeVex
Imports System.Windows.Forms
Imports WeltaRia.AWindow
Imports WeltaRia.Window
Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Data.SqlClient
Imports WeltaRia
Imports ZALDETIA.DataAccessInterface


Partial Public Class BillOfMaterials_Wrapping
    Inherits WeltaRia.VSAPKLibrary

#Region "Exterior Casing/Accessories"

    ''' <summary>
    ''' Only the first window of its sub-mull group produces parts, so a group yields one exterior
    ''' casing BOM however many of its windows call this. When no component segments are found,
    ''' nothing is added to common.MultiLevelBOM.
    ''' </summary>
    Private Sub VinylAddExteriorCasingParts(ByVal common As WeltaRia.AVSACommon) 'must be run BEFORE ADP parts are popped

        ' The group is looked up from the first window, and the test below compares by reference
        ' with IsNot, so a window that is not the first entry of its group's WIDs list returns
        ' without building anything.
        Dim submullGroups(0) As MullHelpers.SubMullGroup
        submullGroups(0) = MullHelpers.GetSMGFromWindow(common.Windows(0))
        If submullGroups(0).WIDs(0) IsNot common.Windows(0) Then
            'only run this function once, for the top-left unit or unit connected to TJ
            Exit Sub
        End If
        ' isRadiusHead is reset for each window in the loop below, so at any moment it describes
        ' only the window being examined.
        Dim isRadiusHead As Boolean = False
        Dim isExternalVendorUnit As Boolean = False
        Dim hasVerticalMull As Boolean = False
        Dim isSlidingDoor As Boolean = False
        Dim isExteriorDoor As Boolean = False
        ' Numbers parts for the Part Identifier instruction; it is reset to zero before each
        ' numbering pass.
        Dim localPartCount As Integer
        'casing code section
        Dim myWrapping As WeltaRia.VSAWrapping
        myWrapping = common.Windows(0).ParentWrapping
        'used for exterior casing/accessories parts codes
        Dim ecType As String
        Dim ecAllFourSides As String
        Dim ecApply As String
        Dim ecHype As String
        Dim ecHypeCustSize As String
        Dim ecSill As String
        Dim ecCasingText As String
        Dim ecAssembly As String
        Dim ecExterior As String
        Dim ecExtColor As String
        Dim ecExtCoating As String
        Dim ecExtCoatingColor As String
        Dim ecInstallPrep As String
        Dim ecFinishing As String
        Dim questionCode As String
        questionCode = "Casing-Jambs-Trim"
        ' Each answer comes from the Casing-Jambs-Trim question on the first window's parent
        ' wrapping, so every window in the group shares these choices. ecType picks the accessory
        ' profile and is changed to Frame Expander later for the sill frame expander install prep.
        ecType = CommonConstants.GetQuestionCurrentBackEndValue(myWrapping, questionCode, "Exterior Casing/Accessories")
        myWrapping = common.Windows(0).ParentWrapping
        questionCode = "Casing-Jambs-Trim"
        ecAllFourSides = CommonConstants.GetQuestionCurrentBackEndValue(myWrapping, questionCode, "Casing All 4 Sides")
        myWrapping = common.Windows(0).ParentWrapping
        questionCode = "Casing-Jambs-Trim"
        ecApply = CommonConstants.GetQuestionCurrentBackEndValue(myWrapping, questionCode, "Apply Exterior Casing/Accessories")
        myWrapping = common.Windows(0).ParentWrapping
        questionCode = "Casing-Jambs-Trim"
        ecHype = CommonConstants.GetQuestionCurrentBackEndValue(myWrapping, questionCode, "Extended Horns")
        myWrapping = common.Windows(0).ParentWrapping
        questionCode = "Casing-Jambs-Trim"
        ecHypeCustSize = CommonConstants.GetQuestionCurrentBackEndValue(myWrapping, questionCode, "Custom Extended Horns Size")
        myWrapping = common.Windows(0).ParentWrapping
        questionCode = "Casing-Jambs-Trim"
        ecSill = CommonConstants.GetQuestionCurrentBackEndValue(myWrapping, questionCode, "Sill Nosing")
        myWrapping = common.Windows(0).ParentWrapping
        questionCode = "Casing-Jambs-Trim"
        ecInstallPrep = CommonConstants.GetQuestionCurrentBackEndValue(myWrapping, questionCode, "Installation Prep")
        myWrapping = common.Windows(0).ParentWrapping
        questionCode = "Casing-Jambs-Trim"
        ecFinishing = CommonConstants.GetQuestionCurrentBackEndValue(myWrapping, questionCode, "Prep for Installation")
        ecCasingText = ""
        ecExtColor = ""
        ' Exterior color, coating flag and coating color are read from the window itself rather
        ' than from the wrapping. The assembly name is the series name and serves as the lookup
        ' key for attribute group 214; it is reassigned later for Teutonic sliding doors.
        ecExterior = CommonConstants.GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Exterior Color")
        ecAssembly = common.Windows(0).SeriesName.ToString
        ecExtCoating = CommonConstants.GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Exterior Coating")
        ecExtCoatingColor = CommonConstants.GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Exterior Coating Color")
        ' When coating is on but no coating color was answered, the casing/accessories coating
        ' color is used instead; it is written onto each part only when it is not None.
        If ecExtCoating = "Yes" And ecExtCoatingColor = "" Then
            ecExtCoatingColor = CommonConstants.GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Exterior Coating Casing/Accessories Color")
        End If
        Dim ecExteriorDesc As String
        Dim ecExteriorColor As String
        Dim ecFrameExteriorDesc As String
        Dim ecFrameExteriorColor As String
        ' The frame base color is compared below with the casing color to build the two-part color
        ' description used by Forgent-style parts.
        ecFrameExteriorDesc = GetSpeciesFinishColorDescription(common.Windows(0), "Frame", "Exterior").BaseColor
        ecFrameExteriorColor = GetSpeciesFinishColorDescription(common.Windows(0), "Frame", "Exterior").Color
        ecExteriorColor = GetSpeciesFinishColorDescription(common.Windows(0), "Exterior Casing/Accessories", "Exterior").Color
        ecExteriorDesc = ""
        Dim extTjSubText As String
        Dim extTjSubText2 As String
        Dim ecComponentText As String
        Dim ecComponentText2 As String
        ' ecComponentText2 holds the sill nosing color text and extTjSubText2 the casing color
        ' text. Both start empty, so series without a color rule get no color suffix. Both keep
        ' their last loop value when the parts are revisited later.
        ecComponentText2 = ""
        extTjSubText2 = ""
        Dim ecACCColor As String 'for flat jamb that needs a accessory
        ' This BOM collects every part made below, including plugs and fasteners, and is added to
        ' the common object only at the very end.
        Dim myMultiBom As MultilevelBom
        Dim rectHead As String
        Dim rectSill As String
        Dim myCompSegments() As CompSegment
        myMultiBom = New MultilevelBom("Exterior Casing/Accessories", 1)
        ' Segments cover every window in the group. A Nothing result leaves the method before any
        ' BOM is built or added.
        myCompSegments = GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(submullGroups(0).WIDs))
        If myCompSegments Is Nothing Then
            Exit Sub
        End If
        ' Segments are reordered by RotateCompSegments before parts are built, and again after
        ' each length calculation below.
        myCompSegments = RotateCompSegments(myCompSegments)
        Dim mull As WeltaRia.Mull
        'first determine if there are any external vendor units that are not EDS
        isExternalVendorUnit = False
        hasVerticalMull = False
        isSlidingDoor = False
        isExteriorDoor = False
        Dim currWindow As WeltaRia.AWindow
        For Each currWindow In submullGroups(0).WIDs
            If CC_IsRadiusHead(currWindow) Then
                isRadiusHead = True
            Else
                isRadiusHead = False
            End If
            If CC_IsExternalVendorUnit(currWindow) Then
                isExternalVendorUnit = True
            End If
            ' A window counted as a sliding door is not also tested as an exterior door. Either
            ' flag causes sill segments to be skipped.
            If CC_IsSlidingDoor(currWindow) = True Then
                isSlidingDoor = True
            ElseIf CC_IsExteriorDoor(currWindow) = True Then
                isExteriorDoor = True
            End If
            ' Vertical mulls are searched only while the current window is a radius head. If one
            ' is found, the radius head parts are combined after lengths are set.
            If isRadiusHead = True Then
                For Each mull In submullGroups(0).Mulls
                    If mull.MullOrientation = MullOrientations.VerticalMull Then
                        hasVerticalMull = True
                    End If
                Next
            End If
        Next
        ' Forgent units, and Teutonic sliding doors, describe color as a pair. With frame base
        ' Cloud, a Silver casing gives "Silver | Cloud" and a Bronze casing gives "Bronze |
        ' Sahara". A Cloud or Sahara casing stays single. A casing color equal to the frame base
        ' color uses the frame base color.
        If (common.Windows(0).SeriesName = "Forgent Series") Or (common.Windows(0).SeriesName = "Teutonic Series" And isSlidingDoor = True) Then
            If ecExteriorColor <> ecFrameExteriorDesc Then
                If ecExteriorColor = "Cloud" Then
                    ecExteriorDesc = ecExteriorColor
                ElseIf ecExteriorColor = "Sahara" Then
                    ecExteriorDesc = ecExteriorColor
                ElseIf ecExteriorColor = "Silver" Or ecExteriorColor = "Moondance" Then
                    ecExteriorDesc = ecExteriorColor & " | Cloud"
                Else
                    ecExteriorDesc = ecExteriorColor & " | Sahara"
                End If
            Else
                ecExteriorDesc = ecFrameExteriorDesc
            End If
        End If
        ' extTjSubText is the key passed to VinylGetExteriorAccessoryPartOffsets. Without all four
        ' sides but with a sill nosing, the type gains " w/Standard Sill Nosing". For Exterior
        ' Frame Extrusion the actual sill answer replaces that text, giving "Exterior Frame
        ' Extrusion w/" followed by the sill name.
        extTjSubText = ecType
        If ecAllFourSides <> "Yes" And ecSill <> "" Then
            extTjSubText = extTjSubText & " w/Standard Sill Nosing"
        End If
        If ecAllFourSides <> "Yes" And ecSill <> "" And ecType = "Exterior Frame Extrusion" Then
            extTjSubText = ecType & " w/" & ecSill
        End If
        ecComponentText = ""
        ecACCColor = ""
        ' These hold the offsets and depth for the current segment. maxDepth is set only for the
        ' four named orientations, so any other orientation reuses the previous segment's depth.
        Dim minHeight As Single
        Dim minWidth As Single
        Dim maxHeight As Single
        Dim maxWidth As Single
        Dim maxDepth As Single
        minHeight = 0
        minWidth = 0
        maxHeight = 0
        maxWidth = 0
        maxDepth = 0
        ' Miter is only the starting value; rectHead and rectSill are overwritten from the cut
        ' settings of every segment that builds a part.
        rectHead = "Miter"
        rectSill = "Miter"
        localPartCount = 0
        For Each mySegment As CompSegment In myCompSegments
            ' Doors carry no casing at the sill, so sill segments of sliding or exterior doors
            ' build nothing and take no part number.
            If (isSlidingDoor = True Or isExteriorDoor = True) And mySegment.Orientation = Orientation.Sill Then
            Else
                ' A sill with a sill nosing answer is built from the sill nosing profile. Its
                ' attribute code decides the color text: MW038 takes the paired description, MW131
                ' the plain casing color. Any other code leaves the sill color text from before.
                If mySegment.Orientation = Orientation.Sill And ecSill <> "" Then
                    ecACCColor = PK_LookupAttribute(common.Windows(0), "214", ecAssembly, "Exterior Accessory", ecSill)
                    If ecACCColor = "MW038" Then
                        ecComponentText2 = ecExteriorDesc
                    ElseIf ecACCColor = "MW131" Then
                        ecComponentText2 = ecExteriorColor
                    End If
                    ecComponentText = ecSill & " " & ecComponentText2
                Else
                    ' For a Teutonic sliding door the assembly key becomes Forgent Series. The
                    ' change lasts for the rest of the method, so the Forgent-only brickmold
                    ' support, sill nose plug and can fastener passes below also run for that
                    ' unit.
                    If common.Windows(0).SeriesName = "Teutonic Series" Then
                        If isSlidingDoor = True Then
                            ecAssembly = "Forgent Series"
                        End If
                    End If
                    ' Head and side segments, and sills without a sill nosing, look up their
                    ' attribute code from the casing type.
                    ecACCColor = PK_LookupAttribute(common.Windows(0), "214", ecAssembly, "Exterior Accessory", ecType)
                    If ecAssembly = "Forgent Series" Then
                        ' With the sill frame expander install prep, only the sill segment yields
                        ' a part, coded MW039; the other segments are skipped with Continue For.
                        ' ecType stays Frame Expander for the rest of the method, which enables
                        ' the stock length cap in the part loop.
                        If ecInstallPrep = "Remove Fin and Drill with Sill Frame Expander" Then
                            If mySegment.Orientation = Orientation.Sill Then
                                ecACCColor = "MW039"
                                ecType = "Frame Expander"
                                extTjSubText = ecType
                                extTjSubText2 = ecExteriorDesc
                            Else
                                Continue For
                            End If
                        Else
                            ' The attribute code decides which color text follows the casing.
                            ' Codes in the first group take the paired description and MW130 the
                            ' plain casing color. Other codes keep the text from the previous
                            ' segment.
                            Select Case ecACCColor
                                Case "MW023", "MW024", "MW037", "MW038", "MW039"
                                    extTjSubText2 = ecExteriorDesc
                                Case "MW130"
                                    extTjSubText2 = ecExteriorColor
                            End Select
                        End If
                    End If
                    ' Example: ecType 2" Brickmould, a Head segment and color "Bronze | Sahara"
                    ' give the description 2" Brickmould Head Bronze | Sahara.
                    ecComponentText = ecType & " " & mySegment.Orientation.ToString & " " & extTjSubText2
                End If
                Dim casingCutInstruction As CompSettings
                ' Offsets are looked up by the segment's orientation name plus the sub text. Sill
                ' and head offsets become the height bounds, and left and right side offsets
                ' become the width bounds.
                casingCutInstruction = VinylGetExteriorAccessoryPartOffsets(common, mySegment.Orientation.ToString, extTjSubText)
                minHeight = casingCutInstruction.SillO
                maxHeight = casingCutInstruction.HeadO
                minWidth = casingCutInstruction.LeftSideO
                maxWidth = casingCutInstruction.RightSideO
                rectHead = casingCutInstruction.RectHead.ToString
                rectSill = casingCutInstruction.RectSill.ToString
                ' The part's thickness is taken from the side that matches this segment.
                Select Case mySegment.Orientation
                    Case Orientation.Sill
                        maxDepth = casingCutInstruction.SillT
                    Case Orientation.Head
                        maxDepth = casingCutInstruction.HeadT
                    Case Orientation.LeftSide
                        maxDepth = casingCutInstruction.LeftSideT
                    Case Orientation.RightSide
                        maxDepth = casingCutInstruction.RightSideT
                End Select
                ' The MW038 sill nosing part is labelled with the sill answer. Every other part
                ' gets the casing type, which by now may read Frame Expander.
                If ecACCColor = "MW038" Then
                    ecCasingText = ecSill
                Else
                    ecCasingText = ecType
                End If
                ' The new part is appended to myMultiBom.Parts. Each following instruction call
                ' reaches it by taking the last element of that list.
                CreatePartsWithDimensions(ecComponentText, ecACCColor, mySegment.Orientation.ToString, maxDepth, _
                minHeight, minWidth, maxHeight, maxWidth, rectHead, _
                rectSill, ecCasingText, _
                common.Windows(0), myMultiBom)
                ' For a sliding door the counter is bumped once before the first part, so
                ' numbering starts at 2: head, left and right get 2, 3 and 4.
                If isSlidingDoor = True Then
                    If localPartCount = 0 Then
                        localPartCount += 1
                    End If
                End If
                localPartCount += 1
                AddBomPartInstruction(myMultiBom.Parts(myMultiBom.Parts.Count - 1), myMultiBom, "Part Identifier", localPartCount)
                ' Teutonic 2 1/8" Brickmould also needs an insert strip on every built segment
                ' except a sill using Standard Sill Nosing. The strip gets the same offsets, depth
                ' and Part Identifier as its brickmould piece.
                If common.Windows(0).SeriesName = "Teutonic Series" And ecType = "2 1/8"" Brickmould" Then
                    If ecSill = "Standard Sill Nosing" And mySegment.Orientation = Orientation.Sill Then
                    Else
                        CreatePartsWithDimensions("Insert Strip " & mySegment.Orientation.ToString, "245114", mySegment.Orientation.ToString, maxDepth, _
                                 minHeight, minWidth, maxHeight, maxWidth, rectHead, _
                                 rectSill, "Insert Strip", _
                                 common.Windows(0), myMultiBom)
                        AddBomPartInstruction(myMultiBom.Parts(myMultiBom.Parts.Count - 1), myMultiBom, "Part Identifier", localPartCount)
                    End If
                End If
                ' Part Class goes on the last part added in this pass, which is the insert strip
                ' when one was just created.
                If ecACCColor = "MW130" Or ecACCColor = "MW131" Then
                    AddBomPartInstruction(myMultiBom.Parts(myMultiBom.Parts.Count - 1), myMultiBom, "Part Class", "Aluminum Extrusion")
                End If
            End If
        Next
        ' Lengths are worked out per part. CalcCompLengths applies that part's comp settings to
        ' the group's segments, and the reordered result is written into the part's geometry
        ' instructions. The helper instructions used only for that calculation are then removed.
        For Each bomPart As TormeVex.MultilevelBomPart In myMultiBom.Parts
            Dim compSegCalcLength() As CompSegment
            compSegCalcLength = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(myCompSegments, VinylGetExteriorAccessoryCompSettings(myMultiBom, bomPart))
            Dim renumberedSegments() As CompSegment
            renumberedSegments = RotateCompSegments(compSegCalcLength)
            VinylPopulateGeoBomInstructionValues_New(common.Windows(0), myMultiBom, bomPart, renumberedSegments)
            RemoveLengthCalculationPartInstructions(bomPart.Instructions)
            'this will just for accessory methods companies that are not using the enhanced linear accessory methods
            If Not bomPart.Instructions("Part Orientation") Is Nothing Then
                ' Part Orientation is reduced to a direction: Head and Sill become Horizontal, and
                ' LeftSide and RightSide become Vertical. Other values stay as they are.
                If bomPart.Instructions("Part Orientation").Value = "Head" Or bomPart.Instructions("Part Orientation").Value = "Sill" Then
                    bomPart.Instructions("Part Orientation").Value = "Horizontal"
                ElseIf bomPart.Instructions("Part Orientation").Value = "LeftSide" Or bomPart.Instructions("Part Orientation").Value = "RightSide" Then
                    bomPart.Instructions("Part Orientation").Value = "Vertical"
                End If
            End If
            ' Orientation is added only when missing, and copies the already reduced Part
            ' Orientation value.
            If Not bomPart.Instructions("Orientation") Is Nothing Then
            Else
                AddBomPartInstruction(bomPart, myMultiBom, "Orientation", bomPart.Instructions("Part Orientation").Value)
            End If
            ' Color comes from the text left by the segment loop: MW038 sill nosing parts take the
            ' sill color text, and all other parts take the last casing color text. ecExterior is
            ' overwritten here, so after this loop it holds the last part's color.
            If bomPart.ID = "MW038" Then
                ecExterior = ecComponentText2
            Else
                ecExterior = extTjSubText2
            End If
            AddBomPartInstruction(bomPart, myMultiBom, "Color", ecExterior)
            ' White and Beige append a digit to the part ID, so MW130 becomes MW1303 in White and
            ' MW1305 in Beige. Other colors leave the ID alone. A part with an empty ID becomes
            ' CustomSpecialOrderPart instead.
            If bomPart.ID <> "" Then
                If ecExterior = "White" Then
                    bomPart.ID = bomPart.ID & "3"
                End If
                If ecExterior = "Beige" Then
                    bomPart.ID = bomPart.ID & "5"
                End If
            Else
                bomPart.ID = "CustomSpecialOrderPart"
            End If
            AddBomPartInstruction(bomPart, myMultiBom, "Accessory Applied", ecApply)
            ' The answers No and Component Back-Order mean the casing is not applied at the
            ' factory, so the part is also flagged as loose.
            If ecApply = "No" Or ecApply = "Component Back-Order" Then
                AddBomPartInstruction(bomPart, myMultiBom, "Loose Exterior Casing/Accessories", "Yes")
            End If
            Dim bomPartProfile As String
            bomPartProfile = ""
            ' Stock length comes from attribute group 215: Attr1 is matched to the part's Profile
            ' and Attr2 is read. Single quotes in the profile are doubled before it is placed
            ' between quotes in the SQL text.
            If Not bomPart.Instructions("Profile") Is Nothing Then
                bomPartProfile = bomPart.Instructions("Profile").Value
            End If
            Dim vBOMAttSQL As String
            vBOMAttSQL = "SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = 215 AND Attr1 = '" & Replace(bomPartProfile, "'", "''") & "'"
            Dim vBOMLength As String
            vBOMLength = DataLookupAttr(vBOMAttSQL, "Attr2")
            AddNewPartInstruction(bomPart, myMultiBom, "Part Length", vBOMLength)
            If ecExtCoating = "Yes" And ecExtCoatingColor <> "None" Then
                AddBomPartInstruction(bomPart, myMultiBom, "Exterior Coating Color", ecExtCoatingColor)
            End If
            If ecApply = "No" Or ecApply = "Component Back-Order" Then
                'adding new part if the part is just being sold as material only
                If ecType = "Frame Expander" Then
                    Dim partCutInstructionVal As String
                    partCutInstructionVal = GetInstructionValues(bomPart.Instructions("Cut Length"))
                    If IsNumeric(partCutInstructionVal) And IsNumeric(vBOMLength) Then
                        If CSng(partCutInstructionVal) > CSng(vBOMLength) Then
                            Dim partInstructionValueFI As Object
                            partInstructionValueFI = GetInstructionValues(bomPart.Instructions("Part Length (Fractional Inches)"))
                            If Not bomPart.Instructions("Cut Length") Is Nothing Then
                                bomPart.Instructions("Cut Length").Value = vBOMLength
                            End If
                            If Not bomPart.Instructions("Cut Length (Fractional Inches)") Is Nothing Then
                                bomPart.Instructions("Cut Length (Fractional Inches)").Value = CStr(partInstructionValueFI)
                            End If
                            If Not bomPart.Instructions("Quantity") Is Nothing Then
                                bomPart.Instructions("Quantity").Value = CStr(2) 'reset the quantity to therefore 2 and not 1
                            End If
                            bomPart.Value = 2
                        End If
                    End If
                End If
            End If
            ' Other parts get a fractional quantity of stock used: a cut of 48 over a stock of 192
            ' gives 0.25. If the ratio's text reads Infinity, as a zero stock length produces, the
            ' quantity is left unchanged. Parts already set to 2 skip this step.
            If Not (bomPart.Value > 1) Then
                If (Not bomPart.Instructions("Part Length") Is Nothing) And (Not bomPart.Instructions("Cut Length") Is Nothing) Then
                    If IsNumeric(bomPart.Instructions("Part Length").Value) And IsNumeric(bomPart.Instructions("Cut Length").Value) Then
                        Dim myCutLength As Single
                        Dim myStockLength As Single
                        Dim RoundOp As Single
                        myCutLength = bomPart.Instructions("Cut Length").Value
                        myStockLength = bomPart.Instructions("Part Length").Value
                        RoundOp = myCutLength / myStockLength
                        If CStr(RoundOp) <> "Infinity" Then
                            bomPart.Value = CSng(CStr(RoundOp))
                        End If
                    End If
                End If
            End If
            ' Component part instructions are added only after quantity, color and stock length
            ' are final.
            AddComponentPartsInstructions_WrappingParts(bomPart, myMultiBom)
            ' In groups with an external vendor unit, parts with a Radius instruction become
            ' special order vendor components. Their original ID is kept in a Part Number
            ' instruction.
            If isExternalVendorUnit = True Then
                If bomPart.Instructions("Radius") Is Nothing Then
                Else
                    Dim partNumberHolder As String
                    partNumberHolder = bomPart.ID
                    bomPart.ID = "WindowComponent-Fentech"
                    bomPart.SpecialOrder = True
                    AddNewPartInstruction(bomPart, myMultiBom, "Part Number", partNumberHolder)
                End If
            End If
            'adding the extended horns to the Nosings
            If Not bomPart.Instructions("Cut Length") Is Nothing Then
                ' Only sill nosing parts with a numeric cut length get horns. "6" on Each Side"
                ' adds 12. Custom adds twice the custom size: 1 1/2 becomes 1.5 and adds 3, so a
                ' cut length of 36 becomes 39. The fractional text is then rebuilt with an inch
                ' mark. A total of zero or less changes nothing.
                If bomPart.Description.Contains("Sill Nosing") Then
                    If IsNumeric(bomPart.Instructions("Cut Length").Value) Then
                        Dim tempHornOffset As Single
                        Dim customHornSize As Single
                        tempHornOffset = 0
                        Dim tempHornOffsetString As String
                        If ecHype = "6"" on Each Side" Then
                            tempHornOffset = tempHornOffset + 12
                        ElseIf ecHype = "Custom" Then
                            myWrapping = common.Windows(0).ParentWrapping
                            questionCode = "Casing-Jambs-Trim"
                            tempHornOffsetString = CommonConstants.GetQuestionCurrentBackEndValue(myWrapping, questionCode, "Custom Extended Horns Size")
                            customHornSize = CSng(Frac2Num(tempHornOffsetString))
                            tempHornOffset = tempHornOffset + (customHornSize * 2)
                        End If
                        'need to check extended horn to see if less than 0
                        If tempHornOffset > 0 Then
                            bomPart.Instructions("Cut Length").Value = CDbl(bomPart.Instructions("Cut Length").Value) + tempHornOffset
                            Dim fractionalString As String
                            fractionalString = GeneralMath.ConvertDecimalToFraction(CSng(bomPart.Instructions("Cut Length").Value)) & """"
                            bomPart.Instructions("Cut Length (Fractional Inches)").Value = fractionalString
                        End If
                    End If
                End If
            End If
        Next
        ' Octagon units have their accessory lengths overridden only after the general length pass
        ' has run.
        If CC_IsOctagon(common.Windows(0)) Then
            OverrideOctogonAccessoryPartLengths(common, myMultiBom)
        End If
        ' Combining happens after lengths are set, because it relies on the vertical mull found in
        ' a radius head group.
        If hasVerticalMull Then
            CombineRadiusHeadParts(myMultiBom)
        End If
        'adding in the window component for sill nose
        'this code is for working the Exterior casing/accessories code for the TJ 
        For Each radiusHeadPart As MultilevelBomPart In myMultiBom.Parts
            ' Only the first part with both RemoveAssembly and Radius instructions is used. Its
            ' instructions, minus RemoveAssembly, go onto a new special order part added to the
            ' first vendor unit in the group whose first BOM is named Unit. The outer loop then
            ' ends, whatever the inner search found.
            If Not radiusHeadPart.Instructions("RemoveAssembly") Is Nothing And Not radiusHeadPart.Instructions("Radius") Is Nothing Then
                For Each bomWindow As AWindow In submullGroups(0).WIDs
                    If CC_IsFenTechUnit(bomWindow) Then
                        If bomWindow.MultiLevelBOM.Count > 0 Then
                            If bomWindow.MultiLevelBOM(0).Name = "Unit" Then
                                Dim RemoveComponentBomPart As MultilevelBomPart
                                RemoveComponentBomPart = New MultilevelBomPart("WindowComponent-Fentech", 1)
                                For Each Assemblyinstructionpart As MultilevelBomInstruction In radiusHeadPart.Instructions
                                    If Assemblyinstructionpart.Name <> "RemoveAssembly" Then
                                        RemoveComponentBomPart.Instructions.Add(Assemblyinstructionpart)
                                    End If
                                Next
                                RemoveComponentBomPart.SpecialOrder = True
                                RemoveComponentBomPart.Description = "Special Order Radius Exterior Accessory"
                                bomWindow.MultiLevelBOM(0).Parts.Add(RemoveComponentBomPart)
                                Exit For
                            End If
                        End If

                    End If
                Next
                Exit For
            End If
        Next
        ' The brickmold support pass needs four things: a Forgent assembly key, which includes
        ' Teutonic sliding doors switched above; a sliding door; 2" Brickmould or 3 1/2" Flat
        ' Casing; and either no finishing prep or drill-only install prep.
        If ecAssembly = "Forgent Series" Then
            If isSlidingDoor = True Then
                If (ecType = "2"" Brickmould" Or ecType = "3 1/2"" Flat Casing") And (ecFinishing = "No" Or ecInstallPrep = "Drill for Installation Only") Then
                    ' Numbering restarts, so supports also start at 2. Head, left and right get 2,
                    ' 3 and 4, the same identifiers as the matching casing parts.
                    localPartCount = 0
                    For Each mySegment As CompSegment In myCompSegments
                        ' This pass runs only for sliding doors, so every sill segment is skipped
                        ' here.
                        If (isSlidingDoor = True Or isExteriorDoor = True) And mySegment.Orientation = Orientation.Sill Then
                        Else
                            ' Supports use the fixed accessory name Brickmold Support for both the
                            ' attribute lookup and the offset lookup, and their color is always
                            ' Black.
                            ecACCColor = PK_LookupAttribute(common.Windows(0), "214", ecAssembly, "Exterior Accessory", "Brickmold Support")
                            ecExtColor = "Black"
                            ecCasingText = "Brickmold Support"
                            ecComponentText = ecCasingText & " " & mySegment.Orientation.ToString & " " & ecExtColor
                            extTjSubText = ecType
                            Dim casingCutInstruction As CompSettings
                            casingCutInstruction = VinylGetExteriorAccessoryPartOffsets(common, mySegment.Orientation.ToString, ecCasingText)
                            minHeight = casingCutInstruction.SillO
                            maxHeight = casingCutInstruction.HeadO
                            minWidth = casingCutInstruction.LeftSideO
                            maxWidth = casingCutInstruction.RightSideO
                            rectHead = casingCutInstruction.RectHead.ToString
                            rectSill = casingCutInstruction.RectSill.ToString
                            Select Case mySegment.Orientation
                                Case Orientation.Sill
                                    maxDepth = casingCutInstruction.SillT
                                Case Orientation.Head
                                    maxDepth = casingCutInstruction.HeadT
                                Case Orientation.LeftSide
                                    maxDepth = casingCutInstruction.LeftSideT
                                Case Orientation.RightSide
                                    maxDepth = casingCutInstruction.RightSideT
                            End Select
                            CreatePartsWithDimensions(ecComponentText, ecACCColor, mySegment.Orientation.ToString, maxDepth, _
                            minHeight, minWidth, maxHeight, maxWidth, rectHead, _
                            rectSill, ecCasingText, _
                            common.Windows(0), myMultiBom)
                            If localPartCount = 0 Then
                                localPartCount += 1
                            End If
                            localPartCount += 1
                            AddBomPartInstruction(myMultiBom.Parts(myMultiBom.Parts.Count - 1), myMultiBom, "Part Identifier", localPartCount)
                        End If
                    Next
                    ' Only parts whose description holds Brickmold Support are revisited, so
                    ' casing parts finished in the first pass are not processed twice. The steps
                    ' mirror that pass, with a fixed Black color and no ID suffix, coating, loose
                    ' flag or horns.
                    For Each bomPart As TormeVex.MultilevelBomPart In myMultiBom.Parts
                        If bomPart.Description.Contains("Brickmold Support") Then
                            Dim compSegCalcLength() As CompSegment
                            compSegCalcLength = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(myCompSegments, VinylGetExteriorAccessoryCompSettings(myMultiBom, bomPart))
                            Dim renumberedSegments() As CompSegment
                            renumberedSegments = RotateCompSegments(compSegCalcLength)
                            VinylPopulateGeoBomInstructionValues_New(common.Windows(0), myMultiBom, bomPart, renumberedSegments)
                            RemoveLengthCalculationPartInstructions(bomPart.Instructions)
                            AddBomPartInstruction(bomPart, myMultiBom, "Color", ecExtColor)
                            'this will just for accessory methods companies that are not using the enhanced linear accessory methods
                            If Not bomPart.Instructions("Part Orientation") Is Nothing Then
                                If bomPart.Instructions("Part Orientation").Value = "Head" Or bomPart.Instructions("Part Orientation").Value = "Sill" Then
                                    bomPart.Instructions("Part Orientation").Value = "Horizontal"
                                ElseIf bomPart.Instructions("Part Orientation").Value = "LeftSide" Or bomPart.Instructions("Part Orientation").Value = "RightSide" Then
                                    bomPart.Instructions("Part Orientation").Value = "Vertical"
                                End If
                            End If
                            If Not bomPart.Instructions("Orientation") Is Nothing Then
                            Else
                                AddBomPartInstruction(bomPart, myMultiBom, "Orientation", bomPart.Instructions("Part Orientation").Value)
                            End If
                            Dim bomPartProfile As String
                            bomPartProfile = ""
                            If Not bomPart.Instructions("Profile") Is Nothing Then
                                bomPartProfile = bomPart.Instructions("Profile").Value
                            End If
                            Dim vBOMAttSQL As String
                            vBOMAttSQL = "SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = 215 AND Attr1 = '" & Replace(bomPartProfile, "'", "''") & "'"
                            Dim vBOMLength As String
                            vBOMLength = DataLookupAttr(vBOMAttSQL, "Attr2")
                            AddNewPartInstruction(bomPart, myMultiBom, "Part Length", vBOMLength)
                            If ecApply = "No" Or ecApply = "Component Back-Order" Then
                                'adding new part if the part is just being sold as material only
                                If ecType = "Frame Expander" Then
                                    Dim partCutInstructionVal As String
                                    partCutInstructionVal = GetInstructionValues(bomPart.Instructions("Cut Length"))
                                    If IsNumeric(partCutInstructionVal) And IsNumeric(vBOMLength) Then
                                        If CSng(partCutInstructionVal) > CSng(vBOMLength) Then
                                            Dim partInstructionValueFI As Object
                                            partInstructionValueFI = GetInstructionValues(bomPart.Instructions("Part Length (Fractional Inches)"))
                                            If Not bomPart.Instructions("Cut Length") Is Nothing Then
                                                bomPart.Instructions("Cut Length").Value = vBOMLength
                                            End If
                                            If Not bomPart.Instructions("Cut Length (Fractional Inches)") Is Nothing Then
                                                bomPart.Instructions("Cut Length (Fractional Inches)").Value = CStr(partInstructionValueFI)
                                            End If
                                            If Not bomPart.Instructions("Quantity") Is Nothing Then
                                                bomPart.Instructions("Quantity").Value = CStr(2) 'reset the quantity to therefore 2 and not 1
                                            End If
                                            bomPart.Value = 2
                                        End If
                                    End If
                                End If
                            End If
                            If Not (bomPart.Value > 1) Then
                                If (Not bomPart.Instructions("Part Length") Is Nothing) And (Not bomPart.Instructions("Cut Length") Is Nothing) Then
                                    If IsNumeric(bomPart.Instructions("Part Length").Value) And IsNumeric(bomPart.Instructions("Cut Length").Value) Then
                                        Dim myCutLength As Single
                                        Dim myStockLength As Single
                                        Dim RoundOp As Single
                                        myCutLength = bomPart.Instructions("Cut Length").Value
                                        myStockLength = bomPart.Instructions("Part Length").Value
                                        RoundOp = myCutLength / myStockLength
                                        If CStr(RoundOp) <> "Infinity" Then
                                            bomPart.Value = CSng(CStr(RoundOp))
                                        End If
                                    End If
                                End If
                            End If
                            AddComponentPartsInstructions_WrappingParts(bomPart, myMultiBom)
                        End If
                    Next
                End If
            End If
        End If
        ' Default Forgent accessories. One instruction list is shared by every plug and by the
        ' fastener created below.
        If ecAssembly = "Forgent Series" Then 'figure out what is needed for default accesories 
            Dim accessoryInstructionList As MultilevelBomInstructionList
            accessoryInstructionList = New MultilevelBomInstructionList()
            Dim tempColor As String
            Dim caseTempColor As String
            Dim tempColorPN As String
            tempColor = ""
            caseTempColor = ""
            tempColorPN = ""
            ': Default Exterior Accesories, Sill Plugs, Cans, Cut Parts for Installation: 227
            If ecSill <> "" Then
                For Each mySegment As CompSegment In myCompSegments
                    If (mySegment.Orientation = Orientation.LeftSide) Then
                        ecCasingText = "Sill Nose Plug"
                        ecACCColor = "BHDMW"
                        If ecExteriorColor <> "" Then
                            Select Case ecExteriorColor
                                Case "Cloud"
                                    caseTempColor = "White"
                                    tempColorPN = "1100000197"
                                Case "Sahara"
                                    caseTempColor = "Sand"
                                    tempColorPN = "1100000199"
                                Case "Bronze", "Midnight"
                                    caseTempColor = "Black"
                                    tempColorPN = "1100000201"
                                Case "Silver", "Moondance"
                                    caseTempColor = "Grey"
                                    tempColorPN = "1100000668"
                            End Select
                        End If
                        ' Four instructions are appended to the same list for each plug, so a
                        ' later plug, and the fastener below, receive every instruction added
                        ' before it.
                        accessoryInstructionList.Add(New MultilevelBomInstruction("Color", caseTempColor))
                        accessoryInstructionList.Add(New MultilevelBomInstruction("Part Location", "Exterior"))
                        accessoryInstructionList.Add(New MultilevelBomInstruction("Quantity", 1))
                        accessoryInstructionList.Add(New MultilevelBomInstruction("Orientation", "Horizontal"))
                        ' The description is built from the plug name, its mapped color and the
                        ' hand, LH here and RH below.
                        ecComponentText = BOM_CreatePartDescription(ecCasingText, "", caseTempColor, "LH", False)
                        CreatePartByLookup(myMultiBom, "Hardware", ecACCColor, tempColorPN, ecComponentText, 1, caseTempColor, ecCasingText, "", accessoryInstructionList, Nothing)
                    ElseIf (mySegment.Orientation = Orientation.RightSide) Then
                        ecCasingText = "Sill Nose Plug"
                        ecACCColor = "BHDMW"
                        If ecExteriorColor <> "" Then
                            Select Case ecExteriorColor
                                Case "Cloud"
                                    caseTempColor = "White"
                                    tempColorPN = "1100000196"
                                Case "Sahara"
                                    caseTempColor = "Sand"
                                    tempColorPN = "1100000198"
                                Case "Bronze", "Midnight"
                                    caseTempColor = "Black"
                                    tempColorPN = "1100000200"
                                Case "Silver", "Moondance"
                                    caseTempColor = "Grey"
                                    tempColorPN = "1100000667"
                            End Select
                        End If
                        accessoryInstructionList.Add(New MultilevelBomInstruction("Color", caseTempColor))
                        accessoryInstructionList.Add(New MultilevelBomInstruction("Part Location", "Exterior"))
                        accessoryInstructionList.Add(New MultilevelBomInstruction("Quantity", 1))
                        accessoryInstructionList.Add(New MultilevelBomInstruction("Orientation", "Horizontal"))
                        ecComponentText = BOM_CreatePartDescription(ecCasingText, "", caseTempColor, "RH", False)
                        CreatePartByLookup(myMultiBom, "Hardware", ecACCColor, tempColorPN, ecComponentText, 1, caseTempColor, ecCasingText, "", accessoryInstructionList, Nothing)
                    End If
                Next
            End If

            'adding default _can clips and frame cut parts
            If ecType = "Exterior Frame Extrusion" Then
                ' Fasteners for the frame extrusion support cans are counted from each part whose
                ' description contains Exterior Frame Extrusion and that has a cut length. Each
                ' such part adds 2 plus Ceiling(cut length / 24 - 1). Cuts of 50 and 30 give 2 + 2
                ' and 2 + 1, so 7 fasteners. Cuts of 24 or less add only the 2.
                Dim myTotalSillAndHeadCutLength As Single
                Dim caseARRAYcutCounts As Single
                Dim caseARRAYnewCutCuts As Single
                Dim caseARRAYcalcNewCutCut As Single
                Dim caseARRAYcutLength As Single
                Dim caseARRAYcanPulls As Single
                Dim canPullCount As List(Of Single)
                myTotalSillAndHeadCutLength = 0
                caseARRAYcalcNewCutCut = 0
                caseARRAYnewCutCuts = 0
                canPullCount = New List(Of Single)
                caseARRAYcutLength = 0
                For Each fPart As MultilevelBomPart In myMultiBom.Parts
                    'maybe change to the part orientation value
                    If fPart.Description.Contains("Exterior Frame Extrusion") = True And Not fPart.Instructions("Cut Length") Is Nothing Then
                        caseARRAYcutLength = fPart.Instructions("Cut Length").Value
                        myTotalSillAndHeadCutLength = 0
                        caseARRAYcutCounts = 24 'the exterior frame extrusion count 
                        caseARRAYcalcNewCutCut = 0
                        caseARRAYnewCutCuts = 2 'initiating the newCutCuts value
                        caseARRAYcanPulls = 0
                        canPullCount.Add(2)
                        'NOTE: use the totalSillAndHeadCutLength count for extrusion and sill Parts to get the point at which C can pull is greater than one and not two
                        caseARRAYcalcNewCutCut = caseARRAYcutLength
                        caseARRAYcanPulls = Math.Ceiling((caseARRAYcalcNewCutCut / caseARRAYcutCounts) - 1)
                        canPullCount.Add(caseARRAYcanPulls)
                    End If
                Next
                Dim loopCounter As Integer
                Dim newCanPullCount As Integer
                loopCounter = 0
                newCanPullCount = 0
                ' Every entry is already whole, either the fixed 2 or a Ceiling result, so CInt
                ' does not round it. The sum is stored in myTotalSillAndHeadCutLength and used as
                ' the fastener quantity.
                For Each canCutLengthcalc As Single In canPullCount
                    newCanPullCount = CInt(canCutLengthcalc)
                    loopCounter = loopCounter + newCanPullCount
                Next

                myTotalSillAndHeadCutLength = loopCounter
                'this is adding the number of parts needed for the number of support cans 
                ecACCColor = "BFSMW"
                ecCasingText = "#8-18 X 1/2"" PH PAN HD TEK 410 HARD SS SMS"
                ecComponentText = BOM_CreatePartDescription(ecCasingText, "", "", "", False)
                ' One fastener line carries the whole summed quantity, together with every
                ' instruction collected in the shared list.
                CreatePartByLookup(myMultiBom, "Fastener", ecACCColor, "11000000305", ecComponentText, myTotalSillAndHeadCutLength, "", ecCasingText, "", accessoryInstructionList, Nothing)
            End If

        ElseIf ecSill <> "" Then 'end plugs for Splash 
            ' Other series with a sill nosing get two end plug lines, one for each end of the
            ' nosing. Latitude uses Left and Right, a quantity of 1, ecExterior as the color, and
            ' White or Beige part numbers. Windquest uses Top and Bottom, a quantity of 2 and no
            ' color. Any other series keeps V0994 and the plain description.
            Dim partQTY As Single
            Dim tempColorPN As String
            partQTY = 1
            tempColorPN = "V0994" 'the part by lookup needs a profile at all times if the ID lookup returns blank
            'this is right or left for each end of the sill nosing extrusion
            Dim vBOMInstructList As MultilevelBomInstructionList
            vBOMInstructList = New MultilevelBomInstructionList
            Dim defaultAccessoriesDESC As String
            Dim caseTempColorTwo As String
            defaultAccessoriesDESC = "End Plug Sill Nosing"
            caseTempColorTwo = ""
            vBOMInstructList.Add(New MultilevelBomInstruction("Component Part Name", "Exterior Casing/Accessories-Complete Set"))
            vBOMInstructList.Add(New MultilevelBomInstruction("Component Part Name 2", "Exterior Casing/Accessories-Sill"))
            vBOMInstructList.Add(New MultilevelBomInstruction("Profile", "V0994"))
            If common.Windows(0).SeriesName = "Latitude Series" Then
                vBOMInstructList.Add(New MultilevelBomInstruction("Part Orientation", "Left"))
                ' At this point ecExterior holds the color written on the last part in the first
                ' parts loop. If no part was built, it still holds the window's exterior color
                ' answer.
                vBOMInstructList.Add(New MultilevelBomInstruction("Color", ecExterior))
                partQTY = 1
                caseTempColorTwo = ecExterior
                If ecExterior = "White" Then
                    tempColorPN = "940113"
                End If
                If ecExterior = "Beige" Then
                    tempColorPN = "940115"
                End If
                defaultAccessoriesDESC = "End Plug Sill Nosing Left " & caseTempColorTwo
            ElseIf common.Windows(0).SeriesName = "Windquest Series" Then 'SEAM - sloped end cut
                vBOMInstructList.Add(New MultilevelBomInstruction("Part Orientation", "Top"))
                partQTY = 2
                tempColorPN = "940040"
                defaultAccessoriesDESC = "End Plug Sill Nosing Top"
            End If
            CreatePartByLookup(myMultiBom, "Hardware", "V0994", tempColorPN, defaultAccessoriesDESC, partQTY, caseTempColorTwo, "End Plug Sill Nosing", "", vBOMInstructList, Nothing)

            ' The list is not cleared, so the second plug carries the first plug's instructions
            ' plus a second set of Component Part Name, Profile and Part Orientation entries.
            vBOMInstructList.Add(New MultilevelBomInstruction("Component Part Name", "Exterior Casing/Accessories-Complete Set"))
            vBOMInstructList.Add(New MultilevelBomInstruction("Component Part Name 2", "Exterior Casing/Accessories-Sill"))
            vBOMInstructList.Add(New MultilevelBomInstruction("Profile", "V0994"))
            If common.Windows(0).SeriesName = "Latitude Series" Then
                vBOMInstructList.Add(New MultilevelBomInstruction("Part Orientation", "Right"))
                'SEAM replace insert two parts
                partQTY = 1
                caseTempColorTwo = ecExterior
                If ecExterior = "White" Then
                    tempColorPN = "940123"
                End If
                If ecExterior = "Beige" Then
                    tempColorPN = "940125"
                End If
                defaultAccessoriesDESC = "End Plug Sill Nosing Right " & caseTempColorTwo

            ElseIf common.Windows(0).SeriesName = "Windquest Series" Then 'SEAM - sloped end cut
                vBOMInstructList.Add(New MultilevelBomInstruction("Part Orientation", "Bottom"))
                partQTY = 2
                tempColorPN = "940050"
                defaultAccessoriesDESC = "End Plug Sill Nosing Bottom"
            End If
            CreatePartByLookup(myMultiBom, "Hardware", "V0994", tempColorPN, defaultAccessoriesDESC, partQTY, caseTempColorTwo, "End Plug Sill Nosing", "", vBOMInstructList, Nothing)
        End If
        Dim cartName As String
        cartName = ""
        ' A set type without the sill frame expander prep goes to Loose | Exterior. That prep
        ' sends the BOM to the frame cut parts cart instead. In any other case the cart name stays
        ' blank.
        If (ecType <> "" Or ecType = "None") And ecInstallPrep <> "Remove Fin and Drill with Sill Frame Expander" Then
            cartName = "Loose | Exterior"
        ElseIf ecInstallPrep = "Remove Fin and Drill with Sill Frame Expander" Then 'added this because we are cutting a sill and we do not need end caps this should go into cart 30 and not 10
            cartName = "10 - Frame Cut Parts"
        End If
        Dim typeInstruction As TormeVex.MultilevelBomInstruction
        typeInstruction = New TormeVex.MultilevelBomInstruction("Cart Name", cartName)
        ' The cart goes on the BOM itself, and only now is the BOM added to the common object, so
        ' the early exits above add nothing at all.
        myMultiBom.Instructions.Add(typeInstruction)
        common.MultiLevelBOM.Add(myMultiBom)

    End Sub

#End Region

End Class
