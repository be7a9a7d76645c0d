' Turns a configured window into manufacturing bill-of-materials entries for marketing,
' order-processing and field-service items. CreateMarketingBOM finds the window's Unit assembly
' and copies visible question answers into it and into a new child assembly (RMA, Reship or
' Marketing Item). It then attaches parts, work-center instructions and routing to that child.
' CreateCommonBOM builds a shared Common Instructions assembly from the first window of the common
' object, covering export data, the quote's project number and a work order description, and for
' marketing tools it requests planning-schedule routing. Both methods pick their section from the
' windowset tree ID, and CreateMarketingBOM gets its workstations from AddRouteCodesToAssembly.
Imports System
Imports System.Text
Imports System.Collections
Imports System.Data
Imports System.Data.OleDb
Imports System.Security.AccessControl
Imports System.Windows.Forms
Imports WeltaRia
Imports WeltaRia.Core
Imports WeltaRia.UserInterface
Imports WeltaRia.DataAccessInterface
Imports generated = WeltaRia.PKLibrary.GeneratedScript_BillOfMaterials
Imports TormeVex

Public Class BillOfMaterials : Inherits generated


    ''' <summary>
    ''' Appends an Export Code and an Export Description instruction to every entry of the common
    ''' multilevel BOM. The custom string is requested with the first window on every pass, so it
    ''' does not vary with nIndex and all entries receive the same pair of values.
    ''' </summary>
    Private Sub AddAssemblyInstructions(ByVal Common As VSACommon)
        ' The collection is cast to ArrayList only to read Count; entries are then reached through
        ' Item by index.
        For nIndex As Integer = 0 To CType(Common.MultiLevelBOM, ArrayList).Count - 1
            Dim exportCodeInfo As CommonLibrary.MultilevelBomInstruction
            Dim exportDescriptionInfo As CommonLibrary.MultilevelBomInstruction
            ' The custom string is expected in the form code|description.
            Dim strCustomInstructions As String = CSSharedFunctions.CustomString("ReturnExportCode", Common, Common.Windows(0))
            Dim strExportCode As String = ""
            Dim strExportDescription As String = ""
            Dim strArray() As String
            ' For "A|B" the split gives two parts, so the code is A and the description is B.
            strArray = Split(strCustomInstructions, "|")
            ' Without a separator the array has one element (UBound 0), so both tests fail: a lone
            ' "A" leaves both the code and the description empty.
            If UBound(strArray) > 0 Then strExportCode = strArray(0)
            If UBound(strArray) >= 1 Then strExportDescription = strArray(1)
            ' Both instructions are added even when their values are empty, so every entry always
            ' carries both names.
            exportCodeInfo = New CommonLibrary.MultilevelBomInstruction("Export Code", strExportCode)
            Common.MultiLevelBOM.Item(nIndex).Instructions.Add(exportCodeInfo)
            exportDescriptionInfo = New CommonLibrary.MultilevelBomInstruction("Export Description", strExportDescription)
            Common.MultiLevelBOM.Item(nIndex).Instructions.Add(exportDescriptionInfo)
        Next
    End Sub
    ''' <summary>
    ''' Create Marketing BOM.
    ''' </summary>
    ''' <param name="oWindow">The window.</param>
    Private Sub CreateMarketingBOM(ByVal oWindow As AWindow)
        ' The supplied-by decision is taken once, up front, and is only consulted in the
        ' marketing-item branch near the end.
        Dim bSuppliedByManawa As Boolean
        bSuppliedByManawa = CSSharedFunctions.CC_IsSuppliedByManawa(oWindow)
        Dim bomUnit As CommonLibrary.MultilevelBom = Nothing
        Dim itemName As String = oWindow.ParentWindowset.Name
        Dim strTadaSelection = oWindow.ParentWindowset.TreeID.ToString
        Dim strTadaSection As String = ""
        ' Tree IDs 107, 108 and 109 map to the three section names; any other ID leaves the
        ' section empty, which later falls through to the marketing-item path. CreateCommonBOM
        ' repeats this mapping, so the two must be changed together.
        If strTadaSelection = "107" Then
            strTadaSection = "Marketing and Sales Tools"
        ElseIf strTadaSelection = "108" Then
            strTadaSection = "Order Processing"
        ElseIf strTadaSelection = "109" Then
            strTadaSection = "Field Service"
        End If
        ' Order Processing windows produce a BOM only for the two return-style items; every other
        ' item in that section returns here and leaves the BOM untouched.
        If strTadaSection = "Order Processing" Then
            If itemName = "Return Materials Authorization" Or itemName = "Reship" Then
                'Let it process
            Else
                Exit Sub
            End If
        End If

        ' The loop does not stop on a match, so if several entries are named Unit the last one is
        ' used.
        For nIndex As Integer = 0 To oWindow.MultiLevelBom.Count - 1
            If oWindow.MultiLevelBom.Item(nIndex).Name = "Unit" Then
                bomUnit = oWindow.MultiLevelBom.Item(nIndex)
            End If
        Next

        ' Without a Unit entry there is nothing to attach a child to, so the method returns before
        ' any child assembly is created.
        If bomUnit Is Nothing Then Exit Sub
        bomUnit.PartNumber = "Unit"

        ' Each branch below creates one child assembly, copies every visible answered question
        ' into both the Unit and the child instruction lists (the same instruction object is added
        ' to both), attaches the child under Unit, and adds routing.
        If itemName = "Return Materials Authorization" Then
            Dim bomRMA As New CommonLibrary.MultilevelBom("RMA", 1)
            bomRMA.PartNumber = "RMA"
            ' For each question a selected answer wins and its display name is used; otherwise a
            ' text question gives its string value and a floating-point question its number.
            ' Hidden questions and other question types are skipped.
            For Each questionGroupInfo As WeltaRia.QuestionGroup In oWindow.QuestionGroups
                If questionGroupInfo Is Nothing = False Then
                    Dim strQuestionGroupName As String = questionGroupInfo.Name
                    For Each questionInfo As WeltaRia.Question In questionGroupInfo.Questions
                        If questionInfo.CurrentAnswer Is Nothing = False And questionInfo.Visible = True Then
                            Dim strQuestionName As String = questionInfo.DisplayName
                            Dim instructionInfo As New CommonLibrary.MultilevelBomInstruction(questionInfo.DisplayName, questionInfo.CurrentAnswer.DisplayName)
                            bomUnit.Instructions.Add(instructionInfo)
                            bomRMA.Instructions.Add(instructionInfo)
                        ElseIf questionInfo.Visible = True And questionInfo.QuestionType = WeltaRia.QuestionTypes.Text Then
                            Dim strQuestionName As String = questionInfo.DisplayName
                            ' Line numbers are normalised to a three-digit order part: "7 - 2"
                            ' splits into "7 " and " 2", trims to "7", is padded to "007" and
                            ' becomes "007-2".
                            If strQuestionName = "Original Order Line Number" Then
                                Dim objValue As String = ""
                                Dim strArray() As String
                                strArray = Split(questionInfo.CurrentStringValue, "-")
                                ' The order part is only used when a dash is present; without a
                                ' dash UBound is 0, both tests fail and the instruction value is
                                ' an empty string. Order parts of three or more characters are
                                ' kept unchanged.
                                If UBound(strArray) > 0 Then
                                    objValue = Trim(strArray(0))
                                    If Len(objValue) = 1 Then
                                        objValue = "00" & objValue
                                    ElseIf Len(objValue) = 2 Then
                                        objValue = "0" & objValue
                                    End If
                                End If
                                If UBound(strArray) >= 1 Then
                                    Dim strTempValue As String = Trim(strArray(1))
                                    objValue = objValue & "-" & strTempValue
                                End If
                                Dim instructionInfo As New CommonLibrary.MultilevelBomInstruction(questionInfo.DisplayName, objValue)
                                bomUnit.Instructions.Add(instructionInfo)
                                bomRMA.Instructions.Add(instructionInfo)
                            Else
                                Dim instructionInfo As New CommonLibrary.MultilevelBomInstruction(questionInfo.DisplayName, questionInfo.CurrentStringValue)
                                bomUnit.Instructions.Add(instructionInfo)
                                bomRMA.Instructions.Add(instructionInfo)
                            End If
                        ElseIf questionInfo.Visible = True And questionInfo.QuestionType = WeltaRia.QuestionTypes.FloatingPointNumber Then
                            Dim strQuestionName As String = questionInfo.DisplayName
                            Dim instructionInfo As New CommonLibrary.MultilevelBomInstruction(questionInfo.DisplayName, questionInfo.CurrentFloatValue)
                            bomUnit.Instructions.Add(instructionInfo)
                            bomRMA.Instructions.Add(instructionInfo)
                        End If
                    Next
                End If
            Next
            ' The RMA child is attached only after all instructions are copied; routing is then
            ' added on the same object.
            bomUnit.Add(bomRMA)

            Dim manufacturingBranch As String = ""
            ' The branch is read only from the "Return Materials Authorization" group. Any
            ' value other than exactly "Manawa", including a missing question, routes to
            ' "Bradedor Returns".
            If oWindow.QuestionGroups.Item("Return Materials Authorization") IsNot Nothing AndAlso
                oWindow.QuestionGroups.Item("Return Materials Authorization").Questions.Item("Manufacturing Branch") IsNot Nothing AndAlso
                oWindow.QuestionGroups.Item("Return Materials Authorization").Questions.Item("Manufacturing Branch").CurrentStringValue IsNot Nothing Then
                manufacturingBranch = oWindow.QuestionGroups.Item("Return Materials Authorization").Questions.Item("Manufacturing Branch").CurrentStringValue.ToString()
            End If

            If manufacturingBranch = "Manawa" Then
                bomRMA.Routing.Add(AddRouteCodesToAssembly("Manawa Returns", 1000159, 0, 0))
            Else
                bomRMA.Routing.Add(AddRouteCodesToAssembly("Bradedor Returns", 1000155, 0, 0))
            End If
        ElseIf itemName = "Reship" Then
            ' Reship follows the RMA branch, except that text questions are copied verbatim with
            ' no line-number formatting and the route is fixed.
            Dim bomReship As New CommonLibrary.MultilevelBom("Reship", 1)
            bomReship.PartNumber = "Reship"
            For Each questionGroupInfo As WeltaRia.QuestionGroup In oWindow.QuestionGroups
                If questionGroupInfo Is Nothing = False Then
                    Dim strQuestionGroupName As String = questionGroupInfo.Name
                    For Each questionInfo As WeltaRia.Question In questionGroupInfo.Questions
                        If questionInfo.CurrentAnswer Is Nothing = False And questionInfo.Visible = True Then
                            Dim strQuestionName As String = questionInfo.DisplayName
                            Dim instructionInfo As New CommonLibrary.MultilevelBomInstruction(questionInfo.DisplayName, questionInfo.CurrentAnswer.DisplayName)
                            bomUnit.Instructions.Add(instructionInfo)
                            bomReship.Instructions.Add(instructionInfo)
                        ElseIf questionInfo.Visible = True And questionInfo.QuestionType = WeltaRia.QuestionTypes.Text Then
                            Dim strQuestionName As String = questionInfo.DisplayName
                            Dim instructionInfo As New CommonLibrary.MultilevelBomInstruction(questionInfo.DisplayName, questionInfo.CurrentStringValue)
                            bomUnit.Instructions.Add(instructionInfo)
                            bomReship.Instructions.Add(instructionInfo)
                        ElseIf questionInfo.Visible = True And questionInfo.QuestionType = WeltaRia.QuestionTypes.FloatingPointNumber Then
                            Dim strQuestionName As String = questionInfo.DisplayName
                            Dim instructionInfo As New CommonLibrary.MultilevelBomInstruction(questionInfo.DisplayName, questionInfo.CurrentFloatValue)
                            bomUnit.Instructions.Add(instructionInfo)
                            bomReship.Instructions.Add(instructionInfo)
                        End If
                    Next
                End If
            Next
            bomUnit.Add(bomReship)
            ' Reship orders always route to "Bradedor Returns", whatever branch was answered.
            bomReship.Routing.Add(AddRouteCodesToAssembly("Bradedor Returns", 1000155, 0, 0))
        Else
            ' Every other item, including those from sections with an unknown tree ID, becomes a
            ' Marketing Item child assembly.
            Dim bomMarketingItem As New CommonLibrary.MultilevelBom("Marketing Item", 1)
            bomMarketingItem.PartNumber = "Marketing Item"
            For Each questionGroupInfo As WeltaRia.QuestionGroup In oWindow.QuestionGroups
                If questionGroupInfo Is Nothing = False Then
                    Dim strQuestionGroupName As String = questionGroupInfo.Name
                    For Each questionInfo As WeltaRia.Question In questionGroupInfo.Questions
                        If questionInfo.CurrentAnswer Is Nothing = False And questionInfo.Visible = True Then
                            Dim strQuestionName As String = questionInfo.DisplayName
                            Dim instructionInfo As New CommonLibrary.MultilevelBomInstruction(questionInfo.DisplayName, questionInfo.CurrentAnswer.DisplayName)
                            bomUnit.Instructions.Add(instructionInfo)
                            bomMarketingItem.Instructions.Add(instructionInfo)
                        ElseIf questionInfo.Visible = True And questionInfo.QuestionType = WeltaRia.QuestionTypes.Text Then
                            Dim strQuestionName As String = questionInfo.DisplayName
                            Dim instructionInfo As New CommonLibrary.MultilevelBomInstruction(questionInfo.DisplayName, questionInfo.CurrentStringValue)
                            bomUnit.Instructions.Add(instructionInfo)
                            bomMarketingItem.Instructions.Add(instructionInfo)
                        ElseIf questionInfo.Visible = True And questionInfo.QuestionType = WeltaRia.QuestionTypes.FloatingPointNumber Then
                            Dim strQuestionName As String = questionInfo.DisplayName
                            Dim instructionInfo As New CommonLibrary.MultilevelBomInstruction(questionInfo.DisplayName, questionInfo.CurrentFloatValue)
                            bomUnit.Instructions.Add(instructionInfo)
                            bomMarketingItem.Instructions.Add(instructionInfo)
                        End If
                    Next
                    ' For tree ID 108 the Internal Use group gets a second pass that also takes
                    ' hidden questions. Any selected answer, or any non-empty text, is added
                    ' unless the Unit already holds an instruction of that name, so questions
                    ' already copied in the first pass are not duplicated. Floating-point
                    ' questions are not part of this pass.
                    If oWindow.ParentWindowset.TreeID.ToString = "108" And strQuestionGroupName = "Internal Use" Then
                        For Each questionInfo As WeltaRia.Question In questionGroupInfo.Questions
                            If Not questionInfo.CurrentAnswer Is Nothing Then
                                Dim strQuestionName As String = questionInfo.DisplayName
                                Dim instructionInfo As New CommonLibrary.MultilevelBomInstruction(questionInfo.DisplayName, questionInfo.CurrentAnswer.DisplayName)
                                If bomUnit.Instructions.Item(instructionInfo.Name) Is Nothing Then
                                    bomUnit.Instructions.Add(instructionInfo)
                                    bomMarketingItem.Instructions.Add(instructionInfo)
                                End If
                            ElseIf questionInfo.QuestionType = WeltaRia.QuestionTypes.Text Then
                                If Not questionInfo.CurrentStringValue = "" Then
                                    Dim strQuestionName As String = questionInfo.DisplayName
                                    Dim instructionInfo As New CommonLibrary.MultilevelBomInstruction(questionInfo.DisplayName, questionInfo.CurrentStringValue)
                                    If bomUnit.Instructions.Item(instructionInfo.Name) Is Nothing Then
                                        bomUnit.Instructions.Add(instructionInfo)
                                        bomMarketingItem.Instructions.Add(instructionInfo)
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Next

            bomUnit.Add(bomMarketingItem)

            ' A single part describes the marketing item; its description and ID come from the
            ' back-end values of the Item and Part Number questions on the window's own windowset.
            Dim partInfo As CommonLibrary.MultilevelBomPart = New CommonLibrary.MultilevelBomPart()
            Dim cItemDescription As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, oWindow.ParentWindowset.Name, "Item", True, "")
            Dim cItemBackendValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, oWindow.ParentWindowset.Name, "Part Number", True, "")
            Dim cItemQuantity As String
            partInfo.Value = 1
            ' The Item Quantity value parsed here is overwritten a few lines down by the Quantity
            ' instruction or the default of 1, so it does not reach the part.
            cItemQuantity = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, oWindow.ParentWindowset.Name, "Item Quantity", True, "")
            If IsNumeric(cItemQuantity) Then partInfo.Value = CInt(cItemQuantity)
            Dim iLoops As Single = 1
            ' The part quantity comes from the Quantity instruction copied onto the Unit above; an
            ' absent or empty value leaves it at 1. The string is converted implicitly to Single,
            ' so a non-numeric value raises a conversion error.
            If Not bomUnit.Instructions.Item("Quantity") Is Nothing Then
                If bomUnit.Instructions.Item("Quantity").Value.Length > 0 Then _
                    iLoops = bomUnit.Instructions.Item("Quantity").Value
            End If
            partInfo.Value = iLoops
            partInfo.Description = cItemDescription
            partInfo.ID = cItemBackendValue
            ' The quantity instruction is built from the final part value, so the part and its
            ' instruction always agree.
            Dim quantityInstruction As New CommonLibrary.MultilevelBomInstruction("Quantity", partInfo.Value)
            AddNewPartInstruction(partInfo, "Part Type", partInfo.Description)
            partInfo.Instructions.Add(quantityInstruction)
            bomMarketingItem.Parts.Add(partInfo)

            ' When the supplied-by check is true, both the Unit and the child are routed, each
            ' with a work-center instruction and a lead time of 3. Otherwise the container and
            ' display setup below applies, except to Order Processing and Field Service items,
            ' which get no routing here.
            If bSuppliedByManawa Then
                Dim newWorkstation As CommonLibrary.Scheduling.Workstation = New CommonLibrary.Scheduling.Workstation()
                bomUnit.Routing.Add(AddRouteCodesToAssembly("Manawa Loose Sub Assemblies", 68, 0, 0))
                bomMarketingItem.Routing.Add(AddRouteCodesToAssembly("Manawa Loose", 62, 0, 0))

                Dim instructionAssemblyInfo As New CommonLibrary.MultilevelBomInstruction("Work Center", "Manawa Loose")
                bomMarketingItem.Instructions.Add(instructionAssemblyInfo)
                instructionAssemblyInfo = New CommonLibrary.MultilevelBomInstruction("Work Center", "Manawa Loose Sub Assemblies")
                bomUnit.Instructions.Add(instructionAssemblyInfo)
                instructionAssemblyInfo = New CommonLibrary.MultilevelBomInstruction("Leadtime Manawa Loose", 3)
                bomMarketingItem.Instructions.Add(instructionAssemblyInfo)
                instructionAssemblyInfo = New CommonLibrary.MultilevelBomInstruction("Leadtime Manawa Loose Sub Assemblies", 3)
                bomUnit.Instructions.Add(instructionAssemblyInfo)
            ElseIf Not (strTadaSection = "Order Processing" Or strTadaSection = "Field Service") Then
                AddNewAssembyInstruction(bomMarketingItem, "Product", strTadaSection)

                AddNewAssembyInstruction(bomMarketingItem, "Work Center", "Loose Marketing Items")
                AddNewAssembyInstruction(bomMarketingItem, "Product Sequence", "Shipping")
                AddNewAssembyInstruction(bomMarketingItem, "1072K - Container Label", bomMarketingItem.Name)

                'Marketing and Sales Tools Container Label
                If cItemDescription.Contains("VistaLuxe AL") Or cItemDescription.Contains("VistaLuxe Collection AL") Or cItemDescription.Contains("Vistaluxe AL") Then
                    ' Descriptions containing any of the three spellings of the collection name
                    ' get the collection master route and its releasing view. Contains is
                    ' case-sensitive, so other capitalisations fall through to the displays route.
                    bomMarketingItem.Routing.Add(AddRouteCodesToAssembly("Bradedor VistaLuxe AL Master", 1000176, 0, 0))
                    AddNewAssembyInstruction(bomMarketingItem, "Leadtime Bradedor VistaLuxe AL Master", 1)
                    AddNewAssembyInstruction(bomMarketingItem, "Releasing View", "2197W - VistaLuxe AL Releasing View")
                Else
                    bomMarketingItem.Routing.Add(AddRouteCodesToAssembly("Bradedor Displays", 146, 0, 0))
                    AddNewAssembyInstruction(bomMarketingItem, "Leadtime Bradedor Displays", 1)
                    AddNewAssembyInstruction(bomMarketingItem, "Releasing View", "2001W - Bradedor Displays")
                End If

                ' Both parts-list instructions carry the item description, so the container and
                ' hardware lists show the same text.
                AddNewPartInstruction(partInfo, "1131W - Container Parts List", partInfo.Description)
                AddNewPartInstruction(partInfo, "1130W - Loose Hardware Parts List", partInfo.Description)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Create Common BOM.
    ''' </summary>
    ''' <param name="oCommon">The common.</param>
    Private Sub CreateCommonBOM(ByVal oCommon As AVSACommon)
        ' The Common Instructions assembly is added to the common BOM before it is filled, so the
        ' entry exists even on the Order Processing path that returns early.
        If oCommon Is Nothing Then Exit Sub
        Dim bSuppliedByManawa As Boolean
        Dim strTadaSection As String = ""
        ' Same tree-ID-to-section mapping as in CreateMarketingBOM, read here from the first
        ' window.
        Select Case oCommon.Windows(0).ParentWindowset.TreeID.ToString
            Case "107"
                strTadaSection = "Marketing and Sales Tools"
            Case "108"
                strTadaSection = "Order Processing"
            Case "109"
                strTadaSection = "Field Service"
        End Select
        Dim bomCommonCode As CommonLibrary.MultilevelBom
        bomCommonCode = New CommonLibrary.MultilevelBom("Common Instructions", 1)
        oCommon.MultiLevelBOM.Add(bomCommonCode)
        ' Order Processing gets only a Work Order Description: the windowset name followed by each
        ' answered charge type in question order, so a name "X" with answers "A" then "B" becomes
        ' "X: A: B". Nothing else is added for that section.
        If strTadaSection = "Order Processing" Then
            Dim strOrderProcessingWorkOrderDescription As String = oCommon.Windows(0).ParentWindowset.Name
            If Not (oCommon.Windows(0) Is Nothing) Then
                For Each questionGroupInfo As WeltaRia.QuestionGroup In oCommon.Windows(0).QuestionGroups
                    If questionGroupInfo Is Nothing = False Then
                        Dim strQuestionGroupName As String = questionGroupInfo.Name
                        For Each questionInfo As WeltaRia.Question In questionGroupInfo.Questions
                            If questionInfo.CurrentAnswer Is Nothing = False And questionInfo.Visible = True Then
                                Dim strQuestionName As String = questionInfo.DisplayName
                                If strQuestionName = "Additional Charge Type" Then
                                    strOrderProcessingWorkOrderDescription = strOrderProcessingWorkOrderDescription + ": " + questionInfo.CurrentAnswer.DisplayName
                                ElseIf strQuestionName = "Base Charge Type" Then
                                    strOrderProcessingWorkOrderDescription = strOrderProcessingWorkOrderDescription + ": " + questionInfo.CurrentAnswer.DisplayName
                                End If
                            End If
                        Next
                    End If
                Next
            End If
            Dim commentInstruction As New CommonLibrary.MultilevelBomInstruction("Work Order Description", strOrderProcessingWorkOrderDescription)
            bomCommonCode.Instructions.Add(commentInstruction)
            Exit Sub
        End If
        ' Fixed instructions added for every configuration outside Order Processing.
        bSuppliedByManawa = CSSharedFunctions.CC_IsSuppliedByManawa(oCommon.Windows(0))
        AddNewAssembyInstruction(bomCommonCode, "Assembly Description", "Common Instructions")
        AddNewAssembyInstruction(bomCommonCode, "Loose", "Order Loose")
        AddNewAssembyInstruction(bomCommonCode, "Mac-Pac Order Base Line Number", "N/A")
        If Not (oCommon.Windows(0) Is Nothing) Then
            ' The integration IDs of all client groupings are joined with a trailing semicolon
            ' each, and a missing ID is written as BLANK ID: IDs 5 and none give "5;BLANK ID;".
            ' With no clientInfo or no groupings the instruction is left out.
            If Not (oCommon.Windows(0).clientInfo Is Nothing) AndAlso Not (oCommon.Windows(0).clientInfo.Groupings Is Nothing) Then
                Dim groupingIds As String = ""
                For Each clientGroup As CommonLibrary.ClientGrouping In oCommon.Windows(0).clientInfo.Groupings
                    If clientGroup.IntegrationID IsNot Nothing Then
                        groupingIds &= clientGroup.IntegrationID.ToString() & ";"
                    Else
                        groupingIds &= "BLANK ID;"
                    End If
                Next
                AddNewAssembyInstruction(bomCommonCode, "Associated Client Groupings", groupingIds)
            End If
        End If

        Dim strItemDescription As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oCommon.Windows(0), oCommon.Windows(0).ParentWindowset.Name, "Item", True, "")
        ' Production line and label instructions use the same supplied-by test and the same
        ' description check as the marketing item, so both methods must be changed together to
        ' stay consistent.
        If bSuppliedByManawa Then
            Dim instructionLineInfo As New CommonLibrary.MultilevelBomInstruction("Production Line", "Loose")
            bomCommonCode.Instructions.Add(instructionLineInfo)
            instructionLineInfo = New CommonLibrary.MultilevelBomInstruction("1025K - Shipping Schedule", "Marketing Item")
            bomCommonCode.Instructions.Add(instructionLineInfo)
        Else
            Dim instructionLineInfo As New CommonLibrary.MultilevelBomInstruction("Production Line", "Loose Marketing Items")
            bomCommonCode.Instructions.Add(instructionLineInfo)

            'Marketing and Sales Tools Container Label
            If strItemDescription.Contains("VistaLuxe AL") Or strItemDescription.Contains("VistaLuxe Collection AL") Or strItemDescription.Contains("Vistaluxe AL") Then
                instructionLineInfo = New CommonLibrary.MultilevelBomInstruction("Releasing View", "2197W - VistaLuxe AL Releasing View")
                bomCommonCode.Instructions.Add(instructionLineInfo)
                instructionLineInfo = New CommonLibrary.MultilevelBomInstruction("1016W - Shipping Label", "Marketing Item")
                bomCommonCode.Instructions.Add(instructionLineInfo)
            Else
                instructionLineInfo = New CommonLibrary.MultilevelBomInstruction("Releasing View", "2001W - Bradedor Displays")
                bomCommonCode.Instructions.Add(instructionLineInfo)
                AddNewAssembyInstruction(bomCommonCode, "1232K - Display Shipping Label", "Marketing and Sales Tools")
            End If
        End If

        Dim strExportCode As String = ""
        Dim strExportDescription As String = ""
        ' Export code and description are looked up from the part-number back-end value under
        ' attribute keys 41 and 42.
        Dim strBackendValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oCommon.Windows(0), oCommon.Windows(0).ParentWindowset.Name, "Part Number", True, "")
        strExportCode = CSSharedFunctions.PK_LookupAttribute(oCommon.Windows(0), "41", strBackendValue, "-", "-")
        strExportDescription = CSSharedFunctions.PK_LookupAttribute(oCommon.Windows(0), "42", strBackendValue, "-", "-")

        Dim instructionExportCodeInfo As New CommonLibrary.MultilevelBomInstruction("Export Code", strExportCode)
        bomCommonCode.Instructions.Add(instructionExportCodeInfo)
        Dim instructionExportDescriptionInfo As New CommonLibrary.MultilevelBomInstruction("Export Description", strExportDescription)
        bomCommonCode.Instructions.Add(instructionExportDescriptionInfo)
        Dim projectName As String = ""
        ' The project number is taken from the quote header XML by text replacement, not by an XML
        ' parser. Splitting on "<" gives one segment per element, and the first segment mentioning
        ' Configurable22 has its Value prefix, its Name suffix and any line breaks removed before
        ' trimming. A segment with Value="P-12" yields "P-12" only when the suffix matches
        ' exactly.
        If LibraryObject IsNot Nothing AndAlso LibraryObject.Quote IsNot Nothing AndAlso LibraryObject.Quote.QuoteHeader IsNot Nothing AndAlso LibraryObject.Quote.QuoteHeader.QuoteHeaderXML IsNot Nothing Then
            Dim strSplit As String() = LibraryObject.Quote.QuoteHeader.QuoteHeaderXML.Split(New [Char]() {"<"c})
            For i As Integer = 0 To UBound(strSplit)
                If strSplit(i).Contains("Configurable22") Then
                    strSplit(i) = Replace(strSplit(i), "Configurable22 Value=""", "")
                    strSplit(i) = Replace(strSplit(i), """ Name=""Milenix Project #"" />", "")
                    strSplit(i) = Replace(strSplit(i), vbCr + vbLf, "")
                    strSplit(i) = Trim(strSplit(i))
                    ' Only the first matching segment is examined; if it trims to empty the search
                    ' stops and the project stays empty.
                    If strSplit(i) = "" Then Exit For
                    projectName = strSplit(i)
                    Exit For
                End If
            Next
        End If
        ' The instruction is always added, with an empty value when there is no quote header or no
        ' project number.
        Dim instructionMilenixProjectInfo As New CommonLibrary.MultilevelBomInstruction("Milenix Project", projectName)
        bomCommonCode.Instructions.Add(instructionMilenixProjectInfo)

        ' Category defaults to the windowset name and is replaced by the Category answer when one
        ' is selected.
        Dim strWorkOrderCatalogBrochureCatalogCategory As String = oCommon.Windows(0).ParentWindowset.Name
        Dim strWorkOrderCatalogBrochureItem As String = ""
        Dim strWorkOrderCatalogBrochureQuantity As String = ""
        Dim strWorkOrderCatalogBrochureInstructions As String = ""
        Dim strWorkOrderCatalogBrochureWheels As String = ""
        Dim strWorkOrderCatalogBrochureAttachment As String = ""
        Dim strWorkOrderCatalogBrochureItemNumber As String = ""
        Dim iWorkOrderCatalogBrochureItemQuantity As Integer = 0

        If Not (oCommon.Windows(0) Is Nothing) Then
            For Each questionGroupInfo As QuestionGroup In oCommon.Windows(0).QuestionGroups
                If Not (questionGroupInfo Is Nothing) Then
                    Dim strQuestionGroupName As String = questionGroupInfo.Name
                    ' Only visible questions count; a selected answer is read by question name,
                    ' and the Wheels and Attachment answers are reworded into fixed phrases, while
                    ' unlisted answers leave those parts empty.
                    For Each questionInfo As Question In questionGroupInfo.Questions
                        If questionInfo.CurrentAnswer Is Nothing = False And questionInfo.Visible = True Then
                            Dim strQuestionName As String = questionInfo.DisplayName
                            If strQuestionName = "Category" Then
                                strWorkOrderCatalogBrochureCatalogCategory = questionInfo.CurrentAnswer.DisplayName
                            ElseIf strQuestionName = "Item" Then
                                strWorkOrderCatalogBrochureItem = questionInfo.CurrentAnswer.DisplayName
                            ElseIf strQuestionName = "Item Quantity" Then
                                strWorkOrderCatalogBrochureQuantity = questionInfo.CurrentAnswer.DisplayName
                            ElseIf strQuestionName = "Set of Wheels" Then
                                Dim strWheels As String = questionInfo.CurrentAnswer.DisplayName
                                If strWheels = "Yes" Then
                                    strWorkOrderCatalogBrochureWheels = "With Wheels"
                                ElseIf strWheels = "No" Then
                                    strWorkOrderCatalogBrochureWheels = "No Wheels"
                                End If
                            ElseIf strQuestionName = "Attachment Design" Then
                                Dim strAttachmentDesign As String = questionInfo.CurrentAnswer.DisplayName
                                If strAttachmentDesign = "No Hook" Then
                                    strWorkOrderCatalogBrochureAttachment = "No Hook Attachment"
                                ElseIf strAttachmentDesign = "No Screw" Then
                                    strWorkOrderCatalogBrochureAttachment = "No Screw Attachment"
                                ElseIf strAttachmentDesign = "Hook" Then
                                    strWorkOrderCatalogBrochureAttachment = "With Hook Attachment"
                                ElseIf strAttachmentDesign = "Screw" Then
                                    strWorkOrderCatalogBrochureAttachment = "With Screw Attachment"
                                End If
                            End If
                        ElseIf questionInfo.QuestionType = WeltaRia.QuestionTypes.FloatingPointNumber And questionInfo.Visible = True Then
                            Dim strQuestionName As String = questionInfo.DisplayName
                            If strQuestionName = "Quantity" Then iWorkOrderCatalogBrochureItemQuantity = questionInfo.CurrentFloatValue
                        End If
                    Next
                End If
            Next
        End If

        ' Category, item, part-number back-end value and item quantity are always present, and
        ' wheels, attachment and quantity follow only when set: "Cat, Item, P1, 2, With Wheels,
        ' Quantity 3".
        strWorkOrderCatalogBrochureInstructions = strWorkOrderCatalogBrochureCatalogCategory & ", " & strWorkOrderCatalogBrochureItem & ", " & strBackendValue & ", " & strWorkOrderCatalogBrochureQuantity
        If strWorkOrderCatalogBrochureWheels.Length > 0 Then _
            strWorkOrderCatalogBrochureInstructions &= ", " & strWorkOrderCatalogBrochureWheels
        If strWorkOrderCatalogBrochureAttachment.Length > 0 Then _
            strWorkOrderCatalogBrochureInstructions &= ", " & strWorkOrderCatalogBrochureAttachment
        If iWorkOrderCatalogBrochureItemQuantity > 0 Then _
            strWorkOrderCatalogBrochureInstructions &= ", Quantity " & iWorkOrderCatalogBrochureItemQuantity

        Dim commentInstuction As New CommonLibrary.MultilevelBomInstruction("Work Order Description", strWorkOrderCatalogBrochureInstructions)
        bomCommonCode.Instructions.Add(commentInstuction)

        strWorkOrderCatalogBrochureItemNumber = strWorkOrderCatalogBrochureCatalogCategory
        Select Case strWorkOrderCatalogBrochureCatalogCategory
            Case "Catalogs / Brochures", "Sell Sheets", "Binders / Folders" : strWorkOrderCatalogBrochureItemNumber = "Brochures/Sell Sheets/Binders"
            Case "Color & Stain Samples", "Hand Samples" : strWorkOrderCatalogBrochureItemNumber = "Samples"
        End Select

        ' Planning-schedule routing is requested only after all instructions have been added, and
        ' only for Marketing and Sales Tools configurations.
        If strTadaSection = "Marketing and Sales Tools" Then
            RouteCommonInstructionsAssemblyToPlanningSchedule(oCommon)
        End If

    End Sub
    ''' <summary>
    ''' Add a route code to a given assembly.
    ''' </summary>
    ''' <param name="strRouteCodeName">Name of the route code being added.</param>
    ''' <param name="iRouteCodeID">The route code number.</param>
    ''' <param name="iSequence">The production sequence in the work day.</param>
    ''' <param name="dCapacity">The capacity used on the machine.</param>
    Private Function AddRouteCodesToAssembly(ByVal strRouteCodeName As String, ByVal iRouteCodeID As Integer, ByVal iSequence As Integer, ByVal dCapacity As Double)
        ' Builds a workstation for one route: the name also serves as the description, the lead
        ' time is fixed at 1, and every caller here passes 0 for sequence and capacity. The caller
        ' adds the returned workstation to a Routing list.
        Dim oWorkStation As New CommonLibrary.Scheduling.Workstation
        oWorkStation.Name = strRouteCodeName
        oWorkStation.Description = strRouteCodeName
        oWorkStation.Sequence = iSequence
        oWorkStation.ID = iRouteCodeID
        oWorkStation.CapacityUsed = dCapacity
        oWorkStation.LeadTime = 1
        Return oWorkStation
    End Function
End Class
