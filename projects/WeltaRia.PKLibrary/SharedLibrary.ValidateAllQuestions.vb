Option Strict Off
Option Explicit On

Imports System
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices.GCHandle
Imports System.Threading

Imports System.Collections.Generic
Imports System.Linq

Imports ZALDETIA.ClassLibraryPlus
Imports TormeVexPlus
Imports ZALDETIA.Debug
Imports WeltaRia.Constants

'''<version>3046</version>

Partial Public Class SharedLibrary
    Inherits VSAPKLibrary

#Region "Process--Standard Processing"


#Region "Process--Standard Processing Classes"

#Region "QnAHelpers Partial Class"
    Partial Public Class QnAHelpers

#Region "Question Validation and Setting"

        ''' <summary>
        ''' Checks each question in the specified question list and makes sure (in terms of
        ''' RULES--NOT PROMPTING THE USER) that each visible question has a valid current answer.
        ''' </summary>
        ''' <param name="SourceGrilleApp">The GrilleApp that has the specified question list.</param>
        ''' <param name="QuestionList">The question list that should be validated.</param>
        ''' <returns>A Boolean value indicating whether or not any current answers had to be changed to satisfy the requirement that every question have a valid current answer.</returns>
        Public Overloads Shared Function ValidateAllQuestions(ByVal SourceGrilleApp As AGrilleApp, ByVal QuestionList As QuestionList) As Boolean

            Dim Changed As Boolean = False

            For Each q As Question In QuestionList

                ' Hidden questions are skipped, so an invalid answer on a hidden question survives
                ' until the question is visible when this runs again.
                If IsQuestionVisible(q, True) Then
                    '  No point in setting the current answer on hidden questions...

                    Select Case q.QuestionType
                        ' Only these two types need a current answer. Existence questions and
                        ' every other type fall to Case Else and are left untouched.
                        Case QuestionTypes.Standard_Question, QuestionTypes.Known_Value_Question

                            Dim Valid As Boolean = True

                            If IsNothing(q.CurrentAnswer) Then
                                Valid = False
                            Else
                                If Not q.CurrentAnswer.Visible Then
                                    Valid = False
                                End If
                            End If

                            If Not Valid Then
                                ' The first visible answer in list order wins. Example: answers A
                                ' (hidden, current), B and C give B, set AnsweredBy to
                                ' SoftwareAutoAnswered and make the result True. If no answer is
                                ' visible, the old current answer stays and this question does not
                                ' count as changed.
                                For Each a As Answer In q.Answers
                                    If a.Visible Then
                                        StatusLogging.WriteSimpleLogMessage("<ValidateAllQuestions>  Question """ & q.BackendName & """ was required to be validated.  Selected the first available answer.", StatusReportingHelpers.GenerateDetailedAnswerReport(a), StatusErrorLevels.Warning)
                                        q.CurrentAnswer = a
                                        q.AnsweredBy = AnsweredBy.SoftwareAutoAnswered
                                        Changed = True
                                        Exit For
                                    End If
                                Next
                            End If

                        Case Else
                            '  Not needing a current answer...do nothing...

                    End Select

                End If

            Next

            ' This is True if at least one question got a new current answer, and False for an
            ' empty list or when all were already valid.
            Return Changed

        End Function

        ''' <summary>
        ''' Checks each question in the specified question list and makes sure (in terms of
        ''' RULES--NOT PROMPTING THE USER) that each visible question has a valid current answer.
        ''' </summary>
        ''' <param name="SourceGrillePattern">The GrillePattern that has the specified question list.</param>
        ''' <param name="QuestionList">The question list that should be validated.</param>
        ''' <returns>A Boolean value indicating whether or not any current answers had to be changed to satisfy the requirement that every question have a valid current answer.</returns>
        Public Overloads Shared Function ValidateAllQuestions(ByVal SourceGrillePattern As AGrillePattern, ByVal QuestionList As QuestionList) As Boolean

            Dim Changed As Boolean = False

            For Each q As Question In QuestionList

                ' Hidden questions are skipped, so an invalid answer on a hidden question survives
                ' until the question is visible when this runs again.
                If IsQuestionVisible(q, True) Then
                    '  No point in setting the current answer on hidden questions...

                    Select Case q.QuestionType
                        ' Only these two types need a current answer. Every other type falls to
                        ' Case Else and is left untouched.
                        Case QuestionTypes.Standard_Question, QuestionTypes.Known_Value_Question

                            Dim Valid As Boolean = True

                            If IsNothing(q.CurrentAnswer) Then
                                Valid = False
                            Else
                                If Not q.CurrentAnswer.Visible Then
                                    Valid = False
                                End If
                            End If

                            If Not Valid Then
                                ' The first visible answer in list order wins. If no answer is
                                ' visible, the old current answer stays and this question does not
                                ' count as changed.
                                For Each a As Answer In q.Answers
                                    If a.Visible Then
                                        StatusLogging.WriteSimpleLogMessage("<ValidateAllQuestions>  Question """ & q.BackendName & """ was required to be validated.  Selected the first available answer.", StatusReportingHelpers.GenerateDetailedAnswerReport(a), StatusErrorLevels.Warning)
                                        q.CurrentAnswer = a
                                        q.AnsweredBy = AnsweredBy.SoftwareAutoAnswered
                                        Changed = True
                                        Exit For
                                    End If
                                Next
                            End If

                        Case Else
                            '  Not needing a current answer...do nothing...

                    End Select

                End If

            Next

            ' This is True if at least one question got a new current answer, and False for an
            ' empty list or when all were already valid.
            Return Changed

        End Function

        ''' <summary>
        ''' This calls ValidateAllQuestions on each QuestionList (aggregating the Changed
        ''' values with OR), so that every visible question will have a valid current answer
        ''' (in terms of RULES--NOT PROMPTING THE USER).
        ''' </summary>
        ''' <param name="SourceWindow">The window that has the specified question group list.</param>
        ''' <param name="QuestionGroupList">The question group list to validate.</param>
        Public Overloads Shared Function ValidateAllQuestions(ByVal SourceWindow As AWindow, ByVal QuestionGroupList As QuestionGroupList) As Boolean

            Dim Changed As Boolean = False

            For Each qg As QuestionGroup In QuestionGroupList
                ' The call sits to the left of Or so that every group is validated. Or does not
                ' short-circuit, but writing this as Changed OrElse ... would skip the remaining
                ' groups once one group reports a change.
                Changed = ValidateAllQuestions(SourceWindow, qg.Questions) Or Changed
            Next

            Return Changed

        End Function

        ''' <summary>
        ''' This calls ValidateAllQuestions on each QuestionList (aggregating the Changed
        ''' values with OR), so that every visible question will have a valid current answer
        ''' (in terms of RULES--NOT PROMPTING THE USER).
        ''' </summary>
        ''' <param name="wrapping">The wrapping that has the specified question group list.</param>
        ''' <param name="QuestionGroupList">The question group list to validate.</param>
        Public Overloads Shared Function ValidateAllQuestions(ByVal wrapping As AVSAWrapping, ByVal QuestionGroupList As QuestionGroupList) As Boolean

            Dim Changed As Boolean = False

            For Each qg As QuestionGroup In QuestionGroupList
                ' The call sits to the left of Or so that every group is validated. Writing this
                ' as Changed OrElse ... would skip the remaining groups after the first change.
                Changed = ValidateAllQuestions(wrapping, qg.Questions) Or Changed
            Next

            Return Changed

        End Function

        ''' <summary>
        ''' This calls ValidateAllQuestions passing in the window's QuestionGroups Questions collection.
        ''' </summary>
        ''' <param name="SourceWindow">The source window.</param>
        Public Overloads Shared Function ValidateAllQuestions(ByVal SourceWindow As AWindow) As Boolean

            ' This behaves like the CheckSubUnits overload called with False: sub units are not
            ' visited.
            Return ValidateAllQuestions(SourceWindow, SourceWindow.QuestionGroups)

        End Function

        ''' <summary>
        ''' This calls ValidateAllQuestions passing in the window's QuestionGroups Questions collection.
        ''' </summary>
        ''' <param name="SourceWindow">The source window.</param>
        ''' <param name="CheckSubUnits">whether to validate all sub units</param>
        Public Overloads Shared Function ValidateAllQuestions(ByVal SourceWindow As AWindow, ByVal CheckSubUnits As Boolean) As Boolean

            ' The window's own groups are validated before any sub unit.
            Dim Changed As Boolean = ValidateAllQuestions(SourceWindow, SourceWindow.QuestionGroups)

            If CheckSubUnits Then
                For Each sw As AWindow In SourceWindow.SubUnits
                    ' This recurses depth first: the window's own groups first, then each sub unit
                    ' and its sub units, with CheckSubUnits passed down unchanged. The call stays
                    ' left of Or so no sub unit is skipped.
                    Changed = ValidateAllQuestions(sw, CheckSubUnits) Or Changed
                Next
            End If

            Return Changed

        End Function

        ''' <summary>
        ''' This calls ValidateAllQuestions passing in the wrapping's QuestionGroups Questions collection.
        ''' </summary>
        ''' <param name="wrapping">The source wrapping.</param>
        Public Overloads Shared Function ValidateAllQuestions(ByVal wrapping As AVSAWrapping) As Boolean

            Return ValidateAllQuestions(wrapping, wrapping.QuestionGroups)

        End Function

        ''' <summary>
        ''' This calls ValidateAllQuestions passing in the GrilleApp's Questions collection.
        ''' </summary>
        ''' <param name="grilleapp">The source GrilleApp.</param>
        Public Overloads Shared Function ValidateAllQuestions(ByVal grilleapp As AGrilleApp) As Boolean

            Return ValidateAllQuestions(grilleapp, grilleapp.Questions)

        End Function

        ''' <summary>
        ''' This calls ValidateAllQuestions passing in the GrillePattern's Questions collection.
        ''' </summary>
        ''' <param name="grillepattern">The source GrillePattern.</param>
        Public Overloads Shared Function ValidateAllQuestions(ByVal grillepattern As AGrillePattern) As Boolean

            Return ValidateAllQuestions(grillepattern, grillepattern.Questions)

        End Function

#End Region

#Region "Dimension Validation and Setting"

        ''' <summary>
        ''' Enumerates through the window's dimension list, calling ValidateDimension on each
        ''' one.
        ''' </summary>
        ''' <param name="SourceWindow">The AWindow (such as a Window or WindowGroup) that the dimensions should be processed on.</param>
        Public Overloads Shared Sub ValidateAllDimensions(ByVal SourceWindow As AWindow)
            Dim dim1 As Dimension
            ' The Boolean returned by ValidateDimension is discarded here, so callers of this Sub
            ' cannot tell whether anything changed.
            For Each dim1 In SourceWindow.Dimensions
                ValidateDimension(SourceWindow, dim1)
            Next dim1
        End Sub

        Public Overloads Shared Sub ValidateAllDimensions(ByVal SourceWindow As AWindow, ByVal CheckSubUnits As Boolean)
            ValidateAllDimensions(SourceWindow)
            If CheckSubUnits Then
                For Each sw As AWindow In SourceWindow.SubUnits
                    ' This recurses depth first: the window's own dimensions first, then each sub
                    ' unit and its sub units.
                    ValidateAllDimensions(sw, CheckSubUnits)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Enumerates through the windowset's dimension list, calling ValidateDimension on each
        ''' one.
        ''' </summary>
        ''' <param name="SourceWindowset">The Windowset that the dimensions should be processed on.</param>
        Public Overloads Shared Sub ValidateAllDimensions(ByVal SourceWindowset As AWindowset)
            Dim dim1 As Dimension
            ' The Boolean returned by ValidateDimension is discarded here, so callers cannot tell
            ' whether anything changed.
            For Each dim1 In SourceWindowset.Dimensions
                ValidateDimension(SourceWindowset, dim1)
            Next dim1
        End Sub

        ''' <summary>
        ''' Checks the specified dimension to make sure (in terms of RULES--NOT PROMPTING
        ''' THE USER) that it has a valid current answer.  If a dimension is found with a
        ''' current answer that is missing or invisible, the current answer on that dimension
        ''' is cleared, and then:
        ''' 1)  If the dimension has no visible answers, it is considered a logic error
        '''     and it is not set.
        ''' 2)  Otherwise, it is set to the first visible answer.
        ''' </summary>
        ''' <param name="SourceWindow">The AWindow (such as a Window or WindowGroup) that the specified dimension should be processed on.</param>
        ''' <param name="SourceDimension">The Dimension to Process.</param>
        ''' <returns>A Boolean value indicating...</returns>
        Public Overloads Shared Function ValidateDimension(ByVal SourceWindow As AWindow, ByVal SourceDimension As Dimension) As Boolean

            Dim Changed As Boolean = False

            Select Case SourceDimension.QuestionType
                ' Only Standard and Known Value dimensions are repaired. Existence dimensions keep
                ' whatever current answer they have.
                Case QuestionTypes.Standard_Question, QuestionTypes.Known_Value_Question

                    Dim Valid As Boolean = True

                    If IsNothing(SourceDimension.CurrentAnswer) Then
                        Valid = False
                    Else
                        If Not SourceDimension.CurrentAnswer.Visible Then
                            Valid = False
                        End If
                    End If

                    If Not Valid Then
                        ' Clearing comes before the search, so a dimension with no visible answers
                        ' ends up with no current answer at all. ValidateAllQuestions instead
                        ' leaves the old, invisible current answer in place when it finds nothing
                        ' visible.
                        SourceDimension.CurrentAnswer = Nothing

                        For Each a As Answer In SourceDimension.Answers
                            If a.Visible Then
                                StatusLogging.WriteSimpleLogMessage("<ValidateDimension>  Dimension """ & SourceDimension.BackendName & """ was required to be validated.  Selected the first available answer.", StatusReportingHelpers.GenerateDetailedAnswerReport(a), StatusErrorLevels.Warning)
                                ' Unlike the question version, AnsweredBy is not set here. The
                                ' dimension records only its new current answer.
                                SourceDimension.CurrentAnswer = a
                                Changed = True
                                Exit For
                            End If
                        Next
                    Else
                        '  This is the perfect case...

                        Changed = True

                    End If

                Case QuestionTypes.Existence_Question
                    '  Don't need to check current answer...always valid...

                Case Else
                    '   Always valid (answers selected by user...)

                    Changed = True
            End Select

            Return Changed

        End Function

        ''' <summary>
        ''' Checks the specified dimension to make sure (in terms of RULES--NOT PROMPTING
        ''' THE USER) that it has a valid current answer.  If a dimension is found with a
        ''' current answer that is missing or invisible, the current answer on that dimension
        ''' is cleared, and then:
        ''' 1)  If the dimension has no visible answers, it is considered a logic error
        '''     and it is not set.
        ''' 2)  Otherwise, it is set to the first visible answer.
        ''' </summary>
        ''' <param name="SourceWindowset">The windowset that the specified dimension should be processed on.</param>
        ''' <param name="SourceDimension">The Dimension to Process.</param>
        ''' <returns>A Boolean value indicating...</returns>
        Public Overloads Shared Function ValidateDimension(ByVal SourceWindowset As AWindowset, ByVal SourceDimension As Dimension) As Boolean

            Dim Changed As Boolean = False

            Select Case SourceDimension.QuestionType
                Case QuestionTypes.Standard_Question, QuestionTypes.Known_Value_Question

                    Dim Valid As Boolean = True

                    If IsNothing(SourceDimension.CurrentAnswer) Then
                        Valid = False
                    Else
                        If Not SourceDimension.CurrentAnswer.Visible Then
                            Valid = False
                        End If
                    End If

                    If Not Valid Then
                        ' Clearing comes before the search, so a dimension with no visible answers
                        ' ends up with no current answer at all, not with the invisible one it
                        ' had.
                        SourceDimension.CurrentAnswer = Nothing

                        For Each a As Answer In SourceDimension.Answers
                            If a.Visible Then
                                StatusLogging.WriteSimpleLogMessage("<ValidateDimension>  Dimension """ & SourceDimension.BackendName & """ was required to be validated.  Selected the first available answer.", StatusReportingHelpers.GenerateDetailedAnswerReport(a), StatusErrorLevels.Warning)
                                SourceDimension.CurrentAnswer = a
                                Changed = True
                                Exit For
                            End If
                        Next
                    Else
                        '  This is the perfect case...

                        Changed = True

                    End If

                Case QuestionTypes.Existence_Question
                    '  Don't need to check current answer...always valid...

                Case Else
                    '   Always valid (answers selected by user...)

                    Changed = True
            End Select

            Return Changed

        End Function

        ''' <summary>
        ''' Checks the specified dimension to make sure (in terms of RULES--NOT PROMPTING
        ''' THE USER) that it has a valid current answer.  If a dimension is found with a
        ''' current answer that is missing or invisible, the current answer on that dimension
        ''' is cleared, and then:
        ''' 1)  If the dimension has no visible answers, it is considered a logic error
        '''     and it is not set.
        ''' 2)  Otherwise, it is set to the first visible answer.
        ''' </summary>
        ''' <param name="SourceWindowGroup">The windowGroup that the specified dimension should be processed on.</param>
        ''' <param name="SourceDimension">The Dimension to Process.</param>
        ''' <returns>A Boolean value indicating...</returns>
        Public Overloads Shared Function ValidateDimension(SourceWindowGroup As AWindowGroup, SourceDimension As Dimension) As Boolean
            Dim Changed As Boolean = False

            Select Case SourceDimension.QuestionType
                Case QuestionTypes.Standard_Question, QuestionTypes.Known_Value_Question

                    Dim Valid As Boolean = True

                    If IsNothing(SourceDimension.CurrentAnswer) Then
                        Valid = False
                    Else
                        If Not SourceDimension.CurrentAnswer.Visible Then
                            Valid = False
                        End If
                    End If

                    If Not Valid Then
                        ' Clearing comes before the search, so a dimension with no visible answers
                        ' ends up with no current answer at all, not with the invisible one it
                        ' had.
                        SourceDimension.CurrentAnswer = Nothing

                        For Each a As Answer In SourceDimension.Answers
                            If a.Visible Then
                                StatusLogging.WriteSimpleLogMessage("<ValidateDimension>  Dimension """ & SourceDimension.BackendName & """ was required to be validated.  Selected the first available answer.", StatusReportingHelpers.GenerateDetailedAnswerReport(a), StatusErrorLevels.Warning)
                                SourceDimension.CurrentAnswer = a
                                Changed = True
                                Exit For
                            End If
                        Next
                    Else
                        '  This is the perfect case...

                        Changed = True

                    End If

                Case QuestionTypes.Existence_Question
                    '  Don't need to check current answer...always valid...

                Case Else
                    '   Always valid (answers selected by user...)

                    Changed = True
            End Select

            Return Changed
        End Function
        ''' <summary>
        ''' Sets the current answer on the specified dimension to the specified answer,
        ''' provided the answer belongs to the dimension's answer list.
        ''' </summary>
        ''' <param name="SourceDimension">The Dimension to set the current answer on.</param>
        ''' <param name="SourceAnswer">The Answer to set as the current answer.</param>
        ''' <returns>A Boolean value indicating whether or not the dimension was set.</returns>
        Public Overloads Shared Function SetDimensionCurrentAnswer(ByVal SourceDimension As Dimension, ByVal SourceAnswer As Answer) As Boolean

            ' Membership is the only check. A hidden answer is accepted, and the dimension's
            ' Locked state is not consulted.
            If SourceDimension.Answers.Contains(SourceAnswer) Then
                SourceDimension.CurrentAnswer = SourceAnswer
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Attempts to set the specified answer on the specified dimension to the answer
        ''' specified by the answer name.  If the specified answer name is not found,
        ''' returns false, else returns the outcome of the Overloads SetDimensionCurrentAnswer
        ''' for set an answer as a current answer.
        ''' </summary>
        ''' <param name="SourceDimension">The Dimension to set the CurrentAnswer on.</param>
        ''' <param name="AnswerName">The name of the answer to set as the current answer.</param>
        ''' <returns>A Boolean value indicating whether or not the dimension was set.</returns>
        Public Overloads Shared Function SetDimensionCurrentAnswer(ByVal SourceDimension As Dimension, ByVal AnswerName As String) As Boolean

            ' A Nothing result from the name lookup counts as not found. The lookup runs twice,
            ' once to test and once to pass the answer on.
            If Not IsNothing(SourceDimension.Answers.Item(AnswerName)) Then
                Return SetDimensionCurrentAnswer(SourceDimension, SourceDimension.Answers.Item(AnswerName))
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Attempts to set the specified answer on the specified dimension to the answer
        ''' specified by the answer value.
        ''' </summary>
        ''' <param name="SourceDimension">The Dimension to set the CurrentAnswer on.</param>
        ''' <param name="AnswerValue">The Value of the answer to set as the current answer.</param>
        ''' <returns>A Boolean value indicating whether or not the dimension was set.</returns>
        Public Overloads Shared Function SetDimensionCurrentAnswer(ByVal SourceDimension As Dimension, ByVal AnswerValue As Single) As Boolean

            Dim a As Answer

            For Each a In SourceDimension.Answers
                ' The match uses exact Single equality, and the first answer with that FloatValue
                ' wins. A value produced by arithmetic can differ in the last bit from the stored
                ' one and then match nothing.
                If a.FloatValue = AnswerValue Then
                    Return SetDimensionCurrentAnswer(SourceDimension, a)
                End If
            Next

            Return False

        End Function

        ''' <summary>
        ''' Sets the current answer on the specified question to the specified answer,
        ''' provided the answer belongs to the question's answer list.
        ''' </summary>
        ''' <param name="SourceQuestion">The Question to set the current answer on.</param>
        ''' <param name="SourceAnswer">The Answer to set as the current answer.</param>
        ''' <returns>A Boolean value indicating whether or not the question was set.</returns>
        Public Overloads Shared Function SetQuestionCurrentAnswer(ByVal SourceQuestion As Question, ByVal SourceAnswer As Answer) As Boolean

            ' Membership is the only check. A hidden answer is accepted, and the question's Locked
            ' state is not consulted. AnsweredBy is left unchanged.
            If SourceQuestion.Answers.Contains(SourceAnswer) Then
                SourceQuestion.CurrentAnswer = SourceAnswer
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Attempts to set the specified answer on the specified question to the answer
        ''' specified by the answer name.  If the specified answer name is not found,
        ''' returns false, else returns the outcome of the Overloads SetQuestionCurrentAnswer
        ''' for set an answer as a current answer.
        ''' </summary>
        ''' <param name="SourceQuestion">The Question to set the CurrentAnswer on.</param>
        ''' <param name="AnswerName">The name of the answer to set as the current answer.</param>
        ''' <returns>A Boolean value indicating whether or not the question was set.</returns>
        Public Overloads Shared Function SetQuestionCurrentAnswer(ByVal SourceQuestion As Question, ByVal AnswerName As String) As Boolean

            ' A Nothing result from the name lookup counts as not found. The lookup runs twice,
            ' once to test and once to pass the answer on.
            If Not IsNothing(SourceQuestion.Answers.Item(AnswerName)) Then
                Return SetQuestionCurrentAnswer(SourceQuestion, SourceQuestion.Answers.Item(AnswerName))
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Attempts to set the specified answer on the specified question found in the
        ''' SourceGrilleApp's Questions collection.
        ''' </summary>
        ''' <param name="SourceGrilleApp">A AGrilleApp object that has the specified Question to set the CurrentAnswer on.</param>
        ''' <param name="QuestionName">The name of the question to set the CurrentAnswer on.</param>
        ''' <param name="AnswerName">The name of the answer to set as the current answer.</param>
        ''' <returns>A Boolean value indicating whether or not the question was set.</returns>
        Public Overloads Shared Function SetQuestionCurrentAnswer(ByVal SourceGrilleApp As AGrilleApp, _
                ByVal QuestionName As String, ByVal AnswerName As String) As Boolean

            ' QuestionExists guards the indexer, so an unknown question name returns False before
            ' the collection is indexed.
            If QuestionExists(SourceGrilleApp, QuestionName) Then
                Return SetQuestionCurrentAnswer(SourceGrilleApp.Questions(QuestionName), AnswerName)
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Attempts to set the specified answer on the specified question found in the
        ''' SourceGrillePattern's Questions collection.
        ''' </summary>
        ''' <param name="SourceGrillePattern">A AGrillePattern object that has the specified Question to set the CurrentAnswer on.</param>
        ''' <param name="QuestionName">The name of the question to set the CurrentAnswer on.</param>
        ''' <param name="AnswerName">The name of the answer to set as the current answer.</param>
        ''' <returns>A Boolean value indicating whether or not the question was set.</returns>
        Public Overloads Shared Function SetQuestionCurrentAnswer(ByVal SourceGrillePattern As AGrillePattern, _
                ByVal QuestionName As String, ByVal AnswerName As String) As Boolean

            ' QuestionExists guards the indexer, so an unknown question name returns False before
            ' the collection is indexed.
            If QuestionExists(SourceGrillePattern, QuestionName) Then
                Return SetQuestionCurrentAnswer(SourceGrillePattern.Questions(QuestionName), AnswerName)
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Attempts to set the specified answer on the specified question found in the
        ''' question group.  If the specified question name is not found, returns false,
        ''' else returns the outcome of the Overloads SetQuestionCurrentAnswer.
        ''' </summary>
        ''' <param name="SourceQuestionGroup">The QuestionGroup to find the question in.</param>
        ''' <param name="QuestionName">The name of the question to set the CurrentAnswer on.</param>
        ''' <param name="AnswerName">The name of the answer to set as the current answer.</param>
        ''' <returns>A Boolean value indicating whether or not the question was set.</returns>
        Public Overloads Shared Function SetQuestionCurrentAnswer(ByVal SourceQuestionGroup As QuestionGroup, _
                ByVal QuestionName As String, ByVal AnswerName As String) As Boolean

            ' An unknown question name returns False. An unknown answer name also returns False,
            ' through the name overload.
            If QuestionExists(SourceQuestionGroup, QuestionName) Then
                Return SetQuestionCurrentAnswer(SourceQuestionGroup.Questions(QuestionName), AnswerName)
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Attempts to set the specified answer on the specified question found in the
        ''' named question group of the window.  If the question group is not found,
        ''' returns false.
        ''' </summary>
        ''' <param name="SourceWindow">The Window to find the QuestionGroup in.</param>
        ''' <param name="QuestionGroupName">The name of the QuestionGroup to find the Question in.</param>
        ''' <param name="QuestionName">The name of the question to set the CurrentAnswer on.</param>
        ''' <param name="AnswerName">The name of the answer to set as the current answer.</param>
        ''' <returns>A Boolean value indicating whether or not the question was set.</returns>
        Public Overloads Shared Function SetQuestionCurrentAnswer(ByVal SourceWindow As Window, ByVal QuestionGroupName As String, _
                ByVal QuestionName As String, ByVal AnswerName As String) As Boolean

            If QuestionGroupExists(SourceWindow, QuestionGroupName) Then
                ' When the group does not exist, the function ends without a Return and so gives
                ' the Boolean default False.
                Return SetQuestionCurrentAnswer(SourceWindow.QuestionGroups(QuestionGroupName), _
                    QuestionName, AnswerName)
            End If

        End Function

        ''' <summary>
        ''' Attempts to set the specified answer on the specified question to the answer
        ''' specified by the answer value.
        ''' </summary>
        ''' <param name="SourceQuestion">The Question to set the CurrentAnswer on.</param>
        ''' <param name="AnswerValue">The Value of the answer to set as the current answer.</param>
        ''' <returns>A Boolean value indicating whether or not the question was set.</returns>
        Public Overloads Shared Function SetQuestionCurrentAnswer(ByVal SourceQuestion As Question, ByVal AnswerValue As Single) As Boolean

            For Each a As Answer In SourceQuestion.Answers
                ' The match uses exact Single equality, and the first matching answer wins. If
                ' nothing matches, the loop runs to the end of the function without a Return, so
                ' the result is the Boolean default False.
                If a.FloatValue = AnswerValue Then
                    Return SetQuestionCurrentAnswer(SourceQuestion, a)
                End If
            Next

        End Function


        ''' <summary>
        ''' Attempts to set the specified answer on the specified question found in the
        ''' SourceGrilleApp's Questions collection.
        ''' </summary>
        ''' <param name="SourceGrilleApp">A AGrilleApp object that has the specified Question to set the CurrentAnswer on.</param>
        ''' <param name="QuestionName">The name of the question to set the CurrentAnswer on.</param>
        ''' <param name="AnswerValue">The Value of the answer to set as the current answer.</param>
        ''' <returns>A Boolean value indicating whether or not the question was set.</returns>
        Public Overloads Shared Function SetQuestionCurrentAnswer(ByVal SourceGrilleApp As AGrilleApp, _
                ByVal QuestionName As String, ByVal AnswerValue As Single) As Boolean

            ' An unknown question name returns False before the value search runs.
            If QuestionExists(SourceGrilleApp, QuestionName) Then
                Return SetQuestionCurrentAnswer(SourceGrilleApp.Questions(QuestionName), AnswerValue)
            Else
                Return False
            End If

        End Function


        ''' <summary>
        ''' Attempts to set the specified answer on the specified question found in the
        ''' SourceGrillePattern's Questions collection.
        ''' </summary>
        ''' <param name="SourceGrillePattern">A AGrillePattern object that has the specified Question to set the CurrentAnswer on.</param>
        ''' <param name="QuestionName">The name of the question to set the CurrentAnswer on.</param>
        ''' <param name="AnswerValue">The Value of the answer to set as the current answer.</param>
        ''' <returns>A Boolean value indicating whether or not the question was set.</returns>
        Public Overloads Shared Function SetQuestionCurrentAnswer(ByVal SourceGrillePattern As AGrillePattern, _
                ByVal QuestionName As String, ByVal AnswerValue As Single) As Boolean

            If QuestionExists(SourceGrillePattern, QuestionName) Then
                Return SetQuestionCurrentAnswer(SourceGrillePattern.Questions(QuestionName), AnswerValue)
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Attempts to set the specified answer on the specified question found in the
        ''' question group to the answer specified by the answer value.
        ''' </summary>
        ''' <param name="SourceQuestionGroup">The QuestionGroup to find the question in.</param>
        ''' <param name="QuestionName">The name of the question to set the CurrentAnswer on.</param>
        ''' <param name="AnswerValue">The Value of the answer to set as the current answer.</param>
        ''' <returns>A Boolean value indicating whether or not the question was set.</returns>
        Public Overloads Shared Function SetQuestionCurrentAnswer(ByVal SourceQuestionGroup As QuestionGroup, _
                ByVal QuestionName As String, ByVal AnswerValue As Single) As Boolean

            If QuestionExists(SourceQuestionGroup, QuestionName) Then
                Return SetQuestionCurrentAnswer(SourceQuestionGroup.Questions(QuestionName), AnswerValue)
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Attempts to set the specified answer on the specified question found in the
        ''' named question group of the window to the answer specified by the answer value.
        ''' </summary>
        ''' <param name="SourceWindow">The Window to find the QuestionGroup in.</param>
        ''' <param name="QuestionGroupName">The name of the QuestionGroup to find the Question in.</param>
        ''' <param name="QuestionName">The name of the question to set the CurrentAnswer on.</param>
        ''' <param name="AnswerValue">The Value of the answer to set as the current answer.</param>
        ''' <returns>A Boolean value indicating whether or not the question was set.</returns>
        Public Overloads Shared Function SetQuestionCurrentAnswer(ByVal SourceWindow As Window, ByVal QuestionGroupName As String, _
                ByVal QuestionName As String, ByVal AnswerValue As Single) As Boolean

            If QuestionGroupExists(SourceWindow, QuestionGroupName) Then
                ' When the group does not exist, the function ends without a Return and so gives
                ' the Boolean default False.
                Return SetQuestionCurrentAnswer(SourceWindow.QuestionGroups(QuestionGroupName), _
                    QuestionName, AnswerValue)
            End If

        End Function

#End Region

#Region "Standard Filtering"

        ''' <summary>
        ''' Applies standard filtering to a question, meaning that it will hide the question
        ''' if it has no visible answers, or lock it if it has only one visible answer.
        ''' </summary>
        ''' <param name="SourceQuestion">The question to process.</param>
        Public Overloads Shared Sub ApplyStandardFiltering(ByVal SourceQuestion As Question)
            Select Case SourceQuestion.QuestionType
                ' There are three outcomes by visible answer count: 0 hides, 1 locks, and 2 or
                ' more leaves the question untouched. Other question types are never filtered.
                Case QuestionTypes.Standard_Question, QuestionTypes.Known_Value_Question
                    '  Apply Standard Filtering...

                    If SourceQuestion.Answers.VisibleAnswerCount = 0 Then
                        '  It's the end of the road for this question...

                        StatusLogging.WriteSimpleLogMessage("<ApplyStandardFiltering>  Question """ & SourceQuestion.BackendName & """ was hidden due to no answers being available.", StatusReportingHelpers.GenerateDetailedQuestionReport(SourceQuestion), StatusErrorLevels.Warning)

                        ' This routine only hides or locks, never shows or unlocks. A question
                        ' hidden here stays hidden as far as this code goes, even if answers
                        ' become visible again later.
                        SourceQuestion.CommonLogicValue = CommonLogicValues.txLogicFalse
                        SourceQuestion.Visible = False
                    ElseIf SourceQuestion.Answers.VisibleAnswerCount() = 1 Then
                        '  It's the only answer...lock the question to the
                        '  only possible answer (no need to change the current
                        '  answer!)

                        StatusLogging.WriteSimpleLogMessage("<ApplyStandardFiltering>  Question """ & SourceQuestion.BackendName & """ was locked due to only one answer being available.", StatusReportingHelpers.GenerateDetailedQuestionReport(SourceQuestion), StatusErrorLevels.Warning)

                        ' Locking leaves CurrentAnswer as it is, which may still be a hidden
                        ' answer. Example: A is hidden and current, B is visible, so the question
                        ' is locked here with A still current. A later ValidateAllQuestions
                        ' replaces A with B, because B is the first and only visible answer.
                        SourceQuestion.CommonLocked = CommonLock.txLockCurrentAnswer
                        ' This also applies to Known Value questions, since both types share this
                        ' branch.
                        SourceQuestion.Locked = True
                    End If

                Case Else
                    '  Not needing a current answer...do nothing...

            End Select
        End Sub

        ''' <summary>
        ''' Applies standard filtering to a dimension, meaning that it will hide the dimension
        ''' if it has no visible answers, or lock it if it has only one visible answer.
        ''' </summary>
        ''' <param name="SourceDimension">The dimension to process.</param>
        Public Overloads Shared Sub ApplyStandardFiltering(ByVal SourceDimension As Dimension)
            Select Case SourceDimension.QuestionType
                ' There are three outcomes by visible answer count: 0 hides, 1 locks, and 2 or
                ' more leaves the dimension untouched. Other question types are never filtered.
                Case QuestionTypes.Standard_Question, QuestionTypes.Known_Value_Question
                    '  Apply standard filtering...

                    If SourceDimension.Answers.VisibleAnswerCount = 0 Then
                        '  It's the end of the road for this dimension...

                        StatusLogging.WriteSimpleLogMessage("<ApplyStandardFiltering>  Dimension """ & SourceDimension.BackendName & """ was hidden due to no answers being available.", StatusReportingHelpers.GenerateDetailedDimensionReport(SourceDimension), StatusErrorLevels.Warning)

                        ' This routine only hides or locks, never shows or unlocks. A dimension
                        ' hidden here stays hidden as far as this code goes, even if answers
                        ' become visible again later.
                        SourceDimension.CommonLogicValue = CommonLogicValues.txLogicFalse
                        SourceDimension.Visible = False
                    ElseIf SourceDimension.Answers.VisibleAnswerCount() = 1 Then
                        '  It's the only answer...lock the dimension to the
                        '  only possible answer (no need to change the current
                        '  answer!)

                        StatusLogging.WriteSimpleLogMessage("<ApplyStandardFiltering>  Dimension """ & SourceDimension.BackendName & """ was locked due to only one answer being available.", StatusReportingHelpers.GenerateDetailedDimensionReport(SourceDimension), StatusErrorLevels.Warning)

                        ' Locking leaves CurrentAnswer as it is, which may still be a hidden
                        ' answer. A later ValidateDimension picks the single visible answer,
                        ' because it is the first visible one.
                        SourceDimension.CommonLocked = CommonLock.txLockCurrentAnswer
                        SourceDimension.Locked = True
                    End If
                Case Else
                    '  Not needing a current answer...do nothing...
            End Select
        End Sub

        ''' <summary>
        ''' Applies standard filtering to the entire question list, using Question by Question
        ''' (calling ApplyStandardFiltering as specified in the ApplyStandardFiltering
        ''' overload procedures).
        ''' </summary>
        ''' <param name="SourceQuestions">The question list to process.</param>
        Public Overloads Shared Sub ApplyStandardFilteringToAllQuestions(ByVal SourceQuestions As QuestionList)

            For Each q As Question In SourceQuestions
                ApplyStandardFiltering(q)
            Next

        End Sub

        ''' <summary>
        ''' Applies standard filtering to the entire questiongroup list, using Question by
        ''' Question (calling ApplyStandardFiltering as specified in the ApplyStandardFiltering
        ''' overload procedures).
        ''' </summary>
        ''' <param name="SourceQuestionGroups">The questiongroup list to process.</param>
        Public Overloads Shared Sub ApplyStandardFilteringToAllQuestions(ByVal SourceQuestionGroups As QuestionGroupList)

            For Each qg As QuestionGroup In SourceQuestionGroups
                ApplyStandardFilteringToAllQuestions(qg.Questions)
            Next

        End Sub

        ''' <summary>
        ''' Applies standard filtering to the entire window, using Question by Question (calling
        ''' ApplyStandardFiltering as specified in the ApplyStandardFiltering overload
        ''' procedures).
        ''' </summary>
        ''' <param name="SourceWindow">The window to process.</param>
        Public Overloads Shared Sub ApplyStandardFilteringToAllQuestions(ByVal SourceWindow As AWindow)

            ApplyStandardFilteringToAllQuestions(SourceWindow.QuestionGroups)

        End Sub

        ''' <summary>
        ''' Applies standard filtering to the entire window; if CheckSubUnits is true, applies to
        ''' all subunits recursively, using Question by Question (calling ApplyStandardFiltering
        ''' as specified in the ApplyStandardFiltering overload procedures).
        ''' </summary>
        ''' <param name="SourceWindow">The window to process.</param>
        Public Overloads Shared Sub ApplyStandardFilteringToAllQuestions(ByVal SourceWindow As AWindow, ByVal CheckSubUnits As Boolean)

            ApplyStandardFilteringToAllQuestions(SourceWindow.QuestionGroups)

            ' The parent window's questions are filtered before any sub unit.
            If CheckSubUnits Then
                For Each sw As AWindow In SourceWindow.SubUnits
                    ' This recurses depth first: the window's own questions first, then each sub
                    ' unit and its sub units.
                    ApplyStandardFilteringToAllQuestions(sw, CheckSubUnits)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Applies standard filtering to the entire GrilleApp, using Question by Question (calling
        ''' ApplyStandardFiltering as specified in the ApplyStandardFiltering overload
        ''' procedures).
        ''' </summary>
        ''' <param name="SourceGrilleApp">The gridApp to process.</param>
        Public Overloads Shared Sub ApplyStandardFilteringToAllQuestions(ByVal SourceGrilleApp As AGrilleApp)

            ApplyStandardFilteringToAllQuestions(SourceGrilleApp.Questions)

        End Sub

        ''' <summary>
        ''' Applies standard filtering to the entire wrapping, using Question by Question (calling
        ''' ApplyStandardFiltering as specified in the ApplyStandardFiltering overload
        ''' procedures).
        ''' </summary>
        ''' <param name="SourceWrapping">The wrapping to process.</param>
        Public Overloads Shared Sub ApplyStandardFilteringToAllQuestions(ByVal SourceWrapping As AVSAWrapping)

            ApplyStandardFilteringToAllQuestions(SourceWrapping.QuestionGroups)

        End Sub

        ''' <summary>
        ''' Applies standard filtering to the entire dimension list (calling ApplyStandardFiltering
        ''' as specified in the ApplyStandardFiltering overload procedures).
        ''' </summary>
        ''' <param name="SourceDimensions">The dimension list to process.</param>
        Public Overloads Shared Sub ApplyStandardFilteringToAllDimensions(ByVal SourceDimensions As DimensionList)

            For Each d As Dimension In SourceDimensions
                ApplyStandardFiltering(d)
            Next

        End Sub

        ''' <summary>
        ''' Applies standard filtering to the entire window (calling ApplyStandardFiltering
        ''' as specified in the ApplyStandardFiltering overload procedures).
        ''' </summary>
        ''' <param name="SourceWindow">The window to process.</param>
        Public Overloads Shared Sub ApplyStandardFilteringToAllDimensions(ByVal SourceWindow As AWindow)

            ApplyStandardFilteringToAllDimensions(SourceWindow.Dimensions)

        End Sub

        ''' <summary>
        ''' Applies standard filtering to the entire window; if CheckSubunits is true, also
        ''' Applies standard filtering to all subunits (calling ApplyStandardFiltering
        ''' as specified in the ApplyStandardFiltering overload procedures).
        ''' </summary>
        ''' <param name="SourceWindow">The window to process.</param>
        Public Overloads Shared Sub ApplyStandardFilteringToAllDimensions(ByVal SourceWindow As AWindow, ByVal CheckSubUnits As Boolean)

            ApplyStandardFilteringToAllDimensions(SourceWindow.Dimensions)

            If CheckSubUnits Then
                For Each sw As AWindow In SourceWindow.SubUnits
                    ' This recurses depth first: the window's own dimensions first, then each sub
                    ' unit and its sub units.
                    ApplyStandardFilteringToAllDimensions(sw, CheckSubUnits)
                Next
            End If

        End Sub

#End Region

        Public Overloads Shared Function SetDimensionValue(ByVal SourceDimension As Dimension, ByVal Value As Single) As Boolean

            ' The value is written with no range check, and the result is always True. Only the
            ' name-based overloads can return False.
            SourceDimension.Value = Value
            Return True

        End Function

        Public Overloads Shared Function SetDimensionValue(ByVal SourceWindow As AWindow, ByVal DimensionName As String, ByVal Value As Single) As Boolean

            ' Returns False when the window has no dimension of that name, and nothing is written.
            If DimensionExists(SourceWindow, DimensionName) Then
                Return SetDimensionValue(SourceWindow.Dimensions(DimensionName), Value)
            Else
                Return False
            End If

        End Function

        Public Overloads Shared Function SetDimensionValue(ByVal SourceWindowset As AWindowset, ByVal DimensionName As String, ByVal Value As Single) As Boolean

            ' Returns False when the windowset has no dimension of that name, and nothing is
            ' written.
            If DimensionExists(SourceWindowset, DimensionName) Then
                Return SetDimensionValue(SourceWindowset.Dimensions(DimensionName), Value)
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Sets the visibility of the specified question.
        ''' </summary>
        ''' <param name="SourceQuestion">The Question to set the visibility on.</param>
        ''' <param name="Visible">The value to set as the visibility (either visible or invisible).</param>
        Public Overloads Shared Sub SetVisibility(ByVal SourceQuestion As Question, ByVal Visible As Boolean)
            SourceQuestion.Visible = Visible
        End Sub

        ''' <summary>
        ''' Sets the visibility of the specified dimension.
        ''' </summary>
        ''' <param name="SourceDimension">The dimension to modify the visibility of.</param>
        ''' <param name="Visible">The value to set as the visibility (either visible or invisible).</param>
        Public Overloads Shared Sub SetVisibility(ByVal SourceDimension As Dimension, ByVal Visible As Boolean)
            SourceDimension.Visible = Visible
        End Sub

        ''' <summary>
        ''' Sets the visibility of the specified answer.
        ''' </summary>
        ''' <param name="SourceAnswer">The Answer to set the visibility on.</param>
        ''' <param name="Visible">The value to set as the visibility (either visible or invisible).</param>
        Public Overloads Shared Sub SetVisibility(ByVal SourceAnswer As Answer, ByVal Visible As Boolean)
            SourceAnswer.Visible = Visible
        End Sub

        ''' <summary>
        ''' Sets the visibility of the named dimension found in the SourceWindow, if it exists.
        ''' </summary>
        ''' <param name="SourceWindow">A Window object that has the specified Dimension.</param>
        ''' <param name="DimensionName">The name of the dimension to set the visibility on.</param>
        ''' <param name="Visible">The value to set as the visibility (either visible or invisible).</param>
        Public Overloads Shared Sub SetVisibility(ByVal SourceWindow As AWindow, ByVal DimensionName As String, ByVal Visible As Boolean)
            ' An unknown dimension name is ignored silently; this Sub has no return value to
            ' signal it.
            If DimensionExists(SourceWindow, DimensionName) Then
                SetVisibility(SourceWindow.Dimensions(DimensionName), Visible)
            End If
        End Sub

        ''' <summary>
        ''' Sets the visibility of the named question found in the SourceQuestionGroup, if it exists.
        ''' </summary>
        ''' <param name="SourceQuestionGroup">A QuestionGroup object that has the specified Question.</param>
        ''' <param name="QuestionName">The name of the question to set the visibility on.</param>
        ''' <param name="Visible">The value to set as the visibility (either visible or invisible).</param>
        Public Overloads Shared Sub SetVisibility(ByVal SourceQuestionGroup As QuestionGroup, ByVal QuestionName As String, ByVal Visible As Boolean)
            If QuestionExists(SourceQuestionGroup, QuestionName) Then
                SetVisibility(SourceQuestionGroup.Questions(QuestionName), Visible)
            End If
        End Sub

        ''' <summary>
        ''' Sets the visibility of the named answer found in the SourceQuestion, if it exists.
        ''' </summary>
        ''' <param name="SourceQuestion">A Question object that has the specified Answer to set the Visibility on.</param>
        ''' <param name="AnswerName">The name of the answer to set the Visibility on.</param>
        ''' <param name="Visible">The value to set as the visibility (either visible or invisible).</param>
        Public Overloads Shared Sub SetVisibility(ByVal SourceQuestion As Question, ByVal AnswerName As String, ByVal Visible As Boolean)
            ' An unknown answer name is ignored silently and changes nothing.
            If AnswerExists(SourceQuestion, AnswerName) Then
                SetVisibility(SourceQuestion.Answers(AnswerName), Visible)
            End If
        End Sub

        ''' <summary>
        ''' Sets the visibility of the named answer found in the SourceDimension, if it exists.
        ''' </summary>
        ''' <param name="SourceDimension">A Dimension object that has the specified Answer to set the Visibility on.</param>
        ''' <param name="AnswerName">The name of the answer to set the Visibility on.</param>
        ''' <param name="Visible">The value to set as the visibility (either visible or invisible).</param>
        Public Overloads Shared Sub SetVisibility(ByVal SourceDimension As Dimension, ByVal AnswerName As String, ByVal Visible As Boolean)
            If AnswerExists(SourceDimension, AnswerName) Then
                SetVisibility(SourceDimension.Answers(AnswerName), Visible)
            End If
        End Sub

        ''' <summary>
        ''' Sets the visibility of the named question found in the named question group of
        ''' the SourceWindow, if both exist.
        ''' </summary>
        ''' <param name="SourceWindow">The Window to find the QuestionGroup in.</param>
        ''' <param name="QuestionGroupName">The name of the QuestionGroup to find the Question in.</param>
        ''' <param name="QuestionName">The name of the question to set the visibility on.</param>
        ''' <param name="Visible">The value to set as the visibility (either visible or invisible).</param>
        Public Overloads Shared Sub SetVisibility(ByVal SourceWindow As AWindow, ByVal QuestionGroupName As String, ByVal QuestionName As String, ByVal Visible As Boolean)
            ' Both names must exist. A missing group or a missing question changes nothing and
            ' raises nothing.
            If QuestionGroupExists(SourceWindow, QuestionGroupName) Then
                SetVisibility(SourceWindow.QuestionGroups(QuestionGroupName), QuestionName, Visible)
            End If
        End Sub

        ''' <summary>
        ''' Sets the visibility of the named answer found in the named dimension of the
        ''' SourceWindowset, if the dimension exists.
        ''' </summary>
        ''' <param name="SourceWindowset">The windowset to find the Dimension in.</param>
        ''' <param name="DimensionName">The name of the Dimension to find the Answer in.</param>
        ''' <param name="AnswerName">The name of the Answer to set the visibility on.</param>
        ''' <param name="Visible">The value to set as the visibility (either visible or invisible).</param>
        Public Overloads Shared Sub SetVisibility(ByVal SourceWindowset As AWindowset, ByVal DimensionName As String, ByVal AnswerName As String, ByVal Visible As Boolean)
            ' Both the dimension and the answer must exist. A missing one changes nothing.
            If DimensionExists(SourceWindowset, DimensionName) Then
                SetVisibility(SourceWindowset.Dimensions(DimensionName), AnswerName, Visible)
            End If
        End Sub

    End Class
#End Region

#End Region

#End Region


End Class
