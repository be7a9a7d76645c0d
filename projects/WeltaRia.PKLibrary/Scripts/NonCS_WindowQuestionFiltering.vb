' The generic question filtering base of the PK library's generated question filtering scripts (GeneratedScript_WindowQuestionFiltering), which no
' part holds: the hooks the configurator calls, each overridden by the generated script or the PK's
' own class. 
Partial Public MustInherit Class NonCS_WindowQuestionFiltering
    Inherits VSAPKLibrary

    ''' <summary>The window a custom question filter condition is evaluated for.</summary>
    Public Class CustomWindowQuestionFilterConditionParam
        Public Sub New(ByVal SourceWindow As AWindow)
            Me.Window = SourceWindow
        End Sub
        Public Property Window As AWindow
    End Class

    ''' <summary>The window a custom question filter action runs on.</summary>
    Public Class CustomWindowQuestionFilterActionParam
        Public Sub New(ByVal SourceWindow As AWindow)
            Me.Window = SourceWindow
        End Sub
        Public Property Window As AWindow
    End Class

    ''' <summary>The window whose grille a custom filter condition is evaluated for.</summary>
    Public Class CustomGrilleFilterConditionParam
        Public Sub New(ByVal SourceWindow As AWindow)
            Me.Window = SourceWindow
        End Sub
        Public Property Window As AWindow
    End Class

    ''' <summary>The grille application a custom question filter condition is evaluated for.</summary>
    Public Class CustomGrilleAppQuestionFilterConditionParam
        Public Property GrilleApp As AGrilleApp
    End Class

    ''' <summary>The wrapping a custom question filter condition is evaluated for.</summary>
    Public Class CustomWrappingQuestionFilterConditionParam
        Public Property Wrapping As AVSAWrapping
    End Class

    ''' <summary>The wrapping a custom question filter action runs on.</summary>
    Public Class CustomWrappingQuestionFilterActionParam
    End Class

    Public Overridable Function WindowQuestionSetting(ByVal SourceWindow As AWindow) As Boolean
        Return True
    End Function
    Public Overridable Function GrilleAppQuestionSetting(ByVal SourceGA As AGrilleApp) As Boolean
        Return True
    End Function
    Public Overridable Function WrappingQuestionSetting(ByVal SourceWrap As AVSAWrapping) As Boolean
        Return True
    End Function
    Public Overridable Sub GrilleAppAndPatternFiltering(ByVal SourceWindow As AWindow)
    End Sub
    Public Overridable Sub GrilleAppQuestionFiltering(ByVal SourceGA As AGrilleApp)
    End Sub
    Public Overridable Sub WindowQuestionFiltering(ByVal SourceWindow As AWindow)
    End Sub
    Public Overridable Sub WrappingQuestionFiltering(ByVal SourceWrap As AVSAWrapping)
    End Sub
    ''' <summary>Evaluates a custom condition of the question filtering rules; a condition the PK does not handle is not met.</summary>
    Protected Overridable Function CustomCondition(ByVal FunctionName As String, ByVal Params As CustomWindowQuestionFilterConditionParam) As Boolean
        Return False
    End Function

    Protected Overridable Function CustomCondition(ByVal FunctionName As String, ByVal Params As CustomGrilleFilterConditionParam) As Boolean
        Return False
    End Function

    Protected Overridable Function CustomCondition(ByVal FunctionName As String, ByVal Params As CustomGrilleAppQuestionFilterConditionParam) As Boolean
        Return False
    End Function

    Protected Overridable Function CustomCondition(ByVal FunctionName As String, ByVal Params As CustomWrappingQuestionFilterConditionParam) As Boolean
        Return False
    End Function

    ''' <summary>Runs a custom action of the question filtering rules; the PK's class runs those it handles.</summary>
    Protected Overridable Sub CustomAction(ByVal FunctionName As String, ByVal Params As CustomWindowQuestionFilterActionParam)
    End Sub

    Protected Overridable Sub CustomAction(ByVal FunctionName As String, ByVal Params As CustomWrappingQuestionFilterActionParam)
    End Sub

End Class
