' Attaches named instructions to bill-of-materials parts, caches query results by their SQL text,
' and flattens nested bills into one part list. FillAttributeDataset checks the shared PropertyBag
' hashtable through GetDataSet and FindProperty before it runs a query, then stores the new table
' with AddToPropertyBag. GetAllParts walks the bill tree recursively.
Imports TormeVex
Imports System.Collections
Imports WeltaRia

Partial Public Class BillOfMaterials_Hardware_Misc
    Inherits VSAPKLibrary

#Region "BOM Instruction Related Functions"
    Private Sub AddInstruction(ByVal oPart As Object, ByVal strInstructionName As Object, ByVal strValue As Object)
        ' An empty value adds nothing, so no blank instruction is created.
        If strValue = "" Then
            Return
        End If
        oPart.Instructions.Add(New MultilevelBomInstruction(CStr(strInstructionName), CStr(strValue)))
    End Sub
    Private Function AddBomPartInstruction(ByVal part As MultilevelBomPart, ByVal oAssembly As MultilevelBom, ByVal instruction As String) As MultilevelBomInstruction
        Return AddBomPartInstruction(part, oAssembly, instruction, "")
    End Function
    Private Function AddBomPartInstruction(ByVal part As MultilevelBomPart, ByVal oAssembly As MultilevelBom, ByVal instruction As String, ByVal defaultValue As String) As MultilevelBomInstruction
        ' An existing instruction is kept. It is only filled when its value is blank and a
        ' non-empty default is given. For example, a blank "Finish" with default "Paint" becomes
        ' "Paint", while "Powder" stays as it is.
        If part.Instructions(instruction) Is Nothing Then
            part.Instructions.Add(New MultilevelBomInstruction(instruction, defaultValue))
        ElseIf part.Instructions(instruction).Value = "" Then
            If defaultValue <> String.Empty Then
                part.Instructions(instruction).Value = defaultValue
            End If
        End If
        Return part.Instructions(instruction)
    End Function
    Private Sub AddBomFractionalInstruction(ByVal part As MultilevelBomPart, ByVal oAssembly As MultilevelBom, ByVal instruction As String, ByVal Value As String)
        Dim oinstruct As MultilevelBomInstruction
        ' CSng throws if the text is not numeric.
        Dim dValue As Single = CSng(Value)
        ' 0.015625 is one sixty-fourth, so 2.3 is rounded to 147/64 before the inch mark is
        ' appended.
        Dim strValue As String = GeneralMath.ConvertDecimalToFraction(dValue, 0.015625F, GeneralMath.RoundDirection.roundNearest) & """"
        oinstruct = New MultilevelBomInstruction(instruction, strValue)
        part.Instructions.Add(oinstruct)
    End Sub
    Private Sub FillAttributeDataset(ByVal strSQL As String, ByRef oDT As DataTable)
        Dim bAdd As Boolean = True
        Dim oRS As Object = GetDataSet(strSQL)
        Dim oDS As DataSet
        If Not IsNothing(oRS) Then
            Try
                ' If the cached object cannot be assigned, the exception is swallowed and bAdd
                ' stays True, so the query runs again.
                oDT = oRS
                bAdd = False
            Catch ex As Exception
            End Try
        End If
        If bAdd = True Then
            Dim _PKDataAccess As New PKDataAccess(Me)
            oDS = _PKDataAccess.ExecuteQuery(strSQL)
            If oDS IsNot Nothing AndAlso oDS.Tables.Count > 0 Then
                oDT = oDS.Tables(0)
            End If
            ' The table is stored under the SQL text, so a later call with identical text is
            ' answered from the bag.
            AddToPropertyBag(PropertyBag, strSQL, oDT)
        End If
    End Sub
    Private Function GetDataSet(ByVal Model As String) As Object
        Dim result As Object

        result = FindProperty(PropertyBag, Model)
        Return result
    End Function
#End Region


#Region "Shared Utility Functions"
    Private Function GetAllParts(ByVal oMLB As MultilevelBom) As MultilevelBomPartList
        Dim allParts As New MultilevelBomPartList()
        allParts.AddRange(oMLB.Parts)

        ' Enumerating the bill yields its child bills; each one adds its parts after its parent's
        ' parts, depth first.
        For Each multilevelBom As MultilevelBom In oMLB
            Dim subBomPartList As MultilevelBomPartList = GetAllParts(multilevelBom)
            If Not subBomPartList Is Nothing AndAlso subBomPartList.Count > 0 Then
                allParts.AddRange(subBomPartList)
            End If
        Next

        Return allParts
    End Function

    Public Sub AddToPropertyBag(ByVal APropertyBag As Hashtable, ByVal Key As Object, ByVal Value As Object)
        If APropertyBag.Contains(Key) Then
            APropertyBag(Key) = Value
        Else
            APropertyBag.Add(Key, Value)
        End If
    End Sub

    Public Function FindProperty(ByVal APropertyBag As Hashtable, ByVal FindKey As Object) As Object
        Dim result As Object = Nothing
        ' A missing bag returns Nothing, which makes FillAttributeDataset run the query.
        If Not IsNothing(APropertyBag) Then
            result = APropertyBag(FindKey)
        End If
        Return result
    End Function
#End Region
End Class
