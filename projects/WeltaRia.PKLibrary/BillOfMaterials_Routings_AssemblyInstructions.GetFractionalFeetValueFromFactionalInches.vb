' Helpers that edit and read the instruction lists and routing of MultilevelBom assemblies and
' their parts, working only on the objects passed in and keeping no state of their own. Numeric
' assembly and part values get a companion "(Fractional Inches)" instruction; for assemblies this
' happens through a mutual call that stops because the fractional text ends in an inch mark and is
' not numeric. Other helpers turn an inch string into feet-and-inches text, do angle math, remove
' a work center or instruction, copy instruction lists, read values with defaults, and push an
' instruction down the subassembly tree.
Imports TormeVex
Imports TormeVex.Scheduling
Imports WeltaRia.VSAPKLibrary

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary
    '------------------------------------------------------------------
    Private Function GetFractionalFeetValueFromFactionalInches(ByVal strFraction As String) As String
        ' Turns an inch string into feet-and-inches text; e.g. "32 1/2" + Chr(34) becomes "2' 8
        ' 1/2" + Chr(34), since 32/12 is 2.666667 and .666667 times 12 rounds to 8.
        Dim strFeetFraction As String = strFraction

        ' Chr(34) is the inch mark; Replace drops every one of them, not just the trailing one.
        If strFraction.EndsWith(Chr(34)) Then
            strFeetFraction = strFraction.Replace(Chr(34), "")
        End If
        Dim _stroutput As String = strFeetFraction
        Dim strAfterSpace As String = ""
        ' Only a value holding both a space and a slash is split into a whole part and a fraction;
        ' the fraction is put back unchanged at the end.
        If strFraction.Contains(" ") And strFraction.Contains("/") Then
            Dim values As Array = Split(strFeetFraction, " ", 2) '32 1/12
            _stroutput = values(0)
            strAfterSpace = values(1)
        End If

        Dim sdblNumeretor As Single = 0
        ' A non-numeric whole part skips all conversion and returns the string with the inch mark
        ' removed.
        If IsNumeric(_stroutput) Then
            sdblNumeretor = CSng(_stroutput)
            Dim sdblDemonator As Single = CSng(sdblNumeretor / 12)
            Dim sFinalvalue As String = CStr(sdblDemonator)
            Dim sAfterDecimal As String = ""
            ' A decimal point means the quotient has leftover inches; the integer part becomes the
            ' feet, written with Chr(39).
            If sFinalvalue.Contains(".") Then
                Dim values As Array = Split(sFinalvalue, ".", 2)
                sFinalvalue = values(0)
                sAfterDecimal = "." & values(1)
                strFeetFraction = sFinalvalue & Chr(39)

                If IsNumeric(sAfterDecimal) Then
                    ' The leftover part of a foot is turned back into inches, so "30" gives 2.5,
                    ' then .5 * 12 = 6, giving "2' 6".
                    Dim dfractionalvalue As Single = GeneralMath.Round(CSng(CDbl(sAfterDecimal) * 12), 1, GeneralMath.RoundDirection.Nearest)
                    Dim sfractionalvalue As String = CStr(dfractionalvalue)
                    strFeetFraction = strFeetFraction & " " & sfractionalvalue
                    If strAfterSpace.Length > 0 Then
                        strFeetFraction = strFeetFraction & " " & strAfterSpace & Chr(34)
                    End If
                End If
            Else
                ' An exact number of feet, e.g. 24 inches, gives just "2'" plus any fraction.
                strFeetFraction = sFinalvalue & "'"
                If strAfterSpace.Length > 0 Then
                    strFeetFraction = strFeetFraction & " " & strAfterSpace & Chr(34)
                End If
            End If
        End If
        Return strFeetFraction
    End Function
    '------------------------------------------------------------------
    Private Function Asin(ByVal x As Single) As Single
        ' Arcsine written as Atan(x / Sqrt(1 - x^2)); for |x| > 1 the square root is of a negative
        ' number, so the result is NaN.
        Return System.Math.Atan(x / System.Math.Sqrt(-x * x + 1.0F))
    End Function
    '------------------------------------------------------------------
    Private Function ConvertRadiansToDegrees(ByVal RadianValue As Single) As Single
        ' Multiplies by 180/pi, so pi radians gives 180.
        Return RadianValue * (180.0 / System.Math.PI)
    End Function
    '------------------------------------------------------------------
    Private Sub AddNewAssemblyInstruction(ByVal oAssembly As MultilevelBom, ByVal strInstructionName As String, ByVal strValue As String)
        ' An empty value adds nothing and removes nothing.
        If strValue = "" Then Exit Sub

        ' An instruction with the same name is overwritten rather than duplicated.
        If Not oAssembly.Instructions(strInstructionName) Is Nothing Then
            oAssembly.Instructions(strInstructionName).Value = strValue
        Else
            oAssembly.Instructions.Add(New MultilevelBomInstruction(strInstructionName, strValue))
        End If
        ' Numeric values get a fractional-inch companion unless the name matches one of these
        ' exclusions. The companion's value ends in an inch mark, so it fails IsNumeric and the
        ' recursion ends after one level.
        If (IsNumeric(strValue) And Not strInstructionName.Contains("Profile") And Not strInstructionName.Contains("Quantity") And Not strInstructionName.Contains("Sort") And Not strInstructionName.Contains("Angle") And Not strInstructionName.Contains(" - ") And strInstructionName <> "MPU Units" And Not strInstructionName.Contains("Leadtime") And Not strInstructionName.Contains("Unit Location ID") And Not strInstructionName.Contains("Bottom Glass Percentage") And strInstructionName <> "Station" And Not strInstructionName.Contains("1128M") And Not strInstructionName.Contains("Sash Clamp Barcode")) Then
            AddNewFractionalAssemblyInstruction(oAssembly, strInstructionName, CSng(strValue))
        End If
    End Sub
    '------------------------------------------------------------------
    Private Sub AddNewFractionalAssemblyInstruction(ByVal oAssembly As MultilevelBom, ByVal strInstructionName As String, ByVal sValue As Single)
        Dim strValue As String

        ' The value is converted by GeneralMath.ConvertDecimalToFraction with a step of 0.015625
        ' (1/64) and Nearest rounding, then given an inch mark.
        strValue = GeneralMath.ConvertDecimalToFraction(sValue, 0.015625F, GeneralMath.RoundDirection.Nearest) & Chr(34)
        If strValue.StartsWith(" ") Then strValue = strValue.Remove(0, 1)
        ' Goes back through AddNewAssemblyInstruction, so a repeated call updates the existing
        ' companion.
        AddNewAssemblyInstruction(oAssembly, strInstructionName & " (Fractional Inches)", strValue)
    End Sub
    '------------------------------------------------------------------
    Private Sub AddNewPartInstruction(ByVal oPart As MultilevelBomPart, ByVal strInstructionName As String, ByVal strValue As String)
        If strValue = "" Then Exit Sub

        ' Unlike assemblies, parts always get a new entry, so a repeated name gives duplicates.
        oPart.Instructions.Add(New MultilevelBomInstruction(strInstructionName, strValue))
        ' The exclusion list differs from the assembly one, e.g. "(Millimeters)", "(Coded)" and
        ' "Part Number" are skipped here.
        If (IsNumeric(strValue) And Not strInstructionName.Contains("Profile") And Not strInstructionName.Contains("Sort") And Not strInstructionName.Contains("Quantity") And Not strInstructionName.Contains("(Millimeters)") And Not strInstructionName.Contains("Schedule") And Not strInstructionName.Contains("(Coded)") And Not strInstructionName.Contains("W - ") And Not strInstructionName.Contains("M - ") And Not strInstructionName.Contains("Part Number") And Not strInstructionName.Contains("Bottom Glass Percentage") And strInstructionName <> "Station") Then
            AddNewFractionalPartInstruction(oPart, strInstructionName, CSng(strValue))
        End If
    End Sub
    '------------------------------------------------------------------
    Private Sub AddNewFractionalPartInstruction(ByVal oPart As MultilevelBomPart, ByVal strInstructionName As String, ByVal sValue As Single)
        Dim strValue As String = GeneralMath.ConvertDecimalToFraction(sValue, 0.015625F, GeneralMath.RoundDirection.Nearest) & Chr(34)

        ' The length check keeps a value made only of a space from losing its sole character.
        If strValue.StartsWith(" ") And strValue.Length > 1 Then strValue = strValue.Substring(1, strValue.Length - 1)
        ' When only the inch mark is left, the value is written as 0 inches.
        If strValue = Chr(34) Then
            strValue = "0" & Chr(34)
        End If
        ' Added directly rather than through AddNewPartInstruction, so no further companion is
        ' created.
        oPart.Instructions.Add(New MultilevelBomInstruction(strInstructionName & " (Fractional Inches)", strValue))
    End Sub
    '------------------------------------------------------------------
    Private Function DeleteRoutingFromAssembly(ByVal oAssembly As MultilevelBom, ByVal strWorkCenterName As String) As ArrayList
        ' The routing is rebuilt as a new list holding every workstation whose name differs from
        ' strWorkCenterName.
        Dim oMultilevelBomList As New ArrayList

        Try
            For Each oWorkstation As Workstation In oAssembly.Routing
                Dim strName As String = oWorkstation.Name

                Select Case strName
                    ' A Select Case with a variable case label is a string equality test, so every
                    ' workstation with that name is dropped.
                    Case strWorkCenterName
                        'do not add this work center to the new list
                    Case Else
                        oMultilevelBomList.Add(oWorkstation)
                End Select

            Next
        Catch
        End Try
        ' If the loop throws, the exception is swallowed and the routing becomes the partial list
        ' built so far.
        oAssembly.Routing = oMultilevelBomList
        ' Callers get Nothing; the result lives in oAssembly.Routing.
        Return Nothing
    End Function
    '------------------------------------------------------------------
    Private Sub DeleteInstructionFromAssembly(ByVal oAssembly As MultilevelBom, ByVal oInstruction As MultilevelBomInstruction)
        If Not oInstruction Is Nothing Then
            oAssembly.Instructions.Remove(oInstruction)
        End If
    End Sub
    '------------------------------------------------------------------
    Private Sub DeleteInstructionFromPart(ByVal oPart As MultilevelBomPart, ByVal oInstruction As MultilevelBomInstruction)
        If Not oInstruction Is Nothing Then
            oPart.Instructions.Remove(oInstruction)
        End If
    End Sub
    '------------------------------------------------------------------
    Private Function CloneInstructionList(ByVal oList As MultilevelBomInstructionList) As MultilevelBomInstructionList
        ' Always returns a list; a Nothing or empty input gives an empty one.
        Dim oInstructionClonedList As New MultilevelBomInstructionList
        Dim oInstruction As MultilevelBomInstruction

        If Not oList Is Nothing Then
            If oList.Count > 0 Then
                For Each oInstruction In oList
                    ' Each entry is a new instruction with Name, Value and InstructionType copied,
                    ' so edits to the copy do not reach oList's items.
                    oInstructionClonedList.Add(New MultilevelBomInstruction(oInstruction.Name, oInstruction.Value, oInstruction.InstructionType))
                Next
            End If
        End If
        Return oInstructionClonedList
    End Function
    '------------------------------------------------------------------
    Private Function GetInstructionValueFromAssemblyInstruction(ByVal strInstructionName As String, ByVal oAssembly As MultilevelBom) As String
        Dim strValue As String = ""

        ' Lookup is by name; a missing instruction gives "".
        If Not oAssembly.Instructions(strInstructionName) Is Nothing Then
            strValue = oAssembly.Instructions(strInstructionName).Value
        End If
        Return strValue
    End Function
    '------------------------------------------------------------------
    Private Function GetInstructionValues(ByVal oInstruction As MultilevelBomInstruction) As String
        If oInstruction Is Nothing Then Return ""
        Return oInstruction.Value
    End Function
    '------------------------------------------------------------------
    Private Function GetInstructionValues_Numeric(ByVal oInstruction As MultilevelBomInstruction) As Single
        ' Nothing or a non-numeric value both give 0, so callers can't tell them apart from a real
        ' zero.
        If oInstruction Is Nothing Then Return 0
        If Not IsNumeric(oInstruction.Value) Then Return 0
        ' The string value is converted implicitly to Single.
        Return oInstruction.Value
    End Function
    '------------------------------------------------------------------
    Private Sub AddAssembyInstructionToAllSubassemblies(ByVal oAssembly As MultilevelBom, ByVal oInstruction As MultilevelBomInstruction)
        If oInstruction Is Nothing Then Exit Sub

        ' Only bills without an instruction of that name get a copy and are recursed into; a bill
        ' that already has one is skipped, and so are its subassemblies.
        For Each oBom As MultilevelBom In oAssembly
            If oBom.Instructions(oInstruction.Name) Is Nothing Then
                ' The copy carries Name and Value only, not InstructionType.
                Dim oNewInstruction As New MultilevelBomInstruction(oInstruction.Name, oInstruction.Value)

                oBom.Instructions.Add(oNewInstruction)
                AddAssembyInstructionToAllSubassemblies(oBom, oNewInstruction)
            End If
        Next
    End Sub
    '------------------------------------------------------------------
End Class
