' Window-level custom values for window configurations: glass weight and a heavy-glass flag,
' balance coil counts for hung sashes, sash rebate sizes, left and right panel counts for
' multi-slide doors, standard reveal depths, corner angles of shaped frames, radius arc length and
' the outer perimeter of a configuration. The functions share no state: each reads the window
' object, its questions or the attribute tables passed through its library object, and returns a
' Single. Several first walk ParentWindow up to the top-level window so that questions and sizes
' come from the whole unit rather than from a sub-window. Cases a function does not recognise
' return 0.
Imports System.Drawing
Imports TormeVex
Imports TormeVex.UtilityFunctions
Imports WeltaRia
Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Window Level Custom Value Functions"
    ''' <summary>
    ''' Returns True only when the glass weight exceeds 550; the weight is fetched through
    ''' CustomValue under the key "CalculateGlassWeight" with the passed window, not with the
    ''' top-level window found by the loop.
    ''' </summary>
    Public Shared Function IsGlasstoHeavytoInstall(ByVal oGlassSU As AWindow) As Boolean

        Dim oTopLevelWindow As Window
        oTopLevelWindow = CType(oGlassSU, Window)
        Do While Not oTopLevelWindow.ParentWindow Is Nothing
            oTopLevelWindow = oTopLevelWindow.ParentWindow
        Loop

        Dim fWeight As Single = CSSharedFunctions.CustomValue("CalculateGlassWeight", Nothing, CType(oGlassSU, Window))
        ' The comparison is strict, so a weight of exactly 550 returns False and 550.1 returns
        ' True.
        If fWeight > 550 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Gets the glass weight by handing the window and a one-part bill of materials to library
    ''' class function 1027, "BillOfMaterials_Glass" / "GlassInstructionsCosting", and converting
    ''' its result to Single.
    ''' </summary>
    Private Shared Function CalculateGlassWeight(ByVal oGlassSU As AWindow) As Single
        Dim fTotal As Single = 0
        Dim oMlevelBom As New MultilevelBom
        Dim oMLBomPart As New MultilevelBomPart

        ' The BOM named "Glass" with a single "Special Order Glass Weight" part is passed into the
        ' library call alongside the window.
        oMlevelBom.Name = "Glass"
        oMLBomPart.Description = "Special Order Glass Weight"
        oMlevelBom.Parts.Add(oMLBomPart)

        ' Without a parent common (which supplies the library object) or without any glass, the
        ' library call is skipped and the weight stays 0, so IsGlasstoHeavytoInstall returns False
        ' for such windows.
        If Not oGlassSU.ParentCommon Is Nothing AndAlso Not oGlassSU.glass Is Nothing AndAlso oGlassSU.glass.Count > 0 Then
            fTotal = CType(oGlassSU.ParentCommon.LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GlassInstructionsCosting", New Object() {oGlassSU, oMlevelBom}), Single)
        End If
        Return fTotal
    End Function

    ''' <summary>
    ''' Counts balance coils for one sash of a double or single hung window; strFunctionName chooses
    ''' the top or bottom sash. The sash weight picks a balance entry from an attribute table, and
    ''' the count is the number of pieces in that entry's text after splitting.
    ''' </summary>
    Private Shared Function CalculateBalanceCoilCount(ByVal oWindow As Window, ByVal strFunctionName As String) As Single

        Dim fReturnValue As Single = 0
        Dim fSashWeight As Single

        Dim strBalanceSelector As String
        Dim strCoilType As String
        Dim strProductName As String = CustomString("ReturnWindowProductName", Nothing, oWindow)
        Dim fMaxLimit As Single

        ' A single hung window has no balanced top sash here, so its top-sash count is 0.
        If strProductName = "Single Hung" And strFunctionName = "ReturnBalanceCoilCount_TopSash" Then
            Return 0
        End If

        ' Every product other than double or single hung returns 0 without querying anything.
        If strProductName <> "Double Hung" And strProductName <> "Single Hung" Then
            Return 0
        End If

        fSashWeight = 0

        Dim strSeriesName As String = oWindow.SeriesName.ToString()

        ' Default selector used when no table row fits the weight; split on "/" it yields one
        ' piece, so the count falls back to 1.
        strBalanceSelector = "-" 'Assume -

        ' Forgent Series reads its thresholds from attribute group 423 instead of group 217 used
        ' by the other series.
        If strSeriesName = "Forgent Series" Then
            Select Case strFunctionName
                Case "ReturnBalanceCoilCount_TopSash"
                    fSashWeight = CustomValue("CalculateTopSashWeight", Nothing, oWindow)
                Case "ReturnBalanceCoilCount_BottomSash"
                    fSashWeight = CustomValue("CalculateBottomSashWeight", Nothing, oWindow)
            End Select

            strCoilType = ""
            fMaxLimit = 0.0#

            ' Each row gives a coil description (Attr3) and the maximum sash weight it supports
            ' (Attr2).
            Dim strForgentAttr As String = "SELECT Attr3, Attr2 FROM Attributes WHERE GroupID = " & "423" & " AND Attr1 = '" & "Forgent Balance" & "'"
            Dim dtForgent As DataTable = Nothing
            CSSharedFunctions.FillAttributeDataset(strForgentAttr, dtForgent, oWindow.LibraryObject)

            ' A sash weight of 0 or less skips the table, so the coil type ends up "Custom" and
            ' the count is 1.
            If fSashWeight > 0.0# Then
                For Each dtRow As DataRow In dtForgent.Rows

                    If Not dtRow Is Nothing Then
                        Dim strCoil As String = dtRow.Item("Attr3")
                        Dim fValue As Single = 0.0#

                        If Single.TryParse(dtRow.Item("Attr2"), fValue) Then
                            ' Keeps the smallest capacity at or above the sash weight; the first
                            ' fitting row is taken because strCoilType is still empty, later rows
                            ' replace it only with a strictly smaller capacity. Example: weight 30
                            ' with rows (A, 25), (B/C, 40), (D, 60) selects B/C at 40, giving 2
                            ' coils.
                            If fSashWeight <= fValue AndAlso (fValue < fMaxLimit Or strCoilType = "") Then
                                fMaxLimit = fValue
                                strCoilType = strCoil
                            End If
                        End If
                    End If
                Next
            End If

            ' No capacity reached the sash weight, so a single "Custom" coil is counted.
            If strCoilType = "" Then
                strCoilType = "Custom"
            End If

            ' The coil count is the number of "/"-separated parts, for example "B/C" gives 2; the
            ' loop only counts the array elements.
            Dim astFullCoilList() As String = Split(strCoilType, "/")

            Dim iCount As Integer = 0
            For Each strCoils As String In astFullCoilList
                iCount += 1
            Next
            fReturnValue = iCount
        Else

            ' Other series look up group 217 rows whose Attr1 is "<series>-<product>" and whose
            ' Attr2 is "Balance Callout".
            Select Case strFunctionName
                Case "ReturnBalanceCoilCount_TopSash"
                    ' Windquest Series double hung sizes the top sash balance from the bottom sash
                    ' weight.
                    If strSeriesName = "Windquest Series" And strProductName = "Double Hung" Then
                        fSashWeight = CustomValue("CalculateBottomSashWeight", Nothing, oWindow)
                    Else
                        fSashWeight = CustomValue("CalculateTopSashWeight", Nothing, oWindow)
                    End If

                    ' Single quotes in the series and product names are doubled so that they stay
                    ' inside the SQL string literals.
                    Dim strCoilQuery As String = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = " & "217" & " AND Attr1 = '" & Replace(strSeriesName, "'", "''") & "-" & Replace(strProductName, "'", "''") & "' AND Attr2 = 'Balance Callout'"
                    Dim dtBalanceType As DataTable = Nothing
                    CSSharedFunctions.FillAttributeDataset(strCoilQuery, dtBalanceType, oWindow.LibraryObject)

                    ' 999 caps the search, so only rows whose weight is below 999 can be chosen.
                    fMaxLimit = 999

                    For Each dtRow As DataRow In dtBalanceType.Rows

                        If Not dtRow Is Nothing Then
                            Dim strBalancer As String = dtRow.Item("AttrValue")
                            Dim strWeight As String = dtRow.Item("Attr3")
                            ' Keeps the smallest Attr3 weight that is at least the sash weight; on
                            ' equal weights the first row stays because the comparison is strict.
                            ' CSng converts Attr3, so each row's Attr3 has to hold a number.
                            If CSng(strWeight) >= fSashWeight And CSng(strWeight) < fMaxLimit Then
                                fMaxLimit = CSng(strWeight)
                                strBalanceSelector = strBalancer
                            End If
                        End If
                    Next

                    ' Example: a selector of "X/Y" counts 2; the default "-" counts 1.
                    Dim astBalancers() As String = Split(strBalanceSelector, "/")

                    ' Latitude Series separates balancers with "-" instead, so "X-Y" counts 2, and
                    ' the default "-" also counts 2 because it splits into two empty parts.
                    If strSeriesName = "Latitude Series" Then
                        astBalancers = Split(strBalanceSelector, "-")
                    End If

                    Dim iCount As Integer = 0
                    For Each strBalancers As String In astBalancers
                        iCount += 1
                    Next
                    fReturnValue = iCount

                ' Same lookup and counting as the top sash branch, always using the bottom sash
                ' weight.
                Case "ReturnBalanceCoilCount_BottomSash"
                    fSashWeight = CustomValue("CalculateBottomSashWeight", Nothing, oWindow)
                    ' Resets the selector so an unmatched weight again falls back to "-".
                    strBalanceSelector = "-"

                    Dim strCoilQuery As String = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = " & "217" & " AND Attr1 = '" & Replace(strSeriesName, "'", "''") & "-" & Replace(strProductName, "'", "''") & "' AND Attr2 = 'Balance Callout'"
                    Dim dtBalanceType As DataTable = Nothing
                    CSSharedFunctions.FillAttributeDataset(strCoilQuery, dtBalanceType, oWindow.LibraryObject)

                    fMaxLimit = 999

                    For Each dtRow As DataRow In dtBalanceType.Rows

                        If Not dtRow Is Nothing Then
                            Dim strBalancer As String = dtRow.Item("AttrValue")
                            Dim strWeight As String = dtRow.Item("Attr3")
                            If CSng(strWeight) >= fSashWeight And CSng(strWeight) < fMaxLimit Then
                                fMaxLimit = CSng(strWeight)
                                strBalanceSelector = strBalancer
                            End If
                        End If
                    Next

                    Dim astBalancers() As String = Split(strBalanceSelector, "/")

                    If strSeriesName = "Latitude Series" Then
                        astBalancers = Split(strBalanceSelector, "-")
                    End If

                    Dim iCount As Integer = 0
                    For Each strBalancers As String In astBalancers
                        iCount += 1
                    Next
                    fReturnValue = iCount
            End Select
        End If

        Return fReturnValue
    End Function

    ''' <summary>
    ''' Returns the sash rebate width or height (chosen by strLookup) for the top-level window,
    ''' adding a fixed allowance to the glass size according to series, frame model and sash style.
    ''' </summary>
    Private Shared Function CalculateSashRebateSize(ByVal oW As AWindow, ByVal strLookup As String) As Single

        ' Questions, series and product are read from the outermost window, not from the window
        ' passed in.
        Dim oTopLevelWindow As Window = oW
        Do While Not oTopLevelWindow.ParentWindow Is Nothing
            oTopLevelWindow = oTopLevelWindow.ParentWindow
        Loop

        Dim strSeriesName As String
        Dim strFrameSize As String
        Dim strSashStyle As String
        Dim fOverallWidth As Single
        Dim fOverallHeight As Single
        Dim strProductName As String
        Dim fReturnValue As Single = 0

        strFrameSize = GetQuestionCurrentBackEndValue(oTopLevelWindow, "Unit", "Model", True, "")
        strSashStyle = GetQuestionCurrentBackEndValue(oTopLevelWindow, "Unit", "Sash Style", True, "")
        strSeriesName = oTopLevelWindow.SeriesName
        strProductName = CustomString("ReturnWindowProductName", Nothing, oTopLevelWindow)
        fOverallWidth = oTopLevelWindow.Width
        fOverallHeight = oTopLevelWindow.Height

        ' When the first glass exists its size replaces the frame size as the base; otherwise the
        ' frame size is used.
        If oTopLevelWindow.glass.Count <> 0 Then
            If Not oTopLevelWindow.glass(0) Is Nothing Then
                fOverallWidth = oTopLevelWindow.glass(0).Width
                fOverallHeight = oTopLevelWindow.glass(0).Height
            End If
        End If

        Select Case strLookup

            Case "ReturnRebateWidth"

                ' Forgent Series adds 2.515 regardless of model or sash style, e.g. glass 30 wide
                ' gives 32.515.
                If strSeriesName = "Forgent Series" Then
                    fReturnValue = CDbl(fOverallWidth) + 2.515
                    Return fReturnValue
                Else

                    ' Fixed units return the frame width itself, not the glass width plus an
                    ' allowance.
                    If strProductName = "Fixed" Then
                        Return oTopLevelWindow.Width
                    End If

                    ' Only these three frame models get an allowance; any other model, or a sash
                    ' style outside the list, leaves the result at 0.
                    Select Case strFrameSize
                        Case "North American with Fin (3 1/4"") (82.5mm)", "North American No Fin (3 1/4"") (82.5mm)", "European No Fin (2 3/8"") (60mm)"

                            Select Case strSashStyle

                                Case "60mm Z Sash"
                                    ' Example: glass 30 wide with "74mm Z Sash" gives 34.66; 98mm
                                    ' Z and 118mm T both add 6.555.
                                    fReturnValue = CDbl(fOverallWidth) + 3.526
                                Case "74mm Z Sash"
                                    fReturnValue = CDbl(fOverallWidth) + 4.66
                                Case "94mm T Sash"
                                    fReturnValue = CDbl(fOverallWidth) + 4.626
                                Case "98mm Z Sash"
                                    fReturnValue = CDbl(fOverallWidth) + 6.555
                                Case "118mm T Sash"
                                    fReturnValue = CDbl(fOverallWidth) + 6.555

                            End Select
                    End Select

                End If

            ' Height follows the same rules as width, using the glass or frame height as the base.
            Case "ReturnRebateHeight"

                If strSeriesName = "Forgent Series" Then
                    fReturnValue = CDbl(fOverallHeight) + 2.515
                    Return fReturnValue
                Else

                    If strProductName = "Fixed" Then
                        Return oTopLevelWindow.Height
                    End If

                    Select Case strFrameSize
                        Case "North American with Fin (3 1/4"") (82.5mm)", "North American No Fin (3 1/4"") (82.5mm)", "European No Fin (2 3/8"") (60mm)"
                            Select Case strSashStyle
                                Case "60mm Z Sash"
                                    fReturnValue = CDbl(fOverallHeight) + 3.526
                                Case "74mm Z Sash"
                                    fReturnValue = CDbl(fOverallHeight) + 4.66
                                Case "94mm T Sash"
                                    fReturnValue = CDbl(fOverallHeight) + 4.626
                                Case "98mm Z Sash"
                                    fReturnValue = CDbl(fOverallHeight) + 6.555
                                Case "118mm T Sash"
                                    fReturnValue = CDbl(fOverallHeight) + 6.555
                            End Select
                    End Select

                End If

        End Select

        ' Unknown lookups and unmatched model or sash style combinations fall through to 0.
        Return fReturnValue
    End Function

    ''' <summary>
    ''' Splits a multi-slide door's panels into left and right counts; strFunctionName "Left"
    ''' returns the left count, any other value the right count. Non-multi-slide units return 0 for
    ''' both.
    ''' </summary>
    Private Shared Function ReturnMultiSlideDoor_NumberOfLRPanels(ByVal oWindow As AWindow, ByVal strFunctionName As String) As Single
        Dim iReturnValueL As Integer = 0
        Dim iReturnValueR As Integer = 0
        Dim str As String
        Dim fExtraPanel As Single
        Dim oTopLevelWindow As Window = oWindow
        Do While Not oTopLevelWindow.ParentWindow Is Nothing
            oTopLevelWindow = oTopLevelWindow.ParentWindow
        Loop

        ' The hinging code string, read one character per panel, drives the split.
        If CC_IsMultiSlide(oTopLevelWindow) Then
            str = CustomString("ReturnLSUnitHinging", oTopLevelWindow.ParentCommon, oTopLevelWindow)

            ' A hinging code of just "S" returns 0 for both sides.
            If str = "S" Then
                Return 0
            End If

            'Take question "Number of Panels Wide" and substract Active left first character R L S
            If Not oTopLevelWindow.ParentWindowset Is Nothing Then
                ' The panel total comes from the windowset layout question "Number of Panels
                ' Wide"; if either is missing it stays 0.
                If Not oTopLevelWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                    fExtraPanel = oTopLevelWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                End If
            End If
            Dim bIsStat As Boolean = CC_IsAllStat(oTopLevelWindow)
            Dim strStackingDirection As String = GetQuestionCurrentBackEndValue(oTopLevelWindow, "Unit", "Stacking Direction", True, "")
            ' Counts leading "S" or "L" characters until the first other character; those panels
            ' make up the left side. Mid is 1-based, so iChar runs from 1 to the length.
            For iChar As Integer = 1 To str.Length() 'LENGTH NOT TOTAL LENGTH
                If Not (Mid(str, iChar, 1) = "S" Or Mid(str, iChar, 1) = "L") Then
                    Exit For
                Else
                    iReturnValueL = iReturnValueL + 1
                End If
            Next

            ' An all-stationary unit stacking left to right puts no panels on the left.
            If bIsStat And strStackingDirection = "Stack Left to Right - OSV" Then
                iReturnValueL = 0
            End If
            ' Right is the total minus left. Example: hinging "SLR" with 3 panels wide gives L =
            ' 2, R = 1; with the stacking override, L = 0 and R = 3.
            iReturnValueR = CInt(fExtraPanel - iReturnValueL)
        End If
        If strFunctionName = "Left" Then
            Return iReturnValueL
        Else
            Return iReturnValueR
        End If
    End Function

    ''' <summary>
    ''' Looks up a standard reveal depth: it classifies the window into a short code, then reads
    ''' attribute group 253 for that code and the window's series. strFunctionName separates side
    ''' and head reveals where they differ.
    ''' </summary>
    Private Shared Function ReturnStandardRevealForWindow(ByVal oWindow As Window, ByVal strFunctionName As String) As Single

        If Not oWindow Is Nothing Then
            Dim fReturnValue As Single = 0
            Dim strResult As String = ""
            ' Only Heritage Series is classified; every other series leaves the code empty and
            ' returns 0.
            Select Case oWindow.SeriesName
                Case "Heritage Series"
                    Dim bIsDH As Boolean = CC_IsDoubleHung(oWindow)
                    Dim bIsSH As Boolean = CC_IsSingleHung(oWindow)
                    Dim bIsDoubleSHStudio As Boolean = CC_IsDoubleSingleHungStudio(oWindow)
                    Dim bIsDoubleSlider As Boolean = CC_IsDoubleSlider(oWindow)
                    Dim bIsTripleSlider As Boolean = CC_IsTripleSlider(oWindow)
                    Dim bIsDoubleSHTrans As Boolean = CC_IsDoubleSingleHungTransom(oWindow)
                    Dim bIsSwingDoorTrans As Boolean = CC_IsSwingingDoorTransom(oWindow)
                    Dim bIsSlidingDoorTrans As Boolean = CC_IsSlidingDoorTransom(oWindow)
                    Dim bIsIC As Boolean = CC_IsInswingFrenchCasement(oWindow)
                    Dim bIsCasement As Boolean = CC_IsInswingCasement(oWindow)
                    Dim bIsReg As Boolean = CC_IsCasement(oWindow)
                    Dim bIsAwn As Boolean = CC_IsAwning(oWindow)
                    Dim bIsCAT As Boolean = CC_IsCasementAwningTransom(oWindow)
                    Dim bIsCAP As Boolean = CC_IsCasementAwningPicture(oWindow)
                    Dim bIsFC As Boolean = CC_IsFrenchCasement(oWindow)
                    Dim bIsBow As Boolean = CC_IsCasementBow(oWindow)
                    Dim bIsBay As Boolean = CC_IsCasementBay(oWindow)
                    Dim bIsDHBay As Boolean = CC_IsDoubleHungBay(oWindow)
                    Dim bIsSHBay As Boolean = CC_IsSingleHungBay(oWindow)
                    Dim bIsTiltTurn As Boolean = CC_IsTiltTurn(oWindow)
                    Dim bIsExtDoor As Boolean = CC_IsExteriorDoor(oWindow)
                    Dim bIsSlidingDoor As Boolean = CC_IsSlidingDoor(oWindow)
                    Dim bIsFoldingDoor As Boolean = CC_IsFoldingDoorOrWindow(oWindow)
                    Dim strFrameSize As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
                    Dim strDoorType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True, "")
                    Dim strDoorMaterial As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")
                    ' Model text decides Magnum, Old World and Garden-Aire variants by substring
                    ' match.
                    Dim bIsMagnum As Boolean = strFrameSize.Contains("Magnum")
                    Dim bIsOW As Boolean = strFrameSize.Contains("Old World")
                    Dim bIsGarden As Boolean = strFrameSize.Contains("Garden-Aire")

                    ' Windows and transoms are classified here; exterior, sliding and folding
                    ' doors go to the Else branch.
                    If Not bIsExtDoor And Not bIsSlidingDoor And Not bIsFoldingDoor Then
                        ' The ElseIf chain is ordered, so the first matching test wins; a
                        ' casement-family unit gets "CS" even if a later test would also match.
                        If bIsReg Or bIsAwn Or bIsCAT Or bIsCAP Or bIsFC Or bIsBow Or bIsBay Or bIsTiltTurn Then
                            strResult = "CS"

                        ElseIf (bIsDH Or bIsSH Or bIsDoubleSlider Or bIsTripleSlider Or bIsDoubleSHStudio Or bIsDHBay Or bIsSHBay) And Not bIsMagnum And Not bIsOW Or bIsDoubleSHTrans And Not bIsMagnum Then
                            ' Because And binds tighter than Or, this branch is (hung or slider
                            ' types, neither Magnum nor Old World) or (double single-hung transom,
                            ' not Magnum).
                            strResult = "DH"

                        ElseIf bIsCasement Or bIsIC Then
                            strResult = "IC"

                        ElseIf bIsMagnum Then
                            strResult = "MDH"

                        ElseIf bIsOW Then
                            ' Old World double hung has separate codes for side and head reveal.
                            If strFunctionName = "ReturnStandardSideRevealForWindow" Then
                                strResult = "OWDH-SD"
                            Else
                                strResult = "OWDH-HD"
                            End If

                        ElseIf bIsSlidingDoorTrans Then
                            ' Sliding door transoms start with "SPT" and may switch to the
                            ' Garden-Aire variant below.
                            strResult = "SPT"

                            Dim bGardenDoor As Boolean = False
                            Dim bHasRadius As Boolean = False
                            ' Scans every window in the same sub-mull group for a Garden-Aire
                            ' sliding door and for any radius head.
                            Dim smGroup As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)
                            If Not smGroup Is Nothing Then
                                If smGroup.WIDs.Count > 0 Then
                                    For Each oW As AWindow In smGroup.WIDs
                                        If CC_IsSlidingDoor(oW) And GetQuestionCurrentBackEndValue(oW, "Unit", "Model", True, "").Contains("Garden-Aire") Then
                                            bGardenDoor = True
                                        End If
                                        If CC_IsRadiusHead(oW) Then
                                            bHasRadius = True
                                        End If
                                    Next
                                End If
                            End If
                            ' "SPT-GP" applies to the side reveal whenever a Garden-Aire door is
                            ' grouped, and to the head reveal only if a radius head is grouped
                            ' too.
                            If bGardenDoor And (strFunctionName = "ReturnStandardSideRevealForWindow" Or (bHasRadius And strFunctionName = "ReturnStandardHeadRevealForWindow")) Then
                                strResult = "SPT-GP"
                            End If

                        ElseIf bIsSwingDoorTrans And strDoorType = "Inswing" Then
                            ' A swinging door transom whose operation is neither Inswing nor
                            ' Outswing keeps an empty code and returns 0.
                            strResult = "XDT-I"

                        ElseIf bIsSwingDoorTrans And strDoorType = "Outswing" Then
                            strResult = "XDT-O"

                        End If


                    Else
                        ' Steel exterior doors take priority over the operation tests below.
                        If bIsExtDoor And strDoorMaterial.Contains("Steel") Then
                            strResult = "XD-Steel"

                        ElseIf bIsExtDoor And strDoorType = "Inswing" Or bIsSlidingDoor And bIsGarden Then
                            ' Read as (exterior door and Inswing) or (sliding door with a
                            ' Garden-Aire model).
                            strResult = "XD-I"

                        ElseIf bIsExtDoor And strDoorType = "Outswing" Or bIsFoldingDoor Then
                            ' Read as (exterior door and Outswing) or any folding door; everything
                            ' left, such as non-Garden sliding doors, gets "VP".
                            strResult = "XD-O"
                        Else
                            strResult = "VP"
                        End If
                    End If

            End Select

            If strResult <> "" Then

                ' A non-numeric lookup result gives 0 instead of a conversion error.
                Dim strReturn As String = CommonConstants.PK_LookupAttribute(oWindow, "253", strResult, oWindow.SeriesName, "-")
                If IsNumeric(strReturn) Then
                    fReturnValue = CSng(strReturn)
                Else
                    fReturnValue = 0
                End If

            End If

            Return fReturnValue
        Else
            ' Nothing converts to 0 for a Single return, so a missing window yields 0.
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Returns a corner angle in degrees for shaped frames; strWhichAngle "GetGeometricAngleA"
    ''' selects angle A and any other value angle B. Each case builds a right triangle from the
    ''' frame sizes and takes arcsines of side over hypotenuse.
    ''' </summary>
    Private Shared Function CalculateGeometricAngles(ByVal oWindow As AWindow, ByVal strWhichAngle As String) As Single
        Dim fReturnValue As Single = 0
        Dim fSide1 As Single = oWindow.Width
        Dim fSide2 As Single = oWindow.Height

        Select Case oWindow.Shape
            ' Arched and quarter-round shapes use width and height directly as the two legs.
            Case WindowTypes.StandardShapeArched, WindowTypes.StandardShapeBowArched, WindowTypes.StandardShapeQuarterRound
                Dim fSide3 As Single

                ' Example: width 3, height 4 gives hypotenuse 5, angle A = asin(3/5) ≈ 36.87,
                ' angle B ≈ 53.13.
                fSide3 = CType((Math.Sqrt(Math.Pow(oWindow.Width, 2) + Math.Pow(oWindow.Height, 2))), Single)

                If strWhichAngle = "GetGeometricAngleA" Then
                    fReturnValue = ConvertRadiansToDegrees(Asin(fSide1 / fSide3))
                Else
                    fReturnValue = ConvertRadiansToDegrees(Asin(fSide2 / fSide3))
                End If

            Case WindowTypes.StandardShapeTriangle
                Dim fSide3 As Single

                ' A triangle is split at its apex, so half the width is one leg and angle A is
                ' doubled to the full apex angle. Example: width 6, height 4 gives legs 3 and 4,
                ' apex ≈ 73.74, angle B ≈ 53.13.
                fSide1 /= 2
                fSide3 = CType((Math.Sqrt(Math.Pow(fSide1, 2) + Math.Pow(fSide2, 2))), Single)

                If strWhichAngle = "GetGeometricAngleA" Then
                    fReturnValue = ConvertRadiansToDegrees(Asin(fSide1 / fSide3)) * 2
                Else
                    fReturnValue = ConvertRadiansToDegrees(Asin(fSide2 / fSide3))
                End If

            Case WindowTypes.StandardShapeFourSidedAngleTop, WindowTypes.StandardShapeFourSidedAngleBottom
                Dim fSide3 As Single

                fSide1 /= 2
                Dim oShortSide As Dimension = oWindow.Dimensions("Frame Short Side")

                If Not oShortSide Is Nothing Then
                    ' The rise is the height minus the "Frame Short Side" dimension; without that
                    ' dimension the angle stays 0.
                    fSide2 = CType(fSide2 - oShortSide.Value, Single)
                    fSide3 = CType((Math.Sqrt(Math.Pow(fSide1, 2) + Math.Pow(fSide2, 2))), Single)

                    If strWhichAngle = "GetGeometricAngleA" Then
                        fReturnValue = ConvertRadiansToDegrees(Asin(fSide1 / fSide3)) * 2
                    Else
                        ' Angle B adds 90 because the sloped top meets the vertical side, giving
                        ' an obtuse corner.
                        fReturnValue = ConvertRadiansToDegrees(Asin(fSide2 / fSide3)) + 90
                    End If
                End If

            Case WindowTypes.StandardShapeFourSidedLeft
                Dim oShortSide As Dimension = oWindow.Dimensions("Frame Short Side")
                Dim fSide3 As Single

                If Not oShortSide Is Nothing Then
                    fSide2 = CType(fSide2 - oShortSide.Value, Single)
                    fSide3 = CType((Math.Sqrt(Math.Pow(fSide1, 2) + Math.Pow(fSide2, 2))), Single)

                    If strWhichAngle = "GetGeometricAngleA" Then
                        fReturnValue = ConvertRadiansToDegrees(Asin(fSide1 / fSide3))
                    Else
                        fReturnValue = ConvertRadiansToDegrees(Asin(fSide2 / fSide3)) + 90
                    End If
                End If

            Case WindowTypes.StandardShapeFourSidedRight
                Dim fSide3 As Single
                Dim oShortSide As Dimension = oWindow.Dimensions("Frame Short Side")
                Dim oHeadLength As Dimension = oWindow.Dimensions("Frame Head Length")

                If Not oShortSide Is Nothing And Not oHeadLength Is Nothing Then
                    ' The right-sided shape also removes "Frame Head Length" from the width, so
                    ' both dimensions must exist.
                    fSide1 = CType(fSide1 - oHeadLength.Value, Single)
                    fSide2 = CType(fSide2 - oShortSide.Value, Single)
                    fSide3 = CType((Math.Sqrt(Math.Pow(fSide1, 2) + Math.Pow(fSide2, 2))), Single)

                    If strWhichAngle = "GetGeometricAngleA" Then
                        fReturnValue = ConvertRadiansToDegrees(Asin(fSide1 / fSide3)) + 90
                    Else
                        fReturnValue = ConvertRadiansToDegrees(Asin(fSide2 / fSide3)) + 90
                    End If
                End If

            Case WindowTypes.StandardShapeSixSidedGothic
                ' Six-sided gothic shapes use a fixed 45; any shape not listed returns 0.
                fReturnValue = 45
        End Select

        Return fReturnValue
    End Function

    ''' <summary>
    ''' Arcsine built from Atan: asin(x) = atan(x / sqrt(1 - x²)). At x = 1 the divisor is 0, the
    ''' quotient becomes infinity and Atan returns π/2, so a zero-height or zero-width leg still
    ''' gives 90 or 0 degrees.
    ''' </summary>
    Private Shared Function Asin(ByVal x As Single) As Single
        Return CType(Math.Atan(x / Math.Sqrt(-x * x + 1)), Single)
    End Function

    ''' <summary>
    ''' Multiplies by 180/π, e.g. π/4 gives 45.
    ''' </summary>
    Private Shared Function ConvertRadiansToDegrees(ByVal RadianValue As Single) As Single
        Return CType((RadianValue) * (180.0 / Math.PI), Single)
    End Function

    ''' <summary>
    ''' Returns the component length of the radius segment computed for this single window, or 0
    ''' when there is none.
    ''' </summary>
    Private Shared Function GetRadiusArcLength(ByVal oWindow As AWindow, ByVal strFunctionName As String) As Single
        Dim fReturnValue As Single = 0
        Dim acsSegment() As CompSegment = SharedLibrary.CalcComLengthHelpers.GetConfigurationsCompSegs(New WindowList(New AWindow() {oWindow}))
        If Not acsSegment Is Nothing Then
            For Each CSTemp As CompSegment In acsSegment
                ' When several radius segments match, the last one in the array wins.
                If CSTemp.ISRadius > 0 And CSTemp.Orientation = Orientation.Radius Then
                    fReturnValue = CSTemp.CompLength
                End If
            Next
        End If
        Return fReturnValue
    End Function

    ''' <summary>
    ''' Returns the perimeter of the rectangle that bounds all windows of the common object, divided
    ''' by 12.
    ''' </summary>
    Private Shared Function GetWrappingPerimeterFoot(ByVal oCommon As VSACommon)
        ' -999 marks an unset bound; the first window sets all four, and with no windows every
        ' bound stays -999 and the result is 0.
        Dim fLowestX As Single = -999
        Dim fLowestY As Single = -999
        Dim fHighestX As Single = -999
        Dim fHighestY As Single = -999
        Dim fReturnValue As Single

        For Each oWindow As Window In oCommon.Windows

            If fLowestX = -999 Or fLowestX > oWindow.StartX Then
                fLowestX = CSng(oWindow.StartX)
            End If

            If fLowestY = -999 Or fLowestY > oWindow.StartY Then
                fLowestY = CSng(oWindow.StartY)
            End If

            If fHighestX = -999 Or fHighestX < (oWindow.StartX + oWindow.Width) Then
                fHighestX = CSng(oWindow.StartX + oWindow.Width)
            End If

            If fHighestY = -999 Or fHighestY < (oWindow.StartY + oWindow.Height) Then
                fHighestY = CSng(oWindow.StartY + oWindow.Height)
            End If

        Next

        ' Example: windows spanning X 0 to 36 and Y 0 to 48 give 2×36 + 2×48 = 168, then 168 / 12
        ' = 14.
        fReturnValue = (2 * (fHighestX - fLowestX)) + (2 * (fHighestY - fLowestY))
        fReturnValue = fReturnValue / 12
        Return fReturnValue
    End Function

#End Region

End Class
