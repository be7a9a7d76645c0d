' Models a glass unit as a parametric outline that owns a daylight-opening shape (DLO) set at an
' offset inside it, a list of grille bars and, when true divided lite grilles apply, an array of
' child glass lites cut from the outline by those bars. Recalculation runs both ways: a change
' coming from the DLO child rebuilds the glass outline by inverse offset, and the glass then
' re-derives the DLO from itself. Grille data comes from the assigned window through
' SyncFromAssignedOther, which reloads the bars and calls GenerateTDLLites, which in turn relies
' on GetGrilleLites to split the outline. Geometry goes back out to the window's Glass objects
' through UpdateZALDETIAGlass. The custom serialization pair writes and reads all of this state.
Imports ZALDETIA.Controls.RenderControl
Imports ZALDETIA.Controls.RenderControl.Primes

''' <summary>
''' Abstract class that defines the Glass UnitType.  Houses a Daylight Opening Shape
''' </summary>
Public MustInherit Class AGlassParametric
    Inherits AEUEFParametric


    ''' <summary>
    ''' Default DLO is a general shape; the constructor makes it a closed, hollow outline on its own
    ''' layer, and recalculation later overwrites its geometry from the glass outline.
    ''' </summary>
    Private oDLO As AAdvacnedDrawingParametric = New GeneralShapeParametric()
    ''' <summary>
    ''' Starts True, so the first GrilleBars sync from the window rebuilds the bars and lites;
    ''' SyncFromAssignedOther sets it on "GrillesUpdated", and serialization persists it.
    ''' </summary>
    Private bGrilleUpdateNeeded As Boolean = True
    Private oGrilleBars As List(Of AGrilleBarParametric) = New List(Of AGrilleBarParametric)

    Private bTDLGrillesApplied As Boolean = False

    ''' <summary>
    ''' Stays Nothing until GenerateTDLLites or a load fills it; after that it can be an empty
    ''' array, so callers check both cases.
    ''' </summary>
    Private oTDLLites() As AGlassParametric = Nothing

    ''' <summary>
    ''' Set True at the end of each recalculation; IsSyncRequiredForOther returns it for "Glass", so
    ''' the window's glass is pushed only after geometry has been recalculated.
    ''' </summary>
    Private bGlassRequiresSyncing As Boolean = False


    ''' <summary>
    ''' Field initialisers run before this body, so DLO already holds the default shape when its
    ''' drawing settings are set here.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        DLO.CloseShape = True
        DLO.FillStyle = Primes.PrimeFill.HollowFill
        DLO.DrawingSettings.LayerName = "Daylight Opening"
        SubUnitCreationAttributes.SubUnitType = WeltaRia.SubUnitTypes.Glass
        SubUnitCreationAttributes.SubUnitName = "Glass"
    End Sub

    Public Property DLO As AAdvacnedDrawingParametric
        Get
            Return oDLO
        End Get
        Set(value As AAdvacnedDrawingParametric)
            ' The change notification is raised only when a different instance is assigned;
            ' assigning the same object again is silent.
            If oDLO IsNot value Then
                oDLO = value
                OnPropertyChanged("DLO")
            End If
        End Set
    End Property

    Protected Property GrilleUpdateNeeded As Boolean
        Get
            Return bGrilleUpdateNeeded

        End Get

        Set(ByVal value As Boolean)
            If bGrilleUpdateNeeded <> value Then
                bGrilleUpdateNeeded = value
                OnPropertyChanged("GrilleUpdateNeeded")

            End If
        End Set
    End Property

    Public Property GrilleBars As List(Of AGrilleBarParametric)
        Get
            Return oGrilleBars
        End Get
        Protected Set(value As List(Of AGrilleBarParametric))
            ' The setter is protected, so outside code edits the existing list in place, which
            ' raises no change notification.
            If oGrilleBars IsNot value Then
                oGrilleBars = value
                OnPropertyChanged("GrilleBars")
            End If
        End Set
    End Property

    Public Property TDLGrillesApplied() As Boolean
        Get
            Return bTDLGrillesApplied

        End Get

        Set(ByVal value As Boolean)
            If bTDLGrillesApplied <> value Then
                bTDLGrillesApplied = value
                OnPropertyChanged("TDLGrillesApplied")
            End If
        End Set
    End Property

    Public Property TDLLites As AGlassParametric()
        Get
            Return oTDLLites
        End Get
        Protected Set(value As AGlassParametric())
            If oTDLLites IsNot value Then
                oTDLLites = value
                OnPropertyChanged("TDLLites")
            End If
        End Set
    End Property

    Public Property GlassRequiresSyncing As Boolean
        Get
            Return bGlassRequiresSyncing
        End Get
        Set(value As Boolean)
            If bGlassRequiresSyncing <> value Then
                bGlassRequiresSyncing = value
                OnPropertyChanged("GlassRequiresSyncing")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Splits the glass outline into the separate lites formed by the grille bars, applying the
    ''' bars one at a time to every piece produced so far; with no bars it returns a single clone of
    ''' this glass.
    ''' </summary>
    Public Function GetGrilleLites() As AAdvacnedDrawingParametric()
        Dim oALfinal As New List(Of AAdvacnedDrawingParametric)
        Dim oALGBars As New List(Of AGrilleBarParametric)
        Dim oALintersectPoints As New List(Of PointD)

        ' Work starts from a clone so that subdividing never alters this glass's own components.
        oALfinal.Add(Me.Clone)

        ' Bars are ordered with full bisections first, then partial ones, then any bar not yet
        ' added, each group keeping list order, so partial bars meet pieces already split by the
        ' full bars.
        For Each GB In GrilleBars
            If GB.BisectionType = AGrilleBarParametric.GrilleBarBisectionTypes.FullBisection Then
                oALGBars.Add(GB)
            End If
        Next

        For Each GB In GrilleBars
            If Not oALGBars.Contains(GB) Then
                If GB.BisectionType = AGrilleBarParametric.GrilleBarBisectionTypes.PartialBisection Then
                    oALGBars.Add(GB)
                End If
            End If
        Next

        ' Example: bars [partial A, full B, partial C] are applied in the order [B, A, C].
        For Each GB In GrilleBars
            If Not oALGBars.Contains(GB) Then
                oALGBars.Add(GB)
            End If
        Next


        For Each GB In oALGBars
            Dim myADPs As New List(Of AAdvacnedDrawingParametric)
            ' One intersection list is shared by every piece cut by the same bar, and it is
            ' cleared before each new bar.
            oALintersectPoints.Clear()

            For Each oADP As AAdvacnedDrawingParametric In oALfinal
                ' The value 0.1 and the shared list are passed through unchanged to
                ' GetSubdividedADP.
                Dim oADPs() As AAdvacnedDrawingParametric = oADP.GetSubdividedADP(GB, 0.1, oALintersectPoints)
                ' More than one piece means the bar split this shape; each piece has its
                ' components sorted clockwise and takes the parent's place.
                If oADPs.Length > 1 Then
                    For Each SADPs In oADPs
                        SADPs.SortComponentsClockwise()
                        myADPs.Add(SADPs)
                    Next
                Else
                    ' A partial bar that does not split the shape carves into it instead; a
                    ' missing or empty carve result keeps the shape as it was, and other bar types
                    ' also leave it unchanged.
                    If GB.BisectionType = AGrilleBarParametric.GrilleBarBisectionTypes.PartialBisection Then
                        Dim oCarved As AAdvacnedDrawingParametric = oADP.GetCarvedObject(GB)
                        If IsNothing(oCarved) = False AndAlso oCarved.Components.Count > 0 Then
                            myADPs.Add(oCarved)
                        Else
                            myADPs.Add(oADP)
                        End If
                    Else
                        myADPs.Add(oADP)
                    End If
                End If
            Next

            ' Pieces from this bar become the input for the next one; if a full vertical bar and
            ' then a full horizontal bar each split every piece they cross, 1 piece becomes 2 and
            ' then 4.
            oALfinal = myADPs
        Next

        Return oALfinal.ToArray

    End Function

    ''' <summary>
    ''' Rebuilds TDLLites to match the current grille lites, reusing existing lite objects by index
    ''' and creating or removing only the difference; it always returns True.
    ''' </summary>
    Public Function GenerateTDLLites() As Boolean
        Dim myLites() As AAdvacnedDrawingParametric = {}
        Dim oALfinal As New List(Of AGlassParametric)

        ' When TDL grilles are off, the lite array stays empty, the loop does nothing, and every
        ' existing lite is removed below, leaving TDLLites as an empty array.
        If TDLGrillesApplied = True Then
            myLites = GetGrilleLites()
        End If

        ' GetUpperBound(0) of an empty array is -1, so no iteration runs.
        For lp As Integer = 0 To myLites.GetUpperBound(0)
            Dim mADP As AAdvacnedDrawingParametric = myLites(lp)
            Dim oGL As GenericGlassParametric = Nothing
            If TDLLites IsNot Nothing Then
                If lp <= TDLLites.GetUpperBound(0) Then
                    oGL = TDLLites(lp)
                End If
            End If

            ' An existing lite at the same index takes the new piece's geometry and is
            ' recalculated with this glass as its parent.
            If oGL IsNot Nothing Then
                oGL.SimpleCopyFromExisting(mADP)
                oGL.Recalculate(Me, Me, RecalculationDirections.FromParent)
                oALfinal.Add(oGL)
            Else
                ' A new lite is parented and recalculated before OnSubParametricAdded, and its DLO
                ' offset settings are captured first, so a handler that changes them triggers one
                ' more recalculation.
                oGL = New GenericGlassParametric()
                oGL.SimpleCopyFromExisting(mADP)
                oGL.Recalculate(Me, Me, RecalculationDirections.FromParent)

                oGL.ParentADP = Me

                oALfinal.Add(oGL)

                Dim myOffsetSettings As OffsetSettings = oGL.DLO.AssignedOffsetSettings.Clone()

                OnSubParametricAdded(Me, oGL)

                If myOffsetSettings <> oGL.DLO.AssignedOffsetSettings Then


                    oGL.Recalculate(Me, Me, RecalculationDirections.FromParent)

                End If

            End If
            ' Lites are renamed by position on every run, so "TDL Lite #1" always names the first
            ' piece from GetGrilleLites, and the name is pushed to the assigned other object.
            oGL.SubUnitCreationAttributes.SubUnitName = "TDL Lite #" & (lp + 1).ToString
            oGL.SyncToAssignedOther("SubUnitName", oGL.SubUnitCreationAttributes.SubUnitName)

        Next

        ' Example: 6 old lites and 4 new pieces reuse lites 0 to 3 and raise removal for lites 4
        ' and 5.
        If TDLLites IsNot Nothing AndAlso TDLLites.Length > oALfinal.Count Then
            For lp As Integer = oALfinal.Count To TDLLites.GetUpperBound(0)
                OnSubParametricRemoved(TDLLites(lp))
            Next
        End If

        ' Assigned last so that the removal loop above still reads the previous array.
        TDLLites = oALfinal.ToArray

        Return True

    End Function


    ''' <summary>
    ''' forces the creation and placement of a glass objects into a given measured unit operation
    ''' </summary>
    Public Function GenerateZALDETIAGlass() As Glass

        ' Segments are added as generated; UpdateZALDETIAGlass instead substitutes
        ' GenerateReverseLine for radius components with a negative sweep.
        Dim oZALDETIAGlass As New Glass()

        oZALDETIAGlass.StartX = StartX
        oZALDETIAGlass.StartY = StartY
        oZALDETIAGlass.Width = Width
        oZALDETIAGlass.Height = Height

        oZALDETIAGlass.GlassShape = Shape

        ' Each component of the glass outline, and then of the DLO, becomes one segment in
        ' component order.
        For Each cmp In Components
            oZALDETIAGlass.GlassSegments.Add(cmp.GenerateSegment())
        Next

        oZALDETIAGlass.DOStartX = DLO.StartX
        oZALDETIAGlass.DOStartY = DLO.StartY
        oZALDETIAGlass.DOWidth = DLO.Width
        oZALDETIAGlass.DOHeight = DLO.Height

        For Each cmp In DLO.Components
            oZALDETIAGlass.DOSegments.Add(cmp.GenerateSegment())
        Next

        Return oZALDETIAGlass

    End Function

    ''' <summary>
    ''' Writes this glass's bounds, shape and segments into an existing window Glass, clearing and
    ''' refilling both segment lists rather than appending to them; always returns True.
    ''' </summary>
    Public Function UpdateZALDETIAGlass(SourceGlass As Glass) As Boolean

        Dim bReturnsourceglass As Glass = GenerateZALDETIAGlass()

        SourceGlass.StartX = StartX
        SourceGlass.StartY = StartY
        SourceGlass.Width = Width
        SourceGlass.Height = Height
        SourceGlass.GlassShape = Shape

        SourceGlass.GlassSegments.Clear()

        For Each cmp In Components
            Dim newCmp As IComponent = cmp
            ' AndAlso short-circuits, so the DirectCast to RadiusComponent runs only after
            ' ComponentType confirms a radius.
            If cmp.ComponentType = ComponentTypes.Radius AndAlso DirectCast(cmp, RadiusComponent).SweepAngle < 0 Then
                newCmp = DirectCast(cmp, RadiusComponent).GenerateReverseLine
            End If
            SourceGlass.GlassSegments.Add(newCmp.GenerateSegment())
        Next

        SourceGlass.DOStartX = DLO.StartX
        SourceGlass.DOStartY = DLO.StartY
        SourceGlass.DOWidth = DLO.Width
        SourceGlass.DOHeight = DLO.Height

        SourceGlass.DOSegments.Clear()

        For Each cmp In DLO.Components
            Dim newCmp As IComponent = cmp
            If cmp.ComponentType = ComponentTypes.Radius AndAlso DirectCast(cmp, RadiusComponent).SweepAngle < 0 Then
                newCmp = DirectCast(cmp, RadiusComponent).GenerateReverseLine
            End If
            SourceGlass.DOSegments.Add(newCmp.GenerateSegment())
        Next

        Return True

    End Function

    ''' <summary>
    ''' Registers the three property names this class synchronises with the window; the sync
    ''' overrides below dispatch on exactly these names.
    ''' </summary>
    Protected Overrides Sub ResetPropertyBindings()
        MyBase.ResetPropertyBindings()
        PropertyToOther.Add("Glass", Nothing)
        PropertyToOther.Add("GrillesUpdated", Nothing)
        PropertyToOther.Add("GrilleBars", Nothing)

    End Sub

    ''' <summary>
    ''' For "Glass", every Glass object on the assigned window receives this unit's geometry, so all
    ''' of them end up with the same outline and DLO segments.
    ''' </summary>
    Protected Overrides Sub SyncToAssignedOther(ByVal PropertyName As String, ByVal TargetObject As Object)
        MyBase.SyncToAssignedOther(PropertyName, TargetObject)
        Select Case PropertyName
            Case "Glass"

                For Each oGlass As Glass In AssignedWindow.glass
                    UpdateZALDETIAGlass(oGlass)
                Next

        End Select

    End Sub

    ''' <summary>
    ''' "GrillesUpdated" only marks the grilles as stale, and the rebuild waits for a later
    ''' "GrilleBars" sync; any other name returns right after the base call.
    ''' </summary>
    Protected Overrides Sub SyncFromAssignedOther(ByVal PropertyName As String, ByVal TargetOther As Object)
        MyBase.SyncFromAssignedOther(PropertyName, TargetOther)

        Select Case PropertyName
            Case "GrillesUpdated"
                GrilleUpdateNeeded = True
                Exit Sub

            Case "GrilleBars"

            Case Else
                Exit Sub

        End Select

        ' TDL mode comes from the grille application's display name containing "TDL"; with no
        ' application, the current flag is kept.
        If GrilleUpdateNeeded = True Then
            If AssignedWindow.Grilleapp IsNot Nothing Then
                If AssignedWindow.Grilleapp.DisplayName.Contains("TDL") = True Then
                    TDLGrillesApplied = True


                Else

                    TDLGrillesApplied = False
                End If

            End If

            ' Bars are rebuilt from the window's pattern, skipping any bar that fails to load;
            ' with no pattern, the existing bars stay.
            If AssignedWindow.Grillepattern IsNot Nothing Then

                GrilleBars.Clear()
                For Each oGB As GrilleBar In AssignedWindow.Grillepattern.GrilleBars
                    Dim oGenericGrilleBar As New GenericGrilleBarParametric
                    If oGenericGrilleBar.LoadFromGrilleBar(oGB) = True Then
                        GrilleBars.Add(oGenericGrilleBar)
                    End If
                Next
            End If

            ' Runs even when neither window source was present, so lites are regenerated from
            ' whatever bars and flag remain.
            GenerateTDLLites()

        End If


    End Sub


    Protected Overrides Function IsSyncRequiredForOther(ByVal PropertyName As String, ByVal TargetOther As Object) As Boolean
        If MyBase.IsSyncRequiredForOther(PropertyName, TargetOther) = True Then
            Return True
        End If

        ' For "GrilleBars", only the bar count and the TDL flag are compared, not bar positions;
        ' for example, 2 local bars against a pattern of 2 bars, with a "TDL" application while
        ' the flag is False, returns True.
        Select Case PropertyName
            Case "Glass"
                Return GlassRequiresSyncing

            Case "GrilleBars"
                Dim myGBCount As Integer = 0
                ' A missing pattern counts as zero bars, so a glass with no bars and no pattern
                ' needs no sync.
                If AssignedWindow.Grillepattern IsNot Nothing Then
                    myGBCount = AssignedWindow.Grillepattern.GrilleBars.Count
                End If
                If GrilleBars.Count <> myGBCount Then
                    Return True
                End If

                Dim myTDL As Boolean = False
                If AssignedWindow.Grilleapp IsNot Nothing Then
                    If AssignedWindow.Grilleapp.DisplayName.Contains("TDL") = True Then
                        myTDL = True
                    End If
                End If
                If TDLGrillesApplied <> myTDL Then
                    Return True
                End If

            Case Else

        End Select

        Return False

    End Function

    Public Overrides Function AttemptSyncFromAssignedOnOtherChanged(ByVal PropertyName As String) As Boolean
        If MyBase.AttemptSyncFromAssignedOnOtherChanged(PropertyName) = True Then
            Return True
        End If

        Select Case PropertyName

            ' With no local bars and no pattern bars there is nothing to load, so no sync is
            ' attempted; every other case calls SyncFromAssignedOther and reports success.
            Case "GrilleBars"
                If Me.AssignedWindow IsNot Nothing AndAlso GrilleBars.Count = 0 Then
                    If AssignedWindow.Grillepattern Is Nothing OrElse AssignedWindow.Grillepattern.GrilleBars.Count = 0 Then
                        Return False
                    End If
                End If
                SyncFromAssignedOther(PropertyName, Nothing)
                Return True

            Case Else

        End Select

        Return False

    End Function

    Protected Overrides Sub EUEFManagerRecalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        Dim bDidFromChildRecalc As Boolean = False

        ' A change coming from a child first rebuilds this outline from the DLO using the inverse
        ' of its offset, so the base recalculation works on the outline grown back out.
        If RecalculationDirection = RecalculationDirections.FromChild Then

            SimpleCopyFromExisting(DLO.GenerateOffsetShape(DLO.AssignedOffsetSettings.GenerateInverseOffsetSettings()))
            bDidFromChildRecalc = True

        End If

        MyBase.EUEFManagerRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        ' The DLO is then re-derived from the recalculated outline with its own offset settings
        ' and recalculated as a child, with this glass named as the last source.
        If DLO IsNot Nothing Then
            DLO.SimpleCopyFromExisting(GenerateOffsetShape(DLO.AssignedOffsetSettings))
            DLO.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
        End If
        GlassRequiresSyncing = True

        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        ' Notification follows the DLO update, and the window sync request is sent only when
        ' syncing is enabled.
        If SyncingEnabled = True Then
            OnSyncToWindowRequestedFromRecalculation(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        End If

    End Sub

    ''' <summary>
    ''' Draws the DLO
    ''' </summary>
    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As System.Collections.ArrayList = Nothing) As ArrayList

        Dim oAL As New ArrayList(MyBase.DrawMeLayers(oALLayers))

        ' When TDL lites exist, the DLO is not drawn here, and the lites are not added to these
        ' layers either.
        If TDLLites IsNot Nothing AndAlso TDLLites.Length > 0 Then

        Else

            If DLO IsNot Nothing Then
                oAL.AddRange(DLO.DrawMeLayers(oALLayers))
            End If
        End If

        ' A label layer showing the Shape value is always added at the DLO's start point, with its
        ' text scaled to the view.
        Dim MyLayer As New Primes.LayerContainer("Test Text")

        Dim MyText As New Primes.DrawText(DLO.StartX, DLO.StartY, 1, System.Drawing.Color.Green, "Shape: " & Shape.ToString, "Arial")
        MyText.ScaleSize = True
        MyLayer.AddPrime(MyText)

        oAL.Add(MyLayer)

        Return oAL

    End Function

    Public Overrides ReadOnly Property SubUnitType As SubUnitTypes
        Get
            Return SubUnitTypes.Glass
        End Get
    End Property

    ''' <summary>
    ''' Children come in a fixed order: base children, the DLO, each grille bar, then each TDL lite;
    ''' with SearchRecursively, each item is followed by its own descendants.
    ''' </summary>
    Public Overrides Function GetChildADPs(ByVal SearchRecursively As Boolean) As AAdvacnedDrawingParametric()
        Dim ReturnADPs As New List(Of AAdvacnedDrawingParametric)(MyBase.GetChildADPs(SearchRecursively))


        If DLO IsNot Nothing Then
            ReturnADPs.Add(DLO)
            If SearchRecursively = True Then
                ReturnADPs.AddRange(DLO.GetChildADPs(SearchRecursively))
            End If
        End If

        For Each oGrilleBar As AGrilleBarParametric In GrilleBars
            ReturnADPs.Add(oGrilleBar)
            If SearchRecursively = True Then
                ReturnADPs.AddRange(oGrilleBar.GetChildADPs(SearchRecursively))
            End If
        Next

        If TDLLites IsNot Nothing Then
            For Each oGL As AGlassParametric In TDLLites
                ReturnADPs.Add(oGL)
                If SearchRecursively = True Then
                    ReturnADPs.AddRange(oGL.GetChildADPs(SearchRecursively))
                End If
            Next
        End If

        Return ReturnADPs.ToArray

    End Function



    ''' <summary>
    ''' Copies the base state, then takes the Clone of the source's DLO; a source without a DLO
    ''' leaves this glass's DLO as it was, and grille bars and lites are not copied.
    ''' </summary>
    Public Overloads Sub CopyFromExisting(SourceObject As AGlassParametric)
        MyBase.CopyFromExisting(SourceObject)
        If SourceObject.DLO IsNot Nothing Then DLO = SourceObject.DLO.Clone()

    End Sub

    ''' <summary>
    ''' Base cloning needs a concrete instance, and this abstract class supplies a
    ''' GenericGlassParametric.
    ''' </summary>
    Protected Overrides Function GetClonedInstance() As AAdvacnedDrawingParametric
        Return New GenericGlassParametric()
    End Function

    ''' <summary>
    ''' Returns a GenericGlassParametric whatever the runtime type, filled through the
    ''' AGlassParametric overload of CopyFromExisting.
    ''' </summary>
    Public Overloads Function Clone() As GenericGlassParametric
        Dim oGP As New GenericGlassParametric()
        oGP.CopyFromExisting(Me)
        Return oGP
    End Function

    ''' <summary>
    ''' DLO, grille bars and TDL lites are written as wrapper elements around their raw
    ''' serialization, and each flag as an element with a Value attribute; the bar and lite wrappers
    ''' are left out when empty, and all names match those LoadCustomSerialization dispatches on.
    ''' </summary>
    Public Overrides Sub AppendCustomSerialization(ByVal Writer As System.Xml.XmlWriter, ByVal ForStandard As Boolean, ForHashCode As Boolean)
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        If DLO IsNot Nothing Then
            Writer.WriteStartElement("DLO", Nothing)
            Writer.WriteRaw(DLO.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If

        Writer.WriteStartElement("GrilleUpdateNeeded", Nothing)
        ' Boolean.ToString writes "True" or "False", which Boolean.Parse accepts on load.
        Writer.WriteAttributeString("Value", GrilleUpdateNeeded.ToString)
        Writer.WriteEndElement()

        If GrilleBars.Count > 0 Then
            Writer.WriteStartElement("GrilleBars", Nothing)

            For Each oGB In GrilleBars
                Writer.WriteRaw(oGB.GetSerialization(ForStandard, ForHashCode))
            Next

            Writer.WriteEndElement()
        End If

        Writer.WriteStartElement("TDLGrillesApplied", Nothing)
        Writer.WriteAttributeString("Value", TDLGrillesApplied.ToString)
        Writer.WriteEndElement()

        If TDLLites IsNot Nothing AndAlso TDLLites.Length > 0 Then
            Writer.WriteStartElement("TDLLites", Nothing)

            For Each oGL In TDLLites
                Writer.WriteRaw(oGL.GetSerialization(ForStandard, ForHashCode))
            Next

            Writer.WriteEndElement()
        End If

        Writer.WriteStartElement("GlassRequiresSyncing", Nothing)
        Writer.WriteAttributeString("Value", GlassRequiresSyncing.ToString)
        Writer.WriteEndElement()

    End Sub

    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, CheckPKUpdate As Boolean) As String
        Dim oReturnString As String = ""

        Select Case SourceNode.Name
            ' The DLO element wraps one child node, which is read through FirstChild and
            ' re-parented to this glass.
            Case "DLO"
                DLO = GetADPFromSerialization(SourceNode.FirstChild, CheckPKUpdate)
                DLO.ParentADP = Me
            Case "GrilleUpdateNeeded"
                GrilleUpdateNeeded = Boolean.Parse(FoundStandardValue)
            Case "GrilleBars"
                ' Each child is deserialized and then has LoadSerialization called on it, with its
                ' messages appended to the result; when the element is absent, the existing list
                ' is left untouched.
                GrilleBars.Clear()
                For Each ChildNode As System.Xml.XmlNode In SourceNode.ChildNodes
                    Dim oGB As AGrilleBarParametric = GetADPFromSerialization(ChildNode, CheckPKUpdate)
                    oReturnString &= oGB.LoadSerialization(ChildNode, CheckPKUpdate)
                    GrilleBars.Add(oGB)
                Next
            Case "TDLGrillesApplied"
                TDLGrillesApplied = Boolean.Parse(FoundStandardValue)
            Case "TDLLites"
                ' Lites are gathered into a new array and re-parented, then replace TDLLites in
                ' one assignment.
                Dim oALTDLLites As New List(Of AGlassParametric)
                For Each ChildNode As System.Xml.XmlNode In SourceNode.ChildNodes
                    Dim oGL As AGlassParametric = GetADPFromSerialization(ChildNode, CheckPKUpdate)
                    oGL.ParentADP = Me
                    oALTDLLites.Add(oGL)

                Next
                TDLLites = oALTDLLites.ToArray()
            Case "GlassRequiresSyncing"
                GlassRequiresSyncing = Boolean.Parse(FoundStandardValue)

            ' Unknown element names go to the base class, and its messages are appended to the
            ' result.
            Case Else
                oReturnString &= MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)
        End Select
        Return oReturnString
    End Function

End Class


''' <summary>
''' Represents a generic glass parametrics definition
''' </summary>
Public Class GenericGlassParametric
    Inherits AGlassParametric


    Public Sub New()
        MyBase.New()

    End Sub

    Public Overloads Function Clone() As GenericGlassParametric
        Dim oGP As New GenericGlassParametric()
        oGP.CopyFromExisting(Me)
        Return oGP
    End Function

    ''' <summary>
    ''' Recalculation needs both the base conditions and a valid shape; if either fails, it returns
    ''' False.
    ''' </summary>
    Public Overrides Function IsValidToRecalculate() As Boolean
        If MyBase.IsValidToRecalculate = False Then
            Return False
        Else
            If IsShapeValidToRecalculate() = True Then
                Return True
            Else
                Return False
            End If
        End If
    End Function


End Class
