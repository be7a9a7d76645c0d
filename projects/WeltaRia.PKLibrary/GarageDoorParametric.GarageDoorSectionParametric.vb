' Models a garage door section as a one-row grid whose columns are GarageDoorPanelParametric
' children, with both the panel list and ColumnCount driven by NumberOfPanels. The setter creates,
' names and removes panels and raises the sub-parametric events, while the question and "Cells"
' sync overrides keep that count and the grid cells in step with an assigned window. Loading a
' saved "Cells" node rebuilds the panel list directly from row 0 without going through the setter.
' GarageDoorPanelParametric is the panel type itself, an empty grid that recalculates and syncs
' like the section.
Imports WeltaRia.CommonLibrary

Public Class GarageDoorSectionParametric
    Inherits AGarageDoorParametric

    ''' <summary>
    ''' Stays Nothing until NumberOfPanels is first set above zero or a "Cells" node is loaded,
    ''' which is why GetChildADPs and IsSyncRequiredForOther test it first.
    ''' </summary>
    Private m_oPanels As List(Of GarageDoorPanelParametric) = Nothing
    Public Property Panels() As List(Of GarageDoorPanelParametric)
        Get
            Return m_oPanels
        End Get
        Set(ByVal value As List(Of GarageDoorPanelParametric))
            m_oPanels = value
            OnPropertyChanged("Panels")
        End Set
    End Property

    ''' <summary>
    ''' Held as a Single but used as a count through CType, which rounds to the nearest integer with
    ''' ties to even: 2.6 gives 3 panels, 2.5 gives 2.
    ''' </summary>
    Private m_sngNumberOfPanels As Single = 0.0F
    Public Property NumberOfPanels() As Single
        Get
            Return m_sngNumberOfPanels
        End Get
        Set(ByVal value As Single)
            ' A positive count while the stored count is zero or less builds a brand-new list of
            ' panels and replaces any previous list.
            If value > 0 AndAlso m_sngNumberOfPanels <= 0.0F Then
                Panels = New List(Of GarageDoorPanelParametric)
                For i As Integer = 0 To CType(value, Integer) - 1
                    Dim oNewPanel As New GarageDoorPanelParametric
                    SetSubUnitAttributes(oNewPanel, i)
                    Panels.Add(oNewPanel)
                    OnSubParametricAdded(Me, oNewPanel)
                Next
            Else
                ' Otherwise the existing list is resized in place and panels already there keep
                ' their identity; for example 3 to 5 appends panels named "Garage Door Panel 4"
                ' and "Garage Door Panel 5".
                If value <> m_sngNumberOfPanels Then
                    ' Panels.Count is compared with the unrounded Single, so 3 panels against 3.4
                    ' takes this branch, yet the loop runs from 3 to CType(3.4) - 1 = 2 and adds
                    ' nothing.
                    If Panels.Count < value Then
                        For i As Integer = Panels.Count To CType(value, Integer) - 1
                            Dim oNewPanel As New GarageDoorPanelParametric
                            SetSubUnitAttributes(oNewPanel, i)
                            Panels.Add(oNewPanel)
                            OnSubParametricAdded(Me, oNewPanel)
                        Next
                    ElseIf Panels.Count > value Then
                        ' Removal always takes the element at the first surplus index, so 5 panels
                        ' shrinking to 2 removes index 2 three times, raising
                        ' OnSubParametricRemoved for each.
                        Dim iRemoveIndex As Integer = CType(value, Integer)
                        While Panels.Count > iRemoveIndex
                            Dim oToRemove As GarageDoorPanelParametric = Panels(iRemoveIndex)
                            Panels.Remove(oToRemove)
                            OnSubParametricRemoved(oToRemove)
                        End While
                    End If
                End If
            End If
            m_sngNumberOfPanels = value
            ' ColumnCount follows the rounded count so the one-row grid has a column per panel;
            ' the "Cells" sync relies on that match.
            ColumnCount = CType(NumberOfPanels, Integer)
            OnPropertyChanged("NumberOfPanels")
        End Set
    End Property

    Public Overrides ReadOnly Property Type() As AdvancedDrawingParametricTypes
        Get
            Return AdvancedDrawingParametricTypes.GarageDoorSection
        End Get
    End Property

    Public Sub New()
        Me.SubUnitCreationAttributes.ShownSeparate = True
        Me.RowCount = 1
    End Sub

    ''' <summary>
    ''' Panel names are 1-based, and the layer name joins this section's 1-based position in the
    ''' parent's Sections with the panel's, so the third panel of the second section goes to layer
    ''' "Garage Door Panel 2-3". ParentADP must be a GarageDoorParametric, or TryCast yields Nothing
    ''' and the call throws; if the section is not yet in Sections, IndexOf gives -1 and the prefix
    ''' becomes 0.
    ''' </summary>
    Private Sub SetSubUnitAttributes(ByRef NewPanel As GarageDoorPanelParametric, ByVal iCount As Integer)
        NewPanel.SubUnitCreationAttributes.SubUnitType = SubUnitTypes.GarageDoorPanel
        NewPanel.SubUnitCreationAttributes.SubUnitName = "Garage Door Panel " & (iCount + 1).ToString
        NewPanel.Shape = ExtendedShapes.Rectangle
        NewPanel.DrawingSettings.DrawImage = True
        NewPanel.DrawingSettings.UseAssignedWindowNameForLayerName = False
        NewPanel.DrawingSettings.LayerName = "Garage Door Panel " & CStr((TryCast(Me.ParentADP, GarageDoorParametric).Sections.IndexOf(Me) + 1)) & "-" & CStr(iCount + 1)
    End Sub

    ''' <summary>
    ''' Bindings are added only when the section is assigned to a window: NumberOfPanels binds to
    ''' the "Custom Number of Panels" question if it exists, and "Cells" plus both sizing methods
    ''' are registered as other bindings.
    ''' </summary>
    Protected Overrides Sub ResetPropertyBindings()
        MyBase.ResetPropertyBindings()
        Dim dimFound As Dimension = Nothing
        Dim questFound As Question = Nothing
        Select Case Me.AssignedType
            Case ADPAssignedItemTypes.Window
                questFound = Me.AssignedWindow.QuestionGroups.FindQuestion("Custom Number of Panels")
                If questFound IsNot Nothing Then Me.PropertyToQuestion.Add("NumberOfPanels", questFound)

                Me.PropertyToOther.Add("Cells", Nothing)
                Me.PropertyToOther.Add("RowSizingMethod", SizingMethod)
                Me.PropertyToOther.Add("ColumnSizingMethod", SizingMethod)
        End Select
    End Sub
    ''' <summary>
    ''' A discrete question is matched by the count's text, so 4 looks up the answer keyed "4"; with
    ''' no such answer the question is left unchanged.
    ''' </summary>
    Protected Overrides Sub SyncToAssignedQuestion(ByVal PropertyName As String, ByVal TargetQuestion As Question)
        MyBase.SyncToAssignedQuestion(PropertyName, TargetQuestion)
        Dim ansFound As Answer
        Select Case PropertyName
            Case "NumberOfPanels"
                Select Case TargetQuestion.QuestionType
                    Case QuestionTypes.CustomNumeric
                        TargetQuestion.SetCurrentFloatValueAndAnsweredBy(NumberOfPanels, AnsweredBy.User)
                    Case QuestionTypes.Discrete
                        ansFound = TargetQuestion.Answers.Item(NumberOfPanels.ToString)
                        If ansFound IsNot Nothing Then TargetQuestion.SetCurrentAnswerAndAnsweredBy(ansFound, AnsweredBy.User)
                End Select
        End Select
    End Sub
    Protected Overrides Sub SyncFromAssignedQuestion(ByVal PropertyName As String, ByVal TargetQuestion As Question)
        MyBase.SyncFromAssignedQuestion(PropertyName, TargetQuestion)
        Select Case PropertyName
            Case "NumberOfPanels"
                Select Case TargetQuestion.QuestionType
                    Case QuestionTypes.CustomNumeric
                        ' Zero or negative values are ignored, so the question cannot clear the
                        ' panels through this path.
                        If TargetQuestion.CurrentFloatValue > 0 Then NumberOfPanels = TargetQuestion.CurrentFloatValue
                    Case QuestionTypes.Discrete
                        If TargetQuestion.CurrentAnswer IsNot Nothing Then NumberOfPanels = TargetQuestion.CurrentAnswer.FloatValue
                End Select
        End Select
    End Sub
    Protected Overrides Function IsSyncRequiredForQuestion(ByVal PropertyName As String, ByVal TargetQuestion As Question) As Boolean
        If MyBase.IsSyncRequiredForQuestion(PropertyName, TargetQuestion) Then Return True
        ' sngUse stays 0 when a discrete question has no current answer, so any positive count
        ' reports a sync as required even though SyncFromAssignedQuestion then changes nothing.
        Dim sngUse As Single
        Select Case PropertyName
            Case "NumberOfPanels"
                Select Case TargetQuestion.QuestionType
                    Case QuestionTypes.CustomNumeric
                        sngUse = TargetQuestion.CurrentFloatValue
                    Case QuestionTypes.Discrete
                        If TargetQuestion.CurrentAnswer IsNot Nothing Then sngUse = TargetQuestion.CurrentAnswer.FloatValue
                End Select
                If sngUse <> NumberOfPanels Then Return True
        End Select
        Return False
    End Function
    Protected Overrides Sub SyncFromAssignedOther(ByVal PropertyName As String, ByVal TargetObject As Object)
        MyBase.SyncFromAssignedOther(PropertyName, TargetObject)
        Select Case PropertyName
            ' Puts into each cell the ADP of the window assigned to the panel in that column, or
            ' Nothing when the panel has no window; this needs at least ColumnCount panels in the
            ' list.
            Case "Cells"
                Dim iRow As Integer = 0
                Dim iColumn As Integer = 0
                For iRow = 0 To RowCount - 1
                    iColumn = 0
                    For iColumn = 0 To ColumnCount - 1
                        Dim adpColumn As AAdvacnedDrawingParametric = Nothing
                        Dim windowColumn As AWindow = Me.Panels.Item(iColumn).AssignedWindow
                        If windowColumn IsNot Nothing Then adpColumn = TryCast(windowColumn.ADP, AAdvacnedDrawingParametric)
                        If Me.Cells IsNot Nothing Then
                            If Me.Cells(iRow, iColumn) IsNot adpColumn Then SetCellADP(iRow, iColumn, adpColumn)
                        End If
                    Next

                Next
        End Select
    End Sub
    Protected Overrides Function IsSyncRequiredForOther(ByVal PropertyName As String, ByVal TargetOther As Object) As Boolean
        If MyBase.IsSyncRequiredForOther(PropertyName, TargetOther) Then Return True
        Select Case PropertyName
            Case "Cells"
                If Me.Panels IsNot Nothing Then
                    ' The grid must be exactly one row by Panels.Count columns; any other shape
                    ' already means the cells are out of step.
                    If Me.ColumnCount <> Me.Panels.Count Or Me.RowCount <> 1 Then Return True
                    Dim iRow As Integer = 0
                    Dim iColumn As Integer = 0
                    For iRow = 0 To RowCount - 1
                        iColumn = 0
                        For iColumn = 0 To ColumnCount - 1
                            Dim adpColumn As AAdvacnedDrawingParametric = Nothing
                            Dim windowColumn As AWindow = Me.Panels.Item(iColumn).AssignedWindow
                            If windowColumn IsNot Nothing Then adpColumn = TryCast(windowColumn.ADP, AAdvacnedDrawingParametric)
                            If Me.Cells IsNot Nothing Then
                                If Me.Cells(iRow, iColumn) IsNot adpColumn Then Return True
                            End If
                        Next
                    Next

                End If
        End Select
        Return False
    End Function

    Public Overrides Function GetChildADPs(ByVal SearchRecursively As Boolean) As AAdvacnedDrawingParametric()
        ' Base children come first, then each panel followed by its own descendants when searching
        ' recursively, giving a depth-first order.
        Dim aOut As New List(Of AAdvacnedDrawingParametric)(MyBase.GetChildADPs(SearchRecursively))
        If Panels IsNot Nothing Then
            For Each oPanel As GarageDoorPanelParametric In Panels
                aOut.Add(oPanel)
                If SearchRecursively Then aOut.AddRange(oPanel.GetChildADPs(SearchRecursively))
            Next
        End If
        Return aOut.ToArray
    End Function

    Protected Overrides Sub EUEFManagerRecalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        MyBase.EUEFManagerRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        ' After the base work, Recalculated is raised and, only while syncing is enabled, a sync
        ' back to the window is requested.
        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        If Me.SyncingEnabled Then OnSyncToWindowRequestedFromRecalculation(RecalculationSource, LastRecalculationSource, RecalculationDirection)
    End Sub

    Public Overrides Function AllowChildSizingMethodChange(ByVal sourceADP As AAdvacnedDrawingParametric, ByVal lastSourceADP As AAdvacnedDrawingParametric, ByVal measurement As ExtendedMeasurementTypes, ByVal newSizingMethod As MeasurementSizingMethods, ByVal changeIfUserSpecified As Boolean, ByVal output As Generic.List(Of AAdvacnedDrawingParametric)) As Boolean
        Return MyBase.AllowChildSizingMethodChange(sourceADP, lastSourceADP, measurement, newSizingMethod, changeIfUserSpecified, output)
    End Function
    Public Overrides Function AllowParentChangeMySizingMethod(ByVal sourceADP As AAdvacnedDrawingParametric, ByVal lastSourceADP As AAdvacnedDrawingParametric, ByVal measurement As ExtendedMeasurementTypes, ByVal newSizingMethod As MeasurementSizingMethods, ByVal changeIfUserSpecified As Boolean, ByVal output As Generic.List(Of AAdvacnedDrawingParametric)) As Boolean
        Dim fOut As Boolean
        fOut = MyBase.AllowParentChangeMySizingMethod(sourceADP, lastSourceADP, measurement, newSizingMethod, changeIfUserSpecified, output)
        Select Case measurement
            Case ExtendedMeasurementTypes.Width
                ' With a single column or row on that axis the output list is emptied, so no
                ' children are passed on, while the base result is still returned; a one-panel
                ' section asked about Width is one example.
                If ColumnCount = 1 Then output.Clear()
            Case ExtendedMeasurementTypes.Height
                If RowCount = 1 Then output.Clear()
        End Select
        Return fOut
    End Function
    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, ByVal CheckPKUpdate As Boolean) As String
        Dim sError As String = MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)
        Select Case SourceNode.Name
            Case "Cells"

                ' After the base has loaded "Cells", the count and panel list are set from
                ' ColumnCount and row 0 through the fields, bypassing the setter so no panels are
                ' created and no events are raised. A cell that is not a panel makes CType throw
                ' InvalidCastException; a Nothing cell is stored as Nothing.
                Dim iNumPanelsPopulated As Integer = ColumnCount
                Me.m_sngNumberOfPanels = CType(iNumPanelsPopulated, Single)
                Me.m_oPanels = New List(Of GarageDoorPanelParametric)(iNumPanelsPopulated)
                For iColumn As Integer = 0 To iNumPanelsPopulated - 1
                    Me.m_oPanels.Add(CType(Me.Cells(0, iColumn), GarageDoorPanelParametric))
                Next
        End Select
        Return sError
    End Function

    Public Overrides Sub CopyFromExisting(ByVal SourceObject As AAdvacnedDrawingParametric)
        MyBase.CopyFromExisting(SourceObject)
        Dim SourceADP As GarageDoorSectionParametric = TryCast(SourceObject, GarageDoorSectionParametric)
        If SourceADP IsNot Nothing Then
            ' The count is set first, so this section keeps its own list and panel objects.
            ' Each panel then takes the settings of the source's panel at the same index.
            Me.NumberOfPanels = SourceADP.NumberOfPanels
            If Me.Panels IsNot Nothing AndAlso SourceADP.Panels IsNot Nothing Then
                For i As Integer = 0 To Math.Min(Me.Panels.Count, SourceADP.Panels.Count) - 1
                    Me.Panels(i).CopyFromExisting(SourceADP.Panels(i))
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns a section with only constructor defaults: one row and no panel list.
    ''' </summary>
    Protected Overrides Function GetClonedInstance() As AAdvacnedDrawingParametric
        Return New GarageDoorSectionParametric
    End Function

End Class

''' <summary>
''' Leaf panel of a section; it shares the section's recalculation sequence but has no panels of its
''' own.
''' </summary>
Public Class GarageDoorPanelParametric
    Inherits AGarageDoorParametric

    Public Overrides ReadOnly Property Type() As AdvancedDrawingParametricTypes
        Get
            Return AdvancedDrawingParametricTypes.GarageDoorPanel
        End Get
    End Property

    Public Sub New()
        Me.SubUnitCreationAttributes.ShownSeparate = True
        ' A 0 by 0 grid gives the panel no cells of its own.
        Me.RowCount = 0
        Me.ColumnCount = 0
    End Sub

    Protected Overrides Sub EUEFManagerRecalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        MyBase.EUEFManagerRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        If Me.SyncingEnabled Then OnSyncToWindowRequestedFromRecalculation(RecalculationSource, LastRecalculationSource, RecalculationDirection)
    End Sub

    Protected Overrides Function GetClonedInstance() As AAdvacnedDrawingParametric
        Return New GarageDoorPanelParametric
    End Function
End Class
