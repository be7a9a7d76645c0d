Imports WeltaRia
Imports Xunit

''' <summary>A question filter of the PK library, loaded through the class factory as the configurator loads it.</summary>
Public Class QuestionFilteringTests

    Private Shared Function ServiceUnit(ByVal mullGroup As MullWindowGroups, ByVal windowset As Windowset, ByVal color As String) As Window
        Dim oWindow As New Window
        Dim asUnit As AWindow = oWindow
        asUnit.ParentWindowset = windowset
        asUnit.ParentCommon = New VSACommon
        Dim service As New QuestionGroup With {.BackendName = "Service"}
        service.Questions.Add(New Question With {.BackendName = "Color", .QuestionType = QuestionTypes.StringQuestion, .Visible = True, .CurrentStringValue = color})
        asUnit.QuestionGroups.Add(service)
        mullGroup.Windows.Add(oWindow)
        Return oWindow
    End Function

    <Fact>
    Public Sub TheServiceFilterCopiesTheFirstUnitsAnswerToTheServiceUnitAndLocksIt()
        Dim filter = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1011", "WindowQuestionFiltering_Service", 0), WeltaRia.PKLibrary.WindowQuestionFiltering_Service)
        Dim group As New WindowGroup
        Dim windowset As New Windowset With {.ParentWindowGroup = group}
        Dim mullGroup As New MullWindowGroups
        group.mullWindowGroups.Add(mullGroup)
        Dim first = ServiceUnit(mullGroup, windowset, "Bronze"), serviced = ServiceUnit(mullGroup, windowset, "")

        filter.LockServiceQuestions(serviced, "Service", "Color")

        Dim copied = serviced.QuestionGroups.Item("Service").Questions.Item("Color")
        Assert.Equal("Bronze", copied.CurrentStringValue)
        Assert.True(copied.Locked)
        Assert.Equal(CommonLock.CommonLockAutomatic, copied.CommonLocked)
        ' A hidden question keeps its own value; a unit without the question ends the walk.
        copied.CurrentStringValue = "White"
        copied.Visible = False
        filter.LockServiceQuestions(serviced, "Service", "Color")
        Assert.Equal("White", copied.CurrentStringValue)
    End Sub

End Class
