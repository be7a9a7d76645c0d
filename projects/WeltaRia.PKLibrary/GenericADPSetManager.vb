''' <summary>
''' Concrete, instantiable form of AADPSetManager that adds no members of its own.
''' </summary>
Public Class GenericADPSetManager
    Inherits AADPSetManager

End Class
