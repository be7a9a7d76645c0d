' Turns a window's dimensions into rough-opening and box-size measures: an area divided by 144, or
' a sum of sides divided by 12 (all four sides, or the width plus both heights). Some members add
' the rough-opening offsets that the library returns for the parent windowset to the window's own
' width and height. Others read named values through CustomValue and use product checks (CC_
' helpers, model and call-width answers) to pick a formula. Each function returns Single, and
' every path that ends without a Return yields 0, so callers receive 0 when the window has no
' parent windowset or when no product case matches. oWindow must not be Nothing because its
' properties are read before any check.
Imports TormeVex
Imports ZALDETIA.Structures
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class CSSharedFunctions
    Inherits WeltaRia.VSAPKLibrary

#Region "Rough Opening Per Ft"

    ''' <summary>
    ''' Pads the width with the left and right offsets and the height with the top and bottom
    ''' offsets, multiplies them, and divides by 144 (12 × 12). With width 36, height 48 and zero
    ''' offsets this is 1728 / 144 = 12, which is then passed to MathHelpers.Round with 0.01.
    ''' </summary>
    Private Shared Function CalculateRoughOpeningSQFT(ByVal oWindow As WeltaRia.Window) As Single
        Dim oWindowset As WeltaRia.Windowset = Nothing
        ' The parent windowset is both the guard and the argument for the offset lookup; when it
        ' is Nothing the function ends without a Return and yields 0.
        If Not oWindow.ParentWindowset Is Nothing Then
            oWindowset = oWindow.ParentWindowset
        End If

        If Not oWindowset Is Nothing Then
            ' The offsets come from a library class function called by class and method name with
            ' the windowset and the RoughOpening tip-to-tip type; its result is used as
            ' OffsetSettings.
            Dim oOffsetSetting As OffsetSettings = oWindow.LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetTipToTipOffsets", oWindowset, WeltaRia.TipToTipTypes.RoughOpening)

            Dim fValue As Single = ((oWindow.Width + oOffsetSetting.LeftSideOffset + oOffsetSetting.RightSideOffset) * (oWindow.Height + oOffsetSetting.TopOffset + oOffsetSetting.BottomOffset) / 144)
            Return MathHelpers.Round(fValue, 0.01)

        End If
    End Function
    ''' <summary>
    ''' Returns the sum of the padded width and the padded height (one of each, not doubled), unlike
    ''' the per-foot members that double the sum and divide by 12. Example: 36 + 48 with zero
    ''' offsets gives 84.
    ''' </summary>
    Private Shared Function CalculateRoughOpeningUI(ByVal oWindow As WeltaRia.Window) As Single
        Dim oWindowset As WeltaRia.Windowset = Nothing
        If Not oWindow.ParentWindowset Is Nothing Then
            oWindowset = oWindow.ParentWindowset
        End If

        If Not oWindowset Is Nothing Then
            Dim oOffsetSetting As OffsetSettings = oWindow.LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetTipToTipOffsets", oWindowset, WeltaRia.TipToTipTypes.RoughOpening)
            Dim fValue As Single = (oWindow.Width + oOffsetSetting.LeftSideOffset + oOffsetSetting.RightSideOffset + oWindow.Height + oOffsetSetting.TopOffset + oOffsetSetting.BottomOffset)

            ' The precision argument here is 1, not the 0.01 used by the per-foot members.
            Return MathHelpers.Round(fValue, 1)
        End If
    End Function

    ''' <summary>
    ''' Computes the perimeter of the offset-padded opening divided by 12, without rounding.
    ''' Example: width 36, height 48, zero offsets gives (84 × 2) / 12 = 14.
    ''' </summary>
    Private Shared Function CalculateRoughOpeningPerFt4Sides(ByVal oWindow As WeltaRia.Window) As Single
        Dim oWindowset As WeltaRia.Windowset = Nothing
        If Not oWindow.ParentWindowset Is Nothing Then
            oWindowset = oWindow.ParentWindowset
        End If

        If Not oWindowset Is Nothing Then
            Dim oOffsetSetting As OffsetSettings = oWindow.LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetTipToTipOffsets", oWindowset, WeltaRia.TipToTipTypes.RoughOpening)
            Dim fValue As Single
            fValue = ((oWindow.Width + oOffsetSetting.LeftSideOffset + oOffsetSetting.RightSideOffset + oWindow.Height + oOffsetSetting.TopOffset + oOffsetSetting.BottomOffset) * 2 / 12)
            Return fValue
        End If
    End Function

    ''' <summary>
    ''' Computes the four-side value from the overall rough-opening width and height, which are read
    ''' by name through CustomValue instead of from the window's own size. Example: 72 and 60 give
    ''' (132 × 2) / 12 = 22. The result is not rounded.
    ''' </summary>
    Private Shared Function CalculateOverallRoughOpeningPerFt4Sides(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single
        Dim oWindowset As WeltaRia.Windowset = Nothing
        If Not oWindow.ParentWindowset Is Nothing Then
            oWindowset = oWindow.ParentWindowset
        End If

        If Not oWindowset Is Nothing Then

            Dim oParentWindow As WeltaRia.Window = oWindow
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop

            Dim Width As Single = CSSharedFunctions.CustomValue("GetOverallROWidth", oCommon, oWindow)
            Dim Height As Single = CSSharedFunctions.CustomValue("GetOverallROHeight", oCommon, oWindow)

            Dim fValue As Single = (Width + Height) * 2 / 12
            Return fValue


        End If
    End Function

    ''' <summary>
    ''' Same formula as the overall four-side value, but it reads the SMG overall width and height
    ''' names. It is 0 when there is no parent windowset.
    ''' </summary>
    Private Shared Function CalculateSMGOverallRoughOpeningPerFt4Sides(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single
        Dim oWindowset As WeltaRia.Windowset = Nothing
        If Not oWindow.ParentWindowset Is Nothing Then
            oWindowset = oWindow.ParentWindowset
        End If

        If Not oWindowset Is Nothing Then

            Dim oParentWindow As WeltaRia.Window = oWindow
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop

            Dim Width As Single = CSSharedFunctions.CustomValue("GetSMGOverallROWidth", oCommon, oWindow)
            Dim Height As Single = CSSharedFunctions.CustomValue("GetSMGOverallROHeight", oCommon, oWindow)

            Dim fValue As Single = (Width + Height) * 2 / 12
            Return fValue


        End If
    End Function

    ''' <summary>
    ''' Counts the width once and the padded height twice, so the sum covers three sides. Example:
    ''' width 36, height 48, zero offsets gives (36 + 96) / 12 = 11, and that value is then rounded
    ''' with 0.01.
    ''' </summary>
    Private Shared Function CalculateRoughOpeningPerFt3Sides(ByVal oWindow As WeltaRia.Window) As Single
        Dim oWindowset As WeltaRia.Windowset = Nothing
        If Not oWindow.ParentWindowset Is Nothing Then
            oWindowset = oWindow.ParentWindowset
        End If

        If Not oWindowset Is Nothing Then
            Dim oOffsetSetting As OffsetSettings = oWindow.LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetTipToTipOffsets", oWindowset, WeltaRia.TipToTipTypes.RoughOpening)
            Dim fValue As Single
            ' The parentheses around the height sum matter: the offsets are added before doubling,
            ' so the top and bottom offsets are counted twice as well.
            fValue = ((oWindow.Width + oOffsetSetting.LeftSideOffset + oOffsetSetting.RightSideOffset + (oWindow.Height + oOffsetSetting.TopOffset + oOffsetSetting.BottomOffset) * 2) / 12)
            fValue = MathHelpers.Round(fValue, 0.01)

            Return fValue

        End If
    End Function

    ''' <summary>
    ''' Three-side value from the overall rough-opening width and height read through CustomValue;
    ''' (Width + 2 × Height) / 12, unrounded.
    ''' </summary>
    Private Shared Function CalculateOverallRoughOpeningPerFt3Sides(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single
        Dim oWindowset As WeltaRia.Windowset = Nothing
        If Not oWindow.ParentWindowset Is Nothing Then
            oWindowset = oWindow.ParentWindowset
        End If


        If Not oWindowset Is Nothing Then
            Dim oParentWindow As WeltaRia.Window = oWindow
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop


            Dim Width As Single = CSSharedFunctions.CustomValue("GetOverallROWidth", oCommon, oWindow)
            Dim Height As Single = CSSharedFunctions.CustomValue("GetOverallROHeight", oCommon, oWindow)


            Dim fValue As Single = (Width + (Height * 2)) / 12
            Return fValue
        End If
    End Function

    ''' <summary>
    ''' Same three-side formula as the previous function, using the SMG overall width and height
    ''' names.
    ''' </summary>
    Private Shared Function CalculateSMGOverallRoughOpeningPerFt3Sides(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single
        Dim oWindowset As WeltaRia.Windowset = Nothing
        If Not oWindow.ParentWindowset Is Nothing Then
            oWindowset = oWindow.ParentWindowset
        End If


        If Not oWindowset Is Nothing Then
            Dim oParentWindow As WeltaRia.Window = oWindow
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop


            Dim Width As Single = CSSharedFunctions.CustomValue("GetSMGOverallROWidth", oCommon, oWindow)
            Dim Height As Single = CSSharedFunctions.CustomValue("GetSMGOverallROHeight", oCommon, oWindow)


            Dim fValue As Single = (Width + (Height * 2)) / 12
            Return fValue
        End If
    End Function

    ''' <summary>
    ''' Three-side value built from the next-largest box size. Two sliding-door cases change the
    ''' width and height before dividing by 12, and every branch rounds with 0.01 and 0.
    ''' </summary>
    Private Shared Function CalculateNextLargestBoxSizePerFt3Sides(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single
        Dim oWindowset As WeltaRia.Windowset = Nothing
        If Not oWindow.ParentWindowset Is Nothing Then
            oWindowset = oWindow.ParentWindowset
        End If

        If Not oWindowset Is Nothing Then
            Dim oParentWindow As WeltaRia.Window = oWindow
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop


            ' Defaults to a single panel when the layout question is absent, so the panel-based
            ' adjustments below stay finite.
            Dim dPanelsWide As Single = 1
            If Not oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing Then
                dPanelsWide = oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
            End If
            ' Defaults to two spaces when there is no answer, so the "6-6" comparison below fails
            ' when Call Width is unanswered.
            Dim strCallWidth As String = "  "
            Dim CallWidth As Dimension = oWindow.Dimensions.Item("Call Width")
            If Not CallWidth.CurrentAnswer Is Nothing Then
                strCallWidth = oWindow.Dimensions.Item("Call Width").CurrentAnswer.DisplayName
            End If

            Dim IsGAVPSlidingDoor As Boolean = CC_IsGAVPSlidingDoor(oWindow)
            Dim IsRemodHeight As Boolean = CC_IsRemodHeight(oWindow)

            Dim fHeight As Single
            Dim fValue As Single
            Dim SMGWidth As Single = CSSharedFunctions.CustomValue("GetNextLargestBSWidth", oCommon, oWindow)
            fHeight = CSSharedFunctions.CustomValue("GetNextLargestBSHeight", oCommon, oWindow)

            ' The remod-height case is tested first, so a sliding door that is both remod height
            ' and "6-6" takes this branch. Example: width 70, 2 panels, height 80 gives (70 + 1 +
            ' 165) / 12 ≈ 19.67.
            If IsGAVPSlidingDoor = True And IsRemodHeight = True Then
                fValue = (SMGWidth + (dPanelsWide * 0.5) + ((fHeight + 2.5) * 2)) / 12
                Return MathHelpers.Round(fValue, 0.01, 0)

            ElseIf IsGAVPSlidingDoor = True And strCallWidth = "6-6" Then
                ' Multiplication binds before the additions, so three units per panel are
                ' subtracted from the width and the height is doubled. Example: 70, 2 panels, 80
                ' gives (70 − 6 + 160) / 12 ≈ 18.67.
                fValue = (SMGWidth - (dPanelsWide * 3) + fHeight * 2) / 12
                Return MathHelpers.Round(fValue, 0.01, 0)
            Else
                ' Default case: width plus twice the height. For example, 70 and 80 give 230 / 12
                ' ≈ 19.17.
                fValue = (SMGWidth + fHeight * 2) / 12
                Return MathHelpers.Round(fValue, 0.01, 0)
            End If

        End If
    End Function

    ''' <summary>
    ''' Yields a nonzero value only for a non-vinyl double slider. In every other case Width and
    ''' Height stay 0 and the result is 0 (after rounding), not an early exit.
    ''' </summary>
    Private Shared Function CalculateSingleBoxPerFtSL(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single
        Dim oWindowset As WeltaRia.Windowset = Nothing
        If Not oWindow.ParentWindowset Is Nothing Then
            oWindowset = oWindow.ParentWindowset
        End If

        If Not oWindowset Is Nothing Then
            Dim oParentWindow As WeltaRia.Window = oWindow
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop

            Dim Vinyl As Boolean = CC_IsVinyl(oWindow)
            Dim Width As Single = 0
            Dim Height As Single = 0
            Dim fValue As Single

            Dim Double_Slider As Boolean = CC_IsDoubleSlider(oWindow)
            Dim NextLargestROWidth As Single = CSSharedFunctions.CustomValue("GetNextLargestROWidth", oCommon, oWindow)

            Dim NextLargestROHeight As Single = CSSharedFunctions.CustomValue("GetNextLargestROHeight", oCommon, oWindow)
            If Double_Slider = False Or Vinyl = True Then
                'do nothing
            Else
                If Vinyl = False And Double_Slider = True Then
                    ' Width is counted twice here. Example: a next-largest rough-opening width of
                    ' 36 gives (36 / 12) × 2 = 6.
                    Width = ((NextLargestROWidth / 12) * 2)
                    ' The height is rounded before dividing by 12 and again afterwards, and only
                    ' then doubled. Example: 48 → 4 → 8, so with the width above the total is 14.
                    Height = MathHelpers.Round(NextLargestROHeight, 1, 2) / 12
                    Height = MathHelpers.Round(Height, 0.01, 1) * 2
                End If
            End If

            fValue = Width + Height

            Return MathHelpers.Round(fValue, 0.01, 1)

        End If
    End Function

    ''' <summary>
    ''' Perimeter value for hung and slider products that are not vinyl. A window that fails the
    ''' DHProduct or vinyl test, or matches none of the three branches, falls through and returns 0.
    ''' </summary>
    Private Shared Function CalculateOverallROPerFtDH(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single
        Dim oWindowset As WeltaRia.Windowset = Nothing
        If Not oWindow.ParentWindowset Is Nothing Then
            oWindowset = oWindow.ParentWindowset
        End If

        If Not oWindowset Is Nothing Then
            Dim oParentWindow As WeltaRia.Window = oWindow
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop

            Dim Vinyl As Boolean = CC_IsVinyl(oWindow)
            Dim DHProduct As Boolean = CC_IsDHProduct(oWindow)
            Dim Double_Hung As Boolean = CC_IsDoubleHung(oWindow)
            Dim Single_Hung As Boolean = CC_IsSingleHung(oWindow)
            Dim Double_Slider As Boolean = CC_IsDoubleSlider(oWindow)
            Dim Triple_Slider As Boolean = CC_IsTripleSlider(oWindow)
            Dim Triple_Sliding As Boolean = CC_IsTripleSliding(oWindow)
            Dim Quad_Sliding As Boolean = CC_IsQuadSliding(oWindow)
            Dim DH_Stdio As Boolean = CC_IsDoubleSingleHungStudio(oWindow)
            Dim DH_Transom As Boolean = CC_IsDoubleSingleHungTransom(oWindow)
            Dim XjmbOffset As Boolean = CC_MultiWideXjmbPricing(oWindow)

            If DHProduct = False Or Vinyl = True Then
                'do nothing
            Else
                Dim NumberWide As Single = 1
                Dim NumberHigh As Single = 1
                Dim WindowListMultiWide As WindowList = CreateMultiWideWindowList(oWindow.ParentWindowset, oWindow)
                ' NumberWide starts at 1 and is handed to GetNumberWideHighFromWindowList together
                ' with the multi-wide list built for this windowset. Below it only scales the
                ' extra width added for the 26 and 30 call widths.
                GetNumberWideHighFromWindowList(WindowListMultiWide, NumberWide, NumberHigh)

                Dim OverallWidth As Single = CSSharedFunctions.CustomValue("GetOverallROWidth", oCommon, oWindow)
                Dim RoughOpeningWidth As Single = CSSharedFunctions.CustomValue("GetRoughOpeningWidth", oCommon, oWindow)
                Dim RoughOpeningHeight As Single = CSSharedFunctions.CustomValue("GetRoughOpeningHeight", oCommon, oWindow)
                Dim OverallBSHeight As Single = CSSharedFunctions.CustomValue("GetOverallBSHeight", oCommon, oWindow)
                Dim NewOPDW As Single = 0

                Dim strCallWidth As String = "  "
                Dim CallWidth As Dimension = oWindow.Dimensions.Item("Call Width")
                If Not CallWidth.CurrentAnswer Is Nothing Then
                    strCallWidth = oWindow.Dimensions.Item("Call Width").CurrentAnswer.DisplayName
                End If
                ' Only the call widths "26" and "30" on a non-vinyl double-hung or transom unit
                ' add two units per window across. For example, three wide adds 6 to the width.
                If (strCallWidth = "26" Or strCallWidth = "30") And ((Double_Hung Or DH_Transom) And Not Vinyl) Then
                    NewOPDW = NumberWide * 2
                End If

                ' The hung branches come before the slider branch. XjmbOffset picks the width: the
                ' overall rough-opening width when it is True, the single rough-opening width when
                ' it is False. Example: 72 + 0 + 60 gives (132 × 2) / 12 = 22.
                If Not Vinyl And (Double_Hung Or Single_Hung Or DH_Stdio Or DH_Transom) And XjmbOffset = True Then

                    Dim MWlight As Single = (OverallWidth + NewOPDW + RoughOpeningHeight) * 2 / 12
                    Return MWlight

                ElseIf Not Vinyl And (Double_Hung Or Single_Hung Or DH_Stdio Or DH_Transom) And XjmbOffset = False Then
                    Dim MWlight As Single = (RoughOpeningWidth + NewOPDW + RoughOpeningHeight) * 2 / 12
                    Return MWlight
                ElseIf Not Vinyl And (Double_Slider Or Triple_Slider Or Triple_Sliding Or Quad_Sliding) Then
                    ' Sliders use the overall box-size height plus a fixed 0.1875 with the overall
                    ' width. The sum is held in an Object and added with late binding before the
                    ' Single result is formed.
                    Dim Height As Object = OverallBSHeight + 0.1875

                    Dim DHlight As Single = ((OverallWidth + Height) * 2) / 12
                    Return DHlight
                End If

            End If

        End If
    End Function

    ''' <summary>
    ''' Next-largest perimeter for non-vinyl hung and slider products. The branch order decides the
    ''' formula, and the studio-same-size block runs only when none of the first three branches
    ''' returned.
    ''' </summary>
    Private Shared Function CalculateNextLargestROPerFtDH2(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single
        Dim oWindowset As WeltaRia.Windowset = Nothing
        If Not oWindow.ParentWindowset Is Nothing Then
            oWindowset = oWindow.ParentWindowset
        End If

        If Not oWindowset Is Nothing Then
            Dim oParentWindow As WeltaRia.Window = oWindow
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop

            Dim Vinyl As Boolean = CC_IsVinyl(oWindow)
            Dim DHProduct As Boolean = CC_IsDHProduct(oWindow)
            Dim Double_Hung As Boolean = CC_IsDoubleHung(oWindow)
            Dim Single_Hung As Boolean = CC_IsSingleHung(oWindow)
            Dim Double_Slider As Boolean = CC_IsDoubleSlider(oWindow)
            Dim Triple_Slider As Boolean = CC_IsTripleSlider(oWindow)
            Dim DH_Stdio As Boolean = CC_IsDoubleSingleHungStudio(oWindow)
            Dim DH_Transom As Boolean = CC_IsDoubleSingleHungTransom(oWindow)
            Dim DHStudioSameSizeAsDH As Boolean = CC_IsDHStudioSameSizeAsDH(oWindow)


            If DHProduct = False Or Vinyl = True Then
                'do nothing
            Else
                Dim NumberWide As Single = 1
                Dim NumberHigh As Single = 1
                Dim WindowListMultiWide As WindowList = CreateMultiWideWindowList(oWindow.ParentWindowset, oWindow)
                GetNumberWideHighFromWindowList(WindowListMultiWide, NumberWide, NumberHigh)

                Dim NextLargestROWidth As Single = CSSharedFunctions.CustomValue("GetNextLargestROWidth", oCommon, oWindow)
                Dim NextLargestROHeight As Single = CSSharedFunctions.CustomValue("GetNextLargestROHeight", oCommon, oWindow)
                Dim NextLargestSMGWidth As Single = CSSharedFunctions.CustomValue("GetNextLargestBSWidth", oCommon, oWindow)
                Dim NextLargestSMGHeight As Single = CSSharedFunctions.CustomValue("GetNextLargestBSHeight", oCommon, oWindow)
                Dim NewOPDWHT As Single = CSSharedFunctions.CustomValue("CalculateNextWidth", oCommon, oWindow)
                Dim NewOPDWSILL As Single = CSSharedFunctions.CustomValue("CalculateNextHeight", oCommon, oWindow)

                Dim FloSWidthPerPF As Single
                Dim FloSHeightPerPF As Single

                ' And binds tighter than Or, so this reads as (not vinyl and double hung) or
                ' single hung or double slider or triple slider. Vinyl units are already excluded
                ' by the outer test.
                If Not Vinyl = True And Double_Hung = True Or Single_Hung = True Or Double_Slider = True Or Triple_Slider = True Then
                    ' Adds 1/128 and 4/128 to the height (5/128 in all) and 1/128 to the width
                    ' multiplied by the number wide. Only the height is rounded, with 1 and 2,
                    ' before the sum is doubled and divided by 12.
                    Dim LightHeight As Object = (NextLargestSMGHeight + 1 / 128) + 4 / 128
                    Dim LightWidth As Object = (NextLargestSMGWidth * NumberWide) + 1 / 128
                    Dim DHlight As Single = (LightWidth + MathHelpers.Round(LightHeight, 1, 2)) * 2 / 12
                    Return DHlight
                ElseIf Not Vinyl And DH_Stdio Then
                    ' Division binds before addition, so the height gains 2.25 / 4 = 0.5625 before
                    ' the sum with the width is doubled and divided by 12.
                    Dim DH_Stdo As Single = ((NextLargestSMGWidth + (NextLargestSMGHeight + 2.25 / 4)) * 2) / 12
                    Return DH_Stdo
                ElseIf Not Vinyl = True And DH_Transom Then
                    ' Transom units use the next-largest rough-opening width and height instead of
                    ' the box-size values, and they round only the height.
                    Dim DHTMlight As Single = ((NextLargestROWidth + MathHelpers.Round(NextLargestROHeight, 1, 2)) * 2) / 12
                    Return DHTMlight
                End If
                ' Each side is converted and rounded on its own before doubling. Example: next
                ' width 35.8671875 + 1/128 + 1/8 = 36 → 3 → 6, and next height 59.4296875 + 1/128
                ' + 9/16 = 60 → 5 → 10, so the result is 16.
                If DHStudioSameSizeAsDH = True Then
                    FloSWidthPerPF = (((NewOPDWHT + 1 / 128) + (1 / 8)) / 12)
                    FloSWidthPerPF = MathHelpers.Round(FloSWidthPerPF, 0.01, 0)
                    FloSWidthPerPF = FloSWidthPerPF * 2
                    FloSHeightPerPF = (((NewOPDWSILL + 1 / 128) + (9 / 16)) / 12)
                    FloSHeightPerPF = MathHelpers.Round(FloSHeightPerPF, 0.01, 0)
                    FloSHeightPerPF = FloSHeightPerPF * 2
                    Dim DHStudio As Single = (FloSWidthPerPF + FloSHeightPerPF)
                    Return DHStudio
                End If

            End If
        End If
    End Function

    ''' <summary>
    ''' Perimeter from the rough-opening width and box-size height, only for double-hung units whose
    ''' Model back-end value is one of the three listed. Every other window returns 0, either by the
    ''' early exit or by falling past the final test.
    ''' </summary>
    Private Shared Function CalculateROPerFtMDH(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single
        Dim oWindowset As WeltaRia.Windowset = Nothing
        If Not oWindow.ParentWindowset Is Nothing Then
            oWindowset = oWindow.ParentWindowset
        End If

        If Not oWindowset Is Nothing Then
            Dim oParentWindow As WeltaRia.Window = oWindow
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop

            Dim Double_Hung As Boolean = CC_IsDoubleHung(oWindow)
            Dim strModel As String
            strModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)


            ' Exit Function leaves the return value at its default, so a double hung of another
            ' model yields 0.
            If Double_Hung = True And Not (strModel = "Magnum" Or strModel = "Old World Classic" Or strModel = "Majesta") Then
                Exit Function
            End If

            Dim Width As Single
            Dim Height As Single
            Dim fHeight As Object

            Width = CSSharedFunctions.CustomValue("GetRoughOpeningWidth", oCommon, oWindow)
            Height = CSSharedFunctions.CustomValue("GetBoxSizeHeight", oCommon, oWindow)

            If Double_Hung = True And (strModel = "Magnum" Or strModel = "Old World Classic" Or strModel = "Majesta") Then
                ' Adds a fixed 7/16 to the height before the perimeter. Example: width 36 and
                ' height 47.5625 give 36 + 48 = 84, then 84 × 2 / 12 = 14, rounded with 0.01 and
                ' 0.
                fHeight = Height + 7 / 16
                Dim Dhung As Single = ((Width + fHeight) * 2) / 12
                Return MathHelpers.Round(Dhung, 0.01, 0)
            End If

        End If
    End Function

    ''' <summary>
    ''' Next-largest version of the previous function. It uses the next-largest rough-opening width
    ''' and next-largest box-size height, returns 0 for the same excluded cases, and rounds the
    ''' width and the padded height (with 1 and 2) before the perimeter.
    ''' </summary>
    Private Shared Function CalculateNextLargestROPerFtMDH(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single
        Dim oWindowset As WeltaRia.Windowset = Nothing
        If Not oWindow.ParentWindowset Is Nothing Then
            oWindowset = oWindow.ParentWindowset
        End If

        If Not oWindowset Is Nothing Then
            Dim oParentWindow As WeltaRia.Window = oWindow
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop

            Dim Double_Hung As Boolean = CC_IsDoubleHung(oWindow)
            Dim strModel As String
            strModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)


            If Double_Hung = True And Not (strModel = "Magnum" Or strModel = "Old World Classic" Or strModel = "Majesta") Then
                Exit Function
            End If

            Dim Width As Single
            Dim Height As Single
            Dim fWidth As Object
            Dim fHeight As Object

            Width = CSSharedFunctions.CustomValue("GetNextLargestROWidth", oCommon, oWindow)
            Height = CSSharedFunctions.CustomValue("GetNextLargestBSHeight", oCommon, oWindow)

            If Double_Hung = True And (strModel = "Magnum" Or strModel = "Old World Classic" Or strModel = "Majesta") Then
                fWidth = MathHelpers.Round(Width, 1, 2)
                ' The 7/16 is added before rounding, so the rounding acts on the padded height
                ' rather than on the raw box height.
                fHeight = Height + 7 / 16
                fHeight = MathHelpers.Round(fHeight, 1, 2)
                Dim Dhung As Single = ((fWidth + fHeight) * 2) / 12
                Return MathHelpers.Round(Dhung, 0.01, 0)

            End If
        End If

    End Function


#End Region

#Region "Box Size Per Ft"

    ''' <summary>
    ''' Plain perimeter of the window's own width and height, with no offsets. For example, 36 and
    ''' 48 give 168 / 12 = 14.
    ''' </summary>
    Private Shared Function CalculateBoxSizePerFt(ByVal oWindow As WeltaRia.Window) As Single
        Dim oWindowset As WeltaRia.Windowset = Nothing
        If Not oWindow.ParentWindowset Is Nothing Then
            oWindowset = oWindow.ParentWindowset
        End If

        If Not oWindowset Is Nothing Then
            Dim fValue As Single = (oWindow.Width + oWindow.Height) * 2 / 12
            Return MathHelpers.Round(fValue, 0.01)

        End If
    End Function

    ''' <summary>
    ''' Three-side variant of the window's own size: width once and height twice, divided by 12.
    ''' </summary>
    Private Shared Function CalculateBoxSizePerFt3Sides(ByVal oWindow As WeltaRia.Window) As Single
        Dim oWindowset As WeltaRia.Windowset = Nothing
        If Not oWindow.ParentWindowset Is Nothing Then
            oWindowset = oWindow.ParentWindowset
        End If

        If Not oWindowset Is Nothing Then
            Dim fValue As Single = (oWindow.Width + (oWindow.Height * 2)) / 12
            Return MathHelpers.Round(fValue, 0.01)
        End If
    End Function

    ''' <summary>
    ''' Unlike the members above, this one has no parent-windowset check, so it always computes the
    ''' value from the overall box-size width and height read through CustomValue.
    ''' </summary>
    Private Shared Function CalculateOverallBoxSizePerFt(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single
        Dim oParentWindow As WeltaRia.Window
        Dim fValue As Single = 0

        Dim Width As Single
        Dim Height As Single
        Dim NumberWide As Single = 1
        Dim NumberHigh As Single = 1
        oParentWindow = oWindow
        Do Until oParentWindow.ParentWindow Is Nothing
            oParentWindow = oParentWindow.ParentWindow
        Loop

        ' The multi-wide list is built from oWindow.ParentWindowset directly, so a window without
        ' a windowset reaches CreateMultiWideWindowList with Nothing.
        Dim WindowListMultiWide As WindowList = CreateMultiWideWindowList(oWindow.ParentWindowset, oWindow)
        GetNumberWideHighFromWindowList(WindowListMultiWide, NumberWide, NumberHigh)

        Width = CSSharedFunctions.CustomValue("GetOverallBSWidth", oCommon, oWindow)
        Height = CSSharedFunctions.CustomValue("GetOverallBSHeight", oCommon, oWindow)
        fValue = (Width + Height) * 2 / 12
        fValue = MathHelpers.Round(fValue, 0.01)
        Return fValue
    End Function

    ''' <summary>
    ''' Perimeter from the SMG overall box-size width and height, rounded with 0.01; it needs no
    ''' window tree or windowset lookup of its own.
    ''' </summary>
    Private Shared Function CalculateSMGOverallBoxSizePerFt(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single
        Dim fValue As Single = 0

        Dim Width As Single
        Dim Height As Single

        Width = CSSharedFunctions.CustomValue("GetSMGOverallBSWidth", oCommon, oWindow)
        Height = CSSharedFunctions.CustomValue("GetSMGOverallBSHeight", oCommon, oWindow)

        fValue = (Width + Height) * 2 / 12
        fValue = MathHelpers.Round(fValue, 0.01)
        Return fValue
    End Function

    ''' <summary>
    ''' Builds the multi-wide window list and lets GetTotalWindowListWidthHeight fill TotalWidth and
    ''' TotalHeight, both starting at 0. The perimeter is taken from those totals, so an empty
    ''' result gives 0.
    ''' </summary>
    Private Shared Function CalculateOverallMultiWideBoxSizePerFt(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single

        Dim fValue As Single = 0

        Dim WindowListMultiWide As WindowList = CreateMultiWideWindowList(oWindow.ParentWindowset, oWindow)
        Dim TotalWidth As Single = 0
        Dim TotalHeight As Single = 0
        GetTotalWindowListWidthHeight(WindowListMultiWide, TotalWidth, TotalHeight)
        fValue = (TotalWidth + TotalHeight) * 2 / 12
        fValue = MathHelpers.Round(fValue, 0.01)
        Return fValue
    End Function

    ''' <summary>
    ''' Perimeter from the next-largest box size, with a casement override. The general value is
    ''' computed first and is kept for every window except a casement whose width is exactly 28.
    ''' </summary>
    Private Shared Function CalculateNextLargestBSPerFt(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single
        Dim oParentWindow As WeltaRia.Window
        Dim fValue As Single = 0

        Dim Width As Single
        Dim Height As Single
        Dim NumberWide As Single = 1
        Dim NumberHigh As Single = 1

        oParentWindow = oWindow
        Do Until oParentWindow.ParentWindow Is Nothing
            oParentWindow = oParentWindow.ParentWindow
        Loop

        Dim bCasement As Boolean = CC_IsCasement(oWindow)

        Width = CSSharedFunctions.CustomValue("GetNextLargestBSWidth", oCommon, oWindow)
        Height = CSSharedFunctions.CustomValue("GetNextLargestBSHeight", oCommon, oWindow)


        Dim WindowListMultiWide As WindowList = CreateMultiWideWindowList(oWindow.ParentWindowset, oWindow)
        GetNumberWideHighFromWindowList(WindowListMultiWide, NumberWide, NumberHigh)

        fValue = (Width + Height) * 2 / 12
        fValue = MathHelpers.Round(fValue, 0.01)

        'a casement with a width of 28
        If bCasement = True And Width = 28 Then

            ' Multiplies the width by the number wide and removes four units per window. Example:
            ' two wide, height 48 gives (56 − 8 + 48) × 2 / 12 = 16.
            fValue = (((Width * NumberWide) - (4 * NumberWide) + Height)) * 2 / 12
            fValue = MathHelpers.Round(fValue, 0.01)

        End If

        Return fValue

    End Function

#End Region


End Class
