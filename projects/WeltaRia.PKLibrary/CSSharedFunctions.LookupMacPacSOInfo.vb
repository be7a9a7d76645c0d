' Provides shared helpers. The first looks up one MacPac sales order line by calling the
' order-data API with the window's library and flattening four JSON fields of the first result
' into a pipe-delimited string. The second builds a user-and-time stamp, and the third reads the
' current quote's price book. The helpers share no state.
Imports System.Windows
Imports System.Drawing
Imports System.Web.UI
Imports WeltaRia
Imports WeltaRia.Core
Imports WeltaRia.VSAPKLibrary

Partial Public Class CSSharedFunctions
	Inherits WeltaRia.VSAPKLibrary

#Region "Milenix Customizations"
	Public Shared Function LookupMacPacSOInfo(oWindow As WeltaRia.Window, strMacPacSONumber As String, strMacPacLineNumber As String) As String
		Dim strReturn As String = ""
		Dim nMacPacLineNumber As Integer = 0

		' A blank order number or a line number that is not an integer, such as "12a", returns ""
		' without calling the API.
		If Not String.IsNullOrEmpty(strMacPacSONumber) AndAlso Integer.TryParse(strMacPacLineNumber, nMacPacLineNumber) Then
			'Get MacPac part number, description and last maintenance info for the existing line
			Dim oResults As Object = Nothing
			Dim oData As Object = Nothing

			oResults = API_Milenix_GetMacPacOrderData(oWindow.LibraryObject, strMacPacSONumber, nMacPacLineNumber)
			If oResults IsNot Nothing Then
				oData = JSON_GetFirstValueByKey("GetMacPacOrderDataResult", oResults)
				' Only an array result counts, and only its first element is read.
				If oData IsNot Nothing AndAlso oData.GetType() Is GetType(Object()) AndAlso oData.Length > 0 Then
					Dim o As Object
					Dim strPartNumber As String
					Dim strDescription As String
					Dim strLastMaintenance As String
					Dim strLastMaintenanceUser As String
					If oData(0) IsNot Nothing Then
						strPartNumber = ""
						strDescription = ""
						strLastMaintenance = ""
						strLastMaintenanceUser = ""
						o = Nothing

						o = JSON_GetFirstValueByKey("PartNumber", oData(0))
						If o IsNot Nothing Then strPartNumber = o.ToString()

						o = JSON_GetFirstValueByKey("Description", oData(0))
						If o IsNot Nothing Then strDescription = o.ToString()

						o = JSON_GetFirstValueByKey("LastMaintenance", oData(0))
						If o IsNot Nothing Then strLastMaintenance = o.ToString()

						o = JSON_GetFirstValueByKey("LastMaintenanceUser", oData(0))
						If o IsNot Nothing Then strLastMaintenanceUser = o.ToString()

						' Missing keys become empty fields, so part "P1" with nothing else gives
						' "P1|||".
						strReturn = strPartNumber & "|" & strDescription & "|" & strLastMaintenance & "|" & strLastMaintenanceUser
					End If
				End If
			End If
		End If
		Return strReturn
	End Function
	Public Shared Function UserTimeStamp(oLibrary As WeltaRia.AVSALibrary) As String

		Dim strUser As String = ""
		Dim strLabel As String = ""

		If oLibrary.UserObject IsNot Nothing AndAlso oLibrary.UserObject.UserName IsNot Nothing Then
			strUser = oLibrary.UserObject.UserName
		End If

		' The space is added only when a user name exists, so an anonymous stamp has no leading
		' space.
		If strUser <> "" Then
			strUser = strUser & " "
		End If

		UserTimeStamp = strUser & GetDateTime(oLibrary, True, strLabel, Nothing).ToString

		' Any text left in strLabel after GetDateTime is appended after a space.
		If strLabel <> "" Then
			UserTimeStamp += " " & strLabel
		End If

	End Function
	Public Shared Function GetPriceBookID(oLibrary As WeltaRia.AVSALibrary) As Integer
		' Returns 0 when there is no library or quote.
		If oLibrary IsNot Nothing AndAlso oLibrary.Quote IsNot Nothing Then
			Return oLibrary.Quote.PriceBook
		End If
		Return 0
	End Function
#End Region

End Class
