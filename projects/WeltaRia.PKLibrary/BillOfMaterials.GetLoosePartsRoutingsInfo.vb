' Works out, for one assembly in a multilevel bill of materials, how its loose parts are routed:
' whether the loose assembly runs and which departments it ships from. GetLoosePartsRoutingsInfo
' creates one MilenixLoosePartsRoutingsInfo and passes it by reference to a fixed series of
' helpers, each of which sets its own property on it. The helpers read configurator answers from
' the first window of Common, the component being routed. They use oMainCommon's first window for
' unit-level checks, such as the shape of the windows in its sub-mull group.
Option Explicit On

Imports System.Math
Imports System.String
Imports System.Data.SqlClient
Imports TormeVex
Imports WeltaRia.PKLibrary.Common
Partial Public Class BillOfMaterials
    Inherits WeltaRia.PKLibrary.GeneratedScript_BillOfMaterials

#Region " Private Functions "
#Region " GetLoosePartsRoutingsInfo "
    ''' <summary>
    ''' Builds the routing result by running each department helper in turn on one shared info
    ''' object. Each helper writes a separate property, so the returned object carries every
    ''' decision made for this assembly.
    ''' </summary>
    Private Function GetLoosePartsRoutingsInfo(ByVal oMainCommon As VSACommon, ByVal Common As VSACommon, ByVal oAssembly As CommonLibrary.MultilevelBom) As MilenixLoosePartsRoutingsInfo
        Dim oLPRInfo As New MilenixLoosePartsRoutingsInfo
        GetLoosePartsRoutingsInfo_RunLooseAssembly(oMainCommon, Common, oAssembly, oLPRInfo)
        GetLoosePartsRoutingsInfo_ShipFromRadiusDirectsetDepartment(oMainCommon, Common, oAssembly, oLPRInfo)
        GetLoosePartsRoutingsInfo_ShipFromRadiusDoorsDepartment(oMainCommon, Common, oAssembly, oLPRInfo)
        GetLoosePartsRoutingsInfo_ShipFromDoorShopDepartment(oMainCommon, Common, oAssembly, oLPRInfo)
        GetLoosePartsRoutingsInfo_ShipFromDoorSillsDepartment(oMainCommon, Common, oAssembly, oLPRInfo)
        GetLoosePartsRoutingsInfo_ShipFromDoubleHungDepartment(oMainCommon, Common, oAssembly, oLPRInfo)
        GetLoosePartsRoutingsInfo_ShipFromCasementDepartment(oMainCommon, Common, oAssembly, oLPRInfo)
        Return oLPRInfo
    End Function
    ''' <summary>
    ''' Starts from running the loose assembly and applies a list of exclusion rules. A rule can
    ''' only set the flag to False and nothing sets it back to True, so the order of the rules does
    ''' not change the outcome.
    ''' </summary>
    Private Sub GetLoosePartsRoutingsInfo_RunLooseAssembly(ByVal oMainCommon As VSACommon, _
                                                           ByVal Common As VSACommon, _
                                                           ByVal oAssembly As CommonLibrary.MultilevelBom, _
                                                           ByRef oLPRInfo As MilenixLoosePartsRoutingsInfo)
        Dim bRunLooseAssembly As Boolean = True

        'get window values
        Dim sUnitProductCode As String = ""
        Dim sPartType As String = ""
        Dim sProductCode As String = ""
        Dim bSpecialOrderItem As Boolean = False
        Dim sCustomerResponse As String = ""
        Dim pk_Err As String
        ' When Common has no windows these answers stay empty strings. Rules keyed on the assembly
        ' name still apply, but rules on part type or unit type, such as "Saddle Only", can never
        ' match.
        If Common.Windows.Count > 0 Then
            sUnitProductCode = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Unit Type", True, pk_Err)
            sPartType = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Component Part Type", True, pk_Err)
            ' Falls back to the replacement component part type when the regular part type
            ' question has no answer.
            If sPartType = "" Then
                sPartType = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Replacement Component Part Type", True, pk_Err)
            End If
            sProductCode = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Component Part", True, pk_Err)
            If CSSharedFunctions.CC_IsSpecialOrderItem(Common.Windows(0)) Then
                bSpecialOrderItem = True
            End If
            sCustomerResponse = GetQuestionCurrentBackEndValue(Common.Windows(0), "Part", "Purchase", True, pk_Err)
        End If 'Common.Windows.Count > 0
        Dim sCommonProductCode As String = Common.ProductCode
        ' A missing product code becomes an empty string so that the Contains calls and the Select
        ' Case below work on a value.
        If sCommonProductCode Is Nothing Then sCommonProductCode = ""

        'Cutstock fob loose assembly but k170 needs it this common assembly

        'execute routings
        If oAssembly.Name = "Loose Jambs" And GetInstructionValues(oAssembly.Instructions("Production Line")) = "MultiSlide Door Assembly" Then bRunLooseAssembly = False
        ' This check uses the main unit's window, not the component's, so every Pivot Hardware
        ' Kit, Job Box or PDL Bars under such a unit is excluded.
        If oMainCommon.Windows.Count > 0 AndAlso CSSharedFunctions.CC_IsVistaLuxeAL(oMainCommon.Windows(0)) Then
            If oAssembly.Name = "Pivot Hardware Kit" Or oAssembly.Name = "Job Box" Or oAssembly.Name = "PDL Bars" Then
                bRunLooseAssembly = False
            End If
        End If

        ' Glass is excluded here only when the component has no window. When it has one, the APU
        ' rules below exclude glass instead.
        If oAssembly.Name = "Glass" And Common.Windows.Count = 0 Then bRunLooseAssembly = False
        If oAssembly.Name = "Loose Component Parts" Then
            If sPartType = "Sash Components" AndAlso (sProductCode = "Panel Astragal" Or sProductCode = "Astragal Margin Cover") Then bRunLooseAssembly = False
        End If
        If sPartType = "Saddle Only" Then bRunLooseAssembly = False
        ' A special-order item is dropped only when the customer answered "Yes" to the Purchase
        ' question.
        If bSpecialOrderItem AndAlso sCustomerResponse = "Yes" Then bRunLooseAssembly = False
        If oAssembly.Name = "Cutstock" Then bRunLooseAssembly = False
        If Common.Windows.Count > 0 AndAlso CSSharedFunctions.CC_IsOtherShape(Common.Windows(0)) Then bRunLooseAssembly = False
        ' Excludes panel components that have no part type. For example, "Door Panel 3" with an
        ' empty part type is excluded, while "Panel Stay Kit" is not.
        If Common IsNot Nothing AndAlso sCommonProductCode.Contains("Panel") AndAlso Not sCommonProductCode.Contains("Panel Stay") AndAlso sPartType.Length = 0 Then bRunLooseAssembly = False
        If oAssembly.Name = "Jambliner" OrElse oAssembly.Name.StartsWith("Grille") OrElse oAssembly.Name.Contains("Wood Removable") OrElse oAssembly.Name = "Slider Window Tracks" Then bRunLooseAssembly = False
        'eliminations for APU
        If Common.Windows.Count <> 0 Then
            If oAssembly.Name = "Storm Window Combination" Or sUnitProductCode = "Combination Only" Then bRunLooseAssembly = False
            If oAssembly.Name = "Glass" Or sUnitProductCode = "Glass Only" Then bRunLooseAssembly = False
        End If

        ' Exact matches only; a product code listed here turns the flag off whatever the earlier
        ' rules decided.
        Select Case sCommonProductCode
            Case "Screen", "Screen 2", "Screen with Astragal", "Frame", "Operating Panel", "Operating Panel with Astragal", _
                "Stationary Panel", "Stationary Panel LH", "Stationary Panel RH", "Panel 1", "Panel 2", "Panel 3", "Panel 4", _
                "Door Panel 1", "Door Panel 2", "Door Panel 3", "Door Panel 4", "Door Panel 5", "Door Panel 6", "Door Panel 7", _
                "Door Panel 8", "Door Panel 9", "Door Panel 10", "Door Panel 11", "Door Panel 12", "Door Panel 13", "Door Panel 14", _
                "Door Panel 15", "Door Panel 16", "Door Panel 17", "Door Panel 18", "Bottom Sash", "Top Sash", _
                "Removable Grille", "Operating Grille 1", "Operating Grille 2", "Stationary Grille 1", "Stationary Grille 2", _
                "Grille 1", "Grille 2", "Grille 3", "Grille 4", "Grille 5", "Grille 6", "Grille 7", "Grille 8", "Grille 9", _
                "Grille 10", "Grille 11", "Grille 12", "Grille 13", "Grille 14", "Grille 15", "Grille 16", "Grille 17", "Grille 18", _
                "Stationary Grille", "Active Grille", "Accessory Pack", "Right Sash", "Left Sash", "Left Glass", "Right Glass", _
                "Right/Center Sash", "Left/Center Sash", "Left/Center Glass", "Right/Center Glass", "Center Sash", _
                "Center Glass", "Center Grille", "Right/Center Grille", "Left/Center Grille", "Left Grille", "Right Grille"
                bRunLooseAssembly = False
        End Select

        oLPRInfo.RunLooseAssembly = bRunLooseAssembly
    End Sub
#End Region
#Region " GetLoosePartsRoutingsInfo_ShipFromRadiusDirectsetDepartment "
    ''' <summary>
    ''' Starts from not shipping from the radius/direct set department. Once the unit passes the
    ''' sub-mull group check, the department can be switched on by casing/mull route codes,
    ''' component kits, glazing bead kits, radius extrusions or radius wood parts.
    ''' </summary>
    Private Sub GetLoosePartsRoutingsInfo_ShipFromRadiusDirectsetDepartment(ByVal oMainCommon As VSACommon, ByVal Common As VSACommon, ByVal oAssembly As CommonLibrary.MultilevelBom, ByRef oLPRInfo As MilenixLoosePartsRoutingsInfo)
        Dim bShipRadiusDirectsetDepartment As Boolean = False

        'get window values
        Dim sUnit As String = ""
        Dim sPartType As String = ""
        Dim sWindowFinishedDpt As String = ""
        Dim bExteriorCasingInteriorCasingMull As Boolean = False
        Dim bRadiusGeometric As Boolean = False
        Dim bStandAloneWoodPart As Boolean = False
        Dim pk_Err As String
        If Common.Windows.Count > 0 Then
            sUnit = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Unit Type", True, pk_Err)
            sPartType = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Component Part Type", True, pk_Err)
            If sPartType = "" Then
                sPartType = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Replacement Component Part Type", True, pk_Err)
            End If
            sWindowFinishedDpt = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Component Part", True, pk_Err)
            ' bRadiusGeometric is set from the stand-alone aluminum extrusion check and later
            ' combined with the assembly's Radius instruction.
            bRadiusGeometric = CSSharedFunctions.CC_IsStandAloneComponentPartsAluminumExtrusion(Common.Windows(0))
            bStandAloneWoodPart = CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(Common.Windows(0))
        End If 'Common.Windows.Count > 0
        Dim sCommonProductCode As String = Common.ProductCode
        If sCommonProductCode Is Nothing Then sCommonProductCode = ""

        'NOTE: Don't need to check for panel - we don't have any common for a panel.
        Dim bThisUnitComponentParts As Boolean = True
        'Radius for Radius/Geometric Unit Only
        If oMainCommon IsNot Nothing AndAlso oMainCommon.Windows.Count > 0 Then
            ' bThisUnitComponentParts stays True only if every window in the main window's
            ' sub-mull group is geometric with a corner on its right or left side. The first
            ' window that fails clears it and ends the loop. For example, two geometric
            ' corner-side windows keep it True, but adding one rectangular window makes it False.
            ' With no group or no main window it stays True.
            Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oMainCommon.Windows(0))
            If oSMG IsNot Nothing Then
                For Each oIndividualWindow As AWindow In oSMG.WIDs
                    If oIndividualWindow.Shape = WindowTypes.Geometric Then
                        If CSSharedFunctions.CC_IsCornerOnRightSide(oIndividualWindow) OrElse CSSharedFunctions.CC_IsCornerOnLeftSide(oIndividualWindow) Then
                            Continue For
                        End If
                    End If
                    bThisUnitComponentParts = False
                    Exit For
                Next 'oIndividualWindow
            End If 'oSMG Is Nothing
        End If 'oMainCommon.Windows.Count > 0

        ' When the group check failed, the flag remains False whatever the assembly is.
        If bThisUnitComponentParts Then

            'Include all exterior/interior casing and mulls in the assembly.
            If oAssembly.Name.Contains("Extension Jamb") Or _
                oAssembly.Name.Contains("Exterior Casing") Or _
                oAssembly.Name.Contains("Back Band") Or _
                oAssembly.Name.Contains("Sill Nosing") Or _
                oAssembly.Name.Contains("Mull") Or _
                oAssembly.Name.Contains("Corner Accessories") Or _
                oAssembly.Name.Contains("Corner Post Kit") Or _
                sCommonProductCode = "Corner Kit" Or _
                sCommonProductCode = "Corner Post Kit" Or _
                sCommonProductCode = "Corner Glazing Kit" Or _
                sCommonProductCode = "Vinyl Accessories" Or _
                oAssembly.Name.Contains("Interior Casing") Or _
                oAssembly.Name = "Jamb Cover" Or _
                oAssembly.Name = "Filler" Then
                ' Field mull hardware and field mull steel are kept out of the casing and mull
                ' rule even when their assembly name matches.
                If (sCommonProductCode <> "Field Mull Hardware") And _
                (Not sCommonProductCode.Contains("Field Mull Steel")) Then
                    ' Without a radius/direct set route code or releasing view, a casing or mull
                    ' assembly still ships from here when the part type is "Component Part Kit".
                    ' With one of them, it ships whatever the part type is.
                    If Not (BOM_CheckRouteCodeExist(oAssembly, "Bradedor Radius and Direct Set Assembly") Or BOM_CheckRouteCodeExist(oAssembly, "Bradedor Radius and Direct Set Master") Or GetInstructionValues(oAssembly.Instructions("Releasing View")) = "2066W - Radius and Direct Sets") Then
                        If sPartType = "Component Part Kit" Then
                            bShipRadiusDirectsetDepartment = True
                        End If
                    Else
                        bShipRadiusDirectsetDepartment = True
                    End If
                End If
            Else
                ' Assemblies outside the casing and mull list need both the "Component Part Kit"
                ' part type and a radius/direct set route code or releasing view.
                If sPartType = "Component Part Kit" And (BOM_CheckRouteCodeExist(oAssembly, "Bradedor Radius and Direct Set Assembly") Or BOM_CheckRouteCodeExist(oAssembly, "Bradedor Radius and Direct Set Master") Or GetInstructionValues(oAssembly.Instructions("Releasing View")) = "2066W - Radius and Direct Sets") Then
                    bShipRadiusDirectsetDepartment = True
                End If
            End If

            ' Glazing bead component kits ship from this department whichever assembly they belong
            ' to. The Component Part answer is held in sWindowFinishedDpt.
            If bThisUnitComponentParts AndAlso sPartType = "Component Part Kit" AndAlso sWindowFinishedDpt.Contains("Glazing Bead") Then
                bShipRadiusDirectsetDepartment = True
            End If

            ' A stand-alone aluminum extrusion ships here only when the assembly's Radius
            ' instruction is "Yes".
            If bRadiusGeometric AndAlso GetInstructionValues(oAssembly.Instructions("Radius")) = "Yes" Then
                bShipRadiusDirectsetDepartment = True
            End If

            If bStandAloneWoodPart Then
                ' bStandAloneWoodPart can only be True when it was set inside the window-count
                ' check, so Windows(0) exists here.
                If GetQuestionCurrentBackEndValue(Common.Windows(0), "Component Parts", "For Radius/Geometric Unit", True, pk_Err) = "Yes" Then
                    bShipRadiusDirectsetDepartment = True
                End If
            End If

        End If

        ' Written unconditionally, so this helper's result replaces any earlier value of the
        ' property.
        oLPRInfo.ShipFromRadiusDirectSetDepartment = bShipRadiusDirectsetDepartment
    End Sub
#End Region
#Region " GetLoosePartsRoutingsInfo_ShipFromRadiusDoorsDepartment "
    ''' <summary>
    ''' Uses the same sub-mull group check and the same casing and mull name list as the
    ''' radius/direct set rule. There is no part-type path here: the assembly ships from radius
    ''' doors only through the radius door route codes or releasing view.
    ''' </summary>
    Private Sub GetLoosePartsRoutingsInfo_ShipFromRadiusDoorsDepartment(ByVal oMainCommon As VSACommon, ByVal Common As VSACommon, ByVal oAssembly As CommonLibrary.MultilevelBom, ByRef oLPRInfo As MilenixLoosePartsRoutingsInfo)
        Dim bShipRadiusDoorsDepartment As Boolean = False

        'get window values
        Dim sPartType As String = ""
        If Common.Windows.Count > 0 Then
            sPartType = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Unit Type")
        End If 'Common.Windows.Count > 0
        Dim sCommonProductCode As String = Common.ProductCode
        If sCommonProductCode Is Nothing Then sCommonProductCode = ""

        'NOTE: Don't need to check for panel - we don't have any common for a panel.
        Dim bThisUnitComponentParts As Boolean = True
        'Radius for Radius/Geometric Unit Only
        If oMainCommon IsNot Nothing AndAlso oMainCommon.Windows.Count > 0 Then
            ' Same test as in the radius/direct set helper: any window that is not a geometric
            ' corner-side window makes the unit ineligible.
            Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oMainCommon.Windows(0))
            If oSMG IsNot Nothing Then
                For Each oIndividualWindow As AWindow In oSMG.WIDs
                    If oIndividualWindow.Shape = WindowTypes.Geometric Then
                        If CSSharedFunctions.CC_IsCornerOnRightSide(oIndividualWindow) OrElse CSSharedFunctions.CC_IsCornerOnLeftSide(oIndividualWindow) Then
                            Continue For
                        End If
                    End If
                    bThisUnitComponentParts = False
                    Exit For
                Next 'oIndividualWindow
            End If 'oSMG Is Nothing
        End If 'oMainCommon.Windows.Count > 0
        ' When the group check failed, the flag remains False.
        If bThisUnitComponentParts Then
            'Include all exterior/interior casing and mulls in the assembly.
            If oAssembly.Name.Contains("Extension Jamb") Or _
                oAssembly.Name.Contains("Exterior Casing") Or _
                oAssembly.Name.Contains("Back Band") Or _
                oAssembly.Name.Contains("Sill Nosing") Or _
                oAssembly.Name.Contains("Mull") Or _
                oAssembly.Name.Contains("Corner Accessories") Or _
                oAssembly.Name.Contains("Corner Post Kit") Or _
                sCommonProductCode = "Corner Kit" Or sCommonProductCode = "Corner Post Kit" Or _
                sCommonProductCode = "Corner Glazing Kit" Or _
                sCommonProductCode = "Vinyl Accessories" Or _
                oAssembly.Name.Contains("Interior Casing") Or _
                oAssembly.Name = "Jamb Cover" Or _
                oAssembly.Name = "Filler" Then
                ' Field mull hardware and field mull steel never ship from radius doors through
                ' this rule.
                If (sCommonProductCode <> "Field Mull Hardware") And _
                (Not sCommonProductCode.Contains("Field Mull Steel")) Then
                    ' Any one of the two radius door route codes or the radius doors releasing
                    ' view is enough.
                    If BOM_CheckRouteCodeExist(oAssembly, "Bradedor Radius Door Assembly") Or BOM_CheckRouteCodeExist(oAssembly, "Bradedor Radius Door Master") Or GetInstructionValues(oAssembly.Instructions("Releasing View")) = "2103W - Bradedor Radius Doors" Then
                        bShipRadiusDoorsDepartment = True
                    End If
                End If
            End If

        End If

        oLPRInfo.ShipFromRadiusDoorsDepartment = bShipRadiusDoorsDepartment
    End Sub
#End Region
#Region " GetLoosePartsRoutingsInfo_ShipFromDoorShopDepartment "
    ''' <summary>
    ''' Unlike the other helpers, this one looks only at the main unit's first window and ignores
    ''' both the assembly and Common.
    ''' </summary>
    Private Sub GetLoosePartsRoutingsInfo_ShipFromDoorShopDepartment(ByVal oMainCommon As VSACommon, _
                                                                     ByVal Common As VSACommon, _
                                                                     ByVal oAssembly As CommonLibrary.MultilevelBom, _
                                                                     ByRef oLPRInfo As MilenixLoosePartsRoutingsInfo)

        Dim bShipDoorShopDepartment As Boolean = False
        Dim bIsStandAlonePanelInsert As Boolean = False
        ' Checking the window count first keeps Windows(0) from being read on an empty list. With
        ' no main windows the flag stays False.
        If oMainCommon.Windows.Count > 0 AndAlso CSSharedFunctions.CC_IsStandAloneComponentPartsPanelInsert(oMainCommon.Windows(0)) Then
            bIsStandAlonePanelInsert = True
        End If
        ' The door shop flag is true exactly when the main unit is a stand-alone panel insert, so
        ' every assembly under such a unit ships from the door shop.
        oLPRInfo.ShipFromDoorShopDepartment = bIsStandAlonePanelInsert
    End Sub
#End Region

#End Region

End Class
