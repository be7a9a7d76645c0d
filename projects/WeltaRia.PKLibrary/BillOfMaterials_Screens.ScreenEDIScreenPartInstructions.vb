' Builds EDI copies of a screen part's instructions and works out a window's product sequence
' code. ScreenEDIScreenPartInstructions copies selected instructions, prefixes each copy's name
' with "EDI " and adds the copies to the same part. It then resolves a "Custom" EDI screen color
' from the custom screen color instruction or from the window's back-end attribute.
' LookupProductSequenceValue decides whether the screen ships on the window or loose, and reads
' the sequence from the window BOM or from an attribute lookup to match.
Option Strict Off
Option Explicit On

Imports System.Diagnostics
Imports WeltaRia
Imports ZALDETIA.Framework
Imports TormeVex
Imports ZALDETIA.LibraryInterface
Imports TormeVex.OrderManagement
Imports WeltaRia.VBClassLibrary
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports DataAccessInterface.UnitType

Partial Public Class BillOfMaterials_Screens
    Inherits VSAPKLibrary
#Region "Screen Methods"

#Region "EDI"

    Private Sub ScreenEDIScreenPartInstructions(ByVal oWindow As AWindow, ByVal oScreenPart As MultilevelBomPart)
        Dim oNewInstruction As MultilevelBomInstruction
        Dim oTempInstruction As MultilevelBomInstruction
        ' Copies are collected here first and added after the loop, so the collection being
        ' enumerated is not changed while it is walked.
        Dim ediInstructionsTempList As New MultilevelBomInstructionList

        Dim bIsVinyl As Boolean = CC_IsVinyl(oWindow)
        Dim bIsDevServer As Boolean = CC_IsUserOnDevServer(oWindow)

        ' Both branches accept the same eleven names, so vinyl and other windows currently produce
        ' identical copies; any other instruction is left out of EDI.
        For Each oTempInstruction In oScreenPart.Instructions
            If bIsVinyl Then
                'NOTE vinyl windows use the same instructions as wood doors
                Select Case oTempInstruction.Name
                    Case "Product Type", "Screen", "Screen Location", "Screen OSM Width", "Screen OSM Height", "Screen Color", "Crossbar Location", "Mesh Type", "Price", "Product Code", "Screen Type"
                        ' A new object is built so that renaming the copy below leaves the
                        ' original instruction's name unchanged.
                        oNewInstruction = New MultilevelBomInstruction(oTempInstruction.Name, oTempInstruction.Value)
                        ediInstructionsTempList.Add(oNewInstruction)
                    Case Else
                End Select
            Else
                Select Case oTempInstruction.Name
                    Case "Product Type", "Screen", "Screen Location", "Screen OSM Width", "Screen OSM Height", "Screen Color", "Crossbar Location", "Mesh Type", "Price", "Product Code", "Screen Type"
                        oNewInstruction = New MultilevelBomInstruction(oTempInstruction.Name, oTempInstruction.Value)
                        ediInstructionsTempList.Add(oNewInstruction)
                    Case Else
                End Select
            End If
        Next
        'EDI instructions are typically named differently then advantage instructions
        For Each oNewInstruction In ediInstructionsTempList
            oNewInstruction.Name = "EDI " & oNewInstruction.Name
            oScreenPart.Instructions.Add(oNewInstruction)
        Next

        ''If EDI screen color is custom then obtain the value from custom screen color (which is backend)
        'removing all custom code from the EDI process that uses backend variables.
        'with the exception of the screen color found below
        If Not oScreenPart.Instructions("EDI Screen Color") Is Nothing And Not oScreenPart.Instructions("Custom Screen Color") Is Nothing Then
            ' Both instructions exist here, so "Custom" is overwritten with the real color, e.g.
            ' EDI Screen Color "Custom" with Custom Screen Color "Sand" becomes "Sand".
            If oScreenPart.Instructions("EDI Screen Color").Value = "Custom" Then
                oScreenPart.Instructions("EDI Screen Color").Value = oScreenPart.Instructions("Custom Screen Color").Value
            End If
        ElseIf Not oScreenPart.Instructions("EDI Screen Color") Is Nothing AndAlso oScreenPart.Instructions("EDI Screen Color").Value = "Custom" AndAlso oScreenPart.Instructions("Custom Screen Color") Is Nothing Then
            ' With no Custom Screen Color instruction, the color is read from the window's back
            ' end and added as a new instruction, while EDI Screen Color itself stays "Custom".
            Dim BE_value As String = CC_GetQuestionAttributeFromWindow(oWindow, "Species-Finish-Color", "Screen Color", True)
            AddNewPartInstruction(oScreenPart, "Custom Screen Color", BE_value)
        End If
    End Sub

    Private Function LookupProductSequenceValue(ByVal oWindow) As String
        ' The placeholder is returned when no BOM entry carries a Product Sequence instruction.
        Dim returnValue As String = "UNKNOWN - CHECK: Product Sequence Instruction"
        'Logic is spread between lauyout and VSA
        Dim applyScreensToWindows As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen(s) Applied", True)
        Dim windowUnitType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)

        'IS SO, IF A STANDALONE COMPONENT PARTS SCREENS, UNIT TYPE IS SCREEN ONLY!!
        If CC_IsStandAloneComponentPartsScreen(oWindow) = True Then
            ' Forcing this value sends stand-alone component parts screens down the loose-screen
            ' lookup below.
            windowUnitType = "Screen Only"
        End If

        ' Screens are treated as applied unless the answer contains "No" or is "Component
        ' Back-Order"; the ElseIf is the exact opposite, so one branch always runs.
        If windowUnitType <> "Screen Only" And Not (applyScreensToWindows.Contains("No") Or applyScreensToWindows = "Component Back-Order") Then
            Dim screenOrderPart As MultilevelBom = Nothing
            For screenOrderIndex As Integer = 0 To oWindow.MultiLevelBOM.Count - 1
                screenOrderPart = oWindow.MultiLevelBOM(screenOrderIndex)

                ' Every entry is scanned without stopping, so the last match wins, e.g. sequences
                ' "A" at index 0 and "B" at index 2 return "B".
                If screenOrderPart.Instructions("Product Sequence") IsNot Nothing Then
                    returnValue = screenOrderPart.Instructions("Product Sequence").Value
                End If
            Next
        ElseIf windowUnitType = "Screen Only" Or (applyScreensToWindows.Contains("No") Or applyScreensToWindows = "Component Back-Order") Then
            returnValue = PK_LookupAttribute(oWindow, "245", "Product Sequence Code", "Loose Screen", "-")
        End If
        Return returnValue
    End Function


#End Region
#End Region

End Class
