' Removes DLO segments that coincide with CNC end cap segments, groups CNC and DLO segments into
' TDLLite records wherever an endpoint of one segment lies on another, and trims DLO segments that
' lack a connection at both ends. State is shared through SplitDLOSegments, CNCEndCapSegments,
' CNCSegments, TDLLites and the m_LineTol/m_ArcTol tolerances. removeEndCapDLOSegs replaces
' SplitDLOSegments, so CombineDLOWithTDL and CombineDLOWithDLO see only the surviving segments
' when they run after it. The three Combine methods assign each new TDLLite an ID of
' TDLLites.Count + 1 before adding it. TrimTDLs then works through ConfirmConnections and
' HasConnection to strip DLO segments whose start or end touches nothing else in the same TDLLite.
Imports System.Math
Imports WeltaRia.MiscellaneousTools
Imports TormeVex

Partial Public Class GrilleAppQuestionFiltering_Grids
    Inherits VSAPKLibrary
    Partial Public Class GlassGrilleCNC

        ''' <summary>
        ''' Removes the end cap segments from DLOSegments
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub removeEndCapDLOSegs()
            ' Kept segments go into a new list that is assigned back at the end, so
            ' SplitDLOSegments is never modified while it is being enumerated.
            Dim clean As New SegmentList
            For Each dloseg As ISegment In SplitDLOSegments
                Dim hasEndCap As Boolean = False

                Dim testtol As Single = m_LineTol
                If dloseg.SegmentType = SegmentTypes.Arc Then
                    testtol = m_ArcTol
                End If

                ' The DLO endpoints are read once per DLO segment, so the inner loop over end caps
                ' compares plain Single values.
                Dim ctestp0x, ctestp0y As Single
                With dloseg.GetStartPoint
                    ctestp0x = .X
                    ctestp0y = .Y
                End With
                Dim ctestp1x, ctestp1y As Single
                With dloseg.GetEndPoint
                    ctestp1x = .X
                    ctestp1y = .Y
                End With
                ' Each cap gets up to three tests: endpoint coincidence within tolerance, then a
                ' bounding-box test for line caps, or a radius test for arc caps. The first cap
                ' that matches ends the search.
                For Each cncEndCapSeg As ISegment In CNCEndCapSegments
                    ' The tolerance used in the comparisons comes from the end cap's own type:
                    ' m_LineTol for lines and m_ArcTol for arcs.
                    testtol = m_LineTol
                    If cncEndCapSeg.SegmentType = SegmentTypes.Arc Then
                        testtol = m_ArcTol
                    End If
                    Dim tp0x, tp0y As Single
                    With cncEndCapSeg.GetStartPoint
                        tp0x = .X
                        tp0y = .Y
                    End With
                    Dim tp1x, tp1y As Single
                    With cncEndCapSeg.GetEndPoint
                        tp1x = .X
                        tp1y = .Y
                    End With

                    ' An end cap matches when the DLO segment's endpoints equal the cap's
                    ' endpoints in either orientation. The x pair and the y pair must agree on the
                    ' same orientation.
                    If (CheckMe(ctestp0x, tp0x, testtol) And CheckMe(ctestp1x, tp1x, testtol) And _
                        CheckMe(ctestp0y, tp0y, testtol) And CheckMe(ctestp1y, tp1y, testtol)) OrElse _
                        (CheckMe(ctestp0x, tp1x, testtol) And CheckMe(ctestp1x, tp0x, testtol) And _
                        CheckMe(ctestp0y, tp1y, testtol) And CheckMe(ctestp1y, tp0y, testtol)) Then
                        ' Exit For skips the remaining caps once one match is found, so each
                        ' removed DLO segment is logged only once under a cap reason.
                        hasEndCap = True
                        WriteServerLog("cncEndCapSeg1 " & cncEndCapSeg.Length, False)
                        Exit For
                    End If

                    ' This runs only when the endpoints did not coincide.
                    Select Case cncEndCapSeg.SegmentType
                        Case SegmentTypes.Line
                            Dim tp0IN, tp1IN, ctp0IN, ctp1IN As Boolean
                            tp0IN = False
                            tp1IN = False
                            ctp0IN = False
                            ctp1IN = False
                            ' AndAlso binds tighter than OrElse, so the test reads (between going
                            ' up) OrElse (between going down). The check is inclusive and uses no
                            ' tolerance. Example: cap x runs 10 to 2 and the DLO start x is 5, so
                            ' the second half holds and tp0IN becomes True.
                            If ctestp0x >= tp0x AndAlso ctestp0x <= tp1x OrElse _
                                ctestp0x <= tp0x AndAlso ctestp0x >= tp1x Then tp0IN = True


                            ' The same inclusive range test, applied to the DLO end x.
                            If ctestp1x >= tp0x AndAlso ctestp1x <= tp1x OrElse _
                                ctestp1x <= tp0x AndAlso ctestp1x >= tp1x Then tp1IN = True


                            ' The same range test on the DLO start y against the cap's y values.
                            If ctestp0y >= tp0y AndAlso ctestp0y <= tp1y OrElse _
                                ctestp0y <= tp0y AndAlso ctestp0y >= tp1y Then ctp0IN = True


                            ' The same range test on the DLO end y.
                            If ctestp1y >= tp0y AndAlso ctestp1y <= tp1y OrElse _
                                ctestp1y <= tp0y AndAlso ctestp1y >= tp1y Then ctp1IN = True


                            ' When all four flags are set, both DLO endpoints lie inside the cap's
                            ' axis-aligned bounding box. Only the box is tested, not the cap's
                            ' line itself. Example: cap (0,0)-(10,10) with DLO (2,8)-(8,2) has
                            ' every coordinate within 0..10, so it is treated as an end cap.
                            If tp0IN AndAlso ctp0IN AndAlso _
                                tp1IN AndAlso ctp1IN Then
                                hasEndCap = True
                                WriteServerLog("cncEndCapSeg3 " & dloseg.Length, False)
                                Exit For
                            End If
                        Case SegmentTypes.Arc
                            ' Arc caps are cast to RadiusSegment. Because And does not
                            ' short-circuit, IsPointOnRadius is evaluated for both DLO endpoints
                            ' before they are combined.
                            If IsPointOnRadius(dloseg.GetStartPoint, CType(cncEndCapSeg, RadiusSegment)) And _
                                    IsPointOnRadius(dloseg.GetEndPoint, CType(cncEndCapSeg, RadiusSegment)) Then
                                hasEndCap = True
                                WriteServerLog("cncEndCapSeg2 " & cncEndCapSeg.Length, False)
                                Exit For
                            End If
                    End Select
                Next
                ' A DLO segment is kept only when no cap matched it. Matched segments are dropped
                ' and logged with their length.
                If Not hasEndCap Then
                    clean.Add(dloseg)
                Else
                    WriteServerLog("DLOEndCap " & dloseg.Length, False)
                End If
            Next
            SplitDLOSegments = clean

        End Sub

        ''' <summary>
        ''' Visits every ordered pair of distinct CNC segments, so each pair is examined in both
        ''' directions. When a pair touches, both segments join the TDLLite returned by
        ''' FindExistingTDL, or a new TDLLite when none is returned.
        ''' </summary>
        Private Sub CombineTDLSegments()
            Dim blnNewTDL As Boolean
            Dim curTDL As TDLLite
            For Each cncseg1 As ISegment In Me.CNCSegments
                For Each cncseg2 As ISegment In Me.CNCSegments
                    Dim intersectionfound As Boolean = False
                    If cncseg1 Is cncseg2 Then Continue For
                    ' Line against line checks cncseg2's endpoints on cncseg1. Line against arc
                    ' checks cncseg1's endpoints on the arc. Arc against anything checks cncseg2's
                    ' endpoints on the arc.
                    If cncseg1.SegmentType = SegmentTypes.Line Then
                        Dim lseg As LineSegment = cncseg1
                        If cncseg2.SegmentType = SegmentTypes.Line Then
                            If IsPointOnLine(lseg, cncseg2.GetStartPoint) Or _
                                IsPointOnLine(lseg, cncseg2.GetEndPoint) Then
                                intersectionfound = True
                            End If
                        ElseIf cncseg2.SegmentType = SegmentTypes.Arc Then
                            If IsPointOnArc(CType(cncseg2, RadiusSegment), cncseg1.GetStartPoint) Or _
                            IsPointOnArc(CType(cncseg2, RadiusSegment), cncseg1.GetEndPoint) Then
                                intersectionfound = True
                            End If
                        End If
                    ElseIf cncseg1.SegmentType = SegmentTypes.Arc Then
                        If IsPointOnArc(CType(cncseg1, RadiusSegment), cncseg2.GetStartPoint) Or _
                         IsPointOnArc(CType(cncseg1, RadiusSegment), cncseg2.GetEndPoint) Then
                            intersectionfound = True
                        End If
                    End If
                    If intersectionfound Then
                        blnNewTDL = False
                        curTDL = FindExistingTDL(cncseg1, cncseg2)
                        If IsNothing(curTDL) Then
                            curTDL = New TDLLite
                            blnNewTDL = True
                            ' IDs are assigned before the add, so they run 1, 2, 3 in creation
                            ' order while TDLLites only grows. With three TDLLites already
                            ' present, the new one gets ID 4.
                            curTDL.ID = TDLLites.Count + 1
                        End If
                        ' The Contains guards keep a segment from being added twice when the same
                        ' pair is visited in the other order.
                        If Not curTDL.CNCSegments.Contains(cncseg1) Then
                            curTDL.AddCNCSegment(cncseg1)
                        End If
                        If Not curTDL.CNCSegments.Contains(cncseg2) Then
                            curTDL.AddCNCSegment(cncseg2)
                        End If
                        If blnNewTDL Then
                            TDLLites.Add(curTDL)
                        End If
                    End If
                Next

                ' After all partners are tried, a CNC segment for which FindExistingTDL(cncseg1,
                ' Nothing) returns Nothing gets a TDLLite holding just that segment.
                curTDL = FindExistingTDL(cncseg1, Nothing)
                If curTDL Is Nothing Then
                    curTDL = New TDLLite
                    blnNewTDL = True
                    curTDL.ID = TDLLites.Count + 1
                    curTDL.AddCNCSegment(cncseg1)
                    TDLLites.Add(curTDL)
                End If
            Next
        End Sub
        Private Sub ValidateCNCSegmentGroups()
            Dim cncTDLGroups As New List(Of TDLLite)

            'Group TDLs into 0,90 vs. Everything Else
            Dim HorizontalSegments As New SegmentList

            Dim vertHorNetwork As New SegmentList
            ' Lines are classified by CalculateAngle. Exact equality with 0 or PI puts a line in
            ' vertHorNetwork. Exact PI / 2, or a match with 4.712389 after both are rounded to
            ' 0.001, puts it in HorizontalSegments.
            For Each cncseg1 As ISegment In Me.CNCSegments
                If cncseg1.SegmentType = SegmentTypes.Line Then
                    Dim lseg As LineSegment = cncseg1
                    If lseg.CalculateAngle = PI Or _
                        lseg.CalculateAngle = 0 Then
                        vertHorNetwork.Add(lseg)
                    End If
                    If lseg.CalculateAngle = PI / 2 Or _
                        GeneralMath.Round(lseg.CalculateAngle, 0.001) = GeneralMath.Round(4.712389, 0.001) Then
                        HorizontalSegments.Add(lseg)
                    End If
                End If
            Next

            For Each td As TDLLite In TDLLites
                If td.CNCSegments.Count = 1 Then
                    For i As Integer = 0 To CNCSegments.Count - 1
                        If i = 0 Then
                        End If

                    Next
                End If
            Next


        End Sub

        ''' <summary>
        ''' For each split DLO segment against each CNC segment, a connection means a CNC endpoint
        ''' lies on the DLO line (IsPointOnLine) or on the DLO arc's radius (IsPointOnRadius). The
        ''' TDLLite is looked up by the CNC segment alone, and both segments are added without
        ''' Contains checks.
        ''' </summary>
        Private Sub CombineDLOWithTDL()
            Dim blnNewTDL As Boolean
            For Each dlseg As ISegment In Me.SplitDLOSegments
                For Each cncseg As ISegment In Me.CNCSegments
                    Dim intersectionfound As Boolean = False
                    If dlseg Is cncseg Then Continue For

                    If dlseg.SegmentType = SegmentTypes.Line Then
                        If IsPointOnLine(CType(dlseg, LineSegment), cncseg.GetStartPoint) Or _
                            IsPointOnLine(CType(dlseg, LineSegment), cncseg.GetEndPoint) Then
                            intersectionfound = True
                        End If
                    ElseIf dlseg.SegmentType = SegmentTypes.Arc Then
                        If IsPointOnRadius(cncseg.GetStartPoint, CType(dlseg, RadiusSegment)) Or _
                         IsPointOnRadius(cncseg.GetEndPoint, CType(dlseg, RadiusSegment)) Then
                            intersectionfound = True
                        End If

                    End If

                    If intersectionfound Then
                        blnNewTDL = False
                        Dim curTDL As TDLLite = FindExistingTDL(cncseg)
                        If IsNothing(curTDL) Then
                            curTDL = New TDLLite
                            blnNewTDL = True
                            curTDL.ID = TDLLites.Count + 1
                        End If
                        curTDL.AddDLOSegment(dlseg)
                        curTDL.AddCNCSegment(cncseg)
                        If blnNewTDL Then
                            TDLLites.Add(curTDL)
                        End If
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' This overload trims only the DLOSegments, without the test lists.
        ''' </summary>
        Private Function TrimTDL(ByVal CurLite As TDLLite) As Boolean
            Return TrimTDL(CurLite, False)
        End Function

        ''' <summary>
        ''' Trims the DLOSegments and TestDLOSegments.  However, if trimming the testDLOSegs
        ''' THEN don't worry about it.  Only do this if DLO origination has started.  
        ''' </summary>
        ''' <param name="CurLite"></param>
        ''' <param name="ValidateTestSegs"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function TrimTDL(ByVal CurLite As TDLLite, ByVal ValidateTestSegs As Boolean) As Boolean
            ' Passes repeat until one removes nothing, because removing a segment can leave its
            ' neighbours unconnected. Example: DLO chain A-B-C where only A's start touches a CNC
            ' segment: C is removed on pass 1, B on pass 2 and A on pass 3, then pass 4 removes
            ' nothing and the loop stops.
            Dim anyRem As Boolean = False
            Dim revisit As SegmentList = New SegmentList
            Dim hasmore As Boolean = True
            While hasmore
                revisit = New SegmentList
                Dim dlseglist As New SegmentList
                ' Building a fresh list each pass lets the removals below change CurLite's
                ' collections without disturbing the enumeration.
                dlseglist.AddRange(CurLite.DLOSegments)
                If ValidateTestSegs Then
                    dlseglist.AddRange(CurLite.TestDLOSegments)
                End If
                For Each dlseg As ISegment In dlseglist
                    If Not ConfirmConnections(dlseg, CurLite, ValidateTestSegs) Then
                        revisit.Add(dlseg)
                    End If
                Next
                ' Each failing segment is removed from both DLO lists, since dlseglist can hold
                ' members of either list.
                For Each dlrem As ISegment In revisit
                    CurLite.DLOSegments.Remove(dlrem)
                    CurLite.TestDLOSegments.Remove(dlrem)
                    anyRem = True
                Next
                If revisit.Count = 0 Then hasmore = False
            End While
            ' Returns True if any pass removed at least one segment.
            Return anyRem
        End Function

        Private Function TrimTDLs() As Boolean
            Return TrimTDLs(False)
        End Function

        ''' <summary>
        ''' Trims the TDL DLOSegement collections to make sure that all DLOSegs have
        ''' connections on both start and end point.
        ''' </summary>
        ''' <returns>Returns true if any segments are trimmed on this iteration</returns>
        ''' <remarks></remarks>
        Private Function TrimTDLs(ByVal ValidateTestSegs As Boolean) As Boolean
            Dim TDLsTrimmed As Boolean = False
            ' The non-short-circuit Or makes TrimTDL run on every TDLLite. With OrElse, every
            ' TDLLite after the first one that trimmed would be skipped.
            For Each lite As TDLLite In TDLLites
                TDLsTrimmed = TDLsTrimmed Or TrimTDL(lite, ValidateTestSegs)
            Next
            Return TDLsTrimmed
        End Function

        'Return TRUE if Connections are found in all locations for the current dloseg.  
        Private Function ConfirmConnections(ByVal CurrentDLOSeg As ISegment, ByVal CurLite As TDLLite, ByVal ValidateTestSegs As Boolean) As Boolean
            ' Candidate partners are the same TDLLite's DLO and CNC segments, plus its test lists
            ' when ValidateTestSegs is set.
            Dim chkSegs As New SegmentList
            chkSegs.AddRange(CurLite.DLOSegments)
            chkSegs.AddRange(CurLite.CNCSegments)
            If ValidateTestSegs Then
                chkSegs.AddRange(CurLite.TestCNCSegments)
                chkSegs.AddRange(CurLite.TestDLOSegments)
            End If

            Dim TDLStartPointCxn As Boolean = False
            Dim TDLEndPointCxn As Boolean = False

            ' The two flags accumulate through ByRef across all candidates, so the start and end
            ' can be satisfied by different segments. The Boolean result of HasConnection is not
            ' used here.
            For Each chkSeg As ISegment In chkSegs
                If chkSeg Is CurrentDLOSeg Then Continue For
                HasConnection(CurrentDLOSeg, chkSeg, TDLStartPointCxn, TDLEndPointCxn)
            Next
            ' A segment passes only when both its start and its end touch some other candidate.
            If Not TDLStartPointCxn OrElse _
                Not TDLEndPointCxn Then Return False Else Return True
        End Function

        'Return TRUE if a connection is found between the two examined segments
        Private Function HasConnection(ByVal iSeg1 As ISegment, ByVal iSeg2 As ISegment, ByRef StartHasConnection As Boolean, ByRef EndHasConnection As Boolean) As Boolean
            ' Tests whether iSeg1's endpoints lie on iSeg2, using IsPointOnLine when iSeg2 is a
            ' line and IsPointOnArc when it is an arc. Any other segment type leaves both results
            ' False.
            Dim startCxn As Boolean = False
            Dim endCxn As Boolean = False
            If iSeg1 Is iSeg2 Then Return False

            Select Case iSeg1.SegmentType
                Case SegmentTypes.Line
                    Select Case iSeg2.SegmentType
                        Case SegmentTypes.Line
                            Dim lseg As LineSegment = iSeg2
                            startCxn = IsPointOnLine(lseg, iSeg1.GetStartPoint)
                            endCxn = IsPointOnLine(lseg, iSeg1.GetEndPoint)
                        Case SegmentTypes.Arc
                            startCxn = IsPointOnArc(CType(iSeg2, RadiusSegment), iSeg1.GetStartPoint)
                            endCxn = IsPointOnArc(CType(iSeg2, RadiusSegment), iSeg1.GetEndPoint)
                    End Select
                Case SegmentTypes.Arc
                    Select Case iSeg2.SegmentType
                        Case SegmentTypes.Arc
                            startCxn = IsPointOnArc(CType(iSeg2, RadiusSegment), iSeg1.GetStartPoint)
                            endCxn = IsPointOnArc(CType(iSeg2, RadiusSegment), iSeg1.GetEndPoint)
                        Case SegmentTypes.Line
                            Dim lseg As LineSegment = iSeg2
                            startCxn = IsPointOnLine(lseg, iSeg1.GetStartPoint)
                            endCxn = IsPointOnLine(lseg, iSeg1.GetEndPoint)
                    End Select

            End Select

            ' The results are ORed into the caller's flags, so a True found earlier is never
            ' cleared by a later non-match.
            StartHasConnection = startCxn Or StartHasConnection
            EndHasConnection = endCxn Or EndHasConnection

            Return startCxn Or endCxn
        End Function

        ''' <summary>
        ''' Visits every ordered pair of distinct split DLO segments. When dlseg2 has an endpoint on
        ''' dlseg1 (IsPointOnLine for lines, IsPointOnArc for arcs), both join the TDLLite from
        ''' FindExistingTDL(dlseg1, dlseg2), or a new TDLLite when none is returned.
        ''' </summary>
        Private Sub CombineDLOWithDLO()
            Dim blnNewTDL As Boolean
            For Each dlseg1 As ISegment In Me.SplitDLOSegments
                Select Case dlseg1.SegmentType
                    Case SegmentTypes.Line
                        Dim lseg As LineSegment = dlseg1
                        For Each dlseg2 As ISegment In Me.SplitDLOSegments
                            If dlseg1 Is dlseg2 Then Continue For
                            If IsPointOnLine(lseg, dlseg2.GetStartPoint) Or IsPointOnLine(lseg, dlseg2.GetEndPoint) Then
                                blnNewTDL = False
                                Dim curTDL As TDLLite = Nothing
                                curTDL = FindExistingTDL(dlseg1, dlseg2)
                                If curTDL Is Nothing Then
                                    curTDL = New TDLLite
                                    ' A new TDLLite takes ID TDLLites.Count + 1 and is appended
                                    ' only after both segments have been added.
                                    curTDL.ID = TDLLites.Count + 1
                                    blnNewTDL = True
                                End If
                                If IsNothing(curTDL) Then
                                Else
                                    curTDL.AddDLOSegment(dlseg1)
                                    curTDL.AddDLOSegment(dlseg2)
                                    If blnNewTDL Then
                                        TDLLites.Add(curTDL)
                                    End If
                                End If
                            End If
                        Next
                    Case SegmentTypes.Arc
                        For Each dlseg2 As ISegment In Me.SplitDLOSegments
                            If dlseg1 Is dlseg2 Then Continue For
                            ' The arc branch uses IsPointOnArc, while CombineDLOWithTDL tests DLO
                            ' arcs with IsPointOnRadius.
                            If IsPointOnArc(CType(dlseg1, RadiusSegment), dlseg2.GetStartPoint) Or IsPointOnArc(CType(dlseg1, RadiusSegment), dlseg2.GetEndPoint) Then
                                blnNewTDL = False
                                Dim curTDL As TDLLite = Nothing
                                curTDL = FindExistingTDL(dlseg1, dlseg2)

                                If curTDL Is Nothing Then
                                    curTDL = New TDLLite
                                    curTDL.ID = TDLLites.Count + 1
                                    blnNewTDL = True
                                End If

                                If IsNothing(curTDL) Then
                                Else
                                    curTDL.AddDLOSegment(dlseg1)
                                    curTDL.AddDLOSegment(dlseg2)

                                    If blnNewTDL Then
                                        TDLLites.Add(curTDL)
                                    End If
                                End If
                            End If
                        Next
                End Select
            Next
        End Sub

    End Class

End Class
