' A member Pricing_RH_2021 calls and none of its pieces holds.
Partial Public Class Pricing_RH_2021

    ''' <summary>A calculated length as the decimal it stands for (the single's binary noise dropped), e.g. 98.0625.</summary>
    Private Function CalcToDec(ByVal Value As Single) As Single
        Return CSng(CDec(Value))
    End Function

End Class
