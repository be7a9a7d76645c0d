' Decides whether the screen colour question is shown for a product and which of its colour
' answers are offered, then settles the current answer. Validate_ScreenColorQuestion reads
' back-end answers from the Species-Finish-Color, Hardware-Accessories, Unit and Component Parts
' pages and a set of CC_ product tests. It then branches on the screen choice, and after that on
' product, exterior frame finish and series, to pick the tables passed to
' ValidateColorAnswersFromTable. A fixed sequence of later overrides hides or re-shows the
' question and trims or remaps answers for special cases such as outswing units, screen astragals,
' stand-alone component screens and units flagged by CC_Is4500. Extra answer names gathered along
' the way go, with the question, to ValidateInternalAnswers, and ValidateCurrentQuestion runs
' last.
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Species_Finish_Color
    Inherits VSAPKLibrary
    ''' <summary>
    ''' ScreenColor is passed ByRef but is never reassigned; every change goes through its Visible
    ''' flag, its answers and CurrentAnswer. strSeries is ByVal, so replacing it with the component
    ''' series below affects only this call. strProduct is compared against fixed product names such
    ''' as "Casement", "Awning", "FrenchCasement", "DoubleHung" and "SingleHung".
    ''' </summary>
    Private Sub Validate_ScreenColorQuestion(ByVal SourceWindow As AWindow, ByVal strProduct As String, ByVal strSeries As String, ByRef ScreenColor As Question)
        ' A missing question or the "VistaLuxe Collection AL" series returns at once, so neither
        ' the table filtering nor the final ValidateInternalAnswers and ValidateCurrentQuestion
        ' calls run for it. Every later access to ScreenColor relies on this guard.
        If ScreenColor Is Nothing Or strSeries = "VistaLuxe Collection AL" Then Exit Sub
        Dim IsFoldingdoororWindow, IsCManufactured, IsAwning, IsCasement, IsForgent, IsFSCSlidingDoor, IsFSCExteriorDoor As Boolean
        Dim IsSlidingDoor, IsComponentPartsStopsOperatorCover, IsVentingSidelite, IsSpringScreenConversionKit, IsVinyl As Boolean
        Dim IsScreenOnExterior, IsLooseScreenAstragal, IsStandAloneComponentPartsScreen, IsMultiSlide, IsStandAloneComponentParts As Boolean
        Dim IsOnDevServer, IsXLCasement As Boolean
        Dim strSashType, strMatlType, strScreenType, strFilmFrameColor, strInteriorColor As String
        Dim strFilmSashColor, strMatchAllInteriorColors, strMatchAllExteriorColors As String
        ' Extra answer names gathered by the branches below. Nothing reads the list until it is
        ' passed to ValidateInternalAnswers at the end, so additions from several branches
        ' accumulate, and a name such as "1st Custom Color" can appear twice when two branches
        ' that each add it both run.
        Dim strForgentAnswers As New List(Of String)
        Dim strComponentSeries, strExteriorFrameFinish, strExteriorSashFinish, strComponentPart As String
        Dim strOperation, strUnitType, strServiceUnitType, strModel, strComponentPartDescription, strForExteriorUnitFinish As String
        Dim strScreenChoice, strUltraScreenChoice, strQuestionBackEndName, strAstragalColor As String
        Dim strReturnPleatedRetractableSlidingScreenType As String
        Dim blVisible, blUseScreenColorTable As Boolean

        ' Despite its name, this variable holds the "Match All Exterior Colors" answer; it is the
        ' value tested when a metal or painted exterior finish is chosen.
        strMatchAllInteriorColors = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Match All Exterior Colors", True)
        strExteriorFrameFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish", True)
        strExteriorSashFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Finish", True)
        ' strScreenChoice drives the main Select Case below; an empty answer is treated like a
        ' no-screen or prep-only choice.
        strScreenChoice = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen", True)
        strUltraScreenChoice = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Ultra Screen", True)
        strAstragalColor = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "#144 Screen", True)
        strInteriorColor = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Finish", True)
        strMatlType = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Finish", True)
        strSashType = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Sash Finish", True)
        strFilmFrameColor = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Film Frame Color", True)
        strFilmSashColor = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Film Sash Color", True)
        strMatchAllExteriorColors = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Match All Interior Colors", True)
        strOperation = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True)
        strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        strModel = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        strComponentPart = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part", True)
        strComponentPartDescription = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Product", True)
        ' The unit-level exterior finish, read only by the stand-alone component screen block to
        ' add the Anodized or Mica tables.
        strForExteriorUnitFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "For Exterior Unit Finish", True)

        IsFoldingdoororWindow = CC_IsFoldingDoorOrWindow(SourceWindow)
        IsSlidingDoor = CC_IsSlidingDoor(SourceWindow)
        IsVinyl = CC_IsVinyl(SourceWindow)
        ' IsCManufactured holds the CC_Is4500 result; it selects the 4500 feature tables and the
        ' answer remapping near the end.
        IsCManufactured = CC_Is4500(SourceWindow)
        IsForgent = CC_IsForgent(SourceWindow)
        IsComponentPartsStopsOperatorCover = CC_IsComponentPartsStopsOperatorCover(SourceWindow)
        IsXLCasement = CC_IsXLCasement(SourceWindow)
        IsCasement = CC_IsCasement(SourceWindow)
        IsAwning = CC_IsAwning(SourceWindow)
        IsSpringScreenConversionKit = CC_IsSpringScreenConversionKit(SourceWindow)
        IsVentingSidelite = CC_IsVentingSidelite(SourceWindow)
        IsStandAloneComponentPartsScreen = CC_IsStandAloneComponentPartsScreen(SourceWindow)
        IsStandAloneComponentParts = CC_IsStandAloneComponentParts(SourceWindow)
        IsFSCSlidingDoor = CC_IsFSCSlidingDoor(SourceWindow)
        IsFSCExteriorDoor = CC_IsFSCExteriorDoor(SourceWindow)
        IsOnDevServer = CC_IsUserOnDevServer(SourceWindow)
        IsScreenOnExterior = CC_IsScreenOnExterior(SourceWindow)
        IsLooseScreenAstragal = CC_IsLooseScreenAstragal(SourceWindow)
        ' The component series is read for every unit, but only the stand-alone screen block tests
        ' it, to tell Teutonic components apart.
        strComponentSeries = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Series", True)
        ' strServiceUnitType starts as the Unit Type answer but becomes "Any Replacement Item" in
        ' field service. The "Complete Unit"/"Mull Kit" tests below then fail, so the named
        ' standard colours are never added to strForgentAnswers for field-service orders.
        strServiceUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        If CC_IsFieldService(SourceWindow) Then strServiceUnitType = "Any Replacement Item"
        ' blVisible turns True only when the Viewport/Garden-Aire restricted list is applied. It
        ' then stops the stand-alone component screen block near the end from replacing that list.
        blVisible = False

        ' For a stand-alone component screen, model and series come from the Component Parts page
        ' instead of the unit. A description containing "Sliding Screen" forces the screen choice
        ' to "Sliding Screen", so later tests on the choice, such as the Viewport restriction,
        ' treat it as one.
        If IsStandAloneComponentPartsScreen Then
            strModel = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Model", True)
            strSeries = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Series", True)
            If strComponentPartDescription.Contains("Sliding Screen") Then strScreenChoice = "Sliding Screen"
        End If

        ' Choices listed in the first Case, including an empty answer, have an empty body: no
        ' table is applied and Visible is not changed here, though the overrides after the Select
        ' still run.
        Select Case strScreenChoice
            Case "No Screen", "No Screen - No Prep", "Swinging Screen Prep", "Retractable Screen Prep", "Prep Only", "Sliding Screen Prep", "Double Sliding Screen Prep",
                    "Full Screen Prep Only", "Half Screen Prep Only", ""

            ' The pleated type comes from the ReturnPleatedRetractableSlidingScreenType custom
            ' string. "Brio T-Kit" and "Brio L-Kit" share the Brio table, "Genius ZigZag" uses
            ' ZigZag, and any other value leaves the question visible with no table applied.
            Case "Pleated Retractable Sliding Screen"
                ScreenColor.Visible = True
                strReturnPleatedRetractableSlidingScreenType = CustomString("ReturnPleatedRetractableSlidingScreenType", SourceWindow.ParentCommon, SourceWindow)
                If strReturnPleatedRetractableSlidingScreenType = "Brio T-Kit" Or strReturnPleatedRetractableSlidingScreenType = "Brio L-Kit" Then
                    ValidateColorAnswersFromTable(SourceWindow, "Brio", ScreenColor)
                ElseIf strReturnPleatedRetractableSlidingScreenType = "Genius ZigZag" Then
                    ValidateColorAnswersFromTable(SourceWindow, "ZigZag", ScreenColor)
                End If
            Case Else
                ' Retractable and wrap screens on casement, awning, double-hung and single-hung
                ' products skip this whole branch. A retractable screen is instead handled after
                ' the Select by the Retractable Screen block.
                If Not ((strScreenChoice = "Retractable Screen" Or strScreenChoice.Contains("Wrap Screen")) And (strProduct = "Casement" Or strProduct = "Awning" Or strProduct = "DoubleHung" Or strProduct = "SingleHung")) Then
                    ' Outswing-style casements (Casement, Awning, FrenchCasement, or an outswing
                    ' venting sidelite) take the casement table path in the Else part. Every other
                    ' product filters by exterior frame finish, and so do inswing casements and
                    ' inswing French casements even though their product name matches. Example:
                    ' strProduct "Casement" with CC_IsInswingCasement True goes to the finish
                    ' path.
                    If Not (strProduct = "Casement" Or strProduct = "Awning" Or strProduct = "FrenchCasement" Or (IsVentingSidelite And strOperation = "Outswing")) Or CC_IsInswingCasement(SourceWindow) Or CC_IsInswingFrenchCasement(SourceWindow) Then
                        ' Metal and painted finishes pick a table named after the finish itself.
                        ' Any other finish, including an empty one, falls to Case Else and uses
                        ' K-Kron2 or the vinyl tables.
                        Select Case strExteriorFrameFinish
                            Case "K-Kron2", "Anodized", "Polyester", "70% Fluoropolymer", "Mica 70% Fluoropolymer", "Painted"
                                ' When Match All Exterior Colors is not "No" and frame and sash
                                ' finishes agree, nothing in this case runs and the question's
                                ' visibility is left as it was. Example: an "Anodized" frame with
                                ' a "Painted" sash shows the question even when all colours are
                                ' matched.
                                If strMatchAllInteriorColors = "No" Or strExteriorFrameFinish <> strExteriorSashFinish Then
                                    ScreenColor.Visible = True
                                    ValidateColorAnswersFromTable(SourceWindow, strExteriorFrameFinish, ScreenColor)
                                    ' Complete units and mull kits add the finish's named standard
                                    ' colours. Of these finishes, only Mica and Anodized also add
                                    ' the five custom colour slots, and they add them for every
                                    ' service unit type, field service included.
                                    If strExteriorFrameFinish = "70% Fluoropolymer" Or strExteriorFrameFinish = "K-Kron2" Then
                                        If strServiceUnitType = "Complete Unit" Or strServiceUnitType = "Mull Kit" Then
                                            strForgentAnswers.Add("Antique Red")
                                            strForgentAnswers.Add("Bay Leaf")
                                            strForgentAnswers.Add("Butterscotch")
                                            strForgentAnswers.Add("Cape Cod")
                                            strForgentAnswers.Add("Frosted Jade")
                                            strForgentAnswers.Add("Kiwi")
                                            strForgentAnswers.Add("Manchester")
                                            strForgentAnswers.Add("Merlot")
                                            strForgentAnswers.Add("Patriotic Blue")
                                            strForgentAnswers.Add("Pumpkin Spice")
                                            strForgentAnswers.Add("Waterford")
                                        End If
                                    ElseIf strExteriorFrameFinish = "Mica 70% Fluoropolymer" Then
                                        If strServiceUnitType = "Complete Unit" Or strServiceUnitType = "Mull Kit" Then
                                            strForgentAnswers.Add("Autumn Spice")
                                            strForgentAnswers.Add("Cafe Noir")
                                            strForgentAnswers.Add("Cashmere Pearl")
                                            strForgentAnswers.Add("Driftwood")
                                            strForgentAnswers.Add("Espresso")
                                            strForgentAnswers.Add("Golden Harvest")
                                            strForgentAnswers.Add("Hazelnut")
                                            strForgentAnswers.Add("Pearlescent White")
                                            strForgentAnswers.Add("Pesto")
                                        End If
                                        strForgentAnswers.Add("1st Custom Color")
                                        strForgentAnswers.Add("2nd Custom Color")
                                        strForgentAnswers.Add("3rd Custom Color")
                                        strForgentAnswers.Add("4th Custom Color")
                                        strForgentAnswers.Add("5th Custom Color")
                                    ElseIf strExteriorFrameFinish = "Anodized" Then
                                        If strServiceUnitType = "Complete Unit" Or strServiceUnitType = "Mull Kit" Then
                                            strForgentAnswers.Add("Auburn")
                                            strForgentAnswers.Add("Light Bronze")
                                            strForgentAnswers.Add("Medium Bronze")
                                        End If
                                        strForgentAnswers.Add("1st Custom Color")
                                        strForgentAnswers.Add("2nd Custom Color")
                                        strForgentAnswers.Add("3rd Custom Color")
                                        strForgentAnswers.Add("4th Custom Color")
                                        strForgentAnswers.Add("5th Custom Color")
                                    End If

                                    ' FSC doors with the "Complementary Forgent - Wood" model get
                                    ' the Ultra Forgent Screen table applied after the finish
                                    ' table.
                                    If (IsFSCExteriorDoor Or IsFSCSlidingDoor) And strModel = "Complementary Forgent - Wood" Then
                                        ValidateColorAnswersFromTable(SourceWindow, "Ultra Forgent Screen", ScreenColor)
                                    End If
                                    ' For Polyester outside field service, Hartford Green is
                                    ' hidden. If it was the current answer, the selection is first
                                    ' moved to Undecided when that answer exists, so it does not
                                    ' stay on a hidden answer. Each Answers.Item result is checked
                                    ' for Nothing before use, which is how absent answers are
                                    ' skipped.
                                    If strExteriorFrameFinish = "Polyester" And Not CC_IsFieldService(SourceWindow) AndAlso Not ScreenColor.Answers.Item("Hartford Green") Is Nothing Then
                                        If Not ScreenColor.CurrentAnswer Is Nothing AndAlso ScreenColor.CurrentAnswer Is ScreenColor.Answers.Item("Hartford Green") Then
                                            If Not ScreenColor.Answers.Item("Undecided") Is Nothing Then ScreenColor.CurrentAnswer = ScreenColor.Answers.Item("Undecided")
                                        End If
                                        ScreenColor.Answers.Item("Hartford Green").Visible = False
                                    End If
                                End If
                            ' Non-vinyl units use the K-Kron2 table with its standard colours.
                            ' Vinyl units use the Vinyl table for exterior doors or the Coated
                            ' table otherwise, and 4500-flagged units then get a feature table
                            ' chosen by screen choice.
                            Case Else
                                ScreenColor.Visible = True

                                If Not CC_IsVinyl(SourceWindow) Then
                                    ValidateColorAnswersFromTable(SourceWindow, "K-Kron2", ScreenColor)
                                    If strServiceUnitType = "Complete Unit" Or strServiceUnitType = "Mull Kit" Then
                                        strForgentAnswers.Add("Antique Red")
                                        strForgentAnswers.Add("Bay Leaf")
                                        strForgentAnswers.Add("Butterscotch")
                                        strForgentAnswers.Add("Cape Cod")
                                        strForgentAnswers.Add("Frosted Jade")
                                        strForgentAnswers.Add("Kiwi")
                                        strForgentAnswers.Add("Manchester")
                                        strForgentAnswers.Add("Merlot")
                                        strForgentAnswers.Add("Patriotic Blue")
                                        strForgentAnswers.Add("Pumpkin Spice")
                                        strForgentAnswers.Add("Waterford")
                                    End If
                                Else
                                    If CC_IsExteriorDoor(SourceWindow) Then
                                        ValidateColorAnswersFromTable(SourceWindow, "Vinyl", ScreenColor)
                                    Else
                                        ValidateColorAnswersFromTable(SourceWindow, "Coated", ScreenColor)
                                    End If
                                    ' After the 4500 Screen Feature table, a current answer of
                                    ' R.Sandstone or Sandstone becomes Sand and M.White becomes
                                    ' White. Each move happens only when both the old and the
                                    ' replacement answers exist.
                                    If IsCManufactured And strScreenChoice = "Screen" Then
                                        ValidateColorAnswersFromTable(SourceWindow, "4500 Screen Feature", ScreenColor)
                                        strForgentAnswers.Add("1st Custom Color")
                                        If Not ScreenColor.Answers.Item("R.Sandstone") Is Nothing AndAlso Not ScreenColor.CurrentAnswer Is Nothing AndAlso ScreenColor.CurrentAnswer Is ScreenColor.Answers.Item("R.Sandstone") AndAlso Not ScreenColor.Answers.Item("Sand") Is Nothing Then ScreenColor.CurrentAnswer = ScreenColor.Answers.Item("Sand")
                                        If Not ScreenColor.Answers.Item("Sandstone") Is Nothing AndAlso Not ScreenColor.CurrentAnswer Is Nothing AndAlso ScreenColor.CurrentAnswer Is ScreenColor.Answers.Item("Sandstone") AndAlso Not ScreenColor.Answers.Item("Sand") Is Nothing Then ScreenColor.CurrentAnswer = ScreenColor.Answers.Item("Sand")
                                        If Not ScreenColor.Answers.Item("M.White") Is Nothing Then
                                            If Not ScreenColor.CurrentAnswer Is Nothing AndAlso ScreenColor.CurrentAnswer Is ScreenColor.Answers.Item("M.White") AndAlso Not ScreenColor.Answers.Item("White") Is Nothing Then ScreenColor.CurrentAnswer = ScreenColor.Answers.Item("White")
                                        End If
                                    ElseIf IsCManufactured And strScreenChoice = "Retractable Screen" Then
                                        ValidateColorAnswersFromTable(SourceWindow, "4500 Screen Feature RET", ScreenColor)
                                        strForgentAnswers.Add("1st Custom Color")
                                    ElseIf IsCManufactured And IsFSCSlidingDoor And strScreenChoice = "Sliding Screen" Then
                                        ValidateColorAnswersFromTable(SourceWindow, "Forgent Screen", ScreenColor)
                                        strForgentAnswers.Add("1st Custom Color")
                                        strForgentAnswers.Add("Silver")
                                        strForgentAnswers.Add("Moondance")
                                    ElseIf IsCManufactured And IsSlidingDoor And strScreenChoice = "Sliding Screen" Then
                                        ValidateColorAnswersFromTable(SourceWindow, "4500-SP", ScreenColor)
                                        strForgentAnswers.Add("1st Custom Color")
                                        ' Once the 4500-SP table is applied, a current answer of
                                        ' Beige is moved to Sand when both answers exist.
                                        If Not ScreenColor.Answers.Item("Beige") Is Nothing AndAlso Not ScreenColor.CurrentAnswer Is Nothing AndAlso ScreenColor.CurrentAnswer Is ScreenColor.Answers.Item("Beige") AndAlso Not ScreenColor.Answers.Item("Sand") Is Nothing Then ScreenColor.CurrentAnswer = ScreenColor.Answers.Item("Sand")
                                    End If

                                    ' On the vinyl path, any screen choice containing "Screen" on
                                    ' a Forgent unit applies the Forgent Screen table after
                                    ' whichever 4500 table ran above.
                                    If IsForgent And strScreenChoice.Contains("Screen") Then
                                        ValidateColorAnswersFromTable(SourceWindow, "Forgent Screen", ScreenColor)
                                        strForgentAnswers.Add("1st Custom Color")
                                        strForgentAnswers.Add("Silver")
                                        strForgentAnswers.Add("Moondance")
                                    End If
                                End If
                                ' Runs for vinyl and non-vinyl units alike. Solid Copper adds its
                                ' own table. A Classic Series screen-only unit uses the Polyester
                                ' table, gets a help image on Sand, and has Copper both shown and
                                ' added to the list.
                                If strExteriorFrameFinish = "Solid Copper" Then
                                    ValidateColorAnswersFromTable(SourceWindow, strExteriorFrameFinish, ScreenColor)
                                ElseIf strUnitType = "Screen Only" And (SourceWindow.SeriesName = "Classic Series") Then
                                    ValidateColorAnswersFromTable(SourceWindow, "Polyester", ScreenColor)
                                    If Not ScreenColor.Answers.Item("Sand") Is Nothing Then ScreenColor.Answers.Item("Sand").HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\SN.gif"
                                    If Not ScreenColor.Answers.Item("Copper") Is Nothing Then ScreenColor.Answers.Item("Copper").Visible = True
                                    strForgentAnswers.Add("Copper")
                                End If
                        End Select
                    Else
                        ' The table name is built up from "Casement". French casements and XL
                        ' casements with a plain "Screen" use "FrenchCasement", Latitude and
                        ' Windquest add "-V" and sometimes "-L", and Forgent adds "-FRGT" or
                        ' "-FRGT-GW". Example: Latitude Series, Casement, Interior Laminate,
                        ' "Screen" gives "Casement-V-L"; a Forgent Series Awning with a
                        ' Glastra/Wood model gives "Casement-FRGT-GW".
                        ScreenColor.Visible = True
                        strQuestionBackEndName = ""
                        strQuestionBackEndName = "Casement"
                        If (strProduct = "FrenchCasement" Or IsXLCasement) And strScreenChoice = "Screen" Then
                            strQuestionBackEndName = "FrenchCasement"
                        End If
                        If strSeries = "Latitude Series" Or strSeries = "Windquest Series" Then
                            strQuestionBackEndName &= "-V"
                            ' "-L" is added for an interior laminate finish, or for a Latitude
                            ' casement or awning ordered as Screen Only whatever its interior
                            ' finish.
                            If strInteriorColor = "Interior Laminate" Or (strSeries = "Latitude Series" And (strProduct = "Casement" Or strProduct = "Awning") And strUnitType = "Screen Only") Then
                                strQuestionBackEndName &= "-L"
                            End If
                        End If

                        If strSeries = "Forgent Series" Then
                            If (strProduct = "Casement" Or strProduct = "Awning") And strModel.Contains("Glastra/Wood") Then
                                strQuestionBackEndName &= "-FRGT-GW"
                            Else
                                strQuestionBackEndName &= "-FRGT"
                            End If
                        End If
                        ValidateColorAnswersFromTable(SourceWindow, strQuestionBackEndName, ScreenColor)

                        ' Silver and Moondance are added for every unit on the casement path,
                        ' whatever table name was built.
                        strForgentAnswers.Add("Silver")
                        strForgentAnswers.Add("Moondance")
                    End If
                End If
        End Select

        ' Applied after the Select, so a retractable screen that is not on the exterior gets the
        ' Retractable Screen table on top of any finish table. This also covers the retractable
        ' casement, awning and hung units that the Select skipped.
        If strScreenChoice = "Retractable Screen" And Not IsScreenOnExterior Then
            ScreenColor.Visible = True
            ValidateColorAnswersFromTable(SourceWindow, "Retractable Screen", ScreenColor)
            strForgentAnswers.Add("White Channel with White Weatherstrip")
        End If
        ' These three hides run after every Visible = True above and so override them. They apply
        ' to outswing units unless they are folding doors or windows, 4500 units or venting
        ' sidelites; to French casements with a wrap screen; and to component stops or operator
        ' covers that are not spring screen conversion kits.
        If strOperation = "Outswing" And Not IsFoldingdoororWindow And Not IsCManufactured And Not IsVentingSidelite Then ScreenColor.Visible = False
        If strProduct = "FrenchCasement" And strScreenChoice.Contains("Wrap Screen") Then ScreenColor.Visible = False 'exception where a wrap screen was used on a french casement with a wrap screen
        If IsComponentPartsStopsOperatorCover And Not IsSpringScreenConversionKit Then ScreenColor.Visible = False
        ' A screen astragal on a sliding door makes the question visible again even if a hide
        ' above applied. Its table is chosen by series: Heritage uses K-Kron2, Ultra uses 70%
        ' Fluoropolymer, and any other series uses Polyester. The frame finish variable is
        ' overwritten only to carry that table name.
        If (strComponentPart = "Screen Astragal" Or IsLooseScreenAstragal) And IsSlidingDoor Then
            ScreenColor.Visible = True
            If strSeries = "Heritage Series" Then
                strExteriorFrameFinish = "K-Kron2"
            ElseIf strSeries = "Ultra Series" Then
                strExteriorFrameFinish = "70% Fluoropolymer"
            Else
                strExteriorFrameFinish = "Polyester"
            End If
            ValidateColorAnswersFromTable(SourceWindow, strExteriorFrameFinish, ScreenColor)
        End If

        ' Push-out swinging screens and venting sidelites offer only Rustic and White: all answers
        ' are hidden, then those two are shown if present.
        If strScreenChoice = "Swinging Screen" And (strModel.Contains("Push Out") Or IsVentingSidelite) AndAlso ScreenColor IsNot Nothing Then
            ScreenColor.HideAllAnswers()
            If Not ScreenColor.Answers.Item("Rustic") Is Nothing Then ScreenColor.Answers.Item("Rustic").Visible = True
            If Not ScreenColor.Answers.Item("White") Is Nothing Then ScreenColor.Answers.Item("White").Visible = True
        End If

        ' Viewport sliding screens and Classic Series Garden-Aire units are restricted to Rustic,
        ' White, Beige, Sand and Undecided, plus Hartford Green unless the "#144 Screen" answer is
        ' "No". blVisible records this so the stand-alone component block cannot rebuild the list.
        If (strScreenChoice = "Sliding Screen" And strModel = "Viewport") Or (strSeries = "Classic Series" And strModel = "Garden-Aire") AndAlso ScreenColor IsNot Nothing Then
            blVisible = True
            ScreenColor.HideAllAnswers()
            If Not ScreenColor.Answers.Item("Rustic") Is Nothing Then ScreenColor.Answers.Item("Rustic").Visible = True
            If Not ScreenColor.Answers.Item("White") Is Nothing Then ScreenColor.Answers.Item("White").Visible = True
            If Not ScreenColor.Answers.Item("Beige") Is Nothing Then ScreenColor.Answers.Item("Beige").Visible = True
            If Not ScreenColor.Answers.Item("Sand") Is Nothing Then ScreenColor.Answers.Item("Sand").Visible = True
            If strAstragalColor <> "No" AndAlso Not ScreenColor.Answers.Item("Hartford Green") Is Nothing Then ScreenColor.Answers.Item("Hartford Green").Visible = True
            If Not ScreenColor.Answers.Item("Undecided") Is Nothing Then ScreenColor.Answers.Item("Undecided").Visible = True
        End If

        IsMultiSlide = CC_IsMultiSlide(SourceWindow)

        ' Folding doors or windows, multi-slide units and Ultra Series FSC doors hide the 2nd to
        ' 5th custom colours, leaving at most 1st Custom Color among them. These lookups have no
        ' Nothing check, so the question must carry all four answers whenever the condition holds;
        ' the same applies to the vinyl casement block below.
        If (IsFoldingdoororWindow Or IsMultiSlide Or ((IsFSCExteriorDoor Or IsFSCSlidingDoor) And strSeries = "Ultra Series")) Then
            ScreenColor.Answers.Item("2nd Custom Color").Visible = False
            ScreenColor.Answers.Item("3rd Custom Color").Visible = False
            ScreenColor.Answers.Item("4th Custom Color").Visible = False
            ScreenColor.Answers.Item("5th Custom Color").Visible = False
        End If
        ' Vinyl casements that are neither 4500 nor Forgent units are limited to 1st Custom Color
        ' in the same way.
        If IsVinyl And strProduct = "Casement" And Not IsCManufactured And Not IsForgent Then
            ScreenColor.Answers.Item("2nd Custom Color").Visible = False
            ScreenColor.Answers.Item("3rd Custom Color").Visible = False
            ScreenColor.Answers.Item("4th Custom Color").Visible = False
            ScreenColor.Answers.Item("5th Custom Color").Visible = False
        End If
        ' A Midnight interior film frame colour re-shows Black after the restrictions above; the
        ' stand-alone screen block below can still hide it again.
        If strFilmFrameColor = "Midnight" Then ScreenColor.Answers.SetVisible(True, "Black")

        ' Stand-alone component parts that are not screens hide the question, and no later step in
        ' this method shows it again for them.
        If IsStandAloneComponentParts And Not IsStandAloneComponentPartsScreen Then ScreenColor.Visible = False

        ' Stand-alone component screens rebuild the answer list from the product description.
        ' Unless the component series is Teutonic, all answers are hidden, and then one table
        ' chosen by description and series is applied when blUseScreenColorTable is True.
        If IsStandAloneComponentPartsScreen And Not blVisible Then
            strSeries = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Series", True)
            strModel = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Model", True)

            strScreenType = "K-Kron2"
            ' blUseScreenColorTable starts True; wrap and retractable descriptions switch it off,
            ' and some later branches switch it back on. When it ends False, no table is applied
            ' and the answers hidden below stay hidden in this method. Example: "Retractable
            ' Screen" for a Heritage unit ends False with no table, while the same description for
            ' an Ultra Tilt Turn unit ends True and uses All Colors Screen.
            blUseScreenColorTable = True 'This is the boolean variable so that we can set which questions are valid and which questions should be hidden by default.

            If strComponentSeries.Contains("Teutonic") = False Then
                ScreenColor.Visible = True
                ScreenColor.HideAllAnswers()

                If strComponentPartDescription.Contains("Wrap Screen") = False Then
                    blUseScreenColorTable = True
                End If

                If strComponentPartDescription.Contains("Retractable") Then
                    blUseScreenColorTable = False
                End If

                If strComponentPartDescription.Contains("Wrap Screen") Then
                    blUseScreenColorTable = False
                End If

                ' The first matching branch wins, so order matters. Forgent crank-out screens are
                ' kept out of this branch so they can reach the Forgent casement/awning branch,
                ' and French casement crank-outs go to their own table.
                If strComponentPartDescription.Contains("Crank Out") And (strComponentPartDescription.Contains("French Casement") = False And strSeries.Contains("Forgent") = False) Then
                    strScreenType = "Casement Screen"

                ElseIf strComponentPartDescription.Contains("Crank Out") And strComponentPartDescription.Contains("French Casement") Then
                    strScreenType = "French Casement Screen"
                    blUseScreenColorTable = True

                ElseIf strComponentPartDescription.Contains("Push Out Swinging Screen") Then
                    strScreenType = "Casement Swinging Screen"

                ElseIf strComponentPartDescription.Contains("Retractable") And (strComponentPartDescription.Contains("Folding Window") Or strComponentPartDescription.Contains("Folding Door")) Then
                    strScreenType = "Folding Door Retractable Screen"
                    blUseScreenColorTable = True

                ElseIf strComponentPartDescription.Contains("Retractable Screen") And strSeries = "Ultra Series" And (strComponentPartDescription.Contains("Single Sliding Window") Or strComponentPartDescription.Contains("Triple Sliding Window") Or strComponentPartDescription.Contains("Quad Sliding Window")) Then
                    blUseScreenColorTable = True
                    strScreenType = "All Colors Screen"

                ElseIf strComponentPartDescription.Contains("Retractable Screen") And strSeries = "Ultra Series" And strComponentPartDescription.Contains("Tilt Turn") Then
                    blUseScreenColorTable = True
                    strScreenType = "All Colors Screen"

                ElseIf (strComponentPartDescription.Contains("Sliding Door") Or strComponentPartDescription.Contains("Swinging Door")) And strSeries.Contains("Forgent") Then
                    ' Forgent door screens use the Ultra Forgent Screen table only for models
                    ' containing "Forgent - Wood"; Glastra and all other models use Forgent
                    ' Screen.
                    If strModel.Contains("Complementary Forgent - Glastra") And Not strModel.Contains("Forgent - Wood") Then
                        strScreenType = "Forgent Screen"
                        blUseScreenColorTable = True
                    ElseIf strModel.Contains("Forgent - Wood") Then
                        strScreenType = "Ultra Forgent Screen"
                        blUseScreenColorTable = True
                    Else
                        strScreenType = "Forgent Screen"
                        blUseScreenColorTable = True
                    End If

                ElseIf (strComponentPartDescription.Contains("Casement") Or strComponentPartDescription.Contains("Awning")) And strSeries.Contains("Forgent") Then
                    strScreenType = "Casement-FRGT-GW"

                ElseIf (strComponentPartDescription.Contains("Double Hung") Or strComponentPartDescription.Contains("Slider") Or strComponentPartDescription.Contains("Sliding Window")) And strSeries.Contains("Forgent") Then
                    strScreenType = "Forgent Screen"

                ElseIf strComponentPartDescription.Contains("Exterior Door") And strSeries.Contains("Forgent") Then
                    strScreenType = "Forgent"

                ElseIf strSeries.Contains("Classic") Then
                    strScreenType = "All Colors Screen-Classic"

                ElseIf strSeries.Contains("Heritage") Then
                    strScreenType = "All Colors Screen"
                Else
                    strScreenType = "All Colors Screen"
                End If
                If blUseScreenColorTable Then
                    ValidateColorAnswersFromTable(SourceWindow, strScreenType, ScreenColor)

                    ' Ultra or VistaLuxe units with an Anodized or Mica unit finish get an extra
                    ' table after the base one. Ultra models containing "Traditional" are the
                    ' exception: their empty Then branches skip it.
                    If (strSeries.Contains("Ultra") Or strSeries.Contains("VistaLuxe")) And strForExteriorUnitFinish.Contains("Anodized") Then
                        If strSeries.Contains("Ultra") And strModel.Contains("Traditional") Then
                        Else
                            strScreenType = "All Colors Screen-Anodized"
                            ValidateColorAnswersFromTable(SourceWindow, strScreenType, ScreenColor)
                        End If
                    End If
                    If (strSeries.Contains("Ultra") Or strSeries.Contains("VistaLuxe")) And strForExteriorUnitFinish.Contains("Mica") Then
                        If strSeries.Contains("Ultra") And strModel.Contains("Traditional") Then
                        Else
                            strScreenType = "All Colors Screen-Mica"
                            ValidateColorAnswersFromTable(SourceWindow, strScreenType, ScreenColor)
                        End If
                    End If
                End If
            ElseIf strComponentSeries.Contains("Teutonic") AndAlso (strComponentPartDescription.Contains("Screen") Or strComponentPartDescription.Contains("Retractable")) Then
                ScreenColor.Visible = True
                strScreenType = "Teutonic Screen"
                If strComponentPartDescription.Contains("Retractable") Then
                    strScreenType = "Teutonic Retractable"
                End If
                ValidateColorAnswersFromTable(SourceWindow, strScreenType, ScreenColor)
            End If

        End If

        ' Runs after all the tables above. For 4500 units with a plain screen, Beige, Hartford
        ' Green, Commercial Brown and Silver 2604 are hidden, and a current answer on any of them
        ' moves to Sand, 1st Custom Color, Bronze or Silver. With a retractable screen, Adobe is
        ' hidden and moves to 1st Custom Color. Each move happens only when the replacement answer
        ' exists.
        If IsCManufactured Then
            If strScreenChoice = "Screen" Then
                ScreenColor.Answers.SetVisible(False, "Beige")
                ScreenColor.Answers.SetVisible(False, "Hartford Green")
                ScreenColor.Answers.SetVisible(False, "Commercial Brown")
                ScreenColor.Answers.SetVisible(False, "Silver 2604")
                If Not ScreenColor.CurrentAnswer Is Nothing AndAlso ScreenColor.CurrentAnswerBackendName = "Beige" AndAlso Not ScreenColor.Answers.Item("Sand") Is Nothing Then
                    ScreenColor.CurrentAnswer = ScreenColor.Answers.Item("Sand")
                End If
                If Not ScreenColor.CurrentAnswer Is Nothing AndAlso ScreenColor.CurrentAnswerBackendName = "Hartford Green" AndAlso Not ScreenColor.Answers.Item("1st Custom Color") Is Nothing Then
                    ScreenColor.CurrentAnswer = ScreenColor.Answers.Item("1st Custom Color")
                End If
                If Not ScreenColor.CurrentAnswer Is Nothing AndAlso ScreenColor.CurrentAnswerBackendName = "Commercial Brown" AndAlso Not ScreenColor.Answers.Item("Bronze") Is Nothing Then
                    ScreenColor.CurrentAnswer = ScreenColor.Answers.Item("Bronze")
                End If
                If Not ScreenColor.CurrentAnswer Is Nothing AndAlso ScreenColor.CurrentAnswerBackendName = "Silver 2604" AndAlso Not ScreenColor.Answers.Item("Silver") Is Nothing Then
                    ScreenColor.CurrentAnswer = ScreenColor.Answers.Item("Silver")
                End If
            ElseIf strScreenChoice = "Retractable Screen" Then
                ScreenColor.Answers.SetVisible(False, "Adobe")
                If Not ScreenColor.CurrentAnswer Is Nothing AndAlso ScreenColor.CurrentAnswerBackendName = "Adobe" AndAlso Not ScreenColor.Answers.Item("1st Custom Color") Is Nothing Then
                    ScreenColor.CurrentAnswer = ScreenColor.Answers.Item("1st Custom Color")
                End If
            End If
        End If
        ' The gathered names and the question go to ValidateInternalAnswers, and
        ' ValidateCurrentQuestion runs last, after every visibility change above.
        ValidateInternalAnswers(SourceWindow, ScreenColor, strForgentAnswers)
        ValidateCurrentQuestion(ScreenColor, SourceWindow)
    End Sub
End Class
