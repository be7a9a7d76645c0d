''' <summary>
''' Holds arrays of assigned and intermediate parametrics and exposes only the assigned count, which
''' is zero until the assigned array is created.
''' </summary>
Public Class IntermediateItemGridParametric
    Inherits AAdvacnedDrawingParametric
#Region "Constructor"

    Public Sub New()

        MyBase.New()

    End Sub
#End Region

#Region "Properties"

    Public ReadOnly Property AssignedItemCount() As Integer
        Get
            If oAssignedParametrics Is Nothing Then Return 0
            Return oAssignedParametrics.Length
        End Get

    End Property

    Private oAssignedParametrics() As AAdvacnedDrawingParametric
    Private oIntermediateParametrics() As AAdvacnedDrawingParametric

#End Region

End Class
