' Works out box-size lengths per foot and areas in square feet for a window, plus lock counts and
' per-sash operation tallies for the custom questions. Inputs are the window's own width and
' height, the first glass sub-assembly, counts across and up from a multi-wide list, and answers
' read back from the question system. Type tests come from the CC_Is helpers, and each formula
' divides inches by 12 or 144. The methods share no state and depend on no call order. Most return
' the Single default 0 when the parent windowset is missing or the window type does not apply.
Imports System.Data.SqlClient
Imports WeltaRia.VSACommonLibrary
Imports TormeVex
Imports System.Windows.Forms
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary
#Region "Calculation Notes and CustomBSs"

    ''' <summary>
    ''' Returns the perimeter in feet of the next largest box size. The formula is picked by window
    ''' type, and quantities across and up scale the width and height only in some branches.
    ''' </summary>
    Private Shared Function CalculateNextLargestOverallBSPerFt(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        'get the next largest overall BS per ft
        Dim bIsCasement As Boolean
        Dim bIsAwning As Boolean
        Dim bIsCasementAwningTransom As Boolean
        Dim bIsDoubleHung As Boolean
        Dim bIsSingleHung As Boolean
        Dim oTopWindow As Window
        Dim oWindowList As WindowList
        Dim fltCalcNextLargestOverallBSPerFt As Single = 0
        Dim fltTheNextLargestOverallBSHeight As Single
        Dim fltTheNextLargestOverallBSWidth As Single
        ' Both quantities start at 1, so a single unit contributes its width and height once if
        ' the counts are not raised from the window list.
        Dim fltQtyWide As Single = 1
        Dim fltQtyHigh As Single = 1


        oTopWindow = oWindow
        Do While Not oTopWindow.ParentWindow Is Nothing 'get to the top window in the tree
            oTopWindow = DirectCast(oTopWindow.ParentWindow, Window)
        Loop

        bIsCasement = CC_IsCasement(oWindow)
        bIsAwning = CC_IsAwning(oWindow)
        bIsCasementAwningTransom = CC_IsCasementAwningTransom(oWindow)
        bIsDoubleHung = CC_IsDoubleHung(oWindow)
        bIsSingleHung = CC_IsSingleHung(oWindow)


        ' Builds the list of units sitting side by side in the same windowset, which is then used
        ' to derive how many units are stacked across and up.
        oWindowList = CreateMultiWideWindowList(DirectCast(oWindow.ParentWindowset, Windowset), oWindow)
        GetNumberWideHighFromWindowList(oWindowList, fltQtyWide, fltQtyHigh)
        ' The next largest width and height come from named custom-value routines. They are in
        ' inches, as the division by 12 below shows.
        fltTheNextLargestOverallBSWidth = CustomValue("GetNextLargestBSWidth", oCommon, oWindow)
        fltTheNextLargestOverallBSHeight = CustomValue("GetNextLargestBSHeight", oCommon, oWindow)


        ' Branch order matters here. Casements use this general formula unless their width is
        ' exactly 28. Awnings and casement awning transoms always use it.
        If (bIsCasement = "True" And fltTheNextLargestOverallBSWidth <> 28) Or (bIsAwning = "True") Or (bIsCasementAwningTransom = "True") Then
            ' Perimeter is twice the sum of the scaled width and height, converted to feet.
            ' Example: width 30 across 2, height 40 up 1 gives (60 + 40) * 2 / 12 = 16.666…, which
            ' rounds to 16.67.
            fltCalcNextLargestOverallBSPerFt = ((fltTheNextLargestOverallBSWidth * fltQtyWide) + (fltTheNextLargestOverallBSHeight * fltQtyHigh)) * 2 / 12 'divide by 12 to get per foot
            fltCalcNextLargestOverallBSPerFt = MathHelpers.Round(fltCalcNextLargestOverallBSPerFt, 0.01, GeneralMath.RoundDirection.Nearest) 'round to two decimal points
        ElseIf (bIsCasement = "True" And fltTheNextLargestOverallBSWidth = 28) Then
            ' For a 28 wide casement, 4 is taken off per unit across, and the height is not scaled
            ' by the count up. Example: 1 across, height 50 gives (28 - 4 + 50) * 2 / 12 =
            ' 12.333…, which rounds to 12.33.
            fltCalcNextLargestOverallBSPerFt = ((fltTheNextLargestOverallBSWidth * fltQtyWide - (4 * fltQtyWide) + (fltTheNextLargestOverallBSHeight))) * 2 / 12 'divide by 12 to get per foot, the minus part is to show the second decimal is 17 like the dimensions grid, for '(any)CASE' windows
            fltCalcNextLargestOverallBSPerFt = MathHelpers.Round(fltCalcNextLargestOverallBSPerFt, 0.01, GeneralMath.RoundDirection.Nearest) 'round to two decimal points
        ElseIf (bIsDoubleHung = "True") Or (bIsSingleHung = "True") Then
            ' Hung windows round the height to the nearest whole number first and ignore the count
            ' up. Example: width 32 across 1, height 47.6 becomes 48, giving (32 + 48) * 2 / 12 =
            ' 13.33.
            fltCalcNextLargestOverallBSPerFt = ((fltTheNextLargestOverallBSWidth * fltQtyWide) + (MathHelpers.Round(fltTheNextLargestOverallBSHeight, 1, GeneralMath.RoundDirection.Nearest))) * 2 / 12 'round the next largest overall BS height for Double Hung windows
            fltCalcNextLargestOverallBSPerFt = MathHelpers.Round(fltCalcNextLargestOverallBSPerFt, 0.01, GeneralMath.RoundDirection.Nearest) 'round to two decimal points
        Else
            ' Any other type ignores both quantities. Example: 24 by 36 gives (24 + 36) * 2 / 12 =
            ' 10.
            fltCalcNextLargestOverallBSPerFt = (fltTheNextLargestOverallBSWidth + fltTheNextLargestOverallBSHeight) * 2 / 12 'divide by 12 to get per foot
            fltCalcNextLargestOverallBSPerFt = MathHelpers.Round(fltCalcNextLargestOverallBSPerFt, 0.01, GeneralMath.RoundDirection.Nearest) 'round to two decimal points
        End If
        Return fltCalcNextLargestOverallBSPerFt
    End Function
   ''' <summary>
   ''' Returns the sash kit box perimeter in feet. The window's own width is grown by 2.125 and its
   ''' height by 3.1875 before the perimeter is taken. It returns 0 when the window has no parent
   ''' windowset.
   ''' </summary>
   Private Shared Function CalculateMDHSashKitBoxSizePerFt(ByVal oWindow As Window) As Single
        Dim fltCalcMDHSashKitBoxSizePerFt As Single
        Dim oWindowset As Windowset = Nothing
        If Not oWindow.ParentWindowset Is Nothing Then
            oWindowset = DirectCast(oWindow.ParentWindowset, Windowset)
        End If


        If Not oWindowset Is Nothing Then
            ' Example: a 30 by 40 window gives (32.125 + 43.1875) * 2 / 12 = 12.552…, which rounds
            ' to 12.55.
            fltCalcMDHSashKitBoxSizePerFt = (((oWindow.Width + 2.125) + (oWindow.Height + 3.1875)) * 2) / 12
            fltCalcMDHSashKitBoxSizePerFt = MathHelpers.Round(fltCalcMDHSashKitBoxSizePerFt, 0.01, GeneralMath.RoundDirection.Nearest) 'round to two decimal points
        End If

        Return fltCalcMDHSashKitBoxSizePerFt
    End Function
   ''' <summary>
   ''' Returns the sash kit box area in square feet, using the same 2.125 and 3.1875 allowances as
   ''' the perimeter version. It returns 0 without a parent windowset.
   ''' </summary>
   Private Shared Function CalculateMDHSashKitBoxSizeSqFt(ByVal oWindow As Window) As Single
        Dim fltCalcMDHSashKitBoxSizeSqFt As Single
        Dim oWindowset As Windowset = Nothing
        If Not oWindow.ParentWindowset Is Nothing Then
            oWindowset = DirectCast(oWindow.ParentWindowset, Windowset)
        End If


        If Not oWindowset Is Nothing Then
            ' Dividing by 144 turns square inches into square feet. Example: 30 by 40 gives 32.125
            ' * 43.1875 = 1387.40, and 1387.40 / 144 = 9.63.
            fltCalcMDHSashKitBoxSizeSqFt = (((oWindow.Width + 2.125)) * (oWindow.Height + 3.1875)) / 144
            fltCalcMDHSashKitBoxSizeSqFt = MathHelpers.Round(fltCalcMDHSashKitBoxSizeSqFt, 0.01, GeneralMath.RoundDirection.Nearest) 'round to two decimal points
        End If

        Return fltCalcMDHSashKitBoxSizeSqFt
    End Function
#End Region
#Region "Calculation Notes"
    ''' <summary>
    ''' Returns the plain window area in square feet from the window's own width and height, or 0
    ''' when there is no parent windowset. Example: 36 by 48 gives 1728 / 144 = 12.
    ''' </summary>
    Private Shared Function CalculateBoxSizeSqFt(ByVal oWindow As Window) As Single
        Dim fltCalcBoxSizeSqFt As Single
        Dim oWindowset As Windowset = Nothing
        If Not oWindow.ParentWindowset Is Nothing Then
            oWindowset = DirectCast(oWindow.ParentWindowset, Windowset)
        End If

        If Not oWindowset Is Nothing Then
            fltCalcBoxSizeSqFt = (oWindow.Width * oWindow.Height) / 144
            fltCalcBoxSizeSqFt = MathHelpers.Round(fltCalcBoxSizeSqFt, 0.01, GeneralMath.RoundDirection.Nearest) 'round to two decimal points to match B/S Ft field
        End If

        Return fltCalcBoxSizeSqFt
    End Function

    ''' <summary>
    ''' Returns a box area in square feet built from the first glass sub-assembly, with 2.5 added to
    ''' its width and 6.8125 to its height. Vinyl units that are not triple sliders get 0 straight
    ''' away.
    ''' </summary>
    Private Shared Function CalculateBoxSizeFlkrSqFt(ByVal oWindow As Window) As Single
        Dim fltCalcBoxSizeFlkrSqFt As Single
        Dim oWindowset As Windowset = Nothing
        Dim bIsVinyl As Boolean
        Dim bIsTripleSlider As Boolean
        Dim oTopWindow As Window

        oTopWindow = oWindow
        Do While Not oTopWindow.ParentWindow Is Nothing     'get to the top Window in the tree 
            oTopWindow = DirectCast(oTopWindow.ParentWindow, Window)
        Loop


        bIsVinyl = CC_IsVinyl(oWindow)
        bIsTripleSlider = CC_IsTripleSlider(oWindow)
        ' A triple slider passes even when it is vinyl. A non-vinyl unit of any type also passes.
        If bIsTripleSlider = False And bIsVinyl = True Then     'If Res then skip
            Return fltCalcBoxSizeFlkrSqFt
        Else
            If Not oWindow.ParentWindowset Is Nothing Then
                oWindowset = DirectCast(oWindow.ParentWindowset, Windowset)
            End If

            If Not oWindowset Is Nothing Then
                Dim oGlassSubAssemblyList As WindowList
                ' These starting values are kept only when the window has no glass sub-assemblies.
                ' In that case they feed the formula below unchanged.
                Dim fltTheNextLargestOverallBSWidth As Single = 9999999
                Dim fltTheNextLargestOverallBSHeight As Single = 9999999
                ' Only the first entry of the list is read. Its width and height stand for the
                ' whole window.
                oGlassSubAssemblyList = GetGlassSubAssemblies(oWindow)
                If oGlassSubAssemblyList.Count > 0 Then
                    fltTheNextLargestOverallBSWidth = oGlassSubAssemblyList(0).Width
                    fltTheNextLargestOverallBSHeight = oGlassSubAssemblyList(0).Height
                End If


                ' Example: glass 30 by 20 gives 32.5 * 26.8125 = 871.41, and 871.41 / 144 rounds
                ' to 6.05.
                fltCalcBoxSizeFlkrSqFt = ((fltTheNextLargestOverallBSWidth + 2.5) * (fltTheNextLargestOverallBSHeight + 6.8125)) / 144
                fltCalcBoxSizeFlkrSqFt = MathHelpers.Round(fltCalcBoxSizeFlkrSqFt, 0.01, GeneralMath.RoundDirection.Nearest) 'round to two decimal points to match B/S Ft field
            End If

            Return fltCalcBoxSizeFlkrSqFt
        End If
    End Function

    ''' <summary>
    ''' Returns the window width in feet, or 0 without a parent windowset. Example: 30 / 12 = 2.5.
    ''' </summary>
    Private Shared Function CalculateBoxSizeWidthPerFt(ByVal oWindow As Window) As Single
        Dim fltCalcBoxSizeWidthPerFt As Single
        Dim oWindowset As Windowset = Nothing
        If Not oWindow.ParentWindowset Is Nothing Then
            oWindowset = DirectCast(oWindow.ParentWindowset, Windowset)
        End If

        If Not oWindowset Is Nothing Then
            fltCalcBoxSizeWidthPerFt = oWindow.Width / 12
            fltCalcBoxSizeWidthPerFt = MathHelpers.Round(fltCalcBoxSizeWidthPerFt, 0.01, GeneralMath.RoundDirection.Nearest) 'round to two decimal points
        End If

        Return fltCalcBoxSizeWidthPerFt
    End Function

    ''' <summary>
    ''' Returns the window height in feet, or 0 without a parent windowset. Example: 40 / 12 =
    ''' 3.333…, which rounds to 3.33.
    ''' </summary>
    Private Shared Function CalculateBoxSizeHeightPerFt(ByVal oWindow As Window) As Single
        Dim fltCalcBoxSizeHeightPerFt As Single
        Dim oWindowset As Windowset = Nothing
        If Not oWindow.ParentWindowset Is Nothing Then
            oWindowset = DirectCast(oWindow.ParentWindowset, Windowset)
        End If


        If Not oWindowset Is Nothing Then
            fltCalcBoxSizeHeightPerFt = oWindow.Height / 12
            fltCalcBoxSizeHeightPerFt = MathHelpers.Round(fltCalcBoxSizeHeightPerFt, 0.01, GeneralMath.RoundDirection.Nearest) 'round to two decimal points
        End If

        Return fltCalcBoxSizeHeightPerFt
    End Function

    ''' <summary>
    ''' Returns the top sash box area in square feet from the first glass sub-assembly, adding 5.5
    ''' to its width and 4.21875 to its height. It returns 0 when there is no parent windowset.
    ''' </summary>
    Private Shared Function CalculateSquareFootBoxsizeTopSash(ByVal oWindow As Window) As Single

        Dim oTopWindow As Window
        oTopWindow = oWindow
        Do While Not oTopWindow.ParentWindow Is Nothing 'get to the top window in the tree
            oTopWindow = DirectCast(oTopWindow.ParentWindow, Window)
        Loop

        Dim oWindowset As Windowset = Nothing
        If Not oWindow.ParentWindowset Is Nothing Then
            oWindowset = DirectCast(oWindow.ParentWindowset, Windowset)
        End If

        Dim fltCalcSquareFootBoxsizeTopSash As Single
        If Not oWindowset Is Nothing Then
            Dim oGlassSubAssemblyList As WindowList
            ' As in the other glass-based area, these values remain only when the glass
            ' sub-assembly list is empty.
            Dim fltTheNextLargestOverallBSWidth As Single = 9999999
            Dim fltTheNextLargestOverallBSHeight As Single = 9999999
            oGlassSubAssemblyList = GetGlassSubAssemblies(oWindow)
            If oGlassSubAssemblyList.Count > 0 Then
                fltTheNextLargestOverallBSWidth = oGlassSubAssemblyList(0).Width
                fltTheNextLargestOverallBSHeight = oGlassSubAssemblyList(0).Height
            End If


            ' Example: glass 30 by 20 gives 35.5 * 24.21875 = 859.77, and 859.77 / 144 = 5.9706,
            ' which rounds to 5.97.
            fltCalcSquareFootBoxsizeTopSash = ((fltTheNextLargestOverallBSWidth + 5.5) * (fltTheNextLargestOverallBSHeight + 4.21875)) / 144 'formula for Slab Box Size

            fltCalcSquareFootBoxsizeTopSash = MathHelpers.Round(fltCalcSquareFootBoxsizeTopSash, 0.01, GeneralMath.RoundDirection.Nearest) 'round to two decimal points
        End If

        Return fltCalcSquareFootBoxsizeTopSash
    End Function

#End Region
#Region "CustomQuestions"
    ''' <summary>
    ''' Returns how many locks a window needs. The rules depend on window type, on the model answer
    ''' and on glass or overall size. Vinyl units and types outside the hung, pocket, sash kit,
    ''' slider and sliding families get 0.
    ''' </summary>
    Private Shared Function NumberOfLocks(ByVal oWindow As Window) As Single
        Dim bIsDoubleHung As Boolean
        Dim bIsDoubleHungBay As Boolean
        Dim bIsSingleHung As Boolean
        Dim bIsSingleHungBay As Boolean
        Dim bIsPocketWindow As Boolean
        Dim bIsSashKit As Boolean
        Dim bIsDoubleSlider As Boolean
        Dim bIsTripleSlider As Boolean
        Dim bIsVinyl As Boolean
        Dim bIsRemodSize As Boolean
        Dim bIsSingleSliding As Boolean
        Dim bIsDoubleSliding As Boolean
        Dim bIsTripleSliding As Boolean
        Dim bIsQuadSliding As Boolean

        Dim oGlassSubAssemblyList As WindowList
        Dim oTopWindow As Window
        Dim sUnitPerformance As String
        Dim sDefaultBrand As String
        Dim sFieldValue As String
        Dim fltAmountCheckRailLocks As Single
        ' Starts at 1, so any branch that sets nothing under its thresholds leaves one lock.
        Dim fltNumberOfLocks As Single = 1
        Dim fltWidth As Single
        Dim fltHeight As Single


        oTopWindow = oWindow
        Do While Not oTopWindow.ParentWindow Is Nothing 'get to the top Window in the Window tree
            oTopWindow = DirectCast(oTopWindow.ParentWindow, Window)
        Loop
        bIsDoubleHung = CC_IsDoubleHung(oWindow)
        bIsDoubleHungBay = CC_IsDoubleHungBay(oWindow)
        bIsSingleHung = CC_IsSingleHung(oWindow)
        bIsSingleHungBay = CC_IsSingleHungBay(oWindow)
        bIsPocketWindow = CC_IsPocketWindow(oWindow)
        bIsSashKit = CC_IsSashKit(oWindow)
        bIsDoubleSlider = CC_IsDoubleSlider(oWindow)
        bIsTripleSlider = CC_IsTripleSlider(oWindow)
        bIsVinyl = CC_IsVinyl(oWindow)
        bIsRemodSize = CC_IsRemodSize(oWindow)
        bIsSingleSliding = CC_IsSingleSliding(oWindow)
        bIsDoubleSliding = CC_IsDoubleSliding(oWindow)
        bIsTripleSliding = CC_IsTripleSliding(oWindow)
        bIsQuadSliding = CC_IsQuadSliding(oWindow)


        ' All three answers are read up front. Only the check-rail-lock answer is converted to a
        ' number.
        sUnitPerformance = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
        sDefaultBrand = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        sFieldValue = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Amount of Check Rail Locks", True, "")
        'initialize variables that hold the question values
        fltAmountCheckRailLocks = 0
        ' A blank or non-numeric check-rail-lock answer leaves that value at 0.
        If IsNumeric(sFieldValue) Then
            fltAmountCheckRailLocks = CSng(sFieldValue)
        End If

        If bIsVinyl Then 'If Res Then Exit Function
            Return 0
        End If

        ' Leaving here returns the Single default 0 for any window that matches none of the listed
        ' types.
        If bIsDoubleHung <> True And bIsDoubleHungBay <> True And bIsSingleHung <> True And bIsSingleHungBay <> True And bIsPocketWindow <> True And bIsSashKit <> True And bIsDoubleSlider <> True And bIsTripleSlider <> True And bIsSingleSliding <> True And bIsDoubleSliding <> True And bIsTripleSliding <> True And bIsQuadSliding <> True Then Exit Function


        oGlassSubAssemblyList = GetGlassSubAssemblies(oWindow)
        ' The first glass sub-assembly's width and height drive the hung and slider rules below.
        ' If the list is empty, both stay at 0.
        If oGlassSubAssemblyList.Count > 0 Then
            fltWidth = oGlassSubAssemblyList(0).Width
            fltHeight = oGlassSubAssemblyList(0).Height
        End If


        ' Models equal to either of the two listed values skip every rule and get exactly one lock
        ' in the final Else. All other models go through the type rules, which are tried in order,
        ' so a hung or sash kit window never reaches the pocket or slider rules.
        If sDefaultBrand <> "Sterling" And sDefaultBrand <> "XL Sterling" Then
            ' Hung and sash kit windows whose model is none of the named values use the glass
            ' width. Example: a width from 36 up to but not including 48 gives 2, 48 or more gives
            ' 3, and narrower glass stays at 1.
            If (bIsDoubleHung = True Or bIsDoubleHungBay = True Or bIsSingleHung = True Or bIsSingleHungBay = True Or bIsSashKit = True) And sDefaultBrand <> "Magnum" And sDefaultBrand <> "Old World Classic" Then
                If fltWidth >= 36 And fltWidth < 48 Then
                    fltNumberOfLocks = 2
                ElseIf fltWidth >= 48 Then
                    fltNumberOfLocks = 3
                End If
                If sUnitPerformance = "High Performance" Or sUnitPerformance = "High Performance - Not Rated" And fltWidth > 14 Then
                    fltNumberOfLocks = fltNumberOfLocks + 1
                End If
                ' A count still at 1 is swapped for the check-rail-lock answer. Example: glass
                ' width 30 with an answer of "2" returns 2, and with no answer returns 0.
                If fltNumberOfLocks = 1 Then
                    fltNumberOfLocks = fltAmountCheckRailLocks
                End If
            ElseIf (bIsDoubleHung = True Or bIsDoubleHungBay = True Or bIsSingleHung = True Or bIsSingleHungBay = True Or bIsSashKit = True) And sDefaultBrand = "Magnum" Then 'Magnum window calculations
                If bIsSashKit = True Then
                    ' Example for a sash kit: width 40 is above 31.999 and at most 51.999, so it
                    ' gets 2 locks.
                    If oWindow.Width <= 31.999 Then
                        fltNumberOfLocks = 1
                    ElseIf oWindow.Width > 31.999 And oWindow.Width <= 51.999 Then
                        fltNumberOfLocks = 2
                    ElseIf oWindow.Width > 51.999 Then
                        fltNumberOfLocks = 3
                    End If
                Else 'end DH Stamdard size SashKit
                    ' Example for a standard unit: width 60 is above 58.1249, so it gets 3 locks.
                    If oWindow.Width <= 34.1249 Then
                        fltNumberOfLocks = 1
                    ElseIf oWindow.Width > 34.1249 And oWindow.Width <= 58.1249 Then
                        fltNumberOfLocks = 2
                    ElseIf oWindow.Width > 58.1249 Then
                        fltNumberOfLocks = 3
                    End If
                End If 'end Standard Size
            ElseIf (bIsDoubleHung = True Or bIsDoubleHungBay = True Or bIsSingleHung = True Or bIsSingleHungBay = True Or bIsSashKit = True) And sDefaultBrand = "Old World Classic" Then 'Old World Classic window calculations
                If bIsSashKit = True Then
                    If oWindow.Width <= 23.125 Then
                        fltNumberOfLocks = 1
                    ElseIf oWindow.Width > 23.125 Then
                        fltNumberOfLocks = 2
                    End If
                Else 'end DH OWC Stamdard size SashKit
                    If oWindow.Width <= 30.125 Then
                        fltNumberOfLocks = 1
                    ElseIf oWindow.Width > 30.125 Then
                        fltNumberOfLocks = 2
                    End If
                End If 'end OWC Standard Size
            ElseIf bIsPocketWindow = True Then 'Pocket window calculations
                If oWindow.Width <= 41.4375 Then
                    fltNumberOfLocks = 1
                ElseIf oWindow.Width > 41.4375 Then
                    fltNumberOfLocks = 2
                End If
            ElseIf bIsDoubleSlider = True Or bIsTripleSlider = True Then
                If fltHeight > 32 Then
                    If fltHeight <= 48 Or bIsRemodSize Then
                        fltNumberOfLocks = 2
                    ElseIf fltHeight > 48 Then
                        fltNumberOfLocks = 3
                    End If
                End If
                If sUnitPerformance = "High Performance" Or sUnitPerformance = "High Performance - Not Rated" And fltHeight > 14 Then
                    fltNumberOfLocks = fltNumberOfLocks + 1
                End If
                ' Triple sliders double the count after the other adjustments. Example: glass
                ' height 50 gives 3, doubled to 6.
                If bIsTripleSlider = True Then
                    fltNumberOfLocks = fltNumberOfLocks * 2
                End If
            ElseIf bIsSingleSliding = True Or bIsDoubleSliding = True Or bIsTripleSliding = True Or bIsQuadSliding = True Then
                If oWindow.Height <= 60 Then
                    fltNumberOfLocks = 1
                Else
                    fltNumberOfLocks = 2
                End If
            End If
        Else
            fltNumberOfLocks = 1
        End If

        Return fltNumberOfLocks
    End Function

    ''' <summary>
    ''' Counts how many sashes are marked left, right, stationary or active, and returns the count
    ''' named by the selector string. Only lift-and-slide and multi-slide units are counted. Other
    ''' units, and any selector other than the four handled, return 0.
    ''' </summary>
    Private Shared Function AmountLeftRightStat(ByVal oWindow As Window, ByVal strReturnLeftRightStat As String) As Single
        Dim intAmountHungLeft As Single             'Amount Of Hung Left
        Dim intAmountHungRight As Single            'Amount Of Hung Right
        Dim intAmountHungActive As Single           'Amount Of Hung Active
        Dim intAmountHungStat As Single             'Amount Of Hung Stat
        Dim bIsMultiSlide As Boolean
        Dim strSpecifyOther As String               'Hinging
        Dim str1st As String                        '1st Operation
        Dim str2nd As String                        '2nd Operation
        Dim str3rd As String                        '3rd Operation
        Dim str4th As String                        '4th Operation
        Dim str5th As String                        '5th Operation
        Dim str6th As String                        '6th Operation
        Dim str7th As String                        '7th Operation
        Dim str8th As String                        '8th Operation
        Dim str9th As String                        '9th Operation
        Dim str10th As String                       '10th Operation
        Dim bIsLiftandSlide As Boolean


        bIsLiftandSlide = CC_IsLiftandSlide(oWindow)
        bIsMultiSlide = CC_IsMultiSlide(oWindow)


        ' Leaving here returns the Single default 0.
        If bIsLiftandSlide = False And bIsMultiSlide = False Then Exit Function

        'initialize variables used for hung location information
        intAmountHungLeft = 0
        intAmountHungRight = 0
        intAmountHungStat = 0
        intAmountHungActive = 0

        'get the hinging Responses
        strSpecifyOther = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        str1st = GetQuestionCurrentBackEndValue(oWindow, "Unit", "1st Sash Operation", True, "")
        str2nd = GetQuestionCurrentBackEndValue(oWindow, "Unit", "2nd Sash Operation", True, "")
        str3rd = GetQuestionCurrentBackEndValue(oWindow, "Unit", "3rd Sash Operation", True, "")
        str4th = GetQuestionCurrentBackEndValue(oWindow, "Unit", "4th Sash Operation", True, "")
        str5th = GetQuestionCurrentBackEndValue(oWindow, "Unit", "5th Sash Operation", True, "")
        str6th = GetQuestionCurrentBackEndValue(oWindow, "Unit", "6th Sash Operation", True, "")
        str7th = GetQuestionCurrentBackEndValue(oWindow, "Unit", "7th Sash Operation", True, "")
        str8th = GetQuestionCurrentBackEndValue(oWindow, "Unit", "8th Sash Operation", True, "")
        str9th = GetQuestionCurrentBackEndValue(oWindow, "Unit", "9th Sash Operation", True, "")
        str10th = GetQuestionCurrentBackEndValue(oWindow, "Unit", "10th Sash Operation", True, "")

        ' When hinging is "Specify Other", each of the ten separate sash operation answers is
        ' matched against the single letters L, R, S and A. Any other text never counts.
        If strSpecifyOther = "Specify Other" Then
            'parse out the left/right info
            If str1st = "L" Then intAmountHungLeft = intAmountHungLeft + 1
            If str2nd = "L" Then intAmountHungLeft = intAmountHungLeft + 1
            If str3rd = "L" Then intAmountHungLeft = intAmountHungLeft + 1
            If str4th = "L" Then intAmountHungLeft = intAmountHungLeft + 1
            If str5th = "L" Then intAmountHungLeft = intAmountHungLeft + 1
            If str6th = "L" Then intAmountHungLeft = intAmountHungLeft + 1
            If str7th = "L" Then intAmountHungLeft = intAmountHungLeft + 1
            If str8th = "L" Then intAmountHungLeft = intAmountHungLeft + 1
            If str9th = "L" Then intAmountHungLeft = intAmountHungLeft + 1
            If str10th = "L" Then intAmountHungLeft = intAmountHungLeft + 1

            If str1st = "R" Then intAmountHungRight = intAmountHungRight + 1
            If str2nd = "R" Then intAmountHungRight = intAmountHungRight + 1
            If str3rd = "R" Then intAmountHungRight = intAmountHungRight + 1
            If str4th = "R" Then intAmountHungRight = intAmountHungRight + 1
            If str5th = "R" Then intAmountHungRight = intAmountHungRight + 1
            If str6th = "R" Then intAmountHungRight = intAmountHungRight + 1
            If str7th = "R" Then intAmountHungRight = intAmountHungRight + 1
            If str8th = "R" Then intAmountHungRight = intAmountHungRight + 1
            If str9th = "R" Then intAmountHungRight = intAmountHungRight + 1
            If str10th = "R" Then intAmountHungRight = intAmountHungRight + 1

            If str1st = "S" Then intAmountHungStat = intAmountHungStat + 1
            If str2nd = "S" Then intAmountHungStat = intAmountHungStat + 1
            If str3rd = "S" Then intAmountHungStat = intAmountHungStat + 1
            If str4th = "S" Then intAmountHungStat = intAmountHungStat + 1
            If str5th = "S" Then intAmountHungStat = intAmountHungStat + 1
            If str6th = "S" Then intAmountHungStat = intAmountHungStat + 1
            If str7th = "S" Then intAmountHungStat = intAmountHungStat + 1
            If str8th = "S" Then intAmountHungStat = intAmountHungStat + 1
            If str9th = "S" Then intAmountHungStat = intAmountHungStat + 1
            If str10th = "S" Then intAmountHungStat = intAmountHungStat + 1

            If str1st = "A" Then intAmountHungActive = intAmountHungActive + 1
            If str2nd = "A" Then intAmountHungActive = intAmountHungActive + 1
            If str3rd = "A" Then intAmountHungActive = intAmountHungActive + 1
            If str4th = "A" Then intAmountHungActive = intAmountHungActive + 1
            If str5th = "A" Then intAmountHungActive = intAmountHungActive + 1
            If str6th = "A" Then intAmountHungActive = intAmountHungActive + 1
            If str7th = "A" Then intAmountHungActive = intAmountHungActive + 1
            If str8th = "A" Then intAmountHungActive = intAmountHungActive + 1
            If str9th = "A" Then intAmountHungActive = intAmountHungActive + 1
            If str10th = "A" Then intAmountHungActive = intAmountHungActive + 1

        Else 'if not 'Specify Other' then parse out each of the first 10 letters of the hinging string
            ' Otherwise each of the first ten characters of the hinging answer is checked. Mid
            ' returns an empty string past the end, so a shorter answer simply counts fewer
            ' sashes. Example: "LSSR" gives left 1, right 1, stat 2, active 0.
            If Mid(strSpecifyOther, 1, 1) = "L" Then intAmountHungLeft = intAmountHungLeft + 1
            If Mid(strSpecifyOther, 2, 1) = "L" Then intAmountHungLeft = intAmountHungLeft + 1
            If Mid(strSpecifyOther, 3, 1) = "L" Then intAmountHungLeft = intAmountHungLeft + 1
            If Mid(strSpecifyOther, 4, 1) = "L" Then intAmountHungLeft = intAmountHungLeft + 1
            If Mid(strSpecifyOther, 5, 1) = "L" Then intAmountHungLeft = intAmountHungLeft + 1
            If Mid(strSpecifyOther, 6, 1) = "L" Then intAmountHungLeft = intAmountHungLeft + 1
            If Mid(strSpecifyOther, 7, 1) = "L" Then intAmountHungLeft = intAmountHungLeft + 1
            If Mid(strSpecifyOther, 8, 1) = "L" Then intAmountHungLeft = intAmountHungLeft + 1
            If Mid(strSpecifyOther, 9, 1) = "L" Then intAmountHungLeft = intAmountHungLeft + 1
            If Mid(strSpecifyOther, 10, 1) = "L" Then intAmountHungLeft = intAmountHungLeft + 1

            If Mid(strSpecifyOther, 1, 1) = "R" Then intAmountHungRight = intAmountHungRight + 1
            If Mid(strSpecifyOther, 2, 1) = "R" Then intAmountHungRight = intAmountHungRight + 1
            If Mid(strSpecifyOther, 3, 1) = "R" Then intAmountHungRight = intAmountHungRight + 1
            If Mid(strSpecifyOther, 4, 1) = "R" Then intAmountHungRight = intAmountHungRight + 1
            If Mid(strSpecifyOther, 5, 1) = "R" Then intAmountHungRight = intAmountHungRight + 1
            If Mid(strSpecifyOther, 6, 1) = "R" Then intAmountHungRight = intAmountHungRight + 1
            If Mid(strSpecifyOther, 7, 1) = "R" Then intAmountHungRight = intAmountHungRight + 1
            If Mid(strSpecifyOther, 8, 1) = "R" Then intAmountHungRight = intAmountHungRight + 1
            If Mid(strSpecifyOther, 9, 1) = "R" Then intAmountHungRight = intAmountHungRight + 1
            If Mid(strSpecifyOther, 10, 1) = "R" Then intAmountHungRight = intAmountHungRight + 1

            If Mid(strSpecifyOther, 1, 1) = "S" Then intAmountHungStat = intAmountHungStat + 1
            If Mid(strSpecifyOther, 2, 1) = "S" Then intAmountHungStat = intAmountHungStat + 1
            If Mid(strSpecifyOther, 3, 1) = "S" Then intAmountHungStat = intAmountHungStat + 1
            If Mid(strSpecifyOther, 4, 1) = "S" Then intAmountHungStat = intAmountHungStat + 1
            If Mid(strSpecifyOther, 5, 1) = "S" Then intAmountHungStat = intAmountHungStat + 1
            If Mid(strSpecifyOther, 6, 1) = "S" Then intAmountHungStat = intAmountHungStat + 1
            If Mid(strSpecifyOther, 7, 1) = "S" Then intAmountHungStat = intAmountHungStat + 1
            If Mid(strSpecifyOther, 8, 1) = "S" Then intAmountHungStat = intAmountHungStat + 1
            If Mid(strSpecifyOther, 9, 1) = "S" Then intAmountHungStat = intAmountHungStat + 1
            If Mid(strSpecifyOther, 10, 1) = "S" Then intAmountHungStat = intAmountHungStat + 1

            If Mid(strSpecifyOther, 1, 1) = "A" Then intAmountHungActive = intAmountHungActive + 1
            If Mid(strSpecifyOther, 2, 1) = "A" Then intAmountHungActive = intAmountHungActive + 1
            If Mid(strSpecifyOther, 3, 1) = "A" Then intAmountHungActive = intAmountHungActive + 1
            If Mid(strSpecifyOther, 4, 1) = "A" Then intAmountHungActive = intAmountHungActive + 1
            If Mid(strSpecifyOther, 5, 1) = "A" Then intAmountHungActive = intAmountHungActive + 1
            If Mid(strSpecifyOther, 6, 1) = "A" Then intAmountHungActive = intAmountHungActive + 1
            If Mid(strSpecifyOther, 7, 1) = "A" Then intAmountHungActive = intAmountHungActive + 1
            If Mid(strSpecifyOther, 8, 1) = "A" Then intAmountHungActive = intAmountHungActive + 1
            If Mid(strSpecifyOther, 9, 1) = "A" Then intAmountHungActive = intAmountHungActive + 1
            If Mid(strSpecifyOther, 10, 1) = "A" Then intAmountHungActive = intAmountHungActive + 1
        End If

        ' Selector matching is exact, so "left" or "Stat " falls through every case and the
        ' function returns 0.
        If strReturnLeftRightStat = "Left" Then
            Return intAmountHungLeft
        ElseIf strReturnLeftRightStat = "Right" Then
            Return intAmountHungRight
        ElseIf strReturnLeftRightStat = "Stat" Then
            Return intAmountHungStat
        ElseIf strReturnLeftRightStat = "Active" Then
            Return intAmountHungActive
        End If

    End Function
#End Region
End Class
