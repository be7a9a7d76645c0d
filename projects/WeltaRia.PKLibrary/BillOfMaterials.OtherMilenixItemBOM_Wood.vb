' Builds bill-of-materials data for a configured order. Assembly instructions, route codes and
' extra child BOMs are attached to the order's multilevel BOMs. The first routine works on one
' item: it reads the first window's top-level "Unit" BOM and creates a shared "Common
' Instructions" BOM. It copies question answers from the window, its sub-units and the wrapping
' into both BOMs, then picks a route branch and writes the work-order descriptions last. The
' second routine loops over every other-shape window in the order. For each top-level BOM it adds
' division-specific routes, per-workstation lead-time instructions, labels, location, glass and
' paint parts, and then routes any "Glass" child BOMs.
Imports System.Data.SqlClient
Imports WeltaRia.SharedFunctions
Imports TormeVex
Imports WeltaRia.PKLibrary.CSSharedFunctions
Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "Other Milenix Item"
#Region "Other Milenix Item Wood"
    ''' <summary>
    ''' Does nothing unless the first window exists and its first top-level BOM is named "Unit".
    ''' Every later instruction hangs off that UnitBOM and the CommomBOM built here, and most
    ''' question-derived instructions go to both, so the two lists stay in step.
    ''' </summary>
    Private Sub OtherMilenixItemBOM_Wood(ByVal Common As VSACommon)

        If Not Common.Windows(0) Is Nothing Then
            ' The Count check runs first, and AndAlso stops before MultiLevelBOM(0) is read when
            ' the list is empty.
            If Common.Windows(0).MultiLevelBOM.Count > 0 AndAlso Common.Windows(0).MultiLevelBOM(0).Name = "Unit" Then
                Dim UnitBOM As MultilevelBom = Common.Windows(0).MultiLevelBOM(0)

                'Common Instructions
                Dim CommomBOM As MultilevelBom = New MultilevelBom("Common Instructions", 1)
                CommomBOM.Description = "Common Instructions"
                ' These six fixed instructions open the common list in this order. Only "Container
                ' Type" varies, taking the order's CategoryCode.
                Me.AddNewAssembyInstruction(CommomBOM, "Assembly Description", "Common Instructions")
                Me.AddNewAssembyInstruction(CommomBOM, "Production Line", "Other Milenix Item")
                Me.AddNewAssembyInstruction(CommomBOM, "Mac-Pac Order Base Line Number", "N/A")
                Me.AddNewAssembyInstruction(CommomBOM, "Container Type", Common.CategoryCode)
                Me.AddNewAssembyInstruction(CommomBOM, "Loose", "Order Loose")
                Me.AddNewAssembyInstruction(CommomBOM, "1016W - Shipping Label", "Other Milenix Item")
                ' The common BOM is added to the order's list before it is filled, and the
                ' instructions below are added afterwards through the same variable.
                Common.MultiLevelBOM.Add(CommomBOM)


                ' Starts from the series name and appends " - " plus the "Item Description" text
                ' only when both the "Item" group and that question exist. For example, series "S"
                ' with description "D" gives "S - D", and without the question it stays "S".
                Dim ItemDescription As String = Common.Windows(0).SeriesName
                If Not Common.Windows(0).QuestionGroups("Item") Is Nothing AndAlso Not Common.Windows(0).QuestionGroups("Item").Questions("Item Description") Is Nothing Then
                    ItemDescription = ItemDescription & " - " & Common.Windows(0).QuestionGroups("Item").Questions("Item Description").CurrentStringValue
                End If

                Dim QAAssemblyInstruction As MultilevelBomInstruction
                ' The QA unit type goes only to the common list, not to UnitBOM.
                QAAssemblyInstruction = New MultilevelBomInstruction("QA Unit Type", ItemDescription)
                CommomBOM.Instructions.Add(QAAssemblyInstruction)


                Dim ProductAssemblyInstruction As MultilevelBomInstruction
                ProductAssemblyInstruction = New MultilevelBomInstruction("Product", "Other Milenix Item")

                ' Product, Work Center, Series and Product Sequence go only to UnitBOM, ahead of
                ' any question-derived instructions.
                UnitBOM.Instructions.Add(ProductAssemblyInstruction)

                Dim WorkCenterAssemblyInstruction As MultilevelBomInstruction
                WorkCenterAssemblyInstruction = New MultilevelBomInstruction("Work Center", "Custom Items")

                UnitBOM.Instructions.Add(WorkCenterAssemblyInstruction)

                Dim SeriesTypeInstruction As MultilevelBomInstruction
                SeriesTypeInstruction = New MultilevelBomInstruction("Series", Common.Windows(0).SeriesName.ToString)

                UnitBOM.Instructions.Add(SeriesTypeInstruction)

                Me.AddNewAssembyInstruction(UnitBOM, "Product Sequence", "Other Milenix Item")

                ' Walks every question of every group on the first window. Groups other than
                ' "Internal Use" take only visible questions. "Internal Use" groups take questions
                ' whatever their visibility, and text answers there are added only when non-empty.
                For Each QuestionGroupInWindow As QuestionGroup In Common.Windows(0).QuestionGroups
                    For Each QuestionInQuestionGroup As Question In QuestionGroupInWindow.Questions
                        If Not QuestionGroupInWindow.BackendName = "Internal Use" Then
                            ' A question with a chosen answer uses the answer's DisplayName. The
                            ' Text and Numeric branches below are reached only when CurrentAnswer
                            ' is Nothing.
                            If Not QuestionInQuestionGroup.CurrentAnswer Is Nothing And QuestionInQuestionGroup.Visible Then
                                Dim QuestionDescription As String = QuestionInQuestionGroup.DisplayName
                                Dim AssemblyInstruction As MultilevelBomInstruction
                                AssemblyInstruction = New MultilevelBomInstruction(QuestionInQuestionGroup.DisplayName, QuestionInQuestionGroup.CurrentAnswer.DisplayName)
                                UnitBOM.Instructions.Add(AssemblyInstruction)
                                CommomBOM.Instructions.Add(AssemblyInstruction)

                            ElseIf QuestionInQuestionGroup.Visible And QuestionInQuestionGroup.QuestionType = QuestionTypes.Text Then
                                Dim QuestionDescription As String = QuestionInQuestionGroup.DisplayName

                                Dim AssemblyInstruction As MultilevelBomInstruction
                                AssemblyInstruction = New MultilevelBomInstruction(QuestionInQuestionGroup.DisplayName, QuestionInQuestionGroup.CurrentStringValue)
                                UnitBOM.Instructions.Add(AssemblyInstruction)
                                CommomBOM.Instructions.Add(AssemblyInstruction)

                            ElseIf QuestionInQuestionGroup.Visible And QuestionInQuestionGroup.QuestionType = QuestionTypes.Numeric Then
                                Dim QuestionDescription As String = QuestionInQuestionGroup.DisplayName

                                Dim AssemblyInstruction As MultilevelBomInstruction
                                ' Numeric answers are written twice: once as the raw float, and
                                ' once under the name plus " (Fractional Inches)".
                                AssemblyInstruction = New MultilevelBomInstruction(QuestionInQuestionGroup.DisplayName, QuestionInQuestionGroup.CurrentFloatValue)
                                UnitBOM.Instructions.Add(AssemblyInstruction)
                                CommomBOM.Instructions.Add(AssemblyInstruction)

                                ' Display names containing "(Days)", such as "Item Lead Time
                                ' (Days)", get no fractional-inch line, because they hold a day
                                ' count. This exclusion exists only in this branch; the "Internal
                                ' Use", sub-unit and wrapping branches add the fractional line for
                                ' every numeric question.
                                If IsNumeric(QuestionInQuestionGroup.CurrentFloatValue) And Not QuestionInQuestionGroup.DisplayName.Contains("(Days)") Then

                                    ' The step 0.015625 is 1/64 and the rounding is to the nearest
                                    ' step. A value of 2.51 is 160.64 sixty-fourths, so it lands
                                    ' on 161/64. A double-quote character is appended as the inch
                                    ' mark.
                                    Dim QuestionAnswerValue As String = GeneralMath.ConvertDecimalToFraction(QuestionInQuestionGroup.CurrentFloatValue, 0.015625F, GeneralMath.RoundDirection.Nearest) & """"

                                    Dim AssemblyInstruction2 As MultilevelBomInstruction
                                    AssemblyInstruction2 = New MultilevelBomInstruction(QuestionInQuestionGroup.DisplayName & " (Fractional Inches)", QuestionAnswerValue)
                                    UnitBOM.Instructions.Add(AssemblyInstruction2)

                                    CommomBOM.Instructions.Add(AssemblyInstruction2)

                                End If

                            End If
                        ElseIf QuestionGroupInWindow.BackendName = "Internal Use" Then
                            ' Questions in "Internal Use" groups are added even when hidden. An
                            ' answered question wins over the Text and Numeric branches, as in the
                            ' visible-group branch.
                            If Not QuestionInQuestionGroup.CurrentAnswer Is Nothing Then
                                Dim QuestionDescription As String = QuestionInQuestionGroup.DisplayName

                                Dim AssemblyInstruction As MultilevelBomInstruction
                                AssemblyInstruction = New MultilevelBomInstruction(QuestionInQuestionGroup.DisplayName, QuestionInQuestionGroup.CurrentAnswer.DisplayName)
                                UnitBOM.Instructions.Add(AssemblyInstruction)
                                CommomBOM.Instructions.Add(AssemblyInstruction)

                            ElseIf QuestionInQuestionGroup.QuestionType = QuestionTypes.Text Then
                                Dim QuestionDescription As String = QuestionInQuestionGroup.DisplayName
                                ' Blank internal text answers are skipped, so no empty instruction
                                ' appears for them.
                                If QuestionInQuestionGroup.CurrentStringValue <> "" Then

                                    Dim AssemblyInstruction As MultilevelBomInstruction
                                    AssemblyInstruction = New MultilevelBomInstruction(QuestionInQuestionGroup.DisplayName, QuestionInQuestionGroup.CurrentStringValue)
                                    UnitBOM.Instructions.Add(AssemblyInstruction)
                                    CommomBOM.Instructions.Add(AssemblyInstruction)

                                End If

                            ElseIf QuestionInQuestionGroup.QuestionType = QuestionTypes.Numeric Then
                                Dim QuestionDescription As String = QuestionInQuestionGroup.DisplayName
                                Dim AssemblyInstruction As MultilevelBomInstruction
                                AssemblyInstruction = New MultilevelBomInstruction(QuestionInQuestionGroup.DisplayName, QuestionInQuestionGroup.CurrentFloatValue)
                                UnitBOM.Instructions.Add(AssemblyInstruction)
                                CommomBOM.Instructions.Add(AssemblyInstruction)
                                ' Internal numeric questions also get the 1/64-inch fractional
                                ' line, with no "(Days)" filter.
                                If IsNumeric(QuestionInQuestionGroup.CurrentFloatValue) Then

                                    Dim QuestionAnswerValue As String = GeneralMath.ConvertDecimalToFraction(QuestionInQuestionGroup.CurrentFloatValue, 0.015625F, GeneralMath.RoundDirection.Nearest) & """"

                                    Dim AssemblyInstruction2 As MultilevelBomInstruction
                                    AssemblyInstruction2 = New MultilevelBomInstruction(QuestionInQuestionGroup.DisplayName & " (Fractional Inches)", QuestionAnswerValue)
                                    UnitBOM.Instructions.Add(AssemblyInstruction2)

                                    CommomBOM.Instructions.Add(AssemblyInstruction2)

                                End If

                            End If
                        End If
                    Next
                Next

                ' For sub-units, only "Internal Use" groups are read, and all their other groups
                ' are skipped. Within those groups the answered, text and numeric rules match the
                ' first window's internal branch.
                For Each Unit As AWindow In Common.Windows(0).SubUnits
                    For Each QuestionGroupInWindow As QuestionGroup In Unit.QuestionGroups
                        For Each QuestionInQuestionGroup As Question In QuestionGroupInWindow.Questions
                            If QuestionGroupInWindow.BackendName = "Internal Use" Then
                                If Not QuestionInQuestionGroup.CurrentAnswer Is Nothing Then
                                    Dim QuestionDescription As String = QuestionInQuestionGroup.DisplayName

                                    Dim AssemblyInstruction As MultilevelBomInstruction
                                    AssemblyInstruction = New MultilevelBomInstruction(QuestionInQuestionGroup.DisplayName, QuestionInQuestionGroup.CurrentAnswer.DisplayName)
                                    UnitBOM.Instructions.Add(AssemblyInstruction)
                                    CommomBOM.Instructions.Add(AssemblyInstruction)

                                ElseIf QuestionInQuestionGroup.QuestionType = QuestionTypes.Text Then
                                    Dim QuestionDescription As String = QuestionInQuestionGroup.DisplayName
                                    If QuestionInQuestionGroup.CurrentStringValue <> "" Then

                                        Dim AssemblyInstruction As MultilevelBomInstruction
                                        AssemblyInstruction = New MultilevelBomInstruction(QuestionInQuestionGroup.DisplayName, QuestionInQuestionGroup.CurrentStringValue)
                                        UnitBOM.Instructions.Add(AssemblyInstruction)
                                        CommomBOM.Instructions.Add(AssemblyInstruction)

                                    End If

                                ElseIf QuestionInQuestionGroup.QuestionType = QuestionTypes.Numeric Then
                                    Dim QuestionDescription As String = QuestionInQuestionGroup.DisplayName
                                    Dim AssemblyInstruction As MultilevelBomInstruction
                                    AssemblyInstruction = New MultilevelBomInstruction(QuestionInQuestionGroup.DisplayName, QuestionInQuestionGroup.CurrentFloatValue)
                                    UnitBOM.Instructions.Add(AssemblyInstruction)
                                    CommomBOM.Instructions.Add(AssemblyInstruction)
                                    If IsNumeric(QuestionInQuestionGroup.CurrentFloatValue) Then

                                        Dim QuestionAnswerValue As String = GeneralMath.ConvertDecimalToFraction(QuestionInQuestionGroup.CurrentFloatValue, 0.015625F, GeneralMath.RoundDirection.Nearest) & """"

                                        Dim AssemblyInstruction2 As MultilevelBomInstruction
                                        AssemblyInstruction2 = New MultilevelBomInstruction(QuestionInQuestionGroup.DisplayName & " (Fractional Inches)", QuestionAnswerValue)
                                        UnitBOM.Instructions.Add(AssemblyInstruction2)

                                        CommomBOM.Instructions.Add(AssemblyInstruction2)
                                    End If

                                End If

                            End If
                        Next

                    Next

                Next

                ' The comment-room value becomes a "Label" instruction on both lists. It is
                ' skipped when it is "None Assigned" or empty.
                Dim CommentRoom As String = Common.CommentRoomField.ToString
                If Not CommentRoom = "None Assigned" And Not CommentRoom = "" Then
                    Dim LabelInstruction As MultilevelBomInstruction
                    LabelInstruction = New MultilevelBomInstruction("Label", CommentRoom)
                    UnitBOM.Instructions.Add(LabelInstruction)
                    CommomBOM.Instructions.Add(LabelInstruction)
                End If

                ' Wrapping-level question groups follow the visible-only rules of the first
                ' window's non-internal branch. They are checked for visibility in every group,
                ' with no "Internal Use" exception.
                For Each QuestionGroupInWrapping As QuestionGroup In Common.WrappingQuestionGroups
                    For Each QuestionInQuestionGroup As Question In QuestionGroupInWrapping.Questions
                        If Not QuestionInQuestionGroup.CurrentAnswer Is Nothing And QuestionInQuestionGroup.Visible Then
                            Dim QuestionDescription As String = QuestionInQuestionGroup.DisplayName

                            Dim AssemblyInstruction As MultilevelBomInstruction
                            AssemblyInstruction = New MultilevelBomInstruction(QuestionInQuestionGroup.DisplayName, QuestionInQuestionGroup.CurrentAnswer.DisplayName)
                            UnitBOM.Instructions.Add(AssemblyInstruction)
                            CommomBOM.Instructions.Add(AssemblyInstruction)

                        ElseIf QuestionInQuestionGroup.Visible And QuestionInQuestionGroup.QuestionType = QuestionTypes.Text Then
                            Dim QuestionDescription As String = QuestionInQuestionGroup.DisplayName

                            Dim AssemblyInstruction As MultilevelBomInstruction
                            AssemblyInstruction = New MultilevelBomInstruction(QuestionInQuestionGroup.DisplayName, QuestionInQuestionGroup.CurrentStringValue)
                            UnitBOM.Instructions.Add(AssemblyInstruction)
                            CommomBOM.Instructions.Add(AssemblyInstruction)

                        ElseIf QuestionInQuestionGroup.Visible And QuestionInQuestionGroup.QuestionType = QuestionTypes.Numeric Then
                            Dim QuestionDescription As String = QuestionInQuestionGroup.DisplayName

                            Dim AssemblyInstruction As MultilevelBomInstruction
                            AssemblyInstruction = New MultilevelBomInstruction(QuestionInQuestionGroup.DisplayName, QuestionInQuestionGroup.CurrentFloatValue)
                            UnitBOM.Instructions.Add(AssemblyInstruction)
                            CommomBOM.Instructions.Add(AssemblyInstruction)
                            ' Unlike the first window's loop, this branch has no "(Days)"
                            ' exclusion, so every visible numeric wrapping question also gets a
                            ' fractional-inch line.
                            If IsNumeric(QuestionInQuestionGroup.CurrentFloatValue) Then

                                Dim QuestionAnswerValue As String = GeneralMath.ConvertDecimalToFraction(QuestionInQuestionGroup.CurrentFloatValue, 0.015625F, GeneralMath.RoundDirection.Nearest) & """"

                                Dim AssemblyInstruction2 As MultilevelBomInstruction
                                AssemblyInstruction2 = New MultilevelBomInstruction(QuestionInQuestionGroup.DisplayName & " (Fractional Inches)", QuestionAnswerValue)
                                UnitBOM.Instructions.Add(AssemblyInstruction2)

                                CommomBOM.Instructions.Add(AssemblyInstruction2)
                            End If

                        End If
                    Next
                Next

                Dim ItemLeadTime As Single = 0

                If Not Common.Windows(0).QuestionGroups("Item") Is Nothing AndAlso Not Common.Windows(0).QuestionGroups("Item").Questions("Item Lead Time (Days)") Is Nothing Then
                    ItemLeadTime = Common.Windows(0).QuestionGroups("Item").Questions("Item Lead Time (Days)").CurrentFloatValue
                End If

                ' Runs before UnitBOM.Routing is read and before the route-exists checks below, so
                ' any routes this call places on the unit are seen by those checks.
                AddComponentPartPackagingScheduleAndRoutings(Common, Common)

                ' Route codes are added through this reference. The branch below decides which
                ' master route the unit gets.
                Dim RouteCollection As ArrayList = UnitBOM.Routing

                ' Three branches. Units for which CC_IsVivante and CC_IsVistaLuxeAL are both false
                ' get the Bradedor packaging route. VistaLuxe AL units get their own master route
                ' and releasing view. The Else branch is reached only when CC_IsVivante is true
                ' and CC_IsVistaLuxeAL is false, and it routes to Fort Collins.
                If Not CC_IsVivante(CType(Common.Windows(0), Window)) And Not CC_IsVistaLuxeAL(CType(Common.Windows(0), Window)) Then
                    ' The packaging route and its lead time, releasing view and packaging
                    ' instructions are added only if that route is not already on the unit. A
                    ' second pass therefore adds no duplicates.
                    If Not BOM_CheckRouteCodeExist(UnitBOM, "Bradedor Components Packaging") Then
                        BOM_AddRouteCodes(RouteCollection, "Bradedor Components Packaging", 79, 0, 0)
                        ' Lead time is 11 when the unit also carries the Bradedor Displays route,
                        ' and 1 otherwise.
                        If BOM_CheckRouteCodeExist(UnitBOM, "Bradedor Displays") Then
                            AddNewAssembyInstruction(UnitBOM, "Leadtime Bradedor Components Packaging", 11)
                        Else
                            AddNewAssembyInstruction(UnitBOM, "Leadtime Bradedor Components Packaging", 1)
                        End If

                        ' The releasing view and the packaging instruction go on UnitBOM, and the
                        ' packaging instruction is also repeated on the common list.
                        AddNewAssembyInstruction(UnitBOM, "Releasing View", "2070W - Packaging")
                        AddNewAssembyInstruction(UnitBOM, "2070W - Packaging", "Other Milenix Item")
                        Me.AddNewAssembyInstruction(CommomBOM, "2070W - Packaging", "Other Milenix Item")
                    End If

                ElseIf CC_IsVistaLuxeAL(CType(Common.Windows(0), Window)) Then
                    ' This branch adds a master route with code 1000176. It also sets the same
                    ' releasing view on both the unit and the common list.
                    BOM_AddRouteCodes(RouteCollection, "Bradedor VistaLuxe AL Master", 1000176, 0, 0)
                    AddNewAssembyInstruction(UnitBOM, "Releasing View", "2197W - VistaLuxe AL Releasing View")
                    Me.AddNewAssembyInstruction(CommomBOM, "Releasing View", "2197W - VistaLuxe AL Releasing View")
                Else
                    ' The last branch adds a master route with code 132 and a lead-time
                    ' instruction of 1 on the unit only. It adds no releasing view.
                    BOM_AddRouteCodes(RouteCollection, "Fort Collins Master", 132, 0, 0)
                    AddNewAssembyInstruction(UnitBOM, "Leadtime Fort Collins Master", 1)
                End If

                ' "Work Order Type" is the last instruction added to the common list, after every
                ' route branch.
                Me.AddNewAssembyInstruction(CommomBOM, "Work Order Type", "Other Milenix Item")

                ' Runs after all instructions and routes above are in place.
                WorkOrderDescriptions(Common, Common)

            End If
        End If

    End Sub

#End Region

#Region "Other Milenix Item Vinyl"

    ''' <summary>
    ''' Handles only windows that CC_IsOtherShape accepts. Each top-level BOM of such a window is
    ''' processed independently, so a window with several BOMs gets every instruction once per BOM.
    ''' VinylDivision, taken from the first window, selects the route and production-line branches
    ''' for all windows.
    ''' </summary>
    Private Sub OtherShapeBOM(ByVal Common As VSACommon)
        Dim VinylDivision As Boolean = CC_IsVinyl(CType(Common.Windows(0), Window))
        Dim Wrapping As VSAWrapping = CType(Common.Windows(0).ParentWrapping, VSAWrapping)

        Dim lineWindow As AWindow
        Dim GroupName As String = "Casing-Jambs-Trim"
        Dim QuestionName As String = "Display Unit"
        Dim doDevelopmentError As Boolean = True
        Dim ErrMsg As String = ""

        ' The category code is read once from the wrapping's "Casing-Jambs-Trim" / "Display Unit"
        ' question. It is reused for every window to decide whether display routes are added.
        Dim CategoryCode As String = GetQuestionCurrentBackEndValue(Wrapping, GroupName, QuestionName, doDevelopmentError, ErrMsg)

        ' The first window's series name is used later to choose the glass route for every
        ' window's "Glass" BOMs.
        Dim SeriesName As String = Common.Windows(0).SeriesName

        'Package Instructions
        Dim PackageBomInstruction As MultilevelBomInstruction
        Dim ProductionLine As String
        Dim HardwareList As MultilevelBomList
        Dim pbdParameters() As Object
        Dim params() As Object

        Dim RouteCollection As ArrayList
        Dim UnitBom As MultilevelBom
        Dim ProductSeqCodeFrame As String
        Dim UnitProductType As String
        Dim strUnitLocation As String
        Dim strUnitLocation_Name As String
        Dim workstation As CommonLibrary.Scheduling.Workstation
        Dim WrkCntrParams() As Object

        Dim IsNonRadSet As Boolean = False

        For Each lineWindow In Common.Windows
            If Not CC_IsOtherShape(lineWindow) Then
                IsNonRadSet = True
            End If
        Next


        ' Only other-shape windows are processed, and other windows get nothing from this routine.
        For Each lineWindow In Common.Windows
            If CC_IsOtherShape(lineWindow) Then

                Dim TSReleasing As String = "2066W - Radius and Direct Sets"
                For Each mainBOM As MultilevelBom In lineWindow.MultiLevelBOM
                    ' RouteCollection is reassigned for each BOM, so route codes below go onto the
                    ' current BOM's routing.
                    RouteCollection = mainBOM.Routing

                    ' The vinyl branch adds a door or window route, chosen by CC_IsExteriorDoor,
                    ' plus a specials final-assembly route. The other branch adds one master route
                    ' and a shipping-label instruction. Both branches add a display route when the
                    ' category is "Tabletop Display" or "Wall Display".
                    If VinylDivision Then
                        If CC_IsExteriorDoor(lineWindow) Then
                            BOM_AddRouteCodes(RouteCollection, "Manawa Door", 1000180, 0, 0)
                        Else
                            BOM_AddRouteCodes(RouteCollection, "Manawa Windows", 1000177, 0, 0)
                        End If
                        BOM_AddRouteCodes(RouteCollection, "Manawa Specials Final Asmy", 73, 0, 0)
                        If CategoryCode = "Tabletop Display" Or CategoryCode = "Wall Display" Then
                            BOM_AddRouteCodes(RouteCollection, "Manawa Displays", 155, 0, 0)
                        End If
                    Else
                        BOM_AddRouteCodes(RouteCollection, "Bradedor Radius and Direct Set Master", 90, 0, 0)
                        AddNewAssembyInstruction(mainBOM, "1016W - Shipping Label", TSReleasing)
                        If CategoryCode = "Tabletop Display" Or CategoryCode = "Wall Display" Then
                            BOM_AddRouteCodes(RouteCollection, "Bradedor Displays", 146, 0, 0)
                        End If
                    End If


                    'Area Leadtime Changes
                    WrkCntrParams = New Object() {Common, lineWindow, mainBOM, Nothing}

                    ' Runs after the route codes are added, so each workstation on the routing,
                    ' including those just added, is passed to the library function. The parameter
                    ' array is shared, and only slot 3 changes per call, taking the workstation's
                    ' Description.
                    For Each workstation In RouteCollection
                        WrkCntrParams(3) = workstation.Description
                        ' Calls library class function 1029 by class and method name with {Common,
                        ' window, BOM, workstation description}. Its return value is not used.
                        CType(Me, VSAPKLibrary).LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddLeadTimeRoutingInstructionsToAssemblies", WrkCntrParams)
                    Next

                    'Add performance labels instruction = "Unit"
                    AddNewAssembyInstruction(mainBOM, "1358K - Performance Labels", "Unit")
                    AddNewAssembyInstruction(mainBOM, "1002K - NFRC Labels", "Unit")

                    Dim FSCString As String = ""

                    ' The label text is built with a leading ", " and trimmed afterwards. With FSC
                    ' "Yes" it gives "FSC, Proposition 65 Warning", and otherwise "Proposition 65
                    ' Warning". The second part is always appended, so the trim always runs.
                    If GetQuestionCurrentBackEndValue(lineWindow, "Species-Finish-Color", "FSC Unit", True, ErrMsg) = "Yes" Then
                        FSCString = ", FSC"
                    End If
                    FSCString = FSCString & ", Proposition 65 Warning"

                    If FSCString.StartsWith(", ") Then
                        FSCString = FSCString.Remove(0, 2)
                    End If

                    ' The package instruction text is "For Printing: " followed by the trimmed
                    ' list.
                    PackageBomInstruction = New MultilevelBomInstruction("1007K - FSC, Marketing, Miscellaneous Information", "For Printing: " & FSCString)

                    mainBOM.Instructions.Add(PackageBomInstruction)

                    ' Select Case True runs the first case whose expression is True. Wood passes
                    ' the window plus "Unit", while vinyl passes only the window, to differently
                    ' named library functions.
                    Select Case True
                        Case Not VinylDivision
                            pbdParameters = New Object() {lineWindow, "Unit"}
                            ProductionLine = CType(CType(Me, VSAPKLibrary).LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Units_Wood", pbdParameters), String)

                        Case Else
                            params = New Object() {lineWindow}
                            ProductionLine = CType(CType(Me, VSAPKLibrary).LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Units_Vinyl", params), String)

                    End Select


                    ' The same production-line string is written as both "Production Line" and
                    ' "Work Center".
                    Me.AddNewAssembyInstruction(mainBOM, "Production Line", ProductionLine)
                    Me.AddNewAssembyInstruction(mainBOM, "Work Center", ProductionLine)

                    ProductSeqCodeFrame = CustomString("ReturnProductSequenceCodeFrame", Common, CType(lineWindow, Window))
                    Me.AddNewAssembyInstruction(mainBOM, "Product Sequence", ProductSeqCodeFrame)

                    ' The product-type lookup is passed Nothing for Common and gets only the
                    ' window.
                    UnitProductType = CustomString("ReturnCreatedProductType", CType(Nothing, VSACommon), CType(lineWindow, Window))
                    Me.AddNewAssembyInstruction(mainBOM, "Product Type", UnitProductType)

                    ' The same helper is called twice with different keys: "Location ID" for the
                    ' ID instruction and "Location Name" for the name.
                    strUnitLocation = BOM_GetUnitLocationDescription(Common, lineWindow, mainBOM, "Location ID")
                    Me.AddNewAssembyInstruction(mainBOM, "Unit Location ID", strUnitLocation)

                    'Location Name
                    strUnitLocation_Name = BOM_GetUnitLocationDescription(Common, lineWindow, mainBOM, "Location Name")
                    Me.AddNewAssembyInstruction(mainBOM, "Unit Location", strUnitLocation_Name)

                    Me.AddNewAssembyInstruction(mainBOM, "Releasing View", TSReleasing)

                    'Glass
                    Dim glass_type As String
                    ' Collects the "Glass Type" value of each sub-unit whose name contains
                    ' "Glass", each followed by ", ". Two sub-units with types "A" and "B" give
                    ' "A, B, ", which the trim below turns into "A, B".
                    Dim GlassTypeList As String = ""

                    For Each subUnit As ParadigmPlus.Window In lineWindow.SubUnits
                        If subUnit.SubUnitName.Contains("Glass") Then
                            glass_type = GetQuestionCurrentBackEndValue(subUnit, "Glass", "Glass Type", True, ErrMsg)
                            GlassTypeList = GlassTypeList & glass_type & ", "
                        End If
                    Next

                    ' With no glass sub-units the list stays empty, and a "Glass Type" instruction
                    ' with an empty value is still added.
                    If GlassTypeList.EndsWith(", ") Then
                        GlassTypeList = GlassTypeList.Remove(GlassTypeList.Length - 2, 2)
                    End If

                    AddNewAssembyInstruction(mainBOM, "Glass Type", GlassTypeList)

                    HardwareList = New MultilevelBomList
                    ' Glass assemblies are created here, so the "Glass" routing loop at the end of
                    ' the BOM loop can find them.
                    CreateGlassAssemblies(lineWindow, mainBOM, HardwareList)

                    ' Vinyl passes the window as well as the BOM to its special-order routine, and
                    ' wood passes only the BOM.
                    If VinylDivision Then
                        AddSpecialOrderAssemblyInstructions_Vinyl(mainBOM, lineWindow)
                    Else
                        AddSpecialOrderAssemblyInstructions(mainBOM)
                    End If

                    ' "Unit Type" decides which paint parts are created. Frame parts are added for
                    ' "Complete Unit", "Frame Only" or an empty value, and sash parts are added
                    ' either for non-direct-set windows or when the type is "Sash Only".
                    Dim val As String = GetQuestionCurrentBackEndValue(lineWindow, "Unit", "Unit Type", True, ErrMsg)

                    ' A two-slot array is reused by both paint calls: slot 0 is the window and
                    ' slot 1 is the BOM that receives the parts.
                    params = New Object(1) {}

                    If val = "Complete Unit" Or val = "Frame Only" Or val = "" Then
                        params(0) = lineWindow
                        params(1) = mainBOM

                        ' Library function 1026 adds paint parts straight to the unit's main BOM.
                        CType(Me, VSAPKLibrary).LibraryObject.RunPKLibraryClassFunction(1026, "BillOfMaterials_Frame_Sash", "CreateBOMParts_Paint", params)
                    End If

                    If Not CC_IsDirectSet(lineWindow) Or val = "Sash Only" Then
                        ' A new "Sash" BOM collects the sash paint parts. It is attached to the
                        ' main BOM only if the call added at least one part, so empty sash BOMs
                        ' never appear.
                        Dim sashBOM As CommonLibrary.MultilevelBom = New MultilevelBom("Sash", 1)
                        params(0) = lineWindow
                        params(1) = sashBOM

                        CType(Me, VSAPKLibrary).LibraryObject.RunPKLibraryClassFunction(1026, "BillOfMaterials_Frame_Sash", "CreateBOMParts_Paint", params)
                        If sashBOM.Parts.Count > 0 Then mainBOM.Add(sashBOM)
                    End If


                    ' Only child BOMs named "Glass" that are present at this point get a route, so
                    ' this loop stays after CreateGlassAssemblies and the paint calls. Vinyl
                    ' "Teutonic Series" and "Forgent Series" use Manawa Glass 2, and wood glass
                    ' always uses Bradedor Glass.
                    For Each bom As MultilevelBom In mainBOM
                        If bom.Name = "Glass" Then
                            RouteCollection = bom.Routing
                            If VinylDivision Then
                                If SeriesName <> "Teutonic Series" And SeriesName <> "Forgent Series" Then
                                    BOM_AddRouteCodes(RouteCollection, "Manawa Glass", 43, 0, 0)
                                Else
                                    BOM_AddRouteCodes(RouteCollection, "Manawa Glass 2", 183, 0, 0)
                                End If
                            Else
                                BOM_AddRouteCodes(RouteCollection, "Bradedor Glass", 72, 0, 0)
                            End If

                        End If

                    Next

                Next

            End If
        Next
    End Sub
#End Region
#End Region

End Class
