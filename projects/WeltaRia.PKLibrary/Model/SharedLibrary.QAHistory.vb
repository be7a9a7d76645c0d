' The shared library's members its callers use and no project holds: the QA script history the
' generated question rules write, the nomenclature brand check, safe name and value setting, and
' the validation of a current answer shared by the rules.
Partial Public Class SharedLibrary

    ''' <summary>What a question rule did to a question or answer.</summary>
    Public Enum QAHistoryActions
        Changed
        MakeVisible
        MakeInVisible
        Hide
        ModifyQuestionAnswer
        ' The entries the editor's script generator writes into a PK's rules.
        Show
        InitialSet
        SetDefaultAnswer
    End Enum

    ''' <summary>
    ''' Records in the status log what a rule did to a question of a group (and which answer), for
    ''' the user who may view the QA script history.
    ''' </summary>
    Public Shared Sub AddQAScriptHistory(ByVal RuleID As Object, ByVal GroupName As String, ByVal QuestionName As String, ByVal AnswerName As String, ByVal Action As QAHistoryActions, ByVal AnswerIdentifier As String, ByVal HistoryOwner As Object)
        StatusLogging.WriteSimpleLogMessage(String.Format("<QAScriptHistory> Rule {0}: {1} / {2} / {3}: {4} {5}", RuleID, GroupName, QuestionName, AnswerName, Action, AnswerIdentifier))
    End Sub

    ''' <summary>True when the library's brand names its products by nomenclature: its settings name the nomenclature brand question.</summary>
    Public Shared Function IsNomenclatureBrand(ByVal SourceLibrary As AVSAObject) As Boolean
        If SourceLibrary Is Nothing OrElse SourceLibrary.ParadigmPlusAppConfig Is Nothing Then Return False
        Return Not String.IsNullOrEmpty(SourceLibrary.ParadigmPlusAppConfig.NomenclatureBrandQuestionName)
    End Function

    ''' <summary>Sets the value of the pair of that name, adding the pair when the list has none.</summary>
    Public Shared Sub SetNameValueSafe(ByVal SourceList As TormeVex.NameValue.clsNameValueList, ByVal Name As String, ByVal Value As String)
        If SourceList Is Nothing Then Return
        For Each oPair As TormeVex.NameValue.clsNameValue In SourceList
            If oPair.Name = Name Then
                oPair.Value = Value
                Return
            End If
        Next
        SourceList.Add(New TormeVex.NameValue.clsNameValue(Name, Value))
    End Sub

    Partial Public Class MathHelpers
        Public Const SIXTY_FOURTH As Double = 0.015625
    End Class

    Partial Public Class QnAHelpers

        ''' <summary>
        ''' Keeps the question's current answer when it is still shown, else selects the first shown
        ''' answer; a nomenclature brand leaves an answer the user typed alone.
        ''' </summary>
        Public Shared Sub ValidateCurrentAnswerShared(ByVal SourceQuestion As Question, ByVal IsNomenclatureBrand As Boolean)
            If SourceQuestion Is Nothing Then Return
            If IsNomenclatureBrand AndAlso SourceQuestion.CurrentAnswer Is Nothing AndAlso Not String.IsNullOrEmpty(SourceQuestion.CurrentStringValue) Then Return
            SourceQuestion.ValidateCurrentAnswer()
        End Sub

        ''' <summary>The standard filtering of a question asked on SourceWindow (or on no window): it reads the question alone.</summary>
        Public Overloads Shared Sub ApplyStandardFiltering(ByVal SourceQuestion As Question, ByVal SourceWindow As AWindow)
            ApplyStandardFiltering(SourceQuestion)
        End Sub

        ''' <summary>The standard filtering of a dimension asked on SourceWindow (or on no window): it reads the dimension alone.</summary>
        Public Overloads Shared Sub ApplyStandardFiltering(ByVal SourceDimension As Dimension, ByVal SourceWindow As AWindow)
            ApplyStandardFiltering(SourceDimension)
        End Sub

        ''' <summary>True when the size dimension holds a custom size: no call size answer matches its value.</summary>
        Public Shared Function CustomCallSize(ByVal SourceWindow As AWindow, ByVal SizeDimension As Dimension) As Boolean
            If SizeDimension Is Nothing Then Return True
            Return SizeDimension.CurrentAnswer Is Nothing
        End Function

    End Class

End Class
