' Splits over-long extruded frame parts of a bill-of-materials assembly into pieces, and supplies
' stock lengths for bending radius extrusions. The splice routine walks an assembly's parts and
' shortens each qualifying part in place to its first piece. For each remaining piece it builds a
' copy, and only after the walk does it append the copies and re-sort the assembly. The
' radius-length function looks up stock rows for a profile, preferring the longest T1-tenon
' length, then the longest mill length, then a longer painted length, and falls back to a fixed
' maximum. The scrap and maximum helpers return constants whatever profile is passed.
Imports System.Math

Imports ZALDETIA.Compatibility.System.Windows.Forms

Imports ZALDETIA.DataLayer
Imports TormeVex
Imports ZALDETIA.ProductLibrary
Imports WeltaRia.StandardFunctions.Functions
Imports ZALDETIA.FunctionLibrary

Imports WeltaRia
Imports TormeVex.ExtensionMethods

Imports WeltaRiaLibrary.FinanceGlue
Imports ZALDETIA.Utility


Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' Each qualifying part longer than 146 is cut into 146-long pieces plus a remainder, and the
    ''' last piece is never left under 12. A part is left alone if it has a RemoveAssembly
    ''' instruction, lacks a numeric profile, lacks either cut length instruction, or has a
    ''' non-numeric Cut Length. Common is only passed through to SortPartsList.
    ''' </summary>
    Private Sub SpliceFoldingDoorFrameParts_DivideAndAddNewParst(ByVal Common As VSACommon, ByVal oAssembly As MultilevelBom)

        ' New pieces are gathered here rather than added to oAssembly.Parts inside the loop,
        ' because adding to the collection being walked by For Each would break the enumeration.
        Dim oSpliceList As New MultilevelBomPartList

        For Each oPart As MultilevelBomPart In oAssembly.Parts
            ' Both cut length instructions must exist because each piece gets its decimal and
            ' fractional values rewritten. Only the decimal one has to be numeric, since the
            ' fractional text is rebuilt from it.
            If oPart.Instructions.Item("RemoveAssembly") Is Nothing _
                AndAlso Not oPart.Instructions("Profile") Is Nothing AndAlso IsNumeric(oPart.Instructions("Profile").Value) _
                AndAlso (Not oPart.Instructions.Item("Cut Length") Is Nothing _
                And Not oPart.Instructions.Item("Cut Length (Fractional Inches)") Is Nothing) _
                AndAlso IsNumeric(oPart.Instructions("Cut Length").Value) Then

                'Check if Part needs to be Spliced
                Dim iTotalLength As Single = oPart.Instructions("Cut Length").Value

                ' A part of exactly 146 or less is not spliced.
                If iTotalLength > 146 Then
                    ' This is a ratio, not a whole count. 300 / 146 gives about 2.05, so the "> 2"
                    ' branch runs and a third piece is made. 292 / 146 gives exactly 2 and stops
                    ' at two pieces of 146.
                    Dim iNumberOfPartsNeeded As Single = iTotalLength / 146
                    ' Pieces that are not needed stay 0, and the > 0 checks further down rely on
                    ' that to decide how many copies to create.
                    Dim iLength1 As Single = 0
                    Dim iLength2 As Single = 0
                    Dim iLength3 As Single = 0
                    Dim iLength4 As Single = 0
                    Dim iLength5 As Single = 0
                    Dim iLength6 As Single = 0
                    Dim iLength7 As Single = 0


                    If Not oPart.Instructions("Profile") Is Nothing Then
                        If oPart.Instructions("Profile").Value = "2584" Then
                            Dim asdf As String = ""
                        End If
                    End If


                    ' Each nested level fixes the previous piece at 146 and gives the next piece
                    ' whatever length remains.
                    If iNumberOfPartsNeeded > 1 Then
                        iLength1 = 146
                        iLength2 = iTotalLength - iLength1

                        ' If the remainder would be shorter than 12, 12 is moved to it from the
                        ' previous piece, so the total is unchanged: 150 becomes 134 and 16
                        ' instead of 146 and 4. A short remainder can only occur at the deepest
                        ' level reached, so no later level overwrites an adjusted piece.
                        If iLength2 < 12 Then
                            iLength2 += 12
                            iLength1 -= 12
                        End If

                        ' Trace for 300: the level above gives 146 and 154. Here the second piece
                        ' becomes 146 and the third 8, which the check below turns into 134 and
                        ' 20, still totalling 300.
                        If iNumberOfPartsNeeded > 2 Then
                            iLength2 = 146
                            iLength3 = iTotalLength - iLength1 - iLength2

                            If iLength3 < 12 Then
                                iLength3 += 12
                                iLength2 -= 12
                            End If


                            If iNumberOfPartsNeeded > 3 Then
                                iLength3 = 146
                                iLength4 = iTotalLength - iLength1 - iLength2 - iLength3

                                If iLength4 < 12 Then
                                    iLength4 += 12
                                    iLength3 -= 12
                                End If


                                If iNumberOfPartsNeeded > 4 Then
                                    iLength4 = 146
                                    iLength5 = iTotalLength - iLength1 - iLength2 - iLength3 - iLength4

                                    If iLength5 < 12 Then
                                        iLength5 += 12
                                        iLength4 -= 12
                                    End If

                                    If iNumberOfPartsNeeded > 5 Then
                                        iLength5 = 146
                                        iLength6 = iTotalLength - iLength1 - iLength2 - iLength3 - iLength4 - iLength5

                                        If iLength6 < 12 Then
                                            iLength6 += 12
                                            iLength5 -= 12
                                        End If

                                        ' Seven pieces is the deepest level; the seventh piece
                                        ' takes whatever remains after the first six.
                                        If iNumberOfPartsNeeded > 6 Then
                                            iLength6 = 146
                                            iLength7 = iTotalLength - iLength1 - iLength2 - iLength3 - iLength4 - iLength5 - iLength6

                                            If iLength7 < 12 Then
                                                iLength7 += 12
                                                iLength6 -= 12
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' Whenever the split ran, iLength1 is 146 or 134, so this holds and the
                        ' original part keeps the first piece.
                        If iLength1 > 0 Then
                            'Cut Length
                            iLength1 = GeneralMath.Round(iLength1, 1 / 64, GeneralMath.RoundDirection.Nearest)
                            ' The fractional text comes from the same rounded value with an inch
                            ' mark (Chr(34)) appended, so the two cut length instructions stay
                            ' consistent.
                            oPart.Instructions("Cut Length").Value = iLength1
                            'Cut Length Fractional Inches
                            oPart.Instructions("Cut Length (Fractional Inches)").Value = CommonConstants.Num2Frac(iLength1) & Chr(34)
                            If iLength2 > 0 Then
                                Dim oNewPartGroup As New MultilevelBomPart
                                ' Each piece is rounded to the nearest 1/64 on its own, so the
                                ' rounded pieces may not add up exactly to the original cut
                                ' length.
                                iLength2 = GeneralMath.Round(iLength2, 1 / 64, GeneralMath.RoundDirection.Nearest)
                                ' The part returned by CopyBOMParts from oPart is used as the new
                                ' piece. Its cut length instructions are then overwritten with
                                ' this piece's values, so oPart already holding the first piece's
                                ' length does not matter.
                                oNewPartGroup = CopyBOMParts(oNewPartGroup, oPart)
                                'Cut Length
                                oNewPartGroup.Instructions("Cut Length").Value = iLength2
                                'Cut Length Fractional Inches
                                oNewPartGroup.Instructions("Cut Length (Fractional Inches)").Value = CommonConstants.Num2Frac(iLength2) & Chr(34)

                                oNewPartGroup.Description &= " (#2)"
                                oSpliceList.Add(oNewPartGroup)

                                ' Each deeper block repeats these steps for the next piece and is
                                ' reached only if the previous piece was created.
                                If iLength3 > 0 Then
                                    Dim oNewPartGroup2 As New MultilevelBomPart
                                    iLength3 = GeneralMath.Round(iLength3, 1 / 64, GeneralMath.RoundDirection.Nearest)
                                    oNewPartGroup2 = CopyBOMParts(oNewPartGroup2, oPart)

                                    'Cut Length
                                    oNewPartGroup2.Instructions("Cut Length").Value = iLength3
                                    'Cut Length Fractional Inches
                                    oNewPartGroup2.Instructions("Cut Length (Fractional Inches)").Value = CommonConstants.Num2Frac(iLength3) & Chr(34)

                                    oNewPartGroup2.Description &= " (#3)"
                                    oSpliceList.Add(oNewPartGroup2)


                                    If iLength4 > 0 Then
                                        Dim oNewPartGroup3 As New MultilevelBomPart
                                        iLength4 = GeneralMath.Round(iLength4, 1 / 64, GeneralMath.RoundDirection.Nearest)
                                        oNewPartGroup3 = CopyBOMParts(oNewPartGroup3, oPart)

                                        'Cut Length
                                        oNewPartGroup3.Instructions("Cut Length").Value = iLength4
                                        'Cut Length Fractional Inches
                                        oNewPartGroup3.Instructions("Cut Length (Fractional Inches)").Value = CommonConstants.Num2Frac(iLength4) & Chr(34)

                                        oNewPartGroup3.Description &= " (#4)"
                                        oSpliceList.Add(oNewPartGroup3)


                                        If iLength5 > 0 Then
                                            Dim oNewPartGroup4 As New MultilevelBomPart
                                            iLength5 = GeneralMath.Round(iLength5, 1 / 64, GeneralMath.RoundDirection.Nearest)
                                            oNewPartGroup4 = CopyBOMParts(oNewPartGroup4, oPart)

                                            'Cut Length
                                            oNewPartGroup4.Instructions("Cut Length").Value = iLength5
                                            'Cut Length Fractional Inches
                                            oNewPartGroup4.Instructions("Cut Length (Fractional Inches)").Value = CommonConstants.Num2Frac(iLength5) & Chr(34)

                                            oNewPartGroup4.Description &= " (#5)"
                                            oSpliceList.Add(oNewPartGroup4)

                                            If iLength6 > 0 Then
                                                Dim oNewPartGroup5 As New MultilevelBomPart
                                                iLength6 = GeneralMath.Round(iLength6, 1 / 64, GeneralMath.RoundDirection.Nearest)
                                                oNewPartGroup5 = CopyBOMParts(oNewPartGroup5, oPart)

                                                'Cut Length
                                                oNewPartGroup5.Instructions("Cut Length").Value = iLength6
                                                'Cut Length Fractional Inches
                                                oNewPartGroup5.Instructions("Cut Length (Fractional Inches)").Value = CommonConstants.Num2Frac(iLength6) & Chr(34)

                                                oNewPartGroup5.Description &= " (#6)"
                                                oSpliceList.Add(oNewPartGroup5)

                                                If iLength7 > 0 Then
                                                    Dim oNewPartGroup6 As New MultilevelBomPart
                                                    iLength7 = GeneralMath.Round(iLength7, 1 / 64, GeneralMath.RoundDirection.Nearest)
                                                    oNewPartGroup6 = CopyBOMParts(oNewPartGroup6, oPart)

                                                    'Cut Length
                                                    oNewPartGroup6.Instructions("Cut Length").Value = iLength7
                                                    'Cut Length Fractional Inches
                                                    oNewPartGroup6.Instructions("Cut Length (Fractional Inches)").Value = CommonConstants.Num2Frac(iLength7) & Chr(34)

                                                    oNewPartGroup6.Description &= " (#7)"
                                                    oSpliceList.Add(oNewPartGroup6)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            ' This is done after all copies are made, so any description
                            ' CopyBOMParts takes from oPart does not carry this suffix.
                            oPart.Description &= " (#1)"
                        End If
                    End If
                End If

            End If
        Next

        ' Appending after the whole walk means the new pieces are not themselves examined for
        ' splicing.
        For Each oNewPart As MultilevelBomPart In oSpliceList
            oAssembly.Parts.Add(oNewPart)
        Next

        ' The assembly is sorted once, after all additions, rather than once per spliced part.
        SortPartsList(Common, oAssembly)
    End Sub


    ''' <summary>
    ''' Returns the stock length to use when bending a profile, and reports through bIsT1 whether
    ''' that length came from a T1 tenon row.
    ''' </summary>
    Private Function SpliceRadiusAluminumExtrusions_GetRadiusBendingLength(ByVal strProfile As String, ByVal strColor As String, ByRef bIsT1 As Boolean) As Single
        Dim iRadiusBendingLength As Single = 0
        ' bIsT1 is ByRef and is reset here, so a caller never sees a value left over from an
        ' earlier call.
        bIsT1 = False

        ' Mill stock is queried first, with "Mill" and 0 passed to the shared lookup.
        Dim oDT_Bendable As System.Data.DataTable = CSSharedFunctions.BOM_GetPaintedExtrusionPartNumber(DirectCast(Me, VSAPKLibrary).LibraryObject, strProfile, "Mill", 0)

        If Not (oDT_Bendable Is Nothing) AndAlso oDT_Bendable.Rows.Count > 0 Then
            For Each oRow As System.Data.DataRow In oDT_Bendable.Rows
                ' Only T1 rows count in this pass, and rows with a DBNull tenon type are skipped
                ' before the comparison. bIsT1 is set only when a T1 row's length beats the
                ' current best, which starts at 0, so a T1 row with no positive length leaves it
                ' False.
                If Not oRow.Item("Tenon Type") Is Nothing AndAlso Not IsDBNull(oRow.Item("Tenon Type")) Then
                    If oRow.Item("Tenon Type") = "T1" Then
                        If Not oRow.Item("Length") Is Nothing AndAlso IsNumeric(oRow.Item("Length")) Then
                            If CSng(oRow.Item("Length")) > iRadiusBendingLength Then
                                ' Example: with rows T1 144 and T2 240, this pass gives 144 with
                                ' bIsT1 True, and the 240 row is never used.
                                iRadiusBendingLength = oRow.Item("Length")
                                bIsT1 = True
                            End If
                        End If
                    End If
                End If
            Next

            ' Without a usable T1 row, the longest numeric length of any mill row is taken; rows
            ' whose length is DBNull fail IsNumeric and are skipped.
            If Not bIsT1 Then
                For Each oRow As System.Data.DataRow In oDT_Bendable.Rows
                    If Not oRow.Item("Length") Is Nothing AndAlso IsNumeric(oRow.Item("Length")) Then
                        If CSng(oRow.Item("Length")) > iRadiusBendingLength Then
                            iRadiusBendingLength = oRow.Item("Length")
                        End If
                    End If
                Next
            End If
        End If

        ' Painted stock is consulted only when no T1 length was found and a color other than empty
        ' or Mill was given. It can only raise the length, never lower it, because a row must beat
        ' the current best.
        If Not bIsT1 And Not (strColor = "" Or strColor = "Mill") Then
            Dim oDT_Bendable_Painted As System.Data.DataTable = CSSharedFunctions.BOM_GetPaintedExtrusionPartNumber(DirectCast(Me, VSAPKLibrary).LibraryObject, strProfile, strColor, 0)

            If Not (oDT_Bendable_Painted Is Nothing) AndAlso oDT_Bendable_Painted.Rows.Count > 0 Then
                For Each oRow As System.Data.DataRow In oDT_Bendable_Painted.Rows
                    If Not oRow.Item("Length") Is Nothing AndAlso IsNumeric(oRow.Item("Length")) Then
                        If CSng(oRow.Item("Length")) > iRadiusBendingLength Then
                            iRadiusBendingLength = oRow.Item("Length")
                        End If
                    End If
                Next
            End If
        End If


        ' Zero means neither lookup gave a positive length, including when a table is missing or
        ' empty; the fixed maximum of 192 is used then.
        If iRadiusBendingLength = 0 Then
            iRadiusBendingLength = SpliceRadiusAluminumExtrusions_GetMaxRadiusBendingLength(strProfile)
        End If


        Return iRadiusBendingLength
    End Function

    Private Function SpliceRadiusAluminumExtrusions_GetRadiusBendingScrap(ByVal strProfile As String) As Single
        ' Scrap is 24 for every profile; strProfile is not read.
        Dim iRadiusBendingScrap As Single = 24

        Return iRadiusBendingScrap
    End Function

    Private Function SpliceRadiusAluminumExtrusions_GetMaxRadiusBendingLength(ByVal strProfile As String) As Single
        ' This is also constant, and it is the fallback used when the stock lookups yield no
        ' length.
        Dim iMaxRadiusBendingLength As Single = 192

        Return iMaxRadiusBendingLength
    End Function

End Class
