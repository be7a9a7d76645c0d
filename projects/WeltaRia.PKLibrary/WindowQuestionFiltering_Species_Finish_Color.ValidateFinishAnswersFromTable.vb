' Sets which Species-Finish-Color questions and answers a window offers. Each routine reads
' current backend values of other questions (Unit Type, Model, finishes, species) and the CC_
' predicates, changes the visibility of a question and its answers, and most then call
' ValidateCurrentQuestion so stored answers match the new visibility. No state lives in fields;
' the routines share state through answers stored on the window. FilterFSCMixedCredit and the
' list-price step of FilterFSCUnit read the stored "FSC Unit" answer, and
' FilterNoWoodTreatmentQuestions reads "Wood Treatment", so their results depend on whether those
' answers are already settled when they run.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Imports ZALDETIA.BusinessLogic.Common
Imports ZALDETIA.BusinessLogic.Interface.BuildingBlocks.Common.PartCalculation.MultiPart.PartSets
Imports ZALDETIA.BusinessLogic.Interface.BuildingBlocks.Materials
Imports ZALDETIA.BusinessLogic.Interface.Pricing
Imports ZALDETIA.BusinessLogic.Interface.Pricing.Surcharges
Imports ZALDETIA.BusinessLogic.Interface.Pricing.Surcharges.Modifiers
Imports TormeVex
Imports ZALDETIA.BusinessLogic.Interface.Core.Enterprise.OC
Imports ZALDETIA.BusinessLogic.Interface.MBRs.PartCalculation.SinglePart.Refactored
Imports ZALDETIA.BusinessLogic.Interface.MBRs.Common.SinglePart
Imports ZALDETIA.BusinessLogic.Interface.Pricing.Interfaces
Imports ZALDETIA.BusinessLogic.Interface.Pricing.PriceApplicables.Refactored

Partial Public Class WindowQuestionFiltering_Species_Finish_Color
	Inherits VSAPKLibrary

    ''' <summary>
    ''' Works as a whitelist. Every answer is hidden, then each answer comes back only when
    ''' PK_LookupAttribute returns exactly "True" for table "147", the given group and that answer's
    ''' backend name. The question's own Visible flag is never touched, and nothing is validated
    ''' here, so a selected answer that is now hidden stays selected unless the caller validates.
    ''' </summary>
    Private Sub ValidateFinishAnswersFromTable(ByVal SourceWindow As WeltaRia.AWindow, ByVal strTempGroup As String, ByRef TempFinish As WeltaRia.Question)

        ' A missing question is ignored and nothing changes.
        If TempFinish Is Nothing Then Exit Sub

        Dim strAttribute As String = ""

        ' Hiding first is needed for the whitelist. With three answers and only one lookup
        ' returning "True", exactly one answer is visible afterwards.
        TempFinish.HideAllAnswers()
        For Each CheckAnswer As Answer In TempFinish.Answers
            strAttribute = CommonConstants.PK_LookupAttribute(SourceWindow, "147", strTempGroup, CheckAnswer.BackendName, "-")
            If strAttribute = "True" Then
                CheckAnswer.Visible = True
            End If
        Next

    End Sub

    ''' <summary>
    ''' Shows the balance cover only when CC_IsLatitude holds together with a double- or single-hung
    ''' type, and Unit Type is Complete Unit, Mull Kit or Frame Only. Bay variants count only when
    ''' CC_IsStudioOfDHSHBay is False. Inside that case, a row key for lookup table "210" picks the
    ''' answers to offer. Nothing here shows it otherwise, the unit types at the end force it
    ''' hidden, and ValidateCurrentQuestion always runs last.
    ''' </summary>
    Private Sub Filter_BalanceCoverQuestion(ByVal Sourcewindow As WeltaRia.Window, ByRef BalanceCover As Question)

        If BalanceCover Is Nothing Then Exit Sub
        Dim boolDoubleHung As Boolean = False
        Dim boolIsDoubleHungBay As Boolean = False
        Dim boolIsSingleHungBay As Boolean = False
        Dim boolIsSingleHung As Boolean = False
        Dim strFrameSpecies As String = ""
        Dim strUnitType As String = ""
        Dim strAttribute As String = ""

        Dim strSpecies_Finish_ColorFinish As String = ""

        Dim boolIsLatitude As Boolean = False
        Dim boolIsStudioOfDHSHBay As Boolean = False

        ' All six predicates are evaluated up front, whether or not the condition below needs
        ' them.
        boolIsLatitude = CC_IsLatitude(Sourcewindow)
        boolDoubleHung = CC_IsDoubleHung(Sourcewindow)
        boolIsSingleHung = CC_IsSingleHung(Sourcewindow)
        boolIsDoubleHungBay = CC_IsDoubleHungBay(Sourcewindow)
        boolIsSingleHungBay = CC_IsSingleHungBay(Sourcewindow)
        boolIsStudioOfDHSHBay = CC_IsStudioOfDHSHBay(Sourcewindow)

        strUnitType = GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Unit Type", True, "")
        strSpecies_Finish_ColorFinish = GetQuestionCurrentBackEndValue(Sourcewindow, "Species-Finish-Color", "Interior Finish", True, "")

        ' VB And/Or do not short-circuit, so every term is evaluated. Example: Latitude true, only
        ' the double-hung-bay flag true, studio flag true, Unit Type "Complete Unit". The bay term
        ' is False, the whole test fails, and this block leaves visibility as it was.
        If (boolIsLatitude = True And (boolDoubleHung = True Or boolIsSingleHung = True Or ((boolIsDoubleHungBay = True Or boolIsSingleHungBay = True) And boolIsStudioOfDHSHBay = False))) And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Frame Only") Then
            BalanceCover.Visible = True
            ' Order matters. A double-hung or double-hung bay unit with interior finish "Interior
            ' Laminate" gets "BC3", the same unit with any other finish gets "BC1", and
            ' single-hung units always get "BC1". The outer test already guarantees one of the
            ' four hung flags, so one branch always assigns a key.
            If boolIsLatitude = True And (boolDoubleHung = True Or boolIsDoubleHungBay = True) And strSpecies_Finish_ColorFinish = "Interior Laminate" Then
                strFrameSpecies = "BC3"
            ElseIf boolIsLatitude = True And (boolDoubleHung = True Or boolIsDoubleHungBay = True) Then
                strFrameSpecies = "BC1"
            ElseIf boolIsLatitude = True And (boolIsSingleHung = True Or boolIsSingleHungBay = True) Then
                strFrameSpecies = "BC1"
            End If

            If strFrameSpecies <> "" And Not BalanceCover Is Nothing Then
                ' Hiding first means only answers marked "True" in table "210" for the chosen key
                ' stay offered.
                BalanceCover.HideAllAnswers()
                For Each CheckAnswer As Answer In BalanceCover.Answers
                    strAttribute = CommonConstants.PK_LookupAttribute(Sourcewindow, "210", strFrameSpecies, CheckAnswer.BackendName, "-")
                    If strAttribute = "True" Then
                        CheckAnswer.Visible = True
                    End If
                Next
            End If
        End If


        ' Runs whether or not the block above ran. These six unit types never pass the unit type
        ' test above, so this only overrides a visibility set before this method was called.
        If Not (BalanceCover Is Nothing) Then
            If strUnitType = "Sash Only" Or strUnitType = "Glass Only" Or strUnitType = "Screen Only" Or strUnitType = "Grille Only" Or strUnitType = "Combination Only" Or strUnitType = "Parts Only" Then
                BalanceCover.Visible = False
            End If
        End If
        ''NOTE, Why we need to validate something here?''
        ValidateCurrentQuestion(BalanceCover, Nothing)

    End Sub
    ''' <summary>
    ''' Offers the FSC Unit answers by unit type and product flags, and fills two lists for
    ''' ValidateInternalAnswers. Under the translate check it may replace a stored "Yes" with an FSC
    ''' answer. It then validates and shows the list price when the resulting answer contains "FSC".
    ''' Vinyl, interior door and classic windows skip the visibility step entirely.
    ''' </summary>
    Private Sub FilterFSCUnit(ByVal SourceWindow As WeltaRia.Window, ByRef FSCUnit As WeltaRia.Question, ByRef FSCListPrice As WeltaRia.Question)
        If FSCUnit Is Nothing Then Exit Sub
        If FSCListPrice Is Nothing Then Exit Sub

        Dim boolIsInteriorDoor As Boolean = False
        Dim boolIsFSCExteriorDoor As Boolean = False
        Dim boolIsFSCSlidingDoor As Boolean = False
        Dim boolIsFSCSwingingDoorTransom As Boolean = False
        Dim boolIsFSCSlidingDoorTransom As Boolean = False
        ' Declared As Object. With Option Strict Off these are converted to Boolean at run time
        ' when used in the unit type condition below.
        Dim boolIsStandAloneComponentPartsWoodPart As Object
        Dim boolIsStandAloneComponentPartsPanelInsert As Object
        Dim boolIsStandAloneOtherShape As Object
        Dim boolIsDoor As Boolean = False
        Dim strUnitModel As String = ""
        Dim strFSCUnit As String

        Dim strUnitType As String
        Dim boolIsUltra As Boolean
        Dim boolIsClassic As Boolean
        Dim boolIsVinyl As Boolean

        Dim blnIsInternal As Boolean

        Dim numberOfPanelsWide As Single


        ' Filled only when the unit type branch shows the question: answers "No", "FSC 100%", "FSC
        ' MIX CREDIT" and backend name "No". In every other case both lists reach
        ' ValidateInternalAnswers empty.
        Dim listCreditAllowingAnswer As New List(Of String)
        Dim listCreditAllowingBackendName As New List(Of String)

        boolIsUltra = CC_IsUltra(SourceWindow)
        boolIsVinyl = CC_IsVinyl(SourceWindow)
        boolIsClassic = CC_IsClassic(SourceWindow)
        boolIsInteriorDoor = CC_IsInteriorDoor(SourceWindow)
        boolIsFSCExteriorDoor = CC_IsFSCExteriorDoor(SourceWindow)
        boolIsFSCSlidingDoor = CC_IsFSCSlidingDoor(SourceWindow)
        boolIsFSCSwingingDoorTransom = CC_IsFSCSwingingDoorTransom(SourceWindow)
        boolIsFSCSlidingDoorTransom = CC_IsFSCSlidingDoorTransom(SourceWindow)
        boolIsStandAloneComponentPartsWoodPart = CC_IsStandAloneComponentPartsWoodPart(SourceWindow)
        boolIsStandAloneComponentPartsPanelInsert = CC_IsStandAloneComponentPartsPanelInsert(SourceWindow)
        boolIsStandAloneOtherShape = CC_IsOtherShape(SourceWindow)
        boolIsDoor = CC_IsDoor(SourceWindow)


        strUnitModel = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")

        'For Non Wood Owner Based Product
        If Not boolIsVinyl And Not boolIsInteriorDoor And Not boolIsClassic Then

            ' Read only inside this branch. For vinyl, interior door or classic windows, neither
            ' the question's visibility nor the lists change here.
            strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")

            blnIsInternal = CC_IsInternal(SourceWindow)

            If Not SourceWindow.ParentWindowset Is Nothing Then
                If Not SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                    numberOfPanelsWide = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                End If
            End If


            ' Any listed Unit Type, or any of the three stand-alone flags, shows the question.
            ' Otherwise it keeps whatever visibility it already had.
            If (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Frame Only" Or strUnitType = "Parts Only" Or _
        strUnitType = "Sash Only" Or strUnitType = "Grille Only" Or strUnitType = "Astragal Only" Or strUnitType = "Stationary Astragal Only" _
        Or boolIsStandAloneComponentPartsWoodPart = True) Or boolIsStandAloneOtherShape Or boolIsStandAloneComponentPartsPanelInsert Then
                FSCUnit.Visible = True
                ' "Yes" is hidden in every case that shows the question, so the starting offer is
                ' No, FSC 100% and FSC MIX CREDIT.
                FSCUnit.Answers.SetVisible(False, "Yes")
                listCreditAllowingAnswer.Add("No")
                listCreditAllowingAnswer.Add("FSC 100%")
                listCreditAllowingAnswer.Add("FSC MIX CREDIT")

                listCreditAllowingBackendName.Add("No")


                ''CR-0507
                'PK3258-Scope change
                If (boolIsUltra = True And (boolIsFSCExteriorDoor = True Or boolIsFSCSlidingDoor = True Or boolIsFSCSwingingDoorTransom = True Or boolIsFSCSlidingDoorTransom = True)) Then
                    ' Ultra with any FSC door or transom type is left offering only "No".
                    FSCUnit.Answers.SetVisible(False, "Yes")
                    FSCUnit.Answers.SetVisible(False, "FSC 100%")
                    FSCUnit.Answers.SetVisible(False, "FSC MIX CREDIT")

                End If

                ' Doors lose "FSC 100%", leaving No and FSC MIX CREDIT unless the Ultra rule
                ' already cut the offer to "No".
                If boolIsDoor = True Then
                    FSCUnit.Answers.SetVisible(False, "FSC 100%")
                End If
            End If

        End If


        ' Only when QATranslate_IsTranslateAllowed returns True for argument 3 and the stored
        ' backend answer is the hidden "Yes". The answer is replaced and marked HumanAnswer, so it
        ' is kept as if chosen by the user. This happens before the validation calls below, so
        ' they see the mapped answer.
        If (QATranslate_IsTranslateAllowed(SourceWindow, 3)) Then
            If Not FSCUnit.CurrentAnswer Is Nothing Then
                If FSCUnit.CurrentAnswerBackendName = "Yes" Then

                    'Override the human answer
                    If boolIsDoor Then
                        ' Doors always map "Yes" to "FSC MIX CREDIT", when that answer exists.
                        If Not FSCUnit.Answers("FSC MIX CREDIT") Is Nothing Then
                            FSCUnit.CurrentAnswer = FSCUnit.Answers("FSC MIX CREDIT")
                            FSCUnit.AnsweredBy = AnsweredBy.HumanAnswer
                        End If
                    Else
                        'CR-0507
                        Dim oQuestionGrp As QuestionGroup
                        Dim oQuestion As Question
                        ' Non-doors take the mapping from the "FSC Mixed Credit" answer: "No"
                        ' gives "FSC 100%" and "Yes" gives "FSC MIX CREDIT". A missing group,
                        ' question or answer, or any other value, leaves "Yes" stored.
                        oQuestionGrp = SourceWindow.QuestionGroups("Species-Finish-Color")
                        If Not oQuestionGrp Is Nothing Then
                            oQuestion = oQuestionGrp.Questions("FSC Mixed Credit")
                            If Not oQuestion Is Nothing Then
                                If Not oQuestion.CurrentAnswer Is Nothing Then
                                    If oQuestion.CurrentAnswerBackendName = "No" Then
                                        If Not FSCUnit.Answers("FSC 100%") Is Nothing Then
                                            FSCUnit.CurrentAnswer = FSCUnit.Answers("FSC 100%")
                                            FSCUnit.AnsweredBy = AnsweredBy.HumanAnswer
                                        End If
                                    ElseIf oQuestion.CurrentAnswerBackendName = "Yes" Then
                                        If Not FSCUnit.Answers("FSC MIX CREDIT") Is Nothing Then
                                            FSCUnit.CurrentAnswer = FSCUnit.Answers("FSC MIX CREDIT")
                                            FSCUnit.AnsweredBy = AnsweredBy.HumanAnswer

                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If


        ' Receives the lists built above, which are still empty if the unit type branch did not
        ' run.
        ValidateInternalAnswers(SourceWindow, FSCUnit, listCreditAllowingAnswer, listCreditAllowingBackendName)

        ''NOTE, Why we need to validate something here?''
        ValidateCurrentQuestion(FSCUnit, SourceWindow)

        ' Read again after the override and validation, so the list price follows the answer as it
        ' now stands. Contains("FSC") matches "FSC 100%" and "FSC MIX CREDIT" but not "Yes" or
        ' "No". The list price is only ever shown here, never hidden.
        strFSCUnit = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "FSC Unit", True, "")

        If strFSCUnit.Contains("FSC") Then
            FSCListPrice.Visible = True
        End If


        ValidateCurrentQuestion(FSCListPrice, Nothing)
    End Sub

    ''' <summary>
    ''' Acts only when the stored FSC Unit backend value is exactly "Yes". Both questions are
    ''' validated either way. FilterFSCUnit reads this question's answer when it maps "Yes", so the
    ''' two depend on each other's stored state.
    ''' </summary>
    Private Sub FilterFSCMixedCredit(ByVal SourceWindow As WeltaRia.Window, ByRef FSCMixedCredit As WeltaRia.Question, ByRef FSCListPrice As WeltaRia.Question)

        If FSCMixedCredit Is Nothing Then Exit Sub
        If FSCListPrice Is Nothing Then Exit Sub

        Dim strFSCUnit As String
        Dim boolIsDoor As Boolean = False
        Dim boolIsInternal As Boolean = False

        strFSCUnit = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "FSC Unit", True, "")
        If strFSCUnit = "Yes" Then
            ' The door and internal predicates are evaluated only in the "Yes" case.
            boolIsDoor = CC_IsDoor(SourceWindow)
            boolIsInternal = CC_IsInternal(SourceWindow)

            FSCListPrice.Visible = True
            ' Not binds tighter than And, so this means a non-door that is internal. Only then are
            ' the mixed credit question and all its answers shown.
            If Not boolIsDoor And boolIsInternal Then
                FSCMixedCredit.Visible = True
                FSCMixedCredit.Answers.ShowAllAnswers()
            End If
        End If
        ValidateCurrentQuestion(FSCMixedCredit, Nothing)
        ValidateCurrentQuestion(FSCListPrice, Nothing)

    End Sub

    ''' <summary>
    ''' Hides all Wood Treatment answers and re-shows them through one of three branches: listed
    ''' unit types or panel insert, exterior casing on non-Ultra, or an exterior wood part in four
    ''' categories. It hides the question for vinyl or interior doors and for several sash/shape
    ''' cases, then validates.
    ''' </summary>
    Private Sub FilterWoodTreatment(ByVal SourceWindow As WeltaRia.Window, ByRef WoodTreatment As WeltaRia.Question)

        If WoodTreatment Is Nothing Then Exit Sub

        Dim boolIsUltra As Boolean = False
        Dim boolIsVinyl As Boolean = False
        Dim boolInternal As Boolean = False

        Dim boolIsFSCExteriorDoor As Boolean = False
        Dim boolIsFSCSlidingDoor As Boolean = False
        Dim boolIsFSCSwingingDoorTransom As Boolean = False
        Dim boolIsFSCSlidingDoorTransom As Boolean = False

        'for 14711
        Dim boolIsInteriorDoor As Boolean = False

        Dim boolComponentPartsExtCasing As Boolean = False
        Dim boolComponentPartsWoodPart As Boolean = False
        ' Object, converted to Boolean at run time in the unit type condition, as Option Strict is
        ' Off.
        Dim boolComponentPartsPanelInsert As Object

        Dim strUnitType As String

        Dim strSashMaterial As String = ""
        Dim strComponentPartsPriceCategory As String = ""
        Dim strComponentPartsLocation As String = ""

        Dim listCreditAllowingAnswer As New List(Of String)
        Dim listCreditAllowingBackendName As New List(Of String)


        boolIsUltra = CC_IsUltra(SourceWindow)
        boolIsVinyl = CC_IsVinyl(SourceWindow)
        boolIsFSCExteriorDoor = CC_IsFSCExteriorDoor(SourceWindow)
        boolIsFSCSlidingDoor = CC_IsFSCSlidingDoor(SourceWindow)
        boolIsFSCSwingingDoorTransom = CC_IsFSCSwingingDoorTransom(SourceWindow)
        boolIsFSCSlidingDoorTransom = CC_IsFSCSlidingDoorTransom(SourceWindow)
        'for 14711
        boolIsInteriorDoor = CC_IsInteriorDoor(SourceWindow)
        boolComponentPartsExtCasing = CC_IsComponentPartsExtCasing(SourceWindow)
        boolComponentPartsWoodPart = CC_IsStandAloneComponentPartsWoodPart(SourceWindow)
        boolComponentPartsPanelInsert = CC_IsStandAloneComponentPartsPanelInsert(SourceWindow)

        strSashMaterial = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")
        strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        strComponentPartsPriceCategory = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Part Category", True, "")
        strComponentPartsLocation = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Location", True, "")

        'Wood Treatment question should not display for Vinyl product window.
        If Not boolIsVinyl And Not boolIsInteriorDoor Then

            'Using Unit Type instead of Exterior/Interior location
            'PK3258-Scope change
            boolInternal = CC_IsInternal(SourceWindow)

            ' Only the third branch below sets the question's Visible flag. The first two show
            ' answers but leave the question's visibility as it was.
            WoodTreatment.HideAllAnswers()

            'PK3258-Scope change
            If (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Frame Only" Or strUnitType = "Parts Only" Or
                strUnitType = "Sash Only" Or strUnitType = "Grille Only" Or strUnitType = "Astragal Only" Or strUnitType = "Stationary Astragal Only") _
                Or boolComponentPartsPanelInsert Then
                WoodTreatment.Answers.ShowAllAnswers()
                ' The list pairs are answers "Yes" and "No" with backend name "Yes". They are
                ' filled identically in all three branches and stay empty when no branch applies.
                listCreditAllowingAnswer.Add("Yes")
                listCreditAllowingBackendName.Add("Yes")
                listCreditAllowingAnswer.Add("No")

                'PK3258-Scope change
                If boolIsUltra = True And (boolIsFSCExteriorDoor = True Or boolIsFSCSlidingDoor = True Or boolIsFSCSwingingDoorTransom = True Or boolIsFSCSlidingDoorTransom = True) Then
                    ' Ultra FSC doors and transoms are left offering only "Yes".
                    WoodTreatment.Answers.SetVisible(False, "No")
                End If
            ElseIf boolComponentPartsExtCasing = True And boolIsUltra = False Then
                WoodTreatment.Answers.ShowAllAnswers()
                listCreditAllowingAnswer.Add("Yes")
                listCreditAllowingBackendName.Add("Yes")
                listCreditAllowingAnswer.Add("No")

            ElseIf boolComponentPartsWoodPart = True And (strComponentPartsPriceCategory = "Frame (Jamb)" Or strComponentPartsPriceCategory = "Sash" Or strComponentPartsPriceCategory = "Mull Covers/Mull Casing" Or strComponentPartsPriceCategory = "Exterior Casing") And strComponentPartsLocation = "Exterior Part" Then
                WoodTreatment.Answers.ShowAllAnswers()
                listCreditAllowingAnswer.Add("Yes")
                listCreditAllowingBackendName.Add("Yes")
                listCreditAllowingAnswer.Add("No")
                WoodTreatment.Visible = True

            End If
        Else
            If Not WoodTreatment Is Nothing Then
                ' For vinyl or interior doors the question is hidden and both lists stay empty.
                WoodTreatment.Visible = False
            End If
        End If


        ' Applied after all branches. Parsed as ((Sash Only And Fiberglass) Or sash containing
        ' "Steel") Or other shape. A Complete Unit with a steel sash material is hidden even
        ' though a branch above showed its answers.
        If (((strUnitType = "Sash Only" And strSashMaterial = "Fiberglass") Or strSashMaterial.Contains("Steel")) Or CC_IsOtherShape(SourceWindow)) Then
            WoodTreatment.Visible = False
        End If

        ' Called with the lists as filled, possibly empty.
        ValidateInternalAnswers(SourceWindow, WoodTreatment, listCreditAllowingAnswer, listCreditAllowingBackendName)

        ''NOTE, Why we need to validate something here?''
        ValidateCurrentQuestion(WoodTreatment, SourceWindow)

    End Sub

    ''' <summary>
    ''' Reads Wood Treatment from the window's stored answers, not from the WoodTreatment parameter,
    ''' which is only null-checked. A stored "No" shows both follow-up questions. Nothing here hides
    ''' them, and both are validated.
    ''' </summary>
    Private Sub FilterNoWoodTreatmentQuestions(ByRef SourceWindow As WeltaRia.Window, ByRef WoodTreatment As WeltaRia.Question, ByRef NoWoodTreatmentListPrice As WeltaRia.Question, ByRef NoWoodTreatmentQuoteLeadTime As WeltaRia.Question)

        If WoodTreatment Is Nothing Then Exit Sub
        If NoWoodTreatmentListPrice Is Nothing Then Exit Sub
        If NoWoodTreatmentQuoteLeadTime Is Nothing Then Exit Sub

        Dim strWoodTreatment As String

        strWoodTreatment = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Wood Treatment", True, "")

        If strWoodTreatment = "No" Then
            NoWoodTreatmentListPrice.Visible = True
            NoWoodTreatmentQuoteLeadTime.Visible = True
        End If

        ValidateCurrentQuestion(NoWoodTreatmentListPrice, Nothing)
        ValidateCurrentQuestion(NoWoodTreatmentQuoteLeadTime, Nothing)

    End Sub

    'WireBrushedPanel
    Private Sub FilterWireBrushedPanel(ByVal SourceWindow As WeltaRia.Window, ByRef WireBrushedPanel As WeltaRia.Question, ByRef WireBrushedFrame As WeltaRia.Question)

        ' Both questions are required. Only their answers are hidden or shown here, never the
        ' questions' own Visible flags.
        If WireBrushedPanel Is Nothing Then Exit Sub
        If WireBrushedFrame Is Nothing Then Exit Sub

        Dim strUnitModel As String
        Dim strExtSashFinish As String
        Dim strIntSashFinish As String
        Dim strExtFrameFinish As String
        Dim strIntFrameFinish As String
        Dim strFrameSpecies As String
        Dim strSashSpecies As String
        Dim strChangeFrameSpecies As String
        Dim strUnitType As String
        Dim boolIsUltra As Boolean = False


        strUnitModel = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
        strExtSashFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Finish", False, "")
        strIntSashFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Sash Finish", False, "")
        strExtFrameFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish", False, "")
        strIntFrameFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Finish", False, "")
        strSashSpecies = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Sash Species", False, "")
        strFrameSpecies = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Frame Species", False, "")
        strChangeFrameSpecies = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Change Frame Species", False, "")
        strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        boolIsUltra = CC_IsUltra(SourceWindow)

        ' Both answer sets start hidden, so each question offers nothing unless its condition
        ' below holds.
        WireBrushedPanel.Answers.HideAllAnswers()
        WireBrushedFrame.Answers.HideAllAnswers()

        ' Needs the fixed Model value, at least one sash finish "Unfinished", one of four unit
        ' types, and sash species containing "Pine" or "Fir". Contains is an ordinal,
        ' case-sensitive substring test.
        If (strUnitModel = "Craftsman") And (strExtSashFinish = "Unfinished" Or strIntSashFinish = "Unfinished") And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Sash Only" Or strUnitType = "Parts Only") And (strSashSpecies.Contains("Pine") Or strSashSpecies.Contains("Fir")) Then
            WireBrushedPanel.ShowAllAnswers()
            ''PK3258-Scope change - Hide the answer of the exterior side if sash finish is not unfinished
            If strExtSashFinish <> "Unfinished" Then
                If Not WireBrushedPanel.Answers("Exterior Side") Is Nothing Then
                    WireBrushedPanel.Answers("Exterior Side").Visible = False
                End If
                If Not WireBrushedPanel.Answers("Both Sides") Is Nothing Then
                    WireBrushedPanel.Answers("Both Sides").Visible = False
                End If
            End If
            ''PK3258-Scope change - Hide the answer of the interior side if sash finish is not unfinished
            If strIntSashFinish <> "Unfinished" Then
                If Not WireBrushedPanel.Answers("Interior Side") Is Nothing Then
                    WireBrushedPanel.Answers("Interior Side").Visible = False
                End If
                If Not WireBrushedPanel.Answers("Both Sides") Is Nothing Then
                    WireBrushedPanel.Answers("Both Sides").Visible = False
                End If
            End If

        End If


        'PK3258-Scope change
        If (strUnitModel = "Craftsman") And (strExtFrameFinish = "Unfinished" Or strIntFrameFinish = "Unfinished") And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Frame Only" Or strUnitType = "Parts Only") And (strChangeFrameSpecies = "Leave All Pine" Or strFrameSpecies.Contains("Pine") Or strFrameSpecies.Contains("Fir")) Then
            ' Uses Frame Only instead of Sash Only. Frame species is accepted through "Leave All
            ' Pine" as well as through a Pine/Fir substring.
            WireBrushedFrame.ShowAllAnswers()
            ' Ultra loses Exterior Side and Both Sides whatever the finish. For example, Ultra
            ' with both frame finishes unfinished still offers only Interior Side.
            If boolIsUltra Then
                If Not WireBrushedFrame.Answers("Exterior Side") Is Nothing Then
                    WireBrushedFrame.Answers("Exterior Side").Visible = False
                End If
                If Not WireBrushedFrame.Answers("Both Sides") Is Nothing Then
                    WireBrushedFrame.Answers("Both Sides").Visible = False
                End If
            End If
            ''PK3258-Scope change - Hide the answer of the Exterior side if frame finished is not unfinished
            If strExtFrameFinish <> "Unfinished" Then
                If Not WireBrushedFrame.Answers("Exterior Side") Is Nothing Then
                    WireBrushedFrame.Answers("Exterior Side").Visible = False
                End If
                If Not WireBrushedFrame.Answers("Both Sides") Is Nothing Then
                    WireBrushedFrame.Answers("Both Sides").Visible = False
                End If
            End If
            ''PK3258-Scope change - Hide the answer of the interior side if frame finished is not unfinished
            If strIntFrameFinish <> "Unfinished" Then
                If Not WireBrushedFrame.Answers("Interior Side") Is Nothing Then
                    WireBrushedFrame.Answers("Interior Side").Visible = False
                End If
                If Not WireBrushedFrame.Answers("Both Sides") Is Nothing Then
                    WireBrushedFrame.Answers("Both Sides").Visible = False
                End If
            End If
        End If

        'Reset Answers
        ValidateCurrentQuestion(WireBrushedPanel, Nothing)
        ValidateCurrentQuestion(WireBrushedFrame, Nothing)

    End Sub

    ''' <summary>
    ''' Only hides, for Glass Only or Screen Only. It never shows the question and does not call
    ''' ValidateCurrentQuestion, so a stored answer is left as it was.
    ''' </summary>
    Private Sub Validate_UnitFaceProtectiveFilmApplied(ByVal SourceWindow As AWindow, ByRef UnitFaceProtectiveFilmApplied As Question)

        Dim CstrUnitType As String

        If UnitFaceProtectiveFilmApplied Is Nothing Then Exit Sub

        CstrUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        If CstrUnitType = "Glass Only" Or CstrUnitType = "Screen Only" Then
            UnitFaceProtectiveFilmApplied.Visible = False
        End If
    End Sub
End Class
