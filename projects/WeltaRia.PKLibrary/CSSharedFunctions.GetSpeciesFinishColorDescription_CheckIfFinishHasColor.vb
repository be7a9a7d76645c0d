' Two helpers classify a finish and read free text from a question group. The first returns False
' for a fixed set of primer, unfinished, copper and cladding finishes, lets the caller decide for
' an empty finish, and returns True otherwise. The second returns a question's current text, or ""
' when the group or question is missing, the question is hidden, or no value is set.
Option Explicit On

Imports ZALDETIA.Debug.PK
Imports WeltaRia.VSAPKRoot
Imports WeltaRia.VSAPUserRoot
Imports WeltaRia.DataAccess
Imports WeltaRia.VSAPDataAccess
Imports WeltaRia.OverrideInterface
Imports WeltaRia.VSAPOverrideInterface
Imports ZALDETIA.Interface.OverrideInterface
Imports WeltaRia.PKLibrary.Constants

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

    '-------------------------------------------------------------------------
    Private Shared Function GetSpeciesFinishColorDescription_CheckIfFinishHasColor(ByVal strFinish As String, _
                                                                                   ByVal bEmptyAsTrue As Boolean) As Boolean
        Select Case strFinish
            Case "Primed Latex", _
                 "Unfinished", _
                 "Solid Copper", _
                 "KP2 Primed", _
                 "Primed", _
                 "EPOXY PRIMER"
                Return False
            Case "Aluminum Cladding"
                Return False
            ' An empty finish returns bEmptyAsTrue: ("", True) falls through to True, while ("",
            ' False) returns False.
            Case ""
                If Not bEmptyAsTrue Then Return False
        End Select
        ' Any finish not listed above, such as "Stained", counts as having a color.
        Return True
    End Function

    '-------------------------------------------------------------------------
    Private Shared Function GetSpeciesFinishColorDescription_GetCustomFreeText(ByVal oQG As QuestionGroup, _
                                                                                ByVal strQuestionName As String) As String
        If Not oQG Is Nothing Then
            Dim oQuestion As Question = oQG.Questions(strQuestionName)
            If Not oQuestion Is Nothing Then
                ' A hidden question yields "" even when it holds a value.
                If oQuestion.Visible AndAlso Not oQuestion.CurrentStringValue Is Nothing Then
                    Return oQuestion.CurrentStringValue
                End If
            End If
        End If
        Return ""
    End Function

End Class
