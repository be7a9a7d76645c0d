' Computes add-on prices for window accessory and hardware options as part of the Pricing_JK_2021
' class. Each private function takes the common context and a window, and reads the current
' back-end answers and unit-type flags through CSSharedFunctions. It then turns the selection into
' a Single using rates from the price book that GetPriceBookID returns for the window's library
' object. A result of zero, whether returned as Nothing or as an explicit 0, means no charge. The
' saddle and dentil functions climb the ParentWindow chain to the outermost window and use that
' window's "Discount" lookup to divide the discount back out of stain and shelf charges.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports WeltaRia.Window
Imports TormeVex
Imports TormeVex.CommonConstants
Imports TormeVex.GeneralMath
Imports TormeVex.Settings
Imports ZALDETIA.DataLibrary.DataAccess
Imports ZALDETIA.SharedLibrary
Imports WeltaRia.Data

Partial Public Class Pricing_JK_2021
    Inherits VSAPKLibrary


#Region "Accessories Pricing"

    ''' <summary>
    ''' Prices an astragal only on a loose sash whose Astragal Type answer names wood or aluminum.
    ''' Short sashes get a flat rate, and taller ones get a per-foot rate scaled by the sash height.
    ''' </summary>
    Private Function AstragalPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim bIsLooseSash As Boolean
        Dim Price As Single = 0
        Dim eApplyA As PricingReturnCodes
        Dim oParent As Window
        Dim WindowHeight As Object

        oParent = oWindow
        ' Follows ParentWindow links until it reaches a window with no parent, the top-level
        ' window.
        Do While oParent.ParentWindow IsNot Nothing
            oParent = oParent.ParentWindow
        Loop

        'Returns -1 for Client Interface Price Books
        Dim PriceBook As Integer = GetPriceBookID(oWindow.LibraryObject)

        Dim AddonNumber As String = "Yes"
        Dim StrAstragalType As String = ""

        bIsLooseSash = Me.CSSharedFunctions.CC_IsLooseSash(oWindow)
        StrAstragalType = Me.CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Astragal Type", True, "")

        ' No astragal chosen means no charge, because Nothing returned from a Single function
        ' becomes 0.
        If StrAstragalType = "" Then
            Return Nothing
        End If

        ' Collapses any answer containing "Aluminum" or "Wood" to that bare word, which is the
        ' attribute key for the lookups below. Other answers keep their text and fall through to a
        ' zero price.
        If StrAstragalType.Contains("Aluminum") Then
            StrAstragalType = "Aluminum"
        ElseIf StrAstragalType.Contains("Wood") Then
            StrAstragalType = "Wood"
        End If

        ' Held as Object and compared late-bound, which Option Strict Off permits.
        WindowHeight = Me.CSSharedFunctions.CustomValue("CalculateSashOSMHeight", oCommon, oWindow)

        If bIsLooseSash And (StrAstragalType.Contains("Wood") Or StrAstragalType.Contains("Aluminum")) Then
            ' Up to 96 inches uses the flat entry "68", with the height passed along to the
            ' dimensional lookup.
            If WindowHeight <= 96 Then
                Price = LookupPricingDim(StrAstragalType, "68", 0, WindowHeight, eApplyA, PriceBook)
            ElseIf WindowHeight > 96 Then
                ' Above 96 inches the entry "69" rate is charged per foot. A 120-inch sash gives
                ' 120 / 12 = 10 times that rate before half-up rounding.
                Price = (WindowHeight / 12) * LookupPricingDim(StrAstragalType, "69", 0, WindowHeight, eApplyA, PriceBook)
                Price = Round(Price, 1, RoundDirection.HalfUp)
            End If
        End If

        Return Price

    End Function


#End Region


#Region "Hardware Pricing"

    ''' <summary>
    ''' Prices the sash plough option only when every eligibility check leaves SashPloughCard at
    ''' "Yes". Each rule below can only turn it to "No", so their order does not matter.
    ''' </summary>
    Private Function SashPloughPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim SashPlough As String
        Dim SpeciesForSash As String
        Dim SashSpecies As String
        Dim SashPerformance As String
        Dim bIsCompleteUnit As Boolean
        Dim bIsDoubleHung As Boolean
        Dim bIsSingleHung As Boolean
        Dim bIsDoubleSlider As Boolean
        Dim bIsTripleSlider As Boolean
        Dim bIsSashKit As Boolean
        Dim bIsVinyl As Boolean
        Dim bIsLooseSash As Boolean
        Dim bIsSashUpgradeAll As Boolean
        Dim bIsSashUpgradeLeftandRight As Boolean
        Dim Price As Single = 0
        Dim oParent As Window

        oParent = oWindow
        Do While oParent.ParentWindow IsNot Nothing
            oParent = oParent.ParentWindow
        Loop

        'Returns -1 for Client Interface Price Books
        Dim PriceBook As Integer = GetPriceBookID(oWindow.LibraryObject)

        Dim AddonNumber As String = "Yes"

        'This logic allows for displaying a selection card with the correct price book
        Dim SashPloughCard As String = "Yes"

        ' The product type ID becomes an attribute key for the complete-unit lookup, so rates can
        ' differ by product type.
        Dim ProductTypeID As String = oWindow.ProductTypeID.ToString

        SashPlough = Me.CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Sash Plough", True, "")
        SpeciesForSash = Me.CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        SashSpecies = Me.CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Change Species", True, "")
        SashPerformance = Me.CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")

        bIsDoubleHung = Me.CSSharedFunctions.CC_IsDoubleHung(oWindow)
        bIsSingleHung = Me.CSSharedFunctions.CC_IsSingleHung(oWindow)
        bIsDoubleSlider = Me.CSSharedFunctions.CC_IsDoubleSlider(oWindow)
        bIsTripleSlider = Me.CSSharedFunctions.CC_IsTripleSlider(oWindow)
        bIsSashKit = Me.CSSharedFunctions.CC_IsSashKit(oWindow)
        bIsVinyl = Me.CSSharedFunctions.CC_IsVinyl(oWindow)
        bIsCompleteUnit = Me.CSSharedFunctions.CC_IsCompleteUnit(oWindow)
        bIsLooseSash = Me.CSSharedFunctions.CC_IsLooseSash(oWindow)
        bIsSashUpgradeAll = Me.CSSharedFunctions.CC_IsSUAll(oWindow)
        bIsSashUpgradeLeftandRight = Me.CSSharedFunctions.CC_IsSULeftandRight(oWindow)

        ' An unanswered Sash Plough question means no charge (0).
        If SashPlough = "" Then
            Return Nothing
        End If

        ' Vinyl units, and any species change other than keeping all pine, are not eligible.
        If bIsVinyl Or SashSpecies <> "Leave All Pine" Then SashPloughCard = "No"

        ' Only double hung, single hung, double and triple slider, and sash kit units can carry
        ' this charge.
        If Not bIsDoubleHung And Not bIsSingleHung And Not bIsDoubleSlider And Not bIsTripleSlider And Not bIsSashKit Then SashPloughCard = "No"

        ' Multi-sash units that take both ploughs, traditional double hung with high performance,
        ' and single hung with bottom plough only are excluded.
        If (bIsDoubleHung Or bIsDoubleSlider Or bIsTripleSlider) And SashPlough = "Both Sash Plough" Then
            SashPloughCard = "No"
        ElseIf bIsDoubleHung And SpeciesForSash = "Traditional" And SashPerformance.Contains("High Performance") Then
            SashPloughCard = "No"
        ElseIf bIsSingleHung And SashPlough = "Bottom Sash Plough Only" Then
            SashPloughCard = "No"
        End If

        ' A client belonging to the grouping whose IntegrationID is "NSP" is never charged. The
        ' loop checks every grouping and needs only one match.
        If clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing Then
            For Each group As ClientGrouping In clientInfo.Groupings
                'NSP is Needs Sash Plough
                If group.IntegrationID = "NSP" Then
                    SashPloughCard = "No"
                End If
            Next
        End If

        If SashPloughCard = "Yes" Then
            ' VB's And binds tighter than Or, so this reads as a complete unit, or a loose sash
            ' with either sash upgrade. The price is keyed by the plough answer and the product
            ' type.
            If bIsCompleteUnit Or bIsLooseSash And (bIsSashUpgradeAll Or bIsSashUpgradeLeftandRight) Then
                Price = LookupPricingAttr("Hardware - DH-SL No Plough Add 2017", "0", SashPlough, ProductTypeID, PriceBook)
            ElseIf bIsLooseSash And (Not bIsSashUpgradeAll And Not bIsSashUpgradeLeftandRight) AndAlso SashPlough = "No Sash Plough" Then
                Price = LookupPricingAttr("Hardware - Loose Sash DH-SL No Plough Add 2017", "0", AddonNumber, "", PriceBook)
            End If
        End If

        ' Non-positive lookups are returned as Nothing, which is also 0.
        If Price > 0 Then
            Return Price
        Else
            Return Nothing
        End If

    End Function

#End Region

#Region "Hardware Template - Sash Wellworth"

    ''' <summary>
    ''' Charges a fixed add-on for square stops unless the model or transom configuration excludes
    ''' it.
    ''' </summary>
    Private Function SquareStopsPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim StopProfileSelection As String
        Dim UnitFrameTypeSelection As String
        Dim FrameTypeSelection As String
        Dim bIsVistaLuxe As Boolean
        Dim bIsSwingingDoorTransom As Boolean
        Dim bIsSlidingDoorTransom As Boolean
        Dim Price As Single = 0

        Dim oParent As Window

        oParent = oWindow
        Do While oParent.ParentWindow IsNot Nothing
            oParent = oParent.ParentWindow
        Loop

        'Returns -1 for Client Interface Price Books
        Dim PriceBook As Integer = GetPriceBookID(oWindow.LibraryObject)

        Dim AddonNumber As String = "Yes"

        StopProfileSelection = Me.CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Stop Profile", True, "")
        UnitFrameTypeSelection = Me.CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        FrameTypeSelection = Me.CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True, "")

        bIsVistaLuxe = Me.CSSharedFunctions.CC_IsVistaLuxe(oWindow)
        bIsSwingingDoorTransom = Me.CSSharedFunctions.CC_IsSwingingDoorTransom(oWindow)
        bIsSlidingDoorTransom = Me.CSSharedFunctions.CC_IsSlidingDoorTransom(oWindow)

        ' In VB, comparing a String to Nothing is also true for an empty string, so an unanswered
        ' Stop Profile costs nothing.
        If StopProfileSelection = Nothing Then
            Return Nothing
        Else
            ' Push Out models, VistaLuxe, and the three traditional or sterling match profiles are
            ' excluded. Door transoms built as a sash set to match their door's profile are
            ' excluded too.
            If StopProfileSelection = "Square" And Not UnitFrameTypeSelection.Contains("Push Out") And Not bIsVistaLuxe _
                And UnitFrameTypeSelection <> "Match Traditional Profile" And UnitFrameTypeSelection <> "Match Sterling Profile" _
                And UnitFrameTypeSelection <> "Match XL Sterling Profile" _
                And Not (bIsSwingingDoorTransom And (UnitFrameTypeSelection = "Match Inswing Door Profile" Or UnitFrameTypeSelection = "Match Outswing Door Profile") And FrameTypeSelection = "Sash Set") _
                And Not (bIsSlidingDoorTransom And UnitFrameTypeSelection = "Match Sliding Door Profile" And FrameTypeSelection = "Sash Set") Then
                ' Looks up the flat price from the "570" entry under the "Yes" key.
                Price = LookupPricingAttr(AddonNumber, "570", "-", "-", PriceBook)
            End If
        End If

        If Price > 0 Then
            Return Price
        Else
            Return Nothing
        End If

    End Function

#End Region

#Region "Hardware Template - Sash Site Finished"

    ''' <summary>
    ''' Prices the saddle as a per-foot finish charge plus an optional stain charge. It then scales
    ''' the sum by a factor read from attribute group 359 for the glass size and panel style.
    ''' </summary>
    Private Function SaddleFinishPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim SashMaterial As String
        Dim SaddleMaterial As String
        Dim IntExtSashFinish As String
        Dim IntExtSashFinish2 As String
        Dim GlassSize As String
        Dim PanelStyle As String
        Dim IsExteriorDoor As Boolean
        Dim IsNewKDoorPanels As Boolean
        Dim SeparationList As String()
        Dim Saddle_Height_In As Single
        Dim Saddle_Height_Fr As Single
        Dim Multiplier As Single
        Dim SaddleSpecifierSQLText As String
        Dim dtAttrSaddleSpecifier As DataTable
        Dim drAttrSaddleSpecifier As DataRow
        Dim AttrSaddleSpecifier As Single
        Dim AttrSaddleSpecifierItems As String
        Dim SpecifierArray As String()
        Dim Price As Single = 0
        Dim StainPrice As Single = 0
        Dim Discount As Single

        Dim oParent As Window
        oParent = oWindow
        Do While oParent.ParentWindow IsNot Nothing
            oParent = oParent.ParentWindow
        Loop

        'Returns -1 for Client Interface Price Books
        Dim PriceBook As Integer = GetPriceBookID(oWindow.LibraryObject)

        Dim AddonNumber As String = "Yes"

        SashMaterial = Me.CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")
        SaddleMaterial = Me.CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Saddle Material", True, "")
        IntExtSashFinish = Me.CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sash Finish", True, "")
        IntExtSashFinish2 = Me.CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Sash Finish", True, "")
        GlassSize = Me.CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Size", False, "")
        PanelStyle = Me.CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", False, "")
        IsExteriorDoor = Me.CSSharedFunctions.CC_IsExteriorDoor(oWindow)
        IsNewKDoorPanels = Me.CSSharedFunctions.CC_IsNewKDoorPanels(oWindow)

        ' No saddle, or an unanswered Saddle Material, means no charge.
        If SaddleMaterial = "None" Or SaddleMaterial = Nothing Then
            Return Nothing

        Else

            'Initialize our math variables
            Saddle_Height_Fr = 0
            Saddle_Height_In = 0
            Multiplier = 0

            ' Expects a glass size of the form "<first> x <second>" and splits it at most once.
            ' Without a second part, no dimensions can be read and the price is 0.
            SeparationList = Split(GlassSize, " x ", 2)
            If UBound(SeparationList) < 1 Then
                Return Nothing
            End If

            ' Strips known glass-name prefixes from the first part so only the dimension text is
            ' left for Frac2Num.
            If SeparationList(0).Contains("Milenix Glass ") Then
                SeparationList(0) = Replace(SeparationList(0), "Milenix Glass ", "")
            End If
            If SeparationList(0).Contains("Capella ") Then
                SeparationList(0) = Replace(SeparationList(0), "Capella ", "")
            End If
            If SeparationList(0).Contains("Catalina ") Then
                SeparationList(0) = Replace(SeparationList(0), "Catalina ", "")
            End If
            If SeparationList(0).Contains("Martiel ") Then
                SeparationList(0) = Replace(SeparationList(0), "Martiel ", "")
            End If
            If SeparationList(0).Contains("Heartland ") Then
                SeparationList(0) = Replace(SeparationList(0), "Heartland ", "")
            End If
            If SeparationList(0).Contains("Monterey ") Then
                SeparationList(0) = Replace(SeparationList(0), "Monterey ", "")
            End If
            If SeparationList(0).Contains("Solitude ") Then
                SeparationList(0) = Replace(SeparationList(0), "Solitude ", "")
            End If
            If SeparationList(0).Contains("Harrison ") Then
                SeparationList(0) = Replace(SeparationList(0), "Harrison ", "")
            End If
            If SeparationList(0).Contains("Regency ") Then
                SeparationList(0) = Replace(SeparationList(0), "Regency ", "")
            End If
            If SeparationList(0).Contains("Oxford ") Then
                SeparationList(0) = Replace(SeparationList(0), "Oxford ", "")
            End If
            If SeparationList(0).Contains("Clear Glass White Blinds ") Then
                SeparationList(0) = Replace(SeparationList(0), "Clear Glass White Blinds ", "")
            End If
            If SeparationList(0).Contains("Clear Glass Tan Blinds ") Then
                SeparationList(0) = Replace(SeparationList(0), "Clear Glass Tan Blinds ", "")
            End If
            If SeparationList(0).Contains("Low-E Glass White Blinds ") Then
                SeparationList(0) = Replace(SeparationList(0), "Low-E Glass White Blinds ", "")
            End If
            If SeparationList(0).Contains("Low-E Glass Tan Blinds ") Then
                SeparationList(0) = Replace(SeparationList(0), "Low-E Glass Tan Blinds ", "")
            End If
            If SeparationList(0).Contains("Custom Decorative Glass ") Then
                SeparationList(0) = Replace(SeparationList(0), "Custom Decorative Glass ", "")
            End If

            ' If the parts convert to 22 and 36, the multiplier below is (22 + 36) * 2 / 12, about
            ' 9.67 feet.
            Saddle_Height_Fr = Frac2Num(SeparationList(0))
            Saddle_Height_In = Frac2Num(SeparationList(1))
            'We have 2 rows of sash lineal feet (single jamb equivalent * 2)
            Multiplier = ((Saddle_Height_Fr + Saddle_Height_In) * 2) / 12

            dtAttrSaddleSpecifier = Nothing
            drAttrSaddleSpecifier = Nothing
            dtAttrSaddleSpecifier = Nothing
            AttrSaddleSpecifier = 0

            ' Quotes are doubled in both user answers so they stay literal inside the SQL string.
            ' The panel style must start the AttrValue, followed by "::".
            SaddleSpecifierSQLText = "SELECT Attr3 FROM Attributes WHERE "
            SaddleSpecifierSQLText = SaddleSpecifierSQLText & "Attr3 like '%" & Replace(GlassSize, "'", "''") & "%'"
            SaddleSpecifierSQLText = SaddleSpecifierSQLText & " AND AttrValue like '" & Replace(PanelStyle, "'", "''") & "::%'"
            SaddleSpecifierSQLText = SaddleSpecifierSQLText & " AND GroupID = 359"

            FillAttributeDataset(SaddleSpecifierSQLText, dtAttrSaddleSpecifier)
            ' Takes the first row whose Attr3 splits on "::" into more than three parts, and uses
            ' its third part as the factor. If no row qualifies, the factor stays 0 and the final
            ' price becomes 0.
            For Each drAttrSaddleSpecifier In dtAttrSaddleSpecifier.Rows
                AttrSaddleSpecifierItems = drAttrSaddleSpecifier.Item("Attr3").ToString
                SpecifierArray = Split(AttrSaddleSpecifierItems, "::")

                ' # of Attributes Determines if there should be a save passed for UBound arrays
                If UBound(SpecifierArray) > 2 Then
                    AttrSaddleSpecifier = SpecifierArray(2)
                    Exit For
                End If
            Next

            ' K-Kron2 or KP2 Primed on either side, or Colored Prefinish on the interior, adds the
            ' "571" per-foot rate times the multiplier, rounded half up on 0.05.
            If IntExtSashFinish = "K-Kron2" Or IntExtSashFinish2 = "K-Kron2" Or IntExtSashFinish2 = "Colored Prefinish" Or IntExtSashFinish = "KP2 Primed" Or IntExtSashFinish2 = "KP2 Primed" Then
                Price = Multiplier * LookupPricingAttr(AddonNumber, "571", "-", "-", PriceBook)
                Price = Round(Price, 0.05, RoundDirection.HalfUp)
            End If

            ' Only plastic saddles pick up a stain charge, and only when either side is stained.
            ' The discount comes from the top-level window's lookup.
            If SaddleMaterial = "Plastic" And (IntExtSashFinish = "Stained" Or IntExtSashFinish2 = "Stained") Then
                Discount = oParent.LookupPricingAttr("Discount", "635", "-", "-", PriceBook)
                StainPrice = LookupPricingAttr("Saddle Stain", "637", "-", "-", PriceBook)
                'This division listed below offsets the natural multiplier applied in pricing
                StainPrice = Round(StainPrice / Discount, 0.05, RoundDirection.HalfUp)
            End If

            ' Both charges are scaled together by the group 359 factor.
            Price = (Price + StainPrice) * AttrSaddleSpecifier

            If Price > 0 Then
                Return Price
            End If

        End If

        ' Reached when the scaled total is not positive.
        Return Nothing

    End Function

#End Region

#Region "Dentil Shelf and Vinyl Extension"

    ''' <summary>
    ''' Prices a dentil shelf mounted on the exterior, with a fir variant and an extra stain charge.
    ''' The sum is divided by the top-level window's discount and rounded.
    ''' </summary>
    Private Function DentilShelfPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim Price As Single = 0
        Dim DentilPrice As Single = 0
        Dim StainPrice As Single = 0
        Dim Discount As Single
        Dim PanelGrain As String
        Dim ExtraAddches As String
        Dim IntExtSashFinish As String

        Dim oParent As Window
        oParent = oWindow
        Do While oParent.ParentWindow IsNot Nothing
            oParent = oParent.ParentWindow
        Loop

        'Returns -1 for Client Interface Price Books
        Dim PriceBook As Integer = GetPriceBookID(oWindow.LibraryObject)
        PanelGrain = Me.CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Grain", True, "")
        ExtraAddches = Me.CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Dentil Shelf", True, "")
        IntExtSashFinish = Me.CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sash Finish", True, "")

        ' The discount is fetched even when no shelf is chosen, because the division below always
        ' runs.
        Discount = oParent.LookupPricingAttr("Discount", "635", "-", "-", PriceBook)

        ' Any other Dentil Shelf answer leaves both charges at 0, so the result is 0.
        If ExtraAddches = "Dentil Shelf on Exterior" Then
            DentilPrice = LookupPricingAttr("Dentil Shelf", "637", "-", "-", PriceBook)
            ' For fir panel grain, the fir rate replaces the standard rate looked up just above.
            If PanelGrain = "Fir" Then
                DentilPrice = LookupPricingAttr("Dentil Shelf Fir", "637", "-", "-", PriceBook)
            End If

            ' The stain charge depends only on the exterior sash finish.
            If IntExtSashFinish = "Stained" Then
                StainPrice = LookupPricingAttr("Dentil Shelf Stain", "637", "-", "-", PriceBook)
            End If
        End If

        ' For example, charges totaling 50 with a discount of 0.5 give 100, rounded half up on
        ' 0.05.
        Price = Round((DentilPrice + StainPrice) / Discount, 0.05, RoundDirection.HalfUp)
        Return Price

    End Function
#End Region

#Region "No Wood Treatment List"

    ''' <summary>
    ''' Delegates to the shared add-on price routine, using this section key and question name.
    ''' </summary>
    Private Function NoWoodTreatmentListPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim sKey As String = "Species-Finish-Color"
        Dim sQuestion As String = "No Wood Treatment List Price"
        Return CSSharedFunctions.ReturnWindowAddonPrice(oWindow, sKey, sQuestion, False)
    End Function

#End Region

#Region "Hardware Backset"

    ''' <summary>
    ''' Only the "60 mm" backset carries a charge. Every other answer returns 0.
    ''' </summary>
    Private Function HardwareBacksetPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim fPrice As Single = 0
        Dim iPricebookID = GetPriceBookID(oWindow.LibraryObject)
        Dim sAnswer As String = Me.CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Backset", True, "")
        ' The answer text itself is the attribute key for the "25" lookup.
        If sAnswer = "60 mm" Then
            fPrice = LookupPricingAttr(sAnswer, "25", "-", "-", iPricebookID)
        End If
        Return fPrice
    End Function

#End Region

End Class
