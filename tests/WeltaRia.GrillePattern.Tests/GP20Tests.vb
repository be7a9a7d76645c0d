Imports System.IO
Imports WeltaRia
Imports Xunit

Public Class GP20Tests

    ''' <summary>The build's output folder (bin/ at the repository root), as an installed client folder.</summary>
    Private Shared ReadOnly BuildOutput As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "bin"))

    ''' <summary>The class factory over the client folder: unversioned PK DLLs, VB.NET compiled, no cache.</summary>
    Private Shared Function NewFactory() As TelvoTia
        Dim factory As New TelvoTia
        factory.Initialize(False, Nothing, BuildOutput, "Company", BuildOutput, Nothing, CompiledPKDLLTypes.VBNET, Nothing, Nothing,
                           -1, False, False, String.Empty, False, False, PKCacheLogLevels.None, False)
        Return factory
    End Function

    Private Shared Function NewQuestion(name As String, type As QuestionTypes, ParamArray answers() As String) As Question
        Dim question As New Question With {.BackendName = name, .QuestionType = type}
        For Each answer In answers
            question.Answers.Add(New Answer With {.BackendName = answer})
        Next
        Return question
    End Function

    ''' <summary>Special grid pattern 20, loaded through the class factory and set up over two panes.</summary>
    Private Shared Function InitializedPattern() As AGrillePattern
        Dim pattern = CType(NewFactory().GetObject("grillepattern", "20", "", 0), AGrillePattern)
        pattern.Questions.Add(NewQuestion("Number of A Lites", QuestionTypes.Integer))
        pattern.Questions.Add(NewQuestion("Special Grid Pattern Approval", QuestionTypes.YesNo, "Yes", "No"))
        pattern.glass.Add(New Glass)
        pattern.glass.Add(New Glass)
        pattern.Initialize()
        Return pattern
    End Function

    <Fact>
    Public Sub GivesEachPaneItsOwnQuestionsWithTheApprovalUnanswered()
        Dim pattern = InitializedPattern()

        Assert.Equal("WeltaRia.GrillePattern.GP20", pattern.GetType().FullName)
        Dim first = pattern.glass(0).Questions("Number of A Lites")
        Assert.NotSame(first, pattern.glass(1).Questions("Number of A Lites"))
        Assert.True(first.Visible)
        Assert.Equal("No", pattern.glass(1).Questions("Special Grid Pattern Approval").CurrentAnswerBackendName)
        ' The pattern's own copies are hidden; the panes show theirs.
        Assert.False(pattern.Questions("Number of A Lites").Visible)
        ' The factory looks for GP<n>.dll in the client folder's gp folder.
        Dim missing = Assert.ThrowsAny(Of Exception)(Function() NewFactory().GetObject("grillepattern", "9999", "", 0))
        Assert.Contains("\gp\", missing.Message)
    End Sub

    <Fact>
    Public Sub KeepsLiteCountsWholeAndCopiesTheFirstPanesCountToTheOthers()
        Dim pattern = InitializedPattern()
        Dim first = pattern.glass(0).Questions("Number of A Lites")
        Dim previous As New Question With {.BackendName = first.BackendName, .QuestionType = QuestionTypes.Integer, .CurrentFloatValue = 3}

        first.CurrentFloatValue = 2.6F
        pattern.QuestionChangeLogic(first, previous)
        Assert.Equal(3.0F, first.CurrentFloatValue)
        Assert.Equal(3.0F, pattern.glass(1).Questions("Number of A Lites").CurrentFloatValue)

        ' A negative count is refused: the previous count comes back, or none when that was negative too.
        first.CurrentFloatValue = -2
        pattern.QuestionChangeLogic(first, previous)
        Assert.Equal(3.0F, first.CurrentFloatValue)
        previous.CurrentFloatValue = -1
        first.CurrentFloatValue = -2
        pattern.QuestionChangeLogic(first, previous)
        Assert.Equal(0.0F, first.CurrentFloatValue)

        ' A change on a later pane stays on that pane.
        Dim second = pattern.glass(1).Questions("Number of A Lites")
        second.CurrentFloatValue = 5
        pattern.QuestionChangeLogic(second, previous)
        Assert.Equal(0.0F, first.CurrentFloatValue)
    End Sub

End Class
