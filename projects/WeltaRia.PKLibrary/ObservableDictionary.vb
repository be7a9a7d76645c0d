''' <summary>
''' Wraps a key and a value so that replacing either one, or a PropertyChanged raised by either one,
''' surfaces as KeyModified or ValueModified. Each setter unhooks its handler from the old object
''' before storing the new one and hooking it, so a replaced object stops reporting here.
''' ObservableDictionary is a Dictionary whose Add and Remove also raise ItemAdded and ItemRemoved.
''' </summary>
Public Class ObservableKeyValuePair(Of TKey, TValue)
    Public Event KeyModified(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event ValueModified(ByVal sender As Object, ByVal e As System.EventArgs)

    Private oKey As TKey
    Private oValue As TValue

    Public Sub New()
    End Sub

    Private Sub KeyPropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        OnKeyModified()
    End Sub

    Private Sub ValuePropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        OnValueModified()
    End Sub

    Protected Sub OnKeyModified()
        RaiseEvent KeyModified(Me, New System.EventArgs)
    End Sub

    Protected Sub OnValueModified()
        RaiseEvent ValueModified(Me, New System.EventArgs)
    End Sub

    Public Property Key() As TKey
        Get
            Return oKey
        End Get
        Set(ByVal value As TKey)
            Dim oldKey As System.ComponentModel.INotifyPropertyChanged = TryCast(CObj(oKey), System.ComponentModel.INotifyPropertyChanged)
            If oldKey IsNot Nothing Then
                RemoveHandler oldKey.PropertyChanged, AddressOf Me.KeyPropertyChanged
            End If

            oKey = value

            If Not Me.oKey.GetType.GetInterface("INotifyPropertyChanged") Is Nothing Then
                AddHandler CType(CObj(Me.oKey), System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Me.KeyPropertyChanged
            End If

            OnKeyModified()
        End Set
    End Property

    Public Property Value() As TValue
        Get
            Return oValue
        End Get
        Set(ByVal value As TValue)
            ' TryCast yields Nothing for a value that is Nothing or does not implement the
            ' interface, so only an old value that was being listened to is unhooked.
            Dim oldValue As System.ComponentModel.INotifyPropertyChanged = TryCast(CObj(oValue), System.ComponentModel.INotifyPropertyChanged)
            If oldValue IsNot Nothing Then
                RemoveHandler oldValue.PropertyChanged, AddressOf Me.ValuePropertyChanged
            End If

            oValue = value

            If CObj(Me.oValue) IsNot Nothing AndAlso Not Me.oValue.GetType.GetInterface("INotifyPropertyChanged") Is Nothing Then
                AddHandler CType(CObj(Me.oValue), System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Me.ValuePropertyChanged
            End If

            OnValueModified()
        End Set
    End Property
End Class

Public Class ObservableDictionary(Of TKey, TValue)
    Inherits System.Collections.Generic.Dictionary(Of TKey, TValue)

    Public Event ItemAdded(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ItemRemoved(ByVal sender As Object, ByVal e As EventArgs)

    Protected Sub OnItemAdded()
        RaiseEvent ItemAdded(Me, New EventArgs)
    End Sub

    Protected Sub OnItemRemoved()
        RaiseEvent ItemRemoved(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' These Overloads members hide the base members rather than override them. Calls made through
    ''' a Dictionary or interface reference, and assignments through the indexer, raise no event. A
    ''' duplicate key throws in MyBase.Add before ItemAdded is raised.
    ''' </summary>
    Public Overloads Sub Add(ByVal Key As TKey, ByVal Value As TValue)
        MyBase.Add(Key, Value)
        OnItemAdded()
    End Sub

    Public Overloads Function Remove(ByVal Key As TKey) As Boolean
        Dim removed As Boolean = MyBase.Remove(Key)
        ' ItemRemoved is raised whether or not the key was present; the returned flag tells which.
        OnItemRemoved()
        Return removed
    End Function
End Class
