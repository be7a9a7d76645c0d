''' <remarks>
''' This class inherits from <see cref="AValueRule"></see>.  It performs a simple preset formula.  Refer to the parent class for more information.
''' </remarks>
Public Class FunctionLookupValueRule
    Inherits AValueRule

#Region "Constructors"
    ''' <summary>
    ''' The other constructor chains here, so the type tag is set whichever constructor is used.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        SetType(ValueRuleTypes.FunctionLookup)
    End Sub
    ''' <param name="NewAssignedFunction">Assign the <see cref="AssignedFunction"></see>.</param>
    Public Sub New(ByVal NewAssignedFunction As IFunctionDefinition)
        Me.New()
        AssignedFunction = NewAssignedFunction
    End Sub
#End Region

    Private oAssignedFunction As IFunctionDefinition = Nothing
    ''' <value>
    ''' Assign the function definition whose functionality will be executed by this classes' <see cref="Value"></see>.
    ''' </value>
    ''' <remarks>
    ''' If not assigned, <see cref="Value"></see> will throw an error when requested.
    ''' </remarks>
    Public Property AssignedFunction() As IFunctionDefinition
        Get
            Return oAssignedFunction
        End Get
        Set(ByVal value As IFunctionDefinition)
            oAssignedFunction = value
            OnPropertyChanged("AssignedFunction")
        End Set
    End Property

    ''' <value>Returns <see cref="AssignedFunction"></see>'s value.</value>
    Public Overrides ReadOnly Property Value() As Object
        Get
            ' Evaluated on every read with nothing cached, so any side effect of the assigned
            ' function repeats each time Value is read.
            Return AssignedFunction.Value
        End Get
    End Property
End Class
