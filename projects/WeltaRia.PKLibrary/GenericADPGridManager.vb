' Concrete grid manager that adds nothing to its base class.
Imports WeltaRia
Imports ZALDETIA.DataAccessInterface

Public Class GenericADPGridManager
    Inherits AADPGridManager

End Class
