' Filters the answers and visibility of Species-Finish-Color questions on a window: sill track
' cover colors for sliding units, the whole tab for a few unit types, and the change species,
' change frame species and saddle material questions. Each Validate method reads current backend
' answers from other question groups through GetQuestionCurrentBackEndValue and the CC_ checks in
' CSSharedFunctions, then changes visibility. Validate_ChangeSpecies turns those answers into one
' lookup key and shows only the answers for which PK_LookupAttribute returns "True", using table
' 116 for species and 129 for saddle material. Later steps in that method overwrite earlier
' visibility, so the order of its blocks decides the result. Each Validate method calls
' ValidateCurrentQuestion after its visibility changes.
Partial Public Class WindowQuestionFiltering_Species_Finish_Color
    Inherits VSAPKLibrary

#Region "Question Validation Procedures"

    ''' <summary>
    ''' Only sliding units with Complete Unit, Mull Kit or Frame Only get their answers reset. For
    ''' any other unit, visibility is left as it was, but the question is still validated.
    ''' </summary>
    Private Sub Validate_SillTrackCover(ByVal SourceWindow As Window, ByVal SillTrackCover As Question)
        ' A missing question ends the method before any reads, so nothing is validated.
        If SillTrackCover Is Nothing Then Exit Sub
        Dim USUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim ISFinish As String
        ' Any one of the four sliding checks qualifies the unit. For example, a triple sliding
        ' Mull Kit passes, while a sliding unit of type Screen Only does not.
        Dim CC_IsSingleSliding As Boolean = CSSharedFunctions.CC_IsSingleSliding(SourceWindow)
        Dim CC_IsDoubleSliding As Boolean = CSSharedFunctions.CC_IsDoubleSliding(SourceWindow)
        Dim CC_IsTripleSliding As Boolean = CSSharedFunctions.CC_IsTripleSliding(SourceWindow)
        Dim CC_IsQuadSliding As Boolean = CSSharedFunctions.CC_IsQuadSliding(SourceWindow)

        If (CC_IsSingleSliding Or CC_IsDoubleSliding Or CC_IsTripleSliding Or CC_IsQuadSliding) And (USUnitType = "Complete Unit" Or USUnitType = "Mull Kit" Or USUnitType = "Frame Only") Then

            ' The Interior Frame Finish is read only for qualifying sliding units.
            ISFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Finish", True)
            SillTrackCover.Visible = True
            ' After hiding all answers, only Black and White are shown again.
            SillTrackCover.HideAllAnswers()
            ' Visible is set again after HideAllAnswers, so the question ends up shown whatever
            ' HideAllAnswers does to it.
            SillTrackCover.Visible = True
            SillTrackCover.Answers.SetVisible(True, "Black")
            SillTrackCover.Answers.SetVisible(True, "White")
            ' This answer is hidden by name as well, so no qualifying sliding unit is offered it
            ' here.
            SillTrackCover.Answers.SetVisible(False, "Painted to Match Frame Interior")

        End If

        ' Runs for every unit that reached this point, qualifying or not, after all visibility
        ' changes.
        ValidateCurrentQuestion(SillTrackCover)
    End Sub

    Private Sub ValidateSpecies_Finish_Color_Tab(ByVal SourceWindow As Window)
        ' Looks up the group by name. Every question in it is affected by the hide below.
        Dim Questions As QuestionGroup = SourceWindow.QuestionGroups("Species-Finish-Color")
        Dim USUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim Model As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)

        ' Jambliner Only keeps the tab when the model contains "Sterling". This method never shows
        ' the tab again once it has been hidden.
        If (USUnitType = "Jambliner Only" And Not Model.Contains("Sterling")) Or USUnitType = "Head / Sill Track Only" Then
            ' HideAllQuestions acts on the whole group. Whether the visibility set by the
            ' per-question Validate methods survives depends on whether they run before or after
            ' this call.
            Questions.HideAllQuestions()
        End If

    End Sub

    ''' <summary>
    ''' Exits at once when ChangeSpecies is missing, leaving ChangeFrameSpecies and SaddleMaterial
    ''' unchanged.
    ''' </summary>
    Private Sub Validate_ChangeSpecies(ByVal SourceWindow As AWindow, ByRef ChangeSpecies As Question, ByRef ChangeFrameSpecies As Question, ByRef SaddleMaterial As Question)
        If ChangeSpecies Is Nothing Then Exit Sub

        Dim CC_IsUserOnDevServer, CC_IsUltra, CC_IsVinyl, CC_IsClassic, CC_IsComponentParts, CC_IsHeritage, CC_IsInteriorDoor, CC_IsForgent, CC_IsInternal, CC_IsNewKDoorPanels, CC_IsFoldingDoorOrWindow, CC_IsFSCExteriorDoor, CC_IsExteriorDoor As Boolean
        Dim CC_IsFSCSwingingDoorTransom, CC_IsFSCSlidingDoor, CC_IsFSCSlidingDoorTransom, CC_IsSwingingDoorTransom, CC_IsDHProduct, CC_IsVivante, CC_IsVistaLuxe, CC_IsVistaLuxeWoodCore, CC_IsVistaLuxeCasementAwningDirectSet As Boolean
        Dim CC_IsComponentPartsExtCasing, CC_IsComponentPartsExtensionJambs, CC_IsComponentPartsGlazingBead, CC_IsComponentPartsFrameComponents, CC_IsComponentPartsSashComponents, CC_IsInteriorPDLKit, CC_IsSashKit, CC_IsCasement, CC_IsAwning, CC_HasCasingJambs As Boolean
        ' This panel-insert flag decides both the early exit below and the first branch of the key
        ' selection.
        Dim Parts As Boolean = CSSharedFunctions.CC_IsStandAloneComponentPartsPanelInsert(SourceWindow)

        ' A Parts series without a stand-alone panel insert exits early. Frame species and saddle
        ' material are then not validated by this call.
        If SourceWindow.SeriesName = "Parts" AndAlso Not Parts Then
            ' The question is hidden and its answer still validated before the early exit.
            ChangeSpecies.Visible = False
            ValidateCurrentQuestion(ChangeSpecies)
            Exit Sub
        End If

        Dim BEList, UnitType, InteriorSpeciesAnswers As String
        Dim InteriorMostlyVisible As String
        Dim GrilleApp, UnitPackage As String
        Dim CurrentProfile, CCPackageType, CurrentZALDETIA_FinishOptions, UnitSashMaterial, CurrentHingeStyle, CurrentPanelType, CurrentPanelGrain, CurrentPanelGlass, CurrentInsertMaterial, SashPlough As String
        Dim WindowBEList As New List(Of String)
        ' An empty key skips every answer filter below.
        InteriorSpeciesAnswers = ""
        InteriorMostlyVisible = ""
        ' These flags are set False here, so only the checks below can make them True.
        CC_IsSashKit = False
        CC_IsCasement = False
        CC_IsAwning = False
        CC_IsComponentPartsExtCasing = False
        CC_HasCasingJambs = False
        CC_IsComponentPartsExtensionJambs = False
        CC_IsComponentPartsGlazingBead = False
        CC_IsComponentPartsFrameComponents = False
        CC_IsComponentPartsSashComponents = False
        CC_IsComponentParts = False
        CC_IsInteriorPDLKit = False
        ' CurrentProfile holds the Model answer and is compared with profiles such as Craftsman,
        ' Viewport and Old World Classic.
        CurrentProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        ' Holds the Unit Type answer, which is compared with Astragal Only, Glass Only, Screen
        ' Only and the other unit types below.
        CurrentZALDETIA_FinishOptions = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        ' BEList is one Performance answer string, so Contains tests substrings such as "Impact"
        ' within that value.
        BEList = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True)
        SashPlough = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Sash Plough", True)
        UnitSashMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
        CurrentPanelType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Type", True)
        CurrentPanelGrain = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Grain", True)
        CurrentPanelGlass = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel With Glass", True)
        CurrentInsertMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Panel Insert Material", True)
        GrilleApp = CSSharedFunctions.GetGrilleAppBackEndValue(SourceWindow)  '#2363 changes added
        UnitPackage = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Package", True)
        CurrentHingeStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)
        ' Holds the FSC Unit answer. "Yes" triggers the CS9 or CS10 override after the key
        ' selection.
        UnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "FSC Unit", True)
        ' Casing Stops is read from the parent wrapping, not from this window.
        CCPackageType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Casing Stops", True)
        CC_IsUserOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
        CC_IsVivante = CSSharedFunctions.CC_IsVivante(SourceWindow)
        CC_IsUltra = CSSharedFunctions.CC_IsUltra(SourceWindow)
        CC_IsVinyl = CSSharedFunctions.CC_IsVinyl(SourceWindow)
        CC_IsClassic = CSSharedFunctions.CC_IsClassic(SourceWindow)
        CC_IsHeritage = CSSharedFunctions.CC_IsHeritage(SourceWindow)
        CC_IsVistaLuxe = CSSharedFunctions.CC_IsVistaLuxe(SourceWindow)
        CC_IsVistaLuxeWoodCore = CSSharedFunctions.CC_IsVistaLuxeWoodCore(SourceWindow)
        CC_IsVistaLuxeCasementAwningDirectSet = CSSharedFunctions.CC_IsVistaLuxeCasementAwningDirectSet(SourceWindow)
        CC_IsInteriorDoor = CSSharedFunctions.CC_IsInteriorDoor(SourceWindow)
        CC_IsForgent = CSSharedFunctions.CC_IsForgent(SourceWindow)
        CC_IsInternal = CSSharedFunctions.CC_IsInternal(SourceWindow)
        CC_IsNewKDoorPanels = CSSharedFunctions.CC_IsNewKDoorPanels(SourceWindow)
        CC_IsFoldingDoorOrWindow = CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)
        CC_IsFSCExteriorDoor = CSSharedFunctions.CC_IsFSCExteriorDoor(SourceWindow)
        CC_IsFSCSwingingDoorTransom = CSSharedFunctions.CC_IsFSCSwingingDoorTransom(SourceWindow)
        CC_IsFSCSlidingDoor = CSSharedFunctions.CC_IsFSCSlidingDoor(SourceWindow)
        CC_IsFSCSlidingDoorTransom = CSSharedFunctions.CC_IsFSCSlidingDoorTransom(SourceWindow)
        CC_IsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
        CC_IsSwingingDoorTransom = CSSharedFunctions.CC_IsSwingingDoorTransom(SourceWindow)
        CC_IsDHProduct = CSSharedFunctions.CC_IsDHProduct(SourceWindow)

        'BEGIN ChangeInteriorAnswer

        If CSSharedFunctions.CC_IsSashKit(SourceWindow) Then
            CC_IsSashKit = True
        ElseIf CSSharedFunctions.CC_IsCasement(SourceWindow) Then
            CC_IsCasement = True
        ElseIf CSSharedFunctions.CC_IsAwning(SourceWindow) Then
            CC_IsAwning = True
        End If

        ' Unlike the chain above, each of these component checks is recorded on its own, so
        ' several can be True at once.
        If CSSharedFunctions.CC_IsComponentPartsExtCasing(SourceWindow) Then
            CC_IsComponentPartsExtCasing = True
        End If

        If CSSharedFunctions.CC_IsComponentPartsIntCasing(SourceWindow) Then
            CC_HasCasingJambs = True
        End If

        If CSSharedFunctions.CC_IsComponentPartsExtensionJambs(SourceWindow) Then
            CC_IsComponentPartsExtensionJambs = True
        End If

        If CSSharedFunctions.CC_IsComponentPartsGlazingBead(SourceWindow) Then
            CC_IsComponentPartsGlazingBead = True
        End If

        If CSSharedFunctions.CC_IsComponentPartsFrameComponents(SourceWindow) Then
            CC_IsComponentPartsFrameComponents = True
        End If

        If CSSharedFunctions.CC_IsComponentPartsSashComponents(SourceWindow) Then
            CC_IsComponentPartsSashComponents = True
        End If

        If CSSharedFunctions.CC_IsComponentParts(SourceWindow) Then
            CC_IsComponentParts = True
        End If

        If CSSharedFunctions.CC_IsInteriorPDLKit(SourceWindow) Then
            CC_IsInteriorPDLKit = True
        End If


        Dim CasingStopInterior As Boolean = False
        ' A Forgent unit whose Casing Stops answer on the parent wrapping is neither None nor
        ' empty counts as having an interior casing stop.
        If CC_IsForgent And Not CCPackageType = "None" And Not CCPackageType = "" Then CasingStopInterior = True
        ' The first matching branch sets the key for lookup table 116. An empty key means the
        ' answers are left unfiltered.
        If Parts Then
            ' A panel insert gets CS2 or CS1 by material.
            If CurrentInsertMaterial = "Metal Exterior/Wood Interior" Then
                InteriorSpeciesAnswers = "CS2"
            ElseIf CurrentInsertMaterial = "Wood Exterior/Interior" Then
                InteriorSpeciesAnswers = "CS1"
            Else
                ' Panel inserts of any other material hide the question, and the key stays empty.
                ChangeSpecies.Visible = False
            End If
        ElseIf CC_IsUltra And (CC_IsFSCExteriorDoor Or CC_IsFSCSlidingDoor Or CC_IsFSCSwingingDoorTransom Or CC_IsFSCSlidingDoorTransom) Or (CC_IsForgent And (CurrentProfile.Contains("Wood") Or CasingStopInterior) Or CurrentProfile.Contains("Wood")) Then
            InteriorSpeciesAnswers = "PINE"

        ElseIf CC_IsVivante Then
            ' Vivante gets AR1 only when the PINE condition above did not match.
            InteriorSpeciesAnswers = "AR1"
        ElseIf (CC_IsComponentPartsExtCasing And CC_IsHeritage) Or (CC_HasCasingJambs And Not CC_IsVinyl) Or CC_IsComponentPartsExtensionJambs Or (CC_IsComponentPartsGlazingBead And Not CC_IsVinyl) Or ((CC_IsComponentPartsFrameComponents Or CC_IsComponentPartsSashComponents Or CC_IsInteriorPDLKit) And Not CC_IsVinyl) Then
            InteriorSpeciesAnswers = "CS8"
        ElseIf (CC_IsInteriorDoor Or CC_IsVinyl) Then
            ' The "Specify" key is filtered through table 116 like the others, but the check
            ' further down then hides the question.
            InteriorSpeciesAnswers = "Specify"
        ElseIf CC_IsClassic And SashPlough = "No Sash Plough" Then
            InteriorSpeciesAnswers = "CS2"
        ElseIf CC_IsClassic And SashPlough = "Both Sash Plough" Then
            InteriorSpeciesAnswers = "CS2"
        ElseIf UnitSashMaterial = "Fiberglass" And CC_IsHeritage Then
            InteriorSpeciesAnswers = "CS1"
        ElseIf UnitSashMaterial = "Fiberglass" And CC_IsUltra Then
            InteriorSpeciesAnswers = "CS2"
        ElseIf CC_IsSashKit And CC_IsClassic Then
            InteriorSpeciesAnswers = "PINE"
        ElseIf CC_IsSashKit Then
            InteriorSpeciesAnswers = "CS6"
        ElseIf CC_IsHeritage And Not (CurrentProfile = "Craftsman" Or CurrentProfile = "Viewport") And Not BEList.Contains("Energy Performance") Then
            InteriorSpeciesAnswers = "CS1"
        ElseIf CC_IsHeritage And (BEList.Contains("Impact") Or BEList.Contains("Hurricane Zone")) Or BEList.Contains("Energy Performance") Or CurrentProfile = "Old World Classic" Or (CC_IsUltra And Not CurrentProfile = "Craftsman" And Not CC_IsComponentParts) Or (CC_IsClassic And Not CurrentProfile = "Viewport") Then
            InteriorSpeciesAnswers = "CS2"
        ElseIf CC_IsHeritage And CurrentProfile = "Craftsman" Then
            InteriorSpeciesAnswers = "CS1"
        ElseIf CC_IsUltra And CurrentProfile = "Craftsman" Then
            InteriorSpeciesAnswers = "CS2"
        ElseIf CurrentProfile = "Viewport" Then
            InteriorSpeciesAnswers = "CS5"
        ElseIf CC_IsVistaLuxe And (CC_IsFoldingDoorOrWindow Or CC_IsVistaLuxeWoodCore Or (CC_IsCasement Or CC_IsAwning) And CurrentHingeStyle = "S" And Not CC_IsVistaLuxeCasementAwningDirectSet) Then
            InteriorSpeciesAnswers = "CS2"
        ElseIf CC_IsVistaLuxe And Not CC_IsVistaLuxeWoodCore Then
            InteriorSpeciesAnswers = "CS7"
        ElseIf CC_IsComponentParts Then
            InteriorSpeciesAnswers = "CS8"
        End If

        ' An FSC unit overrides every key chosen above, including the Parts case that hid the
        ' question. Here the key becomes CS10, but the question stays hidden.
        If UnitType = "Yes" Then
            ' This reads as Heritage Or Vivante Or (Parts And Wood Exterior/Interior). Every other
            ' FSC unit gets CS10.
            If CC_IsHeritage Or CC_IsVivante Or Parts And CurrentInsertMaterial = "Wood Exterior/Interior" Then
                InteriorSpeciesAnswers = "CS9"
            Else
                InteriorSpeciesAnswers = "CS10"
            End If

        End If

        ' An answer is shown only when table 116 returns exactly "True" for this key and its
        ' backend name. Any other result leaves it hidden.
        If Not InteriorSpeciesAnswers = "" And Not ChangeSpecies Is Nothing Then
            ChangeSpecies.HideAllAnswers()
            For Each AnswerStop As Answer In ChangeSpecies.Answers
                ' The lookup is made once for each answer, keyed by the chosen key and the
                ' answer's backend name.
                InteriorMostlyVisible = CommonConstants.PK_LookupAttribute(SourceWindow, "116", InteriorSpeciesAnswers, AnswerStop.BackendName)
                If InteriorMostlyVisible = "True" Then AnswerStop.Visible = True
            Next
        End If

        'working with Unitpackage from PP as they have MAP Energy package for New K casement window Eg: ET1Aspire
        If UnitPackage = "Mountain Air Package" Or UnitPackage = "Improved Energy Package" Then
            ' This is guarded because the answer may not exist on this question.
            If Not ChangeSpecies.Answers("Visible and Non Visible") Is Nothing Then
                ' Runs after the table loop, so this answer stays hidden even when table 116
                ' returned "True" for it.
                ChangeSpecies.Answers("Visible and Non Visible").Visible = False
                ' On Ultra, a current answer that was just hidden is moved to Visible Interior, so
                ' the selection stays on a shown answer.
                If CC_IsUltra AndAlso ChangeSpecies.CurrentAnswer Is ChangeSpecies.Answers("Visible and Non Visible") AndAlso Not ChangeSpecies.Answers("Visible Interior") Is Nothing Then
                    ' Both answers must exist for the move, and it happens only on Ultra.
                    ChangeSpecies.CurrentAnswer = ChangeSpecies.Answers("Visible Interior")
                End If
            End If
        End If

        'Removing Visible and non visible interior option for DP interior door if astragal is not selected Eg: IP1IDP2
        If (CurrentProfile = "Garden-Aire" Or CurrentProfile = "Complementary Forgent - Wood" And CC_IsFSCSlidingDoor) And CurrentZALDETIA_FinishOptions = "Astragal Only" Then
            ' Precedence reads as Garden-Aire Or (Complementary Forgent - Wood And FSC sliding
            ' door). Either case also needs Astragal Only.
            If Not ChangeSpecies.Answers("Visible and Non Visible") Is Nothing Then ChangeSpecies.Answers("Visible and Non Visible").Visible = False
        End If

        ' These backend names are passed to ValidateInternalAnswers at the end.
        If CC_IsClassic Then WindowBEList.Add("Visible and Non Visible")
        If CC_IsVivante Then WindowBEList.Add("Visible Interior and Exterior")
        ' Specify is hidden for CS1, CS2 and CS8 unless the profile is crank-out, push-out, a
        ' swinging transom or an exterior door on Ultra, Heritage or Classic.
        If InteriorSpeciesAnswers = "CS2" Or InteriorSpeciesAnswers = "CS1" Or InteriorSpeciesAnswers = "CS8" Then
            ' For example, an Ultra "Crank Out" profile keeps Specify, while a vinyl "Crank Out"
            ' profile hides it because the series group fails.
            If Not ((CurrentProfile.Contains("Crank Out") Or CurrentProfile.Contains("Push Out") Or CurrentProfile = "Match Traditional Profile" And CC_IsSwingingDoorTransom Or CC_IsExteriorDoor And (CurrentProfile = "Heritage" Or CurrentProfile = "Ultra")) And (CC_IsUltra Or CC_IsHeritage Or CC_IsClassic)) Then
                ChangeSpecies.Answers.SetVisible(False, "Specify")
            End If
            ' Runs after the hide above and after the table loop, so DH Sterling or Traditional
            ' units on Ultra or Heritage show Specify whatever table 116 returned.
            If CC_IsDHProduct And (CurrentProfile.Contains("Sterling") Or CurrentProfile.Contains("Traditional")) And (CC_IsUltra Or CC_IsHeritage) Then ChangeSpecies.Answers.SetVisible(True, "Specify")
        End If

        ' And binds tighter than Or, so a "Specify" key hides the question even for Astragal Only.
        ' The Astragal Only exception applies only to the Craftsman, fiberglass and steel case on
        ' Ultra or Heritage.
        If InteriorSpeciesAnswers = "Specify" Or ((CurrentProfile = "Craftsman" Or UnitSashMaterial = "Fiberglass" Or UnitSashMaterial.Contains("Steel")) And (CC_IsUltra Or CC_IsHeritage)) And Not CurrentZALDETIA_FinishOptions = "Astragal Only" Then
            ChangeSpecies.Visible = False
        End If

        ' The inner test reads as (Fiberglass And (Ultra Or Heritage)) Or Craftsman, so a
        ' Craftsman profile on any series qualifies for one of these unit types.
        If (CurrentZALDETIA_FinishOptions = "Complete Unit" Or CurrentZALDETIA_FinishOptions = "Mull Kit" Or CurrentZALDETIA_FinishOptions = "Frame Only") AndAlso (UnitSashMaterial = "Fiberglass" And (CC_IsUltra Or CC_IsHeritage) Or CurrentProfile = "Craftsman") Then
            ChangeFrameSpecies.Visible = True
        End If

        ' Uses the same key and table 116 as ChangeSpecies, so both species questions offer
        ' matching answers.
        If Not InteriorSpeciesAnswers = "" And Not ChangeFrameSpecies Is Nothing Then
            ChangeFrameSpecies.HideAllAnswers()
            For Each AnswerStop As Answer In ChangeFrameSpecies.Answers
                InteriorMostlyVisible = CommonConstants.PK_LookupAttribute(SourceWindow, "116", InteriorSpeciesAnswers, AnswerStop.BackendName)
                If InteriorMostlyVisible = "True" Then AnswerStop.Visible = True
            Next
        End If

        ' A "Visible and Non Visible" selection is replaced here only when Visible Interior
        ' exists. Otherwise the current answer is kept.
        If CC_IsVistaLuxe And Not CC_IsVistaLuxeWoodCore And Not ((CC_IsAwning Or CC_IsCasement) And CurrentHingeStyle = "S") Then
            If Not ChangeSpecies.CurrentAnswer Is Nothing Then
                If ChangeSpecies.CurrentAnswerBackendName = "Visible and Non Visible" AndAlso Not ChangeSpecies.Answers("Visible Interior") Is Nothing Then
                    ChangeSpecies.CurrentAnswer = ChangeSpecies.Answers("Visible Interior")
                End If
            End If
        End If

        ' Handles direct-set casement and awning units, which the block above skips when their
        ' hinge style is "S".
        If CC_IsVistaLuxeCasementAwningDirectSet Then  '#3733
            If Not ChangeSpecies.CurrentAnswer Is Nothing Then
                If ChangeSpecies.CurrentAnswerBackendName = "Visible and Non Visible" AndAlso Not ChangeSpecies.Answers("Visible Interior") Is Nothing Then
                    ChangeSpecies.CurrentAnswer = ChangeSpecies.Answers("Visible Interior")
                End If
            End If
        End If

        'Change species saddle Material
        If UnitSashMaterial = "Fiberglass" And IsSaddleOptionNeeded(SourceWindow) Then
            ' For units other than new K door panels, the four branches cover every mix of PDL and
            ' Glass Only, so a saddle key is always set. The key reuses InteriorSpeciesAnswers
            ' after both species loops have run.
            If Not CC_IsNewKDoorPanels Then
                If GrilleApp = "Performance Divided Lites" And Not CurrentZALDETIA_FinishOptions = "Glass Only" Then
                    InteriorSpeciesAnswers = "PDL"
                ElseIf Not GrilleApp = "Performance Divided Lites" And Not CurrentZALDETIA_FinishOptions = "Glass Only" Then
                    InteriorSpeciesAnswers = "ALL"
                ElseIf GrilleApp = "Performance Divided Lites" And CurrentZALDETIA_FinishOptions = "Glass Only" Then
                    InteriorSpeciesAnswers = "PDL-GLASS"
                ElseIf Not GrilleApp = "Performance Divided Lites" And CurrentZALDETIA_FinishOptions = "Glass Only" Then
                    InteriorSpeciesAnswers = "ALL-GLASS"
                End If
            Else
                ' For new K door panels, these tests are separate Ifs, so the last match wins. For
                ' example, PDL with Deluxe panels gives WOOD, then PLASTIC, and Glass Only always
                ' ends as NONE.
                If GrilleApp = "Performance Divided Lites" And Not CurrentZALDETIA_FinishOptions = "Glass Only" Then
                    InteriorSpeciesAnswers = "WOOD"
                End If
                If Not GrilleApp = "Performance Divided Lites" And Not CurrentZALDETIA_FinishOptions = "Glass Only" Then
                    InteriorSpeciesAnswers = "ALL"
                End If
                If CurrentPanelType = "Deluxe" Or CurrentPanelType = "Rustic" Or CurrentPanelGlass = "Venting Glass" Or CurrentPanelGlass = "Glass With Blinds" Then
                    InteriorSpeciesAnswers = "PLASTIC"
                ElseIf CurrentPanelGrain = "Smooth" And Not GrilleApp = "Performance Divided Lites" And Not CurrentZALDETIA_FinishOptions = "Glass Only" Then
                    InteriorSpeciesAnswers = "ALL"
                ElseIf CurrentPanelGrain = "Oak" And Not GrilleApp = "Performance Divided Lites" And Not CurrentZALDETIA_FinishOptions = "Glass Only" Then
                    InteriorSpeciesAnswers = "ALL"
                End If
                If CurrentZALDETIA_FinishOptions = "Glass Only" Then
                    InteriorSpeciesAnswers = "NONE"
                End If
            End If
            SaddleMaterial.Visible = True

            'for CGI MY Q SaddleMaterial default answer change #2516
            If CSSharedFunctions.CC_IsCGImyQ(SourceWindow) Then
                ' Pine is set before the table 129 filter, and the ValidateCurrentQuestion call at
                ' the end then checks it against the filtered answers.
                SaddleMaterial.SetCurrentAnswer("Pine")
                SaddleMaterial.AnsweredBy = AnsweredBy.BackEnd
            End If

            ' Both key paths above always leave a non-empty key, so the filter runs whenever
            ' SaddleMaterial exists.
            If Not InteriorSpeciesAnswers = "" And Not SaddleMaterial Is Nothing Then
                SaddleMaterial.HideAllAnswers()
                For Each AnswerSaddleMaterial As Answer In SaddleMaterial.Answers
                    ' Saddle answers are shown only when table 129 returns exactly "True" for this
                    ' key and backend name.
                    InteriorMostlyVisible = CommonConstants.PK_LookupAttribute(SourceWindow, "129", InteriorSpeciesAnswers, AnswerSaddleMaterial.BackendName)
                    If InteriorMostlyVisible = "True" Then AnswerSaddleMaterial.Visible = True
                Next
            End If
        End If

        ' This late hide overrides every earlier Visible = True for these unit types, component
        ' parts and other shapes.
        If CurrentZALDETIA_FinishOptions = "Screen Only" Or CurrentZALDETIA_FinishOptions = "Combination Only" Or CurrentZALDETIA_FinishOptions = "Glass Only" Or CC_IsComponentParts Or CSSharedFunctions.CC_IsOtherShape(SourceWindow) Or CurrentZALDETIA_FinishOptions = "Jambliner Only" Then
            ' ChangeFrameSpecies is checked for Nothing before it is hidden.
            ChangeSpecies.Visible = False
            If Not ChangeFrameSpecies Is Nothing Then ChangeFrameSpecies.Visible = False
        End If

        ' Runs after the late hide, so a Forgent Glastra/Wood glazing bead shows the question
        ' again even though it is a component part.
        If CC_IsForgent And CurrentProfile.Contains("Glastra/Wood") Then
            If CC_IsComponentPartsGlazingBead Then
                ChangeSpecies.Visible = True
            End If
        End If

        ' Validation runs last, after every visibility change above.
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, ChangeSpecies, WindowBEList)
        ValidateCurrentQuestion(ChangeSpecies)
        ' ChangeFrameSpecies and SaddleMaterial are validated here even when the main question was
        ' hidden.
        ValidateCurrentQuestion(ChangeFrameSpecies)
        ValidateCurrentQuestion(SaddleMaterial, SourceWindow)

    End Sub

#End Region

End Class
