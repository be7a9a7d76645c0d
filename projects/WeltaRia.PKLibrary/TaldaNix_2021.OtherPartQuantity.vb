' Works out quantities and prices for standalone and complementary parts from the answers held in
' a configurator window's question groups. StandAloneComplementaryPartsPrice checks up to ten
' "Complementary Parts" item slots and prices each selected one. A slot's price comes either from
' the window add-on price times its quantity, or, when component pricing from cost is on, from a
' CustomValue call named for that slot. Only the slot that strReturn names is returned.
' StandAloneComplementaryPartsPriceByCost prices one slot from item master data: either resell
' price times quantity, or material plus overhead cost scaled by a pricing-dimension lookup, then
' rounded. OtherPartQuantity and CustomPaintColorAddon are small helpers that each read a single
' question or add-on value from the window.
Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary

#Region "Standalone / Complementary Parts Pricing"

'This function determines the quantity of a component part
Private Function OtherPartQuantity(ByVal oCommon As VSACommon, ByVal oWindow As Window)
    ' Returns the quantity to use for a component part, as Object since no return type is
    ' declared. It is 1 unless the window is priced by part number or is a special order item, in
    ' which case it is the "Part" group's "Quantity" answer.
    Dim bIsByPartNumber As Boolean
    Dim bIsSpecialOrderItem As Boolean

    'declare variables
    Dim oParentWin As Window
    Dim SpecialQty As Single
    ' Default quantity, kept when neither flag below is set.
    SpecialQty = 1

    'iterate up the window tree until we are at the top
    oParentWin = oWindow
    ' Follows ParentWindow links until it reaches a window with no parent, so oParentWin ends on
    ' the top-level window of oWindow's tree.
    Do While Not (oParentWin.ParentWindow Is Nothing)
        oParentWin = oParentWin.ParentWindow
    Loop

    bIsByPartNumber = CC_IsByPartNumber(oWindow)
    bIsSpecialOrderItem = CC_IsSpecialOrderItem(oWindow)

    ' Either flag alone is enough to use the entered quantity. For example, a special order item
    ' with Quantity 4 returns 4, and a window with neither flag returns 1 whatever is entered.
    If bIsByPartNumber = True Or bIsSpecialOrderItem = True Then
        ' CurrentFloatValue is passed through unchanged, so fractional or zero quantities come
        ' back as entered.
        SpecialQty = oWindow.QuestionGroups.Item("Part").Questions.Item("Quantity").CurrentFloatValue
    End If

    OtherPartQuantity = SpecialQty
End Function

'/////////////////////////////////////////////////////////////////////////////////
'custom advanced price sub to determine paintcolor upcharge
Private Function CustomPaintColorAddon(ByVal oCommon As VSACommon, _
                                ByVal oWindow As Window) _
                                As Single

    ' Returns the add-on price of the "Custom Color List Add-on" question in the "Component Parts"
    ' group as a Single.
    Dim fltPrice As Single
    Dim strQuestionGroup As String
    Dim strQuestion As String

    strQuestionGroup = "Component Parts"
    strQuestion = "Custom Color List Add-on"

    fltPrice = ReturnWindowAddonPrice(oWindow, strQuestionGroup, strQuestion, False)

    ' A zero price leaves the function value unassigned, so the Single default of 0 comes back,
    ' which is the same result as returning fltPrice.
    If fltPrice = 0 Then

    Else
        CustomPaintColorAddon = fltPrice
    End If

End Function
'/////////////////////////////////////////////////////////////////////////////////

'/////////////////////////////////////////////////////////////////////////////////
'custom advanced price functions to return the price for the stand alone complementary parts
'enter any line number 1 through 10

'stand alone complementary parts
Private Function StandAloneComplementaryPartsPrice(ByVal oCommon As VSACommon, _
                                ByVal oWindow As Window, ByVal strReturn As String) _
                                As Single
    ' Evaluates all ten complementary slots on every call and then returns only the one named by
    ' strReturn. Every selected slot's add-on or CustomValue lookup therefore runs even when a
    ' single slot's price is wanted.
    Dim bStandAloneConfiguredHardwareParts As Boolean
    Dim bComplementaryItems1Selected As Boolean
    Dim bComplementaryItems2Selected As Boolean
    Dim bComplementaryItems3Selected As Boolean
    Dim bComplementaryItems4Selected As Boolean
    Dim bComplementaryItems5Selected As Boolean
    Dim bComplementaryItems6Selected As Boolean
    Dim bComplementaryItems7Selected As Boolean
    Dim bComplementaryItems8Selected As Boolean
    Dim bComplementaryItems9Selected As Boolean
    Dim bComplementaryItems10Selected As Boolean

    Dim fltPartQty1 As Single
    Dim fltPartQty2 As Single
    Dim fltPartQty3 As Single
    Dim fltPartQty4 As Single
    Dim fltPartQty5 As Single
    Dim fltPartQty6 As Single
    Dim fltPartQty7 As Single
    Dim fltPartQty8 As Single
    Dim fltPartQty9 As Single
    Dim fltPartQty10 As Single

    Dim fltPartQtytoQty As Single
    Dim bUseComponentPricingFromCost As Boolean
    Dim bUseComponentPricingFromCostTest As Boolean
    Dim iPriceBookID As Integer = GetPriceBookID(oWindow.LibraryObject)
    Dim strType As String = "Yes"

    Dim oPartsPrice1 As Single
    Dim oPartsPrice2 As Single
    Dim oPartsPrice3 As Single
    Dim oPartsPrice4 As Single
    Dim oPartsPrice5 As Single
    Dim oPartsPrice6 As Single
    Dim oPartsPrice7 As Single
    Dim oPartsPrice8 As Single
    Dim oPartsPrice9 As Single
    Dim oPartsPrice10 As Single

    Dim oPartsPrice1QTY As Single
    Dim oPartsPrice2QTY As Single
    Dim oPartsPrice3QTY As Single
    Dim oPartsPrice4QTY As Single
    Dim oPartsPrice5QTY As Single
    Dim oPartsPrice6QTY As Single
    Dim oPartsPrice7QTY As Single
    Dim oPartsPrice8QTY As Single
    Dim oPartsPrice9QTY As Single
    Dim oPartsPrice10QTY As Single

    ' Each slot price starts at 0, so a slot that is not selected returns 0.
    oPartsPrice1 = 0
    oPartsPrice2 = 0
    oPartsPrice3 = 0
    oPartsPrice4 = 0
    oPartsPrice5 = 0
    oPartsPrice6 = 0
    oPartsPrice7 = 0
    oPartsPrice8 = 0
    oPartsPrice9 = 0
    oPartsPrice10 = 0

    ' The per-slot quantity-extended prices also start at 0, so a quantity below 1 leaves the slot
    ' priced at 0 (see the quantity step in each slot).
    oPartsPrice1QTY = 0
    oPartsPrice2QTY = 0
    oPartsPrice3QTY = 0
    oPartsPrice4QTY = 0
    oPartsPrice5QTY = 0
    oPartsPrice6QTY = 0
    oPartsPrice7QTY = 0
    oPartsPrice8QTY = 0
    oPartsPrice9QTY = 0
    oPartsPrice10QTY = 0

    'check which complementary items are selected
    bComplementaryItems1Selected = CC_ComplementaryItems1Selected(oWindow)
    ' The selection flags for all ten slots are read up front, and each slot block below runs only
    ' when its own flag is True.
    bComplementaryItems2Selected = CC_ComplementaryItems2Selected(oWindow)
    bComplementaryItems3Selected = CC_ComplementaryItems3Selected(oWindow)
    bComplementaryItems4Selected = CC_ComplementaryItems4Selected(oWindow)
    bComplementaryItems5Selected = CC_ComplementaryItems5Selected(oWindow)
    bComplementaryItems6Selected = CC_ComplementaryItems6Selected(oWindow)
    bComplementaryItems7Selected = CC_ComplementaryItems7Selected(oWindow)
    bComplementaryItems8Selected = CC_ComplementaryItems8Selected(oWindow)
    bComplementaryItems9Selected = CC_ComplementaryItems9Selected(oWindow)
    bComplementaryItems10Selected = CC_ComplementaryItems10Selected(oWindow)

    'declare quantity variables and set values to zero
    fltPartQty1 = 0
    fltPartQty2 = 0
    fltPartQty3 = 0
    fltPartQty4 = 0
    fltPartQty5 = 0
    fltPartQty6 = 0
    fltPartQty7 = 0
    fltPartQty8 = 0
    fltPartQty9 = 0
    fltPartQty10 = 0
    fltPartQtytoQty = 1

    'Check for the stand alone configured hardware parts
    bStandAloneConfiguredHardwareParts = CC_IsStandAloneConfiguredHardwareParts(oWindow)

    'Check use component pricing from cost
    bUseComponentPricingFromCost = CC_UseComponentPricingFromCost(oWindow)
    ' With this flag False, the quantity step in every slot runs only when cost pricing is off,
    ' and slot 2 always takes its CustomValue branch.
    bUseComponentPricingFromCostTest = False

    ' Slot 1 sets the pattern that slots 2 to 10 repeat with their own question names: fetch a
    ' unit price, then, in non-cost mode, multiply it by the slot's quantity.
    If bComplementaryItems1Selected = True Then

        Dim strSection As String
        Dim strQuestion As String
        Dim fltValue As Single
        strSection = "Complementary Parts"
        strQuestion = "Item #1 Price"
        fltValue = 0

        ' In non-cost mode the unit price is the window add-on price of "Item #n Price"; in cost
        ' mode it is whatever CustomValue returns for the slot's named function.
        If bUseComponentPricingFromCost = False Then
            fltValue = ReturnWindowAddonPrice(oWindow, strSection, strQuestion, False)
        ElseIf bUseComponentPricingFromCost = True Then
            'custom function
            Dim fltReturnValue1 As Single
            ' In cost mode this value becomes the slot price as it is, with no quantity
            ' multiplication in this method.
            fltReturnValue1 = CustomValue("ReturnStandAloneComplementaryPartsPriceByCost1", oCommon, oWindow)
            fltValue = fltReturnValue1
            'custom function
        End If


        oPartsPrice1 = fltValue

        'stand alone configured pricing using quantity
        If (bUseComponentPricingFromCost = False) Or (bUseComponentPricingFromCostTest = True And bUseComponentPricingFromCost = True) Then
            'get quantity
            fltPartQty1 = oWindow.QuestionGroups.Item("Complementary Parts").Questions.Item("Item #1 Quantity").CurrentFloatValue
            ' Only quantities of 1 or more extend the price. For example, a unit price of 12.5
            ' with quantity 3 gives 37.5, while quantity 0.5 or 0 leaves the extended price at 0.
            If fltPartQty1 >= 1 Then
                oPartsPrice1QTY = (oPartsPrice1 * fltPartQty1)
            End If
            ' The extended value always replaces the unit price here, so a selected slot with
            ' quantity below 1 ends at 0 rather than at its unit price.
            oPartsPrice1 = oPartsPrice1QTY
        End If
    End If


    ' Slot 2 differs from the others only in its cost-mode branch, which also checks the test
    ' flag.
    If bComplementaryItems2Selected = True Then

        Dim strSection As String
        Dim strQuestion As String
        Dim fltValue As Single
        strSection = "Complementary Parts"
        strQuestion = "Item #2 Price"
        fltValue = 0

        If bUseComponentPricingFromCost = False Then
            fltValue = ReturnWindowAddonPrice(oWindow, strSection, strQuestion, False)
        ElseIf bUseComponentPricingFromCost = True Then

            'custom function
            Dim fltReturnValue2 As Single
            ' With the test flag True, slot 2 would get the fixed value 999999 instead of calling
            ' CustomValue; the flag is False in this method.
            If bUseComponentPricingFromCostTest = False Then
                fltReturnValue2 = CustomValue("ReturnStandAloneComplementaryPartsPriceByCost2", oCommon, oWindow)
                fltValue = fltReturnValue2
            Else
                fltValue = 999999
            End If
            'custom function
        End If


        oPartsPrice2 = fltValue

        'stand alone configured pricing using quantity
        If (bUseComponentPricingFromCost = False) Or (bUseComponentPricingFromCostTest = True And bUseComponentPricingFromCost = True) Then
            'get quantity
            fltPartQty2 = oWindow.QuestionGroups.Item("Complementary Parts").Questions.Item("Item #2 Quantity").CurrentFloatValue
            If fltPartQty2 >= 1 Then
                oPartsPrice2QTY = (oPartsPrice2 * fltPartQty2)
            End If
            oPartsPrice2 = oPartsPrice2QTY
        End If
    End If

    ' Slots 3 to 10 repeat slot 1 exactly, differing only in the "Item #n" question names and the
    ' CustomValue function number.
    If bComplementaryItems3Selected = True Then

        Dim strSection As String
        Dim strQuestion As String
        Dim fltValue As Single
        strSection = "Complementary Parts"
        strQuestion = "Item #3 Price"
        fltValue = 0

        If bUseComponentPricingFromCost = False Then
            fltValue = ReturnWindowAddonPrice(oWindow, strSection, strQuestion, False)
        ElseIf bUseComponentPricingFromCost = True Then
            'custom function
            Dim fltReturnValue3 As Single
            fltReturnValue3 = CustomValue("ReturnStandAloneComplementaryPartsPriceByCost3", oCommon, oWindow)
            fltValue = fltReturnValue3
            'custom function
        End If


        oPartsPrice3 = fltValue

        'stand alone configured pricing using quantity
        If (bUseComponentPricingFromCost = False) Or (bUseComponentPricingFromCostTest = True And bUseComponentPricingFromCost = True) Then
            'get quantity
            fltPartQty3 = oWindow.QuestionGroups.Item("Complementary Parts").Questions.Item("Item #3 Quantity").CurrentFloatValue
            If fltPartQty3 >= 1 Then
                oPartsPrice3QTY = (oPartsPrice3 * fltPartQty3)
            End If
            oPartsPrice3 = oPartsPrice3QTY
        End If
    End If


    If bComplementaryItems4Selected = True Then

        Dim strSection As String
        Dim strQuestion As String
        Dim fltValue As Single
        strSection = "Complementary Parts"
        strQuestion = "Item #4 Price"
        fltValue = 0

        If bUseComponentPricingFromCost = False Then
            fltValue = ReturnWindowAddonPrice(oWindow, strSection, strQuestion, False)
        ElseIf bUseComponentPricingFromCost = True Then
            'custom function
            Dim fltReturnValue4 As Single
            fltReturnValue4 = CustomValue("ReturnStandAloneComplementaryPartsPriceByCost4", oCommon, oWindow)
            fltValue = fltReturnValue4
            'custom function
        End If


        oPartsPrice4 = fltValue

        'stand alone configured pricing using quantity
        If (bUseComponentPricingFromCost = False) Or (bUseComponentPricingFromCostTest = True And bUseComponentPricingFromCost = True) Then
            'get quantity
            fltPartQty4 = oWindow.QuestionGroups.Item("Complementary Parts").Questions.Item("Item #4 Quantity").CurrentFloatValue
            If fltPartQty4 >= 1 Then
                oPartsPrice4QTY = (oPartsPrice4 * fltPartQty4)
            End If
            oPartsPrice4 = oPartsPrice4QTY
        End If
    End If


    If bComplementaryItems5Selected = True Then

        Dim strSection As String
        Dim strQuestion As String
        Dim fltValue As Single
        strSection = "Complementary Parts"
        strQuestion = "Item #5 Price"
        fltValue = 0

        If bUseComponentPricingFromCost = False Then
            fltValue = ReturnWindowAddonPrice(oWindow, strSection, strQuestion, False)
        ElseIf bUseComponentPricingFromCost = True Then
            'custom function
            Dim fltReturnValue5 As Single
            fltReturnValue5 = CustomValue("ReturnStandAloneComplementaryPartsPriceByCost5", oCommon, oWindow)
            fltValue = fltReturnValue5
            'custom function
        End If


        oPartsPrice5 = fltValue

        'stand alone configured pricing using quantity
        If (bUseComponentPricingFromCost = False) Or (bUseComponentPricingFromCostTest = True And bUseComponentPricingFromCost = True) Then
            'get quantity
            fltPartQty5 = oWindow.QuestionGroups.Item("Complementary Parts").Questions.Item("Item #5 Quantity").CurrentFloatValue
            If fltPartQty5 >= 1 Then
                oPartsPrice5QTY = (oPartsPrice5 * fltPartQty5)
            End If
            oPartsPrice5 = oPartsPrice5QTY
        End If
    End If


    If bComplementaryItems6Selected = True Then

        Dim strSection As String
        Dim strQuestion As String
        Dim fltValue As Single
        strSection = "Complementary Parts"
        strQuestion = "Item #6 Price"
        fltValue = 0

        If bUseComponentPricingFromCost = False Then
            fltValue = ReturnWindowAddonPrice(oWindow, strSection, strQuestion, False)
        ElseIf bUseComponentPricingFromCost = True Then
            'custom function
            Dim fltReturnValue6 As Single
            fltReturnValue6 = CustomValue("ReturnStandAloneComplementaryPartsPriceByCost6", oCommon, oWindow)
            fltValue = fltReturnValue6
            'custom function
        End If


        oPartsPrice6 = fltValue

        'stand alone configured pricing using quantity
        If (bUseComponentPricingFromCost = False) Or (bUseComponentPricingFromCostTest = True And bUseComponentPricingFromCost = True) Then
            'get quantity
            fltPartQty6 = oWindow.QuestionGroups.Item("Complementary Parts").Questions.Item("Item #6 Quantity").CurrentFloatValue
            If fltPartQty6 >= 1 Then
                oPartsPrice6QTY = (oPartsPrice6 * fltPartQty6)
            End If
            oPartsPrice6 = oPartsPrice6QTY
        End If
    End If


    If bComplementaryItems7Selected = True Then

        Dim strSection As String
        Dim strQuestion As String
        Dim fltValue As Single
        strSection = "Complementary Parts"
        strQuestion = "Item #7 Price"
        fltValue = 0

        If bUseComponentPricingFromCost = False Then
            fltValue = ReturnWindowAddonPrice(oWindow, strSection, strQuestion, False)
        ElseIf bUseComponentPricingFromCost = True Then
            'custom function
            Dim fltReturnValue7 As Single
            fltReturnValue7 = CustomValue("ReturnStandAloneComplementaryPartsPriceByCost7", oCommon, oWindow)
            fltValue = fltReturnValue7
            'custom function
        End If


        oPartsPrice7 = fltValue

        'stand alone configured pricing using quantity
        If (bUseComponentPricingFromCost = False) Or (bUseComponentPricingFromCostTest = True And bUseComponentPricingFromCost = True) Then
            'get quantity
            fltPartQty7 = oWindow.QuestionGroups.Item("Complementary Parts").Questions.Item("Item #7 Quantity").CurrentFloatValue
            If fltPartQty7 >= 1 Then
                oPartsPrice7QTY = (oPartsPrice7 * fltPartQty7)
            End If
            oPartsPrice7 = oPartsPrice7QTY
        End If
    End If

    If bComplementaryItems8Selected = True Then

        Dim strSection As String
        Dim strQuestion As String
        Dim fltValue As Single
        strSection = "Complementary Parts"
        strQuestion = "Item #8 Price"
        fltValue = 0

        If bUseComponentPricingFromCost = False Then
            fltValue = ReturnWindowAddonPrice(oWindow, strSection, strQuestion, False)
        ElseIf bUseComponentPricingFromCost = True Then
            'custom function
            Dim fltReturnValue8 As Single
            fltReturnValue8 = CustomValue("ReturnStandAloneComplementaryPartsPriceByCost8", oCommon, oWindow)
            fltValue = fltReturnValue8
            'custom function
        End If


        oPartsPrice8 = fltValue

        'stand alone configured pricing using quantity
        If (bUseComponentPricingFromCost = False) Or (bUseComponentPricingFromCostTest = True And bUseComponentPricingFromCost = True) Then
            'get quantity
            fltPartQty8 = oWindow.QuestionGroups.Item("Complementary Parts").Questions.Item("Item #8 Quantity").CurrentFloatValue
            If fltPartQty8 >= 1 Then
                oPartsPrice8QTY = (oPartsPrice8 * fltPartQty8)
            End If
            oPartsPrice8 = oPartsPrice8QTY
        End If
    End If

    If bComplementaryItems9Selected = True Then

        Dim strSection As String
        Dim strQuestion As String
        Dim fltValue As Single
        strSection = "Complementary Parts"
        strQuestion = "Item #9 Price"
        fltValue = 0

        If bUseComponentPricingFromCost = False Then
            fltValue = ReturnWindowAddonPrice(oWindow, strSection, strQuestion, False)
        ElseIf bUseComponentPricingFromCost = True Then
            'custom function
            Dim fltReturnValue9 As Single
            fltReturnValue9 = CustomValue("ReturnStandAloneComplementaryPartsPriceByCost9", oCommon, oWindow)
            fltValue = fltReturnValue9
            'custom function
        End If


        oPartsPrice9 = fltValue

        'stand alone configured pricing using quantity
        If (bUseComponentPricingFromCost = False) Or (bUseComponentPricingFromCostTest = True And bUseComponentPricingFromCost = True) Then
            'get quantity
            fltPartQty9 = oWindow.QuestionGroups.Item("Complementary Parts").Questions.Item("Item #9 Quantity").CurrentFloatValue
            If fltPartQty9 >= 1 Then
                oPartsPrice9QTY = (oPartsPrice9 * fltPartQty9)
            End If
            oPartsPrice9 = oPartsPrice9QTY
        End If
    End If

    ' The last slot. Slots beyond 10 have no block and cannot be priced by this method.
    If bComplementaryItems10Selected = True Then

        Dim strSection As String
        Dim strQuestion As String
        Dim fltValue As Single
        strSection = "Complementary Parts"
        strQuestion = "Item #10 Price"
        fltValue = 0

        If bUseComponentPricingFromCost = False Then
            fltValue = ReturnWindowAddonPrice(oWindow, strSection, strQuestion, False)
        ElseIf bUseComponentPricingFromCost = True Then
            'custom function
            Dim fltReturnValue10 As Single
            fltReturnValue10 = CustomValue("ReturnStandAloneComplementaryPartsPriceByCost10", oCommon, oWindow)
            fltValue = fltReturnValue10
            'custom function
        End If


        oPartsPrice10 = fltValue

        'stand alone configured pricing using quantity
        If (bUseComponentPricingFromCost = False) Or (bUseComponentPricingFromCostTest = True And bUseComponentPricingFromCost = True) Then
            'get quantity
            fltPartQty10 = oWindow.QuestionGroups.Item("Complementary Parts").Questions.Item("Item #10 Quantity").CurrentFloatValue
            If fltPartQty10 >= 1 Then
                oPartsPrice10QTY = (oPartsPrice10 * fltPartQty10)
            End If
            oPartsPrice10 = oPartsPrice10QTY
        End If
    End If

    'return results
    Select Case strReturn
        ' strReturn must match one of these ten strings exactly. Any other value, including a
        ' different case or spacing, leaves the result unassigned, so the Single default of 0 is
        ' returned.
        Case "Part1 Price"
            StandAloneComplementaryPartsPrice = oPartsPrice1
        Case "Part2 Price"
            StandAloneComplementaryPartsPrice = oPartsPrice2
        Case "Part3 Price"
            StandAloneComplementaryPartsPrice = oPartsPrice3
        Case "Part4 Price"
            StandAloneComplementaryPartsPrice = oPartsPrice4
        Case "Part5 Price"
            StandAloneComplementaryPartsPrice = oPartsPrice5
        Case "Part6 Price"
            StandAloneComplementaryPartsPrice = oPartsPrice6
        Case "Part7 Price"
            StandAloneComplementaryPartsPrice = oPartsPrice7
        Case "Part8 Price"
            StandAloneComplementaryPartsPrice = oPartsPrice8
        Case "Part9 Price"
            StandAloneComplementaryPartsPrice = oPartsPrice9
        Case "Part10 Price"
            StandAloneComplementaryPartsPrice = oPartsPrice10
    End Select
End Function

Private Function StandAloneComplementaryPartsPriceByCost(ByVal oCommon As VSACommon, _
                                ByVal oWindow As Window, ByVal strReturn As String) _
                                As Single

    ' Prices one complementary slot from cost data, with the slot chosen by strReturn. When cost
    ' pricing is off, nothing below changes fltPartPriceCost, so the result is 0 after rounding.
    Dim bComplementaryItems1Selected As Boolean

    Dim fltReturn As Single
    Dim fltPartQty As Single
    Dim fltPartQtytoQty As Single

    Dim strType As String = "Yes"
    ' The price book ID is used only in the pricing-dimension lookup at the end of the cost path.
    Dim iPriceBookID As Integer = GetPriceBookID(oWindow.LibraryObject)
    Dim bStandAloneConfiguredHardwareParts As Boolean
    Dim bUseComponentPricingFromCost As Boolean
    Dim bUseComponentPricingFromCostTest As Boolean
    Dim strQuestionGroup As String = "Complementary Parts"
    Dim strQuestionMaterial As String = ""
    Dim strQuestionQuantity As String = ""
    Dim strQuestionMaterialAnswer As String

    'declare variables and set values to zero
    fltReturn = 0
    fltPartQty = 0
    fltPartQtytoQty = 1

    'Check for the stand alone configured hardware parts
    bStandAloneConfiguredHardwareParts = CC_IsStandAloneConfiguredHardwareParts(oWindow)

    'Check use component pricing from cost
    bUseComponentPricingFromCost = CC_UseComponentPricingFromCost(oWindow)
    bUseComponentPricingFromCostTest = False

    ' strReturn picks the material and quantity questions. These names must match the
    ' configurator questions exactly.
    Select Case strReturn
        ' An unmatched strReturn leaves both question names empty, and the lookups that follow
        ' then ask the question group for an empty name.
        Case "Part1 Price"
            strQuestionMaterial = "Item #1"
            strQuestionQuantity = "Item #1 Quantity"
        Case "Part2 Price"
            strQuestionMaterial = "Item #2"
            strQuestionQuantity = "Item #2 Quantity"
        Case "Part3 Price"
            strQuestionMaterial = "Item #3"
            strQuestionQuantity = "Item #3 Quantity"
        Case "Part4 Price"
            strQuestionMaterial = "Item #4"
            strQuestionQuantity = "Item #4 Quantity"
        Case "Part5 Price"
            strQuestionMaterial = "Item #5"
            strQuestionQuantity = "Item #5 Quantity"
        Case "Part6 Price"
            strQuestionMaterial = "Item #6"
            strQuestionQuantity = "Item #6 Quantity"
        Case "Part7 Price"
            strQuestionMaterial = "Item #7"
            strQuestionQuantity = "Item #7 Quantity"
        Case "Part8 Price"
            strQuestionMaterial = "Item #8"
            strQuestionQuantity = "Item #8 Quantity"
        Case "Part9 Price"
            strQuestionMaterial = "Item #9"
            strQuestionQuantity = "Item #9 Quantity"
        Case "Part10 Price"
            strQuestionMaterial = "Item #10"
            strQuestionQuantity = "Item #10 Quantity"
    End Select

    Dim strPartPrice As String
    strPartPrice = 0
    ' The material answer is the item code used in every item master query below. The quantity
    ' read next is the slot's raw CurrentFloatValue.
    strQuestionMaterialAnswer = oWindow.QuestionGroups.Item(strQuestionGroup).Questions.Item(strQuestionMaterial).CurrentStringValue
    Dim fltPartQuantity As Single
    fltPartQuantity = oWindow.QuestionGroups.Item(strQuestionGroup).Questions.Item(strQuestionQuantity).CurrentFloatValue

    Dim fltPartPriceCost As Single
    fltPartPriceCost = 0

    Dim fltCost As Single
    Dim fltMaterialCost As Single
    Dim fltHrs As Single
    Dim fltOverheadMultipler As Single
    Dim fltOverheadCost As Single
    Dim fltTotalCost As Single
    Dim fltTotalCostPrice As Single
    Dim iReturnCode As WeltaRia.Data.PricingReturnCodes
    Dim strDepartment As String
    Dim strClass As String
    Dim strSql As String
    Dim strCodeDash As String
    Dim fltPrice As Single


    'price from cost
    If bUseComponentPricingFromCost = True Then

        'get material and overhead cost from attribute
        fltCost = 0
        fltMaterialCost = 0

        'declare variables and set values to zero
        'get material and overhead cost from attribute
        fltCost = 0
        fltMaterialCost = 0
        Dim fltOverheadCost1 As Single
        Dim fltOverheadCost2 As Single
        fltOverheadCost = 0
        fltOverheadCost1 = 0
        fltOverheadCost2 = 0


        'get resell price for materials
        If Not strQuestionMaterialAnswer = "" Then
            Dim fltResellPrice As Single
            Dim strResellPrice As String
            Dim oDSResellPrice As DataTable
            Dim strSqlResellPrice As String
            Dim fltReturnResellPrice As Single
            fltResellPrice = 0
            strSqlResellPrice = ""
            fltReturnResellPrice = 0

            strResellPrice = "-"
            strClass = "-"
            'Begin get resell price code for materials
            oDSResellPrice = Nothing
            strSqlResellPrice = ""
            ' Reads the ResellPrice column for the row whose Code equals the material answer.
            strSqlResellPrice = "SELECT [ResellPrice] FROM [Milenix_ItemMasters]"
            strSqlResellPrice = strSqlResellPrice & " WHERE [Code] = '" & EscapeForSQL(strQuestionMaterialAnswer) & "'"
            FillAttributeDataset(strSqlResellPrice, oDSResellPrice)
            ' A missing table, no matching row or a NULL ResellPrice each leave the resell price
            ' at 0.
            If Not (oDSResellPrice Is Nothing) Then
                If oDSResellPrice.Rows.Count > 0 Then
                    If Not IsDBNull(oDSResellPrice.Rows(0).Item("ResellPrice")) Then
                        fltResellPrice = CSng(oDSResellPrice.Rows(0).Item("ResellPrice"))
                    End If
                End If
            End If
            'End get resell price code for materials
            If Not (fltPartQuantity > 1) Then
                fltPartQuantity = 1
            End If

            ' Example: a resell price of 8 with quantity 3 gives 24, and that becomes the slot
            ' price unless the material-cost path below overwrites it.
            fltResellPrice = fltResellPrice * fltPartQuantity
            fltPartPriceCost = fltResellPrice
        End If


        ' These totals are reset before the material-cost path so that values from the resell step
        ' cannot carry into it.
        fltTotalCostPrice = 0
        fltMaterialCost = 0
        fltOverheadCost = 0
        fltHrs = 0
        fltTotalCost = 0
        fltTotalCostPrice = 0

        'get material and overhead cost from attribute
        If Not (strQuestionMaterial = "") Then
            ' When this path runs, its result replaces the resell-based price set above.
            If bComplementaryItems1Selected = False Then

                Dim oDSMaterialCost As DataTable

                'Begin get material cost code
                oDSMaterialCost = Nothing
                strSql = ""
                strSql = "SELECT [MaterialCost] FROM [Milenix_ItemMasters]"
                strSql = strSql & " WHERE [Code] = '" & EscapeForSQL(strQuestionMaterialAnswer) & "'"
                ' Reads the MaterialCost column for the same item code; no row or a NULL leaves
                ' material cost at 0.
                FillAttributeDataset(strSql, oDSMaterialCost)
                If Not (oDSMaterialCost Is Nothing) Then
                    If oDSMaterialCost.Rows.Count > 0 Then
                        If Not IsDBNull(oDSMaterialCost.Rows(0).Item("MaterialCost")) Then
                            fltMaterialCost = CSng(oDSMaterialCost.Rows(0).Item("MaterialCost"))
                        End If
                    End If
                End If
                'End get material cost code

                'Begin OverheadCost
                Dim oDSOverheadCost As DataTable

                oDSOverheadCost = Nothing
                strSql = ""
                strSql = "SELECT [OverheadCost] FROM [Milenix_ItemMasters]"
                strSql = strSql & " WHERE [Code] = '" & EscapeForSQL(strQuestionMaterialAnswer) & "'"
                ' Overhead cost is read as a separate query on the same item row, with the same 0
                ' default.
                FillAttributeDataset(strSql, oDSOverheadCost)
                If Not (oDSOverheadCost Is Nothing) Then
                    If oDSOverheadCost.Rows.Count > 0 Then
                        If Not IsDBNull(oDSOverheadCost.Rows(0).Item("OverheadCost")) Then
                            fltOverheadCost = CSng(oDSOverheadCost.Rows(0).Item("OverheadCost"))
                        End If
                    End If
                End If

                ' An item with no stored overhead, or a stored 0, gets overhead computed as
                ' material cost times the OverheadMultiplier attribute instead.
                If fltOverheadCost = 0 Then
                    strCodeDash = "OverheadMultiplier"
                    'get the big O class and department
                    strDepartment = "-"
                    strClass = "-"

                    ' The attribute is looked up with "-" for both department and class and
                    ' converted with CSng, so the lookup must return something convertible to a
                    ' number.
                    fltOverheadMultipler = CSng(PK_LookupAttribute(oWindow, "351", strCodeDash, strDepartment, strClass))

                    'determine overhead cost
                    fltOverheadCost = fltMaterialCost * fltOverheadMultipler
                End If

                ' Example: a material cost of 10 and a multiplier of 0.5 give an overhead of 5 and
                ' a total unit cost of 15.
                fltTotalCostPrice = fltMaterialCost + fltOverheadCost

                ' A unit cost of 999999 or more leaves the function through Exit Function, which
                ' returns the Single default 0 and skips the rounding below.
                If fltTotalCostPrice < 999999 Then
                    'Begin get price
                    fltTotalCost = fltTotalCostPrice * fltPartQuantity
                    'Looks for the costplus/costx2 etc code in the directisdimensions
                    strType = "Cost"
                    ' Passes the extended cost under the "Cost" type together with the price book
                    ' ID. The value that comes back is used as a multiplier rather than as a
                    ' price.
                    fltPrice = DataAccess.LookupPricingDim(strType, "84", 0, fltTotalCost, iReturnCode, iPriceBookID)
                    ' Example: a returned multiplier of 2 turns 45 into 90.
                    fltPartPriceCost = fltTotalCost * fltPrice
                Else
                    Exit Function
                End If
            End If
        End If
    End If

    ' Rounds the price through MathHelpers.Round with an increment of 0.05 and
    ' RoundDirection.Nearest. This applies on every path except the early exit above, including
    ' the resell-only path and the 0 result when cost pricing is off.
    fltPartPriceCost = SharedLibrary.MathHelpers.Round(fltPartPriceCost, 0.05, TormeVex.GeneralMath.RoundDirection.Nearest)

    Return fltPartPriceCost
End Function

#End Region

End Class
