' Shows and validates an exterior unit finish question, and keeps a combined color question in
' step with the separate color and finish questions of a question group.
' Validate_ForExteriorUnitFinishQuestion makes the finish question visible on stand-alone
' component parts screens for two series and a set of product lines. It narrows the answers to one
' when the model is Traditional, then validates the question. SyncMatchAllColors works in one of
' two directions: a visible, answered combined color is pushed into hidden matching questions, or
' else a frame or sash coating color is pulled into a hidden combined question. Both read answers
' through GetQuestionCurrentBackEndValue, and either may set AnsweredBy to 0 on the questions they
' change.
#Region "Imports"

Imports WeltaRia.Interface.PKLibrary
Imports WeltaRia.ClassLibrary.PKLibrary
Imports WeltaRia.CommonLibrary.PKLibrary
Imports WeltaRia.WindowClassLibrary.PKLibrary

#End Region
Partial Public Class WindowQuestionFiltering_Species_Finish_Color : Inherits VSAPKLibrary

#Region "PK questions on only a few screens for our purposes"

#Region " Color "

    '4/18/2018 PK-7295
    Private Sub Validate_ForExteriorUnitFinishQuestion(ByVal SourceWindow As Window, ByRef ForExteriorUnitFinish As Question)
        ' A Nothing question exits here, so ValidateCurrentQuestion is never reached with Nothing.
        If ForExteriorUnitFinish Is Nothing Then Exit Sub

        Dim bIsSFCScreen As Boolean = CC_IsStandAloneComponentPartsScreen(SourceWindow)
        'grab component product, series and model, if the screen is for any Component Parts screen
        Dim sComponentProduct As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Product")
        Dim sComponentSeries As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Series")
        Dim sComponentModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Model")

        ' The series must equal one of the two strings exactly. This routine only ever sets
        ' Visible to True, so on other screens the question keeps whatever visibility it already
        ' had.
        If bIsSFCScreen And (sComponentSeries = "Ultra Series" Or sComponentSeries = "VistaLuxe Collection") Then
            ' Every product name except "Tilt Turn Screen" is matched by substring, and that one
            ' must match exactly. Anything containing "Retractable" is excluded; for example
            ' "Retractable Sliding Door" contains "Sliding Door" but still yields False.
            Dim bIsSpecialStockProductLine As Boolean = (sComponentProduct.Contains("Double Hung") Or sComponentProduct.Contains("Single Hung") Or _
                sComponentProduct.Contains("Single Sliding") Or sComponentProduct.Contains("Double Sliding") Or sComponentProduct.Contains("Triple Sliding") Or sComponentProduct.Contains("Quad Sliding") Or _
                sComponentProduct.Contains("Sliding Door") Or sComponentProduct.Contains("Exterior Door") Or sComponentProduct.Contains("Pocket Window") Or sComponentProduct = "Tilt Turn Screen") And _
                Not (sComponentProduct.Contains("Retractable"))

            If bIsSpecialStockProductLine Then
                ForExteriorUnitFinish.Visible = True

                'get any component model and check for Traditional.
                If sComponentModel = "Traditional" Then
                    ' All answers are hidden first and then one is shown again, so a Traditional
                    ' model can select only that answer.
                    ForExteriorUnitFinish.HideAllAnswers()
                    ForExteriorUnitFinish.Answers.SetVisible(True, "70% Fluoropolymer")
                End If
            End If
        End If

        ' Validation runs whether or not the question was changed above.
        ValidateCurrentQuestion(ForExteriorUnitFinish) '5/14/2018, PK-7295
    End Sub

#End Region


    Private Sub SyncMatchAllColors(ByVal SourceWindow As Window, ByRef oSFCGroup As QuestionGroup, ByRef CombinedColor As Question, ByRef FrameColor As Question, ByRef SashColor As Question)
        ' Without a parent common, nothing in the group is changed.
        If SourceWindow.ParentCommon Is Nothing Then Exit Sub

        ' Despite its name, sFrameAnswer holds the combined question's value, and it becomes the
        ' answer key copied into the other questions.
        Dim sFrameAnswer As String = GetQuestionCurrentBackEndValue(CombinedColor)
        Dim sExteriorFrameCoatingColorAnswer As String = GetQuestionCurrentBackEndValue(FrameColor)
        Dim sExteriorSashCoatingColorAnswer As String = GetQuestionCurrentBackEndValue(SashColor)

        Dim bIsDevServer As Boolean = CC_IsUserOnDevServer(SourceWindow)

        'PK-6479,PK-9539
        Dim bIsScreenPartOfMatchAllColors As Boolean = False
        ' This flag only decides whether Screen…Color questions join an "Exterior Color" match.
        ' Tilt turn counts only together with Ultra, and tilt turn or tilt slide door only
        ' together with 4500.
        If CC_IsInswingCasement(SourceWindow) OrElse _
            CC_IsInswingFrenchCasement(SourceWindow) OrElse _
            CC_IsDoubleHung(SourceWindow) OrElse _
            CC_IsSingleHung(SourceWindow) OrElse _
            CC_IsDoubleHungBay(SourceWindow) OrElse _
            CC_IsSingleHungBay(SourceWindow) OrElse _
            CC_IsDoubleSlider(SourceWindow) OrElse _
            CC_IsTripleSlider(SourceWindow) OrElse _
            CC_IsSingleSlider(SourceWindow) OrElse _
            CC_IsSingleSliding(SourceWindow) OrElse _
            CC_IsDoubleSliding(SourceWindow) OrElse _
            CC_IsTripleSliding(SourceWindow) OrElse _
            CC_IsQuadSliding(SourceWindow) OrElse _
            CC_IsForgentSlidingWindow(SourceWindow) OrElse _
            CC_IsForgentTripleSlidingWindow(SourceWindow) OrElse _
            CC_IsExteriorDoor(SourceWindow) OrElse _
            CC_IsSlidingDoor(SourceWindow) OrElse _
            CC_IsPocketWindow(SourceWindow) OrElse _
            (CC_IsTiltTurn(SourceWindow) AndAlso CC_IsUltra(SourceWindow)) OrElse _
            ((CC_IsTiltTurn(SourceWindow) OrElse CC_IsTiltSlideDoor(SourceWindow)) AndAlso CC_Is4500(SourceWindow)) Then
            bIsScreenPartOfMatchAllColors = True
        End If

        ' An answered, visible combined question pushes its value outward; in every other case the
        ' else branch may pull a value back in.
        If sFrameAnswer <> "" AndAlso CombinedColor.Visible Then
            Dim sColorQuestion As String = CombinedColor.BackendName

            For Each q As Question In oSFCGroup.Questions
                ' Targets must be hidden and must not be the combined question itself, and the
                ' name pattern depends on the combined question's BackendName. For example,
                ' "Exterior Coating Color" picks "Exterior Frame Coating Color", while "Exterior
                ' Color" picks "Exterior Frame Color" but skips names containing "Coating".
                ' "Interior Finish" also picks Grille…Finish questions.
                If Not q.Visible AndAlso (q IsNot CombinedColor) AndAlso _
                    ((sColorQuestion = "Exterior Coating Color" AndAlso q.BackendName.StartsWith("Exterior") AndAlso q.BackendName.EndsWith("Color") AndAlso q.BackendName.Contains("Coating")) OrElse _
                    (sColorQuestion = "Exterior Color" AndAlso q.BackendName.StartsWith("Exterior") AndAlso q.BackendName.EndsWith("Color") AndAlso Not q.BackendName.Contains("Coating")) OrElse _
                    (sColorQuestion = "Interior Color" AndAlso q.BackendName.StartsWith("Interior") AndAlso q.BackendName.EndsWith("Color") AndAlso Not q.BackendName.Contains("Coating")) OrElse _
                    (sColorQuestion = "Interior Finish" AndAlso (q.BackendName.StartsWith("Interior") OrElse q.BackendName.StartsWith("Grille")) AndAlso q.BackendName.EndsWith("Finish")) OrElse _
                    (sColorQuestion = "Exterior Finish Type" AndAlso q.BackendName.StartsWith("Exterior") AndAlso q.BackendName.EndsWith("Finish")) OrElse _
                    (sColorQuestion = "Exterior Color" AndAlso q.BackendName.StartsWith("Screen") AndAlso q.BackendName.EndsWith("Color") AndAlso bIsScreenPartOfMatchAllColors)) Then    'PK-6479,PK-9539

                    ' The answer is copied only when the target has an answer under the same key;
                    ' otherwise the target keeps its current answer.
                    If q.Answers(sFrameAnswer) IsNot Nothing Then
                        q.CurrentAnswer = q.Answers(sFrameAnswer)

                        'PK-5574 - in MACOS, If we are clearing out sFrameAnswer, if it isn't Answered By Valid, just leave AnswerHistory as is.
                        If Not DynamicDefaulting_IsAnsweredByValid(CombinedColor, SourceWindow) Then
                            '01/27/2017 PK-5574 MACOS AnsweredByConversion for matchall colors
                            '8/15 - PK-5552 MatchAllColors, no AnswerHistory
                            If (q.BackendName = "Exterior Frame Coating Color" OrElse q.BackendName = "Exterior Frame Color" OrElse
                                q.BackendName = "Interior Frame Color" OrElse q.BackendName = "Interior Frame Finish" OrElse
                                q.BackendName = "Exterior Frame Finish") Then
                                ' Only these frame-level names get AnsweredBy reset, and only when
                                ' the combined question is not answered by valid. The other
                                ' matched targets keep their AnsweredBy.
                                q.AnsweredBy = 0
                            End If
                        End If
                    End If
                End If
            Next
        Else
            Dim sAnswerToTransfer As String = ""
            Dim qSourceQuestion As Question = Nothing

            ' When both have values, the frame coating color wins over the sash.
            If sExteriorFrameCoatingColorAnswer <> "" Then
                sAnswerToTransfer = sExteriorFrameCoatingColorAnswer
                qSourceQuestion = FrameColor
            ElseIf sExteriorSashCoatingColorAnswer <> "" Then
                sAnswerToTransfer = sExteriorSashCoatingColorAnswer
                qSourceQuestion = SashColor
            End If

            ' The combined question must be hidden, so a visible one with an empty answer is not
            ' filled from frame or sash.
            If sAnswerToTransfer <> "" AndAlso CombinedColor IsNot Nothing AndAlso Not CombinedColor.Visible AndAlso _
                CombinedColor.Answers(sAnswerToTransfer) IsNot Nothing Then
                CombinedColor.CurrentAnswer = CombinedColor.Answers(sAnswerToTransfer)

                '8/15 - PK-5552 MatchAllColors, no AnswerHistory
                If Not DynamicDefaulting_IsAnsweredByValid(qSourceQuestion, SourceWindow) Then
                    ' This reset depends on the source question's answered-by state, not on the
                    ' combined question's own state.
                    CombinedColor.AnsweredBy = 0
                End If
            End If
        End If
    End Sub

#End Region

End Class
