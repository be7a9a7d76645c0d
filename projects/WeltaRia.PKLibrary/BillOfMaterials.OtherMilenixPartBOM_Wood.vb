' Builds the loose component-parts bill of materials for an order whose first window holds a
' "Unit" assembly. It hangs a "Loose Component Parts" assembly under the unit and a "Common
' Instructions" assembly on the top-level BOM. It records question answers as unit instructions
' and copies them onto the component assembly. Which parts it creates depends on the "Replacement
' Parts" group: one part built from the recorded part number, vendor, length and handle-set
' answers plus up to ten complementary items, or one part per numbered replacement part. It then
' adds vendor purchasing data, glass removal, direct-ship overrides, location-based routings, work
' order type, container type and special-ship notes, and ends by calling shared filtering and
' description routines. Most later steps look instructions up by name, so they depend on the
' question loop running first.
Option Strict Off
Imports TormeVex

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' Apart from the special-ship loop and the final filter loop, which visit every window, all
    ''' questions, parts and routings here come from window 0 only. Many helpers are called with
    ''' both the component assembly and the shared Common object, so the order of the steps below
    ''' decides which instructions and parts each helper can see.
    ''' </summary>
    Private Sub OtherMilenixPartBOM_Wood(ByVal Common As VSACommon)
        'For 698-FC130  for Complementary and Replacement Parts

        ' *******************************************************************************
        ' *******************************************************************************
        ' *******************************************************************************
        'This script is used by both the Component Parts Script as well as other scripts (IE: Pour PVC etc).  At the end of the script th eComponent parts Assembly is filtered out of the Multilevel BOM.
        ' *******************************************************************************
        ' *******************************************************************************
        ' *******************************************************************************
        ' *******************************************************************************
        ' *******************************************************************************

        If (Common.Windows(0) Is Nothing = False) Then
            ' Nothing is built unless window 0 exists, its BOM has at least one assembly, and that
            ' first assembly is named "Unit". With any other first assembly the whole method
            ' returns without changes, so callers need the unit assembly in first position before
            ' calling.
            If (Common.Windows(0).MultiLevelBOM.Count > 0) Then
                If Common.Windows(0).MultiLevelBOM(0).Name = "Unit" Then
                    ' The With block below is used only by the .Add that makes the new component
                    ' assembly a child of the unit. The glass loop and the filter calls near the
                    ' end reach that assembly through the unit's children.
                    Dim UnitAssembly As MultilevelBom = Common.Windows(0).MultiLevelBOM(0)
                    With UnitAssembly

                        ' Create an assembly to hold all of the parts and instructions
                        Dim SpecialOrderHardware As New MultilevelBom("Loose Component Parts")
                        SpecialOrderHardware.Description = "Component Parts"
                        ' The component assembly is attached to the unit before any parts exist.
                        ' Parts and instructions added to it later end up inside the unit's tree
                        ' without a second add.
                        .Add(SpecialOrderHardware)

                        ' Create an assembly to hold all of the instructions and assemblies
                        Dim CommonInstructions As New MultilevelBom("Common Instructions")
                        ' The direct-ship step near the end searches Common.MultiLevelBOM for an
                        ' assembly whose Description equals this text, so changing it would stop
                        ' the branch overrides from being written.
                        CommonInstructions.Description = "Common Instructions"
                        ' These instructions go on the top-level common assembly, not on the unit.
                        ' They are therefore not among the unit instructions that are later copied
                        ' into the component assembly.
                        AddNewAssembyInstruction(CommonInstructions, "Assembly Description", "Common Instructions")
                        AddNewAssembyInstruction(CommonInstructions, "Production Line", "Loose Components Parts")
                        ' This number is set as 001. It was orignially the line number this part was on the order
                        AddNewAssembyInstruction(CommonInstructions, "Mac-Pac Order Base Line Number", "N/A")
                        ' The common assembly is filled with its four instructions here and is
                        ' added to Common.MultiLevelBOM right after the container label. The
                        ' location and work-order steps near the end add more instructions to it.
                        AddNewAssembyInstruction(CommonInstructions, "Loose", "Order Loose")
                        ' The container label takes the component assembly's own name as its
                        ' value, so renaming that assembly in its constructor also changes the
                        ' label text.
                        AddNewAssembyInstruction(SpecialOrderHardware, "1072K - Container Label", SpecialOrderHardware.Name)

                        ' Add the instructions assembly to the Multi Level BOM
                        Common.MultiLevelBOM.Add(CommonInstructions)

                        ' These fixed unit instructions are added before the question loop. They
                        ' are therefore also among the unit instructions copied into the component
                        ' assembly further down, along with every recorded answer.
                        AddNewAssembyInstruction(UnitAssembly, "Product", "Other Milenix Part")
                        AddNewAssembyInstruction(UnitAssembly, "Work Center", "Loose Component Parts")
                        'Series name used by Shipping Mnifest Generation Program
                        AddNewAssembyInstruction(UnitAssembly, "Series", Common.Windows(0).SeriesName.ToString)
                        AddNewAssembyInstruction(UnitAssembly, "Product Sequence", "Shipping")
                        ' Every question of every group is visited in group order, and each
                        ' recorded answer becomes a unit instruction named after the question's
                        ' display name. The rest of the method reads values such as "Quantity",
                        ' "Part Number" or "Vendor Number" back by those names, so renaming a
                        ' question's display name changes what those lookups find.
                        For Each qg As QuestionGroup In Common.Windows(0).QuestionGroups
                            For Each q As Question In qg.Questions
                                ' Outside the "Internal Use" group a question is recorded only
                                ' when visible. An answered question records its answer's display
                                ' name, and a visible text or numeric question without an answer
                                ' records its raw value. A hidden question records nothing, even
                                ' when answered, because every branch here requires Visible.
                                If qg.BackendName <> "Internal Use" Then
                                    If (Not (q.CurrentAnswer Is Nothing) And q.Visible) Then
                                        AddNewAssembyInstruction(UnitAssembly, q.DisplayName, q.CurrentAnswer.DisplayName)
                                        ' For field-service windows, questions outside the
                                        ' "Component Parts" group are matched by backend name
                                        ' against that group, so a question can carry a second
                                        ' value taken from the component-parts answers.
                                        If CC_IsFieldService(Common.Windows(0)) = True And qg.BackendName <> "Component Parts" Then
                                            Dim BE As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Component Parts", q.BackendName, , "")
                                            ' A second instruction with the same display name is
                                            ' added only when the looked-up value is non-empty and
                                            ' differs from the question's own backend name. An
                                            ' empty lookup, or one that just echoes the name, adds
                                            ' nothing.
                                            If BE <> "" And BE <> q.BackendName Then
                                                AddNewAssembyInstruction(UnitAssembly, q.DisplayName, BE)
                                            End If
                                        End If
                                    ElseIf q.Visible And q.QuestionType = QuestionTypes.Text Then
                                        ' Visible text questions are recorded even when their
                                        ' value is empty, unlike the "Internal Use" branch below,
                                        ' which skips empty text.
                                        AddNewAssembyInstruction(UnitAssembly, q.DisplayName, q.CurrentStringValue)
                                    ElseIf q.Visible And q.QuestionType = QuestionTypes.Numeric Then
                                        ' Numeric answers are recorded as the raw float first. A
                                        ' second "(Fractional Inches)" instruction is added only
                                        ' when the display name mentions neither "(Days)" nor
                                        ' "Quantity", so lead times and counts never get an inch
                                        ' conversion.
                                        AddNewAssembyInstruction(UnitAssembly, q.DisplayName, q.CurrentFloatValue)
                                        If IsNumeric(q.CurrentFloatValue) = True And q.DisplayName.Contains("(Days)") = False And q.DisplayName.Contains("Quantity") = False Then
                                            ' The value is snapped to a multiple of 0.015625,
                                            ' which is 1/64, rounding up, and an inch mark is
                                            ' appended (the four-quote literal is one double-quote
                                            ' character). For example, 2.51 is 160.64
                                            ' sixty-fourths and rounds up to 161/64.
                                            Dim Fraction As String = GeneralMath.ConvertDecimalToFraction(q.CurrentFloatValue, 0.015625, GeneralMath.RoundDirection.AlwaysUp) & """"
                                            AddNewAssembyInstruction(UnitAssembly, q.DisplayName & " (Fractional Inches)", Fraction)
                                        End If
                                    End If
                                ElseIf qg.BackendName = "Internal Use" Then
                                    ' "Internal Use" questions are recorded whether or not they
                                    ' are visible, so hidden internal answers still reach the unit
                                    ' and component assemblies.
                                    If (Not (q.CurrentAnswer Is Nothing)) Then
                                        AddNewAssembyInstruction(UnitAssembly, q.DisplayName, q.CurrentAnswer.DisplayName)
                                    ElseIf q.QuestionType = QuestionTypes.Text Then
                                        Dim QuestionName As String = q.DisplayName
                                        ' Internal text is added only when non-empty, so an empty
                                        ' internal text question leaves no instruction for later
                                        ' name lookups to find.
                                        If q.CurrentStringValue <> "" Then
                                            AddNewAssembyInstruction(UnitAssembly, q.DisplayName, q.CurrentStringValue)
                                        End If
                                    ElseIf q.QuestionType = QuestionTypes.Numeric Then
                                        ' Unlike the visible numeric branch, internal numeric
                                        ' questions get the fractional-inch instruction without
                                        ' the "(Days)" or "Quantity" exclusion.
                                        AddNewAssembyInstruction(UnitAssembly, q.DisplayName, q.CurrentFloatValue)
                                        If IsNumeric(q.CurrentFloatValue) = True Then
                                            Dim Fraction As String = GeneralMath.ConvertDecimalToFraction(q.CurrentFloatValue, 0.015625, GeneralMath.RoundDirection.AlwaysUp) & """"
                                            AddNewAssembyInstruction(UnitAssembly, q.DisplayName & " (Fractional Inches)", Fraction)
                                        End If
                                    End If
                                End If
                            Next
                        Next
                        ' These two values are declared at this level so every complementary-item
                        ' block can reuse them. Both stay empty unless the first replacement-parts
                        ' branch below sets them.
                        Dim KeyedAlike As String = ""
                        Dim ProductSequence As String = ""

                        Dim CommentRoomValue As String = Common.CommentRoomField.ToString
                        ' No "Label" instruction is added when the comment-room field is empty or
                        ' reads "None Assigned".
                        If Not CommentRoomValue = "None Assigned" And Not CommentRoomValue = "" Then
                            AddNewAssembyInstruction(UnitAssembly, "Label", CommentRoomValue)
                        End If
                        ' Every unit instruction is copied onto the component assembly, both the
                        ' fixed ones and every recorded answer. From here on, the lookups on
                        ' SpecialOrderHardware.Instructions read values that came from the
                        ' questions.
                        For Each V As MultilevelBomInstruction In UnitAssembly.Instructions
                            SpecialOrderHardware.Instructions.Add(V)
                        Next

                        ' If the parts are for special order, we need to add the special order instructions to the assembly
                        Dim IsSpecialOrder As Boolean = CC_IsSpecialOrderItem(Common.Windows(0))

                        ' The first branch runs when the "Replacement Parts" group exists but has
                        ' no visible questions. The second branch needs that group visible and its
                        ' count question present and visible. When the group does not exist,
                        ' neither branch runs and no part is created from the recorded answers.
                        If Not Common.Windows(0).QuestionGroups("Replacement Parts") Is Nothing AndAlso Not Common.Windows(0).QuestionGroups("Replacement Parts").HasVisibleQuestions Then
                            ' 1032W = Ship Panel
                            ' 2183W = Ship work from Mill                 = Milenix Part should be specified with the size specified for this part
                            ' 2999W = Do Not Ship      vendor part
                            ' Is all replacement parts

                            Dim Quantity As String = "1"
                            ' The quantity defaults to "1" and is replaced only by a non-empty
                            ' "Quantity" instruction. It is then converted with CSng for the part
                            ' and also written back as text in the part's "Quantity" instruction.
                            If Not SpecialOrderHardware.Instructions("Quantity") Is Nothing AndAlso SpecialOrderHardware.Instructions("Quantity").Value.Length > 0 Then
                                Quantity = SpecialOrderHardware.Instructions("Quantity").Value
                            End If
                            ' The part starts with the ID "Custom". A part number or vendor
                            ' number, handled below, can replace or extend that ID.
                            Dim SpecialOrderHardwarePart As New MultilevelBomPart("Custom", CSng(Quantity))
                            ' "Part Description" wins whenever that instruction exists, even with
                            ' an empty value. The part number is used as the description only when
                            ' no "Part Description" instruction exists at all.
                            If Not SpecialOrderHardware.Instructions("Part Description") Is Nothing Then
                                SpecialOrderHardwarePart.Description = SpecialOrderHardware.Instructions("Part Description").Value
                            ElseIf Not SpecialOrderHardware.Instructions("Part Number") Is Nothing AndAlso SpecialOrderHardware.Instructions("Part Number").Value.Length > 0 Then
                                SpecialOrderHardwarePart.Description = SpecialOrderHardware.Instructions("Part Number").Value
                            End If

                            ' Add Kelyed Alike instruction to the part
                            If Not SpecialOrderHardware.Instructions("Keyed Alike") Is Nothing Then
                                AddNewPartInstruction(SpecialOrderHardwarePart, "Keyed Alike", SpecialOrderHardware.Instructions("Keyed Alike").Value)
                                ' The keyed-alike value is kept for the complementary items. They
                                ' copy it even when it was never set and is still empty.
                                KeyedAlike = SpecialOrderHardware.Instructions("Keyed Alike").Value
                            End If

                            ' Add a prodcut sequence based on the part category
                            ProductSequence = CustomString("ReturnProductSequenceCodeStandAloneComponentParts", Common, Common.Windows(0))
                            ' The product sequence is computed unconditionally for the
                            ' complementary items, but this part gets it only when a "Unit
                            ' Operation" instruction exists.
                            If Not SpecialOrderHardware.Instructions("Unit Operation") Is Nothing Then
                                AddNewPartInstruction(SpecialOrderHardwarePart, "Product Sequence", ProductSequence)
                            End If

                            ' Everything inside this block, including the item-master lookup, the
                            ' unit of measure and the handle-set handling, depends on a non-empty
                            ' part number.
                            If Not SpecialOrderHardware.Instructions("Part Number") Is Nothing AndAlso SpecialOrderHardware.Instructions("Part Number").Value.Length > 0 Then
                                ' Add the part ID from the part number field
                                SpecialOrderHardwarePart.ID = SpecialOrderHardware.Instructions("Part Number").Value

                                ' If the part number and the description are currently the same, see if there is a more descriptive description in the item master
                                If SpecialOrderHardwarePart.ID = SpecialOrderHardwarePart.Description Then
                                    Dim Data As DataTable = BOM_GetFieldsFromItemMasters(LibraryObject, SpecialOrderHardwarePart.ID, "Description")
                                    If Not Data Is Nothing Then
                                        For Each Row As DataRow In Data.Rows
                                            If Not Row Is Nothing Then
                                                If Not IsDBNull(Row("Description")) Then
                                                    ' Option Strict Off lets .length be called
                                                    ' late-bound on the row value. Because the loop
                                                    ' never exits early, the last row with a non-empty
                                                    ' description wins when several rows match.
                                                    If Row("Description").length > 0 Then SpecialOrderHardwarePart.Description = Row("Description")
                                                End If
                                            End If
                                        Next
                                    End If
                                End If

                                If Not SpecialOrderHardware.Instructions("Part Unit of Measure") Is Nothing AndAlso SpecialOrderHardware.Instructions("Part Unit of Measure").Value.Length > 0 Then
                                    ' The unit of measure is appended after any item-master
                                    ' replacement, with a space in between. For example,
                                    ' description "Hinge" and unit "EA" give "Hinge EA".
                                    SpecialOrderHardwarePart.Description &= " " & SpecialOrderHardware.Instructions("Part Unit of Measure").Value
                                End If

                                ' New special handling to the Baldwin and Ashleynorton handles by parsing the model
                                If SpecialOrderHardwarePart.ID.StartsWith("Hardware-") Then
                                    Dim Common_objectQuestionGroup As QuestionGroup = Common.Windows(0).QuestionGroups("Hardware-Accessories")
                                    Dim StockCode As String = ""
                                    Dim Description As String = ""

                                    Dim PanelPosition As String = ""
                                    Dim ProductLineSequenceCode As String
                                    ' The quote's price book is converted to text and back to
                                    ' Integer, which leaves the same number. It is passed to the
                                    ' pricing lookup further down.
                                    Dim intPriceBook As Integer = Common.LibraryObject.Quote.PriceBook

                                    Dim OrderInstructions As New MultilevelBomInstructionList
                                    'Stockcode
                                    Dim PriceBookId As Integer
                                    PriceBookId = CInt(intPriceBook.ToString)

                                    '9W PLSC
                                    ProductLineSequenceCode = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", Common.Windows(0).ParentCommon, Common.Windows(0))


                                    'Get Series Strings
                                    Dim DoorHandleType As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Component Parts", "Door Handle Type", , "")
                                    ' All handle attributes are read as backend values of the
                                    ' "Component Parts" group, each defaulting to an empty string
                                    ' when not found.
                                    Dim HardwareFinish As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Component Parts", "Color", , "")
                                    Dim ActivePanel As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Component Parts", "Active Panel", , "")
                                    Dim SwingDirection As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Component Parts", "Unit Operation", , "")
                                    Dim PanelThickness As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Component Parts", "Panel Thickness", , "")
                                    Dim PanelHinging As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Component Parts", "Panel Hinging", , "")
                                    Dim EscutcheonPlate As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Component Parts", "Door Escutcheon Plate", , "")

                                    'Panel Position
                                    If ActivePanel = "Active Panel" Then PanelPosition = "Active"
                                    ' A fixed panel leaves PanelPosition empty, so the pricing
                                    ' lookup below receives an empty first argument in that case.
                                    If ActivePanel = "Inactive Panel" Then PanelPosition = "Inactive"
                                    Dim HandleHand As String = ""
                                    ' HandleHand is matched on substrings of the operation value.
                                    ' When neither word appears it stays empty and the
                                    ' order-instruction text below starts with a comma.
                                    If SwingDirection.Contains("Inswing") Then HandleHand = "Inswing"
                                    If SwingDirection.Contains("Outswing") Then HandleHand = "Outswing"
                                    ' The price is looked up for every "Hardware-" ID, but it is
                                    ' used only in the order instruction added for the second
                                    ' handle ID on thick panels.
                                    Dim DaPrice As Single = Common.Windows(0).LookupPricingAttr(PanelPosition, "85", "-", "-", PriceBookId)

                                    ' Set Baldwin Descriptions
                                    If SpecialOrderHardwarePart.ID = "Hardware-Baldwin" Then
                                        'If Active Door Then Active Handle
                                        If ActivePanel = "Active Panel" Then
                                            ' For the first handle ID the description is handle
                                            ' type, a panel role word and the finish. For example,
                                            ' type "Lever", an active panel and finish "Satin"
                                            ' give "Lever Active/Entry Satin". A panel value other
                                            ' than the three listed leaves the description empty.
                                            Description = DoorHandleType & " Active/Entry " & HardwareFinish
                                        ElseIf ActivePanel = "Inactive Panel" Then
                                            Description = DoorHandleType & " Patio " & HardwareFinish
                                        ElseIf ActivePanel = "Fixed Panel" Then
                                            Description = DoorHandleType & " Full Dummy " & HardwareFinish
                                        End If


                                        ' Set AshleyNorton Descriptions
                                    ElseIf SpecialOrderHardwarePart.ID = "Hardware-AshleyNorton" Then
                                        ' For the second handle ID the side is derived from
                                        ' hinging and swing together. VB binds And tighter than
                                        ' Or, so the test reads (Left and Inswing) or (Right and
                                        ' Outswing). For example, left hinging with an inswing
                                        ' unit gives "Active Right", and right hinging with an
                                        ' inswing unit gives "Active Left".
                                        If ActivePanel = "Active Panel" Then
                                            'If Active Door Locks on Left side of Active Slab
                                            If PanelHinging = "Left" And SwingDirection.Contains("Inswing") Or PanelHinging = "Right" And SwingDirection.Contains("Outswing") Then
                                                Description = DoorHandleType & " " & EscutcheonPlate & " Active Right " & HardwareFinish
                                            ElseIf PanelHinging = "Right" And SwingDirection.Contains("Inswing") Or PanelHinging = "Left" And SwingDirection.Contains("Outswing") Then
                                                Description = DoorHandleType & " " & EscutcheonPlate & " Active Left " & HardwareFinish
                                            End If
                                        ElseIf ActivePanel = "Inactive Panel" Then
                                            ' The inactive-panel case uses the same hinging and
                                            ' swing test as the active case, changing only the
                                            ' role word in the description.
                                            If PanelHinging = "Left" And SwingDirection.Contains("Inswing") Or PanelHinging = "Right" And SwingDirection.Contains("Outswing") Then
                                                Description = DoorHandleType & " " & EscutcheonPlate & " InActive Right " & HardwareFinish
                                            ElseIf PanelHinging = "Right" And SwingDirection.Contains("Inswing") Or PanelHinging = "Left" And SwingDirection.Contains("Outswing") Then
                                                Description = DoorHandleType & " " & EscutcheonPlate & " InActive Left " & HardwareFinish
                                            End If
                                        ElseIf ActivePanel = "Fixed Panel" Then
                                            ' Fixed panels use the same side test with "Full
                                            ' Dummy" in the text. When hinging is neither "Left"
                                            ' nor "Right", or the swing word is missing, none of
                                            ' the panel branches assigns a description.
                                            If PanelHinging = "Left" And SwingDirection.Contains("Inswing") Or PanelHinging = "Right" And SwingDirection.Contains("Outswing") Then
                                                Description = DoorHandleType & " " & EscutcheonPlate & " Full Dummy Right " & HardwareFinish
                                            ElseIf PanelHinging = "Right" And SwingDirection.Contains("Inswing") Or PanelHinging = "Left" And SwingDirection.Contains("Outswing") Then
                                                Description = DoorHandleType & " " & EscutcheonPlate & " Full Dummy Left " & HardwareFinish
                                            End If
                                        End If

                                        ' Add a special order instruction assembly to the door handle
                                        If PanelThickness = "2 1/4""" Or PanelThickness = "2 1/8""" Then
                                            ' Only the second handle ID on a panel of "2 1/4" or
                                            ' "2 1/8" gets these two order instructions: a price
                                            ' add-on from the lookup above and a text add-on
                                            ' starting with the handle hand. For the first handle
                                            ' ID the list stays empty.
                                            OrderInstructions.Add(New MultilevelBomInstruction("BOM_SpecialOrderHardwarePriceAddon", CStr(DaPrice)))
                                            OrderInstructions.Add(New MultilevelBomInstruction("BOM_SpecialOrderHardwareDescriptionAddon", HandleHand & ", Needs Extended Cylinder/Screws for 2 1/4"" Door"))
                                        End If

                                    End If

                                    ' Add the assembly and parts to the multilevel BOM
                                    CreatePartByLookup(SpecialOrderHardware, "Hardware", "BHDDR", StockCode, Description, 1, HardwareFinish, "Handle Set", ProductLineSequenceCode, OrderInstructions, New QuestionList(New Object() {Nothing}))
                                    ' The lookup on the previous line creates the handle set with
                                    ' quantity 1 in the component assembly. These two calls then
                                    ' add special-order and purchasing instructions to that
                                    ' assembly for every "Hardware-" ID.
                                    AddSpecialOrderAssemblyInstructions(SpecialOrderHardware)
                                    zAdd_PurchasingInstructions(SpecialOrderHardware)

                                    ' New special handling to the Baldwin and Ashleynorton handles by parsing the model
                                    If SpecialOrderHardwarePart.ID = "Hardware-Baldwin" And ActivePanel = "Active Panel" And (PanelThickness = "2 1/4""" Or PanelThickness = "2 1/8""") Then
                                        ' A second lookup part, the thick-door kit, is added only
                                        ' for the first handle ID on an active panel of "2 1/4" or
                                        ' "2 1/8". It reuses the order-instruction list, which is
                                        ' still empty for that ID.
                                        If SwingDirection.Contains("Inswing") Then
                                            ' The kit description is chosen by finish. The three
                                            ' brass finishes select one kit code, the three dark
                                            ' finishes another, and any other finish, including an
                                            ' empty one, the third. When the swing value names
                                            ' neither direction, the description keeps its
                                            ' handle-set text.
                                            Select Case HardwareFinish
                                                Case "Satin Brass", "Antique Brass", "Bright Brass - PVD" : Description = "Inswing Thick Door Kit 040"
                                                Case "Rustic Umber", "Matte Black", "Oil Rubbed" : Description = "Inswing Thick Door Kit 112"
                                                Case Else : Description = "Inswing Thick Door Kit 264"
                                            End Select
                                        ElseIf SwingDirection.Contains("Outswing") Then
                                            Select Case HardwareFinish
                                                Case "Satin Brass", "Antique Brass", "Bright Brass - PVD" : Description = "Outswing Thick Door Kit 040"
                                                Case "Rustic Umber", "Matte Black", "Oil Rubbed" : Description = "Outswing Thick Door Kit 112"
                                                Case Else : Description = "Outswing Thick Door Kit 264"
                                            End Select
                                        End If

                                        ' Add the assembly and parts to the multilevel BOM
                                        CreatePartByLookup(SpecialOrderHardware, "Hardware", "BHDDR", StockCode, Description, 1, HardwareFinish, "Handle Extender Pack", ProductLineSequenceCode, OrderInstructions, New QuestionList(New Object() {Nothing}))
                                        ' The assembly and purchasing helpers run again after the
                                        ' kit is created, so the component assembly receives their
                                        ' instructions a second time in this case.
                                        AddSpecialOrderAssemblyInstructions(SpecialOrderHardware)
                                        zAdd_PurchasingInstructions(SpecialOrderHardware)

                                    End If
                                End If
                            End If

                            ' The vendor number is appended directly to whatever ID the part has
                            ' at this point, with no separator. For example, part number "ABC" and
                            ' vendor "12" give "ABC12", and with no part number the result is
                            ' "Custom12".
                            If Not SpecialOrderHardware.Instructions("Vendor Number") Is Nothing AndAlso SpecialOrderHardware.Instructions("Vendor Number").Value.Length > 0 Then
                                ' Add the vendor number to the vend number if the part number does not exist or have a part number
                                SpecialOrderHardwarePart.ID &= SpecialOrderHardware.Instructions("Vendor Number").Value
                            End If

                            If Not SpecialOrderHardware.Instructions("Component Profile") Is Nothing Then
                                ' The component profile is copied onto the part under the shorter
                                ' name "Profile".
                                AddNewPartInstruction(SpecialOrderHardwarePart, "Profile", SpecialOrderHardware.Instructions("Component Profile").Value)
                            End If

                            ' The quantity instruction carries the same text that was converted to
                            ' Single when the part was constructed.
                            AddNewPartInstruction(SpecialOrderHardwarePart, "Quantity", Quantity)
                            AddNewPartInstruction(SpecialOrderHardwarePart, "Part Type", "Loose Component Part")

                            ' An inches value is copied as it is. A feet value is used only when
                            ' no inches value exists and the text is numeric, and is multiplied by
                            ' 12. For example, 2.5 feet becomes a cut length of 30.
                            If Not SpecialOrderHardware.Instructions("Specify Part Length (in Inches)") Is Nothing AndAlso SpecialOrderHardware.Instructions("Specify Part Length (in Inches)").Value.Length > 0 Then
                                AddNewPartInstruction(SpecialOrderHardwarePart, "Cut Length", SpecialOrderHardware.Instructions("Specify Part Length (in Inches)").Value)
                            ElseIf Not SpecialOrderHardware.Instructions("Specify Part Length (in Feet)") Is Nothing AndAlso SpecialOrderHardware.Instructions("Specify Part Length (in Feet)").Value.Length > 0 AndAlso IsNumeric(SpecialOrderHardware.Instructions("Specify Part Length (in Feet)").Value) Then
                                AddNewPartInstruction(SpecialOrderHardwarePart, "Cut Length", CSng(SpecialOrderHardware.Instructions("Specify Part Length (in Feet)").Value) * 12)
                            End If
                            ' This second length check is independent of the one above, so a part
                            ' can receive two "Cut Length" instructions. It reads the generic
                            ' length question and takes its unit from the "Size" answer: inches
                            ' are copied and lineal feet are multiplied by 12.
                            If Not SpecialOrderHardware.Instructions("Specify Part Length") Is Nothing AndAlso SpecialOrderHardware.Instructions("Size").Value.Contains("Specify in Inches") Then
                                AddNewPartInstruction(SpecialOrderHardwarePart, "Cut Length", SpecialOrderHardware.Instructions("Specify Part Length").Value)
                            ElseIf Not SpecialOrderHardware.Instructions("Specify Part Length") Is Nothing AndAlso SpecialOrderHardware.Instructions("Size").Value = "Lineal Feet" AndAlso IsNumeric(SpecialOrderHardware.Instructions("Specify Part Length").Value) Then
                                AddNewPartInstruction(SpecialOrderHardwarePart, "Cut Length", CSng(SpecialOrderHardware.Instructions("Specify Part Length").Value) * 12)
                            End If
                            ' *********************************************************
                            ' *********************************************************
                            ' *********************************************************
                            ' Add Purchase Description
                            ' *********************************************************
                            ' *********************************************************
                            ' *********************************************************

                            If Not Common.Windows(0).ParentWindowset Is Nothing AndAlso (Common.Windows(0).ParentWindowset.Name = "By Part Number" Or Common.Windows(0).ParentWindowset.Name = "Special Order Item") Then
                                ' The purchase description is added only when window 0 belongs to
                                ' one of the two named windowsets, and it copies the description
                                ' as it stands at this point.
                                AddNewPartInstruction(SpecialOrderHardwarePart, "PurchaseDescription", SpecialOrderHardwarePart.Description)
                            End If

                            If CC_IsSpecialOrderItem(Common.Windows(0)) Then


                                ' *********************************************************
                                ' *********************************************************
                                ' *********************************************************
                                ' *********************************************************
                                'Place Contractor Special Order Parts
                                ' *********************************************************
                                ' *********************************************************
                                ' *********************************************************
                                ' *********************************************************
                                If Common.Windows(0).clientInfo IsNot Nothing Then
                                    If Common.Windows(0).clientInfo.Groupings IsNot Nothing Then
                                        For Each C As ClientGrouping In Common.Windows(0).clientInfo.Groupings
                                            ' Every client grouping whose integration ID is "SCA"
                                            ' or "SCB" adds its own instruction, so a client with
                                            ' both gets two.
                                            If C.IntegrationID = "SCA" Or C.IntegrationID = "SCB" Then
                                                AddNewPartInstruction(SpecialOrderHardwarePart, "2181W - Contractor Special Order Parts", C.IntegrationID)
                                            End If
                                        Next
                                    End If
                                End If
                                ' *********************************************************
                                ' *********************************************************
                                ' *********************************************************

                            End If

                            ' The generic part is left out for the two specific handle IDs because
                            ' their parts were created through the lookups above. The comparison
                            ' uses the ID as it stands after the vendor-number append.
                            If Not (SpecialOrderHardwarePart.ID = "Hardware-Baldwin" Or SpecialOrderHardwarePart.ID = "Hardware-AshleyNorton") Then
                                SpecialOrderHardware.Parts.Add(SpecialOrderHardwarePart)
                            End If
                            ' The rounded cut-length helper runs after the generic part has been
                            ' added, so it sees that part among the component assembly's parts.
                            AddCutLengthRounded_Wood(SpecialOrderHardware, Common)


                            ' Uppercasing the description makes the match case-insensitive, so any
                            ' capitalization of the searched phrase qualifies. Every tri-euro step
                            ' below is driven only by this description text.
                            If SpecialOrderHardwarePart.Description.ToUpper.Contains("TRI EURO") Then
                                AddNewPartInstruction(SpecialOrderHardwarePart, "Part Type", "Tri Euro Hinge")
                                Dim Color As String = GetInstructionValues(UnitAssembly.Instructions("Color"))
                                ' Any color containing "Mill" is reduced to "Mill". For example,
                                ' "Mill Finish" becomes "Mill", and the same value is used for
                                ' both the color and the purchased color.
                                If Color.Contains("Mill") Then
                                    Color = "Mill"
                                End If
                                AddNewPartInstruction(SpecialOrderHardwarePart, "Color", Color)
                                AddNewPartInstruction(SpecialOrderHardwarePart, "Purchased Color", Color)
                                AddNewPartInstruction(SpecialOrderHardwarePart, "Finish Type", "70% Fluoropolymer")
                                AddNewPartInstruction(SpecialOrderHardwarePart, "BOM_AddAssemblyForPart", "True")
                                AddNewPartInstruction(SpecialOrderHardwarePart, "Profile", "BHGTE")
                                ' The extrusion-move helper and the hinge routing helper run after
                                ' this part's instructions are set, and they receive the whole
                                ' Common object and the component assembly rather than the part.
                                MoveExtrusionPartsToSubAssemblies(Common)
                                TriEuroHingePurchasingRoutingsAndInstructions2(Common.Windows(0), SpecialOrderHardware)

                            End If

                            ' Each complementary item is created only when its "Included" backend
                            ' value is exactly "Yes". The item's question value becomes the part
                            ' ID, and the part is added to the component assembly alongside the
                            ' main part.
                            If GetQuestionCurrentBackEndValue(Common.Windows(0), "Complementary Parts", "Complementary Item #1 Included", , "") = "Yes" Then
                                Dim QuestionVal, DescriptionVal, QuantityVal As String
                                QuestionVal = ""
                                DescriptionVal = ""
                                QuantityVal = ""

                                If Not Common.Windows(0).QuestionGroups("Complementary Parts") Is Nothing Then
                                    If Not Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #1") Is Nothing Then
                                        QuestionVal = Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #1").CurrentStringValue
                                        DescriptionVal = Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #1 Description").CurrentStringValue
                                        ' The float quantity is turned into text and back into
                                        ' Single for the constructor. The text form is also kept
                                        ' for the "Quantity" instruction, so both carry the same
                                        ' number.
                                        QuantityVal = CStr(Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #1 Quantity").CurrentFloatValue)
                                        Dim PartName As New MultilevelBomPart(QuestionVal, CSng(QuantityVal))
                                        PartName.Description = DescriptionVal
                                        AddNewPartInstruction(PartName, "Quantity", QuantityVal)
                                        AddNewPartInstruction(PartName, "Part Type", "Complementary Item 1")
                                        AddNewPartInstruction(PartName, "Loose Complementary Item 1", "Yes")
                                        ' Complementary items inherit the keyed-alike value and
                                        ' product sequence set earlier in this branch, or empty
                                        ' strings when those were never set.
                                        AddNewPartInstruction(PartName, "Keyed Alike", KeyedAlike)
                                        AddNewPartInstruction(PartName, "Product Sequence", ProductSequence)
                                        SpecialOrderHardware.Parts.Add(PartName)
                                    End If
                                End If
                            End If
                            ' Items #2 through #10 repeat the #1 block. Only the item number
                            ' changes in the question names, in the "Part Type" text and in the
                            ' "Loose Complementary Item" flag name.
                            If GetQuestionCurrentBackEndValue(Common.Windows(0), "Complementary Parts", "Complementary Item #2 Included", , "") = "Yes" Then
                                Dim QuestionVal, DescriptionVal, QuantityVal As String
                                QuestionVal = ""
                                DescriptionVal = ""
                                QuantityVal = ""

                                If Not Common.Windows(0).QuestionGroups("Complementary Parts") Is Nothing Then
                                    If Not Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #2") Is Nothing Then
                                        QuestionVal = Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #2").CurrentStringValue
                                        DescriptionVal = Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #2 Description").CurrentStringValue
                                        QuantityVal = CStr(Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #2 Quantity").CurrentFloatValue)

                                        Dim PartName As New MultilevelBomPart(QuestionVal, CSng(QuantityVal))
                                        PartName.Description = DescriptionVal
                                        AddNewPartInstruction(PartName, "Quantity", QuantityVal)
                                        AddNewPartInstruction(PartName, "Part Type", "Complementary Item 2")
                                        AddNewPartInstruction(PartName, "Loose Complementary Item 2", "Yes")
                                        AddNewPartInstruction(PartName, "Keyed Alike", KeyedAlike)
                                        AddNewPartInstruction(PartName, "Product Sequence", ProductSequence)
                                        SpecialOrderHardware.Parts.Add(PartName)
                                    End If
                                End If
                            End If
                            ' Each block first checks that the group and the item question exist.
                            ' The description and quantity questions are then read without their
                            ' own existence checks.
                            If GetQuestionCurrentBackEndValue(Common.Windows(0), "Complementary Parts", "Complementary Item #3 Included", , "") = "Yes" Then
                                Dim QuestionVal, DescriptionVal, QuantityVal As String
                                QuestionVal = ""
                                DescriptionVal = ""
                                QuantityVal = ""

                                If Not Common.Windows(0).QuestionGroups("Complementary Parts") Is Nothing Then
                                    If Not Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #3") Is Nothing Then
                                        QuestionVal = Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #3").CurrentStringValue
                                        DescriptionVal = Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #3 Description").CurrentStringValue
                                        QuantityVal = CStr(Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #3 Quantity").CurrentFloatValue)

                                        Dim PartName As New MultilevelBomPart(QuestionVal, CSng(QuantityVal))
                                        PartName.Description = DescriptionVal
                                        AddNewPartInstruction(PartName, "Quantity", QuantityVal)
                                        AddNewPartInstruction(PartName, "Part Type", "Complementary Item 3")
                                        AddNewPartInstruction(PartName, "Loose Complementary Item 3", "Yes")
                                        AddNewPartInstruction(PartName, "Keyed Alike", KeyedAlike)
                                        AddNewPartInstruction(PartName, "Product Sequence", ProductSequence)
                                        SpecialOrderHardware.Parts.Add(PartName)
                                    End If
                                End If
                            End If
                            If GetQuestionCurrentBackEndValue(Common.Windows(0), "Complementary Parts", "Complementary Item #4 Included", , "") = "Yes" Then
                                Dim QuestionVal, DescriptionVal, QuantityVal As String
                                QuestionVal = ""
                                DescriptionVal = ""
                                QuantityVal = ""

                                If Not Common.Windows(0).QuestionGroups("Complementary Parts") Is Nothing Then
                                    If Not Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #4") Is Nothing Then
                                        QuestionVal = Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #4").CurrentStringValue
                                        DescriptionVal = Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #4 Description").CurrentStringValue
                                        QuantityVal = CStr(Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #4 Quantity").CurrentFloatValue)

                                        Dim PartName As New MultilevelBomPart(QuestionVal, CSng(QuantityVal))
                                        PartName.Description = DescriptionVal
                                        AddNewPartInstruction(PartName, "Quantity", QuantityVal)
                                        AddNewPartInstruction(PartName, "Part Type", "Complementary Item 4")
                                        AddNewPartInstruction(PartName, "Loose Complementary Item 4", "Yes")
                                        AddNewPartInstruction(PartName, "Keyed Alike", KeyedAlike)
                                        AddNewPartInstruction(PartName, "Product Sequence", ProductSequence)
                                        SpecialOrderHardware.Parts.Add(PartName)
                                    End If
                                End If
                            End If
                            If GetQuestionCurrentBackEndValue(Common.Windows(0), "Complementary Parts", "Complementary Item #5 Included", , "") = "Yes" Then
                                Dim QuestionVal, DescriptionVal, QuantityVal As String
                                QuestionVal = ""
                                DescriptionVal = ""
                                QuantityVal = ""

                                If Not Common.Windows(0).QuestionGroups("Complementary Parts") Is Nothing Then
                                    If Not Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #5") Is Nothing Then
                                        QuestionVal = Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #5").CurrentStringValue
                                        DescriptionVal = Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #5 Description").CurrentStringValue
                                        QuantityVal = CStr(Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #5 Quantity").CurrentFloatValue)

                                        Dim PartName As New MultilevelBomPart(QuestionVal, CSng(QuantityVal))
                                        PartName.Description = DescriptionVal
                                        AddNewPartInstruction(PartName, "Quantity", QuantityVal)
                                        AddNewPartInstruction(PartName, "Part Type", "Complementary Item 5")
                                        AddNewPartInstruction(PartName, "Loose Complementary Item 5", "Yes")
                                        AddNewPartInstruction(PartName, "Keyed Alike", KeyedAlike)
                                        AddNewPartInstruction(PartName, "Product Sequence", ProductSequence)
                                        SpecialOrderHardware.Parts.Add(PartName)
                                    End If
                                End If
                            End If
                            If GetQuestionCurrentBackEndValue(Common.Windows(0), "Complementary Parts", "Complementary Item #6 Included", , "") = "Yes" Then
                                Dim QuestionVal, DescriptionVal, QuantityVal As String
                                QuestionVal = ""
                                DescriptionVal = ""
                                QuantityVal = ""

                                If Not Common.Windows(0).QuestionGroups("Complementary Parts") Is Nothing Then
                                    If Not Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #6") Is Nothing Then
                                        QuestionVal = Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #6").CurrentStringValue
                                        DescriptionVal = Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #6 Description").CurrentStringValue
                                        QuantityVal = CStr(Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #6 Quantity").CurrentFloatValue)

                                        Dim PartName As New MultilevelBomPart(QuestionVal, CSng(QuantityVal))
                                        PartName.Description = DescriptionVal
                                        AddNewPartInstruction(PartName, "Quantity", QuantityVal)
                                        AddNewPartInstruction(PartName, "Part Type", "Complementary Item 6")
                                        AddNewPartInstruction(PartName, "Loose Complementary Item 6", "Yes")
                                        AddNewPartInstruction(PartName, "Keyed Alike", KeyedAlike)
                                        AddNewPartInstruction(PartName, "Product Sequence", ProductSequence)
                                        SpecialOrderHardware.Parts.Add(PartName)
                                    End If
                                End If
                            End If

                            If GetQuestionCurrentBackEndValue(Common.Windows(0), "Complementary Parts", "Complementary Item #7 Included", , "") = "Yes" Then
                                Dim QuestionVal, DescriptionVal, QuantityVal As String
                                QuestionVal = ""
                                DescriptionVal = ""
                                QuantityVal = ""

                                If Not Common.Windows(0).QuestionGroups("Complementary Parts") Is Nothing Then
                                    If Not Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #7") Is Nothing Then
                                        QuestionVal = Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #7").CurrentStringValue
                                        DescriptionVal = Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #7 Description").CurrentStringValue
                                        QuantityVal = CStr(Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #7 Quantity").CurrentFloatValue)

                                        Dim PartName As New MultilevelBomPart(QuestionVal, CSng(QuantityVal))
                                        PartName.Description = DescriptionVal
                                        AddNewPartInstruction(PartName, "Quantity", QuantityVal)
                                        AddNewPartInstruction(PartName, "Part Type", "Complementary Item 7")
                                        AddNewPartInstruction(PartName, "Loose Complementary Item 7", "Yes")
                                        AddNewPartInstruction(PartName, "Keyed Alike", KeyedAlike)
                                        AddNewPartInstruction(PartName, "Product Sequence", ProductSequence)
                                        SpecialOrderHardware.Parts.Add(PartName)
                                    End If
                                End If
                            End If

                            If GetQuestionCurrentBackEndValue(Common.Windows(0), "Complementary Parts", "Complementary Item #8 Included", , "") = "Yes" Then
                                Dim QuestionVal, DescriptionVal, QuantityVal As String
                                QuestionVal = ""
                                DescriptionVal = ""
                                QuantityVal = ""

                                If Not Common.Windows(0).QuestionGroups("Complementary Parts") Is Nothing Then
                                    If Not Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #8") Is Nothing Then
                                        QuestionVal = Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #8").CurrentStringValue
                                        DescriptionVal = Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #8 Description").CurrentStringValue
                                        QuantityVal = CStr(Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #8 Quantity").CurrentFloatValue)

                                        Dim PartName As New MultilevelBomPart(QuestionVal, CSng(QuantityVal))
                                        PartName.Description = DescriptionVal
                                        AddNewPartInstruction(PartName, "Quantity", QuantityVal)
                                        AddNewPartInstruction(PartName, "Part Type", "Complementary Item 8")
                                        AddNewPartInstruction(PartName, "Loose Complementary Item 8", "Yes")
                                        AddNewPartInstruction(PartName, "Keyed Alike", KeyedAlike)
                                        AddNewPartInstruction(PartName, "Product Sequence", ProductSequence)
                                        SpecialOrderHardware.Parts.Add(PartName)
                                    End If
                                End If
                            End If

                            If GetQuestionCurrentBackEndValue(Common.Windows(0), "Complementary Parts", "Complementary Item #9 Included", , "") = "Yes" Then
                                Dim QuestionVal, DescriptionVal, QuantityVal As String
                                QuestionVal = ""
                                DescriptionVal = ""
                                QuantityVal = ""

                                If Not Common.Windows(0).QuestionGroups("Complementary Parts") Is Nothing Then
                                    If Not Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #9") Is Nothing Then
                                        QuestionVal = Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #9").CurrentStringValue
                                        DescriptionVal = Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #9 Description").CurrentStringValue
                                        QuantityVal = CStr(Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #9 Quantity").CurrentFloatValue)

                                        Dim PartName As New MultilevelBomPart(QuestionVal, CSng(QuantityVal))
                                        PartName.Description = DescriptionVal
                                        AddNewPartInstruction(PartName, "Quantity", QuantityVal)
                                        AddNewPartInstruction(PartName, "Part Type", "Complementary Item 9")
                                        AddNewPartInstruction(PartName, "Loose Complementary Item 9", "Yes")
                                        AddNewPartInstruction(PartName, "Keyed Alike", KeyedAlike)
                                        AddNewPartInstruction(PartName, "Product Sequence", ProductSequence)
                                        SpecialOrderHardware.Parts.Add(PartName)
                                    End If
                                End If
                            End If

                            ' The tenth item is the last slot. A complementary item beyond #10
                            ' would need another block of the same shape.
                            If GetQuestionCurrentBackEndValue(Common.Windows(0), "Complementary Parts", "Complementary Item #10 Included", , "") = "Yes" Then
                                Dim QuestionVal, DescriptionVal, QuantityVal As String
                                QuestionVal = ""
                                DescriptionVal = ""
                                QuantityVal = ""

                                If Not Common.Windows(0).QuestionGroups("Complementary Parts") Is Nothing Then
                                    If Not Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #10") Is Nothing Then
                                        QuestionVal = Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #10").CurrentStringValue
                                        DescriptionVal = Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #10 Description").CurrentStringValue
                                        QuantityVal = CStr(Common.Windows(0).QuestionGroups("Complementary Parts").Questions("Item #10 Quantity").CurrentFloatValue)

                                        Dim PartName As New MultilevelBomPart(QuestionVal, CSng(QuantityVal))
                                        PartName.Description = DescriptionVal
                                        AddNewPartInstruction(PartName, "Quantity", QuantityVal)
                                        AddNewPartInstruction(PartName, "Part Type", "Complementary Item 10")
                                        AddNewPartInstruction(PartName, "Loose Complementary Item 10", "Yes")
                                        AddNewPartInstruction(PartName, "Keyed Alike", KeyedAlike)
                                        AddNewPartInstruction(PartName, "Product Sequence", ProductSequence)
                                        SpecialOrderHardware.Parts.Add(PartName)
                                    End If
                                End If
                            End If

                        ElseIf Not Common.Windows(0).QuestionGroups("Replacement Parts") Is Nothing AndAlso Common.Windows(0).QuestionGroups("Replacement Parts").HasVisibleQuestions AndAlso Common.Windows(0).QuestionGroups("Replacement Parts").Questions("Number of Replacement Parts") IsNot Nothing AndAlso Common.Windows(0).QuestionGroups("Replacement Parts").Questions("Number of Replacement Parts").Visible Then
                            'If Replacement parts questions are visible
                            Dim ReplacementPartsQuantity As Integer = Common.Windows(0).QuestionGroups("Replacement Parts").Questions("Number of Replacement Parts").CurrentFloatValue
                            ' In this branch the replacement count drives the loop, and PartCount
                            ' runs from 1 to that count. A count of zero or less creates no parts.
                            Dim PartCount As Integer = 0

                            ' The count is converted from a float to Integer implicitly under
                            ' Option Strict Off, which rounds to the nearest integer with ties
                            ' going to even. For example, 2.5 becomes 2 and 3.5 becomes 4.
                            For idx As Integer = 0 To ReplacementPartsQuantity - 1
                                PartCount += 1   'update counter to track the counter of replacement parts.
                                Dim DescriptionOfPart As String = "Part " & PartCount   're-set the quantity and description after each loop has completed
                                Dim Quantity As Integer = 0
                                ' The description starts as the text "0" under Option Strict Off.
                                ' When no matching description question is visible, "0" is
                                ' numeric, so it becomes the part ID below.
                                Dim QuestionValue As String = 0

                                For Each Q As Question In Common.Windows(0).QuestionGroups("Replacement Parts").Questions.VisibleQuestions
                                    ' Questions are paired to a part by display-name suffix.
                                    ' "Quantity of …" numeric and "Description of …" text
                                    ' questions ending in "Part N" belong to part N, and only
                                    ' visible questions are scanned.
                                    If Q.DisplayName.EndsWith(DescriptionOfPart) Then   'once a part # matches with the part count move forward and check next if statement
                                        If (Q.DisplayName.StartsWith("Quantity of") AndAlso (Q.QuestionType = QuestionTypes.Numeric)) Then
                                            ' The float quantity is rounded to Integer the same
                                            ' way as the count above, so 1.5 becomes 2.
                                            Quantity = Q.CurrentFloatValue
                                        ElseIf (Q.DisplayName.StartsWith("Description of") AndAlso (Q.QuestionType = QuestionTypes.Text)) Then
                                            QuestionValue = Q.CurrentStringValue
                                        End If
                                    End If
                                Next 'for each loop restars at this point.

                                ' The part description cannot be a part ID.  So make something up.
                                Dim PartID As String = QuestionValue
                                ' Only a numeric description is kept as the part ID, and any other
                                ' description gets the fixed custom ID. For example, "12345" stays
                                ' the ID, while "Blue Hinge" is replaced and kept only as the
                                ' description.
                                If Not IsNumeric(PartID) Then PartID = "CustomSpecialOrderPart"

                                'create the parts with the part ID and the quantity/Description is the same
                                Dim PartNumber As New MultilevelBomPart(PartID, Quantity)
                                PartNumber.Description = QuestionValue
                                ' The quantity instruction is written from the rounded Integer, so
                                ' it can differ from the raw float the user entered.
                                AddNewPartInstruction(PartNumber, "Quantity", CStr(Quantity))
                                AddNewPartInstruction(PartNumber, "Part Type", "Loose Component Part")

                                ' Replacement parts get no vendor, length or complementary
                                ' handling in this branch. The vendor loop below still visits
                                ' them.
                                SpecialOrderHardware.Parts.Add(PartNumber)
                            Next

                        End If  'End if statement for "Part Type = "Replacement Parts  ""

                        ' Vendor purchasing data is applied when the part-number type is "Vendor
                        ' Part Number" or a vendor part number value is present. Even then, the
                        ' inner loop runs only when the "Vendor Part Number" instruction exists.
                        If GetInstructionValues(SpecialOrderHardware.Instructions("Type of Part Number")) = "Vendor Part Number" Or GetInstructionValues(SpecialOrderHardware.Instructions("Vendor Part Number")).Length > 0 Then
                            If Not SpecialOrderHardware.Instructions("Vendor Part Number") Is Nothing Then
                                ' Every part in the component assembly is visited here: the main
                                ' part, handle-set parts, complementary items and replacement
                                ' parts all get the same vendor instructions.
                                For Each SpecialOrderPart As MultilevelBomPart In SpecialOrderHardware.Parts
                                    ' Add the instructions need for purchasing the parts
                                    AddNewPartInstruction(SpecialOrderPart, "Vendor Part Number", GetInstructionValues(SpecialOrderHardware.Instructions("Vendor Part Number")))
                                    AddNewPartInstruction(SpecialOrderPart, "Vendor Name", GetInstructionValues(SpecialOrderHardware.Instructions("Vendor Name")))
                                    AddNewPartInstruction(SpecialOrderPart, "Vendor Number", GetInstructionValues(SpecialOrderHardware.Instructions("Vendor Number")))
                                    AddNewPartInstruction(SpecialOrderPart, "Vendor Lead Time", GetInstructionValues(SpecialOrderHardware.Instructions("Part Lead Time (Days)")))
                                    AddNewPartInstruction(SpecialOrderPart, "Manufacturing Location", GetInstructionValues(SpecialOrderHardware.Instructions("Manufacturing Location")))
                                    ' Each visited part is flagged as a special order part,
                                    ' whichever branch created it.
                                    SpecialOrderPart.SpecialOrder = True

                                    ' Add the leadtime offset to the routings and create the leadtime commit points.
                                    Dim LeadTime As Integer = CInt(GetInstructionValues_Numeric(SpecialOrderHardware.Instructions("Part Lead Time (Days)")))
                                    ' Three days are added to the entered lead time. For example,
                                    ' 10 days becomes a purchased lead time of 13.
                                    AddNewPartInstruction(SpecialOrderPart, "Purchased Leadtime", CStr(LeadTime + 3))
                                    AddNewPartInstruction(SpecialOrderPart, "PurchaseDescription", SpecialOrderPart.Description & " Vendor Part Number: " & GetInstructionValues(SpecialOrderHardware.Instructions("Vendor Part Number")))
                                    AddNewPartInstruction(SpecialOrderPart, "2029W - All Other Special Order Parts", GetInstructionValues(SpecialOrderHardware.Instructions("Vendor Part Number")))
                                    ' The purchasing route code is added only when the assembly
                                    ' does not already have it, so with several parts the route,
                                    ' the assembly lead-time instruction and the commit points are
                                    ' added for the first part only.
                                    If BOM_CheckRouteCodeExist(SpecialOrderHardware, "Bradedor Purchasing") = False Then
                                        BOM_AddRouteCodes(SpecialOrderHardware.Routing, "Bradedor Purchasing", 107, , 0)
                                        AddNewAssembyInstruction(SpecialOrderHardware, "Leadtime Bradedor Purchasing", CStr(LeadTime + 3))
                                        ' Add the leadtime commit points to the primary assemblies and purchased assemblies
                                        AddLeadTimeOffsetInstructionsToAssemblies2(Common, SpecialOrderHardware, SpecialOrderHardware.Routing)
                                    End If
                                    ' For special-order windows each part's ID is replaced by the
                                    ' vendor part number, overwriting the IDs set earlier from the
                                    ' part number, vendor number or complementary item.
                                    If IsSpecialOrder AndAlso GetInstructionValues(SpecialOrderHardware.Instructions("Vendor Part Number")).Length > 0 Then
                                        SpecialOrderPart.ID = GetInstructionValues(SpecialOrderHardware.Instructions("Vendor Part Number"))
                                    End If
                                Next
                            End If
                        End If
                        '*******************************************************
                        '*******************************************************
                        '*******************************************************
                        '*******************************************************
                        '*******************************************************
                        ' REMOVE ALL Glass
                        For Each objAsm As MultilevelBom In UnitAssembly
                            ' Every child assembly of the unit named "Glass" is marked with a
                            ' "RemoveAssembly" instruction rather than being removed while the
                            ' collection is being iterated.
                            If objAsm.Name = "Glass" Then
                                Dim RemoveAssembly As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
                                objAsm.Instructions.Add(RemoveAssembly)
                            End If
                        Next
                        '*******************************************************
                        '*******************************************************
                        '*******************************************************
                        '*******************************************************
                        '*******************************************************
                        '*******************************************************


                        ' Bug 2919
                        ' If all parts are direct ship, then clear out all branch overrides.
                        ' Ship all from Bradedor.

                        'Remove Circular Reference
                        AFilterBOMAssemblies(UnitAssembly)

                        ' The direct-ship handling runs only for windows that pass this check, and
                        ' its helper runs before the direct-ship flags are collected.
                        If CC_IsHoppeDirectShip(Common.Windows(0)) Then
                            Hardware_HoppeDirectShip(Common)
                            Dim IncludeDirectShipParts As Boolean = False
                            Dim ExcludeDirectShipParts As Boolean = False
                            If Common.Windows(0).MultiLevelBOM IsNot Nothing Then
                                ' Both flags are accumulated across every assembly of window 0's
                                ' BOM, so a single assembly can set either flag.
                                For Each B As MultilevelBom In Common.Windows(0).MultiLevelBOM
                                    CheckIfAllPartsAreDirectShip(B, IncludeDirectShipParts, ExcludeDirectShipParts)
                                Next
                            End If
                            ' Overrides are written only when at least one direct-ship part was
                            ' found and no excluded part was found. They go on the assembly in
                            ' Common.MultiLevelBOM whose description matches the one set when the
                            ' common assembly was created.
                            If Common.MultiLevelBOM IsNot Nothing And IncludeDirectShipParts = True And ExcludeDirectShipParts = False Then
                                For Each A As MultilevelBom In Common.MultiLevelBOM
                                    If A.Description = "Common Instructions" Then
                                        AddNewAssembyInstruction(A, "Manufacturing Branch Override", "Not Manufactured")
                                        AddNewAssembyInstruction(A, "Shipping Branch Override", "Not Shipped")
                                    End If
                                Next
                            End If
                        End If

                        ' Determine the product line based on the series
                        Dim Series As Object = GetQuestionCurrentBackEndValue(Common.Windows(0), "Component Parts", "Component Series", , "")

                        ' Despite its name, this list is the unit assembly's routing, not the
                        ' component assembly's. Route codes added through it land on the unit,
                        ' while the other branches add to SpecialOrderHardware.Routing.
                        Dim SpecialOrderHardwareRoutings As ArrayList = UnitAssembly.Routing

                        ' The selected case depends only on this instruction's text, and an
                        ' unmatched value falls to Case Else.
                        Dim ManufacturingLocation As String = GetInstructionValues(UnitAssembly.Instructions("Manufacturing Location"))

                        ' To determine the production location, value of the Manufacturing Location instruction that is added by the Screen Start Text Script.
                        Select Case ManufacturingLocation
                            ' The first location adds three schedule and label instructions to the
                            ' common assembly, a route code on the component assembly and the
                            ' vinyl packaging routine.
                            Case "Manawa"
                                AddNewAssembyInstruction(CommonInstructions, "1025M - Shipping Schedule", "Other Milenix Part")
                                AddNewAssembyInstruction(CommonInstructions, "1070M - Quality Assurance Schedule", "Other Milenix Part")
                                AddNewAssembyInstruction(CommonInstructions, "1016M - Shipping Label", "Loose Components Parts")
                                BOM_AddRouteCodes(SpecialOrderHardware.Routing, "Manawa Loose 2", 182, , 0)
                                '**************************************************
                                ' Add a common instructions to append the scheduling assemblies
                                AddComponentPartPackagingScheduleAndRoutings_Vinyl(Common)
                            ' The second location and "Unknown" both use the general packaging
                            ' routine, which receives Common for both of its arguments.
                            Case "Bradedor"
                                AddComponentPartPackagingScheduleAndRoutings(Common, Common)
                            Case "Fort Collins"
                                BOM_AddRouteCodes(SpecialOrderHardwareRoutings, "Fort Collins Master", 132, , 0)
                            Case "Unknown"
                                AddComponentPartPackagingScheduleAndRoutings(Common, Common)
                            Case Else
                                ' This is a hack for bug 4101.  The more general fix is for the component parts to end up in the assemblies they would have end up in had the components been purchased as part of their parent Milenix part.
                                If CC_IsVivante(Common.Windows(0)) = False And Not (Series = "Forgent Series" Or Series = "Teutonic Series" Or Series = "Latitude Series" Or Series = "Windquest Series") Then
                                    AddComponentPartPackagingScheduleAndRoutings(Common, Common)
                                Else
                                    ' The four listed series get the same three instructions,
                                    ' component route code and vinyl packaging as the first
                                    ' location. Any other series reaching this Else gets a route
                                    ' code on the unit routing instead.
                                    If Series = "Forgent Series" Or Series = "Teutonic Series" Or Series = "Latitude Series" Or Series = "Windquest Series" Then
                                        AddNewAssembyInstruction(CommonInstructions, "1025M - Shipping Schedule", "Other Milenix Part")
                                        AddNewAssembyInstruction(CommonInstructions, "1070M - Quality Assurance Schedule", "Other Milenix Part")
                                        AddNewAssembyInstruction(CommonInstructions, "1016M - Shipping Label", "Loose Components Parts")
                                        BOM_AddRouteCodes(SpecialOrderHardware.Routing, "Manawa Loose 2", 182, , 0)
                                        '**************************************************
                                        ' Add a common instructions to append the scheduling assemblies
                                        AddComponentPartPackagingScheduleAndRoutings_Vinyl(Common)
                                    Else
                                        BOM_AddRouteCodes(SpecialOrderHardwareRoutings, "Fort Collins Master", 132, , 0)
                                    End If
                                End If
                        End Select

                        ' Determine the purchase work order type and add it to the component parts assembly.
                        Dim WorkOrderType As String = "Other Milenix Part"
                        ' The windowset name stays empty when window 0 has no parent windowset,
                        ' which falls to the default case below.
                        Dim WindowsetName As String = ""
                        If Common.Windows(0).ParentWindowset IsNot Nothing Then WindowsetName = Common.Windows(0).ParentWindowset.Name
                        Select Case WindowsetName
                            ' Only these windowset names become the work order type. Any other
                            ' name, or no parent windowset, keeps "Other Milenix Part".
                            Case "Door Handle Sets", "Door Hinges", "Door Locking Hardware", "Door Strikes", "Window Operating/Locking Hardware", "Window Weatherstrip", "Door Weatherstrip", "By Part Number"
                                WorkOrderType = WindowsetName
                            Case Else
                                'Default case and do nothing
                        End Select
                        ' The paint/stain check runs after the windowset mapping, so it overrides
                        ' any windowset-based work order type.
                        If CC_IsStandAloneComponentPartsPaintStain(Common.Windows(0)) = True Then WorkOrderType = "Paint/Stain"

                        ' The work order type is always written to the common assembly, with the
                        ' default value when neither the windowset nor the paint/stain check
                        ' changed it.
                        AddNewAssembyInstruction(CommonInstructions, "Work Order Type", WorkOrderType)

                        ' The assembly-level container type ends up as the last non-"UNKNOWN"
                        ' value found across the parts. For example, parts with owners "A", none
                        ' and "B" give "B". With no parts it stays "UNKNOWN".
                        Dim ContainerType As String = "UNKNOWN"

                        ' Add container instructions to the parts
                        For Each P As MultilevelBomPart In SpecialOrderHardware.Parts
                            Dim ContainerType2 As String = "UNKNOWN"
                            ' Each part's ID is looked up in the item master, so IDs changed by
                            ' the vendor-part loop are looked up under their new value.
                            Dim Data As DataTable = BOM_GetFieldsFromItemMasters(LibraryObject, P.ID, "OwnerName")
                            If Not Data Is Nothing Then
                                For Each Row As DataRow In Data.Rows
                                    If Not Row Is Nothing Then
                                        If Not Row("OwnerName") Is Nothing Then
                                            If Not IsDBNull(Row("OwnerName")) Then
                                                If Row("OwnerName").Length > 0 Then
                                                    ContainerType2 = Row("OwnerName")
                                                    ' Unlike the description lookup earlier, the first
                                                    ' row with a non-empty owner name wins here because
                                                    ' the loop exits right away.
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                            AddNewPartInstruction(P, "Container Type (Trackpoint)", ContainerType2)
                            ' Every part gets its own container instruction, even "UNKNOWN", but
                            ' only known values replace the assembly-level value.
                            If ContainerType2 <> "UNKNOWN" Then ContainerType = ContainerType2
                        Next
                        AddNewAssembyInstruction(CommonInstructions, "Container Type", ContainerType)

                        'Get Special Ship Quantity Instruction Value
                        ' *******************************************
                        Dim SpecialShip As Object = False

                        ' The shipping note is rebuilt for each qualifying window, and the
                        ' special-ship flag is declared outside the loop, so its value carries
                        ' from one window to the next.
                        Dim SpecialShipQuantity As String = ""
                        For ix As Integer = 0 To Common.Windows.Count - 1
                            'Not used for Pour PVC as they are not sold "loose"

                            'Add for 1114K Special instructions
                            If CC_IsStandAloneComponentPartsWstp(Common.Windows(ix)) = True Or CC_IsPartsOnly(Common.Windows(ix)) = True Then
                                ' Only stand-alone weatherstrip or parts-only windows are handled.
                                ' Each such window must have a "Component Parts" group with
                                ' "Quantity" and "Specify Part Length" questions, which are read
                                ' without existence checks.
                                Dim Quantity As Single = 0
                                Dim Size As String
                                Dim Length As Single
                                Quantity = Common.Windows(ix).QuestionGroups("Component Parts").Questions("Quantity").CurrentFloatValue
                                ' A quantity of 1 or more turns the flag on, and a size other than
                                ' inches or lineal feet turns it off again. For example, quantity
                                ' 3 with size "Lineal Feet" keeps it on, while quantity 3 with any
                                ' other size turns it off.
                                If Quantity >= 1 Then
                                    SpecialShip = True
                                End If
                                'Add Instruction Value
                                'Quantity
                                Dim ContainerSizeType As String = CommonConstants.Num2Frac(Quantity)
                                ' The size comes from the backend value and decides both whether
                                ' the note is kept and whether it says inches or feet.
                                Size = GetQuestionCurrentBackEndValue(Common.Windows(ix), "Component Parts", "Size", , "")

                                Length = Common.Windows(ix).QuestionGroups("Component Parts").Questions("Specify Part Length").CurrentFloatValue
                                Dim Cut_Length As String = CommonConstants.Num2Frac(Length)
                                If (Not (Size = "Specify in Inches")) And (Not (Size = "Lineal Feet")) Then
                                    SpecialShip = False
                                End If
                                If Size = "Specify in Inches" Then
                                    ' The note is built from the quantity and length converted to
                                    ' fraction text by Num2Frac. The same length value is labelled
                                    ' inches or feet according to the size.
                                    SpecialShipQuantity = "Note: You will send out a quantity of " & ContainerSizeType & " piece(s): each at  " & Cut_Length & " inches."
                                End If
                                If Size = "Lineal Feet" Then
                                    SpecialShipQuantity = "Note: You will send out a quantity of " & ContainerSizeType & " piece(s): each at  " & Cut_Length & " feet."
                                End If

                                If SpecialShip Then
                                    For Each P As MultilevelBomPart In SpecialOrderHardware.Parts
                                        ' Every part of window 0's component assembly gets the
                                        ' note. With several qualifying windows, each one adds its
                                        ' own "Special Ship Quantity" instruction.
                                        AddNewPartInstruction(P, "Special Ship Quantity", SpecialShipQuantity)
                                    Next
                                End If
                            End If
                        Next
                        '***********************************************
                        'End Get Special Ship Quantity Instruction Value

                        AdditionalLinesBOM(Common)

                        ' The unit-level filter runs for every window, not only window 0, after
                        ' the additional-lines routine has run.
                        For Each dWindow As AWindow In Common.Windows
                            AFilterUnitBOMAssemblies(dWindow)
                        Next

                        ' Work order descriptions are written last, after every part, instruction
                        ' and routing above exists, and the routine receives Common for both
                        ' arguments.
                        WorkOrderDescriptions(Common, Common)

                    End With
                End If

            End If
        End If

    End Sub

End Class
