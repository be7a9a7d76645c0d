' Works out the price of one mull, the joint between window units, for one direction pass, using
' only the mull, its common object and the price tables. Answers read from the units on each side
' are folded into sticky flags, a type name and a series name. Those pick rows in tables such as
' 305, 353, 602 and the 40s, and their amounts are scaled by the mull's length in feet. oCommon
' supplies the windows, a frame group entry in its property bag that decides whether the joined
' units share a group, and every lookup. oMull supplies the side units, the selected option, the
' mull type and the current answer text. Nothing is kept between calls, so each call starts from
' zeros and the caller decides which direction to pass.
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.Data
Imports WeltaRia.PKLibrary.CSSharedFunctions

Partial Public Class TaldaNix_2021
    Inherits WeltaRia.VSAPKLibrary


#Region " Private Functions "

    ''' <summary>
    ''' Prices one mull for one pass. strWhichWay is compared with "Horizontal" and "Vertical"
    ''' exactly, and any other text matches no branch. The method works in stages: it collects flags
    ''' from the units on each side, picks a mull type and unit costs, builds a total, and then
    ''' applies product overrides in a fixed order. Each later override replaces lMulls, so
    ''' reordering those blocks changes the price. The return is 0 when nothing prices the mull.
    ''' </summary>
    Private Function CalculateMullChargePrice(
        ByVal oCommon As VSACommon,
        ByVal oMull As Mull,
        ByVal strWhichWay As String
    ) As Single
        ' rc goes to each DataAccess.LookupPricingDim call. Every amount below is taken from the
        ' return values of those calls.
        Dim rc As Data.PricingReturnCodes

#Region " Declare Variables "

        ' lMulls is the running total and the value returned. Most steps assign it outright, but
        ' some build on the value they find. The Vivante block adds its casing term to it for
        ' options outside its two base rows. The ForgentImpact factor and the
        ' spread-without-filler factor multiply it.
        Dim lMulls As Single = 0
        ' pricing_mullType holds the table 305 row for sMullType, and several steps rework it
        ' before use: the FSC field mull length factor, the added DH row and the VistaLuxe
        ' per-foot rate. It stays 0 when no type row is read, and the mull kit block can set it
        ' back to 0.
        Dim pricing_mullType As Single = 0
        ' lUnitCost is the series or product-line amount read from dimension tables such as 40 to
        ' 44, 46, 65, 67 and 71. It feeds the spread, steel stiffener and vinyl assembly. The mull
        ' kit block clears it when no casing is included.
        Dim lUnitCost As Single = 0
        ' lTotalLength is the mull's length in feet along the pass. It is copied from
        ' dblMullBoxWidthLeft on a horizontal pass or from lWindowHeight on a vertical one. Those
        ' two are filled only on a pass whose direction matches the mull's orientation, so on a
        ' mismatched pass it is 0 and no length-based amount is read.
        Dim lTotalLength As Single = 0
        ' lSteelStiffenerHDWare is set only in the mull kit block, from the Steel Hardware row of
        ' table 353. Only the non-vinyl steel stiffener sum adds it to the total.
        Dim lSteelStiffenerHDWare As Single = 0
        ' lSteelStiffeners holds the steel price built from length, caul, material, markup,
        ' factor, increase and depth multiplier. It is computed only for non-vinyl, non-Vivante
        ' steel stiffener options and is added only by the non-vinyl steel stiffener sum.
        Dim lSteelStiffeners As Single = 0
        ' pricing_multiplier_group1665 is the table 1665 row keyed by a unit's Interior Frame
        ' Finish answer. It is read back only in the Vivante casing term, where it scales the
        ' per-foot Mull Casing rate.
        Dim pricing_multiplier_group1665 As Single = 0
        ' lCornerAngleCost stays 0 for a corner angle of exactly 90, so the Ultra and VistaLuxe
        ' corner total is then just pricing_mullType.
        Dim lCornerAngleCost As Single = 0
        ' sFlushMullExofol is a Single amount: the per-foot Flush Mull Exofol row times length. It
        ' is filled only for a field flush mull with an exterior coloured face in the 4500 branch.
        Dim sFlushMullExofol As Single = 0
        ' sMaterialExofol is the interior Exofol per-foot row times length in the 4500 branch. It
        ' stays 0 when no 4500 unit has an interior film colour.
        Dim sMaterialExofol As Single = 0
        ' dblMullBoxWidthLeft holds the horizontal mull's width in feet and is set only on a
        ' matching horizontal pass. It splits Window1 from Window2 and the two ForgentShapeMull
        ' names. It is also the length used by the VistaLuxe, spread, steel and vinyl pricing on a
        ' horizontal pass.
        Dim dblMullBoxWidthLeft As Single = 0
        ' lWindowHeight holds the vertical mull's height in feet and is set only on a matching
        ' vertical pass. It plays the same role on vertical passes that dblMullBoxWidthLeft plays
        ' on horizontal ones.
        Dim lWindowHeight As Single = 0
        ' lMullBoxWidth stays 0 for every option except spread, steel stiffener, structural kit
        ' and reinforced. It is the first key of the table 40 to 44 and 67 lookups. A 0 value
        ' steers Windquest kits to the flat Windquest0 row.
        Dim lMullBoxWidth As Single = 0
        Dim dblMullBoxWidthRight As Single = 0
        Dim lLeftMullBoxWidth As Single = 0
        Dim lRightMullBoxWidth As Single = 0
        ' sMullType is both the table 305 key and a selector. The exact value VistaLuxe later
        ' switches pricing_mullType to a per-foot rate, and the value Door appears together with
        ' bIsCornerWindow in the lookup gate.
        Dim sMullType As String = " "
        ' sWindowModel holds one series name, and each match overwrites it while top and left
        ' units are read, so the last matching test on the last unit read decides. It picks the
        ' steel increase row, keys tables 41 to 44 through sGetCornerAngle, clears bIsCornerWindow
        ' for Classic Series doors and gates the corner charge. Bottom and right units never set
        ' it.
        Dim sWindowModel As String = ""
        Dim sGetCornerAngle As String = ""
        Dim iPriceBookID As Integer
        Dim intCount As Integer = 0
        Dim intRightCount As Integer = 0
        ' sUnitType is reused for each window in oCommon and has no starting value. Only the Mull
        ' Kit test reads it.
        Dim sUnitType As String

        'Top window attributes
        Dim bIsCasement As Boolean = False
        ' Top-side flags are set only on a horizontal pass. Each one is sticky: a single matching
        ' top unit turns it True and nothing below turns it back. With several top units, a flag
        ' therefore means that at least one of them matches.
        Dim bIsAwning As Boolean = False
        Dim bIsDHProduct As Boolean = False
        Dim bDoorExteriorDoor As Boolean = False
        Dim bIsMagnum As Boolean = False
        Dim bIsInswingCasement As Boolean = False
        Dim bIsSwingingDoorTransom As Boolean = False
        Dim bIsPocketWindow As Boolean = False
        Dim bIsDirectSet As Boolean = False
        Dim bIsRadius As Boolean = False
        Dim bIsDoubleSingleHungTransom As Boolean = False
        Dim bIsCasementAwningTransom As Boolean = False
        Dim bIsMultiWide As Boolean = False
        Dim bIsFirstOfMulti As Boolean = False
        Dim bIsStandardAwningHeightMull As Boolean = False
        Dim bIsVistaLuxe As Boolean = False
        Dim bIsTopVivante As Boolean = False
        Dim bIsUltraTiltAndTurn As Boolean = False
        Dim bICasementAwningPicture As Boolean = False
        Dim bIsSashSet As Boolean = False

        'Bottom window attributes
        Dim bIsBottomCasement As Boolean = False
        ' Bottom-side flags follow the same rule as the top ones. bWindowExteriorDoor comes from
        ' the bottom units' exterior door test and bIsPocketDoor from their pocket window test.
        ' The top exterior door test sets bDoorExteriorDoor.
        Dim bIsBottomAwning As Boolean = False
        Dim bIsBottomDHProduct As Boolean = False
        Dim bWindowExteriorDoor As Boolean = False
        Dim bIsBottomMagnum As Boolean = False
        Dim bIsBottomInswingCasement As Boolean = False
        Dim bIsBottomSwingingDoorTransom As Boolean = False
        Dim bIsPocketDoor As Boolean = False
        Dim bIsBottomDirectSet As Boolean = False
        Dim bIsBottomRadius As Boolean = False
        Dim bIsBottomDoubleSingleHungTransom As Boolean = False
        Dim bIsBottomCasementAwningTransom As Boolean = False
        Dim bIsBottomMultiWide As Boolean = False
        Dim bIsFirstOfMultiBottom As Boolean = False
        Dim bIsStandardAwningHeightMullBottom As Boolean = False
        Dim bIsVistaLuxeBottom As Boolean = False
        Dim bIsVivanteBottom As Boolean = False
        Dim bIsUltraTiltAndTurnBottom As Boolean = False
        Dim bIsSashSetBottom As Boolean = False

        Dim bIsTopMullNotCasement As Boolean = False
        Dim bIsBottomMullNotCasement As Boolean = False
        ' The Ext and Int colour flags for top, bottom, left and right are set only while a 4500
        ' unit is read. In the 4500 branch they add the Exofol rows, and they decide which Exofol
        ' amounts remain for an integral mull.
        Dim bIsTopExtColorMull As Boolean = False
        Dim bIsBottomExtColorMull As Boolean = False
        Dim bIsTopIntColorMull As Boolean = False
        Dim bIsBottomIntColorMull As Boolean = False
        ' bIsCustomWindow turns True together with bIs4500 and is read only in the integral 4500
        ' test.
        Dim bIsCustomWindow As Boolean = False
        Dim bIsFilmColorMullNoneSideBase As Boolean = False
        Dim bIsSpecialColorMull As Boolean = False
        Dim bIsCasementIntColorMullCheck As Boolean = False
        ' bIsLatitude through bIsGlastra are shared by all four sides. A matching unit above,
        ' below, left or right sets them, and they are never cleared during the call.
        Dim bIsLatitude As Boolean = False
        Dim bIsWindquest As Boolean = False
        Dim bIs4500 As Boolean = False
        Dim bIsVivante As Boolean = False
        Dim bIsForgent As Boolean = False
        Dim bIsGlastraWood As Boolean = False
        Dim bIsGlastra As Boolean = False
        ' The two FSC product flags come from top, left and right units only. The bottom loop
        ' never tests for FSC products, so a bottom FSC unit leaves them False.
        Dim bIsFSCSlidingDoor As Boolean = False
        Dim bIsFSCSlidingDoorTransom As Boolean = False
        Dim bIsFSCSlidingDoorColorMull As Boolean = False
        Dim bIsFilmColorMull As Boolean = False
        Dim bIsExtColorMull As Boolean = False

        'Left window attributes
        Dim bIsLeftCasement As Boolean = False
        ' Left-side flags are set only on a vertical pass. Like the top ones, they stay True once
        ' any left unit matches.
        Dim bIsLeftDHProduct As Boolean = False
        Dim bIsExteriorDoor As Boolean = False
        Dim bIsLeftMagnum As Boolean = False
        Dim bIsLeftInswingCasement As Boolean = False
        Dim bIsLeftSwingingDoorTransom As Boolean = False
        Dim bIsLeftPocketWindow As Boolean = False
        Dim bIsLeftDirectSet As Boolean = False
        Dim bIsLeftRadius As Boolean = False
        Dim bIsLeftDoubleSingleHungTransom As Boolean = False
        Dim bIsLeftCasementAwningTransom As Boolean = False
        Dim bIsLeftMultiWide As Boolean = False
        ' b1Threequarter, b2Quarter, bIsCladDoor and bIsOutswingDoor record the left exterior
        ' door's panel thickness, clad profile and operation. A left side holding one door of each
        ' thickness sets both thickness flags.
        Dim b1Threequarter As Boolean = False
        Dim b2Quarter As Boolean = False
        Dim bIsCladDoor As Boolean = False
        Dim bIsOutswingDoor As Boolean = False
        Dim bIsDHSingleHung As Boolean = False
        Dim bIsLeftExtColorMull As Boolean = False
        Dim bIsLeftIntColorMull As Boolean = False
        Dim bIsLeftVistaLuxe As Boolean = False
        Dim bIsLeftVivante As Boolean = False
        Dim bIsLeftUltraTiltAndTurn As Boolean = False

        'Right window attributes
        Dim bIsRightCasement As Boolean = False
        Dim bIsRightDHProduct As Boolean = False
        ' Right-side flags mirror the left ones, and the vertical chain reads them in pairs, each
        ' left flag with its right partner.
        Dim bIsRExteriorDoor As Boolean = False
        Dim bIsRightMagnum As Boolean = False
        Dim bIsRightInswingCasement As Boolean = False
        Dim bIsRightSwingingDoorTransom As Boolean = False
        Dim bIsRightPocketWindow As Boolean = False
        Dim bIsRightDirectSet As Boolean = False
        Dim bIsRightRadius As Boolean = False
        Dim bIsRightDoubleSingleHungTransom As Boolean = False
        Dim bIsRightCasementAwningTransom As Boolean = False
        Dim bIsRightMultiWide As Boolean = False
        Dim bRight1Threequarter As Boolean = False
        Dim bRight2Quarter As Boolean = False
        Dim bRIsCladDoor As Boolean = False
        Dim bIsROutswingDoor As Boolean = False
        Dim bIsRDHSingleHung As Boolean = False
        Dim bIsRightExtColorMull As Boolean = False
        Dim bIsRightIntColorMull As Boolean = False
        Dim bIsRightVistaLuxe As Boolean = False
        Dim bIsRightVivante As Boolean = False
        Dim bIsRightUltraTiltAndTurn As Boolean = False

        ' bIsSpecialGeoStatMull is set from either side's CC_IsSpecialGeoStat test and only
        ' matters in the DH pair case of the vertical chain.
        Dim bIsSpecialGeoStatMull As Boolean = False
        Dim bIsRSpecialGeoStatMull As Boolean = False
        Dim bMultiWideCasementPricingByFormula As Boolean = False
        ' bIsVinyl splits the method. False sends the type choice through the long non-vinyl
        ' chains and the total through the non-vinyl assembly. True sends them through the
        ' Window1/Window2 names and the vinyl table paths. Any single vinyl unit on the sides read
        ' makes it True.
        Dim bIsVinyl As Boolean = False
        ' bIsStandardAwningMull is set from top and left units only. On the horizontal chain it
        ' lets a top unit that is first of a multi-wide group qualify as Casement. On the vertical
        ' chain it turns a casement pair with Standard Mull into the no-charge type.
        Dim bIsStandardAwningMull As Boolean = False
        Dim bIsHorizontalMullFirst As Boolean = True
        ' bIs4500IntegralColorMull comes from CC_Is4500IntegralMullCharge on any side. With an
        ' integral factory mull it adds the Integral Mull material row, and it keeps the full 4500
        ' total for integral mulls.
        Dim bIs4500IntegralColorMull As Boolean = False

        'Mull option attributes
        Dim bStandardMull As Boolean = False
        ' Except for bIsFieldMull, which is taken from oMull.MullType, the flags from
        ' bStandardMull to bIsImpact depend on the exact BackendName of oMull.SelectedMullOption.
        ' That chain is an ElseIf chain, so at most one of them turns True, and with no selected
        ' option none does.
        Dim bIsSteelStiffener As Boolean = False
        Dim bIsSpreadMull As Boolean = False
        Dim bIsStructuralMullKit As Boolean = False
        Dim bIsReinforcedMull As Boolean = False
        Dim bIsFieldMull As Boolean = False
        Dim bIsFlushMull As Boolean = False
        Dim bIsNarrowMullPost As Boolean = False
        Dim bIsLeftBoxedCornerMull As Boolean = False
        Dim bIsLeftBoxedCornerPost As Boolean = False
        Dim bIsLeftMiteredCornerMullDown As Boolean = False
        Dim bIsLeftMiteredCornerMullWithPost As Boolean = False
        Dim bIsReinforcedHalfMull As Boolean = False
        Dim bIsImpact As Boolean = False
        Dim bIsMullKit As Boolean = False
        ' bIsCornerWindow has no initializer. It is assigned True just before the door test that
        ' may clear it, and it is read only after that.
        Dim bIsCornerWindow As Boolean
        ' bIsIntegralMull, bIsHMull, bIsExpansionJoint, bIsStructuralMull,
        ' bIsIntegralMullReinforced, bIsFlushMullNoCorner and bIsV707Mull are read only in code
        ' that runs while bIs4500 is True. There they pick the table 602 rows.
        Dim bIsIntegralMull As Boolean
        Dim bIsHMull As Boolean
        Dim bIsExpansionJoint As Boolean
        Dim bIsStructuralMull As Boolean
        Dim bIsIntegralMullReinforced As Boolean
        ' bIsFactoryMull comes from oMull.MullType. Besides picking the 4500 rows, it selects the
        ' Factory tier rows and the A/B charge for Forgent impact mulls.
        Dim bIsFactoryMull As Boolean
        Dim bIsFlushMullNoCorner As Boolean
        Dim bIsV707Mull As Boolean
#End Region

        ' This price book ID is passed to every lookup in the method.
        iPriceBookID = GetPriceBookID(oCommon.LibraryObject)

        'Determine Mulled Window attributes
        Dim oWindow As Window
        ' bIsMullKit comes from any window in oCommon, not from the selected option. A field
        ' service unit is checked by Replacement Item instead of Unit Type.
        For Each oWindow In oCommon.Windows
            ' Unit Type is read first and then replaced for a field-service unit, so such a unit
            ' counts as a mull kit only through its Replacement Item answer.
            sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type")
            If CC_IsFieldService(oWindow) Then
                sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item")
            End If
            ' The comparison is exact and case-sensitive. One matching window among all of
            ' oCommon's windows is enough, whether or not that window touches this mull.
            If sUnitType = "Mull Kit" Then
                bIsMullKit = True
            End If
        Next

#Region " Determine Product Attributes "

        ' bWindowsSpanMull is True only when all of these hold: the property bag holds frame
        ' groups for this common object, at least one group containing this mull lists units, and
        ' every unit on all four sides of the mull is among those units. If any piece is missing
        ' it stays False, and a left/right pair then prices as Casement further down.
        Dim bWindowsSpanMull As Boolean = False
        If (Not oCommon.PropertyBag Is Nothing) Then
            ' The key ends with oCommon.ID, so each common object reads only its own frame group
            ' entry.
            If (oCommon.PropertyBag.ContainsKey("PK235.GeneratePriceMods.FrameGroups::" & oCommon.ID.ToString())) Then
                ' DirectCast throws an InvalidCastException if the stored item is some other type.
                ' The ContainsKey test guards only against a missing key.
                Dim aFrameGroups As WeltaRia.PKLibrary.FrameGroupCollection = DirectCast(oCommon.PropertyBag.Item("PK235.GeneratePriceMods.FrameGroups::" & oCommon.ID.ToString()), WeltaRia.PKLibrary.FrameGroupCollection)
                If (Not aFrameGroups Is Nothing) Then
                    ' aWindowList gathers the units listed by frame groups that contain this mull,
                    ' limited to units joined to the mull. aMulledWindowList holds every unit on
                    ' all four sides. A unit listed on two sides, or in two groups, is added
                    ' twice; both lists are only searched with Contains or counted, so the
                    ' duplicate changes nothing.
                    Dim aWindowList As WeltaRia.WindowList = New WeltaRia.WindowList()
                    Dim aMulledWindowList As WeltaRia.WindowList = New WeltaRia.WindowList()
                    aMulledWindowList.AddRange(oMull.LeftWindows())
                    aMulledWindowList.AddRange(oMull.RightWindows())
                    aMulledWindowList.AddRange(oMull.TopWindows())
                    aMulledWindowList.AddRange(oMull.BottomWindows())
                    ' Groups whose Mulls or WIDs is Nothing, or that do not contain this mull, are
                    ' skipped. A mull absent from every group therefore leaves aWindowList empty.
                    For Each aFrameGroup As WeltaRia.PKLibrary.FrameGroup In aFrameGroups
                        If (Not aFrameGroup.Mulls Is Nothing) AndAlso
                            (aFrameGroup.Mulls.Contains(oMull)) AndAlso
                            (Not aFrameGroup.WIDs Is Nothing) Then

                            For Each aWindowItem As WeltaRia.AWindow In aFrameGroup.WIDs()
                                If (aMulledWindowList.Contains(aWindowItem)) Then
                                    aWindowList.Add(aWindowItem)
                                End If
                            Next
                        End If
                    Next
                    ' An empty aWindowList means no group matched. The span test is then skipped
                    ' and bWindowsSpanMull keeps False.
                    If (aWindowList.Count > 0) Then
                        ' ok, now we have to know if they span the mull

                        bWindowsSpanMull = True
                        ' The GoTo leaves both loops at the first mulled unit not covered by a
                        ' frame group.
                        For Each aMulledWindow As WeltaRia.AWindow In aMulledWindowList
                            If (Not aWindowList.Contains(aMulledWindow)) Then
                                'This mulled window is not in the list we collected from FrameGroups list.
                                ' therefore the frame group did not cover both windows
                                bWindowsSpanMull = False
                                GoTo continue_on
                            End If
                        Next

                    End If
                End If
            End If
        End If

' Both the normal path and the early GoTo land here with bWindowsSpanMull already final. Only the
' vertical left/right chain reads it.
continue_on:


        ' oMulledWindowset is set only by the Boxed Corner and Mitered Corner scans and stays
        ' Nothing for every other option.
        Dim oMulledWindowset As WeltaRia.AWindowset = Nothing

        ' Several options share one flag. The three kit options all set the structural kit flag,
        ' Impact and V707 both set the impact flag, and both spread options set the spread flag.
        ' Spread Mull w/o Filler also gets a factor at the very end.
        If (Not oMull.SelectedMullOption Is Nothing) Then
            ' Every comparison in this chain is exact and case-sensitive. An option name handled
            ' only by the second chain below, such as Integral Mull or H Connector, leaves all of
            ' these flags False.
            If oMull.SelectedMullOption.BackendName = "Standard Mull" Then
                bStandardMull = True
            ElseIf oMull.SelectedMullOption.BackendName = "Steel Stiffener" Then
                bIsSteelStiffener = True
            ElseIf oMull.SelectedMullOption.BackendName = "Spread Mull" Or
                oMull.SelectedMullOption.BackendName = "Spread Mull w/o Filler" Then
                bIsSpreadMull = True
            ElseIf oMull.SelectedMullOption.BackendName = "Structural Mull Kit" Then
                bIsStructuralMullKit = True
            ElseIf oMull.SelectedMullOption.BackendName = "Reinforced Mull Kit" Then
                bIsStructuralMullKit = True
            ElseIf oMull.SelectedMullOption.BackendName = "Mull Kit" Then
                bIsStructuralMullKit = True
            ElseIf oMull.SelectedMullOption.BackendName = "Reinforced Mull" Then
                bIsReinforcedMull = True
            ElseIf oMull.SelectedMullOption.BackendName = "Flush Mull" Then
                bIsFlushMull = True
            ElseIf oMull.SelectedMullOption.BackendName = "Narrow (Mull Post)" Then
                bIsNarrowMullPost = True
            ElseIf oMull.SelectedMullOption.BackendName = "Reinforced 1/2"" Mull" Then
                bIsReinforcedHalfMull = True
            ElseIf oMull.SelectedMullOption.BackendName = "Impact" Or
                oMull.SelectedMullOption.BackendName = "V707" Then
                bIsImpact = True
            ElseIf oMull.SelectedMullOption.BackendName = "Boxed Corner" Then
                'Checking to see if Boxed Corner is selected and determining which type of Boxed Corner mull it is
                For Each oLeftCornerWindow As Window In oMull.LeftWindows()
                    ' Only left units are checked. The first one that is a boxed corner mull or
                    ' post decides, and its parent window set supplies the corner angle. If none
                    ' matches, both flags stay False and no angle is read.
                    If CC_IsBoxedCornerMull(oLeftCornerWindow) Then
                        bIsLeftBoxedCornerMull = True
                        oMulledWindowset = oLeftCornerWindow.ParentWindowset
                        Exit For
                    End If
                    ' The post test is reached only when the same unit failed the mull test. A
                    ' unit that passes both tests is treated as a boxed corner mull.
                    If CC_IsBoxedCornerPost(oLeftCornerWindow) Then
                        bIsLeftBoxedCornerPost = True
                        oMulledWindowset = oLeftCornerWindow.ParentWindowset
                        Exit For
                    End If
                Next

            ElseIf oMull.SelectedMullOption.BackendName = "Mitered Corner" Then
                'Checking to see if Mitered Corner is selected and determining which type of Mitered Corner mull it is
                For Each oLeftCornerWindow As Window In oMull.LeftWindows()
                    ' Same scan for mitered corners: the first left unit without or with a post
                    ' decides.
                    If CC_IsMiteredCornerWithoutPost(oLeftCornerWindow) Then
                        bIsLeftMiteredCornerMullDown = True
                        oMulledWindowset = oLeftCornerWindow.ParentWindowset
                        Exit For
                    End If
                    ' Likewise, a unit that passes both mitered tests is treated as without post,
                    ' because that test runs first.
                    If CC_IsMiteredCornerWithPost(oLeftCornerWindow) Then
                        bIsLeftMiteredCornerMullWithPost = True
                        oMulledWindowset = oLeftCornerWindow.ParentWindowset
                        Exit For
                    End If
                Next

            End If
        End If

        Dim dGetCornerAngle As Single = 0

        If (Not oMulledWindowset Is Nothing) Then
            ' The left windowset is a boxed corner windowset
            ' so it should have a corner angle
            ' if this mull was a corner mull, then
            ' we should base the price of the mull based on the corner angle.
            Dim oCornerAngleDimension As Dimension = oMulledWindowset.Dimensions("Corner Angle")
            Dim oCustomCornerAngleDimension As Dimension = oMulledWindowset.Dimensions("Custom Corner Angle")
            ' A Corner Angle of 0 or more is used directly. A negative one falls back to Custom
            ' Corner Angle when that dimension is visible; otherwise the angle stays 0. No answer
            ' on Corner Angle also leaves it at 0.
            If ((Not oCornerAngleDimension Is Nothing) AndAlso (Not oCornerAngleDimension.CurrentAnswer Is Nothing)) Then
                ' The value is compared as it is, so a Corner Angle of 0 is taken directly and
                ' does not fall back to the custom dimension; only a negative value does.
                If ((oCornerAngleDimension.Value >= 0)) Then
                    dGetCornerAngle = oCornerAngleDimension.Value
                ElseIf ((Not oCustomCornerAngleDimension Is Nothing) AndAlso (oCustomCornerAngleDimension.Visible)) Then
                    ' The custom value is copied without a range test, so whatever it holds,
                    ' including a negative number, becomes dGetCornerAngle.
                    dGetCornerAngle = oCustomCornerAngleDimension.Value
                End If

            End If
        End If
#End Region


#Region " Determine Mull Type "

        ' Resetting these eight flags here means each is decided only by the tests just below.
        bIsIntegralMull = False
        bIsHMull = False
        bIsExpansionJoint = False
        bIsStructuralMull = False
        bIsIntegralMullReinforced = False
        bIsFactoryMull = False
        bIsFlushMullNoCorner = False
        bIsV707Mull = False

        ' These flags build the 4500 table 602 keys. Flush Mull sets both bIsFlushMull above and
        ' bIsFlushMullNoCorner here.
        If (Not oMull.SelectedMullOption Is Nothing) Then
            ' This second chain covers option names the first chain does not list. Flush Mull is
            ' the one name both chains test, and at most one flag of this chain turns True.
            If oMull.SelectedMullOption.BackendName = "Integral Mull" Then
                bIsIntegralMull = True
            ElseIf oMull.SelectedMullOption.BackendName = "H Connector" Then
                bIsHMull = True
            ElseIf oMull.SelectedMullOption.BackendName = "Expansion Joint" Then
                bIsExpansionJoint = True
            ElseIf oMull.SelectedMullOption.BackendName = "Structural Mull" Then
                bIsStructuralMull = True
            ElseIf oMull.SelectedMullOption.BackendName = "Integral Mull - Reinforced" Then
                bIsIntegralMullReinforced = True
            ElseIf oMull.SelectedMullOption.BackendName = "Flush Mull" Then
                bIsFlushMullNoCorner = True
            ElseIf oMull.SelectedMullOption.BackendName = "V707 Structural Mull" Then
                bIsV707Mull = True
            End If
        End If

        ' MullType decides factory versus field independently of the option. A factory Flush Mull
        ' and a field Flush Mull therefore reach different 4500 and Forgent rows.
        If oMull.MullType = MullTypes.Factory Then
            bIsFactoryMull = True
        End If

        ' This is the dimension across the mull, not its length: Width on a vertical pass and
        ' Height on a horizontal one. Only these four options set it.
        If bIsSpreadMull Or bIsSteelStiffener Or bIsStructuralMullKit Or bIsReinforcedMull Then
            ' The text is matched exactly, so any direction other than Vertical, including a
            ' misspelled one, reads the height here.
            If strWhichWay = "Vertical" Then
                lMullBoxWidth = oMull.Width
            Else
                lMullBoxWidth = oMull.Height
            End If
        End If

        ' bIsFieldMull is set only here, after the option chains. It is tested by the vinyl paths,
        ' the FSC rules, the 4500 rows and the Forgent field tiers.
        If oMull.MullType = MullTypes.Field Then
            bIsFieldMull = True
        End If

#End Region


#Region " Determine left and right Widows Finish "

        ' Units are read only when the pass direction matches the mull's orientation. A mismatched
        ' pass reads no units, so every unit flag stays False and sMullType keeps the single-space
        ' value.
        If oMull.MullOrientation = MullOrientations.Horizontal And strWhichWay = "Horizontal" Then
            ' TopWindows is read in the order it returns. Order matters only for sWindowModel, the
            ' finish multiplier and the FSC-before-4500 test, which depend on the last unit read
            ' or on earlier ones.
            For Each oTopWindow As Window In oMull.TopWindows()

                ' bIsHorizontalMullFirst starts True and turns False as soon as any joined unit is
                ' not WindowTypes.Window. It selects the ForgentShapeMull types and controls the
                ' Forgent charges and multipliers below.
                If oTopWindow.WindowType <> WindowTypes.Window Then
                    bIsHorizontalMullFirst = False
                End If

                Dim rSashMaterial As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Sash Material")
                Dim sBaseColor As String = GetQuestionCurrentBackEndValue(oTopWindow, "Species-Finish-Color", "Base Color")
                Dim dMullExteriorFilmFrameColor As String = GetQuestionCurrentBackEndValue(oTopWindow, "Species-Finish-Color", "Exterior Film Frame Color")
                Dim dMullExteriorFilmSashColor As String = GetQuestionCurrentBackEndValue(oTopWindow, "Species-Finish-Color", "Exterior Film Sash Color")
                Dim dMullInteriorFilmFrameColor As String = GetQuestionCurrentBackEndValue(oTopWindow, "Species-Finish-Color", "Interior Film Frame Color")
                Dim dMullInteriorFilmSashColor As String = GetQuestionCurrentBackEndValue(oTopWindow, "Species-Finish-Color", "Interior Film Sash Color")
                Dim sInteriorFinish As String = GetQuestionCurrentBackEndValue(oTopWindow, "Species-Finish-Color", "Interior Finish")
                ' sModel is compared with the exact texts Glastra and Glastra/Wood. A unit with
                ' any other model sets neither Glastra flag, even when it passes CC_IsForgent.
                Dim sModel As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Model")

                Dim sFrameInteriorFinish As String = GetQuestionCurrentBackEndValue(oTopWindow, "Species-Finish-Color", "Interior Frame Finish")

                ' This reads the finish multiplier only once bIsVivante is already True from a
                ' unit seen earlier. Each later unit overwrites it, so the last value read is
                ' used. If no lookup happens, it stays 0 and the Vivante casing term adds nothing.
                If bIsVivante = True Then
                    pricing_multiplier_group1665 = oCommon.LookupPricingAttr(sFrameInteriorFinish, "1665", "-", "-", iPriceBookID)
                End If

                If CC_IsLatitude(oTopWindow) Then bIsLatitude = True
                If CC_IsWindquest(oTopWindow) Then bIsWindquest = True
                If CC_IsForgent(oTopWindow) Then bIsForgent = True
                If CC_IsFSCSlidingDoor(oTopWindow) Then bIsFSCSlidingDoor = True
                If CC_IsFSCSlidingDoorTransom(oTopWindow) Then bIsFSCSlidingDoorTransom = True
                If CC_IsForgent(oTopWindow) And sModel = "Glastra/Wood" Then
                    bIsGlastraWood = True
                End If
                If CC_IsForgent(oTopWindow) And sModel = "Glastra" Then
                    bIsGlastra = True
                End If
                ' On the top side, a 4500 unit that is also an FSC sliding door or transom does
                ' not count as 4500. The test uses the FSC flags set just above for this same unit
                ' and for earlier ones.
                If CC_Is4500(oTopWindow) And Not (bIsFSCSlidingDoor Or bIsFSCSlidingDoorTransom) Then
                    ' bIs4500 selects the table 602 path inside the vinyl branch and the integral
                    ' check after it. It also keeps vinyl standard mulls out of the
                    ' Window1/Window2 names and out of the vinyl assembly.
                    bIs4500 = True
                    bIsCustomWindow = True
                    ' A face counts as coloured for the Exofol charges when its frame or sash film
                    ' is Bronze, Midnight, Silver or 1st Custom Color.
                    If dMullExteriorFilmFrameColor = "Bronze" Or dMullExteriorFilmFrameColor = "Midnight" Or dMullExteriorFilmFrameColor = "Silver" Or dMullExteriorFilmFrameColor = "1st Custom Color" Or
                                 dMullExteriorFilmSashColor = "Bronze" Or dMullExteriorFilmSashColor = "Midnight" Or dMullExteriorFilmSashColor = "Silver" Or dMullExteriorFilmSashColor = "1st Custom Color" Then
                        bIsTopExtColorMull = True
                    End If
                    If dMullInteriorFilmFrameColor = "Bronze" Or dMullInteriorFilmFrameColor = "Midnight" Or dMullInteriorFilmFrameColor = "Silver" Or dMullInteriorFilmFrameColor = "1st Custom Color" Or
                                 dMullInteriorFilmSashColor = "Bronze" Or dMullInteriorFilmSashColor = "Midnight" Or dMullInteriorFilmSashColor = "Silver" Or dMullInteriorFilmSashColor = "1st Custom Color" Then
                        bIsTopIntColorMull = True
                    End If
                End If
                If (bIsFSCSlidingDoor Or bIsFSCSlidingDoorTransom) Then
                    ' Base colour Cloud or Sahara on an FSC unit sets bIsFSCSlidingDoorColorMull.
                    ' That flag selects the FSC Base Color Mull row unless a film flag replaces it
                    ' later.
                    If sBaseColor = "Cloud" Or sBaseColor = "Sahara" Then
                        bIsFSCSlidingDoorColorMull = True
                    End If

                    ' And binds tighter than Or. Film in Bronze or Midnight on both faces of the
                    ' frame, or on both faces of the sash, sets the film colour flag.
                    If (dMullExteriorFilmFrameColor = "Bronze" Or dMullExteriorFilmFrameColor = "Midnight") AndAlso (dMullInteriorFilmFrameColor = "Bronze" Or dMullInteriorFilmFrameColor = "Midnight") Or
                        (dMullExteriorFilmSashColor = "Bronze" Or dMullExteriorFilmSashColor = "Midnight") AndAlso (dMullInteriorFilmSashColor = "Bronze" Or dMullInteriorFilmSashColor = "Midnight") Then
                        bIsFilmColorMull = True
                    End If

                    ' Same grouping: Bronze or Midnight outside with None inside, on either the
                    ' frame or the sash.
                    If (dMullExteriorFilmFrameColor = "Bronze" Or dMullExteriorFilmFrameColor = "Midnight") AndAlso dMullInteriorFilmFrameColor = "None" Or
                        (dMullExteriorFilmSashColor = "Bronze" Or dMullExteriorFilmSashColor = "Midnight") AndAlso dMullInteriorFilmSashColor = "None" Then
                        bIsExtColorMull = True
                    End If
                End If


                ' Unlike the block above, these flags are set for every top unit, with no FSC or
                ' 4500 condition.
                If CC_IsAwning(oTopWindow) Then bIsAwning = True
                If CC_IsCasementProduct(oTopWindow) Then bIsCasement = True
                If CC_IsVinyl(oTopWindow) Then bIsVinyl = True
                If CC_IsStandardAwningMull(oTopWindow) Then bIsStandardAwningMull = True
                If CC_IsLatitude(oTopWindow) Then bIsLatitude = True
                If CC_IsWindquest(oTopWindow) Then bIsWindquest = True
                If CC_IsForgent(oTopWindow) Then bIsForgent = True
                If CC_IsVivante(oTopWindow) Then bIsVivante = True
                If CC_IsRadiusHead(oTopWindow) Then bIsRadius = True
                If CC_IsDHProduct(oTopWindow) Then bIsDHProduct = True
                If CC_IsDoubleSingleHungTransom(oTopWindow) Then bIsDoubleSingleHungTransom = True
                If CC_IsExteriorDoor(oTopWindow) Then bDoorExteriorDoor = True
                ' Three separate tests all feed bIsMagnum, and any one of them is enough.
                If CC_IsMagnum(oTopWindow) Then bIsMagnum = True
                If CC_IsAnyMagnum(oTopWindow) Then bIsMagnum = True
                If CC_IsMajestaProduct(oTopWindow) Then bIsMagnum = True
                If CC_IsInswingCasement(oTopWindow) Then bIsInswingCasement = True
                If CC_IsSwingingDoorTransom(oTopWindow) Then bIsSwingingDoorTransom = True
                If CC_IsPocketWindow(oTopWindow) Then bIsPocketWindow = True
                If CC_IsDirectSet(oTopWindow) Then bIsDirectSet = True
                If CC_IsDoubleSingleHungTransom(oTopWindow) Then bIsDoubleSingleHungTransom = True
                If CC_IsCasementAwningTransom(oTopWindow) Then bIsCasementAwningTransom = True
                ' These four tests run in this order, so a unit passing several ends with the last
                ' one: VistaLuxe Collection wins over Heritage, Ultra and Classic. A unit passing
                ' none leaves the value from an earlier unit.
                If CC_IsClassic(oTopWindow) Then sWindowModel = "Classic Series"
                If CC_IsUltra(oTopWindow) Then sWindowModel = "Ultra Series"
                If CC_IsHeritage(oTopWindow) Then sWindowModel = "Heritage Series"
                If CC_IsVistaLuxe(oTopWindow) Then sWindowModel = "VistaLuxe Collection"
                ' bIsMultiWide and bIsFirstOfMulti feed the Radius and multi-wide Casement choices
                ' of the horizontal chain.
                If CC_MultiWideCasementPricing(oTopWindow) Then bIsMultiWide = True
                If CC_IsFirstOfMultiWideCS(oTopWindow) Then bIsFirstOfMulti = True

                If CC_IsStandardAwningMullHeight(oTopWindow) Then bIsStandardAwningHeightMull = True
                If CC_Is4500IntegralMullCharge(oTopWindow) Then bIs4500IntegralColorMull = True

                If CC_IsVistaLuxe(oTopWindow) Then bIsVistaLuxe = True
                ' Unlike bIsVivante, bIsTopVivante is limited to top units, so the Vivante and
                ' VivanteImpact types need a Vivante unit both above and below.
                If CC_IsVivante(oTopWindow) Then bIsTopVivante = True
                ' Ultra and tilt-turn must both hold for the same unit.
                If CC_IsUltra(oTopWindow) And CC_IsTiltTurn(oTopWindow) Then bIsUltraTiltAndTurn = True
                If CC_IsCasementAwningPicture(oTopWindow) Then bICasementAwningPicture = True
                ' bIsSashSet and its bottom partner separate direct set casement pairs where only
                ' one side is a sash set, which keep DirectSet, from pairs where neither or both
                ' sides are.
                If CC_IsAnySashSet(oTopWindow) Then bIsSashSet = True
            Next


            ' Unlike the top loop, this loop does not test WindowType, FSC products, the series
            ' name or the standard awning mull test. Bottom units therefore leave
            ' bIsHorizontalMullFirst, the FSC flags, sWindowModel and bIsStandardAwningMull as the
            ' top units left them.
            For Each oBottomWindow As Window In oMull.BottomWindows()

                Dim rSashMaterial As String = GetQuestionCurrentBackEndValue(oBottomWindow, "Unit", "Sash Material")
                Dim dMullExteriorFilmFrameColor As String = GetQuestionCurrentBackEndValue(oBottomWindow, "Species-Finish-Color", "Exterior Film Frame Color")
                Dim dMullExteriorFilmSashColor As String = GetQuestionCurrentBackEndValue(oBottomWindow, "Species-Finish-Color", "Exterior Film Sash Color")
                Dim dMullInteriorFilmFrameColor As String = GetQuestionCurrentBackEndValue(oBottomWindow, "Species-Finish-Color", "Interior Film Frame Color")
                Dim dMullInteriorFilmSashColor As String = GetQuestionCurrentBackEndValue(oBottomWindow, "Species-Finish-Color", "Interior Film Sash Color")
                Dim sInteriorFinish As String = GetQuestionCurrentBackEndValue(oBottomWindow, "Species-Finish-Color", "Interior Finish")
                Dim sModel As String = GetQuestionCurrentBackEndValue(oBottomWindow, "Unit", "Model")

                Dim sFrameInteriorFinish As String = GetQuestionCurrentBackEndValue(oBottomWindow, "Species-Finish-Color", "Interior Frame Finish")
                ' Same lookup as for the top units; the last unit read wins.
                If bIsVivante = True Then
                    pricing_multiplier_group1665 = oCommon.LookupPricingAttr(sFrameInteriorFinish, "1665", "-", "-", iPriceBookID)
                End If
                If CC_IsCasementProduct(oBottomWindow) Then bIsBottomCasement = True
                If CC_IsAwning(oBottomWindow) Then bIsBottomAwning = True
                ' Any vinyl bottom unit makes the whole mull vinyl, even when no top unit is.
                If CC_IsVinyl(oBottomWindow) Then bIsVinyl = True
                If CC_IsLatitude(oBottomWindow) Then bIsLatitude = True
                If CC_IsWindquest(oBottomWindow) Then bIsWindquest = True
                If CC_IsForgent(oBottomWindow) Then bIsForgent = True
                If CC_IsForgent(oBottomWindow) And sModel = "Glastra/Wood" Then
                    bIsGlastraWood = True
                End If
                If CC_IsForgent(oBottomWindow) And sModel = "Glastra" Then
                    bIsGlastra = True
                End If
                If CC_IsVivante(oBottomWindow) Then bIsVivante = True
                ' Bottom units set bIs4500 from CC_Is4500 alone.
                If CC_Is4500(oBottomWindow) Then
                    bIs4500 = True
                    bIsCustomWindow = True
                    If dMullExteriorFilmFrameColor = "Bronze" Or dMullExteriorFilmFrameColor = "Midnight" Or dMullExteriorFilmFrameColor = "Silver" Or dMullExteriorFilmFrameColor = "1st Custom Color" Or
                                 dMullExteriorFilmSashColor = "Bronze" Or dMullExteriorFilmSashColor = "Midnight" Or dMullExteriorFilmSashColor = "Silver" Or dMullExteriorFilmSashColor = "1st Custom Color" Then
                        bIsBottomExtColorMull = True
                    End If
                    If dMullInteriorFilmFrameColor = "Bronze" Or dMullInteriorFilmFrameColor = "Midnight" Or dMullInteriorFilmFrameColor = "Silver" Or dMullInteriorFilmFrameColor = "1st Custom Color" Or
                                 dMullInteriorFilmSashColor = "Bronze" Or dMullInteriorFilmSashColor = "Midnight" Or dMullInteriorFilmSashColor = "Silver" Or dMullInteriorFilmSashColor = "1st Custom Color" Then
                        bIsBottomIntColorMull = True
                    End If
                End If

                If CC_IsRadiusHead(oBottomWindow) Then bIsBottomRadius = True
                If CC_IsDHProduct(oBottomWindow) Then bIsBottomDHProduct = True
                ' bWindowExteriorDoor feeds only the top-unit-over-door Door type and the Latitude
                ' field mull cover choice.
                If CC_IsExteriorDoor(oBottomWindow) Then bWindowExteriorDoor = True
                If CC_IsMagnum(oBottomWindow) Then bIsBottomMagnum = True
                If CC_IsAnyMagnum(oBottomWindow) Then bIsBottomMagnum = True
                If CC_IsMajestaProduct(oBottomWindow) Then bIsBottomMagnum = True
                If CC_IsInswingCasement(oBottomWindow) Then bIsBottomInswingCasement = True
                If CC_IsSwingingDoorTransom(oBottomWindow) Then bIsBottomSwingingDoorTransom = True
                ' The bottom pocket window result is stored in bIsPocketDoor. PocketDH needs it
                ' together with the top bIsPocketWindow.
                If CC_IsPocketWindow(oBottomWindow) Then bIsPocketDoor = True
                If CC_IsDirectSet(oBottomWindow) Then bIsBottomDirectSet = True
                If CC_IsDoubleSingleHungTransom(oBottomWindow) Then bIsBottomDoubleSingleHungTransom = True
                If CC_IsCasementAwningTransom(oBottomWindow) Then bIsBottomCasementAwningTransom = True

                ' The bottom multi-wide and first-of-multi flags pair with the top ones in the
                ' Radius and multi-wide tests of the horizontal chain.
                If CC_MultiWideCasementPricing(oBottomWindow) Then bIsBottomMultiWide = True
                If CC_IsFirstOfMultiWideCS(oBottomWindow) Then bIsFirstOfMultiBottom = True
                If CC_IsStandardAwningMullHeight(oBottomWindow) Then bIsStandardAwningHeightMullBottom = True

                If CC_IsVistaLuxe(oBottomWindow) Then bIsVistaLuxeBottom = True
                If CC_IsVivante(oBottomWindow) Then bIsVivanteBottom = True
                If CC_Is4500IntegralMullCharge(oBottomWindow) Then bIs4500IntegralColorMull = True

                If CC_IsUltra(oBottomWindow) And CC_IsTiltTurn(oBottomWindow) Then bIsUltraTiltAndTurnBottom = True
                If CC_IsAnySashSet(oBottomWindow) Then bIsSashSetBottom = True

            Next


            'Determines length of Horizontal Mull in feet
            dblMullBoxWidthLeft = oMull.Width / 12

            ' dblMullBoxWidthLeft is the width in feet from the line above. Types are picked only
            ' when the mull has units both above and below. The ElseIf chain takes the first
            ' match, so reordering it changes prices.
            If oMull.HasTopAndBottomWindows() Then
                ' A non-vinyl pair that matches none of these tests keeps the single-space value,
                ' so it gets no table 305 charge.
                If bIsVinyl = False Then
                    If bIsTopVivante And bIsVivanteBottom And bStandardMull Then
                        ' Vivante above and below with the Standard Mull option gives Vivante. Any
                        ' other option on the same pair falls to VivanteImpact on the next test.
                        sMullType = "Vivante"
                    ElseIf bIsTopVivante And bIsVivanteBottom Then
                        sMullType = "VivanteImpact"
                    ElseIf bIsVistaLuxe And bIsVistaLuxeBottom And bStandardMull Then
                        ' VistaLuxe needs both sides and Standard Mull. Other options on a
                        ' VistaLuxe pair continue down the chain.
                        sMullType = "VistaLuxe"
                    ElseIf bIsRadius And Not bIsMultiWide Or bIsBottomRadius And Not bIsBottomMultiWide Then
                        ' And binds tighter than Or, so either side being a radius head that is
                        ' not multi-wide is enough. For example, a radius top over a plain bottom
                        ' gives Radius.
                        sMullType = "Radius"
                    ElseIf bIsRadius And bIsFirstOfMulti Or bIsBottomRadius And bIsFirstOfMultiBottom Then
                        ' A multi-wide radius still prices as Radius when it is the first of its
                        ' multi-wide group on that side.
                        sMullType = "Radius"
                    ElseIf bIsDoubleSingleHungTransom And bIsBottomDoubleSingleHungTransom Then
                        ' DH needs double or single hung transoms on both sides. One side alone
                        ' continues down the chain.
                        sMullType = "DH"
                        'This code is put in 3/6/09 for: No price change;Direct Set to Direct Set mull within same group
                    ElseIf bIsCasement And bIsDirectSet And (bIsBottomCasement And Not bIsBottomDirectSet) Then
                        ' Each DirectSet test needs the same product kind on both sides, with
                        ' exactly one side direct set. For example, a direct set casement over an
                        ' ordinary casement gives DirectSet, while two direct set casements fall
                        ' through to the later no-charge tests.
                        sMullType = "DirectSet"
                    ElseIf bIsCasement And Not bIsDirectSet And (bIsBottomCasement And bIsBottomDirectSet) Then
                        sMullType = "DirectSet"
                    ElseIf bIsCasement And bIsDirectSet And (bIsBottomCasement And Not bIsBottomDirectSet) Then
                        sMullType = "DirectSet"
                    ElseIf bIsDoubleSingleHungTransom And bIsDirectSet And (bIsBottomDoubleSingleHungTransom And Not bIsBottomDirectSet) Then
                        sMullType = "DirectSet"
                    ElseIf bIsDoubleSingleHungTransom And Not bIsDirectSet And (bIsBottomDoubleSingleHungTransom And bIsBottomDirectSet) Then
                        sMullType = "DirectSet"
                    ElseIf bIsSwingingDoorTransom And bIsDirectSet And (bIsBottomSwingingDoorTransom And Not bIsBottomDirectSet) Then
                        sMullType = "DirectSet"
                    ElseIf bIsSwingingDoorTransom And Not bIsDirectSet And (bIsBottomSwingingDoorTransom And bIsBottomDirectSet) Then
                        sMullType = "DirectSet"
                    ElseIf (bIsSwingingDoorTransom Or bIsAwning Or bIsCasement) And bWindowExteriorDoor Then
                        ' Door needs a top swinging door transom, awning or casement over a bottom
                        ' exterior door. A door above a window does not match here.
                        sMullType = "Door"
                    ElseIf bIsInswingCasement And bIsBottomInswingCasement Then
                        ' Both sides must be inswing casements.
                        sMullType = "InswingCasement"
                    ElseIf bIsPocketWindow And bIsPocketDoor Then
                        ' PocketDH requires a pocket window above and below.
                        sMullType = "PocketDH"
                    ElseIf bIsStandardAwningHeightMullBottom And (bIsAwning And bIsBottomAwning) And (bIsTopMullNotCasement Or bIsBottomMullNotCasement) Then
                        sMullType = " "
                    ElseIf bIsAwning And (bIsBottomAwning And Not bICasementAwningPicture) And bIsStandardAwningHeightMullBottom And bStandardMull Then
                        ' An awning over an awning gets no type charge when the bottom has a
                        ' standard awning height, the option is Standard Mull and no top unit is a
                        ' casement/awning picture.
                        sMullType = " "
                    ElseIf bIsCasement And bIsDirectSet And bIsSashSet And bIsBottomCasement And bIsBottomDirectSet And Not bIsSashSetBottom Then
                        ' Two direct set casements where only the top side is a sash set keep the
                        ' DirectSet charge. The next test covers the case where only the bottom
                        ' side is.
                        sMullType = "DirectSet"
                    ElseIf bIsCasement And bIsDirectSet And Not bIsSashSet And bIsBottomCasement And bIsBottomDirectSet And bIsSashSetBottom Then
                        sMullType = "DirectSet"
                    ElseIf (bIsMultiWide Or bIsStandardAwningMull) And (bIsBottomMultiWide Or bIsStandardAwningMull) And bIsFirstOfMulti Then
                        ' The parentheses group the Or terms, so each side must be multi-wide and
                        ' the top must be the first of its multi-wide group. A True
                        ' bIsStandardAwningMull satisfies the multi-wide test on both sides at
                        ' once.
                        sMullType = "Casement"
                    ElseIf bIsMultiWide And bIsBottomMultiWide And Not bIsFirstOfMulti Then
                        ' Two multi-wide sides whose top is not the first of its group set the
                        ' two-space name.
                        sMullType = "  "
                    ElseIf bIsCasement And bIsDirectSet And bIsBottomCasement And bIsBottomDirectSet Then
                        ' Two direct set casements that matched no sash set test get no type
                        ' charge.
                        sMullType = " "
                    ElseIf bIsCasement And bIsBottomCasement Then
                        ' Any other casement over casement prices as Casement.
                        sMullType = "Casement"
                    ElseIf bIsUltraTiltAndTurn And bIsUltraTiltAndTurnBottom Then
                        sMullType = "UltraTiltTurn"
                    ElseIf bIsMagnum Or bIsBottomMagnum Then
                        ' Magnum on either side is the last fallback of this chain.
                        sMullType = "Magnum"
                    End If
                ElseIf bIsVinyl And bStandardMull And Not bIsFieldMull And Not bIs4500 Or bIsForgent And (bIsFlushMull Or bIsNarrowMullPost) Then
                    ' This branch is reached only when bIsVinyl is True, so the Forgent part of
                    ' the test above also needs a vinyl unit. Unlike the vertical test, it lists
                    ' bStandardMull alone, so a vinyl Flush Mull reaches it only through the
                    ' Forgent clause.
                    If bIsHorizontalMullFirst Then
                        ' Width in feet decides the size name: 72 inches is 6 ft and gives
                        ' Window1, and 78 inches is 6.5 ft and gives Window2.
                        If dblMullBoxWidthLeft <= 6 Then
                            sMullType = "Window1"
                        Else
                            sMullType = "Window2"
                        End If
                    ElseIf Not bIsHorizontalMullFirst Then
                        If dblMullBoxWidthLeft <= 6 Then
                            ' The same 6 ft split applies to the shape mull names.
                            sMullType = "ForgentShapeMull1"
                        Else
                            sMullType = "ForgentShapeMull2"
                        End If
                    End If
                End If
            End If

        ElseIf oMull.MullOrientation = MullOrientations.Vertical And strWhichWay = "Vertical" Then
            ' These per-row flags are local to the vertical branch. The DirectSet tests compare
            ' them by position, the second, third and fourth units of each side.
            Dim bIsTopMullDirectSet As Boolean = False
            Dim bIsMiddleMullDirectSet As Boolean = False
            Dim bIsBottomMullDirectSet As Boolean = False
            Dim bIsRTopMullDirectSet As Boolean = False
            Dim bIsRMiddleMullDirectSet As Boolean = False
            Dim bIsRBottomMullDirectSet As Boolean = False
            Dim bIsTopMullCasement As Boolean = False
            Dim bIsMiddleMullCasement As Boolean = False
            Dim bIsBottomMullCasement As Boolean = False
            Dim bIsRTopMullCasement As Boolean = False
            Dim bIsRMiddleMullCasement As Boolean = False
            Dim bIsRBottomMullCasement As Boolean = False
            Dim bIsWindow As Boolean = False
            Dim bIsRWindow As Boolean = False

            ' Vertical mull length in feet, e.g. 96 inches gives 8.
            lWindowHeight = oMull.Height / 12

            ' intCount numbers the left units in the order LeftWindows returns them. Positions 2,
            ' 3 and 4 feed the per-row casement and direct set flags. Position 1, and anything
            ' past 4, sets only the side-wide flags.
            For Each oLeftWindow As Window In oMull.LeftWindows()
                ' intCount is incremented before any test, so the first left unit is position 1.
                intCount = intCount + 1

                ' Left units, like top and right ones, clear bIsHorizontalMullFirst when any of
                ' them is not WindowTypes.Window.
                If oLeftWindow.WindowType <> WindowTypes.Window Then
                    bIsHorizontalMullFirst = False
                End If

                ' Sash Material, Panel Thickness, Clad Profile and Operation are read for every
                ' left unit. The code uses them only once bIsExteriorDoor is True.
                Dim sSashMaterial As String = GetQuestionCurrentBackEndValue(oLeftWindow, "Unit", "Sash Material")
                Dim sPanelThickness As String = GetQuestionCurrentBackEndValue(oLeftWindow, "Unit", "Panel Thickness")
                Dim sCladProfile As String = GetQuestionCurrentBackEndValue(oLeftWindow, "Unit", "Clad Profile")
                Dim sMulledWOOperation As String = GetQuestionCurrentBackEndValue(oLeftWindow, "Unit", "Operation")
                Dim dMullBaseColor As String = GetQuestionCurrentBackEndValue(oLeftWindow, "Species-Finish-Color", "Base Color")
                Dim dMullInteriorFinish As String = GetQuestionCurrentBackEndValue(oLeftWindow, "Species-Finish-Color", "Interior Finish")
                Dim dMullExteriorFilmFrameColor As String = GetQuestionCurrentBackEndValue(oLeftWindow, "Species-Finish-Color", "Exterior Film Frame Color")
                Dim dMullExteriorFilmSashColor As String = GetQuestionCurrentBackEndValue(oLeftWindow, "Species-Finish-Color", "Exterior Film Sash Color")
                Dim dMullInteriorFilmFrameColor As String = GetQuestionCurrentBackEndValue(oLeftWindow, "Species-Finish-Color", "Interior Film Frame Color")
                Dim dMullInteriorFilmSashColor As String = GetQuestionCurrentBackEndValue(oLeftWindow, "Species-Finish-Color", "Interior Film Sash Color")
                Dim sModel As String = GetQuestionCurrentBackEndValue(oLeftWindow, "Unit", "Model")
                Dim sFrameInteriorFinish As String = GetQuestionCurrentBackEndValue(oLeftWindow, "Species-Finish-Color", "Interior Frame Finish")
                ' Same lookup as for the top units; the last unit read wins.
                If bIsVivante = True Then
                    pricing_multiplier_group1665 = oCommon.LookupPricingAttr(sFrameInteriorFinish, "1665", "-", "-", iPriceBookID)
                End If

                ' Overwritten on every pass, so it keeps the last left unit's value.
                lLeftMullBoxWidth = CSSharedFunctions.CustomValue("CalculateMullBoxWidth", oCommon, oLeftWindow)

                ' bIsLeftCasement covers the whole side, while the next three lines record
                ' casement only at positions 2, 3 and 4.
                If CC_IsCasementProduct(oLeftWindow) Then bIsLeftCasement = True
                If intCount = 2 And CC_IsCasementProduct(oLeftWindow) Then bIsTopMullCasement = True
                If intCount = 3 And CC_IsCasementProduct(oLeftWindow) Then bIsMiddleMullCasement = True
                If intCount = 4 And CC_IsCasementProduct(oLeftWindow) Then bIsBottomMullCasement = True

                ' Any vinyl left unit makes bIsVinyl True.
                If CC_IsVinyl(oLeftWindow) Then bIsVinyl = True
                If CC_IsStandardAwningMull(oLeftWindow) Then bIsStandardAwningMull = True
                If CC_IsLatitude(oLeftWindow) Then bIsLatitude = True
                If CC_IsWindquest(oLeftWindow) Then bIsWindquest = True
                If CC_IsForgent(oLeftWindow) Then bIsForgent = True

                If CC_IsForgent(oLeftWindow) And sModel = "Glastra/Wood" Then
                    bIsGlastraWood = True
                End If

                If CC_IsForgent(oLeftWindow) And sModel = "Glastra" Then
                    bIsGlastra = True
                End If
                ' As in the top loop, the FSC flags are set before this unit's 4500 test.
                If CC_IsFSCSlidingDoor(oLeftWindow) Then bIsFSCSlidingDoor = True
                If CC_IsFSCSlidingDoorTransom(oLeftWindow) Then bIsFSCSlidingDoorTransom = True
                If CC_IsVivante(oLeftWindow) Then bIsVivante = True
                If CC_Is4500(oLeftWindow) And Not (bIsFSCSlidingDoor Or bIsFSCSlidingDoorTransom) Then
                    bIs4500 = True
                    bIsCustomWindow = True
                    If dMullExteriorFilmFrameColor = "Bronze" Or dMullExteriorFilmFrameColor = "Midnight" Or dMullExteriorFilmFrameColor = "Silver" Or dMullExteriorFilmFrameColor = "1st Custom Color" Or
                                 dMullExteriorFilmSashColor = "Bronze" Or dMullExteriorFilmSashColor = "Midnight" Or dMullExteriorFilmSashColor = "Silver" Or dMullExteriorFilmSashColor = "1st Custom Color" Then
                        bIsLeftExtColorMull = True
                    End If
                    If dMullInteriorFilmFrameColor = "Bronze" Or dMullInteriorFilmFrameColor = "Midnight" Or dMullInteriorFilmFrameColor = "Silver" Or dMullInteriorFilmFrameColor = "1st Custom Color" Or
                                 dMullInteriorFilmSashColor = "Bronze" Or dMullInteriorFilmSashColor = "Midnight" Or dMullInteriorFilmSashColor = "Silver" Or dMullInteriorFilmSashColor = "1st Custom Color" Then
                        bIsLeftIntColorMull = True
                    End If
                End If
                If bIsFSCSlidingDoor Or bIsFSCSlidingDoorTransom Then
                    If dMullBaseColor = "Cloud" Or dMullBaseColor = "Sahara" Then
                        bIsFSCSlidingDoorColorMull = True
                    End If
                    'FSC Frame film color mull
                    If (dMullExteriorFilmFrameColor = "Bronze" Or dMullExteriorFilmFrameColor = "Midnight") AndAlso (dMullInteriorFilmFrameColor = "Bronze" Or dMullInteriorFilmFrameColor = "Midnight") Or
                        (dMullExteriorFilmSashColor = "Bronze" Or dMullExteriorFilmSashColor = "Midnight") AndAlso (dMullInteriorFilmSashColor = "Bronze" Or dMullInteriorFilmSashColor = "Midnight") Then
                        bIsFilmColorMull = True
                    End If

                    If (dMullExteriorFilmFrameColor = "Bronze" Or dMullExteriorFilmFrameColor = "Midnight") AndAlso dMullInteriorFilmFrameColor = "None" Or
                        (dMullExteriorFilmSashColor = "Bronze" Or dMullExteriorFilmSashColor = "Midnight") AndAlso dMullInteriorFilmSashColor = "None" Then
                        bIsExtColorMull = True
                    End If
                End If
                If CC_IsRadiusHead(oLeftWindow) Then bIsLeftRadius = True
                If CC_IsDHProduct(oLeftWindow) Then bIsLeftDHProduct = True
                ' bIsDHSingleHung needs CC_IsDoubleHung or CC_IsSingleHung to hold for a left
                ' unit. Together with its right partner and both transom flags, it adds the DH row
                ' to the type price.
                If CC_IsDoubleHung(oLeftWindow) Or CC_IsSingleHung(oLeftWindow) Then bIsDHSingleHung = True
                ' bIsExteriorDoor stays True once a left unit is an exterior door. Every later
                ' left unit then has its door answers read as well, even if it is not a door.
                If CC_IsExteriorDoor(oLeftWindow) Then bIsExteriorDoor = True
                ' Panel thickness, clad profile and operation are kept only for exterior doors.
                ' They later select DoorFrameThickness and clear bIsCornerWindow.
                If bIsExteriorDoor = True Then
                    ' The doubled quote in the literal is one inch mark. A thickness answer other
                    ' than these two leaves both thickness flags False, and DoorFrameThickness
                    ' cannot then be chosen.
                    If sPanelThickness = "2 1/4""" Then
                        b2Quarter = True
                    ElseIf sPanelThickness = "1 3/4""" Then
                        b1Threequarter = True
                    End If
                    ' Clad Profile must be exactly Yes.
                    If sCladProfile = "Yes" Then
                        bIsCladDoor = True
                    End If
                    ' The Outswing operation, together with clad or Classic Series, clears
                    ' bIsCornerWindow later.
                    If sMulledWOOperation = "Outswing" Then
                        bIsOutswingDoor = True
                    End If
                End If

                If CC_IsExteriorDoor(oLeftWindow) And sSashMaterial = "Fiberglass" Then bIsExteriorDoor = True
                ' Four tests feed bIsLeftMagnum, and any one of them is enough.
                If CC_IsMagnum(oLeftWindow) Then bIsLeftMagnum = True
                If CC_IsAnyMagnum(oLeftWindow) Then bIsLeftMagnum = True
                If CC_IsMajestaProduct(oLeftWindow) Then bIsLeftMagnum = True
                ' On the left and right sides, CC_IsOWClassic also counts as Magnum; the top and
                ' bottom loops do not check it.
                If CC_IsOWClassic(oLeftWindow) Then bIsLeftMagnum = True
                If CC_IsInswingCasement(oLeftWindow) Then bIsLeftInswingCasement = True
                If CC_IsSwingingDoorTransom(oLeftWindow) Then bIsLeftSwingingDoorTransom = True
                If CC_IsPocketWindow(oLeftWindow) Then bIsLeftPocketWindow = True

                ' Direct set is recorded for the whole side and also at positions 2 to 4, as
                ' casement is.
                If CC_IsDirectSet(oLeftWindow) Then bIsLeftDirectSet = True
                If intCount = 2 And CC_IsDirectSet(oLeftWindow) Then bIsTopMullDirectSet = True
                If intCount = 3 And CC_IsDirectSet(oLeftWindow) Then bIsMiddleMullDirectSet = True
                If intCount = 4 And CC_IsDirectSet(oLeftWindow) Then bIsBottomMullDirectSet = True
                If CC_IsDoubleSingleHungTransom(oLeftWindow) Then bIsLeftDoubleSingleHungTransom = True
                If CC_IsCasementAwningTransom(oLeftWindow) Then bIsLeftCasementAwningTransom = True
                ' These tests use the same order as the top loop. On a vertical pass, the last
                ' left unit passing any of them sets the series name; right units are not checked.
                If CC_IsClassic(oLeftWindow) Then sWindowModel = "Classic Series"
                If CC_IsUltra(oLeftWindow) Then sWindowModel = "Ultra Series"
                If CC_IsHeritage(oLeftWindow) Then sWindowModel = "Heritage Series"
                If CC_IsVistaLuxe(oLeftWindow) Then sWindowModel = "VistaLuxe Collection"
                ' Left multi-wide pricing is ignored when the option is a spread mull or steel
                ' stiffener.
                If CC_MultiWideCasementPricing(oLeftWindow) And Not bIsSpreadMull And Not bIsSteelStiffener Then bIsLeftMultiWide = True
                If CC_MultiWideCasementPricingByFormula(oLeftWindow) Then bMultiWideCasementPricingByFormula = True
                If CC_IsSpecialGeoStat(oLeftWindow) Then bIsSpecialGeoStatMull = True
                If CC_IsVistaLuxe(oLeftWindow) Then bIsLeftVistaLuxe = True
                If CC_IsVivante(oLeftWindow) Then bIsLeftVivante = True
                If CC_Is4500IntegralMullCharge(oLeftWindow) Then bIs4500IntegralColorMull = True
                If CC_IsUltra(oLeftWindow) And CC_IsTiltTurn(oLeftWindow) Then bIsLeftUltraTiltAndTurn = True
                ' bIsWindow and bIsRWindow are used only by the Door2Window test.
                If CC_IsWindow(oLeftWindow) Then bIsWindow = True
            Next

            For Each oRightWindow As Window In oMull.RightWindows()
                ' Right units clear bIsHorizontalMullFirst in the same way.
                If oRightWindow.WindowType <> WindowTypes.Window Then
                    bIsHorizontalMullFirst = False
                End If

                ' intRightCount numbers the right units the same way, and positions 2 to 4 feed
                ' the right per-row flags.
                intRightCount = intRightCount + 1
                ' Right units read the same answers as left ones, but the series name is not taken
                ' from them.
                Dim sRSashMaterial As String = GetQuestionCurrentBackEndValue(oRightWindow, "Unit", "Sash Material")
                Dim sRPanelThickness As String = GetQuestionCurrentBackEndValue(oRightWindow, "Unit", "Panel Thickness")
                Dim sRCladProfile As String = GetQuestionCurrentBackEndValue(oRightWindow, "Unit", "Clad Profile")
                Dim sRMulledWOOperation As String = GetQuestionCurrentBackEndValue(oRightWindow, "Unit", "Operation")
                Dim sRModel As String = GetQuestionCurrentBackEndValue(oRightWindow, "Unit", "Model")
                Dim dMullRBaseColor As String = GetQuestionCurrentBackEndValue(oRightWindow, "Species-Finish-Color", "Base Color")
                Dim dMullRInteriorFinish As String = GetQuestionCurrentBackEndValue(oRightWindow, "Species-Finish-Color", "Interior Finish")
                Dim dMullRExteriorFilmFrameColor As String = GetQuestionCurrentBackEndValue(oRightWindow, "Species-Finish-Color", "Exterior Film Frame Color")
                Dim dMullRExteriorFilmSashColor As String = GetQuestionCurrentBackEndValue(oRightWindow, "Species-Finish-Color", "Exterior Film Sash Color")
                Dim dMullRInteriorFilmFrameColor As String = GetQuestionCurrentBackEndValue(oRightWindow, "Species-Finish-Color", "Interior Film Frame Color")
                Dim dMullRInteriorFilmSashColor As String = GetQuestionCurrentBackEndValue(oRightWindow, "Species-Finish-Color", "Interior Film Sash Color")
                Dim sRFrameInteriorFinish As String = GetQuestionCurrentBackEndValue(oRightWindow, "Species-Finish-Color", "Interior Frame Finish")
                ' Same lookup as for the left units; the last unit read wins.
                If bIsVivante = True Then
                    pricing_multiplier_group1665 = oCommon.LookupPricingAttr(sRFrameInteriorFinish, "1665", "-", "-", iPriceBookID)
                End If
                dblMullBoxWidthRight = CSSharedFunctions.CustomValue("CalculateMullBoxWidth", oCommon, oRightWindow)
                lRightMullBoxWidth = CSSharedFunctions.CustomValue("CalculateMullBoxWidth", oCommon, oRightWindow)
                ' intCount now holds the number of left units. With exactly one left unit, the
                ' right value becomes the sum of both widths, e.g. 2.5 + 3 = 5.5.
                If intCount = 1 Then
                    dblMullBoxWidthRight = lLeftMullBoxWidth + lRightMullBoxWidth
                End If

                ' The position counter for right units is independent of the left one. Position 2
                ' on the right is compared with position 2 on the left, whatever the unit sizes.
                If CC_IsCasementProduct(oRightWindow) Then bIsRightCasement = True
                If intRightCount = 2 And CC_IsCasementProduct(oRightWindow) Then bIsRTopMullCasement = True
                If intRightCount = 3 And CC_IsCasementProduct(oRightWindow) Then bIsRMiddleMullCasement = True
                If intRightCount = 4 And CC_IsCasementProduct(oRightWindow) Then bIsRBottomMullCasement = True
                If CC_IsVinyl(oRightWindow) Then bIsVinyl = True

                If CC_IsLatitude(oRightWindow) Then bIsLatitude = True
                If CC_IsWindquest(oRightWindow) Then bIsWindquest = True
                If CC_IsForgent(oRightWindow) Then bIsForgent = True

                If CC_IsForgent(oRightWindow) And sRModel = "Glastra/Wood" Then
                    bIsGlastraWood = True
                End If
                If CC_IsForgent(oRightWindow) And sRModel = "Glastra" Then
                    bIsGlastra = True
                End If
                If CC_IsFSCSlidingDoor(oRightWindow) Then bIsFSCSlidingDoor = True
                If CC_IsFSCSlidingDoorTransom(oRightWindow) Then bIsFSCSlidingDoorTransom = True
                If CC_IsVivante(oRightWindow) Then bIsVivante = True

                If CC_Is4500(oRightWindow) And Not (bIsFSCSlidingDoor Or bIsFSCSlidingDoorTransom) Then
                    bIs4500 = True
                    bIsCustomWindow = True
                    If dMullRExteriorFilmFrameColor = "Bronze" Or dMullRExteriorFilmFrameColor = "Midnight" Or dMullRExteriorFilmFrameColor = "Silver" Or dMullRExteriorFilmFrameColor = "1st Custom Color" Or
                                 dMullRExteriorFilmSashColor = "Bronze" Or dMullRExteriorFilmSashColor = "Midnight" Or dMullRExteriorFilmSashColor = "Silver" Or dMullRExteriorFilmSashColor = "1st Custom Color" Then
                        bIsRightExtColorMull = True
                    End If
                    If dMullRInteriorFilmFrameColor = "Bronze" Or dMullRInteriorFilmFrameColor = "Midnight" Or dMullRInteriorFilmFrameColor = "Silver" Or dMullRInteriorFilmFrameColor = "1st Custom Color" Or
                                 dMullRInteriorFilmSashColor = "Bronze" Or dMullRInteriorFilmSashColor = "Midnight" Or dMullRInteriorFilmSashColor = "Silver" Or dMullRInteriorFilmSashColor = "1st Custom Color" Then
                        bIsRightIntColorMull = True
                    End If
                End If
                ' On the right side, the FSC colour flags are set only for field mulls. The left
                ' side sets them for any FSC mull.
                If bIsFSCSlidingDoor Or bIsFSCSlidingDoorTransom Then
                    If bIsFieldMull Then
                        If dMullRBaseColor = "Cloud" Or dMullRBaseColor = "Sahara" Then
                            bIsFSCSlidingDoorColorMull = True
                        End If
                        'FSC Frame film color mull
                        If (dMullRExteriorFilmFrameColor = "Bronze" Or dMullRExteriorFilmFrameColor = "Midnight") AndAlso (dMullRInteriorFilmFrameColor = "Bronze" Or dMullRInteriorFilmFrameColor = "Midnight") Or
                            (dMullRExteriorFilmSashColor = "Bronze" Or dMullRExteriorFilmSashColor = "Midnight") AndAlso (dMullRInteriorFilmSashColor = "Bronze" Or dMullRInteriorFilmSashColor = "Midnight") Then
                            bIsFilmColorMull = True
                        End If

                        If (dMullRExteriorFilmFrameColor = "Bronze" Or dMullRExteriorFilmFrameColor = "Midnight") AndAlso dMullRInteriorFilmFrameColor = "None" Or
                            (dMullRExteriorFilmSashColor = "Bronze" Or dMullRExteriorFilmSashColor = "Midnight") AndAlso dMullRInteriorFilmSashColor = "None" Then
                            bIsExtColorMull = True
                        End If
                    End If

                End If
                If CC_IsRadiusHead(oRightWindow) Then bIsRightRadius = True
                If CC_IsDHProduct(oRightWindow) Then bIsRightDHProduct = True
                ' bIsRDHSingleHung is the right-side partner of bIsDHSingleHung for the DH add-on.
                If CC_IsDoubleHung(oRightWindow) Or CC_IsSingleHung(oRightWindow) Then bIsRDHSingleHung = True
                If CC_IsExteriorDoor(oRightWindow) Then bIsRExteriorDoor = True
                ' bIsRExteriorDoor is sticky like the left flag, so later right units also have
                ' their door answers read.
                If bIsRExteriorDoor = True Then
                    If sRPanelThickness = "2 1/4""" Then
                        bRight2Quarter = True
                    ElseIf sRPanelThickness = "1 3/4""" Then
                        bRight1Threequarter = True
                    End If
                    If sRCladProfile = "Yes" Then
                        bRIsCladDoor = True
                    End If
                    If sRMulledWOOperation = "Outswing" Then
                        bIsROutswingDoor = True
                    End If
                End If
                If CC_IsExteriorDoor(oRightWindow) And sRSashMaterial = "Fiberglass" Then bIsRExteriorDoor = True
                ' Four tests feed bIsRightMagnum.
                If CC_IsMagnum(oRightWindow) Then bIsRightMagnum = True
                If CC_IsAnyMagnum(oRightWindow) Then bIsRightMagnum = True
                If CC_IsMajestaProduct(oRightWindow) Then bIsRightMagnum = True
                If CC_IsOWClassic(oRightWindow) Then bIsRightMagnum = True
                If CC_IsInswingCasement(oRightWindow) Then bIsRightInswingCasement = True
                If CC_IsSwingingDoorTransom(oRightWindow) Then bIsRightSwingingDoorTransom = True
                If CC_IsPocketWindow(oRightWindow) Then bIsRightPocketWindow = True
                ' The right direct set flags mirror the left ones, position by position.
                If CC_IsDirectSet(oRightWindow) Then bIsRightDirectSet = True
                If intRightCount = 2 And CC_IsDirectSet(oRightWindow) Then bIsRTopMullDirectSet = True
                If intRightCount = 3 And CC_IsDirectSet(oRightWindow) Then bIsRMiddleMullDirectSet = True
                If intRightCount = 4 And CC_IsDirectSet(oRightWindow) Then bIsRBottomMullDirectSet = True
                If CC_IsDoubleSingleHungTransom(oRightWindow) Then bIsRightDoubleSingleHungTransom = True
                If CC_IsCasementAwningTransom(oRightWindow) Then bIsRightCasementAwningTransom = True
                ' Right multi-wide pricing is not filtered by the spread mull or steel stiffener
                ' option, unlike the left side.
                If CC_MultiWideCasementPricing(oRightWindow) Then bIsRightMultiWide = True
                If CC_MultiWideCasementPricingByFormula(oRightWindow) Then bMultiWideCasementPricingByFormula = True
                If CC_IsSpecialGeoStat(oRightWindow) Then bIsSpecialGeoStatMull = True

                If CC_IsVistaLuxe(oRightWindow) Then bIsRightVistaLuxe = True

                If CC_IsVivante(oRightWindow) Then bIsRightVivante = True
                If CC_Is4500IntegralMullCharge(oRightWindow) Then bIs4500IntegralColorMull = True
                If CC_IsUltra(oRightWindow) And CC_IsTiltTurn(oRightWindow) Then bIsRightUltraTiltAndTurn = True

                If CC_IsWindow(oRightWindow) Then
                    bIsRWindow = True
                End If
            Next

            ' The left/right chains below run only when the mull has units on both sides. A mull
            ' with units on one side only keeps the single-space type.
            If oMull.HasLeftAndRightWindows() And (1 Or bIsFieldMull) Then

                ' First match wins here too. Corner types come after Vivante, VistaLuxe and
                ' Radius, so a radius corner is priced as Radius.
                If bIsVinyl = False Then
                    If bIsLeftVivante And bIsRightVivante And bStandardMull Then
                        ' Vivante pairs split as on the horizontal chain: Standard Mull gives
                        ' Vivante, and other options give VivanteImpact.
                        sMullType = "Vivante"
                    ElseIf bIsLeftVivante And bIsRightVivante Then
                        sMullType = "VivanteImpact"
                    ElseIf bIsLeftVistaLuxe And bIsRightVistaLuxe And bStandardMull Then
                        sMullType = "VistaLuxe"
                    ElseIf bIsLeftRadius And Not bIsLeftMultiWide Or bIsRightRadius And Not bIsRightMultiWide Then
                        ' And binds tighter than Or here too, so either side being a radius head
                        ' that is not multi-wide is enough. Unlike the horizontal chain, there is
                        ' no first-of-multi exception.
                        sMullType = "Radius"
                    ElseIf bIsLeftBoxedCornerMull Then
                        ' The corner types rely on the flags set by the Boxed Corner and Mitered
                        ' Corner scans, which look only at left units. At most one of the four is
                        ' True.
                        sMullType = "BoxedCornerMull"
                    ElseIf bIsLeftBoxedCornerPost Then
                        sMullType = "BoxedCornerPost"
                    ElseIf bIsLeftMiteredCornerMullDown Then
                        sMullType = "MiteredCornerWithoutPost"
                    ElseIf bIsLeftMiteredCornerMullWithPost Then
                        sMullType = "MiteredCornerWithPost"
                        'This code is put in 3/6/09 for: No price change;Direct Set to Direct Set mull within same group
                    ElseIf bIsLeftCasement And bIsLeftDirectSet And (bIsRightCasement And Not bIsRightDirectSet) Then
                        ' DirectSet pairs are tested first across the whole side, for casements,
                        ' DH transoms, swinging door transoms and casement/awning transoms.
                        ' Casements are then tested at matching positions 2, 3 and 4.
                        sMullType = "DirectSet"
                    ElseIf bIsLeftCasement And Not bIsLeftDirectSet And (bIsRightCasement And bIsRightDirectSet) Then
                        sMullType = "DirectSet"
                    ElseIf bIsLeftDoubleSingleHungTransom And bIsLeftDirectSet And (bIsRightDoubleSingleHungTransom And Not bIsRightDirectSet) Then
                        sMullType = "DirectSet"
                    ElseIf bIsLeftDoubleSingleHungTransom And Not bIsLeftDirectSet And (bIsRightDoubleSingleHungTransom And bIsRightDirectSet) Then
                        sMullType = "DirectSet"
                    ElseIf bIsLeftSwingingDoorTransom And bIsLeftDirectSet And (bIsRightSwingingDoorTransom And Not bIsRightDirectSet) Then
                        sMullType = "DirectSet"
                    ElseIf bIsLeftSwingingDoorTransom And Not bIsLeftDirectSet And (bIsRightSwingingDoorTransom And bIsRightDirectSet) Then
                        sMullType = "DirectSet"
                    ElseIf bIsLeftCasementAwningTransom And bIsLeftDirectSet And (bIsRightCasementAwningTransom And Not bIsRightDirectSet) Then
                        sMullType = "DirectSet"
                    ElseIf bIsLeftCasementAwningTransom And Not bIsLeftDirectSet And (bIsRightCasementAwningTransom And bIsRightDirectSet) Then
                        sMullType = "DirectSet"
                    ElseIf bIsTopMullCasement And bIsTopMullDirectSet And (bIsRTopMullCasement And Not bIsRTopMullDirectSet) Then
                        ' Position 2 on each side: a casement there on both sides, with exactly
                        ' one of the two direct set.
                        sMullType = "DirectSet"
                    ElseIf bIsTopMullCasement And Not bIsTopMullDirectSet And (bIsRTopMullCasement And bIsRTopMullDirectSet) Then
                        sMullType = "DirectSet"
                    ElseIf bIsMiddleMullCasement And bIsMiddleMullDirectSet And (bIsRMiddleMullCasement And Not bIsRMiddleMullDirectSet) Then
                        sMullType = "DirectSet"
                    ElseIf bIsMiddleMullCasement And Not bIsMiddleMullDirectSet And (bIsRMiddleMullCasement And bIsRMiddleMullDirectSet) Then
                        sMullType = "DirectSet"
                    ElseIf bIsBottomMullCasement And bIsBottomMullDirectSet And (bIsRBottomMullCasement And Not bIsRBottomMullDirectSet) Then
                        sMullType = "DirectSet"
                    ElseIf bIsBottomMullCasement And Not bIsBottomMullDirectSet And (bIsRBottomMullCasement And bIsRBottomMullDirectSet) Then
                        sMullType = "DirectSet"
                    ElseIf bIsWindow And Not bIsExteriorDoor And bIsRExteriorDoor Or bIsExteriorDoor And Not bIsRExteriorDoor And bIsRWindow Then
                        ' And binds tighter than Or. A window on the left with a right exterior
                        ' door, or a left exterior door with a right window, gives Door2Window.
                        ' Doors on both sides fall to the Door tests below.
                        sMullType = "Door2Window"
                    ElseIf bIsLeftSwingingDoorTransom And bIsRExteriorDoor Then
                        ' A swinging door transom on one side with an exterior door on the other
                        ' gives Door.
                        sMullType = "Door"
                    ElseIf bIsExteriorDoor And bIsRightSwingingDoorTransom Then
                        sMullType = "Door"
                    ElseIf bIsExteriorDoor And bIsRExteriorDoor Then
                        ' Two exterior doors give Door, which is refined below when the panel
                        ' thicknesses differ.
                        sMullType = "Door"
                        ' Thickness flags are compared across sides. 1 3/4 on the left with 2 1/4
                        ' on the right, or the reverse, gives DoorFrameThickness; equal
                        ' thicknesses keep Door.
                        If b1Threequarter And bRight2Quarter Then
                            sMullType = "DoorFrameThickness"
                        ElseIf b2Quarter And bRight1Threequarter Then
                            sMullType = "DoorFrameThickness"
                        End If
                    ElseIf bIsLeftInswingCasement And bIsRightInswingCasement Then
                        sMullType = "InswingCasement"
                    ElseIf bIsLeftPocketWindow And bIsRightPocketWindow Then
                        sMullType = "PocketDH"
                    ElseIf bIsLeftCasement And bIsRightCasement And bIsStandardAwningMull And bStandardMull Then
                        ' A casement pair with a standard awning mull unit and the Standard Mull
                        ' option gets no type charge.
                        sMullType = " "
                    ElseIf bIsLeftCasement And bIsLeftDirectSet And bIsRightCasement And bIsRightDirectSet Then
                        ' Two direct set casements get no type charge, as on the horizontal chain.
                        sMullType = " "
                    ElseIf Not bWindowsSpanMull Then
                        ' From here on the pair must be covered by a frame group. An uncovered
                        ' non-vinyl pair not matched above is typed Casement, whatever its
                        ' products.
                        sMullType = "Casement"
                    ElseIf bIsLeftUltraTiltAndTurn And bIsRightUltraTiltAndTurn Then
                        ' UltraTiltTurn requires Ultra tilt-turn units on both sides and a frame
                        ' group spanning the mull.
                        sMullType = "UltraTiltTurn"
                    ElseIf bIsLeftDHProduct And bIsRightDHProduct Then
                        ' For a DH pair, Magnum on either side gives Magnum. With no Magnum, DH
                        ' needs bIsSpecialGeoStatMull False, and a special geo-stat pair keeps the
                        ' single-space value.
                        If Not bIsLeftMagnum And Not bIsRightMagnum Then
                            If Not bIsSpecialGeoStatMull And Not bIsRSpecialGeoStatMull Then
                                sMullType = "DH"
                            ElseIf bIsLeftMagnum Or bIsRightMagnum Then
                                sMullType = "Magnum"
                            End If
                        ElseIf bIsLeftMagnum Or bIsRightMagnum Then
                            sMullType = "Magnum"
                        End If
                    End If
                ElseIf bIsVinyl And (bStandardMull Or bIsFlushMull) And Not bIsFieldMull And Not bIs4500 Or bIsForgent And (bIsFlushMull Or bIsNarrowMullPost) Then
                    ' Like the horizontal vinyl test, this one is reached only with bIsVinyl True.
                    ' Here Flush Mull qualifies on its own as well as through the Forgent clause.
                    If bIsHorizontalMullFirst Then
                        ' Height in feet splits at 6: for example, 72 inches gives Window1 and 84
                        ' inches gives Window2.
                        If lWindowHeight <= 6 Then
                            sMullType = "Window1"
                        Else
                            sMullType = "Window2"
                        End If
                    ElseIf Not bIsHorizontalMullFirst Then
                        If lWindowHeight <= 6 Then
                            sMullType = "ForgentShapeMull1"
                        Else
                            sMullType = "ForgentShapeMull2"
                        End If
                    End If
                ElseIf (bIsFSCSlidingDoor Or bIsFSCSlidingDoorTransom) Then
                    ' This branch is reached only for vinyl mulls that failed the test above, and
                    ' only field mulls get an FSC type here.
                    If bIsFieldMull Then
                        If bIsFSCSlidingDoorColorMull Then
                            ' The three FSC tests are separate Ifs, so a later True flag
                            ' overwrites an earlier one. Exterior-only film beats film on both
                            ' faces, which beats base colour.
                            sMullType = "FSC Base Color Mull"
                        End If
                        If bIsFilmColorMull Then
                            sMullType = "FSC Ext-Int Color Mull"
                        End If
                        If bIsExtColorMull Then
                            sMullType = "FSC Ext-Base Color Mull"
                        End If
                    End If
                End If
            End If
        End If

#End Region

        ' Starts True. It is cleared for outswing exterior doors that are clad or Classic Series,
        ' which affects both the type lookup and the long spread/steel door case.
        bIsCornerWindow = True

        ' The AndAlso follows the door test. Inside it, each side's (clad or Classic) And outswing
        ' is tested, and the two sides are joined by Or.
        If (bIsExteriorDoor Or bIsRExteriorDoor) AndAlso ((bIsCladDoor Or sWindowModel = "Classic Series") And bIsOutswingDoor Or (bRIsCladDoor Or sWindowModel = "Classic Series") And bIsROutswingDoor) Then
            bIsCornerWindow = False
        End If

        ' VB reads this as (Not sMullType = " ") Or (sMullType = "Door" And Not bIsCornerWindow).
        ' So every type except the single-space value is looked up. The single space is also the
        ' starting value; it means no type charge, and pricing_mullType stays 0. The two-space
        ' value set for later multi-wide units is a different string and is looked up as its own
        ' key.
        If Not sMullType = " " Or sMullType = "Door" And Not bIsCornerWindow Then
            ' The mull type name is the key in table 305. This price is the base for most of the
            ' assembly below.
            pricing_mullType = oCommon.LookupPricingAttr(sMullType, "305", "-", "-", iPriceBookID)
        End If

        If bIsFSCSlidingDoor Or bIsFSCSlidingDoorTransom Then
            ' Only field mulls are scaled. FSC factory mulls keep the plain table 305 figure.
            If bIsFieldMull Then
                ' FSC field mulls turn the 305 figure into a rate per foot, multiplied by the
                ' length plus 0.042. Example: a 96-inch mull is 8 ft, so the rate is multiplied by
                ' 8.042.
                pricing_mullType = pricing_mullType * (lWindowHeight + 0.042)
            End If
        End If
        ' When both sides are double or single hung transoms, the DH row is added on top of the
        ' type price.
        If bIsDHSingleHung And bIsRDHSingleHung And bIsLeftDoubleSingleHungTransom And bIsRightDoubleSingleHungTransom Then
            'update mull pricing for DH
            Dim pricing_DH_MullType As Single = oCommon.LookupPricingAttr("DH", "305", "-", "-", iPriceBookID)
            ' A VistaLuxe type replaces this sum below, so the DH row survives only for other
            ' types.
            pricing_mullType = pricing_mullType + pricing_DH_MullType
        End If


        ' This holds the series name, not an angle. It keys the 41 to 44 dimension lookups below.
        sGetCornerAngle = sWindowModel

        ' VistaLuxe replaces the base with a rate per foot: horizontal passes use the width in
        ' feet and vertical passes the height. Example: 5 ft at 20 per foot gives 100. Any DH
        ' amount added above is dropped.
        If sMullType = "VistaLuxe" Then
            ' The row is read again rather than reused, so the plain VistaLuxe row is used
            ' whatever was added to pricing_mullType before.
            pricing_mullType = oCommon.LookupPricingAttr("VistaLuxe", "305", "-", "-", iPriceBookID)
            If strWhichWay = "Horizontal" Then
                pricing_mullType = pricing_mullType * dblMullBoxWidthLeft
            ElseIf strWhichWay = "Vertical" Then
                ' On a vertical pass the height in feet is used; for example, 84 inches gives 7.
                pricing_mullType = pricing_mullType * lWindowHeight
            End If
        End If

        ' Non-vinyl, non-Vivante spread mulls and steel stiffeners take lUnitCost from the series
        ' tables. Magnum on any side switches to tables 42 and 44.
        If (bIsSpreadMull Or bIsSteelStiffener) And Not bIsVinyl And Not bIsVivante Then
            ' The length is taken from the feet value that matches the pass. Only a matching pass
            ' fills those values, so on a mismatched pass lTotalLength is 0 and no unit cost is
            ' read.
            If strWhichWay = "Horizontal" Then
                lTotalLength = dblMullBoxWidthLeft
            ElseIf strWhichWay = "Vertical" Then
                lTotalLength = lWindowHeight
            End If

            ' Lengths here are in feet. Up to 6 ft, the table price is a flat piece price: it is
            ' not multiplied by length or rounded. Above 6 ft it is a rate per foot, multiplied by
            ' length and rounded to a 0.05 step. Example: 7.5 ft at 12.34 per foot is 92.55. A
            ' length of 0 or less takes neither branch, and lUnitCost stays 0.
            If lTotalLength <= 6 And lTotalLength > 0 Then
                ' All four side Magnum flags are tested, but only the two sides read on this pass
                ' can be True.
                If Not bIsBottomMagnum And Not bIsMagnum And Not bIsLeftMagnum And Not bIsRightMagnum Then
                    ' sGetCornerAngle holds the series name, so tables 41 to 44 are keyed by
                    ' series and mull box width.
                    lUnitCost = DataAccess.LookupPricingDim(sGetCornerAngle, "41", lMullBoxWidth, 0, rc, iPriceBookID)
                Else
                    ' The Magnum table is keyed by the same series name and mull box width.
                    lUnitCost = DataAccess.LookupPricingDim(sGetCornerAngle, "42", lMullBoxWidth, 0, rc, iPriceBookID)
                End If
            ElseIf lTotalLength > 6 Then
                ' Above 6 ft, a non-Magnum run with an exterior door on either side reads table 43
                ' only while bIsCornerWindow is still True. An outswing clad or Classic Series
                ' door matches none of these branches, so lUnitCost is 0 before the multiply.
                If Not bIsBottomMagnum And Not bIsMagnum And Not bIsLeftMagnum And Not bIsRightMagnum And Not bIsExteriorDoor And Not bIsRExteriorDoor Then
                    lUnitCost = DataAccess.LookupPricingDim(sGetCornerAngle, "43", lMullBoxWidth, 0, rc, iPriceBookID)
                ElseIf bIsBottomMagnum Or bIsMagnum Or bIsLeftMagnum Or bIsRightMagnum Then
                    ' Magnum is tested before the door case, so a Magnum run next to a door still
                    ' reads table 44.
                    lUnitCost = DataAccess.LookupPricingDim(sGetCornerAngle, "44", lMullBoxWidth, 0, rc, iPriceBookID)
                ElseIf (bIsExteriorDoor Or bIsRExteriorDoor) And bIsCornerWindow Then
                    lUnitCost = DataAccess.LookupPricingDim(sGetCornerAngle, "43", lMullBoxWidth, 0, rc, iPriceBookID)
                End If
                ' This product turns the per-foot rate into a run price. For example, 14 per foot
                ' over 8 ft gives 112.
                lUnitCost = lUnitCost * lTotalLength

                lUnitCost = SharedLibrary.MathHelpers.Round(lUnitCost, 0.05, GeneralMath.RoundDirection.AwayFromZero)
            End If
            '*******************************************************
            'Steel Stiffener Cost Calcs
            '*******************************************************
            If bIsSteelStiffener And Not bIsVinyl And Not bIsVivante Then
                ' The same length is taken again, so the steel price and the unit cost use one
                ' length.
                If strWhichWay = "Horizontal" Then
                    lTotalLength = dblMullBoxWidthLeft
                ElseIf strWhichWay = "Vertical" Then
                    lTotalLength = lWindowHeight
                End If

                ' Nothing is priced for a length of 0 or less.
                If lTotalLength > 0 Then
                    ' These locals start at 0, so any size or depth that the texts below do not
                    ' name contributes nothing.
                    Dim dimension As Single = 0
                    Dim lMaterialCost As Single = 0
                    Dim lCaul As Single = 0
                    Dim dblMarkupRatio As Single = 0
                    Dim dblFactor As Single = 0
                    ' dblIncrease starts at 1, but one of the two table 353 rows below always
                    ' replaces it.
                    Dim dblIncrease As Single = 1
                    ' The increase applies to every steel stiffener price. VistaLuxe Collection
                    ' has its own row; every other series, including an unmatched one, uses the
                    ' plain Increase row.
                    If sWindowModel = "VistaLuxe Collection" Then
                        dblIncrease = oCommon.LookupPricingAttr("VistaLuxe Increase", "353", "-", "-", iPriceBookID)
                    Else
                        dblIncrease = oCommon.LookupPricingAttr("Increase", "353", "-", "-", iPriceBookID)
                    End If
                    Dim dblMultiplier As Single = 1
                    ' The depth multiplier stays 1 unless the display text names the 5-1/2" or
                    ' 6-1/2" depth.
                    If oMull.CurrentAnswer.DisplayName.Contains("5-1/2"" Depth") Then
                        dblMultiplier = oCommon.LookupPricingAttr("5-1/2"" Depth Multiplier", "353", "-", "-", iPriceBookID)
                    ElseIf oMull.CurrentAnswer.DisplayName.Contains("6-1/2"" Depth") Then
                        dblMultiplier = oCommon.LookupPricingAttr("6-1/2"" Depth Multiplier", "353", "-", "-", iPriceBookID)
                    End If
                    ' Steel size is read from DisplayName. Text naming neither 1/4" nor 1/2" steel
                    ' leaves material, caul, markup and factor all at 0.
                    If oMull.CurrentAnswer.DisplayName.Contains("1/4"" Steel") Then
                        ' For 1/4" steel, all four rows share the 1/4 key with no depth, so every
                        ' depth reads the same rates.
                        lMaterialCost = oCommon.LookupPricingAttr("ADDAMOUNT1", "353", "1/4", "-", iPriceBookID)
                        lCaul = oCommon.LookupPricingAttr("UICHARGE", "353", "1/4", "-", iPriceBookID)
                        dblMarkupRatio = oCommon.LookupPricingAttr("MARKUP", "353", "1/4", "-", iPriceBookID)
                        dblFactor = oCommon.LookupPricingAttr("FACTOR", "353", "1/4", "-", iPriceBookID)
                    ElseIf oMull.CurrentAnswer.DisplayName.Contains("1/2"" Steel") Then
                        ' For 1/2" steel, material and caul rates are keyed by depth, and only
                        ' 3-1/2 and 4-1/2 are listed. Any other depth leaves both at 0 while
                        ' markup and factor are still read, so the stiffener prices at 0 whenever
                        ' the factor is not 0.
                        If oMull.CurrentAnswer.BackendName.Contains("3-1/2"" Depth") Then
                            lMaterialCost = oCommon.LookupPricingAttr("ADDAMOUNT1", "353", "1/2", "3-1/2", iPriceBookID)
                            lCaul = oCommon.LookupPricingAttr("UICHARGE", "353", "1/2", "3-1/2", iPriceBookID)
                        ElseIf oMull.CurrentAnswer.BackendName.Contains("4-1/2"" Depth") Then
                            lMaterialCost = oCommon.LookupPricingAttr("ADDAMOUNT1", "353", "1/2", "4-1/2", iPriceBookID)
                            lCaul = oCommon.LookupPricingAttr("UICHARGE", "353", "1/2", "4-1/2", iPriceBookID)
                        End If
                        dblMarkupRatio = oCommon.LookupPricingAttr("MARKUP", "353", "1/2", "-", iPriceBookID)
                        dblFactor = oCommon.LookupPricingAttr("FACTOR", "353", "1/2", "-", iPriceBookID)
                    End If
                    ' Steel length in inches along the pass, before the knee wall and depth
                    ' adjustments.
                    If strWhichWay = "Horizontal" Then
                        ' The steel uses the raw width or height, not the feet values used for
                        ' lTotalLength.
                        dimension = oMull.Width
                    End If
                    If strWhichWay = "Vertical" Then
                        dimension = oMull.Height
                    End If
                    ' The sub-mull group comes from the first window in oCommon. With no windows,
                    ' aSMG stays Nothing and is passed on as it is.
                    Dim aSMG As MullHelpers.SubMullGroup = Nothing
                    ' Only the first window in oCommon is used to find the sub-mull group,
                    ' whichever side this mull is on.
                    If oCommon.Windows.Count > 0 Then
                        aSMG = MullHelpers.GetSMGFromWindow(oCommon.Windows(0))
                    End If
                    ' When the steel knee wall info for this sub-mull group lists this mull, its
                    ' nominal length replaces the measured width or height. This runs before the
                    ' depth allowance, so the allowance is added to the nominal length as well.
                    Dim aShadowMulls As System.Collections.Generic.Dictionary(Of Mull, CSSharedFunctions.MilenixSteelKneeWallMullInfo) = CSSharedFunctions.GetSteelKneeWallMullInfo(aSMG)
                    ' Example: a knee wall entry with a nominal length of 50 replaces a measured
                    ' 48, and the 3-1/2" depth then makes it 53.5.
                    If (aShadowMulls.ContainsKey(oMull)) Then
                        dimension = aShadowMulls(oMull).sNominalLength
                    End If
                    ' The added length comes from the depth text in BackendName. 3-1/2, 5-1/2 and
                    ' 6-1/2 all add 3.5, 4-1/2 adds 4.5, and any other depth adds nothing. The
                    ' 5-1/2 and 6-1/2 depths differ from 3-1/2 only through dblMultiplier, which
                    ' is read from DisplayName, so both names must carry the depth text.
                    If oMull.CurrentAnswer.BackendName.Contains("3-1/2"" Depth") Or oMull.CurrentAnswer.BackendName.Contains("5-1/2"" Depth") Or oMull.CurrentAnswer.BackendName.Contains("6-1/2"" Depth") Then 'INC0045245-Missing Tube Depth in Mull Price Calculation
                        dimension = dimension + 3.5
                    ElseIf oMull.CurrentAnswer.BackendName.Contains("4-1/2"" Depth") Then
                        dimension = dimension + 4.5
                    End If
                    ' Steel price = (length × caul rate + material) × (1 + markup) ÷ factor ×
                    ' increase × depth multiplier. Example: a 48-inch mull at 3-1/2" depth becomes
                    ' 51.5. With caul 0.5, material 10, markup 0.2, factor 1.2, increase 1 and
                    ' multiplier 1, this gives (25.75 + 10) × 1.2 ÷ 1.2 = 35.75. These are Single
                    ' values, so a factor of 0 gives Infinity, and all-zero inputs give NaN rather
                    ' than an error.
                    lSteelStiffeners = (dimension * lCaul + lMaterialCost) * (dblMarkupRatio + 1) / dblFactor * dblIncrease * dblMultiplier
                    ' This rounding is the last change made to the steel price.
                    lSteelStiffeners = SharedLibrary.MathHelpers.Round(lSteelStiffeners, 0.1, GeneralMath.RoundDirection.AwayFromZero)
                End If
            End If

        ElseIf bIsVinyl AndAlso (bIsSpreadMull Or bIsStructuralMullKit Or bIsReinforcedMull Or bIsFieldMull Or bIs4500) Then

            ' Only vinyl mulls open this branch, and only with the listed options, a field mull or
            ' a 4500 unit.
            If strWhichWay = "Horizontal" Then
                lTotalLength = dblMullBoxWidthLeft
            ElseIf strWhichWay = "Vertical" Then
                lTotalLength = lWindowHeight
            End If

            ' Product lines are tried in the order Latitude, Windquest, 4500, so a mull with units
            ' of more than one line is priced by the first that matches.
            If bIsLatitude Then
                If bIsLatitude And bIsSpreadMull And Not bIsFieldMull Then
                    ' Latitude spread mulls use a two-way table keyed by mull box width and length
                    ' in feet. Reinforced mulls use length alone.
                    lUnitCost = DataAccess.LookupPricingDim("Latitude", "40", lMullBoxWidth, lTotalLength, rc, iPriceBookID)
                ElseIf bIsLatitude And bIsReinforcedMull Then
                    ' Reinforced Latitude mulls read table 71 by length in feet alone.
                    lUnitCost = DataAccess.LookupPricingDim("Latitude", "71", lTotalLength, 0, rc, iPriceBookID)
                    'Latitude Field mull
                ElseIf bIsLatitude And bIsFieldMull Then
                    ' Field mull cover for Latitude is a rate per foot × length. It is doubled
                    ' when no side is an exterior door or swinging door transom; otherwise the HP
                    ' row is used once. Example: 4.25 on a 7 ft mull without doors gives 4.25 × 7
                    ' × 2 = 59.5, which is then rounded to a 0.05 step.
                    If Not bIsExteriorDoor And Not bIsRExteriorDoor And Not bDoorExteriorDoor And Not bWindowExteriorDoor And Not bIsBottomSwingingDoorTransom And Not bIsSwingingDoorTransom And Not bIsLeftSwingingDoorTransom And Not bIsRightSwingingDoorTransom Then
                        lUnitCost = DataAccess.LookupPricingDim("Mull Cover", "67", lMullBoxWidth, 0, rc, iPriceBookID)
                        lUnitCost = lUnitCost * lTotalLength
                        lUnitCost = lUnitCost * 2
                    ElseIf bIsExteriorDoor Or bIsRExteriorDoor Or bDoorExteriorDoor Or bWindowExteriorDoor Or bIsBottomSwingingDoorTransom Or bIsSwingingDoorTransom Or bIsLeftSwingingDoorTransom Or bIsRightSwingingDoorTransom Then
                        lUnitCost = DataAccess.LookupPricingDim("Mull Cover HP", "67", lMullBoxWidth, 0, rc, iPriceBookID)
                        lUnitCost = lUnitCost * lTotalLength
                    End If
                    ' Only the Latitude field mull case is rounded here. The spread and reinforced
                    ' table values are used as read.
                    lUnitCost = SharedLibrary.MathHelpers.Round(lUnitCost, 0.05, GeneralMath.RoundDirection.AwayFromZero)
                End If

            ElseIf bIsWindquest Then
                ' Windquest mulls other than kits and reinforced mulls read the length table
                ' without rounding. Only the structural kit result is rounded.
                If bIsWindquest And Not bIsStructuralMullKit And Not bIsReinforcedMull Then
                    ' Windquest spread and field mulls read table 40 with the length as the second
                    ' key and 0 as the first.
                    lUnitCost = DataAccess.LookupPricingDim("Windquest", "40", 0, lTotalLength, rc, iPriceBookID)
                ElseIf bIsWindquest And bIsReinforcedMull Then
                    ' Reinforced Windquest mulls read table 65 by length.
                    lUnitCost = DataAccess.LookupPricingDim("Windquest", "65", lTotalLength, 0, rc, iPriceBookID)
                ElseIf bIsStructuralMullKit Then
                    ' A mull box width of 0, which happens only when the across dimension is 0,
                    ' uses the flat Windquest0 rate per foot × length.
                    If lMullBoxWidth <> 0 Then
                        ' With a non-zero box width, the kit row is keyed by length only; the
                        ' width itself is not passed.
                        lUnitCost = DataAccess.LookupPricingDim("Windquest", "46", lTotalLength, 0, rc, iPriceBookID)
                    ElseIf lMullBoxWidth = 0 Then
                        lUnitCost = DataAccess.LookupPricingDim("Windquest0", "46", 0, 0, rc, iPriceBookID)
                        ' Example: a Windquest0 rate of 3 over 7 ft gives 21.
                        lUnitCost = lUnitCost * lTotalLength
                    End If
                    lUnitCost = SharedLibrary.MathHelpers.Round(lUnitCost, 0.05, GeneralMath.RoundDirection.AwayFromZero)
                End If

            ElseIf bIs4500 Then
                ' Each of these strings starts as a single dash, meaning no row. A row is read
                ' only when a branch below replaces the dash.
                Dim sMaterial As String = "-"
                Dim sSubCategory As String = "-"
                Dim sTime As String = "-"
                Dim sUnitTime As String = "-"
                Dim sUnitCost As String = "-"
                Dim sExofol As String = "-"
                Dim sLabor As String = "-"
                Dim sMaterialCost As String = "-"
                ' lItemCost takes the per-foot row times length, and lSectionCost takes the flat
                ' EACH row.
                Dim lItemCost As Single = 0
                Dim lSectionCost As Single = 0

                If bIsFactoryMull Then
                    ' sMaterial is the first key of every table 602 read. A 4500 mull that is
                    ' neither factory nor field sets no row name, so its sum is 0.
                    sMaterial = "Factory Mull"

                    ' An integral factory mull gets a material charge only when
                    ' CC_Is4500IntegralMullCharge matched one of the joined units.
                    If bIsIntegralMull And bIs4500IntegralColorMull Then
                        ' An integral factory mull without the integral charge flag goes on to the
                        ' next tests, which its option cannot match, so it reads no row.
                        sMaterialCost = "Integral Mull"
                        sTime = "EACH"
                    ElseIf bIsIntegralMullReinforced Then
                        ' The reinforced integral mull reads both a per-foot unit row and a flat
                        ' material row under the same subcategory name.
                        sUnitCost = "Integral Mull-Reinforced"
                        sUnitTime = "FOOT"
                        sMaterialCost = "Integral Mull-Reinforced"
                        sTime = "EACH"
                    ElseIf bIsHMull Then
                        sMaterialCost = "H Connector"
                        sUnitCost = "H Connector"
                        sTime = "EACH"
                        sUnitTime = "FOOT"
                    ElseIf bIsExpansionJoint Then
                        ' Expansion joints on factory mulls have a per-foot row only, with no flat
                        ' material row.
                        sUnitCost = "Expansion Joint"
                        sUnitTime = "FOOT"
                    ElseIf bIsStructuralMull Then
                        sMaterialCost = "Structural Mull"
                        sUnitCost = "Structural Mull"
                        sTime = "EACH"
                        sUnitTime = "FOOT"
                    ElseIf bIsFlushMullNoCorner Then
                        sMaterialCost = "Flush Mull"
                        sUnitCost = "Flush Mull"
                        sTime = "EACH"
                        sUnitTime = "FOOT"
                    ElseIf bIsV707Mull Then
                        sMaterialCost = "V707 Mull"
                        sUnitCost = "V707 Mull"
                        sTime = "EACH"
                        sUnitTime = "FOOT"
                    End If

                    ' Exofol charges are considered only for factory mulls that already have a
                    ' material or unit row. They switch the unit time to FOOT.
                    If Not sMaterialCost = "-" Or Not sUnitCost = "-" Then
                        ' Exterior colour on any side, top, bottom, left or right, sets the Exofol
                        ' row.
                        If bIsTopExtColorMull Or bIsBottomExtColorMull Or bIsLeftExtColorMull Or bIsRightExtColorMull Then
                            sExofol = "Exofol"
                            sUnitTime = "FOOT"
                        End If

                        ' Interior colour sets sLabor, which leads to the interior Exofol read
                        ' below.
                        If bIsTopIntColorMull Or bIsBottomIntColorMull Or bIsLeftIntColorMull Or bIsRightIntColorMull Then
                            sLabor = "Exofol"
                            sUnitTime = "FOOT"
                        End If
                    End If
                ElseIf bIsFieldMull Then
                    sMaterial = "Field Mull"
                    ' FSC field mulls skip the standard rows and this first Exofol check. Their
                    ' row names are set in the FSC block further down.
                    If Not (bIsFSCSlidingDoor Or bIsFSCSlidingDoorTransom) Then
                        ' Field mulls have no flat material rows; every field row here is per
                        ' foot.
                        If bIsHMull Then
                            sUnitCost = "H Connector"
                            sUnitTime = "FOOT"
                        ElseIf bIsExpansionJoint Then
                            sUnitCost = "Expansion Joint"
                            sUnitTime = "FOOT"
                        ElseIf bIsStructuralMull Then
                            sUnitCost = "Structural Mull"
                            sUnitTime = "FOOT"
                        ElseIf bIsFlushMullNoCorner Then
                            sUnitCost = "Flush Mull"
                            sUnitTime = "FOOT"
                        ElseIf bIsV707Mull Then
                            sUnitCost = "V707 Mull"
                            sUnitTime = "FOOT"
                        End If

                        If bIsTopExtColorMull Or bIsBottomExtColorMull Or bIsLeftExtColorMull Or bIsRightExtColorMull Then
                            sExofol = "Exofol"
                            sUnitTime = "FOOT"
                        End If

                        If bIsTopIntColorMull Or bIsBottomIntColorMull Or bIsLeftIntColorMull Or bIsRightIntColorMull Then
                            sLabor = "Exofol"
                            sUnitTime = "FOOT"
                        End If
                    End If

                    ' For FSC units the last colour flag set wins: base colour, then film on both
                    ' faces, then exterior film only.
                    If bIsFSCSlidingDoor Or bIsFSCSlidingDoorTransom Then
                        If bIsFSCSlidingDoorColorMull Then
                            sUnitCost = "FSC Base Color Mull"
                        End If
                        If bIsFilmColorMull Then
                            sUnitCost = "FSC Ext-Int Color Mull"
                        End If
                        If bIsExtColorMull Then
                            sUnitCost = "FSC Ext-Base Color Mull"
                        End If
                        ' Unit time becomes FOOT even when no FSC colour flag was set and
                        ' sUnitCost still holds the dash.
                        sUnitTime = "FOOT"
                    End If

                    ' An FSC row gets no separate Exofol charge.
                    If Not sUnitCost.Contains("FSC") Then
                        If bIsTopExtColorMull Or bIsBottomExtColorMull Or bIsLeftExtColorMull Or bIsRightExtColorMull Then
                            sExofol = "Exofol"
                            sUnitTime = "FOOT"
                        End If

                        If bIsTopIntColorMull Or bIsBottomIntColorMull Or bIsLeftIntColorMull Or bIsRightIntColorMull Then
                            sLabor = "Exofol"
                            sUnitTime = "FOOT"
                        End If
                    End If
                End If
                ' The EACH material row is a flat charge and is not scaled by length.
                If Not sMaterialCost = "-" Then
                    sSubCategory = sMaterialCost
                    ' The flat row is keyed by material, subcategory and the EACH time. For
                    ' example, a factory Structural Mull reads Factory Mull, Structural Mull,
                    ' EACH.
                    lSectionCost = oCommon.LookupPricingAttr(sMaterial, "602", sSubCategory, sTime, iPriceBookID)
                End If
                If Not sUnitCost = "-" Then
                    sSubCategory = sUnitCost
                    ' The per-foot row uses the unit time, which the Exofol checks may already
                    ' have set to FOOT.
                    lItemCost = oCommon.LookupPricingAttr(sMaterial, "602", sSubCategory, sUnitTime, iPriceBookID)
                    ' FSC rows use length plus 0.042, e.g. 8 ft gives 8.042. Other rows use the
                    ' plain length.
                    If sUnitCost.Contains("FSC") Then
                        lItemCost = lItemCost * (lTotalLength + 0.042)
                    Else
                        ' Example: a per-foot H Connector row of 4 over 6.5 ft gives 26.
                        lItemCost = lItemCost * lTotalLength
                    End If

                End If
                ' sSubCategory still holds the unit-cost subcategory set just above, so this test
                ' depends on that block running first. Only a field Flush Mull reads a price here.
                ' Any other mull only has its subcategory set to Exofol, and a price is read for
                ' it only in the interior block below.
                If sExofol = "Exofol" Then
                    If Not (sMaterial = "Field Mull" And sSubCategory = "Flush Mull") Then
                        sSubCategory = sExofol
                    ElseIf (sMaterial = "Field Mull" And sSubCategory = "Flush Mull") Then
                        sSubCategory = "Flush Mull Exofol"
                        ' Example: a field flush mull 8 ft long with a Flush Mull Exofol rate of
                        ' 2.5 gives 20.
                        sFlushMullExofol = oCommon.LookupPricingAttr(sMaterial, "602", sSubCategory, sUnitTime, iPriceBookID)
                        sFlushMullExofol = sFlushMullExofol * lTotalLength
                    End If


                End If
                ' If the exterior block already renamed the subcategory to Flush Mull Exofol, this
                ' test no longer sees Flush Mull and switches to plain Exofol. A field flush mull
                ' with both faces coloured therefore reads the Exofol row here.
                If sLabor = "Exofol" Then
                    If Not (sMaterial = "Field Mull" And sSubCategory = "Flush Mull") Then
                        sSubCategory = sLabor
                    ElseIf (sMaterial = "Field Mull" And sSubCategory = "Flush Mull") Then
                        sSubCategory = "Flush Mull Exofol"
                    End If
                    ' The interior read uses the current subcategory, Exofol or Flush Mull Exofol
                    ' as set just above, together with the FOOT unit time.
                    sMaterialExofol = oCommon.LookupPricingAttr(sMaterial, "602", sSubCategory, sUnitTime, iPriceBookID)
                    sMaterialExofol = sMaterialExofol * lTotalLength
                End If

                ' Sum of the flat material charge, the per-foot unit charge and the two Exofol
                ' charges; each is 0 when not looked up.
                lMulls = lSectionCost + lItemCost + sFlushMullExofol + sMaterialExofol
            End If
        End If

        ' For integral 4500 mulls, the full total is kept when the integral charge check matched.
        ' Otherwise only the Exofol charges remain, or 0 when no unit has a film colour.
        If bIs4500 Then
            ' Only integral 4500 mulls are revisited. Other 4500 mulls keep the sum of their table
            ' 602 reads.
            If bIsIntegralMull Then
                If bIsFilmColorMullNoneSideBase And bIsCustomWindow And bIsSpecialColorMull And bIsCasementIntColorMullCheck Or bIs4500IntegralColorMull Then
                    lMulls = lMulls
                ElseIf bIsBottomExtColorMull Or bIsTopExtColorMull Or bIsLeftExtColorMull Or bIsRightExtColorMull Or (bIsBottomIntColorMull Or bIsTopIntColorMull Or bIsLeftIntColorMull Or bIsRightIntColorMull) Then
                    ' When any unit has an exterior or interior film colour, only the two Exofol
                    ' amounts remain, and the flat and per-foot rows are dropped.
                    lMulls = sFlushMullExofol + sMaterialExofol
                ElseIf bIsBottomExtColorMull Or bIsTopExtColorMull Or bIsLeftExtColorMull Or bIsRightExtColorMull Then
                    lMulls = sFlushMullExofol
                ElseIf bIsBottomIntColorMull Or bIsTopIntColorMull Or bIsLeftIntColorMull Or bIsRightIntColorMull Then
                    lMulls = sMaterialExofol
                Else
                    lMulls = 0
                End If
            End If
        End If

        ' Mull kit answers can zero parts of the price. This runs before the total is assembled,
        ' so those zeros carry through.
        If bIsMullKit Then
            Dim bShowMullKit As Boolean = False
            Dim bShowSteelStiffener As Boolean = False
            Dim bShowSteelHardware As Boolean = False
            Dim bShowMullCasing As Boolean = False

            ' QuestionsForSelectedOption finds the question by its text on the selected option.
            ' Each of the four questions below is checked in the same way.
            Dim oMullKitOption As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Include Mull Kit For This Mull")
            ' A question counts only when it exists, is visible, has an answer and that answer is
            ' visible. Otherwise its part is treated as not included.
            If Not oMullKitOption Is Nothing AndAlso oMullKitOption.Visible AndAlso Not oMullKitOption.CurrentAnswer Is Nothing AndAlso oMullKitOption.CurrentAnswer.Visible Then
                If (oMullKitOption.CurrentAnswerBackendName = "Specify") Then
                    bShowMullKit = True
                End If
            End If


            ' need to determine if the steel stiffener is directed to be installed.
            Dim oSteelStiffenerOption As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Include Steel Stiffener")
            If Not oSteelStiffenerOption Is Nothing AndAlso oSteelStiffenerOption.Visible AndAlso Not oSteelStiffenerOption.CurrentAnswer Is Nothing AndAlso oSteelStiffenerOption.CurrentAnswer.Visible Then
                ' Only the exact answer Yes counts. Any other backend name leaves that part
                ' excluded.
                If (oSteelStiffenerOption.CurrentAnswerBackendName = "Yes") Then
                    bShowSteelStiffener = True
                End If
            End If

            ' need to determine if the steel stiffener hardware is directed to be installed.
            Dim oSteelHardwareOption As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Include Steel Stiffener Hardware")
            If Not oSteelHardwareOption Is Nothing AndAlso oSteelHardwareOption.Visible AndAlso Not oSteelHardwareOption.CurrentAnswer Is Nothing AndAlso oSteelHardwareOption.CurrentAnswer.Visible Then
                If (oSteelHardwareOption.CurrentAnswerBackendName = "Yes") Then
                    bShowSteelHardware = True
                End If
            End If

            ' need to determine if the mull casing is directed to be installed.
            Dim oMullCasingOption As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Include Mull Casing/Cover")
            If Not oMullCasingOption Is Nothing AndAlso oMullCasingOption.Visible AndAlso Not oMullCasingOption.CurrentAnswer Is Nothing AndAlso oMullCasingOption.CurrentAnswer.Visible Then
                If (oMullCasingOption.CurrentAnswerBackendName = "Yes") Then
                    bShowMullCasing = True
                End If
            End If

            ' Without the stiffener answer, both steel amounts are cleared even when they were
            ' computed above.
            If bShowSteelStiffener = False Then
                lSteelStiffenerHDWare = 0
                lSteelStiffeners = 0
            End If

            ' Hardware is charged on its own only when the stiffener is not included and the pass
            ' direction matches the mull's orientation.
            If bShowSteelHardware And Not bShowSteelStiffener AndAlso (strWhichWay = "Vertical" And oMull.MullOrientation = MullOrientations.Vertical Or
                                                            strWhichWay = "Horizontal" And oMull.MullOrientation = MullOrientations.Horizontal) Then
                ' The hardware row is a flat amount and is not scaled by length.
                lSteelStiffenerHDWare = oCommon.LookupPricingAttr("Steel Hardware", "353", "-", "-", iPriceBookID)
            End If

            ' Without a casing, the type price and unit cost are both cleared, which removes the
            ' standard and spread charges below.
            If bShowMullCasing = False Then
                ' With no casing, a non-vinyl standard mull totals 0 in the assembly below, and a
                ' steel stiffener keeps only its hardware and steel amounts.
                pricing_mullType = 0
                lUnitCost = 0
            End If
        End If

        ' Assembly of the total. Vinyl (not 4500, not Forgent): standard or flush non-field mulls
        ' take the type price, and the other listed options take lUnitCost. Non-vinyl: standard
        ' takes the type price; spread adds unit cost; steel stiffener adds unit cost, hardware
        ' and stiffener steel. Any other option keeps lMulls as set earlier, which is 0 outside
        ' the 4500 branch.
        If bIsVinyl And Not bIs4500 And Not bIsForgent Then
            If (bStandardMull Or bIsFlushMull) And Not bIsFieldMull Then
                lMulls = pricing_mullType
            ElseIf bIsSpreadMull Or bIsStructuralMullKit Or bIsReinforcedMull Or bIsFieldMull Then
                ' The vinyl table paths leave their result in lUnitCost, which becomes the total
                ' here.
                lMulls = lUnitCost
            End If
        ElseIf bIsVinyl = False Then
            If bStandardMull Then
                ' Non-vinyl standard mulls are priced by their type row alone.
                lMulls = pricing_mullType
            ElseIf bIsSpreadMull Then
                ' Spread mulls add the series unit cost to the type price.
                lMulls = pricing_mullType + lUnitCost
            ElseIf bIsSteelStiffener Then
                ' Steel stiffeners sum four parts. For example, unit cost 30, hardware 0, steel
                ' 35.8 and type 20 give 85.8.
                lMulls = lUnitCost + lSteelStiffenerHDWare + lSteelStiffeners + pricing_mullType
            End If
        End If

        'This is to make sure there is not an extra charge for forgent flushmull
        If bIsForgent AndAlso (bIsFlushMull And Not IsFirstForgentFlushMull(oCommon, oMull) Or Not bIsHorizontalMullFirst Or bIsNarrowMullPost Or bIsReinforcedHalfMull) Then
            ' And does not short-circuit, so IsFirstForgentFlushMull is called for every Forgent
            ' mull. The total becomes the type price, dropping any unit cost, and the Forgent tier
            ' blocks below may replace it again.
            lMulls = pricing_mullType
        End If

        ' FSC field mulls on a vertical pass take the per-foot type price worked out above.
        If (bIsFSCSlidingDoor Or bIsFSCSlidingDoorTransom) AndAlso bIsFieldMull And strWhichWay = "Vertical" Then
            ' The per-foot FSC type price replaces the earlier total here. On a horizontal pass,
            ' the earlier total stays.
            lMulls = pricing_mullType
        End If
        ' Ultra and VistaLuxe corner mulls replace everything before with the type price plus a
        ' corner charge. Any angle other than exactly 90 is charged, including a 0 left when no
        ' angle was read.
        If (sWindowModel = "Ultra Series" Or sWindowModel = "VistaLuxe Collection") And (bIsLeftBoxedCornerMull Or bIsLeftBoxedCornerPost Or bIsLeftMiteredCornerMullDown Or bIsLeftMiteredCornerMullWithPost) Then
            ' Angles are compared exactly as Single values, so 89.9 or 90.1 is charged.
            If dGetCornerAngle <> 90 Then
                lCornerAngleCost = oCommon.LookupPricingAttr("CornerAngle", "305", "-", "-", iPriceBookID)
            End If
            ' The corner total replaces every earlier amount, including any spread or steel cost.
            lMulls = pricing_mullType + lCornerAngleCost
        End If

        ' Vivante replaces the total. The base row comes from 1672, plus length in feet × Mull
        ' Casing rate × interior finish multiplier. The whole amount is then multiplied by the
        ' Mulls Cost Multiplier and rounded to a 1.0 step. Example: base 40 and a 60-inch width (5
        ' ft), casing 3, finish 1.1 give 40 + 16.5 = 56.5, and × 1.2 gives 67.8 before rounding.
        ' Options other than standard, spread, steel or reinforced keep the earlier lMulls as
        ' their base.
        If bIsVivante = True Then
            ' This multiplier applies to the whole Vivante amount, base row and casing term
            ' together.
            Dim lmultiplier As Single = oCommon.LookupPricingAttr("Mulls Cost Multiplier", "1667", "-", "-", iPriceBookID)

            If bStandardMull Or bIsSpreadMull Then
                ' Standard and spread options share the Standard Mull base row, and earlier unit
                ' cost or steel amounts are not added.
                lMulls = oCommon.LookupPricingAttr("Standard Mull", "1672", "-", "-", iPriceBookID)
            ElseIf bIsSteelStiffener Or bIsReinforcedMull Then
                ' Steel stiffener and reinforced options use the Impact base row.
                lMulls = oCommon.LookupPricingAttr("Impact", "1672", "-", "-", iPriceBookID)
            End If

            ' Both values are converted to feet, e.g. 60 becomes 5. A horizontal pass uses the
            ' width and a vertical pass the height.
            Dim dLength As Single = oMull.Width / 12
            ' dLength holds the width in feet and dblWidth the height in feet.
            Dim dblWidth As Single = oMull.Height / 12

            If strWhichWay = "Horizontal" Then
                lMulls = lMulls + dLength * oCommon.LookupPricingAttr("Mull Casing", "1672", "-", "-", iPriceBookID) * pricing_multiplier_group1665
            End If
            If strWhichWay = "Vertical" Then
                lMulls = lMulls + dblWidth * oCommon.LookupPricingAttr("Mull Casing", "1672", "-", "-", iPriceBookID) * pricing_multiplier_group1665
            End If
            ' Rounding happens after the multiplier, so the casing term is never rounded on its
            ' own.
            lMulls = SharedLibrary.MathHelpers.Round(lMulls * lmultiplier, 1.0F, GeneralMath.RoundDirection.AwayFromZero)
        End If

        ' Forgent impact mulls (Impact and V707) are priced by size tier from table 305. They use
        ' the raw width or height, the same units the rest of the method divides by 12 to get
        ' feet. Tiers are 6 wide from 12 up to 120, e.g. 40 falls in the tier that reads the 42
        ' row. Anything above 120 matches no tier and keeps the earlier lMulls.
        If bIsForgent And bIsImpact Then
            ' The tiers compare raw dimensions against 12 to 120 in steps of 6. For example, a
            ' width of exactly 18 reads the 18 row, 18.5 reads the 24 row, and 0 or a negative
            ' value reads the 12 row.
            Dim lWidth As Single = oMull.Width
            Dim lHeight As Single = oMull.Height
            ' Field and factory tiers are separate Ifs, but a mull cannot be both, because both
            ' flags come from MullType.
            If bIsFieldMull And strWhichWay = "Horizontal" Then
                ' With neither Glastra flag set, no tier runs and lMulls keeps its earlier value.
                If bIsGlastra Then
                    If lWidth <= 12 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "12", iPriceBookID)
                    ElseIf lWidth > 12 And lWidth <= 18 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "18", iPriceBookID)
                    ElseIf lWidth > 18 And lWidth <= 24 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "24", iPriceBookID)
                    ElseIf lWidth > 24 And lWidth <= 30 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "30", iPriceBookID)
                    ElseIf lWidth > 30 And lWidth <= 36 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "36", iPriceBookID)
                    ElseIf lWidth > 36 And lWidth <= 42 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "42", iPriceBookID)
                    ElseIf lWidth > 42 And lWidth <= 48 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "48", iPriceBookID)
                    ElseIf lWidth > 48 And lWidth <= 54 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "54", iPriceBookID)
                    ElseIf lWidth > 54 And lWidth <= 60 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "60", iPriceBookID)
                    ElseIf lWidth > 60 And lWidth <= 66 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "66", iPriceBookID)
                    ElseIf lWidth > 66 And lWidth <= 72 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "72", iPriceBookID)
                    ElseIf lWidth > 72 And lWidth <= 78 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "78", iPriceBookID)
                    ElseIf lWidth > 78 And lWidth <= 84 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "84", iPriceBookID)
                    ElseIf lWidth > 84 And lWidth <= 90 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "90", iPriceBookID)
                    ElseIf lWidth > 90 And lWidth <= 96 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "96", iPriceBookID)
                    ElseIf lWidth > 96 And lWidth <= 102 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "102", iPriceBookID)
                    ElseIf lWidth > 102 And lWidth <= 108 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "108", iPriceBookID)
                    ElseIf lWidth > 108 And lWidth <= 114 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "114", iPriceBookID)
                    ElseIf lWidth > 114 And lWidth <= 120 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "120", iPriceBookID)
                    End If
                End If
                ' When both Glastra flags are set, the GlastraWood lookup runs second and wins.
                If bIsGlastraWood Then
                    If lWidth <= 12 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "12", iPriceBookID)
                    ElseIf lWidth > 12 And lWidth <= 18 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "18", iPriceBookID)
                    ElseIf lWidth > 18 And lWidth <= 24 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "24", iPriceBookID)
                    ElseIf lWidth > 24 And lWidth <= 30 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "30", iPriceBookID)
                    ElseIf lWidth > 30 And lWidth <= 36 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "36", iPriceBookID)
                    ElseIf lWidth > 36 And lWidth <= 42 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "42", iPriceBookID)
                    ElseIf lWidth > 42 And lWidth <= 48 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "48", iPriceBookID)
                    ElseIf lWidth > 48 And lWidth <= 54 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "54", iPriceBookID)
                    ElseIf lWidth > 54 And lWidth <= 60 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "60", iPriceBookID)
                    ElseIf lWidth > 60 And lWidth <= 66 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "66", iPriceBookID)
                    ElseIf lWidth > 66 And lWidth <= 72 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "72", iPriceBookID)
                    ElseIf lWidth > 72 And lWidth <= 78 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "78", iPriceBookID)
                    ElseIf lWidth > 78 And lWidth <= 84 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "84", iPriceBookID)
                    ElseIf lWidth > 84 And lWidth <= 90 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "90", iPriceBookID)
                    ElseIf lWidth > 90 And lWidth <= 96 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "96", iPriceBookID)
                    ElseIf lWidth > 96 And lWidth <= 102 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "102", iPriceBookID)
                    ElseIf lWidth > 102 And lWidth <= 108 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "108", iPriceBookID)
                    ElseIf lWidth > 108 And lWidth <= 114 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "114", iPriceBookID)
                    ElseIf lWidth > 114 And lWidth <= 120 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "120", iPriceBookID)
                    End If
                End If
            End If
            ' The vertical pass uses the height with the same tiers.
            If bIsFieldMull And strWhichWay = "Vertical" Then
                If bIsGlastra Then
                    ' Height tiers work the same way: for example, a 60-inch mull reads the 60 row
                    ' and a 61-inch mull reads the 66 row.
                    If lHeight <= 12 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "12", iPriceBookID)
                    ElseIf lHeight > 12 And lHeight <= 18 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "18", iPriceBookID)
                    ElseIf lHeight > 18 And lHeight <= 24 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "24", iPriceBookID)
                    ElseIf lHeight > 24 And lHeight <= 30 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "30", iPriceBookID)
                    ElseIf lHeight > 30 And lHeight <= 36 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "36", iPriceBookID)
                    ElseIf lHeight > 36 And lHeight <= 42 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "42", iPriceBookID)
                    ElseIf lHeight > 42 And lHeight <= 48 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "48", iPriceBookID)
                    ElseIf lHeight > 48 And lHeight <= 54 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "54", iPriceBookID)
                    ElseIf lHeight > 54 And lHeight <= 60 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "60", iPriceBookID)
                    ElseIf lHeight > 60 And lHeight <= 66 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "66", iPriceBookID)
                    ElseIf lHeight > 66 And lHeight <= 72 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "72", iPriceBookID)
                    ElseIf lHeight > 72 And lHeight <= 78 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "78", iPriceBookID)
                    ElseIf lHeight > 78 And lHeight <= 84 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "84", iPriceBookID)
                    ElseIf lHeight > 84 And lHeight <= 90 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "90", iPriceBookID)
                    ElseIf lHeight > 90 And lHeight <= 96 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "96", iPriceBookID)
                    ElseIf lHeight > 96 And lHeight <= 102 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "102", iPriceBookID)
                    ElseIf lHeight > 102 And lHeight <= 108 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "108", iPriceBookID)
                    ElseIf lHeight > 108 And lHeight <= 114 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "114", iPriceBookID)
                    ElseIf lHeight > 114 And lHeight <= 120 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Field", "120", iPriceBookID)
                    End If
                End If
                If bIsGlastraWood Then
                    If lHeight <= 12 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "12", iPriceBookID)
                    ElseIf lHeight > 12 And lHeight <= 18 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "18", iPriceBookID)
                    ElseIf lHeight > 18 And lHeight <= 24 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "24", iPriceBookID)
                    ElseIf lHeight > 24 And lHeight <= 30 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "30", iPriceBookID)
                    ElseIf lHeight > 30 And lHeight <= 36 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "36", iPriceBookID)
                    ElseIf lHeight > 36 And lHeight <= 42 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "42", iPriceBookID)
                    ElseIf lHeight > 42 And lHeight <= 48 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "48", iPriceBookID)
                    ElseIf lHeight > 48 And lHeight <= 54 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "54", iPriceBookID)
                    ElseIf lHeight > 54 And lHeight <= 60 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "60", iPriceBookID)
                    ElseIf lHeight > 60 And lHeight <= 66 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "66", iPriceBookID)
                    ElseIf lHeight > 66 And lHeight <= 72 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "72", iPriceBookID)
                    ElseIf lHeight > 72 And lHeight <= 78 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "78", iPriceBookID)
                    ElseIf lHeight > 78 And lHeight <= 84 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "84", iPriceBookID)
                    ElseIf lHeight > 84 And lHeight <= 90 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "90", iPriceBookID)
                    ElseIf lHeight > 90 And lHeight <= 96 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "96", iPriceBookID)
                    ElseIf lHeight > 96 And lHeight <= 102 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "102", iPriceBookID)
                    ElseIf lHeight > 102 And lHeight <= 108 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "108", iPriceBookID)
                    ElseIf lHeight > 108 And lHeight <= 114 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "114", iPriceBookID)
                    ElseIf lHeight > 114 And lHeight <= 120 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Field", "120", iPriceBookID)
                    End If
                End If
            End If
            ' lFactoryMulls stays 0 for field mulls and whenever some unit is not a plain window.
            Dim lFactoryMulls As Single = 0
            ' Factory tiers mirror the field ones but read the Factory rows.
            If bIsFactoryMull And strWhichWay = "Horizontal" Then
                ' Factory rows use the same tier edges as the field rows.
                If bIsGlastra Then
                    If lWidth <= 12 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "12", iPriceBookID)
                    ElseIf lWidth > 12 And lWidth <= 18 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "18", iPriceBookID)
                    ElseIf lWidth > 18 And lWidth <= 24 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "24", iPriceBookID)
                    ElseIf lWidth > 24 And lWidth <= 30 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "30", iPriceBookID)
                    ElseIf lWidth > 30 And lWidth <= 36 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "36", iPriceBookID)
                    ElseIf lWidth > 36 And lWidth <= 42 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "42", iPriceBookID)
                    ElseIf lWidth > 42 And lWidth <= 48 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "48", iPriceBookID)
                    ElseIf lWidth > 48 And lWidth <= 54 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "54", iPriceBookID)
                    ElseIf lWidth > 54 And lWidth <= 60 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "60", iPriceBookID)
                    ElseIf lWidth > 60 And lWidth <= 66 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "66", iPriceBookID)
                    ElseIf lWidth > 66 And lWidth <= 72 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "72", iPriceBookID)
                    ElseIf lWidth > 72 And lWidth <= 78 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "78", iPriceBookID)
                    ElseIf lWidth > 78 And lWidth <= 84 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "84", iPriceBookID)
                    ElseIf lWidth > 84 And lWidth <= 90 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "90", iPriceBookID)
                    ElseIf lWidth > 90 And lWidth <= 96 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "96", iPriceBookID)
                    ElseIf lWidth > 96 And lWidth <= 102 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "102", iPriceBookID)
                    ElseIf lWidth > 102 And lWidth <= 108 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "108", iPriceBookID)
                    ElseIf lWidth > 108 And lWidth <= 114 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "114", iPriceBookID)
                    ElseIf lWidth > 114 And lWidth <= 120 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "120", iPriceBookID)
                    End If
                End If
                If bIsGlastraWood Then
                    If lWidth <= 12 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "12", iPriceBookID)
                    ElseIf lWidth > 12 And lWidth <= 18 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "18", iPriceBookID)
                    ElseIf lWidth > 18 And lWidth <= 24 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "24", iPriceBookID)
                    ElseIf lWidth > 24 And lWidth <= 30 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "30", iPriceBookID)
                    ElseIf lWidth > 30 And lWidth <= 36 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "36", iPriceBookID)
                    ElseIf lWidth > 36 And lWidth <= 42 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "42", iPriceBookID)
                    ElseIf lWidth > 42 And lWidth <= 48 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "48", iPriceBookID)
                    ElseIf lWidth > 48 And lWidth <= 54 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "54", iPriceBookID)
                    ElseIf lWidth > 54 And lWidth <= 60 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "60", iPriceBookID)
                    ElseIf lWidth > 60 And lWidth <= 66 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "66", iPriceBookID)
                    ElseIf lWidth > 66 And lWidth <= 72 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "72", iPriceBookID)
                    ElseIf lWidth > 72 And lWidth <= 78 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "78", iPriceBookID)
                    ElseIf lWidth > 78 And lWidth <= 84 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "84", iPriceBookID)
                    ElseIf lWidth > 84 And lWidth <= 90 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "90", iPriceBookID)
                    ElseIf lWidth > 90 And lWidth <= 96 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "96", iPriceBookID)
                    ElseIf lWidth > 96 And lWidth <= 102 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "102", iPriceBookID)
                    ElseIf lWidth > 102 And lWidth <= 108 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "108", iPriceBookID)
                    ElseIf lWidth > 108 And lWidth <= 114 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "114", iPriceBookID)
                    ElseIf lWidth > 114 And lWidth <= 120 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "120", iPriceBookID)
                    End If
                End If
                ' Rows A (up to 72) and B (above 72) are a further charge, only when every unit is
                ' a plain window.
                If bIsHorizontalMullFirst Then
                    ' Example: a width of exactly 72 reads row A, and 72.5 reads row B.
                    If lWidth <= 72 Then
                        lFactoryMulls = oCommon.LookupPricingAttr("ForgentMullCharge", "305", "A", "-", iPriceBookID)
                    ElseIf lWidth > 72 Then
                        lFactoryMulls = oCommon.LookupPricingAttr("ForgentMullCharge", "305", "B", "-", iPriceBookID)
                    End If
                End If
            End If
            If bIsFactoryMull And strWhichWay = "Vertical" Then
                If bIsGlastra Then
                    If lHeight <= 12 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "12", iPriceBookID)
                    ElseIf lHeight > 12 And lHeight <= 18 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "18", iPriceBookID)
                    ElseIf lHeight > 18 And lHeight <= 24 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "24", iPriceBookID)
                    ElseIf lHeight > 24 And lHeight <= 30 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "30", iPriceBookID)
                    ElseIf lHeight > 30 And lHeight <= 36 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "36", iPriceBookID)
                    ElseIf lHeight > 36 And lHeight <= 42 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "42", iPriceBookID)
                    ElseIf lHeight > 42 And lHeight <= 48 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "48", iPriceBookID)
                    ElseIf lHeight > 48 And lHeight <= 54 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "54", iPriceBookID)
                    ElseIf lHeight > 54 And lHeight <= 60 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "60", iPriceBookID)
                    ElseIf lHeight > 60 And lHeight <= 66 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "66", iPriceBookID)
                    ElseIf lHeight > 66 And lHeight <= 72 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "72", iPriceBookID)
                    ElseIf lHeight > 72 And lHeight <= 78 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "78", iPriceBookID)
                    ElseIf lHeight > 78 And lHeight <= 84 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "84", iPriceBookID)
                    ElseIf lHeight > 84 And lHeight <= 90 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "90", iPriceBookID)
                    ElseIf lHeight > 90 And lHeight <= 96 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "96", iPriceBookID)
                    ElseIf lHeight > 96 And lHeight <= 102 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "102", iPriceBookID)
                    ElseIf lHeight > 102 And lHeight <= 108 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "108", iPriceBookID)
                    ElseIf lHeight > 108 And lHeight <= 114 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "114", iPriceBookID)
                    ElseIf lHeight > 114 And lHeight <= 120 Then
                        lMulls = oCommon.LookupPricingAttr("Glastra", "305", "Factory", "120", iPriceBookID)
                    End If
                End If
                If bIsGlastraWood Then
                    If lHeight <= 12 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "12", iPriceBookID)
                    ElseIf lHeight > 12 And lHeight <= 18 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "18", iPriceBookID)
                    ElseIf lHeight > 18 And lHeight <= 24 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "24", iPriceBookID)
                    ElseIf lHeight > 24 And lHeight <= 30 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "30", iPriceBookID)
                    ElseIf lHeight > 30 And lHeight <= 36 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "36", iPriceBookID)
                    ElseIf lHeight > 36 And lHeight <= 42 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "42", iPriceBookID)
                    ElseIf lHeight > 42 And lHeight <= 48 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "48", iPriceBookID)
                    ElseIf lHeight > 48 And lHeight <= 54 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "54", iPriceBookID)
                    ElseIf lHeight > 54 And lHeight <= 60 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "60", iPriceBookID)
                    ElseIf lHeight > 60 And lHeight <= 66 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "66", iPriceBookID)
                    ElseIf lHeight > 66 And lHeight <= 72 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "72", iPriceBookID)
                    ElseIf lHeight > 72 And lHeight <= 78 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "78", iPriceBookID)
                    ElseIf lHeight > 78 And lHeight <= 84 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "84", iPriceBookID)
                    ElseIf lHeight > 84 And lHeight <= 90 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "90", iPriceBookID)
                    ElseIf lHeight > 90 And lHeight <= 96 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "96", iPriceBookID)
                    ElseIf lHeight > 96 And lHeight <= 102 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "102", iPriceBookID)
                    ElseIf lHeight > 102 And lHeight <= 108 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "108", iPriceBookID)
                    ElseIf lHeight > 108 And lHeight <= 114 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "114", iPriceBookID)
                    ElseIf lHeight > 114 And lHeight <= 120 Then
                        lMulls = oCommon.LookupPricingAttr("GlastraWood", "305", "Factory", "120", iPriceBookID)
                    End If
                End If
                ' The vertical pass picks A or B by height.
                If bIsHorizontalMullFirst Then
                    If lHeight <= 72 Then
                        lFactoryMulls = oCommon.LookupPricingAttr("ForgentMullCharge", "305", "A", "-", iPriceBookID)
                    ElseIf lHeight > 72 Then
                        lFactoryMulls = oCommon.LookupPricingAttr("ForgentMullCharge", "305", "B", "-", iPriceBookID)
                    End If
                End If
            End If
            ' ForgentImpact multiplies only when some unit is not a plain window. In that case
            ' lFactoryMulls is still 0, so the multiplier never scales the A/B charge.
            If Not bIsHorizontalMullFirst Then
                ' Because this multiplies lMulls, an impact mull that matched no tier has its
                ' earlier total scaled instead of a tier price.
                lMulls = lMulls * oCommon.LookupPricingAttr("ForgentImpact", "305", "-", "-", iPriceBookID)
            End If

            ' The A/B charge is added before rounding to a 1.0 step.
            lMulls = lMulls + lFactoryMulls
            ' The spread-without-filler factor needs a different option from Impact or V707, so
            ' this rounded value is the final price for Forgent impact mulls.
            lMulls = SharedLibrary.MathHelpers.Round(lMulls, 1.0F, GeneralMath.RoundDirection.AwayFromZero)

        ElseIf bIsForgent And bIsReinforcedHalfMull Then
            ' Forgent mulls with bIsReinforcedHalfMull use the raw width and height, with tiers up
            ' to 168, beyond the 120 limit of the impact tiers.
            Dim dblMullWidth As Single = oMull.Width
            Dim dblMullHeight As Single = oMull.Height
            ' lReinforcedMullCharge stays 0 when every unit is a plain window.
            Dim lReinforcedMullCharge As Single = 0
            If strWhichWay = "Horizontal" Then
                If bIsGlastra Then
                    If dblMullWidth <= 12 Then
                        ' These rows use a dash as the first key, unlike the impact rows keyed
                        ' Field or Factory, so factory and field mulls read the same rows.
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "12", iPriceBookID)
                    ElseIf dblMullWidth > 12 And dblMullWidth <= 18 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "18", iPriceBookID)
                    ElseIf dblMullWidth > 18 And dblMullWidth <= 24 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "24", iPriceBookID)
                    ElseIf dblMullWidth > 24 And dblMullWidth <= 30 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "30", iPriceBookID)
                    ElseIf dblMullWidth > 30 And dblMullWidth <= 36 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "36", iPriceBookID)
                    ElseIf dblMullWidth > 36 And dblMullWidth <= 42 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "42", iPriceBookID)
                    ElseIf dblMullWidth > 42 And dblMullWidth <= 48 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "48", iPriceBookID)
                    ElseIf dblMullWidth > 48 And dblMullWidth <= 54 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "54", iPriceBookID)
                    ElseIf dblMullWidth > 54 And dblMullWidth <= 60 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "60", iPriceBookID)
                    ElseIf dblMullWidth > 60 And dblMullWidth <= 66 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "66", iPriceBookID)
                    ElseIf dblMullWidth > 66 And dblMullWidth <= 72 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "72", iPriceBookID)
                    ElseIf dblMullWidth > 72 And dblMullWidth <= 78 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "78", iPriceBookID)
                    ElseIf dblMullWidth > 78 And dblMullWidth <= 84 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "84", iPriceBookID)
                    ElseIf dblMullWidth > 84 And dblMullWidth <= 90 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "90", iPriceBookID)
                    ElseIf dblMullWidth > 90 And dblMullWidth <= 96 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "96", iPriceBookID)
                    ElseIf dblMullWidth > 96 And dblMullWidth <= 102 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "102", iPriceBookID)
                    ElseIf dblMullWidth > 102 And dblMullWidth <= 108 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "108", iPriceBookID)
                    ElseIf dblMullWidth > 108 And dblMullWidth <= 114 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "114", iPriceBookID)
                    ElseIf dblMullWidth > 114 And dblMullWidth <= 120 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "120", iPriceBookID)
                    ElseIf dblMullWidth > 120 And dblMullWidth <= 126 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "126", iPriceBookID)
                    ElseIf dblMullWidth > 126 And dblMullWidth <= 132 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "132", iPriceBookID)
                    ElseIf dblMullWidth > 132 And dblMullWidth <= 138 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "138", iPriceBookID)
                    ElseIf dblMullWidth > 138 And dblMullWidth <= 144 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "144", iPriceBookID)
                    ElseIf dblMullWidth > 144 And dblMullWidth <= 150 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "150", iPriceBookID)
                    ElseIf dblMullWidth > 150 And dblMullWidth <= 156 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "156", iPriceBookID)
                    ElseIf dblMullWidth > 156 And dblMullWidth <= 162 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "162", iPriceBookID)
                    ElseIf dblMullWidth > 162 And dblMullWidth <= 168 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "168", iPriceBookID)
                    End If
                End If
                If bIsGlastraWood Then
                    If dblMullWidth <= 12 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "12", iPriceBookID)
                    ElseIf dblMullWidth > 12 And dblMullWidth <= 18 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "18", iPriceBookID)
                    ElseIf dblMullWidth > 18 And dblMullWidth <= 24 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "24", iPriceBookID)
                    ElseIf dblMullWidth > 24 And dblMullWidth <= 30 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "30", iPriceBookID)
                    ElseIf dblMullWidth > 30 And dblMullWidth <= 36 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "36", iPriceBookID)
                    ElseIf dblMullWidth > 36 And dblMullWidth <= 42 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "42", iPriceBookID)
                    ElseIf dblMullWidth > 42 And dblMullWidth <= 48 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "48", iPriceBookID)
                    ElseIf dblMullWidth > 48 And dblMullWidth <= 54 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "54", iPriceBookID)
                    ElseIf dblMullWidth > 54 And dblMullWidth <= 60 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "60", iPriceBookID)
                    ElseIf dblMullWidth > 60 And dblMullWidth <= 66 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "66", iPriceBookID)
                    ElseIf dblMullWidth > 66 And dblMullWidth <= 72 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "72", iPriceBookID)
                    ElseIf dblMullWidth > 72 And dblMullWidth <= 78 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "78", iPriceBookID)
                    ElseIf dblMullWidth > 78 And dblMullWidth <= 84 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "84", iPriceBookID)
                    ElseIf dblMullWidth > 84 And dblMullWidth <= 90 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "90", iPriceBookID)
                    ElseIf dblMullWidth > 90 And dblMullWidth <= 96 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "96", iPriceBookID)
                    ElseIf dblMullWidth > 96 And dblMullWidth <= 102 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "102", iPriceBookID)
                    ElseIf dblMullWidth > 102 And dblMullWidth <= 108 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "108", iPriceBookID)
                    ElseIf dblMullWidth > 108 And dblMullWidth <= 114 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "114", iPriceBookID)
                    ElseIf dblMullWidth > 114 And dblMullWidth <= 120 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "120", iPriceBookID)
                    ElseIf dblMullWidth > 120 And dblMullWidth <= 126 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "126", iPriceBookID)
                    ElseIf dblMullWidth > 126 And dblMullWidth <= 132 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "132", iPriceBookID)
                    ElseIf dblMullWidth > 132 And dblMullWidth <= 138 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "138", iPriceBookID)
                    ElseIf dblMullWidth > 138 And dblMullWidth <= 144 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "144", iPriceBookID)
                    ElseIf dblMullWidth > 144 And dblMullWidth <= 150 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "150", iPriceBookID)
                    ElseIf dblMullWidth > 150 And dblMullWidth <= 156 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "156", iPriceBookID)
                    ElseIf dblMullWidth > 156 And dblMullWidth <= 162 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "162", iPriceBookID)
                    ElseIf dblMullWidth > 162 And dblMullWidth <= 168 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "168", iPriceBookID)
                    End If
                End If
                ' Rows C (up to 72) and D (above 72) are read only when some unit is not a plain
                ' window.
                If Not bIsHorizontalMullFirst Then
                    ' Example: a width of 72 reads row C, and 96 reads row D.
                    If dblMullWidth <= 72 Then
                        lReinforcedMullCharge = oCommon.LookupPricingAttr("ForgentMullCharge", "305", "C", "-", iPriceBookID)
                    ElseIf dblMullWidth > 72 Then
                        lReinforcedMullCharge = oCommon.LookupPricingAttr("ForgentMullCharge", "305", "D", "-", iPriceBookID)
                    End If
                End If
            End If
            If strWhichWay = "Vertical" Then
                If bIsGlastra Then
                    If dblMullHeight <= 12 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "12", iPriceBookID)
                    ElseIf dblMullHeight > 12 And dblMullHeight <= 18 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "18", iPriceBookID)
                    ElseIf dblMullHeight > 18 And dblMullHeight <= 24 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "24", iPriceBookID)
                    ElseIf dblMullHeight > 24 And dblMullHeight <= 30 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "30", iPriceBookID)
                    ElseIf dblMullHeight > 30 And dblMullHeight <= 36 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "36", iPriceBookID)
                    ElseIf dblMullHeight > 36 And dblMullHeight <= 42 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "42", iPriceBookID)
                    ElseIf dblMullHeight > 42 And dblMullHeight <= 48 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "48", iPriceBookID)
                    ElseIf dblMullHeight > 48 And dblMullHeight <= 54 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "54", iPriceBookID)
                    ElseIf dblMullHeight > 54 And dblMullHeight <= 60 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "60", iPriceBookID)
                    ElseIf dblMullHeight > 60 And dblMullHeight <= 66 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "66", iPriceBookID)
                    ElseIf dblMullHeight > 66 And dblMullHeight <= 72 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "72", iPriceBookID)
                    ElseIf dblMullHeight > 72 And dblMullHeight <= 78 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "78", iPriceBookID)
                    ElseIf dblMullHeight > 78 And dblMullHeight <= 84 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "84", iPriceBookID)
                    ElseIf dblMullHeight > 84 And dblMullHeight <= 90 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "90", iPriceBookID)
                    ElseIf dblMullHeight > 90 And dblMullHeight <= 96 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "96", iPriceBookID)
                    ElseIf dblMullHeight > 96 And dblMullHeight <= 102 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "102", iPriceBookID)
                    ElseIf dblMullHeight > 102 And dblMullHeight <= 108 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "108", iPriceBookID)
                    ElseIf dblMullHeight > 108 And dblMullHeight <= 114 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "114", iPriceBookID)
                    ElseIf dblMullHeight > 114 And dblMullHeight <= 120 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "120", iPriceBookID)
                    ElseIf dblMullHeight > 120 And dblMullHeight <= 126 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "126", iPriceBookID)
                    ElseIf dblMullHeight > 126 And dblMullHeight <= 132 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "132", iPriceBookID)
                    ElseIf dblMullHeight > 132 And dblMullHeight <= 138 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "138", iPriceBookID)
                    ElseIf dblMullHeight > 138 And dblMullHeight <= 144 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "144", iPriceBookID)
                    ElseIf dblMullHeight > 144 And dblMullHeight <= 150 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "150", iPriceBookID)
                    ElseIf dblMullHeight > 150 And dblMullHeight <= 156 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "156", iPriceBookID)
                    ElseIf dblMullHeight > 156 And dblMullHeight <= 162 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "162", iPriceBookID)
                    ElseIf dblMullHeight > 162 And dblMullHeight <= 168 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastra", "305", "-", "168", iPriceBookID)
                    End If
                End If
                If bIsGlastraWood Then
                    If dblMullHeight <= 12 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "12", iPriceBookID)
                    ElseIf dblMullHeight > 12 And dblMullHeight <= 18 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "18", iPriceBookID)
                    ElseIf dblMullHeight > 18 And dblMullHeight <= 24 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "24", iPriceBookID)
                    ElseIf dblMullHeight > 24 And dblMullHeight <= 30 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "30", iPriceBookID)
                    ElseIf dblMullHeight > 30 And dblMullHeight <= 36 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "36", iPriceBookID)
                    ElseIf dblMullHeight > 36 And dblMullHeight <= 42 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "42", iPriceBookID)
                    ElseIf dblMullHeight > 42 And dblMullHeight <= 48 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "48", iPriceBookID)
                    ElseIf dblMullHeight > 48 And dblMullHeight <= 54 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "54", iPriceBookID)
                    ElseIf dblMullHeight > 54 And dblMullHeight <= 60 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "60", iPriceBookID)
                    ElseIf dblMullHeight > 60 And dblMullHeight <= 66 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "66", iPriceBookID)
                    ElseIf dblMullHeight > 66 And dblMullHeight <= 72 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "72", iPriceBookID)
                    ElseIf dblMullHeight > 72 And dblMullHeight <= 78 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "78", iPriceBookID)
                    ElseIf dblMullHeight > 78 And dblMullHeight <= 84 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "84", iPriceBookID)
                    ElseIf dblMullHeight > 84 And dblMullHeight <= 90 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "90", iPriceBookID)
                    ElseIf dblMullHeight > 90 And dblMullHeight <= 96 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "96", iPriceBookID)
                    ElseIf dblMullHeight > 96 And dblMullHeight <= 102 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "102", iPriceBookID)
                    ElseIf dblMullHeight > 102 And dblMullHeight <= 108 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "108", iPriceBookID)
                    ElseIf dblMullHeight > 108 And dblMullHeight <= 114 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "114", iPriceBookID)
                    ElseIf dblMullHeight > 114 And dblMullHeight <= 120 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "120", iPriceBookID)
                    ElseIf dblMullHeight > 120 And dblMullHeight <= 126 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "126", iPriceBookID)
                    ElseIf dblMullHeight > 126 And dblMullHeight <= 132 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "132", iPriceBookID)
                    ElseIf dblMullHeight > 132 And dblMullHeight <= 138 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "138", iPriceBookID)
                    ElseIf dblMullHeight > 138 And dblMullHeight <= 144 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "144", iPriceBookID)
                    ElseIf dblMullHeight > 144 And dblMullHeight <= 150 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "150", iPriceBookID)
                    ElseIf dblMullHeight > 150 And dblMullHeight <= 156 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "156", iPriceBookID)
                    ElseIf dblMullHeight > 156 And dblMullHeight <= 162 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "162", iPriceBookID)
                    ElseIf dblMullHeight > 162 And dblMullHeight <= 168 Then
                        lMulls = oCommon.LookupPricingAttr("ReinforcedGlastraWood", "305", "-", "168", iPriceBookID)
                    End If
                End If
                ' The vertical pass picks C or D by height.
                If Not bIsHorizontalMullFirst Then
                    If dblMullHeight <= 72 Then
                        lReinforcedMullCharge = oCommon.LookupPricingAttr("ForgentMullCharge", "305", "C", "-", iPriceBookID)
                    ElseIf dblMullHeight > 72 Then
                        lReinforcedMullCharge = oCommon.LookupPricingAttr("ForgentMullCharge", "305", "D", "-", iPriceBookID)
                    End If
                End If
                ' On a vertical pass, the C or D charge is added and the sum is rounded to a 1.0
                ' step.
                lMulls = lMulls + lReinforcedMullCharge
                lMulls = SharedLibrary.MathHelpers.Round(lMulls, 1.0F, GeneralMath.RoundDirection.AwayFromZero)
            End If
        End If

        ' Spread Mull w/o Filler scales the final figure by a factor from table 41. This comes
        ' after every override, including the Vivante and Forgent rounding, and the result is not
        ' rounded again.
        If oMull.SelectedMullOption IsNot Nothing AndAlso oMull.SelectedMullOption.BackendName = "Spread Mull w/o Filler" Then
            ' The factor row is read with both dimension keys set to 0, so it is a single value
            ' for each price book.
            Dim lDividend As Single = DataAccess.LookupPricingDim("SpreadMullNoFiller", "41", 0, 0, rc, iPriceBookID)
            ' Example: a factor of 0.9 on a total of 120 gives 108.
            lMulls = lMulls * lDividend
        End If
        ' Returns 0 when no branch priced the mull, for example on a pass whose direction does not
        ' match the mull's orientation.
        Return lMulls
    End Function
#End Region
End Class
