' Prices window and door hardware options for one window. Each function independently walks up to
' the top-level window and gets the price book ID, then reads back-end question answers and CC_
' shape flags. It combines them into keys for LookupPricingAttr, passing a fixed literal code with
' each lookup. Functions share no state and need no call order. Each returns 0 unless one of its
' matched cases assigns a price, and some cases double, halve or add per-lock amounts to the
' looked-up value.
Partial Public Class Pricing_JK_2021 : Inherits VSAPKLibrary

    Private Function PivotDoorLockPullPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim oSUs As WindowList
        Dim lPriceBookId As Integer
        lPriceBookId = GetPriceBookID(oWindow.LibraryObject)

        Dim lnghardwarecolor As String
        Dim lngproductType As String
        Dim lngHeightRange As String
        Dim cUnit2 As Single

        PivotDoorLockPullPrice = 0

        cUnit2 = 0
        lngHeightRange = ""
        Dim oComponent As Window

        'Unit Height
        oComponent = oWindow
        ' Follow ParentWindow links to the root assembly. This function reads its hardware answers
        ' from that root rather than from oWindow itself.
        Do While Not oComponent.ParentWindow Is Nothing
            oComponent = oComponent.ParentWindow
        Loop
        lngproductType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oComponent, "Hardware-Accessories", "Door Hardware", True)
        lnghardwarecolor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oComponent, "Hardware-Accessories", "Hardware Color", True)

        ' Only the first door sub-unit's height decides the range, so a multi-door unit is priced
        ' by its first door.
        oSUs = oWindow.SubUnits.GetByType(SubUnitTypes.Door)
        cUnit2 = CSng(oSUs(0).Height)

        'Find the heightrange
        If cUnit2 <= 96 Then
            lngHeightRange = "Range96"
        ElseIf cUnit2 <= 108 Then
            lngHeightRange = "Range108"
        ElseIf cUnit2 <= 120 Then
            lngHeightRange = "Range120"
        End If

        ' The price is keyed by the root's hardware color answer, the literal code "1753" and the
        ' height range. It is looked up through the root window's own LookupPricingAttr rather
        ' than DataAccess.
        PivotDoorLockPullPrice = oComponent.LookupPricingAttr(lnghardwarecolor, "1753", lngHeightRange, "-", lPriceBookId)

    End Function

    Private Function OperatingLockingHardwarePrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim lngseries As String
        Dim lngprodtype As String
        Dim lngatt As String
        Dim OpHardware As String
        Dim lockhardware As String
        Dim lSubType As String
        Dim FrenchCasement As Boolean
        Dim CompleteUnit As Boolean
        Dim LooseFrame As Boolean
        Dim LooseSash As Boolean

        Dim lPriceBookId As Integer
        Dim oComponent As Window

        OperatingLockingHardwarePrice = 0

        oComponent = oWindow
        ' The root window is used only for the XL casement test below, while every question answer
        ' in this function is read from oWindow.
        Do While Not oComponent.ParentWindow Is Nothing
            oComponent = oComponent.ParentWindow
        Loop

        lPriceBookId = GetPriceBookID(oWindow.LibraryObject)
        lngseries = ""
        lngprodtype = ""


        ' The series name is compared as an exact string below, so only "Ultra Series" selects the
        ' "Ultra" key and every other series shares "NonUltra".
        lngseries = oWindow.SeriesName.ToString
        lockhardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Operating/Locking Hardware", True)
        OpHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Operating Hardware", True)
        lockhardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Locking Hardware", True)
        lSubType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sub Unit Type", True)

        'Set some Assembly Level Booleans:
        FrenchCasement = CSSharedFunctions.CC_IsFrenchCasement(oWindow)
        CompleteUnit = CSSharedFunctions.CC_IsCompleteUnit(oWindow)
        LooseSash = CSSharedFunctions.CC_IsLooseSash(oWindow)
        LooseFrame = CSSharedFunctions.CC_IsLooseFrame(oWindow)

        If lngseries = "Ultra Series" Then
            lngatt = "Ultra"
        Else
            lngatt = "NonUltra"
        End If


        ' Precedence is complete unit, then loose sash, then loose frame. If none is true,
        ' lngprodtype keeps the empty string assigned above and the lookup is made with it.
        If CompleteUnit Then
            lngprodtype = "Unit"
        ElseIf LooseSash Then
            lngprodtype = "Sash Only"
        ElseIf LooseFrame Then
            lngprodtype = "Frame Only"
        End If

        'Lookup base price for Vinyl Hardware
        If OpHardware = "Stainless Steel" And Not CSSharedFunctions.CC_IsXLCasement(oComponent) Then
            OperatingLockingHardwarePrice = DataAccess.LookupPricingAttr(lngatt, "1692", lngprodtype, "-", lPriceBookId)
        End If

        ' A French casement sold as loose sash with sub-unit type "All" is charged twice, so a
        ' looked-up 40 becomes 80. A zero result stays zero.
        If FrenchCasement = True And LooseSash = True And lSubType = "All" Then
            OperatingLockingHardwarePrice = OperatingLockingHardwarePrice * 2
        End If
    End Function

    Private Function NoLockPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim lSingleHungWithSND As Boolean
        Dim lDoubleHungWithSND As Boolean
        Dim lDoubleSliderWithSND As Boolean
        Dim lSashKitWithSND As Boolean
        Dim lSUAll As Boolean
        Dim lSUTop As Boolean
        Dim lSUBottom As Boolean
        Dim lSULeft As Boolean
        Dim lSURight As Boolean
        Dim lPriceBookId As Integer
        Dim lngPTLabel As String

        Dim lngattribute As String
        Dim lngproductType As String
        Dim lngModel As String
        Dim lnghinge As String
        Dim lngSUType As String
        Dim lngRVLockLabel As String

        Dim oComponent As Window

        NoLockPrice = 0

        oComponent = oWindow
        Do While Not oComponent.ParentWindow Is Nothing
            oComponent = oComponent.ParentWindow
        Loop

        ' Only lPriceBookId, the model answer, the "Hardware Color" answer and the CC_ flags
        ' affect the result below. lngattribute supplies the "Yes" key for the lookup.
        lPriceBookId = GetPriceBookID(oWindow.LibraryObject)
        lngattribute = "Yes"
        lngproductType = oWindow.SeriesName.ToString
        lngSUType = oWindow.ProductType.ToString
        lngModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        lnghinge = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hardware Color", True)

        lDoubleHungWithSND = CSSharedFunctions.CC_IsDoubleHung(oWindow)
        lSingleHungWithSND = CSSharedFunctions.CC_IsSingleHung(oWindow)
        lDoubleSliderWithSND = CSSharedFunctions.CC_IsDoubleSlider(oWindow)
        lSashKitWithSND = CSSharedFunctions.CC_IsSashKit(oWindow)
        lSUAll = CSSharedFunctions.CC_IsSUAll(oWindow)
        lSUTop = CSSharedFunctions.CC_IsSUTop(oWindow)
        lSUBottom = CSSharedFunctions.CC_IsSUBottom(oWindow)
        lSULeft = CSSharedFunctions.CC_IsSULeft(oWindow)
        lSURight = CSSharedFunctions.CC_IsSURight(oWindow)


        ' Requires the Traditional model and at least one of the double hung, single hung, double
        ' slider or sash kit flags. Any other unit returns 0.
        If lngModel = "Traditional" And (lDoubleHungWithSND = True Or lSingleHungWithSND = True Or lDoubleSliderWithSND = True Or lSashKitWithSND = True) Then

            ' The charge applies only when the "Hardware Color" answer is exactly "No Lock No
            ' Prep".
            If lnghinge = "No Lock No Prep" Then
                NoLockPrice = DataAccess.LookupPricingAttr("DH Traditional No Lock No Prep Charge 2017", "0", lngattribute, "", lPriceBookId)

                ' When only one sash is ordered (top, bottom, left or right), half the charge
                ' applies, rounded to 0.01. For example, 25.50 becomes 12.75. An "All" sub-unit
                ' keeps the full charge.
                If lSUTop = True Or lSUBottom = True Or lSURight = True Or lSULeft = True Then
                    NoLockPrice = NoLockPrice / 2
                    NoLockPrice = SharedLibrary.MathHelpers.Round(NoLockPrice, 0.01, TormeVex.GeneralMath.RoundDirection.Normal)
                End If
                ' Leaves with the computed charge. Every path that skips this line falls through
                ' and returns 0.
                Exit Function

            End If
        End If

    End Function

    Private Function MajestaHardwarePrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim lSingleHungWithSND As Boolean
        Dim lDoubleHungWithSND As Boolean
        Dim lDoubleSliderWithSND As Boolean
        Dim lSashKitWithSND As Boolean
        Dim lSUAll As Boolean
        Dim lSUTop As Boolean
        Dim lSUBottom As Boolean
        Dim lSULeft As Boolean
        Dim lSURight As Boolean
        Dim lPriceBookId As Integer
        Dim lngPTLabel As String

        Dim lngattribute As String
        Dim lngproductType As String
        Dim lngSUType As String
        Dim lngModel As String
        Dim lngHoppeLock As String
        Dim lngLockAmount As String
        Dim lngLockColor As String

        Dim oComponent As Window

        MajestaHardwarePrice = 0

        oComponent = oWindow
        Do While Not oComponent.ParentWindow Is Nothing
            oComponent = oComponent.ParentWindow
        Loop

        lPriceBookId = GetPriceBookID(oWindow.LibraryObject)
        lngattribute = "Yes"
        lngproductType = oWindow.SeriesName.ToString
        lngSUType = oWindow.ProductType.ToString
        lngSUType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
        lngModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        lngHoppeLock = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hoppe Lock", True)
        lngLockAmount = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Amount of Check Rail Locks", True)
        lngLockColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Check Rail Lock Color/Prep", True)


        lDoubleHungWithSND = CSSharedFunctions.CC_IsDoubleHung(oWindow)
        lSingleHungWithSND = CSSharedFunctions.CC_IsSingleHung(oWindow)
        lDoubleSliderWithSND = CSSharedFunctions.CC_IsDoubleSlider(oWindow)
        lSashKitWithSND = CSSharedFunctions.CC_IsSashKit(oWindow)
        lSUAll = CSSharedFunctions.CC_IsSUAll(oWindow)
        lSUTop = CSSharedFunctions.CC_IsSUTop(oWindow)
        lSUBottom = CSSharedFunctions.CC_IsSUBottom(oWindow)
        lSULeft = CSSharedFunctions.CC_IsSULeft(oWindow)
        lSURight = CSSharedFunctions.CC_IsSURight(oWindow)


        ' Frame-only units and non-Majesta models get no hardware price. The "Unit Type" answer
        ' read just above replaces the ProductType value as lngSUType.
        If lngModel = "Majesta" And lngSUType <> "Frame Only" Then
            ' For a complete unit, the chosen Hoppe lock answer is itself the lookup key, except
            ' "Top and Bottom Locks", which adds nothing here.
            If lngHoppeLock <> "Top and Bottom Locks" And lngSUType = "Complete Unit" Then
                MajestaHardwarePrice = DataAccess.LookupPricingAttr(lngHoppeLock, "2", "-", "-", lPriceBookId)
            End If

            ' For "No Lock" sash orders, the key depends on the sub-unit. Top uses "Bottom Lock
            ' Only", bottom uses "Top Lock Only" and all uses "No Lock". The first matching test
            ' wins and replaces any price from the previous block rather than adding to it.
            If lSUTop = True And lngHoppeLock = "No Lock" Then
                MajestaHardwarePrice = DataAccess.LookupPricingAttr("Bottom Lock Only", "2", "-", "-", lPriceBookId)
            ElseIf lSUBottom = True And lngHoppeLock = "No Lock" Then
                MajestaHardwarePrice = DataAccess.LookupPricingAttr("Top Lock Only", "2", "-", "-", lPriceBookId)
            ElseIf lSUAll = True And lngHoppeLock = "No Lock" Then
                MajestaHardwarePrice = DataAccess.LookupPricingAttr("No Lock", "2", "-", "-", lPriceBookId)
            End If

            ' Check rail locks are added per lock at the price keyed by the lock color/prep
            ' answer. At 10 each, "2" adds 20 and "3" adds 30. Any other amount string adds
            ' nothing.
            If lngLockAmount = "2" Then
                MajestaHardwarePrice = MajestaHardwarePrice + (DataAccess.LookupPricingAttr(lngLockColor, "2", "-", "-", lPriceBookId) * 2)
            ElseIf lngLockAmount = "3" Then
                MajestaHardwarePrice = MajestaHardwarePrice + (DataAccess.LookupPricingAttr(lngLockColor, "2", "-", "-", lPriceBookId) * 3)
            End If
        End If
    End Function

    Private Function SlidingWindowFingerPullPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim lCompleteUnitWithSliding As Boolean
        Dim lLooseSashWithSliding As Boolean
        Dim lDoublePairWithSliding As Boolean
        Dim lSingleSliding As Boolean
        Dim lDoubleSliding As Boolean
        Dim lTripleSliding As Boolean
        Dim lQuadSliding As Boolean
        Dim lSUAll As Boolean
        Dim lSULeft As Boolean
        Dim lSURight As Boolean
        Dim lSULeftandRight As Boolean
        Dim lSULeftCenter As Boolean
        Dim lSURightCenter As Boolean

        Dim lPriceBookId As Integer
        Dim lngPTLabel As String

        Dim lngattribute As String
        Dim lngprodtype As String
        Dim lngModel As String
        Dim lngfingerpull As String
        Dim lngSUType As String
        Dim lngMSeries As String
        Dim lngdbllocks As String
        Dim lnglockcolor As String
        Dim oComponent As Window

        SlidingWindowFingerPullPrice = 0

        oComponent = oWindow

        ' The root window found here is not used again; every flag and answer below comes from
        ' oWindow.
        Do While Not oComponent.ParentWindow Is Nothing
            oComponent = oComponent.ParentWindow
        Loop


        lPriceBookId = GetPriceBookID(oWindow.LibraryObject)
        lngattribute = "Yes"

        lCompleteUnitWithSliding = CSSharedFunctions.CC_IsCompleteUnit(oWindow)
        lLooseSashWithSliding = CSSharedFunctions.CC_IsLooseSash(oWindow)
        lSingleSliding = CSSharedFunctions.CC_IsSingleSliding(oWindow)
        lDoubleSliding = CSSharedFunctions.CC_IsDoubleSliding(oWindow)
        lTripleSliding = CSSharedFunctions.CC_IsTripleSliding(oWindow)
        lQuadSliding = CSSharedFunctions.CC_IsQuadSliding(oWindow)
        lSUAll = CSSharedFunctions.CC_IsSUAll(oWindow)
        lSULeft = CSSharedFunctions.CC_IsSULeft(oWindow)
        lSURight = CSSharedFunctions.CC_IsSURight(oWindow)
        lSULeftandRight = CSSharedFunctions.CC_IsSULeftandRight(oWindow)
        lSULeftCenter = CSSharedFunctions.CC_IsSULeftCenter(oWindow)
        lSURightCenter = CSSharedFunctions.CC_IsSURightCenter(oWindow)

        lngfingerpull = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Finger Pull", True)

        ' No finger pull charge for "None", "Prep Only" or an unanswered question. Any other
        ' answer, whatever its text, is priced with the same "Yes" key and code "7".
        If Not (lngfingerpull = "None" Or lngfingerpull = "Prep Only" Or lngfingerpull = "") Then


            ' A complete unit gets one pull for single sliding and two for double, triple or quad,
            ' so a pull price of 12 gives 24 for a double. A complete unit with none of these
            ' flags stays 0.
            If lCompleteUnitWithSliding = True Then
                If lSingleSliding = True Then                                            'Single Sliding - one finger pull 
                    SlidingWindowFingerPullPrice = DataAccess.LookupPricingAttr(lngattribute, "7", "-", "-", lPriceBookId)
                ElseIf lDoubleSliding = True Or lTripleSliding = True Or lQuadSliding = True Then
                    SlidingWindowFingerPullPrice = DataAccess.LookupPricingAttr(lngattribute, "7", "-", "-", lPriceBookId) * 2
                End If
            ElseIf lLooseSashWithSliding = True Then
                ' For a loose sash, one pull is charged for a single sliding unit, for a double or
                ' triple with only the left or right sash, or for a quad not ordered as all
                ' sashes. This test runs first, so a quad that is not "All" always gets one pull,
                ' even if the left-and-right flag is set.
                If (lSingleSliding = True Or ((lDoubleSliding = True Or lTripleSliding = True) And (lSULeft = True Or lSURight = True))) Or (lQuadSliding = True And lSUAll = False) Then

                    SlidingWindowFingerPullPrice = DataAccess.LookupPricingAttr(lngattribute, "7", "-", "-", lPriceBookId)

                ElseIf ((lDoubleSliding = True Or lTripleSliding = True Or lQuadSliding = True) And lSUAll = True) Or (lTripleSliding = True And lSULeftandRight = True) Then
                    SlidingWindowFingerPullPrice = DataAccess.LookupPricingAttr(lngattribute, "7", "-", "-", lPriceBookId) * 2
                End If
            End If
        End If

    End Function

End Class
