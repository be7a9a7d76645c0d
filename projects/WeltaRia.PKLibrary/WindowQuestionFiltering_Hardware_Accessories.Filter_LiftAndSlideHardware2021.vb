' Decides which lift-and-slide questions in a window's "Hardware-Accessories" group are shown, and
' which of their answers stay visible. One method reads the unit's answers once at the start and
' derives the hinging string, panel count, least active panel and pocket side from them. It then
' runs a fixed sequence of sections. Most sections hide a question, show it again when the unit
' fits, and filter its answers through PK_LookupAttribute with a search key. Every section ends
' with ValidateCurrentQuestion, and later sections read back answers settled by earlier ones, so
' the section order carries real dependencies. Panel hardware feeds the least-active, door handle
' and key cylinder sections; handle type and colour feed the finger pull keys; lock height decides
' the edge pulls; key cylinder feeds the exterior prep.
Imports WeltaRia
Imports TormeVex


Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits WeltaRia.VSAPKLibrary
#Region "Filter Methods"


    ''' <summary>
    ''' Works only through side effects on the window's questions: visibility, visible answers, info
    ''' links and, in two places, the current answer. It returns nothing.
    ''' </summary>
    Private Sub Filter_LiftAndSlideHardware2021(ByVal SourceWindow As AWindow)
        ' A window that is not lift and slide returns before any question is touched, so its
        ' visibility and answers stay exactly as they were on entry.
        If Not CC_IsLiftandSlide(SourceWindow) Then
            Exit Sub
        End If

        ' Create local variables
        Dim LS_HWQuestGroup As QuestionGroup = SourceWindow.QuestionGroups("Hardware-Accessories")
        Dim LS_AllowPocketWheels As Question
        Dim LS_ApplyChannel As Question
        Dim LS_ApplyPull As Question
        Dim LS_IsUserOnDevServer As Boolean
        Dim LS_IsVivante As Boolean
        Dim LS_IsUltra As Boolean
        Dim LS_IsVistaLuxeAL As Boolean
        Dim LS_IsAllStat As Boolean
        Dim LS_IsCenterStat As Boolean
        Dim LS_DoorHandleType As Question
        Dim LS_EdgePull As Question
        Dim LS_EdgePullPrimaryPanel As Question
        Dim LS_EdgePullSecondaryPanel As Question
        Dim LS_ExteriorFingerPullPrep As Question
        Dim LS_FingerPull As Question
        Dim LS_FingerPullPrimaryPanel As Question
        Dim LS_FingerPullSecondaryPanel As Question
        Dim LS_KeyCylinder As Question
        Dim LS_LockHeight As Question
        Dim LS_LockingLugsPrep As Question
        ' Filled only in the Hardware Color section and then passed to ValidateInternalAnswers
        ' with that question. It stays empty unless that section ends with the key LS1 or LS3.
        Dim LS_KeywordList As New List(Of String)
        ' LS_SearchKeys is shared by every section below and is cleared only before Lock Height.
        ' Where another section assigns no key, it filters with whatever key an earlier section
        ' left. Adding a section that relies on an empty key needs an explicit reset first.
        Dim LS_SearchKeys As String = ""

        ' Hardware lists
        Dim LS_HardwareList1 As Question
        Dim LS_HardwareList2 As Question
        Dim LS_HardwareList3 As Question
        ' Stays 0 when there is no parent window set or no "Number of Panels Wide" layout
        ' question. With 0, no least active panel is picked, and the pocket side comes only from
        ' the sub unit type.
        Dim LS_PanelWidth As Single
        Dim LS_PanelLocation As String = ""
        Dim LS_UnitHinging As String
        Dim LS_LeastactivePanel As String
        Dim LS_PocketSide As String
        Dim LS_TestVar As String = ""
        Dim LS_HardwareHinge As String
        Dim LS_PanelHardware As String
        Dim LS_SecondaryPanelHardware As String
        Dim LS_HardwareColorBackEndValue As String
        Dim LS_UnitType As String
        Dim LS_SubUnitType As String
        Dim LS_PanelType As String
        Dim LS_HandleOperation1 As String
        Dim LS_HandleOperation2 As String
        Dim LS_HandleOperation3 As String
        Dim LS_HandleOperation4 As String
        Dim LS_HandleOperation5 As String
        Dim LS_HandleOperation6 As String
        Dim LS_HandleOperation7 As String
        Dim LS_HandleOperation8 As String
        Dim LS_HandleOperation9 As String
        Dim LS_HandleOperation10 As String
        Dim LS_BackEndValue As String = ""
        Dim LS_Pocket As String
        Dim LS_SillType As String
        Dim LS_FingerPullStationary As String

        'DoorHandleType
        Dim LS_String1 As String = ""
        Dim LS_DoorHandleTypeBackEndValue As String = ""
        LS_UnitHinging = ""
        LS_PocketSide = ""
        LS_HandleOperation1 = ""
        LS_HandleOperation2 = ""
        LS_HandleOperation3 = ""
        LS_HandleOperation4 = ""
        LS_HandleOperation5 = ""
        LS_HandleOperation6 = ""
        LS_HandleOperation7 = ""
        LS_HandleOperation8 = ""
        LS_HandleOperation9 = ""
        LS_HandleOperation10 = ""

        ' LS_BackEndValue holds the Primary Panel answer from here on. Sections up to Apply
        ' Hardware Channel compare it with "Left Panel - ISV" and "Right Panel - ISV" to choose
        ' between the unit-level questions and the primary/secondary questions.
        LS_BackEndValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Primary Panel", True, LS_TestVar)
        LS_UnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, LS_TestVar)
        LS_SillType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sill Type", True, LS_TestVar)
        LS_SubUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True, LS_TestVar)
        ' Later Sash Only sections compare this panel type with "Active Stat", "Primary" and
        ' "Secondary".
        LS_PanelType = CustomString("ReturnLSPanelType", Nothing, SourceWindow)
        LS_Pocket = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Pocket", True, LS_TestVar)
        LS_IsVistaLuxeAL = CC_IsVistaLuxeAL(SourceWindow)
        LS_IsAllStat = CC_IsAllStat(SourceWindow)
        LS_IsCenterStat = CC_IsCenterStat(SourceWindow)
        LS_IsUserOnDevServer = CC_IsUserOnDevServer(SourceWindow)
        ' All ten sash operation answers are read up front so the least active panel and the
        ' pocket side can be picked by position below. Those picks are later compared with "S",
        ' "L" and "R".
        LS_HandleOperation1 = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "1st Sash Operation", False, LS_TestVar)
        LS_HandleOperation2 = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "2nd Sash Operation", False, LS_TestVar)
        LS_HandleOperation3 = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "3rd Sash Operation", False, LS_TestVar)
        LS_HandleOperation4 = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "4th Sash Operation", False, LS_TestVar)
        LS_HandleOperation5 = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "5th Sash Operation", False, LS_TestVar)
        LS_HandleOperation6 = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "6th Sash Operation", False, LS_TestVar)
        LS_HandleOperation7 = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "7th Sash Operation", False, LS_TestVar)
        LS_HandleOperation8 = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "8th Sash Operation", False, LS_TestVar)
        LS_HandleOperation9 = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "9th Sash Operation", False, LS_TestVar)
        LS_HandleOperation10 = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "10th Sash Operation", False, LS_TestVar)
        ' Nearly every section depends on this hinging string: through Contains("L"),
        ' Contains("R") or Contains("A"), through equality with "S", and through exact patterns
        ' such as "LL" or "RRS".
        LS_UnitHinging = CustomString("ReturnLSUnitHinging", SourceWindow.ParentCommon, SourceWindow)
        ' Both the window set and its layout question are checked before CurrentFloatValue is
        ' read, so a missing one leaves the width at 0 instead of failing.
        If SourceWindow.ParentWindowset IsNot Nothing Then
            If SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                LS_PanelWidth = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        LS_PanelLocation = ""
        LS_LeastactivePanel = ""
        ' Takes the first character of the hinging; for example "SLL" gives "S". An empty hinging
        ' gives "", because Mid returns an empty string past the end.
        LS_PanelLocation = Mid(LS_UnitHinging, 1, 1)
        ' The least active panel is the operation of the last panel. For example, 3 panels wide
        ' takes the 3rd Sash Operation. A width of 0, above 10, or not a whole number matches no
        ' branch and leaves it "".
        If LS_PanelWidth = 1 Then
            LS_LeastactivePanel = LS_HandleOperation1
        ElseIf LS_PanelWidth = 2 Then
            LS_LeastactivePanel = LS_HandleOperation2
        ElseIf LS_PanelWidth = 3 Then
            LS_LeastactivePanel = LS_HandleOperation3
        ElseIf LS_PanelWidth = 4 Then
            LS_LeastactivePanel = LS_HandleOperation4
        ElseIf LS_PanelWidth = 5 Then
            LS_LeastactivePanel = LS_HandleOperation5
        ElseIf LS_PanelWidth = 6 Then
            LS_LeastactivePanel = LS_HandleOperation6
        ElseIf LS_PanelWidth = 7 Then
            LS_LeastactivePanel = LS_HandleOperation7
        ElseIf LS_PanelWidth = 8 Then
            LS_LeastactivePanel = LS_HandleOperation8
        ElseIf LS_PanelWidth = 9 Then
            LS_LeastactivePanel = LS_HandleOperation9
        ElseIf LS_PanelWidth = 10 Then
            LS_LeastactivePanel = LS_HandleOperation10
        End If

        ' Pocket side comes from the sub unit being configured. A one-panel unit always uses the
        ' 1st operation, even when the sub unit type is "All". With "All" and more than one panel,
        ' no branch matches and it stays "".
        If LS_SubUnitType = "1st" Or LS_PanelWidth = 1 Then
            LS_PocketSide = LS_HandleOperation1
        ElseIf LS_SubUnitType = "2nd" Then
            LS_PocketSide = LS_HandleOperation2
        ElseIf LS_SubUnitType = "3rd" Then
            LS_PocketSide = LS_HandleOperation3
        ElseIf LS_SubUnitType = "4th" Then
            LS_PocketSide = LS_HandleOperation4
        ElseIf LS_SubUnitType = "5th" Then
            LS_PocketSide = LS_HandleOperation5
        ElseIf LS_SubUnitType = "6th" Then
            LS_PocketSide = LS_HandleOperation6
        ElseIf LS_SubUnitType = "7th" Then
            LS_PocketSide = LS_HandleOperation7
        ElseIf LS_SubUnitType = "8th" Then
            LS_PocketSide = LS_HandleOperation8
        ElseIf LS_SubUnitType = "9th" Then
            LS_PocketSide = LS_HandleOperation9
        ElseIf LS_SubUnitType = "10th" Then
            LS_PocketSide = LS_HandleOperation10
        End If

        ' All three hardware lists are looked up by name. The block below runs only when every one
        ' of them exists. Whether or not they exist, all three are passed to
        ' ValidateCurrentQuestion afterwards.
        LS_HardwareList1 = LS_HWQuestGroup.Questions("Panel Hardware")
        LS_HardwareList2 = LS_HWQuestGroup.Questions("Primary Panel Hardware")
        LS_HardwareList3 = LS_HWQuestGroup.Questions("Secondary Panel Hardware")

        If LS_HardwareList1 IsNot Nothing And LS_HardwareList2 IsNot Nothing And LS_HardwareList3 IsNot Nothing Then
            ' VB's And binds tighter than Or, so this reads Complete Unit, or Mull Kit, or (Sash
            ' Only with sub unit "All"). For example, Mull Kit with sub unit "2nd" passes, but
            ' Sash Only with "2nd" does not. The same grouping recurs in later sections.
            If LS_UnitType = "Complete Unit" Or LS_UnitType = "Mull Kit" Or LS_UnitType = "Sash Only" And LS_SubUnitType = "All" Then
                ' 11/3/2011 - Modified Hardware List filtering for items with new scenarios/conditions based upon CO_ and RO_ CC_s 
                LS_HardwareList1.Visible = False
                ' All three lists are hidden first, so only the two branches below can show them.
                ' A unit that matches neither branch ends with all three hidden.
                LS_HardwareList2.Visible = False
                LS_HardwareList3.Visible = False

                ' The unit-level "Panel Hardware" list applies when the hinging contains L, R or A
                ' and the primary panel is not an ISV choice. For example, "SLL" with any other
                ' Primary Panel answer takes this branch.
                If (LS_UnitHinging.Contains("L") Or LS_UnitHinging.Contains("R") Or LS_UnitHinging.Contains("A")) And Not (LS_BackEndValue = "Left Panel - ISV" Or LS_BackEndValue = "Right Panel - ISV") Then
                    LS_HardwareList1.Visible = True
                    LS_HardwareList1.HideAllAnswers()
                    '2/27/2012 - Updated the following lines of code for LAL2 project
                    If LS_IsVistaLuxeAL = False Then
                        ' The key depends only on VistaLuxeAL. Whatever is set here also stays in
                        ' LS_SearchKeys for the sections that follow.
                        LS_SearchKeys = "LS1"
                    Else : LS_SearchKeys = "VLAL2"
                    End If
                    ' HideAllAnswers leaves every answer hidden. Each answer is shown again only
                    ' when the lookup for its backend name returns exactly "True"; any other
                    ' returned string keeps it hidden.
                    For Each LS_Answer As Answer In LS_HardwareList1.Answers
                        LS_String1 = PK_LookupAttribute(SourceWindow, "132", LS_SearchKeys, LS_Answer.BackendName, "-")
                        If LS_String1 = "True" Then
                            LS_Answer.Visible = True
                        End If
                    Next

                    ' Runs after the lookup, so a sill containing "Flush Mount" with one of the
                    ' eight listed hinging strings never offers the fixed double handle, even when
                    ' the lookup allowed it. For example, "RRS" removes it, while "LRS" is not
                    ' listed and keeps it.
                    If LS_HardwareList1 IsNot Nothing AndAlso LS_HardwareList1.Answers("Fixed Double Handle with Cylinder") IsNot Nothing AndAlso _
                    (LS_SillType.Contains("Flush Mount")) AndAlso (LS_UnitHinging = "LL" Or LS_UnitHinging = "LLL" Or LS_UnitHinging = "SL" Or LS_UnitHinging = "SLL" _
                    Or LS_UnitHinging = "RR" Or LS_UnitHinging = "RRR" Or LS_UnitHinging = "RS" Or LS_UnitHinging = "RRS") Then
                        LS_HardwareList1.Answers("Fixed Double Handle with Cylinder").Visible = False
                    End If
                End If

                ' This branch is skipped for VistaLuxeAL. A VistaLuxeAL unit with an ISV primary
                ' panel therefore matches neither branch and ends with all three lists hidden.
                If (LS_BackEndValue = "Left Panel - ISV" Or LS_BackEndValue = "Right Panel - ISV") And LS_IsVistaLuxeAL = False Then
                    LS_HardwareList2.Visible = True
                    LS_HardwareList3.Visible = True
                    '2/27/2012 - Updated the following lines of code for LAL2 project
                    LS_SearchKeys = "LS1"
                    ' The primary list is filtered with LS1 here and the secondary list with LS2
                    ' below. After this branch, LS2 is the key left for later sections.
                    LS_HardwareList2.HideAllAnswers()
                    For Each LS_Answer As Answer In LS_HardwareList2.Answers
                        LS_String1 = PK_LookupAttribute(SourceWindow, "132", LS_SearchKeys, LS_Answer.BackendName, "-")
                        If LS_String1 = "True" Then
                            LS_Answer.Visible = True
                        End If
                    Next

                    If LS_HardwareList2 IsNot Nothing AndAlso LS_HardwareList2.Answers("Fixed Double Handle with Cylinder") IsNot Nothing AndAlso _
                    (LS_SillType.Contains("Flush Mount")) AndAlso (LS_UnitHinging = "LL" Or LS_UnitHinging = "LLL" Or LS_UnitHinging = "SL" Or LS_UnitHinging = "SLL" _
                    Or LS_UnitHinging = "RR" Or LS_UnitHinging = "RRR" Or LS_UnitHinging = "RS" Or LS_UnitHinging = "RRS") Then
                        LS_HardwareList2.Answers("Fixed Double Handle with Cylinder").Visible = False
                    End If

                    '2/27/2012 - Updated the following lines of code for LAL2 project
                    LS_SearchKeys = "LS2"

                    LS_HardwareList3.HideAllAnswers()
                    For Each LS_Answer As Answer In LS_HardwareList3.Answers
                        LS_String1 = PK_LookupAttribute(SourceWindow, "132", LS_SearchKeys, LS_Answer.BackendName, "-")
                        If LS_String1 = "True" Then
                            LS_Answer.Visible = True
                        End If
                    Next

                    ' Reads the primary list's current answer before any validation has run on it.
                    ' If that answer is Non Removable Flush Folding Handle, the secondary list is
                    ' cut down to that one answer, overriding what the LS2 lookup allowed.
                    If LS_HardwareList2 IsNot Nothing AndAlso LS_HardwareList2.Answers("Non Removable Flush Folding Handle") IsNot Nothing AndAlso LS_HardwareList2.CurrentAnswerBackendName = "Non Removable Flush Folding Handle" Then
                        'Removes the currently selected value if "Non Removable Flush Folding Handle" is selected in the Primary Panel Hardware question
                        LS_HardwareList3.HideAllAnswers()
                        LS_HardwareList3.Answers("Non Removable Flush Folding Handle").Visible = True
                    End If

                    If LS_HardwareList3 IsNot Nothing AndAlso LS_HardwareList3.Answers("Fixed Double Handle with Cylinder") IsNot Nothing AndAlso _
                    (LS_SillType.Contains("Flush Mount")) AndAlso (LS_UnitHinging = "LL" Or LS_UnitHinging = "LLL" Or LS_UnitHinging = "SL" Or LS_UnitHinging = "SLL" _
                    Or LS_UnitHinging = "RR" Or LS_UnitHinging = "RRR" Or LS_UnitHinging = "RS" Or LS_UnitHinging = "RRS") Then
                        LS_HardwareList3.Answers("Fixed Double Handle with Cylinder").Visible = False
                    End If
                End If
            End If
        End If
        'CCTNUVIS-1250 - PK 3.0.1.2
        ValidateCurrentQuestion(LS_HardwareList1, Nothing)
        ' Validation runs only after all filtering is done. The back-end values read just after it
        ' come from the lists as they stand once validation has run.
        ValidateCurrentQuestion(LS_HardwareList2, Nothing)
        ValidateCurrentQuestion(LS_HardwareList3, Nothing)

        ' LS_HardwareHinge receives the Primary Panel Hardware answer, and
        ' LS_SecondaryPanelHardware receives the secondary one. The least-active, door handle, key
        ' cylinder and finger pull sections all test these strings.
        LS_PanelHardware = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Hardware", True, LS_TestVar)
        LS_HardwareHinge = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Primary Panel Hardware", True, LS_TestVar)
        LS_SecondaryPanelHardware = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Secondary Panel Hardware", True, LS_TestVar)
        Dim LS_HardwareLeastActive As Question
        Dim LS_HardwareLeastActivePrimary As Question
        Dim LS_HardwareLeastActiveSecondary As Question
        ' The three least-active questions are processed only when all of them exist. Each one is
        ' still validated afterwards.
        LS_HardwareLeastActive = LS_HWQuestGroup.Questions("Hardware for Least Active Panels")
        LS_HardwareLeastActivePrimary = LS_HWQuestGroup.Questions("Hardware for Least Active Panels (Primary Side)")
        LS_HardwareLeastActiveSecondary = LS_HWQuestGroup.Questions("Hardware for Least Active Panels (Secondary Side)")


        If LS_HardwareLeastActive IsNot Nothing And LS_HardwareLeastActivePrimary IsNot Nothing And LS_HardwareLeastActiveSecondary IsNot Nothing Then
            ' Same unit-type grouping as the hardware lists, but VistaLuxeAL units skip the whole
            ' block. Their least-active questions keep whatever visibility they had on entry.
            If (LS_UnitType = "Complete Unit" Or LS_UnitType = "Mull Kit" Or LS_UnitType = "Sash Only" And LS_SubUnitType = "All") And Not LS_IsVistaLuxeAL Then
                LS_HardwareLeastActive.Visible = False
                LS_HardwareLeastActivePrimary.Visible = False
                LS_HardwareLeastActiveSecondary.Visible = False

                If (LS_UnitHinging.Contains("L") Or LS_UnitHinging.Contains("R") Or LS_UnitHinging.Contains("A")) And Not (LS_BackEndValue = "Left Panel - ISV" Or LS_BackEndValue = "Right Panel - ISV") Then
                    ' The unit-level question needs an L or R in the hinging; an "A"-only hinging
                    ' passes the outer test but not this one. It also needs a width other than 1.
                    ' A width of 0, from a missing layout question, passes. For example, "LS" with
                    ' 2 panels wide shows it, filtered by LS3.
                    If LS_UnitHinging.Contains("L") Or LS_UnitHinging.Contains("R") Then
                        If LS_PanelWidth <> 1 Then
                            LS_HardwareLeastActive.Visible = True
                            LS_SearchKeys = "LS3"
                            LS_HardwareLeastActive.HideAllAnswers()

                            For Each LS_Answer As Answer In LS_HardwareLeastActive.Answers
                                LS_String1 = PK_LookupAttribute(SourceWindow, "132", LS_SearchKeys, LS_Answer.BackendName, "-")
                                If LS_String1 = "True" Then
                                    LS_Answer.Visible = True
                                End If
                            Next

                            ' Uses Panel Hardware as read after validation. If it is Non Removable
                            ' Flush Folding Handle, only that answer stays visible, whatever LS3
                            ' allowed.
                            If LS_PanelHardware = "Non Removable Flush Folding Handle" Then
                                'Removes the currently selected value if "Non Removable Flush Folding Handle" is selected in the Panel Hardware question
                                LS_HardwareLeastActive.HideAllAnswers()
                                LS_HardwareLeastActive.Answers.SetVisible(True, "Non Removable Flush Folding Handle")
                            End If
                        End If
                    End If
                End If

                If LS_BackEndValue = "Left Panel - ISV" Or LS_BackEndValue = "Right Panel - ISV" Then
                    ' And binds before Or, so there are two alternatives: Left ISV with hinging
                    ' containing "LL" or starting with "S", or Right ISV with hinging containing
                    ' "RR" or ending with "S". Either one also needs the primary hardware to
                    ' contain "Fixed".
                    If (LS_BackEndValue = "Left Panel - ISV" And (LS_UnitHinging.Contains("LL") Or LS_UnitHinging.StartsWith("S"))) Or LS_BackEndValue = "Right Panel - ISV" And (LS_UnitHinging.Contains("RR") Or LS_UnitHinging.EndsWith("S")) Then
                        If LS_HardwareHinge.Contains("Fixed") Then
                            LS_HardwareLeastActivePrimary.Visible = True
                            LS_SearchKeys = "LS3"
                            LS_HardwareLeastActivePrimary.HideAllAnswers()

                            For Each LS_Answer As Answer In LS_HardwareLeastActivePrimary.Answers
                                LS_String1 = PK_LookupAttribute(SourceWindow, "132", LS_SearchKeys, LS_Answer.BackendName, "-")
                                If LS_String1 = "True" Then
                                    LS_Answer.Visible = True
                                End If
                            Next
                        End If
                    End If

                    ' Mirrors the primary test with the sides swapped. Left ISV with "SRR" meets
                    ' both tests: it starts with S for the primary side and contains RR for the
                    ' secondary side. So both side questions can show at once.
                    If (LS_BackEndValue = "Left Panel - ISV" And (LS_UnitHinging.Contains("RR") Or LS_UnitHinging.EndsWith("S"))) Or LS_BackEndValue = "Right Panel - ISV" And (LS_UnitHinging.Contains("LL") Or LS_UnitHinging.StartsWith("S")) Then
                        If LS_SecondaryPanelHardware.Contains("Fixed") Then
                            LS_HardwareLeastActiveSecondary.Visible = True
                            LS_SearchKeys = "LS3"
                            LS_HardwareLeastActiveSecondary.HideAllAnswers()

                            For Each LS_Answer As Answer In LS_HardwareLeastActiveSecondary.Answers
                                LS_String1 = PK_LookupAttribute(SourceWindow, "132", LS_SearchKeys, LS_Answer.BackendName, "-")
                                If LS_String1 = "True" Then
                                    LS_Answer.Visible = True
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        End If
        'CCTNUVIS-1250 - PK 3.0.1.2
        ValidateCurrentQuestion(LS_HardwareLeastActive, Nothing)
        ValidateCurrentQuestion(LS_HardwareLeastActivePrimary, Nothing)
        ValidateCurrentQuestion(LS_HardwareLeastActiveSecondary, Nothing)

        Dim LS_HardwareStationary As Question
        LS_HardwareStationary = LS_HWQuestGroup.Questions("Hardware for Stationary Panels")
        If LS_HardwareStationary IsNot Nothing Then
            If (LS_UnitType = "Complete Unit" Or LS_UnitType = "Mull Kit" Or LS_UnitType = "Sash Only" And LS_SubUnitType = "All") And Not LS_IsVistaLuxeAL Then
                LS_HardwareStationary.Visible = False

                ' Shown only when the hinging has no L, R or A and is not exactly "S". For
                ' example, "SS" shows it with key LS4. An empty hinging also passes. "S" alone
                ' keeps it hidden.
                If Not LS_UnitHinging.Contains("L") And Not LS_UnitHinging.Contains("R") And _
                Not LS_UnitHinging.Contains("A") And Not LS_UnitHinging = "S" Then
                    LS_HardwareStationary.Visible = True
                    LS_SearchKeys = "LS4"
                End If

                ' When the question stays hidden, the key still holds what an earlier section
                ' left. For example, LS3 from the least-active section means the hidden question's
                ' answers are filtered again with LS3. Filtering is skipped only if no section has
                ' assigned a key yet.
                If LS_SearchKeys <> "" Then
                    LS_HardwareStationary.HideAllAnswers()
                    For Each LS_Answer As Answer In LS_HardwareStationary.Answers
                        LS_String1 = PK_LookupAttribute(SourceWindow, "132", LS_SearchKeys, LS_Answer.BackendName, "-")
                        If LS_String1 = "True" Then
                            LS_Answer.Visible = True
                        End If
                    Next
                End If
            End If
        End If
        'CCTNUVIS-1250 - PK 3.0.1.2
        ValidateCurrentQuestion(LS_HardwareStationary, Nothing)

        Dim LS_HandleEscPrep As Question
        LS_HandleEscPrep = LS_HWQuestGroup.Questions("Handle / Escutcheon Prep")
        If LS_HandleEscPrep IsNot Nothing Then
            ' Applies only to Sash Only with a specific sub unit (not "All") on non-VistaLuxeAL
            ' units. The question is never hidden here, so when the test fails it keeps the
            ' visibility it had on entry.
            If (LS_UnitType = "Sash Only" And Not LS_SubUnitType = "All") And Not LS_IsVistaLuxeAL Then
                Dim LS_VisibleCondition = False
                ' Blocked for AllStat, and when the pocket side is "S" while neither the first
                ' hinging letter nor the least active operation is "S". For example, pocket "S"
                ' with hinging "LS" and least active "L" stays hidden; the same pocket with
                ' hinging "SL" is shown.
                If Not (LS_PocketSide = "S" And Not (LS_PanelLocation = "S" Or LS_LeastactivePanel = "S")) And Not LS_IsAllStat Then
                    LS_VisibleCondition = True
                End If
                If LS_VisibleCondition = True Then
                    LS_HandleEscPrep.Visible = True
                End If

                If LS_HandleEscPrep IsNot Nothing Then
                    ' And binds before Or, so "Active Stat" always takes LS3. Pocket side L or R
                    ' takes LS3 only when the panel type is neither Primary nor Secondary. For
                    ' example, Primary with pocket "L" takes LS8. Any other combination keeps the
                    ' earlier key.
                    If (LS_PanelType = "Active Stat" Or (LS_PocketSide = "L" Or LS_PocketSide = "R") And Not (LS_PanelType = "Primary" Or LS_PanelType = "Secondary")) Then
                        LS_SearchKeys = "LS3"
                    ElseIf LS_PanelType = "Secondary" Then
                        LS_SearchKeys = "LS2"
                    ElseIf LS_PanelType = "Primary" Then
                        LS_SearchKeys = "LS8"
                    End If

                    ' The answers are filtered whenever this block runs, even when the visibility
                    ' test above left the question hidden.
                    LS_HandleEscPrep.HideAllAnswers()
                    For Each LS_Answer As Answer In LS_HandleEscPrep.Answers
                        LS_String1 = PK_LookupAttribute(SourceWindow, "132", LS_SearchKeys, LS_Answer.BackendName, "-")
                        If LS_String1 = "True" Then
                            LS_Answer.Visible = True
                        End If
                    Next
                End If
            End If
        End If
        'CCTNUVIS-1250 - PK 3.0.1.2
        ValidateCurrentQuestion(LS_HandleEscPrep, Nothing)

        Dim LS_HandleEscutcheonPrep As String
        ' Read after validation. The Key Cylinder section checks it for "Cylinder" and "Double",
        ' and the exterior prep section compares it with "Custom" and the fixed double handle.
        LS_HandleEscutcheonPrep = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Handle / Escutcheon Prep", True, LS_TestVar)
        Dim LS_HardwareColor As Question
        LS_DoorHandleType = LS_HWQuestGroup.Questions("Door Handle Type")
        LS_HardwareColor = LS_HWQuestGroup.Questions("Hardware Color")
        ' The Ultra flag decides which door handle answers are offered and whether the colour key
        ' is replaced below.
        LS_IsVivante = CC_IsVivante(SourceWindow)
        LS_IsUltra = CC_IsUltra(SourceWindow)

        If LS_DoorHandleType IsNot Nothing And LS_HardwareColor IsNot Nothing Then
            ' Same unit-type grouping as earlier sections, but without the VistaLuxeAL exclusion,
            ' so VistaLuxeAL units reach this section too.
            If LS_UnitType = "Complete Unit" Or LS_UnitType = "Mull Kit" Or LS_UnitType = "Sash Only" And LS_SubUnitType = "All" Then
                LS_HardwareColor.Visible = False
                LS_DoorHandleType.Visible = False

                ' Door Handle Type is shown unless the hinging is exactly "S". On a unit that is
                ' not Ultra, no answer is shown again in this section, so the question is visible
                ' with all of its answers hidden.
                If LS_UnitHinging <> "S" Then
                    LS_DoorHandleType.Visible = True
                    LS_DoorHandleType.HideAllAnswers()

                    If LS_IsUltra = True Then
                        ' Ultra with Non Removable Flush Folding Handle in either Panel Hardware
                        ' or Primary Panel Hardware offers only "180 Inset Handle". Otherwise it
                        ' offers "100 Series" and "300 Series".
                        If LS_PanelHardware = "Non Removable Flush Folding Handle" Or _
                            LS_HardwareHinge = "Non Removable Flush Folding Handle" Then
                            LS_HWQuestGroup.Questions("Door Handle Type").Answers("180 Inset Handle").Visible = True
                        Else
                            LS_HWQuestGroup.Questions("Door Handle Type").Answers("100 Series").Visible = True
                            LS_HWQuestGroup.Questions("Door Handle Type").Answers("300 Series").Visible = True
                        End If
                    End If

                    If LS_IsUserOnDevServer = True Then
                        'Allow for future Door Handle Options via PK Tool
                    Else
                        'Live Data
                    End If
                    ' Validated here, before the colour key is chosen, so CurrentAnswer below
                    ' reflects the handle answers just made visible. It is validated once more
                    ' after the block.
                    ValidateCurrentQuestion(LS_DoorHandleType, Nothing)
                    LS_HardwareColor.Visible = True
                    ' Ultra with "180 Inset Handle" selected, after the handle type is validated,
                    ' filters colours by LS3, otherwise by LS1. A non-Ultra unit keeps the earlier
                    ' key.
                    If LS_IsUltra = True Then
                        ' The current answer is compared by reference with the "180 Inset Handle"
                        ' answer object. If either one is missing, the key is left as it was.
                        If LS_DoorHandleType.CurrentAnswer IsNot Nothing AndAlso LS_DoorHandleType.Answers("180 Inset Handle") IsNot Nothing Then
                            If LS_DoorHandleType.CurrentAnswer Is LS_DoorHandleType.Answers("180 Inset Handle") Then
                                LS_SearchKeys = "LS3"
                            Else
                                LS_SearchKeys = "LS1"
                            End If
                        End If
                    End If
                    LS_HardwareColor.HideAllAnswers()

                    For Each LS_Answer As Answer In LS_HardwareColor.Answers
                        ' Colours are looked up with "121" as the first argument, where the
                        ' hardware questions use "132". The search key is shared with them.
                        LS_String1 = PK_LookupAttribute(SourceWindow, "121", LS_SearchKeys, LS_Answer.BackendName, "-")
                        If LS_String1 = "True" Then
                            LS_Answer.Visible = True
                        End If
                    Next
                    ' The "Custom Hardware Color" keyword is added only for LS1 or LS3. For
                    ' example, a unit that is not Ultra and still carries LS2 from the hardware
                    ' lists adds nothing, and the list stays empty.
                    If LS_SearchKeys = "LS1" Or LS_SearchKeys = "LS3" Then
                        LS_KeywordList.Add("Custom Hardware Color")
                    End If
                End If
            End If
        End If
        'CCTNUVIS-1250 - PK 3.0.1.2
        ValidateCurrentQuestion(LS_DoorHandleType, Nothing)
        'CCTNUVIS-1250 - Add Internal Answer Logic - PK 3.0.2
        ValidateInternalAnswers(SourceWindow, LS_HardwareColor, LS_KeywordList)
        'CCTNUVIS-1250 - PK 3.0.1.2
        ValidateCurrentQuestion(LS_HardwareColor, Nothing)

        ' Both values are read after validation. They pick the finger pull keys; for example, "180
        ' Inset Handle" with "Silver" gives LS3-SV.
        LS_DoorHandleTypeBackEndValue = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Handle Type", True, LS_TestVar)
        LS_HardwareColorBackEndValue = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color", True, LS_TestVar)

        LS_LockHeight = LS_HWQuestGroup.Questions("Lock Height")
        ' 999 is used when no panel height is found. It lands in the top band.
        Dim LS_PanelHeight As Single = 999.0F
        If LS_LockHeight IsNot Nothing Then
            If (LS_UnitType = "Complete Unit" Or LS_UnitType = "Mull Kit" Or LS_UnitType = "Sash Only" And LS_SubUnitType = "All") And Not LS_IsVistaLuxeAL Then
                LS_SearchKeys = ""
                If LS_DoorHandleTypeBackEndValue <> "" Then
                    'CCTNUVIS-1250 - shows for stationary and least active panel - PK 3.0.1.2
                    If Not LS_UnitHinging = "S" And Not LS_IsAllStat Then
                        LS_LockHeight.Visible = True
                    End If

                    LS_PanelHeight = 999.0F
                    If SourceWindow IsNot Nothing Then
                        ' Walks up the ParentWindow chain to the top window. The height therefore
                        ' comes from the whole unit's first Panel sub unit, not from the sub unit
                        ' being configured.
                        Dim win As Window = CType(SourceWindow, Window)
                        While win.ParentWindow IsNot Nothing
                            win = win.ParentWindow
                        End While

                        Dim win_list As WindowList
                        win_list = win.SubUnits.GetByType(WeltaRia.SubUnitTypes.Panel)

                        ' With no Panel sub units, or a Nothing list, the height stays 999 and
                        ' falls in the LOC4 band.
                        If win_list IsNot Nothing AndAlso win_list.Count > 0 Then
                            LS_PanelHeight = win_list(0).Height
                        End If
                    End If

                    ' Example panel heights: 40 gives LOC1, 56 gives LOC2, 67 gives LOC3 because
                    ' the upper bound is inclusive, and 67.5 gives LOC4. A height below 36 assigns
                    ' no key.
                    If LS_PanelHeight >= 36 And LS_PanelHeight < 54 Then
                        LS_SearchKeys = "LOC1"
                    ElseIf LS_PanelHeight >= 54 And LS_PanelHeight < 58 Then
                        LS_SearchKeys = "LOC2"
                    ElseIf LS_PanelHeight >= 58 And LS_PanelHeight <= 67 Then
                        LS_SearchKeys = "LOC3"
                    ElseIf LS_PanelHeight > 67 Then
                        LS_SearchKeys = "LOC4"
                    End If
                End If

                ' With no Door Handle Type answer, or no height band, the key is empty and the
                ' answers are left unfiltered.
                If LS_SearchKeys <> "" And LS_LockHeight IsNot Nothing Then
                    LS_LockHeight.HideAllAnswers()
                    For Each LS_ANSILockHeightAnswer As Answer In LS_LockHeight.Answers
                        ' Lock heights are looked up with "258" and a LOC key, not with the
                        ' hardware keys.
                        LS_String1 = PK_LookupAttribute(SourceWindow, "258", LS_SearchKeys, LS_ANSILockHeightAnswer.BackendName, "-")
                        If LS_String1 = "True" Then
                            LS_ANSILockHeightAnswer.Visible = True
                        End If
                    Next
                End If
            End If
        End If
        'CCTNUVIS-1250 - PK 3.0.1.2
        ValidateCurrentQuestion(LS_LockHeight, Nothing)

        ' The Lock Height answer, read after validation, is used only at the end of the finger
        ' pull section, where it decides whether the edge pulls stay shown.
        LS_FingerPullStationary = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Lock Height", True, LS_TestVar)
        LS_KeyCylinder = LS_HWQuestGroup.Questions("Key Cylinder")
        If LS_KeyCylinder IsNot Nothing Then
            ' Hidden unconditionally first, so the key cylinder shows only when the test below
            ' passes, whatever its state on entry.
            LS_KeyCylinder.Visible = False
        End If
        ' Unlike other sections, Sash Only counts here for every sub unit type. The question is
        ' excluded when Pocket is "No Pocket(s)" and the hinging is exactly "S", and for
        ' VistaLuxeAL.
        If LS_KeyCylinder IsNot Nothing AndAlso (LS_UnitType = "Complete Unit" Or LS_UnitType = "Mull Kit" Or LS_UnitType = "Sash Only") AndAlso Not (LS_Pocket = "No Pocket(s)" And LS_UnitHinging = "S") AndAlso Not LS_IsVistaLuxeAL Then
            ' Shown when any of the four hardware values contains "Cylinder". For example, Primary
            ' Panel Hardware "Fixed Double Handle with Cylinder" shows it and picks LS7, because
            ' that value also contains "Double".
            If LS_PanelHardware.Contains("Cylinder") Or LS_HardwareHinge.Contains("Cylinder") Or LS_SecondaryPanelHardware.Contains("Cylinder") Or LS_HandleEscutcheonPrep.Contains("Cylinder") Then
                LS_KeyCylinder.InfoLinkURL = GetInfoLinkURL("LiftSlideKeyCylinderInfoLink.pdf")
                LS_KeyCylinder.InfoLinkToolTipMessage = "Key Cylinder Information"
                LS_KeyCylinder.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"
                LS_KeyCylinder.Visible = True
                LS_KeyCylinder.HideAllAnswers()
                If LS_PanelHardware.Contains("Double") Or LS_HardwareHinge.Contains("Double") Or LS_SecondaryPanelHardware.Contains("Double") Or LS_HandleEscutcheonPrep.Contains("Double") Then
                    LS_SearchKeys = "LS7"
                Else : LS_SearchKeys = "LS6"
                End If

                For Each LS_Answer As Answer In LS_KeyCylinder.Answers
                    LS_String1 = PK_LookupAttribute(SourceWindow, "132", LS_SearchKeys, LS_Answer.BackendName, "-")
                    If LS_String1 = "True" Then
                        LS_Answer.Visible = True
                    End If
                Next
            End If
        End If
        'CCTNUVIS-1250 - PK 3.0.1.2
        ValidateCurrentQuestion(LS_KeyCylinder, Nothing)

        Dim LS_KeyCylinderBackendValue As String
        ' Read after validation so the exterior prep section can test it for "Full".
        LS_KeyCylinderBackendValue = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Key Cylinder", True, LS_TestVar)

        LS_FingerPull = LS_HWQuestGroup.Questions("Finger Pull")
        LS_FingerPullPrimaryPanel = LS_HWQuestGroup.Questions("Finger Pull - Primary Panel")
        LS_FingerPullSecondaryPanel = LS_HWQuestGroup.Questions("Finger Pull - Secondary Panel")
        LS_EdgePull = LS_HWQuestGroup.Questions("Edge Pull")
        LS_EdgePullPrimaryPanel = LS_HWQuestGroup.Questions("Edge Pull - Primary Panel")
        LS_EdgePullSecondaryPanel = LS_HWQuestGroup.Questions("Edge Pull - Secondary Panel")

        ' All six pull questions must exist. If any is missing, none is hidden or filtered, though
        ' each is still validated below.
        If LS_FingerPull IsNot Nothing AndAlso LS_FingerPullPrimaryPanel IsNot Nothing AndAlso LS_FingerPullSecondaryPanel IsNot Nothing AndAlso LS_EdgePull IsNot Nothing AndAlso LS_EdgePullPrimaryPanel IsNot Nothing AndAlso LS_EdgePullSecondaryPanel IsNot Nothing Then
            If (LS_UnitType = "Complete Unit" Or LS_UnitType = "Mull Kit" Or LS_UnitType = "Sash Only" And LS_SubUnitType = "All") And Not LS_IsVistaLuxeAL Then
                ' All six are hidden first. Only the hinging/ISV branches below and the lock
                ' height rule at the end decide what shows.
                LS_FingerPull.Visible = False
                LS_FingerPullPrimaryPanel.Visible = False
                LS_FingerPullSecondaryPanel.Visible = False
                LS_EdgePull.Visible = False
                LS_EdgePullPrimaryPanel.Visible = False
                LS_EdgePullSecondaryPanel.Visible = False

                ' The unit-level pulls use the same hinging and ISV test as the unit-level Panel
                ' Hardware list.
                If (LS_UnitHinging.Contains("L") Or LS_UnitHinging.Contains("R") Or LS_UnitHinging.Contains("A")) And Not (LS_BackEndValue = "Left Panel - ISV" Or LS_BackEndValue = "Right Panel - ISV") Then
                    LS_FingerPull.InfoLinkURL = GetInfoLinkURL("LiftSlideFingerPullInfoLink.pdf")
                    LS_EdgePull.InfoLinkURL = GetInfoLinkURL("EdgePullInfoLink.pdf")
                    LS_FingerPull.InfoLinkToolTipMessage = "Finger Pull Information"
                    LS_FingerPull.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"
                    LS_EdgePull.InfoLinkToolTipMessage = "Edge Pull Information"
                    LS_EdgePull.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"
                    LS_FingerPull.Visible = True
                    ' The colour suffix picks the inset-handle finger pull set, for example Matte
                    ' Black gives LS3-BK. Any other colour with the inset handle uses the
                    ' standard LS2 set.
                    If LS_DoorHandleTypeBackEndValue = "180 Inset Handle" Then
                        If LS_HardwareColorBackEndValue = "Matte Black" Then
                            LS_SearchKeys = "LS3-BK"
                        ElseIf LS_HardwareColorBackEndValue = "Rustic Umber" Then
                            LS_SearchKeys = "LS3-RU"
                        ElseIf LS_HardwareColorBackEndValue = "Silver" Then
                            LS_SearchKeys = "LS3-SV"
                        Else
                            LS_SearchKeys = "LS2"
                        End If
                    Else
                        LS_SearchKeys = "LS2"
                    End If

                    LS_FingerPull.HideAllAnswers()
                    For Each LS_Answer As Answer In LS_FingerPull.Answers
                        LS_String1 = PK_LookupAttribute(SourceWindow, "121", LS_SearchKeys, LS_Answer.BackendName, "-")
                        If LS_String1 = "True" Then
                            LS_Answer.Visible = True
                        End If
                    Next
                    LS_EdgePull.Visible = True
                    ' Edge Pull shows all its answers without any lookup. The lock height rule at
                    ' the end of this section can still hide it again.
                    LS_EdgePull.ShowAllAnswers()
                End If

                If LS_BackEndValue = "Left Panel - ISV" Or LS_BackEndValue = "Right Panel - ISV" Then
                    ' The primary finger pull is skipped only for an exact "Fixed Double Handle
                    ' with Cylinder". Other fixed hardware still shows it.
                    If LS_HardwareHinge <> "Fixed Double Handle with Cylinder" Then
                        LS_FingerPullPrimaryPanel.InfoLinkURL = GetInfoLinkURL("LiftSlideFingerPullInfoLink.pdf")
                        LS_FingerPullPrimaryPanel.InfoLinkToolTipMessage = "Finger Pull Information"
                        LS_FingerPullPrimaryPanel.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"
                        LS_FingerPullPrimaryPanel.Visible = True

                        ' Uses the same colour-to-key mapping as the unit-level Finger Pull.
                        If LS_DoorHandleTypeBackEndValue = "180 Inset Handle" Then
                            If LS_HardwareColorBackEndValue = "Matte Black" Then
                                LS_SearchKeys = "LS3-BK"
                            ElseIf LS_HardwareColorBackEndValue = "Rustic Umber" Then
                                LS_SearchKeys = "LS3-RU"
                            ElseIf LS_HardwareColorBackEndValue = "Silver" Then
                                LS_SearchKeys = "LS3-SV"
                            Else
                                LS_SearchKeys = "LS2"
                            End If
                        Else
                            LS_SearchKeys = "LS2"
                        End If

                        LS_FingerPullPrimaryPanel.HideAllAnswers()
                        For Each LS_Answer As Answer In LS_FingerPullPrimaryPanel.Answers
                            LS_String1 = PK_LookupAttribute(SourceWindow, "121", LS_SearchKeys, LS_Answer.BackendName, "-")
                            If LS_String1 = "True" Then
                                LS_Answer.Visible = True
                            End If
                        Next
                        ' After filtering, a current Polished Brass answer is replaced by Bright
                        ' Brass when both answers exist. The replacement happens before
                        ' ValidateCurrentQuestion runs on this question.
                        If LS_FingerPullPrimaryPanel.CurrentAnswer IsNot Nothing AndAlso LS_FingerPullPrimaryPanel.Answers("Polished Brass") IsNot Nothing AndAlso LS_FingerPullPrimaryPanel.CurrentAnswer Is LS_FingerPullPrimaryPanel.Answers("Polished Brass") AndAlso _
                        LS_FingerPullPrimaryPanel.Answers("Bright Brass") IsNot Nothing Then
                            LS_FingerPullPrimaryPanel.CurrentAnswer = LS_FingerPullPrimaryPanel.Answers("Bright Brass")
                        End If
                    End If

                    ' Mirrors the primary panel: skipped only when Secondary Panel Hardware is
                    ' exactly the fixed double handle.
                    If LS_SecondaryPanelHardware <> "Fixed Double Handle with Cylinder" Then
                        LS_FingerPullSecondaryPanel.InfoLinkURL = GetInfoLinkURL("LiftSlideFingerPullInfoLink.pdf")
                        LS_FingerPullSecondaryPanel.InfoLinkToolTipMessage = "Finger Pull Information"
                        LS_FingerPullSecondaryPanel.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"
                        LS_FingerPullSecondaryPanel.Visible = True

                        If LS_DoorHandleTypeBackEndValue = "180 Inset Handle" Then
                            If LS_HardwareColorBackEndValue = "Matte Black" Then
                                LS_SearchKeys = "LS3-BK"
                            ElseIf LS_HardwareColorBackEndValue = "Rustic Umber" Then
                                LS_SearchKeys = "LS3-RU"
                            ElseIf LS_HardwareColorBackEndValue = "Silver" Then
                                LS_SearchKeys = "LS3-SV"
                            Else
                                LS_SearchKeys = "LS2"
                            End If
                        Else
                            LS_SearchKeys = "LS2"
                        End If

                        LS_FingerPullSecondaryPanel.HideAllAnswers()
                        For Each LS_Answer As Answer In LS_FingerPullSecondaryPanel.Answers
                            LS_String1 = PK_LookupAttribute(SourceWindow, "121", LS_SearchKeys, LS_Answer.BackendName, "-")
                            If LS_String1 = "True" Then
                                LS_Answer.Visible = True
                            End If
                        Next
                        If LS_FingerPullSecondaryPanel.CurrentAnswer IsNot Nothing AndAlso LS_FingerPullSecondaryPanel.Answers("Polished Brass") IsNot Nothing AndAlso LS_FingerPullSecondaryPanel.CurrentAnswer Is LS_FingerPullSecondaryPanel.Answers("Polished Brass") AndAlso _
                        LS_FingerPullSecondaryPanel.Answers("Bright Brass") IsNot Nothing Then
                            LS_FingerPullSecondaryPanel.CurrentAnswer = LS_FingerPullSecondaryPanel.Answers("Bright Brass")
                        End If
                    End If

                    ' In every ISV case, both panel edge pulls are shown with all answers,
                    ' whatever hardware was chosen.
                    LS_EdgePullPrimaryPanel.Visible = True
                    LS_EdgePullPrimaryPanel.ShowAllAnswers()
                    If LS_EdgePullPrimaryPanel IsNot Nothing Then
                        LS_EdgePullPrimaryPanel.InfoLinkURL = GetInfoLinkURL("EdgePullInfoLink.pdf")
                        LS_EdgePullPrimaryPanel.InfoLinkToolTipMessage = "Edge Pull Information"
                        LS_EdgePullPrimaryPanel.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"
                    End If
                    LS_EdgePullSecondaryPanel.Visible = True
                    LS_EdgePullSecondaryPanel.ShowAllAnswers()
                    If LS_EdgePullSecondaryPanel IsNot Nothing Then
                        LS_EdgePullSecondaryPanel.InfoLinkURL = GetInfoLinkURL("EdgePullInfoLink.pdf")
                        LS_EdgePullSecondaryPanel.InfoLinkToolTipMessage = "Edge Pull Information"
                        LS_EdgePullSecondaryPanel.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"
                    End If
                End If
                '2/7/2012 - Modified the code below as the CC is no longer in use
                '02/05/2014 - Reactivating this functionality in anticipation of 39 1/2" High Lift and Slide Flush Mount Stations
                If LS_FingerPullStationary <> "39 1/2"" Lock Height" Then
                    LS_EdgePull.Visible = False
                    LS_EdgePullPrimaryPanel.Visible = False
                    LS_EdgePullSecondaryPanel.Visible = False
                End If
            End If
        End If

        ' The finger pulls are validated with the window, and the edge pulls with Nothing.
        ValidateCurrentQuestion(LS_FingerPull, SourceWindow)
        ValidateCurrentQuestion(LS_FingerPullPrimaryPanel, SourceWindow)
        ValidateCurrentQuestion(LS_FingerPullSecondaryPanel, SourceWindow)
        ValidateCurrentQuestion(LS_EdgePull, Nothing)
        ValidateCurrentQuestion(LS_EdgePullPrimaryPanel, Nothing)
        ValidateCurrentQuestion(LS_EdgePullSecondaryPanel, Nothing)

        '7/13/2012 - New code implemented below for UT_ Question
        LS_LockingLugsPrep = LS_HWQuestGroup.Questions("Locking Lugs Prep")
        If LS_LockingLugsPrep IsNot Nothing Then
            ' Locking Lugs Prep applies only to Frame Only on non-VistaLuxeAL units. Frame Only
            ' matches none of the other sections' unit-type tests. The question is never hidden
            ' here, so otherwise it keeps its entry visibility.
            If LS_UnitType = "Frame Only" And Not LS_IsVistaLuxeAL Then
                If LS_UnitType = "Frame Only" Then
                    LS_LockingLugsPrep.Visible = True
                End If
            End If
        End If
        'CCTNUVIS-1250 - PK 3.0.1.2
        ValidateCurrentQuestion(LS_LockingLugsPrep, Nothing)

        'CCTNUVIS-1250 - Applies for Unit and Primary and Secondary Panel - PK 3.0.1.2
        LS_ApplyChannel = LS_HWQuestGroup.Questions("Apply Hardware Channel")
        If LS_ApplyChannel IsNot Nothing Then
            If (LS_UnitType = "Sash Only" And Not LS_SubUnitType = "All") And Not LS_IsVistaLuxeAL Then
                Dim LS_TempValue As Boolean = False
                ' Same pocket-side test as Handle / Escutcheon Prep, but without the AllStat
                ' exclusion. For example, an AllStat sub unit can show the channel but not the
                ' prep.
                If Not (LS_PocketSide = "S" And Not (LS_PanelLocation = "S" Or LS_LeastactivePanel = "S")) Then
                    LS_TempValue = True
                End If
                If LS_TempValue = True Then
                    LS_ApplyChannel.Visible = True
                End If
            End If
        End If
        'CCTNUVIS-1250 - PK 3.0.1.2
        ValidateCurrentQuestion(LS_ApplyChannel, Nothing)


        ' From here on, LS_BackEndValue holds the Apply Hardware Channel answer, read after
        ' validation, and no longer the Primary Panel value.
        LS_BackEndValue = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Apply Hardware Channel", True, LS_TestVar)
        'CCTNUVIS-1250 - Applies for Unit and Primary and Secondary Panel - PK 3.0.1.2
        LS_ApplyPull = LS_HWQuestGroup.Questions("Apply Edge Pull")
        If LS_ApplyPull IsNot Nothing Then
            If (LS_UnitType = "Sash Only" And Not LS_SubUnitType = "All") And Not LS_IsVistaLuxeAL Then
                Dim LS_TempValue As Boolean = False
                ' Shown only for a Primary or Secondary panel whose Apply Hardware Channel answer
                ' is "Yes". For example, "Active Stat" never shows it, whatever the channel
                ' answer.
                If ((LS_PanelType = "Primary") Or (LS_PanelType = "Secondary")) And (LS_BackEndValue = "Yes") Then
                    LS_TempValue = True
                End If
                If LS_TempValue = True Then
                    LS_ApplyPull.Visible = True
                End If
            End If
        End If
        'CCTNUVIS-1250 - PK 3.0.1.2
        ValidateCurrentQuestion(LS_ApplyPull, Nothing)

        'CCTNUVIS-1250 - Applies for Unit and Primary and Secondary Panel - PK 3.0.1.2
        LS_AllowPocketWheels = LS_HWQuestGroup.Questions("Apply Wheels")
        If LS_AllowPocketWheels IsNot Nothing Then
            If (LS_UnitType = "Sash Only" And Not LS_SubUnitType = "All") And Not LS_IsVistaLuxeAL Then
                Dim LS_TempValue As Boolean = False
                ' Same pocket-side test and AllStat exclusion as Handle / Escutcheon Prep.
                If Not (LS_PocketSide = "S" And Not (LS_PanelLocation = "S" Or LS_LeastactivePanel = "S")) Then
                    If Not LS_IsAllStat Then
                        LS_TempValue = True
                    End If
                End If
                If LS_TempValue = True Then
                    LS_AllowPocketWheels.Visible = True
                End If
            End If
        End If
        'CCTNUVIS-1250 - PK 3.0.1.2
        ValidateCurrentQuestion(LS_AllowPocketWheels, Nothing)

        'CCTNUVIS-1250 - PY 3.0.1.2
        LS_ExteriorFingerPullPrep = LS_HWQuestGroup.Questions("Exterior Finger Pull Prep")
        If LS_ExteriorFingerPullPrep IsNot Nothing Then
            If (LS_UnitType = "Sash Only" And Not LS_SubUnitType = "All") And Not LS_IsVistaLuxeAL Then
                ' Needs a Primary or Secondary panel whose escutcheon prep is neither "Custom" nor
                ' the fixed double handle, and whose Key Cylinder answer does not contain "Full".
                ' Both values were read after their own validation.
                If ((LS_PanelType = "Primary") Or (LS_PanelType = "Secondary")) And Not (LS_HandleEscutcheonPrep = "Custom" Or LS_HandleEscutcheonPrep = "Fixed Double Handle with Cylinder" Or LS_KeyCylinderBackendValue.Contains("Full")) Then
                    LS_ExteriorFingerPullPrep.Visible = True
                End If
            End If
        End If
        'CCTNUVIS-1250 - PK 3.0.1.2
        ValidateCurrentQuestion(LS_ExteriorFingerPullPrep, Nothing)
    End Sub



#End Region

End Class
