' Helpers for a bill-of-materials screen: they add named instructions to assemblies and parts,
' read instruction values back with fallbacks, run cached attribute lookups, and gather parts from
' a nested BOM. For numeric measurements, the add helpers also store a companion instruction
' rounded to the nearest 1/64 inch. DataLookupAttr goes through FillAttributeDataset, which first
' asks GetDataSet/FindProperty for a table cached in PropertyBag under the exact SQL text. Only on
' a miss does it query through PKDataAccess and store the result with AddToPropertyBag. Option
' Strict Off allows the implicit String-to-Single conversions and the late-bound calls in
' AddInstruction.
Option Strict Off

Imports System.Data.OleDb
Imports System.Collections
Imports TormeVex
Imports System.Drawing

Partial Public Class BillOfMaterials_Screens

    Inherits WeltaRia.VSAPKLibrary

#Region "Utility Functions"

    Private Sub CreatePartByLookup(ByVal oAssembly As MultilevelBom, ByVal strPartClass As String, ByVal strFamilyID As String, ByVal strPartID As String, ByVal strPartDescription As String, ByVal sPartValue As Single, Optional ByVal strColor As String = "", Optional ByVal strPartType As String = "", Optional ByVal strProductSequence As String = "", Optional ByRef oInstructionList As MultilevelBomInstructionList = Nothing, Optional ByVal oCustomQuestionList As QuestionList = Nothing)
        ' Packs every argument, in declared order, into an object array and forwards it to the
        ' library's "CreatePartByLookup" in "BillOfMaterials_Hardware_Misc".
        LibraryObject.RunPKLibraryClassFunction(1025, "BillOfMaterials_Hardware_Misc", "CreatePartByLookup", New Object() {oAssembly, strPartClass, strFamilyID, strPartID, strPartDescription, sPartValue, strColor, strPartType, strProductSequence, oInstructionList, oCustomQuestionList})
    End Sub

    Private Sub AddNewAssembyInstruction(ByVal oAssembly As MultilevelBom, ByVal strInstructionName As String, ByVal strValue As String)

        ' An empty value or an existing instruction of the same name adds nothing, so an assembly
        ' keeps the first value set for a name. Or evaluates both sides, so the lookup runs even
        ' when the value is empty.
        If strValue = "" Or Not oAssembly.Instructions(strInstructionName) Is Nothing Then Exit Sub
        oAssembly.Instructions.Add(New MultilevelBomInstruction(strInstructionName, strValue))
        ' The name test is case-sensitive. For example, "Cut Length" = "12.5" also adds "Cut
        ' Length (Fractional Inches)", and the string is converted implicitly to the Single
        ' parameter.
        If IsNumeric(strValue) And strInstructionName.Contains("Length") Then
            AddNewFractionalAssemblyInstruction(oAssembly, strInstructionName, strValue)
        End If

    End Sub

    Private Sub AddNewFractionalAssemblyInstruction(ByVal oAssembly As MultilevelBom, ByVal strInstructionName As String, ByVal sValue As Single)
        ' The tolerance 0.015625 is 1/64, so the value is rounded to the nearest 64th and given a
        ' trailing inch mark.
        Dim strFractionalValue As String = GeneralMath.ConvertDecimalToFraction(sValue, 0.015625F, GeneralMath.RoundDirection.Nearest) & """"
        ' Removes one leading space, if the converter returns one, so the stored text begins with
        ' the number.
        If strFractionalValue.StartsWith(" ") Then
            strFractionalValue = strFractionalValue.Remove(0, 1)
        End If
        oAssembly.Instructions.Add(New MultilevelBomInstruction(strInstructionName & " (Fractional Inches)", strFractionalValue))

    End Sub

    Private Sub AddNewPartInstruction(ByVal oPart As MultilevelBomPart, ByVal strInstructionName As String, ByVal strValue As String)

        If strValue = "" Then Exit Sub
        oPart.Instructions.Add(New MultilevelBomInstruction(strInstructionName, strValue))

        ' Unlike the assembly version, this has no duplicate-name check. Numeric values get a
        ' fractional copy unless the name is exactly Profile, Quantity, Profile Weight or Punch#,
        ' or contains LeadTime, Dollars, Weight or Cut Angle; those are not treated as inch
        ' measurements.
        If IsNumeric(strValue) And Not strInstructionName = "Profile" And Not strInstructionName = "Quantity" And Not strInstructionName.Contains("LeadTime") And Not strInstructionName.Contains("Dollars") And Not strInstructionName.Contains("Weight") And Not strInstructionName = "Profile Weight" And Not strInstructionName = "Punch#" And Not strInstructionName.Contains("Cut Angle") Then
            AddNewFractionalPartInstruction(oPart, strInstructionName, strValue)
        End If

    End Sub

    Private Sub AddNewFractionalPartInstruction(ByVal oPart As MultilevelBomPart, ByVal strInstructionName As String, ByVal sValue As Single)
        Dim strFractionalValue As String = GeneralMath.ConvertDecimalToFraction(sValue, 0.015625F, GeneralMath.RoundDirection.Nearest) & """"
        If strFractionalValue.StartsWith(" ") Then
            strFractionalValue = strFractionalValue.Remove(0, 1)
        End If
        oPart.Instructions.Add(New MultilevelBomInstruction(strInstructionName & " (Fractional Inches)", strFractionalValue))

    End Sub

    ''' <summary>
    ''' Builds a new, detached list of four instructions: both bevels as given and the edge angle
    ''' derived from each through BOM_ConvertBevelToAngle. CStr formats the numbers with the current
    ''' culture.
    ''' </summary>
    Private Function AddBevelAndEdgeAngleInstructions(ByVal sBevel1 As Single, ByVal sBevel2 As Single) As MultilevelBomInstructionList

        Dim oInstructionList As New MultilevelBomInstructionList

        oInstructionList.Add(New MultilevelBomInstruction("Bevel 1", CStr(sBevel1)))
        oInstructionList.Add(New MultilevelBomInstruction("Bevel 2", CStr(sBevel2)))

        oInstructionList.Add(New MultilevelBomInstruction("Edge Angle 1", CStr(CSSharedFunctions.BOM_ConvertBevelToAngle(sBevel1))))
        oInstructionList.Add(New MultilevelBomInstruction("Edge Angle 2", CStr(CSSharedFunctions.BOM_ConvertBevelToAngle(sBevel2))))

        Return oInstructionList

    End Function

    ''' <summary>
    ''' The untyped parameters are Object, so Instructions.Add is resolved late at run time; any
    ''' object exposing that member works.
    ''' </summary>
    Private Sub AddInstruction(ByVal oPart, ByVal strInstructionName, ByVal strValue)

        If strValue = "" Then Exit Sub
        oPart.Instructions.Add(New MultilevelBomInstruction(strInstructionName, strValue))

    End Sub

    ''' <summary>
    ''' Returns 0 when the instruction is missing or its text does not parse as a Double, so a real
    ''' zero cannot be told apart from an absent value.
    ''' </summary>
    Private Shared Function GetBomPartInstructionValue(ByVal part As MultilevelBomPart, ByVal instruction As String) As Double
        Dim result As Double
        If part.Instructions(instruction) IsNot Nothing AndAlso Double.TryParse(part.Instructions(instruction).Value, result) Then
            Return result
        End If
        Return 0
    End Function

    Private Sub AddBomFractionalInstruction(ByVal part As MultilevelBomPart, ByVal oAssembly As MultilevelBom, _
                                            ByVal instruction As String, ByVal Value As String)

        ' CType throws if Value is not numeric. Unlike the other fractional helpers, the
        ' instruction name is stored unchanged and no leading space is stripped.
        Dim sValue As Single = CType(Value, Single)
        Dim strFractionalValue As String = GeneralMath.ConvertDecimalToFraction(sValue, 0.015625F, GeneralMath.RoundDirection.Nearest) & """"

        Dim oNewInstruction As MultilevelBomInstruction
        oNewInstruction = New MultilevelBomInstruction(instruction, strFractionalValue)
        part.Instructions.Add(oNewInstruction)

    End Sub
    ''' <summary>
    ''' A part counts only if its description begins with the exact prefix "Frame Part".
    ''' </summary>
    Private Shared Function IsGeoBomPart(ByVal part As MultilevelBomPart) As Boolean
        If part.Description.StartsWith("Frame Part") Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Picks the thickness field of the settings that matches the segment orientation. Any other
    ''' orientation yields 0, and the Single is converted to String on return.
    ''' </summary>
    Private Function GetPartThicknessByPartOrienation(ByVal LineSegment As CompSegment, ByVal oPartOffsetList As CompSettings) As String
        Dim Thickness As Single = 0
        Select Case LineSegment.Orientation
            Case Orientation.Sill
                Thickness = oPartOffsetList.SillT
            Case Orientation.Head
                Thickness = oPartOffsetList.HeadT
            Case Orientation.Left_Jamb
                Thickness = oPartOffsetList.LeftSideT
            Case Orientation.Right_Jamb
                Thickness = oPartOffsetList.RightSideT
        End Select
        Return Thickness

    End Function

    Private Function GetInstructionValues(ByVal oInstruction As MultilevelBomInstruction) As String
        If oInstruction Is Nothing Then Return ""
        Return oInstruction.Value
    End Function

    ''' <summary>
    ''' Falls back to 0 for a missing instruction or non-numeric text, so CSng is reached only with
    ''' numeric input.
    ''' </summary>
    Private Function GetInstructionValues_Numeric(ByVal oInstruction As MultilevelBomInstruction) As Single
        Dim sValue As Single = 0
        If oInstruction Is Nothing Then Return sValue
        If Not IsNumeric(oInstruction.Value) Then Return sValue
        Return CSng(oInstruction.Value)
    End Function

    ''' <summary>
    ''' Reads only the first non-Nothing row. If its column is DBNull the result stays "" because
    ''' the loop exits either way, and a missing column name raises an error.
    ''' </summary>
    Private Function DataLookupAttr(ByVal sqlStatement As String, ByVal WhichAttr As String) As String

        Dim RetAttr As String = ""
        Dim dt As DataTable = Nothing

        FillAttributeDataset(sqlStatement, dt)
        If dt Is Nothing Then Return RetAttr

        For Each dr As DataRow In dt.Rows
            If Not dr Is Nothing Then
                If Not IsDBNull(dr(WhichAttr)) Then RetAttr = dr(WhichAttr)
                Exit For
            End If
        Next

        Return RetAttr

    End Function

    ''' <summary>
    ''' A cached entry that is not a DataTable fails the cast, and the swallowed exception sends
    ''' control to a fresh query. If the query returns no tables, oDT keeps its incoming value.
    ''' </summary>
    Private Sub FillAttributeDataset(ByVal strSQL As String, ByRef oDT As DataTable)

        Dim bNeedToPopulate As Boolean = True
        Dim oDataSet As Object = GetDataSet(strSQL)
        Dim oDataAccessExt As PKDataAccess
        Dim oDS As DataSet

        If (Not (IsNothing(oDataSet))) Then
            Try
                oDT = CType(oDataSet, DataTable)
                bNeedToPopulate = False
            Catch exCast As Exception

            End Try
        End If

        If (bNeedToPopulate = True) Then
            oDataAccessExt = New PKDataAccess(Me)
            oDS = oDataAccessExt.ExecuteQuery(strSQL)
            If Not oDS Is Nothing Then
                If oDS.Tables.Count > 0 Then
                    oDT = oDS.Tables(0)
                End If
            End If
            ' Caches the result under the SQL text even when oDT is Nothing. A cached Nothing is
            ' read as a miss, so the query runs again next time.
            AddToPropertyBag(PropertyBag, strSQL, oDT)
        End If

    End Sub

    Private Function GetDataSet(ByVal Model As String) As Object

        Dim oDS As Object = FindProperty(PropertyBag, Model)
        GetDataSet = oDS

    End Function

    ''' <summary>
    ''' Replaces an existing key instead of calling Add, because Hashtable.Add throws on a duplicate
    ''' key.
    ''' </summary>
    Public Sub AddToPropertyBag(ByVal APropertyBag As Hashtable, ByVal Key As Object, ByVal Value As Object)

        If APropertyBag.Contains(Key) Then
            APropertyBag(Key) = Value
        Else
            APropertyBag.Add(Key, Value)
        End If

    End Sub

    ''' <summary>
    ''' A Nothing bag or an absent key both give Nothing, because the Hashtable indexer returns
    ''' Nothing for unknown keys.
    ''' </summary>
    Public Function FindProperty(ByVal APropertyBag As Hashtable, ByVal FindKey As Object) As Object

        Dim RetObject As Object = Nothing

        If Not IsNothing(APropertyBag) Then
            RetObject = APropertyBag(FindKey)
        End If

        Return RetObject

    End Function

    ''' <summary>
    ''' Depth-first flattening: this level's parts come first, then each child BOM's parts in
    ''' enumeration order. The same part object reached twice appears twice.
    ''' </summary>
    Private Function GetAllParts(ByVal oMLB As MultilevelBom) As MultilevelBomPartList

        Dim oPartList As New MultilevelBomPartList
        oPartList.AddRange(oMLB.Parts)

        For Each oBom As MultilevelBom In oMLB
            Dim oPartsInBom As MultilevelBomPartList = GetAllParts(oBom)
            If Not (oPartsInBom) Is Nothing AndAlso oPartsInBom.Count > 0 Then
                oPartList.AddRange(oPartsInBom)
            End If
        Next

        Return oPartList
    End Function


#End Region

End Class
