' Routes custom mull value requests through a fixed chain of library class functions. It also
' chooses one export code for a whole order from product rules applied to each window, and
' computes a replacement jamb liner length from one window's bevel dimension, model answer and two
' attribute lookups. The functions keep only local state and read window answers through
' GetQuestionCurrentBackEndValue and the CC_Is predicates. The export code depends on visiting
' every window before a result is known. The mull and jamb functions act on a single object and
' return 0 when no rule applies.
Imports System.Data.SqlClient
Imports System.Math
Imports System.Xml.XPath
Imports System.ComponentModel
Imports System.Threading

Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.Interface
Imports ZALDETIA.WindowClassLibrary
Imports ZALDETIA.User

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "---Custom Mull Picture Function Calls"
    ''' <summary>
    ''' Gets the mull value by offering one argument array to five library class functions in turn
    ''' and stopping at the first that reports it handled the request. Element 3 starts as False and
    ''' is checked after each call. Every call receives the same array object, so a callee that sets
    ''' that element to True makes this method return that call's value. Values from calls that
    ''' leave it False are overwritten by the next call and never returned.
    ''' </summary>
    Public Shared Function CustomMullValue(FunctionName As String, oCommon As VSACommon, oMull As Mull) As Single
        'If Call uses window from QuickPick Previews, then blocks may not be Build Specific, so the custom function dll called will return 0.
        '                 The Function Name of the Custom Mull dll would then be ... nothing and the custom mull picture can not render a value, so it will not display.
        Dim blnViewMode As New Boolean
        blnViewMode = False
        ' Slot 3 doubles as the handled flag read after each call below, which is why the array is
        ' built once and reused across all five calls rather than rebuilt per call.
        Dim NewArg(3) As Object
        NewArg(0) = FunctionName
        NewArg(1) = oCommon
        NewArg(2) = oMull
        NewArg(3) = blnViewMode
        Dim MullValue As Single
        ' Price book 8, like a missing quote, selects class ids 1015 to 1019. Any other price book
        ' selects ids 1020 to 1024.
        If oCommon.LibraryObject.Quote IsNot Nothing Then
            If oCommon.LibraryObject.Quote.PriceBook <> 8 Then
                ' Each line calls one class and returns at once if that class set the flag. The
                ' order of these five lines therefore decides which class wins when more than one
                ' could handle the same function name.
                MullValue = oCommon.LibraryObject.RunPKLibraryClassFunction(1020, "TaldaNix_2020", "CustomMullValue", NewArg) : If NewArg(3) = True Then Return MullValue
                MullValue = oCommon.LibraryObject.RunPKLibraryClassFunction(1021, "Pricing_JK_2020", "CustomMullValue", NewArg) : If NewArg(3) = True Then Return MullValue
                MullValue = oCommon.LibraryObject.RunPKLibraryClassFunction(1022, "Pricing_MM_2020", "CustomMullValue", NewArg) : If NewArg(3) = True Then Return MullValue
                MullValue = oCommon.LibraryObject.RunPKLibraryClassFunction(1023, "Pricing_RH_2020", "CustomMullValue", NewArg) : If NewArg(3) = True Then Return MullValue
                MullValue = oCommon.LibraryObject.RunPKLibraryClassFunction(1024, "Pricing_JM_2020", "CustomMullValue", NewArg) : If NewArg(3) = True Then Return MullValue
            Else
                ' Same five-step chain as above with the other id set, in the same class order.
                MullValue = oCommon.LibraryObject.RunPKLibraryClassFunction(1015, "TaldaNix_2021", "CustomMullValue", NewArg) : If NewArg(3) = True Then Return MullValue
                MullValue = oCommon.LibraryObject.RunPKLibraryClassFunction(1016, "Pricing_JK_2021", "CustomMullValue", NewArg) : If NewArg(3) = True Then Return MullValue
                MullValue = oCommon.LibraryObject.RunPKLibraryClassFunction(1017, "Pricing_MM_2021", "CustomMullValue", NewArg) : If NewArg(3) = True Then Return MullValue
                MullValue = oCommon.LibraryObject.RunPKLibraryClassFunction(1018, "Pricing_RH_2021", "CustomMullValue", NewArg) : If NewArg(3) = True Then Return MullValue
                MullValue = oCommon.LibraryObject.RunPKLibraryClassFunction(1019, "Pricing_JM_2021", "CustomMullValue", NewArg) : If NewArg(3) = True Then Return MullValue
            End If
        Else
            ' Repeats the price-book-8 chain, so a window without a quote resolves exactly as a
            ' quote on price book 8 does.
            MullValue = oCommon.LibraryObject.RunPKLibraryClassFunction(1015, "TaldaNix_2021", "CustomMullValue", NewArg) : If NewArg(3) = True Then Return MullValue
            MullValue = oCommon.LibraryObject.RunPKLibraryClassFunction(1016, "Pricing_JK_2021", "CustomMullValue", NewArg) : If NewArg(3) = True Then Return MullValue
            MullValue = oCommon.LibraryObject.RunPKLibraryClassFunction(1017, "Pricing_MM_2021", "CustomMullValue", NewArg) : If NewArg(3) = True Then Return MullValue
            MullValue = oCommon.LibraryObject.RunPKLibraryClassFunction(1018, "Pricing_RH_2021", "CustomMullValue", NewArg) : If NewArg(3) = True Then Return MullValue
            MullValue = oCommon.LibraryObject.RunPKLibraryClassFunction(1019, "Pricing_JM_2021", "CustomMullValue", NewArg) : If NewArg(3) = True Then Return MullValue
        End If

        ' Reached when none of the five calls set the flag, whatever value the last call produced.
        Return 0
    End Function
#End Region

#Region "---Export Codes Functions"
    ''' <summary>
    ''' Returns one "code|label" string for the whole order. Each window is given a code and a
    ''' numeric threshold by the rules below, and the code kept comes from the first window whose
    ''' threshold is strictly higher than every earlier one. For example, windows scoring 100, 200
    ''' and 200 return the code of the second window. With no windows the empty starting value of
    ''' strExportCode_Final is returned.
    ''' </summary>
    Private Shared Function ExportCode(Common As AVSACommon) As String
        Dim strExportCode As String = ""
        Dim strExportCode_Final As String = ""

        With Common
            Dim oAWindow As AWindow
            Dim isFieldService As Boolean
            Dim headerString As String
            Dim strEstimateMaterial As String
            Dim blnExteriorDoor As Boolean
            Dim blnSlidingDoor As Boolean
            Dim blnInteriorDoor As Boolean
            Dim blnLiftandSlide As Boolean
            Dim blnVinyl As Boolean
            Dim blnUltra As Boolean
            Dim blnVistaLuxe As Boolean
            Dim blnHeritage As Boolean
            Dim blnVistaLuxeAL As Boolean
            Dim blnPartNumber As Boolean
            Dim strPartNumber As String
            Dim Threshold As Single
            ' Starts at 0 and the comparison at the end is strict, so a window must score above 0
            ' to be chosen; every branch below assigns a threshold of at least 5.
            Dim HighestThreshold As Single = 0
            Dim strReplacementItem As String
            Dim strSashMaterial As String

            For Each oAWindow In .Windows
                isFieldService = CC_IsFieldService(oAWindow)

                headerString = GetQuestionCurrentBackEndValue(oAWindow, "Unit", "Unit Type", True)
                strReplacementItem = GetQuestionCurrentBackEndValue(oAWindow, "Unit", "Replacement Item", True)
                ' For a field service window, a non-empty replacement item answer replaces the
                ' unit type as the key for the Select Case below.
                If isFieldService = True And strReplacementItem <> "" Then headerString = strReplacementItem
                strSashMaterial = GetQuestionCurrentBackEndValue(oAWindow, "Unit", "Sash Material", True)

                blnExteriorDoor = CC_IsExteriorDoor(oAWindow)
                blnSlidingDoor = CC_IsSlidingDoor(oAWindow)
                blnInteriorDoor = CC_IsInteriorDoor(oAWindow)
                blnLiftandSlide = CC_IsLiftandSlide(oAWindow)

                blnVinyl = CC_IsVinyl(oAWindow)
                blnUltra = CC_IsUltra(oAWindow)
                blnVistaLuxe = CC_IsVistaLuxe(oAWindow)
                blnHeritage = CC_IsHeritage(oAWindow)
                blnVistaLuxeAL = CC_IsVistaLuxeAL(oAWindow)

                blnPartNumber = CC_IsByPartNumber(oAWindow)
                strPartNumber = ""
                If blnPartNumber = True Then
                    If oAWindow.QuestionGroups.Item("Part") IsNot Nothing Then
                        If oAWindow.QuestionGroups.Item("Part").Questions.Item("Part Number") IsNot Nothing Then strPartNumber = oAWindow.QuestionGroups.Item("Part").Questions.Item("Part Number").CurrentStringValue
                    End If
                End If

                ' Reset for each window so the comparison at the end never sees the previous
                ' window's threshold.
                Threshold = 0

                ' Stand-alone component part checks run before the unit type is examined, so a
                ' window matching any of them never reaches the Select Case. The first match in
                ' this ElseIf chain wins, and every stand-alone kind scores 50.
                If CC_IsStandAloneComponentPartsGlass(oAWindow) Then
                    ' For these first six kinds the item master code is preferred, and the
                    ' built-in default is used only when the lookup comes back empty.
                    strExportCode = CC_ReturnExportCodeFromItemMaster(oAWindow)
                    If strExportCode = "" Then strExportCode = "7006.00.40.10|Glass"
                    Threshold = 50
                ElseIf CC_IsStandAloneComponentPartsScreen(oAWindow) Then
                    strExportCode = CC_ReturnExportCodeFromItemMaster(oAWindow)
                    If strExportCode = "" Then strExportCode = "7610.90.00.80|Screens and Parts"
                    Threshold = 50
                ElseIf CC_IsStandAloneComponentPartsDoorHandleSets(oAWindow) Then
                    strExportCode = CC_ReturnExportCodeFromItemMaster(oAWindow)
                    If strExportCode = "" Then strExportCode = "8302.41.30.00|Handles"
                    Threshold = 50
                ElseIf CC_IsStandAloneComponentPartsDoorHinges(oAWindow) Then
                    strExportCode = CC_ReturnExportCodeFromItemMaster(oAWindow)
                    If strExportCode = "" Then strExportCode = "8302.10.60.30|Door Hinges"
                    Threshold = 50
                ElseIf CC_IsStandAloneComponentPartsDoorLockingHardware(oAWindow) Or CC_IsStandAloneComponentPartsDoorStrikes(oAWindow) Then
                    strExportCode = CC_ReturnExportCodeFromItemMaster(oAWindow)
                    If strExportCode = "" Then strExportCode = "8302.41.60.15|Door Locks"
                    Threshold = 50
                ElseIf CC_IsStandAloneComponentPartsWindowOperatingHardware(oAWindow) Then
                    strExportCode = CC_ReturnExportCodeFromItemMaster(oAWindow)
                    If strExportCode = "" Then strExportCode = "8302.41.60.80|Window Locks"
                    Threshold = 50
                ElseIf CC_IsStandAloneComponentPartsPanelInsert(oAWindow) Then
                    ' From here on the stand-alone kinds use a fixed code with no item master
                    ' lookup.
                    strExportCode = "4418.10.00.00|Wooden Windows"
                    Threshold = 50
                ElseIf CC_IsStandAloneComponentPartsWoodPart(oAWindow) Then
                    strExportCode = "4409.10.05.00|Moulded Wood Parts"
                    Threshold = 50
                ElseIf CC_IsStandAloneComponentPartsAluminumExtrusion(oAWindow) Then
                    strExportCode = "7604.21.00.00|Aluminum Window Extrusions"
                    Threshold = 50
                ElseIf CC_IsStandAloneComponentPartsVinylExtrusion(oAWindow) Then
                    strExportCode = "3916.20.00.21|Vinyl Parts"
                    Threshold = 50
                ElseIf CC_IsStandAloneComponentPartsDoorWeatherstrip(oAWindow) Or CC_IsStandAloneComponentPartsWindowWeatherstrip(oAWindow) Then
                    strExportCode = "3925.90.00.00|Weatherstrip"
                    Threshold = 50
                ElseIf CC_IsStandAloneComponentPartsPaintStain(oAWindow) Then
                    ' The three paint and stain results share one code number and differ only in
                    ' the label after the bar.
                    Threshold = 50
                    If CC_IsStandAloneComponentPartsPrimedLatex(oAWindow) Then
                        strExportCode = "3209.90.00.00|Latex Paint"
                    ElseIf CC_IsStandAloneComponentPartsKKron(oAWindow) Then
                        strExportCode = "3209.90.00.00|K-Kron Coating"
                    Else
                        strExportCode = "3209.90.00.00|Paints and Varnishes"
                    End If
                Else
                    ' Windows that are not stand-alone parts are classified by the unit type
                    ' string. Within each case the material flags are tested in a fixed order, so
                    ' a window flagged with more than one material takes the first matching
                    ' branch.
                    Select Case headerString
                        Case "Complete Unit"
                            ' Sash material is checked before any product flag, so a fiberglass
                            ' sash scores 1000, the highest threshold used here, even when another
                            ' material flag is also set.
                            If strSashMaterial = "Fiberglass" Then
                                strExportCode = "3925.20.00.10|Fiberglass Doors"
                                Threshold = 1000
                            ElseIf blnUltra = True Or blnVistaLuxe = True Then
                                If blnExteriorDoor = True Or blnSlidingDoor Then
                                    strExportCode = "4418.20.40.00|Wooden Doors"
                                    Threshold = 400
                                ElseIf blnLiftandSlide = True Then
                                    strExportCode = "4418.20.40.00|Wooden Doors"
                                    Threshold = 400
                                Else
                                    strExportCode = "4418.10.00.00|Wooden Windows"
                                    Threshold = 300
                                End If
                            ElseIf blnVinyl = True Then
                                If blnExteriorDoor = True Or blnSlidingDoor Then
                                    strExportCode = "3925.20.00.10|Vinyl Doors"
                                    Threshold = 200
                                Else
                                    strExportCode = "3925.20.00.20|Vinyl Windows"
                                    Threshold = 100
                                End If
                            ElseIf blnVistaLuxeAL = True Then
                                If blnExteriorDoor = True Or blnSlidingDoor = True Or blnLiftandSlide = True Then
                                    strExportCode = "7610.10.00.30|Aluminum Doors"
                                    Threshold = 400
                                Else
                                    strExportCode = "7610.10.00.10|Aluminum Windows"
                                    Threshold = 300
                                End If
                            Else
                                ' Complete units matching none of the product flags fall through
                                ' to here: doors score 200 and everything else 100.
                                If blnExteriorDoor = True Or blnSlidingDoor = True Then
                                    strExportCode = "4418.20.40.00|Wooden Doors"
                                    Threshold = 200
                                Else
                                    strExportCode = "4418.10.00.00|Wooden Windows"
                                    Threshold = 100
                                End If
                            End If

                        ' Lift-and-slide frames score 1000, equal to the fiberglass complete unit
                        ' case; among such windows the first in the order keeps the code.
                        Case "Frame Only"
                            If blnLiftandSlide = True Then
                                Threshold = 1000
                                If blnVistaLuxeAL = True Then
                                    strExportCode = "7610.10.00.30|Aluminum Doors"
                                Else
                                    strExportCode = "4418.20.40.00|Wooden Doors"
                                End If
                            ElseIf blnUltra = True Or blnVistaLuxe = True Then
                                strExportCode = "4418.10.00.00|Wooden Windows"
                                Threshold = 75
                            ElseIf blnVinyl = True Then
                                strExportCode = "3916.20.00.21|Vinyl Parts"
                                Threshold = 50
                            Else
                                If blnExteriorDoor = True Or blnSlidingDoor = True Or blnInteriorDoor = True Then
                                    If blnVinyl = True Then
                                        strExportCode = "3925.20.00.10|Vinyl Door Frame"
                                    Else
                                        strExportCode = "4818.20.40.00|Door Frame"
                                    End If
                                    ' Door frames score 5, the only value below 50 in the method.
                                    ' Any other window in the order therefore supplies the code,
                                    ' and a door frame code is returned only when every window is
                                    ' such a frame.
                                    Threshold = 5
                                Else
                                    Threshold = 50
                                    If blnVistaLuxeAL = True Then
                                        strExportCode = "7610.10.00.10|Aluminum Windows"
                                    Else
                                        strExportCode = "4418.10.00.00|Wooden Windows"
                                    End If
                                End If
                            End If

                        Case "Sash Only"
                            If blnLiftandSlide = True Then
                                Threshold = 1000
                                If blnVistaLuxeAL = True Then
                                    strExportCode = "7610.10.00.30|Aluminum Doors"
                                Else
                                    strExportCode = "4418.20.40.00|Wooden Doors"
                                End If
                            ElseIf blnUltra = True Or blnVistaLuxe = True Then
                                ' Both branches give the same code and differ only in threshold:
                                ' 50 when the sash material answer is exactly "Wood", 75
                                ' otherwise.
                                If strSashMaterial <> "Wood" Then
                                    strExportCode = "4418.10.00.00|Wooden Windows"
                                    Threshold = 75
                                Else
                                    strExportCode = "4418.10.00.00|Wooden Windows"
                                    Threshold = 50
                                End If
                            ElseIf blnVinyl = True Then
                                strExportCode = "3916.20.00.21|Vinyl Parts"
                                Threshold = 50
                            Else
                                Threshold = 50
                                If blnVistaLuxeAL = True Then
                                    strExportCode = "7610.10.00.10|Aluminum Windows"
                                Else
                                    strExportCode = "4418.10.00.00|Wooden Windows"
                                End If
                            End If

                        Case "Glass Only"
                            strExportCode = "7006.00.40.10|Glass"
                            Threshold = 50

                        Case "Screen Only"
                            strExportCode = "7610.90.00.80|Screens and Parts"
                            Threshold = 50

                        Case "Mull Kit"
                            If blnVinyl = True Then
                                strExportCode = "3916.20.00.21|Vinyl Parts"
                            Else
                                strExportCode = "4418.10.00.00|Wooden Windows"
                            End If
                            Threshold = 50

                        ' Component part kits are split first by part type and then, for hardware,
                        ' by part name. Matching is exact string equality on the back-end answers,
                        ' and every outcome scores 50.
                        Case "Component Part Kit"
                            Dim ComponentPartType As String
                            Dim ComponentPart As String

                            ComponentPartType = GetQuestionCurrentBackEndValue(oAWindow, "Unit", "Component Part Type", True)
                            ComponentPart = GetQuestionCurrentBackEndValue(oAWindow, "Unit", "Component Part", True)

                            Select Case ComponentPartType
                                Case "Hardware"
                                    Select Case ComponentPart
                                        Case "Screen Grommet", "Screen Handleset", "Screen Rollers", "Screen Support", "Screen Stop", "Screen Outside Handle", "Screen Inside Handle"
                                            strExportCode = "7610.90.00.80|Screens and Parts"
                                            Threshold = 50

                                        Case "Handleset", "Lock Handle", "Bypass Handle", "Construction Handle", "Dummy Handle"
                                            strExportCode = "8302.41.30.00|Handles"
                                            Threshold = 50

                                        Case Else
                                            ' Hardware not named in the two lists above is split
                                            ' by the door flags. Any door-type flag,
                                            ' lift-and-slide included, gives the door hardware
                                            ' code; otherwise the window hardware code is used.
                                            If blnExteriorDoor = True Or blnSlidingDoor = True Or blnInteriorDoor = True Or blnLiftandSlide = True Then
                                                strExportCode = "8302.41.60.15|Door Hardware"
                                                Threshold = 50
                                            Else
                                                strExportCode = "8302.41.60.80|Window Hardware"
                                                Threshold = 50
                                            End If
                                    End Select

                                Case "Extension Jambs"

                                    strExportCode = "4409.10.05.00|Moulded Wood Parts"
                                    Threshold = 50

                                Case "Glazing Bead"
                                    If blnVinyl = False Then
                                        strExportCode = "4409.10.05.00|Moulded Wood Parts"
                                        Threshold = 50
                                    Else
                                        strExportCode = "3916.20.00.21|Vinyl Parts"
                                        Threshold = 50
                                    End If

                                Case "Exterior Casing/Accessories"
                                    If blnUltra = True Or blnVistaLuxe = True Then
                                        strExportCode = "7604.21.00.00|Aluminum Window Extrusions"
                                        Threshold = 50
                                    Else
                                        If blnVinyl = False Then
                                            strExportCode = "4409.10.05.00|Moulded Wood Parts"
                                            Threshold = 50
                                        Else
                                            strExportCode = "3916.20.00.21|Vinyl Parts"
                                            Threshold = 50
                                        End If
                                    End If

                                Case "Interior Casing/Accessories"
                                    Dim iCasingType As String
                                    ' The casing type is read from oAWindow.ParentWrapping rather
                                    ' than from the window itself, under a different question
                                    ' group from the other answers.
                                    iCasingType = GetQuestionCurrentBackEndValue(oAWindow.ParentWrapping, "Casing-Jambs-Trim", "Interior Casing", True)
                                    Select Case iCasingType
                                        Case "Drywall Receptor - 3 sides", "Drywall Receptor - 4 sides", "Frame Expander"
                                            strExportCode = "3916.20.00.21|Vinyl Parts"
                                            Threshold = 50
                                        Case Else
                                            strExportCode = "4409.10.05.00|Moulded Wood Parts"
                                            Threshold = 50

                                    End Select
                                Case Else
                                    If blnVinyl = False Then
                                        strExportCode = "4409.10.05.00|Moulded Wood Parts"
                                        Threshold = 50
                                    Else
                                        strExportCode = "3916.20.00.21|Vinyl Parts"
                                        Threshold = 50
                                    End If
                            End Select

                        Case Else
                            ' Unit types not listed above fall back on the part number flag. Here
                            ' the item master code is used with no default, so an empty code is
                            ' kept if this window scores highest.
                            If blnPartNumber = True Then
                                strExportCode = CC_ReturnExportCodeFromItemMaster(oAWindow)
                                Threshold = 50
                            Else
                                If blnVinyl = True Then
                                    strExportCode = "3916.20.00.21|Vinyl Parts"
                                    Threshold = 50
                                Else
                                    strExportCode = "4409.10.05.00|Moulded Wood Parts"
                                    Threshold = 50
                                End If
                            End If
                    End Select
                End If

                ' Strict greater-than keeps the earliest window among equal thresholds. For
                ' example, a 100 window followed by another 100 window leaves the first window's
                ' code in place.
                If Threshold > HighestThreshold Then
                    HighestThreshold = Threshold
                    strExportCode_Final = strExportCode
                End If

            Next
        End With

        Return strExportCode_Final
    End Function

#End Region

#Region "---Replacement Jamb Liner Length Functions"

    'This Custom Field replicates the macro: MacroCustomFieldJambLinerHeight which can be found in the PK200.Miscellaneous dll.
    Private Shared Function CalculateJamblinerLength(oCommon As VSACommon, oWindow As Window) As Single
        ' Only a window with a parent windowset is processed. Without one, or whenever no Return
        ' below is reached, the function ends with the Single default of 0.
        Dim oWindowset As Windowset = Nothing
        If oWindow.ParentWindowset IsNot Nothing Then
            oWindowset = oWindow.ParentWindowset
        End If

        If oWindowset IsNot Nothing Then
            Dim oRootWindow As Window
            oRootWindow = oWindow
            Do Until oRootWindow.ParentWindow Is Nothing
                oRootWindow = oRootWindow.ParentWindow
            Loop
            'JambHeight here is always going to be for the bottom portion 
            Dim JambHeight As Single = -1

            'This loop gets the actual jamb height used in Paradigm
            Dim oDimension As Dimension
            ' If several dimensions are named "Bottom Bevel", the loop keeps the last one's value.
            ' With none, JambHeight stays at -1 and the guard below skips every formula.
            For Each oDimension In oWindow.Dimensions
                If oDimension.DisplayName = "Bottom Bevel" Then
                    JambHeight = oDimension.Value
                End If
            Next

            'ADD to the height of the unit to allow the finger joint extension on the jamb
            'to the bottom to meet the sill.  This should bring the jamb to the bottom of the rough opening (or probably
            'lower. NOTE: these variables are only measured in rough height, no finished height is needed here
            Dim AdjustedHeight As Single
            ' Starts from the window's height, and at most one model allowance below is added
            ' before any formula uses it.
            AdjustedHeight = oWindow.Height

            Dim sModel As String
            sModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)


            Dim blnPocketWindow As Boolean
            blnPocketWindow = CC_IsPocketWindow(oWindow)

            ' The pocket window allowance is reached only when the model answer matches none of
            ' the named models, so a pocket window with a listed model gets that model's allowance
            ' instead. For example, height 60 with the first model gives 62.4375.
            If sModel = "Traditional" Then
                AdjustedHeight = AdjustedHeight + 2.4375
            ElseIf sModel = "Magnum" Then
                AdjustedHeight = AdjustedHeight + 3.1875
            ElseIf sModel = "Sterling" Or sModel = "Elite" Or sModel = "XL Sterling" Then
                AdjustedHeight = AdjustedHeight + 2.34375
            ElseIf blnPocketWindow = True Then
                AdjustedHeight = AdjustedHeight + 1.75
            End If

            Dim sHeightForJamb As String = "" 'JambHeight we send to the lookup needs to be a fraction

            ' The fraction string is built even when JambHeight is still -1, but it is only used
            ' by the two lookups inside the guard.
            sHeightForJamb = CommonConstants.Num2Frac(JambHeight)


            ' Both a found bevel value and a positive adjusted height are required; otherwise the
            ' function ends with the default 0.
            If JambHeight >= 0 And AdjustedHeight > 0 Then

                Dim springValue As Single
                ' Both lookups use the same key, the bevel value as a fraction, and differ only in
                ' the attribute id; the results feed the formulas below.
                springValue = CommonConstants.PK_LookupAttribute(oWindow, "311", sHeightForJamb, "-", "-")
                Dim koValue As Single
                koValue = CommonConstants.PK_LookupAttribute(oWindow, "312", sHeightForJamb, "-", "-")

                Dim blnDH As Boolean
                blnDH = CC_IsDoubleHung(oWindow)
                Dim blnSH As Boolean
                blnSH = CC_IsSingleHung(oWindow)
                Dim blnSashKit As Boolean
                blnSashKit = CC_IsSashKit(oWindow)

                ' An exact bevel of 14 takes precedence over the unit type and ignores both lookup
                ' values. For example, an adjusted height of 62.4375 gives 62.4375 - 2.09375 =
                ' 60.34375, while the other branch nets the window height plus 0.375.
                If JambHeight = 14 Then
                    'This formula subtracts a fixed amount from the adjusted height to get the final jamb height
                    'when the bottom jamb height = 14
                    If sModel = "Magnum" Then
                        Return AdjustedHeight - 2.8125
                    Else
                        Return AdjustedHeight - 2.09375
                    End If

                ElseIf (JambHeight) <= 8 And (blnDH = True Or blnSashKit = True) Then
                    ' Bevels of 8 or less subtract the spring value. Double hung and sash kits
                    ' deduct 2.4375 and single hung 2.90625. For example, with adjusted height
                    ' 62.4375, ko 0.5 and spring 0.25 on a double hung: 62.4375 + 1 - 2.4375 -
                    ' 0.25 = 60.75.
                    Return AdjustedHeight + koValue * 2 - 2.4375 - springValue

                ElseIf (JambHeight) <= 8 And blnSH = True Then
                    Return AdjustedHeight + koValue * 2 - 2.90625 - springValue

                ElseIf (JambHeight) > 8 And (blnDH = True Or blnSashKit = True) Then
                    ' Bevels above 8 add the spring value instead, so the same example gives
                    ' 61.25. Double hung or sash kit is tested before single hung in each range,
                    ' so a window flagged as both uses the 2.4375 deduction.
                    Return AdjustedHeight + koValue * 2 - 2.4375 + springValue

                ElseIf (JambHeight) > 8 And blnSH = True Then
                    ' A window that is not double hung, single hung or a sash kit, with a bevel
                    ' other than 14, falls past every branch and gets 0.
                    Return AdjustedHeight + koValue * 2 - 2.90625 + springValue

                End If

            End If

        End If

    End Function

#End Region


End Class
