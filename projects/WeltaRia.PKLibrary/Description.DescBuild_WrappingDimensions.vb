Imports TormeVex
Imports WeltaRia

Partial Public Class Description
    Inherits NonCS_Description

#Region " Wrapping Specific Descriptions "
    ''' <summary>Overwritten function for the base fuction called for each line item by Desc_BuildCustomDescription.</summary>
    ''' <param name="SourceCommon">The common on which the composite description is being built.</param>
    ''' <param name="oLinkedWindow">Holds the information of the individual window element (if passed).</param>
    ''' <param name="DescriptionClass">The clsDescription object that will be added to the composite description list.</param>
    ''' <param name="DescGroupList">The list of Description Groups that have been assembled by Desc_BuildCustomDescription at the point of calling.</param>
    Private Sub DescBuild_WrappingDimensions(ByVal SourceCommon As VSACommon, ByVal oLinkedWindow As AWindow, ByVal DescriptionClass As NonCS_Description.clsDescription, ByVal DescGroupList As List(Of clsDescriptionGroup))
        ' The individual window elements that will be processed.
        Dim oCommon As AVSACommon = Nothing

        ' ---------------------------------------------------------------------------------------------------------
        ' Identify which common the wrapping data will be pulled from and check for grouping of dimensions window.
        ' ---------------------------------------------------------------------------------------------------------
        If SourceCommon.Windows.Count > 0 Then
            ' An existing grouping of dimensions windows exists. 
            Dim iActiveGroupingCount As Integer = 0
            ' Only windows whose unit-type lookup returns exactly "True" count. A common whose
            ' windows all fail the lookup leaves oCommon Nothing, and the group is then added with
            ' no entries.
            For Each oWindow As AWindow In SourceCommon.Windows
                ' Ensure that the individuals are only counted if used.
                If DescBuild_ReturnUnitType_AttrLookup(oWindow, "DescBuild_WrappingDimensions") = "True" Then iActiveGroupingCount += 1
            Next

            ' If a valid grouping of dimensions exists on the linear product then grab the info.
            If iActiveGroupingCount > 0 Then oCommon = SourceCommon

        ElseIf oLinkedWindow IsNot Nothing Then
            ' This is used only when the common has no windows of its own. The linked window's
            ' parent common supplies the wrapping data, not SourceCommon.
            If DescBuild_ReturnAdditionalLineItem_AttrLookup(oLinkedWindow, "DescBuild_WrappingDimensions", SourceCommon.ProductCode) = "True" Then
                oCommon = oLinkedWindow.ParentCommon
            End If
        End If

        ' ------------------------------------------------------------------
        ' Initialize the StepOne description calls.
        ' ------------------------------------------------------------------
        ' First, initialize the Description Group.
        Dim oDescGroup = New clsDescriptionGroup(SourceCommon)
        With oDescGroup
            .AddToLineItemShortDescription = True
            .FormattedGroupDescription = "Wrapping - Overall Dimensions"
            .HeaderBackEndName = "Wrapping - Overall Dimensions"
            .HeaderDisplayName = "Wrapping - Overall Dimensions"
            .LocationPrefix = "Unit"
            .Order = 15
            .RemoveDuplicates = True
            .ShowHeaderName = True
            .ShowLocationPrefix = True
            ' Unlike Individual Dimensions, a single entry here is shown without the "Unit"
            ' prefix.
            .ShowPrefixOnSingleEntry = False
        End With

        ' ------------------------------------------------------------------
        ' Loop each window of the common to identify any side load mulls.
        ' ------------------------------------------------------------------
        If oCommon IsNot Nothing Then
            Dim bHasSideLoadMulls As Boolean = False
            For Each oMull As Mull In oCommon.Mulls
                If oMull.MullType = MullTypes.FieldMull Then bHasSideLoadMulls = True
            Next

            ' ------------------------------------------------------------------
            ' If there are no side load mulls then we need to check each window for a field mull.
            '   Includes horizontal mulls.
            ' ------------------------------------------------------------------
            Dim bHasFieldMulls As Boolean = False
            Dim oCurrentMull As Mull
            ' The per-window scan runs only when no field mull was found in the common's own
            ' Mulls. It looks at all four sides of every window.
            If bHasSideLoadMulls = False Then
                For Each oWindow As AWindow In oCommon.Windows
                    ' Check the left.
                    For Each oCurrentMull In oWindow.LeftMulls
                        If oCurrentMull.MullType = MullTypes.FieldMull Then
                            bHasFieldMulls = True
                        End If
                    Next
                    ' Check the right.
                    For Each oCurrentMull In oWindow.RightMulls
                        If oCurrentMull.MullType = MullTypes.FieldMull Then bHasFieldMulls = True
                    Next
                    ' Check the top.
                    For Each oCurrentMull In oWindow.TopMulls
                        If oCurrentMull.MullType = MullTypes.FieldMull Then bHasFieldMulls = True
                    Next
                    ' Check the bottom.
                    For Each oCurrentMull In oWindow.BottomMulls
                        If oCurrentMull.MullType = MullTypes.FieldMull Then bHasFieldMulls = True
                    Next
                Next
            End If

            ' ------------------------------------------------------------------
            ' Loop each window of the common to pull the desired info.
            ' ------------------------------------------------------------------
            For iWin As Integer = 0 To oCommon.Windows.Count - 1

                ' ---------------------------------------------------------------------------------------------------------
                ' For 6.11 Rollout, Wrapping corners now exist and rules will not print dimensions for corners.
                ' However, to print the desired wrapping data on the new corners, rules will be written as a separate
                ' DBCD function within custom descriptions.  This function will only print descriptions for non corners.
                ' ---------------------------------------------------------------------------------------------------------
                If Not (CC_IsCornerSection(oCommon.Windows(iWin))) Then

                    ' ------------------------------------------------------------------
                    ' For the common call this dimension description once for each side group.
                    ' ------------------------------------------------------------------
                    Dim sTemp As String = ""
                    Dim sDimensionList As New List(Of String)


                    ' Pull the item info for use throughout few string builds.
                    Dim oWrapping As AVSAWrapping = oCommon.Windows(iWin).ParentWrapping

                    ' A window without a parent wrapping adds no dimensions but still reaches the
                    ' sub-description step below.
                    If oWrapping IsNot Nothing Then

                        Dim oDimensionGroup As QuestionGroup = oWrapping.QuestionGroups("Overall Dimensions")

                        If oDimensionGroup IsNot Nothing Then
                            '[Width], [Height]
                            For Each oQuestion As Question In oDimensionGroup.Questions
                                If oQuestion.Visible Then
                                    ' These are substring tests. "Overall Screen Rough Opening
                                    ' Width" matches none of them, because "Screen" sits inside
                                    ' the phrase, so it falls through to the exact-name test
                                    ' below.
                                    If oQuestion.BackendName.Contains("Overall Frame Width") Or _
                                        oQuestion.BackendName.Contains("Overall Rough Opening Width") Or _
                                        oQuestion.BackendName.Contains("Overall Unit Dimension Width") Then

                                        ' The height question is found by swapping "Width" for
                                        ' "Height" in the backend name, so "Overall Frame Width"
                                        ' pairs with "Overall Frame Height". If no question has
                                        ' that name, the pair is skipped.
                                        Dim QuestionHeight As Question = oDimensionGroup.Questions(Replace(oQuestion.BackendName, "Width", "Height"))
                                        If (QuestionHeight IsNot Nothing) Then
                                            If QuestionHeight.Visible Then
                                                Dim sWidth As String
                                                Dim sHeight As String
                                                ' Both sides must be positive. A zero or negative
                                                ' width or height drops the whole pair, not just the
                                                ' missing side.
                                                If oQuestion.CurrentFloatValue > 0 AndAlso _
                                                    QuestionHeight.CurrentFloatValue > 0 Then

                                                    ' This builds the label from the display name.
                                                    ' "Overall Frame Width" becomes " Frame ", then
                                                    ' "Frame", then "Frame Size". The double-space
                                                    ' replace runs once, so it only collapses one level
                                                    ' of doubled spaces.
                                                    Dim sDescription As String = oQuestion.DisplayName
                                                    sDescription = Replace(sDescription, "Overall", "")
                                                    sDescription = Replace(sDescription, "Width", "")
                                                    sDescription = Replace(sDescription, "  ", " ")
                                                    sDescription = Trim(sDescription) & " " & "Size"

                                                    ' 0.015625 is 1/64, so the value is snapped to the
                                                    ' nearest 64th of an inch before it becomes a
                                                    ' fraction. For example, 35.99 becomes 35.984375 (35
                                                    ' 63/64).
                                                    sWidth = CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(oQuestion.CurrentFloatValue, 0.015625, GeneralMath.RoundDirection.Nearest))
                                                    sHeight = CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(QuestionHeight.CurrentFloatValue, 0.015625, GeneralMath.RoundDirection.Nearest))

                                                    ' Chr(34) is the double quote used as the inch mark.
                                                    ' For example: Frame Size 36" x 48".
                                                    sDimensionList.Add(sDescription & " " & sWidth & Chr(34) & " x " & sHeight & Chr(34))
                                                End If
                                            End If
                                        End If
                                    ElseIf oQuestion.BackendName = "Overall Screen Rough Opening Width" Then
                                        ' [Screen Rough Opening Width]
                                        If oQuestion.CurrentFloatValue > 0 Then
                                            ' Screen rough opening is width only and gets no
                                            ' "Size" suffix. If its display name matches the
                                            ' backend name, the entry reads "Screen Rough Opening
                                            ' Width 30"".
                                            Dim sDescription As String = oQuestion.DisplayName
                                            sDescription = Replace(sDescription, "Overall", "")
                                            sDescription = Trim(sDescription)

                                            Dim sWidth As String = CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(oQuestion.CurrentFloatValue, 0.015625, GeneralMath.RoundDirection.Nearest))

                                            sDimensionList.Add(sDescription & " " & sWidth & Chr(34))
                                        End If
                                    End If
                                End If
                            Next

                        End If
                    End If

                    If sDimensionList.Count > 0 Then
                        ' bHasFieldMulls can only be True when the common itself had no field
                        ' mull, because the per-window scan is skipped otherwise. So a
                        ' common-level field mull does not produce this prefix.
                        If bHasFieldMulls Then sTemp = "(Overall Field Mull Dimensions)"
                        For Each sDimension As String In sDimensionList
                            ' The comma is added only after existing text, so the prefix and the
                            ' first dimension are joined by ", " and the list never starts with a
                            ' comma.
                            If sTemp <> "" Then sTemp = sTemp & ", "
                            sTemp = sTemp & sDimension
                        Next
                    End If

                    ' Finally, pull the pieces together and attache the subdescription.
                    Dim oSubDescription = New clsSubDescription
                    ' Every non-corner window gets a sub-description. It holds an empty Desc when
                    ' no wrapping, question group or qualifying dimension was found.
                    With oSubDescription
                        .Desc = sTemp
                        .ID = oCommon.Windows(iWin).VisualIndicator
                        .Unique_IDs = oCommon.Windows(iWin).VisualIndicator
                    End With
                    oDescGroup.SubDescList.add(oSubDescription)
                End If
            Next
        End If

        ' ------------------------------------------------------------------
        ' Finalize the StepTen clean up and add to the Description List.
        ' ------------------------------------------------------------------
        oDescGroup = Desc_RemoveDuplicates(SourceCommon, DescriptionClass, oDescGroup)
        oDescGroup = Desc_FormatGroupDescription(SourceCommon, DescriptionClass, oDescGroup)
        ' The group is added even when oCommon is Nothing or no window produced text.
        DescGroupList.Add(oDescGroup)
    End Sub

    ''' <summary>Overwritten function for the base fuction called for each line item by Desc_BuildCustomDescription.</summary>
    ''' <param name="SourceCommon">The common on which the composite description is being built.</param>
    ''' <param name="oLinkedWindow">Holds the information of the individual window element (if passed).</param>
    ''' <param name="DescriptionClass">The clsDescription object that will be added to the composite description list.</param>
    ''' <param name="DescGroupList">The list of Description Groups that have been assembled by Desc_BuildCustomDescription at the point of calling.</param>
    Private Sub DescBuild_IndividualDimensions(ByVal SourceCommon As VSACommon, ByVal oLinkedWindow As AWindow, ByVal DescriptionClass As NonCS_Description.clsDescription, ByVal DescGroupList As List(Of clsDescriptionGroup))
        ' ------------------------------------------------------------------
        ' Initialize the StepOne description calls.
        ' ------------------------------------------------------------------
        ' First, initialize the Description Group.
        Dim oDescGroup = New clsDescriptionGroup(SourceCommon)
        With oDescGroup
            .AddToLineItemShortDescription = True
            .FormattedGroupDescription = "Individual Dimensions"
            .HeaderBackEndName = "Individual Dimensions"
            .HeaderDisplayName = "Individual Dimensions"
            .LocationPrefix = "Unit"
            .Order = 20
            .RemoveDuplicates = True
            .ShowHeaderName = True
            .ShowLocationPrefix = True
            .ShowPrefixOnSingleEntry = True  ' Currently for framing dimensions we want the header to remain for a single entry.
        End With

        ' ------------------------------------------------------------------
        ' Identify which windows contain the correct unit type and add to window list.
        ' ------------------------------------------------------------------
        Dim oWindowList As New WindowList
        Dim oWindow As AWindow
        ' The source is chosen the same way as for wrapping dimensions, but with the
        ' IndividualDimensions attribute. Qualifying windows are collected directly rather than
        ' through their common.
        If SourceCommon.Windows.Count > 0 Then
            For Each oWindow In SourceCommon.Windows
                If DescBuild_ReturnUnitType_AttrLookup(oWindow, "DescBuild_IndividualDimensions") = "True" Then oWindowList.Add(oWindow)
            Next

        Else
            ' The passed window holds the correct attributes.
            If oLinkedWindow IsNot Nothing Then
                If DescBuild_ReturnAdditionalLineItem_AttrLookup(oLinkedWindow, "DescBuild_IndividualDimensions", _
                                                                 SourceCommon.ProductCode) = "True" Then
                    oWindowList.Add(oLinkedWindow)
                End If
            End If
        End If
        ' ------------------------------------------------------------------
        ' Loop each window of the window list.
        ' ------------------------------------------------------------------
        For iWin As Integer = 0 To oWindowList.Count - 1

            ' ---------------------------------------------------------------------------------------------------------
            ' For 6.11 Rollout, Wrapping corners now exist and rules will not print dimensions for corners.
            ' However, to print the desired wrapping data on the new corners, rules will be written as a separate
            ' DBCD function within custom descriptions.  This function will only print descriptions for non corners.
            ' ---------------------------------------------------------------------------------------------------------
            If Not (CC_IsCornerSection(oWindowList(iWin))) Then


                Dim sTemp As String = ""
                ' Both labels start as "Frame Size". Equal labels later collapse into one "label W
                ' x H" form.
                Dim sWidthDescription As String = "Frame Size"
                Dim sHeightDescription As String = "Frame Size"
                Dim fWidth As Single = 0
                Dim fHeight As Single = 0
                ' This is True for a mitered corner on either side. It only matters when width is
                ' labelled "Exterior Unit Size" and height "Frame Size".
                Dim bCornerAppliesFrameOffset As Boolean = CC_IsMiteredCornerOnRightSide(oWindowList(iWin)) Or _
                                                            CC_IsMiteredCornerOnLeftSide(oWindowList(iWin))


                ' Keyword order matters. "Sash Opening" is tested before "Sash" because any name
                ' containing the first also contains the second. A name with none of the keywords,
                ' or a missing dimension, keeps "Frame Size".
                If oWindowList(iWin).Dimensions("Frame Width") IsNot Nothing Then
                    ' Pull the stored value on the dimension.
                    fWidth = oWindowList(iWin).Dimensions("Frame Width").Value
                    ' Description Properties tell us the proper Description (beside or in place of "Frame").
                    If oWindowList(iWin).Dimensions("Frame Width").DisplayName.Contains("Sash Opening") Then
                        sWidthDescription = "Sash Opening"
                    ElseIf oWindowList(iWin).Dimensions("Frame Width").DisplayName.Contains("Sash") Then
                        sWidthDescription = "Sash Size"
                    ElseIf oWindowList(iWin).Dimensions("Frame Width").DisplayName.Contains("Exterior Unit") Then
                        sWidthDescription = "Exterior Unit Size"
                    ElseIf oWindowList(iWin).Dimensions("Frame Width").DisplayName.Contains("Glass") Then
                        sWidthDescription = "Glass Size"
                    ElseIf oWindowList(iWin).Dimensions("Frame Width").DisplayName.Contains("Screen") Then
                        sWidthDescription = "Screen Size"
                    ElseIf oWindowList(iWin).Dimensions("Frame Width").DisplayName.Contains("Panel Insert") Then
                        sWidthDescription = "Panel Insert Size"
                    End If
                End If
                If oWindowList(iWin).Dimensions("Frame Height") IsNot Nothing Then
                    ' Pull the stored value on the dimension.
                    fHeight = oWindowList(iWin).Dimensions("Frame Height").Value
                    ' Description Properties tell us the proper Description (beside or in place of "Frame").
                    If oWindowList(iWin).Dimensions("Frame Height").DisplayName.Contains("Sash Opening") Then
                        sHeightDescription = "Sash Opening"
                    ElseIf oWindowList(iWin).Dimensions("Frame Height").DisplayName.Contains("Sash") Then
                        sHeightDescription = "Sash Size"
                    ElseIf oWindowList(iWin).Dimensions("Frame Height").DisplayName.Contains("Exterior Unit") Then
                        sHeightDescription = "Exterior Unit Size"
                    ElseIf oWindowList(iWin).Dimensions("Frame Height").DisplayName.Contains("Glass") Then
                        sHeightDescription = "Glass Size"
                    ElseIf oWindowList(iWin).Dimensions("Frame Height").DisplayName.Contains("Screen") Then
                        sHeightDescription = "Screen Size"
                    ElseIf oWindowList(iWin).Dimensions("Frame Height").DisplayName.Contains("Panel Insert") Then
                        sHeightDescription = "Panel Insert Size"
                    End If
                End If
                Dim sWidth As String
                Dim sHeight As String
                Dim sTemp2 As String
                ' If both dimensions pulled are valid then mark up the description.
                If fWidth > 0 And fHeight > 0 Then
                    ' This runs only when both values are positive. Otherwise sTemp stays empty
                    ' and only bevel or jambliner text can follow.
                    sWidth = CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(fWidth, 0.015625, GeneralMath.RoundDirection.Nearest))
                    sHeight = CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(fHeight, 0.015625, GeneralMath.RoundDirection.Nearest))
                    ' Equal labels give a single entry, for example: Frame Size 36" x 48".
                    If sWidthDescription = sHeightDescription Then
                        sTemp = sWidthDescription & " " & sWidth & Chr(34) & " x " & sHeight & Chr(34)
                    ElseIf (bCornerAppliesFrameOffset) And sWidthDescription = "Exterior Unit Size" And sHeightDescription = "Frame Size" Then
                        ' Change to track differences in Frame and other Size values for Exterior Unit offset on Corners.
                        sTemp2 = CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round((fWidth + Corner_ReturnOverallFrameOffsetOnCorner(oWindowList(iWin).ParentWindowset)), 0.015625, GeneralMath.RoundDirection.Nearest))
                        ' The frame width is the exterior width plus the corner's overall frame
                        ' offset, and the height is shared. For example, an exterior width of 35.5
                        ' with an offset of 0.75 gives a frame width of 36.25.
                        sTemp = "Frame Size " & sTemp2 & Chr(34) & " x " & sHeight & Chr(34)
                        sTemp = sTemp & ", "
                        sTemp = sTemp & "Exterior Unit Size " & sWidth & Chr(34) & " x " & sHeight & Chr(34)
                    Else
                        ' Mixed labels are split into separate width and height wording. "Sash
                        ' Opening" has no "Size" to replace, giving for example: Sash Opening 30"
                        ' x Frame Height 40".
                        sWidthDescription = Replace(sWidthDescription, "Size", "Width")
                        sHeightDescription = Replace(sHeightDescription, "Size", "Height")
                        sTemp = sWidthDescription & " " & sWidth & Chr(34) & " x " & sHeightDescription & " " & sHeight & Chr(34)
                    End If
                End If

                ' -----------------------------------------------------------------------------------------------------------
                ' Added the following descripions as 'sub-descriptions' of the dimensions.
                ' -----------------------------------------------------------------------------------------------------------
                ' Check for valid Bottom Bevels that are not default
                Dim oBevelQuestion As Dimension = oWindowList(iWin).Dimensions("Bottom Bevel")
                ' Bevel text is added only when the dimension and its current answer are both
                ' visible and the answer is not "Standard Bevel". The displayed answer name comes
                ' first, then " Bottom Bevel".
                If oBevelQuestion IsNot Nothing Then
                    If oBevelQuestion.Visible _
                    AndAlso oBevelQuestion.CurrentAnswer IsNot Nothing _
                    AndAlso oBevelQuestion.CurrentAnswer.Visible _
                    AndAlso oBevelQuestion.CurrentAnswer.BackendName <> "Standard Bevel" Then
                        ' This keeps a leading comma out when no size text was built.
                        If sTemp <> "" Then sTemp = sTemp & ", "
                        sTemp = sTemp & oBevelQuestion.CurrentAnswer.DisplayName & " Bottom Bevel"
                    End If
                End If

                ' Check for valid Extend Jambliner values that are not default
                Dim oJambLinerQuestion As Dimension = oWindowList(iWin).Dimensions("Extend Jambliner")
                ' Jambliner text needs the same visibility checks, and an answer other than "No".
                ' It reads "Extend Jambliner " followed by the answer's display name.
                If oJambLinerQuestion IsNot Nothing Then
                    If oJambLinerQuestion.Visible _
                    AndAlso oJambLinerQuestion.CurrentAnswer IsNot Nothing _
                    AndAlso oJambLinerQuestion.CurrentAnswer.Visible _
                    AndAlso oJambLinerQuestion.CurrentAnswer.BackendName <> "No" Then
                        If sTemp <> "" Then sTemp = sTemp & ", "
                        sTemp = sTemp & "Extend Jambliner " & oJambLinerQuestion.CurrentAnswer.DisplayName
                    End If
                End If

                ' ------------------------------------------------------------------
                ' Finally, pull the pieces together and attach the subdescription.
                ' ------------------------------------------------------------------
                Dim oSubDescription = New clsSubDescription
                ' The sub-description is added even with an empty Desc. ID and Unique_IDs both
                ' carry the window's VisualIndicator.
                With oSubDescription
                    .Desc = sTemp
                    .ID = oWindowList(iWin).VisualIndicator
                    .Unique_IDs = oWindowList(iWin).VisualIndicator
                End With
                oDescGroup.SubDescList.add(oSubDescription)

            End If ' End of test to see if the unit is a wrapping corenr... if so do not print dimensions.
        Next

        '-------------------------------------------------------------------------------------------------------
        'We do not want individual dimensions to show on the ShortDescription if
        'the item has an associated wrapping.  This is just how the customer/factory wants it to be seen.
        '-------------------------------------------------------------------------------------------------------
        Dim bHasLeftRightOrFBMulls As Boolean = False
        For Each oWindow In oWindowList
            If oWindow.ProductConfiguration = ProductConfigurations.Cornered _
            Or oWindow.ProductConfiguration = ProductConfigurations.Cornered Then
                bHasLeftRightOrFBMulls = True
                Exit For
            End If

            ' A single mull on any side of any listed window is enough. The loop stops at the
            ' first match.
            If oWindow.LeftMulls.Count > 0 _
            Or oWindow.RightMulls.Count > 0 _
            Or oWindow.TopMulls.Count > 0 _
            Or oWindow.BottomMulls.Count > 0 Then
                bHasLeftRightOrFBMulls = True
                Exit For
            End If
        Next

        Dim bHasIndividualWindowsToPrint As Boolean = False
        ' This is set only when the common's wrapping group has a visible "Overall Frame Width"
        ' question. A missing group or a hidden question leaves it False.
        If SourceCommon.WrappingQuestionGroups IsNot Nothing Then
            Dim oOverallQG As QuestionGroup = SourceCommon.WrappingQuestionGroups("Overall Dimensions")
            If oOverallQG IsNot Nothing Then
                Dim oOverallWidthQ As Question = oOverallQG.Questions("Overall Frame Width")
                If oOverallWidthQ IsNot Nothing Then
                    If oOverallWidthQ.Visible Then bHasIndividualWindowsToPrint = True
                End If
            End If
        End If

        ' The short-description entry is dropped only when all of these hold: no listed window is
        ' cornered or has mulls, overall frame width is visible, and the common has windows of its
        ' own. The linked-window path therefore never hides it.
        If bHasLeftRightOrFBMulls = False And _
            bHasIndividualWindowsToPrint = True And _
            SourceCommon.Windows.Count > 0 Then

            Dim iActiveGroupingCount As Integer = 0
            ' At least one listed window must also pass the wrapping-dimensions lookup, so that
            ' the overall sizes appear in its place.
            For Each oWindow In oWindowList
                ' Ensure that the individuals are only counted if used.
                If DescBuild_ReturnUnitType_AttrLookup(oWindow, "DescBuild_WrappingDimensions") = "True" Then iActiveGroupingCount += 1
            Next

            ' If a valid grouping of dimensions exists on the linear product then grab the info.
            If iActiveGroupingCount > 0 Then
                With oDescGroup
                    ' The group is still built and added below. Only its appearance in the line
                    ' item's short description is turned off.
                    .AddToLineItemShortDescription = False
                End With
            End If

        End If

        ' ------------------------------------------------------------------
        ' Finalize the StepTen clean up and add to the Description List.
        ' ------------------------------------------------------------------
        oDescGroup = Desc_RemoveDuplicates(SourceCommon, DescriptionClass, oDescGroup)
        oDescGroup = Desc_FormatGroupDescription(SourceCommon, DescriptionClass, oDescGroup)
        ' The group is always added, even with no windows listed or only corner sections.
        DescGroupList.Add(oDescGroup)
    End Sub


#End Region

End Class
