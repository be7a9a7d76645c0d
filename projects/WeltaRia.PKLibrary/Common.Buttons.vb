' Adds two compile-time Boolean switches to the shared constants class, one on and one off.
Partial Public Class CommonConstants
    Inherits NonCS_CommonConstants

#Region " Configuration "








#End Region
    Public Const TipToTipTrueGeometricOffsets As Boolean = True
    Public Const UseEntryDoorParametric As Boolean = False

End Class
