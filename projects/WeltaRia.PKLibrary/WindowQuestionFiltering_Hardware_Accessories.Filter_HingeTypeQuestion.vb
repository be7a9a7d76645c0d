' Filters the hinge-type question and the custom-hinge follow-up questions for a door or window
' unit, deciding which answers show, which follow-up questions appear and which current answers
' are swapped or defaulted. Filter_HingeTypeQuestion classifies the unit through CC_ checks and
' current back-end answers, then picks a lookup key. It shows only the answers that lookup table
' "124" marks "True" for that key, then runs a chain of later overrides that can hide single
' answers or the whole question. Filter_CustomHingesQuestion reads the current back-end hinge
' type, so it depends on that answer being settled. Each method finishes by passing the questions
' it handles to ValidateCurrentQuestion.
Imports WeltaRia
Imports WeltaRia.Interface
Imports CommConstants = WeltaRia.PKLibrary.CommonConstants

Partial Public Class WindowQuestionFiltering_Hardware_Accessories
	Inherits VSAPKLibrary


#Region "Hardware Accessories - Speciality Hardware"

       ''' <summary>
       ''' Blocks run top to bottom and later ones override earlier ones. The answer set built from
       ''' the lookup can be replaced by the Deluxe fiberglass filter, and the whole question can
       ''' still be hidden by several checks after answers were shown, so moving a block changes the
       ''' result.
       ''' </summary>
       Private Sub Filter_HingeTypeQuestion(ByVal SourceWindow As AWindow, ByRef HingeType As Question)
           ' Every later block dereferences HingeType, several without their own check, so this
           ' guard keeps them from failing on a missing question.
           If HingeType Is Nothing Then Exit Sub

           Dim bIs4500 As Boolean
           Dim bIsCG As Boolean
           Dim bIsCommercialDoor As Boolean
           Dim bIsComp As Boolean
           Dim bIsCornerSection As Boolean
           Dim bIsEntranceDoor As Boolean
           Dim bIsExteriorDoor As Boolean
           Dim bIsFoldingDoor As Boolean
           Dim bIsFrenchHinged As Boolean
           Dim bIsFSCDoor As Boolean
           Dim bIsInswingRecessedPanel As Boolean
           Dim bIsIntDoor As Boolean
           Dim bIsInternal As Boolean
           Dim bIsLoftPivot As Boolean
           Dim bIsMultiSlide As Boolean
           Dim bIsSlidingDoor As Boolean
           Dim bIsUltra As Boolean
           Dim bIsUOD As Boolean
           Dim bIsVistaLuxe As Boolean
           Dim bIsVistaLuxeAL As Boolean
           Dim bIsVivante As Boolean
           ' Answer back-end names passed to ValidateInternalAnswers at the end. It stays empty
           ' unless one of the three exterior inswing/outswing branches below fills it.
           Dim ValidAnswers As New List(Of String)
           '**********************
           Dim sSideText As String = ""
           Dim sHinging As String = ""
           Dim sSHMat As String = ""
           Dim sHGHP As String = ""
           Dim sOp As String = ""
           Dim sPanelType As String = ""
           Dim sPerf As String = ""
           Dim sSidelite As String = ""
           Dim sSODT As String = ""
           Dim sStationary As String = ""
           Dim sStationaryLookup As String = ""
           Dim sThick As String = ""
           Dim sUnitType As String = ""
           ' Holds the frame thickness read below, and is tested next to panel thickness wherever
           ' a 2 1/8" or 2 1/4" door matters.
           Dim FindAnswer As String = ""
           ' Per-answer result of the table lookup. Only the exact text "True" makes an answer
           ' visible.
           Dim StarString As String = ""
           Dim sFHK As String = ""

           ' Classify the unit once. The key selection and the overrides below test these booleans
           ' rather than calling the CC_ checks again.
           bIsIntDoor = CC_IsInteriorDoor(SourceWindow)
           bIsFoldingDoor = CC_IsFoldingDoorOrWindow(SourceWindow)
           bIsMultiSlide = CC_IsMultiSlide(SourceWindow)
           bIsSlidingDoor = CC_IsSlidingDoor(SourceWindow)
           bIsExteriorDoor = CC_IsExteriorDoor(SourceWindow)
           bIsCommercialDoor = CC_IsCommercialDoor(SourceWindow)
           bIsFrenchHinged = CC_IsFrenchHinged(SourceWindow)
           bIsUltra = CC_IsUltra(SourceWindow)
           bIs4500 = CC_Is4500(SourceWindow)
           bIsVistaLuxe = CC_IsVistaLuxe(SourceWindow)
           bIsVistaLuxeAL = CC_IsVistaLuxeAL(SourceWindow)
           bIsLoftPivot = CC_IsPivotDoor(SourceWindow)
           bIsVivante = CC_IsVivante(SourceWindow)
           bIsInternal = CC_IsInternal(SourceWindow)
           bIsUOD = CC_IsUserOnDevServer(SourceWindow)
           bIsCornerSection = CC_IsCornerSection(SourceWindow)
           bIsInswingRecessedPanel = CC_IsNewKDoorPanels(SourceWindow)
           bIsEntranceDoor = CC_IsTeutonicEntranceDoor(SourceWindow)
           bIsFSCDoor = CC_IsFSCExteriorDoor(SourceWindow)
           bIsComp = CC_IsComplementaryProducts(SourceWindow)
           bIsCG = CC_IsCGImyQ(SourceWindow)

           'Get the necessary current values
           sSHMat = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")
           ' Values come back as back-end strings compared literally, so the inch mark is part of
           ' the text, as in "2 1/4""".
           sThick = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Thickness", True, "")
           FindAnswer = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Thickness", True, "")
           sOp = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True, "")
           sPerf = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True, "")
           sUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
           sPanelType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Type", True, "")
           sSODT = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True, "")
           sHinging = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
           sSidelite = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sidelite Operation", True, "")
           ' sSideText is read from the Hinge Color question and is later compared with
           ' square-corner hinge names in the Plain Bearing swap.
           sSideText = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hinge Color", True, "")
           sStationary = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stationary Panels", True, "")
           sFHK = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Include Folding Hardware Kit", True, "")

           ' These units get no hinge question, and sHGHP stays empty unless a later override
           ' (bIsVivante, bIs4500 or the HG5 case) sets a key.
           If bIsVistaLuxeAL Or bIsMultiSlide Or bIsSlidingDoor Or bIsLoftPivot Or sUnitType = "Sill Only" Then
               HingeType.Visible = False
           Else
               'Select a lookup table
               If bIsUltra And bIsFSCDoor Then
                   ' The first matching branch wins. For example, an impact-rated fiberglass
                   ' inswing door takes HG-IP here and never reaches FG.
                   sHGHP = "ADJ"
               ElseIf bIsFoldingDoor Then
                   sHGHP = "FD"
               ElseIf sPerf.Contains("Impact") Or sPerf.Contains("Hurricane Zone") Then
                   sHGHP = "HG-IP"
               ElseIf Not bIsIntDoor And Not (sSHMat = "Fiberglass" Or sSHMat.Contains("Steel")) Then
                   ' Applies to non-interior doors that are neither fiberglass nor steel. A 2 1/4"
                   ' or 2 1/8" value in either panel or frame thickness selects HG1-214. For
                   ' example, panel 1 3/4" with frame 2 1/4" fails the all-different test and gets
                   ' HG1-214.
                   If sThick <> "2 1/4""" And sThick <> "2 1/8""" And FindAnswer <> "2 1/4""" And FindAnswer <> "2 1/8""" Then
                       sHGHP = "HG1"
                   Else
                       sHGHP = "HG1-214"
                   End If
               ElseIf sSHMat = "Fiberglass" And sOp = "Inswing" And (bIsInswingRecessedPanel Or bIsCG) Then
                   ' Fiberglass doors flagged as recessed-panel or bIsCG use the 2014FG keys. The
                   ' plain FG and FG-O keys are reached only when neither flag is set.
                   sHGHP = "2014FG-I"
               ElseIf sSHMat = "Fiberglass" And sOp = "Outswing" And (bIsInswingRecessedPanel Or bIsCG) Then
                   sHGHP = "2014FG-O"
               ElseIf sSHMat = "Fiberglass" And sOp = "Inswing" Then
                   sHGHP = "FG"
               ElseIf sSHMat = "Fiberglass" And sOp = "Outswing" Then
                   sHGHP = "FG-O"
               ElseIf sSHMat.Contains("Steel") And sOp = "Inswing" Then
                   ' Any sash material containing "Steel" matches here. A fiberglass or steel door
                   ' whose operation is neither Inswing nor Outswing falls through every branch
                   ' with no key.
                   sHGHP = "ST"
               ElseIf sSHMat.Contains("Steel") And sOp = "Outswing" Then
                   sHGHP = "ST-O"
               ElseIf bIsIntDoor And Not sThick.Contains("1 3/4""") And Not sUnitType = "Astragal Only" Then
                   ' Interior doors split on thickness text: anything not containing 1 3/4" uses
                   ' HG2, otherwise HG3. Astragal Only interior units get no key.
                   sHGHP = "HG2"
               ElseIf bIsIntDoor And sThick.Contains("1 3/4""") And Not sUnitType = "Astragal Only" Then
                   sHGHP = "HG3"
               End If
           End If

           ' These overrides run after the branch chain and even when the question was hidden
           ' above. ARI is set first, bIs4500 can replace it with ADJ, and the HG5 test comes
           ' last, so the last true test decides the key.
           If bIsVivante Then
               sHGHP = "ARI"
           End If

           'Milenix Ultra Doors Only +++++++++++++++++++++++++++
           'Hinge Lookup Table - Adjustable
           If bIs4500 Then
               sHGHP = "ADJ"
           End If
           'Hinge Lookup Table - Lift and Slide
           If bIsVistaLuxe And bIsExteriorDoor And Not CC_IsComplementaryProducts(SourceWindow) And sOp = "Outswing" Then
               ' The HG5 key is also what enables the default-answer marking near the end of the
               ' method.
               sHGHP = "HG5" 'HG_LS_OUT
           End If
           '********************************************************************************
           If bIsVistaLuxe And bIsExteriorDoor And Not bIsComp And sOp = "Inswing" And sThick <> "2 1/8""" And FindAnswer <> "2 1/8""" Then
               ' Only this first branch includes the commercial-grade square-corner ball bearing.
               ' A 2 1/8" panel or frame drops it via the next branch, while panel 2 1/4" with
               ' frame 2 1/4" still lands here.
               ValidAnswers.Add("4"" x 4"" Ball Bearing Square Corner Commercial Grd")
               ValidAnswers.Add("4"" x 4"" Square Corner Construction")
               ValidAnswers.Add("4-1/2"" x 4-1/2"" Ball Bearing")
               ValidAnswers.Add("4-1/2"" x 4-1/2"" Square Corner Construction")
               ValidAnswers.Add("Custom Hinges")
               ValidAnswers.Add("Plain Bearing")

           ElseIf bIsVistaLuxe And bIsExteriorDoor And Not bIsComp And sOp = "Inswing" Then
               ValidAnswers.Add("4"" x 4"" Square Corner Construction")
               ValidAnswers.Add("4-1/2"" x 4-1/2"" Ball Bearing")
               ValidAnswers.Add("4-1/2"" x 4-1/2"" Square Corner Construction")
               ValidAnswers.Add("Custom Hinges")
               ValidAnswers.Add("Plain Bearing")

           ElseIf bIsVistaLuxe And bIsExteriorDoor And Not bIsComp And sOp = "Outswing" And (sUnitType = "Complete Unit" Or sUnitType = "Mull Kit") Then
               ' Outswing units get a single valid answer, and only for Complete Unit or Mull Kit.
               ' Other outswing unit types add nothing.
               ValidAnswers.Add("4"" x 4-1/2"" Ball Bearing Leaf Hinge")

           End If
           'Milenix Ultra Doors Only +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

           If sHGHP <> "" And Not HingeType Is Nothing Then
               ' Hide every answer, then re-show each one whose row in table "124" for this key
               ' and the answer's back-end name returns "True". Any other returned text leaves the
               ' answer hidden.
               HingeType.HideAllAnswers()
               For Each sAns As Answer In HingeType.Answers
                   StarString = CommConstants.PK_LookupAttribute(SourceWindow, "124", sHGHP, sAns.BackendName, "-")
                   If StarString = "True" Then
                       sAns.Visible = True
                       ' The steel 4x4 help image is set only on answers the lookup made visible.
                       If sSHMat.Contains("Steel") AndAlso sAns.BackendName = "4"" x 4"" Ball Bearing" Then
                           sAns.HelpImage = "QA\K-Door Styles\Steel Door 4x4 Hinge.jpg"
                       End If
                       '*********************************************
                       'Milenix Ultra Doors only ++++++++++++++++++++++
                       '*********************************************
                       If bIs4500 And bIsExteriorDoor AndAlso sAns.BackendName = "Adjustable Hinges" Then
                           sAns.HelpImage = "QA\Milenix\Images\Hardware\Teutonic Adjustable Hinge.jpg"
                       End If
                   End If
               Next
           End If

           ' Applies only to non-interior, non-fiberglass units with a current answer and a
           ' non-empty sSideText. A Plain Bearing selection is moved to the square-corner answer
           ' that sSideText names.
           If Not HingeType.CurrentAnswer Is Nothing And sSideText <> "" And Not bIsIntDoor And sSHMat <> "Fiberglass" Then
               If Not HingeType.Answers("Plain Bearing") Is Nothing Then 'If Plain Bearing was hidden its answer will be nothing
                   If HingeType.CurrentAnswer Is HingeType.Answers("Plain Bearing") And sSideText = "Square Corner Construction" Then
                       If Not HingeType.Answers("4"" x 4"" Square Corner Construction") Is Nothing Then
                           ' The target answer is checked for Nothing first, so CurrentAnswer is
                           ' never set to Nothing. If the target is absent, Plain Bearing stays
                           ' selected.
                           HingeType.CurrentAnswer = HingeType.Answers("4"" x 4"" Square Corner Construction")
                       End If
                   ElseIf HingeType.CurrentAnswer Is HingeType.Answers("Plain Bearing") And sSideText = "4-1/2"" Square Corner Construction" Then
                       If Not HingeType.Answers("4-1/2"" x 4-1/2"" Square Corner Construction") Is Nothing Then
                           HingeType.CurrentAnswer = HingeType.Answers("4-1/2"" x 4-1/2"" Square Corner Construction")
                       End If
                   End If
               End If
           End If

           If Not HingeType.CurrentAnswer Is Nothing Then
               ' Moves a commercial-grade ball bearing selection to the square-corner
               ' commercial-grade answer, but only when that answer exists.
               If HingeType.CurrentAnswerBackendName = "4"" x 4"" Ball Bearing Commercial Grade" Then
                   If Not (HingeType.Answers("4"" x 4"" Ball Bearing Square Corner Commercial Grd") Is Nothing) Then
                       HingeType.CurrentAnswer = HingeType.Answers("4"" x 4"" Ball Bearing Square Corner Commercial Grd")
                   End If
               End If
           End If

           If Not HingeType Is Nothing Then
               ' "No Hinges or Prep" and "Custom Hinge Prep" stay visible only for Frame Only,
               ' Sash Only and Astragal Only units.
               If Not HingeType.Answers("No Hinges or Prep") Is Nothing Then
                   If Not (sUnitType = "Frame Only" Or sUnitType = "Sash Only" Or sUnitType = "Astragal Only") Then
                       HingeType.Answers("No Hinges or Prep").Visible = False
                   End If
               End If
               If Not HingeType.Answers("Custom Hinge Prep") Is Nothing Then
                   If Not (sUnitType = "Frame Only" Or sUnitType = "Sash Only" Or sUnitType = "Astragal Only") Then
                       HingeType.Answers("Custom Hinge Prep").Visible = False
                   End If
               End If
           End If

           ' Custom Hinge Prep is hidden whenever CC_IsUserOnDevServer is false, even for frame,
           ' sash or astragal units that kept it above.
           If Not bIsUOD Then
               HingeType.Answers.SetVisible(False, "Custom Hinge Prep")
           End If

           '********************************************************
           '*** GLC Filter
           If sSHMat = "Fiberglass" And sPanelType = "Deluxe" Then
               ' Runs after the lookup and the prep hiding, so a Deluxe fiberglass panel ends with
               ' exactly one visible answer whatever the table allowed.
               HingeType.HideAllAnswers()
               HingeType.Answers.SetVisible(True, "4"" x 4"" Residential Grade")
           End If

           ' For fiberglass corner-section sashes this replaces the visible set with "No Hinges or
           ' Prep" alone.
           If sSHMat = "Fiberglass" And bIsCornerSection And sUnitType = "Sash Only" Then
               HingeType.HideAllAnswers()
               HingeType.Answers.SetVisible(True, "No Hinges or Prep")
           End If


           If Not HingeType Is Nothing And sUnitType = "Sash Only" Then
               ' Table "287" is keyed by hinging, sub unit type and operation. A result of
               ' "Stationary" hides the whole question for this sash.
               sStationaryLookup = CommConstants.PK_LookupAttribute(SourceWindow, "287", sHinging, sSODT, sOp)
               If sStationaryLookup = "Stationary" Then
                   HingeType.Visible = False
               End If
           End If

           If Not HingeType Is Nothing Then
               ' Hides the question for the checked series text, or for any unit type outside the
               ' five listed. For example, a Sill Only unit stays hidden even if an override gave
               ' it a key.
               If SourceWindow.SeriesName.ToString.Contains("Latitude") Or Not (sUnitType = "Complete Unit" Or sUnitType = "Mull Kit" Or sUnitType = "Sash Only" Or sUnitType = "Frame Only" Or sUnitType = "Astragal Only") Then
                   HingeType.Visible = False
               End If
           End If


           If Not HingeType Is Nothing Then
               ' Folding units hide the question when stationary panels is Yes, for Astragal Only,
               ' or for Frame Only unless the folding hardware kit answer starts with "Yes".
               If bIsFoldingDoor And (sStationary = "Yes" Or (sUnitType = "Frame Only" And Not sFHK.StartsWith("Yes")) Or sUnitType = "Astragal Only") Then
                   HingeType.Visible = False
               End If
           End If

           If Not HingeType Is Nothing Then
               ' Astragal Only units keep the question only when they are neither interior nor
               ' French hinged.
               If sUnitType = "Astragal Only" And (bIsIntDoor Or bIsFrenchHinged) Then
                   HingeType.Visible = False
               End If
           End If

           ' Commercial doors lose the adjustable and residential-grade answers after all earlier
           ' filtering, including the Deluxe single-answer filter.
           If bIsCommercialDoor Then
               If Not HingeType.Answers("Adjustable Hinges") Is Nothing Then
                   HingeType.Answers("Adjustable Hinges").Visible = False
               End If
               If Not HingeType.Answers("4"" x 4"" Residential Grade") Is Nothing Then
                   HingeType.Answers("4"" x 4"" Residential Grade").Visible = False
               End If
           End If

           '***************************************************************************************
           '          MILENIX ULTRA DOORS QA TEXT TRANSLATE
           '***************************************************************************************
           'Hinge Lookup Table - Lift and Slide
           If sHGHP = "HG5" Then
               ' When the key is HG5 and QATranslate_IsTranslateAllowed passes for this window
               ' with 18, a current leaf-hinge answer is re-marked as answered by default.
               If QATranslate_IsTranslateAllowed(SourceWindow, 18) Then
                   If Not HingeType.CurrentAnswer Is Nothing Then
                       If HingeType.CurrentAnswerBackendName = "4"" x 4-1/2"" Ball Bearing Leaf Hinge" Then
                           HingeType.AnsweredBy = AnsweredBy.Default
                       End If
                   End If
               End If
           End If

           '***************
           ' MILENIX V3
           If Not HingeType Is Nothing Then
               ' Runs last before validation, so this forced answer and default marking replace
               ' whatever answer was current.
               If CC_IsCGImyQ(SourceWindow) Then
                   HingeType.SetCurrentAnswer("4-1/2"" x 4-1/2"" Ball Bearing")
                   HingeType.AnsweredBy = AnsweredBy.Default
               End If
           End If

           ' Validation runs after every visibility change, so it sees the final answer set.
           ValidateInternalAnswers(SourceWindow, HingeType, ValidAnswers)
           ValidateCurrentQuestion(HingeType, SourceWindow)
       End Sub

       ''' <summary>
       ''' Reveals the vendor, approval, pricing and lead-time questions that go with the Custom
       ''' Hinges and Custom Hinge Prep answers. It relies on the hinge-type answer already being
       ''' stored as a back-end value.
       ''' </summary>
       Private Sub Filter_CustomHingesQuestion _
           (ByVal SourceWindow As AWindow, _
            ByRef CustomHinges As Question, _
            ByRef CustomHingesApproval As Question, _
            ByRef CustomHingesApprovedBy As Question, _
            ByRef CustomHingesApprovedByNotes As Question, _
            ByRef CustomHingesVendor As Question, _
            ByRef CustomHingesVendorPartNumber As Question, _
            ByRef CustomHingesVendorQuote As Question, _
            ByRef CustomHingesListAddon As Question, _
            ByRef CustomHingesShipListAddon As Question, _
            ByRef CustomHingesLeadTime As Question)

           ' If any one of the ten questions is missing, the method exits before showing or
           ' validating anything.
           If CustomHinges Is Nothing Then Exit Sub
           If CustomHingesApproval Is Nothing Then Exit Sub
           If CustomHingesApprovedBy Is Nothing Then Exit Sub
           If CustomHingesApprovedByNotes Is Nothing Then Exit Sub
           If CustomHingesVendor Is Nothing Then Exit Sub
           If CustomHingesVendorPartNumber Is Nothing Then Exit Sub
           If CustomHingesVendorQuote Is Nothing Then Exit Sub
           If CustomHingesListAddon Is Nothing Then Exit Sub
           If CustomHingesShipListAddon Is Nothing Then Exit Sub
           If CustomHingesLeadTime Is Nothing Then Exit Sub

           '----Variable Declarations
           Dim hinge_type_be_value As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hinge Type", True, "")
           Dim custom_hinges_approval_be_value As String = ""
           Dim custom_approved_by_be_value As String = ""

           ' Only these two hinge types reveal questions. Any other value leaves visibility as it
           ' stands and goes straight to validation.
           Select Case hinge_type_be_value
               Case "Custom Hinges"
                   CustomHinges.Visible = True
                   CustomHingesVendor.Visible = True
                   CustomHingesVendorPartNumber.Visible = True
                   ' Internal users see the approval question and drive the approver stamp. Other
                   ' users only see the approver fields, locked, once the approval already reads
                   ' "Yes".
                   If CC_IsInternal(SourceWindow) Then
                       CustomHingesApproval.Visible = True

                       custom_hinges_approval_be_value = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Hinges Approval", True, "")

                       If Not (CustomHingesApprovedBy Is Nothing) Then
                           custom_approved_by_be_value = CustomHingesApprovedBy.CurrentStringValue

                           If custom_hinges_approval_be_value = "Yes" Then

                               CustomHingesApprovedBy.Visible = True
                               CustomHingesApprovedBy.Locked = True
                               CustomHingesApprovedBy.CommonLocked = CommonLock.Unlocked
                               ' The approver value is stamped only while it is empty, so
                               ' re-running the filter keeps the first stamp instead of
                               ' overwriting it.
                               If custom_approved_by_be_value = "" Then
                                   CustomHingesApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                               End If
                               CustomHingesApprovedByNotes.Visible = True
                               CustomHingesApprovedByNotes.Locked = False
                               CustomHingesApprovedByNotes.CommonLocked = CommonLock.Locked

                               ' Quote, pricing and lead-time questions appear only after an
                               ' internal Yes approval for Custom Hinges.
                               CustomHingesVendorQuote.Visible = True
                               CustomHingesListAddon.Visible = True
                               CustomHingesShipListAddon.Visible = True
                               CustomHingesLeadTime.Visible = True
                           ElseIf custom_hinges_approval_be_value = "No" Then
                               ' Answering No clears the stamp, so a later Yes stamps a fresh user
                               ' and time.
                               CustomHingesApprovedBy.CurrentStringValue = ""
                           End If
                       End If
                   Else

                       ' The approval is read here with False as the fourth argument, unlike the
                       ' internal read above, which passes True.
                       If GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Hinges Approval", False, "") = "Yes" Then
                           CustomHingesApprovedBy.Visible = True
                           CustomHingesApprovedBy.Locked = True
                           CustomHingesApprovedBy.CommonLocked = CommonLock.Unlocked

                           CustomHingesApprovedByNotes.Visible = True
                           CustomHingesApprovedByNotes.Locked = True
                           CustomHingesApprovedByNotes.CommonLocked = CommonLock.Unlocked
                       End If

                   End If



               ' This case follows the same approval flow as Custom Hinges, but shows no vendor
               ' questions and reveals only the list add-on after approval.
               Case "Custom Hinge Prep"
                   CustomHinges.Visible = True
                   If CC_IsInternal(SourceWindow) Then
                       CustomHingesApproval.Visible = True

                       custom_hinges_approval_be_value = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Hinges Approval", True, "")

                       If Not (CustomHingesApprovedBy Is Nothing) Then
                           custom_approved_by_be_value = CustomHingesApprovedBy.CurrentStringValue

                           If custom_hinges_approval_be_value = "Yes" Then

                               CustomHingesApprovedBy.Visible = True
                               CustomHingesApprovedBy.Locked = True
                               CustomHingesApprovedBy.CommonLocked = CommonLock.Unlocked
                               If custom_approved_by_be_value = "" Then
                                   ' Same stamp-once rule as the Custom Hinges case.
                                   CustomHingesApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                               End If
                               CustomHingesApprovedByNotes.Visible = True
                               CustomHingesApprovedByNotes.Locked = False
                               CustomHingesApprovedByNotes.CommonLocked = CommonLock.Locked

                               CustomHingesListAddon.Visible = True
                           ElseIf custom_hinges_approval_be_value = "No" Then
                               CustomHingesApprovedBy.CurrentStringValue = ""
                           End If
                       End If
                   Else
                       If GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Hinges Approval", False, "") = "Yes" Then
                           CustomHingesApprovedBy.Visible = True
                           CustomHingesApprovedBy.Locked = True
                           CustomHingesApprovedBy.CommonLocked = CommonLock.Unlocked

                           CustomHingesApprovedByNotes.Visible = True
                           CustomHingesApprovedByNotes.Locked = True
                           CustomHingesApprovedByNotes.CommonLocked = CommonLock.Unlocked
                       End If
                   End If
           End Select

           '-- 4.  Call ValidateCurrentQuestion
           ValidateCurrentQuestion(CustomHinges, Nothing)
           ' Every question is validated with no source window, whether or not the Select Case
           ' showed it.
           ValidateCurrentQuestion(CustomHingesApproval, Nothing)
           ValidateCurrentQuestion(CustomHingesApprovedBy, Nothing)
           ValidateCurrentQuestion(CustomHingesApprovedByNotes, Nothing)
           ValidateCurrentQuestion(CustomHingesVendor, Nothing)
           ValidateCurrentQuestion(CustomHingesVendorPartNumber, Nothing)
           ValidateCurrentQuestion(CustomHingesVendorQuote, Nothing)
           ValidateCurrentQuestion(CustomHingesListAddon, Nothing)
           ValidateCurrentQuestion(CustomHingesShipListAddon, Nothing)
           ValidateCurrentQuestion(CustomHingesLeadTime, Nothing)

       End Sub
#End Region
   End Class
