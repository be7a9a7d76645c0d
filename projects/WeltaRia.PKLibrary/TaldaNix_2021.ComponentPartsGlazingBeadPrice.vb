' Prices a replacement glazing bead for one window or door unit. It first reads unit-type flags
' and configuration answers from the window, then turns the rough opening size into a bead length
' for the chosen sash or panel and piece. It then prices that length with price-book lookups
' chosen by series name, adds optional cover and radius charges, and applies a vinyl minimum
' charge. Any combination the branches do not match leaves the length or unit price at zero, so
' that part contributes nothing rather than raising an error.
Imports WeltaRia
Imports TormeVex.GeneralMath
Imports WeltaRia.PKLibrary.SharedLibrary.MathHelpers
Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Returns the bead price as a Single. Every price lookup goes through
    ''' oWindow.LookupPricingAttr with BookId, so the whole result depends on the price book tied to
    ''' the window's library object. oCommon is used only to read the rough opening size.
    ''' </summary>
    Private Function ComponentPartsGlazingBeadPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim IsBasement As Boolean
        Dim isCasement As Boolean
        Dim isAwning As Boolean
        Dim IsDoubleHung As Boolean
        Dim IsSingleHung As Boolean
        Dim IsDoubleSlider As Boolean
        Dim IsSingleSlider As Boolean
        Dim IsTripleSlider As Boolean
        Dim IsPictureSlider As Boolean
        Dim IsSlidingDoor As Boolean
        Dim IsExteriorDoor As Boolean
        Dim IsCasementAwningPicture As Boolean
        Dim IsCasementAwningTransom As Boolean
        Dim IsDoubleHungStudio As Boolean
        Dim IsDoubleHungTransom As Boolean
        Dim IsSingleHungStudio As Boolean
        Dim IsSingleHungTransom As Boolean
        Dim IsSwingingDoorTransom As Boolean
        Dim IsSlidingDoorTransom As Boolean
        Dim IsOneWide As Boolean, IsTwoWide As Boolean, IsFourWide As Boolean
        Dim IsSingleEgress As Boolean
        Dim IsVinyl As Boolean
        Dim BeadPrice As Single = 0
        Dim BasePrice As Single = 0
        Dim BeadNeeded As Single = 0
        ' The price book is resolved once here and passed to every lookup below, so all charges in
        ' one call come from the same book.
        Dim BookId As Integer = GetPriceBookID(oWindow.LibraryObject)

        ' Each flag is evaluated on its own, so more than one can be true at once. Where that
        ' happens, the order of the ElseIf chains below decides which rule wins.
        IsVinyl = CSSharedFunctions.CC_IsVinyl(oWindow)
        isCasement = CSSharedFunctions.CC_IsCasement(oWindow)
        isAwning = CSSharedFunctions.CC_IsAwning(oWindow)
        IsDoubleHung = CSSharedFunctions.CC_IsDoubleHung(oWindow)
        IsSingleHung = CSSharedFunctions.CC_IsSingleHung(oWindow)
        IsDoubleSlider = CSSharedFunctions.CC_IsDoubleSlider(oWindow)
        IsSingleSlider = CSSharedFunctions.CC_IsSingleSlider(oWindow)
        IsTripleSlider = CSSharedFunctions.CC_IsTripleSlider(oWindow)
        IsPictureSlider = CSSharedFunctions.CC_IsPictureSlider(oWindow)
        IsSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(oWindow)
        IsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(oWindow)
        IsCasementAwningPicture = CSSharedFunctions.CC_IsCasementAwningPicture(oWindow)
        IsCasementAwningTransom = CSSharedFunctions.CC_IsCasementAwningTransom(oWindow)
        IsDoubleHungStudio = CSSharedFunctions.CC_IsDoubleHungStudio(oWindow)
        IsSingleHungStudio = CSSharedFunctions.CC_IsSingleHungStudio(oWindow)
        IsDoubleHungTransom = CSSharedFunctions.CC_IsDoubleHungTransom(oWindow)
        IsSingleHungTransom = CSSharedFunctions.CC_IsSingleHungTransom(oWindow)
        IsSwingingDoorTransom = CSSharedFunctions.CC_IsSwingingDoorTransom(oWindow)
        IsSlidingDoorTransom = CSSharedFunctions.CC_IsSlidingDoorTransom(oWindow)
        IsBasement = CSSharedFunctions.CC_IsBasement(oWindow)

        Dim IsRound As Boolean
        Dim SeriesName As String
        Dim DividerType As String

        Dim Qty_Str, DividerWidth_Str, DividerNotchSize_Str As String

        Dim BeadUnitPrice As Single
        Dim BeadType_Str As String

        Dim Quantity As Single

        Dim Specie_Ext_Str, Specie_Base_Str, Specie_ExtFilmFrm_Str, Specie_IntFilmFrm_Str, BeadPerformance_Str, BeadNeed_Piece_Str As String

        SeriesName = oWindow.SeriesName

        ' The back-end values read here drive every later branch through exact, case-sensitive
        ' string matches. A value spelled differently from the literals below matches no branch
        ' and leaves the length at zero.
        Dim worder_Type_Str As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", False)
        BeadType_Str = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part", True)
        BeadPerformance_Str = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True)
        ' The piece answer selects between the whole bead set ("Complete Set") and a single side.
        ' The side names differ by unit type: "Horizontal" and "Vertical" are only recognised for
        ' one-wide sliding doors.
        BeadNeed_Piece_Str = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Which Piece", True)
        Specie_Ext_Str = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating", True)
        Specie_Base_Str = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Base Color", True)
        Specie_ExtFilmFrm_Str = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Film Frame Color", True)
        Specie_IntFilmFrm_Str = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Film Frame Color", True)

        IsOneWide = CSSharedFunctions.CC_IsOneWide(oWindow)
        IsTwoWide = CSSharedFunctions.CC_IsTwoWide(oWindow)
        IsFourWide = CSSharedFunctions.CC_IsFourWide(oWindow)
        IsSingleEgress = False
        IsRound = CSSharedFunctions.CC_IsRadiusHead(oWindow)
        Qty_Str = ""

        DividerType = "-"
        DividerWidth_Str = "-"
        ' This "Yes" is the first key in every numeric-code price lookup below, so those lookups
        ' all read the same row family and differ only in the code argument.
        DividerNotchSize_Str = "Yes"

        ' Quantity comes from the first window set's parent group, so WindowSets must hold at
        ' least one entry. It is used only by the vinyl minimum charge at the end.
        Quantity = oWindow.ParentCommon.WindowSets(0).ParentWindowGroup.Quantity

        Dim isImpact As Boolean = False
        Dim isVsqqenergy As Boolean = False
        If SeriesName = "Windquest Series" Then
            If BeadPerformance_Str.Contains("Impact Missile D") Or BeadPerformance_Str.Contains("Hurricane Zone") Then
                isImpact = True
            ElseIf BeadPerformance_Str.Contains("Energy Performance") Then
                isVsqqenergy = True
            End If
        End If
        ' Both rough opening values come from named custom calculations. Every length below is
        ' built from them and divided by 12.
        Dim RoughOpeningWidth As Single = CSSharedFunctions.CustomValue("GetRoughOpeningWidth", oCommon, oWindow)
        Dim RoughOpeningHeight As Single = CSSharedFunctions.CustomValue("GetRoughOpeningHeight", oCommon, oWindow)

        Dim GliderHeight As Single = 0
        Dim GliderHeight1 As Single = 0
        Dim GliderHeight2 As Single = 0
        Dim GliderHeight3 As Single = 0

        ' GliderHeight is the full bead run for the whole unit. GliderHeight1 is the run for one
        ' sash of a two-sash unit, and GliderHeight2 and GliderHeight3 are the runs for the centre
        ' and side sashes of three-part sliders. For a 36 by 48 casement, GliderHeight =
        ' (36+48)*2/12 = 14.
        If (isCasement = True) Or (isAwning = True) Then
            GliderHeight = ((RoughOpeningWidth + RoughOpeningHeight) * 2) / 12
        ElseIf (isExteriorDoor = True) Or (IsSlidingDoor = True) Then
            GliderHeight = ((RoughOpeningWidth + RoughOpeningHeight) * 2) / 12
        ElseIf (IsDoubleHung = True) Or (IsSingleHung = True) Then
            ' Hung units count the width four times, for two sashes each with top and bottom, and
            ' the height twice. For 36 by 60, GliderHeight = (144+120)/12 = 22 and the one-sash
            ' GliderHeight1 = (72+60)/12 = 11.
            GliderHeight = ((RoughOpeningWidth * 2 * 2) + (RoughOpeningHeight * 2)) / 12
            GliderHeight1 = ((RoughOpeningWidth * 2) + (RoughOpeningHeight / 2 * 2)) / 12
        ElseIf (IsDoubleSlider = True) Or (IsSingleSlider = True) Then
            ' Sliders swap the roles: the height counts four times and the width twice. For 60
            ' wide by 36 high, GliderHeight = (144+120)/12 = 22 and GliderHeight1 = (72+60)/12 =
            ' 11.
            GliderHeight = ((RoughOpeningHeight * 2 * 2) + (RoughOpeningWidth * 2)) / 12
            GliderHeight1 = ((RoughOpeningHeight * 2) + (RoughOpeningWidth / 2 * 2)) / 12
        ElseIf ((IsTripleSlider = True) Or (IsPictureSlider = True)) And (IsSingleEgress = True) Then
            GliderHeight = ((RoughOpeningWidth / 4 * 2 * 2) + (RoughOpeningHeight * 2)) / 12
            GliderHeight2 = ((RoughOpeningWidth / 4 * 2 * 2) + (RoughOpeningHeight * 2)) / 12
            GliderHeight3 = ((RoughOpeningWidth / 4 * 2) + (RoughOpeningHeight * 2)) / 12
        ElseIf ((IsTripleSlider = True) Or (IsPictureSlider = True)) And (IsSingleEgress = False) Then
            ' The side sashes each take a quarter of the width and the centre sash half of it. For
            ' 96 by 48, GliderHeight3 = (48+96)/12 = 12 and GliderHeight2 = (96+96)/12 = 16.
            GliderHeight = ((RoughOpeningWidth / 4 * 2) + (RoughOpeningHeight * 2)) / 12
            GliderHeight2 = ((RoughOpeningWidth / 4 * 2 * 2) + (RoughOpeningHeight * 2)) / 12
            GliderHeight3 = ((RoughOpeningWidth / 4 * 2) + (RoughOpeningHeight * 2)) / 12
        Else
            GliderHeight = ((RoughOpeningWidth + RoughOpeningHeight) * 2) / 12
        End If

        ' Single-side lengths: one full width or one full height, each divided by 12.
        Dim GliderWidthMiltion As Single
        GliderWidthMiltion = RoughOpeningWidth / 12

        Dim GliderHeightMiltion As Single
        GliderHeightMiltion = RoughOpeningHeight / 12

        ' Casement, awning, picture, transom and studio types all take the length straight from
        ' the piece answer and ignore the bead type. Because this test comes first, it wins over
        ' the later hung and slider branches when both kinds of flag are set.
        If isCasement = True Or isAwning = True Or IsCasementAwningPicture = True Or IsCasementAwningTransom = True Or IsDoubleHungTransom = True Or IsSingleHungTransom = True Or IsDoubleHungStudio = True Or IsSingleHungStudio = True Then

            If BeadNeed_Piece_Str = "Complete Set" Then
                BeadNeeded = GliderHeight
            ElseIf (BeadNeed_Piece_Str = "Top") Or (BeadNeed_Piece_Str = "Head") Or (BeadNeed_Piece_Str = "Sill") Or (BeadNeed_Piece_Str = "Bottom") Then
                BeadNeeded = GliderWidthMiltion
            ElseIf (BeadNeed_Piece_Str = "Left") Or (BeadNeed_Piece_Str = "Right") Then
                BeadNeeded = GliderHeightMiltion
            End If
        ElseIf IsSingleHung = True Then  '========for singlehung and doublehung, added 2015.10.01
            If BeadType_Str = "Bead for All" Then
                If BeadNeed_Piece_Str = "Complete Set" Then
                    BeadNeeded = GliderHeight
                ElseIf (BeadNeed_Piece_Str = "Top") Or (BeadNeed_Piece_Str = "Bottom") Then
                    BeadNeeded = GliderWidthMiltion * 2
                ElseIf (BeadNeed_Piece_Str = "Left") Or (BeadNeed_Piece_Str = "Right") Then
                    BeadNeeded = GliderHeightMiltion
                End If
            ElseIf BeadType_Str = "Bead for Bottom Sash" Then
                ' A single-sash bead uses the one-sash run GliderHeight1 for a complete set, one
                ' width for top or bottom, and half the height for a side, since each sash fills
                ' about half the height.
                If BeadNeed_Piece_Str = "Complete Set" Then
                    BeadNeeded = GliderHeight1
                ElseIf (BeadNeed_Piece_Str = "Top") Or (BeadNeed_Piece_Str = "Bottom") Then
                    BeadNeeded = GliderWidthMiltion
                ElseIf (BeadNeed_Piece_Str = "Left") Or (BeadNeed_Piece_Str = "Right") Then
                    BeadNeeded = GliderHeightMiltion / 2
                End If
            ElseIf BeadType_Str = "Bead for Top (Direct Set)" Then
                If BeadNeed_Piece_Str = "Complete Set" Then
                    BeadNeeded = GliderHeight1
                ElseIf (BeadNeed_Piece_Str = "Top") Or (BeadNeed_Piece_Str = "Bottom") Then
                    BeadNeeded = GliderWidthMiltion
                ElseIf (BeadNeed_Piece_Str = "Left") Or (BeadNeed_Piece_Str = "Right") Then
                    BeadNeeded = GliderHeightMiltion / 2
                End If
            End If
        ElseIf IsDoubleHung = True Then
            If BeadType_Str = "Bead for All" Then
                If BeadNeed_Piece_Str = "Complete Set" Then
                    BeadNeeded = GliderHeight
                ElseIf (BeadNeed_Piece_Str = "Top") Or (BeadNeed_Piece_Str = "Bottom") Then
                    BeadNeeded = GliderWidthMiltion * 2
                ElseIf (BeadNeed_Piece_Str = "Left") Or (BeadNeed_Piece_Str = "Right") Then
                    BeadNeeded = GliderHeightMiltion
                End If
            ElseIf BeadType_Str = "Bead for Bottom Sash" Then
                If BeadNeed_Piece_Str = "Complete Set" Then
                    BeadNeeded = GliderHeight1
                ElseIf (BeadNeed_Piece_Str = "Top") Or (BeadNeed_Piece_Str = "Bottom") Then
                    BeadNeeded = GliderWidthMiltion
                ElseIf (BeadNeed_Piece_Str = "Left") Or (BeadNeed_Piece_Str = "Right") Then
                    BeadNeeded = GliderHeightMiltion / 2
                End If
            ElseIf BeadType_Str = "Bead for Top Sash" Then
                If BeadNeed_Piece_Str = "Complete Set" Then
                    BeadNeeded = GliderHeight1
                ElseIf (BeadNeed_Piece_Str = "Top") Or (BeadNeed_Piece_Str = "Bottom") Then
                    BeadNeeded = GliderWidthMiltion
                ElseIf (BeadNeed_Piece_Str = "Left") Or (BeadNeed_Piece_Str = "Right") Then
                    BeadNeeded = GliderHeightMiltion / 2
                End If
            End If
        ElseIf (IsSingleSlider = True) Or (IsDoubleSlider = True) Then
            ' Sliders mirror the hung rules turned sideways: "Bead for All" counts two heights for
            ' a side piece, and a single sash takes half the width for top or bottom.
            If BeadType_Str = "Bead for All" Then
                If BeadNeed_Piece_Str = "Complete Set" Then
                    BeadNeeded = GliderHeight
                ElseIf (BeadNeed_Piece_Str = "Top") Or (BeadNeed_Piece_Str = "Bottom") Then
                    BeadNeeded = GliderWidthMiltion
                ElseIf (BeadNeed_Piece_Str = "Left") Or (BeadNeed_Piece_Str = "Right") Then
                    BeadNeeded = GliderHeightMiltion * 2
                End If
            ElseIf BeadType_Str = "Bead for Left Sash" Then
                If BeadNeed_Piece_Str = "Complete Set" Then
                    BeadNeeded = GliderHeight1
                ElseIf (BeadNeed_Piece_Str = "Top") Or (BeadNeed_Piece_Str = "Bottom") Then
                    BeadNeeded = GliderWidthMiltion / 2
                ElseIf (BeadNeed_Piece_Str = "Left") Or (BeadNeed_Piece_Str = "Right") Then
                    BeadNeeded = GliderHeightMiltion
                End If
            ElseIf (BeadType_Str = "Bead for Right (Direct Set)") Or (BeadType_Str = "Bead for Right Sash") Then
                If BeadNeed_Piece_Str = "Complete Set" Then
                    BeadNeeded = GliderHeight1
                ElseIf (BeadNeed_Piece_Str = "Top") Or (BeadNeed_Piece_Str = "Bottom") Then
                    BeadNeeded = GliderWidthMiltion / 2
                ElseIf (BeadNeed_Piece_Str = "Left") Or (BeadNeed_Piece_Str = "Right") Then
                    BeadNeeded = GliderHeightMiltion
                End If
            End If

        ElseIf (IsPictureSlider = True) Or (IsTripleSlider = True) Then
            ' For three-part sliders under "Bead for All", only "Complete Set" is priced. Any
            ' single piece leaves the length at zero.
            If BeadType_Str = "Bead for All" Then
                If BeadNeed_Piece_Str = "Complete Set" Then
                    ' The whole set is both side sashes plus the centre sash. With the 96 by 48
                    ' example that gives 12*2 + 16 = 40.
                    BeadNeeded = GliderHeight3 * 2 + GliderHeight2
                End If

            ElseIf BeadType_Str = "Bead for Left Sash" Then
                If BeadNeed_Piece_Str = "Complete Set" Then
                    BeadNeeded = GliderHeight3
                ElseIf (BeadNeed_Piece_Str = "Top") Or (BeadNeed_Piece_Str = "Bottom") Then
                    ' Each side sash is a quarter of the opening wide, so a 96-inch width gives
                    ' 96/4/12 = 2.
                    BeadNeeded = RoughOpeningWidth / 4 / 12
                ElseIf (BeadNeed_Piece_Str = "Left") Or (BeadNeed_Piece_Str = "Right") Then
                    BeadNeeded = GliderHeightMiltion
                End If
            ElseIf (BeadType_Str = "Bead for Right Sash") Then
                If BeadNeed_Piece_Str = "Complete Set" Then
                    BeadNeeded = GliderHeight3
                ElseIf (BeadNeed_Piece_Str = "Top") Or (BeadNeed_Piece_Str = "Bottom") Then
                    BeadNeeded = RoughOpeningWidth / 4 / 12
                ElseIf (BeadNeed_Piece_Str = "Left") Or (BeadNeed_Piece_Str = "Right") Then
                    BeadNeeded = GliderHeightMiltion
                End If
            ElseIf (BeadType_Str = "Bead for Center Sash") Or (BeadType_Str = "Bead for Center (Direct Set)") Then
                If BeadNeed_Piece_Str = "Complete Set" Then
                    BeadNeeded = GliderHeight2
                ElseIf (BeadNeed_Piece_Str = "Top") Or (BeadNeed_Piece_Str = "Bottom") Then
                    ' The centre sash spans half the width, so a 96-inch opening gives 96/4*2/12 =
                    ' 4.
                    BeadNeeded = RoughOpeningWidth / 4 * 2 / 12
                ElseIf (BeadNeed_Piece_Str = "Left") Or (BeadNeed_Piece_Str = "Right") Then
                    BeadNeeded = GliderHeightMiltion
                End If
            End If

        ElseIf IsSlidingDoor = True Then
            ' Sliding doors compute lengths directly from the opening size. A door that is not
            ' one, two or four wide leaves the length at zero.
            If IsOneWide = True Then

                If BeadNeed_Piece_Str = "Complete Set" Then
                    BeadNeeded = GliderHeight
                ElseIf (BeadNeed_Piece_Str = "Top") Or (BeadNeed_Piece_Str = "Bottom") Or (BeadNeed_Piece_Str = "Horizontal") Then 'updated to distinguish top/bottom from left/right
                    BeadNeeded = RoughOpeningWidth / 12
                ElseIf (BeadNeed_Piece_Str = "Left") Or (BeadNeed_Piece_Str = "Right") Or (BeadNeed_Piece_Str = "Vertical") Then 'updated to distinguish top/bottom from left/right
                    BeadNeeded = RoughOpeningHeight / 12
                End If
            ElseIf (IsTwoWide = True) Then
                If BeadType_Str = "Bead for All" Then
                    If BeadNeed_Piece_Str = "Complete Set" Then
                        ' Two panels, each half the width: a 72 by 80 door gives (36+80)*2/12*2,
                        ' which is about 38.67.
                        BeadNeeded = (RoughOpeningWidth / 2 + RoughOpeningHeight) * 2 / 12 * 2
                    End If
                ElseIf (BeadType_Str = "Bead for Left Panel") Or (BeadType_Str = "Bead for Right Panel") Then
                    If BeadNeed_Piece_Str = "Complete Set" Then
                        BeadNeeded = (RoughOpeningWidth / 2 + RoughOpeningHeight) * 2 / 12
                    ElseIf (BeadNeed_Piece_Str = "Left") Or (BeadNeed_Piece_Str = "Right") Then
                        BeadNeeded = RoughOpeningHeight / 12
                    ElseIf (BeadNeed_Piece_Str = "Top") Or (BeadNeed_Piece_Str = "Bottom") Then
                        BeadNeeded = RoughOpeningWidth / 2 / 12
                    End If
                End If
            ElseIf IsFourWide = True Then
                If BeadType_Str = "Bead for All" Then
                    If BeadNeed_Piece_Str = "Complete Set" Then
                        ' Four panels, each a quarter of the width. The left/right panels and the
                        ' centre panels use the same per-panel formulas below, so they cost the
                        ' same length.
                        BeadNeeded = (RoughOpeningWidth / 4 + RoughOpeningHeight) * 2 / 12 * 4
                    End If
                ElseIf (BeadType_Str = "Bead for Left Panel") Or (BeadType_Str = "Bead for Right Panel") Then
                    If BeadNeed_Piece_Str = "Complete Set" Then
                        BeadNeeded = (RoughOpeningWidth / 4 + RoughOpeningHeight) * 2 / 12
                    ElseIf (BeadNeed_Piece_Str = "Left") Or (BeadNeed_Piece_Str = "Right") Then
                        BeadNeeded = RoughOpeningHeight / 12
                    ElseIf (BeadNeed_Piece_Str = "Top") Or (BeadNeed_Piece_Str = "Bottom") Then
                        BeadNeeded = RoughOpeningWidth / 4 / 12
                    End If
                ElseIf (BeadType_Str = "Bead for Center Left Panel") Or (BeadType_Str = "Bead for Center Right Panel") Then
                    If BeadNeed_Piece_Str = "Complete Set" Then
                        BeadNeeded = (RoughOpeningWidth / 4 + RoughOpeningHeight) * 2 / 12
                    ElseIf (BeadNeed_Piece_Str = "Left") Or (BeadNeed_Piece_Str = "Right") Then
                        BeadNeeded = RoughOpeningHeight / 12
                    ElseIf (BeadNeed_Piece_Str = "Top") Or (BeadNeed_Piece_Str = "Bottom") Then
                        BeadNeeded = RoughOpeningWidth / 4 / 12
                    End If
                End If
            End If
        ElseIf (IsExteriorDoor = True) Then
            If IsOneWide = True Then

                If BeadNeed_Piece_Str = "Complete Set" Then
                    ' One-wide exterior doors share the general full-perimeter GliderHeight. Top
                    ' or bottom is one width and a side is one height.
                    BeadNeeded = GliderHeight
                ElseIf (BeadNeed_Piece_Str = "Top") Or (BeadNeed_Piece_Str = "Bottom") Then
                    BeadNeeded = GliderWidthMiltion
                ElseIf (BeadNeed_Piece_Str = "Left") Or (BeadNeed_Piece_Str = "Right") Then
                    BeadNeeded = GliderHeightMiltion
                End If
            ElseIf (IsTwoWide = True) Then
                ' A two-wide "Bead for All" set reuses the full GliderHeight, which counts the
                ' outer perimeter only, unlike the sliding-door rule that sums both panels.
                If BeadType_Str = "Bead for All" Then
                    If BeadNeed_Piece_Str = "Complete Set" Then
                        BeadNeeded = GliderHeight
                    End If
                ElseIf (BeadType_Str = "Bead for Left Panel") Or (BeadType_Str = "Bead for Right Panel") Then
                    If BeadNeed_Piece_Str = "Complete Set" Then
                        BeadNeeded = (RoughOpeningWidth / 2 + RoughOpeningHeight) * 2 / 12
                    ElseIf (BeadNeed_Piece_Str = "Top") Or (BeadNeed_Piece_Str = "Bottom") Then
                        BeadNeeded = RoughOpeningWidth / 2 / 12
                    ElseIf (BeadNeed_Piece_Str = "Left") Or (BeadNeed_Piece_Str = "Right") Then
                        BeadNeeded = RoughOpeningHeight / 12
                    End If
                End If
            End If
        End If

        '========= starting to price

        If SeriesName = "Latitude Series" Then

            ' From here the length found above is priced by series. A series name matching none of
            ' the three branches leaves BeadPrice at zero before the extras are added.
            BasePrice = oWindow.LookupPricingAttr(DividerNotchSize_Str, "526", "-", "-", BookId)           'MLStep
            BeadPrice = BeadNeeded * BasePrice                                          'MLStep

        ElseIf SeriesName = "Windquest Series" Then

            ' In VB, And binds tighter than Or, so the trailing IsSlidingDoor test stands alone.
            ' Every Windquest sliding door takes this code-527 rate regardless of performance,
            ' while the listed casement-style types need an "Impact" or "Hurricane Zone"
            ' performance answer.
            If ((isCasement = True) Or (isAwning = True) Or (IsCasementAwningPicture = True) Or (IsCasementAwningTransom = True) Or _
(IsDoubleHungTransom = True) Or (IsSingleHungTransom = True) Or (IsDoubleHungStudio = True) Or (IsSingleHungStudio = True)) And _
(BeadPerformance_Str.Contains("Impact") Or BeadPerformance_Str.Contains("Hurricane Zone")) Or IsSlidingDoor = True Then         'Impact   

                BasePrice = oWindow.LookupPricingAttr(DividerNotchSize_Str, "527", "-", "-", BookId)           'MLStep
                BeadPrice = BeadNeeded * BasePrice                                          'MLStep

            ElseIf ((isCasement = True) Or (isAwning = True) Or (IsCasementAwningPicture = True) Or (IsCasementAwningTransom = True) Or _
(IsDoubleHungTransom = True) Or (IsSingleHungTransom = True) Or (IsDoubleHungStudio = True) Or (IsSingleHungStudio = True)) And _
            BeadPerformance_Str.Contains("Energy Performance") Then                   'vsqq Energy 

                ' Casement-style types with "Energy Performance" use their own rate code.
                ' Casement-style types matching neither performance test fall through to the hung
                ' and slider tests and may end with no price.
                BasePrice = oWindow.LookupPricingAttr(DividerNotchSize_Str, "528", "-", "-", BookId)           'MLStep
                BeadPrice = BeadNeeded * BasePrice                                          'MLStep

            ElseIf IsDoubleHung = True Or IsSingleHung = True Then 'updated 07-28-2010

                ' Hung units are priced at two rates, codes 527 and 529. Parts of the set are
                ' charged at each rate, so these branches build the price from the opening size
                ' instead of from BeadNeeded alone.
                Dim BasePrice1, BasePrice2 As Single
                BasePrice1 = oWindow.LookupPricingAttr(DividerNotchSize_Str, "527", "-", "-", BookId) 'MLStep
                BasePrice2 = oWindow.LookupPricingAttr(DividerNotchSize_Str, "529", "-", "-", BookId)  'MLStep

                If BeadNeed_Piece_Str = "Complete Set" And BeadType_Str = "Bead for All" Then
                    ' The run is split between the two rates, each getting half of GliderHeight
                    ' plus one width. For 36 by 60 that is (11+3)*BasePrice1 + (11+3)*BasePrice2.
                    BeadPrice = (GliderHeight / 2 + RoughOpeningWidth / 12) * BasePrice1 'MLStep
                    BeadPrice = BeadPrice + (GliderHeight / 2 + RoughOpeningWidth / 12) * BasePrice2 'MLStep

                    BeadPrice = Round(BeadPrice, 0.05, RoundDirection.Nearest)

                ElseIf (BeadNeed_Piece_Str = "Complete Set") And (BeadType_Str = "Bead for Bottom Sash") Then
                    ' A bottom-sash set charges one width at the first rate and the rest of that
                    ' sash's run at the second rate.
                    BeadPrice = Round(RoughOpeningWidth / 12 * BasePrice1 + ((RoughOpeningWidth + RoughOpeningHeight / 2 * 2) / 12) * BasePrice2, 0.05, RoundDirection.Nearest) 'MLStep

                ElseIf (BeadType_Str = "Bead for Bottom Sash") And (BeadNeed_Piece_Str = "Bottom") Then
                    BeadPrice = RoughOpeningWidth / 12 * BasePrice1 'MLStep

                ElseIf (BeadType_Str = "Bead for Bottom Sash") And (BeadNeed_Piece_Str = "Top") Then
                    BeadPrice = RoughOpeningWidth / 12 * BasePrice2 'MLStep

                ElseIf (BeadType_Str = "Bead for Top Sash") And (BeadNeed_Piece_Str = "Complete Set") Then
                    BeadPrice = GliderHeight1 * BasePrice2 'MLStep

                ElseIf (BeadType_Str = "Bead for Top Sash") And ((BeadNeed_Piece_Str = "Top") Or (BeadNeed_Piece_Str = "Bottom")) Then
                    BeadPrice = GliderWidthMiltion * BasePrice2 'MLStep
                ElseIf (BeadNeed_Piece_Str = "Left") Or (BeadNeed_Piece_Str = "Right") Then 'updated 04-26-2011
                    BeadPrice = BeadNeeded * BasePrice2
                Else
                    BeadPrice = BeadNeeded * BasePrice2 'MLStep
                End If

            ElseIf (IsSingleSlider = True) Then

                Dim BasePrice1, BasePrice2 As Single
                BasePrice1 = oWindow.LookupPricingAttr(DividerNotchSize_Str, "527", "-", "-", BookId)  'MLStep
                BasePrice2 = oWindow.LookupPricingAttr(DividerNotchSize_Str, "529", "-", "-", BookId)  'MLStep

                ' Only single sliders are priced here. Double, triple and picture sliders reach no
                ' Windquest branch and keep a zero price before the extras.
                If BeadNeed_Piece_Str = "Complete Set" And BeadType_Str = "Bead for All" Then
                    BeadPrice = RoughOpeningWidth / 12 * BasePrice1 'MLStep
                    ' One width is charged at the first rate. The other width and four heights are
                    ' charged at the second rate, matching the four-height slider run above.
                    BeadPrice = BeadPrice + (RoughOpeningWidth + RoughOpeningHeight * 4) / 12 * BasePrice2 'MLStep

                    BeadPrice = Round(BeadPrice, 0.05, RoundDirection.Nearest)

                ElseIf (BeadType_Str = "Bead for Left Sash") And (BeadNeed_Piece_Str <> "Right") And (BeadNeed_Piece_Str <> "Bottom") Then

                    If BeadNeed_Piece_Str = "Complete Set" Then
                        BeadPrice = (RoughOpeningWidth / 2) / 12 * BasePrice1
                        BeadPrice = BeadPrice + (RoughOpeningWidth / 2 + RoughOpeningHeight * 2) / 12 * BasePrice2
                        BeadPrice = Round(BeadPrice, 0.05, RoundDirection.Nearest)
                    ElseIf BeadNeed_Piece_Str = "Left" Then
                        BeadPrice = RoughOpeningHeight / 12 * BasePrice2
                    Else
                        BeadPrice = BeadNeeded * BasePrice2
                    End If
                ElseIf (BeadType_Str = "Bead for Right (Direct Set)") Then
                    ' A direct-set right sash is charged entirely at the second rate, for one
                    ' width plus two heights, whatever piece was chosen.
                    BeadPrice = Round((RoughOpeningWidth + RoughOpeningHeight * 2) / 12 * BasePrice2, 0.05, RoundDirection.Nearest)

                End If

            End If

        ElseIf SeriesName = "Forgent Series" Then

            ' Forgent prices GliderHeight rather than BeadNeeded, so only the full run, or one
            ' width for the radius piece, is charged. Single-side piece answers do not change the
            ' Forgent price.
            If BeadNeed_Piece_Str = "Radius Piece Only" Then
                GliderHeight = RoughOpeningWidth / 12

            End If

            BeadUnitPrice = 0
            ' The unit price is chosen by base colour and interior film colour. Any other
            ' combination keeps it at zero, which makes the Forgent bead price zero.
            If Specie_Base_Str = "Cloud" Then
                BeadUnitPrice = oWindow.LookupPricingAttr("GlzBdWhite", "1676", "Loose", "-", BookId)
            ElseIf Specie_Base_Str = "Sahara" And Specie_IntFilmFrm_Str = "None" Then
                BeadUnitPrice = oWindow.LookupPricingAttr("GlzBdSand", "1676", "Loose", "-", BookId)
            ElseIf Specie_Base_Str = "Sahara" And (Specie_IntFilmFrm_Str = "Midnight" Or Specie_IntFilmFrm_Str = "Bronze") Then
                BeadUnitPrice = oWindow.LookupPricingAttr("GlzBdFilm", "1676", "Loose", "-", BookId)
            End If

            BeadPrice = (GliderHeight) * (BeadUnitPrice)

        End If

        '========================= end of glazing bead length and price due to standard =========

        BeadPrice = Round(BeadPrice, 0.05, RoundDirection.Nearest)  '========= for all products in updating 2015.10.01

        ' By this point the series price has already been rounded once. The optional cover charge
        ' below is rounded on its own and added, and it is based on BeadNeeded, which on some
        ' Windquest paths differs from the length actually priced above.
        If Specie_Ext_Str = "Yes" Then
            Dim VinylCoverBasePrice As Single
            VinylCoverBasePrice = oWindow.LookupPricingAttr(DividerNotchSize_Str, "530", "-", "-", BookId)
            BeadPrice = BeadPrice + Round(BeadNeeded * VinylCoverBasePrice, 0.05, RoundDirection.Nearest)
        End If

        If IsRound = True Then
            ' A radius-head unit adds one flat charge that does not scale with length: a
            ' bend-labour lookup keyed by series for the "Glastra" model, or the code-531 lookup
            ' for any other model.
            If worder_Type_Str = "Glastra" Then
                BeadPrice = BeadPrice + oWindow.LookupPricingAttr("Bend Labor", "27", SeriesName, "-", BookId)
            Else
                Dim RoundCoverBasePrice As Single
                RoundCoverBasePrice = oWindow.LookupPricingAttr(DividerNotchSize_Str, "531", "-", "-", BookId)
                BeadPrice = BeadPrice + RoundCoverBasePrice
            End If
        End If

        ' ===== 04-11-2013 Vinyl minimum charge (10$)
        If IsVinyl = True Then
            ' The vinyl minimum applies to the order line as a whole. With Quantity 1, a price of
            ' 7 becomes 10. A Quantity that is neither 1 nor above 1 leaves the price unchanged.
            If Quantity = 1 And BeadPrice < 10 Then
                BeadPrice = 10
            ElseIf Quantity > 1 Then
                ' Across several units the minimum is spread per unit: with Quantity 4 and a price
                ' of 2, the line total is 8, so each unit is raised to 10/4 = 2.5.
                If BeadPrice * Quantity < 10 Then
                    BeadPrice = 10 / Quantity
                End If
            End If
        End If

        ' The returned value is per unit, after any minimum-charge adjustment, and is not
        ' multiplied by Quantity here.
        Return BeadPrice
    End Function
End Class
