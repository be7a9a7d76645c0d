' Works out which answers of several order-entry questions a window unit may show, and pre-selects
' and locks some of them from neighbouring units. FilterFrameAssembly reads the unit's product
' flags, Unit question values, size, panel count and mulls, and derives a setup code. It then
' turns on only the answers that lookup table "184" marks "True" for that code, and collects
' answer names into a list for CSSharedFunctions.ValidateInternalAnswers. The three transom and
' sidelite filters show their question for certain series and operations. When an exterior door is
' mulled below or beside the unit, they copy an answer from that door and lock it. Every routine
' returns early on a Nothing question and otherwise ends by calling ValidateCurrentQuestion.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports WeltaRia.PKLibrary.CommonConstants
Imports WeltaRia.PKLibrary.CSSharedFunctions

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

#Region " Frame Filtering Functions "

    ''' <summary>
    ''' Derives a setup code for the unit and lets lookup table "184" decide which frame assembly
    ''' answers are visible for it. The code comes from a VistaLuxeAL tree or a product-family tree,
    ''' and vinyl units may then override it. Any Nothing question is ignored, but validation runs
    ''' for every non-null question, even when no family below matches.
    ''' </summary>
    Private Sub FilterFrameAssembly(ByVal SourceWindow As AWindow, ByRef FrameAssembly As Question)
        If FrameAssembly Is Nothing Then Exit Sub
        ' Collects answer names that are passed to ValidateInternalAnswers at the end; branches
        ' add to it as they apply.
        Dim lstEditingChecks As List(Of String) = New List(Of String)
        Dim bIsCorner As Boolean = False
        Dim bIsLatitude, bIsForgent, bIsFBXSlidingDoor As Boolean

        Dim bIsSlidingDoor As Boolean = CC_IsSlidingDoor(SourceWindow)
        Dim bIsSlidingDoorTransom As Boolean = CC_IsSlidingDoorTransom(SourceWindow)
        Dim bIsLiftSlide As Boolean = CC_IsLiftandSlide(SourceWindow)
        Dim bIsMultiSlide As Boolean = CC_IsMultiSlide(SourceWindow)
        Dim bIsIBD As Boolean = CC_IsInteriorBifoldDoor(SourceWindow)
        Dim bIsFoldingDoor As Boolean = CC_IsFoldingDoor(SourceWindow)
        Dim bIsFoldingWindow As Boolean = CC_IsFoldingWindow(SourceWindow)
        Dim bIsTiltSlideDoor As Boolean = CC_IsTiltSlideDoor(SourceWindow)
        Dim bIsExteriorDoor As Boolean = CC_IsExteriorDoor(SourceWindow)
        Dim bIsUserOnDevServer As Boolean = CC_IsUserOnDevServer(SourceWindow) 'issue 611
        Dim bIsVistaLuxeAL As Boolean = CC_IsVistaLuxeAL(SourceWindow)
        Dim bIs4500 As Boolean = CC_Is4500(SourceWindow)

        ' Stays 0 when there is no parent windowset or no "Number of Panels Wide" layout question.
        ' With 0, no panel-count branch matches, so the general path falls through to "KD".
        Dim nNumWide As Single = 0
        If SourceWindow.ParentWindowset IsNot Nothing AndAlso SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
            nNumWide = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If

        'Issue 194 - Frame Filtering
        If bIsSlidingDoor Or bIsLiftSlide Or bIsMultiSlide Or bIsIBD Or bIsFoldingDoor Or bIsFoldingWindow Or bIsTiltSlideDoor Or bIs4500 And bIsExteriorDoor Then
            Dim strUnitType As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
            Dim strComponentPart As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part", True, "")
            Dim strPanelThickness As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Thickness", True, "")
            Dim bIsFieldService As Boolean = CC_IsFieldService(SourceWindow)

            ' The component-part test lets an "Accessory Screw Package" part through whatever the
            ' unit type. Or does not short-circuit, so every comparison is evaluated.
            If strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Frame Only" Or strUnitType = "Parts Only" Or strComponentPart.Contains("Accessory Screw Package") Then
                Dim strFrameKnockedDown As String = ""
                Dim bBulkAndTransomsMulled As Boolean = False
                Dim strHingeing As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
                Dim strStationary As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stationary Panels", True, "")
                Dim strFloatingPanels As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Floating Panels", True, "")
                Dim strPocket As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Pocket", True, "")
                Dim bIsInternal As Boolean = CC_IsInternal(SourceWindow)
                Dim bIsVinyl As Boolean = CC_IsVinyl(SourceWindow)
                bIsLatitude = CC_IsLatitude(SourceWindow)
                Dim bIsWindquest As Boolean = CC_IsWindquest(SourceWindow)
                bIsForgent = CC_IsForgent(SourceWindow)
                bIsFBXSlidingDoor = CC_IsFSCSlidingDoor(SourceWindow)
                bIsCorner = CC_IsCornerSection(SourceWindow)

                ' Each count check guards the single-mull property read on the next line. A
                ' bullnose mull on any of the left, right or top sides marks the unit as mulled,
                ' which later blocks the first branch of the general path.
                If SourceWindow.LeftMulls.Count > 0 Then
                    If SourceWindow.LeftMull.MullType = MullTypes.BullNose Then bBulkAndTransomsMulled = True
                End If
                If SourceWindow.RightMulls.Count > 0 Then
                    If SourceWindow.RightMull.MullType = MullTypes.BullNose Then bBulkAndTransomsMulled = True
                End If
                If SourceWindow.TopMulls.Count > 0 Then
                    If SourceWindow.TopMull.MullType = MullTypes.BullNose Then bBulkAndTransomsMulled = True
                End If

                'Load the frame data based on the unit's knock down condition
                If bIsVistaLuxeAL Then
                    If strUnitType = "Frame Only" Then
                        ' Height and width limits send oversized or pocket units to "KD" for
                        ' frame-only units. For example, a frame-only unit 100 high, 200 wide and
                        ' with no pocket gets "SU12-F".
                        If SourceWindow.Height > 108.1875 Or SourceWindow.Width > 270 Or strPocket.StartsWith("Pocket") Then
                            strFrameKnockedDown = "KD"
                        Else
                            strFrameKnockedDown = "SU12-F"
                        End If
                    Else
                        If SourceWindow.Height > 108.1875 Or SourceWindow.Width > 270 Or strPocket.StartsWith("Pocket") Then
                            strFrameKnockedDown = "SU11"
                        Else
                            If bIsMultiSlide Then
                                strFrameKnockedDown = "SU13"
                            Else
                                strFrameKnockedDown = "SU14"
                            End If
                        End If
                    End If
                Else
                    ' Lift-and-slide and multi-slide units only split on whether they are a corner
                    ' section: a corner gives "SU", and anything else gives "KD".
                    If bIsLiftSlide Or bIsMultiSlide Then
                        If bIsCorner = False Then
                            strFrameKnockedDown = "KD"
                        Else
                            strFrameKnockedDown = "SU"
                        End If
                    ElseIf bIsFoldingDoor Or bIsFoldingWindow Then
                        ' Any one condition forces "KD". For example, a folding door 150 wide and
                        ' 100 high passes the width and door-height tests. With nNumWide = 1 and
                        ' Stationary Panels "Yes" it gets "SU1", and with two panels it gets
                        ' "SU3".
                        If SourceWindow.Width > 177 Or (SourceWindow.Height > 80 And bIsFoldingWindow) Or (SourceWindow.Height > 106 And bIsFoldingDoor) Or (strUnitType = "Frame Only" And strFloatingPanels = "Yes") Then
                            strFrameKnockedDown = "KD"
                        Else
                            If nNumWide = 1 And strStationary = "Yes" Then
                                strFrameKnockedDown = "SU1"
                            Else
                                strFrameKnockedDown = "SU3"
                            End If
                        End If
                        '*******REMOVED INSWING/OUTSWING CHECKS FROM SHORT ARM / ALUMINUM BIFOLD SCENARIOES PER ISSUE 525 ********'
                    ElseIf bIsIBD Then
                        strFrameKnockedDown = "SU3"
                    Else
                        ' This branch covers units outside the two named series that have no
                        ' bullnose mull and are not vinyl. Mulled units or units in those series
                        ' use the ElseIf chain below, which picks different codes for the same
                        ' panel counts. A vinyl unit fails both, because every alternative
                        ' requires Not bIsVinyl, so it lands on "KD" and relies on the vinyl
                        ' override further down.
                        If SourceWindow.SeriesName <> "Ultra Series" And SourceWindow.SeriesName <> "VistaLuxe Collection" And bBulkAndTransomsMulled = False And bIsVinyl = False Then
                            If nNumWide = 1 And Not (SourceWindow.Width > 106 And SourceWindow.Height > 106) And Not bIsVinyl Then
                                strFrameKnockedDown = "SU2"
                            ElseIf nNumWide = 2 And Not (SourceWindow.Width > 106 And SourceWindow.Height > 106) And Not bIsVinyl Then
                                strFrameKnockedDown = "SU1"
                            ElseIf nNumWide = 3 And Not SourceWindow.Height > 106 And Not bIsVinyl And strHingeing <> "AFA" Then
                                strFrameKnockedDown = "SU2"
                            ElseIf nNumWide = 3 And Not SourceWindow.Height > 106 And Not bIsVinyl And strHingeing = "AFA" Then
                                strFrameKnockedDown = "SU3"
                            ElseIf nNumWide = 4 And SourceWindow.Width <= 142.59375 And Not SourceWindow.Height > 106 And Not bIsVinyl Then
                                strFrameKnockedDown = "SU3"
                            Else
                                strFrameKnockedDown = "KD"
                            End If 'nNumWide
                            '****************SAVE E-VISION 5100 VINYL FILTERING*******************
                        ElseIf nNumWide = 1 And Not (SourceWindow.Width > 106 And SourceWindow.Height > 106) And Not bIsVinyl Then
                            strFrameKnockedDown = "SU4"
                            ' Shows the "Frame Knocked Down" answer and queues it for
                            ' ValidateInternalAnswers. The later HideAllAnswers and table pass
                            ' decides its final visibility.
                            FrameAssembly.Answers.SetVisible(True, "Frame Knocked Down")
                            lstEditingChecks.Add("Frame Knocked Down")
                        ElseIf nNumWide = 2 And Not (SourceWindow.Width > 106 And SourceWindow.Height > 106) And Not bIsVinyl Then
                            strFrameKnockedDown = "SU5"
                            FrameAssembly.Answers.SetVisible(True, "Frame Knocked Down")
                            lstEditingChecks.Add("Frame Knocked Down")
                        ElseIf nNumWide = 3 And Not SourceWindow.Height > 106 And Not bIsVinyl And strHingeing <> "AFA" Then
                            strFrameKnockedDown = "SU4"
                            FrameAssembly.Answers.SetVisible(True, "Frame Knocked Down")
                            lstEditingChecks.Add("Frame Knocked Down")
                        ElseIf nNumWide = 3 And Not SourceWindow.Height > 106 And Not bIsVinyl And strHingeing = "AFA" Then
                            strFrameKnockedDown = "SU3"
                        ElseIf nNumWide = 4 And SourceWindow.Width <= 142.59375 And Not SourceWindow.Height > 106 And Not bIsVinyl Then
                            strFrameKnockedDown = "SU3"
                            FrameAssembly.Answers.SetVisible(True, "Frame Knocked Down")
                            lstEditingChecks.Add("Frame Knocked Down")
                        Else
                            strFrameKnockedDown = "KD"
                        End If                   'nNumWide
                    End If
                End If 'bIsVistaLuxeAL

                ' The vinyl override replaces the code chosen above only where a sub-branch
                ' assigns one. For example, a latitude unit three wide keeps the earlier "KD".
                If bIsVinyl Then
                    If bIsLatitude Then
                        If nNumWide = 2 Then
                            strFrameKnockedDown = "SU6"
                        ElseIf nNumWide = 4 Then
                            strFrameKnockedDown = "SU9"
                        ElseIf nNumWide = 1 Then
                            strFrameKnockedDown = "SU7"
                        End If
                    ElseIf bIsWindquest Then
                        If nNumWide = 1 Then
                            strFrameKnockedDown = "SU10"
                        Else
                            strFrameKnockedDown = "SU8"
                            If SourceWindow.Width > 82 Then
                                lstEditingChecks.Add("Frame Setup - Panel(s) Installed")
                            End If
                        End If
                    ElseIf bIsForgent Then
                        If nNumWide = 2 Then
                            strFrameKnockedDown = "SU3"
                        ElseIf nNumWide = 4 Or nNumWide = 3 Then
                            strFrameKnockedDown = "KD"
                        End If
                    ElseIf bIs4500 = True Then 'ISSUE 587
                        ' Tilt-slide is tested before exterior door and exterior door before
                        ' sliding door, so a unit with several flags takes the first match.
                        If bIsTiltSlideDoor = True Then
                            strFrameKnockedDown = "SU10" 'ISSUE 747 'ISSUE 796
                        ElseIf bIsExteriorDoor = True Then
                            strFrameKnockedDown = "SU6" 'ISSUE 796
                            lstEditingChecks.Add("Frame Setup - Panel(s) Installed")
                        ElseIf bIsSlidingDoor = True Then 'not tilt and slide and not an exterior door
                            If nNumWide = 2 Then
                                strFrameKnockedDown = "SU12"
                                lstEditingChecks.Add("Frame Setup - Panel(s) Installed") 'ISSUE 796
                            ElseIf nNumWide = 3 Or nNumWide = 4 Then
                                strFrameKnockedDown = "KD"
                            ElseIf nNumWide = 1 Or bIsSlidingDoorTransom Then
                                strFrameKnockedDown = "SU"
                            End If
                        End If
                    End If 'bIsLatitude and bIsWindquest and bIsForgent
                    ' Frame-only vinyl units use the "-F" variant of whatever code was chosen, for
                    ' example "SU6" becomes "SU6-F".
                    If strUnitType = "Frame Only" Then strFrameKnockedDown += "-F"
                End If 'bIsVinyl
                If strFrameKnockedDown <> "" Then
                    ' Shows the question, hides every answer, then re-shows each answer the table
                    ' marks "True" for this code and the answer's backend name. Any visibility set
                    ' earlier in this method is therefore replaced by the table result.
                    FrameAssembly.Visible = True
                    FrameAssembly.HideAllAnswers()
                    For Each objAnswer As Answer In FrameAssembly.Answers
                        Dim strVisible As String = CommonConstants.PK_LookupAttribute(SourceWindow, "184", strFrameKnockedDown, objAnswer.BackendName, "-")
                        If strVisible = "True" Then
                            objAnswer.Visible = True
                        End If
                    Next
                End If
                'start issue 974
                If bIsSlidingDoor And Not bIsVinyl Then
                    If strPanelThickness = "2 1/4""" Then
                        If QATranslate_IsTranslateAllowed(SourceWindow, 25) Then
                            If Not FrameAssembly.CurrentAnswer Is Nothing Then 'Issue 640
                                If FrameAssembly.CurrentAnswer.Visible = True Then 'Issue 640
                                    If FrameAssembly.CurrentAnswerBackendName = "Frame Setup and Stationary Panel(s) Installed" Then 'ISSUE 746
                                        FrameAssembly.AnsweredBy = AnsweredBy.NA
                                    End If
                                End If 'Issue 640
                            End If 'Issue 640
                        End If
                        lstEditingChecks.Add("Frame Setup and Stationary Panel(s) Installed")
                    End If
                End If
                ' Runs after the table pass, so it hides this answer even when the table enabled
                ' it. It applies to frame-only units, and to three- or four-wide complete units or
                ' mull kits with 2 1/4" panels.
                If FrameAssembly.Answers("Frame Setup and Stationary Panel(s) Installed") IsNot Nothing Then
                    If strUnitType = "Frame Only" Or ((nNumWide = 3 Or nNumWide = 4) And strPanelThickness = "2 1/4""" And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit")) Then
                        FrameAssembly.Answers.Item("Frame Setup and Stationary Panel(s) Installed").Visible = False
                    End If
                End If
                'end issue 974
            End If 'strUnitType

            'start issue 974
            If QATranslate_IsTranslateAllowed(SourceWindow, 4) Then
                If bIs4500 = True And bIsSlidingDoor = True And nNumWide = 2 Then
                    If (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit") Then
                        If Not FrameAssembly.CurrentAnswer Is Nothing Then 'Issue 640
                            If FrameAssembly.CurrentAnswerBackendName = "Frame Setup" Then
                                If Not FrameAssembly.Answers.Item("Frame Setup - Panel(s) Installed") Is Nothing Then
                                    If FrameAssembly.Answers("Frame Setup - Panel(s) Installed").Visible = True Then
                                        FrameAssembly.CurrentAnswer = FrameAssembly.Answers.Item("Frame Setup - Panel(s) Installed")
                                    End If
                                End If
                            End If
                        End If 'Issue 640
                    End If
                End If
            End If
            'end issue 974
        End If 'bIsSlidingDoor and bIsIBD

        ' The collected names go first to the shared validator, then the current answer is
        ' validated against this window.
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, FrameAssembly, lstEditingChecks)
        ValidateCurrentQuestion(FrameAssembly, SourceWindow)
    End Sub

#End Region

#Region " Which Transom "

    ''' <summary>
    ''' Shows the transom question for qualifying swinging-door transoms. When an exterior door is
    ''' mulled beneath, it fixes the answer from that door's hinging.
    ''' </summary>
    Private Sub FilterWhichTransom(ByVal SourceWindow As AWindow, ByRef WhichTransom As Question)
        If WhichTransom Is Nothing Then Exit Sub

        If CC_IsSwingingDoorTransom(SourceWindow) Then
            Dim strOperation As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True, "")
            Dim strWhichTransom As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Transom for Which Door", True, "")
            Dim strPanelHingeing As String
            'Issue 1216
            Dim bIsComplementaryProducts As Boolean = CC_IsComplementaryProducts(SourceWindow)
            Dim bIsNonCompusingCS As Boolean = CC_IsNonComplementaryUsingComplementarySizing(SourceWindow)
            'End Issue 1216
            If strOperation = "Outswing" And (strWhichTransom = "For Non-Fiberglass Door" Or SourceWindow.SeriesName = "Classic Series") Then
                WhichTransom.Visible = True
            ElseIf SourceWindow.SeriesName = "VistaLuxe Collection" AndAlso (bIsComplementaryProducts OrElse bIsNonCompusingCS) Then
                WhichTransom.Visible = True
            End If

            ' Only the first unit mulled to the bottom is checked. The auto-answer and lock apply
            ' whether or not the question was made visible above.
            If SourceWindow.GetWindowsMulledToBottom.Count > 0 AndAlso CC_IsExteriorDoor(SourceWindow.GetWindowsMulledToBottom.Item(0)) Then
                strPanelHingeing = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow.GetWindowsMulledToBottom.Item(0), "Unit", "Hinging", True, "")

                ' Hinging "L" or "R" means one active panel, and "S" or "SDLT" means one
                ' stationary panel. Any other value, including an empty one, selects "For Non-1
                ' Wide".
                If strPanelHingeing = "L" Or strPanelHingeing = "R" Then
                    WhichTransom.SetCurrentAnswer("For 1 Wide Active")
                ElseIf strPanelHingeing = "S" Or strPanelHingeing = "SDLT" Then
                    WhichTransom.SetCurrentAnswer("For 1 Wide Stationary")
                Else
                    WhichTransom.SetCurrentAnswer("For Non-1 Wide")
                End If

                WhichTransom.Locked = True
                WhichTransom.CommonLocked = 2
            End If
        End If
        ' Validation is called with Nothing for the window, unlike FilterFrameAssembly.
        ValidateCurrentQuestion(WhichTransom, Nothing)
    End Sub

#End Region

#Region " Which Transom Over Door "

    ''' <summary>
    ''' Shows the transom-over-door question for three series when the operation is inswing or
    ''' outswing. When an exterior door is mulled beneath, it answers from that door's sash
    ''' material.
    ''' </summary>
    Private Sub FilterWhichTransomOverDoor(ByVal SourceWindow As AWindow, ByRef WhichTransomOverDoor As Question)
        If WhichTransomOverDoor Is Nothing Then Exit Sub

        If CC_IsSwingingDoorTransom(SourceWindow) Then
            Dim bIsHeritage As Boolean = SourceWindow.SeriesName = "Heritage Series"
            Dim bIsUltra As Boolean = SourceWindow.SeriesName = "Ultra Series"
            Dim bIsClassic As Boolean = SourceWindow.SeriesName = "Classic Series"
            Dim strOperation As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True, "")
            Dim strProductConfiguration As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")

            If (bIsHeritage Or bIsUltra Or bIsClassic) And (strOperation = "Inswing" Or strOperation = "Outswing") Then
                WhichTransomOverDoor.Visible = True
            End If

            ' The fiberglass answer is hidden for one series, and for another series when its
            ' Model value matches. This runs before the auto-answer below, which can still select
            ' it.
            If bIsClassic Or (bIsUltra And strProductConfiguration = "Complementary Forgent - Wood") Then
                WhichTransomOverDoor.Answers.SetVisible(False, "For Fiberglass Door") 'issue 1269
            End If

            If SourceWindow.GetWindowsMulledToBottom.Count > 0 AndAlso CC_IsExteriorDoor(SourceWindow.GetWindowsMulledToBottom.Item(0)) Then
                Dim strExteriorSash As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow.GetWindowsMulledToBottom.Item(0), "Unit", "Sash Material", True, "")
                ' Only "Fiberglass" selects the fiberglass answer; any other sash value, including
                ' empty, selects the non-fiberglass one.
                If strExteriorSash = "Fiberglass" Then
                    WhichTransomOverDoor.SetCurrentAnswer("For Fiberglass Door")
                Else
                    WhichTransomOverDoor.SetCurrentAnswer("For Non-Fiberglass Door")
                End If
                WhichTransomOverDoor.Locked = True
                WhichTransomOverDoor.CommonLocked = 0
            End If
        End If
        ValidateCurrentQuestion(WhichTransomOverDoor, Nothing)
    End Sub

#End Region

#Region " Which Sidelite Next To Door "

    ''' <summary>
    ''' Shows the sidelite question for direct-set fixed sidelites in two series. It fixes the
    ''' answer from an exterior door mulled to the left or right, and unlocks it when there is none.
    ''' </summary>
    Private Sub FilterWhichSideliteNextToDoor(ByVal SourceWindow As AWindow, ByRef WhichSideliteNextToDoor As Question)
        If WhichSideliteNextToDoor Is Nothing Then Exit Sub

        If CC_IsExteriorDoor(SourceWindow) Then
            Dim bIsHeritage As Boolean = SourceWindow.SeriesName = "Heritage Series"
            Dim bIsUltra As Boolean = SourceWindow.SeriesName = "Ultra Series"
            Dim strSidelite As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sidelite Operation", True, "")
            Dim strHinge As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")

            If (bIsHeritage Or bIsUltra) And strHinge = "SDLT" And strSidelite = "Fixed - Direct Set" Then
                WhichSideliteNextToDoor.Visible = True
            End If

            'Make sure that we set a value for Non Fiberglass sidelites
            Dim bSetValue As Boolean = False
            If SourceWindow.GetWindowsMulledToLeft.Count > 0 AndAlso CC_IsExteriorDoor(SourceWindow.GetWindowsMulledToLeft.Item(0)) Then
                Dim strSash As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow.GetWindowsMulledToLeft.Item(0), "Unit", "Sash Material", True, "")
                If strSash = "Fiberglass" Then
                    WhichSideliteNextToDoor.SetCurrentAnswer("For Fiberglass Door")
                Else
                    WhichSideliteNextToDoor.SetCurrentAnswer("For Non-Fiberglass Door")
                End If
                WhichSideliteNextToDoor.Locked = True
                WhichSideliteNextToDoor.CommonLocked = 0
                bSetValue = True
            End If

            ' The right-hand check runs after the left one. When doors sit on both sides, the
            ' right door's sash material wins: a fiberglass left door and a non-fiberglass right
            ' door leave "For Non-Fiberglass Door".
            If SourceWindow.GetWindowsMulledToRight.Count > 0 AndAlso CC_IsExteriorDoor(SourceWindow.GetWindowsMulledToRight.Item(0)) Then
                Dim strSash As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow.GetWindowsMulledToRight.Item(0), "Unit", "Sash Material", True, "")
                If strSash = "Fiberglass" Then
                    WhichSideliteNextToDoor.SetCurrentAnswer("For Fiberglass Door")
                Else
                    WhichSideliteNextToDoor.SetCurrentAnswer("For Non-Fiberglass Door")
                End If
                WhichSideliteNextToDoor.Locked = True
                WhichSideliteNextToDoor.CommonLocked = 0
                bSetValue = True
            End If
            ' With no exterior door on either side, the answer stays as it was but the lock is
            ' released and CommonLocked set to 1. This undoes a lock from an earlier pass when the
            ' neighbouring door has been removed.
            If bSetValue = False Then
                WhichSideliteNextToDoor.Locked = False
                WhichSideliteNextToDoor.CommonLocked = 1
            End If
        End If
        ValidateCurrentQuestion(WhichSideliteNextToDoor, Nothing)
    End Sub

#End Region

End Class
