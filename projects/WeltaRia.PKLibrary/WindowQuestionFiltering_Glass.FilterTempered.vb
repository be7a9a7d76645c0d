' Filters the answers of a tempered-glass question for a window configuration by reading
' classification flags and backend answers from the top-level window, then applying a chain of
' rules. Each rule may hide every answer and leave only "Yes" or "No" visible, hide the whole
' question, or add answers to an exclusion list. Later rules rewrite visibility set by earlier
' ones, so their order decides the outcome. The method ends by possibly marking a "Yes" answer as
' set by translation, then passes the exclusion list to ValidateInternalAnswers and finally calls
' ValidateCurrentQuestion.
Option Explicit On

Imports System.Math
Imports TormeVex.GeneralMath
Imports WeltaRia
Imports WeltaRia.PKLibrary.SharedLibrary
Imports WeltaRia.PKLibrary.SharedLibrary.MathHelpers

Partial Public Class WindowQuestionFiltering_Glass
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Tempered is passed ByRef but is only changed through its members and is never reassigned
    ''' here; Sourcewindow may be a child window whose own glass answers are read for some rules.
    ''' </summary>
    Private Sub FilterTempered(ByVal Sourcewindow As Window, ByRef Tempered As Question)
        ' Several later rules, such as the whole-question hiding and the component-part hiding,
        ' use Tempered without their own Nothing check and depend on this early exit.
        If Tempered Is Nothing Then Exit Sub

        ' CBT is the root of the parent chain, and most lookups use it; Glass Type and Obscure /
        ' Opaque Glass are read from Sourcewindow instead, so a child window's own glass choice
        ' drives those rules.
        Dim CBT As Window = Sourcewindow
        While CBT.ParentWindow IsNot Nothing
            CBT = CBT.ParentWindow
        End While

        Dim RO_Area As Single
        Dim GlassThickness, Glass, GlassType, GlassSize, OpaqueGlass, Product, UnitType, Hinging, SashMaterial, Model, GlassPieces, SubUnitType, PTACLouver As String

        'make a list of answers that should not be used at all.
        Dim _excluded_values As New List(Of String)

        Dim isInteriorDoor As Boolean = CC_IsInteriorDoor(CBT)
        Dim isExteriorDoor As Boolean = CC_IsExteriorDoor(CBT)
        Dim isFoldingDoor As Boolean = CC_IsFoldingDoor(CBT)
        Dim isLiftandSlide As Boolean = CC_IsLiftandSlide(CBT)
        Dim isMultiSlide As Boolean = CC_IsMultiSlide(CBT)
        Dim isSlidingDoor As Boolean = CC_IsSlidingDoor(CBT)
        Dim isSlidingDoorTransom As Boolean = CC_IsSlidingDoorTransom(CBT)
        Dim is78Thick As Boolean = CC_Is78Thick(CBT)
        Dim isVinyl As Boolean = CC_IsVinyl(CBT)
        Dim isCasement As Boolean = CC_IsCasement(CBT)
        Dim isAwning As Boolean = CC_IsAwning(CBT)
        Dim isDoubleHung As Boolean = CC_IsDoubleHung(CBT)
        Dim isSingleHung As Boolean = CC_IsSingleHung(CBT)
        Dim isDoubleHungBay As Boolean = CC_IsDoubleHungBay(CBT)
        Dim isSingleHungBay As Boolean = CC_IsSingleHungBay(CBT)
        Dim isPocketWindow As Boolean = CC_IsPocketWindow(CBT)
        Dim isSingleSlider As Boolean = CC_IsSingleSlider(CBT)
        Dim isDev As Boolean = CC_IsUserOnDevServer(CBT)
        Dim isTest As Boolean = CC_IsUserOnTestServer(CBT)
        Dim isInternalIntent As Boolean = CC_IsInternal(CBT)
        Dim isVistaLuxeAL As Boolean = CC_IsVistaLuxeAL(CBT)
        Dim isWindquest As Boolean = CC_IsWindquest(CBT)
        Dim isLatitude As Boolean = CC_IsLatitude(CBT)
        Dim is4500 As Boolean = CC_Is4500(CBT)
        Dim is4500Fixed As Boolean = CC_Is4500Fixed(CBT)
        Dim isFenTechUnit As Boolean = CC_IsFenTechUnit(CBT)
        Dim isTiltTurn As Boolean = CC_IsTiltTurn(CBT)
        Dim isHopper As Boolean = CC_IsHopper(CBT)
        Dim isCustomUnit As Boolean = CC_IsCustomUnit(CBT)
        Dim isOtherShape As Boolean = CC_IsOtherShape(CBT)
        Dim isDoubleHungStudio As Boolean = CC_IsDoubleHungStudio(CBT)
        Dim isSingleHungStudio As Boolean = CC_IsSingleHungStudio(CBT)
        Dim isDoubleHungTransom As Boolean = CC_IsDoubleHungTransom(CBT)
        Dim isSingleHungTransom As Boolean = CC_IsSingleHungTransom(CBT)
        Dim isCasementAwningTransom As Boolean = CC_IsCasementAwningTransom(CBT)
        Dim isCasementAwningPicture As Boolean = CC_IsCasementAwningPicture(CBT)
        Dim isPivotDoor As Boolean = CC_IsPivotDoor(CBT)
        Dim isRadiusHead As Boolean = CC_IsRadiusHead(CBT)
        Dim isGeometric As Boolean = CC_IsGeometric(CBT)
        Dim justNeedTemperedGlass As Boolean = CC_IsTemperedNeededDueToWindowPlacement(CBT)

        'retrieve the performance backend value
        Dim Performance As String = GetQuestionCurrentBackEndValue(CBT, "Performance", "Performance", True, "")

        Dim isNewKDoorPanels As Boolean = CC_IsNewKDoorPanels(CBT)

        'set so if SLD and performance value contains energy perfromance, or if 4500 regardless of value, then tempered check and run
        RO_Area = 0 '2.21.11 reset to fix pocket doors in doubles

        ' And binds tighter than Or, so this reads as (Windquest and one of the listed unit types
        ' and "Energy Performance") Or is4500. Area is rough-opening width times height over 144,
        ' rounded to 0.01. For example, 36 by 72 gives 2592 / 144 = 18.00, which does not pass the
        ' later "RO_Area > 18" tests. When neither case holds, RO_Area stays 0 and those tests
        ' fail.
        If isWindquest And (isCasementAwningTransom Or isDoubleHungStudio Or isSingleHungStudio Or isDoubleHungTransom Or isSingleHungTransom Or isCasementAwningPicture) And Performance.Contains("Energy Performance") Or is4500 Then
            RO_Area = MathHelpers.Round((CustomValue("GetRoughOpeningWidth", Sourcewindow.ParentCommon, Sourcewindow.ParentWindow) * CustomValue("GetRoughOpeningHeight", Sourcewindow.ParentCommon, Sourcewindow.ParentWindow)) / 144, 0.01, RoundDirection.Nearest)
        End If

        Glass = GetQuestionCurrentBackEndValue(CBT, "Glass", "Glass", True, "")
        GlassThickness = GetQuestionCurrentBackEndValue(CBT, "Glass", "Glass Thickness", True, "")

        GlassType = GetQuestionCurrentBackEndValue(Sourcewindow, "Glass", "Glass Type", True, "")
        GlassSize = GetQuestionCurrentBackEndValue(CBT, "Glass", "Glass Size", True, "")

        OpaqueGlass = GetQuestionCurrentBackEndValue(Sourcewindow, "Glass", "Obscure / Opaque Glass", True, "")
        Product = GetQuestionCurrentBackEndValue(CBT, "Item Information", "Product", True, "")
        UnitType = GetQuestionCurrentBackEndValue(CBT, "Unit", "Unit Type", True, "")
        Hinging = GetQuestionCurrentBackEndValue(CBT, "Unit", "Hinging", True, "")
        SashMaterial = GetQuestionCurrentBackEndValue(CBT, "Unit", "Sash Material", True, "")
        Model = GetQuestionCurrentBackEndValue(CBT, "Unit", "Model", True, "")
        GlassPieces = GetQuestionCurrentBackEndValue(CBT, "Item Information", "Number of Pieces of Glass Required", True, "")
        SubUnitType = GetQuestionCurrentBackEndValue(CBT, "Unit", "Sub Unit Type", True, "")

        PTACLouver = GetQuestionCurrentBackEndValue(CBT, "PTAC", "PTAC Louver", True, "")

        'set booleans for component parts
        Dim isComponentPartsHardwareNoGlass As Boolean = CC_IsComponentPartsHardwareNoGlass(CBT)
        Dim isComponentPartsExtCasing As Boolean = CC_IsComponentPartsExtCasing(CBT)
        Dim isComponentPartsIntCasing As Boolean = CC_IsComponentPartsIntCasing(CBT)
        Dim isComponentPartsExtensionJambs As Boolean = CC_IsComponentPartsExtensionJambs(CBT)
        Dim isComponentPartsWeatherstrip As Boolean = CC_IsComponentPartsWeatherstrip(CBT)
        Dim isComponentPartsBulkPaint As Boolean = CC_IsBulkPaint(CBT)
        Dim isComponentPartsBulkFasteners As Boolean = CC_IsBulkFastenersAdhesives(CBT)
        Dim isComponentPartsFrameComponents As Boolean = CC_IsComponentPartsFrameComponents(CBT)
        Dim isComponentPartsSashComponents As Boolean = CC_IsComponentPartsSashComponents(CBT)
        Dim isComponentPartsStops As Boolean = CC_IsComponentPartsStops(CBT)
        Dim isComponentPartsOperatorCover As Boolean = CC_IsComponentPartsOperatorCover(CBT)
        Dim isComponentPartsGlazingBead As Boolean = CC_IsComponentPartsGlazingBead(CBT)
        Dim isComponentPartsPDLKit As Boolean = CC_IsComponentPartsPDLKit(CBT)
        Dim isComponentPartsOtherComponent As Boolean = CC_IsComponentPartsOtherComponent(CBT)
        Dim isComponentPartsMiscKit As Boolean = CC_IsComponentPartsMiscKit(CBT)
        Dim isCornerSection As Boolean = CC_IsCornerSection(CBT)
        Dim isComponentPartsSaddle As Boolean = CC_IsComponentPartsSaddle(CBT)

        Dim is14TemperedAuthorized As Boolean = CC_Is14TemperedAuthorized(CBT)

        Dim isONETBA As Boolean = False
        Dim isTWOTBA As Boolean = False

        ' Only the two pane-specific answers are hidden here; all other answers keep whatever
        ' visibility they already had.
        If Glass = "Single Glazed" Or GlassType = "1/4"" Laminated" Then
            If Tempered.Answers("Yes, Inside Pane Only - Fire Glass") IsNot Nothing Then
                Tempered.Answers("Yes, Inside Pane Only - Fire Glass").Visible = False
            End If
            If Tempered.Answers("Yes, Outside Pane Only") IsNot Nothing Then
                Tempered.Answers("Yes, Outside Pane Only").Visible = False
            End If
        End If

        ' Size rules use only the first glass piece and are skipped when the grille application is
        ' true divided lites.
        If Sourcewindow.glass.Count <> 0 AndAlso GetGrilleAppBackEndValue(CBT) <> "True Divided Lites" Then
            Dim width As Single = Sourcewindow.glass(0).Width
            Dim height As Single = Sourcewindow.glass(0).Height
            Dim check1 As Boolean = False
            Dim check2 As Boolean = False
            ' check1 needs one side of at least 6 and the other of at least 11. check2 needs a
            ' diagonal of at least 18. A 10 by 10 piece fails both tests, because its diagonal is
            ' about 14.14, so only "No" stays visible.
            If (width >= 6 And height >= 11) Or (height >= 6 And width >= 11) Then
                check1 = True
            End If
            If Math.Sqrt(width * width + height * height) >= 18 Then
                check2 = True
            End If
            If Not check1 And Not check2 Then
                If Tempered.Answers("No") IsNot Nothing Then
                    Tempered.HideAllAnswers()
                    Tempered.Answers("No").Visible = True
                End If
            ElseIf is14TemperedAuthorized Then
                If width <= 14 Or height <= 14 Then
                    If Tempered.Answers("Yes") IsNot Nothing Then
                        Tempered.HideAllAnswers()
                        Tempered.Answers("Yes").Visible = True
                    End If
                End If
            End If
            ' This uses the same /144 area conversion as RO_Area. For example, 36 by 70 gives
            ' 17.5, which sets both flags, while 30 by 75 gives 15.625, which sets only isTWOTBA.
            ' The flags feed the commercial double-glazed and 7/8 triple-glazed clauses below.
            If width * height / 144 >= 17 Then
                isONETBA = True
            End If
            If width * height / 144 > 15 Then
                isTWOTBA = True
            End If
        End If

        ' VistaLuxeAL operating units (casement, awning, tilt-turn, hopper) are forced to "Yes"
        ' unless Hinging is "S".
        If isVistaLuxeAL And (isCasement Or isAwning Or isTiltTurn Or isHopper) And Hinging <> "S" Then
            If Tempered.Answers("Yes") IsNot Nothing Then
                Tempered.HideAllAnswers()
                Tempered.Answers("Yes").Visible = True
            End If
        End If

        'logic to whether to show the question or not
        If isSlidingDoor Or isInteriorDoor Or isExteriorDoor Or isFoldingDoor Or isLiftandSlide Or isMultiSlide Or Product.Contains("Door") Or CC_IsKlearVue(CBT) _
            Or (GlassThickness = "Triple Glazed" And (GlassType = "Bronze" Or GlassType = "Grey")) _
            Or (isWindquest And (isCasementAwningTransom Or isDoubleHungStudio Or isSingleHungStudio Or isDoubleHungTransom Or isSingleHungTransom Or isCasementAwningPicture) And Performance.Contains("Energy Performance") And RO_Area > 18) _
            Or (isWindquest And isSingleHung And Performance = "Non-Impact" And (CBT.Width > 44 Or CBT.Height > 77)) _
            Or GlassType = "Art" Or OpaqueGlass = "Spandrel (Opaque)" _
            Or (is4500 And GlassThickness = "Triple Glazed" And (RO_Area > 18)) _
            Or (is4500Fixed Or (isTiltTurn And is4500)) And Performance.Contains("Commercial") And GlassThickness = "Double Glazed" And isONETBA _
            Or GlassThickness = "Triple Glazed" And is78Thick And isTWOTBA Then
            ' This runs when the door, glass-type and size condition above holds. Because of
            ' And-over-Or precedence, its final two lines group as (4500 fixed or tilt-turn 4500)
            ' And Commercial And Double Glazed And isONETBA, and Triple Glazed And 7/8 thick And
            ' isTWOTBA. The empty cases leave the listed Lami types untouched, and every other
            ' glass type is forced to "Yes".
            Select Case GlassType
                Case "Lami7"
                Case "Lami8"
                Case "Lami10"
                Case "Lami11"
                Case "Lami12"
                Case "Lami13"
                Case "Lami14"
                Case "Lami15"
                Case "Lami16"
                Case "Lami17"
                Case "Lami18"
                Case "Lami19"
                Case Else 'in the event of non-listed Lami, this code segement will force a selection of tempered glass on doors only
                    If Tempered.Answers("Yes") IsNot Nothing Then
                        Tempered.HideAllAnswers()
                        Tempered.Answers("Yes").Visible = True
                    End If
            End Select
        End If

        ' Pivot doors are forced to "Yes" except on VistaLuxeAL.
        If isPivotDoor And Not isVistaLuxeAL Then
            If Tempered.Answers("Yes") IsNot Nothing Then
                Tempered.HideAllAnswers()
                Tempered.Answers("Yes").Visible = True
            End If
        End If

        ' Units matched by CC_Is118ThickDBL are forced to "Yes".
        If CC_Is118ThickDBL(CBT) Then
            If Tempered.Answers("Yes") IsNot Nothing Then
                Tempered.HideAllAnswers()
                Tempered.Answers("Yes").Visible = True
            End If
        End If

        ' Unlike the other rules, this one does not hide anything. For internal intent it makes
        ' "No" visible again next to whatever earlier rules left showing.
        If (is4500Fixed Or (isTiltTurn And is4500)) And Performance.Contains("Commercial") And GlassThickness = "Double Glazed" And Tempered IsNot Nothing Then
            If isInternalIntent Then
                If Tempered.Answers("No") IsNot Nothing Then
                    Tempered.Answers("No").Visible = True
                End If
            End If
        End If

        ' These values are not hidden here; they are collected for ValidateInternalAnswers at the
        ' end so that they stay unavailable.
        If is4500 And isSlidingDoorTransom Then
            _excluded_values.Add("No")
            _excluded_values.Add("Yes, Inside Pane Only - Fire Glass")
            _excluded_values.Add("Yes, Outside Pane Only")
        End If

        ' This runs after the "Yes" rules above, so a corner section ends on "No" even if an
        ' earlier rule forced "Yes".
        If isCornerSection Then
            If Tempered.Answers("No") IsNot Nothing Then
                Tempered.HideAllAnswers()
                Tempered.Answers("No").Visible = True
            End If
        End If

        'Advantage Series on Windquest Addition
        If GlassType = "Lami22" Or GlassType = "Lami27" Or GlassType = "Lami29-TE" Or GlassType = "Lami30" Or
            GlassType = "Lami34" Or GlassType = "Lami35" Or GlassType = "Lami36-TE" Or GlassType = "Lami37-TE" Or
            GlassType = "Lami38-TE" Or GlassType = "Lami40" Or GlassType = "Lami42" Or GlassType = "Lami43-TE" Or
            GlassType = "Lami44" Or GlassType = "Lami45" Or GlassType = "Lami46-TE" Or GlassType = "Lami47" Or
            GlassType = "Lami48" Or GlassType = "Lami50-TE" Or GlassType = "Lami54" Or GlassType = "Lami61" Or
            GlassType = "Lami65" Or GlassType = "Lami67" Or GlassType = "Lami68-TE" Or GlassType = "Lami69" Or
            GlassType = "Lami70" Or GlassType = "Lami71" Or GlassType = "Lami55-TE" Or GlassType = "Lami56-TE" Or
            GlassType = "Lami57-TE" Or GlassType = "Lami73" Or GlassType = "Lami80-TE" Or GlassType = "Lami81-TE" Or
            GlassType = "Lami84" Or GlassType = "Lami85-TE" Then
            ' The listed Lami types force "Yes". Any other GlassType starting with "Lami" falls to
            ' the Else and is forced to "No". This includes Lami7 through Lami19, so for them the
            ' earlier Select case is overridden here.
            If Tempered.Answers("Yes") IsNot Nothing Then
                Tempered.HideAllAnswers()
                Tempered.Answers("Yes").Visible = True
            End If
        Else 'default the tempered glass to NO to have the laminate glass force the sealed unit glass to also be laminated
            ' StartsWith is case-sensitive, so only the exact "Lami" prefix triggers this "No"
            ' default.
            If GlassType.StartsWith("Lami") Then
                If Tempered.Answers("No") IsNot Nothing Then
                    Tempered.HideAllAnswers()
                    Tempered.Answers("No").Visible = True
                End If
            End If
        End If

        'Ask for geometric and radius only
        If isFenTechUnit And (isRadiusHead Or isGeometric) And (CBT.Width >= 100 Or CBT.Height >= 100) Then
            ' FenTech radius-head or geometric units are forced to "Yes" when either the root
            ' width or the root height is 100 or more.
            If Tempered.Answers("Yes") IsNot Nothing Then
                Tempered.HideAllAnswers()
                Tempered.Answers("Yes").Visible = True
            End If
        End If

        'Hide this question for certain circumstances
        If UnitType = "Grille Only" Or UnitType = "Frame Only" And Not (isDoubleHung Or isSingleHung Or isDoubleHungBay Or isSingleHungBay Or isPocketWindow) _
            Or UnitType = "Screen Only" Or UnitType = "Combination Only" _
            Or UnitType = "Astragal Only" Or UnitType = "Stationary Astragal Only" _
            Or Glass.Contains("No Glass") _
            Or Sourcewindow.SeriesName = "Advantage Series" And (Model = "Flush" Or Model = "Rustic" Or Model = "Basic") _
            Or UnitType = "Jambliner Only" And (SubUnitType = "All w/o Balances" Or SubUnitType = "Left w/o Balances" Or SubUnitType = "Right w/o Balances") _
            Or Glass = "Single Glazed" And GlassType = "1/4"" Laminated" _
            Or GlassType = "Custom" _
            Or (isCustomUnit Or isOtherShape) And (GlassPieces = "0" Or GlassPieces = "00") _
            Or is4500Fixed And (PTACLouver.Contains("Blank-Off")) Then

            ' Because And binds tighter than Or, "Frame Only" hides the question only for units
            ' that are not hung, bay or pocket. Likewise Advantage Series, Jambliner Only,
            ' single-glazed laminated, custom or other shapes with 0 or 00 glass pieces, and 4500
            ' fixed with a Blank-Off louver each form their own grouped clause. For example, a
            ' Frame Only double hung unit stays visible through this rule.
            Tempered.Visible = False

        End If

        ' On the dev server, vinyl Frame Only hung, bay or single slider units get the question
        ' shown again, which overrides the hiding just above.
        If isDev And isVinyl And UnitType = "Frame Only" And (isDoubleHung Or isSingleHung Or isSingleSlider Or isDoubleHungBay) And Tempered IsNot Nothing Then Tempered.Visible = True

        ' New K door panels in fiberglass with custom decorative glass, or corner sections, have
        ' the whole question hidden.
        If isNewKDoorPanels And SashMaterial = "Fiberglass" And (GlassSize.Contains("Custom Decorative Glass") Or isCornerSection) Then
            If Tempered IsNot Nothing Then
                Tempered.Visible = False
            End If
        End If

        If isComponentPartsHardwareNoGlass Or isComponentPartsExtCasing Or isComponentPartsIntCasing Or isComponentPartsExtensionJambs Or
            isComponentPartsBulkFasteners Or isComponentPartsBulkPaint Or isComponentPartsFrameComponents Or isComponentPartsSashComponents Or
            isComponentPartsWeatherstrip Or isComponentPartsOperatorCover Or isComponentPartsGlazingBead Or isComponentPartsPDLKit Or
            isComponentPartsOtherComponent Or isComponentPartsMiscKit Or isComponentPartsStops Or isComponentPartsSaddle Then
            ' This runs after the dev-server re-show, so any component-part unit ends with the
            ' question hidden.
            Tempered.Visible = False
        End If

        'translation checks
        If QATranslate_IsTranslateAllowed(Sourcewindow, 42) Then
            ' Only when the window's placement requires tempered glass and the current visible
            ' answer is "Yes" is that answer recorded as given by translation; otherwise
            ' AnsweredBy is left as it was.
            If justNeedTemperedGlass Then
                If Tempered IsNot Nothing Then
                    If Tempered.CurrentAnswer IsNot Nothing AndAlso Tempered.CurrentAnswer.Visible AndAlso Tempered.CurrentAnswerBackendName = "Yes" Then
                        Tempered.AnsweredBy = AnsweredBy.Translation
                    End If
                End If
            End If
        End If
        'showing answers that are internal intent (not ordering yet)
        ValidateInternalAnswers(Sourcewindow, Tempered, _excluded_values)

        ' Validation comes last so that it sees the final answer visibility and question
        ' visibility produced by every rule above.
        ValidateCurrentQuestion(Tempered, Sourcewindow)
    End Sub

End Class
