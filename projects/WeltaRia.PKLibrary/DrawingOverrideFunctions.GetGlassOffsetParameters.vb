' Works out the glass offsets used to draw a window, door or sash kit, and writes them by name
' into the parameter collection of the DrawingInformation the caller passes in. It first computes
' each unit-type flag from the CSSharedFunctions checks. It then reads the model, vintage,
' construction type and interior colors as text, and takes the panel count from the parent
' windowset. Two separate If chains follow, and in each the first matching branch wins. The first
' chain covers Sterling and Traditional sash units; the second covers every other family. Where a
' value depends on shape or mulls, the code first adds it by name and then rewrites it through the
' same name. The Boolean result tells the caller whether the standard drawing values still apply.
Imports WeltaRia.Interface
Imports WeltaRia

Partial Public Class DrawingOverrideFunctions
    Inherits WeltaRia.VSAPKLibrary

#Region "Common Drawing Functions"

    ''' <summary>
    ''' Adds glass offset parameters to DrawingInfo for the units this code knows about, chosen
    ''' by unit type, model, series, vintage, interior color and mull layout. Returns False when
    ''' a set of offsets was added and True when nothing was added, so the caller keeps the
    ''' standard drawing values. The parameters go into the collection the caller passes in, by
    ''' name.
    ''' </summary>
    Public Function GetGlassOffsetParameters(ByVal window As AWindow, ByRef DrawingInfo As DrawingInformation) As Boolean
        ' Starts as True and is set to False only inside a branch that adds parameters. A
        ' branch whose own inner condition fails leaves it True.
        Dim Result As Boolean = True

        'Create temp variables for commonly used compare
        Dim isDoubleHung As Boolean = CSSharedFunctions.CC_IsDoubleHung(window)
        ' Every type flag is computed once up front, whether or not a branch uses it, so the
        ' conditions below compare plain Booleans.
        Dim isDoubleHungStudio As Boolean = CSSharedFunctions.CC_IsDoubleHungStudio(window)
        ' Single hung is paired with double hung in every condition that tests it, so single-hung
        ' units take the same Upper and Lower parameter names as double-hung ones. No branch tests
        ' single hung on its own.
        Dim isSingleHung As Boolean = CSSharedFunctions.CC_IsSingleHung(window)

        ' The inswing casement and inswing French casement flags each have a branch that tests no
        ' series, model or vintage. A unit that reaches either branch with its flag set takes that
        ' branch's fixed values.
        Dim isInswingCasement As Boolean = CSSharedFunctions.CC_IsInswingCasement(window)
        Dim isInswingFrenchCasement As Boolean = CSSharedFunctions.CC_IsInswingFrenchCasement(window)
        ' Pocket windows are matched on this flag alone, but only after every hung-window branch
        ' above has failed. A pocket unit that also matched an earlier branch would take that
        ' branch's values instead.
        Dim isPocketWindow As Boolean = CSSharedFunctions.CC_IsPocketWindow(window)
        ' Only the Sterling, Traditional and Magnum branches accept sash kits. Old World Classic,
        ' Majesta and the Forgent hung branches test double or single hung and never this flag.
        Dim isSashKit As Boolean = CSSharedFunctions.CC_IsSashKit(window)

        Dim isExteriorDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(window)
        ' Sliding doors are tested only together with the "Viewport" model and a panel count of
        ' one or two. Any other sliding door goes on to the later branches.
        Dim isSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(window)

        ' Both Forgent sliding flags are tested twice. Early in the chain they are combined with
        ' the Forgent 2.0 flag; later they are tested alone. A Forgent 2.0 unit therefore never
        ' reaches the later pair.
        Dim isForgentSlidingWindow As Boolean = CSSharedFunctions.CC_IsForgentSlidingWindow(window)
        Dim isForgentTripleSlidingWindow As Boolean = CSSharedFunctions.CC_IsForgentTripleSlidingWindow(window)
        ' Plain double and triple sliding are tested after the Forgent sliding and Viewport
        ' branches, so any unit that matched one of those keeps the earlier values.
        Dim isDoubleSliding As Boolean = CSSharedFunctions.CC_IsDoubleSliding(window)
        Dim isTripleSliding As Boolean = CSSharedFunctions.CC_IsTripleSliding(window)
        Dim isSlidingDoorTransom As Boolean = CSSharedFunctions.CC_IsSlidingDoorTransom(window)


        ' Casement, awning, bow and bay are treated as one group. The Ultra and Heritage push-out
        ' and crank-out branches test them with a single Or.
        Dim isCasement As Boolean = CSSharedFunctions.CC_IsCasement(window)
        Dim isCasementBow As Boolean = CSSharedFunctions.CC_IsCasementBow(window)
        Dim isCasementBay As Boolean = CSSharedFunctions.CC_IsCasementBay(window)

        Dim iSAwning As Boolean = CSSharedFunctions.CC_IsAwning(window)
        ' French casements have their own run of branches. These use Fixed and Operating parameter
        ' names, a "Distance Between Glass" value and four interlock offsets, where plain
        ' casements use single-glass names.
        Dim isFrenchCasement As Boolean = CSSharedFunctions.CC_IsFrenchCasement(window)
        ' Tilt-turn units get offsets only when the series is "Heritage Series" and the
        ' construction type is "Finished Frame". They are the only units whose offsets depend on
        ' mulls.
        Dim isTiltTurn As Boolean = CSSharedFunctions.CC_IsTiltTurn(window)
        Dim isCasementAwningPicture As Boolean = CSSharedFunctions.CC_IsCasementAwningPicture(window)
        Dim isCasementAwningTransom As Boolean = CSSharedFunctions.CC_IsCasementAwningTransom(window)

        Dim isVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(window)
        Dim is4500 As Boolean = CSSharedFunctions.CC_Is4500(window)

        ' The three stand-alone component part flags sit at the end of the chain, so they are
        ' reached only when no window or door branch above has matched.
        Dim isStandAloneComponentPartsGlass As Boolean = CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(window)
        Dim isStandAloneComponentPartsScreen As Boolean = CSSharedFunctions.CC_IsStandAloneComponentPartsScreen(window)
        Dim isStandAloneComponentPartsPanelInsert As Boolean = CSSharedFunctions.CC_IsStandAloneComponentPartsPanelInsert(window)

        ' The Forgent 2.0 flag never selects a branch on its own. Each branch that tests it also
        ' needs double hung, double hung studio, a Forgent sliding type or the direct-set flag.
        Dim isForgent2_0 As Boolean = CSSharedFunctions.CC_IsForgent2_0(window)
        Dim isForgentDoubleHungDirectSet As Boolean = CSSharedFunctions.CC_IsForgentDoubleHungDirectSet(window)

        ' Stays 0 when there is no parent windowset or no "Number of Panels Wide" question, so
        ' neither Viewport sliding door branch can match.
        Dim numberOfHorPanels As Single

        ' The parent windowset is checked first so the layout question is never looked up on a
        ' window without one.
        If IsNothing(window.ParentWindowset) = False Then
            ' The indexer returns Nothing when the windowset has no question of that name. This
            ' check keeps the second lookup from reading CurrentFloatValue off a missing entry.
            If IsNothing(window.ParentWindowset.LayoutQuestions("Number of Panels Wide")) = False Then
                ' The value is stored as a Single and later compared with 1 and 2 for exact
                ' equality. A count such as 3 matches neither Viewport branch.
                numberOfHorPanels = window.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        'Unit Questions
        Dim SeriesValue As String
        ' The vintage answer is read only by the casement crank-out and French casement branches.
        ' The construction type is read only by the tilt-turn branch.
        Dim ConstructionTypeVal As String, VintageVal As String, UnitModelVal As String, PanelStyle As String
        ' Interior sash and frame film colors select the dark variants. A unit matches when either
        ' color is "Midnight" or "Bronze", so one dark part is enough.
        Dim FrameColorInteriorVal As String, SashColorInteriorVal As String

        ' All answers below are compared as exact text. "Sterling" is the only model tested
        ' with Contains, so any model text holding that word takes the Sterling values.
        SeriesValue = window.SeriesName.ToString
        ' The model is matched exactly everywhere except the Sterling test. The Majesta branches
        ' also need the series to match, so a Majesta unit in another series moves on down the
        ' chain.
        UnitModelVal = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Model", True, "")
        VintageVal = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Vintage", True, "")
        ConstructionTypeVal = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Construction Type", True, "")
        PanelStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Panel Style", True, "")
        ' The sash color and the frame color come from the same "Species-Finish-Color" group.
        ' Every color test below joins the two with Or, so which one holds the dark value does not
        ' matter.
        SashColorInteriorVal = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Species-Finish-Color", "Interior Film Sash Color", True, "")
        FrameColorInteriorVal = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Species-Finish-Color", "Interior Film Frame Color", True, "")

        ' This first chain stands on its own. The Magnum chain below is a separate If, so a
        ' unit matched here is still tested there.
        If (isDoubleHung Or isSingleHung Or isSashKit) And UnitModelVal.Contains("Sterling") Then
            ''Sterling 95 Series Start       
            DrawingInfo.Parameters.Add("Glass Upper Left Side Offset", 2.75)
            ' In the Sterling set the left, right and combined side offsets are equal for both
            ' sashes, at 2.75 each.
            DrawingInfo.Parameters.Add("Glass Upper Right Side Offset", 2.75)
            DrawingInfo.Parameters.Add("Glass Upper Side Offset", 2.75)
            ' The upper sill, lower head and distance between glass all share 1.375. This is the
            ' rail region where the two sashes meet.
            DrawingInfo.Parameters.Add("Glass Upper Sill Offset", 1.375)
            DrawingInfo.Parameters.Add("Glass Lower Left Side Offset", 2.75)
            DrawingInfo.Parameters.Add("Glass Lower Right Side Offset", 2.75)
            DrawingInfo.Parameters.Add("Glass Lower Side Offset", 2.75)
            ' The lower sill of 4.5 is the largest value in this set, 1.75 more than the 2.75 side
            ' offset.
            DrawingInfo.Parameters.Add("Glass Lower Sill Offset", 4.5)
            DrawingInfo.Parameters.Add("Glass Lower Head Offset", 1.375)
            DrawingInfo.Parameters.Add("Distance Between Glass", 1.375)
            ' Both arms add 2.5625, so a shaped head gets the same upper head offset as a
            ' square one.
            If window.Shape = WindowTypes.CircleHead Or window.Shape = WindowTypes.ArchTopDoubleHung Or window.Shape = WindowTypes.EyebrowHead Or window.Shape = WindowTypes.TriangleHead Then
                ' Only these four shapes take the first arm. Every other shape takes the Else arm.
                DrawingInfo.Parameters.Add("Glass Upper Head Offset", 2.5625)
            Else
                DrawingInfo.Parameters.Add("Glass Upper Head Offset", 2.5625)
            End If
            ' Double-hung sets use Upper and Lower names for the two sashes plus "Distance
            ' Between Glass". In this set the upper sill, lower head and distance between
            ' glass are all 1.375.
            Result = False
            ''Sterling 95 Series End
        ElseIf (isSashKit) And UnitModelVal = "Traditional" Then
            ''Traditional 95 Series Start       
            DrawingInfo.Parameters.Add("Glass Upper Left Side Offset", 2.75)
            ' This branch takes only sash kits whose model is exactly "Traditional". A Traditional
            ' double or single hung unit skips it and is tried against the second chain.
            DrawingInfo.Parameters.Add("Glass Upper Right Side Offset", 2.75)
            DrawingInfo.Parameters.Add("Glass Upper Side Offset", 2.75)
            ' Traditional uses 1.25 where Sterling uses 1.375 for the upper sill, lower head and
            ' distance between glass, 0.125 less. The side and lower sill values match Sterling's.
            DrawingInfo.Parameters.Add("Glass Upper Sill Offset", 1.25)
            DrawingInfo.Parameters.Add("Glass Lower Left Side Offset", 2.75)
            DrawingInfo.Parameters.Add("Glass Lower Right Side Offset", 2.75)
            DrawingInfo.Parameters.Add("Glass Lower Side Offset", 2.75)
            DrawingInfo.Parameters.Add("Glass Lower Sill Offset", 4.5)
            DrawingInfo.Parameters.Add("Glass Lower Head Offset", 1.25)
            DrawingInfo.Parameters.Add("Distance Between Glass", 1.25)
            If window.Shape = WindowTypes.CircleHead Or window.Shape = WindowTypes.ArchTopDoubleHung Or window.Shape = WindowTypes.EyebrowHead Or window.Shape = WindowTypes.TriangleHead Then
                ' Traditional's upper head of 2.6875 is 0.125 more than Sterling's 2.5625, and it
                ' does not change with shape.
                DrawingInfo.Parameters.Add("Glass Upper Head Offset", 2.6875)
            Else
                DrawingInfo.Parameters.Add("Glass Upper Head Offset", 2.6875)
            End If
            ' Because this is an ElseIf, a Sterling match skips this test. In either case control
            ' still reaches the Magnum chain below.
            Result = False
            ''Traditional 95 Series End
        End If

        ' Magnum takes sash kits as well as double and single hung. Old World Classic and
        ' Majesta below take only double and single hung.
        If (isDoubleHung Or isSingleHung Or isSashKit) And UnitModelVal = "Magnum" Then
            ''Magnum 185 Series Start
            DrawingInfo.Parameters.Add("Glass Upper Left Side Offset", 4.28125)
            ' Magnum sides are 4.28125 for both sashes and for the combined side name.
            DrawingInfo.Parameters.Add("Glass Upper Right Side Offset", 4.28125)
            DrawingInfo.Parameters.Add("Glass Upper Side Offset", 4.28125)
            DrawingInfo.Parameters.Add("Glass Upper Sill Offset", 1.25)
            DrawingInfo.Parameters.Add("Glass Lower Left Side Offset", 4.28125)
            DrawingInfo.Parameters.Add("Glass Lower Right Side Offset", 4.28125)
            DrawingInfo.Parameters.Add("Glass Lower Side Offset", 4.28125)
            ' The lower sill is 5.40625, which is the 4.28125 side plus 1.125.
            DrawingInfo.Parameters.Add("Glass Lower Sill Offset", 5.40625)
            DrawingInfo.Parameters.Add("Glass Lower Head Offset", 1.25)
            ' Unlike Sterling, Magnum's distance between glass (1.375) differs from its upper sill
            ' and lower head (1.25).
            DrawingInfo.Parameters.Add("Distance Between Glass", 1.375)
            ' For shaped heads the upper head offset is 4.28125, equal to the side offset. A
            ' square head uses 3.28125, one less.
            If window.Shape = WindowTypes.CircleHead Or window.Shape = WindowTypes.ArchTopDoubleHung Or window.Shape = WindowTypes.EyebrowHead Or window.Shape = WindowTypes.TriangleHead Then
                DrawingInfo.Parameters.Add("Glass Upper Head Offset", 4.28125)
            Else
                DrawingInfo.Parameters.Add("Glass Upper Head Offset", 3.28125)
            End If
            ' Reached after either head arm, so every Magnum match returns False.
            Result = False
            ''Magnum 185 Series End
        ElseIf (isDoubleHung Or isSingleHung) And UnitModelVal = "Old World Classic" Then
            ''Old World Classic 103 Series Start
            DrawingInfo.Parameters.Add("Glass Upper Left Side Offset", 5.40625)
            ' Old World Classic sides are 5.40625, the same figure as Magnum's lower sill.
            DrawingInfo.Parameters.Add("Glass Upper Right Side Offset", 5.40625)
            DrawingInfo.Parameters.Add("Glass Upper Side Offset", 5.40625)
            ' The head value is added here so that the FloatValue writes below can find it by
            ' name. Those writes must therefore come after this Add.
            DrawingInfo.Parameters.Add("Glass Upper Head Offset", 3.28125)
            DrawingInfo.Parameters.Add("Glass Upper Sill Offset", 1.25)
            DrawingInfo.Parameters.Add("Glass Lower Left Side Offset", 5.40625)
            DrawingInfo.Parameters.Add("Glass Lower Right Side Offset", 5.40625)
            DrawingInfo.Parameters.Add("Glass Lower Side Offset", 5.40625)
            ' The lower sill of 5.390625 is one sixty-fourth below Magnum's 5.40625.
            DrawingInfo.Parameters.Add("Glass Lower Sill Offset", 5.390625)
            DrawingInfo.Parameters.Add("Glass Lower Head Offset", 1.25)
            DrawingInfo.Parameters.Add("Distance Between Glass", 1.375)
            If window.Shape = WindowTypes.CircleHead Or window.Shape = WindowTypes.ArchTopDoubleHung Or window.Shape = WindowTypes.EyebrowHead Or window.Shape = WindowTypes.TriangleHead Then
                ' A shaped head gets 5.40625, equal to the sides. A square head is rewritten with
                ' the 3.28125 it already held.
                DrawingInfo.Parameters("Glass Upper Head Offset").FloatValue = 5.40625
            Else
                DrawingInfo.Parameters("Glass Upper Head Offset").FloatValue = 3.28125
            End If
            Result = False
            ''Old World Classic 103 Series End
        ElseIf (isDoubleHung Or isSingleHung) And UnitModelVal = "Majesta" And SeriesValue = "Heritage Series" Then
            ''Majesta Heritage Series Start
            DrawingInfo.Parameters.Add("Glass Upper Left Side Offset", 3.6875)
            ' This branch needs model "Majesta" and series "Heritage Series" together. A Majesta
            ' unit in any other series except "Ultra Series" goes on down the chain.
            DrawingInfo.Parameters.Add("Glass Upper Right Side Offset", 3.6875)
            DrawingInfo.Parameters.Add("Glass Upper Side Offset", 3.6875)
            ' 3.78125 is the square-head value. Shaped heads drop to 3.6875, matching the sides, a
            ' difference of 0.09375.
            DrawingInfo.Parameters.Add("Glass Upper Head Offset", 3.78125)
            DrawingInfo.Parameters.Add("Glass Upper Sill Offset", 1.5)
            DrawingInfo.Parameters.Add("Glass Lower Left Side Offset", 3.6875)
            DrawingInfo.Parameters.Add("Glass Lower Right Side Offset", 3.6875)
            DrawingInfo.Parameters.Add("Glass Lower Side Offset", 3.6875)
            DrawingInfo.Parameters.Add("Glass Lower Sill Offset", 5.71875)
            DrawingInfo.Parameters.Add("Glass Lower Head Offset", 1.5)
            ' Majesta uses 1.125 between glass, smaller than its 1.5 upper sill and lower head.
            DrawingInfo.Parameters.Add("Distance Between Glass", 1.125)
            If window.Shape = WindowTypes.CircleHead Or window.Shape = WindowTypes.ArchTopDoubleHung Or window.Shape = WindowTypes.EyebrowHead Or window.Shape = WindowTypes.TriangleHead Then
                DrawingInfo.Parameters("Glass Upper Head Offset").FloatValue = 3.6875
            Else
                DrawingInfo.Parameters("Glass Upper Head Offset").FloatValue = 3.78125
            End If
            Result = False
            ''Majesta Heritage Series End
        ElseIf (isDoubleHung Or isSingleHung) And UnitModelVal = "Majesta" And SeriesValue = "Ultra Series" Then
            ''Majesta Ultra Series Start
            DrawingInfo.Parameters.Add("Glass Upper Left Side Offset", 3.6875)
            ' Same parameter names as the Heritage branch, but with different sill, head and rail
            ' values.
            DrawingInfo.Parameters.Add("Glass Upper Right Side Offset", 3.6875)
            DrawingInfo.Parameters.Add("Glass Upper Side Offset", 3.6875)
            ' The square head is 3.734375. A shaped head drops to 3.640625, 0.09375 lower and
            ' 0.046875 below the 3.6875 side, unlike Heritage where it equals the side.
            DrawingInfo.Parameters.Add("Glass Upper Head Offset", 3.734375)
            DrawingInfo.Parameters.Add("Glass Upper Sill Offset", 1.71875)
            DrawingInfo.Parameters.Add("Glass Lower Left Side Offset", 3.6875)
            DrawingInfo.Parameters.Add("Glass Lower Right Side Offset", 3.6875)
            DrawingInfo.Parameters.Add("Glass Lower Side Offset", 3.6875)
            ' The lower sill is 5.765625 and the upper sill and lower head are 1.71875, all a
            ' little above the Heritage figures.
            DrawingInfo.Parameters.Add("Glass Lower Sill Offset", 5.765625)
            DrawingInfo.Parameters.Add("Glass Lower Head Offset", 1.71875)
            DrawingInfo.Parameters.Add("Distance Between Glass", 1.125)
            If window.Shape = WindowTypes.CircleHead Or window.Shape = WindowTypes.ArchTopDoubleHung Or window.Shape = WindowTypes.EyebrowHead Or window.Shape = WindowTypes.TriangleHead Then
                DrawingInfo.Parameters("Glass Upper Head Offset").FloatValue = 3.640625
            Else
                DrawingInfo.Parameters("Glass Upper Head Offset").FloatValue = 3.734375
            End If
            Result = False
            ''Majesta Ultra Series End
        ElseIf isForgent2_0 And isDoubleHung And (SashColorInteriorVal = "Midnight" Or FrameColorInteriorVal = "Midnight" Or SashColorInteriorVal = "Bronze" Or FrameColorInteriorVal = "Bronze") Then
            ''Forgent 2.0 Series Start
            DrawingInfo.Parameters.Add("Glass Upper Left Side Offset", 2.65625)
            ' The dark-color branch must come before the plain Forgent 2.0 double-hung branch. The
            ' chain stops at its first match, so reversing them would leave this branch
            ' unreachable. With a Midnight sash the sides become 2.65625 instead of 2.625, and
            ' every other value is the same.
            DrawingInfo.Parameters.Add("Glass Upper Right Side Offset", 2.65625)
            DrawingInfo.Parameters.Add("Glass Upper Side Offset", 2.65625)
            ' The upper head stays 2.65625 in both color variants. No Forgent 2.0 branch tests the
            ' window shape.
            DrawingInfo.Parameters.Add("Glass Upper Head Offset", 2.65625)
            DrawingInfo.Parameters.Add("Glass Upper Sill Offset", 1.734375)
            DrawingInfo.Parameters.Add("Glass Lower Left Side Offset", 2.65625)
            DrawingInfo.Parameters.Add("Glass Lower Right Side Offset", 2.65625)
            DrawingInfo.Parameters.Add("Glass Lower Side Offset", 2.65625)
            DrawingInfo.Parameters.Add("Glass Lower Sill Offset", 2.734375)
            ' Here the lower head (3.046875) is larger than the upper sill (1.734375). In the
            ' older hung sets these two values are equal.
            DrawingInfo.Parameters.Add("Glass Lower Head Offset", 3.046875)
            DrawingInfo.Parameters.Add("Distance Between Glass", 1.453125)
            Result = False
        ElseIf isForgent2_0 And isDoubleHung Then
            ' The plain variant differs from the dark one only in its six side offsets, at 2.625,
            ' one thirty-second less.
            DrawingInfo.Parameters.Add("Glass Upper Left Side Offset", 2.625)
            DrawingInfo.Parameters.Add("Glass Upper Right Side Offset", 2.625)
            DrawingInfo.Parameters.Add("Glass Upper Side Offset", 2.625)
            DrawingInfo.Parameters.Add("Glass Upper Head Offset", 2.65625)
            DrawingInfo.Parameters.Add("Glass Upper Sill Offset", 1.734375)
            DrawingInfo.Parameters.Add("Glass Lower Left Side Offset", 2.625)
            DrawingInfo.Parameters.Add("Glass Lower Right Side Offset", 2.625)
            DrawingInfo.Parameters.Add("Glass Lower Side Offset", 2.625)
            DrawingInfo.Parameters.Add("Glass Lower Sill Offset", 2.734375)
            DrawingInfo.Parameters.Add("Glass Lower Head Offset", 3.046875)
            DrawingInfo.Parameters.Add("Distance Between Glass", 1.453125)
            Result = False
        ElseIf isForgent2_0 And isDoubleHungStudio Then
            ' The studio unit gets single-glass names with all five values at 2.640625, and no
            ' color test.
            DrawingInfo.Parameters.Add("Glass Head Offset", 2.640625)
            DrawingInfo.Parameters.Add("Glass Sill Offset", 2.640625)
            DrawingInfo.Parameters.Add("Glass Side Offset", 2.640625)
            DrawingInfo.Parameters.Add("Glass Left Side Offset", 2.640625)
            DrawingInfo.Parameters.Add("Glass Right Side Offset", 2.640625)
            Result = False
            ''Forgent 2.0 Series End
        ElseIf isForgent2_0 And isForgentSlidingWindow And (SashColorInteriorVal = "Midnight" Or FrameColorInteriorVal = "Midnight" Or SashColorInteriorVal = "Bronze" Or FrameColorInteriorVal = "Bronze") Then
            ''Forgent 2.0 Sliding Series Start
            DrawingInfo.Parameters.Add("Distance Between Glass", 1.46875)
            ' The dark sliding set gives the operating side 2.796875, one sixty-fourth more than
            ' the fixed side's 2.734375.
            DrawingInfo.Parameters.Add("Glass Fixed Head Offset", 2.734375)
            DrawingInfo.Parameters.Add("Glass Fixed Side Offset", 2.734375)
            DrawingInfo.Parameters.Add("Glass Fixed Sill Offset", 2.734375)
            DrawingInfo.Parameters.Add("Glass Operating Head Offset", 2.734375)
            DrawingInfo.Parameters.Add("Glass Operating Side Offset", 2.796875)
            DrawingInfo.Parameters.Add("Glass Operating Sill Offset", 2.734375)
            ' The four interlock offsets are added as 0, so the names exist even though they carry
            ' no offset.
            DrawingInfo.Parameters.Add("Operating Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Glass Operating Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Fixed Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Glass Fixed Interlock Offset", 0)
            Result = False
        ElseIf isForgent2_0 And isForgentSlidingWindow Then
            DrawingInfo.Parameters.Add("Distance Between Glass", 1.46875)
            ' The plain sliding variant lowers head and sill to 2.703125, one thirty-second less.
            ' Both side values are unchanged.
            DrawingInfo.Parameters.Add("Glass Fixed Head Offset", 2.703125)
            DrawingInfo.Parameters.Add("Glass Fixed Side Offset", 2.734375)
            DrawingInfo.Parameters.Add("Glass Fixed Sill Offset", 2.703125)
            DrawingInfo.Parameters.Add("Glass Operating Head Offset", 2.703125)
            DrawingInfo.Parameters.Add("Glass Operating Side Offset", 2.796875)
            DrawingInfo.Parameters.Add("Glass Operating Sill Offset", 2.703125)
            DrawingInfo.Parameters.Add("Operating Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Glass Operating Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Fixed Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Glass Fixed Interlock Offset", 0)
            Result = False
        ElseIf isForgent2_0 And isForgentTripleSlidingWindow And (SashColorInteriorVal = "Midnight" Or FrameColorInteriorVal = "Midnight" Or SashColorInteriorVal = "Bronze" Or FrameColorInteriorVal = "Bronze") Then
            ''Forgent 2.0 Sliding Series End
            ''Forgent 2.0 Triple Sliding Series Start
            DrawingInfo.Parameters.Add("Glass Left Head Offset", 2.734375)
            ' Triple sliders use Left, Right and Center names. The center glass gets only head and
            ' sill, and each of the two meeting points gets its own distance.
            DrawingInfo.Parameters.Add("Glass Left Sill Offset", 2.734375)
            DrawingInfo.Parameters.Add("Glass Left Side Offset", 2.796875)
            DrawingInfo.Parameters.Add("Glass Right Head Offset", 2.734375)
            DrawingInfo.Parameters.Add("Glass Right Sill Offset", 2.734375)
            DrawingInfo.Parameters.Add("Glass Right Side Offset", 2.796875)
            DrawingInfo.Parameters.Add("Glass Center Head Offset", 2.734375)
            DrawingInfo.Parameters.Add("Glass Center Sill Offset", 2.734375)
            DrawingInfo.Parameters.Add("Distance Between Left Glass", 1.46875)
            DrawingInfo.Parameters.Add("Distance Between Right Glass", 1.46875)
            Result = False
        ElseIf isForgent2_0 And isForgentTripleSlidingWindow Then
            ' The plain triple variant lowers every head and sill to 2.703125. The outer sides and
            ' both distances are unchanged.
            DrawingInfo.Parameters.Add("Glass Left Head Offset", 2.703125)
            DrawingInfo.Parameters.Add("Glass Left Sill Offset", 2.703125)
            DrawingInfo.Parameters.Add("Glass Left Side Offset", 2.796875)
            DrawingInfo.Parameters.Add("Glass Right Head Offset", 2.703125)
            DrawingInfo.Parameters.Add("Glass Right Sill Offset", 2.703125)
            DrawingInfo.Parameters.Add("Glass Right Side Offset", 2.796875)
            DrawingInfo.Parameters.Add("Glass Center Head Offset", 2.703125)
            DrawingInfo.Parameters.Add("Glass Center Sill Offset", 2.703125)
            DrawingInfo.Parameters.Add("Distance Between Left Glass", 1.46875)
            DrawingInfo.Parameters.Add("Distance Between Right Glass", 1.46875)
            Result = False
            ''Forgent 2.0 Triple Sliding Series End
        ElseIf isForgent2_0 And isForgentDoubleHungDirectSet Then
            ' The direct-set unit gets 1.467625 for all five single-glass names, with no color
            ' test.
            DrawingInfo.Parameters.Add("Glass Head Offset", 1.467625)
            DrawingInfo.Parameters.Add("Glass Sill Offset", 1.467625)
            DrawingInfo.Parameters.Add("Glass Side Offset", 1.467625)
            DrawingInfo.Parameters.Add("Glass Left Side Offset", 1.467625)
            DrawingInfo.Parameters.Add("Glass Right Side Offset", 1.467625)
            Result = False
        ElseIf (isDoubleHung Or isSingleHung) And SeriesValue = "Forgent Series" Then
            ' Once a Forgent Series hung unit reaches the outer test, the chain ends here. Without
            ' a dark color nothing is added and Result stays True, and the pocket, casement and
            ' other branches are never tried. Forgent 2.0 double-hung units were already taken
            ' above, so this branch gets single hung and non-2.0 double hung units.
            If FrameColorInteriorVal = "Midnight" Or SashColorInteriorVal = "Midnight" Or FrameColorInteriorVal = "Bronze" Or SashColorInteriorVal = "Bronze" Then
                ''Forgent 1.0 Single Hung Series Start
                DrawingInfo.Parameters.Add("Glass Upper Left Side Offset", 3.078125)
                ' The dark Forgent Series set gives 3.078125 sides, a 3.125 lower sill and
                ' 3.046875 for both the upper and lower head.
                DrawingInfo.Parameters.Add("Glass Upper Right Side Offset", 3.078125)
                DrawingInfo.Parameters.Add("Glass Upper Side Offset", 3.078125)
                DrawingInfo.Parameters.Add("Glass Upper Head Offset", 3.046875)
                DrawingInfo.Parameters.Add("Glass Upper Sill Offset", 1.734375)
                DrawingInfo.Parameters.Add("Glass Lower Left Side Offset", 3.078125)
                DrawingInfo.Parameters.Add("Glass Lower Right Side Offset", 3.078125)
                DrawingInfo.Parameters.Add("Glass Lower Side Offset", 3.078125)
                DrawingInfo.Parameters.Add("Glass Lower Sill Offset", 3.125)
                DrawingInfo.Parameters.Add("Glass Lower Head Offset", 3.046875)
                DrawingInfo.Parameters.Add("Distance Between Glass", 1.453125)
                Result = False
                ''Forgent 1.0 Single Hung Series End
            End If
        ElseIf isPocketWindow Then
            ' In the pocket set the combined upper and lower side offsets are 5.5, the sum of the
            ' 2.75 left and right values. The other hung sets repeat the single side value there.
            DrawingInfo.Parameters.Add("Glass Upper Left Side Offset", 2.75)
            DrawingInfo.Parameters.Add("Glass Upper Right Side Offset", 2.75)
            DrawingInfo.Parameters.Add("Glass Upper Side Offset", 5.5)
            ' The pocket upper head is 2.6875 with no shape test.
            DrawingInfo.Parameters.Add("Glass Upper Head Offset", 2.6875)
            DrawingInfo.Parameters.Add("Glass Upper Sill Offset", 1.25)
            DrawingInfo.Parameters.Add("Glass Lower Left Side Offset", 2.75)
            DrawingInfo.Parameters.Add("Glass Lower Right Side Offset", 2.75)
            DrawingInfo.Parameters.Add("Glass Lower Side Offset", 5.5)
            ' The pocket lower sill is 3.90625.
            DrawingInfo.Parameters.Add("Glass Lower Sill Offset", 3.90625)
            DrawingInfo.Parameters.Add("Glass Lower Head Offset", 1.25)
            DrawingInfo.Parameters.Add("Distance Between Glass", 1.375)
            Result = False
        ElseIf isInswingCasement Then
            ' Inswing casements use single-glass names. The sill of 4.5625 is 2.25 more than the
            ' 2.3125 head, and the sides are 2.34375.
            DrawingInfo.Parameters.Add("Glass Head Offset", 2.3125)
            DrawingInfo.Parameters.Add("Glass Sill Offset", 4.5625)
            DrawingInfo.Parameters.Add("Glass Side Offset", 2.34375)
            DrawingInfo.Parameters.Add("Glass Left Side Offset", 2.34375)
            DrawingInfo.Parameters.Add("Glass Right Side Offset", 2.34375)
            Result = False
        ElseIf isInswingFrenchCasement Then
            ''85 Deluxe Inswing French Casement Start
            DrawingInfo.Parameters.Add("Distance Between Glass", 3.75)
            ' In the inswing French set the fixed and operating values are identical: 2.3125 head
            ' and side, and 4.5625 sill. The 3.75 between glass is the widest French casement
            ' distance in this method.
            DrawingInfo.Parameters.Add("Glass Fixed Head Offset", 2.3125)
            DrawingInfo.Parameters.Add("Glass Fixed Side Offset", 2.3125)
            DrawingInfo.Parameters.Add("Glass Fixed Sill Offset", 4.5625)
            DrawingInfo.Parameters.Add("Glass Operating Head Offset", 2.3125)
            DrawingInfo.Parameters.Add("Glass Operating Side Offset", 2.3125)
            DrawingInfo.Parameters.Add("Glass Operating Sill Offset", 4.5625)
            DrawingInfo.Parameters.Add("Operating Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Glass Operating Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Fixed Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Glass Fixed Interlock Offset", 0)
            Result = False
            ''85 Deluxe Inswing French Casement End
        ElseIf (isCasement Or iSAwning Or isCasementBow Or isCasementBay) And (SeriesValue = "Ultra Series" And (UnitModelVal = "Push Out" Or UnitModelVal = "EP Push Out")) Then
            ''Ultra Series Casement Push Out Start
            DrawingInfo.Parameters.Add("Glass Head Offset", 3.0625)
            ' Both "Push Out" and "EP Push Out" match here. All five offsets are 3.0625.
            DrawingInfo.Parameters.Add("Glass Sill Offset", 3.0625)
            DrawingInfo.Parameters.Add("Glass Side Offset", 3.0625)
            DrawingInfo.Parameters.Add("Glass Left Side Offset", 3.0625)
            DrawingInfo.Parameters.Add("Glass Right Side Offset", 3.0625)
            Result = False
            ''Ultra Series Casement Push Out End
        ElseIf (isCasement Or iSAwning Or isCasementBow Or isCasementBay) And (SeriesValue = "Ultra Series" And UnitModelVal = "Crank Out") And (VintageVal = "#106" Or VintageVal.Contains("Pre-#106") Or VintageVal = "#106 / Pre-#214 Euro Hinge Locations" Or VintageVal = "Lock Box") Then
            ''Ultra Series Casement Crank Out #106 Start
            DrawingInfo.Parameters.Add("Glass Head Offset", 2.375)
            ' A vintage matches if it equals "#106", "Lock Box" or the long "#106 / Pre-#214"
            ' text, or if it contains "Pre-#106" anywhere. An Ultra crank-out unit with any other
            ' vintage goes on to the later branches.
            DrawingInfo.Parameters.Add("Glass Sill Offset", 2.375)
            DrawingInfo.Parameters.Add("Glass Side Offset", 2.375)
            DrawingInfo.Parameters.Add("Glass Left Side Offset", 2.375)
            DrawingInfo.Parameters.Add("Glass Right Side Offset", 2.375)
            Result = False
        ElseIf (isCasement Or iSAwning Or isCasementBow Or isCasementBay) And (SeriesValue = "Heritage Series" And UnitModelVal = "Push Out") Then
            ''Heritage Series Casement Push Out Start
            DrawingInfo.Parameters.Add("Glass Head Offset", 3.09375)
            ' Only the exact model "Push Out" matches, so a Heritage "EP Push Out" casement is not
            ' caught here. Heritage's 3.09375 is one thirty-second above Ultra's 3.0625.
            DrawingInfo.Parameters.Add("Glass Sill Offset", 3.09375)
            DrawingInfo.Parameters.Add("Glass Side Offset", 3.09375)
            DrawingInfo.Parameters.Add("Glass Left Side Offset", 3.09375)
            DrawingInfo.Parameters.Add("Glass Right Side Offset", 3.09375)
            Result = False
            ''Heritage Series Casement Push Out End
        ElseIf isFrenchCasement And window.Shape = WindowTypes.TriangleHead And SeriesValue <> "Ultra Series" And UnitModelVal <> "Push Out" Then
            ' Triangle-head French casements outside the Ultra series land here unless the model
            ' is exactly "Push Out". An "EP Push Out" triangle passes. This test comes first, so a
            ' triangle-head Heritage Crank Out Pre-#603 unit takes a 2.421875 fixed sill rather
            ' than the 2.375 two branches down.
            DrawingInfo.Parameters.Add("Distance Between Glass", 3)
            DrawingInfo.Parameters.Add("Glass Fixed Head Offset", 2.375)
            DrawingInfo.Parameters.Add("Glass Fixed Side Offset", 2.375)
            DrawingInfo.Parameters.Add("Glass Fixed Sill Offset", 2.421875)
            DrawingInfo.Parameters.Add("Glass Operating Head Offset", 2.375)
            DrawingInfo.Parameters.Add("Glass Operating Side Offset", 2.375)
            DrawingInfo.Parameters.Add("Glass Operating Sill Offset", 2.421875)
            ' In the crank-out French sets "Operating Interlock Offset" is 2.375. The other three
            ' interlock names stay 0.
            DrawingInfo.Parameters.Add("Operating Interlock Offset", 2.375)
            DrawingInfo.Parameters.Add("Glass Operating Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Fixed Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Glass Fixed Interlock Offset", 0)
            Result = False
        ElseIf isFrenchCasement And (SeriesValue = "Heritage Series" Or SeriesValue = "Classic Series") And UnitModelVal = "Crank Out" And VintageVal = "Pre-#603" Then
            ' The Heritage and Classic Pre-#603 crank-out set uses 2.375 for every head, side and
            ' sill, with 3 between glass.
            DrawingInfo.Parameters.Add("Distance Between Glass", 3)
            DrawingInfo.Parameters.Add("Glass Fixed Head Offset", 2.375)
            DrawingInfo.Parameters.Add("Glass Fixed Side Offset", 2.375)
            DrawingInfo.Parameters.Add("Glass Fixed Sill Offset", 2.375)
            DrawingInfo.Parameters.Add("Glass Operating Head Offset", 2.375)
            DrawingInfo.Parameters.Add("Glass Operating Side Offset", 2.375)
            DrawingInfo.Parameters.Add("Glass Operating Sill Offset", 2.375)
            DrawingInfo.Parameters.Add("Operating Interlock Offset", 2.375)
            DrawingInfo.Parameters.Add("Glass Operating Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Fixed Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Glass Fixed Interlock Offset", 0)
            Result = False
        ElseIf isFrenchCasement And SeriesValue = "Ultra Series" And UnitModelVal = "Crank Out" And (VintageVal = "#106" Or VintageVal = "#603") Then
            ' This branch has no shape test. A triangle-head Ultra crank-out with vintage "#106"
            ' or "#603" takes these values, not the triangle branch further down.
            DrawingInfo.Parameters.Add("Distance Between Glass", 3)
            DrawingInfo.Parameters.Add("Glass Fixed Head Offset", 2.421875)
            DrawingInfo.Parameters.Add("Glass Fixed Side Offset", 2.375)
            DrawingInfo.Parameters.Add("Glass Fixed Sill Offset", 2.421875)
            DrawingInfo.Parameters.Add("Glass Operating Head Offset", 2.421875)
            DrawingInfo.Parameters.Add("Glass Operating Side Offset", 2.375)
            DrawingInfo.Parameters.Add("Glass Operating Sill Offset", 2.421875)
            DrawingInfo.Parameters.Add("Operating Interlock Offset", 2.375)
            DrawingInfo.Parameters.Add("Glass Operating Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Fixed Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Glass Fixed Interlock Offset", 0)
            Result = False
        ElseIf isFrenchCasement And SeriesValue = "Ultra Series" And UnitModelVal = "Crank Out" And VintageVal = "Pre-#603" Then
            ' The Ultra Pre-#603 crank-out values are the same as the Heritage and Classic
            ' Pre-#603 set.
            DrawingInfo.Parameters.Add("Distance Between Glass", 3)
            DrawingInfo.Parameters.Add("Glass Fixed Head Offset", 2.375)
            DrawingInfo.Parameters.Add("Glass Fixed Side Offset", 2.375)
            DrawingInfo.Parameters.Add("Glass Fixed Sill Offset", 2.375)
            DrawingInfo.Parameters.Add("Glass Operating Head Offset", 2.375)
            DrawingInfo.Parameters.Add("Glass Operating Side Offset", 2.375)
            DrawingInfo.Parameters.Add("Glass Operating Sill Offset", 2.375)
            DrawingInfo.Parameters.Add("Operating Interlock Offset", 2.375)
            DrawingInfo.Parameters.Add("Glass Operating Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Fixed Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Glass Fixed Interlock Offset", 0)
            Result = False
        ElseIf isFrenchCasement And SeriesValue = "Heritage Series" And UnitModelVal = "Push Out" Then
            ' Heritage push-out French casements use 3.09375 throughout, the same as the Heritage
            ' push-out casement branch, with 4.4375 between glass.
            DrawingInfo.Parameters.Add("Distance Between Glass", 4.4375)
            DrawingInfo.Parameters.Add("Glass Fixed Head Offset", 3.09375)
            DrawingInfo.Parameters.Add("Glass Fixed Side Offset", 3.09375)
            DrawingInfo.Parameters.Add("Glass Fixed Sill Offset", 3.09375)
            DrawingInfo.Parameters.Add("Glass Operating Head Offset", 3.09375)
            DrawingInfo.Parameters.Add("Glass Operating Side Offset", 3.09375)
            DrawingInfo.Parameters.Add("Glass Operating Sill Offset", 3.09375)
            DrawingInfo.Parameters.Add("Operating Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Glass Operating Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Fixed Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Glass Fixed Interlock Offset", 0)
            Result = False
        ElseIf isFrenchCasement And SeriesValue = "Ultra Series" And (UnitModelVal = "Push Out" Or UnitModelVal = "EP Push Out") And window.Shape = WindowTypes.TriangleHead Then
            ' This triangle set currently equals the general Ultra push-out set below, so shape
            ' makes no difference yet. It must stay ahead of that branch for a change here to take
            ' effect, because that branch has no shape test.
            DrawingInfo.Parameters.Add("Distance Between Glass", 4.4375)
            DrawingInfo.Parameters.Add("Glass Fixed Head Offset", 3.0625)
            DrawingInfo.Parameters.Add("Glass Fixed Side Offset", 3.0625)
            DrawingInfo.Parameters.Add("Glass Fixed Sill Offset", 3.0625)
            DrawingInfo.Parameters.Add("Glass Operating Head Offset", 3.0625)
            DrawingInfo.Parameters.Add("Glass Operating Side Offset", 3.0625)
            DrawingInfo.Parameters.Add("Glass Operating Sill Offset", 3.0625)
            DrawingInfo.Parameters.Add("Operating Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Glass Operating Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Fixed Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Glass Fixed Interlock Offset", 0)
            Result = False
        ElseIf isFrenchCasement And SeriesValue = "Ultra Series" And (UnitModelVal = "Push Out" Or UnitModelVal = "EP Push Out") Then
            DrawingInfo.Parameters.Add("Distance Between Glass", 4.4375)
            DrawingInfo.Parameters.Add("Glass Fixed Head Offset", 3.0625)
            DrawingInfo.Parameters.Add("Glass Fixed Side Offset", 3.0625)
            DrawingInfo.Parameters.Add("Glass Fixed Sill Offset", 3.0625)
            DrawingInfo.Parameters.Add("Glass Operating Head Offset", 3.0625)
            DrawingInfo.Parameters.Add("Glass Operating Side Offset", 3.0625)
            DrawingInfo.Parameters.Add("Glass Operating Sill Offset", 3.0625)
            DrawingInfo.Parameters.Add("Operating Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Glass Operating Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Fixed Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Glass Fixed Interlock Offset", 0)
            Result = False
        ElseIf isFrenchCasement And SeriesValue = "Ultra Series" And (UnitModelVal <> "Push Out" And UnitModelVal <> "EP Push Out") And window.Shape = WindowTypes.TriangleHead Then
            ' This branch is reached by triangle-head Ultra French casements that are not push-out
            ' and were not taken by the two crank-out vintage branches above. Every offset is
            ' 2.6875, with 3.6875 between glass.
            DrawingInfo.Parameters.Add("Distance Between Glass", 3.6875)
            DrawingInfo.Parameters.Add("Glass Fixed Head Offset", 2.6875)
            DrawingInfo.Parameters.Add("Glass Fixed Side Offset", 2.6875)
            DrawingInfo.Parameters.Add("Glass Fixed Sill Offset", 2.6875)
            DrawingInfo.Parameters.Add("Glass Operating Head Offset", 2.6875)
            DrawingInfo.Parameters.Add("Glass Operating Side Offset", 2.6875)
            DrawingInfo.Parameters.Add("Glass Operating Sill Offset", 2.6875)
            DrawingInfo.Parameters.Add("Operating Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Glass Operating Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Fixed Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Glass Fixed Interlock Offset", 0)
            Result = False
        ElseIf isTiltTurn And SeriesValue = "Heritage Series" And ConstructionTypeVal = "Finished Frame" Then
            Dim MullsVerticalCount As Single = 0
            ''Tilt Turn Heritage Series
            If Not IsNothing(window.ParentCommon) Then
                For Each MullCheck As Mull In window.ParentCommon.Mulls
                    If MullCheck.MullOrientation = MullOrientations.VerticalMull Then
                        MullsVerticalCount += 1
                    End If
                Next
            End If

            ' The sill offset depends on whether a mull sits below the unit: 5.375 with none,
            ' 4.6875 with one or more. A count cannot be negative, so one of these two
            ' branches always runs and Result becomes False.
            If window.BottomMulls.Count = 0 Then
                DrawingInfo.Parameters.Add("Glass Head Offset", 4.9375)
                DrawingInfo.Parameters.Add("Glass Sill Offset", 5.375)
                DrawingInfo.Parameters.Add("Glass Side Offset", 4.9375)
                DrawingInfo.Parameters.Add("Glass Left Side Offset", 4.9375)
                DrawingInfo.Parameters.Add("Glass Right Side Offset", 4.9375)
                Result = False
            ElseIf window.BottomMulls.Count > 0 Then
                DrawingInfo.Parameters.Add("Glass Head Offset", 4.9375)
                DrawingInfo.Parameters.Add("Glass Sill Offset", 4.6875)
                DrawingInfo.Parameters.Add("Glass Side Offset", 4.9375)
                DrawingInfo.Parameters.Add("Glass Left Side Offset", 4.9375)
                DrawingInfo.Parameters.Add("Glass Right Side Offset", 4.9375)
                Result = False
            End If

            ' This must follow the Add calls because it changes a parameter that already
            ' exists by name. For example, with a left mull only, the left side becomes
            ' 4.8125, the right side stays 4.9375 and "Glass Side Offset" stays 4.9375.
            If window.LeftMulls.Count > 0 Then
                DrawingInfo.Parameters("Glass Left Side Offset").FloatValue = 4.8125
            End If

            ' A right mull sets only the right side to 4.8125. With mulls on both sides both
            ' become 4.8125, while "Glass Side Offset" keeps 4.9375.
            If window.RightMulls.Count > 0 Then
                DrawingInfo.Parameters("Glass Right Side Offset").FloatValue = 4.8125
            End If
            ''Tilt Turn Heritage Series
        ElseIf isSlidingDoor And UnitModelVal = "Viewport" And numberOfHorPanels = 1 Then
            ' A one-panel Viewport uses single-glass names: 3.5625 head, 3.375 sill and 3.625
            ' sides. A missing panel question leaves the count at 0, which skips both Viewport
            ' branches.
            DrawingInfo.Parameters.Add("Glass Head Offset", 3.5625)
            DrawingInfo.Parameters.Add("Glass Sill Offset", 3.375)
            DrawingInfo.Parameters.Add("Glass Side Offset", 3.625)
            DrawingInfo.Parameters.Add("Glass Left Side Offset", 3.625)
            DrawingInfo.Parameters.Add("Glass Right Side Offset", 3.625)
            Result = False
        ElseIf isSlidingDoor And UnitModelVal = "Viewport" And numberOfHorPanels = 2 Then
            ' A two-panel Viewport switches to Fixed and Operating names with 2.375 between glass.
            ' Both panels share a 3.6875 head, 3.5625 side and 3.25 sill.
            DrawingInfo.Parameters.Add("Distance Between Glass", 2.375)
            DrawingInfo.Parameters.Add("Glass Fixed Head Offset", 3.6875)
            DrawingInfo.Parameters.Add("Glass Fixed Side Offset", 3.5625)
            DrawingInfo.Parameters.Add("Glass Fixed Sill Offset", 3.25)
            DrawingInfo.Parameters.Add("Glass Operating Head Offset", 3.6875)
            DrawingInfo.Parameters.Add("Glass Operating Side Offset", 3.5625)
            DrawingInfo.Parameters.Add("Glass Operating Sill Offset", 3.25)
            DrawingInfo.Parameters.Add("Operating Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Glass Operating Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Fixed Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Glass Fixed Interlock Offset", 0)
            Result = False
        ElseIf isDoubleSliding Then
            'US MESSAGE#10524 BUG# 10238
            ''Double Sliding Start
            DrawingInfo.Parameters.Add("Distance Between Glass", 1.4375)
            ' The plain double-sliding set is 3.125 head, 2.25 side and 3.515625 sill for both
            ' panels, with 1.4375 between glass.
            DrawingInfo.Parameters.Add("Glass Fixed Head Offset", 3.125)
            DrawingInfo.Parameters.Add("Glass Fixed Side Offset", 2.25)
            DrawingInfo.Parameters.Add("Glass Fixed Sill Offset", 3.515625)
            DrawingInfo.Parameters.Add("Glass Operating Head Offset", 3.125)
            DrawingInfo.Parameters.Add("Glass Operating Side Offset", 2.25)
            DrawingInfo.Parameters.Add("Glass Operating Sill Offset", 3.515625)
            DrawingInfo.Parameters.Add("Operating Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Glass Operating Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Fixed Interlock Offset", 0)
            DrawingInfo.Parameters.Add("Glass Fixed Interlock Offset", 0)
            Result = False
            ''Double Sliding End
        ElseIf isForgentSlidingWindow Then
            ''Forgent Sliding Start
            If (SashColorInteriorVal = "Midnight" Or FrameColorInteriorVal = "Midnight" Or SashColorInteriorVal = "Bronze" Or FrameColorInteriorVal = "Bronze") Then
                ' This branch is reached only by non-2.0 Forgent sliders. Without a dark color the
                ' empty Else runs and the chain ends with Result True. With one, the fixed side is
                ' 3.09375 and the operating side 3.1875.
                DrawingInfo.Parameters.Add("Distance Between Glass", 1.46875)
                DrawingInfo.Parameters.Add("Glass Fixed Head Offset", 3.125)
                DrawingInfo.Parameters.Add("Glass Fixed Side Offset", 3.09375)
                DrawingInfo.Parameters.Add("Glass Fixed Sill Offset", 3.125)
                DrawingInfo.Parameters.Add("Glass Operating Head Offset", 3.125)
                DrawingInfo.Parameters.Add("Glass Operating Side Offset", 3.1875)
                DrawingInfo.Parameters.Add("Glass Operating Sill Offset", 3.125)
                DrawingInfo.Parameters.Add("Operating Interlock Offset", 0)
                DrawingInfo.Parameters.Add("Glass Operating Interlock Offset", 0)
                DrawingInfo.Parameters.Add("Fixed Interlock Offset", 0)
                DrawingInfo.Parameters.Add("Glass Fixed Interlock Offset", 0)
                Result = False
            Else
                'execute default drawing code
            End If
            ''Forgent Sliding End
        ElseIf isForgentTripleSlidingWindow Then
            ''Forgent Triple Sliding Start
            If (SashColorInteriorVal = "Midnight" Or FrameColorInteriorVal = "Midnight" Or SashColorInteriorVal = "Bronze" Or FrameColorInteriorVal = "Bronze") Then
                ' The dark non-2.0 triple slider uses 3.125 for every head and sill and 3.1875 for
                ' both outer sides. Without a dark color nothing is added.
                DrawingInfo.Parameters.Add("Glass Left Head Offset", 3.125)
                DrawingInfo.Parameters.Add("Glass Left Sill Offset", 3.125)
                DrawingInfo.Parameters.Add("Glass Left Side Offset", 3.1875)
                DrawingInfo.Parameters.Add("Glass Right Head Offset", 3.125)
                DrawingInfo.Parameters.Add("Glass Right Sill Offset", 3.125)
                DrawingInfo.Parameters.Add("Glass Right Side Offset", 3.1875)
                DrawingInfo.Parameters.Add("Glass Center Head Offset", 3.125)
                DrawingInfo.Parameters.Add("Glass Center Sill Offset", 3.125)
                DrawingInfo.Parameters.Add("Distance Between Left Glass", 1.46875)
                DrawingInfo.Parameters.Add("Distance Between Right Glass", 1.46875)
                Result = False
            Else
                'execute default drawing code
            End If
        ElseIf isTripleSliding Then
            ' The plain triple slider repeats the double-sliding numbers for each position: 3.125
            ' head, 3.515625 sill and 2.25 outer side. Both meeting distances are 1.4375.
            DrawingInfo.Parameters.Add("Glass Left Head Offset", 3.125)
            DrawingInfo.Parameters.Add("Glass Left Sill Offset", 3.515625)
            DrawingInfo.Parameters.Add("Glass Left Side Offset", 2.25)
            DrawingInfo.Parameters.Add("Glass Right Head Offset", 3.125)
            DrawingInfo.Parameters.Add("Glass Right Sill Offset", 3.515625)
            DrawingInfo.Parameters.Add("Glass Right Side Offset", 2.25)
            DrawingInfo.Parameters.Add("Glass Center Head Offset", 3.125)
            DrawingInfo.Parameters.Add("Glass Center Sill Offset", 3.515625)
            DrawingInfo.Parameters.Add("Distance Between Left Glass", 1.4375)
            DrawingInfo.Parameters.Add("Distance Between Right Glass", 1.4375)
            Result = False
        ElseIf isStandAloneComponentPartsGlass Then
            ' Stand-alone glass gets the same very small value for all five single-glass names.
            DrawingInfo.Parameters.Add("Glass Head Offset", 0.00005)
            DrawingInfo.Parameters.Add("Glass Sill Offset", 0.00005)
            DrawingInfo.Parameters.Add("Glass Side Offset", 0.00005)
            DrawingInfo.Parameters.Add("Glass Left Side Offset", 0.00005)
            DrawingInfo.Parameters.Add("Glass Right Side Offset", 0.00005)
            Result = False
        ElseIf isStandAloneComponentPartsScreen Then
            ' Screens and panel inserts get identical sets, 0.5 for all five names.
            DrawingInfo.Parameters.Add("Glass Head Offset", 0.5)
            DrawingInfo.Parameters.Add("Glass Sill Offset", 0.5)
            DrawingInfo.Parameters.Add("Glass Side Offset", 0.5)
            DrawingInfo.Parameters.Add("Glass Left Side Offset", 0.5)
            DrawingInfo.Parameters.Add("Glass Right Side Offset", 0.5)
            Result = False
        ElseIf isStandAloneComponentPartsPanelInsert Then
            DrawingInfo.Parameters.Add("Glass Head Offset", 0.5)
            DrawingInfo.Parameters.Add("Glass Sill Offset", 0.5)
            DrawingInfo.Parameters.Add("Glass Side Offset", 0.5)
            DrawingInfo.Parameters.Add("Glass Left Side Offset", 0.5)
            DrawingInfo.Parameters.Add("Glass Right Side Offset", 0.5)
            ' If none of the second chain's conditions hold, Result keeps whatever the first chain
            ' left it as.
            Result = False
        End If


        ' True means no branch added offsets, including the color-gated branches that matched
        ' but added nothing.
        Return Result
    End Function

#End Region

End Class
