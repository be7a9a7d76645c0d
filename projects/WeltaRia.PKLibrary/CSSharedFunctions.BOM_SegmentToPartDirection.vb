' Shared helpers that turn bill-of-materials data into labels, counts, assembly lookups and
' route-code lists. Segment and orientation helpers turn geometry and enum names into text. The
' loose mull counter walks a sub-mull group's mulls in order and numbers only those that get a
' mull kit. The parent-assembly lookups search Common.MultiLevelBOM first and then each window's
' MultiLevelBOM, matching by reference and recursing through child assemblies with two private
' helpers. The route-code helpers build Workstation entries, add one only when its ID is new, and
' test a list or an assembly's Routing for a name.
Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Radius is tested before geometry, so an arc whose ends share a Y value still reports
    ''' "Radius". Horizontal is tested before vertical, so a zero-length segment reports
    ''' "Horizontal". Example: start (0,10), end (50,10), no radius gives "Horizontal".
    ''' </summary>
    Public Shared Function BOM_SegmentToPartDirection(ByVal oSeg As CompSegment) As String
        Dim strPartDirection As String = ""

        If oSeg.ISRadius > 0 Then
            strPartDirection = "Radius"
        ElseIf CommonConstants.SinglesAreEqual(oSeg.StartPoint.Y, oSeg.EndPoint.Y) Then
            strPartDirection = "Horizontal"
        ElseIf CommonConstants.SinglesAreEqual(oSeg.StartPoint.X, oSeg.EndPoint.X) Then
            strPartDirection = "Vertical"
        Else
            strPartDirection = "Diagonal"
        End If

        Return strPartDirection
    End Function

    Public Shared Function BOM_SegmentToPartOrientation(ByVal oSeg As CompSegment, ByVal bShowAsTopBottom As Boolean) As String
        ' The enum member name from ToString is the input, so the labels follow the Orientation
        ' member names.
        Return BOM_SegmentToPartOrientation(oSeg.Orientation.ToString, bShowAsTopBottom)
    End Function

    ''' <summary>
    ''' Example: "SillSide" gives "Bottom" when bShowAsTopBottom is True and "Sill" otherwise.
    ''' "Side" is removed in both cases, after the Head/Sill swap.
    ''' </summary>
    Public Shared Function BOM_SegmentToPartOrientation(ByVal strSegOrientation As String, ByVal bShowAsTopBottom As Boolean) As String
        Dim strPartOrientation As String = strSegOrientation

        If bShowAsTopBottom Then
            strPartOrientation = Replace(strPartOrientation, "Head", "Top")
            strPartOrientation = Replace(strPartOrientation, "Sill", "Bottom")
        End If

        strPartOrientation = Replace(strPartOrientation, "Side", "")

        Return strPartOrientation
    End Function

    ''' <summary>
    ''' Returns True when oAssembly is one of Common's top-level assemblies or lies anywhere beneath
    ''' one. Window-level BOMs are not searched here, unlike the parent lookups below. A Nothing
    ''' Common gives False.
    ''' </summary>
    Public Shared Function BOM_CheckIfCommonLevelAssembly(ByRef Common As VSACommon, ByVal oAssembly As CommonLibrary.MultilevelBom) As Boolean
        If Common IsNot Nothing Then
            For Each oCommonLevelAssembly As CommonLibrary.MultilevelBom In Common.MultiLevelBOM
                If BOM_GetParentAssembly_IsChildValid(oCommonLevelAssembly, oAssembly) Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns the 1-based position of oSourceMull among the group's mulls that qualify for a kit,
    ''' in list order. Example: mulls A (kit), B (no kit), C (kit) give 2 for C and 0 for B.
    ''' Structural mulls are never counted. The result is 0 when the group has no windows or no mull
    ''' list, or when the source mull does not qualify.
    ''' </summary>
    Public Shared Function BOM_GetLooseMullCounter(ByVal oSMG As MullHelpers.SubMullGroup, ByVal oSourceMull As Mull) As Integer
        Dim iTrackerCounter As Integer = 0

        If oSMG IsNot Nothing AndAlso oSMG.WIDs IsNot Nothing AndAlso oSMG.WIDs.Count > 0 AndAlso oSMG.Mulls IsNot Nothing Then
            ' All answers come from the first window of the group. Field-service windows read
            ' "Replacement Item" in place of "Unit Type", and the later "Mull Kit" test uses that
            ' value.
            Dim strUnitType As String = GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "Unit", "Unit Type", True, "")
            If CC_IsFieldService(CType(oSMG.WIDs(0), Window)) Then
                strUnitType = GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "Unit", "Replacement Item", True, "")
            End If
            ' Any answer other than "No" or empty turns on a kit for every non-structural mull,
            ' but only in the branch where the unit type is not "Mull Kit".
            Dim strMullCoversLooseMulls As String = GetQuestionCurrentBackEndValue(CType(oSMG.WIDs(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Ship Factory Mulled, Mull Covers Loose", True, "")
            Dim bMullCoversLooseMulls As Boolean = False
            Dim bCreateMullKit As Boolean
            Dim bIncludeMullCoverInMullKnit As Boolean
            Dim strInteriorFramePrep As String
            Dim strCurrentInteriorMullCasing As String
            Dim oInteriorMullCasingQuestion As ExtensibleMullQuestion

            If Not (strMullCoversLooseMulls = "No" Or strMullCoversLooseMulls = "") Then
                bMullCoversLooseMulls = True
            End If

            For Each oMull As Mull In oSMG.Mulls
                bCreateMullKit = False

                If oMull.MullType <> MullTypes.Structural Then
                    ' Reset for each mull, so a cover decision for one mull never carries over to
                    ' the next.
                    bIncludeMullCoverInMullKnit = False
                    If oMull.SelectedMullOption IsNot Nothing Then
                        strInteriorFramePrep = GetQuestionCurrentBackEndValue(CType(oSMG.WIDs(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Interior Frame Prep", True, "")
                        If strInteriorFramePrep = "Include Wood Adapter for Drywall Return" Then
                            If oSMG.WIDs(0).SeriesName = "VistaLuxe Collection" Then
                                strCurrentInteriorMullCasing = ""
                                oInteriorMullCasingQuestion = oMull.QuestionsForSelectedOption("Interior Mull Casing")
                                If oInteriorMullCasingQuestion IsNot Nothing AndAlso oInteriorMullCasingQuestion.Visible AndAlso oInteriorMullCasingQuestion.CurrentAnswer IsNot Nothing AndAlso oInteriorMullCasingQuestion.CurrentAnswer.Visible Then
                                    strCurrentInteriorMullCasing = oInteriorMullCasingQuestion.CurrentAnswer.DisplayName
                                End If
                                ' Strips the wrapper text, so "Standard (5/16")" becomes 5/16" and
                                ' matches the skip value below. A hidden question or hidden answer
                                ' leaves the string empty, which is also skipped.
                                strCurrentInteriorMullCasing = Replace(strCurrentInteriorMullCasing, "Standard (", "")
                                strCurrentInteriorMullCasing = Replace(strCurrentInteriorMullCasing, ")", "")

                                If Not (strCurrentInteriorMullCasing = "" Or strCurrentInteriorMullCasing = "5/16""") Then
                                    ' The array is passed to the library function, and slots 1 and
                                    ' 2 are read back afterwards as the interior and exterior
                                    ' flags. Both start False.
                                    Dim oParams(2) As Object
                                    oParams(0) = oMull
                                    oParams(1) = False
                                    oParams(2) = False
                                    oSMG.WIDs(0).LibraryObject.RunPKLibraryClassFunction(1028, "BillOfMaterials_Wrapping", "GetMullInfo_EndsWithinMull", oParams)
                                    Dim bInteriorSegmentInsideMull As Boolean = CType(oParams(1), Boolean)
                                    Dim bExteriorSegmentInsideMull As Boolean = CType(oParams(2), Boolean)

                                    ' A cover goes into the kit unless both the interior and
                                    ' exterior segments end inside the mull.
                                    If Not (bInteriorSegmentInsideMull And bExteriorSegmentInsideMull) Then
                                        bIncludeMullCoverInMullKnit = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' For "Mull Kit" units, only a visible "Specify" answer on the visible kit
                    ' question counts. Mull-by-others, loose covers, cover-in-kit and the series
                    ' option rules below all apply only in the other branch.
                    If strUnitType = "Mull Kit" Then
                        Dim oRegularMullKitQuestion As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Include Mull Kit For This Mull")
                        If oRegularMullKitQuestion IsNot Nothing AndAlso oRegularMullKitQuestion.Visible AndAlso oRegularMullKitQuestion.CurrentAnswer IsNot Nothing AndAlso oRegularMullKitQuestion.CurrentAnswer.Visible Then
                            If oRegularMullKitQuestion.CurrentAnswerBackendName = "Specify" Then
                                bCreateMullKit = True
                            End If
                        End If
                    Else
                        If oMull.MullType = MullTypes.MI_MullbyOthers Then
                            bCreateMullKit = True
                        End If

                        If bMullCoversLooseMulls Then
                            bCreateMullKit = True
                        End If

                        If bIncludeMullCoverInMullKnit = True Then
                            bCreateMullKit = True
                        End If

                        ' For this series, any selected option whose backend name starts with
                        ' either prefix forces a kit. The next block adds a third prefix.
                        If oSMG.WIDs(0).SeriesName = "Forgent Series" Then
                            If oMull.SelectedMullOption IsNot Nothing Then
                                If oMull.SelectedMullOption.BackendName.StartsWith("Impact") Or oMull.SelectedMullOption.BackendName.StartsWith("V707") Then
                                    bCreateMullKit = True
                                End If
                            End If
                        End If

                        If oSMG.WIDs(0).SeriesName = "Forgent Series" Then
                            If oMull.SelectedMullOption IsNot Nothing Then
                                If oMull.SelectedMullOption.BackendName.StartsWith("Reinforced 1/2"" Mull") Then
                                    bCreateMullKit = True
                                End If
                            End If
                        End If

                    End If
                End If

                If bCreateMullKit Then
                    iTrackerCounter += 1

                    ' The comparison is by reference. The count is returned as soon as the source
                    ' mull is reached, so mulls after it never affect the result.
                    If oMull Is oSourceMull Then
                        Return iTrackerCounter
                    End If
                End If
            Next
        End If
        ' Reached when the source mull is absent from the group or does not qualify.
        Return 0
    End Function

    ''' <summary>
    ''' Returns the assembly whose child list directly holds oAssembly, or oAssembly itself when it
    ''' is a top-level entry. Example: top-level F holds M, which holds K. K gives M, M gives F, F
    ''' gives F. Returns Nothing when no match is found or Common is Nothing.
    ''' </summary>
    Public Shared Function BOM_GetParentAssembly(ByVal Common As VSACommon, ByVal oAssembly As CommonLibrary.MultilevelBom) As CommonLibrary.MultilevelBom
        If Common IsNot Nothing Then
            For Each oCommonLevelAssembly As CommonLibrary.MultilevelBom In Common.MultiLevelBOM
                If oCommonLevelAssembly Is oAssembly Then
                    'no change
                    Return oCommonLevelAssembly
                Else
                    Dim oTempAssembly As CommonLibrary.MultilevelBom = BOM_GetParentAssembly_FindAssembly(oCommonLevelAssembly, oAssembly)

                    If oTempAssembly IsNot Nothing Then
                        Return oTempAssembly
                    End If
                End If
            Next

            ' Window BOMs are searched only after every common-level assembly has failed to match.
            If Common.Windows IsNot Nothing AndAlso Common.Windows.Count > 0 Then
                'classified as a regular unit.
                For Each oWin As AWindow In Common.Windows
                    For Each oAssemblyPart As CommonLibrary.MultilevelBom In oWin.MultiLevelBOM
                        If oAssemblyPart Is oAssembly Then
                            Return oAssemblyPart
                        Else
                            Dim oTempAssembly As CommonLibrary.MultilevelBom = BOM_GetParentAssembly_FindAssembly(oAssemblyPart, oAssembly)

                            If oTempAssembly IsNot Nothing Then
                                Return oTempAssembly
                            End If
                        End If
                    Next
                Next
            End If

        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the top-level assembly whose subtree includes oAssembly, counting oAssembly itself.
    ''' With K under M under F, this gives F. When nothing matches, oAssembly is returned instead of
    ''' Nothing, so callers always get an assembly.
    ''' </summary>
    Public Shared Function BOM_GetParentAssembly_MainAssembly(ByVal Common As VSACommon, ByVal oAssembly As CommonLibrary.MultilevelBom) As CommonLibrary.MultilevelBom
        If Common IsNot Nothing Then
            'if there is a sub assembly (like the mull kit in the front frame) we to find the main assembly to add the route codes
            For Each oCommonLevelAssembly As CommonLibrary.MultilevelBom In Common.MultiLevelBOM

                If BOM_GetParentAssembly_IsChildValid(oCommonLevelAssembly, oAssembly) Then
                    Return oCommonLevelAssembly
                End If
            Next

            If Common.Windows IsNot Nothing AndAlso Common.Windows.Count > 0 Then
                'classified as a regular unit.
                For Each oWin As AWindow In Common.Windows
                    For Each oAssemblyPart As CommonLibrary.MultilevelBom In oWin.MultiLevelBOM
                        If BOM_GetParentAssembly_IsChildValid(oAssemblyPart, oAssembly) Then
                            Return oAssemblyPart
                        End If
                    Next
                Next
            End If

        End If
        Return oAssembly
    End Function

    ''' <summary>
    ''' Returns a level below the root only under a top-level assembly named "Mull Components". With
    ''' K under M under "Mull Components" it returns M, while K under M under F returns F. For
    ''' window BOMs it returns the first-level child that holds oAssembly. It falls back to
    ''' oAssembly when nothing matches.
    ''' </summary>
    Public Shared Function BOM_GetParentAssembly_MainSubAssembly(ByVal Common As VSACommon, ByVal oAssembly As CommonLibrary.MultilevelBom) As CommonLibrary.MultilevelBom
        If Common IsNot Nothing Then
            For Each oCommonLevelAssembly As CommonLibrary.MultilevelBom In Common.MultiLevelBOM
                If oCommonLevelAssembly Is oAssembly Then
                    'no change
                    Return oCommonLevelAssembly
                Else
                    ' IsChildValid also matches oSub itself, so a direct child of the top-level
                    ' assembly is found as well as deeper ones.
                    For Each oSub As CommonLibrary.MultilevelBom In oCommonLevelAssembly
                        If BOM_GetParentAssembly_IsChildValid(oSub, oAssembly) Then
                            If oCommonLevelAssembly.Name = "Mull Components" Then
                                Return oSub
                            Else
                                Return oCommonLevelAssembly
                            End If
                        End If
                    Next
                End If
            Next

            If Common.Windows IsNot Nothing AndAlso Common.Windows.Count > 0 Then
                'classified as a regular unit.
                For Each oWin As AWindow In Common.Windows
                    For Each oAssemblyPart As CommonLibrary.MultilevelBom In oWin.MultiLevelBOM
                        If oAssemblyPart Is oAssembly Then
                            Return oAssemblyPart
                        Else
                            For Each oAssemblyPart_Sub As CommonLibrary.MultilevelBom In oAssemblyPart
                                If BOM_GetParentAssembly_IsChildValid(oAssemblyPart_Sub, oAssembly) Then
                                    Return oAssemblyPart_Sub
                                End If
                            Next
                        End If
                    Next
                Next
            End If

        End If
        Return oAssembly
    End Function

    ''' <summary>
    ''' Depth-first search that returns the node whose immediate children include the target.
    ''' oCurrentAssembly itself is never compared, and the first match in child order wins. Returns
    ''' Nothing when the target is not below.
    ''' </summary>
    Private Shared Function BOM_GetParentAssembly_FindAssembly(ByVal oCurrentAssembly As CommonLibrary.MultilevelBom, ByVal oOriginalAssembly As CommonLibrary.MultilevelBom) As CommonLibrary.MultilevelBom
        For Each oChildAssembly As CommonLibrary.MultilevelBom In oCurrentAssembly
            If oChildAssembly Is oOriginalAssembly Then
                'no change
                Return oCurrentAssembly
            Else
                Dim oTempAssembly As CommonLibrary.MultilevelBom = BOM_GetParentAssembly_FindAssembly(oChildAssembly, oOriginalAssembly)

                If oTempAssembly IsNot Nothing Then
                    Return oTempAssembly
                End If
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' True when the target is this node or any descendant, compared by reference rather than by
    ''' name or content.
    ''' </summary>
    Private Shared Function BOM_GetParentAssembly_IsChildValid(ByVal oCurrentAssembly As CommonLibrary.MultilevelBom, ByVal oOriginalAssembly As CommonLibrary.MultilevelBom) As Boolean
        If oCurrentAssembly Is oOriginalAssembly Then
            Return True
        Else
            For Each oChildAssembly As CommonLibrary.MultilevelBom In oCurrentAssembly
                If BOM_GetParentAssembly_IsChildValid(oChildAssembly, oOriginalAssembly) Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function

    '****************START ROUTE CODE ASSIGNMENT*****************
    Public Shared Sub BOM_AddRouteCodes(ByVal oRouteCodeList As ArrayList, ByVal strRouteCodeName As String, ByVal iRouteCodeID As Integer, Optional ByVal iSequence As Integer = 0, Optional ByVal dCapacity As Double = 0)
        ' A Nothing list is ignored. The Name also serves as the Description, and LeadTime is
        ' fixed at 7.
        If oRouteCodeList IsNot Nothing Then
            Dim oRoutingCodesStruct As New CommonLibrary.Scheduling.Workstation
            oRoutingCodesStruct.Name = strRouteCodeName
            oRoutingCodesStruct.Description = strRouteCodeName
            oRoutingCodesStruct.Sequence = iSequence
            oRoutingCodesStruct.ID = iRouteCodeID
            oRoutingCodesStruct.CapacityUsed = dCapacity
            oRoutingCodesStruct.LeadTime = 7

            ' Duplicates are judged by ID only. A later call with the same ID but a different
            ' name, sequence or capacity leaves the first entry unchanged.
            If BOM_CheckRouteCodeExist(oRouteCodeList, oRoutingCodesStruct) = False Then
                oRouteCodeList.Add(oRoutingCodesStruct)
            End If
        End If
    End Sub

    Public Shared Function BOM_CheckRouteCodeExist(ByVal oRouteCodeList As ArrayList, ByVal oRouteCode As CommonLibrary.Scheduling.Workstation) As Boolean
        Dim bExists As Boolean = False

        ' Either argument being Nothing gives False. Every list item must be a Workstation, or the
        ' typed For Each fails on the cast.
        If Not oRouteCodeList Is Nothing And Not oRouteCode Is Nothing Then
            For Each oRoutingCodesStruct As CommonLibrary.Scheduling.Workstation In oRouteCodeList
                If oRouteCode.ID = oRoutingCodesStruct.ID Then
                    bExists = True
                    Exit For
                End If
            Next
        End If

        Return bExists
    End Function

    ''' <summary>
    ''' Matches by Name, not ID. Precondition: oAssembly and its Routing must not be Nothing.
    ''' </summary>
    Public Shared Function BOM_CheckRouteCodeExist(ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal strRouteCodeName As String) As Boolean
        Dim bExists As Boolean = False

        Dim oRouteCodeList As ArrayList = oAssembly.Routing

        For Each oRoutingCodesStruct As CommonLibrary.Scheduling.Workstation In oRouteCodeList
            If oRoutingCodesStruct.Name = strRouteCodeName Then
                Return True
            End If
        Next

        Return bExists
    End Function

    ''' <summary>
    ''' Same name match on a bare list. The list must not be Nothing.
    ''' </summary>
    Public Shared Function BOM_CheckRouteCodeExist(ByVal oRouteCodeList As ArrayList, ByVal strRouteCodeName As String) As Boolean
        Dim bExists As Boolean = False

        For Each oRoutingCodesStruct As CommonLibrary.Scheduling.Workstation In oRouteCodeList
            If oRoutingCodesStruct.Name = strRouteCodeName Then
                Return True
            End If
        Next

        Return bExists
    End Function

End Class
