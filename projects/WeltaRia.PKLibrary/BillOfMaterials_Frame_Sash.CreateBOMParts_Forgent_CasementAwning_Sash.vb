' Builds the sash bill of materials for a casement or awning unit, adding parts to oAssembly. Each
' rotated segment adds a vinyl rail or stile. It then adds either a two-piece glazing bead (a gray
' receptor plus a pine cover) when the upcharge condition holds, or a one-piece vinyl bead, and
' fixed sash clips for picture or stationary units. After the loop it adds glass shims. For
' complete-unit and sash-only orders it copies the shim, bead and clip parts into a "Sash Cut
' Parts" subassembly with nested bead and clip groups. One instruction list, which this method
' never clears, is passed to every part call, so each part also receives every instruction added
' for the parts before it.
Imports WeltaRia
Imports TormeVex

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary

#Region "Fixed Frame Sash"

#Region "Casement/Awning Sash Components"
    ''' <summary>
    ''' oSegs is passed ByVal, so reassigning it to the rotated array below changes only the local
    ''' reference. The caller's array variable still points at its own array.
    ''' </summary>
    Private Sub CreateBOMParts_Forgent_CasementAwning_Sash(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oSegs() As CompSegment)

        '***************VSA TIE IN********************
        Dim oCommon As VSACommon = oWindow.ParentCommon

        '******************VSA SCRIPT HERE********************
        Dim oInstructions As New MultilevelBomInstructionList
        ' Read once and passed to every CreatePartByLookup call: the fixed sash clips and the
        ' glass shim.
        Dim strProductSequnceCode As String = CustomString("ReturnProductSequenceCodeSash", oWindow.ParentCommon, oWindow)
        ' Read from the first window of the shared common object, not from oWindow. It can be
        ' refilled later from "Replacement Component Part Type" when it comes back empty.
        Dim strComponentPartType As String = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", _
                                                                      "Component Part Type", True)
        Dim strProductName As String = CustomString("ReturnWindowProductName", Nothing, oWindow)
        Dim strVintage As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True)
        ' If oWindow belongs to no frame group, iCurrUnitIndex stays 0, so the mull check below
        ' uses the first group.
        Dim lUnitList As New WindowList
        Dim iCurrUnitIndex As Integer = 0
        Dim oFrameGroupCollection As FrameGroupCollection = GetCommonFrameGroups(oWindow)
        Dim iFrameGroupCount As Integer = 0
        Dim bCheck As Boolean = False
        ' Finds the zero-based index of the frame group that contains oWindow. For example, a
        ' match in the third group gives iFrameGroupCount 3 and index 2. Exit For leaves only the
        ' inner loop, so if the window appeared in several groups, the last one would win.
        If Not oFrameGroupCollection Is Nothing AndAlso oFrameGroupCollection.Count > 0 Then
            For Each fgrp As FrameGroup In oFrameGroupCollection
                iFrameGroupCount += 1
                For Each oUnit As AWindow In fgrp.WIDs
                    If oUnit Is oWindow Then
                        iCurrUnitIndex = iFrameGroupCount - 1
                        lUnitList = fgrp.WIDs
                        Exit For
                    End If
                Next
            Next
        Else
            ' With no frame groups, the unit list holds only this window, and no mulls are found.
            lUnitList.Add(oWindow)
        End If
        Dim tMulls As New MullList

        ' The group at the chosen index is read only when the collection is non-empty. This keeps
        ' the indexer from running on an empty collection.
        If Not oFrameGroupCollection Is Nothing AndAlso oFrameGroupCollection.Count > 0 AndAlso Not oFrameGroupCollection(iCurrUnitIndex) Is Nothing _
            AndAlso oFrameGroupCollection(iCurrUnitIndex).Mulls.Count > 0 Then
            tMulls = oFrameGroupCollection(iCurrUnitIndex).Mulls
        End If

        ' bCheck marks a mulled frame group. It selects the smaller head and sill deductions
        ' further down, for example -0.766 instead of -0.891 on the rail.
        If tMulls.Count > 0 Then
            bCheck = True
        End If

        ' Only the first "Glass" subunit is used. With none, Nothing is passed to the color
        ' instruction helper.
        Dim oGlassAssembly As AWindow = Nothing
        For Each oGlassUnit As AWindow In CommonConstants.FindSubUnits(oWindow, "Glass")
            oGlassAssembly = oGlassUnit
            Exit For
        Next

        ' Add instructions for color
        Call AddSpeciesFinishAssemblyInstructions_WindowSash(oGlassAssembly, oAssembly)

        ' Single-letter hinging codes are expanded for descriptions and instructions. Any other
        ' value passes through unchanged, and an empty answer stays empty, which later forces the
        ' "No Film" color.
        Dim strSashHinging As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
        Dim strSashHingingDesc As String = strSashHinging
        If strSashHingingDesc = "L" Then strSashHingingDesc = "Left"
        If strSashHingingDesc = "R" Then strSashHingingDesc = "Right"
        If strSashHingingDesc = "S" Then strSashHingingDesc = "Stationary"
        If strSashHingingDesc = "V" Then strSashHingingDesc = "Venting"
        Dim strProduct As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)

        ' Get sash finish colors.  Interior and exterior will be different.
        Dim tIntColorFinishInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True)
        ' Exterior and interior finish records feed both the film lookup and the glazing bead
        ' color lookup.
        Dim tExtColorFinishInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True)

        ' Determine how this part should be managed by inventory
        Dim strFilmDescription As String = ""
        ' "No Film" is chosen when the vintage is non-empty and is neither of the two listed
        ' values, or when the sash is stationary or has no hinging. For example, an empty vintage
        ' with hinging "L" (Left) takes the "Film" branch. The tests use And/Or, which evaluate
        ' every operand.
        If (strVintage <> "#1019" And strVintage <> "#320" And strVintage <> "") Or (strSashHingingDesc = "" Or strSashHingingDesc = "Stationary") Then
            strFilmDescription = CreateBOMParts_ForgentColor_LookUp(tExtColorFinishInfo, tIntColorFinishInfo, "Film | Base Color | No Film")
        Else
            strFilmDescription = CreateBOMParts_ForgentColor_LookUp(tExtColorFinishInfo, tIntColorFinishInfo, "Film | Base Color | Film")
        End If
        Dim strGlazingBeadColor As String = ""

        ' The interior sash color and finish give the glazing bead color when the two-piece
        ' upcharge bead is used.
        Dim strBaseColorForGB As String = GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True).Color
        Dim strBaseFinishForGB As String = GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True).Finish

        Dim bIsUpCharge As Boolean = False

        Dim strGlassBeadType As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glazing Bead", True)
        ' And and AndAlso bind tighter than Or. The test is therefore true for a Casement or
        ' Awning product name with a "Pine" bead, or for a model containing "Glastra/Wood" with no
        ' bead answer.
        If ((strProductName.Contains("Casement") Or strProductName.Contains("Awning")) AndAlso strGlassBeadType = "Pine") _
            Or (strProduct.Contains("Glastra/Wood") And strGlassBeadType = "") Then
            bIsUpCharge = True
        End If

        ' With the upcharge, the bead cover takes the interior sash color and finish, for example
        ' a color "White" and a finish "Paint" give "White Paint".
        If bIsUpCharge = True Then
            strGlazingBeadColor = strBaseColorForGB & " " & strBaseFinishForGB
        Else
            ' Strips the " Glastra" suffix. Cloud and Sahara are used directly. Other beads,
            ' unless the model is exactly "Glastra" or the bead is blank, get a three-part name:
            ' "Midnight Glastra" becomes "Midnight | Sahara | Midnight".
            Select Case strGlassBeadType
                Case "Cloud Glastra"
                    strGlassBeadType = "Cloud"
                Case "Sahara Glastra"
                    strGlassBeadType = "Sahara"
                Case "Midnight Glastra"
                    strGlassBeadType = "Midnight"
                Case "Bronze Glastra"
                    strGlassBeadType = "Bronze"
            End Select
            If strGlassBeadType = "Cloud" Or strGlassBeadType = "Sahara" Then
                strGlazingBeadColor = strGlassBeadType
            ElseIf strProduct = "Glastra" Or strGlassBeadType = "" Then
                strGlazingBeadColor = CreateBOMParts_ForgentColor_LookUp(tExtColorFinishInfo, tIntColorFinishInfo, "Base Color | Film")
            Else
                strGlazingBeadColor = strGlassBeadType & " | Sahara | " & strGlassBeadType
            End If
        End If

        Dim strExtFinish As String = GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True).Finish

        Dim strPaintColor As String = ""

        ' Picture units get fixed sash clips on every segment, the same as stationary hinging.
        Dim bIsPicture As Boolean = False
        If strProductName.Contains("Picture") = True Then bIsPicture = True

        '*** SQL Part Lookup ID ***
        Dim strSQL_PartLookupID As String = ""
        Dim strSashLiteInvMgtDesc As String = ""
        Dim strPartSizes As String = ""
        Dim strPartSizesSash As String = ""
        Dim strInvMgtDesc As String = ""

        ' The cut-length variables live outside the segment loop. Head and sill segments set only
        ' the "2" pair, and side segments set only the SS/Sash pair. Both pairs are passed to
        ' every settings call, so the other pair keeps whatever an earlier part or segment left in
        ' it.
        Dim nInvMgtCutLength As Single = 0.0F
        Dim nInvMgtQuantity As Single = 0.0F
        Dim tGeoBOMSetting As CompSettings = Nothing
        Dim nOrderQuantity As Single = 0.0F
        Dim nInvMgtQty As Single = 0.0F
        Dim nSashWidth As Single = 0.0F
        Dim nSashHeight As Single = 0.0F
        Dim nInvMgtCutLengthR As Single = 0.0F
        Dim nInvMgtCutLengthSS As Single = 0.0F
        Dim nInvMgtCutLength2 As Single = 0.0F
        Dim nInvMgtCutLengthSash As Single = 0.0F
        Dim nInvMgtCutLengthSash2 As Single = 0.0F

        ' Segment order matters because of the carried-over cut lengths above. The rotated array
        ' is also the one passed to every CreatePart call.
        oSegs = RotateCompSegments(oSegs)

        For Each oSeg As CompSegment In oSegs
            'Orientation
            Dim strOrientation As String = oSeg.Orientation.ToString
            '**********

            Dim strOrientationDescription As String = ""
            ' Only the four orientations named here get a description. Any other orientation gets
            ' an empty "Orientation" instruction.
            Select Case strOrientation
                Case "Head", "Sill"
                    strOrientationDescription = "Horizontal"
                Case "LeftSide", "RightSide"
                    strOrientationDescription = "Vertical"
            End Select

            '***********************************************
            'Sash Rail
            strSQL_PartLookupID = "MW001"
            ' Rail deductions: head and sill take -0.766 when mulled and -0.891 otherwise, and
            ' stiles always take -0.891. The "Rail" name set here is replaced by the Select below
            ' before it is used.
            If strOrientation = "Head" Or strOrientation = "Sill" Then
                strPartSizes = "Rail"
                If bCheck Then
                    nInvMgtCutLength2 = -0.766F
                    nInvMgtCutLengthSash2 = -0.766F
                Else
                    nInvMgtCutLength2 = -0.891F
                    nInvMgtCutLengthSash2 = -0.891F
                End If
            ElseIf strOrientation = "LeftSide" Or strOrientation = "RightSide" Then
                strPartSizes = "Stile"
                nInvMgtCutLengthSS = -0.891F
                nInvMgtCutLengthSash = -0.891F
            End If
            '***********************************************

            oInstructions.Add(New MultilevelBomInstruction("Color", strFilmDescription))
            ' These two instructions go onto the shared list, so every later part in this call
            ' also carries them.
            oInstructions.Add(New MultilevelBomInstruction("Orientation", strOrientationDescription))

            ' Gives the final part name: "Top Rail" for head, "Bottom Rail" for sill, "Stile" for
            ' both sides.
            Select Case strOrientation
                Case "Head"
                    strPartSizes = "Top Rail"
                Case "Sill"
                    strPartSizes = "Bottom Rail"
                Case "LeftSide", "RightSide"
                    strPartSizes = "Stile"
            End Select
            'Set the part description that will be used in the BOM.
            strInvMgtDesc = BOM_CreatePartDescription(strPartSizes, "", strFilmDescription, "", False)

            'Specify the default instance setting.
            CreatePartGeoBOM_GetCompSettings(0.0F, 0.0F, 0.0F, 0.0F, nInvMgtCutLengthSS, nInvMgtCutLength2, nInvMgtCutLengthSash, nInvMgtCutLengthSash2, _
                                             "", "", "", "", "", "", "", "", "", "", "", "", "", "", tGeoBOMSetting)

            'Create the part.
            CreatePartGeoBOM_CreatePart(strInvMgtDesc, strSQL_PartLookupID, "Vinyl Extrusion", strPartSizes, 0.0F, tGeoBOMSetting, oCommon.Windows(0), _
                          oAssembly, oSegs, oSeg, oInstructions)

            '*** New Gray Glazing Bead vs. Wood part ***

            If bIsUpCharge = True Then
                ' Two-piece bead, part one: the gray vinyl receptor. Head and sill deduct 2.6795
                ' when mulled and 2.922 otherwise, and the sides deduct 2.1095.
                strSQL_PartLookupID = "MW020"
                strPartSizes = "Glazing Bead Receptor"
                strPartSizesSash = "Vinyl Extrusion"

                ' Side segments change only the SS/Sash pair here. The head/sill pair still holds
                ' the values from the rail step of an earlier segment.
                If strOrientation = "Head" Or strOrientation = "Sill" Then
                    'Glazing Bead
                    If bCheck Then
                        nInvMgtCutLength2 = -2.6795F
                        nInvMgtCutLengthSash2 = -2.6795F
                    Else
                        nInvMgtCutLength2 = -2.922F
                        nInvMgtCutLengthSash2 = -2.922F
                    End If
                ElseIf strOrientation = "LeftSide" Or strOrientation = "RightSide" Then
                    'Glazing Bead
                    nInvMgtCutLengthSS = -2.1095F
                    ' Unlike the other parts, the receptor description gets the raw orientation
                    ' value (for example "LeftSide") instead of Horizontal or Vertical.
                    nInvMgtCutLengthSash = -2.1095F
                End If

                'Set the part description that will be used in the BOM.
                strInvMgtDesc = BOM_CreatePartDescription(strPartSizes, "", "Gray", strOrientation, False)

                ' Color "Gray" is added after the earlier film color instruction, so this part
                ' carries both Color entries.
                oInstructions.Add(New MultilevelBomInstruction("Color", "Gray"))
                oInstructions.Add(New MultilevelBomInstruction("Orientation", strOrientationDescription))
                oInstructions.Add(New MultilevelBomInstruction("Hinging", strSashHingingDesc))

                'Specify the default instance setting.
                CreatePartGeoBOM_GetCompSettings(0.0F, 0.0F, 0.0F, 0.0F, nInvMgtCutLengthSS, nInvMgtCutLength2, nInvMgtCutLengthSash, nInvMgtCutLengthSash2, _
                                                 "", "", "", "", "", "", "", "", "", "", "", "", "", "", tGeoBOMSetting)

                'Create the part. 
                CreatePartGeoBOM_CreatePart(strInvMgtDesc, strSQL_PartLookupID, strPartSizesSash, strPartSizes, 0.0F, tGeoBOMSetting, oCommon.Windows(0), _
                                                      oAssembly, oSegs, oSeg, oInstructions)


                ' The fallback is read only while the value is empty. Once it is filled, later
                ' segments and parts skip the lookup.
                If strComponentPartType = "" Then strComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)

                ' For a glazing-bead replacement order the same part is created a second time.
                ' When creation reports success, the last entry in oAssembly.Parts is taken as the
                ' new part and receives the component-part instructions plus its own color,
                ' orientation and hinging.
                If strComponentPartType = "Glazing Bead" Then
                    If CreatePartGeoBOM_CreatePart(strInvMgtDesc, strSQL_PartLookupID, strPartSizesSash, strPartSizes, 0.0F, tGeoBOMSetting, oCommon.Windows(0), _
                                                  oAssembly, oSegs, oSeg, oInstructions) Then
                        Dim oBOMPart As MultilevelBomPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                        AddComponentPartsInstructions_GlazingBead(oBOMPart, oAssembly)
                        oBOMPart.Instructions.Add(New MultilevelBomInstruction("Color", "Gray"))
                        oBOMPart.Instructions.Add(New MultilevelBomInstruction("Orientation", strOrientationDescription))
                        oBOMPart.Instructions.Add(New MultilevelBomInstruction("Hinging", strSashHingingDesc))
                    End If
                End If


                '*** SQL Part Lookup ID ***
                strSQL_PartLookupID = "1124"
                ' Two-piece bead, part two: the pine wood cover, in the bead color chosen above.
                ' Head and sill deduct 2.5 when mulled and 2.625 otherwise, and the sides deduct
                ' 2.1095, the same as the receptor.
                strPartSizes = "Glazing Bead Cover"
                strPartSizesSash = "Wood Part"

                If strOrientation = "Head" Or strOrientation = "Sill" Then
                    'Glazing Bead Cover
                    If bCheck Then
                        nInvMgtCutLength2 = -2.5F
                        nInvMgtCutLengthSash2 = -2.5F
                    Else
                        nInvMgtCutLength2 = -2.625F
                        nInvMgtCutLengthSash2 = -2.625F
                    End If
                ElseIf strOrientation = "LeftSide" Or strOrientation = "RightSide" Then
                    'Glazing Bead
                    nInvMgtCutLengthSS = -2.1095F
                    nInvMgtCutLengthSash = -2.1095F
                End If

                'Set the part description that will be used in the BOM.
                strInvMgtDesc = BOM_CreatePartDescription(strPartSizes, "", strGlazingBeadColor, strOrientationDescription, False)

                ' The Species "Pine" instruction is added only for the cover. Because of the
                ' shared list, it also reaches the clip parts that follow.
                oInstructions.Add(New MultilevelBomInstruction("Color", strGlazingBeadColor))
                oInstructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                oInstructions.Add(New MultilevelBomInstruction("Orientation", strOrientationDescription))
                oInstructions.Add(New MultilevelBomInstruction("Hinging", strSashHingingDesc))
                'Specify the default instance setting.
                CreatePartGeoBOM_GetCompSettings(0.0F, 0.0F, 0.0F, 0.0F, nInvMgtCutLengthSS, nInvMgtCutLength2, nInvMgtCutLengthSash, nInvMgtCutLengthSash2, _
                                                 "", "", "", "", "", "", "", "", "", "", "", "", "", "", tGeoBOMSetting)

                'Create the part. 
                CreatePartGeoBOM_CreatePart(strInvMgtDesc, strSQL_PartLookupID, strPartSizesSash, strPartSizes, 0.0F, tGeoBOMSetting, oCommon.Windows(0), _
                                                      oAssembly, oSegs, oSeg, oInstructions)


                ' The same replacement-order duplication as for the receptor, with the cover's
                ' color and Pine species added to the duplicate.
                If strComponentPartType = "" Then strComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)

                If strComponentPartType = "Glazing Bead" Then
                    If CreatePartGeoBOM_CreatePart(strInvMgtDesc, strSQL_PartLookupID, strPartSizesSash, strPartSizes, 0.0F, tGeoBOMSetting, oCommon.Windows(0), _
                                                  oAssembly, oSegs, oSeg, oInstructions) Then
                        Dim oBOMPart As MultilevelBomPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                        AddComponentPartsInstructions_GlazingBead(oBOMPart, oAssembly)
                        oBOMPart.Instructions.Add(New MultilevelBomInstruction("Color", strGlazingBeadColor))
                        oBOMPart.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                        oBOMPart.Instructions.Add(New MultilevelBomInstruction("Orientation", strOrientationDescription))
                        oBOMPart.Instructions.Add(New MultilevelBomInstruction("Hinging", strSashHingingDesc))

                    End If
                End If
            Else
                '*** Gray One Piece Glazing Bead vs. Wood part ***
                strSQL_PartLookupID = "MW040"
                '*** One Piece Glazing Bead
                '*** Description for Inventory Mgt ***
                strPartSizes = "Glazing Bead"
                ' One-piece bead. Head and sill deduct 2.0 when mulled. Otherwise, and on the
                ' sides, the deduction is 2.125 when the interior ColorFinish contains "Film" and
                ' 2.1095 when it does not.
                strPartSizesSash = "Vinyl Extrusion"
                If strOrientation = "Head" Or strOrientation = "Sill" Then
                    'Glazing Bead
                    If bCheck Then
                        nInvMgtCutLength2 = -2.0F
                        nInvMgtCutLengthSash2 = -2.0F
                    Else
                        If tIntColorFinishInfo.ColorFinish.Contains("Film") Then
                            nInvMgtCutLength2 = -2.125F
                            nInvMgtCutLengthSash2 = -2.125F
                        Else
                            nInvMgtCutLength2 = -2.1095F
                            nInvMgtCutLengthSash2 = -2.1095F
                        End If

                    End If

                ElseIf strOrientation = "LeftSide" Or strOrientation = "RightSide" Then
                    'Glazing Bead
                    If tIntColorFinishInfo.ColorFinish.Contains("Film") Then
                        nInvMgtCutLengthSS = -2.125F
                        nInvMgtCutLengthSash = -2.125F
                    Else
                        nInvMgtCutLengthSS = -2.1095F
                        nInvMgtCutLengthSash = -2.1095F
                    End If

                End If


                'Set the part description that will be used in the BOM.
                strInvMgtDesc = BOM_CreatePartDescription(strPartSizes, "", strGlazingBeadColor, strOrientationDescription, False)

                ' The one-piece bead uses the same color as the cover would, whether it came from
                ' the Glastra name mapping or from the color lookup.
                oInstructions.Add(New MultilevelBomInstruction("Color", strGlazingBeadColor))
                oInstructions.Add(New MultilevelBomInstruction("Orientation", strOrientationDescription))
                oInstructions.Add(New MultilevelBomInstruction("Hinging", strSashHingingDesc))

                'Specify the default instance setting.
                CreatePartGeoBOM_GetCompSettings(0.0F, 0.0F, 0.0F, 0.0F, nInvMgtCutLengthSS, nInvMgtCutLength2, nInvMgtCutLengthSash, nInvMgtCutLengthSash2, _
                                                 "", "", "", "", "", "", "", "", "", "", "", "", "", "", tGeoBOMSetting)

                'Create the part. 
                CreatePartGeoBOM_CreatePart(strInvMgtDesc, strSQL_PartLookupID, strPartSizesSash, strPartSizes, 0.0F, tGeoBOMSetting, oCommon.Windows(0), _
                                                      oAssembly, oSegs, oSeg, oInstructions)

                ' The same replacement-order duplication as in the two-piece branch. Only the part
                ' made with lookup ID MW040 is duplicated here.
                If strComponentPartType = "" Then strComponentPartType = GetQuestionCurrentBackEndValue(oCommon.Windows(0), "Unit", "Replacement Component Part Type", True)

                If strComponentPartType = "Glazing Bead" Then
                    If CreatePartGeoBOM_CreatePart(strInvMgtDesc, strSQL_PartLookupID, strPartSizesSash, strPartSizes, 0.0F, tGeoBOMSetting, oCommon.Windows(0), _
                                                  oAssembly, oSegs, oSeg, oInstructions) Then
                        Dim oBOMPart As MultilevelBomPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                        AddComponentPartsInstructions_GlazingBead(oBOMPart, oAssembly)
                        oBOMPart.Instructions.Add(New MultilevelBomInstruction("Color", strGlazingBeadColor))
                        oBOMPart.Instructions.Add(New MultilevelBomInstruction("Orientation", strOrientationDescription))
                        oBOMPart.Instructions.Add(New MultilevelBomInstruction("Hinging", strSashHingingDesc))
                    End If
                End If
            End If
            '***********************************************

            If bIsPicture = True Or strSashHinging = "S" Then
                'Fixed Sash Clip
                'Get the part size.
                strPartSizes = "Fixed Sash Clip"

                ' The clip is added once per segment as a 3-inch length with quantity 2, so a
                ' four-segment sash gets four clip parts totalling eight clips. The color is
                ' always Cloud.
                strSQL_PartLookupID = "MW007"

                'Sash Clip Length
                nInvMgtCutLength = 3.0F

                'Sash Clip Quantity
                nInvMgtQuantity = 2.0F

                'Specify the geo-parametric instance settings.
                oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(nInvMgtCutLength)))
                oInstructions.Add(New MultilevelBomInstruction("Quantity", CStr(nInvMgtQuantity)))
                oInstructions.Add(New MultilevelBomInstruction("Orientation", strOrientationDescription))

                oInstructions.Add(New MultilevelBomInstruction("Color", "Cloud"))

                'Set the part description that will be used in the BOM.
                strInvMgtDesc = BOM_CreatePartDescription(strPartSizes, "", "Cloud", strOrientationDescription, False)

                ' The lookup ID is passed twice, once in each of the two ID positions. Quantity
                ' and color are given directly here rather than through the geo-BOM settings.
                CreatePartByLookup(oAssembly, "Vinyl Component", strSQL_PartLookupID, strSQL_PartLookupID, strInvMgtDesc, nInvMgtQuantity, "Cloud", strPartSizes, strProductSequnceCode, oInstructions, Nothing)
            End If
        Next

        ' The glass shim is added once per sash, after all segments, as 8 pieces of 4-inch length.
        ' It uses its own fixed ID in the second ID position.
        strPartSizes = "Glass Shim"
        strSQL_PartLookupID = "BDHMW"
        'Set the part description that will be used in the BOM.
        strInvMgtDesc = BOM_CreatePartDescription(strPartSizes, "", "", "", False)

        'Specify the geo-parametric instance settings.
        nInvMgtCutLength = 4.0F
        ' Cut length and quantity go in both as instructions and as the quantity argument.
        nInvMgtQuantity = 8.0F

        'Mark the parts as included in the sash items.
        oInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
        oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(nInvMgtCutLength)))
        oInstructions.Add(New MultilevelBomInstruction("Quantity", CStr(nInvMgtQuantity)))
        CreatePartByLookup(oAssembly, "Vinyl Component", strSQL_PartLookupID, "1100000241", strInvMgtDesc, _
                           nInvMgtQuantity, "", strPartSizes, strProductSequnceCode, oInstructions, Nothing)

        Dim strUnitType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
        ' One shared instruction instance tags every part that has been copied into a subassembly.
        Dim oAssemblyInstruction As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
        ' The sash cut-parts grouping is built only for complete units and sash-only orders. Other
        ' unit types keep the flat part list.
        If strUnitType = "Complete Unit" Or strUnitType = "Sash Only" Then

            Dim oSubAssembly As MultilevelBom
            Dim oSubsubAssembly As MultilevelBom
            oSubAssembly = New MultilevelBom("Sash Cut Parts", 1.0F)
            For Each oPart As MultilevelBomPart In oAssembly.Parts
                Dim oNewPart As MultilevelBomPart
                ' The description match is by substring. "Glazing Bead" covers the receptor, the
                ' cover and the one-piece bead, and "Clip" covers the fixed sash clip. Copies go
                ' into the subassembly and the originals are tagged for removal.
                If oPart.Description.Contains("Glass Shim") Or oPart.Description.Contains("Glazing Bead") Or oPart.Description.Contains("Clip") Then
                    oNewPart = New MultilevelBomPart()
                    oNewPart = CopyBOMParts(oNewPart, oPart)
                    oSubAssembly.Parts.Add(oNewPart)
                    oPart.Instructions.Add(oAssemblyInstruction)
                End If
            Next
            ' An empty subassembly is not attached. When attached, it inherits the parent's "Is
            ' Subunit Included" value if the parent has one.
            If oSubAssembly.Parts.Count > 0 Then
                oAssembly.Add(oSubAssembly)
                If Not oAssembly.Instructions("Is Subunit Included") Is Nothing Then
                    AddNewAssembyInstruction(oSubAssembly, "Is Subunit Included", oAssembly.Instructions("Is Subunit Included").Value)
                End If
            End If

            ' The nested groups are filled from the copies in "Sash Cut Parts", not from the
            ' top-level parts. Each copy moved down is tagged for removal there, and the new copy
            ' is flagged with BOM_AddAssemblyForPart.
            oSubsubAssembly = New MultilevelBom("Glazing Bead", 1.0F)
            For Each oPart As MultilevelBomPart In oSubAssembly.Parts
                Dim oNewPart As MultilevelBomPart
                If oPart.Description.Contains("Glazing Bead Cover") = True Or _
                    oPart.ID = "MW040" Then
                    oNewPart = New MultilevelBomPart()
                    oNewPart = CopyBOMParts(oNewPart, oPart)
                    oSubsubAssembly.Parts.Add(oNewPart)
                    oPart.Instructions.Add(oAssemblyInstruction)
                    oNewPart.Instructions.Add(New MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                End If
            Next
            ' A nested group is attached only when it holds parts, and it takes "Is Subunit
            ' Included" from "Sash Cut Parts" when that instruction exists.
            If oSubsubAssembly.Parts.Count > 0 Then
                oSubAssembly.Add(oSubsubAssembly)
                If Not oSubAssembly.Instructions("Is Subunit Included") Is Nothing Then
                    AddNewAssembyInstruction(oSubsubAssembly, "Is Subunit Included", oSubAssembly.Instructions("Is Subunit Included").Value)
                End If
            End If

            ' The receptor gets its own nested group. This is only possible on the two-piece path,
            ' since only that path creates receptor parts.
            oSubsubAssembly = New MultilevelBom("Glazing Bead Receptor", 1.0F)
            For Each oPart As MultilevelBomPart In oSubAssembly.Parts
                Dim oNewPart As MultilevelBomPart
                If oPart.Description.Contains("Glazing Bead Receptor") = True Then
                    oNewPart = New MultilevelBomPart()
                    oNewPart = CopyBOMParts(oNewPart, oPart)
                    oSubsubAssembly.Parts.Add(oNewPart)
                    oPart.Instructions.Add(oAssemblyInstruction)
                    oNewPart.Instructions.Add(New MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                End If
            Next
            If oSubsubAssembly.Parts.Count > 0 Then
                oSubAssembly.Add(oSubsubAssembly)
                If Not oSubAssembly.Instructions("Is Subunit Included") Is Nothing Then
                    AddNewAssembyInstruction(oSubsubAssembly, "Is Subunit Included", oSubAssembly.Instructions("Is Subunit Included").Value)
                End If
            End If

            ' Clips go into their own nested group. Unlike the two bead groups, this one is not
            ' given an "Is Subunit Included" instruction.
            oSubsubAssembly = New MultilevelBom("Fixed Sash Clip Sash", 1.0F)
            For Each oPart As MultilevelBomPart In oSubAssembly.Parts
                Dim oNewPart As MultilevelBomPart
                If oPart.Description.Contains("Fixed Sash Clip") = True Then
                    oNewPart = New MultilevelBomPart()
                    oNewPart = CopyBOMParts(oNewPart, oPart)
                    oSubsubAssembly.Parts.Add(oNewPart)
                    oPart.Instructions.Add(oAssemblyInstruction)
                    oNewPart.Instructions.Add(New MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                End If
            Next
            If oSubsubAssembly.Parts.Count > 0 Then
                oSubAssembly.Add(oSubsubAssembly)
            End If
        End If

        ' Parts are combined only after all of them have been added and tagged. Sorting follows,
        ' so the final part order does not depend on the order in which they were created.
        Call CreatePartGeoBom_CombineGeoBomParts(oAssembly)

        'Sort the list of parts.
        oAssembly.Parts.Sort()

    End Sub
#End Region

#End Region

End Class
