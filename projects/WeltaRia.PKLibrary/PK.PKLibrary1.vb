' Sets the visibility and the answer lists of questions in the window's "Hardware-Accessories"
' group from answers given elsewhere in the same window. Each private Sub reads current backend
' values through CSSharedFunctions.GetQuestionCurrentBackEndValue and unit classification flags
' from the CC_Is helpers. It then shows the target question, narrows its answers (often by hiding
' all of them and re-showing those that CommonConstants.PK_LookupAttribute reports as "True" for a
' code), and may hide the question again. The methods share no fields, only the window's
' questions. Each one ends with ValidateCurrentQuestion, which runs after all of its filtering.
Partial Public Class WindowQuestionFiltering_Hardware_Accessories
   Inherits VSAPKLibrary


#Region "Subroutines"

#Region "Hardware-Accessories Filtering Methods"

   ''' <summary>
   ''' Maps Hinge Color to a code from ID1 to ID5 and keeps visible only the answers that lookup
   ''' table "163" marks "True" for that code. Example: "Oil Rubbed" on a "Complete Unit" gives
   ''' "ID2", and each answer's backend name is then looked up against "ID2". An unlisted hinge
   ''' color on a unit that is not "Sash Only" leaves the code empty, and then the answer list is
   ''' left unchanged.
   ''' </summary>
   Private Sub Filter_RollerCatchFiltering(ByVal SourceWindow As AWindow, ByRef RollerCatch As Question)
      Dim strHardwareColor As String = ""
      Dim strHingeColor As String
      Dim strFinalAttr As String = ""
      Dim strHinging As String
      Dim strUnitType As String

      If RollerCatch Is Nothing Then
         Exit Sub
      End If

      '"Returns the Current Answer Backend Value of the Question
      strHingeColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hinge Color", True)

      strHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)

      strUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)

      ' This only ever turns the question on. With any other hinging, Visible keeps whatever value
      ' it had when the method was entered.
      If strHinging = "B" Then
         RollerCatch.Visible = True
      End If  'strHinging = "B"

      'Loop through all of the answers and filter
      If Not RollerCatch Is Nothing Then
         If strHingeColor = "Bright Brass" Or strHingeColor = "Satin Brass" Then
            strHardwareColor = "ID1"
         ElseIf strHingeColor = "Antique Brass" Or strHingeColor = "Oil Rubbed" Then
            strHardwareColor = "ID2"
         ElseIf strHingeColor = "Dull Chrome" Or strHingeColor = "Satin Nickel" Then
            strHardwareColor = "ID3"
         ElseIf strHingeColor = "Bright Chrome" Then
            strHardwareColor = "ID4"
         ElseIf strHingeColor = "Antique Nickel" Then
            strHardwareColor = "ID5"
         End If   'strHingeColor = "Bright Brass" Or strHingeColor = "Satin Brass"
         ' Runs after the color mapping, so a "Sash Only" unit always uses "IDSASH" whatever its
         ' hinge color.
         If strUnitType = "Sash Only" Then
            strHardwareColor = "IDSASH"
         End If
         ' All answers are hidden first, so an answer ends up visible only when the lookup returns
         ' exactly "True". Any other result, including an empty one, leaves it hidden.
         If strHardwareColor <> "" And Not RollerCatch Is Nothing Then
            RollerCatch.HideAllAnswers()
            For Each myConstAnswer As Answer In RollerCatch.Answers
               strFinalAttr = CommonConstants.PK_LookupAttribute(SourceWindow, "163", strHardwareColor, myConstAnswer.BackendName, "-")

               If strFinalAttr = "True" Then
                  myConstAnswer.Visible = True
               End If   'strFinalAttr = "True"
            Next myConstAnswer
         End If   '     strHardwareColor <> ""
      End If   'Loop through all of the answers and filter
      ' Runs even when the question stayed hidden or its answers were left unchanged. Here the
      ' window argument is Nothing, while the flush bolt filter below passes the window.
      ValidateCurrentQuestion(RollerCatch, Nothing)
   End Sub  'Filter_RollerCatchFiltering

   ''' <summary>
   ''' Shows the flush bolt color question when Top Flush Bolts has any non-empty answer, or when
   ''' the unit is an interior swinging door that is French hinged, but never for a folding door or
   ''' window. It then picks a color code and filters the answers through lookup table "164". Two
   ''' hide rules run last, so they override the earlier show.
   ''' </summary>
   Private Sub Filter_FlushBoltsColorFiltering(ByVal SourceWindow As AWindow, ByRef FlushBoltsColor As Question)

      Dim bIs_ExteriorDoor As Boolean
      Dim bIs_FoldingDoorOrWindow As Boolean
      Dim bIs_FrenchHinged As Boolean
      Dim bIs_InteriorSwingingDoor As Boolean

      Dim strAstragal As String
      Dim strBottomFlushBolts As String
      Dim strUnitType As String

      Dim strHardwareColor As String
      Dim strHingeColor As String
      Dim strFinalAttr As String

      Dim strSubUnit As String

      If FlushBoltsColor Is Nothing Then
         Exit Sub
      End If

      strHardwareColor = ""
      strFinalAttr = ""

      strUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)

      strSubUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True)

      strHingeColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hinge Color", True)

      Dim strTopFlushBolts As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Top Flush Bolts", True)

      strBottomFlushBolts = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Bottom Flush Bolts", True)

      strAstragal = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Astragal", True)

      bIs_InteriorSwingingDoor = CSSharedFunctions.CC_IsInteriorSwingingDoor(SourceWindow)
      bIs_ExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
      bIs_FrenchHinged = CSSharedFunctions.CC_IsFrenchHinged(SourceWindow)
      bIs_FoldingDoorOrWindow = CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)

      If (strTopFlushBolts <> "" Or (bIs_InteriorSwingingDoor And bIs_FrenchHinged)) And Not bIs_FoldingDoorOrWindow Then _
         FlushBoltsColor.Visible = True

      If Not FlushBoltsColor Is Nothing Then

         ' Hinge color matters only for interior swinging doors. Any exterior door falls through
         ' to "XD4" whatever its hinge color. Example: interior swinging with "Satin Nickel" gives
         ' "ID3", and an exterior door with "Bright Brass" that is not interior swinging gives
         ' "XD4". With no match the code stays empty and the answers are not touched.
         If bIs_InteriorSwingingDoor And (strHingeColor = "Bright Brass" Or strHingeColor = "Satin Brass") Then
            strHardwareColor = "ID1"
         ElseIf bIs_InteriorSwingingDoor And (strHingeColor = "Antique Brass" Or strHingeColor = "Oil Rubbed") Then
            strHardwareColor = "ID2"
         ElseIf bIs_InteriorSwingingDoor And (strHingeColor = "Dull Chrome" Or strHingeColor = "Satin Nickel") Then
            strHardwareColor = "ID3"
         ElseIf bIs_InteriorSwingingDoor And strHingeColor = "Bright Chrome" Then
            strHardwareColor = "ID4"
         ElseIf bIs_InteriorSwingingDoor And strHingeColor = "Antique Nickel" Then
            strHardwareColor = "ID5"
         ElseIf bIs_ExteriorDoor Then
            strHardwareColor = "XD4"
         End If

      End If

      'Loop through all of the answers and filter
      If strHardwareColor <> "" And Not FlushBoltsColor Is Nothing Then
         FlushBoltsColor.HideAllAnswers()
         For Each myConstAnswer As Answer In FlushBoltsColor.Answers
            strFinalAttr = CommonConstants.PK_LookupAttribute(SourceWindow, "164", strHardwareColor, myConstAnswer.BackendName, "-")
            If strFinalAttr = "True" Then
               myConstAnswer.Visible = True
            End If
         Next myConstAnswer
      End If   'strHardwareColor <> ""

      ' A Top Flush Bolts answer of "None" is non-empty, so the show rule above has already turned
      ' the question on. This line turns it off again for an exterior door of the four listed unit
      ' types when both flush bolt answers are "None".
      If bIs_ExteriorDoor And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Sash Only" Or strUnitType = "Astragal Only") And (strTopFlushBolts = "None" And strBottomFlushBolts = "None") Then FlushBoltsColor.Visible = False

      If Not FlushBoltsColor Is Nothing Then
         If bIs_InteriorSwingingDoor And bIs_FrenchHinged Then
            ' For an interior French-hinged door, hides the question when there is no astragal and
            ' the order is a sash only unit whose sub unit is anything but "All".
            If strAstragal = "No" And (strUnitType = "Sash Only" And strSubUnit <> "All") Then FlushBoltsColor.Visible = False

         End If
      End If

      ValidateCurrentQuestion(FlushBoltsColor, SourceWindow)

   End Sub  'Filter_FlushBoltsColorFiltering

   ''' <summary>
   ''' Applies only to an interior by-pass door or to any of the four sliding types. The by-pass
   ''' check comes first, so a unit flagged as both gets "FP1" rather than "FP2". The answers are
   ''' filtered through lookup table "226", and the question is then hidden for other unit types or
   ''' when lookup "286" says so.
   ''' </summary>
   Private Sub Filter_FingerPull(ByVal SourceWindow As AWindow, ByRef FingerPull As Question)
      Dim bIs_DoubleSliding As Boolean
      Dim bIs_InteriorByPassDoor As Boolean
      Dim bIs_QuadSliding As Boolean
      Dim bIs_SingleSliding As Boolean
      Dim bIs_TripleSliding As Boolean
      Dim strFP_Used As String = ""

      Dim strFinalAttr_Answer As String = ""
      Dim strHardwareColor As String = ""
      Dim strHinging As String = ""
      Dim strUnitType As String = ""
      Dim strSubUnitType As String = ""

      If FingerPull Is Nothing Then
         Exit Sub
      End If

      strUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
      strSubUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True)
      strHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)

      bIs_InteriorByPassDoor = CSSharedFunctions.CC_IsInteriorByPassDoor(SourceWindow)
      bIs_SingleSliding = CSSharedFunctions.CC_IsSingleSliding(SourceWindow)
      bIs_DoubleSliding = CSSharedFunctions.CC_IsDoubleSliding(SourceWindow)
      bIs_TripleSliding = CSSharedFunctions.CC_IsTripleSliding(SourceWindow)
      bIs_QuadSliding = CSSharedFunctions.CC_IsQuadSliding(SourceWindow)

      ' Looked up before the early exit and keyed by sub unit type and hinging. An empty result is
      ' turned into "False", so only an explicit "True" hides the question later.
      strFP_Used = CommonConstants.PK_LookupAttribute(SourceWindow, "286", strSubUnitType, strHinging, "-")
      If strFP_Used = "" Then strFP_Used = "False"

      'First, make sure there is at least 1 responsible question
      If (bIs_InteriorByPassDoor = False _
            And bIs_SingleSliding = False _
            And bIs_DoubleSliding = False _
            And bIs_QuadSliding = False _
            And bIs_TripleSliding = False) Then

         ' Leaving here also skips ValidateCurrentQuestion for this question.
         Exit Sub

      End If

      strHardwareColor = ""
      strFinalAttr_Answer = ""

      FingerPull.Visible = True

      'INTERIOR BY-PASS DOOR
      If bIs_InteriorByPassDoor = True Then
         strHardwareColor = "FP1"
         'SINGLE SLIDING WINDOWS, DOUBLE SLIDING WINDOWS, TRIPLE SLIDING WINDOWS AND QUAD SLIDING WINDOWS
      ElseIf bIs_SingleSliding = True Or bIs_DoubleSliding = True Or bIs_TripleSliding = True Or bIs_QuadSliding = True Then
         strHardwareColor = "FP2"
      End If   'bIs_InteriorByPassDoor = True

      'loop through all of the answers and filter
      If strHardwareColor <> "" And Not FingerPull Is Nothing Then
         FingerPull.HideAllAnswers()
         For Each myConstAnswer As Answer In FingerPull.Answers
            strFinalAttr_Answer = CommonConstants.PK_LookupAttribute(SourceWindow, "226", strHardwareColor, myConstAnswer.BackendName, "-")
            If strFinalAttr_Answer = "True" Then
               myConstAnswer.Visible = True
            End If
         Next myConstAnswer
      End If   'strHardwareColor <> ""
      ' Example: a single sliding window with Unit Type "Parts Only" is shown, gets its answers
      ' filtered with "FP2", and is then hidden here. A "Complete Unit" is hidden as well when the
      ' "286" lookup returned "True".
      If (Not FingerPull Is Nothing And strUnitType <> "Complete Unit" And strUnitType <> "Mull Kit" And strUnitType <> "Sash Only") Or (strFP_Used = "True") Then FingerPull.Visible = False
      ValidateCurrentQuestion(FingerPull, Nothing)

   End Sub  'Filter_FingerPull

   ''' <summary>
   ''' Only interior pocket doors get past the first check; other units exit before validation. The
   ''' question is shown and then hidden again unless the unit type is "Complete Unit" or "Mull
   ''' Kit".
   ''' </summary>
   Private Sub Filter_HardwareKit(ByVal SourceWindow As AWindow, ByRef HardwareKit As Question)
      Dim bIs_InteriorPocketDoor As Boolean
      Dim strUnitType As String

      If HardwareKit Is Nothing Then
         Exit Sub
      End If

      strUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)

      bIs_InteriorPocketDoor = CSSharedFunctions.CC_IsInteriorPocketDoor(SourceWindow)

      'First, make sure there is at least 1 responsible question
      If bIs_InteriorPocketDoor = False Then Exit Sub

      HardwareKit.Visible = True
      If Not HardwareKit Is Nothing And strUnitType <> "Complete Unit" And strUnitType <> "Mull Kit" Then HardwareKit.Visible = False

      ValidateCurrentQuestion(HardwareKit, Nothing)

   End Sub  'Filter_HardwareKit

   ''' <summary>
   ''' Filters five lock-related questions together, and only when CC_IsMajestaDH is true. No
   ''' question changes unless all five are found in the group. The lock answers are narrowed first
   ''' by unit and sub unit type, then by single hung, then by performance. The chosen lock answer
   ''' then decides whether the color and custodial questions show, and the check rail count decides
   ''' whether the prep question shows. Later steps read current answers, so this order must be
   ''' kept.
   ''' </summary>
   Private Sub Filter_MajestaDHHardware(ByVal SourceWindow As AWindow)

      'First, make sure there is at least 1 responsible question
      If CSSharedFunctions.CC_IsMajestaDH(SourceWindow) = False Then Exit Sub

      Dim bIs_UserOnDevServer As Boolean
      Dim bIs_SingleHung As Boolean
      Dim bIs_DoubleHung As Boolean

      Dim qDoubleCheckRailLocks As Question
      Dim qCheckRailLockPrep As Question
      Dim qHoppeLockColor As Question
      Dim qHoppeLock As Question
      Dim qCustodialLock As Question

      Dim strUnitType As String
      Dim strHoppeLock As String
      Dim strHoppeLockColor As String

      Dim strAmountCheckRailLocks As String
      Dim strUnitSubType As String
      Dim strStandardPerformance As String

      strUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)

      ' The questions are fetched by caption. The Nothing check below requires all five before any
      ' of them is changed.
      With SourceWindow.QuestionGroups("Hardware-Accessories")
         qHoppeLock = .Questions("Hoppe Lock")
         qHoppeLockColor = .Questions("Hoppe Lock Color")
         qCustodialLock = .Questions("Custodial Lock")
         qDoubleCheckRailLocks = .Questions("Amount of Check Rail Locks")
         qCheckRailLockPrep = .Questions("Check Rail Lock Color/Prep")
      End With

      strUnitSubType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True)

      strStandardPerformance = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True)

      bIs_UserOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
      bIs_SingleHung = CSSharedFunctions.CC_IsSingleHung(SourceWindow)
      bIs_DoubleHung = CSSharedFunctions.CC_IsDoubleHung(SourceWindow)

      If Not qHoppeLock Is Nothing And Not qHoppeLockColor Is Nothing And Not qCustodialLock Is Nothing And Not qDoubleCheckRailLocks Is Nothing And Not qCheckRailLockPrep Is Nothing Then

         If strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Sash Only" Or strUnitType = "Parts Only" Or strUnitType = "Frame Only" Then
            qHoppeLock.Visible = True
         End If

         ' A sash only unit gets "No Lock". A "Top" or "Bottom" sub unit narrows the answers to
         ' the matching single-lock answer plus "No Lock".
         If strUnitType = "Sash Only" And Not qHoppeLock Is Nothing Then

            If Not qHoppeLock.Answers.Item("No Lock") Is Nothing Then
               qHoppeLock.Answers.Item("No Lock").Visible = True
            End If

            If strUnitSubType = "Top" Then
               qHoppeLock.HideAllAnswers()
               qHoppeLock.Answers.SetVisible(True, "Top Lock Only")
               qHoppeLock.Answers.SetVisible(True, "No Lock")
            End If
            If strUnitSubType = "Bottom" Then
               qHoppeLock.HideAllAnswers()
               qHoppeLock.Answers.SetVisible(True, "Bottom Lock Only")
               qHoppeLock.Answers.SetVisible(True, "No Lock")
            End If
         End If
         ' Hides all answers again, so for single hung this replaces the sash rules above. A top
         ' sash only unit keeps just "No Lock", and every other single hung unit keeps the bottom
         ' lock and "No Lock".
         If bIs_SingleHung = True Then
            qHoppeLock.HideAllAnswers()
            If strUnitType = "Sash Only" And strUnitSubType = "Top" Then
               qHoppeLock.Answers.SetVisible(True, "No Lock")
            Else
               qHoppeLock.Answers.SetVisible(True, "Bottom Lock Only")
               qHoppeLock.Answers.SetVisible(True, "No Lock")
            End If

         End If

         ' For non-standard performance on a complete unit or mull kit, exactly one answer is
         ' left: top and bottom locks for double hung, bottom only for single hung. If neither
         ' flag is set, no answer stays visible.
         If strStandardPerformance <> "Standard Performance" And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit") Then
            qHoppeLock.HideAllAnswers()
            If bIs_DoubleHung = True Then
               qHoppeLock.Answers.SetVisible(True, "Top and Bottom Locks")
            ElseIf bIs_SingleHung = True Then
               qHoppeLock.Answers.SetVisible(True, "Bottom Lock Only")
            End If
         End If

         ' Read after all the answer filtering above. The color and custodial rules below depend
         ' on this value.
         strHoppeLock = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hoppe Lock", True)

         ' The color question shows only while the lock question is visible, the unit is not
         ' "Frame Only", and a lock answer other than "No Lock" is chosen.
         If qHoppeLock.Visible = True And strUnitType <> "Frame Only" Then
            If strHoppeLock = "Top and Bottom Locks" Or strHoppeLock = "Top Lock Only" Or strHoppeLock = "Bottom Lock Only" Then qHoppeLockColor.Visible = True
         End If

         ' Any lock answer that includes a bottom lock brings up the custodial question, without
         ' checking whether the lock question is visible. Its "Yes" answer is hidden unless the
         ' chosen lock color is "Rustic Umber".
         If (strHoppeLock = "Top and Bottom Locks" Or strHoppeLock = "Bottom Lock Only") And strUnitType <> "Frame Only" Then
            qCustodialLock.Visible = True
            strHoppeLockColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hoppe Lock Color", True)
            If strHoppeLockColor <> "Rustic Umber" Then
               If Not qCustodialLock.Answers.Item("Yes") Is Nothing Then
                  qCustodialLock.Answers.Item("Yes").Visible = False
               End If
            End If
         End If

         ' Hides answer "1" for these unit types. The performance rule that follows then leaves
         ' only "2" but does not set Visible, so for other unit types the question's visibility is
         ' not changed.
         If strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Sash Only" Or strUnitType = "Parts Only" Then
            qDoubleCheckRailLocks.Visible = True
            qDoubleCheckRailLocks.Answers.SetVisible(False, "1")
         End If

         If strStandardPerformance <> "Standard Performance" Then
            qDoubleCheckRailLocks.HideAllAnswers()
            qDoubleCheckRailLocks.Answers.SetVisible(True, "2")
         End If

         strAmountCheckRailLocks = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Amount of Check Rail Locks", True)

         ' The prep question shows only when the current count is "2" or "3".
         If strAmountCheckRailLocks = "2" Or strAmountCheckRailLocks = "3" Then
            qCheckRailLockPrep.Visible = True
         End If

      End If    'Not qHoppeLock Is Nothing And Not qHoppeLockColor Is Nothing And Not qCustodialLock Is Nothing And Not qDoubleCheckRailLocks Is Nothing And Not qCheckRailLockPrep Is Nothing

      ' The five questions are validated in the order they were filtered. Only the last call
      ' passes the window.
      ValidateCurrentQuestion(qHoppeLock, Nothing)
      ValidateCurrentQuestion(qHoppeLockColor, Nothing)
      ValidateCurrentQuestion(qCustodialLock, Nothing)
      ValidateCurrentQuestion(qDoubleCheckRailLocks, Nothing)
      ValidateCurrentQuestion(qCheckRailLockPrep, SourceWindow)
   End Sub

   ''' <summary>
   ''' Filters the check rail lock count for hung windows, hung bays and sash kits, only for the
   ''' model value checked below. Window width picks the answers. At 37.5 or less (and not -1), "1"
   ''' and "2" are shown and "2" is recorded in lstInternalAnswers; above 37.5 only "2" is shown.
   ''' Example: width 30 leaves both answers with the list {"2"}, and width 40 leaves "2" with an
   ''' empty list.
   ''' </summary>
   Private Sub Filter_DHTradCheckRailLock(ByVal SourceWindow As AWindow, ByRef AmountCheckRailLocks As Question)

      If AmountCheckRailLocks Is Nothing Then
         Exit Sub
      End If

      Dim lstInternalAnswers As New List(Of String)

      Dim bIs_DoubleHung As Boolean
      Dim bIs_DoubleHungBay As Boolean
      Dim bIs_PocketWindow As Boolean
      Dim bIs_SashKit As Boolean
      Dim bIs_SingleHung As Boolean
      Dim bIs_SingleHungBay As Boolean
      Dim bIs_UserOnDevServer As Boolean

      Dim strCurrentAnswerBackEndName As String
      Dim strHardwareColor As String
      Dim strHardwareType As String
      Dim strModel As String
      Dim strUnitType As String

      strUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)

      strModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)

      strHardwareType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Hardware", True)

      strHardwareColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color", True)

      bIs_PocketWindow = CSSharedFunctions.CC_IsPocketWindow(SourceWindow)
      bIs_DoubleHung = CSSharedFunctions.CC_IsDoubleHung(SourceWindow)
      bIs_DoubleHungBay = CSSharedFunctions.CC_IsDoubleHungBay(SourceWindow)
      bIs_SingleHung = CSSharedFunctions.CC_IsSingleHung(SourceWindow)
      bIs_SingleHungBay = CSSharedFunctions.CC_IsSingleHungBay(SourceWindow)
      bIs_SashKit = CSSharedFunctions.CC_IsSashKit(SourceWindow)

      bIs_UserOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)

      If (bIs_DoubleHung = True Or bIs_DoubleHungBay = True Or bIs_SingleHung = True Or bIs_SingleHungBay = True Or bIs_SashKit = True) Then

         If strModel = "Traditional" Then
            ' Sash only qualifies only when Hardware Color is not "No Lock No Prep".
            If (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or (strUnitType = "Sash Only" And strHardwareColor <> "No Lock No Prep")) Then

               AmountCheckRailLocks.Visible = True

               AmountCheckRailLocks.HideAllAnswers()

               ' A width of -1 fails both branches, so the question stays visible with every
               ' answer hidden.
               If SourceWindow.Width <= 37.5 And SourceWindow.Width <> -1 Then

                  AmountCheckRailLocks.Answers.SetVisible(True, "1")
                  AmountCheckRailLocks.Answers.SetVisible(True, "2")

                  lstInternalAnswers.Add("2")

               ElseIf SourceWindow.Width > 37.5 Then

                  AmountCheckRailLocks.Answers.SetVisible(True, "2")

               End If

            End If

         End If

      End If

      If Not AmountCheckRailLocks Is Nothing Then strCurrentAnswerBackEndName = AmountCheckRailLocks.CurrentAnswerBackendName

      ' Called on every path. The list is empty whenever the narrow-width branch did not run,
      ' including for units that skipped the filtering.
      CSSharedFunctions.ValidateInternalAnswers(SourceWindow, AmountCheckRailLocks, lstInternalAnswers)

      ValidateCurrentQuestion(AmountCheckRailLocks, SourceWindow)
   End Sub  'Filter_DHTradCheckRailLock

   ''' <summary>
   ''' Handles the jambliner question for hung windows, hung bays and sash kits, in two model
   ''' groups. For the first three models (excluding pocket windows) on qualifying unit types, the
   ''' question is shown, "No Jambliner" is removed except for frame only and sash only, and "Black"
   ''' is always hidden. The second model pair keeps only "Beige" and "Black" and has no sash only
   ''' case.
   ''' </summary>
   Private Sub Filter_Jambliner(ByVal SourceWindow As AWindow, ByRef Jambliner As Question)
      Dim bIs_DoubleHung As Boolean
      Dim bIs_DoubleHungBay As Boolean
      Dim bIs_PocketWindow As Boolean
      Dim bIs_SashKit As Boolean
      Dim bIs_SingleHung As Boolean
      Dim bIs_SingleHungBay As Boolean
      Dim bIs_UserOnDevServer As Boolean

      Dim strModel As String
      Dim strUnitSubtype As String
      Dim strUnitType As String

      If Jambliner Is Nothing Then
         Exit Sub
      End If

      strUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
      strModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
      strUnitSubtype = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True)

      bIs_PocketWindow = CSSharedFunctions.CC_IsPocketWindow(SourceWindow)
      bIs_DoubleHung = CSSharedFunctions.CC_IsDoubleHung(SourceWindow)
      bIs_DoubleHungBay = CSSharedFunctions.CC_IsDoubleHungBay(SourceWindow)
      bIs_SingleHung = CSSharedFunctions.CC_IsSingleHung(SourceWindow)
      bIs_SingleHungBay = CSSharedFunctions.CC_IsSingleHungBay(SourceWindow)
      bIs_SashKit = CSSharedFunctions.CC_IsSashKit(SourceWindow)

      bIs_UserOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)

      If bIs_DoubleHung = True Or bIs_SingleHung = True Or
          bIs_DoubleHungBay = True Or bIs_SingleHungBay = True Or
          bIs_SashKit = True Then

         If (strModel = "Traditional" Or strModel = "Royal" Or strModel = "Magnum") And
              bIs_PocketWindow = False Then

            If strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or
                 (strUnitType = "Sash Only" And strUnitSubtype = "All") Or
                 strUnitType = "Frame Only" Or strUnitType = "Jambliner Only" Then

               Jambliner.Visible = True
               ' Sash only can reach this point only with sub unit "All", because of the unit type
               ' check above.
               If Not strUnitType = "Frame Only" And Not strUnitType = "Sash Only" Then
                  Jambliner.Answers.SetVisible(False, "No Jambliner")
               End If

               ' For a sash only sash kit, "No Jambliner" is shown explicitly. For other sash only
               ' units the answer's visibility is left as it was.
               If strUnitType = "Sash Only" And bIs_SashKit Then
                  Jambliner.Answers.SetVisible(True, "No Jambliner")
               End If

               Jambliner.Answers.SetVisible(False, "Black")

            End If

         End If

         ' A separate If rather than an ElseIf. The model value cannot match both groups, so at
         ' most one block runs.
         If (strModel = "Sterling" Or strModel = "XL Sterling") Then

            If strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or
                 strUnitType = "Frame Only" Or strUnitType = "Jambliner Only" Then

               Jambliner.Visible = True
               Jambliner.HideAllAnswers()
               Jambliner.Answers.SetVisible(True, "Beige")
               Jambliner.Answers.SetVisible(True, "Black")

            End If

         End If

      End If

      ' Validation runs whether or not either block showed the question.
      ValidateCurrentQuestion(Jambliner, SourceWindow)
   End Sub   'Filter_Jambliner
#End Region   'Hardware-Accessories Filtering Methods

#End Region 'Subroutines

#Region "Functions"

#End Region 'Functions

End Class
