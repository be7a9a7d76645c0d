' Adds report instructions, route codes and leadtimes to a window's multilevel bill of materials,
' keyed by the instruction names each production report looks for. Most routines handle the parts
' of one assembly and then call themselves for every child assembly that enumerating a
' MultilevelBom yields, so a single call on the root covers the whole tree. Parts are selected by
' reading instructions such as Profile, Part Type, Part Class and Description that must already be
' on them, and results are written through AddNewPartInstruction, AddNewAssemblyInstruction and
' the shared BOM_AddRouteCodes. The last routine works per window instead, tagging only the first
' root assembly with the department that releases it.
Imports WeltaRia.VSACommon
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

    Private Sub Add_1318W_SwingScreenAssemblyPartsList(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom)
        '****************************************************
        'For 1318W - Swing Screen Assembly Parts List
        '****************************************************
        Dim sVisualIndicator As String = oWindow.VisualIndicator

        ' The instruction text is the fixed prefix "75 " plus the assembly name, so assembly
        ' "Sash" yields "75 Sash" on every part it tags.
        Dim sInstruction As String = ""
        sInstruction = "75 " & oAssembly.Name

        If sInstruction <> "" Then
            ' The assembly-level header names the unit by its visual indicator, so indicator "A"
            ' gives "Unit A".
            AddNewAssemblyInstruction(oAssembly, "1318W - Swing Screen Assembly Parts List", "Unit " & oWindow.VisualIndicator.ToString)

            ' The sort counter starts again at zero on each recursive call, so "Sort Parts" orders
            ' parts within their own assembly only.
            Dim iPartCounter As Integer = 0
            For Each Part As MultilevelBomPart In oAssembly.Parts
                Dim sProfile As String = GetInstructionValues(Part.Instructions.Item("Profile"))
                ' Paint parts (profile BPT) are left off this list, the same rule
                ' CheckIfPartIsNormallyOnReports applies by default.
                If sProfile = "BPT" Then
                    Continue For
                End If

                ' Parts that already carry this instruction are skipped, so running the routine
                ' again does not add sort keys or list entries a second time.
                If Part.Instructions.Item("1318W - Swing Screen Assembly Parts List") Is Nothing Then
                    If Not Part.ID = "Bradedor Labor" And Not Part.ID = "Bradedor Overhead" Then
                        Dim sElevProfile As String = ""

                        If Part.Instructions.Item("Profile") IsNot Nothing Then
                            ' Parts with a profile get a key built from assembly and profile, e.g.
                            ' assembly "Sash" with profile "MW116" gives "E-Sash-MW116"; parts
                            ' without one all share the key "F".
                            sElevProfile &= "E-" & oAssembly.Name
                            sElevProfile &= "-" & Part.Instructions.Item("Profile").Value

                        ElseIf Part.Instructions.Item("Profile") Is Nothing Then
                            sElevProfile &= "F"

                        End If

                        'For Sorting
                        AddNewPartInstruction(Part, "Part Type Sort", sElevProfile)
                        AddNewPartInstruction(Part, "Sort Parts", iPartCounter)
                        iPartCounter = iPartCounter + 1
                        AddNewPartInstruction(Part, "1318W - Swing Screen Assembly Parts List", sInstruction)

                    End If
                End If
            Next

        End If

        ' Child assemblies are visited whether or not this level produced any entries.
        For Each SubAssembly As MultilevelBom In oAssembly
            Add_1318W_SwingScreenAssemblyPartsList(oWindow, SubAssembly)
        Next
        '****************************************************
    End Sub

    Private Sub Add_1296W_Roll_Form_Tenoning_Parts_List(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom)
        '****************************************************
        'For 1296W - Roll Form Tenoning Parts List
        '****************************************************
        Dim sThisProductionLine As String = GetProductionLine_Units_Wood(oWindow, "Unit")
        Dim sProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)

        Dim sUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)

        If sThisProductionLine = "Casement Assembly" Then
            Dim Test As Object = oAssembly.Name

            ' Inside this branch the line is always "Casement Assembly", so the first Or is True
            ' and the test reduces to whether the assembly name contains "PDL". Leaving here also
            ' skips the recursion below, so nothing under a PDL assembly is processed.
            If (Not sThisProductionLine = "Sliding Window Assembly" Or Not sUnitType = "Majesta") And oAssembly.Name.Contains("PDL") Then Exit Sub

            For Each Part As MultilevelBomPart In oAssembly.Parts
                Dim sPartClass As String = GetInstructionValues(Part.Instructions.Item("Part Class"))
                Dim sProfile As String = GetInstructionValues(Part.Instructions.Item("Profile"))
                Dim sPartOrientation As String = GetInstructionValues(Part.Instructions.Item("Part Orientation"))
                Dim sCutLength As String = GetInstructionValues(Part.Instructions.Item("Cut Length"))
                Dim sPartLength As String = GetInstructionValues(Part.Instructions.Item("Part Length"))
                Dim sPartSortCode As String = GetInstructionValues(Part.Instructions.Item("Part Type Sort"))
                Dim sPartType As String = GetInstructionValues(Part.Instructions.Item("Part Type"))
                ' Only cladding parts get the roll form tenoning entries; the other values read
                ' above do not affect the outcome.
                If sPartType.Contains("Cladding") Then
                    Dim colRoute As System.Collections.ArrayList = oAssembly.Routing
                    AddNewPartInstruction(Part, "1296W - Roll Form Tenoning Parts List", "Roll Form Cladding Tenoning")
                    AddNewPartInstruction(Part, "1269W - Tenoning Part Label", "Roll Form Cladding Tenoning")
                    ' Route code 208 and the two-day leadtime are added once for each cladding
                    ' part found, with no check for an existing route code as the jambliner
                    ' routine uses.
                    CSSharedFunctions.BOM_AddRouteCodes(colRoute, "Bradedor Casement Roll Form Cladding", 208)
                    AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Roll Form Cladding", 2)
                End If

            Next
        End If

        ' Recursion runs for every production line, but child assemblies only receive entries when
        ' the line is "Casement Assembly".
        For Each SubAssembly As MultilevelBom In oAssembly
            Add_1296W_Roll_Form_Tenoning_Parts_List(oWindow, SubAssembly)
        Next
        '****************************************************
    End Sub

    Private Sub Add_1345W_RadiusJamblinerPartsList(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom)
        '****************************************************
        'For 1345W - Radius Jambliner Parts List
        '****************************************************
        If oAssembly.Name = "Jambliner" Then
            Dim sUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
            Dim bSashKit As Boolean = CSSharedFunctions.CC_IsSashKit(oWindow)
            Dim sVisualIndicator As String = oWindow.VisualIndicator
            Dim sInstructionPrefix As String = "Unit Jambliner"

            ' Sash kits and jambliner-only orders are marked as loose jambliners; all others count
            ' as part of a unit.
            If bSashKit Or sUnitType = "Jambliner Only" Then
                sInstructionPrefix = "Loose Jambliner"
            End If

            For Each Part As MultilevelBomPart In oAssembly.Parts
                ' The prefix and visual indicator are joined with no separator, so "Unit
                ' Jambliner" with indicator "A" becomes "Unit JamblinerA".
                AddNewPartInstruction(Part, "1345W - Radius Jambliner Parts List", sInstructionPrefix & sVisualIndicator)
            Next

            ' The route check keeps route code 127 and its three-day leadtime from being added
            ' twice to the same assembly.
            If oAssembly.Name = "Jambliner" And Not CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Radius and Direct Set Sub Assembly") Then
                Dim zaldetia_Routes As System.Collections.ArrayList = oAssembly.Routing
                CSSharedFunctions.BOM_AddRouteCodes(zaldetia_Routes, "Bradedor Radius and Direct Set Sub Assembly", 127)
                AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Radius and Direct Set Sub Assembly", 3)
            End If
        End If

        For Each SubAssembly As MultilevelBom In oAssembly
            Add_1345W_RadiusJamblinerPartsList(oWindow, SubAssembly)
        Next
        '****************************************************
    End Sub

    Private Sub Add_1346M_SkidBoardPartsList(ByVal Common As WeltaRia.AVSACommon, ByVal oAssembly As TormeVex.MultilevelBom)
        'For 1346M - Skid Board Parts List
        Dim bContainsVinyl As Boolean = False

        ' One vinyl window anywhere in the order enables skid board tagging for the whole BOM
        ' tree; the scan is repeated at each level of recursion.
        For Each oWindow As AWindow In Common.Windows
            If CSSharedFunctions.CC_IsVinyl(oWindow) Then bContainsVinyl = True
        Next

        ' Returning here also skips the recursion, which is consistent because every level would
        ' reach the same answer.
        If bContainsVinyl = False Then Exit Sub

        For Each Part As MultilevelBomPart In oAssembly.Parts
            Dim sPartType As String = GetInstructionValues(Part.Instructions.Item("Part Type"))
            If sPartType.Contains("Skid Board") Then
                AddNewPartInstruction(Part, "1346M - Skid Board Parts List", "Parts")

                ' Route code 188 goes on the assembly that holds the skid board and is added once
                ' per matching part.
                CSSharedFunctions.BOM_AddRouteCodes(oAssembly.Routing, "Manawa Accessories 2", 188)
            End If
        Next

        For Each SubAssembly As MultilevelBom In oAssembly
            Add_1346M_SkidBoardPartsList(Common, SubAssembly)
        Next
    End Sub

    ''' <summary>
    ''' Works on one part that the caller passes in and does not recurse; only the part argument is
    ''' used.
    ''' </summary>
    Private Sub Add_1374M_HalfScreen_CutPartsList(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom, ByVal oPart As TormeVex.MultilevelBomPart, ByVal strProductionLine As String)

        Dim sProfile As String = GetInstructionValues(oPart.Instructions.Item("Profile"))

        'only for Screen Receievers

        If Not oPart.Description.Contains("Screen Receiver") Then Exit Sub

        ' Both conditions must hold: a description containing "Screen Receiver" and profile MW116.
        If Not sProfile = "MW116" Then Exit Sub

        Dim sInstruction As String = "100 - Half Screen Receiver"
        ' The instruction is built and added to the part's collection directly instead of through
        ' AddNewPartInstruction.
        Dim oNewInstruction As New TormeVex.MultilevelBomInstruction("1374M - Half Screen Cut Parts List", sInstruction)
        oPart.Instructions.Add(oNewInstruction)

    End Sub

    Private Function CheckIfPartIsNormallyOnReports(ByVal oPart As MultilevelBomPart) As Boolean
        ' The single-argument form excludes paint parts by default.
        Return CheckIfPartIsNormallyOnReports(oPart, True)
    End Function

    ''' <summary>
    ''' Returns False for labor, overhead and expensed parts, for BPT paint parts when bExcludePaint
    ''' is True, and for place holder parts; every other part counts as normally reported.
    ''' </summary>
    Private Function CheckIfPartIsNormallyOnReports(ByVal oPart As MultilevelBomPart, bExcludePaint As Boolean) As Boolean
        'Exclude Labor and Overhead
        If oPart.ID.StartsWith("Labor") Or
                oPart.ID.StartsWith("Bradedor Labor") Or
                oPart.ID.StartsWith("Manawa Labor") Or
                oPart.ID.StartsWith("Bradedor Overhead") Or
                oPart.ID.StartsWith("Manawa Overhead") Or
                oPart.ID.StartsWith("ExpensedParts") Then
            ' The tests are StartsWith, so an ID such as "Bradedor Labor 2" is excluded as well,
            ' while an ID with these words later in it is kept.
            Return False
        End If

        ' Passing False keeps BPT paint parts in, for callers that do report paint.
        If bExcludePaint Then
            'Exclude Paint Parts
            Dim sProfile As String = GetInstructionValues(oPart.Instructions.Item("Profile"))
            If sProfile = "BPT" Then Return False
        End If

        'Exclude Place Holder Parts
        If GetInstructionValues(oPart.Instructions.Item("Part Class")).Contains("(Place Holder)") Then Return False

        Return True

    End Function

    ''' <summary>
    ''' Common is typed Object, so Windows, windows and multilevelBOM are resolved by late binding
    ''' at run time.
    ''' </summary>
    Private Sub AddReleaseDepartmentInstruction(ByVal Common As Object)
        For x As Integer = 0 To Common.Windows.Count() - 1

            ' The wood production line is the default department, kept for complete units and for
            ' components not recognized below.
            Dim sVSAProductionLine As String = GetProductionLine_Units_Wood(Common.windows(x), "Unit")

            Dim strProductionLine As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(x), "Unit", "Unit Type", True)
            Dim strUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(x), "Unit", "Replacement Item", True)
            ' A complete unit with a non-empty Replacement Item takes that value instead, so it is
            ' then treated like a component order below.
            If strProductionLine = "Complete Unit" And strUnitType.Length > 0 Then strProductionLine = strUnitType

            If strProductionLine <> "Complete Unit" Then
                Dim strComponent As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(x), "Unit", "Component Part Type", True)

                If strComponent = "Hardware" Or
                strComponent = "Exterior Casing/Accessories" Or
                strComponent = "Interior Casing/Accessories" Or
                strComponent = "Extension Jambs" Or
                strComponent = "Weatherstrip" Or
                strComponent = "Frame Components" Or
                strComponent = "Sash Components" Or
                strComponent = "ADA Ramp Kit" Or
                strComponent = "Other Component" Then

                    Dim strPDLComponent As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(x), "Unit", "Component Part", True)

                    ' Interlocks, interlock covers and astragals keep the production-line
                    ' department; any other part of these component types goes to Parts Packaging.
                    Select Case strPDLComponent
                        Case "Interlock", "Interlock Cover", "Astragal"
                            'do nothing
                        Case Else
                            sVSAProductionLine = "Parts Packaging"
                    End Select
                ElseIf strComponent = "PDL Kit" Then
                    sVSAProductionLine = "PDL Packaging"
                End If

                ' Glass Only orders and stand-alone glass components are set to Glass after the
                ' component checks, so Glass wins over either packaging result.
                If strProductionLine = "Glass Only" Then sVSAProductionLine = "Glass"

                'If it is a standalone window or component part and it is glass then show instruction
                If CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(Common.windows(x)) Then
                    sVSAProductionLine = "Glass"
                End If
                '****************************************************

            End If

            ' Only the first root assembly of each window receives the Release Department
            ' instruction; windows with an empty BOM get none.
            If Common.windows(x).multilevelBOM.count > 0 Then
                Dim oAssembly As MultilevelBom = Common.windows(x).multilevelBOM(0)

                If Not oAssembly Is Nothing Then AddNewAssemblyInstruction(oAssembly, "Release Department", sVSAProductionLine)
            End If
        Next
    End Sub

End Class
