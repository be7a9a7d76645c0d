' Prices a non-standard glass logo or bug option, looking up the charge in the price book chosen
' from the outermost parent window.
Imports WeltaRia.Interface
Imports WeltaRia.WindowClassLibrary
Imports WeltaRia.CommonLibrary
Imports WeltaRia.DataAccessInterface


Partial Public Class Pricing_MM_2021
	Inherits VSAPKLibrary

#Region "Glass"

    Private Function GlassLogoBugPrice(ByVal oCommon As VSACommon, ByVal oGlassSU As Window) As Single
        Dim PBID As Integer
        Dim TopWindow As Window
        Dim sPrice As Single = 0.0
        Dim sLogoBugType As String
        Dim sBookKey As String
        sBookKey = "Yes"

        TopWindow = oGlassSU
        ' Follows ParentWindow links to the top window, because only its library object picks the
        ' price book.
        Do While Not (TopWindow.ParentWindow Is Nothing)
            TopWindow = TopWindow.ParentWindow
        Loop
        PBID = GetPriceBookID(TopWindow.LibraryObject)

        sLogoBugType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlassSU, "Glass", "Logo / Bug", False, "")
        ' A blank or "Standard" answer adds nothing, so the price stays 0.
        If sLogoBugType <> "Standard" And sLogoBugType <> "" Then
            sPrice = oGlassSU.LookupPricingAttr(sBookKey, "49", "-", "-", PBID)
        End If

        Return sPrice
    End Function

#End Region

End Class
