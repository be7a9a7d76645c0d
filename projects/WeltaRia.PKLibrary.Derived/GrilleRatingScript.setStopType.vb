' Adjusts questions and window geometry while window sets are stacked and while mull questions
' change, on top of the inherited transform logic. StackingBeforeCopyQuestions first lets the base
' class run, then resizes every window of a new set so the set matches a qualifying set below or
' above it, shifting the set's StartX by equal shares to keep it centred. It then gives each
' window whose height is unset or Custom the first visible positive height answer. setStopType,
' GetQuestionCurrentBackEndValue and MirrorWrappingToWindowQA are helpers that read or write
' question answers by group name and question name. BeforeMullQuestionChangeWG reacts to edits of
' two named mull questions.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports TormeVex

Partial Public Class GrilleRatingScript
    Inherits WeltaRia.PKLibrary.GeneratedScript_TransformLogic

    ''' <summary>
    ''' Every question in the group is reset to no stop type, and only questions whose current
    ''' answer is "Unanswered" get their own UnansweredStopType back, so a stop type never outlives
    ''' a change of answer.
    ''' </summary>
    Private Sub setStopType(ByVal oQG As WeltaRia.QuestionGroup)

        'A.K.A. Criteria for making a question "ZALDETIA_Protected"
        Dim oQ As Question
        Dim oA As Answer

        For Each oQ In oQG.Questions
            'set stoptype to none

            oQ.StopType = CommonLibrary.StopTypeEnum.None    'reset to no stoptype
            ' AndAlso short-circuits, so a question with no current answer is left at None instead
            ' of failing on the BackendName read.
            If oQ.CurrentAnswer IsNot Nothing AndAlso oQ.CurrentAnswer.BackendName = "Unanswered" Then
                oQ.StopType = oQ.UnansweredStopType
            End If
            ' The blank label is applied to the answer list whatever the current answer is, so an
            ' "Unanswered" choice always shows as a single space.
            For Each oA In oQ.Answers
                If oA.BackendName = "Unanswered" Then
                    oA.DisplayName = " "
                End If
            Next
        Next

    End Sub
    ''' <summary>
    ''' Returns the backend name of the current answer, or "" when the window, group or question is
    ''' missing. With bCheckVisiblity set, it also returns "" unless the question is visible or its
    ''' CommonLogicValue is Visibility_Executed. strStringValue is filled as soon as the question is
    ''' found, so it can hold a value even when the function returns "" because of the visibility
    ''' check.
    ''' </summary>
    Public Function GetQuestionCurrentBackEndValue(ByVal oW As AWindow, ByVal strQG As String, ByVal strQ As String, Optional ByVal bCheckVisiblity As Boolean = False, Optional ByRef strStringValue As String = "") As String
        Dim oQG As QuestionGroup
        Dim oQ As Question

        ' Each lookup is guarded in turn, so a missing group or question name falls through to the
        ' empty return instead of raising.
        If Not oW Is Nothing Then
            oQG = oW.QuestionGroups.Item(strQG)
            If Not oQG Is Nothing Then
                oQ = oQG.Questions.Item(strQ)
                If Not oQ Is Nothing Then
                    strStringValue = oQ.CurrentAnswerBackendName

                    If bCheckVisiblity Then
                        ' Or is not short-circuit in VB, so both conditions are always evaluated.
                        ' Either one is enough to return the value.
                        If oQ.Visible Or oQ.CommonLogicValue = CommonLogicValues.Visibility_Executed Then
                            Return strStringValue
                        End If
                    Else
                        Return strStringValue
                    End If
                End If
            End If
        End If

        ' Reached on any failed lookup and on a hidden question when visibility is checked.
        Return ""

    End Function
    ''' <summary>
    ''' Four similar blocks each test one pairing of a neighbouring set (lower or upper) with a
    ''' product, a series and an answer. They run in order, so a later block that also matches
    ''' overwrites the width and moves StartX again. The height pass runs last, after any width
    ''' change.
    ''' </summary>
    Public Overrides Sub StackingBeforeCopyQuestions(ByVal Params As WeltaRia.StackingBeforeCopyQuestionsParameters)

        Dim lC As Integer

        ' The base handler runs first, so the width and height changes below are applied on top of
        ' whatever it sets.
        MyBase.StackingBeforeCopyQuestions(Params)

        'HERITAGE OR CLASSIC INS WIDTHS
        If Not Params.LowerWindowset Is Nothing And Not Params.NewWindowSet Is Nothing Then
            ' Sets stacked as StackComplete are left at their own widths.
            If Params.NewWindowSet.StackingType <> StackingTypes.StackComplete Then
                ' Only the first window of the lower set is inspected, so the checks below assume
                ' it stands for the whole set.
                If Params.LowerWindowset.Windows.Count > 0 Then
                    ' The product and answer checks are repeated on every pass, although they
                    ' depend only on the lower set, so a match applies to every new window.
                    For lC = 0 To Params.NewWindowSet.Windows.Count - 1

                        'PULL UPPER UNITS
                        Select Case Params.LowerWindowset.Windows(0).ProductType
                            Case ProductTypes.AluminumInswingingDoors, _
                                 ProductTypes.AluminumOutswingingDoors, _
                                 ProductTypes.VinylInswingingDoors, _
                                 ProductTypes.VinylGlassDoors, _
                                 ProductTypes.VinylOutswingingDoors, _
                                 ProductTypes.Clad_AluminumInswingingDoors, _
                                 ProductTypes.Clad_AluminumOutswingingDoors, _
                                 ProductTypes.Clad_VinylInswingingDoors, _
                                 ProductTypes.Clad_VinylGlassDoors, _
                                 ProductTypes.Clad_VinylOutswingingDoors

                                If (Params.LowerWindowset.Windows(0).SeriesName = "Heritage Series") Or (Params.LowerWindowset.Windows(0).SeriesName = "Classic Series") Then
                                    ' Passing True means a hidden Operation question that
                                    ' visibility logic has not executed reads as "", and then no
                                    ' resize happens.
                                    If CSSharedFunctions.GetQuestionCurrentBackEndValue(Params.LowerWindowset.Windows(0), "Unit", "Operation", True, "") = "Inswing" Then
                                        ' Units stacked over an inswing door are split evenly over
                                        ' the door width less 0.25. Lower width 72 with 2 new
                                        ' windows gives 71.75 / 2 = 35.875 each. The StartX shift
                                        ' further down sits inside this loop, so each new window
                                        ' adds its share: (72 - 71.75) / 2 / 2 = 0.0625, added
                                        ' twice here.
                                        Dim sngNewWidth As Single = CSng((Params.LowerWindowset.Width - 0.25) / Params.NewWindowSet.Windows.Count)
                                        ' A window without a "Call Width" dimension keeps its
                                        ' width, and it contributes no StartX share either,
                                        ' because the shift sits inside this check.
                                        Dim oD As Dimension = Params.NewWindowSet.Windows(lC).Dimensions.Item("Call Width")
                                        If Not oD Is Nothing Then
                                            ' Custom is selected first, so the width stays custom
                                            ' unless a visible listed answer matches exactly.
                                            oD.CurrentAnswer = oD.Answers.Item("Custom")

                                            'SET WIDTH
                                            Params.NewWindowSet.Windows(lC).Width = sngNewWidth

                                            'SET DIMENSION
                                            Dim oA As Answer
                                            ' The match uses exact Single equality, so 35.875
                                            ' selects only an answer whose FloatValue is exactly
                                            ' 35.875. Otherwise Custom stays current and Value is
                                            ' not assigned here.
                                            For Each oA In oD.Answers.GetVisibleAnswers()
                                                If oA.FloatValue = sngNewWidth Then
                                                    oD.CurrentAnswer = oA
                                                    oD.Value = sngNewWidth
                                                    Exit For
                                                End If
                                            Next

                                            'MOVE START X
                                            Params.NewWindowSet.StartX += CSng((Params.LowerWindowset.Width - sngNewWidth * Params.NewWindowSet.Windows.Count) / 2 / Params.NewWindowSet.Windows.Count)
                                        End If
                                    End If
                                End If
                        End Select
                    Next
                End If
            End If
        End If

        'HERITAGE OR CLASSIC INS WIDTHS
        If Not Params.UpperWindowset Is Nothing And Not Params.NewWindowSet Is Nothing Then
            ' This mirrors the lower-set block but reads the first window of the set above, which
            ' must be an inswing casement transom.
            If Params.NewWindowSet.StackingType <> StackingTypes.StackComplete Then
                If Params.UpperWindowset.Windows.Count > 0 Then
                    For lC = 0 To Params.NewWindowSet.Windows.Count - 1

                        'PULL UPPER TRANSOMS
                        If Params.UpperWindowset.Windows(0).ProductType = ProductTypes.InswingCasementWindows And _
                           Params.UpperWindowset.Windows(0).ProductConfiguration = ProductConfigurations.Transom Then

                            ' Series names are compared as exact, case-sensitive strings, so any
                            ' other spelling skips the resize.
                            If (Params.UpperWindowset.Windows(0).SeriesName = "Heritage Series") Or (Params.UpperWindowset.Windows(0).SeriesName = "Classic Series") Then
                                If CSSharedFunctions.GetQuestionCurrentBackEndValue(Params.UpperWindowset.Windows(0), "Unit", "Operation", True) = "Inswing" Then
                                    ' Units stacked under an inswing transom are 0.25 wider than
                                    ' the transom in total. Upper width 48 with 1 new window gives
                                    ' 48.25, and StartX moves left by (48.25 - 48) / 2 = 0.125 in
                                    ' total, split over the windows.
                                    Dim sngNewWidth As Single = CSng((Params.UpperWindowset.Width + 0.25) / Params.NewWindowSet.Windows.Count)
                                    ' As in the door block, the width change and the StartX share
                                    ' happen only for windows that have a "Call Width" dimension.
                                    Dim oD As Dimension = Params.NewWindowSet.Windows(lC).Dimensions.Item("Call Width")
                                    If Not oD Is Nothing Then
                                        oD.CurrentAnswer = oD.Answers.Item("Custom")

                                        'SET WIDTH
                                        Params.NewWindowSet.Windows(lC).Width = sngNewWidth

                                        'SET DIMENSION
                                        Dim oA As Answer
                                        ' An exact match selects the listed answer, otherwise
                                        ' Custom stays current, as with the lower-set widths.
                                        For Each oA In oD.Answers.GetVisibleAnswers()
                                            If oA.FloatValue = sngNewWidth Then
                                                oD.CurrentAnswer = oA
                                                oD.Value = sngNewWidth
                                                Exit For
                                            End If
                                        Next

                                        'MOVE START X
                                        Params.NewWindowSet.StartX -= CSng((sngNewWidth * Params.NewWindowSet.Windows.Count - Params.UpperWindowset.Width) / 2 / Params.NewWindowSet.Windows.Count)
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End If

        'HERITAGE PATIO WIDTHS
        If Not Params.LowerWindowset Is Nothing And Not Params.NewWindowSet Is Nothing Then
            If Params.NewWindowSet.StackingType <> StackingTypes.StackComplete Then
                If Params.LowerWindowset.Windows.Count > 0 Then
                    ' Only patio and casement slider doors in the Heritage Series whose Model
                    ' reads "Old World Classic" trigger this resize.
                    For lC = 0 To Params.NewWindowSet.Windows.Count - 1

                        'PULL UPPER UNITS
                        Select Case Params.LowerWindowset.Windows(0).ProductType
                            Case ProductTypes.PatioSliderDoors, _
                                 ProductTypes.CasementSliderDoors
                                ' Unlike the inswing block, the Classic Series is not accepted
                                ' here.
                                If Params.LowerWindowset.Windows(0).SeriesName = "Heritage Series" Then
                                    ' Model is read with the visibility check, so a hidden,
                                    ' unexecuted Model question leaves the widths alone.
                                    If CSSharedFunctions.GetQuestionCurrentBackEndValue(Params.LowerWindowset.Windows(0), "Unit", "Model", True) = "Old World Classic" Then
                                        ' Units stacked over an Old World Classic patio door share
                                        ' the door width less 5.5. Lower width 96 with 2 new
                                        ' windows gives 45.25 each. StartX then moves right by (96
                                        ' - 90.5) / 2 = 2.75 in total, split over the windows.
                                        Dim sngNewWidth As Single = CSng((Params.LowerWindowset.Width - 5.5) / Params.NewWindowSet.Windows.Count)
                                        Dim oD As Dimension = Params.NewWindowSet.Windows(lC).Dimensions.Item("Call Width")
                                        If Not oD Is Nothing Then
                                            oD.CurrentAnswer = oD.Answers.Item("Custom")

                                            'SET WIDTH
                                            Params.NewWindowSet.Windows(lC).Width = sngNewWidth

                                            'SET DIMENSION
                                            Dim oA As Answer
                                            For Each oA In oD.Answers.GetVisibleAnswers()
                                                If oA.FloatValue = sngNewWidth Then
                                                    oD.CurrentAnswer = oA
                                                    oD.Value = sngNewWidth
                                                    Exit For
                                                End If
                                            Next

                                            'MOVE START X
                                            Params.NewWindowSet.StartX += CSng((Params.LowerWindowset.Width - sngNewWidth * Params.NewWindowSet.Windows.Count) / 2 / Params.NewWindowSet.Windows.Count)
                                        End If
                                    End If
                                End If
                        End Select
                    Next
                End If
            End If
        End If

        'HERITAGE PATIO WIDTHS
        If Not Params.UpperWindowset Is Nothing And Not Params.NewWindowSet Is Nothing Then
            If Params.NewWindowSet.StackingType <> StackingTypes.StackComplete Then
                If Params.UpperWindowset.Windows.Count > 0 Then
                    ' This pairs with the patio block above, for a casement transom set above the
                    ' new windows.
                    For lC = 0 To Params.NewWindowSet.Windows.Count - 1

                        'PULL UPPER CASEMENTS
                        If Params.UpperWindowset.Windows(0).ProductType = ProductTypes.CasementWindows And _
                           Params.UpperWindowset.Windows(0).ProductConfiguration = ProductConfigurations.Transom Then

                            If Params.UpperWindowset.Windows(0).SeriesName = "Heritage Series" Then
                                ' The exact answer "Match Old World Classic" is required. Any
                                ' other Model value leaves the widths unchanged.
                                If CSSharedFunctions.GetQuestionCurrentBackEndValue(Params.UpperWindowset.Windows(0), "Unit", "Model", True) = "Match Old World Classic" Then
                                    ' Units under this transom are 5.5 wider in total than the
                                    ' transom. Upper width 40 with 1 new window gives 45.5, and
                                    ' StartX moves left by (45.5 - 40) / 2 = 2.75, split equally
                                    ' over the windows.
                                    Dim sngNewWidth As Single = CSng((Params.UpperWindowset.Width + 5.5) / Params.NewWindowSet.Windows.Count)
                                    Dim oD As Dimension = Params.NewWindowSet.Windows(lC).Dimensions.Item("Call Width")
                                    If Not oD Is Nothing Then
                                        oD.CurrentAnswer = oD.Answers.Item("Custom")

                                        'SET WIDTH
                                        Params.NewWindowSet.Windows(lC).Width = sngNewWidth

                                        'SET DIMENSION
                                        Dim oA As Answer
                                        ' As above, only an exact FloatValue match replaces Custom
                                        ' with a listed answer.
                                        For Each oA In oD.Answers.GetVisibleAnswers()
                                            If oA.FloatValue = sngNewWidth Then
                                                oD.CurrentAnswer = oA
                                                oD.Value = sngNewWidth
                                                Exit For
                                            End If
                                        Next

                                        'MOVE START X
                                        Params.NewWindowSet.StartX -= CSng((sngNewWidth * Params.NewWindowSet.Windows.Count - Params.UpperWindowset.Width) / 2 / Params.NewWindowSet.Windows.Count)
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End If

        'ZERO OUT HEIGHT OF CUSTOM ANSWER
        If Not Params.NewWindowSet Is Nothing Then
            ' Every window of the new set is checked, whether or not a width block matched.
            Dim oW As Window
            For Each oW In Params.NewWindowSet.Windows
                Dim oD As Dimension = oW.Dimensions.Item("Call Height")
                If Not oD Is Nothing Then
                    ' Windows that already hold a non-Custom height answer are skipped.
                    If oD.CurrentAnswer Is Nothing OrElse oD.CurrentAnswer.BackendName = "Custom" Then
                        ' The library filtering call runs before the scan, so the Visible flags
                        ' read below are those left after that call.
                        Me.LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "StandardWindowDimensionFiltering", New Object() {Params.NewWindowSet, oW})
                        Dim oA As Answer
                        For Each oA In oD.Answers
                            ' The first visible answer with a positive FloatValue wins. If there
                            ' is none, the height answer stays as it was, either Nothing or
                            ' Custom.
                            If oA.Visible And oA.FloatValue > 0 Then
                                oD.CurrentAnswer = oA
                                Exit For
                            End If
                        Next
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Copies one wrapping question's answer onto a named question in every window of the wrapping.
    ''' When SourceWrap is Nothing, nothing is read or written.
    ''' </summary>
    Private Sub MirrorWrappingToWindowQA(ByVal SourceWrap As AVSAWrapping, ByVal strWrappingQG As String, ByVal strWrappingQ As String, ByVal strWindowQG As String, ByVal strWindowQ As String)

        Dim oQG As QuestionGroup = Nothing
        Dim oQ As Question = Nothing
        Dim strA As String = ""

        'FIND SOURCE ANSWER IF IT EXISTS, ELSE EMPTY STRING
        If Not SourceWrap Is Nothing Then
            oQG = SourceWrap.QuestionGroups.Item(strWrappingQG)
            If Not oQG Is Nothing Then
                oQ = oQG.Questions.Item(strWrappingQ)
                If Not oQ Is Nothing Then
                    ' A hidden or unanswered source question leaves strA as "", and that clears
                    ' the targets below.
                    If oQ.Visible Then
                        If Not oQ.CurrentAnswer Is Nothing Then
                            strA = oQ.CurrentAnswer.BackendName
                        End If
                    End If
                End If
            End If

            'NOW LOOP THROUGH WINDOWS AND MATCH OR EMPTY OUT TARGET ANSWER. 
            Dim oW As AWindow
            ' Windows that lack the target group or question are skipped without error.
            For Each oW In SourceWrap.Windows
                oQG = oW.QuestionGroups.Item(strWindowQG)
                If Not oQG Is Nothing Then
                    oQ = oQG.Questions.Item(strWindowQ)
                    If Not oQ Is Nothing Then
                        ' The target is emptied first, so a blank source answer also clears any
                        ' earlier value on the window.
                        oQ.CurrentStringValue = ""
                        If Len(strA) > 0 Then
                            oQ.CurrentStringValue = strA
                        End If
                    End If
                End If

            Next
        End If

    End Sub


    ''' <summary>
    ''' Runs after the base handler, and acts only on two mull question names.
    ''' </summary>
    Public Overrides Sub BeforeMullQuestionChangeWG(ByVal windowgroup As WeltaRia.AWindowGroup, ByVal mull As WeltaRia.Mull, ByVal NewQuestion As WeltaRia.ExtensibleMullQuestion, ByVal OldQuestion As WeltaRia.ExtensibleMullQuestion)
        MyBase.BeforeMullQuestionChangeWG(windowgroup, mull, NewQuestion, OldQuestion)

        'INTERIOR MULL TRIM
        If NewQuestion.BackendName = "Interior Mull Casing" Then
            ' The value is assigned on every change of this question, whatever value the question
            ' had before.
            NewQuestion.CurrentFloatValue = -99
        ElseIf NewQuestion.BackendName = "Force Mull Break" Then
            ' The StartY recalculation is requested only when the string value actually differs,
            ' so re-selecting the same answer does not force it.
            If NewQuestion.CurrentStringValue <> OldQuestion.CurrentStringValue Then
                windowgroup.ForceCalculateStartYs = True
            End If
        End If
    End Sub

End Class
