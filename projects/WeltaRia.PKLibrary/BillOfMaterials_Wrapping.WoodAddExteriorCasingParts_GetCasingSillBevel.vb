' Works out three measurements for wood exterior casing parts: the sill bevel, the casing
' projection and the sill nosing projection. Each function reads the unit's series name, the CC_Is
' unit-type checks and answers from the "Unit" question group and from the parent wrapping's
' "Casing-Jambs-Trim" group, then picks a value from fixed tables keyed by series and profile. A
' "Custom ..." answer can replace the table value, but only when its profile number question is
' visible and non-empty and its numeric question holds a positive value. Every function starts
' from 0 and returns 0 when no rule matches. They only read the window and its wrapping, so they
' can be called in any order.
Imports WeltaRia
Imports WindowClassLibrary

Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

#Region "Wood Add Exterior Casing Parts"

#Region "WoodAddExteriorCasingParts_GetCasingSillBevel"
    ''' <summary>
    ''' Returns the sill bevel. The value starts at 0 and is set by one of two branches: one for
    ''' exterior doors and windows with a floor sill, one for units that are neither doors nor
    ''' folding windows. For example, a Heritage Series unit in the second branch with no custom
    ''' sill nosing returns 14. An interior door without a floor sill matches neither branch and
    ''' returns 0.
    ''' </summary>
    Private Function WoodAddExteriorCasingParts_GetCasingSillBevel(ByVal strCasingProfile As String, ByVal strBackBandProfile As String, ByVal strWhichCasingPart As String, ByRef oWindow As AWindow) As Single
        Dim blnDoor As Boolean, blnSlidingDoor As Boolean, blnExteriorDoor As Boolean, blnSwingDoorTransom As Boolean, blnFoldingWindow As Boolean
        Dim blnIsComplementary As Boolean, blnFloorSill As Boolean
        Dim strSeries As String, strProductTreeName As String, strOperation As String, _
            strSillNosing As String, strDoorSill As String, strSillNosingProfile As String
        Dim sglReturnVal As Single = 0 'In this unit all measurements can be converted to decimal or fraction

        strSeries = oWindow.SeriesName
        strProductTreeName = CustomString("ReturnProductTreeName", Nothing, oWindow)

        blnDoor = CC_IsDoor(oWindow)
        blnSlidingDoor = CC_IsSlidingDoor(oWindow)
        blnExteriorDoor = CC_IsExteriorDoor(oWindow)
        blnSwingDoorTransom = CC_IsSwingingDoorTransom(oWindow)
        blnFoldingWindow = CC_IsFoldingWindow(oWindow)

        strOperation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)

        ' Sill Nosing and Door Sill come from the parent wrapping's answers, not from this unit's
        ' own questions, and are compared below by exact text or by prefix.
        strSillNosing = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing", True)
        strDoorSill = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)

        strSillNosingProfile = GetQuestionCurrentStringValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Custom Sill Nosing Profile#", True).ToUpper
        blnIsComplementary = CC_IsComplementaryProducts(oWindow)

        blnFloorSill = CC_IsWindowWithFloorSill(oWindow)

        ' The floor sill answer is tested below by its "Match Aluminum" prefix and by whether it
        ' contains "Outswing".
        Dim strFloorSill As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Floor Sill on Bottommost Window(s)", True)

        If blnExteriorDoor Or blnFloorSill Then
            ' VistaLuxe units that are not complementary products, and VistaLuxe exterior doors
            ' even when complementary, can only get a bevel through the aluminum test below. A
            ' complementary VistaLuxe floor-sill window that is not an exterior door falls to the
            ' ElseIf instead.
            If strSeries = "VistaLuxe Collection" And (blnIsComplementary = False Or blnExteriorDoor) Then
                ' Here the door sill must equal "Aluminum" exactly, while the ElseIf accepts any
                ' door sill starting with "Aluminum" but only for an Outswing operation.
                If (blnExteriorDoor And strDoorSill = "Aluminum") Or (blnFloorSill And strFloorSill.StartsWith("Match Aluminum")) Then
                    ' 5 is set first and then kept only for casing profiles BU825, BU940 and
                    ' BU941. An aluminum-sill VistaLuxe door with casing BU900 therefore returns
                    ' 0.
                    sglReturnVal = 5
                    Select Case strCasingProfile
                        Case "BU825", "BU940", "BU941"
                            'Nothing
                        Case Else
                            sglReturnVal = 0
                    End Select
                End If
            ElseIf strDoorSill.StartsWith("Mahogany") Or strDoorSill.StartsWith("Oak") Or
                    strDoorSill = "Adjustable Wood Cap" Or strDoorSill = "Custom Species Wood Sill" Or
                        ((strOperation = "Outswing") And strDoorSill.StartsWith("Aluminum")) Or
                                ((strFloorSill.Contains("Outswing")) And strFloorSill.StartsWith("Match Aluminum,")) Then
                ' Reached for other series and for complementary VistaLuxe floor-sill windows.
                ' Wood door sills (Mahogany*, Oak*, Adjustable Wood Cap, Custom Species Wood Sill)
                ' give 5. So does an aluminum door sill on an Outswing unit, or a floor sill
                ' answer that starts with "Match Aluminum," (with the comma) and contains
                ' "Outswing".
                sglReturnVal = 5
            End If
        ElseIf Not (blnDoor) And Not (blnFoldingWindow) Then
            'non-door  windows - add sill
            If strSeries = "Heritage Series" Then
                ' Heritage gets 14 whatever the sill nosing answer, though a valid custom sill
                ' nosing slope below still replaces it.
                sglReturnVal = 14
            ElseIf strSeries = "Ultra Series" Or (strSeries = "VistaLuxe Collection" And blnIsComplementary And blnSwingDoorTransom = False) Then
                ' Only these two exact sill nosing answers give 0. Any other answer, including an
                ' empty one, gives 5.
                If strSillNosing = "3 1/2"" Sill Nosing (BU893/BU894)" Or strSillNosing = "2"" Offset Frame Adapter (BU375)" Then
                    sglReturnVal = 0
                Else
                    sglReturnVal = 5
                End If
            End If

            ' Runs after the series choice, so a valid custom slope replaces 14, 5 or 0 for any
            ' series in this non-door branch. Doors and floor-sill windows never reach it.
            If strSillNosing = "Custom Sill Nosing" Then
                ' The override needs the group to exist and its profile question to be visible and
                ' non-empty; otherwise the series value stands.
                Dim oCasingGroup As QuestionGroup = oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
                If Not oCasingGroup Is Nothing Then
                    Dim oProfileQuestion As Question = oCasingGroup.Questions("Custom Sill Nosing Profile#")
                    If Not oProfileQuestion Is Nothing AndAlso oProfileQuestion.Visible AndAlso oProfileQuestion.CurrentStringValue.Length > 0 Then
                        'Get the Custom Sill Nosing Profile's Slope
                        Dim oSlopeQuestion As Question = oCasingGroup.Questions("Custom Sill Nosing Profile Slope")
                        ' Together the <>0 and >=0 tests require a positive slope, and the last
                        ' test caps it below 90. A slope of 8 is used, while 0 or 90 is ignored
                        ' and the earlier value kept.
                        If Not oSlopeQuestion Is Nothing AndAlso _
                            oSlopeQuestion.CurrentFloatValue <> 0 AndAlso _
                            oSlopeQuestion.CurrentFloatValue >= 0 AndAlso _
                            oSlopeQuestion.CurrentFloatValue < 90 Then

                            'Set the function's returning value (the Custom Sill Nosing Profile's Slope)
                            sglReturnVal = oSlopeQuestion.CurrentFloatValue
                        End If
                    End If
                End If
            End If
        End If
        Return sglReturnVal
    End Function
#End Region

#Region "WoodAddExteriorCasingParts_GetCasingProjection"
    ''' <summary>
    ''' Returns the casing projection. A base comes from a per-series table keyed by casing profile
    ''' and may be replaced by flat casing or custom answers. A back band then adds a fixed amount
    ''' or, if custom, replaces the total. strOrientation matters only for Heritage flat casing.
    ''' Example: Heritage casing 2802 with back band 2828 and no overrides gives 1.0625 + 11/16 =
    ''' 1.75.
    ''' </summary>
    Private Function WoodAddExteriorCasingParts_GetCasingProjection(ByVal strCasingProfile As String, ByVal strBackBandProfile As String, ByVal strWhichCasingPart As String, ByVal strOrientation As String, ByRef oWindow As AWindow) As Single
        Dim blnDoor As Boolean, blnSlidingDoor As Boolean, blnExteriorDoor As Boolean, _
        blnFoldingWindow As Boolean '<--For Custom Exterior Casing purposes
        Dim strSeries As String, strProductTreeName As String, strOperation As String, _
            strDoorSill As String, strSillNosing As String, strExteriorCasing As String, _
             strBackBand As String, strBackBandStandardFlat As String
        Dim sglReturnVal As Single = 0 'In this unit all measurements can be converted to decimal or fraction
        Dim blnFloorSill As Boolean

        strSeries = oWindow.SeriesName
        strProductTreeName = CustomString("ReturnProductTreeName", Nothing, oWindow)

        blnDoor = CC_IsDoor(oWindow)
        blnSlidingDoor = CC_IsSlidingDoor(oWindow)
        blnExteriorDoor = CC_IsExteriorDoor(oWindow)
        blnFoldingWindow = CC_IsFoldingWindow(oWindow)

        strOperation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)

        strSillNosing = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing", True)
        strDoorSill = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)

        'Wood Add's Question
        strExteriorCasing = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)

        strBackBand = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Back Band", True)
        ' The answer "No" sends Heritage casings to the flat casing thickness questions instead of
        ' the Custom Casing check.
        strBackBandStandardFlat = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Standard Flat Casing Thickness", True)

        blnFloorSill = CC_IsWindowWithFloorSill(oWindow)

        If strSeries = "Heritage Series" Then
            Select Case strCasingProfile
                ' An empty Heritage casing profile still gets 1.0625, but the overrides below skip
                ' it. Profiles not listed here leave 0.
                Case ""
                    sglReturnVal = 1.0625
                Case "2802", "2803", "2821", "2825", "2826", "2027", "2029", "2008", "2010", "2012"
                    sglReturnVal = 1.0625
                Case "2824"
                    sglReturnVal = 1.0625 'System say 1 1/16" BUT drawing says 1 1/2"
                Case "2114"
                    sglReturnVal = 1.875
                Case "2115"
                    sglReturnVal = 0.8125
                ' For the composite profile, PartA gives 1.875 and PartB gives 0.8125. Any other
                ' part value keeps 1.875.
                Case "2114+2115"  'for ED038 - Casing 1 section is 1 7/8" and Casing 2 section is 13/16"
                    sglReturnVal = 1.875
                    If strWhichCasingPart = "PartA" Then
                        sglReturnVal = 1.875
                    End If
                    If strWhichCasingPart = "PartB" Then
                        sglReturnVal = 0.8125
                    End If
                Case "2831", "2832", "2836"
                    sglReturnVal = 1.75
            End Select
            If strCasingProfile <> "" Then
                ' The flat casing path and the Custom Casing path exclude each other: when this
                ' answer is "No", the Custom Casing answer is not consulted.
                If strBackBandStandardFlat = "No" Then
                    Dim oCasingGroup As QuestionGroup = oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
                    If Not oCasingGroup Is Nothing Then
                        Dim oQuestion As Question = Nothing
                        ' The general thickness is checked first. It needs a visible question, a
                        ' visible current answer and a FloatValue above 0, and then it replaces
                        ' the table value.
                        oQuestion = oCasingGroup.Questions("Flat Casing Thickness")
                        If Not oQuestion Is Nothing AndAlso oQuestion.Visible AndAlso Not (oQuestion.CurrentAnswer Is Nothing) AndAlso _
                            oQuestion.CurrentAnswer.Visible AndAlso oQuestion.CurrentAnswer.FloatValue > 0 Then
                            'Get the Flat Casing projecttion
                            sglReturnVal = oQuestion.CurrentAnswer.FloatValue
                        End If

                        ' The orientation-specific question is checked after the general one, so
                        ' it wins when both are valid. For example, general 1.0 and head 1.25 with
                        ' orientation "Head" gives 1.25. Orientations other than these four keep
                        ' the general or table value.
                        Select Case strOrientation
                            Case "Sill" 'Top Flat Casing Part
                                oQuestion = oCasingGroup.Questions("Flat Casing Thickness for Sill")
                                If Not oQuestion Is Nothing AndAlso oQuestion.Visible AndAlso Not (oQuestion.CurrentAnswer Is Nothing) AndAlso _
                                    oQuestion.CurrentAnswer.Visible AndAlso oQuestion.CurrentAnswer.FloatValue > 0 Then
                                    'Get the Flat Casing projecttion (the same as the "Flat Casing Thickness" Question)
                                    sglReturnVal = oQuestion.CurrentAnswer.FloatValue
                                End If
                            Case "LeftSide"
                                oQuestion = oCasingGroup.Questions("Flat Casing Thickness for Left Side")
                                If Not oQuestion Is Nothing AndAlso oQuestion.Visible AndAlso Not (oQuestion.CurrentAnswer Is Nothing) AndAlso _
                                    oQuestion.CurrentAnswer.Visible AndAlso oQuestion.CurrentAnswer.FloatValue > 0 Then
                                    'Get the Flat Casing projecttion (the same as the "Flat Casing Thickness" Question)
                                    sglReturnVal = oQuestion.CurrentAnswer.FloatValue
                                End If
                            Case "Head"
                                oQuestion = oCasingGroup.Questions("Flat Casing Thickness for Head")
                                If Not oQuestion Is Nothing AndAlso oQuestion.Visible AndAlso Not (oQuestion.CurrentAnswer Is Nothing) AndAlso _
                                    oQuestion.CurrentAnswer.Visible AndAlso oQuestion.CurrentAnswer.FloatValue > 0 Then
                                    'Get the Flat Casing projecttion (the same as the "Flat Casing Thickness" Question)
                                    sglReturnVal = oQuestion.CurrentAnswer.FloatValue
                                End If
                            Case "RightSide"
                                oQuestion = oCasingGroup.Questions("Flat Casing Thickness for Right Side")
                                If Not oQuestion Is Nothing AndAlso oQuestion.Visible AndAlso Not (oQuestion.CurrentAnswer Is Nothing) AndAlso _
                                    oQuestion.CurrentAnswer.Visible AndAlso oQuestion.CurrentAnswer.FloatValue > 0 Then
                                    'Get the Flat Casing projecttion (the same as the "Flat Casing Thickness" Question)
                                    sglReturnVal = oQuestion.CurrentAnswer.FloatValue
                                End If
                        End Select
                    End If
                ElseIf strExteriorCasing = "Custom Casing" Then '<--For Custom Exterior Casing purposes
                    ' Same override pattern as the other custom profiles: the group exists, the
                    ' profile question is visible and non-empty, and the projection is positive.
                    ' Unlike the bevel slope, there is no upper bound.
                    Dim oCasingGroup As QuestionGroup = oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
                    If Not oCasingGroup Is Nothing Then
                        Dim oProfileQuestion As Question = oCasingGroup.Questions("Custom Exterior Casing Profile#")
                        If Not oProfileQuestion Is Nothing AndAlso oProfileQuestion.Visible AndAlso oProfileQuestion.CurrentStringValue.Length > 0 Then
                            'Get the Custom Exterior Casing Profile's Projection
                            Dim oProjectionQuestion As Question = oCasingGroup.Questions("Custom Exterior Casing Profile Projection")
                            If Not oProjectionQuestion Is Nothing AndAlso _
                                oProjectionQuestion.CurrentFloatValue <> 0 AndAlso _
                                oProjectionQuestion.CurrentFloatValue >= 0 Then

                                'Set the function's returning value (the Custom Exterior Casing Profile's Projection)
                                sglReturnVal = oProjectionQuestion.CurrentFloatValue
                            End If
                        End If
                    End If
                End If
            End If

            ' Only back band 2828 adds anything here: 11/16 = 0.6875, added to whichever casing
            ' value was chosen, flat or custom included.
            Select Case strBackBandProfile
                Case "2828"
                    sglReturnVal += 11 / 16
            End Select
            If strBackBandProfile <> "" Then
                ' The custom back band projection is assigned rather than added, so it becomes the
                ' whole result. The casing value and any 2828 increment are dropped.
                If strBackBand = "Custom Back Band" Then '<--For Custom Back Band purposes
                    Dim oCasingGroup As QuestionGroup = oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
                    If Not oCasingGroup Is Nothing Then
                        Dim oProfileQuestion As Question = oCasingGroup.Questions("Custom Back Band Profile#")
                        If Not oProfileQuestion Is Nothing AndAlso oProfileQuestion.Visible AndAlso oProfileQuestion.CurrentStringValue.Length > 0 Then
                            'Get the Custom Back Band Profile's Projection
                            Dim oProjectionQuestion As Question = oCasingGroup.Questions("Custom Back Band Profile Projection")
                            If Not oProjectionQuestion Is Nothing AndAlso _
                                oProjectionQuestion.CurrentFloatValue <> 0 AndAlso _
                                oProjectionQuestion.CurrentFloatValue >= 0 Then

                                'Set the function's returning value (the Custom Back Band Profile's Projection)
                                sglReturnVal = oProjectionQuestion.CurrentFloatValue
                            End If
                        End If
                    End If
                End If
            End If
        ElseIf strSeries = "Ultra Series" Or strSeries = "VistaLuxe Collection" Then
            ' Fixed values for the listed profiles, where 1/8 evaluates to 0.125. Unlisted
            ' profiles, including an empty one, stay 0.
            Select Case strCasingProfile
                Case "B802", "B822", "BU825", "BU910", "BU911", "BU916", "BU921", "BU940", "BU941"
                    sglReturnVal = 0
                Case "B820", "B821", "B860", "BU900", "BU919", "BU920", "BU924", "BU944"
                    sglReturnVal = 0.07
                Case "BU917"    'AEC Drawing says 2 1/4"-2 3/8" but PK-Window Combo is
                    'based on 1/8" down only
                    sglReturnVal = 1 / 8
                Case "B843", "BU922"
                    sglReturnVal = 0.688
                Case "B842", "B842H", "B842S", "BU864"
                    sglReturnVal = 0.75
                Case "BU865", "BU866", "BU942", "BU929"  'Drawing says 2 7/16"
                    sglReturnVal = 0.752
                Case "B8329"
                    sglReturnVal = 0.875
            End Select

            ' For these series, Custom Casing is the only casing override; the flat casing
            ' thickness questions are not read.
            If strCasingProfile <> "" Then
                'Check if user selecting Custom Exterior Casing
                If strExteriorCasing = "Custom Casing" Then '<--For Custom Exterior Casing purposes
                    Dim oCasingGroup As QuestionGroup = oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
                    If Not oCasingGroup Is Nothing Then
                        Dim oProfileQuestion As Question = oCasingGroup.Questions("Custom Exterior Casing Profile#")
                        If Not oProfileQuestion Is Nothing AndAlso oProfileQuestion.Visible AndAlso oProfileQuestion.CurrentStringValue.Length > 0 Then
                            'Get the Custom Exterior Casing Profile's Projection
                            Dim oProjectionQuestion As Question = oCasingGroup.Questions("Custom Exterior Casing Profile Projection")
                            If Not oProjectionQuestion Is Nothing AndAlso _
                                oProjectionQuestion.CurrentFloatValue <> 0 AndAlso _
                                oProjectionQuestion.CurrentFloatValue >= 0 Then

                                'Set the function's returning value (the Custom Exterior Casing Profile's Projection)
                                sglReturnVal = oProjectionQuestion.CurrentFloatValue
                            End If
                        End If
                    End If
                End If
            End If

            ' The back band amount adds to the casing value. For example, casing BU922 (0.688)
            ' with back band B823 gives 1.376, and BU905 adds 0.594 instead.
            Select Case strBackBandProfile
                Case "B823"
                    sglReturnVal += 0.688 'Drawing is based on nominal 3/8"
                Case "BU905"
                    sglReturnVal += 0.594
            End Select

            ' As for Heritage, a valid custom back band projection replaces the total instead of
            ' adding to it.
            If strBackBandProfile <> "" Then
                If strBackBand = "Custom Back Band" Then '<--For Custom Back Band purposes
                    Dim oCasingGroup As QuestionGroup = oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
                    If Not oCasingGroup Is Nothing Then
                        Dim oProfileQuestion As Question = oCasingGroup.Questions("Custom Back Band Profile#")
                        If Not oProfileQuestion Is Nothing AndAlso oProfileQuestion.Visible AndAlso oProfileQuestion.CurrentStringValue.Length > 0 Then
                            'Get the Custom Back Band Profile's Projection
                            Dim oProjectionQuestion As Question = oCasingGroup.Questions("Custom Back Band Profile Projection")
                            If Not oProjectionQuestion Is Nothing AndAlso _
                                oProjectionQuestion.CurrentFloatValue <> 0 AndAlso _
                                oProjectionQuestion.CurrentFloatValue >= 0 Then

                                'Set the function's returning value (the Custom Back Band Profile's Projection)
                                sglReturnVal = oProjectionQuestion.CurrentFloatValue
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Series other than Heritage, Ultra and VistaLuxe reach here with 0.
        Return sglReturnVal
    End Function
#End Region

#Region "WoodAddExteriorCasingParts_GetSillNosingProjection"
    ''' <summary>
    ''' Returns the sill nosing projection from a per-series table keyed by the profile passed in. A
    ''' valid Custom Sill Nosing projection can replace it. The model and unit-type flags affect
    ''' only profile B8332.
    ''' </summary>
    Private Function WoodAddExteriorCasingParts_GetSillNosingProjection(ByVal strSillNosingProfile As String, ByRef oWindow As AWindow) As Single
        Dim blnDH As Boolean, _
            blnDH_Bay As Boolean, _
            blnDSH_Studio As Boolean, _
            blnDS_Slder As Boolean, _
            blnTS_Slder As Boolean, _
            blnSH As Boolean, _
            blnSH_Bay As Boolean, _
            blnS_SgSlding As Boolean, _
            blnD_SgSlding As Boolean, _
            blnT_SgSlding As Boolean, _
            blnQ_SgSlding As Boolean
        Dim strSeries As String, strModel As String, _
        strSillNosing As String
        Dim sglReturnVal As Single = 0 'In this unit all measurements can be converted to decimal or fraction

        strSeries = oWindow.SeriesName

        ' The model answer is tested only for the substrings "Traditional" and "Sterling".
        strModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        strSillNosing = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing", True)

        ' These unit-type flags feed only the B8332 adjustment below.
        blnDH = CC_IsDoubleHung(oWindow)
        blnSH = CC_IsSingleHung(oWindow)
        blnDSH_Studio = CC_IsDoubleSingleHungStudio(oWindow)
        blnDH_Bay = CC_IsDoubleHungBay(oWindow)
        blnSH_Bay = CC_IsSingleHungBay(oWindow)
        blnDS_Slder = CC_IsDoubleSlider(oWindow)
        blnTS_Slder = CC_IsTripleSlider(oWindow)
        blnS_SgSlding = CC_IsSingleSliding(oWindow)
        blnD_SgSlding = CC_IsDoubleSliding(oWindow)
        blnT_SgSlding = CC_IsTripleSliding(oWindow)
        blnQ_SgSlding = CC_IsQuadSliding(oWindow)


        If strSeries = "Heritage Series" Then
            Select Case strSillNosingProfile
                ' Unlisted Heritage profiles, including an empty one, stay 0.
                Case "2857", "2854"
                    sglReturnVal = 1.234375 'System need this value for inner sill
                Case "2858", "2860", "2855", "2373"
                    sglReturnVal = 2
            End Select

            ' The custom override needs a non-empty profile argument and the exact answer "Custom
            ' Sill Nosing". It then applies the same checks as elsewhere: visible, non-empty
            ' profile number and a positive projection.
            If strSillNosingProfile <> "" Then
                'Check if user selecting Custom Sill Nosing
                If strSillNosing = "Custom Sill Nosing" Then
                    Dim oCasingGroup As QuestionGroup = oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
                    If Not oCasingGroup Is Nothing Then
                        Dim oProfileQuestion As Question = oCasingGroup.Questions("Custom Sill Nosing Profile#")
                        If Not oProfileQuestion Is Nothing AndAlso oProfileQuestion.Visible AndAlso oProfileQuestion.CurrentStringValue.Length > 0 Then
                            'Get the Custom Sill Nosing Profile's Projection
                            Dim oProjectionQuestion As Question = oCasingGroup.Questions("Custom Sill Nosing Profile Projection")
                            If Not oProjectionQuestion Is Nothing AndAlso _
                                oProjectionQuestion.CurrentFloatValue <> 0 AndAlso _
                                oProjectionQuestion.CurrentFloatValue >= 0 Then

                                'Set the function's returning value (the Custom Sill Nosing Profile's Projection)
                                sglReturnVal = oProjectionQuestion.CurrentFloatValue
                            End If
                        End If
                    End If
                End If
            End If
        ElseIf strSeries = "Ultra Series" Or strSeries = "VistaLuxe Collection" Then
            ' Ultra and VistaLuxe fixed values by profile, where 1/8 evaluates to 0.125. Unlisted
            ' profiles stay 0.
            Select Case strSillNosingProfile
                Case "BU375"
                    sglReturnVal = 0
                Case "BU893", "BU894"
                    sglReturnVal = 0.063
                Case "BU824"
                    sglReturnVal = 1 / 8
                Case "BU806"
                    sglReturnVal = 0.291
                Case "B8309"
                    sglReturnVal = 0.3125 '1/4/ * 1.25
                Case "B8310", "B8321"
                    sglReturnVal = 0.814
                Case "B8330"
                    sglReturnVal = 2.078125
                Case "B8332"
                    sglReturnVal = 3.88
                    ' The grouping is (model contains Traditional or Sterling AndAlso a hung,
                    ' slider, studio or bay flag) Or (any sliding flag). Single, double, triple
                    ' and quad sliding units therefore always get 3.88 + 0.005 = 3.885, while hung
                    ' and slider units get it only with one of those model names.
                    If ((strModel.Contains("Traditional") Or strModel.Contains("Sterling")) _
                        AndAlso (blnDH Or blnSH Or blnDS_Slder Or blnTS_Slder Or blnDSH_Studio Or blnDH_Bay Or blnSH_Bay)) _
                        Or (blnS_SgSlding Or blnD_SgSlding Or blnT_SgSlding Or blnQ_SgSlding) Then
                        sglReturnVal += 0.005
                    End If
            End Select

            ' Same custom override as the Heritage branch, applied after the table so it wins
            ' whenever it is valid.
            If strSillNosingProfile <> "" Then
                'Check if user selecting Custom Sill Nosing
                If strSillNosing = "Custom Sill Nosing" Then
                    Dim oCasingGroup As QuestionGroup = oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
                    If Not oCasingGroup Is Nothing Then
                        Dim oProfileQuestion As Question = oCasingGroup.Questions("Custom Sill Nosing Profile#")
                        If Not oProfileQuestion Is Nothing AndAlso oProfileQuestion.Visible AndAlso oProfileQuestion.CurrentStringValue.Length > 0 Then
                            'Get the Custom Sill Nosing Profile's Projection
                            Dim oProjectionQuestion As Question = oCasingGroup.Questions("Custom Sill Nosing Profile Projection")
                            If Not oProjectionQuestion Is Nothing AndAlso _
                                oProjectionQuestion.CurrentFloatValue <> 0 AndAlso _
                                oProjectionQuestion.CurrentFloatValue >= 0 Then

                                'Set the function's returning value (the Custom Sill Nosing Profile's Projection)
                                sglReturnVal = oProjectionQuestion.CurrentFloatValue
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Other series return the initial 0.
        Return sglReturnVal
    End Function
#End Region

#End Region

End Class
