''' <remarks>
''' This class defines a set of standard functions.  It extends <see cref="AFunctionDefinition"></see>, so refer to that class for more information.
''' </remarks>
Public Class StandardFunctionDefinition
    Inherits AFunctionDefinition

    ''' <summary>
    ''' Values are numbered explicitly, and NotSpecified (0) is what an unset FunctionName
    ''' holds.
    ''' </summary>
    Public Enum StandardFunctionNames
        NotSpecified = 0
        GetSeriesName = 1
        GetProductTypeName = 2
        GetShapeName = 3
        GetDimensionCurrentAnswerName = 4
        GetQuestionCurrentAnswerName = 5
        SetQuestionVisibility = 6
        SetAnswerVisibility = 7
    End Enum
#Region "Constructors"

    Public Sub New()
        MyBase.New()
        SetType(FunctionDefinitionTypes.StandardFunction)
    End Sub

    Public Sub New(ByVal NewFunctionName As StandardFunctionNames)
        Me.New()
        Me.FunctionName = NewFunctionName
    End Sub

    ''' <summary>
    ''' The list is kept as passed, not copied, so later changes by the caller show up in
    ''' FunctionParameters.
    ''' </summary>
    Public Sub New(ByVal NewFunctionName As StandardFunctionNames, ByVal NewFunctionParameters As List(Of Object))
        Me.New(NewFunctionName)
        FunctionParameters = NewFunctionParameters
    End Sub
    ''' <summary>
    ''' A List(Of Object) argument binds to the overload above, not here. Only loose arguments
    ''' or an array are copied into a new list.
    ''' </summary>
    Public Sub New(ByVal NewFunctionName As StandardFunctionNames, ByVal ParamArray NewFunctionParameters As Object())
        Me.New(NewFunctionName, New List(Of Object)(NewFunctionParameters))
    End Sub

#End Region

    Private oFunctionName As StandardFunctionNames = StandardFunctionNames.NotSpecified
    ''' <summary>
    ''' Which specific function to execute.
    ''' </summary>
    Public Property FunctionName() As StandardFunctionNames
        Get
            Return oFunctionName
        End Get
        Set(ByVal value As StandardFunctionNames)
            oFunctionName = value
            OnPropertyChanged("FunctionName")
        End Set
    End Property

    Private oFunctionParameters As New List(Of Object)
    ''' <summary>
    ''' The parameters needed to execute this definition's <see cref="FunctionName"></see> if needed.
    ''' </summary>
    Public Property FunctionParameters() As List(Of Object)
        Get
            Return oFunctionParameters
        End Get
        Set(ByVal value As List(Of Object))
            oFunctionParameters = value
            OnPropertyChanged("FunctionParameters")
        End Set
    End Property

    ''' <value>
    ''' Depending on the function name used to initialize the class and the parameter set passed on the class, 
    ''' the value is the result of that function, or Nothing.
    ''' </value>
    Public Overrides ReadOnly Property Value() As Object
        Get
            ' Parameters are read by position. The two answer-name functions need 4 and 3
            ' items, and the two visibility functions need 4 and 5. Too few items raise
            ' ArgumentOutOfRangeException, and a FunctionParameters of Nothing raises
            ' NullReferenceException.
            Select Case FunctionName
                Case StandardFunctionNames.GetQuestionCurrentAnswerName
                    Return QnAHelpers.GetCurrentAnswersName(FunctionParameters.Item(0), FunctionParameters.Item(1), FunctionParameters.Item(2), FunctionParameters.Item(3))
                Case StandardFunctionNames.GetDimensionCurrentAnswerName
                    Return QnAHelpers.GetCurrentAnswersName(FunctionParameters.Item(0), FunctionParameters.Item(1), FunctionParameters.Item(2))
                ' The visibility cases act on every read of Value and then return Nothing, so
                ' reading Value twice applies them twice.
                Case StandardFunctionNames.SetQuestionVisibility
                    QnAHelpers.SetVisibility(FunctionParameters.Item(0), FunctionParameters.Item(1), FunctionParameters.Item(2), FunctionParameters.Item(3))
                Case StandardFunctionNames.SetAnswerVisibility
                    QnAHelpers.SetVisibility(FunctionParameters.Item(0), FunctionParameters.Item(1), FunctionParameters.Item(2), FunctionParameters.Item(3), FunctionParameters.Item(4))
            End Select
            ' Reached by the visibility cases and by any name without a Case above.
            Return Nothing
        End Get
    End Property
End Class
