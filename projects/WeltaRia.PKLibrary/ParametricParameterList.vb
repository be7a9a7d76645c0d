''' <summary>
''' Keeps an ordered ArrayList of ParametricParameter objects, reachable by position or by name.
''' Typed getters return a caller-chosen default, and setters ignore targets they cannot find. Name
''' lookups scan from the front and stop at the first match, so a later duplicate name is never
''' found by name. Elements are cast back to ParametricParameter on read, so anything else stored
''' through the base ArrayList members fails that cast.
''' </summary>
Public Class ParametricParameterList
    Inherits System.Collections.ArrayList

    ''' <summary>
    ''' An index outside 0 to Count - 1 throws, as ArrayList does; GetFloatValue and GetStringValue
    ''' give a checked read instead.
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As ParametricParameter
        Get
            Return CType(MyBase.Item(index), ParametricParameter)
        End Get
        Set(ByVal Value As ParametricParameter)
            MyBase.Item(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when no name matches. The setter replaces only the first match and adds
    ''' nothing when the name is absent.
    ''' </summary>
    Default Public Overloads Property Item(ByVal ParameterName As String) As ParametricParameter
        Get
            For index As Integer = 0 To Me.Count - 1
                If CType(MyBase.Item(index), ParametricParameter).Name = ParameterName Then
                    Return CType(MyBase.Item(index), ParametricParameter)
                End If
            Next
            Return Nothing
        End Get
        Set(ByVal Value As ParametricParameter)
            For index As Integer = 0 To MyBase.Count - 1
                If CType(MyBase.Item(index), ParametricParameter).Name = ParameterName Then
                    MyBase.Item(index) = Value
                    Exit For
                End If
            Next
        End Set
    End Property

#Region " Add "
    ''' <summary>
    ''' Returns the new element's index, which equals the Count before the add.
    ''' </summary>
    Public Overloads Function Add(ByVal Value As ParametricParameter) As Integer
        Return (MyBase.Add(CType(Value, Object)))
    End Function
    '1/17/2013 - need to be able to work with ParametricParameters right here
    Public Overloads Function Add(ByVal ParameterName As String, ByVal ParameterValue As String) As Integer
        Dim oParam As ParametricParameter = New ParametricParameter(ParameterName, ParameterValue)
        Return (MyBase.Add(CType(oParam, Object)))
    End Function
    ''' <summary>
    ''' Wraps the Single in a new parameter tagged FloatValue, just as the String overload tags
    ''' StringValue.
    ''' </summary>
    Public Overloads Function Add(ByVal ParameterName As String, ByVal ParameterValue As Single) As Integer
        Dim oParam As ParametricParameter = New ParametricParameter(ParameterName, ParameterValue)
        Return (MyBase.Add(CType(oParam, Object)))
    End Function
#End Region

#Region " Remove "
    Public Overloads Sub Remove(ByVal Value As ParametricParameter)
        MyBase.Remove(CType(Value, Object))
    End Sub
    ''' <summary>
    ''' The name must exist: IndexOf gives -1 for a missing name, and RemoveAt(-1) throws.
    ''' </summary>
    Public Overloads Sub Remove(ByVal ParameterName As String)
        MyBase.RemoveAt(IndexOf(ParameterName))
    End Sub
#End Region

#Region " Contains "
    Public Overloads Function Contains(ByVal item As Object) As Boolean
        Return MyBase.Contains(CType(item, Object))
    End Function
    Public Overloads Function Contains(ByVal ParameterName As String) As Boolean
        If Me(ParameterName) Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function
#End Region

#Region " IndexOf "
    Public Overloads Function IndexOf(ByVal item As Object) As Integer
        Return MyBase.IndexOf(CType(item, Object))
    End Function
    ''' <summary>
    ''' Returns the first position whose Name matches, or -1 if there is none.
    ''' </summary>
    Public Overloads Function IndexOf(ByVal ParameterName As String) As Integer
        For x As Integer = 0 To Count - 1
            If Me.Item(x).Name = ParameterName Then Return x
        Next
        Return -1
    End Function
#End Region

#Region " Get "
    ''' <summary>
    ''' Falls back to DefaultValue when the index is out of range, the slot is Nothing or the value
    ''' is not a float. For a list holding only ("W", 36.5), index 0 gives 36.5 and index 1 gives
    ''' -1.
    ''' </summary>
    Public Function GetFloatValue(ByVal index As Integer, Optional ByVal DefaultValue As Single = -1) As Single
        If (index >= 0 And index <= (Me.Count - 1)) AndAlso (Not Me(index) Is Nothing) AndAlso (Me(index).ValueType = ParametricParameter.ValueTypes.FloatValue) Then Return Me(index).FloatValue
        Return DefaultValue
    End Function
    ''' <summary>
    ''' Each Me(ParameterName) is a fresh front-to-back scan, so a hit costs up to three scans.
    ''' </summary>
    Public Function GetFloatValue(ByVal ParameterName As String, Optional ByVal DefaultValue As Single = -1) As Single
        If (Not Me(ParameterName) Is Nothing) AndAlso (Me(ParameterName).ValueType = ParametricParameter.ValueTypes.FloatValue) Then Return Me(ParameterName).FloatValue
        Return DefaultValue
    End Function

    Public Function GetStringValue(ByVal index As Integer, Optional ByVal DefaultValue As String = "") As String
        If (index >= 0 And index <= (Me.Count - 1)) AndAlso (Not Me(index) Is Nothing) AndAlso (Me(index).ValueType = ParametricParameter.ValueTypes.StringValue) Then Return Me(index).StringValue
        Return DefaultValue
    End Function
    Public Function GetStringValue(ByVal ParameterName As String, Optional ByVal DefaultValue As String = "") As String
        If (Not Me(ParameterName) Is Nothing) AndAlso (Me(ParameterName).ValueType = ParametricParameter.ValueTypes.StringValue) Then Return Me(ParameterName).StringValue
        Return DefaultValue
    End Function
#End Region

#Region " Set "
    ''' <summary>
    ''' Out-of-range indexes are ignored. Writing a String retags a float parameter as StringValue.
    ''' </summary>
    Public Sub SetValue(ByVal index As Integer, ByVal Value As String)
        If (index >= 0 And index <= (Me.Count - 1)) AndAlso (Not Me(index) Is Nothing) Then Me(index).StringValue = Value
    End Sub
    Public Sub SetValue(ByVal index As Integer, ByVal Value As Single)
        If (index >= 0 And index <= (Me.Count - 1)) AndAlso (Not Me(index) Is Nothing) Then Me(index).FloatValue = Value
    End Sub

    ''' <summary>
    ''' A missing name maps to index -1, which the index overload ignores, so no parameter is added.
    ''' </summary>
    Public Sub SetValue(ByVal ParameterName As String, ByVal Value As String)
        SetValue(IndexOf(ParameterName), Value)
    End Sub
    Public Sub SetValue(ByVal ParameterName As String, ByVal Value As Single)
        SetValue(IndexOf(ParameterName), Value)
    End Sub
#End Region

End Class
