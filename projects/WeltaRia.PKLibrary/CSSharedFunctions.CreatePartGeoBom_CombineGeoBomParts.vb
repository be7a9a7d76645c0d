' Merges geo BOM parts that meet end to end into single parts, rotates composite segment arrays,
' builds per-segment window lists in two orders, and tests pairs of straight or arc segments for
' alignment and overlap. The part merge repeatedly scans the assembly, folds one matching pair
' into a new part, inserts it, and restarts the scan until a full pass finds no pair, then deletes
' every consumed part. The wrapping info asks for the whole list's segments with the sill rotated
' to the front, then uses the overlap test to attach windows to each segment. A half-hour rounding
' helper and two constant flags sit alongside.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports WeltaRia
Imports System.Data.SqlClient
Imports TormeVex

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary
#Region "CRITICAL SECTION THAT SHOULD ONLY BE EDITED IF TOTALLY NEEDED"
#Region "METHODS TO CALL NOTES AND PACKAGES EXPORT"


#End Region
#Region "Combine Parts on Geo Bom."
    ''' <summary>
    ''' Two parts merge when the main part's Profile instruction equals its own ID, the other part
    ''' has the same ID and Part Width, and the other part's GeoBomCompSegmentIndex equals the main
    ''' part's GeoBomSegJoinCWIndex. Each pass merges at most one pair. The merged part keeps the
    ''' other part's join index but gets no GeoBomCompSegmentIndex, so it can chain onward as a main
    ''' part but never as the joined one. Every merge consumes two unconsumed parts and adds one, so
    ''' the loop ends.
    ''' </summary>
    Public Shared Sub CreatePartGeoBom_CombineGeoBomParts(ByVal oAssembly As MultilevelBom)
        ' Parts already folded into a merged part. They stay in oAssembly.Parts until the final
        ' sweep, so every scan must skip them through this list.
        Dim oCombinedParts As New MultilevelBomPartList()
        Dim bIterateOnce As Boolean = False
        While Not bIterateOnce
            bIterateOnce = True
            Dim oMergedPart As MultilevelBomPart = Nothing
            ' Tracks the main part's position in oAssembly.Parts so the merged part can be
            ' inserted where the main part sat.
            Dim iMergePartIndex As Integer = -1
            For Each oMainPart As MultilevelBomPart In oAssembly.Parts
                iMergePartIndex += 1
                If Not oCombinedParts.Contains(oMainPart) Then
                    Dim strMainPartProfile As String = GetInstructionValues(oMainPart.Instructions("Profile"))  'utilize the instruction for now
                    ' Parts with no Profile value, or whose Profile differs from their own ID, are
                    ' never used as the main part.
                    If strMainPartProfile = "" Then
                        Continue For
                    ElseIf strMainPartProfile <> oMainPart.ID Then
                        Continue For
                    End If
                    Dim strMainPartWidth As String = GetInstructionValues(oMainPart.Instructions("Part Width"))
                    Dim strJoinCWGeoBomSegIndex As String = GetInstructionValues(oMainPart.Instructions("GeoBomSegJoinCWIndex"))
                    ' Without a clockwise join index there is nothing the main part could join to.
                    If strJoinCWGeoBomSegIndex = "" Then
                        Continue For
                    End If
                    For Each oIterationPart As MultilevelBomPart In oAssembly.Parts
                        If oIterationPart Is oMainPart Then Continue For
                        If oCombinedParts.Contains(oIterationPart) Then Continue For
                        Dim strIterationPartProfile As String = GetInstructionValues(oIterationPart.Instructions("Profile"))
                        If strIterationPartProfile <> strMainPartProfile Then Continue For
                        ' The profile was already checked equal to the main part's, so this also
                        ' forces both parts to share the same ID.
                        If strMainPartProfile <> oIterationPart.ID Then Continue For
                        Dim strIterationWidth As String = GetInstructionValues(oIterationPart.Instructions("Part Width"))
                        If strMainPartWidth <> strIterationWidth Then Continue For
                        Dim strCompGeoBomSegIndex As String = GetInstructionValues(oIterationPart.Instructions("GeoBomCompSegmentIndex"))
                        If strCompGeoBomSegIndex <> strJoinCWGeoBomSegIndex Then
                            Continue For
                        End If
                        'we found a mergeable part, merge and iterate again
                        oMergedPart = New MultilevelBomPart(oMainPart.ID, 1.0F)
                        oMergedPart.Description = oMainPart.Description
                        ' The main part supplies the leading-end data. The listed names are
                        ' dropped because the trailing end comes from the other part and lengths
                        ' and radius are recomputed below. The empty Case branches are what skip
                        ' them.
                        For Each oInstruction As MultilevelBomInstruction In oMainPart.Instructions
                            Select Case oInstruction.Name
                                Case "Cut Angle 2"
                                Case "Edge Angle 2"
                                Case "Bevel 2"
                                Case "GeoBomSegJoinCWIndex"
                                Case "GeoBomCompSegmentIndex"
                                Case "Cut Length"
                                Case "Cut Length (Fractional Inches)"

                                Case "Radius"
                                Case Else
                                    AddInstruction(oMergedPart, oInstruction.Name, oInstruction.Value)
                            End Select
                        Next
                        ' The other part contributes only its trailing-end angles, bevel and
                        ' onward join index. A Head orientation overrides the main part's
                        ' orientation and also replaces the description. Everything else falls to
                        ' the empty Case Else and is dropped.
                        For Each oInstruction As MultilevelBomInstruction In oIterationPart.Instructions
                            Select Case oInstruction.Name
                                Case "Cut Angle 2", "Edge Angle 2", "Bevel 2", "GeoBomSegJoinCWIndex"
                                    AddInstruction(oMergedPart, oInstruction.Name, oInstruction.Value)
                                Case "Part Orientation"
                                    If oInstruction.Value = "Head" Then
                                        Dim oPartorientationInstruct As MultilevelBomInstruction = oMergedPart.Instructions("Part Orientation")
                                        If oPartorientationInstruct IsNot Nothing Then
                                            oPartorientationInstruct.Value = oInstruction.Value
                                        Else
                                            AddInstruction(oMergedPart, oInstruction.Name, oInstruction.Value)
                                        End If
                                        oMergedPart.Description = oIterationPart.Description
                                    End If
                                Case Else
                                    'don't add more instructions
                            End Select
                        Next
                        Dim strCutLen1 As String = GetInstructionValues(oMainPart.Instructions("Cut Length"))
                        Dim strCutLen2 As String = GetInstructionValues(oIterationPart.Instructions("Cut Length"))
                        Dim strMainOrient As String = GetInstructionValues(oMainPart.Instructions("Part Orientation"))
                        Dim strIterationOrient As String = GetInstructionValues(oIterationPart.Instructions("Part Orientation"))
                        Dim strRad1 As String = GetInstructionValues(oMainPart.Instructions("Radius"))
                        Dim strRad2 As String = GetInstructionValues(oIterationPart.Instructions("Radius"))

                        'Radius instruction: Radius1(@LongLength),Radius2(@ShortLength)
                        If Not (strRad1 = "" And strRad2 = "") Then
                            Dim strSolidWorksRadius As String = ""
                            If strRad1 = "" Then strRad1 = "0"
                            If strRad2 = "" Then strRad2 = "0"
                            strSolidWorksRadius = strRad1
                            If strCutLen1 <> "" And Not strRad1.EndsWith(")") Then strSolidWorksRadius &= "(@" & strCutLen1 & """)"
                            strSolidWorksRadius &= "," & strRad2
                            If strCutLen2 <> "" Then strSolidWorksRadius &= "(@" & strCutLen2 & """)"
                            AddInstruction(oMergedPart, "Radius", strSolidWorksRadius)
                        End If
                        'Calculate Cut Length And Cut Length (Fractional Inches)
                        If IsNumeric(strCutLen1) And IsNumeric(strCutLen2) Then
                            AddInstruction(oMergedPart, "Cut Length", CStr(CSng(strCutLen1) + CSng(strCutLen2)))
                            AddBomFractionalInstruction(oMergedPart, oAssembly, "Cut Length (Fractional Inches)", CStr(CSng(strCutLen1) + CSng(strCutLen2)))
                        End If
                        ' Marking both originals consumed keeps them out of later passes and flags
                        ' them for removal at the end.
                        oCombinedParts.Add(oMainPart)
                        oCombinedParts.Add(oIterationPart)
                        'once we find a mergeable part, jump out to the outer iteration loop
                        Exit For
                    Next
                End If
                'once we find a mergeable part, jump out to the outer iteration loop
                If Not oMergedPart Is Nothing Then Exit For
            Next
            'when we re-arrange parts here we need to start over again since we are
            'going to modifying the collection we are looping on
            'and the loop will break if we let it finish.
            If oMergedPart IsNot Nothing Then
                ' Inserting shifts the main part to the next index. The merged part is not in
                ' oCombinedParts, so the next pass can use it as a main part again.
                oAssembly.Parts.Insert(iMergePartIndex, oMergedPart)
                bIterateOnce = False
            End If
        End While
        ' Removal runs from the end so that RemoveAt does not shift the indices still to be
        ' visited.
        For ix As Integer = oAssembly.Parts.Count - 1 To 0 Step -1
            If oCombinedParts.Contains(oAssembly.Parts(ix)) Then
                oAssembly.Parts.RemoveAt(ix)
            End If
        Next
    End Sub
#End Region
    '==================================================================================================
    ' Objective: This function is used in the following custom methods:
    ' VerifyWindowPartMirroredConditions (part 8)
    ' GetWindowEdgeData (part 7)
    ' ED_AddIGShapeToDetailingAdvancedSJ
    ' ED_CheckShapeAttachedToFrames
    '==================================================================================================
    Public Shared Function RotateCompSegments(ByRef oCompSegs() As CompSegment) As CompSegment()
        ' A Nothing input yields Nothing. Otherwise the result is a new array, and the caller's
        ' array is left unchanged.
        If oCompSegs Is Nothing Then Return Nothing
        Dim oCompSegsLst As New List(Of CompSegment)(oCompSegs)
        Dim oCompSegInit As CompSegment = Nothing
        'If there is a Sill segment, rotate the array so that CompSegs(0) is the Sill
        If oCompSegsLst.Exists(AddressOf IsSillSegment) Then
            If oCompSegsLst.Count > 1 Then
                oCompSegInit = oCompSegsLst(0)
                While oCompSegInit.Orientation <> Orientation.Sill
                    oCompSegInit = oCompSegsLst(oCompSegsLst.Count - 1)
                    oCompSegsLst.Remove(oCompSegInit)
                    oCompSegsLst.Insert(0, oCompSegInit)
                End While
            End If
        Else
            ' Without a Sill, arrays of three or more are rotated right by two, so [A, B, C, D]
            ' becomes [C, D, A, B]. Shorter arrays are returned in their original order.
            If oCompSegsLst.Count > 2 Then
                For ix As Integer = 0 To 1
                    oCompSegInit = oCompSegsLst(oCompSegsLst.Count - 1)
                    oCompSegsLst.Remove(oCompSegInit)
                    oCompSegsLst.Insert(0, oCompSegInit)
                Next
            End If
        End If
        Return oCompSegsLst.ToArray
    End Function
    ''' <summary>
    ''' Predicate for List.Exists, matching on the Sill orientation only.
    ''' </summary>
    Private Shared Function IsSillSegment(ByVal match As CompSegment) As Boolean
        Return (match.Orientation = Orientation.Sill)
    End Function
    ''' <summary>
    ''' The parameters are Object and bound late, so any value that converts to text can be passed.
    ''' An empty value adds nothing, which lets callers pass looked-up values without checking them
    ''' first.
    ''' </summary>
    Private Shared Sub AddInstruction(ByVal oPart As Object, ByVal strInstructionName As Object, ByVal strValue As Object)
        If strValue = "" Then Exit Sub
        oPart.Instructions.Add(New MultilevelBomInstruction(CStr(strInstructionName), CStr(strValue)))
    End Sub
    ''' <summary>
    ''' Converts a decimal inch value to a fraction rounded to the nearest 1/64 (0.015625) and
    ''' appends an inch mark.
    ''' </summary>
    Private Shared Sub AddBomFractionalInstruction(ByVal part As MultilevelBomPart, ByVal oAssembly As MultilevelBom, ByVal instruction As String, ByVal Value As String)
        Dim strValue As Single = CSng(Value)
        Dim sValue As String = GeneralMath.ConvertDecimalToFraction(strValue, 0.015625F, GeneralMath.RoundDirection.Nearest) & """"
        ' A result that is only the inch mark means the fraction text was empty, so it is written
        ' as 0".
        If sValue.StartsWith("""") Then sValue = "0" & """"
        ' Drops one leading space from the converter's output.
        If sValue.StartsWith(" ") Then sValue = sValue.Remove(0, 1)
        Dim orient As New MultilevelBomInstruction(instruction, sValue)
        part.Instructions.Add(orient)
    End Sub
    '==================================================================================================
    'Class: MilenixAdvancedWrappingInfo
    'Objective: Container to hold extended information for building advanced wrapping shapes when using
    'WriteAdvancedWrappingShape in Milenix.
    'Date: 06/22/2012
    '==================================================================================================
    Public Shared Function GetMilenixAdvancedWrappingInfo(ByVal oWList As WindowList) As MilenixAdvancedWrappingInfo
        ' One entry is added to oSegsWindowLists and oSegsWindowListsCW per segment, at the same
        ' index as the segment in oSegs. If no segments come back, no entries are added.
        Dim oMilenixAdvWrapInfo As New MilenixAdvancedWrappingInfo
        Dim iLineSegIx As Integer
        With oMilenixAdvWrapInfo
            ' Rotation puts a Sill segment, if there is one, at index 0.
            .oSegs = RotateCompSegments(GetConfigurationsCompSegs_ADPTempWorkaround(oWList, False, False, True))
            If .oSegs IsNot Nothing Then
                For iLineSegIx = 0 To .oSegs.Length - 1
                    Dim oCurrentSeg As CompSegment = .oSegs(iLineSegIx)
                    'Build list of windows associated to the current line segment
                    Dim oSegmentedWindowList As New WindowList
                    ' A window belongs to the current segment when any of its own segments
                    ' overlaps it. Exit For ensures each window is added at most once per segment.
                    For Each oWindow As AWindow In oWList
                        Dim oOverlappingSegments() As CompSegment = GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(New Object() {oWindow}), False, False, True)
                        For ix As Integer = 0 To oOverlappingSegments.Length - 1
                            If DoLineSegmentsOverlap(oCurrentSeg, oOverlappingSegments(ix)) Then
                                oSegmentedWindowList.Add(oWindow)
                                Exit For
                            End If
                        Next
                    Next
                    'Figure out the ordered list of window names corresponding to the current line segment
                    Dim oWindowListCCW As New WindowList
                    Dim iInsertPos_CCW As Integer
                    ' Each ordering below is an insertion sort. A new window goes before the first
                    ' entry it strictly beats, so ties keep their input order. For example, StartX
                    ' 5, 2, 8 builds [5], then [2, 5], then [2, 5, 8]. Head and Sill are sorted by
                    ' ascending StartX, Side by ascending StartY, and any other orientation keeps
                    ' the input order.
                    If .oSegs(iLineSegIx).Orientation.ToString.Contains("Head") Or .oSegs(iLineSegIx).Orientation.ToString.Contains("Sill") Then
                        For Each oWindow As AWindow In oSegmentedWindowList
                            iInsertPos_CCW = oWindowListCCW.Count
                            For ix As Integer = 0 To oWindowListCCW.Count - 1
                                If oWindow.StartX < oWindowListCCW(ix).StartX Then
                                    iInsertPos_CCW = ix
                                    Exit For
                                End If
                            Next
                            oWindowListCCW.Insert(iInsertPos_CCW, oWindow)
                        Next
                    ElseIf .oSegs(iLineSegIx).Orientation.ToString.Contains("Side") Then
                        For Each oWindow As AWindow In oSegmentedWindowList
                            iInsertPos_CCW = oWindowListCCW.Count
                            For ix As Integer = 0 To oWindowListCCW.Count - 1
                                If oWindow.StartY < oWindowListCCW(ix).StartY Then
                                    iInsertPos_CCW = ix
                                    Exit For
                                End If
                            Next
                            oWindowListCCW.Insert(iInsertPos_CCW, oWindow)
                        Next
                    Else
                        oWindowListCCW.AddRange(oSegmentedWindowList)
                    End If
                    .oSegsWindowLists.Add(oWindowListCCW)
                    'Figure out the ordered list of window names corresponding to the current line segment
                    'in CW order.
                    Dim oWindowListCW As New WindowList
                    Dim iInsertPos_CW As Integer
                    ' Clockwise order: Sill by descending StartX, Left by ascending StartY, Right
                    ' by descending StartY, Head by ascending StartX. Any other orientation keeps
                    ' the input order. The tests run in that sequence, so a name matching several
                    ' of them takes the first.
                    If .oSegs(iLineSegIx).Orientation.ToString.Contains("Sill") Then
                        For Each oWindow As AWindow In oSegmentedWindowList
                            iInsertPos_CW = oWindowListCW.Count
                            For ix As Integer = 0 To oWindowListCW.Count - 1
                                If oWindow.StartX > oWindowListCW(ix).StartX Then
                                    iInsertPos_CW = ix
                                    Exit For
                                End If
                            Next
                            oWindowListCW.Insert(iInsertPos_CW, oWindow)
                        Next
                    ElseIf .oSegs(iLineSegIx).Orientation.ToString.Contains("Left") Then
                        For Each oWindow As AWindow In oSegmentedWindowList
                            iInsertPos_CW = oWindowListCW.Count
                            For ix As Integer = 0 To oWindowListCW.Count - 1
                                If oWindow.StartY < oWindowListCW(ix).StartY Then
                                    iInsertPos_CW = ix
                                    Exit For
                                End If
                            Next
                            oWindowListCW.Insert(iInsertPos_CW, oWindow)
                        Next
                    ElseIf .oSegs(iLineSegIx).Orientation.ToString.Contains("Right") Then
                        For Each oWindow As AWindow In oSegmentedWindowList
                            iInsertPos_CW = oWindowListCW.Count
                            For ix As Integer = 0 To oWindowListCW.Count - 1
                                If oWindow.StartY > oWindowListCW(ix).StartY Then
                                    iInsertPos_CW = ix
                                    Exit For
                                End If
                            Next
                            oWindowListCW.Insert(iInsertPos_CW, oWindow)
                        Next
                    ElseIf .oSegs(iLineSegIx).Orientation.ToString.Contains("Head") Then
                        For Each oWindow As AWindow In oSegmentedWindowList
                            iInsertPos_CW = oWindowListCW.Count
                            For ix As Integer = 0 To oWindowListCW.Count - 1
                                If oWindow.StartX < oWindowListCW(ix).StartX Then
                                    iInsertPos_CW = ix
                                    Exit For
                                End If
                            Next
                            oWindowListCW.Insert(iInsertPos_CW, oWindow)
                        Next
                    Else
                        oWindowListCW.AddRange(oSegmentedWindowList)
                    End If
                    .oSegsWindowListsCW.Add(oWindowListCW)
                Next
            End If
        End With
        Return oMilenixAdvWrapInfo
    End Function
    '==================================================================================================
    'Class: MilenixLineSegmentComparer
    'Objective: Container class to hold information about the relationship between two line segments
    'Date: 07/31/2012
    '==================================================================================================
    Public Shared Function DoLineSegmentsOverlap(ByVal oSeg1 As CompSegment, ByVal oSeg2 As CompSegment) As Boolean
        ' Builds the full comparer and keeps only the overlap flag, so a caller needing both flags
        ' should call GetMilenixLineSegmentComparer once.
        Dim oSegmentComparer As MilenixLineSegmentComparer = GetMilenixLineSegmentComparer(oSeg1, oSeg2)
        Return oSegmentComparer.bOverlap
    End Function
    Public Shared Function DoLineSegmentsAlign(ByVal oSeg1 As CompSegment, ByVal oSeg2 As CompSegment) As Boolean
        Dim oSegmentComparer As MilenixLineSegmentComparer = GetMilenixLineSegmentComparer(oSeg1, oSeg2)
        Return oSegmentComparer.bAlign
    End Function
    ''' <summary>
    ''' A segment counts as a curve when ISRadius is positive. A straight segment paired with a
    ''' curve falls through every branch and returns with neither flag set.
    ''' </summary>
    Public Shared Function GetMilenixLineSegmentComparer(ByVal oSeg1 As CompSegment, ByVal oSeg2 As CompSegment) As MilenixLineSegmentComparer
        Dim oSegmentComparer As New MilenixLineSegmentComparer
        Dim bCurveSeg1 As Boolean = oSeg1.ISRadius > 0
        Dim bCurveSeg2 As Boolean = oSeg2.ISRadius > 0
        If Not bCurveSeg1 And Not bCurveSeg2 Then 'Neither line segment is from a curve
            Dim fWinX11 As Single = oSeg1.StartPoint.X
            Dim fWinY11 As Single = oSeg1.StartPoint.Y
            Dim fWinX12 As Single = oSeg1.EndPoint.X
            Dim fWinY12 As Single = oSeg1.EndPoint.Y
            Dim fWinX21 As Single = oSeg2.StartPoint.X
            Dim fWinY21 As Single = oSeg2.StartPoint.Y
            Dim fWinX22 As Single = oSeg2.EndPoint.X
            Dim fWinY22 As Single = oSeg2.EndPoint.Y
            ' Both segments are vertical on the same X. The overlap is the length of the
            ' intersection of their Y ranges. For example, Y 0..10 against Y 8..20 gives
            ' min(10,20) - max(0,8) = 2, which is an overlap. Y 0..10 against Y 10..20 gives 0,
            ' which only touches and does not count.
            If CommonConstants.SinglesAreEqual(fWinX11, fWinX12) AndAlso CommonConstants.SinglesAreEqual(fWinX21, fWinX22) AndAlso CommonConstants.SinglesAreEqual(fWinX12, fWinX21) Then
                'If the segments are both vertical and both have X1 = X2 = X3 = X4, then they could overlap or align
                oSegmentComparer.bAlign = True
                Dim fOverlap As Single = Math.Min(Math.Max(fWinY11, fWinY12), Math.Max(fWinY21, fWinY22)) - _
                                         Math.Max(Math.Min(fWinY11, fWinY12), Math.Min(fWinY21, fWinY22))
                ' The tolerance check together with the sign check means an overlap must be
                ' positive and more than a rounding difference.
                If Not CommonConstants.SinglesAreEqual(fOverlap, 0) AndAlso fOverlap > 0 Then
                    oSegmentComparer.bOverlap = True
                End If
            ElseIf Not CommonConstants.SinglesAreEqual(fWinX11, fWinX12) AndAlso Not CommonConstants.SinglesAreEqual(fWinX21, fWinX22) Then
                'The segments are not vertical; they align when they share the same slope and intercept
                Dim fSlope1 As Single = (fWinY11 - fWinY12) / (fWinX11 - fWinX12)
                Dim fSlope2 As Single = (fWinY21 - fWinY22) / (fWinX21 - fWinX22)
                ' This branch is reached only when neither segment is vertical, so both slopes
                ' divide by a non-zero X difference. Lines are aligned when they have equal slope
                ' and equal Y-intercept. One vertical and one sloped segment set neither flag.
                If CommonConstants.SinglesAreEqual(fSlope1, fSlope2) AndAlso CommonConstants.SinglesAreEqual(fWinY11 - fSlope1 * fWinX11, fWinY21 - fSlope2 * fWinX21) Then
                    oSegmentComparer.bAlign = True
                    'If the lines are aligned, they overlap when their projections onto the X-Axis overlap.
                    Dim fOverlap As Single = Math.Min(Math.Max(fWinX11, fWinX12), Math.Max(fWinX21, fWinX22)) - _
                                             Math.Max(Math.Min(fWinX11, fWinX12), Math.Min(fWinX21, fWinX22))
                    If Not CommonConstants.SinglesAreEqual(fOverlap, 0) AndAlso fOverlap > 0 Then
                        oSegmentComparer.bOverlap = True
                    End If
                End If
            End If
        ElseIf bCurveSeg1 Then
            If bCurveSeg2 Then
                'Both line segments derived from a curve, ensure the centers and radii are equal
                If CommonConstants.SinglesAreEqual(oSeg1.RadSeg.CenterX, oSeg2.RadSeg.CenterX) _
                AndAlso CommonConstants.SinglesAreEqual(oSeg1.RadSeg.CenterY, oSeg2.RadSeg.CenterY) _
                AndAlso CommonConstants.SinglesAreEqual(oSeg1.RadSeg.Radius, oSeg2.RadSeg.Radius) Then
                    ' Arcs with the same center and radius are aligned. A zero-length angle range
                    ' on either arc is treated as overlapping outright.
                    oSegmentComparer.bAlign = True
                    Dim sw_ar_StartAngle1 As Single = CSng(oSeg1.RadiusStartAngle)
                    Dim sw_ar_EndAngle1 As Single = CSng(oSeg1.RadiusEndAngle)
                    Dim sw_ar_StartAngle2 As Single = CSng(oSeg2.RadiusStartAngle)
                    Dim sw_ar_EndAngle2 As Single = CSng(oSeg2.RadiusEndAngle)
                    Dim sw_ar_ProjectOverlap As Single = 0
                    If sw_ar_StartAngle1 = sw_ar_EndAngle1 Or sw_ar_StartAngle2 = sw_ar_EndAngle2 Then
                        oSegmentComparer.bOverlap = True
                    Else
                        ' An arc whose start angle exceeds its end angle wraps through zero. It is
                        ' split into the pieces [start, 2π] and [0, end], and the positive
                        ' overlaps of every piece pair are summed. For example, arc 1 from 5.5 to
                        ' 0.5 against arc 2 from 0.2 to 1.0 takes Case V. IIa gives 1.0 - 5.5 < 0,
                        ' IIIa gives min(0.5,1.0) - max(0,0.2) = 0.3, and the total is 0.3, which
                        ' is an overlap.
                        If sw_ar_StartAngle1 > sw_ar_EndAngle1 Then
                            ' Both arcs wrap, so all four piece pairs are compared.
                            If sw_ar_StartAngle2 > sw_ar_EndAngle2 Then
                                'Case I
                                Dim sw_r_Overlap As Single = Math.Min(Math.Max(sw_ar_StartAngle1, Math.PI * 2), Math.Max(sw_ar_StartAngle2, Math.PI * 2)) - _
                                    Math.Max(Math.Min(sw_ar_StartAngle1, Math.PI * 2), Math.Min(sw_ar_StartAngle2, Math.PI * 2))
                                If sw_r_Overlap > 0 Then sw_ar_ProjectOverlap += sw_r_Overlap
                                'Case II
                                Dim sw_1Sw21_Overlap As Single = Math.Min(Math.Max(sw_ar_StartAngle1, Math.PI * 2), Math.Max(0, sw_ar_EndAngle2)) - _
                                    Math.Max(Math.Min(sw_ar_StartAngle1, Math.PI * 2), Math.Min(0, sw_ar_EndAngle2))
                                If sw_1Sw21_Overlap > 0 Then sw_ar_ProjectOverlap += sw_1Sw21_Overlap
                                'Case III
                                Dim sw_Sw11_2_Overlap As Single = Math.Min(Math.Max(0, sw_ar_EndAngle1), Math.Max(sw_ar_StartAngle2, Math.PI * 2)) - _
                                    Math.Max(Math.Min(0, sw_ar_EndAngle1), Math.Min(sw_ar_StartAngle2, Math.PI * 2))
                                If sw_Sw11_2_Overlap > 0 Then sw_ar_ProjectOverlap += sw_Sw11_2_Overlap
                                'Case IV
                                Dim sw_Sw11_Sw21_Overlap As Single = Math.Min(Math.Max(0, sw_ar_EndAngle1), Math.Max(0, sw_ar_EndAngle2)) - _
                                    Math.Max(Math.Min(0, sw_ar_EndAngle1), Math.Min(0, sw_ar_EndAngle2))
                                If sw_Sw11_Sw21_Overlap > 0 Then sw_ar_ProjectOverlap += sw_Sw11_Sw21_Overlap
                            Else
                                'Case V
                                'Case IIa
                                Dim sw_1Sw21_Overlapa As Single = Math.Min(Math.Max(sw_ar_StartAngle1, Math.PI * 2), Math.Max(sw_ar_StartAngle2, sw_ar_EndAngle2)) - _
                                    Math.Max(Math.Min(sw_ar_StartAngle1, Math.PI * 2), Math.Min(sw_ar_StartAngle2, sw_ar_EndAngle2))
                                If sw_1Sw21_Overlapa > 0 Then sw_ar_ProjectOverlap += sw_1Sw21_Overlapa
                                'Case IIIa
                                Dim sw_Sw11_2_Overlapa As Single = Math.Min(Math.Max(0, sw_ar_EndAngle1), Math.Max(sw_ar_StartAngle2, sw_ar_EndAngle2)) - _
                                    Math.Max(Math.Min(0, sw_ar_EndAngle1), Math.Min(sw_ar_StartAngle2, sw_ar_EndAngle2))
                                If sw_Sw11_2_Overlapa > 0 Then sw_ar_ProjectOverlap += sw_Sw11_2_Overlapa
                            End If
                        ElseIf sw_ar_StartAngle2 > sw_ar_EndAngle2 Then
                            'Case VI
                            'Case IIIb
                            Dim sw_Sw11_2_Overlapb As Single = Math.Min(Math.Max(sw_ar_StartAngle1, sw_ar_EndAngle1), Math.Max(sw_ar_StartAngle2, Math.PI * 2)) - _
                                Math.Max(Math.Min(sw_ar_StartAngle1, sw_ar_EndAngle1), Math.Min(sw_ar_StartAngle2, Math.PI * 2))
                            If sw_Sw11_2_Overlapb > 0 Then sw_ar_ProjectOverlap += sw_Sw11_2_Overlapb
                            'Case IIIc
                            Dim sw_Sw11_2_Overlapc As Single = Math.Min(Math.Max(sw_ar_StartAngle1, sw_ar_EndAngle1), Math.Max(0, sw_ar_EndAngle2)) - _
                                Math.Max(Math.Min(sw_ar_StartAngle1, sw_ar_EndAngle1), Math.Min(0, sw_ar_EndAngle2))
                            If sw_Sw11_2_Overlapc > 0 Then sw_ar_ProjectOverlap += sw_Sw11_2_Overlapc
                        Else
                            'Case VII
                            Dim sw_Sw11_2_Overlapd As Single = Math.Min(Math.Max(sw_ar_StartAngle1, sw_ar_EndAngle1), Math.Max(sw_ar_StartAngle2, sw_ar_EndAngle2)) - _
                                Math.Max(Math.Min(sw_ar_StartAngle1, sw_ar_EndAngle1), Math.Min(sw_ar_StartAngle2, sw_ar_EndAngle2))
                            If sw_Sw11_2_Overlapd > 0 Then sw_ar_ProjectOverlap += sw_Sw11_2_Overlapd
                        End If
                        If Not CommonConstants.SinglesAreEqual(sw_ar_ProjectOverlap, 0) AndAlso sw_ar_ProjectOverlap > 0 Then
                            oSegmentComparer.bOverlap = True
                        End If
                    End If
                End If
            End If
        End If
        Return oSegmentComparer
    End Function

    '==================================================================================================
    'Objective: Custom method to get the next 30 minute marker after 'Now', useful for managing
    '           database cache table refreshes, retry delays, etc.
    '==================================================================================================
    Private Shared Function ED_Next30MinDateTime() As DateTime
        ' Adds 30 minutes and then floors to the half hour, which yields the first :00 or :30 mark
        ' strictly after now. For example, 10:12:40 becomes 10:42:40 and then 10:30:00. At exactly
        ' 10:30:00 the result is 11:00:00.
        Dim dtThisHalfHour As DateTime = DateAdd(DateInterval.Minute, 30.0, Now)
        If dtThisHalfHour.Minute >= 30 Then
            dtThisHalfHour = dtThisHalfHour.AddMinutes(30 - dtThisHalfHour.Minute)
        Else
            dtThisHalfHour = dtThisHalfHour.AddMinutes(-dtThisHalfHour.Minute)
        End If
        ' Seconds and milliseconds are cleared separately because the minute adjustment leaves
        ' them untouched.
        dtThisHalfHour = dtThisHalfHour.AddSeconds(-dtThisHalfHour.Second)
        dtThisHalfHour = dtThisHalfHour.AddMilliseconds(-dtThisHalfHour.Millisecond)
        Return dtThisHalfHour
    End Function

    '==================================================================================================
    ' Objective: This function is used in the following custom methods:
    ' Replacement method for DefPropsFromPath2_Privileged (part 7)
    ' GetCustomerSpecs (part 24)
    ' GetLibrarySubPartNoValues (part 27)
    ' BuildSortStringFromSortOrderPath
    ' GetHardwareItem
    ' GetLibraryShapeData (part 17)
    ' GetLibrarySubItemParameters (part 18)
    ' GetShapeSubItems (part 12)
    ' GetSubItemAnchor (part 15)
    ' GetProductLineFromPath (part 19)
    ' GetPartNumber (part 32)
    ' GetProductDescription (part 39)
    ' GetLibraryPartData
    ' VerifyAssemblySupplementaryPartDefinitions
    ' GetBookcasePartDescription (part 6)
    ' GetClosetSystemsPartDescription (part 7)
    ' GetHardwarePartDescription (part 5)
    '==================================================================================================
    Private Shared Function ED_UseCustomTable_FENMERO() As Boolean
        ' Returns True unconditionally; no setting or table is consulted.
        Return True
    End Function

    Private Shared Function ED_UseCustomTable_SharePoint() As Boolean
        ' Returns True unconditionally, like ED_UseCustomTable_FENMERO.
        Return True
    End Function

#End Region

#Region "The following methods are no longer used"

#End Region

#Region "Wrappers for creating part placeholders"

#End Region

End Class
