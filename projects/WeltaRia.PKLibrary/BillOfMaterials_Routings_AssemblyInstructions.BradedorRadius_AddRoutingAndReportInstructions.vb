' Decides which Bradedor production route codes, leadtime instructions and parts-list report
' instructions a window's multilevel bill of materials receives, and answers two yes/no questions
' about single parts. BradedorRadius_AddRoutingAndReportInstructions inspects one assembly's
' parts, adds route codes to that assembly's Routing list and adds instructions to the assembly
' and its parts in place. It then calls itself for every child assembly, so one call on a
' top-level assembly covers its whole subtree unless an early exit stops it.
' CheckIfBradedorPaintShopPart decides whether a part goes to the Bradedor paint shop and consults
' CheckIfBuildFirstFrame for exterior door lines. AddReportInstructionsFromPartsToAssemblies runs
' the report-instruction pass over the shared BOM and over each window's own BOM.
Imports WeltaRia
Imports TormeVex
Imports System.Xml
Imports System.Data.SqlClient

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits WeltaRia.VSAPKLibrary

#Region " --- Other Related Production Lines --- "

#Region " --- Bradedor --- "
    ''' <summary>
    ''' Each Exit Sub below also skips the recursive call at the end, so children of a rejected
    ''' assembly are never visited by the call that rejected it.
    ''' </summary>
    Private Sub BradedorRadius_AddRoutingAndReportInstructions(ByVal Common As VSACommon, ByVal oWindow As AWindow _
                                                    , ByVal oAssembly As MultilevelBom)

        ' When True, the radius question is read from the Sash group instead of the Unit group,
        ' and a Double Hung Assembly line can qualify.
        Dim blnIsRadiusInSashAssembly As Boolean = CSSharedFunctions.CC_IsRadiusInSquareOut(oWindow)
        Dim blnIsUpperLevelAssembly As Boolean = False

        ' Marks the assembly as upper level when it is, by reference, a top-level assembly of
        ' Common.MultiLevelBOM, one of their children or one of their grandchildren; anything
        ' deeper keeps False and gets the production-line filter below. The loops do not stop at
        ' the first match.
        For Each oMainAssembly As MultilevelBom In Common.MultiLevelBOM
            If oMainAssembly Is oAssembly Then
                blnIsUpperLevelAssembly = True
            End If
            For Each oSubAssembly As MultilevelBom In oMainAssembly
                If oSubAssembly Is oAssembly Then
                    blnIsUpperLevelAssembly = True
                End If
                For Each oSubSubAssembly As MultilevelBom In oSubAssembly
                    If oSubSubAssembly Is oAssembly Then
                        blnIsUpperLevelAssembly = True
                    End If
                Next
            Next
        Next

        Dim strUnitPartName As String = oAssembly.Name

        '' only work with radius units
        Dim strRadiusQuestion As String = ""
        ' VB's And binds tighter than Or, so the test reads: radius and direct set, or radius
        ' door, or (radius in sash and double hung). Example: a Unit answer of Double Hung
        ' Assembly never passes, because the Unit group is read only when the sash flag is False.
        If blnIsUpperLevelAssembly = False Then
            strRadiusQuestion = GetProductionLine_Units_Wood(oWindow, "Unit")
            If blnIsRadiusInSashAssembly = True Then
                strRadiusQuestion = GetProductionLine_Units_Wood(oWindow, "Sash")
            End If
            If Not (strRadiusQuestion = "Radius and Direct Set Assembly" Or strRadiusQuestion = "Radius Door Assembly" _
                    Or blnIsRadiusInSashAssembly = True And strRadiusQuestion = "Double Hung Assembly") Then
                Exit Sub
            End If
        ElseIf blnIsUpperLevelAssembly = True Then
            ' Upper-level assemblies are filtered only when named Exterior Casing/Accessories,
            ' which pass only for the four listed wrapping lines; every other upper-level assembly
            ' passes whatever the wrapping answer.
            Dim strWrappingQuestion As String = GetProductionLine_Wrapping_Wood(Common, oAssembly)
            If strUnitPartName = "Exterior Casing/Accessories" AndAlso _
               Not (strWrappingQuestion = "Radius and Direct Set Assembly" Or strWrappingQuestion = "Radius Door Assembly" _
                    Or strWrappingQuestion = "Exterior Door Assembly" Or strWrappingQuestion = "Sliding Patio Door Assembly") Then
                Exit Sub
            End If
        End If
        ' Screen Only units are skipped at every level, after the production-line checks.
        Dim strUnitType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type")
        If strUnitType = "Screen Only" Then
            Exit Sub
        End If
        ''

        ' look to see if add route code "Bradedor Bundling"
        Dim blnIsRadius As Boolean = False
        ' Set only for radius parts in an aluminum extrusion context; it drives the metal bending
        ' route and the purchase-order instructions further down.
        Dim blnAddRouteCodeBundling As Boolean = False

        Dim blnIsGeometric As Boolean = CSSharedFunctions.CC_IsGeometric(oWindow)
        Dim blnIsDirectSet As Boolean = (CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow) = "Direct Set Corner Units")
        Dim blnIsCasement As Boolean = CSSharedFunctions.CC_IsCasement(oWindow)

        Dim oAssemblyStops As MultilevelBomPart

        Dim blnIsRadiusInInteriorStops As Boolean = False

        Dim blnIsRadiusInDSExteriorParts As Boolean = False

        Dim blnIsRadiusInWindowFrameParts As Boolean = False

        Dim blnIsRadiusInWindowSashParts As Boolean = False

        Dim blnIsRadiusInDoubleHungAssembly As Boolean = False

        Dim blnIsAluminumPlaceHolder As Boolean = False

        ' The parent is looked up once for the whole part loop; its name decides the double hung
        ' special case.
        Dim oParentAssembly As MultilevelBom = BOM_GetParentAssembly(oWindow.ParentCommon, oAssembly)
        Dim blnHasAluminumPart As Boolean = False

        ' A single pass over the parts that sets every flag used to choose routes; no route is
        ' added inside this loop.
        For Each oAssemblyPart As MultilevelBomPart In oAssembly.Parts
            Dim strProfileType As String = GetInstructionValues(oAssemblyPart.Instructions("Profile"))
            If GetInstructionValues(oAssemblyPart.Instructions("Part Class")) = "Aluminum Extrusion (Place Holder)" Then
                blnIsAluminumPlaceHolder = True
            End If

            If GetInstructionValues(oAssemblyPart.Instructions("Part Class")).StartsWith("Aluminum Extrusion") Then
                blnHasAluminumPart = True
            End If

            If Not oAssemblyPart.Instructions("Radius") Is Nothing Then
                ' A Radius instruction counts except on profile BU941, and except on profile B1064
                ' when the unit is a casement.
                If Not strProfileType = "BU941" AndAlso Not (blnIsCasement = True And strProfileType = "B1064") Then
                    blnIsRadius = True
                    ' The placeholder flag is read as set so far, so bundling turns on when the
                    ' radius part itself or an earlier part is an aluminum placeholder; a
                    ' placeholder listed after the last radius part does not turn it on.
                    If GetInstructionValues(oAssemblyPart.Instructions("Part Class")) = "Aluminum Extrusion" Or _
                            blnIsAluminumPlaceHolder = True Then
                        blnAddRouteCodeBundling = True

                    End If
                End If
            End If
            ''look to see if add instruction for creating parts list through body/interior part list creation for interior stops for radius unit
            If Not oAssemblyPart.Instructions("1186W - Radius Direct Set Interior Parts List") Is Nothing Then
                blnIsRadiusInInteriorStops = True
            End If
            ''look to see if add instruction for creating parts list through direct set creation for radius direct set exterior parts
            If Not oAssemblyPart.Instructions("1185W - Direct Set Exterior Parts List") Is Nothing Then
                blnIsRadiusInDSExteriorParts = True
            End If

            If Not oAssemblyPart.Instructions("1288W - Radius and Direct Set Window Frame Parts List") Is Nothing Then
                blnIsRadiusInWindowFrameParts = True
            End If

            If Not oAssemblyPart.Instructions("1289W - Radius and Direct Set Window Sash Parts List") Is Nothing Then
                blnIsRadiusInWindowSashParts = True
            End If

            ' special case, it is radius DH tri glass assembly
            If Not oAssemblyPart.Instructions("1298W - Radius Double Hung Sub Assembly Parts List") Is Nothing And _
                    Not oParentAssembly.Name.Contains("Bottom") Then
                ' Counts only when the parent assembly's name does not contain Bottom
                ' (case-sensitive).
                blnIsRadiusInDoubleHungAssembly = True
            End If
        Next

        ' special case, it is double hung tri glass assembly
        Dim blnHasRouteCodeDHCutting As Boolean = BOM_CheckRouteCodeExist(oAssembly, "Bradedor Double Hung Cutting")

        ' The DH cutting check just above runs before any route is added here, so only a code
        ' already on the assembly counts; it blocks the ElseIf branch and triggers the removal at
        ' the end. A direct set exterior parts list alone does not enter this branch.
        If blnIsRadius = True Or blnIsRadiusInInteriorStops = True _
                Or blnIsRadiusInWindowFrameParts = True Or blnIsRadiusInWindowSashParts = True _
                Or blnIsRadiusInDoubleHungAssembly = True Then

            Dim oRouting As ArrayList = oAssembly.Routing
            Dim strProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
            ' Skipped entirely once an aluminum placeholder was seen. Otherwise exterior or
            ' commercial swinging doors enter only through a parts-list flag, so a swinging door
            ' whose only signal is a Radius instruction gets no sub assembly route here but can
            ' still get metal bending below.
            If blnIsAluminumPlaceHolder = False AndAlso (Not (strProductName = "Exterior Swinging Door" Or strProductName = "Commercial Swinging Door") _
                    Or blnIsRadiusInInteriorStops = True _
                    Or blnIsRadiusInWindowFrameParts = True Or blnIsRadiusInWindowSashParts = True _
                    Or blnIsRadiusInDoubleHungAssembly = True) Then

                ' Route 127 with a leadtime of 3 is added at most once per assembly because
                ' existence is checked first; Balance assemblies never receive it.
                If Not BOM_CheckRouteCodeExist(oAssembly, "Bradedor Radius and Direct Set Sub Assembly") And strUnitPartName <> "Balance" Then
                    BOM_AddRouteCodes(oRouting, "Bradedor Radius and Direct Set Sub Assembly", 127, 0, 0.0#)
                    AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Radius and Direct Set Sub Assembly", "3")
                End If

                ' Each radius Interior Stop adds route 170 and each radius Extension Jamb or
                ' Transom Adapter adds route 171, with its leadtime, once per matching part and
                ' with no existence check here.
                For Each oAssemblyStops In oAssembly.Parts
                    Dim strBradedorPartType As String = GetInstructionValues(oAssemblyStops.Instructions("Part Type"))
                    ''add instruction for interior stops (radius)
                    If Not oAssemblyStops.Instructions("Radius") Is Nothing Then
                        If strBradedorPartType = "Interior Stop" Then
                            BOM_AddRouteCodes(oRouting, "Bradedor Radius Interiors", 170, 0, 0.0#)
                            AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Radius Interiors", "1")
                        ElseIf strBradedorPartType = "Extension Jamb" Or strBradedorPartType = "Transom Adapter" Then
                            BOM_AddRouteCodes(oRouting, "Bradedor Radius Extension Jambs", 171, 0, 0.0#)
                            AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Radius Extension Jambs", "1")
                        End If
                    Else
                        'add route codes for radius direct set exteriors (mullpost)
                        If oAssemblyStops.Instructions("Radius") Is Nothing Then
                            ' A non-radius Mull Post gets geometric cutting route 174 only when
                            ' the assembly carries both the direct set exterior and the window
                            ' frame parts lists.
                            If strBradedorPartType = "Mull Post" And blnIsRadiusInDSExteriorParts = True And blnIsRadiusInWindowFrameParts = True Then
                                BOM_AddRouteCodes(oRouting, "Bradedor Geometric Cutting", 174, 0, 0.0#)
                            End If
                        End If
                    End If
                Next
            End If


            ' Runs whether or not the block above ran, since it depends only on the bundling flag;
            ' route 128 carries a leadtime of 1.
            If blnAddRouteCodeBundling = True Then
                BOM_AddRouteCodes(oRouting, "Bradedor Radius Metal Bending", 128, 0, 0.0#)

                AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Radius Metal Bending", "1")

                ' The Purchasing Group decides which purchase-order instruction a part gets and
                ' which number goes with 1364W; any group other than the three tested leaves the
                ' number empty, so no 1364W is added.
                For Each oBomPart As MultilevelBomPart In oAssembly.Parts
                    Dim sPartNumberToSend As String = ""

                    If GetInstructionValues(oBomPart.Instructions("Purchasing Group")) = "Bend Before Paint" Then
                        AddNewPartInstruction(oBomPart, "1361W - Metal Bending Purchase Order Parts List", "True")
                        ' Bend Before Paint also flags every part of each direct child assembly,
                        ' one level down only, with 1361W.
                        For Each oAssemblyMinMaxBOM As MultilevelBom In oAssembly
                            For Each oAssemblyMinMaxPart As MultilevelBomPart In oAssemblyMinMaxBOM.Parts
                                AddNewPartInstruction(oAssemblyMinMaxPart, "1361W - Metal Bending Purchase Order Parts List", "True")
                            Next
                        Next
                        ' Fallback chain: EDI Mill Part Number; if it starts with an asterisk,
                        ' BOM_Mill Part Number; if the result is empty, the Mill Part Number found
                        ' in the item master's stored BOM XML. An empty EDI value goes straight to
                        ' the item master.
                        sPartNumberToSend = GetInstructionValues(oBomPart.Instructions("EDI Mill Part Number"))
                        If sPartNumberToSend.StartsWith("*") Then
                            sPartNumberToSend = GetInstructionValues(oBomPart.Instructions("BOM_Mill Part Number"))
                        End If
                        If sPartNumberToSend = "" Then
                            ' Every returned row with non-empty MultiLevelBOM text is parsed, and
                            ' a later row that yields a value overwrites an earlier one.
                            Dim dtItemMaster As DataTable = BOM_GetFieldsFromItemMasters(Me.LibraryObject, oBomPart.ID, "MultiLevelBOM")
                            If Not dtItemMaster Is Nothing Then
                                For Each drProduct As DataRow In dtItemMaster.Rows
                                    If Not drProduct Is Nothing Then
                                        If Not IsDBNull(drProduct("MultiLevelBOM")) Then
                                            If Not drProduct("MultiLevelBOM").ToString() = "" Then
                                                Dim sMultiLevelBOM As String = drProduct("MultiLevelBOM").ToString()
                                                Dim oDoc2 As New XmlDocument()
                                                ' Keeps the document from resolving external
                                                ' resources, such as a referenced DTD, while loading
                                                ' the stored text.
                                                oDoc2.XmlResolver = Nothing
                                                If Not sMultiLevelBOM = "" Then
                                                    oDoc2.LoadXml(sMultiLevelBOM)
                                                    Dim oNode1 As XmlNode = Nothing
                                                    ' Takes the first matching Mill Part Number value in
                                                    ' document order along this fixed path; with no
                                                    ' match the number stays empty and 1364W is not
                                                    ' added.
                                                    oNode1 = oDoc2.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Mill Part Number']/value")
                                                    If Not oNode1 Is Nothing Then
                                                        sPartNumberToSend = oNode1.InnerText
                                                    End If
                                                End If
                                            End If

                                        End If
                                    End If
                                Next

                            End If
                        End If
                    ElseIf GetInstructionValues(oBomPart.Instructions("Purchasing Group")) = "Heat Before Paint" Then
                        ' Heat Before Paint and Radius both send the part's own ID; only Heat
                        ' Before Paint also gets the 1366W purchase-order instruction.
                        AddNewPartInstruction(oBomPart, "1366W - Heat Before Paint Purchase Order Part List", "True")
                        sPartNumberToSend = oBomPart.ID
                    ElseIf GetInstructionValues(oBomPart.Instructions("Purchasing Group")) = "Radius" Then
                        sPartNumberToSend = oBomPart.ID
                    End If
                    ' The 1364W instruction carries the chosen part number as its value, unlike
                    ' the True flags above.
                    If Not sPartNumberToSend = "" Then
                        AddNewPartInstruction(oBomPart, "1364W - Metal Bending Parts List", sPartNumberToSend)
                    End If
                Next

            End If
        ElseIf (blnIsRadiusInInteriorStops = True Or blnIsRadiusInDSExteriorParts = True Or blnIsRadiusInWindowFrameParts = True Or blnIsRadiusInWindowSashParts = True Or blnIsRadiusInDoubleHungAssembly = True) And blnHasRouteCodeDHCutting = False Then

            Dim oRouting As ArrayList = oAssembly.Routing
            ' Reached only when no DH cutting route was already present; a direct set exterior
            ' parts list on an assembly with no aluminum extrusion part gets geometric cutting
            ' route 174, its leadtime and the 2105W releasing view.
            If blnIsRadiusInDSExteriorParts = True And blnHasAluminumPart = False Then
                BOM_AddRouteCodes(oRouting, "Bradedor Geometric Cutting", 174, 0, 0.0#)
                AddNewAssemblyInstruction(oAssembly, "Leadtime Geometric Cutting", "1")
                AddNewAssemblyInstruction(oAssembly, "Releasing View", "2105W - Bradedor Geometric Cutting")
            ElseIf blnIsRadiusInInteriorStops = True Or blnIsRadiusInWindowFrameParts = True Or blnIsRadiusInWindowSashParts = True Or blnIsRadiusInDoubleHungAssembly = True And Not BOM_CheckRouteCodeExist(oAssembly, "Bradedor Radius and Direct Set Sub Assembly") Then
                BOM_AddRouteCodes(oRouting, "Bradedor Radius and Direct Set Sub Assembly", 127, 0, 0.0#)
                AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Radius and Direct Set Sub Assembly", "3")
            End If
        End If

        ' The flags above were computed before this removal, so they still reflect the 1185W
        ' instruction deleted here from every part.
        If blnHasRouteCodeDHCutting = True Then
            'remove instructions from parts
            For Each oAssemblyPart As MultilevelBomPart In oAssembly.Parts
                DeleteInstructionFromPart(oAssemblyPart, oAssemblyPart.Instructions("1185W - Direct Set Exterior Parts List"))

            Next

        End If


        ' Depth-first recursion with the same window: each child runs after its parent's routes
        ' and instructions are in place, and repeats the upper-level test against
        ' Common.MultiLevelBOM.
        For Each oAssemblyItem As MultilevelBom In oAssembly
            BradedorRadius_AddRoutingAndReportInstructions(Common, oWindow, oAssemblyItem)
        Next

    End Sub

#End Region
#End Region

    ''' <summary>
    ''' Returns True only for Heritage Series parts whose Description contains neither Stile nor
    ''' Rail (case-sensitive). The outswing Frame finish case is tried only when the first case's
    ''' unit test fails, so a part meeting that test without an Exterior orientation returns False.
    ''' </summary>
    Private Function CheckIfBuildFirstFrame(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart) As Boolean
        Dim blnIfBuildFirstFrame As Boolean = False

        Dim blnIsFoldingDoor As Boolean = CSSharedFunctions.CC_IsFoldingDoorOrWindow(oWindow)
        Dim blnIsMultiSlide As Boolean = CSSharedFunctions.CC_IsMultiSlide(oWindow)

        Dim blnIsMercProduct As Boolean = CSSharedFunctions.CC_IsExteriorDoor(oWindow)
        Dim strUnitType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation")

        Dim blnIsMullExtProfileExist As Boolean
        blnIsMullExtProfileExist = False


        ' Only exterior doors scan for the mull extension profile, so the first case cannot
        ' succeed for other products. The scan covers every window in Common, not only oWindow,
        ' and reads Profile only where the group and question exist and the question is visible.
        If blnIsMercProduct = True Then

            Dim intMullCount As Integer = 0
            For Each oMainWindow As AWindow In Common.Windows
                Dim strMainUnitProfileType As String = ""
                If Not oMainWindow.QuestionGroups("Unit") Is Nothing Then
                    If Not oMainWindow.QuestionGroups("Unit").Questions("Profile") Is Nothing Then
                        If oMainWindow.QuestionGroups("Unit").Questions("Profile").Visible = True Then
                            strMainUnitProfileType = oMainWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString()
                            ' The loop keeps going after a match but never resets the flag.
                            Select Case strMainUnitProfileType
                                Case "CDS", "CSSPO", "CSS"
                                    blnIsMullExtProfileExist = True
                            End Select
                        End If
                    End If

                End If
            Next
        End If

        '' added rail and stile exception, otherwise it finds hinge in interior doors if the sizes match and tries to expose it
        If oPart.Description.Contains("Stile") = False And oPart.Description.Contains("Rail") = False Then

            'plus new case for building first frame for heritage series
            If oWindow.SeriesName = "Heritage Series" And blnIsFoldingDoor = False And blnIsMultiSlide = False And blnIsMullExtProfileExist = True Then
                If GetInstructionValues(oPart.Instructions("Species Orientation")).Contains("Exterior") Then
                    blnIfBuildFirstFrame = True
                End If
            ElseIf oWindow.SeriesName = "Heritage Series" And blnIsMercProduct = True And strUnitType = "Outswing" Then

                ' The parent is looked up only for this case, and the finish check is made only
                ' when it is named Frame.
                Dim oParentAssembly As MultilevelBom = BOM_GetParentAssembly(oWindow.ParentCommon, oAssembly)

                Dim strExteriorColor As String
                Dim strInteriorColor As String

                If oParentAssembly.Name = "Frame" Then
                    strInteriorColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior").Finish
                    strExteriorColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior").Finish

                    If strInteriorColor = "Primed Latex" And strExteriorColor = "K-Kron2" Then
                        blnIfBuildFirstFrame = True
                    End If
                End If
            End If
        End If

        Return blnIfBuildFirstFrame

    End Function
    ''' <summary>
    ''' Starts from True and applies checks that can only turn it False, so their order does not
    ''' change the result; the paint-frame flag, by contrast, is set by production line and can be
    ''' forced back to True for VistaLuxe Primed Latex.
    ''' </summary>
    Private Function CheckIfBradedorPaintShopPart(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart, ByVal strColor As String) As Boolean

        Dim blnIsBradedorPaintPart As Boolean = True
        Dim strFinishType As String = GetInstructionValues(oPart.Instructions("Finish Type"))
        Dim strMullType As String = GetInstructionValues(oAssembly.Instructions("Mull Type"))
        Dim blnIsPaintFrame As Boolean
        Dim strUnitType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation")
        Dim strProfile As String = GetInstructionValues(oPart.Instructions("Profile"))
        Dim strOtherAssemblyType As String
        blnIsPaintFrame = True

        'can target 'Factory KD Components' call paint station where appropriate

        strOtherAssemblyType = GetProductionLine_Units_Wood(oWindow, "Unit")

        ' Paint frame is False for the sliding, folding, multislide and radius lines, for an
        ' outswing exterior door that builds its first frame, and for stand-alone wood component
        ' parts on other lines; it matters only to the Primed Latex checks below.
        Select Case strOtherAssemblyType

            Case "Sliding Patio Door Assembly", "Folding Door Assembly", "MultiSlide Door Assembly", _
                  "Radius and Direct Set Assembly", "Radius Door Assembly"
                blnIsPaintFrame = False
            Case "Exterior Door Assembly"
                ' Passes oWindow.ParentCommon as Common, so the mull profile scan covers that
                ' object's windows.
                If CheckIfBuildFirstFrame(oWindow.ParentCommon, oWindow, oAssembly, oPart) = True And strUnitType = "Outswing" Then
                    blnIsPaintFrame = False
                End If
            Case Else
                If CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(oWindow) = True Then
                    blnIsPaintFrame = False
                End If


        End Select

        Dim blnIsAddStretchWrapBradedorPaint As Boolean = False

        ' The color tests form one chain, so only the first match applies, and Primed Latex sets
        ' paint frame instead of stretch wrap. Field mull or loose jambs then set stretch wrap
        ' whatever the color.
        If oWindow.SeriesName = "VistaLuxe Collection" Then
            If strColor = "Double Coat Clear" Then
                blnIsAddStretchWrapBradedorPaint = True

            ElseIf strColor.Contains("K-Kron2") Then
                blnIsAddStretchWrapBradedorPaint = True

            ElseIf strColor = "KP2 Primed" Then
                blnIsAddStretchWrapBradedorPaint = True

            ElseIf strColor = "Primed Latex" Then
                blnIsPaintFrame = True

            ElseIf strOtherAssemblyType = "VistaLuxe Window Assembly" Then
                blnIsAddStretchWrapBradedorPaint = True

            End If

            If GetInstructionValues(oPart.Instructions("Field Mull Wood/Metal")).Length > 0 Or strMullType = "FieldMull" Then
                blnIsAddStretchWrapBradedorPaint = True

            Else
                If GetInstructionValues(oPart.Instructions("Loose Jambs")) = "Yes" Then
                    blnIsAddStretchWrapBradedorPaint = True

                End If
            End If

        End If
        ' A VistaLuxe part is excluded unless it is a complementary product, wood core, PDL kit or
        ' stretch-wrapped.
        If oWindow.SeriesName = "VistaLuxe Collection" AndAlso Not CSSharedFunctions.CC_IsComplementaryProducts(oWindow) = True _
                And CSSharedFunctions.CC_IsVistaLuxeWoodCore(oWindow) = False And CSSharedFunctions.CC_IsComponentPartsPDLKit(oWindow) = False And blnIsAddStretchWrapBradedorPaint = False Then
            blnIsBradedorPaintPart = False


        End If


        If strColor = "Primed Latex" And blnIsPaintFrame = True Then
            blnIsBradedorPaintPart = False

        End If

        ' Unfinished colors are excluded whatever the paint-frame flag.
        If strColor = "Unfinished" Or strColor = "Unfinished/Unfinished" Then
            blnIsBradedorPaintPart = False


        End If
        ' Two-sided colors made only of Unfinished and Primed Latex follow the same paint-frame
        ' rule as plain Primed Latex.
        If (strColor = "Unfinished/Primed Latex" Or strColor = "Primed Latex/Unfinished" Or strColor = "Primed Latex/Primed Latex") And blnIsPaintFrame = True Then
            blnIsBradedorPaintPart = False


        End If
        If strColor.Contains("70%") Then
            blnIsBradedorPaintPart = False


        End If
        ' These three profiles are excluded only when the color is empty, and they skip the
        ' fiberglass and bundling checks of the Else branch.
        If strProfile = "B0207" Or strProfile = "B0214" Or strProfile = "B0218" Then
            If strColor = "" Then
                blnIsBradedorPaintPart = False


            End If
        Else
            ' Excludes a fiberglass part whose ID differs from its Profile, whose
            ' Lookup_ItemMasters_Field2 is not Natural and whose profile is not B0208.
            If GetInstructionValues(oPart.Instructions("Part Class")).StartsWith("Fiberglass") And oPart.ID <> GetInstructionValues(oPart.Instructions("Profile")) _
            And GetInstructionValues(oPart.Instructions("Lookup_ItemMasters_Field2")) <> "Natural" And strProfile <> "B0208" Then

                blnIsBradedorPaintPart = False


            End If
            ' Independent of the check above, so a B0208 fiberglass part, or one whose ID equals
            ' its Profile, is still excluded when its Finish Type is not K-Kron2.
            If GetInstructionValues(oPart.Instructions("Part Class")).StartsWith("Fiberglass") And _
               GetInstructionValues(oPart.Instructions("Finish Type")) <> "K-Kron2" Then
                blnIsBradedorPaintPart = False

            End If
            ' This checks the Bradedor Bundling route code already on the assembly.
            If (strColor = "Primed Latex" Or strColor = "Unfinished") And CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Bundling") = True Then
                blnIsBradedorPaintPart = False


            End If
        End If
        Return blnIsBradedorPaintPart
    End Function

    ''' <summary>
    ''' Shared top-level assemblies are each paired with the first window in Common.Windows; then
    ''' every window's own top-level assemblies are paired with that window.
    ''' </summary>
    Public Sub AddReportInstructionsFromPartsToAssemblies(ByVal Common As VSACommon)
        For Each oAssembly As MultilevelBom In Common.MultiLevelBOM
            AddReportInstructionsFromPartsToAssemblies2(Common.Windows(0), oAssembly)
        Next

        For Each oWindow As AWindow In Common.Windows
            For Each oAssembly As MultilevelBom In oWindow.MultiLevelBOM
                AddReportInstructionsFromPartsToAssemblies2(oWindow, oAssembly)
            Next
        Next


    End Sub

End Class
