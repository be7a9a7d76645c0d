' Works out wood extension jamb (XJB) inputs for the bill of materials: frame thicknesses for
' casement-style units, per-window XJB info for a mull group, the jamb tolerance, the basic jamb
' depth, and a fixed typical thickness. Each function reads configurator answers through
' GetQuestionCurrentBackEndValue, at unit level or at the parent wrapping level, and sorts units
' with the CC_ product checks. The mull-group builder feeds GetBasicJambDepth with bUseSmallerSize
' set to True and also uses the prefixed unit profile. No state is shared between calls; results
' come back as return values or ByRef outputs.
Imports System.Math
Imports WeltaRia
Imports WeltaRia.Helpers.CommonConstants
Imports WeltaRia.Universals
Partial Public Class BillOfMaterials_Wrapping

         Inherits VSAPKLibrary


    ''' <summary>
    ''' Returns True only when all three frame thicknesses come out above zero, and in that case
    ''' also sets strJambSurface to "Locator". On False every ByRef output is left at zero or an
    ''' empty string, so callers can rely on them either way.
    ''' </summary>
    Private Function WoodAddExtensionJambParts_GetXJBAndAdapterSettings_GetWoodCasementFrameSize(ByVal oWindow As AWindow, _
                                                                                                  ByRef sFrameSillT As Single, _
                                                                                                  ByRef sFrameSideT As Single, _
                                                                                                  ByRef sFrameHeadT As Single, _
                                                                                                  ByRef strJambSurface As String _
                                                                                                  ) As Boolean
        '*************************************************************************************
        '*** This Function follows PK Answer Manual logic under :
        '***   "BoM List / Add Extension Jamb Parts tab / "Add Wood Extension Jamb Parts" button / Rules
        '*** to look up the XJB and size for Casement Systems only
        '*** Based on script PK1_2 Calculate XJB And Adapter Settings.vbs
        '*************************************************************************************
        Dim bReturnValue As Boolean = False

        ' Outputs are cleared first so that a unit which matches no branch below reports zero
        ' thicknesses rather than values left over from an earlier call.
        sFrameSillT = 0 : sFrameSideT = 0 : sFrameHeadT = 0
        strJambSurface = ""
        ' And binds tighter than Or, so the complementary-product check applies only to VistaLuxe
        ' Collection; Heritage, Classic and Ultra qualify on series name alone.
        If oWindow.SeriesName = "Heritage Series" Or oWindow.SeriesName = "Classic Series" Or _
                oWindow.SeriesName = "Ultra Series" Or oWindow.SeriesName = "VistaLuxe Collection" And CC_IsComplementaryProducts(oWindow) Then
            Dim bIsDoorTransom As Boolean = False
            Dim bIsFrenchCasement As Boolean = False
            Dim bIsSlidingDoorTransom As Boolean = False
            Dim bIsAwningCasementTransom As Boolean = False
            Dim strFrameType As String = ""
            Dim strModel As String = ""
            Dim strHinging As String = ""
            Dim strVintage As String = ""
            Dim bIsWithCasement As Boolean = False
            Dim strUnitProfile_WithPrefix As String = ""
            bIsDoorTransom = CC_IsSwingingDoorTransom(oWindow)
            bIsFrenchCasement = CC_IsFrenchCasement(oWindow)
            bIsSlidingDoorTransom = CC_IsSlidingDoorTransom(oWindow)
            bIsAwningCasementTransom = CC_IsCasementAwningTransom(oWindow)
            strFrameType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True, "")
            strModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
            strHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
            strVintage = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True, "")
            bIsWithCasement = False
            ' Same six-way casement family test as in GetBasicJambDepth; keep both lists in step
            ' so the two functions classify a unit the same way.
            If CC_IsCasement(oWindow) Or CC_IsAwning(oWindow) Or _
                    CC_IsCasementAwningPicture(oWindow) Or CC_IsFrenchCasement(oWindow) Or _
                    CC_IsCasementBow(oWindow) Or CC_IsCasementBay(oWindow) Then
                bIsWithCasement = True
            End If
            ' The prefixed profile string is searched for "706", "CSS" and "CDS" below, so the
            ' prefix matters for those Contains checks.
            strUnitProfile_WithPrefix = WoodAddExtensionJambParts_GetUnitProfileWithPrefix(oWindow)
            ' Qualifies casement-family units, casement/awning transoms, and sliding or swinging
            ' door transoms whose model mentions Push Out or Crank Out. In the first inner branch,
            ' And again binds first: "EP Crank Out" qualifies with any hinging, but "EP Push Out"
            ' needs hinging "S" or empty. Branches are tried in order, so an Ultra or VistaLuxe EP
            ' or XL model never reaches the 706 branch.
            If bIsWithCasement Or bIsAwningCasementTransom Or _
                    ((bIsSlidingDoorTransom Or bIsDoorTransom) And _
                    (strModel.Contains("Push Out") Or strModel.Contains("Crank Out"))) Then
                ' Use no extension jambs for Direct Set
                If (oWindow.SeriesName = "Ultra Series" Or oWindow.SeriesName = "VistaLuxe Collection") And _
                        (strModel.Contains("EP Crank Out") Or _
                        strModel.Contains("EP Push Out") And _
                        (strHinging = "S" Or strHinging = "")) And _
                        Not strFrameType.Contains("Direct Set") Then
                    '  X Crank Out and Inswing THimg uses the Crank Out Casement FD.
                    '  E Push Out / Slider / Hinge uses the Crank Out Casement FD.
                    sFrameSillT = 1.4375 : sFrameSideT = 1.4375 : sFrameHeadT = 1.4375

                ElseIf (oWindow.SeriesName = "Ultra Series" Or oWindow.SeriesName = "VistaLuxe Collection") And _
                        strModel.Contains("XL Crank Out") And _
                        Not strFrameType.Contains("Direct Set") Then
                    ' XL Crank Out uses one thickness of 1.625 on sill, sides and head.
                    sFrameSillT = 1.625 : sFrameSideT = 1.625 : sFrameHeadT = 1.625
                    '  XL Casement (4-9/16" Frame Depth)
                ElseIf (oWindow.SeriesName = "Ultra Series" Or oWindow.SeriesName = "VistaLuxe Collection") And _
                        (bIsWithCasement Or strUnitProfile_WithPrefix.Contains("706")) Then
                    ' Starts at 1.125 on every side. For shapes other than the arch top, arch top
                    ' picture and 45-degree seat, a casement or a CSS profile raises the sill.
                    ' When the branch was entered only through a "706" profile, the sill is raised
                    ' only if the profile also contains "CSS".
                    sFrameSillT = 1.125 : sFrameSideT = 1.125 : sFrameHeadT = 1.125
                    '  706 Casement (2-1/4" Frame Depth)
                    If Not (oWindow.Shape = gcArchTop Or oWindow.Shape = gcArchTopPicture Or _
                            oWindow.Shape = gc45DegreeSeat) Then
                        '  These shapes takes a 1-7/16” XJB
                        If bIsWithCasement Or strUnitProfile_WithPrefix.Contains("CSS") Then
                            '  CSS Casement (3-9/16" Frame Depth)
                            sFrameSillT = 1.4375
                            ' Only rectangles get the raised head. For example, a rectangular
                            ' Ultra casement ends with sill 1.4375, sides 1.125 and head 1.4375,
                            ' while a non-rectangular one keeps a 1.125 head.
                            If oWindow.Shape = gcRectangle Then sFrameHeadT = 1.4375
                        End If
                    End If

                ElseIf (strUnitProfile_WithPrefix.Contains("CDS")) Then
                    '  CDS Casement (2-9/16" Profile)
                    sFrameSillT = 1.0625 : sFrameSideT = 1.0625 : sFrameHeadT = 1.0625

                ElseIf (oWindow.SeriesName = "Classic Series" Or oWindow.SeriesName = "Heritage Series") And _
                        (bIsWithCasement Or strUnitProfile_WithPrefix.Contains("CSS")) Then
                    ' This branch is reached only when the earlier CDS branch did not match, so
                    ' any profile containing "CDS" gets 1.0625 whatever its series. Here the sides
                    ' and head stay at 1.0625 and only the sill can change.
                    sFrameSillT = 1.0625 : sFrameSideT = 1.0625 : sFrameHeadT = 1.0625
                    ' The inner test repeats the branch condition, so every Classic or Heritage
                    ' unit outside the three listed shapes ends with a 1.4375 sill.
                    If Not (oWindow.Shape = gcArchTop Or oWindow.Shape = gcArchTopPicture Or _
                            oWindow.Shape = gc45DegreeSeat) Then
                        '  These shapes takes a 1-7/16” XJB
                        If strUnitProfile_WithPrefix.Contains("CSS") Or bIsWithCasement = True Then
                            '  CSS Casement (3-9/16" Frame Depth)
                            sFrameSillT = 1.4375
                        End If
                    End If
                End If
                '  These products do not take an adapter
                If sFrameSillT > 0 And sFrameSideT > 0 And sFrameHeadT > 0 Then
                    ' A unit that passed the outer filters but matched no inner branch, for
                    ' example an Ultra door transom with no 706, CSS or CDS profile, still has
                    ' zeros here and returns False.
                    bReturnValue = True
                    ' "Locator" is the only surface value this function ever sets.
                    strJambSurface = "Locator"
                End If
            End If
        End If

        Return bReturnValue
    End Function

    ''' <summary>
    ''' Builds one info record per window in the sub-mull group, keyed by the window itself. A
    ''' window listed twice in WIDs would make Dictionary.Add throw. An empty group returns an empty
    ''' dictionary.
    ''' </summary>
    Private Function WoodAddExtensionJambParts_GetMilenixWoodXJBInfoWindowForSMG(ByVal oSMG As MullHelpers.SubMullGroup) _
                                            As Dictionary(Of AWindow, clsMilenixWoodXJBInfoWindow)
        '********************************************************************
        ' Based on script : PK1_2 Get Milenix Wood XJB Info From Window.vbs
        '********************************************************************
        Dim dictReturnValue As New Dictionary(Of AWindow, clsMilenixWoodXJBInfoWindow)
        Dim bIsDoor As Boolean, bIsWindowWithFloorSill As Boolean
        Dim bIsCornerRightSide As Boolean, bIsCornerLeftSide As Boolean
        Dim oWin As AWindow
        Dim oXJBInfoWindow As clsMilenixWoodXJBInfoWindow
        For Each oWin In oSMG.WIDs
            ' Init
            bIsDoor = CC_IsDoor(oWin) : bIsWindowWithFloorSill = CC_IsWindowWithFloorSill(oWin)
            bIsCornerRightSide = CC_IsCornerOnRightSide(oWin)
            bIsCornerLeftSide = CC_IsCornerOnLeftSide(oWin)

            ' A fresh record per window keeps entries from sharing field values.
            oXJBInfoWindow = New clsMilenixWoodXJBInfoWindow
            oXJBInfoWindow.bAcceptsAdapter = WoodAddExtensionJambParts_DoesUnitAcceptAdapters(oWin)
            ' The two-piece-frame check is given the record's own force-if-mull field as its
            ' second argument.
            oXJBInfoWindow.bTwoPieceFrame = WoodAddExtensionJambParts_IsTwoPieceFrame(oWin, oXJBInfoWindow.bTwoPieceFrame_ForceIfMull)
            oXJBInfoWindow.bBoxedIndividually = WoodAddExtensionJambParts_IsUnitBoxedIndividually(oWin)
            oXJBInfoWindow.bFrameAllocatedJambs = WoodAddExtensionJambParts_IsUnitWithFrameAllocatedJambs(oWin)
            ' True asks for the smaller size, so transom cases that choose between depths report
            ' 2.4375 or 1.75 instead of 4.5625.
            oXJBInfoWindow.sBaseJambDepth = WoodAddExtensionJambParts_GetBasicJambDepth(oWin, True)
            oXJBInfoWindow.strUnitProfileWithPrefix = WoodAddExtensionJambParts_GetUnitProfileWithPrefix(oWin)

            ' Keys are AWindow references, so lookups must use the same window objects found in
            ' oSMG.WIDs.
            dictReturnValue.Add(oWin, oXJBInfoWindow)

        Next
        Return dictReturnValue
    End Function


    ''' <summary>
    ''' Returns 0, 1/64 or 1/16. The first window's wrapping and sub-mull group stand for the whole
    ''' job, so common.Windows must hold at least one window once the series scan has run.
    ''' </summary>
    Private Function WoodAddExtensionJambParts_GetXJBTolerance(ByVal common As AVSACommon) As Single
        '********************************************************************
        ' Based on script : PK1_2 Get Adapter And XJB Tolerance.vbs
        '********************************************************************
        Dim sTolerance As Single = 0
        Dim bIsXADesignApp As Boolean = False
        ' One window of the "Vivante Windows and Doors" series anywhere in the job skips every
        ' rule below, and the tolerance stays 0.
        For Each window As AWindow In common.Windows
            If window.SeriesName = "Vivante Windows and Doors" Then bIsXADesignApp = True
        Next
        If Not bIsXADesignApp Then
            ' The base tolerance of 1/16 applies only when the wrapping answer "Jambs Exact" is
            ' "No"; otherwise it starts at 0 and the group checks are skipped.
            If GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jambs Exact", True, "") = "No" Then
                sTolerance = 1 / 16
            End If
            ' Without a sub-mull group the door and screen checks are skipped, but the
            ' detached-configuration rule further down still applies.
            Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(common.Windows(0))
            If oSMG IsNot Nothing Then
                If sTolerance > 0 Then
                    Dim iInswingCount As Integer = 0, ioneWIDHasSuperScreen As Integer = 0
                    Dim bIsSupportedCXDoor As Boolean = False
                    For Each oWin As AWindow In oSMG.WIDs
                        ' Only exterior doors of Heritage, Classic or Ultra count toward the
                        ' inswing total, while the recessed-head screen answer is counted on every
                        ' window in the group.
                        bIsSupportedCXDoor = (oWin.SeriesName = "Heritage Series" Or oWin.SeriesName = "Classic Series" Or oWin.SeriesName = "Ultra Series") _
                                        And CC_IsExteriorDoor(oWin)
                        If bIsSupportedCXDoor And GetQuestionCurrentBackEndValue(oWin, "Unit", "Operation", True, "") = "Inswing" Then iInswingCount += 1
                        ' not really a casement door.. but these doors are built in same manner
                        If (GetQuestionCurrentBackEndValue(oWin, "Hardware-Accessories", "Retractable Screen with Recessed Head Location", True, "") = "Yes") Then ioneWIDHasSuperScreen += 1
                    Next
                    ' The tolerance is dropped when a multi-unit group mixes inswing doors with
                    ' other units, or when any unit has the screen. For example, 3 units with 1
                    ' inswing door gives 0, while 3 of 3 inswing keeps 1/16. The screen count is
                    ' an Integer, so any nonzero count counts as true.
                    If (iInswingCount > 0 And oSMG.WIDs.Count > 1 And iInswingCount <> oSMG.WIDs.Count) Or ioneWIDHasSuperScreen Then sTolerance = 0 'No Adapter is needed
                End If
            End If
            Dim strHeadAndSeatBoard As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Head and Seat Board", True, "")
            ' This runs after the group checks and overrides them. A gcDet or gcDetDet
            ' configuration whose head and seat board is not "Walk Out" always ends at 1/64, even
            ' when the tolerance was 0 or 1/16.
            If (common.Windows(0).ProductConfiguration = gcDet Or common.Windows(0).ProductConfiguration = gcDetDet) And _
                    strHeadAndSeatBoard <> "Walk Out" Then 'With mullion or not...
                sTolerance = 1 / 64
            End If
        End If
        Return sTolerance
    End Function

    ''' <summary>
    ''' Starts from the wrapping's Jamb Base answer and then, by series and product type, may
    ''' replace it with a fixed depth. bUseSmallerSize only matters for transom profiles that offer
    ''' two depths, and for the VistaLuxe matched-nail-fin case.
    ''' </summary>
    Public Function WoodAddExtensionJambParts_GetBasicJambDepth(ByVal oW As WeltaRia.AWindow, _
                                                                ByVal bUseSmallerSize As Boolean) As Single
        '********************************************************************
        ' Based on script : PK1_2 Get Basic Jamb Depth.vbs
        '********************************************************************
        Dim fReturnValue As Single = 0
        Dim bIsSlidingDoor As Boolean, bIsSlidingDoorTransom As Boolean, bIsExteriorDoor As Boolean, bIsDoorTransom As Boolean
        Dim bIsDoubleSingleHungTransom As Boolean, bIsCasementAwningTransom As Boolean
        Dim strJambBase As String, strTraditionalJambExtension As String, strModel As String, strFrameType As String
        Dim strFrameThickness As String, strOperation As String, strLeafSideliteOperation As String
        Dim bIsRadiusHead As Boolean, bIsWithCasement As Boolean
        Dim strProfileWithoutPrefix As String, strProfileWithPrefix As String, strProfileStringValue As String, bIsComplementaryProduct As Boolean
        Dim oSMG As MullHelpers.SubMullGroup
        Dim bHasVistaLuxeComp_MatchedNailFin As Boolean, bHasVistaLuxeComp_MatchedNailFin_SMG As Boolean
        Dim bHasFlangeTradFullFrame_SMG As Boolean
        Dim strFrameStyle As String
        bHasFlangeTradFullFrame_SMG = False
        bHasVistaLuxeComp_MatchedNailFin_SMG = False

        strJambBase = GetQuestionCurrentBackEndValue(oW.ParentWrapping, "Casing-Jambs-Trim", "Jamb Base", False, "")
        strTraditionalJambExtension = GetQuestionCurrentBackEndValue(oW.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
        bIsSlidingDoor = CC_IsSlidingDoor(oW)
        bIsSlidingDoorTransom = CC_IsSlidingDoorTransom(oW)
        bIsExteriorDoor = CC_IsExteriorDoor(oW)
        bIsDoorTransom = CC_IsSwingingDoorTransom(oW)
        bIsDoubleSingleHungTransom = CC_IsDoubleSingleHungTransom(oW)
        bIsCasementAwningTransom = CC_IsCasementAwningTransom(oW)
        strModel = GetQuestionCurrentBackEndValue(oW, "Unit", "Model", True, "")
        ' In the branches below this answer is compared with "Yes", and that comparison decides
        ' whether Heritage units take the 2-7/16 casement depth.
        strProfileWithoutPrefix = GetQuestionCurrentBackEndValue(oW, "Unit", "Clad Profile", True, "") 'e.g.: 706 for Ultra
        strFrameType = GetQuestionCurrentBackEndValue(oW, "Unit", "Frame Type", True, "")
        strFrameThickness = GetQuestionCurrentBackEndValue(oW, "Unit", "Frame Thickness", True, "")
        strOperation = GetQuestionCurrentBackEndValue(oW, "Unit", "Operation", True, "")
        strLeafSideliteOperation = GetQuestionCurrentBackEndValue(oW, "Unit", "Sidelite Operation", True, "")
        bIsRadiusHead = CC_IsRadiusHead(oW)
        bIsWithCasement = False
        If CC_IsCasement(oW) Or CC_IsAwning(oW) Or _
                CC_IsCasementAwningPicture(oW) Or CC_IsFrenchCasement(oW) Or _
                CC_IsCasementBow(oW) Or CC_IsCasementBay(oW) Then
            bIsWithCasement = True
        End If

        ' The 706 checks use this display string rather than the back-end value, because the two
        ' can differ for complementary products, as the example comments show.
        strProfileStringValue = GetQuestionCurrentStringValue(oW, "Unit", "Profile", True)
        '  E.G. GetQuestionCurrentBackEndValue will return "CDHD" but GetQuestionCurrentStringValue will return "VLIDCDHD"
        '  E.G. GetQuestionCurrentBackEndValue will return "CDHD" but GetQuestionCurrentStringValue will also return "CDHD" for non complementary Vistaluxe
        '  Styles like VLIDWDHDNF, VLIDCDHDSS, VLIDWSHSH
        strProfileWithPrefix = WoodAddExtensionJambParts_GetUnitProfileWithPrefix(oW)
        bIsComplementaryProduct = CC_IsComplementaryProducts(oW)
        bHasVistaLuxeComp_MatchedNailFin = CC_IsVistaLuxeComplementaryWithMatchedNailFin(oW)
        ' The group scan sets its flags if any unit in the sub-mull group matches. With no group,
        ' both group flags stay False.
        oSMG = MullHelpers.GetSMGFromWindow(oW)
        If oSMG IsNot Nothing Then
            For Each oWin As AWindow In oSMG.WIDs
                If CC_IsVistaLuxeComplementaryWithMatchedNailFin(oWin) Then
                    bHasVistaLuxeComp_MatchedNailFin_SMG = True
                End If
                ' When unit profile is one with fix flange, fin extension, adapter jbds
                ' Flange: has Flange Extension
                ' Fin: has Fin Extensions
                ' Adapter: does not have any jamb depth... it has Jamb Base Chase (JBC)
                ' JBC will be added only when Jamb Depth and JBC 's are not the same.
                strFrameStyle = GetQuestionCurrentBackEndValue(oWin, "Unit", "Frame Style", True, "")
                ' An "Accent Plus" or "Accent 2.0" frame style anywhere in the group switches the
                ' nail-fin adjustment from -1/4 to +1/8.
                If strFrameStyle.Contains("Accent Plus") Or strFrameStyle.Contains("Accent 2.0") Then
                    bHasFlangeTradFullFrame_SMG = True
                End If
            Next
        End If

        ' Every branch that assigns a fixed depth below discards this starting value, and the
        ' stucco deduction with it.
        fReturnValue = Frac2Num(strJambBase)

        If strTraditionalJambExtension = "Stucco Casing (B8329)" Then
            'Deduct amount
            fReturnValue -= 1.25
        End If

        ' The adjustment is added here and subtracted again at the end. It cancels when no branch
        ' overwrites the value, but shifts any fixed depth. For example, 2.4375 with an adjustment
        ' of -1/4 returns 2.6875, and with +1/8 returns 2.3125.
        Dim dJmbBaseAdj As Single = 0
        If bHasVistaLuxeComp_MatchedNailFin Then
            '' change as Jamb Depth will become 2-7/8 for Green Square and 2-1/8 for Red Square 
            If bHasFlangeTradFullFrame_SMG Then
                dJmbBaseAdj = 1 / 8
            Else
                dJmbBaseAdj = (-1 / 4)
            End If
        End If
        fReturnValue += dJmbBaseAdj
        ' Non-complementary VistaLuxe gets 2.78125 unless it is an inswing exterior door whose
        ' sidelite operation is not "Fixed - Direct Set", or an inswing door transom that is not
        ' Direct Set; those keep the base value.
        If ((oW.SeriesName = "VistaLuxe Collection") And (Not bIsComplementaryProduct)) Then
            'now vistbaexclude_disp is based on jamb_exact, like others
            'so if jamb_exact = NO  then we do not combine base with 3.050"
            'if Jamb Exact is Yes then vistbaexclude_exp always =0
            If Not ((oW.SeriesName = "VistaLuxe Collection") AndAlso _
               (strOperation = "Inswing") AndAlso _
               (((bIsExteriorDoor) And (strLeafSideliteOperation <> "Fixed - Direct Set")) Or _
               ((bIsDoorTransom) And (strFrameType <> "Direct Set")))) Then
                ' When the group has a matched nail fin, the fixed depth is used only for the
                ' smaller-size request. Otherwise it is always used.
                If (bHasVistaLuxeComp_MatchedNailFin_SMG And bUseSmallerSize) Or _
                            (Not bHasVistaLuxeComp_MatchedNailFin_SMG) Then
                    fReturnValue = 2.78125  '2-25/32"
                    'Answer manual 2.76" is a formula to achieve 2-25/32 height * 100 + 125 ((2-25/32 * 100) + 125)/100 = 2.78125
                End If
            End If

        ElseIf (bIsSlidingDoor) And (oW.SeriesName = "Heritage Series") And (strFrameThickness <> "2 1/4""") Then
            ' Heritage sliding doors with any frame thickness other than 2 1/4" get 5. All other
            ' sliding doors fall through and keep the base.
            fReturnValue = 5
            'Changes needed for Classic, Heritage Sliding Door Transoms with traditional extension jambs.
        ElseIf bIsSlidingDoorTransom Then
            'QGE-20160113-0001 case EHJ Casing-Jam-Trim, eliminate base jamb dim change in Open(Ultra) when Flange Vs. Traditional Extn Jambs were changed from tFFF Vs. Flange to tFFF vs. tFF.
            If oW.SeriesName = "Classic Series" Or oW.SeriesName = "Heritage Series" And strProfileWithoutPrefix = "Yes" Then
                fReturnValue = 2.4375  '2-7/16 casement
            ElseIf oW.SeriesName = "Ultra Series" Or oW.SeriesName = "VistaLuxe Collection" Then
                ' Ultra and VistaLuxe sliding door transoms with a 706 profile get 2.75; all
                ' others get 3.5.
                If strProfileStringValue.Contains("706") Then
                    fReturnValue = 2.75  'make behvad as casement Open
                Else
                    fReturnValue = 3.5
                End If
            ElseIf oW.SeriesName = "Heritage Series" Then
                fReturnValue = 3.5
            End If
        ElseIf (bIsDoorTransom) And (strModel <> "Match Inswing Door Profile") And Not strProfileWithPrefix.StartsWith("VLID") Then
            ' Door transoms with a "Match Inswing Door Profile" model or a VLID-prefixed profile
            ' skip this whole block and keep the adjusted base value.
            If oW.SeriesName = "Classic Series" Or oW.SeriesName = "Heritage Series" And strProfileWithoutPrefix = "Yes" Then
                '  For Classic and Heritage Transom
                If strModel = "Match Traditional Profile" Then
                    ' Only C134SS-107, or CDHDS on a radius head, offers a choice of depth. Every
                    ' other traditional-profile transom gets 4-9/16.
                    If strProfileWithPrefix = "C134SS-107" Or (strProfileWithPrefix = "CDHDS" And bIsRadiusHead = True) Then
                        If bUseSmallerSize Then
                            fReturnValue = 2.4375   '2-7/16 casement
                        Else
                            fReturnValue = 4.5625   '4-9/16
                        End If
                    Else
                        fReturnValue = 4.5625   '4-9/16
                    End If
                Else
                    '  "Match Inswing Door Profile"
                    fReturnValue = 2.4375   '2-7/16 casement
                End If
            ElseIf oW.SeriesName = "Ultra Series" Or oW.SeriesName = "VistaLuxe Collection" Then
                If strModel = "Match Traditional Profile" Then
                    ' Rectangular Sash Set transoms always get 4-9/16, whatever the size request.
                    If strFrameType = "Sash Set" And oW.Shape = gcRectangle Then
                        fReturnValue = 4.5625   '4-9/16
                    Else
                        If bUseSmallerSize Then
                            fReturnValue = 2.4375   '2-7/16 casement
                        Else
                            fReturnValue = 4.5625   '4-9/16
                        End If
                    End If
                Else
                    '  "Match Inswing Door Profile"
                    If strProfileStringValue.Contains("706") Then
                        fReturnValue = 2.75 'make behvad as casement Open
                    Else
                        fReturnValue = 3.5
                    End If
                End If
            ElseIf oW.SeriesName = "Heritage Series" Then
                If strModel = "Match Traditional Profile" Then
                    ' The WDHDS and W134SS profiles use 1.75 as their smaller size instead of the
                    ' 2-7/16 casement depth.
                    If strProfileWithPrefix = "WDHDS" Or strProfileWithPrefix = "W134SS" Then
                        If bUseSmallerSize = True Then
                            fReturnValue = 1.75
                        Else
                            fReturnValue = 4.5625   '4-9/16
                        End If

                    Else
                        fReturnValue = 4.5625   '4-9/16
                    End If
                Else
                    ' Match Inswing Door Profile
                    fReturnValue = 3.5
                End If
            End If
        ElseIf (bIsDoubleSingleHungTransom) Then
            ' Checks run in order of profile first (WDHDS/W134SS, then C134SS-107 or radius-head
            ' CDHDS), then series. Only Ultra has further cases: a rectangular Sash Set gets 5 for
            ' "Match XL Sterling Profile" and 4-9/16 otherwise, whatever the size request.
            If strProfileWithPrefix = "WDHDS" Or strProfileWithPrefix = "W134SS" Then
                If bUseSmallerSize Then
                    fReturnValue = 1.75
                Else
                    fReturnValue = 4.5625   '4-9/16
                End If

            Else
                '#1918
                If strProfileWithPrefix = "C134SS-107" Or (strProfileWithPrefix = "CDHDS" And bIsRadiusHead = True) Then
                    If bUseSmallerSize Then
                        fReturnValue = 2.4375   '2-7/16 casement
                    Else
                        fReturnValue = 4.5625   '4-9/16
                    End If
                Else
                    If oW.SeriesName = "Ultra Series" Then
                        If strFrameType = "Sash Set" And oW.Shape = gcRectangle Then
                            If strModel = "Match XL Sterling Profile" Then
                                fReturnValue = 5
                            Else
                                fReturnValue = 4.5625   '4-9/16
                            End If
                        ElseIf bUseSmallerSize Then
                            fReturnValue = 2.4375   '2-7/16 casement
                        Else
                            If strModel = "Match XL Sterling Profile" Then
                                fReturnValue = 5
                            Else
                                fReturnValue = 4.5625   '4-9/16
                            End If
                        End If
                    Else
                        fReturnValue = 4.5625   '4-9/16
                    End If
                End If
            End If
        ElseIf (bIsWithCasement) Or (bIsCasementAwningTransom) Then
            ' Classic, or Heritage with Clad Profile "Yes", gets 2-7/16. Ultra EP and XL models
            ' get 3.25, other Ultra models get 2.75, and remaining Heritage units get 3.5.
            ' Casements of any other series keep the base value.
            If oW.SeriesName = "Classic Series" Or oW.SeriesName = "Heritage Series" And strProfileWithoutPrefix = "Yes" Then
                fReturnValue = 2.4375   '2-7/16 casement
            ElseIf oW.SeriesName = "Ultra Series" Then
                If strModel.Contains("EP Crank Out") Or strModel.Contains("EP Push Out") Or strModel.Contains("XL Crank Out") Then
                    fReturnValue = 3.25
                Else
                    fReturnValue = 2.75
                End If
            ElseIf oW.SeriesName = "Heritage Series" Then
                fReturnValue = 3.5
            End If
        End If
        ' Removes the nail-fin adjustment added earlier, so a base value passes through unchanged
        ' and a fixed depth is shifted by the opposite amount.
        fReturnValue -= dJmbBaseAdj
        ' Assigning to the function name sets the return value.
        WoodAddExtensionJambParts_GetBasicJambDepth = fReturnValue
    End Function

    ''' <summary>
    ''' Returns the constant 0.625 on every call; it reads no unit or wrapping answers.
    ''' </summary>
    Public Function WoodAddExtensionJambParts_GetXJBInfo_TypicalThicknesss() As Single
        '********************************************************************
        ' Based on script : PK1_2 Get XJB Info.vbs
        '********************************************************************
        WoodAddExtensionJambParts_GetXJBInfo_TypicalThicknesss = 0.625
    End Function

End Class
