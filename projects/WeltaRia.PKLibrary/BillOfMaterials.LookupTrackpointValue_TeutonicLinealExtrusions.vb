' Resolves extrusion bill-of-materials parts against library lookups and fills in item-master
' profile descriptions. The first method walks a part list and, for each part whose ID equals its
' Profile instruction, picks one of three shared lookups from the cut length and color, then
' rewrites the part's ID and value from the returned rows. The second method walks the top-level
' BOMs and each window's BOMs and writes a looked-up description into parts that carry a Profile
' Description instruction. Both query CSSharedFunctions with LibraryObject and change the parts in
' place.
Imports System.Data.Odbc
Imports System.Math
Imports WeltaRia
Imports System.Runtime.InteropServices.Marshal
Imports ZALDETIA.ProductsLibrary
Imports ZALDETIA.ResourceLibrary
Imports ZALDETIA.ClassLibrary
Imports TormeVex
Imports System.ComponentModel
Imports System.Text.RegularExpressions

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region " Generated "

    Private Function LookupTrackpointValue_TeutonicLinealExtrusions(ByVal Common As VSACommon, ByVal oPartList As CommonLibrary.MultilevelBomPartList) As MultilevelBomPartList
        Dim oNewPartList As New MultilevelBomPartList
        For Each Part As CommonLibrary.MultilevelBomPart In oPartList

            Dim sProfileNum As String = GetInstructionValues(Part.Instructions.Item("Profile"))

            'Match instruction to part.ID
            If Part.ID = sProfileNum Then
                Dim sLength As String = GetInstructionValues(Part.Instructions.Item("Cut Length"))
                ' An empty cut length becomes "0", so the lookup still runs and the later division
                ' gives 0 instead of failing on an empty string.
                If sLength = "" Then
                    sLength = "0"
                End If
                ' Exterior Color takes priority, and the plain Color instruction is read only when
                ' it is empty.
                Dim sColor As String = GetInstructionValues(Part.Instructions.Item("Exterior Color"))
                If sColor = "" Then
                    sColor = GetInstructionValues(Part.Instructions.Item("Color"))
                End If

                Dim PartData As DataTable = Nothing
                ' With no color, a purchased part is looked up by length. With a color, profiles
                ' not starting with "MW" use the vinyl 4500-series query and "MW" profiles use the
                ' painted extrusion query.
                If sColor = "" Then
                    PartData = CSSharedFunctions.BOM_GetPurchasedPartNumberByLength(LibraryObject, sProfileNum, sLength)
                ElseIf Not sProfileNum.StartsWith("MW") Then
                    PartData = CSSharedFunctions.BOM_GetVinylExtrusionPart_4500Series(LibraryObject, sProfileNum, sColor, sLength)
                Else
                    PartData = CSSharedFunctions.BOM_GetPaintedExtrusionPartNumber(LibraryObject, sProfileNum, sColor, sLength)
                End If

                Dim AddLength As Single = 0
                If Not PartData Is Nothing Then
                    For Each MyRow As DataRow In PartData.Rows
                        If Not MyRow Is Nothing Then
                            ' Any ID other than 251886 takes the first non-null row. The Exit For
                            ' below ends the loop after that row whether or not its Length was
                            ' numeric.
                            If Part.ID <> "251886" Then
                                Part.ID = MyRow.Item("Code")
                                If IsNumeric(MyRow.Item("Length")) Then
                                    Dim PartLength As Single = CSng(MyRow.Item("Length"))
                                    AddNewPartInstruction(Part, "Part Length", PartLength)
                                    Dim PartValueCalc As String = ""
                                    AddLength = 1.2
                                    ' The value is the cut length as a fraction of the stock
                                    ' length, scaled by 1.2. For example, a cut of 120 against a
                                    ' stock length of 240 gives 120 / 240 * 1.2 = 0.6, recorded as
                                    ' "(120 / 240) *1.2".
                                    Part.Value = sLength / PartLength * AddLength
                                    PartValueCalc = "(" & sLength & " / " & PartLength & ") *" & AddLength
                                    AddNewPartInstruction(Part, "Part Value Calculation", PartValueCalc)
                                End If
                                Exit For
                            Else
                                ' For 251886, only a row whose Code equals the ID is used. Rows
                                ' with a non-numeric Length are passed over, and the value comes
                                ' from CalculatePartValue rather than the 1.2 formula.
                                If Part.ID = MyRow.Item("Code") Then
                                    Part.ID = MyRow.Item("Code")
                                    If IsNumeric(MyRow.Item("Length")) Then
                                        Dim PartLength As Single = CSng(MyRow.Item("Length"))
                                        AddNewPartInstruction(Part, "Part Length", PartLength)
                                        Part.Value = CalculatePartValue(Part)
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' The table is disposed once its rows have been read, so nothing from it
                    ' outlives this part.
                    PartData.Dispose()
                End If
            End If
        Next

        Return oNewPartList
    End Function

    ''' <summary>
    ''' Common is typed as Object, so MultiLevelBOM and Windows are resolved by late binding at run
    ''' time.
    ''' </summary>
    Public Sub GetInstructionValuesfromItemMaster(ByVal Common As Object)
        For Idx As Integer = 0 To Common.MultiLevelBOM.Count - 1
            Dim BOM As MultilevelBom = Common.MultiLevelBOM(Idx)

            For Each Part As MultilevelBomPart In BOM.Parts
                ' Only parts that already carry a Profile Description instruction are touched; the
                ' instruction's value is overwritten, never created.
                If Not Part.Instructions("Profile Description") Is Nothing Then

                    Dim lookUPVal As String = Part.ID
                    Dim ProfDesc As String = "No IM Match Found"
                    Dim dtProfDesc As DataTable = CSSharedFunctions.BOM_GetProfileByPartNumber(LibraryObject, Part.ID)
                    If Not dtProfDesc Is Nothing Then
                        ' The loop does not exit early, so the last row with a non-null first
                        ' column wins. With no rows, the "No IM Match Found" text stays.
                        For Each MyRow As DataRow In dtProfDesc.Rows
                            If Not MyRow Is Nothing AndAlso Not MyRow.Item(0) Is Nothing Then
                                ProfDesc = MyRow.Item(0).ToString
                            End If
                        Next
                    End If

                    Part.Instructions("Profile Description").Value = ProfDesc
                End If
            Next

        Next

        ' The same lookup is repeated for window-level BOMs, where each MultiLevelBOM entry of a
        ' window is itself enumerated as a set of boms.
        For Idx As Integer = 0 To Common.Windows.Count - 1
            For Idx2 As Integer = 0 To Common.Windows(Idx).MultiLevelBOM.Count - 1
                For Each BOM As CommonLibrary.MultilevelBom In Common.Windows(Idx).MultiLevelBOM(Idx2)
                    Dim SubMat As String = BOM.Name
                    For Each Part As CommonLibrary.MultilevelBomPart In BOM.Parts
                        If Not Part.Instructions("Profile Description") Is Nothing Then

                            Dim lookUPVal As String = Part.ID
                            Dim ProfDesc As String = "No IM Match Found"
                            Dim dtProfDesc As DataTable = CSSharedFunctions.BOM_GetProfileByPartNumber(LibraryObject, Part.ID)
                            If Not dtProfDesc Is Nothing Then
                                For Each MyRow As DataRow In dtProfDesc.Rows
                                    If Not MyRow Is Nothing AndAlso Not MyRow.Item(0) Is Nothing Then
                                        ProfDesc = MyRow.Item(0).ToString
                                    End If
                                Next
                            End If

                            Part.Instructions("Profile Description").Value = ProfDesc
                        End If
                    Next
                Next
            Next
        Next
    End Sub
#End Region

End Class
