' Four independent scans run over every window in common.Windows, and each can add one note for
' the whole order. Every scan resets the shared blnFound flag, stops at the first matching window,
' and then adds its note, so a note appears at most once however many windows match. Three scans
' read answers through CSSharedFunctions.GetQuestionCurrentBackEndValue with "" as the fallback,
' while the motor-type scan inspects the question object directly. The first three scans add soft
' limitations and the last adds a manufacturer note; strOverrideSize is neither read nor written
' here.
Imports System.Xml.Serialization


Partial Public Class CalcLimitations
    Inherits GeneratedScript_CalcLimitations

    Private Sub CalculateLimitations_PanelAutomation(ByVal common As VSACommon, ByRef strOverrideSize As String)
        Dim blnFound As Boolean = False
        Dim i As Integer


        ' Each section below clears this flag again, so a match in one section never triggers the
        ' next section's note.
        blnFound = False

        'Add Panel Automation Limitation

        For i = 0 To common.Windows.Count() - 1
            'Get Interior/Exterior Wall Switch Questions
            Dim strIntWallSwitch As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows.Item(i), "Hardware-Accessories", "Additional Interior Wall Switch Kits", True, "")
            ' Both wall-switch answers are read before the automation check, so they are fetched
            ' even for windows without automation.
            Dim strExtWallSwitch As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows.Item(i), "Hardware-Accessories", "Additional Exterior Wall Switch Kits", True, "")

            'Get Panel Automation
            Dim strAutomation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows.Item(i), "Hardware-Accessories", "Panel Automation", True, "")

            'Check to see if Automation is set                
            If strAutomation = "Specify" Or _
                strAutomation = "Standard" Or _
                strAutomation = "Premium" Then
                ' Fires when at least one wall switch answer is neither blank nor "0".
                If (strIntWallSwitch <> "" And strIntWallSwitch <> "0") Or (strExtWallSwitch <> "" And strExtWallSwitch <> "0") Then
                    ' One matching window is enough, so the loop stops here.
                    blnFound = True
                    Exit For
                End If
            End If
        Next i

        ' The note text is fixed, so several matching windows still yield a single note.
        If blnFound Then AddWindowLimitation_Soft("Customer Note: An additional Interior or Exterior Wall Switch has been selected. One is included in the original package.", common)

        'Add Motor Type Limitation
        blnFound = False

        For i = 0 To common.Windows.Count - 1
            'Get Answer Object
            Dim objHardwareAccessoriesQG As QuestionGroup = common.Windows.Item(i).QuestionGroups("Hardware-Accessories")
            ' A window lacking the group or the question is skipped rather than raising an error.
            If Not objHardwareAccessoriesQG Is Nothing Then
                'Get Answer
                Dim objMotorTypeQ As Question = objHardwareAccessoriesQG.Questions("Panel Automation-Motor Type")
                If Not objMotorTypeQ Is Nothing Then
                    ' A hidden motor-type question never triggers the note, even if it has several
                    ' answers.
                    If objMotorTypeQ.Visible Then
                        'Check for Limitation
                        If objMotorTypeQ.VisibleAnswerCount() > 1 Then
                            blnFound = True
                            Exit For
                        End If
                    End If
                End If
            End If
        Next i

        If blnFound Then AddWindowLimitation_Soft("Customer Note: Select the motor type that will fit the desired situation. With the Peak Motor the panels will equally protrude into the opening. If preference is to have the panels to open to their normal position the Apex motor will need to be selected.", common)

        'Add Custom Lock Limitation
        blnFound = False

        For i = 0 To common.Windows.Count() - 1
            'Get Custom/Lock Questions
            Dim strDoorHardware As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows.Item(i), "Hardware-Accessories", "Door Hardware", True, "")

            'Get Panel Automation
            Dim strAutomation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows.Item(i), "Hardware-Accessories", "Panel Automation", True, "")

            'Check to see if Automation is set                
            If strAutomation = "Specify" Or _
                strAutomation = "Standard" Or _
                strAutomation = "Premium" Then
                ' Contains is a case-sensitive substring test, so "Custom Lock" matches but
                ' "custom lock" does not.
                If strDoorHardware.Contains("Custom") Then
                    blnFound = True
                    Exit For
                End If
            End If
        Next i

        If blnFound Then AddWindowLimitation_Soft("Customer Note: Custom has been selected. Make sure that the automation system that was selected will work with the custom hardware.", common)


        'Add Installer Note for Automation

        blnFound = False

        ' Unlike the earlier scans, this one also requires Unit Type to equal "Complete Unit"
        ' exactly, in addition to one of the three automation values.
        For i = 0 To common.Windows.Count() - 1
            'Get Unit Type and Automation
            Dim strUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows.Item(i), "Unit", "Unit Type", True, "")
            Dim strAutomation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows.Item(i), "Hardware-Accessories", "Panel Automation", True, "")

            'Check to see if Type & Automation is set                
            If (strAutomation = "Specify" Or _
                strAutomation = "Standard" Or _
                strAutomation = "Premium") And _
                  strUnitType = "Complete Unit" Then
                blnFound = True
                Exit For
            End If
        Next i

        ' This one goes through the manufacturer-note channel instead of the soft-limitation
        ' channel the three notes above use.
        If blnFound Then AddWindowLimitation_ManufacturerNote("An automated sliding door option provided and warrentied by Summit Automation has been selected.  Summit Automation requires their system to be installed by a certified installer.  To locate an installer or become one, please contact Summit Automation.", common)

    End Sub
End Class
