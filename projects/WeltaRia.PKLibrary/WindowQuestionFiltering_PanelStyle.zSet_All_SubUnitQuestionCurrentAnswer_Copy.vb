' Pushes stored panel defaults onto the sub-units of a source window and then reconciles the
' dimensions that depend on them. Question defaults come from lPanelDefaults and dimension
' defaults from lDimensionDefaults. For each default, a container list is resolved from the slab,
' parent or source window, and every sub-unit with the default's SubUnitName inside it is updated.
' Each dimension default then goes through BeforeWindowDimensionChangeLogic_SnR_Copy, which pushes
' the value into linked measurements and parametric ADPs. SyncFaceToOverallDimensions_Copy
' recurses through the sub-unit tree to keep face and overall dimensions and their locks
' consistent. The Boolean functions return True once any question or dimension value has actually
' changed.
Option Strict Off
Option Explicit On

Imports TormeVex
Imports ZALDETIA.Interface
Imports WeltaRia
Imports ZALDETIA.WindowClassLibrary
Imports ZALDETIA.ClassLibrary
Imports WeltaRia.PK200
Imports WeltaRia.PK2


Partial Public Class WindowQuestionFiltering_PanelStyle
    Inherits VSAPKLibrary


    ''' <summary>
    ''' Applies every question default to the matching sub-units and reports whether any current
    ''' answer moved. Answer and Flag questions pick an Answer by name, Number questions take a
    ''' parsed Single and Text questions take the string. When the named group is missing, a Grilles
    ''' default is applied through the grille engine instead. History entries are written only when
    ''' CanViewQAScriptHistory is on.
    ''' </summary>
    Private Function zSet_All_SubUnitQuestionCurrentAnswer_Copy(ByRef SourceWindow As Window) As Boolean
        Dim Answer As Answer
        Dim BO As Object
        Dim bCurrentAnswerChanged As Boolean = False
        Dim F As QuestionGroup
        Dim oSubUnit As Window
        Dim oSubUnitList As WindowList
        Dim q As Question
        Dim oApps As AGrilleApp
        ' Containers are chosen per default. With a slab name, the slab lookup is replaced by the
        ' parent lookup whenever a parent name is also set, so the parent list is the one
        ' searched. With only a parent name, that list is used. With neither, the source window
        ' alone is the container.
        For Each oDefault In lPanelDefaults
            If Len(oDefault.SlabSubUnitName) > 0 Then
                oSubUnitList = GetAllSubUnitsWithName(SourceWindow, oDefault.SlabSubUnitName)
                If Len(oDefault.ParentSubUnitName) > 0 Then
                    oSubUnitList = GetAllSubUnitsWithName(SourceWindow, oDefault.ParentSubUnitName)
                End If
            ElseIf Len(oDefault.ParentSubUnitName) > 0 Then
                oSubUnitList = GetAllSubUnitsWithName(SourceWindow, oDefault.ParentSubUnitName)
            Else
                oSubUnitList = New WindowList
                oSubUnitList.Add(SourceWindow)
            End If
            For Each oSubUnitSlab As Window In oSubUnitList
                ' Reassigning oSubUnitList here does not disturb the enclosing For Each, because
                ' VB gets the enumerator once at loop start. The outer loop keeps walking the
                ' original container list while this variable now holds the sub-units found inside
                ' the current container.
                oSubUnitList = GetAllSubUnitsWithName(oSubUnitSlab, oDefault.SubUnitName)
                For Each oSubunit In oSubUnitList
                    ' The group is looked up by the default's QuestionGroup name. A Nothing result
                    ' skips the question logic and falls through to the grille handling in the
                    ' Else branch.
                    F = oSubunit.QuestionGroups(oDefault.QuestionGroup)
                    If F IsNot Nothing Then
                        BO = F.Questions(oDefault.Question)
                        If BO IsNot Nothing Then
                            q = CType(BO, Question)
                            Select Case q.QuestionType
                                ' The answer is made visible even when it is already current. The
                                ' flag and history entry are raised only when the Answer instance
                                ' differs by reference from CurrentAnswer.
                                Case QuestionTypes.Answer, QuestionTypes.Flag
                                    Answer = q.Answers(oDefault.Answer)
                                    If Answer IsNot Nothing Then
                                        Answer.Visible = True
                                        If q.CurrentAnswer IsNot Answer Then
                                            bCurrentAnswerChanged = True
                                            q.CurrentAnswer = Answer
                                            If (ParadigmPlusAppConfigTyped.CanViewQAScriptHistory) Then AddQAScriptHistory(Nothing, F.BackendName, q.BackendName, Answer.BackendName, QAHistoryActions.Changed, "", oSubunit)
                                        End If
                                    End If
                                Case QuestionTypes.Number
                                    ' A Number default whose Answer is not numeric is skipped
                                    ' silently for this sub-unit.
                                    If IsNumeric(oDefault.Answer) Then
                                        ' Differences under 0.001 count as equal. With a current
                                        ' value of 12.0004 and a default of "12", the gap of
                                        ' 0.0004 changes nothing, but a default of "12.5" differs
                                        ' by 0.4996 and is written.
                                        If Math.Abs(q.CurrentFloatValue - CType(oDefault.Answer, Single)) >= 0.001 Then
                                            bCurrentAnswerChanged = True
                                            q.CurrentFloatValue = CType(oDefault.Answer, Single)

                                            If (ParadigmPlusAppConfigTyped.CanViewQAScriptHistory) Then AddQAScriptHistory(Nothing, F.BackendName, q.BackendName, CStr(oDefault.Answer), QAHistoryActions.Changed, "", oSubunit)

                                        End If
                                    End If
                                Case QuestionTypes.Text
                                    ' Option Strict Off lets the late-bound Answer be compared
                                    ' directly with the string. Any textual difference marks a
                                    ' change.
                                    If q.CurrentStringValue <> oDefault.Answer Then
                                        bCurrentAnswerChanged = True
                                        q.CurrentStringValue = CStr(oDefault.Answer)
                                        If (ParadigmPlusAppConfigTyped.CanViewQAScriptHistory) Then AddQAScriptHistory(Nothing, F.BackendName, q.BackendName, CStr(oDefault.Answer), QAHistoryActions.Changed, "", oSubunit)
                                    End If

                            End Select
                        End If
                    Else
                        ' Only the default naming group "Grilles" and question "Grille Type" is
                        ' handled when the group is absent. Its Answer names an entry in
                        ' AllGrilleApps on the sub-unit.
                        If oDefault.QuestionGroup = "Grilles" And oDefault.Question = "Grille Type" Then
                            oApps = oSubunit.AllGrilleApps.Item(oDefault.Answer)
                            If oApps IsNot Nothing Then
                                If oSubunit.GrilleEngine IsNot Nothing Then
                                    ' OrElse keeps Grilleapp from being dereferenced when no
                                    ' grille is applied yet. A grille that is already applied is
                                    ' reapplied only when its GAI differs from the chosen app's.
                                    If oSubunit.Grilleapp Is Nothing OrElse Not oApps.GAI = oSubunit.Grilleapp.GAI Then
                                        oSubunit.GrilleEngine.ApplyGrilleAppToWindow(oSubunit, oApps)
                                    End If
                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next
        ' Applying a grille app does not set this flag, so only question answer changes are
        ' reported.
        Return bCurrentAnswerChanged
    End Function

    ''' <summary>
    ''' Applies the dimension defaults first and then recomputes the intermediate rail locations
    ''' inside every child window of the source. The result is True if either phase changed a value.
    ''' </summary>
    Private Function zSet_All_SubUnitDimensionCurrentAnswer_Copy(ByRef SourceWindow As Window) As Boolean
        Dim VSIWindow As AWindow
        Dim bCurrentAnswerChanged As Boolean = False
        Dim VSIDimension As Dimension
        Dim VSIOverallDimension As Dimension
        Dim VSINewIRDimension As Single
        Dim VSINewIRDimensionBS As Single
        Dim VSIWindowslist As IEnumerator
        Dim VSIIRWindowList As List(Of AWindow)


        ' The defaults pass supplies the starting flag, so the rail pass below can only turn it
        ' on, never reset it.
        bCurrentAnswerChanged = zSet_SubUnitDimensionCurrentAnswer_Copy(SourceWindow)

        ' Only sub-units of type sutChildWindow are scanned for intermediate rails.
        VSIWindowslist = SourceWindow.SubUnits.GetByType(SubUnitTypes.sutChildWindow).GetEnumerator

        Do While VSIWindowslist.MoveNext
            VSIWindow = CType(VSIWindowslist.Current, AWindow)
            VSIIRWindowList = FindSubUnits(VSIWindow, "Intermediate Rail")
            For Each VSIIRWindow In VSIIRWindowList
                VSIOverallDimension = VSIIRWindow.Dimensions("Intermediate Rail Location from Bottom of Slab")
                VSINewIRDimensionBS = zOffsetsIntermediateRailLocationsFromBottomOfSlab(VSIIRWindow, SourceWindow, VSIWindow, VSIIRWindow.SubUnitName)
                ' SinglesAreEqual guards the write, so a recomputed value equal to the stored one
                ' neither rewrites the dimension nor flags a change.
                If Not SinglesAreEqual(VSIOverallDimension.Value, VSINewIRDimensionBS) Then
                    VSIOverallDimension.Value = VSINewIRDimensionBS
                    bCurrentAnswerChanged = True
                End If
                VSIDimension = VSIIRWindow.Dimensions("Intermediate Rail Location")
                VSINewIRDimension = zOffsetsIntermediateRailLocations(VSIIRWindow, SourceWindow, VSIWindow, VSIIRWindow.SubUnitName)
                If Not SinglesAreEqual(VSIDimension.Value, VSINewIRDimension) Then
                    VSIDimension.Value = VSINewIRDimension
                    ' The rail is moved so that it sits at the new location measured from its
                    ' parent's StartY. For example, a parent StartY of 10 and a new location of 30
                    ' give a rail StartY of 40. A rail without a parent keeps its position and
                    ' only its dimension changes.
                    If VSIIRWindow.ParentWindow IsNot Nothing Then
                        VSIIRWindow.StartY = VSIIRWindow.ParentWindow.StartY + VSINewIRDimension
                    End If
                    bCurrentAnswerChanged = True
                End If
            Next
        Loop

        Return bCurrentAnswerChanged

    End Function


    ''' <summary>
    ''' Walks lDimensionDefaults with the same container resolution as the question pass, matching
    ''' each sub-unit dimension by the default's Question name. Answer-type dimensions take a named
    ''' answer and Number dimensions take a parsed Single. When bRunPerformance is on and the parent
    ''' common has a performance list, the whole pass and each individual write are timed.
    ''' </summary>
    Private Function zSet_SubUnitDimensionCurrentAnswer_Copy(ByVal SourceWindow As Window) As Boolean
        Dim BO As Object
        Dim bCurrentAnswerChanged As Boolean = False
        Dim A As Answer
        Dim D As Dimension
        Dim oSubUnit As Window
        Dim oSubUnitList As WindowList

        Dim lPerf As TormeVex.ParadigmPerformance = Nothing
        Dim lPerf2 As TormeVex.ParadigmPerformance = Nothing

        If SourceWindow.ParentCommon IsNot Nothing AndAlso SourceWindow.ParentCommon.paradigmPerformanceList IsNot Nothing And bRunPerformance Then
            lPerf = SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 251", "Set_SubUnitDimensionCurrentAnswer_Copy")
            lPerf.Start()
        End If

        For Each oDefault In lDimensionDefaults
            If Len(oDefault.SlabSubUnitName) > 0 Then
                oSubUnitList = GetAllSubUnitsWithName(SourceWindow, oDefault.SlabSubUnitName)
                If Len(oDefault.ParentSubUnitName) > 0 Then
                    oSubUnitList = GetAllSubUnitsWithName(SourceWindow, oDefault.ParentSubUnitName)
                End If
            ElseIf Len(oDefault.ParentSubUnitName) > 0 Then
                oSubUnitList = GetAllSubUnitsWithName(SourceWindow, oDefault.ParentSubUnitName)
            Else
                oSubUnitList = New WindowList
                oSubUnitList.Add(SourceWindow)
            End If
            For Each oSubUnitSlab As Window In oSubUnitList
                oSubUnitList = GetAllSubUnitsWithName(oSubUnitSlab, oDefault.SubUnitName)
                For Each oSubunit In oSubUnitList
                    ' Dimensions are looked up by the default's Question text. Sub-units without
                    ' that dimension are skipped.
                    BO = oSubunit.Dimensions(oDefault.Question)
                    If BO IsNot Nothing Then
                        D = CType(BO, Dimension)
                        Dim DisplayName As String = D.DisplayName
                        Dim dimCurrentBackEndValue As String = ""
                        If D.CurrentAnswer IsNot Nothing Then
                            dimCurrentBackEndValue = D.CurrentAnswer.DisplayName
                        End If
                        Select Case D.QuestionType
                            ' There are three outcomes when the named answer exists. A different
                            ' answer instance replaces CurrentAnswer. The same answer whose Value
                            ' has drifted from its FloatValue has the value reset: a FloatValue of
                            ' 2.25 against a Value of 2.5 writes 2.25. Otherwise nothing is
                            ' written. In every case the dependent-dimension logic then runs for
                            ' the sub-unit.
                            Case QuestionTypes.Answer

                                A = D.Answers(oDefault.Answer)
                                If A IsNot Nothing Then
                                    If D.CurrentAnswer IsNot A Then
                                        bCurrentAnswerChanged = True
                                        If SourceWindow.ParentCommon IsNot Nothing AndAlso SourceWindow.ParentCommon.paradigmPerformanceList IsNot Nothing And bRunPerformance Then
                                            lPerf2 = SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 251", "Call to TrackDimensionChange")
                                            lPerf2.Start()
                                        End If
                                        D.CurrentAnswer = A
                                        ' Stops the per-write counter started just above. When
                                        ' timing is off, lPerf2 is still Nothing and nothing
                                        ' happens.
                                        If lPerf2 IsNot Nothing Then lPerf2.Stop()
                                    ElseIf Not (SinglesAreEqual(D.Value, A.FloatValue)) Then
                                        bCurrentAnswerChanged = True
                                        If SourceWindow.ParentCommon IsNot Nothing AndAlso SourceWindow.ParentCommon.paradigmPerformanceList IsNot Nothing And bRunPerformance Then
                                            lPerf2 = SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 251", "Call to TrackDimensionChange")
                                            lPerf2.Start()
                                        End If
                                        D.Value = A.FloatValue
                                        If lPerf2 IsNot Nothing Then lPerf2.Stop()
                                    ElseIf D.CurrentAnswer.DisplayName.Contains("Custom") Then
                                        Dim StopHere As String = ""
                                    End If
                                    BeforeWindowDimensionChangeLogic_SnR_Copy(D, D, oSubunit)
                                End If
                            Case QuestionTypes.Number
                                If IsNumeric(oDefault.Answer) Then
                                    ' The same 0.001 tolerance as in the question pass applies. A
                                    ' real change writes the Value and also records it through
                                    ' TrackDimensionChange. A value within tolerance skips the
                                    ' write but still runs the dependent-dimension logic.
                                    If Math.Abs(D.Value - CType(oDefault.Answer, Single)) >= 0.001 Then
                                        bCurrentAnswerChanged = True
                                        If SourceWindow.ParentCommon IsNot Nothing AndAlso SourceWindow.ParentCommon.paradigmPerformanceList IsNot Nothing And bRunPerformance Then
                                            lPerf2 = SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 251", "Call to TrackDimensionChange 2")
                                            lPerf2.Start()
                                        End If
                                        D.Value = CType(oDefault.Answer, Single)
                                        oSubunit.TrackDimensionChange(D, CType(oDefault.Answer, Single))
                                        If lPerf2 IsNot Nothing Then lPerf2.Stop()
                                    Else
                                        BeforeWindowDimensionChangeLogic_SnR_Copy(D, D, oSubunit)
                                    End If
                                End If
                        End Select
                    End If
                Next
            Next
        Next

        ' The outer counter is stopped only if it was started, which happens when timing was
        ' enabled at entry.
        If lPerf IsNot Nothing Then
            lPerf.Stop()
        End If

        Return bCurrentAnswerChanged

    End Function

    ''' <summary>
    ''' Propagates a dimension value into the related measurements of one sub-unit, with the
    ''' behaviour chosen by the dimension's MeasurementKind. Length changes copy the value into the
    ''' height or width measurements and resync the parametric ADP of intermediate rails,
    ''' intermediate stiles and head rails. A vertical location change back-solves the rail's
    ''' from-bottom-of-slab measurement.
    ''' </summary>
    Public Sub BeforeWindowDimensionChangeLogic_SnR_Copy(ByVal NewDimension As Dimension, ByVal OldDimension As Dimension, ByVal SourceWindow As AWindow)

        Select Case NewDimension.MeasurementKind
            Case MeasurementTypes.Length_Vertical, MeasurementTypes.Length_Horizontal

                Dim oRailWidthDim As Dimension = Nothing
                Dim oRailWidthAns As Answer = Nothing

                Dim bHasRails As Boolean

                If SourceWindow.SubUnitType = SubUnitTypes.sutIntermediateRail Then
                    bHasRails = True
                End If

                Dim oRailHeightDim As Dimension
                ' The first vertical-length dimension of any sub-unit takes the new value. The
                ' custom head-rail case below may then overwrite it.
                oRailHeightDim = SourceWindow.Dimensions.FindByType(MeasurementTypes.Length_Vertical)
                If oRailHeightDim IsNot Nothing Then
                    oRailHeightDim.Value = NewDimension.Value
                End If

                Dim RailStickingWidth As Single

                Dim RailWidthDim As Dimension = Nothing

                ' For a head rail with a Custom rail width, the vertical length becomes Overall
                ' Rail Width minus the panel sticking width. For example, 3.0 minus 0.5 gives 2.5,
                ' which is then recorded through TrackDimensionChange.
                If SourceWindow.SubUnitType = SubUnitTypes.sutHorizontalRail AndAlso SourceWindow.SubUnitName.Contains("Head") Then

                    RailWidthDim = SourceWindow.Dimensions("Rail Width")

                    If RailWidthDim IsNot Nothing AndAlso RailWidthDim.CurrentAnswer IsNot Nothing AndAlso RailWidthDim.CurrentAnswer.BackendName.Contains("Custom") Then

                        oRailWidthDim = SourceWindow.Dimensions("Overall Rail Width")

                        RailStickingWidth = oRailWidthDim.Value - GetSRPanelStickingWidth(SourceWindow)
                        If oRailHeightDim IsNot Nothing AndAlso oRailHeightDim.Value <> RailStickingWidth Then
                            oRailHeightDim.Value = RailStickingWidth
                            SourceWindow.TrackDimensionChange(oRailHeightDim, oRailHeightDim.Value)
                        End If
                    End If

                End If


                ' Sill and head rails get oRailWidthDim set to their "Rail Width" dimension,
                ' replacing any overall-width lookup made above. A non-Nothing value here is what
                ' enables the head-rail block further down.
                If SourceWindow.SubUnitType = SubUnitTypes.sutHorizontalRail Then
                    If SourceWindow.SubUnitName.Contains("Sill") Then
                        oRailWidthDim = SourceWindow.Dimensions("Rail Width")
                    ElseIf SourceWindow.SubUnitName.Contains("Head") Then
                        oRailWidthDim = SourceWindow.Dimensions("Rail Width")
                    End If
                End If


                '------------------------------------------------------------------------
                'Sync up the width of the Rail Shape in the ADP when the dimension 
                'is changed.
                '------------------------------------------------------------------------

                If SourceWindow.SubUnitType = SubUnitTypes.sutIntermediateRail And NewDimension.Value > 0 Then

                    ' For intermediate rails with a positive value, the width-type dimension
                    ' follows the new value. The ADP is resynced only when that value actually
                    ' changed, to avoid needless regeneration.
                    Dim oRailHeight As Dimension
                    oRailHeight = SourceWindow.Dimensions.FindByType(MeasurementTypes.Width)

                    If oRailHeight IsNot Nothing Then
                        If Not oRailHeight.Value = NewDimension.Value Then
                            oRailHeight.Value = NewDimension.Value
                            Dim IRADP As SnRIntermediateRailParametric
                            IRADP = TryCast(SourceWindow.ADP, SnRIntermediateRailParametric)
                            If IRADP IsNot Nothing Then
                                IRADP.SyncFromAssigned()
                            End If
                        End If
                    End If

                End If


                ' Intermediate stiles mirror the intermediate rail case, using the height-type
                ' dimension and the stile ADP. Zero or negative values are ignored.
                If SourceWindow.SubUnitType = SubUnitTypes.sutIntermediateStile And NewDimension.Value > 0 Then

                    Dim oStileHeight As Dimension
                    oStileHeight = SourceWindow.Dimensions.FindByType(MeasurementTypes.Height)
                    If oStileHeight IsNot Nothing Then
                        If Not oStileHeight.Value = NewDimension.Value Then
                            oStileHeight.Value = NewDimension.Value
                            Dim ISADP As SnRIntermediateStileParametric
                            ISADP = TryCast(SourceWindow.ADP, SnRIntermediateStileParametric)
                            If ISADP IsNot Nothing Then
                                ISADP.SyncFromAssigned()
                            End If
                        End If
                    End If

                End If

                If oRailWidthDim IsNot Nothing Then

                    ' For a head rail with a positive value, the width measurement is set
                    ' unconditionally and the rail ADP is resynced. This runs whether or not the
                    ' value differs, unlike the intermediate cases.
                    If SourceWindow.SubUnitType = SubUnitTypes.sutHorizontalRail And SourceWindow.SubUnitName.Contains("Head") And NewDimension.Value > 0 Then
                        Dim oRailWidth As Dimension
                        oRailWidth = SourceWindow.Dimensions.FindByType(MeasurementTypes.Width)
                        If oRailWidth IsNot Nothing Then
                            oRailWidth.Value = NewDimension.Value
                            Dim RADP As StileAndRailRail
                            RADP = TryCast(SourceWindow.ADP, StileAndRailRail)
                            If RADP IsNot Nothing Then
                                RADP.SyncFromAssigned()
                            End If
                        End If
                        Dim RailRadiusDim As Dimension
                        Dim RadiusCurrentAnswer As String = GetQuestionCurrentBackEndValue(SourceWindow, "General Sash Or Slab Options", "Head Rail Shape", False, "")

                        ' With the "RectOutArchIn" head shape, Rail Face adds the arch drop to the
                        ' new value. For example, a value of 2.5 with a drop of 0.75 from
                        ' CalculateDrop gives a face of 3.25.
                        If RadiusCurrentAnswer = "RectOutArchIn" Then
                            RailRadiusDim = SourceWindow.Dimensions("Rail Radius")

                            Dim RailFaceDim As Dimension
                            RailFaceDim = SourceWindow.Dimensions("Rail Face")
                            If RailRadiusDim IsNot Nothing AndAlso RailFaceDim IsNot Nothing Then
                                Dim drop As Double
                                drop = CalculateDrop(RailRadiusDim.Value, SourceWindow.Width)
                                RailFaceDim.Value = CSng(NewDimension.Value + drop)
                            End If
                        End If

                    End If

                End If

            ' Only the "Intermediate Rail Location from Bottom of Slab" dimension is handled here.
            ' All other vertical locations pass through unchanged.
            Case MeasurementTypes.Location_Vertical

                If NewDimension.BackendName = "Intermediate Rail Location from Bottom of Slab" Then
                    Dim oRailIRLBSMeas As Dimension
                    oRailIRLBSMeas = SourceWindow.Dimensions.FindByType(MeasurementTypes.IR_Location_from_Bottom_of_Slab)
                    If oRailIRLBSMeas IsNot Nothing Then
                        Dim oSillWindow As Window = GetParentWindow(CType(SourceWindow, Window), SubUnitTypes.sutGenericUnit)
                        Dim oParentWindow As Window = GetParentWindow(CType(SourceWindow, Window), SubUnitTypes.sutChildWindow)
                        ' Work proceeds only when the sub-unit has both a generic-unit ancestor
                        ' and a child-window ancestor, and that child window holds a "Sill Rail".
                        ' The sill rail's height is what is measured past.
                        If oSillWindow IsNot Nothing AndAlso oParentWindow IsNot Nothing Then
                            Dim oWindow As Window = FindChildSubUnit(oParentWindow, "Sill Rail")
                            If oWindow IsNot Nothing Then
                                ' The stored measurement excludes the sill rail, the bead offset
                                ' and the rail's own height. A location of 40 with a sill of 3, an
                                ' offset of 0.5 and a rail height of 2 tracks 34.5.
                                SourceWindow.TrackDimensionChange(oRailIRLBSMeas, NewDimension.Value - oWindow.Height - GetStile_And_RailGlazingBeadDetailOffset(oParentWindow) - SourceWindow.Height)
                                ' If the tracked value did not take, the new dimension is
                                ' worked back from the measurement that stands.
                                If Not SinglesAreEqual(oRailIRLBSMeas.Value, NewDimension.Value - oWindow.Height - GetStile_And_RailGlazingBeadDetailOffset(oParentWindow) - SourceWindow.Height) Then
                                    NewDimension.Value = oRailIRLBSMeas.Value + oWindow.Height + GetStile_And_RailGlazingBeadDetailOffset(oParentWindow) + SourceWindow.Height
                                End If
                            End If
                        End If
                    End If
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Reconciles each dimension of a sub-unit with its overall counterpart from
    ''' zGetOverallDimensionFromFace_Copy and with its first vertical-length dimension. Custom
    ''' heights drive face from overall; otherwise overall is driven from face. The method then
    ''' applies arch, folding-door and common-visibility rules and recurses through every child
    ''' sub-unit.
    ''' </summary>
    Public Sub SyncFaceToOverallDimensions_Copy(ByVal SourceWindow As Window)
        '--------------------------------------------------------------------
        'Sync the face and overall dimensions (RW, SW)
        '--------------------------------------------------------------------
        Dim Wind As Window
        Dim Dim1 As Dimension
        Dim Dim2 As Dimension
        Dim Dim3 As Dimension
        Dim Dim2CA As String
        Dim DifFactor As Single

        ' Wind climbs to the topmost window. It is used only to count the intermediate rails or
        ' stiles in the whole unit.
        Wind = SourceWindow
        Do While Wind.ParentWindow IsNot Nothing
            Wind = CType(Wind.ParentWindow, Window)
        Loop

        ' The bead offset is applied once for outer stiles and rails and twice for intermediate
        ' members, which carry a bead on both sides.
        DifFactor = GetStile_And_RailGlazingBeadDetailOffset(SourceWindow)

        Dim AnsName As String

        AnsName = GetQuestionCurrentBackEndValue(SourceWindow, "General Sash Or Slab Options", "Head Rail Shape", False, "")

        Dim IntermediateRailLocationDim As Dimension

        ' Dim2 is the face dimension under consideration, Dim3 its overall counterpart and Dim1
        ' the sub-unit's vertical length.
        For Each Dim2 In SourceWindow.Dimensions

            Dim3 = zGetOverallDimensionFromFace_Copy(SourceWindow, Dim2)
            Dim1 = SourceWindow.Dimensions.FindByType(MeasurementTypes.Length_Vertical)

            Dim Dim2Desc As String = Dim2.DisplayName
            Dim2CA = ""

            If Dim2.CurrentAnswer IsNot Nothing Then
                Dim2CA = Dim2.CurrentAnswer.DisplayName
            End If

            ' Both the overall and vertical-length dimensions must exist, and only
            ' horizontal-length dimensions are synced in this block.
            If Not Dim3 Is Nothing And Not Dim1 Is Nothing Then
                If Dim2.MeasurementKind = MeasurementTypes.Length_Horizontal Then
                    '--------------------------------------------------------------------
                    '	If the Rail Height is set to Custom
                    '--------------------------------------------------------------------
                    If Dim2CA.Contains("Custom") Then

                        Dim3.Locked = False

                        ' AndAlso binds tighter than OrElse. The common lock is therefore released
                        ' for a lone intermediate rail or a lone intermediate stile in the top
                        ' window, and never when there are several.
                        If SourceWindow.SubUnitType = SubUnitTypes.sutIntermediateRail AndAlso FindSubUnits(CType(Wind, AWindow), "Intermediate Rail").Count = 1 OrElse SourceWindow.SubUnitType = SubUnitTypes.sutIntermediateStile AndAlso FindSubUnits(CType(Wind, AWindow), "Intermediate Stile").Count = 1 Then
                            Dim3.CommonLocked = CommonLock.Unlocked
                        End If

                        ' With a Custom height, the overall value drives the face. An overall of
                        ' 3.0 with an offset of 0.25 gives 2.75 for an outer stile or rail and 2.5
                        ' for an intermediate one.
                        If SourceWindow.SubUnitType = SubUnitTypes.sutVerticalStile Or SourceWindow.SubUnitType = SubUnitTypes.sutHorizontalRail Then
                            Dim1.Value = CSng(Dim3.Value - DifFactor)
                        ElseIf SourceWindow.SubUnitType = SubUnitTypes.sutIntermediateStile Or SourceWindow.SubUnitType = SubUnitTypes.sutIntermediateRail Then
                            Dim1.Value = CSng(Dim3.Value - (DifFactor * 2))
                        End If
                        Dim1.Locked = True
                        Dim1.CommonLocked = 0
                    Else
                        ' Without Custom, the face drives the overall. A face of 2.5 with an
                        ' offset of 0.25 gives an overall of 2.75 for an outer member or 3.0 for
                        ' an intermediate one. Dim1 copies the face, and both derived values are
                        ' locked.
                        If SourceWindow.SubUnitType = SubUnitTypes.sutVerticalStile Or SourceWindow.SubUnitType = SubUnitTypes.sutHorizontalRail Then
                            Dim3.Value = CSng(Dim2.Value + DifFactor)

                            Dim1.Value = CSng(Dim2.Value)
                            If SourceWindow.SubUnitName = "Head Rail" Then
                                If Not Dim1.Value = CType(SourceWindow, AWindow).oPC.Limits.Height Then
                                    Dim FDFDF As String = ""
                                End If
                            End If
                        ElseIf SourceWindow.SubUnitType = SubUnitTypes.sutIntermediateStile Or SourceWindow.SubUnitType = SubUnitTypes.sutIntermediateRail Then
                            Dim3.Value = CSng(Dim2.Value + (DifFactor * 2))
                            Dim1.Value = CSng(Dim2.Value)
                        End If
                        Dim1.Locked = True
                        Dim3.Locked = True
                    End If

                    ' Head and sill rails show any variant of the rail width label simply as "Rail
                    ' Width".
                    If (SourceWindow.SubUnitName = "Sill Rail" Or SourceWindow.SubUnitName = "Head Rail") AndAlso Dim2.DisplayName.Contains("Rail Width") Then
                        Dim2.DisplayName = "Rail Width"
                    End If
                End If
            End If
            If Not Dim3 Is Nothing Then

                Select Case SourceWindow.SubUnitType
                    Case SubUnitTypes.sutIntermediateRail, SubUnitTypes.sutIntermediateStile
                        ' For intermediate members carrying the from-bottom-of-slab measurement
                        ' inside a child window, the plain "Intermediate Rail Location" dimension
                        ' is hidden for rails 1 to 3.
                        If Dim2.MeasurementKind = MeasurementTypes.IR_Location_from_Bottom_of_Slab Then
                            Dim sashWindow As Window = GetParentWindow(SourceWindow, SubUnitTypes.sutChildWindow)

                            If sashWindow IsNot Nothing AndAlso sashWindow.SubUnitType = SubUnitTypes.sutChildWindow Then

                                Select Case SourceWindow.SubUnitName
                                    Case "Intermediate Rail 2", "Intermediate Rail 3"
                                        Dim IRLfromtop As Single = 0F
                                        Dim IRLfromtopstr As String = zOffsetsIntermediateRailLocations(sashWindow, sashWindow, sashWindow, SourceWindow.SubUnitName)
                                        If IsNumeric(IRLfromtopstr) Then IRLfromtop = CType(IRLfromtopstr, Single)
                                        SourceWindow.Dimensions("Intermediate Rail Location").Visible = False
                                    Case "Intermediate Rail 1"
                                        SourceWindow.Dimensions("Intermediate Rail Location").Visible = False
                                End Select

                            End If
                        End If
                    Case SubUnitTypes.sutVerticalStile, SubUnitTypes.sutHorizontalRail
                        DifFactor = GetStile_And_RailGlazingBeadDetailOffset(SourceWindow)

                        ' For an arched-inside head rail, overall becomes Rail Width plus the
                        ' offset and the face becomes Rail Width plus the drop. Rail Height
                        ' mirrors the face. For example, a width of 2.0, an offset of 0.25 and a
                        ' drop of 0.6 give 2.25 and 2.6.
                        If SourceWindow.SubUnitType = SubUnitTypes.sutHorizontalRail And SourceWindow.SubUnitName.Contains("Head") And AnsName = "RectOutArchIn" Then
                            IntermediateRailLocationDim = SourceWindow.Dimensions("Rail Radius")
                            If IntermediateRailLocationDim IsNot Nothing Then
                                Dim drop As Double
                                drop = CalculateDrop(IntermediateRailLocationDim.Value, SourceWindow.Width)
                                If SourceWindow.Dimensions("Rail Width") IsNot Nothing Then
                                    Dim3.Value = CSng(SourceWindow.Dimensions("Rail Width").Value + DifFactor)
                                    Dim2.Value = CSng(SourceWindow.Dimensions("Rail Width").Value + drop)

                                    If SourceWindow.Dimensions("Rail Height") IsNot Nothing Then
                                        SourceWindow.Dimensions("Rail Height").Value = Dim2.Value
                                    End If
                                End If

                            End If
                        End If
                End Select

            End If

            '-------------------------------------------------------------------------
            '	Lock rail length dimension when ModifyStileAndRail Option = no
            '-------------------------------------------------------------------------
            If CC_IsFoldingDoorOrWindow(SourceWindow) Then
                ' On folding units, a "Modify Stiles and Rails" answer other than "Yes", or a
                ' hidden dimension, freezes every named sub-unit. The current answer becomes the
                ' only visible choice, and the face, overall and vertical-length dimensions are
                ' all locked.
                Dim ModifyRailLengthDimension As Dimension
                ModifyRailLengthDimension = SourceWindow.Dimensions("Modify Stiles and Rails")

                If ModifyRailLengthDimension IsNot Nothing AndAlso ModifyRailLengthDimension.CurrentAnswer IsNot Nothing Then
                    If ModifyRailLengthDimension.CurrentAnswer.ToString <> "Yes" OrElse Not ModifyRailLengthDimension.Visible Then

                        If SourceWindow.SubUnitName <> "" Then

                            Dim lAns As Answer = Dim2.CurrentAnswer
                            If lAns IsNot Nothing Then
                                Dim2.Answers.HideAllAnswers()
                                lAns.Visible = True
                            End If

                            If Dim3 IsNot Nothing Then
                                Dim3.Locked = True
                            End If

                            If Dim1 IsNot Nothing Then
                                Dim1.Locked = True
                            End If

                            Dim2.Locked = True
                            Dim2.CommonLocked = 0
                        End If

                    End If
                End If

            End If

            ' Dimensions that ShowDimensionforCommon rejects are hidden and set to
            ' ShowOnlyWhenDifferent.
            If Not ShowDimensionforCommon(CType(SourceWindow, AWindow), Dim2) Then
                Dim2.Visible = False
                Dim2.CommonLogicValue = CommonLogicValues.ShowOnlyWhenDifferent
            End If
        Next

        ' Children are synced depth-first after this sub-unit's own dimensions. Each sub-unit is
        ' cast to Window by the loop.
        For Each oChildWindow As Window In SourceWindow.SubUnits
            SyncFaceToOverallDimensions_Copy(oChildWindow)
        Next oChildWindow

        ' On a generic unit, this call runs only after the whole subtree has been synced and
        ' locked, so the intermediate rail locations end up unlocked rather than being relocked by
        ' the children.
        If SourceWindow.SubUnitType = SubUnitTypes.sutGenericUnit Then
            UnlockIntermediateRailLocations(SourceWindow)
        End If

    End Sub


End Class
