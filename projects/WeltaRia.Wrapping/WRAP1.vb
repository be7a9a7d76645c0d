' Hands drawing and question-change handling for this VSAWrapping item to LibraryObject when one
' is set, and reads a question's current answer as text.
Imports ZALDETIA.ContentStore
Imports ZALDETIA.ContentStore.Interface
Imports ZALDETIA.Framework
Imports ZALDETIA.Framework.Validation
Public Class WRAP1
    Inherits VSAWrapping

    ''' <summary>
    ''' Holds a distance with its display text, start and end points, box size and layer name.
    ''' </summary>
    Structure DrawDimension
        Dim Distance As Single
        Dim Display As String
        Dim StartX As Single
        Dim StartY As Single
        Dim EndX As Single
        Dim EndY As Single
        Dim BoxWidth As Single
        Dim BoxHeight As Single
        Dim DimensionLayer As String
    End Structure


    Public Overrides Sub DrawMe()
        If Not LibraryObject Is Nothing Then
            ' When no library object is set, nothing is drawn.
            LibraryObject.RunPKLibraryClassFunction(220, "WindowDrawing", "WrappingDrawMe", Me)
        End If

    End Sub
    Private Function RoundToFraction(ByVal Value As Single, ByVal Tolerance As Single) As Single
        ' Rounds to the nearest multiple of Tolerance. For example, 2.3 with 0.5 gives 4.6, which
        ' CLng rounds to 5, so the result is 2.5.
        Return CLng(Value / Tolerance) * Tolerance
    End Function
    Public Overrides Sub QuestionChangeLogic(ByVal changedquestion As Question, ByVal origquestion As Question)
        If Not IsNothing(LibraryObject) Then
            Dim args() As Object = {changedquestion, origquestion, Me}
            ' Both hooks run in order on the same args array.
            LibraryObject.RunFunction("BeforeWrappingQuestionChangeLogic", args)
            LibraryObject.RunFunction("AfterWrappingQuestionChangeLogic", args)
        End If

    End Sub

    Public Function GetCurrentAnswer(ByVal GroupName As String, ByVal QuestionName As String) As String
        ' A missing group, question or answer gives an empty string.
        If Not IsNothing(Me.QuestionGroups.Item(GroupName)) AndAlso Not IsNothing(Me.QuestionGroups.Item(GroupName).Questions.Item(QuestionName)) AndAlso Not IsNothing(Me.QuestionGroups.Item(GroupName).Questions.Item(QuestionName).CurrentAnswer) Then
            Return Me.QuestionGroups.Item(GroupName).Questions.Item(QuestionName).CurrentAnswer.StringValue
        End If
        Return ""
    End Function

End Class
