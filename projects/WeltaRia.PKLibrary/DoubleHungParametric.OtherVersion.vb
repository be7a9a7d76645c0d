''' <summary>
''' Models a double-hung window as a top and a bottom sliding sash, each of which can be fixed or
''' operating. The Operation value is kept in step with the assigned window's "Operation / Venting"
''' question through answer backend names, and is saved as its integer enum value. Each
''' recalculation turns Operation into a sliding-direction adorner on each sash.
''' </summary>
Public Class DoubleHungParametric
    Inherits AHungParametric

    ''' <summary>
    ''' The integer values of these members (Fixed 0, Operating 1, TopFixed 2, BottomFixed 3) are
    ''' what gets serialized, so reordering them changes how saved data loads.
    ''' </summary>
    Public Enum DoubleHungOperations
        Fixed
        Operating
        TopFixed
        BottomFixed
    End Enum

    Private oOperation As DoubleHungOperations = DoubleHungOperations.Fixed
    Public Property Operation() As DoubleHungOperations
        Get
            Return oOperation
        End Get
        Set(ByVal value As DoubleHungOperations)
            ' Change notification fires only on a real change, so setting the same value again
            ' does not trigger a sync.
            If oOperation <> value Then
                oOperation = value
                OnPropertyChanged("Operation")
            End If
        End Set
    End Property

    Protected Overrides Sub ResetPropertyBindings()

        MyBase.ResetPropertyBindings()

        Select Case AssignedType
            Case ADPAssignedItemTypes.Window
                ' The binding exists only when the parametric is assigned to a window that has
                ' this question; otherwise Operation is never synced.
                Dim oOperationQuestion As Question = AssignedWindow.QuestionGroups.FindQuestion("Operation / Venting")
                If Not oOperationQuestion Is Nothing Then PropertyToQuestion.Add("Operation", oOperationQuestion)
        End Select

    End Sub

    Protected Overrides Sub SyncToAssignedQuestion(ByVal PropertyName As String, ByVal TargetQuestion As WeltaRia.Question)
        MyBase.SyncToAssignedQuestion(PropertyName, TargetQuestion)

        Select Case PropertyName
            Case "Operation"
                ' Answers are keyed by the enum name, for example "TopFixed"; when no answer
                ' matches, the question is left unchanged.
                Dim oOperationAnswer As Answer = TargetQuestion.Answers(Operation.ToString)
                If Not oOperationAnswer Is Nothing Then TargetQuestion.SetCurrentAnswerAndAnsweredBy(oOperationAnswer, AnsweredBy.Parametric)
        End Select

    End Sub

    Protected Overrides Sub SyncFromAssignedQuestion(ByVal PropertyName As String, ByVal TargetQuestion As WeltaRia.Question)
        MyBase.SyncFromAssignedQuestion(PropertyName, TargetQuestion)

        Select Case PropertyName
            Case "Operation"
                ' "Fixed", "TopFixed" and "BottomFixed" map to their own values. Every other
                ' backend name becomes Operating.
                If TargetQuestion.CurrentAnswer.BackendName = "Fixed" Then
                    Operation = DoubleHungOperations.Fixed
                ElseIf TargetQuestion.CurrentAnswer.BackendName = "TopFixed" Then
                    Operation = DoubleHungOperations.TopFixed
                ElseIf TargetQuestion.CurrentAnswer.BackendName = "BottomFixed" Then
                    Operation = DoubleHungOperations.BottomFixed
                Else
                    Operation = DoubleHungOperations.Operating
                End If
        End Select
    End Sub

    Protected Overrides Function IsSyncRequiredForQuestion(ByVal PropertyName As String, ByVal TargetQuestion As WeltaRia.Question) As Boolean

        ' A sync already required by the base short-circuits the check here.
        If MyBase.IsSyncRequiredForQuestion(PropertyName, TargetQuestion) Then Return True

        Select Case PropertyName
            Case "Operation"
                ' A sync is reported whenever the answer's name differs from the current value.
                If TargetQuestion.CurrentAnswer.BackendName <> Operation.ToString Then Return True
        End Select

        Return False

    End Function

    Public Overrides Sub CreateChildADPs()

        MyBase.CreateChildADPs()

        ' Each sash is created only when missing, so repeated calls keep the existing portions and
        ' their settings.
        If TopPortion Is Nothing Then
            TopPortion = New GenericSashParametric
            ' Both sashes are inset by 1 on all four sides.
            TopPortion.AssignedOffsetSettings = New OffsetSettings(1, 1, 1, 1)
            ' The sash's default sub-unit name is prefixed, so the two portions can be told apart.
            TopPortion.SubUnitCreationAttributes.SubUnitName = "Upper " & TopPortion.SubUnitCreationAttributes.SubUnitName
            OnSubParametricAdded(Me, TopPortion)
        End If

        If BottomPortion Is Nothing Then
            BottomPortion = New GenericSashParametric
            BottomPortion.AssignedOffsetSettings = New OffsetSettings(1, 1, 1, 1)
            BottomPortion.SubUnitCreationAttributes.SubUnitName = "Lower " & BottomPortion.SubUnitCreationAttributes.SubUnitName
            OnSubParametricAdded(Me, BottomPortion)
        End If

    End Sub

    Protected Overrides Sub EUEFManagerRecalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)

        MyBase.EUEFManagerRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        ' The adorner is added once under the key "Operation" and reused on later recalculations;
        ' only its direction changes.
        If BottomPortion.Adorners.ContainsKey("Operation") = False Then BottomPortion.Adorners.Add("Operation", New SlidingOperationAdorner(BottomPortion))
        Select Case Operation
            ' The bottom sash slides up whenever it is not itself fixed: Operating or TopFixed
            ' gives Up, while Fixed or BottomFixed gives no direction.
            Case DoubleHungParametric.DoubleHungOperations.Operating, DoubleHungOperations.TopFixed
                DirectCast(BottomPortion.Adorners("Operation"), SlidingOperationAdorner).SlidingDirection = SlidingOperationAdorner.SlidingDirections.Up
            Case Else
                DirectCast(BottomPortion.Adorners("Operation"), SlidingOperationAdorner).SlidingDirection = SlidingOperationAdorner.SlidingDirections.NotSpecified
        End Select
        BottomPortion.RecalculateAdorners()

        If TopPortion.Adorners.ContainsKey("Operation") = False Then TopPortion.Adorners.Add("Operation", New SlidingOperationAdorner(TopPortion))
        Select Case Operation
            ' The same mapping applies to the top sash: with BottomFixed the top still slides
            ' Down, and with TopFixed or Fixed it has no direction.
            Case DoubleHungParametric.DoubleHungOperations.Operating, DoubleHungOperations.BottomFixed
                DirectCast(TopPortion.Adorners("Operation"), SlidingOperationAdorner).SlidingDirection = SlidingOperationAdorner.SlidingDirections.Down
            Case Else
                DirectCast(TopPortion.Adorners("Operation"), SlidingOperationAdorner).SlidingDirection = SlidingOperationAdorner.SlidingDirections.NotSpecified
        End Select
        TopPortion.RecalculateAdorners()

        ' Listeners are notified only after both adorners are updated, and a window sync is
        ' requested only while syncing is enabled.
        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        If SyncingEnabled Then
            OnSyncToWindowRequestedFromRecalculation(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        End If

    End Sub

    Public Overrides Function IsValidToRecalculate() As Boolean

        If MyBase.IsValidToRecalculate() = False Then Return False
        ' Both the base checks and the shape check must pass.
        If IsShapeValidToRecalculate() = True Then Return True
        Return False

    End Function

    Public Overrides Sub AppendCustomSerialization(ByVal Writer As System.Xml.XmlWriter, ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean)

        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        Writer.WriteStartElement("Operation", Nothing)
        ' The value is stored as an integer, for example TopFixed as "2".
        Writer.WriteAttributeString(SerializationAttributeValue, CInt(Operation).ToString)
        Writer.WriteEndElement()

    End Sub

    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, ByVal CheckPKUpdate As Boolean) As String


        Dim sMessage As String = ""

        Select Case SourceNode.Name
            Case "Operation"
                ' An empty value leaves Operation unchanged; the integer is cast back to the enum
                ' by its numeric value.
                If FoundStandardValue.Length > 0 Then Operation = CType(Integer.Parse(FoundStandardValue), DoubleHungOperations)
            Case Else
                ' Every node other than "Operation" is handled by the base, and only the base can
                ' add messages to the result.
                sMessage &= MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)
        End Select

        Return sMessage

    End Function

End Class
