' Shows or hides the "Bar Depth" and "Bar Shelf" questions and some of their answers on a grille
' configuration, based on the grille type, the bar size and custom bar size answers, and the
' unit's panel thickness, glazing, model and window type. Each method only sets questions visible,
' so any earlier hidden state carries through, and each ends by validating its question.
' FilterBarShelf reads the visibility and current answer of Bar Depth, so it reflects Bar Depth as
' FilterBarDepth last left it.
Partial Class GrilleAppQuestionFiltering_Grids
    Inherits WeltaRia.VSAPKLibrary

#Region "Customer Specific Filtering Functions"
    Private Sub FilterBarDepth(ByVal SourceGA As AGrilleApp)
        Dim qBarDepth As Question
        qBarDepth = SourceGA.Questions("Bar Depth")
        If qBarDepth Is Nothing Then Exit Sub

        Dim ans As Answer
        Dim ThisGridType As String

        Dim isUserOnDevServer As Boolean
        Dim MyGlazing As String
        Dim isCasement As Boolean
        Dim isAwning As Boolean
        Dim isDoubleHung As Boolean
        Dim isDoubleHungStudio As Boolean
        Dim barSizeAns As String
        Dim CustomBarSizeAns As String
        Dim PanelAns As String
        Dim ModelAns As String
        Dim ValueToLookFor As String
        Dim AttributeToLookup As String

        PanelAns = GetQuestionCurrentBackEndValue(SourceGA.window, "Unit", "Panel Thickness", True, "")
        ' Defaulting to an empty string when Bar Size is missing or unanswered makes every bar
        ' size comparison below fail instead of raising an error.
        barSizeAns = ""
        If Not SourceGA.Questions("Bar Size") Is Nothing Then
            If SourceGA.Questions("Bar Size").CurrentAnswer IsNot Nothing Then
                barSizeAns = SourceGA.Questions("Bar Size").CurrentAnswerBackendName
            End If
        End If
        CustomBarSizeAns = ""
        If Not SourceGA.Questions("Custom Bar Size") Is Nothing Then
            If SourceGA.Questions("Custom Bar Size").CurrentAnswer IsNot Nothing Then
                CustomBarSizeAns = SourceGA.Questions("Custom Bar Size").CurrentAnswerBackendName
            End If
        End If

        If GetGrilleAppBackEndValue(SourceGA) = "True Divided Lites" Then
            ' Either a listed bar size or a 2 1/4" panel qualifies on its own. For example, Custom
            ' with a custom size of 1 1/2" does not qualify, but Custom with any size outside the
            ' four listed does.
            If (barSizeAns = "1 3/4""" Or barSizeAns = "2 1/4""" Or barSizeAns = "4 3/4""" Or barSizeAns = "5 1/4""" Or barSizeAns = "5 3/4""" Or PanelAns = "2 1/4""" Or (barSizeAns = "Custom" And Not (CustomBarSizeAns = "1 3/8""" Or CustomBarSizeAns = "1 7/16""" Or CustomBarSizeAns = "1 1/2""" Or CustomBarSizeAns = "1 9/16"""))) Then
                qBarDepth.Visible = True
                ' With a 2 1/4" panel, only the standard depth answer is hidden; other answers
                ' keep their visibility.
                If PanelAns = "2 1/4""" AndAlso Not qBarDepth.Answers("Standard Depth") Is Nothing Then
                    qBarDepth.Answers("Standard Depth").Visible = False
                End If
            End If
        End If

        ThisGridType = ""

        MyGlazing = GetQuestionCurrentBackEndValue(SourceGA.window, "Glass", "Glass", True, "")
        ModelAns = GetQuestionCurrentBackEndValue(SourceGA.window, "Unit", "Model", True, "")
        isUserOnDevServer = CC_IsUserOnDevServer(SourceGA.window)
        isCasement = CC_IsCasement(SourceGA.window)
        isAwning = CC_IsAwning(SourceGA.window)
        isDoubleHung = CC_IsDoubleHung(SourceGA.window)
        isDoubleHungStudio = CC_IsDoubleHungStudio(SourceGA.window)

        ' The single-glazed grid type lookup applies only when CC_IsUserOnDevServer reports true;
        ' otherwise only the divided-lite rule above affects Bar Depth.
        If isUserOnDevServer Then
            If MyGlazing = "Single Glazed" Then
                If (isCasement Or isAwning Or isDoubleHungStudio Or (isDoubleHung And ModelAns = "Traditional")) AndAlso (barSizeAns = "7/8""" Or barSizeAns = "1 1/8""") Then
                    qBarDepth.Visible = True
                    ThisGridType = "1116"
                End If
                ' This runs after the first check, so a Traditional double hung with a 1 1/8" bar
                ' ends with "1316", while 7/8" keeps "1116".
                If isDoubleHung And ModelAns = "Traditional" AndAlso barSizeAns = "1 1/8""" Then
                    qBarDepth.Visible = True
                    ThisGridType = "1316"
                End If
            End If
            If ThisGridType <> "" Then
                ' Every answer is hidden first, including any earlier choice about Standard Depth.
                ' Then only answers whose attribute lookup in table "436" for this grid type
                ' returns exactly "True" are shown again.
                qBarDepth.HideAllAnswers()
                For Each ans In qBarDepth.Answers
                    AttributeToLookup = ans.BackendName
                    ValueToLookFor = CommonConstants.PK_LookupAttribute(SourceGA.window, "436", ThisGridType, AttributeToLookup, "-")
                    If ValueToLookFor = "True" Then
                        ans.Visible = True
                    End If
                Next
            End If
        End If

        ' Validation runs after all visibility changes, so it checks the current answer against
        ' the final set of visible answers.
        ValidateCurrentQuestion(qBarDepth, Nothing)
    End Sub

    Private Sub FilterBarShelf(ByVal SourceGA As AGrilleApp)
        Dim qBarShelf As Question
        qBarShelf = SourceGA.Questions("Bar Shelf")
        If qBarShelf Is Nothing Then Exit Sub

        Dim PanelAns As String
        Dim BarDepthAns As String

        PanelAns = GetQuestionCurrentBackEndValue(SourceGA.window, "Unit", "Panel Thickness", True, "")
        If GetGrilleAppBackEndValue(SourceGA) = "True Divided Lites" Then
            ' Bar Shelf is shown only when Bar Depth exists, is answered and is visible, so its
            ' visibility depends on the Bar Depth filtering.
            If Not SourceGA.Questions("Bar Depth") Is Nothing AndAlso Not SourceGA.Questions("Bar Depth").CurrentAnswer Is Nothing AndAlso SourceGA.Questions("Bar Depth").Visible Then
                qBarShelf.Visible = True
                BarDepthAns = SourceGA.Questions("Bar Depth").CurrentAnswerBackendName
                ' A standard depth removes the 5/8" shelf answer, and a 2 1/4" panel removes the
                ' 7/16" one. Both can apply together.
                If BarDepthAns = "Standard Depth" AndAlso Not qBarShelf.Answers("5/8"" (Used for 7/8"" Glass)") Is Nothing Then
                    qBarShelf.Answers("5/8"" (Used for 7/8"" Glass)").Visible = False
                End If
                If PanelAns = "2 1/4""" AndAlso Not qBarShelf.Answers("7/16""") Is Nothing Then
                    qBarShelf.Answers("7/16""").Visible = False
                End If
            End If
        End If

        ValidateCurrentQuestion(qBarShelf, Nothing)
    End Sub
#End Region
End Class
