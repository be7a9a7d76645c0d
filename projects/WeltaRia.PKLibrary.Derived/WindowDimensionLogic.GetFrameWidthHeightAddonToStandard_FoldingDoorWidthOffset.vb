' Computes frame width add-ons for folding and multi-slide door units from answers on the window
' and its parent windowset, and pins a unit's nominal size to one answer. Each offset method
' writes the ByRef sAddWidth only when its unit-type check passes; otherwise the caller's value is
' left as it was. SetNominalSize takes the size key from GetNextLargerSizeInformation, then locks
' the "Nominal Size" question to that single visible answer.
Imports System.Math

Partial Public Class WindowDimensionLogic
    Inherits NonCS_DimensionLogic

    Public Sub GetFrameWidthHeightAddonToStandard_FoldingDoorWidthOffset(ByVal SourceWindow As WeltaRia.Window, ByRef sAddWidth As Single)

        Dim Vintage As String
        Vintage = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage", True)

        Dim sncAnswer As String
        sncAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stationary Panels", True)

        Dim ISone As Boolean
        ISone = CSSharedFunctions.CC_IsOneWide(SourceWindow)

        If CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow) = True Then
            Dim nopw As Single
            ' nopw stays 0 when there is no parent windowset or the "Number of Panels Wide"
            ' question is missing.
            If Not SourceWindow.ParentWindowset Is Nothing Then
                If Not SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                    nopw = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                End If
            End If

            Dim NOLP As String
            NOLP = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Number of Left Panels", True)
            Dim NORP As String
            NORP = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Number of Right Panels", True)

            Dim StileWidths As Single
            StileWidths = 0
            ' The narrower 0.125 stile applies only when all three hold: Vintage is not
            ' "Pre-#719", the unit is one wide, and Stationary Panels is "Yes". Any other
            ' combination gives 0.25.
            If Vintage <> "Pre-#719" And ISone <> False And sncAnswer = "Yes" Then
                StileWidths = 0.125
            Else
                StileWidths = 0.25
            End If

            '1.Determine total nominal width of panels
            Dim nomWidth As Single
            nomWidth = 2.125

            'Determine the lock width
            Dim LockWidths As Single
            LockWidths = StileWidths * 2

            'Determine the Seel Width
            Dim sealWidths As Single
            ' Two 1/16 seals per joint between panels: with nopw = 4 this gives 0.125 * 3 = 0.375.
            sealWidths = (2 * (2 / 32)) * (nopw - 1)

            'If there is  Slide Door add a 27/32
            Dim slideWidth As Single
            slideWidth = 0
            ' IsNumeric guards the comparisons below, where the strings are converted to numbers.
            ' Both sides need at least one panel for the 27/32 to be added.
            If IsNumeric(NOLP) And IsNumeric(NORP) Then
                If NOLP > 0 And NORP > 0 Then
                    slideWidth = 27 / 32
                End If
            End If

            ' Example: stile 0.25 gives lock 0.5, nopw 3 gives seals 0.25, panels on both sides
            ' give 0.84375, so the total is 2.125 + 0.5 + 0.25 + 0.84375 = 3.71875.
            sAddWidth = nomWidth + LockWidths + sealWidths + slideWidth
        End If

    End Sub
    Public Sub GetFrameWidthHeightAddonToStandard_MultiSlideDoorWidthOffset(ByVal SourceWindow As WeltaRia.Window, ByRef sAddWidth As Single)

        If CSSharedFunctions.CC_IsMultiSlide(SourceWindow) = True Then


            Dim nopw As Single
            If Not SourceWindow.ParentWindowset Is Nothing Then
                If Not SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                    nopw = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                End If
            End If

            Dim sWindowList As WeltaRia.WindowList = New WeltaRia.WindowList()

            sWindowList = SourceWindow.SubUnits.GetByType(WeltaRia.SubUnitTypes.SlidingPanel)

            Dim lWidth As Single
            Dim rWidth As Single
            Dim bWidth As Single
            Dim slideWidth As Single
            lWidth = 0
            ' Left starts at 0, while right and bottom start at 17/16. Pocket answers replace left
            ' and/or right with 3.15625, and any other answer keeps these defaults.
            rWidth = (17 / 16)
            bWidth = (17 / 16)
            slideWidth = 3 + 5 / 32
            Dim l As Integer
            Dim sPocketOS As String
            sPocketOS = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Pocket", True)

            Select Case sPocketOS
                Case "Pocket on Left - OSV"
                    lWidth = slideWidth
                Case "Pocket on Right - OSV"
                    rWidth = slideWidth
                Case "Pocket on Both Sides"
                    lWidth = slideWidth
                    rWidth = slideWidth
            End Select

            ' Subtracts each sliding panel's right connector overlap from the left width. The last
            ' panel is skipped, and an empty list subtracts nothing.
            For l = 0 To sWindowList.Count - 1
                If l <> sWindowList.Count - 1 Then
                    lWidth = lWidth - LibraryObject.RunPKLibraryClassFunction(1010, "WindowDimensionFiltering_LiftAndSlide", "CSGetRightConnectorOverlap", New Object() {sWindowList(l)})
                End If
            Next

            ' Example: pocket on left with one sliding panel gives 3.15625 + 1.0625 + 1.0625 =
            ' 5.28125.
            sAddWidth = lWidth + rWidth + bWidth
        End If
    End Sub


    Private Sub SetNominalSize(ByVal SourceWindow As WeltaRia.Window)
        Dim uNominalsize As WeltaRia.Question = Nothing

        If Not SourceWindow.QuestionGroups("Unit") Is Nothing Then
            uNominalsize = SourceWindow.QuestionGroups("Unit").Questions("Nominal Size")
        End If

        Dim NxtSizeGe As String = ""
        ' Only the size key output is used here; the other arguments are passed as 0 or Nothing.
        GetNextLargerSizeInformation(SourceWindow, NxtSizeGe, 0, 0, Nothing, Nothing)
        ' If the key matches no answer, the question is left unchanged.
        If Not uNominalsize Is Nothing AndAlso Not uNominalsize.Answers(NxtSizeGe) Is Nothing Then
            uNominalsize.HideAllAnswers()
            uNominalsize.Answers(NxtSizeGe).Visible = True
            uNominalsize.CurrentAnswer = uNominalsize.Answers(NxtSizeGe)
            uNominalsize.Locked = True
            uNominalsize.CommonLocked = WeltaRia.CommonLock.None
        End If
    End Sub

End Class
