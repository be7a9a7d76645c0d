' Splits curved aluminum extrusion parts in a multilevel bill of materials into shorter pieces
' when the bent length exceeds the usable bending length for their profile. For each qualifying
' part, the radius instruction is parsed into radius/length segments, and neighbours with equal
' radius are merged. Each segment then gets a two-letter code (M middle split, J joined, S cut, U
' undecided) through a fixed order of passes, and each pass only touches segments still left
' undecided by the earlier ones. The codes are then grouped into pieces, and each piece becomes a
' part with rewritten radius, cut length and end angles. The original part is kept as the first
' piece, and the others are inserted right after it. Splice indicators are then added, and nested
' assemblies are handled by recursion.
Imports TormeVex
Imports ZALDETIA.UserLibrary
Imports ZALDETIA.DataAccessLibrary

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "Multilevel BOM - GetBendingLength"
    ''' <summary>
    ''' Works on one assembly level in place, rewriting and inserting parts in oAssembly.Parts, then
    ''' repeats for every nested MultilevelBom it enumerates.
    ''' </summary>
    Private Sub SpliceRadiusAluminumExtrusions(ByVal oAssembly As TormeVex.MultilevelBom)

        ' Runs backwards because a split part inserts its extra pieces at i + 1. That leaves the
        ' lower, still unvisited indices unchanged, and the new pieces are never processed again.
        For i As Integer = oAssembly.Parts.Count - 1 To 0 Step -1
            Dim oPart As MultilevelBomPart = oAssembly.Parts(i)

            Dim oPartClassInstruction As MultilevelBomInstruction = oPart.Instructions("Part Class")
            Dim oPartCutLengthInstruction As MultilevelBomInstruction = oPart.Instructions("Cut Length")
            Dim oPartRadiusInstruction As MultilevelBomInstruction = oPart.Instructions("Radius")

            ' A part is left untouched unless it has Cut Length, Radius and Part Class, and its
            ' class is exactly "Aluminum Extrusion".
            If oPartCutLengthInstruction Is Nothing Then Continue For
            If oPartRadiusInstruction Is Nothing Then Continue For
            If oPartClassInstruction Is Nothing Then Continue For
            If oPartClassInstruction.Value <> "Aluminum Extrusion" Then Continue For

            Dim dTolerance As Single = 0.009

            Dim oProfileInstruction As MultilevelBomInstruction = oPart.Instructions("Profile")
            If oProfileInstruction Is Nothing Then Continue For
            ' Only parts whose Profile instruction equals their own ID go on; any other part is
            ' skipped.
            If oProfileInstruction.Value <> oPart.ID Then Continue For

            Dim dPartLength As Single = oPartCutLengthInstruction.Value
            Dim dPartLength_Original As Single = dPartLength

            Dim sColor As String = GetInstructionValues(oPart.Instructions("Color"))
            Dim bExcludeCustomColors As Boolean = False

            ' The three values looked up for the profile (and color for the first) are combined
            ' below into the longest piece that may be bent.
            Dim dRadiusBendingLength As Single = SpliceRadiusAluminumExtrusions_GetRadiusBendingLength(oProfileInstruction.Value, sColor, bExcludeCustomColors)
            Dim dRadiusBendingScrap As Single = SpliceRadiusAluminumExtrusions_GetRadiusBendingScrap(oProfileInstruction.Value) 'Includes attachment plate, etc
            Dim dMaxRadiusBendingLength As Single = SpliceRadiusAluminumExtrusions_GetMaxRadiusBendingLength(oProfileInstruction.Value)

            ' Usable length is the bending length minus scrap, unless the cap is smaller. For
            ' example, bending length 240, cap 200 and scrap 12 give 200 - 12 = 188, not 228.
            Dim dMaxRadiusLength As Single = dRadiusBendingLength - dRadiusBendingScrap

            If dMaxRadiusBendingLength < dRadiusBendingLength Then dMaxRadiusLength = dMaxRadiusBendingLength - dRadiusBendingScrap

            ' If scrap is as large as the available length, no split can fit, so the part is left
            ' as it is.
            If dMaxRadiusLength <= 0 Then Continue For

            Dim lstRadiusArray As New List(Of Single())
            ' A plain number means one arc whose length is the whole cut length. Otherwise the
            ' text is a comma list such as 12(@30"),0(@5"): brackets and inch marks are stripped,
            ' then each item is split at "@" into radius and length.
            If Microsoft.VisualBasic.IsNumeric(oPartRadiusInstruction.Value) Then
                lstRadiusArray.Add(New Single() {CType(oPartRadiusInstruction.Value, Single), dPartLength})
            Else
                Dim dataSplit1() As String = Split(Replace(Replace(Replace(oPartRadiusInstruction.Value, "(", ""), ")", ""), """", ""), ",")
                For Each data1 As String In dataSplit1
                    Dim dataSplit2() As String = Split(data1, "@")
                    ' Items without exactly one "@", or with a non-numeric side, are dropped
                    ' silently, so a fully unreadable value ends with an empty list.
                    If dataSplit2.Length <> 2 Then Continue For
                    If Not Microsoft.VisualBasic.IsNumeric(dataSplit2(0)) OrElse Not Microsoft.VisualBasic.IsNumeric(dataSplit2(1)) Then Continue For

                    lstRadiusArray.Add(New Single() {CType(dataSplit2(0), Single), CType(dataSplit2(1), Single)})
                Next
            End If
            ' With no parsed segment there is nothing to splice, so the part stays unchanged.
            If lstRadiusArray.Count <= 0 Then Continue For

            ' Neighbouring segments with equal radius are merged by adding their lengths. For
            ' example, 10@20, 10@15, 0@5 becomes 10@35, 0@5. The combined list holds the same
            ' arrays as the source, so the addition also changes the first entry of each run in
            ' lstRadiusArray.
            Dim lstRadiusArray_Combined As New List(Of Single())
            For j As Integer = 0 To lstRadiusArray.Count - 1
                If j = 0 Then
                    lstRadiusArray_Combined.Add(lstRadiusArray(j))
                ElseIf CommonConstants.SinglesAreEqual(lstRadiusArray_Combined(lstRadiusArray_Combined.Count - 1)(0), lstRadiusArray(j)(0)) Then
                    lstRadiusArray_Combined(lstRadiusArray_Combined.Count - 1)(1) += lstRadiusArray(j)(1) 'Combine Radius Values
                Else
                    lstRadiusArray_Combined.Add(lstRadiusArray(j))
                End If
            Next
            ' The list is only replaced when at least one merge happened; equal counts mean the
            ' lists already hold the same entries.
            If lstRadiusArray_Combined.Count <> lstRadiusArray.Count Then 'More than one radius array
                lstRadiusArray = lstRadiusArray_Combined
            End If

            ' There is one code per segment: the first letter is the connection at its start and
            ' the second the connection at its end. Neighbours share a boundary, so the passes
            ' below always set the end of one segment together with the start of the next.
            Dim lstSpliceArray As New List(Of String)
            For j As Integer = 0 To lstRadiusArray.Count - 1
                'M = ME - Middle End, J = JK - Joint Connection, S = SK - Single Connection, U = UK - Undetermined Connection (This should always new values at the end of this function).
                lstSpliceArray.Add("UU") 'Set Undefined Center and End Splices
            Next

            'Determine Special Case of 4 Radius
            If lstRadiusArray.Count = 4 AndAlso lstRadiusArray(0)(0) > 0 AndAlso lstRadiusArray(1)(0) > 0 AndAlso lstRadiusArray(2)(0) > 0 AndAlso lstRadiusArray(3)(0) > 0 AndAlso
            Not CommonConstants.SinglesAreEqual(lstRadiusArray(0)(0), lstRadiusArray(1)(0)) AndAlso Not CommonConstants.SinglesAreEqual(lstRadiusArray(2)(0), lstRadiusArray(3)(0)) AndAlso
            CommonConstants.SinglesAreEqual(lstRadiusArray(0)(0), lstRadiusArray(2)(0)) AndAlso Math.Abs(lstRadiusArray(0)(1) - lstRadiusArray(2)(1)) <= 0.015625 AndAlso
            CommonConstants.SinglesAreEqual(lstRadiusArray(1)(0), lstRadiusArray(3)(0)) AndAlso Math.Abs(lstRadiusArray(1)(1) - lstRadiusArray(3)(1)) <= 0.015625 Then
                'Middle End Splices
                If (lstRadiusArray(0)(1) + lstRadiusArray(1)(1) + lstRadiusArray(0)(1) + lstRadiusArray(1)(1)) / 2 <= dMaxRadiusLength Then
                    ' Reached only for exactly four arcs whose radii alternate, with segments 0
                    ' and 2 and segments 1 and 3 alike in radius and within 1/64 in length. If one
                    ' pair's length fits, the larger-radius arcs become MM (split in the middle)
                    ' and the others JJ. For example, 20@30, 10@15, 20@30, 10@15 with 188 usable:
                    ' 45 fits, so the pattern is MM, JJ, MM, JJ.
                    If lstRadiusArray(0)(0) > lstRadiusArray(1)(0) Then
                        lstSpliceArray(0) = "MM"
                        lstSpliceArray(1) = "JJ"
                        lstSpliceArray(2) = "MM"
                        lstSpliceArray(3) = "JJ"
                    Else
                        lstSpliceArray(0) = "JJ"
                        lstSpliceArray(1) = "MM"
                        lstSpliceArray(2) = "JJ"
                        lstSpliceArray(3) = "MM"
                    End If
                Else
                    ' When a pair is too long, every boundary of the four arcs becomes a cut.
                    lstSpliceArray(0) = "SS"
                    lstSpliceArray(1) = "SS"
                    lstSpliceArray(2) = "SS"
                    lstSpliceArray(3) = "SS"
                End If
            End If

            'Middle Splices
            For j As Integer = 0 To lstRadiusArray.Count - 1
                ' Middle-splice pass. It looks for an undecided arc j with another arc at j + 2
                ' and tries to join j, j + 1 and j + 2 around a split in the middle of j + 1. Line
                ' segments (radius 0 or less) are never a starting point here.
                If lstRadiusArray(j)(0) <= 0 Then Continue For  'Skip Line Segments
                If lstSpliceArray(j) <> "UU" Then Continue For  'Only Process "UU" Splice Points
                ' Needs a segment two places on; otherwise, the loop index would run past the
                ' list.
                If j + 2 > lstRadiusArray.Count - 1 Then Continue For 'Skip If Next Splice Is Not A Radius Segment
                If lstRadiusArray(j + 2)(0) <= 0 Then Continue For

                Dim blnUseJJJJCombination1 As Boolean = False

                ' Both branches apply the same test, so j + 1 may be an arc or a straight line.
                If lstRadiusArray(j + 1)(0) > 0 Then
                    ' Each outer arc plus half the middle must fit. For example, with 100 usable
                    ' and lengths 50, 40, 50, we get 20 + 50 = 70 on each side, so the JJJJ layout
                    ' is chosen.
                    If (lstRadiusArray(j + 1)(1) / 2) + lstRadiusArray(j)(1) <= dMaxRadiusLength And (lstRadiusArray(j + 1)(1) / 2) + lstRadiusArray(j + 2)(1) <= dMaxRadiusLength Then '"JJJJ" Connection
                        blnUseJJJJCombination1 = True

                        ' Five segments with straight ends at 0 and 4: if adding each straight end
                        ' pushes both sides over the limit, but each straight-plus-arc pair alone
                        ' fits, cuts are used instead. For example, with 100 usable and lengths
                        ' 40, 50, 40, 50, 40, we get 110 per side, while 90 fits, so SSSS wins.
                        If lstRadiusArray.Count = 5 AndAlso j = 1 AndAlso lstRadiusArray(j - 1)(0) = 0 AndAlso lstRadiusArray(j + 3)(0) = 0 Then
                            'Check for 5 Radius Lengths Where Bending Scrap Exceeds Max Radius Length
                            If (lstRadiusArray(j + 1)(1) / 2) + lstRadiusArray(j)(1) + lstRadiusArray(j - 1)(1) > dMaxRadiusLength And (lstRadiusArray(j + 1)(1) / 2) + lstRadiusArray(j + 2)(1) + lstRadiusArray(j + 3)(1) > dMaxRadiusLength Then 'Both Radius Lengths Are Greater Then Max Radius Lengths
                                If lstRadiusArray(j)(1) + lstRadiusArray(j - 1)(1) <= dMaxRadiusLength And lstRadiusArray(j + 2)(1) + lstRadiusArray(j + 3)(1) <= dMaxRadiusLength Then 'Do 6D SK Test Instead
                                    blnUseJJJJCombination1 = False
                                End If
                            End If
                        End If
                    End If
                Else
                    If (lstRadiusArray(j + 1)(1) / 2) + lstRadiusArray(j)(1) <= dMaxRadiusLength And (lstRadiusArray(j + 1)(1) / 2) + lstRadiusArray(j + 2)(1) <= dMaxRadiusLength Then '"JJJJ" Connection
                        blnUseJJJJCombination1 = True

                        If lstRadiusArray.Count = 5 AndAlso j = 1 AndAlso lstRadiusArray(j - 1)(0) = 0 AndAlso lstRadiusArray(j + 3)(0) = 0 Then
                            'Check for 5 Radius Lengths Where Bending Scrap Exceeds Max Radius Length
                            If (lstRadiusArray(j + 1)(1) / 2) + lstRadiusArray(j)(1) + lstRadiusArray(j - 1)(1) > dMaxRadiusLength And (lstRadiusArray(j + 1)(1) / 2) + lstRadiusArray(j + 2)(1) + lstRadiusArray(j + 3)(1) > dMaxRadiusLength Then 'Both Radius Lengths Are Greater Then Max Radius Lengths
                                If lstRadiusArray(j)(1) + lstRadiusArray(j - 1)(1) <= dMaxRadiusLength And lstRadiusArray(j + 2)(1) + lstRadiusArray(j + 3)(1) <= dMaxRadiusLength Then 'Do 6D SK Test Instead
                                    blnUseJJJJCombination1 = False
                                End If
                            End If
                        End If
                    End If
                End If

                ' Sets the shared boundaries for j, j + 1 and j + 2. After this, j + 1 is MM and j
                ' + 2 starts with J or S, so neither is "UU" when the loop reaches them. The outer
                ' ends of j and j + 2 keep their earlier letter.
                If blnUseJJJJCombination1 = True Then
                    lstSpliceArray(j + 0) = Left(lstSpliceArray(j + 0), 1) & "J"
                    lstSpliceArray(j + 1) = "M" & "M"
                    lstSpliceArray(j + 2) = "J" & Right(lstSpliceArray(j + 2), 1)
                Else 'Determine Splice Using "SSSS" Connection
                    lstSpliceArray(j + 0) = Left(lstSpliceArray(j + 0), 1) & "S"
                    lstSpliceArray(j + 1) = "S" & "S"
                    lstSpliceArray(j + 2) = "S" & Right(lstSpliceArray(j + 2), 1)
                End If
            Next

            'Determine Special Case of Double Radii Middle Splices
            For j As Integer = 0 To lstRadiusArray.Count - 1
                ' Double-radius pass. It handles an undecided arc that has a straight segment of
                ' radius exactly 0 on both sides and is not at either end of the list.
                If lstRadiusArray(j)(0) <= 0 Then Continue For  'Skip Line Segments
                If lstSpliceArray(j) <> "UU" Then Continue For  'Only Process "UU" Splice Points
                If j - 1 < 0 OrElse j + 1 > lstRadiusArray.Count - 1 Then Continue For 'Skip If Array Value Is Going Out-Of-Bounds
                If lstRadiusArray(j - 1)(0) <> 0 OrElse lstRadiusArray(j + 1)(0) <> 0 Then Continue For 'Skip If Not A Double Radius Segment

                Dim bUseTripleSplice As Boolean = False
                Dim bUseMiddleEndDoubleSplice As Boolean = False

                ' The joined options are only considered when both straight neighbours are still
                ' undecided; otherwise, the arc falls through to cuts.
                If lstSpliceArray(j - 1) = "UU" AndAlso lstSpliceArray(j + 1) = "UU" Then                     'Determine Middle End Splice For Double Radii
                    ' A triple join needs all three lengths within the usable length, and each
                    ' straight part at most 26. The arc must also have a radius over 10, or be no
                    ' longer than 0.9 of a half circle. For example, radius 8 allows at most 8 x
                    ' pi x 0.9, about 22.6.
                    If lstRadiusArray(j - 1)(1) + lstRadiusArray(j)(1) + lstRadiusArray(j + 1)(1) <= dMaxRadiusLength AndAlso    'If Total Length Is Less Than Max Bending Length
                            (lstRadiusArray(j - 1)(1) <= 26 And lstRadiusArray(j + 1)(1) <= 26) Then                             'And If Each Length Is Less Than 26" (Top Limit Of Bender Clamp)
                        If lstRadiusArray(j)(0) > 10 OrElse (lstRadiusArray(j)(0) <= 10 And lstRadiusArray(j)(1) <= lstRadiusArray(j)(0) * Math.PI * 0.9) Then 'SSSS Connection 
                            bUseTripleSplice = True 'Use Triple "SSSSSSSS" Connection To Max Length
                            GoTo SkipMiddleEndSpliceTest                                                            'GoTo Skip Test
                        End If
                    End If

                    ' If the triple test fails, a split in the middle of the arc is allowed when
                    ' each straight part plus half the arc fits. For example, with 100 usable, 40
                    ' + 60/2 = 70 on each side.
                    If lstRadiusArray(j - 1)(1) + (lstRadiusArray(j)(1) / 2) <= dMaxRadiusLength AndAlso lstRadiusArray(j + 1)(1) + (lstRadiusArray(j)(1) / 2) <= dMaxRadiusLength Then 'Determine If Ok To Use Middle End Splice Point
                        bUseMiddleEndDoubleSplice = True
                    End If
                End If

SkipMiddleEndSpliceTest:
                ' The chosen option sets the boundaries of the straight segment before, the arc,
                ' and the straight segment after, all in one step.
                If bUseTripleSplice = True Then 'Use "SSJS" Or "SJSS" Connection
                    lstSpliceArray(j - 1) = Left(lstSpliceArray(j + 0), 1) & "J"
                    lstSpliceArray(j + 0) = "J" & "J"
                    lstSpliceArray(j + 1) = "J" & Right(lstSpliceArray(j + 1), 1)
                ElseIf bUseMiddleEndDoubleSplice = True Then 'Use "SSMS" Or "SMSS" Connection
                    lstSpliceArray(j - 1) = Left(lstSpliceArray(j + 0), 1) & "J"
                    lstSpliceArray(j + 0) = "M" & "M"
                    lstSpliceArray(j + 1) = "J" & Right(lstSpliceArray(j + 1), 1)
                Else 'Use "SSSS" Connection By Default
                    lstSpliceArray(j - 1) = Left(lstSpliceArray(j + 0), 1) & "S"
                    lstSpliceArray(j + 0) = "S" & "S"
                    lstSpliceArray(j + 1) = "S" & Right(lstSpliceArray(j + 1), 1)
                End If
            Next

            ' Single-neighbour pass for arcs still undecided. An arc with a straight part before
            ' it is tested first; only if there is none is the straight part after it tested.
            For j As Integer = 0 To lstRadiusArray.Count - 1
                If lstRadiusArray(j)(0) <= 0 Then Continue For  'Skip Line Segments
                If lstSpliceArray(j) <> "UU" Then Continue For  'Only Process "UU" Splice Points
                If j - 1 >= 0 AndAlso lstRadiusArray(j - 1)(0) = 0 Then 'If Splice Is Preceded By Line Segment
                    Dim bUseJK As Boolean = False

                    If lstSpliceArray(j - 1) = "UU" Then '"JK" Connection
                        ' Joining needs the straight part to be undecided and both lengths
                        ' together to fit. For example, 10 + 60 = 70 fits 188, giving "UJ" for the
                        ' straight part and "JS" for the arc.
                        If lstRadiusArray(j - 1)(1) + lstRadiusArray(j)(1) <= dMaxRadiusLength Then  'If Total Length Is Less Than Max Bending Length
                            bUseJK = True
                        End If
                    End If

                    If bUseJK = True Then
                        lstSpliceArray(j - 1) = Left(lstSpliceArray(j - 1), 1) & "J"
                        lstSpliceArray(j + 0) = "J" & "S"
                    Else '"SSSS" Connection
                        lstSpliceArray(j - 1) = Left(lstSpliceArray(j - 1), 1) & "S"
                        lstSpliceArray(j + 0) = "S" & "S"
                    End If
                ElseIf j + 1 <= lstRadiusArray.Count - 1 AndAlso lstRadiusArray(j + 1)(0) = 0 Then   'If Splice Is Followed By Line Segment
                    Dim bUseSJ As Boolean = False

                    If lstSpliceArray(j + 1) = "UU" Then '"SJ" Connection
                        If lstRadiusArray(j)(1) + lstRadiusArray(j + 1)(1) <= dMaxRadiusLength Then  'If Total Length Is Less Than Max Bending Length
                            bUseSJ = True
                        End If
                    End If

                    If bUseSJ = True Then
                        lstSpliceArray(j + 0) = "S" & "J"
                        lstSpliceArray(j + 1) = "J" & Right(lstSpliceArray(j + 1), 1)
                    Else
                        lstSpliceArray(j + 0) = "S" & "S"
                        lstSpliceArray(j + 1) = "S" & Right(lstSpliceArray(j + 1), 1)
                    End If
                End If
            Next

            ' The outer ends of the whole part are always real ends, so an undecided first start
            ' or last end becomes a cut.
            If lstSpliceArray(0).StartsWith("U") Then lstSpliceArray(0) = "S" & Right(lstSpliceArray(0), 1)
            If lstSpliceArray(lstSpliceArray.Count - 1).EndsWith("U") Then lstSpliceArray(lstSpliceArray.Count - 1) = Left(lstSpliceArray(lstSpliceArray.Count - 1), 1) & "S"

            ' Straight-segment pass. A straight part that is cut on one side and undecided on the
            ' other tries to join the neighbouring arc whose facing side is still undecided but
            ' whose far side is already set.
            For j As Integer = 0 To lstRadiusArray.Count - 1
                If lstRadiusArray(j)(0) <> 0 Then Continue For  'Only Process Line Segments

                If lstSpliceArray(j).StartsWith("S") AndAlso lstSpliceArray(j).EndsWith("U") Then   'If First Part Of "SU" Connection Is Radius Segment 
                    Dim blnUseLineSKJK As Boolean = False
                    Dim dRadiusPlusCTSLength As Single = 0

                    ' An arc ending in S stands alone, so only its own length counts. Otherwise,
                    ' the walk below adds every piece already joined onward.
                    If j + 1 <= lstRadiusArray.Count - 1 AndAlso lstRadiusArray(j + 1)(0) > 0 AndAlso lstSpliceArray(j + 1).StartsWith("U") Then
                        If Not lstSpliceArray(j + 1).EndsWith("U") Then 'Is Not "UU" Connection
                            blnUseLineSKJK = True
                            dRadiusPlusCTSLength = lstRadiusArray(j + 1)(1)

                            If Not lstSpliceArray(j + 1).EndsWith("S") Then 'Is Not "SK" Connection
                                ' Walks forward through the chain while ends stay J. A piece
                                ' starting with M adds half its length, because only half belongs
                                ' to this piece, and J adds the full length. An undecided end or a
                                ' cut start stops the join.
                                For k As Integer = (j + 2) To lstRadiusArray.Count - 1
                                    If Microsoft.VisualBasic.Right(lstSpliceArray(k), 1) = "U" Then
                                        blnUseLineSKJK = False
                                        Exit For
                                    End If

                                    Select Case Microsoft.VisualBasic.Left(lstSpliceArray(k), 1)
                                        Case "M" : dRadiusPlusCTSLength += (lstRadiusArray(k)(1) / 2)
                                        Case "J" : dRadiusPlusCTSLength += lstRadiusArray(k)(1)
                                        Case Else
                                            blnUseLineSKJK = False
                                            Exit For
                                    End Select

                                    If Microsoft.VisualBasic.Right(lstSpliceArray(k), 1) <> "J" Then
                                        Exit For
                                    End If
                                Next
                            End If

                            If blnUseLineSKJK = True Then
                                ' The straight length plus everything gathered must fit the usable
                                ' length, or the straight part is cut from the arc.
                                If lstRadiusArray(j)(1) + dRadiusPlusCTSLength > dMaxRadiusLength Then 'Radius Plus Connect-To-Splice Length Must Be Less "Maximum Bending Length"
                                    blnUseLineSKJK = False
                                End If
                            End If
                        End If

                        If blnUseLineSKJK = True Then
                            lstSpliceArray(j + 1) = "J" & Right(lstSpliceArray(j + 1), 1)
                        Else
                            lstSpliceArray(j + 1) = "S" & Right(lstSpliceArray(j + 1), 1)
                        End If
                    End If

                    ' The straight part's free end follows the decision: J when it joins the arc,
                    ' S otherwise, including when no suitable arc was found.
                    If blnUseLineSKJK = True Then '"LJ" Connection
                        lstSpliceArray(j + 0) = Left(lstSpliceArray(j), 1) & "J"
                    Else '"LS" Connection
                        lstSpliceArray(j + 0) = Left(lstSpliceArray(j), 1) & "S"
                    End If
                ElseIf lstSpliceArray(j).StartsWith("U") AndAlso lstSpliceArray(j).EndsWith("S") Then   'If Last Part Of "US" Connection Is Radius Segment 
                    ' This mirrors the branch above for a straight part cut at its end and
                    ' undecided at its start. It walks backwards through pieces joined by J and
                    ' checks the same length limit.
                    Dim blnUseLineJKSK As Boolean = False
                    Dim dRadiusPlusCTSLength As Single = 0

                    If j - 1 >= 0 AndAlso lstRadiusArray(j - 1)(0) > 0 AndAlso lstSpliceArray(j - 1).EndsWith("U") Then
                        If Not lstSpliceArray(j - 1).StartsWith("U") Then 'Is Not "UU" Connection
                            blnUseLineJKSK = True
                            dRadiusPlusCTSLength = lstRadiusArray(j - 1)(1)

                            If Not lstSpliceArray(j - 1).StartsWith("S") Then 'Is Not "SK" Connection
                                For k As Integer = (j - 2) To 0 Step -1
                                    If Microsoft.VisualBasic.Left(lstSpliceArray(k), 1) = "U" Then
                                        blnUseLineJKSK = False
                                        Exit For
                                    End If

                                    Select Case Microsoft.VisualBasic.Right(lstSpliceArray(k), 1)
                                        Case "M" : dRadiusPlusCTSLength += (lstRadiusArray(k)(1) / 2)
                                        Case "J" : dRadiusPlusCTSLength += lstRadiusArray(k)(1)
                                        Case Else
                                            blnUseLineJKSK = False
                                            Exit For
                                    End Select

                                    If Microsoft.VisualBasic.Left(lstSpliceArray(k), 1) <> "J" Then
                                        Exit For
                                    End If
                                Next
                            End If

                            If blnUseLineJKSK = True Then
                                If lstRadiusArray(j)(1) + dRadiusPlusCTSLength > dMaxRadiusLength Then 'Radius Plus Connect-To-Splice Length Must Be Less "Maximum Bending Length"
                                    blnUseLineJKSK = False
                                End If
                            End If
                        End If

                        If blnUseLineJKSK = True Then
                            lstSpliceArray(j - 1) = Left(lstSpliceArray(j - 1), 1) & "J"
                        Else
                            lstSpliceArray(j - 1) = Left(lstSpliceArray(j - 1), 1) & "S"
                        End If
                    End If

                    If blnUseLineJKSK = True Then '"JL" Connection
                        lstSpliceArray(j + 0) = "J" & Right(lstSpliceArray(j), 1)
                    Else '"SL" Connection
                        lstSpliceArray(j + 0) = "S" & Right(lstSpliceArray(j), 1)
                    End If
                End If
            Next

            ' Any boundary still undecided after all passes becomes a cut, so only M, J and S
            ' remain for the grouping below.
            For j As Integer = 0 To lstSpliceArray.Count - 1
                lstSpliceArray(j) = Replace(lstSpliceArray(j), "U", "S") 'Remove "U" Or Undefined Connections
            Next

            ' Builds the pieces. A new piece starts at segment 0 and at every segment that starts
            ' with S, and the following segments join it until the next cut.
            Dim lstRadiusArrayCombined As New List(Of List(Of Single()))
            For j As Integer = 0 To lstRadiusArray.Count - 1
                If j = 0 Or lstSpliceArray(j).StartsWith("S") Then
                    lstRadiusArrayCombined.Add(New List(Of Single()))
                End If

                ' Wrap-around: when the last segment ends with M and the first starts with J, half
                ' of the last segment is placed at the start of the first piece.
                If j = 0 AndAlso lstSpliceArray(0).StartsWith("J") AndAlso lstSpliceArray(lstSpliceArray.Count - 1).EndsWith("M") Then       'Adjust Radius Copy "M" Or Middle End Connection
                    Dim oTempDataValues1() As Single = {lstRadiusArray(lstRadiusArray.Count - 1)(0), lstRadiusArray(lstRadiusArray.Count - 1)(1) / 2}
                    lstRadiusArrayCombined(lstRadiusArrayCombined.Count - 1).Add(oTempDataValues1)
                End If

                Dim oTempDataValues2() As Single = {lstRadiusArray(j)(0), lstRadiusArray(j)(1)}
                ' A middle-split segment adds only half its length here; its other half is added
                ' where the split piece continues.
                If lstSpliceArray(j) = ("M" & "M") Then oTempDataValues2(1) = oTempDataValues2(1) / 2
                If lstSpliceArray(j) = ("S" & "S") AndAlso lstRadiusArray(j)(0) > 0 Then
                    Dim oQtyValue As Integer = 1
                    ' A cut-on-both-sides arc longer than the usable length is divided into the
                    ' fewest equal parts that fit. For example, 400 with 188 usable gives 200,
                    ' which is too long, so 3 parts of about 133.3 are made. A lone arc within 1
                    ' of a full circle (2 x pi x r) is always split into at least 2.
                    If lstRadiusArray.Count = 1 AndAlso lstRadiusArray(j)(0) > 0 AndAlso Math.Abs((lstRadiusArray(j)(0) * 2 * Math.PI) - lstRadiusArray(j)(1)) < 1 Then oQtyValue = 2
                    While lstRadiusArray(j)(1) / oQtyValue > dMaxRadiusLength
                        oQtyValue += 1
                    End While

                    If oQtyValue = 1 Then
                        lstRadiusArrayCombined(lstRadiusArrayCombined.Count - 1).Add(oTempDataValues2)
                    Else
                        ' The first part of a divided arc stays in the current piece, and each
                        ' further part opens its own piece.
                        For k As Integer = 0 To (oQtyValue - 1)
                            Dim oTempDataValues2a() As Single = {lstRadiusArray(j)(0), lstRadiusArray(j)(1) / oQtyValue}
                            If k = 0 Then
                                lstRadiusArrayCombined(lstRadiusArrayCombined.Count - 1).Add(oTempDataValues2a)
                            Else
                                lstRadiusArrayCombined.Add(New List(Of Single()))
                                lstRadiusArrayCombined(lstRadiusArrayCombined.Count - 1).Add(oTempDataValues2a)
                            End If
                        Next
                    End If
                Else
                    lstRadiusArrayCombined(lstRadiusArrayCombined.Count - 1).Add(oTempDataValues2)
                End If

                ' This is the other side of the wrap-around: when the first segment starts with M
                ' and the last ends with J, half of the first segment closes the last piece.
                If j = lstRadiusArray.Count - 1 AndAlso lstSpliceArray(j).EndsWith("J") AndAlso lstSpliceArray(0).StartsWith("M") Then       'Adjust Radius Copy "M" Or Middle End Connection
                    Dim oTempDataValues1() As Single = {lstRadiusArray(0)(0), lstRadiusArray(0)(1) / 2}
                    lstRadiusArrayCombined(lstRadiusArrayCombined.Count - 1).Add(oTempDataValues1)
                End If

                ' A segment ending with M opens a new piece that starts with its second half. This
                ' is skipped when that half was already placed at the front of the first piece, or
                ' when segment 0 is MM and its other half goes to the last piece.
                If lstSpliceArray(j).EndsWith("M") Then
                    If Not (j = lstRadiusArray.Count - 1 AndAlso lstSpliceArray(0).StartsWith("J")) Then
                        If Not (j = 0 AndAlso lstSpliceArray(j).StartsWith("M")) Then
                            lstRadiusArrayCombined.Add(New List(Of Single()))
                            lstRadiusArrayCombined(lstRadiusArrayCombined.Count - 1).Add(oTempDataValues2)
                        End If
                    End If
                End If
            Next

            ' Parts that end up as a single piece are left unchanged; only real splits rewrite
            ' instructions.
            If lstRadiusArrayCombined.Count > 1 Then
                'New Parts Array To Hold All The Radius Splices
                Dim tmpNewParts As New MultilevelBomPartList
                oPart.Instructions.Add(New MultilevelBomInstruction("Original Radius (for BOM Debug Only)", oPartRadiusInstruction.Value))

                ' Missing cut angles default to "90"; they are read once here because they are
                ' removed from each piece below.
                Dim dCutAngle1 As String = GetInstructionValues(oPart.Instructions("Cut Angle 1"))
                If dCutAngle1 = "" Then dCutAngle1 = "90"
                Dim dCutAngle2 As String = GetInstructionValues(oPart.Instructions("Cut Angle 2"))
                If dCutAngle2 = "" Then dCutAngle2 = "90"

                Dim strBevel1 As String = GetInstructionValues(oPart.Instructions("Bevel 1"))
                Dim strBevel2 As String = GetInstructionValues(oPart.Instructions("Bevel 2"))
                Dim strEdgeAngle1 As String = GetInstructionValues(oPart.Instructions("Edge Angle 1"))
                Dim strEdgeAngle2 As String = GetInstructionValues(oPart.Instructions("Edge Angle 2"))

                For j As Integer = 0 To lstRadiusArrayCombined.Count - 1
                    'Copy Parts Instructions to New Part
                    Dim tmpNewPart As MultilevelBomPart
                    ' The first piece reuses the original part, so it stays at index i. Later
                    ' pieces come from CopyBOMParts on the original part.
                    If j = 0 Then
                        tmpNewPart = oPart
                    Else
                        tmpNewPart = Me.CopyBOMParts(New TormeVex.MultilevelBomPart, oPart)
                    End If

                    Dim strRadiusPoints As String = ""
                    Dim dSum As Single = 0
                    Dim bArcRadiusAreZero As Boolean = True

                    ' The radius text is rebuilt in the same form parsed above: one entry gives
                    ' just the radius, and several give, for example, 12(@30"),0(@5"). The lengths
                    ' are summed into the new cut length.
                    For Each oData() As Single In lstRadiusArrayCombined(j)
                        If strRadiusPoints <> "" Then strRadiusPoints &= ","
                        strRadiusPoints &= oData(0)
                        If lstRadiusArrayCombined(j).Count > 1 Then 'If More Than 1 Radius Point
                            strRadiusPoints &= ("(" & "@" & oData(1) & """" & ")")
                        End If
                        dSum += oData(1)
                        If oData(0) > 0 Then
                            bArcRadiusAreZero = False
                        End If
                    Next

                    ' Instructions that depend on the whole part's length or ends are removed
                    ' before they are re-added, so each piece only carries values for itself.
                    If tmpNewPart.Instructions("Radius") IsNot Nothing Then
                        tmpNewPart.Instructions.Remove(tmpNewPart.Instructions("Radius")) 'Remove Arc Radius
                    End If
                    If tmpNewPart.Instructions("Cut Length") IsNot Nothing Then
                        tmpNewPart.Instructions.Remove(tmpNewPart.Instructions("Cut Length")) 'Remove Cut Length
                    End If
                    If tmpNewPart.Instructions("Cut Length (Fractional Inches)") IsNot Nothing Then
                        tmpNewPart.Instructions.Remove(tmpNewPart.Instructions("Cut Length (Fractional Inches)")) 'Remove Cut Length
                    End If

                    'Remove Cut Angles
                    If tmpNewPart.Instructions("Cut Angle 1") IsNot Nothing Then
                        tmpNewPart.Instructions.Remove(tmpNewPart.Instructions("Cut Angle 1"))
                    End If
                    If tmpNewPart.Instructions("Cut Angle 2") IsNot Nothing Then
                        tmpNewPart.Instructions.Remove(tmpNewPart.Instructions("Cut Angle 2"))
                    End If

                    'Remove Bevels
                    If tmpNewPart.Instructions("Bevel 1") IsNot Nothing Then
                        tmpNewPart.Instructions.Remove(tmpNewPart.Instructions("Bevel 1"))
                    End If
                    If tmpNewPart.Instructions("Bevel 2") IsNot Nothing Then
                        tmpNewPart.Instructions.Remove(tmpNewPart.Instructions("Bevel 2"))
                    End If

                    'Remove Edge Angles
                    If tmpNewPart.Instructions("Edge Angle 1") IsNot Nothing Then
                        tmpNewPart.Instructions.Remove(tmpNewPart.Instructions("Edge Angle 1"))
                    End If
                    If tmpNewPart.Instructions("Edge Angle 2") IsNot Nothing Then
                        tmpNewPart.Instructions.Remove(tmpNewPart.Instructions("Edge Angle 2"))
                    End If

                    'Always Remove Combined Radius Instruction Key
                    If tmpNewPart.Instructions("GeoBomSegJoinCWIndex") IsNot Nothing Then
                        tmpNewPart.Instructions.Remove(tmpNewPart.Instructions("GeoBomSegJoinCWIndex"))
                    End If
                    If tmpNewPart.Instructions("GeoBomCompSegmentIndex") IsNot Nothing Then
                        tmpNewPart.Instructions.Remove(tmpNewPart.Instructions("GeoBomCompSegmentIndex"))
                    End If

                    ' Cut length is the sum of the piece's segment lengths. Radius is only added
                    ' when at least one segment in the piece is curved, so a purely straight piece
                    ' gets no Radius instruction.
                    Me.AddNewPartInstruction(tmpNewPart, "Cut Length", dSum)
                    If bArcRadiusAreZero = False Then
                        Me.AddNewPartInstruction(tmpNewPart, "Radius", strRadiusPoints)
                    End If
                    ' A splice ID is only added when the piece has none.
                    If tmpNewPart.Instructions("BOM_SpliceID") Is Nothing Then Me.AddNewPartInstruction(tmpNewPart, "BOM_SpliceID", System.Guid.NewGuid.ToString)

                    ' Only the outer ends keep the original end cuts: the first piece keeps angle
                    ' 1 and the last keeps angle 2, while every inner cut is 90. Bevels and edge
                    ' angles are written only when the original had any, and only on the first and
                    ' last pieces.
                    If j = 0 Then
                        Me.AddNewPartInstruction(tmpNewPart, "Cut Angle 1", dCutAngle1)
                        Me.AddNewPartInstruction(tmpNewPart, "Cut Angle 2", 90)

                        If strBevel1 <> "" Or strBevel2 <> "" Then
                            Me.AddNewPartInstruction(tmpNewPart, "Bevel 1", strBevel1)
                            Me.AddNewPartInstruction(tmpNewPart, "Bevel 2", 0)
                        End If

                        If strEdgeAngle1 <> "" Or strEdgeAngle2 <> "" Then
                            Me.AddNewPartInstruction(tmpNewPart, "Edge Angle 1", strEdgeAngle1)
                            Me.AddNewPartInstruction(tmpNewPart, "Edge Angle 2", 90)
                        End If
                    ElseIf j = lstRadiusArrayCombined.Count - 1 Then
                        Me.AddNewPartInstruction(tmpNewPart, "Cut Angle 1", 90)
                        Me.AddNewPartInstruction(tmpNewPart, "Cut Angle 2", dCutAngle2)

                        If strBevel1 <> "" Or strBevel2 <> "" Then
                            Me.AddNewPartInstruction(tmpNewPart, "Bevel 1", 0)
                            Me.AddNewPartInstruction(tmpNewPart, "Bevel 2", strBevel2)
                        End If

                        If strEdgeAngle1 <> "" Or strEdgeAngle2 <> "" Then
                            Me.AddNewPartInstruction(tmpNewPart, "Edge Angle 1", 90)
                            Me.AddNewPartInstruction(tmpNewPart, "Edge Angle 2", strEdgeAngle2)
                        End If

                        ' Only pieces after the first are collected for insertion, because the
                        ' first piece is the original part already in the list.
                        tmpNewParts.Add(tmpNewPart)
                    Else
                        Me.AddNewPartInstruction(tmpNewPart, "Cut Angle 1", 90)
                        Me.AddNewPartInstruction(tmpNewPart, "Cut Angle 2", 90)

                        tmpNewParts.Add(tmpNewPart)
                    End If
                Next

                'Add New Parts At Same Indention as Current Part To Main Current Assembly
                If tmpNewParts.Count > 0 Then oAssembly.Parts.InsertRange(i + 1, tmpNewParts)
            End If
        Next

        ' Runs once per level, after every part on this level has been split.
        SpliceAddIndicators(oAssembly)

        ' Recurses into each nested assembly so that deeper levels are split the same way.
        For Each oSubAssembly As TormeVex.MultilevelBom In oAssembly
            Me.SpliceRadiusAluminumExtrusions(oSubAssembly)
        Next
    End Sub
#End Region

End Class
