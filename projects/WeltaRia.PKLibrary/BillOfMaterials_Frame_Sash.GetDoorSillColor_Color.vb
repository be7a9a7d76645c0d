Option Explicit On


Imports ADO
Imports System.Math

Imports ZALDETIA.Data
Imports ZALDETIA.Data.DataFiles
Imports ZALDETIA.Data.StdUtils
Imports ZALDETIA.Data.Settings
Imports ZALDETIA.Language
Imports ZALDETIA.DataAccess
Imports ZALDETIA.BOMProcessing

''' <summary>
''' This class contains the items for a Bill of Materials Table
''' </summary>
Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary

    Private Function GetDoorSillColor_Color(ByVal strDoorSillColor As String) As String
        Dim ReturnValue As String = strDoorSillColor       'if nothing works

        If strDoorSillColor = "Mill Finish" Then
            ReturnValue = "Mill"
        Else
            ReturnValue = Replace(strDoorSillColor, "Anodized", "")
            ' Trim drops the space left where "Anodized" was cut, so "Bronze Anodized" gives
            ' "Bronze"; text without "Anodized" comes back only trimmed.
            ReturnValue = Trim(Replace(strDoorSillColor, "Anodized", ""))
        End If

        'send back the string representing the color of the threshold
        Return ReturnValue
    End Function

    Private Function GetDoorSillColor_FinishType(ByVal strDoorSillColor As String) As String
        ' Finishes that are neither "Mill Finish" nor anodized are returned unchanged as their
        ' own finish type.
        Dim ReturnValue As String = strDoorSillColor       'if nothing works

        If strDoorSillColor = "Mill Finish" Then
            ReturnValue = "Mill"
        ElseIf strDoorSillColor.Contains("Anodized") Then
            ReturnValue = "Anodized"
        End If

        'send back the string representing the finish type of the threshold
        Return ReturnValue
    End Function

End Class
