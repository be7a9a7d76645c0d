''' <remarks>
''' This class simply runs a predefined function (<see cref="AssignedFunction"></see>).  The rule itself, and the class itself, is trivial, so the details of the 
''' rule is handled by <see cref="IFunctionDefinition"></see>'s classes.  It is meant to be customized.
''' </remarks>
Public Class SubRoutineMutator
    Inherits AMutatorRule

    ''' <summary>
    ''' Default constructor... just calls <see cref="AMutatorRule"></see>'s default constructor and sets the type for this rule.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        SetType(MutatorRuleTypes.SubRoutineMutator)
    End Sub
    ''' <summary>
    ''' Overloaded constructor that assigns the <see cref="AssignedFunction"></see>.
    ''' </summary>
    ''' <param name="NewAssignedFunction">The <see cref="IFunctionDefinition"></see> being used in this rule.</param>
    Public Sub New(NewAssignedFunction As IFunctionDefinition)
        Me.New()
        ' The definition is stored as given, so rules built from the same definition share one
        ' instance.
        AssignedFunction = NewAssignedFunction
    End Sub
    Private oAssignedFunction As IFunctionDefinition = Nothing
    ''' <value>The function called by this rule.</value>
    Public Property AssignedFunction() As IFunctionDefinition
        Get
            Return oAssignedFunction
        End Get
        Set(ByVal value As IFunctionDefinition)
            oAssignedFunction = value
            OnPropertyChanged("AssignedFunction")
        End Set
    End Property
    ''' <summary>
    ''' Simply returns <see cref="IFunctionDefinition"></see>.Value
    ''' </summary>
    Public Overrides Function RunRule() As Object
        ' Runs the function on every call. For a StandardFunctionDefinition visibility
        ' function this applies the change and returns Nothing. An AssignedFunction of Nothing
        ' raises NullReferenceException.
        Return AssignedFunction.Value
    End Function
End Class
