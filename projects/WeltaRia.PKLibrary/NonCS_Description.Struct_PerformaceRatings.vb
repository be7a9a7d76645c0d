' Collects window ratings and description data into text. Ratings are merged field by field and
' written as strings onto an AVSACommon. Description groups are keyed, optionally merged and
' rendered into an indented multi-line description. Questions, grille questions and dimensions are
' flattened into keyed name/answer items. In the collection, AddDescriptionGroup stamps each
' group's sort order, unit index key, UniqueUnitIndex and UniqueID before storing it, and
' UpdateDescription later rebuilds mDescription from the stored groups tier by tier through the
' recursive BuildDescription. Parent and child groups are linked by comparing
' AssociatedDescGroup.UniqueID with the parent's UniqueID, and mIndent, mDescLength, mSortOrder
' and mGroupCommonDesc are shared settings that these methods read.
Imports WeltaRia.DAL
Imports WeltaRia.WindowCLASS
Imports WeltaRia.PKLibrary.NonCS_Description
''' <summary>
''' NonCS_Description
''' </summary>

Partial Public Class NonCS_Description
    Inherits VSAPKLibrary


#Region "Classes"

    ''' <summary>
    ''' Holds one set of ratings. Single.MaxValue marks an unset U, VLT or SHG value and
    ''' Single.MinValue marks an unset DP value, and ApplyToCommon tests for exactly these
    ''' sentinels.
    ''' </summary>
    Protected Class Struct_PerformaceRatings
        ''' <summary>
        ''' Pos or Single
        ''' </summary>
        Public UValue As Single = [Single].MaxValue
        ''' <summary>
        ''' Neg or Double
        ''' </summary>
        Public UValue2 As Single = [Single].MaxValue
        ''' <summary>
        ''' The VLT and SHG pairs follow the same MaxValue sentinel rule as the U values, and each
        ''' value goes to its own AVSACommon field.
        ''' </summary>
        Public VLT As Single = [Single].MaxValue
        Public VLT2 As Single = [Single].MaxValue
        Public SHG As Single = [Single].MaxValue
        Public SHG2 As Single = [Single].MaxValue
        ''' <summary>
        ''' The DP values use the opposite sentinel because GetOverallRatings merges them with
        ''' Math.Min rather than Math.Max.
        ''' </summary>
        Public DPPos As Single = [Single].MinValue
        Public DPNeg As Single = [Single].MinValue
        ''' <summary>
        ''' Returns the highest of U values, VLT, SHG. Returns the lowest DP +/-
        ''' </summary>
        ''' <param name="pr">Struct_PerformaceRatings object</param>
        ''' <returns>Struct_PerformaceRatings object</returns>
        Public Function GetOverallRatings(ByVal pr As Struct_PerformaceRatings) As Struct_PerformaceRatings
            ' Returns a new object and changes neither input. Example: UValue 0.30 and 0.28 give
            ' 0.30, and DPPos 50 and 40 give 40. An unset field on either side wins the merge:
            ' Max(Single.MaxValue, 0.30) stays MaxValue and Min(Single.MinValue, 40) stays
            ' MinValue, so the merged field reads as unset.
            Dim p As New Struct_PerformaceRatings
            p.UValue = Math.Max(Me.UValue, pr.UValue)
            p.UValue2 = Math.Max(Me.UValue2, pr.UValue2)
            p.VLT = Math.Max(Me.VLT, pr.VLT)
            p.VLT2 = Math.Max(Me.VLT2, pr.VLT2)
            p.SHG = Math.Max(Me.SHG, pr.SHG)
            p.SHG2 = Math.Max(Me.SHG2, pr.SHG2)
            ' The lower DP value is kept, the opposite of the fields above.
            p.DPPos = Math.Min(Me.DPPos, pr.DPPos)
            p.DPNeg = Math.Min(Me.DPNeg, pr.DPNeg)

            Return p
        End Function
        ''' <summary>
        ''' Overwrites every rating field on common, writing an empty string where the field still
        ''' holds its sentinel. Values are formatted with the current culture's default Single
        ''' format.
        ''' </summary>
        Public Sub ApplyToCommon(ByVal common As AVSACommon)
            If Me.UValue <> [Single].MaxValue Then
                common.UValue = Me.UValue.ToString
            Else
                common.UValue = ""
            End If
            If Me.UValue2 <> [Single].MaxValue Then
                common.UValue2 = Me.UValue2.ToString
            Else
                common.UValue2 = ""
            End If
            If Me.VLT <> [Single].MaxValue Then
                common.VisibleLightTransmittance = Me.VLT.ToString
            Else
                common.VisibleLightTransmittance = ""
            End If
            If Me.VLT2 <> [Single].MaxValue Then
                common.VisibleLightTransmittance2 = Me.VLT2.ToString
            Else
                common.VisibleLightTransmittance2 = ""
            End If
            If Me.SHG <> [Single].MaxValue Then
                common.SolarHeatGain = Me.SHG.ToString
            Else
                common.SolarHeatGain = ""
            End If
            If Me.SHG2 <> [Single].MaxValue Then
                common.SolarHeatGain2 = Me.SHG2.ToString
            Else
                common.SolarHeatGain2 = ""
            End If
            ' Produces "pos / -neg". For example, DPPos 50 and DPNeg 40 give "50 / -40", and DPPos
            ' 50 alone gives "50". When DPPos is unset, DPRating is empty even if DPNeg is set.
            If Me.DPPos <> [Single].MinValue Then
                common.DPRating = Me.DPPos.ToString
                If Me.DPNeg <> [Single].MinValue Then
                    common.DPRating += " / -" & Me.DPNeg.ToString
                End If
            Else
                common.DPRating = ""
            End If
        End Sub
    End Class

    Partial Public Class DescriptionGroupList
        Inherits CollectionBase

#Region "Members"

#End Region


        ''' <summary>
        ''' Rebuilds mDescription in one of three layouts. Ungrouped ascending renders parentless
        ''' tier-1 groups, each with its heading, sub-descriptions and child tiers. Ungrouped
        ''' descending renders every tier-1 group, shows a heading only when the unit changes and
        ''' skips sub-descriptions. Grouped mode renders tier after tier, indenting by tier and
        ''' skipping sub-descriptions and child tiers, because each tier gets its own pass. Any
        ''' other mSortOrder value in ungrouped mode leaves mDescription empty.
        ''' </summary>
        Private Sub UpdateDescription()
            ' tcnt tells BuildDescription whether to print the unit heading. The descending branch
            ' recomputes it for every group after the first.
            Dim tcnt As Boolean = True
            Dim ReturnedDescGroups As Generic.List(Of DescriptionGroup)
            Dim j, cnt2 As Integer

            ' A new builder is created first, so an empty list also clears any earlier text.
            mDescription = New System.Text.StringBuilder

            If Not ValidList() Then
                Exit Sub
            End If

            If Not mGroupCommonDesc Then

                Select Case mSortOrder
                    Case SortelvoTecum.Ascending
                        ' Only groups without a parent are taken. Sort uses the default comparer
                        ' of DescriptionGroup.
                        ReturnedDescGroups = GetNonAssociatedDescGroupByTeir(1)
                        If ReturnedDescGroups IsNot Nothing AndAlso ReturnedDescGroups.Count > 0 Then
                            ReturnedDescGroups.Sort()
                            For j = 0 To ReturnedDescGroups.Count - 1
                                ' Groups are separated by a line break, with none before the
                                ' first.
                                If j > 0 Then
                                    mDescription.Append(vbNewLine)
                                End If
                                mDescription.Append(BuildDescription(ReturnedDescGroups(j), True, 0))
                            Next
                        End If

                    Case SortelvoTecum.Descending
                        ' Unlike the ascending branch, this takes every tier-1 group, with or
                        ' without a parent.
                        ReturnedDescGroups = GetDescGroupByTeir(1)
                        If ReturnedDescGroups IsNot Nothing AndAlso ReturnedDescGroups.Count > 0 Then
                            ReturnedDescGroups.Sort()
                            For j = 0 To ReturnedDescGroups.Count - 1
                                If j > 0 Then
                                    ' Consecutive groups with the same UnitType and UnitIndex
                                    ' share one heading. The later group gets no heading and no
                                    ' extra line break, and begins on the next line through
                                    ' BuildDescription's own psNewLine.
                                    If ReturnedDescGroups(j).UnitType = ReturnedDescGroups(j - 1).UnitType AndAlso _
                                     ReturnedDescGroups(j).UnitIndex = ReturnedDescGroups(j - 1).UnitIndex Then
                                        tcnt = False
                                    Else
                                        mDescription.Append(vbNewLine)
                                        tcnt = True
                                    End If
                                End If
                                mDescription.Append(BuildDescription(ReturnedDescGroups(j), tcnt, 0, True))
                            Next
                        End If

                End Select

            ElseIf mGroupCommonDesc = True Then

                ' Tiers are read in unbroken order from 1. The loop ends at the first tier with no
                ' groups, so if tier 2 is empty, groups on tier 3 and above are not rendered.
                cnt2 = 1
                ReturnedDescGroups = GetDescGroupByTeir(cnt2)

                ' GetDescGroupByTeir returns an empty list rather than Nothing, so in practice the
                ' Count test is what ends the loop.
                Do Until ReturnedDescGroups Is Nothing OrElse ReturnedDescGroups.Count <= 0

                    ReturnedDescGroups.Sort()

                    For j = 0 To ReturnedDescGroups.Count - 1
                        ' Only the very first group of the whole output has no leading line break.
                        If j = 0 AndAlso cnt2 = 1 Then
                            ' Indent is Teir - 1, so tier 1 sits at indent 0 and tier 3 at indent
                            ' 2.
                            mDescription.Append(BuildDescription(ReturnedDescGroups(j), True, ReturnedDescGroups(j).Teir - 1, True, True))

                        ElseIf j = 0 Then
                            mDescription.Append(vbNewLine)
                            mDescription.Append(BuildDescription(ReturnedDescGroups(j), True, ReturnedDescGroups(j).Teir - 1, True, True))
                        ElseIf ReturnedDescGroups(j).UnitType = ReturnedDescGroups(j - 1).UnitType AndAlso _
                            ReturnedDescGroups(j).UnitIndex = ReturnedDescGroups(j - 1).UnitIndex Then
                            ' Same unit as the previous group, so the heading is suppressed and
                            ' the text continues under that heading.
                            mDescription.Append(BuildDescription(ReturnedDescGroups(j), False, ReturnedDescGroups(j).Teir - 1, True, True))
                        Else
                            mDescription.Append(vbNewLine)
                            mDescription.Append(BuildDescription(ReturnedDescGroups(j), True, ReturnedDescGroups(j).Teir - 1, True, True))
                        End If
                    Next

                    cnt2 = cnt2 + 1
                    ReturnedDescGroups = GetDescGroupByTeir(cnt2)
                Loop

            End If
        End Sub

        ''' <summary>
        ''' Renders one group. It writes an optional unit heading at the current indent, then the
        ''' header name one level deeper, then the wrapped description one more level deeper. Unless
        ''' skipped, it adds same-tier sub-descriptions and recurses into child-tier groups. Example
        ''' with mIndent of two spaces and Indent 1: psSpaces is 2 spaces, psNewLine is a line break
        ''' plus 4 spaces, and psIndent is a line break plus 6 spaces.
        ''' </summary>
        Private Function BuildDescription(ByVal DescGroup As DescriptionGroup, ByVal DisplaySubUnitType As Boolean, ByVal Indent As Integer, Optional ByVal SkipSubDesc As Boolean = False, _
                                          Optional ByVal SkipSubUnitDesc As Boolean = False) As String
            Dim poDescString As New System.Text.StringBuilder
            Dim psNewLine As String
            Dim psIndent As String
            Dim psSpaces As String
            Dim ReturnedDescGroups As Generic.List(Of DescriptionGroup)
            Dim i As Integer

            psNewLine = ""
            psIndent = ""
            psSpaces = ""

            ' With a negative Indent all three strings stay empty, so the heading, header and
            ' description run together with no line breaks.
            If Indent >= 0 Then
                Dim sBuild As New System.Text.StringBuilder
                sBuild.Append("")
                For i = 1 To Indent
                    sBuild.Append(mIndent)
                Next
                psSpaces = sBuild.ToString
                psNewLine = vbNewLine & sBuild.ToString & mIndent
                psIndent = psNewLine & mIndent
            End If

            ' The heading reads UnitType followed by " #" and the UniqueUnitIndex, for example "X
            ' #2".
            If DisplaySubUnitType Then
                poDescString.Append(psSpaces)
                poDescString.Append(DescGroup.UnitType)
                poDescString.Append(" #")
                poDescString.Append(DescGroup.UniqueUnitIndex)
            End If

            ' The header starts on its own line even when the heading is omitted.
            poDescString.Append(psNewLine)
            poDescString.Append(DescGroup.HeaderName)
            poDescString.Append(psIndent)
            ' Any wrapped continuation lines of the description start at psIndent, level with the
            ' first description line.
            poDescString.Append(ApplyDescriptionLength(DescGroup, psIndent))

            ' Sub-descriptions are rendered at the same depth as this group's header, each with
            ' its own header and wrapped text.
            If Not SkipSubDesc Then
                ReturnedDescGroups = GetSubDesc(DescGroup)
                If ReturnedDescGroups IsNot Nothing AndAlso ReturnedDescGroups.Count > 0 Then
                    ReturnedDescGroups.Sort()
                    For i = 0 To ReturnedDescGroups.Count - 1
                        poDescString.Append(psNewLine)
                        poDescString.Append(ReturnedDescGroups(i).HeaderName)
                        poDescString.Append(psIndent)
                        poDescString.Append(ApplyDescriptionLength(ReturnedDescGroups(i), psIndent))
                    Next
                End If
            End If

            ' Child groups are those on the next tier whose parent UniqueID is this group's. They
            ' are rendered recursively with the default skip flags, so grandchildren and their
            ' sub-descriptions are included as well.
            If Not SkipSubUnitDesc Then
                Dim tempindent As Integer
                Dim tCnt As Boolean = True
                ReturnedDescGroups = GetSubUnitDesc(DescGroup.Teir + 1, DescGroup)
                If ReturnedDescGroups IsNot Nothing AndAlso ReturnedDescGroups.Count > 0 Then
                    ReturnedDescGroups.Sort()
                    tCnt = True
                    For i = 0 To ReturnedDescGroups.Count - 1
                        ' A child of the parent's own UnitType, unless that type is
                        ' "StileRailContainer", stays at the parent's indent with no heading. A
                        ' child continuing the previous child's unit goes one level deeper without
                        ' a heading. Any other child starts a new heading one level deeper.
                        If ReturnedDescGroups(i).UnitType = DescGroup.UnitType AndAlso ReturnedDescGroups(i).UnitType <> "StileRailContainer" Then
                            tempindent = Indent
                            tCnt = False
                        ElseIf i > 0 AndAlso ReturnedDescGroups(i).UnitType = ReturnedDescGroups(i - 1).UnitType AndAlso _
                        ReturnedDescGroups(i).UnitIndex = ReturnedDescGroups(i - 1).UnitIndex Then
                            tempindent = Indent + 1
                            tCnt = False
                        Else
                            tempindent = Indent + 1
                            tCnt = True
                            ' This break is needed because a headed group begins with indent
                            ' spaces, not a line break. Unheaded groups start with psNewLine
                            ' themselves.
                            poDescString.Append(vbNewLine)
                        End If
                        poDescString.Append(BuildDescription(ReturnedDescGroups(i), tCnt, tempindent))
                    Next
                End If
            End If

            Return poDescString.ToString
        End Function

        ''' <summary>
        ''' Finds groups attached to ParentDescGroup that share its tier, UnitType and UnitIndex but
        ''' have a different UniqueID. Returns an empty list, never Nothing.
        ''' </summary>
        Private Function GetSubDesc(ByVal ParentDescGroup As DescriptionGroup) As Generic.List(Of DescriptionGroup)
            Dim DescGroup As New Generic.List(Of DescriptionGroup)
            Dim i As Integer
            If List IsNot Nothing AndAlso List.Count > 0 Then
                For i = 0 To List.Count - 1
                    If Me.Item(i).Teir = ParentDescGroup.Teir AndAlso Me.Item(i).UniqueID <> ParentDescGroup.UniqueID AndAlso _
                        Me.Item(i).UnitType = ParentDescGroup.UnitType AndAlso Me.Item(i).UnitIndex = ParentDescGroup.UnitIndex AndAlso _
                         Me.Item(i).AssociatedDescGroup IsNot Nothing AndAlso Me.Item(i).AssociatedDescGroup.UniqueID = ParentDescGroup.UniqueID Then
                        DescGroup.Add(Me.Item(i))
                    End If
                Next
            End If
            Return DescGroup
        End Function

        ''' <summary>
        ''' Matches only on tier and parent UniqueID, so unlike GetSubDesc the children may have any
        ''' unit type or index. Returns an empty list when nothing matches.
        ''' </summary>
        Private Function GetSubUnitDesc(ByVal Teir As Integer, ByVal ParentDescGroup As DescriptionGroup) As Generic.List(Of DescriptionGroup)
            Dim DescGroup As New Generic.List(Of DescriptionGroup)
            Dim i As Integer
            If List IsNot Nothing AndAlso List.Count > 0 Then
                For i = 0 To List.Count - 1
                    If Me.Item(i).Teir = Teir AndAlso Me.Item(i).AssociatedDescGroup IsNot Nothing AndAlso Me.Item(i).AssociatedDescGroup.UniqueID = ParentDescGroup.UniqueID Then
                        DescGroup.Add(Me.Item(i))
                    End If
                Next
            End If
            Return DescGroup
        End Function

        ''' <summary>
        ''' Without ParentDescGroup, returns every group on the tier in list order. With one,
        ''' returns groups on the tier that share its UnitType and UnitIndex, excluding itself.
        ''' Returns an empty list, not Nothing, when the collection is empty.
        ''' </summary>
        Private Function GetDescGroupByTeir(ByVal Teir As Integer, Optional ByVal ParentDescGroup As DescriptionGroup = Nothing) As Generic.List(Of DescriptionGroup)
            Dim DescGroup As New Generic.List(Of DescriptionGroup)
            Dim tCnt As Boolean
            Dim i As Integer
            tCnt = False
            If List IsNot Nothing AndAlso List.Count > 0 Then
                If ParentDescGroup IsNot Nothing Then tCnt = True
                For i = 0 To List.Count - 1
                    If Me.Item(i).Teir = Teir Then
                        If Not tCnt Then
                            DescGroup.Add(Me.Item(i))
                            Continue For
                        ElseIf tCnt Then
                        Else
                            Continue For
                        End If
                        ' Reached only when ParentDescGroup was passed, because the ElseIf branch
                        ' above has no body and falls through to this test.
                        If Me.Item(i).UniqueID <> ParentDescGroup.UniqueID AndAlso Me.Item(i).UnitType = ParentDescGroup.UnitType AndAlso _
                            Me.Item(i).UnitIndex = ParentDescGroup.UnitIndex Then
                            DescGroup.Add(Me.Item(i))
                        End If
                    End If
                Next
            End If
            Return DescGroup
        End Function

        ''' <summary>
        ''' Collects every group, on any tier, whose parent UniqueID equals DescGroup's. A Nothing
        ''' argument gives an empty list.
        ''' </summary>
        Private Function GetAssociatedDescGroups(ByVal DescGroup As DescriptionGroup) As Generic.List(Of DescriptionGroup)
            Dim retDescGroup As New Generic.List(Of DescriptionGroup)
            Dim i As Integer
            If List IsNot Nothing AndAlso List.Count > 0 AndAlso DescGroup IsNot Nothing Then
                For i = 0 To List.Count - 1
                    If Me.Item(i).AssociatedDescGroup IsNot Nothing AndAlso Me.Item(i).AssociatedDescGroup.UniqueID = DescGroup.UniqueID Then
                        retDescGroup.Add(Me.Item(i))
                    End If
                Next
            End If
            Return retDescGroup
        End Function

        ''' <summary>
        ''' Returns the parentless groups on one tier. Unlike the other finders, it returns Nothing
        ''' for an empty collection, which UpdateDescription tests for.
        ''' </summary>
        Private Function GetNonAssociatedDescGroupByTeir(ByVal Teir As Integer) As Generic.List(Of DescriptionGroup)
            Dim DescGroup As New Generic.List(Of DescriptionGroup)
            Dim i As Integer

            If Not ValidList() Then
                Return Nothing
            End If

            For i = 0 To List.Count - 1
                If Me.Item(i).Teir = Teir AndAlso Me.Item(i).AssociatedDescGroup Is Nothing Then
                    DescGroup.Add(Me.Item(i))
                End If
            Next

            Return DescGroup
        End Function

        ''' <summary>
        ''' Collects the parentless groups on every tier, or an empty list.
        ''' </summary>
        Private Function GetNonAssociatedDescGroups() As Generic.List(Of DescriptionGroup)
            Dim DescGroup As New Generic.List(Of DescriptionGroup)
            Dim i As Integer
            If List IsNot Nothing AndAlso List.Count > 0 Then

                For i = 0 To List.Count - 1
                    If Me.Item(i).AssociatedDescGroup Is Nothing Then
                        DescGroup.Add(Me.Item(i))
                    End If
                Next
            End If
            Return DescGroup
        End Function

        ''' <summary>
        ''' True only when the inner list exists and holds at least one item.
        ''' </summary>
        Private Function ValidList() As Boolean
            If List IsNot Nothing AndAlso List.Count > 0 Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Sets mIndent to value spaces, so 3 gives three spaces. Zero or a negative value gives an
        ''' empty string, which puts every level at the left margin. The new width only shows once
        ''' UpdateDescription runs again.
        ''' </summary>
        Private Sub ApplyIndentLength(ByVal value As Integer)
            Dim pbs As New System.Text.StringBuilder
            pbs.Append("")
            If Not IsNothing(value) AndAlso value > 0 Then
                For j As Integer = 1 To value
                    pbs.Append(" ")
                Next
            End If
            mIndent = pbs.ToString
        End Sub

        ''' <summary>
        ''' Wraps a long description at its OptionDelimiter. Example: mDescLength 10, delimiter ",",
        ''' description "aaaa,bbbb,cccc" (14 characters, ratio 1.4). After aaaa the counter is 4.
        ''' bbbb brings it to 8, so "," and bbbb are appended. cccc brings it to 12, which is over
        ''' 10, so LineIndent replaces the delimiter and the counter restarts at 4. The result is
        ''' "aaaa,bbbb" + LineIndent + "cccc". Delimiters are not counted toward the length.
        ''' </summary>
        Private Function ApplyDescriptionLength(ByVal Desc As DescriptionGroup, ByVal LineIndent As String) As String
            Dim psChar As String
            Dim sTemp() As String
            Dim poSB As New System.Text.StringBuilder
            Dim pnLineCounter As Integer = 0

            ' Allows 15% overflow before wrapping. With mDescLength 20, a 23-character description
            ' (ratio 1.15) stays on one line and a 24-character one (ratio 1.2) is wrapped. A long
            ' description without the delimiter is never split.
            If (Desc.Description.Length / mDescLength) > 1.15 Then
                psChar = Desc.OptionDelimiter
                If Desc.Description.IndexOf(psChar) >= 0 Then
                    sTemp = Split(Desc.Description, psChar)
                    For j As Integer = 0 To UBound(sTemp)
                        pnLineCounter += sTemp(j).Length
                        ' The Length test keeps the first part from starting with a break. A
                        ' single part longer than mDescLength stays whole on its own line.
                        If pnLineCounter > mDescLength AndAlso poSB.Length > 0 Then
                            ' The counter restarts at this part's length because the part opens
                            ' the new line.
                            pnLineCounter = sTemp(j).Length
                            poSB.Append(LineIndent)
                        ElseIf poSB.Length > 0 Then
                            poSB.Append(psChar)
                        End If
                        poSB.Append(sTemp(j))
                    Next
                Else
                    poSB.Append(Desc.Description)
                End If
            Else
                poSB.Append(Desc.Description)
            End If

            Return poSB.ToString
        End Function

        ''' <summary>
        ''' Ignores Nothing and groups with an empty Description. In ungrouped mode every group is
        ''' stored with the next mCounter as its UniqueID. In grouped mode, a group whose UnitType
        ''' and Description match a stored group is not stored; instead its key is appended to the
        ''' stored group's UnitIndex. For example, keys "1-2" and then "1-3" leave one group with
        ''' UnitIndex "1-2, 1-3".
        ''' </summary>
        Private Sub AddDescriptionGroup(ByVal DescGroup As DescriptionGroup)

            If DescGroup IsNot Nothing AndAlso DescGroup.Description.Length > 0 Then

                ' OrginalUnitIndex keeps the caller's index because grouped mode rewrites
                ' UnitIndex. BuildUnitIndexKey reads OrginalUnitIndex up the parent chain, so keys
                ' stay based on the original indexes after merging.
                DescGroup.OrginalUnitIndex = DescGroup.UnitIndex
                DescGroup.SortOrder = mSortOrder
                DescGroup.GroupCommonDescriptions = mGroupCommonDesc

                ' SetUnitIndexKey must run before the merge below, which reads UnitIndexKey.
                ' SetUniqueUnitIndex counts only groups already stored, so this group gets the
                ' next free number.
                SetUnitIndexKey(DescGroup)
                SetUniqueUnitIndex(DescGroup)

                If Not mGroupCommonDesc Then
                    DescGroup.UniqueID = mCounter
                    mCounter = mCounter + 1

                    List.Add(DescGroup)
                Else
                    ' The match ignores parent and tier, so groups of the same type and
                    ' description under different parents merge into one entry.
                    Dim newDescGroup As DescriptionGroup = FindMatchingDescriptionGroupNew(DescGroup)
                    If newDescGroup IsNot Nothing Then
                        ' The incoming group gets no UniqueID and stays out of the list, so only
                        ' the existing group is rendered.
                        newDescGroup.UnitIndex = newDescGroup.UnitIndex & ", " & DescGroup.UnitIndexKey
                    Else
                        DescGroup.UniqueID = mCounter
                        DescGroup.UnitIndex = DescGroup.UnitIndexKey
                        mCounter = mCounter + 1

                        List.Add(DescGroup)
                    End If
                End If
            End If
            Exit Sub
        End Sub

        ''' <summary>
        ''' For a group with a parent, also requires the same parent UniqueID. A parentless group
        ''' matches any stored group with the same UnitType and Description. The first match in list
        ''' order wins, and Nothing is returned when there is none.
        ''' </summary>
        Private Function FindMatchingDescriptionGroup(ByVal DescGroup As DescriptionGroup) As DescriptionGroup
            Dim newDescGroup As DescriptionGroup
            newDescGroup = Nothing
            If List IsNot Nothing AndAlso List.Count > 0 Then
                For Each dg As DescriptionGroup In Me
                    If DescGroup.AssociatedDescGroup IsNot Nothing Then
                        If dg.AssociatedDescGroup IsNot Nothing Then
                            If dg.AssociatedDescGroup.UniqueID = DescGroup.AssociatedDescGroup.UniqueID AndAlso _
                              dg.UnitType = DescGroup.UnitType AndAlso _
                              dg.Description = DescGroup.Description Then
                                newDescGroup = dg
                                Exit For
                            End If
                        End If
                    Else
                        If dg.UnitType = DescGroup.UnitType AndAlso _
                             dg.Description = DescGroup.Description Then
                            newDescGroup = dg
                            Exit For
                        End If
                    End If
                Next
            End If

            Return newDescGroup

        End Function

        ''' <summary>
        ''' Returns the first stored group with the same UnitType and Description, whatever its
        ''' parent or tier, or Nothing.
        ''' </summary>
        Private Function FindMatchingDescriptionGroupNew(ByVal DescGroup As DescriptionGroup) As DescriptionGroup
            Dim newDescGroup As DescriptionGroup
            Dim sGroupUnitIndex As String
            newDescGroup = Nothing
            sGroupUnitIndex = GetGroupedUnitIndex(DescGroup)
            If List IsNot Nothing AndAlso List.Count > 0 Then
                For Each dg As DescriptionGroup In Me
                    If dg.UnitType = DescGroup.UnitType AndAlso _
                         dg.Description = DescGroup.Description Then
                        newDescGroup = dg
                        Exit For
                    End If
                Next
            End If

            Return newDescGroup

        End Function

        ''' <summary>
        ''' Copies mSortOrder onto every stored group, so they carry the same SortOrder that
        ''' AddDescriptionGroup stamps on new ones.
        ''' </summary>
        Private Sub SetSortOrder()
            Dim i As Integer
            If Not ValidList() Then
                Exit Sub
            End If

            For i = 0 To List.Count - 1
                Me.Item(i).SortOrder = mSortOrder
            Next
        End Sub

        ''' <summary>
        ''' Appends "-index" for each ancestor whose UnitType differs from its child, then reverses
        ''' the string character by character. Example: UnitIndex "2" under a parent of another type
        ''' at "1" builds "2-1" and returns "1-2".
        ''' </summary>
        Private Function GetGroupedUnitIndex(ByVal descgroup As DescriptionGroup) As String
            Dim sBuild As New System.Text.StringBuilder
            If descgroup IsNot Nothing Then
                sBuild.Append(descgroup.UnitIndex)
                If descgroup.AssociatedDescGroup IsNot Nothing Then
                    sBuild.Append(BuildGroupedUnitIndexNew(descgroup.AssociatedDescGroup, descgroup))
                End If
            End If

            Return ReverseString(sBuild.ToString)
        End Function

        ''' <summary>
        ''' Reads the current UnitIndex, which grouped mode may have rewritten, whereas
        ''' BuildUnitIndexKey reads OrginalUnitIndex. Same-type ancestors add nothing but are still
        ''' walked through.
        ''' </summary>
        Private Function BuildGroupedUnitIndexNew(ByVal Descgroup As DescriptionGroup, ByVal PreviousDescGroup As DescriptionGroup) As String
            Dim sBuild As New System.Text.StringBuilder
            If Descgroup IsNot Nothing Then
                If Descgroup.UnitType <> PreviousDescGroup.UnitType Then
                    sBuild.Append("-")
                    sBuild.Append(Descgroup.UnitIndex)
                End If
                If Descgroup.AssociatedDescGroup IsNot Nothing Then
                    sBuild.Append(BuildGroupedUnitIndexNew(Descgroup.AssociatedDescGroup, Descgroup))
                End If
            End If

            Return sBuild.ToString
        End Function

        ''' <summary>
        ''' Unlike the variant above, adds every ancestor's index whatever its UnitType, so a chain
        ''' of indexes 3, 2 and 1 gives "-3-2-1".
        ''' </summary>
        Private Function BuildGroupedUnitIndex(ByVal Descgroup As DescriptionGroup) As String
            Dim sBuild As New System.Text.StringBuilder
            If Descgroup IsNot Nothing Then
                sBuild.Append("-")
                sBuild.Append(Descgroup.UnitIndex)
                If Descgroup.AssociatedDescGroup IsNot Nothing Then
                    sBuild.Append(BuildGroupedUnitIndex(Descgroup.AssociatedDescGroup))
                End If
            End If

            Return sBuild.ToString
        End Function

        ''' <summary>
        ''' Returns an empty string for Nothing or an empty value. Otherwise reverses characters, so
        ''' "1-2" becomes "2-1" and "12" becomes "21".
        ''' </summary>
        Public Function ReverseString(ByVal value As String) As String
            Dim sb As New System.Text.StringBuilder

            If value IsNot Nothing AndAlso value.Length > 0 Then
                Dim rev() As Char = value.ToCharArray()
                For i As Integer = rev.Length - 1 To 0 Step -1
                    sb.Append(rev(i))
                Next
            End If

            Return sb.ToString
        End Function

        Private Sub SetUnitIndexKey(ByVal DescGroup As DescriptionGroup)
            Dim sbUnitIndexBuilder As New System.Text.StringBuilder
            Dim sUnitKey As String

            ' Starts from OrginalUnitIndex, so AddDescriptionGroup has to set that first.
            sbUnitIndexBuilder.Append(DescGroup.OrginalUnitIndex)

            ' BuildUnitIndexKey walks up the parent chain. It adds "-" and a parent's original
            ' index only where the UnitType changes. The parts are then reversed so the
            ' outermost unit comes first: index 2 under a parent of another type with index 1
            ' builds "2-1" and yields "1-2".
            If DescGroup.AssociatedDescGroup IsNot Nothing Then
                sbUnitIndexBuilder.Append(BuildUnitIndexKey(DescGroup.AssociatedDescGroup, DescGroup))
            End If

            ' Reversing whole parts keeps multi-digit indexes intact: "12-3" becomes "3-12".
            Dim sParts() As String = sbUnitIndexBuilder.ToString.Split("-"c)
            Array.Reverse(sParts)
            sUnitKey = String.Join("-", sParts)

            DescGroup.UnitIndexKey = sUnitKey
        End Sub

        ''' <summary>
        ''' A same-type ancestor adds nothing, but the recursion continues past it, so a grandparent
        ''' of a different type above a same-type parent is still added.
        ''' </summary>
        Private Function BuildUnitIndexKey(ByVal DscGrp As DescriptionGroup, ByVal PrDscGrp As DescriptionGroup) As String
            Dim sBuild As New System.Text.StringBuilder
            If DscGrp.UnitType <> PrDscGrp.UnitType Then
                sBuild.Append("-")
                sBuild.Append(DscGrp.OrginalUnitIndex)
            End If

            If DscGrp.AssociatedDescGroup IsNot Nothing Then
                sBuild.Append(BuildUnitIndexKey(DscGrp.AssociatedDescGroup, DscGrp))
            End If

            Return sBuild.ToString()

        End Function

        ''' <summary>
        ''' Numbers groups from 1 within each set of tier, parent object and UnitType: it finds the
        ''' highest UniqueUnitIndex among stored peers and adds one, so peers numbered 1 and 3 give
        ''' 4. The parent is compared by reference with Is, and parentless groups of one type on one
        ''' tier share a single sequence.
        ''' </summary>
        Private Sub SetUniqueUnitIndex(ByVal DescGroup As DescriptionGroup)
            Dim DescGroupsUnitIndex As New Generic.List(Of DescriptionGroup)
            Dim iMaxIndex As Integer = 0

            Dim liDescGroup As DescriptionGroup

            If Count > 0 Then
                For Each dg As DescriptionGroup In Me
                    If dg.Teir = DescGroup.Teir AndAlso dg.AssociatedDescGroup Is DescGroup.AssociatedDescGroup AndAlso _
                    dg.UnitType = DescGroup.UnitType Then
                        DescGroupsUnitIndex.Add(dg)
                    End If
                Next
            End If

            If DescGroupsUnitIndex IsNot Nothing AndAlso DescGroupsUnitIndex.Count > 0 Then

                For Each liDescGroup In DescGroupsUnitIndex

                    If liDescGroup.UniqueUnitIndex > iMaxIndex Then
                        iMaxIndex = liDescGroup.UniqueUnitIndex
                    End If
                Next
            End If

            ' With no peers, iMaxIndex stays 0 and the group gets 1.
            DescGroup.UniqueUnitIndex = iMaxIndex + 1
            Exit Sub
        End Sub
    End Class

    Partial Public Class EDIItem

#Region "Members"
        Private _Key As String
#End Region

#Region "Public Properties"
        Public QuestionGroupName As String
        Public QuestionName As String
        Public AnswerValue As String
        Public KeyPrefix As String
        Public IsQuestionVisible As Boolean
        Public QuestionBackendName As String
        Public QuestionDisplayName As String
        Public AnswerDisplayName As String
        ''' <summary>
        ''' Joins prefix, group name and question name with no separator and adds UniqueID only when
        ''' it is positive. Prefix "P", group "G", question "Q" and UniqueID 2 give "PGQ2", and
        ''' UniqueID 0 gives "PGQ".
        ''' </summary>
        Public ReadOnly Property Key() As String
            Get
                If UniqueID > 0 Then
                    Key = KeyPrefix & QuestionGroupName & QuestionName & UniqueID
                Else
                    Key = KeyPrefix & QuestionGroupName & QuestionName
                End If
            End Get
        End Property
        ''' <summary>
        ''' Uses "||" as the separator, for example "G||Q".
        ''' </summary>
        Public Overridable ReadOnly Property QuestionLookupKey As String
            Get
                QuestionLookupKey = QuestionGroupName & "||" & QuestionName
            End Get
        End Property
        ''' <summary>
        ''' Extends QuestionLookupKey with the answer, for example "G||Q||A".
        ''' </summary>
        Public Overridable ReadOnly Property QuestionAnswerLookupKey As String
            Get
                QuestionAnswerLookupKey = QuestionGroupName & "||" & QuestionName & "||" & AnswerValue
            End Get
        End Property
        ''' <summary>
        ''' An empty or unset override falls back to QuestionName, because VB string equality treats
        ''' Nothing as "". "!" forces an empty name, and any other value replaces the name.
        ''' </summary>
        Public Overridable Property EDIQuestionName As String
            Get
                If _EDIQuestionName = "" Then
                    EDIQuestionName = QuestionName
                ElseIf _EDIQuestionName = "!" Then
                    EDIQuestionName = ""
                Else
                    EDIQuestionName = _EDIQuestionName
                End If
            End Get
            Set(ByVal value As String)
                _EDIQuestionName = value
            End Set
        End Property
        ''' <summary>
        ''' Uses the same override rule as EDIQuestionName, applied to AnswerValue.
        ''' </summary>
        Public Overridable Property EDIAnswerValue As String
            Get
                If _EDIAnswerValue = "" Then
                    EDIAnswerValue = AnswerValue
                ElseIf _EDIAnswerValue = "!" Then
                    EDIAnswerValue = ""
                Else
                    EDIAnswerValue = _EDIAnswerValue
                End If
            End Get
            Set(value As String)
                _EDIAnswerValue = value
            End Set
        End Property
        ''' <summary>
        ''' Follows IsQuestionVisible until the setter is used. After that, _EDIShowOverride is 1
        ''' and the stored value, including False, is returned from then on.
        ''' </summary>
        Public Overridable Property EDIShowItem As Boolean
            Get
                If _EDIShowOverride = 1 Then
                    EDIShowItem = _EDIShowItem
                Else
                    EDIShowItem = IsQuestionVisible
                End If
            End Get
            Set(value As Boolean)
                _EDIShowItem = value
                _EDIShowOverride = 1
            End Set
        End Property
#End Region

#Region "Constructors & Public Methods"
        ''' <summary>
        ''' Passes empty strings, not visible and no prefix to the six-argument constructor.
        ''' </summary>
        Public Sub New()
            Me.New("", "", "", "", False, "")
        End Sub
        ''' <summary>
        ''' Delegates with an empty prefix.
        ''' </summary>
        Public Sub New(ByVal Quest As Question, ByVal QGName As String)
            Me.New(Quest, QGName, "")
        End Sub
        ''' <summary>
        ''' Passes the group name, the backend name twice, the display name, the visibility and the
        ''' prefix to the six-argument constructor, then fills the answer by question type. List
        ''' answers copy the current answer's backend and display names, or stay as set when there
        ''' is no current answer. Float answers store "G9" invariant text but display with
        ''' current-culture defaults, so 1.5 is stored as "1.5" even where the display shows "1,5".
        ''' Types not listed keep the values set by the constructor call.
        ''' </summary>
        Public Sub New(ByVal Quest As Question, ByVal QGName As String, ByVal Prefix As String)
            Me.New(QGName, Quest.BackendName, Quest.BackendName, Quest.DisplayName, Quest.Visible, Prefix)
            Select Case Quest.QuestionType
                Case QuestionTypes.List, QuestionTypes.BinaryList
                    If Quest.CurrentAnswer IsNot Nothing Then
                        Me.AnswerValue = Quest.CurrentAnswerBackendName
                        Me.AnswerDisplayName = Quest.CurrentAnswer.DisplayName
                    End If
                Case QuestionTypes.Float
                    Me.AnswerValue = Quest.CurrentFloatValue.ToString("G9", Globalization.CultureInfo.InvariantCulture)
                    Me.AnswerDisplayName = Quest.CurrentFloatValue.ToString
                Case QuestionTypes.String
                    Me.AnswerValue = Quest.CurrentStringValue
                    Me.AnswerDisplayName = Quest.CurrentStringValue
            End Select
        End Sub
        ''' <summary>
        ''' Delegates with an empty prefix.
        ''' </summary>
        Public Sub New(ByVal GrilleQ As GrilleQuestion, ByVal QGName As String, ByVal window As AWindow)
            Me.New(GrilleQ, QGName, window, "")
        End Sub
        ''' <summary>
        ''' The answer is the window's GPI or GAI as text, used for both the value and the display.
        ''' Neither is set when the window has no matching object.
        ''' </summary>
        Public Sub New(ByVal GrilleQ As GrilleQuestion, ByVal QGName As String, ByVal window As AWindow, ByVal Prefix As String)
            Me.New(QGName, GrilleQ.BackendName, GrilleQ.BackendName, GrilleQ.DisplayName, GrilleQ.Visible, Prefix)
            Select Case GrilleQ.GrilleQuestionType
                Case GrilleQuestionType.GrillePattern
                    If window.Grillepattern IsNot Nothing Then
                        Me.AnswerValue = window.Grillepattern.GPI.ToString
                        Me.AnswerDisplayName = window.Grillepattern.GPI.ToString
                    End If
                Case GrilleQuestionType.GrilleApp
                    If window.Grilleapp IsNot Nothing Then
                        Me.AnswerValue = window.Grilleapp.GAI.ToString
                        Me.AnswerDisplayName = window.Grilleapp.GAI.ToString
                    End If
            End Select
        End Sub
        ''' <summary>
        ''' Delegates with an empty prefix.
        ''' </summary>
        Public Sub New(ByVal Dimen As Dimension, ByVal QGName As String)
            Me.New(Dimen, QGName, "")
        End Sub
        ''' <summary>
        ''' Uses the dimension's current answer when there is one. Otherwise the numeric Value is
        ''' stored in "G9" invariant format and displayed in the current culture's default format.
        ''' </summary>
        Public Sub New(ByVal Dimen As Dimension, ByVal QGName As String, ByVal Prefix As String)
            Me.New(QGName, Dimen.BackendName, Dimen.BackendName, Dimen.DisplayName, Dimen.Visible, Prefix)
            If Dimen.CurrentAnswer IsNot Nothing Then
                Me.AnswerValue = Dimen.CurrentAnswerBackendName
                Me.AnswerDisplayName = Dimen.CurrentAnswer.DisplayName
            Else
                Me.AnswerValue = Dimen.Value.ToString("G9", Globalization.CultureInfo.InvariantCulture)
                Me.AnswerDisplayName = Dimen.Value.ToString
            End If
        End Sub
        ''' <summary>
        ''' Delegates with an empty prefix.
        ''' </summary>
        Public Sub New(ByVal MullQ As ExtensibleMullQuestion, ByVal QGName As String)
            Me.New(MullQ, QGName, "")
        End Sub
#End Region

    End Class

#End Region

End Class
