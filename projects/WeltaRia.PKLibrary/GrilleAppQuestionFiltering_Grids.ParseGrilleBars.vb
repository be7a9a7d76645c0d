' Splits grille bar bill-of-material entries at their full notches into separate cut pieces, and
' collects the results into a list. ParseGrilleBars first gives each usable bar its end work
' types, based on whether its ends touch and whether it has radius segments, and adds the bar to
' GBArrList. Then, for the bar orientation chosen by the parse setting, it builds one piece per
' full notch, with its own length, coordinates, touch flags, cut angles and cope angles. Piece
' positions are measured from the glass origin or the DO origin, plus the four-side coping offset.
' The parent entry is removed once it has been split, and the whole list passes through
' CombineLikeBars before the same GBArrList object is returned.
Imports WeltaRia.DataAccessInterface
Imports WeltaRia.VSAPKLibrary
Imports WeltaRia.RenderControl
Partial Public Class GrilleAppQuestionFiltering_Grids
    Inherits VSAPKLibrary

#Region "Grille Bars"
    ''' <summary>
    ''' Walks GBBomList, writes end work into each usable entry, and appends that entry and any
    ''' notch-split pieces to GBArrList. Entries with no GrilleBar, or with a Quantity of zero or
    ''' less, are skipped and never reach GBArrList. ow is only forwarded to CombineLikeBars, and
    ''' oGlass is read only for the origin of split pieces.
    ''' </summary>
    Public Function ParseGrilleBars(ByVal ow As Window, ByRef GBBomList() As GrilleBarBom, ByVal Settings As GrilleSettings, ByVal GBArrList As List(Of GrilleBarBom), ByVal oGlass As Glass) As List(Of GrilleBarBom)

        Dim GBBom As New GrilleBarBom()
        Dim sGBBom As New GrilleBarBom()
        Dim GBType As GrilleBarTypes
        Dim SGLength(1) As Single
        Dim NotchIndex As Integer
        Dim StemThickness As Single = 0.0078125
        Dim ICResistance As Single = 0.03125
        Dim VerticalBars As Boolean = False
        Dim ParseNotch As Boolean = True
        ' The parse setting decides which bars are split. With the two Extend settings only bars
        ' whose BarType equals GBType are split, ParseBothHorzAndVertBars splits every bar, and
        ' ParseNoBars turns splitting off. Under any other setting GBType keeps the enum's default
        ' value.
        If Settings.ParseSettings = ParseSettings.ExtendHorizontalThruVertical Then
            GBType = GrilleBarTypes.Horizontal_Cut_for_Location_of_Vertical
        ElseIf Settings.ParseSettings = ParseSettings.ExtendVerticalThruHorizontal Then
            GBType = GrilleBarTypes.Vertical_Cut_for_Location_of_Horizontal
        ElseIf Settings.ParseSettings = ParseSettings.ParseBothHorzAndVertBars Then
            VerticalBars = True
        ElseIf Settings.ParseSettings = ParseSettings.ParseNoBars Then
            ParseNotch = False
        End If
        For Each GBBom In GBBomList
            If Not GBBom.GrilleBar Is Nothing Then
                If GBBom.Quantity > 0 Then

                    ' A touching end is cut straight and a free end gets fish end work; for
                    ' example StartTouch True with EndTouch False gives straight at the start and
                    ' fish at the end.
                    If GBBom.GrilleBar.StartTouch = True And GBBom.GrilleBar.EndTouch = True Then
                        GBBom.EndWorkType.StartW = "straight"
                        GBBom.EndWorkType.EndW = "straight"
                    ElseIf GBBom.GrilleBar.StartTouch = True And GBBom.GrilleBar.EndTouch = False Then
                        GBBom.EndWorkType.StartW = "straight"
                        GBBom.EndWorkType.EndW = "fish"
                    ElseIf GBBom.GrilleBar.StartTouch = False And GBBom.GrilleBar.EndTouch = True Then
                        GBBom.EndWorkType.StartW = "fish"
                        GBBom.EndWorkType.EndW = "straight"
                    Else
                        GBBom.EndWorkType.StartW = "fish"
                        GBBom.EndWorkType.EndW = "fish"
                    End If
                    ' A radius first segment adds a -radius suffix to the start end.
                    If GBBom.GrilleBar.GrilleBarSegments.Count > 0 Then
                        If GBBom.GrilleBar.GrilleBarSegments(0).SegmentType = SegmentTypes.Radius Then
                            GBBom.EndWorkType.StartW = GBBom.EndWorkType.StartW & "-radius"
                        End If
                    End If
                    ' With exactly four segments, only segment 2 decides the end suffix. Otherwise
                    ' every radius segment in the bar, segment 0 included, appends one more
                    ' -radius to the end work.
                    If GBBom.GrilleBar.GrilleBarSegments.Count = 4 Then
                        If GBBom.GrilleBar.GrilleBarSegments(2).SegmentType = SegmentTypes.Radius Then
                            GBBom.EndWorkType.EndW = GBBom.EndWorkType.EndW & "-radius"
                        End If
                    Else
                        For i As Integer = 0 To GBBom.GrilleBar.GrilleBarSegments.Count - 1
                            If GBBom.GrilleBar.GrilleBarSegments(i).SegmentType = SegmentTypes.Radius Then
                                GBBom.EndWorkType.EndW = GBBom.EndWorkType.EndW & "-radius"
                            End If
                        Next
                    End If
                    ' The whole bar is added before any splitting, so a bar that is not split
                    ' stays in the output; a split bar is removed again after its pieces are
                    ' added.
                    GBArrList.Add(GBBom)


                    ' Holds only the full notches, in the order they appear in Notches. Because
                    ' the items are typed as Object, their members are resolved late-bound at run
                    ' time, so differently cased names such as bariswidecheckrail and
                    ' BarIsWideCheckrail reach the same member.
                    Dim tempArrNotchSet As New Collections.Generic.List(Of Object)

                    For k As Integer = 0 To GBBom.Notches.Count - 1
                        If GBBom.Notches(k).NotchType = NotchTypes.FullNotch Then
                            tempArrNotchSet.Add(GBBom.Notches(k))
                        End If
                    Next
                    ' Splitting runs only for bars of the chosen type, or for every bar under
                    ' ParseBothHorzAndVertBars, and never under ParseNoBars.
                    If GBBom.BarType = GBType Or VerticalBars = True Then
                        If ParseNotch = True Then
                            ' Builds one piece per full notch. Each notch's Length is used as its
                            ' distance from the bar's start, so consecutive notches are expected
                            ' in increasing Length; a piece whose computed length is not positive
                            ' is dropped further down.
                            For i As Integer = 0 To tempArrNotchSet.Count - 1
                                sGBBom = New GrilleBarBom()
                                ' Every piece carries the parent's quantity.
                                sGBBom.Quantity = 1 * GBBom.Quantity
                                ' Each piece starts from the parent's cut angles, and then the
                                ' notch-side entry is overwritten: index 1 for the first piece,
                                ' index 0 for the last, and both for middle pieces.
                                sGBBom.BarCutAngle = GBBom.BarCutAngle.Clone
                                sGBBom.BarType = GBBom.BarType
                                sGBBom.BarThickness = GBBom.BarThickness

                                ' A fresh GrilleBar of the same bar type holds the piece's own
                                ' touch flags, which each case below sets.
                                sGBBom.GrilleBar = New GrilleBar(GBBom.GrilleBar.GrilleBarType)
                                ' Select Case takes the first matching branch, so with a single
                                ' full notch, i = 0 goes to Case 0 and not to the last-notch case.
                                Select Case i
                                    Case 0
                                        ' The first piece's length is read from the next notch,
                                        ' index 1. With only one full notch that index is out of
                                        ' range, and the exception is swallowed. The piece then
                                        ' keeps a new GrilleBarBom's Length, coordinates, end work
                                        ' and angles.
                                        Try
                                            sGBBom.Length = tempArrNotchSet.Item(i + 1).Length

                                            Dim StartXLocation As Single
                                            Dim StartYLocation As Single

                                            ' Glass_Based chooses between the glass's
                                            ' StartX/StartY and its DOStartX/DOStartY as the
                                            ' origin for piece positions; the other two cases
                                            ' repeat this choice.
                                            If Settings.Glass_Based = True Then
                                                StartXLocation = oGlass.StartX
                                                StartYLocation = oGlass.StartY
                                            Else
                                                StartXLocation = oGlass.DOStartX
                                                StartYLocation = oGlass.DOStartY
                                            End If
                                            ' A Vertical_Cut_for_Location_of_Horizontal piece runs
                                            ' along X and keeps the parent's Y values. A
                                            ' Horizontal_Cut_for_Location_of_Vertical piece runs
                                            ' along Y and keeps the parent's X values. Any other
                                            ' bar type gets no coordinates here.
                                            Select Case GBBom.BarType
                                                Case GrilleBarTypes.Vertical_Cut_for_Location_of_Horizontal
                                                    sGBBom.StartX = StartXLocation + Settings.Coping_Offset_4_Sides
                                                    sGBBom.EndX = sGBBom.StartX + sGBBom.Length
                                                    sGBBom.StartY = GBBom.StartY
                                                    sGBBom.EndY = GBBom.EndY
                                                Case GrilleBarTypes.Horizontal_Cut_for_Location_of_Vertical
                                                    sGBBom.StartX = GBBom.StartX
                                                    sGBBom.EndX = GBBom.EndX
                                                    sGBBom.StartY = StartYLocation + Settings.Coping_Offset_4_Sides
                                                    sGBBom.EndY = sGBBom.StartY + sGBBom.Length
                                            End Select
                                            ' The first piece touches the sash at its start and
                                            ' ends free at a notch, so its ends are straight and
                                            ' then fish.
                                            sGBBom.EndWorkType.StartW = "straight"
                                            sGBBom.EndWorkType.EndW = "fish"
                                            sGBBom.GrilleBar.StartTouch = True
                                            sGBBom.GrilleBar.EndTouch = False

                                            sGBBom.BarCutAngle(1) = tempArrNotchSet.Item(i + 1).CutAngle
                                            If GBBom.GrilleBar.GrilleBarSegments.Count > 0 Then
                                                If GBBom.GrilleBar.GrilleBarSegments(0).SegmentType = SegmentTypes.Radius Then
                                                    sGBBom.EndWorkType.StartW = sGBBom.EndWorkType.StartW & "-radius"
                                                End If
                                            End If
                                            ' The end takes a -radius suffix when the bar at the
                                            ' notch it ends on has a positive Radius.
                                            If tempArrNotchSet.Item(i + 1).GrilleBar.Radius > 0 Then
                                                sGBBom.EndWorkType.EndW = sGBBom.EndWorkType.EndW & "-radius"
                                            End If
                                        Catch
                                            'do nothing
                                        End Try
                                    ' The last piece runs from just past the last notch to the
                                    ' bar's end. For example, GBBom.Length 30, a last notch Length
                                    ' of 20 and a stem thickness of 0.25 give a piece 30 - 20 -
                                    ' 0.25 = 9.75 long, starting 20.25 past the origin plus the
                                    ' coping offset.
                                    Case tempArrNotchSet.Count - 1
                                        ' The notch's wide check rail flag selects the wider stem
                                        ' allowance, which is used both for the length and for the
                                        ' start offset below.
                                        If tempArrNotchSet.Item(i).bariswidecheckrail Then
                                            sGBBom.Length = (GBBom.Length - tempArrNotchSet.Item(tempArrNotchSet.Count - 1).Length) - Settings.Stem_Thickness_X_Intersection_WideCR
                                        Else
                                            sGBBom.Length = (GBBom.Length - tempArrNotchSet.Item(tempArrNotchSet.Count - 1).Length) - Settings.Stem_Thickness_X_Intersection
                                        End If
                                        Dim StartXLocation As Single
                                        Dim StartYLocation As Single
                                        If Settings.Glass_Based = True Then
                                            StartXLocation = oGlass.StartX
                                            StartYLocation = oGlass.StartY
                                        Else
                                            StartXLocation = oGlass.DOStartX
                                            StartYLocation = oGlass.DOStartY
                                        End If
                                        Select Case GBBom.BarType
                                            Case GrilleBarTypes.Vertical_Cut_for_Location_of_Horizontal
                                                sGBBom.StartX = StartXLocation + Settings.Coping_Offset_4_Sides + tempArrNotchSet.Item(tempArrNotchSet.Count - 1).Length + If(tempArrNotchSet.Item(tempArrNotchSet.Count - 1).bariswidecheckrail, Settings.Stem_Thickness_X_Intersection_WideCR, Settings.Stem_Thickness_X_Intersection)
                                                sGBBom.EndX = sGBBom.StartX + sGBBom.Length
                                                sGBBom.StartY = GBBom.StartY
                                                sGBBom.EndY = GBBom.EndY
                                            Case GrilleBarTypes.Horizontal_Cut_for_Location_of_Vertical
                                                sGBBom.StartX = GBBom.StartX
                                                sGBBom.EndX = GBBom.EndX
                                                sGBBom.StartY = StartYLocation + Settings.Coping_Offset_4_Sides + tempArrNotchSet.Item(tempArrNotchSet.Count - 1).Length + If(tempArrNotchSet.Item(tempArrNotchSet.Count - 1).bariswidecheckrail, Settings.Stem_Thickness_X_Intersection_WideCR, Settings.Stem_Thickness_X_Intersection)
                                                sGBBom.EndY = sGBBom.StartY + sGBBom.Length
                                        End Select
                                        ' The last piece mirrors the first: it starts free at the
                                        ' notch and touches the sash at its end.
                                        sGBBom.EndWorkType.StartW = "fish"
                                        sGBBom.EndWorkType.EndW = "straight"
                                        sGBBom.GrilleBar.StartTouch = False
                                        sGBBom.GrilleBar.EndTouch = True
                                        sGBBom.BarCutAngle(0) = tempArrNotchSet.Item(tempArrNotchSet.Count - 1).CutAngle
                                        If tempArrNotchSet.Item(tempArrNotchSet.Count - 1).GrilleBar.Radius > 0 Then
                                            sGBBom.EndWorkType.StartW = sGBBom.EndWorkType.StartW & "-radius"
                                        End If
                                        ' The end suffix follows the same segment rule used for
                                        ' the parent bar's end above.
                                        If GBBom.GrilleBar.GrilleBarSegments.Count = 4 Then
                                            If GBBom.GrilleBar.GrilleBarSegments(2).SegmentType = SegmentTypes.Radius Then
                                                sGBBom.EndWorkType.EndW = sGBBom.EndWorkType.EndW & "-radius"
                                            End If
                                        Else
                                            For j As Integer = 0 To GBBom.GrilleBar.GrilleBarSegments.Count - 1
                                                If GBBom.GrilleBar.GrilleBarSegments(j).SegmentType = SegmentTypes.Radius Then
                                                    sGBBom.EndWorkType.EndW = sGBBom.EndWorkType.EndW & "-radius"
                                                End If
                                            Next
                                        End If

                                    ' A middle piece spans between notch i and notch i+1. For
                                    ' example, notch Lengths of 10 and 20 with a stem thickness of
                                    ' 0.25 give a piece 20 - 10 - 0.25 = 9.75 long, starting 10.25
                                    ' past the origin plus the coping offset.
                                    Case Else
                                        If tempArrNotchSet.Item(i).BarIsWideCheckrail Then
                                            sGBBom.Length = (tempArrNotchSet.Item(i + 1).Length - tempArrNotchSet.Item(i).Length) - Settings.Stem_Thickness_X_Intersection_WideCR
                                        Else
                                            sGBBom.Length = (tempArrNotchSet.Item(i + 1).Length - tempArrNotchSet.Item(i).Length) - Settings.Stem_Thickness_X_Intersection
                                        End If
                                        Dim StartXLocation As Single
                                        Dim StartYLocation As Single
                                        If Settings.Glass_Based = True Then
                                            StartXLocation = oGlass.StartX
                                            StartYLocation = oGlass.StartY
                                        Else
                                            StartXLocation = oGlass.DOStartX
                                            StartYLocation = oGlass.DOStartY
                                        End If
                                        Select Case GBBom.BarType
                                            Case GrilleBarTypes.Vertical_Cut_for_Location_of_Horizontal
                                                sGBBom.StartX = tempArrNotchSet.Item(i).Length + If(tempArrNotchSet.Item(i).BarIsWideCheckrail, Settings.Stem_Thickness_X_Intersection_WideCR, Settings.Stem_Thickness_X_Intersection) + StartXLocation + Settings.Coping_Offset_4_Sides
                                                sGBBom.EndX = sGBBom.StartX + sGBBom.Length
                                                sGBBom.StartY = GBBom.StartY
                                                sGBBom.EndY = GBBom.EndY
                                            Case GrilleBarTypes.Horizontal_Cut_for_Location_of_Vertical
                                                sGBBom.StartX = GBBom.StartX
                                                sGBBom.EndX = GBBom.EndX
                                                If tempArrNotchSet.Item(i).bariswidecheckrail Then
                                                    sGBBom.StartY = tempArrNotchSet.Item(i).Length + Settings.Stem_Thickness_X_Intersection_WideCR + StartYLocation + Settings.Coping_Offset_4_Sides
                                                Else
                                                    sGBBom.StartY = tempArrNotchSet.Item(i).Length + Settings.Stem_Thickness_X_Intersection + StartYLocation + Settings.Coping_Offset_4_Sides
                                                End If

                                                sGBBom.EndY = sGBBom.StartY + sGBBom.Length

                                        End Select
                                        ' Both ends of a middle piece are free, so both are fish,
                                        ' and both cut angles come from the two bounding notches.
                                        sGBBom.EndWorkType.StartW = "fish"
                                        sGBBom.EndWorkType.EndW = "fish"
                                        sGBBom.GrilleBar.StartTouch = False
                                        sGBBom.GrilleBar.EndTouch = False
                                        sGBBom.BarCutAngle(0) = tempArrNotchSet.Item(i).CutAngle
                                        sGBBom.BarCutAngle(1) = tempArrNotchSet.Item(i + 1).CutAngle


                                        ' Each end gets a -radius suffix from the Radius of the
                                        ' bar at its own notch.
                                        If tempArrNotchSet.Item(i).GrilleBar.Radius > 0 Then
                                            sGBBom.EndWorkType.StartW = sGBBom.EndWorkType.StartW & "-radius"
                                        End If
                                        If tempArrNotchSet.Item(i + 1).GrilleBar.Radius > 0 Then
                                            sGBBom.EndWorkType.EndW = sGBBom.EndWorkType.EndW & "-radius"
                                        End If
                                End Select
                                ' The touch flags pick the cope angle for each end: a
                                ' sash-touching end uses CopingAngleSash and a free end uses
                                ' CopingAngleBar.
                                If sGBBom.GrilleBar.StartTouch Then
                                    sGBBom.StartCopeAngle = Settings.CopingAngleSash
                                Else
                                    sGBBom.StartCopeAngle = Settings.CopingAngleBar
                                End If

                                If sGBBom.GrilleBar.EndTouch Then
                                    sGBBom.EndCopeAngle = Settings.CopingAngleSash
                                Else
                                    sGBBom.EndCopeAngle = Settings.CopingAngleBar
                                End If

                                ' Pieces with zero or negative length, such as those from notches
                                ' out of Length order, are left out of the list.
                                If sGBBom.Length > 0 Then
                                    GBArrList.Add(sGBBom)
                                End If
                            Next  'For i = 0 To tempArrNotchSet.Count - 1
                            ' sGBBom is the last piece built, so the parent is removed only when
                            ' full notches existed and that final piece has a positive length; the
                            ' earlier pieces' lengths play no part in this test.
                            If tempArrNotchSet.Count > 0 AndAlso sGBBom.Length > 0 Then
                                GBArrList.Remove(GBBom)
                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' The list is copied into an array for CombineLikeBars; with an empty list the array has
        ' no elements and both copy loops are skipped.
        Dim NewGBBomList(GBArrList.Count - 1) As GrilleBarBom
        For i As Integer = 0 To UBound(NewGBBomList)
            NewGBBomList(i) = GBArrList.Item(i)
        Next
        ' Only the array is handed to CombineLikeBars; GBArrList is not passed.
        CombineLikeBars(ow, NewGBBomList)
        ' GBArrList is refilled from NewGBBomList as it stands after CombineLikeBars, so the
        ' caller's list object is updated in place and also returned.
        GBArrList.Clear()
        For i As Integer = 0 To UBound(NewGBBomList)
            GBArrList.Add(NewGBBomList(i))
        Next

        Return GBArrList
    End Function

#End Region


End Class
