' Overrides the step that builds price modifiers, letting the base class create them and then
' rewriting their values in place for several product rules. It first runs the lite-count
' validations, stores the first window's common frame groups in the common property bag under a
' key that includes the common ID, and calls the base GeneratePriceMods. The unit, sub-unit, mull,
' window-set and common price-mod lists are then passed through a fixed sequence of blocks:
' Vivante rollup, stock display resell price, mull kit, VistaLuxe AL, and internal-use zeroing.
' Each block decides from the first unit's containing unit, and a later block overwrites values an
' earlier one set. CreateConfigListPrice runs just before the internal-use block, and the stored
' frame groups are removed from the property bag at the end.
Imports WeltaRia
Imports WeltaRia.Interface
Imports WeltaRia.Interface.ApplicationModel
Imports WeltaRia.ClassLibrary
Imports WeltaRia.DataAccessInterface.DataAccess
Imports WeltaRia.CommonLibrary
Imports WeltaRia.WindowClassLibrary
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports System.Math

Partial Public Class Pricing
    Inherits GeneratedScript_Pricing


    ''' <summary>
    ''' Adjusts the default price computation for a window for special product lines,
    ''' stock display parts, mull kits and internal use orders
    ''' </summary>
    Protected Overrides Sub GeneratePriceMods()

        ValidateNoneNumberofLites()
        ValidateNumberOfLites()
        
        ' Stays Nothing when there are no windows, and then nothing is written to the property
        ' bag; the removal at the end of the method still checks the same key.
        Dim lFrameGroups As FrameGroupCollection
        If m_Common.Windows.Count > 0 Then
            ' Only the first window is used to derive the frame groups, even when several windows
            ' are present.
            lFrameGroups = CSSharedFunctions.GetCommonFrameGroups(m_Common.Windows(0))

            'Store the common frame groups on the property bag
            If Not m_Common.PropertyBag Is Nothing Then
                ' The key joins a fixed prefix with m_Common.ID, so each common object gets its
                ' own entry. Any entry already under that key is removed first, so a value left
                ' behind is replaced instead of sitting beside the new add.
                If m_Common.PropertyBag.ContainsKey("PK235.GeneratePriceMods.FrameGroups::" & m_Common.ID.ToString) Then
                    m_Common.PropertyBag.Remove("PK235.GeneratePriceMods.FrameGroups::" & m_Common.ID.ToString)
                End If
                AddToPropertyBag(m_Common.PropertyBag, "PK235.GeneratePriceMods.FrameGroups::" & m_Common.ID.ToString, lFrameGroups)
            End If
        End If

        ' The frame groups are in the property bag while the base call runs. Every block below
        ' reads and overwrites the price-mod values present after this call.
        MyBase.GeneratePriceMods()
        
        Dim fVivanteTotal As Single
        ' This guard and the one below recur before every block: with no unit price mods, or no
        ' containing unit on the first one, the block is skipped. The first unit alone decides the
        ' rule for all units, mulls and window sets.
        If (m_lUnitPriceMods.Count > 0) Then
            If m_lUnitPriceMods(0).ContainingUnit IsNot Nothing Then
                If CC_IsVivante(m_lUnitPriceMods(0).ContainingUnit) Then
                    'Vivante total
                    Dim blnIsInternal As Boolean = CC_IsInternal(m_lUnitPriceMods(0).ContainingUnit)
                    ' Running sum of every listed mod value across units, sub-units, mulls, window
                    ' sets and common. It is written to the "Vivante Total" common mod only after
                    ' all lists are walked.
                    fVivanteTotal = 0
                    'Add glass, hardware, wood, labor up and zero.  Calculated total in "Sell To" column
                    For i As Integer = 0 To m_lUnitPriceMods.Count - 1
                        'Unit
                        For Each unitPriceMod As NonCS_Pricing.ScriptPriceMod In m_lUnitPriceMods(i).lPriceMods
                            Select Case unitPriceMod.Name
                                ' Example for a non-internal order: unit Glass 100 and Labor 50,
                                ' plus common Hardware 25, are each added and then set to 0,
                                ' giving fVivanteTotal 175. For an internal order these three keep
                                ' 100, 50 and 25.
                                Case "Glass", "Hardware", "Wood", "Labor", "Finish Price", "Installation Clips", "Vertical Mull Charge", "Horizontal Mull Charge", "PDL", _
                                    "Vivante Extension Jamb", "Custom Species", _
                                    "Custom Exterior Color", "Custom Interior Color", "Extension Jamb Finish", _
                                    "Custom Exterior Sticking", "Custom Glazing Bead", "Custom Interior Stops", _
                                    "Custom Interior Mull Casing", "Custom Astragal", "Custom Panel Style", _
                                    "Unit Notes", "Mull Group Notes", "Custom Lock", "Item Price"
                                    If Not blnIsInternal Then
                                        fVivanteTotal += unitPriceMod.Value
                                        unitPriceMod.Value = 0
                                    End If
                                ' Names outside the list are zeroed whether the order is internal
                                ' or not. For internal orders, only the listed mods keep any
                                ' value.
                                Case Else
                                    unitPriceMod.Value = 0
                            End Select
                            'SubUnits
                            For Each key As SubUnitTypes In m_lUnitPriceMods(i).lSubUnits.Keys
                                For j As Integer = 0 To m_lUnitPriceMods(i).lSubUnits(key).Count - 1
                                    For Each unitPriceMod2 As NonCS_Pricing.ScriptPriceMod In m_lUnitPriceMods(i).lSubUnits(key).Item(j).lPriceMods
                                        Select Case unitPriceMod2.Name
                                            Case "Glass", "Hardware", "Wood", "Labor", "Finish Price", "Installation Clips", "Vertical Mull Charge", "Horizontal Mull Charge", "PDL", _
                                                 "Vivante Extension Jamb", "Custom Species", _
                                                 "Custom Exterior Color", "Custom Interior Color", "Extension Jamb Finish", _
                                                 "Custom Exterior Sticking", "Custom Glazing Bead", "Custom Interior Stops", _
                                                 "Custom Interior Mull Casing", "Custom Astragal", "Custom Panel Style", _
                                                 "Unit Notes", "Mull Group Notes", "Custom Lock", "Item Price"
                                                ' Same rule as the unit level: for non-internal
                                                ' orders, listed sub-unit values move into the total
                                                ' and are cleared.
                                                If Not blnIsInternal Then
                                                    fVivanteTotal += unitPriceMod2.Value
                                                    unitPriceMod2.Value = 0
                                                End If
                                            Case Else
                                                unitPriceMod2.Value = 0
                                        End Select
                                    Next
                                Next
                            Next
                        Next
                    Next
                    'Mulls
                    For i As Integer = 0 To m_lMullPriceMods.Count - 1
                        ' Mull-level mods follow the same move-or-keep rule as unit mods.
                        For Each mullPriceMod As NonCS_Pricing.ScriptPriceMod In m_lMullPriceMods(i).lPriceMods
                            Select Case mullPriceMod.Name
                                Case "Glass", "Hardware", "Wood", "Labor", "Finish Price", "Installation Clips", "Vertical Mull Charge", "Horizontal Mull Charge", "PDL", _
                                    "Vivante Extension Jamb", "Custom Species", _
                                    "Custom Exterior Color", "Custom Interior Color", "Extension Jamb Finish", _
                                    "Custom Exterior Sticking", "Custom Glazing Bead", "Custom Interior Stops", _
                                    "Custom Interior Mull Casing", "Custom Astragal", "Custom Panel Style", _
                                    "Unit Notes", "Mull Group Notes", "Custom Lock", "Item Price"
                                    If Not blnIsInternal Then
                                        fVivanteTotal += mullPriceMod.Value
                                        mullPriceMod.Value = 0
                                    End If
                                Case Else
                                    mullPriceMod.Value = 0
                            End Select
                        Next
                    Next
                    'Window sets
                    For i As Integer = 0 To m_lWindowsetPriceMods.Count - 1
                        ' Window-set mods follow the same move-or-keep rule as unit mods.
                        For Each windowSetPriceMod As NonCS_Pricing.ScriptPriceMod In m_lWindowsetPriceMods(i).lPriceMods
                            Select Case windowSetPriceMod.Name
                                Case "Glass", "Hardware", "Wood", "Labor", "Finish Price", "Installation Clips", "Vertical Mull Charge", "Horizontal Mull Charge", "PDL", _
                                     "Vivante Extension Jamb", "Custom Species", _
                                     "Custom Exterior Color", "Custom Interior Color", "Extension Jamb Finish", _
                                     "Custom Exterior Sticking", "Custom Glazing Bead", "Custom Interior Stops", _
                                     "Custom Interior Mull Casing", "Custom Astragal", "Custom Panel Style", _
                                     "Unit Notes", "Mull Group Notes", "Custom Lock", "Item Price"
                                    If Not blnIsInternal Then
                                        fVivanteTotal += windowSetPriceMod.Value
                                        windowSetPriceMod.Value = 0
                                    End If
                                Case Else
                                    windowSetPriceMod.Value = 0
                            End Select
                        Next
                    Next

                    'Common, this goes last...
                    For Each commonPriceMod As NonCS_Pricing.ScriptPriceMod In m_CommonPriceMods.lPriceMods
                        ' "Vivante Total" is not in the list, so this pass zeroes it along with
                        ' the other unlisted common mods. That is why it is set in a separate
                        ' loop, after the total is complete.
                        Select Case commonPriceMod.Name

                            Case "Glass", "Hardware", "Wood", "Labor", "Finish Price", "Installation Clips", "Vertical Mull Charge", "Horizontal Mull Charge", "PDL", _
                                "Vivante Extension Jamb", "Custom Species", _
                                "Custom Exterior Color", "Custom Interior Color", "Extension Jamb Finish", _
                                "Custom Exterior Sticking", "Custom Glazing Bead", "Custom Interior Stops", _
                                "Custom Interior Mull Casing", "Custom Astragal", "Custom Panel Style", _
                                "Unit Notes", "Mull Group Notes", "Custom Lock", "Item Price"
                                If Not blnIsInternal Then
                                    fVivanteTotal += commonPriceMod.Value
                                    commonPriceMod.Value = 0
                                End If
                            Case Else
                                commonPriceMod.Value = 0
                        End Select
                    Next

                    ' For internal orders the "Vivante Total" mod stays at the 0 set just above.
                    If Not blnIsInternal Then
                        For Each commonPriceMod As NonCS_Pricing.ScriptPriceMod In m_CommonPriceMods.lPriceMods
                            Select Case commonPriceMod.Name
                                Case "Vivante Total"
                                    commonPriceMod.Value = fVivanteTotal
                            End Select
                        Next
                    End If
                End If
            End If

        End If


        'Items in Aug 06 and later catalogs...
        'Corner and Bay Special Orders
        'special case for corner and bay windows...Use Stock Display Part Number back-end value to look up the resell price
        If (m_lUnitPriceMods.Count > 0) Then
            If m_lUnitPriceMods(0).ContainingUnit IsNot Nothing Then
                ' Or evaluates both checks. The block runs when either the corner-section check or
                ' the tabletop-display check is true for the first unit.
                If CC_IsCornerSection(m_lUnitPriceMods(0).ContainingUnit) Or _
                    CC_IsTabletopDisplayFromOption(m_lUnitPriceMods(0).ContainingUnit) Then
                    Dim strStockDisplayPartNumber As String = ""
                    ' The base price falls back to this value whenever no positive resell price is
                    ' found.
                    Dim fStockDisplayResellPrice As Single = 999998
                    Dim fTempStockDisplayResellPrice As Single
                    If m_lUnitPriceMods(0).ContainingUnit.ParentWrapping IsNot Nothing Then
                        If Not m_lUnitPriceMods(0).ContainingUnit.ParentWrapping.QuestionGroups("Casing-Jambs-Trim") Is Nothing Then
                            If Not m_lUnitPriceMods(0).ContainingUnit.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number") Is Nothing Then
                                If m_lUnitPriceMods(0).ContainingUnit.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").Visible Then

                                    ' The part number is taken only when the question exists on
                                    ' the parent wrapping, is visible and has a non-Nothing value.
                                    ' Otherwise it stays "" and the zeroing below is skipped.
                                    If m_lUnitPriceMods(0).ContainingUnit.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").CurrentStringValue IsNot Nothing Then
                                        strStockDisplayPartNumber = m_lUnitPriceMods(0).ContainingUnit.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").CurrentStringValue.ToString

                                        'get the resell price
                                        fTempStockDisplayResellPrice = CSng(PKPartsReturnResellPrice(m_lUnitPriceMods(0).ContainingUnit, strStockDisplayPartNumber))

                                        ' Example: a lookup returning 420 makes the base price
                                        ' 420. A lookup returning 0 or a negative value leaves the
                                        ' 999998 fallback in place.
                                        If fTempStockDisplayResellPrice > 0 Then
                                            fStockDisplayResellPrice = fTempStockDisplayResellPrice
                                        End If

                                    End If

                                End If
                            End If
                        End If
                    End If

                    'only do this code if ther is a stock display part number set
                    If strStockDisplayPartNumber <> "" And strStockDisplayPartNumber <> "None - Special Order" Then

                        'zero everything, set base price to resell price
                        For i As Integer = 0 To m_lUnitPriceMods.Count - 1
                            'Unit
                            For Each unitPriceMod As NonCS_Pricing.ScriptPriceMod In m_lUnitPriceMods(i).lPriceMods
                                ' Each unit's "Base Price" mod receives the same resell price, and
                                ' every other unit-level mod is cleared. This also wipes values
                                ' left by the Vivante rollup above.
                                If unitPriceMod.Name = "Base Price" Then
                                    unitPriceMod.Value = fStockDisplayResellPrice
                                Else
                                    unitPriceMod.Value = 0
                                End If
                                'SubUnits
                                For Each key As SubUnitTypes In m_lUnitPriceMods(i).lSubUnits.Keys
                                    ' As in the Vivante block, sub-units are walked once per
                                    ' unit-level mod. Clearing is repeatable, so the extra walks
                                    ' do not change the outcome.
                                    For j As Integer = 0 To m_lUnitPriceMods(i).lSubUnits(key).Count - 1
                                        For Each unitPriceMod2 As NonCS_Pricing.ScriptPriceMod In m_lUnitPriceMods(i).lSubUnits(key).Item(j).lPriceMods
                                            unitPriceMod2.Value = 0
                                        Next
                                    Next
                                Next
                            Next
                        Next

                        'Mulls
                        For i As Integer = 0 To m_lMullPriceMods.Count - 1
                            For Each mullPriceMod As NonCS_Pricing.ScriptPriceMod In m_lMullPriceMods(i).lPriceMods
                                mullPriceMod.Value = 0
                            Next
                        Next
                        'Window Sets
                        For i As Integer = 0 To m_lWindowsetPriceMods.Count - 1
                            For Each winSetPriceMod As NonCS_Pricing.ScriptPriceMod In m_lWindowsetPriceMods(i).lPriceMods
                                winSetPriceMod.Value = 0
                            Next
                        Next

                        'Common
                        For Each commonPriceMod As NonCS_Pricing.ScriptPriceMod In m_CommonPriceMods.lPriceMods
                            ' Common mods, including any "Vivante Total" set earlier, are cleared,
                            ' so the per-unit base prices are the only remaining values.
                            commonPriceMod.Value = 0
                        Next
                    End If

                End If

            End If
        End If


        'Mull kit price adjustment
        If (m_lUnitPriceMods.Count > 0) Then
            If m_lUnitPriceMods(0).ContainingUnit IsNot Nothing Then
                ' The unit type is read from the parent window of the first unit, not from the
                ' unit itself.
                Dim pwMain As AWindow = GetParentWindow(m_lUnitPriceMods(0).ContainingUnit)
                Dim strUnitType As String = GetQuestionCurrentBackEndValue(pwMain, "Unit", "Unit Type", True, "")
                ' For field-service windows, the "Replacement Item" answer replaces the unit type,
                ' so a replacement mull kit is recognized here.
                If CC_IsFieldService(pwMain) Then
                    strUnitType = GetQuestionCurrentBackEndValue(pwMain, "Unit", "Replacement Item", True, "")
                End If
                ' This block clears unit, sub-unit, window-set and common mods; mull price mods
                ' are left as they are.
                If strUnitType = "Mull Kit" Then

                    'zero everything except the notes
                    For i As Integer = 0 To m_lUnitPriceMods.Count - 1
                        'Unit
                        For Each unitPriceMod As NonCS_Pricing.ScriptPriceMod In m_lUnitPriceMods(i).lPriceMods
                            ' Unit-level "Unit Notes" values survive so that note charges still
                            ' appear on a mull kit; sub-unit mods are cleared without exception.
                            If unitPriceMod.Name <> "Unit Notes" Then
                                unitPriceMod.Value = 0
                            End If

                            'SubUnits
                            For Each key As SubUnitTypes In m_lUnitPriceMods(i).lSubUnits.Keys
                                For j As Integer = 0 To m_lUnitPriceMods(i).lSubUnits(key).Count - 1
                                    For Each unitPriceMod2 As NonCS_Pricing.ScriptPriceMod In m_lUnitPriceMods(i).lSubUnits(key).Item(j).lPriceMods
                                        unitPriceMod2.Value = 0
                                    Next
                                Next
                            Next
                        Next
                    Next

                    'Window Sets
                    For i As Integer = 0 To m_lWindowsetPriceMods.Count - 1
                        For Each winSetPriceMod As NonCS_Pricing.ScriptPriceMod In m_lWindowsetPriceMods(i).lPriceMods
                            winSetPriceMod.Value = 0
                        Next
                    Next

                    'Common
                    For Each commonPriceMod As NonCS_Pricing.ScriptPriceMod In m_CommonPriceMods.lPriceMods
                        ' At the common level, only "Mull Group Notes" keeps its value.
                        If commonPriceMod.Name <> "Mull Group Notes" Then
                            commonPriceMod.Value = 0
                        End If
                    Next
                End If
            End If
        End If

        'vista luxe AL special change
        If (m_lUnitPriceMods.Count > 0) Then
            If m_lUnitPriceMods(0).ContainingUnit IsNot Nothing Then
                ' Every price-mod list is cleared, and the collection surcharge is then the only
                ' nonzero common value.
                If CC_IsVistaLuxeAL(m_lUnitPriceMods(0).ContainingUnit) Then

                    'zero everything except the collection surcharge
                    For i As Integer = 0 To m_lUnitPriceMods.Count - 1
                        'Unit
                        For Each unitPriceMod As NonCS_Pricing.ScriptPriceMod In m_lUnitPriceMods(i).lPriceMods
                            unitPriceMod.Value = 0

                            'SubUnits
                            For Each key As SubUnitTypes In m_lUnitPriceMods(i).lSubUnits.Keys
                                For j As Integer = 0 To m_lUnitPriceMods(i).lSubUnits(key).Count - 1
                                    For Each unitPriceMod2 As NonCS_Pricing.ScriptPriceMod In m_lUnitPriceMods(i).lSubUnits(key).Item(j).lPriceMods
                                        unitPriceMod2.Value = 0
                                    Next
                                Next
                            Next
                        Next
                    Next

                    'Mulls
                    For i As Integer = 0 To m_lMullPriceMods.Count - 1
                        For Each mullPriceMod As NonCS_Pricing.ScriptPriceMod In m_lMullPriceMods(i).lPriceMods
                            mullPriceMod.Value = 0
                        Next
                    Next

                    'Window Sets
                    For i As Integer = 0 To m_lWindowsetPriceMods.Count - 1
                        For Each winSetPriceMod As NonCS_Pricing.ScriptPriceMod In m_lWindowsetPriceMods(i).lPriceMods
                            winSetPriceMod.Value = 0
                        Next
                    Next

                    'Common
                    For Each commonPriceMod As NonCS_Pricing.ScriptPriceMod In m_CommonPriceMods.lPriceMods
                        Select Case commonPriceMod.Name
                            Case "VistaLuxe Collection AL Price"
                                Dim pwMain As AWindow = GetParentWindow(m_lUnitPriceMods(0).ContainingUnit)
                                ' The surcharge is looked up on the parent window's "Internal Use"
                                ' group under the same name as the common mod, then converted to
                                ' Single.
                                Dim fCollectionSurcharge As Single = CSng(ReturnWindowAddonPrice(pwMain, "Internal Use", "VistaLuxe Collection AL Price", False))
                                commonPriceMod.Value = fCollectionSurcharge
                            Case Else
                                commonPriceMod.Value = 0
                        End Select
                    Next
                End If
            End If
        End If

        'Calculate Configured list price prior to setting Internal use prices to 0 (DN-6592)
        CreateConfigListPrice()

        'If no charge is selected in the internal use group (per CR 101130 and 101144). If the price is not set to 0 here, if the customer is internal user, the quote will still show cost.
        If (m_lUnitPriceMods.Count > 0) Then
            If Not m_lUnitPriceMods(0).ContainingUnit Is Nothing Then
                ' Field-service orders are no charge unless "Chargeable" is exactly "Yes". Any
                ' other answer, including the "" default, jumps straight to the zeroing code and
                ' skips the "No Charge" test.
                If CC_IsFieldService(m_lUnitPriceMods(0).ContainingUnit) Then
                    If GetQuestionCurrentBackEndValue(m_lUnitPriceMods(0).ContainingUnit, "Internal Use", "Chargeable", False, "") <> "Yes" Then
                        GoTo SetIntUsePriceModsTo0
                    End If
                End If
                ' For other orders, zeroing happens only when "No Charge" is "Yes". It runs after
                ' CreateConfigListPrice, so the configured list price keeps the earlier values.
                If GetQuestionCurrentBackEndValue(m_lUnitPriceMods(0).ContainingUnit, "Internal Use", "No Charge", False, "") = "Yes" Then
SetIntUsePriceModsTo0:
                    ' Clears every level, which overrides the Vivante total, stock display resell
                    ' price, mull kit notes and VistaLuxe surcharge set above.
                    For i As Integer = 0 To m_lUnitPriceMods.Count - 1
                        'Unit
                        For Each unitPriceMod As NonCS_Pricing.ScriptPriceMod In m_lUnitPriceMods(i).lPriceMods
                            unitPriceMod.Value = 0
                            'SubUnits
                            For Each key As SubUnitTypes In m_lUnitPriceMods(i).lSubUnits.Keys
                                For j As Integer = 0 To m_lUnitPriceMods(i).lSubUnits(key).Count - 1
                                    For Each unitPriceMod2 As NonCS_Pricing.ScriptPriceMod In m_lUnitPriceMods(i).lSubUnits(key).Item(j).lPriceMods
                                        unitPriceMod2.Value = 0
                                    Next
                                Next
                            Next
                        Next
                    Next
                    'Mulls
                    For i As Integer = 0 To m_lMullPriceMods.Count - 1
                        For Each mullPriceMod As NonCS_Pricing.ScriptPriceMod In m_lMullPriceMods(i).lPriceMods
                            mullPriceMod.Value = 0
                        Next
                    Next
                    'Window sets
                    For i As Integer = 0 To m_lWindowsetPriceMods.Count - 1
                        For Each windowSetPriceMod As NonCS_Pricing.ScriptPriceMod In m_lWindowsetPriceMods(i).lPriceMods
                            windowSetPriceMod.Value = 0
                        Next
                    Next
                    'Common, this goes last...
                    For Each commonPriceMod As NonCS_Pricing.ScriptPriceMod In m_CommonPriceMods.lPriceMods
                        ' Common mods are cleared last, after units, sub-units, mulls and window
                        ' sets, leaving no nonzero price mod.
                        commonPriceMod.Value = 0
                    Next
                End If
            End If
        End If

        'Remove the common frame groups from the property bag
        If Not m_Common.PropertyBag Is Nothing Then
            ' Removes the frame groups stored at the start under the same ID-based key. The
            ' removal does not depend on the earlier add, and it happens only when the property
            ' bag exists and the key is present.
            If m_Common.PropertyBag.ContainsKey("PK235.GeneratePriceMods.FrameGroups::" & m_Common.ID.ToString) Then
                m_Common.PropertyBag.Remove("PK235.GeneratePriceMods.FrameGroups::" & m_Common.ID.ToString)
            End If
        End If

    End Sub

End Class
