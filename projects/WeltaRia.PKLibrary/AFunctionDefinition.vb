' Base for function definitions holding an ID, a name and a category, raising PropertyChanged when
' ID or Name is assigned. Derived classes fix the category through SetType, since Type has no
' public setter.
Imports System.ComponentModel
Public MustInherit Class AFunctionDefinition
    Implements IFunctionDefinition
    Implements INotifyPropertyChanged
    Private iID As Integer
    Private sName As String
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    Private oType As FunctionDefinitionTypes
    Sub New()
        ' -1 marks an unassigned ID; the category stays NotSpecified until a derived class calls
        ' SetType.
        iID = -1
        sName = ""
        oType = FunctionDefinitionTypes.NotSpecified
    End Sub
    ''' <summary>
    ''' Changes Type without raising PropertyChanged, so listeners learn of a category only by
    ''' reading it.
    ''' </summary>
    Protected Sub SetType(ByVal SourceType As FunctionDefinitionTypes)
        oType = SourceType
    End Sub
    Public Property ID() As Integer Implements IFunctionDefinition.ID
        Get
            Return iID
        End Get
        Set(ByVal value As Integer)
            iID = value
            OnPropertyChanged("ID")
        End Set
    End Property
    Public ReadOnly Property Type() As FunctionDefinitionTypes Implements IFunctionDefinition.Type
        Get
            Return oType
        End Get
    End Property
    Public Property Name() As String Implements IFunctionDefinition.Name
        Get
            Return sName
        End Get
        Set(ByVal value As String)
            sName = value
            OnPropertyChanged("Name")
        End Set
    End Property
    Public Overridable ReadOnly Property Value() As Object Implements IFunctionDefinition.Value
        Get
            Throw New Exception("Not Implemented Yet!!!")
        End Get
    End Property
    ''' <summary>
    ''' Each setter calls this on every assignment, even when the value is unchanged.
    ''' </summary>
    Protected Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub
End Class
