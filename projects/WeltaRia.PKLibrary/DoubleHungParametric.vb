''' <summary>
''' Models a double-hung window with an upper and a lower sash, where the Operation value decides
''' which sash shows a sliding arrow. CreateChildADPs creates the two GenericSashParametric portions
''' when they are missing, and EUEFManagerRecalculate relies on both existing. Each recalculation
''' attaches or reuses a SlidingOperationAdorner under the key "Operation" on each sash, sets its
''' direction from Operation, and only then raises the recalculated event. When the shape is
''' assigned to a window, ResetPropertyBindings ties Operation to the "Operation / Venting"
''' question, and the sync overrides translate between the enum and answer backend names. Operation
''' is stored as its integer value in a Value attribute and parsed back on load.
''' </summary>
Public Class DoubleHungParametric : Inherits AHungParametric

#Region "Base Overrides"

#Region "Data"

    ''' <summary>
    ''' The integer values 0 to 3 are what serialization writes, while the member names are what the
    ''' question sync compares against answer backend names.
    ''' </summary>
    Public Enum DoubleHungOperations
        Fixed = 0
        Operating = 1
        TopFixed = 2
        BottomFixed = 3
    End Enum

#End Region

#Region "Constructors"

    Public Sub New()
        MyBase.New()

        oOperation = DoubleHungOperations.Fixed
    End Sub

#End Region

#Region "Properties"

    Private oOperation As DoubleHungOperations
    Public Property Operation() As DoubleHungOperations
        Get
            Return oOperation
        End Get
        Set(ByVal value As DoubleHungOperations)
            If oOperation <> value Then
                oOperation = value
                OnPropertyChanged("Operation")
            End If

        End Set
    End Property

#End Region

#Region "Events"


#End Region

#Region "Functions"

    Protected Overrides Sub ResetPropertyBindings()
        MyBase.ResetPropertyBindings()

        Select Case AssignedType
            Case ADPAssignedItemTypes.Window
                ' The question is found by its title text. If no question has that title,
                ' Operation stays unbound and the sync overrides are never called for it.
                Dim operationQuestion As Question = AssignedWindow.QuestionGroups.FindQuestion("Operation / Venting")
                If operationQuestion IsNot Nothing Then PropertyToQuestion.Add("Operation", operationQuestion)
        End Select

    End Sub

    Protected Overrides Sub SyncToAssignedQuestion(ByVal PropertyName As String, ByVal TargetQuestion As Question)
        MyBase.SyncToAssignedQuestion(PropertyName, TargetQuestion)

        Select Case PropertyName
            Case "Operation"
                ' The answer is looked up by the enum name, so TopFixed looks for
                ' Answers("TopFixed"). If no answer has that name, the question's current answer
                ' is left as it was.
                Dim targetAnswer As Answer = TargetQuestion.Answers(Operation.ToString)
                If targetAnswer IsNot Nothing Then TargetQuestion.CurrentAnswer = targetAnswer
        End Select

    End Sub

    Protected Overrides Sub SyncFromAssignedQuestion(ByVal PropertyName As String, ByVal TargetQuestion As Question)
        MyBase.SyncFromAssignedQuestion(PropertyName, TargetQuestion)

        Select Case PropertyName
            Case "Operation"
                ' "Fixed", "TopFixed" and "BottomFixed" map to their own values, as
                ' SyncToAssignedQuestion writes them. Every other answer becomes Operating.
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

    Protected Overrides Function IsSyncRequiredForQuestion(ByVal PropertyName As String, ByVal TargetQuestion As Question) As Boolean
        If MyBase.IsSyncRequiredForQuestion(PropertyName, TargetQuestion) Then
            Return True
        End If

        Select Case PropertyName
            Case "Operation"
                ' Compares backend name to enum name: a sync is needed whenever they differ.
                If TargetQuestion.CurrentAnswer Is Nothing OrElse TargetQuestion.CurrentAnswer.BackendName <> Operation.ToString Then Return True
        End Select

        Return False
    End Function

    Public Overrides Sub CreateChildADPs()
        MyBase.CreateChildADPs()

        If TopPortion Is Nothing Then
            TopPortion = New GenericSashParametric
            ' Each new sash is inset by 1 on all four sides.
            TopPortion.AssignedOffsetSettings = New OffsetSettings(1, 1, 1, 1)
            ' Prefixes the sash's default sub-unit name, giving "Upper " followed by that name
            ' and, below, "Lower " followed by it.
            TopPortion.SubUnitCreationAttributes.SubUnitName = "Upper " & TopPortion.SubUnitCreationAttributes.SubUnitName
            ' Listeners are told only about portions created here. Portions that already exist are
            ' kept untouched, so repeated calls add nothing.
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

        ' The adorner is created once per sash and kept in Adorners under "Operation". Later
        ' recalculations reuse it and only change its direction.
        If BottomPortion.Adorners.ContainsKey("Operation") = False Then BottomPortion.Adorners.Add("Operation", New SlidingOperationAdorner(BottomPortion))
        ' Operating gives bottom Up and top Down. TopFixed gives bottom Up and top NotSpecified.
        ' BottomFixed gives bottom NotSpecified and top Down. Fixed leaves both NotSpecified.
        Select Case Operation
            Case DoubleHungOperations.Operating, DoubleHungOperations.TopFixed
                CType(BottomPortion.Adorners("Operation"), SlidingOperationAdorner).SlidingDirection = SlidingOperationAdorner.SlidingDirections.Up
            Case Else
                CType(BottomPortion.Adorners("Operation"), SlidingOperationAdorner).SlidingDirection = SlidingOperationAdorner.SlidingDirections.NotSpecified
        End Select
        ' SlidingOperationAdorner's Recalculate has no drawing case for NotSpecified, so a sash
        ' set to NotSpecified ends up with no arrow components.
        BottomPortion.Adorners("Operation").Recalculate()

        If TopPortion.Adorners.ContainsKey("Operation") = False Then TopPortion.Adorners.Add("Operation", New SlidingOperationAdorner(TopPortion))
        Select Case Operation
            Case DoubleHungOperations.Operating, DoubleHungOperations.BottomFixed
                CType(TopPortion.Adorners("Operation"), SlidingOperationAdorner).SlidingDirection = SlidingOperationAdorner.SlidingDirections.Down
            Case Else
                CType(TopPortion.Adorners("Operation"), SlidingOperationAdorner).SlidingDirection = SlidingOperationAdorner.SlidingDirections.NotSpecified
        End Select
        TopPortion.Adorners("Operation").Recalculate()

        ' Raised only after both sash adorners carry the new directions.
        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        If SyncingEnabled Then OnSyncToWindowRequestedFromRecalculation(RecalculationSource, LastRecalculationSource, RecalculationDirection)

    End Sub

    Public Overrides Function IsValidToRecalculate() As Boolean
        If MyBase.IsValidToRecalculate = False Then Return False
        If IsShapeValidToRecalculate() Then Return True

        Return False
    End Function

    Public Overrides Sub AppendCustomSerialization(ByVal Writer As System.Xml.XmlWriter, ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean)
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        Writer.WriteStartElement("Operation")
        ' Stored as an integer, for example BottomFixed as "3", which LoadCustomSerialization
        ' parses back.
        Writer.WriteAttributeString("Value", CType(Operation, Integer).ToString)
        Writer.WriteEndElement()

    End Sub

    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, ByVal CheckPKUpdate As Boolean) As String
        Dim ErrorString As String = ""

        Select Case SourceNode.Name
            Case "Operation"
                ' An empty Value leaves Operation unchanged, and a non-numeric one makes
                ' Integer.Parse throw.
                If FoundStandardValue.Length > 0 Then Operation = CType(Integer.Parse(FoundStandardValue), DoubleHungOperations)
            Case Else
                ErrorString += MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)
        End Select

        Return ErrorString
    End Function

#End Region

#End Region

End Class
