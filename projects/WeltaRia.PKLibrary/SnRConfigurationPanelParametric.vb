' Models a stile-and-rail configuration panel that either holds one assigned glass, wood or
' special panel or splits its area into a row or column of sub-panels separated by intermediate
' rails or stiles. Setting PanelCount grows or shrinks the Panels and IntermediateItems arrays
' together, then switches the assigned panel type to Complex, which removes the assigned panel.
' Recalculate works in a fixed order: first it resizes the assigned panel, then it spaces each
' non-fixed divider between fixed neighbours or the panel edges and trims it to this panel, and
' last it fills each sub-panel from the boundaries of its neighbouring dividers. Copying, XML
' serialization, drawing and child enumeration all walk the same three child collections, and
' sub-panels are themselves configuration panels, so the structure can nest.
Imports System.Xml

Public Class SnRConfigurationPanelParametric
    Inherits AStileAndRailPanelParametric

#Region "Enums"
    ''' <summary>
    ''' ByRow stacks sub-panels separated by horizontal intermediate rails, and ByColumn places them
    ''' side by side separated by vertical intermediate stiles; throughout the class the items in
    ''' IntermediateItems are cast to the rail or stile type according to this value.
    ''' </summary>
    Public Enum SnRConfigurationTypes
        ByRow = 0
        ByColumn = 1
    End Enum

    ''' <summary>
    ''' Wood, Glass and Special each cause RegenerateAssignedPanel to build a matching assigned
    ''' panel; Complex builds none and is forced whenever PanelCount is 1 or more. The numeric
    ''' values are what serialization writes and parses.
    ''' </summary>
    Public Enum SnRPanelTypes
        Wood = 0
        Glass = 1
        Special = 2
        Complex = 3
    End Enum

#End Region

#Region "Constructors"

    Public Sub New()
        MyBase.New()

        Me.DrawingSettings.LayerName = "Configuration Panel"

        ' Empty arrays rather than Nothing, because RegenerateConfigurationItems reads Length on
        ' both and the drawing, recalculation and breakout loops iterate them.
        Me.oPanels = New SnRConfigurationPanelParametric() {}
        Me.oIntermediateItems = New AStileAndRailPanelParametric() {}

        ' PanelCount is still 0 and the type is the default Glass here, so a new instance starts
        ' with a glass assigned panel.
        Me.RegenerateAssignedPanel()
    End Sub

    ''' <summary>
    ''' Disposes every owned child (sub-panels, dividers and assigned panel) and drops the arrays;
    ''' the parent slab reference is only cleared, not disposed, since copies share it.
    ''' </summary>
    Public Overrides Sub Dispose()
        MyBase.Dispose()

        Me.iPanelCount = 0

        If Not IsNothing(Me.oPanels) Then
            For Each oPanel As SnRConfigurationPanelParametric In Me.oPanels
                oPanel.Dispose()
            Next

            Me.oPanels = Nothing
        End If

        If Not IsNothing(Me.oIntermediateItems) Then
            For Each oIntermediateItem As AStileAndRailPanelParametric In Me.oIntermediateItems
                oIntermediateItem.Dispose()
            Next

            Me.oIntermediateItems = Nothing
        End If

        If Not IsNothing(Me.oAssignedPanelParametric) Then
            Me.oAssignedPanelParametric.Dispose()
            Me.oAssignedPanelParametric = Nothing
        End If

        Me.oParentSlab = Nothing

    End Sub

    ''' <summary>
    ''' Identifies this parametric as a configuration panel to code that branches on the
    ''' stile-and-rail panel kind.
    ''' </summary>
    Public Overrides ReadOnly Property StileAndRailPanelType As StileAndRailPanelTypes
        Get
            Return StileAndRailPanelTypes.ConfigurationPanel
        End Get
    End Property

#End Region

#Region "Properties"

    ''' <summary>
    ''' Fixes whether dividers are rails or stiles; the setter does not regenerate existing
    ''' dividers.
    ''' </summary>
    Private oSnRConfigurationType As SnRConfigurationTypes = SnRConfigurationTypes.ByRow
    Public Property SnRConfigurationType() As SnRConfigurationTypes
        Get
            Return Me.oSnRConfigurationType
        End Get
        Set(value As SnRConfigurationTypes)
            Me.oSnRConfigurationType = value
            OnPropertyChanged("SnRConfigurationType")
        End Set
    End Property

    ''' <summary>
    ''' Number of sub-panels; the Panels and IntermediateItems setters overwrite it from array
    ''' lengths, and CopyFromExisting and loading set it directly without regenerating.
    ''' </summary>
    Private iPanelCount As Integer = 0
    ''' <summary>
    ''' This is the number of intermediate rails and subsequence sub panels in the category
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PanelCount() As Integer
        Get
            Return Me.iPanelCount
        End Get
        Set(value As Integer)
            ' Regeneration runs before the change notification, so listeners see the resized
            ' arrays and the new assigned panel state.
            Me.iPanelCount = value
            Me.RegenerateConfigurationItems()
            OnPropertyChanged("PanelCount")
        End Set
    End Property

    ''' <summary>
    ''' Derived from PanelCount as one fewer divider than panels; setting 2 sets PanelCount to 3 and
    ''' regenerates, and with no panels the getter returns -1.
    ''' </summary>
    Public Property IntermediateItemCount() As Integer
        Get
            Return PanelCount - 1
        End Get
        Set(value As Integer)
            PanelCount = value + 1
        End Set
    End Property

    ''' <summary>
    ''' Sub-panel i lies between divider i-1 and divider i; the first and last sub-panels are
    ''' bounded on their outer side by this panel's own outline.
    ''' </summary>
    Private oPanels() As SnRConfigurationPanelParametric
    Public Property Panels() As SnRConfigurationPanelParametric()
        Get
            Return Me.oPanels
        End Get
        Set(ByVal value As SnRConfigurationPanelParametric())
            ' Takes the array as given and resets the count from it without regenerating anything.
            Me.oPanels = value
            Me.iPanelCount = value.Length
            OnPropertyChanged("Panels")
        End Set
    End Property

    Private oIntermediateItems() As AStileAndRailPanelParametric
    Public Property IntermediateItems() As AStileAndRailPanelParametric()
        Get
            Return Me.oIntermediateItems
        End Get
        Set(ByVal value As AStileAndRailPanelParametric())
            Me.oIntermediateItems = value
            ' The count is inferred as one more than the divider count, so 2 dividers give 3;
            ' Panels is assigned after this in RegenerateConfigurationItems and has the final say.
            Me.iPanelCount = value.Length + 1
            OnPropertyChanged("IntermediateItems")
        End Set
    End Property

    ''' <summary>
    ''' The single panel filling the whole opening when the area is not subdivided; Nothing while
    ''' the type is Complex.
    ''' </summary>
    Private oAssignedPanelParametric As AStileAndRailPanelParametric = Nothing
    Public Property AssignedPanelParametric() As AStileAndRailPanelParametric
        Get
            Return Me.oAssignedPanelParametric
        End Get
        Set(ByVal value As AStileAndRailPanelParametric)
            ' Only swaps the reference; RegenerateAssignedPanel is the path that disposes the
            ' previous instance first.
            Me.oAssignedPanelParametric = value
            OnPropertyChanged("AssignedPanelParametric")
        End Set
    End Property

    ''' <summary>
    ''' Glass is also the default the serializer compares against, so Glass is never written out.
    ''' </summary>
    Private oAssignedPanelType As SnRPanelTypes = SnRPanelTypes.Glass
    Public Property AssignedPanelType() As SnRPanelTypes
        Get
            Return Me.oAssignedPanelType
        End Get
        Set(ByVal value As SnRPanelTypes)
            Me.oAssignedPanelType = value
            ' Rebuilds the assigned panel for the new type, which may itself be overridden to
            ' Complex when sub-panels exist.
            Me.RegenerateAssignedPanel()
            OnPropertyChanged("AssignedPanelType")
        End Set
    End Property

    ''' <summary>
    ''' Read only in the ByColumn branch of Recalculate, where it makes stiles span and space across
    ''' the parent parametric's bounds instead of this panel's.
    ''' </summary>
    Private bRecalculateFromParent As Boolean = False
    Public Property RecalculateFromParent() As Boolean
        Get
            Return Me.bRecalculateFromParent
        End Get
        Set(ByVal value As Boolean)
            Me.bRecalculateFromParent = value
            OnPropertyChanged("RecalculateFromParent")
        End Set
    End Property

    ''' <summary>
    ''' First link tried by GetParentDoorSystem; copies share this reference and Dispose only clears
    ''' it.
    ''' </summary>
    Private oParentSlab As StileAndRail.StileAndRailSlab = Nothing
    Public Property ParentSlab() As StileAndRail.StileAndRailSlab
        Get
            Return Me.oParentSlab
        End Get
        Set(ByVal value As StileAndRail.StileAndRailSlab)
            Me.oParentSlab = value
            OnPropertyChanged("ParentSlab")
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Only ByRow can yield True, when any rail was inherited from a continuous rail; ByColumn
    ''' returns False without touching the items. Each item is cast to the rail type, so in ByRow
    ''' every item must be a rail.
    ''' </summary>
    Readonly Property HasContinuousIntermediateRails As Boolean
        Get
            Select Case SnRConfigurationType
                Case SnRConfigurationTypes.ByRow
                    For Each oIntermediateRail As Global.WeltaRia.PKLibrary.SnRIntermediateRailParametric In Me.IntermediateItems
                        If oIntermediateRail.IsInheritedFromContinuousRail Then Return True
                    Next
            End Select

            Return False

        End Get
    End Property

    ''' <summary>
    ''' Brings both arrays to PanelCount by adding or removing from the end, keeping existing items
    ''' and their positions, and always rebuilds the assigned panel afterwards.
    ''' </summary>
    Private Sub RegenerateConfigurationItems()

        ''If the count has changed then we will have to adjust the array sizes by reisizing it.

        If Me.oPanels.Length <> Me.PanelCount Then

            ''I'm setting this up to basically check if we are increasing or decreasing in sice

            Dim oPanels As New List(Of SnRConfigurationPanelParametric)(Me.Panels)
            ' Works on list copies and writes both arrays back once through their setters at the
            ' end.
            Dim oIntermediateItems As New List(Of AStileAndRailPanelParametric)(Me.IntermediateItems)


            ''In this case we are adding one to the array.
            If Me.oPanels.Length < Me.PanelCount Then
                ' Growing from 0 to 3 runs indices 0, 1 and 2: index 0 adds only a panel, 1 and 2
                ' each add a divider and a panel, leaving 3 panels and 2 dividers. Growing from 3
                ' to 5 runs 3 and 4, adding two of each.
                For iPanelIndex As Integer = Me.oPanels.Length To Me.PanelCount - 1

                    Dim oPanel As New SnRConfigurationPanelParametric
                    oPanel.Shape = ExtendedShapes.Rectangle
                    ' The parent link lets the new sub-panel reach the door system through
                    ' GetParentDoorSystem.
                    oPanel.ParentParametric = Me

                    oPanels.Add(oPanel)

                    ' The first sub-panel has no divider before it, which keeps the divider count
                    ' one below the panel count.
                    If iPanelIndex > 0 Then

                        Select Case Me.SnRConfigurationType

                            Case SnRConfigurationTypes.ByRow
                                Dim oRail As New SnRIntermediateRailParametric
                                oRail.Shape = ExtendedShapes.StandardHorizontalRect
                                ' A new rail starts 5 units thick; its horizontal extent and
                                ' vertical position are set later by Recalculate.
                                oRail.FaceDimension = 5
                                oRail.Height = 5
                                oRail.ParentParametric = Me
                                oRail.ParentConfigurationPanel = Me

                                oIntermediateItems.Add(oRail)

                                ' Each divider is announced before the panel that follows it.
                                MyBase.OnSubParametricAdded(Me, oRail)

                            Case SnRConfigurationTypes.ByColumn
                                Dim oStile As New SnRIntermediateStileParametric
                                oStile.Shape = ExtendedShapes.StandardVerticalRect
                                ' A new stile starts 5 units wide; Recalculate sets its height and
                                ' horizontal position.
                                oStile.FaceDimension = 5
                                oStile.Width = 5
                                oStile.ParentParametric = Me
                                oStile.ParentConfigurationPanel = Me
                                oStile.AutoCalculateShape = False

                                oIntermediateItems.Add(oStile)

                                MyBase.OnSubParametricAdded(Me, oStile)

                        End Select

                    End If

                    ' The panel is announced after any divider created for the same index.
                    MyBase.OnSubParametricAdded(Me, oPanel)

                Next
            ElseIf Me.oPanels.Length > Me.PanelCount Then

                ''In this case we are decreasing the size of the array
                For IndexValue As Integer = Me.PanelCount To Me.oPanels.Length - 1
                    ''We are just going to remove the last members of the array
                    oPanels.RemoveAt(oPanels.Count - 1)
                    ' Shrinking drops the last panel and, while any remain, the last divider
                    ' with it.
                    If oIntermediateItems.Count > 0 Then oIntermediateItems.RemoveAt(oIntermediateItems.Count - 1)

                Next

            End If

            ''In either case we have modifies one or both of the arrays in question so now lets reset their values

            Me.IntermediateItems = oIntermediateItems.ToArray
            ' Both setters overwrite iPanelCount from the array length. Panels is set last so
            ' its count stands, including when no panels remain.
            Me.Panels = oPanels.ToArray

        End If

        ' Runs even when the count is unchanged, so any PanelCount of 1 or more leaves the type
        ' Complex and no assigned panel.
        Me.RegenerateAssignedPanel()

    End Sub

    ''' <summary>
    ''' When at least one sub-panel exists the type is first forced to Complex through the property,
    ''' whose setter re-enters this method once; on re-entry the condition is false, no assigned
    ''' panel is built, and the outer call then repeats the same Complex outcome.
    ''' </summary>
    Private Sub RegenerateAssignedPanel()
        ''Here we will create the proper assigned panel.

        If Me.PanelCount >= 1 And Not Me.AssignedPanelType = SnRPanelTypes.Complex Then Me.AssignedPanelType = SnRPanelTypes.Complex

        ' Disposing the previous panel first means each call replaces the assigned panel rather
        ' than accumulating children.
        If Not IsNothing(Me.oAssignedPanelParametric) Then
            Me.oAssignedPanelParametric.Dispose()
            Me.oAssignedPanelParametric = Nothing
        End If

        Select Case Me.AssignedPanelType
            Case SnRPanelTypes.Glass
                Me.AssignedPanelParametric = New SnRGlassPanelParametric
                ' The initial shape is this panel's outline offset with default settings;
                ' Recalculate later reshapes it with the panel's own prefit offsets.
                Me.AssignedPanelParametric.CopyFromExisting(Me.GenerateOffsetShape(New OffsetSettings))
                Me.AssignedPanelParametric.ParentParametric = Me
                MyBase.OnSubParametricAdded(Me, Me.AssignedPanelParametric)


            Case SnRPanelTypes.Wood
                Me.AssignedPanelParametric = New SnRWoodPanelParametric
                Me.AssignedPanelParametric.CopyFromExisting(Me.GenerateOffsetShape(New OffsetSettings))
                Me.AssignedPanelParametric.ParentParametric = Me
                MyBase.OnSubParametricAdded(Me, Me.AssignedPanelParametric)

            Case SnRPanelTypes.Special
                Me.AssignedPanelParametric = New SnRSpecialPanelParametric
                Me.AssignedPanelParametric.CopyFromExisting(Me.GenerateOffsetShape(New OffsetSettings))
                Me.AssignedPanelParametric.ParentParametric = Me
                MyBase.OnSubParametricAdded(Me, Me.AssignedPanelParametric)


            ' Complex leaves no assigned panel because the sub-panels fill the area instead.
            Case Else
                Me.AssignedPanelParametric = Nothing

        End Select

    End Sub

    ''' <summary>
    ''' Climbs the hierarchy: a parent slab answers directly, otherwise the parent parametric is
    ''' asked recursively, and with neither the result is Nothing. CType requires that parent to be
    ''' a configuration panel, or an invalid cast is raised.
    ''' </summary>
    Public Function GetParentDoorSystem() As StileAndRail.StileAndRailDoorSystem

        If Not IsNothing(Me.ParentSlab) Then
            Return Me.ParentSlab.GetParentDoorSystem
        ElseIf Not IsNothing(Me.ParentParametric) Then
            Return CType(Me.ParentParametric, SnRConfigurationPanelParametric).GetParentDoorSystem

        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Fixed type tag used to tell this parametric apart from other advanced drawing parametrics.
    ''' </summary>
    Public Overrides ReadOnly Property Type As AdvancedDrawingParametricTypes
        Get
            Return AdvancedDrawingParametricTypes.SnRConfigurationPanel
        End Get
    End Property

    ''' <summary>
    ''' Fixed sub-unit tag for stile-and-rail configuration panels.
    ''' </summary>
    Public Overrides ReadOnly Property SubUnitType As SubUnitTypes
        Get
            Return SubUnitTypes.StileAndRailConfigurationPanel
        End Get
    End Property

    ''' <summary>
    ''' Base recalculation runs first so this panel's own outline is current; the assigned panel,
    ''' dividers and sub-panels are then derived from it in that order, and the Recalculated event
    ''' is raised last.
    ''' </summary>
    Public Overrides Sub Recalculate(RecalculationSource As AAdvacnedDrawingParametric, LastRecalculationSource As AAdvacnedDrawingParametric, RecalculationDirection As RecalculationDirections)
        MyBase.Recalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        ' Skipped when the call came from the assigned panel itself, so a change that panel
        ' started is not pushed back into it.
        If Not LastRecalculationSource Is Me.oAssignedPanelParametric AndAlso Not IsNothing(Me.oAssignedPanelParametric) Then
            ''OK Here look the shape of the assigned panel. Really this is up to the user and we'll incorparate that later, but for now id just like the size to match.
            ''So what we do here is first create the new shape.
            Me.AssignedPanelParametric.SimpleCopyFromExisting(Me.GenerateOffsetShape(Me.AssignedPanelParametric.CalculationSpecifications.PanelPrefitOffsets))

            ' Passes Me as the last source so the child knows the update came from this parent.
            Me.AssignedPanelParametric.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
        End If

        ''BUT this presents a problem because my dDraw bound objects besides the "Recalculation Souce" item
        ''Don't actually change unless the draw bound property changes need to be couched in the call below. So setting the property of this object here
        ''won't change the draw bound property of the drawing. We need to deal witht hat somewhere else. 

        ''Here we need to make the intermediate items go on for ever and embed them so we can interselect everything later.
        ''I'm changing how the rails work a bit above to account for the fact that we are adding them like ants.

        For iIntermediateItemIndex As Integer = 0 To Me.IntermediateItems.Length - 1

            ' Set for ByRow rails inherited from a continuous rail; such rails get no positioning,
            ' recalculation or trimming in this pass. AndAlso keeps the rail cast from running in
            ' ByColumn mode, where items are stiles.
            Dim bGrabSize As Boolean = False
            ''This just check the type of react structure and will either separate the intermediate shapes from the 
            ''The assigned shapes or recalculate the shape in question.
            If Me.SnRConfigurationType = SnRConfigurationTypes.ByRow AndAlso CType(Me.IntermediateItems(iIntermediateItemIndex), SnRIntermediateRailParametric).IsInheritedFromContinuousRail Then

                bGrabSize = True

            End If

            If Not bGrabSize Then

                Select Case Me.SnRConfigurationType

                    Case SnRConfigurationTypes.ByRow
                        ' A rail first spans this panel's full width and is cut to the real
                        ' outline by the intersection below.
                        Me.IntermediateItems(iIntermediateItemIndex).StartX = Me.StartX
                        Me.IntermediateItems(iIntermediateItemIndex).Width = Me.Width


                        ''The verticle size needs to be fixed along with the lage number of props. Due to the fact that
                        If Not Me.IntermediateItems(iIntermediateItemIndex).FixedPosition Then
                            ' Example with StartY 0, Height 100 and three unfixed 5-unit rails:
                            ' bounds 0 and 100, delta 3, unit (102.5 - (-2.5)) / 4 = 26.25, giving
                            ' StartY 21.25, 47.5 and 73.75 for indices 0 to 2, so rail centres
                            ' fall at 23.75, 50 and 76.25, evenly spaced.
                            Dim dMinY As Double = Me.StartY
                            Dim dMaxY As Double = Me.StartY + Me.Height
                            Dim iFirstFixIndex As Integer = -1
                            Dim iFirstCappedIndex As Integer = Me.IntermediateItems.Length
                            Dim iFixedDelta As Integer = 0
                            Dim dUnitSize As Double = 0
                            ' Every divider's spacing uses half of the first divider's face
                            ' dimension.
                            Dim dHalfHorizRailSize As Double = Me.IntermediateItems(0).FaceDimension / 2

                            ''First we need to find if there is a fixed previous intermediate item.
                            ''If not then we start at the bottom of the configration panel and add the width above.
                            For iCountDownIndex As Integer = iIntermediateItemIndex To 0 Step -1
                                ' The search starts at the current index, which is known not to be
                                ' fixed, so it finds the nearest fixed rail below; that rail's top
                                ' edge becomes the lower bound and its index the base for counting
                                ' steps.
                                If Me.IntermediateItems(iCountDownIndex).FixedPosition Then
                                    iFirstFixIndex = iCountDownIndex
                                    dMinY = Me.IntermediateItems(iCountDownIndex).StartY + Me.IntermediateItems(iCountDownIndex).Height
                                    Exit For
                                End If
                            Next

                            ''If a top cap is not found we are going to add to the top of the configuration panel.
                            For iCountUpIndex As Integer = iIntermediateItemIndex To Me.IntermediateItems.Length - 1
                                ' The nearest fixed rail above supplies the upper bound from its
                                ' start; if none exists the bound stays the panel top and the
                                ' index stays one past the last item.
                                If Me.IntermediateItems(iCountUpIndex).FixedPosition Then
                                    iFirstCappedIndex = iCountUpIndex
                                    dMaxY = Me.IntermediateItems(iCountUpIndex).StartY
                                    Exit For
                                End If
                            Next

                            ''Here we set the delta base on the fixed items. It's important here that we take out the half width of the component used.
                            iFixedDelta = iFirstCappedIndex - (iFirstFixIndex + 1)
                            ' Unfixed rails between the two bounds split the span, widened by half
                            ' a rail at each end, into delta + 1 equal steps; delta is never
                            ' negative, so the divisor is at least 1.
                            dUnitSize = ((dMaxY + dHalfHorizRailSize) - (dMinY - dHalfHorizRailSize)) / (iFixedDelta + 1)

                            ''Here we set the tpoe based on the difference between the 
                            Me.IntermediateItems(iIntermediateItemIndex).StartY = dMinY - dHalfHorizRailSize + (dUnitSize * (iIntermediateItemIndex - iFirstFixIndex)) - (Me.IntermediateItems(iIntermediateItemIndex).Height / 2)

                        End If

                    Case SnRConfigurationTypes.ByColumn

                        ' Shape is reset to a vertical rectangle each pass, because the
                        ' intersection below replaces it with a trimmed one.
                        Me.IntermediateItems(iIntermediateItemIndex).Shape = ExtendedShapes.StandardVerticalRect

                        If Me.RecalculateFromParent Then
                            ' The stile overshoots 100 units past the top and bottom so that
                            ' intersecting it with this panel cuts it exactly to the outline.
                            Me.IntermediateItems(iIntermediateItemIndex).StartY = Me.ParentParametric.StartY - 100
                            Me.IntermediateItems(iIntermediateItemIndex).Height = Me.ParentParametric.Height + 200
                        Else
                            Me.IntermediateItems(iIntermediateItemIndex).StartY = Me.StartY - 100
                            Me.IntermediateItems(iIntermediateItemIndex).Height = Me.Height + 200
                        End If

                        If Not Me.IntermediateItems(iIntermediateItemIndex).FixedPosition Then
                            Dim dMinX As Double = Me.StartX
                            Dim dMaxX As Double = Me.StartX + Me.Width
                            Dim iFirstFixIndex As Integer = -1
                            Dim iFirstCappedIndex As Integer = Me.IntermediateItems.Length
                            Dim iFixedDelta As Integer = 0
                            Dim dUnitSize As Double = 0
                            ' Every stile's spacing uses half of the first stile's width.
                            Dim dHalfHorizRailSize As Double = Me.IntermediateItems(0).Width / 2

                            ' Spacing can run across the parent parametric's width instead of this
                            ' panel's.
                            If Me.RecalculateFromParent Then
                                dMinX = Me.ParentParametric.StartX
                                dMaxX = Me.ParentParametric.StartX + Me.ParentParametric.Width

                            End If

                            ''First we need to find if there is a fixed previous intermediate item.
                            ''If not then we start at the bottom of the configration panel and add the width above.
                            For iCountDownIndex As Integer = iIntermediateItemIndex To 0 Step -1
                                If Me.IntermediateItems(iCountDownIndex).FixedPosition Then
                                    iFirstFixIndex = iCountDownIndex
                                    dMinX = Me.IntermediateItems(iCountDownIndex).StartX + Me.IntermediateItems(iCountDownIndex).Width
                                    Exit For
                                End If
                            Next

                            ''If a top cap is not found we are going to add to the top of the configuration panel.
                            For iCountUpIndex As Integer = iIntermediateItemIndex To Me.IntermediateItems.Length - 1
                                If Me.IntermediateItems(iCountUpIndex).FixedPosition Then
                                    iFirstCappedIndex = iCountUpIndex
                                    dMaxX = Me.IntermediateItems(iCountUpIndex).StartX
                                    Exit For
                                End If
                            Next

                            ''Here we set the delta base on the fixed items. It's important here that we take out the half width of the component used.
                            iFixedDelta = iFirstCappedIndex - (iFirstFixIndex + 1)
                            ' Same spacing rule along X; for example StartX 0, width 60 and one
                            ' unfixed 4-unit stile give delta 1, unit (62 - (-2)) / 2 = 32 and
                            ' StartX -2 + 32 - 2 = 28, centring the stile at 30.
                            dUnitSize = ((dMaxX + dHalfHorizRailSize) - (dMinX - dHalfHorizRailSize)) / (iFixedDelta + 1)

                            ''Here we set the tpoe based on the difference between the 
                            Me.IntermediateItems(iIntermediateItemIndex).StartX = dMinX - dHalfHorizRailSize + (dUnitSize * (iIntermediateItemIndex - iFirstFixIndex)) - (Me.IntermediateItems(iIntermediateItemIndex).Width / 2)

                        End If

                End Select

                ' The divider recalculates in its overshooting form first, then is intersected
                ' with this panel.
                Me.IntermediateItems(iIntermediateItemIndex).Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)

                ' When an intersection comes back, the divider takes that trimmed shape,
                ' recomputes its properties from the new components and recalculates again; with
                ' no intersection it keeps the overshooting shape.
                Dim oIntersectionBrep As AAdvacnedDrawingParametric = Me.IntermediateItems(iIntermediateItemIndex).GetIntersectionObject(Me)

                If Not IsNothing(oIntersectionBrep) Then
                    Me.IntermediateItems(iIntermediateItemIndex).SimpleCopyFromExisting(oIntersectionBrep)
                    Me.IntermediateItems(iIntermediateItemIndex).RecalcuatePropertiesFromComponents()
                    Me.IntermediateItems(iIntermediateItemIndex).Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
                End If


            End If

        Next

        ' Sub-panels are filled after every divider is placed, because each fill boundary uses the
        ' neighbouring dividers' components.
        For iPanelIndex As Integer = 0 To Me.Panels.Length - 1


            Select Case Me.SnRConfigurationType

                Case SnRConfigurationTypes.ByRow

                    Dim oFillComponents As New List(Of IComponent)

                    ' The fill boundary is this panel's reversed outline plus the dividers on
                    ' either side of the sub-panel.
                    oFillComponents.AddRange(Me.GetReversedComponents)

                    Dim oTestPT As PointD
                    If iPanelIndex > 0 Then
                        oFillComponents.AddRange(Me.IntermediateItems(iPanelIndex - 1).Components)
                        ' For a sub-panel after the first, the seed point comes from the top-left
                        ' corner of the rail below it.
                        oTestPT = SharedLibrary.DrawingHelpers.GetLeftTopPoint(Me.IntermediateItems(iPanelIndex - 1).GetAllVerticies)
                    Else
                        ' The first sub-panel seeds from the bottom-left corner of this panel.
                        oTestPT = SharedLibrary.DrawingHelpers.GetLeftBottomPoint(Me.GetAllVerticies)
                    End If

                    ' The last sub-panel has no divider after it and is closed by this panel's
                    ' outline.
                    If iPanelIndex < Me.Panels.Length - 1 Then
                        oFillComponents.AddRange(Me.IntermediateItems(iPanelIndex).Components)
                    End If

                    ' The seed is moved 0.001 in X and 1 in Y off the chosen corner before being
                    ' passed to the fill.
                    Dim oSubPanelFill As AAdvacnedDrawingParametric = Me.Panels(iPanelIndex).GetFilledObject(oFillComponents.ToArray, New PointD(oTestPT.X + 0.001, oTestPT.Y + 1))

                    ' If no filled region is found, the sub-panel keeps its previous shape and is
                    ' not recalculated.
                    If Not IsNothing(oSubPanelFill) Then
                        Me.Panels(iPanelIndex).SimpleCopyFromExisting(oSubPanelFill)
                        Me.Panels(iPanelIndex).Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
                    End If


                Case SnRConfigurationTypes.ByColumn
                    Dim oFillComponents As New List(Of IComponent)

                    oFillComponents.AddRange(Me.GetReversedComponents)

                    Dim oTestPT As PointD
                    If iPanelIndex > 0 Then
                        oFillComponents.AddRange(Me.IntermediateItems(iPanelIndex - 1).Components)
                        ' For columns the seed comes from the bottom-right corner of the stile to
                        ' the left.
                        oTestPT = SharedLibrary.DrawingHelpers.GetRightBottomPoint(Me.IntermediateItems(iPanelIndex - 1).GetAllVerticies)
                    Else
                        oTestPT = SharedLibrary.DrawingHelpers.GetLeftBottomPoint(Me.GetAllVerticies)

                    End If

                    ' Same nudge as the row case, applied to the point before the fill.
                    oTestPT.X += 0.001
                    oTestPT.Y += 1
                    If iPanelIndex < Me.Panels.Length - 1 Then
                        oFillComponents.AddRange(Me.IntermediateItems(iPanelIndex).Components)
                    End If

                    Dim oSubPanelFill As AAdvacnedDrawingParametric = Me.Panels(iPanelIndex).GetFilledObject(oFillComponents.ToArray, New PointD(oTestPT.X, oTestPT.Y))

                    If Not IsNothing(oSubPanelFill) Then
                        Me.Panels(iPanelIndex).SimpleCopyFromExisting(oSubPanelFill)
                        Me.Panels(iPanelIndex).Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
                    End If
            End Select

        Next

        ''Here were are going to raise the recalcuate event
        Me.OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)

    End Sub

    ''' <summary>
    ''' Returns only the children's layers, in the order assigned panel, sub-panels, dividers, and
    ''' only when children drawing is enabled; this panel adds no layers of its own here. The ByRef
    ''' layer list is passed through to every child.
    ''' </summary>
    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As ArrayList = Nothing) As ArrayList

        Dim oALReturnLayers As New ArrayList

        If Me.DrawChildrenParametrics Then


            ' Children that are not valid for drawing are skipped, so a half-built child
            ' contributes nothing.
            If Not IsNothing(Me.AssignedPanelParametric) AndAlso Me.AssignedPanelParametric.ValidForDrawing Then
                oALReturnLayers.AddRange(Me.AssignedPanelParametric.DrawMeLayers(oALLayers))
            End If

            For Each oInterItem As AStileAndRailPanelParametric In Me.Panels
                If oInterItem.ValidForDrawing Then
                    oALReturnLayers.AddRange(oInterItem.DrawMeLayers(oALLayers))
                End If
            Next

            For Each oInterItem As AStileAndRailPanelParametric In Me.IntermediateItems
                If oInterItem.ValidForDrawing Then
                    oALReturnLayers.AddRange(oInterItem.DrawMeLayers(oALLayers))
                End If
            Next

        End If

        Return oALReturnLayers

    End Function

    ''' <summary>
    ''' Lays out an exploded view: a copy of this panel at the given location, then each child in a
    ''' column to the right, stacked downward. XLocation is restored before returning, but YLocation
    ''' stays lowered for the caller's next item.
    ''' </summary>
    Public Overrides Function DrawComponentBreakout(ByRef XLocation As Double, ByRef YLocation As Double, DrawReporting As Boolean, ReportingSettings As StandardDimensionReportingLocations) As ArrayList

        Dim oRetLayers As New ArrayList

        ' Working on a copy keeps the translation from moving this panel or its children.
        Dim oBreakOutSlab As New SnRConfigurationPanelParametric
        oBreakOutSlab.CopyFromExisting(Me)

        ' Moves the copy so its start point lands on the requested location.
        oBreakOutSlab.Translate(New PointD(oBreakOutSlab.StartX, oBreakOutSlab.StartY), New PointD(XLocation, YLocation))

        oRetLayers.AddRange(oBreakOutSlab.DrawMeLayers(Nothing))

        ' Children are placed one panel width plus a gap of 5 to the right; for a width of 40, X
        ' moves by 45 and is moved back by 45 at the end.
        XLocation += oBreakOutSlab.Width + 5

        If Not IsNothing(oBreakOutSlab.AssignedPanelParametric) Then
            ' Each child first steps Y down by its own height plus 5, then draws its own breakout
            ' there.
            YLocation -= oBreakOutSlab.AssignedPanelParametric.Height + 5
            oRetLayers.AddRange(oBreakOutSlab.AssignedPanelParametric.DrawComponentBreakout(XLocation, YLocation, DrawReporting, ReportingSettings))
        End If

        Select Case Me.SnRConfigurationType
            Case SnRConfigurationTypes.ByRow
                ' Dividers are cast to rails or stiles by the configuration type, matching how
                ' they were created.
                For Each oHorizontalRail As SnRIntermediateRailParametric In oBreakOutSlab.IntermediateItems
                    YLocation -= oHorizontalRail.Height + 5
                    oRetLayers.AddRange(oHorizontalRail.DrawComponentBreakout(XLocation, YLocation, DrawReporting, ReportingSettings))
                Next

            Case SnRConfigurationTypes.ByColumn

                For Each oVerticalStile As SnRIntermediateStileParametric In oBreakOutSlab.IntermediateItems
                    YLocation -= oVerticalStile.Height + 5
                    oRetLayers.AddRange(oVerticalStile.DrawComponentBreakout(XLocation, YLocation, DrawReporting, ReportingSettings))
                Next

        End Select

        For Each oSnRPanel As AStileAndRailPanelParametric In oBreakOutSlab.Panels
            YLocation -= oSnRPanel.Height + 5
            oRetLayers.AddRange(oSnRPanel.DrawComponentBreakout(XLocation, YLocation, DrawReporting, ReportingSettings))
        Next

        ' Restores X so the caller's column position is unchanged.
        XLocation -= oBreakOutSlab.Width + 5

        If DrawReporting Then
            oRetLayers.AddRange(oBreakOutSlab.DrawDimensionReports(ReportingSettings))
        End If


        Return oRetLayers

    End Function

    ''' <summary>
    ''' Copies fields directly, so no setters, regeneration or change events run. Sub-panels,
    ''' dividers and the assigned panel are cloned into new instances, a Nothing collection stays
    ''' Nothing, and the parent slab is shared by reference.
    ''' </summary>
    Public Overloads Sub CopyFromExisting(ByVal SourceObject As SnRConfigurationPanelParametric)

        MyBase.CopyFromExisting(SourceObject)

        Me.oSnRConfigurationType = SourceObject.oSnRConfigurationType
        Me.iPanelCount = SourceObject.iPanelCount
        Me.oAssignedPanelType = SourceObject.oAssignedPanelType
        Me.bRecalculateFromParent = SourceObject.bRecalculateFromParent

        If Not IsNothing(SourceObject.oPanels) Then

            Dim oTempList As New List(Of SnRConfigurationPanelParametric)

            For Each oItem As SnRConfigurationPanelParametric In SourceObject.oPanels
                oTempList.Add(oItem.Clone)
            Next

            Me.oPanels = oTempList.ToArray

        Else
            Me.oPanels = Nothing

        End If

        If Not IsNothing(SourceObject.oIntermediateItems) Then

            Dim oTempList As New List(Of AStileAndRailPanelParametric)

            For Each oItem As AStileAndRailPanelParametric In SourceObject.oIntermediateItems
                oTempList.Add(oItem.Clone)
            Next

            Me.oIntermediateItems = oTempList.ToArray

        Else
            Me.oIntermediateItems = Nothing

        End If

        If Not IsNothing(SourceObject.oAssignedPanelParametric) Then
            Me.oAssignedPanelParametric = SourceObject.oAssignedPanelParametric.Clone
        Else
            Me.oAssignedPanelParametric = Nothing

        End If

        ''Here the defauls is nothing but if there is a parent we have to reset it, otherwise it doesn't operate correctly.

        Me.oParentSlab = SourceObject.oParentSlab


    End Sub

    ''' <summary>
    ''' Builds a fresh instance and deep-copies this one into it through CopyFromExisting.
    ''' </summary>
    Public Function Clone() As SnRConfigurationPanelParametric
        Dim oRetSlab As New SnRConfigurationPanelParametric
        oRetSlab.CopyFromExisting(Me)

        Return oRetSlab
    End Function

    ''' <summary>
    ''' Writes only values that differ from a freshly constructed instance, except the child
    ''' collections, which are written whenever present.
    ''' </summary>
    Public Overrides Sub AppendCustomSerialization(Writer As XmlWriter, ForStandard As Boolean, ForHashCode As Boolean)

        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        ' A new instance carries the defaults ByRow, a count of 0, Glass and False that each value
        ' is compared against.
        Dim oDefObject As New SnRConfigurationPanelParametric

        If Not Me.oSnRConfigurationType = oDefObject.oSnRConfigurationType Then
            Writer.WriteStartElement("SnRConfigurationType")
            Writer.WriteAttributeString("Value", CInt(Me.oSnRConfigurationType).ToString)
            Writer.WriteEndElement()
        End If

        ' A count of 0 is never written, so loading keeps the default 0.
        If Not Me.iPanelCount = oDefObject.iPanelCount Then
            Writer.WriteStartElement("PanelCount")
            Writer.WriteAttributeString("Value", Me.iPanelCount.ToString)
            Writer.WriteEndElement()
        End If

        ' Each sub-panel's own serialization is embedded raw inside one Panels element, even when
        ' the array is empty.
        If Not IsNothing(Me.oPanels) Then
            Writer.WriteStartElement("Panels")

            For Each oPanel As SnRConfigurationPanelParametric In Me.oPanels
                Writer.WriteRaw(oPanel.GetSerialization(ForStandard, ForHashCode))
            Next

            Writer.WriteEndElement()
        End If

        ' Written after SnRConfigurationType, because the loader picks the rail or stile type from
        ' the configuration type read earlier.
        If Not IsNothing(Me.oIntermediateItems) Then
            Writer.WriteStartElement("IntermediateItems")

            Select Case Me.oSnRConfigurationType

                Case SnRConfigurationTypes.ByRow
                    For Each oProxyRail As SnRIntermediateRailParametric In Me.oIntermediateItems
                        Writer.WriteRaw(oProxyRail.GetSerialization(ForStandard, ForHashCode))
                    Next

                Case SnRConfigurationTypes.ByColumn
                    For Each oProxyStile As SnRIntermediateStileParametric In Me.oIntermediateItems
                        Writer.WriteRaw(oProxyStile.GetSerialization(ForStandard, ForHashCode))
                    Next

            End Select

            Writer.WriteEndElement()
        End If

        ' Written after PanelCount and before the assigned panel itself, matching the order the
        ' loader relies on.
        If Not Me.oAssignedPanelType = oDefObject.oAssignedPanelType Then
            Writer.WriteStartElement("AssignedPanelType")
            Writer.WriteAttributeString("Value", CInt(Me.oAssignedPanelType).ToString)
            Writer.WriteEndElement()
        End If

        ' The assigned panel's serialization is wrapped in its own element; the loader reads it
        ' back from that element's first child.
        If Not IsNothing(Me.oAssignedPanelParametric) Then
            Writer.WriteStartElement("AssignedPanelParametric")
            Writer.WriteRaw(Me.oAssignedPanelParametric.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If

        If Not Me.bRecalculateFromParent = oDefObject.bRecalculateFromParent Then
            Writer.WriteStartElement("RecalculateFromParent")
            Writer.WriteAttributeString("Value", Me.bRecalculateFromParent.ToString)
            Writer.WriteEndElement()
        End If


    End Sub

    ''' <summary>
    ''' Handles one child node per call and hands unknown names to the base class; error text from
    ''' nested loads is concatenated and returned.
    ''' </summary>
    Public Overrides Function LoadCustomSerialization(SourceNode As XmlNode, FoundStandardValue As String, CheckPKUpdate As Boolean) As String
        Dim sErrorString As String = ""

        Select Case SourceNode.Name

            ' An empty value leaves the field unchanged; a non-numeric value makes Integer.Parse
            ' throw.
            Case "SnRConfigurationType" : If FoundStandardValue.Length > 0 Then Me.oSnRConfigurationType = Integer.Parse(FoundStandardValue)
            ' Sets the count directly without regenerating, so the arrays loaded next are taken as
            ' they are.
            Case "PanelCount" : If FoundStandardValue.Length > 0 Then Me.iPanelCount = Integer.Parse(FoundStandardValue)
            Case "Panels"
                Dim oTempList As New List(Of SnRConfigurationPanelParametric)
                For Each oItem As Xml.XmlNode In SourceNode.ChildNodes
                    Dim oPanel As New SnRConfigurationPanelParametric

                    oPanel.ParentParametric = Me
                    sErrorString += oPanel.LoadSerialization(oItem, CheckPKUpdate)

                    oTempList.Add(oPanel)
                Next

                ' An element with no children leaves the current array in place.
                If oTempList.Count > 0 Then Me.oPanels = oTempList.ToArray

            Case "IntermediateItems"
                Dim oTempList As New List(Of AStileAndRailPanelParametric)
                ' The divider type comes from the configuration type already loaded; no type
                ' element means the default ByRow and rails.
                Select Case Me.oSnRConfigurationType

                    Case SnRConfigurationTypes.ByRow
                        For Each oItem As Xml.XmlNode In SourceNode.ChildNodes
                            Dim oProxyRail As New SnRIntermediateRailParametric
                            oProxyRail.ParentConfigurationPanel = Me

                            sErrorString += oProxyRail.LoadSerialization(oItem, CheckPKUpdate)

                            oTempList.Add(oProxyRail)
                        Next

                    Case SnRConfigurationTypes.ByColumn
                        For Each oItem As Xml.XmlNode In SourceNode.ChildNodes
                            Dim oProxyStile As New SnRIntermediateStileParametric

                            oProxyStile.ParentConfigurationPanel = Me
                            sErrorString += oProxyStile.LoadSerialization(oItem, CheckPKUpdate)

                            oTempList.Add(oProxyStile)

                        Next

                End Select

                If oTempList.Count > 0 Then Me.oIntermediateItems = oTempList.ToArray

            ' Regeneration uses the PanelCount already loaded, so a count of 1 or more turns the
            ' type into Complex and leaves no assigned panel.
            Case "AssignedPanelType" : If FoundStandardValue.Length > 0 Then
                    Me.oAssignedPanelType = Integer.Parse(FoundStandardValue)
                    Me.RegenerateAssignedPanel()
                End If
            ' An instance is created only if none exists yet; for Complex none is created and the
            ' stored panel data is ignored.
            Case "AssignedPanelParametric" : If IsNothing(Me.oAssignedPanelParametric) Then
                    Select Case Me.oAssignedPanelType
                        Case SnRPanelTypes.Wood
                            Me.oAssignedPanelParametric = New SnRWoodPanelParametric
                        Case SnRPanelTypes.Glass
                            Me.oAssignedPanelParametric = New SnRGlassPanelParametric
                        Case SnRPanelTypes.Special
                            Me.oAssignedPanelParametric = New SnRSpecialPanelParametric
                    End Select

                End If
                ' The stored panel data sits under the element's first child and is loaded into
                ' the existing or new instance.
                If Not IsNothing(Me.oAssignedPanelParametric) Then Me.oAssignedPanelParametric.LoadSerialization(SourceNode.FirstChild, CheckPKUpdate)

            Case "RecalculateFromParent" : If FoundStandardValue.Length > 0 Then Me.bRecalculateFromParent = Boolean.Parse(FoundStandardValue)

            ' Names not handled here, including the base parametric's own elements, go to the base
            ' class.
            Case Else : sErrorString += MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)

        End Select

        Return sErrorString

    End Function

    ''' <summary>
    ''' Lists the base class children, then each sub-panel, divider and the assigned panel, with
    ''' each followed immediately by its own descendants when searching recursively.
    ''' </summary>
    Overrides Function GetChildADPs(SearchRecursively As Boolean) As AAdvacnedDrawingParametric()

        Dim oReturnList As New List(Of AAdvacnedDrawingParametric)(MyBase.GetChildADPs(SearchRecursively))

        If Not IsNothing(Me.oPanels) Then

            For Each ooPanel As SnRConfigurationPanelParametric In Me.oPanels
                oReturnList.Add(ooPanel)


                If SearchRecursively Then
                    oReturnList.AddRange(ooPanel.GetChildADPs(SearchRecursively))
                End If
            Next
        End If

        If Not IsNothing(Me.oIntermediateItems) Then

            For Each ooIntermediateItem As AStileAndRailPanelParametric In Me.oIntermediateItems
                oReturnList.Add(ooIntermediateItem)


                If SearchRecursively Then
                    oReturnList.AddRange(ooIntermediateItem.GetChildADPs(SearchRecursively))
                End If
            Next
        End If

        If Not IsNothing(Me.oAssignedPanelParametric) Then

            oReturnList.Add(Me.oAssignedPanelParametric)


            If SearchRecursively Then
                oReturnList.AddRange(Me.oAssignedPanelParametric.GetChildADPs(SearchRecursively))
            End If
        End If

        Return oReturnList.ToArray
    End Function

#End Region

End Class
