' Private shared helpers that rename questions and answers and look up a question by name in a
' window, wrapping, grille app or glass. Each setter does nothing when its target is Nothing or
' the new text is empty. Each finder returns Nothing when the container is Nothing or a lookup
' yields Nothing.
Option Strict Off
Option Explicit On

Imports WeltaRia

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary


    Private Shared Sub ChangeQuestionDisplayName(ByRef oQuestion As Question, ByVal strNewDisplayName As String)
        ' In Visual Basic, a Nothing string compares equal to "", so a Nothing name is skipped as
        ' well as an empty one.
        If Not oQuestion Is Nothing AndAlso strNewDisplayName <> "" Then
            ' DisplayName is assigned only when the text actually differs.
            If Not oQuestion.DisplayName = strNewDisplayName Then
                oQuestion.DisplayName = strNewDisplayName
            End If
        End If
    End Sub
    Private Shared Sub AppendQuestionDisplayName(ByRef oQuestion As Question, ByVal strAppendDisplayName As String)
        If Not oQuestion Is Nothing AndAlso strAppendDisplayName IsNot Nothing AndAlso strAppendDisplayName <> "" Then
            ' The Contains test keeps repeated calls from stacking suffixes: "Width" with "mm"
            ' becomes "Width mm", and a second call leaves it unchanged. Any substring match also
            ' blocks the append, so appending "m" to "Width mm" does nothing.
            If Not oQuestion.DisplayName.Contains(strAppendDisplayName) Then
                oQuestion.DisplayName += " " & strAppendDisplayName
            End If
        End If
    End Sub
    Private Shared Sub ChangeAnswerDisplayName(ByRef oAnswer As Answer, ByVal strNewDisplayName As String)
        If Not oAnswer Is Nothing AndAlso strNewDisplayName <> "" Then
            If Not oAnswer.DisplayName = strNewDisplayName Then
                oAnswer.DisplayName = strNewDisplayName
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lookup goes from the window's question group to the question inside it; strQuestion is
    ''' passed ByRef but never reassigned.
    ''' </summary>
    Private Shared Function FindQuestion(ByVal oWindow As AWindow, ByVal strQuestionGroup As String, ByRef strQuestion As String) As Question
        If oWindow IsNot Nothing Then
            Dim oQG As QuestionGroup = oWindow.QuestionGroups.Item(strQuestionGroup)
            If oQG IsNot Nothing Then
                Dim oQ As Question = oQG.Questions.Item(strQuestion)
                If oQ IsNot Nothing Then Return oQ
            End If
        End If
        ' This line is reached when the window, the group or the question is missing.
        Return Nothing
    End Function

    Private Shared Function FindQuestion(ByVal oWrapping As AVSAWrapping, ByVal strQuestionGroup As String, ByRef strQuestion As String) As Question
        If oWrapping IsNot Nothing Then
            Dim oQG As QuestionGroup = oWrapping.QuestionGroups.Item(strQuestionGroup)
            If oQG IsNot Nothing Then
                Dim oQ As Question = oQG.Questions.Item(strQuestion)
                If oQ IsNot Nothing Then Return oQ
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Grille apps and glasses hold questions directly, so these overloads skip the group step.
    ''' </summary>
    Private Shared Function FindQuestion(ByVal oGA As AGrilleApp, ByRef strQuestion As String) As Question
        If oGA IsNot Nothing Then
            Dim oQ As Question = oGA.Questions.Item(strQuestion)
            If oQ IsNot Nothing Then Return oQ
        End If
        Return Nothing
    End Function
    Private Shared Function FindQuestion(ByVal oGlass As Glass, ByRef strQuestion As String) As Question
        If oGlass IsNot Nothing Then
            Dim oQ As Question = oGlass.Questions.Item(strQuestion)
            If oQ IsNot Nothing Then Return oQ
        End If
        Return Nothing
    End Function

End Class
