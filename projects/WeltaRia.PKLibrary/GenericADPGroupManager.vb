''' <summary>
''' Instantiable group manager that uses the inherited group behaviour unchanged.
''' </summary>
Public Class GenericADPGroupManager
    Inherits AADPGroupManager

#Region "Constructors"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

End Class
