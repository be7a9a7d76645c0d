' These routines decide which casing-related questions and answers are shown for a sub-mull group,
' using the group's units in oSMG.WIDs and answers read from the source wrapping. Most follow one
' pattern: return when the question is Nothing, scan every unit to raise Boolean flags, then show
' the question or hide chosen answers, and often pass the result to ValidateCurrentQuestion. Flags
' only move from False to True inside a scan, so the order of units does not change the outcome.
' Several routines only ever set Visible to True, so when their condition fails the question keeps
' whatever visibility it already had. Most read WIDs(0) first and so expect at least one unit in
' the group.
Imports System.Math
Imports WeltaRia
Imports Microsoft.VisualBasic
Imports WeltaRia.PKLibrary.MullHelpers
Imports System.Linq
Imports VB = Microsoft.VisualBasic
Partial Public Class WrappingQuestionFiltering_Casing
    Inherits VSAPKLibrary


    ''' <summary>
    ''' Shows the drainage system question when the first unit passes CC_IsVistaLuxeAL and any unit
    ''' in the group is lift-and-slide or multi-slide.
    ''' </summary>
    Private Sub Validate_DrainageSystemQuestion(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As SubMullGroup, ByRef oDrainageSystem As Question)
        If oDrainageSystem Is Nothing Then Exit Sub

        ' Only the first unit is checked for the series; the other units are only checked for
        ' slide type in the loop below.
        If CC_IsVistaLuxeAL(oSMG.WIDs(0)) Then
            Dim LiftandSlidePresent As Boolean = False
            Dim MultiSlidePresent As Boolean = False
            Dim i As Integer = 0

            ' Example: units [fixed window, multi-slide] set MultiSlidePresent to True, so the
            ' question is shown even though the first unit is not a slide.
            For i = 0 To oSMG.WIDs.Count - 1
                If CC_IsLiftandSlide(oSMG.WIDs(i)) Then LiftandSlidePresent = True
                If CC_IsMultiSlide(oSMG.WIDs(i)) Then MultiSlidePresent = True
            Next i


            If LiftandSlidePresent Or MultiSlidePresent Then
                oDrainageSystem.Visible = True
            End If
        End If

    End Sub
    ''' <summary>
    ''' Shows the subsill question for the series checked by CC_IsVistaLuxeAL only when no unit in
    ''' the group is any of the five door or slide types tested below.
    ''' </summary>
    Private Sub Validate_SubsillQuestion(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As SubMullGroup, ByRef oSubSill As Question)
        If oSubSill Is Nothing Then Exit Sub

        If CC_IsVistaLuxeAL(oSMG.WIDs(0)) Then
            Dim ExteriorDoorPresent As Boolean = False
            Dim FoldingDoorPresent As Boolean = False
            Dim TigerDoorPresent As Boolean = False
            Dim LiftandSlidePresent As Boolean = False
            Dim MultiSlidePresent As Boolean = False
            Dim i As Integer = 0

            For i = 0 To oSMG.WIDs.Count - 1
                If CC_IsExteriorDoor(oSMG.WIDs(i)) Then ExteriorDoorPresent = True
                If CC_IsFoldingDoor(oSMG.WIDs(i)) Then FoldingDoorPresent = True
                ' A pivot door raises TigerDoorPresent; the flag name and the check name differ,
                ' but both feed the same exclusion.
                If CC_IsPivotDoor(oSMG.WIDs(i)) Then TigerDoorPresent = True
                If CC_IsLiftandSlide(oSMG.WIDs(i)) Then LiftandSlidePresent = True
                If CC_IsMultiSlide(oSMG.WIDs(i)) Then MultiSlidePresent = True
            Next i


            ' All five flags must be False; a single door or slide anywhere in the group keeps the
            ' question in its prior state.
            If Not ExteriorDoorPresent And Not FoldingDoorPresent And Not TigerDoorPresent And Not LiftandSlidePresent And Not MultiSlidePresent Then
                oSubSill.Visible = True
            End If
        End If

    End Sub
    ''' <summary>
    ''' For the series checked by CC_IsVistaLuxeAL this always shows the question, then may hide the
    ''' screw-through-frame preparation answer.
    ''' </summary>
    Private Sub Validate_BuildingConnectionTypeQuestion(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As SubMullGroup, ByRef oBuildingConnectionType As Question)

        If oBuildingConnectionType Is Nothing Then Exit Sub

        If CC_IsVistaLuxeAL(oSMG.WIDs(0)) Then
            Dim PivotDoorPresent As Boolean = False
            Dim NonPivotDoorPresent As Boolean = False
            Dim LiftandSlidePresent As Boolean = False
            ' Visibility is set before the scan, so it does not depend on which unit types are
            ' found.
            oBuildingConnectionType.Visible = True
            Dim itm As Window
            For Each itm In oSMG.WIDs
                ' Every unit falls into exactly one of the pivot or non-pivot flags, so "pivot
                ' only" means every unit in the group is a pivot door.
                If CC_IsPivotDoor(itm) Then
                    PivotDoorPresent = True
                Else
                    NonPivotDoorPresent = True
                End If
                If CC_IsLiftandSlide(itm) Then LiftandSlidePresent = True
            Next

            ' Example: two pivot doors give Pivot True and NonPivot False, so the answer is
            ' hidden; one pivot door plus one fixed window keeps it unless a lift-and-slide is
            ' also present.
            If (PivotDoorPresent And Not NonPivotDoorPresent) Or LiftandSlidePresent Then
                oBuildingConnectionType.Answers.SetVisible(False, "Prep for Screw Through Frame")
            End If

        End If

    End Sub
    ''' <summary>
    ''' Returns when the question is absent, otherwise passes it to ValidateCurrentQuestion with
    ''' Nothing for both the wrapping and the group.
    ''' </summary>
    Private Sub Filter_Scooter(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As SubMullGroup, ByRef oScooter As Question)
        If oScooter Is Nothing Then Exit Sub

        If GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "Unit", "Display Units Helper", False, "") = "VistaLuxe 30"" x 30"" Sample" Then


        End If

        ValidateCurrentQuestion(oScooter, Nothing, Nothing)

    End Sub
    ''' <summary>
    ''' Hides the "Yes" answer of the increase rough opening question when the first unit is any of
    ''' the listed component part kinds; only WIDs(0) is tested.
    ''' </summary>
    Private Sub Validate_IncreaseRO(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As SubMullGroup, ByRef oIncreaseRO As Question)
        If oIncreaseRO Is Nothing Then Exit Sub

        '###############################################################################################################################
        ' Checks if the component is Glazing Bead(456), Operator Cover(654), Extension Jambs(416), Weatherstrip(497),Stops(427),Hardware(653),
        ' Interior Casing or Exterior Casing
        ' if criteria is met then "Yes" answer is made invisible
        '###############################################################################################################################

        If CC_IsComponentPartsStops(oSMG.WIDs(0)) Or CC_IsComponentPartsOperatorCover(oSMG.WIDs(0)) Or CC_IsComponentPartsGlazingBead(oSMG.WIDs(0)) _
        Or CC_IsComponentPartsExtensionJambs(oSMG.WIDs(0)) Or CC_IsComponentPartsWeatherstrip(oSMG.WIDs(0)) Or CC_IsComponentPartsHardware(oSMG.WIDs(0)) Or _
        CC_IsComponentPartsIntCasing(oSMG.WIDs(0)) Or CC_IsComponentPartsExtCasing(oSMG.WIDs(0)) Then
            oIncreaseRO.Answers.Item("Yes").Visible = False
        End If

        ' Unlike the rough opening routines below, this call passes the real wrapping and group
        ' rather than Nothing.
        ValidateCurrentQuestion(oIncreaseRO, SourceWrap, oSMG)

    End Sub
    ''' <summary>
    ''' Shows the rough opening width increase question when the wrapping-level answer to "Increase
    ''' Rough Opening Over Standard" is exactly "Yes".
    ''' </summary>
    Private Sub Validate_ROWidthIncrease(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As SubMullGroup, ByRef oROWidthIncrease As Question)
        If oROWidthIncrease Is Nothing Then Exit Sub

        '###############################################################################################################################
        ' IF "Increase Rough Opening Over Standard" =  Yes then show ROWidthIncrease question
        '###############################################################################################################################
        Dim IncreaseRO As String = GetQuestionCurrentBackEndValue(SourceWrap, "Overall Dimensions", "Increase Rough Opening Over Standard", True, "")
        ' The value comes from SourceWrap, not from a unit, so every group under the same wrapping
        ' gets the same result.
        If IncreaseRO = "Yes" Then
            oROWidthIncrease.Visible = True
        End If

        ValidateCurrentQuestion(oROWidthIncrease, Nothing, Nothing)

    End Sub
    ''' <summary>
    ''' Shows the rough opening height increase question under the same wrapping-level "Yes" and
    ''' keeps the two increases from both being zero.
    ''' </summary>
    Private Sub Validate_ROHeightIncrease(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As SubMullGroup, ByRef oROHeightIncrease As Question)
        If oROHeightIncrease Is Nothing Then Exit Sub

        '###############################################################################################################################
        ' IF "Increase Rough Opening Over Standard" =  Yes then SHOW ROHeightIncrease and CHECK :
        '	IF ROWidthIncrease = 0" - No Increase THEN HIDE the answer "0" - No Increase"
        '###############################################################################################################################
        Dim IncreaseRO As String = GetQuestionCurrentBackEndValue(SourceWrap, "Overall Dimensions", "Increase Rough Opening Over Standard", True, "")
        ' The width answer is read on every call but is only used when the increase answer is
        ' "Yes".
        Dim ROWidthIncrease As String = GetQuestionCurrentBackEndValue(SourceWrap, "Overall Dimensions", "Rough Opening Width Increase", True, "")
        If IncreaseRO = "Yes" Then
            oROHeightIncrease.Visible = True
            ' Example: width set to the no-increase answer hides the matching height answer, so at
            ' least one of the two dimensions must grow.
            If ROWidthIncrease = "0"" - No Increase" Then
                ' The existence check keeps the Visible assignment from running against a missing
                ' answer.
                If Not oROHeightIncrease.Answers("0"" - No Increase") Is Nothing Then
                    oROHeightIncrease.Answers("0"" - No Increase").Visible = False
                End If
            End If
        End If

        ValidateCurrentQuestion(oROHeightIncrease, Nothing, Nothing)

    End Sub
    ''' <summary>
    ''' Shows the overall increased rough opening width question when the wrapping-level increase
    ''' answer is "Yes".
    ''' </summary>
    Private Sub Validate_OverallIncreasedROWidth(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As SubMullGroup, ByRef oOverallIncreasedROWidth As Question)
        If oOverallIncreasedROWidth Is Nothing Then Exit Sub
        '###############################################################################################################################
        ' IF "Increase Rough Opening Over Standard" =  Yes then SHOW OverallIncreasedROWidth
        '###############################################################################################################################
        Dim IncreaseRO As String = GetQuestionCurrentBackEndValue(SourceWrap, "Overall Dimensions", "Increase Rough Opening Over Standard", True, "")
        If IncreaseRO = "Yes" Then
            oOverallIncreasedROWidth.Visible = True
        End If

        ValidateCurrentQuestion(oOverallIncreasedROWidth, Nothing, Nothing)

    End Sub
    ''' <summary>
    ''' Shows the overall increased rough opening height question under the same condition as the
    ''' width question above.
    ''' </summary>
    Private Sub Validate_OverallIncreasedROHeight(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As SubMullGroup, ByRef oOverallIncreasedROHeight As Question)
        If oOverallIncreasedROHeight Is Nothing Then Exit Sub
        '###############################################################################################################################
        ' IF "Increase Rough Opening Over Standard" =  Yes then SHOW OverallIncreasedROHeight
        '###############################################################################################################################
        Dim IncreaseRO As String = GetQuestionCurrentBackEndValue(SourceWrap, "Overall Dimensions", "Increase Rough Opening Over Standard", True, "")
        If IncreaseRO = "Yes" Then
            oOverallIncreasedROHeight.Visible = True
        End If

        ValidateCurrentQuestion(oOverallIncreasedROHeight, Nothing, Nothing)


    End Sub
    ''' <summary>
    ''' Shows the overall screen rough opening width question when any folding door or folding
    ''' window in the group has its screen mounted in an extension jamb with pocket.
    ''' </summary>
    Private Sub Validate_OverallScreenROWidth(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As SubMullGroup, ByRef oOverallScreenROWidth As Question)
        If oOverallScreenROWidth Is Nothing Then Exit Sub

        '###############################################################################################################################
        ' If ANY "Folding Door"("107") or "Folding Window"("108") has Hardware-Accessories: Screen Mounting Location = "Extension Jamb with Pocket" then SHOW 
        '       OverallScreenROWidth
        '###############################################################################################################################
        Dim WindowCheck As Boolean = False
        Dim i As Integer
        Dim ScreenLocation As String

        ' Units other than folding doors or windows are skipped without reading their screen
        ' location.
        For i = 0 To oSMG.WIDs.Count - 1
            If CC_IsFoldingDoorOrWindow(oSMG.WIDs(i)) Then
                ScreenLocation = GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Hardware-Accessories", "Screen Mounting Location", True, "")
                If ScreenLocation = "Extension Jamb with Pocket" Then
                    WindowCheck = True
                    ' One matching unit is enough, so scanning stops at the first match.
                    Exit For
                End If
            End If
        Next

        If WindowCheck Then
            oOverallScreenROWidth.Visible = True
        End If

        ValidateCurrentQuestion(oOverallScreenROWidth, Nothing, Nothing)


    End Sub
    ''' <summary>
    ''' Filters the nailing fin question. The first pass raises one flag per unit kind, series or
    ''' casing case. A second pass, open only to authorized client groupings, decides whether the
    ''' ultra nailing fin answer may stay. Later blocks run in order and can override earlier ones,
    ''' and the lineal or component part check at the end hides the whole question whatever came
    ''' before.
    ''' </summary>
    Private Sub Validate_NailingfinQuestion(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As SubMullGroup, ByRef NailingFin As Question)
        If NailingFin Is Nothing Then Exit Sub

        '###############################################################################################################################
        ' This function filters "Nailing Fin" question
        '###############################################################################################################################

        Dim i As Integer
        Dim j As Integer
        ' Answers placed in this list are passed to CSSHAREDFUNCTIONS.ValidateInternalAnswers at
        ' the end instead of being hidden directly.
        Dim NailingFinAnswersToMakeInvisible As New List(Of String)

        Dim AllCladCasing As Boolean = False
        Dim Classic As Boolean = False
        Dim Ultra As Boolean = False
        Dim Lift As Boolean = False
        Dim Multi As Boolean = False
        Dim Door As Boolean = False
        Dim ScreenTransfer As Boolean = False

        'FSC 4/13/2011
        Dim FSCDoor As Boolean = False
        Dim FSCSwingingDoorTransom As Boolean = False
        Dim FSCSlidingDoor As Boolean = False
        Dim FSCSlidingDoorTransom As Boolean = False

        Dim Lineal As Boolean = False
        Dim ComponentPart As Boolean = False
        Dim VistaLuxe As Boolean = False
        Dim VLAL As Boolean = False
        Dim TigerDoor As Boolean = False
        Dim NewKPanel As Boolean = False
        Dim SlidingDoor As Object = False

        ' The casing, back band and display unit answers come from the wrapping, so they apply
        ' equally to every unit in the group.
        Dim BackBandCasing As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Back Band", True, "")
        'OCD 1162 Ultra Nail fin not used for Flat Casing.
        Dim CasingTrim As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
        Dim NewAllClad As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Display Unit", True, "")
        Dim AllCladProfile As String

        ' Each flag becomes True if any unit in the group matches, so one unit of a kind is enough
        ' to affect the whole group.
        For i = 0 To oSMG.WIDs.Count - 1
            AllCladProfile = GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Clad Profile", True, "")
            If AllCladProfile = "Yes" Then
                AllCladCasing = True
            End If

            If CC_IsLiftandSlide(oSMG.WIDs(i)) Then Lift = True

            If CC_IsMultiSlide(oSMG.WIDs(i)) Then Multi = True

            If CC_IsFoldingDoor(oSMG.WIDs(i)) Then Door = True

            If CC_IsPocketWindow(oSMG.WIDs(i)) Then ScreenTransfer = True

            If CC_IsLinealBulkParts(oSMG.WIDs(i)) Then Lineal = True

            If CC_IsComponentParts(oSMG.WIDs(i)) Then ComponentPart = True

            If CC_IsNewKDoorSteelPanels(oSMG.WIDs(i)) Then TigerDoor = True

            ' The first two series tests are substring matches, while the two after them need the
            ' whole SeriesName to match exactly.
            If oSMG.WIDs(i).SeriesName.Contains("Ultra") Then Ultra = True
            If oSMG.WIDs(i).SeriesName.Contains("Classic") Then Classic = True
            If oSMG.WIDs(i).SeriesName = "VistaLuxe Collection" Then VistaLuxe = True
            If oSMG.WIDs(i).SeriesName = "VistaLuxe Collection AL" Then VLAL = True

            'FSC 4/13/2011
            If CC_IsFSCExteriorDoor(oSMG.WIDs(i)) Then FSCDoor = True
            If CC_IsFSCSwingingDoorTransom(oSMG.WIDs(i)) Then FSCSwingingDoorTransom = True
            If CC_IsFSCSlidingDoor(oSMG.WIDs(i)) Then FSCSlidingDoor = True
            If CC_IsFSCSlidingDoorTransom(oSMG.WIDs(i)) Then FSCSlidingDoorTransom = True


        Next

        'Ultra Nail Fin is only allowed when every unit is an inswing VistaLuxe complementary exterior door or swinging door transom
        Dim AllowUltraNailFin As Boolean = False
        ' Without this authorization AllowUltraNailFin stays False, and the ultra answer is hidden
        ' further down.
        If IsUserAuthorized_ClientGrouping(SourceWrap.clientInfo, "USING ULTRA NAILING FIN") Then
            ' Every unit must pass all four nested tests; Continue For skips the reset below,
            ' while any failing unit falls through, sets False and ends the scan. Example: two
            ' qualifying inswing doors and one fixed window give False. With no units the loop
            ' never runs and the value stays False.
            For j = 0 To oSMG.WIDs.Count - 1
                If CC_IsVistaLuxe(oSMG.WIDs(j)) AndAlso CC_IsComplementaryProducts(oSMG.WIDs(j)) Then
                    If CC_IsExteriorDoor(oSMG.WIDs(j)) OrElse CC_IsSwingingDoorTransom(oSMG.WIDs(j)) Then
                        If GetQuestionCurrentBackEndValue(oSMG.WIDs(j), "Unit", "Operation", True, "") = "Inswing" Then
                            ' CasingTrim is read from the wrapping, so a flat casing or stucco
                            ' return disqualifies every unit at once.
                            If Not ((CasingTrim.Contains("Flat Casing")) Or (CasingTrim.Contains("Stucco Return"))) Then
                                AllowUltraNailFin = True
                                Continue For
                            End If
                        End If
                    End If
                End If
                AllowUltraNailFin = False
                Exit For
            Next
        End If

        ' Because And binds tighter than Or, the lift, screen transfer, back band and casing
        ' exclusions only qualify the Ultra term; a clad profile, a Classic series or an
        ' exact-match VistaLuxe series flag shows the question on its own.
        If AllCladCasing Or Classic Or VistaLuxe Or Ultra And Not (Lift Or ScreenTransfer) _
        And Not ((BackBandCasing.Contains("Yes")) OrElse ((CasingTrim = "3 1/2"" Beaded Casing (BU917)") Or (CasingTrim = "Pavilion Casing (BU864)") Or (CasingTrim = "Stucco Casing (B8329)"))) Then
            NailingFin.Visible = True
            ' Multi-slide groups keep only "Yes" unless the display unit is the corner section
            ' display, in which case they keep only "No".
            If Multi = True And NewAllClad <> "Corner Section Display" Then
                If NailingFin.Answers.Item("No") IsNot Nothing Then
                    NailingFin.Answers.Item("No").Visible = False
                End If
            ElseIf Multi = True And NewAllClad = "Corner Section Display" Then
                If NailingFin.Answers.Item("Yes") IsNot Nothing Then
                    NailingFin.Answers.Item("Yes").Visible = False
                End If
            End If
            ' With that series, some casing chosen and display unit "No", the "No" answer is
            ' hidden so a fin is required.
            If VistaLuxe = True And CasingTrim <> "No Casing" And NewAllClad = "No" Then
                If NailingFin.Answers.Item("No") IsNot Nothing Then
                    NailingFin.Answers.Item("No").Visible = False
                End If
            End If
            'FSC 4/13/2011
            If FSCDoor = True Or FSCSwingingDoorTransom = True Or FSCSlidingDoor = True Or FSCSlidingDoorTransom = True Then
                If NailingFin.Answers.Item("No") IsNot Nothing Then
                    NailingFin.Answers.Item("No").Visible = False
                End If
            End If
        End If

        ' This case overrides the block above: every answer is hidden and only "No" is shown
        ' again. Here the back band must equal "Yes" exactly, where the earlier test used
        ' Contains.
        If Ultra = True AndAlso (CasingTrim = "2"" Mitered Flat Casing (B860/BU924)" And BackBandCasing = "Yes") Then
            NailingFin.Visible = True
            NailingFin.HideAllAnswers()
            If Not NailingFin.Answers.Item("No") Is Nothing Then
                NailingFin.Answers.Item("No").Visible = True
            End If
        End If

        ' For the AL series the question is always shown; "Yes" is hidden at once for multi-slide,
        ' lift-and-slide or folding door groups, and otherwise handed to ValidateInternalAnswers
        ' through the list.
        If VLAL = True Then
            NailingFin.Visible = True

            If Multi = True Or Lift = True Or Door = True Then
                NailingFin.Answers.SetVisible(False, "Yes")
            Else
                NailingFinAnswersToMakeInvisible.Add("Yes")
            End If

        End If

        ' Hides the ultra answer whenever the authorization pass above did not allow it.
        If AllowUltraNailFin = False Then
            NailingFin.Answers.SetVisible(False, "Yes, Use Ultra Nailing Fin")
        End If

        'HIDE Nailing Fin WHEN any LINEAL BULK PARTS or COMPONENT PARTS are present
        If Lineal = True Or ComponentPart = True Then
            NailingFin.Visible = False
        End If

        CSSHAREDFUNCTIONS.ValidateInternalAnswers(oSMG.WIDs(0), NailingFin, NailingFinAnswersToMakeInvisible)

        ValidateCurrentQuestion(NailingFin, SourceWrap, oSMG)

    End Sub
    ''' <summary>
    ''' Filters the floor sill question. One scan counts doors, floor-level non-door units and units
    ''' that allow a floor sill, and tracks vintage, frame style and series flags. The question is
    ''' shown only for door-plus-window or subsill groups. All answers are hidden first, then
    ''' restored through an attribute lookup and the always-available "No Floor Sill". A final step
    ''' may swap the 1 3/4 aluminum answer for the 2 1/4 one.
    ''' </summary>
    Private Sub Validate_FloorSill(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As SubMullGroup, ByRef FloorSill As Question)
        If FloorSill Is Nothing Then Exit Sub

        Dim FloorSillAnswersToMakeInvisible As New List(Of String)
        ' Units whose StartY matches this value count as sitting on the floor; the comparison
        ' below uses CommonConstants.SinglesAreEqual rather than a plain equality test.
        Dim FloorY As Single = CustomValue("ReturnFloorYCoordinate", oSMG.WIDs(0).ParentCommon, oSMG.WIDs(0))
        Dim DoorCount As Integer = 0
        Dim WindowCount As Integer = 0
        Dim SubsillCount As Integer = 0
        Dim IsFieldService As Boolean = CC_IsFieldService(oSMG.WIDs(0))
        Dim IsDevServer As Boolean = CC_IsUserOnDevServer(oSMG.WIDs(0))
        Dim IsTestServer As Boolean = CC_IsUserOnTestServer(oSMG.WIDs(0))
        Dim OtherComponentPresent As Boolean = False
        Dim bMatchAluminum_Outswing_1_3_4_AND_NoFloorSill_Visible As Boolean = False
        Dim bMatchAluminum_Outswing_1_3_4_Visible As Boolean = True
        Dim bMatchAluminum_Outswing_3_8_IS_Visible As Boolean = False
        Dim bMatchAluminum_Outswing_1_3_4_Allowed As Boolean = False
        Dim UnitOperation As String = ""
        Dim UnitFrameThickness As String = ""
        Dim DoorDoorOperation As String = ""
        Dim DoorFrameThickness As String = ""
        Dim VLDoorOperation As String
        Dim DoorVintage As String
        Dim DoorFrameStyle As String

        Dim bComplementaryProduct As Boolean
        Dim DoorOperation As String
        Dim FrameThickness As String
        Dim i As Integer

        'only need to get unit type once
        Dim UnitType As String = GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "Unit", "Unit Type", True, "")

        For i = 0 To oSMG.WIDs.Count - 1
            bComplementaryProduct = CC_IsComplementaryProducts(oSMG.WIDs(i))
            DoorOperation = GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Operation", True, "")
            FrameThickness = GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Frame Thickness", True, "")

            If CC_IsDoor(oSMG.WIDs(i)) Then
                DoorCount = DoorCount + 1
                ' These hold the values of the last door found, because each later door overwrites
                ' them.
                DoorDoorOperation = DoorOperation
                DoorFrameThickness = FrameThickness
            End If

            ' The unit operation and frame thickness keep the first non-empty values seen in the
            ' scan.
            If UnitOperation = "" Then
                UnitOperation = DoorOperation
            End If

            If UnitFrameThickness = "" Then
                UnitFrameThickness = FrameThickness
            End If

            DoorVintage = GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Vintage", True, "")
            ' Any unit with a non-empty vintage other than the two listed clears the flag for
            ' good; an empty vintage leaves it alone. Example: vintages "#618" and "" keep it
            ' True, while adding any other vintage makes it False.
            If DoorVintage <> "" And DoorVintage <> "#618" And DoorVintage <> "#719" Then
                bMatchAluminum_Outswing_1_3_4_Visible = False
            End If

            DoorFrameStyle = GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Frame Style", True, "")
            If DoorFrameStyle = "Accent Plus" Or DoorFrameStyle = "Accent 2.0" Then
                bMatchAluminum_Outswing_3_8_IS_Visible = True
            End If

            ' Only non-door units at floor level are counted as windows, minus two named series
            ' and three Shape codes.
            If Not CC_IsDoor(oSMG.WIDs(i)) Then
                If CommonConstants.SinglesAreEqual(oSMG.WIDs(i).StartY, FloorY) Then
                    'Excludes Latitude, Windquest and certain geometry shapes from count
                    If Not (oSMG.WIDs(i).SeriesName = "Latitude Series" _
                   Or oSMG.WIDs(i).SeriesName = "Windquest Series" _
                   Or CInt(oSMG.WIDs(i).Shape) = 20 Or CInt(oSMG.WIDs(i).Shape) = 25 Or CInt(oSMG.WIDs(i).Shape) = 8) Then
                        WindowCount = WindowCount + 1
                    End If
                End If
            End If

            If CC_IsFloorSillAllowedOnWindow(oSMG.WIDs(i)) Then
                SubsillCount = SubsillCount + 1
            End If

            ' An exact series match enables the attribute lookup below. Complementary products
            ' always allow the 1 3/4 answer; other units of the series allow it only on dev or
            ' test servers and only when their vintage is none of the listed ones.
            If oSMG.WIDs(i).SeriesName = "VistaLuxe Collection" Then
                bMatchAluminum_Outswing_1_3_4_AND_NoFloorSill_Visible = True
                If bComplementaryProduct Then
                    bMatchAluminum_Outswing_1_3_4_Allowed = True
                Else
                    If IsDevServer Or IsTestServer Then
                        If Not (DoorVintage = "Pre-#614" _
                        Or DoorVintage = "Pre-#315" Or DoorVintage = "#315" _
                        Or DoorVintage = "Pre-#1116" Or DoorVintage = "#1116" _
                        Or DoorVintage = "Pre-#217" Or DoorVintage = "#217" _
                        Or DoorVintage = "Pre-#618" Or DoorVintage = "#618" Or DoorVintage = "#719") Then
                            bMatchAluminum_Outswing_1_3_4_Allowed = True
                        End If
                    End If
                End If
            End If

            If CC_IsComponentPartsOtherComponent(oSMG.WIDs(i)) Then
                OtherComponentPresent = True
            End If

        Next

        'only need to loop through if answers are visible
        If ((DoorCount > 0) And WindowCount > 0) Or SubsillCount > 0 Then
            FloorSill.Visible = True
            ' Hiding every answer first means only the lookup pass and "No Floor Sill" can make
            ' answers visible again.
            FloorSill.HideAllAnswers()
            VLDoorOperation = ""
            Dim DoorString As String = "-"
            ' The door and lookup data are prepared only when the two counts match. Example: two
            ' floor windows and two subsill-capable units run the lookup; two windows and one
            ' subsill-capable unit leave only "No Floor Sill".
            If WindowCount = SubsillCount Then
                If bMatchAluminum_Outswing_1_3_4_AND_NoFloorSill_Visible Then
                    VLDoorOperation = "VL"
                End If
                If DoorCount > 0 Then
                    Dim FoundValue As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Door Sill", True, "")
                    ' The key joins the wrapping's door sill answer with the last door's operation
                    ' and frame thickness, separated by "::"; without doors it stays "-".
                    DoorString = FoundValue + "::" + DoorDoorOperation + "::" + DoorFrameThickness
                End If
            End If

            If VLDoorOperation <> "" Then
                Dim ReturnValue As String
                Dim answr As Answer

                For Each answr In FloorSill.Answers
                    ' Each answer's BackendName is looked up and the answer is shown only when the
                    ' lookup returns exactly the string "True".
                    ReturnValue = CommonConstants.PK_LookupAttribute(oSMG.WIDs(0), "389", VLDoorOperation, answr.BackendName, DoorString)
                    If ReturnValue = "True" Then
                        answr.Visible = True
                    End If
                Next
            End If
            '"No Floor Sill" is always available
            FloorSill.Answers.SetVisible(True, "No Floor Sill")
        End If

        ' Placed after the show block, so a single other-component unit hides the question even
        ' when the counts above would show it.
        If OtherComponentPresent Then
            FloorSill.Visible = False
        End If

        ' The 1 3/4 aluminum answer is queued for ValidateInternalAnswers when no unit had a
        ' disqualifying vintage and no unit earned the allowance in the scan.
        If bMatchAluminum_Outswing_1_3_4_Visible = True And bMatchAluminum_Outswing_1_3_4_Allowed = False Then
            FloorSillAnswersToMakeInvisible.Add("Match Aluminum, Outswing, 1 3/4""")
        End If

        'OCD 1285 Set 2 1/4" Aluminum as the default over 1 3/4" if it's allowed. 
        'Do this before translating the data to the backend. Don't need to worry about setting it back to anything. Rep will select whatever they want
        'and then the question will run through this again and set it to whatever is allowed.
        If CSSHAREDFUNCTIONS.QATranslate_IsTranslateAllowed(oSMG.WIDs(0), 18) Then
            ' For complete units or mull kits outside field service, a current 1 3/4 aluminum
            ' answer is replaced by the 2 1/4 one, but only when that answer exists and is
            ' visible.
            If IsFieldService = False And (UnitType = "Complete Unit" Or UnitType = "Mull Kit") Then
                If FloorSill.CurrentAnswer IsNot Nothing Then
                    If FloorSill.CurrentAnswerBackendName = "Match Aluminum, Outswing, 1 3/4""" Then
                        If FloorSill.Answers.Item("Match Aluminum, Outswing, 2 1/4""") IsNot Nothing Then
                            If FloorSill.Answers.Item("Match Aluminum, Outswing, 2 1/4""").Visible = True Then
                                FloorSill.CurrentAnswer = FloorSill.Answers.Item("Match Aluminum, Outswing, 2 1/4""")
                                FloorSill.Answers.SetVisible(True, "Match Aluminum, Outswing, 2 1/4""")
                            End If
                        End If
                    End If
                End If
            ElseIf IsFieldService Then
                ' In field service the answer's AnsweredBy is reset to None instead of being
                ' swapped.
                FloorSill.AnsweredBy = AnsweredBy.None
            End If
        End If

        ' Runs after every visibility change above, so the queued answers are handled against the
        ' final state of the question.
        CSSHAREDFUNCTIONS.ValidateInternalAnswers(oSMG.WIDs(0), FloorSill, FloorSillAnswersToMakeInvisible)

        ValidateCurrentQuestion(FloorSill, SourceWrap, oSMG)

    End Sub

End Class
