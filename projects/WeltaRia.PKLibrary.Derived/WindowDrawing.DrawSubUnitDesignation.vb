' Places green text labels on a window drawing to mark which loose sub unit or component of a
' replacement order is being supplied. DrawSubUnitDesignation reads the unit's question answers,
' chiefly the replacement item and which sub unit it is for, and returns early for excluded item
' categories or when no replacement item is set. It then picks one placement strategy, based on
' the replacement item text and the product type flags. The strategy computes one or more anchor
' points from window, panel or sub unit geometry. Each label is a zero-length DrawDimensionLine
' carrying the uppercased replacement item text, wrapped in its own LayerContainer and added to
' either the main window's oPC or the sub unit's oPC.
Imports ADOLucent
Imports System
Imports System.ComponentModel
Imports ZALDETIA.Controls.RenderControl
Imports ZALDETIA.Controls.RenderControl.Primes
Imports ZALDETIA.Win32Utilities
Imports System.Windows.Forms
Imports System.Drawing
Imports WeltaRia

Partial Public Class WindowDrawing
    Inherits GeneratedScript_Drawing

#Region "Sub Unit Designation"

    '
    ' Draws Sub Unit Designation for certain widnows based on ReplacementItem question
    '
    Private Sub DrawSubUnitDesignation(ByVal SourceCommon As VSACommon)

        ' The unit whose geometry and answers drive most branches, as returned by
        ' DrawSubUnitDesignation_GetWindow; panel-based placements measure across its full width.
        Dim Window As Window
        ' Windows to mark, from DrawSubUnitDesignation_GetList; the Astragal branch reassigns this
        ' variable to a panel list partway through its loop.
        Dim oWindows As WindowList

        ' Pass counter for the Jambliner and Head / Sill Track branch: 1 is the left or top piece,
        ' 2 is the right or bottom piece.
        Dim n As Integer

        Dim sSystemSizesStyle As FontStyle
        Dim iSystemSizesFontSize As Integer
        ' Offset of 3 drawing units added to most vertical label positions so the text sits just
        ' off the computed centre line.
        Dim lStandardMargin As Single
        Dim bIsFieldService As Boolean
        Dim bIsExteriorDoor As Boolean
        Dim bIsAdvantageSeries As Boolean
        Dim bIsGlazingBead As Boolean
        Dim bIsPDLKit As Boolean
        Dim bIsSlidingDoor As Boolean
        Dim bIsDoubleHung As Boolean
        Dim bIsSingleHung As Boolean
        Dim bIsDoubleSlider As Boolean
        Dim iSubUnitID As Integer
        Dim bIsSashKit As Boolean
        Dim bIsFoldingDoor As Boolean
        Dim bIsFoldingWindow As Boolean
        Dim bIsDoubleHungBay As Boolean
        Dim bIsSingleHungBay As Boolean
        Dim bIsCasementBay As Boolean
        Dim bIsCasementBow As Boolean
        Dim bIsStandAloneComponentPartsDoorHandleSets As Boolean
        Dim bIsTripleSlider As Boolean
        Dim bIsTiltSlideDoor As Boolean

        ' Despite its name, this is set to True as soon as any single list entry's parent reports
        ' "Frame Only", so one match is enough to continue.
        Dim bAllPartsHaveFixedFrame As Boolean


        ' Per-panel or per-window flag meaning the current position belongs to the selection, so a
        ' label should be drawn there.
        Dim bAtLeastOneInSet As Boolean


        ' Label text, which is the replacement item in upper case; several branches test it
        ' against "*" to choose alternate offsets.
        Dim sSubUnitType As String
        Dim sThisSashMaterial As String
        ' Holds a vertical coordinate in the Sash Only branch and the last branch, and a
        ' horizontal coordinate in the other branches.
        Dim fStartX As Single
        ' Orientation passed to every label; it starts Vertical, and the Jambliner and Astragal
        ' branches can switch it to Null.
        Dim bIsRotated As DimensionOrientation

        Dim MyLayerContainer As LayerContainer
        Dim MyDimensionLine As DrawDimensionLine


        Dim sReplacementItem As String
        ' Which sub unit or position the replacement is for, for example "Left", "Top", "All",
        ' "Right Center & Right" or an ordinal such as "3rd".
        Dim sForWhichSubUnit As String
        ' Second source of a position choice, read from a separate question; only the glazing bead
        ' and PDL panel loop consults it.
        Dim sSubUnitSelection As String

        Dim sTempValue As String

        Dim fGroundOffset As Single
        ' Stays 0 when there is no parent window set or no "Number of Panels Wide" layout
        ' question, and with 0 every panel-based loop draws nothing.
        Dim iNumbeOfPanelsWide As Integer


        '
        ' ZALDETIA # 40950
        '
        ' Need to draw sub unit designation
        ' for sub units other than frame and jamb, when the unit type = "frame only".
        '

        If SourceCommon Is Nothing Then Exit Sub

        ' Only the first window of SourceCommon is tested for the excluded categories; when it is
        ' missing or belongs to one of them, nothing is drawn.
        If Not SourceCommon.Windows(0) Is Nothing Then
            If CC_IsOtherMilenixItem(SourceCommon.Windows(0)) Or _
                CC_IsOtherMilenixPart(SourceCommon.Windows(0)) Or _
                CC_IsSpecialOrderItem(SourceCommon.Windows(0)) Or _
                CC_IsCustomUnit(SourceCommon.Windows(0)) Or _
                CC_IsOtherShape(SourceCommon.Windows(0)) Or _
                CC_IsComponentPartsOtherComponent(SourceCommon.Windows(0)) Or _
                CC_IsTestItem(SourceCommon.Windows(0)) Then

                Exit Sub
            End If
        Else
            Exit Sub
        End If

        ' Every later question read and every panel calculation uses this window, so drawing stops
        ' when none is found.
        Window = DrawSubUnitDesignation_GetWindow(SourceCommon)
        If Window Is Nothing Then Exit Sub

        'Early SRs modify SubUnitSelection on prod line so it may not work as my code
        'The current design would have frame only, but could have a replacement item of field service kit, head or PDL
        '

        sReplacementItem = ""
        sForWhichSubUnit = ""
        ' Field service units store the replacement choice under different question names, so this
        ' flag selects which pair of questions gets read.
        bIsFieldService = CC_IsFieldService(Window)


        If bIsFieldService Then
            sReplacementItem = GetQuestionCurrentBackEndValue(Window, "Unit", "Replacement Item", True)
            sForWhichSubUnit = GetQuestionCurrentBackEndValue(Window, "Unit", "For Which Sub Unit", True)
        Else
            sReplacementItem = GetQuestionCurrentBackEndValue(Window, "Unit", "Unit Type", True)
            sForWhichSubUnit = GetQuestionCurrentBackEndValue(Window, "Unit", "Sub Unit Type", True)
        End If

        ' Read for every unit, though only the glazing bead and PDL panel matching looks at this
        ' value.
        sSubUnitSelection = GetQuestionCurrentBackEndValue(Window, "Unit", "Component Part Sub Unit", True)
        ' An empty replacement item means nothing was ordered separately, so no list is fetched
        ' and no label is drawn.
        If sReplacementItem = "" Then Exit Sub

        oWindows = DrawSubUnitDesignation_GetList(Window)

        ' A non-field-service "Complete Unit" is labelled only when some entry's parent window is
        ' answered as "Frame Only"; otherwise the whole routine ends here.
        If sReplacementItem = "Complete Unit" And Not bIsFieldService Then
            bAllPartsHaveFixedFrame = False
            For Each W As AWindow In oWindows
                If GetQuestionCurrentBackEndValue(GetParentWindow(W, SubUnitTypes.Null), "Unit", "Unit Type", True) = "Frame Only" Then bAllPartsHaveFixedFrame = True
            Next

            If Not bAllPartsHaveFixedFrame Then
                Exit Sub
            End If
        End If

        ' Used only in the Sash Only test below, which checks for "Fiberglass" or any value
        ' containing "Steel".
        sThisSashMaterial = GetQuestionCurrentBackEndValue(Window, "Unit", "Sash Material", True)

        'any changes here probably need to be made in the CheckBackToBack Verb
        bIsExteriorDoor = CC_IsExteriorDoor(Window)
        ' Compares the series name with one fixed literal; in the Sash Only test, a match takes
        ' the panel path regardless of sash material or door type.
        bIsAdvantageSeries = Window.SeriesName = "Advantage Series"
        bIsGlazingBead = CC_IsComponentPartsGlazingBead(Window)
        bIsPDLKit = CC_IsComponentPartsPDLKit(Window)
        bIsSlidingDoor = CC_IsSlidingDoor(Window)  'This includes pivoting doors and the flush mount sliding doors
        bIsDoubleHung = CC_IsDoubleHung(Window)
        bIsSingleHung = CC_IsSingleHung(Window)
        bIsDoubleSlider = CC_IsDoubleSlider(Window)
        bIsTripleSlider = CC_IsTripleSlider(Window)

        bIsSashKit = CC_IsSashKit(Window)
        bIsFoldingDoor = CC_IsFoldingDoor(Window)
        bIsFoldingWindow = CC_IsFoldingWindow(Window)
        bIsDoubleHungBay = CC_IsDoubleHungBay(Window)
        bIsSingleHungBay = CC_IsSingleHungBay(Window)

        bIsCasementBay = CC_IsCasementBay(Window)
        bIsCasementBow = CC_IsCasementBow(Window)
        bIsStandAloneComponentPartsDoorHandleSets = CC_IsStandAloneComponentPartsDoorHandleSets(Window)
        bIsTiltSlideDoor = CC_IsTiltSlideDoor(Window)
        If Not Window.ParentWindowset Is Nothing Then
            ' The float answer is truncated with CInt, so for example 3.0 becomes 3 panels; it
            ' drives the panel loops in the Sash Only and glazing bead branches.
            If Not Window.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then iNumbeOfPanelsWide = CInt(Window.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue)
        End If


        ' Uppercasing changes only letters, so the "*" comparisons in later branches hold only
        ' when the replacement item itself is "*".
        sSubUnitType = sReplacementItem.ToUpper

        ' Every label uses the same style: Arial, 8 point, bold, green.
        iSystemSizesFontSize = 8
        lStandardMargin = 3.0
        sSystemSizesStyle = FontStyle.Bold

        'check to see if part ordered should be drawn at the end of a piece
        'basically anything that has legs in the base odrawing
        bIsRotated = DimensionOrientation.Vertical

        ' A mull kit gets no designation label at all.
        If sReplacementItem = "Mull Kit" Then Exit Sub

        ' And binds tighter than Or here, so the test reads as Sash Only And (((Fiberglass Or
        ' Steel) And exterior door) Or the series match). This branch always exits afterwards,
        ' even when the panel count is 0.
        If sReplacementItem = "Sash Only" And ((sThisSashMaterial = "Fiberglass" Or sThisSashMaterial.Contains("Steel")) And bIsExteriorDoor Or bIsAdvantageSeries) Then
            If iNumbeOfPanelsWide > 0 Then
                Dim k As Integer
                Dim bOkToAdd As Boolean

                ' Only panels 1 through 4 have a Select case here, so for example with 6 panels
                ' wide, panels 5 and 6 are never labelled in this branch.
                For k = 1 To iNumbeOfPanelsWide
                    bOkToAdd = False
                    Select Case k
                        Case 1
                            ' The first panel is chosen by "All", "Left" or "Left & Left Center".
                            If sForWhichSubUnit = "All" Or sForWhichSubUnit = "Left" Or sForWhichSubUnit = "Left & Left Center" Then bOkToAdd = True
                        Case 2
                            ' "Right" means the last panel, so its case is tied to the panel
                            ' count: with 2 panels it selects panel 2, with 3 panels panel 3, with
                            ' 4 panels panel 4.
                            If sForWhichSubUnit = "All" Or _
                                sForWhichSubUnit = "Left & Left Center" Or _
                                sForWhichSubUnit = "Center" Or _
                                   sForWhichSubUnit = "Left Center" Or _
                                   (sForWhichSubUnit = "Right" And iNumbeOfPanelsWide = 2) Then
                                bOkToAdd = True
                            End If
                        Case 3
                            If sForWhichSubUnit = "All" Or sForWhichSubUnit = "Right Center & Right" Or (sForWhichSubUnit = "Right" And iNumbeOfPanelsWide = 3) Or (sForWhichSubUnit = "Right Center") Then bOkToAdd = True
                        Case 4
                            If sForWhichSubUnit = "All" Or (sForWhichSubUnit = "Right Center & Right") Or (sForWhichSubUnit = "Right" And iNumbeOfPanelsWide = 4) Then bOkToAdd = True

                    End Select
                    ' Vertical middle of the main window plus the 3 unit margin; it is the same
                    ' for every panel, so each label sits on one horizontal line.
                    fStartX = Window.StartY + Window.Height / 2 + lStandardMargin
                    If bOkToAdd Then
                        MyLayerContainer = New LayerContainer("Loose Component")

                        ' Both x arguments are the same panel centre, StartX + Width/(2N) +
                        ' Width/N*(k-1); for example Width 120 and N 3 give offsets 20, 60 and 100
                        ' for panels 1 to 3. Start and end coincide, so the line has zero length
                        ' and only anchors the text.
                        MyDimensionLine = New DrawDimensionLine( _
                                                  Window.StartX + Window.Width / (iNumbeOfPanelsWide * 2) + Window.Width / iNumbeOfPanelsWide * (k - 1), _
                                                    fStartX, _
                                                    Window.StartX + Window.Width / (2 * iNumbeOfPanelsWide) + Window.Width / iNumbeOfPanelsWide * (k - 1), _
                                                    fStartX, _
                                                    0.0, _
                                                    sSubUnitType, _
                                                    iSystemSizesFontSize, _
                                                    Color.Green, _
                                                    "Arial", _
                                                    sSystemSizesStyle, _
                                                    bIsRotated _
                                                )
                        MyDimensionLine.ShowLines = False
                        MyLayerContainer.AddPrime(MyDimensionLine)
                        ' Panel labels go onto the main window's layer collection, because panel
                        ' positions are measured across the main window's full width.
                        Window.oPC.AddLayer(MyLayerContainer)
                    End If
                Next
            End If

            Exit Sub
        End If

        ' Two passes per window: a selection containing "All" draws both, one containing "Left" or
        ' "Top" draws pass 1, and one containing "Right" or "Bottom" draws pass 2, so a text with
        ' both words also draws both.
        If sReplacementItem = "Jambliner Only" Or sReplacementItem = "Head / Sill Track Only" Then
            For Each W As Window In oWindows
                For n = 1 To 2
                    If sForWhichSubUnit.Contains("All") Or _
                        ((sForWhichSubUnit.Contains("Left") Or sForWhichSubUnit.Contains("Top")) And n = 1) Or _
                        ((sForWhichSubUnit.Contains("Right") Or sForWhichSubUnit.Contains("Bottom")) And n = 2) Then

                        fStartX = W.StartX

                        ' Sliders are detected from the ProductType name; their labels are centred
                        ' horizontally and offset vertically, while other products keep mid height
                        ' and are offset horizontally.
                        If W.ProductType.ToString.Contains("Slider") Then
                            fStartX += W.Width / 2
                            'here we need to determine how far down in the alum. the text should be
                            'we need to clear both the steel head and sill retainers

                            If sSubUnitType = "*" Then
                                If n = 1 Then
                                    ' For the "*" label the first piece sits 5 units in from the
                                    ' far edge of the height, for example StartY + 55 when Height
                                    ' is 60; otherwise it sits 1 unit in, at StartY + 59.
                                    fGroundOffset = W.Height - 5
                                End If
                                If n = 2 Then fGroundOffset = 1
                            Else
                                If n = 1 Then fGroundOffset = W.Height - 1
                                If n = 2 Then fGroundOffset = 1
                            End If
                        Else
                            'here we need to drop it below the top of the sill bacause we will knock out the minimum 3 " tube
                            fGroundOffset = W.Height / 2
                            ' Example: StartX 10 and Width 40 put the "*" labels at 13 and 47, and
                            ' other labels at 11 and 49.
                            If sSubUnitType = "*" Then
                                'knock out two pieces of the min 3" center mull

                                If n = 1 Then fStartX += 3
                                If n = 2 Then fStartX += W.Width - 3
                            Else
                                If n = 1 Then fStartX = fStartX + 1
                                If n = 2 Then fStartX += W.Width - 1
                                ' Once set, the orientation stays Null for the remaining passes
                                ' and windows of this loop.
                                bIsRotated = DimensionOrientation.Null
                            End If
                        End If

                        MyLayerContainer = New LayerContainer("Loose Sub Unit")

                        MyDimensionLine = New DrawDimensionLine( _
                                                        fStartX, _
                                                            W.StartY + fGroundOffset, _
                                                            fStartX, _
                                                            W.StartY + fGroundOffset, _
                                                            0.0, _
                                                            sSubUnitType, _
                                                            iSystemSizesFontSize, _
                                                            Color.Green, _
                                                            "Arial", _
                                                            sSystemSizesStyle, _
                                                            bIsRotated _
                                                        )
                        MyDimensionLine.ShowLines = False
                        MyLayerContainer.AddPrime(MyDimensionLine)
                        ' These labels are added to the main window's layer even though their
                        ' positions come from each list entry W.
                        Window.oPC.AddLayer(MyLayerContainer)

                    End If
                Next  'Left and Right

            Next  'oWindows, looking for those that match the left right or all
        ElseIf sReplacementItem = "Astragal Only" Then
            ' Astragal labels are drawn unrotated unless the label is "*".
            If sSubUnitType <> "*" Then bIsRotated = DimensionOrientation.Null

            For Each W As Window In oWindows
                ' For folding and multi-slide units the astragal sits where the left panels end,
                ' so the left panel count is read first; a non-numeric folding answer leaves the
                ' count at 0, and the label then stays at the window's centre.
                If CC_IsFoldingDoorOrWindow(W) Or CC_IsMultiSlide(W) Then
                    iSubUnitID = 0
                    If CC_IsFoldingDoorOrWindow(W) Then
                        sTempValue = GetQuestionCurrentBackEndValue(W, "Unit", "Number of Left Panels", True)
                        If IsNumeric(sTempValue) Then iSubUnitID = CInt(sTempValue)
                    ElseIf CC_IsMultiSlide(W) Then
                        iSubUnitID = CInt(CustomValue("ReturnMultiSlideDoor_NumberOfLeftPanels", W.ParentCommon, W))
                    End If

                    fStartX = W.StartX + W.Width / 2

                    If iSubUnitID > 0 Then
                        ' The variable now names the panel list, but the outer For Each keeps
                        ' enumerating the list it started with, because VB evaluates the
                        ' collection expression once when the loop begins.
                        oWindows = W.SubUnits.GetByType(SubUnitTypes.Panel) 'While there may be a weaker functional way of doing this
                        'it is the only way that I could find all of the Narrow Flange Quterback Astragals doing this one at a time.
                        If oWindows.Count >= iSubUnitID Then
                            ' Example: a left count of 2 with panel 2 ending at 60 and panel 3
                            ' starting at 64 gives 62, the middle of the gap; with no following
                            ' panel the label sits on panel 2's EndX.
                            fStartX = oWindows(iSubUnitID - 1).EndX
                            If oWindows.Count >= (iSubUnitID + 1) Then
                                fStartX = fStartX + (oWindows(iSubUnitID).StartX - oWindows(iSubUnitID - 1).EndX) / 2
                            End If
                        End If
                    End If

                    MyLayerContainer = New LayerContainer("Loose Sub Unit")

                    MyDimensionLine = New DrawDimensionLine( _
                                                fStartX, _
                                                    W.StartY + W.Height / 2, _
                                                    fStartX, _
                                                    W.StartY + W.Height / 2, _
                                                    0.0, _
                                                    sSubUnitType, _
                                                    iSystemSizesFontSize, _
                                                    Color.Green, _
                                                    "Arial", _
                                                    sSystemSizesStyle, _
                                                    bIsRotated _
                                                )
                    MyDimensionLine.ShowLines = False
                    MyLayerContainer.AddPrime(MyDimensionLine)
                    Window.oPC.AddLayer(MyLayerContainer)

                ElseIf CC_IsExteriorDoor(W) And iNumbeOfPanelsWide = 3 And sForWhichSubUnit <> "" Then
                    For k As Integer = 1 To 2
                        If sForWhichSubUnit.Contains("All") Or _
                                (sForWhichSubUnit.Contains("Left") And k = 1) Or _
                                (sForWhichSubUnit.Contains("Right") And k = 2) Then
                            fStartX = W.StartX
                            If k = 1 Then fStartX += W.Width / 3
                            If k = 2 Then fStartX += W.Width / 3 * 2

                            MyLayerContainer = New LayerContainer("Loose Sub Unit")

                            MyDimensionLine = New DrawDimensionLine( _
                                                           fStartX, _
                                                            W.StartY + W.Height / 2, _
                                                            fStartX, _
                                                            W.StartY + W.Height / 2, _
                                                            0.0, _
                                                            sSubUnitType, _
                                                            iSystemSizesFontSize, _
                                                            Color.Green, _
                                                            "Arial", _
                                                            sSystemSizesStyle, _
                                                            bIsRotated _
                                                        )
                            MyDimensionLine.ShowLines = False
                            MyLayerContainer.AddPrime(MyDimensionLine)
                            Window.oPC.AddLayer(MyLayerContainer)
                        End If
                    Next
                Else
                    ' Any other window gets a single astragal label at its centre.
                    MyLayerContainer = New LayerContainer("Loose Sub Unit")

                    MyDimensionLine = New DrawDimensionLine( _
                                                    W.StartX + W.Width / 2, _
                                                    W.StartY + W.Height / 2, _
                                                    W.StartX + W.Width / 2, _
                                                    W.StartY + W.Height / 2, _
                                                    0.0, _
                                                    sSubUnitType, _
                                                    iSystemSizesFontSize, _
                                                    Color.Green, _
                                                    "Arial", _
                                                    sSystemSizesStyle, _
                                                    bIsRotated _
                                                )
                    MyDimensionLine.ShowLines = False
                    MyLayerContainer.AddPrime(MyDimensionLine)
                    Window.oPC.AddLayer(MyLayerContainer)
                End If

            Next
        ElseIf bIsGlazingBead Or bIsPDLKit Then
            ' Door-style products are matched per panel across the main window, while hung and
            ' slider products below are matched by position within each list entry.
            If bIsExteriorDoor Or bIsSlidingDoor Or bIsFoldingDoor Or bIsFoldingWindow Or bIsTiltSlideDoor Then
                If iNumbeOfPanelsWide > 0 Then

                    For k As Integer = 1 To iNumbeOfPanelsWide
                        bAtLeastOneInSet = False
                        Select Case k
                            Case 1
                                ' A panel is chosen by the positional words or by an ordinal; both
                                ' the sub unit question and the component part sub unit question
                                ' are checked, so either answer selects the panel.
                                If sForWhichSubUnit = "All" Or _
                                            sForWhichSubUnit = "Left" Or _
                                            sForWhichSubUnit = "Left & Left Center" Or _
                                            sForWhichSubUnit = "1st" Or _
                                            sSubUnitSelection = "1st" Or _
                                            sSubUnitSelection = "Left" Then bAtLeastOneInSet = True

                            Case 2
                                If sForWhichSubUnit = "All" Or _
                                    sForWhichSubUnit = "Left & Left Center" Or _
                                    sForWhichSubUnit = "Center" Or _
                                    sForWhichSubUnit = "Left Center" Or _
                                    (sForWhichSubUnit = "Right" And iNumbeOfPanelsWide = 2) Or _
                                    (sSubUnitSelection = "Right" And iNumbeOfPanelsWide = 2) Or _
                                    sForWhichSubUnit = "2nd" Or _
                                    sSubUnitSelection = "2nd" Then bAtLeastOneInSet = True
                            Case 3
                                If sForWhichSubUnit = "All" Or _
                                    sForWhichSubUnit = "Right Center & Right" Or _
                                    (sForWhichSubUnit = "Right" And iNumbeOfPanelsWide = 3) Or _
                                    (sSubUnitSelection = "Right" And iNumbeOfPanelsWide = 3) Or _
                                    sForWhichSubUnit = "Right Center" Or _
                                    sForWhichSubUnit = "3rd" Or _
                                    sSubUnitSelection = "3rd" Or _
                                    sSubUnitSelection = "Right Center" Then bAtLeastOneInSet = True
                            Case 4
                                If sForWhichSubUnit = "All" Or _
                                    sForWhichSubUnit = "Right Center & Right" Or _
                                    (sForWhichSubUnit = "Right" And iNumbeOfPanelsWide = 4) Or _
                                    sForWhichSubUnit = "4th" Or _
                                    (sSubUnitSelection = "Right" And iNumbeOfPanelsWide = 4) Or _
                                    sSubUnitSelection = "4th" Then bAtLeastOneInSet = True
                            ' Panels 5 to 16 can be picked only by an ordinal such as "5th"; with
                            ' more than 16 panels, the extra panels never match.
                            Case 5
                                If sForWhichSubUnit = "5th" Or sSubUnitSelection = "5th" Then bAtLeastOneInSet = True
                            Case 6
                                If sForWhichSubUnit = "6th" Or sSubUnitSelection = "6th" Then bAtLeastOneInSet = True
                            Case 7
                                If sForWhichSubUnit = "7th" Or sSubUnitSelection = "7th" Then bAtLeastOneInSet = True
                            Case 8
                                If sForWhichSubUnit = "8th" Or sSubUnitSelection = "8th" Then bAtLeastOneInSet = True
                            Case 9
                                If sForWhichSubUnit = "9th" Or sSubUnitSelection = "9th" Then bAtLeastOneInSet = True
                            Case 10
                                If sForWhichSubUnit = "10th" Or sSubUnitSelection = "10th" Then bAtLeastOneInSet = True
                            Case 11
                                If sForWhichSubUnit = "11th" Or sSubUnitSelection = "11th" Then bAtLeastOneInSet = True
                            Case 12
                                If sForWhichSubUnit = "12th" Or sSubUnitSelection = "12th" Then bAtLeastOneInSet = True
                            Case 13
                                If sForWhichSubUnit = "13th" Or sSubUnitSelection = "13th" Then bAtLeastOneInSet = True
                            Case 14
                                If sForWhichSubUnit = "14th" Or sSubUnitSelection = "14th" Then bAtLeastOneInSet = True
                            Case 15
                                If sForWhichSubUnit = "15th" Or sSubUnitSelection = "15th" Then bAtLeastOneInSet = True
                            Case 16
                                If sForWhichSubUnit = "16th" Or sSubUnitSelection = "16th" Then bAtLeastOneInSet = True
                        End Select

                        Dim fComponentPartHeight As Single

                        'get top and bottom heights of the Glazing Bead or the PDL
                        'top + ((bottom-top)/2)
                        fComponentPartHeight = Window.StartY + Window.Height / 2 + lStandardMargin

                        If bAtLeastOneInSet Then

                            MyLayerContainer = New LayerContainer("Loose Component")

                            MyDimensionLine = New DrawDimensionLine( _
                                                 Window.StartX + Window.Width / (iNumbeOfPanelsWide * 2) + Window.Width / iNumbeOfPanelsWide * (k - 1), _
                                                    fComponentPartHeight, _
                                                  Window.StartX + Window.Width / (2 * iNumbeOfPanelsWide) + Window.Width / iNumbeOfPanelsWide * (k - 1), _
                                                    fComponentPartHeight, _
                                                    0.0, _
                                                    sSubUnitType, _
                                                    iSystemSizesFontSize, _
                                                    Color.Green, _
                                                    "Arial", _
                                                    sSystemSizesStyle, _
                                                    bIsRotated _
                                                )
                            MyDimensionLine.ShowLines = False
                            MyLayerContainer.AddPrime(MyDimensionLine)
                            Window.oPC.AddLayer(MyLayerContainer)
                        End If
                    Next

                End If
            ElseIf bIsDoubleHung Or bIsSingleHung Or bIsSashKit Or bIsDoubleHungBay Or bIsSingleHungBay Then
                For Each W As Window In oWindows
                    'see if PDL or Glazing Bead is at the top or bottom of the Single Hung or Double Hung window
                    'Only Below for SingleHung Bottom Mull Kit
                    'only at the the top or bottom fo the sash for DoubleHung Sash Kit

                    bAtLeastOneInSet = False
                    Dim fComponentPartHeight As Single = 0

                    fComponentPartHeight = W.StartY

                    ' Example: StartY 0 and Height 60 put a "Top" label at 45 + 3 = 48 and a
                    ' "Bottom" label at 15 + 3 = 18; any other selection draws nothing for this
                    ' window.
                    If sForWhichSubUnit = "Top" Then
                        bAtLeastOneInSet = True
                        fComponentPartHeight = fComponentPartHeight + (W.Height / 2 + W.Height / 4)
                    ElseIf sForWhichSubUnit = "Bottom" Then
                        bAtLeastOneInSet = True
                        fComponentPartHeight = fComponentPartHeight + (W.Height / 2 - W.Height / 4)
                    End If

                    fComponentPartHeight = fComponentPartHeight + lStandardMargin

                    If bAtLeastOneInSet Then

                        MyLayerContainer = New LayerContainer("Loose Component")

                        MyDimensionLine = New DrawDimensionLine( _
                                              W.StartX + W.Width / 2, _
                                                fComponentPartHeight, _
                                                W.StartX + W.Width / 2, _
                                                fComponentPartHeight, _
                                                0.0, _
                                                sSubUnitType, _
                                                iSystemSizesFontSize, _
                                                Color.Green, _
                                                "Arial", _
                                                sSystemSizesStyle, _
                                                bIsRotated _
                                            )
                        MyDimensionLine.ShowLines = False
                        MyLayerContainer.AddPrime(MyDimensionLine)
                        Window.oPC.AddLayer(MyLayerContainer)
                    End If
                Next

            ElseIf bIsDoubleSlider Then
                For Each W As Window In oWindows
                    'see if PDL or Glazing Bead is at the left or right of the slider

                    bAtLeastOneInSet = False
                    Dim fComponentPartHeight As Single = 0
                    Dim fCenterX As Single = 0

                    fComponentPartHeight = W.StartY
                    fCenterX = W.StartX

                    ' Only exact "Left" or "Right" selections draw; the x position comes from the
                    ' main window's centre, shifted by a quarter of this entry's width.
                    If sForWhichSubUnit = "Left" Then
                        bAtLeastOneInSet = True
                        ' Example: Window.Width 72 and W.Width 36 give Window.StartX + 27 for Left
                        ' and Window.StartX + 45 for Right. The initial W.StartX is only kept when
                        ' nothing is drawn.
                        fCenterX = Window.StartX + Window.Width / 2 - W.Width / 4
                        fComponentPartHeight = fComponentPartHeight + W.Height / 2
                    ElseIf sForWhichSubUnit = "Right" Then
                        bAtLeastOneInSet = True
                        fCenterX = Window.StartX + Window.Width / 2 + W.Width / 4
                        fComponentPartHeight = fComponentPartHeight + W.Height / 2
                    End If

                    fComponentPartHeight = fComponentPartHeight + lStandardMargin

                    If bAtLeastOneInSet Then

                        MyLayerContainer = New LayerContainer("Loose Component")

                        MyDimensionLine = New DrawDimensionLine( _
                                                fCenterX, _
                                                fComponentPartHeight, _
                                                fCenterX, _
                                                fComponentPartHeight, _
                                                0.0, _
                                                sSubUnitType, _
                                                iSystemSizesFontSize, _
                                                Color.Green, _
                                                "Arial", _
                                                sSystemSizesStyle, _
                                                bIsRotated _
                                            )
                        MyDimensionLine.ShowLines = False
                        MyLayerContainer.AddPrime(MyDimensionLine)
                        Window.oPC.AddLayer(MyLayerContainer)
                    End If
                Next

            ElseIf bIsTripleSlider Then
                For Each W As Window In oWindows
                    'see if PDL or Glazing Bead is at the left, center or right of the slider

                    bAtLeastOneInSet = False
                    Dim fComponentPartHeight As Single = 0
                    Dim fCenterX As Single = 0

                    fComponentPartHeight = W.StartY
                    fCenterX = W.StartX

                    ' Exact "Left", "Center" or "Right" selections draw, shifted from the main
                    ' window's centre by a third of this entry's width; any other selection leaves
                    ' the flag False and draws nothing.
                    If sForWhichSubUnit = "Left" Then
                        bAtLeastOneInSet = True
                        ' Example: Window.Width 90 and W.Width 90 give Window.StartX plus 15 for
                        ' Left, 45 for Center and 75 for Right.
                        fCenterX = Window.StartX + Window.Width / 2 - W.Width / 3
                        fComponentPartHeight = fComponentPartHeight + W.Height / 2
                    ElseIf sForWhichSubUnit = "Right" Then
                        bAtLeastOneInSet = True
                        fCenterX = Window.StartX + Window.Width / 2 + W.Width / 3
                        fComponentPartHeight = fComponentPartHeight + W.Height / 2
                    ElseIf sForWhichSubUnit = "Center" Then
                        bAtLeastOneInSet = True
                        fCenterX = Window.StartX + Window.Width / 2
                        fComponentPartHeight = fComponentPartHeight + W.Height / 2
                    End If

                    fComponentPartHeight = fComponentPartHeight + lStandardMargin

                    If bAtLeastOneInSet Then

                        MyLayerContainer = New LayerContainer("Loose Component")

                        MyDimensionLine = New DrawDimensionLine( _
                                                fCenterX, _
                                                fComponentPartHeight, _
                                                fCenterX, _
                                                fComponentPartHeight, _
                                                0.0, _
                                                sSubUnitType, _
                                                iSystemSizesFontSize, _
                                                Color.Green, _
                                                "Arial", _
                                                sSystemSizesStyle, _
                                                bIsRotated _
                                            )
                        MyDimensionLine.ShowLines = False
                        MyLayerContainer.AddPrime(MyDimensionLine)
                        Window.oPC.AddLayer(MyLayerContainer)
                    End If
                Next
            Else
                ' Products that match none of the listed types get one label at the centre of each
                ' list entry, with no position filtering.
                For Each W As Window In oWindows
                    'No Components
                    Dim fComponentPartHeight As Single = 0

                    fComponentPartHeight = W.StartY
                    fComponentPartHeight = fComponentPartHeight + W.Height / 2
                    fComponentPartHeight = fComponentPartHeight + lStandardMargin


                    MyLayerContainer = New LayerContainer("Loose Sub Unit")

                    MyDimensionLine = New DrawDimensionLine( _
                                              W.StartX + W.Width / 2, _
                                                fComponentPartHeight, _
                                            W.StartX + W.Width / 2, _
                                                fComponentPartHeight, _
                                                0.0, _
                                                sSubUnitType, _
                                                iSystemSizesFontSize, _
                                                Color.Green, _
                                                "Arial", _
                                                sSystemSizesStyle, _
                                                bIsRotated _
                                            )
                    MyDimensionLine.ShowLines = False
                    MyLayerContainer.AddPrime(MyDimensionLine)
                    ' Unlike the other component labels, this one is added to the entry's own
                    ' layer, not the main window's.
                    W.oPC.AddLayer(MyLayerContainer)

                Next


            End If

        Else
            'find the parent window of the window for each child unit
            For Each W As Window In oWindows
                ' Each entry is labelled only when its parent window is one of SourceCommon's
                ' windows; the comparison uses Is, so it matches by object reference, not by equal
                ' values.
                Dim oParentWindow As AWindow = GetParentWindow(W, SubUnitTypes.Null)
                Dim bIncludeThisWindow As Boolean = False

                Dim oTempCommon As AWindow
                For Each oTempCommon In SourceCommon.Windows
                    If oParentWindow Is oTempCommon Then
                        bIncludeThisWindow = True
                        Exit For
                    End If
                Next

                If bIncludeThisWindow Then
                    ' Vertical position, built up from the entry's StartY.
                    fStartX = W.StartY
                    If bIsFieldService Then
                        ' The parent's answers overwrite the values read at the start, so these
                        ' variables keep the last included parent's answers from here on.
                        sReplacementItem = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Item", True)
                        sForWhichSubUnit = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "For Which Sub Unit", True)
                    Else
                        sReplacementItem = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Unit Type", True)
                        sForWhichSubUnit = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Sub Unit Type", True)
                    End If

                    ' The label follows each parent's own replacement item, except that a "*"
                    ' label is kept for every entry.
                    If sSubUnitType <> "*" Then sSubUnitType = sReplacementItem.ToUpper()

                    ' Example with StartY 0 and Height 40: a "*" frame label lands at 35, near the
                    ' far edge; any other label lands at 20 + 3 = 23.
                    If sSubUnitType = "*" And (sReplacementItem = "Frame Only" Or sForWhichSubUnit = "Combination Frame Only") Then
                        fStartX = fStartX + (W.Height - 5)
                    Else
                        fStartX = fStartX + (W.Height / 2 + lStandardMargin)
                    End If

                    MyLayerContainer = New LayerContainer("Loose Sub Unit")

                    MyDimensionLine = New DrawDimensionLine( _
                                                W.StartX + W.Width / 2, _
                                                    fStartX, _
                                                    W.StartX + W.Width / 2, _
                                                    fStartX, _
                                                    0.0, _
                                                    sSubUnitType, _
                                                    iSystemSizesFontSize, _
                                                    Color.Green, _
                                                    "Arial", _
                                                    sSystemSizesStyle, _
                                                    bIsRotated _
                                                )
                    MyDimensionLine.ShowLines = False
                    MyLayerContainer.AddPrime(MyDimensionLine)

                    ' Screen and combination labels go onto the main window's layer; every other
                    ' label goes onto the entry's own layer.
                    If sReplacementItem = "Screen Only" Or sReplacementItem = "Combination Only" Then
                        Window.oPC.AddLayer(MyLayerContainer)
                    Else
                        W.oPC.AddLayer(MyLayerContainer)
                    End If

                End If
            Next

        End If


    End Sub


#End Region


End Class
