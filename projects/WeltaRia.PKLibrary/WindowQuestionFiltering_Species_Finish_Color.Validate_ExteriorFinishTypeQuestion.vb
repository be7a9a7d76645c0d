' Works out which exterior finish questions a window shows (overall exterior finish, sash finish,
' frame finish, casing finish, divided lite bar finish, bar material and margin cover finish) and
' which of their answers remain offered, from other questions' back-end values and the
' CSSharedFunctions CC_ checks. Parts-series windows take a short path that touches only the
' overall finish question. Every other window goes through one of three branches: hide everything,
' a table-315 lookup for component parts, or a general path that picks table names for
' ValidateFinishAnswersFromTable and builds answer-name lists for
' CSSharedFunctions.ValidateInternalAnswers. Each question is filtered first and only then passed
' to ValidateCurrentQuestion. A group pass then copies the first unit's frame and casing finish to
' the other units in the window group and locks them there. Lastly the bar material and margin
' cover questions are narrowed.
Imports WeltaRia
Imports ZALDETIA.Language
Imports ZALDETIA.Debug
Imports TormeVex
Imports System.Text.RegularExpressions
Partial Public Class WindowQuestionFiltering_Species_Finish_Color
    Inherits VSAPKLibrary


#Region "Private Functions"

    '/*****************************************************************************************
    'COMMENTS: Validates the Exterior Finish Type Question
    '******************************************************************************************/
    Private Sub Validate_ExteriorFinishTypeQuestion(ByVal SourceWindow As AWindow, ByRef ExteriorFinishType As Question, ByRef ExteriorSashFinishType As Question, ByRef ExteriorFrameFinishType As Question, ByRef ExteriorCasingFinish As Question, ByRef ExteriorBarFinish As Question, ByRef ExteriorBarMaterial As Question, ByRef ExteriorMarginCoverFinish As Question)
        ' Parts series short path: only ExteriorFinishType is used, and the method returns before
        ' the sash and frame questions are checked for Nothing.
        If SourceWindow.SeriesName = "Parts" Then
            ' With no overall finish question nothing is done at all, not even a
            ' ValidateCurrentQuestion call.
            If ExteriorFinishType Is Nothing Then Exit Sub
            ' All answers are hidden first, so a window that is not a stand-alone panel insert, or
            ' whose insert material matches neither case below, is validated with no visible
            ' answers.
            ExteriorFinishType.HideAllAnswers()
            If CSSharedFunctions.CC_IsStandAloneComponentPartsPanelInsert(CType(SourceWindow, Window)) Then
                Dim strTable As String = ""
                ' Only these two panel insert materials map to a table; any other value, blank
                ' included, leaves strTable empty and no answers are shown again.
                Select Case CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Panel Insert Material", True, "")
                    Case "Metal Exterior/Wood Interior"
                        strTable = "EXT1"
                    Case "Wood Exterior/Interior"
                        strTable = "EXT10"
                End Select
                If strTable <> "" Then
                    ValidateFinishAnswersFromTable(SourceWindow, strTable, ExteriorFinishType)
                End If
            End If
            ' Unlike the main path, which passes SourceWindow, this validation passes Nothing as
            ' the window.
            ValidateCurrentQuestion(ExteriorFinishType, Nothing)
            Exit Sub
        End If

        ' Only these three questions must exist to go on. The casing, bar finish, bar material and
        ' margin cover questions are not checked here, and later steps use some of them directly.
        If ExteriorFinishType Is Nothing Or ExteriorSashFinishType Is Nothing Or ExteriorFrameFinishType Is Nothing Then Exit Sub

        Dim ExteriorFrameAnswers As New List(Of String)
        Dim ExteriorFrameFinishTypeTempAnswers As New List(Of String)
        Dim ExteriorSashFinishTypeTempAnswers As New List(Of String)
        ' Each input is read with the same pattern (window, question group, question name, True,
        ' ""). The checks below treat a blank result as "not answered", as with AstragalType and
        ' ExteriorCasing.
        Dim model As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
        Dim SashType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")
        Dim PanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True, "")
        Dim PanelType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Type", True, "")
        Dim PanelGrain As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Grain", True, "")
        Dim Species As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Species", True, "")
        Dim ExteriorSaddleMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Saddle Material", True, "")
        Dim ExteriorBarMat As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Bar Material", True, "")
        Dim extBarFin As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Divided Lite Bar Finish", True, "")
        Dim changeSpecies As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Change Species", True, "")
        Dim UnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        Dim Hinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
        Dim SideliteOp As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sidelite Operation", True, "")
        Dim [Operator] As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True, "")
        Dim ExteriorSubUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True, "")
        Dim WindowScreen As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen", True, "")
        Dim AstragalType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Astragal Type", True, "")
        Dim AstragalMarginCover As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Astragal Margin Cover", True, "")
        ' The exterior casing choice is read from the window's parent wrapping, cast to
        ' VSAWrapping, rather than from the window itself.
        Dim ExteriorCasing As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
        Dim ComponentParts As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part", True, "")
        Dim WhichPiece As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Which Piece", True, "")
        Dim parentWSE As Windowset
        Dim parentWSEW As Window
        ' extBarLookupTable is reused in turn as the component-part key for table 315, the sash
        ' finish table and the bar finish table. It is never reset between these uses.
        Dim extBarLookupTable As String = ""
        Dim group As String = ""
        Dim tblEntry As String = ""
        ' These flags are computed once up front. Some later checks call the same
        ' CSSharedFunctions predicate again, such as CC_IsUltra and CC_IsOtherShape, instead of
        ' using the stored flag.
        Dim ComponentPartsIntCasing As Boolean = CSSharedFunctions.CC_IsComponentPartsIntCasing(SourceWindow)
        Dim ComponentPartsExtCasing As Boolean = CSSharedFunctions.CC_IsComponentPartsExtCasing(SourceWindow)
        Dim ComponentPartsHardware As Boolean = CSSharedFunctions.CC_IsComponentPartsHardware(SourceWindow)
        Dim ComponentPartsWeatherstrip As Boolean = CSSharedFunctions.CC_IsComponentPartsWeatherstrip(SourceWindow)
        Dim ComponentPartsGlazingBead As Boolean = CSSharedFunctions.CC_IsComponentPartsGlazingBead(SourceWindow)
        Dim ComponentPartsSaddle As Boolean = CSSharedFunctions.CC_IsComponentPartsSaddle(SourceWindow)
        Dim ComponentPartsExtensionJamb As Boolean = CSSharedFunctions.CC_IsComponentPartsExtensionJambs(SourceWindow)
        Dim ComponentPartsStops As Boolean = CSSharedFunctions.CC_IsComponentPartsStops(SourceWindow)
        Dim ComponentPartsOperatorCover As Boolean = CSSharedFunctions.CC_IsComponentPartsOperatorCover(SourceWindow)
        Dim ComponentPartsFrameComponent As Boolean = CSSharedFunctions.CC_IsComponentPartsFrameComponents(SourceWindow)
        Dim ComponentPartsSashComponent As Boolean = CSSharedFunctions.CC_IsComponentPartsSashComponents(SourceWindow)
        Dim ComponentPartsOtherComponent As Boolean = CSSharedFunctions.CC_IsComponentPartsOtherComponent(SourceWindow)
        Dim CC_IsExteriorPDLKit As Boolean = CSSharedFunctions.CC_IsExteriorPDLKit(SourceWindow)
        Dim ComponentPartsMiscKit As Boolean = CSSharedFunctions.CC_IsComponentPartsMiscKit(SourceWindow)
        Dim CC_IsVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(SourceWindow)
        Dim CC_IsUltra As Boolean = CSSharedFunctions.CC_IsUltra(SourceWindow)
        Dim CC_IsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
        Dim CC_IsDoubleHung As Boolean = CSSharedFunctions.CC_IsDoubleHung(SourceWindow)
        Dim CC_IsSingleHung As Boolean = CSSharedFunctions.CC_IsSingleHung(SourceWindow)
        Dim CC_IsDoubleSlider As Boolean = CSSharedFunctions.CC_IsDoubleSlider(SourceWindow)
        Dim CC_IsTripleSlider As Boolean = CSSharedFunctions.CC_IsTripleSlider(SourceWindow)
        Dim CC_IsSingleSliding As Boolean = CSSharedFunctions.CC_IsSingleSliding(SourceWindow)
        Dim CC_IsDoubleSliding As Boolean = CSSharedFunctions.CC_IsDoubleSliding(SourceWindow)
        Dim CC_IsTripleSliding As Boolean = CSSharedFunctions.CC_IsTripleSliding(SourceWindow)
        Dim CC_IsQuadSliding As Boolean = CSSharedFunctions.CC_IsQuadSliding(SourceWindow)
        Dim CC_IsExteriorDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
        Dim CC_IsPocketWindow As Boolean = CSSharedFunctions.CC_IsPocketWindow(SourceWindow)
        Dim CC_IsDirectSet As Boolean = CSSharedFunctions.CC_IsDirectSet(SourceWindow)
        Dim CC_IsVistaLuxe As Boolean = CSSharedFunctions.CC_IsVistaLuxe(SourceWindow)
        Dim CC_IsVistaLuxeDirectSet As Boolean = CSSharedFunctions.CC_IsVistaLuxeDirectSet(SourceWindow)
        Dim CC_IsVistaLuxeCasementAwningDirectSet As Boolean = CSSharedFunctions.CC_IsVistaLuxeCasementAwningDirectSet(SourceWindow)
        Dim CC_IsUserOnDevServer As Boolean = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
        Dim CC_IsSashKit As Boolean = CSSharedFunctions.CC_IsSashKit(SourceWindow)
        Dim CC_IsNewKDoorPanels As Boolean = CSSharedFunctions.CC_IsNewKDoorPanels(SourceWindow)
        Dim CC_IsVivante As Boolean = CSSharedFunctions.CC_IsVivante(SourceWindow)
        Dim CC_IsVivanteDirectSet As Boolean = CSSharedFunctions.CC_IsVivanteDirectSet(SourceWindow)
        Dim ventingSidelite As Boolean = CSSharedFunctions.CC_IsVentingSidelite(SourceWindow)
        Dim CC_IsHeritage As Boolean = CSSharedFunctions.CC_IsHeritage(SourceWindow)
        Dim CC_IsFSCExteriorDoor As Boolean = CSSharedFunctions.CC_IsFSCExteriorDoor(SourceWindow)
        Dim CC_IsFSCSlidingDoor As Boolean = CSSharedFunctions.CC_IsFSCSlidingDoor(SourceWindow)
        Dim CC_IsFSCSlidingDoorTransom As Boolean = CSSharedFunctions.CC_IsFSCSlidingDoorTransom(SourceWindow)
        Dim CC_IsFSCSwingingDoorTransom As Boolean = CSSharedFunctions.CC_IsFSCSwingingDoorTransom(SourceWindow)
        Dim CC_IsLooseScreenAstragal As Boolean = CSSharedFunctions.CC_IsLooseScreenAstragal(SourceWindow)
        Dim CC_IsFoldingDoorOrWindow As Boolean = CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)
        Dim CC_IsRadiusInSquareOut As Boolean = CSSharedFunctions.CC_IsRadiusInSquareOut(SourceWindow)
        Dim CC_IsOtherShape As Boolean = CSSharedFunctions.CC_IsOtherShape(SourceWindow)
        Dim int As Single

        If Not SourceWindow.ParentWindowset Is Nothing Then
            If Not SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                int = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If
        ' Both flags are set only in the general branch below, so the bar finish and bar material
        ' rules near the end act only when neither of the first two branches ran.
        Dim IsKDoor As Boolean = False
        Dim IsNewKDoor As Boolean = False

        ' VB gives And higher precedence than Or, and Not applies after the comparison, so the
        ' Glass Only term means "Glass Only with a non-Fiberglass sash". A Fiberglass Glass Only
        ' unit therefore skips this branch and reaches the general branch, which hides its frame
        ' finish.
        If CSSharedFunctions.CC_IsVinyl(SourceWindow) Or UnitType = "Combination Only" Or _
                UnitType = "Grille Only" Or _
                UnitType = "Evo Operator Conversion Kit" Or _
                (UnitType = "Glass Only") And Not SashType = "Fiberglass" Or _
                ComponentPartsHardware Or _
                ComponentPartsWeatherstrip Or _
                ComponentPartsIntCasing Or _
                ComponentPartsGlazingBead Or _
                ComponentPartsExtensionJamb Or _
                ComponentPartsOperatorCover Or _
                ComponentPartsStops Or _
                ComponentPartsOtherComponent Or _
                ComponentPartsMiscKit Then

            ' Only the overall finish is hidden here. Sash and frame visibility are left as they
            ' were and no table is applied, and control goes straight to the shared validation
            ' after the branches.
            ExteriorFinishType.Visible = False
        ElseIf CC_IsVinyl = False And (ComponentPartsFrameComponent Or ComponentPartsSashComponent) Then
            ExteriorFinishType.Visible = False
            ' Table key choice: a sliding door that is not an exterior PDL kit uses "GA" unless it
            ' is a screen astragal (component part or loose) on a non-Ultra unit. A loose screen
            ' astragal also uses "GA", and an exterior PDL kit uses "ALL". Any other case leaves
            ' the key empty and skips both lookups.
            If CC_IsSlidingDoor And Not CC_IsExteriorPDLKit And Not (((ComponentParts = "Screen Astragal") Or CC_IsLooseScreenAstragal) And Not CC_IsUltra) Then
                extBarLookupTable = "GA"
            ElseIf CC_IsLooseScreenAstragal Then
                extBarLookupTable = "GA"
            ElseIf CC_IsExteriorPDLKit Then
                extBarLookupTable = "ALL"
            End If
            If extBarLookupTable <> "" And Not ExteriorSashFinishType Is Nothing Then
                group = "Exterior Sash"
                ' The lookup does not depend on the loop's answer, so every pass gives the same
                ' result. The sash question ends up visible only when table 315 returns exactly
                ' "True" for this key, component part and group. If there are no answers,
                ' visibility is left unchanged.
                For Each extcollAT As Answer In ExteriorSashFinishType.Answers
                    tblEntry = CommonConstants.PK_LookupAttribute(SourceWindow, "315", extBarLookupTable, ComponentParts, group)
                    If tblEntry = "True" Then
                        ExteriorSashFinishType.Visible = True
                    Else
                        ExteriorSashFinishType.Visible = False
                    End If
                Next
            End If
            If extBarLookupTable <> "" And Not ExteriorFrameFinishType Is Nothing Then
                group = "Exterior Frame"

                For Each extcollAT As Answer In ExteriorFrameFinishType.Answers
                    ' ComponentParts is overwritten here with the Replacement Component Part if
                    ' one is set, otherwise with Component Part. The new value outlasts the loop.
                    ComponentParts = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Component Part", True, "")
                    If ComponentParts = "" Then ComponentParts = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part", True, "")
                    tblEntry = CommonConstants.PK_LookupAttribute(SourceWindow, "315", extBarLookupTable, ComponentParts, group)
                    ' A loose screen astragal keeps the frame finish visible whatever the table
                    ' says. Otherwise the frame finish is visible only when the entry is "True".
                    If tblEntry <> "True" And Not CC_IsLooseScreenAstragal Then
                        ExteriorFrameFinishType.Visible = False
                    ElseIf CC_IsLooseScreenAstragal Then
                        ExteriorFrameFinishType.Visible = True
                    Else
                        ExteriorFrameFinishType.Visible = True
                    End If
                Next
                ' If the loop ran, ComponentParts holds the replacement or component part. The
                ' check then re-reads plain Component Part so that margin covers and screen
                ' astragals are recognised even when a replacement part is set.
                If ComponentParts <> "" Then
                    ComponentParts = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part", True, "")
                    If ComponentParts = "Astragal Margin Cover" Or ComponentParts = "Screen Astragal" Then
                        ' For astragal margin covers and screen astragals the sash finish is cut
                        ' down to exactly these three answers.
                        ExteriorSashFinishType.HideAllAnswers()
                        ExteriorSashFinishType.Answers.Item("Anodized").Visible = True
                        ExteriorSashFinishType.Answers.Item("Mica 70% Fluoropolymer").Visible = True
                        ExteriorSashFinishType.Answers.Item("70% Fluoropolymer").Visible = True
                    End If
                End If
            End If
        Else
            ' General branch: start with sash and frame finish shown and the overall and bar
            ' finish hidden, then narrow by unit type. Here ExteriorBarFinish must not be Nothing.
            ExteriorFinishType.Visible = False
            ExteriorSashFinishType.Visible = True
            ExteriorFrameFinishType.Visible = True
            ExteriorBarFinish.Visible = False
            ' Sash-only kinds of unit hide the frame finish. As above, the Glass Only term groups
            ' as "Glass Only And Fiberglass" because And binds tighter than Or.
            If UnitType = "Sash Only" Or _
            UnitType = "Astragal Only" Or _
            UnitType = "Stationary Astragal Only" Or _
            (UnitType = "Glass Only") And SashType = "Fiberglass" Or _
            CC_IsSashKit Or ComponentPartsSaddle Then

                ExteriorFrameFinishType.Visible = False
            ElseIf UnitType = "Frame Only" Or UnitType = "Sill Only" Or CC_IsDirectSet Or CC_IsVivanteDirectSet Or CC_IsVistaLuxeDirectSet Or CC_IsVistaLuxeCasementAwningDirectSet Or PanelStyle = "ASL-DS" Or ComponentPartsExtCasing Then
                ExteriorSashFinishType.Visible = False

                If CC_IsExteriorDoor And Not AstragalType = "" And CC_IsUserOnDevServer Then
                    ExteriorSashFinishType.Visible = True
                End If
            ElseIf UnitType = "Screen Only" Then
                ExteriorFrameFinishType.Visible = False
                ExteriorSashFinishType.Visible = False
                ExteriorFinishType.Visible = False
                If (CC_IsUltra Or CC_IsVistaLuxe) And (CC_IsExteriorDoor Or CC_IsSlidingDoor Or CC_IsDoubleSlider Or _
                CC_IsTripleSlider Or CC_IsSingleSliding Or CC_IsDoubleSliding Or CC_IsTripleSliding Or CC_IsQuadSliding Or CC_IsPocketWindow Or _
                (CC_IsDoubleHung Or CC_IsSingleHung) And Not WindowScreen = "Retractable Screen") Then

                    ExteriorFrameFinishType.Visible = True
                    ' An outswing venting sidelite hides the frame finish again, even after the
                    ' screen rule has shown it.
                    If ventingSidelite = True And [Operator] = "Outswing" Then
                        ExteriorFrameFinishType.Visible = False
                    End If
                End If
            End If
            ' This runs after the If/ElseIf chain, so it overrides it. It reads as (Glass Only And
            ' Fiberglass And saddle material None) Or Jambliner Only, and hides both sash and
            ' frame finish.
            If UnitType = "Glass Only" And SashType = "Fiberglass" And ExteriorSaddleMaterial = "None" Or UnitType = "Jambliner Only" Then
                ExteriorSashFinishType.Visible = False
                ExteriorFrameFinishType.Visible = False
            End If


            ' Heritage adds four answer names to ExteriorFrameAnswers. That list is later passed
            ' to ValidateInternalAnswers for both the frame finish and the overall finish
            ' question.
            If CC_IsHeritage Then
                ExteriorFrameAnswers.Add("Double Coat Clear")
                ExteriorFrameAnswers.Add("Stain with Double Coat Sealer")
                ExteriorFrameAnswers.Add("High Performance Clear")
                ExteriorFrameAnswers.Add("Custom Latex")
            End If

            ' Direct-set units with Performance Divided Lites show the bar finish again. The bar
            ' finish section further down revisits this question.
            If Not ExteriorBarFinish Is Nothing Then
                If ((CC_IsDirectSet Or CC_IsVistaLuxeDirectSet Or CC_IsVistaLuxeCasementAwningDirectSet)) = True And _
                    CSSharedFunctions.GetGrilleAppBackEndValue(SourceWindow) = "Performance Divided Lites" Then
                    ExteriorBarFinish.Visible = True
                End If
            End If

            ' The sash table is chosen only if the sash finish is still visible after the rules
            ' above. The first matching condition wins, and the Fiberglass step below can then
            ' replace the choice.
            If ExteriorSashFinishType.Visible = True Then
                If CC_IsVivante Then
                    extBarLookupTable = "EXT11"
                ElseIf (SashType = "Fiberglass") And (Not (PanelStyle.Contains("FEW") Or PanelStyle.Contains("FW") Or PanelStyle.Contains("FLW") _
                    Or PanelStyle = "Custom WoodGrain")) And Not PanelGrain = "Oak" And Not PanelGrain = "Cherry" And Not PanelGrain = "Fir" And Not PanelGrain = "Mahogany" Then
                    extBarLookupTable = "FG"
                ElseIf SashType = "Fiberglass" Then
                    extBarLookupTable = "FGW"
                ElseIf SashType.Contains("Steel") Then
                    extBarLookupTable = "ST1"
                ElseIf (SashType = "Extruded") And Not SourceWindow.SeriesName.Contains("Classic") Or CC_IsSashKit And SourceWindow.SeriesName.Contains("Ultra") Or CSSharedFunctions.CC_IsOtherShape(SourceWindow) And (SourceWindow.SeriesName.Contains("Ultra") Or SourceWindow.SeriesName.Contains("VistaLuxe")) Then
                    extBarLookupTable = "EXT1"
                ElseIf (SashType = "Clad" Or CC_IsOtherShape) And SourceWindow.SeriesName.Contains("Classic") Then
                    extBarLookupTable = "EXT8"
                ElseIf SashType = "Extruded" And SourceWindow.SeriesName.Contains("Classic") Then
                    extBarLookupTable = "Polyester"
                ElseIf SashType = "Clad" And SourceWindow.SeriesName.Contains("Ultra") Then
                    extBarLookupTable = "EXT5"
                Else
                    extBarLookupTable = "EXT3"
                End If

                ' Panel type and grain override the Fiberglass choice. Standard with Smooth gives
                ' "FG2014", Standard with Oak gives "FGW", and Deluxe, Rustic or Craftsman give
                ' "FGW2014". A Standard Cherry panel keeps the "FGW" picked above.
                If SashType = "Fiberglass" Then
                    If PanelType = "Standard" And PanelGrain = "Smooth" Then
                        extBarLookupTable = "FG2014"
                    ElseIf PanelType = "Standard" And PanelGrain = "Oak" Then
                        extBarLookupTable = "FGW"
                    ElseIf PanelType = "Deluxe" Or PanelType = "Rustic" Or PanelType = "Craftsman" Then
                        extBarLookupTable = "FGW2014"
                    End If
                End If

                ValidateFinishAnswersFromTable(SourceWindow, extBarLookupTable, ExteriorSashFinishType)

                ' Knotty Alder or Knotty Pine with a species change visible inside and out applies
                ' "EXT4" to both sash and frame, on top of the first filtering. Because the key is
                ' now "EXT4", the "EXT3" step below does not run even if "EXT3" was chosen
                ' earlier.
                If (Species = "Knotty Alder" Or Species = "Knotty Pine") And changeSpecies = "Visible Interior and Exterior" Then
                    extBarLookupTable = "EXT4"
                    ValidateFinishAnswersFromTable(SourceWindow, extBarLookupTable, ExteriorSashFinishType)
                    ValidateFinishAnswersFromTable(SourceWindow, extBarLookupTable, ExteriorFrameFinishType)
                End If

                ' Only the "EXT3" table adds these four wood finishes to the sash list later
                ' passed to ValidateInternalAnswers.
                If extBarLookupTable = "EXT3" Then
                    ExteriorSashFinishTypeTempAnswers.Add("Double Coat Clear")
                    ExteriorSashFinishTypeTempAnswers.Add("Stain with Double Coat Sealer")
                    ExteriorSashFinishTypeTempAnswers.Add("High Performance Clear")
                    ExteriorSashFinishTypeTempAnswers.Add("Custom Latex")
                End If

                ' Solid Copper is added to the sash list whenever the sash finish is visible.
                ExteriorSashFinishTypeTempAnswers.Add("Solid Copper")

                ' For Ultra units that are not other shapes, Anodized and Mica 70% Fluoropolymer
                ' are hidden on both frame and sash. This applies to sash materials other than
                ' Extruded, Fiberglass and Wood, or to the Complementary Forgent - Wood model.
                ' Each pair is hidden only when both questions have that answer.
                If SourceWindow.SeriesName.Contains("Ultra") And Not CSSharedFunctions.CC_IsOtherShape(SourceWindow) Then
                    'disable anodized and 70%Fluoropater witness frame finish for ultra
                    If Not SashType = "Extruded" And Not SashType = "Fiberglass" And Not SashType = "Wood" Or _
                        model = "Complementary Forgent - Wood" Then


                        If ExteriorFrameFinishType.Answers.Item("Anodized") IsNot Nothing And ExteriorSashFinishType.Answers.Item("Anodized") IsNot Nothing Then

                            ExteriorFrameFinishType.Answers.Item("Anodized").Visible = False
                            ExteriorSashFinishType.Answers.Item("Anodized").Visible = False
                        End If
                        If ExteriorFrameFinishType.Answers.Item("Mica 70% Fluoropolymer") IsNot Nothing And ExteriorSashFinishType.Answers.Item("Mica 70% Fluoropolymer") IsNot Nothing Then
                            ExteriorFrameFinishType.Answers.Item("Mica 70% Fluoropolymer").Visible = False
                            ExteriorSashFinishType.Answers.Item("Mica 70% Fluoropolymer").Visible = False
                        End If

                    End If

                    ' The Complementary Forgent - Wood model limits the casing finish to 70%
                    ' Fluoropolymer.
                    If model = "Complementary Forgent - Wood" Then

                        ExteriorCasingFinish.HideAllAnswers()
                        ExteriorCasingFinish.Answers.SetVisible(True, "70% Fluoropolymer")


                    End If
                    ' For radius-in-square-out units, Anodized is hidden separately on each
                    ' question that has it.
                    If CC_IsRadiusInSquareOut Then
                        If ExteriorSashFinishType.Answers.Item("Anodized") IsNot Nothing Then
                            ExteriorSashFinishType.Answers.Item("Anodized").Visible = False
                        End If
                        If ExteriorFrameFinishType.Answers.Item("Anodized") IsNot Nothing Then
                            ExteriorFrameFinishType.Answers.Item("Anodized").Visible = False
                        End If
                    End If
                End If

                ' A steel sash limits the frame finish to Primed Latex. This sits inside the
                ' visible-sash block, so it does not apply when the sash finish is hidden.
                If SashType.Contains("Steel") Then
                    ExteriorFrameFinishType.HideAllAnswers()
                    ExteriorFrameFinishType.Answers.Item("Primed Latex").Visible = True
                End If

            End If

            ' Solid Copper is added to the frame list for every window that reaches the general
            ' branch.
            ExteriorFrameAnswers.Add("Solid Copper")

            ' The Heritage Viewport model drops KP2 Primed and K-Kron2 from both frame and sash,
            ' whether or not those questions are visible.
            If SourceWindow.SeriesName.Contains("Heritage") Then

                If model = "Viewport" Then

                    ExteriorFrameFinishType.Answers.Item("KP2 Primed").Visible = False
                    ExteriorFrameFinishType.Answers.Item("K-Kron2").Visible = False

                    ExteriorSashFinishType.Answers.Item("KP2 Primed").Visible = False
                    ExteriorSashFinishType.Answers.Item("K-Kron2").Visible = False

                End If

            End If
            ' The Classic Viewport model drops Solid Copper from both frame and sash.
            If SourceWindow.SeriesName.Contains("Classic") Then
                If model = "Viewport" Then

                    ExteriorFrameFinishType.Answers.Item("Solid Copper").Visible = False
                    ExteriorSashFinishType.Answers.Item("Solid Copper").Visible = False


                End If

            End If

            ' This reads as ((FSC exterior or sliding door with a Frame, Sill or Screen Only unit)
            ' Or either FSC transom) And the Complementary Forgent - Wood model. The frame finish
            ' then loses Mica 70% Fluoropolymer and Anodized.
            If ((CC_IsFSCExteriorDoor Or CC_IsFSCSlidingDoor) And (UnitType = "Frame Only" Or UnitType = "Sill Only" Or UnitType = "Screen Only") Or _
                CC_IsFSCSlidingDoorTransom Or CC_IsFSCSwingingDoorTransom) And model = "Complementary Forgent - Wood" Then

                ExteriorFrameFinishType.Answers.Item("Mica 70% Fluoropolymer").Visible = False
                ExteriorFrameFinishType.Answers.Item("Anodized").Visible = False

            End If



            ' Ultra or VistaLuxe units with a real casing choice (neither blank nor "No Casing")
            ' show the casing finish. Nothing in this method hides it again.
            If ((CSSharedFunctions.CC_IsUltra(SourceWindow) Or CSSharedFunctions.CC_IsVistaLuxe(SourceWindow)) And Not ExteriorCasing = "No Casing") And (Not ExteriorCasing = "") Then
                ExteriorCasingFinish.Visible = True
            End If

            ' And and AndAlso share one precedence level and are read left to right, so all four
            ' conditions must hold. An Ultra exterior-casing part that is a Sill with "No Casing"
            ' still shows the casing finish.
            If CSSharedFunctions.CC_IsUltra(SourceWindow) And ComponentPartsExtCasing AndAlso (ExteriorCasing = "No Casing") And WhichPiece = "Sill" Then
                ExteriorCasingFinish.Visible = True
            End If
            ' Set on every pass through the general branch. This is what enables the bar finish
            ' section after the group pass.
            IsKDoor = True
            '29294 
            If CSSharedFunctions.CC_IsUltra(SourceWindow) And ComponentPartsExtCasing And Not ExteriorCasing = "No Casing" And Not ExteriorCasing = "" Then
                ExteriorFrameFinishType.Visible = False
            End If
            '29294 
            If CSSharedFunctions.CC_IsUltra(SourceWindow) And ComponentPartsExtCasing AndAlso (ExteriorCasing = "No Casing") And WhichPiece = "Sill" Then
                ExteriorFrameFinishType.Visible = False
            End If

            'DTI-3405
            If CSSharedFunctions.CC_IsComponentPartsPDLKit(SourceWindow) Then

                ' A PDL kit component part hides the frame finish. Interior and exterior PDL kits
                ' both hide the sash finish as well.
                ExteriorFrameFinishType.Visible = False
                If CSSharedFunctions.CC_IsInteriorPDLKit(SourceWindow) Then
                    ExteriorSashFinishType.Visible = False
                ElseIf CSSharedFunctions.CC_IsExteriorPDLKit(SourceWindow) Then

                    ExteriorSashFinishType.Visible = False

                End If

            End If

            ' This marks new K-door panels for the bar material rules near the end.
            If CC_IsNewKDoorPanels Then

                IsNewKDoor = True

            End If
        End If
        ' Shared tail for all three branches. The overall finish is validated first, then the
        ' frame finish after its answer list is applied.
        ValidateCurrentQuestion(ExteriorFinishType, SourceWindow)

        'Override the ExteriorFrameAnswers if requried
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, ExteriorFrameFinishType, ExteriorFrameAnswers)
        ValidateCurrentQuestion(ExteriorFrameFinishType, SourceWindow)
        ' The casing finish is validated before the group pass, which may then set and lock its
        ' answer.
        ValidateCurrentQuestion(ExteriorCasingFinish, SourceWindow)

        'Common Cad Unit-Unit
        'Exterior Frame Finish & Exterior Casing Finish

        Dim CommonUnitFrameFin As String = ""
        Dim CommonUnitCasingFin As String = ""

        If Not SourceWindow.ParentWindowset Is Nothing Then
            Dim currentWinGroup As WindowGroup
            currentWinGroup = SourceWindow.ParentWindowset.ParentWindowGroup
            If Not currentWinGroup Is Nothing Then
                For Each parentWSE In SourceWindow.ParentWindowset.ParentWindowGroup.WindowSets
                    For Each parentWSEW In parentWSE.Windows
                        Dim unitESFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(parentWSEW, "Species-Finish-Color", "Exterior Finish Type", True, "")
                        Dim unitEFFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(parentWSEW, "Species-Finish-Color", "Exterior Frame Finish", True, "")
                        Dim unitCasingFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(parentWSEW, "Species-Finish-Color", "Exterior Casing Finish", True, "")
                        ' Units with blank or Polyester finishes before the master is found are
                        ' left untouched, and the search moves on.
                        If CommonUnitFrameFin = "" Then
                            If unitESFinish <> "" And unitESFinish <> "Polyester" Then
                                CommonUnitFrameFin = unitESFinish
                                parentWSEW.QuestionGroups("Species-Finish-Color").Questions("Exterior Finish Type").CommonLocked = CommonLock.Master
                            ElseIf unitEFFinish <> "" And unitEFFinish <> "Polyester" Then
                                CommonUnitFrameFin = unitEFFinish
                                parentWSEW.QuestionGroups("Species-Finish-Color").Questions("Exterior Frame Finish").CommonLocked = CommonLock.Master
                            End If
                        ElseIf CommonUnitFrameFin <> "" Then
                            ' The lock is set even if SetCurrentAnswer could not apply the value,
                            ' unlike in the casing rule below.
                            If parentWSEW.QuestionGroups("Species-Finish-Color").Questions("Exterior Finish Type").Visible Then
                                parentWSEW.QuestionGroups("Species-Finish-Color").Questions("Exterior Finish Type").SetCurrentAnswer(CommonUnitFrameFin)
                                parentWSEW.QuestionGroups("Species-Finish-Color").Questions("Exterior Finish Type").Locked = True
                                parentWSEW.QuestionGroups("Species-Finish-Color").Questions("Exterior Finish Type").CommonLocked = CommonLock.Locked
                            Else
                                parentWSEW.QuestionGroups("Species-Finish-Color").Questions("Exterior Frame Finish").SetCurrentAnswer(CommonUnitFrameFin)
                                parentWSEW.QuestionGroups("Species-Finish-Color").Questions("Exterior Frame Finish").Locked = True
                                parentWSEW.QuestionGroups("Species-Finish-Color").Questions("Exterior Frame Finish").CommonLocked = CommonLock.Locked

                            End If
                        End If
                        ' Casing propagation depends on the source window's casing choice and
                        ' Ultra/VistaLuxe flags, not on each unit's own. The first unit with any
                        ' casing finish becomes Master.
                        If Not ExteriorCasing = "No Casing" And Not ExteriorCasing = "" And (CC_IsUltra Or CC_IsVistaLuxe) Then
                            If CommonUnitCasingFin = "" Then
                                If unitCasingFinish <> "" Then
                                    CommonUnitCasingFin = unitCasingFinish
                                    parentWSEW.QuestionGroups("Species-Finish-Color").Questions("Exterior Casing Finish").CommonLocked = CommonLock.Master
                                End If
                            ElseIf CommonUnitCasingFin <> "" Then
                                ' Later units are locked only when SetCurrentAnswer reports
                                ' success.
                                If parentWSEW.QuestionGroups("Species-Finish-Color").Questions("Exterior Casing Finish").SetCurrentAnswer(CommonUnitCasingFin) Then
                                    parentWSEW.QuestionGroups("Species-Finish-Color").Questions("Exterior Casing Finish").Locked = True
                                    parentWSEW.QuestionGroups("Species-Finish-Color").Questions("Exterior Casing Finish").CommonLocked = CommonLock.Locked
                                End If
                            End If
                        End If
                    Next
                Next
            End If
        End If
        ' On CGI myQ units, a fiberglass pet-portal panel construction forces the sash finish to
        ' K-Kron2, marked as answered by rule. This happens before the sash list is applied and
        ' before the sash question is validated.
        If Not ExteriorSashFinishType Is Nothing Then
            If CSSharedFunctions.CC_IsCGImyQ(SourceWindow) = True Then
                Dim panelConstructionAW As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "myQ Pet Portal", "Please select a door panel construction", True, "")
                If panelConstructionAW.Contains("Fiberglass") Then
                    ExteriorSashFinishType.SetCurrentAnswer("K-Kron2")
                    ExteriorSashFinishType.AnsweredBy = AnsweredBy.Rule
                End If
            End If
        End If
        ' The overall finish gets the same frame list used earlier; the sash finish gets the list
        ' gathered while its table was chosen.
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, ExteriorFinishType, ExteriorFrameAnswers)
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, ExteriorSashFinishType, ExteriorSashFinishTypeTempAnswers)

        ValidateCurrentQuestion(ExteriorSashFinishType, SourceWindow)

        ' This is read after the sash question has been forced and validated, so any K-Kron2 set
        ' above is what the bar and margin cover rules see.
        Dim extSashFin As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Finish", True, "")

        If IsKDoor Then
            ' This reads as (Complete Unit, Mull Kit or Sash Only, with a Fiberglass sash or Solid
            ' Copper sash finish and Performance Divided Lites) Or an exterior PDL kit.
            If (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only") And _
                ((SashType = "Fiberglass" Or extSashFin = "Solid Copper") And CSSharedFunctions.GetGrilleAppBackEndValue(SourceWindow) = "Performance Divided Lites") Or _
                CC_IsExteriorPDLKit Then
                If Not ExteriorBarFinish Is Nothing Then
                    ExteriorBarFinish.Visible = True
                    ' Bar table: Aluminum bars, or Metal bars outside Classic, give "EXT7". Metal
                    ' bars or a Solid Copper sash in Classic give "EXT9", and anything else gives
                    ' "EXT6". For example, Aluminum on Classic gives "EXT7", and Metal on Classic
                    ' gives "EXT9".
                    If ExteriorBarMat = "Aluminum" Or ExteriorBarMat = "Metal" And Not SourceWindow.SeriesName.Contains("Classic") Then
                        extBarLookupTable = "EXT7"
                    ElseIf (ExteriorBarMat = "Metal" Or extSashFin = "Solid Copper") And SourceWindow.SeriesName.Contains("Classic") Then
                        extBarLookupTable = "EXT9"
                    Else
                        extBarLookupTable = "EXT6"
                    End If
                    ' New K-door panels with Wood bars use "EXT10". Deluxe panels hide the bar
                    ' finish, but the table is still applied to its answers.
                    If CC_IsNewKDoorPanels Then
                        If ExteriorBarMat = "Wood" Then
                            extBarLookupTable = "EXT10"
                        End If
                        If PanelType = "Deluxe" Then
                            ExteriorBarFinish.Visible = False
                        End If
                    End If
                    ValidateFinishAnswersFromTable(SourceWindow, extBarLookupTable, ExteriorBarFinish)
                    ' Despite the list's name, these names are applied to the bar finish question
                    ' after the IsKDoor block.
                    ExteriorFrameFinishTypeTempAnswers.Add("Solid Copper")
                    ExteriorFrameFinishTypeTempAnswers.Add("Double Coat Clear")
                    ExteriorFrameFinishTypeTempAnswers.Add("Stain with Double Coat Sealer")
                    ExteriorFrameFinishTypeTempAnswers.Add("High Performance Clear")
                    ExteriorFrameFinishTypeTempAnswers.Add("Custom Latex")
                End If
            ElseIf (UnitType = "Complete Unit" Or UnitType = "Mull Kit") And (CC_IsDirectSet Or CC_IsVistaLuxeDirectSet Or CC_IsVistaLuxeCasementAwningDirectSet) And _
                CSSharedFunctions.GetGrilleAppBackEndValue(SourceWindow) = "Performance Divided Lites" Then
                If CC_IsHeritage Then
                    extBarLookupTable = "EXT3"
                    ExteriorFrameFinishTypeTempAnswers.Add("Double Coat Clear")
                    ExteriorFrameFinishTypeTempAnswers.Add("Stain with Double Coat Sealer")
                    ExteriorFrameFinishTypeTempAnswers.Add("High Performance Clear")
                    ExteriorFrameFinishTypeTempAnswers.Add("Custom Latex")
                ElseIf CC_IsUltra Or CC_IsVistaLuxe Then
                    extBarLookupTable = "EXT1"
                End If
                ValidateFinishAnswersFromTable(SourceWindow, extBarLookupTable, ExteriorBarFinish)
            End If
        End If

        ' This runs even when the IsKDoor block did nothing, and then passes an empty list.
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, ExteriorBarFinish, ExteriorFrameFinishTypeTempAnswers)
        ValidateCurrentQuestion(ExteriorBarFinish, SourceWindow)

        ' New K-door fiberglass panels with Performance Divided Lites start from no bar material
        ' answers. Standard Smooth offers Aluminum. Standard Oak offers Wood when the sash finish
        ' is Unfinished or Stained, otherwise Aluminum. Other panel types are left with nothing
        ' visible.
        If IsNewKDoor AndAlso SashType = "Fiberglass" And CSSharedFunctions.GetGrilleAppBackEndValue(SourceWindow) = "Performance Divided Lites" Then
            ExteriorBarMaterial.HideAllAnswers()
            If PanelType = "Standard" Then
                If PanelGrain = "Smooth" Then
                    If Not ExteriorBarMaterial.Answers.Item("Aluminum") Is Nothing Then
                        ExteriorBarMaterial.Answers.Item("Aluminum").Visible = True
                    End If
                ElseIf PanelGrain = "Oak" Then
                    If extSashFin = "Unfinished" Or extSashFin = "Stained" Then
                        If Not ExteriorBarMaterial.Answers.Item("Wood") Is Nothing Then
                            ExteriorBarMaterial.Answers.Item("Wood").Visible = True
                        End If
                    ElseIf Not ExteriorBarMaterial.Answers.Item("Aluminum") Is Nothing Then
                        ExteriorBarMaterial.Answers.Item("Aluminum").Visible = True
                    End If
                End If
            End If
        End If

        ' Validated whether or not the bar material rule above ran.
        ValidateCurrentQuestion(ExteriorBarMaterial, SourceWindow)

        ' An outswing exterior or folding door with an astragal margin cover shows the margin
        ' cover finish in four cases: an Extruded sash, a Wood sash with an Unfinished or
        ' clear-coat finish, a Fiberglass Oak sash that is Stained or Unfinished, or any Astragal
        ' Only unit. This method only ever shows this question; it never hides it.
        If (CC_IsExteriorDoor Or CC_IsFoldingDoorOrWindow) And [Operator] = "Outswing" AndAlso AstragalMarginCover = "Yes" Then
            If SashType = "Extruded" Then
                ExteriorMarginCoverFinish.Visible = True
            End If
            If SashType = "Wood" AndAlso (extSashFin = "Unfinished" Or extSashFin = "Double Coat Clear" Or extSashFin = "Stain with Double Coat Sealer") Then
                ExteriorMarginCoverFinish.Visible = True
            End If
            If SashType = "Fiberglass" AndAlso PanelGrain = "Oak" And (extSashFin = "Stained" Or extSashFin = "Unfinished") Then
                ExteriorMarginCoverFinish.Visible = True
            End If
            If UnitType = "Astragal Only" Then
                ExteriorMarginCoverFinish.Visible = True
            End If
        End If

        ' Complementary Forgent - Wood limits the margin cover answers to 70% Fluoropolymer,
        ' whatever that question's visibility.
        If model = "Complementary Forgent - Wood" Then
            ExteriorMarginCoverFinish.HideAllAnswers()
            ExteriorMarginCoverFinish.Answers.SetVisible(True, "70% Fluoropolymer")
        End If

        ' The margin cover finish is validated last, after its visibility and answers are settled.
        ValidateCurrentQuestion(ExteriorMarginCoverFinish, SourceWindow)
    End Sub
#End Region

End Class
