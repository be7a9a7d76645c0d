' Sets which lift-and-slide hardware questions in the "Hardware-Accessories" group are visible and
' which of their answers can be chosen. A single private routine first reads the unit's
' configuration: unit type, sub unit, panel list, sash operations, panel type and product flags.
' It then walks the hardware questions in a fixed order. Most answer lists are narrowed by asking
' CommonConstants.PK_LookupAttribute, answer by answer, whether a key such as "LS1" or "LOC3"
' allows that answer, so each section first picks a key from the unit's state. After each section
' its questions go through ValidateCurrentQuestion and their answers are read back with
' GetQuestionCurrentBackEndValue, and later sections branch on those values, so the sections must
' keep their current order.
Imports System.Collections.Generic
Imports WeltaRia.VSACommon
Imports TormeVex
Imports WeltaRia.Windows.CSSharedFunctions
Imports WeltaRia.Windows.CHelperFunctions

Partial Public Class WindowQuestionFiltering_Hardware_Accessories : Inherits VSAPKLibrary
#Region "Private Functions"
    ''' <summary>
    ''' Works only through SourceWindow and its "Hardware-Accessories" group and returns nothing. A
    ''' missing question does not stop the routine: each section tests its own questions for Nothing
    ''' and skips its filtering when one is absent, while the validation calls after it still run.
    ''' </summary>
    Private Sub Filter_LiftAndSlideHardware(ByVal SourceWindow As AWindow)
        ' Any window that is not lift-and-slide leaves the whole group untouched, because nothing
        ' below runs, including every validation call.
        If ((CC_IsLiftandSlide(SourceWindow)) = False) Then Exit Sub

        ' tmpAnswer and strType are shared by every answer-filtering loop below; strType holds
        ' each lookup result, and only the exact string "True" makes an answer visible.
        Dim strValue As String
        Dim tmpAnswer As Answer
        Dim strType As String

        With SourceWindow

            Dim ThisQuestionGroup As QuestionGroup = .QuestionGroups("Hardware-Accessories")
            ' tmplist is handed to ValidateInternalAnswers for Door Hardware Color; it only ever
            ' receives "Custom Hardware Color", when the colour key is LS1, and otherwise stays
            ' empty.
            Dim tmplist As New List(Of String)
            Dim tmpCurrValuelist As New List(Of String)

            ' strValue is the Primary Panel back-end value; "Left Panel - ISV" or "Right Panel -
            ' ISV" moves most sections from the single questions (Panel Hardware, Finger Pull,
            ' Edge Pull) to their Primary and Secondary pairs.
            strValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Primary Panel", True, "")
            ' strUnitType and strSubUnitAll set the scope of every section: whole-unit sections
            ' run for Complete Unit, Mull Kit, or Sash Only with sub unit "All", while Handle /
            ' Escutcheon Prep and the Apply questions run only for Sash Only with one specific sub
            ' unit such as "2nd".
            Dim strUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
            Dim strSillType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sill Type", True, "")
            Dim strSubUnitAll As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True, "")

            ' strLSPanelType is compared with "Active Stat", "Primary" and "Secondary" in Handle /
            ' Escutcheon Prep, Apply Edge Pull and Exterior Finger Pull Prep.
            Dim strLSPanelType As String = CustomString("ReturnLSPanelType", Nothing, SourceWindow)
            Dim strPocket As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Pocket", True, "")
            Dim blnVistaLuxeAL As Boolean = CC_IsVistaLuxeAL(SourceWindow)
            Dim blnIsAllStat As Boolean = CC_IsAllStat(SourceWindow)
            Dim blnIsCenterStat As Boolean = CC_IsCenterStat(SourceWindow)
            Dim blnIsKWIKUpdate As Boolean = CC_IsUserOnDevServer(SourceWindow)

            ' All ten sash operations are read up front so that strHinge and strActive can each
            ' pick one by position without further lookups.
            Dim str1stSO As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "1st Sash Operation", False, "")
            Dim str2ndSO As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "2nd Sash Operation", False, "")
            Dim str3rdSO As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "3rd Sash Operation", False, "")
            Dim str4thSO As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "4th Sash Operation", False, "")
            Dim str5thSO As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "5th Sash Operation", False, "")
            Dim str6thSO As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "6th Sash Operation", False, "")
            Dim str7thSO As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "7th Sash Operation", False, "")
            Dim str8thSO As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "8th Sash Operation", False, "")
            Dim str9thSO As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "9th Sash Operation", False, "")
            Dim str10thSO As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "10th Sash Operation", False, "")

            ' strPanelList is a string of one-letter panel codes; later tests look for L, R, A and
            ' S in it, or compare it with exact lists such as "LL" or "RRS". iTotalPanels stays 0
            ' when the window has no parent windowset or the windowset has no "Number of Panels
            ' Wide" question.
            Dim strPanelList As String = CustomString("ReturnLSUnitHinging", .ParentCommon, SourceWindow)
            Dim iTotalPanels As Single
            If .ParentWindowset Is Nothing = False Then
                If .ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing = False Then
                    iTotalPanels = .ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                End If
            End If
            Dim strPanelChar As String = ""
            Dim strHinge As String = ""

            ' strPanelChar is the first panel code; Mid returns an empty string when strPanelList
            ' is empty, so no "S" test matches it then.
            strPanelChar = Mid(strPanelList, 1, 1)
            ' strHinge takes the sash operation whose position equals the panel count, which is
            ' the last panel: with 3 panels wide it is str3rdSO. A count of 0, a count above 10 or
            ' a fractional count matches no branch and leaves strHinge empty.
            If iTotalPanels = 1 Then
                strHinge = str1stSO
            ElseIf iTotalPanels = 2 Then
                strHinge = str2ndSO
            ElseIf iTotalPanels = 3 Then
                strHinge = str3rdSO
            ElseIf iTotalPanels = 4 Then
                strHinge = str4thSO
            ElseIf iTotalPanels = 5 Then
                strHinge = str5thSO
            ElseIf iTotalPanels = 6 Then
                strHinge = str6thSO
            ElseIf iTotalPanels = 7 Then
                strHinge = str7thSO
            ElseIf iTotalPanels = 8 Then
                strHinge = str8thSO
            ElseIf iTotalPanels = 9 Then
                strHinge = str9thSO
            ElseIf iTotalPanels = 10 Then
                strHinge = str10thSO
            End If

            Dim strActive As String = ""

            ' strActive is the sash operation of the selected sub unit, and a one-panel unit
            ' always uses the 1st operation whatever the sub unit says. "All" or any other value
            ' matches no branch and leaves strActive empty, which the "S" tests below treat as not
            ' stationary.
            If strSubUnitAll = "1st" Or iTotalPanels = 1 Then
                strActive = str1stSO
            ElseIf strSubUnitAll = "2nd" Then
                strActive = str2ndSO
            ElseIf strSubUnitAll = "3rd" Then
                strActive = str3rdSO
            ElseIf strSubUnitAll = "4th" Then
                strActive = str4thSO
            ElseIf strSubUnitAll = "5th" Then
                strActive = str5thSO
            ElseIf strSubUnitAll = "6th" Then
                strActive = str6thSO
            ElseIf strSubUnitAll = "7th" Then
                strActive = str7thSO
            ElseIf strSubUnitAll = "8th" Then
                strActive = str8thSO
            ElseIf strSubUnitAll = "9th" Then
                strActive = str9thSO
            ElseIf strSubUnitAll = "10th" Then
                strActive = str10thSO
            End If


            ' Holds the lookup key of the section being processed. It is not cleared between
            ' sections, only where a section assigns "" itself, so a branch that assigns no key
            ' uses whatever the previous section left in it.
            Dim strSashSOComboQuestion As String = ""

            Dim qPanelCombo As Question = ThisQuestionGroup.Questions("Panel Hardware")
            Dim qPanelPrimaryCombo As Question = ThisQuestionGroup.Questions("Primary Panel Hardware")
            Dim qPanelSecondaryCombo As Question = ThisQuestionGroup.Questions("Secondary Panel Hardware")
            ' All three panel hardware questions must exist or none of them is touched. In
            ' whole-unit scope they are first hidden and then shown selectively, so visibility
            ' left by an earlier pass is cleared; outside that scope their visibility stays as it
            ' was.
            If qPanelCombo Is Nothing = False And qPanelPrimaryCombo Is Nothing = False And qPanelSecondaryCombo Is Nothing = False Then
                If strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or (strUnitType = "Sash Only" And strSubUnitAll = "All") Then
                    qPanelCombo.Visible = False
                    qPanelPrimaryCombo.Visible = False
                    qPanelSecondaryCombo.Visible = False
                    ' Non-ISV units with at least one L, R or A panel get the single Panel
                    ' Hardware question; for example "SLS" qualifies, while "SS" leaves all three
                    ' questions hidden.
                    If (strPanelList.Contains("L") Or strPanelList.Contains("R") Or strPanelList.Contains("A")) And (strValue <> "Left Panel - ISV" And strValue <> "Right Panel - ISV") Then
                        qPanelCombo.Visible = True
                        ' Filtering pattern used throughout: hide every answer, look up each
                        ' answer's back-end name under the chosen key, and unhide it only on an
                        ' exact "True". An answer the lookup does not approve stays hidden.
                        qPanelCombo.HideAllAnswers()
                        ' VLAL windows take their Panel Hardware list from key VLAL2; all others
                        ' use LS1.
                        If blnVistaLuxeAL = False Then strSashSOComboQuestion = "LS1" Else strSashSOComboQuestion = "VLAL2"
                        For Each tmpAnswer In qPanelCombo.Answers
                            strType = CommonConstants.PK_LookupAttribute(SourceWindow, "132", strSashSOComboQuestion, tmpAnswer.BackendName, "-")
                            If strType = "True" Then tmpAnswer.Visible = True
                        Next
                        ' On a Flush Mount sill, the eight listed layouts (LL, LLL, SL, SLL, RR,
                        ' RRR, RS, RRS) lose Fixed Double Handle with Cylinder. This runs after
                        ' the lookup loop, so it overrides an approval from the lookup; other
                        ' layouts and other sills keep the lookup's result.
                        If qPanelCombo Is Nothing = False AndAlso qPanelCombo.Answers("Fixed Double Handle with Cylinder") Is Nothing = False And strSillType.Contains("Flush Mount") = True Then
                            If strPanelList = "LL" Or strPanelList = "LLL" Or strPanelList = "SL" Or strPanelList = "SLL" Or strPanelList = "RR" Or strPanelList = "RRR" Or strPanelList = "RS" Or strPanelList = "RRS" Then qPanelCombo.Answers("Fixed Double Handle with Cylinder").Visible = False
                        End If
                    End If
                    ' ISV units split the hardware into Primary (key LS1) and Secondary (key LS2),
                    ' but only when blnVistaLuxeAL is False. A VLAL window with an ISV value fails
                    ' both this test and the one above, so all three questions stay hidden.
                    If (strValue = "Left Panel - ISV" Or strValue = "Right Panel - ISV") And blnVistaLuxeAL = False Then
                        qPanelPrimaryCombo.Visible = True
                        qPanelSecondaryCombo.Visible = True
                        strSashSOComboQuestion = "LS1"
                        qPanelPrimaryCombo.HideAllAnswers()
                        For Each tmpAnswer In qPanelPrimaryCombo.Answers
                            strType = CommonConstants.PK_LookupAttribute(SourceWindow, "132", strSashSOComboQuestion, tmpAnswer.BackendName, "-")
                            If strType = "True" Then tmpAnswer.Visible = True
                        Next
                        If qPanelPrimaryCombo Is Nothing = False AndAlso qPanelPrimaryCombo.Answers("Fixed Double Handle with Cylinder") Is Nothing = False And strSillType.Contains("Flush Mount") = True Then
                            If strPanelList = "LL" Or strPanelList = "LLL" Or strPanelList = "SL" Or strPanelList = "SLL" Or strPanelList = "RR" Or strPanelList = "RRR" Or strPanelList = "RS" Or strPanelList = "RRS" Then qPanelPrimaryCombo.Answers("Fixed Double Handle with Cylinder").Visible = False
                        End If
                        strSashSOComboQuestion = "LS2"
                        qPanelSecondaryCombo.HideAllAnswers()
                        For Each tmpAnswer In qPanelSecondaryCombo.Answers
                            strType = CommonConstants.PK_LookupAttribute(SourceWindow, "132", strSashSOComboQuestion, tmpAnswer.BackendName, "-")
                            If strType = "True" Then tmpAnswer.Visible = True
                        Next
                        ' When the primary side already holds Non Removable Flush Folding Handle,
                        ' the secondary side is cut down to that one answer, replacing its LS2
                        ' list. The primary's current answer is read before the primary question
                        ' is validated below.
                        If qPanelPrimaryCombo Is Nothing = False AndAlso qPanelPrimaryCombo.Answers("Non Removable Flush Folding Handle") Is Nothing = False AndAlso qPanelPrimaryCombo.CurrentAnswerBackendName = "Non Removable Flush Folding Handle" Then
                            qPanelSecondaryCombo.HideAllAnswers()
                            qPanelSecondaryCombo.Answers("Non Removable Flush Folding Handle").Visible = True
                        End If
                        ' This Flush Mount rule runs after the single-answer restriction above, so
                        ' it applies to whichever answers the secondary side still shows.
                        If qPanelSecondaryCombo Is Nothing = False AndAlso qPanelSecondaryCombo.Answers("Fixed Double Handle with Cylinder") Is Nothing = False And strSillType.Contains("Flush Mount") = True Then
                            If strPanelList = "LL" Or strPanelList = "LLL" Or strPanelList = "SL" Or strPanelList = "SLL" Or strPanelList = "RR" Or strPanelList = "RRR" Or strPanelList = "RS" Or strPanelList = "RRS" Then qPanelSecondaryCombo.Answers("Fixed Double Handle with Cylinder").Visible = False
                        End If
                    End If
                End If
            End If

            ' These validations run even when the block above was skipped. The three hardware
            ' values are read only after them, so Key Cylinder, Handle Style and Finger Pull see
            ' the answers as they stand after validation.
            ValidateCurrentQuestion(qPanelCombo, Nothing)
            ValidateCurrentQuestion(qPanelPrimaryCombo, Nothing)
            ValidateCurrentQuestion(qPanelSecondaryCombo, Nothing)

            Dim strHardware As String 'Panel hardware for either inactive, primary or secondary panel 
            Dim strHardwarePrimary As String 'Primary Panel hardware
            Dim strHardwarSecondary As String 'Secondary Panel hardware
            strHardware = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Panel Hardware", True, "")
            strHardwarePrimary = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Primary Panel Hardware", True, "")
            strHardwarSecondary = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Secondary Panel Hardware", True, "")

            Dim qHardware As Question = ThisQuestionGroup.Questions("Hardware for Least Active Panels")
            Dim qHardwarePrimary As Question = ThisQuestionGroup.Questions("Hardware for Least Active Panels (Primary Side)")
            Dim qHardwareSecondary As Question = ThisQuestionGroup.Questions("Hardware for Least Active Panels (Secondary Side)")

            ' Only non-VLAL windows in whole-unit scope reach the filtering here; for VLAL windows
            ' the three least-active questions keep whatever visibility they had.
            If qHardware Is Nothing = False And qHardwarePrimary Is Nothing = False And qHardwareSecondary Is Nothing = False Then
                If strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or (strUnitType = "Sash Only" And strSubUnitAll = "All") Then
                    If blnVistaLuxeAL = False Then
                        qHardware.Visible = False
                        qHardwarePrimary.Visible = False
                        qHardwareSecondary.Visible = False
                        If (strPanelList.Contains("L") Or strPanelList.Contains("R") Or strPanelList.Contains("A")) And (strValue <> "Left Panel - ISV" And strValue <> "Right Panel - ISV") Then
                            ' The outer test also admits lists whose only operating code is A, but
                            ' this test needs an L or R, so an A-only list keeps the question
                            ' hidden. A one-panel unit also keeps it hidden; any other count,
                            ' including 0 when no panel count was found, shows it with key LS3.
                            If strPanelList.Contains("L") Or strPanelList.Contains("R") Then
                                If iTotalPanels = 1 Then
                                Else
                                    qHardware.Visible = True
                                    strSashSOComboQuestion = "LS3"
                                    qHardware.HideAllAnswers()
                                    For Each tmpAnswer In qHardware.Answers
                                        strType = CommonConstants.PK_LookupAttribute(SourceWindow, "132", strSashSOComboQuestion, tmpAnswer.BackendName, "-")
                                        If strType = "True" Then tmpAnswer.Visible = True
                                    Next
                                    ' A flush folding handle chosen on Panel Hardware limits the
                                    ' least-active panels to that same handle, overriding the LS3
                                    ' list.
                                    If strHardware = "Non Removable Flush Folding Handle" Then
                                        qHardware.HideAllAnswers()
                                        qHardware.Answers.SetVisible(True, "Non Removable Flush Folding Handle")
                                    End If
                                End If
                            End If
                        End If
                        If (strValue = "Left Panel - ISV" Or strValue = "Right Panel - ISV") Then
                            ' The primary side needs primary hardware containing "Fixed". Beyond
                            ' that, Left Panel - ISV needs "LL" in the list or a leading S, and
                            ' Right Panel - ISV needs "RR" or a trailing S. For example "SLL" with
                            ' Left Panel - ISV and primary "Fixed Double Handle with Cylinder"
                            ' shows it.
                            If ((strValue = "Left Panel - ISV" And (strPanelList.Contains("LL") Or strPanelList.StartsWith("S"))) Or (strValue = "Right Panel - ISV" And (strPanelList.Contains("RR") Or strPanelList.EndsWith("S")))) And strHardwarePrimary.Contains("Fixed") Then
                                qHardwarePrimary.Visible = True
                                strSashSOComboQuestion = "LS3"
                                qHardwarePrimary.HideAllAnswers()
                                For Each tmpAnswer In qHardwarePrimary.Answers
                                    strType = CommonConstants.PK_LookupAttribute(SourceWindow, "132", strSashSOComboQuestion, tmpAnswer.BackendName, "-")
                                    If strType = "True" Then tmpAnswer.Visible = True
                                Next
                            End If

                            ' The secondary side swaps the tests: Left Panel - ISV looks for "RR"
                            ' or a trailing S, Right Panel - ISV for "LL" or a leading S. With
                            ' "SLL" and Left Panel - ISV neither holds, so only the primary side
                            ' appears; with "LLRR" both sides can appear, each needing its own
                            ' "Fixed" hardware.
                            If ((strValue = "Left Panel - ISV" And (strPanelList.Contains("RR") Or strPanelList.EndsWith("S"))) Or (strValue = "Right Panel - ISV" And (strPanelList.Contains("LL") Or strPanelList.StartsWith("S")))) And strHardwarSecondary.Contains("Fixed") Then
                                qHardwareSecondary.Visible = True
                                strSashSOComboQuestion = "LS3"
                                qHardwareSecondary.HideAllAnswers()
                                For Each tmpAnswer In qHardwareSecondary.Answers
                                    strType = CommonConstants.PK_LookupAttribute(SourceWindow, "132", strSashSOComboQuestion, tmpAnswer.BackendName, "-")
                                    If strType = "True" Then tmpAnswer.Visible = True
                                Next
                            End If
                        End If
                    End If
                End If
            End If

            ValidateCurrentQuestion(qHardware, Nothing)
            ValidateCurrentQuestion(qHardwarePrimary, Nothing)
            ValidateCurrentQuestion(qHardwareSecondary, Nothing)

            '************************* Hardware for Stationary Panels ******************************
            Dim qHardwareInactive As Question = ThisQuestionGroup.Questions("Hardware for Stationary Panels")
            If qHardwareInactive Is Nothing = False Then
                If strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or (strUnitType = "Sash Only" And strSubUnitAll = "All") Then
                    If blnVistaLuxeAL = False Then
                        qHardwareInactive.Visible = False
                        ' Stationary-panel hardware appears only when the list has no L, R or A
                        ' code and is not exactly "S". For example "SS" shows it with key LS4,
                        ' while "S" alone, or any list with an operating code, keeps it hidden.
                        If (strPanelList.Contains("L") = False And strPanelList.Contains("R") = False) And strPanelList.Contains("A") = False And strPanelList <> "S" Then
                            qHardwareInactive.Visible = True
                            strSashSOComboQuestion = "LS4"
                        End If
                        ' The key variable is shared with the earlier sections, so this test
                        ' depends on what they left in it as well as on the assignment above.
                        If strSashSOComboQuestion <> "" Then
                            qHardwareInactive.HideAllAnswers()
                            For Each tmpAnswer In qHardwareInactive.Answers
                                strType = CommonConstants.PK_LookupAttribute(SourceWindow, "132", strSashSOComboQuestion, tmpAnswer.BackendName, "-")
                                If strType = "True" Then tmpAnswer.Visible = True
                            Next
                        End If
                    End If
                End If
            End If

            ValidateCurrentQuestion(qHardwareInactive, Nothing)

            '************************* Handle / Escutcheon Prep ******************************
            Dim qHandlePrep As Question = ThisQuestionGroup.Questions("Handle / Escutcheon Prep")
            If qHandlePrep Is Nothing = False Then
                ' Handle / Escutcheon Prep and the Apply questions below are per-panel: they run
                ' only for Sash Only with one specific sub unit and never for VLAL. They only set
                ' Visible to True and never hide the question here.
                If (strUnitType = "Sash Only" And (strSubUnitAll <> "All")) And blnVistaLuxeAL = False Then
                    Dim blnHardwareISV_shownPrep As Object = False
                    ' The question is shown unless the selected panel is stationary ("S") while
                    ' neither the first panel code nor the last panel's operation is "S"; it is
                    ' also never shown on an all-stationary unit. For example strActive "S" with
                    ' strPanelChar "L" and strHinge "R" hides it, and strActive "S" with
                    ' strPanelChar "S" shows it.
                    If ((strActive = "S" And Not (strPanelChar = "S" Or strHinge = "S")) = False) And blnIsAllStat = False Then blnHardwareISV_shownPrep = True
                    If blnHardwareISV_shownPrep = True Then qHandlePrep.Visible = True

                    If qHandlePrep Is Nothing = False Then
                        ' Key choice: "Active Stat", or an L or R operation on a panel that is
                        ' neither Primary nor Secondary, gives LS3; otherwise Secondary gives LS2
                        ' and Primary gives LS8. For example operation "L" on a Primary panel
                        ' gives LS8. In any other case nothing is assigned and the earlier key is
                        ' used.
                        If strLSPanelType = "Active Stat" Or ((strActive = "L" Or strActive = "R") And Not (strLSPanelType = "Primary" Or strLSPanelType = "Secondary")) Then
                            strSashSOComboQuestion = "LS3"
                        ElseIf strLSPanelType = "Secondary" Then
                            strSashSOComboQuestion = "LS2"
                        ElseIf strLSPanelType = "Primary" Then
                            strSashSOComboQuestion = "LS8"
                        End If

                        ' Answers are filtered here even when the question was not made visible
                        ' above.
                        qHandlePrep.HideAllAnswers()
                        For Each tmpAnswer In qHandlePrep.Answers
                            strType = CommonConstants.PK_LookupAttribute(SourceWindow, "132", strSashSOComboQuestion, tmpAnswer.BackendName, "-")
                            If strType = "True" Then tmpAnswer.Visible = True
                        Next
                    End If
                End If
            End If

            ValidateCurrentQuestion(qHandlePrep, Nothing)
            ' strHandlePrep feeds Key Cylinder and Exterior Finger Pull Prep, so it is read only
            ' after validation.
            Dim strHandlePrep As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Handle / Escutcheon Prep", True, "")

            '************************* Handle Style ******************************
            Dim strHandleStyle As String
            Dim strDoorHandleColor As String
            Dim qHandleStyle As Question = ThisQuestionGroup.Questions("Handle Style")
            Dim qDoorHandleType As Question = ThisQuestionGroup.Questions("Door Handle Type")
            Dim qDoorHandleColor As Question = ThisQuestionGroup.Questions("Door Hardware Color")
            Dim qHardwareColor As Question = ThisQuestionGroup.Questions("Hardware Color")
            Dim blnVivante As Boolean = CC_IsVivante(SourceWindow)
            Dim blnUltra As Boolean = CC_IsUltra(SourceWindow)

            ' Handle Style and Door Hardware Color are filtered together and both must exist. In
            ' whole-unit scope both start hidden, and a panel list of exactly "S" leaves them
            ' hidden.
            If qHandleStyle Is Nothing = False And qDoorHandleColor Is Nothing = False Then
                If strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or (strUnitType = "Sash Only" And strSubUnitAll = "All") Then
                    qDoorHandleColor.Visible = False
                    qHandleStyle.Visible = False
                    If strPanelList = "S" Then
                    Else
                        qHandleStyle.Visible = True
                        qHandleStyle.HideAllAnswers()
                        ' Ultra windows pick their handle styles from the hardware: a Non
                        ' Removable Flush Folding Handle on Panel Hardware or Primary Panel
                        ' Hardware allows only 180 Inset Handle, and anything else allows 100
                        ' Series and 300 Series. Vivante adds three levers. With neither flag set,
                        ' no style answer stays visible.
                        If blnUltra = True Then
                            If strHardware = "Non Removable Flush Folding Handle" Or strHardwarePrimary = "Non Removable Flush Folding Handle" Then
                                qHandleStyle.Answers("180 Inset Handle").Visible = True
                            Else
                                qHandleStyle.Answers("100 Series").Visible = True
                                qHandleStyle.Answers("300 Series").Visible = True
                            End If
                        End If
                        If blnIsKWIKUpdate = True Then
                        End If
                        If blnVivante = True Then
                            qHandleStyle.Answers("Large Hook Lever").Visible = True
                            qHandleStyle.Answers("Flat Lever").Visible = True
                            qHandleStyle.Answers("Ruby Lever").Visible = True
                        End If

                        ' Handle Style is validated before its current answer picks the colour
                        ' key, so the key follows the answer left after validation.
                        ValidateCurrentQuestion(qHandleStyle, Nothing)
                        qDoorHandleColor.Visible = True
                        ' Cleared so the colour key comes only from the branches below; for
                        ' example an Ultra window with no current style leaves it empty.
                        strSashSOComboQuestion = ""

                        ' Colour key precedence: Ultra first (LS3 for 180 Inset Handle, LS1 for
                        ' any other chosen style), then VLAL ("VLAL1A" when Panel Hardware
                        ' contains "Purity", else "VLAL1B"), then Vivante ("ARI"). Only the first
                        ' matching branch applies, even when several flags are True.
                        If blnUltra = True Then
                            If qHandleStyle.CurrentAnswer Is Nothing = False Then
                                If qHandleStyle.Answers("180 Inset Handle") Is Nothing = False Then
                                    If qHandleStyle.CurrentAnswer Is qHandleStyle.Answers("180 Inset Handle") Then
                                        strSashSOComboQuestion = "LS3"
                                    Else
                                        strSashSOComboQuestion = "LS1"
                                    End If
                                End If
                            End If
                        ElseIf blnVistaLuxeAL = True Then
                            If strHardware.Contains("Purity") = True Then
                                strSashSOComboQuestion = "VLAL1A"
                            Else
                                strSashSOComboQuestion = "VLAL1B"
                            End If
                        ElseIf blnVivante = True Then
                            strSashSOComboQuestion = "ARI"
                        End If

                        qDoorHandleColor.HideAllAnswers()
                        For Each tmpAnswer In qDoorHandleColor.Answers
                            ' Colour answers are looked up with "121" where the hardware lookups
                            ' use "132"; the Finger Pull lookups use "121" as well.
                            strType = CommonConstants.PK_LookupAttribute(SourceWindow, "121", strSashSOComboQuestion, tmpAnswer.BackendName, "-")
                            If strType = "True" Then tmpAnswer.Visible = True
                        Next

                        ' Only the LS1 key puts "Custom Hardware Color" into the list that goes to
                        ' ValidateInternalAnswers below.
                        If strSashSOComboQuestion = "LS1" Then
                            tmplist.Add("Custom Hardware Color")
                        End If
                        ' A current Polished Brass answer is switched to Bright Brass when that
                        ' answer exists. This runs after the filtering, so the switch happens
                        ' whether or not Bright Brass was made visible.
                        If qDoorHandleColor.CurrentAnswer Is Nothing = False Then
                            If qDoorHandleColor.Answers("Polished Brass") Is Nothing = False Then
                                If qDoorHandleColor.CurrentAnswer Is qDoorHandleColor.Answers("Polished Brass") Then
                                    If qDoorHandleColor.Answers("Bright Brass") Is Nothing = False Then
                                        qDoorHandleColor.CurrentAnswer = qDoorHandleColor.Answers("Bright Brass")
                                    End If
                                End If
                            End If
                        End If

                    End If
                End If
            End If

            ' This validation of Handle Style also covers passes where the block above was
            ' skipped. The style and colour read afterwards drive Handle Location and the
            ' finger-pull keys.
            ValidateCurrentQuestion(qHandleStyle, Nothing)
            ValidateInternalAnswers(SourceWindow, qDoorHandleColor, tmplist)
            ValidateCurrentQuestion(qDoorHandleColor, Nothing)
            strHandleStyle = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Handle Style", True, "")
            strDoorHandleColor = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware Color", True, "")

            '************************* Handle Location ******************************
            Dim qHandleLocation As Question = ThisQuestionGroup.Questions("Handle Location")
            If qHandleLocation Is Nothing = False Then
                If strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or (strUnitType = "Sash Only" And strSubUnitAll = "All") Then
                    If blnVistaLuxeAL = False Then
                        strSashSOComboQuestion = ""
                        ' Nothing is filtered until a handle style has been chosen, because the
                        ' key is cleared just above and only assigned inside this test.
                        If strHandleStyle <> "" Then
                            ' Handle Location is made visible only when the list is not exactly
                            ' "S" and the unit is not all-stationary; it is never hidden here.
                            If strPanelList <> "S" And blnIsAllStat = False Then
                                qHandleLocation.Visible = True
                            End If
                            ' The height defaults to 999, so a window tree with no
                            ' ProductFrameSashUnit sub unit falls into LOC4. The loop climbs
                            ' ParentWindow to the top-level unit and reads the Height of its first
                            ' such sub unit.
                            Dim dblSubUnitHeight As Single = 999
                            If SourceWindow Is Nothing = False Then
                                Dim wMyUnit As WeltaRia.Window = SourceWindow
                                While Not wMyUnit.ParentWindow Is Nothing
                                    wMyUnit = wMyUnit.ParentWindow
                                End While
                                Dim wlSUSash As WindowList = wMyUnit.SubUnits.GetByType(SubUnitTypes.ProductFrameSashUnit)
                                If wlSUSash Is Nothing = False Then
                                    If wlSUSash.Count > 0 Then
                                        dblSubUnitHeight = wlSUSash(0).Height
                                    End If
                                End If
                            End If
                            ' Height bands: from 36 up to but not including 54 gives LOC1, from 54
                            ' to under 58 gives LOC2, from 58 to 67 inclusive gives LOC3, and
                            ' above 67 gives LOC4. For example 54 gives LOC2, 67 gives LOC3 and
                            ' 67.5 gives LOC4. Below 36 no key is set and the answers are left
                            ' unfiltered.
                            If dblSubUnitHeight >= 36 And dblSubUnitHeight < 54 Then
                                strSashSOComboQuestion = "LOC1"
                            ElseIf dblSubUnitHeight >= 54 And dblSubUnitHeight < 58 Then
                                strSashSOComboQuestion = "LOC2"
                            ElseIf dblSubUnitHeight >= 58 And dblSubUnitHeight <= 67 Then
                                strSashSOComboQuestion = "LOC3"
                            ElseIf dblSubUnitHeight > 67 Then
                                strSashSOComboQuestion = "LOC4"
                            End If

                        End If
                        ' The location lookup uses "258" instead of the "132" and "121" used by
                        ' the other sections.
                        If strSashSOComboQuestion <> "" And qHandleLocation Is Nothing = False Then
                            qHandleLocation.HideAllAnswers()
                            For Each tmpAnswer In qHandleLocation.Answers
                                strType = CommonConstants.PK_LookupAttribute(SourceWindow, "258", strSashSOComboQuestion, tmpAnswer.BackendName, "-")
                                If strType = "True" Then tmpAnswer.Visible = True
                            Next
                        End If
                    End If
                End If
            End If

            ValidateCurrentQuestion(qHandleLocation, Nothing)
            Dim strHandleLocation As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Handle Location", True, "")

            '************************* Key Cylinder ******************************
            Dim qKeyCylinder As Question = ThisQuestionGroup.Questions("Key Cylinder")
            ' Unlike the other sections, Key Cylinder is hidden first in every case, so it stays
            ' hidden whenever the conditions below reject the unit.
            If qKeyCylinder Is Nothing = False Then qKeyCylinder.Visible = False
            If qKeyCylinder Is Nothing = False Then
                ' The scope here covers every Sash Only unit, not only sub unit "All". It leaves
                ' out a single "S" panel with "No Pocket(s)", and VLAL windows.
                If (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Sash Only") And (strPocket = "No Pocket(s)" And strPanelList = "S") = False And blnVistaLuxeAL = False Then
                    ' Shown when any of Panel Hardware, Primary Panel Hardware, Secondary Panel
                    ' Hardware or Handle / Escutcheon Prep contains "Cylinder".
                    If strHardware.Contains("Cylinder") = True Or strHardwarePrimary.Contains("Cylinder") = True Or strHardwarSecondary.Contains("Cylinder") = True Or strHandlePrep.Contains("Cylinder") Then
                        qKeyCylinder.InfoLinkURL = GetInfoLinkURL("LiftSlideKeyCylinderInfoLink.pdf")
                        qKeyCylinder.InfoLinkToolTipMessage = "Key Cylinder Information"
                        qKeyCylinder.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"
                        qKeyCylinder.Visible = True
                        qKeyCylinder.HideAllAnswers()
                        ' The key is LS7 when any of the same four values contains "Double", and
                        ' LS6 otherwise; for example "Fixed Double Handle with Cylinder" gives
                        ' LS7.
                        If strHardware.Contains("Double") = True Or strHardwarePrimary.Contains("Double") = True Or strHardwarSecondary.Contains("Double") = True Or strHandlePrep.Contains("Double") Then
                            strSashSOComboQuestion = "LS7"
                        Else
                            strSashSOComboQuestion = "LS6"
                        End If
                        For Each tmpAnswer In qKeyCylinder.Answers
                            strType = CommonConstants.PK_LookupAttribute(SourceWindow, "132", strSashSOComboQuestion, tmpAnswer.BackendName, "-")
                            If strType = "True" Then tmpAnswer.Visible = True
                        Next
                    End If
                End If
            End If
            ValidateCurrentQuestion(qKeyCylinder, Nothing)
            ' strKeyCylinder is checked for "Full" by Exterior Finger Pull Prep at the end.
            Dim strKeyCylinder As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Key Cylinder", True, "")

            '************************* Finger Pull ******************************
            Dim qFingerPull As Question = ThisQuestionGroup.Questions("Finger Pull")
            Dim qFingerPullPrimary As Question = ThisQuestionGroup.Questions("Finger Pull - Primary Panel")
            Dim qFingerPullSecondary As Question = ThisQuestionGroup.Questions("Finger Pull - Secondary Panel")

            Dim qEdgePull As Question = ThisQuestionGroup.Questions("Edge Pull")
            Dim qEdgePullPrimary As Question = ThisQuestionGroup.Questions("Edge Pull - Primary Panel")
            Dim qEdgePullSecondary As Question = ThisQuestionGroup.Questions("Edge Pull - Secondary Panel")

            ' All six pull questions must exist. For non-VLAL windows in whole-unit scope all six
            ' start hidden, and the branches below then show them selectively.
            If qFingerPull Is Nothing = False And qFingerPullPrimary Is Nothing = False And qFingerPullSecondary Is Nothing = False And qEdgePull Is Nothing = False And qEdgePullPrimary Is Nothing = False And qEdgePullSecondary Is Nothing = False Then
                If strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or (strUnitType = "Sash Only" And strSubUnitAll = "All") Then
                    If blnVistaLuxeAL = False Then
                        qFingerPull.Visible = False
                        qFingerPullPrimary.Visible = False
                        qFingerPullSecondary.Visible = False
                        qEdgePull.Visible = False
                        qEdgePullPrimary.Visible = False
                        qEdgePullSecondary.Visible = False
                        ' Non-ISV units with an L, R or A panel get Finger Pull and Edge Pull,
                        ' each with its info link. Edge Pull offers all its answers without a
                        ' lookup.
                        If (strPanelList.Contains("L") Or strPanelList.Contains("R") Or strPanelList.Contains("A")) And (strValue <> "Left Panel - ISV" And strValue <> "Right Panel - ISV") Then
                            qFingerPull.InfoLinkURL = GetInfoLinkURL("LiftSlideFingerPullInfoLink.pdf")
                            qEdgePull.InfoLinkURL = GetInfoLinkURL("EdgePullInfoLink.pdf")
                            qFingerPull.InfoLinkToolTipMessage = "Finger Pull Information"
                            qFingerPull.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"
                            qEdgePull.InfoLinkToolTipMessage = "Edge Pull Information"
                            qEdgePull.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"
                            qFingerPull.Visible = True
                            ' With the 180 inset handle, the finger pull key follows the handle
                            ' color: Matte Black uses LS3-BK, Rustic Umber uses LS3-RU and Silver
                            ' uses LS3-SV. Other colours and other handle styles use LS2.
                            If strHandleStyle = "180 Inset Handle" Then
                                If strDoorHandleColor = "Matte Black" Then
                                    strSashSOComboQuestion = "LS3-BK"
                                ElseIf strDoorHandleColor = "Rustic Umber" Then
                                    strSashSOComboQuestion = "LS3-RU"
                                ElseIf strDoorHandleColor = "Silver" Then
                                    strSashSOComboQuestion = "LS3-SV"
                                Else
                                    strSashSOComboQuestion = "LS2"
                                End If
                            Else
                                strSashSOComboQuestion = "LS2"
                            End If
                            qFingerPull.HideAllAnswers()
                            For Each tmpAnswer In qFingerPull.Answers
                                strType = CommonConstants.PK_LookupAttribute(SourceWindow, "121", strSashSOComboQuestion, tmpAnswer.BackendName, "-")
                                If strType = "True" Then tmpAnswer.Visible = True
                            Next
                            qEdgePull.Visible = True
                            qEdgePull.ShowAllAnswers()
                        End If

                        ' ISV units get a finger pull on each side unless that side's hardware is
                        ' exactly "Fixed Double Handle with Cylinder". Each side uses the same key
                        ' rule as the single Finger Pull: for example 180 Inset Handle in Silver
                        ' gives LS3-SV, and any other colour or style gives LS2.
                        If strValue = "Left Panel - ISV" Or strValue = "Right Panel - ISV" Then
                            If strHardwarePrimary <> "Fixed Double Handle with Cylinder" Then
                                qFingerPullPrimary.InfoLinkURL = GetInfoLinkURL("LiftSlideFingerPullInfoLink.pdf")
                                qFingerPullPrimary.InfoLinkToolTipMessage = "Finger Pull Information"
                                qFingerPullPrimary.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"
                                qFingerPullPrimary.Visible = True
                                If strHandleStyle = "180 Inset Handle" Then
                                    If strDoorHandleColor = "Matte Black" Then
                                        strSashSOComboQuestion = "LS3-BK"
                                    ElseIf strDoorHandleColor = "Rustic Umber" Then
                                        strSashSOComboQuestion = "LS3-RU"
                                    ElseIf strDoorHandleColor = "Silver" Then
                                        strSashSOComboQuestion = "LS3-SV"
                                    Else
                                        strSashSOComboQuestion = "LS2"
                                    End If
                                Else
                                    strSashSOComboQuestion = "LS2"
                                End If

                                qFingerPullPrimary.HideAllAnswers()
                                For Each tmpAnswer In qFingerPullPrimary.Answers
                                    strType = CommonConstants.PK_LookupAttribute(SourceWindow, "121", strSashSOComboQuestion, tmpAnswer.BackendName, "-")
                                    If strType = "True" Then tmpAnswer.Visible = True
                                Next
                                ' As with Door Hardware Color, a current Polished Brass finger
                                ' pull is switched to Bright Brass when that answer exists,
                                ' whether or not it is visible.
                                If qFingerPullPrimary.CurrentAnswer Is Nothing = False Then
                                    If qFingerPullPrimary.Answers("Polished Brass") Is Nothing = False Then
                                        If qFingerPullPrimary.CurrentAnswer Is qFingerPullPrimary.Answers("Polished Brass") Then
                                            If qFingerPullPrimary.Answers("Bright Brass") Is Nothing = False Then
                                                qFingerPullPrimary.CurrentAnswer = qFingerPullPrimary.Answers("Bright Brass")
                                            End If
                                        End If
                                    End If
                                End If

                            End If
                            If strHardwarSecondary <> "Fixed Double Handle with Cylinder" Then
                                qFingerPullSecondary.InfoLinkURL = GetInfoLinkURL("LiftSlideFingerPullInfoLink.pdf")
                                qFingerPullSecondary.InfoLinkToolTipMessage = "Finger Pull Information"
                                qFingerPullSecondary.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"
                                qFingerPullSecondary.Visible = True
                                If strHandleStyle = "180 Inset Handle" Then
                                    If strDoorHandleColor = "Matte Black" Then
                                        strSashSOComboQuestion = "LS3-BK"
                                    ElseIf strDoorHandleColor = "Rustic Umber" Then
                                        strSashSOComboQuestion = "LS3-RU"
                                    ElseIf strDoorHandleColor = "Silver" Then
                                        strSashSOComboQuestion = "LS3-SV"
                                    Else
                                        strSashSOComboQuestion = "LS2"
                                    End If
                                Else
                                    strSashSOComboQuestion = "LS2"
                                End If

                                qFingerPullSecondary.HideAllAnswers()
                                For Each tmpAnswer In qFingerPullSecondary.Answers
                                    strType = CommonConstants.PK_LookupAttribute(SourceWindow, "121", strSashSOComboQuestion, tmpAnswer.BackendName, "-")
                                    If strType = "True" Then tmpAnswer.Visible = True
                                Next
                                If qFingerPullSecondary.CurrentAnswer Is Nothing = False Then
                                    If qFingerPullSecondary.Answers("Polished Brass") Is Nothing = False Then
                                        If qFingerPullSecondary.CurrentAnswer Is qFingerPullSecondary.Answers("Polished Brass") Then
                                            If qFingerPullSecondary.Answers("Bright Brass") Is Nothing = False Then
                                                qFingerPullSecondary.CurrentAnswer = qFingerPullSecondary.Answers("Bright Brass")
                                            End If
                                        End If
                                    End If
                                End If

                            End If
                            ' Both ISV edge pulls are shown with all their answers, whatever
                            ' hardware each side has.
                            qEdgePullPrimary.Visible = True
                            qEdgePullPrimary.ShowAllAnswers()
                            If qEdgePullPrimary Is Nothing = False Then
                                qEdgePullPrimary.InfoLinkURL = GetInfoLinkURL("EdgePullInfoLink.pdf")
                                qEdgePullPrimary.InfoLinkToolTipMessage = "Edge Pull Information"
                                qEdgePullPrimary.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"
                            End If
                            qEdgePullSecondary.Visible = True
                            qEdgePullSecondary.ShowAllAnswers()
                            If qEdgePullSecondary Is Nothing = False Then
                                qEdgePullSecondary.InfoLinkURL = GetInfoLinkURL("EdgePullInfoLink.pdf")
                                qEdgePullSecondary.InfoLinkToolTipMessage = "Edge Pull Information"
                                qEdgePullSecondary.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"
                            End If

                        End If
                        ' Edge pulls of every kind remain only when Handle Location is exactly 39
                        ' 1/2" Handle Height; the doubled quote in the literal stands for one
                        ' quote character. This test runs last, so it overrides the Visible
                        ' settings above.
                        If strHandleLocation <> "39 1/2"" Handle Height" Then
                            qEdgePull.Visible = False
                            qEdgePullPrimary.Visible = False
                            qEdgePullSecondary.Visible = False
                        End If
                    End If
                End If
            End If
            ' The finger pulls are validated with SourceWindow and the edge pulls with Nothing;
            ' all six validations run even when the block above was skipped.
            ValidateCurrentQuestion(qFingerPull, SourceWindow)
            ValidateCurrentQuestion(qFingerPullPrimary, SourceWindow)
            ValidateCurrentQuestion(qFingerPullSecondary, SourceWindow)
            ValidateCurrentQuestion(qEdgePull, Nothing)
            ValidateCurrentQuestion(qEdgePullPrimary, Nothing)
            ValidateCurrentQuestion(qEdgePullSecondary, Nothing)

            '************************* Locking Lugs Prep ******************************
            Dim qLockingLugsPrep As Question = ThisQuestionGroup.Questions("Locking Lugs Prep")

            If qLockingLugsPrep Is Nothing = False Then
                ' Locking Lugs Prep belongs only to Frame Only units without VLAL and is only ever
                ' made visible here.
                If strUnitType = "Frame Only" And blnVistaLuxeAL = False Then
                    If strUnitType = "Frame Only" Then
                        qLockingLugsPrep.Visible = True
                    End If
                End If
            End If
            ValidateCurrentQuestion(qLockingLugsPrep, Nothing)

            '************************* Apply Hardware Channel ******************************
            Dim qApplyHardwareChannel As Question = ThisQuestionGroup.Questions("Apply Hardware Channel")

            If qApplyHardwareChannel Is Nothing = False Then
                ' Apply Hardware Channel uses the Handle / Escutcheon Prep visibility rule without
                ' the all-stationary check.
                If (strUnitType = "Sash Only" And strSubUnitAll <> "All") And blnVistaLuxeAL = False Then
                    Dim blnHardwareISV_shownList As Boolean = False

                    ' For example an all-stationary unit with strActive "S" and strPanelChar "S"
                    ' still shows the channel question, although it would hide the prep question.
                    If (strActive = "S" And Not (strPanelChar = "S" Or strHinge = "S")) = False Then blnHardwareISV_shownList = True

                    If blnHardwareISV_shownList = True Then
                        qApplyHardwareChannel.Visible = True
                    End If

                End If
            End If
            ValidateCurrentQuestion(qApplyHardwareChannel, Nothing)
            ' Read after validation because Apply Edge Pull needs "Yes" here, so the channel
            ' section must stay before the edge pull section.
            Dim strApplyHardwareChannel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Apply Hardware Channel", True, "")

            '************************* Apply Edge Pull ******************************
            Dim qApplyEdgePull As Question = ThisQuestionGroup.Questions("Apply Edge Pull")

            If qApplyEdgePull Is Nothing = False Then
                If (strUnitType = "Sash Only" And strSubUnitAll <> "All") And blnVistaLuxeAL = False Then
                    Dim blnHardwareISV_shownEdge As Boolean = False

                    ' Apply Edge Pull appears only on a Primary or Secondary panel whose hardware
                    ' channel answer is exactly "Yes".
                    If (strLSPanelType = "Primary" Or strLSPanelType = "Secondary") And strApplyHardwareChannel = "Yes" Then
                        blnHardwareISV_shownEdge = True
                    End If

                    If blnHardwareISV_shownEdge = True Then
                        qApplyEdgePull.Visible = True
                    End If

                End If
            End If
            ValidateCurrentQuestion(qApplyEdgePull, Nothing)

            '************************* Apply Wheels ******************************
            Dim qApplyWheels As Question = ThisQuestionGroup.Questions("Apply Wheels")

            If qApplyWheels Is Nothing = False Then
                If (strUnitType = "Sash Only" And strSubUnitAll <> "All") And blnVistaLuxeAL = False Then
                    Dim blnHardwareISV_shownWheel As Boolean = False

                    ' Apply Wheels uses exactly the same visibility rule as Handle / Escutcheon
                    ' Prep.
                    If ((strActive = "S" And Not (strPanelChar = "S" Or strHinge = "S")) = False) And blnIsAllStat = False Then blnHardwareISV_shownWheel = True

                    If blnHardwareISV_shownWheel = True Then
                        qApplyWheels.Visible = True
                    End If

                End If
            End If
            ValidateCurrentQuestion(qApplyWheels, Nothing)

            '************************* Exterior Finger Pull Prep ******************************
            Dim qExteriorFingerPullPrep As Question = ThisQuestionGroup.Questions("Exterior Finger Pull Prep")

            If qExteriorFingerPullPrep Is Nothing = False Then
                If (strUnitType = "Sash Only" And strSubUnitAll <> "All") And blnVistaLuxeAL = False Then
                    ' Exterior Finger Pull Prep needs a Primary or Secondary panel.
                    If (strLSPanelType = "Primary" Or strLSPanelType = "Secondary") Then
                        ' The prep must not be "Custom" or "Fixed Double Handle with Cylinder",
                        ' and the key cylinder must not contain "Full". An empty prep or cylinder
                        ' value passes these tests.
                        If (strHandlePrep <> "Custom" And strHandlePrep <> "Fixed Double Handle with Cylinder") And Not strKeyCylinder.Contains("Full") Then
                            qExteriorFingerPullPrep.Visible = True
                        End If
                    End If
                End If
            End If
            ValidateCurrentQuestion(qExteriorFingerPullPrep, Nothing)

        End With

    End Sub
#End Region    'Private methods
End Class
