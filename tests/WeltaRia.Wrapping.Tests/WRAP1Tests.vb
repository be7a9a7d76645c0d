' Tests WRAP1 by giving it a RecordingLibrary, which logs each call's name and parameter array
' instead of running anything. The tests then check which library calls WRAP1 makes, in what order
' and with what arguments. The last test needs no library: it checks GetCurrentAnswer against
' question groups built by hand.
Imports WeltaRia
Imports Xunit

Public Class WRAP1Tests

    ''' <summary>Records each call the wrapping makes on the library the program hands in.</summary>
    Private Class RecordingLibrary
        Inherits AVSALibrary

        Public ReadOnly Calls As New List(Of String)
        Public ReadOnly Arguments As New List(Of Object())

        ''' <summary>
        ''' Returns Nothing, so any code that reads a result from the library gets nothing back.
        ''' </summary>
        Public Overrides Function RunFunction(ByVal FunctionName As String, ByVal ParamArray Parameters() As Object) As Object
            Calls.Add(FunctionName)
            Arguments.Add(Parameters)
            Return Nothing
        End Function

        Public Overrides Function RunPKLibraryClassFunction(ByVal LibraryID As Integer, ByVal ClassName As String, ByVal FunctionName As String, ByVal ParamArray Parameters() As Object) As Object
            ' Joins the library number, class and function into one entry, so a call shows up as,
            ' for example, "220 WindowDrawing.WrappingDrawMe".
            Calls.Add(LibraryID & " " & ClassName & "." & FunctionName)
            Arguments.Add(Parameters)
            Return Nothing
        End Function
    End Class

    <Fact>
    Public Sub DrawMeHandsTheWrappingToTheWindowDrawingClass()
        Dim library As New RecordingLibrary
        Dim wrap As New WRAP1 With {.LibraryObject = library}

        ' The configurator draws a mulled group's wrapping through the model's AVSAWrapping.
        CType(wrap, AVSAWrapping).DrawMe()

        Assert.Equal({"220 WindowDrawing.WrappingDrawMe"}, library.Calls)
        ' The wrapping passes itself as the first parameter, so the drawing class gets the object
        ' to draw.
        Assert.Same(wrap, library.Arguments(0)(0))
    End Sub

    <Fact>
    Public Sub QuestionChangeRunsTheBeforeHookThenTheAfterHook()
        Dim library As New RecordingLibrary
        Dim wrap As New WRAP1 With {.LibraryObject = library}
        Dim changed As New Question, original As New Question

        wrap.QuestionChangeLogic(changed, original)

        Assert.Equal({"BeforeWrappingQuestionChangeLogic", "AfterWrappingQuestionChangeLogic"}, library.Calls)
        Assert.Equal(New Object() {changed, original, wrap}, library.Arguments(0))
        ' Both hooks get the same array instance, not copies with equal contents.
        Assert.Same(library.Arguments(0), library.Arguments(1))
    End Sub

    <Fact>
    Public Sub NothingRunsWithoutALibraryObject()
        Dim wrap As New WRAP1

        ' This test has no asserts; it passes only if both calls return without throwing while
        ' LibraryObject is unset.
        wrap.DrawMe()
        wrap.QuestionChangeLogic(New Question, New Question)
    End Sub

    <Fact>
    Public Sub GetCurrentAnswerReadsTheQuestionsCurrentAnswer()
        Dim wrap As New WRAP1
        Dim group As New QuestionGroup With {.BackendName = "Casing-Jambs-Trim"}
        group.Questions.Add(New Question With {.BackendName = "Sill Nosing", .CurrentAnswer = New Answer With {.StringValue = "Bullnose"}})
        group.Questions.Add(New Question With {.BackendName = "Exterior Casing/Accessories"})
        wrap.QuestionGroups.Add(group)

        Assert.Equal("Bullnose", wrap.GetCurrentAnswer("Casing-Jambs-Trim", "Sill Nosing"))
        ' A question with no CurrentAnswer gives an empty string, and so does an unknown question
        ' or an unknown group.
        Assert.Equal("", wrap.GetCurrentAnswer("Casing-Jambs-Trim", "Exterior Casing/Accessories"))
        Assert.Equal("", wrap.GetCurrentAnswer("Casing-Jambs-Trim", "Brickmould"))
        Assert.Equal("", wrap.GetCurrentAnswer("Overall Dimensions", "Sill Nosing"))
    End Sub

End Class
