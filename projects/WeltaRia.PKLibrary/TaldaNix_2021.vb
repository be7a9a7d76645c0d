' Adds to VSAPKLibrary a private lookup that always returns price book ID 8.
Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary


#Region " Public Methods "

#End Region

#Region " Private Methods "


    ''' <summary>
    ''' oLibrary is never read, so every caller gets the same value.
    ''' </summary>
    Private Function GetPriceBookID(ByVal oLibrary As AVSALibrary) As Integer
        Return 8
    End Function

#End Region

End Class
