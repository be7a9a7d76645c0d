' Adds one user function to the partial GeneratedScript_Pricing class, and that function always
' returns the constant 7.
Imports WeltaRia.CoreContext
Imports ZALDETIA.DataLayer.CoreContext.Interface
Imports WeltaRia.PKContext

Partial Public Class GeneratedScript_Pricing
Inherits NonCS_Pricing

#Region "User Functions (specified in 'Functions' step)"

    ''' <summary>
    ''' It takes no arguments and reads no state, so every call yields 7. Editing the value between
    ''' the User_Function markers changes its only result.
    ''' </summary>
    Public Function ChoosePriceBook_PB7() As Integer
    '==================================================<User_Function>==================================================
        Return 7
    '==================================================</User_Function>=================================================
    End Function

#End Region


End Class
