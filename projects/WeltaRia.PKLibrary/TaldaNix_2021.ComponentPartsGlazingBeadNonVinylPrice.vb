' Prices two kinds of component parts for a window: non-vinyl glazing bead and backbevel casing.
' The glazing bead method reads unit-type flags and question answers, works out bead lengths from
' sash, door glass or rough-opening sizes, and then prices the generic Length1 value. That price
' comes from the "Glazing Bead" lookup, is rounded to the nearest 0.05, and radius units get a
' base charge on top. The backbevel method charges only non-vinyl units whose wrapping answers
' Yes. For exterior casing parts it prices only the first window of the sub-mull group, so the
' group is charged once.
Imports WeltaRia
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary


#Region "Component Parts Glazing Bead"

    ''' <summary>
    ''' Returns the bead length times the looked-up unit price, rounded, plus a radius base charge
    ''' when that applies; the length branches below only set intermediate values in calc.
    ''' </summary>
    Private Function ComponentPartsGlazingBeadNonVinylPrice(ByVal oCommon As VSACommon, _
                                                            ByVal oWindow As Window) As Single

        Dim PriceBookId As Integer
        PriceBookId = GetPriceBookID(oWindow.LibraryObject)

        Dim IsVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(oWindow)
        Dim IsCasement As Boolean = CSSharedFunctions.CC_IsCasement(oWindow)
        Dim IsAwning As Boolean = CSSharedFunctions.CC_IsAwning(oWindow)
        Dim IsDoubleHung As Boolean = CSSharedFunctions.CC_IsDoubleHung(oWindow)
        Dim IsSingleHung As Boolean = CSSharedFunctions.CC_IsSingleHung(oWindow)
        Dim IsDoubleSlider As Boolean = CSSharedFunctions.CC_IsDoubleSlider(oWindow)
        Dim IsSingleSlider As Boolean = CSSharedFunctions.CC_IsSingleSlider(oWindow)
        Dim IsTripleSlider As Boolean = CSSharedFunctions.CC_IsTripleSlider(oWindow)
        Dim IsPictureSlider As Boolean = CSSharedFunctions.CC_IsPictureSlider(oWindow)
        Dim IsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(oWindow)
        Dim IsExteriorDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(oWindow)


        Dim IsCasementAwningPicture As Boolean = CSSharedFunctions.CC_IsCasementAwningPicture(oWindow)
        Dim IsCasementAwningTransom As Boolean = CSSharedFunctions.CC_IsCasementAwningTransom(oWindow)
        Dim IsDoubleHungStudio As Boolean = CSSharedFunctions.CC_IsDoubleHungStudio(oWindow)
        Dim IsSingleHungStudio As Boolean = CSSharedFunctions.CC_IsSingleHungStudio(oWindow)
        Dim IsDoubleHungTransom As Boolean = CSSharedFunctions.CC_IsDoubleHungTransom(oWindow)
        Dim IsSingleHungTransom As Boolean = CSSharedFunctions.CC_IsSingleHungTransom(oWindow)
        Dim IsSwingingDoorTransom As Boolean = CSSharedFunctions.CC_IsSwingingDoorTransom(oWindow)
        Dim IsSlidingDoorTransom As Boolean = CSSharedFunctions.CC_IsSlidingDoorTransom(oWindow)
        Dim IsBasement As Boolean = CSSharedFunctions.CC_IsBasement(oWindow)

        Dim Series As String = oWindow.SeriesName
        ' The False argument is passed only for the Model answer; the other answers use the
        ' helper's default for that parameter.
        Dim Unit As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", False)
        Dim ComponentParts As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part")
        Dim BeadType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Sub Unit")
        Dim CodeType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance")
        Dim WichPiece As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Which Piece")

        Dim OneWide As Boolean = CSSharedFunctions.CC_IsOneWide(oWindow)
        Dim TwoWide As Boolean = CSSharedFunctions.CC_IsTwoWide(oWindow)
        Dim ThreeWide As Boolean = CSSharedFunctions.CC_IsThreeWide(oWindow)
        Dim FourWide As Boolean = CSSharedFunctions.CC_IsFourWide(oWindow)

        Dim IsFrenchConfiguartion As Boolean = False
        Dim IsRadiusHead As Boolean = CSSharedFunctions.CC_IsRadiusHead(oWindow)
        Dim IsSUBottom As Boolean = CSSharedFunctions.CC_IsSUBottom(oWindow)
        Dim Glass As Dimension = oWindow.Dimensions("Glass Width")
        Dim sd As String = ""
        Dim DesignCat As String = "-"
        Dim KSupLoc As String = "-"
        Dim DoSubBead As String = "Yes"
        ' Reads the quantity from the first window set's parent group, so oCommon must hold at
        ' least one window set.
        Dim UnitQty As Single = oWindow.ParentCommon.WindowSets(0).ParentWindowGroup.Quantity
        Dim IsImpact, IsEnergy As Boolean

        IsImpact = False
        IsEnergy = False
        ' Impact is tested first, so a performance answer that names both impact and energy sets
        ' only IsImpact.
        If (CodeType.Contains("Impact Missile D") Or CodeType.Contains("Hurricane Zone")) Then
            IsImpact = True
        ElseIf (CodeType.Contains("Energy Performance")) Then
            IsEnergy = True
        End If

        Dim rowh As Single
        Dim roww As Single
        Dim tmphor As Single
        Dim tmpvert As Single
        Dim tmprwh As Single
        Dim tmprww As Single
        Dim kwh, kbwh As Single
        Dim kww, kbww As Single
        Dim chbw, cvbw, hbw As Single
        Dim ccbw As Single
        Dim calc, calc2, calc3 As Single
        Dim sa As WindowList
        Dim GS_ht, GS_wd As Single

        roww = CSSharedFunctions.CustomValue("GetRoughOpeningWidth", oCommon, oWindow)
        rowh = CSSharedFunctions.CustomValue("GetRoughOpeningHeight", oCommon, oWindow)
        tmphor = 0 : tmpvert = 0
        ccbw = 0 : chbw = 0

        tmprwh = oWindow.Width
        tmprww = oWindow.Height
        kwh = 0.0 : kww = 0.0 : kbwh = 0.0 : kbww = 0.0
        cvbw = 0 : hbw = 0
        ' Takes the first sash subunit's width and height as the bead base sizes; with no sash
        ' both stay 0, and every sash-based length below comes out as 0.
        sa = oWindow.SubUnits.GetByType(SubUnitTypes.Sash)
        If sa.Count > 0 Then
            kbwh = sa(0).Width
            kbww = sa(0).Height
        End If

        ' Exterior doors replace the sash sizes with the next-largest glass sizes, even when a
        ' sash was found above.
        If IsExteriorDoor Then
            GS_wd = CSSharedFunctions.CustomValue("GetNextLargestGSWidth", oCommon, oWindow)
            GS_ht = CSSharedFunctions.CustomValue("GetNextLargestGSHeight", oCommon, oWindow)
            kbwh = GS_wd
            kbww = GS_ht
        End If

        ' Most branches set cvbw to one sash perimeter divided by 12; for example, a 30 by 42 sash
        ' gives ((30 + 42) * 2) / 12 = 12. The first branch whose flags match wins, so the order
        ' of these tests decides overlaps.
        If IsCasement Or IsAwning Then
            cvbw = ((kbwh + kbww) * 2) / 12
        ElseIf IsExteriorDoor Or IsSlidingDoor Then
            cvbw = ((kbwh + kbww) * 2) / 12
        ElseIf IsDoubleHung Or IsSingleHung Then
            cvbw = ((kbwh + kbww) * 2) / 12
            hbw = ((kbwh + kbww) * 2) / 12
        ElseIf IsDoubleSlider Or IsSingleSlider Then
            cvbw = ((kbwh + kbww) * 2) / 12
            hbw = ((kbwh + kbww) * 2) / 12
        ElseIf (IsTripleSlider Or IsPictureSlider) And IsFrenchConfiguartion Then
            cvbw = ((((kbwh / 4) * 2) * 2) + (kbww * 2)) / 12
            ccbw = ((((roww / 4) * 2) * 2) + (rowh * 2)) / 12
            chbw = (((roww / 4) * 2) + (rowh * 2)) / 12
        ElseIf (IsTripleSlider Or IsPictureSlider) And IsFrenchConfiguartion = False Then
            tmphor = ((roww / 4) * 2 + rowh * 2) / 12
            ccbw = ((((roww / 4) * 2) * 2) + (rowh * 2)) / 12
            chbw = (((roww / 4) * 2) + (rowh * 2)) / 12
        Else
            cvbw = ((kbwh + kbww) * 2) / 12
        End If
        ' Single top/bottom and left/right piece lengths, from sash width and height divided by
        ' 12.
        calc2 = kbwh / 12
        calc3 = kbww / 12

        ' Component Parts
        If (IsSingleHung Or IsDoubleHung) Then
            ' When WichPiece matches none of the listed pieces, calc keeps its default of 0.
            If ComponentParts = "Bead for All" Then
                If WichPiece = "Complete Set" Then
                    ' The full set for both sashes is twice one sash perimeter: 12 * 2 = 24 with
                    ' the example sash above.
                    calc = cvbw * 2
                ElseIf WichPiece = "Top" Or WichPiece = "Bottom" Then
                    calc = calc2
                ElseIf WichPiece = "Left" Or WichPiece = "Right" Then
                    calc = calc3
                End If
            ElseIf ComponentParts = "Bead for Bottom Sash" Then
                If WichPiece = "Complete Set" Then
                    calc = cvbw
                ElseIf WichPiece = "Top" Or WichPiece = "Bottom" Then
                    calc = calc2
                ElseIf WichPiece = "Left" Or WichPiece = "Right" Then
                    calc = calc3
                End If
            ElseIf ComponentParts = "Bead for Top" Then
                If WichPiece = "Complete Set" Then
                    calc = cvbw
                ElseIf WichPiece = "Top" Or WichPiece = "Bottom" Then
                    calc = calc2
                ElseIf WichPiece = "Left" Or WichPiece = "Right" Then
                    calc = calc3
                End If
            End If
        ElseIf (IsTripleSlider Or IsPictureSlider) Then
            If ComponentParts = "Bead for All" Then
                If WichPiece = "Complete Set" Then
                    ' Both side sashes plus the center: with the example opening, 12 * 2 + 16 =
                    ' 40.
                    calc = chbw * 2 + ccbw
                End If
            ElseIf ComponentParts = "Bead for Left Sash" Then
                If WichPiece = "Complete Set" Then
                    calc = chbw
                ElseIf WichPiece = "Horizontal Piece" Then
                    calc = (roww / 4) / 12
                ElseIf WichPiece = "Vertical Piece" Then
                    calc = calc3
                End If
            ElseIf ComponentParts = "Bead for Right Sash" Then
                If WichPiece = "Complete Set" Then
                    calc = chbw
                ElseIf WichPiece = "Horizontal Piece" Then
                    calc = (roww / 4) / 12
                ElseIf WichPiece = "Vertical Piece" Then
                    calc = calc3
                End If
            ElseIf ComponentParts = "Bead for Center Sash" Or ComponentParts = "Bead for Center (Direct Set)" Then
                If WichPiece = "Complete Set" Then
                    calc = ccbw
                ElseIf WichPiece = "Horizontal Piece" Then
                    calc = ((roww / 4) * 2) / 12
                ElseIf WichPiece = "Vertical Piece" Then
                    calc = calc3
                End If
            End If
        ElseIf IsExteriorDoor Then
            ' The one-wide branch matches the piece names "Horizontal" and "Vertical", while the
            ' wider branches match "Horizontal Piece" and "Vertical Piece".
            If OneWide Then
                If WichPiece = "Complete Set" Then
                    calc = cvbw
                ElseIf WichPiece = "Horizontal" Then
                    calc = calc2
                ElseIf WichPiece = "Vertical" Then
                    calc = calc3
                End If
            ElseIf TwoWide Then

                If ComponentParts = "Bead for All" Then
                    If WichPiece = "Complete Set" Then
                        ' Bead for all panels multiplies one perimeter by the panel count (2, 3 or
                        ' 4); with cvbw 12, a three-wide door gives 36. Any other component part
                        ' prices a single panel.
                        calc = (cvbw * 2.0)
                    End If
                ElseIf ComponentParts <> "Bead for All" Then
                    If WichPiece = "Complete Set" Then
                        calc = cvbw
                    ElseIf WichPiece = "Horizontal Piece" Then
                        calc = calc2
                    ElseIf WichPiece = "Vertical Piece" Then
                        calc = calc3
                    End If
                End If
            ElseIf ThreeWide Then
                If ComponentParts = "Bead for All" Then
                    If WichPiece = "Complete Set" Then
                        calc = (cvbw * 3.0)
                    End If
                ElseIf ComponentParts <> "Bead for All" Then
                    If WichPiece = "Complete Set" Then
                        calc = cvbw
                    ElseIf WichPiece = "Horizontal Piece" Then
                        calc = calc2
                    ElseIf WichPiece = "Vertical Piece" Then
                        calc = calc3
                    End If
                End If
            ElseIf FourWide Then

                If ComponentParts = "Bead for All" Then
                    If WichPiece = "Complete Set" Then
                        calc = (cvbw * 4.0)
                    End If
                ElseIf ComponentParts <> "Bead for All" Then
                    If WichPiece = "Complete Set" Then
                        calc = cvbw
                    ElseIf WichPiece = "Horizontal Piece" Then
                        calc = calc2
                    ElseIf WichPiece = "Vertical Piece" Then
                        calc = calc3
                    End If
                End If
            End If
        End If

        ' to overwrite calc value with length1 from generic calcs
        Dim PieceName As String = "Length1"
        ' From here on, only this Length1 value feeds the price.
        calc = CustomValue("ReturnComponentPartLength1", oCommon, oWindow)

        ' DesignCat stays "-" unless set here. Radius is assigned after impact, so a radius impact
        ' unit is priced under "Radius PF". Single-hung and double-hung units with an SU bottom
        ' are left out of the radius category.
        If IsImpact Then DesignCat = "Impact"
        If IsRadiusHead And Not ((IsDoubleHung Or IsSingleHung) And IsSUBottom) Then
            DesignCat = "Radius PF"
        End If

        Dim LookupAttribute As String = "Glazing Bead"
        Dim Price As Single

        ' The price row is found by attribute, the fixed key "576", the design category, "-" and
        ' the price book from the window's library object.
        Price = oWindow.LookupPricingAttr(LookupAttribute, "576", DesignCat, "-", PriceBookId)
        ComponentPartsGlazingBeadNonVinylPrice = calc * Price
        ' Rounds the product through Double to the nearest 0.05; for example, 12.37 becomes 12.35.
        ComponentPartsGlazingBeadNonVinylPrice = CSng(MathHelpers.Round(CDbl(ComponentPartsGlazingBeadNonVinylPrice), 0.05, CommonLibrary.GeneralMath.RoundDirection.Nearest))


        'add radius base charge
        Dim RadPrice As Single
        ' Uses the same test as the radius category above. The base charge is added after
        ' rounding, so it is not rounded, and it does not scale with length.
        If IsRadiusHead AndAlso Not ((IsDoubleHung Or IsSingleHung) And IsSUBottom) Then
            RadPrice = 0
            DesignCat = "Radius Base Charge"
            RadPrice = oWindow.LookupPricingAttr(LookupAttribute, "576", DesignCat, "-", PriceBookId)
            ComponentPartsGlazingBeadNonVinylPrice = ComponentPartsGlazingBeadNonVinylPrice + RadPrice
        End If

    End Function

#End Region

#Region "Component Parts Backbevel"

    Private Function ComponentPartsBackbevelPrice(ByVal oCommon As VSACommon, _
                                                  ByVal owindow As Window) As Single

        ' The backbevel answer is read from the window's parent wrapping, not from the window
        ' itself.
        Dim PriceBookId As Integer = GetPriceBookID(owindow.LibraryObject)
        Dim oExtCasWrapping As AVSAWrapping = owindow.ParentWrapping
        Dim IsVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(owindow)
        Dim IsComponentPartsExtCasing As Boolean = CSSharedFunctions.CC_IsComponentPartsExtCasing(owindow)
        Dim Backbevel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oExtCasWrapping, VSAWrapping), "Casing-Jambs-Trim", "Backbevel Casing")

        Dim DesignStyle As String = "-"
        Dim DesignCat As String = "-"
        Dim Amount As Single = 0
        Dim Price As Single = 0
        Dim NonVinylPrice As Single = 0

        ' Vinyl units, and units whose answer is anything other than exactly "Yes", skip pricing
        ' and return 0.
        If Not IsVinyl And Backbevel = "Yes" Then
            ' For ECP create additional control to apply only to one window.
            If IsComponentPartsExtCasing Then
                ' For exterior casing component parts, the charge goes to just one window of the
                ' sub-mull group.
                Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(owindow)
                If Not oSMG Is Nothing AndAlso oSMG.WIDs.Count > 0 Then
                    ' This is a reference comparison, so only the object at WIDs(0) gets a price;
                    ' every other window in the group returns 0.
                    If Not owindow Is oSMG.WIDs(0) Then Return 0
                Else
                    ' When no group is found, or its window list is empty, the fixed value 999998
                    ' is returned instead of a price.
                    Return 999998
                End If
            End If

            Dim PieceName As String = "Length1"
            ' The priced amount is the generic Length1 custom value, the same source the glazing
            ' bead price uses.
            Amount = CustomValue("ReturnComponentPartLength1", oCommon, owindow)
            Dim LookupAttribute As String = "Backbevel"
            ' The lookup uses the fixed key "577", with "-" for both the style and the category.
            Price = owindow.LookupPricingAttr(LookupAttribute, "577", DesignStyle, DesignCat, PriceBookId)
            NonVinylPrice = Amount * Price
        End If
        ' NonVinylPrice is still 0 when the pricing condition failed, so those units return 0
        ' here.
        ComponentPartsBackbevelPrice = NonVinylPrice
    End Function

#End Region

End Class
