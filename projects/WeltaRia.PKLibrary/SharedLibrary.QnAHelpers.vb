Imports WeltaRia.VSAProperties
Imports WeltaRia.Interface
Imports TormeVex
Imports ZALDETIA.ClassLibrary
Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.EDMLLibrary
Imports ZALDETIA.EDMLLibrary.RestfulDataAccess
Imports ZALDETIA.WindowClassLibrary
Imports ZALDETIA.WindowClassLibrary.AnalysisVariables
Imports ZALDETIA.WindowClassLibrary.WindowCriteria
Imports ZALDETIA.WindowClassLibrary.DimensionSort
Imports ZALDETIA.WindowClassLibrary.WindowSort
Imports ZALDETIA.WindowClassLibrary.ColumnAveraging
Imports ZALDETIA.WindowClassLibrary.DemoteTutorialVariables
Imports ZALDETIA.WindowClassLibrary.RuntimeVariables
Imports ZALDETIA.WindowClassLibrary.InitializationVariables
Imports ZALDETIA.WindowClassLibrary.CompVariables
Imports ZALDETIA.WindowClassLibrary.DiagnosticVariables
Imports ZALDETIA.WindowClassLibrary.ResultsVariables
Imports ZALDETIA.WindowClassLibrary.ExtrapolationVariables
Imports ZALDETIA.WindowClassLibrary.SensitivityVariables
Imports ZALDETIA.WindowClassLibrary.ACRuntimeVariables
Imports ZALDETIA.WindowClassLibrary.TrigDecVariables
Imports ZALDETIA.WindowClassLibrary.BaseVariables
Imports ZALDETIA.WindowClassLibrary.ScalingVariables
Imports ZALDETIA.WindowClassLibrary.LSRSubRunVariables
Imports ZALDETIA.WindowClassLibrary.ProRatingVariables
Imports ZALDETIA.WindowClassLibrary.ReadOnlyVariables
Imports ZALDETIA.WindowClassLibrary.AviationRestrictionVariables

Partial Public Class SharedLibrary
    Inherits VSAPKLibrary

    ''' <summary>
    ''' This class contains all of the QnA helper functions
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class QnAHelpers
        ''' <summary>
        ''' This subroutine copies the answers from the current window to another window.
        ''' </summary>
        ''' <param name="CopyFrom">Window you will copy from</param>
        ''' <param name="CopyTo">Window you will copy to</param>
        ''' <param name="lExceptions">List of exceptions not to copy</param>
        Public Shared Sub CopyQuestionAnswers(CopyFrom As AWindow, CopyTo As AWindow, lExceptions As List(Of String))
            ' Groups and questions are matched by BackendName on both sides. A group or question
            ' missing from CopyTo is skipped without logging. Questions that exist only in CopyTo
            ' are left untouched.
            For Each fromQuestionGroup As QuestionGroup In CopyFrom.QuestionGroups
                Dim toQuestionGroup As QuestionGroup = CopyTo.QuestionGroups(fromQuestionGroup.BackendName)
                If (toQuestionGroup IsNot Nothing) Then
                    For Each fromQuestion As Question In fromQuestionGroup.Questions
                        ' lExceptions holds question backend names and is checked in every group.
                        ' One entry therefore excludes that name wherever it appears. The list
                        ' must not be Nothing; pass an empty list to copy everything.
                        If Not lExceptions.Contains(fromQuestion.BackendName) Then
                            Dim toQuestion As Question = toQuestionGroup.Questions(fromQuestion.BackendName)
                            If (toQuestion IsNot Nothing) Then

                                ' The target's QuestionType decides what is copied. The source
                                ' value is read through the property that matches the target's
                                ' type. Types other than numeric, text and the two single-choice
                                ' kinds are not copied at all.
                                Select Case toQuestion.QuestionType
                                    Case QuestionTypes.Numeric
                                        toQuestion.CurrentFloatValue = fromQuestion.CurrentFloatValue
                                    Case QuestionTypes.Text
                                        toQuestion.CurrentStringValue = fromQuestion.CurrentStringValue
                                    Case QuestionTypes.SingleChoiceFromList, QuestionTypes.SingleChoiceWithMandatoryOther
                                        ' When the source question has no current answer, the
                                        ' target keeps its existing answer instead of being
                                        ' cleared.
                                        If (fromQuestion.CurrentAnswer IsNot Nothing) Then
                                            ' The answer is passed by backend name, not as an
                                            ' object. It is therefore resolved against the target
                                            ' question's own answer list. The source's AnsweredBy
                                            ' is carried across, so the copy keeps the original
                                            ' author rather than being marked as copied.
                                            toQuestion.SetCurrentAnswerByAnswerNameAndAnsweredBy(fromQuestion.CurrentAnswer.BackendName, fromQuestion.AnsweredBy)
                                        End If
                                End Select
                            End If
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' This function determines whether or not a particular answer exists in the model.
        ''' </summary>
        ''' <param name="SourceAnswer">The answer you want to check on existence in the model.</param>
        ''' <returns>True = Answer exists.
        ''' <para>False = Answer does not exist.</para></returns>
        Public Shared Function AnswerExists(SourceAnswer As Answer) As Boolean
            ' Existence here only means the reference is not Nothing. The overloads that take a
            ' name pass in the result of a collection lookup, so a lookup that yields Nothing
            ' reads as "does not exist".
            If Not (IsNothing(SourceAnswer)) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' This function determines whether or not a particular answer exists in a question's answer list.
        ''' </summary>
        ''' <param name="SourceQuestion">The question which the answer resides.</param>
        ''' <param name="AnswerName">The answer to check on existence in the model.</param>
        ''' <returns>True = Answer exists.
        ''' <para>False = Answer does not exist.</para></returns>
        Public Shared Function AnswerExists(SourceQuestion As Question, ByVal AnswerName As String) As Boolean
            ' Only the looked-up answer is tested. SourceQuestion itself must not be Nothing.
            Return AnswerExists(SourceQuestion.Answers(AnswerName))
        End Function

        ''' <summary>
        ''' This function determines whether or not a particular answer exists in a dimension's answer list.
        ''' </summary>
        ''' <param name="SourceDimension">The dimension which the answer resides.</param>
        ''' <param name="AnswerName">The answer to check on existence in the model.</param>
        ''' <returns>True = Answer exists.
        ''' <para>False = Answer does not exist.</para></returns>
        Public Shared Function AnswerExists(SourceDimension As Dimension, ByVal AnswerName As String) As Boolean
            ' Only the looked-up answer is tested. SourceDimension itself must not be Nothing.
            Return AnswerExists(SourceDimension.Answers(AnswerName))
        End Function

        ''' <summary>
        ''' This function determines whether or not a particular answer exists in a dimension's answer list.
        ''' <para>Note: This function does not lookup the answer using the answer name, but instead using the value of the answer.</para>
        ''' </summary>
        ''' <param name="SourceDimension">The dimension which the answer resides.</param>
        ''' <param name="AnswerValue">The answer value to check on existence in the model.</param>
        ''' <returns>True = Answer exists.
        ''' <para>False = Answer does not exist.</para></returns>
        Public Shared Function AnswerExists(SourceDimension As Dimension, ByVal AnswerValue As Single) As Boolean
            ' Values are compared with exact Single equality, and the first match ends the search.
            ' An answer stored as 2 matches AnswerValue 2.0 but not 1.9999. An empty answer list
            ' gives False.
            For Each tempAnswer As Answer In SourceDimension.Answers
                If (tempAnswer.FloatValue = AnswerValue) Then
                    Return True
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' This function determines whether or not a particular question exists in the model.
        ''' </summary>
        ''' <param name="SourceQuestion">The question you want to check on existence in the model.</param>
        ''' <returns>True = Question exists.
        ''' <para>False = Question does not exist.</para></returns>
        Public Shared Function QuestionExists(SourceQuestion As Question) As Boolean
            If Not (IsNothing(SourceQuestion)) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' This function determines whether or not a question exists in the model.
        ''' </summary>
        ''' <param name="SourceQuestionGroup">The question group to look for the question within.</param>
        ''' <param name="QuestionName">THe question to look for.</param>
        ''' <returns>True = Question exists.
        ''' <para>False = Question does not exist.</para></returns>
        Public Shared Function QuestionExists(SourceQuestionGroup As QuestionGroup, ByVal QuestionName As String) As Boolean

            ' Get the relevant question
            If Not (IsNothing(SourceQuestionGroup.Questions(QuestionName))) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' This function determines whether or not a question exists in the model.
        ''' </summary>
        ''' <param name="SourceWindow">The window to look for the question in.</param>
        ''' <param name="QuestionGroupName">THe question group to look for the question within.</param>
        ''' <param name="QuestionName">The question to check on existence in the model.</param>
        ''' <returns>True = Question exists.
        ''' <para>False = Question does not exist.</para></returns>
        Public Shared Function QuestionExists(SourceWindow As AWindow, ByVal QuestionGroupName As String, ByVal QuestionName As String) As Boolean

            ' Get the relevant question
            If Not (IsNothing(SourceWindow.QuestionGroups(QuestionGroupName))) Then
                ' The group is looked up again here rather than kept from the test above. A
                ' missing group returns False without logging, unlike IsQuestionVisible.
                Return QuestionExists(SourceWindow.QuestionGroups(QuestionGroupName), QuestionName)
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' This function determines whether or not a question exists in the model.
        ''' </summary>
        ''' <param name="SourceWrapping">The wrapping to look for the question in.</param>
        ''' <param name="QuestionGroupName">THe question group to look for the question within.</param>
        ''' <param name="QuestionName">The question to look for.</param>
        ''' <returns>True = Question exists.
        ''' <para>False = Question does not exist.</para></returns>
        Public Shared Function QuestionExists(SourceWrapping As VSAWrapping, ByVal QuestionGroupName As String, ByVal QuestionName As String) As Boolean

            ' Get the relevant question
            If Not (IsNothing(SourceWrapping.QuestionGroups(QuestionGroupName))) Then
                ' This mirrors the AWindow overload. A missing group returns False without a
                ' warning, and SourceWrapping must not be Nothing.
                Return QuestionExists(SourceWrapping.QuestionGroups(QuestionGroupName), QuestionName)
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' This function determines whether or not a question exists in the model.
        ''' </summary>
        ''' <param name="SourceGrilleApp">The grille app to look for the question in.</param>
        ''' <param name="QuestionName">The questionName to look for.</param>
        ''' <returns>True = Question exists.
        ''' <para>False = Question does not exist.</para></returns>
        Public Shared Function QuestionExists(SourceGrilleApp As AGrilleApp, ByVal QuestionName As String) As Boolean

            ' Get the relevant question
            If Not (IsNothing(SourceGrilleApp.Questions(QuestionName))) Then
                ' A grille app holds questions directly, so no question group name is involved.
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' This function determines whether or not a question exists in the model.
        ''' </summary>
        ''' <param name="SourceGrillePattern">The grille pattern to look for the question in.</param>
        ''' <param name="QuestionName">The questionName to look for.</param>
        ''' <returns>True = Question exists.
        ''' <para>False = Question does not exist.</para></returns>
        Public Shared Function QuestionExists(SourceGrillePattern As AGrillePattern, ByVal QuestionName As String) As Boolean

            ' Get the relevant question
            If Not (IsNothing(SourceGrillePattern.Questions(QuestionName))) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' This function determines whether or not a particular questionGroup exists in the model.
        ''' </summary>
        ''' <param name="SourceQuestionGroup">The questionGroup you want to check on existence in the model.</param>
        ''' <returns>True = questionGroup exists.
        ''' <para>False = questionGroup does not exist.</para></returns>
        Public Shared Function QuestionGroupExists(SourceQuestionGroup As QuestionGroup) As Boolean
            If Not (IsNothing(SourceQuestionGroup)) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' This function determines whether or not a particular questionGroup exists in the model.
        ''' </summary>
        ''' <param name="SourceWindow">The window to look for the questionGroup on.</param>
        ''' <param name="QuestionGroupName">The questionGroup to check on existence in the model.</param>
        ''' <returns>True = questionGroup exists.
        ''' <para>False = questionGroup does not exist.</para></returns>
        Public Shared Function QuestionGroupExists(SourceWindow As AWindow, QuestionGroupName As String) As Boolean
            ' SourceWindow must not be Nothing; only the group lookup result is tested.
            Return QuestionGroupExists(SourceWindow.QuestionGroups(QuestionGroupName))
        End Function

        ''' <summary>
        ''' This function determines whether or not a particular Dimension exists in the model.
        ''' </summary>
        ''' <param name="SourceDimension">The Dimension you want to check on existence in the model.</param>
        ''' <returns>True = Dimension exists.
        ''' <para>False = Dimension does not exist.</para></returns>
        Public Shared Function DimensionExists(SourceDimension As Dimension) As Boolean
            If Not (IsNothing(SourceDimension)) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' This function determines whether or not a particular Dimension exists in the model.
        ''' </summary>
        ''' <param name="SourceWindow">The window to look for the Dimension in.</param>
        ''' <param name="DimensionName">The Dimension to check on existence in the model.</param>
        ''' <returns>True = Dimension exists.
        ''' <para>False = Dimension does not exist.</para></returns>
        Public Shared Function DimensionExists(SourceWindow As AWindow, DimensionName As String) As Boolean
            ' SourceWindow must not be Nothing; only the dimension lookup result is tested.
            If (DimensionExists(SourceWindow.Dimensions(DimensionName))) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' This function determines whether or not a particular Dimension exists in the model.
        ''' </summary>
        ''' <param name="SourceWindowset">The windowset to look for the Dimension in.</param>
        ''' <param name="DimensionName">The Dimension to check on existence in the model.</param>
        ''' <returns>True = Dimension exists.
        ''' <para>False = Dimension does not exist.</para></returns>
        Public Shared Function DimensionExists(SourceWindowset As AWindowset, DimensionName As String) As Boolean
            If (DimensionExists(SourceWindowset.Dimensions(DimensionName))) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' This function determines whether or not a particular Dimension exists in the model.
        ''' </summary>
        ''' <param name="SourceWindowGroup">The window group to look for the Dimension in.</param>
        ''' <param name="DimensionName">The Dimension to check on existence in the model.</param>
        ''' <returns>True = Dimension exists.
        ''' <para>False = Dimension does not exist.</para></returns>
        Public Shared Function DimensionExists(SourceWindowGroup As AWindowGroup, DimensionName As String) As Boolean
            If (DimensionExists(SourceWindowGroup.Dimensions(DimensionName))) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' This function determines whether a particular question is visible at the model level (intended to be used when CurrentInputSurrogateKey is equal to zero).
        ''' </summary>
        ''' <param name="SourceQuestion">The question to check on visibility.</param>
        ''' <param name="IncludeCommonVisibility">True = Include CommonLogic in the consideration.</param>
        ''' <returns>True = Visible.
        ''' <para>False = Hidden.</para></returns>
        Public Shared Function IsQuestionVisible(SourceQuestion As Question, ByVal IncludeCommonVisibility As Boolean) As Boolean

            ' Starts as False, so a question that meets neither condition is reported hidden.
            Dim Visibility As Boolean = False

            If (IncludeCommonVisibility = True) Then
                ' With IncludeCommonVisibility, an Enabled CommonLogicValue counts as visible even
                ' when Visible is False. For example, Visible = False with CommonLogicValue =
                ' Enabled gives True with the flag and False without it. Or does not
                ' short-circuit, so both properties are read every time.
                If ((SourceQuestion.CommonLogicValue = CommonLogicValues.Enabled) Or (SourceQuestion.Visible = True)) Then
                    Visibility = True
                End If
            Else
                Visibility = SourceQuestion.Visible
            End If

            Return Visibility

        End Function

        ''' <summary>
        ''' This function determines whether a particular question is visible at the model level (intended to be used when CurrentInputSurrogateKey is equal to zero).
        ''' </summary>
        ''' <param name="SourceQuestionGroup">The question group which the question you wish to check visibility for resides in.</param>
        ''' <param name="QuestionName">The question you wish to check visibility for.</param>
        ''' <param name="IncludeCommonVisibility">True = Include CommonLogic in the consideration.</param>
        ''' <returns>True = Visible.
        ''' <para>False = Hidden.</para></returns>
        Public Shared Function IsQuestionVisible(SourceQuestionGroup As QuestionGroup, ByVal QuestionName As String, ByVal IncludeCommonVisibility As Boolean) As Boolean

            ' A missing question is logged as a warning and reported as hidden. The return value
            ' alone cannot tell "missing" from "hidden". SourceQuestionGroup must not be Nothing,
            ' because its Name is used in the message.
            If (QuestionExists(SourceQuestionGroup, QuestionName)) Then
                Return IsQuestionVisible(SourceQuestionGroup.Questions(QuestionName), IncludeCommonVisibility)
            Else
                StatusLogging.WriteSimpleLogMessage("<IsQuestionVisible>  Question """ & QuestionName & """ does not exist in """ & SourceQuestionGroup.Name & """", "", StatusErrorLevels.Warning)
                Return False
            End If

        End Function

        ''' <summary>
        ''' This function determines whether a particular question is visible at the model level (intended to be used when CurrentInputSurrogateKey is equal to zero).
        ''' </summary>
        ''' <param name="SourceWindow">The window which the question you wish to check visibility for resides in.</param>
        ''' <param name="QuestionGroupName">The question group which the question you wish to check visibility for resides in.</param>
        ''' <param name="QuestionName">The question you wish to check visibility for.</param>
        ''' <param name="IncludeCommonVisibility">True = Include CommonLogic in the consideration.</param>
        ''' <returns>True = Visible.
        ''' <para>False = Hidden.</para></returns>
        Public Shared Function IsQuestionVisible(SourceWindow As AWindow, ByVal QuestionGroupName As String, ByVal QuestionName As String, ByVal IncludeCommonVisibility As Boolean) As Boolean

            ' A missing group is logged and reported as hidden. The message names the group but
            ' not the window.
            If (QuestionGroupExists(SourceWindow, QuestionGroupName)) Then
                Return IsQuestionVisible(SourceWindow.QuestionGroups(QuestionGroupName), QuestionName, IncludeCommonVisibility)
            Else
                StatusLogging.WriteSimpleLogMessage("<IsQuestionVisible>  Question Group """ & QuestionGroupName & """ does not exist in window.", "", StatusErrorLevels.Warning)
                Return False
            End If

        End Function

        ''' <summary>
        ''' This function determines whether a particular dimension is visible at the model level (intended to be used when CurrentInputSurrogateKey is equal to zero).
        ''' </summary>
        ''' <param name="SourceDimension">The dimension to check on visibility.</param>
        ''' <param name="IncludeCommonVisibility">True = Include CommonLogic in the consideration.</param>
        ''' <returns>True = Visible.
        ''' <para>False = Hidden.</para></returns>
        Public Shared Function IsDimensionVisible(SourceDimension As Dimension, ByVal IncludeCommonVisibility As Boolean) As Boolean

            Dim Visibility As Boolean = False

            If (IncludeCommonVisibility = True) Then
                ' This uses the same rule as IsQuestionVisible: with the flag, Enabled common
                ' logic overrides Visible = False.
                If ((SourceDimension.CommonLogicValue = CommonLogicValues.Enabled) Or (SourceDimension.Visible = True)) Then
                    Visibility = True
                End If
            Else
                Visibility = SourceDimension.Visible
            End If

            Return Visibility

        End Function

        ''' <summary>
        ''' This function determines whether a particular dimension is visible at the model level (intended to be used when CurrentInputSurrogateKey is equal to zero).
        ''' </summary>
        ''' <param name="SourceWindow">The window which the dimension you wish to check visibility for resides in.</param>
        ''' <param name="DimensionName">The dimension you wish to check visibility for.</param>
        ''' <param name="IncludeCommonVisibility">True = Include CommonLogic in the consideration.</param>
        ''' <returns>True = Visible.
        ''' <para>False = Hidden.</para></returns>
        Public Shared Function IsDimensionVisible(SourceWindow As AWindow, ByVal DimensionName As String, ByVal IncludeCommonVisibility As Boolean) As Boolean

            ' A missing dimension is logged and reported as hidden, the same as a dimension that
            ' exists but is not visible.
            If (DimensionExists(SourceWindow, DimensionName)) Then
                Return IsDimensionVisible(SourceWindow.Dimensions(DimensionName), IncludeCommonVisibility)
            Else
                StatusLogging.WriteSimpleLogMessage("<IsDimensionVisible>  Dimension """ & DimensionName & """ does not exist in window.", "", StatusErrorLevels.Warning)
                Return False
            End If

        End Function

        ''' <summary>
        ''' This function returns the first visible answer in a answer list.
        ''' </summary>
        ''' <param name="SourceAnswerList"></param>
        ''' <param name="AnswerName"></param>
        ''' <param name="NameType"></param>
        ''' <returns></returns>
        Public Shared Function GetFirstVisibleAnswer(SourceAnswerList As AnswerList, ByVal AnswerName As String, ByVal NameType As NameTypes) As Answer
            ' Despite the name, this finds the first answer that is both visible and named
            ' AnswerName. It does not return the first visible answer overall. A hidden answer
            ' with the matching name is skipped and the search continues, so a later visible
            ' duplicate can be returned. Returns Nothing when nothing matches, or when NameType is
            ' neither DisplayName nor BackendName.
            For Each tempAnswer As Answer In SourceAnswerList
                If (tempAnswer.Visible = True) Then
                    Select Case NameType
                        Case NameTypes.DisplayName
                            If (tempAnswer.DisplayName = AnswerName) Then
                                Return tempAnswer
                            End If
                        Case NameTypes.BackendName
                            If (tempAnswer.BackendName = AnswerName) Then
                                Return tempAnswer
                            End If
                    End Select
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' This function returns the first visible answer in a dimension's answer list.
        ''' </summary>
        ''' <param name="SourceDimension"></param>
        ''' <param name="AnswerName"></param>
        ''' <param name="NameType"></param>
        ''' <returns></returns>
        Public Shared Function GetFirstVisibleAnswer(SourceDimension As Dimension, ByVal AnswerName As String, ByVal NameType As NameTypes) As Answer
            Return GetFirstVisibleAnswer(SourceDimension.Answers, AnswerName, NameType)
        End Function

        ''' <summary>
        ''' This function returns the first visible answer in a window's dimension's answer list.
        ''' </summary>
        ''' <param name="SourceWindow"></param>
        ''' <param name="DimensionName"></param>
        ''' <param name="AnswerName"></param>
        ''' <param name="NameType"></param>
        ''' <returns></returns>
        Public Shared Function GetFirstVisibleAnswer(SourceWindow As AWindow, ByVal DimensionName As String, ByVal AnswerName As String, ByVal NameType As NameTypes) As Answer
            ' A missing dimension returns Nothing without a warning, the same result as "no
            ' visible answer with that name".
            If DimensionExists(SourceWindow, DimensionName) Then
                Return GetFirstVisibleAnswer(SourceWindow.Dimensions(DimensionName), AnswerName, NameType)
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' This function returns an answer from a answer list.
        ''' </summary>
        ''' <param name="SourceAnswerList"></param>
        ''' <param name="AnswerName"></param>
        ''' <param name="NameType"></param>
        ''' <returns></returns>
        Public Shared Function GetAnswer(SourceAnswerList As AnswerList, ByVal AnswerName As String, ByVal NameType As NameTypes) As Answer
            ' Visibility is ignored here. The first answer in list order whose chosen name matches
            ' wins, so with duplicate display names the earlier one is returned. Any other
            ' NameType gives Nothing.
            For Each tempAnswer As Answer In SourceAnswerList
                Select Case NameType
                    Case NameTypes.DisplayName
                        If (tempAnswer.DisplayName = AnswerName) Then
                            Return tempAnswer
                        End If
                    Case NameTypes.BackendName
                        If (tempAnswer.BackendName = AnswerName) Then
                            Return tempAnswer
                        End If
                End Select
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' This function returns an answer from a dimension's answer list.
        ''' </summary>
        ''' <param name="SourceDimension"></param>
        ''' <param name="AnswerName"></param>
        ''' <param name="NameType"></param>
        ''' <returns></returns>
        Public Shared Function GetAnswer(SourceDimension As Dimension, ByVal AnswerName As String, ByVal NameType As NameTypes) As Answer
            Return GetAnswer(SourceDimension.Answers, AnswerName, NameType)
        End Function

        ''' <summary>
        ''' This function returns an answer from a window's dimension's answer list.
        ''' </summary>
        ''' <param name="SourceWindow"></param>
        ''' <param name="DimensionName"></param>
        ''' <param name="AnswerName"></param>
        ''' <param name="NameType"></param>
        ''' <returns></returns>
        Public Shared Function GetAnswer(SourceWindow As AWindow, ByVal DimensionName As String, ByVal AnswerName As String, ByVal NameType As NameTypes) As Answer
            ' A missing dimension returns Nothing without a warning, the same result as "no answer
            ' with that name".
            If DimensionExists(SourceWindow, DimensionName) Then
                Return GetAnswer(SourceWindow.Dimensions(DimensionName), AnswerName, NameType)
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' This function returns an answer from a answer list.
        ''' </summary>
        ''' <param name="SourceAnswerList"></param>
        ''' <param name="AnswerValue"></param>
        ''' <returns></returns>
        Public Shared Function GetAnswer(SourceAnswerList As AnswerList, ByVal AnswerValue As Single) As Answer
            For Each tempAnswer As Answer In SourceAnswerList
                ' This uses the same exact Single equality as AnswerExists by value. If two
                ' answers share a FloatValue, the earlier one in the list is returned.
                If (tempAnswer.FloatValue = AnswerValue) Then
                    Return tempAnswer
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' This function returns a particular answer from a dimension's answer list.
        '''<para>Note: This function accesses Dimension.Answers which will popuate the answer list if the dimension's answers have not yet been initialized.</para>
        ''' </summary>
        ''' <param name="SourceDimension"></param>
        ''' <param name="AnswerName"></param>
        ''' <param name="NameType"></param>
        ''' <returns></returns>
        Public Shared Function GetDimensionAnswer(SourceDimension As Dimension, ByVal AnswerName As String, ByVal NameType As NameTypes) As Answer
            ' This does the same lookup as GetAnswer with a Dimension. Reading Answers here may
            ' fill the list if it has not been filled yet.
            Return GetAnswer(SourceDimension.Answers, AnswerName, NameType)
        End Function

        ''' <summary>
        ''' This function returns a particular answer from a dimension's answer list.
        ''' <para>Note: This function accesses Dimension.Answers which will popuate the answer list if the dimension's answers have not yet been initialized.</para>
        ''' <para>Note: This function does not lookup the answer using the answer name, but instead using the value of the answer.</para>
        ''' </summary>
        ''' <param name="SourceDimension">The dimension which the answer resides.</param>
        ''' <param name="AnswerValue">The value of the answer to look up.</param>
        ''' <returns></returns>
        Public Shared Function GetDimensionAnswer(SourceDimension As Dimension, ByVal AnswerValue As Single) As Answer
            Return GetAnswer(SourceDimension.Answers, AnswerValue)
        End Function

        ''' <summary>
        ''' This function returns a particular answer from a dimension's answer list.
        ''' <para>Note: This function accesses Dimension.Answers which will popuate the answer list if the dimension's answers have not yet been initialized.</para>
        ''' <para>Note: This function does not lookup the answer using the answer name, but instead using the value of the answer.</para>
        ''' <para>Note: This function utilizes the DimensionExists function to verify that the dimension exists in the model before referencing the Dimensions collection of the window.</para>
        ''' </summary>
        ''' <param name="SourceWindow">The window which the dimension resides.</param>
        ''' <param name="DimensionName">The dimension which the answer resides.</param>
        ''' <param name="AnswerValue">The value of the answer to look up.</param>
        ''' <returns></returns>
        Public Shared Function GetDimensionAnswer(SourceWindow As AWindow, ByVal DimensionName As String, ByVal AnswerValue As Single) As Answer
            ' A missing dimension returns Nothing without a warning, so callers cannot tell it
            ' from a value that matches no answer.
            If DimensionExists(SourceWindow, DimensionName) Then
                Return GetDimensionAnswer(SourceWindow.Dimensions(DimensionName), AnswerValue)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' This function determines value of the answer assigned as the response for a given question (intended to be used when CurrentInputSurrogateKey is equal to zero).
        ''' </summary>
        ''' <param name="SourceQuestion">The question to check the assigned answer for.</param>
        ''' <param name="NameType">The name type (displayname or backendname).</param>
        ''' <returns>The name of the answer.</returns>
        ''' <remarks>You should use this function with moderation.  This function is intended to be used outside of the RunTime window (such as in an InitializationMacro.)</remarks>
        Public Shared Function GetCurrentAnswersName(SourceQuestion As Question, NameType As NameTypes) As String

            ' The empty string is returned when no answer is assigned, and also when NameType is
            ' neither DisplayName nor BackendName. The second case logs nothing.
            Dim answerName As String = ""

            ' SourceQuestion must not be Nothing. Its CurrentAnswer is read before any check, and
            ' its BackendName is used in the warning.
            If (AnswerExists(SourceQuestion.CurrentAnswer)) Then
                Select Case NameType
                    Case NameTypes.DisplayName
                        answerName = SourceQuestion.CurrentAnswer.DisplayName
                    Case NameTypes.BackendName
                        answerName = SourceQuestion.CurrentAnswer.BackendName
                End Select
            Else
                ' The warning always names the question by BackendName, whichever NameType was
                ' requested.
                StatusLogging.WriteSimpleLogMessage("<GetCurrentAnswersName>  No answer currently assigned for question """ + SourceQuestion.BackendName + """", "", StatusErrorLevels.Warning)
            End If

            Return answerName

        End Function

        ''' <summary>
        ''' This function determines the current value of the answer assigned for a given dimension (intended to be used when CurrentInputSurrogateKey is equal to zero).
        ''' </summary>
        ''' <param name="SourceDimension">The dimension to check on the assigned answer.</param>
        ''' <param name="NameType">The name type (displayname or backendname).</param>
        ''' <returns>The name of the answer.</returns>
        ''' <remarks>You should use this function with moderation.  This function is intended to be used outside of the RunTime window (such as in an InitializationMacro.)</remarks>
        Public Shared Function GetCurrentAnswersName(SourceDimension As Dimension, NameType As NameTypes) As String

            Dim answerName As String = ""

            If (AnswerExists(SourceDimension.CurrentAnswer)) Then
                Select Case NameType
                    Case NameTypes.DisplayName
                        answerName = SourceDimension.CurrentAnswer.DisplayName
                    Case NameTypes.BackendName
                        answerName = SourceDimension.CurrentAnswer.BackendName
                End Select
            Else
                StatusLogging.WriteSimpleLogMessage("<GetCurrentAnswersName>  No answer currently assigned for dimension """ + SourceDimension.BackendName + """", "", StatusErrorLevels.Warning)
            End If

            Return answerName

        End Function

        ''' <summary>
        ''' This function determines the current value of the answer assigned for a given question (intended to be used when CurrentInputSurrogateKey is equal to zero).
        ''' </summary>
        ''' <param name="SourceQuestionGroup">The question group which the question resides.</param>
        ''' <param name="QuestionName">The question to check the assigned answer for.</param>
        ''' <param name="NameType">The name type (displayname or backendname).</param>
        ''' <returns>The name of the answer.</returns>
        ''' <remarks>You should use this function with moderation.  This function is intended to be used outside of the RunTime window (such as in an InitializationMacro.)</remarks>
        Public Shared Function GetCurrentAnswersName(SourceQuestionGroup As QuestionGroup, ByVal QuestionName As String, ByVal NameType As NameTypes) As String

            ' Every GetCurrentAnswersName overload returns the empty string for a missing
            ' container as well as for an unanswered question. Only the logged warning tells which
            ' step failed.
            If (QuestionExists(SourceQuestionGroup, QuestionName)) Then
                Return GetCurrentAnswersName(SourceQuestionGroup.Questions(QuestionName), NameType)
            Else
                StatusLogging.WriteSimpleLogMessage("<GetCurrentAnswersName>  Question """ & QuestionName & """ does not exist in """ & SourceQuestionGroup.Name & """", "", StatusErrorLevels.Warning)
                Return ""
            End If

        End Function

        ''' <summary>
        ''' This function determines the current value of the answer assigned for a given question (intended to be used when CurrentInputSurrogateKey is equal to zero).
        ''' </summary>
        ''' <param name="SourceWindow">The window which the question resides.</param>
        ''' <param name="QuestionGroupName">The question group which the question resides.</param>
        ''' <param name="QuestionName">The question to check the assigned answer for.</param>
        ''' <param name="NameType">The name type (displayname or backendname).</param>
        ''' <returns>The name of the answer.</returns>
        ''' <remarks>You should use this function with moderation.  This function is intended to be used outside of the RunTime window (such as in an InitializationMacro.)</remarks>
        Public Shared Function GetCurrentAnswersName(SourceWindow As AWindow, ByVal QuestionGroupName As String, ByVal QuestionName As String, ByVal NameType As NameTypes) As String

            If (QuestionGroupExists(SourceWindow, QuestionGroupName)) Then
                Return GetCurrentAnswersName(SourceWindow.QuestionGroups(QuestionGroupName), QuestionName, NameType)
            Else
                StatusLogging.WriteSimpleLogMessage("<GetCurrentAnswersName>  Question Group """ & QuestionGroupName & """ does not exist in window.", "", StatusErrorLevels.Warning)
                Return ""
            End If

        End Function

        ''' <summary>
        ''' This function determines the current value of the answer assigned for a given dimension (intended to be used when CurrentInputSurrogateKey is equal to zero).
        ''' </summary>
        ''' <param name="SourceWindow">The window which the dimension resides.</param>
        ''' <param name="DimensionName">The dimension to check the assigned answer for.</param>
        ''' <param name="NameType">The name type (displayname or backendname).</param>
        ''' <returns>The name of the answer.</returns>
        ''' <remarks>You should use this function with moderation.  This function is intended to be used outside of the RunTime window (such as in an InitializationMacro.)</remarks>
        Public Shared Function GetCurrentAnswersName(SourceWindow As AWindow, ByVal DimensionName As String, ByVal NameType As NameTypes) As String

            ' With an AWindow, a single name string selects the dimension form of this function.
            ' Two strings select the question group and question form.
            If (DimensionExists(SourceWindow, DimensionName)) Then
                Return GetCurrentAnswersName(SourceWindow.Dimensions(DimensionName), NameType)
            Else
                StatusLogging.WriteSimpleLogMessage("<GetCurrentAnswersName>  Dimension """ & DimensionName & """ does not exist in window.", "", StatusErrorLevels.Warning)
                Return ""
            End If

        End Function

        ''' <summary>
        ''' This function determines the current value of the answer assigned for a given dimension (intended to be used when CurrentInputSurrogateKey is equal to zero).
        ''' </summary>
        ''' <param name="SourceWindowset">The windowset which the dimension resides.</param>
        ''' <param name="DimensionName">The dimension to check the assigned answer for.</param>
        ''' <param name="NameType">The name type (displayname or backendname).</param>
        ''' <returns>The name of the answer.</returns>
        ''' <remarks>You should use this function with moderation.  This function is intended to be used outside of the RunTime window (such as in an InitializationMacro.)</remarks>
        Public Shared Function GetCurrentAnswersName(SourceWindowset As AWindowset, ByVal DimensionName As String, ByVal NameType As NameTypes) As String

            If (DimensionExists(SourceWindowset, DimensionName)) Then
                Return GetCurrentAnswersName(SourceWindowset.Dimensions(DimensionName), NameType)
            Else
                StatusLogging.WriteSimpleLogMessage("<GetCurrentAnswersName>  Dimension """ & DimensionName & """ does not exist in windowset.", "", StatusErrorLevels.Warning)
                Return ""
            End If

        End Function

        ''' <summary>
        ''' This function determines the current value of the answer assigned for a given dimension (intended to be used when CurrentInputSurrogateKey is equal to zero).
        ''' </summary>
        ''' <param name="SourceWindowGroup">The window group which the dimension resides.</param>
        ''' <param name="DimensionName">The dimension to check the assigned answer for.</param>
        ''' <param name="NameType">The name type (displayname or backendname).</param>
        ''' <returns>The name of the answer.</returns>
        ''' <remarks>You should use this function with moderation.  This function is intended to be used outside of the RunTime window (such as in an InitializationMacro.)</remarks>
        Public Shared Function GetCurrentAnswersName(SourceWindowGroup As AWindowGroup, ByVal DimensionName As String, ByVal NameType As NameTypes) As String

            If (DimensionExists(SourceWindowGroup, DimensionName)) Then
                Return GetCurrentAnswersName(SourceWindowGroup.Dimensions(DimensionName), NameType)
            Else
                StatusLogging.WriteSimpleLogMessage("<GetCurrentAnswersName>  Dimension """ & DimensionName & """ does not exist in window group.", "", StatusErrorLevels.Warning)
                Return ""
            End If

        End Function

        ''' <summary>
        ''' This function determines the float value of a particular answer in the model.
        ''' </summary>
        ''' <param name="SourceAnswer">The answer to check the float value for.</param>
        ''' <returns>The float value of the answer if the answer exists.
        ''' <para>Negative one if the answer does not exist.</para></returns>
        ''' <remarks>You should use this function with moderation.  This function is intended to be used outside of the RunTime window (such as in an InitializationMacro.)</remarks>
        Public Shared Function GetAnswerFloatValue(SourceAnswer As Answer) As Single
            ' -1 is the "not found" result. An answer whose FloatValue is itself -1 returns the
            ' same number. Callers that must tell these apart should test with AnswerExists first.
            If (Not (IsNothing(SourceAnswer))) Then
                Return SourceAnswer.FloatValue
            Else
                Return -1
            End If
        End Function

        ''' <summary>
        ''' This function determines the float value of a particular answer in the model.
        ''' </summary>
        ''' <param name="SourceAnswerList">The answer list which contains the answer to check the float value for.</param>
        ''' <param name="AnswerName">The answer to check the float value for.</param>
        ''' <returns>The float value of the answer in the answer list if the answer exists.
        ''' <para>Negative one if the answer does not exist in the answer list.</para></returns>
        ''' <remarks>You should use this function with moderation.  This function is intended to be used outside of the RunTime window (such as in an InitializationMacro.)</remarks>
        Public Shared Function GetAnswerFloatValue(SourceAnswerList As AnswerList, AnswerName As String) As Single
            ' The answer is looked up by name through the list's indexer. A lookup that yields
            ' Nothing falls through to the overload above and gives -1.
            Return GetAnswerFloatValue(SourceAnswerList(AnswerName))
        End Function

        ''' <summary>
        ''' This function determines the float value of a particular answer in the model.
        ''' </summary>
        ''' <param name="SourceDimension">The dimension which contains the answer to check the float value for.</param>
        ''' <param name="AnswerName">The answer to check the float value for.</param>
        ''' <returns>The float value of the answer in the answer list if the answer exists.
        ''' <para>Negative one if the answer does not exist in the answer list.</para></returns>
        ''' <remarks>You should use this function with moderation.  This function is intended to be used outside of the RunTime window (such as in an InitializationMacro.)</remarks>
        Public Shared Function GetAnswerFloatValue(SourceDimension As Dimension, AnswerName As String) As Single
            ' SourceDimension must not be Nothing; a missing answer name gives -1.
            Return GetAnswerFloatValue(SourceDimension.Answers, AnswerName)
        End Function

        ''' <summary>
        ''' This function determines the float value of a particular answer in the model.
        ''' </summary>
        ''' <param name="SourceQuestion">The question which contains the answer to check the float value for.</param>
        ''' <param name="AnswerName">The answer to check the float value for.</param>
        ''' <returns>The float value of the answer in the answer list if the answer exists.
        ''' <para>Negative one if the answer does not exist in the answer list.</para></returns>
        ''' <remarks>You should use this function with moderation.  This function is intended to be used outside of the RunTime window (such as in an InitializationMacro.)</remarks>
        Public Shared Function GetAnswerFloatValue(SourceQuestion As Question, AnswerName As String) As Single
            ' SourceQuestion must not be Nothing; a missing answer name gives -1.
            Return GetAnswerFloatValue(SourceQuestion.Answers, AnswerName)
        End Function

        ''' <summary>
        ''' This function determines the float value of a particular answer in the model.
        ''' </summary>
        ''' <param name="SourceQuestionGroup">The question group which contains the question with the answer to check the float value for.</param>
        ''' <param name="QuestionName">The question to check the float value for.</param>
        ''' <param name="AnswerName">Then answer to check the float value fpr.</param>
        ''' <returns>The float value of the answer in the answer list if the answer exists.
        ''' <para>Negative one if the question does not exist in the question group or the answer does not exist in the question's answer list.</para></returns>
        ''' <remarks>You should use this function with moderation.  This function is intended to be used outside of the RunTime window (such as in an InitializationMacro.)</remarks>
        Public Shared Function GetAnswerFloatValue(SourceQuestionGroup As QuestionGroup, ByVal QuestionName As String, ByVal AnswerName As String) As Single

            ' No warning is logged on this path, unlike the GetCurrentAnswersName lookups.
            If (QuestionExists(SourceQuestionGroup, QuestionName)) Then
                Return GetAnswerFloatValue(SourceQuestionGroup.Questions(QuestionName), AnswerName)
            Else
                Return -1
            End If

        End Function

        ''' <summary>
        ''' This function determines the float value of a particular answer in the model.
        ''' </summary>
        ''' <param name="SourceWindow">The window which contains the dimension with the answer to check the float value for.</param>
        ''' <param name="DimensionName">The dimension to check the float value for.</param>
        ''' <param name="AnswerName">The answer to check the float value for.</param>
        ''' <returns>The float value of the answer in the answer list if the answer exists.
        ''' <para>Negative one if the dimension does not exist in the Dimensions collection of the window or the answer does not exist in the dimension's answer list.</para></returns>
        ''' <remarks>You should use this function with moderation.  This function is intended to be used outside of the RunTime window (such as in an InitializationMacro.)</remarks>
        Public Shared Function GetAnswerFloatValue(SourceWindow As AWindow, ByVal DimensionName As String, ByVal AnswerName As String) As Single

            ' Overloads on AWindow are told apart by argument count. Two strings mean dimension
            ' then answer; three strings mean question group, question, then answer.
            If (DimensionExists(SourceWindow, DimensionName)) Then
                Return GetAnswerFloatValue(SourceWindow.Dimensions(DimensionName), AnswerName)
            Else
                Return -1
            End If

        End Function

        ''' <summary>
        ''' This function determines the float value of a particular answer in the model.
        ''' </summary>
        ''' <param name="SourceWindow">The window which contains the question which contains the answer to check the float value for.</param>
        ''' <param name="QuestionGroupName">The questionGroup which contains the question to check the float value for.</param>
        ''' <param name="QuestionName">The question to check the float value for.</param>
        ''' <param name="AnswerName">The answer to check the float value for.</param>
        ''' <returns>The float value of the answer in the answer list if the answer exists.
        ''' <para>Negative one if the question does not exist in the questions collection of the questionGroup or the answer does not exist in the question's answer list.</para></returns>
        ''' <remarks>You should use this function with moderation.  This function is intended to be used outside of the RunTime window (such as in an InitializationMacro.)</remarks>
        Public Shared Function GetAnswerFloatValue(SourceWindow As AWindow, ByVal QuestionGroupName As String, ByVal QuestionName As String, ByVal AnswerName As String) As Single

            ' A missing question group, question or answer all give -1 here, and none of these
            ' paths logs a warning.
            If (QuestionGroupExists(SourceWindow, QuestionGroupName)) Then
                Return GetAnswerFloatValue(SourceWindow.QuestionGroups(QuestionGroupName), QuestionName, AnswerName)
            Else
                Return -1
            End If

        End Function


        ''' <summary>
        ''' Ensures a single-choice question holds a visible answer. Returns True when the current
        ''' answer was already visible, when a visible replacement was found, or for any other
        ''' question type. Returns False only for a single-choice question whose answer list has no
        ''' visible entry. SourceQuestion must not be Nothing.
        ''' </summary>
        Public Shared Function ValidateQuestion(SourceWindow As AWindow, SourceQuestion As Question) As Boolean
            Dim _returnValue As Boolean = False

            Select Case SourceQuestion.QuestionType
                Case QuestionTypes.SingleChoiceFromList, QuestionTypes.SingleChoiceWithMandatoryOther
                    Dim bIsValid As Boolean = True

                    'If we have never had an answer assigned, then we need to assign the first available answer.
                    If (IsNothing(SourceQuestion.CurrentAnswer)) Then
                        bIsValid = False
                    Else
                        'If we have had an answer assigned, then ensure that the answer is visible.  If not, assign the first available answer.
                        If (Not (SourceQuestion.CurrentAnswer.Visible)) Then
                            bIsValid = False
                        End If
                    End If

                    'If either of the above conditions was not met then we now know that no answer is currently assigned or the answer that had been previously assigned is no longer visible.  
                    'Now, assign the first visible answer as the current answer.
                    If (bIsValid = False) Then
                        ' CurrentAnswer is cleared before the search. If no answer is visible, the
                        ' question is left with Nothing rather than its old hidden answer, and the
                        ' function returns False.
                        SourceQuestion.CurrentAnswer = Nothing
                        For Each tempAnswer As Answer In SourceQuestion.Answers
                            If (tempAnswer.Visible = True) Then
                                ' One warning is logged for each replacement. It carries the
                                ' detailed report of the chosen answer, so the log shows which
                                ' answer was picked.
                                StatusLogging.WriteSimpleLogMessage("<ValidateQuestion>  Question """ & SourceQuestion.BackendName & """ was required to be validated.  Selected the first available answer.",
                                                                    StatusReportingHelpers.GenerateDetailedAnswerReport(tempAnswer),
                                                                    StatusErrorLevels.Warning)

                                ' Unlike ValidateAllQuestions, AnsweredBy is not changed. The
                                ' replacement keeps whatever AnsweredBy the question had before.
                                SourceQuestion.CurrentAnswer = tempAnswer
                                _returnValue = True
                                Exit For
                            End If
                        Next
                    Else
                        'If the validation returned true, then there is nothing for us to do here.
                        _returnValue = True
                    End If
                Case Else
                    'If this is not a SCFL | SCWMO question then there is no validation we can do.
                    _returnValue = True
            End Select

            Return _returnValue
        End Function
        ''' <summary>
        ''' This overload has the same body as the AWindow overload above. It follows the same
        ''' rules, including clearing CurrentAnswer first and returning False only when no visible
        ''' answer exists.
        ''' </summary>
        Public Shared Function ValidateQuestion(SourceWindowset As AWindowset, SourceQuestion As Question) As Boolean
            Dim _returnValue As Boolean = False

            Select Case SourceQuestion.QuestionType
                Case QuestionTypes.SingleChoiceFromList, QuestionTypes.SingleChoiceWithMandatoryOther
                    Dim bIsValid As Boolean = True

                    'If we have never had an answer assigned, then we need to assign the first available answer.
                    If (IsNothing(SourceQuestion.CurrentAnswer)) Then
                        bIsValid = False
                    Else
                        'If we have had an answer assigned, then ensure that the answer is visible.  If not, assign the first available answer.
                        If (Not (SourceQuestion.CurrentAnswer.Visible)) Then
                            bIsValid = False
                        End If
                    End If

                    'If either of the above conditions was not met then we now know that no answer is currently assigned or the answer that had been previously assigned is no longer visible.  
                    'Now, assign the first visible answer as the current answer.
                    If (bIsValid = False) Then
                        ' As above, clearing first means a failed search leaves the question with
                        ' no answer at all.
                        SourceQuestion.CurrentAnswer = Nothing
                        For Each tempAnswer As Answer In SourceQuestion.Answers
                            If (tempAnswer.Visible = True) Then
                                StatusLogging.WriteSimpleLogMessage("<ValidateQuestion>  Question """ & SourceQuestion.BackendName & """ was required to be validated.  Selected the first available answer.",
                                                                    StatusReportingHelpers.GenerateDetailedAnswerReport(tempAnswer),
                                                                    StatusErrorLevels.Warning)

                                SourceQuestion.CurrentAnswer = tempAnswer
                                _returnValue = True
                                Exit For
                            End If
                        Next
                    Else
                        'If the validation returned true, then there is nothing for us to do here.
                        _returnValue = True
                    End If
                Case Else
                    'If this is not a SCFL | SCWMO question then there is no validation we can do.
                    _returnValue = True
            End Select

            Return _returnValue
        End Function

        ''' <summary>
        ''' Walks QuestionList and gives each visible single-choice question a visible answer. The
        ''' result reports whether anything was changed. It is True once any question received a
        ''' replacement. It is False when every checked question already had a visible answer, when
        ''' no question qualified, or when QuestionList is empty. This is a different sense from
        ''' ValidateQuestion, where True means the question ends up valid.
        ''' </summary>
        Public Overloads Shared Function ValidateAllQuestions(SourceWindow As AWindow, QuestionList As QuestionList) As Boolean
            Dim _returnValue As Boolean = False

            For Each currentQuestion As Question In QuestionList
                ' Only questions that pass IsQuestionVisible with common logic included are
                ' checked. A question hidden here keeps whatever answer it has, even a hidden one
                ' or Nothing.
                If (IsQuestionVisible(currentQuestion, True)) Then
                    Select Case currentQuestion.QuestionType
                        Case QuestionTypes.SingleChoiceFromList, QuestionTypes.SingleChoiceWithMandatoryOther
                            Dim bIsValid As Boolean = True

                            'If we have never had an answer assigned, then we need to assign the first available answer.
                            If (IsNothing(currentQuestion.CurrentAnswer)) Then
                                bIsValid = False
                            Else
                                'If we have had an answer assigned, then ensure that the answer is visible.  If not, assign the first available answer.
                                If (Not (currentQuestion.CurrentAnswer.Visible)) Then
                                    bIsValid = False
                                End If
                            End If

                            'If either of the above conditions was not met then we now know that no answer is currently assigned or the answer that had been previously assigned is no longer visible.  
                            'Now, assign the first visible answer as the current answer.
                            If (bIsValid = False) Then
                                ' CurrentAnswer is not cleared before this search, unlike in
                                ' ValidateQuestion. When no answer in the list is visible, the
                                ' question keeps its previous answer (hidden or Nothing), and
                                ' _returnValue is not set for it.
                                For Each tempAnswer As Answer In currentQuestion.Answers
                                    If (tempAnswer.Visible = True) Then
                                        StatusLogging.WriteSimpleLogMessage("<ValidateAllQuestions>  Question """ & currentQuestion.BackendName & """ was required to be validated.  Selected the first available answer.",
                                                                        StatusReportingHelpers.GenerateDetailedAnswerReport(tempAnswer),
                                                                        StatusErrorLevels.Warning)

                                        currentQuestion.CurrentAnswer = tempAnswer
                                        ' The replacement is marked AnsweredBy.System.
                                        ' ValidateQuestion leaves AnsweredBy untouched, so the two
                                        ' routines leave different traces on the same question.
                                        currentQuestion.AnsweredBy = AnsweredBy.System
                                        ' Once set, _returnValue stays True for the rest of the
                                        ' loop. A later question that needs no change does not
                                        ' reset it.
                                        _returnValue = True
                                        Exit For
                                    End If
                                Next
                            End If
                    End Select
                End If
            Next

            Return _returnValue
        End Function
        ''' <summary>
        ''' This overload has the same body as the AWindow overload above. It has the same rules:
        ''' only visible single-choice questions are checked, True means at least one answer was
        ''' replaced, and nothing is cleared when no visible answer exists. Changes to one overload
        ''' need to be mirrored in the other.
        ''' </summary>
        Public Overloads Shared Function ValidateAllQuestions(SourceWrapping As AVSAWrapping, QuestionList As QuestionList) As Boolean
            Dim _returnValue As Boolean = False

            For Each currentQuestion As Question In QuestionList
                If (IsQuestionVisible(currentQuestion, True)) Then
                    Select Case currentQuestion.QuestionType
                        Case QuestionTypes.SingleChoiceFromList, QuestionTypes.SingleChoiceWithMandatoryOther
                            Dim bIsValid As Boolean = True

                            'If we have never had an answer assigned, then we need to assign the first available answer.
                            If (IsNothing(currentQuestion.CurrentAnswer)) Then
                                bIsValid = False
                            Else
                                'If we have had an answer assigned, then ensure that the answer is visible.  If not, assign the first available answer.
                                If (Not (currentQuestion.CurrentAnswer.Visible)) Then
                                    bIsValid = False
                                End If
                            End If

                            'If either of the above conditions was not met then we now know that no answer is currently assigned or the answer that had been previously assigned is no longer visible.  
                            'Now, assign the first visible answer as the current answer.
                            If (bIsValid = False) Then
                                ' The answer list is searched in its own order, so "first
                                ' available" depends on that order. The first visible entry is
                                ' taken even if a later one would match the old answer's meaning.
                                For Each tempAnswer As Answer In currentQuestion.Answers
                                    If (tempAnswer.Visible = True) Then
                                        StatusLogging.WriteSimpleLogMessage("<ValidateAllQuestions>  Question """ & currentQuestion.BackendName & """ was required to be validated.  Selected the first available answer.",
                                                                        StatusReportingHelpers.GenerateDetailedAnswerReport(tempAnswer),
                                                                        StatusErrorLevels.Warning)

                                        currentQuestion.CurrentAnswer = tempAnswer
                                        currentQuestion.AnsweredBy = AnsweredBy.System
                                        _returnValue = True
                                        Exit For
                                    End If
                                Next
                            End If
                    End Select
                End If
            Next

            Return _returnValue
        End Function

    End Class 'QnAHelpers

End Class 'SharedLibrary
