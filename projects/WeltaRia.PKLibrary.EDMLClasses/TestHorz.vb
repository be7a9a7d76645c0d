' Constructs TestHorz as an element with automatic shape calculation and shape closing both turned
' off.
Imports System.Math
Imports System.Drawing.Drawing2D

Imports WeltaRia.PKLibrary


Partial Public Class TestHorz
	Inherits AEDMLElement

	Sub New()
		MyBase.New(True)
		Me.AutoCalculateShape = False
		Me.CloseShape = False
	End Sub

End Class
