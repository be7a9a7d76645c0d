''' <summary>
''' Base for helper objects that report property changes and can copy their state from another
''' object. Subclasses raise PropertyChanged through OnPropertyChanged and override Copy. The base
''' Copy does nothing, so the copy constructor copies only what a subclass override handles.
''' </summary>
Public MustInherit Class AGenericHelper
    Implements System.ComponentModel.INotifyPropertyChanged, ICopyable

    Public Sub New()

    End Sub

    Public Sub New(ByVal SourceObject As AGenericHelper)
        Me.new()
        ' Dispatches to the override of Copy for the runtime type of the new instance.
        Me.Copy(SourceObject)
    End Sub

#Region "INotifyPropertyChanged Implementation"

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub

#End Region

#Region "ICopyable Implementation"

    Public Overridable Sub Copy(ByVal SourceObject As Object) Implements ICopyable.Copy

    End Sub

#End Region
End Class

Public MustInherit Class AProductTypeHelper
    Inherits AGenericHelper

#Region "Construction / Deconstruction"

    Public Sub New()
        MyBase.new()

    End Sub

#End Region
End Class
