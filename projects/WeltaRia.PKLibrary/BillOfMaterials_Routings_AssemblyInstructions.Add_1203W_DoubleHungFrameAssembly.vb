' Walks a window's multilevel BOM assembly tree and tags qualifying parts with a sort key, a
' running sequence number and the double hung frame assembly step text. The step text is picked
' from the assembly name, prefixed with a step number (10 frame, 20 sash, 25 jambliner or tracks,
' 50 exterior casing, 60 extension jambs, 70 mull, 75 screen), and filled from instruction and
' question values. Assemblies matching none of these tag no parts, but the recursion at the end
' still visits their child assemblies. Some parts are skipped, and some are sent to a ship loose
' list instead.
Imports WeltaRia
Imports TormeVex
Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

    'Business Rule 8.3 Subject 3.030 on 8.9.2010 PBI #0001412
    Private Sub Add_1203W_DoubleHungFrameAssembly(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        'get the instruction values for the assembly passed in
        Dim sBoxSize As String = GetInstructionValues(oAssembly.Instructions("Box Size"))
        Dim ssOSMW As String = GetInstructionValues(oAssembly.Instructions("Sash OSM Width (Fractional Inches)"))
        Dim ssOSMH As String = GetInstructionValues(oAssembly.Instructions("Sash OSM Height (Fractional Inches)"))
        Dim sMillTreatment As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
        Dim bIsSashKit As Boolean = CSSharedFunctions.CC_IsSashKit(oWindow)
        Dim sProductTreeName As String = CSSharedFunctions.CustomString("ReturnProductTreeName", Nothing, oWindow)
        Dim sJambsApplied As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied", True, "")
        Dim bRadiusWindow As Boolean = CSSharedFunctions.CC_IsRadiusInSquareOut(oWindow)
        Dim sRadius As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Radius Blind Stop/Casing", True, "")
        Dim sText As String
        Dim sExteriorCaseType As String
        Dim sJambDepth As String
        Dim LoOverall_Unit_Dimension_Width As String
        Dim LoOverall_Unit_Dimension_Height As String

        ' An empty sText marks an assembly with no matching step, and the part loop below is
        ' skipped for it.
        sText = ""
        'get the instruction text pertinent to the assembly
        If oAssembly.Name.Contains("Frame") Then
            ' Tests run in order, so a name containing both "Frame" and "Sash" gets the frame
            ' step; a Box Size of "24 x 36" gives "10 Frame - Frame Size 24 x 36".
            sText = "10 Frame - " & "Frame Size " & sBoxSize
        ElseIf oAssembly.Name.Contains("Sash") Then
            sText = "20 " & oAssembly.Name & " - " & "Sash OSM " & ssOSMW & " X " & ssOSMH
        ElseIf oAssembly.Name.Contains("Jambliner") Or oAssembly.Name = "Slider Window Tracks" Then
            sText = "25 " & oAssembly.Name
        ElseIf oAssembly.Name = "Exterior Casing/Accessories" Then
            sExteriorCaseType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
            sText = "50 " & oAssembly.Name & " -  " & sExteriorCaseType
            ' Overall unit dimensions are read only for the exterior casing assembly and appended
            ' after the casing type.
            LoOverall_Unit_Dimension_Width = GetInstructionValues(oAssembly.Instructions("Overall Unit Dimension Width (Fractional Inches)"))
            LoOverall_Unit_Dimension_Height = GetInstructionValues(oAssembly.Instructions("Overall Unit Dimension Height (Fractional Inches)"))
            sText = sText & ", Overall Unit Dimension: " & LoOverall_Unit_Dimension_Width & " X " & LoOverall_Unit_Dimension_Height
        ElseIf oAssembly.Name.Contains("Extension Jambs") Then
            sJambDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
            sText = "60 " & oAssembly.Name & " -  " & sJambDepth

        ElseIf oAssembly.Name.StartsWith("Mull") Then
            sText = "70 " & oAssembly.Name
        ElseIf oAssembly.Name.Contains("Screen") Then
            sText = "75 " & oAssembly.Name & ""
        End If
        If sText <> "" Then
            'get the parts in the assembly
            Dim oPart As MultilevelBomPart
            Dim nCount As Integer
            ' The count is local to each call, so numbering restarts at 0 for every assembly and
            ' rises only for parts that actually get tagged.
            nCount = 0
            For Each oPart In oAssembly.Parts
                If oAssembly.Name = "Exterior Casing/Accessories" AndAlso GetInstructionValues(oPart.Instructions("Ship Loose")) = "Yes" Then
                    Continue For
                End If
                ' This depends only on the assembly, so a field mull assembly tags none of its
                ' parts.
                If oAssembly.Name.Contains("Mull") AndAlso CStr(GetInstructionValues(oAssembly.Instructions("Mull Type"))) = "FieldMull" Then
                    Continue For
                End If
                ' For bay or bow products whose jambs are not applied, extension jamb parts go to
                ' the ship loose list rather than the frame assembly step.
                If oAssembly.Name.Contains("Extension Jambs") And sJambsApplied = "No" And (sProductTreeName.Contains("Bay") = True Or sProductTreeName.Contains("Bow") = True) Then
                    AddNewPartInstruction(oPart, "1207W - Ship Loose Parts List", "10 - Extension Jambs")
                    Continue For
                End If

                ' And binds tighter than Or, so with a radius blind stop any Blindstop part is
                ' skipped, and jamb head, sill or side parts are skipped unless their description
                ' contains "Extension".
                If sRadius = "Yes" AndAlso (oPart.Description.Contains("Extension") = False And (oPart.Description.Contains("Jamb Head") Or oPart.Description.Contains("Jamb Sill") Or oPart.Description.Contains("Jamb Left Side") Or oPart.Description.Contains("Jamb Right Side")) Or oPart.Description.Contains("Blindstop")) Then
                    Continue For
                End If
                'add the instructions to the parts

                If oPart.ID = "Bradedor Labor" Or oPart.ID = "Bradedor Overhead" Then  '0001421 09.16.2010
                Else
                    Dim sPartProfile As String = GetInstructionValues(oPart.Instructions("Profile"))
                    ' Parts whose profile is "BPT" get none of the three tags.
                    If Not sPartProfile = "BPT" Then
                        Dim sSortOrder As String = ""

                        If Not oPart.Instructions("Profile") Is Nothing Then
                            ' Only the exact name "Frame" sorts in group A, so a frame assembly
                            ' with any other name falls to group E.
                            If oAssembly.Name = "Frame" Then
                                sSortOrder = sSortOrder & "A-" & oAssembly.Name
                            ElseIf oAssembly.Name.Contains("Extension Jamb") Then
                                sSortOrder = sSortOrder & "B-" & oAssembly.Name
                            ElseIf oAssembly.Name = "Exterior Casing/Accessories" Or oAssembly.Name = "Interior Casing/Accessories" Then
                                sSortOrder = sSortOrder & "C-" & oAssembly.Name
                            ElseIf oAssembly.Name.Contains("Mull ") Then
                                sSortOrder = sSortOrder & "D-" & "Mull Components"
                            Else
                                sSortOrder = sSortOrder & "E-" & oAssembly.Name
                            End If
                            ' A Frame part with profile "Head" gets the sort key "A-Frame-Head".
                            sSortOrder = sSortOrder & "-" & oPart.Instructions("Profile").Value
                        ElseIf oPart.Instructions("Profile") Is Nothing Then
                            ' Parts without a Profile instruction get the bare key "F".
                            sSortOrder = sSortOrder + "F"
                        End If
                        AddNewPartInstruction(oPart, "Part Type Sort", sSortOrder)
                        ' The number is written before the increment, so the first tagged part in
                        ' an assembly gets "0".
                        AddNewPartInstruction(oPart, "Sort Parts", CStr(nCount))
                        nCount = nCount + 1
                        AddNewPartInstruction(oPart, "1203W - Double Hung Frame Assembly", sText)
                    End If
                End If
            Next
        End If
        Dim oMultilevelBom As MultilevelBom
        ' Each child assembly is processed by its own call, with its own step text and its own
        ' count.
        For Each oMultilevelBom In oAssembly
            Call Add_1203W_DoubleHungFrameAssembly(oWindow, oMultilevelBom)
        Next
    End Sub

End Class
