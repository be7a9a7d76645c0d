''' <summary>
''' Base for calculation settings tied to one drawing element. Setters raise PropertyChanged
''' with the property name.
''' </summary>
Public MustInherit Class ACalculationSpecification
    Implements ICalculationSpecification
    Implements System.ICloneable, System.IDisposable
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' The assigned element is fixed at construction; AssignedADP has no setter.
    ''' </summary>
    Public Sub New(ByVal NewAssignedADP As AAdvacnedDrawingParametric)
        oAssignedADP = NewAssignedADP
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose

    End Sub

#Region " Cloning "

    Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
        Return Clone()
    End Function

    ''' <summary>
    ''' This base version builds GetClonedInstance's specification (a StandardCalculationSpecifications
    ''' unless a derived class overrides it) and copies only ParallelingRadiusDrawingType. Derived
    ''' classes must override Clone, or GetClonedInstance, and CopyFromExisting to keep their own settings.
    ''' </summary>
    Public Overridable Function Clone() As ACalculationSpecification
        Dim oReturn As ACalculationSpecification = GetClonedInstance()
        oReturn.CopyFromExisting(Me)
        Return oReturn
    End Function

    Protected Overridable Function GetClonedInstance() As ACalculationSpecification
        Return New StandardCalculationSpecifications(AssignedADP)
    End Function

    Public Overridable Sub CopyFromExisting(ByVal SourceObject As ACalculationSpecification)
        Me.ParallelingRadiusDrawingType = SourceObject.ParallelingRadiusDrawingType
    End Sub

#End Region

#Region " PropertyChanged Event "

    ''' Property changes on the Data Layer cause the View Layer to update.
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

#End Region

#Region " Public Properties "

    Public ReadOnly Property AssignedADP() As AAdvacnedDrawingParametric
        Get
            Return oAssignedADP
        End Get
    End Property


    Public Property ParallelingRadiusDrawingType() As ACalculationSpecification.ParallelingRadiusDrawingTypes
        Get
            Return oParallelingRadiusDrawingType
        End Get
        Set(ByVal Value As ParallelingRadiusDrawingTypes)
            oParallelingRadiusDrawingType = Value
            ' The name raised matches the property name, so bindings listening for
            ' "ParallelingRadiusDrawingType" are notified.
            OnPropertyChanged("ParallelingRadiusDrawingType")
        End Set
    End Property

#End Region

#Region " Public Enumerations "

    Public Enum ParallelingRadiusDrawingTypes
        OffsetBrabeRen
        OffsetRadius
    End Enum

#End Region

#Region " Protected Methods "

    Protected Overridable Overloads Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub

#End Region

#Region " Private Variables "

    Private oAssignedADP As AAdvacnedDrawingParametric = Nothing
    ''' <summary>
    ''' OffsetBrabeRen is the default drawing type.
    ''' </summary>
    Private oParallelingRadiusDrawingType As ACalculationSpecification.ParallelingRadiusDrawingTypes = ParallelingRadiusDrawingTypes.OffsetBrabeRen

#End Region

End Class
