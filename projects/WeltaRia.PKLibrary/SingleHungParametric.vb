''' <summary>
''' Models a single-hung window whose upper portion is fixed glass and whose lower portion is a sash
''' that is either fixed or operating. Operation follows the assigned window's "Operation / Venting"
''' question through answer backend names, and is saved as its integer enum value. Each
''' recalculation turns Operation into a sliding-direction adorner on the lower sash only.
''' </summary>
Public Class SingleHungParametric
    Inherits AHungParametric

    ''' <summary>
    ''' The serialized values are Fixed 0 and Operating 1, so the order of these members matters for
    ''' saved data.
    ''' </summary>
    Public Enum SingleHungOperations
        Fixed
        Operating
    End Enum

    Private oOperation As SingleHungOperations = SingleHungOperations.Fixed
    Public Property Operation() As SingleHungOperations
        Get
            Return oOperation
        End Get
        Set(ByVal value As SingleHungOperations)
            ' Notification fires only on a real change, so re-setting the same value triggers no
            ' sync.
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
                ' The binding is made only for a window assignment that has this question.
                Dim oOperationQuestion As Question = AssignedWindow.QuestionGroups.FindQuestion("Operation / Venting")
                If Not oOperationQuestion Is Nothing Then PropertyToQuestion.Add("Operation", oOperationQuestion)
        End Select

    End Sub

    Protected Overrides Sub SyncToAssignedQuestion(ByVal PropertyName As String, ByVal TargetQuestion As WeltaRia.Question)
        MyBase.SyncToAssignedQuestion(PropertyName, TargetQuestion)

        Select Case PropertyName
            Case "Operation"
                ' Answers are looked up by enum name, "Fixed" or "Operating"; when there is no
                ' match, the question keeps its answer.
                Dim oOperationAnswer As Answer = TargetQuestion.Answers(Operation.ToString)
                ' CurrentAnswer is assigned directly here, without the AnsweredBy call that the
                ' double-hung version makes.
                If Not oOperationAnswer Is Nothing Then TargetQuestion.CurrentAnswer = oOperationAnswer
        End Select

    End Sub

    Protected Overrides Sub SyncFromAssignedQuestion(ByVal PropertyName As String, ByVal TargetQuestion As WeltaRia.Question)
        MyBase.SyncFromAssignedQuestion(PropertyName, TargetQuestion)

        Select Case PropertyName
            Case "Operation"
                ' Only "Fixed" maps to Fixed; every other backend name, including a double-hung
                ' value such as "TopFixed", becomes Operating.
                If TargetQuestion.CurrentAnswer.BackendName = "Fixed" Then
                    Operation = SingleHungOperations.Fixed
                Else
                    Operation = SingleHungOperations.Operating
                End If
        End Select
    End Sub

    Protected Overrides Function IsSyncRequiredForQuestion(ByVal PropertyName As String, ByVal TargetQuestion As WeltaRia.Question) As Boolean

        If MyBase.IsSyncRequiredForQuestion(PropertyName, TargetQuestion) Then Return True

        Select Case PropertyName
            Case "Operation"
                ' For example, an answer named "TopFixed" never equals either enum name, so a sync
                ' is always reported for it.
                If TargetQuestion.CurrentAnswer.BackendName <> Operation.ToString Then Return True
        End Select

        Return False

    End Function

    Public Overrides Sub CreateChildADPs()

        MyBase.CreateChildADPs()

        ' The upper portion is glass rather than a sash, so it never gets an operation adorner.
        If TopPortion Is Nothing Then
            TopPortion = New GenericGlassParametric
            ' The two portions take an offset of 0 on different sides: the fourth argument for the
            ' upper glass and the third for the lower sash.
            TopPortion.AssignedOffsetSettings = New OffsetSettings(1, 1, 1, 0)
            TopPortion.SubUnitCreationAttributes.SubUnitName = "Upper " & TopPortion.SubUnitCreationAttributes.SubUnitName
            OnSubParametricAdded(Me, TopPortion)
        End If

        If BottomPortion Is Nothing Then
            BottomPortion = New GenericSashParametric
            BottomPortion.AssignedOffsetSettings = New OffsetSettings(1, 1, 0, 1)
            BottomPortion.SubUnitCreationAttributes.SubUnitName = "Lower " & BottomPortion.SubUnitCreationAttributes.SubUnitName
            OnSubParametricAdded(Me, BottomPortion)
        End If

    End Sub

    Protected Overrides Sub EUEFManagerRecalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)

        MyBase.EUEFManagerRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        ' The adorner is added once under "Operation" and reused; only its direction changes on
        ' later passes.
        If BottomPortion.Adorners.ContainsKey("Operation") = False Then BottomPortion.Adorners.Add("Operation", New SlidingOperationAdorner(BottomPortion))
        Select Case Operation
            Case SingleHungParametric.SingleHungOperations.Operating
                ' An operating sash slides Up; a fixed one has no direction.
                DirectCast(BottomPortion.Adorners("Operation"), SlidingOperationAdorner).SlidingDirection = SlidingOperationAdorner.SlidingDirections.Up
            Case Else
                DirectCast(BottomPortion.Adorners("Operation"), SlidingOperationAdorner).SlidingDirection = SlidingOperationAdorner.SlidingDirections.NotSpecified
        End Select
        BottomPortion.RecalculateAdorners()

        ' Listeners are notified after the adorner update, and a window sync is requested only
        ' while syncing is enabled.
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
        ' Operation is written as "0" or "1".
        Writer.WriteAttributeString(SerializationAttributeValue, CInt(Operation).ToString)
        Writer.WriteEndElement()

    End Sub

    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, ByVal CheckPKUpdate As Boolean) As String


        Dim sMessage As String = ""

        Select Case SourceNode.Name
            Case "Operation"
                ' An empty value leaves Operation unchanged.
                If FoundStandardValue.Length > 0 Then Operation = CType(Integer.Parse(FoundStandardValue), SingleHungOperations)
            Case Else
                ' Every other node goes to the base, and only the base adds messages.
                sMessage &= MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)
        End Select

        Return sMessage

    End Function

End Class
