' Works out the priced lengths of a component part (casing, jambs, stops, glazing bead and
' similar) for a window or door unit, and returns one of four results, Length1, Length2, Length2UD
' or Length3, chosen by strReturn. It reads the unit's option answers, answers from the top-level
' unit's wrapping, a set of product-type flags and several shared custom values, then runs a
' series of separate If blocks in a fixed order. A later block can overwrite what an earlier one
' set, so the last block that matches decides the value. Nearly every length is a sum of unit or
' mull-box widths and heights divided by 12.
Imports System.Exception
Imports System.Math


Imports System.Data.SqlClient

Imports ZALDETIA.BuildingBlocks
Imports ZALDETIA.CalculatorFunctions
Imports TormeVex
Imports ZALDETIA.CustomsModuleLibrary
Imports ZALDETIA.DataExchange
Imports ZALDETIA.DataLayer
Imports ZALDETIA.GlassOptimization
Imports ZALDETIA.GlassOptimization2016
Imports ZALDETIA.Interface
Imports WeltaRia
Imports WeltaRiaLibrary
Imports WeltaRiaLibrary2012
Imports WeltaRiaMacroLibrary
Imports WeltaRiaScripts
Imports WeltaRiaScripts2012
Imports ZALDETIA.ReportEngine
Imports ZALDETIA.VectorDTN
Imports ZALDETIA.VisualStudioForApplications
Imports ZALDETIA.VisualStudioForApplications2012
Imports ZALDETIA.Windows

Imports VB = Microsoft.VisualBasic

#Region "TaldaNix_2021"

Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary

#Region "New Pricing"

    '1E0022825 8/14/2014 New Eggshell Pricing Components
    Private Function ComponentPartLength(ByVal oCommon As VSACommon, ByVal oWindow As Window, ByVal strReturn As String)

        'Gets the Overall box length for BOGS frames
        Dim rubWindow As Window = oWindow
        ' Climbs the ParentWindow chain to the topmost window, because the casing and trim answers
        ' below are read from that window's ParentWrapping; a unit with no parent uses itself.
        Do Until rubWindow.ParentWindow Is Nothing
            rubWindow = rubWindow.ParentWindow
        Loop
        ' The declaration gives all four results the type Single, and each starts at 0, so any
        ' result that no block assigns is returned as 0.
        Dim lngLength1, lngLength2, lngLength2UD, lngLength3 As Single
        lngLength1 = 0
        lngLength2 = 0
        lngLength2UD = 0
        lngLength3 = 0
        Dim oWrapping As WeltaRia.AVSAWrapping = rubWindow.ParentWrapping
        Dim strSeries As String = oWindow.SeriesName
        Dim lngWidth, lngHeight As Single

        Dim strPanel As String = CustomString("ReturnComponentLookup", oCommon, oWindow)

        ' Piece, part and finish answers come from the unit itself, while the casing answers below
        ' come from the wrapping. Every later test compares these strings exactly, so the answer
        ' values must match the spelling used here character for character.
        Dim strWhichPiece As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Which Piece", True) 'Head, Side, Radius Piece Only, Left, Right, Sill, Complete Set
        Dim strUnitPartType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Which Part", True) 'Frame, Casing, Sash
        Dim strProductType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
        Dim strComponentPart As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part", True)
        Dim strFinishInt As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Finish", True)
        Dim strFinishExt As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True)
        Dim strExtCasingAccessories As String = GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
        Dim strIntCasingAccessories As String = GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories", True)
        Dim strSillNosing As String = GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Sill Nosing", True)
        Dim strCasingAll4Sides As String = GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Casing All 4 Sides", True)
        Dim strBackBevel As String = GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Back Bevel", True)
        Dim strBackBand As String = GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Back Band", True)
        Dim strHorns As String = GetQuestionCurrentBackEndValue(oWrapping, "Casing-Jambs-Trim", "Extended Horns", True)

        ' Each product flag is evaluated once, up front, and each is independent, so several can
        ' be true together (for example a window that is both casement and venting). The branch
        ' order below decides which flag wins.
        Dim blnSS As Boolean = CC_IsSingleSlider(oWindow)
        Dim blnDS As Boolean = CC_IsDoubleSlider(oWindow)
        Dim blnTS As Boolean = CC_IsTripleSlider(oWindow)
        Dim blnSD As Boolean = CC_IsSlidingDoor(oWindow)
        Dim blnLatitude As Boolean = CC_IsLatitude(oWindow)
        Dim blnWQ As Boolean = CC_IsWindquest(oWindow)
        Dim blnDH As Boolean = CC_IsDoubleHung(oWindow)
        Dim blnSH As Boolean = CC_IsSingleHung(oWindow)
        Dim blnOneWide As Boolean = CC_IsOneWide(oWindow)
        Dim blnTwoWide As Boolean = CC_IsTwoWide(oWindow)
        Dim blnThreeWide As Boolean = CC_IsThreeWide(oWindow)
        Dim blnFourWide As Boolean = CC_IsFourWide(oWindow)
        Dim blnComponentParts_ExtCasing As Boolean = CC_IsComponentPartsExtCasing(oWindow)
        Dim blnComponentParts_IntCasing As Boolean = CC_IsComponentPartsIntCasing(oWindow)
        Dim blnComponentParts_ExtensionJambs As Boolean = CC_IsComponentPartsExtensionJambs(oWindow)
        Dim blnComponentParts_GlazingBead As Boolean = CC_IsComponentPartsGlazingBead(oWindow)
        Dim blnComponentParts_StopsOperatorCover As Boolean = CC_IsComponentPartsStopsOperatorCover(oWindow)
        Dim blnComponentParts_Stops As Boolean = CC_IsComponentPartsStops(oWindow)
        Dim blnComponentParts_OperatorCover As Boolean = CC_IsComponentPartsOperatorCover(oWindow)
        Dim blnWindow As Boolean = CC_IsWindow(oWindow)
        Dim blnExteriorDoor As Boolean = CC_IsExteriorDoor(oWindow)

        Dim blnCasement As Boolean = CC_IsCasementProduct(oWindow)
        Dim blnCasementTransomPicture As Boolean = CC_IsCasementTransomPicture(oWindow)
        Dim blnVenting As Boolean = CC_IsAnyCSAWVenting(oWindow)

        Dim blnFoldingDoor As Boolean = CC_IsFoldingDoor(oWindow)
        Dim blnFoldingWindow As Boolean = CC_IsFoldingWindow(oWindow)
        Dim blnFoldingDoorOrWindow As Boolean = CC_IsFoldingDoorOrWindow(oWindow)

        Dim lngRO_Height As Single = CSSharedFunctions.CustomValue("GetRoughOpeningHeight", oCommon, oWindow)
        Dim lngRO_Width As Single = CSSharedFunctions.CustomValue("GetRoughOpeningWidth", oCommon, oWindow)

        Dim decHead, decLeft, decRight, decSill As Single
        decHead = 0
        decLeft = 0
        decRight = 0
        decSill = 0

        Dim lngGlassWidth As Single
        Dim lngGlassHeight As Single
        Dim oLite As AWindow
        Dim oLites As WindowList
        ' Only the first glass sub-unit is sampled here; the glazing bead block further down walks
        ' every glass lite on its own.
        oLites = oWindow.SubUnits.GetByType(SubUnitTypes.Glass)
        lngGlassWidth = 0
        If oLites.Count > 0 Then
            oLite = oLites(0)
            lngGlassWidth = oLite.Width
            lngGlassHeight = oLite.Height
        End If

        Dim blnContainsMullflag As Boolean = CC_SMGContainsMullflag(oWindow)
        Dim blnCC_MultiWideCasementPricing As Boolean = CC_MultiWideCasementPricing(oWindow)
        Dim blnIsStandardAwning As Boolean = CC_IsStandardAwningMull(oWindow)
        Dim DecOverallBoxSizePerFtQty As Single
        ' The mull-box and overall UD sizes are fetched on every call, whatever branch runs later,
        ' because the casing blocks below may need them.
        DecOverallBoxSizePerFtQty = CSSharedFunctions.CustomValue("CalculateSMGOverallBoxSizePerFt", oCommon, oWindow)
        Dim lngMullBoxWidth, lngMullBoxHeight, lngOverallUDWidth As Single
        lngMullBoxWidth = CSSharedFunctions.CustomValue("CalculateSMGMullBoxWidth", oCommon, oWindow)
        lngMullBoxHeight = CSSharedFunctions.CustomValue("CalculateSMGMullBoxHeight", oCommon, oWindow)

        lngOverallUDWidth = CSSharedFunctions.CustomValue("GetSMGOverallUDWidth", oCommon, oWindow)

        Dim lngUnitWidth, lngUnitHeight As Single
        lngUnitWidth = oWindow.Width
        lngUnitHeight = oWindow.Height
        ' For mulled units, or units on multi-wide casement pricing, the unit size becomes the
        ' mull box size. Only the blocks that read lngUnitWidth/lngUnitHeight (window extension
        ' jambs, interior casing, exterior casing) see this; blocks that read oWindow.Width/Height
        ' still use the single unit's own size.
        If blnContainsMullflag = True Or blnCC_MultiWideCasementPricing = True Then
            lngUnitWidth = lngMullBoxWidth
            lngUnitHeight = lngMullBoxHeight
        End If

        ' Everything up to the fallback on Length1 runs only when a piece was chosen. The door
        ' block comes first, so its lengths can be replaced by the glazing bead, window jamb,
        ' casement and series blocks that follow.
        If strWhichPiece <> "" Then
            'These are pricing elements that are added on to the Extended Jamb.
            If (blnSD = True Or blnFoldingDoorOrWindow = True) And strWhichPiece <> "Complete Set" Then
                ' Each side takes the door's width (head, sill) or height (left, right) divided by
                ' 12. For example, a Head on a door 72 wide gives decHead = 6, and that value is
                ' returned as Length1.
                If strComponentPart = "Extension Jamb Base" Or blnComponentParts_ExtensionJambs = True Then
                    lngRO_Width = 0
                    If strWhichPiece = "Head" Or strWhichPiece = "Complete Set" Then decHead = (oWindow.Width / 12)
                    If strWhichPiece = "Left" Or strWhichPiece = "Complete Set" Then decLeft = (oWindow.Height / 12)
                    If strWhichPiece = "Right" Or strWhichPiece = "Complete Set" Then decRight = (oWindow.Height / 12)
                    If strWhichPiece = "Sill" Or strWhichPiece = "Complete Set" Then decSill = (oWindow.Width / 12)
                    If strWhichPiece = "Complete Set" And blnComponentParts_ExtensionJambs = False Then
                        lngLength1 = decHead
                        lngLength2 = decSill
                        lngLength2UD = decLeft + decRight
                    ElseIf strWhichPiece = "Complete Set" And blnComponentParts_ExtensionJambs = True Then
                        lngLength1 = decHead + decLeft + decRight
                    ElseIf strWhichPiece = "Head" Then
                        lngLength1 = decHead
                    ElseIf strWhichPiece = "Left" Then
                        lngLength1 = decLeft
                    ElseIf strWhichPiece = "Right" Then
                        lngLength1 = decRight
                    ElseIf strWhichPiece = "Sill" Then
                        lngLength1 = decSill
                    End If

                ElseIf strComponentPart = "Parting Stop" Or strComponentPart = "Parting Stop Base" Or strComponentPart = "Parting Stop Cap" Then
                    ' The parting stop head uses half the width, or a quarter under the AFA
                    ' interior finish. A combined set adds one height, and under AFA the total is
                    ' doubled. For example, with width 48 and height 60 under AFA: (12/12 + 60/12)
                    ' * 2 = 12.
                    If strFinishInt <> "AFA" Then
                        If strWhichPiece = "Head" Then
                            lngLength1 = ((oWindow.Width / 2) / 12)
                        ElseIf strWhichPiece = "Side" Then 'Confirmed Sides are Left, Right
                            lngLength1 = oWindow.Height / 12
                        ElseIf strWhichPiece = "Head and Side" Or strWhichPiece = "Complete Set" Then
                            lngLength1 = ((oWindow.Width / 2) / 12)
                            lngLength1 = lngLength1 + (oWindow.Height / 12)
                        End If
                    ElseIf strFinishInt = "AFA" Then
                        If strWhichPiece = "Head" Then
                            lngLength1 = ((oWindow.Width / 4) / 12)
                        ElseIf strWhichPiece = "Side" Then   'Confirmed Sides are Left, Right
                            lngLength1 = oWindow.Height / 12
                        ElseIf strWhichPiece = "Head and Side" Or strWhichPiece = "Complete Set" Then
                            lngLength1 = ((oWindow.Width / 4) / 12)
                            lngLength1 = lngLength1 + (oWindow.Height / 12)
                            lngLength1 = lngLength1 * 2
                        End If
                    End If
                ElseIf strComponentPart = "Blindstop" Then
                    ' Blindstop lengths are set only for one-wide units. Any other width leaves
                    ' Length1 at 0, so the fallback on Length1 later supplies the outline length.
                    If blnOneWide = True Then
                        If strWhichPiece = "Complete Set" Then
                            lngLength1 = (oWindow.Width + (oWindow.Height * 2)) / 12
                        ElseIf strWhichPiece = "Head" Then   'Confirmed Sides are Left, Right
                            lngLength1 = oWindow.Width / 12
                        ElseIf strWhichPiece = "Left" Or strWhichPiece = "Right" Then
                            lngLength1 = oWindow.Height / 12
                        End If
                    End If
                ElseIf strComponentPart = "Interior Stop" Then
                    ' The interior stop splits by how many units wide the product is. Complete
                    ' sets on two-, three- and four-wide units spread the total across two or
                    ' three length results rather than one.
                    If blnOneWide = True Then
                        If strWhichPiece = "Complete Set" Then
                            lngLength1 = (oWindow.Width + (oWindow.Height * 2)) / 12
                        ElseIf strWhichPiece = "Head" Then   'Confirmed Sides are Left, Right
                            lngLength1 = oWindow.Width / 12
                        ElseIf strWhichPiece = "Left" Or strWhichPiece = "Right" Then
                            lngLength1 = oWindow.Height / 12
                        End If
                    ElseIf blnTwoWide = True Then
                        ' For a two-wide Complete Set, Length1 holds both heights and Length2 the
                        ' width. For example, a unit 60 wide by 48 high gives Length1 = 96/12 = 8
                        ' and Length2 = 60/12 = 5.
                        If strWhichPiece = "Complete Set" Then
                            lngLength1 = (oWindow.Height * 2) / 12 'Confirmed Top/Bottom piece
                            lngLength2 = oWindow.Width / 12 'Confirmed Center piece
                        ElseIf strWhichPiece = "Head" Then  'Confirmed Top/Bottom piece = Head and Sill
                            lngLength1 = oWindow.Width / 12 'Confirmed Center piece
                        ElseIf strWhichPiece = "Left" Or strWhichPiece = "Right" Then
                            lngLength1 = oWindow.Height / 12 'Confirmed Top/Bottom piece
                        End If
                    ElseIf blnThreeWide = True Then
                        ' For a three-wide Complete Set, one third of the width plus two heights
                        ' goes to Length1, the other two thirds to Length2, and two heights to
                        ' Length3. For example, 72 by 60 gives 144/12 = 12, 48/12 = 4 and 10.
                        If strWhichPiece = "Complete Set" Then
                            lngLength1 = ((oWindow.Width / 3) + (oWindow.Height * 2)) / 12 'Confirmed Top/Bottom piece
                            lngLength2 = ((oWindow.Width / 3) * 2) / 12 'Confirmed Center or Left/Right piece
                            lngLength3 = (oWindow.Height / 12) * 2
                        ElseIf strWhichPiece = "Head" Then   'Confirmed Top/Bottom piece
                            lngLength1 = (oWindow.Width / 3) / 12
                            lngLength2 = ((oWindow.Width / 3) / 12) * 2 'Confirmed Center or Left/Right piece 
                        ElseIf strWhichPiece = "Left" Or strWhichPiece = "Right" Then
                            ' This sets only Length3. Length1 therefore stays 0 here and is later
                            ' filled in by the outline fallback.
                            lngLength3 = oWindow.Height / 12 'Confirmed Top/Bottom piece = Left
                        End If
                    ElseIf blnFourWide = True Then
                        If strWhichPiece = "Complete Set" Then
                            lngLength1 = (oWindow.Height * 2) / 12 'Confirmed Top/Bottom piece
                            lngLength2 = oWindow.Width / 12 'Confirmed Center piece
                        ElseIf strWhichPiece = "Head" Then  'Confirmed Top/Bottom piece = Head and Sill
                            lngLength1 = oWindow.Width / 12 'Confirmed Center piece
                        ElseIf strWhichPiece = "Left" Or strWhichPiece = "Right" Then
                            lngLength1 = oWindow.Height / 12 'Confirmed Top/Bottom piece
                        End If
                    End If
                ElseIf strComponentPart = "Screen Channel" Then
                    ' The screen channel uses the head plus two sides, with no sill. For example,
                    ' 36 by 80 gives (36 + 160)/12 ≈ 16.33.
                    If strWhichPiece = "Complete Set" Then
                        lngLength1 = (oWindow.Width + (oWindow.Height * 2)) / 12
                    ElseIf strWhichPiece = "Head" Then 'Confirmed Sides are Left, Right
                        lngLength1 = oWindow.Width / 12
                    ElseIf strWhichPiece = "Left" Or strWhichPiece = "Right" Then
                        lngLength1 = oWindow.Height / 12
                    End If
                End If
            End If

            ' Glazing bead is not limited to doors. It clears any Length1 set above and totals the
            ' bead over the glass sub-units: the full perimeter for Complete Set, only widths for
            ' Horizontal, only heights for Vertical.
            If blnComponentParts_GlazingBead = True Then '12/02/2016 REVISE OLD CODE.
                lngLength1 = 0
                Dim strSubUnitType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sub Unit Type", True)
                Dim lite As AWindow
                For Each lite In CommonConstants.FindSubUnits(oWindow, "Glass")
                    If strWhichPiece = "Complete Set" Then
                        lngLength1 = lngLength1 + (((lite.Width + lite.Height) * 2) / 12)
                    ElseIf strWhichPiece = "Horizontal" Then
                        lngLength1 = lngLength1 + (lite.Width / 12)
                    ElseIf strWhichPiece = "Vertical" Then
                        lngLength1 = lngLength1 + (lite.Height / 12)
                    End If
                    ' When Sub Unit Type is blank or "All", every glass lite is summed. Any other
                    ' answer stops after the first lite. For example, two lites of 20 by 30 on a
                    ' Complete Set give 100/12 twice, about 16.67, or about 8.33 for one lite.
                    If strSubUnitType = "" Or strSubUnitType = "All" Then
                    Else
                        Exit For
                    End If
                Next
                ' With no glass sub-units, or a piece other than the three above, the total stays
                ' 0, so the unit's own outline is used instead.
                If lngLength1 = 0 Then
                    If strWhichPiece = "Complete Set" Then
                        lngLength1 = ((oWindow.Width + oWindow.Height) * 2) / 12
                    ElseIf strWhichPiece = "Horizontal" Then
                        lngLength1 = oWindow.Width / 12
                    ElseIf strWhichPiece = "Vertical" Then
                        lngLength1 = oWindow.Height / 12
                    End If
                End If
            End If

            ' Window extension jambs use the possibly mull-box-sized unit dimensions, and they
            ' overwrite earlier values. A Complete Set sums all four sides. For example, 36 by 48
            ' gives 3 + 4 + 4 + 3 = 14.
            If blnWindow = True And blnComponentParts_ExtensionJambs = True Then
                If strWhichPiece = "Head" Or strWhichPiece = "Complete Set" Then
                    decHead = (lngUnitWidth / 12)
                    If strWhichPiece = "Head" Then lngLength1 = decHead
                End If
                If strWhichPiece = "Left" Or strWhichPiece = "Complete Set" Then
                    decLeft = (lngUnitHeight / 12)
                    If strWhichPiece = "Left" Then lngLength1 = decLeft
                End If
                If strWhichPiece = "Right" Or strWhichPiece = "Complete Set" Then
                    decRight = (lngUnitHeight / 12)
                    If strWhichPiece = "Right" Then lngLength1 = decRight
                End If
                If strWhichPiece = "Sill" Or strWhichPiece = "Complete Set" Then
                    decSill = (lngUnitWidth / 12)
                    If strWhichPiece = "Sill" Then lngLength1 = decSill
                End If
                If strWhichPiece = "Complete Set" Then
                    lngLength1 = decHead + decLeft + decRight + decSill
                End If
            End If

            ' Casement stops and operator cover. On venting casements the sill goes into Length2
            ' separately, so a Complete Set splits into head plus both sides and the sill.
            ' Non-venting casements put the whole perimeter into Length1.
            If blnCasement = True And (blnComponentParts_StopsOperatorCover = True Or blnComponentParts_Stops = True Or blnComponentParts_OperatorCover = True) Then
                If blnVenting = True Then
                    If strWhichPiece = "Complete Set" Then
                        lngLength1 = ((oWindow.Width + (oWindow.Height * 2)) / 12) 'Head,Left, and Right
                        lngLength2 = (oWindow.Width / 12) 'Sill
                    ElseIf strWhichPiece = "Head" Or strWhichPiece = "Radius Piece Only" Then
                        lngLength1 = oWindow.Width / 12
                    ElseIf strWhichPiece = "Left" Or strWhichPiece = "Right" Then
                        lngLength1 = oWindow.Height / 12 'Left and Right
                    ElseIf strWhichPiece = "Sill" Then
                        lngLength1 = oWindow.Width / 12 'Sill
                    End If
                Else
                    If strWhichPiece = "Complete Set" Then
                        lngLength1 = ((oWindow.Width + oWindow.Height) * 2) / 12
                    ElseIf strWhichPiece = "Head" Or strWhichPiece = "Sill" Or strWhichPiece = "Radius Piece Only" Then
                        lngLength1 = oWindow.Width / 12
                    ElseIf strWhichPiece = "Left" Or strWhichPiece = "Right" Then
                        lngLength1 = oWindow.Height / 12
                    End If
                End If
            End If

            'Serie specific pricing rules.
            If strSeries = "VistaLuxe Collection" And blnComponentParts_ExtCasing = True Then
                ' For exterior casing on this series, a Complete Set is four sides unless the unit
                ' is both a sliding door and an exterior door, in which case it is three sides. If
                ' only one of those two flags is true, Length1 is left as it was.
                If strWhichPiece = "Complete Set" Then
                    If blnSD = False And blnExteriorDoor = False Then
                        lngLength1 = ((oWindow.Height + oWindow.Width) * 2) / 12
                    ElseIf blnSD = True And blnExteriorDoor = True Then
                        lngLength1 = (oWindow.Height * 2) / 12 + oWindow.Width / 12
                    End If
                ElseIf strWhichPiece = "Head" Or strWhichPiece = "Sill" Or strWhichPiece = "Radius Piece Only" Then
                    lngLength1 = oWindow.Width / 12
                ElseIf strWhichPiece = "Left" Or strWhichPiece = "Right" Then
                    lngLength1 = oWindow.Height / 12
                End If
            End If

            ' This fallback covers any chosen piece that no block above priced: two heights plus
            ' the width. For example, 36 by 60 gives 120/12 + 36/12 = 13. It also catches piece
            ' answers that no test recognises.
            If lngLength1 = 0 Then lngLength1 = ((oWindow.Height * 2) / 12) + (oWindow.Width / 12)
        End If

        ' With no piece answer, only exterior doors are priced, by the component part. For any
        ' other product, all lengths stay 0 unless the casing blocks below set them.
        If strWhichPiece = "" Then
            If blnExteriorDoor = True Then
                If strComponentPart = "Stationary Head Bracket" Or strComponentPart = "Interior Head Stop Holder" Then
                    ' Head bracket parts use half the width. For example, a door 72 wide gives
                    ' 36/12 = 3.
                    lngLength1 = (oWindow.Width / 2) / 12
                ElseIf strComponentPart = "Stationary Sill Filler" Or strComponentPart = "Sash Retainer Bracket" Or strComponentPart = "Interior Sill Stop" Or strComponentPart = "Interior Head Stop" Then
                    ' Under the AFA finish these parts are priced at a quarter of the width
                    ' instead of a half. For example, 72 wide gives 1.5 instead of 3.
                    If strFinishInt <> "AFA" Then
                        lngLength1 = (oWindow.Width / 2) / 12
                    Else
                        lngLength1 = (oWindow.Width / 4) / 12
                    End If
                ElseIf strComponentPart = "Interior Mull Casing" Or strComponentPart = "Exterior Mull Casing" Or strComponentPart = "Joining Astragal" Or strComponentPart = "Mull U Splice" Then
                    lngLength1 = oWindow.Height / 12
                ElseIf strComponentPart = "Screen Astragal" Then
                    lngLength1 = oWindow.Height / 12
                ElseIf strComponentPart = "Interlock" Or strComponentPart = "Active Meeting Stile Filler" Then
                    lngLength1 = oWindow.Height / 12
                ElseIf strComponentPart = "Panel Astragal" Or strComponentPart = "Astragal Margin Cover" Or strComponentPart = "Interlock Cover" Then
                    lngLength1 = oWindow.Height / 12
                ElseIf strComponentPart = "Sill Roller Cap" Then
                    lngLength1 = oWindow.Width / 12
                Else
                    ' An exterior door component part that matches none of the names above is
                    ' priced as a fixed 1.
                    lngLength1 = 1
                End If
            End If
        End If

        ' Interior casing runs after all of the above, so it replaces their Length1 for the pieces
        ' it names. If no piece matches, or the piece is blank, the earlier value stands.
        If blnComponentParts_IntCasing = True Then
            If blnWindow = True Then
                If strWhichPiece = "Complete Set" Then
                    ' Windows get all four sides from the possibly mull-box-sized unit. For
                    ' example, 36 by 48 gives (72 + 96)/12 = 14.
                    lngLength1 = ((lngUnitWidth * 2) + (lngUnitHeight * 2)) / 12
                ElseIf strWhichPiece = "Head" Then
                    lngLength1 = lngUnitWidth / 12
                ElseIf strWhichPiece = "Left" Or strWhichPiece = "Right" Then
                    lngLength1 = lngUnitHeight / 12
                ElseIf strWhichPiece = "Sill" Then
                    lngLength1 = lngUnitWidth / 12
                End If
            ElseIf blnSD = True Or blnExteriorDoor = True Then
                If strWhichPiece = "Complete Set" Then
                    ' Sliding and exterior doors omit the sill, so a Complete Set is the head plus
                    ' two sides.
                    lngLength1 = (lngUnitWidth + (lngUnitHeight * 2)) / 12
                ElseIf strWhichPiece = "Head" Or strWhichPiece = "Radius Piece Only" Then
                    lngLength1 = lngUnitWidth / 12
                ElseIf strWhichPiece = "Left" Or strWhichPiece = "Right" Then
                    lngLength1 = lngUnitHeight / 12
                End If
            End If
        End If

        ' Exterior casing comes last and can replace every result. Within the window branch the
        ' ElseIf order matters: the mulled double- or single-hung and the multi-wide casement head
        ' tests are checked before the general Complete Set and Head cases.
        If blnComponentParts_ExtCasing = True Then
            If blnWindow = True Then
                Dim blnCC_MultiWideCasementPricingByFormula As Boolean = CC_MultiWideCasementPricingByFormula(oWindow)
                If (blnDH = True Or blnSH = True) And (blnTwoWide = True Or blnThreeWide = True) And strWhichPiece = "Head" Then
                    lngLength1 = lngMullBoxWidth / 12
                ElseIf (blnCasement = True) And blnOneWide = False And strWhichPiece = "Head" Then
                    lngLength1 = lngMullBoxWidth / 12
                ElseIf (blnDH = True Or blnSH = True) And (blnTwoWide = True Or blnThreeWide = True) And strWhichPiece = "Complete Set" Then
                    ' Mulled two- or three-wide hung windows use the mull box width for the head.
                    ' For example, a mull box 72 wide with unit height 60 gives (72 + 120)/12 =
                    ' 16.
                    lngLength1 = (lngMullBoxWidth + (lngUnitHeight * 2)) / 12
                ElseIf strWhichPiece = "Complete Set" And strIntCasingAccessories <> "Yes" And strSeries <> "VistaLuxe Collection" Then
                    lngLength1 = ((lngUnitWidth + (lngUnitHeight * 2)) / 12)
                ElseIf strWhichPiece = "Complete Set" And strIntCasingAccessories <> "Yes" And strSeries = "VistaLuxe Collection" Then
                    lngLength1 = ((lngUnitWidth * 2) + (lngUnitHeight * 2)) / 12
                ElseIf strWhichPiece = "Complete Set" And strIntCasingAccessories = "Yes" Then
                    lngLength1 = ((lngUnitWidth * 2) + (lngUnitHeight * 2)) / 12
                ElseIf strWhichPiece = "Head" Or strWhichPiece = "Radius Piece Only" Then
                    lngLength1 = lngUnitWidth / 12
                ElseIf strWhichPiece = "Left" Or strWhichPiece = "Right" Then
                    lngLength1 = lngUnitHeight / 12
                ElseIf strWhichPiece = "Sill" And strIntCasingAccessories = "Yes" Then
                    lngLength1 = lngUnitWidth / 12
                Else
                    ' Any other piece, such as a Sill without interior casing accessories or a
                    ' blank piece, prices Length1 at 0. That clears whatever earlier blocks set.
                    lngLength1 = 0
                End If
                ' At this point Length2 holds a raw width that has not yet been divided by 12. The
                ' sill nosing additions below are made in the same units, and the division happens
                ' once, further down.
                If strWhichPiece = "Complete Set" And strIntCasingAccessories <> "Yes" And strSillNosing <> "No Sill Nosing" And strSillNosing <> "" _
                    And (strBackBevel = "No" Or strBackBevel = "") Then lngLength2 = lngUnitWidth
                If strWhichPiece = "Sill" And strIntCasingAccessories <> "Yes" And strSillNosing <> "No Sill Nosing" And strSillNosing <> "" _
                    And (strBackBevel = "No" Or strBackBevel = "" Or strBackBevel = "Cut Flush with Box" Or strBackBevel = "Cut Sill Nosing Back from Box") Then lngLength2 = lngUnitWidth
                ' A back bevel containing "6", or "Custom", adds 12 to the sill nosing width. This
                ' assignment runs after the two above, so it replaces theirs.
                If (strWhichPiece = "Complete Set" Or strWhichPiece = "Sill") And strIntCasingAccessories <> "Yes" And strSillNosing <> "No Sill Nosing" And strSillNosing <> "" _
                    And (strBackBevel.Contains("6") Or strBackBevel = "Custom") Then lngLength2 = lngUnitWidth + 12
                ' Mulled hung windows take the mull box width for the sill casing, replacing any
                ' sill nosing width set above.
                If (blnDH = True Or blnSH = True) And (blnTwoWide = True Or blnThreeWide = True) And (strWhichPiece = "Sill" Or strWhichPiece = "Complete Set") Then 'Mull Casing
                    lngLength2 = lngMullBoxWidth
                End If
                ' The UD sill nosing length is taken from the overall UD width and divided by 12
                ' right away, unlike Length2.
                If blnWindow = True And strSillNosing <> "No Sill Nosing" And strIntCasingAccessories <> "Yes" And strWhichPiece = "Complete Set" Then 'Sill Nosing
                    lngLength2UD = lngOverallUDWidth / 12
                End If
                ' Ultra Series adds a fixed amount to the sill nosing width, chosen by the first
                ' group of exterior accessory substrings that matches. This happens even when
                ' Length2 is still 0, which leaves Length2 at just the added amount.
                If strSeries = "Ultra Series" And strSillNosing <> "No Sill Nosing" Then
                    If strExtCasingAccessories.Contains("820") _
                    Or strExtCasingAccessories.Contains("865") _
                    Or strExtCasingAccessories.Contains("866") _
                    Or strExtCasingAccessories.Contains("860") Then

                        lngLength2 = lngLength2 + 2.625

                    ElseIf strExtCasingAccessories.Contains("821") _
                    Or strExtCasingAccessories.Contains("822") _
                    Or strExtCasingAccessories.Contains("904") _
                    Or strExtCasingAccessories.Contains("Custom") Then

                        lngLength2 = lngLength2 + 5.5

                    ElseIf strExtCasingAccessories.Contains("802") Then

                        lngLength2 = lngLength2 + 2.375

                    ElseIf strExtCasingAccessories.Contains("8329") Then

                        lngLength2 = lngLength2 + 0.75

                    End If

                    ' Any back band answer other than "No" or blank adds 1.5 more.
                    If strBackBand <> "No" And strBackBand <> "" Then
                        lngLength2 = lngLength2 + 1.5
                    End If
                End If

                ' Dividing only when the value is positive keeps a 0 result at 0. The division
                ' comes after all the additions, so they are scaled together. For example, 36 +
                ' 2.625 + 1.5 = 40.125, divided by 12 ≈ 3.34.
                If lngLength2 > 0 Then
                    lngLength2 = lngLength2 / 12
                End If

                ' With casing on all four sides, Length3 repeats the Length1 casing length. The
                ' check on Length3 after this branch may set it again, for any product type.
                If strCasingAll4Sides = "Yes" And Not strExtCasingAccessories.Contains("3-1/2") Then
                    lngLength3 = lngLength1
                End If

            ElseIf blnFoldingDoorOrWindow = True Or blnSD = True Or blnExteriorDoor = True Then
                ' Folding units, sliding doors and exterior doors take head plus two sides from
                ' the unit size. A Sill or other piece leaves Length1 as it was.
                If strWhichPiece = "Complete Set" Then
                    lngLength1 = ((lngUnitWidth + (lngUnitHeight * 2)) / 12)
                ElseIf strWhichPiece = "Head" Then
                    lngLength1 = lngUnitWidth / 12
                ElseIf strWhichPiece = "Left" Or strWhichPiece = "Right" Then
                    lngLength1 = lngUnitHeight / 12
                End If
            End If

            If strCasingAll4Sides.Contains("Yes") And (Not strExtCasingAccessories.Contains("3 1/2") Or strExtCasingAccessories.Contains("Beaded")) Then lngLength3 = lngLength1

            ' For Ultra Series, each positive result is passed to GeneralMath.Round with 1 and
            ' RoundDirection.Up. Zero results are skipped.
            If strSeries = "Ultra Series" And lngLength1 > 0 Then
                lngLength1 = TormeVex.GeneralMath.Round(lngLength1, 1, TormeVex.GeneralMath.RoundDirection.Up)
            End If
            If strSeries = "Ultra Series" And lngLength2 > 0 Then
                lngLength2 = TormeVex.GeneralMath.Round(lngLength2, 1, TormeVex.GeneralMath.RoundDirection.Up)
            End If
            If strSeries = "Ultra Series" And lngLength3 > 0 Then
                lngLength3 = TormeVex.GeneralMath.Round(lngLength3, 1, TormeVex.GeneralMath.RoundDirection.Up)
            End If
        End If

        ' The function is declared without an As clause, so it returns Object holding the Single.
        ' Any strReturn other than the four names returns 0, and every call recomputes all four
        ' lengths to return just one.
        Select Case strReturn
            Case "Length1"
                Return lngLength1
            Case "Length2"
                Return lngLength2
            Case "Length2UD"
                Return lngLength2UD
            Case "Length3"
                Return lngLength3
            Case Else
                Return 0
        End Select

    End Function

#End Region

End Class

#End Region
