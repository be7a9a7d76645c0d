' Works out trim dimensions for a window or door unit from its configuration answers: the frame
' offsets on each side, the interlock or astragal width at each joint between slabs, and the extra
' cut for a raised panel detail. GetFrameThicknessOffsets and GetRaisedPanelDetailOffset climb to
' the topmost parent window and read question answers there, while GetInterlockWidths reads them
' from the window it is given. All three read fresh answers through CSSharedFunctions on every
' call and keep no state between calls. The private helpers walk the parent chain, search the
' subunit tree recursively, and compute an arch drop from a radius and a chord width.
Imports WeltaRia
Imports WeltaRia.PKLibrary.CommonConstants
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports WeltaRia.CustomCommonFunctions
Imports WeltaRia.CustomConstants

Partial Public Class WindowQuestionFiltering_PanelStyle
    Inherits VSAPKLibrary

#Region "User Functions - Gets"

#Region "Trim Calcs"

    ''' <summary>
    ''' returns the frame thickness offsets (bottom, left side, right side and top) of the unit
    ''' based on the sill, the series, the model and the operation
    ''' </summary>
    ''' <param name="oW">the VSA window.</param>
    ''' <returns>the offsets of the frame</returns>
    ''' <remarks></remarks>
    Public Function GetFrameThicknessOffsets(ByVal oW As Window) As OffsetSettings

        ' The flags and answers below are read once up front and then drive two separate decision
        ' chains, one for the bottom offset and one for the side and top offsets, so each chain
        ' can be changed without touching the other.
        Dim bIsComplementaryProduct As Boolean
        Dim bIsFolding As Boolean
        Dim bIsMultiSlide As Boolean
        Dim bIsPivot As Boolean
        Dim bIsSliding As Boolean
        Dim bIsSwingTransom As Boolean
        Dim bIsVistaLuxeAL As Boolean
        Dim oOffsets As OffsetSettings
        Dim oItem As Window
        Dim sClad As String
        Dim sHnge As String
        Dim sModel As String
        Dim sOperate As String
        Dim sSashMtl As String
        Dim sSeries As String
        Dim sSideOperate As String
        Dim sSill As String

        ' Climbs to the topmost ancestor, because question answers and product classification are
        ' read from that root unit. If oW has no parent, oItem is oW itself. The sill and the
        ' series, by contrast, are taken from oW.
        oItem = oW
        While Not oItem.ParentWindow Is Nothing
            oItem = CType(oItem.ParentWindow, Window)
        End While

        ' The sill is resolved from oW through a named custom string function rather than from the
        ' root unit, so a wrapped or nested window can report its own sill.
        sSill = CSSharedFunctions.CustomString("GetDoorSillFromWindowOrWrap", Nothing, oW)

        sOperate = CSSharedFunctions.GetQuestionCurrentBackEndValue(oItem, "Unit", "Operation", True)
        sSideOperate = CSSharedFunctions.GetQuestionCurrentBackEndValue(oItem, "Unit", "Sidelite Operation", True)
        sHnge = CSSharedFunctions.GetQuestionCurrentBackEndValue(oItem, "Unit", "Hinging", True)
        sModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oItem, "Unit", "Model", True)
        sSashMtl = CSSharedFunctions.GetQuestionCurrentBackEndValue(oItem, "Unit", "Sash Material", True)
        sClad = CSSharedFunctions.GetQuestionCurrentBackEndValue(oItem, "Unit", "Clad Profile", True)
        sSeries = oW.SeriesName.ToString

        bIsFolding = CSSharedFunctions.CC_IsFoldingDoorOrWindow(oItem)
        bIsMultiSlide = CSSharedFunctions.CC_IsMultiSlide(oItem)
        bIsSwingTransom = CSSharedFunctions.CC_IsSwingingDoorTransom(oItem)
        bIsSliding = CSSharedFunctions.CC_IsSlidingDoor(oItem)
        bIsPivot = CSSharedFunctions.CC_IsPivotDoor(oItem)
        bIsVistaLuxeAL = CSSharedFunctions.CC_IsVistaLuxeAL(oItem)
        bIsComplementaryProduct = CSSharedFunctions.CC_IsComplementaryProducts(oItem)

        ' Any offset that no branch below assigns keeps whatever default OffsetSettings gives it.
        ' For example, a VistaLuxe complementary swing transom whose operation is neither Inswing
        ' nor Outswing, or a sill text missing from the table, leaves BottomOffset unassigned.
        oOffsets = New OffsetSettings()

        'bottom offset
        If bIsMultiSlide Then
            ' Branch order sets priority: a unit flagged as both multi-slide and sliding gets 0
            ' here and never reaches the sliding cases.
            oOffsets.BottomOffset = 0
        ElseIf bIsSliding And (sModel = "Garden-Aire" Or sModel = "Complementary Forgent - Wood" Or sSeries = "VistaLuxe Collection") Then
            ' The bracketed Or group means either model or the VistaLuxe series qualifies, but
            ' only for sliding units. A sliding Viewport fails this test and gets 0.65625 on the
            ' next branch.
            oOffsets.BottomOffset = 0.75
        ElseIf bIsSliding And sModel = "Viewport" Then
            oOffsets.BottomOffset = 0.65625
        ElseIf sSeries = "VistaLuxe Collection" And bIsSwingTransom Then
            ' Only complementary VistaLuxe swing transoms depend on the operation.
            ' Non-complementary ones get 0.875 whatever the operation.
            If bIsComplementaryProduct Then
                If sOperate = "Inswing" Then
                    oOffsets.BottomOffset = 0.75
                ElseIf sOperate = "Outswing" Then
                    oOffsets.BottomOffset = 1.0625
                End If
            Else
                oOffsets.BottomOffset = 0.875
            End If
        ElseIf bIsPivot And Not bIsVistaLuxeAL Then
            ' Pivot doors outside VistaLuxe AL only tell apart the thermal-break ADA sill, and
            ' every other sill, including an empty one, gives 0. VistaLuxe AL pivots fall through
            ' to the general sill table below.
            Select Case sSill
                Case "ADA-compliant w/ Thermal Break"
                    oOffsets.BottomOffset = 0.5
                Case Else
                    oOffsets.BottomOffset = 0
            End Select
        Else
            ' General case, matched on the exact sill text. An empty sill is treated like
            ' Aluminum.
            Select Case sSill
                Case "Aluminum", ""
                    If sSeries = "VistaLuxe Collection" Then
                        ' Order matters inside VistaLuxe aluminum sills. Inswing with a Fixed -
                        ' Direct Set sidelite returns 0.75 before the 2.0 inswing sill check runs,
                        ' so that check only affects the other inswing units, which get 0.96875 or
                        ' else 0.78125.
                        If sOperate = "Inswing" And sSideOperate = "Fixed - Direct Set" Then
                            oOffsets.BottomOffset = 0.75
                        ElseIf sOperate = "Inswing" And CSSharedFunctions.CC_IsVistaLuxe2_0InswingSill(oItem) Then
                            oOffsets.BottomOffset = 0.96875
                        ElseIf sOperate = "Inswing" Then
                            oOffsets.BottomOffset = 0.78125
                        Else
                            oOffsets.BottomOffset = 0.75
                        End If
                    ElseIf sOperate = "Inswing" Then
                        ' Outside VistaLuxe, an aluminum or empty sill gives 1.375 for Inswing and
                        ' 0.96875 for any other operation, including an empty one.
                        oOffsets.BottomOffset = 1.375
                    Else
                        oOffsets.BottomOffset = 0.96875
                    End If
                Case "Aluminum Low Profile"
                    oOffsets.BottomOffset = 0.75
                Case "Adjustable Wood Cap"
                    oOffsets.BottomOffset = 1.21875
                Case "ADA-compliant w/ Thermal Break"
                    oOffsets.BottomOffset = 0.5
                Case "ADA-compliant w/o Thermal Break"
                    oOffsets.BottomOffset = 0.25
                Case "Mahogany"
                    oOffsets.BottomOffset = 0.96875
                Case "Mahogany - No Edge Glue"
                    oOffsets.BottomOffset = 1.75
                Case "Mahogany - Edge Glue"
                    oOffsets.BottomOffset = 1.75
                Case "Oak"
                    oOffsets.BottomOffset = 0.96875
                Case "Oak - Edge Glue"
                    oOffsets.BottomOffset = 1.75
                Case "Custom Species Wood Sill"
                    ' For a custom species wood sill only Inswing and Outswing assign a value. Any
                    ' other operation leaves the bottom offset unassigned.
                    If sOperate = "Outswing" Then
                        oOffsets.BottomOffset = 0.96875
                    ElseIf sOperate = "Inswing" Then
                        oOffsets.BottomOffset = 1.75
                    End If
                Case "No Sill"
                    If sOperate = "Inswing" Then
                        oOffsets.BottomOffset = 0
                    Else
                        oOffsets.BottomOffset = 0
                    End If
                Case "Bronze"
                    oOffsets.BottomOffset = 1.5625
                Case "Weep"
                    oOffsets.BottomOffset = 1.5625
                Case "Recessed Non-Weep Sill", "Recessed Weep Sill"
                    ' 0.015625 is 1/64, so a recessed sill adds almost nothing to the bottom.
                    oOffsets.BottomOffset = 0.015625
                Case "Weep Sill"
                    oOffsets.BottomOffset = 1.453125
            End Select
        End If

        'side and top offsets
        If sSeries = "Vivante Windows and Doors" Then
            oOffsets.LeftSideOffset = 1.75
            oOffsets.RightSideOffset = 1.75
            oOffsets.TopOffset = 1.75
        ElseIf bIsPivot And Not bIsVistaLuxeAL Then
            oOffsets.LeftSideOffset = 1.0625
            oOffsets.RightSideOffset = 1.0625
            oOffsets.TopOffset = 1.0625
        ElseIf bIsMultiSlide Then
            oOffsets.LeftSideOffset = 0
            oOffsets.RightSideOffset = 0
            oOffsets.TopOffset = 0
        ElseIf bIsSliding Then
            oOffsets.LeftSideOffset = 1.0625
            oOffsets.RightSideOffset = 1.0625
            oOffsets.TopOffset = 1.0625
        ElseIf bIsFolding Then
            oOffsets.LeftSideOffset = 1.0625
            oOffsets.RightSideOffset = 1.0625
            ' Folding units get a much larger top offset (3.03125) than side offset (1.0625).
            oOffsets.TopOffset = 3.03125
        ElseIf sSeries = "VistaLuxe Collection" Then
            ' VistaLuxe units that reach here mirror the bottom chain: complementary units depend
            ' on the operation, and any other operation leaves the sides and top unassigned.
            ' Non-complementary units get 0.875.
            If bIsComplementaryProduct Then
                If sOperate = "Inswing" Then
                    oOffsets.LeftSideOffset = 0.75
                    oOffsets.RightSideOffset = 0.75
                    oOffsets.TopOffset = 0.75
                ElseIf sOperate = "Outswing" Then
                    oOffsets.LeftSideOffset = 1.0625
                    oOffsets.RightSideOffset = 1.0625
                    oOffsets.TopOffset = 1.0625
                End If
            Else
                oOffsets.LeftSideOffset = 0.875
                oOffsets.RightSideOffset = 0.875
                oOffsets.TopOffset = 0.875
            End If
        ElseIf sOperate = "Inswing" Then
            ' Inswing in any remaining series gives 0.75. Outswing is then decided by series first
            ' and clad profile second.
            oOffsets.LeftSideOffset = 0.75
            oOffsets.RightSideOffset = 0.75
            oOffsets.TopOffset = 0.75
        ElseIf sOperate = "Outswing" And sSeries = "Ultra Series" Then
            oOffsets.LeftSideOffset = 1.0625
            oOffsets.RightSideOffset = 1.0625
            oOffsets.TopOffset = 1.0625
        ElseIf sOperate = "Outswing" And sSeries = "Classic Series" Then
            oOffsets.LeftSideOffset = 1.3125
            oOffsets.RightSideOffset = 1.3125
            oOffsets.TopOffset = 1.3125
        ElseIf sOperate = "Outswing" And sClad = "Yes" Then
            ' Clad profile only matters for outswing units outside the Ultra and Classic series.
            ' For example, Outswing in another series with clad "Yes" gives 1.3125, and without it
            ' gives 1.0625.
            oOffsets.LeftSideOffset = 1.3125
            oOffsets.RightSideOffset = 1.3125
            oOffsets.TopOffset = 1.3125
        ElseIf sOperate = "Outswing" Then
            oOffsets.LeftSideOffset = 1.0625
            oOffsets.RightSideOffset = 1.0625
            oOffsets.TopOffset = 1.0625
        End If

        ' An operation that is neither Inswing nor Outswing leaves the side and top offsets at
        ' their defaults.
        Return oOffsets

    End Function

    ''' <summary>
    ''' returns the Width of the Interlocking Astragal that may be automatically generated on divided light folding doors
    ''' </summary>
    ''' <param name="oW">the VSA window.</param>
    ''' <returns>system values array, if nothing no interlock applies</returns>
    ''' <remarks></remarks>
    Public Function GetInterlockWidths(ByVal oW As Window) As Double()

        Dim sHnge As String
        Dim sOperate As String
        Dim sPanelStyle As String
        Dim sAstrgl As String
        Dim sSeries As String
        Dim bIsFolding As Boolean
        Dim bIsComplementaryProduct As Boolean
        Dim bIsUnlock As Boolean
        ' dimAstWd stays Nothing when the product type matches no case below, and callers read
        ' Nothing as "no interlock applies".
        Dim dimAstWd() As Double = Nothing
        Dim sKeyVals As Object
        Dim sInterOffset As String
        Dim sLoOff As String
        Dim sCmOff As String
        Dim fAstWd As Single
        Dim sCmOffValue As String
        Dim sLeftSlab As String
        Dim sCtrLeftSlab As String
        Dim sRightSlab As String
        Dim sCtrRightSlab As String
        Dim dInterlockOffset As Double
        Dim sLeftPanels As String
        Dim sRightPanels As String
        Dim oSub As AWindow
        Dim nSubUnitCntr As Integer
        Dim sSubUnitName As String
        'it is possible that the interlocking will generate an astragal
        'lookup the astragal value in case they want to automatically change
        'to accomodate that value

        'do not go any further if we are trimming an sr board with a finger/mitre joint
        If CSSharedFunctions.IsStileAndRailOverlapProduct(oW) Then GetInterlockWidths = Nothing : Exit Function

        ' Unlike the other two public methods, these answers come from oW itself, not from its
        ' root ancestor.
        sOperate = CSSharedFunctions.GetQuestionCurrentBackEndValue(oW, "Unit", "Operation", True)
        sHnge = CSSharedFunctions.GetQuestionCurrentBackEndValue(oW, "Unit", "Hinging", True)
        sPanelStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(oW, "Unit", "Panel Style", True)
        sAstrgl = CSSharedFunctions.GetQuestionCurrentBackEndValue(oW, "Hardware-Accessories", "Astragal", True)
        sSeries = oW.SeriesName.ToString

        bIsFolding = CSSharedFunctions.CC_IsFoldingDoorOrWindow(oW)
        bIsComplementaryProduct = CSSharedFunctions.CC_IsComplementaryProducts(oW)

        ' Row key for the interlock table: hinging and operation joined by a dash, plus a series
        ' tag. For example, a VistaLuxe complementary inswing unit becomes
        ' "<hinging>-Inswing-VistaLuxeComp".
        sKeyVals = sHnge & "-" & sOperate
        ' sCmOff holds the table column name for the joint being filled, and is reassigned before
        ' each lookup.
        sCmOff = " " 'initialize
        sLoOff = " "
        fAstWd = 0.0!
        sCmOffValue = Nothing

        If sSeries = "VistaLuxe Collection" Then
            If bIsComplementaryProduct Then
                sKeyVals = sKeyVals & "-VistaLuxeComp"
            Else
                sKeyVals = sKeyVals & "-VistaLuxe"
            End If
        ElseIf sSeries = "Vivante Windows and Doors" Then
            sKeyVals = sKeyVals & "-Vivante"
        End If

        sInterOffset = "141"

        bIsUnlock = CSSharedFunctions.CC_IsUnlockDimensions(oW)
        If bIsUnlock Then sInterOffset = "269"

        ' Non-folding path: each joint's width comes from the interlock table, and a gap answer on
        ' the astragal question can override it.
        If bIsFolding = False Then 'drops down as not a folding door or window

            sInterOffset = "141"

            'since the folding door master table has been updated, we should refer to table 141

            '  SR Board or Hinged Only , beve or square, Lookup "offset" & ast value.
            fAstWd = -1.0!
            ' fAstWd was set to -1 just above to mean "no override". Only exterior doors with one
            ' of the two no-astragal gap answers get a non-negative width, which then replaces the
            ' table value at joints where neither slab is stationary.
            If CSSharedFunctions.CC_IsExteriorDoor(oW) Then
                Select Case sAstrgl
                    Case "No Astragal - 3/8"" Gap"
                        fAstWd = 0.375
                    Case "No Astragal - 1/2"" Gap"
                        fAstWd = 0.5
                End Select
            End If

            ' One array entry per joint between adjacent slabs: one for bifold, two for trifold,
            ' three for fourfold. Any other product type leaves the result Nothing on this path.
            Select Case oW.ProductType
                Case ProductTypes.ptBifold '1 set of vertical interlocking astragals
                    ReDim dimAstWd(0)
                    ' Table 202 gives each slab's role for the hinging and operation, and "S"
                    ' marks a stationary slab.
                    sLeftSlab = CommonConstants.PK_LookupAttribute(oW, "202", sHnge, "Left Slab", sOperate)
                    sRightSlab = CommonConstants.PK_LookupAttribute(oW, "202", sHnge, "Right Slab", sOperate)
                    sCmOff = "LH_RH_OFFSET"
                    ' Looks up the row key and joint column in the interlock table. A non-numeric
                    ' result leaves the entry at 0, the value ReDim gives each new Double element.
                    ' A numeric string is converted to Double when assigned.
                    sCmOffValue = CommonConstants.PK_LookupAttribute(oW, sInterOffset, CStr(sKeyVals), sCmOff, "-")
                    If IsNumeric(sCmOffValue) Then dimAstWd(0) = sCmOffValue
                    ' Example: an exterior bifold with the 1/2" gap answer and no "S" slab gets
                    ' dimAstWd(0) = 0.5 whatever the table says. If either slab is "S", the table
                    ' value (or 0) is kept.
                    If fAstWd >= 0.0! Then
                        'if a left or right slab is a stationary panel then set Ast to zero
                        If (sLeftSlab = "S" Or sRightSlab = "S") Then
                            'do nothing
                        Else
                            dimAstWd(0) = fAstWd
                        End If
                    End If
                Case ProductTypes.ptTrifold ' 2 sets of interlocking astragals
                    ReDim dimAstWd(1)
                    sLeftSlab = CommonConstants.PK_LookupAttribute(oW, "202", sHnge, "Left Slab", sOperate)
                    ' In a trifold the centre slab takes part in both joints, so its role is
                    ' checked for the left-centre and the centre-right entries.
                    sCtrLeftSlab = CommonConstants.PK_LookupAttribute(oW, "202", sHnge, "Center Slab", sOperate)
                    sCtrRightSlab = CommonConstants.PK_LookupAttribute(oW, "202", sHnge, "Right Slab", sOperate)

                    'Left-Center
                    sCmOff = "LH_CTR_OFFSET"
                    sCmOffValue = CommonConstants.PK_LookupAttribute(oW, sInterOffset, CStr(sKeyVals), sCmOff, "-")
                    If IsNumeric(sCmOffValue) Then dimAstWd(0) = sCmOffValue
                    If fAstWd >= 0.0! Then
                        'if a left or right slab is a stationary panel then set Ast to zero
                        If (sLeftSlab = "S" Or sCtrLeftSlab = "S") Then
                            'do nothing
                        Else
                            dimAstWd(0) = fAstWd
                        End If
                    End If

                    'Center-Right
                    sCmOff = "CTR_RH_OFFSET"
                    sCmOffValue = CommonConstants.PK_LookupAttribute(oW, sInterOffset, CStr(sKeyVals), sCmOff, "-")
                    If IsNumeric(sCmOffValue) Then dimAstWd(1) = sCmOffValue
                    If fAstWd >= 0.0! Then
                        'if a left or right slab is a stationary panel then set Ast to zero
                        If (sCtrLeftSlab = "S" Or sCtrRightSlab = "S") Then
                            'do nothing
                        Else
                            dimAstWd(1) = fAstWd
                        End If
                    End If
                Case ProductTypes.ptFourfold ' 3 sets of interlocking astragals
                    ' A fourfold has two centre slabs, and the middle joint checks both of them.
                    ReDim dimAstWd(2)
                    sLeftSlab = CommonConstants.PK_LookupAttribute(oW, "202", sHnge, "Left Slab", sOperate)
                    sCtrLeftSlab = CommonConstants.PK_LookupAttribute(oW, "202", sHnge, "Left Center Slab", sOperate)
                    sCtrRightSlab = CommonConstants.PK_LookupAttribute(oW, "202", sHnge, "Right Center Slab", sOperate)
                    sRightSlab = CommonConstants.PK_LookupAttribute(oW, "202", sHnge, "Right Slab", sOperate)

                    'Left-Center
                    sCmOff = "LHCTR_LH_OFFSET"
                    sCmOffValue = CommonConstants.PK_LookupAttribute(oW, sInterOffset, CStr(sKeyVals), sCmOff, "-")
                    If IsNumeric(sCmOffValue) Then dimAstWd(0) = sCmOffValue
                    If fAstWd >= 0.0! Then
                        'if a left or right slab is a stationary panel then set Ast to zero
                        If (sLeftSlab = "S" Or sCtrLeftSlab = "S") Then
                            'do nothing
                        Else
                            dimAstWd(0) = fAstWd
                        End If
                    End If

                    'Center-Center
                    sCmOff = "LHCTR_RHCTR_OFFSET"
                    sCmOffValue = CommonConstants.PK_LookupAttribute(oW, sInterOffset, CStr(sKeyVals), sCmOff, "-")
                    If IsNumeric(sCmOffValue) Then dimAstWd(1) = sCmOffValue
                    If fAstWd >= 0.0! Then
                        'if a left or right slab is a stationary panel then set Ast to zero
                        If (sCtrLeftSlab = "S" Or sCtrRightSlab = "S") Then
                            'do nothing
                        Else
                            dimAstWd(1) = fAstWd
                        End If
                    End If

                    'Center-Right
                    sCmOff = "RHCTR_RH_OFFSET"
                    sCmOffValue = CommonConstants.PK_LookupAttribute(oW, sInterOffset, CStr(sKeyVals), sCmOff, "-")
                    If IsNumeric(sCmOffValue) Then dimAstWd(2) = sCmOffValue
                    If fAstWd >= 0.0! Then
                        'if a left or right slab is a stationary panel then set Ast to zero
                        If (sCtrRightSlab = "S" Or sRightSlab = "S") Then
                            'do nothing
                        Else
                            dimAstWd(2) = fAstWd
                        End If
                    End If
            End Select

        Else  'it is a Folding Door or Window
            'get left and right panel count
            sLeftPanels = CSSharedFunctions.GetQuestionCurrentBackEndValue(oW, "Unit", "Number of Left Panels", True)
            ' Folding path: widths do not come from tables. The joint at the boundary between the
            ' left and right panel groups gets 1, and every other joint gets 0.15625 (5/32).
            sRightPanels = CSSharedFunctions.GetQuestionCurrentBackEndValue(oW, "Unit", "Number of Right Panels", True)
            dInterlockOffset = 0

            ' A non-numeric count is replaced with 0 so the later CInt calls can convert it. A
            ' count of 0 matches no boundary test, so every joint gets 0.15625.
            If Not IsNumeric(sLeftPanels) Then sLeftPanels = 0
            If Not IsNumeric(sRightPanels) Then sRightPanels = 0

            Select Case oW.ProductType
            Case ProductTypes.ptBifold '1 set of vertical interlocking astragals

                ReDim dimAstWd(0)
                sCmOff = "LH_RH_OFFSET"
                ' A bifold has a single joint, which is the boundary only when the split is one
                ' left panel and one right panel.
                If CInt(sLeftPanels) = 1 And CInt(sRightPanels) = 1 Then
                    dInterlockOffset = 1
                Else
                    dInterlockOffset = 0.15625
                End If

                dimAstWd(0) = dInterlockOffset

            Case ProductTypes.ptTrifold '2 sets of vertical interlocking astragals
                ReDim dimAstWd(1)

                'left center offset
                sCmOff = "LH_CTR_OFFSET"
                ' For a trifold the boundary is joint 0 for a 1|2 split and joint 1 for a 2|1
                ' split. For example, 2 left and 1 right gives [0.15625, 1].
                If CInt(sLeftPanels) = 1 And CInt(sRightPanels) = 2 Then
                    dInterlockOffset = 1
                Else
                    dInterlockOffset = 0.15625
                End If
                dimAstWd(0) = dInterlockOffset

                'center right offset
                sCmOff = "CTR_RH_OFFSET"
                If CInt(sLeftPanels) = 2 And CInt(sRightPanels) = 1 Then
                    dInterlockOffset = 1
                Else
                    dInterlockOffset = 0.15625
                End If
                dimAstWd(1) = dInterlockOffset
            Case ProductTypes.ptFourfold ' 3 sets of interlocking astragals
                ReDim dimAstWd(2)

                'left center offset
                sCmOff = "LHCTR_LH_OFFSET"
                ' For a fourfold, joint i gets 1 when the left count is i+1 and the right count is
                ' 3-i, that is 1|3, 2|2 or 3|1.
                If CInt(sLeftPanels) = 1 And CInt(sRightPanels) = 3 Then
                    dInterlockOffset = 1
                Else
                    dInterlockOffset = 0.15625
                End If
                dimAstWd(0) = dInterlockOffset

                'center center offset
                sCmOff = "LHCTR_RHCTR_OFFSET"
                If CInt(sLeftPanels) = 2 And CInt(sRightPanels) = 2 Then
                    dInterlockOffset = 1
                Else
                    dInterlockOffset = 0.15625
                End If
                dimAstWd(1) = dInterlockOffset

                'center right offset
                sCmOff = "RHCTR_RH_OFFSET"
                If CInt(sLeftPanels) = 3 And CInt(sRightPanels) = 1 Then
                    dInterlockOffset = 1
                Else
                    dInterlockOffset = 0.15625
                End If
                dimAstWd(2) = dInterlockOffset
            Case Else
                ' A generic folding door sizes the array to one entry per joint, panel count minus
                ' one, and needs at least two panels. With fewer, or for any other product type,
                ' the result stays Nothing.
                If oW.ProductType = ProductTypes.ptFoldingDoor Then

                    If oW.SubUnits.GetByType(SubUnitTypes.Panel).Count > 1 Then
                        ReDim dimAstWd(oW.SubUnits.GetByType(SubUnitTypes.Panel).Count - 2)
                        nSubUnitCntr = 0
                        sCmOff = "LH_RH_OFFSET"
                        For Each oSub In oW.SubUnits.GetByType(SubUnitTypes.Panel)
                            sSubUnitName = oSub.SubUnitName
                            ' Which width a panel's joint gets depends on whether the panel's name
                            ' contains the left panel count as text. This is a substring test on
                            ' the name, not a numeric comparison.
                            If sSubUnitName.Contains(sLeftPanels) Then
                                dInterlockOffset = 1
                            Else
                                dInterlockOffset = 0.15625
                            End If

                            dimAstWd(nSubUnitCntr) = dInterlockOffset
                            nSubUnitCntr += 1
                            ' The loop stops after count-1 entries, so the last panel adds nothing
                            ' and the index stays inside the array.
                            If nSubUnitCntr = oW.SubUnits.GetByType(SubUnitTypes.Panel).Count - 1 Then
                                Exit For
                            End If
                        Next
                    End If
                End If
            End Select
        End If

        Return dimAstWd

    End Function

    ''' <summary>
    ''' returns additional raised panel detail cut from original dimensions to take into
    ''' account a vsa series problem.  For now, use the style/bevel questions to
    ''' return the offset for the panel detail.
    ''' </summary>
    ''' <param name="oW">the VSA window.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetRaisedPanelDetailOffset(ByVal oW As Window) As Single

        Dim sSashMtl As String
        Dim sPanelType As String
        Dim sStyleBeveled As String
        Dim sPnlThick As String
        Dim sModel As String
        Dim oItem As Window

        ' Climbs to the root unit as GetFrameThicknessOffsets does, so the answers reflect the
        ' whole unit.
        oItem = oW
        While Not oItem.ParentWindow Is Nothing
            oItem = CType(oItem.ParentWindow, Window)
        End While

        'will need this if panel detail is metal with inside beveled and edges beveled
        sSashMtl = CSSharedFunctions.GetQuestionCurrentBackEndValue(oItem, "Unit", "Sash Material", True)
        sPanelType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oItem, "Unit", "Panel Style", True)
        sModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oItem, "Unit", "Model", True)
        sPnlThick = CSSharedFunctions.GetQuestionCurrentBackEndValue(oItem, "Unit", "Panel Thickness", True)
        sStyleBeveled = CSSharedFunctions.GetQuestionCurrentBackEndValue(oItem, "Intermediate Stiles and Panels", "Wood Panel Type", True)

        ' A "Flat" wood panel type skips this block. The function then reaches its end without a
        ' Return and yields 0, the default for Single.
        If (sStyleBeveled <> "Flat") Then
            ' The checks run in order. Wood, not Craftsman, thickness other than 2 1/4" gives
            ' 1.921875. Wood, not Craftsman, 2 1/4" gives 2.0625. Wood Craftsman at any thickness
            ' gives 2.078125. Any other sash material gives 2.109375.
            If sSashMtl = "Wood" And sPnlThick <> "2 1/4""" And sModel <> "Craftsman" Then
                Return 1.921875
            ElseIf sSashMtl = "Wood" And sModel <> "Craftsman" Then
                Return 2.0625 '2-1/16"
            ElseIf sSashMtl = "Wood" And sModel = "Craftsman" Then
                Return 2.078125
            Else
                Return 2.109375
            End If
        End If

    End Function

#End Region

#End Region


#Region "Local Functions"

    ''' <summary>
    ''' Goes up the parent unit tree from oSubUnit and compares the SubUnitType property of each parent with SubUnitType
    ''' and returns the first parent that matches.
    ''' </summary>
    ''' <param name="oSubUnit"></param>
    ''' <param name="SubUnitType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetParentWindow(ByVal oSubUnit As Window, ByVal SubUnitType As SubUnitTypes) As Window

        ' The walk starts at oSubUnit itself, so a matching oSubUnit is returned directly. The
        ' result is Nothing when no ancestor matches or when oSubUnit is Nothing.
        Dim oParentUnit As Window
        oParentUnit = oSubUnit
        Do While Not oParentUnit Is Nothing AndAlso oParentUnit.SubUnitType <> SubUnitType
            oParentUnit = CType(oParentUnit.ParentWindow, Window)
        Loop
        Return oParentUnit

    End Function

    ''' <summary>
    ''' Recursively Checks the oWindow object and its subunits for strSubUnitName.
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <param name="strSubUnitName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FindChildSubUnit(ByVal oWindow As Window, ByVal strSubUnitName As String) As Window
        ' Depth-first search that checks a node before its children and returns the first match.
        ' It returns Nothing when no unit in the tree has that name, and oWindow itself must not
        ' be Nothing.
        If oWindow.SubUnitName = strSubUnitName Then Return oWindow
        ' Each subunit is cast to Window by the For Each loop variable.
        For Each oPartUnit As Window In oWindow.SubUnits
            Dim oFoundPart As Window = FindChildSubUnit(oPartUnit, strSubUnitName)
            If Not oFoundPart Is Nothing Then Return oFoundPart
        Next
        Return Nothing
    End Function

#End Region


    ''' <summary>
    ''' Gives the height of a circular segment (its drop) from a radius and a chord width: drop = r
    ''' - sqrt(r² - (w/2)²). For example, r = 10 and w = 12 gives half-width 6 and sqrt(100 - 36) =
    ''' 8, so the drop is 2.
    ''' </summary>
    Private Function CalculateDrop(ByVal sRadius As Single, ByVal sArchWidth As Single) As Double

        Dim dDrop As Double = 0.0
        ' Any non-positive input returns 0.
        If sRadius > 0 AndAlso sArchWidth > 0 Then
            ' Only a radius strictly larger than half the width is computed, which keeps the
            ' square root argument positive. When the radius equals or is less than half the
            ' width, the function returns 0.
            If sRadius > (sArchWidth / 2) Then
                'radius is larger than half of the arch width
                dDrop = sRadius - (Math.Sqrt((sRadius ^ 2) - ((sArchWidth / 2) ^ 2)))
            End If
        End If

        Return dDrop

    End Function

End Class
