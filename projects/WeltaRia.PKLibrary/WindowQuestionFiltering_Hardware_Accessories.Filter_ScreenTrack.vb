Imports WeltaRia.PKLibrary.CSSharedFunctions

Partial Public Class WindowQuestionFiltering_Hardware_Accessories : Inherits VSAPKLibrary


#Region "SCREEN"

 '  Date Written         :  October 05, 2011
 '  Purpose              :  This function filters out all of the quesitons in the Screen section.
 'PK_BASE
 Private Sub Filter_ScreenTrack(ByVal SourceWindow As AWindow, ByRef ScreenTrack As Question)
   ' Written On October 05, 2011

   'Do nothing if question does not exist
   If ScreenTrack Is Nothing Then Exit Sub

   'Get Unit Type, product line, Operation, Door Sill and Screen answers
   Dim Unit As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
   Dim IsSlidingDoor As Boolean = CC_IsSlidingDoor(SourceWindow)
   Dim IsExteriorDoor As Boolean = CC_IsExteriorDoor(SourceWindow)
   Dim IsFrenchHinged As Boolean = CC_IsFrenchHinged(SourceWindow)
   Dim IsVinyl As Boolean = CC_IsVinyl(SourceWindow)
   Dim IsAllStat As Boolean = CC_IsAllStat(SourceWindow)
   Dim Is4500 As Boolean = CC_Is4500(SourceWindow)
   Dim IsForgent As Boolean = CC_IsForgent(SourceWindow)
   Dim IsTiltTurn As Boolean = CC_IsTiltTurn(SourceWindow)
   Dim IsUserOnDevServer As Boolean = CC_IsUserOnDevServer(SourceWindow)
   Dim Operation As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True)
   Dim SillType As String = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)
   Dim Screen As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen", True)

   'Get Number of Panels Wide and Modify Panel Width answer
   Dim PanelAmount As Single
   ' With no window set, or no panel count question, PanelAmount stays 0. Then the Frame Only and
   ' Astragal Only cases can never show the question.
   If Not SourceWindow.ParentWindowset Is Nothing AndAlso Not SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
     PanelAmount = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
   End If
   Dim PanelAdjustment As Boolean = False
   Dim ModifyPanelWidths As Dimension = SourceWindow.Dimensions("Modify Panel Widths")
   ' Panel adjustment counts only when the dimension and its current answer are both visible and
   ' the answer is "Yes".
   If Not ModifyPanelWidths Is Nothing AndAlso ModifyPanelWidths.Visible AndAlso Not ModifyPanelWidths.CurrentAnswer Is Nothing AndAlso ModifyPanelWidths.CurrentAnswer.Visible AndAlso ModifyPanelWidths.CurrentAnswerBackendName = "Yes" Then PanelAdjustment = True

   'Filter out answer(s)
   If Not ScreenTrack Is Nothing Then
     ' VB And does not short-circuit, so every operand is evaluated even after one is already
     ' False.
     If Unit = "Frame Only" And PanelAmount > 1 And Not IsVinyl Then
       ' VB And binds tighter than Or, so this reads as IsSlidingDoor Or (exterior inswing door
       ' with an Aluminum or Adjustable Wood Cap sill, not AllStat). Sliding doors pass whatever
       ' their operation, sill or AllStat value.
       If IsSlidingDoor Or IsExteriorDoor And Operation = "Inswing" And (SillType = "Aluminum" Or SillType = "Adjustable Wood Cap") And Not IsAllStat Then
         ScreenTrack.Visible = True
         ' Ultra Series and VistaLuxe Collection sliding doors cannot answer No.
         If IsSlidingDoor And (SourceWindow.SeriesName = "Ultra Series" Or SourceWindow.SeriesName = "VistaLuxe Collection") Then ScreenTrack.Answers("No").Visible = False
       End If
     ElseIf Unit = "Astragal Only" And PanelAmount > 1 And Not IsVinyl Then
       If IsExteriorDoor And Operation = "Inswing" And (SillType = "Aluminum" Or SillType = "Adjustable Wood Cap") And Not IsAllStat And Not IsFrenchHinged Then
         ScreenTrack.Visible = True
       End If
     ElseIf (Unit = "Complete Unit" Or Unit = "Mull Kit") And IsExteriorDoor And Screen.Contains("Sliding Screen") And Not IsVinyl Then
       ScreenTrack.Visible = True
       ' The enclosing condition already requires a sliding screen, so No is always hidden in
       ' this branch.
       If Screen.Contains("Sliding Screen") Then ScreenTrack.Answers("No").Visible = False
     ElseIf (Unit = "Complete Unit" Or Unit = "Mull Kit") And (IsSlidingDoor And Screen <> "No Screen - No Prep") Then
       ScreenTrack.Visible = True
       ' Sliding doors that have any screen or prep other than "No Screen - No Prep" cannot
       ' answer No.
       ScreenTrack.Answers("No").Visible = False
     End If

     'If Panel Adjustment yes then do not allow yes on screen track
     If IsExteriorDoor And PanelAdjustment Then ScreenTrack.Answers.SetVisible(False, "Yes")
   End If

   'Do not show question on Forgent, or on 4500 Sliding Doors
   If IsForgent Or Is4500 And IsSlidingDoor Then
     ' The condition reads IsForgent Or (Is4500 And IsSlidingDoor). It runs after the answer
     ' filtering, so it overrides any Visible = True set above, and it comes before validation.
     ScreenTrack.Visible = False
   End If


   'Validate current question
   ValidateCurrentQuestion(ScreenTrack, SourceWindow)
 End Sub
 '  Date Written         :  April 02 2014
 '  Purpose              :  This function filters out all of the questions in the Screen Receiver Kit section.


 'PK_BASE
 Private Sub Filter_ScreenReceiverKit(ByVal SourceWindow As AWindow, ByRef ScreenReceiverKit As Question)
   ' April 02 2014
   If ScreenReceiverKit Is Nothing Then Exit Sub

   Dim WindowUnitType As String
   Dim IsVinyl As Boolean
   Dim Is4500 As Boolean
   Dim IsTiltTurn As Boolean
   Dim Screen As String
   Dim ScreenReceiverKitvalue As String
   Dim IsUserOnDevServer As Boolean

   'Get Window Unit Type
   WindowUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
   IsVinyl = CC_IsVinyl(SourceWindow)
   Is4500 = CC_Is4500(SourceWindow)
   IsTiltTurn = CC_IsTiltTurn(SourceWindow)
   IsUserOnDevServer = CC_IsUserOnDevServer(SourceWindow)
   'Get Screen Value 
   Screen = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen", True)
   'Get Screen Receiver Kit Value 
   ScreenReceiverKitvalue = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen Receiver Kit", True)

   'Show Screen Receiver Kit for a 4500 Tilt Turn Screen Only unit with a Screen
   If Not ScreenReceiverKit Is Nothing Then
     ' The Screen answer must be exactly "Screen". Values that only contain it do not qualify.
     If Is4500 And IsTiltTurn And WindowUnitType = "Screen Only" And Screen = "Screen" Then
       ScreenReceiverKit.Visible = True
     End If
   End If
   ' Validation runs whether or not the question was made visible.
   ValidateCurrentQuestion(ScreenReceiverKit, SourceWindow)

 End Sub
 '  When called, this function determines whether the Screen Hardware Color question is visible or not.


 'PK_BASE
 Private Sub Filter_ScreenHardwareColor(ByVal SourceWindow As AWindow, ByRef ScreenHardwareColor As Question, ByRef HardwareColor As Question)
   ' February 22, 2011
   'Do nothing if question does not exist
   If ScreenHardwareColor Is Nothing Then Exit Sub

   'Get IsAwning, is casement, and is french casement values
   Dim IsAwning As Boolean = CC_IsAwning(SourceWindow)
   Dim IsCasement As Boolean = CC_IsCasement(SourceWindow)
   Dim IsCasementBay As Boolean = CC_IsCasementBay(SourceWindow)
   Dim IsCasementBow As Boolean = CC_IsCasementBow(SourceWindow)
   Dim IsFrenchCasement As Boolean = CC_IsFrenchCasement(SourceWindow)

   'Get Unit Type, Hinging
   Dim UnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
   Dim Hinging As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)
   Dim Screen As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen", True)
   Dim DoorHardware As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True)
   Dim HardwareColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color", True)
   Dim IsVentingSidelite As Boolean = CC_IsVentingSidelite(SourceWindow)
   Dim IsStandAloneComponentPartsScreen As Boolean
   IsStandAloneComponentPartsScreen = CC_IsStandAloneComponentPartsScreen(SourceWindow)
   Dim ComponentParts As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Product", True)
   'Hardware colors chosen for the unit populate the screen hardware color

   'Filter out answer(s)
   If (IsAwning Or IsCasement Or IsFrenchCasement Or IsCasementBay Or IsCasementBow) And Screen = "Swinging Screen" And HardwareColorValue = "Custom Hardware Color" Then
     ' The checks down to the standalone component test only ever make the question visible.
     ' Nothing in this method hides it.
     ScreenHardwareColor.Visible = True
   End If
   ' This reads "Screen Only" Or (Complete Unit/Mull Kit with a No Lock door hardware or a custom
   ' hardware color). Either case also needs a venting sidelite and a swinging screen.
   If (UnitType = "Screen Only" Or (UnitType = "Complete Unit" Or UnitType = "Mull Kit") And (DoorHardware.Contains("No Lock") Or HardwareColorValue = "Custom Hardware Color")) And IsVentingSidelite And Screen = "Swinging Screen" Then
     ScreenHardwareColor.Visible = True
   End If
   If (IsCasement Or IsAwning Or IsFrenchCasement) And UnitType = "Screen Only" And Screen = "Swinging Screen" Then
     ScreenHardwareColor.Visible = True
   End If
   ' Standalone component swinging screens qualify unless the product also names a folding window
   ' or any door.
   If IsStandAloneComponentPartsScreen And ComponentParts.Contains("Swinging Screen") And Not (ComponentParts.Contains("Folding Window") Or ComponentParts.Contains("Door")) Then
     ScreenHardwareColor.Visible = True
   End If
   If Screen = "Swinging Screen" Then
     ' The current answer is not the same object as any entry in Answers. It is rebound to the
     ' entry with the same backend name, when that entry exists.
     If Not ScreenHardwareColor.CurrentAnswer Is Nothing AndAlso Not ScreenHardwareColor.Answers.Contains(ScreenHardwareColor.CurrentAnswer) Then
       If Not ScreenHardwareColor.Answers(ScreenHardwareColor.CurrentAnswerBackendName) Is Nothing Then ScreenHardwareColor.CurrentAnswer = ScreenHardwareColor.Answers(ScreenHardwareColor.CurrentAnswerBackendName)
     End If
     ' The unit's Natural Brass, Oil Rubbed or Satin Nickel hardware color is copied onto the
     ' screen, replacing any screen color already chosen. This happens only when the screen
     ' question offers that answer and the unit's hardware color is not empty.
     If Not HardwareColor Is Nothing AndAlso Not HardwareColor.CurrentAnswer Is Nothing AndAlso HardwareColor.CurrentAnswerBackendName = "Natural Brass" AndAlso HardwareColorValue <> "" AndAlso Not ScreenHardwareColor.Answers("Natural Brass") Is Nothing Then
       ScreenHardwareColor.CurrentAnswer = ScreenHardwareColor.Answers("Natural Brass")
     End If
     If Not HardwareColor Is Nothing AndAlso Not HardwareColor.CurrentAnswer Is Nothing AndAlso HardwareColor.CurrentAnswerBackendName = "Oil Rubbed" AndAlso HardwareColorValue <> "" AndAlso Not ScreenHardwareColor.Answers("Oil Rubbed") Is Nothing Then
       ScreenHardwareColor.CurrentAnswer = ScreenHardwareColor.Answers("Oil Rubbed")
     End If
     If Not HardwareColor Is Nothing AndAlso Not HardwareColor.CurrentAnswer Is Nothing AndAlso HardwareColor.CurrentAnswerBackendName = "Satin Nickel" AndAlso HardwareColorValue <> "" AndAlso Not ScreenHardwareColor.Answers("Satin Nickel") Is Nothing Then
       ScreenHardwareColor.CurrentAnswer = ScreenHardwareColor.Answers("Satin Nickel")
     End If
   End If
   'Validate current question
   ValidateCurrentQuestion(ScreenHardwareColor, Nothing)
 End Sub

 '  Date Written         :  July 27, 2011
 '  Purpose              :  This function determines whether Screen Mounting Location is visible.


 'PK_BASE
 Private Sub Filter_ScreenMountingLocation(ByVal SourceWindow As Window, ByRef ScreenMountingLocation As Question)
   ' Written On July 27, 2011

   'Do nothing if question does not exist
   If ScreenMountingLocation Is Nothing Then Exit Sub

   'Get Screen
   Dim Screen As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen", True)
   ' Only pleated retractable sliding screens change this question. For other screens, visibility
   ' is left untouched and the answer is still validated.
   If Screen.Contains("Pleated Retractable Sliding Screen") Then
     Dim IsFoldingDoorOrWindow As Boolean = CC_IsFoldingDoorOrWindow(SourceWindow)
     Dim IsMultiSlide As Boolean = CC_IsMultiSlide(SourceWindow)

     Dim WindowUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
     Dim FrameThickness As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Thickness", True)
     Dim DoorHardware As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True)
     Dim DoorHandleType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Handle Type", True)
     If IsFoldingDoorOrWindow Then
       ScreenMountingLocation.Visible = True
       'Hide answers
       ' Question may not have answers due to filtering
       If ScreenMountingLocation.Answers.Count > 0 Then ScreenMountingLocation.Answers.SetVisible(False, "Minimum Clearance (Typical for Flush Handle)")
       ' Answers may already be filtered away, so each hide checks the count first.
       If ScreenMountingLocation.Answers.Count > 0 Then ScreenMountingLocation.Answers.SetVisible(False, "Maximum Clearance (Typical for Lever Handle)")
       ' Frame is hidden when the door has locking hardware or a 2 1/4" frame. Empty door
       ' hardware counts the same as No Lock.
       If (Not DoorHardware.Contains("No Lock") And Not DoorHardware = "") Or FrameThickness = "2 1/4""" Then
         If ScreenMountingLocation.Answers.Count > 0 Then ScreenMountingLocation.Answers.SetVisible(False, "Frame")
       End If
     ElseIf IsMultiSlide AndAlso Not WindowUnitType = "Screen Only" Then
       ScreenMountingLocation.Visible = True
       'Hide answers
       If ScreenMountingLocation.Answers.Count > 0 Then ScreenMountingLocation.Answers.SetVisible(False, "Extension Jamb")
       If ScreenMountingLocation.Answers.Count > 0 Then ScreenMountingLocation.Answers.SetVisible(False, "Frame")
       If ScreenMountingLocation.Answers.Count > 0 Then ScreenMountingLocation.Answers.SetVisible(False, "Extension Jamb with Pocket")
       ' Lever handles also lose the minimum clearance answer, which leaves the maximum clearance
       ' answer.
       If DoorHandleType.Contains("Lever") Then
         If ScreenMountingLocation.Answers.Count > 0 Then ScreenMountingLocation.Answers.SetVisible(False, "Minimum Clearance (Typical for Flush Handle)")
       End If
     End If
   End If

   'Validate current question
   ValidateCurrentQuestion(ScreenMountingLocation, SourceWindow)
 End Sub

 '  Date Written         :  February 4, 2010
 '  Purpose              :  This function determines whether the Screen Operation question and its answers are visible or not.

 'PK_BASE
 Private Sub Filter_ScreenOperation(ByVal sourcewindow As Window, ByRef ScreenOperation As Question)
   ' Modification History:
   ' February 4, 2010 Changed names from "Hinged Left" to "Right", "Hinged Right" to "Left"
   ' February 4, 2010 Corrected behavior of French-only screenoperation for swing doors
   If ScreenOperation Is Nothing Then Exit Sub

   Dim IsFoldingDoorOrWindow As Boolean = CC_IsFoldingDoorOrWindow(sourcewindow)
   Dim IsMultiSlide As Boolean = CC_IsMultiSlide(sourcewindow)
   Dim IsExteriorDoor As Boolean = CC_IsExteriorDoor(sourcewindow)
   Dim Hinging As String = GetQuestionCurrentBackEndValue(sourcewindow, "Unit", "Hinging", True)
   Dim Operation As String = GetQuestionCurrentBackEndValue(sourcewindow, "Unit", "Operation", True)
   Dim FloatingPanels As String = GetQuestionCurrentBackEndValue(sourcewindow, "Unit", "Floating Panels", True)
   Dim NumberOfLeftPanels As String = GetQuestionCurrentBackEndValue(sourcewindow, "Unit", "Number of Left Panels", True)
   Dim NumberOfRightPanels As String = GetQuestionCurrentBackEndValue(sourcewindow, "Unit", "Number of Right Panels", True)
   Dim PrimaryPanel As String = GetQuestionCurrentBackEndValue(sourcewindow, "Unit", "Primary Panel", True)
   Dim Screen As String = GetQuestionCurrentBackEndValue(sourcewindow, "Hardware-Accessories", "Screen", True)
   Dim ScreenMountingLocation As String = GetQuestionCurrentBackEndValue(sourcewindow, "Hardware-Accessories", "Screen Mounting Location", True)

   'Show question for pleated retractable sliding screens
   If ((IsFoldingDoorOrWindow And ScreenMountingLocation <> "") Or IsMultiSlide) And Screen.Contains("Pleated Retractable Sliding Screen") Then
     ' The screen type is looked up only for pleated retractable screens. It affects only Double
     ' here and the retract answers below.
     Dim PleatedRetractableSlidingScreenType As String = CustomString("ReturnPleatedRetractableSlidingScreenType", sourcewindow.ParentCommon, sourcewindow)
     ScreenOperation.Visible = True
     ' Answers are hidden first so that only the flags set below decide what is offered.
     ScreenOperation.HideAllAnswers()

     'Set Default for Single, Single (Retracts Left) and Single (Retracts Right) answers to True
     Dim ShowSingleAnswer As Boolean = True
     Dim ShowSingleRetractsLeftAnswer As Boolean = True
     Dim ShowSingleRetractsRightAnswer As Boolean = True
     Dim ShowDoubleAnswer As Boolean = True


     If IsFoldingDoorOrWindow Then
       ' Folding units never offer Single. They offer at most one retract side plus Double.
       ShowSingleAnswer = False

       'Hide Double option if Genius ZigZag
       If PleatedRetractableSlidingScreenType = "Genius ZigZag" Then ShowDoubleAnswer = False

       'Filter Single (Retracts Left) and Single (Retracts Right) Answers
       If FloatingPanels <> "Yes" Then
         Dim NumberOfLeftPanelsInteger As Integer = 0
         Dim NumberOfRightPanelsInteger As Integer = 0

         ' A count that is not numeric or is empty stays 0. When both counts are 0 the tie rule
         ' decides from Primary Panel.
         If IsNumeric(NumberOfLeftPanels) Then NumberOfLeftPanelsInteger = NumberOfLeftPanels
         If IsNumeric(NumberOfRightPanels) Then NumberOfRightPanelsInteger = NumberOfRightPanels

         ' More right panels, or equal counts with a left primary panel, keep only Retracts
         ' Right. For example, 2 left and 3 right panels hide Retracts Left. 3 left and 2 right
         ' hide Retracts Right.
         If NumberOfRightPanelsInteger > NumberOfLeftPanelsInteger Or (NumberOfRightPanelsInteger = NumberOfLeftPanelsInteger And PrimaryPanel.Contains("Left")) Then
           ShowSingleRetractsLeftAnswer = False
         Else
           ShowSingleRetractsRightAnswer = False
         End If
       End If
     ElseIf IsMultiSlide Then
       ' Multi-slide units offer only Double. With a Genius ZigZag screen type, no answer is left
       ' visible.
       ShowSingleAnswer = False
       ShowSingleRetractsLeftAnswer = False
       ShowSingleRetractsRightAnswer = False
       'Hide Double option if Genius ZigZag
       If PleatedRetractableSlidingScreenType = "Genius ZigZag" Then ShowDoubleAnswer = False
     End If

     'Show Single Answer
     If ShowSingleAnswer Then ScreenOperation.Answers.SetVisible(True, "Single")
     'Show Single (Retracts Left) Answer
     If ShowSingleRetractsLeftAnswer Then ScreenOperation.Answers.SetVisible(True, "Single (Retracts Left)")
     'Show Single (Retracts Right) Answer
     If ShowSingleRetractsRightAnswer Then ScreenOperation.Answers.SetVisible(True, "Single (Retracts Right)")
     'Show Double Answer
     If ShowDoubleAnswer Then ScreenOperation.Answers.SetVisible(True, "Double")
   ElseIf IsExteriorDoor And Screen = "Swinging Screen" Then
     'Show question and don't show answer(s)
     ScreenOperation.Visible = True
     ' All answers start hidden. An outswing door, or any operation other than Inswing, leaves
     ' the question visible with no answers.
     ScreenOperation.HideAllAnswers()
     'If inswing show corrosponding answer
     If Operation = "Inswing" Then
       'Show answers
       If Hinging = "L" Then
         ' Hinging "L" shows "Hinged Right" and "R" shows "Hinged Left". Any other value,
         ' including empty, shows French.
         ScreenOperation.Answers.SetVisible(True, "Hinged Right")
       ElseIf Hinging = "R" Then
         ScreenOperation.Answers.SetVisible(True, "Hinged Left")
       Else
         ScreenOperation.Answers.SetVisible(True, "French")
       End If
     End If
   End If
   'Validate answers
   ValidateCurrentQuestion(ScreenOperation, Nothing)
 End Sub

 '  Date Written         :  August 5, 2011
 '  Purpose              :  This function determines whether Screen Division is visible and which answers are visible
 'PK_BASE
 Private Sub Filter_ScreenDivision(ByVal sourcewindow As Window, ByRef ScreenDivision As Question)
   '8/5/2011 Removed logic to hide Between Panels for anything other than Brio Pleated style screens
   'PK7258 VS10950 Filter Between Panels according to panel count 07/16/2012
   If ScreenDivision Is Nothing Then Exit Sub

   Dim IsFoldingDoorOrWindow As Boolean = CC_IsFoldingDoorOrWindow(sourcewindow)
   Dim IsMultiSlide As Boolean = CC_IsMultiSlide(sourcewindow)
   Dim Screen As String = GetQuestionCurrentBackEndValue(sourcewindow, "Hardware-Accessories", "Screen", True)
   Dim ScreenOperation As String = GetQuestionCurrentBackEndValue(sourcewindow, "Hardware-Accessories", "Screen Operation", True)
   Dim PleatedRetractableSlidingScreenType As String = CustomString("ReturnPleatedRetractableSlidingScreenType", sourcewindow.ParentCommon, sourcewindow)
   Dim ShowBetween As Boolean = False 'PK7258

   ' Between Panels answers can appear only for the Brio T-Kit and Brio L-Kit screen types. Every
   ' other type offers only Centered on Frame.
   If PleatedRetractableSlidingScreenType = "Brio T-Kit" Or PleatedRetractableSlidingScreenType = "Brio L-Kit" Then ShowBetween = True 'PK7258

   ' Division applies only to a Double pleated retractable screen on a folding or multi-slide
   ' unit. Otherwise visibility is left as it is and only validation runs.
   If (IsFoldingDoorOrWindow Or IsMultiSlide) And Screen.Contains("Pleated Retractable Sliding Screen") And ScreenOperation = "Double" Then
     'Show question with no answer visible
     ScreenDivision.Visible = True
     ScreenDivision.HideAllAnswers()

     For Each Answer As Answer In ScreenDivision.Answers
       Dim AnswerBE As String = Answer.BackendName
       If AnswerBE = "Centered on Frame" Then
         Answer.Visible = True
       ElseIf ShowBetween AndAlso AnswerBE.Contains("Between Panels ") Then 'PK7258
         ' A backend name such as "Between Panels 2 & 3" becomes "2 & 3". The trimmed first part,
         ' 2, is the straddle position.
         AnswerBE = Replace(AnswerBE, "Between Panels ", "")
         ' Answers that do not split into exactly two parts on "&", or whose first part is not
         ' numeric, stay hidden.
         If Split(AnswerBE, "&").Length = 2 Then
           Dim StraddleValues() As String = Split(AnswerBE, "&")
           Dim PosStraddle As String = Trim(StraddleValues(0))
           If IsNumeric(PosStraddle) Then
             Dim PosStraddleInt As Integer = CInt(PosStraddle)

             'Get WindowList from window
             Dim OpeningsWindowList As New WindowList
             ' The panel list is rebuilt for each Between Panels answer from the panel sub-units
             ' of this window.
             For Each sub_Window As Window In sourcewindow.SubUnits.GetByType(SubUnitTypes.Panel)
               OpeningsWindowList.Add(sub_Window)
             Next

             ' The answer is shown only when its position is below the panel count. With 4
             ' panels, positions 1 to 3 can show and position 4 stays hidden.
             If PosStraddleInt < OpeningsWindowList.Count Then
               For i As Integer = 0 To OpeningsWindowList.Count - 1
                 ' Only the iteration where i + 1 equals the position can match, so at most one
                 ' check shows the answer.
                 If PosStraddleInt = i + 1 AndAlso Not OpeningsWindowList(i + 1) Is Nothing Then
                   Answer.Visible = True
                   Exit For
                 End If
               Next
             End If
           End If
         End If
       End If
     Next
   End If
   'Validate current question
   ValidateCurrentQuestion(ScreenDivision, Nothing)
 End Sub

 '  Purpose              :      This function determines whether or not to filter out screen hinge preparation options

 'PK_BASE
 Private Sub Filter_ScreenHingePrep(ByVal SourceWindow As AWindow, ByRef ScreenHingePrep As Question)
   ' 4/14/09 : These are not "hinging" options, these are "prep" options!
   'Do nothing if question does not exist
   If ScreenHingePrep Is Nothing Then Exit Sub

   'Initialize Variables
   Dim ComponentParts As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Product", True)
   Dim IsStandAloneComponentPartsScreen As Boolean = CC_IsStandAloneComponentPartsScreen(SourceWindow)

   'Filter out answer(s)
   If IsStandAloneComponentPartsScreen AndAlso Not ScreenHingePrep Is Nothing Then
     ' Only "Exterior Door" is excluded here. Other door products that contain "Swinging Screen"
     ' still show the question.
     If ComponentParts.Contains("Swinging Screen") And Not ComponentParts.Contains("Exterior Door") Then
       ScreenHingePrep.Visible = True
     End If
   End If
   'Validate current question
   ValidateCurrentQuestion(ScreenHingePrep, SourceWindow)
 End Sub

 'PK_BASE
 Private Sub Filter_SwingScreenHardware(ByVal SourceWindow As AWindow, ByRef SwingScreenHardware As Question)
   ' 4/14/09 : These are not "hinging" options, these are "hardware" options!
   'Do nothing if question does not exist
   If SwingScreenHardware Is Nothing Then Exit Sub

   'Initialize Variables
   Dim ComponentParts As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Product", True)
   Dim IsStandAloneComponentPartsScreen As Boolean = CC_IsStandAloneComponentPartsScreen(SourceWindow)

   'Filter out answer(s)
   If IsStandAloneComponentPartsScreen AndAlso Not SwingScreenHardware Is Nothing Then
     If ComponentParts.Contains("Swinging Screen") And Not ComponentParts.Contains("Exterior Door") Then
       SwingScreenHardware.Visible = True
     End If
   End If
   'Validate current question
   ValidateCurrentQuestion(SwingScreenHardware, SourceWindow)
 End Sub

#End Region

End Class
