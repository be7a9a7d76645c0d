' Two private helpers decide whether a window is the component part picked by its unit answers and
' copy one unit answer into the matching question of other windows. The first reads two back-end
' answers from the window's "Unit" group and compares them with the window's short unit
' designation. The second reads the current value of the given question and writes it to the
' question with the same back-end name in the "Unit" group of every other window. That walk covers
' every window in every mull window group of the source window's parent window group.
Option Explicit On
Imports WeltaRia.Interface
Imports WeltaRia.WindowClassLibrary
Imports WeltaRia.CommonLibrary
Partial Public Class WindowQuestionFiltering_Service
    Inherits WeltaRia.VSAPKLibrary

    Private Function Copy1003_RunComponentPartFilteringForWindow(ByVal SourceWindow As Window) As Boolean

        ' ----------------------------------------------------------------------------------------------
        ' Purpose:		For Copy1003 questions, determines whether component part filtering applies
        '               to the window, based on its unit designation.
        ' ----------------------------------------------------------------------------------------------


        Dim MainUnitValue As Object
        Dim ComponentValue As Object
        Dim CombinedValue As String
        Dim bIsComponentPartWindow As Boolean

        ' A window that is not a component part always ends in False, even when both unit answers
        ' are set.
        bIsComponentPartWindow = CC_IsComponentPartsService(SourceWindow)


        MainUnitValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "For Which Mull Group", True)
        ComponentValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "For Which Unit", True)

        If bIsComponentPartWindow And MainUnitValue <> "" Then

            CombinedValue = CustomString("ReturnUnitDesignation_Short", Nothing, SourceWindow)

            ' A designation without a dot gives False. With main unit "2": an empty component
            ' accepts any designation beginning "2.", such as "2.1" or "2.10". A component of "1"
            ' accepts only exactly "2.1".
            If CombinedValue.Contains(".") Then
                If ComponentValue = "" Then
                    If CombinedValue.StartsWith(MainUnitValue & ".") Then
                        Return True
                    End If
                Else
                    If CombinedValue = MainUnitValue & "." & ComponentValue Then
                        Return True
                    End If
                End If
            End If

        End If

        ' This is also reached when the main unit answer is empty.
        Return False

    End Function

    Private Sub Copy1003_LockUnitComponentPartAnswers(ByVal SourceWindow As AWindow, ByRef oQuestion As Question)

        ' ---------------------------------------------------------------------------------------------------------------------
        ' Purpose: Updates answers in other component parts with supplied answer.
        ' ---------------------------------------------------------------------------------------------------------------------

        Dim strValue As String
        Dim mullWindowGroup As MullWindowGroups
        Dim window As Window
        Dim question As Question


        ' A missing question leaves every window unchanged.
        If oQuestion Is Nothing Then
            Exit Sub
        End If

        ' Obtain the answer chosen from the questions source window.
        strValue = ""
        ' Logical and List questions supply their back-end value and String questions their text.
        ' Numeric values are turned into a string. Any other type leaves the value empty, and that
        ' empty value is still copied to the other windows.
        Select Case oQuestion.QuestionType
            Case QuestionTypes.Logical, QuestionTypes.List
                strValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", oQuestion.BackendName, True)
            Case QuestionTypes.String
                strValue = oQuestion.CurrentStringValue
            Case QuestionTypes.Numeric
                strValue = oQuestion.CurrentFloatValue
        End Select


        ' Cycle through all windows.
        If SourceWindow.ParentWindowset.ParentWindowGroup.mullWindowGroups IsNot Nothing Then
            For Each mullWindowGroup In SourceWindow.ParentWindowset.ParentWindowGroup.mullWindowGroups

                ' Cycle through all mull windows.
                For Each window In mullWindowGroup.Windows

                    ' Ensure the question exists and the window is not the source window.
                    If window IsNot SourceWindow Then
                        ' Windows without a "Unit" group, or without a question of the same
                        ' back-end name, are skipped.
                        If window.QuestionGroups("Unit") IsNot Nothing Then
                            If window.QuestionGroups("Unit").Questions(oQuestion.BackendName) IsNot Nothing Then

                                ' Obtain the question.
                                question = window.QuestionGroups("Unit").Questions(oQuestion.BackendName)

                                ' Ensure that the window has the answer chosen for the source window.
                                If Not ((question.QuestionType = QuestionTypes.List Or question.QuestionType = QuestionTypes.Logical) And question.Answers(strValue) Is Nothing) Then

                                    ' Update the question.
                                    Select Case question.QuestionType
                                        ' List and Logical targets change only when they hold an
                                        ' answer keyed by the copied value. String and Numeric
                                        ' targets are always overwritten.
                                        Case QuestionTypes.List, QuestionTypes.Logical
                                            question.SetCurrentAnswer(strValue)
                                        Case QuestionTypes.String
                                            question.CurrentStringValue = strValue
                                        Case QuestionTypes.NoQuestionType
                                        Case QuestionTypes.Numeric
                                            ' The string made from the source's number is
                                            ' converted back to a number on assignment.
                                            question.CurrentFloatValue = strValue
                                    End Select

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        End If

    End Sub

End Class
