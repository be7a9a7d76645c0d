' Works out the production location code for a wood product at one process step and returns it as
' a string, such as "130-Radius" or a code starting with "V". Answers are read from the
' product-level parent window. A unit ID comes from a library class function, called with an
' argument array built from the assembly name. Products outside two named series that are not in
' sash or glass production go through a table keyed on unit operation. The first named series, and
' sash or glass production, use frame style and hinging answers; the second series uses prefixed
' variants of the general table. Three final checks then overwrite the result in order, so the
' later ones win.
#Region " Imports "

Imports System
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports ZALDETIA.Language
Imports WeltaRia.CommonLibrary
Imports WeltaRia.CommonLibrary.Utility
Imports WeltaRia.PKLibrary.PKLicensing
Imports System.Reflection
Imports System.Windows.Forms
Imports WeltaRia.WindowClassLibrary


#End Region

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Apex Ordering"
#Region "Apex Keston"
    ''' <summary>
    ''' This function determines the Wood Locations for the Apex Utility
    ''' </summary>
    ''' 
    ''' <param name="Common">The Common object passed to this function from the utility.</param>
    ''' <param name="oWindow">The window passed from the utility.</param>
    ''' <param name="strAssemblyName">The name of the assembly which corresponds to the current process step.</param>
    ''' 
    ''' <returns>String: The designated location.</returns>
    ''' 
    Private Shared Function ReturnProductSequenceCode_Wood(ByVal Common As VSACommon, _
                                                           ByVal oWindow As Window, _
                                                           ByVal strAssemblyName As String) As Object

        Dim oFunctionArg() As Object '//This object will allow you to call Functions with arguments
        Dim oResult As Object        '//This object can be used to store result of that function
        ' Declared as Object so that one array can carry both the product window and a string,
        ' which together form the argument list for the library call.
        Dim Windows() As Object

#Region " General Attributes Needed (NO NEED TO CHANGE ANYTHING HERE...This code is executed once and the values are stored in variables for later access)"

        ' Every answer lookup goes through this product-level parent. The passed-in oWindow itself
        ' is read only for its SubUnitName, and only when the assembly is "Glass".
        Dim oProductWindow As Window = CType(GetParentWindow(oWindow, SubUnitTypes.ProductSubUnit), Window)

#End Region

#Region " Utility Specific Attribtes (MODIFY THE CODE BELOW TO RETURN THE PRODUCT SEQUENCE CODE)"

        'Returns the location of the product being ordered.

        Dim strLocationCode As String = ""

        '//Initialization Data for this line
        Dim strAcisModel As String = ""
        Dim strActivityCode As String = ""
        Dim strBaseModel As String = ""
        Dim strUnitID As String = ""
        Dim strProductLine As String = ""
        Dim strProductNumber As String = ""
        ' Holds the "Frame Style" answer, not a production line. It is assigned only on the
        ' frame-style path and drives the inner Select Case blocks there.
        Dim strProductionLine As String
        ' Assigned only for swinging door transoms on the frame-style path, where it chooses
        ' between the direct-set and sash-set tables.
        Dim strFrameType As String

        Dim strParadigmModelNumber As String = ""
        Dim strSeriesName As String = ""

        ' These are assigned nowhere in this function.
        Dim bolHandleAsCustomModel As Boolean
        Dim bolMyQ As Boolean
        Dim bolGeometricTube As Boolean
        Dim strCustomProcedureType As String
        Dim strItemSequence As String

        '// For the WindowProductName Function
        Dim strVistaValue As String = ""

        '//Temp Variables Used in Building the Product Code
        Dim strUnitOperation As String = ""
        ' Holds the "Model" answer. Later checks use exact equality or the case-sensitive
        ' Contains, so a model must include the substring exactly as written, for example "Push
        ' Out".
        Dim strProductName As String = ""
        Dim bolFieldService As Boolean
        Dim bolStandAlone As Boolean
        Dim bolSlidingUnit As Boolean
        Dim bolSashOrGlassProduction As Boolean
        Dim bolVivante As Boolean
        Dim bolRadiusHead As Boolean
        Dim bolGeometric As Boolean
        Dim bolVistaLuxe As Boolean
        Dim bolVistaLuxeSlidingWindow As Boolean
        Dim bolVistaLuxeSliding As Boolean
        Dim bolFSCExteriorDoor As Boolean
        Dim bolFSCSwingingDoorTransom As Boolean
        Dim bolFSCSlidingDoor As Boolean
        Dim bolFSCSlidingDoorTransom As Boolean
        Dim bolOtherShape As Boolean
        Dim bolRadiusInSquareOut As Boolean
        Dim bolCGIMyQ As Boolean

#End Region

#Region " Utility-Specific Code"

        strParadigmModelNumber = ""
        ' This is only the starting series. It is replaced from the component parts answers for
        ' the "Stand Alone Component Parts" assembly and again for stand-alone screens, and each
        ' series test reads whatever value was last assigned at that point.
        strSeriesName = oProductWindow.SeriesName.ToString
        ' The unit operation is the key for every Select Case below. An operation that matches no
        ' Case leaves strLocationCode as "" unless a final override applies.
        strUnitOperation = CustomString("ReturnWindowProductName", Nothing, oProductWindow)

        'The VistaValue might not be stored with the product. This code looks at the current
        'unit Type - UnitType

        strVistaValue = GetQuestionCurrentBackEndValue(oProductWindow, "Unit", "Unit Type", True)
        ' The order of assignment matters: a field service unit replaces the Unit Type answer with
        ' its Replacement Item answer, and the stand-alone glass check on the next line then
        ' overwrites either value.
        If CC_IsFieldService(oProductWindow) Then strVistaValue = GetQuestionCurrentBackEndValue(oProductWindow, "Unit", "Replacement Item", True)

        ' "Glass Only" forces "300-Loose Glass" at the very end whichever branch ran, unless the
        ' stand-alone screen or other-shape override comes after it.
        If CC_IsStandAloneComponentPartsGlass(oProductWindow) Then strVistaValue = "Glass Only"

        'determine if the assembly passed into this function is
        'stand alone component parts.  if so, change the vista
        'value and change the unit operation to be the value of
        'the selection made on component parts
        If strAssemblyName = "Stand Alone Component Parts" Then
            'unit operation is stored in component parts
            strSeriesName = GetQuestionCurrentBackEndValue(oProductWindow, "Component Parts", "Component Series", True)
            ' The next step removes the swing direction so that the operation matches the shared
            ' Case lists. For example, "Inswing Casement" becomes " Casement" after Replace and
            ' then "Casement" after Trim, so it reaches the casement case rather than the
            ' tilt-turn/inswing case.
            strUnitOperation = GetQuestionCurrentBackEndValue(oProductWindow, "Component Parts", "Unit Operation", True)

            'strip out inswing and outswing from the selection if there is one
            strUnitOperation = Trim(strUnitOperation.Replace("Inswing", "").Replace("Outswing", ""))
        End If

        ' Read once here, before any branch, so that every Contains and equality test on the model
        ' sees the same value.
        strProductName = GetQuestionCurrentBackEndValue(oProductWindow, "Unit", "Model", True)
        bolRadiusHead = CC_IsRadiusHead(oProductWindow)
        bolGeometric = CC_IsGeometric(oProductWindow)
        ' This holds only the series test for now; two lines below it is ANDed with the sliding
        ' window test, so it ends True only when both hold.
        bolVistaLuxeSliding = strSeriesName = "VistaLuxe Collection"
        ' Uses exact, case-sensitive matches against four operation strings. Or evaluates every
        ' comparison, which has no side effects here.
        bolVistaLuxeSlidingWindow = (strUnitOperation = "Single Sliding Window") Or (strUnitOperation = "Double Sliding Window") Or (strUnitOperation = "Triple Sliding Window") Or (strUnitOperation = "Quad Sliding Window")
        bolVistaLuxeSliding = bolVistaLuxeSliding And bolVistaLuxeSlidingWindow
        bolFSCExteriorDoor = CC_IsFSCExteriorDoor(oProductWindow)
        bolFSCSwingingDoorTransom = CC_IsFSCSwingingDoorTransom(oProductWindow)
        bolFSCSlidingDoor = CC_IsFSCSlidingDoor(oProductWindow)
        bolFSCSlidingDoorTransom = CC_IsFSCSlidingDoorTransom(oProductWindow)
        bolOtherShape = CC_IsOtherShape(oProductWindow)
        bolRadiusInSquareOut = CC_IsRadiusInSquareOut(oProductWindow)
        bolCGIMyQ = CC_IsCGImyQ(oProductWindow)
        ' Returning here skips the unit ID call and all later overrides, including loose glass,
        ' loose screen and other shape.
        If CC_IsVistaLuxeAL(oProductWindow) Then
            Return "???-VistaLuxe AL"
        End If

        '//Initializing the array with 2 elements
        ReDim Windows(1)
        ' Slot 0 carries the product window and slot 1 the sub-unit label. The label defaults to
        ' "Unit" and is replaced below according to the assembly.
        Windows(0) = oProductWindow
        Windows(1) = "Unit"

        '//Assigning Values to the Array
        'Then assign the last value as either "Unit" or Sash as per the call for ID Number
        If strAssemblyName = "Sash" Then
            ' The "Sash" assembly passes "Sash"; the "Glass" assembly is handled next.
            Windows(1) = "Sash"
        End If
        If strAssemblyName = "Glass" Then
            ' Only these two glass sub-unit names map to a sash label ("Top Sash" or "Bottom
            ' Sash"); any other glass sub-unit keeps "Unit".
            If oWindow.SubUnitName = "Upper Glass" Then
                Windows(1) = "Top Sash"
            ElseIf oWindow.SubUnitName = "Lower Glass" Then
                Windows(1) = "Bottom Sash"
            End If
        End If

        ' The returned value is stored as a string and compared later against assembly names such
        ' as "Radius and Direct Set Assembly", "Casement Assembly" and "Double Hung Assembly". The
        ' direct-set overrides and the transom routing in both general tables depend on it.
        strUnitID = oProductWindow.LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Units_Wood", Windows)

        ' Computed after the series-based flags above. The series replacement below therefore does
        ' not affect the sliding flag, but it does affect the branch tests that follow it.
        bolStandAlone = CC_IsStandAloneComponentPartsScreen(oProductWindow)

        'if it's a stand alone screen, set vista value appropriately

        If bolStandAlone Then
            strVistaValue = "Screen Only"
            strSeriesName = GetQuestionCurrentBackEndValue(oProductWindow, "Component Parts", "Component Series", True)
        End If

        ' In VB, And binds tighter than Or, so this is (CC_IsCGImyQ And (Sash Or Glass)) Or
        ' CC_IsCGImyQPanelOnly. For example, the "Unit" assembly with the panel-only check True
        ' gives True, while the same assembly with only CC_IsCGImyQ True gives False.
        bolSashOrGlassProduction = CC_IsCGImyQ(oProductWindow) And (strAssemblyName = "Sash" Or strAssemblyName = "Glass") Or CC_IsCGImyQPanelOnly(oProductWindow)

        ' bolVivante ends False only for a non-complementary product in one of the two named
        ' series. Every other series, and a complementary product in either named series, gives
        ' True and so uses the general table.
        If ((strSeriesName = "VistaLuxe Collection" Or (strSeriesName = "Vivante Windows and Doors")) AndAlso Not (CC_IsComplementaryProducts(oProductWindow))) Then
            bolVivante = False
        Else
            bolVivante = True
        End If

        ' The general table applies only when bolVivante is True and the product is not in sash or
        ' glass production. Otherwise control passes to the Else branch, which splits on the
        ' series again.
        If bolVivante And Not (bolSashOrGlassProduction) Then
            Select Case strUnitOperation '//VistaValue

                Case "Casement", "Awnings", "Casement/Awning Picture", "Casement/Awning Transom", "French Casement"

                    ' One named series uses "110"; every other series, including an empty one,
                    ' uses "100".
                    If strSeriesName = "Ultra Series" Then
                        strLocationCode = "110-Ultra Casements"
                    Else
                        strLocationCode = "100-Heritage Casements"
                    End If

                    '//Radius units and m23-out products get radius sets if ordered in a radius set series
                    If (bolRadiusHead Or bolGeometric Or ((strUnitID = "Radius and Direct Set Assembly") And bolRadiusInSquareOut)) Then
                        ' The radius test is checked before push out, so a radius push-out unit
                        ' gets "130-Radius". A unit in the direct-set assembly counts as radius
                        ' only when bolRadiusInSquareOut is also True.
                        strLocationCode = "130-Radius"
                    ElseIf strProductName.Contains("Push Out") Then
                        strLocationCode = "180-Push Out Casements"
                    End If

                    '//This takes care of any direct sets that are currently being thought of as casements..
                    If (((strUnitID = "Radius and Direct Set Assembly") And strLocationCode <> "130-Radius")) Then
                        ' Runs after the block above. For example, a unit whose unit ID is "Radius
                        ' and Direct Set Assembly", with no radius flags and a "Push Out" model,
                        ' first gets "180-Push Out Casements" and is then changed to "125-Direct
                        ' Sets".
                        strLocationCode = "125-Direct Sets"
                    End If

                Case "Tilt-Turn", "Inswing Casement", "Inswing French Casement", "Tilt-Turn Picture", "Tilt-Turn Transom"

                    strLocationCode = "190-Specialty Windows"
                    ' Radius or geometric units leave the specialty location for the radius
                    ' location; no direct-set override is applied in this case.
                    If (bolRadiusHead Or bolGeometric) Then
                        strLocationCode = "130-Radius"
                    End If

                Case "Double Hung", "Single Hung", "Pocket Window", "Sash Kits", "Double/Single Hung Studio", "Double/Single Hung Transom", "Double Hung Studio", "Double Hung Transom", "Single Hung Studio", "Single Hung Transom", "Sliders", "Double Slider", "Single Slider", "Triple Sliders", "Picture Sliders", "Single Sliding Window", "Double Sliding Window", "Triple Sliding Window", "Quad Sliding Window"

                    ' This is the default. The ElseIf chain below replaces it in priority order:
                    ' radius first, then the specific model names, then the sliding checks, then
                    ' loose sash. Only the first match applies.
                    strLocationCode = "200-Double Hung"

                    '//Check if the Double Hung is radius
                    If (bolRadiusHead Or bolGeometric Or (strUnitOperation = "Sliding Door Transom") Or ((strUnitID = "Radius and Direct Set Assembly") And bolRadiusInSquareOut)) Then
                        strLocationCode = "130-Radius"
                    ElseIf ((strProductName = "Old World Classic") Or strProductName.Contains("Magnum")) Then
                        strLocationCode = "190-Specialty Windows"
                    ElseIf strProductName.Contains("Majesta") Then
                        strLocationCode = "140-Majesta Double Hung"
                    ElseIf ((strProductName = "#916") Or bolVistaLuxeSliding) Then
                        strLocationCode = "215-Sliding Window"
                    ElseIf (strUnitOperation = "Sash Kits" Or (strVistaValue = "Sash Only" And Not (strUnitOperation.Contains("Studio")))) Then
                        ' "Sash Kits" always lands here, and "Sash Only" does too unless the
                        ' operation contains "Studio". For example, "Double Hung Studio" with
                        ' "Sash Only" keeps "200-Double Hung".
                        strLocationCode = "205-Double Hung Loose Sash"
                    End If

                    '//This takes care of any direct sets that are currently being thought of as casements..

                    If (((strUnitID = "Radius and Direct Set Assembly") And strLocationCode <> "130-Radius")) Then
                        ' As in the casement case, a unit in the direct-set assembly that did not
                        ' end at radius is moved to direct sets, whichever location the chain
                        ' above chose.
                        strLocationCode = "125-Direct Sets"
                    End If

                Case "Exterior Swinging Door", "Commercial Swinging Door", "Panel Insert", "Pivot Door"

                    ' An FSC exterior door keeps its own code and is never moved to radius.
                    If (bolFSCExteriorDoor) Then
                        strLocationCode = "121-Swing Doors (Forgent Comp)"
                    Else
                        strLocationCode = "120-Swing Doors"
                        ' This exclusion tests the assembly name, not the unit operation. A "Panel
                        ' Insert" assembly therefore stays at "120-Swing Doors" even when it is
                        ' radius or geometric.
                        If (bolRadiusHead Or bolGeometric) And strAssemblyName <> "Panel Insert" Then
                            strLocationCode = "130-Radius"
                        End If
                    End If

                Case "Swinging Door Transom", "Sliding Door Transom"


                    ' The transom location follows the assembly the unit ID call reported.
                    ' Assemblies not listed fall through to the swing door transom codes.
                    If (strUnitID = "Radius and Direct Set Assembly") Then
                        If (bolFSCSlidingDoorTransom) Or bolFSCSwingingDoorTransom Then
                            strLocationCode = "126-Direct Sets (Forgent Comp)"
                        Else
                            strLocationCode = "125-Direct Sets"
                        End If
                    ElseIf (strUnitID = "Casement Assembly") Then
                        If strSeriesName = "Ultra Series" Then
                            strLocationCode = "110-Ultra Casements"
                        Else
                            strLocationCode = "100-Heritage Casements"
                        End If
                    ElseIf (strUnitID = "Casement Push Out Assembly") Then
                        strLocationCode = "180-Push Out Casements"
                    ElseIf (strUnitID = "Double Hung Assembly") Then
                        strLocationCode = "200-Double Hung"
                    ElseIf (strUnitID = "Sliding Patio Door Assembly") Then

                        '//If FSC Sliding Door transom, select appropriate sliding door location code
                        If (bolFSCSlidingDoorTransom) Then
                            strLocationCode = "171-Sliding Doors (Forgent Comp)"
                        Else
                            strLocationCode = "170-Sliding Doors"
                        End If
                    ElseIf (strUnitID = "Exterior Door Assembly") Then

                        '//If FSC Exterior Door transom, select appropriate swing door location code
                        If bolFSCSwingingDoorTransom Then
                            strLocationCode = "121-Swing Doors (Forgent Comp)"
                        Else
                            strLocationCode = "120-Swing Doors"
                        End If

                    Else

                        '//If FSC Exterior Door transom, select appropriate swing door transom location code
                        If bolFSCSwingingDoorTransom Then
                            strLocationCode = "121-Swing Door Transoms (Forgent Comp)"
                        Else
                            strLocationCode = "120-Swing Door Transoms"
                        End If

                    End If

                    ' Applied after the assembly routing, so a radius or geometric transom always
                    ' ends at a radius code, with the FSC variant when either FSC transom flag is
                    ' set.
                    If (bolRadiusHead Or bolGeometric) Then

                        '//If a FSC Swing Door Transom or Sliding Door Transom, select appropriate Radius location code
                        If bolFSCSlidingDoorTransom Or bolFSCSwingingDoorTransom Then
                            strLocationCode = "131-Radius (Forgent Comp)"
                        Else
                            strLocationCode = "130-Radius"
                        End If

                    End If

                Case "Sliding Door", "SingleSlidingDoor", "DoubleSlidingDoor", "TripleSlidingDoor", "QuadSlidingDoor"

                    '//If FSC Sliding Door, select appropriate sliding door location code
                    If bolFSCSlidingDoor = True Then

                        strLocationCode = "171-Sliding Doors (Forgent Comp)"

                    Else

                        strLocationCode = "170-Sliding Doors"

                    End If

                Case "Folding Door", "Folding Window"
                    strLocationCode = "160-Folding Doors"

                Case "Lift and Slide Door"
                    strLocationCode = "150-Terraspan Lift & Slide Doors"

                Case "Multi Slide Door"
                    strLocationCode = "210-Multi Slide Doors"

                Case "Aluminum Extrusion"
                    ' This code has no numeric prefix, unlike the others in this table.
                    strLocationCode = "Shipping"

                Case "Casement/Awning Corner Units"
                    ' Corner units go straight to direct sets, without the radius or direct-set
                    ' assembly checks.
                    strLocationCode = "125-Direct Sets"

            End Select

            '// If the unit is part of the VistaLuxe or Vivante series, then the location is below
        Else
            ' Reached when bolVivante is False or the product is in sash or glass production. Sash
            ' or glass production uses this frame-style table even for series that would otherwise
            ' use the general table.
            If (strSeriesName = "VistaLuxe Collection" AndAlso (Not (CC_IsComplementaryProducts(oProductWindow)))) Or bolSashOrGlassProduction Then
                strProductionLine = GetQuestionCurrentBackEndValue(oProductWindow, "Unit", "Frame Style", True)
                ' The Hinging answer "S" selects the stationary variants for awnings and
                ' casements; any other value, including "", selects the operating variants.
                strActivityCode = GetQuestionCurrentBackEndValue(oProductWindow, "Unit", "Hinging", True)

                Select Case strUnitOperation '//VistaValue

                    Case "Direct Set", "Direct Set Corner Units"
                        ' Case Else gives the same code as "Flush", so an empty or unexpected
                        ' frame style is routed as flush.
                        Select Case strProductionLine
                            Case "Accent Match Casement/Awning"
                                strLocationCode = "V860 Direct Set Accent Match Casement/Awning"
                            Case "Accent Match Door"
                                strLocationCode = "V861 Direct Set Accent Match Door"
                            Case "Accent Plus"
                                strLocationCode = "V862 Direct Set Accent Plus"
                            Case "Accent 2.0"
                                strLocationCode = "V800 Direct Set Accent 2.0"
                            Case "Flush"
                                strLocationCode = "V825 Direct Set Flush"
                            Case Else
                                strLocationCode = "V825 Direct Set Flush"
                        End Select

                    Case "Awnings"
                        ' For example, hinging "S" with frame style "Accent 2.0" reaches the
                        ' stationary table and gives "V820 Stationary Awning Accent 2.0"; any
                        ' other hinging with the same frame style gives "V810 Awning Accent 2.0".
                        If (strActivityCode <> "S") Then
                            Select Case strProductionLine
                                Case "Accent"
                                    strLocationCode = "V863 Awning Accent"
                                Case "Accent Plus"
                                    strLocationCode = "V864 Awning Accent Plus"
                                Case "Accent 2.0"
                                    strLocationCode = "V810 Awning Accent 2.0"
                                Case "Flush"
                                    strLocationCode = "V835 Awning Flush"
                                Case Else
                                    strLocationCode = "V835 Awning Flush"
                            End Select
                        Else
                            Select Case strProductionLine
                                Case "Accent"
                                    strLocationCode = "V865 Stationary Awning Accent"
                                Case "Accent Plus"
                                    strLocationCode = "V866 Stationary Awning Accent Plus"
                                Case "Accent 2.0"
                                    strLocationCode = "V820 Stationary Awning Accent 2.0"
                                Case "Flush"
                                    strLocationCode = "V845 Stationary Awning Flush"
                                Case Else
                                    strLocationCode = "V845 Stationary Awning Flush"
                            End Select
                        End If

                    Case "Casement"
                        If (strActivityCode <> "S") Then
                            Select Case strProductionLine
                                Case "Accent"
                                    strLocationCode = "V867 Casement Accent"
                                Case "Accent Plus"
                                    strLocationCode = "V868 Casement Accent Plus"
                                Case "Accent 2.0"
                                    strLocationCode = "V805 Casement Accent 2.0"
                                Case "Flush"
                                    strLocationCode = "V830 Casement Flush"
                                Case Else
                                    strLocationCode = "V830 Casement Flush"
                            End Select
                        Else
                            Select Case strProductionLine
                                Case "Accent"
                                    strLocationCode = "V869 Stationary Casement Accent"
                                Case "Accent Plus"
                                    strLocationCode = "V870 Stationary Casement Accent Plus"
                                Case "Accent 2.0"
                                    strLocationCode = "V815 Stationary Casement Accent 2.0"
                                Case "Flush"
                                    strLocationCode = "V840 Stationary Casement Flush"
                                Case Else
                                    strLocationCode = "V840 Stationary Casement Flush"
                            End Select
                        End If

                    Case "Exterior Swinging Door"
                        Select Case strProductionLine
                            Case "Universal for Accent/Flush"
                                strLocationCode = "V871 Swing Door Universal for Accent/Flush"
                            Case "Accent Plus"
                                strLocationCode = "V872 Swing Door Accent Plus"
                            Case "Accent 2.0"
                                strLocationCode = "V852 Swing Door Accent 2.0"
                            Case "Accent"
                                strLocationCode = "V873 Swing Door Accent"
                            Case "Flush"
                                strLocationCode = "V856 Swing Door Flush"
                            Case Else
                                ' An unmatched frame style gives the pet door code only in sash or
                                ' glass production; otherwise it gives the flush swing door code.
                                If (bolSashOrGlassProduction) Then
                                    strLocationCode = "V857 Swing Pet Door"
                                Else
                                    strLocationCode = "V856 Swing Door Flush"
                                End If
                        End Select

                    '//If the Unit Operation is a "Swinging Door Transom", then we need to look at the swing transoms which is the Frame Type in Paradigm
                    Case "Swinging Door Transom"
                        '//If the swing transom frame type is equal to "Direct Set", then we need to call the LocationCode level for that
                        strFrameType = GetQuestionCurrentBackEndValue(oProductWindow, "Unit", "Frame Type", True)
                        ' A frame type other than "Direct Set" or "Sash Set" matches neither Case,
                        ' so strLocationCode is left as it was.
                        Select Case strFrameType
                            Case "Direct Set"
                                ' This repeats the direct-set frame-style table above, so a change
                                ' to one should be made to both.
                                Select Case strProductionLine
                                    Case "Accent Match Casement/Awning"
                                        strLocationCode = "V860 Direct Set Accent Match Casement/Awning"
                                    Case "Accent Match Door"
                                        strLocationCode = "V861 Direct Set Accent Match Door"
                                    Case "Accent Plus"
                                        strLocationCode = "V862 Direct Set Accent Plus"
                                    Case "Accent 2.0"
                                        strLocationCode = "V800 Direct Set Accent 2.0"
                                    Case "Flush"
                                        strLocationCode = "V825 Direct Set Flush"
                                    Case Else
                                        strLocationCode = "V825 Direct Set Flush"
                                End Select

                                '//If the swing transom frame type is equal to "Sash Set", then we need to look at the frame style on unit to determine the scenario
                            Case "Sash Set"
                                Select Case strProductionLine
                                    Case "Universal for Accent/Flush"
                                        strLocationCode = "V850 Door Transom Sash Set Universal for Accent/Flush"
                                    Case "Accent Plus"
                                        strLocationCode = "V874 Door Transom Sash Set Accent Plus"
                                    Case "Accent 2.0"
                                        strLocationCode = "V854 Door Transom Sash Set Accent 2.0"
                                    Case "Accent"
                                        strLocationCode = "V875 Door Transom Sash Set Accent"
                                    Case "Flush"
                                        strLocationCode = "V858 Door Transom Sash Set Flush"
                                    Case Else
                                        strLocationCode = "V858 Door Transom Sash Set Flush"
                                End Select
                        End Select
                    Case "Multi Slide Door"
                        ' Multi slide doors get the same code here as in the general table.
                        strLocationCode = "210-Multi Slide Doors"
                End Select
            ElseIf strSeriesName = "Vivante Windows and Doors" AndAlso Not CC_IsComplementaryProducts(oProductWindow) Then

                ' The second named series, when not complementary, uses series-prefixed versions
                ' of the general codes, keyed on the same unit operations.
                Select Case strUnitOperation '//VistaValue

                    Case "Casement", "Awnings", "Casement/Awning Picture", "Casement/Awning Transom", "French Casement"

                        If bolRadiusHead Or bolGeometric Then
                            strLocationCode = "130-Vivante Radius"
                        ElseIf strProductName.Contains("Push Out") Then
                            strLocationCode = "180-Vivante Push Out Casements"
                        End If

                    Case "Tilt-Turn", "Inswing Casement", "Inswing French Casement"

                        strLocationCode = "190-Vivante Specialty Windows"
                        If (bolRadiusHead Or bolGeometric) Then
                            strLocationCode = "130-Vivante Radius"
                        End If

                    Case "Double Hung", "Single Hung", "Pocket Window", "Sash Kits", "Double/Single Hung Studio", "Double/Single Hung Transom", "Double Hung Studio", "Double Hung Transom", "Single Hung Studio", "Single Hung Transom", "Sliders", "Double Slider", "Single Slider", "Triple Sliders", "Picture Sliders", "Single Sliding Window", "Double Sliding Window", "Triple Sliding Window", "Quad Sliding Window"

                        strLocationCode = "200-Vivante Double Hung"

                        '//Check if the Double Hung is radius
                        If (bolRadiusHead Or bolGeometric Or (strUnitOperation = "Sliding Door Transom")) Then
                            strLocationCode = "130-Vivante Radius"
                        ElseIf (strUnitOperation = "Sash Kits" Or strVistaValue = "Sash Only") Then
                            strLocationCode = "205-Vivante Double Hung Loose Sash"
                        End If

                    Case "Exterior Swinging Door", "Commercial Swinging Door"

                        strLocationCode = "120-Vivante Swing Doors"
                        If (bolRadiusHead Or bolGeometric) Then
                            strLocationCode = "130-Vivante Radius"
                        End If

                    Case "Swinging Door Transom", "Sliding Door Transom"

                        '//Swing Door Transoms take the assembly the item 
                        '//is located in to figure out the location for the Swing Door Transom.
                        If (strUnitID = "Radius and Direct Set Assembly") Then
                            ' Transoms follow the unit ID as in the general table, but there is no
                            ' "Casement Assembly" arm, so that assembly falls to the swing door
                            ' transom code.
                            strLocationCode = "125-Vivante Direct Sets"
                        ElseIf (strUnitID = "Casement Push Out Assembly") Then
                            strLocationCode = "180-Vivante Push Out Casements"
                        ElseIf (strUnitID = "Double Hung Assembly") Then
                            strLocationCode = "200-Vivante Double Hung"
                        ElseIf (strUnitID = "Sliding Patio Door Assembly") Then
                            strLocationCode = "170-Vivante Sliding Doors"
                        ElseIf (strUnitID = "Exterior Door Assembly") Then
                            strLocationCode = "120-Vivante Swing Doors"
                        Else
                            strLocationCode = "120-Vivante Swing Door Transoms"
                        End If

                        'Check if the door is radius
                        If (bolRadiusHead Or bolGeometric) Then
                            ' The radius check runs after the assembly routing, so it overrides
                            ' any code set above.
                            strLocationCode = "130-Vivante Radius"
                        End If

                    Case "Sliding Door", "SingleSlidingDoor", "DoubleSlidingDoor", "TripleSlidingDoor", "QuadSlidingDoor"
                        strLocationCode = "170-Vivante Sliding Doors"

                    Case "Folding Door", "Folding Window"
                        strLocationCode = "160-Vivante Folding Doors"

                    Case "Lift and Slide Door"
                        strLocationCode = "150-Vivante Lift & Slide Doors"

                    Case "Multi Slide Door"
                        strLocationCode = "210-Vivante Multi Slide Doors"

                End Select

            End If
        End If

        'Glass Only units go to Loose Glass
        If (strVistaValue = "Glass Only") Then
            ' The three final checks run in this order and each overwrites the previous result.
            ' For example, a stand-alone screen that is also an other-shape unit ends at
            ' "999-Custom Other Shape Unit".
            strLocationCode = "300-Loose Glass"
        End If

        If bolStandAlone Then
            ' Applies whenever the stand-alone screen flag is set, replacing any code from the
            ' series branches and the loose glass code.
            strLocationCode = "400-Loose Screen"
        End If

        '//If the product line that we are using is Other Shape Unit
        If (bolOtherShape) Then
            strLocationCode = "999-Custom Other Shape Unit"
        End If

        ' Returned as Object. The value is "" when no branch or override assigned a code.
        Return strLocationCode

#End Region

    End Function
#End Region
#End Region
End Class
