' Builds a detached copy of a multilevel BOM assembly from a source assembly. Header fields are
' assigned one by one, and instructions are rebuilt as new objects, leaving out a few reserved
' names. Parts are optionally rebuilt through CopyBOMParts, which applies the same instruction
' rule per part. Routing workstations are either all carried over or filtered down to one named
' workstation. Both functions replace their target argument with a new object, so callers must use
' the return value.
Option Strict Off
Option Explicit On

Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.DataAccessInterface.DataAccess
Imports TormeVex
Imports TormeVex.Compare
Imports System.Data.SqlClient

Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

#Region "BOM Copy"

    ''' <summary>
    ''' The caller's oNewAssembly is never read, and bCopyParts and bCopyRoutings decide whether
    ''' parts and the full routing list come along.
    ''' </summary>
    Private Function CopyBOMAssemblies(ByVal oNewAssembly As MultilevelBom, ByVal oCopyAssembly As MultilevelBom, ByVal bCopyRoutings As Boolean, ByVal bCopyParts As Boolean) As TormeVex.MultilevelBom

        Dim oNewInstruction As MultilevelBomInstruction
        Dim oCopyInstruction As MultilevelBomInstruction
        Dim oNewInstructionstring As String = ""
        Dim oCopyInstructionstring As String = ""

        Dim oCopyPart As MultilevelBomPart
        Dim oNewPart As MultilevelBomPart

        Dim oCopyRouting As TormeVex.Scheduling.Workstation

        ' This replaces the incoming object, and because the parameter is ByVal the caller's
        ' variable is untouched; only the returned reference holds the copy.
        oNewAssembly = New MultilevelBom

        oNewAssembly.Name = oCopyAssembly.Name
        oNewAssembly.Value = oCopyAssembly.Value
        oNewAssembly.PartNumber = oCopyAssembly.PartNumber
        oNewAssembly.BomAssemblyType = oCopyAssembly.BomAssemblyType
        oNewAssembly.Description = oCopyAssembly.Description
        oNewAssembly.Capacity = oCopyAssembly.Capacity
        oNewAssembly.DrawingReferenceID = oCopyAssembly.DrawingReferenceID
        oNewAssembly.Exist = oCopyAssembly.Exist
        oNewAssembly.Group = oCopyAssembly.Group
        oNewAssembly.LotNumber = oCopyAssembly.LotNumber
        oNewAssembly.LotNumber2 = oCopyAssembly.LotNumber2
        oNewAssembly.Machine = oCopyAssembly.Machine
        oNewAssembly.NewLot = oCopyAssembly.NewLot
        oNewAssembly.ReferenceID = oCopyAssembly.ReferenceID
        oNewAssembly.LotNumber2 = oCopyAssembly.LotNumber2
        oNewAssembly.Rush = oCopyAssembly.Rush
        oNewAssembly.ScriptHistory = oCopyAssembly.ScriptHistory
        oNewAssembly.SpecialOrder = oCopyAssembly.SpecialOrder
        oNewAssembly.WarehouseLocation = oCopyAssembly.WarehouseLocation
        oNewAssembly.Rush = oCopyAssembly.Rush
        oNewAssembly.RouteCode = oCopyAssembly.RouteCode

        For Each oCopyInstruction In oCopyAssembly.Instructions

            ' The lookup on the new collection keeps only the first instruction of any repeated
            ' name, so a source with two "Color" entries yields one. The three reserved names are
            ' never carried into the copy.
            If (oNewAssembly.Instructions.Item(oCopyInstruction.Name) Is Nothing) And (oCopyInstruction.Name <> "Export Code") And _
                (oCopyInstruction.Name <> "Export Description") And (oCopyInstruction.Name <> "RemoveAssembly") Then

                oNewInstructionstring = ""
                oCopyInstructionstring = ""
                oCopyInstructionstring = oCopyInstruction.Name
                oNewInstructionstring = oCopyInstruction.Value
                ' A fresh instruction is built from the name and value, so later edits to the
                ' copy's instructions do not reach the source.
                oNewInstruction = New MultilevelBomInstruction(oCopyInstructionstring, oNewInstructionstring)
                oNewAssembly.Instructions.Add(oNewInstruction)
            End If
        Next

        If bCopyParts Then
            For Each oCopyPart In oCopyAssembly.Parts

                ' A part carrying a "RemoveAssembly" instruction is dropped from the copy
                ' entirely. The instance made on the next line is discarded again inside
                ' CopyBOMParts.
                If oCopyPart.Instructions.Item("RemoveAssembly") Is Nothing Then

                    oNewPart = New MultilevelBomPart
                    oNewPart = CopyBOMParts(oNewPart, oCopyPart)
                    oNewAssembly.Parts.Add(oNewPart)
                End If
            Next
        End If


        ' The same workstation objects are added rather than rebuilt, so source and copy share
        ' them.
        If bCopyRoutings Then

            For Each oCopyRouting In oCopyAssembly.Routing
                oNewAssembly.Routing.Add(oCopyRouting)
            Next
        Else
            ' Without bCopyRoutings, only workstations with this exact name survive, and an
            ' assembly lacking one ends up with an empty routing list.
            For Each oCopyRouting In oCopyAssembly.Routing
                If oCopyRouting.Name = "Bradedor Purchasing" Then
                    oNewAssembly.Routing.Add(oCopyRouting)
                End If
            Next
        End If

        Return oNewAssembly

    End Function

    ''' <summary>
    ''' Any oNewPart passed in is replaced at once, so the returned part is always newly created.
    ''' </summary>
    Private Function CopyBOMParts(ByVal oNewPart As MultilevelBomPart, ByVal oCopyPart As MultilevelBomPart) As MultilevelBomPart

        Dim oCopyInstruction As MultilevelBomInstruction
        Dim oNewInstruction As MultilevelBomInstruction
        Dim oNewInstructionstring As String = ""
        Dim oCopyInstructionstring As String = ""

        oNewPart = New MultilevelBomPart

        oNewPart.Description = oCopyPart.Description
        oNewPart.ID = oCopyPart.ID
        oNewPart.IsReplacement = oCopyPart.IsReplacement
        oNewPart.LotNumber = oCopyPart.LotNumber
        oNewPart.Machine = oCopyPart.Machine
        oNewPart.NewLot = oCopyPart.NewLot
        oNewPart.Purchased = oCopyPart.Purchased
        oNewPart.SpecialOrder = oCopyPart.SpecialOrder
        oNewPart.Value = oCopyPart.Value
        oNewPart.WarehouseLocation = oCopyPart.WarehouseLocation
        oNewPart.WorkCenter = oCopyPart.WorkCenter


        For Each oCopyInstruction In oCopyPart.Instructions

            ' Parts follow the same first-name-wins rule but exclude only "RemoveAssembly", so
            ' "Export Code" and "Export Description" instructions on parts are copied.
            If (oNewPart.Instructions.Item(oCopyInstruction.Name) Is Nothing) And (oCopyInstruction.Name <> "RemoveAssembly") Then

                oNewInstructionstring = ""
                oCopyInstructionstring = ""
                oCopyInstructionstring = oCopyInstruction.Name
                oNewInstructionstring = oCopyInstruction.Value
                oNewInstruction = New MultilevelBomInstruction(oCopyInstructionstring, oNewInstructionstring)
                oNewPart.Instructions.Add(oNewInstruction)
            End If
        Next

        Return oNewPart

    End Function
#End Region


End Class
