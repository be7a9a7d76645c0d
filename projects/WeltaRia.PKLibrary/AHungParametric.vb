''' <summary>
''' Hung frame stacked vertically from a bottom portion, a check rail and a top portion. This class
''' creates only the check rail, and subclasses create the two portions.
''' </summary>
Public MustInherit Class AHungParametric
    Inherits AEUEFParametric

#Region "Constructors"

    Public Sub New()
        ' Hung frames draw on the "Frame" layer by default.
        MyBase.DrawingSettings.LayerName = "Frame"
    End Sub

#End Region

#Region "Properties"

    Private oTopPortion As AAdvacnedDrawingParametric = Nothing
    Public Property TopPortion() As AAdvacnedDrawingParametric
        Get
            Return oTopPortion
        End Get
        Set(ByVal Value As AAdvacnedDrawingParametric)
            If Not oTopPortion Is Value Then
                oTopPortion = Value
                OnPropertyChanged("TopPortion")
            End If
        End Set
    End Property

    Private oBottomPortion As AAdvacnedDrawingParametric = Nothing
    Public Property BottomPortion() As AAdvacnedDrawingParametric
        Get
            Return oBottomPortion
        End Get
        Set(ByVal Value As AAdvacnedDrawingParametric)
            If Not oBottomPortion Is Value Then
                oBottomPortion = Value
                OnPropertyChanged("BottomPortion")
            End If
        End Set
    End Property

    Private oCheckRail As AAdvacnedDrawingParametric = Nothing
    Public Property CheckRail() As AAdvacnedDrawingParametric
        Get
            Return oCheckRail
        End Get
        Set(ByVal Value As AAdvacnedDrawingParametric)
            If Not oCheckRail Is Value Then
                oCheckRail = Value
                OnPropertyChanged("CheckRail")
            End If
        End Set
    End Property

#End Region

#Region "Methods"

#Region "Subunits"

    ''' <summary>
    ''' Returns the base children, then the top and bottom portions with their descendants. The
    ''' check rail is not part of this list.
    ''' </summary>
    Public Overrides Function GetChildADPs(ByVal SearchRecursively As Boolean) As AAdvacnedDrawingParametric()

        'create the return collection
        Dim returnCol As New System.Collections.Generic.List(Of AAdvacnedDrawingParametric)
        returnCol.AddRange(MyBase.GetChildADPs(SearchRecursively))

        'check for the child window and add it if found
        If Not TopPortion Is Nothing Then
            returnCol.Add(TopPortion)

            'check if we need to search deeper
            If SearchRecursively Then returnCol.AddRange(TopPortion.GetChildADPs(SearchRecursively))
        End If

        If Not BottomPortion Is Nothing Then
            returnCol.Add(BottomPortion)

            'check if we need to search deeper
            If SearchRecursively Then returnCol.AddRange(BottomPortion.GetChildADPs(SearchRecursively))
        End If

        'return the list
        Return returnCol.ToArray

    End Function

    ''' <summary>
    ''' Extends the base functionality to create the check rail as a child ADP
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub CreateChildADPs()
        'call the base functionality
        MyBase.CreateChildADPs()

        'check for the check rail
        If CheckRail Is Nothing Then
            'create the check rail
            CheckRail = New GeneralShapeParametric
            ' The rail is marked to hold its size at a height of 1.0 within the vertical layout.
            CheckRail.HoldSize = True
            CheckRail.Height = 1.0
            ' Marks the part as the check rail sub unit so it is created and named as one.
            CheckRail.SubUnitCreationAttributes.SubUnitType = WeltaRia.SubUnitTypes.CheckRail
            CheckRail.SubUnitCreationAttributes.SubUnitName = "Check Rail"
            OnSubParametricAdded(Me, CheckRail)
        End If

    End Sub

#End Region

#Region "Recalculate"

    ''' <summary>
    ''' The layout needs all three parts set before it runs, so CreateChildADPs or loading must come
    ''' first.
    ''' </summary>
    Protected Overrides Sub EUEFManagerRecalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)

        'call the base function
        MyBase.EUEFManagerRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        'lay out the portions
        Dim holdManager As New GenericADPSetManager
        ' The layout manager takes this frame's shape as the area to divide.
        holdManager.CopyFromExisting(Me)
        ' The count is set before cells are assigned so that indexes 0 to 2 exist.
        holdManager.Count = 3
        holdManager.Orientation = AADPSetManager.CollectionOrientations.Vertical
        ' Index 0 is the bottom portion, index 1 the rail and index 2 the top. Swapping them flips
        ' the stack.
        holdManager.SetCellADP(0, BottomPortion)
        holdManager.SetCellADP(1, CheckRail)
        holdManager.SetCellADP(2, TopPortion)
        ' Laid out with this frame as the last source and direction FromParent, the same way the
        ' casement passes its sash.
        holdManager.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)

    End Sub

#End Region

#Region "Serialization"

    ''' <summary>
    ''' Extends the base functionality of the window frame to serialize the hung intermediary parts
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

        'serialize the children
        If Not TopPortion Is Nothing Then
            ' Each child's serialization is nested raw in its own element. Missing children write
            ' nothing and keep their default on load.
            Writer.WriteStartElement("TopPortion")
            Writer.WriteRaw(TopPortion.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If

        If Not BottomPortion Is Nothing Then
            Writer.WriteStartElement("BottomPortion")
            Writer.WriteRaw(BottomPortion.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If

        If Not CheckRail Is Nothing Then
            Writer.WriteStartElement("CheckRail")
            Writer.WriteRaw(CheckRail.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If

    End Sub

    ''' <summary>
    ''' Extends the base functionality to load the hung intermediary parts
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
            Case "TopPortion"
                'get the portion node
                TopPortion = AAdvacnedDrawingParametric.GetADPFromSerialization(SourceNode.FirstChild, CheckPKUpdate)
                ' Each loaded child is parented to this frame, since it was built apart from it.
                TopPortion.ParentADP = Me
            Case "BottomPortion"
                'get the portion node
                BottomPortion = AAdvacnedDrawingParametric.GetADPFromSerialization(SourceNode.FirstChild, CheckPKUpdate)
                BottomPortion.ParentADP = Me
            Case "CheckRail"
                'get the portion node
                CheckRail = AAdvacnedDrawingParametric.GetADPFromSerialization(SourceNode.FirstChild, CheckPKUpdate)
                CheckRail.ParentADP = Me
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
''' Hung with only one moving part
''' </summary>
''' <remarks></remarks>
Public Class SingleHungParametric
    Inherits AHungParametric

#Region "Properties"

    ''' <summary>
    ''' Member names double as answer names. ToString is matched against answer backend names, so
    ''' renaming a member breaks the question sync. Saved files store the integer value.
    ''' </summary>
    Public Enum SingleHungOperations
        Fixed
        Operating
    End Enum

    ''' <summary>
    ''' Fixed is the default, and Operation is always written when saving.
    ''' </summary>
    Private oOperation As SingleHungOperations = SingleHungOperations.Fixed
    Public Property Operation() As SingleHungOperations
        Get
            Return oOperation
        End Get
        Set(ByVal Value As SingleHungOperations)
            If oOperation <> Value Then
                oOperation = Value
                OnPropertyChanged("Operation")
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
                ' The answer is looked up by the enum member name, "Fixed" or "Operating".
                Dim newAnswer As WeltaRia.Answer = TargetQuestion.Answers(Operation.ToString)
                ' When no matching answer is returned, the current answer is left unchanged.
                If Not newAnswer Is Nothing Then TargetQuestion.CurrentAnswer = newAnswer
        End Select

    End Sub

    Protected Overrides Sub SyncFromAssignedQuestion(ByVal PropertyName As String, ByVal TargetQuestion As WeltaRia.Question)
        MyBase.SyncFromAssignedQuestion(PropertyName, TargetQuestion)

        Select Case PropertyName
            Case "Operation"
                ' Only "Fixed" maps to Fixed, and every other answer counts as Operating.
                If TargetQuestion.CurrentAnswer.BackendName = "Fixed" Then
                    Operation = SingleHungOperations.Fixed
                Else
                    Operation = SingleHungOperations.Operating
                End If
        End Select

    End Sub

    Protected Overrides Function IsSyncRequiredForQuestion(ByVal PropertyName As String, ByVal TargetQuestion As WeltaRia.Question) As Boolean
        'check the base
        If MyBase.IsSyncRequiredForQuestion(PropertyName, TargetQuestion) Then Return True

        'check sash specific properties
        Select Case PropertyName
            Case "Operation"
                ' Compared against the enum member name, the same key SyncToAssignedQuestion uses.
                If TargetQuestion.CurrentAnswer Is Nothing OrElse TargetQuestion.CurrentAnswer.BackendName <> Operation.ToString Then Return True
        End Select

        'if here, then nothing changed
        Return False

    End Function

#End Region

#Region "Recalculate"

    ''' <summary>
    ''' Extends the base functionality to create the glass as a child ADP
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub CreateChildADPs()
        'call the base functionality
        MyBase.CreateChildADPs()

        'check for the glass
        If Me.TopPortion Is Nothing Then
            'create the inner glass lite area
            Me.TopPortion = New GenericGlassParametric
            ' The top part is glass and the bottom part a sash. Each has an offset of 1 on three
            ' edges and 0 on one edge, and the zero is in a different position for each.
            Me.TopPortion.AssignedOffsetSettings = New OffsetSettings(1.0, 1.0, 1.0, 0.0)
            ' Prefixes whatever default name the new part carries, so the parts read as "Upper …"
            ' and "Lower …".
            Me.TopPortion.SubUnitCreationAttributes.SubUnitName = "Upper " & Me.TopPortion.SubUnitCreationAttributes.SubUnitName
            OnSubParametricAdded(Me, Me.TopPortion)
        End If
        If Me.BottomPortion Is Nothing Then
            'create the inner glass lite area
            Me.BottomPortion = New GenericSashParametric
            Me.BottomPortion.AssignedOffsetSettings = New OffsetSettings(1.0, 1.0, 0.0, 1.0)
            Me.BottomPortion.SubUnitCreationAttributes.SubUnitName = "Lower " & Me.BottomPortion.SubUnitCreationAttributes.SubUnitName
            OnSubParametricAdded(Me, Me.BottomPortion)
        End If

    End Sub

    ''' <summary>
    ''' BottomPortion must exist, because the adorner is attached to it on every pass.
    ''' </summary>
    Protected Overrides Sub EUEFManagerRecalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)

        'call the base function
        MyBase.EUEFManagerRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        'make sure the operation adorner is applied
        If Not BottomPortion.Adorners.ContainsKey("Operation") Then
            ' The sliding adorner is created once under the key "Operation" and reused on later
            ' passes.
            BottomPortion.Adorners.Add("Operation", New SlidingOperationAdorner(BottomPortion))
        End If
        Select Case Operation
            Case SingleHungOperations.Operating
                ' Operating shows an upward slide on the bottom sash. Fixed shows no direction.
                DirectCast(BottomPortion.Adorners("Operation"), SlidingOperationAdorner).SlidingDirection = SlidingOperationAdorner.SlidingDirections.Up
            Case Else
                DirectCast(BottomPortion.Adorners("Operation"), SlidingOperationAdorner).SlidingDirection = SlidingOperationAdorner.SlidingDirections.NotSpecified
        End Select
        ' Runs after the base layout has sized the bottom portion, so the adorner draws on its
        ' current geometry.
        BottomPortion.Adorners("Operation").Recalculate()

        'raise the recalculated event
        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        'check if syncing back is enabled
        If MyBase.SyncingEnabled Then OnSyncToWindowRequestedFromRecalculation(RecalculationSource, LastRecalculationSource, RecalculationDirection)

    End Sub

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

#Region "Serialization"

    ''' <summary>
    ''' Extends the base functionality of the window frame to serialize the single hung operation
    ''' </summary>
    ''' <param name="Writer">The writer to dump the content into</param>
    ''' <param name="ForStandard">Flag for if this is being used both for the standard serialization</param>
    ''' <param name="ForHashCode">Flag for if this is being used both for the hash code serialization</param>
    ''' <remarks></remarks>
    Public Overrides Sub AppendCustomSerialization(ByVal Writer As System.Xml.XmlWriter, ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean)

        'add in the base functionality
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        'write out the operation
        Writer.WriteStartElement("Operation")
        ' Unlike the casement, Operation is always written, even when it holds the default.
        Writer.WriteAttributeString("Value", CInt(Operation).ToString)
        Writer.WriteEndElement()

    End Sub

    ''' <summary>
    ''' Extends the base functionality to load the single hung operation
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
                If FoundStandardValue.Length > 0 Then Operation = CType(Integer.Parse(FoundStandardValue), SingleHungOperations)
            Case Else
                strError &= MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)

        End Select

        'return the error
        Return strError

    End Function

#End Region

#End Region

End Class
