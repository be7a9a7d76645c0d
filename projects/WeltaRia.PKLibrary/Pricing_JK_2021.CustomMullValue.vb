' Adds a CustomMullValue function to the partial Pricing_JK_2021 class, which inherits
' VSAPKLibrary.
Option Strict Off
Option Explicit On

Imports System
Imports System.Math
Imports WeltaRia

Partial Public Class Pricing_JK_2021
    Inherits VSAPKLibrary

    ''' <summary>
    ''' The body is empty, so every call returns the Single default 0 and leaves the caller's
    ''' FunctionFound value unchanged.
    ''' </summary>
    Public Function CustomMullValue(ByVal FunctionName As String, ByVal oCommon As VSACommon,
                                    ByVal oMull As Mull, ByRef FunctionFound As Boolean) As Single

    End Function

End Class
