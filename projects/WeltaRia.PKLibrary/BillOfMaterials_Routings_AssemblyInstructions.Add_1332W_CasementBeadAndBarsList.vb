' Walks a window's multilevel bill-of-materials tree and tags glazing bead, bead holder, impact
' bracket and PDL bar parts with a step for the 1332W casement bead and bars list. The single
' recursive method picks a step text for each assembly from its name and records a unit header on
' that assembly. It then stamps each qualifying part with a sort group, a running sort index and
' the step before descending into every child assembly.
Imports TormeVex
Imports WeltaRia.VSAPKLibrary
Imports ZALDETIA.WindowClass
Imports ZALDETIA.Interface
Imports WeltaRia.PK2
Imports WeltaRia.PK3
Imports System.Windows.Forms

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions : Inherits VSAPKLibrary
#Region "Main Procedure"
#Region "Procedures/"
#Region "Get Step Values"
#Region "Get Line Values-Casement"
#Region "Add 1332W Casement Bead And Bars List"

    ''' <summary>
    ''' Recursive: callers pass the top assembly, and each descendant is reached through the loop at
    ''' the end.
    ''' </summary>
    Private Sub Add_1332W_CasementBeadAndBarsList(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As MultilevelBom)
        Dim BoxSize As String = GetInstructionValues(oAssembly.Instructions("Box Size"))
        Dim BeadLengthV As String
        Dim BeadLengthH As String
        Dim BarLengthV As String
        Dim BarLengthH As String
        BarLengthV = GetInstructionValues(oAssembly.Instructions("Sash OSM Width (Fractional Inches)"))
        BarLengthH = GetInstructionValues(oAssembly.Instructions("Sash OSM Height (Fractional Inches)"))
        Dim GlassWidth As String = GetInstructionValues(oAssembly.Instructions("Actual Glass Width (Fractional Inches)"))
        Dim GlassHeight As String = GetInstructionValues(oAssembly.Instructions("Actual Glass Height (Fractional Inches)"))
        Dim GlassSize As String = GetInstructionValues(oAssembly.Instructions("Glass OSM"))
        Dim VisInd As String = oWindow.VisualIndicator
        Dim StepInstruction As String = ""
        ' Sash and Hardware assemblies get step "20 Glazing Bead" whether or not the parent lookup
        ' succeeds. PDL assemblies get "80 " plus their own name, e.g. "80 Interior PDL Bars". Any
        ' other assembly gets no step, and its parts are left untouched.
        If oAssembly.Name.Contains("Sash") Or oAssembly.Name = "Hardware" Then
            Dim oSashAssembly As MultilevelBom
            oSashAssembly = CSSharedFunctions.BOM_GetParentAssembly(oWindow.ParentCommon, oAssembly)
            ' The parent lookup can yield Nothing, so it is checked before its name is read.
            If Not oSashAssembly Is Nothing Then
                If oSashAssembly.Name.Contains("Sash") Then
                    BarLengthV = GetInstructionValues(oSashAssembly.Instructions("Sash OSM Width (Fractional Inches)"))
                    BarLengthH = GetInstructionValues(oSashAssembly.Instructions("Sash OSM Height (Fractional Inches)"))
                    StepInstruction = "20 Glazing Bead"
                End If
            End If
            If StepInstruction = "" Then
                StepInstruction = "20 Glazing Bead"
            End If
        ElseIf oAssembly.Name.Contains("PDL") Then
            StepInstruction = "80 " + oAssembly.Name
        End If

        If StepInstruction <> "" Then
            ' The header instruction is added once for each assembly that received a step,
            ' labelled with the window's visual indicator, e.g. "Unit A".
            AddNewAssemblyInstruction(oAssembly, "1332W - Casement Bead And Bars List", "Unit " + oWindow.VisualIndicator.ToString)

            'New Sorting system bubbles parts up
            Dim PTSort As Integer = 0

            ' PTSort restarts at zero for each assembly, so "Sort Parts" is the part's position
            ' among the tagged parts of this assembly only.
            For Each oPart As MultilevelBomPart In oAssembly.Parts
                Dim Profile As String = GetInstructionValues(oPart.Instructions("Profile"))
                Dim PartType As String = GetInstructionValues(oPart.Instructions("Part Type"))
                If Profile = "BPT" Then
                    'Skip Billet Parts
                ElseIf ((Not oPart.Instructions("1332W - Casement Bead And Bars List") Is Nothing) = False AndAlso (oAssembly.Name.Contains("Interior PDL Bars") Or oAssembly.Name.Contains("Exterior PDL Bars") And oPart.ID = "PDL-FrontLine" Or PartType.Contains("Glazing Bead") Or PartType = "Impact Bracket")) Then
                    Dim NewPartTypeSort As String = ""
                    If (Not oPart.Instructions("Profile") Is Nothing) Then
                        ' The letter prefix orders the groups when they are sorted as text. For
                        ' example, assembly "Interior PDL Bars" with profile "P" yields
                        ' "E-Interior PDL Bars-P", and a part with no Profile instruction yields
                        ' just "F".
                        If oAssembly.Name = "Frame" Then
                            NewPartTypeSort += "A-" + oAssembly.Name
                        ElseIf oAssembly.Name.Contains("Extension Jamb") Then
                            NewPartTypeSort += "B-" + oAssembly.Name
                        ElseIf oAssembly.Name = "Exterior Casing/Accessories" Or oAssembly.Name = "Interior Casing/Accessories" Then
                            NewPartTypeSort += "C-" + oAssembly.Name
                        ElseIf oAssembly.Name.Contains("Mull ") Then
                            NewPartTypeSort += "D-Mull Components"
                        Else
                            NewPartTypeSort += "E-" + oAssembly.Name
                        End If
                        NewPartTypeSort += "-" + oPart.Instructions("Profile").Value
                    ElseIf oPart.Instructions("Profile") Is Nothing Then
                        NewPartTypeSort += "F"
                    End If
                    AddNewPartInstruction(oPart, "Part Type Sort", NewPartTypeSort)
                    AddNewPartInstruction(oPart, "Sort Parts", CStr(PTSort))
                    PTSort = PTSort + 1
                    ' Glazing bead holders take their own step, "30 Glazing Bead Holder", instead
                    ' of the assembly's step.
                    If PartType <> "Glazing Bead Holder" Then
                        AddNewPartInstruction(oPart, "1332W - Casement Bead And Bars List", StepInstruction)
                    Else
                        AddNewPartInstruction(oPart, "1332W - Casement Bead And Bars List", "30 Glazing Bead Holder")
                    End If
                End If
            Next
        End If
        ' This loop runs for every assembly, even one that got no step, so the whole tree is
        ' visited depth-first with each parent before its children.
        For Each oChildAssy As MultilevelBom In oAssembly
            Add_1332W_CasementBeadAndBarsList(oWindow, oChildAssy)
        Next
    End Sub

#End Region
#End Region
#End Region
#End Region
#End Region
End Class
