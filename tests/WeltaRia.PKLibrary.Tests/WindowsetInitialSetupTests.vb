' Each test takes a fresh window set setup object from library 205 through the class factory,
' calls one of its hooks by name on hand-built window sets, units, questions or mulls, and checks
' the visibility, answers or property bag entries left behind. The sync test needs its two hooks
' in order: BeforeSyncWindowSetData runs while the target has no units, and
' BeforeWindowSetApplyLayoutChanges runs after a unit is added, which is when the source's helper
' answer reaches that unit and the stored link is dropped.
Imports WeltaRia
Imports Xunit

''' <summary>
''' PK library 205's window set setup (WindowsetInitialSetup over its C# base NonCS_WindowsetInitialSetup), created by
''' the class factory as the configurator does: a window set's start, its sync from another, and the
''' stacking rules shown for a new unit.
''' </summary>
Public Class WindowsetInitialSetupTests

    ''' <summary>
    ''' Returned as Object, so each test calls the hooks late-bound, by name.
    ''' </summary>
    Private Shared Function NewSetup() As Object
        Return ClassFactoryTests.NewFactory().GetObject("pklibrary", "205", "WindowsetInitialSetup", 0)
    End Function

    ''' <summary>
    ''' Adds to the set a unit whose Unit group holds only Dynamic Defaulting Helper 2 with the
    ''' given string, so a helper value can be written and read back across a sync.
    ''' </summary>
    Private Shared Function UnitWithHelper(ByVal windowset As Windowset, ByVal helper As String) As Window
        Dim question As New Question With {.BackendName = "Dynamic Defaulting Helper 2", .CurrentStringValue = helper}
        Dim group As New QuestionGroup With {.BackendName = "Unit"}
        group.Questions.Add(question)
        Dim unit As New Window With {.ParentWindowset = windowset, .SubUnitName = "Unit"}
        unit.QuestionGroups.Add(group)
        windowset.Windows.Add(unit)
        Return unit
    End Function

    <Fact>
    Public Sub AWindowSetStartsWithItsNumberWideHiddenWhenItOffersOneAnswerOrThePanelsAreAsked()
        Dim windowset As New Windowset
        Dim numberWide As New Question With {.BackendName = "Number Wide"}
        numberWide.Answers.Add(New Answer With {.BackendName = "1"})
        windowset.LayoutQuestions.Add(numberWide)

        ' With its single answer, the hook hides Number Wide.
        NewSetup().BeforeWindowSetInitialize(windowset)

        Assert.False(numberWide.Visible)
        ' Two answers keep it shown, unless the number of panels wide is asked instead.
        numberWide.Visible = True
        numberWide.Answers.Add(New Answer With {.BackendName = "2"})
        NewSetup().BeforeWindowSetInitialize(windowset)
        Assert.True(numberWide.Visible)
        ' Once a Number of Panels Wide layout question exists, Number Wide is hidden again, even
        ' with its two answers.
        windowset.LayoutQuestions.Add(New Question With {.BackendName = "Number of Panels Wide"})
        NewSetup().BeforeWindowSetInitialize(windowset)
        Assert.False(numberWide.Visible)
    End Sub

    <Fact>
    Public Sub AWindowSetSyncedBeforeItHasUnitsTakesTheSourcesHelperAnswersWhenItIsLaidOut()
        Dim setup As Object = NewSetup()
        ' Both sets carry a property bag, because the sync keeps its link in the target's bag
        ' under a key built from the target's ID.
        Dim source As New Windowset With {.PropertyBag = New Hashtable}
        UnitWithHelper(source, "Bronze")
        Dim target As New Windowset With {.PropertyBag = New Hashtable}

        setup.BeforeSyncWindowSetData(New SyncWindowSetDataParameters With {.SourceWindowset = source, .TargetWindowset = target})
        ' The target's unit is added only after the sync, with an empty helper. Bronze can
        ' therefore only reach it through the link stored during the sync.
        Dim unit As Window = UnitWithHelper(target, "")
        setup.BeforeWindowSetApplyLayoutChanges(target)

        Assert.Equal("Bronze", unit.QuestionGroups("Unit").Questions("Dynamic Defaulting Helper 2").CurrentStringValue)
        ' The link is used once.
        Assert.False(target.PropertyBag.Contains(target.ID.ToString() & "Linked SourceWS by TargetWS for SyncWSData"))
    End Sub

    <Fact>
    Public Sub ASyncIntoASetOfAnotherLayoutWithdrawsTheTargetsSizeApprovalAndKeepsTheSources()
        ' Each set gets one unit with an Internal Use group whose Approve Size Limitations is
        ' answered Yes. The approvals list holds the source's question first and the target's
        ' second.
        Dim source As New Windowset With {.Name = "Casement", .PropertyBag = New Hashtable}
        Dim target As New Windowset With {.Name = "Casement Twin", .PropertyBag = New Hashtable}
        Dim approvals As New List(Of Question)
        For Each windowset As Windowset In {source, target}
            Dim approval As New Question With {.BackendName = "Approve Size Limitations"}
            approval.Answers.Add(New Answer With {.BackendName = "Yes"})
            approval.Answers.Add(New Answer With {.BackendName = "No"})
            approval.SetCurrentAnswer("Yes")
            Dim internalUse As New QuestionGroup With {.BackendName = "Internal Use"}
            internalUse.Questions.Add(approval)
            UnitWithHelper(windowset, "").QuestionGroups.Add(internalUse)
            approvals.Add(approval)
        Next

        ' The sync leaves the source's Yes in place and switches the target's answer to No.
        NewSetup().BeforeSyncWindowSetData(New SyncWindowSetDataParameters With {.SourceWindowset = source, .TargetWindowset = target})

        Assert.Equal("Yes", approvals(0).CurrentAnswerBackendName)
        Assert.Equal("No", approvals(1).CurrentAnswerBackendName)
    End Sub

    <Fact>
    Public Sub StackingRulesHideTheNarrowMullPostUnlessItIsTheChosenOptionWhichIsMarkedInternal()
        ' The group already holds one set, and the new set and a factory mull offering a standard
        ' and a narrow option reach the hook only through its parameters.
        Dim group As New WindowGroup
        Dim newSet As New Windowset
        group.WindowSets.Add(New Windowset)
        Dim standard As New MullOption With {.BackendName = "Standard", .Visible = True}
        Dim narrow As New MullOption With {.BackendName = "Narrow (Mull Post)", .Visible = True}
        Dim factoryMull As New Mull(MullOrientations.Vertical) With {.MullType = MullTypes.Factory, .SelectedMullOption = standard}
        factoryMull.MullOptions = New List(Of MullOption) From {standard, narrow}
        Dim params As New BeforeStackingRulesDisplayedParameters With {.WindowGroup = group, .NewWindowSet = newSet, .NewMull = factoryMull}
        ' The same mull is both NewMull and the single entry of NewMulls.
        params.NewMulls.Add(factoryMull)

        ' A factory mull whose selected option is standard: the narrow post is hidden and standard
        ' stays shown.
        NewSetup().BeforeStackingRulesDisplayed2(params)

        Assert.False(narrow.Visible)
        Assert.True(standard.Visible)
        ' A field mull on the narrow post keeps it shown, marked for internal users only.
        narrow.Visible = True
        ' A field mull that has the narrow post selected. Narrow is reset to visible first, so the
        ' hook must keep it shown rather than merely leave it alone.
        Dim fieldMull As New Mull(MullOrientations.Horizontal) With {.MullType = MullTypes.Field, .SelectedMullOption = narrow}
        fieldMull.MullOptions = New List(Of MullOption) From {standard, narrow}
        params.NewMull = fieldMull
        NewSetup().BeforeStackingRulesDisplayed2(params)
        Assert.True(narrow.Visible)
        ' Kept visible, the option gets the internal icon as its help image.
        Assert.Equal("QA\Milenix\Images\General\InternalIcon.jpg", narrow.HelpImage)
    End Sub

    <Fact>
    Public Sub ASubUnitsDefaultingAnswersTheQuestionItFindsOnItsParentUnitByGroupAndQuestionName()
        ' Hinging offers R and L and starts unanswered, so its answer afterwards is the one the
        ' defaulting chose.
        Dim hinging As New Question With {.BackendName = "Hinging"}
        hinging.Answers.Add(New Answer With {.BackendName = "R"})
        hinging.Answers.Add(New Answer With {.BackendName = "L"})
        Dim unitGroup As New QuestionGroup With {.BackendName = "Unit"}
        unitGroup.Questions.Add(hinging)
        Dim parent As New Window
        parent.QuestionGroups.Add(unitGroup)
        ' GeneratedScript_Defaulting's rule 161: a historic unit on the left is hinged left; the sub-unit has no Unit group of its own.
        Dim subUnit As New Window With {.ParentWindow = parent, .BaseProductType = ProductTypes.Historic, .WindowLocation = StandardWindowLocations.Left}

        ' The hook is given the sub-unit, yet the answer lands on the parent's question object,
        ' found by the Unit group and Hinging names.
        NewSetup().WindowQuestionDefaulting(subUnit)

        Assert.Equal("L", hinging.CurrentAnswer.BackendName)
    End Sub

End Class
