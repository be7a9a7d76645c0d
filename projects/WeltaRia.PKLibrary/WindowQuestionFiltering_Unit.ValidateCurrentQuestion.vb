' Validates and filters one configurator question, then may work out a default answer for it.
' Every non-Nothing question first goes through shared validation and then standard filtering.
' When a source window is supplied and the question is marked as answered through dynamic
' defaulting, a single local string collects the default. A glass sub-unit block runs first; if it
' leaves the string empty, a Select Case on the question's BackendName picks a rule. Most rules
' first ask DynamicDefaulting_IsDynamicDefaultingAllowed with a number, then read answers on the
' window, its root ancestor or its mulled neighbours. The string is finally handed to
' DynamicDefaulting_SetDynamicDefault.
Partial Public Class WindowQuestionFiltering_Unit
    Inherits WeltaRia.VSAPKLibrary

#Region " ValidateCurrentQuestion() "
    ''' <summary>
    ''' Determine whether the Current question is being answered by Validate Logic, Default Logic, or
    '''  Filtering logic and whether to Apply Standard Validation and Standard Filtering.
    ''' </summary>
    ''' <param name="oQ"></param>
    ''' <remarks></remarks>
    Private Sub ValidateCurrentQuestion(ByRef oQ As WeltaRia.Question, Optional ByVal SourceWindow As WeltaRia.Window = Nothing)
        ' A Nothing question skips everything, including validation; there is no Else, so the call
        ' does nothing for it.
        If oQ IsNot Nothing Then
        ' Validation runs for every non-Nothing question, whether or not a source window is given.
        ' The second argument passes SharedLibrary.IsNomenclatureBrand evaluated for this
        ' instance.
        SharedLibrary.QnAHelpers.ValidateCurrentAnswerShared(oQ, SharedLibrary.IsNomenclatureBrand(Me))
        ' Filtering runs before any defaulting, so the Visible checks made further down on
        ' oQ.Answers see the question after filtering has run.
        SharedLibrary.QnAHelpers.ApplyStandardFiltering(oQ, Nothing)

        ' Without a source window the method ends here, after validation and filtering, because
        ' every default rule below reads answers from a window.
        If Not SourceWindow Is Nothing Then
            ' A default is computed only when this helper reports that the question is answered by
            ' the dynamic-defaulting path for this window. Otherwise
            ' DynamicDefaulting_SetDynamicDefault is never reached.
            If CSSharedFunctions.DynamicDefaulting_IsAnsweredByValid(oQ, SourceWindow) = True Then
                ' Holds the chosen default and starts empty. Each later stage tests it for
                ' emptiness to decide whether it still has work to do, and many rules leave it
                ' empty when nothing matches.
                Dim strDefault As String = ""
                Dim currentSourceWindow As WeltaRia.Window = SourceWindow
                ' Follows ParentWindow links until a window with no parent is reached. For
                ' example, a glass sub-unit under a unit under a top-level window ends on the
                ' top-level window, and a window with no parent ends on itself. The glass search
                ' and the Primary Panel rule read from this root; every other rule reads from
                ' SourceWindow.
                Do While currentSourceWindow.ParentWindow IsNot Nothing : currentSourceWindow = currentSourceWindow.ParentWindow : Loop

                ' Only glass sub-units take part in the sibling lookup. All other sub-unit types
                ' go straight to the per-question rules.
                If SourceWindow.SubUnitType = WeltaRia.SubUnitTypes.Glass Then
                    ' The found sub-units are copied into a WindowList so the first one can be
                    ' indexed and the total counted.
                    Dim oWindowList As New WeltaRia.WindowList
                    ' FindSubUnits is searched from the root window, so glass sub-units anywhere
                    ' under the same top-level window are collected, not just those under
                    ' SourceWindow's direct parent.
                    For Each oWindow As WeltaRia.Window In CommonConstants.FindSubUnits(currentSourceWindow, "Glass")
                        oWindowList.Add(oWindow)
                    Next
                    ' This needs at least two glass sub-units and requires that SourceWindow is
                    ' not the first, so the first glass never copies from itself. The test uses
                    ' reference identity (Is), not equality of values.
                    If oWindowList.Count > 1 AndAlso Not SourceWindow Is oWindowList(0) Then
                        Dim lngQNumber As Integer = -1
                        If lngQNumber >= 0 Then
                            If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, currentSourceWindow, lngQNumber) Then
                                ' In this block, the first glass sub-unit's current answer to the
                                ' same backend question becomes the default only if it is
                                ' non-empty, is a key in oQ.Answers, and that answer is visible on
                                ' this question. A value this glass cannot offer is therefore not
                                ' copied.
                                Dim strKeyTempAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindowList(0), "Unit", oQ.BackendName, True, "")
                                If strKeyTempAnswer <> "" Then
                                    If oQ.Answers(strKeyTempAnswer) IsNot Nothing Then
                                        If oQ.Answers(strKeyTempAnswer).Visible = True Then
                                            strDefault = strKeyTempAnswer
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' The per-question rules run only when the glass stage left the default empty. A
                ' BackendName with no matching Case leaves it empty.
                If strDefault = "" Then
                    With oQ
                        ' BackendName is compared with each literal name in turn, and only the
                        ' first matching Case runs.
                        Select Case .BackendName
                            Case "Operation"
                                ' The number passed to
                                ' DynamicDefaulting_IsDynamicDefaultingAllowed differs from rule
                                ' to rule; 0 is passed here and in many other Cases. Each rule
                                ' assigns a value only when that call returns True.
                                If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) = True Then
                                    ' And is used rather than AndAlso, so CC_IsFoldingDoorOrWindow
                                    ' is called even when the series name does not match.
                                    ' "Outswing" needs both the one series name and a folding door
                                    ' or window; anything else leaves the default empty.
                                    If SourceWindow.SeriesName = "VistaLuxe Collection AL" And CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow) = True Then
                                        strDefault = "Outswing"
                                    End If
                                End If
                            ' This question has no condition beyond its gate.
                            Case "Factory Install Into Another Line"
                                If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) = True Then
                                    ' Whenever the gate allows, this question defaults to "No",
                                    ' whatever the window's series or type.
                                    strDefault = "No"
                                End If

                            ' The series name alone decides the value, except for the middle
                            ' branch, which also reads the window's Vintage answer.
                            Case "Sash Material"
                                If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 125) = True Then
                                    ' Each series is tested in turn; a series not named in any
                                    ' branch leaves the default empty even though the gate allowed
                                    ' it.
                                    If SourceWindow.SeriesName = "Classic Series" Then
                                        strDefault = "Clad"
                                    ElseIf SourceWindow.SeriesName = "Ultra Series" Or SourceWindow.SeriesName = "VistaLuxe Collection" Then
                                        ' Vintage is read from the same window's Unit group.
                                        ' Example: for either of the two series tested in this
                                        ' branch, an answer equal to one of the three listed
                                        ' vintage values gives "Clad", and any other answer,
                                        ' including none, gives "Extruded".
                                        Dim strVintage As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage", True, "")
                                        If strVintage = "#106" Or strVintage = "#106 / Pre-#214 Euro Hinge Locations" Or strVintage = "Pre-#306" Then
                                            strDefault = "Clad"
                                        Else
                                            strDefault = "Extruded"
                                        End If
                                    ElseIf SourceWindow.SeriesName = "Heritage Series" Then
                                        ' The last named series always gets "Wood" when the gate
                                        ' allows.
                                        strDefault = "Wood"
                                    End If
                                End If

                            Case "Frame Assembly"
                                ' Two gates are tried in order. The rule set below is used when
                                ' gate 1029 allows. The slightly different rule set after the
                                ' ElseIf is tried only when 1029 does not allow; if neither
                                ' allows, the default stays empty.
                                If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 1029) = True Then
                                    ' Unit Type and the three door-type tests are read up front,
                                    ' so they are evaluated even for series whose branch does not
                                    ' use them.
                                    Dim unitTypeAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
                                    Dim TiltSlideBool As Boolean = CSSharedFunctions.CC_IsTiltSlideDoor(SourceWindow)
                                    Dim ExtBool As Boolean = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
                                    Dim SlidingBool As Boolean = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
                                    ' numPanels stays 0 unless the parent windowset exists and has
                                    ' a "Number of Panels Wide" layout question. A missing
                                    ' question therefore counts like any value other than 2.
                                    Dim numPanels As Single
                                    If Not SourceWindow.ParentWindowset Is Nothing Then
                                        If Not SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                                            numPanels = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                                        End If
                                    End If
                                    ' The series name is tested first. The door-type fallback at
                                    ' the end applies only to windows whose series matches none of
                                    ' the four names.
                                    If SourceWindow.SeriesName = "Windquest Series" Then
                                        ' The two branches cover every Unit Type answer, so this
                                        ' series always gets a value. A "Frame Only" unit drops
                                        ' the panel part of the text, since no panels ship with
                                        ' it.
                                        If unitTypeAnswer <> "Frame Only" Then
                                            strDefault = "Frame Knocked Down - Panel(s) Loose"
                                        ElseIf unitTypeAnswer = "Frame Only" Then
                                            strDefault = "Frame Knocked Down"
                                        End If
                                    ElseIf SourceWindow.SeriesName = "Latitude Series" Then
                                        ' Same split on "Frame Only" as the previous series, but
                                        ' choosing the set-up values instead of the knocked-down
                                        ' ones.
                                        If unitTypeAnswer <> "Frame Only" Then
                                            strDefault = "Frame Setup - Panel(s) Installed"
                                        ElseIf unitTypeAnswer = "Frame Only" Then
                                            strDefault = "Frame Setup"
                                        End If
                                    ElseIf SourceWindow.SeriesName = "Teutonic Series" Then
                                        ' Order matters when a window passes more than one test:
                                        ' exterior door wins over tilt-slide, which wins over
                                        ' sliding. If none holds, the default stays empty.
                                        If ExtBool = True Then
                                            strDefault = "Frame Setup - Panel(s) Loose"
                                        ElseIf TiltSlideBool = True Then
                                            strDefault = "Frame Setup - Panel(s) Installed"
                                        ElseIf SlidingBool = True Then
                                            ' Example: a sliding door whose windowset reports 2
                                            ' panels wide gets "Frame Setup and Stationary
                                            ' Panel(s) Installed". With 3 panels, or with no
                                            ' layout question (count 0), it gets "Frame Knocked
                                            ' Down".
                                            If numPanels = 2 Then
                                                strDefault = "Frame Setup and Stationary Panel(s) Installed"
                                            Else
                                                strDefault = "Frame Knocked Down"
                                            End If
                                        End If
                                    ElseIf SourceWindow.SeriesName = "Forgent Series" Then
                                        ' Same panel-count rule, but with no door-type test, so
                                        ' every window of this series gets one of the two values.
                                        If numPanels = 2 Then
                                            strDefault = "Frame Setup and Stationary Panel(s) Installed"
                                        Else
                                            strDefault = "Frame Knocked Down"
                                        End If
                                    ElseIf CSSharedFunctions.CC_IsInteriorBifoldDoor(SourceWindow) Or CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow) Then
                                        strDefault = "Frame Knocked Down"
                                    End If
                                ElseIf CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 148) = True Then
                                    ' This second rule set mirrors the first but never reads the
                                    ' panel count. Sliding doors in the door-type series, and
                                    ' every window of the last named series, get "Frame Knocked
                                    ' Down" regardless of how many panels wide they are.
                                    Dim unitTypeAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
                                    Dim TiltSlideBool As Boolean = CSSharedFunctions.CC_IsTiltSlideDoor(SourceWindow)
                                    Dim ExtBool As Boolean = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
                                    Dim SlidingBool As Boolean = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
                                    ' The Unit Type split is the same as under the first gate.
                                    If SourceWindow.SeriesName = "Windquest Series" Then
                                        If unitTypeAnswer <> "Frame Only" Then
                                            strDefault = "Frame Knocked Down - Panel(s) Loose"
                                        ElseIf unitTypeAnswer = "Frame Only" Then
                                            strDefault = "Frame Knocked Down"
                                        End If
                                    ElseIf SourceWindow.SeriesName = "Latitude Series" Then
                                        If unitTypeAnswer <> "Frame Only" Then
                                            strDefault = "Frame Setup - Panel(s) Installed"
                                        ElseIf unitTypeAnswer = "Frame Only" Then
                                            strDefault = "Frame Setup"
                                        End If
                                    ElseIf SourceWindow.SeriesName = "Teutonic Series" Then
                                        ' Exterior door, then tilt-slide, then sliding, checked in
                                        ' the same precedence as under the first gate.
                                        If ExtBool = True Then
                                            strDefault = "Frame Setup - Panel(s) Loose"
                                        ElseIf TiltSlideBool = True Then
                                            strDefault = "Frame Setup - Panel(s) Installed"
                                        ElseIf SlidingBool = True Then
                                            strDefault = "Frame Knocked Down"
                                        End If
                                    ElseIf SourceWindow.SeriesName = "Forgent Series" Then
                                        ' Unconditional for this series under this gate, whereas
                                        ' the first gate distinguished 2-panel units.
                                        strDefault = "Frame Knocked Down"
                                    ElseIf CSSharedFunctions.CC_IsInteriorBifoldDoor(SourceWindow) Or CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow) Then
                                        strDefault = "Frame Knocked Down"
                                    End If
                                End If
                            Case "Sash Style"
                                ' Only one series is handled, and every other series leaves the
                                ' default empty.
                                If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) = True Then
                                    Dim TiltTurnBool As Boolean = CSSharedFunctions.CC_IsTiltTurn(SourceWindow)
                                    Dim TiltSlideBool As Boolean = CSSharedFunctions.CC_IsTiltSlideDoor(SourceWindow)
                                    Dim ExtBool As Boolean = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
                                    'If Unit Type is Set to either Tilt/Turn or Tilt/Slide default set to 60mm (Z Sash).
                                    If SourceWindow.SeriesName = "Teutonic Series" Then
                                        ' The tilt tests come first, so an exterior door that also
                                        ' passes a tilt test gets the tilt value. A window passing
                                        ' none of the three tests gets nothing.
                                        If TiltTurnBool = True Or TiltSlideBool = True Then
                                            strDefault = "60mm Z Sash"
                                        ElseIf ExtBool = True Then
                                            strDefault = "94mm T Sash"
                                        End If
                                    End If

                                End If

                            Case "Model"
                                If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 445) = True Then
                                    Dim strCenterPictureAnswer As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Center Picture", True, "")
                                    ' isFirstCasement marks one bay case. The bay configuration
                                    ' must have a Center Picture answer of "Yes", SourceWindow
                                    ' must be the entry at index 1 of its windowset's Windows, and
                                    ' CC_IsCasementBay must hold. It lets the left and right
                                    ' neighbour scans below accept any neighbour window.
                                    Dim isFirstCasement As Boolean = False

                                    ' The four nested tests must all pass, in order, for the flag
                                    ' to be set; any failure leaves it False.
                                    If SourceWindow.ProductConfiguration = WeltaRia.ProductConfigurations.Bay Then
                                        If strCenterPictureAnswer = "Yes" Then
                                            If SourceWindow.ParentWindowset.Windows(1) Is SourceWindow Then
                                                If CSSharedFunctions.CC_IsCasementBay(SourceWindow) = True Then
                                                    isFirstCasement = True
                                                End If
                                            End If
                                        End If
                                    End If

                                    ' The three branches are exclusive. When CC_IsVistaLuxeAL
                                    ' holds for a casement or awning, the value is "Push Out"
                                    ' directly. Picture and transom windows copy a neighbour's
                                    ' plain model as a "Match ... Profile" value. Other casements
                                    ' and awnings go the opposite way, deriving a plain model from
                                    ' a neighbouring picture or transom.
                                    If CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow) And (CSSharedFunctions.CC_IsCasement(SourceWindow) Or CSSharedFunctions.CC_IsAwning(SourceWindow)) Then
                                        strDefault = "Push Out"
                                    ElseIf CSSharedFunctions.CC_IsCasementAwningPicture(SourceWindow) Or CSSharedFunctions.CC_IsCasementAwningTransom(SourceWindow) Or isFirstCasement = True Then
                                        If SourceWindow.LeftMulls.Count > 0 Then
                                            For Each leftMull As WeltaRia.Mull In SourceWindow.LeftMulls
                                                ' The emptiness test sits at mull level, not window
                                                ' level. Every window on one mull is still visited,
                                                ' and the last matching window on that mull sets the
                                                ' value.
                                                If strDefault = "" Then
                                                    For Each oWindow As WeltaRia.AWindow In leftMull.LeftWindows
                                                        ' With isFirstCasement set, every neighbour window
                                                        ' qualifies in the left and right scans, not only
                                                        ' casements and awnings. The top and bottom scans do
                                                        ' not include this flag.
                                                        If CSSharedFunctions.CC_IsCasement(oWindow) Or CSSharedFunctions.CC_IsAwning(oWindow) Or isFirstCasement = True Then
                                                            ' A neighbour whose Model answer is none of the
                                                            ' listed values leaves the default unchanged, so
                                                            ' later windows and mulls are still examined.
                                                            Dim strMatchingModelAnswer As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
                                                            If strMatchingModelAnswer = "Push Out" Then
                                                                strDefault = "Match Push Out Profile"
                                                            ElseIf strMatchingModelAnswer = "Crank Out" Then
                                                                strDefault = "Match Crank Out Profile"
                                                            ElseIf strMatchingModelAnswer = "EP Crank Out" Then
                                                                strDefault = "Match EP Crank Out Profile"
                                                            ElseIf strMatchingModelAnswer = "XL Crank Out" Then
                                                                strDefault = "Match XL Crank Out Profile"
                                                            ElseIf strMatchingModelAnswer = "EP Push Out Profile" Then
                                                                strDefault = "Match EP Push Out Profile"
                                                            End If
                                                        End If
                                                    Next
                                                End If
                                            Next
                                        End If
                                        ' Right neighbours are used only if the left scan found
                                        ' nothing, because each right mull is skipped once the
                                        ' default is set.
                                        If SourceWindow.RightMulls.Count > 0 Then
                                            For Each rightMull As WeltaRia.Mull In SourceWindow.RightMulls
                                                If strDefault = "" Then
                                                    For Each oWindow As WeltaRia.AWindow In rightMull.RightWindows
                                                        ' Same qualification as on the left, including the
                                                        ' isFirstCasement override.
                                                        If CSSharedFunctions.CC_IsCasement(oWindow) Or CSSharedFunctions.CC_IsAwning(oWindow) Or isFirstCasement = True Then
                                                            Dim strMatchingModelAnswer As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
                                                            If strMatchingModelAnswer = "Push Out" Then
                                                                strDefault = "Match Push Out Profile"
                                                            ElseIf strMatchingModelAnswer = "Crank Out" Then
                                                                strDefault = "Match Crank Out Profile"
                                                            ElseIf strMatchingModelAnswer = "EP Crank Out" Then
                                                                strDefault = "Match EP Crank Out Profile"
                                                            ElseIf strMatchingModelAnswer = "XL Crank Out" Then
                                                                strDefault = "Match XL Crank Out Profile"
                                                            ElseIf strMatchingModelAnswer = "EP Push Out Profile" Then
                                                                strDefault = "Match EP Push Out Profile"
                                                            End If
                                                        End If
                                                    Next
                                                End If
                                            Next
                                        End If
                                        ' Top neighbours are consulted only after left and right
                                        ' produced nothing, and only casement or awning windows
                                        ' qualify here.
                                        If SourceWindow.TopMulls.Count > 0 Then
                                            For Each topMull As WeltaRia.Mull In SourceWindow.TopMulls
                                                If strDefault = "" Then
                                                    For Each oWindow As WeltaRia.AWindow In topMull.TopWindows
                                                        If CSSharedFunctions.CC_IsCasement(oWindow) Or CSSharedFunctions.CC_IsAwning(oWindow) Then
                                                            Dim strMatchingModelAnswer As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
                                                            If strMatchingModelAnswer = "Push Out" Then
                                                                strDefault = "Match Push Out Profile"
                                                            ElseIf strMatchingModelAnswer = "Crank Out" Then
                                                                strDefault = "Match Crank Out Profile"
                                                            ElseIf strMatchingModelAnswer = "EP Crank Out" Then
                                                                strDefault = "Match EP Crank Out Profile"
                                                            ElseIf strMatchingModelAnswer = "XL Crank Out" Then
                                                                strDefault = "Match XL Crank Out Profile"
                                                            ElseIf strMatchingModelAnswer = "EP Push Out Profile" Then
                                                                strDefault = "Match EP Push Out Profile"
                                                            End If
                                                        End If
                                                    Next
                                                End If
                                            Next
                                        End If
                                        ' This is the last direction. If all four scans find
                                        ' nothing, the default stays empty.
                                        If SourceWindow.BottomMulls.Count > 0 Then
                                            For Each bottomMull As WeltaRia.Mull In SourceWindow.BottomMulls
                                                If strDefault = "" Then
                                                    For Each oWindow As WeltaRia.AWindow In bottomMull.BottomWindows
                                                        If CSSharedFunctions.CC_IsCasement(oWindow) Or CSSharedFunctions.CC_IsAwning(oWindow) Then
                                                            Dim strMatchingModelAnswer As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
                                                            If strMatchingModelAnswer = "Push Out" Then
                                                                strDefault = "Match Push Out Profile"
                                                            ElseIf strMatchingModelAnswer = "Crank Out" Then
                                                                strDefault = "Match Crank Out Profile"
                                                            ElseIf strMatchingModelAnswer = "EP Crank Out" Then
                                                                strDefault = "Match EP Crank Out Profile"
                                                            ElseIf strMatchingModelAnswer = "XL Crank Out" Then
                                                                strDefault = "Match XL Crank Out Profile"
                                                            ElseIf strMatchingModelAnswer = "EP Push Out Profile" Then
                                                                strDefault = "Match EP Push Out Profile"
                                                            End If
                                                        End If
                                                    Next
                                                End If
                                            Next
                                        End If
                                    ElseIf (CSSharedFunctions.CC_IsCasement(SourceWindow) Or CSSharedFunctions.CC_IsAwning(SourceWindow)) Then
                                        ' This is the reverse mapping. A casement or awning looks
                                        ' for a neighbouring picture or transom window and turns
                                        ' its "Match ... Profile" answer back into the plain model
                                        ' name. Example: a transom below answering "Match XL Crank
                                        ' Out Profile" gives "XL Crank Out".
                                        If SourceWindow.LeftMulls.Count > 0 Then
                                            For Each leftMull As WeltaRia.Mull In SourceWindow.LeftMulls
                                                ' As in the forward scan, the test is per mull, so
                                                ' the last qualifying window on the first productive
                                                ' mull decides.
                                                If strDefault = "" Then
                                                    For Each oWindow As WeltaRia.AWindow In leftMull.LeftWindows
                                                        If CSSharedFunctions.CC_IsCasementAwningPicture(oWindow) Or CSSharedFunctions.CC_IsCasementAwningTransom(oWindow) Then
                                                            Dim strMatchingModelAnswer As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
                                                            If strMatchingModelAnswer = "Match Push Out Profile" Then
                                                                strDefault = "Push Out"
                                                            ElseIf strMatchingModelAnswer = "Match Crank Out Profile" Then
                                                                strDefault = "Crank Out"
                                                            ElseIf strMatchingModelAnswer = "Match XL Crank Out Profile" Then
                                                                strDefault = "XL Crank Out"
                                                            ElseIf strMatchingModelAnswer = "Match EP Crank Out Profile" Then
                                                                strDefault = "EP Crank Out"
                                                            ElseIf strMatchingModelAnswer = "Match EP Push Out Profile" Then
                                                                strDefault = "EP Push Out"
                                                            End If
                                                        End If
                                                    Next
                                                End If
                                            Next
                                        End If
                                        ' Right neighbours are scanned only when the left scan set
                                        ' nothing.
                                        If SourceWindow.RightMulls.Count > 0 Then
                                            For Each rightMull As WeltaRia.Mull In SourceWindow.RightMulls
                                                If strDefault = "" Then
                                                    For Each oWindow As WeltaRia.AWindow In rightMull.RightWindows
                                                        If CSSharedFunctions.CC_IsCasementAwningPicture(oWindow) Or CSSharedFunctions.CC_IsCasementAwningTransom(oWindow) Then
                                                            Dim strMatchingModelAnswer As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
                                                            If strMatchingModelAnswer = "Match Push Out Profile" Then
                                                                strDefault = "Push Out"
                                                            ElseIf strMatchingModelAnswer = "Match Crank Out Profile" Then
                                                                strDefault = "Crank Out"
                                                            ElseIf strMatchingModelAnswer = "Match XL Crank Out Profile" Then
                                                                strDefault = "XL Crank Out"
                                                            ElseIf strMatchingModelAnswer = "Match EP Crank Out Profile" Then
                                                                strDefault = "EP Crank Out"
                                                            ElseIf strMatchingModelAnswer = "Match EP Push Out Profile" Then
                                                                strDefault = "EP Push Out"
                                                            End If
                                                        End If
                                                    Next
                                                End If
                                            Next
                                        End If
                                        ' Top neighbours are scanned only when left and right set
                                        ' nothing.
                                        If SourceWindow.TopMulls.Count > 0 Then
                                            For Each topMull As WeltaRia.Mull In SourceWindow.TopMulls
                                                If strDefault = "" Then
                                                    For Each oWindow As WeltaRia.AWindow In topMull.TopWindows
                                                        If CSSharedFunctions.CC_IsCasementAwningPicture(oWindow) Or CSSharedFunctions.CC_IsCasementAwningTransom(oWindow) Then
                                                            Dim strMatchingModelAnswer As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
                                                            If strMatchingModelAnswer = "Match Push Out Profile" Then
                                                                strDefault = "Push Out"
                                                            ElseIf strMatchingModelAnswer = "Match Crank Out Profile" Then
                                                                strDefault = "Crank Out"
                                                            ElseIf strMatchingModelAnswer = "Match XL Crank Out Profile" Then
                                                                strDefault = "XL Crank Out"
                                                            ElseIf strMatchingModelAnswer = "Match EP Crank Out Profile" Then
                                                                strDefault = "EP Crank Out"
                                                            ElseIf strMatchingModelAnswer = "Match EP Push Out Profile" Then
                                                                strDefault = "EP Push Out"
                                                            End If
                                                        End If
                                                    Next
                                                End If
                                            Next
                                        End If
                                        ' Bottom neighbours are the last chance. An unmatched
                                        ' Model answer on every neighbour leaves the default
                                        ' empty.
                                        If SourceWindow.BottomMulls.Count > 0 Then
                                            For Each bottomMull As WeltaRia.Mull In SourceWindow.BottomMulls
                                                If strDefault = "" Then
                                                    For Each oWindow As WeltaRia.AWindow In bottomMull.BottomWindows
                                                        If CSSharedFunctions.CC_IsCasementAwningPicture(oWindow) Or CSSharedFunctions.CC_IsCasementAwningTransom(oWindow) Then
                                                            Dim strMatchingModelAnswer As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
                                                            If strMatchingModelAnswer = "Match Push Out Profile" Then
                                                                strDefault = "Push Out"
                                                            ElseIf strMatchingModelAnswer = "Match Crank Out Profile" Then
                                                                strDefault = "Crank Out"
                                                            ElseIf strMatchingModelAnswer = "Match XL Crank Out Profile" Then
                                                                strDefault = "XL Crank Out"
                                                            ElseIf strMatchingModelAnswer = "Match EP Crank Out Profile" Then
                                                                strDefault = "EP Crank Out"
                                                            ElseIf strMatchingModelAnswer = "Match EP Push Out Profile" Then
                                                                strDefault = "EP Push Out"
                                                            End If
                                                        End If
                                                    Next
                                                End If
                                            Next
                                        End If
                                    Else
                                        ' Windows that are neither picture/transom types nor
                                        ' casements or awnings end up here. Only double or triple
                                        ' sliders of the one named series get "#916"; And
                                        ' evaluates both sides.
                                        If SourceWindow.SeriesName = "Ultra Series" And (CSSharedFunctions.CC_IsDoubleSlider(SourceWindow) Or CSSharedFunctions.CC_IsTripleSlider(SourceWindow)) Then
                                            strDefault = "#916"
                                        End If
                                    End If
                                End If
                            Case "Hinging"
                                ' Only windows passing CC_IsFSCExteriorDoor that belong to a
                                ' windowset are handled. AndAlso skips the windowset test when the
                                ' helper is False.
                                If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 1011) = True Then
                                    Dim numPanels As Single
                                    If CSSharedFunctions.CC_IsFSCExteriorDoor(SourceWindow) = True AndAlso Not SourceWindow.ParentWindowset Is Nothing Then
                                        If Not SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                                            numPanels = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                                        End If
                                        ' Exactly 2 panels wide gives "ASR". A missing layout
                                        ' question leaves the count at 0, so no default is set.
                                        If numPanels = 2 Then
                                            strDefault = "ASR"
                                        End If
                                    End If
                                End If

                            Case "Primary Panel"
                                If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 221) = True Then
                                    ' The generic value is assigned first, so it becomes the
                                    ' result whenever the gate allows. It is replaced only in the
                                    ' folding case below.
                                    strDefault = "Use Q&A Default Values"
                                    If CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow) Then
                                        ' Number of Right Panels is read from the root window
                                        ' found at the start, not from SourceWindow. Only the
                                        ' exact answer "1" switches the default to "Right Panel -
                                        ' OSV".
                                        Dim righthand As String = CommonConstants.GetQuestionCurrentBackEndValue(currentSourceWindow, "Unit", "Number of Right Panels", True, "")
                                        If righthand = "1" Then
                                            strDefault = "Right Panel - OSV"
                                        End If
                                    End If
                                End If

                            Case "Panel Groove"
                                If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 224) = True Then
                                    ' Example: a style such as "2 Panel Arch" contains "Panel" and
                                    ' gets "No Grooves", as do the two exact style codes. Any
                                    ' other style, including an empty answer, gets "Beaded
                                    ' Groove". Contains is case-sensitive, so "panel" in lower
                                    ' case would not match.
                                    Dim panelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True, "")
                                    If panelStyle = "PA 4662" Or panelStyle = "PR 4662" Or panelStyle.Contains("Panel") Then
                                        strDefault = "No Grooves"
                                    Else
                                        strDefault = "Beaded Groove"
                                    End If
                                End If

                            ' No value is set unless every condition below holds, even when the
                            ' gate allows.
                            Case "Panel Thickness"
                                If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) = True Then

                                    'added condition to default panel thickness for exterior doors and door transoms
                                    Dim FrameStyleAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Style", True, "")
                                    ' This applies only to exterior doors and swinging-door
                                    ' transoms of the one named series whose Frame Style equals
                                    ' the single value tested. And evaluates every operand.
                                    If SourceWindow.SeriesName = "VistaLuxe Collection" And (CSSharedFunctions.CC_IsExteriorDoor(SourceWindow) Or CSSharedFunctions.CC_IsSwingingDoorTransom(SourceWindow)) Then
                                        If FrameStyleAnswer = "Accent Plus" Then
                                            ' The doubled quote inside the literal stores a single
                                            ' inch mark, so the answer key is 2 1/8 followed by
                                            ' one double-quote character.
                                            strDefault = "2 1/8"""
                                        End If
                                    End If
                                End If

                            Case "Panel Profile"
                                If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) = True Then
                                    Dim PanelStyleAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True, "")
                                    ' For exterior doors of the one named series, any Panel Style
                                    ' containing "1 Panel" gives "Flat". All other styles leave
                                    ' the default empty.
                                    If SourceWindow.SeriesName = "VistaLuxe Collection" And CSSharedFunctions.CC_IsExteriorDoor(SourceWindow) = True Then
                                        If PanelStyleAnswer.Contains("1 Panel") Then
                                            strDefault = "Flat"
                                        End If
                                    End If
                                End If
                            Case "Ship PTAC Loose"
                                If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) = True Then
                                    ' This answer is read from the "PTAC" question group rather
                                    ' than "Unit". For the one named series, a louver answer
                                    ' containing "Without Blank-Off" gives "No"; anything else
                                    ' leaves the default empty.
                                    Dim PTACLouver As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "PTAC", "PTAC Louver", True, "")
                                    If SourceWindow.SeriesName = "Teutonic Series" Then
                                        If PTACLouver.Contains("Without Blank-Off") Then
                                            strDefault = "No"
                                        End If
                                    End If
                                End If
                            Case "Stop Profile"
                                ' Unlike most Cases, the answers are read before any gate is
                                ' checked. The gate is consulted only after the window and model
                                ' conditions match.
                                Dim strModelAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
                                Dim strUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
                                Dim strFrameType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Type", True, "")
                                Dim isDoubleSingleHungStudio As Boolean = CSSharedFunctions.CC_IsDoubleSingleHungStudio(SourceWindow)
                                Dim isDoubleSingleHungTransom As Boolean = CSSharedFunctions.CC_IsDoubleSingleHungTransom(SourceWindow)
                                Dim isSwingingDoorTransom As Boolean = CSSharedFunctions.CC_IsSwingingDoorTransom(SourceWindow)
                                Dim isSlidingDoorTransom As Boolean = CSSharedFunctions.CC_IsSlidingDoorTransom(SourceWindow)
                                ' First branch: a sliding- or swinging-door transom, or a
                                ' double/single-hung studio or transom, whose Model is one of the
                                ' three "Match ..." values. Gate 1009 gives "Square", failing that
                                ' gate 0 gives the generic Q&A value, and failing both nothing is
                                ' set.
                                If (isSlidingDoorTransom = True Or isSwingingDoorTransom = True Or isDoubleSingleHungStudio = True Or isDoubleSingleHungTransom = True) And _
                                    (strModelAnswer = "Match Traditional Profile" Or strModelAnswer = "Match Sterling Profile" Or strModelAnswer = "Match XL Sterling Profile") Then
                                    If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 1009) = True Then
                                        strDefault = "Square"
                                    ElseIf CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) = True Then
                                        strDefault = "Use Q&A Default Values"
                                    End If
                                ElseIf ((isSlidingDoorTransom = True And strModelAnswer = "Match Sliding Door Profile") Or (isSwingingDoorTransom = True And _
                                    (strModelAnswer = "Match Inswing Door Profile" Or strModelAnswer = "Match Outswing Door Profile"))) And _
                                    strFrameType = "Sash Set" Then

                                    ' Second branch: Frame Type must be "Sash Set", with a door
                                    ' transom whose model matches its own door type. That means a
                                    ' sliding transom with the sliding match, or a swinging
                                    ' transom with the inswing or outswing match. Example: a
                                    ' swinging-door transom answering "Match Outswing Door
                                    ' Profile" on a "Sash Set" gets "Square" when gate 1012
                                    ' allows.
                                    If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 1012) = True Then
                                        strDefault = "Square"
                                    ElseIf CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) = True Then
                                        strDefault = "Use Q&A Default Values"
                                    End If
                                End If

                            Case "Basic Jamb Profile"
                                ' As in Stop Profile, the answers and window-type tests are read
                                ' before any gate is asked.
                                Dim strModelAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
                                Dim strUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
                                Dim isDoubleHung As Boolean = CSSharedFunctions.CC_IsDoubleHung(SourceWindow)
                                Dim isSingleHung As Boolean = CSSharedFunctions.CC_IsSingleHung(SourceWindow)
                                Dim isDoubleHungBay As Boolean = CSSharedFunctions.CC_IsDoubleHungBay(SourceWindow)
                                Dim isSingleHungBay As Boolean = CSSharedFunctions.CC_IsSingleHungBay(SourceWindow)
                                Dim isOnDevServer As Boolean = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
                                Dim isDoubleSlider As Boolean = CSSharedFunctions.CC_IsDoubleSlider(SourceWindow)
                                Dim isTripleSlider As Boolean = CSSharedFunctions.CC_IsTripleSlider(SourceWindow)
                                ' This applies to double- or single-hung windows, their bay forms,
                                ' and double or triple sliders. The Model must be one of three
                                ' plain models, and the Unit Type must be Complete Unit, Mull Kit
                                ' or Frame Only.
                                If (isDoubleHung Or isSingleHung Or isDoubleHungBay Or isSingleHungBay Or isDoubleSlider Or isTripleSlider) Then
                                    If (strModelAnswer = "Traditional" Or strModelAnswer = "Sterling" Or strModelAnswer = "XL Sterling") AndAlso _
                                        (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Frame Only") Then
                                        ' The gate order matches Stop Profile: 1009 gives
                                        ' "Square", otherwise gate 0 gives the generic value,
                                        ' otherwise nothing.
                                        If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 1009) = True Then
                                            strDefault = "Square"
                                        ElseIf CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) = True Then
                                            strDefault = "Use Q&A Default Values"
                                        End If
                                    End If
                                End If

                            Case "Panel Style"
                                If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) = True Then
                                    ' Only windows passing CC_IsNewKDoorPanels are handled. Only
                                    ' neighbours on the left mulls are consulted, so a window with
                                    ' no left mull gets no default.
                                    Dim blnIsNewKDoorPanels As Boolean = CSSharedFunctions.CC_IsNewKDoorPanels(SourceWindow)
                                    ' This window's Hinging answer is compared with each
                                    ' neighbour's Hinging to decide whether the neighbour's panel
                                    ' style is copied as is or mapped.
                                    Dim hinging As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
                                    If blnIsNewKDoorPanels = True Then
                                        If SourceWindow.LeftMulls.Count > 0 Then
                                            For Each leftMull As WeltaRia.Mull In SourceWindow.LeftMulls
                                                If strDefault = "" Then
                                                    For Each leftWindow As WeltaRia.AWindow In leftMull.LeftWindows
                                                        ' A neighbour must also pass CC_IsNewKDoorPanels
                                                        ' before its Panel Style and Hinging are read.
                                                        If CSSharedFunctions.CC_IsNewKDoorPanels(leftWindow) Then
                                                            Dim strCurrentPanelStyle As String = CommonConstants.GetQuestionCurrentBackEndValue(leftWindow, "Unit", "Panel Style", True, "")
                                                            Dim strCurrentHinging As String = CommonConstants.GetQuestionCurrentBackEndValue(leftWindow, "Unit", "Hinging", True, "")
                                                            ' And binds tighter than Or, so this reads: same
                                                            ' hinging, or neither side is "SDLT". In either case
                                                            ' the neighbour's style is copied unchanged.
                                                            ' Example: "L" next to "R" copies it, and "SDLT"
                                                            ' next to "SDLT" copies it too.
                                                            If hinging = strCurrentHinging Or hinging <> "SDLT" And strCurrentHinging <> "SDLT" Then
                                                                strDefault = strCurrentPanelStyle
                                                                ' Exit For leaves only the window loop. The mull
                                                                ' loop carries on, but it skips further mulls
                                                                ' because the default is now set, unless the copied
                                                                ' style was empty.
                                                                Exit For
                                                            Else
                                                                ' Reaching here means the hinging differs and
                                                                ' exactly one side is "SDLT". When this window is
                                                                ' the "SDLT" one, a neighbour style starting "814"
                                                                ' becomes "819" and keeps the piece after the first
                                                                ' dash. Example: "814-A" gives "819-A", "814" alone
                                                                ' gives "819", and "820-A" is copied as is.
                                                                If hinging = "SDLT" Then
                                                                    ' Split returns at least one element even for an
                                                                    ' empty string, so the Length test passes and an
                                                                    ' empty neighbour style is copied as empty.
                                                                    Dim strPanelStyleSplit() As String = Split(strCurrentPanelStyle, "-")
                                                                    If strPanelStyleSplit.Length > 0 Then
                                                                        Select Case strPanelStyleSplit(0)
                                                                            Case "814"
                                                                                strDefault = "819"
                                                                            Case Else
                                                                                strDefault = strCurrentPanelStyle
                                                                        End Select
                                                                        ' Only the first two pieces are used, so "814-A-B"
                                                                        ' becomes "819-A".
                                                                        If strPanelStyleSplit.Length > 1 Then
                                                                            ' The suffix is re-added only when the prefix was
                                                                            ' swapped. Otherwise the default already holds the
                                                                            ' neighbour's whole style.
                                                                            If strDefault <> strCurrentPanelStyle Then
                                                                                strDefault += "-"
                                                                                strDefault += strPanelStyleSplit(1)
                                                                            End If
                                                                        End If
                                                                    End If
                                                                    Exit For
                                                                Else 'assume hinging is either right or left
                                                                    ' Here the neighbour is the "SDLT" side, so the
                                                                    ' mapping runs the other way, "819" to "814", with
                                                                    ' the same suffix handling. Example: "819-B" gives
                                                                    ' "814-B".
                                                                    Dim strPanelStyleSplit() As String = Split(strCurrentPanelStyle, "-")
                                                                    If strPanelStyleSplit.Length > 0 Then
                                                                        Select Case strPanelStyleSplit(0)
                                                                            Case "819"
                                                                                strDefault = "814"
                                                                            Case Else
                                                                                strDefault = strCurrentPanelStyle
                                                                        End Select

                                                                        ' As above, a third or later dash-separated piece is
                                                                        ' dropped when the prefix is swapped.
                                                                        If strPanelStyleSplit.Length > 1 Then
                                                                            If strDefault <> strCurrentPanelStyle Then
                                                                                strDefault += "-"
                                                                                strDefault += strPanelStyleSplit(1)
                                                                            End If
                                                                        End If
                                                                    End If
                                                                    Exit For
                                                                End If
                                                            End If
                                                        End If
                                                    Next
                                                End If
                                            Next
                                        End If
                                    End If
                                End If

                            Case "Plane Down To This Face Dimension"
                                If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) = True Then
                                    ' The default starts as the current Extension Jamb Face
                                    ' Dimension. CStr formats the Single using the current
                                    ' culture; for example, a dimension of 3.5 becomes "3.5".
                                    Dim padOverageHeightBottom As Single = SourceWindow.QuestionGroups("Component Parts").Questions("Extension Jamb Face Dimension").CurrentFloatValue
                                    strDefault = CStr(padOverageHeightBottom)
                                    Dim compPartProfile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Profile", True, "")
                                    ' Contains tests substrings, so a listed code anywhere in the
                                    ' profile answer counts. The same seventeen entries appear in
                                    ' the Profile Width rule, where a match suppresses the default
                                    ' instead.
                                    If compPartProfile.Contains("4254") Or compPartProfile.Contains("4551") Or compPartProfile.Contains("4858") Or compPartProfile.Contains("4255") Or compPartProfile.Contains("4552") Or compPartProfile.Contains("4264") Or compPartProfile.Contains("4484") Or compPartProfile.Contains("4268") Or compPartProfile.Contains("4485") Or compPartProfile.Contains("4537") Or compPartProfile.Contains("4486") Or compPartProfile.Contains("4873") Or compPartProfile.Contains("4276") Or compPartProfile.Contains("4553") Or compPartProfile.Contains("4299") Or compPartProfile.Contains("4483") Or compPartProfile.Contains("ADAPT") Then
                                        ' For a matching profile, the face dimension is replaced
                                        ' by the float value of the Component Profile's current
                                        ' answer. The re-assignment below then formats whichever
                                        ' value is current.
                                        padOverageHeightBottom = SourceWindow.QuestionGroups("Component Parts").Questions("Component Profile").CurrentAnswer.FloatValue
                                    End If
                                    strDefault = CStr(padOverageHeightBottom)
                                End If
                            Case "Component Part Length"
                                If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) = True Then
                                    ' The Component Parts group's Default Length is copied as text
                                    ' whenever the gate allows, with no other condition.
                                    Dim defaultLength As Single = SourceWindow.QuestionGroups("Component Parts").Questions("Default Length").CurrentFloatValue
                                    strDefault = CStr(defaultLength)
                                End If
                            Case "Profile Width"
                                If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 403) = True Then

                                    'This question looks for the Bead Length attribute out of the Component Profile answer, and sets this value as the default for Profile Width (Custom).

                                    Dim attributeNotApplicable As Object = "-"
                                    Dim attributeValueDefault As Object = "-"
                                    ' Only stand-alone component wood parts are handled. Attribute
                                    ' table 387 is queried with the current profile answer, with
                                    ' "-" passed as both the not-applicable and the default value.
                                    If CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(SourceWindow) Then
                                        Dim CompPartProfileAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Profile", True, "")
                                        Dim attribute As String = "No"
                                        Dim lookup As String = CommonConstants.PK_LookupAttribute(SourceWindow, 387, CompPartProfileAnswer, attributeNotApplicable, attributeValueDefault)
                                        ' A default is set only when the profile contains none of
                                        ' the listed codes. Profiles containing any of them get no
                                        ' width default here.
                                        If Not (CompPartProfileAnswer.Contains("4254") Or CompPartProfileAnswer.Contains("4551") Or CompPartProfileAnswer.Contains("4858") Or _
                                            CompPartProfileAnswer.Contains("4255") Or CompPartProfileAnswer.Contains("4552") Or CompPartProfileAnswer.Contains("4264") Or _
                                            CompPartProfileAnswer.Contains("4484") Or CompPartProfileAnswer.Contains("4268") Or CompPartProfileAnswer.Contains("4485") Or _
                                            CompPartProfileAnswer.Contains("4537") Or CompPartProfileAnswer.Contains("4486") Or CompPartProfileAnswer.Contains("4873") Or _
                                            CompPartProfileAnswer.Contains("4276") Or CompPartProfileAnswer.Contains("4553") Or CompPartProfileAnswer.Contains("4299") Or _
                                            CompPartProfileAnswer.Contains("4483") Or CompPartProfileAnswer.Contains("ADAPT")) Then
                                            Dim width As String = ""
                                            Dim varValue1 As String = ""
                                            Dim varValue0 As String = ""
                                            Dim setValue As Single = 0
                                            ' The lookup result is split on "::". The third piece
                                            ' is used when there are at least three; otherwise the
                                            ' first. Example: "a::b::c" uses "c", "a::b" uses "a",
                                            ' and text with no "::" is used whole.
                                            Dim testSplit() As String = Split(lookup, "::")
                                            If UBound(testSplit) >= 0 Then
                                                If UBound(testSplit) >= 2 AndAlso testSplit(2) IsNot Nothing Then
                                                    width = testSplit(2)
                                                ElseIf testSplit(0) IsNot Nothing Then
                                                    width = testSplit(0)
                                                End If
                                                ' Frac2Num turns the chosen text into a number, CSng
                                                ' narrows it to Single, and ToString formats it with
                                                ' the current culture to become the default.
                                                setValue = CSng(CommonConstants.Frac2Num(width))
                                                Dim strSetValue As String = setValue.ToString
                                                strDefault = strSetValue
                                            End If
                                        End If

                                    End If

                                End If

                            Case "Profile Thickness"
                                ' This uses the same gate number and attribute table as Profile
                                ' Width. The differences are the guard helper,
                                ' CC_IsGrowProfileThicknessWoodPart, "VARIES" as the
                                ' not-applicable value, and no profile codes being excluded.
                                If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 403) = True Then

                                    Dim attributeNotApplicable As Object = "VARIES"
                                    Dim attributeValueDefault As Object = "-"
                                    If CSSharedFunctions.CC_IsGrowProfileThicknessWoodPart(SourceWindow) Then
                                        Dim CompPartProfileAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Profile", True, "")
                                        Dim attribute As String = "No"
                                        Dim lookup As String = CommonConstants.PK_LookupAttribute(SourceWindow, 387, CompPartProfileAnswer, attributeNotApplicable, attributeValueDefault)
                                        Dim thickness As String = ""
                                        Dim varValue1 As String = ""
                                        Dim varValue0 As String = ""
                                        Dim setValue As Single = 0
                                        ' The same piece selection applies: the third piece when
                                        ' present, else the first, converted through Frac2Num and
                                        ' CSng.
                                        Dim testSplit() As String = Split(lookup, "::")
                                        If UBound(testSplit) >= 0 Then
                                            If UBound(testSplit) >= 2 AndAlso testSplit(2) IsNot Nothing Then
                                                thickness = testSplit(2)
                                            ElseIf testSplit(0) IsNot Nothing Then
                                                thickness = testSplit(0)
                                            End If
                                            setValue = CSng(CommonConstants.Frac2Num(thickness))
                                            Dim strSetValue As String = setValue.ToString
                                            strDefault = strSetValue
                                        End If
                                    End If

                                End If

                            Case "Species"
                                If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) = True Then

                                    Dim attributeNotApplicable As Object = "-"
                                    Dim attributeValueDefault As Object = "-"
                                    If CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(SourceWindow) Then
                                        Dim CompPartProfileAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Profile", True, "")
                                        ' Only stand-alone wood parts whose profile contains one
                                        ' of the three codes get "Oak". Every other profile leaves
                                        ' the default empty.
                                        If CompPartProfileAnswer.Contains("2597") Or CompPartProfileAnswer.Contains("2579") Or CompPartProfileAnswer.Contains("2645") Then
                                            Dim setValue As String = "Oak"
                                            strDefault = setValue
                                        End If
                                    End If

                                End If


                            Case "Fixed Panel Glazing Bead"
                                If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) = True Then
                                    Dim PanelStickingAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Sticking", True, "")
                                    ' Every answer maps to a value: the two named stickings get
                                    ' their matching bead, and anything else, including no answer,
                                    ' gets "Beveled".
                                    If PanelStickingAnswer = "Ovolo Sticking" Then
                                        strDefault = "Ovolo"
                                    ElseIf PanelStickingAnswer = "Square Sticking" Then
                                        strDefault = "Square (S4S)"
                                    Else
                                        strDefault = "Beveled"
                                    End If
                                End If
                            Case "Vintage"
                                ' Vintage defaulting is skipped whenever the question offers a
                                ' visible "Undecided" answer. It runs when that answer is missing
                                ' or hidden.
                                Dim blnBasedOnProfileAnswer As WeltaRia.Answer = oQ.Answers("Undecided")
                                If blnBasedOnProfileAnswer Is Nothing OrElse blnBasedOnProfileAnswer.Visible <> True Then
                                    Dim vintage As String = ""
                                    Dim dynDefQuestionNumber As Integer = 0
                                    ' Five candidates are tried in a fixed order, each with its
                                    ' own gate number. Each success overwrites the one before, so
                                    ' the last candidate whose gate allows and whose answer is
                                    ' present, visible and unrestricted wins. Example: if gates
                                    ' 468 and 1005 both allow and both answers are usable, the
                                    ' result is "#418".
                                    vintage = "#217"
                                    dynDefQuestionNumber = 468
                                    If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, dynDefQuestionNumber) = True Then
                                        If oQ.Answers(vintage) IsNot Nothing Then
                                            If oQ.Answers(vintage).Visible = True Then
                                                ' A candidate is skipped when its info-link tooltip
                                                ' equals the restricted-selection message. A Nothing
                                                ' tooltip, or any other text, lets it through, and
                                                ' OrElse stops the comparison from running on
                                                ' Nothing.
                                                If oQ.Answers(vintage).InfoLinkToolTipMessage Is Nothing OrElse oQ.Answers(vintage).InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                    strDefault = vintage
                                                End If
                                            End If
                                        End If
                                    End If

                                    ' The second candidate gets the same three checks. If it
                                    ' passes, it replaces whatever the first candidate set.
                                    vintage = "#1117"
                                    dynDefQuestionNumber = 1002
                                    If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, dynDefQuestionNumber) = True Then
                                        If oQ.Answers(vintage) IsNot Nothing Then
                                            If oQ.Answers(vintage).Visible = True Then
                                                If oQ.Answers(vintage).InfoLinkToolTipMessage Is Nothing OrElse oQ.Answers(vintage).InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                    strDefault = vintage
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' The third candidate overrides the earlier two when its gate
                                    ' and answer checks pass.
                                    vintage = "#418"
                                    dynDefQuestionNumber = 1005
                                    If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, dynDefQuestionNumber) = True Then
                                        If oQ.Answers(vintage) IsNot Nothing Then
                                            If oQ.Answers(vintage).Visible = True Then
                                                If oQ.Answers(vintage).InfoLinkToolTipMessage Is Nothing OrElse oQ.Answers(vintage).InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                    strDefault = vintage
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' The fourth candidate overrides any earlier one under the
                                    ' same checks.
                                    vintage = "#618"
                                    dynDefQuestionNumber = 1006
                                    If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, dynDefQuestionNumber) = True Then
                                        If oQ.Answers(vintage) IsNot Nothing Then
                                            If oQ.Answers(vintage).Visible = True Then
                                                If oQ.Answers(vintage).InfoLinkToolTipMessage Is Nothing OrElse oQ.Answers(vintage).InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                    strDefault = vintage
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' The last candidate takes priority over every earlier one
                                    ' whenever its own checks pass.
                                    vintage = "#719"
                                    dynDefQuestionNumber = 1018
                                    If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, dynDefQuestionNumber) = True Then
                                        If oQ.Answers(vintage) IsNot Nothing Then
                                            If oQ.Answers(vintage).Visible = True Then
                                                If oQ.Answers(vintage).InfoLinkToolTipMessage Is Nothing OrElse oQ.Answers(vintage).InfoLinkToolTipMessage <> "Selection only available for authorized Milenix Team Members" Then
                                                    strDefault = vintage
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                        End Select
                    End With
                End If

                ' This is reached whenever the dynamic-defaulting test passed, whether or not any
                ' rule set a value, so an empty string is passed when nothing matched.
                CSSharedFunctions.DynamicDefaulting_SetDynamicDefault(oQ, strDefault)
            End If
        End If
        End If
    End Sub
#End Region

End Class
