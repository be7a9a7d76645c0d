#Region "Namespaces"

Imports WeltaRia

#End Region

Partial Public Class Pricing
	Inherits GeneratedScript_Pricing

	Public Sub New()
		MyBase.New()
	End Sub

	Protected Overrides Sub RunPricing()
		' Check windows for products with grilles between the glass
		ValidateGrillesInGlass(m_Common)

		' Standard pricing runs after the grille check and before client discounts and base
		' charges.
		MyBase.RunPricing()

		Call ApplyClientDiscounts(m_Common)

		BaseCharges()

		If DirectCast(Me, VSAPKLibrary).DebugMode Then
			Call WritePerformanceText(m_Common)
		End If

	End Sub

End Class
