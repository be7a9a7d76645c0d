' Panel-style sub units get default question answers and dimension values through two lists,
' lPanelDefaults and lDimensionDefaults. The SetStandardSubUnit_* wrappers record entries in those
' lists through AddToSubUnitValues, and the Set_All_* functions later apply them to a window tree.
' Target sub units are found by name with a recursive search, and a search can be narrowed to sub
' units under a named parent. Applying a default locks the question or dimension and reports
' whether any current value changed. The dimension path calls
' BeforeWindowDimensionChangeLogic_SnR, which pushes a rail or stile depth change onto related
' height, width and face dimensions. SyncFaceToOverallDimensions walks the tree and derives
' overall dimensions from face dimensions.
Imports ZALDETIA.Interface
Imports ZALDETIA.Declarations_All
Imports ZALDETIA.Declarations_General_Win
Imports VB = Microsoft.VisualBasic
Imports ZALDETIA.Procedures_General
Imports ZALDETIA.Procedures_File_And_Directory
Imports ZALDETIA.CommonConstants
Imports ZALDETIA.WindowsToolLibrary
Imports WeltaRia
Imports WindowList = WeltaRia.WindowList

Partial Public Class WindowQuestionFiltering_PanelStyle
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Searches depth-first, and a window is added before its children, so results come in
    ''' pre-order. An empty name matches every window, so the whole subtree comes back with
    ''' SourceWindow first; for example, a root with children A and B gives [root, A, B]. The result
    ''' includes SourceWindow itself when its name matches.
    ''' </summary>
    Private Function GetAllSubUnitsWithName(ByVal SourceWindow As Window, ByVal strSubUnitName As String) As WindowList
        Dim SubUnitList As New WindowList
        If strSubUnitName = String.Empty OrElse SourceWindow.SubUnitName = strSubUnitName Then SubUnitList.Add(SourceWindow)
        For Each SubUnit As Window In SourceWindow.SubUnits
            SubUnitList.AddRange(GetAllSubUnitsWithName(SubUnit, strSubUnitName))
        Next
        Return SubUnitList
    End Function
    ''' <summary>
    ''' Returns the first match in pre-order: SourceWindow itself, then each child subtree in turn,
    ''' stopping at the first hit. It returns Nothing when no window in the subtree has that name.
    ''' Unlike GetAllSubUnitsWithName, an empty name gets no special handling here.
    ''' </summary>
    Private Function GetSubUnitByName(ByVal SourceWindow As Window, ByVal strSubUnitName As String) As AWindow
        Dim TempWindow As Window = Nothing
        If SourceWindow.SubUnitName = strSubUnitName Then TempWindow = SourceWindow
        If TempWindow Is Nothing Then
            For Each SubUnit As Window In SourceWindow.SubUnits
                TempWindow = GetSubUnitByName(SubUnit, strSubUnitName)
                If TempWindow IsNot Nothing Then Exit For
            Next
        End If
        Return TempWindow
    End Function
    ''' <summary>
    ''' Builds the list grouped by kind in a fixed order: left stiles, right stiles, head rails,
    ''' sill rails, glass, then wood panels. Each group keeps the order in which FindSubUnits
    ''' returns its members.
    ''' </summary>
    Private Function CreateSubUnitList(ByVal ParentUnit As AWindow, ByVal SubUnitList As WindowList) As WindowList
        Dim TempList As New WindowList

        For Each SubUnit As Window In CommonConstants.FindSubUnits(ParentUnit, "Left Stile")
            TempList.Add(SubUnit)
        Next
        For Each SubUnit As Window In CommonConstants.FindSubUnits(ParentUnit, "Right Stile")
            TempList.Add(SubUnit)
        Next
        For Each SubUnit As Window In CommonConstants.FindSubUnits(ParentUnit, "Head Rail")
            TempList.Add(SubUnit)
        Next
        For Each SubUnit As Window In CommonConstants.FindSubUnits(ParentUnit, "Sill Rail")
            TempList.Add(SubUnit)
        Next
        For Each SubUnit As Window In CommonConstants.FindSubUnits(ParentUnit, "Glass")
            TempList.Add(SubUnit)
        Next
        For Each SubUnit As Window In CommonConstants.FindSubUnits(ParentUnit, "Wood Panel")
            TempList.Add(SubUnit)
        Next
        Return TempList
    End Function
    ''' <summary>
    ''' Each of these four wrappers only records a default in a list. Nothing is applied to a window
    ''' until Set_All_SubUnitQuestionCurrentAnswer or Set_All_SubUnitDimensionCurrentAnswer runs.
    ''' </summary>
    Private Sub SetStandardSubUnit_QuestionAnswer(ByRef SourceWindow As Window, ByVal strSubUnitName As String, ByVal strQuestionGroup As String, ByVal strQuestion As String, ByVal strAnswer As String, Optional ByVal strParentSubUnitName As String = "")
        AddToSubUnitValues(lPanelDefaults, strParentSubUnitName, strSubUnitName, strQuestionGroup, strQuestion, strAnswer)
    End Sub
    ''' <summary>
    ''' The Single value is converted to a String when it is passed to AddToSubUnitValues, so for
    ''' example 1.5 is stored as "1.5". Set_All_* later checks it with IsNumeric before using it as
    ''' a float.
    ''' </summary>
    Private Sub SetStandardSubUnit_QuestionFloatValue(ByRef SourceWindow As Window, ByVal strSubUnitName As String, ByVal strQuestionGroup As String, ByVal strQuestion As String, ByVal sAnswer As Single, Optional ByVal strParentSubUnitName As String = "")
        AddToSubUnitValues(lPanelDefaults, strParentSubUnitName, strSubUnitName, strQuestionGroup, strQuestion, sAnswer)
    End Sub
    ''' <summary>
    ''' Dimension defaults always use "Dimension" as the question group. The dimension name goes in
    ''' the Question field, which is later used as the key into a window's Dimensions.
    ''' </summary>
    Private Sub SetStandardSubUnit_DimensionCurrentAnswer(ByRef SourceWindow As Window, ByVal strSubUnitName As String, ByVal strDimension As String, ByVal strAnswer As String, Optional ByVal strParentSubUnitName As String = "")
        AddToSubUnitValues(lDimensionDefaults, strParentSubUnitName, strSubUnitName, "Dimension", strDimension, strAnswer)
    End Sub
    Private Sub SetStandardSubUnit_DimensionFloatValue(ByRef SourceWindow As Window, ByVal strSubUnitName As String, ByVal strDimension As String, ByVal sAnswer As Single, Optional ByVal strParentSubUnitName As String = "")
        AddToSubUnitValues(lDimensionDefaults, strParentSubUnitName, strSubUnitName, "Dimension", strDimension, sAnswer)
    End Sub
    ''' <summary>
    ''' The parameter shadows the field of the same name, so the caller decides which list is
    ''' updated: lPanelDefaults or lDimensionDefaults.
    ''' </summary>
    Private Sub AddToSubUnitValues(ByVal lPanelDefaults As List(Of PanelDefaults), ByVal strParentSubUnitName As String, ByVal strSubUnitName As String, ByVal strQuestionGroupName As String, ByVal strQuestionName As String, ByVal strAnswerName As String)
        For i As Integer = 0 To lPanelDefaults.Count - 1
            Dim lPanelDefault As PanelDefaults = lPanelDefaults(i)
            ' A matching entry needs the same parent, sub unit, group and question, and a
            ' different answer. If an entry already holds the same answer, it does not match, so
            ' the loop runs on and another identical entry is appended below.
            If lPanelDefault.SubUnitName = strSubUnitName And lPanelDefault.QuestionGroup = strQuestionGroupName And lPanelDefault.Question = strQuestionName And lPanelDefault.Answer <> strAnswerName And lPanelDefault.ParentSubUnitName = strParentSubUnitName Then
                lPanelDefault.Answer = strAnswerName
                ' Writes the changed element back by index, so the new answer stays in the list
                ' even if PanelDefaults is a value type and the loop variable is only a copy.
                lPanelDefaults(i) = lPanelDefault
                Exit Sub
            End If
        Next
        ' No entry matched, so the default is appended. Entries are applied later in list order.
        Dim lPanelDefault2 As New PanelDefaults
        lPanelDefault2.ParentSubUnitName = strParentSubUnitName
        lPanelDefault2.SubUnitName = strSubUnitName
        lPanelDefault2.QuestionGroup = strQuestionGroupName
        lPanelDefault2.Question = strQuestionName
        lPanelDefault2.Answer = strAnswerName
        lPanelDefaults.Add(lPanelDefault2)
    End Sub
    ''' <summary>
    ''' Returns True if any targeted question's current value differed before it was overwritten. A
    ''' default whose group or question is missing on a window is skipped for that window; the
    ''' Grille Type default is the one exception.
    ''' </summary>
    Private Function Set_All_SubUnitQuestionCurrentAnswer(ByRef SourceWindow As Window) As Boolean
        Dim bCurrentAnswerChanged As Boolean = False
        For Each lPanelDefault As PanelDefaults In lPanelDefaults
            Dim lSubUnitList As WindowList
            ' With a parent name, every sub unit of that name anywhere in the tree is a parent.
            ' Without one, SourceWindow alone is the parent.
            If Len(lPanelDefault.ParentSubUnitName) > 0 Then
                lSubUnitList = GetAllSubUnitsWithName(SourceWindow, lPanelDefault.ParentSubUnitName)
            Else
                lSubUnitList = New WindowList
                lSubUnitList.Add(SourceWindow)
            End If
            For Each ParentWindow As Window In lSubUnitList
                ' The parent itself is included when it carries the target name, because
                ' GetAllSubUnitsWithName checks its starting window first.
                Dim lWindowList As WindowList = GetAllSubUnitsWithName(ParentWindow, lPanelDefault.SubUnitName)

                For Each oW As Window In lWindowList
                    Dim lQuestionGroup As QuestionGroup = oW.QuestionGroups(lPanelDefault.QuestionGroup)
                    If Not lQuestionGroup Is Nothing Then
                        Dim lQuestion As Question = lQuestionGroup.Questions(lPanelDefault.Question)
                        If Not lQuestion Is Nothing Then
                            Select Case lQuestion.QuestionType

                                Case QuestionTypes.ListType, QuestionTypes.ReferenceListType
                                    Dim lAnswer As Answer = lQuestion.Answers(lPanelDefault.Answer)
                                    If Not lAnswer Is Nothing Then
                                        ' Only the chosen answer is left visible, so the question
                                        ' offers just that one choice. Nothing changes when the
                                        ' answer name is not in the list.
                                        Call lQuestion.HideAllAnswers()
                                        lAnswer.Visible = True
                                        If Not lQuestion.CurrentAnswer Is lAnswer Then bCurrentAnswerChanged = True
                                        lQuestion.CurrentAnswer = lAnswer
                                    End If

                                Case QuestionTypes.FloatType
                                    If IsNumeric(lPanelDefault.Answer) Then
                                        ' Values closer than 0.001 do not count as a change, but
                                        ' the value is still assigned. For example, current 2.0
                                        ' and default "2.0005" differ by 0.0005, so nothing is
                                        ' flagged, yet 2.0005 is written.
                                        If Not Math.Abs(lQuestion.CurrentFloatValue - CSng(lPanelDefault.Answer)) < 0.001 Then bCurrentAnswerChanged = True
                                        lQuestion.CurrentFloatValue = lPanelDefault.Answer
                                    End If

                                Case QuestionTypes.StringType
                                    If lQuestion.CurrentStringValue <> lPanelDefault.Answer Then bCurrentAnswerChanged = True
                                    lQuestion.CurrentStringValue = lPanelDefault.Answer

                            End Select
                            ' The question is locked for every question type once it is found,
                            ' even if the answer lookup above found nothing.
                            lQuestion.Locked = True
                        End If
                    Else
                        ' A window without a "Grilles" group can still get a grille type. The
                        ' answer text is used as a key into AllGrilleApps.
                        If lPanelDefault.QuestionGroup = "Grilles" And lPanelDefault.Question = "Grille Type" Then
                            Dim lGAI As ParadigmPlus.AGrilleApp = oW.AllGrilleApps(CType(lPanelDefault.Answer, String))
                            If Not lGAI Is Nothing Then
                                If Not oW.GrilleEngine Is Nothing Then
                                    ' The grille app is applied only when the window has none yet
                                    ' or has one with a different GAI. This avoids reapplying the
                                    ' same grille app.
                                    If oW.Grilleapp Is Nothing OrElse lGAI.GAI <> oW.Grilleapp.GAI Then
                                        oW.GrilleEngine.ApplyGrilleAppToWindow(oW, lGAI)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        Return bCurrentAnswerChanged
    End Function
    ''' <summary>
    ''' "Rail Radius" entries run first because BeforeWindowDimensionChangeLogic_SnR reads "Rail
    ''' Radius" to compute the head rail face. The radius therefore has to be set before the depth
    ''' entries reach it. The second loop applies every entry, including the radius entries again.
    ''' </summary>
    Private Function Set_All_SubUnitDimensionCurrentAnswer(ByRef SourceWindow As Window) As Boolean
        Dim bCurrentAnswerChanged As Boolean = False
        For Each lPanelDefault As PanelDefaults In lDimensionDefaults
            If lPanelDefault.Question = "Rail Radius" Then
                ' Or, not OrElse, is used so that every entry is applied even after a change has
                ' already been seen.
                bCurrentAnswerChanged = bCurrentAnswerChanged Or Set_SubUnitDimensionCurrentAnswer(SourceWindow, lPanelDefault)
            End If
        Next

        For Each lPanelDefault As PanelDefaults In lDimensionDefaults
            bCurrentAnswerChanged = bCurrentAnswerChanged Or Set_SubUnitDimensionCurrentAnswer(SourceWindow, lPanelDefault)
        Next
        Return bCurrentAnswerChanged
    End Function
    Private Function Set_SubUnitDimensionCurrentAnswer(ByVal SourceWindow As Window, ByVal lPanelDefault As PanelDefaults) As Boolean
        Dim pp As CommonLibrary.ParadigmPerformance = Nothing
        Dim pr As CommonLibrary.ParadigmPerformance = Nothing
        ' Multiplying the two Boolean results acts as a logical And: True*True is (-1)*(-1) = 1,
        ' which is nonzero and so True, while any False gives 0. Both sides are always evaluated.
        If (Not SourceWindow.ParentCommon Is Nothing AndAlso Not SourceWindow.ParentCommon.paradigmPerformanceList Is Nothing) * (bRunPerformance = True) Then
            pp = SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 251", "Set_SubUnitDimensionCurrentAnswer")
            pp.Start()
        End If
        Dim bCurrentAnswerChanged As Boolean = False
            Dim lSubUnitList As WindowList
            ' Finds the parent and target windows the same way as
            ' Set_All_SubUnitQuestionCurrentAnswer.
            If Len(lPanelDefault.ParentSubUnitName) > 0 Then
                lSubUnitList = GetAllSubUnitsWithName(SourceWindow, lPanelDefault.ParentSubUnitName)
            Else
                lSubUnitList = New WindowList
                lSubUnitList.Add(SourceWindow)
            End If
            For Each ParentWindow As Window In lSubUnitList
                Dim lWindowList As WindowList = GetAllSubUnitsWithName(ParentWindow, lPanelDefault.SubUnitName)
                For Each oW As Window In lWindowList
                    ' The dimension is looked up by the name stored in the entry's Question field.
                    Dim lDimension As Dimension = oW.Dimensions(lPanelDefault.Question)
                    If Not lDimension Is Nothing Then
                        Select Case lDimension.QuestionType
                            Case QuestionTypes.ListType
                                Dim lAnswer As Answer = lDimension.Answers(lPanelDefault.Answer)
                                If Not lAnswer Is Nothing Then
                                    ' As with list questions, only the chosen answer is left
                                    ' visible.
                                    lDimension.Answers.HideAllAnswers()
                                    lAnswer.Visible = True
                                    If Not lDimension.CurrentAnswer Is lAnswer Then
                                        bCurrentAnswerChanged = True
                                        If (Not SourceWindow.ParentCommon Is Nothing AndAlso Not SourceWindow.ParentCommon.paradigmPerformanceList Is Nothing) * (bRunPerformance = True) Then
                                            pr = SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 251", "Call to TrackDimensionChange")
                                            pr.Start()
                                        End If
                                        lDimension.CurrentAnswer = lAnswer
                                        If Not pr Is Nothing Then pr.Stop()
                                    End If
                                    ' This runs even when the answer was already current, and it
                                    ' gets the same Dimension as new and old.
                                    Call BeforeWindowDimensionChangeLogic_SnR(lDimension, lDimension, oW)
                                End If

                            ' Nothing is tracked when the stored value is not numeric or lies
                            ' within 0.001 of the current value.
                            Case QuestionTypes.FloatType
                                If IsNumeric(lPanelDefault.Answer) Then
                                    If Not Math.Abs(lDimension.Value - CType(lPanelDefault.Answer, Single)) < 0.001 Then
                                        bCurrentAnswerChanged = True
                                        If (Not SourceWindow.ParentCommon Is Nothing AndAlso Not SourceWindow.ParentCommon.paradigmPerformanceList Is Nothing) * (bRunPerformance = True) Then
                                            pr = SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 251", "Call to TrackDimensionChange 2")
                                            pr.Start()
                                        End If
                                        ' TrackDimensionChange is used instead of a direct
                                        ' assignment, and it runs only when the values are not
                                        ' exactly equal.
                                        If lDimension.Value <> CType(lPanelDefault.Answer, Single) Then oW.TrackDimensionChange(lDimension, lPanelDefault.Answer)
                                        If Not pr Is Nothing Then pr.Stop()
                                    End If
                                End If

                        End Select
                        ' Every dimension that is found ends up locked, visible and marked Shown,
                        ' whether or not its value changed or its answer was found.
                        lDimension.Locked = True
                        lDimension.Visible = True
                        lDimension.CommonLogicValue = CommonLogicValues.Shown
                    End If
                Next
            Next
        If Not pp Is Nothing Then pp.Stop()
        Return bCurrentAnswerChanged
    End Function
    ''' <summary>
    ''' Hides every question in every group of each matching sub unit. An empty name reaches every
    ''' window in the subtree.
    ''' </summary>
    Private Sub HideAllQuesions(ByRef SourceWindow As Window, ByVal strSubUnitName As String)
        Dim lWindowList As WindowList = GetAllSubUnitsWithName(SourceWindow, strSubUnitName)
        For Each oW As Window In lWindowList
            For Each QuestionGroup As QuestionGroup In oW.QuestionGroups
                QuestionGroup.HideAllQuestions()
            Next
        Next
    End Sub
    ''' <summary>
    ''' Starts from the first matching sub unit's Height. For head and sill rails, an "Overall Rail
    ''' Width" dimension replaces it with that value minus the panel sticking width, so 3.0 with a
    ''' sticking width of 0.5 gives 2.5. If several such dimensions exist, the last one wins.
    ''' Returns 0 when no sub unit matches.
    ''' </summary>
    Private Function GetSubUnitHeight(ByVal oW As Window, ByVal strSubUnitName As String) As Single
        Dim adBase As AWindow = GetSubUnitByName(oW, strSubUnitName)
        Dim sngHeight As Single = 0.0
        If Not adBase Is Nothing Then
            sngHeight = adBase.Height
            For Each lDimension As Dimension In adBase.Dimensions
                Dim strDimName As String = lDimension.DisplayName
                If lDimension.DisplayName = "Overall Rail Width" And (strSubUnitName = "Head Rail" Or strSubUnitName = "Sill Rail") Then
                    sngHeight = lDimension.Value - CSSharedFunctions.GetSRPanelStickingWidth(oW)
                End If
            Next
            Return sngHeight
        Else
            Return 0.0
        End If
    End Function
    ''' <summary>
    ''' Only Rail_Stile_Depth and Intermed_Rail_Location changes have effects here; every other
    ''' measurement kind falls through the Select Case.
    ''' </summary>
    Public Sub BeforeWindowDimensionChangeLogic_SnR(ByVal NewDimension As ParadigmPlus.Dimension, ByVal OldDimension As Dimension, ByVal SourceWindow As AWindow)
        Select Case NewDimension.MeasurementKind
            Case MeasurementTypes.Rail_Stile_Depth
                Dim lBackRail As Dimension = Nothing
                Dim lAnswer As ParadigmPlus.Answer = Nothing

                Dim lHeadBackRail As Dimension = SourceWindow.Dimensions.FindByType(MeasurementTypes.Top_Rail_Back)
                ' Any window with a Top_Rail_Back dimension copies the new depth into it.
                If Not lHeadBackRail Is Nothing Then lHeadBackRail.Value = NewDimension.Value

                ' lBackRail is found only for rails whose name contains "Sill" or "Head". It
                ' serves only as the gate for the head rail update further down.
                If SourceWindow.SubUnitType = SubUnitTypes.Stile_And_Rail_Rail Then
                    If SourceWindow.SubUnitName.Contains("Sill") Then
                        lBackRail = SourceWindow.Dimensions.Item("Rail Width")
                    ElseIf SourceWindow.SubUnitName.Contains("Head") Then
                        lBackRail = SourceWindow.Dimensions.Item("Rail Width")
                    End If
                End If

                ' For an intermediate rail, a positive depth becomes its Height. The parametric is
                ' then resynced, and only when the height actually changed.
                If SourceWindow.SubUnitType = SubUnitTypes.Stile_And_Rail_Intermediate_Rail And NewDimension.Value > 0 Then
                    Dim lHeight As Dimension = SourceWindow.Dimensions.FindByType(MeasurementTypes.Height)
                    If Not lHeight Is Nothing Then
                        If lHeight.Value <> NewDimension.Value Then
                            lHeight.Value = NewDimension.Value
                            Dim srad = TryCast(SourceWindow.ADP, SnRIntermediateRailParametric)
                            If Not srad Is Nothing Then
                                srad.SyncFromAssigned()
                            End If
                        End If
                    End If
                End If
                ' For an intermediate stile, a positive depth becomes its Width, with the same
                ' conditional resync.
                If SourceWindow.SubUnitType = SubUnitTypes.Stile_And_Rail_Intermediate_Stile And NewDimension.Value > 0 Then
                    Dim lWidth As Dimension = SourceWindow.Dimensions.FindByType(MeasurementTypes.Width)
                    If Not lWidth Is Nothing Then
                        If lWidth.Value <> NewDimension.Value Then
                            lWidth.Value = NewDimension.Value
                            Dim srad = TryCast(SourceWindow.ADP, SnRIntermediateStileParametric)
                            If Not srad Is Nothing Then
                                srad.SyncFromAssigned()
                            End If
                        End If
                    End If
                End If
                If Not lBackRail Is Nothing Then

                    ' For a head rail, a positive depth becomes its Height. The resync runs even
                    ' when the height was already equal.
                    If SourceWindow.SubUnitType = SubUnitTypes.Stile_And_Rail_Rail And SourceWindow.SubUnitName.Contains("Head") And NewDimension.Value > 0 Then
                        Dim lHeight As Dimension = SourceWindow.Dimensions.FindByType(MeasurementTypes.Height)
                        If Not lHeight Is Nothing Then
                            lHeight.Value = NewDimension.Value
                            Dim srad = TryCast(SourceWindow.ADP, StileAndRailRail)
                            If Not srad Is Nothing Then
                                srad.SyncFromAssigned()
                            End If
                        End If
                        Dim cc As ParadigmPlus.AWindow = SourceWindow
                        Dim q As String = "General Sash Or Slab Options"
                        Dim qu As String = "Head Rail Shape"
                        Dim handedness As Boolean = False
                        Dim why As String = ""
                        Dim s As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(cc, q, qu, handedness, why)

                        ' For an arched-inside head rail, the face adds the arch drop to the
                        ' depth. For example, depth 2 and a drop of 0.5 from the radius and width
                        ' give a face of 2.5.
                        If s = "RectOutArchIn" Then
                            Dim lrad As Dimension = SourceWindow.Dimensions.Item("Rail Radius")
                            Dim lface As Dimension = SourceWindow.Dimensions.Item("Rail Face")
                            If Not lrad Is Nothing AndAlso Not lface Is Nothing Then
                                Dim m As Double = CalculateDrop(lrad.Value, SourceWindow.Width)
                                lface.Value = NewDimension.Value + m
                            End If
                        End If
                    End If

                End If

            Case MeasurementTypes.Intermed_Rail_Location
                ' The centerline is location minus sill rail height, glazing bead offset and this
                ' rail's own height. For example, 30 - 4 - 0.5 - 3 = 22.5.
                If NewDimension.BackendName = "Intermediate Rail Location from Bottom of Slab" Then
                    Dim irDim As Dimension = SourceWindow.Dimensions.FindByType(MeasurementTypes.Intermed_Rail_Centerline)
                    If Not irDim Is Nothing Then
                        Dim parentw As AWindow = GetParentWindow(SourceWindow, SubUnitTypes.Main_Unit)
                        Dim parentr As AWindow = GetParentWindow(SourceWindow, SubUnitTypes.Stile_And_Rail_Panel)
                        If Not parentw Is Nothing AndAlso Not parentr Is Nothing Then
                            Dim railaw As ParadigmPlus.Window = FindChildSubUnit(parentr, "Sill Rail")
                            If Not railaw Is Nothing Then
                                SourceWindow.TrackDimensionChange(irDim, NewDimension.Value - railaw.Height - GetStile_And_RailGlazingBeadDetailOffset(parentr) - SourceWindow.Height)
                                ' If the tracked change did not land on the computed value, the
                                ' location is worked back from the centerline so the two stay consistent.
                                If Not CommonConstants.SinglesAreEqual(irDim.Value, NewDimension.Value - railaw.Height - GetStile_And_RailGlazingBeadDetailOffset(parentr) - SourceWindow.Height) Then
                                    NewDimension.Value = irDim.Value + railaw.Height + GetStile_And_RailGlazingBeadDetailOffset(parentr) + SourceWindow.Height
                                End If
                            End If
                        End If
                    End If
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Reads the head rail shape once for the whole window. Each dimension that has an overall
    ''' counterpart then sets that counterpart from its face value.
    ''' </summary>
    Public Sub SyncFaceToOverallDimensions(ByVal SourceWindow As Window)
        Dim shape As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "General Sash Or Slab Options", "Head Rail Shape", False, "")
        For Each lDimension As Dimension In SourceWindow.Dimensions
            Dim lOverallDimension As Dimension = GetOverallDimensionFromFace(SourceWindow, lDimension)
            If Not lOverallDimension Is Nothing Then
                Dim lAdder As Single
                Select Case SourceWindow.SubUnitType
                    Case SubUnitTypes.Stile_And_Rail_Intermediate_Rail, SubUnitTypes.Stile_And_Rail_Intermediate_Stile
                        ' A centerline dimension gets no overall value here. Exit Select skips
                        ' only the rest of the Select Case, so the visibility and lock steps below
                        ' still run.
                        If lDimension.MeasurementKind = MeasurementTypes.Intermed_Rail_Centerline Then
                            Dim w As Window = GetParentWindow(SourceWindow, SubUnitTypes.Stile_And_Rail_Panel)
                            If w Is Nothing OrElse w.SubUnitType <> SubUnitTypes.Stile_And_Rail_Panel Then
                                Exit Select
                            End If
                        Else
                            lAdder = GetStile_And_RailGlazingBeadDetailOffset(SourceWindow)
                            ' Intermediate rails and stiles carry the bead offset on both sides.
                            ' For example, a face of 2 with an offset of 0.25 gives an overall of
                            ' 2.5.
                            lOverallDimension.Value = lDimension.Value + 2 * lAdder
                        End If
                    Case SubUnitTypes.Stile_And_Rail_Rail, SubUnitTypes.Stile_And_Rail_Stile
                        lAdder = GetStile_And_RailGlazingBeadDetailOffset(SourceWindow)
                        ' For an arched-inside head rail, the overall value and the face both come
                        ' from "Rail Width" rather than from the face. The overall is Rail Width
                        ' plus one offset, and the face is Rail Width plus the arch drop; "Rail
                        ' Height" then copies that face.
                        If SourceWindow.SubUnitType = SubUnitTypes.Stile_And_Rail_Rail And SourceWindow.SubUnitName.Contains("Head") And shape = "RectOutArchIn" Then
                            Dim lR As Dimension = SourceWindow.Dimensions.Item("Rail Radius")
                            If Not lR Is Nothing Then
                                Dim m As Double = CalculateDrop(lR.Value, SourceWindow.Width)
                                If Not SourceWindow.Dimensions.Item("Rail Width") Is Nothing Then
                                    lOverallDimension.Value = SourceWindow.Dimensions.Item("Rail Width").Value + lAdder
                                    lDimension.Value = SourceWindow.Dimensions.Item("Rail Width").Value + m
                                    If Not SourceWindow.Dimensions.Item("Rail Height") Is Nothing Then
                                        SourceWindow.Dimensions.Item("Rail Height").Value = lDimension.Value
                                    End If
                                End If
                            End If

                        Else
                            ' Outer rails and stiles add the offset only once.
                            lOverallDimension.Value = lDimension.Value + lAdder
                        End If
                End Select
                ' For head and sill rails, a "Rail Width" of depth kind keeps its display name and
                ' stays visible.
                If (SourceWindow.SubUnitName = "Sill Rail" Or SourceWindow.SubUnitName = "Head Rail") AndAlso Not SourceWindow.Dimensions.Item("Rail Width") Is Nothing AndAlso SourceWindow.Dimensions.Item("Rail Width").MeasurementKind = MeasurementTypes.Rail_Stile_Depth Then
                    SourceWindow.Dimensions.Item("Rail Width").DisplayName = "Rail Width"
                    SourceWindow.Dimensions.Item("Rail Width").Visible = True
                End If

                lOverallDimension.Visible = True
                lOverallDimension.Locked = True
                lOverallDimension.CommonLogicValue = CommonLogicValues.None
                lOverallDimension.CommonLocked = CommonLock.Lock_None
                lDimension.Visible = True
                lDimension.Locked = True
            End If
            ' This check covers every dimension, including ones without an overall counterpart,
            ' and it can hide a dimension that the block above has just shown.
            If Not ShowDimensionforCommon(SourceWindow, lDimension) Then
                lDimension.Visible = False
                lDimension.CommonLogicValue = CommonLogicValues.Hidden
            End If
        Next
        ' Children are synced after the window's own dimensions, so the whole subtree is done
        ' before the main unit unlocks its intermediate rail locations below.
        For Each w As Window In SourceWindow.SubUnits
            SyncFaceToOverallDimensions(w)
        Next
        If SourceWindow.SubUnitType = SubUnitTypes.Main_Unit Then
            UnlockIntermediateRailLocations(SourceWindow)
        End If
    End Sub

End Class
