' Builds the "Stiles & Rails" description group for a line item from the stile and rail answers on
' its windows. DescBuild_StilesAndRails selects the windows, reads four answers per window and
' picks one of three ways to phrase them. For per-part text it calls two helpers.
' DescBuild_StilesAndRails_ShowSubUnit decides once per window which named sub-units have a
' reportable width or location. DescBuild_StilesAndRails_SubUnitDescription then produces that
' part's text under each member sub-unit. The collected sub-descriptions go through duplicate
' removal and then formatting before the group is appended to the caller's list.
Partial Public Class Description
    Inherits NonCS_Description

#Region "Stiles & Rails"

    Private Sub DescBuild_StilesAndRails(ByVal SourceCommon As WeltaRia.VSACommon, _
                                                      ByVal oLinkedWindow As WeltaRia.AWindow, _
                                                      ByVal DescriptionClass As clsDescription, _
                                                      ByVal DescGroupList As List(Of clsDescriptionGroup))
        ' Declared As Object, so every property set and the later SubDescList.add call on the
        ' group are late-bound. Order 27 is the group's sort position; a header of "Unit" prefixes
        ' each entry, even when there is only one entry.
        Dim DescGroup1 As Object = New clsDescriptionGroup(SourceCommon)
        DescGroup1.AddToLineItemShortDescription = True
        DescGroup1.FormattedGroupDescription = "Stiles & Rails"
        DescGroup1.HeaderBackEndName = "Stiles & Rails"
        DescGroup1.HeaderDisplayName = "Stiles & Rails"
        DescGroup1.LocationPrefix = "Unit"
        DescGroup1.Order = 27
        DescGroup1.RemoveDuplicates = True
        DescGroup1.ShowHeaderName = True
        DescGroup1.ShowLocationPrefix = True
        DescGroup1.ShowPrefixOnSingleEntry = True

        'Find all windows that match
        Dim Windows As New WindowList
        ' Windows come from the whole source when it has any, and each must pass the unit-type
        ' attribute lookup. The linked window is consulted only when the source has no windows,
        ' and then through the additional-line-item lookup keyed by product code. If nothing
        ' qualifies, the loop below does nothing, but the group is still formatted and added.
        If SourceCommon.Windows.Count > 0 Then
            For Each oAWindow As AWindow In SourceCommon.Windows
                If DescBuild_ReturnUnitType_AttrLookup(oAWindow, "DescBuild_StilesAndRails") = "True" Then
                    Windows.Add(oAWindow)
                End If
            Next
        Else
            If oLinkedWindow IsNot Nothing Then
                If DescBuild_ReturnAdditionalLineItem_AttrLookup(oLinkedWindow, "DescBuild_StilesAndRails", SourceCommon.ProductCode) = "True" Then
                    Windows.Add(oLinkedWindow)
                End If
            End If
        End If

        For A As Integer = 0 To Windows.Count - 1
            'Try to keep the dimensions to look up in one place for comparison
            Dim Dimension_StilesAndRails As Dimension = Windows(A).Dimensions("Modify Stiles and Rails")
            ' Each answer stays "" when its dimension is missing or hidden, or when its answer is
            ' missing or hidden. An empty answer matches none of the "Yes" tests or named-answer
            ' tests below, and it fails every Contains check.
            Dim StilesAndRails As String = ""
            If Not Dimension_StilesAndRails Is Nothing AndAlso Dimension_StilesAndRails.Visible _
            AndAlso Not Dimension_StilesAndRails.CurrentAnswer Is Nothing AndAlso Dimension_StilesAndRails.CurrentAnswer.Visible Then
                StilesAndRails = Dimension_StilesAndRails.CurrentAnswerBackendName
            End If

            Dim Dimension_IntermediateRails As Dimension = Windows(A).Dimensions("Modify Intermediate Rails")
            Dim IntermediateRails As String = ""
            If Not Dimension_IntermediateRails Is Nothing AndAlso Dimension_IntermediateRails.Visible _
            AndAlso Not Dimension_IntermediateRails.CurrentAnswer Is Nothing AndAlso Dimension_IntermediateRails.CurrentAnswer.Visible Then
                IntermediateRails = Dimension_IntermediateRails.CurrentAnswerBackendName
            End If

            Dim Dimension_IntermediateRailLocation As Dimension = Windows(A).Dimensions("Modify Intermediate Rail Locations")
            Dim IntermediateRailLocations As String = ""
            If Not Dimension_IntermediateRailLocation Is Nothing AndAlso Dimension_IntermediateRailLocation.Visible _
            AndAlso Not Dimension_IntermediateRailLocation.CurrentAnswer Is Nothing AndAlso Dimension_IntermediateRailLocation.CurrentAnswer.Visible Then
                IntermediateRailLocations = Dimension_IntermediateRailLocation.CurrentAnswerBackendName
            End If

            Dim Dimension_IntermediateStile As Dimension = Windows(A).Dimensions("Modify Intermediate Stiles")
            Dim IntermediateStiles As String = ""
            If Not Dimension_IntermediateStile Is Nothing AndAlso Dimension_IntermediateStile.Visible _
            AndAlso Not Dimension_IntermediateStile.CurrentAnswer Is Nothing AndAlso Dimension_IntermediateStile.CurrentAnswer.Visible Then
                IntermediateStiles = Dimension_IntermediateStile.CurrentAnswerBackendName
            End If


            'Are we displaying standard configurable cross rails?
            If StilesAndRails <> "Yes" And IntermediateRails.Contains("Cross Rail") And IntermediateRailLocations <> "Yes" And IntermediateStiles <> "Yes" Then
                ' First branch: the intermediate rail answer mentions "Cross Rail" and none of the
                ' four answers is "Yes". This also wins when StilesAndRails is "Regular Stiles" or
                ' "Wide Stiles", so those words are not shown then. For example, "Cross Rail" and
                ' "Vertical Mullion" give "Cross Rail, Vertical Mullion".
                Dim DisplayRailAndStile As String = IntermediateRails
                If IntermediateStiles <> "" Then
                    If DisplayRailAndStile <> "" Then DisplayRailAndStile = DisplayRailAndStile + ", "
                    DisplayRailAndStile = DisplayRailAndStile + IntermediateStiles
                End If
                'Is this item quote worthy?
                If DisplayRailAndStile <> "" Then
                    Dim SubDesc1AddRail As Object = New clsSubDescription
                    SubDesc1AddRail.Desc = DisplayRailAndStile
                    ' One entry per window, keyed by the window's visual indicator exactly as it
                    ' stands; the member branch below strips commas instead.
                    SubDesc1AddRail.ID = Windows(A).VisualIndicator
                    SubDesc1AddRail.Unique_IDs = Windows(A).VisualIndicator
                    DescGroup1.SubDescList.add(SubDesc1AddRail)
                End If
                'Is there standard boilerplate to display?
            ElseIf StilesAndRails = "Yes" Or IntermediateRails = "Yes" Or IntermediateRailLocations = "Yes" Or IntermediateStiles = "Yes" Then
                ' Second branch: at least one answer is "Yes". The flags are worked out once
                ' against the window's own sub-units and reused for every member below. Any group
                ' of flags whose answer is not "Yes" stays False.
                Dim DisplayHeadRail As Boolean = False
                Dim DisplaySillRail As Boolean = False
                Dim DisplayLeftStile As Boolean = False
                Dim DisplayRightStile As Boolean = False
                Dim DisplayIntermediateRail1 As Boolean = False
                Dim DisplayIntermediateRail1Loc As Boolean = False
                Dim DisplayIntermediateRail2 As Boolean = False
                Dim DisplayIntermediateRail2Loc As Boolean = False
                Dim DisplayIntermediateRail3 As Boolean = False
                Dim DisplayIntermediateRail3Loc As Boolean = False
                Dim DisplayIntermediateStile1 As Boolean = False
                Dim DisplayIntermediateStile2 As Boolean = False
                Dim DisplayIntermediateStile3 As Boolean = False
                Dim DisplayIntermediateStile4 As Boolean = False

                ' The head rail, sill rail and both stiles are only considered when the overall
                ' stiles-and-rails answer is "Yes".
                If StilesAndRails = "Yes" Then
                    DisplayHeadRail = DescBuild_StilesAndRails_ShowSubUnit(Windows(A), "Head Rail", "Rail Width")
                    DisplaySillRail = DescBuild_StilesAndRails_ShowSubUnit(Windows(A), "Sill Rail", "Rail Width")
                    DisplayLeftStile = DescBuild_StilesAndRails_ShowSubUnit(Windows(A), "Left Stile", "Stile Width")
                    DisplayRightStile = DescBuild_StilesAndRails_ShowSubUnit(Windows(A), "Right Stile", "Stile Width")
                End If

                ' Either intermediate-rail answer being "Yes" turns on both the width and location
                ' checks for all three rails.
                If IntermediateRails = "Yes" Or IntermediateRailLocations = "Yes" Then
                    DisplayIntermediateRail1 = DescBuild_StilesAndRails_ShowSubUnit(Windows(A), "Intermediate Rail 1", "Intermediate Rail Width")
                    DisplayIntermediateRail1Loc = DescBuild_StilesAndRails_ShowSubUnit(Windows(A), "Intermediate Rail 1", "Intermediate Rail Location from Bottom of Slab")
                    DisplayIntermediateRail2 = DescBuild_StilesAndRails_ShowSubUnit(Windows(A), "Intermediate Rail 2", "Intermediate Rail Width")
                    DisplayIntermediateRail2Loc = DescBuild_StilesAndRails_ShowSubUnit(Windows(A), "Intermediate Rail 2", "Intermediate Rail Location from Bottom of Slab")
                    DisplayIntermediateRail3 = DescBuild_StilesAndRails_ShowSubUnit(Windows(A), "Intermediate Rail 3", "Intermediate Rail Width")
                    DisplayIntermediateRail3Loc = DescBuild_StilesAndRails_ShowSubUnit(Windows(A), "Intermediate Rail 3", "Intermediate Rail Location from Bottom of Slab")
                End If

                If IntermediateStiles = "Yes" Then
                    DisplayIntermediateStile1 = DescBuild_StilesAndRails_ShowSubUnit(Windows(A), "Intermediate Stile 1", "Intermediate Stile Width")
                    DisplayIntermediateStile2 = DescBuild_StilesAndRails_ShowSubUnit(Windows(A), "Intermediate Stile 2", "Intermediate Stile Width")
                    DisplayIntermediateStile3 = DescBuild_StilesAndRails_ShowSubUnit(Windows(A), "Intermediate Stile 3", "Intermediate Stile Width")
                    DisplayIntermediateStile4 = DescBuild_StilesAndRails_ShowSubUnit(Windows(A), "Intermediate Stile 4", "Intermediate Stile Width")
                End If

                ' One entry per member sub-unit. Parts are joined with ", " in a fixed order:
                ' head, sill, left, right, intermediate rails, then intermediate stiles. Each
                ' part's text is looked up under the member, not under the window the flags came
                ' from.
                For Each oLibraryProduct As AWindow In Windows(A).SubUnits.GetByType(SubUnitTypes.slMember)
                    Dim DisplayRailAndStile As String = ""

                    If DisplayHeadRail Then
                        If DisplayRailAndStile <> "" Then DisplayRailAndStile = DisplayRailAndStile + ", "
                        DisplayRailAndStile = DisplayRailAndStile + DescBuild_StilesAndRails_SubUnitDescription(oLibraryProduct, "Head Rail", "Rail Width")
                    End If
                    If DisplaySillRail Then
                        If DisplayRailAndStile <> "" Then DisplayRailAndStile = DisplayRailAndStile + ", "
                        DisplayRailAndStile = DisplayRailAndStile + DescBuild_StilesAndRails_SubUnitDescription(oLibraryProduct, "Sill Rail", "Rail Width")
                    End If
                    If DisplayLeftStile Then
                        If DisplayRailAndStile <> "" Then DisplayRailAndStile = DisplayRailAndStile + ", "
                        DisplayRailAndStile = DisplayRailAndStile + DescBuild_StilesAndRails_SubUnitDescription(oLibraryProduct, "Left Stile", "Stile Width")
                    End If
                    If DisplayRightStile Then
                        If DisplayRailAndStile <> "" Then DisplayRailAndStile = DisplayRailAndStile + ", "
                        DisplayRailAndStile = DisplayRailAndStile + DescBuild_StilesAndRails_SubUnitDescription(oLibraryProduct, "Right Stile", "Stile Width")
                    End If
                    'Handle Intermediate Rails
                    If IntermediateRails.Contains("Cross Rail") Then
                        ' A cross-rail answer replaces all three per-rail entries with the answer
                        ' text itself, even when some rail flags are True.
                        If DisplayRailAndStile <> "" Then DisplayRailAndStile = DisplayRailAndStile + ", "
                        DisplayRailAndStile = DisplayRailAndStile + IntermediateRails
                    Else
                        If DisplayIntermediateRail1 Then
                            If DisplayRailAndStile <> "" Then DisplayRailAndStile = DisplayRailAndStile + ", "
                            DisplayRailAndStile = DisplayRailAndStile + DescBuild_StilesAndRails_SubUnitDescription(oLibraryProduct, "Intermediate Rail 1", "Intermediate Rail Width")
                            ' The location is attached to its rail's width with a space rather
                            ' than a comma. If the width text is W and the location value is 24,
                            ' the entry reads W followed by at (24").
                            If DisplayIntermediateRail1Loc Then DisplayRailAndStile = DisplayRailAndStile + " " + DescBuild_StilesAndRails_SubUnitDescription(oLibraryProduct, "Intermediate Rail 1", "Intermediate Rail Location from Bottom of Slab")
                        End If
                        If DisplayIntermediateRail2 Then
                            If DisplayRailAndStile <> "" Then DisplayRailAndStile = DisplayRailAndStile + ", "
                            DisplayRailAndStile = DisplayRailAndStile + DescBuild_StilesAndRails_SubUnitDescription(oLibraryProduct, "Intermediate Rail 2", "Intermediate Rail Width")
                            If DisplayIntermediateRail2Loc Then DisplayRailAndStile = DisplayRailAndStile + " " + DescBuild_StilesAndRails_SubUnitDescription(oLibraryProduct, "Intermediate Rail 2", "Intermediate Rail Location from Bottom of Slab")
                        End If
                        If DisplayIntermediateRail3 Then
                            If DisplayRailAndStile <> "" Then DisplayRailAndStile = DisplayRailAndStile + ", "
                            DisplayRailAndStile = DisplayRailAndStile + DescBuild_StilesAndRails_SubUnitDescription(oLibraryProduct, "Intermediate Rail 3", "Intermediate Rail Width")
                            If DisplayIntermediateRail3Loc Then DisplayRailAndStile = DisplayRailAndStile + " " + DescBuild_StilesAndRails_SubUnitDescription(oLibraryProduct, "Intermediate Rail 3", "Intermediate Rail Location from Bottom of Slab")
                        End If
                    End If
                    'Handle Cross Stiles
                    If IntermediateStiles.Contains("Vertical Mullion") Then
                        ' Same rule as for rails: a "Vertical Mullion" answer is shown verbatim
                        ' and the per-stile flags are ignored.
                        If DisplayRailAndStile <> "" Then DisplayRailAndStile = DisplayRailAndStile + ", "
                        DisplayRailAndStile = DisplayRailAndStile + IntermediateStiles
                    Else
                        If DisplayIntermediateStile1 Then
                            If DisplayRailAndStile <> "" Then DisplayRailAndStile = DisplayRailAndStile + ", "
                            DisplayRailAndStile = DisplayRailAndStile + DescBuild_StilesAndRails_SubUnitDescription(oLibraryProduct, "Intermediate Stile 1", "Intermediate Stile Width")
                        End If
                        If DisplayIntermediateStile2 Then
                            If DisplayRailAndStile <> "" Then DisplayRailAndStile = DisplayRailAndStile + ", "
                            DisplayRailAndStile = DisplayRailAndStile + DescBuild_StilesAndRails_SubUnitDescription(oLibraryProduct, "Intermediate Stile 2", "Intermediate Stile Width")
                        End If
                        If DisplayIntermediateStile3 Then
                            If DisplayRailAndStile <> "" Then DisplayRailAndStile = DisplayRailAndStile + ", "
                            DisplayRailAndStile = DisplayRailAndStile + DescBuild_StilesAndRails_SubUnitDescription(oLibraryProduct, "Intermediate Stile 3", "Intermediate Stile Width")
                        End If
                        If DisplayIntermediateStile4 Then
                            If DisplayRailAndStile <> "" Then DisplayRailAndStile = DisplayRailAndStile + ", "
                            DisplayRailAndStile = DisplayRailAndStile + DescBuild_StilesAndRails_SubUnitDescription(oLibraryProduct, "Intermediate Stile 4", "Intermediate Stile Width")
                        End If
                    End If

                    ' A member whose flagged parts all produce empty text adds no entry.
                    If DisplayRailAndStile <> "" Then
                        Dim SubDesc1AddRail As Object = New clsSubDescription
                        SubDesc1AddRail.Desc = DisplayRailAndStile
                        ' Commas are removed from the member's visual indicator before it becomes
                        ' the ID, so "A,1" becomes "A1".
                        SubDesc1AddRail.ID = Replace(oLibraryProduct.VisualIndicator, ",", "")
                        SubDesc1AddRail.Unique_IDs = Replace(oLibraryProduct.VisualIndicator, ",", "")
                        DescGroup1.SubDescList.add(SubDesc1AddRail)
                    End If
                Next
            ElseIf StilesAndRails = "Regular Stiles" Or StilesAndRails = "Wide Stiles" Then
                'Handle custom stiles and rails codes
                Dim strDescription As String = StilesAndRails
                ' Third branch: a "Regular Stiles" or "Wide Stiles" answer is shown as its own
                ' text, one entry per window. Windows that match no branch add nothing.
                If strDescription <> "" Then
                    Dim SubDesc1AddRail As Object = New clsSubDescription
                    SubDesc1AddRail.Desc = strDescription
                    SubDesc1AddRail.ID = Windows(A).VisualIndicator
                    SubDesc1AddRail.Unique_IDs = Windows(A).VisualIndicator
                    DescGroup1.SubDescList.add(SubDesc1AddRail)
                End If
            End If
        Next

        ' Duplicates are removed before formatting so the formatted group description is built
        ' from the reduced list. The group is then added whether or not it holds any entries.
        DescGroup1 = Desc_RemoveDuplicates(SourceCommon, DescriptionClass, DescGroup1)
        DescGroup1 = Desc_FormatGroupDescription(SourceCommon, DescriptionClass, DescGroup1)
        DescGroupList.Add(DescGroup1)

    End Sub

    ''' <summary>
    ''' Returns True at the first sub-unit with the given name whose named dimension qualifies, and
    ''' False when no sub-unit matches or none qualifies. A width only qualifies when it has an
    ''' answer whose backend name lacks "Standard". The exception is "Intermediate Rail Width",
    ''' which qualifies with any answer. So a standard head rail width is hidden, but a standard
    ''' intermediate rail width is still shown.
    ''' </summary>
    Private Function DescBuild_StilesAndRails_ShowSubUnit(ByVal oWindow As AWindow, ByVal strSubUnitName As String, ByVal strDimensionName As String) As Boolean
        'Loop through sub-units to find matches
        For Each oLibraryProduct As AWindow In CommonConstants.FindSubUnits(oWindow, strSubUnitName)
            'Get the dimension object
            Dim dimTemp As Dimension = oLibraryProduct.Dimensions(strDimensionName)
            If Not dimTemp Is Nothing Then
                ' A location dimension counts as soon as it exists on the sub-unit, whatever its
                ' answer.
                If dimTemp.BackendName = "Intermediate Rail Location from Bottom of Slab" Then Return True
                ' The plain Or evaluates both sides. CurrentAnswerBackendName is only read after
                ' the current answer is known to be present.
                If Not dimTemp.CurrentAnswer Is Nothing AndAlso (Not dimTemp.CurrentAnswerBackendName.Contains("Standard") _
                Or dimTemp.BackendName = "Intermediate Rail Width") Then Return True
            End If
        Next

        Return False
    End Function


    ''' <summary>
    ''' Every matching sub-unit overwrites strDescription, so the text comes from the last match
    ''' that has the dimension. The result is "" when no sub-unit matches or none carries the
    ''' dimension.
    ''' </summary>
    Private Function DescBuild_StilesAndRails_SubUnitDescription(ByVal oWindow As AWindow, ByVal strSubUnitName As String, ByVal strDimensionName As String) As String
        'Loop through subunits to find matches
        Dim strDescription As String = ""

        For Each oLibraryProduct As AWindow In CommonConstants.FindSubUnits(oWindow, strSubUnitName)
            'Get the dimension object
            Dim dimTemp As Dimension = oLibraryProduct.Dimensions(strDimensionName)
            If Not dimTemp Is Nothing Then
                If dimTemp.BackendName = "Intermediate Rail Location from Bottom of Slab" Then
                    ' The numeric value is wrapped as a location. For example, a value of 24 gives
                    ' at (24").
                    strDescription = "at (" + CStr(dimTemp.Value) + """)"
                Else
                    If Not dimTemp.CurrentAnswer Is Nothing Then
                        ' "Standard" is tested before "Custom", so a backend name containing both
                        ' takes the standard path and shows only the display name.
                        If dimTemp.CurrentAnswerBackendName.Contains("Standard") Then
                            strDescription = dimTemp.CurrentAnswer.DisplayName
                        ElseIf dimTemp.CurrentAnswerBackendName.Contains("Custom") Then
                            strDescription = dimTemp.CurrentAnswer.DisplayName
                            ' The measured size is read from a sibling dimension named by
                            ' prefixing "Overall ". For "Rail Width" that is "Overall Rail Width",
                            ' appended as (value"). It is left off when that dimension does not
                            ' exist.
                            If Not oLibraryProduct.Dimensions("Overall " + strDimensionName) Is Nothing Then
                                strDescription = strDescription + " (" + CStr(oLibraryProduct.Dimensions("Overall " + strDimensionName).Value) + """)"
                            End If
                        Else
                            'Handle Customized Rail Location
                            Dim strAdjustedSubUnitName As String = strSubUnitName
                            ' Only a leading "Head" or "Sill" is renamed, so "Head Rail" becomes
                            ' "Top Rail" and "Sill Rail" becomes "Bottom Rail". With an answer
                            ' displayed as X the result is "Top Rail (X)". Other names such as
                            ' "Left Stile" pass through unchanged.
                            If strAdjustedSubUnitName.StartsWith("Head") Then strAdjustedSubUnitName = Replace(strAdjustedSubUnitName, "Head", "Top", 1, 1)
                            If strAdjustedSubUnitName.StartsWith("Sill") Then strAdjustedSubUnitName = Replace(strAdjustedSubUnitName, "Sill", "Bottom", 1, 1)
                            strDescription = strAdjustedSubUnitName + " (" + dimTemp.CurrentAnswer.DisplayName + ")"
                        End If
                    End If
                End If
            End If
        Next

        Return strDescription

    End Function

#End Region


End Class
