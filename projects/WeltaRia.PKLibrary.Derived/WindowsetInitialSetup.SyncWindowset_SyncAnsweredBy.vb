' Customizes the window setup process by overriding base hooks and adding helpers for syncing
' answers and handling layout. When the sliding-door-to-stile-and-rail workflow applies,
' UpdateSubUnitLayout saves clones of a window's panel subunits in its PropertyBag, under a key
' built by GetOriginalGlassSubUnitKey, before the base layout update runs. Later,
' SetNewSubUnitAnswers reads that snapshot back through GetOriginalGlassSubUnits and copies the
' saved answers onto the matching new panel. The snapshot must therefore be stored before new
' subunit answers are set. Other overrides preset glass panels, number intermediate stiles and
' rails, and mark frame splits as not shown separately.
Imports System.Collections.Generic
Imports WeltaRia.CommonProcedures
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.PKLibrary.CommonConstants
Imports WeltaRia.Library


Partial Public Class WindowsetInitialSetup
    Inherits GeneratedScript_Defaulting

#Region "SyncWindow Methods"
    ''' <summary>
    ''' Copies only the AnsweredBy marker, never the answer values, from each source question to the
    ''' target question with the same group and question backend names; questions missing from the
    ''' target are skipped. The nested cases rank markers as User, Dealer, Rule, System,
    ''' Rule_Default, User_Without_Rule, Unanswered. The target takes the source marker only when
    ''' the source ranks strictly higher, or when the target holds a value not in the listed set.
    ''' For example, source Rule over target System writes Rule, while source System over target
    ''' Rule keeps Rule.
    ''' </summary>
    Private Sub SyncWindowset_SyncAnsweredBy(ByVal oSourceWindow As AWindow, ByVal oTargetWindow As AWindow)

        For Each oSrceQuestionGroup As QuestionGroup In oSourceWindow.QuestionGroups
            For Each oSrceQuestion As Question In oSrceQuestionGroup.Questions
                If oTargetWindow.QuestionGroups(oSrceQuestionGroup.BackendName) IsNot Nothing AndAlso oTargetWindow.QuestionGroups(oSrceQuestionGroup.BackendName).Questions(oSrceQuestion.BackendName) IsNot Nothing Then
                    Dim oTargetQuestion As Question = oTargetWindow.QuestionGroups(oSrceQuestionGroup.BackendName).Questions(oSrceQuestion.BackendName)
                    Dim setAnsweredBy As Boolean = False
                    ' A source marker outside these seven cases leaves setAnsweredBy False, so the
                    ' target keeps its marker.
                    Select Case oSrceQuestion.AnsweredBy
                        Case AnsweredBy.User
                            Select Case oTargetQuestion.AnsweredBy
                                Case AnsweredBy.User
                                Case Else
                                    setAnsweredBy = True
                            End Select
                        Case AnsweredBy.Dealer
                            Select Case oTargetQuestion.AnsweredBy
                                Case AnsweredBy.User, AnsweredBy.Dealer
                                Case Else
                                    setAnsweredBy = True
                            End Select
                        Case AnsweredBy.Rule
                            Select Case oTargetQuestion.AnsweredBy
                                Case AnsweredBy.User, AnsweredBy.Rule, AnsweredBy.Dealer
                                Case Else
                                    setAnsweredBy = True
                            End Select
                        Case AnsweredBy.System
                            Select Case oTargetQuestion.AnsweredBy
                                Case AnsweredBy.User, AnsweredBy.Rule, AnsweredBy.Dealer, AnsweredBy.System
                                Case Else
                                    setAnsweredBy = True
                            End Select
                        Case AnsweredBy.Rule_Default
                            Select Case oTargetQuestion.AnsweredBy
                                Case AnsweredBy.User, AnsweredBy.Rule, AnsweredBy.Rule_Default, AnsweredBy.Dealer, AnsweredBy.System
                                Case Else
                                    setAnsweredBy = True
                            End Select
                        Case AnsweredBy.User_Without_Rule
                            Select Case oTargetQuestion.AnsweredBy
                                Case AnsweredBy.User, AnsweredBy.Rule, AnsweredBy.User_Without_Rule, AnsweredBy.Rule_Default, AnsweredBy.Dealer, AnsweredBy.System
                                Case Else
                                    setAnsweredBy = True
                            End Select
                        Case AnsweredBy.Unanswered
                            Select Case oTargetQuestion.AnsweredBy
                                Case AnsweredBy.User, AnsweredBy.Rule, AnsweredBy.Unanswered, AnsweredBy.User_Without_Rule, AnsweredBy.Rule_Default, AnsweredBy.Dealer, AnsweredBy.System
                                Case Else
                                    setAnsweredBy = True
                            End Select
                    End Select

                    If setAnsweredBy Then
                        oTargetWindow.QuestionGroups(oSrceQuestionGroup.BackendName).Questions(oSrceQuestion.BackendName).AnsweredBy = oSrceQuestion.AnsweredBy
                    End If
                End If
            Next
        Next
    End Sub
#End Region


#Region "Glass SubUnit Duplicate handling"

    ''' <summary>
    ''' The base result wins when True. Otherwise the loop climbs ParentWindow all the way to the
    ''' root, not stopping at a Unit. The result is True only when the root's current backend value
    ''' for "Unit" and "Panel Style" is exactly "Full Lite".
    ''' </summary>
    Protected Overrides Function StileRailPanelIsGlass(ByVal window As WeltaRia.AWindow) As Boolean
        Dim value As Boolean = MyBase.StileRailPanelIsGlass(window)
        Dim unitWindow As AWindow = window
        While unitWindow.ParentWindow IsNot Nothing
            unitWindow = unitWindow.ParentWindow
        End While
        If Not value AndAlso (unitWindow IsNot Nothing) Then

            value = (GetQuestionCurrentBackEndValue(unitWindow, "Unit", "Panel Style") = "Full Lite")

        End If

        Return value

    End Function

    ''' <summary>
    ''' After the base sets its answers, restores answers on a newly created panel from the snapshot
    ''' that UpdateSubUnitLayout saved. This runs only when three conditions hold: the workflow flag
    ''' is on for the Window ancestor, the panel's product type name contains "stileandraildoor" in
    ''' any letter case, and the subunit is a Panel.
    ''' </summary>
    Protected Overrides Sub SetNewSubUnitAnswers(ByVal subunit As AWindow, ByVal oContext As SubUnitUpdateLayoutContext)
        MyBase.SetNewSubUnitAnswers(subunit, oContext)

        ' Copy the answers from the original gUnit glass subunits for the non current SHFD layouts onto the new current layout SHFD door glass subunits
        Dim parentWindow As AWindow = CSSharedFunctions.GetParentWindow(subunit, SubUnitTypes.Window)
        Dim parentWindowset As AWindowset = parentWindow.ParentWindowset

        Dim currentNumberOfPanelsHigh As Single
        ' The value stays 0 when there is no windowset or no "Number of Panels Wide" question, so
        ' only an empty snapshot passes the count check below, and nothing is copied.
        If parentWindowset IsNot Nothing AndAlso parentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then currentNumberOfPanelsHigh = parentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        If CSSharedFunctions.CC_RunSlidingDoorToStileAndRailDoorWorkflows(parentWindow) AndAlso subunit.ProductType.ToString.ToLower.Contains("stileandraildoor") AndAlso (subunit.SubUnitType = SubUnitTypes.Panel) Then

            ' Setting the mapped product type on a clone leaves the parent window's own
            ' ProductType unchanged.
            Dim originalWindow As WeltaRia.AWindow = parentWindow.Clone
            originalWindow.ProductType = GetOriginalProductTypeForStileAndRailDoor(originalWindow)

            Dim originalGlassSubUnits As List(Of AWindow) = GetOriginalGlassSubUnits(originalWindow)
            ' The snapshot is used only when its size equals the panels-wide value. Position i in
            ' the snapshot is then paired with item i of parentWindow.SubUnits. For example, with
            ' three panels wide and three stored clones, a new panel whose Unit ancestor is
            ' SubUnits item 1 gets its answers from the second stored clone.
            If originalGlassSubUnits.Count = currentNumberOfPanelsHigh Then
                Dim index As Integer = 0
                For Each originalGlassSubUnit In originalGlassSubUnits
                    Dim currentGlassSubUnit As WeltaRia.AWindow = parentWindow.SubUnits.Item(index)
                    ' Only the pairing whose current subunit is this panel's Unit ancestor copies
                    ' answers, but the index still advances for every pairing.
                    If CSSharedFunctions.GetParentWindow(subunit, SubUnitTypes.Unit) Is currentGlassSubUnit Then

                        For Each originalQuestionGroup In originalGlassSubUnit.QuestionGroups
                            Dim currentQuestionGroup As QuestionGroup = subunit.QuestionGroups.Item(originalQuestionGroup.BackendName)
                            If currentQuestionGroup IsNot Nothing Then
                                For Each originalQuestion In originalQuestionGroup.Questions
                                    Dim currentQuestion As Question = currentQuestionGroup.Questions(originalQuestion.BackendName)
                                    If (currentQuestion IsNot Nothing) Then
                                        ' Menu and multi-select answers are matched by backend
                                        ' name and are copied only when the new question offers
                                        ' that answer. Other question types copy no value, yet
                                        ' AnsweredBy is still copied for every matched question.
                                        Select Case currentQuestion.QuestionType
                                            Case QuestionTypes.Float
                                                currentQuestion.CurrentFloatValue = originalQuestion.CurrentFloatValue
                                            Case QuestionTypes.String
                                                currentQuestion.CurrentStringValue = originalQuestion.CurrentStringValue
                                            Case QuestionTypes.Menu, QuestionTypes.MultiSelect
                                                If (originalQuestion.CurrentAnswer IsNot Nothing) AndAlso (currentQuestion.Answers(originalQuestion.CurrentAnswer.BackendName) IsNot Nothing) Then
                                                    currentQuestion.CurrentAnswer = currentQuestion.Answers(originalQuestion.CurrentAnswer.BackendName)
                                                End If
                                        End Select
                                        currentQuestion.AnsweredBy = originalQuestion.AnsweredBy
                                    End If
                                Next
                            End If
                        Next

                    End If
                    index += 1
                Next
            End If
        End If

    End Sub
    ''' <summary>
    ''' SlidingDoor maps to StileandRailDoor, and each folding door or window type maps to its
    ''' narrow variant, keeping the OA distinction. A Nothing window or any other product type
    ''' yields ProductTypes.None.
    ''' </summary>
    Private Function GetOriginalProductTypeForStileAndRailDoor(ByVal SourceWindow As AWindow) As ProductTypes
        Dim prodType As ProductTypes = ProductTypes.None
        If (SourceWindow IsNot Nothing) Then
            Select Case SourceWindow.ProductType
                Case ProductTypes.SlidingDoor
                    prodType = ProductTypes.StileandRailDoor
                Case ProductTypes.FoldingDoor
                    prodType = ProductTypes.FoldingDoorNarrow
                Case ProductTypes.FoldingDoorOA
                    prodType = ProductTypes.FoldingDoorNarrow_OA
                Case ProductTypes.FoldingWindow
                    prodType = ProductTypes.FoldingWindowNarrow
                Case ProductTypes.FoldingWindowOA
                    prodType = ProductTypes.FoldingWindowNarrow_OA
            End Select
        End If
        Return prodType
    End Function
    ''' <summary>
    ''' Returns the list stored in the PropertyBag under GetOriginalGlassSubUnitKey. If the window
    ''' is Nothing or has no such entry, a new empty list is returned. CType hands back the stored
    ''' list itself, so changes to the returned list alter the snapshot.
    ''' </summary>
    Public Function GetOriginalGlassSubUnits(ByVal SourceWindow As AWindow) As List(Of AWindow)
        Dim glassSubUnits As New List(Of AWindow)
        If (SourceWindow IsNot Nothing) Then
            If SourceWindow.PropertyBag.ContainsKey(GetOriginalGlassSubUnitKey(SourceWindow)) Then
                glassSubUnits = CType(SourceWindow.PropertyBag.Item(GetOriginalGlassSubUnitKey(SourceWindow)), List(Of AWindow))
            End If
        End If
        Return glassSubUnits
    End Function

    ''' <summary>
    ''' Joins series name, product type name and "GlassSubUnits" with no separator; for example,
    ''' series "A1" with SlidingDoor gives "A1SlidingDoorGlassSubUnits". When the workflow flag is
    ''' off for the Window ancestor, an empty key is returned.
    ''' </summary>
    Private Function GetOriginalGlassSubUnitKey(ByVal SourceWindow As AWindow) As String
        Dim key As String = String.Empty
        Dim parentWindow As AWindow = CSSharedFunctions.GetParentWindow(SourceWindow, SubUnitTypes.Window)
        If CSSharedFunctions.CC_RunSlidingDoorToStileAndRailDoorWorkflows(parentWindow) Then
            key = parentWindow.SeriesName & parentWindow.ProductType.ToString & "GlassSubUnits"
        End If
        Return key
    End Function

    ''' <summary>
    ''' Saves the panel snapshot, presets the glass panel type, runs the base layout update, and
    ''' then numbers intermediate stiles and rails. The base result is returned unchanged.
    ''' </summary>
    Protected Overrides Function UpdateSubUnitLayout(ByVal window As AWindow, ByVal PreviousContext As SubUnitUpdateLayoutContext) As Boolean

        ' Build the other subunit part here if the condition for the layout update is applicable

        Dim parentWindow As AWindow = CSSharedFunctions.GetParentWindow(window, SubUnitTypes.Window)
        Dim isFoldingDoor As Boolean = CSSharedFunctions.CC_IsFoldingDoorOrWindow(parentWindow)
        Dim isMultiSlide As Boolean = CSSharedFunctions.CC_IsMultiSlide(parentWindow)
        Dim isSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(parentWindow)

        ' Store the gUnit glass subunits before they get deleted
        If CSSharedFunctions.CC_RunSlidingDoorToStileAndRailDoorWorkflows(parentWindow) AndAlso (window.SubUnitType = SubUnitTypes.Window) Then
            Dim originalGlassSubUnits As New List(Of AWindow)
            For Each subunit As AWindow In window.SubUnits
                If subunit.SubUnitType = SubUnitTypes.Panel Then originalGlassSubUnits.Add(subunit.Clone)
            Next
            If originalGlassSubUnits.Count > 0 Then
                If Not window.PropertyBag.ContainsKey(GetOriginalGlassSubUnitKey(window)) Then window.PropertyBag.Add(GetOriginalGlassSubUnitKey(window), originalGlassSubUnits)
            End If
        End If

        ' If subunit type is Glass, set Panel Type to Glass
        Dim panelType As Question
        ' This applies only under folding, multi-slide or sliding parents. An existing Panel Type
        ' answer is kept, and "Glass" is set only when the parent window has at least one glass
        ' entry.
        If (window.SubUnitType = SubUnitTypes.Glass) And (isFoldingDoor Or isMultiSlide Or isSlidingDoor) Then
            panelType = window.QuestionGroups.FindQuestion("Panel Type")
            If (panelType IsNot Nothing) AndAlso ((panelType.CurrentAnswer Is Nothing) And parentWindow.glass.Count > 0) Then
                panelType.SetCurrentAnswer("Glass")
            End If
        End If


        Dim ReturnVal As Boolean = MyBase.UpdateSubUnitLayout(window, PreviousContext)

        If ((window.SubUnitType = SubUnitTypes.Intermediate_Stile) Or (window.SubUnitType = SubUnitTypes.Intermediate_Rail)) Then
            Dim INTUnit As AWindow = window

            ' The loop stops at the nearest Unit ancestor; if it reaches the root without finding
            ' one, no renaming happens.
            While INTUnit.ParentWindow IsNot Nothing AndAlso INTUnit.SubUnitType <> SubUnitTypes.Unit
                INTUnit = INTUnit.ParentWindow
            End While

            If (INTUnit.SubUnitType = SubUnitTypes.Unit) Then

                Dim INTList As New WindowList
                Dim IntType As String = ""
                If (window.SubUnitType = SubUnitTypes.Intermediate_Stile) Then
                    IntType = "Intermediate Stile"
                ElseIf (window.SubUnitType = SubUnitTypes.Intermediate_Rail) Then
                    IntType = "Intermediate Rail"
                End If

                If IntType <> "" Then
                    For Each Unit As AWindow In FindSubUnits(INTUnit, IntType)
                        INTList.Add(Unit)
                    Next

                    ' Numbering is 1-based, by position among the FindSubUnits results under that
                    ' Unit, so the third intermediate rail found becomes "Intermediate Rail 3". A
                    ' window not found in the list keeps its name.
                    For index As Integer = 1 To INTList.Count
                        If window Is INTList.Item(index - 1) Then
                            window.SubUnitName = IntType & " " & index
                            Exit For
                        End If
                    Next


                End If
            End If
        End If

        Return ReturnVal

    End Function

    Protected Overrides Sub CreateInitialSubUnits(ByVal windowset As AWindowset)
        MyBase.CreateInitialSubUnits(windowset)
    End Sub

    Protected Overrides Sub CreateInitialSubUnits(ByVal windowset As WeltaRia.AWindowset, ByVal window As WeltaRia.AWindow)
        MyBase.CreateInitialSubUnits(windowset, window)

    End Sub

#End Region


    ''' <summary>
    ''' Keeps the base names. For Frame_Split, it writes False back through the ByRef ShownSeparate,
    ''' so the caller sees frame splits as not shown separately.
    ''' </summary>
    Public Overrides Function GetSubUnitNames(ByRef windowset As WeltaRia.AWindowset, ByRef SUType As WeltaRia.SubUnitTypes, ByRef ShownSeparate As Boolean) As String()

        GetSubUnitNames = MyBase.GetSubUnitNames(windowset, SUType, ShownSeparate)

        If SUType = SubUnitTypes.Frame_Split Then ShownSeparate = False

    End Function

End Class
