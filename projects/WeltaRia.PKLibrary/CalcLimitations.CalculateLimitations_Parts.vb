' Checks the parts entered on a set of windows and attaches limitation messages to them. Most of
' the code is a series of separate passes over common.Windows. Each pass resets one or more shared
' Boolean flags, looks only at the windows that a CSSharedFunctions category test selects, and
' reads their question answers either directly through QuestionGroups/Questions or through
' GetQuestionCurrentBackEndValue. After its loop, each pass adds a message per raised flag through
' AddWindowLimitation_Soft, _Hard, _ManufacturerNote or _Sizing_Overrideable. The Sizing variant
' is the only one that receives the strOverrideSize reference. Limits come from fixed numbers in
' the code or from "::"- or "|"-separated strings returned by CommonConstants.PK_LookupAttribute
' and other CSSharedFunctions lookups, which Split and CommonConstants.Frac2Num then parse.
Imports WeltaRia

Partial Public Class CalcLimitations
    Inherits GeneratedScript_CalcLimitations

#Region "methods"

    ''' <summary>
    ''' Runs every parts check in a fixed order for the windows in common and adds messages through
    ''' the AddWindowLimitation_* helpers. strOverrideSize is passed ByRef and is handed only to
    ''' AddWindowLimitation_Sizing_Overrideable, so any change to it happens inside that helper.
    ''' common.Windows(0) is read without a guard when seriesName is set, so the method needs at
    ''' least one window.
    ''' </summary>
    Private Sub CalculateLimitations_Parts(ByVal common As VSACommon, ByRef strOverrideSize As String)

        Dim intX As Integer
        Dim intCounter As Integer
        ' These flags are reused by later passes with meanings unrelated to their names. For
        ' example, bolInvalidPartVendor first marks a lead time over 180 days, and later marks a
        ' straight-cut B822 casing. Go by the message each flag feeds, not by the name.
        Dim bolInvalidPart As Boolean
        Dim bolInvalidPartDescription As Boolean
        Dim bolInvalidPartUofM As Boolean
        Dim bolInvalidPartPrice As Boolean
        Dim bolInvalidPartLeadTime As Boolean
        Dim bolInvalidPartVendor As Boolean
        Dim bolInvalidPartVendorIsOther As Boolean
        Dim strSellOverInternetFlag As String
        Dim strPartNumber As String

        ' Shared message buffer. The weatherstrip pass rebuilds it for each window, and the
        ' Sizing_Overrideable calls set it just before use, so it never carries text from one pass
        ' into another.
        Dim limitString As String = ""

        Dim i As Integer
        Dim i1 As Integer

        ' Every flag starts False, so in the by-part-number pass a single failing window is enough
        ' to raise a message, and later windows cannot clear it.
        bolInvalidPart = False
        bolInvalidPartDescription = False
        bolInvalidPartUofM = False
        bolInvalidPartPrice = False
        bolInvalidPartLeadTime = False
        bolInvalidPartVendor = False
        bolInvalidPartVendorIsOther = False
        ' The series name is taken from the first window only. Later passes apply it to every
        ' window: the quantity limits (is it "Parts"?) and the lineal part length lookup.
        Dim seriesName As String = common.Windows(0).SeriesName.ToString()
        bolInvalidPart = False
        bolInvalidPartDescription = False
        bolInvalidPartUofM = False
        bolInvalidPartPrice = False
        bolInvalidPartLeadTime = False
        bolInvalidPartVendor = False
        bolInvalidPartVendorIsOther = False

        ' By-part-number pass. The flags accumulate across all matching windows, and each of the
        ' seven messages is added at most once, after the loop.
        For intCounter = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsByPartNumber(common.Windows(intCounter)) Then
                ' The back-end value of the Part Resell answer decides saleability. Only the exact
                ' text "No" marks the part as not saleable; an empty or any other value leaves the
                ' flag unchanged.
                strSellOverInternetFlag = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Part", "Part Resell", False, "")
                ' The flag is saved before this window's resell test so that an "UNKNOWN" part
                ' number can undo just this window's contribution. Example: window 1 has resell
                ' "No" and sets the flag. Window 2 is UNKNOWN with resell "No" and restores the
                ' saved True. If only window 2 existed, the saved value would be False and no
                ' message would appear.
                Dim bolPriorInvalidPart As Boolean = bolInvalidPart
                If strSellOverInternetFlag = "No" Then
                    bolInvalidPart = True
                End If

                ' Each level of this chain checks the next Item for Nothing before reading it. The
                ' missing-value checks below are reached only when the Part group and the Part
                ' Number question both exist.
                If Not common.Windows(intCounter).QuestionGroups.Item("Part") Is Nothing Then
                    If common.Windows(intCounter).QuestionGroups.Item("Part").Questions.Item("Part Number") IsNot Nothing Then
                        ' The description, unit-of-measure, price and lead-time tests run only for
                        ' a non-empty part number. Each one raises its "could not be found" soft
                        ' message when the matching question exists but is not Locked.
                        If Not common.Windows(intCounter).QuestionGroups.Item("Part").Questions.Item("Part Number").CurrentStringValue = "" Then
                            ' The literal part number "UNKNOWN" reverts the not-saleable flag to
                            ' its state before this window, so such parts never add the
                            ' saleability message themselves.
                            If common.Windows(intCounter).QuestionGroups.Item("Part").Questions.Item("Part Number").CurrentStringValue = "UNKNOWN" Then
                                bolInvalidPart = bolPriorInvalidPart
                            End If
                            'description
                            If Not common.Windows(intCounter).QuestionGroups.Item("Part").Questions.Item("Part Description") Is Nothing Then
                                ' Only Locked is tested here, not the description text, so an
                                ' unlocked question flags the line even when the user has typed a
                                ' description.
                                If Not common.Windows(intCounter).QuestionGroups.Item("Part").Questions.Item("Part Description").Locked Then
                                    bolInvalidPartDescription = True
                                End If
                            End If
                            'uofm
                            If Not common.Windows(intCounter).QuestionGroups.Item("Part").Questions.Item("Part Unit of Measure") Is Nothing Then
                                If Not common.Windows(intCounter).QuestionGroups.Item("Part").Questions.Item("Part Unit of Measure").Locked Then
                                    bolInvalidPartUofM = True
                                End If
                            End If
                            'price
                            If Not common.Windows(intCounter).QuestionGroups.Item("Part").Questions.Item("Part Price") Is Nothing Then
                                If Not common.Windows(intCounter).QuestionGroups.Item("Part").Questions.Item("Part Price").Locked Then
                                    bolInvalidPartPrice = True
                                End If
                            End If
                            'LeadTime
                            If Not common.Windows(intCounter).QuestionGroups.Item("Part").Questions.Item("Part Lead Time (Days)") Is Nothing Then
                                If Not common.Windows(intCounter).QuestionGroups.Item("Part").Questions.Item("Part Lead Time (Days)").Locked Then
                                    ' An unlocked lead time raises the soft message. The 180-day
                                    ' hard limit is nested inside this branch, so a locked lead
                                    ' time is never range-checked.
                                    bolInvalidPartLeadTime = True
                                    ' if lead time > 180 days Then hardlimMsg
                                    If common.Windows(intCounter).QuestionGroups.Item("Part").Questions.Item("Part Lead Time (Days)").CurrentFloatValue > 180 Then
                                        bolInvalidPartVendor = True
                                    End If
                                End If
                            End If
                        End If
                        'VendorNameCheck
                        If common.Windows(intCounter).QuestionGroups.Item("Part").Questions.Item("Vendor Name") IsNot Nothing Then
                            If common.Windows(intCounter).QuestionGroups.Item("Part").Questions.Item("Vendor Name").CurrentStringValue IsNot Nothing Then
                                If common.Windows(intCounter).QuestionGroups.Item("Part").Questions.Item("Vendor Name").Visible Then
                                    ' A visible Vendor Name equal to either literal raises the
                                    ' hard vendor message. Hidden vendor names are ignored
                                    ' whatever their value.
                                    If common.Windows(intCounter).QuestionGroups.Item("Part").Questions.Item("Vendor Name").CurrentStringValue.ToString() = "Invalid Vendor Number" Or _
                                    common.Windows(intCounter).QuestionGroups.Item("Part").Questions.Item("Vendor Name").CurrentStringValue.ToString() = "CustomSpecialOrderPart" Then
                                        bolInvalidPartVendorIsOther = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' Adding the messages after the loop means each appears once, however many windows failed.
        If bolInvalidPart Then
            AddWindowLimitation_Soft("Part Number entered is not saleable.  Please contact Milenix Purchasing Department to confirm availability and Customer Support to confirm/adjust 'Sell Over Internet Flag'.", common)
        End If
        If bolInvalidPartDescription Then
            AddWindowLimitation_Soft("Part Description for entered Part Number could not be found.  Please review and enter an appropriate Part Description.", common)
        End If
        If bolInvalidPartUofM Then
            AddWindowLimitation_Soft("Part Unit of Measure for entered Part Number could not be found.  Please review and enter an appropriate Part Unit of Measure.", common)
        End If
        If bolInvalidPartPrice Then
            AddWindowLimitation_Soft("Part Price for entered Part Number could not be found.  Please review and enter an appropriate Part Price.", common)
        End If
        If bolInvalidPartLeadTime Then
            AddWindowLimitation_Soft("Part Lead Time for entered Part Number could not be found.  Please review and enter an appropriate Part Lead Time.", common)
        End If
        If bolInvalidPartVendor Then
            AddWindowLimitation_Hard("Part Lead Time entered is greater than 180 days.  Please review and enter an appropriate Part Lead Time 180 days or less.", common)
        End If
        If bolInvalidPartVendorIsOther Then
            AddWindowLimitation_Hard("Vendor Number Is Not Valid.  Please review and enter a valid Vendor Number.", common)
        End If

        ' Quick Parts pass. The flag is cleared because its previous value belongs to the
        ' saleability check.
        bolInvalidPart = False
        For intCounter = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsStandAloneComponentParts(common.Windows(intCounter)) Then
                If Not common.Windows(intCounter) Is Nothing Then
                    If Not common.Windows(intCounter).QuestionGroups.Item("Unit") Is Nothing Then
                        If common.Windows(intCounter).QuestionGroups.Item("Unit").Questions.Item("Quick Codes Helper") IsNot Nothing Then
                            If common.Windows(intCounter).QuestionGroups.Item("Unit").Questions.Item("Quick Codes Helper").CurrentStringValue IsNot Nothing Then
                                ' A stand-alone component-parts window whose Quick Codes Helper
                                ' reads exactly "Component Parts" produces one soft advisory for
                                ' the whole set.
                                If common.Windows(intCounter).QuestionGroups.Item("Unit").Questions.Item("Quick Codes Helper").CurrentStringValue.ToString() = "Component Parts" Then

                                    bolInvalidPart = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
        If bolInvalidPart Then
            AddWindowLimitation_Soft("Part has been selected using Quick Parts by Product.  Quick Parts provides access to select part categories by Product.  Please review and adjust selections as needed.", common)
        End If
        'B8871 Door Head Jamb Seal was renumbered B5013.
        bolInvalidPart = False
        ' Obsolete door weatherstrip profile pass. It is evaluated independently of the two passes
        ' above.
        For intCounter = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsStandAloneComponentPartsDoorWeatherstrip(common.Windows(intCounter)) Then
                If Not common.Windows(intCounter) Is Nothing Then
                    If Not common.Windows(intCounter).QuestionGroups.Item("Component Parts") Is Nothing Then
                        If common.Windows(intCounter).QuestionGroups.Item("Component Parts").Questions.Item("Component Profile - Obsolete Helper") IsNot Nothing Then
                            If common.Windows(intCounter).QuestionGroups.Item("Component Parts").Questions.Item("Component Profile - Obsolete Helper").CurrentStringValue IsNot Nothing Then
                                ' The helper value "B5013" is a hard stop that directs the user to
                                ' re-enter the part under the Vinyl Extrusion category.
                                If common.Windows(intCounter).QuestionGroups.Item("Component Parts").Questions.Item("Component Profile - Obsolete Helper").CurrentStringValue.ToString() = "B5013" Then
                                    bolInvalidPart = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
        If bolInvalidPart Then
            AddWindowLimitation_Hard("Previously selected profile B5013 under the Door Weatherstrip has been moved and made available under the Vinyl Extrusion.  Please re-enter using Vinyl Extrusion.", common)
        End If


        ' Each by-part-number window is resolved to a profile name through PKProfileByPartNumber.
        ' Unlike most passes, this one adds its message inside the loop, once for each window that
        ' matches.
        For intX = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsByPartNumber(common.Windows(intX)) Then
                ' The part number is reset for each window, so a window lacking the Part group or
                ' question is skipped instead of reusing the previous window's number.
                strPartNumber = ""
                If Not common.Windows(intX).QuestionGroups.Item("Part") Is Nothing Then
                    If Not common.Windows(intX).QuestionGroups.Item("Part").Questions.Item("Part Number") Is Nothing Then
                        If Not common.Windows(intX).QuestionGroups.Item("Part").Questions.Item("Part Number").CurrentStringValue Is Nothing Then
                            strPartNumber = common.Windows(intX).QuestionGroups.Item("Part").Questions.Item("Part Number").CurrentStringValue.ToString()
                        End If
                    End If
                End If
                ' An empty part number skips the profile lookup entirely.
                If strPartNumber <> "" Then
                    Dim sProfile As String
                    sProfile = CSSharedFunctions.PKProfileByPartNumber(common.Windows(intX), strPartNumber)

                    ' Only this one profile string is restricted. Any other returned profile,
                    ' including an empty one, adds nothing.
                    Select Case sProfile
                        Case "B1711 - SILL FLR STA F/S 209 GP"
                            AddWindowLimitation_Hard("Must order through Configured Unit/Frame - Component Part Kit", common)
                    End Select

                End If
            End If
        Next

        ' Four flags are repurposed for the conversion-kit checks. bolInvalidPart means produced
        ' too early, Description the casement size, UofM the awning size, and Price the glass.
        bolInvalidPart = False
        bolInvalidPartDescription = False
        bolInvalidPartUofM = False
        bolInvalidPartPrice = False

        ' 7/25/2014 - Vista Luxe - Evo Operator Conversion Kit - awning limit 20" bs x42" bs, casements 36" bs limit
        For intCounter = 0 To common.Windows.Count - 1
            ' Selects units by the exact back-end Unit Type value of the conversion kit; every
            ' other window is skipped.
            If CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Unit", "Unit Type", True, "") = "Evo Operator Conversion Kit" Then
                ' These defaults make a missing year and month combine to 9999*100+99 = 999999,
                ' which is above the production cutoff, so an unanswered year is never flagged as
                ' too early.
                Dim windowYear As Single = 9999.0F
                Dim windowMonth As Single = 99.0F
                Dim skipCheck As Boolean = False
                Dim glassType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Glass", "Glass Thickness", True, "")
                Dim subUnitGlassType As String = ""

                ' loop through subunits to get Glass Type
                For Each su As AWindow In common.Windows(intCounter).SubUnits
                    If su.SubUnitType = SubUnitTypes.Glass Then
                        subUnitGlassType = CSSharedFunctions.GetQuestionCurrentBackEndValue(su, "Glass", "Glass Type", True, "")
                        If subUnitGlassType.Contains("Lami") Then
                            skipCheck = True
                            Exit For
                        End If
                    End If
                Next

                ' The AndAlso chain guards the group, the question and its CurrentAnswer. The year
                ' is read from CurrentAnswer.FloatValue, so an unanswered question keeps the 9999
                ' default.
                If common.Windows(intCounter).QuestionGroups.Item("Unit") IsNot Nothing AndAlso common.Windows(intCounter).QuestionGroups.Item("Unit").Questions.Item("Year Produced") IsNot Nothing AndAlso common.Windows(intCounter).QuestionGroups.Item("Unit").Questions.Item("Year Produced").CurrentAnswer IsNot Nothing Then
                    windowYear = common.Windows(intCounter).QuestionGroups.Item("Unit").Questions.Item("Year Produced").CurrentAnswer.FloatValue
                End If
                If common.Windows(intCounter).QuestionGroups.Item("Unit") IsNot Nothing AndAlso common.Windows(intCounter).QuestionGroups.Item("Unit").Questions.Item("Month Produced") IsNot Nothing AndAlso common.Windows(intCounter).QuestionGroups.Item("Unit").Questions.Item("Month Produced").CurrentAnswer IsNot Nothing Then
                    windowMonth = common.Windows(intCounter).QuestionGroups.Item("Unit").Questions.Item("Month Produced").CurrentAnswer.FloatValue
                End If

                ' Year and month are combined into one number of the form year*100+month so that a
                ' single comparison orders them. If only the month is missing it defaults to 99,
                ' so any year below the cutoff's first four digits is still flagged.
                If (windowYear * 100 + windowMonth) < 201408 Then
                    bolInvalidPart = True
                End If
                ' Casements are checked on width only. A width below 16 or above 36 is flagged; 16
                ' and 36 themselves pass because both comparisons are strict.
                If CSSharedFunctions.CC_IsCasement(common.Windows(intCounter)) Then
                    If (common.Windows(intCounter).Width < 16 Or common.Windows(intCounter).Width > 36) Then
                        bolInvalidPartDescription = True
                    End If
                ElseIf CSSharedFunctions.CC_IsAwning(common.Windows(intCounter)) Then
                    ' Awnings fail when width is under 20, width is over 60, height is over 42, or
                    ' width over 48 is combined with height over 36. Example: 50 x 40 fails on the
                    ' last rule, while 50 x 36 and 48 x 40 both pass.
                    If (common.Windows(intCounter).Width < 20 Or common.Windows(intCounter).Width > 60 Or common.Windows(intCounter).Height > 42 Or (common.Windows(intCounter).Width > 48 And common.Windows(intCounter).Height > 36)) Then
                        bolInvalidPartUofM = True
                    End If
                End If

                ' The glass limitation is raised when a laminated glass subunit was found, or when
                ' the unit's Glass Thickness back-end value is exactly "Triple Glazed".
                If (skipCheck Or glassType = "Triple Glazed") Then
                    bolInvalidPartPrice = True
                End If
            End If
        Next
        ' Each of the four conversion-kit messages is added once, after all windows have been
        ' scanned.
        If bolInvalidPart Then
            AddWindowLimitation_Hard("VistaLuxe Casement/Awning units produced prior to August 2014 are not available for the Evo Operator Conversion Kit because of changes with the core.", common)
        End If
        If bolInvalidPartDescription Then
            AddWindowLimitation_Hard("VistaLuxe Casements under 16"" boxsize width when over 36"" boxsize height are not available for the Evo Operator Conversion Kit.", common)
        End If
        If bolInvalidPartUofM Then
            AddWindowLimitation_Hard("VistaLuxe Awnings under 20"" boxsize width or over 60"" boxsize height or over 48"" boxsize width when over 36"" boxsize height are not available for the Evo Operator Conversion Kit.", common)
        End If
        If bolInvalidPartPrice Then
            AddWindowLimitation_Hard("VistaLuxe Casement/Awning units with Triple Glazed or Laminated glass are not available for the Evo Operator Conversion Kit.", common)
        End If


        'hardware snubber limitations
        bolInvalidPart = False
        Dim sDoorSnub As String
        Dim sHeightSnub As Single

        ' Snubber pass. It stops at the first hardware window whose Component Part is "Snubber",
        ' whose performance is Standard, and whose height is too small. Other performance values
        ' are not height-checked.
        For intX = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsComponentPartsHardware(common.Windows(intX)) Then
                sDoorSnub = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intX), "Unit", "Component Part", True, "")
                If sDoorSnub = "Snubber" Then
                    If CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intX), "Performance", "Performance", True, "") = "Standard Performance" Then
                        sHeightSnub = common.Windows(intX).Height
                        ' The limit is strict, so a height of exactly 47.5 passes.
                        If sHeightSnub < 47.5 Then
                            bolInvalidPart = True
                            Exit For
                        End If
                    End If
                End If
            End If
        Next
        If bolInvalidPart Then
            AddWindowLimitation_Hard("Unit height is under the minimum size available for a snubber : 47 1/2"" box size : 48"" rough opening.", common)
        End If

        'glazing bead limitation
        bolInvalidPart = False
        Dim sGrilleApp As String
        For intX = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsComponentPartsGlazingBead(common.Windows(intX)) Then
                ' The glazing bead kit checks the window's own grille application through
                ' GetGrilleAppBackEndValue. Only the exact value "True Divided Lites" blocks it.
                sGrilleApp = CSSharedFunctions.GetGrilleAppBackEndValue(common.Windows(intX).Grilleapp)
                If sGrilleApp = "True Divided Lites" Then
                    bolInvalidPart = True
                    Exit For
                End If
            End If
        Next
        If bolInvalidPart Then
            AddWindowLimitation_Hard("Component Part Kit glazing bead is not available for TDL units: order using Other Component category instead of the Glazing Bead category.", common)
        End If
        'direction
        bolInvalidPart = False
        ' Any component-parts window whose Which Piece answer is "Left" or "Right" adds the
        ' outside-view note once. The back-end value is fetched twice, once for each comparison.
        For i = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsComponentParts(common.Windows(i)) Then
                If CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Which Piece", True, "") = "Left" Or _
                    CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Which Piece", True, "") = "Right" Then
                    bolInvalidPart = True
                    Exit For
                End If
            End If
        Next i
        If bolInvalidPart Then
            AddWindowLimitation_ManufacturerNote("Location of this part is viewed from the outside (OSV).", common)
        End If

        'Glazing Bead
        bolInvalidPart = False
        For i = 0 To common.Windows.Count - 1
            ' The two category tests are combined with And, so both run for every window. A vinyl
            ' glazing bead whose Performance back-end value contains "Energy Performance" adds the
            ' verification note.
            If CSSharedFunctions.CC_IsComponentPartsGlazingBead(common.Windows(i)) And CSSharedFunctions.CC_IsVinyl(common.Windows(i)) Then
                If CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Performance", "Performance", True, "").Contains("Energy Performance") Then
                    bolInvalidPart = True
                    Exit For
                End If
            End If
        Next i
        If bolInvalidPart Then
            AddWindowLimitation_ManufacturerNote("Verify that the performance option selected is correct as it will determine that the correct glazing bead is ordered.", common)
        End If


        ' Component Part Kit Handles - 303 Part Quantity
        bolInvalidPart = False
        For i = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsComponentPartsHardware(common.Windows(i)) And CSSharedFunctions.CC_IsVinyl(common.Windows(i)) Then
                Dim partString As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Component Part", True, "")
                ' The Component Part back-end value (an Object) is converted with CStr and used as
                ' the lookup key. Only the exact returned string "True" raises the quantity note;
                ' an empty or any other result does not.
                Dim quantity As String = CommonConstants.PK_LookupAttribute(common.Windows(i), "303", CStr(partString), "-", "-")
                If quantity = "True" Then
                    bolInvalidPart = True
                    Exit For
                End If
            End If
        Next i
        If bolInvalidPart Then
            AddWindowLimitation_ManufacturerNote("The component part selected may contain a quantity greater than 1 based on the unit size and/or options selected. The price shown has been adjusted for the necessary quantity.", common)
        End If


        'Stand Alone Parts order line quantities greater than 10: hard
        'Stand Alone Parts vinyl extrusion MW profiles, quantities greater than 5: hard
        'Unit order line quantities greater than 99: hard
        bolInvalidPart = False
        bolInvalidPartDescription = False
        bolInvalidPartUofM = False
        ' Line-quantity pass. The quantity is read from whichever question group matches the
        ' window's category, then compared against a limit of 5, 10 or 99 depending on series and
        ' category.
        For i = 0 To common.Windows.Count - 1
            For Each mywin As Window In common.Windows

                Dim stQuantity As Single = 0.0
                ' Vinyl extrusion reads its own group, and aluminum extrusion reads "Extrusion
                ' Component Parts". Every other window, including non-parts units, reads
                ' "Component Parts" with no Nothing check on the group or question.
                If CSSharedFunctions.CC_IsStandAloneComponentPartsVinylExtrusion(common.Windows(i)) Then
                    stQuantity = common.Windows(i).QuestionGroups.Item("Vinyl Extrusion Component Parts").Questions.Item("Quantity").CurrentFloatValue
                ElseIf CSSharedFunctions.CC_IsStandAloneComponentPartsAluminumExtrusion(common.Windows(i)) Then
                    stQuantity = common.Windows(i).QuestionGroups.Item("Extrusion Component Parts").Questions.Item("Quantity").CurrentFloatValue
                Else
                    stQuantity = common.Windows(i).QuestionGroups.Item("Component Parts").Questions.Item("Quantity").CurrentFloatValue
                End If

                ' The 5 and 10 limits apply only in the "Parts" series and only to categories
                ' outside the listed exclusions. An excluded category in the Parts series falls
                ' into the Else branch, which then does nothing because that branch requires a
                ' series other than "Parts".
                If seriesName = "Parts" And Not CSSharedFunctions.CC_IsStandAloneConfiguredHardwareParts(common.Windows(i)) And Not CSSharedFunctions.CC_IsByPartNumber(common.Windows(i)) And Not CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(common.Windows(i)) And Not CSSharedFunctions.CC_IsSpecialOrderItem(common.Windows(i)) And Not CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(common.Windows(i)) And Not CSSharedFunctions.CC_IsStandAloneComponentPartsScreen(common.Windows(i)) Then
                    If CSSharedFunctions.CC_IsStandAloneComponentPartsVinylExtrusion(common.Windows(i)) Then
                        Dim stCustType As String
                        stCustType = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Vinyl Extrusion Component Parts", "Component Profile", True, "")
                        ' Vinyl extrusion profiles whose back-end value starts with "MW" allow 5
                        ' pieces, all others 10. Example: an MW profile with quantity 6 gets the
                        ' 5-piece message, while a non-MW profile with 6 passes and with 11 fails.
                        If stCustType.StartsWith("MW") Then
                            If stQuantity > 5 Then
                                bolInvalidPartDescription = True
                                Exit For

                            End If
                        Else
                            If stQuantity > 10 Then
                                bolInvalidPart = True
                                Exit For
                            End If
                        End If
                    Else

                        If stQuantity > 10 Then
                            bolInvalidPart = True
                            Exit For
                        End If

                    End If
                Else
                    ' Outside the Parts series, every window is held to 99; exactly 99 passes.
                    If seriesName <> "Parts" Then
                        If stQuantity > 99 Then
                            bolInvalidPartUofM = True
                            Exit For
                        End If
                    End If

                End If
            Next

        Next
        ' The three quantity flags map to the 10, 99 and 5 messages. They are independent, so more
        ' than one can be added.
        If bolInvalidPart Then
            AddWindowLimitation_Hard("Note: Maximum line quantity of 10 has been exceeded. If additional product is needed, please do so by creating another line.", common)
        End If
        If bolInvalidPartUofM Then
            AddWindowLimitation_Hard("Note: Maximum unit line quantity of 99 has been exceeded. If additional product is needed, please do so by creating another line.", common)
        End If
        If bolInvalidPartDescription Then
            AddWindowLimitation_Hard("Note: Maximum unit line quantity of 5 has been exceeded. If additional product is needed, please do so by creating another line.", common)
        End If

        'no need to calc the units
        bolInvalidPart = False
        ' Order-line quantity pass for stand-alone and lineal part categories. Such parts must
        ' carry their count in their own quantity question.
        For i = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsLinealBulkParts(common.Windows(i)) _
                    Or CSSharedFunctions.CC_IsStandAloneConfiguredHardwareParts(common.Windows(i)) _
                    Or CSSharedFunctions.CC_IsByPartNumber(common.Windows(i)) _
                    Or CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(common.Windows(i)) _
                    Or CSSharedFunctions.CC_IsOtherMilenixPart(common.Windows(i)) _
                    Or CSSharedFunctions.CC_IsStandAloneComponentPartsAluminumExtrusion(common.Windows(i)) _
                    Or CSSharedFunctions.CC_IsStandAloneComponentPartsVinylExtrusion(common.Windows(i)) _
                    Or CSSharedFunctions.CC_IsSpecialOrderItem(common.Windows(i)) Then

                For Each mywin As Window In common.Windows

                    ' The quantity comes from the first window set's parent group, not from window
                    ' i, so every matching window sees the same value. Any value above 1 adds the
                    ' hard message.
                    Dim WhichQuantity As Single = common.WindowSets(0).ParentWindowGroup.Quantity
                    If WhichQuantity > 1 Then
                        bolInvalidPart = True
                        Exit For
                    End If

                Next

            End If
        Next
        If bolInvalidPart Then
            AddWindowLimitation_Hard("Note: Quantities greater than 1 must be entered in the Component Part option for Quantity, not in the sales order line quantity.", common)
        End If


        'OSV
        bolInvalidPart = False
        ' Non-hardware vinyl component parts on any shape other than "Rectangle" add the trimming
        ' note once; the shape is compared through its ToString text.
        For i = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsComponentParts(common.Windows(i)) And CSSharedFunctions.CC_IsVinyl(common.Windows(i)) Then
                If Not CSSharedFunctions.CC_IsComponentPartsHardware(common.Windows(i)) Then
                    If common.Windows(i).Shape.ToString() <> "Rectangle" Then
                        bolInvalidPart = True
                        Exit For
                    End If
                End If
            End If
        Next i
        If bolInvalidPart Then
            AddWindowLimitation_ManufacturerNote("Component parts for non-rectangular units cannot be cut to fit in the factory and may require trimming in the field.", common)
        End If


        'Component Part Kit, Other
        bolInvalidPart = False
        For i = 0 To common.Windows.Count - 1
            ' This is the non-vinyl counterpart of the previous pass. Any non-hardware component
            ' part here adds the approximate-length note, whatever its shape.
            If CSSharedFunctions.CC_IsComponentParts(common.Windows(i)) And CSSharedFunctions.CC_IsVinyl(common.Windows(i)) = False Then
                If Not CSSharedFunctions.CC_IsComponentPartsHardware(common.Windows(i)) Then
                    bolInvalidPart = True
                    Exit For
                End If
            End If
        Next i
        If bolInvalidPart Then
            AddWindowLimitation_ManufacturerNote("Component parts are cut to approximate length and may require trimming in the field.", common)
        End If

        'Component Part Kit, Quantity, non-hardware
        bolInvalidPart = False
        ' Whole-number test for Kit Quantity. The Single is converted to Decimal, rounded half
        ' away from zero, formatted with "F2", converted back and compared with the original
        ' value. Any difference flags the window.
        For i = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsComponentParts(common.Windows(i)) Then
                For Each mywin As Window In common.Windows


                    Dim WhichQuantity As Single = 0.0
                    WhichQuantity = common.Windows(i).QuestionGroups.Item("Unit").Questions.Item("Kit Quantity").CurrentFloatValue
                    Dim b8 As Decimal = New Decimal
                    Dim s8 As Decimal = New Decimal
                    b8 = New Decimal(WhichQuantity)
                    b8 = Decimal.Round(b8, 0, MidpointRounding.AwayFromZero)
                    s8 = b8.ToString("F2")
                    ' Worked example: 2.5 rounds to 3, "3.00" converts back to 3, and 3 <> 2.5
                    ' flags the window. A value of 4 gives "4.00", which equals 4, so it passes.
                    If CType(s8, Single) <> WhichQuantity Then
                        bolInvalidPart = True
                        Exit For
                    End If

                Next
            End If
        Next
        If bolInvalidPart Then
            AddWindowLimitation_Hard("Kit Quantity must be a whole number: No decimals or fractions.", common)
        End If

        'LBP Quantity
        bolInvalidPart = False
        ' Same whole-number test as the kit quantity, applied to the Part Quantity of lineal-bulk
        ' parts.
        For i = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsLinealBulkParts(common.Windows(i)) Then
                For Each mywin As Window In common.Windows

                    Dim WhichQuantity As Single = 0.0
                    WhichQuantity = common.Windows(i).QuestionGroups.Item("Lineal-Bulk Parts").Questions.Item("Part Quantity").CurrentFloatValue
                    Dim b9 As Decimal = New Decimal
                    Dim s9 As Decimal = New Decimal
                    b9 = New Decimal(WhichQuantity)
                    b9 = Decimal.Round(b9, 0, MidpointRounding.AwayFromZero)
                    s9 = b9.ToString("F2")
                    If CType(s9, Single) <> WhichQuantity Then
                        bolInvalidPart = True
                        Exit For
                    End If

                Next
            End If
        Next
        If bolInvalidPart Then
            AddWindowLimitation_Hard("Part Quantity must be a whole number: No decimals or fractions.", common)
        End If


        ' Part Quantity Wood, Alm

        bolInvalidPart = False
        ' Same whole-number test, applied to the Quantity question of configured hardware and wood
        ' parts.
        For i = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsStandAloneConfiguredHardwareParts(common.Windows(i)) Or CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(common.Windows(i)) Then
                For Each mywin As Window In common.Windows
                    Dim WhichQuantity As Single = 0.0
                    WhichQuantity = common.Windows(i).QuestionGroups.Item("Component Parts").Questions.Item("Quantity").CurrentFloatValue
                    Dim b10 As Decimal = New Decimal
                    Dim s10 As Decimal = New Decimal
                    b10 = New Decimal(WhichQuantity)
                    b10 = Decimal.Round(b10, 0, MidpointRounding.AwayFromZero)
                    s10 = b10.ToString("F2")
                    If CType(s10, Single) <> WhichQuantity Then
                        bolInvalidPart = True
                        Exit For
                    End If

                Next
            End If
        Next
        If bolInvalidPart Then
            AddWindowLimitation_Hard("Part Quantity must be a whole number: No decimals or fractions.", common)
        End If

        ' Part Quantity, Wood, Alm
        bolInvalidPart = False
        For i = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsStandAloneConfiguredHardwareParts(common.Windows(i)) Or CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(common.Windows(i)) Then
                For Each mywin As Window In common.Windows

                    Dim WhichQuantity As Single = 0.0
                    WhichQuantity = common.Windows(i).QuestionGroups.Item("Component Parts").Questions.Item("Quantity").CurrentFloatValue
                    ' The range is inclusive: 1 and 1000 pass, while 0.5, 0 and 1001 fail. This
                    ' check is separate from the whole-number check above, so a value such as 1.5
                    ' passes here.
                    If WhichQuantity > 1000 Or WhichQuantity < 1 Then
                        bolInvalidPart = True
                        Exit For
                    End If

                Next
            End If
        Next
        If bolInvalidPart Then
            AddWindowLimitation_Hard("Part Quantity not in valid range:must be between 1 and 1000 per sales order line", common)
        End If

        ' Part Quantity, BP
        bolInvalidPart = False
        ' By-part-number and special-order items get the same whole-number test, reading Quantity
        ' from the Part group.
        For i = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsByPartNumber(common.Windows(i)) Or CSSharedFunctions.CC_IsSpecialOrderItem(common.Windows(i)) Then
                For Each mywin As Window In common.Windows

                    Dim WhichQuantity As Single = 0.0
                    WhichQuantity = common.Windows(i).QuestionGroups.Item("Part").Questions.Item("Quantity").CurrentFloatValue
                    Dim b11 As Decimal = New Decimal
                    Dim s11 As Decimal = New Decimal
                    b11 = New Decimal(WhichQuantity)
                    b11 = Decimal.Round(b11, 0, MidpointRounding.AwayFromZero)
                    s11 = b11.ToString("F2")
                    If CType(s11, Single) <> WhichQuantity Then
                        bolInvalidPart = True
                        Exit For
                    End If

                Next
            End If
        Next
        If bolInvalidPart Then
            AddWindowLimitation_Hard("Part Quantity must be a whole number.  No decimals or fractions are allowed.", common)
        End If

        ' Part Quantity, BP
        bolInvalidPart = False
        For i = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsByPartNumber(common.Windows(i)) Or CSSharedFunctions.CC_IsSpecialOrderItem(common.Windows(i)) Then
                For Each mywin As Window In common.Windows

                    Dim WhichQuantity As Single = 0.0
                    WhichQuantity = common.Windows(i).QuestionGroups.Item("Part").Questions.Item("Quantity").CurrentFloatValue
                    ' Same inclusive 1 to 1000 range, applied to Part group quantities. The
                    ' message wording differs slightly from the wood/hardware version.
                    If WhichQuantity > 1000 Or WhichQuantity < 1 Then
                        bolInvalidPart = True
                        Exit For
                    End If

                Next
            End If
        Next
        If bolInvalidPart Then
            AddWindowLimitation_Hard("Part Quantity not in valid range.  Must be between 1 and 1000 per sales order line.", common)
        End If

        'multi-point lock
        bolInvalidPart = False
        Dim strLock As String
        For intCounter = 0 To common.Windows.Count - 1

            ' The Component Part value is fetched for every window before the category test, but
            ' it is only acted on for component hardware whose value is exactly "Multi Point
            ' Center Gear".
            strLock = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Unit", "Component Part", True, "")
            If CSSharedFunctions.CC_IsComponentPartsHardware(common.Windows(intCounter)) Then
                If strLock = "Multi Point Center Gear" Then
                    bolInvalidPart = True
                    Exit For
                End If
            End If
        Next
        If bolInvalidPart Then
            AddWindowLimitation_ManufacturerNote("Service credit for a Multi Point Center Gear will only be given upon return of the original part", common)
        End If

        'multi-point lock
        bolInvalidPart = False
        For intCounter = 0 To common.Windows.Count - 1

            ' This pass reads Door Hardware from the Component Parts group of any component-parts
            ' window. An exact "Multi-Point Lock" adds a note with the same text as the previous
            ' pass.
            strLock = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Door Hardware", True, "")
            If CSSharedFunctions.CC_IsComponentParts(common.Windows(intCounter)) Then
                If strLock = "Multi-Point Lock" Then
                    bolInvalidPart = True
                    Exit For
                End If
            End If
        Next
        If bolInvalidPart Then
            AddWindowLimitation_ManufacturerNote("Service credit for a Multi Point Center Gear will only be given upon return of the original part", common)
        End If
        'Part Length: Casing, Jambs, Trim, Glazing Bead, Aluminum Face Flashing  - hard limitation

        Dim dActual As Single
        Dim dAvailable As Single
        bolInvalidPart = False
        Dim strCategory As String
        Dim strSeries As String
        ' Maximum length for lineal exterior casing, interior casing and glazing bead. The first
        ' window that exceeds its looked-up maximum ends the pass.
        For intCounter = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsLinealExteriorCasing(common.Windows(intCounter)) Or CSSharedFunctions.CC_IsLinealInteriorCasing(common.Windows(intCounter)) _
                Or CSSharedFunctions.CC_IsLinealGlazingBead(common.Windows(intCounter)) Then

                dActual = 0.0
                dAvailable = 0.0
                strCategory = ""
                strSeries = ""

                ' Both casing answers come from the first window's ParentWrapping, not from the
                ' window being checked. Every lineal window therefore shares one exterior and one
                ' interior casing choice.
                Dim sExterior As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
                Dim sInterior As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories", True, "")
                Dim sGrilleApp2 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Glass", "Glazing Bead", True, "")

                'select the category
                If CSSharedFunctions.CC_IsLinealExteriorCasing(common.Windows(intCounter)) Then
                    strCategory = sExterior
                ElseIf CSSharedFunctions.CC_IsLinealInteriorCasing(common.Windows(intCounter)) Then
                    strCategory = sInterior
                ElseIf CSSharedFunctions.CC_IsLinealGlazingBead(common.Windows(intCounter)) Then
                    strCategory = "Glazing Bead"
                End If
                'select the series
                strSeries = seriesName

                ' A "Plug" exterior casing skips the check for all three categories, including
                ' interior casing and glazing bead, because only sExterior is tested.
                If Not sExterior.Contains("Plug") Then
                    'get and check avaible length for this part
                    dAvailable = CommonConstants.PK_LookupAttribute(common.Windows(intCounter), "299", strCategory, strSeries, "Max")
                    ' The maximum is returned by the lookup keyed on category, series and "Max",
                    ' and is assigned into a Single. Part Length is then read directly from the
                    ' Lineal-Bulk Parts group.
                    dActual = common.Windows(intCounter).QuestionGroups.Item("Lineal-Bulk Parts").Questions.Item("Part Length").CurrentFloatValue

                    ' The comparison is strict. With a returned maximum of 96, a length of 96
                    ' passes and 96.5 fails.
                    If dActual > dAvailable Then
                        bolInvalidPart = True
                        Exit For
                    End If
                End If

            End If
        Next
        If bolInvalidPart Then
            AddWindowLimitation_Hard("Part length exceeds the maximum available for this profile.", common)
        End If

        'LBP Length - hard limitation for Ext/Int Casing based on category length min
        bolInvalidPart = False
        ' Minimum-length counterpart of the previous pass, with a fixed minimum of 6 and the same
        ' Plug exemption based on the first window's exterior casing.
        For i1 = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsLinealExteriorCasing(common.Windows(i1)) Or CSSharedFunctions.CC_IsLinealInteriorCasing(common.Windows(i1)) _
                Or CSSharedFunctions.CC_IsLinealGlazingBead(common.Windows(i1)) Then

                Dim dPartLength As Single = 0.0
                Dim dMin As Single = 0.0

                Dim sExterior As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")

                dMin = 6
                ' Strict test: 6 passes and 5.9 adds the 6-inch message.
                If Not sExterior.Contains("Plug") Then
                    dPartLength = common.Windows(i1).QuestionGroups.Item("Lineal-Bulk Parts").Questions.Item("Part Length").CurrentFloatValue

                    If dPartLength < dMin Then
                        bolInvalidPart = True
                        Exit For
                    End If
                End If
            End If
        Next
        If bolInvalidPart Then
            AddWindowLimitation_Hard("Part length is less than the minimum 6"" available for this profile.", common)
        End If

        'Weatherstrip quantity and length received
        bolInvalidPart = False
        ' Builds a per-window note describing what will be received, for example "A quantity of
        ' <Num2Frac(quantity)> piece(s): each at <Num2Frac(length)> inches". Unlike most passes,
        ' the note is added inside the loop.
        For intCounter = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsStandAloneComponentPartsWstp(common.Windows(intCounter)) Then
                Dim dQuantity As Single = 0.0
                dQuantity = common.Windows(intCounter).QuestionGroups.Item("Component Parts").Questions.Item("Quantity").CurrentFloatValue
                ' A quantity of at least 1 enables the note; a fractional quantity below 1 does
                ' not set the flag.
                If dQuantity >= 1 Then
                    bolInvalidPart = True
                End If
                Dim sQuantity As String = CommonConstants.Num2Frac(dQuantity)
                Dim sSize As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Size", True, "")
                Dim dPartLength As Single = common.Windows(intCounter).QuestionGroups.Item("Component Parts").Questions.Item("Specify Part Length").CurrentFloatValue
                Dim sPartLength As String = CommonConstants.Num2Frac(dPartLength)

                ' The note is cleared for any Size other than inches or lineal feet, because
                ' limitString has no wording for other units.
                If Not (sSize = "Specify in Inches" Or sSize = "Lineal Feet") Then
                    bolInvalidPart = False
                End If
                If sSize = "Specify in Inches" Then
                    limitString = "A quantity of " & sQuantity & " piece(s): each at  " & sPartLength & " inches will be received."
                End If
                If sSize = "Lineal Feet" Then
                    limitString = "A quantity of " & sQuantity & " piece(s): each at  " & sPartLength & " feet will be received."
                End If
                ' The note uses limitString as just rebuilt for this window. When the size matches
                ' neither unit, the flag is False and nothing is added.
                If bolInvalidPart Then
                    AddWindowLimitation_ManufacturerNote(limitString, common)
                End If
            End If
        Next

        'Extension Jamb face dimension maximum
        bolInvalidPart = False
        ' Extension jamb maximum face pass. It covers wood parts that are not grow-profile parts
        ' and whose Part Category is exactly "Extension Jambs".
        For intCounter = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(common.Windows(intCounter)) And Not CSSharedFunctions.CC_IsGrowProfileWoodPart(common.Windows(intCounter)) Then
                Dim sCategory As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Part Category", True, "")
                Dim sProfile As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Component Profile", True, "")
                Dim sMinFace As String = ""
                Dim sMaxFace As String = ""

                If sCategory = "Extension Jambs" Then
                    Dim dFace As Single = common.Windows(intCounter).QuestionGroups.Item("Component Parts").Questions.Item("Plane Down To This Face Dimension").CurrentFloatValue
                    ' The lookup returns a "max::min" string for the profile. An empty result
                    ' leaves both limits empty, and the maximum test below is then skipped.
                    Dim strTempReturned As String = CommonConstants.PK_LookupAttribute(common.Windows(intCounter), "353", CStr(sProfile), "-", "-")
                    If strTempReturned <> "" Then
                        Dim arrFace() As String = Split(strTempReturned, "::")
                        ' The maximum is taken from the first field whenever there are at least
                        ' two fields, but the minimum only when there are exactly two.
                        If UBound(arrFace) > 0 Then
                            sMaxFace = arrFace(0)
                        End If
                        If UBound(arrFace) = 1 Then
                            sMinFace = arrFace(1)
                        End If
                    End If

                    Dim oFace As Object = dFace
                    Dim oMinFace As Object = CommonConstants.Frac2Num(sMinFace)
                    Dim oMaxFace As Object = CommonConstants.Frac2Num(sMaxFace)
                    ' The maximum is enforced only when it converts to a positive number. The
                    ' comparison is strict, so a face equal to the maximum passes.
                    If oMaxFace > 0 AndAlso oFace > oMaxFace Then
                        bolInvalidPart = True
                        Exit For
                    End If
                End If
            End If
        Next
        If bolInvalidPart Then
            AddWindowLimitation_Hard("Extension Jamb Face Dimension exceeds the maximum dimension available for this profile.", common)
        End If

        'Extension Jamb face dimension minimum
        bolInvalidPart = False
        ' Minimum-face counterpart, using the same lookup and parsing.
        For intCounter = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(common.Windows(intCounter)) And Not CSSharedFunctions.CC_IsGrowProfileWoodPart(common.Windows(intCounter)) Then
                Dim sCategory As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Part Category", True, "")
                Dim sProfile As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Component Profile", True, "")
                Dim sMinFace As String = ""
                Dim sMaxFace As String = ""

                If sCategory = "Extension Jambs" Then
                    Dim dFace As Single = common.Windows(intCounter).QuestionGroups.Item("Component Parts").Questions.Item("Plane Down To This Face Dimension").CurrentFloatValue
                    Dim strTempReturned As String = CommonConstants.PK_LookupAttribute(common.Windows(intCounter), "353", CStr(sProfile), "-", "-")
                    If strTempReturned <> "" Then
                        Dim arrFace() As String = Split(strTempReturned, "::")
                        If UBound(arrFace) > 0 Then
                            sMaxFace = arrFace(0)
                        End If
                        If UBound(arrFace) = 1 Then
                            sMinFace = arrFace(1)
                        End If
                    End If

                    Dim oFace As Object = dFace
                    Dim oMinFace As Object = CommonConstants.Frac2Num(sMinFace)
                    Dim oMaxFace As Object = CommonConstants.Frac2Num(sMaxFace)
                    ' Unlike the maximum pass, there is no positive-value guard here. The face is
                    ' compared directly with whatever Frac2Num returns for the minimum field.
                    If oFace < oMinFace Then
                        bolInvalidPart = True
                        Exit For
                    End If
                End If
            End If
        Next
        If bolInvalidPart Then
            AddWindowLimitation_Hard("Extension Jamb Face Dimension is less than the minimum dimension available for this profile.", common)
        End If

        'Kerf profiles, minimum face dimension
        bolInvalidPart = False
        For intCounter = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(common.Windows(intCounter)) Then
                Dim sCategory As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Part Category", True, "")
                Dim sProfile As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Component Profile", True, "")
                Dim sKerf As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Kerf Jamb", True, "")
                Dim bolKerfProfile As Boolean = False

                If sCategory = "Extension Jambs" Then
                    Dim dFace As Single = common.Windows(intCounter).QuestionGroups.Item("Component Parts").Questions.Item("Plane Down To This Face Dimension").CurrentFloatValue
                    ' A profile containing any of these four codes always carries a kerf. The
                    ' grow-profile exclusion used by the face-limit passes is not applied here.
                    If sProfile.contains("4276") Or sProfile.contains("4553") Or sProfile.contains("4299") Or sProfile.contains("4483") Then
                        bolKerfProfile = True
                    End If
                    ' Kerf profiles need a face of at least 0.75: 0.625 fails and 0.75 passes.
                    If bolKerfProfile AndAlso dFace < 0.75 Then
                        bolInvalidPart = True
                        Exit For
                    End If
                End If
            End If
        Next
        If bolInvalidPart Then
            AddWindowLimitation_Hard("Selected Profile less than minimum face dimension: Minimum 3/4"" : This profile automatically contains a kerf.", common)
        End If

        'Kerf Jamb, minimum plane down dimension
        bolInvalidPart = False
        For intCounter = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(common.Windows(intCounter)) Then
                Dim sCategory As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Part Category", True, "")
                Dim sProfile As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Component Profile", True, "")
                Dim sKerf As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Kerf Jamb", True, "")
                Dim bolKerfProfile As Boolean = False
                Dim bolKerfAllowed As Boolean = False

                If sCategory = "Extension Jambs" Then
                    Dim dFace As Single = common.Windows(intCounter).QuestionGroups.Item("Component Parts").Questions.Item("Plane Down To This Face Dimension").CurrentFloatValue
                    ' These seven profile codes are the ones that may not be used for a kerf jamb
                    ' with a face of 1 or less; the message points to the kerf profiles instead.
                    If sProfile.contains("4264") Or sProfile.contains("4484") Or sProfile.contains("4268") Or sProfile.contains("4485") Or sProfile.contains("4255") Or sProfile.contains("4552") Or sProfile.contains("4873") Then
                        bolKerfProfile = True
                    End If
                    ' Despite its name, bolKerfAllowed marks the rejected combination: a face of 1
                    ' or less together with Kerf Jamb "Yes". Example: face 1.0 with Kerf "Yes" on
                    ' a listed profile fails, while 1.25 passes.
                    If dFace <= 1 And sKerf = "Yes" Then
                        bolKerfAllowed = True
                    End If
                    If bolKerfProfile And bolKerfAllowed Then
                        bolInvalidPart = True
                        Exit For
                    End If
                End If
            End If
        Next
        If bolInvalidPart Then
            AddWindowLimitation_Hard("Selected Profile is less than the minimum allowed for plane down dimension. Use profile 4276/4553 or 4299/4483 for Kerf Jamb with 1"" face or less.", common)
        End If

        'Wood Parts length restrictions, hard messages
        bolInvalidPart = False
        ' Wood part maximum length. The limit is chosen from a five-field lookup string according
        ' to the Fingerjoints answer. It is sent as an overrideable sizing limitation, so
        ' strOverrideSize can take effect.
        For intCounter = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(common.Windows(intCounter)) Then
                'get cat and profile
                Dim sCategory As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Part Category", True, "")
                Dim sProfile As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Component Profile", True, "")
                Dim sFingerjoints As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Fingerjoints", True, "")
                Dim sProfileLocation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Location", True, "")

                'get UoM data
                Dim defaultMaxLength As Single = common.Windows(intCounter).QuestionGroups.Item("Component Parts").Questions.Item("Default Length").CurrentFloatValue
                ' The length comes directly from the Component Part Length question.
                ' defaultMaxLength is read but does not take part in the comparison.
                Dim dLength As Single = common.Windows(intCounter).QuestionGroups.Item("Component Parts").Questions.Item("Component Part Length").CurrentFloatValue

                'get the udl data
                Dim specifiedLength As String = sCategory & "::" & sProfileLocation
                ' The lookup is keyed on the profile plus "category::location", so the same
                ' profile can have different limits per category and location.
                Dim foundLength As String = CommonConstants.PK_LookupAttribute(common.Windows(intCounter), "351", CStr(sProfile), specifiedLength, "-")
                ' Custom profiles bypass the lookup with fixed fields, so their effective maximum
                ' is 120 whichever fingerjoint option applies: 120 passes and 121 fails.
                If sProfile = "Not Listed / Custom" Then
                    foundLength = "0::120::120::120::120"
                End If

                Dim sUOM As String = ""
                Dim sOthoMaxLength As String = ""
                Dim othomaxLength As Single = 0.0F
                Dim sFjPref As String = ""
                Dim sValidMaxLength As String = ""
                Dim validMaxLength As Single = 0.0F
                Dim sFingerjoint As String = CStr(0)
                Dim fingerjointMaxLength As Single = 0.0F

                ' Field positions are: 0 unit of measure, 1 a second maximum, 2 the fingerjointed
                ' maximum, 3 another maximum, and 4 the maximum used without fingerjoints. Field 4
                ' is read only when there are exactly five fields; otherwise its default text "0"
                ' remains.
                If foundLength <> "" Then
                    Dim fjArray As String() = Split(foundLength, "::")
                    If UBound(fjArray) > 0 Then sUOM = fjArray(0)
                    If UBound(fjArray) > 1 Then
                        sOthoMaxLength = fjArray(1)
                        If IsNumeric(sOthoMaxLength) Then othomaxLength = CType(sOthoMaxLength, Single)
                    End If
                    If UBound(fjArray) > 2 Then sFjPref = fjArray(2)
                    If UBound(fjArray) > 3 Then
                        sValidMaxLength = fjArray(3)
                        If IsNumeric(sValidMaxLength) Then validMaxLength = CType(sValidMaxLength, Single)
                    End If
                    If UBound(fjArray) = 4 Then sFingerjoint = fjArray(4)
                End If

                Dim oLength As Object = dLength
                ' An empty Fingerjoints answer or "No Fingerjoints" uses field 4; any other answer
                ' uses field 2. With an empty lookup result, the limit comes from Frac2Num of "0"
                ' or of an empty string.
                If sFingerjoints = "" Then
                    fingerjointMaxLength = CType(CommonConstants.Frac2Num(sFingerjoint), Single)
                ElseIf sFingerjoints <> "No Fingerjoints" Then
                    fingerjointMaxLength = CType(CommonConstants.Frac2Num(sFjPref), Single)
                Else
                    fingerjointMaxLength = CType(CommonConstants.Frac2Num(sFingerjoint), Single)
                End If

                ' Only the first window over its limit is needed, because the flag produces a
                ' single overrideable message after the loop.
                If oLength > fingerjointMaxLength Then
                    bolInvalidPart = True
                    Exit For
                End If
            End If

        Next

        If bolInvalidPart Then
            limitString = "Component Part Length exceeds the maximum length available for this profile."
            AddWindowLimitation_Sizing_Overrideable(limitString, common, strOverrideSize)
        End If

        ' Wood part minimum length. There are two rules, and the loop stops at the first failure
        ' of either, so only one of the two messages can come from this pass.
        Dim bInvalidMinSashHorns As Boolean = False
        bolInvalidPart = False
        For intCounter = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(common.Windows(intCounter)) Then

                'reset
                Dim dLength As Single = 0.0
                Dim dProfileMinLength As Single = 0.0

                ' Despite its name, sCategory holds the Component Profile value, and the OG LUG
                ' test below matches against it.
                Dim sCategory As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Component Profile", True, "")

                Dim dProfileLength As Single = common.Windows(intCounter).QuestionGroups.Item("Component Parts").Questions.Item("Default Length").CurrentFloatValue
                dProfileMinLength = CType(6, Single)
                dLength = common.Windows(intCounter).QuestionGroups.Item("Component Parts").Questions.Item("Component Part Length").CurrentFloatValue


                ' Ordinary profiles need at least 6. Profiles containing "OG LUG" may not be
                ' shorter than their own Default Length. Example: an OG LUG profile with default
                ' 30 and length 28 raises the default-length message.
                If Not sCategory.Contains("OG LUG") Then
                    If dLength < dProfileMinLength Then
                        bolInvalidPart = True
                        Exit For
                    End If
                Else

                    If dLength < dProfileLength Then
                        bInvalidMinSashHorns = True
                        Exit For
                    End If
                End If

            End If

        Next

        If bolInvalidPart Then
            AddWindowLimitation_Hard("Part length is less than the minimum 6"" available for this profile.", common)
        End If

        If bInvalidMinSashHorns Then
            AddWindowLimitation_Hard("Part length cannot be less than default length for this profile.", common)
        End If

        'Validate Length min/max for Door/Window Weatherstrip
        bolInvalidPart = False
        ' Weatherstrip minimum length. The unit of the entered length follows the Size answer: 12
        ' for inches, 1 for lineal feet.
        Dim bolInvalidPartMin As Boolean = False
        For intCounter = 0 To common.Windows.Count - 1

            If CSSharedFunctions.CC_IsStandAloneComponentPartsWindowWeatherstrip(common.Windows(intCounter)) Or CSSharedFunctions.CC_IsStandAloneComponentPartsDoorWeatherstrip(common.Windows(intCounter)) Then
                Dim strSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Size", True, "")
                Dim dActualLength As Single = 0.0F
                Dim minValue As Single = 0.0F
                ' Any other Size leaves minValue at 0, and the inner test below does not set a
                ' flag for it, so such windows cannot fail here.
                If strSize = "Specify in Inches" Then
                    minValue = CType(12, Single)
                ElseIf strSize = "Lineal Feet" Then
                    minValue = CType(1, Single)
                End If

                'get and check avaible length for this part
                dActualLength = common.Windows(intCounter).QuestionGroups.Item("Component Parts").Questions.Item("Specify Part Length").CurrentFloatValue

                ' Strict tests: 11.5 inches fails and 12 passes; 0.75 feet sets the separate feet
                ' flag.
                If dActualLength < minValue Then
                    If strSize = "Specify in Inches" Then
                        bolInvalidPart = True
                        Exit For
                    ElseIf strSize = "Lineal Feet" Then
                        bolInvalidPartMin = True
                        Exit For
                    End If
                End If
            End If
        Next
        If bolInvalidPart Then
            AddWindowLimitation_Hard("Part length is less than the minimum 12"" available for this profile.", common)
        End If
        If bolInvalidPartMin Then
            AddWindowLimitation_Hard("Part length is less than the minimum 1 foot available for this profile.", common)
        End If

        'Weatherstrip maximum length per piece
        bolInvalidPart = False
        Dim bolInvalidPartQty As Boolean = False

        ' Weatherstrip maximum piece length. The limit is the first "|" field of
        ' PKPartsReturnPartLength for the visible part number, with a fallback when that value is
        ' 0 or at least 999.
        For i = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsStandAloneComponentPartsWindowWeatherstrip(common.Windows(i)) Or CSSharedFunctions.CC_IsStandAloneComponentPartsDoorWeatherstrip(common.Windows(i)) Then
                'get the UOM
                Dim sUoM2 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Component Parts", "Size", True, "")

                Dim sUOMComponentPart As String = ""
                ' The component unit of measure and the part number are read only when their
                ' questions are visible; otherwise each stays empty.
                If common.Windows(i).QuestionGroups.Item("Component Parts") IsNot Nothing AndAlso common.Windows(i).QuestionGroups.Item("Component Parts").Questions.Item("Component Part Unit of Measure") IsNot Nothing AndAlso common.Windows(i).QuestionGroups.Item("Component Parts").Questions.Item("Component Part Unit of Measure").Visible Then
                    sUOMComponentPart = common.Windows(i).QuestionGroups.Item("Component Parts").Questions.Item("Component Part Unit of Measure").CurrentStringValue
                End If

                Dim sPartNumber As String = ""
                If common.Windows(i).QuestionGroups.Item("Component Parts") IsNot Nothing AndAlso common.Windows(i).QuestionGroups.Item("Component Parts").Questions.Item("Part Number") IsNot Nothing AndAlso common.Windows(i).QuestionGroups.Item("Component Parts").Questions.Item("Part Number").Visible Then
                    sPartNumber = common.Windows(i).QuestionGroups.Item("Component Parts").Questions.Item("Part Number").CurrentStringValue
                End If

                'get the length
                Dim Length As Single = 0.0
                Dim dDefaultQuantity As Single = 0.0
                If sUoM2 = "Specify in Inches" Then
                    Length = common.Windows(i).QuestionGroups.Item("Component Parts").Questions.Item("Specify Part Length").CurrentFloatValue
                    Dim bQuantity As Decimal = 0.0

                    If sPartNumber <> "" Then
                        ' Only the first "|"-separated field is used. It is converted with
                        ' Frac2Num into a Decimal limit.
                        Dim sLengthNumber() As String = Split(CSSharedFunctions.PKPartsReturnPartLength(common.Windows(i), sPartNumber), "|")
                        Dim sLengthValue As String = sLengthNumber(0)
                        bQuantity = CType(CommonConstants.Frac2Num(sLengthValue), Decimal)
                        ' A zero or 999-and-above result is replaced by a default of 3000 for
                        ' inches; the lineal-feet branch uses 250 instead.
                        If bQuantity = 0 Or bQuantity >= 999 Then
                            bQuantity = 3000
                        End If
                    End If

                    If Length > bQuantity Then
                        bolInvalidPart = True
                        Exit For
                    End If
                ElseIf sUoM2 = "Lineal Feet" Then
                    Length = common.Windows(i).QuestionGroups.Item("Component Parts").Questions.Item("Specify Part Length").CurrentFloatValue
                    Dim bQuantity As Decimal = 0.0
                    If sPartNumber <> "" Then
                        Dim sLengthNumber() As String = Split(CSSharedFunctions.PKPartsReturnPartLength(common.Windows(i), sPartNumber), "|")
                        Dim sLengthValue As String = sLengthNumber(0)
                        bQuantity = CType(CommonConstants.Frac2Num(sLengthValue), Decimal)
                        If bQuantity = 0 Or bQuantity >= 999 Then
                            bQuantity = 250
                        End If
                    End If

                    ' When the component unit of measure contains "EACH", the length in feet is
                    ' multiplied by 12 before comparing. Example: 10 feet EACH becomes 120 and
                    ' fails against a limit of 96.
                    If sUOMComponentPart.Contains("EACH") Then
                        Dim checkLength As Single = Length * 12
                        If checkLength > bQuantity Then
                            bolInvalidPartQty = True
                            Exit For
                        End If
                    Else
                        If Length > bQuantity Then
                            bolInvalidPartQty = True
                            Exit For
                        End If
                    End If

                End If
            End If
        Next

        ' Inch and feet failures share one message, so the two flags are combined here.
        If bolInvalidPart Or bolInvalidPartQty Then
            AddWindowLimitation_Hard("Part length entered is greater than the largest piece available for this profile and color.", common)
        End If

        'Added limitation for STP Stops 19/32nd downsize on all units prior to #614
        'Cannot set the limitation by time, there is no year field on Part
        'This Limitation must be updated once US 1473 has been deployed for resolution
        bolInvalidPart = False
        ' Replacement-stop note. Any wood part in category "Stops" whose profile contains one of
        ' three codes sets the flag, and there is no early exit.
        For intCounter = 0 To common.Windows.Count - 1

            If CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(common.Windows(intCounter)) Then

                Dim sCategory As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Part Category", True, "")

                Dim sProfile As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Component Profile", True, "")

                If sCategory = "Stops" Then
                    If sProfile.contains("4691") Or sProfile.contains("4692") Or sProfile.contains("4694") Then
                        bolInvalidPart = True
                    End If

                End If

            End If
        Next

        If bolInvalidPart Then
            AddWindowLimitation_ManufacturerNote("Additional parts are required for installation if the selected profile replacement stops are for a pre-#614 unit - Attachment Brackets (5156860), Interior Stop Holder (5158770), and Screws (5159160)", common)
        End If

        'Wood Parts Width restrictions, hard message
        bolInvalidPart = False
        bolInvalidPartDescription = False
        For intCounter = 0 To common.Windows.Count - 1
            ' Minimum width for grow-profile wood parts. Listed profiles are checked against a
            ' looked-up minimum. Custom profiles are checked against the width recorded in the
            ' wood parts profile table.
            If CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(common.Windows(intCounter)) And CSSharedFunctions.CC_IsGrowProfileWoodPart(common.Windows(intCounter)) Then

                Dim sCustWidth As String = ""
                Dim dActualWidth As Single = 0.0

                sCustWidth = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Profile Width", True, "")
                dActualWidth = common.Windows(intCounter).QuestionGroups.Item("Component Parts").Questions.Item("Profile Width").CurrentFloatValue

                ' apply limits based on profile and category
                Dim sCategory2 As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Part Category", True, "")

                Dim sProfile2 As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Component Profile", True, "")

                'get the min/max profile
                Dim strTempProfileDimensions As String = ""
                Dim sMinWidth As String = ""
                Dim strTempReturned As String = ""

                'do a custom check for custom profiles
                If Not sProfile2.contains("Custom") Then
                    ' The lookup keyed only on the profile returns "min::max". When there are at
                    ' least two fields, the first is both the minimum and the comparison base.
                    strTempReturned = CommonConstants.PK_LookupAttribute(common.Windows(intCounter), "387", CStr(sProfile2), "-", "-")
                    If strTempReturned <> "" Then
                        Dim arrProfileDimensions() As String = Split(strTempReturned, "::")
                        'these are in short inches ex: 8::8_1/2
                        If UBound(arrProfileDimensions) > 0 Then
                            sMinWidth = arrProfileDimensions(0)
                            strTempProfileDimensions = arrProfileDimensions(0)
                        End If
                    End If

                    Dim ds1 As Object = CommonConstants.Frac2Num(sCustWidth)
                    Dim db1 As Object = CommonConstants.Frac2Num(strTempProfileDimensions)
                    Dim dw1 As Object = CommonConstants.Frac2Num(sMinWidth)

                    ' A width of 0 always fails, as does any width below the converted minimum.
                    ' With a first field that converts to 8, a width of 7.5 fails. The first
                    ' failing listed profile ends the whole pass, so later custom windows are not
                    ' examined.
                    If dActualWidth < db1 Or dActualWidth = 0.0 Then
                        bolInvalidPart = True
                        Exit For

                    End If
                End If


                'else we have a custom profile
                Dim strTempCustom As String = ""
                Dim strTempProfileText As String = ""

                ' A custom profile takes its name from the "Custom WoodPart Profile" text
                ' question. The name is used only when that question exists, is of type Text and
                ' has a value.
                If sProfile2.Contains("Custom") Then
                    Dim questionGroup1 As QuestionGroup = common.Windows(intCounter).QuestionGroups.Item("Component Parts")
                    If questionGroup1 IsNot Nothing Then
                        Dim question1 As Question = questionGroup1.Questions.Item("Custom WoodPart Profile")
                        If Not question1 Is Nothing Then
                            If question1.QuestionType = QuestionTypes.Text AndAlso question1.CurrentStringValue IsNot Nothing Then
                                strTempProfileText = question1.CurrentStringValue
                            End If
                        End If
                    End If
                End If

                If strTempProfileText <> "" Then
                    ' BOM_GetWoodPartsProfile returns a DataTable for the custom profile name. The
                    ' table is disposed after its rows have been read.
                    Dim aRows As DataTable = CSSharedFunctions.BOM_GetWoodPartsProfile(common.Windows(intCounter).LibraryObject, strTempProfileText)

                    If aRows IsNot Nothing Then
                        ' The first row with a non-empty "Profile Width" cell sets strTempCustom.
                        ' The Exit For leaves only the column loop, and the empty-string guard
                        ' keeps later rows from overwriting the first value.
                        For Each dc As DataRow In aRows.Rows
                            If dc IsNot Nothing Then
                                For Each column As DataColumn In aRows.Columns
                                    Dim valueField As String = column.ColumnName.ToString
                                    If valueField = "Profile Width" Then
                                        If Not IsDBNull(valueField = "Profile Width") Then
                                            If strTempCustom = "" AndAlso dc(valueField).ToString <> "" Then
                                                strTempCustom = dc(valueField).ToString
                                                Exit For
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next
                        aRows.Dispose()
                    End If

                    ' Only "VARIES" triggers a message. A width of 0 raises both the minimum-width
                    ' and the custom-profile messages, while any other width raises just the
                    ' custom-profile message.
                    If strTempCustom = "VARIES" Then 'this needs to be a table
                        If dActualWidth = 0 Then
                            bolInvalidPart = True
                            bolInvalidPartDescription = True
                        Else
                            bolInvalidPartDescription = True
                        End If
                    End If
                End If
            End If
        Next
        ' Both messages go through Sizing_Overrideable, so strOverrideSize can accept them.
        If bolInvalidPart Then
            limitString = "Profile width is less than the minimum dimension available for this profile."
            AddWindowLimitation_Sizing_Overrideable(limitString, common, strOverrideSize)
        End If
        If bolInvalidPartDescription Then
            limitString = "Custom Profile has been selected."
            AddWindowLimitation_Sizing_Overrideable(limitString, common, strOverrideSize)
        End If

        'Wood Parts Width maximum restrictions, hard message
        bolInvalidPart = False
        ' Maximum width for grow-profile wood parts. There is no Exit For, so every window is
        ' scanned and the flag stays True once set.
        For intCounter = 0 To common.Windows.Count - 1

            If CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(common.Windows(intCounter)) And CSSharedFunctions.CC_IsGrowProfileWoodPart(common.Windows(intCounter)) Then

                Dim sCustWidth As String = ""
                Dim dActualWidth As Single = 0.0

                sCustWidth = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Profile Width", True, "")
                dActualWidth = common.Windows(intCounter).QuestionGroups.Item("Component Parts").Questions.Item("Profile Width").CurrentFloatValue

                ' apply limits based on profile and category
                Dim sCategory As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Part Category", True, "")

                Dim sProfile As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Component Profile", True, "")

                'get the min/max profile
                Dim sMaxWidth As String = ""
                Dim sMinWidth As String = ""

                'get the udl data
                Dim strTempReturned As String = CommonConstants.PK_LookupAttribute(common.Windows(intCounter), "387", CStr(sProfile), "-", "-")
                If strTempReturned <> "" Then
                    Dim arrProfileDimensions() As String = Split(strTempReturned, "::")
                    'these are in short inches ex: 8::8_1/2
                    If UBound(arrProfileDimensions) > 0 Then
                        ' The maximum is the second field, which in the stored short-inch form
                        ' looks like 8_1/2 in the existing example. It is read whenever there are
                        ' at least two fields.
                        sMinWidth = arrProfileDimensions(0)
                    End If
                    If UBound(arrProfileDimensions) >= 1 Then
                        sMaxWidth = arrProfileDimensions(1)
                    End If
                End If

                Dim dw As Object = CommonConstants.Frac2Num(sCustWidth)
                Dim db As Object = CommonConstants.Frac2Num(sMaxWidth)
                Dim ds As Object = CommonConstants.Frac2Num(sMinWidth)
                ' If the maximum converts to 0, for example because the lookup returned nothing, a
                ' default of 12 applies.
                If db = 0 Then
                    db = 12
                End If

                ' Strict test: a width equal to the maximum passes.
                If dActualWidth > db Then
                    bolInvalidPart = True
                End If
            End If

        Next
        If bolInvalidPart Then
            limitString = "Profile width is greater than the maximum dimension available for this profile."
            AddWindowLimitation_Sizing_Overrideable(limitString, common, strOverrideSize)
        End If


        'Wood Parts Thickness minimum restrictions, hard message
        bolInvalidPart = False
        For intCounter = 0 To common.Windows.Count - 1

            ' Minimum thickness for grow-profile-thickness wood parts, compared against the
            ' Profile Thickness question.
            If CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(common.Windows(intCounter)) And CSSharedFunctions.CC_IsGrowProfileThicknessWoodPart(common.Windows(intCounter)) Then

                Dim dProfileWidth As Single = common.Windows(intCounter).QuestionGroups.Item("Component Parts").Questions.Item("Profile Thickness").CurrentFloatValue

                ' apply limits based on profile and category
                Dim sCategory As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Part Category", True, "")
                Dim sProfile As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Component Profile", True, "")

                'get the min/max profile
                Dim sMinWidth As String = ""
                Dim sMaxWidth As String = ""

                'get the udl data
                Dim strTempReturned As String = CommonConstants.PK_LookupAttribute(common.Windows(intCounter), "387", CStr(sProfile), "VARIES", "-")
                If strTempReturned <> "" Then
                    Dim arrProfileDimensions() As String = Split(strTempReturned, "::")
                    'these are in short inches ex: 8::8_1/2
                    If UBound(arrProfileDimensions) > 0 Then
                        sMaxWidth = arrProfileDimensions(0)
                        sMinWidth = arrProfileDimensions(0)
                    End If
                End If

                Dim ds As Object = CommonConstants.Frac2Num(sMinWidth)
                Dim db As Object = CommonConstants.Frac2Num(sMaxWidth)

                ' A thickness of 0 always fails, as does any thickness below the converted
                ' minimum.
                If dProfileWidth < ds Or dProfileWidth = 0.0 Then
                    bolInvalidPart = True
                    Exit For
                End If
            End If
        Next
        If bolInvalidPart Then
            limitString = "Profile thickness is less than the minimum dimension available for this profile."
            AddWindowLimitation_Sizing_Overrideable(limitString, common, strOverrideSize)
        End If


        'Wood Parts THICKNESS max restrictions, hard message
        bolInvalidPart = False
        ' Maximum thickness, using the same lookup. The second field is the maximum, with the same
        ' default of 12 when it converts to 0, and no early exit.
        For intCounter = 0 To common.Windows.Count - 1

            If CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(common.Windows(intCounter)) And CSSharedFunctions.CC_IsGrowProfileThicknessWoodPart(common.Windows(intCounter)) Then

                Dim dProfileWidth As Single = common.Windows(intCounter).QuestionGroups.Item("Component Parts").Questions.Item("Profile Thickness").CurrentFloatValue

                ' apply limits based on profile and category
                Dim sCategory As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Part Category", True, "")
                Dim sProfile As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Component Parts", "Component Profile", True, "")

                'these are in short inches ex: 8::8_1/2
                Dim sMaxThickness As String = ""
                Dim sMinThickness As String = ""

                'get the udl data
                Dim strTempReturned As String = CommonConstants.PK_LookupAttribute(common.Windows(intCounter), "387", CStr(sProfile), "VARIES", "-")
                If strTempReturned <> "" Then
                    Dim arrProfileDimensions() As String = Split(strTempReturned, "::")
                    If UBound(arrProfileDimensions) > 0 Then
                        sMinThickness = arrProfileDimensions(0)
                    End If
                    If UBound(arrProfileDimensions) >= 1 Then
                        sMaxThickness = arrProfileDimensions(1)
                    End If
                End If

                Dim db As Single = CType(CommonConstants.Frac2Num(sMaxThickness), Single)

                If db = 0.0F Then db = CType(12, Single)

                If dProfileWidth > db Then
                    bolInvalidPart = True
                End If
            End If
        Next
        If bolInvalidPart Then
            limitString = "Profile thickness is greater than the maximum dimension available for this profile."
            AddWindowLimitation_Sizing_Overrideable(limitString, common, strOverrideSize)
        End If

        'Extrusions - verify part length maximum
        bolInvalidPart = False
        ' Maximum cut length for aluminum extrusions. It applies only when Length is "Specify" and
        ' the profile counts as an extended-horn profile by the rules below.
        For intCounter = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsStandAloneComponentPartsAluminumExtrusion(common.Windows(intCounter)) Then
                'reset
                Dim dActual_ex As Single = 0.0F
                Dim dSLBulk As Single = 0.0F
                Dim sProfile As String = ""
                Dim sProfile_ex2 As String = ""
                Dim sProfile_ex3_compare As String = ""
                Dim sExtended_Horn As String = "No"
                Dim sProfile_ex3 As String = ""

                Dim sProfile_ex As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Extrusion Component Parts", "Component Profile Entry Type", True, "")
                ' A profile picked from the list always counts as extended-horn. A typed profile
                ' counts only when it matches the leading code of the second field returned by
                ' PKProfileData.
                If sProfile_ex = "Select Profile from List" Then
                    sProfile_ex2 = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Extrusion Component Parts", "Component Profile", True, "")
                    sExtended_Horn = "Yes"
                ElseIf sProfile_ex = "Enter Profile" Then
                    If CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Extrusion Component Parts", "Component Profile Entry Type", True, "") = "Enter Profile" Then
                        sProfile_ex3 = common.Windows(intCounter).QuestionGroups.Item("Extrusion Component Parts").Questions.Item("Component Profile Entry").CurrentStringValue.ToString
                        If sProfile_ex3 <> "" Then

                            ' The PKProfileData result is split on "|", and its trimmed second
                            ' field is examined only when it is neither "UNKNOWN" nor empty.
                            Dim arrSplit() As String = Split(CSSharedFunctions.PKProfileData(common.Windows(intCounter), sProfile_ex3), "|")
                            If UBound(arrSplit) > 0 Then
                                Dim strTemp As String = Trim(arrSplit(1))
                                Dim strTemp2 As String = Trim(arrSplit(1))
                                If strTemp <> "UNKNOWN" And strTemp <> "" Then
                                    ' The position of the first dash decides how many leading
                                    ' characters are compared with the typed entry: four when the
                                    ' sixth character is a dash, five when the seventh is. If
                                    ' neither holds, the compare text stays empty.
                                    If Mid(strTemp, 6, 1) = "-" Then
                                        strTemp = Mid(strTemp, 8)
                                        sProfile_ex3_compare = Mid(strTemp2, 1, 4)
                                    ElseIf Mid(strTemp, 7, 1) = "-" Then
                                        strTemp = Mid(strTemp, 9)
                                        sProfile_ex3_compare = Mid(strTemp2, 1, 5)
                                    End If

                                    If sProfile_ex3_compare = sProfile_ex3 Then
                                        sExtended_Horn = "Yes"
                                    End If

                                End If
                            End If
                        End If
                    End If
                End If

                'get the length defaults
                Dim strLength_ex As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Extrusion Component Parts", "Length", True, "")
                ' Cut Length is read before the Specify test, so dActual_ex always holds the
                ' entered cut length when it is compared.
                dActual_ex = common.Windows(intCounter).QuestionGroups.Item("Extrusion Component Parts").Questions.Item("Cut Length").CurrentFloatValue
                If strLength_ex = "Specify" And sExtended_Horn = "Yes" Then

                    If sProfile IsNot Nothing Then
                        dActual_ex = common.Windows(intCounter).QuestionGroups.Item("Extrusion Component Parts").Questions.Item("Cut Length").CurrentFloatValue
                    End If

                    Dim sQuestionLength As Question = common.Windows(intCounter).QuestionGroups.Item("Extrusion Component Parts").Questions.Item("Length")
                    Dim oBacking As Object = dActual_ex

                    ' The maximum is the largest FloatValue among the visible Length answers,
                    ' excluding the "Specify" answer itself. Example: visible answers 96 and 144
                    ' give 144, so a cut length of 150 fails.
                    For Each objAnswer As Answer In sQuestionLength.Answers
                        If objAnswer.Visible And Not objAnswer.DisplayName = "Specify" AndAlso objAnswer.FloatValue > dSLBulk Then
                            dSLBulk = objAnswer.FloatValue
                        End If
                    Next
                    ' These three profiles fall back to 126 when no visible fixed length exists.
                    If (sProfile_ex2 = "BU005 CLDG RAILS ULTRA GP" Or sProfile_ex2 = "BU006 CLDG ACT STILE ULTRA GP" Or sProfile_ex2 = "BU007 CLDG STA STILE ULTRA GP") And dSLBulk = 0.0F Then
                        dSLBulk = CType(126, Single)
                    End If

                    ' The comparison is strict, and the first failing window ends the pass.
                    If oBacking > dSLBulk Then
                        bolInvalidPart = True
                        Exit For
                    End If

                End If
            End If
        Next

        If bolInvalidPart Then
            limitString = "Component Part Length exceeds the maximum length available for this profile."
            AddWindowLimitation_Sizing_Overrideable(limitString, common, strOverrideSize)
        End If

        'Extrusions - verify part length minimum - hard limitation
        'These limitations are based strictly on the physical pieces available inventory.
        bolInvalidPart = False  '6" limit
        ' The comments on these flags give each one's meaning in this pass. Several Exit For
        ' statements below end the loop early, and that also stops the note flags from being set
        ' for any later windows.
        Dim bolInvalidPart3 As Boolean = False  '3" limit
        bolInvalidPartUofM = False  'pre-cut units include end caps
        bolInvalidPartPrice = False 'no end caps provided with lineal length
        Dim bolInvalidVendor As Boolean = False '2 x 2 end caps will be sent with extended horns casing
        bolInvalidPartVendor = False 'casing cut straight with no fabbing
        bolInvalidPartVendorIsOther = False 'casing ends fabbed for field application

        For intCounter = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsStandAloneComponentPartsAluminumExtrusion(common.Windows(intCounter)) Then
                'reset
                Dim dActual_al As Single = 0.0
                Dim dAvailable_al As Single = 0.0
                Dim sCategory_al As String = ""

                Dim sProfile_Al As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Extrusion Component Parts", "Component Profile", True, "")
                Dim sLength_al As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Extrusion Component Parts", "Length", True, "")

                ' The lookup maps the profile to a category string whose first "::" field, or the
                ' whole string when there is no "::", is the short profile code used in every
                ' comparison below.
                sCategory_al = CommonConstants.PK_LookupAttribute(common.Windows(intCounter), "396", sProfile_Al, "-", "-")

                Dim sProfile2 As String = ""

                If Not sProfile_Al Is Nothing Then
                    If sCategory_al <> "" Then
                        Dim sProfile1() As String = Split(sCategory_al, "::")
                        If UBound(sProfile1) > 0 Then
                            sProfile2 = sProfile1(0)
                        Else
                            sProfile2 = sCategory_al
                        End If
                    End If
                End If

                If sLength_al <> "" Then

                    ' The eight B88xx codes have a 3-inch minimum; every other profile has 6.
                    If Not (sProfile2 = "B8803" _
                            Or sProfile2 = "B8804" _
                            Or sProfile2 = "B8805" _
                            Or sProfile2 = "B8806" _
                            Or sProfile2 = "B8807" _
                            Or sProfile2 = "B8808" _
                            Or sProfile2 = "B8809" _
                            Or sProfile2 = "B8810") Then

                        dAvailable_al = CType(6, Single) 'needed to force default data

                        ' A "Specify" length uses the entered Cut Length; any other non-empty
                        ' Length answer is converted with Frac2Num.
                        If sLength_al = "Specify" Then 'capture specified length user input where needed
                            dActual_al = common.Windows(intCounter).QuestionGroups.Item("Extrusion Component Parts").Questions.Item("Cut Length").CurrentFloatValue
                        ElseIf sLength_al <> "" Then
                            dActual_al = CType(CommonConstants.Frac2Num(sLength_al), Single)
                        End If

                        ' Strict test: 6 passes and 5.5 fails. The first failure stops the scan.
                        If dActual_al < dAvailable_al Then

                            bolInvalidPart = True
                            Exit For

                        End If
                    ElseIf sProfile2 = "B8803" _
                          Or sProfile2 = "B8804" _
                          Or sProfile2 = "B8805" _
                          Or sProfile2 = "B8806" _
                          Or sProfile2 = "B8807" _
                          Or sProfile2 = "B8808" _
                          Or sProfile2 = "B8809" _
                          Or sProfile2 = "B8810" Then

                        dAvailable_al = CType(3, Single) 'needed to force default data

                        If sLength_al = "Specify" Then 'capture specified length user input where needed
                            dActual_al = common.Windows(intCounter).QuestionGroups.Item("Extrusion Component Parts").Questions.Item("Cut Length").CurrentFloatValue
                        ElseIf sLength_al <> "" Then
                            dActual_al = CType(CommonConstants.Frac2Num(sLength_al), Single)
                        End If

                        If dActual_al < dAvailable_al Then

                            bolInvalidPart3 = True
                            Exit For

                        End If
                    End If
                End If

                ' And binds tighter than Or, so each line is its own profile test. B8309/B8310
                ' lengths that are neither 168 nor 216-and-above get the end-caps-included note,
                ' and B8321 uses 288 in place of 216. Exactly 168 or 216 (288 for B8321) gets the
                ' no-end-caps note. Example: B8309 at 120 gets the first note, at 168 the second,
                ' and at 240 neither.
                If (sProfile2 = "B8309" Or sProfile2 = "B8310") And Not (dActual_al = CType(168, Single) Or dActual_al >= CType(216, Single)) _
                                   Or sProfile2 = "B8321" And Not (dActual_al = CType(168, Single) Or dActual_al >= CType(288, Single)) _
                                   Then
                    bolInvalidPartUofM = True
                ElseIf (sProfile2 = "B8309" Or sProfile2 = "B8310") And (dActual_al = CType(168, Single) Or dActual_al = CType(216, Single)) _
                                   Or sProfile2 = "B8321" And (dActual_al = CType(168, Single) Or dActual_al = CType(288, Single)) Then
                    bolInvalidPartPrice = True
                End If

                ' Any aluminum extrusion answered "Yes" for extended horns adds the 2x2 end caps
                ' note.
                Dim sRequirement As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Extrusion Component Parts", "Used for Extended Horns?", True, "")
                If sRequirement = "Yes" Then
                    bolInvalidVendor = True
                End If

                Dim sMiterType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intCounter), "Extrusion Component Parts", "Top Miter", True, "")
                ' For B822 and B822S casing, the Top Miter answer selects between the straight-cut
                ' note and the fabbed-ends note. Other miter values add neither.
                If (sProfile2 = "B822" Or sProfile2 = "B822S") And sMiterType = "No Miter" Then
                    bolInvalidPartVendor = True
                End If
                If (sProfile2 = "B822" Or sProfile2 = "B822S") And sMiterType = "90 Degree Miter w/ Fab" Then
                    bolInvalidPartVendorIsOther = True
                End If

            End If

        Next

        If bolInvalidPart Then
            AddWindowLimitation_Hard("Part length is less than the minimum 6"" available for this profile.", common)
        End If

        If bolInvalidPart3 Then
            AddWindowLimitation_Hard("Part length is less than the minimum 3"" available for this profile.", common)
        End If

        If bolInvalidPartUofM Then
            AddWindowLimitation_ManufacturerNote("The selected precut profile will inclcude one set of end caps per piece.", common)
        End If

        If bolInvalidPartPrice Then
            AddWindowLimitation_ManufacturerNote("The selected profile does not include end caps for lineal (stock) length.", common)
        End If

        If bolInvalidVendor Then
            AddWindowLimitation_ManufacturerNote("2x2 End Caps will be sent for extended horns.", common)
        End If

        If bolInvalidPartVendor Then
            AddWindowLimitation_ManufacturerNote("Casing will be cut straight on the ends with no fabbing.", common)
        End If

        If bolInvalidPartVendorIsOther Then
            AddWindowLimitation_ManufacturerNote("Casing ends will be fabbed for field application.", common)
        End If

        'Vinyl Extrusion Part Length - maximum and minimum
        bolInvalidPart = False
        Dim bInvalidPart3_Rev2 As Boolean = False
        ' Vinyl extrusion length pass. It uses the same extended-horn and maximum rules as the
        ' aluminum pass, and adds a 6-inch minimum.
        For i1 = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsStandAloneComponentPartsVinylExtrusion(common.Windows(i1)) Then
                'reset
                Dim dActual_ve As Single = 0.0F
                Dim dSLBulk As Single = 0.0F
                Dim sProfile As String = ""
                Dim sProfile_ve2 As String = ""
                Dim sProfile_ve3_compare As String = ""
                Dim sExtended_Horn As String = "No"
                Dim sProfile_ve3 As String = ""

                ' Entry type and typed-profile matching mirror the aluminum pass, reading the
                ' "Vinyl Extrusion Component Parts" group instead.
                Dim sProfile_ve As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i1), "Vinyl Extrusion Component Parts", "Component Profile Entry Type", True, "")
                If sProfile_ve = "Select Profile from List" Then
                    sProfile_ve2 = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i1), "Vinyl Extrusion Component Parts", "Component Profile", True, "")
                    sExtended_Horn = "Yes"
                ElseIf sProfile_ve = "Enter Profile" Then
                    If CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i1), "Vinyl Extrusion Component Parts", "Component Profile Entry Type", True, "") = "Enter Profile" Then
                        sProfile_ve3 = common.Windows(i1).QuestionGroups.Item("Vinyl Extrusion Component Parts").Questions.Item("Component Profile Entry").CurrentStringValue.ToString
                        If sProfile_ve3 <> "" Then

                            Dim arrSplit() As String = Split(CSSharedFunctions.PKProfileData(common.Windows(i1), sProfile_ve3), "|")
                            If UBound(arrSplit) > 0 Then
                                Dim strTemp As String = Trim(arrSplit(1))
                                Dim strTemp2 As String = Trim(arrSplit(1))
                                If strTemp <> "UNKNOWN" And strTemp <> "" Then
                                    If Mid(strTemp, 6, 1) = "-" Then
                                        strTemp = Mid(strTemp, 8)
                                        sProfile_ve3_compare = Mid(strTemp2, 1, 4)     'profile comparison was one off and wasn't nullified here
                                    ElseIf Mid(strTemp, 7, 1) = "-" Then
                                        strTemp = Mid(strTemp, 9)
                                        sProfile_ve3_compare = Mid(strTemp2, 1, 5)     'profile comparison was one off and wasn't nullified here
                                    End If

                                    If sProfile_ve3_compare = sProfile_ve3 Then
                                        sExtended_Horn = "Yes"
                                    End If

                                End If
                            End If
                        End If
                    End If
                End If

                'get the length defaults
                Dim strLength_ve As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i1), "Vinyl Extrusion Component Parts", "Length", True, "")
                dActual_ve = common.Windows(i1).QuestionGroups.Item("Vinyl Extrusion Component Parts").Questions.Item("Cut Length").CurrentFloatValue
                ' Both the maximum and the minimum are tested only when Length is "Specify" and
                ' the profile counts as extended-horn; other windows are not length-checked here.
                If strLength_ve = "Specify" And sExtended_Horn = "Yes" Then

                    If sProfile IsNot Nothing Then
                        dActual_ve = common.Windows(i1).QuestionGroups.Item("Vinyl Extrusion Component Parts").Questions.Item("Cut Length").CurrentFloatValue
                    End If

                    Dim sQuestionGroup3 As Question = common.Windows(i1).QuestionGroups.Item("Vinyl Extrusion Component Parts").Questions.Item("Length")
                    Dim oBacking As Object = dActual_ve

                    ' The maximum is the largest visible fixed Length answer, excluding "Specify".
                    For Each objAnswer As Answer In sQuestionGroup3.Answers
                        If objAnswer.Visible And Not objAnswer.DisplayName = "Specify" AndAlso objAnswer.FloatValue > dSLBulk Then
                            dSLBulk = objAnswer.FloatValue
                        End If
                    Next
                    If (sProfile_ve2 = "BU005 CLDG RAILS ULTRA GP" Or sProfile_ve2 = "BU006 CLDG ACT STILE ULTRA GP" Or sProfile_ve2 = "BU007 CLDG STA STILE ULTRA GP") And dSLBulk = 0.0F Then
                        dSLBulk = CType(126, Single)
                    End If

                    ' A maximum of 0 disables the maximum test here. The 6-inch minimum is reached
                    ' only when the maximum test does not fire, so one window raises at most one
                    ' of the two flags.
                    If oBacking > dSLBulk And Not dSLBulk = 0.0F Then
                        bolInvalidPart = True
                        Exit For
                    ElseIf dActual_ve < CType(6, Single) Then
                        bInvalidPart3_Rev2 = True
                        Exit For
                    End If

                End If
            End If
        Next


        If bolInvalidPart Then
            limitString = "Component Part Length exceeds the maximum length available for this profile."
            AddWindowLimitation_Sizing_Overrideable(limitString, common, strOverrideSize)
        End If

        If bInvalidPart3_Rev2 Then
            limitString = "Part length is less than the minimum 6"" available for this profile."
            AddWindowLimitation_Sizing_Overrideable(limitString, common, strOverrideSize)
        End If

        bolInvalidPart = False
        ' Field-service checks look only at the first window.
        If CSSharedFunctions.CC_IsFieldService(common.Windows(0)) Then
            Dim sLimitString As String = "Reason for Parts Only is Required"
            Dim strRplItem As String = ""
            strRplItem = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Replacement Item", True, "")

            ' Either "Parts Only" or "Parts" as the replacement item requires a reason. The reason
            ' is flagged only when its question exists, is visible and holds an empty string.
            If strRplItem = "Parts Only" Or strRplItem = "Parts" Then

                Dim questionGroup1 As QuestionGroup = common.Windows(0).QuestionGroups.Item("Unit")
                If questionGroup1 IsNot Nothing AndAlso questionGroup1.Questions.Item("Reason for Parts Only") IsNot Nothing Then
                    Dim q As Question = questionGroup1.Questions.Item("Reason for Parts Only")
                    If q.Visible AndAlso q.CurrentStringValue = "" Then
                        bolInvalidPart = True
                    End If
                End If
            End If
            If bolInvalidPart Then
                AddWindowLimitation_Hard(sLimitString, common)
            End If
        End If


        bolInvalidPart = False
        ' Second field-service check. It requires a quantity and a description for each visible
        ' replacement part line.
        If CSSharedFunctions.CC_IsFieldService(common.Windows(0)) Then
            '2013-08-22 Text Update for the part service, making the reason for parts only required.
            Dim sLimitString As String = "Quantity and Description Required for each Replacement Part listed"
            Dim strRplItem As String = ""
            strRplItem = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Replacement Item", True, "")

            ' Unlike the previous check, this one applies only to the exact value "Parts Only",
            ' and only when the Replacement Parts group and its count question exist.
            If strRplItem = "Parts Only" AndAlso common.Windows(0).QuestionGroups.Item("Replacement Parts") IsNot Nothing AndAlso common.Windows(0).QuestionGroups.Item("Replacement Parts").Questions.Item("Number of Replacement Parts") IsNot Nothing Then
                Dim oRepGroup As QuestionGroup = common.Windows(0).QuestionGroups.Item("Replacement Parts")
                Dim oRepQuestion As Question = oRepGroup.Questions.Item("Number of Replacement Parts")

                If oRepQuestion.CurrentAnswer IsNot Nothing Then
                    ' CInt rounds the float answer, so a value that rounds to 0 skips the per-part
                    ' checks.
                    Dim intRepAnswer As Integer = CInt(oRepQuestion.CurrentFloatValue)
                    Dim intRepCount As Integer = oRepQuestion.Answers.Count

                    If intRepAnswer > 0 Then
                        ' The loop bound comes from the number of answers on the count question,
                        ' not from the chosen count. Parts questions that are hidden or absent are
                        ' passed over by the Visible and Nothing tests.
                        For intI As Integer = 1 To intRepCount + 1
                            Dim question2 As Question = oRepGroup.Questions.Item("Quantity of Part " & intI)
                            If Not question2 Is Nothing Then
                                If (question2.Visible = True) AndAlso (question2.CurrentFloatValue < 1) Then
                                    bolInvalidPart = True
                                End If
                            End If

                            Dim question As Question = oRepGroup.Questions.Item("Description of Part " & intI)
                            If Not question Is Nothing Then
                                If ((question.Visible = True) AndAlso (question.CurrentStringValue = "")) Then
                                    bolInvalidPart = True
                                End If
                            End If

                            ' The first incomplete part line ends the scan, because one message
                            ' covers all lines.
                            If bolInvalidPart Then
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
            If bolInvalidPart Then
                AddWindowLimitation_Hard(sLimitString, common)
            End If
        End If


        'Panel Insert Bead Profile Selection - hard limitation for Undecided profile
        '9-12-2012
        Dim bolInvalidPartUndecided As Boolean = False

        ' Undecided insert bead pass. Both branches exit the loop, so only the first panel-insert
        ' window is ever examined.
        For i1 = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsStandAloneComponentPartsPanelInsert(common.Windows(i1)) Then
                'reset
                Dim strProfile As String = ""
                strProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i1), "Component Parts", "Insert Bead Profile", True, "")
                ' Any value other than exactly "Undecided", including an empty one, ends the pass
                ' without a message.
                If Not strProfile = "Undecided" Then
                    Exit For
                Else
                    bolInvalidPartUndecided = True
                    Exit For
                End If
            End If
        Next


        If bolInvalidPartUndecided Then
            AddWindowLimitation_Soft("Note: 'Undecided' Insert Bead Profile selected.  Please choose a profile that best matches the Unit that this is going to be installed into.", common)

        End If

    End Sub

#End Region

End Class
