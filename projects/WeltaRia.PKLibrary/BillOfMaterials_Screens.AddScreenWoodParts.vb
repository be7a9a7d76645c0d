' Adds wood screen parts to a bill of materials for one window, writing them into the given
' assembly through part-lookup and geometry-based part-creation helpers. It first gathers sizes,
' species, colour, series, model and hardware answers from the window and its configuration
' questions. For stand-alone component screens, the component product answer can override the
' series, the screen type and the wood-screen flag. A wood swinging screen gets rails, stiles and
' a weatherstrip. Every other screen gets a housing cover, a pull bar and a side track cover,
' unless it is a stand-alone screen whose "Include Wood Parts" answer is "No". One instruction
' list is shared by every part created in a call.
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials_Screens
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Builds the parts as side effects on oAssembly and returns Nothing on every path. strScreen,
    ''' strScreenColor and strScreenFinish are ByVal inputs that may be replaced locally by back-end
    ''' answers. strScreen decides the branch, and only the exact value "Swinging Screen" takes the
    ''' rail-and-stile path.
    ''' </summary>
    Private Function AddScreenWoodParts(oWindow As AWindow, oAssembly As MultilevelBom, strProductSequence As String, strScreen As String, strScreenColor As String, strScreenFinish As String) As String
        Dim blnShowInterior As Boolean
        Dim blnComponentIsRadiusHead As Boolean
        Dim blnComponentIsGeo As Boolean
        Dim blnComponentIsFrenchCasement As Boolean
        Dim blnComponentIsStandAloneScreen As Boolean
        Dim blnIsSideLiteScreen As Boolean
        Dim blnIsSingleSlidingScreen As Boolean
        Dim blnIsTripleSlidingScreen As Boolean
        Dim blnIsDoubleSlidingsceen As Boolean
        Dim blnIsExteriorDoor As Boolean
        Dim blnIsWoodScreen As Boolean
        Dim blnIsQuadOrTiltScreen As Boolean
        Dim blnIsTiltTurnScreen As Boolean
        Dim blnIsOtrioTypeWindow As Boolean
        ' This one list is appended to for every part below and is never cleared within the call.
        ' Each later part is handed everything added for the earlier ones, so reordering or
        ' inserting part creations changes what later parts receive.
        Dim colMultiLevelBomInsts As New MultilevelBomInstructionList
        Dim aryInstructions() As Object
        Dim strPartDescription As String
        Dim strPartNumber As String, sngLength As Single, sngWidth As Single, sngHeight As Single, sngOSMW As Single, sngOSMH As Single, strLocation As String, strModel As String
        Dim strHardwareType As String, strMaterial As String, strSeries As String
        Dim strStopProfileModifierBE As String
        Dim strWoodColor As String
        Dim strWoodType As String
        Dim strWindowHardware As String
        Dim strWndColor As String
        Dim strProductionLine As String
        Dim strBaseProductTypeEV As String
        Dim strComponentSeries As String
        Dim strComponentProduct As String
        Dim strSidecoverModifierBE As String
        Dim strTypeOfScreenModifierBE As String

        strMaterial = ""
        strPartDescription = ""
        strPartNumber = ""
        sngLength = 0
        sngWidth = 0

        ' Screen width and height come from the assembly's own instructions. If either is missing
        ' or not numeric it stays 0, and every housing cover, pull bar and side track length
        ' derived from it then starts from 0.
        If oAssembly.Instructions.Item("Screen OSM Width") IsNot Nothing AndAlso IsNumeric(oAssembly.Instructions.Item("Screen OSM Width").Value) Then sngWidth = CSng(oAssembly.Instructions.Item("Screen OSM Width").Value)
        If oAssembly.Instructions.Item("Screen OSM Height") IsNot Nothing AndAlso IsNumeric(oAssembly.Instructions.Item("Screen OSM Height").Value) Then sngHeight = CSng(oAssembly.Instructions.Item("Screen OSM Height").Value)

        ' The swinging-screen opening sizes come from named custom values on the window. They
        ' drive the rail, stile and weatherstrip lengths and the offsets in the segment loop.
        sngOSMW = CSSharedFunctions.CustomValue("ReturnSwingingScreenOSMW", oWindow.ParentCommon, oWindow)
        sngOSMH = CSSharedFunctions.CustomValue("ReturnSwingingScreenOSMH", oWindow.ParentCommon, oWindow)

        blnIsWoodScreen = CSSharedFunctions.CC_IsWoodScreen(oWindow)

        strWoodColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Frame Finish", True)
        ' Only the interior frame colour description is kept; the back-end answer fetched on the
        ' line above is replaced here.
        strWoodColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).ColorFinish

        ' An empty colour, or the one listed colour value, is replaced by the window's "Screen
        ' Finish Color" answer.
        If strScreenColor = "" Or strScreenColor = "Dark Brown (RAL8014)" Then
            strScreenColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Finish Color", True)
        End If

        If strScreenFinish = "" Then
            strScreenFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Finish", True)
        End If

        strWndColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Screen", "Interior", True).ColorFinish

        ' Fallback example: with the colour "" and the finish "Satin", this gives " Satin", and
        ' the next line removes the single leading space to give "Satin". Only one leading
        ' character is ever removed.
        If strWoodColor = "" Then strWoodColor = strScreenColor & " " & strScreenFinish
        If strWoodColor.StartsWith(" ") Then strWoodColor = strWoodColor.Remove(0, 1)

        strHardwareType = "Standard Color"

        ' A wood screen with any finish other than "Unfinished", including an empty finish, is
        ' marked "Paint Shop". Every other combination keeps "Standard Color".
        If blnIsWoodScreen = True And strScreenFinish <> "Unfinished" Then strHardwareType = "Paint Shop"

        strWoodType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Species", True)
        Dim strWoodType2 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Species", True)

        ' The general species answer is used only for wood screens that have no screen species. If
        ' both are still empty, "Pine" is the last fallback.
        If strWoodType = "" And strWoodType2 <> "" And blnIsWoodScreen = True Then strWoodType = strWoodType2
        If strWoodType = "" Then strWoodType = "Pine"


        blnIsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(oWindow)
        blnIsSideLiteScreen = CSSharedFunctions.CC_IsVentingSidelite(oWindow)

        ' The production line is fetched by running a routine in another library class, passing
        ' the window and "Unit" as its two arguments. It later picks the pull bar and side track
        ' cover lengths.
        aryInstructions = New Object(1) {}
        aryInstructions(0) = oWindow
        aryInstructions(1) = "Unit"
        strProductionLine = CType(LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Units_Wood", aryInstructions), String)
        strSeries = oWindow.SeriesName.ToString
        strBaseProductTypeEV = oWindow.BaseProductType.ToString

        strModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        strWindowHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Hardware", True)

        strSidecoverModifierBE = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Retractable Screen Side Cover", True)
        strTypeOfScreenModifierBE = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Retractable Screen with Recessed Head Location", True)
        strStopProfileModifierBE = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Stop Profile", True)

        blnComponentIsRadiusHead = CSSharedFunctions.CC_IsRadiusHead(oWindow)
        blnComponentIsGeo = CSSharedFunctions.CC_IsGeometric(oWindow)
        blnComponentIsFrenchCasement = CSSharedFunctions.CC_IsFrenchCasement(oWindow)
        blnComponentIsStandAloneScreen = CSSharedFunctions.CC_IsStandAloneComponentPartsScreen(oWindow)

        blnIsOtrioTypeWindow = False

        blnIsSingleSlidingScreen = False
        blnIsDoubleSlidingsceen = False
        blnIsTripleSlidingScreen = False
        blnIsQuadOrTiltScreen = False
        blnIsTiltTurnScreen = False

        ' The "Include Wood Parts" answer only matters for stand-alone screens: "No" suppresses
        ' the whole housing cover, pull bar and side track block. Any other screen keeps
        ' blnShowInterior True.
        strComponentSeries = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Include Wood Parts", True)
        blnShowInterior = True
        If blnComponentIsStandAloneScreen Then

            If strComponentSeries = "No" Then
                blnShowInterior = False
            End If
        End If
        ' For stand-alone component screens, the component product and component series answers
        ' replace the window's series and screen type. All the sliding, tilt-turn and door flags
        ' below are set only in this path, so for other screens they stay False.
        If blnComponentIsStandAloneScreen Then
            strComponentProduct = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product", True)
            strSeries = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Series", True)
            strScreen = strComponentProduct
            ' Membership in these four series marks the screen as the blnIsOtrioTypeWindow type.
            ' For a retractable product, that alone is enough to keep it from being treated as a
            ' wood screen.
            If strSeries = "Latitude Series" Or strSeries = "Windquest Series" _
                    Or strSeries = "Teutonic Series" Or strSeries = "Forgent Series" Then

                blnIsOtrioTypeWindow = True

            End If

            If strComponentProduct.Contains("Single Sliding") Then
                blnIsSingleSlidingScreen = True
            End If

            If strComponentProduct.Contains("Triple Sliding") Then
                blnIsTripleSlidingScreen = True
            End If

            If strComponentProduct.Contains("Double Sliding") Then
                blnIsDoubleSlidingsceen = True
            End If

            If strComponentProduct.Contains("Quad Sliding Window") Then
                blnIsQuadOrTiltScreen = True
            End If

            If strComponentProduct.Contains("Exterior Door") Then
                blnIsExteriorDoor = True
            End If

            If strComponentProduct.Contains("Tilt Turn") Then
                blnIsTiltTurnScreen = True
            End If

            If strComponentProduct.Contains("Exterior Door") Then
                blnIsExteriorDoor = True
            End If

            ' A stand-alone screen becomes a wood screen if any of these holds: it is a swinging
            ' screen that is not for an exterior door; it is a wrap; or it is retractable and none
            ' of the blnIsOtrioTypeWindow, tilt-turn or sliding flags is set. Any of these
            ' overrides the CC_IsWoodScreen result from earlier.
            If (strComponentProduct.Contains("Swinging Screen") And blnIsExteriorDoor = False) Or strComponentProduct.Contains("Wrap") Or (strComponentProduct.Contains("Retractable") And blnIsOtrioTypeWindow = False And blnIsTiltTurnScreen = False And blnIsSingleSlidingScreen = False And blnIsDoubleSlidingsceen = False And blnIsTripleSlidingScreen = False And blnIsQuadOrTiltScreen = False) Then
                blnIsWoodScreen = True
            End If
            ' Normalises the screen type in this order: swinging, then retractable, then half. A
            ' product matching none of these keeps its full component product name, which can
            ' never equal "Swinging Screen".
            If strComponentProduct.Contains("Swinging Screen") Then
                strScreen = "Swinging Screen"
            ElseIf strComponentProduct.Contains("Retractable Screen") Then
                strScreen = "Retractable Screen"
            ElseIf strComponentProduct.Contains("Half Screen") Then
                strScreen = "Half Screen"
            End If

        End If

        ' Only wood swinging screens get rails, stiles and weatherstrip. Every other combination
        ' falls to the housing cover block, including a wood screen of another type and a swinging
        ' screen that is not wood.
        If blnIsWoodScreen = True And strScreen = "Swinging Screen" Then
            ' French casement screens get two straight rails and two straight stiles by lookup,
            ' with a quantity of 2 each. For example, an OSM width of 34 gives a rail cut length
            ' of 34 - 0.03125 = 33.96875.
            If blnComponentIsFrenchCasement Then
                strPartDescription = "Screen Rail"
                strPartNumber = "1199"
                sngLength = sngOSMW - 0.03125
                strMaterial = CSSharedFunctions.BOM_CreatePartDescription(strPartDescription, strWoodType, strWndColor)
                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Species", strWoodType))
                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Interior Species", strWoodType))
                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Color", strWndColor))
                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Cut Length", sngLength))
                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Tenon Type", "RL"))
                Me.CreatePartByLookup(oAssembly, "Wood Part", strPartNumber, strPartNumber, strMaterial, 2, "", strPartDescription, strProductSequence, colMultiLevelBomInsts)
                strPartDescription = "Screen Stile"
                strPartNumber = "1199"
                sngLength = sngOSMH
                strMaterial = CSSharedFunctions.BOM_CreatePartDescription(strPartDescription, strWoodType, strWndColor)
                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Species", strWoodType))
                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Interior Species", strWoodType))
                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Color", strWndColor))
                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Cut Length", sngLength))
                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Tenon Type", "ST"))
                Me.CreatePartByLookup(oAssembly, "Wood Part", strPartNumber, strPartNumber, strMaterial, 2, "", strPartDescription, strProductSequence, colMultiLevelBomInsts)

            Else

                ' ----------------------------------------
                ' GET WOOD PARTS
                ' ----------------------------------------

                Dim aryComponents() As AWindow
                Dim aryCompsegs() As CompSegment
                ReDim aryComponents(0)
                aryComponents(0) = oWindow
                ' Every other swinging screen builds its parts from the component segments of this
                ' one window. An array holding just the window is wrapped in a WindowList to get
                ' those segments.
                aryCompsegs = CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(aryComponents), False, False, True)

                Dim udtCompSet2 As New CompSettings
                Dim udtCompSet1 As New CompSettings

                If aryCompsegs IsNot Nothing Then

                    ' Nothing is created if no segments come back, but the weatherstrip below is
                    ' still added.
                    aryCompsegs = CSSharedFunctions.RotateCompSegments(aryCompsegs)

                    For i = 0 To aryCompsegs.Length - 1

                        Dim csCurrentCompSeg As CompSegment

                        csCurrentCompSeg = aryCompsegs(i)

                        Dim strSide As String = csCurrentCompSeg.Orientation.ToString()

                        Dim intIndex As Integer

                        ' Previous and next neighbours wrap around the segment ring: for i = 0 the
                        ' previous one is the last segment, and for the last segment the next one
                        ' is index 0.
                        intIndex = i - 1
                        If intIndex < 0 Then intIndex = aryCompsegs.Length - 1

                        Dim csPrevious As CompSegment = aryCompsegs(intIndex)
                        Dim strPrevSide As String = csPrevious.Orientation.ToString

                        Dim intNextIndex As Integer

                        intNextIndex = i + 1
                        If intNextIndex > aryCompsegs.Length - 1 Then intNextIndex = 0

                        Dim csNext As CompSegment = aryCompsegs(intNextIndex)
                        Dim strNextSide As String = csNext.Orientation.ToString

                        Dim sngSideTrimTopOffset As Single = 0
                        Dim sngSideTrimSillOffset As Single = 0
                        Dim sngSideTrimLeftOffset As Single = 0
                        Dim sngSideTrimRightOffset As Single = 0
                        Dim sngTopOffset As Single = 0
                        Dim sngLeftOffset As Single = 0
                        Dim sngRightOffset As Single = 0
                        Dim sngBottomOffset As Single = 0

                        ' The offsets split the window-to-OSM difference. For example, a width of
                        ' 36 and an OSM width of 34 give a head/sill modifier of (36 - 34) / 2 =
                        ' 1. A height of 60 and an OSM height of 57 then give a stile modifier of
                        ' 60 - 57 - 1 = 2.
                        Dim sngHeadSillOSMModifier As Single = ((oWindow.Width - sngOSMW) / 2)

                        Dim sngLeftStileOSMModifier As Single = oWindow.Height - sngOSMH - sngHeadSillOSMModifier

                        Dim strHorSillModifer As String = "SD"
                        Dim strHorHeadModifier As String = "SD"

                        ' Radius-head and geometric windows get empty horizontal modifiers instead
                        ' of "SD". The Head and side cases repeat this same rule for their own
                        ' modifiers.
                        If blnComponentIsRadiusHead = True Or blnComponentIsGeo = True Then
                            strHorSillModifer = ""
                            strHorHeadModifier = ""
                        End If

                        Dim sngCR As Single

                        sngCR = 1.8125

                        strPartNumber = "9998"

                        strLocation = strSide

                        ' The part depends on the segment's orientation text. "Sill" and "Head"
                        ' make rails, "LeftSide" and "RightSide" make stiles, and any other
                        ' orientation, such as an angled segment, creates no part.
                        Select Case strLocation

                            Case "Sill"

                                strPartDescription = "Screen Rail"
                                strPartNumber = "1199"
                                sngLength = sngOSMW - 0.03125
                                strMaterial = CSSharedFunctions.BOM_CreatePartDescription(strPartDescription, strWoodType, strWndColor, strSide)
                                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Species", strWoodType))
                                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Interior Species", strWoodType))
                                If blnIsSideLiteScreen Then
                                    colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Color", strWndColor))
                                Else
                                    colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Color", strWndColor))
                                End If
                                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Tenon Type", "RL"))

                                ' Rail offsets: the top offset is the negated stile modifier, and
                                ' the left and bottom offsets are 1/64 further out than the right.
                                ' With the numbers above, that gives -2, -1.015625, -1 and
                                ' -1.015625.
                                sngTopOffset = -sngLeftStileOSMModifier
                                sngLeftOffset = (-sngHeadSillOSMModifier - 0.015625)
                                sngRightOffset = -sngHeadSillOSMModifier
                                sngBottomOffset = (-sngHeadSillOSMModifier - 0.015625)

                                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(sngCR, sngCR, sngCR, sngCR, sngTopOffset, sngLeftOffset, sngRightOffset, sngBottomOffset,
                                                                 "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", udtCompSet1)

                                CSSharedFunctions.CreatePartGeoBOM_CreatePart(strMaterial, strPartNumber, "Wood Part", strPartDescription, 0, udtCompSet1, oWindow, oAssembly, aryCompsegs, csCurrentCompSeg, colMultiLevelBomInsts)

                            Case "Head"

                                strPartDescription = "Screen Rail"
                                strPartNumber = "1199"
                                sngLength = sngOSMW - 0.03125
                                strMaterial = CSSharedFunctions.BOM_CreatePartDescription(strPartDescription, strWoodType, strWndColor, strSide)
                                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Species", strWoodType))
                                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Interior Species", strWoodType))
                                If blnIsSideLiteScreen Then
                                    colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Color", strWndColor))

                                Else

                                    colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Color", strWndColor))

                                End If
                                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Tenon Type", "RL"))

                                ' The head rail passes "HD" in the modifier slot, or nothing for
                                ' radius-head and geometric windows. The sill rail instead passes
                                ' "SL" in a later slot.
                                strHorHeadModifier = "HD"

                                If blnComponentIsRadiusHead = True Or blnComponentIsGeo = True Then
                                    strHorHeadModifier = ""
                                End If

                                sngTopOffset = -sngLeftStileOSMModifier
                                sngLeftOffset = (-sngHeadSillOSMModifier - 0.015625)
                                sngRightOffset = -sngHeadSillOSMModifier
                                sngBottomOffset = (-sngHeadSillOSMModifier - 0.015625)

                                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(sngCR, sngCR, sngCR, sngCR, sngTopOffset, sngLeftOffset, sngRightOffset, sngBottomOffset,
                                                                 "", "", "", strHorHeadModifier, "", "", "", "", "", "", "", "", "", "", udtCompSet1)

                                CSSharedFunctions.CreatePartGeoBOM_CreatePart(strMaterial, strPartNumber, "Wood Part", strPartDescription, 0, udtCompSet1, oWindow, oAssembly, aryCompsegs, csCurrentCompSeg, colMultiLevelBomInsts)

                            Case "LeftSide", "RightSide"
                                strPartDescription = "Screen Stile"
                                strPartNumber = "1199"
                                sngLength = sngOSMH
                                strMaterial = CSSharedFunctions.BOM_CreatePartDescription(strPartDescription, strWoodType, strWndColor, strSide)
                                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Species", strWoodType))
                                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Interior Species", strWoodType))

                                If blnIsSideLiteScreen Then

                                    colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Color", strWndColor))
                                Else
                                    colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Color", strWndColor))
                                End If
                                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Tenon Type", "ST"))

                                ' Stiles use equal left, right and bottom offsets with no 1/64
                                ' extra, and pass "SD" in the slot where the sill rail passes
                                ' "SL".
                                strHorSillModifer = "SD"
                                If blnComponentIsRadiusHead = True Or blnComponentIsGeo = True Then
                                    strHorSillModifer = ""

                                End If
                                sngTopOffset = -sngLeftStileOSMModifier
                                sngLeftOffset = (-sngHeadSillOSMModifier)
                                sngRightOffset = (-sngHeadSillOSMModifier)
                                sngBottomOffset = (-sngHeadSillOSMModifier)

                                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(sngCR, sngCR, sngCR, sngCR, sngTopOffset, sngLeftOffset, sngRightOffset, sngBottomOffset,
                                                                 "", "", "", strHorSillModifer, "", "", "", "", "", "", "SD", "", "", "", udtCompSet1)

                                CSSharedFunctions.CreatePartGeoBOM_CreatePart(strMaterial, strPartNumber, "Wood Part", strPartDescription, 0, udtCompSet1, oWindow, oAssembly, aryCompsegs, csCurrentCompSeg, colMultiLevelBomInsts)

                        End Select
                    Next
                End If
            End If

            ' Both swinging-screen paths end with one weatherstrip, found by lookup with the
            ' "5026130" argument.
            strPartNumber = "B5319"


            strPartDescription = "Weatherstrip"
            strMaterial = CSSharedFunctions.BOM_CreatePartDescription(strPartDescription)
            ' The weatherstrip cut length is the OSM perimeter. For example, 34 by 57 gives (34 +
            ' 57) * 2 = 182.
            sngLength = (sngOSMW + sngOSMH) * 2
            colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Cut Length", sngLength))
            CreatePartByLookup(oAssembly, "Weatherstrip", strPartNumber, "5026130", strMaterial, 1, "", strPartDescription, strProductSequence, colMultiLevelBomInsts)


        Else
            ' Housing cover, pull bar and side track cover are skipped only for stand-alone
            ' screens answering "No" to "Include Wood Parts".
            If blnShowInterior Then
                strPartDescription = "Housing Cover"

                ' The answer "Yes" selects housing cover 3020, sized from the window width. Any
                ' other answer selects 4117, sized from the screen OSM width.
                If strTypeOfScreenModifierBE = "Yes" Then

                    strPartNumber = "3020"

                    ' This check reads the window's own series name, while the Heritage check
                    ' below uses strSeries, which stand-alone screens may have replaced. Ultra
                    ' models must match exactly, except Sterling, which is matched by Contains.
                    ' For example, a Crank Out window 36 wide gives 36 - 3.8125 = 32.1875.
                    If oWindow.SeriesName = "Ultra Series" Then
                        If strModel = "Crank Out" Then
                            sngLength = oWindow.Width - 3.8125
                        ElseIf strModel = "EP Crank Out" Then
                            sngLength = oWindow.Width - 4.4375
                        ElseIf strModel = "XL Crank Out" Then

                            sngLength = oWindow.Width - 4.8125

                        ElseIf strModel = "Push Out" Then
                            sngLength = oWindow.Width - 2.25
                        ElseIf strModel = "EP Push Out" Then
                            sngLength = oWindow.Width - 2.875
                        ElseIf strModel.Contains("Sterling") Then
                            sngLength = oWindow.Width - 1.375
                        End If

                    ElseIf strSeries = "Heritage Series" Then
                        ' Heritage models are matched by Contains. If no model matches in either
                        ' series, or the series is neither, sngLength keeps its earlier value,
                        ' which at this point is still 0.
                        If strModel.Contains("Crank Out") Then
                            sngLength = oWindow.Width - 4.25
                        ElseIf strModel.Contains("Push Out") Then
                            sngLength = oWindow.Width - 2.125
                        ElseIf strModel.Contains("Sterling") Then
                            sngLength = oWindow.Width - 1.375
                        End If

                    End If

                Else
                    strPartNumber = "4117"

                    sngLength = sngWidth

                    ' The order of these checks matters. A beveled Ultra crank-out gets +0.5625
                    ' before the general beveled case (+1.125) can match, and a stepped crank-out
                    ' gets +0.375. For example, a screen 30 wide with Ultra and beveled gives
                    ' 30.5625.
                    If strModel.Contains("Crank Out") And strStopProfileModifierBE = "Beveled" And strSeries = "Ultra Series" Then
                        sngLength = sngWidth + 0.5625
                    ElseIf strModel.Contains("Crank Out") And strStopProfileModifierBE = "Beveled" Then
                        sngLength = sngWidth + 1.125
                    ElseIf strModel.Contains("Crank Out") And strStopProfileModifierBE = "Stepped" Then
                        sngLength = sngWidth + 0.375
                    End If

                End If
                strMaterial = CSSharedFunctions.BOM_CreatePartDescription(strPartDescription, strWoodType, strWndColor)
                ' The housing cover, pull bar and side track cover each add the same five
                ' instruction kinds to the shared list before their lookup.
                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("1161W - Screen Channel Cut Parts List", strHardwareType))
                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("1197W - Loose Screen Assembly Schedule", strScreen))
                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Species", strWoodType))
                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Color", strWndColor))
                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Cut Length", sngLength))
                CreatePartByLookup(oAssembly, "Wood Part", strPartNumber, strPartNumber, strMaterial, 1, "", strPartDescription, strProductSequence, colMultiLevelBomInsts)

                strPartDescription = "Pull Bar"
                strPartNumber = "4130"
                ' Pull bar example: a screen 30 wide gives 30 - 2.5 = 27.5 on the "Casement
                ' Assembly" line, and 30 - 1.90625 = 28.09375 on any other line.
                If strProductionLine = "Casement Assembly" Then
                    sngLength = sngWidth - 2.5
                Else
                    sngLength = sngWidth - 1.90625
                End If
                strMaterial = CSSharedFunctions.BOM_CreatePartDescription(strPartDescription, strWoodType, strWndColor)
                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("1161W - Screen Channel Cut Parts List", strHardwareType))
                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("1197W - Loose Screen Assembly Schedule", strScreen))
                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Species", strWoodType))
                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Color", strWndColor))
                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Cut Length", sngLength))
                CreatePartByLookup(oAssembly, "Wood Part", strPartNumber, strPartNumber, strMaterial, 1, "", strPartDescription, strProductSequence, colMultiLevelBomInsts)

                strPartDescription = "Side Track Cover"

                ' Part 4195 is used only on the "Casement Assembly" line for Ultra Series or
                ' push-out models. Everything else uses 4194.
                If strProductionLine = "Casement Assembly" And (strSeries = "Ultra Series" Or strModel.Contains("Push Out")) Then
                    strPartNumber = "4195"
                    ' Push-out models of either series get height minus 2.0625. Otherwise, window
                    ' hardware containing "Electronic" gets 1/64 more taken off. For example, a
                    ' height of 48 gives 45.9375, or 45.921875 with electronic hardware.
                    If strSeries <> "Ultra Series" And strModel.Contains("Push Out") Then

                        sngLength = sngHeight - 2.0625
                    ElseIf strSeries = "Ultra Series" And strModel.Contains("Push Out") Then

                        sngLength = sngHeight - 2.0625

                    ElseIf strWindowHardware.Contains("Electronic") Then

                        sngLength = sngHeight - 2.078125
                    Else
                        sngLength = sngHeight - 2.0625

                    End If


                Else
                    ' For 4194, a height of 48 gives 45.9375 on the casement line and 45.96875 on
                    ' any other line.
                    strPartNumber = "4194"
                    If strProductionLine = "Casement Assembly" Then
                        sngLength = sngHeight - 2.0625
                    Else
                        sngLength = sngHeight - 2.03125
                    End If
                End If
                strMaterial = CSSharedFunctions.BOM_CreatePartDescription(strPartDescription, strWoodType, strWndColor)

                ' The "Retractable Screen Side Cover" answer is appended in parentheses to the
                ' side track cover's material description, even when that answer is empty. The
                ' part is then looked up with a quantity of 2.
                strMaterial &= " (" & strSidecoverModifierBE & ")"

                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("1161W - Screen Channel Cut Parts List", strHardwareType))
                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("1197W - Loose Screen Assembly Schedule", strScreen))
                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Species", strWoodType))
                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Color", strWndColor))
                colMultiLevelBomInsts.Add(New MultilevelBomInstruction("Cut Length", sngLength))
                CreatePartByLookup(oAssembly, "Wood Part", strPartNumber, strPartNumber, strMaterial, 2, "", strPartDescription, strProductSequence, colMultiLevelBomInsts)

            End If

        End If

        ' Every path returns Nothing; the parts added to oAssembly are the only result.
        Return Nothing

    End Function


End Class
