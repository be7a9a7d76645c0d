' Builds bill-of-materials data for window frames and sashes. A frame or sash part gets its part
' code from attribute group "215", keyed on color, length and an opening finish string. A window
' list gives its rough opening size from its overall extent. Paint parts are added to an assembly:
' CreateBOMParts_Paint chooses which finishes need paint and calls CreateBOMParts_Paint_Lookup
' once per finish, and each call adds at most one part. A separate helper joins exterior and
' interior colors into a pipe-separated string, in an order set by the requested layout.
Option Explicit On

Imports WeltaRia.VSACommon
Imports TormeVex
Imports WeltaRia.VSAWrapping

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region "My Private Functions"

#Region "Get Part Code"

    ''' <summary>
    ''' Resolves a part code from group "215". The current instruction's value is the color key, the
    ''' part's "Part Length" instruction (or "0" when absent) is the length key, and the exterior
    ''' color, optionally joined with the interior color, is the opening key. The initial "-" is
    ''' always replaced by a lookup result.
    ''' </summary>
    Private Function GetFrameSashPartCode(ByVal common As AVSACommon, ByVal oPart As MultilevelBomPart, _
                                    ByVal oInstruction As MultilevelBomInstruction) As String

        Dim PartCode As String = "-"
        Dim PartName As String
        Dim CurValue As String
        CurValue = oInstruction.Value
        PartName = oPart.Description
        Dim myMilenixSeries As String
        myMilenixSeries = common.Windows(0).SeriesName.ToString

        ' A picture slider forces the product type "PictureSlider". Otherwise a product tree name
        ' containing "Transom", "Studio" or "Picture" replaces the window's own product type.
        Dim isMilenixPictureSlider As Boolean = False
        isMilenixPictureSlider = CSSharedFunctions.CC_IsPictureSlider(CType(common.Windows(0), Window))
        Dim oProductType As String
        Dim oProductTree As String
        oProductType = common.Windows(0).ProductType.ToString
        oProductTree = CSSharedFunctions.CustomString("ReturnProductTreeName", Nothing, common.Windows(0))
        If isMilenixPictureSlider Then
            oProductType = "PictureSlider"
        Else
            If oProductTree.Contains("Transom") Or oProductTree.Contains("Studio") Or oProductTree.Contains("Picture") Then
                oProductType = oProductTree
            End If
        End If
        Dim QuestionID = "Casing-Jambs-Trim"


        Dim AnswerID = "Interior Casing/Accessories"
        Dim partName_in As String = SharedFunctions.StringOf(oPart.Description)
        Dim oSeries_in As String = SharedFunctions.StringOf(common.Windows(0).SeriesName.ToString)
        Dim oProductType_in As String = SharedFunctions.StringOf(common.Windows(0).ProductType.ToString)

        ' Stays "0" when the part carries no "Part Length" instruction, so the lookup then uses
        ' "0" as length.
        Dim partLength = "0"

        Dim Color = "-"
        Dim Length = "-"
        Dim Size = "-"
        Dim Opening = "-"
        Dim Packaging = "-"

        Dim PartDesc As String

        ' The color key comes from the instruction being processed, not from the window's finish
        ' questions.
        Color = CurValue

        Length = partLength
        PartDesc = partName_in


        Dim strExteriorColor1 As String
        Dim strInteriorFinishColor1 As String
        Dim strInteriorColor As String
        ' The three back-end answers of the "Species-Finish-Color" question, read from the first
        ' window, only feed the opening key and the fallback lookup below.
        strExteriorColor1 = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Exterior Color", True) 'Finish (previously "base color")
        strInteriorFinishColor1 = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Interior Finish", True)
        strInteriorColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0), "Species-Finish-Color", "Interior Color", True)

        If oPart.Instructions("Part Length") IsNot Nothing Then
            partLength = oPart.Instructions("Part Length").Value
        End If

        PartDesc = partName_in
        Length = partLength

        ' A "Frm Sill Cover" part leaves Opening at "-", so its first lookup uses "-" rather than
        ' the exterior color.
        If partName_in = "Frm Sill Cover" Then

        Else
            Opening = strExteriorColor1
        End If
        ' Outside "Sash GB" parts and astragals, an "Interior Laminate" finish appends the
        ' interior color. For example, exterior "White" with interior color "Oak" gives
        ' "White/Oak", and a sill cover would give "-/Oak".
        If Not PartDesc.StartsWith("Sash GB") And Not PartDesc.Contains("Astragal") Then
            If strInteriorFinishColor1 = "Interior Laminate" Then
                Opening = Opening & "/" & strInteriorColor
            End If
        End If

        PartCode = CommonConstants.PK_LookupAttribute(common.Windows(0), "215", Color, Length, Opening)
        ' An empty result for the combined key retries with the exterior color alone. A second
        ' empty result is returned as is.
        If PartCode = "" Then
            PartCode = CommonConstants.PK_LookupAttribute(common.Windows(0), "215", Color, Length, strExteriorColor1)
        End If


        Return PartCode
    End Function

#End Region

    ''' <summary>Calculate Rough Opening</summary>
    Private Function CalculatRoughOpening_Teutonic(ByVal oWindowList As WindowList, ByVal strReturn As String) As Single

        ' Width is the largest EndX over all windows minus the first window's StartX, plus 0.5,
        ' and height works the same way in Y. For example, StartX 0 and a largest EndX of 36 give
        ' 36.5. An empty list gives 0.5, and any strReturn other than "Width" or "Height" falls
        ' through and returns 0.
        Dim CurrentFrameHeight As Single = 0
        Dim CurrentFrameWidth As Single = 0
        Dim RoughOpeningHeight As Single = 0
        Dim RoughOpeningWidth As Single = 0
        Dim StartXpos As Single = 0
        Dim StartYpos As Single = 0


        Dim oWindow As AWindow
        ' Only the first window's start point is read before exiting. It is not the minimum start
        ' across the list.
        For Each oWindow In oWindowList
            StartXpos = oWindow.StartX
            StartYpos = oWindow.StartY
            Exit For
        Next

        ' Maxima start at 0, so end coordinates at or below 0 never raise the extent.
        For Each oWindow In oWindowList
            If oWindow.EndX > CurrentFrameWidth Then
                CurrentFrameWidth = oWindow.EndX
            End If
            If oWindow.EndY > CurrentFrameHeight Then
                CurrentFrameHeight = oWindow.EndY
            End If
        Next

        If strReturn = "Width" Then
            RoughOpeningWidth = (CurrentFrameWidth - StartXpos) + 0.5
            Return RoughOpeningWidth
        ElseIf strReturn = "Height" Then
            RoughOpeningHeight = (CurrentFrameHeight - StartYpos) + 0.5
            Return RoughOpeningHeight
        End If

    End Function

#End Region


#Region "Paint Parts"
    ''' <summary>
    ''' Acts only on frame, sash, panel and astragal assemblies, plus "Unit" or "Sash" on
    ''' other-shape windows. One finish can add several parts: a K-Kron2 exterior adds its own paint
    ''' and also "KP2 Primed".
    ''' </summary>
    Public Sub CreateBOMParts_Paint(ByVal oWindow As Window, ByVal oAssembly As MultilevelBom)

        If oAssembly.Name = "Frame" Or oAssembly.Name.Contains("Sash") Or oAssembly.Name.Contains("Panel") Or oAssembly.Name = "Astragal" Or ((oAssembly.Name = "Unit" Or oAssembly.Name = "Sash") And CSSharedFunctions.CC_IsOtherShape(oWindow)) Then
            Dim exteriorColor As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, oAssembly.Name, "Exterior", True).ColorFinish
            Dim interiorFinishColor As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, oAssembly.Name, "Interior", True).ColorFinish
            Dim exteriorCustomColor As String
            ' Made by the same call as exteriorColor, so the custom color passed on is the same
            ' finish description.
            exteriorCustomColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, oAssembly.Name, "Exterior", True).ColorFinish
            Dim interiorCustomColor As String
            interiorCustomColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, oAssembly.Name, "Interior", True).ColorFinish
            Dim Interiorstain As Boolean = False
            If interiorFinishColor.Contains("Stain") Then
                Interiorstain = True
            End If

            If exteriorColor.Contains("K-Kron2") Or exteriorColor = "Primed Latex" Or exteriorColor = "KP2 Primed" _
            Or exteriorColor.Contains("High Performance Clear") Or exteriorColor.Contains("Custom Latex") Then
                CreateBOMParts_Paint_Lookup(oWindow, oAssembly, "Exterior", exteriorColor, exteriorCustomColor)
            End If
            If exteriorColor.Contains("K-Kron2") Then
                CreateBOMParts_Paint_Lookup(oWindow, oAssembly, "Exterior", "KP2 Primed", "")
            End If

            ' "Double Coat Sealer" is not in the first exterior condition, so on the exterior it
            ' adds only the "Double Coat Clear" part.
            If exteriorColor.Contains("Double Coat Sealer") Then
                CreateBOMParts_Paint_Lookup(oWindow, oAssembly, "Exterior", "Double Coat Clear", "")
            End If

            ' "Double Coat" is in this list, so an interior "Double Coat Sealer" adds its own
            ' finish part and then a clear coat part below.
            If interiorFinishColor.Contains("K-Kron2") Or interiorFinishColor.Contains("Double Coat") _
            Or interiorFinishColor = "Primed Latex" Or interiorFinishColor = "KP2 Primed" _
            Or interiorFinishColor.Contains("Colored Prefinish") Or interiorFinishColor.Contains("Interior Paint") Or interiorFinishColor.Contains("Custom") Then
                CreateBOMParts_Paint_Lookup(oWindow, oAssembly, "Interior", interiorFinishColor, interiorCustomColor)
            End If
            If interiorFinishColor.Contains("K-Kron2") Then
                CreateBOMParts_Paint_Lookup(oWindow, oAssembly, "Interior", "KP2 Primed", "")
            End If
            If interiorFinishColor.Contains("Double Coat Sealer") Then
                ' VistaLuxe windows with a stained interior get "TopCoat H2O Clear/Exterior"
                ' instead of "Double Coat Clear".
                If Not (oWindow.SeriesName.Contains("VistaLuxe")) Then
                    CreateBOMParts_Paint_Lookup(oWindow, oAssembly, "Interior", "Double Coat Clear", "")
                ElseIf oWindow.SeriesName.Contains("VistaLuxe") Then
                    If (Interiorstain) Then
                        CreateBOMParts_Paint_Lookup(oWindow, oAssembly, "Interior", "TopCoat H2O Clear/Exterior", "")
                    Else
                        CreateBOMParts_Paint_Lookup(oWindow, oAssembly, "Interior", "Double Coat Clear", "")
                    End If
                End If
            End If
            ' Colored prefinish and interior paint also get a "Primed Latex" part on top of their
            ' own finish part.
            If interiorFinishColor.Contains("Colored Prefinish") Or interiorFinishColor.Contains("Interior Paint") Then
                CreateBOMParts_Paint_Lookup(oWindow, oAssembly, "Interior", "Primed Latex", "")
            End If
        End If


    End Sub

    ''' <summary>
    ''' Looks up group 388 rows whose Attr1 equals the finish and builds one paint part from the
    ''' first non-null row. AttrValue becomes the type code, and Attr2 (exterior) or Attr3 (other
    ''' surfaces) times a multiplier becomes the length passed to CreatePartByLookup. No matching
    ''' rows means no part.
    ''' </summary>
    Private Sub CreateBOMParts_Paint_Lookup(ByVal oWindow As Window, ByVal oAssembly As MultilevelBom, ByVal strSurface As String, ByVal strFinishColor As String, ByVal strCustomColor As String)
        Dim oInstructionsList As New MultilevelBomInstructionList
        Dim oMultilevelBomPart As New MultilevelBomPart

        Dim oData As DataTable
        Dim dCasingWidthConstant As Single
        Dim strInteriorCasingAccessories As String
        Dim strCasingWidth As Single
        Dim strColor As String
        Dim strSizeIDs As String = "388"

        Dim strSearchQuery2 As String
        Dim oMultilevelBOMADR As DataRow
        Dim strSize As String
        Dim strTypeCode As String
        Dim strPartName As String
        Dim sProductSequence1 As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)

        Dim dPerimeterlinelength As Single

        ' The flat-casing test reads the exterior casing answer, despite the variable's name.
        strInteriorCasingAccessories = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)

        Dim blnIsFlat5453 As Boolean
        blnIsFlat5453 = strInteriorCasingAccessories.Contains("Flat")

        dCasingWidthConstant = 1.0#

        ' Any finish containing "Custom" collapses to "Custom" for the lookup. White or black
        ' interior paint on non-vinyl windows gets "-Bradedor" appended.
        If strFinishColor.Contains("Custom") Then
            strFinishColor = "Custom"

        ElseIf strFinishColor = "White Interior Paint" Or strFinishColor = "Black Interior Paint" Then
            If Not CSSharedFunctions.CC_IsVinyl(oWindow) Then
                strFinishColor = strFinishColor & "-Bradedor"
            End If
        End If

        strColor = strFinishColor
        ' Single quotes in the color are doubled so it embeds as a SQL string literal.
        strSearchQuery2 = "SELECT AttrValue, Attr2, Attr3 FROM Attributes WHERE GroupID = " & strSizeIDs & " AND Attr1 = '" & Replace(strColor, "'", "''") & "'"


        oData = Nothing

        strPartName = strFinishColor

        FillAttributeDataset(strSearchQuery2, oData)

        For Each oMultilevelBOMADR In oData.Rows
            If Not oMultilevelBOMADR Is Nothing Then
                strSize = CStr(oMultilevelBOMADR("AttrValue"))

                strCasingWidth = 0
                dPerimeterlinelength = 0

                Dim strGrilleApp = CommonConstants.GetGrilleAppBackEndValue(oWindow.Grilleapp)


                If strSurface = "Exterior" Then
                    If oAssembly.Name = "Frame" And blnIsFlat5453 Then
                        Dim strValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Flat Casing Width", True)

                        ' Flat casing on an exterior frame adds 0.12 to the multiplier for widths
                        ' above 4 and 0.08 for widths strictly between 2 and 4. Exactly 4, or 2
                        ' and below, adds nothing. A 3 1/2" casing gives 1.08, and a 5 1/2" casing
                        ' gives 1.12.
                        Select Case strInteriorCasingAccessories
                            Case "3 1/2"" Flat Casing"
                                strCasingWidth = 3.5
                            Case "4 1/2"" Flat Casing"
                                strCasingWidth = 4.5
                            Case "5 1/2"" Flat Casing"
                                strCasingWidth = 5.5
                            Case "Special Width Flat Casing"
                                strCasingWidth = CommonConstants.Frac2Num(strValue)
                        End Select
                        If strCasingWidth > 4.0 Then
                            dCasingWidthConstant = dCasingWidthConstant + 0.12
                        ElseIf strCasingWidth > 2.0 And strCasingWidth < 4.0 Then
                            dCasingWidthConstant = dCasingWidthConstant + 0.08
                        End If

                    End If

                    ' True divided lites add another 0.12 on the exterior, so a 5 1/2" flat casing
                    ' with them reaches 1.24.
                    If strGrilleApp = "True Divided Lites" Then
                        dCasingWidthConstant = dCasingWidthConstant + 0.12
                    End If

                    ' For example, an Attr2 of 10 with multiplier 1.08 gives a length of 10.8.
                    dPerimeterlinelength = CSng(oMultilevelBOMADR("Attr2") * dCasingWidthConstant)

                Else
                    ' Grille adjustments on non-exterior surfaces apply only when the assembly
                    ' name is exactly "Sash". They add 0.08 for performance divided lites or 0.12
                    ' for true divided lites.
                    If oAssembly.Name = "Sash" Then

                        If strSurface = "Interior" And strGrilleApp = "Performance Divided Lites" Then
                            dCasingWidthConstant = dCasingWidthConstant + 0.08
                        End If


                        If strSurface = "Interior" And strGrilleApp = "True Divided Lites" Then
                            dCasingWidthConstant = dCasingWidthConstant + 0.12
                        End If


                    End If

                    dPerimeterlinelength = CSng(oMultilevelBOMADR("Attr3") * dCasingWidthConstant)

                End If
                strTypeCode = strSize


                ' Other-shape windows use a fixed length of 0.5 and attach the part to the
                ' window's first BOM assembly when one exists.
                If CSSharedFunctions.CC_IsOtherShape(oWindow) Then
                    dPerimeterlinelength = 0.5
                    If Not oWindow.MultiLevelBOM(0) Is Nothing Then
                        oAssembly = oWindow.MultiLevelBOM(0)
                    End If

                End If
                oInstructionsList.Add(New MultilevelBomInstruction("Component Part Name", strPartName))
                oInstructionsList.Add(New MultilevelBomInstruction("Color", strFinishColor))
                oInstructionsList.Add(New MultilevelBomInstruction("Quantity", CStr(1)))

                ' For a custom finish, the custom color is recorded as the special-order
                ' instruction and becomes both the part name and the purchase description.
                If strFinishColor.Contains("Custom") Then
                    oInstructionsList.Add(New MultilevelBomInstruction("2098W - Special Order Finishes", strCustomColor))
                    strPartName = strCustomColor
                    oInstructionsList.Add(New MultilevelBomInstruction("PurchaseDescription", strPartName))
                End If

                CreatePartByLookup(oAssembly, "PAINT", "BPT", strTypeCode, strPartName, dPerimeterlinelength, "", "Paint", sProductSequence1, oInstructionsList, Nothing)

                ' When the type code contains "Custom", the assembly's last part, taken as the one
                ' just added, is flagged as a special order.
                If strTypeCode.Contains("Custom") Then
                    oMultilevelBomPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                    If Not oMultilevelBomPart Is Nothing Then
                        oMultilevelBomPart.SpecialOrder = True
                    End If
                End If

                ' Leaving after the first usable row means at most one paint part per call.
                Exit Sub

            End If
        Next

    End Sub

#Region "Forgent Color"

    ''' <summary>
    ''' Forgent Vinyl Frame Colors PK Look Up
    ''' </summary>
    ''' <remarks>Ticket# 72079</remarks>
    Private Function CreateBOMParts_ForgentColor_LookUp(ByRef oSFCExteriorInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo, ByRef oSFCInteriorInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo, ByRef strObject As String)

        ' The interior color is kept only when the interior finish is "Film", so a non-film
        ' interior never appears in the output. An unrecognized strObject returns "".
        Dim oOutput As String = ""
        Dim exteriorColor As String = oSFCExteriorInfo.Color
        Dim interiorColor As String = oSFCInteriorInfo.Color
        Dim exteriorBaseColor As String = oSFCExteriorInfo.BaseColor
        Dim interiorBaseColor As String = oSFCInteriorInfo.DW_Finish
        If interiorBaseColor <> "Film" Then
            interiorColor = "" ' Rule #2
        End If

        Select Case strObject
            Case "Film | Base Color | No Film"
                ' With "Film | Base Color | No Film", a film differing from the base gives, for
                ' example, "Bronze | White", and a matching one gives just "White".
                If exteriorColor <> exteriorBaseColor Then
                    oOutput = exteriorColor & " | " & exteriorBaseColor
                Else
                    oOutput = exteriorBaseColor
                End If

            Case "Film | Base Color | Film"
                If exteriorColor <> exteriorBaseColor Then
                    oOutput = exteriorColor & " | " & exteriorBaseColor
                    ' The interior film is appended only when it differs from the exterior base.
                    ' For example, "Bronze | White" with interior "Oak" becomes "Bronze | White |
                    ' Oak".
                    If interiorColor <> "" AndAlso interiorColor <> exteriorBaseColor Then
                        oOutput = oOutput & " | " & interiorColor
                    End If
                Else
                    oOutput = exteriorBaseColor
                End If

            Case "Base Color | Film"
                ' This layout includes the exterior color even when it equals the base, so "White"
                ' on "White" with interior "Oak" gives "White | White | Oak".
                If interiorColor <> "" AndAlso interiorColor <> exteriorBaseColor Then
                    oOutput = exteriorColor & " | " & exteriorBaseColor & " | " & interiorColor
                Else
                    oOutput = exteriorBaseColor
                End If

        End Select

        Return oOutput

    End Function

#End Region

#End Region


End Class
