' Builds the multilevel bill of materials for an order of a single stand-alone extruded component,
' either aluminum or vinyl. A top "Common Instructions" assembly is created first. Every answered
' question on the unit and on its extrusion sub-units is then copied as an instruction onto the
' unit's first BOM. Those instructions are read back to derive the profile, part type, cut length,
' colour, quantity and cut angles. From these the code builds one product node under the unit BOM,
' holding the main part and any end caps, and adds routings and schedules. Instruction lists are
' sorted only at the end, after every instruction has been added.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices.Marshal
Imports WeltaRia
Imports WeltaRia.Utilities
Imports TormeVex
Imports TormeVex.Utility
Imports TormeVex.Scheduling
Imports TormeVex.VisitVariables
Imports ZALDETIA.WindowClassLibrary
Imports ZALDETIA.Interface
Imports ZALDETIA.FormulaInterpreter
Imports ZALDETIA.DataAccessInterface
Imports System.Math
Imports System.Data.SqlClient

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region " MultiLevel BOM script functions "


    ''' <summary>
    ''' Entry point for the stand-alone extrusion script. The top-level assembly goes into
    ''' Common.MultiLevelBOM, and the product node is nested under the first window's first BOM.
    ''' Later steps look up instructions by name on the unit BOM, so the question-copying loops must
    ''' run before any of those lookups.
    ''' </summary>
    Private Sub StandAloneExtrusionBOM(ByVal Common As VSACommon)

        Const ASSEMBLY_NAME As String = "Common Instructions"
        ' The vinyl flag depends only on the name of the first window's parent windowset. It
        ' selects the vinyl question group for colour and finish, the lookup-based part path, the
        ' vinyl colour mapping and the paint-shop routing call near the end.
        Dim bIsVinylExtrusion As Boolean = (Common.Windows(0).ParentWindowset.Name = "Vinyl Extrusion")

        ' The top-level assembly carries order-wide instructions such as container type and,
        ' later, the shipping label and work-order type. It is added to Common.MultiLevelBOM
        ' straight away so that the sort at the end finds it at index 0.
        Dim AsmBOM As New MultilevelBom(ASSEMBLY_NAME, 1)
        AsmBOM.Description = ASSEMBLY_NAME

        AddNewAssembyInstruction(AsmBOM, "Assembly Description", ASSEMBLY_NAME)
        AddNewAssembyInstruction(AsmBOM, "Production Line", "Loose Components Parts")
        AddNewAssembyInstruction(AsmBOM, "Mac-Pac Order Base Line Number", "N/A")
        '
        '
        '
        Dim w As AWindow
        ' strROD names the product class. It is reused as the product node's name, the "Part
        ' Class" and "Product" values, and the "Work Order Type", and it picks the aluminum branch
        ' when it equals "Aluminum Extrusion".
        Dim strROD As String = "Aluminum Extrusion"
        If bIsVinylExtrusion Then strROD = "Vinyl Parts"

        AddNewAssembyInstruction(AsmBOM, "Container Type", Common.CategoryCode)
        AddNewAssembyInstruction(AsmBOM, "Loose", "Order Loose")

        '
        Common.MultiLevelBOM.Add(AsmBOM)

        '
        'Add main assembly to each selected unit in a parent TLBom tied to the "Specified Unit" assemblyID
        '
        Dim strPartDescription As String = ""
        w = Nothing
        ' Every step that needs a window runs only when the first window exists. The library calls
        ' and the sorting after that block still run when it does not.
        If Not Common.Windows(0) Is Nothing Then w = Common.Windows(0)

        If Not w Is Nothing Then
            ' UnitBOM is the unit's first existing BOM. Every question answer is written here, and
            ' the later lookups read their values back from it by instruction name.
            Dim UnitBOM As MultilevelBom = Common.Windows(0).MultiLevelBOM(0)
            '
            'Add Unit Level Question and Question Group Answers as instructions
            '
            For Each qGrp As QuestionGroup In Common.Windows(0).QuestionGroups
                ' Only visible questions are read at unit level. A chosen answer wins over a typed
                ' value. Text questions give their string, and numeric questions give their float
                ' value.
                For Each q As Question In qGrp.Questions.VisibleQuestions
                    If Not q.CurrentAnswer Is Nothing And q.Visible Then
                        AddNewAssembyInstruction(UnitBOM, q.DisplayName, q.CurrentAnswer.DisplayName)
                    ElseIf q.Visible And q.QuestionType = QuestionTypes.Text Then
                        AddNewAssembyInstruction(UnitBOM, q.DisplayName, q.CurrentStringValue)
                    ElseIf q.Visible And q.QuestionType = QuestionTypes.Numeric Then
                        AddNewAssembyInstruction(UnitBOM, q.DisplayName, q.CurrentFloatValue)

                        '-------------------------------------------------------------
                        'For Numeric instructions, add an additional instruction showing 
                        ' the value as a fraction. Text should be QuestionName (Fractional Inches)
                        ' Value should be the fraction to the nearest 64th.
                        '--------------------------------------------------------------
                        If IsNumeric(q.CurrentFloatValue) And Not q.DisplayName.Contains("(Days)") And Not q.DisplayName = "Quantity" Then

                            Dim strFraction As String = GeneralMath.ConvertDecimalToFraction(q.CurrentFloatValue, 1 / 64, GeneralMath.RoundDirection.Nearest) & """"
                            AddNewAssembyInstruction(UnitBOM, q.DisplayName & " (Fractional Inches)", strFraction)
                        End If
                    End If
                Next
            Next
            '
            'Add Sub Unit Question and Question Group Answers as instructions
            '
            For Each subUnit As AWindow In Common.Windows(0).SubUnits.GetByType(SubUnitTypes.Extrusion)
                For Each qGrp As QuestionGroup In subUnit.QuestionGroups
                    For Each q As Question In qGrp.Questions

                        '---------------------------------------------------------
                        ' Adding fractional inches info for the extruded product.
                        '---------------------------------------------------------
                        If qGrp.BackendName <> "Internal Use" Then
                            If Not q.CurrentAnswer Is Nothing And q.Visible Then
                                AddNewAssembyInstruction(UnitBOM, q.DisplayName, q.CurrentAnswer.DisplayName)

                            ElseIf q.Visible And q.QuestionType = QuestionTypes.Text Then
                                AddNewAssembyInstruction(UnitBOM, q.DisplayName, q.CurrentStringValue)

                            ElseIf q.Visible And q.QuestionType = QuestionTypes.Numeric Then
                                AddNewAssembyInstruction(UnitBOM, q.DisplayName, q.CurrentFloatValue)

                                If IsNumeric(q.CurrentFloatValue) And Not q.DisplayName.Contains("(Days)") Then

                                    Dim strFraction As String = GeneralMath.ConvertDecimalToFraction(q.CurrentFloatValue, 1 / 64, GeneralMath.RoundDirection.Nearest) & """"
                                    AddNewAssembyInstruction(UnitBOM, q.DisplayName & " (Fractional Inches)", strFraction)
                                End If

                            End If

                        ElseIf qGrp.BackendName = "Internal Use" Then
                            ' "Internal Use" answers are added even when hidden. A text value is
                            ' added only when it is non-empty, and numeric values always get the
                            ' fractional copy.
                            If Not q.CurrentAnswer Is Nothing Then
                                AddNewAssembyInstruction(UnitBOM, q.DisplayName, q.CurrentAnswer.DisplayName)

                            ElseIf q.QuestionType = QuestionTypes.Text Then
                                Dim strInstructionName As String = q.DisplayName
                                If q.CurrentStringValue <> "" Then AddNewAssembyInstruction(UnitBOM, q.DisplayName, q.CurrentStringValue)

                            ElseIf q.QuestionType = QuestionTypes.Numeric Then
                                AddNewAssembyInstruction(UnitBOM, q.DisplayName, q.CurrentFloatValue)

                                If IsNumeric(q.CurrentFloatValue) Then
                                    Dim strFraction As String = GeneralMath.ConvertDecimalToFraction(q.CurrentFloatValue, 1 / 64, GeneralMath.RoundDirection.Nearest) & """"
                                    AddNewAssembyInstruction(UnitBOM, q.DisplayName & " (Fractional Inches)", strFraction)
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '
            AddNewAssembyInstruction(UnitBOM, "Product", strROD)
            AddNewAssembyInstruction(UnitBOM, "Work Center", "Loose Component Parts")
            AddNewAssembyInstruction(UnitBOM, "Series", Common.Windows(0).SeriesName.ToString)
            AddNewAssembyInstruction(UnitBOM, "Product Sequence", "Shipping")
            '
            Dim strProfile As String = GetInstructionValues(UnitBOM.Instructions("Component Profile"))
            Dim strProfileEntry As String = GetInstructionValues(UnitBOM.Instructions("Component Profile Entry"))
            Dim strProfileDescription As String = GetInstructionValues(UnitBOM.Instructions("Component Profile Description"))
            Dim strMilenix_PN As String = GetInstructionValues(UnitBOM.Instructions("Part Number"))
            Dim strQuestionColorBackend As String = GetInstructionValues(UnitBOM.Instructions("Vinyl Extrusion Color"))
            Dim strCutLength As String = GetInstructionValues(UnitBOM.Instructions("Cut Length"))
            Dim strCutLengthInches As String = GetInstructionValues(UnitBOM.Instructions("Cut Length (in Inches)"))

            Dim strLength As String = GetInstructionValues(UnitBOM.Instructions("Length"))
            ' The cut length falls back from "Cut Length" to "Length", and then to "Cut Length (in
            ' Inches)" when it is still empty or reads "Specify". For example, an empty cut length
            ' with Length "Specify" ends up using the inches answer.
            If strCutLength = "" Then strCutLength = strLength
            If strCutLength = "" Or strCutLength = "Specify" Then strCutLength = strCutLengthInches

            ' A non-numeric length, such as a mixed fraction, is converted to a number by Frac2Num
            ' before it is written into part instructions.
            If Not IsNumeric(strCutLength) Then strCutLength = CommonConstants.Frac2Num(strCutLength)

            ' Colour and finish come from the aluminum question group. Vinyl orders replace both
            ' with the vinyl group's values.
            Dim strFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Extrusion Component Parts", "Finish Type", True, "")
            Dim strColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Extrusion Component Parts", "Color", True, "")
            If bIsVinylExtrusion Then
                strColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Vinyl Extrusion Component Parts", "Color", True, "")
                strFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Vinyl Extrusion Component Parts", "Finish Type", True, "")
            End If

            ' An empty colour falls back to the finish value, so the colour instruction and
            ' description are never blank when a finish exists.
            If strColor = "" Then strColor = strFinish

            '
            ' Set the PartType
            '
            Dim PartType As String = ""
            ' A full profile string gives both the code and the part type. For "B1010 - Sill", the
            ' first five characters give "B1010". Removing "B1010 " leaves "- Sill", and removing
            ' "- " leaves the type "Sill". For "B822 - Casing", the five characters "B822 " lose
            ' the trailing space and become "B822", with the type "Casing".
            If strProfile.Length > 0 Then
                strPartDescription = strProfile.Substring(0, 5)
                If strPartDescription.EndsWith(" ") Then
                    strPartDescription = strPartDescription.Remove(strPartDescription.Length - 1, 1)
                End If
                PartType = strProfile.Replace(strPartDescription & " ", "")
                PartType = PartType.Replace("- ", "")

            ElseIf strProfileEntry.Length > 0 Then
                strPartDescription = strProfileEntry
                PartType = strProfileDescription
            End If

            ' The quantity defaults to "1" unless a non-empty "Quantity" instruction exists. It is
            ' later passed through CSng, so it must hold a numeric string.
            Dim strQuantity As String = "1"
            If Not UnitBOM.Instructions("Quantity") Is Nothing Then
                If UnitBOM.Instructions("Quantity").Value.Length > 0 Then
                    strQuantity = UnitBOM.Instructions("Quantity").Value
                End If
            End If

            ' The product node is named after the product class and holds the main part and any
            ' end-cap parts. Route codes, price propagation and PDL checks all work on this node.
            Dim AsmBOMNode As MultilevelBom = New MultilevelBom(strROD, 1)
            UnitBOM.Add(AsmBOMNode)

            Dim MainPart As MultilevelBomPart

            Dim strRadius As String = GetInstructionValues(UnitBOM.Instructions("Radius"))
            If strRadius = "Yes" Then
                AddNewAssembyInstruction(AsmBOMNode, "Radius", strRadius)
            End If

            ' Additional instruction SM-2486
            Dim stringBarTapeColor As String = CSSharedFunctions.CustomString("ReturnPDLBarTapeColor", Nothing, Common.Windows(0))
            ' The bar tape colour instruction is added only when the custom string function
            ' returns a non-empty value for the first window.
            If stringBarTapeColor <> "" Then
                AddNewAssembyInstruction(AsmBOMNode, "Bar Tape Color", stringBarTapeColor)
            End If

            AddNewAssembyInstruction(AsmBOMNode, "Extruded Profile", strPartDescription)
            ' The main part is created with the profile code as its ID and the parsed quantity.
            ' The aluminum branch replaces it with a lookup result, or with the second part, in
            ' some cases.
            MainPart = New MultilevelBomPart(strPartDescription, CSng(strQuantity))


            Dim bSpecialTrackPoint As Boolean = False
            ' Profiles B8335 and B8336 skip main-part construction and the aluminum
            ' post-processing entirely. They are handled only through the end-cap block further
            ' down.
            If strPartDescription = "B8335" Or strPartDescription = "B8336" Then
                bSpecialTrackPoint = True
            End If

            Dim strTopBackend As String = GetInstructionValues(UnitBOM.Instructions("Top Miter"))
            Dim strWhichSide As String = GetInstructionValues(UnitBOM.Instructions("Which Piece"))

            ' Both cut angles start at "90". They stay there on the lookup path, which never
            ' evaluates the miter rules.
            Dim CutAngle1 As String = "90"
            Dim CutAngle2 As String = "90"

            If bSpecialTrackPoint = False Then

                ' The part is built by hand when the order is not vinyl or when no part number was
                ' answered. Vinyl orders with a part number go through CreatePartByLookup instead.
                If bIsVinylExtrusion = False Or strMilenix_PN = "" Then

                    MainPart.Description = strPartDescription & "-" & PartType & " " & strColor & " " & strFinish

                    ' A custom colour is extended with its custom name, and the custom colour-code
                    ' answer becomes a part instruction. This happens after the description is
                    ' set, so the description keeps the plain "Custom".
                    If strColor = "Custom" Then
                        Dim strCustomColor As String = GetInstructionValues(UnitBOM.Instructions("Custom Color"))
                        strColor = strColor & " " & strCustomColor

                        AddNewPartInstruction(MainPart, "Milenix Color Code", GetInstructionValues(UnitBOM.Instructions("Custom Milenix Color Code")))
                    End If


                    ' For profiles whose text contains B0105 or B0106, the cut length string is
                    ' multiplied by 12 through late-bound conversion before it is recorded.
                    If strProfile.Contains("B0105") Or strProfile.Contains("B0106") Then
                        strCutLength = strCutLength * 12
                    End If


                    AddNewPartInstruction(MainPart, "Part Type", PartType)
                    AddNewPartInstruction(MainPart, "Profile", strPartDescription)
                    AddNewPartInstruction(MainPart, "Cut Length", strCutLength)
                    AddNewPartInstruction(MainPart, "Cut Length (Rounded)", strCutLength)
                    AddNewPartInstruction(MainPart, "Part Class", strROD)
                    AddNewPartInstruction(MainPart, "Finish Type", strFinish)
                    AddNewPartInstruction(MainPart, "Color", strColor)
                    AddNewPartInstruction(MainPart, "Quantity", strQuantity)
                    If strRadius = "Yes" Then
                        AddNewPartInstruction(MainPart, "Radius", strRadius)
                    End If
                    ' These three bottom-miter answers drive both the single-side 90 degree
                    ' exception below and the bevel calculation.
                    Dim strFrameMiterBottom As String = GetInstructionValues(UnitBOM.Instructions("Type of Unit (Bottom Angle)"))
                    Dim strNosingMiterBottom As String = GetInstructionValues(UnitBOM.Instructions("Miter Bottom for Nosing"))
                    Dim strSillMiterBottom As String = GetInstructionValues(UnitBOM.Instructions("Miter Bottom for Sill"))

                    ' The top-miter answer sets both cut angles. An explicit "No Miter", "90
                    ' Degree Miter w/ Fab" or an empty answer gives 90/90, and any other
                    ' unrecognised answer falls to 45/45.
                    Select Case strTopBackend
                        Case "45 Degree Miter"
                            CutAngle1 = "45"
                            CutAngle2 = "45"

                            ' A 45 degree miter keeps a square cut on one end for a left or right
                            ' piece when there is no frame bottom (or it is a door) and no sill
                            ' bottom. For example, with "Left Jamb", an empty frame bottom and an
                            ' empty sill bottom, angle 1 becomes 90 and angle 2 stays 45.
                            If (strWhichSide.Contains("Left") = True Or strWhichSide.Contains("Right") = True) And _
                            (strFrameMiterBottom.Length = 0 Or strFrameMiterBottom.Contains("Door") = True) And _
                            strSillMiterBottom.Length = 0 Then
                                If strWhichSide.Contains("Left") = True Then
                                    CutAngle1 = 90
                                ElseIf strWhichSide.Contains("Right") = True Then
                                    CutAngle2 = 90
                                End If


                            End If

                        Case "No Miter", "90 Degree Miter w/ Fab"
                            CutAngle1 = "90"
                            CutAngle2 = "90"

                        Case ""
                            CutAngle1 = "90"
                            CutAngle2 = "90"

                        Case Else
                            CutAngle1 = "45"
                            CutAngle2 = "45"
                    End Select

                    '
                    If strNosingMiterBottom.Length > 0 _
                    Or strSillMiterBottom.Length > 0 Then
                        Dim BevelAngle_Base As Single = 0
                        Dim BevelAngle1 As Single = 0
                        Dim BevelAngle2 As Single = 0

                        If strNosingMiterBottom.Length > 0 Then
                            Select Case strNosingMiterBottom
                                ' The listed nosings leave the base bevel at 0, and any other
                                ' nosing gives 5. Wood sills, profiles BU825/BU940/BU941, or an
                                ' aluminum sill under a "Manor Outswing Door" also give 5.
                                Case "3 1/2"" Sill Nosing (BU893/BU894)", "2"" Offset Frame Adapter (BU375)", "No Sill Nosing", "Custom Sill Nosing"
                                Case Else
                                    BevelAngle_Base = 5
                            End Select

                        ElseIf strSillMiterBottom.Length > 0 Then
                            Select Case strSillMiterBottom
                                Case "Mahogany", "Oak", "Adjustable Wood Cap"
                                    BevelAngle_Base = 5
                                Case Else
                                    Select Case strPartDescription
                                        Case "BU825", "BU940", "BU941"
                                            BevelAngle_Base = 5
                                        Case Else
                                            If strFrameMiterBottom = "Manor Outswing Door" And strSillMiterBottom.StartsWith("Aluminum") Then
                                                BevelAngle_Base = 5
                                            End If


                                    End Select
                            End Select
                        End If

                        ' The bevel goes on one end only. "Left Side (OSV)" puts it on bevel 1 and
                        ' squares cut angle 1, and "Right Side (OSV)" does the same for the second
                        ' end. For example, a non-listed nosing with "Left Side (OSV)" gives bevel
                        ' 5/0 and cut angles 90 plus the top-miter value.
                        If strWhichSide = "Left Side (OSV)" Then
                            BevelAngle1 = BevelAngle_Base
                            CutAngle1 = 90
                        ElseIf strWhichSide = "Right Side (OSV)" Then
                            BevelAngle2 = BevelAngle_Base
                            CutAngle2 = 90
                        End If

                        ' Bevel and edge instructions are appended only when a non-zero bevel
                        ' resulted. A base bevel on any other side value adds nothing, though its
                        ' cut angles still apply.
                        If BevelAngle1 > 0 Or BevelAngle2 > 0 Then
                            MainPart.Instructions.AddRange(AddBevelAndEdgeAngleInstructions(BevelAngle1, BevelAngle2))
                        End If
                    End If

                    ' The cut angles are written after all miter and bevel adjustments, then the
                    ' finished part is attached to the product node.
                    AddNewPartInstruction(MainPart, "Cut Angle 1", CutAngle1)
                    AddNewPartInstruction(MainPart, "Cut Angle 2", CutAngle2)

                    AsmBOMNode.Parts.Add(MainPart)

                Else

                    Dim dBevel1 As Single = 0
                    Dim dBevel2 As Single = 0

                    ' The lookup path builds its instruction list in advance and hands it to
                    ' CreatePartByLookup. The cut angles in this list are still the initial "90"
                    ' values.
                    Dim strInstructionListPart As New MultilevelBomInstructionList
                    '
                    Dim strProdSeqCode As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", CType(w.ParentCommon, VSACommon), w)

                    '
                    Dim strLookupPartDescription As String = CSSharedFunctions.BOM_CreatePartDescription(PartType, "", strQuestionColorBackend, "", False)

                    strInstructionListPart.Add(New MultilevelBomInstruction("Part Type", PartType))
                    strInstructionListPart.Add(New MultilevelBomInstruction("Cut Length", strCutLength))
                    strInstructionListPart.Add(New MultilevelBomInstruction("Cut Length (Rounded)", strCutLength))
                    strInstructionListPart.Add(New MultilevelBomInstruction("Cut Angle 1", CutAngle1))
                    strInstructionListPart.Add(New MultilevelBomInstruction("Cut Angle 2", CutAngle2))
                    strInstructionListPart.Add(New MultilevelBomInstruction("Finish Type", strFinish))
                    strInstructionListPart.Add(New MultilevelBomInstruction("Quantity", strQuantity))
                    '

                    Select Case strPartDescription
                        ' The listed vinyl profiles get a 14 degree bevel on the end matching the
                        ' piece side, and 0/0 when the side is neither left nor right. Other
                        ' profiles get no bevel instructions.
                        Case "B5057", "B5074", "B5171", "B5192", "B5235", "B5308"
                            If strWhichSide.Contains("Left") Then
                                dBevel1 = 14
                                dBevel2 = 0
                            ElseIf strWhichSide.Contains("Right") Then
                                dBevel1 = 0
                                dBevel2 = 14
                            Else
                                dBevel1 = 0
                                dBevel2 = 0
                            End If

                            strInstructionListPart.Add(New MultilevelBomInstruction("Bevel 1", dBevel1))
                            strInstructionListPart.Add(New MultilevelBomInstruction("Bevel 2", dBevel2))

                    End Select
                    '

                    CreatePartByLookup(AsmBOMNode, strROD, strPartDescription, strMilenix_PN, strLookupPartDescription, _
                                            CSng(strQuantity), strQuestionColorBackend, PartType, strProdSeqCode, strInstructionListPart, Nothing)

                    ' After the lookup, the first part on the product node is taken as the main
                    ' part, and its description becomes the profile code followed by the lookup
                    ' description.
                    If Not AsmBOMNode.Parts(0) Is Nothing Then
                        MainPart = AsmBOMNode.Parts(0)
                        MainPart.Description = strPartDescription & " - " & strLookupPartDescription
                    End If

                End If
            End If

            ' Aluminum post-processing runs only for the aluminum class and is skipped for the
            ' special B8335/B8336 profiles, whose main part was never built.
            If strROD = "Aluminum Extrusion" Then
                If bSpecialTrackPoint = False Then
                    ' The colour and finish helpers may add parts to the node. When exactly two
                    ' parts exist and the first has colour "Mill", the second part becomes the
                    ' main part for scheduling and pricing. Otherwise the first part is used.
                    AddExtrudedAluminumPartInstructions_ColorFinishType(w, AsmBOMNode, MainPart, New MultilevelBomPartList)
                    ChangeColorNameToMatchMilenixColorCodesSPTable(w, AsmBOMNode)

                    Dim bRoutingForMill As Boolean = False
                    If AsmBOMNode.Parts.Count = 2 Then
                        If (Not AsmBOMNode.Parts(0) Is Nothing) AndAlso (GetInstructionValues(AsmBOMNode.Parts(0).Instructions("Color")) = "Mill") Then
                            If Not AsmBOMNode.Parts(1) Is Nothing Then
                                MainPart = AsmBOMNode.Parts(1)
                                bRoutingForMill = True
                            End If
                        ElseIf (Not AsmBOMNode.Parts(0) Is Nothing) Then
                            MainPart = AsmBOMNode.Parts(0)
                        End If
                    End If

                    'leaving this for now just to add the router to all our stuff
                    AddExtrudedAssemblyToSchedules_ByDefaultCuttingMachine(w, AsmBOMNode, MainPart)
                    '
                    '
                    'Add Route codes to dealer assembly
                    If strRadius = "Yes" Then
                        CSSharedFunctions.BOM_AddRouteCodes(AsmBOMNode.Routing, "Bradedor Radius And Direct Set Sub Assembly", 127, 0, 0)

                        AddNewAssembyInstruction(AsmBOMNode, "Leadtime Bradedor Radius And Direct Set Sub Assembly", 3)
                    End If

                    '
                    'Add Price to part
                    MainPart.Value = CalculatePartValue_StandAloneAluminumExtrusion(MainPart)
                    If GetInstructionValues(MainPart.Instructions("Cut Length")).EndsWith("Roll") _
                    Or GetInstructionValues(UnitBOM.Instructions("Component Profile")).ToUpper.Contains("COIL STOCK") Then
                        MainPart.Value = CSng(strQuantity)
                    End If
                    ' The main part's value is copied to every part in the product node's child
                    ' assemblies, so nested parts carry the same price.
                    For Each MainAssembly As MultilevelBom In AsmBOMNode
                        For Each MainAssemblyPart As MultilevelBomPart In MainAssembly.Parts
                            MainAssemblyPart.Value = MainPart.Value
                        Next
                    Next

                    ' Special-order and lead-time offset instructions are added only after pricing
                    ' and scheduling, because they read the node's routing.
                    AddSpecialOrderAssemblyInstructions(AsmBOMNode)
                    AddLeadTimeOffsetInstructionsToAssemblies2(Common, AsmBOMNode, AsmBOMNode.Routing)

                    '
                    If CSSharedFunctions.BOM_CheckRouteCodeExist(AsmBOMNode, "Bradedor PDL") Then
                        AddNewPartInstruction(MainPart, "Cope Angle 1", CutAngle1)
                        AddNewPartInstruction(MainPart, "Cope Angle 2", CutAngle2)
                        AddNewPartInstruction(MainPart, "Bar Location", "Exterior")
                        AddNewPartInstruction(MainPart, "Part Orientation", "Exterior")
                        AddNewAssembyInstruction(AsmBOMNode, "DW_Color_Exterior", strColor)
                        AddNewAssembyInstruction(AsmBOMNode, "DW_Material_Exterior", "Aluminum")

                        AddNewAssembyInstruction(UnitBOM, "Drawing# (Applied to Each Selected Unit)", "N/A")
                        AddNewAssembyInstruction(UnitBOM, "Glass Drawing# (Applied to Each Selected Unit)", "N/A")
                        AddNewAssembyInstruction(UnitBOM, "Unit Drawing# (Applied to Each Selected Unit)", "N/A")
                        AddNewAssembyInstruction(UnitBOM, "Unit Location ID", "N/A")
                        AddNewAssembyInstruction(UnitBOM, "Unit Drawing# (Applied to Each Selected Unit)", "N/A")

                        AddNewAssembyInstruction(AsmBOMNode, "PDL Bar Count Exterior", strQuantity)

                    End If
                End If

                ' End caps are added when the length answer is "Specify" or the profile is one of
                ' the special track-point profiles.
                If strLength = "Specify" Or bSpecialTrackPoint = True Then
                    '
                    'End Cap
                    Dim strEndCapSN As String = ""
                    Dim strEndCapInstructionName As String = "End Cap Sill Nosing"
                    ' The profile code picks the end-cap source and the instruction name.
                    ' B822/BU921 get a casing end cap only for a head piece with no radius and no
                    ' miter. Unlisted profiles leave the source empty and skip end caps.
                    Select Case strPartDescription
                        Case "B8335", "B8336"
                            strEndCapSN = "3 1/2"" Flat Casing (B822/BU921)"
                            strEndCapInstructionName = "End Cap Casing"
                        Case "B822", "BU921"
                            If strWhichSide = "Head/Top" And strRadius = "No" And strTopBackend = "No Miter" Then
                                strEndCapSN = "3 1/2"" Flat Casing (B822/BU921)"
                                strEndCapInstructionName = "End Cap Casing"
                            End If
                        Case "B8330"
                            strEndCapSN = "Stucco Nosing (B8330)"
                        Case "B8309"
                            strEndCapSN = "1 5/8"" Sill Nosing (B8309)"
                        Case "B8310"
                            strEndCapSN = "2 1/8"" Sill Nosing (B8310)"
                        Case "B8321"
                            strEndCapSN = "Historic 2"" x 2"" Sill Nosing (B8321)"
                        Case "BU893", "BU894"
                            strEndCapSN = "3 1/2"" Sill Nosing (BU893/BU894)"
                    End Select

                    If strEndCapSN <> "" Then
                        Dim strEndCapColor As String = strColor
                        Dim strEndCapType As String = ""
                        Dim strUsedForHorns As String = GetInstructionValues(UnitBOM.Instructions("Used for Extended Horns?"))
                        ' The end-cap type is "Horns" only when the extended-horns answer is
                        ' "Yes", and otherwise it stays empty.
                        If strUsedForHorns = "Yes" Then strEndCapType = "Horns"

                        Dim strEndCapDescription As String = ""
                        Dim strEndCapWSDescription As String = ""
                        Dim strForcastingRptInstructionValue As String = ""
                        Dim strEndCap1PartNumber As String = ""
                        Dim strEndCapWSPartNumber As String = ""
                        Dim dEndCap1Qty As Single = 0
                        Dim params(9) As Object

                        params(0) = strEndCapSN
                        params(1) = strEndCapType
                        params(2) = strEndCapColor
                        params(3) = strEndCapDescription
                        params(4) = strEndCapWSDescription
                        params(5) = strForcastingRptInstructionValue
                        params(6) = strEndCap1PartNumber
                        params(7) = strEndCapWSPartNumber
                        params(8) = dEndCap1Qty
                        params(9) = Common.Windows(0)

                        ' The end-cap lookup is called through the library by function name with a
                        ' ten-slot array. Descriptions, part numbers and quantity are read back
                        ' from slots 3 to 8 afterwards, so the callee is expected to fill them.
                        LibraryObject.RunPKLibraryClassFunction(1028, "BillOfMaterials_Wrapping", "WoodAddExteriorCasingParts_GetEndCapInfo", params)
                        strEndCapDescription = CStr(params(3))
                        strEndCapWSDescription = CStr(params(4))
                        strForcastingRptInstructionValue = CStr(params(5))
                        strEndCap1PartNumber = CStr(params(6))
                        strEndCapWSPartNumber = CStr(params(7))
                        dEndCap1Qty = CSng(params(8))

                        'Add Assembly Instruction List Object
                        Dim strInstructionListPart As New MultilevelBomInstructionList
                        '
                        Dim dEndCapQty As Single = 1
                        ' The end-cap quantity is the line quantity, for example 3 for a quantity
                        ' of "3". A non-numeric quantity leaves it at 1.
                        If IsNumeric(strQuantity) Then dEndCapQty *= CSng(strQuantity)
                        ' A left cap is created when a left part number exists, for ordinary
                        ' profiles or for B8336. A right cap is created when a right part number
                        ' exists, for ordinary profiles or for B8335. Each special profile
                        ' therefore gets only one cap.
                        If strEndCap1PartNumber <> "" And (bSpecialTrackPoint = False Or (bSpecialTrackPoint = True And strPartDescription = "B8336")) Then


                            strInstructionListPart.Add(New MultilevelBomInstruction("Quantity", dEndCapQty))
                            strInstructionListPart.Add(New MultilevelBomInstruction("1142W - End Cap Forecast Report", strForcastingRptInstructionValue))

                            Dim strPartDescriptionEndCap As String = "Left End Cap - " & strEndCapDescription
                            CreatePartByLookup(AsmBOMNode, "Hardware", "", strEndCap1PartNumber, strPartDescriptionEndCap, dEndCapQty, strEndCapColor, strEndCapInstructionName, "", strInstructionListPart, Nothing)

                        End If
                        ' The right cap reuses the same instruction list object that the left cap
                        ' may already have filled.
                        If strEndCapWSPartNumber <> "" And (bSpecialTrackPoint = False Or (bSpecialTrackPoint = True And strPartDescription = "B8335")) Then

                            strInstructionListPart.Add(New MultilevelBomInstruction("Quantity", dEndCapQty))
                            strInstructionListPart.Add(New MultilevelBomInstruction("1142W - End Cap Forecast Report", strForcastingRptInstructionValue))

                            Dim strPartDescriptionEndCap As String = "Right End Cap - " & strEndCapDescription
                            ' For B8335, Mid from position 7 drops the "Right " prefix. "Right End
                            ' Cap - X" becomes "End Cap - X", because that profile gets only this
                            ' one cap.
                            If bSpecialTrackPoint = True And strPartDescription = "B8335" Then strPartDescriptionEndCap = Mid(strPartDescriptionEndCap, 7)
                            CreatePartByLookup(AsmBOMNode, "Hardware", "", strEndCapWSPartNumber, strPartDescriptionEndCap, dEndCapQty, strEndCapColor, strEndCapInstructionName, "", strInstructionListPart, Nothing)
                        End If
                    End If

                End If
            ElseIf bIsVinylExtrusion Then

                AddNewPartInstruction(MainPart, "Color", GetInstructionValues(UnitBOM.Instructions("Color")))
                If strPartDescription.Contains("MW") Then
                    Dim strVinylColor As String = GetInstructionValues(UnitBOM.Instructions("Vinyl Extrusion Color"))

                    ' Two-tone vinyl colours are rewritten into pipe-separated form, so
                    ' "Sahara-Bronze" becomes "Bronze | Sahara". The listed MW profiles repeat the
                    ' outer colour, giving "Bronze | Sahara | Bronze".
                    If strVinylColor = "Sahara-Bronze" Then
                        strVinylColor = "Bronze | Sahara"
                    ElseIf strVinylColor = "Sahara-Midnight" Then
                        strVinylColor = "Midnight | Sahara"
                    End If

                    Select Case strPartDescription
                        Case "MW006", "MW008", "MW009", "MW017", "MW014", "MW042", "MW011", "MW018", "MW040", "MW044"
                            If strVinylColor = "Bronze | Sahara" Then
                                strVinylColor = "Bronze | Sahara | Bronze"
                            ElseIf strVinylColor = "Midnight | Sahara" Then
                                strVinylColor = "Midnight | Sahara | Midnight"
                            End If
                    End Select

                    AddNewPartInstruction(MainPart, "Color", strVinylColor)
                End If

                Dim pl As New MultilevelBomPartList
                pl.Add(MainPart)
                ' The main part is wrapped in a list for the painted-extrusion lookup. The lineal
                ' purchased-part lookup runs only when the part ID still equals the profile code
                ' afterwards.
                LookupTrackpointValue_PaintedExtrusionID(w.ParentCommon, w, pl, AsmBOMNode)
                If MainPart.ID = strPartDescription Then
                    LookupTrackpointValue_LinealPurchasedPartID(Common, pl)
                End If
            End If


            ' Workstation-level lead times are handled here. For each routing station the library
            ' adds its lead-time instructions, then "Part Lead Time (Days)" overwrites the
            ' matching "Leadtime <station name>" value when both instructions exist.
            If UnitBOM.Count <> 0 Then
                '
                'Add Line/Prod Seq instructions based on routing
                '***************************************************************************************
                Dim SubBOM As MultilevelBom = UnitBOM(0)
                Dim parms(3) As Object
                parms(0) = Common
                parms(1) = Common.Windows(0)
                parms(2) = UnitBOM

                For Each ws As Workstation In UnitBOM.Routing
                    parms(3) = ws.Description
                    LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddLeadTimeRoutingInstructionsToAssemblies", parms)

                    If Not UnitBOM.Instructions("Part Lead Time (Days)") Is Nothing Then
                        If Not UnitBOM.Instructions("Leadtime " & ws.Name) Is Nothing Then
                            UnitBOM.Instructions("Leadtime " & ws.Name).Value = UnitBOM.Instructions("Part Lead Time (Days)").Value
                        End If
                    End If
                Next

                Dim bIsBradedorPDL As Boolean = False

                ' Any child BOM carrying the PDL route code switches the aluminum path to the PDL
                ' releasing view instead of the packaging schedule.
                For Each SubBOM In UnitBOM
                    If CSSharedFunctions.BOM_CheckRouteCodeExist(SubBOM, "Bradedor PDL") Then bIsBradedorPDL = True
                Next

                Dim bVinyl As Boolean = False
                ' This flag depends on the "MW" prefix of the profile code, not on the windowset.
                ' It selects the shipping and quality-assurance instructions and the vinyl
                ' packaging routing.
                If (strPartDescription.StartsWith("MW")) Then bVinyl = True

                If bVinyl = False Then
                    '
                    AddNewAssembyInstruction(AsmBOM, "1016W - Shipping Label", "Loose Components Parts")

                    If bIsBradedorPDL = False Then
                        AddComponentPartPackagingScheduleAndRoutings(Common, Common)
                    Else
                        ' The releasing view is set on the unit and the top assembly. The unit's
                        ' instruction is then copied to every sub-assembly.
                        AddNewAssembyInstruction(UnitBOM, "Releasing View", "2037W - Bradedor Loose PDL")
                        AddNewAssembyInstruction(AsmBOM, "Releasing View", "2037W - Bradedor Loose PDL")
                        AddAssembyInstructionToAllSubassemblies(UnitBOM, UnitBOM.Instructions("Releasing View"))
                    End If

                    Dim params2(0) As Object
                    params2(0) = Common
                    LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddBradedorWarehouseScheduleAndReportInstruction", params2)

                    ' When holes are requested, the listed profiles map to a fixed machine
                    ' instruction on the main part. Other profiles add nothing.
                    Dim strFabForHoles As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Extrusion Component Parts", "Fab for Holes", True, "")

                    If strFabForHoles = "Yes" Then
                        Dim machine_Code_for_holes As String = ""

                        Select Case strPartDescription
                            Case "B1010"
                                machine_Code_for_holes = "Need Holes drilled in H072 Sill Shop Machine ID# 1566"
                            Case "B1089"
                                machine_Code_for_holes = "Need Holes drilled in H072 Sill Shop Machine ID# 1702"
                            Case "B1111"
                                machine_Code_for_holes = "Need Holes drilled in H072 Sill Shop Machine ID# 1702"
                            Case "B1090"
                                machine_Code_for_holes = "Need Holes drilled in H072 Sill Shop Machine ID# 1703"
                            Case "B1014"
                                machine_Code_for_holes = "Need Holes drilled in H072 Sill Shop Machine ID# 1567"
                            Case "B1016"
                                machine_Code_for_holes = "Need Holes drilled in H072 Sill Shop Machine ID# 1567"
                            Case "B1018"
                                machine_Code_for_holes = "Need Holes drilled in H072 Sill Shop Machine ID# 1568"
                            Case "BU679"
                                machine_Code_for_holes = "Need Holes drilled in H072 Sill Shop Machine ID# 0617"
                        End Select

                        If machine_Code_for_holes <> "" Then
                            AddNewPartInstruction(MainPart, "Fab For Holes Machine", machine_Code_for_holes)
                        End If
                    End If
                Else
                    ' Temporary until table changed to new report name
                    AddNewAssembyInstruction(AsmBOM, "1025M - Shipping Schedule", "Other Milenix Part")

                    'Set the quality assurance schedule for all vinyl extrusions
                    AddNewAssembyInstruction(AsmBOM, "1070M - Quality Assurance Schedule", "Other Milenix Part")

                    AddNewAssembyInstruction(AsmBOM, "1016M - Shipping Label", "Loose Components Parts")

                    'Add Manawa routing for vinyl
                    CSSharedFunctions.BOM_AddRouteCodes(AsmBOMNode.Routing, "Manawa Loose 2", 182, 0, 0)
                    AddComponentPartPackagingScheduleAndRoutings_Vinyl(Common)
                End If

                ' When the main part carries the template-not-found instruction, every part on the
                ' product node is tagged with the special-order instruction, using the profile
                ' code as its value.
                If (Not MainPart.Instructions("Template Not Found in Extrusion Templates") Is Nothing) Then
                    For Each subbomPart As MultilevelBomPart In AsmBOMNode.Parts
                        AddNewPartInstruction(subbomPart, "2029W - All Other Special Order Parts", strPartDescription)
                    Next
                End If

            End If
        End If
        '
        '
        If bIsVinylExtrusion Then
            Dim params3(0) As Object
            params3(0) = Common
            LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddBradedorPaintShopRoutingsAndInstructions", params3)
        End If
        '
        Dim params4(0) As Object
        params4(0) = Common
        LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddRoutingsAndInstructions_AfterSubAssembliesCreated", params4)
        '
        AddNewAssembyInstruction(AsmBOM, "Work Order Type", strROD)
        ' The work-order type is added before the descriptions are generated, and both come before
        ' sorting.
        WorkOrderDescriptions(Common, Common)

        ' Sorting comes last, so that every instruction added above is ordered. It covers the top
        ' assembly, the unit BOM, each child assembly and each part's instruction list.
        If Common.MultiLevelBOM.Count > 0 Then
            SortAssemblyInstructions(Common, Common.MultiLevelBOM(0))
        End If

        If Common.Windows(0).MultiLevelBOM.Count > 0 Then
            SortAssemblyInstructions(Common, Common.Windows(0).MultiLevelBOM(0))

            For Each SubAsmBOM As MultilevelBom In Common.Windows(0).MultiLevelBOM(0)
                SortAssemblyInstructions(Common, SubAsmBOM)

                For Each part As MultilevelBomPart In SubAsmBOM.Parts
                    part.Instructions.Sort()
                Next

            Next
        End If

    End Sub

#End Region

End Class
