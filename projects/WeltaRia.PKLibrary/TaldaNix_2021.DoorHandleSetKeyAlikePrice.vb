' Two private pricing routines in the partial class turn a window's answers into a Single price.
' One prices keyed-alike door handle sets for standalone component-part windows. The other prices
' one pet portal door item, chosen by a string argument. Both resolve a price book ID from a
' window's library object and pass it to pricing-attribute lookups whose keys come from question
' answers. Each returns 0 when its preconditions are not met, because the return value is either
' never assigned or left at its initial zero.
Imports System.Math
Imports System.Object
Imports System.String
Imports System.Text.StringBuilder

Partial Public Class TaldaNix_2021 : Inherits VSAPKLibrary

#Region "Components"

    ''' <summary>
    ''' The quantity is only read when the window is a standalone configured-hardware part;
    ''' otherwise it stays 0 and the looked-up price is returned unscaled. Leaving through Exit
    ''' Function before the final assignment returns the Single default of 0.
    ''' </summary>
    Private Function DoorHandleSetKeyAlikePrice(ByVal oCommon As VSACommon, ByVal oWindow As WeltaRia.Window) As Single
        'Purpose:
        '     Calculate Price of Door Handle Sets Keyed Alike

        'Returns:
        '     Single

        Dim blnCC_IsStandAloneConfiguredHardwareParts As Boolean
        Dim blnCC_IsStandAloneComponentPartsDoorHandleSets As Boolean

        Dim sngTotal As Single = 0
        Dim dblPriceMultiplier As Single
        Dim sngQty As Single
        Dim intPriceBookID As Integer
        Dim strComponentPartsDoorHandleSetText As String
        Dim sngTemp As Single = 0

        dblPriceMultiplier = 0
        sngQty = 0
        blnCC_IsStandAloneConfiguredHardwareParts = CSSharedFunctions.CC_IsStandAloneConfiguredHardwareParts(oWindow)
        If blnCC_IsStandAloneConfiguredHardwareParts = True Then
            sngQty = oWindow.QuestionGroups("Component Parts").Questions("Quantity").CurrentFloatValue
        End If

        intPriceBookID = GetPriceBookID(oWindow.LibraryObject)

        ' The keyed-alike answer is read before the standalone check and later serves as the third
        ' lookup key, so its back-end text must match the pricing table entries.
        strComponentPartsDoorHandleSetText = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Keyed Alike", True, "")
        blnCC_IsStandAloneComponentPartsDoorHandleSets = CSSharedFunctions.CC_IsStandAloneComponentPartsDoorHandleSets(oWindow)
        ' Windows that are not standalone door handle set component parts get no keyed-alike
        ' charge at all.
        If blnCC_IsStandAloneComponentPartsDoorHandleSets = False Then
            Exit Function
        End If


        ' For this answer, sngTemp stays 0, so the result is 0 whatever the quantity.
        If strComponentPartsDoorHandleSetText = "Keyed as Pulled from Shelf" Then
            'Suppress Sale Price
        Else
            ' The table name and the "0" sub-label are fixed; only the answer text and price book
            ' vary between lookups.
            sngTemp = DataAccess.LookupPricingAttr("Hardware - Swing-Sliding Door Keyed Alike 2017", "0", _
            strComponentPartsDoorHandleSetText, "", intPriceBookID)
        End If

        ' A quantity of 0 or 1 leaves the unit price as is. For example, a unit price of 25 with
        ' quantity 3 gives 75.
        If sngQty > 1 Then
            sngTemp = sngTemp * sngQty
        End If

        DoorHandleSetKeyAlikePrice = sngTemp

    End Function

    ''' <summary>
    ''' strWhichItem selects "Base", "Jambs", "Boring", "MixedColors" or "Casing"; any other value
    ''' falls through every branch and yields 0. A nonzero price also requires the weight, width and
    ''' height answers that the gate below checks.
    ''' </summary>
    Private Function CGIMyQPricing(ByVal oCommon As VSACommon, ByVal oWindow As WeltaRia.Window, ByVal strWhichItem As String) As Single
        Dim oMainWindow As WeltaRia.Window
        Dim blnIsCGImyQPanelOnlyType As Boolean
        Dim blnIsCGIInspireType As Boolean
        Dim blnIsCGIVendoType As Boolean
        Dim strDoorWeight As String
        Dim strDoorWidth As String
        Dim strDoorHeight As String
        Dim strDoorThickness As String
        Dim strDoorPanelCons As String
        Dim strPanelPrep As String
        Dim strSiliconeColorExt As String
        Dim strSiliconeColorInt As String
        Dim strUltraBrickMould As String
        Dim strBM_BoreType As String
        Dim strSizeSubLabel As String
        Dim strProdSubLabel As String
        Dim strDoorHand As String
        Dim intPriceBookID As Integer
        Dim sngReturnValue As Single = 0

        ' First, get to the top of the window tree...
        oMainWindow = oWindow
        ' Answers and type flags are read from the root window, reached by following ParentWindow
        ' until it is Nothing, so a child window prices from the top-level configuration.
        If Not oMainWindow.ParentWindow Is Nothing Then
            Do While Not oMainWindow.ParentWindow Is Nothing
                oMainWindow = oMainWindow.ParentWindow
            Loop
        End If

        ' The price book comes from the window passed in, not from the root window.
        intPriceBookID = GetPriceBookID(oWindow.LibraryObject)
        blnIsCGImyQPanelOnlyType = CSSharedFunctions.CC_IsCGImyQPanelOnly(oMainWindow)
        blnIsCGIInspireType = CSSharedFunctions.CC_IsInspire(oMainWindow)
        blnIsCGIVendoType = CSSharedFunctions.CC_IsVendo(oMainWindow)

        ' Collect all the input answers...
        strDoorWeight = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "myQ Pet Portal", "What size is your pooch?", True, "")
        strDoorWidth = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "myQ Pet Portal", "How wide is the door you are replacing? (round up)", True, "")
        strDoorHeight = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "myQ Pet Portal", "How tall is the door you are replacing?", True, "")

        ' Only the 10 - 90 lbs weight band, a 36" width and a 6' 8" or 8' 0" height are priced.
        ' For example, a 32" width returns 0 immediately.
        If (strDoorWeight <> "Between 10 - 90 lbs") Or (strDoorWidth <> "36""") Or (strDoorHeight <> "6' 8""" And strDoorHeight <> "8' 0""") Then
            Return sngReturnValue
        End If

        ' Inspire and Vendo use size sub-label 1810, all others 1809. This label also chooses
        ' which mixed-colour rule applies below.
        strSizeSubLabel = "1810"
        If (blnIsCGIInspireType = False And blnIsCGIVendoType = False) Then
            strSizeSubLabel = "1809"
        End If

        ' Width is already fixed at 36" by the gate, so only the height decides: 8' 0" gives 3080,
        ' and 6' 8" keeps 3068.
        strProdSubLabel = "3068"
        If strDoorWidth = "36""" And strDoorHeight = "8' 0""" Then
            strProdSubLabel = "3080"
        End If

        If strWhichItem = "Base" Then

            strDoorPanelCons = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "myQ Pet Portal", "Please select a door panel construction", True, "")
            strDoorThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "myQ Pet Portal Site Verification", "Door Thickness", True, "")
            strDoorHand = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "myQ Pet Portal Site Verification", "Standing INSIDE the home...how is the door hung?", True, "")
            Dim strPriceLookupName As String = ""
            ' The lookup name is built by concatenating series, Unit/Panel, product label,
            ' material, thickness and glass. For example, an Ultra unit that is 8' 0" tall, with
            ' an Extruded No Glass Over panel and a 1 3/4" thickness, gives
            ' "UltraUnit3080Extruded134NLT".
            If oMainWindow.SeriesName = "Ultra Series" Then
                strPriceLookupName = "Ultra"
            Else
                strPriceLookupName = "Heritage"
            End If
            If blnIsCGImyQPanelOnlyType = False Then
                strPriceLookupName = strPriceLookupName & "Unit"
            Else
                strPriceLookupName = strPriceLookupName & "Panel"
            End If

            strPriceLookupName = strPriceLookupName & strProdSubLabel
            If strDoorPanelCons.Contains("Extruded") Then
                strPriceLookupName = strPriceLookupName & "Extruded"
                If blnIsCGImyQPanelOnlyType = False Then
                    ' The thickness suffix is added only for units. A blank thickness on a
                    ' construction that also mentions Fiberglass counts as 134; any other
                    ' thickness gives 214.
                    If strDoorThickness = "1 3/4""" Or (strDoorThickness = "" And strDoorPanelCons.Contains("Fiberglass")) Then
                        strPriceLookupName = strPriceLookupName & "134"
                    Else
                        strPriceLookupName = strPriceLookupName & "214"
                    End If
                End If
            Else
                strPriceLookupName = strPriceLookupName & "Fiberglass"
            End If
            If strDoorPanelCons.Contains("No Glass Over") Then
                strPriceLookupName = strPriceLookupName & "NLT"
            Else
                strPriceLookupName = strPriceLookupName & "1LT"
            End If
            sngReturnValue = oMainWindow.LookupPricingAttr(strPriceLookupName, strSizeSubLabel, "-", "-", intPriceBookID)

            ' Units whose hang answer contains OUTSIDE add a separate Outswing price on top of the
            ' base price.
            If blnIsCGImyQPanelOnlyType = False Then
                If strDoorHand.Contains("OUTSIDE") Then
                    sngReturnValue = sngReturnValue + oMainWindow.LookupPricingAttr("Outswing", strSizeSubLabel, "-", "-", intPriceBookID)
                End If
            End If

        ElseIf strWhichItem = "Jambs" Then
            ' Jambs are charged only for units with one of the three listed depths; any other
            ' depth, or a blank one, gives 0. strDoorThickness is reused here to hold the jamb
            ' depth.
            If blnIsCGImyQPanelOnlyType = False Then
                strDoorThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "myQ Pet Portal Site Verification", "Jamb Depth", True, "")
                If strDoorThickness = "4 9/16""" Or strDoorThickness = "5 1/16""" Or strDoorThickness = "5 1/4""" Then
                    sngReturnValue = oMainWindow.LookupPricingAttr("Jambs", strSizeSubLabel, oMainWindow.SeriesName, strProdSubLabel, intPriceBookID)
                End If
            End If
        ElseIf strWhichItem = "Boring" Then

            strDoorPanelCons = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "myQ Pet Portal", "Please select a door panel construction", True, "")
            strPanelPrep = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "myQ Pet Portal", "Panel Prep", True, "")
            ' A blank answer or "No Bore" gives 0. "Bore 2 Holes" selects 2HL, any other prep
            ' selects 1HL, and the material key is Fiberglass only when the construction text
            ' contains it.
            If strPanelPrep <> "No Bore" And strPanelPrep <> "" Then
                strBM_BoreType = "1HL"
                If strPanelPrep.Contains("Bore 2 Holes") Then
                    strBM_BoreType = "2HL"
                End If
                Dim strPriceLookup As String = "Extruded"
                If strDoorPanelCons.Contains("Fiberglass") Then
                    strPriceLookup = "Fiberglass"
                End If
                sngReturnValue = oMainWindow.LookupPricingAttr(strBM_BoreType, strSizeSubLabel, strPriceLookup, "-", intPriceBookID)
            End If

        ElseIf strWhichItem = "MixedColors" Then
            strSiliconeColorExt = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "myQ Pet Portal", "What color would you like for the door EXTERIOR?", True, "")
            strSiliconeColorInt = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "myQ Pet Portal", "What color would you like for the door INTERIOR?", True, "")
            ' Under 1810 the charge applies when both colours are answered and not both Ultra Pure
            ' White, so two identical non-white colours are still charged. Under 1809 the charge
            ' applies only when the two colours differ and neither is blank.
            If strSizeSubLabel = "1810" Then
                If Not (strSiliconeColorExt = "Ultra Pure White" And strSiliconeColorInt = "Ultra Pure White") Then
                    If strSiliconeColorExt <> "" And strSiliconeColorInt <> "" And strSiliconeColorExt <> "Unanswered" And strSiliconeColorInt <> "Unanswered" Then
                        sngReturnValue = oMainWindow.LookupPricingAttr("Mixed Colors", strSizeSubLabel, "-", "-", intPriceBookID)
                    End If
                End If
            Else
                If (strSiliconeColorExt <> strSiliconeColorInt) And strSiliconeColorExt <> "" And strSiliconeColorInt <> "" Then
                    sngReturnValue = oMainWindow.LookupPricingAttr("Mixed Colors", strSizeSubLabel, "-", "-", intPriceBookID)
                End If
            End If
        ElseIf strWhichItem = "Casing" Then
            ' Is only a thing for Ultras and unit only.
            If oMainWindow.SeriesName = "Ultra Series" And blnIsCGImyQPanelOnlyType = False Then
                strUltraBrickMould = CSSharedFunctions.GetQuestionCurrentBackEndValue(oMainWindow, "myQ Pet Portal", "Would you like casing around the door frame?", True, "")
                ' Casing is charged only for the 2" Brickmould answer, priced by the size and
                ' product labels.
                If strUltraBrickMould = "2"" Brickmould" Then
                    sngReturnValue = oMainWindow.LookupPricingAttr("Ultra BM", strSizeSubLabel, strProdSubLabel, "-", intPriceBookID)
                End If
            End If
        End If

        If blnIsCGIInspireType = True Then
            ' Inspire results pass through the shared rounding helper with precision 1 and the Up
            ' direction. This happens after every branch, including zero results.
            sngReturnValue = SharedLibrary.MathHelpers.Round(sngReturnValue, 1, TormeVex.GeneralMath.RoundDirection.Up)
        End If
        CGIMyQPricing = sngReturnValue

    End Function
#End Region


End Class
