' Decides which answers of a unit's Model question are visible for one window, then carries the
' chosen model across the other windows of the same window group. FilterModelFromTable first
' gathers product-classification flags and the current Unit answers for SourceWindow. It then
' takes exactly one branch of a long ElseIf chain chosen by door/transom flags, series or product.
' Most branches hide every answer and re-show those for which PK_LookupAttribute returns "True",
' then apply per-case hides. Backend names collected in a local list go to ValidateInternalAnswers
' before ValidateCurrentQuestion runs. Last, the first non-empty Model value in the group is
' mapped to a matching profile name, which is set and locked on later windows when table "179"
' allows it.
Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

#Region " PK1003 "
    ''' <summary>
    ''' Works on Model in place: only its answers' Visible, HelpImage and current-answer state
    ''' change, and Model.Visible in the final Else. strProduct is ByVal, so any rewrite of it below
    ''' stays local to this call. sQNumberPanels is only read, as a panel count, although it is
    ''' passed ByRef. strBaseProduct is used only for the sash and fallback tables "92" and "94".
    ''' </summary>
    Private Sub FilterModelFromTable(ByVal SourceWindow As AWindow, ByVal strProduct As String, ByVal strBaseProduct As String, ByVal strSeries As String, ByRef Model As Question, ByRef sQNumberPanels As Single)

        ' With no Model there is nothing to filter, so both the filtering and the group-wide
        ' propagation below are skipped.
        If (Model Is Nothing) Then
            Exit Sub

            ' Exit if Model step is null
        End If

        '''' Nested Calls
        Dim list As New List(Of String)
        ' Every classification is computed once from SourceWindow at entry, and the branches below
        ' read these flags instead of asking again. The only later CC_ calls are the
        ' interior-cased-opening check and the calls made on other windows in the propagation
        ' loop.
        Dim bIsSashReplacementKit As Boolean = CC_IsSashKit(SourceWindow)
        Dim bIsPocket As Boolean = CC_IsPocketWindow(SourceWindow)
        Dim bIsExteriorDoor As Boolean = CC_IsExteriorDoor(SourceWindow)
        Dim bIsCommercialDoor As Boolean = CC_IsCommercialDoor(SourceWindow)
        Dim bIsSlidingDoor As Boolean = CC_IsSlidingDoor(SourceWindow)
        Dim bIsFoldingDoorOrWindow As Boolean = CC_IsFoldingDoorOrWindow(SourceWindow)
        Dim bIsMultiSlide As Boolean = CC_IsMultiSlide(SourceWindow)
        Dim bIs4500Fixed As Boolean = CC_Is4500Fixed(SourceWindow)
        Dim bIsTiltTurn As Boolean = CC_IsTiltTurn(SourceWindow)
        Dim bIsTiltSlide As Boolean = CC_IsTiltSlideDoor(SourceWindow)
        Dim bIsSlidingDoorTransom As Boolean = CC_IsSlidingDoorTransom(SourceWindow)
        Dim bIsSwingDoorTransom As Boolean = CC_IsSwingingDoorTransom(SourceWindow)
        Dim bIsCasementProduct As Boolean = CC_IsCasementProduct(SourceWindow)
        Dim bIsCasementTransomPicture As Boolean = CC_IsCasementTransomPicture(SourceWindow)
        Dim bIsCasementBow As Boolean = CC_IsCasementBow(SourceWindow)
        Dim bIsCasementBay As Boolean = CC_IsCasementBay(SourceWindow)
        Dim bIsFrenchCasement As Boolean = CC_IsFrenchCasement(SourceWindow)
        Dim bIsDoubleHung As Boolean = CC_IsDoubleHungProduct(SourceWindow)
        Dim bIsDoubleHungBay As Boolean = CC_IsDoubleHungBay(SourceWindow)
        Dim bIsSingleHungBay As Boolean = CC_IsSingleHungBay(SourceWindow)
        Dim bIsDoubleHungGeneric As Boolean = CC_IsDoubleHung(SourceWindow)
        Dim bIsDoubleHungTrapezoid As Boolean = CC_IsDoubleHungTransom(SourceWindow)
        Dim bIsDoubleHungStudio As Boolean = CC_IsDoubleHungStudio(SourceWindow)
        Dim bIsDoubleSingleHungTrapezoid As Boolean = CC_IsDoubleSingleHungTransom(SourceWindow)
        Dim bIsDoubleSingleHungStudio As Boolean = CC_IsDoubleSingleHungStudio(SourceWindow)
        Dim bIsSingleHungTrapezoid As Boolean = CC_IsSingleHungTransom(SourceWindow)
        Dim bIsSingleHungStudio As Boolean = CC_IsSingleHungStudio(SourceWindow)
        Dim bIsDoubleSlider As Boolean = CC_IsDoubleSlider(SourceWindow)
        Dim bIsTripleSlider As Boolean = CC_IsTripleSlider(SourceWindow)
        Dim bIsGenericSingleSliding As Boolean = CC_IsGenericSingleSliding(SourceWindow)
        Dim bIsGenericDoubleSliding As Boolean = CC_IsGenericDoubleSliding(SourceWindow)
        Dim bIsGenericTripleSliding As Boolean = CC_IsGenericTripleSliding(SourceWindow)
        Dim bIsGenericQuadSliding As Boolean = CC_IsGenericQuadSliding(SourceWindow)
        Dim bIsInswingCasement As Boolean = CC_IsInswingCasement(SourceWindow)
        Dim bIsInswingFrenchCasement As Boolean = CC_IsInswingFrenchCasement(SourceWindow)
        Dim bIsBay As Boolean = CC_IsBay(SourceWindow)
        Dim bIsUltra As Boolean = CC_IsUltra(SourceWindow)
        Dim bIsHeritage As Boolean = CC_IsHeritage(SourceWindow)
        Dim bIsClassic As Boolean = CC_IsClassic(SourceWindow)
        Dim bIsVistaLuxeAL As Boolean = CC_IsVistaLuxeAL(SourceWindow)
        Dim bIsPivotDoor As Boolean = CC_IsPivotDoor(SourceWindow)
        Dim bIsPhase2 As Boolean = CC_IsPhase2(SourceWindow)
        Dim bIsInternal As Boolean = CC_IsInternal(SourceWindow)
        Dim bIsLive As Boolean = CC_IsUserOnDevServer(SourceWindow)
        Dim bIsAuthHiddenProducts As Boolean = CC_IsAuthHiddenProducts(SourceWindow)
        Dim bRunTransomProfiles As Boolean = CC_RunTransomProfiles(SourceWindow)
        Dim bIsLinealBulkParts As Boolean = CC_IsLinealBulkParts(SourceWindow)
        Dim bIsSpringConversionKit As Boolean = CC_IsSpringScreenConversionKit(SourceWindow)
        Dim bIsCornerSectionSource As Boolean = CC_IsCornerSection(SourceWindow)
        Dim bIsComponentPartsSaddle As Boolean = CC_IsComponentPartsSaddle(SourceWindow)
        Dim bIsTeutonicExteriorDoor As Boolean = CC_IsTeutonicEntranceDoor(SourceWindow)
        Dim bIsRadiusHead As Boolean = CC_IsRadiusHead(SourceWindow)
        Dim bIsFSCExteriorDoor As Boolean = CC_IsFSCExteriorDoor(SourceWindow)
        Dim bIsFSCSwingingDoorTransom As Boolean = CC_IsFSCSwingingDoorTransom(SourceWindow)
        Dim bIsFSCSlidingDoor As Boolean = CC_IsFSCSlidingDoor(SourceWindow)
        Dim bIsFSCSlidingDoorTransom As Boolean = CC_IsFSCSlidingDoorTransom(SourceWindow)
        Dim bIsFieldService As Boolean = CC_IsFieldService(SourceWindow)

        Dim bIsForgentCasementDS As Boolean = CC_IsForgentCasementAwningDirectSet(SourceWindow)
        Dim bIsForgentDoubleHungDS As Boolean = CC_IsForgentDoubleHungDirectSet(SourceWindow)
        Dim bIsForgentSlidingWindow As Boolean = CC_IsForgentSlidingWindow(SourceWindow)
        Dim bIsForgentTripleSlidingWindow As Boolean = CC_IsForgentTripleSlidingWindow(SourceWindow)

        ' Current backend values of the Unit questions. They are compared below against exact
        ' literal strings, so a value with other casing or spacing matches no case and falls
        ' through to each block's default.
        Dim sProfile As String = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance")
        Dim sUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim sUnitItem As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Item")
        Dim sUnitPackage As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Package")
        ' Starts as the unit type; for field-service windows the Replacement Item answer takes its
        ' place. It is read only in the double/triple sliding block.
        Dim sUnitTypeOrItem As String = sUnitType

        If bIsFieldService Then
            sUnitTypeOrItem = sUnitItem
        End If

        ' Only the first matching case of this ElseIf chain runs. The FSC door and transom flags
        ' are tested before any series name, so an FSC product takes these paths whatever its
        ' series is.
        If bIsFSCExteriorDoor Or bIsFSCSwingingDoorTransom Then
            Dim strTransomType As Object = "FSC1" ' Transom type lookup var used below
            ''// hide all answers first
            Model.HideAllAnswers()
            ''// loop through answers showing what is allowed by the table
            Dim objAnswer As Answer
            Dim strAllow As String
            ' Shows an answer only when table "123", keyed by the transom-type code and the
            ' answer's backend name, returns exactly "True". An empty or any other result leaves
            ' the answer hidden by the HideAllAnswers call above.
            For Each objAnswer In Model.Answers
                strAllow = PK_LookupAttribute(SourceWindow, "123", strTransomType, objAnswer.BackendName, "-")

                If strAllow = "True" Then
                    objAnswer.Visible = True
                End If
            Next

            '2021-05-19 - Setting the image accordingly (07508)
            If bIsFSCExteriorDoor Then
                ' Each HelpImage assignment is guarded, so an answer that this Model lacks is
                ' skipped instead of being dereferenced.
                If Not Model.Answers("Complementary Forgent - Wood") Is Nothing Then Model.Answers("Complementary Forgent - Wood").HelpImage = "Product Tree\FSCXDGW.jpg"
            ElseIf bIsFSCSwingingDoorTransom Then
                If Not Model.Answers("Complementary Forgent - Wood") Is Nothing Then Model.Answers("Complementary Forgent - Wood").HelpImage = "Product Tree\FSCTRGW.jpg"
            End If

        ElseIf bIsFSCSlidingDoor Or bIsFSCSlidingDoorTransom Then
            ' The code starts from the panel count and is then overridden for transoms. Example: a
            ' sliding door with sQNumberPanels = 4 uses "FSC3", with 2 panels it keeps "FSC2", and
            ' a sliding-door transom always ends with "FSC2" whatever its panel count.
            Dim strTransomType As Object = "FSC2"
            If sQNumberPanels = 1 Or sQNumberPanels = 4 Then
                strTransomType = "FSC3"
            End If
            If bIsFSCSlidingDoorTransom Then
                strTransomType = "FSC2"
            End If
            ''// hide all answers first
            Model.HideAllAnswers()
            ''// loop through answers showing what is allowed by the table
            Dim objAnswer As Answer
            Dim strAllow As String
            For Each objAnswer In Model.Answers
                strAllow = PK_LookupAttribute(SourceWindow, "123", strTransomType, objAnswer.BackendName, "-")

                If strAllow = "True" Then
                    objAnswer.Visible = True
                End If
            Next
            '2021-05-19 - Setting the images accordingly (07582, 07683)
            If bIsFSCSlidingDoor Then
                If Not Model.Answers("Complementary Forgent - Wood") Is Nothing Then Model.Answers("Complementary Forgent - Wood").HelpImage = "Product Tree\FSCSPGW.jpg"
                ' A single-panel sliding door gets the same help image that the sliding-door
                ' transom uses below; every other panel count gets the sliding-panel image.
                If sQNumberPanels = 1 Then
                    If Not Model.Answers("Complementary Forgent - Glastra") Is Nothing Then Model.Answers("Complementary Forgent - Glastra").HelpImage = "Product Tree\FSCTRG.jpg"
                Else
                    If Not Model.Answers("Complementary Forgent - Glastra") Is Nothing Then Model.Answers("Complementary Forgent - Glastra").HelpImage = "Product Tree\FSCSPG.jpg"
                End If
            ElseIf bIsFSCSlidingDoorTransom Then
                If Not Model.Answers("Complementary Forgent - Wood") Is Nothing Then Model.Answers("Complementary Forgent - Wood").HelpImage = "Product Tree\FSCTRGW.jpg"
                If Not Model.Answers("Complementary Forgent - Glastra") Is Nothing Then Model.Answers("Complementary Forgent - Glastra").HelpImage = "Product Tree\FSCTRG.jpg"
            End If
        ElseIf strSeries = "Latitude Series" Or strSeries = "Windquest Series" Then
            ''// use the category for frame types allowed, main loop below handles the rest
            Dim strCategory As Object = ""

            ''// hide all answers
            Model.HideAllAnswers()

            ''// based on which filter we need to go with, get the category
            If bIsCasementBay Or bIsCasementBow Or bIsDoubleHungBay Or bIsSingleHungBay Or bIsExteriorDoor Or bIsSwingDoorTransom Then
                ' The first matching test wins. Bay, bow, exterior door and swing-door transom
                ' products get "MD2" in either series before any shape-specific category is
                ' considered.
                strCategory = "MD2"
            ElseIf (bIsDoubleHungGeneric Or bIsDoubleHungTrapezoid Or bIsDoubleSlider Or bIsTripleSlider) And strSeries = "Latitude Series" Then
                ' This category applies to these double-hung and slider types only in the first of
                ' the two series; in the other they fall through to the tests below.
                strCategory = "MD3"
            ElseIf bIsDoubleHungStudio And strSeries = "Latitude Series" Then
                ' The unit type picks the category. Example: "Sash Only" gives "MD4". An unlisted
                ' unit type on a rectangle gives "MD5". Complete unit, mull kit, frame only and
                ' any other non-rectangle all give "MD3".
                If sUnitType = "Complete Unit" Or sUnitType = "Mull Kit" Or sUnitType = "Frame Only" Then
                    strCategory = "MD3"
                ElseIf sUnitType = "Sash Only" Then
                    strCategory = "MD4"
                ElseIf SourceWindow.Shape = WindowTypes.Rectangle Then
                    strCategory = "MD5"
                Else
                    strCategory = "MD3"
                End If
            ElseIf strSeries = "Windquest Series" And (bIsCasementTransomPicture Or bIsDoubleHungStudio Or bIsDoubleHungTrapezoid Or _
                                bIsSingleHungStudio Or bIsSingleHungTrapezoid Or bIsSlidingDoorTransom) Then
                ' Transom, picture, studio and trapezoid style types in the second series share
                ' one category.
                strCategory = "MD10"
            Else
                ' Anything else in these two series uses the default category.
                strCategory = "MD1"
            End If

            ''// loop through answers showing what is allowed by the table
            Dim objAnswer As Answer
            Dim strAllow As String
            For Each objAnswer In Model.Answers
                strAllow = PK_LookupAttribute(SourceWindow, "123", strCategory, objAnswer.BackendName, "-")

                If strAllow = "True" Then
                    objAnswer.Visible = True
                End If
            Next
        ElseIf strSeries = "Teutonic Series" Then
            Dim strCategory As Object = "" ' Replacement type lookup var used below

            ''// hide all answers
            Model.HideAllAnswers()

            ' The default category is overridden by the checks below in order, and the last match
            ' wins. Example: a window flagged as both exterior door and bIsTeutonicExteriorDoor
            ' ends with "MD9", but the fin answer added to list for the exterior door stays in
            ' list.
            strCategory = "MD6"


            If bIsExteriorDoor Then
                strCategory = "MD11"
                ' The doubled quote is VB's escape for a literal inch mark inside the backend name
                ' handed to ValidateInternalAnswers.
                list.Add("North American with Fin (3 1/4"") (82.5mm)")
            End If
            If bIsTiltSlide Then
                strCategory = "MD7"
            End If
            If bIsTeutonicExteriorDoor Then
                strCategory = "MD9"
            End If

            ''// loop through answers showing what is allowed by the table
            Dim objAnswer As Answer
            Dim strAllow As String
            For Each objAnswer In Model.Answers
                strAllow = PK_LookupAttribute(SourceWindow, "123", strCategory, objAnswer.BackendName, "-")

                If strAllow = "True" Then
                    objAnswer.Visible = True
                End If
            Next
        ElseIf strSeries = "Forgent Series" Then
            Dim strCategory As Object = "" ' Replacement type lookup var used below

            ''// hide all answers
            Model.HideAllAnswers()

            ' This series uses one fixed category for every product, so only the answer name
            ' varies in the lookup.
            strCategory = "MD12"

            ''// loop through answers showing what is allowed by the table
            Dim objAnswer As Answer
            Dim strAllow As String
            For Each objAnswer In Model.Answers
                strAllow = PK_LookupAttribute(SourceWindow, "123", strCategory, objAnswer.BackendName, "-")

                If strAllow = "True" Then
                    objAnswer.Visible = True
                End If
            Next

            'Change 07168
            '2020-11-05 - Adding support for PK0021 translation
            If QATranslate_IsTranslateAllowed(SourceWindow, 28) Then
                ' When translation case 28 is allowed, a current answer carrying the "Replacement
                ' - " prefix is moved to the unprefixed answer of the same material and marked as
                ' answered by the system. It happens only if that target answer exists.
                If Not Model Is Nothing AndAlso Not Model.CurrentAnswer Is Nothing Then
                    Select Case Model.CurrentAnswer.BackendName
                        Case "Replacement - Glastra/Wood"
                            If Not Model.Answers("Glastra/Wood") Is Nothing Then
                                Model.CurrentAnswer = Model.Answers("Glastra/Wood")
                                Model.AnsweredBy = AnsweredBy.System
                            End If
                        Case "Replacement - Glastra"
                            If Not Model.Answers("Glastra") Is Nothing Then
                                Model.CurrentAnswer = Model.Answers("Glastra")
                                Model.AnsweredBy = AnsweredBy.System
                            End If
                    End Select
                End If
            End If

            '2021-05-19 - Setting the forgent images accordingly (07514 and 07680)
            If SourceWindow.ParentWindowset.Name.Contains("Forgent New Construction") Then
                ' The help images depend on which phrase the parent windowset's name contains. New
                ' construction is tested first, then replacement. The casement flags are only
                ' consulted when neither phrase is present.
                If bIsDoubleHungGeneric Or bIsForgentSlidingWindow Or bIsForgentTripleSlidingWindow Then
                    If Not Model.Answers("Glastra/Wood") Is Nothing Then Model.Answers("Glastra/Wood").HelpImage = "Product Tree\DH2WG.jpg"
                    If Not Model.Answers("Glastra") Is Nothing Then Model.Answers("Glastra").HelpImage = "Product Tree\DH2G.jpg"
                ElseIf bIsDoubleHungStudio Then
                    If Not Model.Answers("Glastra/Wood") Is Nothing Then Model.Answers("Glastra/Wood").HelpImage = "Product Tree\DHS2WG.jpg"
                    If Not Model.Answers("Glastra") Is Nothing Then Model.Answers("Glastra").HelpImage = "Product Tree\DHS2G.jpg"
                ElseIf bIsForgentDoubleHungDS Then
                    If Not Model.Answers("Glastra/Wood") Is Nothing Then Model.Answers("Glastra/Wood").HelpImage = "Product Tree\DHDS2WG.jpg"
                    If Not Model.Answers("Glastra") Is Nothing Then Model.Answers("Glastra").HelpImage = "Product Tree\DHDS2G.jpg"
                End If
            ElseIf SourceWindow.ParentWindowset.Name.Contains("Forgent Replacement") Then
                If bIsDoubleHungGeneric Or bIsForgentSlidingWindow Or bIsForgentTripleSlidingWindow Then
                    If Not Model.Answers("Glastra/Wood") Is Nothing Then Model.Answers("Glastra/Wood").HelpImage = "Product Tree\DH1WG.jpg"
                    If Not Model.Answers("Glastra") Is Nothing Then Model.Answers("Glastra").HelpImage = "Product Tree\DH1G.jpg"
                ElseIf bIsDoubleHungStudio Then
                    If Not Model.Answers("Glastra/Wood") Is Nothing Then Model.Answers("Glastra/Wood").HelpImage = "Product Tree\DHS1WG.jpg"
                    If Not Model.Answers("Glastra") Is Nothing Then Model.Answers("Glastra").HelpImage = "Product Tree\DHS1G.jpg"
                ElseIf bIsForgentDoubleHungDS Then
                    If Not Model.Answers("Glastra/Wood") Is Nothing Then Model.Answers("Glastra/Wood").HelpImage = "Product Tree\DHDS1WG.jpg"
                    If Not Model.Answers("Glastra") Is Nothing Then Model.Answers("Glastra").HelpImage = "Product Tree\DHDS1G.jpg"
                End If
            ElseIf bIsForgentCasementDS Then
                If Not Model.Answers("Glastra/Wood") Is Nothing Then Model.Answers("Glastra/Wood").HelpImage = "Product Tree\CSDSWG.jpg"
                If Not Model.Answers("Glastra") Is Nothing Then Model.Answers("Glastra").HelpImage = "Product Tree\CSDSG.jpg"
            ElseIf bIsCasementProduct Then
                If Not Model.Answers("Glastra/Wood") Is Nothing Then Model.Answers("Glastra/Wood").HelpImage = "Product Tree\CSAWWG.jpg"
                If Not Model.Answers("Glastra") Is Nothing Then Model.Answers("Glastra").HelpImage = "Product Tree\CSAWG.jpg"
            End If


            ' Trapezoid shapes add this answer to the list passed to ValidateInternalAnswers.
            If SourceWindow.Shape = WindowTypes.Trapezoid Then
                list.Add("Glastra/Wood")
            End If

        ElseIf bIsMultiSlide Or strSeries = "VistaLuxe Collection" And (bIsFoldingDoorOrWindow Or bIsSlidingDoor Or bIsGenericSingleSliding Or bIsGenericDoubleSliding _
                                                                           Or bIsGenericTripleSliding Or bIsGenericQuadSliding) Then
            ' This branch does no table lookup: visibility is set only by answer name.
            Model.HideAllAnswers()

            ' The aluminium variant shows two answers; every other product in this branch shows a
            ' single one.
            If bIsVistaLuxeAL Then
                Model.Answers.SetVisible(True, "Standard")
                Model.Answers.SetVisible(True, "Hi-Finity")
            Else
                Model.Answers.SetVisible(True, "Ultra")
            End If


        ElseIf strProduct <> "SashSet" And Not bIsExteriorDoor And Not bIsFoldingDoorOrWindow _
            And Not bIsSlidingDoorTransom And Not bIsSwingDoorTransom And Not bIsSashReplacementKit And Not bIsPocket And strSeries <> "VistaLuxe Collection" Then

            ''// Public PartGlazingFilterModelFromTable
            ''// Custom Question: No
            ''// Purpose: Hide all answers, then sets the visible to true for the models which the series/product can produce
            ''// Uses the Product/Model lookup table

            '' Lookup table in use: Product (column) / Series (row)

            '''' BODY

            '''' Care Sequence
            '***** Customized 9/9/2013 *****

            '' hide all answers
            Model.HideAllAnswers()

            ''// which product are we going with, need to lookup alternative lines
            ''//  doing single quad here, series don't matter in the lookup table anyways

            'ID 00349.02, start
            If bIsSlidingDoor And IsStileAndRailOverlapProduct(SourceWindow) Then
                ' Stile-and-rail overlap sliding doors swap the product key for the matching
                ' inline slider enum name, so table "11" is read under that row. Generic sliding
                ' types collapse into two shared keys instead. Unlisted product types keep the
                ' caller's strProduct.
                Select Case SourceWindow.ProductType
                    Case ProductTypes.SlidingGlassDoorDoubleInline
                        strProduct = ProductTypes.InlineDoubleSlider.ToString
                    Case ProductTypes.SlidingGlassDoorTripleInline
                        strProduct = ProductTypes.InlineTripleSlider.ToString
                    Case ProductTypes.SlidingGlassDoorQuadInline
                        strProduct = ProductTypes.InlineQuadSlider.ToString
                    Case ProductTypes.SlidingGlassDoorPocketInline
                        strProduct = ProductTypes.PocketInlineDoubleSlider.ToString
                    Case ProductTypes.SlidingGlassDoorTandemInline
                        strProduct = ProductTypes.TandemInlineDoubleSlider.ToString
                    Case Else
                        ' Do nothing
                End Select
            ElseIf bIsGenericSingleSliding Or bIsGenericQuadSliding Then
                ' Changed type
                strProduct = "SingleQuadSliding"
            ElseIf bIsGenericDoubleSliding Or bIsGenericTripleSliding Then
                ' Changed type
                strProduct = "DoubleTripleSliding"
            End If
            'ID 00349.02, end

            '' Sequence
            '' loop through answers showing what is allowed by the table
            Dim objAnswer As Answer
            Dim strAllow As String
            For Each objAnswer In Model.Answers

                ' The key order here is product, then series, then answer backend name, which
                ' differs from table "123", where the answer comes third and "-" fourth.
                strAllow = PK_LookupAttribute(SourceWindow, "11", strProduct, strSeries, objAnswer.BackendName)


                If strAllow = "True" Then
                    objAnswer.Visible = True
                End If

                ' This runs for every answer, whether or not the lookup above made it visible.
                If objAnswer.BackendName.Contains("EP Crank Out") Or objAnswer.BackendName.Contains("Magnum") And Not bIsSashReplacementKit Then
                    objAnswer.HelpImage = "QA\Milenix\Images\General\DefaultImageService.gif"
                End If
            Next

            ' Hide Viewport for complete units and mull kits
            If sUnitType = "Complete Unit" Or sUnitType = "Mull Kit" Then
                ' Runs after the table pass, so it hides this answer even when the table allowed
                ' it.
                If Not Model.Answers("Viewport") Is Nothing Then
                    Model.Answers("Viewport").Visible = False
                End If
            End If

            ' Frame-only units add this answer to the list for ValidateInternalAnswers instead of
            ' hiding it here.
            If sUnitType = "Frame Only" Then
                list.Add("Viewport")
            End If
            '  Hide profiles for casements with Mountain Air or Improved Energy package.
            If (sUnitPackage = "Mountain Air Package" Or sUnitPackage = "Improved Energy Package") And bIsCasementProduct Then
                ' For casements with either energy package, every crank-out and push-out variant
                ' is hidden, including their "Match" answers.
                If Not Model.Answers("Push Out") Is Nothing Then
                    Model.Answers("Push Out").Visible = False
                End If
                If Not Model.Answers("EP Crank Out") Is Nothing Then
                    Model.Answers("EP Crank Out").Visible = False
                End If
                If Not Model.Answers("Match EP Crank Out Profile") Is Nothing Then
                    Model.Answers("Match EP Crank Out Profile").Visible = False
                End If
                If Not Model.Answers("XL Crank Out") Is Nothing Then
                    Model.Answers("XL Crank Out").Visible = False
                End If
                If Not Model.Answers("Match XL Crank Out Profile") Is Nothing Then
                    Model.Answers("Match XL Crank Out Profile").Visible = False
                End If
                If Not Model.Answers("EP Push Out") Is Nothing Then
                    Model.Answers("EP Push Out").Visible = False
                End If
                If Not Model.Answers("Match EP Push Out Profile") Is Nothing Then
                    Model.Answers("Match EP Push Out Profile").Visible = False
                End If
            End If

            '  Allow only Sterling profiles for Double Hung with Mountain Air package.
            If sUnitPackage = "Mountain Air Package" And bIsDoubleHung Then
                ' Discards everything the table pass showed and leaves a single answer, if it
                ' exists. Later blocks in this branch can hide it again, but only the inswing and
                ' pivot-door blocks reveal anything afterwards.
                Model.HideAllAnswers()
                If Not Model.Answers("Sterling") Is Nothing Then
                    Model.Answers("Sterling").Visible = True
                End If
            End If

            ' Double and triple sliding products
            If bIsGenericDoubleSliding Or bIsGenericTripleSliding AndAlso bIsGenericDoubleSliding Or bIsGenericTripleSliding Then
                ' For the two series flags tested here, this one answer is hidden after the table
                ' pass.
                If bIsHeritage Or bIsClassic Then
                    If Not Model.Answers("#916") Is Nothing Then
                        Model.Answers("#916").Visible = False
                    End If
                End If
                If bIsUltra And (sUnitTypeOrItem = "Complete Unit" Or sUnitTypeOrItem = "Mull Kit") _
                    And Not bIsFieldService Then

                    ' Goes to ValidateInternalAnswers rather than being hidden directly.
                    list.Add("Traditional")

                End If
            End If

            ' hide crank outs for bay, bow and French casements
            If bIsCasementBay Or bIsCasementBow Or bIsFrenchCasement Then
                ' Bay, bow and French casements lose the crank-out and push-out answers that the
                ' table may have shown.
                If Not Model.Answers("EP Crank Out") Is Nothing Then
                    Model.Answers("EP Crank Out").Visible = False
                End If
                If Not Model.Answers("Match EP Crank Out Profile") Is Nothing Then
                    Model.Answers("Match EP Crank Out Profile").Visible = False
                End If
                If Not Model.Answers("XL Crank Out") Is Nothing Then
                    Model.Answers("XL Crank Out").Visible = False
                End If
                If Not Model.Answers("Match XL Crank Out Profile") Is Nothing Then
                    Model.Answers("Match XL Crank Out Profile").Visible = False
                End If
                If Not Model.Answers("EP Push Out") Is Nothing Then
                    Model.Answers("EP Push Out").Visible = False
                End If
                If Not Model.Answers("Match EP Push Out Profile") Is Nothing Then
                    Model.Answers("Match EP Push Out Profile").Visible = False
                End If
            End If

            ' Hide Push Out profiles for spring screen conversion kits
            If bIsSpringConversionKit Then
                ' Spring-screen conversion kits lose all four push-out variants.
                If Not Model.Answers("Push Out") Is Nothing Then Model.Answers("Push Out").Visible = False
                If Not Model.Answers("EP Push Out") Is Nothing Then Model.Answers("EP Push Out").Visible = False
                If Not Model.Answers("Match Push Out Profile") Is Nothing Then Model.Answers("Match Push Out Profile").Visible = False
                If Not Model.Answers("Match EP Push Out Profile") Is Nothing Then Model.Answers("Match EP Push Out Profile").Visible = False
            End If

            ' If Interior Product, hide exterior options
            If bIsInswingCasement Or bIsInswingFrenchCasement Or CC_IsInteriorCasedOpening(SourceWindow) Then
                ' Interior products are reset to nothing visible. Only inswing casements get an
                ' answer back. An interior cased opening ends this block with no visible answer,
                ' and later blocks can only hide, except the pivot-door block.
                Model.HideAllAnswers()
                If bIsInswingCasement Or bIsInswingFrenchCasement Then
                    Model.Answers.SetVisible(True, "Inswing")
                End If
            End If

            '   Hide Magnum, Old World Classic, Majesta and XL Sterling for combinations and bays
            If sUnitType = "Combination Only" Or bIsBay Then
                ' Combination-only units and bays lose four named answers.
                If Not Model.Answers("Magnum") Is Nothing Then
                    Model.Answers("Magnum").Visible = False
                End If
                If Not Model.Answers("Old World Classic") Is Nothing Then
                    Model.Answers("Old World Classic").Visible = False
                End If

                If Not Model.Answers("Majesta") Is Nothing Then
                    Model.Answers("Majesta").Visible = False
                End If
                If Not Model.Answers("XL Sterling") Is Nothing Then
                    Model.Answers("XL Sterling").Visible = False
                End If
            End If

            '   Hide Old World Classic and Majesta for jambliners.
            If sUnitType = "Jambliner Only" Then
                ' Jambliner-only units lose two of the answers hidden for combinations above.
                If Not Model.Answers("Old World Classic") Is Nothing Then
                    Model.Answers("Old World Classic").Visible = False
                End If
                If Not Model.Answers("Majesta") Is Nothing Then
                    Model.Answers("Majesta").Visible = False
                End If
            End If


            If AnyClassic(SourceWindow) Then
                ' Any classic window loses these three answers, including the Magnum "Match"
                ' variant.
                If Not Model.Answers("Magnum") Is Nothing Then
                    Model.Answers("Magnum").Visible = False
                End If
                If Not Model.Answers("Match Magnum Profile") Is Nothing Then
                    Model.Answers("Match Magnum Profile").Visible = False
                End If
                If Not Model.Answers("Old World Classic") Is Nothing Then
                    Model.Answers("Old World Classic").Visible = False
                End If
            End If

            If SourceWindow.Shape = WindowTypes.Studio And bIsDoubleHungGeneric Then
                ' Studio-shaped double-hung windows lose these two answers.
                If Not Model.Answers("Magnum") Is Nothing Then
                    Model.Answers("Magnum").Visible = False
                End If
                If Not Model.Answers("Old World Classic") Is Nothing Then
                    Model.Answers("Old World Classic").Visible = False
                End If
            End If

            ' strProduct is rewritten above only for sliding types, so the "Awning" test here
            ' compares the caller's product value.
            If SourceWindow.Shape = WindowTypes.Fixed And strProduct = "Awning" Then
                If Not Model.Answers("Push Out") Is Nothing Then
                    Model.Answers("Push Out").Visible = False
                End If
                If Not Model.Answers("EP Push Out") Is Nothing Then
                    Model.Answers("EP Push Out").Visible = False
                End If
                If Not Model.Answers("XL Crank Out") Is Nothing Then
                    Model.Answers("XL Crank Out").Visible = False
                End If
            End If

            ' This is the last block of the branch, so it replaces every earlier show or hide with
            ' a single visible answer for non-aluminium pivot doors.
            If bIsPivotDoor And Not bIsVistaLuxeAL Then
                Model.HideAllAnswers()
                Model.Answers.SetVisible(True, "Ultra")
            End If


        ElseIf strProduct = "SashSet" And bIsSashReplacementKit = False And bIsPocket = False Then

            ''// Public PartGlazingFilterModelFromTable
            ''// Nested Call: Yes
            ''// Custom Question: No
            ''// Purpose: Hide all answers, then sets the visible to true for the models which the series/product can produce
            ''// Uses the Sash lookup table

            '' Lookup table in use: Product (column) / Series (row)

            '''' BODY

            '''' Care Sequence

            '' hide all answers
            Model.HideAllAnswers()

            '' loop through answers showing what is allowed by the table
            Dim objAnswer As Answer
            Dim strAllow As String
            ' Table "92" is keyed by strBaseProduct rather than strProduct, then series, then the
            ' answer backend name.
            For Each objAnswer In Model.Answers
                strAllow = PK_LookupAttribute(SourceWindow, "92", strBaseProduct, strSeries, objAnswer.BackendName)

                If strAllow = "True" Then
                    objAnswer.Visible = True
                End If
            Next

            '   Hide push out answers for Ultra French casements
            If bIsUltra And bIsCasementProduct And SourceWindow.ProductConfiguration = ProductConfigurations.French And Not CC_IsOtherShape(SourceWindow) Then
                Dim objItem As Answer
                ' Uses a substring match, so every answer whose backend name contains "Push Out",
                ' including the EP and "Match" forms, is hidden.
                For Each objItem In Model.Answers
                    If objItem.BackendName.Contains("Push Out") Then
                        objItem.Visible = False
                    End If
                Next objItem
            End If

            ' With this package, studio and trapezoid double/single-hung sashes are reduced to one
            ' matching answer, if it exists.
            If sUnitPackage = "Mountain Air Package" And (bIsDoubleSingleHungStudio Or bIsDoubleSingleHungTrapezoid) Then
                Model.HideAllAnswers()
                If Not Model.Answers("Match Sterling Profile") Is Nothing Then
                    Model.Answers("Match Sterling Profile").Visible = True
                End If
            End If

            ' Casement transom/picture sashes with either energy package are reduced to the single
            ' crank-out match answer.
            If (sUnitPackage = "Mountain Air Package" Or sUnitPackage = "Improved Energy Package") And bIsCasementTransomPicture Then
                Model.HideAllAnswers()
                If Not Model.Answers("Match Crank Out Profile") Is Nothing Then
                    Model.Answers("Match Crank Out Profile").Visible = True
                End If
            End If

            ' Hide push out profiles for spring screen conversion kits
            If bIsSpringConversionKit Then
                ' Same spring-conversion hide as in the window branch, applied to sash answers.
                If Not Model.Answers("Push Out") Is Nothing Then Model.Answers("Push Out").Visible = False
                If Not Model.Answers("Match Push Out Profile") Is Nothing Then Model.Answers("Match Push Out Profile").Visible = False
                If Not Model.Answers("EP Push Out") Is Nothing Then Model.Answers("EP Push Out").Visible = False
                If Not Model.Answers("Match EP Push Out Profile") Is Nothing Then Model.Answers("Match EP Push Out Profile").Visible = False
            End If

            If (bIsDoubleSingleHungStudio Or bIsDoubleSingleHungTrapezoid) And (bIsUltra) Then
                ' Ultra studio and trapezoid sashes lose the crank-out and push-out match answers.
                If Not Model.Answers("Match EP Crank Out Profile") Is Nothing Then
                    Model.Answers("Match EP Crank Out Profile").Visible = False
                End If
                If Not Model.Answers("Match XL Crank Out Profile") Is Nothing Then
                    Model.Answers("Match XL Crank Out Profile").Visible = False
                End If
                If Not Model.Answers("Match EP Push Out Profile") Is Nothing Then
                    Model.Answers("Match EP Push Out Profile").Visible = False
                End If
            End If

        ElseIf bIsSlidingDoorTransom Or bIsSwingDoorTransom And strSeries <> "VistaLuxe Collection" Then

            ''// Public TransomFilterModelFromTable
            ''// Nested Call: Yes
            ''// Custom Question: No
            ''// Purpose: Hide all answers, then sets the visible to true for the models which the series/product can produce

            '''' Care Sequence
            '' hide all answers
            Model.HideAllAnswers()

            ' Transoms start with every answer hidden. When bRunTransomProfiles is false nothing
            ' below reveals any answer, so the transom ends with none visible.
            Dim strUnitType As String
            Dim sOperation As String

            If bRunTransomProfiles = True Then
                strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Type")
                ' Applies only to direct-set frames whose Profile question is still blank, which
                ' is what an empty CurrentStringValue means here.
                If strUnitType.Contains("Direct Set") Then
                    If Not SourceWindow.QuestionGroups("Unit") Is Nothing Then
                        If Not SourceWindow.QuestionGroups("Unit").Questions("Profile") Is Nothing Then
                            If SourceWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue = "" Then
                                sOperation = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation")
                                If bIsSlidingDoorTransom Or bIsSwingDoorTransom And sOperation = "Outswing" Then
                                    If Not Model.Answers("Match Crank Out Profile") Is Nothing Then
                                        ' The current answer is assigned while the answer is still
                                        ' hidden; the reveal blocks below then make this crank-out
                                        ' match answer visible for both transom kinds.
                                        Model.CurrentAnswer = Model.Answers("Match Crank Out Profile")
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ''' If we are running Direct set products with no profile selected. The crankout should automamtically be selected for outswing Trapezoids, French windows,_
                ''' and eyebrow windows.

                If bIsSlidingDoorTransom Then
                    ' Sliding-door transoms show the sliding-door and crank-out match answers,
                    ' plus push-out matching in the two listed series.
                    If Not Model.Answers("Match Sliding Door Profile") Is Nothing Then
                        Model.Answers("Match Sliding Door Profile").Visible = True
                    End If
                    If Not Model.Answers("Match Crank Out Profile") Is Nothing Then
                        Model.Answers("Match Crank Out Profile").Visible = True
                    End If
                    If strSeries = "Ultra Series" Or strSeries = "Heritage Series" Then
                        If Not Model.Answers("Match Push Out Profile") Is Nothing Then
                            Model.Answers("Match Push Out Profile").Visible = True
                        End If
                    End If
                ElseIf bIsSwingDoorTransom Then
                    ' The operation is re-read here because the earlier read only happens on the
                    ' direct-set path.
                    sOperation = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation")
                    If sOperation = "Inswing" Then
                        If Not Model.Answers("Match Traditional Profile") Is Nothing Then
                            Model.Answers("Match Traditional Profile").Visible = True
                        End If
                        If strSeries = "Ultra Series" Then
                            If Not Model.Answers("Match Inswing Door Profile") Is Nothing Then
                                Model.Answers("Match Inswing Door Profile").Visible = True
                            End If
                        End If
                    ElseIf sOperation = "Outswing" Then
                        If Not Model.Answers("Match Outswing Door Profile") Is Nothing Then
                            Model.Answers("Match Outswing Door Profile").Visible = True
                        End If
                        ' Radius-head transoms in this series undo the outswing-door answer shown
                        ' just above.
                        If strSeries = "Classic Series" And (bIsRadiusHead) Then
                            If Not Model.Answers("Match Outswing Door Profile") Is Nothing Then
                                Model.Answers("Match Outswing Door Profile").Visible = False
                            End If
                        End If
                    End If
                    ' Shown for every swing-door transom, whatever its operation.
                    If Not Model.Answers("Match Crank Out Profile") Is Nothing Then
                        Model.Answers("Match Crank Out Profile").Visible = True
                    End If
                    If strSeries = "Ultra Series" Or strSeries = "Heritage Series" Then
                        If Not Model.Answers("Match Push Out Profile") Is Nothing Then
                            Model.Answers("Match Push Out Profile").Visible = True
                        End If
                    End If
                End If

            End If


        ElseIf Not bIsExteriorDoor And Not bIsFoldingDoorOrWindow And strProduct <> "Multi Sliding Door" _
            And Not bIsPocket And Not (strSeries = "Advantage Series" And sUnitType = "Frame Only") _
            And strSeries <> "VistaLuxe Collection" Then

            ''// Sequence
            '' loop through answers showing what is allowed by the table
            Dim objAnswer As Answer
            Dim strAllow As String
            ' Fallback for remaining non-door products: the hide comes before the loop, so table
            ' "94", keyed by base product and series, alone decides what is visible.
            Model.HideAllAnswers()
            For Each objAnswer In Model.Answers
                strAllow = PK_LookupAttribute(SourceWindow, "94", strBaseProduct, strSeries, objAnswer.BackendName)

                If strAllow = "True" Then
                    objAnswer.Visible = True
                End If
            Next
        ElseIf bIsPocket Or strProduct = "Multi Sliding Door" Then
            ' Pocket and multi-sliding-door products end with no visible answers.
            Model.HideAllAnswers()
        ElseIf (bIsExteriorDoor Or bIsFoldingDoorOrWindow) And strSeries <> "VistaLuxe Collection" Then
            If strSeries <> "Latitude Series" And strSeries <> "Windquest Series" Then
                '' loop through answers showing what is allowed by the table
                Dim objAnswer As Answer
                Dim strAllow As String
                Model.HideAllAnswers()
                For Each objAnswer In Model.Answers
                    ' Table "113" is keyed by series first and "-" for product, so every door or
                    ' folding product in a series shares one row.
                    strAllow = PK_LookupAttribute(SourceWindow, "113", strSeries, "-", objAnswer.BackendName)

                    If strAllow = "True" Then
                        objAnswer.Visible = True
                    End If
                Next

                ' Commercial doors hide this answer after the table pass.
                If bIsCommercialDoor Then
                    If Not Model.Answers("Craftsman") Is Nothing Then
                        Model.Answers("Craftsman").Visible = False
                    End If
                End If
                ' Example: sQNumberPanels = 3 or more hides it for exterior doors, while 1 or 2
                ' keeps whatever the table decided.
                If bIsExteriorDoor And sQNumberPanels >= 3 Then
                    Model.Answers.SetVisible(False, "Craftsman")
                End If
                If bIsCornerSectionSource And bIsExteriorDoor Or bIsComponentPartsSaddle Then
                    ' SetVisible(False, name) hides the named answer in one call, without the
                    ' explicit Nothing check used elsewhere in this method.
                    Model.Answers.SetVisible(False, "Craftsman")
                End If
                ' Added for every product in this block, whether or not the answer is still
                ' visible.
                list.Add("Craftsman")
            End If
        ElseIf strSeries = "VistaLuxe Collection" Then
            '' loop through answers showing what is allowed by the table
            Dim objAnswer As Answer
            Dim strAllow As String
            Model.HideAllAnswers()
            For Each objAnswer In Model.Answers
                ' Uses the same product/series table "11" as the main window branch.
                strAllow = PK_LookupAttribute(SourceWindow, "11", strProduct, strSeries, objAnswer.BackendName)

                If strAllow = "True" Then
                    objAnswer.Visible = True
                End If
            Next
        Else
            ''// hide the model
            Model.Visible = False
        End If

        ' Hide everything for lineal bulk parts.
        If bIsLinealBulkParts Then
            ' Runs after the chain, so it overrides whatever any branch showed.
            Model.HideAllAnswers()
        End If

        ' Hide all answers for Teutonic sliding doors and transoms, except FSC ones.
        If strSeries = "Teutonic Series" And (bIsSlidingDoor Or bIsSlidingDoorTransom) And Not (bIsFSCSlidingDoor Or bIsFSCSlidingDoorTransom) Then
            ' Also runs after the chain, clearing sliding doors and transoms in this series unless
            ' they are FSC products.
            Model.HideAllAnswers()
        End If

        ' When translation case 22 is allowed for a replacement windowset and the visible current
        ' answer is one of the new-construction answers, only the answer's source changes to
        ' system; the answer itself is kept.
        If QATranslate_IsTranslateAllowed(SourceWindow, 22) AndAlso SourceWindow.ParentWindowset.Name.Contains("Forgent Replacement") AndAlso Not Model.CurrentAnswer Is Nothing _
            AndAlso Model.CurrentAnswer.Visible AndAlso (Model.CurrentAnswerBackendName = "New Construction - Glastra/Wood" Or Model.CurrentAnswerBackendName = "New Construction - Glastra") Then
            Model.AnsweredBy = AnsweredBy.System
        End If

        '********** Begin Pre Internal **********
        ''// Filter by AWindow, not by Window, but filtering using internal manner
        ValidateInternalAnswers(SourceWindow, Model, list)

        '********** End Pre Internal **********

        ''// Validate Required Value
        Call ValidateCurrentQuestion(Model, SourceWindow)
        ' Holds the first non-empty Model value found in the group. It is never reset, so every
        ' later window is matched against that first value, which may come from a window other
        ' than SourceWindow.
        Dim backendvalue As String = ""
        ' Without a parent windowset or window group there is nothing to propagate to.
        If Not SourceWindow.ParentWindowset Is Nothing Then
            Dim parentWindowGroup As WindowGroup = SourceWindow.ParentWindowset.ParentWindowGroup
            If Not parentWindowGroup Is Nothing Then
                ' Walks every windowset of the group, including the one that holds SourceWindow,
                ' in collection order.
                For Each sWinset As Windowset In SourceWindow.ParentWindowset.ParentWindowGroup.WindowSets
                    For Each swin As Window In sWinset.Windows
                        ' A window whose Model value is empty produces an empty string here. Until
                        ' a first value is found such windows are skipped, and afterwards they are
                        ' still processed like any other window.
                        Dim strModelvalue As String = GetQuestionCurrentBackEndValue(swin, "Unit", "Model")
                        Dim matchingprofile As String = ""
                        ' The first window with a Model value becomes the source: its Model
                        ' question gets CommonLocked = 1, and its answer is left unchanged.
                        If backendvalue = "" Then
                            If strModelvalue <> "" Then
                                backendvalue = strModelvalue
                                swin.QuestionGroups("Unit").Questions("Model").CommonLocked = 1

                            End If
                        Else
                            If backendvalue <> "" Then
                                If CC_IsDoubleSingleHungStudio(swin) Or CC_IsDoubleSingleHungTransom(swin) Or _
                                    (backendvalue.Contains("EP Crank Out") Or backendvalue.Contains("XL Crank Out")) And bIsCasementTransomPicture Or _
                                    swin.ProductConfiguration = 1 And swin.ProductType = 2 Then
                                    ' Turns a plain profile into its "Match" answer name. Example:
                                    ' a plain value P becomes "Match P Profile", and a value
                                    ' already containing "Match" is used unchanged. The special
                                    ' name handled just below maps differently depending on
                                    ' whether the target is a studio.
                                    If Not backendvalue.Contains("Match") Then
                                        If backendvalue <> "Old World Classic" Then
                                            matchingprofile = "Match " + backendvalue + " Profile"
                                        Else
                                            If CC_IsDoubleSingleHungStudio(swin) Then
                                                matchingprofile = "Match Magnum Profile"
                                            Else
                                                matchingprofile = "Match Old World Classic Profile"
                                            End If
                                        End If
                                    Else
                                        matchingprofile = backendvalue
                                    End If

                                ElseIf CC_IsDoubleHung(swin) Or CC_IsSingleHung(swin) Or CC_IsDoubleSlider(swin) Or CC_IsSingleSlider(swin) Or _
                                    CC_IsTripleSlider(swin) Or CC_IsPictureSlider(swin) Or _
                                    (backendvalue.Contains("EP Crank Out") Or backendvalue.Contains("XL Crank Out")) And Not bIsCasementTransomPicture Then
                                    ''theoretically this will also cover the rest (all with "Match" not having a profile anyway)
                                    If Not backendvalue.Contains("Match") Then
                                        ' Hung and slider windows take plain profiles, so a
                                        ' "Match" value is stripped back to its base profile name
                                        ' below.
                                        matchingprofile = backendvalue
                                    Else
                                        ' Order matters. The non-XL test keeps "Match XL Sterling
                                        ' Profile", which contains both words, from mapping to the
                                        ' shorter name, so it reaches the XL branch and yields "XL
                                        ' Sterling". A "Match" value naming none of these profiles
                                        ' leaves matchingprofile empty.
                                        If backendvalue.Contains("Traditional") Then
                                            matchingprofile = "Traditional"
                                        ElseIf backendvalue.Contains("Sterling") And Not backendvalue.Contains("XL") Then
                                            matchingprofile = "Sterling"
                                        ElseIf backendvalue.Contains("Magnum") Then
                                            matchingprofile = "Magnum"
                                        ElseIf backendvalue.Contains("Majesta") Then
                                            matchingprofile = "Majesta"
                                        ElseIf backendvalue.Contains("XL Sterling") Then
                                            matchingprofile = "XL Sterling"
                                        ElseIf backendvalue.Contains("EP Crank Out") Then
                                            matchingprofile = "EP Crank Out"
                                        ElseIf backendvalue.Contains("EP Push Out") Then
                                            matchingprofile = "EP Push Out"
                                        ElseIf backendvalue.Contains("XL Crank Out") Then
                                            matchingprofile = "XL Crank Out"
                                        End If
                                    End If

                                Else ' Type of window doesn't have a matching profile and definitely needs not profile to cross over
                                    ' Exit For leaves only the loop over this windowset's windows,
                                    ' so the remaining windows of this set are not updated; the
                                    ' outer loop continues with the next windowset.
                                    If (CC_IsSlidingDoorTransom(swin) Or CC_IsSwingingDoorTransom(swin)) And CC_RunTransomProfiles(swin) Or CC_IsExteriorDoor(swin) Then
                                        ''need to be here for the next upgrade - when constant changes to called function
                                        Exit For
                                    Else
                                        ' Other window types receive the source value unchanged.
                                        matchingprofile = backendvalue
                                    End If

                                End If

                                ' Each lookup is guarded so a window without a Unit group or Model
                                ' question is skipped.
                                Dim qGroup As QuestionGroup = swin.QuestionGroups("Unit")
                                If Not qGroup Is Nothing Then
                                    Dim qModel As Question = qGroup.Questions("Model")
                                    If Not qModel Is Nothing Then

                                        ' Filter models in Windquest New Construction work flow
                                        ' 2021-07-01 - Modified to contains because NC is now "New Construction - Glastra/Wood or New Construction - Glastra"
                                        If strSeries = "Windquest Series" And backendvalue.Contains("New Construction") Then
                                            ' strSeries is the source window's series, not swin's.
                                            ' When the source model is a new-construction answer,
                                            ' every non-new-construction answer on the target is
                                            ' hidden and no current answer is set.
                                            For Each qAnswer As WeltaRia.Answer In qModel.Answers
                                                If Not qAnswer.BackendName.Contains("New Construction") Then
                                                    qAnswer.Visible = False
                                                End If
                                            Next
                                            ' After the answer loop has ended, Continue For
                                            ' applies to the loop over windows, so processing
                                            ' moves to the next window.
                                            Continue For
                                        End If

                                        ' 2021-07-01 - Modified to contains because Replacement is now "Replacement - Glastra/Wood or Replacement - Glastra"
                                        If strSeries = "Windquest Series" And backendvalue.Contains("Replacement") Then
                                            ' Same as the block above for replacement answers: the
                                            ' other answers are hidden, the current answer is not
                                            ' touched, and processing moves to the next window.
                                            For Each qAnswer As WeltaRia.Answer In qModel.Answers
                                                If Not qAnswer.BackendName.Contains("Replacement") Then
                                                    qAnswer.Visible = False
                                                End If
                                            Next
                                            Continue For
                                        End If

                                        ' Table "179" is looked up with the target window, keyed
                                        ' by the source model value; only a result of exactly
                                        ' "True" lets the value be copied.
                                        Dim sBannedModel As String = PK_LookupAttribute(swin, "179", backendvalue, "-", "-")

                                        'If Model is not visible for current window then don't set value
                                        If qModel.Visible And sBannedModel = "True" Then
                                            ' The matching profile is set and the question locked
                                            ' at product level, so the target's model follows the
                                            ' source; a hidden Model question on the target is
                                            ' left alone.
                                            qModel.SetCurrentAnswer(matchingprofile)
                                            qModel.Locked = True
                                            qModel.CommonLocked = CommonLock.Product
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next swin
                Next sWinset
            End If
        End If

    End Sub
#End Region

End Class
