Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary


#Region "Monthly-Specials"

#Region "February-2021"

#Region "Base Price Calculations"
    ''' <summary>
    ''' Prices the exterior door frame. Nominal sizes come from a per-series table, and Oversized
    ''' from height bands plus width and height adders. The loose-frame deduction, four-wide
    ''' multiplier and 2 1/4" thickness rate follow in that order.
    ''' </summary>
    Private Function ExteriorDoorFramePrice(oCommon As VSACommon, oWindow As Window) As Single

        Dim frameWidth As String
        Dim frameHeight As String
        Dim extraWidth As Single = 0
        Dim priceOffset As Single = 0
        Dim frameprice As Single = 0
        Dim LookupName As String
        Dim TotalPrice As Single
        Dim SeriesName As String
        Dim is25 As Boolean
        Dim isClassic As Boolean
        Dim priceAdder As Single
        Dim priceMultiplier As Single
        Dim is225 As Single = 0
        Dim IsTwoWide As Boolean
        Dim IsOneWide As Boolean
        Dim IsThreeWide As Boolean
        Dim IsFourWide As Boolean
        Dim Is3 As Boolean
        Dim threeFrame As Single = 0
        Dim deductval As Single = 0
        Dim widthField As String
        Dim OriginalWidth As Single
        Dim bIsExtraWide As Boolean = False
        Dim ExtraWideOptAdder As Single = 0
        Dim IsLooseFrame As Boolean
        Dim OriginalOptionValue As Object
        Dim bIsSidelite As Boolean
        Dim pricebookID As Integer

        Dim OSWidtth2 As Single = 0
        Dim OSWidtthAdder As Single
        Dim OSHeightAdder As Single
        Dim OSAdder As Single = 0
        Dim FrameType As String
        Dim FrameNominal As String
        Dim NominalSize As String
        Dim FrameType_Extra As String
        Dim PanelThickness As String
        Dim FrameThickness As String
        Dim Hinging As String
        Dim FrameSashSet As String
        Dim FrameThicknessRate As Single
        Dim PricingLookupValue As String
        Dim SidelineOperation As String
        Dim FrameAdder As String
        Dim FrameAdderAmount As Single

        Dim WidthMultiplerName As String
        Dim WidthMultiplerValue As Single
        Dim HeightMultiplerName As String
        Dim HeightMultipler As Single


        pricebookID = GetPriceBookID(oWindow.LibraryObject)

        'only for base frame values
        NominalSize = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False)  '2-8x6-8 : 2-6x6-8
        PanelThickness = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness")
        FrameThickness = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness")
        PricingLookupValue = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False)
        SeriesName = oWindow.SeriesName
        LookupName = ""
        IsTwoWide = CC_IsTwoWide(oWindow)
        IsOneWide = CC_IsOneWide(oWindow)
        IsThreeWide = CC_IsThreeWide(oWindow)
        IsFourWide = CC_IsFourWide(oWindow)
        bIsSidelite = False
        Is3 = False
        IsLooseFrame = CC_IsLooseFrame(oWindow)
        OriginalOptionValue = False

        SidelineOperation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sidelite Operation")
        Hinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")

        ' A fixed direct-set sidelite returns 0 from here, before any lookup.
        If SidelineOperation = "Fixed - Direct Set" Then
            OriginalOptionValue = True
        End If

        If OriginalOptionValue = True Then
            Exit Function
        End If

        FrameNominal = NominalSize
        'Defaut Base price file look up
        If Not NominalSize = "Oversized" Then
            If IsFourWide = True Then
                ' Remod and Modular prefixes are tested before plain "2-6" and "3-0" because those
                ' plain prefixes also match them. Example: "2-8x6-8" becomes "5-4x6-8", the
                ' four-wide row of the same base table.
                widthField = ""
                frameWidth = ""
                'first we'll modify the option name to make a 4ft Option matrix lookup for 4 wide with nominal sizes in base file already
                If NominalSize.StartsWith("2-0") = True Then
                    widthField = "4-0"
                ElseIf NominalSize.StartsWith("2-6 (Remod)") = True Then
                    widthField = "4-11 (Remod)"
                ElseIf NominalSize.StartsWith("2-6 (Modular)") = True Then
                    widthField = "4-11 (Modular)"
                ElseIf NominalSize.StartsWith("2-6") = True Then
                    widthField = "5-0"
                ElseIf NominalSize.StartsWith("2-8") = True Then
                    widthField = "5-4"
                ElseIf NominalSize.StartsWith("3-0 (Remod)") = True Then
                    widthField = "5-11 (Remod)"
                ElseIf NominalSize.StartsWith("3-0 (Modular)") = True Then
                    widthField = "5-11 (Modular)"
                ElseIf NominalSize.StartsWith("3-0") = True Then
                    widthField = "6-0"
                End If

                ' Takes the height part after the "x" by fixed offsets, so it depends on the exact
                ' label lengths. "2-8x6-8" gives "6-8", "2-8x10-0" gives "10-0", and "2-6
                ' (Modular)x8-0 (Modular)" gives "8-0 (Modular)". A label shorter than the offset
                ' throws.
                If widthField.Contains("4-11") = False And widthField.Contains("5-11") = False And NominalSize.Contains("x10-0") = False Then
                    frameWidth = NominalSize.Substring(4, 3)
                ElseIf NominalSize.Contains("x10-0") = True Then
                    frameWidth = NominalSize.Substring(4, 4)
                ElseIf NominalSize.Contains("Modular") = True Then
                    frameWidth = NominalSize.Substring(14, 13)
                Else
                    frameWidth = NominalSize.Substring(12, 11)
                End If

                FrameNominal = widthField + "x" + frameWidth
            End If

            ' A series name other than these three leaves frameprice at 0.
            If SeriesName = "Heritage Series" Then
                frameprice = DataAccess.LookupPricingAttr("Heritage XD Frame Prices 2017", "0", FrameNominal, "", pricebookID)
            ElseIf SeriesName = "Classic Series" Then
                frameprice = DataAccess.LookupPricingAttr("Classic XD Frame Prices 2017", "0", FrameNominal, "", pricebookID)
            ElseIf SeriesName = "Ultra Series" Then
                frameprice = DataAccess.LookupPricingAttr("Ultra XD Frame Prices 2017", "0", FrameNominal, "", pricebookID)
            End If

            ' Four-wide Ultra Modular complete FSC units bored for a deadlock get a deduction read
            ' from a table named by FrameNominal itself.
            If SeriesName = "Ultra Series" And (FrameNominal = "4-11 (Modular)x8-0 (Modular)" Or FrameNominal = "5-11 (Modular)x8-0 (Modular)") Then
                If CC_IsFSCExteriorDoor(oWindow) = True And GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type") = "Complete Unit" Then
                    If GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Boring") = "Bore 2 Holes : 2-1/8"" with 1-1/2"" Deadlock" Then
                        frameprice = frameprice - DataAccess.LookupPricingAttr(FrameNominal, "1704", "-", "-", pricebookID)
                    End If
                End If
            End If

            priceOffset = frameprice

        End If

        If NominalSize = "Oversized" Then
            'OS Multiwide as pulled from the Pricing Manual
            '2-6x6-8 base extrusion added
            '$ for every inch over 48" (U)
            '$ adder for every section over 1 wide $524 (Ultra)
            '4th section has a different X ft section than multiples ($A$value seperate)(Ultra)
            '$ price added for every section if 3 wide (Ultra and classic) 5 = 2 (Sash Sets)
            '$ adder for every extra wide section (Heritage)
            '$ adder for every extra tall section (Heritage)

            OriginalWidth = oWindow.Width

            ' Four-wide oversized units are priced as two-wide at half the width, and the
            ' 4WideMultiplier further down scales the result. The window's own Width is changed
            ' here and written back at the end of this block, so nothing in between may leave the
            ' function early.
            If IsFourWide Then
                oWindow.Width = oWindow.Width / 2
            End If

            ' Classic Series gets no oversized frame lookup here, so frameprice stays 0 and only
            ' the section adders make up its price.
            If SeriesName = "Heritage Series" Then 'heritage rate x 1.9 or 2 x $524
                ' Heritage height bands use strict less-than, so 82.9 is 6-8 and 83 is 7-0.
                ' Heights from 123 up price at 10-0 and set Is3 for the extra height adder.
                If IsOneWide Then
                    'based on height lookup this One wide lookup in Xd frame oversized chart
                    If oWindow.Height < 83 Then                            ' = b77      "3-0x6-8"
                        NominalSize = "3-0x6-8"
                    ElseIf oWindow.Height < 87 Then                        '= b72      "3-0x7-0"
                        NominalSize = "3-0x7-0"
                    ElseIf oWindow.Height < 99 Then                        '= b74      "3-0x8-0"
                        NominalSize = "3-0x8-0"
                    ElseIf oWindow.Height < 111 Then                       ' = b73      "3-0x9-0"
                        NominalSize = "3-0x9-0"
                    ElseIf oWindow.Height < 123 Then                       ' = b76      "3-0x10-0"
                        NominalSize = "3-0x10-0"
                    Else
                        NominalSize = "3-0x10-0"
                        Is3 = True
                    End If
                ElseIf IsTwoWide Or IsFourWide Then
                    'based on height lookup this Two wide lookup in Xd frame oversized chart
                    If oWindow.Height < 83 Then                            ' = b139     "6-0x6-8"
                        NominalSize = "6-0x6-8"
                    ElseIf oWindow.Height < 87 Then                        ' = b132     "6-0x7-0"
                        NominalSize = "6-0x7-0"
                    ElseIf oWindow.Height < 99 Then                        ' = b134     "6-0x8-0"
                        NominalSize = "6-0x8-0"
                    ElseIf oWindow.Height < 111 Then                       ' = b133     "6-0x9-0"
                        NominalSize = "6-0x9-0"
                    ElseIf oWindow.Height < 123 Then                       ' = b136     "6-0x10-0"
                        NominalSize = "6-0x10-0"
                    Else
                        NominalSize = "6-0x10-0"
                        Is3 = True
                    End If
                ElseIf IsThreeWide Then
                    'based on height lookup this 3 wide lookup in Xd frame oversized chart
                    If oWindow.Height < 83 Then                            ' = b199     "9-0x6-8"
                        NominalSize = "9-0x6-8"
                    ElseIf oWindow.Height < 87 Then                        ' = b192     "9-0x7-0"
                        NominalSize = "9-0x7-0"
                    ElseIf oWindow.Height < 99 Then                        ' = b194     "9-0x8-0"
                        NominalSize = "9-0x8-0"
                    ElseIf oWindow.Height < 111 Then                       ' = b193     "9-0x9-0"
                        NominalSize = "9-0x9-0"
                    ElseIf oWindow.Height < 123 Then                       ' = b196     "9-0x10-0"
                        NominalSize = "9-0x10-0"
                    Else
                        NominalSize = "9-0x10-0"
                        Is3 = True
                    End If
                End If
                'lookup price
                frameprice = DataAccess.LookupPricingAttr("Heritage XD Frame Prices 2017", "0", NominalSize, "", pricebookID)
            ElseIf SeriesName = "Ultra Series" Then
                ' Ultra bands sit 0.2811 below the Heritage ones and use less-than-or-equal,
                ' except the first one-wide band.
                If IsOneWide Then
                    'based on height lookup this One wide lookup in Xd frame oversized chart
                    If oWindow.Height < 82.7189 Then                            ' = b77      "3-0x6-8"
                        NominalSize = "3-0x6-8"
                    ElseIf oWindow.Height <= 86.7189 Then                        '= b72      "3-0x7-0"
                        NominalSize = "3-0x7-0"
                    ElseIf oWindow.Height <= 98.7189 Then                        '= b74      "3-0x8-0"
                        NominalSize = "3-0x8-0"
                    ElseIf oWindow.Height <= 110.7189 Then                       ' = b73      "3-0x9-0"
                        NominalSize = "3-0x9-0"
                    ElseIf oWindow.Height <= 122.7189 Then                       ' = b76      "3-0x10-0"
                        NominalSize = "3-0x10-0"
                    Else
                        NominalSize = "3-0x10-0"
                        Is3 = True
                    End If
                ElseIf IsTwoWide Or IsFourWide Then
                    'based on height lookup this Two wide lookup in Xd frame oversized chart
                    If oWindow.Height <= 82.7189 Then                            ' = b139     "6-0x6-8"
                        NominalSize = "6-0x6-8"
                    ElseIf oWindow.Height <= 86.7189 Then                        ' = b132     "6-0x7-0"
                        NominalSize = "6-0x7-0"
                    ElseIf oWindow.Height <= 98.7189 Then                        ' = b134     "6-0x8-0"
                        NominalSize = "6-0x8-0"
                    ElseIf oWindow.Height <= 110.7189 Then                       ' = b133     "6-0x9-0"
                        NominalSize = "6-0x9-0"
                    ElseIf oWindow.Height <= 122.7189 Then                       ' = b136     "6-0x10-0"
                        NominalSize = "6-0x10-0"
                    Else
                        NominalSize = "6-0x10-0"
                        Is3 = True
                    End If
                ElseIf IsThreeWide Then
                    'based on height lookup this 3 wide lookup in Xd frame oversized chart
                    If oWindow.Height <= 82.7189 Then                            ' = b199     "9-0x6-8"
                        NominalSize = "9-0x6-8"
                    ElseIf oWindow.Height <= 86.7189 Then                        ' = b192     "9-0x7-0"
                        NominalSize = "9-0x7-0"
                    ElseIf oWindow.Height <= 98.7189 Then                        ' = b194     "9-0x8-0"
                        NominalSize = "9-0x8-0"
                    ElseIf oWindow.Height <= 110.7189 Then                       ' = b193     "9-0x9-0"
                        NominalSize = "9-0x9-0"
                    ElseIf oWindow.Height <= 122.7189 Then                       ' = b196     "9-0x10-0"
                        NominalSize = "9-0x10-0"
                    Else
                        NominalSize = "9-0x10-0"
                        Is3 = True
                    End If
                End If
                'lookup price
                frameprice = DataAccess.LookupPricingAttr("Ultra XD Frame Prices 2017", "0", NominalSize, "", pricebookID)
            End If

            'check to find each window's sections (width) and lookup the required OS if any and then any extra cost for sections
            If IsOneWide = True Then
                ' One-wide bands: above 38.625 up to 50.625 uses OSFrame1, and over 50.625 uses
                ' OSFrame1Extra. At 38.625 or less there is no width adder. Contains("OSFrame1")
                ' matches both names.
                If oWindow.Width <= 50.625 And oWindow.Width > 38.625 Then 'these values include adjustment for jambs (blanked out 48 section by 7.125 width for XD)
                    LookupName = "OSFrame1"
                End If
                If oWindow.Width > 50.625 Then
                    LookupName = "OSFrame1Extra"
                End If
                'lookup the price
                If LookupName.Contains("OSFrame1") Then
                    OSWidtth2 = oWindow.LookupPricingAttr(LookupName, "175", "-", "-", pricebookID)
                End If
                ' LookupName is reused for the height adder only after the width lookup is done,
                ' so this order matters. Is3 marks heights beyond the last chart row.
                If Is3 Then
                    LookupName = "OSFrameHeight1Extra"
                    OSHeightAdder = oWindow.LookupPricingAttr(LookupName, "175", "-", "-", pricebookID)
                    OSWidtth2 = OSWidtth2 + OSHeightAdder
                End If
            ElseIf IsTwoWide = True Or IsFourWide = True Then
                ' Two-section bands are above 75.375 up to 97.375, then over 97.375. Four-wide
                ' units arrive here with the halved width.
                If oWindow.Width <= 97.375 And oWindow.Width > 75.375 Then
                    LookupName = "OSFrame2"
                End If
                If oWindow.Width > 97.375 Then
                    LookupName = "OSFrame2Extra"
                End If
                'lookup the price 'two sections widt adder for 2,3 wide only get the first price effective
                If LookupName.Contains("OSFrame2") Then
                    OSWidtth2 = oWindow.LookupPricingAttr(LookupName, "175", "-", "-", pricebookID)
                End If
                If Is3 Then
                    LookupName = "OSFrameHeight2Extra"
                    OSHeightAdder = oWindow.LookupPricingAttr(LookupName, "175", "-", "-", pricebookID)
                    OSWidtth2 = OSWidtth2 + OSHeightAdder
                End If
            ElseIf IsThreeWide = True Then

                ' Three-wide gets width adders only above 110.75: the two-section OSFrame2Extra
                ' plus OSFrame1Extra scaled by 3WideMultiplier. At or below 110.75, OSWidtthAdder
                ' stays 0, so the multiplier adds nothing.
                LookupName = ""
                If oWindow.Width > 110.75 Then
                    LookupName = "OSFrame2Extra"
                End If
                'lookup the price 'two sections widt adder
                If LookupName.Contains("OSFrame2") Then
                    OSWidtth2 = oWindow.LookupPricingAttr(LookupName, "175", "-", "-", pricebookID)
                End If

                If oWindow.Width > 110.75 Then
                    LookupName = "OSFrame1Extra"
                End If
                'lookup the pricefirst section width adder
                If LookupName.Contains("OSFrame1") Then
                    OSWidtthAdder = oWindow.LookupPricingAttr(LookupName, "175", "-", "-", pricebookID)
                End If
                WidthMultiplerName = "3WideMultiplier"
                WidthMultiplerValue = oWindow.LookupPricingAttr(WidthMultiplerName, "524", "-", "-", pricebookID)
                OSWidtthAdder = OSWidtthAdder * WidthMultiplerValue
                OSWidtth2 = OSWidtth2 + OSWidtthAdder

                If Is3 Then
                    LookupName = "OSFrameHeight2Extra"
                    OSHeightAdder = oWindow.LookupPricingAttr(LookupName, "175", "-", "-", pricebookID)
                    OSWidtth2 = OSWidtth2 + OSHeightAdder
                End If
            End If

            priceOffset = frameprice + OSWidtth2
            If SeriesName = "Ultra Series" Then 'hieghts are different over 120" (10')
                LookupName = "OSFrameUltra"
                OSWidtthAdder = oWindow.LookupPricingAttr(LookupName, "175", "-", "-", pricebookID)
                ' The net effect is frameprice plus OSWidtth2 times the Ultra rate. With
                ' frameprice 1000, OSWidtth2 200 and rate 1.1: 1200 + 220 - 200 = 1220.
                priceOffset = priceOffset + (OSWidtth2 * OSWidtthAdder) - OSWidtth2
            End If

            If IsFourWide Then
                oWindow.Width = OriginalWidth
            End If

        End If

        If PanelThickness = "2 1/4""" Or FrameThickness = "2 1/4""" Then
            If IsLooseFrame = True Then
                deductval = 0
                frameType = ""

                ' Only two-wide counts as Double. Three- and four-wide fall through to Single.
                If IsTwoWide = True Then
                    frameType = "Double"
                ElseIf IsOneWide = True And Hinging = "Sidelite" Then
                    frameType = "Sidelite"
                Else
                    frameType = "Single"
                End If

                deductval = oWindow.LookupPricingAttr(frameType, "524", "-", "-", pricebookID)
                priceOffset = priceOffset - deductval
            End If
        End If

        ' This runs after the loose-frame deduction, so the deduction is scaled by the multiplier
        ' as well. Moving either step changes the price.
        If IsFourWide Then

            FrameAdder = "4WideMultiplier"
            FrameAdderAmount = oWindow.LookupPricingAttr(FrameAdder, "524", "-", "-", pricebookID)
            priceOffset = priceOffset * FrameAdderAmount

        End If

        If PanelThickness = "2 1/4""" Or FrameThickness = "2 1/4""" Then
            'Frame  Thickness Rate Makeup is not square (ex. 2-8x8-0 is 5-8) based on Ultra
            'This multiple of 5-8 will need to be reset within the Matrix Lookup 2-6x6-8 base is 9

            FrameThicknessRate = DataAccess.LookupPricingAttr("XDFrameThicknessMultiplier 2017", "0", PricingLookupValue, "", pricebookID)
            ' The rate applies to the whole price so far, including adders, deduction and
            ' four-wide scaling: 1200 at 1.15 gives 1380. It is keyed by the Pricing Lookup
            ' answer, not the remapped FrameNominal.
            FrameThicknessRate = priceOffset * FrameThicknessRate
            ' Rounded up, so rounding never lowers the thickness price.
            FrameThicknessRate = SharedLibrary.MathHelpers.Round(FrameThicknessRate, 1, CommonLibrary.GeneralMath.RoundDirection.RoundUp)
            priceOffset = FrameThicknessRate
        End If

        Return (priceOffset)
    End Function


    ''' <summary>
    ''' Returns the frame-only deduction as a positive amount, chosen by the same
    ''' Double/Sidelite/Single rule and table as the loose-frame deduction above. SidelineOperation
    ''' here holds the Hinging answer.
    ''' </summary>
    Private Function ExteriorDoorFrameOnlyDeduct(oCommon As VSACommon, oWindow As Window) As Single

        Dim SeriesName As String
        Dim isClassic As Boolean
        Dim frame As Single = 0
        Dim deductval As Single = 0
        Dim widthField As String
        Dim frameType As String
        Dim IsTwoWide As Boolean
        Dim IsOneWide As Boolean
        Dim SidelineOperation As String
        Dim pricebookID As Integer

        pricebookID = GetPriceBookID(oWindow.LibraryObject)

        widthField = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False)
        frameType = ""

        IsTwoWide = CC_IsTwoWide(oWindow)
        IsOneWide = CC_IsOneWide(oWindow)
        SidelineOperation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
        SeriesName = oWindow.SeriesName

        If IsTwoWide = True Then
            frameType = "Double"
        ElseIf IsOneWide = True And SidelineOperation = "Sidelite" Then
            frameType = "Sidelite"
        Else
            frameType = "Single"
        End If

        deductval = oWindow.LookupPricingAttr(frameType, "524", "-", "-", pricebookID)
        frame = deductval

        Return frame


    End Function

#End Region


#End Region

#End Region

#Region "March-2021"

#Region "Base Price Calculations"


    ''' <summary>
    ''' Sash base price: the sash rate times width plus height, plus add-back and glass. This is
    ''' grossed up by SGA, marked up, grossed up by the dealer discount, scaled when oversized and
    ''' rounded up to 0.05.
    ''' </summary>
    Private Function UltraTiltTurnBasePrice(ByVal ocommon As VSACommon, ByVal oGlassSU As Window) As Single

        Dim myWindow As Window
        Dim price As Single
        Dim pricebookID As Integer
        Dim startingGlassPrice As Single
        Dim sb As Single = 0
        Dim sashPrice As Single
        Dim glass As Single = 0
        Dim IsTiltTurn As Boolean
        Dim IsTiltTurnPicture As Boolean
        Dim IsUltra As Boolean
        Dim IsPartKit As Boolean
        Dim glasses As WindowList
        Dim IsBigSash As Boolean
        Dim checkPerimeter As Single
        Dim Operation As String
        Dim Frametype As String
        Dim SashSetType As String
        Dim lookupAttribute As String = ""
        Dim lookupOption As String = ""

        Dim sashprefix As String
        Dim sashscenario As String
        Dim unitMarkup As Single = 0
        Dim unitMarkup_32 As Single = 0
        Dim glassMarkup As Single = 0
        Dim SGA As Single
        Dim dealerDiscount As Single
        Dim unitprice As Single
        Dim glassprice As Single
        Dim bigwindowMultipler As Single
        Dim afterglass As Single
        Dim addBack As Single
        Dim addBack_32 As Single
        Dim glassAddBack As Single


        ' Climbs to the top-level unit, so a call from any sub-unit prices the whole unit.
        myWindow = oGlassSU
        While (Not myWindow.ParentWindow Is Nothing)
            myWindow = myWindow.ParentWindow
        End While
        pricebookID = GetPriceBookID(myWindow.LibraryObject)

        ' Other shapes, and component part kits below, return 0.
        If CC_IsOtherShape(myWindow) Then Exit Function

        glasses = New WindowList
        For Each cunit As Window In myWindow.SubUnits
            If cunit.SubUnitName.Contains("Glass") Then
                glasses.Add(cunit)
            End If
        Next

        IsTiltTurn = CC_IsTiltTurn(myWindow)
        IsTiltTurnPicture = CC_IsTiltTurnPicture(myWindow)
        IsUltra = CC_IsUltra(myWindow)
        IsPartKit = CC_IsComponentPartKit(myWindow)

        Operation = GetQuestionCurrentBackEndValue(myWindow, "Unit", "Hinging")
        Frametype = GetQuestionCurrentBackEndValue(myWindow, "Unit", "Frame Type")

        SashSetType = ""
        sashscenario = ""
        sashprefix = ""

        If IsPartKit = True Then
            Exit Function
        End If

        IsBigSash = False

        ' Either side over 96 makes the unit oversized; exactly 96 does not.
        If myWindow.Height > 96 Or myWindow.Width > 96 Then
            IsBigSash = True
        End If

        ' Width plus height, half the perimeter: a 36 by 60 unit gives 96.
        checkPerimeter = myWindow.Width + myWindow.Height

        'note IsTiltTurn1 are people not using Frametype = "SashSet". very rare. can ignore in new formula. However since we are changing 
        'tree for glass , they will not see anything anyway

        '### ALL TT ARE ASSUMED TO BE LARGE SO STAT IS LARGE.. ONLY TURN IS SMALL
        If Operation = "TL" Or Operation = "TR" Or Operation = "TNL" Or Operation = "TNR" Or Operation = "SMTNL" Or Operation = "SMTNR" Then
            ' Operation codes are tested before the frame type, so a TL unit with frame type Sash
            ' Set is still TiltTurn. Anything unmatched also prices as TiltTurn.
            SashSetType = "TiltTurn"
        ElseIf Operation = "IL" Or Operation = "IR" Then
            SashSetType = "TurnOnly"
        ElseIf Operation = "VH" Then
            SashSetType = "Hopper"

            '######## some change for stat 10/02/2017
        ElseIf Operation = "S" Or Frametype = "Sash Set" Or IsTiltTurnPicture = True Then '2 sashes = the upper is a static 
            SashSetType = "Stat"
        ElseIf Frametype = "Direct Set" Then '# picture frame but not ultra.. ultra are assumde to be sashes
            SashSetType = "DirectSet"
        Else
            SashSetType = "TiltTurn"
        End If


        sashscenario = "-"
        sashprefix = "AddonAmount1"
        'note our base tree has large , small or nont.. If we use nont then for our fixed sash we will have to change it to small ..
        'we will change this for our calculations since base file and stat lines are treated as small 
        If SashSetType = "TiltTurn" Then
            ' Only TiltTurn is split by size, and 36 wide or 42 high already counts as large.
            ' Other types look up with "-".
            If myWindow.Width >= 36 Or myWindow.Height >= 42 Then
                sashscenario = "large"
            Else
                sashscenario = "small"
            End If

        End If

        sashPrice = myWindow.LookupPricingAttr(SashSetType, "610", sashprefix, sashscenario, pricebookID)
        'note if they are from larger base file then we will not charge it for the add back which is an amount. 1% per sq ft is built into accessory
        sashprefix = "AddonAmount2" 'ADDBACK
        addBack = myWindow.LookupPricingAttr(SashSetType, "610", sashprefix, sashscenario, pricebookID)


        startingGlassPrice = (checkPerimeter * sashPrice) + addBack

        ' After this loop myWindow refers to the last glass sub-unit, not the top-level unit, so
        ' every lookup below runs against that sub-unit. With no glass sub-units it keeps the
        ' top-level unit. glass is assigned, not added, so only the last sub-unit with a first
        ' glass entry sets it.
        For Each myWindow In glasses
            If myWindow.glass.Count Then
                If Not myWindow.glass(0) Is Nothing Then
                    glass = CSSharedFunctions.CustomValue("CalculateGlassBaseCost", ocommon, myWindow)

                End If
            End If
        Next


        afterglass = startingGlassPrice + glass
        sashprefix = "SGA"
        SGA = myWindow.LookupPricingAttr(SashSetType, "610", sashprefix, sashscenario, pricebookID)

        ' Grosses up so SGA is a share of the unit price: afterglass 400 at SGA 0.2 gives 500 and
        ' a glassAddBack of 100. An SGA of 1 divides by zero.
        unitprice = afterglass / (1 - SGA)
        glassAddBack = unitprice - afterglass
        'ANY add backs in 620 is lower than one for market
        sashprefix = "UnitMarkup"
        unitMarkup = myWindow.LookupPricingAttr(SashSetType, "610", sashprefix, sashscenario, pricebookID)

        sashprefix = "GlassMarkup"
        glassMarkup = myWindow.LookupPricingAttr(SashSetType, "610", sashprefix, sashscenario, pricebookID)
        ' The unit markup applies to the sash part without glass; the glass markup applies to
        ' glass only.
        unitMarkup_32 = startingGlassPrice * unitMarkup
        glassprice = glass * glassMarkup
        price = afterglass + glassAddBack + unitMarkup_32 + glassprice

        dealerDiscount = myWindow.LookupPricingAttr("DealerDiscount", "610", "-", "-", pricebookID)
        ' The same gross-up for the dealer discount: 600 at 0.25 gives 800.
        price = price / (1 - dealerDiscount)
        'for OS
        If IsBigSash = True Then
            bigwindowMultipler = myWindow.LookupPricingAttr("Oversized", "610", "-", "-", pricebookID)
            price = price * bigwindowMultipler

        End If

        'ANY add backs in 620 is lower than one for market
        price = SharedLibrary.MathHelpers.Round(price, 0.05, CommonLibrary.GeneralMath.RoundDirection.RoundUp)
        Return (price)
    End Function


#End Region

#End Region

End Class
