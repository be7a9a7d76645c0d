' Works out the exterior casing offset, in the same units as its fixed profile widths, for one
' side of a window's wrapping. The series name picks the method. For Heritage Series it either
' adds a back band offset alone or takes the width from WoodAddExteriorCasingParts_GetCasingWidth
' and subtracts the standard reveal. Ultra Series and VistaLuxe Collection use a fixed table of
' profile widths, an optional custom override and a back band offset, then adjust sill parts by
' window type. Custom values come from the "Casing-Jambs-Trim" question group on the window's
' parent wrapping; any other series returns 0.
Option Strict Off
Option Explicit On

Imports WeltaRia
Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

#Region "Private Functions"

#Region "QD Returns"
#Region "Exterior Casing/Accessories"
    ''' <summary>
    ''' The result starts at 0 and each branch adds to it or replaces it. strOrientation is compared
    ''' against "Sill", "Head", "LeftSide" and "RightSide"; strOption only matters when it is
    ''' "Secondary".
    ''' </summary>
    Private Function WoodAddExteriorCasingParts_GetCasingOffset(ByVal strCasingProfile As String, _
                                            ByVal strBackBandProfile As String, ByVal strOption As String, _
                                            ByVal strWhichCasingPart As String, ByVal strOrientation As String, _
                                            ByRef oWindow As AWindow) As Single

        'Define Variables
        Dim bDoubleHung As Boolean
        Dim bSingleHung As Boolean
        Dim bDoubleHungBay As Boolean
        Dim bSingleHungBay As Boolean
        Dim bDoubleSingleHung As Boolean
        Dim bDoubleSlider As Boolean
        Dim bTripleSlider As Boolean
        Dim bSingleSlider As Boolean
        Dim bDoubleSlide As Boolean
        Dim bTripleSlide As Boolean
        Dim bQuadSlide As Boolean
        Dim strUnitsModel As String = ""
        Dim strBBPosition As String = ""
        Dim strSeriesName As String = ""

        Dim bComplement As Boolean
        Dim bComponentPartKit As Boolean
        Dim strExteriorCasingPosition As String = ""
        Dim strApplyCasing As String = ""

        Dim sngCasingWidth As Single = 0.0

        strSeriesName = oWindow.SeriesName

        ' These window-type flags are read only by the Ultra/VistaLuxe sill adjustment near the
        ' end.
        bDoubleHung = CC_IsDoubleHung(oWindow)
        bSingleHung = CC_IsSingleHung(oWindow)
        bDoubleHungBay = CC_IsDoubleHungBay(oWindow)
        bSingleHungBay = CC_IsSingleHungBay(oWindow)
        bDoubleSingleHung = CC_IsDoubleSingleHungStudio(oWindow)
        bDoubleSlider = CC_IsDoubleSlider(oWindow)
        bTripleSlider = CC_IsTripleSlider(oWindow)
        bSingleSlider = CC_IsSingleSliding(oWindow)
        bDoubleSlide = CC_IsDoubleSliding(oWindow)
        bTripleSlide = CC_IsTripleSliding(oWindow)
        bQuadSlide = CC_IsQuadSliding(oWindow)

        ' The unit model is only checked for the text "Traditional" or "Sterling" in the sill
        ' adjustment.
        strUnitsModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        bComplement = CC_IsComplementaryProducts(oWindow)
        ' These are wrapping-level answers, not window answers. "Custom Casing" turns on the
        ' casing override in the Ultra branch, and "Custom Back Band" turns on the back band
        ' override in both branches.
        strExteriorCasingPosition = GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
        strBBPosition = GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Back Band", True, "")
        strApplyCasing = GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories", True, "")
        bComponentPartKit = CC_IsComponentPartKit(oWindow)

        '********************************************************
        ' 7/15/2010 Heritage Series Changes
        'For Heritage Series there is no dropdown for Casing profile, but only in the UD screen
        'If there is no casing profile (CCCasing1Profile) and only a BB profile (CCBandProfile) is chosen
        If strSeriesName = "Heritage Series" Then
            'If Casing profile is blank, and BB Profile chosen
            If strCasingProfile = "" And strBackBandProfile <> "" Then
                'Add only the BB offset
                Dim sngBBOffset1 As Single = 0.0
                ' Any back band profile other than "2828" starts at an offset of 0 and can only
                ' gain a value from the custom override below.
                Select Case strBackBandProfile
                    Case "2828" : sngBBOffset1 = 0.75
                End Select

                'Get BB UD Offset from casing
                If strBackBandProfile <> "" Then
                    ' The override applies only when the group exists and the profile number
                    ' question is visible and filled in. The offset must also be nonzero and
                    ' non-negative, so only a positive value replaces the default; a negative
                    ' entry keeps the table value.
                    If strBBPosition = "Custom Back Band" Then
                        Dim gQuestionGroup As QuestionGroup = Nothing
                        Dim gQuestion As Question = Nothing
                        Dim gQuestion1 As Question = Nothing
                        gQuestionGroup = oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
                        If Not gQuestionGroup Is Nothing Then
                            gQuestion = gQuestionGroup.Questions("Custom Back Band Profile#")
                            If Not gQuestion Is Nothing Then
                                If gQuestion.Visible Then
                                    If gQuestion.CurrentStringValue.Length > 0 Then
                                        gQuestion1 = gQuestionGroup.Questions("Custom Back Band Profile UD Offset from Casing")
                                        If Not gQuestion1 Is Nothing Then
                                            If gQuestion1.CurrentFloatValue <> 0 Then
                                                If gQuestion1.CurrentFloatValue >= 0 Then sngBBOffset1 = gQuestion1.CurrentFloatValue
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    End If
                End If

                ' The width is still 0 here, so with no casing profile the result is exactly the
                ' back band offset; "2828" alone gives 0.75.
                sngCasingWidth = sngCasingWidth + sngBBOffset1
            Else
                'Otherwise perform regular processing
                sngCasingWidth = WoodAddExteriorCasingParts_GetCasingWidth(strCasingProfile, _
                                                    strBackBandProfile, strOption, strWhichCasingPart, strOrientation, oWindow)

                ' Orientations other than the four named ones keep a reveal of 0, so the width
                ' passes through unchanged.
                Dim sngRevealEdge As Single = 0.0
                Select Case strOrientation
                    Case "Sill", "Head" : sngRevealEdge = CustomValue("ReturnStandardHeadRevealForWindow", oWindow.ParentCommon, oWindow)
                    Case "LeftSide", "RightSide" : sngRevealEdge = CustomValue("ReturnStandardSideRevealForWindow", oWindow.ParentCommon, oWindow)
                End Select
                ' In VB, And binds tighter than Or, so this reads as (2114+2115 and PartA) or
                ' plain 2114. These cases cut the reveal by 1/16; a 0.25 reveal becomes 0.1875.
                If strCasingProfile = "2114+2115" And strWhichCasingPart = "PartA" Or strCasingProfile = "2114" Then sngRevealEdge -= 0.0625
                ' A zero width is left at 0 rather than going negative. For example, a width of
                ' 3.5 with a 0.1875 reveal gives 3.3125.
                If sngCasingWidth <> 0 Then sngCasingWidth -= sngRevealEdge
            End If
            '********************************************************
            'Add for the Ultra Series
        ElseIf strSeriesName = "Ultra Series" Or strSeriesName = "VistaLuxe Collection" Then
            ' Each listed profile has a fixed width, and any unlisted profile leaves 0. An empty
            ' profile yields 21/16 = 1.3125 only for the "Secondary" option, and 0 otherwise.
            Select Case strCasingProfile
                Case ""
                    If strOption = "Secondary" Then sngCasingWidth = 21 / 16
                Case "B842", "B842H", "B842S", "BU825" : sngCasingWidth = 0.055
                Case "BU940", "BU941" : sngCasingWidth = 0.119
                Case "BU864" : sngCasingWidth = 0.969
                Case "BU911", "BU916" : sngCasingWidth = 1
                Case "BU910"
                    sngCasingWidth = 1
                    ' A secondary BU910 uses 11/64 = 0.171875 in place of 1.
                    If strOption = "Secondary" Then sngCasingWidth = 11 / 64
                Case "BU900" : sngCasingWidth = 1.005
                Case "B802" : sngCasingWidth = 1.188
                Case "BU919" : sngCasingWidth = 1.302
                Case "BU924" : sngCasingWidth = 1.303
                Case "B820", "B860" : sngCasingWidth = 1.308
                Case "BU865", "BU866", "BU929", "BU942" : sngCasingWidth = 1.317
                Case "B8329"
                    sngCasingWidth = 1.533
                    If strOption = "Secondary" Then sngCasingWidth = 0.345
                Case "BU944" : sngCasingWidth = 2.376
                Case "BU917" : sngCasingWidth = 2.751
                Case "BU920", "BU921" : sngCasingWidth = 2.752
                Case "B821", "B822" : sngCasingWidth = 2.757
                Case "B843", "BU922" : sngCasingWidth = 3.502
            End Select
            'Add custom offset to the Casing
            If strCasingProfile <> "" Then
                ' This override runs only when a casing profile is chosen. It needs the same
                ' visibility, filled-in and positive-value checks as the back band override, and
                ' it replaces the table width instead of adding to it.
                If strExteriorCasingPosition = "Custom Casing" Then
                    Dim gQuestionGroup As QuestionGroup = Nothing
                    Dim gQuestion As Question = Nothing
                    Dim gQuestion1 As Question = Nothing
                    gQuestionGroup = oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
                    If Not gQuestionGroup Is Nothing Then
                        gQuestion = gQuestionGroup.Questions("Custom Exterior Casing Profile#")
                        If Not gQuestion Is Nothing Then
                            If gQuestion.Visible Then
                                If gQuestion.CurrentStringValue.Length > 0 Then
                                    gQuestion1 = gQuestionGroup.Questions("Custom Exterior Casing Profile UD Offset")

                                    If Not gQuestion1 Is Nothing Then
                                        If gQuestion1.CurrentFloatValue <> 0 Then
                                            If gQuestion1.CurrentFloatValue > 0 Then sngCasingWidth = gQuestion1.CurrentFloatValue
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Only B823 and BU905 carry a built-in back band offset of 0.75; other back bands rely
            ' on the custom override.
            Dim sngBBOffset1 As Single = 0.0
            Select Case strBackBandProfile
                Case "B823", "BU905" : sngBBOffset1 = 0.75
            End Select

            'Get BB UD Offset from casing
            If strBackBandProfile <> "" Then
                ' Here, as in the Heritage branch, zero or negative UD offsets are ignored,
                ' leaving the table value.
                If strBBPosition = "Custom Back Band" Then
                    Dim gQuestionGroup As QuestionGroup = Nothing
                    Dim gQuestion As Question = Nothing
                    Dim gQuestion1 As Question = Nothing
                    gQuestionGroup = oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
                    If Not gQuestionGroup Is Nothing Then
                        gQuestion = gQuestionGroup.Questions("Custom Back Band Profile#")
                        If Not gQuestion Is Nothing Then
                            If gQuestion.Visible Then
                                If gQuestion.CurrentStringValue.Length > 0 Then
                                    gQuestion1 = gQuestionGroup.Questions("Custom Back Band Profile UD Offset from Casing")
                                    If Not gQuestion1 Is Nothing Then
                                        If gQuestion1.CurrentFloatValue <> 0 Then
                                            If gQuestion1.CurrentFloatValue >= 0 Then sngBBOffset1 = gQuestion1.CurrentFloatValue
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If


            End If

            ' The back band offset is added on top of the casing width. For example, B802 with
            ' B823 gives 1.188 + 0.75 = 1.938.
            sngCasingWidth = sngCasingWidth + sngBBOffset1
            ' Sill parts get a small extra amount, except when only a back band is chosen with no
            ' casing. Hung, bay and double/triple slider windows add 1/64 only for Traditional or
            ' Sterling models. Single, double, triple and quad sliding windows always add 1/32.
            ' Because of the ElseIf, a window that matches the first group never gets the 1/32.
            If strOrientation = "Sill" And Not (strCasingProfile = "" And strBackBandProfile <> "") Then
                If bDoubleHung Or bSingleHung Or bDoubleSlider Or bTripleSlider Or bDoubleSingleHung Or bDoubleHungBay Or bSingleHungBay Then
                    If strUnitsModel.Contains("Traditional") Or strUnitsModel.Contains("Sterling") Then sngCasingWidth = sngCasingWidth + 1 / 64
                ElseIf bSingleSlider Or bDoubleSlide Or bTripleSlide Or bQuadSlide Then
                    sngCasingWidth = sngCasingWidth + 1 / 32
                End If
            End If

        End If

        ' Series names other than the three handled above fall through with the initial 0.
        Return sngCasingWidth

    End Function

#End Region

#End Region
#End Region

End Class
