' Fills a quotation ID question from the loaded quote number, and filters the answers of three
' unit questions: replacement component part type, component part, and replacement component part.
' The type filter reads the "Replacement Item", "Component Part Type" and "For Which Mull Group"
' answers. It walks the parent window group's mull groups to find the chosen one, then asks
' library class 1003 for a group name and a table check per answer to decide which part types stay
' visible. The two part filters read the chosen part type, look up each answer in attribute table
' "292" keyed by that group name, and move some single-side or sized hinge selections onto generic
' or paired answers. Every filter calls ValidateCurrentQuestion on its question only after all of
' its visibility and answer changes are made.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports WeltaRia.WindowClassLibrary

Partial Public Class WindowQuestionFiltering_Service
	Inherits WeltaRia.VSAPKLibrary

#Region " Filtering Code "

       ''' <summary>
       ''' Copies the quote number's text into the question's current string value. The question is
       ''' left untouched when it is Nothing, when no library object or quote is loaded, or when the
       ''' number's text is empty, so any value it already holds is kept.
       ''' </summary>
       Private Sub SetQuotationID(ByVal SourceWindow As AWindow, ByRef oQuotationID As WeltaRia.Question)
           If oQuotationID Is Nothing Then Exit Sub

           ' AndAlso short-circuits, so Quote is read only when LibraryObject exists and
           ' QuoteNumber only when Quote exists.
           If Not (Me.LibraryObject Is Nothing) AndAlso Not (Me.LibraryObject.Quote Is Nothing) Then
               ' start Data Model 35 development 2/21/17 - Format number
               If Me.LibraryObject.Quote.QuoteNumber.ToString <> "" Then oQuotationID.CurrentStringValue = Me.LibraryObject.Quote.QuoteNumber.ToString
               ' end Data Model 35 development 2/21/17
           End If
       End Sub


       ''' <summary>
       ''' Narrows the replacement component part type answers in three stages. First, for a kit (or
       ''' parts sourced from the unit), it shows the question and limits it to an existing part
       ''' type choice, or to PDL Kit for Vivante. Second, when a mull group is chosen for kit or
       ''' parts, it sets one flag per type from the windows of that group and hides every unflagged
       ''' answer. Last, it applies door or window defaults for parts, then hides Hardware, Other
       ''' Component and Weatherstrip by series.
       ''' </summary>
       Private Sub Copy1003_FilterComponentPartType(ByVal SourceWindow As AWindow, ByRef ReplacementComponentPartType As WeltaRia.Question)
           If (ReplacementComponentPartType Is Nothing) Then Exit Sub

           ' The "Replacement Item" answer is read here and read again later as
           ' SelectedReplacementItem; both hold the same value.
           Dim SelectedComponentPartKit As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Item", True)

           ' All series and context flags are read once up front, before any visibility is
           ' changed.
           Dim bIsVistaLuxe As Boolean = CC_IsVistaLuxe(SourceWindow)
           Dim bIsVivante As Boolean = CC_IsVivante(SourceWindow)
           Dim bIsMultiSlide As Boolean = CC_IsMultiSlide(SourceWindow)
           Dim bIsWindquest As Boolean = CC_IsWindquest(SourceWindow)
           Dim bIsLatitude As Boolean = CC_IsLatitude(SourceWindow)
           Dim bIsComponentPartsFromUnit As Boolean = CC_IsComponentPartsFromUnit(SourceWindow)
           Dim bIsVinyl As Boolean = CC_IsVinyl(SourceWindow)
           Dim bIsUserOnDevServer As Boolean = CC_IsUserOnDevServer(SourceWindow)

           Dim SelectedComponentPartType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part Type", True)

           ' A kit always shows the question, but "Parts" shows it here only when the parts come
           ' from the unit. Example: "Parts" with CC_IsComponentPartsFromUnit False skips this
           ' block, though the later non-vinyl Parts branch may still show the question. VB's Or
           ' evaluates both sides.
           If SelectedComponentPartKit = "Component Part Kit" Or (SelectedComponentPartKit = "Parts" And bIsComponentPartsFromUnit) Then
               ReplacementComponentPartType.Visible = True
               ' A type already chosen on the unit narrows the list to that single answer.
               If SelectedComponentPartType <> "" Then
                   ReplacementComponentPartType.HideAllAnswers()
                   ReplacementComponentPartType.Answers.SetVisible(True, SelectedComponentPartType)
               Else
                   ' With no type chosen, a Vivante unit is limited to PDL Kit; every other series
                   ' keeps its current answer visibility here.
                   If bIsVivante = True Then
                       ReplacementComponentPartType.HideAllAnswers()
                       If ReplacementComponentPartType.Answers("PDL Kit") IsNot Nothing Then
                           ReplacementComponentPartType.Answers("PDL Kit").Visible = True
                       End If
                   End If
               End If
           End If


           ' The mull group number arrives as text, for example "2"; an empty value skips the
           ' whole group scan and the hiding pass that follows it.
           Dim SelectedGroup As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "For Which Mull Group", True)

           ' lookup by component type
           Dim bPartKitExteriorCasingAccessories As Boolean = False
           Dim bPartKitInteriorCasingAccessories As Boolean = False
           Dim bPartKitExtensionJambs As Boolean = False
           Dim bPartKitHardware As Boolean = False
           Dim bPartKitWeatherstrip As Boolean = False
           Dim bPartKitGlazingBead As Boolean = False
           Dim bPartKitFrameComponents As Boolean = False
           Dim bPartKitSashComponents As Boolean = False
           Dim bPartKitStops As Boolean = False
           Dim bPartKitOperatorCover As Boolean = False
           Dim bPartKitStopsOpCover As Boolean = False
           Dim bPartKitPDLKit As Boolean = False
           Dim bPartKitOtherComponent As Boolean = False
           Dim bPartKitADARampKit As Boolean = False
           Dim bPartKitSaddleOnly As Boolean = False

           Dim bPartsDoorHandleSets As Boolean = False
           Dim bPartsDoorHinges As Boolean = False
           Dim bPartsDoorStrikes As Boolean = False
           Dim bPartsDoorLockingHardware As Boolean = False
           Dim bPartsWindowOperatingHardware As Boolean = False
           Dim bPartsDoorWeatherstrip As Boolean = False
           Dim bPartsWindowWeatherstrip As Boolean = False

           ' Set once the selected group's windows have been processed, so the outer mull-group
           ' loop can stop.
           Dim bPartKitAllDone As Boolean = False

           Dim SelectedReplacementItem As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Item", True)
           If SelectedReplacementItem = "Component Part Kit" Or SelectedReplacementItem = "Parts" Then
               If SelectedGroup <> "" Then
                   ' don't exclusively use the type of the first window
                   '   find mullgroup, loop through windows until a group is found in each window
                   '   if none found for a what window, test it by component type
                   Dim mgTotal As Object = 0

                   ' Collects every window of each sub-mull group already counted. A later mull
                   ' group whose first window is in this list does not advance the count.
                   Dim FnishedWindows As New WindowList
                   For Each oSMD As MullWindowGroups In SourceWindow.ParentWindowset.ParentWindowGroup.mullWindowGroups
                       ' A mull group's sub-mull group is found through its first window only.
                       Dim thisSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oSMD.Windows(0))
                       Dim dontCount As Boolean = False
                       ' Reference identity (Is) over the collected windows decides whether this
                       ' group's first window was already counted.
                       For Each tmpWin As WeltaRia.AWindow In FnishedWindows
                           If tmpWin Is oSMD.Windows(0) Then
                               dontCount = True
                           End If
                       Next

                       If Not dontCount Then
                           mgTotal += 1
                           FnishedWindows.AddRange(thisSMG.WIDs)
                       End If
                       ' Example with SelectedGroup "2": the first group counts as 1 and does not
                       ' match. A second group whose first window was already collected leaves the
                       ' count at 1. The next new group makes it 2, matches, and its windows are
                       ' scanned. The comparison also runs for uncounted groups.
                       If mgTotal = CInt(SelectedGroup) Then

                           ' In kit mode the flags accumulate across windows, so a type that
                           ' passes for any window in the group stays visible. In parts mode the
                           ' door/window reset after each passing answer overwrites flags, so the
                           ' last window processed decides them.
                           For Each ThisWindow As Window In thisSMG.WIDs

                               ' A window without a Unit group or this question adds no flags but
                               ' still marks the group as done.
                               If Not ThisWindow.QuestionGroups("Unit") Is Nothing AndAlso Not ThisWindow.QuestionGroups("Unit").Questions("Replacement Component Part Type") Is Nothing Then
                                   For Each oAnswer As WeltaRia.Answer In ThisWindow.QuestionGroups("Unit").Questions("Replacement Component Part Type").Answers
                                       ' Library class 1003 returns a group name for this window,
                                       ' its sub-mull group and the answer's backend name. An
                                       ' empty name or "-" means no group, and the answer adds no
                                       ' flag.
                                       Dim strGroupName As String = CStr(LibraryObject.RunPKLibraryClassFunction(1003, "WindowQuestionFiltering_Unit", "FilterComponentPart_GetGroupName", ThisWindow, thisSMG, oAnswer.BackendName, ""))

                                       If strGroupName <> "" And strGroupName <> "-" Then
                                           ' Only a True table check for the group name and answer
                                           ' name sets that answer's flag.
                                           If CBool(LibraryObject.RunPKLibraryClassFunction(1003, "WindowQuestionFiltering_Unit", "FilterComponentPartType_TableCheck", strGroupName, oAnswer.BackendName)) = True Then
                                               If SelectedReplacementItem = "Component Part Kit" Then
                                                   ' Names not listed here leave the flags as they
                                                   ' were. Door and window parts names stay False in
                                                   ' kit mode and are hidden afterwards.
                                                   Select Case oAnswer.BackendName
                                                       Case "Exterior Casing/Accessories"
                                                           bPartKitExteriorCasingAccessories = True
                                                       Case "Interior Casing/Accessories"
                                                           bPartKitInteriorCasingAccessories = True
                                                       Case "Extension Jambs"
                                                           bPartKitExtensionJambs = True
                                                       Case "Hardware"
                                                           bPartKitHardware = True
                                                       Case "Weatherstrip"
                                                           bPartKitWeatherstrip = True
                                                       Case "Glazing Bead"
                                                           bPartKitGlazingBead = True
                                                       Case "Saddle Only"
                                                           bPartKitSaddleOnly = True
                                                       Case "Frame Components"
                                                           bPartKitFrameComponents = True
                                                       Case "Sash Components"
                                                           bPartKitSashComponents = True
                                                       Case "Stops"
                                                           bPartKitStops = True
                                                       Case "Operator Cover"
                                                           bPartKitOperatorCover = True
                                                       Case "Stops/Operator Cover"
                                                           bPartKitStopsOpCover = True
                                                       Case "PDL Kit"
                                                           bPartKitPDLKit = True
                                                       Case "Other Component"
                                                           bPartKitOtherComponent = True
                                                       Case "ADA Ramp Kit"
                                                           bPartKitADARampKit = True
                                                   End Select
                                               ElseIf SelectedReplacementItem = "Parts" Then
                                                   ' The parts names are matched only when "Parts" is
                                                   ' selected; kit names stay False in that mode and
                                                   ' are hidden afterwards.
                                                   Select Case oAnswer.BackendName
                                                       Case "Door Handle Sets"
                                                           bPartsDoorHandleSets = True
                                                       Case "Door Hinges"
                                                           bPartsDoorHinges = True
                                                       Case "Door Strikes"
                                                           bPartsDoorStrikes = True
                                                       Case "Door Locking Hardware"
                                                           bPartsDoorLockingHardware = True
                                                       Case "Window Operating Hardware"
                                                           bPartsWindowOperatingHardware = True
                                                       Case "Door Weatherstrip"
                                                           bPartsDoorWeatherstrip = True
                                                       Case "Window Weatherstrip"
                                                           bPartsWindowWeatherstrip = True
                                                   End Select
                                                   ' Runs after every passing parts answer. Example: on
                                                   ' a window, a passing "Door Hinges" sets its flag
                                                   ' and then clears it at once, while window
                                                   ' weatherstrip and operating hardware are forced
                                                   ' True even if their own checks failed. Door locking
                                                   ' hardware is not cleared. On a door, both window
                                                   ' flags are cleared.
                                                   If CC_IsWindow(ThisWindow) = True Then
                                                       bPartsDoorWeatherstrip = False
                                                       bPartsDoorHandleSets = False
                                                       bPartsDoorHinges = False
                                                       bPartsDoorStrikes = False
                                                       bPartsWindowWeatherstrip = True
                                                       bPartsWindowOperatingHardware = True
                                                   Else
                                                       bPartsWindowOperatingHardware = False
                                                       bPartsWindowWeatherstrip = False
                                                   End If

                                               End If
                                           End If
                                       End If
                                   Next
                               End If
                               ' Set after every window of the matching group, whether or not that
                               ' window had the question.
                               bPartKitAllDone = True
                           Next
                       End If
                       ' Stops scanning further mull groups once the selected group's windows are
                       ' done.
                       If bPartKitAllDone = True Then Exit For
                   Next

                   ' This pass only hides answers, never shows them, so anything hidden in the
                   ' first stage stays hidden. Case Else hides any answer whose backend name has
                   ' no flag at all.
                   For Each oAnswer As WeltaRia.Answer In ReplacementComponentPartType.Answers
                       Select Case oAnswer.BackendName
                           Case "Exterior Casing/Accessories"
                               If bPartKitExteriorCasingAccessories = False Then oAnswer.Visible = False
                           Case "Interior Casing/Accessories"
                               If bPartKitInteriorCasingAccessories = False Then oAnswer.Visible = False
                           Case "Extension Jambs"
                               If bPartKitExtensionJambs = False Then oAnswer.Visible = False
                           Case "Hardware"
                               If bPartKitHardware = False Then oAnswer.Visible = False
                           Case "Weatherstrip"
                               If bPartKitWeatherstrip = False Then oAnswer.Visible = False
                           Case "Glazing Bead"
                               If bPartKitGlazingBead = False Then oAnswer.Visible = False
                           Case "Frame Components"
                               If bPartKitFrameComponents = False Then oAnswer.Visible = False
                           Case "Sash Components"
                               If bPartKitSashComponents = False Then oAnswer.Visible = False
                           Case "Stops"
                               If bPartKitStops = False Then oAnswer.Visible = False
                           Case "Operator Cover"
                               If bPartKitOperatorCover = False Then oAnswer.Visible = False
                           Case "Stops/Operator Cover"
                               If bPartKitStopsOpCover = False Then oAnswer.Visible = False
                           Case "PDL Kit"
                               If bPartKitPDLKit = False Then oAnswer.Visible = False
                           Case "Other Component"
                               If bPartKitOtherComponent = False Then oAnswer.Visible = False
                           Case "ADA Ramp Kit"
                               If bPartKitADARampKit = False Then oAnswer.Visible = False
                           Case "Saddle Only"
                               If bPartKitSaddleOnly = False Then oAnswer.Visible = False
                           Case "Door Handle Sets"
                               If bPartsDoorHandleSets = False Then oAnswer.Visible = False
                           Case "Door Hinges"
                               If bPartsDoorHinges = False Then oAnswer.Visible = False
                           Case "Door Strikes"
                               If bPartsDoorStrikes = False Then oAnswer.Visible = False
                           Case "Door Locking Hardware"
                               If bPartsDoorLockingHardware = False Then oAnswer.Visible = False
                           Case "Window Operating Hardware"
                               If bPartsWindowOperatingHardware = False Then oAnswer.Visible = False
                           Case "Door Weatherstrip"
                               If bPartsDoorWeatherstrip = False Then oAnswer.Visible = False
                           Case "Window Weatherstrip"
                               If bPartsWindowWeatherstrip = False Then oAnswer.Visible = False
                           Case Else
                               oAnswer.Visible = False
                       End Select
                   Next
               End If
               ' For non-vinyl units outside the "Parts" series, a Parts selection overrides the
               ' group-based result. HideAllAnswers resets everything, then either the chosen type
               ' or a default door or window set is shown. Example: a door unit with no chosen
               ' type shows the five door answers that exist.
               If bIsVinyl = False And SourceWindow.SeriesName <> "Parts" Then
                   If SelectedReplacementItem = "Parts" Then
                       ReplacementComponentPartType.Visible = True
                       ReplacementComponentPartType.HideAllAnswers()

                       ' AndAlso skips the answer lookup when no type is chosen. A chosen type
                       ' that is not among the answers falls through to the defaults.
                       If SelectedComponentPartType <> "" AndAlso ReplacementComponentPartType.Answers(SelectedComponentPartType) IsNot Nothing Then
                           ReplacementComponentPartType.Answers.SetVisible(True, SelectedComponentPartType)
                       Else
                           If CC_IsWindow(SourceWindow) = False Then
                               If ReplacementComponentPartType.Answers("Door Handle Sets") IsNot Nothing Then ReplacementComponentPartType.Answers("Door Handle Sets").Visible = True
                               If ReplacementComponentPartType.Answers("Door Hinges") IsNot Nothing Then ReplacementComponentPartType.Answers("Door Hinges").Visible = True
                               If ReplacementComponentPartType.Answers("Door Locking Hardware") IsNot Nothing Then ReplacementComponentPartType.Answers("Door Locking Hardware").Visible = True
                               If ReplacementComponentPartType.Answers("Door Strikes") IsNot Nothing Then ReplacementComponentPartType.Answers("Door Strikes").Visible = True
                               If ReplacementComponentPartType.Answers("Door Weatherstrip") IsNot Nothing Then ReplacementComponentPartType.Answers("Door Weatherstrip").Visible = True
                           Else
                               If ReplacementComponentPartType.Answers("Window Operating Hardware") IsNot Nothing Then ReplacementComponentPartType.Answers("Window Operating Hardware").Visible = True
                               If ReplacementComponentPartType.Answers("Window Weatherstrip") IsNot Nothing Then ReplacementComponentPartType.Answers("Window Weatherstrip").Visible = True
                           End If
                       End If
                   End If
               End If
           End If
           ' Runs for every Replacement Item value, even empty: Hardware and Other Component stay
           ' visible only on Windquest or Latitude units.
           If bIsWindquest = False And bIsLatitude = False Then
               ReplacementComponentPartType.Answers.SetVisible(False, "Hardware")
               ReplacementComponentPartType.Answers.SetVisible(False, "Other Component")
           End If

           ' Weatherstrip is always hidden last, overriding any earlier step that showed it.
           ReplacementComponentPartType.Answers.SetVisible(False, "Weatherstrip")
           ' Validation follows every visibility change made above.
           ValidateCurrentQuestion(ReplacementComponentPartType)
       End Sub

       ''' <summary>
       ''' Once a replacement component part type is chosen, shows the component part question. When
       ''' the window has a ParentCommon and a sub-mull group, only answers that the "292" attribute
       ''' lookup approves stay visible. Then it sets visibility for Stops/Operator Cover by the
       ''' internal flag and moves some current answers onto generic or paired ones. With no type
       ''' chosen, it only validates.
       ''' </summary>
       Private Sub Copy1003_FilterComponentPart(ByVal SourceWindow As AWindow, ByRef ComponentPart As WeltaRia.Question)
           If (ComponentPart Is Nothing) Then Exit Sub

           Dim sReplacementComponentPartType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Component Part Type", True)
           Dim bIsInternal As Boolean = CC_IsInternal(SourceWindow)
           Dim bIsVinyl As Boolean = CC_IsVinyl(SourceWindow)

           ' The type is read from the unit's current backend value, so this filter depends on the
           ' replacement component part type already being set.
           If sReplacementComponentPartType <> "" Then
               ComponentPart.Visible = True
               If Not SourceWindow.ParentCommon Is Nothing Then
                   ' Without a sub-mull group the answers are neither hidden nor looked up, and
                   ' their current visibility stands.
                   Dim oSMD As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(SourceWindow)
                   If (Not oSMD Is Nothing) Then
                       ComponentPart.HideAllAnswers()
                       ' Holds four parameters (indexes 0 to 3) in the same order the type filter
                       ' passes them one by one. The selected part type takes the answer-name
                       ' position, and the last entry is empty.
                       Dim oParams(3) As Object
                       oParams(0) = SourceWindow
                       oParams(1) = oSMD
                       oParams(2) = sReplacementComponentPartType
                       oParams(3) = ""
                       Dim sGroupName As String = CStr(LibraryObject.RunPKLibraryClassFunction(1003, "WindowQuestionFiltering_Unit", "FilterComponentPart_GetGroupName", oParams))
                       For Each ComponentPartAnswer As WeltaRia.Answer In ComponentPart.Answers
                           ' The lookup result is text. "True", or any value containing "::",
                           ' shows the answer; anything else, including empty, leaves it hidden
                           ' after HideAllAnswers.
                           Dim bIsVisible As String = CommonConstants.PK_LookupAttribute(SourceWindow, "292", sGroupName, sReplacementComponentPartType, ComponentPartAnswer.BackendName)
                           If bIsVisible = "True" Or bIsVisible.Contains("::") Then
                               ComponentPartAnswer.Visible = True
                           End If
                       Next
                   End If
               End If

               ' For Stops/Operator Cover only, the internal flag alone decides visibility,
               ' overriding the Visible = True set above. Other types are unaffected.
               If bIsInternal And sReplacementComponentPartType = "Stops/Operator Cover" Then
                   ComponentPart.Visible = True
               ElseIf bIsInternal = False And sReplacementComponentPartType = "Stops/Operator Cover" Then
                   ComponentPart.Visible = False
               End If
               If Not ComponentPart Is Nothing AndAlso Not ComponentPart.CurrentAnswer Is Nothing Then
                   ' Sized hinge arm answers are moved onto the generic "Hinge Arm" when it
                   ' exists; "" inside the string literal is an escaped inch mark. The move
                   ' happens whether or not the target answer is visible.
                   If ComponentPart.CurrentAnswerBackendName = "10"" Egress Hinge Arm" Or ComponentPart.CurrentAnswerBackendName = "10"" Hinge Arm" Or ComponentPart.CurrentAnswerBackendName = "13"" Hinge Arm" Then
                       If Not ComponentPart.Answers("Hinge Arm") Is Nothing Then ComponentPart.CurrentAnswer = ComponentPart.Answers("Hinge Arm")
                   End If
               End If
               If Not ComponentPart Is Nothing AndAlso Not ComponentPart.CurrentAnswer Is Nothing Then
                   ' A lower-left or upper-left hinge arm becomes the pair answer when one exists.
                   ' Each check re-reads the current answer, so the moves run one after another.
                   If ComponentPart.CurrentAnswerBackendName = "Hinge Arm LL" Or ComponentPart.CurrentAnswerBackendName = "Hinge Arm UL" Then
                       If Not ComponentPart.Answers("Hinge Arm Pair") Is Nothing Then ComponentPart.CurrentAnswer = ComponentPart.Answers("Hinge Arm Pair")
                   End If
               End If
               If Not ComponentPart Is Nothing AndAlso Not ComponentPart.CurrentAnswer Is Nothing Then
                   ' Single-side hinge tracks likewise move onto "Hinge Track Pair" when it
                   ' exists.
                   If ComponentPart.CurrentAnswerBackendName = "Hinge Track LL" Or ComponentPart.CurrentAnswerBackendName = "Hinge Track UL" Then
                       If Not ComponentPart.Answers("Hinge Track Pair") Is Nothing Then ComponentPart.CurrentAnswer = ComponentPart.Answers("Hinge Track Pair")
                   End If
               End If
               ' Only vinyl units move an Operator Bracket selection onto "Stud Bracket".
               If Not ComponentPart Is Nothing AndAlso Not ComponentPart.CurrentAnswer Is Nothing AndAlso ComponentPart.CurrentAnswerBackendName = "Operator Bracket" AndAlso bIsVinyl Then
                   If Not ComponentPart.Answers("Stud Bracket") Is Nothing Then ComponentPart.CurrentAnswer = ComponentPart.Answers("Stud Bracket")
               End If
           End If

           ' Validation runs even when no part type is chosen and nothing above changed.
           ValidateCurrentQuestion(ComponentPart)
       End Sub


       ''' <summary>
       ''' Filters the replacement component part answers using the same type, group name and "292"
       ''' lookup as the component part filter. Here the Stops/Operator Cover visibility rule
       ''' applies only when the window has a ParentCommon. After validation, the question is passed
       ''' to Copy1003_LockUnitComponentPartAnswers.
       ''' </summary>
       Private Sub Copy1003_FilterReplacementComponentPart(ByVal SourceWindow As AWindow, ByRef ReplacementComponentPart As WeltaRia.Question)
           If (ReplacementComponentPart Is Nothing) Then Exit Sub

           Dim sReplacementComponentPartType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Component Part Type", True)
           Dim bIsInternal As Boolean = CC_IsInternal(SourceWindow)
           Dim bIsVinyl As Boolean = CC_IsVinyl(SourceWindow)

           If sReplacementComponentPartType <> "" Then
               ReplacementComponentPart.Visible = True
               If Not SourceWindow.ParentCommon Is Nothing Then
                   Dim oSMD As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(SourceWindow)
                   If (Not oSMD Is Nothing) Then
                       ' All answers are hidden first, so only those approved by the lookup below
                       ' become visible.
                       ReplacementComponentPart.HideAllAnswers()
                       Dim oParams(3) As Object
                       oParams(0) = SourceWindow
                       oParams(1) = oSMD
                       oParams(2) = sReplacementComponentPartType
                       oParams(3) = ""
                       ' The group name comes from the same FilterComponentPart_GetGroupName call,
                       ' keyed by the selected part type rather than an answer name.
                       Dim sGroupName As String = CStr(LibraryObject.RunPKLibraryClassFunction(1003, "WindowQuestionFiltering_Unit", "FilterComponentPart_GetGroupName", oParams))
                       For Each ComponentPartAnswer As WeltaRia.Answer In ReplacementComponentPart.Answers
                           ' Visibility uses the same rule as the component part filter: "True" or
                           ' a value containing "::" shows the answer.
                           Dim bIsVisible As String = CommonConstants.PK_LookupAttribute(SourceWindow, "292", sGroupName, sReplacementComponentPartType, ComponentPartAnswer.BackendName)
                           If bIsVisible = "True" Or bIsVisible.Contains("::") Then
                               ComponentPartAnswer.Visible = True
                           End If
                       Next
                   End If

                   ' This rule sits inside the ParentCommon check, so without a ParentCommon the
                   ' question stays visible for Stops/Operator Cover.
                   If bIsInternal And sReplacementComponentPartType = "Stops/Operator Cover" Then
                       ReplacementComponentPart.Visible = True
                   ElseIf bIsInternal = False And sReplacementComponentPartType = "Stops/Operator Cover" Then
                       ReplacementComponentPart.Visible = False
                   End If
               End If
               ' The answer moves run whether or not a ParentCommon exists, once a part type is
               ' chosen.
               If Not ReplacementComponentPart Is Nothing AndAlso Not ReplacementComponentPart.CurrentAnswer Is Nothing Then
                   If ReplacementComponentPart.CurrentAnswerBackendName = "10"" Egress Hinge Arm" Or ReplacementComponentPart.CurrentAnswerBackendName = "10"" Hinge Arm" Or ReplacementComponentPart.CurrentAnswerBackendName = "13"" Hinge Arm" Then
                       If Not ReplacementComponentPart.Answers("Hinge Arm") Is Nothing Then ReplacementComponentPart.CurrentAnswer = ReplacementComponentPart.Answers("Hinge Arm")
                   End If
               End If
               ' Left- and right-specific hinge arms are combined into the pair answer when it is
               ' offered.
               If Not ReplacementComponentPart Is Nothing AndAlso Not ReplacementComponentPart.CurrentAnswer Is Nothing Then
                   If ReplacementComponentPart.CurrentAnswerBackendName = "Hinge Arm LL" Or ReplacementComponentPart.CurrentAnswerBackendName = "Hinge Arm UL" Then
                       If Not ReplacementComponentPart.Answers("Hinge Arm Pair") Is Nothing Then ReplacementComponentPart.CurrentAnswer = ReplacementComponentPart.Answers("Hinge Arm Pair")
                   End If
               End If
               ' The same pairing applies to hinge tracks.
               If Not ReplacementComponentPart Is Nothing AndAlso Not ReplacementComponentPart.CurrentAnswer Is Nothing Then
                   If ReplacementComponentPart.CurrentAnswerBackendName = "Hinge Track LL" Or ReplacementComponentPart.CurrentAnswerBackendName = "Hinge Track UL" Then
                       If Not ReplacementComponentPart.Answers("Hinge Track Pair") Is Nothing Then ReplacementComponentPart.CurrentAnswer = ReplacementComponentPart.Answers("Hinge Track Pair")
                   End If
               End If
               ' The operator bracket move applies only to vinyl units and only when a "Stud
               ' Bracket" answer exists.
               If Not ReplacementComponentPart Is Nothing AndAlso Not ReplacementComponentPart.CurrentAnswer Is Nothing AndAlso ReplacementComponentPart.CurrentAnswerBackendName = "Operator Bracket" AndAlso bIsVinyl Then
                   If Not ReplacementComponentPart.Answers("Stud Bracket") Is Nothing Then ReplacementComponentPart.CurrentAnswer = ReplacementComponentPart.Answers("Stud Bracket")
               End If
           End If

           ' Copy1003_LockUnitComponentPartAnswers receives the question only after validation, so
           ' it sees the final visibility and current answer.
           ValidateCurrentQuestion(ReplacementComponentPart)
           ' 119438 fix for slide doors - if this table changes this line may need at least partial copy
           Copy1003_LockUnitComponentPartAnswers(SourceWindow, ReplacementComponentPart)

       End Sub

#End Region

End Class
