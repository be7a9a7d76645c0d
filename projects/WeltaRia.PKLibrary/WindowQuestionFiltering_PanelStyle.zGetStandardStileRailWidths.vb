' Maps a rail or stile sub unit to the back-end name of a preset answer on one of its dimensions.
' zGetStandardStileRailWidths climbs to the outermost window and asks one of the zOffsets
' functions for a nominal width. That width is a fraction string, or a number for intermediate
' rail locations. It then subtracts panel sticking and scans the dimension's answers for an equal
' FloatValue. The zOffsets functions choose widths from the unit's current answers (model, panel
' style, sash material, construction, operation, hinging, sill) and CC_ product checks, and the
' first true branch wins. An empty string from them means no standard width and skips the sticking
' deduction.
#Region "Imports"

Imports System
Imports System.Windows.Forms
Imports ZALDETIA.Components.RenderControl
Imports ZALDETIA.Components.RenderControl.FormatAndAlign
Imports ZALDETIA.Components.RenderControl.RenderGroupProperties
Imports ZALDETIA.ComponentsCommon
Imports TormeVex
Imports TormeVex.ErrorHandling
Imports TormeVex.GeneralConversions
Imports TormeVex.GeneralMath
Imports TormeVex.GeneralEnumerations
Imports ZALDETIA.Interface
Imports WeltaRia
Imports WeltaRia.Answer
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports WeltaRia.PKLibrary.CommonConstants
Imports WeltaRia.DimensionEnums
Imports WeltaRia.Dimension
Imports WeltaRia.ExpressionDictionary
Imports WeltaRia.ExpressionFormat
Imports WeltaRia.ParadigmPlusEnums
Imports WeltaRia.ParadigmPlusStructures
Imports WeltaRia.PricedItem
Imports WeltaRia.PricedItemKind
Imports WeltaRia.ProductModel
Imports WeltaRia.Rab
Imports WeltaRia.StockStrings
Imports WeltaRia.VSACommon
Imports WeltaRia.VSAEnumerations
Imports WeltaRia.WinkwareUtilities
Imports System.Drawing
#End Region
Partial Public Class WindowQuestionFiltering_PanelStyle
    Inherits VSAPKLibrary

#Region "Helper Functions"
    ''' <summary>
    ''' Returns the BackendName of the first answer on oSubUnit's strDimensionName dimension whose
    ''' FloatValue equals the computed width. Answers whose BackendName contains "Standard" or
    ''' "Answer" are skipped. The result is "" when the dimension is missing or no answer qualifies.
    ''' oSubUnit supplies the type, name and answers; oSlab is only passed through to the offset
    ''' functions.
    ''' </summary>
    Private Function zGetStandardStileRailWidths(ByVal SourceWindow As AWindow, ByVal oSlab As AWindow, ByVal oSubUnit As AWindow, ByVal strDimensionName As String) As String
        Dim backEndName As String = ""

        'Variable Declarations
        Dim oParent As Window = SourceWindow
        ' Walks ParentWindow links up to the outermost window, which the offset functions read
        ' unit-level answers from. Each step uses DirectCast, so a parent that is not a Window
        ' throws InvalidCastException.
        While oParent.ParentWindow IsNot Nothing
            oParent = DirectCast(oParent.ParentWindow, Window)
        End While
        Dim strFractionalStileRailWidth As String = ""
        Dim sngStileRailWidth As Single = 0
        Dim sngStandardStileRailWidth As Single
        Dim oStandardStileRailWidth As Answer

        'Get the General Standard Stile Rail Width
        Select Case oSubUnit.SubUnitType.ToString
            Case "Rail"
                strFractionalStileRailWidth = zOffsetsRails(SourceWindow, oParent, oSubUnit.SubUnitName)
            Case "Stile"
                strFractionalStileRailWidth = zOffsetsStiles(SourceWindow, oParent, oSlab, oSubUnit, oSubUnit.SubUnitName)
            Case "IntermediateRail"
                ' The dimension name decides what is computed for an intermediate rail. A width
                ' comes back as a fraction string, while the two location dimensions return a
                ' Single directly. Any other dimension name leaves both unset.
                If strDimensionName = "Intermediate Rail Width" Then
                    strFractionalStileRailWidth = zOffsetsIntermediateRails(SourceWindow, oParent, oSlab, oSubUnit.SubUnitName)
                ElseIf strDimensionName = "Intermediate Rail Location" Then
                    ' These two branches set only sngStileRailWidth. strFractionalStileRailWidth
                    ' stays "", so the location is compared below as it is.
                    sngStileRailWidth = zOffsetsIntermediateRailLocations(SourceWindow, oParent, oSlab, oSubUnit.SubUnitName)
                ElseIf strDimensionName = "Intermediate Rail Location from Bottom of Slab" Then
                    sngStileRailWidth = zOffsetsIntermediateRailLocationsFromBottomOfSlab(SourceWindow, oParent, oSlab, oSubUnit.SubUnitName)
                End If
            Case "IntermediateStile"
                strFractionalStileRailWidth = zOffsetsIntermediateStiles(SourceWindow, oParent, oSlab, oSubUnit.SubUnitName)
        End Select
        ' Seeds the result with the location, or 0, before any fraction string is applied.
        sngStandardStileRailWidth = sngStileRailWidth
        ' An empty offset, from sliding doors, modified intermediates or unmatched names, skips
        ' the sticking deduction. The width then stays 0, or the rail location, and only an answer
        ' with that FloatValue can match.
        If strFractionalStileRailWidth <> "" Then
            ' Example: with a rail string "4 17/32", Frac2Num gives 4.53125. If
            ' GetSRPanelStickingWidth returned 0.25, the standard width would be 4.28125. For an
            ' intermediate member the sticking comes off twice, so "4 1/2" becomes 4.0.
            sngStandardStileRailWidth = CommonConstants.Frac2Num(strFractionalStileRailWidth) - GetSRPanelStickingWidth(SourceWindow)
            If oSubUnit.SubUnitType.ToString.Contains("Intermediate") Then 'If this is an intermediate rail or stile the width needs to be adjusted for the sticking on either side of it.
                sngStandardStileRailWidth -= GetSRPanelStickingWidth(SourceWindow)
            End If
        End If

        'Loop through the rail or stile's PreHung Rail/Stile Width dimension answers
        If oSubUnit.Dimensions(strDimensionName) IsNot Nothing Then
            For Each oStandardStileRailWidth In oSubUnit.Dimensions(strDimensionName).Answers
                ' Matching goes through CommonConstants.SinglesAreEqual rather than =. The And
                ' operators do not short-circuit, so BackendName is read for every answer. Exit
                ' For keeps the earliest qualifying answer when several share a value.
                If CommonConstants.SinglesAreEqual(sngStandardStileRailWidth, oStandardStileRailWidth.FloatValue) And Not oStandardStileRailWidth.BackendName.Contains("Standard") And Not oStandardStileRailWidth.BackendName.Contains("Answer") Then
                    backEndName = oStandardStileRailWidth.BackendName
                    Exit For
                End If
            Next
        End If
        Return backEndName
    End Function

#End Region

#Region "Dimension Offset Values"

    ''' <summary>
    ''' Returns the nominal head or sill rail width as a fraction string, or "" for sliding doors
    ''' and for any other rail name. Model, panel style, material and construction come from the
    ''' outermost window, while operation and sill come from SourceWindow. The product checks read
    ''' either window, and branches are tested top to bottom.
    ''' </summary>
    Private Function zOffsetsRails(ByVal SourceWindow As AWindow, ByVal oParent As AWindow, ByVal WhichRail As String) As String

        Dim strValue As String = ""

        'Check For Vista Luxe
        Dim strModel As String = CommonConstants.GetQuestionCurrentBackEndValue(oParent, "Unit", "Model", True)
        'Check for Doors
        Dim strPanelStyle As String = CommonConstants.GetQuestionCurrentBackEndValue(oParent, "Unit", "Panel Style", True)
        'Get Window Info
        Dim strSashMaterial As String = CommonConstants.GetQuestionCurrentBackEndValue(oParent, "Unit", "Sash Material", True)
        Dim strSashConstruction As String = CommonConstants.GetQuestionCurrentBackEndValue(oParent, "Unit", "Sash Construction", True)
        Dim strOperation As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True)
        Dim strDoorSill As String = CustomString("GetDoorSillFromWindowOrWrap", Nothing, SourceWindow)
        Dim lookForExactWidth As Boolean
        Dim folding As Boolean
        Dim pricedAsDoor As Boolean = CC_IsFoldingWindowPricedAsDoor(oParent)
        Dim foldingDoor As Boolean = CC_IsFoldingDoor(oParent)
        Dim rollforming As Boolean = CC_IsRollforming(oParent)
        Dim multislide As Boolean = CC_IsMultiSlide(oParent)
        Dim slidingdoor As Boolean = CC_IsSlidingDoor(SourceWindow)
        Dim commercialdoor As Boolean = CC_IsCommercialDoor(SourceWindow)
        Dim vistaLuxe As Boolean = CC_IsVistaLuxe(oParent)
        Dim vivante As Boolean = CC_IsVivante(oParent)
        Dim pivotdoor As Boolean = CC_IsPivotDoor(SourceWindow)
        Dim isVistaLuxeAL As Boolean = CC_IsVistaLuxeAL(SourceWindow)
        Dim isComp As Boolean = CC_IsComplementaryProducts(oParent) 'TIR 256436

        'Get Selected Rail From DimensionName and Enter Value
        Select Case WhichRail
            ' Order decides the result for units that pass several checks. For example, a sliding
            ' door returns "" even when the material tests further down would also hold.
            Case "Head Rail"
                If vivante Then
                    strValue = "4"
                    lookForExactWidth = False
                ElseIf slidingdoor Then
                    strValue = ""          'House doesn't care at this point.   Shared.  Absolutely nothing.
                    lookForExactWidth = False
                ElseIf vistaLuxe Then
                    If CC_IsPivotDoor(SourceWindow) Then
                        strValue = "5"     ' 2532, 2832 Vista Luxe AL Pivot Door TIR 152219
                    Else
                        strValue = "3"
                    End If
                    lookForExactWidth = False
                ElseIf multislide Then
                    strValue = "4 17/32"
                    lookForExactWidth = False
                ElseIf strModel = "Craftsman" Then
                    strValue = "4 1/2"
                ElseIf foldingDoor Then
                    If strSashMaterial = "Extruded" Then
                        strValue = "2 53/64"
                        lookForExactWidth = False
                    Else
                        strValue = "3"
                        lookForExactWidth = False
                    End If
                ElseIf strSashMaterial = "Wood" And strPanelStyle <> "Full Lite" And Not strSashConstruction.Contains("Fixed") _
                And Not (strPanelStyle = "1 Lite Over 1 Lite" And strSashConstruction = "") Then
                    strValue = "4 9/16"
                    lookForExactWidth = False
                ElseIf pivotdoor And isVistaLuxeAL = False Then
                    strValue = "6"
                    lookForExactWidth = False
                Else
                    strValue = "4 17/32"
                    lookForExactWidth = True
                End If

            ' The sill rail uses its own branch order. Inside the first product family's branch,
            ' exterior doors are tested before multi-slide, folding and pivot units.
            Case "Sill Rail"
                If vivante Then
                    strValue = "6"
                    lookForExactWidth = False
                ElseIf slidingdoor Then
                    strValue = ""
                    lookForExactWidth = False
                ElseIf vistaLuxe Then
                    If CC_IsExteriorDoor(oParent) Then
                        ' And binds tighter than Or here. Every "Outswing" unit therefore takes 5,
                        ' while "Inswing" takes 5 only with an "ADA-compliant" sill text or "No
                        ' Sill".
                        If strOperation = "Outswing" Or strOperation = "Inswing" And (strDoorSill.Contains("ADA-compliant") Or strDoorSill = "No Sill") Then
                            strValue = "5"
                            lookForExactWidth = True
                        ElseIf isComp Then
                            strValue = "5 3/8" ' TIR 257254 Half U&T (5.375 vs 5.438)
                        Else
                            strValue = "5 7/16"
                            lookForExactWidth = True
                        End If
                    ElseIf multislide Or foldingDoor Then
                        strValue = "5"
                        lookForExactWidth = False
                    ElseIf CC_IsPivotDoor(SourceWindow) Then
                        strValue = "5"          ' 2532, 2832 Vista Luxe AL Pivot Door TIR 152219
                        lookForExactWidth = False
                    Else
                        strValue = "3"
                        lookForExactWidth = False
                    End If
                ElseIf multislide Then
                    strValue = "7 9/16"
                    lookForExactWidth = True
                ElseIf foldingDoor Then
                    If strSashMaterial = "Extruded" Then
                        strValue = "2 53/64"
                        lookForExactWidth = False
                    Else
                        strValue = "3"
                        lookForExactWidth = False
                    End If
                ElseIf commercialdoor Then             ' Luxe Commercial
                    strValue = "12 5/8"
                    lookForExactWidth = True
                Else
                    strValue = "7 9/16"
                    lookForExactWidth = True
                End If

        End Select

        ' A rail name other than "Head Rail" or "Sill Rail" leaves strValue as "".
        Return strValue

    End Function

    ''' <summary>
    ''' Returns the nominal width of a left, right or numbered intermediate stile as a fraction
    ''' string. For most unit kinds it also trims 1/32 and adds the lock stile offset. Unlike
    ''' zOffsetsRails, the product checks and model read SourceWindow, and complementary units are
    ''' detected by comparing BaseProductType directly.
    ''' </summary>
    Private Function zOffsetsStiles(ByVal SourceWindow As AWindow, ByVal oParent As AWindow, ByVal oSlab As AWindow, ByVal oSubUnit As AWindow, ByVal WhichStile As String) As String
        Dim sngVal As Single
        Dim StrVal As String = ""
        Dim oSubWindow As Window
        Dim strDecimal As String
        Dim strValue As String

        'Check For Vista Luxe
        Dim strModel As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        'Check for Doors
        Dim strPanelStyle As String = CommonConstants.GetQuestionCurrentBackEndValue(oParent, "Unit", "Panel Style", True)
        'Get Window Info
        Dim strSashMaterial As String = CommonConstants.GetQuestionCurrentBackEndValue(oParent, "Unit", "Sash Material", True)
        Dim strSashConstruction As String = CommonConstants.GetQuestionCurrentBackEndValue(oParent, "Unit", "Sash Construction", True)
        Dim strOperation As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True)
        Dim strHinging As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)
        Dim lookForExactWidth As Boolean
        Dim strDoorSill As String = CustomString("GetDoorSillFromWindowOrWrap", Nothing, SourceWindow)

        Dim folding As Boolean = CC_IsFoldingWindow(SourceWindow)
        Dim foldingDoor As Boolean = CC_IsFoldingDoor(SourceWindow)
        Dim multislide As Boolean = CC_IsMultiSlide(SourceWindow)
        Dim slidingdoor As Boolean = CC_IsSlidingDoor(SourceWindow)
        Dim vistaLuxe As Boolean = CC_IsVistaLuxe(SourceWindow)
        Dim vistaLuxeAL As Boolean = CC_IsVistaLuxeAL(SourceWindow)
        Dim vivante As Boolean = CC_IsVivante(SourceWindow)
        Dim pivotDoor As Boolean = CC_IsPivotDoor(SourceWindow)
        Dim isComp As Boolean = (SourceWindow.BaseProductType = ProductTypes.Complementary)
        Dim StickingAndBoxHinging As String = ""
        Dim oPriceItem As Window

        ' A complementary unit with no hinging answer gets one "S" per sub unit of the outermost
        ' window, so three sub units give "SSS". A window with no sub units leaves the hinging as
        ' "".
        If isComp And strHinging = "" Then
            ' sub-hinging for rollform comp door is total of panel count. E.g. 2-panel = "SS", 3-panel = "SSS")
            For Each oPriceItem In oParent.SubUnits
                strHinging += "S"
            Next
        End If

        'Get Selected Stile From DimensionName and Enter Value
        Select Case WhichStile
            ' Both outer stiles share one table. Hinging "SDLT" is tested before the folding,
            ' model and pivot checks, so it overrides them.
            Case "Left Stile", "Right Stile"
                If vivante Then
                    StrVal = "4"
                    lookForExactWidth = False
                ElseIf slidingdoor Then
                    StrVal = ""
                    lookForExactWidth = False
                ElseIf vistaLuxe Then
                    If pivotDoor Then
                        StrVal = "5"            ' 2532, 2832 Vista Luxe AL Pivot Door TIR 152219
                    Else
                        StrVal = "3"
                    End If
                    lookForExactWidth = False
                ElseIf multislide Then
                    StrVal = "4 17/32"
                    lookForExactWidth = False
                ElseIf strHinging = "SDLT" Then
                    StrVal = "2 5/8"
                ElseIf foldingDoor Then
                    If strSashMaterial = "Extruded" Then
                        StrVal = "2 53/64"
                        lookForExactWidth = False
                    Else
                        StrVal = "3"
                        lookForExactWidth = False
                    End If
                ElseIf strModel = "Craftsman" Then
                    StrVal = "5 7/16"
                ElseIf pivotDoor And Not vistaLuxeAL Then
                    StrVal = "6"
                    lookForExactWidth = False
                Else
                    StrVal = "4 9/16"
                    lookForExactWidth = True
                End If
            ' The four numbered intermediate stiles all take 3 1/4. Any other name leaves StrVal
            ' as "".
            Case "Intermediate Stile 1"
                StrVal = "3 1/4"
                lookForExactWidth = True
            Case "Intermediate Stile 2"
                StrVal = "3 1/4"
                lookForExactWidth = True
            Case "Intermediate Stile 3"
                StrVal = "3 1/4"
                lookForExactWidth = True
            Case "Intermediate Stile 4"
                StrVal = "3 1/4"
                lookForExactWidth = True
        End Select

        'Enter Dimension Value
        Dim dblValue As Double

        ' Sliding, folding-door, multi-slide and pivot units, and units passing the last model
        ' check, keep the nominal string unchanged. All other units are converted to a number,
        ' adjusted and converted back, so the caller gets a fraction string in both cases.
        If Not slidingdoor And Not foldingDoor And Not multislide And Not pivotDoor And Not vivante Then

            dblValue = CommonConstants.Frac2Num(StrVal)

            ' And binds tighter than Or. The 1/32 comes off when the material is not Wood, or when
            ' the panel style, model and construction pass and the style is not "1 Lite Over 1
            ' Lite" with an empty construction, or when a term on the last line holds. Example: "4
            ' 9/16" is 4.5625, and minus 0.03125 it becomes 4.53125.
            If (strSashMaterial <> "Wood" Or ((strPanelStyle <> "Full Lite") And (strModel <> "Craftsman") And (Not strSashConstruction.Contains("Fixed"))) _
            And Not (strPanelStyle = "1 Lite Over 1 Lite" And strSashConstruction = "")) _
            Or (strModel = "Craftsman" OrElse pivotDoor Or strHinging = "SDLT") Then
                dblValue -= 1 / 32
            End If

            ' The sub unit's lock stile offset is added after the trim. With an offset of 0, the
            ' example stays 4.53125 before ConvertDecimalToFraction turns it back into text.
            dblValue += GetSRLockStileOffset(oSubUnit)

            StrVal = ConvertDecimalToFraction(dblValue)

        End If

        Return StrVal

    End Function

    ''' <summary>
    ''' Returns the nominal intermediate rail width as a fraction or decimal string. The model,
    ''' panel style and material come from SourceWindow, while the product checks and the modify
    ''' dimension come from the outermost window. A "" result makes the caller skip the sticking
    ''' deduction and compare against 0.
    ''' </summary>
    Private Function zOffsetsIntermediateRails(ByVal SourceWindow As AWindow, ByVal oParent As AWindow, ByVal oSlab As AWindow, ByVal WhichIntermediateRail As String) As String
        Dim lookForExactWidth As Boolean
        Dim StrVal As String = ""

        'Check For Vista Luxe
        Dim strModel As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        'Check for Doors
        Dim strPanelStyle As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True)
        'Get Window Info
        Dim strSashMaterial As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
        Dim vistaLuxe As Boolean = CC_IsVistaLuxe(oParent)
        Dim vivante As Boolean = CC_IsVivante(oParent)

        Dim oDimension As WeltaRia.Dimension
        Dim strModifyRailsStilesAnswer As String = ""
        oDimension = oParent.Dimensions("Modify Intermediate Rails")
        ' The dimension counts only when it is visible and has a current answer, so a hidden
        ' dimension is ignored even if it holds an answer.
        If Not oDimension Is Nothing Then
            If oDimension.Visible AndAlso oDimension.CurrentAnswer IsNot Nothing Then
                strModifyRailsStilesAnswer = oDimension.CurrentAnswerBackendName
            End If
        End If

        ' Any backend answer other than "" or "No" blanks the width, so modified intermediate
        ' rails have no standard value.
        If strModifyRailsStilesAnswer <> "" And strModifyRailsStilesAnswer <> "No" Then
            StrVal = ""

        Else

            'Get Selected Rail From DimensionName and Enter Value
            Select Case WhichIntermediateRail
                Case "Intermediate Rail 1"
                    If vivante Then
                        StrVal = "4"
                    ElseIf vistaLuxe Then
                        StrVal = "3"
                    ElseIf strModel = "Craftsman" Then
                        StrVal = "7 1/2"
                    ElseIf strPanelStyle.Contains("- 4-5/8"" Cross Rail") Then
                        StrVal = "4 5/8"
                    ElseIf strPanelStyle.Contains("- 8"" Cross Rail") Then
                        ' This value is written in decimal form rather than as a fraction. The
                        ' caller passes it to Frac2Num like the fraction strings.
                        StrVal = "8.0"
                    ElseIf strPanelStyle = "8 Panels" Then
                        If strSashMaterial = "Extruded" Then
                            StrVal = "4 5/8"
                        Else
                            StrVal = "4 1/2"
                        End If
                    ElseIf strSashMaterial = "Wood" Then
                        StrVal = "8.0"
                    ElseIf strSashMaterial = "Extruded" Then
                        ' If no earlier test holds and the material is neither Wood nor Extruded,
                        ' StrVal stays "", and the caller then skips the deduction.
                        StrVal = "8.0"
                    End If
                    lookForExactWidth = True
                ' Intermediate rails 2 and 3 share one table: the two product checks first, then 4
                ' 1/2 for Wood and 4 5/8 for Extruded.
                Case "Intermediate Rail 2"
                    If vivante Then
                        StrVal = "4"
                    ElseIf vistaLuxe Then
                        StrVal = "3"
                    ElseIf strSashMaterial = "Wood" Then
                        StrVal = "4 1/2"
                    ElseIf strSashMaterial = "Extruded" Then
                        StrVal = "4 5/8"
                    End If
                    lookForExactWidth = True
                Case "Intermediate Rail 3"
                    If vivante Then
                        StrVal = "4"
                    ElseIf vistaLuxe Then
                        StrVal = "3"
                    ElseIf strSashMaterial = "Wood" Then
                        StrVal = "4 1/2"
                    ElseIf strSashMaterial = "Extruded" Then
                        StrVal = "4 5/8"
                    End If
                    lookForExactWidth = True
            End Select
        End If
        ' Names other than "Intermediate Rail 1" to "Intermediate Rail 3" return "".
        Return StrVal
    End Function

    ''' <summary>
    ''' Follows the same pattern as zOffsetsIntermediateRails, but reads the "Modify Intermediate
    ''' Stiles" dimension. An answer other than "" or "No" there blanks the width.
    ''' </summary>
    Private Function zOffsetsIntermediateStiles(ByVal SourceWindow As AWindow, ByVal oParent As AWindow, ByVal oSlab As AWindow, ByVal WhichIntermediateStile As String) As String
        Dim lookForExactWidth As Boolean
        Dim StrVal As String = ""

        'Check For Vista Luxe
        Dim strModel As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        'Check for Doors
        Dim strPanelStyle As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True)
        'Get Window Info
        Dim strSashMaterial As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
        Dim vistaLuxe As Boolean = CC_IsVistaLuxe(oParent)
        Dim vivante As Boolean = CC_IsVivante(oParent)

        Dim oDimension As WeltaRia.Dimension
        Dim strModifyRailsStilesAnswer As String = ""
        oDimension = oParent.Dimensions("Modify Intermediate Stiles")
        If Not oDimension Is Nothing Then
            If oDimension.Visible AndAlso oDimension.CurrentAnswer IsNot Nothing Then
                strModifyRailsStilesAnswer = oDimension.CurrentAnswerBackendName
            End If
        End If
        If strModifyRailsStilesAnswer <> "" And strModifyRailsStilesAnswer <> "No" Then
            StrVal = ""

        Else

            'Get Selected Rail From DimensionName and Enter Value
            Select Case WhichIntermediateStile
                ' The four cases are identical, and any material other than Extruded falls to 4
                ' 1/2. Stiles 1 to 4 therefore always get a width unless modified, while any other
                ' name returns "".
                Case "Intermediate Stile 1"
                    If vivante Then
                        StrVal = "4"
                    ElseIf vistaLuxe Then
                        StrVal = "3"
                    ElseIf strSashMaterial = "Extruded" Then
                        StrVal = "4 5/8"
                    Else
                        StrVal = "4 1/2"
                    End If
                    lookForExactWidth = True
                Case "Intermediate Stile 2"
                    If vivante Then
                        StrVal = "4"
                    ElseIf vistaLuxe Then
                        StrVal = "3"
                    ElseIf strSashMaterial = "Extruded" Then
                        StrVal = "4 5/8"
                    Else
                        StrVal = "4 1/2"
                    End If
                    lookForExactWidth = True
                Case "Intermediate Stile 3"
                    If vivante Then
                        StrVal = "4"
                    ElseIf vistaLuxe Then
                        StrVal = "3"
                    ElseIf strSashMaterial = "Extruded" Then
                        StrVal = "4 5/8"
                    Else
                        StrVal = "4 1/2"
                    End If
                    lookForExactWidth = True
                Case "Intermediate Stile 4"
                    If vivante Then
                        StrVal = "4"
                    ElseIf vistaLuxe Then
                        StrVal = "3"
                    ElseIf strSashMaterial = "Extruded" Then
                        StrVal = "4 5/8"
                    Else
                        StrVal = "4 1/2"
                    End If
                    lookForExactWidth = True
            End Select
        End If
        Return StrVal
    End Function

#End Region

End Class
