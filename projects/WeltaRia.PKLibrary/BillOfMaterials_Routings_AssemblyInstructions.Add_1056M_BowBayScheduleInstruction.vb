' Attaches a "1056M - Bow/Bay Schedule" instruction and a head/seat board template instruction to
' several BOM nodes: the first "Parent Window Assembly Instructions" node, the interior and
' exterior casing nodes, every frame or sash child in each window's multi-level BOM, and the
' passed assembly. The template number is picked from the product tree name, by window count for
' "Casement Bow" and by the first window set's angle of deflection for trees containing "Bay". A
' casement bow may also get a cable support instruction, and the dimension instructions are added
' last.
Imports System.Reflection
Imports ZALDETIA.Data
Imports ZALDETIA.ExternalInterfaces

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

    Private Sub Add_1056M_BowBayScheduleInstruction(ByVal Common As VSACommon, ByVal oAssembly As CommonLibrary.MultilevelBom)

        Dim mluBOMInstruction As CommonLibrary.MultilevelBomInstruction
        Dim mluBOMInstruction_Head_Seat_Seal As CommonLibrary.MultilevelBomInstruction

        ' The tree name comes from the first window, so Common.Windows must hold at least one
        ' window or this index fails.
        Dim strTreeName As String = CSSharedFunctions.CustomString("ReturnProductTreeName", Nothing, Common.Windows(0))


        ' This single object is shared by the parent node and the casing nodes, while each frame
        ' or sash child gets its own new instance further down.
        mluBOMInstruction = New CommonLibrary.MultilevelBomInstruction("1056M - Bow/Bay Schedule", strTreeName)

        'Add window level instructions
        For Each oMLBOM As CommonLibrary.MultilevelBom In Common.MultiLevelBOM
            ' Exit For means only the first node with this name receives the instruction.
            If oMLBOM.Name = "Parent Window Assembly Instructions" Then
                oMLBOM.Instructions.Add(mluBOMInstruction)
                Exit For
            End If
        Next

        Dim strWindowProductLine As String = ""
        Dim strWindowProductSequenceCode As String = ""

        For i As Int32 = 0 To Common.Windows.Count - 1
            strWindowProductLine = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, Common.Windows(i))
            strWindowProductSequenceCode = CommonConstants.PK_LookupAttribute(Common.Windows(i), "245", "Product Sequence Code", String.Concat(Common.Windows(0).SeriesName.ToString(), "-", strWindowProductLine), "-")
            'Find frame inside mullion systems and add instruction (multi-level bom)
            For j As Int32 = 0 To Common.Windows(i).MultiLevelBOM.Count - 1

                For Each childMLBOM As CommonLibrary.MultilevelBom In Common.Windows(i).MultiLevelBOM(j)
                    ' One If covers both words, so a node named "Sash Frame" gets one instruction,
                    ' not two.
                    If childMLBOM.Name.Contains("Frame") Or childMLBOM.Name.Contains("Sash") Then
                        mluBOMInstruction_Head_Seat_Seal = New CommonLibrary.MultilevelBomInstruction("1056M - Bow/Bay Schedule", strTreeName)
                        childMLBOM.Instructions.Add(mluBOMInstruction_Head_Seat_Seal)
                    End If
                Next

            Next
        Next

        'Add instruction to product level items within "Casing and Accessories" category - temporary work around for casing assemblies
        For Each oMLBOM As CommonLibrary.MultilevelBom In Common.MultiLevelBOM
            If (oMLBOM.Name = "Interior Casing/Accessories" Or oMLBOM.Name = "Exterior Casing/Accessories") And oMLBOM.Instructions("") Is Nothing Then
                oMLBOM.Instructions.Add(mluBOMInstruction)
            End If
        Next

        ' If no case below matches, for example a casement bow with 6 windows or a bay angle of
        ' "60", Value is not reassigned and the instruction keeps what the constructor gave it.
        Dim mluBOMInstruction_1 As New CommonLibrary.MultilevelBomInstruction("Head/Seat Board Template#", "N/A")

        If strTreeName = "Casement Bow" Then
            Dim iNumWindow As Integer = Common.Windows.Count
            ' Example: 4 windows gives "S4010"; the counts cannot overlap, so at most one of these
            ' assignments runs.
            If iNumWindow = 3 Then
                mluBOMInstruction_1.Value = "S4468"
            End If
            If iNumWindow = 4 Then
                mluBOMInstruction_1.Value = "S4010"
            End If
            If iNumWindow = 5 Then
                mluBOMInstruction_1.Value = "S4061"
            End If

        ElseIf strTreeName.Contains("Bay") Then
            Dim strAngleOfDeflection As String = ""
            ' Only the first window set is read; if the dimension or its answer is missing, the
            ' angle stays empty and Value is left as constructed.
            If Common.WindowSets(0).Dimensions("Angle Of Deflection") IsNot Nothing AndAlso Common.WindowSets(0).Dimensions("Angle Of Deflection").CurrentAnswer IsNot Nothing Then
                strAngleOfDeflection = Common.WindowSets(0).Dimensions("Angle Of Deflection").CurrentAnswer.DisplayName.ToString()
            End If
            ' The display text is compared as a string, so "30" matches but a form such as "30.0"
            ' would not.
            If strAngleOfDeflection = "30" Then
                mluBOMInstruction_1.Value = "S4002"
            End If
            If strAngleOfDeflection = "45" Then
                mluBOMInstruction_1.Value = "S4003"
            End If
            If strAngleOfDeflection = "90" Then
                mluBOMInstruction_1.Value = "S4005"
            End If
        End If

        ' This same instance also goes to the parent node and to every frame or sash child, so a
        ' later change to its Value shows in all of them.
        oAssembly.Instructions.Add(mluBOMInstruction_1)

        For Each oMLBOM As CommonLibrary.MultilevelBom In Common.MultiLevelBOM
            If oMLBOM.Name = "Parent Window Assembly Instructions" Then
                oMLBOM.Instructions.Add(mluBOMInstruction_1)
                Exit For
            End If
        Next

        'Find frame inside mullion systems and add instruction (multi-level bom)
        For i As Integer = 0 To Common.Windows.Count - 1
            For j As Integer = 0 To Common.Windows(i).MultiLevelBOM.Count - 1

                ' Walks the same frame and sash children as the earlier loop, so each one ends up
                ' with its own schedule instruction plus the shared template instruction.
                For Each childMLBOM As CommonLibrary.MultilevelBom In Common.Windows(i).MultiLevelBOM(j)
                    If childMLBOM.Name.Contains("Frame") Or childMLBOM.Name.Contains("Sash") Then
                        childMLBOM.Instructions.Add(mluBOMInstruction_1)
                    End If
                Next

            Next
        Next

        'only for casement bow a cable support question exist
        If strTreeName = "Casement Bow" Then
            ' DirectCast throws if the first window's ParentWrapping is not a VSAWrapping.
            Dim strValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(DirectCast(Common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Cable Support", True, "")
            If strValue = "Yes" Then
                Dim mluBOMInstruction_Cable_Support As New CommonLibrary.MultilevelBomInstruction("Bow Cable Support", "Cable Support")
                ' The cable support instruction is added only to the passed assembly, not to the
                ' parent or frame nodes.
                oAssembly.Instructions.Add(mluBOMInstruction_Cable_Support)
            End If
        End If

        ' Runs for every tree name, after all the instructions above have been attached.
        AddBowBayHeadSeatBoardDimensionInstructions(Common, oAssembly)
    End Sub

End Class
