' Models a garage door as a one-column grid whose rows are its sections: NumberOfSections owns the
' Sections list, grows or shrinks it, and sets RowCount to match. The count is bound to a window
' question that may be numeric or multiple choice, and it is synced in both directions. A "Cells"
' binding makes each grid row hold the ADP of the window assigned to the matching section. On
' load, the list is rebuilt from column 0 of the loaded cells without going through the setter,
' and copying sets the count before copying each section.
Option Strict Off

Public Class GarageDoorParametric
    Inherits AGarageDoorParametric

#Region "Properties"

#Region "Sections"

    ''' <summary>
    ''' Stays Nothing until NumberOfSections first becomes positive or serialization rebuilds it.
    ''' </summary>
    Private m_oSections As System.Collections.Generic.List(Of GarageDoorSectionParametric) = Nothing
    Public Property Sections() As System.Collections.Generic.List(Of GarageDoorSectionParametric)
        Get
            Return m_oSections
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of GarageDoorSectionParametric))
            ' Assigning a list here does not change NumberOfSections or RowCount, so callers must
            ' keep these in step themselves.
            m_oSections = value
            OnPropertyChanged("Sections")
        End Set
    End Property

    ''' <summary>
    ''' Held as a Single because question values arrive as floats; every use rounds it with CInt.
    ''' </summary>
    Private m_sngNumberOfSections As Single = 0
    Public Property NumberOfSections() As Single
        Get
            Return m_sngNumberOfSections
        End Get
        Set(ByVal value As Single)

            'If we are going from a null to not null number of sections, create the list and fill it (this covers a scenario of pricing where we start the list out as null)
            If value > 0 AndAlso m_sngNumberOfSections <= 0 Then
                Sections = New System.Collections.Generic.List(Of GarageDoorSectionParametric)
                ' For example, going from 0 to 3 creates three sections named "Garage Door Section
                ' 1" to "3", and announces each as added.
                For i As Integer = 0 To CInt(value) - 1
                    Dim oGDP As New GarageDoorSectionParametric
                    Sections.Add(oGDP)
                    SetSubUnitAttributes(oGDP, i)
                    OnSubParametricAdded(Me, oGDP)
                Next
            ElseIf value <> m_sngNumberOfSections Then
                ' The count is compared against the raw Single; growing from 3 to 5 adds indexes 3
                ' and 4, named "Garage Door Section 4" and "5".
                If Sections.Count < value Then
                    'If we are adding a section
                    For i As Integer = Sections.Count To CInt(value) - 1
                        Dim oGDP As New GarageDoorSectionParametric
                        Sections.Add(oGDP)
                        SetSubUnitAttributes(oGDP, i)
                        OnSubParametricAdded(Me, oGDP)
                    Next
                ElseIf Sections.Count > value Then
                    'Else, we are removing a section (only do this if we need to remove a section)
                    Dim iCount As Integer = CInt(value)
                    ' Shrinking removes from the end: going from 5 to 2 removes index 2 three
                    ' times, so the sections at indexes 2, 3 and 4 are removed and announced in
                    ' that order. Setting 0 removes all of them.
                    Do While Sections.Count > iCount
                        Dim oGDP As GarageDoorSectionParametric = Sections.Item(iCount)
                        Sections.Remove(oGDP)
                        OnSubParametricRemoved(oGDP)
                    Loop
                End If
            End If

            ' The field is written only after the list has been adjusted, so the comparisons above
            ' see the previous count.
            m_sngNumberOfSections = value
            OnPropertyChanged("NumberOfSections")
            ' One grid row per section, with a single column.
            RowCount = CInt(NumberOfSections)

        End Set
    End Property

#End Region

    ''' <summary>
    ''' Identifies this parametric as a garage door.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As AdvancedDrawingParametricTypes
        Get
            Return AdvancedDrawingParametricTypes.GarageDoor
        End Get
    End Property

#End Region

#Region "Assigned Objects"

    Protected Overrides Sub ResetPropertyBindings()
        MyBase.ResetPropertyBindings()

        Dim oNumberOfSectionDimension As Dimension = Nothing
        Dim oNumberOfSectionsQuestion As Question = Nothing

        Select Case AssignedType
            Case ADPAssignedItemTypes.Window
                ' The count binding exists only when the parametric is assigned to a window that
                ' has this question.
                oNumberOfSectionsQuestion = AssignedWindow.QuestionGroups.FindQuestion("Custom Number of Sections")
                If Not oNumberOfSectionsQuestion Is Nothing Then PropertyToQuestion.Add("NumberOfSections", oNumberOfSectionsQuestion)
                ' "Cells" is bound with no target object, because its sync reads each section's
                ' own assigned window instead.
                PropertyToOther.Add("Cells", Nothing)
                ' Row and column sizing are both bound to the same SizingMethod value.
                PropertyToOther.Add("RowSizingMethod", SizingMethod)
                PropertyToOther.Add("ColumnSizingMethod", SizingMethod)
        End Select
    End Sub

    Protected Overrides Sub SyncToAssignedQuestion(ByVal PropertyName As String, ByVal TargetQuestion As WeltaRia.Question)

        MyBase.SyncToAssignedQuestion(PropertyName, TargetQuestion)

        Select Case PropertyName

            Case "NumberOfSections"
                Dim NumberOfSectionsAnswer As Answer = Nothing

                Select Case TargetQuestion.QuestionType
                    Case QuestionTypes.Numeric
                        ' A numeric question gets the count directly as its float value.
                        TargetQuestion.SetCurrentFloatValueAndAnsweredBy(NumberOfSections, AnsweredBy.Parametric)
                    Case QuestionTypes.MultipleChoice
                        ' A multiple-choice question is matched by the count's text, for example 4
                        ' gives "4"; with no match, or with any other question type, the question
                        ' is left unchanged.
                        NumberOfSectionsAnswer = TargetQuestion.Answers(NumberOfSections.ToString)
                End Select
                If Not NumberOfSectionsAnswer Is Nothing Then TargetQuestion.SetCurrentAnswerAndAnsweredBy(NumberOfSectionsAnswer, AnsweredBy.Parametric)

        End Select

    End Sub

    Protected Overrides Sub SyncFromAssignedQuestion(ByVal PropertyName As String, ByVal TargetQuestion As WeltaRia.Question)

        MyBase.SyncFromAssignedQuestion(PropertyName, TargetQuestion)

        Select Case PropertyName
            Case "NumberOfSections"
                Select Case TargetQuestion.QuestionType
                    Case QuestionTypes.Numeric
                        ' A numeric value of zero or below is ignored, so the sections are kept
                        ' rather than cleared.
                        If TargetQuestion.CurrentFloatValue > 0 Then
                            NumberOfSections = TargetQuestion.CurrentFloatValue
                        End If
                    Case QuestionTypes.MultipleChoice
                        If Not TargetQuestion.CurrentAnswer Is Nothing Then
                            ' A multiple-choice answer's float value is applied as is, including
                            ' zero.
                            NumberOfSections = TargetQuestion.CurrentAnswer.FloatValue
                        End If
                End Select
        End Select

    End Sub

    Protected Overrides Function IsSyncRequiredForQuestion(ByVal PropertyName As String, ByVal TargetQuestion As WeltaRia.Question) As Boolean

        If MyBase.IsSyncRequiredForQuestion(PropertyName, TargetQuestion) Then Return True

        Dim nVal As Single

        Select Case PropertyName
            Case "NumberOfSections"
                Select Case TargetQuestion.QuestionType
                    Case QuestionTypes.Numeric
                        ' nVal stays 0 when a multiple-choice question has no current answer, so a
                        ' sync is then reported whenever NumberOfSections is not zero.
                        nVal = TargetQuestion.CurrentFloatValue
                    Case QuestionTypes.MultipleChoice
                        If Not TargetQuestion.CurrentAnswer Is Nothing Then
                            nVal = TargetQuestion.CurrentAnswer.FloatValue
                        End If
                End Select
                If nVal <> NumberOfSections Then Return True
        End Select

        Return False

    End Function

    Protected Overrides Sub SyncFromAssignedOther(ByVal PropertyName As String, ByVal TargetObject As Object)

        MyBase.SyncFromAssignedOther(PropertyName, TargetObject)

        Select Case PropertyName
            Case "Cells"
                Dim RowIndex As Integer = 0
                Dim ColumnIndex As Integer = 0

                Dim oNewChild As AAdvacnedDrawingParametric
                ' Relies on Sections having at least RowCount entries, since each row reads
                ' Sections at the same index.
                For RowIndex = 0 To RowCount - 1
                    ColumnIndex = 0
                    For ColumnIndex = 0 To ColumnCount - 1
                        oNewChild = Nothing

                        ' A section without an assigned window leaves its cell Nothing.
                        Dim oWindow As AWindow = Sections(RowIndex).AssignedWindow
                        If Not oWindow Is Nothing Then
                            'If we have a source ADP, assign the source ADP to the target ADP
                            oNewChild = TryCast(oWindow.ADP, AAdvacnedDrawingParametric)
                        End If

                        'Assign the source ADP to this cell
                        If Not Cells Is Nothing Then
                            ' The cell is replaced only when it holds a different object (a
                            ' reference comparison), so an unchanged cell is not reassigned.
                            If Cells(RowIndex, ColumnIndex) Is oNewChild = False Then SetCellADP(RowIndex, ColumnIndex, oNewChild)
                        End If

                    Next
                Next

        End Select

    End Sub

    Protected Overrides Function IsSyncRequiredForOther(ByVal PropertyName As String, ByVal TargetOther As Object) As Boolean

        ' Any sync already required by the base short-circuits this check.
        If MyBase.IsSyncRequiredForOther(PropertyName, TargetOther) Then Return True

        Select Case PropertyName
            Case "Cells"
                ' Without a section list, no "Cells" sync is ever reported.
                If Sections Is Nothing = False Then
                    'If the number of items aren't the same as the number of sections, a sync is required
                    If ColumnCount <> 1 Or RowCount <> Sections.Count Then Return True

                    'If the items in our cell array don't match the ADPs of the sections, a sync is required
                    Dim RowIndex As Integer = 0
                    ' The loop below mirrors SyncFromAssignedOther and returns at the first cell
                    ' whose object differs from its section window's ADP.
                    Dim ColumnIndex As Integer = 0

                    Dim oNewChild As AAdvacnedDrawingParametric
                    For RowIndex = 0 To RowCount - 1
                        ColumnIndex = 0
                        For ColumnIndex = 0 To ColumnCount - 1
                            oNewChild = Nothing

                            Dim oWindow As AWindow = Sections(RowIndex).AssignedWindow
                            If Not oWindow Is Nothing Then
                                'If we have a source ADP, compare it with this cell
                                oNewChild = TryCast(oWindow.ADP, AAdvacnedDrawingParametric)
                            End If

                            'Check the source ADP against this cell
                            If Not Cells Is Nothing Then
                                If Cells(RowIndex, ColumnIndex) Is oNewChild = False Then Return True
                            End If
                        Next
                    Next

                End If
        End Select

        Return False

    End Function

#End Region

#Region "constructor and overrides"

    Public Sub New()
        ' The constructor sets the column count once; this class never changes it.
        ColumnCount = 1 'the column count is always one and never changes
    End Sub

    ''' <summary>
    ''' iCount is the zero-based index, so index 0 becomes "Garage Door Section 1" in both the
    ''' sub-unit name and the layer name.
    ''' </summary>
    Private Sub SetSubUnitAttributes(ByRef NewSection As GarageDoorSectionParametric, ByVal iCount As Integer)
        NewSection.SubUnitCreationAttributes.SubUnitType = SubUnitTypes.GarageDoorSection
        NewSection.SubUnitCreationAttributes.SubUnitName = "Garage Door Section " & (iCount + 1).ToString
        ' Each section is drawn as a rectangle with its image shown.
        NewSection.Shape = PKLibrary.ExtendedShapes.Rectangle
        NewSection.DrawingSettings.LayerName = "Garage Door Section " & (iCount + 1).ToString
        NewSection.DrawingSettings.DrawImage = True
    End Sub

    Public Overrides Function GetChildADPs(ByVal SearchRecursively As Boolean) As PKLibrary.AAdvacnedDrawingParametric()

        Dim oADPs As New System.Collections.Generic.List(Of AAdvacnedDrawingParametric)
        ' The base children come first, then each section, each followed directly by its
        ' descendants when SearchRecursively is set.
        oADPs.AddRange(MyBase.GetChildADPs(SearchRecursively))

        If Sections Is Nothing = False Then
            For Each oSection As GarageDoorSectionParametric In Sections
                oADPs.Add(oSection)
                If SearchRecursively Then oADPs.AddRange(oSection.GetChildADPs(SearchRecursively))
            Next
        End If

        Return oADPs.ToArray

    End Function

#End Region

    Protected Overrides Sub EUEFManagerRecalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        MyBase.EUEFManagerRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        ' Listeners are notified after the base recalculation, and a window sync is requested only
        ' while syncing is enabled.
        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        If SyncingEnabled Then
            OnSyncToWindowRequestedFromRecalculation(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        End If
    End Sub

    Public Overrides Function AllowChildSizingMethodChange(ByVal sourceADP As AAdvacnedDrawingParametric, ByVal lastSourceADP As AAdvacnedDrawingParametric, ByVal measurement As ExtendedMeasurementTypes, ByVal newSizingMethod As PKLibrary.MeasurementSizingMethods, ByVal changeIfUserSpecified As Boolean, ByVal output As System.Collections.Generic.List(Of AAdvacnedDrawingParametric)) As Boolean
        ' Applies no rule of its own; the base decides.
        Return MyBase.AllowChildSizingMethodChange(sourceADP, lastSourceADP, measurement, newSizingMethod, changeIfUserSpecified, output)
    End Function

    Public Overrides Function AllowParentChangeMySizingMethod(ByVal sourceADP As AAdvacnedDrawingParametric, ByVal lastSourceADP As AAdvacnedDrawingParametric, ByVal measurement As ExtendedMeasurementTypes, ByVal newSizingMethod As PKLibrary.MeasurementSizingMethods, ByVal changeIfUserSpecified As Boolean, ByVal output As System.Collections.Generic.List(Of AAdvacnedDrawingParametric)) As Boolean
        ' The base decides the result; the output list may then be cleared below, while the
        ' returned value is kept.
        Dim Results As Boolean = MyBase.AllowParentChangeMySizingMethod(sourceADP, lastSourceADP, measurement, newSizingMethod, changeIfUserSpecified, output)

        'Do not allow any parent ADP to change our sizing method if we have only one column (width) or one row (height)
        Select Case measurement
            Case ExtendedMeasurementTypes.Width
                ' With a single column, the list of affected parametrics is emptied for width
                ' changes, so a parent's width sizing change passes nothing on.
                If ColumnCount = 1 Then output.Clear()
            Case ExtendedMeasurementTypes.Height
                ' The same applies to height when there is only one section.
                If RowCount = 1 Then output.Clear()
        End Select

        Return Results
    End Function

    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, ByVal CheckPKUpdate As Boolean) As String

        ' The base loads the cells first, so for a "Cells" node the grid is already filled when
        ' the code below reads it.
        Dim sReturn As String = MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)

        Select Case SourceNode.Name
            Case "Cells"
                'Assign the NumberOfSections AFTER loading the ADPs (otherwise, they won't exist!)
                Dim iNewCustomNumberOfSections As Integer = RowCount
                ' The fields are written directly, bypassing the NumberOfSections setter, so no
                ' new sections are created and no change events are raised.
                m_sngNumberOfSections = iNewCustomNumberOfSections
                m_oSections = New System.Collections.Generic.List(Of GarageDoorSectionParametric)(iNewCustomNumberOfSections)
                For i As Integer = 0 To iNewCustomNumberOfSections - 1
                    ' Each cell in column 0 must be a GarageDoorSectionParametric, and the loaded
                    ' cell objects themselves become the sections.
                    m_oSections.Add(DirectCast(Cells(i, 0), GarageDoorSectionParametric))
                Next
        End Select

        Return sReturn

    End Function

    Public Overrides Sub CopyFromExisting(ByVal SourceObject As PKLibrary.AAdvacnedDrawingParametric)
        MyBase.CopyFromExisting(SourceObject)

        Dim oSource As GarageDoorParametric = TryCast(SourceObject, GarageDoorParametric)
        If Not oSource Is Nothing Then
            ' The count is set first, so this instance keeps its own list and section objects.
            ' Each section then takes the settings of the source's section at the same index.
            NumberOfSections = oSource.NumberOfSections
            If Not Sections Is Nothing AndAlso Not oSource.Sections Is Nothing Then
                ' Math.Min keeps the copy within both lists if their counts differ.
                For i As Integer = 0 To Math.Min(Sections.Count, oSource.Sections.Count) - 1
                    Sections(i).CopyFromExisting(oSource.Sections(i))
                Next
            End If
        End If

    End Sub

    Protected Overrides Function GetClonedInstance() As AAdvacnedDrawingParametric
        ' Returns a new default door; section state is not carried by this call.
        Return New GarageDoorParametric
    End Function

End Class
