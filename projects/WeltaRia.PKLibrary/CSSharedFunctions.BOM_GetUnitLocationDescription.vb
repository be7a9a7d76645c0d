' Builds bill-of-materials text for window units: a readable location label for a unit within a
' mulled assembly, a choice between two composite-segment calculations, and formatted radius,
' cut-angle and cut-length strings for each segment. BOM_GetUnitLocationDescription filters the
' unit's own mulls and every window in common.Windows down to true mulls, turns them into a
' vertical descriptor plus a level, and then picks a flank or center label.
' BOM_GetGeoBomPartInstructions pairs instruction names with the segment getters as delegates, and
' those getters share the rounding helpers. GetConfigurationsCompSegs_ADPTempWorkaround runs the
' shared helper twice and keeps the more complete result.
Imports System.Drawing
Imports System.Math

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary


#Region " Bill of Materials Framework "


    '*************************************************************************************
    '   HEADER UTILITY FUNCTIONS
    '
    '*************************************************************************************

    Public Shared Function BOM_GetUnitLocationDescription(ByVal common As VSACommon, ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal ReturnLocation As String) As String
        ' Stays empty when ReturnLocation matches neither case, or when no branch of the final
        ' combination below applies.
        Dim Description As String = ""
        Dim AssemblyName As String = oAssembly.Name
        ' Evaluated on every call, including "Location ID", although only the level 4 and 5
        ' branches compare against it.
        Dim FlankGap As Single = CustomValue("CalculateMullBoxWidth", common, oWindow)

        Select Case ReturnLocation
            Case "Location Name"
                Dim TopMulls, BottomMulls, RightMulls, LeftMulls As WeltaRia.MullList
                Dim testMull, sub_testMull As WeltaRia.Mull

                ' Get Mull List for every possible Mull Type (e.g. Top, Bottom, etc.)
                ' FIRST get Mull List of only true Mulls (e.g. not jamb extensions)
                TopMulls = New WeltaRia.MullList
                For Each testMull In oWindow.TopMulls
                    If CType(testMull.MullType, WeltaRia.MullTypes) <> WeltaRia.MullTypes.None Then
                        TopMulls.Add(testMull)
                    End If
                Next

                ' The same None filter is applied to each side, so all four lists hold only the
                ' unit's true mull neighbours.
                BottomMulls = New WeltaRia.MullList
                For Each testMull In oWindow.BottomMulls
                    If CType(testMull.MullType, WeltaRia.MullTypes) <> WeltaRia.MullTypes.None Then
                        BottomMulls.Add(testMull)
                    End If
                Next

                RightMulls = New WeltaRia.MullList
                For Each testMull In oWindow.RightMulls
                    If CType(testMull.MullType, WeltaRia.MullTypes) <> WeltaRia.MullTypes.None Then
                        RightMulls.Add(testMull)
                    End If
                Next

                LeftMulls = New WeltaRia.MullList
                For Each testMull In oWindow.LeftMulls
                    If CType(testMull.MullType, WeltaRia.MullTypes) <> WeltaRia.MullTypes.None Then
                        LeftMulls.Add(testMull)
                    End If
                Next

                Dim CenterLocationType As Single = 0
                Dim CenterLocationDescriptor As String = ""
                ' The branches cover every combination of counts, so the descriptor is always set.
                ' Mulls above and below give Center (type 2); bottom mulls only mean the unit sits
                ' on top (type 1); top mulls only give Bottom (type 1); no vertical mulls give
                ' Bottom with type 0, which later keeps the word out of the text.
                If TopMulls.Count > 0 And BottomMulls.Count > 0 Then
                    CenterLocationDescriptor = "Center"
                    CenterLocationType = 2
                ElseIf TopMulls.Count = 0 And BottomMulls.Count > 0 Then
                    CenterLocationDescriptor = "Top"
                    CenterLocationType = 1
                ElseIf BottomMulls.Count = 0 And TopMulls.Count > 0 Then
                    CenterLocationDescriptor = "Bottom"
                    CenterLocationType = 1
                ElseIf BottomMulls.Count = 0 And TopMulls.Count = 0 Then
                    CenterLocationDescriptor = "Bottom"
                    CenterLocationType = 0
                End If

                Dim LocationId As String = ""
                Dim UnitLevel As Single = 0

                ' These counters cover the whole job, not only this unit's row class.
                Dim nSingleUnits, nDoubleUnits, nTripleUnits As Single
                nSingleUnits = 0
                nDoubleUnits = 0
                nTripleUnits = 0

                Dim topMullList, bottomMullList, rightMullList As WeltaRia.MullList
                ' Each window lands in at most one bucket, and only if it has a true right mull.
                ' No bottom mulls counts as single, bottom mulls without top mulls as triple, and
                ' both as double.
                For Each tWin As WeltaRia.Window In common.Windows
                    topMullList = New WeltaRia.MullList
                    For Each sub_testMull In tWin.TopMulls
                        If CType(sub_testMull.MullType, WeltaRia.MullTypes) <> WeltaRia.MullTypes.None Then
                            topMullList.Add(sub_testMull)
                        End If
                    Next
                    bottomMullList = New WeltaRia.MullList
                    For Each sub_testMull In tWin.BottomMulls
                        If CType(sub_testMull.MullType, WeltaRia.MullTypes) <> WeltaRia.MullTypes.None Then
                            bottomMullList.Add(sub_testMull)
                        End If
                    Next
                    rightMullList = New WeltaRia.MullList
                    For Each sub_testMull In tWin.RightMulls
                        If CType(sub_testMull.MullType, WeltaRia.MullTypes) <> WeltaRia.MullTypes.None Then
                            rightMullList.Add(sub_testMull)
                        End If
                    Next
                    If bottomMullList.Count = 0 Then
                        If rightMullList.Count > 0 Then
                            nSingleUnits = nSingleUnits + 1
                        End If
                    ElseIf bottomMullList.Count > 0 And topMullList.Count = 0 Then
                        If rightMullList.Count > 0 Then
                            nTripleUnits = nTripleUnits + 1
                        End If
                    ElseIf bottomMullList.Count > 0 And topMullList.Count > 0 Then
                        If rightMullList.Count > 0 Then
                            nDoubleUnits = nDoubleUnits + 1
                        End If
                    End If
                Next


                ' UnitLevel is one more than the number of windows in the matching bucket that
                ' have a right neighbour. For example, three side-by-side units with no stacking
                ' give nSingleUnits = 2, so UnitLevel = 3. Every window in that bucket gets the
                ' same level, and its own left and right mulls then pick the label.
                If CenterLocationDescriptor = "Bottom" Then
                    UnitLevel = nSingleUnits + 1
                ElseIf CenterLocationDescriptor = "Top" Then
                    UnitLevel = nTripleUnits + 1
                ElseIf CenterLocationDescriptor = "Center" Then
                    UnitLevel = nDoubleUnits + 1
                End If

                ' Level 1 gets no flank label. A lone window has no mulls, so its descriptor is
                ' Bottom with type 0 and nSingleUnits is 0. No branch of the final combination
                ' then matches, and Description comes back empty.
                If UnitLevel = 1 Then
                    LocationId = ""
                ElseIf UnitLevel = 2 Then
                    ' A mull only on the right means the unit is the leftmost in its row. At level
                    ' 2, a unit with mulls on both sides or on neither side keeps an empty
                    ' LocationId.
                    If RightMulls.Count > 0 And LeftMulls.Count = 0 Then
                        LocationId = "Left Flank"
                    ElseIf RightMulls.Count = 0 And LeftMulls.Count > 0 Then
                        LocationId = "Right Flank"
                    End If
                ElseIf UnitLevel = 3 Then
                    If RightMulls.Count > 0 And LeftMulls.Count = 0 Then
                        LocationId = "Left Flank"
                    ElseIf RightMulls.Count = 0 And LeftMulls.Count > 0 Then
                        LocationId = "Right Flank"
                    ElseIf RightMulls.Count > 0 And LeftMulls.Count > 0 Then
                        LocationId = "Center"
                    End If
                ElseIf UnitLevel = 4 Then
                    If RightMulls.Count > 0 And LeftMulls.Count = 0 Then
                        LocationId = "Left Flank"
                    ElseIf RightMulls.Count = 0 And LeftMulls.Count > 0 Then
                        LocationId = "Right Flank"
                    ElseIf RightMulls.Count > 0 And LeftMulls.Count > 0 Then
                        LocationId = "Center Left"
                        ' This is an exact float comparison: for Center Right, the unit right
                        ' of the first right mull must end exactly at FlankGap. The lookup
                        ' requires RightWindows to hold at least one
                        ' entry.
                        Dim SecondToEndCenterEnd As Single = RightMulls(0).RightWindows(0).EndX
                        If SecondToEndCenterEnd = FlankGap Then
                            LocationId = "Center Right"
                        End If
                    End If
                ElseIf UnitLevel = 5 Then
                    If RightMulls.Count > 0 And LeftMulls.Count = 0 Then
                        LocationId = "Left Flank"
                    ElseIf RightMulls.Count = 0 And LeftMulls.Count > 0 Then
                        LocationId = "Right Flank"
                    ElseIf RightMulls.Count > 0 And LeftMulls.Count > 0 Then
                        ' At level 5, both RightWindows and LeftWindows of the first mulls must
                        ' hold at least one entry.
                        LocationId = "Center Left"
                        Dim SecondToEndCenterEnd As Single = RightMulls(0).RightWindows(0).EndX
                        Dim ThirdToStartCenterStart As Single = LeftMulls(0).LeftWindows(0).StartX
                        ' Center Right wins when the right neighbour ends exactly at FlankGap.
                        ' Otherwise Center Left applies when the left neighbour starts at 0, and
                        ' Center when neither holds. Both comparisons are exact float tests.
                        If SecondToEndCenterEnd = FlankGap Then
                            LocationId = "Center Right"
                        ElseIf ThirdToStartCenterStart = 0 Then
                            LocationId = "Center Left"
                        Else
                            LocationId = "Center"
                        End If
                    End If
                Else
                    ' Level 6 and above separate only the two flanks; a unit with mulls on both
                    ' sides or on neither side becomes "Center".
                    If RightMulls.Count > 0 And LeftMulls.Count = 0 Then
                        LocationId = "Left Flank"
                    ElseIf RightMulls.Count = 0 And LeftMulls.Count > 0 Then
                        LocationId = "Right Flank"
                    Else
                        LocationId = "Center"
                    End If
                End If

                ' Example: a Center type 2 descriptor with "Left Flank" gives "Center/Left Flank
                ' Unit". A type 0 descriptor with "Right Flank" drops the vertical word and gives
                ' "Right Flank Unit".
                If CenterLocationDescriptor <> "" And CenterLocationType > 0 And LocationId <> "" Then
                    Description = CenterLocationDescriptor + "/" + LocationId + " Unit"
                ElseIf CenterLocationDescriptor <> "" And CenterLocationType > 0 And LocationId = "" Then
                    Description = CenterLocationDescriptor + " Unit"
                ElseIf (CenterLocationDescriptor = "" Or CenterLocationType = 0) And LocationId <> "" Then
                    Description = LocationId + " Unit"
                End If

            Case "Location ID"
                ' Description is still empty in this case, so the result is just the designation,
                ' or an empty string when the custom string returns "".
                Dim ID As String = CustomString("ReturnUnitDesignation", Nothing, oWindow)
                If ID <> "" Then
                    Dim UnitDesignation As String = ID
                    Description = UnitDesignation + Description
                End If

        End Select
        Return Description
    End Function


    ''' <summary>
    ''' Calls the shared helper twice, with the final argument True and then False. An exception in
    ''' either call is swallowed and leaves that result as Nothing or unscored.
    ''' </summary>
    Public Shared Function GetConfigurationsCompSegs_ADPTempWorkaround(ByVal oWList As WeltaRia.WindowList, Optional ByVal SortClockwise As Boolean = False, Optional ByVal UseADPIfAvailable As Boolean = False, Optional ByVal UseImprovedADPLogic As Boolean = False) As CompSegment()
        Dim SegmentGroup As CompSegment() = Nothing
        Dim SegmentGroupADP As CompSegment() = Nothing
        Dim AdpIsComplete As Boolean = False
        Try
            SegmentGroupADP = SharedLibrary.CalcComLengthHelpers.GetConfigurationsCompSegs(oWList, SortClockwise, UseADPIfAvailable, True)
            If Not SegmentGroupADP Is Nothing AndAlso SegmentGroupADP.Count > 0 Then
                Dim hasHead As Boolean = False
                Dim hasSide As Boolean = False
                Dim hasSill As Boolean = False
                ' A result counts as complete when some orientation name contains "Head" and, if
                ' any contains "Side", some also contains "Sill". For example, Head plus Side
                ' without Sill is incomplete. An empty array is never scored, so its flag stays
                ' False.
                For Each seg In SegmentGroupADP
                    If seg.Orientation.ToString.Contains("Head") Then hasHead = True
                    If seg.Orientation.ToString.Contains("Side") Then hasSide = True
                    If seg.Orientation.ToString.Contains("Sill") Then hasSill = True
                Next
                AdpIsComplete = True
                If Not hasHead Then AdpIsComplete = False
                If hasSide And Not hasSill Then AdpIsComplete = False
            End If
        Catch ex As Exception
        End Try

        Dim SegmentGroupDefault As CompSegment() = Nothing
        Dim DefaultIsComplete As Boolean = False
        Try
            SegmentGroupDefault = SharedLibrary.CalcComLengthHelpers.GetConfigurationsCompSegs(oWList, SortClockwise, UseADPIfAvailable, False)
            If Not SegmentGroupDefault Is Nothing AndAlso SegmentGroupDefault.Count > 0 Then
                Dim hasHead As Boolean = False
                Dim hasSide As Boolean = False
                Dim hasSill As Boolean = False
                For Each seg In SegmentGroupDefault
                    If seg.Orientation.ToString.Contains("Head") Then hasHead = True
                    If seg.Orientation.ToString.Contains("Side") Then hasSide = True
                    If seg.Orientation.ToString.Contains("Sill") Then hasSill = True
                Next
                DefaultIsComplete = True
                If Not hasHead Then DefaultIsComplete = False
                If hasSide And Not hasSill Then DefaultIsComplete = False
            End If
        Catch ex As Exception
        End Try

        ' If exactly one result is complete, that one wins. If both or neither are complete,
        ' UseImprovedADPLogic picks the True-run result over the default. When only one result
        ' exists it is returned even if incomplete or empty, and Nothing is returned when both
        ' calls failed.
        If SegmentGroupADP IsNot Nothing AndAlso SegmentGroupDefault IsNot Nothing Then
            If AdpIsComplete AndAlso Not DefaultIsComplete Then
                SegmentGroup = SegmentGroupADP
            ElseIf Not AdpIsComplete AndAlso DefaultIsComplete Then
                SegmentGroup = SegmentGroupDefault
            ElseIf UseImprovedADPLogic Then
                SegmentGroup = SegmentGroupADP
            Else
                SegmentGroup = SegmentGroupDefault
            End If
        ElseIf SegmentGroupADP IsNot Nothing Then
            SegmentGroup = SegmentGroupADP
        ElseIf SegmentGroupDefault IsNot Nothing Then
            SegmentGroup = SegmentGroupDefault
        End If
        Return SegmentGroup
    End Function

    Public Shared Function BOM_GetRadius(ByVal seg As CompSegment) As String
        ' Straight segments report "0". Any segment with a non-zero inside radius reports its
        ' outside radius.
        If seg.ISRadius = 0 Then Return CStr(0.0F)
        Return CStr(seg.OSRadius)
    End Function

    Public Shared Function BOM_GetCutAngle1(ByVal seg As CompSegment) As String
        ' Curved segments use the radius cut angle directly. Straight segments add or subtract the
        ' stored angle from π/2 according to the obtuse flag. For example, StartCutAngle π/4 gives
        ' π/2 − π/4, which is 45 degrees, or 135 degrees when obtuse.
        If seg.ISRadius > 0 Then
            Return CStr(BOM_FormatCutAngle(CSng(seg.RadiusStartCutAngle)))
        ElseIf seg.StartCutAngleObtuse Then
            Return CStr(BOM_FormatCutAngle(CSng(PI / 2 + seg.StartCutAngle)))
        Else
            Return CStr(BOM_FormatCutAngle(CSng(PI / 2 - seg.StartCutAngle)))
        End If
    End Function

    Public Shared Function BOM_GetCutAngle2(ByVal seg As CompSegment) As String
        ' Mirrors BOM_GetCutAngle1 for the end of the segment, using the end angle and end obtuse
        ' flag.
        If seg.ISRadius > 0 Then
            Return CStr(BOM_FormatCutAngle(CSng(seg.RadiusEndCutAngle)))
        ElseIf seg.EndCutAngleObtuse Then
            Return CStr(BOM_FormatCutAngle(CSng(PI / 2 + seg.EndCutAngle)))
        Else
            Return CStr(BOM_FormatCutAngle(CSng(PI / 2 - seg.EndCutAngle)))
        End If
    End Function

    Public Shared Function BOM_GetCutLength(ByVal seg As CompSegment) As String
        Return BOM_FormatCutLength(seg.CompLength)
    End Function

    Public Shared Function BOM_FormatCutLength(ByVal value As Double) As String
        ' The Double is narrowed to Single, then rounded to the nearest step of 0.0000125 before
        ' being turned into text.
        Return CStr(CommonLibrary.GeneralMath.Round(CSng(value), 0.0000125F, CommonLibrary.GeneralMath.RoundDirection.Nearest))
    End Function

    Public Shared Function BOM_FormatCutAngle(ByVal rads As Single) As Single
        ' Converts radians to degrees (π/2 gives 90), then applies the same rounding step as cut
        ' lengths.
        Return CommonLibrary.GeneralMath.Round(CSng(rads * 180.0F / PI), 0.0000125F, CommonLibrary.GeneralMath.RoundDirection.Nearest)
    End Function

    Public Shared Function BOM_ConvertBevelToAngle(ByVal sBevel As Single) As Single
        ' A bevel measured from square becomes the cut angle: a bevel of 0 gives 90 and a bevel of
        ' 30 gives 60.
        Return CSng(90 - sBevel)
    End Function

    Private Shared Function BOM_AddPartInstruction(ByVal part As CommonLibrary.MultilevelBomPart, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal instruction As String) As CommonLibrary.MultilevelBomInstruction
        ' Uses an empty default, so a missing instruction is added with an empty value and an
        ' existing one is left unchanged.
        Return BOM_AddPartInstruction(part, oAssembly, instruction, "")
    End Function

    Private Shared Function BOM_AddPartInstruction(ByVal part As CommonLibrary.MultilevelBomPart, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal instruction As String, ByVal defaultValue As String) As CommonLibrary.MultilevelBomInstruction
        ' Adds a missing instruction with the default. A present but empty value is filled only
        ' when the default is non-empty, and a non-empty value is never overwritten. The returned
        ' object is the one held in the part's collection.
        If part.Instructions(instruction) Is Nothing Then
            part.Instructions.Add(New CommonLibrary.MultilevelBomInstruction(instruction, defaultValue))
        ElseIf part.Instructions(instruction).Value = "" AndAlso defaultValue <> String.Empty Then
            part.Instructions(instruction).Value = defaultValue
        End If
        Return part.Instructions(instruction)
    End Function

    Public Shared Function BOM_GetGeoBomPartInstructions(ByVal part As CommonLibrary.MultilevelBomPart) As Generic.List(Of GeoBomInstruction)
        ' A new list is built on each call. Quantity is a fixed "1", and the other four entries
        ' carry the segment getters as delegates that each take a CompSegment.
        Dim instructions As New Generic.List(Of GeoBomInstruction)

        Dim oInst As GeoBomInstruction
        oInst = New GeoBomInstruction("Quantity", "1")
        instructions.Add(oInst)

        oInst = New GeoBomInstruction("Cut Length", AddressOf BOM_GetCutLength)
        instructions.Add(oInst)

        oInst = New GeoBomInstruction("Radius", AddressOf BOM_GetRadius)
        instructions.Add(oInst)

        oInst = New GeoBomInstruction("Cut Angle 1", AddressOf BOM_GetCutAngle1)
        instructions.Add(oInst)

        oInst = New GeoBomInstruction("Cut Angle 2", AddressOf BOM_GetCutAngle2)
        instructions.Add(oInst)

        Return instructions
    End Function

#End Region ' Bill of Materials Framework

    Public Shared Sub CreatePartGeoBOM_GetCompSettings(Optional ByVal sSillT As Single = 0, Optional ByVal sLeftSideT As Single = 0, Optional ByVal sHeadT As Single = 0, Optional ByVal sRightSideT As Single = 0, Optional ByVal sSillO As Single = 0, Optional ByVal sLeftSideO As Single = 0, Optional ByVal sHeadO As Single = 0, Optional ByVal sRightSideO As Single = 0, _
                                               Optional ByVal PolyPointHead As String = "", Optional ByVal RadGothicHead As String = "", Optional ByVal PolyClipHead As String = "", Optional ByVal RectHead As String = "", Optional ByVal RadQEyeTSide As String = "", Optional ByVal RadExtEyeSide As String = "", _
                                               Optional ByVal PolyTrapTSide As String = "", Optional ByVal PolyTrapSSide As String = "", Optional ByVal RadEyeSill As String = "", Optional ByVal PolyPointSill As String = "", Optional ByVal RectSill As String = "", Optional ByVal RadSill As String = "", Optional ByVal PolyParaHead As String = "", Optional ByVal PolyParaSill As String = "", Optional ByRef oCompSettings As CompSettings = Nothing)
        ' Forwards every argument to the longer overload and appends four zeros. oCompSettings is
        ' ByRef in both, so the caller sees whatever the overload assigns to it.
        Call CreatePartGeoBOM_GetCompSettings(sSillT, sLeftSideT, sHeadT, sRightSideT, sSillO, sLeftSideO, sHeadO, sRightSideO, _
                                               PolyPointHead, RadGothicHead, PolyClipHead, RectHead, RadQEyeTSide, RadExtEyeSide, _
                                               PolyTrapTSide, PolyTrapSSide, RadEyeSill, PolyPointSill, RectSill, RadSill, PolyParaHead, PolyParaSill, oCompSettings, _
                                               0, 0, 0, 0)
    End Sub


End Class
