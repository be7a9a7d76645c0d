Imports System.ComponentModel

''' <summary>
''' Exposes a bindable list of name/value pairs; BindingList raises ListChanged when entries are
''' added, removed or replaced.
''' </summary>
Public Class TestGH
    Inherits AGenericHelper

    Private oProperties As New BindingList(Of KeyValuePair(Of String, Object))

    Public ReadOnly Property Properties As BindingList(Of KeyValuePair(Of String, Object))
        Get
            Return oProperties
        End Get
    End Property

    Public Sub Recalculate(ChangedProperty As KeyValuePair(Of String, Object))

    End Sub

End Class
