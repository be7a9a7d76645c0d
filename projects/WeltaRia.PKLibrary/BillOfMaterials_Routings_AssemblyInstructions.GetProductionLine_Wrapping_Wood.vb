' Chooses the production-line name for one wrapping assembly of a wood order, using the windows it
' wraps, the answers stored on those windows and the instructions on the assembly's parts.
' Assemblies that are not mulls go through one of two count-and-rank passes. The VistaLuxe pass
' sorts each window into a bucket by shape, door type or glass size. The general pass counts
' windows per product family and takes the first family in a fixed priority list. Glass-only and
' screen-only unit types can then replace that choice. Mull assemblies ask
' GetProductionLine_Units_Wood about each mulled window and keep the shared answer; otherwise they
' start over on the order's first top-level assembly.
Imports System.Math
Imports WeltaRia
Imports WeltaRia.PKLibrary.CommonConstants
Imports WeltaRia.Variables
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports TormeVex
Imports TormeVex.CommonConstants

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region " Wood "

#Region "Wrapping"

    ''' <summary>
    ''' Returns a workcenter name such as "Casement Assembly" for oWrappingAssembly. It needs at
    ''' least one window in Common.Windows, because many steps read item 0 without checking. The
    ''' mull branches may call this function again on Common.MultiLevelBOM.Item(0).
    ''' </summary>
    Public Function GetProductionLine_Wrapping_Wood(ByVal Common As VSACommon, ByVal oWrappingAssembly As MultilevelBom) As String
        ' The result stays empty unless a rule below assigns it, for example when no counter in
        ' the general pass is above zero.
        Dim ProductionLine As String = ""

        Dim bHasComplementaryProduct As Boolean
        Dim oMullCastMulled As Mull
        Dim oReelExtCasingTProp As AWindow
        Dim oReelExtCasingBProp As AWindow
        Dim oReelExtCasingLProp As AWindow
        Dim oReelExtCasingRProp As AWindow
        Dim oCurrentWindow As Window
        Dim bWindowHasGlassOversized As Boolean


        Dim subAssembliesList As WindowList

        Dim strFrameType As String
        Dim strExteriorDoorSideliteOperation As String

        Dim strExteriorDoorFlushInteriorProduct As String
        Dim strFaceMount As String
        Dim bProductLineisVistaLuxeandIsFlushInterior As Boolean
        Dim bIsExteriorDoor As Boolean
        Dim bIsSwingingDoorTransom As Boolean
        Dim oAWindow As AWindow
        Dim oWindow As AWindow
        Dim oAssemblyPart As MultilevelBomPart
        ' VistaLuxe bucket counters: each window in the VistaLuxe pass adds to at most one of
        ' them, and the return chain reads them in a fixed order.
        Dim intVistaLuxeDirectSetWindowCount As Integer = 0
        Dim intVistaLuxeGlassOversizedCount As Integer = 0
        Dim intVistaLuxeLooseReelCount As Integer = 0
        Dim intVistaLuxeGeometricWindowCount As Integer = 0
        Dim intVistaLuxeVistaLuxeArchCount As Integer = 0
        Dim intVistaLuxeOtherShapeCount As Integer = 0
        Dim intVistaLuxeRectangleCount As Integer = 0
        Dim bIsDirectSetFlag As Boolean
        Dim strProductLine As String = ""
        Dim strTransomWorkcenter As String
        Dim strExtJambExteriorLooseParts As String
        Dim oReelJambsApplied As String
        Dim strApplyExteriorCasing As String
        Dim strApplyInteriorCasing As String
        Dim strShipLooseParts As String
        Dim strUnitType As String
        Dim bIsCGImyQPanelOnly As Boolean
        Dim bIsCompCasnKit As Boolean
        Dim strWrappingAssemblyName As String

        Dim oParentWrappingAssembly As MultilevelBom 'So decision for production line can be made

        Dim bIsGeometric As Boolean
        Dim bIsRadius As Boolean
        Dim bIsOtherShape As Boolean
        Dim bIsSlidingWindow As Boolean
        Dim bIsVistaLuxeSeries As Boolean
        Dim bIsVistaLuxeSliders As Boolean
        Dim bBlindStopYesNo As Boolean
        Dim strProduct As String
        Dim strModelNo As String
        Dim strBlindStopYesNo As String
        Dim bExtJambLooseParts As Boolean
        Dim strOperation As String
        Dim bIsShipLoose As Boolean
        Dim bExteriorCasingAccessoriesLooseParts As Boolean
        Dim bExteriorCasingDoorVentCountLooseParts As Boolean
        Dim bExteriorCasingApplied As Boolean
        Dim strGlazingBead As String
        Dim strVisualIndicator As String
        Dim strMullType As String
        Dim strCurrentProductLine As String
        Dim bDirectSetFlag As Boolean
        Dim bIsRadiusHead As Boolean

        ' Per-family tallies for the general pass. They start at zero and add one per matching
        ' window, and the ranking chain only tests whether each is above zero.
        Dim iDirectShoreDirectSetFractionMaxCount As Single = 0
        Dim iDirectShoreFractionMaxCount As Single = 0
        Dim iDoubleHungMaxCount As Single = 0
        Dim iFoldingDoorMaxCount As Single = 0
        Dim iGeometricMaxCount As Single = 0
        Dim iHornBillMaxCount As Single = 0
        Dim iKKRONPrepCount As Single = 0
        Dim iMajestaMaxCount As Single = 0
        Dim iMultiSlideMaxCount As Single = 0
        Dim iRadiusDoorMaxCount As Single = 0
        Dim iRadiusDirectSetMaxCount As Single = 0
        Dim iSlidingDoorMaxCount As Single = 0
        Dim iSlidingWindowMaxCount As Single = 0
        Dim iSwingingDoorMaxCount As Single = 0
        Dim iSwingingTransomMaxCount As Single = 0
        Dim iTiltTurnMaxCount As Single = 0
        ' Set when loose-reel, shaped or geometric VistaLuxe units ship with separate jamb
        ' extensions or loose exterior parts, which sends them to the radius and direct set line.
        Dim bInstallJambExtAssembly As Boolean = False

        Dim oMulledGroup As MullHelpers.SubMullGroup
        Dim oWindowList As WindowList

        ' find all the windows to print in the assembly instructions
        oMulledGroup = MullHelpers.GetSMGFromWindow(Common.Windows.Item(0))
        oWindowList = New WindowList
        ' Exterior casing, jamb and interior casing wrappings span the whole mulled group, so they
        ' consider every window in it. Every other wrapping considers the order's window list.
        If oWrappingAssembly.Name.Contains("Exterior Casing") Or oWrappingAssembly.Name.Contains("Jambs") Or oWrappingAssembly.Name.Contains("Interior Casing") Then
            oWindowList.AddRange(oMulledGroup.WIDs)
        Else
            oWindowList.AddRange(Common.Windows)
        End If

        'extract JambsApplied from first window
        strApplyExteriorCasing = CommonConstants.GetQuestionCurrentBackEndValue(oWindowList.Item(0).ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories")
        oReelJambsApplied = CommonConstants.GetQuestionCurrentBackEndValue(oWindowList.Item(0).ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied")
        strApplyInteriorCasing = CommonConstants.GetQuestionCurrentBackEndValue(oWindowList.Item(0).ParentWrapping, "Casing-Jambs-Trim", "Apply Interior Casing")
        strWrappingAssemblyName = CustomString("ReturnProductTreeName", Nothing, oWindowList.Item(0))
        bIsCompCasnKit = CC_IsComponentPartsPDLKit(oWindowList.Item(0))
        ' The unit type is taken in three steps, and each later step overrides the one before:
        ' first the Unit Type answer, then the Replacement Item answer for field-service orders,
        ' then "Glass Only" for stand-alone glass component parts.
        strUnitType = CommonConstants.GetQuestionCurrentBackEndValue(oWindowList.Item(0), "Unit", "Unit Type")
        If CC_IsFieldService(oWindowList.Item(0)) = True Then
            strUnitType = CommonConstants.GetQuestionCurrentBackEndValue(oWindowList.Item(0), "Unit", "Replacement Item")
        End If
        If CC_IsStandAloneComponentPartsGlass(oWindowList.Item(0)) = True Then
            strUnitType = "Glass Only"
        End If

        bIsCGImyQPanelOnly = CC_IsCGImyQPanelOnly(oWindowList.Item(0))
        bHasComplementaryProduct = False
        ' A single complementary-product window anywhere in the list is enough to keep the whole
        ' assembly out of the VistaLuxe pass.
        For Each oWindow In oWindowList
            If CC_IsComplementaryProducts(oWindow) = True Then
                bHasComplementaryProduct = True
            End If
        Next oWindow
        ' The parent assembly is only used for the Jamb Cover rename below. When there is no
        ' parent, the assembly stands in for itself, so the name test can still run.
        oParentWrappingAssembly = CSSharedFunctions.BOM_GetParentAssembly(Common, oWrappingAssembly)
        'If there is no parent assembly for the wrapping assembly(like frame for an integral grille), use the wrapping assemblies attributes to dtermine production line
        If oParentWrappingAssembly Is Nothing Then oParentWrappingAssembly = oWrappingAssembly

        ' The BOM name replaces the tree name read earlier and is what every later name test uses.
        strWrappingAssemblyName = oWrappingAssembly.Name

        ' A jamb cover whose parent is a mull is treated as a mull cover, which sends it to the
        ' mull branch.
        If strWrappingAssemblyName = "Jamb Cover" AndAlso oParentWrappingAssembly.Name.Contains("Mull") Then
            strWrappingAssemblyName = "Mull Cover"
        End If

        ' Not binds tighter than Or, so this branch takes any name without "Mull", and also names
        ' such as "Mull Components" that contain "Components".
        If Not strWrappingAssemblyName.Contains("Mull") Or strWrappingAssemblyName.Contains("Components") Then

            ' The VistaLuxe pass needs a VistaLuxe first window or a panel-only order. It also
            ' needs no complementary product, no component casing kit, and a unit type that is
            ' neither glass-only nor screen-only.
            If (oWindowList.Item(0).SeriesName = "VistaLuxe Collection" _
                        Or bIsCGImyQPanelOnly) _
                        AndAlso bHasComplementaryProduct = False _
                        And bIsCompCasnKit = False _
                        And strUnitType <> "Glass Only" _
                        And strUnitType <> "Screen Only" Then

                'create seperate assemblies for windows, doors, and transoms
                intVistaLuxeDirectSetWindowCount = 0
                intVistaLuxeGeometricWindowCount = 0
                intVistaLuxeLooseReelCount = 0
                intVistaLuxeGlassOversizedCount = 0
                intVistaLuxeVistaLuxeArchCount = 0
                intVistaLuxeOtherShapeCount = 0
                intVistaLuxeRectangleCount = 0

                For Each oAWindow In oWindowList

                    ' Reset for each window, so one window's oversized pane does not mark the next
                    ' window.
                    bWindowHasGlassOversized = False

                    subAssembliesList = GetGlassSubAssemblies(oAWindow)
                    For Each oCurrentWindow In subAssembliesList
                        ' A pane counts as oversized when either side is over 94.25, because the
                        ' first two clauses already imply the last two. For example, 50 x 95
                        ' qualifies and 90 x 90 does not.
                        If (oCurrentWindow.Width > 46.25 And oCurrentWindow.Height > 94.25) _
                            OrElse (oCurrentWindow.Height > 46.25 And oCurrentWindow.Width > 94.25) _
                            OrElse oCurrentWindow.Width > 94.25 OrElse oCurrentWindow.Height > 94.25 Then
                            bWindowHasGlassOversized = True
                        End If
                    Next oCurrentWindow

                    bIsExteriorDoor = CC_IsExteriorDoor(oAWindow)
                    bIsSwingingDoorTransom = CC_IsSwingingDoorTransom(oAWindow)
                    strFrameType = CommonConstants.GetQuestionCurrentBackEndValue(oAWindow, "Unit", "Frame Type")
                    strFaceMount = CommonConstants.GetQuestionCurrentBackEndValue(oAWindow, "Unit", "Operation")
                    strExteriorDoorSideliteOperation = CommonConstants.GetQuestionCurrentBackEndValue(oAWindow, "Unit", "Sidelite Operation")

                    'get flush interior value from window properties, then redirect to the appropriate frame
                    strExteriorDoorFlushInteriorProduct = CommonConstants.GetQuestionCurrentBackEndValue(oAWindow.ParentWrapping, "Casing-Jambs-Trim", "Flush Interior Look")
                    ' The flag is true for an inswing VistaLuxe exterior door whose sidelite is
                    ' not fixed direct set, and for a swinging-door transom whose frame is not
                    ' direct set.
                    bProductLineisVistaLuxeandIsFlushInterior = False
                    If oAWindow.SeriesName = "VistaLuxe Collection" _
                        AndAlso strFaceMount = "Inswing" _
                        AndAlso ((bIsExteriorDoor And strExteriorDoorSideliteOperation <> "Fixed - Direct Set") _
                        Or (bIsSwingingDoorTransom And strFrameType <> "Direct Set")) Then
                        bProductLineisVistaLuxeandIsFlushInterior = True
                    End If
                    ' Each window falls into the first bucket whose test it passes, so a
                    ' radius-head geometric unit counts only as other shape. A window that matches
                    ' none of the tests is not counted at all.
                    If CustomString("ReturnWindowProductName", Nothing, oAWindow) = "Direct Set Corner Units" Then
                        intVistaLuxeDirectSetWindowCount += 1
                    ElseIf CC_IsRadiusHead(oAWindow) Then
                        intVistaLuxeOtherShapeCount = intVistaLuxeOtherShapeCount + 1
                    ElseIf CC_IsGeometric(oAWindow) Then
                        intVistaLuxeGeometricWindowCount += 1
                    ElseIf CC_IsVistaLuxeWoodCore(oAWindow) Then
                        intVistaLuxeLooseReelCount += 1
                    ElseIf CC_IsOtherShape(oAWindow) Then
                        intVistaLuxeOtherShapeCount += 1
                    ElseIf (bIsExteriorDoor _
                    Or (bIsSwingingDoorTransom _
                    And strFrameType <> "Direct Set")) Then

                        ' Door and transom units normally count as doors. The one exception is an
                        ' extension-jamb wrapping where the flush-interior flag is set but the
                        ' Flush Interior Look answer is not "Yes"; in that case the count is added
                        ' through the loop below, which stops after its first item.
                        If Not (oWrappingAssembly.Name.Contains("Extension Jambs") And bProductLineisVistaLuxeandIsFlushInterior And strExteriorDoorFlushInteriorProduct <> "Yes") Then
                            intVistaLuxeVistaLuxeArchCount += 1
                        Else
                            For Each oReelExtCasingTProp In oWindowList
                                intVistaLuxeVistaLuxeArchCount = intVistaLuxeVistaLuxeArchCount + 1
                                Exit For
                            Next oReelExtCasingTProp
                        End If
                    ElseIf bWindowHasGlassOversized Then
                        intVistaLuxeGlassOversizedCount += 1
                    ElseIf CC_IsRectangle(oAWindow) Then
                        intVistaLuxeRectangleCount += 1
                    End If
                Next oAWindow


                ' always get the geometric window
                bInstallJambExtAssembly = False
                ' The jamb-extension check only matters when at least one loose-reel, other-shape
                ' or geometric unit was counted.
                If intVistaLuxeLooseReelCount > 0 Or intVistaLuxeOtherShapeCount > 0 Or intVistaLuxeGeometricWindowCount > 0 Then
                    ' Jambs that are not applied yet, or are on back-order, are fitted in the
                    ' radius and direct set line when the wrapping is the extension jambs.
                    If oWrappingAssembly.Name = "Extension Jambs" And (oReelJambsApplied = "No" Or oReelJambsApplied = "Component Back-Order") Then
                        'IF IsComponentPart order and Jambs have not been applied yet, rip the reel apart and install jamb extensions on the window
                        bInstallJambExtAssembly = True
                    ElseIf oWrappingAssembly.Name = "Exterior Casing/Accessories" Then
                        ' For exterior casing, one part whose Ship Loose instruction is "Yes" is
                        ' enough; the loop stops at the first one.
                        For Each oAssemblyPart In oWrappingAssembly.Parts
                            strShipLooseParts = GetInstructionValues(oAssemblyPart.Instructions("Ship Loose"))
                            If strShipLooseParts = "Yes" Then
                                bInstallJambExtAssembly = True
                                Exit For
                            End If
                        Next oAssemblyPart
                    End If
                End If

                ' The first matching test wins. Direct-set corner units, or a jamb-extension case,
                ' go to radius and direct set. Next any door goes to the door line, then shaped
                ' units with no door and no rectangle. Oversized glass follows, and everything
                ' else goes to the window line. For example, one geometric unit plus one rectangle
                ' with no door falls through to "VistaLuxe Window Assembly".
                If intVistaLuxeDirectSetWindowCount > 0 AndAlso bInstallJambExtAssembly = False Then
                    Return "Radius and Direct Set Assembly"
                ElseIf bInstallJambExtAssembly Then
                    Return "Radius and Direct Set Assembly"
                ElseIf intVistaLuxeVistaLuxeArchCount > 0 AndAlso bInstallJambExtAssembly = False Then
                    Return "VistaLuxe Door Assembly"
                ElseIf (intVistaLuxeOtherShapeCount > 0 Or intVistaLuxeGeometricWindowCount > 0 Or intVistaLuxeLooseReelCount > 0) And intVistaLuxeVistaLuxeArchCount = 0 And intVistaLuxeRectangleCount = 0 Then
                    Return "Radius and Direct Set Assembly"
                ElseIf intVistaLuxeGlassOversizedCount > 0 Then
                    ' create a loose glass oversized assembly
                    Return "Bradedor VistaLuxe Oversized"
                ElseIf (intVistaLuxeOtherShapeCount > 0 Or intVistaLuxeGeometricWindowCount > 0) And intVistaLuxeVistaLuxeArchCount > 0 Then
                    Return "VistaLuxe Door Assembly"
                Else 'standard casement type assembly
                    Return "VistaLuxe Window Assembly"
                End If
            ElseIf bIsCompCasnKit = True Then
                Return "Bradedor PDL"
            ElseIf Common.Windows(0).SeriesName = "VistaLuxe Collection AL" Then
                Return "VistaLuxe AL Assembly"
            ElseIf strUnitType = "Screen Only" Then
                Return "Loose Screen Only"
            Else
                ' General pass: each window adds to one family counter, chosen by its product name
                ' and then by series, shape or model. Product names not listed in the Select add
                ' nothing.
                For iIndex As Integer = 0 To oWindowList.Count - 1

                    bIsGeometric = (CC_IsGeometric(oWindowList(iIndex)))
                    bIsRadius = (CC_IsRadiusHead(oWindowList(iIndex)))

                    strProduct = CustomString("ReturnWindowProductName", Nothing, oWindowList(iIndex))
                    strModelNo = CommonConstants.GetQuestionCurrentBackEndValue(oWindowList(iIndex), "Unit", "Model")
                    bIsVistaLuxeSeries = (oWindowList(iIndex).SeriesName.ToString = "VistaLuxe Collection")
                    ' Only these four slider names count as sliding windows. Together with the
                    ' VistaLuxe series they route to the sliding window line instead of double
                    ' hung.
                    bIsSlidingWindow = (strProduct = "Single Sliding Window" Or strProduct = "Double Sliding Window" Or strProduct = "Triple Sliding Window" Or strProduct = "Quad Sliding Window")
                    bIsVistaLuxeSliders = (bIsVistaLuxeSeries And bIsSlidingWindow)
                    bIsOtherShape = CC_IsOtherShape(oWindowList(iIndex))
                    strBlindStopYesNo = CommonConstants.GetQuestionCurrentBackEndValue(oWindowList(iIndex), "Unit", "Radius Blind Stop/Casing")
                    ' Reset for each window, so only a literal "Yes" answer on this window sets
                    ' the flag.
                    bBlindStopYesNo = False
                    If strBlindStopYesNo = "Yes" Then
                        bBlindStopYesNo = True
                    End If

                    Select Case strProduct
                        Case "Casement", "Awnings", "Casement/Awning Picture", "Casement Bay", "Casement Bow", "French Casement", "Inswing Casement", "Inswing French Casement"
                            ' Vivante units of any listed family except sliders, folding and
                            ' multi-slide doors and tilt-turn units are counted only in the Fort
                            ' Collins tally.
                            If oWindowList(iIndex).SeriesName = "Vivante Windows and Doors" Then
                                iDirectShoreFractionMaxCount += 1
                            ElseIf bIsRadius Or bIsGeometric Or bIsOtherShape Then
                                iRadiusDirectSetMaxCount += 1
                            Else
                                iGeometricMaxCount += 1
                            End If
                        Case "Double Hung", "Sliders", "Single Hung", "Single Slider", "Triple Sliders", "Double Hung Bay", "Single Hung Bay", "Pocket Window", "Double/Single Hung Studio", "Double Hung Studio", "Single Hung Studio", "Sash Kits", "Single Sliding Window", "Double Sliding Window", "Triple Sliding Window", "Quad Sliding Window"
                            ' Shaped hung units, and hung units with a radius blind stop or
                            ' casing, are counted under radius direct set, ahead of the model #916
                            ' and VistaLuxe slider test.
                            If bIsRadius Or bIsGeometric Or bIsOtherShape Or bBlindStopYesNo Then
                                iRadiusDirectSetMaxCount += 1
                            ElseIf strModelNo = "#916" Or bIsVistaLuxeSliders Then
                                iSlidingWindowMaxCount += 1
                            Else
                                iDoubleHungMaxCount += 1
                            End If
                        Case "Sliding Door", "SingleSlidingDoor", "DoubleSlidingDoor", "TripleSlidingDoor", "QuadSlidingDoor"
                            iSlidingDoorMaxCount += 1
                        Case "Direct Set"
                            If oWindowList(iIndex).SeriesName = "Vivante Windows and Doors" Then
                                iDirectShoreFractionMaxCount += 1
                            End If
                        Case "Exterior Swinging Door", "Commercial Swinging Door", "Pivot Door"
                            If oWindowList(iIndex).SeriesName = "Vivante Windows and Doors" Then
                                iDirectShoreFractionMaxCount += 1
                            ElseIf bIsRadius Or bIsGeometric Or bIsOtherShape Then
                                iRadiusDoorMaxCount += 1
                            Else
                                iSwingingDoorMaxCount += 1
                            End If
                        Case "Folding Door", "Folding Window"
                            iFoldingDoorMaxCount += 1
                        Case "Multi Slide Door", "Lift and Slide Door"
                            iMultiSlideMaxCount += 1
                        Case "Swinging Door Transom", "Sliding Door Transom", "Double/Single Hung Transom", "Casement/Awning Transom"
                            If oWindowList(iIndex).SeriesName = "Vivante Windows and Doors" Then
                                iDirectShoreFractionMaxCount += 1
                            Else
                                ' A non-Vivante transom takes its workcenter from the attribute
                                ' table, from the frame row or from the sash row for sash-only
                                ' units. That name then picks the counter. A name not listed below
                                ' adds nothing.
                                strTransomWorkcenter = GetTransomWorkCenterFromAttributeTable(oWindowList(iIndex), "Frame")

                                If strUnitType = "Sash Only" Then
                                    strTransomWorkcenter = GetTransomWorkCenterFromAttributeTable(oWindowList(iIndex), "Sash")
                                End If

                                Select Case strTransomWorkcenter
                                    Case "Swing Door Transom Assembly", "Swing Door Assembly"
                                        iSwingingTransomMaxCount += 1
                                    Case "Radius and Direct Set Assembly"
                                        ' A transom routed to radius and direct set counts as
                                        ' radius only if it has a radius head; otherwise it goes
                                        ' into the corner-unit tally, which the ranking below
                                        ' treats the same way.
                                        If bIsRadius Then
                                            iRadiusDirectSetMaxCount += 1
                                        Else
                                            iDirectShoreDirectSetFractionMaxCount += 1
                                        End If
                                    Case "Casement Assembly"
                                        iGeometricMaxCount += 1
                                    Case "Double Hung Assembly"
                                        iDoubleHungMaxCount += 1
                                    Case "Sliding Window Assembly"
                                        iSlidingWindowMaxCount += 1
                                    Case "Casement Push Out Assembly"
                                        iHornBillMaxCount += 1
                                    Case "KKRON Prep"
                                        iKKRONPrepCount += 1
                                    Case "Majesta Assembly"
                                        iMajestaMaxCount += 1
                                    Case "Tilt-Turn Assembly"
                                        iTiltTurnMaxCount += 1
                                End Select
                            End If
                        Case "Tilt-Turn", "Tilt-Turn Picture", "Tilt-Turn Transom"
                            iTiltTurnMaxCount += 1
                        Case "Casement/Awning Corner Units"
                            iDirectShoreDirectSetFractionMaxCount += 1
                    End Select
                Next iIndex

                ' The same jamb-extension test as in the VistaLuxe pass, applied here when any
                ' radius or direct-set unit was counted.
                bExtJambLooseParts = False
                If iRadiusDirectSetMaxCount > 0 Or iDirectShoreDirectSetFractionMaxCount > 0 Then

                    If oWrappingAssembly.Name = "Extension Jambs" And (oReelJambsApplied = "No" Or oReelJambsApplied = "Component Back-Order") Then
                        'IF IsComponentPart order and Jambs have not been applied yet, rip the reel apart and install jamb extensions on the window
                        bExtJambLooseParts = True
                    ElseIf oWrappingAssembly.Name = "Exterior Casing/Accessories" Then
                        For Each oAssemblyPart In oWrappingAssembly.Parts
                            strExtJambExteriorLooseParts = GetInstructionValues(oAssemblyPart.Instructions("Ship Loose"))
                            If strExtJambExteriorLooseParts = "Yes" Then
                                bExtJambLooseParts = True
                                Exit For
                            End If
                        Next oAssemblyPart
                    End If
                End If

                ' The first counter above zero decides the line. For example, an order with one
                ' folding door and three casements gets "Folding Door Assembly", because folding
                ' doors are checked first.
                If iFoldingDoorMaxCount > 0 Then
                    ProductionLine = "Folding Door Assembly"
                ElseIf iDirectShoreFractionMaxCount > 0 Then
                    ProductionLine = "Fort Collins Window and Door Assembly"
                ElseIf iMultiSlideMaxCount > 0 Then
                    ProductionLine = "MultiSlide Door Assembly"
                ElseIf bExtJambLooseParts Then
                    ProductionLine = "Radius and Direct Set Assembly"
                ElseIf iRadiusDoorMaxCount > 0 Then
                    ProductionLine = "Radius Door Assembly"
                ElseIf iSwingingDoorMaxCount > 0 Then
                    ProductionLine = "Exterior Door Assembly"
                    ' A swinging door wrapped in extension jambs alongside a transom goes to the
                    ' transom line if any window has an inswing Operation answer.
                    If oWrappingAssembly.Name = "Extension Jambs" And iSwingingTransomMaxCount > 0 Then
                        For Each oAWindow In oWindowList
                            strOperation = CommonConstants.GetQuestionCurrentBackEndValue(oAWindow, "Unit", "Operation")
                            If strOperation = "Inswing" Then
                                ProductionLine = "Swing Door Transom Assembly"
                                Exit For
                            End If
                        Next oAWindow
                    End If
                ElseIf iSlidingDoorMaxCount > 0 Then
                    ProductionLine = "Sliding Patio Door Assembly"

                    'if we have an extension jamb and we're shipping loose parts, ship a radius and direct set assembly
                    If oWrappingAssembly.Name = "Extension Jambs" And (iDirectShoreDirectSetFractionMaxCount > 0 Or iRadiusDirectSetMaxCount > 0) Then
                        For Each oAWindow In oWindowList
                            ProductionLine = "Radius and Direct Set Assembly"
                        Next oAWindow
                    End If

                ElseIf iDirectShoreDirectSetFractionMaxCount > 0 Or iRadiusDirectSetMaxCount > 0 Then
                    ProductionLine = "Radius and Direct Set Assembly"
                ElseIf iSwingingTransomMaxCount > 0 Then
                    ProductionLine = "Swing Door Transom Assembly"
                ElseIf iDoubleHungMaxCount > 0 Then
                    ProductionLine = "Double Hung Assembly"
                ElseIf iSlidingWindowMaxCount > 0 Then
                    ProductionLine = "Sliding Window Assembly"
                ElseIf iGeometricMaxCount > 0 Then
                    ProductionLine = "Casement Assembly"
                ElseIf iHornBillMaxCount > 0 Then
                    ProductionLine = "Casement Push Out Assembly"
                ElseIf iMajestaMaxCount > 0 Then
                    ProductionLine = "Majesta Assembly"
                ElseIf iKKRONPrepCount > 0 Then
                    ProductionLine = "KKRON Prep"
                ElseIf iTiltTurnMaxCount > 0 Then
                    ProductionLine = "Tilt-Turn Assembly"
                End If

                'check for Sets1 or Sets2 series exterior casing
                bIsShipLoose = False
                bExteriorCasingDoorVentCountLooseParts = False
                bExteriorCasingApplied = False
                bExteriorCasingAccessoriesLooseParts = False

                ' The flag is set when any casing part is neither shipped loose nor a loose vinyl
                ' accessory. For example, one part with both instructions answered "No" sets it.
                If oWrappingAssembly.Name.Contains("Exterior Casing") Then
                    For Each oAssemblyPart In oWrappingAssembly.Parts
                        If GetInstructionValues(oAssemblyPart.Instructions("Ship Loose")) <> "Yes" _
                        And GetInstructionValues(oAssemblyPart.Instructions("Loose Vinyl Accessories")) <> "Yes" Then
                            bExteriorCasingAccessoriesLooseParts = True
                        End If
                    Next oAssemblyPart
                End If

                ' Casing counts as applied when the Apply Exterior Casing answer is "Yes" or at
                ' least one casing part stays on the unit.
                If oWrappingAssembly.Name.Contains("Exterior Casing") And (strApplyExteriorCasing = "Yes" Or bExteriorCasingAccessoriesLooseParts) Then
                    bExteriorCasingApplied = True
                End If

                'installjambs
                If oWrappingAssembly.Name.Contains("Jambs") And oReelJambsApplied = "Yes" Then
                    bExteriorCasingApplied = True
                End If

                'check for Sets1 or Sets2 product series
                If (oWrappingAssembly.Name.Contains("Exterior Casing") Or oWrappingAssembly.Name.Contains("Jambs") Or oWrappingAssembly.Name.Contains("Interior Casing")) _
                    AndAlso oWindowList.Item(0).SeriesName <> "Vivante Windows and Doors" Then
                    If iRadiusDoorMaxCount > 0 Then
                        ProductionLine = "Radius Door Assembly"
                    ElseIf iRadiusDirectSetMaxCount > 0 And bExteriorCasingApplied = False Then
                        ProductionLine = "Radius and Direct Set Assembly"
                    End If
                End If
            End If

            ' Glass-only units go to the loose glass line unless door glass is supplied through
            ' the Bradedor path. This replaces any line picked above.
            If strUnitType = "Glass Only" And CC_CreateDoorGlass_BradedorSupply(Common.Windows.Item(0)) = False Then
                ProductionLine = "Loose Glass Only"

                strGlazingBead = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows.Item(0), "Glass", "Glazing Bead")
                If strGlazingBead = "Included" Then
                    ProductionLine = ProductionLine & " w/Glazing Bead"
                End If
            ElseIf strUnitType = "Screen Only" Then
                ProductionLine = "Loose Screen Only"
            End If

        ElseIf strWrappingAssemblyName.Contains("Mull") Then

            ' The visual indicator identifies which mull in Common.Mulls this wrapping belongs to.
            ' The mull type chooses between the factory and field rules. Any other mull type skips
            ' both and returns the empty starting value.
            strVisualIndicator = GetInstructionValues(oWrappingAssembly.Instructions("Mull Visual Indicator"))

            strMullType = GetInstructionValues(oWrappingAssembly.Instructions("Mull Type"))

            Select Case strMullType

                Case "FactoryMull"

                    For Each oMullCastMulled In Common.Mulls
                        If oMullCastMulled.VisualIndicator = strVisualIndicator Then

                            ' Find all the windows in the mull to determine what kind of a product it is based on the mull type
                            Dim oMullWindowList As New WindowList
                            ' Vertical mulls join top and bottom windows, and horizontal mulls
                            ' join left and right windows. Other orientations leave the list
                            ' empty.
                            Select Case oMullCastMulled.MullOrientation
                                Case MullOrientations.Vertical 'Vertical

                                    For Each oReelExtCasingTProp In oMullCastMulled.TopWindows
                                        oMullWindowList.Add(oReelExtCasingTProp)
                                    Next
                                    For Each oReelExtCasingBProp In oMullCastMulled.BottomWindows
                                        oMullWindowList.Add(oReelExtCasingBProp)
                                    Next

                                Case MullOrientations.Horizontal

                                    For Each oReelExtCasingLProp In oMullCastMulled.LeftWindows
                                        oMullWindowList.Add(oReelExtCasingLProp)
                                    Next
                                    For Each oReelExtCasingRProp In oMullCastMulled.RightWindows
                                        oMullWindowList.Add(oReelExtCasingRProp)
                                    Next


                            End Select

                            ' The flag starts true and is cleared as soon as one window's line
                            ' differs from the first window's line.
                            bIsDirectSetFlag = True
                            strProductLine = ""
                            For Each oMulledWindow As AWindow In oMullWindowList
                                strCurrentProductLine = GetProductionLine_Units_Wood(oMulledWindow, "Unit")
                                ' Oversized VistaLuxe units are treated as ordinary VistaLuxe
                                ' windows here, so glass size alone does not split a mull.
                                If strCurrentProductLine = "Bradedor VistaLuxe Oversized" Then
                                    strCurrentProductLine = "VistaLuxe Window Assembly"
                                End If
                                If strProductLine = "" Then
                                    strProductLine = strCurrentProductLine
                                ElseIf strProductLine <> strCurrentProductLine Then
                                    bIsDirectSetFlag = False
                                End If
                            Next
                            ' When all windows agree, their shared line is returned; an empty
                            ' window list returns the empty starting value. When they disagree,
                            ' the function starts over on the order's first top-level assembly.
                            If bIsDirectSetFlag = True Then
                                Return strProductLine
                            Else
                                Return GetProductionLine_Wrapping_Wood(Common, Common.MultiLevelBOM.Item(0))
                            End If
                        End If
                    Next oMullCastMulled

                Case "FieldMull"
                    bDirectSetFlag = False
                    bIsRadiusHead = False
                    ' Field mulls look at every window in the first window's mulled group, not
                    ' only the windows on one mull.
                    For Each oCurrentSMGWindow As AWindow In oMulledGroup.WIDs

                        strCurrentProductLine = GetProductionLine_Units_Wood(oCurrentSMGWindow, "Unit")
                        If strCurrentProductLine = "Radius Door Assembly" Then
                            bDirectSetFlag = True
                        ElseIf strCurrentProductLine = "Radius and Direct Set Assembly" Then
                            bIsRadiusHead = True
                        End If
                    Next
                    ' One radius door in the group sends the whole mull to the radius door line.
                    ' Otherwise any radius direct-set unit decides it, and failing that the
                    ' function starts over on the first top-level assembly.
                    If bDirectSetFlag Then
                        Return "Radius Door Assembly"
                    ElseIf bIsRadiusHead = True Then
                        Return "Radius and Direct Set Assembly"
                    Else
                        Return GetProductionLine_Wrapping_Wood(Common, Common.MultiLevelBOM.Item(0))
                    End If

            End Select

        End If
        ' This is reached by both non-mull passes, and by a factory mull whose visual indicator
        ' matches no entry in Common.Mulls.
        Return ProductionLine

    End Function

#End Region

#End Region

End Class
