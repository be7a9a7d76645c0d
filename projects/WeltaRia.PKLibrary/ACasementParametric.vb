''' <summary>
''' Casement frame with one child sash, Portion, inset inside it. Operation mirrors the "Operation /
''' Venting" question, where NotSpecified stands for the "Fixed" answer.
''' </summary>
Public MustInherit Class ACasementParametric
    Inherits AEUEFParametric

#Region "Constructors"

    Public Sub New()
        ' Casement frames draw on the "Frame" layer by default.
        MyBase.DrawingSettings.LayerName = "Frame"
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Saved as an integer, so reordering members changes how saved files load.
    ''' </summary>
    Public Enum CasementOperations
        NotSpecified
        Left
        Right
    End Enum

    ''' <summary>
    ''' NotSpecified is the default. Serialization skips Operation when it still holds this value,
    ''' so an absent element loads as NotSpecified.
    ''' </summary>
    Private oOperation As CasementOperations = CasementOperations.NotSpecified
    Public Property Operation() As CasementOperations
        Get
            Return oOperation
        End Get
        Set(ByVal Value As CasementOperations)
            If oOperation <> Value Then
                oOperation = Value
                OnPropertyChanged("Operation")
            End If
        End Set
    End Property

    Private oPortion As AAdvacnedDrawingParametric = Nothing
    Public Property Portion() As AAdvacnedDrawingParametric
        Get
            Return oPortion
        End Get
        Set(ByVal Value As AAdvacnedDrawingParametric)
            ' Compared by reference.
            If Not oPortion Is Value Then
                oPortion = Value
                OnPropertyChanged("Portion")
            End If
        End Set
    End Property

#End Region

#Region "Methods"

#Region "Syncing"
    ''' <summary>
    ''' Related the object model (PK/ADP) to questions/answers
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ResetPropertyBindings()
        MyBase.ResetPropertyBindings()

        ' Operation is bound only when the unit is assigned to a window that has the "Operation /
        ' Venting" question. Otherwise it is never synced.
        Select Case AssignedType
            Case ADPAssignedItemTypes.Window
                '' relate it to prompts
                Dim orientatonQuestion As WeltaRia.Question = AssignedWindow.QuestionGroups.FindQuestion("Operation / Venting")
                If Not orientatonQuestion Is Nothing Then PropertyToQuestion.Add("Operation", orientatonQuestion)
        End Select

    End Sub

    Protected Overrides Sub SyncToAssignedQuestion(ByVal PropertyName As String, ByVal TargetQuestion As WeltaRia.Question)
        MyBase.SyncToAssignedQuestion(PropertyName, TargetQuestion)

        Select Case PropertyName
            Case "Operation"
                Dim newAnswer As WeltaRia.Answer
                Select Case Operation
                    Case CasementOperations.Left
                        newAnswer = TargetQuestion.Answers("Left")
                    Case CasementOperations.Right
                        newAnswer = TargetQuestion.Answers("Right")
                    Case CasementOperations.NotSpecified
                        ' NotSpecified maps to the "Fixed" answer. IsSyncRequiredForQuestion and
                        ' SyncFromAssignedQuestion use the same mapping.
                        newAnswer = TargetQuestion.Answers("Fixed")
                    Case Else
                        newAnswer = TargetQuestion.Answers(Operation.ToString)
                End Select
                ' When no matching answer is returned, the current answer is left unchanged.
                If Not newAnswer Is Nothing Then TargetQuestion.CurrentAnswer = newAnswer
        End Select

    End Sub

    Protected Overrides Sub SyncFromAssignedQuestion(ByVal PropertyName As String, ByVal TargetQuestion As WeltaRia.Question)
        MyBase.SyncFromAssignedQuestion(PropertyName, TargetQuestion)

        Select Case PropertyName
            Case "Operation"
                ' Without a current answer, Operation keeps its value.
                If Not TargetQuestion.CurrentAnswer Is Nothing Then
                    Select Case TargetQuestion.CurrentAnswer.BackendName
                        Case "Left"
                            Operation = CasementOperations.Left
                        Case "Right"
                            Operation = CasementOperations.Right
                        ' Every answer other than Left or Right, including "Fixed", becomes
                        ' NotSpecified.
                        Case Else
                            Operation = CasementOperations.NotSpecified
                    End Select
                End If
        End Select

    End Sub

    Protected Overrides Function IsSyncRequiredForQuestion(ByVal PropertyName As String, ByVal TargetQuestion As WeltaRia.Question) As Boolean
        'check the base
        If MyBase.IsSyncRequiredForQuestion(PropertyName, TargetQuestion) Then Return True

        'check sash specific properties
        Select Case PropertyName
            Case "Operation"
                Dim unitValue As String
                ' This must match the mapping in SyncToAssignedQuestion. If it differs, a sync is
                ' reported as needed after every write.
                If Operation = CasementOperations.NotSpecified Then
                    unitValue = "Fixed"
                Else
                    unitValue = Operation.ToString
                End If
                If TargetQuestion.CurrentAnswer Is Nothing OrElse TargetQuestion.CurrentAnswer.BackendName <> unitValue Then Return True
        End Select

        'if here, then nothing changed
        Return False

    End Function

#End Region

#Region "SubUnits"

    ''' <summary>
    ''' Extends the base functionality to create the glass as a child ADP
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub CreateChildADPs()
        'call the base functionality
        MyBase.CreateChildADPs()

        'check for the glass
        If Portion Is Nothing Then
            'create the inner glass lite area
            Portion = New GenericSashParametric
            ' The sash starts with the frame's shape, and the offsets below then inset it.
            Portion.Shape = Shape
            ' Offset of 1 on all four edges. With these settings the frame sits one unit outside
            ' the sash on every side.
            Portion.AssignedOffsetSettings = New OffsetSettings(1, 1, 1, 1)
            ' Listeners hear of the new sash only after its shape and offsets are set.
            OnSubParametricAdded(Me, Portion)
        End If

    End Sub

    ''' <summary>
    ''' Override the child lookup function to return the window that is associated as a multiunit base to this one
    ''' </summary>
    ''' <param name="SearchRecursively">Boolean switch if the search should check the children's children as well (if available)</param>
    ''' <returns>Array of the children available</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetChildADPs(ByVal SearchRecursively As Boolean) As AAdvacnedDrawingParametric()

        'create the return collection
        Dim returnCol As New System.Collections.Generic.List(Of AAdvacnedDrawingParametric)
        ' Order is the base children first, then the sash, then the sash's own descendants.
        returnCol.AddRange(MyBase.GetChildADPs(SearchRecursively))

        'check for the child window and add it if found
        If Not Portion Is Nothing Then
            returnCol.Add(Portion)

            'check if we need to search deeper
            If SearchRecursively Then returnCol.AddRange(Portion.GetChildADPs(SearchRecursively))
        End If

        'return the list
        Return returnCol.ToArray

    End Function

    ''' <summary>
    ''' Extends the base pre-recalculate to fit this shape around the portion
    ''' </summary>
    ''' <param name="RecalculationSource">The original ADP that the recalculation started with</param>
    ''' <param name="LastRecalculationSource">The ADP that parented this ADP for the recalculation</param>
    ''' <param name="RecalculationDirection">The direction state of the current recalculation</param>
    ''' <remarks></remarks>
    Protected Overrides Sub EUEFManagedFromParentPreRecalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        'call the base function
        MyBase.EUEFManagedFromParentPreRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        'check from the child window
        If RecalculationDirection = RecalculationDirections.FromChild Then

            'adjust outer
            SimpleCopyFromExisting(Portion.GenerateOffsetShape(Portion.AssignedOffsetSettings.GenerateInverseOffsetSettings))

        End If
    End Sub

    ''' <summary>
    ''' Portion must already exist, from CreateChildADPs or from loading, because every pass uses
    ''' it. When the child starts the pass, the frame first grows back around the sash by the
    ''' inverse of its offsets. The base recalculation then runs on that outer shape.
    ''' </summary>
    Protected Overrides Sub EUEFManagerRecalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)

        'check if the recalculation was initiated from the child
        If RecalculationDirection = RecalculationDirections.FromChild Then

            'We need to update our shape to fit the parent shape (the child window is no longer smaller).
            SimpleCopyFromExisting(Portion.GenerateOffsetShape(Portion.AssignedOffsetSettings.GenerateInverseOffsetSettings))

        End If

        'call the base function
        MyBase.EUEFManagerRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        'manage the portions
        Portion.SimpleCopyFromExisting(GenerateOffsetShape(Portion.AssignedOffsetSettings))
        ' The sash is re-inset from the final frame shape and recalculated with this frame as the
        ' last source, so its pass runs as coming from the parent.
        Portion.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)

        'make sure the operation adorner is applied
        If Not Portion.Adorners.ContainsKey("Operation") Then
            ' The adorner is created once under the key "Operation", and later passes reuse it.
            Portion.Adorners.Add("Operation", New SwingingOperationAdorner(Portion))
        End If
        ' NotSpecified, and any other value, shows no swing direction.
        Select Case Operation
            Case CasementOperations.Left
                DirectCast(Portion.Adorners("Operation"), SwingingOperationAdorner).SwingingDirection = SwingingOperationAdorner.SwingingDirections.Left
            Case CasementOperations.Right
                DirectCast(Portion.Adorners("Operation"), SwingingOperationAdorner).SwingingDirection = SwingingOperationAdorner.SwingingDirections.Right
            Case Else
                DirectCast(Portion.Adorners("Operation"), SwingingOperationAdorner).SwingingDirection = SwingingOperationAdorner.SwingingDirections.NotSpecified
        End Select
        ' Runs after the sash is reshaped and the direction is set, so the adorner draws on the
        ' current sash geometry.
        Portion.Adorners("Operation").Recalculate()

        'raise the recalculated event
        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        'check if syncing back is enabled
        If MyBase.SyncingEnabled Then OnSyncToWindowRequestedFromRecalculation(RecalculationSource, LastRecalculationSource, RecalculationDirection)

    End Sub

#End Region

#Region "Layers"

    ''' <summary>
    ''' Override this drawing layers function to retrieve the layers from the subportions
    ''' </summary>
    ''' <param name="oALLayers">Arraylist of the current layers</param>
    ''' <returns>Prime array of the layers</returns>
    ''' <remarks></remarks>
    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As System.Collections.ArrayList = Nothing) As System.Collections.ArrayList

        'base off the original layers
        Dim returnArray As New ArrayList(MyBase.DrawMeLayers(oALLayers))

        'check if we are supposed to include the child parametrics
        If DrawChildrenParametrics Then

            'check if we need to draw the child window
            If Not Portion Is Nothing Then returnArray.AddRange(Portion.DrawMeLayers(oALLayers))

        End If

        'return the array
        Return returnArray

    End Function

#End Region

#Region "Copy Methods"

    Public Overloads Sub CopyFromExisting(ByVal SourceObject As CasementParametric)
        MyBase.CopyFromExisting(SourceObject)

        'copy the local properties
        Operation = SourceObject.Operation
        Portion = If(SourceObject.Portion Is Nothing, Nothing, SourceObject.Portion.Clone)
    End Sub

    ''' <summary>
    ''' Always produces a CasementParametric, whatever the runtime type of this instance.
    ''' </summary>
    Public Function Clone() As CasementParametric
        Dim newADP As New CasementParametric
        newADP.CopyFromExisting(Me)
        Return newADP
    End Function

    Protected Overrides Function GetClonedInstance() As AAdvacnedDrawingParametric

        ' Clones always start from a CasementParametric instance.
        Return New CasementParametric

    End Function

#End Region

#Region "Serialization"

    ''' <summary>
    ''' Extends the base functionality of the window frame to serialize the casement operation
    ''' </summary>
    ''' <param name="Writer">The writer to dump the content into</param>
    ''' <param name="ForStandard">Flag for if this is being used both for the standard serialization</param>
    ''' <param name="ForHashCode">Flag for if this is being used both for the hash code serialization</param>
    ''' <remarks></remarks>
    Public Overrides Sub AppendCustomSerialization(ByVal Writer As System.Xml.XmlWriter, ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean)

        'add in the base functionality
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        'get the default instance and write everything that is different
        Dim defObj As New CasementParametric

        'write out anything that isnt the default value
        If Operation <> defObj.Operation Then
            ' Written only when it differs from a fresh CasementParametric, whose default is
            ' NotSpecified.
            Writer.WriteStartElement("Operation")
            Writer.WriteAttributeString("Value", CInt(Operation).ToString)
            Writer.WriteEndElement()
        End If

        'serialize the portion
        If Not Portion Is Nothing Then
            Writer.WriteStartElement("Portion")
            ' The sash's own serialization is nested raw inside this element. Loading reads it
            ' back from the element's first child.
            Writer.WriteRaw(Portion.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If

    End Sub

    ''' <summary>
    ''' Extends the base functionality to load the casement operation
    ''' </summary>
    ''' <param name="SourceNode">The source node to pull the data from</param>
    ''' <param name="FoundStandardValue">The standard serialized value of the node if found. If this is not null, then the standard load was applied</param>
    ''' <param name="CheckPKUpdate">Boolean switch to flag if the window update should be called</param>
    ''' <returns>String containing any errors that should be logged</returns>
    ''' <remarks></remarks>
    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, ByVal CheckPKUpdate As Boolean) As String

        'declare the error string
        Dim strError As String = ""

        'determine the node name
        Select Case SourceNode.Name
            Case "Operation"
                ' An empty value leaves Operation unchanged. Integer.Parse throws on text that is
                ' not numeric.
                If FoundStandardValue.Length > 0 Then Operation = CType(Integer.Parse(FoundStandardValue), CasementOperations)
            Case "Portion"
                'get the portion node
                Portion = AAdvacnedDrawingParametric.GetADPFromSerialization(SourceNode.FirstChild, CheckPKUpdate)
                ' The loaded sash is parented to this frame, since it was built apart from it.
                Portion.ParentADP = Me

            Case Else
                strError &= MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)

        End Select

        'return the error
        Return strError

    End Function

#End Region

#End Region

End Class

''' <summary>
''' Casement...
''' </summary>
''' <remarks></remarks>
Public Class CasementParametric
    Inherits ACasementParametric

#Region "Methods"

    ''' <summary>
    ''' Base profile geometry check functionality. This override allows the basic checking as well as allowing the standard shape checking function
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function IsValidToRecalculate() As Boolean

        'call the base function
        If Not MyBase.IsValidToRecalculate() Then Return False

        'call the shape check function
        If IsShapeValidToRecalculate() Then Return True

        ' Valid only when both the base checks and the shape check pass.
        Return False

    End Function

#End Region

End Class
