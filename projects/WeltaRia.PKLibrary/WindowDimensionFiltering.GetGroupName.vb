' Maps one configured unit to a group code and a lookup-table number that are used to filter its
' dimensions. GetGroupName first reads the unit's question answers and shape-test flags, then
' derives an adjusted shape value from the unit's own type, its parent layout, its mulls and the
' quarter/half and WELROTEC tests. It then walks one long If/ElseIf chain of product tests, where
' the first test that returns True picks the table number and a base code. Most branches then
' append suffix letters in a fixed order, driven by the adjusted shape, the series name and the
' model text, so each later suffix test sees the code as built so far. A final step turns an empty
' result into "X" whenever a nonzero table number is in place.
Partial Public Class WindowDimensionFiltering : Inherits WeltaRia.VSAPKLibrary

#Region "Functions"

    ''' <summary>
    ''' Returns the group code used to filter this unit's dimensions, and sets iTableID to the
    ''' lookup table for that code. iTableID is written only inside a branch that matches. If no
    ''' product-type branch matches, it keeps whatever value the caller passed in, and the final
    ''' empty-result check then depends on that value. "X" marks a combination that is not
    ''' offered. "XX" is a separate result for the WELROTEC eyebrow/half-round case and skips
    ''' every suffix step.
    ''' </summary>
    Private Function GetGroupName(ByVal SourceWindow As AWindow, ByRef iTableID As Integer) As String

        ' Purpose: This coded table is made specifically for use in the Component Control
        Dim sResultString As String = ""
        ' Each answer below is read once, by question group and question name, and converted with
        ' CStr. Later branches compare these strings by exact text or by Contains, so the exact
        ' spelling of an answer decides which code is built. A stored answer that differs from the
        ' compared text by even one character falls through to the Else or "X" path.
        Dim sResults As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type"))
        Dim sFrameType As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Type"))
        Dim sModel As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model"))
        Dim sHinging As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging"))
        ' sPerformance comes from a different question group than the unit answers, and it is read
        ' only by the exterior-door "-HC" suffix test.
        Dim sPerformance As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance"))
        Dim sPanelStyle As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style"))
        Dim sOperation As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation"))
        Dim sCladding As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Clad Profile"))
        ' sDoorSash, sDoorHinging and sSashNumber are read only inside the swinging-door-transom
        ' branch. There they pick the fiberglass sub-branch, the one-wide, active or non-one-wide
        ' code, and the zero-to-two sash-count rewrite.
        Dim sDoorSash As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Transom for Which Door"))
        Dim sDoorHinging As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Transom for Which Door Hinging"))
        Dim sSashNumber As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Number of Sash in Transom Frame"))
        ' sSashMaterial is compared only in the exterior-door, folding-door and pivot-door
        ' branches. Some of those tests use exact text and one uses Contains, so any material text
        ' that includes "Steel" qualifies for that test.
        Dim sSashMaterial As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material"))
        Dim sHardware As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Hardware"))
        ' sFireRating is used only to turn the frame key for the fiberglass door lookup into
        ' "Fire". That happens when the answer is neither empty nor "None".
        Dim sFireRating As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Fire Rating"))


        ' These three flags are computed once and reused across many branches. bIsVinyl splits
        ' most product branches into a vinyl path and a non-vinyl path. bIsGeoAwning holds the
        ' result of CC_IsGeometric and makes several casement, awning and transom branches refuse
        ' a unit. bIsCaseXL adds a further refusal in the casement, awning, picture and transom
        ' branches.
        Dim bIsVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(SourceWindow)
        Dim bIsGeoAwning As Boolean = CSSharedFunctions.CC_IsGeometric(SourceWindow)
        Dim bIsCaseXL As Boolean = CSSharedFunctions.CC_IsXLCasement(SourceWindow)


        'Panel Doors
        Dim bIsNewKDoor As Boolean = CSSharedFunctions.CC_IsNewKDoorPanels(SourceWindow)
        ' bisPassDoor holds CC_IsOtherShape. Because the chain tests it before any product test,
        ' such a unit gets "X" with table 78 no matter what product it is.
        Dim bisPassDoor As Boolean = CSSharedFunctions.CC_IsOtherShape(SourceWindow)
        ' bIsCornerSection leads to the dedicated corner codes in the double hung, casement,
        ' exterior door and multi-slide branches. Where it is tested, it takes effect before the
        ' normal code is chosen.
        Dim bIsCornerSection As Boolean = CSSharedFunctions.CC_IsCornerSection(SourceWindow)
        Dim IsQuarter As Boolean = CSSharedFunctions.CC_IsSegmentInSquareOut(SourceWindow)
        Dim IsHalf As Boolean = CSSharedFunctions.CC_IsHalfInSquareOut(SourceWindow)
        ' This flag is assigned after the parent-shape remaps and before any read. Later it serves
        ' two purposes: it forces SquareOut to UT12, and it makes three transom branches return
        ' "XX" instead of "X" when their normal code is refused.
        Dim bIsWELROTECEyebrowHalfRound As Boolean

        ' Both values are Single and start at 0. They stay 0 when the unit has no parent windowset
        ' or when the named layout question is missing. Door branches select on exact dWide values
        ' of 1 to 4, so a 0 matches no case and leaves the code empty in most of them. For
        ' example, an interior bypass door with no parent gets "" here and "X" from the final
        ' check, because its table 79 is set.
        Dim dWide As Single, dNumHigh As Single
        If SourceWindow.ParentWindowset IsNot Nothing Then

            ' Each layout question is looked up by name twice: once to test for Nothing, and once
            ' to read CurrentFloatValue. A missing question therefore leaves the default 0 in
            ' place rather than raising an error.
            If SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then dWide = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            If SourceWindow.ParentWindowset.LayoutQuestions("Number Wide") IsNot Nothing Then dNumHigh = SourceWindow.ParentWindowset.LayoutQuestions("Number Wide").CurrentFloatValue

        End If

        ' SquareOut starts as the unit's own WindowType and changes only through the remaps that
        ' follow. Every later shape test reads this adjusted value, not SourceWindow.WindowType.
        Dim SquareOut As WindowTypes = SourceWindow.WindowType

        'To deal with WELROTEC issue in iWindows
        Dim bhasmull As Boolean = False
        Dim lmull, rmull As Mull
        For Each lmull In SourceWindow.LeftMulls
            If lmull.Width > 0.00001 Then bhasmull = True
        Next lmull
        For Each rmull In SourceWindow.RightMulls
            If rmull.Width > 0.00001 Then bhasmull = True
        Next rmull

        ' The remaps below run in a fixed order. Each later step can override an earlier one.
        ' The step order is: the parent-shape remaps, then the second parent-shape remap, then
        ' the WELROTEC override, and last the quarter/half overrides, which therefore win over
        ' everything. Within each If/ElseIf block only the first matching remap applies.
        ' dNumHigh holds the "Number Wide" answer, so the test against 2 is on that value.
        ' Example: a UT16 unit under a UT14 parent with dNumHigh 3 becomes UT17 here. The next
        ' block does not move it back, because the parent is not UT16.
        If SourceWindow.ParentWindowset IsNot Nothing Then
            ' Example: a UT17 unit under a UT14 parent, with dNumHigh exactly 2 and no mulls,
            ' becomes UT15. The branches that refuse UT17 then accept it, and they append "Q". The
            ' same unit with a left mull of width 0.5 stays UT17, so most window branches return
            ' "X" for it.
            If SquareOut = WindowTypes.UT17 And SourceWindow.ParentWindowset.Shape = WindowTypes.UT14 And dNumHigh = 2 And bhasmull = False Then
                SquareOut = WindowTypes.UT15
            ElseIf SquareOut = WindowTypes.UT19 And SourceWindow.ParentWindowset.Shape = WindowTypes.UT12 And dNumHigh = 2 And bhasmull = False Then
                SquareOut = WindowTypes.UT13
            ElseIf SquareOut = WindowTypes.UT16 And (SourceWindow.ParentWindowset.Shape = WindowTypes.UT12 Or SourceWindow.ParentWindowset.Shape = WindowTypes.UT14) And dNumHigh > 2 Then
                SquareOut = WindowTypes.UT17
            End If

            ' This block runs after the first, so it sees any value the first block produced. A
            ' unit that is UT17 by its own type under a UT16 parent is set to UT16, and a UT19
            ' unit under a UT18 parent is set to UT18. That moves both out of the UT17/UT19
            ' refusal used by most branches.
            If SquareOut = WindowTypes.UT17 And SourceWindow.ParentWindowset.Shape = WindowTypes.UT16 Then
                SquareOut = WindowTypes.UT16
            ElseIf SquareOut = WindowTypes.UT19 And SourceWindow.ParentWindowset.Shape = WindowTypes.UT18 Then
                SquareOut = WindowTypes.UT18
            End If
        End If

        ' IsKVWEyebrowHalfRound runs after the parent remaps, so when it returns True its UT12
        ' overwrites whatever those remaps chose. Only the quarter/half step that follows can
        ' change the shape after this. The flag is also kept for the later "XX" results.
        bIsWELROTECEyebrowHalfRound = IsKVWEyebrowHalfRound(SourceWindow)
        If bIsWELROTECEyebrowHalfRound = True Then
            SquareOut = WindowTypes.UT12
        End If

        ' These override every earlier shape choice, including the WELROTEC override to UT12.
        ' IsQuarter is tested first, so a unit flagged as both quarter and half ends up as
        ' UT16.
        If IsQuarter = True Then
            SquareOut = WindowTypes.UT16
        ElseIf IsHalf = True Then
            SquareOut = WindowTypes.UT14
        End If

        ' The product tests run top to bottom, and only the first True test applies. A unit for
        ' which several tests return True therefore takes the earliest branch. Every branch
        ' assigns iTableID, so a matched unit reaches the final check with a table number set.
        ' Moving a branch changes which code such a unit receives.
        If bisPassDoor = True Then
            sResultString = "X"
            iTableID = 78
        ElseIf CSSharedFunctions.CC_IsDoubleHung(SourceWindow) = True Then
            iTableID = 78

            ' A UT19 or UT17 shape is refused outright. This check comes after the remaps, so only
            ' units still at those shapes reach the "X" in the Else.
            If SquareOut <> WindowTypes.UT19 And SquareOut <> WindowTypes.UT17 Then

                If bIsVinyl = False Then

                    ' The first two model tests use Contains, so they match the word anywhere in
                    ' the model text. A model holding the ALL142 word gets that code even if it
                    ' would also pass a later test. The cottage test decides between ALL157 and
                    ' ALL153 for the remaining non-vinyl models.
                    If sModel.Contains("Magnum") Then
                        sResultString = "ALL142"
                    ElseIf sModel = "Old World Classic" Or sModel.Contains("Majesta") Then
                        sResultString = "X"
                    ElseIf IsStandardCottage(SourceWindow) Then
                        sResultString = "ALL157"
                    Else
                        sResultString = "ALL153"
                    End If

                ElseIf bIsVinyl = True And sModel.Contains("Replacement") = False And SourceWindow.SeriesName <> "Forgent Series" Then

                    sResultString = "ALL175"

                ElseIf SourceWindow.SeriesName = "Forgent Series" And CSSharedFunctions.CC_IsForgent2_0(SourceWindow) = True Then
                    ' For that series, a corner section takes a single code of its own. Otherwise
                    ' the vintage test chooses between ALL200 and ALL200-PRE318.
                    If bIsCornerSection = False Then
                        If CSSharedFunctions.CC_IsForgentDHVintageMarch2018(SourceWindow) Then
                            sResultString = "ALL200"
                        Else
                            sResultString = "ALL200-PRE318"
                        End If
                    Else
                        sResultString = "ALL200-DHCORNER"
                    End If

                Else
                    ' This Else is reached by vinyl "Replacement" models, and by units of the
                    ' excluded series that fail CC_IsForgent2_0.
                    sResultString = "X"
                End If

                ' Suffixes are appended in a fixed order: shape letter, series "IP", "-NT", then
                ' "-E". Example: a non-vinyl standard cottage at UT13 in the series tested below
                ' builds ALL157, then ALL157Q, then ALL157QIP.
                If sResultString <> "X" And sResultString <> "" Then

                    If SquareOut = WindowTypes.UT12 Or SquareOut = WindowTypes.UT14 Then
                        sResultString = sResultString & "H"
                    ElseIf SquareOut = WindowTypes.UT13 Or SquareOut = WindowTypes.UT15 Then
                        sResultString = sResultString & "Q"
                    ElseIf SourceWindow.SeriesName = "Classic Series" And IsStandardCottage(SourceWindow) = False And IsCustomCottage(SourceWindow) = False Then
                        sResultString = sResultString & "C"
                    End If

                    If SourceWindow.SeriesName = "Windquest Series" Then
                        sResultString = sResultString & "IP"
                    End If


                    ' SquareOut is compared here with the plain numbers 12, 13, 14 and 15 rather
                    ' than with enum members. VB's And and Or evaluate both sides, so Contains
                    ' always runs. A model whose text contains the tested word, at any of those
                    ' four values, gains "-NT".
                    If sModel.Contains("Sterling") = True And (SquareOut = 12 Or SquareOut = 14 Or SquareOut = 13 Or SquareOut = 15) Then
                        sResultString = sResultString & "-NT"
                    End If

                    ' Models containing the word that selects ALL142 never get "-E". For example,
                    ' ALL142H in the named series stays ALL142H, while ALL153H in that series
                    ' becomes ALL153H-E.
                    If sModel.Contains("Magnum") = False Then

                        If SourceWindow.SeriesName = "Ultra Series" And (SquareOut = WindowTypes.UT12 Or SquareOut = WindowTypes.UT14) Then
                            sResultString = sResultString & "-E"
                        End If

                    End If

                End If
            Else
                sResultString = "X"
            End If

        ElseIf CSSharedFunctions.CC_IsSashKit(SourceWindow) = True Then
            iTableID = 78

            If SquareOut <> WindowTypes.UT19 And SquareOut <> WindowTypes.UT17 Then

                ' The sash-kit branch has no vinyl split. Its codes come only from model text: the
                ' ALL142 word first, then either of two other words (which choose ALL157 or ALL153
                ' by the cottage test). Any other model is refused.
                If sModel.Contains("Magnum") Then
                    sResultString = "ALL142"
                ElseIf sModel.Contains("Sterling") Or sModel.Contains("Traditional") Then
                    If IsStandardCottage(SourceWindow) Then
                        sResultString = "ALL157"
                    Else
                        sResultString = "ALL153"
                    End If
                Else
                    sResultString = "X"
                End If

                If sResultString <> "X" And sResultString <> "" Then

                    If SquareOut = WindowTypes.UT12 Or SquareOut = WindowTypes.UT14 Then
                        sResultString = sResultString & "H"
                    ElseIf SquareOut = WindowTypes.UT13 Or SquareOut = WindowTypes.UT15 Then
                        sResultString = sResultString & "Q"
                    End If

                    ' This "C" test is separate from the shape-letter chain, so letters combine
                    ' here. Example: ALL153 at UT14 in the named series that is neither standard
                    ' nor custom cottage builds ALL153H, then ALL153HC.
                    If SourceWindow.SeriesName = "Classic Series" And IsStandardCottage(SourceWindow) = False And IsCustomCottage(SourceWindow) = False Then
                        sResultString = sResultString & "C"
                    End If

                    If sModel.Contains("Sterling") = True And (SquareOut = 12 Or SquareOut = 14 Or SquareOut = 13 Or SquareOut = 15) Then
                        sResultString = sResultString & "-NT"
                    End If

                    If sModel.Contains("Magnum") = False Then

                        If SourceWindow.SeriesName = "Ultra Series" And (SquareOut = WindowTypes.UT12 Or SquareOut = WindowTypes.UT14) Then
                            sResultString = sResultString & "-E"
                        End If

                    End If

                    ' "-BV" is appended last, after every other suffix. So the example above
                    ' becomes ALL153HC-BV when IsStandardBevel returns False.
                    If IsStandardBevel(SourceWindow) = False Then
                        sResultString = sResultString & "-BV"
                    End If

                End If
            Else
                sResultString = "X"
            End If

        ElseIf CSSharedFunctions.CC_IsPocketWindow(SourceWindow) = True Then
            ' A pocket window is refused outright with table 78, with no shape or material test.
            iTableID = 78
            sResultString = "X"

        ElseIf CSSharedFunctions.CC_IsSingleHung(SourceWindow) = True Then
            iTableID = 78

            If SquareOut <> WindowTypes.UT19 And SquareOut <> WindowTypes.UT17 Then

                If bIsVinyl = False Then

                    ' The non-vinyl rules match the double hung branch: the ALL142 word, then the
                    ' refused models, then the cottage test.
                    If sModel.Contains("Magnum") Then
                        sResultString = "ALL142"
                    ElseIf sModel = "Old World Classic" Or sModel.Contains("Majesta") Then
                        sResultString = "X"
                    ElseIf IsStandardCottage(SourceWindow) Then
                        sResultString = "ALL157"
                    Else
                        sResultString = "ALL153"
                    End If

                ElseIf bIsVinyl = True And SourceWindow.SeriesName = "Latitude Series" And sModel.Contains("Replacement") = False And IsReverseCottage(SourceWindow) Then

                    sResultString = "ALL175R"

                ElseIf bIsVinyl = True And sModel.Contains("Replacement") = False Then


                    sResultString = "ALL175"

                Else
                    sResultString = "X"
                End If

                If sResultString <> "X" And sResultString <> "" Then

                    If SquareOut = WindowTypes.UT12 Or SquareOut = WindowTypes.UT14 Then
                        sResultString = sResultString & "H"
                    ElseIf SquareOut = WindowTypes.UT13 Or SquareOut = WindowTypes.UT15 Then
                        sResultString = sResultString & "Q"
                    ElseIf SourceWindow.SeriesName = "Classic Series" And IsStandardCottage(SourceWindow) = False And IsCustomCottage(SourceWindow) = False Then
                        sResultString = sResultString & "C"
                    End If

                    If SourceWindow.SeriesName = "Windquest Series" Then
                        ' Single hung appends "IP-NI" for this series, where double hung appends
                        ' only "IP". For example, ALL175 at UT12 in this series builds ALL175H,
                        ' then ALL175HIP-NI.
                        sResultString = sResultString & "IP-NI"
                    End If

                    If sModel.Contains("Sterling") = True And (SquareOut = 12 Or SquareOut = 14 Or SquareOut = 13 Or SquareOut = 15) Then
                        sResultString = sResultString & "-NT"
                    End If

                    If sModel.Contains("Magnum") = False Then

                        If SourceWindow.SeriesName = "Ultra Series" And (SquareOut = WindowTypes.UT12 Or SquareOut = WindowTypes.UT14) Then
                            sResultString = sResultString & "-E"
                        End If

                    End If

                    ' "-SH" needs SquareOut equal to the number 1 and a unit that is neither
                    ' standard nor custom cottage. It is appended after the other suffixes, so a
                    ' rectangular ALL175 in this series ends as ALL175-SH.
                    If SourceWindow.SeriesName = "Latitude Series" And sModel.Contains("Replacement") = False And SquareOut = 1 And IsStandardCottage(SourceWindow) = False And IsCustomCottage(SourceWindow) = False Then
                        sResultString = sResultString & "-SH"
                    End If


                End If
            Else
                sResultString = "X"
            End If


        ElseIf CSSharedFunctions.CC_IsSingleSliding(SourceWindow) = True Or CSSharedFunctions.CC_IsDoubleSliding(SourceWindow) = True Then
            ' The sliding products in this and the next two branches get a fixed code with table
            ' 84. There is no shape, vinyl or suffix step, so the result is never "X".
            iTableID = 84
            sResultString = "ALL116D"

        ElseIf CSSharedFunctions.CC_IsTripleSliding(SourceWindow) = True Then
            iTableID = 84
            sResultString = "ALL116T"

        ElseIf CSSharedFunctions.CC_IsQuadSliding(SourceWindow) = True Then
            iTableID = 84
            sResultString = "ALL116Q"

        ElseIf (CSSharedFunctions.CC_IsDoubleSlider(SourceWindow) = True Or CSSharedFunctions.CC_IsSingleSlider(SourceWindow) = True Or CSSharedFunctions.CC_IsForgentSlidingWindow(SourceWindow) = True) Then
            iTableID = 84


            ' The slider branch refuses UT19 and UT17 like the window branches, but it appends no
            ' shape letters afterwards.
            If SquareOut <> WindowTypes.UT19 And SquareOut <> WindowTypes.UT17 Then

                If bIsVinyl = False Then

                    ' The non-vinyl "C" is appended right away, before the suffix block, so a
                    ' non-vinyl slider in that series returns ALL190C.
                    sResultString = "ALL190"

                    If SourceWindow.SeriesName = "Classic Series" Then
                        sResultString = sResultString & "C"
                    End If

                ElseIf sModel.Contains("Replacement") Or CSSharedFunctions.CC_IsForgent1_0(SourceWindow) Then
                    sResultString = "X"

                ElseIf SourceWindow.SeriesName = "Forgent Series" Then
                    sResultString = "ALL200"

                Else
                    sResultString = "ALL192"
                End If

                If sResultString <> "X" And sResultString <> "" Then

                    ' "IP" needs both the series and CC_IsSingleSlider. A double slider or a
                    ' sliding window in that series keeps its base code, for example ALL192.
                    If SourceWindow.SeriesName = "Windquest Series" And CSSharedFunctions.CC_IsSingleSlider(SourceWindow) Then
                        sResultString = sResultString & "IP"
                    End If


                End If

            Else
                sResultString = "X"
            End If

        ElseIf CSSharedFunctions.CC_IsTripleSlider(SourceWindow) = True Or CSSharedFunctions.CC_IsPictureSlider(SourceWindow) = True Or CSSharedFunctions.CC_IsForgentTripleSlidingWindow(SourceWindow) = True Then
            iTableID = 84

            If SquareOut <> WindowTypes.UT19 And SquareOut <> WindowTypes.UT17 Then

                ' The triple and picture sliders use the same decisions as the branch above, with
                ' their own codes. They take no suffixes beyond the non-vinyl "C", so results are
                ' ALL194, ALL194C, ALL210, ALL195 or "X".
                If bIsVinyl = False Then

                    sResultString = "ALL194"

                    If SourceWindow.SeriesName = "Classic Series" Then
                        sResultString = sResultString & "C"
                    End If

                ElseIf sModel.Contains("Replacement") Or CSSharedFunctions.CC_IsForgent1_0(SourceWindow) Then
                    sResultString = "X"

                ElseIf SourceWindow.SeriesName = "Forgent Series" Then
                    sResultString = "ALL210"

                Else
                    sResultString = "ALL195"
                End If

                If sResultString <> "X" And sResultString <> "" Then


                End If

            Else
                sResultString = "X"
            End If

        ElseIf CSSharedFunctions.CC_IsDoubleSingleHungStudio(SourceWindow) = True Or CSSharedFunctions.CC_IsDoubleHungStudio(SourceWindow) = True Or CSSharedFunctions.CC_IsSingleHungStudio(SourceWindow) = True Then
            iTableID = 83

            If SquareOut <> WindowTypes.UT19 And SquareOut <> WindowTypes.UT17 Then

                If bIsVinyl = False Then

                    ' For non-vinyl studio units, two model words are refused and every other
                    ' model gets ALL156.
                    If sModel.Contains("Magnum") Or sModel.Contains("Majesta") Then
                        sResultString = "X"
                    Else
                        sResultString = "ALL156"
                    End If


                ElseIf SquareOut = 8 Or SquareOut = 11 Or SquareOut = 5 Then
                    sResultString = "X"

                ElseIf ((CSSharedFunctions.CC_IsDoubleHungStudio(SourceWindow) = True And (SourceWindow.SeriesName = "Latitude Series" And sModel.Contains("Replacement") = False)) Or SourceWindow.SeriesName = "Windquest Series") And sModel.Contains("Replacement") = False Then
                    sResultString = "ALL178"

                ElseIf CSSharedFunctions.CC_IsSingleHungStudio(SourceWindow) = True And (SourceWindow.SeriesName = "Latitude Series" And sModel.Contains("Replacement") = False) Then
                    sResultString = "ALL179"

                ElseIf SourceWindow.SeriesName = "Forgent Series" And CSSharedFunctions.CC_IsForgent2_0(SourceWindow) = True Then
                    sResultString = "ALL200"

                Else
                    sResultString = "X"
                End If

                If sResultString <> "X" And sResultString <> "" Then

                    ' Unlike the hung branches, the studio suffix chain also appends "E", "S", "O"
                    ' and "F". "S" needs UT18 or UT16 and the named series. Example: ALL179 at
                    ' UT16 in that series returns ALL179S.
                    If SquareOut = WindowTypes.UT12 Or SquareOut = WindowTypes.UT14 Then
                        sResultString = sResultString & "H"
                    ElseIf SquareOut = WindowTypes.UT13 Or SquareOut = WindowTypes.UT15 Then
                        sResultString = sResultString & "Q"

                    ElseIf SquareOut = WindowTypes.UT21 Or SquareOut = WindowTypes.UT22 Then
                        sResultString = sResultString & "E"

                    ElseIf (SquareOut = WindowTypes.UT18 Or SquareOut = WindowTypes.UT16) And SourceWindow.SeriesName = "Latitude Series" Then
                        sResultString = sResultString & "S"

                    ElseIf SquareOut = WindowTypes.UT25 Then
                        sResultString = sResultString & "O"

                    ElseIf SquareOut = WindowTypes.UT20 Then
                        sResultString = sResultString & "F"

                    End If

                    If SourceWindow.SeriesName = "Windquest Series" Then
                        sResultString = sResultString & "NI"
                    End If

                End If

            Else
                sResultString = "X"
            End If

        ElseIf CSSharedFunctions.CC_IsForgentDoubleHungDirectSet(SourceWindow) = True Then

            iTableID = 83

            ' A direct-set double hung of this kind gets ALL200 only when CC_IsForgent2_0 is True.
            ' It goes through no shape test and takes no suffix.
            If CSSharedFunctions.CC_IsForgent2_0(SourceWindow) = False Then
                sResultString = "X"
            Else
                sResultString = "ALL200"
            End If

        ElseIf CSSharedFunctions.CC_IsVistaLuxeDirectSet(SourceWindow) = True And CSSharedFunctions.CC_IsSwingingDoorTransom(SourceWindow) = False Then
            iTableID = 80

            ' This branch refuses UT20, UT25 and geometric units, but not UT17 or UT19. Its base
            ' code is fixed, so the shape letter alone varies the result. For example, UT21 gives
            ' ALL147VLE.
            If SquareOut <> WindowTypes.UT20 And SquareOut <> WindowTypes.UT25 And bIsGeoAwning = False Then

                sResultString = "ALL147VL"

                If sResultString <> "X" And sResultString <> "" Then

                    If SquareOut = WindowTypes.UT12 Or SquareOut = WindowTypes.UT14 Then
                        sResultString = sResultString & "H"
                    ElseIf SquareOut = WindowTypes.UT13 Or SquareOut = WindowTypes.UT15 Then
                        sResultString = sResultString & "Q"
                    ElseIf (SquareOut = WindowTypes.UT21 Or SquareOut = WindowTypes.UT22) Then
                        sResultString = sResultString & "E"
                    End If
                    If sResultString = "ALL169S" Then
                        If dNumHigh = 2 Then sResultString = sResultString & "-2"
                    End If


                End If
            Else
                sResultString = "X"
            End If

        ElseIf CSSharedFunctions.CC_IsCasement(SourceWindow) = True Then
            iTableID = 80

            If SquareOut <> WindowTypes.UT20 And SquareOut <> WindowTypes.UT25 And bIsGeoAwning = False And bIsCaseXL = False Then

                ' sHinge re-reads the same Hinging answer that sHinging already holds. Its value
                ' "S" picks ALL147VL over ALL146VL and turns ALL169S into ALL169SS.
                Dim sHinge As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging"))

                If bIsVinyl = False Then

                    ' Non-vinyl casements outside the two listed series get ALL146. Inside them,
                    ' the hinge answer decides between the two VL codes.
                    If SourceWindow.SeriesName <> "VistaLuxe Collection" And SourceWindow.SeriesName <> "Vivante Windows and Doors" Then
                        sResultString = "ALL146"
                    Else
                        If sHinge <> "S" Then
                            sResultString = "ALL146VL"
                        Else
                            sResultString = "ALL147VL"
                        End If
                    End If

                ElseIf bIsVinyl = True And sModel.Contains("Replacement") And SourceWindow.SeriesName <> "Forgent Series" Then
                    sResultString = "X"
                ElseIf SourceWindow.SeriesName = "Forgent Series" Then
                    If bIsCornerSection = False Then
                        sResultString = "ALL200"
                    Else
                        sResultString = "ALL200-CSCORNER"
                    End If
                Else
                    sResultString = "ALL169"
                End If


                If sResultString <> "X" And sResultString <> "" Then
                    If SquareOut = WindowTypes.UT12 Or SquareOut = WindowTypes.UT14 Then
                        sResultString = sResultString & "H"
                    ElseIf SquareOut = WindowTypes.UT13 Or SquareOut = WindowTypes.UT15 Then
                        sResultString = sResultString & "Q"
                    ElseIf (SquareOut = WindowTypes.UT21 Or SquareOut = WindowTypes.UT22) Then
                        ' "S" needs vinyl and UT18 or UT16. With hinge "S", ALL169S is rewritten
                        ' to ALL169SS, so the later "-2" test, which looks for exact ALL169S,
                        ' skips it. Example: vinyl at UT18, hinge "L", dNumHigh 2 builds ALL169S,
                        ' then ALL169S-2.
                        sResultString = sResultString & "E"
                    ElseIf (SquareOut = WindowTypes.UT18 Or SquareOut = WindowTypes.UT16) And bIsVinyl = True Then
                        sResultString = sResultString & "S"
                        If sResultString = "ALL169S" And sHinge = "S" Then
                            sResultString = "ALL169SS"
                        End If
                    End If

                    If SourceWindow.SeriesName = "Windquest Series" Then
                        sResultString = sResultString & "IP"
                    End If

                    ' This test needs the exact code ALL146H. A non-vinyl casement at UT12 in this
                    ' series whose model text contains the first listed word becomes ALL146HE;
                    ' with the second word it becomes ALL146HS.
                    If sResultString = "ALL146H" And SourceWindow.SeriesName = "Ultra Series" Then
                        If sModel.Contains("Crank Out") Then
                            sResultString = sResultString & "E"
                        ElseIf sModel.Contains("Push Out") Then
                            sResultString = sResultString & "S"
                        End If
                    End If


                    ' This "C" is appended after the shape, "IP" and "E" steps, to whatever code
                    ' exists at that point. For example, ALL146Q in this series becomes ALL146QC.
                    If SourceWindow.SeriesName = "Classic Series" Then
                        sResultString = sResultString & "C"
                    End If

                    ' Only the exact code ALL169H gains "V".
                    If sResultString = "ALL169H" And bIsVinyl = True Then
                        sResultString = sResultString & "V"
                    End If

                    If sResultString = "ALL169S" Then
                        If dNumHigh = 2 Then sResultString = sResultString & "-2"
                    End If

                End If

            Else
                sResultString = "X"
            End If

        ElseIf CSSharedFunctions.CC_IsInswingCasement(SourceWindow) = True Then
            ' Inswing casements refuse UT19, UT17 and geometric units but not XL casements. Their
            ' code is IC1 plus an optional "H" or "Q".
            iTableID = 88

            If SquareOut <> WindowTypes.UT19 And SquareOut <> WindowTypes.UT17 And bIsGeoAwning = False Then

                sResultString = "IC1"

                If sResultString <> "X" And sResultString <> "" Then

                    If SquareOut = WindowTypes.UT12 Or SquareOut = WindowTypes.UT14 Then
                        sResultString = sResultString & "H"
                    ElseIf SquareOut = WindowTypes.UT13 Or SquareOut = WindowTypes.UT15 Then
                        sResultString = sResultString & "Q"
                    End If

                End If
            Else
                sResultString = "X"
            End If

        ElseIf CSSharedFunctions.CC_IsFrenchCasement(SourceWindow) = True Then
            iTableID = 87

            If SquareOut <> WindowTypes.UT19 And SquareOut <> WindowTypes.UT17 Then

                ' The French casement base code depends only on the series: one series gets AFC1
                ' and every other gets FC1. Both then take "H" or "Q".
                If SourceWindow.SeriesName <> "Vivante Windows and Doors" Then
                    sResultString = "FC1"
                Else
                    sResultString = "AFC1"
                End If

                If sResultString <> "X" And sResultString <> "" Then

                    If SquareOut = WindowTypes.UT12 Or SquareOut = WindowTypes.UT14 Then
                        sResultString = sResultString & "H"
                    ElseIf SquareOut = WindowTypes.UT13 Or SquareOut = WindowTypes.UT15 Then
                        sResultString = sResultString & "Q"
                    End If

                End If
            Else
                sResultString = "X"
            End If

        ElseIf CSSharedFunctions.CC_IsInswingFrenchCasement(SourceWindow) = True Then
            ' Inswing French casements skip the geometric test that the inswing casement branch
            ' applies.
            iTableID = 89

            If SquareOut <> WindowTypes.UT19 And SquareOut <> WindowTypes.UT17 Then

                sResultString = "IC2"

                If sResultString <> "X" And sResultString <> "" Then

                    If SquareOut = WindowTypes.UT12 Or SquareOut = WindowTypes.UT14 Then
                        sResultString = sResultString & "H"
                    ElseIf SquareOut = WindowTypes.UT13 Or SquareOut = WindowTypes.UT15 Then
                        sResultString = sResultString & "Q"
                    End If

                End If
            Else
                sResultString = "X"
            End If


        ElseIf CSSharedFunctions.CC_IsAwning(SourceWindow) = True Then
            iTableID = 82

            ' Awnings refuse the widest set of shapes among the window branches: UT19, UT17, UT20
            ' and UT25, as well as geometric and XL units.
            If SquareOut <> WindowTypes.UT19 And SquareOut <> WindowTypes.UT17 And SquareOut <> WindowTypes.UT20 And SquareOut <> WindowTypes.UT25 And bIsGeoAwning = False And bIsCaseXL = False Then

                Dim sHinge As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging"))

                If bIsVinyl = False Then

                    If SourceWindow.SeriesName <> "VistaLuxe Collection" And SourceWindow.SeriesName <> "Vivante Windows and Doors" Then
                        sResultString = "ALL160"
                    Else
                        If sHinge <> "S" Then
                            sResultString = "ALL160VL"
                        Else
                            sResultString = "ALL147VL"
                        End If
                    End If

                ElseIf bIsVinyl = True And sModel.Contains("Replacement") And SourceWindow.SeriesName <> "Forgent Series" Then

                    sResultString = "X"

                Else
                    If SourceWindow.SeriesName = "Forgent Series" Then

                        sResultString = "ALL199"
                    Else

                        sResultString = "ALL181"
                    End If

                End If

                If sResultString <> "X" And sResultString <> "" Then

                    If SquareOut = WindowTypes.UT12 Or SquareOut = WindowTypes.UT14 Then
                        sResultString = sResultString & "H"
                    ElseIf SquareOut = WindowTypes.UT13 Or SquareOut = WindowTypes.UT15 Then
                        sResultString = sResultString & "Q"
                    End If

                    If SourceWindow.SeriesName = "Windquest Series" Then
                        sResultString = sResultString & "NI"
                    End If

                    ' "C" is added only to the exact code ALL160. For example, ALL160H in this
                    ' series stays ALL160H.
                    If SourceWindow.SeriesName = "Classic Series" And sResultString = "ALL160" Then
                        sResultString = sResultString & "C"
                    End If

                End If
            Else
                sResultString = "X"
            End If

        ElseIf CSSharedFunctions.CC_IsCasementAwningPicture(SourceWindow) = True Then
            iTableID = 81

            ' The picture branch has no shape exclusion of its own. Only geometric and XL units
            ' are refused, so shaped non-vinyl units still get ALL152 with a shape suffix.
            If bIsGeoAwning = False And bIsCaseXL = False Then

                If bIsVinyl = False Then
                    sResultString = "ALL152"
                ElseIf (sModel.Contains("Replacement") = True Or SquareOut <> 1) And SourceWindow.SeriesName <> "Forgent Series" Then
                    sResultString = "X"
                Else
                    If SourceWindow.SeriesName = "Forgent Series" Then
                        sResultString = "ALL200"
                    Else
                        sResultString = "ALL172"
                    End If
                End If

                If sResultString <> "X" And sResultString <> "" Then

                    If SquareOut = WindowTypes.UT12 Or SquareOut = WindowTypes.UT14 Then
                        sResultString = sResultString & "H"
                    ElseIf SquareOut = WindowTypes.UT13 Or SquareOut = WindowTypes.UT15 Then
                        sResultString = sResultString & "Q"
                    ElseIf (SquareOut = WindowTypes.UT18 Or SquareOut = WindowTypes.UT16 Or SquareOut = WindowTypes.UT19 Or SquareOut = WindowTypes.UT17) And SourceWindow.SeriesName = "Latitude Series" Then
                        sResultString = sResultString & "S"
                    ElseIf SquareOut = WindowTypes.UT21 Or SquareOut = WindowTypes.UT22 Then
                        sResultString = sResultString & "E"
                    ElseIf SquareOut = WindowTypes.UT20 Then
                        sResultString = sResultString & "F"
                    ElseIf SquareOut = WindowTypes.UT25 Then
                        sResultString = sResultString & "O"
                    End If

                    If SourceWindow.SeriesName = "Windquest Series" Then
                        sResultString = sResultString & "NI"
                    End If
                    ' VB gives And higher precedence than Or. So this reads as: ALL152H in either
                    ' of two series, or ALL152HIP in one of them. Example: ALL152H in the first
                    ' series becomes ALL152HE, then ALL152HEP when the model text contains the
                    ' push-out words.
                    If sResultString = "ALL152H" And (SourceWindow.SeriesName = "Ultra Series" Or SourceWindow.SeriesName = "Classic Series") Or sResultString = "ALL152HIP" And SourceWindow.SeriesName = "Classic Series" Then
                        sResultString = sResultString & "E"
                        If sModel.Contains("Push Out") Then sResultString = sResultString & "P"
                    End If

                    ' "C" is added only to the exact code ALL152.
                    If SourceWindow.SeriesName = "Classic Series" And sResultString = "ALL152" Then
                        sResultString = sResultString & "C"
                    End If

                End If
            Else
                sResultString = "X"
            End If

        ElseIf CSSharedFunctions.CC_IsCasementAwningTransom(SourceWindow) = True Then
            iTableID = 81

            ' By precedence this reads as: neither geometric nor XL, or SquareOut equal to the
            ' number 8. So a geometric or XL unit at 8 still enters the transom rules below.
            If bIsGeoAwning = False And bIsCaseXL = False Or SquareOut = 8 Then


                If bIsVinyl = False Then

                    ' For non-vinyl transoms, a sash-set frame accepts any shape except the number
                    ' 8. A direct-set frame accepts only the listed shaped types. For example, a
                    ' direct-set rectangle is refused.
                    If sFrameType = "Sash Set" And SquareOut <> 8 Then

                        sResultString = "ALL152"

                    ElseIf sFrameType = "Direct Set" And (SquareOut = WindowTypes.UT12 Or SquareOut = WindowTypes.UT14 Or SquareOut = WindowTypes.UT13 Or SquareOut = WindowTypes.UT15 Or SquareOut = WindowTypes.UT21 Or SquareOut = WindowTypes.UT22 Or SquareOut = WindowTypes.UT20 Or SquareOut = WindowTypes.UT25) Then

                        sResultString = "ALL152"

                    Else
                        sResultString = "X"
                    End If

                Else

                    ' With And binding tighter than Or, the first parenthesis accepts either of
                    ' two cases: a non-8 shape whose model lacks "Replacement" and that is outside
                    ' one series, or shape 8 in a second series. The shape must also not be 11, 5
                    ' or 18, and the model must lack "Replacement". A unit that fails these tests
                    ' falls to the series test below.
                    If (SquareOut <> 8 And sModel.Contains("Replacement") = False And SourceWindow.SeriesName <> "Forgent Series" Or SquareOut = 8 And SourceWindow.SeriesName = "Windquest Series") And (SquareOut <> 11 And SquareOut <> 5) And sModel.Contains("Replacement") = False And SquareOut <> 18 Then

                        sResultString = "ALL173"

                    ElseIf SourceWindow.SeriesName = "Forgent Series" Then

                        sResultString = "ALL200"


                    Else
                        If bIsWELROTECEyebrowHalfRound = True Then
                            sResultString = "XX"

                        Else
                            sResultString = "X"
                        End If

                    End If

                End If

                If sResultString <> "X" And sResultString <> "XX" And sResultString <> "" Then

                    If SquareOut = WindowTypes.UT12 Or SquareOut = WindowTypes.UT14 Then
                        sResultString = sResultString & "H"
                    ElseIf SquareOut = WindowTypes.UT13 Or SquareOut = WindowTypes.UT15 Then
                        sResultString = sResultString & "Q"
                    ElseIf SquareOut = WindowTypes.UT21 Or SquareOut = WindowTypes.UT22 Then
                        sResultString = sResultString & "E"
                    ElseIf (SquareOut = WindowTypes.UT18 Or SquareOut = WindowTypes.UT16) And bIsVinyl = True Then
                        sResultString = sResultString & "S"

                    ElseIf SquareOut = WindowTypes.UT20 Then
                        sResultString = sResultString & "F"
                    ElseIf SquareOut = WindowTypes.UT25 Then
                        sResultString = sResultString & "O"
                    End If

                    If SourceWindow.SeriesName = "Windquest Series" Then
                        sResultString = sResultString & "NI"
                    End If

                    If sResultString = "ALL152H" And (SourceWindow.SeriesName = "Ultra Series" Or SourceWindow.SeriesName = "Classic Series") Or sResultString = "ALL152HIP" And SourceWindow.SeriesName = "Classic Series" Then
                        sResultString = sResultString & "E"
                        If sModel.Contains("Push Out") Then sResultString = sResultString & "P"
                    End If

                    ' The "C" list is checked after the E/P step, so ALL152HE becomes ALL152HEC.
                    ' ALL152HEP is not on the list and keeps no "C".
                    If SourceWindow.SeriesName = "Classic Series" And (sResultString = "ALL152" Or sResultString = "ALL152E" Or sResultString = "ALL152HE" Or sResultString = "ALL152Q") Then
                        sResultString = sResultString & "C"
                    End If

                End If
            Else
                sResultString = "X"
            End If

        ElseIf CSSharedFunctions.CC_IsDoubleSingleHungTransom(SourceWindow) = True Or CSSharedFunctions.CC_IsDoubleHungTransom(SourceWindow) = True Then
            iTableID = 85

            ' Geometric units pass here only when they are vinyl with SquareOut equal to the
            ' number 8. All other geometric units are refused.
            If SquareOut <> WindowTypes.UT19 And SquareOut <> WindowTypes.UT17 And (bIsGeoAwning = False Or (bIsVinyl = True And SquareOut = 8)) Then


                If bIsVinyl = False Then
                    ' Non-vinyl models containing any of the three words are refused first.
                    ' Sash-set frames then get DT1 at any allowed shape. Direct-set frames get DT1
                    ' only at the listed shaped types.
                    If sModel.Contains("Magnum") Or sModel.Contains("Majesta") Or sModel.Contains("Old World") Then
                        sResultString = "X"
                    ElseIf sFrameType = "Sash Set" Then
                        sResultString = "DT1"
                    ElseIf sFrameType = "Direct Set" And (SquareOut = WindowTypes.UT12 Or SquareOut = WindowTypes.UT14 Or SquareOut = WindowTypes.UT13 Or SquareOut = WindowTypes.UT15 Or SquareOut = WindowTypes.UT21 Or SquareOut = WindowTypes.UT22 Or SquareOut = WindowTypes.UT20 Or SquareOut = WindowTypes.UT25) Then
                        sResultString = "DT1"
                    Else
                        sResultString = "X"
                    End If
                ElseIf bIsVinyl = True And sModel.Contains("Replacement") = False And SquareOut <> 18 And SourceWindow.SeriesName <> "Forgent Series" Then

                    sResultString = "VT1"

                ElseIf SourceWindow.SeriesName = "Forgent Series" Then

                    sResultString = "ALL200"

                Else
                    If bIsWELROTECEyebrowHalfRound = True Then
                        sResultString = "XX"

                    Else
                        sResultString = "X"
                    End If

                End If


                If sResultString <> "X" And sResultString <> "XX" And sResultString <> "" Then

                    If SquareOut = WindowTypes.UT12 Or SquareOut = WindowTypes.UT14 Then
                        sResultString = sResultString & "H"
                    ElseIf SquareOut = WindowTypes.UT13 Or SquareOut = WindowTypes.UT15 Then
                        sResultString = sResultString & "Q"

                    ElseIf SquareOut = WindowTypes.UT21 Or SquareOut = WindowTypes.UT22 Then
                        sResultString = sResultString & "E"

                    ElseIf (SquareOut = WindowTypes.UT18 Or SquareOut = WindowTypes.UT16) And bIsVinyl = True Then
                        sResultString = sResultString & "S"

                    ElseIf SquareOut = WindowTypes.UT20 Then
                        sResultString = sResultString & "F"

                    ElseIf SquareOut = WindowTypes.UT25 Then
                        sResultString = sResultString & "O"

                    ElseIf SquareOut = WindowTypes.UT8 And bIsVinyl = True Then
                        sResultString = sResultString & "G"

                    End If

                    ' "DS" is added only to the five listed codes. So plain DT1 and vinyl codes
                    ' never get it; for example, DT1H becomes DT1HDS.
                    If sFrameType = "Direct Set" Then
                        Select Case sResultString
                            Case "DT1H", "DT1Q", "DT1E", "DT1F", "DT1O"
                                sResultString = sResultString & "DS"
                        End Select

                    End If
                    If SourceWindow.SeriesName = "Windquest Series" Then
                        sResultString = sResultString & "NI"
                    End If

                    ' This test runs after "DS", so only a sash-set DT1O in this series becomes
                    ' DT1O-E. A direct-set DT1ODS is left unchanged.
                    If sResultString = "DT1O" And SourceWindow.SeriesName = "Ultra Series" Then
                        sResultString = sResultString & "-E"
                    End If

                End If

            Else
                sResultString = "X"

            End If

        ElseIf CSSharedFunctions.CC_IsSingleHungTransom(SourceWindow) = True Then
            iTableID = 85

            If SquareOut <> WindowTypes.UT19 And SquareOut <> WindowTypes.UT17 And (bIsGeoAwning = False Or (bIsVinyl = True And SquareOut = 8)) Then

                ' A non-vinyl single hung transom never gets a code in this branch. Its empty
                ' result becomes "X" at the final check, because table 85 is set.
                If bIsVinyl = True Then

                    If bIsVinyl = True And sModel.Contains("Replacement") = False And SquareOut <> 18 Then

                        sResultString = "VT1"

                    Else
                        If bIsWELROTECEyebrowHalfRound = True Then
                            sResultString = "XX"

                        Else
                            sResultString = "X"
                        End If

                    End If

                End If

                If sResultString <> "X" And sResultString <> "XX" And sResultString <> "" Then

                    If SquareOut = WindowTypes.UT12 Or SquareOut = WindowTypes.UT14 Then
                        sResultString = sResultString & "H"
                    ElseIf SquareOut = WindowTypes.UT13 Or SquareOut = WindowTypes.UT15 Then
                        sResultString = sResultString & "Q"
                    ElseIf SquareOut = WindowTypes.UT21 Or SquareOut = WindowTypes.UT22 Then
                        sResultString = sResultString & "E"
                    ElseIf SquareOut = WindowTypes.UT20 Then
                        sResultString = sResultString & "F"
                    ElseIf SquareOut = WindowTypes.UT25 Then
                        sResultString = sResultString & "O"
                    ElseIf SourceWindow.SeriesName <> "Windquest Series" And bIsVinyl = True And (SquareOut = 18 Or SquareOut = 16) Then
                        sResultString = sResultString & "SI"

                    ElseIf SourceWindow.SeriesName = "Windquest Series" And bIsVinyl = True And (SquareOut = 18 Or SquareOut = 16) Then
                        sResultString = sResultString & "S"

                    ElseIf SquareOut = WindowTypes.UT8 And bIsVinyl = True Then
                        sResultString = sResultString & "G"

                    End If


                    ' In the named series the code gains "NI" and keeps its VT1 prefix. Elsewhere,
                    ' only VT1H, VT1Q, VT1E and VT1G are renamed to VS1. VT1, VT1F, VT1O and VT1SI
                    ' keep their prefix.
                    If SourceWindow.SeriesName = "Windquest Series" Then
                        sResultString = sResultString & "NI"

                    ElseIf sResultString = "VT1H" Then
                        sResultString = "VS1H"
                    ElseIf sResultString = "VT1Q" Then
                        sResultString = "VS1Q"
                    ElseIf sResultString = "VT1E" Then
                        sResultString = "VS1E"
                    ElseIf sResultString = "VT1G" Then
                        sResultString = "VS1G"
                    End If

                End If

            Else
                sResultString = "X"
            End If


        ElseIf CSSharedFunctions.CC_IsInteriorPocketDoor(SourceWindow) = True Then
            iTableID = 79

            ' Interior pocket doors have no shape or vinyl test; the model text alone picks the
            ' code. A model that matches no test leaves the code empty, which ends as "X" under
            ' table 79.
            If sModel = "Flush" Then

                sResultString = "PK1F"

            ElseIf sModel = "Rustic" Then

                sResultString = "PK1RB"

            ElseIf (sModel = "Basic" Or sModel = "Select") And (IsPanelWithoutGlass(SourceWindow) Or sPanelStyle = "") Then

                sResultString = "PK1BS"

            ElseIf sModel = "Select" Then


                ' Each plain style and its V-Groove variant share one code, and both spellings of
                ' each lites-over-panel style map to the same "LP" code.
                Select Case sPanelStyle

                    Case "1 Lite"
                        sResultString = "PK1S1L"


                    Case "5 Lite"
                        sResultString = "PK1S5L"


                    Case "6 Lite"
                        sResultString = "PK1S6L"


                    Case "9 Lite Prairie"
                        sResultString = "PK1S9L"


                    Case "9 Lite Prairie V-Groove"
                        sResultString = "PK1S9L"


                    Case "10 Lite"
                        sResultString = "PK1S10L"


                    Case "10 Lite V-Groove"
                        sResultString = "PK1S10L"


                    Case "12 Lite"
                        sResultString = "PK1S12L"


                    Case "15 Lite"
                        sResultString = "PK1S15L"


                    Case "15 Lite V-Groove"
                        sResultString = "PK1S15L"


                    Case "18 Lite"
                        sResultString = "PK1S18L"


                    Case "12L1TH - 12 Lites over 1 Panel"
                        sResultString = "PK1S12LP"

                    Case "12L1TH"
                        sResultString = "PK1S12LP"

                    Case "15L1TH - 15 Lites over 1 Panel"
                        sResultString = "PK1S15LP"

                    Case "15L1TH"
                        sResultString = "PK1S15LP"

                    Case Else

                        ' An unlisted style gets PK1SHL only when lookup table "106", keyed on the
                        ' style, returns the exact text "True". Otherwise the code stays empty and
                        ' becomes "X" at the final check.
                        If CommonConstants.PK_LookupAttribute(SourceWindow, "106", sPanelStyle, "-", "-") = "True" Then
                            sResultString = "PK1SHL"
                        End If

                End Select

            End If


        ElseIf CSSharedFunctions.CC_IsInteriorBifoldDoor(SourceWindow) = True Then
            iTableID = 79


            ' Bifold codes exist only for dWide exactly 2 or 4. Within those, the rustic style
            ' "6TRP" selects RB instead of RA.
            If (dWide = 2) Then

                If sModel = "Flush" Then
                    sResultString = "BF1F"
                ElseIf sModel = "Rustic" Then
                    If sPanelStyle <> "6TRP" Then
                        sResultString = "BF1RA"
                    Else
                        sResultString = "BF1RB"
                    End If
                ElseIf sModel = "Basic" Or sModel = "Select" Then
                    sResultString = "BF1BS"
                End If
            ElseIf (dWide = 4) Then
                If sModel = "Flush" Then
                    sResultString = "BF2F"
                ElseIf sModel = "Rustic" Then
                    If sPanelStyle <> "6TRP" Then
                        sResultString = "BF2RA"
                    Else
                        sResultString = "BF2RB"
                    End If
                ElseIf sModel = "Basic" Or sModel = "Select" Then
                    sResultString = "BF2BS"
                End If
            End If

        ElseIf CSSharedFunctions.CC_IsInteriorByPassDoor(SourceWindow) = True Then
            iTableID = 79

            ' Flush, Basic and Select all map to BPA, Rustic maps to BPR, and any other model
            ' leaves the code empty.
            Select Case sModel
                Case "Flush"
                    sResultString = "BPA"
                Case "Rustic"
                    sResultString = "BPR"
                Case "Basic", "Select"
                    sResultString = "BPA"
            End Select

        ElseIf CSSharedFunctions.CC_IsInteriorCasedOpening(SourceWindow) = True Then
            iTableID = 79
            ' A cased opening always gets CO with table 79, whatever its model or size.
            sResultString = "CO"

        ElseIf CSSharedFunctions.CC_IsInteriorSwingingDoor(SourceWindow) = True Then
            iTableID = 79

            ' Swinging interior doors build one-wide codes when dWide is 1. When dWide is 2, the
            ' hinge answer picks the "B" set or the "-A" set, and any other hinge or width leaves
            ' the code empty.
            If dWide = 1 Then

                If sModel = "Flush" Then

                    sResultString = "SW1F"

                ElseIf sModel = "Rustic" Then

                    sResultString = "SW1RB"

                ElseIf (sModel = "Basic" Or sModel = "Select") And (IsPanelWithoutGlass(SourceWindow) Or sPanelStyle = "") Then

                    sResultString = "SW1BS"

                ElseIf sModel = "Select" Then


                    Select Case sPanelStyle

                        Case "1 Lite"
                            sResultString = "SW1S1L"


                        Case "5 Lite"
                            sResultString = "SW1S5L"


                        Case "6 Lite"
                            sResultString = "SW1S6L"


                        Case "9 Lite Prairie"
                            sResultString = "SW1S9L"


                        Case "9 Lite Prairie V-Groove"
                            sResultString = "SW1S9L"


                        Case "10 Lite"
                            sResultString = "SW1S10L"


                        Case "10 Lite V-Groove"
                            sResultString = "SW1S10L"


                        Case "12 Lite"
                            sResultString = "SW1S12L"


                        Case "15 Lite"
                            sResultString = "SW1S15L"


                        Case "15 Lite V-Groove"
                            sResultString = "SW1S15L"


                        Case "18 Lite"
                            sResultString = "SW1S18L"


                        Case "12L1TH - 12 Lites over 1 Panel"
                            sResultString = "SW1S12LP"

                        Case "12L1TH"
                            sResultString = "SW1S12LP"

                        Case "15L1TH - 15 Lites over 1 Panel"
                            sResultString = "SW1S15LP"

                        Case "15L1TH"
                            sResultString = "SW1S15LP"

                        Case Else
                            If CommonConstants.PK_LookupAttribute(SourceWindow, "106", sPanelStyle, "-", "-") = "True" Then
                                sResultString = "SW1SHL"
                            End If


                    End Select

                End If


            ElseIf dWide = 2 And sHinging = "B" Then

                ' For dWide 2 with hinge "B", the same model and style rules as the one-wide case
                ' apply, but with the SW2 prefix.
                If sModel = "Flush" Then

                    sResultString = "SW2F"

                ElseIf sModel = "Rustic" Then

                    sResultString = "SW2RB"

                ElseIf (sModel = "Basic" Or sModel = "Select") And (IsPanelWithoutGlass(SourceWindow) Or sPanelStyle = "") Then

                    sResultString = "SW2BS"

                ElseIf sModel = "Select" Then


                    Select Case sPanelStyle

                        Case "1 Lite"
                            sResultString = "SW2S1L"


                        Case "5 Lite"
                            sResultString = "SW2S5L"


                        Case "6 Lite"
                            sResultString = "SW2S6L"


                        Case "9 Lite Prairie"
                            sResultString = "SW2S9L"


                        Case "9 Lite Prairie V-Groove"
                            sResultString = "SW2S9L"


                        Case "10 Lite"
                            sResultString = "SW2S10L"


                        Case "10 Lite V-Groove"
                            sResultString = "SW2S10L"


                        Case "12 Lite"
                            sResultString = "SW2S12L"


                        Case "15 Lite"
                            sResultString = "SW2S15L"


                        Case "15 Lite V-Groove"
                            sResultString = "SW2S15L"


                        Case "18 Lite"
                            sResultString = "SW2S18L"


                        Case "12L1TH - 12 Lites over 1 Panel"
                            sResultString = "SW2S12LP"

                        Case "12L1TH"
                            sResultString = "SW2S12LP"

                        Case "15L1TH - 15 Lites over 1 Panel"
                            sResultString = "SW2S15LP"

                        Case "15L1TH"
                            sResultString = "SW2S15LP"

                        Case Else
                            If CommonConstants.PK_LookupAttribute(SourceWindow, "106", sPanelStyle, "-", "-") = "True" Then
                                sResultString = "SW2SHL"
                            End If

                    End Select

                End If

            ElseIf dWide = 2 And (sHinging = "AL" Or sHinging = "AR") Then

                If sModel = "Flush" Then

                    ' For the "AL" and "AR" hinges, "-A" is appended after the full code. For
                    ' example, a Select door with the "12L1TH" style returns SW2S12LP-A.
                    sResultString = "SW2F-A"

                ElseIf sModel = "Rustic" Then

                    sResultString = "SW2RB-A"

                ElseIf (sModel = "Basic" Or sModel = "Select") And (IsPanelWithoutGlass(SourceWindow) Or sPanelStyle = "") Then

                    sResultString = "SW2BS-A"

                ElseIf sModel = "Select" Then


                    Select Case sPanelStyle

                        Case "1 Lite"
                            sResultString = "SW2S1L-A"


                        Case "5 Lite"
                            sResultString = "SW2S5L-A"


                        Case "6 Lite"
                            sResultString = "SW2S6L-A"


                        Case "9 Lite Prairie"
                            sResultString = "SW2S9L-A"


                        Case "9 Lite Prairie V-Groove"
                            sResultString = "SW2S9L-A"


                        Case "10 Lite"
                            sResultString = "SW2S10L-A"


                        Case "10 Lite V-Groove"
                            sResultString = "SW2S10L-A"


                        Case "12 Lite"
                            sResultString = "SW2S12L-A"


                        Case "15 Lite"
                            sResultString = "SW2S15L-A"


                        Case "15 Lite V-Groove"
                            sResultString = "SW2S15L-A"


                        Case "18 Lite"
                            sResultString = "SW2S18L-A"


                        Case "12L1TH - 12 Lites over 1 Panel"
                            sResultString = "SW2S12LP-A"

                        Case "12L1TH"
                            sResultString = "SW2S12LP-A"

                        Case "15L1TH - 15 Lites over 1 Panel"
                            sResultString = "SW2S15LP-A"

                        Case "15L1TH"
                            sResultString = "SW2S15LP-A"

                        Case Else
                            If CommonConstants.PK_LookupAttribute(SourceWindow, "106", sPanelStyle, "-", "-") = "True" Then
                                sResultString = "SW2SHL-A"
                            End If

                    End Select

                End If

            End If


        ElseIf CSSharedFunctions.CC_IsSlidingDoor(SourceWindow) = True Then
            iTableID = 79


            ' This model gets codes only for dWide 2 or 3, and it skips the unit-type "VNT" step
            ' that the next sub-branch applies.
            If sModel = "Complementary Forgent - Wood" Then
                Select Case dWide
                    Case 2
                        sResultString = "PGFSC-2"
                    Case 3
                        sResultString = "PGFSC-3"
                End Select


            ElseIf sModel = "Garden-Aire" Or SourceWindow.SeriesName = "VistaLuxe Collection" Then

                Select Case dWide

                    Case 1
                        sResultString = "PG-1"
                    Case 2
                        sResultString = "PG-2"
                    Case 3

                        ' For three panels, the hinge answer "AFA" selects PG-3B; every other
                        ' hinge answer gives PG-3.
                        If sHinging <> "AFA" Then
                            sResultString = "PG-3"
                        Else
                            sResultString = "PG-3B"
                        End If

                    Case 4
                        sResultString = "PG-4"
                End Select

                Dim strUnitType As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type"))

                ' "VNT" is appended unless the unit type is a complete unit or a mull kit, the
                ' series is one of the two named, or the code is PG-4. Example: dWide 2 as a unit
                ' type other than those two gives PG-2VNT.
                If strUnitType <> "Complete Unit" And strUnitType <> "Mull Kit" And SourceWindow.SeriesName <> "Classic Series" And sResultString <> "PG-4" And SourceWindow.SeriesName <> "VistaLuxe Collection" Then
                    sResultString = sResultString & "VNT"
                End If

            ElseIf sModel = "Viewport" Then

                Select Case dWide

                    Case 1
                        sResultString = "PV-1"
                    Case 2
                        sResultString = "PV-2"
                    Case 3
                        sResultString = "PV-3"

                End Select

            Else
                ' Non-vinyl units with other models get no code and end as "X".
                If bIsVinyl = True Then

                    If SourceWindow.SeriesName = "Teutonic Series" And sModel <> "Complementary Forgent - Glastra" Then

                        sResultString = "X"


                    ElseIf SourceWindow.SeriesName = "Teutonic Series" And sModel = "Complementary Forgent - Glastra" Then

                        ' In the named series, only the matching model gets FS codes. Any other
                        ' model there is refused above.
                        Select Case dWide

                            Case 1
                                sResultString = "FS-1"
                            Case 2
                                sResultString = "FS-2"
                            Case 3
                                sResultString = "FS-3"

                            Case 4
                                sResultString = "FS-4"

                        End Select

                    Else


                        ' Other vinyl sliding doors get VP codes for dWide 1, 2 or 4; dWide 3
                        ' leaves the code empty.
                        Select Case dWide

                            Case 1
                                sResultString = "VP-1"
                            Case 2
                                sResultString = "VP-2"
                            Case 4
                                sResultString = "VP-4"

                        End Select
                    End If
                End If
            End If

            ' "NI" is appended after "VNT". So PG-2VNT in this series becomes PG-2VNTNI. In the
            ' other named series, the matching model gives PG-2C, with no "VNT" because that
            ' series is excluded from the step above.
            If sResultString <> "X" And sResultString <> "" Then
                If SourceWindow.SeriesName = "Windquest Series" Then
                    sResultString = sResultString & "NI"
                End If
                If SourceWindow.SeriesName = "Classic Series" And sModel = "Garden-Aire" Then
                    sResultString = sResultString & "C"
                End If
            End If

        ElseIf CSSharedFunctions.CC_IsExteriorDoor(SourceWindow) = True Then
            iTableID = 79
            ' bIsCGImyQ is computed only for exterior doors, and it matters only together with a
            ' fiberglass sash material.
            Dim bIsCGImyQ As Boolean = CSSharedFunctions.CC_IsCGImyQ(SourceWindow)


            If SquareOut <> WindowTypes.UT19 And SquareOut <> WindowTypes.UT17 Then


                ' The sub-branches are tested in order: model, two series, then sash material,
                ' then operation. So a fiberglass door in one of the named series takes the series
                ' code and never reaches the fiberglass lookup.
                If sModel = "Complementary Forgent - Wood" Then

                    If dWide = 1 Then

                        If sOperation = "Inswing" Then
                            sResultString = "IFSC-1"
                        Else
                            sResultString = "OFSC-1"
                        End If
                    ElseIf dWide = 2 Then

                        If sOperation = "Inswing" Then
                            sResultString = "IFSC-2"
                        Else
                            sResultString = "OFSC-2"
                        End If
                    End If

                ElseIf SourceWindow.SeriesName = "Vivante Windows and Doors" Then

                    If dWide = 1 Then

                        ' For these series, a one-wide door with hinge "SDLT" takes the "-SL" code
                        ' of its swing direction. Any operation other than "Inswing" is treated as
                        ' outswing.
                        If sOperation = "Inswing" Then
                            If sHinging = "SDLT" Then
                                sResultString = "IA-SL"
                            Else
                                sResultString = "IA-1"
                            End If
                        Else
                            If sHinging = "SDLT" Then
                                sResultString = "OA-SL"
                            Else
                                sResultString = "OA-1"
                            End If
                        End If
                    ElseIf dWide = 2 Then

                        If sOperation = "Inswing" Then
                            sResultString = "IA-2"
                        Else
                            sResultString = "OA-2"
                        End If
                    End If

                ElseIf SourceWindow.SeriesName = "VistaLuxe Collection" Then

                    If dWide = 1 Then

                        If sOperation = "Inswing" Then
                            If sHinging = "SDLT" Then
                                sResultString = "IVL-SL"

                            Else
                                sResultString = "IVL-1"
                            End If
                        Else
                            If sHinging = "SDLT" Then
                                sResultString = "OVL-SL"
                            Else
                                sResultString = "OVL-1"
                            End If

                        End If
                    ElseIf dWide = 2 Then

                        If sOperation = "Inswing" Then
                            sResultString = "IVL-2"
                        Else
                            sResultString = "OVL-2"
                        End If
                    End If

                ElseIf sSashMaterial = "Fiberglass" And bIsCGImyQ = True Then
                    sResultString = "CGImyQ"

                ElseIf sSashMaterial = "Fiberglass" And bIsNewKDoor = False Then

                    Dim sTrim As String = sPanelStyle

                    Dim sFrameFatness As String = "-"
                    If sFireRating <> "" And sFireRating <> "None" Then sFrameFatness = "Fire"

                    ' An empty or custom panel style falls back to a default trim key chosen by
                    ' hinge. For example, an empty style with hinge "SDLT" looks up "FSL-1".
                    If sTrim = "" Or sTrim.Contains("Custom") Then
                        If sHinging = "SDLT" Then
                            sTrim = "FSL-1"
                        Else
                            sTrim = "F-1"
                        End If
                    End If

                    ' Lookup table "102", keyed on trim and frame type, returns the code text
                    ' directly. An empty return skips the "-2" step and the suffix block, and then
                    ' becomes "X" at the final check.
                    sResultString = CommonConstants.PK_LookupAttribute(SourceWindow, "102", sTrim, sFrameFatness, "-")

                    If dWide = 2 And (sResultString <> "") Then
                        sResultString = sResultString & "-2"
                    End If


                ElseIf sSashMaterial = "Fiberglass" Or sSashMaterial.Contains("Steel") Then

                    ' This point is reached by fiberglass doors with bIsNewKDoor True, and by any
                    ' material containing "Steel". A non-corner unit gets an empty code with
                    ' iTableID reset to 0, so the final check leaves "" and returns table 0.
                    If bIsCornerSection = True Then
                        ' The code is still empty at this point, so the concatenation yields
                        ' exactly "XD-Corner".
                        sResultString = sResultString & "XD-Corner"
                    Else
                        iTableID = 0
                        sResultString = ""

                    End If

                ElseIf sOperation = "Inswing" Then

                    Select Case dWide

                        Case 1
                            If (bIsVinyl = True) Then
                                If sHinging = "SDLT" Then
                                    ' Vinyl one-wide inswing doors with hinge "SDLT" split by
                                    ' frame type: sash-set gives IV-SL2 and any other frame gives
                                    ' IV-SL.
                                    If sFrameType = "Sash Set" Then
                                        sResultString = "IV-SL2"
                                    Else
                                        sResultString = "IV-SL"
                                    End If
                                Else
                                    sResultString = "IV-1"
                                End If
                            ElseIf (bIsCornerSection = True) Then
                                ' The corner check applies only to non-vinyl one-wide inswing
                                ' doors. Wider corner units take the normal inswing codes.
                                sResultString = sResultString & "XD-Corner"
                            ElseIf SourceWindow.SeriesName = "Classic Series" Then
                                If sHinging = "SDLT" Then
                                    sResultString = "IC-SL"
                                Else
                                    sResultString = "IC-1"
                                End If
                            Else
                                If sHinging = "SDLT" Then
                                    sResultString = "I-SL"
                                Else
                                    sResultString = "I-1"
                                End If
                            End If

                        Case 2
                            If (bIsVinyl = True) Then
                                sResultString = "IV-2"
                            ElseIf SourceWindow.SeriesName = "Classic Series" Then
                                sResultString = "IC-2"
                            Else
                                sResultString = "I-2"
                            End If

                        Case 3
                            ' Vinyl inswing doors three or four wide leave the code empty, and the
                            ' final check turns it into "X".
                            If (bIsVinyl = True) Then
                            Else
                                If SourceWindow.SeriesName = "Classic Series" Then
                                    sResultString = "IC-3"
                                Else
                                    sResultString = "I-3"
                                End If
                            End If

                        Case 4
                            If (bIsVinyl = True) Then
                            Else
                                If SourceWindow.SeriesName = "Classic Series" Then
                                    sResultString = "IC-4"
                                Else
                                    sResultString = "I-4"
                                End If
                            End If

                    End Select
                ElseIf sOperation = "Outswing" Then
                    Select Case dWide

                        Case 1
                            ' Vinyl outswing doors of any width get no code and end as "X".
                            If (bIsVinyl = True) Then
                            Else
                                If (bIsCornerSection = True) Then
                                    sResultString = sResultString & "XD-Corner"
                                ElseIf SourceWindow.SeriesName = "Classic Series" Then
                                    If sHinging = "S" Then
                                        sResultString = "OCS-1"
                                    Else
                                        sResultString = "OC-1"
                                    End If
                                ElseIf sCladding = "Yes" Then
                                    If sHinging = "SDLT" Then
                                        sResultString = "OP-SL"
                                    ElseIf sHinging = "S" Then
                                        sResultString = "OPS-1"
                                    Else
                                        sResultString = "OP-1"
                                    End If
                                Else
                                    If sHinging = "SDLT" Then
                                        sResultString = "OW-SL"
                                    ElseIf sHinging = "S" Then
                                        sResultString = "OWS-1"
                                    Else
                                        sResultString = "OW-1"
                                    End If
                                End If
                            End If

                        Case 2
                            If (bIsVinyl = True) Then
                            Else
                                If SourceWindow.SeriesName = "Classic Series" Then
                                    sResultString = "OC-2"
                                ElseIf sCladding = "Yes" Then
                                    sResultString = "OP-2"
                                Else
                                    sResultString = "OW-2"
                                End If
                            End If

                        Case 3
                            If (bIsVinyl = True) Then
                            Else
                                If SourceWindow.SeriesName = "Classic Series" Then
                                    sResultString = "OC-3"
                                ElseIf sCladding = "Yes" Then
                                    sResultString = "OP-3"
                                Else
                                    sResultString = "OW-3"
                                End If
                            End If

                        Case 4
                            If (bIsVinyl = True) Then
                            Else
                                If SourceWindow.SeriesName = "Classic Series" Then
                                    sResultString = "OC-4"
                                ElseIf sCladding = "Yes" Then
                                    sResultString = "OP-4"
                                Else
                                    sResultString = "OW-4"
                                End If
                            End If

                    End Select
                End If

                If sResultString <> "X" And sResultString <> "" Then

                    ' The "R" test passes the code built so far to lookup table "104", so it
                    ' depends on the code chosen above. The lookup runs only after the hinge,
                    ' style and model tests pass. Example: OP-1 with a non-full-lite style and a
                    ' "True" lookup becomes OP-1R; the model tested on the next line instead gains
                    ' "C".
                    If sHinging <> "SDLT" And sPanelStyle <> "Full Lite" And sPanelStyle <> "" And sModel <> "Craftsman" And CommonConstants.PK_LookupAttribute(SourceWindow, "104", sResultString, "-", "-") = "True" Then

                        sResultString = sResultString & "R"

                    ElseIf sModel = "Craftsman" Then

                        sResultString = sResultString & "C"

                    End If

                    ' "-W" follows "R" or "C". For example, IC-1 in this series with wood sash and
                    ' a "True" lookup becomes IC-1R-W.
                    If SourceWindow.SeriesName = "Classic Series" And sSashMaterial = "Wood" Then
                        sResultString = sResultString & "-W"
                    End If

                    ' "-HC" needs all five conditions: UT12 or UT14, the standard performance
                    ' answer, dWide exactly 2, the named series, and extruded sash material.
                    If (SquareOut = WindowTypes.UT12 Or SquareOut = WindowTypes.UT14) And sPerformance = "Standard Performance" And dWide = 2 And SourceWindow.SeriesName = "Ultra Series" And sSashMaterial = "Extruded" Then
                        sResultString = sResultString & "-HC"
                    End If
                End If

            Else
                sResultString = "X"
            End If

        ElseIf CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow) = True Then
            iTableID = 79

            ' Folding products get codes only at UT1; any other shape is refused.
            If SquareOut = WindowTypes.UT1 Then


                If bIsVinyl = False Then

                    ' Only non-vinyl folding doors get FD1 and non-vinyl folding windows are
                    ' refused. Vinyl units leave the code empty, which ends as "X".
                    If CSSharedFunctions.CC_IsFoldingDoor(SourceWindow) = True Then
                        sResultString = "FD1"
                    ElseIf CSSharedFunctions.CC_IsFoldingWindow(SourceWindow) Then
                        sResultString = "X"
                    End If

                End If

                If sResultString <> "X" And sResultString <> "" Then

                    If sResultString = "FD1" Then

                        If sPanelStyle <> "Full Lite" And sPanelStyle <> "" And sModel <> "Craftsman" Then

                            sResultString = sResultString & "R"

                        ElseIf sModel = "Craftsman" Then

                            sResultString = sResultString & "C"

                        End If

                        ' "-2P" needs the exact code FD1R, a "True" lookup in table "105" keyed on
                        ' the panel style, and a unit outside the series-with-extruded-sash
                        ' combination.
                        If sResultString = "FD1R" And CommonConstants.PK_LookupAttribute(SourceWindow, "105", sPanelStyle, "-", "-") = "True" And Not (SourceWindow.SeriesName = "Ultra Series" And sSashMaterial = "Extruded") Then
                            sResultString = sResultString & "-2P"
                        End If
                    End If
                End If
            Else
                sResultString = "X"
            End If


        ElseIf CSSharedFunctions.CC_IsSlidingDoorTransom(SourceWindow) = True Then
            iTableID = 86


            If SquareOut <> WindowTypes.UT19 And SquareOut <> WindowTypes.UT17 Then

                ' The two model codes are set before the vinyl split and still go through the
                ' shape suffixes. For example, FSCSPT at UT12 becomes FSCSPTH.
                If sModel = "Complementary Forgent - Wood" Then

                    sResultString = "FSCSPT"

                ElseIf sModel = "Complementary Forgent - Glastra" Then

                    sResultString = "FSCSPT2"

                ElseIf bIsVinyl = False Then

                    ' Non-vinyl transoms are accepted only at UT12, UT14, UT21 or UT22.
                    If SquareOut <> WindowTypes.UT12 And SquareOut <> WindowTypes.UT14 And SquareOut <> WindowTypes.UT21 And SquareOut <> WindowTypes.UT22 Then

                        sResultString = "X"

                    ElseIf SourceWindow.SeriesName = "Classic Series" Then

                        sResultString = "PT1C"

                    Else

                        sResultString = "PT1"

                        ' "VNT" is appended before the shape letter, so PT1 at UT14 for a unit
                        ' type other than complete unit or mull kit builds PT1VNT, then PT1VNTH.
                        Dim strUnitType As String = CStr(CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type"))

                        If strUnitType <> "Complete Unit" And strUnitType <> "Mull Kit" Then
                            sResultString = sResultString & "VNT"
                        End If

                    End If

                ElseIf bIsVinyl = True And SourceWindow.SeriesName = "Teutonic Series" Then

                    sResultString = "X"

                Else
                    ' Shapes 8, 11, 5 and 18 are not offered for vinyl. A WELROTEC
                    ' eyebrow/half-round unit gets "XX" instead of "X".
                    If SquareOut <> WindowTypes.UT8 And SquareOut <> WindowTypes.UT11 And SquareOut <> WindowTypes.UT5 And SquareOut <> WindowTypes.UT18 Then

                        sResultString = "VPT1"

                    Else
                        If bIsWELROTECEyebrowHalfRound = True Then
                            sResultString = "XX"
                        Else
                            sResultString = "X"
                        End If

                    End If

                End If


                If sResultString <> "X" And sResultString <> "XX" And sResultString <> "" Then

                    If SquareOut = WindowTypes.UT12 Or SquareOut = WindowTypes.UT14 Then
                        sResultString = sResultString & "H"
                    ElseIf SquareOut = WindowTypes.UT13 Or SquareOut = WindowTypes.UT15 Then
                        sResultString = sResultString & "Q"
                    ElseIf SquareOut = WindowTypes.UT21 Or SquareOut = WindowTypes.UT22 Then
                        sResultString = sResultString & "E"
                    ElseIf SquareOut = WindowTypes.UT25 Then
                        sResultString = sResultString & "O"
                    ElseIf SquareOut = WindowTypes.UT20 Then
                        sResultString = sResultString & "F"
                    ElseIf bIsVinyl = True And (SquareOut = 18 Or SquareOut = 16) Then
                        sResultString = sResultString & "S"
                    End If

                    ' "IP" is the last suffix. VPT1 at UT13 in this series gives VPT1QIP.
                    If SourceWindow.SeriesName = "Windquest Series" Then
                        sResultString = sResultString & "IP"
                    End If

                End If

            Else
                sResultString = "X"
            End If

        ElseIf CSSharedFunctions.CC_IsSwingingDoorTransom(SourceWindow) = True Then
            iTableID = 86

            ' Swinging door transoms refuse UT19, UT17 and geometric units before any material or
            ' operation test.
            If SquareOut <> WindowTypes.UT19 And SquareOut <> WindowTypes.UT17 And bIsGeoAwning = False Then


                If bIsVinyl = False Then

                    If sOperation = "Inswing" Then

                        If sModel = "Complementary Forgent - Wood" Then

                            ' This code keeps its "0", because the sash-count rewrite exists only
                            ' in the fiberglass and generic inswing sub-branches.
                            sResultString = "FSCITU0"

                        ElseIf SourceWindow.SeriesName = "VistaLuxe Collection" Then

                            sResultString = "IVL"

                            ' CC_IsComplementaryProducts refines IVL by door hinging. A hinging
                            ' answer outside the three listed values leaves plain IVL.
                            If CSSharedFunctions.CC_IsComplementaryProducts(SourceWindow) Then
                                If sDoorHinging = "For 1 Wide Stationary" Or sDoorHinging = "For 1 Wide Active" Then
                                    sResultString = "IVL1"
                                ElseIf sDoorHinging = "For Non-1 Wide" Then
                                    sResultString = "IVL2"
                                End If


                            End If

                        ElseIf sDoorSash = "For Fiberglass Door" Then

                            ' And binds tighter than Or, so this refuses a direct-set frame, or
                            ' any shape that is neither UT1 nor UT16.
                            If sFrameType = "Direct Set" Or SquareOut <> WindowTypes.UT1 And SquareOut <> WindowTypes.UT16 Then
                                sResultString = "X"
                            ElseIf SourceWindow.SeriesName = "Ultra Series" Then
                                sResultString = "FGITU0"
                            Else
                                sResultString = "FGIT0"
                            End If


                            If sResultString <> "X" Then

                                ' Replace changes every "0" to "2", and these codes hold a single
                                ' "0". So FGITU0 becomes FGITU2 for two sash. Any non-empty count
                                ' other than one or two is refused, and an empty count keeps the
                                ' "0".
                                If sSashNumber = "2 Sash in 1 Frame" Then
                                    sResultString = Replace(sResultString, "0", "2")
                                ElseIf sSashNumber <> "1 Sash in 1 Frame" And sSashNumber <> "" Then
                                    sResultString = "X"
                                End If

                            End If
                        Else
                            ' Direct-set frames are accepted here only in the named series at
                            ' UT12, UT14, UT21 or UT22, all of which give ITU0.
                            If sFrameType = "Direct Set" Then
                                If SourceWindow.SeriesName = "Ultra Series" And (SquareOut = WindowTypes.UT12 Or SquareOut = WindowTypes.UT14 Or SquareOut = WindowTypes.UT21 Or SquareOut = WindowTypes.UT22) Then
                                    sResultString = "ITU0"
                                Else
                                    sResultString = "X"
                                End If

                            ElseIf SourceWindow.SeriesName = "Ultra Series" Then
                                sResultString = "ITU0"
                            Else
                                sResultString = "IT0"
                            End If

                            If sResultString <> "X" Then
                                If sSashNumber = "2 Sash in 1 Frame" Then
                                    sResultString = Replace(sResultString, "0", "2")
                                ElseIf sSashNumber <> "1 Sash in 1 Frame" And sSashNumber <> "" Then
                                    sResultString = "X"
                                End If
                            End If
                        End If
                    ElseIf sOperation = "Outswing" Then
                        If sModel = "Complementary Forgent - Wood" Then

                            ' A door-hinging answer outside the three listed values leaves the
                            ' code empty, which ends as "X".
                            If sDoorHinging = "For 1 Wide Stationary" Then
                                sResultString = "FSCOTUS1"
                            ElseIf sDoorHinging = "For 1 Wide Active" Then
                                sResultString = "FSCOTU1"
                            ElseIf sDoorHinging = "For Non-1 Wide" Then
                                sResultString = "FSCOTU2"

                            End If

                        ElseIf SourceWindow.SeriesName = "VistaLuxe Collection" Then

                            sResultString = "OVL"
                            If CSSharedFunctions.CC_IsComplementaryProducts(SourceWindow) Then
                                If sDoorHinging = "For 1 Wide Stationary" Or sDoorHinging = "For 1 Wide Active" Then
                                    sResultString = "OVL1"

                                ElseIf sDoorHinging = "For Non-1 Wide" Then
                                    sResultString = "OVL2"
                                End If

                            End If

                        ElseIf sDoorSash = "For Fiberglass Door" Then

                            If sFrameType = "Direct Set" Or SquareOut <> WindowTypes.UT1 And SquareOut <> WindowTypes.UT16 Then
                                sResultString = "X"
                            ElseIf sCladding = "Yes" Then
                                sResultString = "FGOTC0"
                            Else
                                sResultString = "FGOT0"
                            End If

                            If sResultString <> "X" Then

                                If sSashNumber = "2 Sash in 1 Frame" Then
                                    sResultString = Replace(sResultString, "0", "2")
                                ElseIf sSashNumber <> "1 Sash in 1 Frame" And sSashNumber <> "" Then
                                    sResultString = "X"
                                End If

                            End If
                        Else
                            ' Unlike inswing, direct-set outswing refuses through Not on the
                            ' accepted series-and-shape set. The door-hinging answer then picks
                            ' the code.
                            If sFrameType = "Direct Set" And Not (SourceWindow.SeriesName = "Ultra Series" And (SquareOut = WindowTypes.UT12 Or SquareOut = WindowTypes.UT14 Or SquareOut = WindowTypes.UT21 Or SquareOut = WindowTypes.UT22)) Then
                                sResultString = "X"

                            ElseIf sDoorHinging = "For 1 Wide Stationary" Then
                                ' For the stationary one-wide case, either the named series or
                                ' cladding "Yes" gives OTCS1; everything else gives OTWS1.
                                If SourceWindow.SeriesName = "Classic Series" Or sCladding = "Yes" Then
                                    sResultString = "OTCS1"
                                Else
                                    sResultString = "OTWS1"
                                End If

                            ElseIf sDoorHinging = "For 1 Wide Active" Then

                                If SourceWindow.SeriesName = "Classic Series" Then
                                    sResultString = "OTC1"
                                ElseIf sCladding = "Yes" Then
                                    sResultString = "OTP1"
                                Else
                                    sResultString = "OTW1"
                                End If

                            ElseIf sDoorHinging = "For Non-1 Wide" Then
                                If SourceWindow.SeriesName = "Classic Series" Then
                                    sResultString = "OTC2"
                                ElseIf sCladding = "Yes" Then
                                    sResultString = "OTP2"
                                Else
                                    sResultString = "OTW2"
                                End If

                                ' Only the non-one-wide codes check the sash count. They contain
                                ' no "0", so no rewrite applies, and an unlisted count is refused.
                                If sSashNumber <> "2 Sash in 1 Frame" And sSashNumber <> "1 Sash in 1 Frame" And sSashNumber <> "" Then
                                    sResultString = "X"
                                End If
                            End If
                        End If
                    Else
                        ' When the operation is neither inswing nor outswing, only the named
                        ' series gets a code. Others end as "X".
                        If SourceWindow.SeriesName = "VistaLuxe Collection" Then
                            sResultString = "IVL"
                            If CSSharedFunctions.CC_IsComplementaryProducts(SourceWindow) Then
                                If sDoorHinging = "For 1 Wide Stationary" Or sDoorHinging = "For 1 Wide Active" Then
                                    sResultString = "IVL1"
                                ElseIf sDoorHinging = "For Non-1 Wide" Then
                                    sResultString = "IVL2"

                                End If

                            End If

                        End If

                    End If

                ElseIf SquareOut <> WindowTypes.UT18 And SquareOut <> WindowTypes.UT16 Then

                    ' Vinyl swinging door transoms get VIT1 at any remaining shape except UT18 and
                    ' UT16.
                    sResultString = "VIT1"
                Else

                    sResultString = "X"

                End If


                ' The shape letter is appended after the sash-count rewrite, so IT0 with two sash
                ' at UT14 builds IT2, then IT2H. UT1 and UT16 take no letter.
                If sResultString <> "X" And sResultString <> "" Then

                    If SquareOut = WindowTypes.UT12 Or SquareOut = WindowTypes.UT14 Then
                        sResultString = sResultString & "H"
                    ElseIf SquareOut = WindowTypes.UT13 Or SquareOut = WindowTypes.UT15 Then
                        sResultString = sResultString & "Q"
                    ElseIf SquareOut = WindowTypes.UT21 Or SquareOut = WindowTypes.UT22 Then
                        sResultString = sResultString & "E"
                    ElseIf SquareOut = WindowTypes.UT25 Then
                        sResultString = sResultString & "O"
                    ElseIf SquareOut = WindowTypes.UT20 Then
                        sResultString = sResultString & "F"

                    End If


                End If

            Else
                sResultString = "X"
            End If


        ElseIf CSSharedFunctions.CC_IsMultiSlide(SourceWindow) = True Then
            iTableID = 79

            ' Multi-slides get codes only at UT1. Vinyl units there leave the code empty and end
            ' as "X".
            If SquareOut = WindowTypes.UT1 Then


                If bIsVinyl = False Then

                    If bIsCornerSection = True Then
                        ' The code is still empty here, so the result is exactly "MS-Corner".
                        sResultString = sResultString & "MS-Corner"
                    Else
                        sResultString = "MS1"
                    End If

                End If

            Else
                sResultString = "X"
            End If

        ElseIf CSSharedFunctions.CC_IsPivotDoor(SourceWindow) = True And CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow) = False Then
            iTableID = 79

            If SquareOut = WindowTypes.UT1 Then


                If bIsVinyl = False Then

                    sResultString = "PVT"

                End If

                If sResultString <> "X" And sResultString <> "" Then

                    If sResultString = "PVT" Then


                        ' Pivot doors gain "R" for a non-empty style other than full lite. Unlike
                        ' the folding-door branch, they have no "C" alternative for the excluded
                        ' model.
                        If sPanelStyle <> "Full Lite" And sPanelStyle <> "" And sModel <> "Craftsman" Then

                            sResultString = sResultString & "R"

                        End If

                        ' "-2P" uses the same table "105" style lookup and the same
                        ' series-and-extruded exclusion as the folding-door branch.
                        If sResultString = "PVTR" And CommonConstants.PK_LookupAttribute(SourceWindow, "105", sPanelStyle, "-", "-") = "True" And Not (SourceWindow.SeriesName = "Ultra Series" And sSashMaterial = "Extruded") Then
                            sResultString = sResultString & "-2P"
                        End If
                    End If
                End If
            Else
                sResultString = "X"
            End If


        ElseIf CSSharedFunctions.CC_IsLiftandSlide(SourceWindow) = True Then
            ' Lift-and-slide and tilt-slide doors are refused outright with table 79.
            iTableID = 79
            sResultString = "X"


        ElseIf CSSharedFunctions.CC_IsTiltSlideDoor(SourceWindow) = True Then
            iTableID = 79
            sResultString = "X"

        End If


        ' An empty result becomes "X" whenever a nonzero table is set. So the many sub-branches
        ' that assign nothing end as "X", while the fiberglass case that resets iTableID to 0
        ' keeps its empty code.
        If iTableID <> 0 And sResultString = "" Then sResultString = "X"
        ' The value is returned by assigning to the function name. iTableID has already been
        ' written through ByRef in the branch that matched.
        GetGroupName = sResultString

    End Function


#End Region
End Class
