' Computes a client-specific discount for a configured unit. The pre-discount total comes from
' summing the pricing modifiers. The window list is then scanned into flags, and those flags plus
' the quote's price book pick at most one main discount from the discounts the object offers.
' Teutonic orders with an FSC door option get a Forgent fallback, and a display discount is
' stacked on the price left after the main one. Each discount is recorded through AddDiscount as
' an amount, a fraction of a price, and a separate helper measures the bounding box of a window
' list.
Imports ZALDETIA.Paradigm.Common
Imports ZALDETIA.Common.Forms
Imports System.Collections.ObjectModel
Imports ZALDETIA.Common
Imports WeltaRia
Imports System.Net.NetworkInformation
Imports System.Management
Imports WeltaRia.DataAccessLayer
Imports System.Math
Imports TormeVex.NameValue
Imports System.Runtime.InteropServices

Partial Public Class Pricing
    Inherits GeneratedScript_Pricing

#Region " Client Specific "

#Region "Apply Client Specific Discounts"


    ''' <summary>
    ''' Every percentage in the main pass is taken of the same total read once at the start. At most
    ''' one main discount and at most one display discount are recorded, each through AddDiscount
    ''' with its name and a Single amount.
    ''' </summary>
    Private Sub ApplyClientDiscounts(ByVal oC As VSACommon)

        ' The total is computed before the empty-window check; when there are no windows the
        ' method returns without using it.
        Dim sPrice As Single = GetTotalPrice(oC)
        Dim DiscountPrice As Single = 0

        ' With no windows there is nothing to classify, so no discount of any kind is recorded.
        If oC.Windows.Count = 0 Then
            Exit Sub
        End If

        ' These flags combine across all windows: once any window sets one it stays True, so a
        ' quote mixing series can qualify for several discounts and the order of
        ' AvailableDiscounts decides which one applies.
        Dim bIncludesClassicHeritageorUltra As Boolean = False
        Dim bIncludesLatitudeSeries As Boolean = False
        Dim bIncludesTeutonicSeries As Boolean = False
        Dim bIncludesForgentSeries As Boolean = False
        Dim bIncludesAdvantageSeries As Boolean = False
        Dim bSpecialOrderPart As Boolean = False
        Dim bFirstDiscount As Boolean = False
        Dim bIsUltraSeries As Boolean = False
        Dim bIsVistaLuxeCollection As Boolean = False
        Dim bIsVistaLuxeCollectionAL As Boolean = False
        Dim bIsHeritageSeries As Boolean = False
        Dim bIsClassicSeries As Boolean = False
        Dim bIsKDoor As Boolean = False
        Dim bIsInteriorDoor As Boolean = False
        Dim bIsLiftAndSlide As Boolean = False
        Dim bIsNewKDoor As Boolean = False
        Dim bIsLtdSeries As Boolean = False
        Dim bIsDisplay As Boolean = False
        Dim bIsGBEDoor As Boolean = False
        Dim bIsFSCOptionSelected As Boolean = False
        'Collect Info
        For Each oW As WeltaRia.Window In oC.Windows

            ' Series names are matched exactly and case-sensitively; a series not listed here sets
            ' no series flag.
            Select Case oW.SeriesName

                Case "Classic Series", "Heritage Series", "Ultra Series"
                    bIncludesClassicHeritageorUltra = True
                    If oW.SeriesName = "Ultra Series" Then
                        bIsUltraSeries = True
                    ElseIf oW.SeriesName = "Heritage Series" Then
                        bIsHeritageSeries = True
                    ElseIf oW.SeriesName = "Classic Series" Then
                        bIsClassicSeries = True
                    End If
                Case "VistaLuxe Collection"
                    bIsVistaLuxeCollection = True
                Case "VistaLuxe Collection AL"
                    bIsVistaLuxeCollectionAL = True
                Case "Latitude Series", "Windquest Series"
                    bIncludesLatitudeSeries = True
                Case "Teutonic Series"
                    bIncludesTeutonicSeries = True
                Case "Forgent Series"
                    bIncludesForgentSeries = True
                Case "Advantage Series"
                    ' Advantage Series also counts toward the Classic/Heritage/Ultra group, so it
                    ' can qualify for WOOD2020 and LSDOOR2020 as well as INTDOOR2020.
                    bIncludesClassicHeritageorUltra = True
                    bIncludesAdvantageSeries = True
            End Select

            ' Stand-alone component parts, by-part-number items and special-order items join the
            ' wood group and set the special-order flag, which qualifies them for WOOD2021. VB's
            ' Or evaluates all three calls every time.
            If CSSharedFunctions.CC_IsStandAloneComponentParts(oW) Or CSSharedFunctions.CC_IsByPartNumber(oW) Or CSSharedFunctions.CC_IsSpecialOrderItem(oW) Then
                bIncludesClassicHeritageorUltra = True
                bSpecialOrderPart = True
            End If

            ' A Fiberglass or Steel (Fire Rated) sash marks a K door. New-panel K doors are
            ' flagged separately because the Ultra, Heritage, WOOD and KDOOR rules below treat
            ' only K doors without new panels differently.
            If (CSSharedFunctions.GetQuestionCurrentBackEndValue(oW, "Unit", "Sash Material", True, "") = "Fiberglass" Or CSSharedFunctions.GetQuestionCurrentBackEndValue(oW, "Unit", "Sash Material", True, "") = "Steel (Fire Rated)") Then
                bIsKDoor = True
                If CSSharedFunctions.CC_IsNewKDoorPanels(oW) Then
                    bIsNewKDoor = True
                End If
            End If

            If CSSharedFunctions.CC_IsLiftandSlide(oW) Then
                bIsLiftAndSlide = True
            End If

            If CSSharedFunctions.CC_Old2011PricingUser(oW) Then
                bIsLtdSeries = True
            End If

            If CSSharedFunctions.CC_IsDisplayNonUnitOnly(oW) Then
                bIsDisplay = True
            End If

            ' Any one of the four FSC door checks sets the flag that restricts TEUTONIC2020 and
            ' enables the Forgent fallback further down.
            If CSSharedFunctions.CC_IsFSCSlidingDoor(oW) Or CSSharedFunctions.CC_IsFSCExteriorDoor(oW) Or CSSharedFunctions.CC_IsFSCSwingingDoorTransom(oW) Or CSSharedFunctions.CC_IsFSCSlidingDoorTransom(oW) Then
                bIsFSCOptionSelected = True
            End If
        Next

        If bIsInteriorDoor = False Then
            ' This first pass only records whether a lift-and-slide unit has an LSDOOR discount
            ' for the quote's price book on offer. It matches with Contains, so any name that
            ' includes the code counts, and the resulting flag steers the 2020 choice between
            ' LSDOOR2020 and WOOD2020.
            For Each dsc As clsNamefValue In oC.AvailableDiscounts
                If dsc.Name.Contains("LSDOOR2021") And bIsLiftAndSlide = True And LibraryObject.Quote.PriceBook = BackendPriceBooks.pb2021 And False Then
                    bIsGBEDoor = True
                ElseIf dsc.Name.Contains("LSDOOR2020") And bIsLiftAndSlide = True And LibraryObject.Quote.PriceBook = BackendPriceBooks.pb2020 Then
                    bIsGBEDoor = True
                End If
            Next

            ' The main pass applies the first entry of AvailableDiscounts, in list order, whose
            ' name, flags and price book all match; the ElseIf chain only maps each exact name to
            ' its rule. For example, a total of 1000 and a Value of 0.3 records a 300 discount and
            ' leaves DiscountPrice at 700.
            For Each dsc As clsNamefValue In oC.AvailableDiscounts
                If LibraryObject.Quote IsNot Nothing Then
                    'Update 2021 Discounts
                    If dsc.Name = "VINYL2021" And bIncludesLatitudeSeries = True And LibraryObject.Quote.PriceBook = BackendPriceBooks.pb2021 Then
                        oC.AddDiscount(dsc.Name, CSng(sPrice * dsc.Value), True)
                        DiscountPrice = sPrice - (sPrice * dsc.Value)
                        bFirstDiscount = True
                        Exit For
                    ElseIf dsc.Name = "FORGENT2021" And (bIncludesForgentSeries = True Or bIncludesTeutonicSeries = True) And LibraryObject.Quote.PriceBook = BackendPriceBooks.pb2021 Then
                        oC.AddDiscount(dsc.Name, CSng(sPrice * dsc.Value), True)
                        DiscountPrice = sPrice - (sPrice * dsc.Value)
                        bFirstDiscount = True
                        Exit For
                    ElseIf dsc.Name = "ULTRA2021" And bIsUltraSeries = True And (bIsKDoor = False Or (bIsKDoor = True And bIsNewKDoor = True)) And LibraryObject.Quote.PriceBook = BackendPriceBooks.pb2021 Then
                        oC.AddDiscount(dsc.Name, CSng(sPrice * dsc.Value), True)
                        DiscountPrice = sPrice - (sPrice * dsc.Value)
                        bFirstDiscount = True
                        Exit For
                    ElseIf dsc.Name = "HERITAGE2021" And bIsHeritageSeries = True And (bIsKDoor = False Or (bIsKDoor = True And bIsNewKDoor = True)) And LibraryObject.Quote.PriceBook = BackendPriceBooks.pb2021 Then
                        oC.AddDiscount(dsc.Name, CSng(sPrice * dsc.Value), True)
                        DiscountPrice = sPrice - (sPrice * dsc.Value)
                        bFirstDiscount = True
                        Exit For
                    ElseIf dsc.Name = "VISTALUXE2021" And bIsVistaLuxeCollection = True And LibraryObject.Quote.PriceBook = BackendPriceBooks.pb2021 Then
                        oC.AddDiscount(dsc.Name, CSng(sPrice * dsc.Value), True)
                        DiscountPrice = sPrice - (sPrice * dsc.Value)
                        bFirstDiscount = True
                        Exit For
                    ElseIf dsc.Name = "VISTALUXEAL2021" And bIsVistaLuxeCollectionAL = True And LibraryObject.Quote.PriceBook = BackendPriceBooks.pb2021 Then
                        oC.AddDiscount(dsc.Name, CSng(sPrice * dsc.Value), True)
                        DiscountPrice = sPrice - (sPrice * dsc.Value)
                        bFirstDiscount = True
                        Exit For
                    ElseIf dsc.Name = "WOOD2021" And (bIsClassicSeries = True Or bSpecialOrderPart = True Or ((bIsHeritageSeries = True Or bIsUltraSeries = True) And bIsKDoor = True And bIsNewKDoor = False)) And LibraryObject.Quote.PriceBook = BackendPriceBooks.pb2021 Then
                        oC.AddDiscount(dsc.Name, CSng(sPrice * dsc.Value), True)
                        DiscountPrice = sPrice - (sPrice * dsc.Value)
                        bFirstDiscount = True
                        Exit For

                        'Update 2020 Discounts
                    ElseIf dsc.Name = "VINYL2020" And bIncludesLatitudeSeries = True And LibraryObject.Quote.PriceBook = BackendPriceBooks.pb2020 Then
                        oC.AddDiscount(dsc.Name, CSng(sPrice * dsc.Value), True)
                        DiscountPrice = sPrice - (sPrice * dsc.Value)
                        bFirstDiscount = True
                        Exit For
                    ElseIf dsc.Name = "TEUTONIC2020" And bIncludesTeutonicSeries = True And LibraryObject.Quote.PriceBook = BackendPriceBooks.pb2020 Then
                        ' With an FSC option selected, TEUTONIC2020 applies only when its value
                        ' prints as "0.54" in invariant culture. Otherwise there is no Exit For,
                        ' so the loop keeps looking, and if nothing else matches, the Forgent
                        ' fallback runs. For example, a Value of 0.5 with FSC is skipped here.
                        If (bIsFSCOptionSelected = True And Convert.ToString(dsc.Value, System.Globalization.CultureInfo.InvariantCulture) = "0.54") Or (bIsFSCOptionSelected = False) Then
                            oC.AddDiscount(dsc.Name, CSng(sPrice * dsc.Value), True)
                            DiscountPrice = sPrice - (sPrice * dsc.Value)
                            bFirstDiscount = True
                            Exit For
                        End If

                    ElseIf dsc.Name = "FORGENT2020" And bIncludesForgentSeries = True And LibraryObject.Quote.PriceBook = BackendPriceBooks.pb2020 Then
                        oC.AddDiscount(dsc.Name, CSng(sPrice * dsc.Value), True)
                        DiscountPrice = sPrice - (sPrice * dsc.Value)
                        bFirstDiscount = True
                        Exit For
                    ElseIf dsc.Name = "KDOOR2020" And bIsKDoor = True And bIsNewKDoor = False And LibraryObject.Quote.PriceBook = BackendPriceBooks.pb2020 Then
                        oC.AddDiscount(dsc.Name, CSng(sPrice * dsc.Value), True)
                        DiscountPrice = sPrice - (sPrice * dsc.Value)
                        bFirstDiscount = True
                        Exit For
                    ElseIf dsc.Name = "INTDOOR2020" And bIncludesAdvantageSeries = True And LibraryObject.Quote.PriceBook = BackendPriceBooks.pb2020 Then
                        oC.AddDiscount(dsc.Name, CSng(sPrice * dsc.Value), True)
                        DiscountPrice = sPrice - (sPrice * dsc.Value)
                        bFirstDiscount = True
                        Exit For
                    ElseIf dsc.Name = "LSDOOR2020" And bIncludesClassicHeritageorUltra = True And LibraryObject.Quote.PriceBook = BackendPriceBooks.pb2020 And bIsGBEDoor = True Then
                        oC.AddDiscount(dsc.Name, CSng(sPrice * dsc.Value), True)
                        DiscountPrice = sPrice - (sPrice * dsc.Value)
                        bFirstDiscount = True
                        Exit For
                    ElseIf dsc.Name = "WOOD2020" And (bIncludesClassicHeritageorUltra = True Or bIsVistaLuxeCollection = True) And (bIsKDoor = False Or (bIsKDoor = True And bIsNewKDoor = True)) And LibraryObject.Quote.PriceBook = BackendPriceBooks.pb2020 And bIsGBEDoor = False Then
                        oC.AddDiscount(dsc.Name, CSng(sPrice * dsc.Value), True)
                        DiscountPrice = sPrice - (sPrice * dsc.Value)
                        bFirstDiscount = True
                        Exit For
                    ElseIf dsc.Name = "VISTALUXEAL2020" And bIsVistaLuxeCollectionAL = True And LibraryObject.Quote.PriceBook = BackendPriceBooks.pb2020 Then
                        oC.AddDiscount(dsc.Name, CSng(sPrice * dsc.Value), True)
                        DiscountPrice = sPrice - (sPrice * dsc.Value)
                        bFirstDiscount = True
                        Exit For
                    End If
                End If
            Next
        End If

        ' This fallback runs only when the main pass recorded nothing for a Teutonic order with an
        ' FSC option, as when TEUTONIC2020 was rejected for not being 0.54. It gives the order the
        ' Forgent discount of its price book.
        If bFirstDiscount = False And bIsFSCOptionSelected = True And bIncludesTeutonicSeries = True Then
            For Each dsc As clsNamefValue In oC.AvailableDiscounts
                If LibraryObject.Quote IsNot Nothing Then
                    If dsc.Name = "FORGENT2021" And LibraryObject.Quote.PriceBook = BackendPriceBooks.pb2021 And False Then
                        oC.AddDiscount(dsc.Name, CSng(sPrice * dsc.Value), True)
                        DiscountPrice = sPrice - (sPrice * dsc.Value)
                        bFirstDiscount = True
                        Exit For
                    ElseIf dsc.Name = "FORGENT2020" And LibraryObject.Quote.PriceBook = BackendPriceBooks.pb2020 Then
                        oC.AddDiscount(dsc.Name, CSng(sPrice * dsc.Value), True)
                        DiscountPrice = sPrice - (sPrice * dsc.Value)
                        bFirstDiscount = True
                        Exit For
                    End If
                End If
            Next
        End If

        ' The display discount is taken of DiscountPrice, the price left after the main discount,
        ' so the two stack: 700 remaining and a Value of 0.1 records 70. If no main discount was
        ' applied, DiscountPrice is still 0 and the recorded amount is 0.
        If bIsDisplay = True Then
            For Each dsc As clsNamefValue In oC.AvailableDiscounts
                If LibraryObject.Quote IsNot Nothing Then
                    If dsc.Name = "DISPLAYS2021" And LibraryObject.Quote.PriceBook = BackendPriceBooks.pb2021 Then
                        oC.AddDiscount(dsc.Name, CSng(DiscountPrice * dsc.Value), True)
                        ' Returning here stops at the first matching display entry, so only one
                        ' display discount is ever recorded.
                        Exit Sub
                    ElseIf dsc.Name = "DISPLAYS2020" And LibraryObject.Quote.PriceBook = BackendPriceBooks.pb2020 Then
                        oC.AddDiscount(dsc.Name, CSng(DiscountPrice * dsc.Value), True)
                        Exit Sub
                    End If
                End If
            Next
        End If

    End Sub

#End Region


#Region " Get Methods "


    ''' <summary>
    ''' Sums the modifier values below 999998 and leaves larger values out of the total. An empty
    ''' modifier list gives 0. For example, values 500, 250 and 999999 give 750.
    ''' </summary>
    Private Function GetTotalPrice(ByVal oC As VSACommon) As Single
        Dim iStart As Integer = 0
        Dim dTotalPrices As Single

        For iItemCount As Integer = iStart To oC.PricingModifiers.Count - 1
            ' The value is compared as a Double but added as a Single, so the total carries Single
            ' precision.
            If CDbl(oC.PricingModifiers(iItemCount).Value) < 999998 Then
                dTotalPrices += CSng(oC.PricingModifiers(iItemCount).Value)
            End If
        Next

        Return dTotalPrices
    End Function
#End Region


#End Region

#Region " Private Functions "
    ''' <summary>
    ''' Returns through the ByRef arguments the width and height of the smallest box holding every
    ''' window, using each window's StartX/StartY as its left/top corner. For example, windows at
    ''' (0,0) sized 30x40 and at (30,0) sized 20x50 give 50 by 50.
    ''' </summary>
    Private Sub GetTotalWindowListWidthHeight(ByVal oWList As WindowList, ByRef sWidth As Single, ByRef sHeight As Single)

        ' The sentinels start the minimums at 9999 and the maximums at -9999. An empty list leaves
        ' them unchanged, giving a width and height of -19998 each.
        Dim sWLX As Single = 9999
        Dim sWRX As Single = -9999
        Dim sWTY As Single = 9999
        Dim sWBY As Single = -9999

        For Each oW As WeltaRia.Window In oWList
            If sWLX > oW.StartX Then sWLX = oW.StartX
            If sWTY > oW.StartY Then sWTY = oW.StartY
            If sWRX < oW.StartX + oW.Width Then sWRX = oW.StartX + oW.Width
            If sWBY < oW.StartY + oW.Height Then sWBY = oW.StartY + oW.Height
        Next

        ' The extent is the right or bottom edge minus the left or top edge, so windows that do
        ' not start at the origin still measure correctly.
        sWidth = sWRX - sWLX
        sHeight = sWBY - sWTY

    End Sub

#End Region

End Class
