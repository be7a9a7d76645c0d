' Adds reinforcing bar, rail filler, sill cover, wood frame filler and sash block parts to one
' assembly of a window's multilevel bill of materials. The window supplies configuration answers,
' unit-type flags and dimensions, and the assembly's name picks which part cases apply. Each case
' finds a part value or stock length in the Attributes table under group 218, in some cases after
' adding a size offset fetched through CommonConstants.PK_LookupAttribute under code 213. It then
' appends the part with AddPartsAndInstructions. Every follow-up step works on the last item of
' oAssembly.Parts, so it must come straight after its own append.
Imports System.ComponentModel
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Runs once per assembly. oAssembly receives the new parts and its Name picks the branches.
    ''' oMlb is only passed on to AddPartsAndInstructions. oWindow supplies every answer, flag,
    ''' dimension, sub-unit and glass size read below. Several blocks can fire for the same call: a
    ''' Latitude bottom sash, for example, gets lock rebar and can also get stile rebar. Parts are
    ''' appended in block order.
    ''' </summary>
    Private Sub AddNewRebarParts_Vinyl(ByVal oWindow As Window, _
                                   ByVal common As AVSACommon, _
                                   ByVal oMlb As MultilevelBom, _
                                   ByVal oAssembly As MultilevelBom)
        ' These four names are used both as instruction names when a part is added and as keys
        ' checked before CalculatePartValue runs, so the two uses must stay spelled the same.
        Const sQuantityID As String = "Quantity"
        Const sPartLengthID As String = "Part Length"
        Const sPartProfileID As String = "Profile"
        Const sCutLengthID As String = "Cut Length"
        ' Each query below selects from Attributes by GroupID 218, by Attr1 (a series and product
        ' key) and by Attr2 (the part name). Single quotes are doubled with Replace so that names
        ' such as a 3" block cannot end the SQL string literal early.
        Dim sSQL As String 'SQL Expression
        Dim sSeries As String = oWindow.SeriesName.ToString
        ' Declared but never assigned.
        Dim sUnitWidthHeight, sPartCutCredit, sJTCAssyNo As String
        Dim sProfileNo As String
        ' Passed as the condition type on every AddPartsAndInstructions call. It is the same group
        ' number written into every query.
        Dim sConditionType As String = "218"

        Dim bIsDoubleHungUnit, bIsSingleHungUnit, bIsDoubleSlideUnit,
            bIsSingleSlideUnit, bIsTripleSlideUnit, bIsPictureSlider, bIsSlidingDoor As Boolean
        Dim bIsOneWideUnit, bIsTwoWideUnit, bIsThreeWideUnit, bIsFourWideUnit As Boolean
        ' Declared but never assigned; the Single values that matter are iPartQuantity,
        ' iCutLength, iPartLength, iPartInfo3 and iBoxSizeWidth.
        Dim iPartCutCredit As Single
        Dim iPartQuantity, iUnitHeight, iUnitWidth As Single
        Dim sPartProductType, sPartInfo, sPartNo, sPartColor, sPartName As String
        Dim sPartSeries, sPartOpenDirection, sGlassThickness, sUnitType As String
        Dim sPartLength, sCutLength, sPartQuantity, sPartOrientation As String
        Dim sSize, sGlassSize, sPartProfile, sPartType, sPartLocation As String
        Dim sPartValue, sProductType, sRo, sPassThru, sUnitSize As String
        Dim sCutLengthKey, sPassThruOption As String
        Dim sBoxSize As String
        Dim iPartLength, iPartLengthDec, iBoxSize, iPassThruValue As Single
        ' Despite the prefix, this holds the strings from splitting an Attr3 value on commas:
        ' element 0 is read as the profile and element 1 as the stock length.
        Dim iPartLengthArr() As String
        Dim iCutLength, iCutLengthDec As Single
        Dim iCutLengthArr() As String
        Dim iPartInfo3 As Single
        Dim bDrawPart, bIsXOX, bIsOXO As Boolean
        Dim i As Integer
        Dim bIsLeftHandDoubleSlideUnit As Boolean
        Dim bIsRightHandDoubleSlideUnit As Boolean
        Dim bIsFourWideSlidingDoorUnit As Boolean
        Dim bIsIFixed, bIsOTN, bIsStackedFixedUnit As Boolean
        Dim bIsTripleWithTransom As Boolean
        Dim bIsDoubleWithTransom As Boolean
        Dim iSubUnitPosition As Integer
        Dim iAttributeValue As Single
        ' Declared without a type and not referenced again.
        Dim EnumBomPartTypes
        Dim sLeafName As String

        ' Back-end answers compared as plain strings further down. sRo is tested against "Yes" and
        ' "No". sUnitType is tested against "S", "AF", "FA" and "FF", and by its last letter "L"
        ' or "R". sPassThruOption is tested against "Yes", and sPartType only for containing
        ' "Dual".
        sRo = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Reverse Operation", True)
        sPassThru = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True)
        sUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
        sPartColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True)
        sGlassThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness", True)
        sPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Hardware", True)
        sProductType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
        sPassThruOption = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Pass Thru Option", True)
        'All Types         
        bIsDoubleHungUnit = CSSharedFunctions.CC_IsDoubleHung(oWindow)
        ' Unit-type flags from the shared helpers. The width flags are used only by the frame sill
        ' cover block. The hung, slider, picture-slider and door flags gate most of the other
        ' blocks.
        bIsSingleHungUnit = CSSharedFunctions.CC_IsSingleHung(oWindow)
        bIsDoubleSlideUnit = CSSharedFunctions.CC_IsDoubleSlider(oWindow)
        bIsSingleSlideUnit = CSSharedFunctions.CC_IsSingleSlider(oWindow)
        bIsTripleSlideUnit = CSSharedFunctions.CC_IsTripleSlider(oWindow)
        bIsPictureSlider = CSSharedFunctions.CC_IsPictureSlider(oWindow)
        bIsSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(oWindow)
        bIsOneWideUnit = CSSharedFunctions.CC_IsOneWide(oWindow)
        bIsTwoWideUnit = CSSharedFunctions.CC_IsTwoWide(oWindow)
        bIsThreeWideUnit = CSSharedFunctions.CC_IsThreeWide(oWindow)
        bIsFourWideUnit = CSSharedFunctions.CC_IsFourWide(oWindow)
        Dim sProductName As String
        ' sProductName drives the casement, awning and sliding door tests. For sliding doors,
        ' sPartProductType switches to oWindow.ProductType, so sSize ("series-product type") can
        ' differ from the "series-product name" key used for the door offset lookups.
        sProductName = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
        sPartProductType = sProductName
        If bIsSlidingDoor Then sPartProductType = oWindow.ProductType.ToString
        iUnitWidth = oWindow.Width
        iUnitHeight = oWindow.Height
        sSize = sSeries + "-" + sPartProductType
        ' These defaults are assigned only once. A later block whose Attr3 lookup comes back empty
        ' keeps whatever an earlier block left in sPartValue, sPartProfile and sPartLength. If no
        ' block has set them yet, the placeholders "-" and "999" are what get written.
        sPartInfo = "-"
        sGlassSize = "-"
        sCutLengthKey = "-"
        iPartQuantity = 1
        sPartOpenDirection = "-"
        sPartProfile = "-"
        sPartLength = "999"
        sProfileNo = "0"
        sSQL = "-"
        sPartNo = "0"
        bDrawPart = True
        sPartName = ""
        sPartValue = "-"
        sPartOrientation = ""
        sPartLocation = ""
        bIsOXO = False
        ' OXO marks the left sash without reverse operation or the right sash with it. Picture
        ' sliders mark both side sashes this way whatever sRo holds. This flag later sends a side
        ' sash into the lock rebar block with a vertical orientation.
        If (oAssembly.Name = "Sash - Left" And sRo = "No") Or (oAssembly.Name = "Sash - Right" And sRo = "Yes") Then bIsOXO = True
        If (bIsPictureSlider And (oAssembly.Name = "Sash - Left" Or oAssembly.Name = "Sash - Right")) Then bIsOXO = True
        bIsXOX = False
        ' XOX is the mirror case: left sash with reverse operation, or right sash without it. For
        ' a picture slider with sRo "Yes", "Sash - Left" ends up with both flags True, so it gets
        ' keeper rebar and lock rebar.
        If (oAssembly.Name = "Sash - Left" And sRo = "Yes") Or (oAssembly.Name = "Sash - Right" And sRo = "No") Then bIsXOX = True
        bIsStackedFixedUnit = False
        ' The stacked fixed test compares sPartProductType strings, not the CC_ flags. The frame
        ' branches below still use the flags to choose quantity, cut key and orientation, so the
        ' two can disagree if the helpers and the product type text differ.
        If oAssembly.Name = "Frame" And (sPartProductType = "Single Hung" Or sPartProductType = "Single Slider" Or sPartProductType = "Picture Sliders") Then bIsStackedFixedUnit = True

        'Latitude Series
        If (sSeries = "Latitude Series" Or sSeries = "Windquest Series") And (bIsDoubleHungUnit Or bIsSingleHungUnit Or bIsDoubleSlideUnit Or bIsSingleSlideUnit Or bIsPictureSlider) Then
            'This is the operable
            If (oAssembly.Name = "Sash - Top" Or bIsXOX) Then
                ' This block runs only for Latitude or Windquest hung, slider or picture slider
                ' units. The top sash keeps a horizontal keeper rail, and an XOX side sash gets a
                ' vertical keeper stile. The two names cannot both hold for one assembly, so only
                ' one orientation is set.
                sPartInfo = "Sash Keeper Re-Bar"
                If oAssembly.Name = "Sash - Top" Then sPartOrientation = "Horizontal"
                If bIsXOX Then sPartOrientation = "Vertical"
                sSQL = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 218 AND Attr1 = '" + Replace(sSeries + "-" + sPartProductType, "'", "''") + "' AND Attr2 = '" + Replace(sPartInfo, "'", "''") + "'"
                ' DataLookupAttr returns the Attr3 column of the match, read here as
                ' "profile,length". A value of "P1, 120" gives profile "P1" and length "120". A
                ' non-empty value with no comma makes index 1 out of range.
                sPartNo = DataLookupAttr(sSQL, "Attr3")
                If (sPartNo <> "") Then
                    iPartLengthArr = Split(sPartNo, ",")
                    sPartValue = sPartNo
                    sPartProfile = Trim(iPartLengthArr(0))
                    sPartLength = Trim(iPartLengthArr(1))
                End If
                iPartQuantity = 1
                sPartLocation = "Keeper Rail"
                If sPartOrientation = "Vertical" Then sPartLocation = "Keeper Stile"
                ' The cut length comes from GetPartCutLength using the part name, the assembly
                ' name and sPartOpenDirection. sPartOpenDirection is still "-" because nothing in
                ' this method changes it. The trailing empty strings fill the unused instruction
                ' slots.
                Call AddPartsAndInstructions(oWindow, oMlb, oAssembly, sConditionType, sPartInfo, iPartQuantity, sSize, sPartInfo, sPartValue, sQuantityID, iPartQuantity, _
                                             sPartLengthID, sPartLength, sPartProfileID, sPartProfile, sCutLengthID, GetPartCutLength(oWindow, sPartOpenDirection, sPartInfo, oAssembly.Name), _
                                             "Part Orientation", sPartOrientation, "Part Type", "Rebar", "Rebar Location", sPartLocation, _
                                             "", "", "", "", "", "")
                ' Parts.Count - 1 is the part just added. Its value is calculated only when the
                ' part length, cut length and quantity instructions all exist.
                With oAssembly.Parts.Item(oAssembly.Parts.Count - 1)
                    If Not (.Instructions.Item(sPartLengthID) Is Nothing) And Not (.Instructions.Item(sCutLengthID) Is Nothing) And Not (.Instructions.Item(sQuantityID) Is Nothing) Then
                        .Value = CalculatePartValue(oAssembly.Parts.Item(oAssembly.Parts.Count - 1))
                    End If
                End With

            ElseIf bIsStackedFixedUnit And sSeries = "Latitude Series" _
                And Not ((bIsPictureSlider Or bIsSingleSlideUnit) And iUnitHeight < 35.5 And sPassThruOption <> "Yes") _
                And Not (bIsSingleHungUnit And iUnitWidth < 35.5 And sPassThruOption <> "Yes") Then
                sPartInfo = "Sash Keeper Re-Bar"
                iPartQuantity = 1
                ' A picture slider frame gets two pieces, and every other unit here gets one.
                If bIsPictureSlider Then iPartQuantity = 2
                If bIsSingleHungUnit Then 'checks box width
                    sCutLengthKey = "BoxWidth,"
                    sPartOrientation = "Horizontal"
                    sPartLocation = "Keeper Rail"
                ElseIf bIsSingleSlideUnit Or bIsPictureSlider Then 'checks box height
                    sCutLengthKey = "BoxHeight,"
                    sPartOrientation = "Vertical"
                    sPartLocation = "Keeper Stile"
                End If
                ' The offset is looked up under the base part name, before any "-Pass Thru"
                ' suffix, with a key chosen by measuring direction. An empty result skips the part
                ' entirely.
                sBoxSize = CommonConstants.PK_LookupAttribute(oWindow, "213", sSize, sPartInfo, sCutLengthKey)
                If sBoxSize <> "" Then
                    ' The cut length is width plus offset, but any product type other than "Single
                    ' Hung" replaces it with height plus offset. A single hung 36 wide with offset
                    ' -2.5 gives 33.5. CSng throws if the offset text is not numeric.
                    iCutLength = iUnitWidth + CSng(sBoxSize)
                    If sPartProductType <> "Single Hung" Then iCutLength = iUnitHeight + CSng(sBoxSize)
                    ' The suffix changes only the Attr2 used in the stock query below, so
                    ' pass-thru single hung and single slider units draw their stock from a
                    ' separate set of rows. Picture sliders never take the suffix.
                    If sPassThruOption = "Yes" And (bIsSingleHungUnit Or bIsSingleSlideUnit) Then sPartInfo = sPartInfo + "-Pass Thru"
                    'Get Rebar Length
                    iPartLength = 999
                    ' The loop keeps the shortest stock length that is at least the cut length,
                    ' starting from a 999 ceiling. With rows 72, 96 and 144 and a cut of 80, it
                    ' picks 96. If no row reaches the cut, 999 stays. CSng throws on a non-numeric
                    ' Attr3.
                    sSQL = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 218 AND Attr1 = '" + Replace(sSize, "'", "''") + "' AND Attr2 = '" + Replace(sPartInfo, "'", "''") + "'"
                    Dim dt As System.Data.DataTable = Nothing
                    Call FillAttributeDataset(sSQL, dt)
                    Dim dr As System.Data.DataRow
                    For Each dr In dt.Rows
                        If Not dr Is Nothing Then
                            sPartNo = dr("Attr3")
                            If CSng(sPartNo) >= iCutLength And CSng(sPartNo) < iPartLength Then iPartLength = CSng(sPartNo)
                        End If
                    Next
                    sPartLength = iPartLength
                    ' In this call the stock length fills both the part value argument and the
                    ' Part Length instruction, and the profile instruction is the literal passed
                    ' here. The part gets a component name instead of a calculated value.
                    Call AddPartsAndInstructions(oWindow, oMlb, oAssembly, sConditionType, sPartInfo, iPartQuantity, sSize, sPartInfo, sPartLength, sQuantityID, iPartQuantity, _
                                                 sPartLengthID, sPartLength, sPartProfileID, "V0996", sCutLengthID, iCutLength, _
                                                 "Part Orientation", sPartOrientation, "Part Type", "Rebar", "Rebar Location", sPartLocation, _
                                                 "", "", "", "", "", "")
                    With oAssembly.Parts.Item(oAssembly.Parts.Count - 1)
                        Call AddNewPartInstruction(oAssembly.Parts.Item(oAssembly.Parts.Count - 1), "Component Part Name", "Meeting Rail Rebar")
                    End With
                End If

            ElseIf bIsStackedFixedUnit And sSeries = "Windquest Series" Then
                'Frame Meeting Rail Re-Bar
                sPartInfo = "Frame Meeting Rail Re-Bar"
                ' Windquest stacked fixed frames always get frame meeting rail rebar, with no size
                ' threshold. Only a single slider switches to height, the vertical orientation and
                ' the keeper stile.
                iPartQuantity = 1
                sCutLengthKey = "BoxWidth,"
                sPartOrientation = "Horizontal"
                sPartLocation = "Keeper Rail"
                If bIsSingleSlideUnit Then
                    sCutLengthKey = "BoxHeight,"
                    sPartOrientation = "Vertical"
                    sPartLocation = "Keeper Stile"
                End If
                sBoxSize = CommonConstants.PK_LookupAttribute(oWindow, "213", sSize, sPartInfo, sCutLengthKey)
                If sBoxSize <> "" Then
                    ' The cut length is width plus offset, and height plus offset for a single
                    ' slider. The Attr3 lookup still supplies the part value and length, but the
                    ' profile instruction is the literal passed in the call below.
                    iCutLength = iUnitWidth + CSng(sBoxSize)
                    If bIsSingleSlideUnit Then iCutLength = iUnitHeight + CSng(sBoxSize)
                    sSQL = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 218 AND Attr1 = '" + Replace(sSeries + "-" + sPartProductType, "'", "''") + "' AND Attr2 = '" + Replace(sPartInfo, "'", "''") + "'"
                    sPartNo = DataLookupAttr(sSQL, "Attr3")
                    If (sPartNo <> "") Then
                        iPartLengthArr = Split(sPartNo, ",")
                        sPartValue = sPartNo
                        sPartProfile = Trim(iPartLengthArr(0))
                        sPartLength = Trim(iPartLengthArr(1))
                    End If
                    Call AddPartsAndInstructions(oWindow, oMlb, oAssembly, sConditionType, sPartInfo, iPartQuantity, sSize, sPartInfo, sPartValue, sQuantityID, iPartQuantity, _
                                                 sPartLengthID, sPartLength, sPartProfileID, "V0255", sCutLengthID, iCutLength, _
                                                 "Part Orientation", sPartOrientation, "Part Type", "Rebar", "Rebar Location", sPartLocation, _
                                                 "", "", "", "", "", "")
                    With oAssembly.Parts.Item(oAssembly.Parts.Count - 1)
                        Call AddNewPartInstruction(oAssembly.Parts.Item(oAssembly.Parts.Count - 1), "Component Part Name", "Meeting Rail Rebar")
                    End With
                End If
            End If
            ' A Windquest top sash also gets two vertical stile rebars and one horizontal top rail
            ' rebar. Both take their cut length from GetPartCutLength, and this runs even after
            ' the keeper rebar above has been added.
            If sSeries = "Windquest Series" And oAssembly.Name = "Sash - Top" Then
                sPartInfo = "Sash Stile Re-Bar"
                sPartOrientation = "Vertical"
                sSQL = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 218 AND Attr1 = '" + Replace(sSeries + "-" + sPartProductType, "'", "''") + "' AND Attr2 = '" + Replace(sPartInfo, "'", "''") + "'"
                sPartNo = DataLookupAttr(sSQL, "Attr3")
                If (sPartNo <> "") Then
                    iPartLengthArr = Split(sPartNo, ",")
                    sPartValue = sPartNo
                    sPartProfile = Trim(iPartLengthArr(0))
                    sPartLength = Trim(iPartLengthArr(1))
                End If
                iPartQuantity = 2
                sPartLocation = "Stile"
                Call AddPartsAndInstructions(oWindow, oMlb, oAssembly, sConditionType, sPartInfo, iPartQuantity, sSize, sPartInfo, sPartValue, sQuantityID, iPartQuantity, _
                                             sPartLengthID, sPartLength, sPartProfileID, sPartProfile, sCutLengthID, GetPartCutLength(oWindow, sPartOpenDirection, sPartInfo, oAssembly.Name), _
                                             "Part Orientation", sPartOrientation, "Part Type", "Rebar", "Rebar Location", sPartLocation, _
                                             "", "", "", "", "", "")
                With oAssembly.Parts.Item(oAssembly.Parts.Count - 1)
                    If Not (.Instructions.Item(sPartLengthID) Is Nothing) And Not (.Instructions.Item(sCutLengthID) Is Nothing) And Not (.Instructions.Item(sQuantityID) Is Nothing) Then
                        .Value = CalculatePartValue(oAssembly.Parts.Item(oAssembly.Parts.Count - 1))
                    End If
                End With
                'Rail Rebar
                sPartInfo = "Sash Rail Re-Bar"
                ' The rail lookup overwrites sPartValue, sPartProfile and sPartLength only when a
                ' row is found. Otherwise the stile's values are reused for the rail.
                sPartOrientation = "Horizontal"
                sPartLocation = "Top Rail"
                sSQL = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 218 AND Attr1 = '" + Replace(sSeries + "-" + sPartProductType, "'", "''") + "' AND Attr2 = '" + Replace(sPartInfo, "'", "''") + "'"
                sPartNo = DataLookupAttr(sSQL, "Attr3")
                If (sPartNo <> "") Then
                    iPartLengthArr = Split(sPartNo, ",")
                    sPartValue = sPartNo
                    sPartProfile = Trim(iPartLengthArr(0))
                    sPartLength = Trim(iPartLengthArr(1))
                End If
                iPartQuantity = 1

                Call AddPartsAndInstructions(oWindow, oMlb, oAssembly, sConditionType, sPartInfo, iPartQuantity, sSize, sPartInfo, sPartValue, sQuantityID, iPartQuantity, _
                                             sPartLengthID, sPartLength, sPartProfileID, sPartProfile, sCutLengthID, GetPartCutLength(oWindow, sPartOpenDirection, sPartInfo, oAssembly.Name), _
                                             "Part Orientation", sPartOrientation, "Part Type", "Rebar", "Rebar Location", sPartLocation, _
                                             "", "", "", "", "", "")
                With oAssembly.Parts.Item(oAssembly.Parts.Count - 1)
                    If Not (.Instructions.Item(sPartLengthID) Is Nothing) And Not (.Instructions.Item(sCutLengthID) Is Nothing) And Not (.Instructions.Item(sQuantityID) Is Nothing) Then
                        .Value = CalculatePartValue(oAssembly.Parts.Item(oAssembly.Parts.Count - 1))
                    End If
                End With
            End If
        End If

        ' This block has no series or product test. Any bottom sash, or any side sash that the OXO
        ' rule marks, gets lock rebar: horizontal on a lock rail for the bottom sash, vertical on
        ' a lock stile for a side sash.
        If oAssembly.Name = "Sash - Bottom" Or bIsOXO Then
            sPartInfo = "Sash Lock Re-Bar"
            If oAssembly.Name = "Sash - Bottom" Then sPartOrientation = "Horizontal"
            If bIsOXO Then sPartOrientation = "Vertical"
            sSQL = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 218 AND Attr1 = '" + Replace(sSeries + "-" + sPartProductType, "'", "''") + "' AND Attr2 = '" + Replace(sPartInfo, "'", "''") + "'"
            sPartNo = DataLookupAttr(sSQL, "Attr3")
            If (sPartNo <> "") Then
                iPartLengthArr = Split(sPartNo, ",")
                sPartValue = sPartNo
                sPartProfile = Trim(iPartLengthArr(0))
                sPartLength = Trim(iPartLengthArr(1))
            End If
            iPartQuantity = 1
            sPartLocation = "Lock Rail"
            If sPartOrientation = "Vertical" Then sPartLocation = "Lock Stile"

            Call AddPartsAndInstructions(oWindow, oMlb, oAssembly, sConditionType, sPartInfo, iPartQuantity, sSize, sPartInfo, sPartValue, sQuantityID, iPartQuantity, _
                                         sPartLengthID, sPartLength, sPartProfileID, sPartProfile, sCutLengthID, GetPartCutLength(oWindow, sPartOpenDirection, sPartInfo, oAssembly.Name), _
                                         "Part Orientation", sPartOrientation, "Part Type", "Rebar", "Rebar Location", sPartLocation, _
                                         "", "", "", "", "", "")
            With oAssembly.Parts.Item(oAssembly.Parts.Count - 1)
                If Not (.Instructions.Item(sPartLengthID) Is Nothing) And Not (.Instructions.Item(sCutLengthID) Is Nothing) And Not (.Instructions.Item(sQuantityID) Is Nothing) Then
                    .Value = CalculatePartValue(oAssembly.Parts.Item(oAssembly.Parts.Count - 1))
                End If
            End With

            ' A Windquest bottom sash gets two stile rebars on "Stile". An OXO side sash gets one
            ' on "Handle Stile", because its lock stile was already covered by the lock rebar
            ' above.
            If sSeries = "Windquest Series" Then
                sPartInfo = "Sash Stile Re-Bar"
                sPartOrientation = "Vertical"
                sSQL = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 218 AND Attr1 = '" + Replace(sSeries + "-" + sPartProductType, "'", "''") + "' AND Attr2 = '" + Replace(sPartInfo, "'", "''") + "'"
                sPartNo = DataLookupAttr(sSQL, "Attr3")
                If (sPartNo <> "") Then
                    iPartLengthArr = Split(sPartNo, ",")
                    sPartValue = sPartNo
                    sPartProfile = Trim(iPartLengthArr(0))
                    sPartLength = Trim(iPartLengthArr(1))
                End If
                sPartLocation = "Stile"
                If bIsOXO Then sPartLocation = "Handle Stile"
                iPartQuantity = 2
                If bIsOXO Then iPartQuantity = 1
                Call AddPartsAndInstructions(oWindow, oMlb, oAssembly, sConditionType, sPartInfo, iPartQuantity, sSize, sPartInfo, sPartValue, sQuantityID, iPartQuantity, _
                                             sPartLengthID, sPartLength, sPartProfileID, sPartProfile, sCutLengthID, GetPartCutLength(oWindow, sPartOpenDirection, sPartInfo, oAssembly.Name), _
                                             "Part Orientation", sPartOrientation, "Part Type", "Rebar", "Rebar Location", sPartLocation, _
                                             "", "", "", "", "", "")
                With oAssembly.Parts.Item(oAssembly.Parts.Count - 1)
                    If Not (.Instructions.Item(sPartLengthID) Is Nothing) And Not (.Instructions.Item(sCutLengthID) Is Nothing) And Not (.Instructions.Item(sQuantityID) Is Nothing) Then
                        .Value = CalculatePartValue(oAssembly.Parts.Item(oAssembly.Parts.Count - 1))
                    End If
                End With

                'Rail Rebar
                sPartInfo = "Sash Rail Re-Bar"
                ' The rail location is "Handle Rail" for a bottom sash and "Top Rail" for an OXO
                ' sash. An OXO sash then gets a second, matching rail on "Bottom Rail".
                sPartOrientation = "Horizontal"
                sSQL = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 218 AND Attr1 = '" + Replace(sSeries + "-" + sPartProductType, "'", "''") + "' AND Attr2 = '" + Replace(sPartInfo, "'", "''") + "'"
                sPartNo = DataLookupAttr(sSQL, "Attr3")
                If (sPartNo <> "") Then
                    iPartLengthArr = Split(sPartNo, ",")
                    sPartValue = sPartNo
                    sPartProfile = Trim(iPartLengthArr(0))
                    sPartLength = Trim(iPartLengthArr(1))
                End If
                iPartQuantity = 1
                sPartLocation = "Handle Rail"
                If bIsOXO Then sPartLocation = "Top Rail"
                Call AddPartsAndInstructions(oWindow, oMlb, oAssembly, sConditionType, sPartInfo, iPartQuantity, sSize, sPartInfo, sPartValue, sQuantityID, iPartQuantity, _
                                             sPartLengthID, sPartLength, sPartProfileID, sPartProfile, sCutLengthID, GetPartCutLength(oWindow, sPartOpenDirection, sPartInfo, oAssembly.Name), _
                                             "Part Orientation", sPartOrientation, "Part Type", "Rebar", "Rebar Location", sPartLocation, _
                                             "", "", "", "", "", "")
                With oAssembly.Parts.Item(oAssembly.Parts.Count - 1)
                    If Not (.Instructions.Item(sPartLengthID) Is Nothing) And Not (.Instructions.Item(sCutLengthID) Is Nothing) And Not (.Instructions.Item(sQuantityID) Is Nothing) Then
                        .Value = CalculatePartValue(oAssembly.Parts.Item(oAssembly.Parts.Count - 1))
                    End If
                End With
                ' This repeats the rail part with the same lookup results and cut length, changing
                ' only the location. The first assignment is overridden at once, because this
                ' branch only runs when bIsOXO is True.
                If bIsOXO Then
                    sPartLocation = "Handle Rail"
                    If bIsOXO Then sPartLocation = "Bottom Rail"
                    Call AddPartsAndInstructions(oWindow, oMlb, oAssembly, sConditionType, sPartInfo, iPartQuantity, sSize, sPartInfo, sPartValue, sQuantityID, iPartQuantity, _
                                                 sPartLengthID, sPartLength, sPartProfileID, sPartProfile, sCutLengthID, GetPartCutLength(oWindow, sPartOpenDirection, sPartInfo, oAssembly.Name), _
                                                 "Part Orientation", sPartOrientation, "Part Type", "Rebar", "Rebar Location", sPartLocation, _
                                                 "", "", "", "", "", "")
                    With oAssembly.Parts.Item(oAssembly.Parts.Count - 1)
                        If Not (.Instructions.Item(sPartLengthID) Is Nothing) And Not (.Instructions.Item(sCutLengthID) Is Nothing) And Not (.Instructions.Item(sQuantityID) Is Nothing) Then
                            .Value = CalculatePartValue(oAssembly.Parts.Item(oAssembly.Parts.Count - 1))
                        End If
                    End With
                End If

            ElseIf bIsSingleHungUnit And sSeries = "Latitude Series" Then
                ' Reached only for a Latitude single hung bottom or OXO sash. It reads sub-unit
                ' index 1 and acts only when that sub-unit is named "Lower Glass" and is taller
                ' than 33.25.
                iPartInfo3 = 0
                If Not (oWindow.SubUnits(1) Is Nothing) Then
                    If oWindow.SubUnits.Item(1).SubUnitName = "Lower Glass" Then
                        iPartInfo3 = oWindow.SubUnits.Item(1).Height
                        If iPartInfo3 > 33.25 Then
                            sPartInfo = "Sash Stile Re-Bar"
                            sPartOrientation = "Vertical"
                            sSQL = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 218 AND Attr1 = '" + Replace(sSeries + "-" + sPartProductType, "'", "''") + "' AND Attr2 = '" + Replace(sPartInfo, "'", "''") + "'"
                            sPartNo = DataLookupAttr(sSQL, "Attr3")
                            ' When a row is found, its Attr3 text is split but not used. The
                            ' profile and the 144 length are fixed values here, while sPartValue
                            ' takes the raw Attr3 text.
                            If (sPartNo <> "") Then
                                iPartLengthArr = Split(sPartNo, ",")
                                sPartValue = sPartNo
                                sPartProfile = "V0256"
                                sPartLength = 144
                            End If
                            iCutLength = 0
                            ' The cut length steps with the lower glass height: above 33.25 up to
                            ' 39.25 gives 26, up to 45.25 gives 32, and anything taller gives 38.
                            ' A height of 42 gives 32.
                            Select Case iPartInfo3
                                Case Is <= 39.25 : iCutLength = 26
                                Case Is <= 45.25 : iCutLength = 32

                                Case Else : iCutLength = 38
                            End Select
                            sPartLocation = "Stile"
                            iPartQuantity = 2
                            Call AddPartsAndInstructions(oWindow, oMlb, oAssembly, sConditionType, sPartInfo, iPartQuantity, sSize, sPartInfo, sPartValue, sQuantityID, iPartQuantity, _
                                                         sPartLengthID, sPartLength, sPartProfileID, sPartProfile, sCutLengthID, iCutLength, _
                                                         "Part Orientation", sPartOrientation, "Part Type", "Rebar", "Rebar Location", sPartLocation, _
                                                         "", "", "", "", "", "")
                            With oAssembly.Parts.Item(oAssembly.Parts.Count - 1)
                                If Not (.Instructions.Item(sPartLengthID) Is Nothing) And Not (.Instructions.Item(sCutLengthID) Is Nothing) And Not (.Instructions.Item(sQuantityID) Is Nothing) Then
                                    .Value = CalculatePartValue(oAssembly.Parts.Item(oAssembly.Parts.Count - 1))
                                End If
                            End With
                            ' Flags the assembly itself, beyond the part, as carrying stile rebar.
                            Call AddNewAssembyInstruction(oAssembly, "Stile Rebar", "Yes")
                        End If
                    End If
                End If
            End If

        End If
        ' A Latitude casement or awning sash gets top and bottom rail support fillers, but only
        ' when the glass is triple glazed and the hinging answer is not "S".
        If oAssembly.Name = "Sash" And sSeries = "Latitude Series" And (sProductName = "Casement" Or sProductName = "Awnings") Then
            'Filler copied from Double Hung.
            'Rail Support Filler for Latitude FF
            'Only needed when glass is Triple Glazed.
            If sGlassThickness = "Triple Glazed" And Not sUnitType = "S" Then
                sPartInfo = "Rail Support Filler Top"
                sPartOrientation = "Horizontal"
                sSQL = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 218 AND Attr1 = '" + Replace(sSeries + "-" + sPartProductType, "'", "''") + "' AND Attr2 = '" + Replace(sPartInfo, "'", "''") + "'"
                sPartNo = DataLookupAttr(sSQL, "Attr3")
                If (sPartNo <> "") Then
                    iPartLengthArr = Split(sPartNo, ",")
                    sPartValue = sPartNo
                    sPartProfile = Trim(iPartLengthArr(0))
                    sPartLength = Trim(iPartLengthArr(1))
                End If
                iPartQuantity = 1
                If bIsOXO Then iPartQuantity = 1
                ' The cut length from GetPartCutLength is passed through GeneralMath.Round with a
                ' 0.0625 step before use, unlike the rebar parts above, which pass it unrounded.
                iCutLength = GetPartCutLength(oWindow, sPartOpenDirection, sPartInfo, oAssembly.Name)
                iCutLength = GeneralMath.Round(iCutLength, 0.0625, GeneralMath.RoundDirection.NearestFraction)
                Call AddPartsAndInstructions(oWindow, oMlb, oAssembly, sConditionType, sPartInfo, iPartQuantity, sSize, sPartInfo, sPartValue, sQuantityID, iPartQuantity, _
                                             sPartLengthID, sPartLength, sPartProfileID, sPartProfile, sCutLengthID, iCutLength, _
                                             "Part Orientation", sPartOrientation, "Part Type", "Rail Filler", "", "", _
                                             "", "", "", "", "", "")
                With oAssembly.Parts.Item(oAssembly.Parts.Count - 1)
                    If Not (.Instructions.Item(sPartLengthID) Is Nothing) And Not (.Instructions.Item(sCutLengthID) Is Nothing) And Not (.Instructions.Item(sQuantityID) Is Nothing) Then
                        .Value = CalculatePartValue(oAssembly.Parts.Item(oAssembly.Parts.Count - 1))
                    End If
                End With
                'Rail Support Filler for Latitude FF
                sPartInfo = "Rail Support Filler Bottom"
                ' iPartQuantity is not reset before the bottom filler, so it keeps the 1 set for
                ' the top filler.
                sPartOrientation = "Horizontal"
                sSQL = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 218 AND Attr1 = '" + Replace(sSeries + "-" + sPartProductType, "'", "''") + "' AND Attr2 = '" + Replace(sPartInfo, "'", "''") + "'"
                sPartNo = DataLookupAttr(sSQL, "Attr3")
                If (sPartNo <> "") Then
                    iPartLengthArr = Split(sPartNo, ",")
                    sPartValue = sPartNo
                    sPartProfile = Trim(iPartLengthArr(0))
                    sPartLength = Trim(iPartLengthArr(1))
                End If
                If bIsOXO Then iPartQuantity = 1
                iCutLength = GetPartCutLength(oWindow, sPartOpenDirection, sPartInfo, oAssembly.Name)
                iCutLength = GeneralMath.Round(iCutLength, 0.0625, GeneralMath.RoundDirection.NearestFraction)
                Call AddPartsAndInstructions(oWindow, oMlb, oAssembly, sConditionType, sPartInfo, iPartQuantity, sSize, sPartInfo, sPartValue, sQuantityID, iPartQuantity, _
                                             sPartLengthID, sPartLength, sPartProfileID, sPartProfile, sCutLengthID, iCutLength, _
                                             "Part Orientation", sPartOrientation, "Part Type", "Rail Filler", "", "", _
                                             "", "", "", "", "", "")
                With oAssembly.Parts.Item(oAssembly.Parts.Count - 1)
                    If Not (.Instructions.Item(sPartLengthID) Is Nothing) And Not (.Instructions.Item(sCutLengthID) Is Nothing) And Not (.Instructions.Item(sQuantityID) Is Nothing) Then
                        .Value = CalculatePartValue(oAssembly.Parts.Item(oAssembly.Parts.Count - 1))
                    End If
                End With

            End If
        End If
        'Sliding Door
        If (sProductName = "DoubleSlidingDoor" Or sProductName = "QuadSlidingDoor") And oAssembly.Name.Contains("Sash") And sSeries = "Latitude Series" Then
            ' A Latitude door sash gets single-point rebar if it is the right sash of a
            ' DoubleSlidingDoor "AF", the left sash of an "FA", or any QuadSlidingDoor sash whose
            ' name lacks "Sash - Center/". Any sash of an "FF" unit qualifies too. The other
            ' sashes fall to the ElseIf below.
            If (sProductName = "DoubleSlidingDoor" And sUnitType = "AF" And oAssembly.Name = "Sash - Right") _
            Or ((sProductName = "DoubleSlidingDoor" And sUnitType = "FA" And oAssembly.Name = "Sash - Left")) _
            Or ((sProductName = "QuadSlidingDoor" And Not (oAssembly.Name.Contains("Sash - Center/")))) _
            Or (sUnitType = "FF") Then

                '1.5" Thickness rebar for sliding doors
                iPartQuantity = 1
                ' The offset is keyed by series plus product name, while the stock rows below are
                ' keyed by sSize, which for doors uses ProductType.
                sPartInfo = "Sash Re-Bar Single Point"
                sCutLengthKey = "GlassHeight,"
                sPartOrientation = "Vertical"
                sPartLocation = "Stile"
                sBoxSize = CommonConstants.PK_LookupAttribute(oWindow, "213", sSeries + "-" + sProductName, sPartInfo, sCutLengthKey)
                iCutLength = 0
                ' The cut length is glass height plus offset only when the offset is numeric and a
                ' first glass exists. Glass 70 high with offset 3 gives 73. Otherwise it stays 0,
                ' and the shortest stock row is chosen.
                If (IsNumeric(sBoxSize) AndAlso oWindow.Glass.Count > 0 AndAlso Not oWindow.Glass(0) Is Nothing) Then
                    iCutLength = oWindow.Glass(0).Height + CDbl(sBoxSize)
                End If
                iPartLength = 999

                sSQL = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 218 AND Attr1 = '" + Replace(sSize, "'", "''") + "' AND Attr2 = '" + Replace(sPartInfo, "'", "''") + "'"
                Dim dt As System.Data.DataTable = Nothing
                Call FillAttributeDataset(sSQL, dt)
                Dim drow As System.Data.DataRow
                For Each drow In dt.Rows
                    If Not drow Is Nothing Then
                        sPartNo = drow("Attr3")
                        If CSng(sPartNo) >= iCutLength And CSng(sPartNo) < iPartLength Then iPartLength = CSng(sPartNo)
                    End If
                Next

                sPartLength = iPartLength
                Call AddPartsAndInstructions(oWindow, oMlb, oAssembly, sConditionType, sPartInfo, iPartQuantity, sSize, sPartInfo, sPartLength, sQuantityID, iPartQuantity, _
                                             sPartLengthID, sPartLength, sPartProfileID, "V0996", sCutLengthID, iCutLength, _
                                             "Part Orientation", sPartOrientation, "Part Type", "Rebar", "Rebar Location", sPartLocation, _
                                             "", "", "", "", "", "")
                With oAssembly.Parts.Item(oAssembly.Parts.Count - 1)
                    ' The part value is set to the quantity here rather than from
                    ' CalculatePartValue.
                    .Value = iPartQuantity
                End With

            ElseIf (sProductName = "DoubleSlidingDoor" And sUnitType = "AF" And oAssembly.Name = "Sash - Left") _
            Or ((sProductName = "DoubleSlidingDoor" And sUnitType = "FA" And oAssembly.Name = "Sash - Right")) _
            Or ((sProductName = "QuadSlidingDoor" And oAssembly.Name.Contains("Sash - Center/"))) Then
                ' Covers the other sash of an AF or FA double door and the center sashes of a quad
                ' door. For a quad door, a unit type ending in "L" skips drawing on "Sash -
                ' Center/Right", and one ending in "R" skips "Sash - Center/Left".
                iPartQuantity = 1
                bDrawPart = True
                If sProductName = "QuadSlidingDoor" And sUnitType.EndsWith("L") And oAssembly.Name = "Sash - Center/Right" Then bDrawPart = False
                If sProductName = "QuadSlidingDoor" And sUnitType.EndsWith("R") And oAssembly.Name = "Sash - Center/Left" Then bDrawPart = False
                ' Hardware without "Dual" takes two single-point rebars. With Dual hardware a
                ' drawn sash gets one dual-point rebar below. With Dual hardware on an undrawn
                ' quad sash the quantity becomes 2, but no part is added.
                If Not sPartType.Contains("Dual") Then iPartQuantity = 2
                If Not bDrawPart And sProductName = "QuadSlidingDoor" Then iPartQuantity = 2


                '1.5" Thickness rebar for sliding doors
                sPartInfo = "Sash Re-Bar Single Point"
                ' The single-point stock length is worked out whatever the hardware is, but the
                ' part is added only when the hardware is not Dual.
                sCutLengthKey = "GlassHeight,"
                sPartOrientation = "Vertical"
                sPartLocation = "Stile"
                sBoxSize = CommonConstants.PK_LookupAttribute(oWindow, "213", sSeries + "-" + sProductName, sPartInfo, sCutLengthKey)
                iCutLength = 0
                If (IsNumeric(sBoxSize) AndAlso oWindow.Glass.Count > 0 AndAlso Not oWindow.Glass(0) Is Nothing) Then
                    iCutLength = oWindow.Glass(0).Height + CDbl(sBoxSize)
                End If
                iPartLength = 999

                sSQL = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 218 AND Attr1 = '" + Replace(sSize, "'", "''") + "' AND Attr2 = '" + Replace(sPartInfo, "'", "''") + "'"
                Dim dt As System.Data.DataTable = Nothing
                Call FillAttributeDataset(sSQL, dt)
                Dim drow As System.Data.DataRow
                For Each drow In dt.Rows
                    If Not drow Is Nothing Then
                        sPartNo = drow("Attr3")
                        If CSng(sPartNo) >= iCutLength And CSng(sPartNo) < iPartLength Then iPartLength = CSng(sPartNo)
                    End If
                Next

                If Not sPartType.Contains("Dual") Then
                    sPartLength = iPartLength
                    Call AddPartsAndInstructions(oWindow, oMlb, oAssembly, sConditionType, sPartInfo, iPartQuantity, sSize, sPartInfo, sPartLength, sQuantityID, iPartQuantity, _
                                                 sPartLengthID, sPartLength, sPartProfileID, "V0996", sCutLengthID, iCutLength, _
                                                 "Part Orientation", sPartOrientation, "Part Type", "Rebar", "Rebar Location", sPartLocation, _
                                                 "", "", "", "", "", "")
                    With oAssembly.Parts.Item(oAssembly.Parts.Count - 1)
                        .Value = iPartQuantity
                    End With
                End If

                'Rebar for points 2 & 3 of a 3 point system
                If sPartType.Contains("Dual") And bDrawPart Then
                    ' This adds one dual-point rebar on a drawn sash. iCutLength is not reset to 0
                    ' first, so when this offset is not numeric or there is no glass, the
                    ' single-point cut length is kept.
                    iPartQuantity = 1
                    sPartInfo = "Sash Re-Bar Dual Point"
                    sCutLengthKey = "GlassHeight,"
                    sPartOrientation = "Vertical"
                    sPartLocation = "Stile"
                    sBoxSize = CommonConstants.PK_LookupAttribute(oWindow, "213", sSeries + "-" + sProductName, sPartInfo, sCutLengthKey)
                    If (IsNumeric(sBoxSize) AndAlso oWindow.Glass.Count > 0 AndAlso Not oWindow.Glass(0) Is Nothing) Then
                        iCutLength = oWindow.Glass(0).Height + CDbl(sBoxSize)
                    End If
                    sSQL = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 218 AND Attr1 = '" + Replace(sSize, "'", "''") + "' AND Attr2 = '" + Replace(sPartInfo, "'", "''") + "'"
                    Call FillAttributeDataset(sSQL, dt)
                    iPartLength = 999
                    For Each drow In dt.Rows
                        If Not drow Is Nothing Then
                            sPartNo = drow("Attr3")
                            If CSng(sPartNo) >= iCutLength And CSng(sPartNo) < iPartLength Then iPartLength = CSng(sPartNo)
                        End If
                    Next

                    sPartLength = iPartLength
                    Call AddPartsAndInstructions(oWindow, oMlb, oAssembly, sConditionType, sPartInfo, iPartQuantity, sSize, sPartInfo, sPartLength, sQuantityID, iPartQuantity, _
                                                 sPartLengthID, sPartLength, sPartProfileID, "V0996", sCutLengthID, iCutLength, _
                                                 "Part Orientation", sPartOrientation, "Part Type", "Rebar", "Rebar Location", sPartLocation, _
                                                 "", "", "", "", "", "")
                    With oAssembly.Parts.Item(oAssembly.Parts.Count - 1)
                        .Value = iPartQuantity
                    End With

                End If
            End If
        End If


        'Frame
        If oAssembly.Name = "Frame" Then
            ' Holds the cut length for each frame part below. It is reset to 0 before each lookup
            ' so that a skipped computation does not carry over the previous part's size.
            Dim iBoxSizeWidth As Single
            ' A Latitude two-wide or four-wide sliding door frame gets sill cover: one piece for
            ' two-wide and two for four-wide. The cut is width plus offset, halved for four-wide.
            ' A width of 144 with offset -1 gives 71.5 per piece.
            If bIsSlidingDoor And sSeries = "Latitude Series" And (bIsTwoWideUnit Or bIsFourWideUnit) Then
                sPartInfo = "Frame Sill Cover"
                If bIsTwoWideUnit Then
                    iPartQuantity = 1
                ElseIf bIsFourWideUnit Then
                    iPartQuantity = 2
                End If
                sCutLengthKey = "BoxWidth,"
                iBoxSizeWidth = 0
                sBoxSize = CommonConstants.PK_LookupAttribute(oWindow, "213", sSize, sPartInfo, sCutLengthKey)
                If sBoxSize <> "" Then
                    iBoxSizeWidth = iUnitWidth + CSng(sBoxSize)
                    If bIsFourWideUnit Then iBoxSizeWidth = iBoxSizeWidth / 2 'Divide by 2 for 4 wide sliders
                    iPartLength = 999
                    sSQL = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 218 AND Attr1 = '" + Replace(sSize, "'", "''") + "' AND Attr2 = '" + Replace(sPartInfo, "'", "''") + "'"
                    Dim dt As System.Data.DataTable = Nothing
                    Call FillAttributeDataset(sSQL, dt)
                    Dim drow As System.Data.DataRow
                    For Each drow In dt.Rows
                        If Not drow Is Nothing Then
                            sPartNo = drow("Attr3")
                            If CSng(sPartNo) >= iBoxSizeWidth And CSng(sPartNo) < iPartLength Then iPartLength = CSng(sPartNo)
                        End If
                    Next

                    sPartLength = iPartLength
                    ' The profile is the literal passed here. Two component name instructions are
                    ' added instead of a calculated value.
                    Call AddPartsAndInstructions(oWindow, oMlb, oAssembly, sConditionType, sPartInfo, iPartQuantity, sSize, sPartInfo, sPartLength, sQuantityID, iPartQuantity, _
                                                 sPartLengthID, sPartLength, sPartProfileID, "V0558", sCutLengthID, iBoxSizeWidth, _
                                                 "Part Type", "Sill Cover", "", "", "", "", _
                                                 "", "", "", "", "", "")
                    With oAssembly.Parts.Item(oAssembly.Parts.Count - 1)
                        Call AddNewPartInstruction(oAssembly.Parts.Item(oAssembly.Parts.Count - 1), "Component Part Name", "Sill Track Cover")
                        Call AddNewPartInstruction(oAssembly.Parts.Item(oAssembly.Parts.Count - 1), "Component Part Name 2", "Sill Track")
                    End With
                End If
            End If
            ' An "FF" Latitude sliding door frame gets a horizontal head filler cut to the first
            ' glass width plus offset. The offset is added as text through implicit conversion.
            ' iPartQuantity is not set here and keeps what an earlier block left, such as 2 after
            ' a four-wide sill cover.
            If bIsSlidingDoor And sUnitType = "FF" And sSeries = "Latitude Series" Then
                sPartInfo = "Wood Frame Filler Head"
                iBoxSizeWidth = 0
                sBoxSize = CommonConstants.PK_LookupAttribute(oWindow, "213", sSize, sPartInfo, "-")
                If (IsNumeric(sBoxSize) AndAlso oWindow.Glass.Count > 0 AndAlso Not oWindow.Glass(0) Is Nothing) Then
                    iBoxSizeWidth = oWindow.Glass(0).Width + sBoxSize
                End If
                iPartLength = 999
                sSQL = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 218 AND Attr1 = '" + Replace(sSize, "'", "''") + "' AND Attr2 = '" + Replace(sPartInfo, "'", "''") + "'"
                Dim dt2 As System.Data.DataTable = Nothing
                Call FillAttributeDataset(sSQL, dt2)
                Dim drow2 As System.Data.DataRow
                For Each drow2 In dt2.Rows
                    If Not drow2 Is Nothing Then
                        sPartNo = drow2("Attr3")
                        If CSng(sPartNo) >= iBoxSizeWidth And CSng(sPartNo) < iPartLength Then iPartLength = CSng(sPartNo)
                    End If
                Next
                sPartLength = iPartLength
                Call AddPartsAndInstructions(oWindow, oMlb, oAssembly, sConditionType, sPartInfo, iPartQuantity, sSize, sPartInfo, sPartLength, sQuantityID, iPartQuantity, _
                                             sPartLengthID, sPartLength, sPartProfileID, "V0661", sCutLengthID, iBoxSizeWidth, _
                                             "Part Type", "Wood Frame Filler", "Part Orientation", "Horizontal", "", "", _
                                             "", "", "", "", "", "")

                With oAssembly.Parts.Item(oAssembly.Parts.Count - 1)
                    If Not (.Instructions.Item(sPartLengthID) Is Nothing) And Not (.Instructions.Item(sCutLengthID) Is Nothing) And Not (.Instructions.Item(sQuantityID) Is Nothing) Then
                        .Value = CalculatePartValue(oAssembly.Parts.Item(oAssembly.Parts.Count - 1))
                    End If
                End With
                ' The side filler is cut to the window height plus offset. If that offset is not
                ' numeric, it keeps the head filler's cut length. The stock length is chosen by
                ' the same shortest-fitting rule.
                sPartInfo = "Wood Frame Filler Side"
                sBoxSize = CommonConstants.PK_LookupAttribute(oWindow, "213", sSize, sPartInfo, "-")
                If (IsNumeric(sBoxSize)) Then
                    iBoxSizeWidth = oWindow.Height + sBoxSize
                End If
                iPartLength = 999
                sSQL = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 218 AND Attr1 = '" + Replace(sSize, "'", "''") + "' AND Attr2 = '" + Replace(sPartInfo, "'", "''") + "'"
                Dim dt3 As System.Data.DataTable = Nothing
                Call FillAttributeDataset(sSQL, dt3)
                Dim drow3 As System.Data.DataRow
                For Each drow3 In dt3.Rows
                    If Not drow3 Is Nothing Then
                        sPartNo = drow3("Attr3")
                        If CSng(sPartNo) >= iBoxSizeWidth And CSng(sPartNo) < iPartLength Then iPartLength = CSng(sPartNo)
                    End If
                Next
                sPartLength = iPartLength
                Call AddPartsAndInstructions(oWindow, oMlb, oAssembly, sConditionType, sPartInfo, iPartQuantity, sSize, sPartInfo, sPartLength, sQuantityID, iPartQuantity, _
                                             sPartLengthID, sPartLength, sPartProfileID, "V0661", sCutLengthID, iBoxSizeWidth, _
                                             "Part Type", "Wood Frame Filler", "Part Orientation", "Vertical", "", "", _
                                             "", "", "", "", "", "")

                With oAssembly.Parts.Item(oAssembly.Parts.Count - 1)
                    If Not (.Instructions.Item(sPartLengthID) Is Nothing) And Not (.Instructions.Item(sCutLengthID) Is Nothing) And Not (.Instructions.Item(sQuantityID) Is Nothing) Then
                        .Value = CalculatePartValue(oAssembly.Parts.Item(oAssembly.Parts.Count - 1))
                    End If
                End With
            End If

            'Get Block Kit Parts
            If (bIsSingleSlideUnit Or bIsPictureSlider) And sSeries = "Latitude Series" And sProductType = "Component Part Kit" Then
                ' A Latitude single slider or picture slider frame ordered as "Component Part Kit"
                ' gets 3-inch sash blocks: two for a single slider, four for a picture slider.
                ' Chr(34) inserts the inch mark.
                sPartInfo = "Sash Block 3" + Chr(34) + " " + sPartColor
                If bIsSingleSlideUnit Then
                    iPartQuantity = 2
                ElseIf bIsPictureSlider Then
                    iPartQuantity = 4
                End If
                iCutLength = 3
                ' This part is built directly instead of through AddPartsAndInstructions. The ID
                ' is switched for "White" and "Beige", and any other colour keeps the ID passed to
                ' the constructor.
                Dim oPart As New MultilevelBomPart("61583", 1)
                oPart.Description = sPartInfo
                If sPartColor = "White" Then oPart.ID = "61583"
                If sPartColor = "Beige" Then oPart.ID = "61585"
                AddNewPartInstruction(oPart, "Quantity", iPartQuantity)
                AddNewPartInstruction(oPart, "Cut Length", iCutLength)
                AddNewPartInstruction(oPart, "Part Length", 192)
                AddNewPartInstruction(oPart, "Profile", "6158")
                AddNewPartInstruction(oPart, "Color", sPartColor)
                AddNewPartInstruction(oPart, "Part Type", "Sash Block")
                AddNewPartInstruction(oPart, "Component Part Name", "Sash Block 3" + Chr(34))
                ' The instruction names added above match the three constants, so the value check
                ' passes here. The part joins oAssembly.Parts only after its value is set.
                If Not (oPart.Instructions.Item(sPartLengthID) Is Nothing) And Not (oPart.Instructions.Item(sCutLengthID) Is Nothing) And Not (oPart.Instructions.Item(sQuantityID) Is Nothing) Then
                    oPart.Value = CalculatePartValue(oPart)
                End If
                oAssembly.Parts.Add(oPart)
            End If

        End If
    End Sub

End Class
