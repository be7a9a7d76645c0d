' Builds a CompSettings from per-side thickness and offset values plus two-letter construction
' codes, then turns one segment of a component into a geometric BOM part. To do that it matches
' the segment against the segments returned by CalcCompLengths, derives the connection type at
' each end, and fills instructions from formulas. Helper functions find the previous or next
' segment with wraparound, optionally skipping segments whose window list is empty. A final
' routine marks which adjacent segment pairs should be combined for extruded parts and for wood
' parts, based on join angles and short straight lengths. CreatePart passes its CompSettings to
' CalcCompLengths. It also consumes and clears the caller's instruction list on every call, so
' that list must be refilled before each call.
Imports System.Runtime.InteropServices
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary


    ''' <summary>
    ''' Always replaces whatever object the caller passed in oCompSettings with a new CompSettings.
    ''' Each of the fourteen code strings is matched against HD, SD, SL, CW and T. Any other value,
    ''' including Nothing, assigns nothing, so that property keeps the value a new CompSettings
    ''' starts with.
    ''' </summary>
    Public Shared Sub CreatePartGeoBOM_GetCompSettings(ByVal sSillT As Single, ByVal sLeftSideT As Single, ByVal sHeadT As Single, ByVal sRightSideT As Single, ByVal sSillO As Single, ByVal sLeftSideO As Single, ByVal sHeadO As Single, ByVal sRightSideO As Single, ByVal PolyPointHead As String, ByVal RadGothicHead As String, ByVal PolyClipHead As String, ByVal RectHead As String, ByVal RadQEyeTSide As String, ByVal RadExtEyeSide As String, ByVal PolyTrapTSide As String, ByVal PolyTrapSSide As String, ByVal RadEyeSill As String, ByVal PolyPointSill As String, ByVal RectSill As String, ByVal RadSill As String, ByVal PolyParaHead As String, ByVal PolyParaSill As String, ByRef oCompSettings As CompSettings, ByVal sTenonSillO As Single, ByVal sTenonLeftSideO As Single, ByVal sTenonHeadO As Single, ByVal sTenonRightSideO As Single)
        'Fill Comp Settings 
        oCompSettings = New CompSettings
        ' Offsets are stored net of the side's thickness. For example, sSillO 2.5 and sSillT 0.75
        ' give SillO 1.75, while SillT keeps 0.75.
        oCompSettings.SillO = sSillO - sSillT
        oCompSettings.SillT = sSillT
        oCompSettings.LeftSideO = sLeftSideO - sLeftSideT
        oCompSettings.LeftSideT = sLeftSideT
        oCompSettings.HeadO = sHeadO - sHeadT
        oCompSettings.HeadT = sHeadT
        oCompSettings.RightSideO = sRightSideO - sRightSideT
        oCompSettings.RightSideT = sRightSideT

        ' Tenon offsets are copied as given, with no thickness subtracted, unlike the four side
        ' offsets above.
        oCompSettings.TenonSillO = sTenonSillO
        oCompSettings.TenonLeftSideO = sTenonLeftSideO
        oCompSettings.TenonRightSideO = sTenonRightSideO
        oCompSettings.TenonHeadO = sTenonHeadO

        ' Every block below uses the same code-to-ConstructionType mapping; only the source string
        ' and the target property differ.
        Select Case PolyPointHead
            Case "HD" : oCompSettings.PolyPointHead = ConstructionType.HeadDown
            Case "SD" : oCompSettings.PolyPointHead = ConstructionType.SillDown
            Case "SL" : oCompSettings.PolyPointHead = ConstructionType.Slotted
            Case "CW" : oCompSettings.PolyPointHead = ConstructionType.CutWidthPlus
            Case "T" : oCompSettings.PolyPointHead = ConstructionType.TransparentCut
        End Select

        Select Case RadGothicHead
            Case "HD" : oCompSettings.RadGothicHead = ConstructionType.HeadDown
            Case "SD" : oCompSettings.RadGothicHead = ConstructionType.SillDown
            Case "SL" : oCompSettings.RadGothicHead = ConstructionType.Slotted
            Case "CW" : oCompSettings.RadGothicHead = ConstructionType.CutWidthPlus
            Case "T" : oCompSettings.RadGothicHead = ConstructionType.TransparentCut
        End Select

        Select Case PolyClipHead
            Case "HD" : oCompSettings.PolyClipHead = ConstructionType.HeadDown
            Case "SD" : oCompSettings.PolyClipHead = ConstructionType.SillDown
            Case "SL" : oCompSettings.PolyClipHead = ConstructionType.Slotted
            Case "CW" : oCompSettings.PolyClipHead = ConstructionType.CutWidthPlus
            Case "T" : oCompSettings.PolyClipHead = ConstructionType.TransparentCut
        End Select

        Select Case RectHead
            Case "HD" : oCompSettings.RectHead = ConstructionType.HeadDown
            Case "SD" : oCompSettings.RectHead = ConstructionType.SillDown
            Case "SL" : oCompSettings.RectHead = ConstructionType.Slotted
            Case "CW" : oCompSettings.RectHead = ConstructionType.CutWidthPlus
            Case "T" : oCompSettings.RectHead = ConstructionType.TransparentCut
        End Select

        Select Case RadQEyeTSide
            Case "HD" : oCompSettings.RadQEyeTSide = ConstructionType.HeadDown
            Case "SD" : oCompSettings.RadQEyeTSide = ConstructionType.SillDown
            Case "SL" : oCompSettings.RadQEyeTSide = ConstructionType.Slotted
            Case "CW" : oCompSettings.RadQEyeTSide = ConstructionType.CutWidthPlus
            Case "T" : oCompSettings.RadQEyeTSide = ConstructionType.TransparentCut
        End Select

        Select Case RadExtEyeSide
            Case "HD" : oCompSettings.RadExtEyeSide = ConstructionType.HeadDown
            Case "SD" : oCompSettings.RadExtEyeSide = ConstructionType.SillDown
            Case "SL" : oCompSettings.RadExtEyeSide = ConstructionType.Slotted
            Case "CW" : oCompSettings.RadExtEyeSide = ConstructionType.CutWidthPlus
            Case "T" : oCompSettings.RadExtEyeSide = ConstructionType.TransparentCut
        End Select

        Select Case PolyTrapTSide
            Case "HD" : oCompSettings.PolyTrapTSide = ConstructionType.HeadDown
            Case "SD" : oCompSettings.PolyTrapTSide = ConstructionType.SillDown
            Case "SL" : oCompSettings.PolyTrapTSide = ConstructionType.Slotted
            Case "CW" : oCompSettings.PolyTrapTSide = ConstructionType.CutWidthPlus
            Case "T" : oCompSettings.PolyTrapTSide = ConstructionType.TransparentCut
        End Select

        Select Case PolyTrapSSide
            Case "HD" : oCompSettings.PolyTrapSSide = ConstructionType.HeadDown
            Case "SD" : oCompSettings.PolyTrapSSide = ConstructionType.SillDown
            Case "SL" : oCompSettings.PolyTrapSSide = ConstructionType.Slotted
            Case "CW" : oCompSettings.PolyTrapSSide = ConstructionType.CutWidthPlus
            Case "T" : oCompSettings.PolyTrapSSide = ConstructionType.TransparentCut
        End Select

        Select Case RadEyeSill
            Case "HD" : oCompSettings.RadEyeSill = ConstructionType.HeadDown
            Case "SD" : oCompSettings.RadEyeSill = ConstructionType.SillDown
            Case "SL" : oCompSettings.RadEyeSill = ConstructionType.Slotted
            Case "CW" : oCompSettings.RadEyeSill = ConstructionType.CutWidthPlus
            Case "T" : oCompSettings.RadEyeSill = ConstructionType.TransparentCut
        End Select

        Select Case PolyPointSill
            Case "HD" : oCompSettings.PolyPointSill = ConstructionType.HeadDown
            Case "SD" : oCompSettings.PolyPointSill = ConstructionType.SillDown
            Case "SL" : oCompSettings.PolyPointSill = ConstructionType.Slotted
            Case "CW" : oCompSettings.PolyPointSill = ConstructionType.CutWidthPlus
            Case "T" : oCompSettings.PolyPointSill = ConstructionType.TransparentCut
        End Select

        Select Case RectSill
            Case "HD" : oCompSettings.RectSill = ConstructionType.HeadDown
            Case "SD" : oCompSettings.RectSill = ConstructionType.SillDown
            Case "SL" : oCompSettings.RectSill = ConstructionType.Slotted
            Case "CW" : oCompSettings.RectSill = ConstructionType.CutWidthPlus
            Case "T" : oCompSettings.RectSill = ConstructionType.TransparentCut
        End Select

        Select Case RadSill
            Case "HD" : oCompSettings.RadSill = ConstructionType.HeadDown
            Case "SD" : oCompSettings.RadSill = ConstructionType.SillDown
            Case "SL" : oCompSettings.RadSill = ConstructionType.Slotted
            Case "CW" : oCompSettings.RadSill = ConstructionType.CutWidthPlus
            Case "T" : oCompSettings.RadSill = ConstructionType.TransparentCut
        End Select

        Select Case PolyParaHead
            Case "HD" : oCompSettings.PolyParaHead = ConstructionType.HeadDown
            Case "SD" : oCompSettings.PolyParaHead = ConstructionType.SillDown
            Case "SL" : oCompSettings.PolyParaHead = ConstructionType.Slotted
            Case "CW" : oCompSettings.PolyParaHead = ConstructionType.CutWidthPlus
            Case "T" : oCompSettings.PolyParaHead = ConstructionType.TransparentCut
        End Select

        Select Case PolyParaSill
            Case "HD" : oCompSettings.PolyParaSill = ConstructionType.HeadDown
            Case "SD" : oCompSettings.PolyParaSill = ConstructionType.SillDown
            Case "SL" : oCompSettings.PolyParaSill = ConstructionType.Slotted
            Case "CW" : oCompSettings.PolyParaSill = ConstructionType.CutWidthPlus
            Case "T" : oCompSettings.PolyParaSill = ConstructionType.TransparentCut
        End Select

    End Sub

    ''' <summary>
    ''' This function creates a geometric BOM part
    ''' </summary>
    ''' <param name="strPartDescription">The description to use</param>
    ''' <param name="strProfile">The part's profile</param>
    ''' <param name="strPartClass">The part's class to use.</param>
    ''' <param name="strPartType">The part's type to use.</param>
    ''' <param name="sLengthAdd">The value to add to the calculated cut length. When it is not zero, 
    ''' it is added. Otherwise, the value is ignored.</param>
    ''' <param name="oCompSettings">The current CompSettings. This object is used for component 
    ''' calculations.</param>
    ''' <param name="oWindow">The current window.</param>
    ''' <param name="oSeg">The current segment object.</param>
    Public Shared Function CreatePartGeoBOM_CreatePart(ByVal strPartDescription As String, ByVal strProfile As String, ByVal strPartClass As String, ByVal strPartType As String, ByVal sLengthAdd As Single, ByRef oCompSettings As CompSettings, ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oSegs() As CompSegment, ByVal oSeg As CompSegment, ByRef oInstructionList As CommonLibrary.MultilevelBomInstructionList) As Boolean
        ' Stays False unless a generated segment matching oSeg is found and its part is added to
        ' the assembly.
        Dim bReturn As Boolean
        Dim bCorrectSegment As Boolean = False
        Dim oTempSeg(), oTempSegIndex, oTempNextSeg, oTempPrevSeg As CompSegment
        Dim iNextSegIndex, iPrevSegIndex As Integer
        Dim sCon1 As String, sCon2 As String
        ' The part is built before any matching is done, but it reaches oAssembly only inside the
        ' matching branch below.
        Dim oPart As New CommonLibrary.MultilevelBomPart(strProfile, 1)

        ' A Nothing list is replaced so that the copy loop and the Clear at the end work. Because
        ' the parameter is ByRef, the caller receives the new list.
        If oInstructionList Is Nothing Then oInstructionList = New CommonLibrary.MultilevelBomInstructionList

        oPart.Description = strPartDescription

        'Add the standard instructions.
        AddInstruction(oPart, "Profile", strProfile)
        ' Orientation comes from the caller's segment, not from the generated segment that is
        ' matched later.
        AddInstruction(oPart, "Part Orientation", oSeg.Orientation.ToString)
        AddInstruction(oPart, "Part Type", strPartType)
        AddInstruction(oPart, "Part Class", strPartClass)

        ' The default Quantity of 1 is added only when the caller's list has no Quantity, so a
        ' caller-supplied Quantity is copied by the loop below instead.
        If oInstructionList("Quantity") Is Nothing Then AddInstruction(oPart, "Quantity", "1")

        'Add the custom instructions.
        For Each oCurInstruction As CommonLibrary.MultilevelBomInstruction In oInstructionList
            ' Every custom instruction is copied by name and value, in list order.
            oPart.Instructions.Add(New CommonLibrary.MultilevelBomInstruction(oCurInstruction.Name, oCurInstruction.Value))

            ' Numeric values whose names contain Location, Length, Width, Thickness or Height also
            ' get a companion instruction. It is rounded to the nearest 1/64 inch and followed by
            ' a double quote: 12.3 is 787.2/64, which rounds to 787/64, or 12 19/64.
            If IsNumeric(oCurInstruction.Value) = True Then
                'add a value in fractional inches
                If oCurInstruction.Name.Contains("Location") Or oCurInstruction.Name.Contains("Length") Or oCurInstruction.Name.Contains("Width") Or oCurInstruction.Name.Contains("Thickness") Or oCurInstruction.Name.Contains("Height") Then
                    oPart.Instructions.Add(New CommonLibrary.MultilevelBomInstruction(oCurInstruction.Name & " (Fractional Inches)", CommonLibrary.GeneralMath.ConvertDecimalToFraction(CSng(oCurInstruction.Value), 0.015625F, CommonLibrary.GeneralMath.RoundDirection.Nearest) & Chr(34)))
                End If
            End If
        Next

        'Get the index of the current segment.
        For m = 0 To oSegs.Length - 1
            ' Segments are matched by GetHashCode, and the first equal hash wins. If nothing
            ' matches, no index instruction is added.
            If oSeg.GetHashCode = oSegs(m).GetHashCode Then
                AddInstruction(oPart, "GeoBomCompSegmentIndex", m.ToString())
                Exit For
            End If
        Next

        'Get the segments to be used.
        oTempSeg = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(oSegs, oCompSettings)

        'Check if this is the right generated segment
        bCorrectSegment = False

        ' Lines are compared only with lines and arcs only with arcs, each coordinate within the
        ' tolerance of SinglesAreEqual. The flag is never reset because the loop exits at the
        ' first match.
        For CountSegments = 0 To oTempSeg.Length - 1
            oTempSegIndex = oTempSeg(CountSegments)

            If oTempSegIndex.LineSeg IsNot Nothing Then
                If oSeg.LineSeg IsNot Nothing Then
                    If CommonConstants.SinglesAreEqual(oSeg.LineSeg.StartX, oTempSegIndex.LineSeg.StartX) = True AndAlso CommonConstants.SinglesAreEqual(oSeg.LineSeg.StartY, oTempSegIndex.LineSeg.StartY) = True AndAlso CommonConstants.SinglesAreEqual(oSeg.LineSeg.EndX, oTempSegIndex.LineSeg.EndX) = True AndAlso CommonConstants.SinglesAreEqual(oSeg.LineSeg.EndY, oTempSegIndex.LineSeg.EndY) = True Then
                        bCorrectSegment = True
                    End If
                End If
            ElseIf oTempSegIndex.RadSeg IsNot Nothing Then
                If oSeg.RadSeg IsNot Nothing Then
                    If CommonConstants.SinglesAreEqual(oSeg.RadSeg.CenterX, oTempSegIndex.RadSeg.CenterX) = True AndAlso CommonConstants.SinglesAreEqual(oSeg.RadSeg.CenterY, oTempSegIndex.RadSeg.CenterY) = True AndAlso CommonConstants.SinglesAreEqual(oSeg.RadSeg.Radius, oTempSegIndex.RadSeg.Radius) = True AndAlso CommonConstants.SinglesAreEqual(oSeg.RadSeg.StartAngle, oTempSegIndex.RadSeg.StartAngle) = True AndAlso CommonConstants.SinglesAreEqual(oSeg.RadSeg.EndAngle, oTempSegIndex.RadSeg.EndAngle) = True Then
                        bCorrectSegment = True
                    End If
                End If
            End If

            ' Only the first generated segment that matches gets a part, so the function adds at
            ' most one part per call.
            If bCorrectSegment = True Then
                'we have the right piece of the component
                'so set the connection types
                sCon1 = "Rectangular"
                sCon2 = "Rectangular"
                'we only need to stop at radius segments or geometric joins

                'Check on connection 1
                If oTempSegIndex.LineSeg IsNot Nothing Then
                    ' A line whose X and Y both change between start and end is diagonal, so both
                    ' ends become Geometric. An arc makes both ends Radius.
                    If CommonConstants.SinglesAreEqual(oTempSegIndex.LineSeg.StartX, oTempSegIndex.LineSeg.EndX) = False And CommonConstants.SinglesAreEqual(oTempSegIndex.LineSeg.StartY, oTempSegIndex.LineSeg.EndY) = False Then
                        sCon1 = "Geometric"
                        sCon2 = "Geometric"
                    End If
                ElseIf oTempSegIndex.RadSeg IsNot Nothing Then
                    sCon1 = "Radius"
                    sCon2 = "Radius"
                End If

                ' Neighbours are examined only when there is more than one segment and the current
                ' one is not an arc. A neighbour can only override an end, with Geometric if it is
                ' diagonal or Radius if it is an arc; a horizontal or vertical neighbour leaves
                ' that end unchanged.
                If oTempSeg.Length > 1 And sCon1 <> "Radius" Then
                    'check the radius on this segment
                    'end
                    iPrevSegIndex = CountSegments - 1
                    ' The previous segment wraps to the last one. For example, at index 0 of 4
                    ' segments the previous is 3, and it decides Connection 1.
                    If iPrevSegIndex < 0 Then iPrevSegIndex = oTempSeg.Length - 1
                    oTempPrevSeg = oTempSeg(iPrevSegIndex)

                    If oTempPrevSeg.LineSeg IsNot Nothing Then
                        If CommonConstants.SinglesAreEqual(oTempPrevSeg.LineSeg.StartX, oTempPrevSeg.LineSeg.EndX) = False And CommonConstants.SinglesAreEqual(oTempPrevSeg.LineSeg.StartY, oTempPrevSeg.LineSeg.EndY) = False Then
                            sCon1 = "Geometric"
                        End If
                    ElseIf oTempPrevSeg.RadSeg IsNot Nothing Then
                        sCon1 = "Radius"
                    End If

                    'start
                    iNextSegIndex = CountSegments + 1
                    ' The next segment wraps to index 0. For example, at index 3 of 4 segments the
                    ' next is 0, and it decides Connection 2.
                    If iNextSegIndex > oTempSeg.Length - 1 Then iNextSegIndex = 0
                    oTempNextSeg = oTempSeg(iNextSegIndex)

                    If oTempNextSeg.LineSeg IsNot Nothing Then
                        If CommonConstants.SinglesAreEqual(oTempNextSeg.LineSeg.StartX, oTempNextSeg.LineSeg.EndX) = False And CommonConstants.SinglesAreEqual(oTempNextSeg.LineSeg.StartY, oTempNextSeg.LineSeg.EndY) = False Then
                            sCon2 = "Geometric"
                        End If
                    ElseIf oTempNextSeg.RadSeg IsNot Nothing Then
                        sCon2 = "Radius"
                    End If

                End If

                ' Both connection instructions are added before the formula instructions, so
                ' BOM_GetGeoBomPartInstructions sees them on the part.
                oPart.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Connection 1", sCon1))
                oPart.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Connection 2", sCon2))

                'set the sill and jamb BOM instruction(s)
                Dim aInstructions As List(Of GeoBomInstruction) = BOM_GetGeoBomPartInstructions(oPart)
                For Each oInstruction As GeoBomInstruction In aInstructions
                    Dim sValue As String = oInstruction.Formula.Invoke(oTempSegIndex)
                    If sValue IsNot Nothing AndAlso sValue IsNot String.Empty AndAlso sValue <> "0" Then
                        ' The instruction is created with its default value and then overwritten
                        ' with the computed one.
                        BOM_AddPartInstruction(oPart, oAssembly, oInstruction.Name, oInstruction.DefaultValue)
                        oPart.Instructions(oInstruction.Name).Value = sValue
                        ' A numeric Cut Length is increased by sLengthAdd when that is nonzero, so
                        ' 36.5 plus 0.125 becomes 36.625. The fractional companion is then built
                        ' from the adjusted value.
                        If oInstruction.Name = "Cut Length" And IsNumeric(oPart.Instructions(oInstruction.Name).Value) = True Then
                            If sLengthAdd <> 0 Then
                                oPart.Instructions(oInstruction.Name).Value = CStr(CSng(oPart.Instructions(oInstruction.Name).Value) + sLengthAdd)
                            End If
                            AddBomFractionalInstruction(oPart, oAssembly, "Cut Length (Fractional Inches)", oPart.Instructions(oInstruction.Name).Value)
                        End If
                    End If
                Next

                'Create Part
                oAssembly.Parts.Add(oPart)
                ' True is returned only on this path; if no generated segment matches, the
                ' function returns False and adds no part.
                bReturn = True

                Exit For
            End If
        Next

        ' The caller's list is emptied whether or not a part was created.
        oInstructionList.Clear()
        Return bReturn
    End Function

    ''' <summary>
    ''' Gets the index of the previous segment to check
    ''' </summary>
    Public Shared Function GetPrevSegIndex(ByVal iCurrentSeg As Integer, ByVal oSegs() As CompSegment, Optional ByVal oSegsWindowLists As List(Of WindowList) = Nothing) As Integer
        ' Returns the index of the segment before iCurrentSeg, wrapping from 0 to the last index.
        Dim iPrevSegIndex As Integer

        'get the segment to check against
        iPrevSegIndex = iCurrentSeg - 1
        If iPrevSegIndex < 0 Then iPrevSegIndex = oSegs.Length - 1

        ' Skipping happens only when there is exactly one window list per segment; otherwise the
        ' plain wrapped neighbour is returned. The loop runs at most Length steps.
        If oSegsWindowLists IsNot Nothing AndAlso oSegsWindowLists.Count = oSegs.Length Then
            For m = 1 To oSegs.Length
                'if the previous segment is not modeled then move on to the prev segment, etc...
                If oSegsWindowLists(iPrevSegIndex).Count > 0 Then
                    Exit For
                Else
                    ' If every list is empty, Length decrements bring the index back to
                    ' iCurrentSeg - 1. With 3 segments where only list 0 is non-empty, starting at
                    ' 0 checks 2, then 1, then 0 and returns the current segment itself.
                    iPrevSegIndex = iPrevSegIndex - 1
                    If iPrevSegIndex < 0 Then iPrevSegIndex = oSegs.Length - 1
                End If
            Next
        End If

        Return iPrevSegIndex
    End Function

    ''' <summary>
    ''' Gets the index of the next segment to check.
    ''' </summary>
    Public Shared Function GetNextSegIndex(ByVal iCurrentSeg As Integer, ByVal oSegs() As CompSegment, Optional ByVal oSegsWindowLists As List(Of WindowList) = Nothing) As Integer
        ' Mirror of GetPrevSegIndex, moving forward and wrapping from the last index to 0.
        Dim iNextSegIndex As Integer

        'get the segment to check against
        iNextSegIndex = iCurrentSeg + 1
        If iNextSegIndex > oSegs.Length - 1 Then iNextSegIndex = 0

        ' The same skip rule applies. If all lists are empty, the index returns to the plain next
        ' neighbour after Length steps.
        If oSegsWindowLists IsNot Nothing AndAlso oSegsWindowLists.Count = oSegs.Length Then
            For m = 1 To oSegs.Length
                'if the next segment is not modeled then move on to the next segment, etc...
                If oSegsWindowLists(iNextSegIndex).Count > 0 Then
                    Exit For
                Else
                    iNextSegIndex = iNextSegIndex + 1
                    If iNextSegIndex > oSegs.Length - 1 Then iNextSegIndex = 0
                End If
            Next

        End If

        Return iNextSegIndex
    End Function


    ''' <summary>
    ''' Performs rule to get information on which parts should get combined.
    ''' </summary>
    Public Shared Sub CreatePartGeoBom_CombineGeoBomParts_GetInfo(ByVal oSegs() As CompSegment, ByRef oSegsJoinCWIndex_Extruded As List(Of String), ByRef oSegsJoinCWIndex_Wood As List(Of String))

        'init
        oSegsJoinCWIndex_Extruded = New List(Of String)
        ' Both lists are rebuilt with one empty string per segment, so entry m belongs to segment
        ' m and an empty string means no join.
        oSegsJoinCWIndex_Wood = New List(Of String)

        For a = 0 To oSegs.Length - 1
            oSegsJoinCWIndex_Extruded.Add("")
            oSegsJoinCWIndex_Wood.Add("")
        Next

        For m = 0 To oSegs.Length - 1
            ' The last segment is skipped, so the wrap from the last segment to the first is never
            ' marked. Because window lists are not passed, the next index here is always m + 1.
            If m = oSegs.Length - 1 Then Exit For


            'get the data
            'm = current
            'n = next
            Dim oSegMy As CompSegment = oSegs(m)
            Dim iNextSegIndex As Integer = GetNextSegIndex(m, oSegs)
            Dim oSegNext As CompSegment = oSegs(iNextSegIndex)
            ' Join angles are compared in degrees with a one-degree tolerance. Straight segments
            ' count as short when they are 3 inches or less.
            Dim sMyJoinEndAngle As Single = ConvertRadiansToDegrees(CSng(oSegMy.JoineryEndAngle))
            Const sAngleTolerance As Single = 1

            Const s3 As Single = 3
            Const sDistance As Single = s3  'inches

            Dim bJoinCWExtruded As Boolean = False
            Dim bJoinCWWood As Boolean = False

            ' For two adjacent arcs, both flags are set in either of two cases. If the join end
            ' angle is exactly 0, the arc start and next arc end angles must differ by at most 1
            ' degree. Otherwise the join end angle must lie between 179 and 181 degrees.
            If oSegMy.RadSeg IsNot Nothing AndAlso oSegNext.RadSeg IsNot Nothing Then
                'we are only coming in here when we have radius segs next to each other
                'so we know if the joins are collinear
                'check MyEndJoin and NextStartJoin (for collinear)
                'they should be 180 from each other

                'check for the colinear case first
                If sMyJoinEndAngle = 0 Then
                    If Math.Abs(ConvertRadiansToDegrees(CSng(oSegMy.RadiusStartAngle)) - ConvertRadiansToDegrees(CSng(oSegNext.RadiusEndAngle))) <= sAngleTolerance Then
                        'then we have 2 radius segs that have same center and opposite angles
                        bJoinCWExtruded = True
                        bJoinCWWood = True

                    End If
                ElseIf Math.Abs(180 - sMyJoinEndAngle) <= sAngleTolerance Then
                    bJoinCWExtruded = True
                    bJoinCWWood = True
                End If
                'colinear case end

            ElseIf oSegMy.RadSeg IsNot Nothing AndAlso oSegNext.LineSeg IsNot Nothing Then

                ' An arc followed by a line joins extruded parts when the join is near 180
                ' degrees. Wood parts join only if the line is 3 inches or less, so a 2.5 inch
                ' line sets both flags while a 4 inch line sets only the extruded one.
                If Math.Abs(180 - sMyJoinEndAngle) <= sAngleTolerance Then
                    bJoinCWExtruded = True
                    If oSegNext.LineSeg.Length <= sDistance Then bJoinCWWood = True    'we're using length...they shouldn't be coming in diagonally
                End If

            ElseIf oSegMy.LineSeg IsNot Nothing AndAlso oSegNext.RadSeg IsNot Nothing Then

                ' A line followed by an arc applies the same test, but it measures the current
                ' line rather than the next segment. Two adjacent lines match no branch and are
                ' never joined.
                If Math.Abs(180 - sMyJoinEndAngle) <= sAngleTolerance Then
                    bJoinCWExtruded = True
                    If oSegMy.LineSeg.Length <= sDistance Then bJoinCWWood = True    'we're using length...they shouldn't be coming in diagonally
                End If

            End If

            If bJoinCWExtruded = True Then
                ' Each list stores the partner's index as text, so a join between segments 2 and 3
                ' puts "3" at entry 2.
                oSegsJoinCWIndex_Extruded(m) = CStr(iNextSegIndex)    'set the extruded
            End If

            If bJoinCWWood = True Then
                oSegsJoinCWIndex_Wood(m) = CStr(iNextSegIndex)    'set the wood
            End If

        Next

    End Sub

End Class
