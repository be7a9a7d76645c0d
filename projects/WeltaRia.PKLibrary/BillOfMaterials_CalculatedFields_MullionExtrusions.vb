' Matches each purchased lineal part to a stock part by length and works out its price.
' LookupTrackpointValue_LinealPurchasedPartID builds a cut length for each part and fetches that
' profile's stock lengths. GetNextLargestSizePartNumberFromDataTable then writes the chosen part
' number, its length, optional item data, a scaled quantity and the amount of stock used (Value)
' onto the part. LookupTrackpointValue_VendorBaseCost prices a part from vendor item-master rows,
' sets a zero price, or hands off to CalculateSpecialOrderExtrusionPrice2, which builds a cost
' from finish area, fabrication and metal weight. Every result is stored as a part instruction
' through AddNewPartInstruction. Pricing reads oPart.ID and the "Part Length" instruction, which
' the lookup writes, so prices follow the chosen stock part only when the lookup runs first.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports ZALDETIA.DataServices
Imports [Interface].DataServices
Imports System.Data.SqlClient
Imports ZALDETIA.DataAccess.DataServices
Imports System.Collections.Generic
Imports TormeVex
Partial Public Class BillOfMaterials : Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' Walks DT's rows in table order and takes the first one whose length, times a multiplier,
    ''' covers the cut length; the multiplier starts at 1 and goes up by one after each full pass.
    ''' The row must have "Part Number" and "Part Length" columns; the other columns are read only
    ''' when present.
    ''' </summary>
    Private Sub GetNextLargestSizePartNumberFromDataTable(ByVal oPart As MultilevelBomPart, _
    ByVal sCutLength As Single, ByVal DT As DataTable, _
    ByVal strFinishType As String)
        Dim DR As DataRow
        Dim intMultiplier As Integer
        Dim intCounter As Integer


        ' Reading row 0 needs at least one row; the caller checks Rows.Count before calling.
        DR = DT.Rows.Item(0)
        intMultiplier = 1
        intCounter = 0
        Dim TestProfile As Object
        Dim s As Single
        Dim sPartQty As Single = 1
        TestProfile = GetInstructionValues(oPart.Instructions.Item("Profile"))
        If GetInstructionValues(oPart.Instructions.Item("Profile")) = "B5706" Or _
            GetInstructionValues(oPart.Instructions.Item("Profile")) = "B5711" Then
            Dim bIsTestProfile As Boolean = True
        End If
        ' This tolerance lets a stock length just under the cut still count, e.g. 143.995 + 0.009
        ' = 144.004 covers a 144 cut.
        s = 0.009
        Do
            ' Non-numeric lengths never match and are skipped. Example with rows 144 then 192 and
            ' a 300 cut: the first pass fails on both rows. On the second pass (multiplier 2) row
            ' 144 gives 288.018 and fails, and row 192 gives 384.018 and is chosen.
            If IsNumeric(DR.Item("Part Length")) AndAlso CSng(DR.Item("Part Length") + s) * intMultiplier >= sCutLength Then
                oPart.ID = DR.Item("Part Number").ToString
                Dim sPartLength As Single = sCutLength
                ' The branch test already proved the length numeric, so sPartLength becomes the
                ' stock length used by the PDL and Screen Channel formulas.
                If IsNumeric(DR.Item("Part Length")) Then
                    sPartLength = CSng(DR.Item("Part Length"))
                End If
                AddNewPartInstruction(oPart, "Part Length", CStr(DR.Item("Part Length")))
                ' The inventory method, special-order flag and linked part are copied only when
                ' the table carries those columns; a null linked part is not written.
                If DT.Columns("MilenixInventoryMethod") IsNot Nothing Then
                    AddNewPartInstruction(oPart, "Inventory Method", CStr(DR.Item("MilenixInventoryMethod")))
                End If
                If DT.Columns("SpecialOrder") IsNot Nothing Then
                    oPart.SpecialOrder = CBool(DR.Item("SpecialOrder"))
                End If
                If DT.Columns("FirstAssociatedItemMastersCode") IsNot Nothing AndAlso Not IsDBNull(DR.Item("FirstAssociatedItemMastersCode")) Then
                    AddNewPartInstruction(oPart, "Linked Part", CStr(DR.Item("FirstAssociatedItemMastersCode")))
                End If
                ' The quantity is scaled by the passes needed, e.g. quantity "3" with multiplier 2
                ' becomes "6", and this scaled figure feeds the formulas below.
                If oPart.Instructions.Item("Quantity") IsNot Nothing Then
                    oPart.Instructions.Item("Quantity").Value = CStr(intMultiplier * CDbl(oPart.Instructions.Item("Quantity").Value))
                    sPartQty = CSng(oPart.Instructions.Item("Quantity").Value)
                End If
                Dim strUnitOfMeasure As String = ""
                ' A DBNull unit is not Nothing, so it passes this test and its text is simply not
                ' "LF".
                If DT.Columns("UnitOfMeasure") IsNot Nothing AndAlso DR.Item("UnitOfMeasure") IsNot Nothing Then
                    strUnitOfMeasure = DR.Item("UnitOfMeasure").ToString
                End If
                ' Value is only set when the stock length differs from the cut; an exact match
                ' leaves Value as it was.
                If DR.Item("Part Length") <> sCutLength Then
                    If GetInstructionValues(oPart.Instructions.Item("Profile")) = "B5706" Then
                        Dim bIsB5706 As Boolean = True
                    End If
                    ' A radius part, or a row whose "Allocate Percentage" is "No", uses one whole
                    ' stock length whatever the cut.
                    If oPart.Instructions.Item("Radius") IsNot Nothing Then
                        oPart.Value = 1
                    ElseIf DR.Item("Allocate Percentage") IsNot Nothing AndAlso Not IsDBNull(DR.Item("Allocate Percentage")) AndAlso DR.Item("Allocate Percentage").ToString = "No" Then
                        oPart.Value = 1
                    ElseIf strUnitOfMeasure <> "LF" Then
                        If oPart.Description.Contains("Rail") Or oPart.Description.Contains("Checkrail") Then
                            ' With a 4 inch allowance, a 90 cut from 168 stock gives 94/168 ≈
                            ' 0.56, which goes to Round with a 0.25 step, rounding up.
                            oPart.Value = Round(CSng((sCutLength + 4) / DR.Item("Part Length")), 0.25, RoundingDirections.Up)
                        ElseIf oPart.Description.Contains("Stile") And Not oPart.Description.Contains("Meeting Stile") Then
                            oPart.Value = Round(CSng((sCutLength + 4) / DR.Item("Part Length")), 0.5, RoundingDirections.Up)
                        ElseIf oPart.Description.Contains("PDL") Then
                            Dim sPieces As Single
                            ' Counts whole pieces per stock length, at least 1. Example: 144 stock
                            ' and a 40 cut give floor(3.6) = 3 pieces. Quantity 7 then gives 7/3 ≈
                            ' 2.33, which goes to Round with a 0.1 step, rounding up.
                            Dim sPiecesPerLength As Single = CSng(Math.Max(1, Math.Floor(sPartLength / sCutLength)))
                            sPieces = CSng(Math.Ceiling(sPartQty / sPiecesPerLength))
                            Dim sRoundedQty As Single = Round(sPartQty / sPiecesPerLength, 0.1, RoundingDirections.Up)
                            oPart.Value = Round(sPartQty / sPiecesPerLength, 0.1, RoundingDirections.Up)
                        ElseIf GetInstructionValues(oPart.Instructions.Item("Part Class")) = "Vinyl Component" Or _
                            GetInstructionValues(oPart.Instructions.Item("Part Class")) = "Weatherstrip" Or _
                            GetInstructionValues(oPart.Instructions.Item("Part Class")) = "Vinyl Extrusion" Then
                            ' These three profiles always count as one stock length; other vinyl
                            ' and weatherstrip parts use the length ratio times quantity, rounded
                            ' up on a 0.001 step.
                            If GetInstructionValues(oPart.Instructions.Item("Profile")) = "B5155" Or _
                                GetInstructionValues(oPart.Instructions.Item("Profile")) = "B5703" Or _
                                GetInstructionValues(oPart.Instructions.Item("Profile")) = "B5711" Then
                                oPart.Value = 1
                            Else
                                oPart.Value = Round(CSng(sCutLength / DR.Item("Part Length") * sPartQty), 0.001, RoundingDirections.Up)
                            End If
                        ElseIf oPart.Description.Contains("Screen Channel") Then
                            ' The step depends on the ratio: a 60 cut from 144 stock is ≈ 0.42, so
                            ' the step is 0.25; a 100 cut is ≈ 0.69, so the step is 0.5. Quantity
                            ' is not used.
                            Dim sRoundTo As Single = 0.5
                            If sCutLength / sPartLength <= 0.5 Then
                                sRoundTo = 0.25
                            End If
                            oPart.Value = Round(sCutLength / sPartLength, sRoundTo, RoundingDirections.Up)
                        Else
                            ' Example: a 50 cut, 144 stock and quantity 4 give ≈ 1.39, which goes
                            ' to Round with a step of 1, rounding up.
                            oPart.Value = Round(CSng(sCutLength / DR.Item("Part Length") * sPartQty), 1, RoundingDirections.Up)
                        End If
                    ElseIf strUnitOfMeasure = "LF" Then
                        ' Lineal-foot parts are valued in feet from the cut, not the stock length,
                        ' e.g. a 30 cut times quantity 2 gives 5.
                        oPart.Value = sCutLength / 12 * sPartQty
                    End If
                End If
                Exit Do
            Else
                ' After the last row the scan goes back to row 0 with the next multiplier;
                ' otherwise it moves to the next row.
                If DR Is DT.Rows.Item(DT.Rows.Count - 1) Then
                    intMultiplier = intMultiplier + 1
                    intCounter = 0
                Else
                    intCounter = intCounter + 1
                End If

                DR = DT.Rows.Item(intCounter)
                ' Multipliers 1 to 100 are tried. If none fits, the loop ends with no ID, length
                ' or value written.
                If intMultiplier > 100 Then
                    Exit Do
                End If
            End If
        Loop

        If oPart.ID = "" Then

        End If
    End Sub

    ''' <summary>
    ''' For each part in the list, builds the cut length it needs, looks up stock lengths for its
    ''' profile and picks a stock part. If the part still carries its profile as ID afterwards, the
    ''' cut length is stored as its "Part Length".
    ''' </summary>
    Private Sub LookupTrackpointValue_LinealPurchasedPartID(ByVal Common As VSACommon, ByVal oLinealPurchasedPartList As MultilevelBomPartList)

        Dim DT As DataTable
        Dim oPart As MultilevelBomPart
        Dim sCutLength As Single
        Dim sExtrusionProfile As String
        Dim bIsDoorThresholdShoeB0209 As Boolean
        Dim sFrenchDoorGasketLengthAdder As Single
        Dim GASKET_1144W_ADD_ON As Single

        For Each oPart In oLinealPurchasedPartList
            ' Profile and cut length are reset for each part, so a missing instruction gives "-"
            ' and 0 rather than the previous part's values.
            sExtrusionProfile = "-"
            sCutLength = 0
            If oPart.Instructions.Item("Profile") IsNot Nothing Then sExtrusionProfile = oPart.Instructions.Item("Profile").Value
            If oPart.Instructions.Item("Cut Length") IsNot Nothing AndAlso IsNumeric(oPart.Instructions.Item("Cut Length").Value) Then sCutLength = CSng(oPart.Instructions.Item("Cut Length").Value)

            If sExtrusionProfile = "B0209" Then
                bIsDoorThresholdShoeB0209 = True
            End If

            sFrenchDoorGasketLengthAdder = 0
            ' Parts carrying this parts-list instruction get 7 added to their cut length, e.g. a
            ' cut of 80 becomes 87.
            If oPart.Instructions.Item("1144W - Door Sash Metal Parts List") IsNot Nothing Then
                sFrenchDoorGasketLengthAdder = 7
            End If
            ' Radius aluminum extrusions drop the 7 adder. Their cut length is replaced by the
            ' bending length only when the call leaves the flag True and returns a positive
            ' length.
            If oPart.Instructions.Item("Radius") IsNot Nothing Then
                If oPart.Instructions.Item("Part Class") IsNot Nothing Then
                    If oPart.Instructions.Item("Part Class").Value = "Aluminum Extrusion" Then

                        sFrenchDoorGasketLengthAdder = 0

                        Dim bGasketADD_On As Boolean = False
                        GASKET_1144W_ADD_ON = SpliceRadiusAluminumExtrusions_GetRadiusBendingLength(sExtrusionProfile, "Mill", bGasketADD_On)

                        If bGasketADD_On Then
                            If GASKET_1144W_ADD_ON > 0 Then
                                sCutLength = GASKET_1144W_ADD_ON
                            End If
                        End If

                    End If
                End If
            End If

            sCutLength = sCutLength + sFrenchDoorGasketLengthAdder
            ' Stock lengths are fetched by profile alone; the cut length is applied later when a
            ' row is picked.
            DT = CSSharedFunctions.BOM_GetPurchasedPartNumberByLength(LibraryObject, sExtrusionProfile, 0)

            ' This call gets the table before the row check below.
            GetPaintedAluminumParts_CheckPartOrientation(Common, Common.Windows(0), oPart, DT)

            If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
                ' The lookup reads "Part Number" and "Part Length", so the query's "Code" and
                ' "Length" columns are renamed to match before it runs.
                If DT.Columns("Code") IsNot Nothing Then
                    DT.Columns("Code").ColumnName = "Part Number"
                End If
                If DT.Columns("Length") IsNot Nothing Then
                    DT.Columns("Length").ColumnName = "Part Length"
                End If
                GetNextLargestSizePartNumberFromDataTable(oPart, sCutLength, DT, "")
                DT.Dispose()
            End If


            ' When the ID equals the profile after the lookup, the adjusted cut length, including
            ' any adder, becomes the part length, updated or added.
            If oPart.ID = sExtrusionProfile Then
                If oPart.Instructions.Item("Part Length") IsNot Nothing Then
                    oPart.Instructions.Item("Part Length").Value = sCutLength
                ElseIf oPart.Instructions.Item("Part Length") Is Nothing Then
                    AddNewPartInstruction(oPart, "Part Length", sCutLength)
                End If
            End If

        Next

    End Sub


    ''' <summary>
    ''' Prices one part in one of three ways. It uses vendor item-master rows when they exist and no
    ''' price is set. It sets a zero price for profile-numbered parts without a planner. Otherwise
    ''' it calculates a special-order cost when no price is set.
    ''' </summary>
    Private Sub LookupTrackpointValue_VendorBaseCost(ByVal Common As VSACommon, ByVal oPart As MultilevelBomPart, ByVal oExtrusionTemplateInstructions As MultilevelBomInstructionList)
        Dim DT As DataTable
        Dim DR As DataRow
        Dim sExtrusionProfile As String
        sExtrusionProfile = GetInstructionValues(oPart.Instructions.Item("Profile"))
        DT = CSSharedFunctions.BOM_GetAllVendorPartLocationFromItemMasters(LibraryObject, oPart.ID)
        ' Item-master pricing is skipped for IDs starting with "Aluminum" and for parts that
        ' already have a "Price" instruction.
        If DT IsNot Nothing AndAlso DT.Rows.Count > 0 AndAlso Not oPart.ID.StartsWith("Aluminum") AndAlso oPart.Instructions.Item("Price") Is Nothing Then
            For Each DR In DT.Rows
                If DR IsNot Nothing AndAlso DR.Item("BaseCost") IsNot Nothing AndAlso Not IsDBNull(DR.Item("BaseCost")) _
                AndAlso DR.Item("VendorID") IsNot Nothing AndAlso Not IsDBNull(DR.Item("VendorID")) _
                AndAlso DR.Item("DefaultVendorID") IsNot Nothing AndAlso Not IsDBNull(DR.Item("DefaultVendorID")) Then
                    ' Only a row whose vendor is the default vendor sets the main "Price"; rows
                    ' missing base cost or either vendor ID are ignored.
                    If DR.Item("VendorID") = DR.Item("DefaultVendorID") Then
                        AddNewPartInstruction(oPart, "Price", CStr(DR.Item("BaseCost")))
                    End If

                    ' Each named vendor row also records its own base cost under "Price - " plus
                    ' the vendor name.
                    If DR.Item("Name") IsNot Nothing AndAlso Not IsDBNull(DR.Item("Name")) Then
                        AddNewPartInstruction(oPart, "Price - " & DR.Item("Name"), CStr(DR.Item("BaseCost")))
                    End If
                End If
            Next
        ElseIf oPart.ID.StartsWith(sExtrusionProfile) And oPart.Instructions.Item("Planner") Is Nothing Then
            ' Reached when item-master pricing did not run, the ID starts with the profile text
            ' and no "Planner" instruction exists.
            AddNewPartInstruction(oPart, "Price", CStr(0))
        ElseIf oPart.Instructions.Item("Price") Is Nothing Then
            'This is a special order profile part number and we should calculate it's cost rather than look it up
            'This function calculates the cost for special order extrusions & aluminum parts
            CalculateSpecialOrderExtrusionPrice2(Common, oPart, oExtrusionTemplateInstructions)

        End If
    End Sub

    ''' <summary>
    ''' Builds Price and Cost from paint or anodize area, fabrication and picking, plus metal weight
    ''' when "Milenix Owned" is "False", then records each part of the cost.
    ''' </summary>
    Private Sub CalculateSpecialOrderExtrusionPrice2(ByVal Common As VSACommon, ByVal oPart As MultilevelBomPart, _
    ByVal oTemplateInstructions As MultilevelBomInstructionList)

        Dim sPartID As String
        sPartID = oPart.ID

        Dim sFabChargeAdder As Single
        Dim sFabChargePerFoot As Single
        Dim sTotalWeightAdder As Single
        Dim sPaintPrice As Single
        Dim sPaintCostPricePerSquareFoot As Single
        Dim sPaintCostTotalPrice As Single
        Dim sMetalCost As Single
        Dim sTotalCost As Single

        Dim sAluminumExtrusionRate As Single
        Dim sExtrusionWeight As Single
        Dim sExtrusionLength As Single
        Dim sExtendedPrice As Single
        Dim sPriceAdder As Single
        Dim sColor As String
        Dim sFinishType As String
        Dim sExtrusionProfile As String
        Dim sMilenixOwned As String
        Dim sFabricatedPrice As String
        Dim MetalCostPerLb As String
        Dim sPaintAdder As Single
        Dim sPaintExposure As Single
        Dim sPaintExposureMoreThanOne As Single
        Dim sKynarMilenixPaintLengthAdder As Single
        Dim sAluminum4MilAnodizedExposure As Single
        Dim bIsBUAPP As Boolean

        Dim sBUAPPrightHingeStile As Single
        Dim sBUAPPheadCapRail As Single

        sColor = GetInstructionValues(oPart.Instructions.Item("Color"))
        If sColor.StartsWith("Custom") Then
            sColor = "Custom"
        End If
        sFinishType = GetInstructionValues(oPart.Instructions.Item("Finish Type"))
        sExtrusionLength = GetInstructionValues_Numeric(oPart.Instructions.Item("Part Length"))
        sExtrusionProfile = GetInstructionValues(oPart.Instructions.Item("Profile"))

        ' The "Cut To Length" value is used directly as a Boolean under Option Strict Off. For cut
        ' parts, the rounded cut length wins, with the raw cut length as fallback when it reads 0,
        ' and the result is rounded up to a whole number, e.g. 40.3 becomes 41.
        If GetInstructionValues(oPart.Instructions.Item("Cut To Length")) Or oPart.ID = "AluminumExtrusionBendBeforePaint" Or oPart.ID = "AluminumExtrusionCutBeforePaint" Then
            sExtrusionLength = GetInstructionValues_Numeric(oPart.Instructions.Item("Cut Length (Rounded)"))
            If sExtrusionLength = 0 Then
                sExtrusionLength = GetInstructionValues_Numeric(oPart.Instructions.Item("Cut Length"))
            End If
            sExtrusionLength = SharedLibrary.MathHelpers.Round(sExtrusionLength, 1, GeneralMath.RoundDirection.AlwaysUp)
        End If
        sTotalCost = 0
        sTotalWeightAdder = 0
        sPriceAdder = 0
        sAluminumExtrusionRate = GetInstructionValues_Numeric(oTemplateInstructions.Item("Pounds Per Foot"))
        ' Length is divided by 12 before applying the pounds-per-foot rate, e.g. 96 at 0.5 gives 4
        ' pounds.
        sExtrusionWeight = sExtrusionLength / 12 * sAluminumExtrusionRate
        ' Metal is charged at 1.3 plus the 0.6 adder below, 1.9 per pound, so 4 pounds costs 7.6.
        MetalCostPerLb = CStr(1.3)

        sFabChargeAdder = 0
        sFabChargePerFoot = 0
        sPaintExposure = 0
        sPaintExposureMoreThanOne = 0
        sPaintPrice = 0
        sPaintAdder = 0
        sMetalCost = 0
        sKynarMilenixPaintLengthAdder = 0.6
        sPaintCostPricePerSquareFoot = 0
        sPaintCostTotalPrice = 0

        If sExtrusionProfile = "BUAPP" Then
            bIsBUAPP = True
        End If

        Dim ExtrusionID As String
        ExtrusionID = oPart.ID
        ' IDs that do not start with "Aluminum" are mapped to a pricing category by cut-to-length
        ' first, then by finish type. An unmapped ID matches no case below, so price, paint and
        ' metal stay 0 while weight is still recorded.
        If Not oPart.ID.StartsWith("Aluminum") Then
            If GetInstructionValues(oPart.Instructions.Item("Cut To Length")) = True Then
                ExtrusionID = "AluminumExtrusion"
            ElseIf sFinishType = "70% Fluoropolymer" Or sFinishType = "Mica 70% Fluoropolymer" Or sFinishType = "Baked Enamel" Then
                ExtrusionID = "AluminumExtrusionPainting"
            ElseIf sFinishType = "Anodized" Then
                ExtrusionID = "AluminumExtrusionAnodizing"
            End If
        End If
        ' "Milenix Owned" is compared as the exact string "False"; any other value, including
        ' empty, leaves out metal cost.
        sMilenixOwned = GetInstructionValues(oTemplateInstructions.Item("Milenix Owned"))
        sFabricatedPrice = GetInstructionValues(oTemplateInstructions.Item("Fabricated"))
        Select Case ExtrusionID

            Case "AluminumExtrusion"
                sFabChargePerFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Fabrication Charge"))
                ' The fabrication charge is multiplied by the length value itself.
                sFabChargeAdder = sExtrusionLength * sFabChargePerFoot

                sPaintExposure = GetInstructionValues_Numeric(oTemplateInstructions.Item("Paint Exposure"))
                ' Exposure times length divided by 144 gives square feet, e.g. 96 × 6 / 144 = 4.
                sPaintExposureMoreThanOne = (sExtrusionLength * sPaintExposure) / 144

                ' Cut-to-length parts override the template rate with fixed rates for custom Kynar
                ' (3.9) and standard 70% fluoropolymer (3.4). Here both Mill and Anodized finishes
                ' leave the paint rate at 0.
                Select Case sColor
                    Case "Primed", "EPOXY PRIMER"
                        sPaintCostPricePerSquareFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Paint Cost-Epoxy Primer"))

                    Case "Custom"
                        If sFinishType <> "Mica 70% Fluoropolymer" And sFinishType <> "Baked Enamel" Then
                            sPaintCostPricePerSquareFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Paint Cost-Custom Kynar"))
                            If GetInstructionValues(oPart.Instructions.Item("Cut To Length")) = True Then
                                sPaintCostPricePerSquareFoot = CSng(3.9)
                            End If
                        ElseIf sFinishType = "Baked Enamel" Then
                            sPaintCostPricePerSquareFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Paint Cost-Baked Enamel"))
                        Else
                            sPaintCostPricePerSquareFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Mica Custom Cost"))
                        End If

                    Case "Pearlescent White"
                        sPaintCostPricePerSquareFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Mica Custom With Two Coats Primer Cost"))

                    Case Else
                        If sFinishType = "70% Fluoropolymer" Then
                            sPaintCostPricePerSquareFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Paint Cost-Kynar"))
                            If GetInstructionValues(oPart.Instructions.Item("Cut To Length")) = True Then
                                sPaintCostPricePerSquareFoot = CSng(3.4)
                            End If
                        ElseIf sFinishType = "Mica 70% Fluoropolymer" Then
                            sPaintCostPricePerSquareFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Mica Cost"))
                        ElseIf sFinishType = "Baked Enamel" Then
                            sPaintCostPricePerSquareFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Paint Cost-Baked Enamel"))
                        Else
                            If sFinishType <> "Mill" And sFinishType <> "Anodized" Then
                                sPaintCostPricePerSquareFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Paint Cost-Powder"))
                            End If
                        End If
                End Select

                sPaintCostTotalPrice = sPaintExposureMoreThanOne * sPaintCostPricePerSquareFoot
                'Puts an adjustment on French Door aluminum casing because moving to Extrusion tab but quantities are already adjusted.
                If sExtrusionProfile = "BU701" And Not oPart.Instructions.Item("EDI 3pt Strike Plate Punch Location") Is Nothing Then
                    sFabChargeAdder = sFabChargeAdder + 5.05
                End If
                ' Example: 4 sq ft at 3.4 gives 13.6; adding 7.6 of metal gives 21.2; times 1.175
                ' gives about 24.91. Only this case applies the 1.175 factor.
                sTotalCost = sPaintCostTotalPrice + sFabChargeAdder
                If sMilenixOwned = "False" Then
                    sTotalWeightAdder = (CDbl(MetalCostPerLb) + sKynarMilenixPaintLengthAdder) * sExtrusionWeight
                    sTotalCost = sTotalCost + sTotalWeightAdder
                End If
                'adds fluctuation cost to each extrusion
                sTotalCost = CSng(sTotalCost * 1.175)
            Case "AluminumExtrusionAnodizing", "AluminumPanelAnodizing"
                sAluminum4MilAnodizedExposure = GetInstructionValues_Numeric(oTemplateInstructions.Item("Anodized Exposure"))
                ' Anodized area uses the template's anodized exposure instead of paint exposure,
                ' with the same divide by 144.
                sPaintExposureMoreThanOne = (sExtrusionLength * sAluminum4MilAnodizedExposure) / 144

                If sExtrusionProfile = "BUAPP" Then
                    sBUAPPrightHingeStile = GetInstructionValues_Numeric(oPart.Instructions.Item("Panel Width"))
                    sBUAPPheadCapRail = GetInstructionValues_Numeric(oPart.Instructions.Item("Panel Height"))
                    ' BUAPP area comes from panel width times height and is doubled, e.g. 24 × 36
                    ' / 144 = 6 becomes 12.
                    sPaintExposureMoreThanOne = (sBUAPPrightHingeStile * sBUAPPheadCapRail) / 144
                    sPaintExposureMoreThanOne = sPaintExposureMoreThanOne * 2
                End If
                ' Colors not listed leave the rate at 0, so the anodize cost is 0 and only metal,
                ' if owned "False", is charged.
                Select Case sColor
                    Case "Auburn"
                        sPaintCostPricePerSquareFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Anodize Cost-Auburn"))
                    Case "Clear"
                        sPaintCostPricePerSquareFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Anodize Cost-Clear"))
                    Case "Black"
                        sPaintCostPricePerSquareFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Anodize Cost-Black"))
                    Case "Light Bronze"
                        sPaintCostPricePerSquareFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Anodize Cost-Light Bronze"))
                    Case "Medium Bronze"
                        sPaintCostPricePerSquareFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Anodize Cost-Medium Bronze"))
                    Case "Dark Bronze"
                        sPaintCostPricePerSquareFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Anodize Cost-Dark Bronze"))
                    Case "Champagne"
                        sPaintCostPricePerSquareFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Anodize Cost-Champagne"))
                End Select
                sPaintCostTotalPrice = sPaintExposureMoreThanOne * sPaintCostPricePerSquareFoot
                sTotalCost = sPaintCostTotalPrice
                If sMilenixOwned = "False" Then
                    sTotalWeightAdder = (CDbl(MetalCostPerLb) + sKynarMilenixPaintLengthAdder) * sExtrusionWeight
                    sTotalCost = sTotalCost + sTotalWeightAdder
                End If
            ' This group has no fabrication charge and no 1.175 factor, and it has no
            ' cut-to-length rate overrides. Unlike the first case, an "Anodized" finish falls to
            ' the powder rate here; only "Mill" stays at 0.
            Case "AluminumExtrusionPainting", "AluminumPanelPainting", "AluminumExtrusionHeatBeforePaint", "AluminumExtrusionCutBeforePaint"
                Select Case sColor
                    Case "Primed", "EPOXY PRIMER"
                        sPaintCostPricePerSquareFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Paint Cost-Epoxy Primer"))
                    Case "Custom"
                        If sFinishType <> "Mica 70% Fluoropolymer" And sFinishType <> "Baked Enamel" Then
                            sPaintCostPricePerSquareFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Paint Cost-Custom Kynar"))
                        ElseIf sFinishType = "Baked Enamel" Then
                            sPaintCostPricePerSquareFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Paint Cost-Baked Enamel"))
                        Else
                            sPaintCostPricePerSquareFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Mica Custom Cost"))
                        End If
                    Case "Pearlescent White"
                        sPaintCostPricePerSquareFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Mica Custom With Two Coats Primer Cost"))
                    Case Else
                        If sFinishType = "70% Fluoropolymer" Then
                            sPaintCostPricePerSquareFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Paint Cost-Kynar"))
                        ElseIf sFinishType = "Mica 70% Fluoropolymer" Then
                            sPaintCostPricePerSquareFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Mica Cost"))
                        ElseIf sFinishType = "Baked Enamel" Then
                            sPaintCostPricePerSquareFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Paint Cost-Baked Enamel"))
                        ElseIf sFinishType <> "Mill" Then
                            sPaintCostPricePerSquareFoot = GetInstructionValues_Numeric(oTemplateInstructions.Item("Paint Cost-Powder"))
                        End If
                End Select
                sPaintExposure = GetInstructionValues_Numeric(oTemplateInstructions.Item("Paint Exposure"))
                sPaintExposureMoreThanOne = (sExtrusionLength * sPaintExposure) / 144
                ' Here the BUAPP panel area is not doubled.
                If sExtrusionProfile = "BUAPP" Then
                    sBUAPPrightHingeStile = GetInstructionValues_Numeric(oPart.Instructions.Item("Panel Width"))
                    sBUAPPheadCapRail = GetInstructionValues_Numeric(oPart.Instructions.Item("Panel Height"))
                    sPaintExposureMoreThanOne = (sBUAPPrightHingeStile * sBUAPPheadCapRail) / 144
                End If
                sPaintCostTotalPrice = sPaintExposureMoreThanOne * sPaintCostPricePerSquareFoot
                sTotalCost = sPaintCostTotalPrice
                ' Metal cost is left out for these three part IDs; the check uses oPart.ID, not
                ' the mapped category.
                If sMilenixOwned = "False" And oPart.ID <> "AluminumExtrusionHeatBeforePaint" And oPart.ID <> "AluminumExtrusionCutBeforePaint" And oPart.ID <> "AluminumPanelPainting" Then
                    sTotalWeightAdder = (CDbl(MetalCostPerLb) + sKynarMilenixPaintLengthAdder) * sExtrusionWeight
                    sTotalCost = sTotalCost + sTotalWeightAdder
                End If
            Case "AluminumExtrusionBendBeforePaint"
                sPaintExposure = GetInstructionValues_Numeric(oTemplateInstructions.Item("Paint Exposure"))
                sPaintExposureMoreThanOne = (sExtrusionLength * sPaintExposure) / 144
                ' Bend-before-paint uses a fixed 4.73 rate on the paint area and never adds metal
                ' cost.
                sPaintCostPricePerSquareFoot = CSng(4.73)
                sPaintCostTotalPrice = sPaintExposureMoreThanOne * sPaintCostPricePerSquareFoot
                sTotalCost = sPaintCostTotalPrice
            Case "AluminumExtrusionCutBeforePaint"
            Case "AluminumExtrusionPicking"
                ' Picking cost is the template's flat pick charge, leaving paint and metal at 0.
                sExtendedPrice = GetInstructionValues_Numeric(oTemplateInstructions.Item("Pick Charge"))
                sTotalCost = sExtendedPrice
        End Select
        ' Price and Cost both get the same total. Paint cost, metal cost and weight are recorded
        ' separately even when the case left them at 0.
        AddNewPartInstruction(oPart, "Price", CStr(sTotalCost))
        AddNewPartInstruction(oPart, "Cost", CStr(sTotalCost))
        AddNewPartInstruction(oPart, "Paint Cost", CStr(sPaintCostTotalPrice))
        AddNewPartInstruction(oPart, "Metal Cost", CStr(sTotalWeightAdder))
        AddNewPartInstruction(oPart, "Weight", CStr(sExtrusionWeight))

    End Sub

End Class
