' Builds the legacy callout code for one window. CreateCalloutWindowList first gathers the windows
' factory-mulled with it, growing a group from the window through repeated
' ShouldWindowBePartOfCallOutList checks and ordering it as in ParentCommon.Windows. The caller
' counts distinct column and row start positions in that group, then picks a branch by product
' tree name that either returns the window's ProductCode or rewrites characters of it with those
' counts, the bay angle or neighbouring windows' codes. Any empty or "n/a" result becomes "Callout
' Not Found".
Option Strict Off
Option Explicit On
Imports WeltaRia.PK3.Interface
Imports System.Data.OleDb
Imports WeltaRia
Imports System.Text.RegularExpressions
Partial Public Class Description
    Inherits NonCS_Description

#Region "Public/Protected/Friend Methods"
    ''' <summary>
    ''' Every branch reads ProductCode, so it is filled by PopulateLegacyCallouts_SetProductCode
    ''' first when it is Nothing. Rewriting happens only when the group has more than one window.
    ''' The two counters are taken from the order of the list, so they depend on
    ''' CreateCalloutWindowList returning windows in ParentCommon order.
    ''' </summary>
    Private Function PopulateLegacyCallouts_GetWindowsetCallout(ByVal window As AWindow) As String
        Dim CallOutQuantity As Integer = 0, CallOutMullUnits As Integer = 0
        Dim findfactoryMulledWindow As Boolean
        Dim blnVinyl As Boolean
        Dim CustomerPriceCode As String = ""
        If window.ProductCode Is Nothing Then
            PopulateLegacyCallouts_SetProductCode(window)
        End If
        Dim oCommon As AVSACommon = window.ParentCommon
        Dim oWndSet As AWindowset = window.ParentWindowset
        Dim strTree As String = CSSharedFunctions.CustomString("ReturnProductTreeName", Nothing, window)
        ' strTree keeps the tree name as returned, and strTreeName is the selector for the Select
        ' Case below. For a transom window under "Casement/Awning Corner Units", strTreeName is
        ' switched to "Casement/Awning Transom" while strTree stays unchanged.
        Dim strTreeName As String = strTree
        Dim strSeries As String = window.SeriesName
        Dim strPC As String = window.ProductConfiguration.ToString
        blnVinyl = CSSharedFunctions.CC_IsVinyl(window)
        ' Read only by the Casement Bay branch, where "Yes" changes how the middle segment of the
        ' bay code is built.
        Dim strCenterType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Center Picture", True, "")
        Dim strSillType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")
        Dim shapeCurrent As WindowTypes = window.Shape
        Dim shapeDefault As WindowTypes = shapeCurrent
        ' The list holds windows mulled with this one, including the window itself. It is empty
        ' when the window has no parent windowset or common, and in that case no branch below
        ' runs.
        Dim oWL As WindowList = CreateCalloutWindowList(window, "StandardFactoryMull")
        Dim numPanelsWide As Single
        If Not IsNothing(window.ParentWindowset) AndAlso Not IsNothing(window.ParentWindowset.LayoutQuestions("Number of Panels Wide")) Then numPanelsWide = window.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        ' -999 lies below any start position the counters meet, so the first window in the list
        ' always counts as one column and one row.
        Dim prevPosX As Single = -999
        Dim prevPosY As Single = -999
        ' A column or row counts only when its start is strictly greater than the largest seen so
        ' far. Three side-by-side units at X 0, 36 and 72 give CallOutQuantity 3. Two stacked
        ' units at X 0 with Y 0 and 24 give CallOutQuantity 1 and CallOutMullUnits 2. If the list
        ' visited X 72 before X 0, the later window would not be counted.
        For Each w As AWindow In oWL
            If w.StartX > prevPosX Then
                prevPosX = w.StartX
                CallOutQuantity += 1
            End If
            If w.StartY > prevPosY Then
                prevPosY = w.StartY
                CallOutMullUnits += 1
            End If
        Next
        'For whatever reason, the CallOutQuantitys for casement/awning tree casement parts
        ' are backwards.  And apparently, casement and awning will never have fractional parts.
        ' So we must set it thusly.
        'For non-casement parts, this check will never filter through.
        If strTree = "Casement/Awning Corner Units" AndAlso CSSharedFunctions.CC_IsCasementAwningTransom(window) Then strTreeName = "Casement/Awning Transom"
        ' A one-window group keeps the plain product code. With an empty list neither branch runs,
        ' the code stays "" and becomes "Callout Not Found" at the end.
        If oWL.Count = 1 Then
            'Sometimes user calls for a factoryMull, but if there's only 1 window in the windowset, make it not a factoryMull
            CustomerPriceCode = window.ProductCode
        ElseIf oWL.Count > 1 Then 'FactoryMulled
            'Set flags to assume user input is valid unless proven otherwise
            findfactoryMulledWindow = True
            Dim FindNumberOfPanels As Boolean = True
            ' findfactoryMulledWindow is cleared if any window in the group lacks a visible
            ' standard call width or height, or has a "Custom" or "Half Round" size. Branches that
            ' rewrite codes check this flag and otherwise fall back to the plain ProductCode.
            For Each currWindow As AWindow In oWL
                Dim oWidth As Dimension = currWindow.Dimensions("Call Width")
                Dim oHeight As Dimension = currWindow.Dimensions("Call Height")
                Dim strWidthVal As String = ""
                Dim strHeightVal As String = ""
                ' Each object in the chain is tested before use, so a missing dimension or answer
                ' leaves the strings empty instead of throwing.
                If Not oWidth Is Nothing AndAlso Not oHeight Is Nothing AndAlso Not oWidth.CurrentAnswer Is Nothing AndAlso Not oHeight.CurrentAnswer Is Nothing AndAlso oWidth.Visible AndAlso oHeight.Visible Then
                    strWidthVal = oWidth.CurrentAnswer.DisplayName
                    strHeightVal = oHeight.CurrentAnswer.DisplayName
                End If
                ' Or evaluates every test, which is harmless here because both strings start as ""
                ' and are never Nothing.
                If strWidthVal = "" Or strHeightVal = "" Or strWidthVal.Contains("Custom") Or strHeightVal.Contains("Custom") Or strHeightVal.Contains("Half Round") Then
                    findfactoryMulledWindow = False
                End If
            Next
            ' A tree name matching no Case leaves CustomerPriceCode empty, so the result is
            ' "Callout Not Found".
            Select Case strTreeName
                Case "Casement"
                    If blnVinyl = True Then
                        CustomerPriceCode = window.ProductCode
                    Else 'classic
                        CustomerPriceCode = window.ProductCode
                        If findfactoryMulledWindow = True Then
                            If strSeries = "VistaLuxe Collection" Then
                                ' Replaces the last character with the column count. For example,
                                ' "ABC-1" with 3 columns becomes "ABC-3".
                                CustomerPriceCode = Left(CustomerPriceCode, CustomerPriceCode.Length - 1) & CallOutQuantity
                            Else
                                ' Replaces the fourth character with the column count. For
                                ' example, "ABCDEF" with 2 columns becomes "ABC2EF". A count of 10
                                ' or more makes the code longer.
                                CustomerPriceCode = Left(CustomerPriceCode, 3) & CallOutQuantity & Mid(CustomerPriceCode, 5)
                            End If
                        End If
                    End If
                Case "Awnings"
                    If blnVinyl = True Then
                        CustomerPriceCode = window.ProductCode
                    Else 'classic
                        CustomerPriceCode = window.ProductCode
                        If findfactoryMulledWindow = True Then
                            ' Replaces the last character with the column count and appends the
                            ' row count only when there is more than one row. For example, "AW1"
                            ' with 2 columns and 3 rows becomes "AW23".
                            CustomerPriceCode = Left(CustomerPriceCode, CustomerPriceCode.Length - 1) & CallOutQuantity
                            If CallOutMullUnits > 1 Then
                                CustomerPriceCode = CustomerPriceCode & CallOutMullUnits
                            End If
                        End If
                    End If
                Case "French Casement"
                    ' The vinyl branch assigns nothing, so vinyl French casements end as "Callout
                    ' Not Found". The same holds for both inswing cases below.
                    If blnVinyl = True Then

                    Else
                        CustomerPriceCode = window.ProductCode
                    End If
                Case "Casement/Awning Picture"
                    If blnVinyl = True Then
                        CustomerPriceCode = window.ProductCode
                    Else
                        CustomerPriceCode = window.ProductCode
                    End If
                Case "Casement/Awning Transom"
                    If blnVinyl = True Then
                        CustomerPriceCode = window.ProductCode
                    Else
                        CustomerPriceCode = window.ProductCode
                    End If
                Case "Casement/Awning Picture Sash Set"
                    CustomerPriceCode = window.ProductCode
                Case "Casement/Awning Direct Set"
                    CustomerPriceCode = window.ProductCode
                Case "Casement Bay"
                    ' ParentWindowset is used without a check here, but reaching this branch
                    ' requires more than one window in oWL, and CreateCalloutWindowList returns an
                    ' empty list when there is no windowset. A missing angle dimension leaves the
                    ' angle at 0.
                    Dim dimAngleOfDeflection As Dimension = window.ParentWindowset.Dimensions("Angle Of Deflection")
                    Dim AngleOfDeflection As Single
                    If Not dimAngleOfDeflection Is Nothing Then AngleOfDeflection = dimAngleOfDeflection.Value
                    Dim intermediateWindowCode As String = ""
                    ' The middle segment comes from the second window of the windowset itself, not
                    ' from oWL. It is "" when the windowset has fewer than two windows.
                    If oWL(0).ParentWindowset.Windows.Count >= 2 Then intermediateWindowCode = oWL(0).ParentWindowset.Windows.Item(1).ProductCode
                    If blnVinyl = True Then
                        ' The full bay code is built only when the group covers every window in
                        ' the windowset; partial groups keep or lightly adjust the product code.
                        If oWL.Count = window.ParentWindowset.Windows.Count Then
                            ' Worked example: angle 45, first code "ABCDE" and middle code "PQRST"
                            ' with 3 columns and no center picture. leftCode is "CDE", middleCode
                            ' is "RS" & 1, and rightCode is "CD", giving "45VCYCDERS1CD". The
                            ' angle is written as text, so 22.5 appears as "22.5".
                            CustomerPriceCode = AngleOfDeflection & "VCY"
                            Dim leftCode As String = oWL(0).ProductCode
                            leftCode = Mid(leftCode, 3)
                            CustomerPriceCode = CustomerPriceCode & leftCode
                            Dim middleCode As String = intermediateWindowCode
                            If strCenterType = "Yes" Then
                                middleCode = Mid(middleCode, 4, 2) & "1"
                            Else
                                middleCode = Mid(middleCode, 3, 2) & (CallOutQuantity - 2)
                            End If
                            CustomerPriceCode = CustomerPriceCode & middleCode
                            Dim rightCode As String = Left(leftCode, 2)
                            CustomerPriceCode = CustomerPriceCode & rightCode
                        ElseIf oWL.Count > 1 Then
                            CustomerPriceCode = window.ProductCode
                        Else
                            CustomerPriceCode = window.ProductCode
                        End If
                    Else
                        If oWL.Count = window.ParentWindowset.Windows.Count Then
                            ' With Option Strict Off, the Single angle converts to a string on
                            ' assignment. Example: 90 followed by the full first window code.
                            CustomerPriceCode = AngleOfDeflection
                            Dim leftCode As String = oWL(0).ProductCode
                            CustomerPriceCode = CustomerPriceCode & leftCode

                            Dim middleCode As String = intermediateWindowCode
                            ' For 90 degrees the middle code loses two leading characters, and
                            ' without a center picture its second remaining character becomes the
                            ' column count minus two. "PQRST" with 3 columns gives "RST", then
                            ' "R1T". For other angles three characters are dropped and the first
                            ' remaining one is replaced: "ST" becomes "1T".
                            If AngleOfDeflection = 90 Then
                                If strCenterType = "Yes" Then
                                    middleCode = Mid(middleCode, 3)
                                Else
                                    middleCode = Mid(middleCode, 3)
                                    middleCode = Left(middleCode, 1) & (CallOutQuantity - 2) & Mid(middleCode, 3)
                                End If
                            Else
                                If strCenterType = "Yes" Then
                                    middleCode = Mid(middleCode, 4)
                                Else
                                    middleCode = Mid(middleCode, 4)
                                    ' CallOutQuantity - 2 goes negative when there are fewer than
                                    ' two columns, and the minus sign is then written into the
                                    ' code.
                                    middleCode = (CallOutQuantity - 2) & Mid(middleCode, 2)
                                End If
                            End If
                            CustomerPriceCode = CustomerPriceCode & middleCode
                        ElseIf oWL.Count > 1 Then
                            CustomerPriceCode = window.ProductCode
                            ' A partial classic bay group uses the same fourth-character
                            ' substitution as classic casements.
                            If findfactoryMulledWindow = True Then CustomerPriceCode = Left(CustomerPriceCode, 3) & CallOutQuantity & Mid(CustomerPriceCode, 5)
                        Else
                            CustomerPriceCode = window.ProductCode
                        End If
                    End If
                Case "Casement Bow"
                    If blnVinyl = True Then
                        ' Only the "Latitude Series" is handled for vinyl bows; any other vinyl
                        ' series leaves the code empty.
                        If strSeries = "Latitude Series" Then
                            If findfactoryMulledWindow = True Then
                                CustomerPriceCode = window.ProductCode
                                ' Every "VC" becomes "VCW", because the count of -1 means no
                                ' limit, and a dash plus the column count is appended. For
                                ' example, "VC3020" with 2 columns becomes "VCW3020-2".
                                CustomerPriceCode = Replace(CustomerPriceCode, "VC", "VCW", 1, -1, CompareMethod.Binary)
                                CustomerPriceCode = CustomerPriceCode & "-" & CallOutQuantity
                            Else
                                CustomerPriceCode = "VCWCUST"
                            End If
                        End If
                    Else
                        If findfactoryMulledWindow = True Then
                            CustomerPriceCode = window.ProductCode
                            ' Substitutes the fourth character with the column count, then appends
                            ' "BOW". "ABCDEF" with 3 columns gives "ABC3EFBOW".
                            CustomerPriceCode = Left(CustomerPriceCode, 3) & CallOutQuantity & Mid(CustomerPriceCode, 5)
                            CustomerPriceCode = CustomerPriceCode & "BOW"
                        Else
                            CustomerPriceCode = window.ProductCode & "BOW"
                        End If
                    End If
                Case "Inswing Casement"
                    If blnVinyl = True Then

                    Else
                        CustomerPriceCode = window.ProductCode
                    End If
                Case "Inswing French Casement"
                    If blnVinyl = True Then

                    Else
                        CustomerPriceCode = window.ProductCode
                    End If
                Case "Double Hung", "Single Hung"
                    If blnVinyl = True Then
                        CustomerPriceCode = window.ProductCode
                    Else 'classic
                        CustomerPriceCode = window.ProductCode
                        If findfactoryMulledWindow = True Then
                            ' Only codes ending in "-1" are renumbered, by replacing that final
                            ' "1" with the column count. "DH3040-1" with 3 columns becomes
                            ' "DH3040-3", while codes with any other ending are left as they are.
                            If CustomerPriceCode.EndsWith("-1") Then CustomerPriceCode = Left(CustomerPriceCode, CustomerPriceCode.Length - 1) & CallOutQuantity
                        End If
                    End If
                Case "Double/Single Hung Studio"
                    CustomerPriceCode = window.ProductCode 'Not currently handled in either allwood or code creation
                Case "Double Hung Studio" 'Allwood documentation does not info about studios
                    CustomerPriceCode = window.ProductCode
                Case "Single Hung Studio" 'Allwood documentation does not info about studios
                    CustomerPriceCode = window.ProductCode
                Case "Double/Single Hung Transom" 'Vinyl transom just increments panels
                    CustomerPriceCode = window.ProductCode
                    If findfactoryMulledWindow = True Then
                        ' Same "-1" renumbering as the hung windows above.
                        If CustomerPriceCode.EndsWith("-1") Then CustomerPriceCode = Left(CustomerPriceCode, CustomerPriceCode.Length - 1) & CallOutQuantity
                    End If
                Case "Double Hung Transom"
                    CustomerPriceCode = window.ProductCode
                Case "Single Hung Transom"
                    CustomerPriceCode = window.ProductCode
                Case "Double Hung Studio Sash Set" 'Allwood documentation does not info about studios
                    CustomerPriceCode = window.ProductCode
                Case "Double Hung Direct Set"
                    CustomerPriceCode = window.ProductCode
                Case "Double Hung Bay", "Single Hung Bay"
                    ' As in Casement Bay, reaching this branch means oWL has at least two windows,
                    ' so oWL(0) and oWL(1) exist.
                    Dim dimAngleOfDeflection As Dimension = window.ParentWindowset.Dimensions("Angle Of Deflection")
                    Dim AngleOfDeflection As Single
                    If Not dimAngleOfDeflection Is Nothing Then AngleOfDeflection = dimAngleOfDeflection.Value
                    If blnVinyl = True Then
                        If oWL.Count = window.ParentWindowset.Windows.Count Then
                            ' Example: angle 30, first code "ABCDEFG" and second code "HIJKLM".
                            ' leftCode is "EFG", middleCode is "KL" and rightCode is "EF", giving
                            ' "30VRYEFGKLEF".
                            CustomerPriceCode = AngleOfDeflection & "VRY"
                            Dim leftCode As String = oWL(0).ProductCode
                            leftCode = Mid(leftCode, 5)
                            CustomerPriceCode = CustomerPriceCode & leftCode
                            Dim middleCode As String = oWL(1).ProductCode
                            middleCode = Mid(middleCode, 4, 2)
                            CustomerPriceCode = CustomerPriceCode & middleCode
                            Dim rightCode As String = Left(leftCode, 2)
                            CustomerPriceCode = CustomerPriceCode & rightCode
                        Else
                            CustomerPriceCode = window.ProductCode
                        End If
                    Else 'classic
                        If oWL.Count = window.ParentWindowset.Windows.Count Then
                            CustomerPriceCode = oWL(0).ProductCode
                            ' Every "-1" is removed, but only when the code ends with one. The
                            ' angle is then inserted after each "DH", and the second window's code
                            ' from its fifth character is appended. "DH3040-1" and "DH2440-1" at
                            ' 45 degrees give "DH453040" & "40-1", which is "DH45304040-1".
                            If CustomerPriceCode.EndsWith("-1") Then CustomerPriceCode = Replace(CustomerPriceCode, "-1", "", 1, -1, CompareMethod.Binary)
                            CustomerPriceCode = Replace(CustomerPriceCode, "DH", "DH" & AngleOfDeflection, 1, -1, CompareMethod.Binary)
                            Dim rightCode As String = oWL(1).ProductCode
                            rightCode = Mid(rightCode, 5)
                            CustomerPriceCode = CustomerPriceCode & rightCode
                        Else
                            CustomerPriceCode = window.ProductCode
                        End If
                    End If
                Case "Sliding Window"
                    CustomerPriceCode = window.ProductCode
                Case "Sliders"
                    CustomerPriceCode = window.ProductCode
                    If findfactoryMulledWindow = True Then
                        ' The three slider cases below use the same "-1" renumbering as the hung
                        ' windows.
                        If CustomerPriceCode.EndsWith("-1") Then CustomerPriceCode = Left(CustomerPriceCode, CustomerPriceCode.Length - 1) & CallOutQuantity
                    End If
                Case "Double Sliding Window"
                    CustomerPriceCode = window.ProductCode
                    If findfactoryMulledWindow = True Then
                        If CustomerPriceCode.EndsWith("-1") Then CustomerPriceCode = Left(CustomerPriceCode, CustomerPriceCode.Length - 1) & CallOutQuantity
                    End If
                Case "Single Sliding Window"
                    CustomerPriceCode = window.ProductCode
                    If findfactoryMulledWindow = True Then
                        If CustomerPriceCode.EndsWith("-1") Then CustomerPriceCode = Left(CustomerPriceCode, CustomerPriceCode.Length - 1) & CallOutQuantity
                    End If
                Case "Quad Sliding Window"
                    CustomerPriceCode = window.ProductCode
                    If findfactoryMulledWindow = True Then
                        If CustomerPriceCode.EndsWith("-1") Then CustomerPriceCode = Left(CustomerPriceCode, CustomerPriceCode.Length - 1) & CallOutQuantity
                    End If
                Case "Triple Sliders", "Triple Sliding Window"
                    If blnVinyl = True Then
                        CustomerPriceCode = window.ProductCode
                    Else 'classic
                        CustomerPriceCode = window.ProductCode
                    End If
                Case "Single Slider"
                    CustomerPriceCode = window.ProductCode
                Case "Double Slider"
                    CustomerPriceCode = window.ProductCode
                Case "Picture Sliders"
                    CustomerPriceCode = window.ProductCode
                Case "Tilt-Turn"
                    CustomerPriceCode = window.ProductCode
                Case "Tilt-Turn Picture"
                    CustomerPriceCode = window.ProductCode
                Case "Tilt-Turn Transom"
                    CustomerPriceCode = window.ProductCode
                Case "Exterior Swinging Door"
                    If blnVinyl = True Then
                        CustomerPriceCode = window.ProductCode
                    Else 'classic
                        CustomerPriceCode = window.ProductCode
                    End If
                Case "Commercial Swinging Door"
                    CustomerPriceCode = window.ProductCode
                Case "Swinging Door Transom"
                    If blnVinyl = True Then
                        CustomerPriceCode = window.ProductCode
                    Else 'classic
                        CustomerPriceCode = window.ProductCode
                    End If
                Case "Sliding Door"
                    If blnVinyl = True Then
                        CustomerPriceCode = window.ProductCode
                    Else
                        CustomerPriceCode = window.ProductCode
                    End If
                Case "Sliding Door Transom"
                    If blnVinyl = True Then
                        CustomerPriceCode = window.ProductCode
                    Else 'classic
                        CustomerPriceCode = window.ProductCode
                    End If
                Case "Lift and Slide Door"
                    CustomerPriceCode = window.ProductCode
                Case "Sash Kits"
                    CustomerPriceCode = window.ProductCode
                Case "Pocket Window" 'Allwood info is not available for pocket window
                    CustomerPriceCode = window.ProductCode
                Case "Folding Door" 'Allwood info is not available for Folding Door
                    CustomerPriceCode = window.ProductCode
                Case "Folding Window"
                    CustomerPriceCode = window.ProductCode
                Case "Multi Slide Door"
                    CustomerPriceCode = window.ProductCode
                Case "Pivot Door"
                    CustomerPriceCode = window.ProductCode
                Case "Basement"
                    CustomerPriceCode = window.ProductCode
                Case "Swinging Door"
                    CustomerPriceCode = window.ProductCode
                Case "Entrance Door"
                    CustomerPriceCode = window.ProductCode
                Case "By-Pass Door"
                    CustomerPriceCode = window.ProductCode
                Case "Bifold Door"
                    CustomerPriceCode = window.ProductCode
                Case "Pocket Door"
                    CustomerPriceCode = window.ProductCode
                Case "Cased Opening"
                    CustomerPriceCode = window.ProductCode
                Case "Direct Set", "Direct Set Corner Units"
                    CustomerPriceCode = window.ProductCode
                    ' Unlike the hung and slider cases, this replaces the last character with the
                    ' column count without checking for a "-1" ending.
                    If findfactoryMulledWindow = True And strSeries = "VistaLuxe Collection" Then
                        CustomerPriceCode = Left(CustomerPriceCode, CustomerPriceCode.Length - 1) & CallOutQuantity
                    End If
                Case "Fixed"
                    CustomerPriceCode = window.ProductCode
                Case "Tilt-Slide Door"
                    CustomerPriceCode = window.ProductCode
                Case "Other Milenix Item"
                    ' These three trees return fixed literal codes that do not depend on the
                    ' product code or the counts.
                    CustomerPriceCode = "CUSTOM"
                Case "Other Milenix Part"
                    CustomerPriceCode = "COMPONENT"
                Case "Lineal/Bulk Parts"
                    CustomerPriceCode = "LINEAL/BULK"
            End Select
        End If
        ' The "n/a" test ignores case through ToLower, so "N/A" also becomes "Callout Not Found".
        If (CustomerPriceCode = "" Or CustomerPriceCode.ToLower = "n/a") Then
            CustomerPriceCode = "Callout Not Found"
        End If
        Return CustomerPriceCode
    End Function
    ''' <summary>
    ''' Returns oW and the windows that ShouldWindowBePartOfCallOutList accepts into its group.
    ''' "StandardFactoryMull" draws candidates from the windowset and "FactoryMull" from the common.
    ''' Any other option string yields only oW, provided it appears in ParentCommon.Windows.
    ''' </summary>
    Private Function CreateCalloutWindowList(ByVal oW As AWindow, ByVal strMullOption As String) As WindowList
        Dim oTempWL As New WindowList
        Dim oWL As New WindowList
        ' If any of the three references is missing, an empty list is returned, and callers treat
        ' Count 0 as having no group.
        If Not oW Is Nothing AndAlso Not oW.ParentWindowset Is Nothing AndAlso Not oW.ParentCommon Is Nothing Then
            ' oW seeds the group, so every candidate is judged against a list that already
            ' contains it.
            oTempWL.Add(oW)
            If strMullOption = "StandardFactoryMull" Then
                'for each row of windows in the windowset
                'determine a list of windows that are bottom justified
                Dim rowNum As Integer = 0
                ' The full pass over the windowset is repeated once per window, so a window that
                ' qualifies only after another window has joined gets a later chance to be added.
                ' rowNum only counts the passes.
                For rowNum = 0 To oW.ParentWindowset.Windows.Count - 1
                    'for each window in the windowset
                    For Each w As AWindow In oW.ParentWindowset.Windows
                        'First, look to see if the window was already added to the group 
                        'so it isn't evaluated more than once
                        Dim WindowAlreadyFound As Boolean = False
                        ' Membership is checked by reference with Is, so each window object is
                        ' added at most once, and the seeded oW is never re-evaluated.
                        For jCtr = 0 To oTempWL.Count - 1
                            If w Is oTempWL.Item(jCtr) Then
                                WindowAlreadyFound = True
                                Exit For
                            End If
                        Next
                        If WindowAlreadyFound = False Then
                            'Second, find out if the window should be added to the list
                            If ShouldWindowBePartOfCallOutList(oTempWL, w, strMullOption) = True Then
                                oTempWL.Add(w)
                            End If
                        End If
                    Next
                Next
            ElseIf strMullOption = "FactoryMull" Then
                Dim iCtr As Integer = 0
                ' Same repeated-pass growth as above, with candidates taken from every window of
                ' the parent common instead of the windowset.
                For iCtr = 0 To oW.ParentCommon.Windows.Count - 1
                    'for each window in the selectedCommon
                    For Each w As AWindow In oW.ParentCommon.Windows
                        'First, look to see if the window was already added to the group 
                        'so it isn't evaluated more than once
                        Dim WindowAlreadyFound As Boolean = False
                        For jCtr = 0 To oTempWL.Count - 1
                            If w Is oTempWL.Item(jCtr) Then
                                WindowAlreadyFound = True
                                Exit For
                            End If
                        Next
                        If WindowAlreadyFound = False Then
                            'Second, find out if the window should be added to the list
                            If ShouldWindowBePartOfCallOutList(oTempWL, w, strMullOption) = True Then
                                oTempWL.Add(w)
                            End If
                        End If
                    Next
                Next
            End If
            'Order the list by the oW.ParentCommon.Windows list
            For Each w As AWindow In oW.ParentCommon.Windows
                ' Rebuilds the result in ParentCommon.Windows order, which the caller's column and
                ' row counting depends on. Group members that are not in ParentCommon.Windows are
                ' left out of the returned list.
                For Each wTemp As AWindow In oTempWL
                    If w Is wTemp Then
                        oWL.Add(wTemp)
                    End If
                Next
            Next
        End If
        ' The list is empty when the guard above failed. Otherwise it contains the grouped windows
        ' in common order.
        Return oWL
    End Function
#End Region
End Class
