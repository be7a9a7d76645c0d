' Decides which interior finish questions a window shows and which answers each one offers, based
' on its series, unit type, sash material, species and product-family checks. One private routine
' reads the window's current back-end values and product flags, shows or hides the finish
' questions, and narrows their answers through the ValidateFinishAnswersFromTable keys. Along the
' way it fills short and long answer lists, which go to ValidateInternalAnswers only at the end.
' It then copies the first chosen interior finish to every other window in the same window group
' and locks it there. The sash question is checked last so that it sees those group-wide changes.
Imports WeltaRia.PKLibrary.CommonConstants
Imports WeltaRia.PKLibrary.CSSharedFunctions

Partial Public Class WindowQuestionFiltering_Species_Finish_Color : Inherits VSAPKLibrary

#Region "Validation Methods"

    ''' <summary>
    ''' Works by changing the Visible, answer and lock state of the passed question objects rather
    ''' than by returning a value. InteriorBarFinish may be Nothing; the other four must be present.
    ''' ValidateFinishAnswersFromTable can run several times on one question along a single path,
    ''' and the later calls run after the earlier ones.
    ''' </summary>
    Private Sub Validate_InteriorFinishQuestions(ByVal SourceWindow As AWindow,
                                                     ByVal strSeries As String,
                                                      ByRef InteriorFinish As Question,
                                                      ByRef InteriorSashFinish As Question,
                                                      ByRef InteriorFrameFinish As Question,
                                                      ByRef GrilleFinish As Question,
                                                      ByRef InteriorBarFinish As Question)
        ' Only four questions are guarded here. InteriorBarFinish is left out of this check and is
        ' tested separately at the points below that wrap it in an IsNot Nothing check.
        If InteriorFinish Is Nothing Or
                    InteriorSashFinish Is Nothing Or
                    InteriorFrameFinish Is Nothing Or
                    GrilleFinish Is Nothing Then
            Exit Sub
        End If

        ' The frame short list goes to the frame question at the end. The long list goes to the
        ' sash question, not the frame one. Entries are added from several branches, so the same
        ' name can appear more than once.
        Dim slInteriorFrameFinishShortList As New List(Of String)
        Dim slInteriorFrameFinishLongList As New List(Of String)

        ' These lists end up in ValidateInternalAnswers for the interior finish and interior bar
        ' finish questions.
        Dim slInteriorFinishShortList As New List(Of String)
        Dim slInteriorBarFinishShortList As New List(Of String)

        ' Each unit and species value is read once here and then compared with exact literal
        ' strings below. A value spelled differently from those literals matches none of the tests
        ' and falls through to the Else paths.
        Dim strSashMaterial As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")

        Dim strModel As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")

        Dim strPanelStyle As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True, "")

        Dim strPanelType As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Type", True, "")

        Dim strPanelGrain As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Grain", True, "")

        Dim strUnitType As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")

        Dim strSideliteOperation As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sidelite Operation", True, "")

        Dim strSpecies As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Species", True, "")

        Dim strSaddleMaterial As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Saddle Material", True, "")

        Dim strInteriorBarMaterial As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Bar Material", True, "")
        ' This value is read from the window's ParentWrapping instead of the window itself. The
        ' kit and lineal casing rules below test it.
        Dim strIntCasingAccessories As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories", True, "")

        Dim strComponentPart As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part", True, "")
        ' The grille application is stored once here, but several tests below call
        ' GetGrilleAppBackEndValue again instead of using this variable.
        Dim strGrilleApp As String = CommonConstants.GetGrilleAppBackEndValue(SourceWindow)

        Dim blDisplayCriteria As Boolean = False
        Dim blSillNoseVinylFrameStationaryLite As Boolean = False

        ' These product-family flags are all computed up front, whether or not the branch that
        ' uses them is reached, so every CC_ check runs on every validation pass.
        Dim blVinyl As Boolean = CC_IsVinyl(SourceWindow)
        Dim blForgent As Boolean = CC_IsForgent(SourceWindow)
        Dim blFiberglass As Boolean = CC_Is4500(SourceWindow)
        Dim blVivante As Boolean = CC_IsVivante(SourceWindow)

        Dim blIsComponentPartsExtCasing As Boolean = CC_IsComponentPartsExtCasing(SourceWindow)
        Dim blIsComponentPartsIntCasing As Boolean = CC_IsComponentPartsIntCasing(SourceWindow)
        Dim blIsComponentPartsHardware As Boolean = CC_IsComponentPartsHardware(SourceWindow)
        Dim blWeatherstrip As Boolean = CC_IsComponentPartsWeatherstrip(SourceWindow)
        Dim blComponentParts As Boolean = CC_IsComponentParts(SourceWindow)
        Dim blComponentPartsExtensionJambs As Boolean = CC_IsComponentPartsExtensionJambs(SourceWindow)
        Dim blIsComponentPartsGlazingBead As Boolean = CC_IsComponentPartsGlazingBead(SourceWindow)
        Dim blComponentPartsSaddle As Boolean = CC_IsComponentPartsSaddle(SourceWindow)
        Dim blIsLinealInteriorCasing As Boolean = CC_IsLinealInteriorCasing(SourceWindow)
        Dim blIsLinealBulkParts As Boolean = CC_IsLinealBulkParts(SourceWindow)

        Dim blIsComponentPartsFrameComponents As Boolean = CC_IsComponentPartsFrameComponents(SourceWindow)
        Dim blIsComponentPartsSashComponents As Boolean = CC_IsComponentPartsSashComponents(SourceWindow)

        Dim blIsComponentPartsStopsOperatorCover As Boolean = CC_IsComponentPartsStopsOperatorCover(SourceWindow)
        Dim blIsComponentPartsStops As Boolean = CC_IsComponentPartsStops(SourceWindow)
        Dim blComponentPartsOtherComponent As Boolean = CC_IsComponentPartsOtherComponent(SourceWindow)
        Dim blIsInteriorPDLKit As Boolean = CC_IsInteriorPDLKit(SourceWindow)
        Dim blIsExteriorPDLKit As Boolean = CC_IsExteriorPDLKit(SourceWindow)

        Dim blIsComponentPartsMiscKit As Boolean = CC_IsComponentPartsMiscKit(SourceWindow)

        Dim blIsSlidingDoor As Boolean = CC_IsSlidingDoor(SourceWindow)
        Dim blIsSlidingDoorTransom As Boolean = CC_IsSlidingDoorTransom(SourceWindow)
        Dim blIsExteriorDoor As Boolean = CC_IsExteriorDoor(SourceWindow)
        Dim blIsSwingingDoorTransom As Boolean = CC_IsSwingingDoorTransom(SourceWindow)

        Dim blIsPictureSlider As Boolean = CC_IsPictureSlider(SourceWindow)
        Dim blIsSingleSlider As Boolean = CC_IsSingleSlider(SourceWindow)
        Dim blIsSashKit As Boolean = CC_IsSashKit(SourceWindow)
        Dim blIsRadiusHead As Boolean = CC_IsRadiusHead(SourceWindow)

        Dim blIsBowBay As Boolean = CC_IsBowBay(SourceWindow)
        Dim blIsCasementProduct As Boolean = CC_IsCasementProduct(SourceWindow)
        Dim blTransom As Boolean = CC_IsTransom(SourceWindow)
        Dim blStudio As Boolean = CC_IsStudio(SourceWindow)
        Dim blGeometric As Boolean = CC_IsGeometric(SourceWindow)
        Dim blTiltTurn As Boolean = CC_IsTiltTurn(SourceWindow)
        Dim blInternal As Boolean = CC_IsInternal(SourceWindow)
        Dim blERDirectSet As Boolean = CC_IsDirectSet(SourceWindow)
        Dim blIsVistaLuxeDirectSet As Boolean = CC_IsVistaLuxeDirectSet(SourceWindow)
        Dim blIsVistaLuxeCasementAwningDirectSet As Boolean = CC_IsVistaLuxeCasementAwningDirectSet(SourceWindow)
        Dim blIsVivanteDirectSet As Boolean = CC_IsVivanteDirectSet(SourceWindow)
        Dim blIsForgentDirectSet As Boolean = CC_IsForgentDirectSet(SourceWindow)
        Dim blIsFSCSlidingDoor As Boolean = CC_IsFSCSlidingDoor(SourceWindow)
        Dim blIsFSCExteriorDoor As Boolean = CC_IsFSCExteriorDoor(SourceWindow)
        Dim blIsFSCSwingingDoorTransom As Boolean = CC_IsFSCSwingingDoorTransom(SourceWindow)
        Dim blIsFSCSlidingDoorTransom As Boolean = CC_IsFSCSlidingDoorTransom(SourceWindow)

#Region "Forgent Variable Value"
        ' blAnyForgent keeps the first series group from handling these windows. blfgtAuthorized
        ' decides whether extra finishes are added to the frame and sash lists in that family's
        ' branches.
        Dim blAnyForgent As Boolean = CC_IsAnyForgent(SourceWindow)

        Dim blfgtAuthorized As Boolean = CC_IsForgentInteriorFinishAuthorized(SourceWindow)
#End Region

        ' tallNumber stays 0 when there is no parent windowset or no such layout question. In that
        ' case the sliding-door test at the interior grid step matches neither 1 nor 3.
        Dim tallNumber As Single

        ' The value comes from the windowset layout question for panels wide, despite the
        ' variable's name.
        If SourceWindow.ParentWindowset IsNot Nothing AndAlso SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
            tallNumber = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If

#Region "Question Backend Values"

        Dim strInteriorBarFinishBackEndValue As String = ""
        Dim strInteriorAccessories As String = ""
        Dim strIncomingAnswer As String = ""
        Dim strExteriorAccessories As String = ""
        Dim strPrimaryDevice As String = ""
        Dim strInteriorFrameFinishBackEndValue As String = ""

#End Region

        ' With this set to True, the ElseIf branch on it is taken for every window that is not
        ' lift-and-slide. So the remaining ElseIf branches in that group are reached only if this
        ' assignment changes.
        blDisplayCriteria = True

        ' This sets the flag that makes the next series branch show only a single answer. It needs
        ' vinyl without the 4500 check, plus one of the listed product types, or a series name
        ' that contains the given text.
        If (blVinyl And Not blFiberglass) Then
            If (CC_IsSingleHung(SourceWindow) Or
                CC_IsSingleHungTransom(SourceWindow) Or
                CC_IsSingleHungStudio(SourceWindow) Or
                CC_IsSingleSlider(SourceWindow) Or
                CC_IsPictureSlider(SourceWindow) Or
                CC_IsExteriorDoor(SourceWindow) Or
                CC_IsSwingingDoorTransom(SourceWindow) Or
                CC_IsBasement(SourceWindow) Or
                SourceWindow.SeriesName.Contains("Windquest")) Then

                blSillNoseVinylFrameStationaryLite = True
            End If
        End If

        Dim blIsUserOnDevServer = CC_IsUserOnDevServer(SourceWindow)

        If InteriorBarFinish IsNot Nothing Then
            ' The bar finish is only made visible here. It is never hidden here, so a visibility
            ' set by the caller survives when the condition fails.
            If (blERDirectSet Or blIsVistaLuxeDirectSet Or blIsVistaLuxeCasementAwningDirectSet) And (CommonConstants.GetGrilleAppBackEndValue(SourceWindow) = "Performance Divided Lites") Then
                InteriorBarFinish.Visible = True
            End If
        End If

#Region "Series"

        ' The first series group is four series compared by exact name, and it excludes any window
        ' where blAnyForgent is true.
        If (strSeries = "Heritage Series" Or strSeries = "Classic Series" Or strSeries = "Ultra Series" Or strSeries = "VistaLuxe Collection") And Not blAnyForgent Then
#Region "Heritage, Classic, Ultra and Vistalux series"
            ' Lift-and-slide units show only the sash finish, filtered by key LS1. The frame
            ' finish is hidden for them.
            If CC_IsLiftandSlide(SourceWindow) Then
                InteriorFrameFinish.Visible = False
                InteriorSashFinish.Visible = True
                ValidateFinishAnswersFromTable(SourceWindow, "LS1", InteriorSashFinish)
            ElseIf blDisplayCriteria Then
                InteriorSashFinish.Visible = True
                InteriorFrameFinish.Visible = True

                ' Only these unit types, fiberglass glass-only units, or saddle component parts
                ' reach the sash table choice. Frame Only and Sill Only are handled in the next
                ' step.
                If strUnitType = "Complete Unit" Or _
                        strUnitType = "Mull Kit" Or _
                        strUnitType = "Sash Only" Or _
                        strUnitType = "Astragal Only" Or _
                        strUnitType = "Stationary Astragal Only" Or _
                        (strUnitType = "Glass Only" And strSashMaterial = "Fiberglass") Or _
                        blComponentPartsSaddle Then

                    ' Fiberglass sash qualifies unless it is glass-only without a saddle. For
                    ' example, Glass Only with saddle None fails here and moves on to the steel
                    ' test, which a fiberglass material also fails, so it lands in the species
                    ' Else.
                    If strSashMaterial = "Fiberglass" And _
                            (strUnitType <> "Glass Only" Or _
                            (strUnitType = "Glass Only" And strSaddleMaterial <> "None")) Then

                        ' Panel styles containing the listed woodgrain codes, or the custom
                        ' woodgrain style, use key FGW. All other panel styles use FG.
                        If Not (strPanelStyle.Contains("FEW") Or
           strPanelStyle.Contains("FW") Or
           strPanelStyle.Contains("FLW") Or
           strPanelStyle = "Custom WoodGrain") Then
                            ValidateFinishAnswersFromTable(SourceWindow, "FG", InteriorSashFinish)
                        Else
                            ValidateFinishAnswersFromTable(SourceWindow, "FGW", InteriorSashFinish)
                        End If

                        ' This second table call is added on top of the FG or FGW call above, and
                        ' it depends on panel type and grain. For example, Standard with Oak grain
                        ' applies FGW again. A panel type not listed here, or Standard with
                        ' another grain, adds nothing.
                        If (strPanelType = "Standard" And strPanelGrain = "Smooth") Or strPanelStyle = "1 Lite Over Pet Portal" Then
                            ValidateFinishAnswersFromTable(SourceWindow, "FG2014", InteriorSashFinish)
                        ElseIf strPanelType = "Standard" And strPanelGrain = "Oak" Then
                            ValidateFinishAnswersFromTable(SourceWindow, "FGW", InteriorSashFinish)
                        ElseIf strPanelType = "Deluxe" Or strPanelType = "Rustic" Or strPanelType = "Craftsman" Then
                            ValidateFinishAnswersFromTable(SourceWindow, "FGW2014", InteriorSashFinish)
                        End If

                        ' For fiberglass, the frame question is always filtered by IN1 in this
                        ' branch, whatever panel choices were made.
                        ValidateFinishAnswersFromTable(SourceWindow, "IN1", InteriorFrameFinish)
                    ElseIf strSashMaterial.Contains("Steel") Then
                        ' Steel-containing sash materials use key IN9 for the frame and ST1 for
                        ' the sash.
                        ValidateFinishAnswersFromTable(SourceWindow, "IN9", InteriorFrameFinish)
                        ValidateFinishAnswersFromTable(SourceWindow, "ST1", InteriorSashFinish)
                    Else
                        ' Wood species other than the two knotty ones use IN1 for the sash, and
                        ' the knotty ones use IN6. Both tests together cover every species string.
                        If strSpecies <> "Knotty Alder" And strSpecies <> "Knotty Pine" Then
                            ValidateFinishAnswersFromTable(SourceWindow, "IN1", InteriorSashFinish)

                        ElseIf strSpecies = "Knotty Alder" Or strSpecies = "Knotty Pine" Then
                            ValidateFinishAnswersFromTable(SourceWindow, "IN6", InteriorSashFinish)

                        End If
                    End If
                End If


                ' This is fiberglass frame-only and sill-only units, which skipped the unit-type
                ' block above because those types are not in its list.
                If (strUnitType = "Frame Only" Or strUnitType = "Sill Only") And strSashMaterial = "Fiberglass" Then
                    ValidateFinishAnswersFromTable(SourceWindow, "IN1", InteriorFrameFinish)
                End If

                ' The frame question gets IN1 for every non-fiberglass, non-steel sash here, even
                ' when the species is knotty. The IN6 step below then runs after it for those
                ' species.
                If strSashMaterial <> "Fiberglass" And Not strSashMaterial.Contains("Steel") Then
                    ValidateFinishAnswersFromTable(SourceWindow, "IN1", InteriorFrameFinish)
#Region "interior grid only products"
                    ' The grid-only answer goes into both frame lists when the product type
                    ' matches and the frame question has that answer. Sliding doors qualify only
                    ' with 1 or 3 panels wide, for example tallNumber 3 matches but 2 does not.
                    If (blIsCasementProduct Or blIsBowBay Or blTiltTurn Or blTransom Or blStudio Or blIsRadiusHead Or _
                        blGeometric Or blIsVistaLuxeDirectSet Or strModel = "Viewport" Or _
                        (blIsSlidingDoor And ((tallNumber = CDbl("1")) Or (tallNumber = CDbl("3"))))) AndAlso InteriorFrameFinish.Answers("K-Kron2") IsNot Nothing Then
                        slInteriorFrameFinishShortList.Add("K-Kron2")
                        slInteriorFrameFinishLongList.Add("K-Kron2")
                    End If

                    ' This test looks for the answer on the sash question, but it adds the name to
                    ' the frame lists. The frame short list reaches the frame question and the
                    ' long list reaches the sash question.
                    If (blIsRadiusHead Or blGeometric Or blTiltTurn Or strModel = "Viewport" Or CommonConstants.GetGrilleAppBackEndValue(SourceWindow) = "True Divided Lites") AndAlso InteriorSashFinish.Answers("K-Kron2") IsNot Nothing Then
                        slInteriorFrameFinishLongList.Add("K-Kron2")
                        slInteriorFrameFinishShortList.Add("K-Kron2")

                    End If
#End Region
                End If

                ' For knotty species this runs after any IN1 call on the frame question, so both
                ' keys are applied in that order.
                If strSpecies = "Knotty Alder" Or strSpecies = "Knotty Pine" Then
                    ValidateFinishAnswersFromTable(SourceWindow, "IN6", InteriorFrameFinish)


                End If
            ElseIf strModel <> "Viewport" And Not (strSpecies = "Knotty Alder" Or strSpecies = "Knotty Pine") Then
                InteriorFinish.Visible = True
                ValidateFinishAnswersFromTable(SourceWindow, "IN1", InteriorFinish)
            ElseIf strModel = "Viewport" Then
                InteriorFinish.Visible = True
                ValidateFinishAnswersFromTable(SourceWindow, "IN2", InteriorFinish)
            ElseIf strSpecies = "Knotty Alder" Or strSpecies = "Knotty Pine" Then
                InteriorFinish.Visible = True
                ValidateFinishAnswersFromTable(SourceWindow, "IN6", InteriorFinish)
            End If
#End Region
        ElseIf strSeries = "Latitude Series" Then

            ' The Else that follows tests the same flag again, so exactly one of the two branches
            ' runs.
            If Not blSillNoseVinylFrameStationaryLite Then

                InteriorFinish.Visible = True
                ValidateFinishAnswersFromTable(SourceWindow, "IN5", InteriorFinish)
            ElseIf blSillNoseVinylFrameStationaryLite Then
                ' For sill-nose vinyl stationary-lite products, every answer is hidden and then
                ' only the no-laminate answer is shown again, if the question has one.
                InteriorFinish.Visible = True
                InteriorFinish.HideAllAnswers()

                If InteriorFinish.Answers("No Interior Laminate") IsNot Nothing Then
                    InteriorFinish.Answers("No Interior Laminate").Visible = True
                End If

            End If

        Else
#Region "Rest of the series"
            ' Entry is refused only for fiberglass that is not a sliding door or sliding door
            ' transom of the FSC type. For example, fiberglass plus an FSC sliding door enters,
            ' while fiberglass plus a casement does not.
            If Not (blFiberglass And Not (blIsFSCSlidingDoor Or blIsFSCSlidingDoorTransom)) Then
                ' The direct-set check comes before the general family check, so direct-set units
                ' get only a frame finish and no sash finish.
                If blIsVivanteDirectSet Then
                    InteriorFrameFinish.Visible = True
                    ValidateFinishAnswersFromTable(SourceWindow, "IN12", InteriorFrameFinish)

                ElseIf blVivante Then
                    InteriorFrameFinish.Visible = True
                    InteriorSashFinish.Visible = True
                    ValidateFinishAnswersFromTable(SourceWindow, "IN12", InteriorFrameFinish)
                    ValidateFinishAnswersFromTable(SourceWindow, "IN12", InteriorSashFinish)
                ElseIf blIsForgentDirectSet And strModel.Contains("Glastra/Wood") Then
                    InteriorFrameFinish.Visible = True
                    ValidateFinishAnswersFromTable(SourceWindow, "IN9", InteriorFrameFinish)

                    ' When the family is not authorized, these three finishes go into the frame
                    ' short list, which later goes to ValidateInternalAnswers on the frame
                    ' question.
                    If Not blfgtAuthorized Then
                        slInteriorFrameFinishShortList.Add("Double Coat Clear")
                        slInteriorFrameFinishShortList.Add("Stain with Double Coat Sealer")
                        slInteriorFrameFinishShortList.Add("Interior Paint")
                    End If

                ElseIf (blForgent And strModel.Contains("Glastra/Wood")) Or
                                blIsFSCExteriorDoor Or
                                blIsFSCSwingingDoorTransom Or ((blIsFSCSlidingDoorTransom Or blIsFSCSlidingDoor) And strModel = "Complementary Forgent - Wood") Then
                    InteriorFrameFinish.Visible = True
                    InteriorSashFinish.Visible = True

                    ValidateFinishAnswersFromTable(SourceWindow, "IN9", InteriorFrameFinish)
                    ValidateFinishAnswersFromTable(SourceWindow, "IN9", InteriorSashFinish)

                    ' Each name goes into both lists, so the frame question and the sash question
                    ' each receive the three extra finishes.
                    If Not blfgtAuthorized Then
                        slInteriorFrameFinishLongList.Add("Double Coat Clear")
                        slInteriorFrameFinishShortList.Add("Double Coat Clear")

                        slInteriorFrameFinishLongList.Add("Stain with Double Coat Sealer")
                        slInteriorFrameFinishShortList.Add("Stain with Double Coat Sealer")

                        slInteriorFrameFinishLongList.Add("Interior Paint")
                        slInteriorFrameFinishShortList.Add("Interior Paint")
                    End If

                    ' The frame answer is read after the frame question has been filtered above.
                    ' The sash key that follows is chosen from that current frame answer.
                    strInteriorFrameFinishBackEndValue = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Finish", True, "")

                    ' On complete units and mull kits, the sash follows the frame. For example, a
                    ' frame answer of Primed Latex sends the sash through ST1, and the other frame
                    ' answers listed use the finish name itself as the key. A frame answer that
                    ' matches none of them leaves the sash as filtered by IN9 above.
                    If strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Then
                        If strInteriorFrameFinishBackEndValue = "Unfinished" Then
                            ValidateFinishAnswersFromTable(SourceWindow, "Unfinished", InteriorSashFinish)
                        ElseIf strInteriorFrameFinishBackEndValue = "Primed Latex" Then
                            ValidateFinishAnswersFromTable(SourceWindow, "ST1", InteriorSashFinish)
                        ElseIf strInteriorFrameFinishBackEndValue = "Double Coat Clear" Then
                            ValidateFinishAnswersFromTable(SourceWindow, "Double Coat Clear", InteriorSashFinish)
                        ElseIf strInteriorFrameFinishBackEndValue = "Stain with Double Coat Sealer" Then
                            ValidateFinishAnswersFromTable(SourceWindow, "Stain with Double Coat Sealer", InteriorSashFinish)
                        ElseIf strInteriorFrameFinishBackEndValue = "Interior Paint" Then
                            ValidateFinishAnswersFromTable(SourceWindow, "Interior Paint", InteriorSashFinish)
                        End If
                    ElseIf strUnitType = "Sash Only" Or strUnitType = "Astragal Only" Then
                        ' Sash-only and astragal-only units here add the three finishes to the
                        ' long list only, which is the list the sash question receives at the end.
                        ValidateFinishAnswersFromTable(SourceWindow, "IN9", InteriorSashFinish)

                        If Not blfgtAuthorized Then
                            slInteriorFrameFinishLongList.Add("Double Coat Clear")
                            slInteriorFrameFinishLongList.Add("Stain with Double Coat Sealer")
                            slInteriorFrameFinishLongList.Add("Interior Paint")


                        End If

                    End If
                End If
            End If


#End Region
        End If
#End Region

        ' These three finishes are added to all three lists on every path, whatever branch ran
        ' above.
        slInteriorFinishShortList.Add("Low Gloss Clear")
        slInteriorFinishShortList.Add("Custom Latex")
        slInteriorFinishShortList.Add("Custom Clear")

        slInteriorFrameFinishLongList.Add("Low Gloss Clear")
        slInteriorFrameFinishLongList.Add("Custom Latex")
        slInteriorFrameFinishLongList.Add("Custom Clear")

        slInteriorFrameFinishShortList.Add("Low Gloss Clear")
        slInteriorFrameFinishShortList.Add("Custom Latex")
        slInteriorFrameFinishShortList.Add("Custom Clear")


#Region "Hide Interior Finish if Screen, Combination, Grille, Jambliner or Glass Only, or Glazing Bead Component Parts"

        ' This hides every interior finish question for the listed unit types, or for glazing-bead
        ' component parts on the matching wood model when it is not direct set. Fiberglass
        ' glass-only units are excluded, so they keep their sash finish up to the next step.
        If ((strUnitType = "Screen Only" Or
                strUnitType = "Combination Only" Or
                strUnitType = "Grille Only" Or
                strUnitType = "Jambliner Only" Or
                (strUnitType = "Glass Only" And strSashMaterial <> "Fiberglass")) _
                Or ((blComponentParts And blIsComponentPartsGlazingBead) _
                And (Not blIsForgentDirectSet AndAlso strModel.Contains("Glastra/Wood") AndAlso blIsComponentPartsGlazingBead))) Then
            InteriorFinish.Visible = False
            InteriorFrameFinish.Visible = False
            InteriorSashFinish.Visible = False
            If InteriorBarFinish IsNot Nothing Then
                InteriorBarFinish.Visible = False
            End If
        End If
#End Region

#Region "Hide Sash Finish if unit type is Frame Only,Sill Only,Glass Only or Direct Set"

        ' Fiberglass glass-only units lose the sash finish only when there is no saddle. With a
        ' saddle they keep the sash finish that the first series group filtered for them.
        If ((strUnitType = "Frame Only" Or strUnitType = "Sill Only")) _
            Or (strUnitType = "Glass Only" And strSashMaterial = "Fiberglass" And strSaddleMaterial = "None") _
            Or (blERDirectSet Or blIsVistaLuxeDirectSet Or blIsVistaLuxeCasementAwningDirectSet) _
            Or strPanelStyle = "ASL-DS" Then
            InteriorSashFinish.Visible = False
        End If
#End Region

#Region "Hide Frame Finish wherenever Sash Only,Astragal and Sash Kit Unit Type is selected and Unit type is Glass Only and Fiberglass"

        ' Any Glass Only fiberglass unit loses the frame finish here, with or without a saddle,
        ' and so do sash kits and saddle parts.
        If ((strUnitType = "Sash Only" Or strUnitType = "Astragal Only" Or strUnitType = "Stationary Astragal Only") Or (strUnitType = "Glass Only" And strSashMaterial = "Fiberglass") Or blIsSashKit Or blComponentPartsSaddle) Then
            InteriorFrameFinish.Visible = False
        End If

#End Region

#Region "Grille Finish Visible if Unit type is Grille Only"

        ' The grille finish is only ever made visible here. Removable wood grilles show it on
        ' complete units and mull kits.
        If (strUnitType = "Grille Only") Or ((strUnitType = "Complete Unit" Or strUnitType = "Mull Kit") And strGrilleApp = "Wood Removable") Then
            GrilleFinish.Visible = True
        End If

#End Region

        Dim strInteriorSashFinishBackEndValue As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Sash Finish", True, "")

#Region "Interior Bar Metal"
        'Metal bars on fiberglass windows
        If ((strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Sash Only") And strSashMaterial = "Fiberglass" And CommonConstants.GetGrilleAppBackEndValue(SourceWindow) = "Performance Divided Lites") Then
            ' The bar key follows material first, then panel grain. For example, a non-aluminum
            ' bar on Smooth grain gives IN10, Oak gives IN11, and any other grain gives IN8.
            If InteriorBarFinish IsNot Nothing Then
                InteriorBarFinish.Visible = True
            End If
            If strInteriorBarMaterial = "Aluminum" Then
                strInteriorBarFinishBackEndValue = "IN7"
            ElseIf strPanelGrain = "Smooth" Then
                strInteriorBarFinishBackEndValue = "IN10"
            ElseIf strPanelGrain = "Oak" Then
                strInteriorBarFinishBackEndValue = "IN11"
            Else
                strInteriorBarFinishBackEndValue = "IN8"
            End If

            ' Deluxe panels hide the bar question but still pass through the table call below with
            ' the chosen key.
            If strPanelType = "Deluxe" Then
                If InteriorBarFinish IsNot Nothing Then
                    InteriorBarFinish.Visible = False
                End If
            End If
            ValidateFinishAnswersFromTable(SourceWindow, strInteriorBarFinishBackEndValue, InteriorBarFinish)
        ElseIf (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit") And Not blFiberglass And (blERDirectSet Or blIsVistaLuxeDirectSet Or blIsVistaLuxeCasementAwningDirectSet) And CommonConstants.GetGrilleAppBackEndValue(SourceWindow) = "Performance Divided Lites" Then
            'VinylWindows with PerformanceDividedLites
            strInteriorBarFinishBackEndValue = "IN1"
            ' Non-fiberglass direct-set products with performance divided lites use IN1 for the
            ' bars, plus their own short list.
            ValidateFinishAnswersFromTable(SourceWindow, strInteriorBarFinishBackEndValue, InteriorBarFinish)

            If InteriorBarFinish.Answers("K-Kron2") IsNot Nothing Then
                slInteriorBarFinishShortList.Add("K-Kron2")
            End If

            slInteriorBarFinishShortList.Add("Low Gloss Clear")
            slInteriorBarFinishShortList.Add("Custom Latex")
            slInteriorBarFinishShortList.Add("Custom Clear")

        End If
#End Region

#Region "Component Parts Kit"
        ' The branches below are tested in order and the first match wins. For example, an
        ' interior casing part with blForgent set is hidden fully by the first branch and never
        ' reaches the second.
        If strUnitType = "Component Part Kit" Or strUnitType = "Spring Screen Conversion Kit" Or strUnitType = "Evo Operator Conversion Kit" Then
            ' Extension jambs hide everything only on vinyl that is not blForgent. Other extension
            ' jambs fall through to the stops branch, which hides only the sash.
            If blIsComponentPartsExtCasing Or blIsComponentPartsHardware Or blWeatherstrip Or blComponentPartsOtherComponent _
                Or blIsComponentPartsMiscKit Or (blComponentPartsExtensionJambs And blVinyl And Not blForgent) Or strIntCasingAccessories = "Frame Expander" Or (blIsComponentPartsIntCasing And blForgent) Then
                InteriorFinish.Visible = False
                InteriorFrameFinish.Visible = False
                InteriorSashFinish.Visible = False
            ElseIf blIsComponentPartsIntCasing Or (strUnitType = "Evo Operator Conversion Kit") Then
                InteriorSashFinish.Visible = False
            ElseIf blComponentPartsExtensionJambs Or blIsComponentPartsStopsOperatorCover Or blIsComponentPartsStops Then
                'Extension Jambs and Stops
                InteriorSashFinish.Visible = False

                ' This is an exact match on the model name, not the Contains test used elsewhere.
                If blComponentPartsExtensionJambs And strModel = "Glastra/Wood" Then
                    InteriorFrameFinish.Visible = False
                End If

            ElseIf (blIsComponentPartsGlazingBead Or blIsComponentPartsSashComponents Or blIsInteriorPDLKit) And Not blVinyl Then
                InteriorSashFinish.Visible = True
                ValidateFinishAnswersFromTable(SourceWindow, "IN1", InteriorSashFinish)
            ElseIf blFiberglass And blIsExteriorPDLKit And Not blIsInteriorPDLKit Then
                InteriorFrameFinish.Visible = False
                InteriorSashFinish.Visible = False
                InteriorFinish.Visible = False
            ElseIf blFiberglass And blIsExteriorPDLKit And blIsInteriorPDLKit Then
                InteriorFrameFinish.Visible = False
                InteriorSashFinish.Visible = False
            ElseIf blForgent AndAlso strModel.Contains("Glastra/Wood") Then
                If blIsComponentPartsGlazingBead Then
                    InteriorSashFinish.Visible = True
                End If
            End If
#End Region


            ' This accessory lookup runs only inside the kit unit types above and only for
            ' non-vinyl windows.
            If Not blVinyl Then
                If blIsComponentPartsGlazingBead Then
                    strExteriorAccessories = "Glazing Bead"
                Else
                    strExteriorAccessories = strComponentPart
                End If

                ' The primary device is chosen only when none of the four excluded part types
                ' applies. An interior kit or glazing bead sets ALL after GA, so ALL wins over GA.
                If Not blIsComponentPartsExtCasing And _
                            Not (blIsComponentPartsHardware) And _
                            Not blIsComponentPartsIntCasing And _
                            Not blComponentPartsExtensionJambs Then
                    If blIsSlidingDoor Then
                        strPrimaryDevice = "GA"
                    End If
                    If blIsInteriorPDLKit Then
                        strPrimaryDevice = "ALL"
                    End If

                    If blIsComponentPartsGlazingBead Then
                        strPrimaryDevice = "ALL"
                    End If
                End If

                ' An empty primary device skips the lookup, and the sash keeps the visibility
                ' chosen above.
                If Not strPrimaryDevice = "" And Not InteriorSashFinish Is Nothing Then

                    strInteriorAccessories = "Interior Sash"

                    For Each objAnswer As Answer In InteriorSashFinish.Answers
                        ' Attribute 315 is looked up from the device, the exterior accessory and
                        ' the interior side. Any result other than the exact text True hides the
                        ' sash question.
                        strIncomingAnswer = CommonConstants.PK_LookupAttribute(SourceWindow, "315", strPrimaryDevice, strExteriorAccessories, strInteriorAccessories)
                        If strIncomingAnswer <> "True" Then
                            InteriorSashFinish.Visible = False
                        ElseIf strModel = "Viewport" Then
                            If InteriorSashFinish.Answers("K-Kron2") IsNot Nothing Then
                                InteriorSashFinish.Answers("K-Kron2").Visible = False
                            End If
                        End If
                    Next
                End If

                ' This is the frame-side lookup with the interior side changed to frame. It loops
                ' over the sash question's answers.
                If Not strPrimaryDevice = "" And Not InteriorFrameFinish Is Nothing Then

                    strInteriorAccessories = "Interior Frame"

                    For Each objAnswer As Answer In InteriorSashFinish.Answers
                        strIncomingAnswer = CommonConstants.PK_LookupAttribute(SourceWindow, "315", strPrimaryDevice, strExteriorAccessories, strInteriorAccessories)
                        If strIncomingAnswer <> "True" Then
                            InteriorFrameFinish.Visible = False
                        End If
                    Next
                End If


            End If
        End If


#Region "Metal Grille Visible Exceptions"

        ' Slider and sliding-door frame or sash components hide only the combined interior finish.
        ' The frame and sash questions keep their state.
        If (blIsSlidingDoor Or blIsPictureSlider Or blIsSingleSlider) And (blIsComponentPartsFrameComponents Or blIsComponentPartsSashComponents) Then
            InteriorFinish.Visible = False
        End If

#End Region

        ' A balance cover part shows the interior finish even if an earlier step hid it.
        If strComponentPart = "Balance Cover" Then
            InteriorFinish.Visible = True
        End If

        ' And binds tighter than Or, so the series test applies only to the sash stop. Head
        ' adapters and sill tracks hide the interior finish in any series.
        If strComponentPart = "Head Adapter" Or strComponentPart = "Sill Track" Or strComponentPart = "Sash Stop" And strSeries = "Windquest Series" Then
            InteriorFinish.Visible = False
        End If

#Region "Interior Finish Unavailable if Interior Lineal selected"
        ' In bulk lineal parts, every interior finish question is hidden unless the part is
        ' interior casing. The sash is hidden only when the frame question exists.
        If blIsLinealBulkParts Then
            If Not blIsLinealInteriorCasing Then
                InteriorFinish.Visible = False
                If InteriorFrameFinish IsNot Nothing Then
                    InteriorFrameFinish.Visible = False

                    If InteriorSashFinish IsNot Nothing Then
                        InteriorSashFinish.Visible = False
                    End If
                End If
            End If

            If blIsLinealInteriorCasing Then
                ' Interior casing keeps the interior finish only for drywall receptors and
                ' accessories whose name contains the mull cover text.
                If Not (strIntCasingAccessories = "Drywall Receptor") And Not strIntCasingAccessories.Contains("Mull Cover") Then
                    InteriorFinish.Visible = False
                End If
            End If
        End If
#End Region

        ' Stand-alone panel inserts end with the interior finish visible and filtered by IN1,
        ' because the key is set just before the test.
        If CC_IsStandAloneComponentPartsPanelInsert(SourceWindow) Then
            InteriorFinish.Visible = False

            strIncomingAnswer = "IN1"

            If strIncomingAnswer <> "" Then
                InteriorFinish.Visible = True

                ValidateFinishAnswersFromTable(SourceWindow, strIncomingAnswer, InteriorFinish)
            End If
        End If

#Region "iMyQ 2.0"

        ' Pet-portal door products set the frame and sash answers from the pet-portal construction
        ' and interior color questions, and mark them answered by the system. The frame answer is
        ' skipped for panel-only orders.
        If CC_IsCGImyQ(SourceWindow) Then

            Dim blIsPanelOnly As Boolean = CC_IsCGImyQPanelOnly(SourceWindow)
            Dim strConstruction As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "myQ Pet Portal", "Please select a door panel construction", True, "")
            Dim strColor As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "myQ Pet Portal", "What color would you like for the door INTERIOR?", True, "")


            ' Extruded construction gives both questions the same answer: Primed Latex for a
            ' primed color, and Colored Prefinish for any other color.
            If strConstruction.Contains("Extruded") Then
                If strColor = "Primed Latex" Then
                    If (Not blIsPanelOnly) Then
                        If InteriorFrameFinish IsNot Nothing Then
                            InteriorFrameFinish.SetCurrentAnswer("Primed Latex")
                            InteriorFrameFinish.AnsweredBy = AnsweredBy.System
                        End If
                    End If

                    If InteriorSashFinish IsNot Nothing Then
                        InteriorSashFinish.SetCurrentAnswer("Primed Latex")
                        InteriorSashFinish.AnsweredBy = AnsweredBy.System
                    End If
                Else
                    If (Not blIsPanelOnly) Then
                        If InteriorFrameFinish IsNot Nothing Then
                            InteriorFrameFinish.SetCurrentAnswer("Colored Prefinish")
                            InteriorFrameFinish.AnsweredBy = AnsweredBy.System
                        End If
                    End If

                    If InteriorSashFinish IsNot Nothing Then
                        InteriorSashFinish.SetCurrentAnswer("Colored Prefinish")
                        InteriorSashFinish.AnsweredBy = AnsweredBy.System
                    End If
                End If
            ElseIf strConstruction.Contains("Fiberglass") Then
                If strColor = "Primed Latex" Then
                    If (Not blIsPanelOnly) Then
                        If InteriorFrameFinish IsNot Nothing Then
                            InteriorFrameFinish.SetCurrentAnswer("Primed Latex")
                            InteriorFrameFinish.AnsweredBy = AnsweredBy.System
                        End If
                    End If

                    If InteriorSashFinish IsNot Nothing Then
                        InteriorSashFinish.SetCurrentAnswer("KP2 Primed")
                        InteriorSashFinish.AnsweredBy = AnsweredBy.System
                    End If
                Else
                    If (Not blIsPanelOnly) Then
                        If InteriorFrameFinish IsNot Nothing Then
                            InteriorFrameFinish.SetCurrentAnswer("Colored Prefinish")
                            InteriorFrameFinish.AnsweredBy = AnsweredBy.System
                        End If
                    End If

                    If InteriorSashFinish IsNot Nothing Then
                        InteriorSashFinish.SetCurrentAnswer("Colored Prefinish")
                        InteriorSashFinish.AnsweredBy = AnsweredBy.System
                    End If
                End If
            End If
        End If

#End Region

        ' The collected lists are applied to the frame, interior finish and bar questions now. The
        ' sash question is left until after the group lock and translation step below, and it
        ' receives the frame long list.
        ValidateInternalAnswers(SourceWindow, InteriorFrameFinish, slInteriorFrameFinishShortList)
        ValidateInternalAnswers(SourceWindow, InteriorFinish, slInteriorFinishShortList)
        ValidateInternalAnswers(SourceWindow, InteriorBarFinish, slInteriorBarFinishShortList)

        ValidateCurrentQuestion(InteriorFinish, SourceWindow)
        ValidateCurrentQuestion(InteriorFrameFinish, SourceWindow)


        'Change made for SCR 1301 - Common Question Lock
        Dim strInteriorFinishBackEndValue As String = ""
        ' Every window in the group is walked, this one included. The first window whose interior
        ' finish or frame finish yields a value sets the shared value and gets CommonGroup on that
        ' question. Each later window gets the shared value on its visible question, locked and
        ' marked CommonWindow.
        If SourceWindow.ParentWindowset IsNot Nothing Then
            Dim parentWG As WindowGroup = SourceWindow.ParentWindowset.ParentWindowGroup

            If Not parentWG Is Nothing Then
                For Each myWS As Windowset In SourceWindow.ParentWindowset.ParentWindowGroup.WindowSets
                    For Each myWin As Window In myWS.Windows
                        Dim sInteriorFinishBackEndValue As String = CommonConstants.GetQuestionCurrentBackEndValue(myWin, "Species-Finish-Color", "Interior Finish", True, "")
                        Dim sInteriorFrameFinishBackEndValue As String = CommonConstants.GetQuestionCurrentBackEndValue(myWin, "Species-Finish-Color", "Interior Frame Finish", True, "")
                        ' An empty shared value means that window still counts as the first one.
                        ' For example, if window one has both finishes empty, its frame finish is
                        ' still marked CommonGroup, and window two is treated as the first again.
                        If strInteriorFinishBackEndValue = "" Then
                            If sInteriorFinishBackEndValue <> "" Then
                                strInteriorFinishBackEndValue = sInteriorFinishBackEndValue
                                myWin.QuestionGroups("Species-Finish-Color").Questions("Interior Finish").CommonLocked = CommonLock.CommonGroup
                            Else
                                strInteriorFinishBackEndValue = sInteriorFrameFinishBackEndValue
                                myWin.QuestionGroups("Species-Finish-Color").Questions("Interior Frame Finish").CommonLocked = CommonLock.CommonGroup
                            End If
                        Else
                            If strInteriorFinishBackEndValue <> "" Then
                                ' The interior finish question takes the value when it is visible;
                                ' otherwise the frame finish question takes it.
                                If myWin.QuestionGroups("Species-Finish-Color").Questions("Interior Finish").Visible Then
                                    myWin.QuestionGroups("Species-Finish-Color").Questions("Interior Finish").SetCurrentAnswer(strInteriorFinishBackEndValue)

                                    'Change made for SCR-9872 - Start

                                    myWin.QuestionGroups("Species-Finish-Color").Questions("Interior Finish").Locked = True
                                    'Change made for SCR-9872 - End
                                    myWin.QuestionGroups("Species-Finish-Color").Questions("Interior Finish").CommonLocked = CommonLock.CommonWindow
                                Else
                                    myWin.QuestionGroups("Species-Finish-Color").Questions("Interior Frame Finish").SetCurrentAnswer(strInteriorFinishBackEndValue)

                                    'Change made for SCR-9872 - Start

                                    myWin.QuestionGroups("Species-Finish-Color").Questions("Interior Frame Finish").Locked = True
                                    'Change made for SCR-9872 - End
                                    myWin.QuestionGroups("Species-Finish-Color").Questions("Interior Frame Finish").CommonLocked = CommonLock.CommonWindow
                                End If
                            End If
                        End If
                    Next
                Next
            End If
        End If

        ' When translation is allowed for this window and a sash answer of Interior Paint is
        ' current, the answer is marked as answered by the system.
        If QATranslate_IsTranslateAllowed(SourceWindow, 24) Then
            If InteriorSashFinish.CurrentAnswer IsNot Nothing Then
                If InteriorSashFinish.CurrentAnswerBackendName = "Interior Paint" Then
                    InteriorSashFinish.AnsweredBy = AnsweredBy.System
                End If
            End If
        End If

        ' The sash question is filtered with the frame long list, so the finishes added for
        ' unauthorized families and the three common finishes apply to the sash too.
        ValidateInternalAnswers(SourceWindow, InteriorSashFinish, slInteriorFrameFinishLongList)
        ValidateCurrentQuestion(InteriorSashFinish, SourceWindow)
        ValidateCurrentQuestion(InteriorBarFinish, SourceWindow)

        ' The grille finish gets no answer list of its own here, only the final validation.
        ValidateCurrentQuestion(GrilleFinish, SourceWindow)

    End Sub

#End Region
End Class
