' Prices a screen for a window and the prep work for that screen. FDScreenPrice reads the screen
' size, operation, finish color and screen type from the window. For "Brio" kits it adds up
' hardware base prices for fabric and frame, and for "Genius ZigZag" it builds a price from
' pricing attributes. When asked for "Price", it then applies a multiplier and a per-panel adder.
' FDScreenPrepPrice prices prep work by perimeter. Both methods first resolve the price book from
' the window's library object.
#Region "Imports"
Imports System.Security.Cryptography
Imports [Interface].Enums
Imports WeltaRia.Data
Imports WeltaRia.Window
Imports WeltaRia.VSACommon
Imports TormeVex
#End Region

Partial Public Class Pricing_RH_2021
    Inherits VSAPKLibrary

#Region "Private Classes"

#Region "Standard Functions On PriceObject"

#Region "Ladder Accessories"

#End Region

#End Region

#Region "Private Functions"

#End Region

#Region "FD Pricing"

    ''' <summary>
    ''' Only strReturn = "Price" applies the 502 multiplier and the 499 per-panel adder; any other
    ''' value returns the bare kit or formula total. Screen types other than the three compared give
    ''' a total of 0, though with "Price" on a complete unit or loose frame the panel adder can
    ''' still make it nonzero.
    ''' </summary>
    Private Function FDScreenPrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window, ByVal strReturn As String) As Single

        ' Input Variables
        ' strReturn - Calculates PRice.

        ' Get variables from the current window.
        ' Variable declarations
        Dim sngOSMW As Single
        Dim sngOSMH As Single
        Dim idPriceBook As Integer
        Dim bmCode As PricingReturnCodes
        Dim strScreenFinishColor As String
        Dim strScreenOperation As String
        Dim strScreenType As String
        Dim sngNumPanelsWide As Single
        Dim FDFabric As String
        Dim bIsCompleteUnit As Boolean
        Dim bIsLooseFrame As Boolean


        ' The price book only feeds the LookupPricingAttr calls; the Brio path prices through the
        ' class's own LibraryObject instead.
        idPriceBook = GetPriceBookID(oWindow.LibraryObject)

        Dim sngTotPrice As Single = 0

        ' Get the screen width.
        sngOSMW = CSSharedFunctions.CustomValue("ReturnScreenOSMW", oCommon, oWindow)

        ' Get the screen height.
        sngOSMH = CSSharedFunctions.CustomValue("ReturnScreenOSMH", oCommon, oWindow)


        strScreenOperation = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen Operation")
        strScreenFinishColor = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Color")

        strScreenType = CustomString("ReturnPleatedRetractableSlidingScreenType", oWindow.ParentCommon, oWindow)


        bIsCompleteUnit = CSSharedFunctions.CC_IsCompleteUnit(oWindow)
        bIsLooseFrame = CSSharedFunctions.CC_IsLooseFrame(oWindow)

        ' Get the total number of screen panels wide across all sash
        If oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
            ' sngNumPanelsWide stays 0 when there is no parent windowset or the question is
            ' absent, so the adder at the end then contributes nothing.
            sngNumPanelsWide = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If

        ' Each Brio kit is priced as fabric plus frame, each part found by a dimension lookup in
        ' table "30" and then priced as "BSCFD" special-order hardware.
        If strScreenType = "Brio T-Kit" Or strScreenType = "Brio L-Kit" Then
            Dim FrameType As String
            Dim FDKit As String
            ' For example, "Brio L-Kit" becomes "L-Kit", which picks the frame lookup name.
            FDKit = Replace(strScreenType, "Brio ", "")

            ' Any operation containing "Single" matches here, while the next branch needs exactly
            ' "Double"; any other operation leaves the total at 0.
            If strScreenOperation.Contains("Single") Then
                FDFabric = LookupDimAttr("Pleated Retractable Sliding Screen " & strScreenFinishColor, "30", sngOSMW, _
                         sngOSMH, bmCode)
                sngTotPrice = BOM_GetSpecialOrderHardwareBasePrice(LibraryObject, "BSCFD", FDFabric)

                FrameType = LookupDimAttr("Pleated Retractable Sliding Screen Frame " & FDKit & " " & strScreenFinishColor, "30", sngOSMW, _
                         sngOSMH, bmCode)
                sngTotPrice = sngTotPrice + BOM_GetSpecialOrderHardwareBasePrice(LibraryObject, "BSCFD", FrameType)

            ElseIf strScreenOperation = "Double" Then
                ' For a double screen, the full width is replaced by the left screen's width while
                ' the height stays shared. Fabric and frame are priced per side, so four base
                ' prices are summed.
                sngOSMW = CSSharedFunctions.CustomValue("ReturnFDLeftScreenOSMW", oCommon, oWindow)

                FDFabric = LookupDimAttr("Pleated Retractable Sliding Screen " & strScreenFinishColor, "30", sngOSMW, _
                         sngOSMH, bmCode)
                sngTotPrice = BOM_GetSpecialOrderHardwareBasePrice(LibraryObject, "BSCFD", FDFabric)

                FrameType = LookupDimAttr("Pleated Retractable Sliding Screen Frame " & FDKit & " " & strScreenFinishColor, "30", sngOSMW, _
                         sngOSMH, bmCode)
                sngTotPrice = sngTotPrice + BOM_GetSpecialOrderHardwareBasePrice(LibraryObject, "BSCFD", FrameType)


                sngOSMW = CSSharedFunctions.CustomValue("ReturnFDRightScreenOSMW", oCommon, oWindow)

                FDFabric = LookupDimAttr("Pleated Retractable Sliding Screen " & strScreenFinishColor, "30", sngOSMW, _
                         sngOSMH, bmCode)
                sngTotPrice = sngTotPrice + BOM_GetSpecialOrderHardwareBasePrice(LibraryObject, "BSCFD", FDFabric)

                FrameType = LookupDimAttr("Pleated Retractable Sliding Screen Frame " & FDKit & " " & strScreenFinishColor, "30", sngOSMW, _
                         sngOSMH, bmCode)
                sngTotPrice = sngTotPrice + BOM_GetSpecialOrderHardwareBasePrice(LibraryObject, "BSCFD", FrameType)

            End If

        ElseIf strScreenType = "Genius ZigZag" Then
            ' Base from attribute 590, plus width and height, each rounded to 1 and times the
            ' per-unit rate 591 with each term rounded to 0.01, then the sum is scaled by 592.
            ' With base 50, width 36.4→36, height 80.6→81, rate 2 and factor 1.1: 50+72+162=284,
            ' then 312.40.
            sngTotPrice = oCommon.LookupPricingAttr("Yes", "590", "-", "-", idPriceBook)
            sngOSMW = MathHelpers.Round(sngOSMW, 1)
            sngTotPrice += MathHelpers.Round(sngOSMW * oCommon.LookupPricingAttr("Yes", "591", "-", "-", idPriceBook), 0.01)
            sngOSMH = MathHelpers.Round(sngOSMH, 1)
            sngTotPrice += MathHelpers.Round(sngOSMH * oCommon.LookupPricingAttr("Yes", "591", "-", "-", idPriceBook), 0.01)
            sngTotPrice = MathHelpers.Round(sngTotPrice * oCommon.LookupPricingAttr("Yes", "592", "-", "-", idPriceBook), 0.01)
        End If

        If strReturn = "Price" Then

            sngTotPrice *= oCommon.LookupPricingAttr("Yes", "502", "-", "-", idPriceBook)
            ' The panel adder is added after the multiplier, so it is not scaled by it.
            If (bIsCompleteUnit Or bIsLooseFrame = True) Then sngTotPrice += sngNumPanelsWide * oCommon.LookupPricingAttr("Yes", "499", "-", "-", idPriceBook)

        End If


        FDScreenPrice = sngTotPrice

    End Function
    ''' <summary>
    ''' Prep price is the perimeter in feet times the attribute 496 rate, whatever the screen type.
    ''' For example, 20 ft at 1.23 gives 24.60.
    ''' </summary>
    Private Function FDScreenPrepPrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single

        Dim idPriceBook As Integer
        Dim sngPerimeter As Single = 0

        idPriceBook = GetPriceBookID(oWindow.LibraryObject)

        ' Get the perimeter of the screen area of the unit.
        sngPerimeter = CSSharedFunctions.CustomValue("CalculateScreenOSMPerimeterFt", oCommon, oWindow)


        ' Round Calculate the price rounded to a multiple of 0.05
        FDScreenPrepPrice = MathHelpers.Round(sngPerimeter * oCommon.LookupPricingAttr("Yes", "496", "-", "-", idPriceBook), 0.05)

    End Function
#End Region

#End Region

End Class
