Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary
    Private Function ConvertPriceFromSingleToString(ByVal sPrice As Single) As String
        ' Convert Single value to decimal string with two digits after decimal point.
        Dim retStr As String = "0.00"
        ' Rounding only applies when it loses nothing: 12.5 gives "12.50", but 12.345 falls
        ' through unrounded.
        If CSng(FormatNumber(sPrice, 2)) = sPrice Then
            ' Return price in normal format
            retStr = FormatNumber(sPrice, 2)
        Else
            retStr = sPrice
        End If
        Return retStr
    End Function
    Private Function FormatLengthForSlideWorksPO(ByVal sLength As Single) As String
        ' Do not allow more than 3 decimal digits
        Dim retStr As String = sLength
        If retStr.Contains(".") Then
            Dim dotPos As Integer = retStr.IndexOf(".")
            ' Cuts digits without rounding: "12.34567" has its dot at index 2, so it keeps six
            ' characters, "12.345".
            If dotPos + 4 < retStr.Length Then
                ' Truncate to 3 digits after decimal point.
                retStr = Left(retStr, dotPos + 4)
            End If
            ' The round trip through Single drops trailing zeros, so "12.500" becomes "12.5".
            retStr = CSng(retStr)
        End If
        retStr += """"
        Return retStr
    End Function
End Class
