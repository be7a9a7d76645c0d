' Checks the PK library's logic rules: comparison, conjunction and if-then-else rules over static
' values, value rules that read a delegate or a function definition, and mutators that run one.
' Compare wraps both operands in StaticValueRule so each assertion exercises only the operator.
' The last test builds rules against a unit's question groups to show that a rule reads the answer
' each time it is evaluated and that a mutator changes the unit itself.
Imports WeltaRia
Imports WeltaRia.PKLibrary
Imports Xunit

Public Class LogicRuleTests

    ''' <summary>
    ''' CompareLogicRule takes the left rule, the right rule and the operator; reading Value
    ''' evaluates the comparison.
    ''' </summary>
    Private Shared Function Compare(ByVal left As Object, ByVal op As CompairOperators, ByVal right As Object) As Boolean
        Return New CompareLogicRule(New StaticValueRule(left), New StaticValueRule(right), op).Value
    End Function

    <Fact>
    Public Sub CompareRuleAppliesItsOperatorToTheTwoValues()
        Assert.True(Compare("Casement", CompairOperators.DoesEqual, "Casement"))
        ' Integers and a double are mixed; the assertions expect numeric ordering, with 48 >= 48
        ' true at the boundary and 48.5 > 48 true.
        Assert.True(Compare(36, CompairOperators.DoesNotEqual, 48))
        Assert.True(Compare(36, CompairOperators.LessThan, 48))
        Assert.False(Compare(48, CompairOperators.LessThanOrEquals, 36))
        Assert.True(Compare(48.5, CompairOperators.GreaterThan, 48))
        Assert.True(Compare(48, CompairOperators.GreaterThanOrEqual, 48))
    End Sub

    <Fact>
    Public Sub ConjunctionAndIfThenElseCombineLogicRules()
        ' With no operator given, the assertions below expect an equality test: 1 against 1 is
        ' true, 1 against 2 false.
        Dim yes As New CompareLogicRule(New StaticValueRule(1), New StaticValueRule(1))
        Dim no As New CompareLogicRule(New StaticValueRule(1), New StaticValueRule(2))

        ' The default conjunction is And, so true And false is false; with OrOperator the same
        ' pair is true.
        Assert.False(New ConjunctionLogicRule(yes, no).Value)
        Assert.True(New ConjunctionLogicRule(yes, no, ConjunctionOperators.OrOperator).Value)
        ' IfThenElseRule takes condition, then, else: a true condition yields the then rule (false
        ' here), a false one the else rule (true here).
        Assert.False(New IfThenElseRule(yes, no, yes).Value)
        Assert.True(New IfThenElseRule(no, no, yes).Value)
        ' Without an else rule, a false condition leaves the rule false.
        Assert.False(New IfThenElseRule(no, yes).Value)
    End Sub

    ''' <summary>A function definition whose value a test sets.</summary>
    Private Class FixedFunction
        Inherits AFunctionDefinition

        ''' <summary>
        ''' A public field, so a test can set the value in an object initializer.
        ''' </summary>
        Public Result As Object

        Public Overrides ReadOnly Property Value As Object
            Get
                Return Result
            End Get
        End Property
    End Class

    <Fact>
    Public Sub ValueRulesReadTheirFunctionOrHookAndMutatorsRunTheirFunction()
        Dim seen As String = Nothing
        ' The hook receives a sender and the id given to the rule; seen records that id so the
        ' test can check it was passed through.
        Dim hook As New CustomValueRule(Function(sender, id)
                                            seen = id
                                            Return 42
                                        End Function, "Overall Width")
        Dim lookup As New FunctionLookupValueRule(New FixedFunction With {.Result = "Vinyl"})

        ' Comparing the hook's 42 with a static 42 makes the hook run, which sets seen.
        Assert.True(New CompareLogicRule(hook, New StaticValueRule(42)).Value)
        Assert.Equal("Overall Width", seen)
        Assert.Equal("Vinyl", lookup.Value)
        ' RunRule returns the function's value, 7 here.
        Assert.Equal(7, New SubRoutineMutator(New FixedFunction With {.Result = 7}).RunRule())
        ' A function defined only by name (reflected) has no value of its own yet.
        Assert.Equal("Not Implemented Yet!!!", Assert.Throws(Of Exception)(Function() New FunctionLookupValueRule(New ReflectedFunctionDefinition).Value).Message)
    End Sub

    <Fact>
    Public Sub ALogicRuleFromTheFactoryReadsAUnitsAnswerAndItsMutatorHidesAnAnswerOfTheUnit()
        Dim unit As AWindow = New Window
        Dim hardware As New QuestionGroup With {.BackendName = "Hardware"}
        Dim operation As New Question With {.BackendName = "Operation", .CurrentAnswer = New Answer With {.BackendName = "Casement"}}
        Dim lock As New Question With {.BackendName = "Lock"}
        Dim sashLock As New Answer With {.BackendName = "Sash Lock", .Visible = True}
        lock.Answers.Add(sashLock)
        hardware.Questions.Add(operation)
        hardware.Questions.Add(lock)
        unit.QuestionGroups.Add(hardware)
        ' The rule classes are PK library classes: the factory creates one by library ID and class name.
        Dim isCasement = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "200", "CompareLogicRule", 0), CompareLogicRule)
        ' GetQuestionCurrentAnswerName reads group "Hardware", question "Operation" on this unit,
        ' matched by backend name.
        isCasement.LeftValueRule = New FunctionLookupValueRule(New StandardFunctionDefinition(StandardFunctionDefinition.StandardFunctionNames.GetQuestionCurrentAnswerName,
                                                                                               unit, "Hardware", "Operation", SharedLibrary.NameTypes.BackendName))
        isCasement.RightValueRule = New StaticValueRule("Casement")
        ' SetAnswerVisibility with False targets answer "Sash Lock" of question "Lock" in group
        ' "Hardware".
        Dim hideSashLock As New SubRoutineMutator(New StandardFunctionDefinition(StandardFunctionDefinition.StandardFunctionNames.SetAnswerVisibility,
                                                                                 unit, "Hardware", "Lock", "Sash Lock", False))

        Assert.True(isCasement.Value)
        ' RunRule returns Nothing here; its effect shows on the answer object the test holds.
        Assert.Null(hideSashLock.RunRule())
        Assert.False(sashLock.Visible)
        ' The rule reads the unit's answer at each evaluation.
        operation.CurrentAnswer = New Answer With {.BackendName = "Awning"}
        ' The same rule object now reads "Awning", so the comparison with "Casement" is false.
        Assert.False(isCasement.Value)
    End Sub

End Class
