' *******************************************************************************************************
' Custom BillOfMaterials.vb functions
' Dated: 1 Nov 2004
' These are custom functions that are made specially for this BOM file.
' They include Status Messages, Individual Quantity calculations etc..
' *******************************************************************************************************


' *******************************************************************************************************
' This part of the class has been sorted alphabetically by Procedure Name. 
' *******************************************************************************************************

Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

#Region "ProcedureWood"

    ''' <summary>
    ''' Returns the unit profile with its series prefix. Profiles of other series come back
    ''' unchanged.
    ''' </summary>
    Private Function WoodAddExtensionJambParts_GetUnitProfileWithPrefix(ByVal oWindow As AWindow) As String
        Dim unitProfile As String = GetQuestionCurrentStringValue(oWindow, "Unit", "Profile", True)
        Dim UnitCladProfile As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile")
        Select Case unitProfile
            ' An empty profile is returned as is, with no prefix.
            Case ""
            Case Else
                ' This test must stay ahead of the plain Heritage branch so a clad Heritage
                ' unit gets "C", e.g. "40" becomes "C40", not "W40".
                If oWindow.SeriesName = "Classic Series" Or (oWindow.SeriesName = "Heritage Series" And UnitCladProfile = "Yes") Then
                    unitProfile = "C" & unitProfile
                ElseIf oWindow.SeriesName = "Heritage Series" Then
                    unitProfile = "W" & unitProfile
                ElseIf oWindow.SeriesName = "Ultra Series" AndAlso Not unitProfile.StartsWith("U") Then
                    unitProfile = "U" & unitProfile
                End If
        End Select
        Return unitProfile
    End Function

#End Region

End Class
