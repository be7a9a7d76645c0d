' Works out a price for a window by turning the answers on its pricing questions into codes for a
' frame, a window type and a grade or price class, and looking those codes up in the pricing
' table. The method reads the Performance, Glass, Unit and finish answers, the series name and a
' set of shape tests from CSSharedFunctions. It builds the codes from them and checks the client's
' groupings for one marked "UI$". It then passes the codes, with the price book ID, to
' LookupPricingAttr, and scales the rate it gets back by a size figure taken from width and
' height.
Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary
#Region " Aluminum Pricing "
#Region " BEVELUIQty "
#End Region
#End Region

#Region " End Cap Pricing "
#Region "KVWPocketReplacementChargeUI"
    ''' <summary>
    ''' Returns a rate times the size figure, or a flat rate in one case. It returns 0 when the
    ''' series is neither "Latitude Series" nor "Windquest Series", or when no window type code
    ''' could be chosen, because no lookup then runs and PricingAttr stays 0.
    ''' </summary>
    Private Function KVWPocketReplacementChargeUI(ByVal oCommon As VSACommon, ByVal oWindow As WeltaRia.Window) As Single

        Dim sGlass, sModel, sCurSpecies As String
        Dim iSpecies As Integer
        Dim oMyWin As WeltaRia.Window
        Dim bCC_IsCasement, bCC_IsAwning, bCC_IsCasementAwningPicture, bCC_IsCasementAwningTransom, bCC_IsDoubleHung, bCC_IsSingleHung, bCC_IsDoubleHungBay,
            bCC_IsDoublehungStudio, bCC_IsDoubleHungTransom, bCC_IsSingleHungStudio, bCC_IsSingleHungTransom, bCC_IsSingleSilder, bCC_IsDoubleSlider, bCC_IsPictureSlider, bCC_IsTripleSlider, bCC_IsBasement,
            bCC_IsLooseFrame, bCC_IsLooseSash As Boolean
        Dim sFrame, sCenterPiece, sGrade, sKVWPrice, sWindowType As Object
        Dim dTotSqft As Single
        Dim sSeries As String
        Dim sPcd As String
        Dim oGrouping As TormeVex.ClientGrouping
        Dim bGrouping As Boolean
        bGrouping = False
        Dim Price As Single = 0.0
        Dim PricingAttr As Single = 0.0
        Dim UIPricingAttr As Single = 0.0

        oMyWin = oWindow
        ' Walks the ParentWindow chain up to the outermost window; every later read still uses
        ' oWindow itself.
        Do While oMyWin.ParentWindow IsNot Nothing
            oMyWin = CType(oMyWin.ParentWindow, WeltaRia.Window)
        Loop

        ' This price book ID is the last argument of every LookupPricingAttr call below.
        iSpecies = GetPriceBookID(oWindow.LibraryObject)
        sPcd = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
        sGlass = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True, "")
        sModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        sCurSpecies = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Finish", True, "")
        sSeries = oWindow.SeriesName
        bCC_IsCasement = CSSharedFunctions.CC_IsCasement(oWindow)
        bCC_IsAwning = CSSharedFunctions.CC_IsAwning(oWindow)
        bCC_IsCasementAwningPicture = CSSharedFunctions.CC_IsCasementAwningPicture(oWindow)
        bCC_IsCasementAwningTransom = CSSharedFunctions.CC_IsCasementAwningTransom(oWindow)
        bCC_IsDoubleHung = CSSharedFunctions.CC_IsDoubleHung(oWindow)
        bCC_IsSingleHung = CSSharedFunctions.CC_IsSingleHung(oWindow)
        bCC_IsDoublehungStudio = CSSharedFunctions.CC_IsDoubleHungStudio(oWindow)
        bCC_IsDoubleHungTransom = CSSharedFunctions.CC_IsDoubleHungTransom(oWindow)
        bCC_IsSingleHungStudio = CSSharedFunctions.CC_IsSingleHungStudio(oWindow)
        bCC_IsSingleHungTransom = CSSharedFunctions.CC_IsSingleHungTransom(oWindow)
        bCC_IsSingleSilder = CSSharedFunctions.CC_IsSingleSlider(oWindow)
        bCC_IsDoubleSlider = CSSharedFunctions.CC_IsDoubleSlider(oWindow)
        bCC_IsPictureSlider = CSSharedFunctions.CC_IsPictureSlider(oWindow)
        bCC_IsTripleSlider = CSSharedFunctions.CC_IsTripleSlider(oWindow)
        bCC_IsDoubleHungBay = CSSharedFunctions.CC_IsDoubleHungBay(oWindow)
        bCC_IsBasement = CSSharedFunctions.CC_IsBasement(oWindow)
        bCC_IsLooseFrame = CSSharedFunctions.CC_IsLooseFrame(oWindow)
        bCC_IsLooseSash = CSSharedFunctions.CC_IsLooseSash(oWindow)
        ' A single space means "not set", and the guards before the lookups test for that value.
        sCenterPiece = " "
        If bCC_IsDoubleHungBay = True Then
            sCenterPiece = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "CenterPicture", True, "")
        End If
        sKVWPrice = " "
        sFrame = " "
        sGrade = " "
        sWindowType = " "
        dTotSqft = 0.0
        ' Width and height are each bumped by 0.5 and added, not multiplied: 35.7 by 59.6 gives
        ' 36.2 + 60.1 = 96.3, which is then rounded to one decimal place.
        dTotSqft = CSng(oWindow.Width + 0.5 + (oWindow.Height + 0.5))
        dTotSqft = SharedLibrary.MathHelpers.Round(dTotSqft, 1, TormeVex.GeneralMath.RoundDirection.Nearest)
        sGrade = sModel
        ' Bay units replace the Model answer with a fixed grade text; Chr(34) puts a double quote
        ' after the 1/4.
        If bCC_IsDoubleHungBay = True Then
            sGrade = "Replacement : 3 1/4" & Chr(34) & " Frame"
        End If

        ' Insulated or single glazed glass, or a loose frame, gives "INS"; any other glass gives
        ' "HK". Other series keep a blank frame and so get no lookup.
        If sSeries = "Latitude Series" Or sSeries = "Windquest Series" Then
            If sGlass = "Insulated" Or sGlass = "Single Glazed" Or bCC_IsLooseFrame = True Then
                sFrame = "INS"
            Else
                sFrame = "HK"
            End If
        End If

        If sSeries = "Windquest Series" Then
            ' Contains is a substring match, so any Performance answer that includes either phrase
            ' picks "IPD".
            If sPcd.Contains("Impact Missile D") Or sPcd.Contains("Hurricane Zone") Then
                sKVWPrice = "IPD"
            Else
                sKVWPrice = "EP\NI"
            End If
            Dim sstr1 As String
            Dim sstr2 As String
            sstr1 = sFrame
            sstr2 = sKVWPrice
        End If

        ' The first true test wins, so the order decides the code for a window that passes more
        ' than one shape test. For studio double hungs, the loose sash test chooses between "DHS"
        ' and "DHSSASH".
        If bCC_IsCasement = True Then
            sWindowType = "CS"
        ElseIf bCC_IsAwning = True Then
            sWindowType = "AW"
        ElseIf bCC_IsCasementAwningTransom = True Then
            sWindowType = "CST"
        ElseIf bCC_IsCasementAwningPicture = True Then
            sWindowType = "PW"
        ElseIf bCC_IsCasementAwningTransom = True Then
            sWindowType = "CST"
        ElseIf bCC_IsDoubleHung = True Then
            sWindowType = "DH"
        ElseIf bCC_IsDoublehungStudio = True And bCC_IsLooseSash = False Then
            sWindowType = "DHS"
        ElseIf bCC_IsDoublehungStudio = True And bCC_IsLooseSash = True Then
            sWindowType = "DHSSASH"
        ElseIf bCC_IsDoubleHungTransom = True Then
            sWindowType = "DHT"
        ElseIf bCC_IsPictureSlider = True Then
            sWindowType = "PS"
        ElseIf bCC_IsSingleHung = True Or bCC_IsBasement = True Then
            sWindowType = "SH"
        ElseIf bCC_IsSingleHungStudio = True Then
            sWindowType = "SHS"
        ElseIf bCC_IsSingleHungTransom = True Then
            sWindowType = "SHT"
        ElseIf bCC_IsDoublehungStudio = True Then
            sWindowType = "DHS"
        ElseIf bCC_IsDoubleSlider = True Then
            sWindowType = "SL"
        ElseIf bCC_IsSingleSilder = True Then
            sWindowType = "SS"
        ElseIf bCC_IsTripleSlider = True Then
            sWindowType = "TSL"
        ElseIf bCC_IsDoubleHungBay = True Then
            sWindowType = "DH"
        End If

        If sSeries = "Windquest Series" Then
            If sWindowType = "PW" And sModel = "Replacement" Then
                ' Uses the bumped sizes, so a 71.6 inch side already counts as over 72.
                If oWindow.Width + 0.5 > 72 Or oWindow.Height + 0.5 > 72 Then
                    sWindowType = "PW-OS"
                End If
            End If
        End If

        If clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing Then
            ' A match on any grouping sets the flag; later groupings can't clear it.
            For Each oGrouping In clientInfo.Groupings
                If oGrouping.IntegrationID = "UI$" Then
                    bGrouping = True
                End If
            Next
        End If

        'UI Exception for price 
        If bGrouping And sWindowType = "DH" And dTotSqft <= 100 Then
            ' For example, a 96.3 size figure with the flag set turns "DH" into "AM\DH100"; 100.0
            ' still qualifies, 100.1 does not.
            sWindowType = "AM\DH100"
        ElseIf bGrouping And sWindowType = "SH" And dTotSqft <= 100 Then
            sWindowType = "AM\SH100"
        End If

        If sSeries = "Latitude Series" Then
            ' Latitude uses the grade as the fourth key and picks table "97", or "100" for
            ' "Interior Laminate" finishes.
            If sFrame <> " " And sGrade <> "  " And sWindowType <> " " Then
                If sCurSpecies <> "Interior Laminate" Then
                    PricingAttr = oWindow.LookupPricingAttr(sFrame, "97", sWindowType, sGrade, iSpecies)
                Else
                    PricingAttr = oWindow.LookupPricingAttr(sFrame, "100", sWindowType, sGrade, iSpecies)
                End If
            End If
        ElseIf sSeries = "Windquest Series" Then
            If sFrame <> " " And sWindowType <> " " And sKVWPrice <> " " Then
                ' Windquest uses the price class from Performance as the fourth key, in place of
                ' the grade.
                PricingAttr = oWindow.LookupPricingAttr(sFrame, "98", sWindowType, sKVWPrice, iSpecies)
                ' The extra single hung rate checks the raw width and height without the 0.5 bump,
                ' and it uses the window type code as its first key.
                If bCC_IsSingleHung = True And sKVWPrice = "EP\NI" And (oWindow.Width > 44 Or oWindow.Height > 77) Then
                    UIPricingAttr = oWindow.LookupPricingAttr(sWindowType, "99", "-", "-", iSpecies)
                End If
            End If

        End If

        ' sKVWPrice is only set for Windquest, so Latitude always takes the multiplied branch. For
        ' instance, a size figure of 96 with rates 1.5 and 0 returns 144.
        If (sWindowType = "AM\DH100" Or sWindowType = "AM\SH100") And sKVWPrice = "IPD" Then
            KVWPocketReplacementChargeUI = PricingAttr
        Else
            KVWPocketReplacementChargeUI = (dTotSqft * (PricingAttr + UIPricingAttr))
        End If

    End Function

#End Region
#End Region
End Class
