' Builds screen-related bill-of-materials text and parts for a window.
' GetScreenPurchaseDescription walks a screen part's instruction list and joins selected values
' into one comma-separated purchase description. AddScreenAstragal reads the window's screen
' answer and screen color, and adds an aluminum extrusion part with its own instruction list to
' the given assembly. The two methods share no state and can be called in either order.
Option Strict Off
Option Explicit On

Imports Paradigm
Imports VB = Microsoft.VisualBasic
Imports ZALDETIA.Tools
Imports ZALDETIA.Debug
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.DataAccessInterface
Imports WeltaRia.PKLibrary.CSSharedFunctions
Partial Public Class BillOfMaterials_Screens : Inherits VSAPKLibrary

#Region "Screens"

#Region "Helper Functions"

    ''' <summary>
    ''' The text is built in the list's own order, and names not matched below add nothing. "Product
    ''' Type" is the only field appended without a leading comma, so the text starts cleanly only
    ''' when that instruction comes before the others; an empty list returns "".
    ''' </summary>
    Private Function GetScreenPurchaseDescription(ByVal oScreenAssembly As MultilevelBom, ByVal oScreenPartInstructionList As MultilevelBomInstructionList, ByVal bIsVinyl As Boolean) As String
        Dim strPurchaseDescription As String = ""
        For Each oInstruction As MultilevelBomInstruction In oScreenPartInstructionList
            Select Case oInstruction.Name
                Case "Product Type"
                    strPurchaseDescription &= oInstruction.Value
                Case "Screen"
                    strPurchaseDescription &= "," & oInstruction.Value
                    ' The suffix depends on the assembly's name, not on any instruction, so it is
                    ' added right after the screen value.
                    If oScreenAssembly.Name = "Screen - w/Astragal" Then
                        strPurchaseDescription &= " w/Astragal"
                    End If
                Case "Screen Location"
                    ' An "N/A" location adds nothing, not even a separator.
                    If oInstruction.Value = "N/A" Then
                    Else
                        strPurchaseDescription &= "," & oInstruction.Value
                    End If
                Case "Screen OSM Width (Fractional Inches)"
                    strPurchaseDescription &= ",OSM Width: " & oInstruction.Value
                Case "Screen OSM Height (Fractional Inches)"
                    strPurchaseDescription &= ",OSM Height: " & oInstruction.Value
                Case "Screen Color"
                    ' Known color names get a bracketed code after the name, and unknown names are
                    ' copied as they are.
                    Select Case oInstruction.Value
                        Case "Coal Black" : strPurchaseDescription &= "," & oInstruction.Value & " (L48)"
                        Case "Beige" : strPurchaseDescription &= "," & oInstruction.Value & " (A29)"
                        Case "Truffle" : strPurchaseDescription &= "," & oInstruction.Value & " (B28)"
                        Case "Rustic" : strPurchaseDescription &= "," & oInstruction.Value & " (R46)"
                        Case "White" : strPurchaseDescription &= "," & oInstruction.Value & " (C01)"
                        Case "Sand" : strPurchaseDescription &= "," & oInstruction.Value & " (A22)"
                        ' For vinyl, Black and Bronze are replaced by other named colors with
                        ' codes: Black becomes ",Coal Black (L48)". Otherwise the bare name is
                        ' appended.
                        Case "Black" : If bIsVinyl Then strPurchaseDescription &= ",Coal Black (L48)" Else strPurchaseDescription &= "," & oInstruction.Value
                        Case "Bronze" : If bIsVinyl Then strPurchaseDescription &= ",Truffle (B28)" Else strPurchaseDescription &= "," & oInstruction.Value
                        Case Else : strPurchaseDescription &= "," & oInstruction.Value
                    End Select
                Case "Crossbar Location (Fractional Inches)"
                    ' As with location, "N/A" leaves the crossbar field out entirely.
                    If oInstruction.Value = "N/A" Then
                    Else
                        strPurchaseDescription &= ",Crossbar Location: " & oInstruction.Value
                    End If
                Case "Mesh Type"
                    strPurchaseDescription &= ",Mesh: " & oInstruction.Value
            End Select
        Next
        Return strPurchaseDescription
    End Function

    ''' <summary>
    ''' Adds at most one loose astragal part to oAssembly. The strScreenColor argument is not read,
    ''' and the function always returns Nothing, so callers get no value from it.
    ''' </summary>
    Private Function AddScreenAstragal(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal strProductSequence As String, ByVal strScreenColor As String) As String

        ' The screen answer is used only to skip windows that have no screen.
        Dim strReturn As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")

        Dim strScreenPartColor As String = GetSpeciesFinishColorDescription(oWindow, "Screen", "", True).Color
        ' Falls back to the Species-Finish-Color question when the color lookup gives an empty
        ' color.
        If strScreenPartColor = "" Then strScreenPartColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Color", True, "")

        ' No part is added without a color or when the screen answer is "No Screen" or "No Screen
        ' - No Prep".
        If strScreenPartColor <> "" And strReturn <> "No Screen" And strReturn <> "No Screen - No Prep" Then

            ' Each property comes from its own lookup call with the same arguments.
            Dim strScreenPartFinish As String = GetSpeciesFinishColorDescription(oWindow, "Screen", "", True).Finish
            Dim strScreenPartColorCode As String = GetSpeciesFinishColorDescription(oWindow, "Screen", "", True).ColorCode
            Dim strScreenPartColorAbbreviation As String = GetSpeciesFinishColorDescription(oWindow, "Screen", "", True).ColorAbbreviation
            Dim strScreenPartColorQA As String = GetSpeciesFinishColorDescription(oWindow, "Screen", "", True).Color_QA
            ' "Vendor Finish" is stored under the specific finish name written below.
            If strScreenPartFinish = "Vendor Finish" Then
                strScreenPartFinish = "70% Fluoropolymer"
            End If

            Dim sngOSMHeight As Single = CustomValue("ReturnScreenOSMH", oWindow.ParentCommon, oWindow)

            Dim oInstructionList As MultilevelBomInstructionList
            oInstructionList = New MultilevelBomInstructionList

            Dim strPartDescription As String = ""

            Dim sngCutLength As Single = sngOSMHeight
            ' Sliding doors size the astragal from the sash rather than the screen. For example, a
            ' sash OSM height of 80 gives a cut length of 80.34375.
            If strProductSequence.Contains("Sliding Doors") Then
                Dim sngSashOSMHeight As Single = CustomValue("CalculateSashOSMHeight", oWindow.ParentCommon, oWindow)
                sngCutLength = sngSashOSMHeight + 0.34375
            End If

            strPartDescription = BOM_CreatePartDescription("Screen Astragal", "", strScreenPartColor, "", False)
            oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            ' The Single is turned into text with CStr, so its format follows the current culture.
            oInstructionList.Add(New MultilevelBomInstruction("Cut Length", CStr(sngCutLength)))
            oInstructionList.Add(New MultilevelBomInstruction("Color", strScreenPartColor))
            oInstructionList.Add(New MultilevelBomInstruction("Finish Type", strScreenPartFinish))
            oInstructionList.Add(New MultilevelBomInstruction("Milenix Color Code", strScreenPartColorCode))
            oInstructionList.Add(New MultilevelBomInstruction("Color Abbreviation", strScreenPartColorAbbreviation))
            oInstructionList.Add(New MultilevelBomInstruction("Color_QA", strScreenPartColorQA))
            oInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Screen Astragal"))
            oInstructionList.Add(New MultilevelBomInstruction("Loose Screen Astragal", "Yes"))
            ' Adds quantity 1 of M1255 with the description and instructions built above.
            CreatePartByLookup(oAssembly, "Aluminum Extrusion", "M1255", "M1255", strPartDescription, 1, strScreenPartColor, "Screen Astragal", strProductSequence, oInstructionList, Nothing)
        End If

        Return Nothing

    End Function

#End Region

#End Region

End Class
