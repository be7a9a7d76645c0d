' Classifies a screen color for one product code as either "Stock Color" or the default supplied
' label, and returns that string. The result starts as the default and is overwritten only when
' the product code falls in one of the Select Case groups and the color is on that group's list.
' The window argument is never read, and no shared state is touched.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Math
Imports System.Net.Mail
Imports WeltaRia
Imports ZALDETIA.Common.Classes.ALogHelper

Partial Public Class CSSharedFunctions
	Inherits VSAPKLibrary

	Public Shared Function QuanexScreenStockColor(ByVal oWindow As AWindow, ByVal strProductCode As String, ByVal strScreenColor As String) As String
		' Any product code not listed below, and any unlisted color, leaves this default as the
		' result.
		QuanexScreenStockColor = "Milenix Supplied"
		' Comparisons use VB string equality, so they are case-sensitive under the default binary
		' compare; "white" does not match "White".
		Select Case strProductCode
			Case "CS", "C2", "C3", "AW", "A2", "A3", "C7", "C8", "C9", "A7", "A8", "A9", "VS", "SS", "PO", "FC", "F3", "F7", "F8", "IC", "DH", "D5", "DS", "D1", "SL", "S1", "MG", "M2", "OW", "O2", "TT", "TH", "SD"
				' Because this uses Or rather than OrElse, every comparison is evaluated even
				' after a match; the result is the same either way.
				If strScreenColor = "Ultra Pure White" Or strScreenColor = "White" Or strScreenColor = "Cloud" Or strScreenColor = "Sahara" Or strScreenColor = "Sand" Or strScreenColor = "Bronze" Or strScreenColor = "Rustic" Or strScreenColor = "Shadow" Or strScreenColor = "Truffle" Or strScreenColor = "Midnight" Or strScreenColor = "Onyx" Or strScreenColor = "Coal Black" Or strScreenColor = "Beige" Then QuanexScreenStockColor = "Stock Color"
			Case "G1", "G2", "GD", "GS", "G3"
				' This is the same list as the first group, minus "Beige", so "Beige" on a G1
				' product returns the default.
				If strScreenColor = "Ultra Pure White" Or strScreenColor = "White" Or strScreenColor = "Cloud" Or strScreenColor = "Sahara" Or strScreenColor = "Sand" Or strScreenColor = "Bronze" Or strScreenColor = "Rustic" Or strScreenColor = "Shadow" Or strScreenColor = "Truffle" Or strScreenColor = "Midnight" Or strScreenColor = "Onyx" Or strScreenColor = "Coal Black" Then QuanexScreenStockColor = "Stock Color"
			' This group has no body, so these codes always return the default whatever the color.
			Case "D2", "D3", "D4", "NL", "NR", "NS"
			Case "99"
				' The groups from here through the FL group share one six-color list.
				If strScreenColor = "Beige" Or strScreenColor = "Rustic" Or strScreenColor = "Sand" Or strScreenColor = "White" Or strScreenColor = "Coal Black" Or strScreenColor = "Truffle" Then QuanexScreenStockColor = "Stock Color"
			Case "44", "45", "46", "64", "65", "66", "67", "4X", "4Y", "4Z", "6W", "6X", "6Y", "6Z"
				If strScreenColor = "Beige" Or strScreenColor = "Rustic" Or strScreenColor = "Sand" Or strScreenColor = "White" Or strScreenColor = "Coal Black" Or strScreenColor = "Truffle" Then QuanexScreenStockColor = "Stock Color"
			Case "U4", "U5", "U6", "54", "55", "56", "57"
				If strScreenColor = "Beige" Or strScreenColor = "Rustic" Or strScreenColor = "Sand" Or strScreenColor = "White" Or strScreenColor = "Coal Black" Or strScreenColor = "Truffle" Then QuanexScreenStockColor = "Stock Color"
			Case "UL", "U1", "U2", "5L", "5M", "51", "52", "UX", "UY", "UZ", "5W", "5X", "5Y", "5Z"
				If strScreenColor = "Beige" Or strScreenColor = "Rustic" Or strScreenColor = "Sand" Or strScreenColor = "White" Or strScreenColor = "Coal Black" Or strScreenColor = "Truffle" Then QuanexScreenStockColor = "Stock Color"
			Case "FL", "FR", "F2"
				If strScreenColor = "Beige" Or strScreenColor = "Rustic" Or strScreenColor = "Sand" Or strScreenColor = "White" Or strScreenColor = "Coal Black" Or strScreenColor = "Truffle" Then QuanexScreenStockColor = "Stock Color"
			Case "KD", "K2", "KH", "KC", "KA", "KS", "KL", "KR", "CV", "AV", "DV", "RH", "HH", "HR", "VL", "VR", "RL", "RR", "SV", "SR", "PS", "S2", "RS", "H2", "HS", "BU", "SH"
				' Oak and Cherry are matched as substrings, so "Light Oak" counts as stock.
				' Because Or evaluates every operand, a Nothing color reaches Contains for these
				' codes and raises an exception.
				If strScreenColor = "Beige" Or strScreenColor = "Rustic" Or strScreenColor = "Sand" Or strScreenColor = "White" Or strScreenColor = "Coal Black" Or strScreenColor = "Truffle" Or strScreenColor.Contains("Oak") Or strScreenColor.Contains("Cherry") Then QuanexScreenStockColor = "Stock Color"
			Case "4P", "4A", "41", "42", "47", "48", "4H", "4T", "4R"
				' This group and the next add "Black" and "Bronze" to the six-color list.
				If strScreenColor = "White" Or strScreenColor = "Sand" Or strScreenColor = "Rustic" Or strScreenColor = "Black" Or strScreenColor = "Coal Black" Or strScreenColor = "Bronze" Or strScreenColor = "Truffle" Or strScreenColor = "Beige" Then QuanexScreenStockColor = "Stock Color"
			Case "SP", "PA"
				If strScreenColor = "White" Or strScreenColor = "Sand" Or strScreenColor = "Rustic" Or strScreenColor = "Black" Or strScreenColor = "Coal Black" Or strScreenColor = "Bronze" Or strScreenColor = "Truffle" Or strScreenColor = "Beige" Then QuanexScreenStockColor = "Stock Color"
		End Select
	End Function

End Class
