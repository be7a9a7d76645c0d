Partial Public Class WindowQuestionFiltering_PanelStyle
    Inherits WeltaRia.VSAPKLibrary

#Region "VSA Module Definition"

    ''' <summary>
    ''' One defaulting rule. Only Question, SubUnitName and Answer are compared here.
    ''' </summary>
    Public Structure PanelDefaults
        Dim SlabSubUnitName As String
        Dim ParentSubUnitName As String
        Dim SubUnitName As String
        Dim QuestionGroup As String
        Dim Question As String
        Dim Answer As String
    End Structure

#End Region

#Region "VSA Program Logic"

    ''' <summary>
    ''' Returns the backend name of the chosen answer, or "" when oDim is Nothing, has no
    ''' answers, or nothing qualifies. It may also record a dimension change on SourceWindow and
    ''' set the value of its "Overall" dimension.
    ''' </summary>
    Private Function Validate_lDimensionDefaults(ByRef oDim As Dimension, ByVal SourceWindow As AWindow) As String
        Dim sChosenAnswer As String = ""
        If Not oDim Is Nothing AndAlso oDim.Answers.Count > 0 Then
            ' With no current answer or a hidden one, fall back to the first visible Standard
            ' answer, then to the first visible answer.
            If oDim.CurrentAnswer Is Nothing OrElse Not oDim.CurrentAnswer.Visible Then
                If sChosenAnswer = "" Then
                    'pick first visible "Standard" Answer
                    For Each oAnswer As Answer In oDim.Answers
                        If oAnswer.BackendName.Contains("Standard") AndAlso oAnswer.Visible Then
                            sChosenAnswer = oAnswer.BackendName
                            Exit For
                        End If
                    Next
                End If
                If sChosenAnswer = "" Then
                    'pick first visible Answer somehow
                    For Each oAnswer As Answer In oDim.Answers
                        If oAnswer.Visible Then
                            sChosenAnswer = oAnswer.BackendName
                            Exit For
                        End If
                    Next
                End If
            ElseIf oDim.CurrentAnswer.Visible Then
                sChosenAnswer = oDim.CurrentAnswerBackendName
                ' SinglesAreEqual matches here but exact comparison does not, so the gap is
                ' only a rounding difference. It is tracked as a dimension change only when
                ' the answer's FloatValue lies on a 0.0000125 grid. A value already on a grid
                ' step rounds up to itself and passes; a value between steps rounds to the
                ' next step and is not tracked.
                If SinglesAreEqual(oDim.Value, oDim.CurrentAnswer.FloatValue) AndAlso oDim.Value <> oDim.CurrentAnswer.FloatValue Then
                    'can't interpret this as dimension changes, as value is just as close if the object is in metric units (with decimal places) as in later english breakdown (as fractions)
                    'only if the value is one of these common fractions do we assume the english breakdown is making the designer choose this dimension for some precise use
                    If SharedLibrary.MathHelpers.Round(oDim.CurrentAnswer.FloatValue, 0.0000125, GeneralMath.RoundDirection.Ceilings) = oDim.CurrentAnswer.FloatValue Then
                        SourceWindow.TrackDimensionChange(oDim, oDim.CurrentAnswer, oDim.AnsweredBy)
                    End If
                ElseIf Not SinglesAreEqual(oDim.Value, oDim.CurrentAnswer.FloatValue) AndAlso oDim.Value <> oDim.CurrentAnswer.FloatValue Then 'dimension change
                    SourceWindow.TrackDimensionChange(oDim, oDim.CurrentAnswer, oDim.AnsweredBy)
                End If
            End If

            ' Sibling defaulting runs only with a SourceWindow and a valid answered-by state
            ' for oDim.
            If Not SourceWindow Is Nothing AndAlso CSSharedFunctions.DynamicDefaulting_IsAnsweredByValid(oDim, SourceWindow) Then
                Dim bAnswerAssigned As Boolean = False
                Dim oTopWindow As Window = SourceWindow
                ' Walk to the root window so FindSubUnits searches the whole tree, not just
                ' SourceWindow's branch.
                While Not oTopWindow.ParentWindow Is Nothing
                    oTopWindow = oTopWindow.ParentWindow
                End While

                'check if SourceWindow is the first window in a series, if not, is there a sibling to the side of it to default from
                If SourceWindow.SubUnitType <> oTopWindow.SubUnitType Then
                    Dim oPreviousWindows As New WindowList
                    ' Windows sharing SourceWindow's SubUnitName, in FindSubUnits order. Index
                    ' 0 is treated as the first window in the series.
                    For Each oWin As AWindow In FindSubUnits(oTopWindow, SourceWindow.SubUnitName)
                        oPreviousWindows.Add(oWin)
                    Next
                    If oPreviousWindows.Count > 0 Then
                        Dim iDefaultingOffset As Integer = -1
                        ' Only these questions default from a sibling. Every other question
                        ' keeps offset -1 and skips sibling defaulting.
                        Select Case oDim.BackendName 'should come from questionset persist
                            Case "Intermediate Rail Location", "Intermediate Rail Location from Bottom of Slab", "Intermediate Rail Width", "Intermediate Stile Width", "Rail Width", "Stile Width"
                                'norm window to a sibling next to it
                                iDefaultingOffset = 0
                        End Select

                        If iDefaultingOffset >= 0 AndAlso CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oDim, SourceWindow, iDefaultingOffset) Then
                            'default from previous window
                            'applies for current (SourceWindow) to default
                            'below (Rules option "dimension should match from previous window")
                            'only applies for current (first window in current PanelSeries) to default from parent (no important specifications listed)
                            Dim sDefaultChoiceAnswer As String = ""
                            Dim oSourceOverallDim As Dimension = Nothing

                            ' Reference comparison: is SourceWindow the first window found
                            ' with its name?
                            If SourceWindow Is oPreviousWindows(0) Then
                                'first window in current PanelSeries
                                If SourceWindow.SubUnitName.StartsWith("Right") Then 'conditional logic setting right panel default (like other parts, not like framing panel stiles overhang or framing panel)
                                    For Each oFilteringRule As PanelDefaults In lDimensionDefaults
                                        'oFilteringRule is an Answer, ParentSubUnitName is not important (always 1), could check QuestionGroup and SlabSubUnitName just to be complete
                                        If oFilteringRule.Question = oDim.BackendName AndAlso oFilteringRule.SubUnitName = Replace(SourceWindow.SubUnitName, "Right", "Left") Then
                                            sDefaultChoiceAnswer = Replace(oFilteringRule.Answer, "Left", "Right")
                                            Exit For
                                        End If
                                    Next
                                    ' A Custom answer also needs the sibling's "Overall
                                    ' <question>" dimension. Only the first matching sibling
                                    ' found from the top window is used.
                                    If sDefaultChoiceAnswer.Contains("Custom") Then
                                        For Each oSiblingSubUnit As AWindow In FindSubUnits(oTopWindow, Replace(SourceWindow.SubUnitName, "Right", "Left"))
                                            oSourceOverallDim = oSiblingSubUnit.Dimensions("Overall " + oDim.BackendName)
                                            Exit For
                                        Next
                                    End If
                                ElseIf SourceWindow.SubUnitName.StartsWith("Intermediate Stile") And Not SourceWindow.SubUnitName.EndsWith("1") Then 'conditional logic setting intermediate panel default (like other parts, not like panel stiles and panel frames)
                                    Dim sSubIndex As String = Trim(Replace(SourceWindow.SubUnitName, "Intermediate Stile", ""))
                                    For Each oFilteringRule As PanelDefaults In lDimensionDefaults
                                        'oFilteringRule is an Answer, ParentSubUnitName is not important (always 1), could check QuestionGroup and SlabSubUnitName just to be complete
                                        If oFilteringRule.Question = oDim.BackendName AndAlso oFilteringRule.SubUnitName = Replace(SourceWindow.SubUnitName, sSubIndex, "1") Then
                                            sDefaultChoiceAnswer = Replace(oFilteringRule.Answer, "1", sSubIndex)
                                            Exit For
                                        End If
                                    Next
                                    If sDefaultChoiceAnswer.Contains("Custom") Then
                                        For Each oSiblingSubUnit As AWindow In FindSubUnits(oTopWindow, Replace(SourceWindow.SubUnitName, sSubIndex, "1"))
                                            oSourceOverallDim = oSiblingSubUnit.Dimensions("Overall " + oDim.BackendName)
                                            Exit For
                                        Next
                                    End If
                                Else 'conditional logic setting left panel default (or framing panel stiles overhang)
                                    'pick first visible "Standard" Answer, otherwise first visible Answer
                                    Dim bStandardFound As Boolean = False
                                    For Each oAnswer As Answer In oDim.Answers
                                        If oAnswer.BackendName.Contains("Standard") AndAlso oAnswer.Visible Then
                                            bStandardFound = True
                                            sChosenAnswer = oAnswer.BackendName
                                            Exit For
                                        End If
                                    Next
                                    If Not bStandardFound Then
                                        For Each oAnswer As Answer In oDim.Answers
                                            If oAnswer.Visible Then
                                                sChosenAnswer = oAnswer.BackendName
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                            Else
                                ' Later windows in the series use the rule for their own
                                ' SubUnitName. A Custom answer copies its value from the first
                                ' window in the series.
                                If oPreviousWindows.Count > 1 Then 'prevent index erros below
                                    For Each oFilteringRule As PanelDefaults In lDimensionDefaults
                                        'oFilteringRule is an Answer, ParentSubUnitName is not important (always 1), could check QuestionGroup and SlabSubUnitName just to be complete
                                        If oFilteringRule.Question = oDim.BackendName AndAlso oFilteringRule.SubUnitName = SourceWindow.SubUnitName Then
                                            sDefaultChoiceAnswer = oFilteringRule.Answer
                                            Exit For
                                        End If
                                    Next
                                    If sDefaultChoiceAnswer.Contains("Custom") Then 'this defaulting from the parent window takes priority
                                        oSourceOverallDim = oPreviousWindows(0).Dimensions("Overall " + oDim.BackendName)
                                    End If
                                End If
                            End If
                            ' The default is applied only if that answer exists and is
                            ' visible. Otherwise the answer chosen above stands.
                            If sDefaultChoiceAnswer <> "" AndAlso Not oDim.Answers(sDefaultChoiceAnswer) Is Nothing AndAlso oDim.Answers(sDefaultChoiceAnswer).Visible Then
                                sChosenAnswer = sDefaultChoiceAnswer
                                bAnswerAssigned = True
                                ' The Custom value goes into SourceWindow's "Overall
                                ' <question>" dimension, only when that dimension passes the
                                ' same answered-by check.
                                If sDefaultChoiceAnswer.Contains("Custom") AndAlso Not oSourceOverallDim Is Nothing Then
                                    'value, not the answer
                                    Dim oCustomDim As Dimension = SourceWindow.Dimensions("Overall " + oDim.BackendName)
                                    If Not oCustomDim Is Nothing AndAlso CSSharedFunctions.DynamicDefaulting_IsAnsweredByValid(oCustomDim, SourceWindow) Then
                                        oCustomDim.Value = oSourceOverallDim.Value
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                If Not bAnswerAssigned Then
                    Dim sDefaultChoiceAnswer As String = ""
                    Select Case oDim.BackendName
                    End Select
                    If sDefaultChoiceAnswer <> "" AndAlso Not oDim.Answers(sDefaultChoiceAnswer) Is Nothing AndAlso oDim.Answers(sDefaultChoiceAnswer).Visible Then
                        sChosenAnswer = sDefaultChoiceAnswer
                    End If
                End If
            End If
        End If
        Validate_lDimensionDefaults = sChosenAnswer
    End Function

#End Region

End Class
