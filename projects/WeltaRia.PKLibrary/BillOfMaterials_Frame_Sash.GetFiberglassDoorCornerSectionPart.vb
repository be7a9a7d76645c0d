' Derives bill-of-materials details for door and sash units from configured answers, which
' GetQuestionCurrentBackEndValue reads by section and question name. The details are a fiberglass
' corner-section part number, a glass count looked up in the Attributes table, a special-order
' supply part, and the "Panel Label" and "Sash Hinging" instructions attached to assemblies.
' AddPanelLabelInstruction calls GetPanelLabelValueForSlabSubUnits to pick the label for a panel
' assembly. Both methods fall back to labels already stored on the panel assemblies in the first
' entry of the window's MultiLevelBom, so those card-layer panels need their labels before
' astragal assemblies are labelled. The methods keep no state between calls; each one returns a
' value or adds to the assembly it is given.
Imports WeltaRia.PKLibrary.CommonConstants
Imports System.Drawing.Printing
Imports TormeVex
Imports System.Data
Imports WeltaRia
Imports System.Windows.Forms
Imports ClassLibrary
Imports PK200

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region "Fiberglass Doors (Prefinish)"
    ''' <summary>
    ''' Picks a part number by nesting panel type, then panel grain, then interior sash color;
    ''' "BMDIS" is kept only when the type and grain pair is not one of the listed ones. Once type
    ''' and grain match, a color outside the five named ones takes that group's Case Else number,
    ''' except Standard with Smooth grain, which ignores color. For example, Deluxe, Fir and Cherry
    ''' give "5158200"; Standard with Smooth gives "5158400" for any color; and Craftsman with Oak
    ''' keeps "BMDIS".
    ''' </summary>
    Private Function GetFiberglassDoorCornerSectionPart(ByVal oWindow As AWindow) As String
        ' Default that is returned when no branch below assigns a number.
        Dim wheatStrawDeadPartNumber As String = "BMDIS"

        Dim panelType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Type")
        Dim panelGrain As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Grain")
        Dim interiorCoreColor As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Sash Color")
        Select Case panelType
            Case "Standard"
                Select Case panelGrain
                    Case "Smooth"
                        wheatStrawDeadPartNumber = "5158400"
                    Case "Oak"
                        Select Case interiorCoreColor
                            Case "Red Wheat"
                                wheatStrawDeadPartNumber = "5158410"
                            Case "Sunset Oak"
                                wheatStrawDeadPartNumber = "5158420"
                            Case "Light Oak 998"
                                wheatStrawDeadPartNumber = "5158430"
                            Case "Spiced Walnut"
                                wheatStrawDeadPartNumber = "5158440"
                            Case "Cherry"
                                wheatStrawDeadPartNumber = "5158450"
                            Case Else
                                wheatStrawDeadPartNumber = "5158460"
                        End Select
                End Select
            Case "Craftsman"
                Select Case panelGrain
                    Case "Fir"
                        Select Case interiorCoreColor
                            Case "Red Wheat"
                                wheatStrawDeadPartNumber = "5158280"
                            Case "Sunset Oak"
                                wheatStrawDeadPartNumber = "5158290"
                            Case "Light Oak 998"
                                wheatStrawDeadPartNumber = "5158300"
                            Case "Spiced Walnut"
                                wheatStrawDeadPartNumber = "5158310"
                            Case "Cherry"
                                wheatStrawDeadPartNumber = "5158320"
                            Case Else
                                wheatStrawDeadPartNumber = "5158330"
                        End Select
                End Select
            Case "Rustic"
                Select Case panelGrain
                    Case "Mahogany"
                        Select Case interiorCoreColor
                            Case "Red Wheat"
                                wheatStrawDeadPartNumber = "5158340"
                            Case "Sunset Oak"
                                wheatStrawDeadPartNumber = "5158350"
                            Case "Light Oak 998"
                                wheatStrawDeadPartNumber = "5158360"
                            Case "Spiced Walnut"
                                wheatStrawDeadPartNumber = "5158370"
                            Case "Cherry"
                                wheatStrawDeadPartNumber = "5158380"
                            Case Else
                                wheatStrawDeadPartNumber = "5158390"
                        End Select
                End Select
            Case "Deluxe"
                Select Case panelGrain
                    Case "Oak"
                        'Oak core - "woodgrain" basecoat
                        Select Case interiorCoreColor
                            Case "Red Wheat"
                                wheatStrawDeadPartNumber = "5158220"
                            Case "Sunset Oak"
                                wheatStrawDeadPartNumber = "5158230"
                            Case "Light Oak 998"
                                wheatStrawDeadPartNumber = "5158240"
                            Case "Spiced Walnut"
                                wheatStrawDeadPartNumber = "5158250"
                            Case "Cherry"
                                wheatStrawDeadPartNumber = "5158260"
                            Case Else
                                wheatStrawDeadPartNumber = "5158270"
                        End Select
                    Case "Fir"
                        'Fir Core - Smooth basecoat
                        Select Case interiorCoreColor
                            Case "Red Wheat"
                                wheatStrawDeadPartNumber = "5158160"
                            Case "Sunset Oak"
                                wheatStrawDeadPartNumber = "5158170"
                            Case "Light Oak 998"
                                wheatStrawDeadPartNumber = "5158180"
                            Case "Spiced Walnut"
                                wheatStrawDeadPartNumber = "5158190"
                            Case "Cherry"
                                wheatStrawDeadPartNumber = "5158200"
                            Case Else
                                wheatStrawDeadPartNumber = "5158210"
                        End Select
                    Case "Cherry and Mahogany"
                        Select Case interiorCoreColor
                            Case "Red Wheat"
                                wheatStrawDeadPartNumber = "5158100"
                            Case "Sunset Oak"
                                wheatStrawDeadPartNumber = "5158110"
                            Case "Light Oak 998"
                                wheatStrawDeadPartNumber = "5158120"
                            Case "Spiced Walnut"
                                wheatStrawDeadPartNumber = "5158130"
                            Case "Cherry"
                                wheatStrawDeadPartNumber = "5158140"
                            Case Else
                                wheatStrawDeadPartNumber = "5158150"
                        End Select

                End Select
        End Select
        Return wheatStrawDeadPartNumber
    End Function
    ''' <summary>
    ''' Returns the number of glass lites for a fiberglass panel as a Single, or 0 when no attribute
    ''' row gives a numeric count. It reads the panel answers, splits Nominal Size into a width and
    ''' a three-character height, and narrows some widths. It then builds a LIKE query on the
    ''' Attributes table and reads the count from the third "::" field of Attr3.
    ''' </summary>
    Private Function GetNumberOfGlassForFiberglassPanel(ByVal oWindow As AWindow) As Single
        Dim iFiberglassGlassQty As Single = 0
        Dim oPanelDetailsRow As DataRow = Nothing
        Dim oPanelDetailsDataTable As DataTable = Nothing
        Dim sFiberglassAttr3 As String = ""
        ' Evaluated once and used only for the early return below.
        Dim bIsCGImyQ As Boolean = CSSharedFunctions.CC_IsCGImyQ(oWindow)
        Dim sFiberglassPanelMaterial As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material")
        Dim sFiberglassGrain As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Grain")
        Dim sFiberglassPanelType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Type")
        Dim sNominalSize As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size")
        Dim sPanelWidth As String
        Dim sPanelHeight As String
        Dim sGlassType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel with Glass")
        Dim sGlassDesign As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Decorative Glass Design")
        Dim sPanelStyle As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style")
        sPanelWidth = ""
        sPanelHeight = ""

        'v7.0.30.1 Bug #5846 - Door - 1 Lite Panel Over Pet Portal SKU Setup
        If bIsCGImyQ = True AndAlso sPanelStyle = "1 Lite Over Pet Portal" Then
            iFiberglassGlassQty = 1
            Return iFiberglassGlassQty
        End If

        ' Nominal Size is read as the width, one separator character, then a three-character
        ' height, so the width is everything except the last four characters. With "3-0 6-8" the
        ' width is "3-0" and the height starts at index 4, giving "6-8". A four-character width
        ' such as "2-10 6-8" shifts the height to index 5. A value too short for these offsets,
        ' such as an empty answer, makes Substring throw.
        If sNominalSize.Contains("2-10") = False Then
            sPanelWidth = sNominalSize.Substring(0, sNominalSize.Length - 4)
            sPanelHeight = sNominalSize.Substring(4, 3)
        Else
            sPanelWidth = sNominalSize.Substring(0, sNominalSize.Length - 4)
            sPanelHeight = sNominalSize.Substring(5, 3)
        End If
        ' Maps the listed widths to a narrower width before the lookup: for example, "6-0" becomes
        ' "3-0", and both "4-4" and "4-8" become "2-4". Any other width, including "2-10" from the
        ' branch above, is used unchanged.
        Select Case sPanelWidth
            Case "4-0"
                sPanelWidth = "2-0"
            Case "4-4", "4-8"
                sPanelWidth = "2-4"
            Case "5-0"
                sPanelWidth = "2-6"
            Case "5-4"
                sPanelWidth = "2-8"
            Case "5-8"
                sPanelWidth = "2-10"
            Case "6-0"
                sPanelWidth = "3-0"
            Case "7-0"
                sPanelWidth = "3-6"
        End Select
        ' Each answer sits inside a LIKE pattern with its single quotes doubled, so it stays
        ' within the quoted literal, and the % wildcards let each "a::b" pair match anywhere in
        ' its column. In Attr3, the wildcard between design and height allows other "::" fields,
        ' such as the count, to sit between them.
        Dim sSqlStatement As String = "SELECT Attr3 FROM Attributes WHERE "
        sSqlStatement &= "Attr1 like '%" & Replace(sFiberglassPanelMaterial, "'", "''") & "::" & Replace(sFiberglassGrain, "'", "''") & "%'"
        sSqlStatement &= " AND Attr2 like '%" & Replace(sFiberglassPanelType, "'", "''") & "::" & Replace(sPanelWidth, "'", "''") & "%'"
        sSqlStatement &= " AND Attr3 like '%" & Replace(sGlassType, "'", "''") & "::" & Replace(sGlassDesign, "'", "''") & "%::" & Replace(sPanelHeight, "'", "''") & "%'"
        sSqlStatement &= " AND AttrValue like '%" & Replace(sPanelStyle, "'", "''") & "%'"
        sSqlStatement &= " AND GroupID = 359"
        ' The loop below needs a table back from this call, even an empty one, because it reads
        ' Rows without a check.
        FillAttributeDataset(sSqlStatement, oPanelDetailsDataTable)

        ' When several rows match, each overwrites the previous one, so only the last row's Attr3
        ' is used; with no rows the value stays empty and the count stays 0.
        For Each oPanelDetailsRow In oPanelDetailsDataTable.Rows
            sFiberglassAttr3 = oPanelDetailsRow("Attr3").ToString
        Next

        ' Takes index 2, the third field, and uses it only when it parses as a number. For
        ' example, an Attr3 of "Glass::Design::2::6-8" yields 2, while an empty Attr3 has fewer
        ' than three fields and leaves 0.
        Dim astrArrayAttr3() As String = Split(sFiberglassAttr3, "::")
        If UBound(astrArrayAttr3) >= 2 Then
            Dim sGlassQty As String = astrArrayAttr3.GetValue(2)
            If IsNumeric(sGlassQty) Then
                iFiberglassGlassQty = CSng(sGlassQty)
            End If
        End If

        Return iFiberglassGlassQty
    End Function

    ''' <summary>
    ''' Adds the fixed part "DoorUnit-BradedorSupply", built with 1 and flagged SpecialOrder, to the
    ''' unit assembly regardless of the window's answers.
    ''' </summary>
    Private Sub CreateBOMParts_SteelDoorUnits(ByVal oWindow As AWindow, ByVal oUnitAssembly As MultilevelBom)
        'v6.3.432.1 - Bug #4456                      
        Dim oPart As New MultilevelBomPart("DoorUnit-BradedorSupply", 1)
        oPart.SpecialOrder = True
        oUnitAssembly.Parts.Add(oPart)
    End Sub

#End Region

#Region "Add Panel Label Instruction"
    ''' <summary>
    ''' Adds at most one "Panel Label" instruction to the panel assembly. A regular panel is
    ''' labelled only when its name equals the label that GetPanelLabelValueForSlabSubUnits computes
    ''' from the slab. For example, slab "Left Slab" yields "Panel 1", so assembly "Panel 1" gets
    ''' "Panel 1" and assembly "Panel 2" gets nothing. An "Astragal" assembly instead copies the
    ''' label of the card-layer panel whose name equals the computed value.
    ''' </summary>
    Private Sub AddPanelLabelInstruction(ByVal oWindow As AWindow, ByVal oSlab As AWindow, ByVal oPanelAssembly As MultilevelBom)

        Dim oInstruction As MultilevelBomInstruction = Nothing

        ' Relies on the Instructions indexer returning Nothing for a name it does not hold; an
        ' existing label ends the method before any lookup is done.
        If oPanelAssembly.Instructions("Panel Label") IsNot Nothing Then 'TVFI6263: suppressing any redundant panel label instructions already existing on extra panels
            Exit Sub
        End If
        ' Starts with an empty value; if Value is still empty at the end, nothing is added.
        oInstruction = New MultilevelBomInstruction("Panel Label", "")
        Dim sSubUnitName_Slab As String = GetPanelLabelValueForSlabSubUnits(oWindow, oSlab, oPanelAssembly)
        Dim sPanelName As String = oPanelAssembly.Name
        ' "Astragal" is tested first, so an astragal assembly never takes the generic label. The
        ' second Case compares against the computed label at run time, not against a constant.
        Select Case sPanelName
            Case "Astragal" 'Astragal added based on centerline persepctive.. so no panel label instruction
            Case sSubUnitName_Slab
                'generic panel label based on the slab name if no explicit astragal is on that line
                oInstruction.Value = sSubUnitName_Slab
        End Select

        ' Only astragal assemblies get a second chance here; other panels whose name differs from
        ' the computed label end without a label.
        If oInstruction.Value = "" Then 'If No Panel Label instruction exists for card based on the Slabs of unit. 
            If sPanelName = "Astragal" Then 'For adjacent card layer, Panel Label instruction needs to be brought from Card Layer
                ' The first entry of MultiLevelBom is cast to an ArrayList of card-layer panel
                ' assemblies. The search stops at the first name match even when that panel has no
                ' label, which leaves Value empty.
                For Each oCardPanelAssy As MultilevelBom In CType(oWindow.MultiLevelBom.Item(0), ArrayList) 'getting all the panels from CardLayer
                    If oCardPanelAssy.Name = sSubUnitName_Slab Then
                        If oCardPanelAssy.Instructions("Panel Label") IsNot Nothing Then 'adding "Panel Label" instruction from Card Layer
                            oInstruction.Value = oCardPanelAssy.Instructions("Panel Label").Value
                        End If
                        Exit For
                    End If
                Next
            End If
        End If

        ' Adds only a non-empty label, and only if the assembly still has none.
        If oInstruction.Value <> "" And oPanelAssembly.Instructions(oInstruction.Name) Is Nothing Then
            oPanelAssembly.Instructions.Add(oInstruction)
        End If
    End Sub
#End Region

#Region "Add Sash Hinging Assembly Level Instruction - Teutonic"
    ''' <summary>
    ''' Sets the "Sash Hinging" instruction for one assembly from the Hinging answer. Simple codes
    ''' map directly to Left, Right or Hopper for any product. Every other code is resolved only for
    ''' the three door product names, and then by the assembly's name, so the same code yields
    ''' different values on different sashes. For example, "FAFR" gives "Fixed" on "Sash - Left",
    ''' "Active Right" on "Sash - Center" and "Fixed" on "Sash - Right".
    ''' </summary>
    Private Sub AddSashHingingInstruction_Teutonic(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        Dim sAssemblyLevel As String = oAssembly.Name
        Dim sHingeOption As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
        ' Declared without a value, so it stays Nothing when no branch matches, as with an unknown
        ' code, a product outside the three doors, or an assembly name the inner Select does not
        ' list. In those cases it is passed on as Nothing.
        Dim sSashHingeInstructionValue As String
        Dim sProductName As String

        Select Case sHingeOption
            Case "TNL", "SMTNL", "IL"
                sSashHingeInstructionValue = "Left"
            Case "TNR", "SMTNR", "IR"
                sSashHingeInstructionValue = "Right"
            Case "VH"
                sSashHingeInstructionValue = "Hopper"
            Case Else  'Include all Special Doors hinging instruction
                ' The product name is fetched only in this branch, after the direct codes have
                ' failed to match.
                sProductName = CustomString("ReturnWindowProductName", Nothing, oWindow)
                If sProductName = "Tilt-Slide Door" Or sProductName = "Swinging Door" Or sProductName = "Entrance Door" Then
                    Select Case sHingeOption
                        Case "S"
                            sSashHingeInstructionValue = "Stationary"
                        Case "AF"
                            Select Case sAssemblyLevel
                                Case "Sash - Left"
                                    sSashHingeInstructionValue = "Active Right"
                                Case "Sash - Right"
                                    sSashHingeInstructionValue = "Fixed"
                            End Select
                        Case "FA"
                            Select Case sAssemblyLevel
                                Case "Sash - Left"
                                    sSashHingeInstructionValue = "Fixed"
                                Case "Sash - Right"
                                    sSashHingeInstructionValue = "Active Left"
                            End Select
                        Case "FAFR"
                            Select Case sAssemblyLevel
                                Case "Sash - Left"
                                    sSashHingeInstructionValue = "Fixed"
                                Case "Sash - Center"
                                    sSashHingeInstructionValue = "Active Right"
                                Case "Sash - Right"
                                    sSashHingeInstructionValue = "Fixed"
                            End Select
                        Case "FAFL"
                            Select Case sAssemblyLevel
                                Case "Sash - Left"
                                    sSashHingeInstructionValue = "Fixed"
                                Case "Sash - Center"
                                    sSashHingeInstructionValue = "Active Left"
                                Case "Sash - Right"
                                    sSashHingeInstructionValue = "Fixed"
                            End Select
                        Case "AFFR"
                            Select Case sAssemblyLevel
                                Case "Sash - Left"
                                    sSashHingeInstructionValue = "Active Right"
                                Case "Sash - Center"
                                    sSashHingeInstructionValue = "Fixed"
                                Case "Sash - Right"
                                    sSashHingeInstructionValue = "Fixed"
                            End Select
                        Case "FFAL"
                            Select Case sAssemblyLevel
                                Case "Sash - Left"
                                    sSashHingeInstructionValue = "Fixed"
                                Case "Sash - Center"
                                    sSashHingeInstructionValue = "Fixed"
                                Case "Sash - Right"
                                    sSashHingeInstructionValue = "Active Left"
                            End Select
                        ' "FAAFL" and "FAAFR" give the same values for all four assembly names.
                        Case "FAAFL"
                            Select Case sAssemblyLevel
                                Case "Sash - Left"
                                    sSashHingeInstructionValue = "Fixed"
                                Case "Sash - Center/Left"
                                    sSashHingeInstructionValue = "Active Left"
                                Case "Sash - Center/Right"
                                    sSashHingeInstructionValue = "Active Right"
                                Case "Sash - Right"
                                    sSashHingeInstructionValue = "Fixed"
                            End Select
                        Case "FAAFR"
                            Select Case sAssemblyLevel
                                Case "Sash - Left"
                                    sSashHingeInstructionValue = "Fixed"
                                Case "Sash - Center/Left"
                                    sSashHingeInstructionValue = "Active Left"
                                Case "Sash - Center/Right"
                                    sSashHingeInstructionValue = "Active Right"
                                Case "Sash - Right"
                                    sSashHingeInstructionValue = "Fixed"
                            End Select
                            'TKT-000441 :- Hinging Labels for International Doors
                        Case "L"
                            sSashHingeInstructionValue = "Left"
                        Case "R"
                            sSashHingeInstructionValue = "Right"
                        ' "AL" matches assemblies named "Panel 1" and "Panel 2", while "AR"
                        ' matches "Sash - Left" and "Sash - Right"; any other assembly name leaves
                        ' the value Nothing.
                        Case "AL"
                            Select Case sAssemblyLevel
                                Case "Panel 1"
                                    sSashHingeInstructionValue = "Primary Left"
                                Case "Panel 2"
                                    sSashHingeInstructionValue = "Secondary Right"
                            End Select
                        Case "AR"
                            Select Case sAssemblyLevel
                                Case "Sash - Left"
                                    sSashHingeInstructionValue = "Secondary Left"
                                Case "Sash - Right"
                                    sSashHingeInstructionValue = "Primary Right"
                            End Select
                    End Select
                End If
        End Select
        ' Called for every hinge code, including those that left the value unset.
        AddNewAssembyInstruction(oAssembly, "Sash Hinging", sSashHingeInstructionValue)
    End Sub

#End Region
#Region "Get Panel Label Value"
    ''' <summary>
    ''' Returns the label a panel assembly should carry, given the slab sub-unit the BOM runs on;
    ''' "-" means no label was determined. For ordinary panels, the slab's SubUnitName decides the
    ''' label, partly by product type. For an "Astragal" assembly on folding or multi-slide units,
    ''' the label is copied from the card-layer panel at the computed position.
    ''' </summary>
    Private Function GetPanelLabelValueForSlabSubUnits(ByVal oWindow As AWindow, ByVal oSlab As AWindow, ByVal oPanelAssembly As MultilevelBom) As String
        ' The "-" default also stays when the slab name is recognized but the product type matches
        ' no branch, for example "Center Slab" on anything other than MultiSlide3.
        Dim sSubUnitName_Slab As String = "-"
        Dim sSubUnitName_Panel As String = ""
        'Slab is the unit on which BOM is being run)
        'Panel is the panel assembly on which we are going to define the Panel Label instruction

        Dim sSlabName As String = oSlab.SubUnitName
        sSubUnitName_Panel = oPanelAssembly.Name

        Dim bIsMultislide_Flag As Boolean = CSSharedFunctions.CC_IsMultiSlide(oWindow)
        Dim bIsSlidingDoor_Flag As Boolean = CSSharedFunctions.CC_IsSlidingDoor(oWindow)
        Select Case sSubUnitName_Panel
            Case "Astragal" 'Single Astragal Label will be generated on Centerline perspective
            Case Else
                Select Case sSlabName 'Slab is the unit on which BOM is being run you define the Panel Label instruction
                    Case "Slab" 'Single Lite EQ/PVC doors
                        ' Both the series name and the transom check must hold for "Sash"; every
                        ' other plain "Slab" becomes "Panel 1".
                        If oWindow.SeriesName = "VistaLuxe Collection" And (CSSharedFunctions.CC_IsSwingingDoorTransom(oWindow)) Then
                            'v7.2.31.3 - Bug #6892 - ClearView Transom sub unit will have a panel label of 'Sash' - For VistaLuxe collection only
                            'Because of Single item nomenclature - VistaLuxe CLASSIC CLEARView Swinging Door Each Panel ... panel label "SASH"
                            sSubUnitName_Slab = "Sash"
                        Else
                            sSubUnitName_Slab = "Panel 1"
                        End If


                    ' "Slab 1" is caught here, before the generic rule below, and always gives
                    ' "Panel 1" whatever the panel's name.
                    Case "Left Slab", "Left Glass", "Slab 1" 'VF 40 Left Slab Frame/ Left Slab Sash / Left Glass
                        sSubUnitName_Slab = "Panel 1"
                    ' The right-hand slab gets the highest panel number for its multi-slide
                    ' product type, counting the double-hung variants; other product types keep
                    ' "-".
                    Case "Right Slab", "Right Glass" 'Teutonic - Bi-directional DOUBLE ACTIVE Except VF
                        If oWindow.ProductType = WeltaRia.ProductTypes.MultiSlide2 Or oWindow.ProductType = WeltaRia.ProductTypes.MultiSlide2_DoubleHung Then
                            sSubUnitName_Slab = "Panel 2"
                        ElseIf oWindow.ProductType = WeltaRia.ProductTypes.MultiSlide3 Or oWindow.ProductType = WeltaRia.ProductTypes.MultiSlide3_DoubleHung Then
                            sSubUnitName_Slab = "Panel 3"
                        ElseIf oWindow.ProductType = WeltaRia.ProductTypes.MultiSlide4 Or oWindow.ProductType = WeltaRia.ProductTypes.MultiSlide4_DoubleHung Then
                            sSubUnitName_Slab = "Panel 4"
                        End If
                    Case "Center Slab"
                        If oWindow.ProductType = WeltaRia.ProductTypes.MultiSlide3 Then
                            sSubUnitName_Slab = "Panel 2"
                        End If
                    Case "Left Center Slab"
                        If oWindow.ProductType = WeltaRia.ProductTypes.MultiSlide4 Then
                            sSubUnitName_Slab = "Panel 2"
                        End If
                    Case "Right Center Slab"
                        If oWindow.ProductType = WeltaRia.ProductTypes.MultiSlide4 Then
                            sSubUnitName_Slab = "Panel 3"
                        End If
                    Case Else
                        ' A panel named "Panel n" matches either a slab named "Slab n" or a slab
                        ' with the same name. For instance, "Panel 3" on slab "Slab 3" gives
                        ' "Panel 3", while "Panel 2" on "Slab 3" keeps "-". A panel name without
                        ' "Panel " is returned as is, since both inner branches assign it.
                        If sSubUnitName_Panel.Contains("Panel ") Then
                            If sSubUnitName_Panel.Replace("Panel ", "Slab ") = sSlabName Then
                                sSubUnitName_Slab = sSubUnitName_Panel
                            ElseIf sSubUnitName_Panel = sSlabName Then  'We need to handle custom slabs name for customer
                                sSubUnitName_Slab = sSubUnitName_Panel
                            End If
                        Else
                            If sSubUnitName_Panel = sSlabName Then
                                'We need to handle custom slabs name for customer
                                sSubUnitName_Slab = sSubUnitName_Panel
                            Else
                                sSubUnitName_Slab = sSubUnitName_Panel
                            End If
                        End If
                End Select
        End Select

        ' Runs after the Select, and only for an "Astragal" assembly on a folding or multi-slide
        ' unit; any other astragal keeps "-".
        If sSubUnitName_Panel = "Astragal" AndAlso (CSSharedFunctions.CC_IsFoldingDoorOrWindow(oWindow) Or CSSharedFunctions.CC_IsMultiSlide(oWindow)) Then  'Jira List #13 - Nomeclature revision for Frame/Sash/    'Vista product for Centerline Panel
            Dim LeftPanelQty As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Left Panels")
            Dim RightPanelQty As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Right Panels")
            Dim sPrimaryPanel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Primary Panel")
            ' An empty left count on a multi-slide unit makes the custom value library supply both
            ' counts, replacing any right count already read.
            If bIsMultislide_Flag AndAlso LeftPanelQty.Length = 0 Then
                LeftPanelQty = CallCustomValueLibrary("ReturnMultiSlideDoor_NumberOfLeftPanels", oWindow.ParentCommon, oWindow)
                RightPanelQty = CallCustomValueLibrary("ReturnMultiSlideDoor_NumberOfRightPanels", oWindow.ParentCommon, oWindow)
            End If
            ' Both counts must be numeric and above zero, so a unit with panels on one side only
            ' keeps "-".
            If IsNumeric(LeftPanelQty) And IsNumeric(RightPanelQty) Then
                If CInt(LeftPanelQty) > 0 And CInt(RightPanelQty) > 0 Then 'Only in case when we have Right and Left Panels.. Not for any SINGLE slide
                    ' iPanel starts at the left count and moves up by one when the primary panel
                    ' answer contains "Left", or when there is no primary answer and the left
                    ' count is 1, 3, 5 or 7. For example, 2 left and 2 right panels with a primary
                    ' answer containing "Left" give "Panel 3". With no primary answer, 3 left
                    ' panels give "Panel 4" and 2 give "Panel 2". A primary answer without "Left"
                    ' keeps the left count.
                    Dim iPanel As Integer = CInt(LeftPanelQty)
                    If sPrimaryPanel.Contains("Left") Then
                        iPanel += 1 'coz we have Astragal on inner Left Panel
                    ElseIf sPrimaryPanel = "" Then 'For Multislide Window/ Door
                        Select Case CInt(LeftPanelQty)
                            Case 1, 3, 5, 7 'Beyond 7 Not configurable currently
                                'After Left Panels, "gap" should be the first Astragal location or Center Astragal
                                iPanel += 1
                        End Select
                    End If
                    ' Stops at the first "Panel n" match; if that panel has no label yet, "-" is
                    ' returned.
                    For Each oCardPanelAssy As MultilevelBom In oWindow.MultiLevelBom.Item(0) 'getting all the panels from CardLayer
                        If oCardPanelAssy.Name = "Panel " & iPanel Then 'the Astragal Panel would be based on the ACTIVE panel existing on the centerline
                            If oCardPanelAssy.Instructions("Panel Label") IsNot Nothing Then
                                sSubUnitName_Slab = oCardPanelAssy.Instructions("Panel Label").Value
                            End If
                            Exit For
                        End If
                    Next
                End If
            End If
        End If

        Return sSubUnitName_Slab
    End Function
#End Region


End Class
