' Chooses the extension-jamb settings and adapter settings for one wrapping segment of a window
' group, and can append filler entries for stepped frames. It first scans the window list for
' stacked mulls inside the list and for mulls that lead to outside windows. It then gathers the
' windows that share the segment, both from stored overlapping segments and from across mulls on
' the segment's side. Next it reads wrapping answers and group-wide facts from the units in
' oSMG.WIDs, and branches on the series and product family of oWindow. Each branch picks a profile
' name through GetXJBInfo or GetAdapterInfo and fills CompSettings through
' CreatePartGeoBOM_GetCompSettings. Closing passes adjust AddToFrame, octagon construction types
' and kerf on whichever settings received a profile.
Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Fills oXJBSettings and oAdapterSettings for segment oSeg and may add to oFillerList; when
    ''' oFillerList is Nothing, filler creation is skipped. oWindow selects the branch, and
    ''' oSMG.WIDs supplies the group-wide flags. oWListInfo supplies the window list and its name,
    ''' which is compared against "Window" and "Perimeter". sJambSize is the depth passed to most
    ''' profile lookups. sJambDepth is tested against sill thresholds and caps the adapter depth.
    ''' sJambBase is compared with 4.5626. The casement and DH branches build XJB settings only when
    ''' the remaining depth exceeds sXJBTolerance.
    ''' </summary>
    Private Sub WoodAddExtensionJambParts_GetXJBAndAdapterSettings(oSMG As MullHelpers.SubMullGroup, _
                                                   oSMGWrapInfo As CSSharedFunctions.MilenixAdvancedWrappingInfo, _
                                                   oWListInfo As clsMilenixWoodXJBInfoWindowList, oWindow As AWindow, _
                                                   oSeg As CompSegment, oSegWList As WindowList, _
                                                   bRunExtraFullPerimeter As Boolean, bIsVLXJBLegsRemoved As Boolean, _
                                                   sJambSize As Single, sJambBase As Single, sJambDepth As Single, _
                                                   sXJBTolerance As Single, bApplyKerf As Boolean, _
                                                   ByRef oXJBSettings As clsExtensionJambAndAdapterSettings, _
                                                   ByRef oAdapterSettings As clsExtensionJambAndAdapterSettings, _
                                                   ByRef oFillerList As List(Of clsMilenixWoodXJBInfoFillers))

        ' Set when a stacked mull inside the list joins two windows that both belong to
        ' oWListInfo.oWList; it later suppresses several AddToFrame promotions.
        Dim bSideHasDH As Boolean
        Dim bSegOpposingWindowsHaveCS As Boolean
        Dim oSMGSeg As WindowList

        ' Both outputs are replaced on entry, so any objects the caller passed in are discarded.
        ' Every value set afterwards starts from the class defaults.
        oXJBSettings = New clsExtensionJambAndAdapterSettings()
        oAdapterSettings = New clsExtensionJambAndAdapterSettings()
        ' Adapter settings begin as added to frame. The stacked-mull scan, the drywall branch and
        ' the offset branch can turn this off, and the closing pass can turn it back on.
        oAdapterSettings.AddToFrame = True

        bSideHasDH = False
        ' Only the top and right mulls of each list member are examined here. A stacked mull
        ' counts only when the window on its far side is also in the list. There is no early exit;
        ' the flag can only move from False to True.
        For Each oW As AWindow In oWListInfo.oWList
            For Each oMull As Mull In oW.TopMulls
                If oMull.MullType = MullTypes.stackedmull Then
                    For Each oWindow2 As AWindow In oMull.TopWindows
                        If oWListInfo.oWList.Contains(oWindow2) Then
                            bSideHasDH = True
                        End If
                    Next
                End If
            Next

            For Each oMull As Mull In oW.RightMulls
                If oMull.MullType = MullTypes.stackedmull Then
                    For Each oWindow2 As AWindow In oMull.RightWindows
                        If oWListInfo.oWList.Contains(oWindow2) Then
                            bSideHasDH = True
                        End If
                    Next
                End If
            Next
        Next

        If bSideHasDH Then
            oAdapterSettings.AddToFrame = False
        End If

        ' Each edge flag becomes True when some list member has a real mull on that side leading
        ' to a window outside the list. Mulls between two members of the list do not count.
        Dim bTopHasMulls As Boolean
        Dim bBottomHasMulls As Boolean
        Dim bLeftHasMulls As Boolean
        Dim bRightHasMulls As Boolean

        bTopHasMulls = False
        bBottomHasMulls = False
        bLeftHasMulls = False
        bRightHasMulls = False

        For Each oW As AWindow In oWListInfo.oWList
            For Each oMull As Mull In oW.TopMulls
                If oMull.MullType <> MullTypes.nomull Then
                    For Each oWindow2 As AWindow In oMull.TopWindows
                        If oWListInfo.oWList.Contains(oWindow2) = False Then
                            bTopHasMulls = True
                            ' Leaves only the innermost window loop. The remaining mulls and
                            ' windows are still visited, which is harmless because the flag is
                            ' already True.
                            Exit For
                        End If
                    Next
                End If
            Next

            For Each oMull As Mull In oW.BottomMulls
                If oMull.MullType <> MullTypes.nomull Then
                    For Each oWindow2 As AWindow In oMull.BottomWindows
                        If oWListInfo.oWList.Contains(oWindow2) = False Then
                            bBottomHasMulls = True
                            Exit For
                        End If
                    Next
                End If
            Next

            For Each oMull As Mull In oW.LeftMulls
                If oMull.MullType <> MullTypes.nomull Then
                    For Each oWindow2 As AWindow In oMull.LeftWindows
                        If oWListInfo.oWList.Contains(oWindow2) = False Then
                            bLeftHasMulls = True
                            Exit For
                        End If
                    Next
                End If
            Next

            For Each oMull As Mull In oW.RightMulls
                If oMull.MullType <> MullTypes.nomull Then
                    For Each oWindow2 As AWindow In oMull.RightWindows
                        If oWListInfo.oWList.Contains(oWindow2) = False Then
                            bRightHasMulls = True
                            Exit For
                        End If
                    Next
                End If
            Next
        Next

        ' oSMGSeg starts as a copy of the segment's own windows. It then grows with neighbours,
        ' and the casement branch takes the smallest frame sizes from it. oSegWList itself is left
        ' untouched so it can still tell the segment's own windows apart from neighbours.
        oSMGSeg = New WindowList()
        oSMGSeg.AddRange(oSegWList)

        Dim strJambAllUnitsIndividuallyToFullDepth As String
        Dim strJambsApplied As String
        Dim bDevServer As Boolean
        Dim bViewer As Boolean
        Dim strSegOrientation As String
        Dim strDoorSill As String
        Dim strFS As String
        Dim strOffsetJambs As String
        Dim strStoolPrep As String
        Dim strHeadandSeatBoards As String
        Dim strFlushInteriorLook As String
        Dim strModernTrimExtensionJamb As String
        Dim strPrepareInteriorFrame As String
        Dim bIsVL2 As Boolean
        Dim bSMGHasSlidingDoor As Boolean
        Dim bSMGHasExteriorDoor As Boolean
        Dim bSMGHasSwingingDoorTransom As Boolean
        Dim bHas2_1_8Frame As Boolean
        Dim bHas2_1_4Frame As Boolean
        Dim bHasInswing As Boolean
        Dim bSMGHasVLComplementary As Boolean
        Dim sRSSDepth As Single
        Dim sRSSAdjPocket As Single
        Dim bCkIfSlidingDoor As Boolean
        Dim bCkIfExteriorDoor As Boolean
        Dim bCkIfSwingingDoorTransom As Boolean
        Dim bWithSillline As Boolean
        Dim strFrameThickness As String
        Dim strFrameType As String
        Dim strOp As String
        Dim strSidelite As String
        Dim strModel As String
        Dim strVintage As String
        Dim strHardwareScreen As String
        Dim strHardwareRetrackableScreenwithRecessedHeadLocation As String
        Dim strHinging As String
        Dim strProductConfiguration As String
        Dim strWallProfile As String
        Dim strPerformance As String
        Dim bIsExteriorDoor As Boolean
        Dim bIsSwingingDoorTransom As Boolean
        Dim bIsSlidingDoor As Boolean
        Dim bIsPivotDoor As Boolean
        Dim bIsFrenchCasement As Boolean
        Dim bIsSlidingDoorTransom As Boolean
        Dim bIsCasementAwningTransom As Boolean
        Dim bIsDoubleSingleHungTransom As Boolean
        Dim bIsComplementaryProducts As Boolean
        Dim bIsWindowWithFloorSill As Boolean
        Dim bIsVL2InswingBS As Boolean
        Dim bIsFoldingDoor As Boolean
        Dim bIsMultiSlide As Boolean
        Dim bIsRadiusHead As Boolean
        Dim bVLCompWithNailFin As Boolean
        Dim bHighPerformance As Boolean
        Dim b2ndGenVL As Boolean
        Dim bIsCasementFamily As Boolean
        Dim bIsDHFamily As Boolean
        Dim bSlider As Boolean
        Dim bHasStackedMulls As Boolean
        Dim bHeadOffset As Boolean
        Dim bSillOffset As Boolean
        Dim bSidesOffset As Boolean
        Dim strUnitProfile As String
        Dim sTypicalThickness As Single
        Dim sCompVL As Single
        Dim sCompVLDiff As Single
        Dim sSillThickness As Single
        Dim sVLThickness As Single
        Dim strXJB As String
        Dim sVLSillThickness As Single
        Dim sVLSillOffset As Single

        ' oSegs and oSegsWindowLists are indexed together, so they must have matching lengths.
        ' Only the first stored segment that overlaps oSeg contributes its windows, and Contains
        ' keeps each window from being added twice.
        If Not oSMGWrapInfo.oSegs Is Nothing Then
            For intI As Integer = 0 To oSMGWrapInfo.oSegs.Length - 1
                If CSSharedFunctions.DoLineSegmentsOverlap(oSeg, oSMGWrapInfo.oSegs(intI)) Then
                    For Each oW As AWindow In oSMGWrapInfo.oSegsWindowLists(intI)
                        If oSMGSeg.Contains(oW) = False Then
                            oSMGSeg.Add(oW)
                        End If
                    Next
                    Exit For
                End If
            Next
        End If

        bSegOpposingWindowsHaveCS = True
        ' For each window on the segment, the mulls on the side named by the segment's orientation
        ' are walked. The mull's windows listed under the opposite side are added: for a Head
        ' segment, a top mull's BottomWindows. Any orientation other than these four adds nothing.
        ' The loop enumerates oSegWList while adding to oSMGSeg, so no collection is changed while
        ' it is being walked.
        For Each oW As AWindow In oSegWList
            Select Case oSeg.Orientation
                Case Orientation.Head
                    For Each oMull As Mull In oW.TopMulls
                        If oMull.MullType <> MullTypes.nomull Then
                            For Each oW2 As AWindow In oMull.BottomWindows
                                If oSMGSeg.Contains(oW2) = False Then
                                    oSMGSeg.Add(oW2)
                                End If
                            Next
                        End If
                    Next

                Case Orientation.Sill
                    For Each oMull As Mull In oW.BottomMulls
                        If oMull.MullType <> MullTypes.nomull Then
                            For Each oW2 As AWindow In oMull.TopWindows
                                If oSMGSeg.Contains(oW2) = False Then
                                    oSMGSeg.Add(oW2)
                                End If
                            Next
                        End If
                    Next

                Case Orientation.LeftSide
                    For Each oMull As Mull In oW.LeftMulls
                        If oMull.MullType <> MullTypes.nomull Then
                            For Each oW2 As AWindow In oMull.RightWindows
                                If oSMGSeg.Contains(oW2) = False Then
                                    oSMGSeg.Add(oW2)
                                End If
                            Next
                        End If
                    Next

                Case Orientation.RightSide
                    For Each oMull As Mull In oW.RightMulls
                        If oMull.MullType <> MullTypes.nomull Then
                            For Each oW2 As AWindow In oMull.LeftWindows
                                If oSMGSeg.Contains(oW2) = False Then
                                    oSMGSeg.Add(oW2)
                                End If
                            Next
                        End If
                    Next

            End Select
        Next

        ' Both answers are set to empty before the Nothing check. They are re-read from the
        ' wrapping whenever oWindow exists.
        strJambAllUnitsIndividuallyToFullDepth = ""
        strJambsApplied = ""
        ' Everything below depends on oWindow. Without it, the outputs keep their fresh defaults,
        ' with the adapter's AddToFrame decided only by the stacked-mull scan.
        If Not oWindow Is Nothing Then
            ' These two flags are read only when choosing the VL-Comp profile in the VistaLuxe
            ' branch.
            bDevServer = CSSharedFunctions.CC_IsUserOnDevServer(oWindow)
            bViewer = CSSharedFunctions.CC_IsUserOnTestServer(oWindow)

            ' The enum name ("Head", "Sill", "LeftSide", "RightSide") is compared as text in the
            ' casement branch. Renaming enum members would silently change which frame size is
            ' used there.
            strSegOrientation = oSeg.Orientation.ToString()
            ' Wrapping-level answers come from oWindow.ParentWrapping under "Casing-Jambs-Trim".
            ' Later tests compare them to exact literals such as "Yes", "Aluminum" or "Walk Out",
            ' or search them with Contains. The answer text must therefore match these spellings.
            strDoorSill = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")
            strFS = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Floor Sill on Bottommost Window(s)", True, "")
            strOffsetJambs = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Offset Jambs", True, "")
            strStoolPrep = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Stool Prep", True, "")
            strHeadandSeatBoards = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Head and Seat Board", True, "")
            strFlushInteriorLook = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Flush Interior Look", True, "")
            strModernTrimExtensionJamb = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Modern Trim Extension Jamb", True, "")
            strPrepareInteriorFrame = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Interior Frame Prep", True, "")
            strJambAllUnitsIndividuallyToFullDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb All Units Individually to Full Jamb Depth", True, "")
            strJambsApplied = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied", True, "")

            ' Group-wide flags are reset and then ORed across every unit in oSMG.WIDs. Each flag
            ' becomes True if any unit qualifies. sRSSDepth keeps the largest retractable-screen
            ' depth found.
            bIsVL2 = False
            bSMGHasSlidingDoor = False
            bSMGHasExteriorDoor = False
            bSMGHasSwingingDoorTransom = False
            bHas2_1_8Frame = False
            bHas2_1_4Frame = False
            bHasInswing = False
            bSMGHasVLComplementary = False
            sRSSDepth = 0
            For Each oWA As AWindow In oSMG.WIDs
                bCkIfSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(oWA)
                If bCkIfSlidingDoor Then
                    bSMGHasSlidingDoor = True
                End If

                bCkIfExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(oWA)
                If bCkIfExteriorDoor Then
                    bSMGHasExteriorDoor = True
                End If

                bCkIfSwingingDoorTransom = CSSharedFunctions.CC_IsSwingingDoorTransom(oWA)
                If bCkIfSwingingDoorTransom Then
                    bSMGHasSwingingDoorTransom = True
                End If

                ' strFrameType, strOp, strModel, strVintage and the screen answers are reused.
                ' Inside this loop they hold the current unit's values, and after the loop they
                ' are overwritten with oWindow's own answers.
                strFrameType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWA, "Unit", "Frame Type", True, "")
                strOp = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWA, "Unit", "Operation", True, "")
                strSidelite = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWA, "Unit", "Sidelite Operation", True, "")
                bWithSillline = CSSharedFunctions.CC_IsWindowWithFloorSill(oWA)

                If strOp = "Inswing" Then
                    bHasInswing = True
                End If

                ' A unit counts as VL2 when it is VistaLuxe Collection and Inswing, and it is
                ' either an exterior door whose sidelite is not "Fixed - Direct Set" or a swinging
                ' door transom whose frame type is not "Direct Set". Because And and Or do not
                ' short-circuit, every operand is evaluated.
                If oWA.SeriesName = "VistaLuxe Collection" AndAlso strOp = "Inswing" AndAlso _
                    ((bCkIfExteriorDoor And Not strSidelite = "Fixed - Direct Set") Or (bCkIfSwingingDoorTransom And Not strFrameType = "Direct Set")) Then
                    bIsVL2 = True
                    bHasInswing = True
                End If

                strFrameThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWA, "Unit", "Frame Thickness", True, "")
                ' ElseIf gives "2 1/8" precedence for a single unit, but different units can still
                ' set both flags. Floor-sill units also count when the floor sill answer text
                ' contains the thickness.
                If strFrameThickness = "2 1/8""" Or (bWithSillline And strFS.Contains("2 1/8""")) Then
                    bHas2_1_8Frame = True
                ElseIf strFrameThickness = "2 1/4""" Or (bWithSillline And strFS.Contains("2 1/4""")) Then
                    bHas2_1_4Frame = True
                End If

                If oWA.SeriesName = "VistaLuxe Collection" AndAlso CSSharedFunctions.CC_IsComplementaryProducts(oWA) Then
                    bSMGHasVLComplementary = True
                End If

                strModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWA, "Unit", "Model", True, "")
                strVintage = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWA, "Unit", "Vintage", True, "")
                strHardwareScreen = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWA, "Hardware-Accessories", "Screen", True, "")
                strHardwareRetrackableScreenwithRecessedHeadLocation = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWA, "Hardware-Accessories", "Retractable Screen with Recessed Head Location", True, "")
                ' Applies to push-out models with a retractable screen. The base depth always
                ' comes from GetBasicJambDepth(oWindow, False), not from the current unit. Ultra
                ' Series units of vintage "#1219" or blank vintage without a recessed head
                ' location add 1.8125; all others add 2.125. For example, a base of 4.5 gives
                ' 6.3125 or 6.625. The largest result across the group is kept.
                If strModel.Contains("Push Out") AndAlso strHardwareScreen.Contains("Retractable") Then
                    sRSSAdjPocket = WoodAddExtensionJambParts_GetBasicJambDepth(oWindow, False)
                    If oWA.SeriesName = "Ultra Series" AndAlso (strVintage = "#1219" Or strVintage = "") AndAlso strHardwareRetrackableScreenwithRecessedHeadLocation <> "Yes" Then
                        sRSSAdjPocket = sRSSAdjPocket + 1.8125
                    Else
                        sRSSAdjPocket = sRSSAdjPocket + 2.125
                    End If

                    If sRSSAdjPocket > sRSSDepth Then sRSSDepth = sRSSAdjPocket
                End If
            Next

            ' From here, the product predicates and answers describe oWindow alone. The branch
            ' taken below depends only on these values, plus the group flags gathered above.
            If Not oWindow Is Nothing Then
                bIsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(oWindow)
                bIsSwingingDoorTransom = CSSharedFunctions.CC_IsSwingingDoorTransom(oWindow)
                bIsSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(oWindow)
                bIsPivotDoor = CSSharedFunctions.CC_IsPivotDoor(oWindow)
                bIsFrenchCasement = CSSharedFunctions.CC_IsFrenchCasement(oWindow)
                bIsSlidingDoorTransom = CSSharedFunctions.CC_IsSlidingDoorTransom(oWindow)
                bIsCasementAwningTransom = CSSharedFunctions.CC_IsCasementAwningTransom(oWindow)
                bIsDoubleSingleHungTransom = CSSharedFunctions.CC_IsDoubleSingleHungTransom(oWindow)
                strFrameType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True, "")
                strOp = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True, "")
                strModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
                strHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
                strProductConfiguration = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Style", True, "")
                strWallProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile", True, "")
                strVintage = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True, "")
                strHardwareScreen = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")
                strHardwareRetrackableScreenwithRecessedHeadLocation = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Retractable Screen with Recessed Head Location", True, "")
                bIsComplementaryProducts = CSSharedFunctions.CC_IsComplementaryProducts(oWindow)
                bIsWindowWithFloorSill = CSSharedFunctions.CC_IsWindowWithFloorSill(oWindow)
                bIsVL2InswingBS = CSSharedFunctions.CC_IsVistaLuxe2_0InswingSill(oWindow)
                bIsFoldingDoor = CSSharedFunctions.CC_IsFoldingDoorOrWindow(oWindow)
                bIsMultiSlide = CSSharedFunctions.CC_IsMultiSlide(oWindow)
                strPerformance = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
                bIsRadiusHead = CSSharedFunctions.CC_IsRadiusHead(oWindow)
                bVLCompWithNailFin = CSSharedFunctions.CC_IsVistaLuxeComplementaryWithMatchedNailFin(oWindow)
                bHighPerformance = False
                ' Any performance answer containing "High" or "Impact" selects the larger
                ' stool-prep sill offset in the DH-family branch.
                If strPerformance.Contains("High") Or strPerformance.Contains("Impact") Then
                    bHighPerformance = True
                End If

                b2ndGenVL = False
                ' A Frame Style containing "Accent Plus" or "Accent 2.0" changes the VistaLuxe
                ' exterior depth offset. It also changes the nail-fin depth adjustment in the
                ' casement branch.
                If strProductConfiguration.Contains("Accent Plus") Or strProductConfiguration.Contains("Accent 2.0") Then
                    b2ndGenVL = True
                End If

                bIsCasementFamily = False
                ' Membership in either family is a plain OR of the predicates. The product branch
                ' further down still tests transoms and casements before sliders and the DH
                ' family, so that order decides overlaps.
                If CSSharedFunctions.CC_IsCasement(oWindow) Or CSSharedFunctions.CC_IsAwning(oWindow) Or CSSharedFunctions.CC_IsCasementAwningPicture(oWindow) Or CSSharedFunctions.CC_IsFrenchCasement(oWindow) Or CSSharedFunctions.CC_IsCasementBow(oWindow) Or CSSharedFunctions.CC_IsCasementBay(oWindow) Then
                    bIsCasementFamily = True
                End If

                bIsDHFamily = False
                If CSSharedFunctions.CC_IsDoubleHung(oWindow) Or CSSharedFunctions.CC_IsSingleHung(oWindow) Or CSSharedFunctions.CC_IsDoubleSingleHungStudio(oWindow) Or CSSharedFunctions.CC_IsDoubleSlider(oWindow) Or CSSharedFunctions.CC_IsTripleSlider(oWindow) Or CSSharedFunctions.CC_IsSingleHungBay(oWindow) Or CSSharedFunctions.CC_IsDoubleHungBay(oWindow) Then
                    bIsDHFamily = True
                End If

                bSlider = False
                If CSSharedFunctions.CC_IsSingleSliding(oWindow) Or CSSharedFunctions.CC_IsDoubleSliding(oWindow) Or CSSharedFunctions.CC_IsTripleSliding(oWindow) Or CSSharedFunctions.CC_IsQuadSliding(oWindow) Then
                    bSlider = True
                End If

                bHasStackedMulls = False
                ' Any bottom mull other than nomull sets this flag, not only stacked ones. When
                ' set, it disables the stool-prep sill changes in the slider and DH-family
                ' branches.
                For Each oMull As Mull In oWindow.BottomMulls
                    If oMull.MullType <> MullTypes.nomull Then
                        bHasStackedMulls = True
                    End If
                Next

                ' Only the casement and transom branch sets these flags. They stay False for every
                ' other branch.
                bHeadOffset = False
                bSillOffset = False
                bSidesOffset = False
                strUnitProfile = WoodAddExtensionJambParts_GetUnitProfileWithPrefix(oWindow)
                ' sTypicalThickness is the default four-side thickness for most branches. The
                ' branches override it only where a specific value is written.
                sTypicalThickness = WoodAddExtensionJambParts_GetXJBInfo_TypicalThicknesss()
                sCompVL = 0
                sCompVLDiff = 0
                ' Branches are tried in a fixed order: Vivante series, non-complementary
                ' VistaLuxe, folding, then multi-slide, sliding door, pivot, exterior door,
                ' transom and casement families, slider, DH family, and DH transom. A unit
                ' matching several predicates takes the first branch; for example, a unit that is
                ' both a sliding door and an exterior door uses the sliding door branch.
                If oWindow.SeriesName = "Vivante Windows and Doors" Then
                    ' Vivante uses thickness 1 on every side under the "Vivante" profile. Exterior
                    ' doors get sill thickness 0 so that no sill piece is sized.
                    sCompVL = 1
                    sSillThickness = sCompVL
                    If bIsExteriorDoor Then
                        sSillThickness = 0
                    End If

                    WoodAddExtensionJambParts_GetXJBInfo("Vivante", sJambSize, sCompVL, sXJBTolerance, bApplyKerf, oXJBSettings)
                    ' The first four values are thicknesses and the next four are offsets. The
                    ' casement branch fills these slots in the order sill, side, head, side. The
                    ' result is written into the CompSettings object passed last, so the profile
                    ' call must already have run on the same settings object.
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(sSillThickness, sCompVL, sCompVL, sCompVL, _
                                                                       0, 0, 0, 0, _
                                                                       "", "", "", _
                                                                       "HD", "", "", "", "", "", "", _
                                                                       "SL", "", "", "", oXJBSettings.CompSettings)
                ElseIf oWindow.SeriesName = "VistaLuxe Collection" And Not bIsComplementaryProducts Then
                    ' The exterior depth offset is fixed per generation: -3.84375 normally, and
                    ' -4.21875 when the frame style marks the second generation.
                    oXJBSettings.ExteriorDepthOffset = -3.84375
                    If b2ndGenVL Then
                        oXJBSettings.ExteriorDepthOffset = -4.21875
                    End If
                    ' 0.875 is the reference thickness. sCompVLDiff is the chosen thickness minus
                    ' 0.875: the default 0.734375 gives -0.140625, VL-NoLegs at 0.8125 gives
                    ' -0.0625, VL-Comp and drywall give 0, and the perimeter DH/CS case gives
                    ' sTypicalThickness - 0.875.
                    sVLThickness = 0.875
                    strXJB = "VL"
                    sCompVL = 0.734375
                    ' Profiles are chosen in priority order. First comes the extra perimeter pass
                    ' when the group contains a complementary VistaLuxe unit (CS if the group has
                    ' an exterior door or swinging transom, else DH). Next is a complementary
                    ' group on the dev or test server (VL-Comp), then the drywall-return answer,
                    ' then removed legs. Otherwise "VL" is kept.
                    If bRunExtraFullPerimeter And oWListInfo.strWListName = "Perimeter" And bSMGHasVLComplementary Then
                        strXJB = "DH"
                        If bSMGHasExteriorDoor Or bSMGHasSwingingDoorTransom Then
                            strXJB = "CS"
                        End If
                        sCompVL = sTypicalThickness
                    ElseIf bSMGHasVLComplementary And (bDevServer Or bViewer) Then
                        sCompVL = sVLThickness
                        strXJB = "VL-Comp"
                    ElseIf strPrepareInteriorFrame = "Include Wood Adapter for Drywall Return" Then
                        sCompVL = sVLThickness
                        strXJB = "VL-NoLegs-Drywall"
                    ElseIf bIsVLXJBLegsRemoved Then
                        sCompVL = 0.8125
                        strXJB = "VL-NoLegs"
                    End If

                    sCompVLDiff = sCompVL - sVLThickness
                    ' Sill values normally follow the side thickness and difference. Exterior
                    ' doors and floor-sill windows reset both to 0 and then derive the sill offset
                    ' from the sill answers and sJambDepth.
                    sVLSillThickness = sCompVL
                    sVLSillOffset = sCompVLDiff
                    If bIsExteriorDoor Then
                        sVLSillThickness = 0
                        sVLSillOffset = 0
                        ' Thresholds differ by sill type and comparison. Aluminum uses <= 4.5625
                        ' and gives -0.75, so depth 4.5625 gives -0.75 but 4.6 gives 0. ADA with
                        ' thermal break uses < 5.0625 and gives -0.5. ADA without thermal break
                        ' uses < 4.9375 and gives -0.25. Unlisted answers keep 0.
                        Select Case strDoorSill
                            Case "Aluminum"
                                If sJambDepth <= 4.5625 Then
                                    sVLSillOffset = -0.75
                                End If

                            Case "ADA-compliant w/ Thermal Break"
                                If sJambDepth < 5.0625 Then
                                    sVLSillOffset = -0.5
                                End If

                            Case "ADA-compliant w/o Thermal Break"
                                If sJambDepth < 4.9375 Then
                                    sVLSillOffset = -0.25
                                End If

                            Case "No Sill", ""
                                sVLSillOffset = 0
                        End Select
                    ElseIf bIsWindowWithFloorSill Then
                        sVLSillThickness = 0
                        sVLSillOffset = 0
                        ' An aluminum inswing floor sill gives offset -0.46875. A VistaLuxe 2.0
                        ' inswing sill also lowers the sill thickness from 0 to -0.1875. An
                        ' aluminum outswing floor sill matches the aluminum door rule: -0.75 when
                        ' the depth is at most 4.5625. Any other floor sill text leaves both
                        ' values at 0.
                        If strFS.Contains("Inswing") Then
                            If strFS.Contains("Aluminum") Then
                                sVLSillOffset = -0.46875
                                If bIsVL2InswingBS Then
                                    sVLSillThickness = sVLSillThickness + -0.1875
                                End If
                            End If
                        ElseIf strFS.Contains("Outswing") AndAlso strFS.Contains("Aluminum") Then
                            If sJambDepth <= 4.5625 Then
                                sVLSillOffset = -0.75
                            End If
                        End If
                    End If

                    ' Output routing is decided here. Perimeter CS/DH goes to the XJB settings
                    ' with equal thicknesses and no offsets. A complementary group goes to the
                    ' adapter settings, using GetAdapterInfo for VL-Comp and GetXJBInfo with zero
                    ' tolerance and no kerf otherwise, and leaves the XJB settings unset. The
                    ' drywall profile goes to the adapter settings with AddToFrame False.
                    ' Everything else goes to the XJB settings.
                    If strXJB = "CS" Or strXJB = "DH" Then
                        WoodAddExtensionJambParts_GetXJBInfo(strXJB, sJambSize, sCompVL, sXJBTolerance, bApplyKerf, oXJBSettings)
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(sCompVL, sCompVL, sCompVL, sCompVL, _
                                                                           0, 0, 0, 0, _
                                                                           "", "", "", _
                                                                           "HD", "HD", "HD", "HD", "HD", "SL", "SL", _
                                                                           "SL", "", "", "", oXJBSettings.CompSettings)
                    ElseIf bSMGHasVLComplementary Then
                        If strXJB = "VL-Comp" Then
                            WoodAddExtensionJambParts_GetAdapterInfo(strXJB, sJambSize, sCompVL, oAdapterSettings)
                        Else
                            WoodAddExtensionJambParts_GetXJBInfo(strXJB, sJambSize, sCompVL, 0, False, oAdapterSettings)
                        End If

                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(sVLSillThickness, sCompVL, sCompVL, sCompVL, _
                                                                           sVLSillOffset, sCompVLDiff, sCompVLDiff, sCompVLDiff, _
                                                                           "", "", "", _
                                                                           "HD", "HD", "HD", "HD", "HD", "HD", "HD", _
                                                                           "SL", "", "", "", oAdapterSettings.CompSettings)
                    ElseIf strXJB = "VL-NoLegs-Drywall" Then
                        oAdapterSettings.AddToFrame = False
                        WoodAddExtensionJambParts_GetAdapterInfo(strXJB, sJambSize, sCompVL, oAdapterSettings)
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(sVLSillThickness, sCompVL, sCompVL, sCompVL, _
                                                                           sVLSillOffset, 0, 0, 0, _
                                                                           "", "", "", _
                                                                           "HD", "HD", "HD", "HD", "HD", "HD", "HD", _
                                                                           "SL", "", "", "", oAdapterSettings.CompSettings)
                    Else
                        WoodAddExtensionJambParts_GetXJBInfo(strXJB, sJambSize, sCompVL, sXJBTolerance, bApplyKerf, oXJBSettings)
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(sVLSillThickness, sCompVL, sCompVL, sCompVL, _
                                                                           sVLSillOffset, sCompVLDiff, sCompVLDiff, sCompVLDiff, _
                                                                           "", "", "", _
                                                                           "HD", "HD", "HD", "HD", "HD", "HD", "HD", _
                                                                           "SL", "", "", "", oXJBSettings.CompSettings)
                        If bSMGHasVLComplementary Then
                            oXJBSettings.AddToFrame = True
                        End If

                        ' VL2 units are added to frame only when there is no internal stacked
                        ' mull, no flush interior look, and "Jambs Applied" is neither "No" nor
                        ' "Component Back-Order".
                        If bIsVL2 And Not bSideHasDH And Not strFlushInteriorLook = "Yes" And Not (strJambsApplied = "No" Or strJambsApplied = "Component Back-Order") Then
                            oXJBSettings.AddToFrame = True
                        End If
                    End If
                ElseIf bIsFoldingDoor Then
                    Dim bFoldingMultiSlide As Boolean
                    Dim strScreenMountingLocation As String
                    Dim bRetScreenExtensionJamb As Boolean
                    Dim sLeftPocketOffset As Single
                    Dim sRightPocketOffset As Single
                    Dim sScreenOffset As Single

                    bFoldingMultiSlide = False
                    sCompVL = sTypicalThickness
                    ' Screen placement on the extension jamb chooses the Modern XJB under modern
                    ' trim. The "Extension Jamb with Pocket" answer also reads custom left and
                    ' right pocket offsets. These land in the second and fourth offset slots.
                    strScreenMountingLocation = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen Mounting Location", True, "")
                    bRetScreenExtensionJamb = False
                    sLeftPocketOffset = 0
                    sRightPocketOffset = 0
                    If strScreenMountingLocation.Contains("Extension Jamb") Then
                        bRetScreenExtensionJamb = True
                        If strScreenMountingLocation = "Extension Jamb with Pocket" Then
                            sLeftPocketOffset = CSSharedFunctions.CustomValue("ReturnFDLeftPocketOffset", oWindow.ParentCommon, oWindow)
                            sRightPocketOffset = CSSharedFunctions.CustomValue("ReturnFDRightPocketOffset", oWindow.ParentCommon, oWindow)
                        End If
                    End If

                    If bFoldingMultiSlide And sJambSize > 0.5 Then
                        WoodAddExtensionJambParts_GetXJBInfo("CS", sJambSize, sCompVL, sXJBTolerance, bApplyKerf, oXJBSettings)
                        sScreenOffset = 0
                        If Not strDoorSill.Contains("Recessed") And bRetScreenExtensionJamb Then
                            sScreenOffset = -1.125
                        End If

                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, sCompVL, sCompVL, sCompVL, _
                                                                           sScreenOffset, sLeftPocketOffset, 0, sRightPocketOffset, _
                                                                           "", "", "", _
                                                                           "HD", "", "", "", "", "", "", _
                                                                           "SL", "", "", "", oXJBSettings.CompSettings)
                    ElseIf Not bFoldingMultiSlide Then
                        ' With modern trim and no jamb-mounted screen, thickness becomes 1 and
                        ' GetAdapterInfo("Modern") writes into oXJBSettings rather than
                        ' oAdapterSettings. The adapter output then stays empty for this unit.
                        ' Without modern trim, the DH profile is used.
                        If strModernTrimExtensionJamb = "Yes" Then
                            If strScreenMountingLocation.Contains("Extension Jamb") Then
                                WoodAddExtensionJambParts_GetXJBInfo("Modern", sJambSize, sCompVL, sXJBTolerance, bApplyKerf, oXJBSettings)
                            Else
                                sCompVL = 1
                                WoodAddExtensionJambParts_GetAdapterInfo("Modern", sJambSize, sCompVL, oXJBSettings)
                            End If
                        Else
                            WoodAddExtensionJambParts_GetXJBInfo("DH", sJambSize, sCompVL, sXJBTolerance, bApplyKerf, oXJBSettings)
                        End If

                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, sCompVL, sCompVL, sCompVL, _
                                                                           0, sLeftPocketOffset, 0, sRightPocketOffset, _
                                                                           "", "", "", _
                                                                           "HD", "", "", "", "", "", "", _
                                                                           "SL", "", "", "", oXJBSettings.CompSettings)
                    End If
                Else
                    If bIsMultiSlide Then
                        Dim offsetdim As OffsetSettings
                        Dim strPocket As String
                        Dim sLeftSidePocketOffset As Single
                        Dim sRightSidePocketOffset As Single

                        sLeftSidePocketOffset = 0
                        sRightSidePocketOffset = 0
                        Dim oDimObjs(2) As Object
                        ' The tip-to-tip lookup and the pocket answer come from the first window
                        ' of the list, so the list must not be empty. The library function returns
                        ' an object that DirectCast converts to OffsetSettings; any other result
                        ' type throws.
                        oDimObjs(0) = oWListInfo.oWList(0).ParentWindowset
                        oDimObjs(1) = TipToTipTypes.Unit
                        oDimObjs(2) = oWListInfo.oWList(0)
                        offsetdim = DirectCast(LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetTipToTipOffsetsWindow", oDimObjs), OffsetSettings)

                        strPocket = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWListInfo.oWList(0), "Unit", "Pocket", True, "")
                        sCompVL = sTypicalThickness
                        ' Each pocketed side subtracts 2.28125 from its tip-to-tip offset. For
                        ' example, a LeftSideOffset of 3 gives 0.71875. "Pocket on Both Sides"
                        ' sets both values, and the one-sided answers set only their own side.
                        If strPocket = "Pocket on Both Sides" Or strPocket = "Pocket on Left - OSV" Then sLeftSidePocketOffset = offsetdim.LeftSideOffset - 2.28125
                        If strPocket = "Pocket on Both Sides" Or strPocket = "Pocket on Right - OSV" Then sRightSidePocketOffset = offsetdim.RightSideOffset - 2.28125
                        ' Under modern trim, only a pleated retractable sliding screen keeps the
                        ' Modern XJB. Otherwise thickness 1.0625 is used and the Modern adapter
                        ' data is written into oXJBSettings. The sill always has thickness 0 and
                        ' offset -0.75.
                        If strModernTrimExtensionJamb = "Yes" Then
                            If strHardwareScreen.Contains("Pleated Retractable Sliding Screen") Then
                                WoodAddExtensionJambParts_GetXJBInfo("Modern", sJambSize, sCompVL, sXJBTolerance, bApplyKerf, oXJBSettings)
                            Else
                                sCompVL = 1.0625
                                WoodAddExtensionJambParts_GetAdapterInfo("Modern", sJambSize, sCompVL, oXJBSettings)
                            End If
                        Else
                            WoodAddExtensionJambParts_GetXJBInfo("DH", sJambSize, sCompVL, sXJBTolerance, bApplyKerf, oXJBSettings)
                        End If

                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, sCompVL, sCompVL, sCompVL, _
                                                                           -0.75, sLeftSidePocketOffset, 0, sRightSidePocketOffset, _
                                                                           "", "", "", _
                                                                           "HD", "", "", "", "", "", "", _
                                                                           "SL", "", "", "", oXJBSettings.CompSettings)
                    ElseIf bIsSlidingDoor Then
                        ' With modern trim, a single-unit group gets the Modern adapter data
                        ' written into oXJBSettings at thickness 1.0625, and larger groups get the
                        ' Modern XJB. Without modern trim the profile is DH, and the sill
                        ' thickness is 0 in every case.
                        sCompVL = sTypicalThickness
                        If strModernTrimExtensionJamb = "Yes" Then
                            If oSMG.WIDs.Count = 1 Then
                                sCompVL = 1.0625
                                WoodAddExtensionJambParts_GetAdapterInfo("Modern", sJambSize, sCompVL, oXJBSettings)
                            Else
                                WoodAddExtensionJambParts_GetXJBInfo("Modern", sJambSize, sCompVL, sXJBTolerance, bApplyKerf, oXJBSettings)
                            End If
                        Else
                            WoodAddExtensionJambParts_GetXJBInfo("DH", sJambSize, sCompVL, sXJBTolerance, bApplyKerf, oXJBSettings)
                        End If

                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, sCompVL, sCompVL, sCompVL, _
                                                                           0, 0, 0, 0, _
                                                                           "", "", "", _
                                                                           "HD", "", "", "", "", "", "SL", _
                                                                           "SL", "SL", "", "", oXJBSettings.CompSettings)
                    ElseIf bIsPivotDoor Then
                        Dim sPivotSillOffset As Single

                        sCompVL = sTypicalThickness
                        sPivotSillOffset = 0
                        ' Pivot door sills use an 8 inch limit. ADA with thermal break gives -0.5
                        ' and ADA without it gives -0.25 when sJambDepth is at most 8. Aluminum
                        ' and other answers leave 0. The profile is always CS.
                        Select Case strDoorSill
                            Case "ADA-compliant w/ Thermal Break"
                                If sJambDepth <= 8 Then
                                    sPivotSillOffset = -0.5
                                End If

                            Case "ADA-compliant w/o Thermal Break"
                                If sJambDepth <= 8 Then
                                    sPivotSillOffset = -0.25
                                End If

                            Case "No Sill", ""
                                sPivotSillOffset = 0
                        End Select

                        WoodAddExtensionJambParts_GetXJBInfo("CS", sJambSize, sCompVL, sXJBTolerance, bApplyKerf, oXJBSettings)
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, sCompVL, sCompVL, sCompVL, _
                                                                           sPivotSillOffset, 0, 0, 0, _
                                                                           "", "", "", _
                                                                           "HD", "", "", "", "", "", "SL", _
                                                                           "SL", "SL", "", "", oXJBSettings.CompSettings)
                    ElseIf bIsExteriorDoor Then
                        Dim sExtDoorSillOffset As Single

                        ' Exterior doors get no sill thickness and no sill offset. Modern trim
                        ' gives adapter data at thickness 1 for a single-unit group, or the Modern
                        ' XJB for a larger group. Otherwise the profile is CS.
                        sCompVL = sTypicalThickness
                        sExtDoorSillOffset = 0
                        If strModernTrimExtensionJamb = "Yes" Then
                            If oSMG.WIDs.Count = 1 Then
                                sCompVL = 1
                                WoodAddExtensionJambParts_GetAdapterInfo("Modern", sJambSize, sCompVL, oXJBSettings)
                            Else
                                WoodAddExtensionJambParts_GetXJBInfo("Modern", sJambSize, sCompVL, sXJBTolerance, bApplyKerf, oXJBSettings)
                            End If
                        Else
                            WoodAddExtensionJambParts_GetXJBInfo("CS", sJambSize, sCompVL, sXJBTolerance, bApplyKerf, oXJBSettings)
                        End If

                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, sCompVL, sCompVL, sCompVL, _
                                                                           sExtDoorSillOffset, 0, 0, 0, _
                                                                           "", "", "", _
                                                                           "HD", "HD", "HD", "HD", "HD", "HD", "HD", _
                                                                           "SL", "", "", "", oXJBSettings.CompSettings)
                    ElseIf bIsSlidingDoorTransom Or bIsSwingingDoorTransom Or bIsCasementAwningTransom Or bIsCasementFamily Then
                        Dim strPerimeterXJB As String

                        sCompVL = sTypicalThickness
                        ' Offset flags come from the "Offset Jambs" answer. "Sides And Sill Only
                        ' Offset" also offsets the head for a "Window" list whose top edge has a
                        ' mull to an outside window. For any other answer, VB evaluates And before
                        ' Or, so SPSS or MDSS profiles always offset all edges, while modern trim
                        ' does so only when the group has no sliding or exterior door.
                        Select Case strOffsetJambs
                            Case "Head Only Offset"
                                bHeadOffset = True
                            Case "Sides Only Offset"
                                bSidesOffset = True
                            Case "Sides And Sill Only Offset"
                                bSillOffset = True
                                bSidesOffset = True
                                If oWListInfo.strWListName = "Window" Then
                                    If bTopHasMulls Then
                                        bHeadOffset = True
                                    End If
                                End If

                            Case "All Sides Offset"
                                bHeadOffset = True
                                bSillOffset = True
                                bSidesOffset = True
                            Case Else
                                If strUnitProfile.Contains("SPSS") Or strUnitProfile.Contains("MDSS") Or strModernTrimExtensionJamb = "Yes" And Not (bSMGHasSlidingDoor Or bSMGHasExteriorDoor) Then
                                    bHeadOffset = True
                                    bSidesOffset = True
                                    bSillOffset = True
                                End If
                        End Select

                        ' A French casement crank-out always offsets the sill, whatever the Offset
                        ' Jambs answer.
                        If bIsFrenchCasement And strModel.Contains("Crank Out") Then
                            bSillOffset = True
                        End If

                        ' The extra perimeter pass sets all four thicknesses to sCompVL with no
                        ' offsets and no adapter. Groups with a sliding door use DH, groups with
                        ' an exterior door or a VistaLuxe unit use CS, and modern trim replaces
                        ' either choice with Modern.
                        If bRunExtraFullPerimeter And oWListInfo.strWListName = "Perimeter" And bSMGHasSlidingDoor Then
                            strPerimeterXJB = "DH"
                            If strModernTrimExtensionJamb = "Yes" Then
                                strPerimeterXJB = "Modern"
                            End If

                            WoodAddExtensionJambParts_GetXJBInfo(strPerimeterXJB, sJambSize, sCompVL, sXJBTolerance, bApplyKerf, oXJBSettings)
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(sCompVL, sCompVL, sCompVL, sCompVL, _
                                                                               0, 0, 0, 0, _
                                                                               "", "", "", _
                                                                               "HD", "HD", "HD", "HD", "HD", "SL", "SL", _
                                                                               "SL", "", "", "", oXJBSettings.CompSettings)
                        ElseIf bRunExtraFullPerimeter And oWListInfo.strWListName = "Perimeter" And (bSMGHasExteriorDoor Or oWindow.SeriesName = "VistaLuxe Collection") Then
                            strPerimeterXJB = "CS"
                            If strModernTrimExtensionJamb = "Yes" Then
                                strPerimeterXJB = "Modern"
                            End If

                            WoodAddExtensionJambParts_GetXJBInfo(strPerimeterXJB, sJambSize, sCompVL, sXJBTolerance, bApplyKerf, oXJBSettings)
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(sCompVL, sCompVL, sCompVL, sCompVL, _
                                                                               0, 0, 0, 0, _
                                                                               "", "", "", _
                                                                               "HD", "HD", "HD", "HD", "HD", "HD", "HD", _
                                                                               "SL", "", "", "", oXJBSettings.CompSettings)
                        Else
                            Dim sSillFrame As Single, sSideFrame As Single, sHeadFrame As Single, sFrameProfile As String
                            Dim oOtherWList As WindowList, sOtherFrameHeights As List(Of Single)
                            Dim sThisFrameHeight As Single
                            Dim sOtherSillFrame As Single, sOtherSideFrame As Single, sOtherHeadFrame As Single, strOtherFrameProfile As String
                            Dim sOtherFrameHeightValue As Single
                            Dim sAdapterDepth As Single, sJSill As Single, sJSide As Single, sJHead As Single
                            Dim strAdapterProfile As String
                            Dim sAdptr_Sill As Single, sAdptr_Side As Single, sAdptr_Head As Single
                            Dim sAdptr_SillOffset As Single, sAdptr_SideOffset As Single, sAdptr_HeadOffset As Single
                            Dim sInterCompDepth As Single, sInterXJBDepth As Single, sAdapterThickness As Single
                            Dim strAdptr_K As String, strAdptr_Z As String, strAdptr_X As String
                            Dim sXJBDepth As Single
                            Dim sXSill As Single, sXSide As Single, sXHead As Single
                            Dim strComp_K As String, strComp_Z As String, strComp_X As String
                            Dim sFillerFrameHeight As Single

                            sSillFrame = 0
                            sSideFrame = 0
                            sHeadFrame = 0
                            sFrameProfile = ""
                            oOtherWList = New WindowList()
                            sOtherFrameHeights = New List(Of Single)

                            ' The frame-size helper fills sill, side and head sizes and a profile
                            ' ByRef. Only when it returns True are neighbours examined. The size
                            ' matching the segment orientation is lowered to the smallest value
                            ' among oSMGSeg, while the profile stays "Stepped" or "Locator" only
                            ' if every other segment window has the same original height and
                            ' profile.
                            If WoodAddExtensionJambParts_GetXJBAndAdapterSettings_GetWoodCasementFrameSize(oWindow, sSillFrame, sSideFrame, sHeadFrame, sFrameProfile) Then
                                sThisFrameHeight = 0
                                Select Case strSegOrientation
                                    Case "Sill"
                                        sThisFrameHeight = sSillFrame
                                    Case "LeftSide", "RightSide"
                                        sThisFrameHeight = sSideFrame
                                    Case "Head"
                                        sThisFrameHeight = sHeadFrame
                                End Select

                                If sFrameProfile = "Stepped" Then
                                    oOtherWList.Add(oWindow)
                                    sOtherFrameHeights.Add(sThisFrameHeight)
                                End If

                                ' Windows on the segment that the helper reports as Stepped are
                                ' recorded with their heights, in two parallel lists for the
                                ' filler step. Neighbours outside oSegWList can lower the minimum
                                ' size but do not change the profile. Heights are compared with
                                ' sThisFrameHeight, the unit's original value, not the lowered
                                ' minimum.
                                For Each oW2 As AWindow In oSMGSeg
                                    If Not oW2 Is oWindow Then
                                        sOtherSillFrame = 0
                                        sOtherSideFrame = 0
                                        sOtherHeadFrame = 0
                                        strOtherFrameProfile = ""
                                        If WoodAddExtensionJambParts_GetXJBAndAdapterSettings_GetWoodCasementFrameSize(oW2, sOtherSillFrame, sOtherSideFrame, sOtherHeadFrame, strOtherFrameProfile) Then
                                            sOtherFrameHeightValue = 0
                                            Select Case strSegOrientation
                                                Case "Sill"
                                                    sOtherFrameHeightValue = sOtherSillFrame
                                                    If sOtherFrameHeightValue < sSillFrame Then sSillFrame = sOtherFrameHeightValue
                                                Case "LeftSide", "RightSide"
                                                    sOtherFrameHeightValue = sOtherSideFrame
                                                    If sOtherFrameHeightValue < sSideFrame Then sSideFrame = sOtherFrameHeightValue
                                                Case "Head"
                                                    sOtherFrameHeightValue = sOtherHeadFrame
                                                    If sOtherFrameHeightValue < sHeadFrame Then sHeadFrame = sOtherFrameHeightValue
                                            End Select

                                            If oSegWList.Contains(oW2) Then
                                                If strOtherFrameProfile = "Stepped" Then
                                                    oOtherWList.Add(oW2)
                                                    sOtherFrameHeights.Add(sOtherFrameHeightValue)
                                                End If

                                                ' For example, if this unit is Locator at 1.0625, a
                                                ' segment neighbour that is Locator at 1.0625 keeps
                                                ' "Locator". A neighbour that is Stepped at 1.0625,
                                                ' or any neighbour at 0.6875, makes it "Flat". An
                                                ' equal-height neighbour with some other profile
                                                ' text changes nothing, and once the profile is
                                                ' "Flat" it stays so.
                                                If sFrameProfile <> "Flat" Then
                                                    If sOtherFrameHeightValue <> sThisFrameHeight Then
                                                        sFrameProfile = "Flat"
                                                    Else
                                                        Select Case strOtherFrameProfile
                                                            Case "Flat"
                                                                sFrameProfile = "Flat"
                                                            Case "Locator", "Stepped"
                                                                If sFrameProfile <> strOtherFrameProfile Then
                                                                    sFrameProfile = "Flat"
                                                                End If
                                                        End Select
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next

                            ElseIf strUnitProfile.Contains("SPSS") Or strUnitProfile.Contains("MDSS") Then
                                sSillFrame = 1.0625
                                sSideFrame = 1.0625
                                sHeadFrame = 1.0625
                                sFrameProfile = "Locator"
                            Else
                                sSillFrame = 0.6875
                                sSideFrame = 0.6875
                                sHeadFrame = 0.6875
                            End If

                            ' A recessed retractable screen head forces a Flat profile on the head
                            ' segment. This steers the adapter and XJB profiles toward their S4S
                            ' variants there.
                            If strHardwareRetrackableScreenwithRecessedHeadLocation = "Yes" And strSegOrientation = "Head" Then
                                sFrameProfile = "Flat"
                            End If

                            sAdapterDepth = 0
                            sJSill = 0
                            sJSide = 0
                            sJHead = 0
                            ' sJSill, sJSide and sJHead hold the frame size on offset edges and 0
                            ' elsewhere. A crank-out French casement whose sill offset came from
                            ' its model rather than the Offset Jambs answer uses a fixed 1.0625
                            ' instead.
                            If bSillOffset Then
                                sJSill = sSillFrame
                                If bIsFrenchCasement And strModel.Contains("Crank Out") And Not (strOffsetJambs = "Sides And Sill Only Offset" Or strOffsetJambs = "All Sides Offset") Then
                                    sJSill = 1.0625
                                End If
                            End If

                            If bSidesOffset Then
                                sJSide = sSideFrame
                            End If
                            If bHeadOffset Then
                                sJHead = sHeadFrame
                            End If
                            strAdapterProfile = ""
                            ' Two- and three-piece thumb configurations, unless the head and seat
                            ' board answer is "Walk Out", take their adapter from the BB helper.
                            ' That helper returns strAdapterProfile and sAdapterDepth ByRef. Its
                            ' settings use the sill and head frame sizes, with 0 for both sides.
                            If (oWindow.ProductConfiguration = ProductConfigurations.twopiecethumb Or oWindow.ProductConfiguration = ProductConfigurations.threepiecethumb) And Not strHeadandSeatBoards = "Walk Out" Then
                                WoodAddExtensionJambParts_GetAdapterInfo_BB(oWindow, sJambDepth, sSideFrame, strAdapterProfile, sAdapterDepth, oAdapterSettings)
                                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(sSillFrame, 0, sHeadFrame, 0, _
                                                                                   0, 0, 0, 0, _
                                                                                   "", "", "", _
                                                                                   "HD", "", "", "", "", "", "", _
                                                                                   "SL", "", "", "", oAdapterSettings.CompSettings)
                            ElseIf bSillOffset Or bSidesOffset Or bHeadOffset Then
                                ' On offset edges the adapter thickness equals the frame size, so
                                ' its offset is 0. Other edges use sCompVL, so their offset is
                                ' sCompVL minus the frame size; for example, a thickness of 0.75
                                ' against a 1.0625 frame gives -0.3125. The corner strings and
                                ' CompSettings are written even when no adapter profile is chosen
                                ' below.
                                sAdptr_Sill = sCompVL
                                sAdptr_Side = sCompVL
                                sAdptr_Head = sCompVL
                                If bSillOffset Then
                                    sAdptr_Sill = sJSill
                                End If
                                If bSidesOffset Then
                                    sAdptr_Side = sJSide
                                End If
                                If bHeadOffset Then
                                    sAdptr_Head = sJHead
                                End If
                                sAdptr_SillOffset = sAdptr_Sill - sSillFrame
                                sAdptr_SideOffset = sAdptr_Side - sSideFrame
                                sAdptr_HeadOffset = sAdptr_Head - sHeadFrame
                                ' An adapter profile and depth are chosen only when the segment's
                                ' own edge is offset. For lists not named "Window", the adapter is
                                ' then kept off the frame.
                                If (bSillOffset And strSegOrientation = "Sill") Or (bSidesOffset And strSegOrientation.Contains("Side")) Or (bHeadOffset And strSegOrientation = "Head") Then
                                    If oWListInfo.strWListName <> "Window" Then
                                        oAdapterSettings.AddToFrame = False
                                    End If

                                    Select Case oWindow.ProductConfiguration
                                        Case ProductConfigurations.twopiecethumb, ProductConfigurations.threepiecethumb, ProductConfigurations.threepieceouttaper
                                            oAdapterSettings.ExteriorDepthOffset = -CSSharedFunctions.BB_ReturnFrameDepth(oWindow.ParentWindowset)
                                    End Select

                                    ' The target inner depth starts at 4.5625, or 5 for Heritage
                                    ' Series sliding door transoms whose clad profile is not
                                    ' "Yes". A 2 1/4 frame adds 1.0625 for sliding door groups or
                                    ' SPSS, or 0.6875 for groups with an exterior door and no
                                    ' inswing, or MDSS. For example, 4.5625 + 1.0625 = 5.625.
                                    sInterCompDepth = 4.5625
                                    If bIsSlidingDoorTransom And oWindow.SeriesName = "Heritage Series" And Not strWallProfile = "Yes" Then
                                        sInterCompDepth = 5
                                    End If

                                    If bHas2_1_4Frame Then
                                        If bSMGHasSlidingDoor Or strUnitProfile.Contains("SPSS") Then
                                            sInterCompDepth = sInterCompDepth + 1.0625
                                        ElseIf (bSMGHasExteriorDoor AndAlso Not bHasInswing) Or strUnitProfile.Contains("MDSS") Then
                                            sInterCompDepth = sInterCompDepth + 0.6875
                                        End If
                                    End If

                                    sInterXJBDepth = 0
                                    ' Matched nail fin VistaLuxe complementary units shift the
                                    ' depth by -0.125 for the second generation, or +0.25
                                    ' otherwise, except for outswing swinging door transoms. The
                                    ' retractable screen depth then acts as a floor.
                                    If bVLCompWithNailFin AndAlso Not (strOp = "Outswing" And bIsSwingingDoorTransom) Then
                                        If b2ndGenVL Then
                                            sInterXJBDepth = -0.125
                                        Else
                                            sInterXJBDepth = 0.25
                                        End If
                                    End If

                                    sInterCompDepth += sInterXJBDepth
                                    If sRSSDepth > sInterCompDepth Then
                                        sInterCompDepth = sRSSDepth
                                    End If

                                    ' The crank-out French casement sill replaces the whole result
                                    ' with 1.0625 plus the basic jamb depth. The clamp that
                                    ' follows still limits it to sJambDepth.
                                    If bSillOffset And strSegOrientation = "Sill" And bIsFrenchCasement And strModel.Contains("Crank Out") Then
                                        sInterCompDepth = 1.0625 + WoodAddExtensionJambParts_GetBasicJambDepth(oWindow, False)
                                    End If

                                    If sInterCompDepth > sJambDepth Then
                                        sInterCompDepth = sJambDepth
                                    End If

                                    ' A gap larger than sXJBTolerance but under 0.1875 is closed
                                    ' by using the full jamb depth. For example, with depth 5.75,
                                    ' tolerance 0.0625 and target 5.625, the gap of 0.125 snaps
                                    ' the target to 5.75. A gap at or below the tolerance is left
                                    ' as it is.
                                    If sInterCompDepth < sJambDepth And sJambDepth - sInterCompDepth > sXJBTolerance And sJambDepth - sInterCompDepth < 0.1875 Then
                                        sInterCompDepth = sJambDepth
                                    End If

                                    If strModernTrimExtensionJamb = "Yes" And Not (bSMGHasSlidingDoor Or bSMGHasExteriorDoor) Then
                                        sInterCompDepth = sJambDepth
                                    End If

                                    ' Adapter depth is the target minus the basic jamb depth. If
                                    ' the basic depth were 4.5625, a target of 5.75 would give
                                    ' 1.1875. Only the segment edge's thickness is used for the
                                    ' adapter part.
                                    sAdapterDepth = sInterCompDepth - WoodAddExtensionJambParts_GetBasicJambDepth(oWindow, False)
                                    sAdapterThickness = 0
                                    Select Case strSegOrientation
                                        Case "Sill"
                                            sAdapterThickness = sJSill
                                        Case "LeftSide", "RightSide"
                                            sAdapterThickness = sJSide
                                        Case "Head"
                                            sAdapterThickness = sJHead
                                    End Select

                                    ' The profile name is built in steps. Stepped frames give
                                    ' "CS-Stepped", and Flat or Stepped frames in groups without
                                    ' sliding or exterior doors add "-S4S", so a Stepped window
                                    ' casement becomes "CS-Stepped-S4S" and a Locator stays "CS".
                                    ' Modern trim replaces the whole name.
                                    strAdapterProfile = "CS"
                                    If sFrameProfile = "Stepped" Then
                                        strAdapterProfile &= "-Stepped"
                                    End If

                                    If (sFrameProfile = "Flat" Or sFrameProfile = "Stepped") And Not (bSMGHasSlidingDoor Or bSMGHasExteriorDoor) Then
                                        strAdapterProfile &= "-S4S"
                                    End If

                                    If strModernTrimExtensionJamb = "Yes" Then
                                        strAdapterProfile = "Modern"
                                    End If

                                    WoodAddExtensionJambParts_GetAdapterInfo(strAdapterProfile, sAdapterDepth, sAdapterThickness, oAdapterSettings)
                                End If

                                ' K fills five corner slots, Z two and X one. The head without
                                ' sides, sill without head, and sill without sides cases change
                                ' them as shown. A recessed head screen forces K to "SD" whatever
                                ' the offsets.
                                strAdptr_K = "HD"
                                strAdptr_Z = "SL"
                                strAdptr_X = "SL"
                                If bHeadOffset And Not bSidesOffset Then
                                    strAdptr_K = "SD"
                                End If
                                If Not bHeadOffset And bSillOffset Then
                                    strAdptr_Z = "HD"
                                End If
                                If bSillOffset And Not bSidesOffset Then
                                    strAdptr_X = "SD"
                                End If

                                If strHardwareRetrackableScreenwithRecessedHeadLocation = "Yes" Then
                                    strAdptr_K = "SD"
                                End If

                                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(sAdptr_Sill, sAdptr_Side, sAdptr_Head, sAdptr_Side, _
                                                                                   sAdptr_SillOffset, sAdptr_SideOffset, sAdptr_HeadOffset, sAdptr_SideOffset, _
                                                                                   "", "", "", _
                                                                                   strAdptr_K, strAdptr_K, strAdptr_K, _
                                                                                   strAdptr_K, strAdptr_K, strAdptr_Z, _
                                                                                   strAdptr_Z, strAdptr_X, "", "", "", oAdapterSettings.CompSettings)
                            End If

                            ' The extension receives what the adapter leaves of sJambSize. A
                            ' recessed screen head takes a further 1.65625, so 6 - 1.1875 = 4.8125
                            ' becomes 3.15625. At or below the tolerance no XJB profile is set,
                            ' and the XJB CompSettings instead become the adapter's, when there is
                            ' an adapter depth.
                            sXJBDepth = sJambSize - sAdapterDepth
                            If strHardwareRetrackableScreenwithRecessedHeadLocation = "Yes" And strSegOrientation = "Head" Then
                                sXJBDepth = sXJBDepth - 1.65625
                            End If

                            If sXJBDepth > sXJBTolerance Then
                                Select Case oWindow.ProductConfiguration
                                    Case ProductConfigurations.twopiecethumb, ProductConfigurations.threepiecethumb, ProductConfigurations.threepieceouttaper
                                        oXJBSettings.ExteriorDepthOffset = -CSSharedFunctions.BB_ReturnFrameDepth(oWindow.ParentWindowset)
                                End Select

                                ' The subtraction applies to whatever offset the settings already
                                ' hold. For thumb configurations the result is minus the sum of
                                ' the BB frame depth and the adapter depth.
                                oXJBSettings.ExteriorDepthOffset -= sAdapterDepth
                                ' Thickness drops to 0.6875 for adapter profiles "4807" or "4822",
                                ' for WDHDS or W134SS with sJambBase under 4.5626, or for adapter
                                ' profile "DH-R". It also drops for this group under the same base
                                ' limit: VB evaluates And before Or, so the group reads as UDHDS,
                                ' URDHSS not shaped as a circle, C134SS-107, or CDHDS with a
                                ' radius head.
                                If oAdapterSettings.Profile = "4807" Or oAdapterSettings.Profile = "4822" Or _
                                    ((strUnitProfile = "WDHDS" Or strUnitProfile = "W134SS") And sJambBase < 4.5626) Then
                                    sCompVL = 0.6875
                                ElseIf (strUnitProfile = "UDHDS" Or strUnitProfile = "URDHSS" And Not oWindow.Shape = WindowTypes.Circle Or strUnitProfile = "C134SS-107" Or strUnitProfile = "CDHDS" And bIsRadiusHead) And sJambBase < 4.5626 Then
                                    sCompVL = 0.6875
                                ElseIf strAdapterProfile = "DH-R" Then
                                    sCompVL = 0.6875
                                End If

                                ' Only when the thickness is exactly 0.625 are frame sizes of
                                ' 0.6875 reduced to match. The differences below then come out as
                                ' 0 instead of -0.0625.
                                If sCompVL = 0.625 Then
                                    If sSillFrame = 0.6875 Then sSillFrame = 0.625
                                    If sSideFrame = 0.6875 Then sSideFrame = 0.625
                                    If sHeadFrame = 0.6875 Then sHeadFrame = 0.625
                                End If
                                ' XJB offsets are thickness minus frame size per edge. For
                                ' example, 0.6875 against a 1.0625 side frame gives -0.375. Offset
                                ' edges use their sJ value instead, which gives 0 except under the
                                ' crank-out 1.0625 override. A recessed screen head is forced to
                                ' 0.
                                sXSill = sCompVL - sSillFrame
                                sXSide = sCompVL - sSideFrame
                                sXHead = sCompVL - sHeadFrame
                                If bSillOffset Then
                                    sXSill = sJSill - sSillFrame
                                End If
                                If bSidesOffset Then
                                    sXSide = sJSide - sSideFrame
                                End If
                                If bHeadOffset Then
                                    sXHead = sJHead - sHeadFrame
                                End If
                                If strHardwareRetrackableScreenwithRecessedHeadLocation = "Yes" Then
                                    sXHead = 0
                                End If

                                ' DH-R is used for the same adapter and W-profile cases that set
                                ' 0.6875 above, and a single-window W profile list is also added
                                ' to frame. DH is used for the "Match Traditional Profile" model
                                ' or W profiles, unless the unit is in the short-base U/C group.
                                If oAdapterSettings.Profile = "4807" Or oAdapterSettings.Profile = "4822" Or _
                                    ((strUnitProfile = "WDHDS" Or strUnitProfile = "W134SS") And sJambBase < 4.5626) Then
                                    WoodAddExtensionJambParts_GetXJBInfo("DH-R", sXJBDepth, sCompVL, sXJBTolerance, bApplyKerf, oXJBSettings)
                                    If (strUnitProfile = "WDHDS" Or strUnitProfile = "W134SS") And oWListInfo.oWList.Count = 1 Then
                                        oXJBSettings.AddToFrame = True
                                    End If
                                ElseIf (strModel = "Match Traditional Profile" Or strUnitProfile = "WDHDS" Or strUnitProfile = "W134SS") And Not ((strUnitProfile = "UDHDS" Or strUnitProfile = "URDHSS" And Not oWindow.Shape = WindowTypes.Circle Or strUnitProfile = "C134SS-107" Or strUnitProfile = "CDHDS" And bIsRadiusHead) And sJambBase < 4.5626) Then
                                    WoodAddExtensionJambParts_GetXJBInfo("DH", sXJBDepth, sCompVL, sXJBTolerance, bApplyKerf, oXJBSettings)
                                Else
                                    ' The CS family is chosen here. With an adapter depth, the XJB
                                    ' follows the adapter: Modern, CS-S4S when the adapter name
                                    ' has "S4S", or DH-R. Without one, Flat frames give CS-S4S, or
                                    ' Modern under modern trim, and may create fillers. Stepped
                                    ' frames give CS-Stepped-S4S, and Locator or empty profiles
                                    ' stay CS.
                                    strXJB = "CS"
                                    If sAdapterDepth > 0 Then
                                        If strModernTrimExtensionJamb = "Yes" Then
                                            strXJB = "Modern"
                                        ElseIf strAdapterProfile.Contains("S4S") Then
                                            strXJB = "CS-S4S"
                                        ElseIf strAdapterProfile = "DH-R" Then
                                            strXJB = "DH-R"
                                        End If
                                    ElseIf sFrameProfile = "Flat" Then
                                        strXJB = "CS-S4S"
                                        If strModernTrimExtensionJamb = "Yes" Then
                                            strXJB = "Modern"
                                        End If

                                        ' Fillers need a caller-supplied list, more than one
                                        ' window on the segment, and recorded stepped windows with
                                        ' one height each. A stepped window whose recorded height
                                        ' equals the segment edge's minimum frame size gets one
                                        ' "4264" filler on its first rotated segment that overlaps
                                        ' oSeg. For example, a stepped neighbour at 0.6875
                                        ' qualifies after a flat window lowers the minimum to
                                        ' 0.6875.
                                        If Not oFillerList Is Nothing Then
                                            If oSegWList.Count > 1 Then
                                                If oOtherWList.Count > 0 Then
                                                    If oOtherWList.Count = sOtherFrameHeights.Count Then
                                                        sFillerFrameHeight = 0
                                                        Select Case strSegOrientation
                                                            Case "Sill"
                                                                sFillerFrameHeight = sSillFrame
                                                            Case "LeftSide", "RightSide"
                                                                sFillerFrameHeight = sSideFrame
                                                            Case "Head"
                                                                sFillerFrameHeight = sHeadFrame
                                                        End Select

                                                        For i As Integer = 0 To oOtherWList.Count - 1
                                                            If sOtherFrameHeights.Item(i) = sFillerFrameHeight Then
                                                                Dim oSegListTemp As CompSegment()

                                                                ' Segments are computed for that window alone by
                                                                ' wrapping it in a one-item WindowList. The index j
                                                                ' stored in the filler refers to this rotated array.
                                                                oSegListTemp = CSSharedFunctions.RotateCompSegments(CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(New Object() {oOtherWList(i)}), False, False, True))

                                                                If Not oSegListTemp Is Nothing Then
                                                                    For j As Integer = 0 To oSegListTemp.Length - 1
                                                                        If CSSharedFunctions.DoLineSegmentsOverlap(oSeg, oSegListTemp(j)) Then
                                                                            Dim bAlreadyExist As Boolean
                                                                            bAlreadyExist = False
                                                                            For Each oFillerInfo As clsMilenixWoodXJBInfoFillers In oFillerList
                                                                                ' A filler already stored for the same window and
                                                                                ' segment index stops the search. Repeated calls for
                                                                                ' overlapping segments therefore add no duplicates.
                                                                                If oFillerInfo.oWindow Is oOtherWList(i) AndAlso oFillerInfo.iSegIndex = j Then
                                                                                    bAlreadyExist = True
                                                                                    Exit For
                                                                                End If
                                                                            Next

                                                                            If bAlreadyExist Then
                                                                                Exit For
                                                                            End If

                                                                            Dim oFillerInfo2 As clsMilenixWoodXJBInfoFillers
                                                                            oFillerInfo2 = New clsMilenixWoodXJBInfoFillers()
                                                                            oFillerInfo2.oWindow = oOtherWList(i)
                                                                            oFillerInfo2.iSegIndex = j
                                                                            oFillerInfo2.strFillerType = "4264"
                                                                            oFillerList.Add(oFillerInfo2)

                                                                            Exit For
                                                                        End If
                                                                    Next
                                                                End If

                                                            End If
                                                        Next
                                                    End If

                                                End If
                                            End If
                                        End If

                                    ElseIf sFrameProfile = "Stepped" Then
                                        strXJB = "CS-Stepped-S4S"
                                    End If

                                    WoodAddExtensionJambParts_GetXJBInfo(strXJB, sXJBDepth, sCompVL, sXJBTolerance, bApplyKerf, oXJBSettings)
                                End If

                                ' Groups with an inswing exterior door put the extension on the
                                ' frame unless the list has an internal stacked mull.
                                If bSMGHasExteriorDoor And bHasInswing And Not bSideHasDH Then
                                    oXJBSettings.AddToFrame = True
                                End If

                                ' These follow the same rules as the adapter corner strings: K
                                ' covers five slots, Z two and X one, and a recessed head screen
                                ' forces K to "SD".
                                strComp_K = "HD"
                                strComp_Z = "SL"
                                strComp_X = "SL"
                                If bHeadOffset And Not bSidesOffset Then
                                    strComp_K = "SD"
                                End If
                                If Not bHeadOffset And bSillOffset Then
                                    strComp_Z = "HD"
                                End If
                                If bSillOffset And Not bSidesOffset Then
                                    strComp_X = "SD"
                                End If

                                If strHardwareRetrackableScreenwithRecessedHeadLocation = "Yes" Then
                                    strComp_K = "SD"
                                End If

                                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(sCompVL, sCompVL, sCompVL, sCompVL, _
                                                                                   sXSill, sXSide, sXHead, sXSide, _
                                                                                   "", "", "", _
                                                                                   strComp_K, strComp_K, strComp_K, _
                                                                                   strComp_K, strComp_K, strComp_Z, _
                                                                                   strComp_Z, strComp_X, "", "", "", oXJBSettings.CompSettings)
                            ElseIf sAdapterDepth > 0 Then
                                ' With no extension deep enough but a nonzero adapter, the XJB
                                ' CompSettings are set to the adapter's. No XJB profile is set in
                                ' this case.
                                oXJBSettings.CompSettings = oAdapterSettings.CompSettings
                            End If
                        End If
                    ElseIf bSlider Then
                        Dim sSliderSillOffset As Single
                        Dim sSliderSill As Single

                        ' Sliders use the DH profile. Stool prep without bottom mulls removes the
                        ' sill thickness and applies a -2.0625 sill offset.
                        sCompVL = sTypicalThickness
                        WoodAddExtensionJambParts_GetXJBInfo("DH", sJambSize, sCompVL, sXJBTolerance, bApplyKerf, oXJBSettings)
                        sSliderSillOffset = 0
                        sSliderSill = sCompVL
                        If strStoolPrep = "Yes" And Not bHasStackedMulls Then
                            sSliderSillOffset = -2.0625
                            sSliderSill = 0
                        End If

                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(sSliderSill, sCompVL, sCompVL, sCompVL, _
                                                                           sSliderSillOffset, 0, 0, 0, _
                                                                           "", "", "", _
                                                                           "HD", "HD", "HD", "HD", "HD", "HD", "HD", _
                                                                           "SL", "", "", "", oXJBSettings.CompSettings)
                    ElseIf bIsDHFamily Then
                        Dim sDHSillOffset As Single
                        Dim sDHSill As Single
                        Dim sDHHead As Single
                        Dim sDHAdapterDepth As Single
                        Dim sDHXJBDepth As Single

                        sCompVL = sTypicalThickness
                        ' The sill offset starts at -1.265625. Stool prep without bottom mulls
                        ' gives -3.640625 for high performance or -3.015625 otherwise. Each then
                        ' gains -0.015625, giving -1.28125, -3.65625 or -3.03125.
                        sDHSillOffset = -1.265625
                        sDHSill = sCompVL
                        sDHHead = sCompVL
                        If strStoolPrep = "Yes" And Not bHasStackedMulls Then
                            sDHSill = 0
                            If bHighPerformance Then
                                sDHSillOffset = -3.640625
                            Else
                                sDHSillOffset = -3.015625
                            End If
                        End If
                        sDHSillOffset = sDHSillOffset + -0.015625
                        sDHAdapterDepth = 0
                        ' Thumb configurations, unless "Walk Out", get a BB adapter that returns
                        ' its depth ByRef. Sill and head thickness become 0 for both the adapter
                        ' and the extension. The extension is built only if the remaining depth
                        ' exceeds the tolerance.
                        If (oWindow.ProductConfiguration = ProductConfigurations.twopiecethumb Or oWindow.ProductConfiguration = ProductConfigurations.threepiecethumb) And Not strHeadandSeatBoards = "Walk Out" Then
                            WoodAddExtensionJambParts_GetAdapterInfo_BB(oWindow, sJambDepth, sCompVL, "", sDHAdapterDepth, oAdapterSettings)
                            sDHSill = 0
                            sDHHead = 0
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(sDHSill, 0, sDHHead, 0, _
                                                                               sDHSillOffset, 0, 0, 0, _
                                                                               "", "", "", _
                                                                               "HD", "", "", "", "", "", "", _
                                                                               "SL", "", "", "", oAdapterSettings.CompSettings)
                        End If
                        sDHXJBDepth = sJambSize - sDHAdapterDepth
                        If sDHXJBDepth > sXJBTolerance Then
                            WoodAddExtensionJambParts_GetXJBInfo("DH", sDHXJBDepth, sCompVL, sXJBTolerance, bApplyKerf, oXJBSettings)
                            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(sDHSill, sCompVL, sDHHead, sCompVL, _
                                                                               sDHSillOffset, 0, 0, 0, _
                                                                               "", "", "", _
                                                                               "HD", "HD", "HD", "HD", "HD", "HD", "HD", _
                                                                               "SL", "", "", "", oXJBSettings.CompSettings)
                        End If
                    ElseIf bIsDoubleSingleHungTransom Then
                        Dim sDHTOffsetSill As Single
                        Dim sDHTOffsetSide As Single
                        Dim sDHTOffsetHead As Single

                        sCompVL = sTypicalThickness
                        sDHTOffsetSill = 0
                        sDHTOffsetSide = 0
                        sDHTOffsetHead = 0
                        ' A single-window WDHDS or W134SS list uses DH-R at 0.6875 on the frame.
                        ' Units outside the short-base U/C group use DH at the typical thickness.
                        ' That group uses CS at 0.6875, and every offset stays 0.
                        If (strUnitProfile = "WDHDS" Or strUnitProfile = "W134SS") And oWListInfo.oWList.Count = 1 Then
                            sCompVL = 0.6875
                            WoodAddExtensionJambParts_GetXJBInfo("DH-R", sJambSize, sCompVL, sXJBTolerance, bApplyKerf, oXJBSettings)
                            oXJBSettings.AddToFrame = True
                        ElseIf Not ((strUnitProfile = "UDHDS" Or strUnitProfile = "URDHSS" And Not oWindow.Shape = WindowTypes.Circle Or strUnitProfile = "C134SS-107" Or strUnitProfile = "CDHDS" And bIsRadiusHead) And sJambBase < 4.5626) Then
                            WoodAddExtensionJambParts_GetXJBInfo("DH", sJambSize, sCompVL, sXJBTolerance, bApplyKerf, oXJBSettings)
                        Else
                            sCompVL = 0.6875
                            WoodAddExtensionJambParts_GetXJBInfo("CS", sJambSize, sCompVL, sXJBTolerance, bApplyKerf, oXJBSettings)
                        End If

                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(sCompVL, sCompVL, sCompVL, sCompVL, _
                                                                           sDHTOffsetSill, sDHTOffsetSide, sDHTOffsetHead, sDHTOffsetSide, _
                                                                           "", "", "", _
                                                                           "HD", "HD", "HD", "HD", "HD", "HD", "SL", _
                                                                           "SL", "SL", "", "", oXJBSettings.CompSettings)
                    End If
                End If

                ' VB evaluates And before Or. A "Window" list always qualifies; otherwise the
                ' full-depth answer must start with "Yes" and "Jambs Applied" must neither contain
                ' "No" nor equal "Component Back-Order". Any settings that received a profile are
                ' then put on the frame, overriding earlier False values.
                If oWListInfo.strWListName = "Window" Or strJambAllUnitsIndividuallyToFullDepth.StartsWith("Yes") And Not (strJambsApplied.Contains("No") Or _
                    strJambsApplied = "Component Back-Order") Then
                    If oAdapterSettings.Profile <> "" Then oAdapterSettings.AddToFrame = True
                    If oXJBSettings.Profile <> "" Then oXJBSettings.AddToFrame = True
                End If

                ' Octagon units reset two construction types on both settings to Standard, whether
                ' or not they received a profile.
                If oWindow.Shape = WindowTypes.Octagon Then
                    oXJBSettings.CompSettings.PolyTrapSSide = ConstructionType.Standard
                    oXJBSettings.CompSettings.PolyPointSill = ConstructionType.Standard
                    oAdapterSettings.CompSettings.PolyTrapSSide = ConstructionType.Standard
                    oAdapterSettings.CompSettings.PolyPointSill = ConstructionType.Standard
                End If

                ' Kerf is flagged on only one output: the extension when it has a profile,
                ' otherwise the adapter. Settings without a profile never get it.
                If bApplyKerf Then
                    If oXJBSettings.Profile <> "" Then
                        oXJBSettings.AddKerf = True
                    ElseIf oAdapterSettings.Profile <> "" Then
                        oAdapterSettings.AddKerf = True
                    End If

                End If
            End If
        End If
    End Sub

End Class
