' Makes GetPriceBookID return the constant 8 for this class, whatever library is passed in.
Imports System.Data.SqlClient
Imports WeltaRia.PK200
Imports WeltaRia.PK1
Imports WeltaRia.PK3

Partial Public Class Pricing_MM_2021
    Inherits VSAPKLibrary

    Private Function GetPriceBookID(ByVal oLibrary As AVSALibrary) As Integer

        Return 8

    End Function
End Class
