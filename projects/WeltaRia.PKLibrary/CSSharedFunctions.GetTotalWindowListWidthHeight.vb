' Measures the overall bounding box of a window list, and forwards mull casing lookups to an
' overload with the flag set to True.
Imports WeltaRia.PKLibrary.CommonConstants
Imports System.Data.SqlClient
Imports System.Web
Imports Infragistics.Win.UltraWinGrid
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports PKLibrary
Imports VB = Microsoft.VisualBasic
Imports WeltaRia.CommonLibrary.CommonConstants


Partial Public Class CSSharedFunctions
	Inherits VSAPKLibrary

#Region "DocGen"
	Private Shared Sub GetTotalWindowListWidthHeight(ByVal oWList As WindowList, ByRef sWidth As Single, ByRef sHeight As Single)
		Dim w As Window

		Dim tmpWidth As Single
		Dim tmpHeight As Single

		' Despite their names, maxWidth tracks the smallest StartX and maxHeight the largest right
		' edge (StartX + Width); minWidth and minHeight do the same along Y.
		Dim maxWidth As Single = 9999
		Dim maxHeight As Single = -9999

		Dim minWidth As Single = 9999
		Dim minHeight As Single = -9999

		For Each w In oWList
			If maxWidth > w.StartX Then maxWidth = w.StartX
			If minWidth > w.StartY Then minWidth = w.StartY

			If maxHeight < (w.StartX + w.Width) Then maxHeight = w.StartX + w.Width
			If minHeight < (w.StartY + w.Height) Then minHeight = w.StartY + w.Height
		Next

		' now subtract the two values
		tmpWidth = maxHeight - maxWidth
		' For windows spanning X 0–30 and 20–50, the width is 50 − 0 = 50; an empty list keeps the
		' seeds and gives −19998.
		tmpHeight = minHeight - minWidth
		sWidth = tmpWidth
		sHeight = tmpHeight
	End Sub

#End Region
    Public Shared Function GetInteriorMullCasingInfo(ByVal oSMG As MullHelpers.SubMullGroup) As Dictionary(Of Mull, MilenixInteriorMullCasingInfo)
        Return GetInteriorMullCasingInfo(oSMG, True)
    End Function

End Class
