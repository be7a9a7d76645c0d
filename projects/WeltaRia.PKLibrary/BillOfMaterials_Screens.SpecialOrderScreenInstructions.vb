' Builds the special-order screen section of a bill of materials for one window or door, using the
' window's configuration answers and the screen assembly passed in. The method first sets
' unit-type flags and a production line code. These come from CC_ helpers, or, for stand-alone
' component parts, from the text of the chosen component product. It then rewrites the assembly's
' "Screen" part along one of three routes: pleated retractable sliding screens, retractable
' screens priced by a size lookup, or purchased screens tagged with a vendor ID. For non-vinyl
' screens it then picks special-order channel or wood parts and inventory-method instructions, and
' it adds an astragal when needed. Later steps read flags, the line code and the colour that
' earlier steps may have changed, so the order of steps matters.
Imports System.Data.OleDb
Imports ZALDETIA.DataLayer
Imports TormeVex
Imports ZALDETIA.DataAccessLayer

Partial Public Class BillOfMaterials_Screens
    Inherits VSAPKLibrary
    ''' <summary>
    ''' Returns nothing. Its whole result is the instructions and parts it adds to oAssembly and the
    ''' changes it makes to that assembly's part keyed "Screen".
    ''' </summary>
    Private Sub SpecialOrderScreenInstructions(ByVal oWindow As Window, ByVal oAssembly As CommonLibrary.MultilevelBom)
        Dim strScreenMeshType As String = ""
        ' Starts as the Hardware-Accessories "Screen" answer. For stand-alone component parts it
        ' is replaced by the component product text, and possibly by one of four fixed names.
        ' Almost every later branch tests this value.
        Dim strProductionLineCode As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True)
        Dim strMeshType As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Mesh Type", True)
        Dim strProductSequenceCode As String = CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)
        ' This colour is used for lookups, part colours and the stock-colour checks. The
        ' retractable route can overwrite it with a coded colour such as "03 White" before the
        ' later steps read it.
        Dim strScreenDefaultColor As String = CustomString("ReturnScreenColor", Nothing, oWindow)
        ' The finish code from the Screen finish description. It can be replaced by the interior
        ' frame finish after the vendor section.
        Dim strFinishCode As String = GetSpeciesFinishColorDescription(oWindow, "Screen").DW_Finish
        Dim bIsRadiusHead As Boolean = CC_IsRadiusHead(oWindow)
        Dim bIsGeometric As Boolean = CC_IsGeometric(oWindow)
        Dim bIsVinylScreen As Boolean = CC_IsVinyl(oWindow)
        Dim bIsFoldingDoorOrWindow As Boolean = CC_IsFoldingDoorOrWindow(oWindow)
        Dim bIsMultiSlide As Boolean = CC_IsMultiSlide(oWindow)
        Dim bIsUserOnDevServer As Boolean = CC_IsUserOnDevServer(oWindow)
        ' Set from CC_IsWoodScreen. For stand-alone component parts the product-text test below
        ' can also turn it on, but nothing turns it off.
        Dim bIsEquipartScreen As Boolean = CC_IsWoodScreen(oWindow)
        Dim bStandAloneComponentParts As Boolean = CC_IsStandAloneComponentPartsScreen(oWindow)
        ' These unit-type flags start False. For stand-alone parts they are filled from the
        ' component product text. Otherwise they are filled from CC_ helpers, but only inside the
        ' retractable route and the special-order channel block.
        Dim bIsSingleSliding As Boolean = False
        Dim bIsDoubleSliding As Boolean = False
        Dim bIsTripleSliding As Boolean = False
        Dim bIsQuadSliding As Boolean = False
        Dim bIsExterior As Boolean = False
        Dim bIsTiltTurn As Boolean = False
        Dim bIsSlidingDoor As Boolean = False
        Dim bIsDoubleHung As Boolean = False
        Dim bIsSingleHung As Boolean = False
        Dim bIsDoubleHungBay As Boolean = False
        Dim bIsSingleHungBay As Boolean = False
        Dim bIsPocketWindow As Boolean = False
        Dim bIsDoubleSlider As Boolean = False
        Dim bIsTripleSlider As Boolean = False
        Dim bIsCasement As Boolean = False
        Dim bIsAwning As Boolean = False
        Dim bIncludeWoodParts As Boolean = False
        ' Here only an exact "Yes" turns wood parts on. The retractable route re-reads the same
        ' answer with the opposite test.
        Dim strIncludeWoodParts As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Include Wood Parts")
        If strIncludeWoodParts = "Yes" Then bIncludeWoodParts = True
        'GET DOOR OR WINDOW COMPONENT PRODUCT
        If bStandAloneComponentParts Then
            ' Stand-alone component parts take their series and product from the Component Parts
            ' group instead of the unit questions.
            Dim strComponentPartSeries As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Series")
            Dim strComponentProduct As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product")
            strProductionLineCode = strComponentProduct
            'GET THE PROPER WOOD SCREEN TYPES FOR THE SPECIAL ORDER SCREEN ASSEMBLY
            'Extruded Fiber Glass Screens such as Quanex/Seamless or Rite Screen
            'All Fiber Glass Sliding Windows and Doors will be included on all of the Fiberglass Router Programs and will not be special order
            If strComponentPartSeries = "Latitude Series" Or strComponentPartSeries = "Windquest Series" Or strComponentPartSeries = "Teutonic Series" Or strComponentPartSeries = "Forgent Series" Then
                ' Any of the four listed series forces the vinyl flag. That sends the part down
                ' the vinyl vendor branch and ends the method early at the vinyl exit.
                bIsVinylScreen = True
            End If
            ' Each test is a separate substring check, so one product can set several flags. For
            ' example, "Single Sliding Door" sets both the single-sliding and the sliding-door
            ' flags. The bay flags are never set here; only the CC_ helpers fill them.
            If strComponentProduct.Contains("Single Sliding") Then bIsSingleSliding = True
            If strComponentProduct.Contains("Triple Sliding") Then bIsTripleSliding = True
            If strComponentProduct.Contains("Double Sliding") Then bIsDoubleSliding = True
            If strComponentProduct.Contains("Quad Sliding Window") Then bIsQuadSliding = True
            If strComponentProduct.Contains("Exterior Door") Then bIsExterior = True
            If strComponentProduct.Contains("Tilt Turn") Then bIsTiltTurn = True
            If strComponentProduct.Contains("Sliding Door") Then bIsSlidingDoor = True
            If strComponentProduct.Contains("Folding Door") Or strComponentProduct.Contains("Folding Window") Then bIsFoldingDoorOrWindow = True
            If strComponentProduct.Contains("Multi Slide Door") Then bIsMultiSlide = True
            If strComponentProduct.Contains("Double Hung") Then bIsDoubleHung = True
            If strComponentProduct.Contains("Single Hung") Then bIsSingleHung = True
            If strComponentProduct.Contains("Pocket Window") Then bIsPocketWindow = True
            If strComponentProduct.Contains("Double Slider") Then bIsDoubleSlider = True
            If strComponentProduct.Contains("Triple Slider") Then bIsTripleSlider = True
            If strComponentProduct.Contains("Casement") Then bIsCasement = True
            If strComponentProduct.Contains("Awning") Then bIsAwning = True
            ' VB gives And priority over Or and evaluates every operand. So this reads: a Swinging
            ' Screen on a non-exterior product, or any Wrap product, or a Retractable product that
            ' is not vinyl, tilt-turn or single/double/triple/quad sliding.
            If strComponentProduct.Contains("Swinging Screen") And bIsExterior = False Or strComponentProduct.Contains("Wrap") Or strComponentProduct.Contains("Retractable") And bIsVinylScreen = False And bIsTiltTurn = False And bIsSingleSliding = False And bIsDoubleSliding = False And bIsTripleSliding = False And bIsQuadSliding = False Then
                bIsEquipartScreen = True
            End If
            ' The first matching text wins, so the longer retractable names are tested
            ' before "Retractable Screen".
            If strComponentProduct.Contains("Swinging Screen") Then
                ' A product matching none of the four names keeps its full product text as the
                ' production line code. The later Contains("Wrap Screen") tests then see that
                ' text.
                strProductionLineCode = "Swinging Screen"
            ElseIf strComponentProduct.Contains("Multi Slide Door Retractable Screen") Or strComponentProduct.Contains("Folding Door Retractable Screen") Or strComponentProduct.Contains("Folding Window Retractable Screen") Then
                strProductionLineCode = "Pleated Retractable Sliding Screen"
            ElseIf strComponentProduct.Contains("Retractable Screen") Then
                strProductionLineCode = "Retractable Screen"
            ElseIf strComponentProduct.Contains("Half Screen") Then
                strProductionLineCode = "Half Screen"
            End If
        End If
        Dim strScreenPlungerPinLocation As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Plunger/Pin Location")
        Dim strScreenHandleLocation As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Handle Location")
        Dim strScreenCrossBarLocation As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Cross Bar Location")
        Dim strScreenLocationLeftSideTopPlunger As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Left Side OSV - Top Plunger Location")
        Dim strScreenLocationLeftSideBottomPlunger As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Left Side OSV - Bottom Plunger Location")
        Dim strScreenLocationRightSideTopPlunger As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Right Side OSV - Top Plunger Location")
        Dim strScreenLocationRightSideBottomPlunger As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Right Side OSV - Bottom Plunger Location")
        Dim strEquipBoxScreenLocationRightSideTopPlunger As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Right Side OSV - Top Plunger Location")
        Dim strEquipBoxScreenLocationRightSideBottomPlunger As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Right Side OSV - Bottom Plunger Location")
        ' An assembly with no parts skips all part rewriting, but still runs the channel,
        ' inventory and astragal steps after the vinyl check.
        If oAssembly.Parts.Count <> 0 Then
            oAssembly.Description = "Screen"
            'Screen
            Dim oPart As CommonLibrary.MultilevelBomPart = oAssembly.Parts.Item("Screen")
            If oPart IsNot Nothing Then
                ' The pleated route needs two things: a folding, or multi-slide, flag, and the
                ' production line code equal to the pleated name.
                If (bIsFoldingDoorOrWindow Or bIsMultiSlide) And strProductionLineCode = "Pleated Retractable Sliding Screen" Then
                    Dim oTempList As New CommonLibrary.MultilevelBomInstructionList
                    ' Of the existing part's instructions, only "Screen Location" carries over
                    ' into the new parts' lists. The old part keeps everything and is flagged for
                    ' removal just below.
                    For Each oInstruction As CommonLibrary.MultilevelBomInstruction In oPart.Instructions
                        Select Case oInstruction.Name
                            Case "Screen Location" : oTempList.Add(oInstruction)
                        End Select
                    Next
                    ' Replacement parts follow only for the two kit types and the ZigZag type. Any
                    ' other pleated type leaves just this removal marker.
                    oPart.Instructions.Add(New MultilevelBomInstruction("RemoveAssembly", "True"))

                    Dim strGeniusScreenProduct As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen Operation")
                    Dim dScreenWidth As Single = 0
                    Dim dScreenHeight As Single = CustomValue("ReturnScreenOSMH", oWindow.ParentCommon, oWindow)
                    ' "Left" is tested first, so a name containing both words takes the left
                    ' width. A name with neither word uses the general OSM width.
                    If oAssembly.Name.Contains("Left") Then
                        dScreenWidth = CustomValue("ReturnFDLeftScreenOSMW", oWindow.ParentCommon, oWindow)
                    ElseIf oAssembly.Name.Contains("Right") Then
                        dScreenWidth = CustomValue("ReturnFDRightScreenOSMW", oWindow.ParentCommon, oWindow)
                    Else
                        dScreenWidth = CustomValue("ReturnScreenOSMW", oWindow.ParentCommon, oWindow)
                    End If
                    Dim strPleatedRetractableSlidingScreenType As String = CustomString("ReturnPleatedRetractableSlidingScreenType", oWindow.ParentCommon, oWindow)
                    If strPleatedRetractableSlidingScreenType = "Brio T-Kit" Or strPleatedRetractableSlidingScreenType = "Brio L-Kit" Then
                        Dim strScreenProduct As String = ""
                        ' Removing the prefix leaves "T-Kit" or "L-Kit", which becomes part of the
                        ' frame product name looked up below.
                        Dim strBackFrame As String = Replace(strPleatedRetractableSlidingScreenType, "Brio ", "")
                        ' Looks up the product by name, attribute group "30", width and height. An
                        ' empty or "Not Available" result falls back to a special-order name built
                        ' from the colour, so a part is created either way.
                        strScreenProduct = DataAccess.LookupDimAttr("Pleated Retractable Sliding Screen " & strScreenDefaultColor, "30", dScreenWidth, dScreenHeight, Nothing)
                        If strScreenProduct = "" Or strScreenProduct = "Not Available" Then strScreenProduct = ("Special Retractable Screen " & strScreenDefaultColor)
                        ' The track kit part gets its own list: Screen Location plus one pair
                        ' of cut width and height instructions.
                        Dim oTrackKitList As New CommonLibrary.MultilevelBomInstructionList
                        oTrackKitList.AddRange(oTempList)
                        oTempList.Add(New CommonLibrary.MultilevelBomInstruction("Screen Cut Width", CStr(dScreenWidth)))
                        oTempList.Add(New CommonLibrary.MultilevelBomInstruction("Screen Cut Height", CStr(dScreenHeight)))
                        ' The screen part gets Screen Location plus one cut pair. The track kit
                        ' part that follows shares the lookup IDs but receives its own list and
                        ' the description "Screen Track Kit".
                        CreatePartByLookup(oAssembly, "Screen", "BSCFD", "", strScreenProduct, 1, strScreenDefaultColor, "Screen", strProductSequenceCode, oTempList)
                        strScreenProduct = DataAccess.LookupDimAttr("Pleated Retractable Sliding Screen Frame " & strBackFrame & " " & strScreenDefaultColor, "30", dScreenWidth, dScreenHeight, Nothing)
                        If strScreenProduct = "" Or strScreenProduct = "Not Available" Then strScreenProduct = ("Special Retractable Screen Frame " & strBackFrame & " " & strScreenDefaultColor)
                        oTrackKitList.Add(New CommonLibrary.MultilevelBomInstruction("Screen Cut Width", CStr(dScreenWidth)))
                        oTrackKitList.Add(New CommonLibrary.MultilevelBomInstruction("Screen Cut Height", CStr(dScreenHeight)))
                        CreatePartByLookup(oAssembly, "Screen", "BSCFD", "", strScreenProduct, 1, strScreenDefaultColor, "Screen Track Kit", strProductSequenceCode, oTrackKitList)
                        ' Assembly-level cut list: the screen, head channel and sill channel all
                        ' use the width unchanged. Each value is written twice, as a decimal and
                        ' as a fraction with an inch mark appended.
                        oAssembly.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Screen Cut Width", CStr(dScreenWidth)))
                        oAssembly.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Screen Cut Width (Fractional Inches)", CommonLibrary.GeneralMath.ConvertDecimalToFraction(dScreenWidth) & """"))
                        oAssembly.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Screen Cut Height", CStr(dScreenHeight)))
                        oAssembly.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Screen Cut Height (Fractional Inches)", CommonLibrary.GeneralMath.ConvertDecimalToFraction(dScreenHeight) & """"))
                        oAssembly.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Head Channel Cut Length", CStr(dScreenWidth)))
                        oAssembly.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Head Channel Cut Length (Fractional Inches)", CommonLibrary.GeneralMath.ConvertDecimalToFraction(dScreenWidth) & """"))
                        oAssembly.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Sill Channel Cut Length", CStr(dScreenWidth)))
                        oAssembly.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Sill Channel Cut Length (Fractional Inches)", CommonLibrary.GeneralMath.ConvertDecimalToFraction(dScreenWidth) & """"))
                        If strPleatedRetractableSlidingScreenType = "Brio T-Kit" Then
                            ' Side channels are the height minus a deduction that depends on the
                            ' kit. For an 80 inch height, the T-Kit gives 76.509 and the L-Kit
                            ' below gives 77.25.
                            oAssembly.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Side Channel Cut Length", CStr(dScreenHeight - 3.491)))
                            oAssembly.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Side Channel Cut Length (Fractional Inches)", CommonLibrary.GeneralMath.ConvertDecimalToFraction(dScreenHeight - 3.491) & """"))
                        ElseIf strPleatedRetractableSlidingScreenType = "Brio L-Kit" Then
                            oAssembly.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Side Channel Cut Length", CStr(dScreenHeight - 2.75)))
                            oAssembly.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Side Channel Cut Length (Fractional Inches)", CommonLibrary.GeneralMath.ConvertDecimalToFraction(dScreenHeight - 2.75) & """"))
                        End If
                        ' The mesh and snap cover deductions are the same for both kits. An 80
                        ' inch height gives a 78.703125 mesh length and a 78.15625 snap cover
                        ' length.
                        oAssembly.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Screen Mesh Cut Length", CStr(dScreenHeight - 1.296875)))
                        oAssembly.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Screen Mesh Cut Length (Fractional Inches)", CommonLibrary.GeneralMath.ConvertDecimalToFraction(dScreenHeight - 1.296875) & """"))
                        oAssembly.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Snap Cover Cut Length", CStr(dScreenHeight - 1.84375)))
                        oAssembly.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Snap Cover Cut Length (Fractional Inches)", CommonLibrary.GeneralMath.ConvertDecimalToFraction(dScreenHeight - 1.84375) & """"))
                    ElseIf strPleatedRetractableSlidingScreenType = "Genius ZigZag" Then
                        Dim strFinishColor As String = strScreenDefaultColor
                        ' Only White and Dark Brown get a colour code suffix in the purchase
                        ' description. Every other colour passes through unchanged.
                        Select Case strFinishColor
                            Case "White"
                                strFinishColor = strFinishColor & " (RAL9010)"
                            Case "Dark Brown"
                                strFinishColor = strFinishColor & " (RAL8014)"
                        End Select
                        Dim dFoldingDoorScreenPrice As Single = CustomValue("ReturnFoldingDoorScreenCost", oWindow.ParentCommon, oWindow)
                        Dim strFoldingDoorScreenPrice As String = ""
                        ' Compares the cost with its two-place formatted form. A cost such as
                        ' 412.5 is written as "412.50". A cost with more than two decimals is
                        ' written in full, not rounded.
                        If CDec(dFoldingDoorScreenPrice) = FormatNumber(CDec(dFoldingDoorScreenPrice), 2) Then
                            strFoldingDoorScreenPrice = FormatNumber(CDec(dFoldingDoorScreenPrice), 2)
                        Else
                            strFoldingDoorScreenPrice = CStr(CDec(dFoldingDoorScreenPrice))
                        End If
                        Dim strFoldingDoorScreenWidth As String, strFoldingDoorScreenHeight As String
                        strFoldingDoorScreenWidth = GeneralMath.ConvertDecimalToFraction(dScreenWidth) & """"
                        strFoldingDoorScreenHeight = GeneralMath.ConvertDecimalToFraction(dScreenHeight) & """"

                        Dim strFoldingDoorScreenType As String = strGeniusScreenProduct
                        ' Any operation containing "Single" is shortened to "Single"; other
                        ' operations are kept whole. This gives a description starting, for
                        ' example, "Single Screen, ZigZag, White (RAL9010), OSM Width: ".
                        If strFoldingDoorScreenType.Contains("Single") Then strFoldingDoorScreenType = "Single"
                        Dim strPurchaseDescription As String = strFoldingDoorScreenType & " Screen, ZigZag, " & strFinishColor & ", OSM Width: " & strFoldingDoorScreenWidth & ", OSM Height: " & strFoldingDoorScreenHeight
                        oTempList.Add(New CommonLibrary.MultilevelBomInstruction("Vendor", "Genius"))
                        oTempList.Add(New CommonLibrary.MultilevelBomInstruction("PurchaseDescription", strPurchaseDescription))
                        oTempList.Add(New CommonLibrary.MultilevelBomInstruction("Screen Operation", strGeniusScreenProduct))
                        oTempList.Add(New CommonLibrary.MultilevelBomInstruction("Product Sequence", strProductSequenceCode))
                        ' The same figure is written as both Price and Cost.
                        oTempList.Add(New CommonLibrary.MultilevelBomInstruction("Price", strFoldingDoorScreenPrice))
                        oTempList.Add(New CommonLibrary.MultilevelBomInstruction("Cost", strFoldingDoorScreenPrice))
                        oTempList.Add(New CommonLibrary.MultilevelBomInstruction("Purchased Leadtime", CStr(GetScreenLeadtimeValue(oWindow))))
                        oTempList.Add(New CommonLibrary.MultilevelBomInstruction("Screen Cut Width", CStr(dScreenWidth)))
                        oTempList.Add(New CommonLibrary.MultilevelBomInstruction("Screen Cut Height", CStr(dScreenHeight)))

                        ' Unlike the kit types, this product name is fixed rather than looked up
                        ' by size, and it is passed with its own lookup ID.
                        CreatePartByLookup(oAssembly, "Screen", "BSCFD", "Screen-Genius", "Pleated Retractable Sliding Screen", 1, strScreenDefaultColor, "Screen", strProductSequenceCode, oTempList)
                    End If
                ElseIf strProductionLineCode = "Retractable Screen" Then
                    ' As on the pleated route, the original part is flagged for removal. A
                    ' replacement is created only for units that are not single, triple or quad
                    ' sliding.
                    oPart.Instructions.Add(New MultilevelBomInstruction("RemoveAssembly", "True"))
                    'GET DOOR OR WINDOW COMPONENT PRODUCT
                    If Not bStandAloneComponentParts Then
                        ' Refreshes three sliding flags from CC_ helpers for ordinary units.
                        ' Stand-alone parts keep the flags set from the product text. Double
                        ' sliding is not refreshed here.
                        bIsSingleSliding = CC_IsSingleSliding(oWindow)
                        bIsTripleSliding = CC_IsTripleSliding(oWindow)
                        bIsQuadSliding = CC_IsQuadSliding(oWindow)
                    End If
                    Dim parameters(1) As Object
                    parameters(0) = oWindow
                    parameters(1) = "Unit"
                    ' A late-bound call that finds the function by class and function name. It
                    ' passes the window and the literal "Unit", and the result is compared with
                    ' "Casement Assembly" below.
                    Dim strProductionLine As String = LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Units_Wood", parameters)
                    Dim strProductSeriesName As String = oWindow.SeriesName.ToString
                    Dim strProductionModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
                    Dim strScreenFinish As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Color")
                    Dim strSingleRailScreen As String = ""
                    ' Stand-alone parts use the Component Parts series and model, so the casement
                    ' test below sees those values.
                    If bStandAloneComponentParts Then
                        strProductSeriesName = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Series")
                        strProductionModel = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Model")
                    End If
                    ' Rail size is chosen in order. Single, triple or quad sliding gives 30mm. A
                    ' "Casement Assembly" in the listed series, or with a push-out model, gives
                    ' 30mm plus a coded colour. Everything else gives 22mm. For example, a
                    ' push-out casement whose finish contains "White" and "White Weatherstrip"
                    ' gets "03 White", "Y" and 30mm.
                    Dim strRailSize As String = "22mm Guide Rails"
                    If bIsSingleSliding Or bIsTripleSliding Or bIsQuadSliding Then
                        strRailSize = "30mm Guide Rails"
                    ElseIf strProductionLine = "Casement Assembly" And (strProductSeriesName = "Ultra Series" Or strProductionModel.Contains("Push Out")) Then
                        ' "Rustic" is tested before "White", so a finish containing both gets the
                        ' brownstone colour and "N". A finish containing neither keeps the default
                        ' colour and leaves the single-rail value empty.
                        If strScreenFinish.Contains("Rustic") Then
                            strScreenDefaultColor = "74 Brownstone"
                            strSingleRailScreen = "N"
                        ElseIf strScreenFinish.Contains("White") Then
                            strScreenDefaultColor = "03 White"
                            If strScreenFinish.Contains("Black Weatherstrip") Then
                                strSingleRailScreen = "N"
                            ElseIf strScreenFinish.Contains("White Weatherstrip") Then
                                strSingleRailScreen = "Y"
                            End If
                        End If
                        strRailSize = "30mm Guide Rails"
                    Else
                        If strScreenFinish.Contains("Rustic") Then
                            strScreenDefaultColor = "74 Brownstone"
                        ElseIf strScreenFinish.Contains("White") Then
                            strScreenDefaultColor = "03 White"
                        End If
                        strRailSize = "22mm Guide Rails"
                    End If
                    Dim oGeniusList As New MultilevelBomInstructionList
                    Dim strPropSideCover As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Retractable Screen Side Cover")
                    ' Re-reads the same answer as at the top. Here anything other than exactly
                    ' "No", including an empty answer, counts as including wood parts.
                    strIncludeWoodParts = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Include Wood Parts")
                    If strIncludeWoodParts = "No" Then bIncludeWoodParts = False Else bIncludeWoodParts = True
                    ' Stand-alone parts without wood parts always get side cover "None", whatever
                    ' the hardware answer says.
                    If bStandAloneComponentParts And Not bIncludeWoodParts Then strPropSideCover = "None"

                    ' Always uses the general OSM width and height, with no left/right choice as
                    ' on the pleated route.
                    Dim dOSMWidth As Single = CustomValue("ReturnScreenOSMW", oWindow.ParentCommon, oWindow)
                    Dim dOSMHeight As Single = CustomValue("ReturnScreenOSMH", oWindow.ParentCommon, oWindow)
                    Dim strOSMWidth As String = GeneralMath.ConvertDecimalToFraction(dOSMWidth) & """"
                    Dim strOSMHeight As String = GeneralMath.ConvertDecimalToFraction(dOSMHeight) & """"

                    Dim strScreenCostAttrib As String = ""
                    Dim strGroupId As String = "381"
                    Dim attribFilter As String = "RETDHSCR"
                    ' Reads the rows of group 381 whose Attr1 equals the filter. Attr2 and Attr3
                    ' act as the largest width and the largest height each row covers. The query
                    ' has no ORDER BY, so "first match" follows the order in which rows come back.
                    Dim retdhscrQuery As String = "SELECT AttrValue, Attr2, Attr3 FROM Attributes WHERE GroupID = " & strGroupId & " AND Attr1 = '" & attribFilter & "'"
                    Dim tbl As DataTable = Nothing
                    FillAttributeDataset(retdhscrQuery, tbl)
                    For Each rowData As DataRow In tbl.Rows
                        If rowData IsNot Nothing Then
                            Dim attribValue As String = rowData("AttrValue")
                            Dim rowNum1 As Single = 0
                            Dim rowNum2 As Single = 0
                            ' Both bounds must parse; And evaluates both calls. A row with either
                            ' bound unreadable is skipped. The first row that fits both dimensions
                            ' wins: for a 36 by 80 screen, rows bounded 30 by 80 and then 40 by 84
                            ' give the second row's value.
                            If Single.TryParse(rowData("Attr2"), rowNum1) And Single.TryParse(rowData("Attr3"), rowNum2) Then
                                If dOSMWidth <= rowNum1 AndAlso dOSMHeight <= rowNum2 Then
                                    strScreenCostAttrib = attribValue
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    ' When no row fits, "Custom" is written as both Price and Cost.
                    If strScreenCostAttrib = "" Then strScreenCostAttrib = "Custom"
                    Dim strPurchaseDescription As String = "Retractable Screen, OSM Width: " & strOSMWidth & ", OSM Height: " & strOSMHeight & ", With " & strRailSize
                    oGeniusList.Add(New MultilevelBomInstruction("Screen OSM Width", CStr(dOSMWidth)))
                    oGeniusList.Add(New MultilevelBomInstruction("Screen OSM Width (Fractional Inches)", strOSMWidth))
                    oGeniusList.Add(New MultilevelBomInstruction("Screen OSM Height", CStr(dOSMHeight)))
                    oGeniusList.Add(New MultilevelBomInstruction("Screen OSM Height (Fractional Inches)", strOSMHeight))
                    oGeniusList.Add(New MultilevelBomInstruction("Mesh Type", strMeshType))
                    oGeniusList.Add(New MultilevelBomInstruction("Screen Side Cover", strPropSideCover))
                    oGeniusList.Add(New MultilevelBomInstruction("Guide Rails", strRailSize))
                    oGeniusList.Add(New MultilevelBomInstruction("Vendor", "Genius"))
                    oGeniusList.Add(New MultilevelBomInstruction("PurchaseDescription", strPurchaseDescription))
                    oGeniusList.Add(New MultilevelBomInstruction("Purchased Leadtime", CStr(GetScreenLeadtimeValue(oWindow))))
                    oGeniusList.Add(New MultilevelBomInstruction("Price", strScreenCostAttrib))
                    oGeniusList.Add(New MultilevelBomInstruction("Cost", strScreenCostAttrib))
                    oGeniusList.Add(New MultilevelBomInstruction("2038W - Genius", "Screen"))
                    oGeniusList.Add(New MultilevelBomInstruction("Screen Color", strScreenDefaultColor))
                    ' Stays empty unless the casement branch above set "Y" or "N".
                    oGeniusList.Add(New MultilevelBomInstruction("Translucent", strSingleRailScreen))

                    Dim oGeniusEdiInstructions As New CommonLibrary.MultilevelBomInstructionList
                    ' Of the names listed, only eight occur in oGeniusList: OSM width and height,
                    ' Screen Color, Translucent, Mesh Type, Price, Screen Side Cover and Guide
                    ' Rails. Each match is copied into a new instruction.
                    For Each oInstruction As CommonLibrary.MultilevelBomInstruction In oGeniusList
                        Select Case oInstruction.Name
                            Case "Product Type", "Screen", "Screen Location", "Screen OSM Width", "Screen OSM Height", "Screen Color", "Translucent", "Mesh Type", "Price", "Product Code", "Screen Type", "Screen Side Cover", "Guide Rails", "Return Department"
                                Dim oNewInstruction As New MultilevelBomInstruction(oInstruction.Name, oInstruction.Value)
                                oGeniusEdiInstructions.Add(oNewInstruction)
                        End Select

                    Next
                    For Each oInstruction As CommonLibrary.MultilevelBomInstruction In oGeniusEdiInstructions
                        ' Renames the copies made above, so the originals keep their names. Each
                        ' copy is appended again with the prefix, for example "EDI Guide Rails".
                        oInstruction.Name = "EDI " & oInstruction.Name
                        oGeniusList.Add(New MultilevelBomInstruction(oInstruction.Name, oInstruction.Value))
                    Next
                    'ADD PART INSTRUCTIONS ENDS

                    If bIsSingleSliding Or bIsTripleSliding Or bIsQuadSliding Then
                    Else
                        ' Runs only for units that are not single, triple or quad sliding. Those
                        ' sliding units get no retractable part here and receive extrusion channel
                        ' parts in the channel block below.
                        CreatePartByLookup(oAssembly, "Screen", "BSCRT", "Screen-Genius", "Retractable Screen", 1, strScreenDefaultColor, "Screen", strProductSequenceCode, oGeniusList)

                    End If
                ElseIf Not ((bIsRadiusHead Or bIsGeometric) And Not strProductionLineCode = "Half Screen") Then
                    ' A vinyl screen with non-custom mesh gets one of two vendor IDs, descriptions
                    ' and tag instructions, chosen by the CC_ vendor test.
                    If bIsVinylScreen And Not strMeshType = "Custom" Then
                        'Screen purchased from Quanex
                        If CC_ScreenPurchasedFromQuanex(oWindow) Then
                            oPart.ID = "Screen-Quanex"
                            oPart.Description = "Screens purchased from Quanex"
                            oPart.Instructions.Add(New MultilevelBomInstruction("2206W - Quanex", "Screen"))
                        Else
                            'Screen purchased from Rite Screen
                            oPart.ID = "Screen-RiteScreen"
                            oPart.Description = "Screens purchased from RiteScreen"
                            oPart.Instructions.Add(New MultilevelBomInstruction("2033W - RiteScreen", "Screen"))
                        End If
                        'Screen Channel Allocation for Inventory Purposes
                        Dim strscreenProductCode As String = ""
                        ' These two assembly names use the second product code. Every other
                        ' assembly uses the first.
                        If oAssembly.Name = "Screen - Flanker Right" Or oAssembly.Name = "Screen - w/Astragal" Then
                            strscreenProductCode = CustomString("ReturnScreenProductCode2", oWindow.ParentCommon, oWindow)
                        Else
                            strscreenProductCode = CustomString("ReturnScreenProductCode", oWindow.ParentCommon, oWindow)
                        End If
                        ' Keeps only the last two characters of the product code. These are the
                        ' key passed to the stock colour lookup.
                        strscreenProductCode = Right(strscreenProductCode, 2)
                        Dim strSeamlessScreenStockColor As String = ""
                        If CC_ScreenPurchasedFromQuanex(oWindow) Then
                            strSeamlessScreenStockColor = QuanexScreenStockColor(oWindow, strscreenProductCode, strScreenDefaultColor)
                        Else
                            strSeamlessScreenStockColor = RiteScreenStockColor(oWindow, strscreenProductCode, strScreenDefaultColor)
                        End If
                        Dim ScreenChannelAllocatedInventoryMethod As String = "PTS"
                        ' A stock colour result of "Milenix Supplied" switches the channel
                        ' from PTS to PTO.
                        If strSeamlessScreenStockColor = "Milenix Supplied" Then ScreenChannelAllocatedInventoryMethod = "PTO"
                        AddNewPartInstruction(oPart, "Screen Channel Inventory Method", ScreenChannelAllocatedInventoryMethod)

                        'IF SPECIAL ORDER SCREEN CHANNEL, THEN
                        If strSeamlessScreenStockColor = "Milenix Supplied" Or (bIsRadiusHead Or bIsGeometric) And Not strProductionLineCode = "Half Screen" Then
                            ' Sliding doors get extrusion channel parts. Every other unit gets
                            ' roll-formed channel parts, built with the production line code and
                            ' the finish code.
                            If CC_IsSlidingDoor(oWindow) Then
                                AddSpecialOrderExtrusionParts_ScreenChannel(oWindow, oAssembly, strProductSequenceCode)
                            Else
                                AddSpecialOrderRollFormedParts_ScreenChannel(oWindow, oAssembly, strProductSequenceCode, strProductionLineCode, strFinishCode)
                            End If

                        End If
                    ElseIf Not (bIsEquipartScreen And Not strProductionLineCode = "Swinging Screen" And Not strFinishCode = "Unfinished" And Not strFinishCode = "") Then
                        If CC_ScreenPurchasedFromQuanex(oWindow) Then
                            oPart.ID = "Screen-Quanex"
                            oPart.Description = "Screens purchased from Quanex"
                            oPart.Instructions.Add(New MultilevelBomInstruction("2206W - Quanex", "Screen"))
                        Else
                            'Screen purchased from Rite Screen
                            oPart.ID = "Screen-RiteScreen"
                            oPart.Description = "Screens purchased from RiteScreen"
                            oPart.Instructions.Add(New MultilevelBomInstruction("2033W - RiteScreen", "Screen"))
                        End If

                        ' With custom mesh, each visible Hardware-Accessories question with one of
                        ' the listed names becomes an instruction. The instruction is named after
                        ' the question and holds its answer.
                        If strMeshType = "Custom" Then
                            If Not oWindow.QuestionGroups.Item("Hardware-Accessories") Is Nothing Then
                                For Each oQuestion As Question In oWindow.QuestionGroups.Item("Hardware-Accessories").Questions.VisibleQuestions
                                    Dim oCustomInstruction As New MultilevelBomInstruction(oQuestion.DisplayName, "")
                                    Select Case oQuestion.DisplayName
                                        Case "Custom Screen Mesh", "Custom Screen Mesh Approval", "Custom Screen Mesh Approved By", "Custom Screen Mesh Approved By Notes", "Custom Screen Mesh Approval Comments", "Custom Screen Mesh Vendor", "Custom Screen Mesh Quote# from Vendor", "Custom Screen Mesh List Add-on", "Custom Screen Mesh Shipping/Setup List Add-on", "Custom Scrn Mesh Milenix Vendor Quote LeadTime Days"
                                            ' A list box gives the chosen answer's display name,
                                            ' left empty when no answer is chosen. Text boxes and
                                            ' numeric boxes give their current value. Any other
                                            ' type keeps the empty value but is still added.
                                            If oQuestion.QuestionType = QuestionTypes.ListBox Then
                                                If Not oQuestion.CurrentAnswer Is Nothing Then oCustomInstruction.Value = oQuestion.CurrentAnswer.DisplayName
                                            ElseIf oQuestion.QuestionType = QuestionTypes.TextBox Then
                                                oCustomInstruction.Value = oQuestion.CurrentStringValue
                                            ElseIf oQuestion.QuestionType = QuestionTypes.NumericBox Then
                                                oCustomInstruction.Value = oQuestion.CurrentFloatValue
                                            End If
                                            oAssembly.Instructions.Add(oCustomInstruction)
                                            ' The same instruction object is added to the assembly
                                            ' and to every part, including the Screen part itself.
                                            For Each oMeshPart As CommonLibrary.MultilevelBomPart In oAssembly.Parts
                                                oMeshPart.Instructions.Add(oCustomInstruction)
                                            Next
                                    End Select
                                Next
                            End If
                        End If

                    End If
                    ' Every route through this branch sets a count of one and the special-order
                    ' flag before ScreenAssemblyInfo runs.
                    oPart.Value = 1
                    oPart.SpecialOrder = True
                    ScreenAssemblyInfo(oWindow, oAssembly, oPart)
                End If
            End If
        End If
        ' Vinyl screens, including the series forced to vinyl above, stop here. Everything below
        ' applies only to non-vinyl screens.
        If bIsVinylScreen Then Exit Sub
        Dim strVinylScreenType As String = ""
        If oAssembly.Name = "Screen - Flanker Right" Or oAssembly.Name = "Screen - w/Astragal" Then
            strVinylScreenType = CustomString("ReturnScreenProductCode2", oWindow.ParentCommon, oWindow)
        Else
            strVinylScreenType = CustomString("ReturnScreenProductCode", oWindow.ParentCommon, oWindow)
        End If
        ' Keeps the last two characters as the key for the stock colour lookup below.
        strVinylScreenType = Right(strVinylScreenType, 2)
        Dim strInteriorFinish As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Frame Finish")
        ' A wood screen whose interior frame finish is not "Unfinished" takes that finish as its
        ' finish code for the channel and wood part choices below.
        If bIsEquipartScreen And Not strInteriorFinish = "Unfinished" Then strFinishCode = strInteriorFinish

        'FOLLOWING IF LOGIC ABSOLUTELY PLACES THE SCREEN COLLECTION ON THE SCREEN COMPONENT (OTHERWISE IT JUST STAYS A G-SCREEN COMMON PART)
        'IF SPECIAL ORDER SCREEN CHANNEL THEN
        'SEAMLESS SCREEN OR EQUAL PART NUMBER (30XX) , CALCULATED COLOR CODE WITH STOCK COLORS IF AVAILABLE (XX)

        If strProductionLineCode.Contains("Wrap Screen") And (strFinishCode = "" Or strFinishCode = "Unfinished") Then strScreenDefaultColor = strProductionLineCode
        ' When a wrap line has no finish, the colour passed to the lookup below is the production
        ' line code itself instead of a colour.
        Dim strScreenColorCode As String = ""
        If CC_ScreenPurchasedFromQuanex(oWindow) Then
            strScreenColorCode = QuanexScreenStockColor(oWindow, strVinylScreenType, strScreenDefaultColor)
        Else
            strScreenColorCode = RiteScreenStockColor(oWindow, strVinylScreenType, strScreenDefaultColor)
        End If
        'Add Special Order Extrusion parts to the Screen Assembly for cut list purposes
        'IF BREAK POPINTH OR TILT TURN THEN PART OF SPECIAL ORDER SCREEN CHANNEL , ADD FUSION PARTS TO SCREEN ASSEMBLY FOR BOM PURPOSES
        If strScreenColorCode = "Milenix Supplied" Or (bIsRadiusHead Or bIsGeometric) And Not strProductionLineCode = "Half Screen" Or bIsEquipartScreen And strProductionLineCode = "Swinging Screen" Then
            Dim bIsVentingSidelite As Boolean = CC_IsVentingSidelite(oWindow)
            ' Ordinary units refresh every shape flag from CC_ helpers. Stand-alone parts keep the
            ' flags set from the product text.
            If Not bStandAloneComponentParts Then
                bIsSlidingDoor = CC_IsSlidingDoor(oWindow)
                bIsExterior = CC_IsExteriorDoor(oWindow)
                bIsDoubleHung = CC_IsDoubleHung(oWindow)
                bIsSingleHung = CC_IsSingleHung(oWindow)
                bIsDoubleHungBay = CC_IsDoubleHungBay(oWindow)
                bIsSingleHungBay = CC_IsSingleHungBay(oWindow)
                bIsPocketWindow = CC_IsPocketWindow(oWindow)
                bIsSingleSliding = CC_IsSingleSliding(oWindow)
                bIsDoubleSliding = CC_IsDoubleSliding(oWindow)
                bIsTripleSliding = CC_IsTripleSliding(oWindow)
                bIsQuadSliding = CC_IsQuadSliding(oWindow)
                bIsDoubleSlider = CC_IsDoubleSlider(oWindow)
                bIsTripleSlider = CC_IsTripleSlider(oWindow)
                bIsCasement = CC_IsCasement(oWindow)
                bIsAwning = CC_IsAwning(oWindow)
            End If
            ' The model comes from the unit questions, or from Component Parts for stand-alone
            ' parts. It selects the hung-window branches below.
            Dim strCode As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
            If bStandAloneComponentParts Then strCode = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Model")
            ' And binds tighter than Or, so this is: a sliding door, or (an exterior door that is
            ' not a venting sidelite), or (a hung window with one of the two models, or any
            ' sliding unit, when the line is not Retractable Screen). Branches are tried in order
            ' and only the first match adds parts.
            If bIsSlidingDoor Or bIsExterior And Not bIsVentingSidelite Or ((bIsDoubleHung Or bIsSingleHung) And (strCode = "XL Sterling" Or strCode = "Majesta") Or bIsSingleSliding Or bIsDoubleSliding Or bIsTripleSliding Or bIsQuadSliding) And Not strProductionLineCode = "Retractable Screen" Then
                AddSpecialOrderExtrusionParts_ScreenChannel(oWindow, oAssembly, strProductSequenceCode)
            ElseIf (bIsSingleSliding Or bIsDoubleSliding Or bIsTripleSliding Or bIsQuadSliding) And strProductionLineCode = "Retractable Screen" Then
                AddSpecialOrderExtrusionParts_ScreenChannel(oWindow, oAssembly, strProductSequenceCode)
            ElseIf strProductionLineCode = "Retractable Screen" And Not (bIsSingleSliding Or bIsDoubleSliding Or bIsTripleSliding Or bIsQuadSliding) Then
                AddScreenWoodParts(oWindow, oAssembly, strProductSequenceCode, strProductionLineCode, strScreenDefaultColor, strFinishCode)
            ElseIf Not strProductionLineCode = "Swinging Screen" And (bIsEquipartScreen And Not strFinishCode = "Unfinished" Or (bIsRadiusHead Or bIsGeometric) And Not strProductionLineCode = "Half Screen") Then
                AddSpecialOrderRollFormedParts_ScreenChannel(oWindow, oAssembly, strProductSequenceCode, strProductionLineCode, strFinishCode)
            ElseIf (bIsDoubleHung Or bIsSingleHung Or bIsDoubleSlider Or bIsTripleSlider Or bIsDoubleHungBay Or bIsSingleHungBay) And (strCode = "Traditional" Or strCode = "Sterling" Or strCode = "Old World Classic" Or strCode = "Magnum") Or bIsPocketWindow Then
                AddSpecialOrderRollFormedParts_ScreenChannel(oWindow, oAssembly, strProductSequenceCode, strProductionLineCode, strFinishCode)
            ElseIf bIsVentingSidelite And Not strProductionLineCode = "Swinging Screen" Then
                AddSpecialOrderRollFormedParts_ScreenChannel(oWindow, oAssembly, strProductSequenceCode, strProductionLineCode, strFinishCode)
            ElseIf bIsEquipartScreen And strProductionLineCode = "Swinging Screen" Then
                ' Swinging wood screens get wood parts. A radius head or geometric shape also gets
                ' roll-formed channel parts on top of those.
                AddScreenWoodParts(oWindow, oAssembly, strProductSequenceCode, strProductionLineCode, strScreenDefaultColor, strFinishCode)
                If (bIsRadiusHead Or bIsGeometric) And strProductionLineCode = "Swinging Screen" Then
                    AddSpecialOrderRollFormedParts_ScreenChannel(oWindow, oAssembly, strProductSequenceCode, strProductionLineCode, strFinishCode)
                End If
            ElseIf bIsCasement Or bIsAwning Then
                AddSpecialOrderRollFormedParts_ScreenChannel(oWindow, oAssembly, strProductSequenceCode, strProductionLineCode, strFinishCode)
            End If
            ' The assembly is marked Milenix Supplied in every case that reaches this branch,
            ' even when the colour lookup found a stock colour.
            AddNewAssembyInstruction(oAssembly, "Milenix Supplied", "True")
            ' Defaults to PTO. PTS is used only for a stock colour on a wood screen on the
            ' Swinging Screen line.
            Dim strScreenChannelAllocatedInventoryMethod As String = "PTO"
            If strScreenColorCode = "Stock Color" And bIsEquipartScreen And strProductionLineCode = "Swinging Screen" Then
                strScreenChannelAllocatedInventoryMethod = "PTS"
            End If
            For Each oAssemblyPart As CommonLibrary.MultilevelBomPart In oAssembly.Parts
                ' Vendor-tagged parts get the inventory method. Any other part is marked as
                ' special-supplied only for radius head/geometric (not Half Screen) or for a wrap
                ' line whose finish is not "Unfinished".
                If oAssemblyPart.ID = "Screen-RiteScreen" Or oAssemblyPart.ID = "Screen-Quanex" Then
                    AddNewPartInstruction(oAssemblyPart, "Screen Channel Inventory Method", strScreenChannelAllocatedInventoryMethod)
                ElseIf (bIsRadiusHead Or bIsGeometric) And Not strProductionLineCode = "Half Screen" Or strProductionLineCode.Contains("Wrap Screen") And Not strFinishCode = "Unfinished" Then
                    AddNewPartInstruction(oAssemblyPart, "Milenix Supplied", "True")
                End If
            Next
        Else
            'IF COMMON SCREEN CHANNEL , THEN IF PART OF COMMON SCREEN CHANNEL THEN ADD AN ALLOCATION
            Dim ScreenChannelAllocatedInventoryMethod As String = "PTS"
            ' For common channel, only vendor-tagged parts get an instruction, and it is always
            ' PTS.
            For Each oAssemblyPart As CommonLibrary.MultilevelBomPart In oAssembly.Parts
                If oAssemblyPart.ID = "Screen-RiteScreen" Or oAssemblyPart.ID = "Screen-Quanex" Then
                    AddNewPartInstruction(oAssemblyPart, "Screen Channel Inventory Method", ScreenChannelAllocatedInventoryMethod)
                End If
            Next
        End If

        'ADD SCREEN ASTRAGAL IF NEEDED
        Dim strScreenComponentPart As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part")
        ' Read as: the unit asks for a Screen Astragal, or (an assembly with astragal and a
        ' Milenix Supplied channel). The colour passed may have been replaced earlier in the
        ' method.
        If strScreenComponentPart = "Screen Astragal" Or oAssembly.Name = "Screen - w/Astragal" And strScreenColorCode = "Milenix Supplied" Then AddScreenAstragal(oWindow, oAssembly, strProductSequenceCode, strScreenDefaultColor)
    End Sub

End Class
