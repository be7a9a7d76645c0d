Imports ZALDETIA.Grilles
Imports WeltaRia
Imports ZALDETIA.Utilities.ErrorManagement.Exceptions.SystemExceptions

''' <summary>
''' This is a grille pattern derived from clsGrillePattern
''' </summary>
Public Class GP1000
    Inherits clsGrillePattern

#Region "GP1000"

    ''' <summary>
    ''' Adds nothing of its own; all setup is done by clsGrillePattern.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

#End Region


End Class
