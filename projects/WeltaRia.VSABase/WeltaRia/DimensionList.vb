' Stand-in for the quoting program's list of dimensions (not rebuilt).
Namespace Global.WeltaRia

    Public Class DimensionList
        Inherits List(Of Dimension)

        ''' <summary>The dimension with this back-end name, or Nothing.</summary>
        Default Public Overloads ReadOnly Property Item(ByVal BackendName As String) As Dimension
            Get
                Return Find(Function(dimension) dimension.BackendName = BackendName)
            End Get
        End Property

    End Class

End Namespace
