' Filters the species questions on one window so that each shows only the answers the lookup table
' allows for the unit being configured. The window's answers are read once into strings and flags,
' from the window itself, its glass sub-units, its dimensions and its ParentWrapping. Each
' question then runs the same steps: choose a sheet name in strSheetLast, hide all answers, and
' show each answer whose PK_LookupAttribute result for that sheet and its BackendName is "True".
' strSheetLast is shared by every block, so each block sets it before use, and the later Species
' blocks replace the earlier Species filter. ValidateCurrentQuestion runs last on each question,
' after every visibility change.
Imports System
Imports System.Math
Imports TormeVex
Imports ZALDETIA.LookupTableEngine
Imports WeltaRia


Partial Public Class WindowQuestionFiltering_Species_Finish_Color
    Inherits VSAPKLibrary


#Region "Species Validation"
    ''' <summary>
    ''' Each question parameter except Species may be Nothing; its block is then skipped. Only
    ''' Visible, answer visibility, HelpImage and CurrentAnswer are changed on the questions.
    ''' </summary>
    Private Sub Validate_Species(ByVal SourceWindow As AWindow, _
                ByRef Species As Question, ByRef SashSpecies As Question, _
                ByRef FrameSpecies As Question, ByRef Basic4916JambSpecies As Question, ByRef BlindStopSpecies As Question, _
                ByRef InsideHalfHeadJambSpecies As Question, ByRef InsideStopsSpecies As Question, _
                ByRef OutsideJambFillerSpecies As Question, ByRef AstragalSpecies As Question, _
                ByRef StopSpecies As Question, ByRef GlazingBeadSpecies As Question, _
                ByRef ExteriorCasingSpecies As Question, ByRef ScreenSpecies As Question)

        ' With no Species question nothing is filtered or validated, so every later step may rely
        ' on Species being set.
        If Species Is Nothing Then Exit Sub

        ' Climbs the ParentWindow chain to the topmost window, since the Parts series and
        ' stand-alone insert tests below are made on that root and not on SourceWindow.
        Dim RootWindow As Window = SourceWindow
        Do While RootWindow.ParentWindow IsNot Nothing
            RootWindow = RootWindow.ParentWindow
        Loop
        Dim StandAloneComponentPartsPanelInsert As Boolean = CSSharedFunctions.CC_IsStandAloneComponentPartsPanelInsert(RootWindow)
        ' A root in the Parts series that is not a stand-alone component parts panel insert only
        ' hides and validates Species, then returns with all other questions unchanged.
        If RootWindow.SeriesName = "Parts" And Not StandAloneComponentPartsPanelInsert Then
            Species.Visible = False
            ValidateCurrentQuestion(Species)
            Exit Sub
        End If

        Dim strSheetLast As String = ""
        Dim InteriorDoor As Boolean = False
        Dim InteriorBifoldDoor As Boolean = False
        Dim InteriorByPassDoor As Boolean = False
        Dim InteriorSwingingDoor As Boolean = False
        Dim InteriorPocketDoor As Boolean = False
        Dim InteriorCasedOpening As Boolean = False
        Dim NoGlass As Boolean = False
        Dim strSpeciesGlassType As String = ""
        Dim Vinyl As Boolean = False
        Dim ImpactProduct As Boolean = False
        Dim DoubleHung As Boolean = False
        Dim SingleHung As Boolean = False
        Dim DoubleSlider As Boolean = False
        Dim TripleSlider As Boolean = False
        Dim DoubleSingleHungStudio As Boolean = False
        Dim DoubleSingleHungTransom As Boolean = False
        Dim HeritageSeries As Boolean = False
        Dim ClassicSeries As Boolean = False
        Dim UltraSeries As Boolean = False
        Dim VivanteSeries As Boolean = False
        Dim Casement As Boolean = False
        Dim Awning As Boolean = False
        Dim CasementAwningPicture As Boolean = False
        Dim CasementAwningTransom As Boolean = False
        Dim FrenchCasement As Boolean = False
        Dim SwingingDoorTransom As Boolean = False
        Dim SlidingDoorTransom As Boolean = False
        Dim CasementBay As Boolean = False
        Dim CasementBow As Boolean = False
        Dim DHProduct As Boolean = False
        Dim DoubleHungBay As Boolean = False
        Dim SingleHungBay As Boolean = False
        Dim ComponentParts As Boolean = False
        Dim ComponentPartsExtCasing As Boolean = False
        Dim ComponentPartsGlazingBead As Boolean = False
        Dim ComponentPartsStops As Boolean = False
        Dim ComponentPartsOperatorCovers As Boolean = False
        Dim ComponentPartsFrameComponents As Boolean = False
        Dim ComponentPartsSashComponents As Boolean = False
        Dim InsidePDLKit As Boolean = False
        Dim ComponentPartsPDLKit As Boolean = False
        Dim LooseFrame As Boolean = False
        Dim TempVariable As Double = 0
        Dim ExteriorDoor As Boolean
        Dim BaseCoat As Boolean
        Dim intCtr As Integer
        Dim strSpecies As String
        Dim strGlazingBead As String
        Dim strPerformance As String
        Dim strPanelStyle As String
        Dim strSashStyle As String
        Dim strFrameSpecies As String
        Dim strComponentPart As String
        Dim strCallHeight As String
        Dim strCallWidth As String
        Dim strHinging As String
        Dim strReplacementComponentPart As String
        Dim strProductType As String
        Dim strSillNosing As String
        Dim strUnitPackage As String
        Dim strCasingJambsTrimJambDepth As String
        Dim strExteriorCasingAccessories As String
        Dim strHardwareAccessoriesSashPlough As String
        Dim strHardwareAccessoriesScreen As String
        Dim strHardwareAccessoriesAstragal As String
        Dim strUnitUnitType As String
        Dim strCenterPicture As String
        Dim varAnswer As Object
        Dim strEmpty As String
        Dim responseB As String
        Dim strSheetFirst As Object

        Dim SpeciesAnswer As Answer
        Dim SashAnswer As Answer
        Dim FrameAnswer As Answer
        Dim JambAnswer As Answer
        Dim BlindStopAnswer As Answer
        Dim HalfHeadJambAnswer As Answer
        Dim JambFillerAnswer As Answer
        Dim AstragalAnswer As Answer
        Dim StopAnswer As Answer
        Dim CasingAnswer As Answer
        Dim GlazingBeadAnswer As Answer
        Dim StileFillerAnswer As Answer
        Dim PanelAnswer As Answer
        Dim PDLKitAnswer As Answer

        ' Each sub-unit named "Glass" or "Left Glass" overwrites the glass type, so the last match
        ' in SubUnits wins; with no match the type stays empty and the Select door rules below
        ' never see "Clear" or "Pantry".
        For intCtr = 0 To SourceWindow.SubUnits.Count - 1
            If SourceWindow.SubUnits.Item(intCtr).SubUnitName = "Glass" Or SourceWindow.SubUnits.Item(intCtr).SubUnitName = "Left Glass" Then
                strSpeciesGlassType = GetQuestionCurrentBackEndValue(SourceWindow.SubUnits.Item(intCtr), "Glass", "Glass Type", True)
            End If
        Next intCtr

        strCallWidth = ""
        ' The display name is used, so values such as "2-6" or "5-8" are what the interior door
        ' rules below compare against; a missing dimension or answer leaves the string empty.
        If SourceWindow.Dimensions.Item("Call Width") IsNot Nothing Then
            If SourceWindow.Dimensions.Item("Call Width").CurrentAnswer IsNot Nothing Then
                strCallWidth = SourceWindow.Dimensions.Item("Call Width").CurrentAnswer.DisplayName
            End If
        End If

        strCallHeight = ""
        If SourceWindow.Dimensions.Item("Call Height") IsNot Nothing Then
            If SourceWindow.Dimensions.Item("Call Height").CurrentAnswer IsNot Nothing Then
                strCallHeight = SourceWindow.Dimensions.Item("Call Height").CurrentAnswer.DisplayName
            End If
        End If

        ' These back-end values drive most choices below: strSpecies picks which questions are
        ' filtered at all, and the unit values pick the sheet.
        strSpecies = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Change Species", True)
        strFrameSpecies = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Change Frame Species", True)


        strPerformance = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True)
        strProductType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        strUnitPackage = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Package", True)
        strSashStyle = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
        strPanelStyle = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True)

        ' The casing, jamb depth and sill nosing answers come from ParentWrapping, not from
        ' SourceWindow itself.
        strCasingJambsTrimJambDepth = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)
        strExteriorCasingAccessories = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
        strSillNosing = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing", True)

        strHinging = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)
        strHardwareAccessoriesSashPlough = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Sash Plough", True)
        strHardwareAccessoriesScreen = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen", True)
        strHardwareAccessoriesAstragal = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Astragal", True)
        strUnitUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        strComponentPart = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part", True)
        strReplacementComponentPart = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Component Part", True)
        strCenterPicture = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Center Picture", True)

        ' ExteriorDoor selects between the ALL008 and ALL009 sheets in the frame block and enters
        ' the exterior casing test.
        ExteriorDoor = CC_IsExteriorDoor(SourceWindow)
        BaseCoat = CC_IsUserOnDevServer(SourceWindow)

        ' An ElseIf chain, so at most one product-kind flag is set: the first test that passes
        ' wins, and later kinds stay False even when their test would also pass.
        If CSSharedFunctions.CC_IsInteriorBifoldDoor(SourceWindow) = True Then
            InteriorBifoldDoor = True
        ElseIf CSSharedFunctions.CC_IsInteriorByPassDoor(SourceWindow) = True Then
            InteriorByPassDoor = True
        ElseIf CSSharedFunctions.CC_IsInteriorSwingingDoor(SourceWindow) = True Then
            InteriorSwingingDoor = True
        ElseIf CSSharedFunctions.CC_IsInteriorPocketDoor(SourceWindow) = True Then
            InteriorPocketDoor = True
        ElseIf CSSharedFunctions.CC_IsInteriorCasedOpening(SourceWindow) = True Then
            InteriorCasedOpening = True
        ElseIf CSSharedFunctions.CC_IsDoubleHung(SourceWindow) = True Then
            DoubleHung = True
        ElseIf CC_IsSingleHung(SourceWindow) = True Then
            SingleHung = True
        ElseIf CC_IsDoubleSlider(SourceWindow) = True Then
            DoubleSlider = True
        ElseIf CC_IsTripleSlider(SourceWindow) = True Then
            TripleSlider = True
        ElseIf CSSharedFunctions.CC_IsDoubleSingleHungTransom(SourceWindow) = True Then
            DoubleSingleHungTransom = True
        ElseIf CSSharedFunctions.CC_IsDoubleSingleHungStudio(SourceWindow) = True Then
            DoubleSingleHungStudio = True
        ElseIf CC_IsCasement(SourceWindow) = True Then
            Casement = True
        ElseIf CC_IsAwning(SourceWindow) = True Then
            Awning = True
        ElseIf CC_IsCasementAwningPicture(SourceWindow) = True Then
            CasementAwningPicture = True
        ElseIf CC_IsCasementAwningTransom(SourceWindow) = True Then
            CasementAwningTransom = True
        ElseIf CC_IsFrenchCasement(SourceWindow) = True Then
            FrenchCasement = True
        ElseIf CC_IsSwingingDoorTransom(SourceWindow) = True Then
            SwingingDoorTransom = True
        ElseIf CC_IsSlidingDoorTransom(SourceWindow) = True Then
            SlidingDoorTransom = True
        ElseIf CC_IsCasementBay(SourceWindow) = True Then
            CasementBay = True
        ElseIf CC_IsCasementBow(SourceWindow) = True Then
            CasementBow = True
        ElseIf CC_IsDoubleHungBay(SourceWindow) = True Then
            DoubleHungBay = True
        ElseIf CC_IsSingleHungBay(SourceWindow) = True Then
            SingleHungBay = True
        End If


        ' DHProduct is tested on its own, outside the chain, so it can be True together with any
        ' of the flags above.
        If CC_IsDHProduct(SourceWindow) = True Then DHProduct = True


        ' Vinyl is only tested for non-interior doors, so an interior door always has Vinyl False.
        If CSSharedFunctions.CC_IsInteriorDoor(SourceWindow) = True Then
            InteriorDoor = True
        Else
            If CC_IsVinyl(SourceWindow) = True Then Vinyl = True
        End If

        If CC_UnitNotAvailableWithGlass(SourceWindow) = True Then NoGlass = True
        If CC_IsImpact(SourceWindow) = True Then ImpactProduct = True

        ' Series flags are set by substring in the order Classic, Heritage, Ultra, Vivante; a name
        ' holding two of these sets only the first.
        If SourceWindow.SeriesName.ToString.Contains("Classic") Then
            ClassicSeries = True
        ElseIf SourceWindow.SeriesName.ToString.Contains("Heritage") Then
            HeritageSeries = True
        ElseIf SourceWindow.SeriesName.ToString.Contains("Ultra") Then
            UltraSeries = True
        ElseIf SourceWindow.SeriesName.ToString.Contains("Vivante") Then
            VivanteSeries = True
        End If

        ' Each component-part test is independent, so several of these flags can be True at once.
        If CC_IsComponentParts(SourceWindow) = True Then ComponentParts = True
        If CC_IsComponentPartsExtCasing(SourceWindow) = True Then ComponentPartsExtCasing = True
        If CC_IsComponentPartsGlazingBead(SourceWindow) = True Then ComponentPartsGlazingBead = True
        If CC_IsComponentPartsStops(SourceWindow) = True Then ComponentPartsStops = True
        If CC_IsComponentPartsOperatorCover(SourceWindow) = True Then ComponentPartsOperatorCovers = True
        If CC_IsComponentPartsFrameComponents(SourceWindow) = True Then ComponentPartsFrameComponents = True
        If CSSharedFunctions.CC_IsComponentPartsSashComponents(SourceWindow) = True Then ComponentPartsSashComponents = True
        If CC_IsInteriorPDLKit(SourceWindow) = True Then InsidePDLKit = True
        If CC_IsComponentPartsPDLKit(SourceWindow) = True Then ComponentPartsPDLKit = True
        If CC_IsLooseFrame(SourceWindow) = True Then LooseFrame = True

        ' Only a nonblank jamb depth is converted; otherwise TempVariable stays 0, which sends
        ' interior door frames to the lowest depth sheet for their call height.
        If strCasingJambsTrimJambDepth <> "" Then TempVariable = CommonConstants.Frac2Num(strCasingJambsTrimJambDepth)

        If Species IsNot Nothing Then
            If Not (strSpecies = "Leave All Pine" Or strSpecies = "Leave All Mahogany" Or strSpecies = "Specify" Or strSpecies = "") Then
                ' if species <> pine and <> mahogany and <> specify and <> blank then
                If (strSpecies = "Visible Interior" Or strSpecies = "Visible Interior and Exterior" Or strSpecies = "Visible and Non Visible") And ImpactProduct = False And Not (ClassicSeries = True And strHardwareAccessoriesSashPlough = "No Sash Plough") Then
                    ' Impact units take the IP sheet; a Classic unit with "No Sash Plough" is kept
                    ' out of this branch and gets NOSP below.
                    strSheetLast = "ALL008-NOPINE"
                ElseIf (strSpecies = "Visible Interior" Or strSpecies = "Visible Interior and Exterior" Or strSpecies = "Visible and Non Visible") And ImpactProduct = True Then
                    strSheetLast = "ALL008IP-NOPINE"
                ElseIf ClassicSeries = True And strHardwareAccessoriesSashPlough = "No Sash Plough" Then
                    strSheetLast = "NOSP"
                End If

                ' Runs after the choice above and overrides it, for example an "Impact"
                ' performance with "Visible and Non Visible" replaces ALL008-NOPINE with IMPACT.
                If (strPerformance.Contains("Impact") Or strPerformance.Contains("Hurricane Zone")) And (strSpecies = "Visible Interior and Exterior" Or strSpecies = "Visible and Non Visible") Then
                    strSheetLast = "IMPACT"
                End If
                ' The Vivante override comes last and wins over IMPACT: a Vivante unit with
                ' "Visible and Non Visible" and impact performance ends on ARI2.
                If VivanteSeries And (strSpecies = "Visible Interior" Or strSpecies = "Visible Interior and Exterior") Then
                    strSheetLast = "ARI"
                ElseIf VivanteSeries And strSpecies = "Visible and Non Visible" Then
                    strSheetLast = "ARI2"
                End If

                Species.Visible = True
                ' All answers are hidden first, so an answer stays visible only when the lookup
                ' returns exactly "True" for the chosen sheet.
                Species.HideAllAnswers()
                For Each SpeciesAnswer In Species.Answers
                    strEmpty = CommonConstants.PK_LookupAttribute(SourceWindow, "76", strSheetLast, SpeciesAnswer.BackendName, "-")
                    If strEmpty = "True" Then
                        SpeciesAnswer.Visible = True
                    End If
                Next SpeciesAnswer
            End If
        End If

        If SashSpecies IsNot Nothing Then
            ' The sash question is filtered only for "Specify", any interior door, or the
            ' "Craftsman" product type; in all other cases its answers keep their previous
            ' visibility.
            If strSpecies = "Specify" Or _
                InteriorDoor = True Or strProductType = "Craftsman" Then

                ' Cleared here because strSheetLast may still hold the Species sheet from above.
                strSheetLast = ""
                If InteriorDoor = False And ComponentPartsGlazingBead = False Then
                    ' For Craftsman the sheet is ALL145, so the IP suffix check below only changes
                    ' ALL008; for example a non-Craftsman impact Clad unit with "Specify" ends on
                    ' ALL008IP.
                    If strSpecies = "Specify" And strSashStyle = "Clad" Then
                        If strProductType <> "Craftsman" Then
                            strSheetLast = "ALL008"
                        ElseIf strProductType = "Craftsman" Then
                            strSheetLast = "ALL145"
                        End If
                        If strSheetLast = "ALL008" And ImpactProduct = True Then
                            strSheetLast = "ALL008IP"
                        End If
                    ElseIf strSashStyle = "Wood" Or strSashStyle = "Extruded" Then
                        If strProductType <> "Craftsman" Then
                            strSheetLast = "ALL009"
                        ElseIf strProductType = "Craftsman" Then
                            strSheetLast = "ALL145"
                        End If
                        If strSheetLast = "ALL009" And ImpactProduct = True Then
                            strSheetLast = "ALL009IP"
                        End If
                    End If

                ElseIf InteriorDoor = True Then
                    'filter interior doors

                    If strProductType = "Flush" Then
                        ' Interior door sheets depend on product type; a "Rustic" door only gets a
                        ' sheet when it is a bifold, bypass, swinging or pocket door, chosen by
                        ' panel style.
                        strSheetLast = "Flush"
                    ElseIf strProductType = "Rustic" Then
                        If InteriorBifoldDoor = True Or InteriorByPassDoor = True Or InteriorSwingingDoor = True Or InteriorPocketDoor = True Then
                            If strPanelStyle = "2ARP" Or strPanelStyle = "2ARPBF" Or strPanelStyle = "4TRP" Or strPanelStyle = "4TRPBF" Or strPanelStyle = "6TRP" Or strPanelStyle = "6TRPBF" Then
                                strSheetLast = "RP-S"
                            ElseIf strPanelStyle = "2AAW" Then
                                strSheetLast = "AW-S"
                            Else
                                strSheetLast = "KP-S"
                            End If
                        End If
                    ElseIf strProductType = "Basic" Then
                        strSheetLast = "BSP1"
                    ElseIf strProductType = "Select" Then
                        ' The Select rules run in order and the first match wins, so NoGlass
                        ' overrides every glass and width rule.
                        If NoGlass = True Then
                            strSheetLast = "SSP8"
                        ElseIf strSpeciesGlassType = "Clear" And (strPanelStyle = "15 Lite" Or strPanelStyle = "18 Lite") And (strCallWidth = "2-6" Or strCallWidth = "2-8" Or strCallWidth = "3-0" Or strCallWidth = "5-0" Or strCallWidth = "5-4" Or strCallWidth = "6-0") Then
                            ' Clear glass with a 15 or 18 lite panel takes SSP4 only for the
                            ' listed call widths, for example "3-0"; the same panel at "2-10"
                            ' fails this test and reaches SSP2 below.
                            strSheetLast = "SSP4"
                        ElseIf (strSpeciesGlassType = "Clear" And ((strPanelStyle = "15 Lite" Or strPanelStyle = "18 Lite") And Not (strCallWidth = "2-6" Or strCallWidth = "2-8" Or strCallWidth = "3-0" Or strCallWidth = "5-0" Or strCallWidth = "5-4" Or strCallWidth = "6-0") Or strPanelStyle = "1 Lite" Or strPanelStyle = "5 Lite" Or strPanelStyle = "6 Lite" Or strPanelStyle = "9 Lite" Or strPanelStyle = "10 Lite" Or strPanelStyle = "12 Lite")) Then
                            strSheetLast = "SSP2"
                        ElseIf strSpeciesGlassType = "Pantry" And Not (strCallWidth = "2-10" Or strCallWidth = "5-8") Then
                            strSheetLast = "SSP2"
                        ElseIf strSpeciesGlassType = "Pantry" And (strCallWidth = "2-10" Or strCallWidth = "5-8") Then
                            strSheetLast = "SSP3"
                        ElseIf Not (strCallWidth = "2-10" Or strCallWidth = "5-8") And (strPanelStyle = "15 Lite V-Groove" Or strPanelStyle = "18 Lite V-Groove" Or strPanelStyle = "10 Lite V-Groove" Or strPanelStyle = "12 Lite V-Groove") Or strSpeciesGlassType = "Clear" And strPanelStyle = "9 Lite Prairie" Then
                            strSheetLast = "SSP2"
                        ElseIf (strCallWidth = "2-10" Or strCallWidth = "5-8") And (strPanelStyle = "15 Lite V-Groove" Or strPanelStyle = "18 Lite V-Groove" Or strPanelStyle = "10 Lite V-Groove" Or strPanelStyle = "12 Lite V-Groove") Then
                            strSheetLast = "SSP3"
                        Else
                            ' Any Select door not matched above also uses SSP3.
                            strSheetLast = "SSP3"
                        End If
                    End If
                End If

                ' A cased opening never has the sash question made visible here, although its
                ' answers are still filtered below.
                If InteriorCasedOpening = False Then
                    SashSpecies.Visible = True

                    strGlazingBead = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glazing Bead", True)

                    If strUnitUnitType = "Glass Only" And ((strGlazingBead <> "Included") Or (strGlazingBead <> "Not Included")) And strGlazingBead <> "" Then
                        '*** skip validation if the unit is Glass Only ***
                    Else
                        ' Frame Only and Astragal Only units hide the sash question; Glass Only
                        ' units are handled by the check near the end of the method.
                        If strUnitUnitType = "Frame Only" Or strUnitUnitType = "Astragal Only" Then
                            SashSpecies.Visible = False
                        End If
                    End If


                End If

                SashSpecies.HideAllAnswers()
                ' Same hide-then-lookup pattern; visible interior door answers also get a species
                ' help image, with a separate Oak image when the product type is "Flush".
                For Each SashAnswer In SashSpecies.Answers
                    varAnswer = " "
                    varAnswer = CommonConstants.PK_LookupAttribute(SourceWindow, "76", strSheetLast, SashAnswer.BackendName, "-")
                    If varAnswer = "True" Then
                        SashAnswer.Visible = True
                        If InteriorDoor = True Then
                            If SashAnswer.BackendName = "Oak" And strProductType = "Flush" Then
                                SashAnswer.HelpImage = "QA\Milenix\Images\ALL008\Intdoor-FlushOak.gif"
                            ElseIf SashAnswer.BackendName = "Oak" Then
                                SashAnswer.HelpImage = "QA\Milenix\Images\ALL008\Intdoor-Oak.gif"
                            ElseIf SashAnswer.BackendName = "Cherry" Then
                                SashAnswer.HelpImage = "QA\Milenix\Images\ALL008\Intdoor-Cherry.gif"
                            ElseIf SashAnswer.BackendName = "Knotty Alder" Then
                                SashAnswer.HelpImage = "QA\Milenix\Images\ALL008\Intdoor-KnottyAlder.gif"
                            ElseIf SashAnswer.BackendName = "Knotty Pine" Then
                                SashAnswer.HelpImage = "QA\Milenix\Images\ALL008\Intdoor-KnottyPine.gif"
                            ElseIf SashAnswer.BackendName = "Mahogany (African)" Then
                                SashAnswer.HelpImage = "QA\Milenix\Images\ALL008\Intdoor-Mahogany.gif"
                            ElseIf SashAnswer.BackendName = "Maple" Then
                                SashAnswer.HelpImage = "QA\Milenix\Images\ALL008\Intdoor-Maple.gif"
                            End If
                        End If
                    End If
                Next SashAnswer
            End If

            ' Remaps a current interior door answer to the more specific answer when that one
            ' exists: Alder to Select Alder, Primed to Primed Poplar, and Birch on a "Flush" door
            ' to Uniform Light Birch.
            If SashSpecies.CurrentAnswer IsNot Nothing And InteriorDoor = True Then

                ' Each answer is fetched by name and checked against Nothing before the identity
                ' comparison with CurrentAnswer.
                If SashSpecies.Answers.Item("Alder") IsNot Nothing AndAlso SashSpecies.CurrentAnswer Is SashSpecies.Answers.Item("Alder") Then
                    If SashSpecies.Answers.Item("Select Alder") IsNot Nothing Then
                        SashSpecies.CurrentAnswer = SashSpecies.Answers.Item("Select Alder")
                    End If
                ElseIf SashSpecies.Answers.Item("Primed") IsNot Nothing AndAlso SashSpecies.CurrentAnswer Is SashSpecies.Answers.Item("Primed") Then
                    If SashSpecies.Answers.Item("Primed Poplar") IsNot Nothing Then
                        SashSpecies.CurrentAnswer = SashSpecies.Answers.Item("Primed Poplar")
                    End If
                ElseIf SashSpecies.Answers.Item("Birch") IsNot Nothing AndAlso strProductType = "Flush" And _
                    SashSpecies.CurrentAnswer Is SashSpecies.Answers.Item("Birch") Then
                    If SashSpecies.Answers.Item("Uniform Light Birch") IsNot Nothing Then
                        SashSpecies.CurrentAnswer = SashSpecies.Answers.Item("Uniform Light Birch")
                    End If
                End If
            End If

        End If

        If FrameSpecies IsNot Nothing Then
            ' Any of these conditions enters the frame filter, including a frame species
            ' containing "Visible" even when strSpecies is not "Specify".
            If strSpecies = "Specify" Or strFrameSpecies.Contains("Visible") Or InteriorDoor = True Or strProductType = "Craftsman" Or ComponentPartsExtCasing = True Or ComponentPartsFrameComponents = True Or ComponentPartsSashComponents = True Then
                strSheetLast = ""
                ' Interior doors and exterior casing component parts skip the series-based choice
                ' and go to the Else branch.
                If InteriorDoor = False And ComponentPartsExtCasing = False Then
                    ' Heritage with "Specify" or Craftsman, and none of the hung or slider kinds,
                    ' takes ALL008 for non-doors, ALL009 for exterior doors and ALL008-NOPINE for
                    ' Craftsman.
                    If (strSpecies = "Specify" Or strProductType = "Craftsman") And HeritageSeries = True And DoubleHung = False And DoubleSingleHungStudio = False And DoubleSingleHungTransom = False And DoubleSlider = False And SingleHung = False And TripleSlider = False Then
                        If strProductType <> "Craftsman" And ExteriorDoor = False Then
                            strSheetLast = "ALL008"
                        ElseIf ExteriorDoor = True And strProductType <> "Craftsman" Then
                            strSheetLast = "ALL009"
                        ElseIf strProductType = "Craftsman" Then
                            strSheetLast = "ALL008-NOPINE"
                        End If
                        If strSheetLast = "ALL008" And ImpactProduct = True Then
                            strSheetLast = "ALL008IP"
                        End If
                    ElseIf HeritageSeries = False And Vinyl = False Then
                        If strProductType <> "Craftsman" And ExteriorDoor = False Then
                            strSheetLast = "ALL008"
                        ElseIf ExteriorDoor = True And strProductType <> "Craftsman" Then
                            strSheetLast = "ALL009"
                        ElseIf strProductType = "Craftsman" Then
                            strSheetLast = "ALL008-NOPINE"
                        End If
                        If strSheetLast = "ALL008" And ImpactProduct = True Then
                            strSheetLast = "ALL008IP"
                        End If
                        If strSheetLast = "ALL009" And ImpactProduct = True Then
                            strSheetLast = "ALL009IP"
                        End If
                        ' Overrides everything above with Pine; it uses an exact series-name
                        ' match, unlike the substring test that set UltraSeries.
                        If (strUnitPackage = "Mountain Air Package" Or strUnitPackage = "Improved Energy Package" Or strProductType.Contains("EP") Or strProductType.Contains("XL")) And SourceWindow.SeriesName = "Ultra Series" And strSpecies = "Specify" Then
                            strSheetLast = "Pine"
                        End If
                    ElseIf HeritageSeries = True Then
                        If strProductType <> "Craftsman" And strSashStyle <> "Fiberglass" Then
                            strSheetLast = "ALL008"
                        ElseIf strSashStyle = "Fiberglass" Then
                            strSheetLast = "ALL008-NOPINE"
                        End If
                        If strSheetLast = "ALL008" And ImpactProduct = True Then
                            strSheetLast = "ALL008IP"
                        End If
                    End If

                Else

                    ' Interior door frames are chosen by call height and the jamb depth value; an
                    ' exterior casing part that is not an interior door sets no sheet here and
                    ' gets one at the component-part override below.
                    If InteriorDoor = True Then

                        ' Thresholds are tested from deepest down: at "6-8" a depth of 7.5 gives
                        ' FSP1, 5 gives FSP5, and 5 on a cased opening or any depth up to 4.5625
                        ' gives ALL170.
                        If strCallHeight = "6-8" And TempVariable > 7.25 Then
                            strSheetLast = "FSP1"
                        ElseIf strCallHeight = "6-8" And TempVariable > 4.5625 And Not InteriorCasedOpening Then
                            strSheetLast = "FSP5"
                        ElseIf strCallHeight = "6-8" Then
                            strSheetLast = "ALL170"
                        ElseIf strCallHeight = "7-0" And TempVariable > 7.25 Then
                            strSheetLast = "FSP2"
                        ElseIf strCallHeight = "7-0" Then
                            strSheetLast = "FSP4"
                        ElseIf strCallHeight = "8-0" And TempVariable > 7.25 Then
                            strSheetLast = "PRM"
                        ElseIf strCallHeight = "8-0" Then
                            strSheetLast = "FSP4"
                        End If
                    End If
                End If
                FrameSpecies.Visible = True

                ' Units without a frame of their own, sash and glazing bead component parts, and
                ' Craftsman with "Leave All Pine" frame species hide the frame question while its
                ' answers are still filtered.
                If strUnitUnitType = "Sash Only" Or strUnitUnitType = "Glass Only" Or strUnitUnitType = "Astragal Only" Or ComponentPartsSashComponents = True Or ComponentPartsGlazingBead = True Or (strProductType = "Craftsman" And strFrameSpecies = "Leave All Pine") Then
                    FrameSpecies.Visible = False
                End If

                ' Component-part overrides replace any sheet chosen above; a Viewport exterior
                ' casing part uses Pine.
                If ComponentPartsExtCasing = True And HeritageSeries = True Then
                    strSheetLast = "ALL008"
                    If strProductType = "Viewport" Then
                        strSheetLast = "Pine"
                    End If
                ElseIf ComponentPartsFrameComponents = True And (strComponentPart = "Parting Stop" Or strComponentPart = "Interior Stop" Or strComponentPart = "Sash Retainer Bracket") Then
                    strSheetLast = "ALL008"
                ElseIf ComponentParts = True Then
                    FrameSpecies.Visible = False
                End If

                FrameSpecies.HideAllAnswers()
                ' Same filter as the sash question; interior door answers get help images, with
                ' Alder using the Select Alder image.
                For Each FrameAnswer In FrameSpecies.Answers
                    responseB = CommonConstants.PK_LookupAttribute(SourceWindow, "76", strSheetLast, FrameAnswer.BackendName, "-")
                    If responseB = "True" Then
                        FrameAnswer.Visible = True
                        If InteriorDoor = True Then
                            If FrameAnswer.BackendName = "Oak" Then
                                FrameAnswer.HelpImage = "QA\Milenix\Images\ALL008\Intdoor-Oak.gif"
                            ElseIf FrameAnswer.BackendName = "Alder" Then
                                FrameAnswer.HelpImage = "QA\Milenix\Images\ALL008\Intdoor-SelectAlder.gif"
                            ElseIf FrameAnswer.BackendName = "Cherry" Then
                                FrameAnswer.HelpImage = "QA\Milenix\Images\ALL008\Intdoor-Cherry.gif"
                            ElseIf FrameAnswer.BackendName = "Knotty Alder" Then
                                FrameAnswer.HelpImage = "QA\Milenix\Images\ALL008\Intdoor-KnottyAlder.gif"
                            ElseIf FrameAnswer.BackendName = "Mahogany (African)" Then
                                FrameAnswer.HelpImage = "QA\Milenix\Images\ALL008\Intdoor-Mahogany.gif"
                            ElseIf FrameAnswer.BackendName = "Maple" Then
                                FrameAnswer.HelpImage = "QA\Milenix\Images\ALL008\Intdoor-Maple.gif"
                            End If
                        End If
                    End If
                Next FrameAnswer

            End If
        End If

        If Basic4916JambSpecies IsNot Nothing Then
            ' The basic jamb, blind stop, half head jamb and jamb filler blocks share one gate:
            ' "Specify", a DH product, and a complete unit or loose frame; each adds its own
            ' series or kind test and uses ALL008, or ALL008IP on impact units.
            If strSpecies = "Specify" And DHProduct = True And (strUnitUnitType = "Complete Unit" Or LooseFrame = True) And (HeritageSeries = True Or UltraSeries = True) Then

                strSheetLast = ""
                strSheetLast = "ALL008"
                If strSheetLast = "ALL008" And ImpactProduct = True Then
                    strSheetLast = "ALL008IP"
                End If
                Basic4916JambSpecies.Visible = True
                Basic4916JambSpecies.HideAllAnswers()
                For Each JambAnswer In Basic4916JambSpecies.Answers
                    responseB = CommonConstants.PK_LookupAttribute(SourceWindow, "76", strSheetLast, JambAnswer.BackendName, "-")
                    If responseB = "True" Then
                        JambAnswer.Visible = True
                    End If
                Next JambAnswer
            End If
        End If

        If BlindStopSpecies IsNot Nothing Then
            ' Unlike the jamb question above, the blind stop requires the Heritage flag and does
            ' not accept Ultra.
            If strSpecies = "Specify" And DHProduct = True And (strUnitUnitType = "Complete Unit" Or LooseFrame = True) And HeritageSeries = True Then
                strSheetLast = ""
                strSheetLast = "ALL008"
                If strSheetLast = "ALL008" And ImpactProduct = True Then
                    strSheetLast = "ALL008IP"
                End If
                BlindStopSpecies.Visible = True
                BlindStopSpecies.HideAllAnswers()
                For Each BlindStopAnswer In BlindStopSpecies.Answers
                    responseB = CommonConstants.PK_LookupAttribute(SourceWindow, "76", strSheetLast, BlindStopAnswer.BackendName, "-")
                    If responseB = "True" Then
                        BlindStopAnswer.Visible = True
                    End If
                Next BlindStopAnswer
            End If
        End If

        If InsideHalfHeadJambSpecies IsNot Nothing Then
            ' The half head jamb also excludes studio and transom double or single hung units.
            If strSpecies = "Specify" And DHProduct = True And (DoubleSingleHungStudio = False And DoubleSingleHungTransom = False) And (strUnitUnitType = "Complete Unit" Or LooseFrame = True) And (HeritageSeries = True Or UltraSeries = True) Then

                strSheetLast = ""
                strSheetLast = "ALL008"
                If strSheetLast = "ALL008" And ImpactProduct = True Then
                    strSheetLast = "ALL008IP"
                End If
                InsideHalfHeadJambSpecies.Visible = True
                InsideHalfHeadJambSpecies.HideAllAnswers()
                For Each HalfHeadJambAnswer In InsideHalfHeadJambSpecies.Answers
                    responseB = CommonConstants.PK_LookupAttribute(SourceWindow, "76", strSheetLast, HalfHeadJambAnswer.BackendName, "-")
                    If responseB = "True" Then
                        HalfHeadJambAnswer.Visible = True
                    End If
                Next HalfHeadJambAnswer
            End If
        End If

        If OutsideJambFillerSpecies IsNot Nothing Then

            ' Parsed as a studio unit, or a double or single hung bay whose "Center Picture"
            ' answer is "Yes"; Heritage only.
            If strSpecies = "Specify" And (DoubleSingleHungStudio = True Or (DoubleHungBay = True Or SingleHungBay = True) And strCenterPicture = "Yes") And (strUnitUnitType = "Complete Unit" Or LooseFrame = True) And HeritageSeries = True Then
                strSheetLast = ""
                strSheetLast = "ALL008"
                If strSheetLast = "ALL008" And ImpactProduct = True Then
                    strSheetLast = "ALL008IP"
                End If
                OutsideJambFillerSpecies.Visible = True
                OutsideJambFillerSpecies.HideAllAnswers()
                For Each JambFillerAnswer In OutsideJambFillerSpecies.Answers
                    responseB = CommonConstants.PK_LookupAttribute(SourceWindow, "76", strSheetLast, JambFillerAnswer.BackendName, "-")
                    If responseB = "True" Then
                        JambFillerAnswer.Visible = True
                    End If
                Next JambFillerAnswer
            End If
        End If

        If AstragalSpecies IsNot Nothing Then
            strSheetLast = ""
            ' Only interior doors with an astragal answer other than "No" or blank, or an Astragal
            ' Only unit, filter this question; "AR" or "AL" hinging uses SSP7.
            If InteriorDoor = True And ((strHardwareAccessoriesAstragal <> "No" And strHardwareAccessoriesAstragal <> "") Or strUnitUnitType = "Astragal Only") Then
                If (strHinging = "AR" Or strHinging = "AL") And InteriorDoor = True Then
                    strSheetLast = "SSP7"
                Else
                    strSheetLast = "ALL008-NOPINE"
                End If
                If AstragalSpecies IsNot Nothing Then
                    AstragalSpecies.Visible = True
                    AstragalSpecies.HideAllAnswers()
                    For Each AstragalAnswer In AstragalSpecies.Answers
                        responseB = CommonConstants.PK_LookupAttribute(SourceWindow, "76", strSheetLast, AstragalAnswer.BackendName, "-")
                        If responseB = "True" Then
                            AstragalAnswer.Visible = True
                        End If
                    Next AstragalAnswer
                End If
            End If
        End If

        If StopSpecies IsNot Nothing Then
            strSheetLast = ""
            ' And binds tighter than Or, so any of the stop, operator cover or glazing bead
            ' component-part flags enters on its own; otherwise the unit type, one of the listed
            ' kinds, non-vinyl and "Specify" must all hold, with the bay term read as double hung
            ' bay or single hung, together with "Yes" for center picture.
            If (strUnitUnitType = "Complete Unit" Or strUnitUnitType = "Mull Kit" Or strUnitUnitType = "Frame Only") And (Casement = True Or Awning = True Or CasementAwningPicture = True Or CasementAwningTransom = True Or CasementBay = True Or CasementBow = True Or FrenchCasement = True Or DoubleSingleHungTransom = True Or DoubleSingleHungStudio = True Or (DoubleHungBay = True Or SingleHung = True) And strCenterPicture = "Yes" Or SwingingDoorTransom = True Or SlidingDoorTransom = True) And Vinyl = False And strSpecies = "Specify" Or ComponentPartsStops = True Or ComponentPartsOperatorCovers = True Or ComponentPartsGlazingBead = True Then

                If strProductType <> "Craftsman" Then
                    strSheetLast = "ALL008"
                ElseIf strProductType = "Craftsman" Then
                    strSheetLast = "ALL148"
                End If

                If strSheetLast = "ALL008" And ImpactProduct = True Then
                    strSheetLast = "ALL008IP"
                End If

                If Species IsNot Nothing Then
                    ' Filtering only runs when a sheet was chosen; otherwise the stop answers keep
                    ' their previous visibility.
                    If strSheetLast <> "" Then
                        StopSpecies.Visible = True
                        StopSpecies.HideAllAnswers()
                        For Each StopAnswer In StopSpecies.Answers
                            responseB = CommonConstants.PK_LookupAttribute(SourceWindow, "76", strSheetLast, StopAnswer.BackendName, "-")
                            If responseB = "True" Then
                                StopAnswer.Visible = True
                            End If
                        Next StopAnswer
                    End If
                End If
            End If
        End If

        If ExteriorCasingSpecies IsNot Nothing Then
            strSheetLast = ""
            If (strUnitUnitType = "Complete Unit" Or strUnitUnitType = "Mull Kit" Or strUnitUnitType = "Frame Only") And (Casement = True Or Awning = True Or CasementAwningPicture = True Or CasementAwningTransom = True Or CasementBay = True Or CasementBow = True Or FrenchCasement = True Or ExteriorDoor = True Or SwingingDoorTransom = True Or DHProduct = True) And HeritageSeries = True And strSpecies = "Specify" Then

                ' Skipped when the unit has neither casing nor sill nosing.
                If Not (strExteriorCasingAccessories = "No Casing" And strSillNosing = "No Sill Nosing") Then
                    strSheetLast = "ALL008"
                    If strSheetLast = "ALL008" And ImpactProduct = True Then
                        strSheetLast = "ALL008IP"
                    End If
                    ' An exterior door with "No Casing" clears the sheet, so the check below
                    ' leaves the casing answers untouched even when it has sill nosing.
                    If ExteriorDoor = True And strExteriorCasingAccessories = "No Casing" Then
                        strSheetLast = ""
                    End If
                    If Species IsNot Nothing Then
                        If strSheetLast <> "" Then
                            ExteriorCasingSpecies.Visible = True
                            ExteriorCasingSpecies.HideAllAnswers()
                            For Each CasingAnswer In ExteriorCasingSpecies.Answers
                                responseB = CommonConstants.PK_LookupAttribute(SourceWindow, "76", strSheetLast, CasingAnswer.BackendName, "-")
                                If responseB = "True" Then
                                    CasingAnswer.Visible = True
                                End If
                            Next CasingAnswer
                        End If
                    End If
                End If
            End If
        End If

        If ScreenSpecies IsNot Nothing Then
            ' The screen question is only made visible for swinging or retractable screens on
            ' casements, awnings, French casements or DH products; its answers are not filtered.
            If strSpecies = "Specify" And (strUnitUnitType = "Complete Unit" Or strUnitUnitType = "Mull Kit") _
                And (Casement = True Or Awning = True Or FrenchCasement = True Or DHProduct = True) And (strHardwareAccessoriesScreen = "Swinging Screen" Or strHardwareAccessoriesScreen = "Retractable Screen") Then
                ScreenSpecies.Visible = True
            End If
        End If

        If StopSpecies IsNot Nothing Then
            ' A glazing bead component part hides the stop question shown above and filters the
            ' glazing bead question instead, from ALL008 or from Pine for Viewport; this block
            ' runs only when StopSpecies is present.
            If ComponentPartsGlazingBead = True Then
                StopSpecies.Visible = False
                strSheetFirst = " "
                strSheetLast = "ALL008"
                If strProductType = "Viewport" Then
                    strSheetLast = "Pine"
                End If
                If GlazingBeadSpecies IsNot Nothing Then
                    GlazingBeadSpecies.HideAllAnswers()
                    GlazingBeadSpecies.Visible = True
                    For Each GlazingBeadAnswer In GlazingBeadSpecies.Answers
                        strSheetFirst = CommonConstants.PK_LookupAttribute(SourceWindow, "76", strSheetLast, GlazingBeadAnswer.BackendName, "-")
                        If strSheetFirst = "True" Then
                            GlazingBeadAnswer.Visible = True
                        End If
                    Next GlazingBeadAnswer
                End If

            End If
        End If

        ' From here the Species filter from the start of the method is replaced for some component
        ' parts and PDL kits, with ALL008 for each; the last block that runs sets the final
        ' answers.
        If ComponentPartsSashComponents = True And strComponentPart = "Active Meeting Stile Filler" Then
            strSheetFirst = " "
            strSheetLast = "ALL008"
            If Species IsNot Nothing Then
                Species.HideAllAnswers()
                Species.Visible = True
                For Each StileFillerAnswer In Species.Answers
                    strSheetFirst = CommonConstants.PK_LookupAttribute(SourceWindow, "76", strSheetLast, StileFillerAnswer.BackendName, "-")
                    If strSheetFirst = "True" Then
                        StileFillerAnswer.Visible = True
                    End If
                Next StileFillerAnswer
            End If
        End If

        ' Parsed as a sash component that is an Active Meeting Stile Filler or Panel Astragal, or
        ' any interior PDL kit; a stile filler therefore passes both this test and the one above
        ' and is filtered twice on the same sheet.
        If ComponentPartsSashComponents = True And (strComponentPart = "Active Meeting Stile Filler" Or strComponentPart = "Panel Astragal") Or InsidePDLKit = True Then
            strSheetFirst = " "
            strSheetLast = "ALL008"
            If Species IsNot Nothing Then
                Species.HideAllAnswers()
                Species.Visible = True
                For Each PanelAnswer In Species.Answers
                    strSheetFirst = CommonConstants.PK_LookupAttribute(SourceWindow, "76", strSheetLast, PanelAnswer.BackendName, "-")
                    If strSheetFirst = "True" Then
                        PanelAnswer.Visible = True
                    End If
                Next PanelAnswer
            End If
        End If

        ' A PDL kit component that is also an interior PDL kit has already been filtered on ALL008
        ' by the block above, so this pass gives the same answers.
        If ComponentPartsPDLKit = True And InsidePDLKit = True Then
            strSheetFirst = " "
            strSheetLast = "ALL008"
            If Species IsNot Nothing Then
                Species.HideAllAnswers()
                Species.Visible = True
                For Each PDLKitAnswer In Species.Answers
                    strSheetFirst = CommonConstants.PK_LookupAttribute(SourceWindow, "76", strSheetLast, PDLKitAnswer.BackendName, "-")
                    If strSheetFirst = "True" Then
                        PDLKitAnswer.Visible = True
                    End If
                Next PDLKitAnswer
            End If
        End If

        If Species IsNot Nothing Then
            If SashSpecies IsNot Nothing Then
                If FrameSpecies IsNot Nothing Then
                    ' A Glass Only unit hides all three main species questions, overriding every
                    ' visibility set above, but only when all three questions are present.
                    If strUnitUnitType = "Glass Only" Then
                        Species.Visible = False
                        SashSpecies.Visible = False
                        FrameSpecies.Visible = False
                    End If
                End If
            End If
        End If

        ' Validation comes after every visibility and answer change so each question is checked
        ' against its final filtered state; the sash question is also given the window.
        ValidateCurrentQuestion(Species)
        ValidateCurrentQuestion(FrameSpecies)
        ValidateCurrentQuestion(SashSpecies, SourceWindow)

        ValidateCurrentQuestion(AstragalSpecies)
        ValidateCurrentQuestion(StopSpecies)
        ValidateCurrentQuestion(GlazingBeadSpecies)
        ValidateCurrentQuestion(ExteriorCasingSpecies)
        ValidateCurrentQuestion(Basic4916JambSpecies)
        ValidateCurrentQuestion(BlindStopSpecies)
        ValidateCurrentQuestion(InsideHalfHeadJambSpecies)
        ValidateCurrentQuestion(OutsideJambFillerSpecies)

    End Sub
#End Region
End Class
