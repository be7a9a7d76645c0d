' Builds a "Configuration Options" branch of the multi-level bill of materials that records the
' settings chosen for one mulled group. AddConfigurationOptions finds the group from the first
' common window, gathers its windows, windowsets, wrapping and mulls, and hands each item to a
' helper along with the matching list from Common. Each helper writes "key = value" instructions
' into named child sections of a shared parent assembly, finding a section by name or creating it,
' and attaching it only once it holds instructions. Keys end in an element ID such as "{}W1" so
' that entries for different items can share one section, and a key already present is never
' written again.
Imports System.Math
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "Configuration Options"

    ''' <summary>
    ''' Does nothing unless Common already holds at least one multi-level BOM entry and at least one
    ''' window whose sub-mull group has both window and mull lists.
    ''' </summary>
    Private Sub AddConfigurationOptions(ByVal Common As VSACommon)
        If Not Common.MultiLevelBOM Is Nothing AndAlso Common.MultiLevelBOM.Count > 0 Then
            If Common.Windows.Count = 0 Then Exit Sub
            ' Only the first common window is used to find the group; other common windows take
            ' part only through the Yes/No membership checks below.
            Dim SMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows(0))
            If SMG Is Nothing Then Exit Sub
            If SMG.WIDs Is Nothing Then Exit Sub
            If SMG.Mulls Is Nothing Then Exit Sub

            ' The top-level node is added to Common before any section is built, so it stays in
            ' the BOM even when every section below ends up empty.
            Dim oMultilevelBOM As New MultilevelBom("Configuration Options", 1.0F)
            Common.MultiLevelBOM.Add(oMultilevelBOM)

            Dim oWindowList_SMG As New WindowList
            oWindowList_SMG.AddRange(SMG.WIDs)
            Dim oMullList_SMG As New MullList
            oMullList_SMG.AddRange(SMG.Mulls)

            ' This list holds the distinct parent windowsets of the group's windows, and these are
            ' the windowsets that get reported; windows with no parent windowset are skipped.
            Dim oWindowSetList_Common As New WindowSetList
            For Each oWindow As AWindow In oWindowList_SMG
                With oWindow
                    Dim oWindowSet As Windowset = .ParentWindowset
                    If Not oWindowSet Is Nothing AndAlso Not oWindowSetList_Common.Contains(oWindowSet) Then
                        oWindowSetList_Common.Add(oWindowSet)
                    End If
                End With
            Next
            Dim oWindowList_Common As New WindowList
            oWindowList_Common.AddRange(Common.Windows)
            Dim oMullList_Common As New MullList
            oMullList_Common.AddRange(Common.Mulls)

            ' This list holds the distinct parent windowsets of the common windows; the helper
            ' only checks it for membership to answer the "Windowset Included in Line Item"
            ' question.
            Dim oWindowSetList_SMG As New WindowSetList
            For Each oWindow As AWindow In oWindowList_Common
                With oWindow
                    Dim oWindowSet As Windowset = .ParentWindowset
                    If Not oWindowSet Is Nothing AndAlso Not oWindowSetList_SMG.Contains(oWindowSet) Then
                        oWindowSetList_SMG.Add(oWindowSet)
                    End If
                End With
            Next

            ' The wrapping is taken from the first window in the group alone; if the group has no
            ' windows, the Wrapping section is skipped.
            Dim oWrapping As AVSAWrapping = Nothing
            If oWindowList_SMG.Count > 0 Then
                oWrapping = oWindowList_SMG(0).ParentWrapping
            End If

            If oWindowSetList_Common.Count > 0 Then
                Dim oWindowSetAssembly As New MultilevelBom("Windowsets", 1.0F)
                For Each oWindowSet As AWindowset In oWindowSetList_Common
                    AddConfigurationOptions_AddWindowSetInfo(oWindowSet, oWindowSetAssembly, oWindowSetList_SMG)
                Next
                ' A section is attached to the top-level node only when a helper gave it
                ' instructions or child sections, so an empty "Windowsets" node never appears.
                If oWindowSetAssembly.Instructions.Count > 0 Or oWindowSetAssembly.Count > 0 Then
                    oMultilevelBOM.Add(oWindowSetAssembly)
                End If
            End If

            ' Each window in the group is passed with the full list of common windows; the helper
            ' then recurses into the window's sub-units on its own.
            If oWindowList_SMG.Count > 0 Then
                Dim oWindowAssembly As New MultilevelBom("Windows", 1.0F)

                For Each oWindow As AWindow In oWindowList_SMG
                    AddConfigurationOptions_AddWindowInfo(oWindow, oWindowAssembly, oWindowList_Common)
                Next
                If oWindowAssembly.Instructions.Count > 0 Or oWindowAssembly.Count > 0 Then
                    oMultilevelBOM.Add(oWindowAssembly)
                End If
            End If

            If Not oWrapping Is Nothing Then
                Dim oWrappingAssembly As New MultilevelBom("Wrapping", 1.0F)

                AddConfigurationOptions_AddWrappingInfo(oWrapping, oWrappingAssembly)

                If oWrappingAssembly.Instructions.Count > 0 Or oWrappingAssembly.Count > 0 Then
                    oMultilevelBOM.Add(oWrappingAssembly)
                End If
            End If

            If oMullList_SMG.Count > 0 Then
                Dim oMullAssembly As New MultilevelBom("Mulls", 1.0F)

                ' The helper adds an instruction only when its key is not already in the section,
                ' and each key ends in the mull's own indicator. Repeated calls for the same mull
                ' therefore leave one set of entries per mull.
                For Each oMull_SMG As Mull In oMullList_SMG
                    With oMull_SMG
                        For Each oMull As Mull In oMullList_SMG
                            AddConfigurationOptions_AddMullInfo(oMull, oMullAssembly, oMullList_Common)
                        Next
                    End With
                Next
                If oMullAssembly.Instructions.Count > 0 Or oMullAssembly.Count > 0 Then
                    oMultilevelBOM.Add(oMullAssembly)
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Writes a windowset's entries into up to four sections of oParentAssembly: "Additional
    ''' Configuration Details", "Product Selection" (name and layout questions) and "Dimensions".
    ''' Each section is looked up by name so that later windowsets add to the same one.
    ''' </summary>
    Private Sub AddConfigurationOptions_AddWindowSetInfo(ByVal oWindowSet As AWindowset, ByVal oParentAssembly As MultilevelBom, ByVal oWindowSetList_Common As WindowSetList)
        Dim sName As String = ""
        ' The element ID is "{}" followed by the indicators of all windows in the set, separated
        ' by commas. For example, windows "A" and "B" give "{}A, B". An empty set leaves just
        ' "{}".
        Dim sElementID As String = "{}"
        For Each oWindow As AWindow In oWindowSet.Windows
            ' The check compares against the first window by reference, so every window after the
            ' first is preceded by ", ".
            If Not oWindow Is oWindowSet.Windows(0) Then sElementID = sElementID & ", "
            sElementID = sElementID & oWindow.VisualIndicator
        Next
        Dim sBackendName As String = ""
        Dim sValue As String = ""

        sName = "Additional Configuration Details"
        ' The code treats Nothing from the name indexer as "no such section yet". A new section is
        ' only attached at the end of the block, and only if it gained instructions.
        Dim oBOMAssembly As MultilevelBom = oParentAssembly(sName)
        If oBOMAssembly Is Nothing Then
            oBOMAssembly = New MultilevelBom(sName, 1.0F)
        End If
        sBackendName = "Windowset Included in Line Item" & sElementID
        ' The list passed here holds the windowsets of the common windows, so "Yes" means that at
        ' least one common window belongs to this windowset.
        If oWindowSetList_Common.Contains(oWindowSet) Then
            sValue = "Yes"
        Else
            sValue = "No"
        End If
        If oBOMAssembly.Instructions(sBackendName) Is Nothing Then
            oBOMAssembly.AddMultiLevelInstruction(sBackendName, sValue)
        End If
        ' The name is checked again so that a section found earlier is not added twice; a new
        ' section with no instructions is thrown away.
        If oParentAssembly(sName) Is Nothing AndAlso oBOMAssembly.Instructions.Count > 0 Then
            oParentAssembly.Add(oBOMAssembly)
        End If

        sName = "Product Selection"
        oBOMAssembly = oParentAssembly(sName)
        If oBOMAssembly Is Nothing Then
            oBOMAssembly = New MultilevelBom(sName, 1.0F)
        End If
        sBackendName = "Name" & sElementID
        sValue = oWindowSet.Name
        If oBOMAssembly.Instructions(sBackendName) Is Nothing Then
            oBOMAssembly.AddMultiLevelInstruction(sBackendName, sValue)
        End If
        If oParentAssembly(sName) Is Nothing AndAlso oBOMAssembly.Instructions.Count > 0 Then
            oParentAssembly.Add(oBOMAssembly)
        End If

        ' "Product Selection" is looked up again, so the layout answers land in the same section
        ' that already holds the windowset's name.
        If Not oWindowSet.LayoutQuestions Is Nothing Then
            sName = "Product Selection"
            oBOMAssembly = oParentAssembly(sName)
            If oBOMAssembly Is Nothing Then
                oBOMAssembly = New MultilevelBom(sName, 1.0F)
            End If
            For Each oQuestion As Question In oWindowSet.LayoutQuestions
                With oQuestion
                    If .Visible Then
                        sBackendName = .DisplayName & sElementID
                        sValue = ""
                        ' Picklist and radio questions report the chosen answer's display name,
                        ' and text boxes report their string. For numeric questions, -1 is treated
                        ' as unanswered and gives an empty value. Any other question type is still
                        ' written, with an empty value.
                        Select Case .QuestionType
                            Case QuestionTypes.QTPicklist, QuestionTypes.QTRadioButton
                                If Not .CurrentAnswer Is Nothing Then sValue = .CurrentAnswer.DisplayName
                            Case QuestionTypes.QTTextBox
                                sValue = .CurrentStringValue
                            Case QuestionTypes.QTNumeric
                                If Not .CurrentFloatValue = -1 Then sValue = .CurrentFloatValue
                        End Select
                        If oBOMAssembly.Instructions(sBackendName) Is Nothing Then
                            oBOMAssembly.AddMultiLevelInstruction(sBackendName, sValue)
                        End If
                    End If
                End With
            Next
            If oParentAssembly(sName) Is Nothing AndAlso oBOMAssembly.Instructions.Count > 0 Then
                oParentAssembly.Add(oBOMAssembly)
            End If
        End If

        ' Dimensions follow the same pattern, except that numeric and text-box dimensions both
        ' read Value, again with -1 meaning blank.
        If Not oWindowSet.Dimensions Is Nothing Then
            sName = "Dimensions"
            oBOMAssembly = oParentAssembly(sName)
            If oBOMAssembly Is Nothing Then
                oBOMAssembly = New MultilevelBom(sName, 1.0F)
            End If
            For Each oDimension As Dimension In oWindowSet.Dimensions
                With oDimension
                    If .Visible Then
                        sBackendName = .DisplayName & sElementID
                        sValue = ""
                        Select Case .QuestionType
                            Case QuestionTypes.QTPicklist, QuestionTypes.QTRadioButton
                                If Not .CurrentAnswer Is Nothing Then sValue = .CurrentAnswer.DisplayName
                            Case QuestionTypes.QTNumeric, QuestionTypes.QTTextBox
                                If Not .Value = -1 Then sValue = .Value
                        End Select
                        If oBOMAssembly.Instructions(sBackendName) Is Nothing Then
                            oBOMAssembly.AddMultiLevelInstruction(sBackendName, sValue)
                        End If
                    End If
                End With
            Next
            If oParentAssembly(sName) Is Nothing AndAlso oBOMAssembly.Instructions.Count > 0 Then
                oParentAssembly.Add(oBOMAssembly)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes one window's entries and then recurses into its sub-units, all into the same parent
    ''' assembly. Sections are shared across windows, and entries are kept apart by the element-ID
    ''' suffix.
    ''' </summary>
    Private Sub AddConfigurationOptions_AddWindowInfo(ByVal oWindow As AWindow, ByVal oParentAssembly As MultilevelBom, ByVal oWindowList_Common As WindowList)
        Dim sElementID As String = "{}" + oWindow.VisualIndicator
        ' If the indicator ends in a comma followed by nothing, or by text that appears in the
        ' sub-unit name, that last part is cut off. The sub-unit name is then appended after "{}"
        ' instead.
        Dim iIndex As Integer = sElementID.LastIndexOf(",")
        If iIndex > -1 Then
            ' Example: indicator "W1, Pane 2" makes "{}W1, Pane 2" with the last comma at index 4.
            ' Right$ takes the 7 characters " Pane 2", which trim to "Pane 2". With SubUnitName
            ' "Pane 2" the ID becomes "{}W1" and then "{}W1{}Pane 2".
            Dim s As String = Trim$(Right$(sElementID, sElementID.Length - 1 - iIndex))
            If s = "" OrElse oWindow.SubUnitName.Contains(s) Then
                sElementID = Left$(sElementID, iIndex)
            End If
        End If
        If oWindow.SubUnitName <> "" Then
            sElementID = sElementID & "{}" & oWindow.SubUnitName
        End If
        Dim sName As String = ""
        Dim sBackendName As String = ""
        Dim sValue As String = ""
        ' The parent window is the nearest enclosing unit of window type. A top-level window is
        ' its own parent, and only such windows get the inclusion entry and the grille answers.
        Dim oParentWindow As AWindow = CSSharedFunctions.GetParentWindow(oWindow, SubUnitTypes.stWindow)

        If oWindow Is oParentWindow Then
            sName = "Additional Configuration Details"
            Dim oBOMAssembly As MultilevelBom = oParentAssembly(sName)
            If oBOMAssembly Is Nothing Then
                oBOMAssembly = New MultilevelBom(sName, 1.0F)
            End If
            sBackendName = "Window Included in Line Item" & sElementID
            ' Membership is checked against every common window. For example, a group window that
            ' is not among the common windows is reported as "No".
            If oWindowList_Common.Contains(oWindow) Then
                sValue = "Yes"
            Else
                sValue = "No"
            End If
            If oBOMAssembly.Instructions(sBackendName) Is Nothing Then
                oBOMAssembly.AddMultiLevelInstruction(sBackendName, sValue)
            End If
            If oParentAssembly(sName) Is Nothing AndAlso oBOMAssembly.Instructions.Count > 0 Then
                oParentAssembly.Add(oBOMAssembly)
            End If
        End If

        ' Each question group with visible questions becomes a section named after the group, so
        ' the same group name on several windows collects all their answers in one section.
        For Each oQuestionGroup As QuestionGroup In oWindow.QuestionGroups
            If oQuestionGroup.HasVisibleQuestions Then
                sName = oQuestionGroup.Name
                Dim oBOMAssembly As MultilevelBom = oParentAssembly(sName)
                If oBOMAssembly Is Nothing Then
                    oBOMAssembly = New MultilevelBom(sName, 1.0F)
                End If
                For Each oQuestion As Question In oQuestionGroup.Questions
                    With oQuestion
                        If .Visible Then
                            sBackendName = .DisplayName & sElementID
                            sValue = ""
                            Select Case .QuestionType
                                Case QuestionTypes.QTPicklist, QuestionTypes.QTRadioButton
                                    If Not .CurrentAnswer Is Nothing Then sValue = .CurrentAnswer.DisplayName
                                Case QuestionTypes.QTTextBox
                                    sValue = .CurrentStringValue
                                Case QuestionTypes.QTNumeric
                                    If Not .CurrentFloatValue = -1 Then sValue = .CurrentFloatValue
                            End Select
                            If oBOMAssembly.Instructions(sBackendName) Is Nothing Then
                                oBOMAssembly.AddMultiLevelInstruction(sBackendName, sValue)
                            End If
                        End If
                    End With
                Next
                If oParentAssembly(sName) Is Nothing AndAlso oBOMAssembly.Instructions.Count > 0 Then
                    oParentAssembly.Add(oBOMAssembly)
                End If
            End If
        Next

        ' The section takes its name from the dimension group, but the entries come from the
        ' window's own Dimensions collection.
        If Not oWindow.DimensionGroup Is Nothing Then
            sName = oWindow.DimensionGroup.DisplayName
            Dim oBOMAssembly As MultilevelBom = oParentAssembly(sName)
            If oBOMAssembly Is Nothing Then
                oBOMAssembly = New MultilevelBom(sName, 1.0F)
            End If
            For Each oDimension As Dimension In oWindow.Dimensions
                With oDimension
                    If .Visible Then
                        sBackendName = .DisplayName & sElementID
                        sValue = ""
                        Select Case .QuestionType
                            Case QuestionTypes.QTPicklist, QuestionTypes.QTRadioButton
                                If Not .CurrentAnswer Is Nothing Then sValue = .CurrentAnswer.DisplayName
                            Case QuestionTypes.QTNumeric, QuestionTypes.QTTextBox
                                If Not .Value = -1 Then sValue = .Value
                        End Select
                        If oBOMAssembly.Instructions(sBackendName) Is Nothing Then
                            oBOMAssembly.AddMultiLevelInstruction(sBackendName, sValue)
                        End If
                    End If
                End With
            Next
            If oParentAssembly(sName) Is Nothing AndAlso oBOMAssembly.Instructions.Count > 0 Then
                oParentAssembly.Add(oBOMAssembly)
            End If
        End If

        ' The grille section depends on the parent window's grille group. This lets sub-units such
        ' as panes write into the same section as their top-level window.
        If Not oParentWindow.GrilleQuestionGroup Is Nothing AndAlso oParentWindow.GrilleQuestionGroup.HasVisibleQuestions Then
            sName = oParentWindow.GrilleQuestionGroup.Name
            Dim oBOMAssembly As MultilevelBom = oParentAssembly(sName)
            If oBOMAssembly Is Nothing Then
                oBOMAssembly = New MultilevelBom(sName, 1.0F)
            End If
            ' The top-level window records its lite divisions and grille-application questions.
            ' The grid pattern is recorded only when a grille application is present and its
            ' display name is neither "None" nor empty.
            If oWindow Is oParentWindow Then
                If Not oWindow.Grilleapp Is Nothing AndAlso oWindow.Grilleapp.Visible Then
                    sBackendName = "Lite Divisions" & sElementID
                    sValue = oWindow.Grilleapp.DisplayName
                    If oBOMAssembly.Instructions(sBackendName) Is Nothing Then
                        oBOMAssembly.AddMultiLevelInstruction(sBackendName, sValue)
                    End If

                    For Each oQuestion As Question In oWindow.Grilleapp.Questions
                        With oQuestion
                            If .Visible Then
                                sBackendName = .DisplayName & sElementID
                                sValue = ""
                                Select Case .QuestionType
                                    Case QuestionTypes.QTPicklist, QuestionTypes.QTRadioButton
                                        If Not .CurrentAnswer Is Nothing Then sValue = .CurrentAnswer.DisplayName
                                    Case QuestionTypes.QTTextBox
                                        sValue = .CurrentStringValue
                                    Case QuestionTypes.QTNumeric
                                        If Not .CurrentFloatValue = -1 Then sValue = .CurrentFloatValue
                                End Select
                                If oBOMAssembly.Instructions(sBackendName) Is Nothing Then
                                    oBOMAssembly.AddMultiLevelInstruction(sBackendName, sValue)
                                End If
                            End If
                        End With
                    Next
                End If
                If Not oWindow.Grillepattern Is Nothing AndAlso oWindow.Grillepattern.Visible AndAlso Not oWindow.Grilleapp Is Nothing AndAlso Not (oWindow.Grilleapp.DisplayName = "None" Or oWindow.Grilleapp.DisplayName = "") Then
                    sBackendName = "Grid Pattern" & sElementID
                    sValue = oWindow.Grillepattern.DisplayName
                    If oBOMAssembly.Instructions(sBackendName) Is Nothing Then
                        oBOMAssembly.AddMultiLevelInstruction(sBackendName, sValue)
                    End If
                End If
            Else
                ' For a pane sub-unit, the questions of its first glass entry are written into the
                ' grille section, each keyed with the pane's element ID.
                If oWindow.SubUnitType = SubUnitTypes.stPane Then
                    If Not oWindow.glass Is Nothing AndAlso oWindow.glass.Count > 0 Then
                        Dim ogl As Glass = oWindow.glass.Item(0)
                        If Not ogl Is Nothing Then
                            For Each oQuestion As Question In ogl.Questions
                                With oQuestion
                                    If .Visible Then
                                        sBackendName = .DisplayName & sElementID
                                        sValue = ""
                                        Select Case .QuestionType
                                            Case QuestionTypes.QTPicklist, QuestionTypes.QTRadioButton
                                                If Not .CurrentAnswer Is Nothing Then sValue = .CurrentAnswer.DisplayName
                                            Case QuestionTypes.QTTextBox
                                                sValue = .CurrentStringValue
                                            Case QuestionTypes.QTNumeric
                                                If Not .CurrentFloatValue = -1 Then sValue = .CurrentFloatValue
                                        End Select
                                        If oBOMAssembly.Instructions(sBackendName) Is Nothing Then
                                            oBOMAssembly.AddMultiLevelInstruction(sBackendName, sValue)
                                        End If
                                    End If
                                End With
                            Next
                        End If
                    End If
                End If

            End If

            If oParentAssembly(sName) Is Nothing AndAlso oBOMAssembly.Instructions.Count > 0 Then
                oParentAssembly.Add(oBOMAssembly)
            End If
        End If

        ' Recursion reuses oParentAssembly and the common-window list, so the whole tree of
        ' sub-units is flattened into the same set of sections.
        For Each oSubWindow As AWindow In oWindow.SubUnits
            AddConfigurationOptions_AddWindowInfo(oSubWindow, oParentAssembly, oWindowList_Common)
        Next
    End Sub

    ''' <summary>
    ''' Copies the visible answers of each wrapping question group into a section named after the
    ''' group. The element ID stays empty, so the keys are plain display names, and a second
    ''' question with the same display name in a group is skipped.
    ''' </summary>
    Private Sub AddConfigurationOptions_AddWrappingInfo(ByVal oWrapping As AVSAWrapping, ByVal oParentAssembly As MultilevelBom)
        Dim sName As String = ""
        Dim sElementID As String = ""
        Dim sBackendName As String = ""
        Dim sValue As String = ""

        For Each oQuestionGroup As QuestionGroup In oWrapping.QuestionGroups
            If oQuestionGroup.HasVisibleQuestions Then
                sName = oQuestionGroup.Name
                Dim oBOMAssembly As MultilevelBom = oParentAssembly(sName)
                If oBOMAssembly Is Nothing Then
                    oBOMAssembly = New MultilevelBom(sName, 1.0F)
                End If
                For Each oQuestion As Question In oQuestionGroup.Questions
                    With oQuestion
                        If .Visible Then
                            sBackendName = .DisplayName & sElementID
                            sValue = ""
                            Select Case .QuestionType
                                Case QuestionTypes.QTPicklist, QuestionTypes.QTRadioButton
                                    If Not .CurrentAnswer Is Nothing Then sValue = .CurrentAnswer.DisplayName
                                Case QuestionTypes.QTTextBox
                                    sValue = .CurrentStringValue
                                Case QuestionTypes.QTNumeric
                                    If Not .CurrentFloatValue = -1 Then sValue = .CurrentFloatValue
                            End Select
                            If oBOMAssembly.Instructions(sBackendName) Is Nothing Then
                                oBOMAssembly.AddMultiLevelInstruction(sBackendName, sValue)
                            End If
                        End If
                    End With
                Next
                If oParentAssembly(sName) Is Nothing AndAlso oBOMAssembly.Instructions.Count > 0 Then
                    oParentAssembly.Add(oBOMAssembly)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes a mull's inclusion flag and its settings into a child section named "Mulls", which
    ''' sits inside the "Mulls" assembly passed in. Mulls of type stNone are skipped entirely.
    ''' </summary>
    Private Sub AddConfigurationOptions_AddMullInfo(ByVal oMull As Mull, ByVal oParentAssembly As MultilevelBom, ByVal oMullList_Common As MullList)
        If oMull.MullType = MullTypes.stNone Then Exit Sub
        Dim sElementID As String = "{}" & oMull.VisualIndicator
        Dim sName As String = ""
        Dim sBackendName As String = ""
        Dim sValue As String = ""

        sName = "Additional Configuration Details"
        Dim oBOMAssembly As MultilevelBom = oParentAssembly(sName)
        If oBOMAssembly Is Nothing Then
            oBOMAssembly = New MultilevelBom(sName, 1.0F)
        End If
        sBackendName = "Mull Included in Line Item" & sElementID
        ' "Yes" means the mull appears in Common's own mull list; mulls found only in the sub-mull
        ' group are reported as "No".
        If oMullList_Common.Contains(oMull) Then
            sValue = "Yes"
        Else
            sValue = "No"
        End If
        If oBOMAssembly.Instructions(sBackendName) Is Nothing Then
            oBOMAssembly.AddMultiLevelInstruction(sBackendName, sValue)
        End If
        If oParentAssembly(sName) Is Nothing AndAlso oBOMAssembly.Instructions.Count > 0 Then
            oParentAssembly.Add(oBOMAssembly)
        End If

        sName = "Mulls"
        oBOMAssembly = oParentAssembly(sName)
        If oBOMAssembly Is Nothing Then
            oBOMAssembly = New MultilevelBom(sName, 1.0F)
        End If
        sBackendName = "Type" & sElementID
        ' The type is written as the enum member's name, as returned by ToString.
        sValue = oMull.MullType.ToString
        If oBOMAssembly.Instructions(sBackendName) Is Nothing Then
            oBOMAssembly.AddMultiLevelInstruction(sBackendName, sValue)
        End If

        If Not oMull.SelectedMullOption Is Nothing AndAlso oMull.SelectedMullOption.Visible Then
            sBackendName = "Connection" & sElementID
            sValue = oMull.SelectedMullOption.DisplayName
            If oBOMAssembly.Instructions(sBackendName) Is Nothing Then
                oBOMAssembly.AddMultiLevelInstruction(sBackendName, sValue)
            End If
        End If
        If Not oMull.CurrentAnswer Is Nothing AndAlso oMull.CurrentAnswer.Visible Then
            sBackendName = "Width" & sElementID
            sValue = oMull.CurrentAnswer.DisplayName
            If oBOMAssembly.Instructions(sBackendName) Is Nothing Then
                oBOMAssembly.AddMultiLevelInstruction(sBackendName, sValue)
            End If
            ' When the selected width's backend name contains "Custom", the measured size is
            ' written as well. A vertical mull uses Height and a horizontal one uses Width.
            If oMull.CurrentAnswerBackendName.Contains("Custom") Then
                sBackendName = "Custom Width" & sElementID
                Select Case oMull.MullOrientation
                    Case MullOrientations.moVertical
                        sValue = oMull.Height
                    Case MullOrientations.moHorizontal
                        sValue = oMull.Width
                End Select
                If oBOMAssembly.Instructions(sBackendName) Is Nothing Then
                    oBOMAssembly.AddMultiLevelInstruction(sBackendName, sValue)
                End If
            End If
        End If
        For Each oQuestion As ExtensibleMullQuestion In oMull.QuestionsForSelectedOption
            With oQuestion
                If .Visible Then
                    ' When a question's display name already begins with the mull's indicator, the
                    ' key is built from its BackendName instead. Otherwise the display name is
                    ' used, and in both cases the element ID is appended.
                    If .DisplayName.StartsWith(oMull.VisualIndicator) Then
                        sBackendName = .BackendName & sElementID
                    Else
                        sBackendName = .DisplayName & sElementID
                    End If
                    sValue = ""
                    Select Case .QuestionType
                        Case QuestionTypes.QTPicklist, QuestionTypes.QTRadioButton
                            If Not .CurrentAnswer Is Nothing Then sValue = .CurrentAnswer.DisplayName
                        Case QuestionTypes.QTTextBox
                            sValue = .CurrentStringValue
                        Case QuestionTypes.QTNumeric
                            If Not .CurrentFloatValue = -1 Then sValue = .CurrentFloatValue
                    End Select
                    If oBOMAssembly.Instructions(sBackendName) Is Nothing Then
                        oBOMAssembly.AddMultiLevelInstruction(sBackendName, sValue)
                    End If
                End If
            End With
        Next
        ' At this point sName is still "Mulls", so the child section is attached once, and only if
        ' some instruction was written.
        If oParentAssembly(sName) Is Nothing AndAlso oBOMAssembly.Instructions.Count > 0 Then
            oParentAssembly.Add(oBOMAssembly)
        End If
    End Sub

#End Region

End Class
