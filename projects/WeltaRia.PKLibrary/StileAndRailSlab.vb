''' <summary>
''' Models a stile-and-rail door slab that owns its head rail, sill rail, two stiles and the opening
''' panel between them, and rebuilds them from the slab outline. Recalculate first refreshes the
''' outline components from Shape. It then takes one of two paths. StandardRecalculate clips
''' oversized straight rectangles to the outline. AutoRecalculate builds an offset band along each
''' line or arc of the outline, sorts the bands into stiles and rails, and picks the first band per
''' side as that side's fixed member. The opening panel is fitted last because it depends on the
''' finished members or on the offsets.
''' </summary>
Public Class StileAndRailSlab
    Inherits ContainerParametric

#Region "Internal Variables"


    ''' <summary>
    ''' Fixed perimeter members stay Nothing until the first recalculation creates them or a load
    ''' fills them; this slab owns them, as Dispose disposes them and CopyFromExisting clones them.
    ''' </summary>
    Private oHeadRail As StileAndRailRail = Nothing
    Private oSillRail As StileAndRailRail = Nothing
    Private oLeftStile As StileAndRailStile = Nothing
    Private oRightStile As StileAndRailStile = Nothing
    ''' <summary>
    ''' Panel that fills the area left inside the four members; it is rebuilt after the members on
    ''' every recalculation.
    ''' </summary>
    Private oOpeningConfiguration As SnRConfigurationPanelParametric = Nothing
    ''' <summary>
    ''' Chooses the recalculation path: False runs StandardRecalculate and True runs
    ''' AutoRecalculate.
    ''' </summary>
    Private bAutoGenerateFromShape As Boolean = False
    ''' <summary>
    ''' Bands built by AutoRecalculate, with horizontal and arc rails first and diagonal rails after
    ''' them; Nothing until a generation or a load fills them.
    ''' </summary>
    Private oGeneratedRails() As StileAndRailRail = Nothing
    Private oGeneratedStiles() As StileAndRailStile = Nothing
    ''' <summary>
    ''' Member widths used when auto-generating; a freshly constructed slab holds this value, and
    ''' AppendCustomSerialization writes the offsets only when they differ from it.
    ''' </summary>
    Private oAutoGenerateOffsets As New OffsetSettings(2, 2, 4, 2)
    ''' <summary>
    ''' Back reference to the owning door, used to reach the door system when a child stile or rail
    ''' triggers a recalculation; Dispose only releases it.
    ''' </summary>
    Private oParentDoor As StileAndRailDoor = Nothing
#End Region

#Region "Properties"

#Region "StileAndRail Sub-Components"

    ''' <summary>
    ''' Head Rail Component
    ''' </summary>
    ''' <value>Rail Component</value>
    ''' <returns>Rail Component</returns>
    Public Property HeadRail As StileAndRailRail
        Get
            Return oHeadRail
        End Get
        Set(value As StileAndRailRail)
            ' Only the reference is stored and a notification raised; ParentSlab and the
            ' sub-parametric notification are set by the recalculation and load paths, not by this
            ' setter.
            oHeadRail = value
            Me.OnPropertyChanged("HeadRail")
        End Set
    End Property

    ''' <summary>
    ''' Sill Rail Component
    ''' </summary>
    ''' <value>Rail Component</value>
    ''' <returns>Rail Component</returns>
    Public Property SillRail As StileAndRailRail
        Get
            Return oSillRail
        End Get
        Set(value As StileAndRailRail)
            oSillRail = value
            Me.OnPropertyChanged("SillRail")
        End Set
    End Property

    ''' <summary>
    ''' Left Stile Component
    ''' </summary>
    ''' <value>Stile Component</value>
    ''' <returns>Stile Component</returns>
    Public Property LeftStile As StileAndRailStile
        Get
            Return oLeftStile
        End Get
        Set(value As StileAndRailStile)
            oLeftStile = value
            Me.OnPropertyChanged("LeftStile")
        End Set
    End Property

    ''' <summary>
    ''' Right Stile Component
    ''' </summary>
    ''' <value>Stile Component</value>
    ''' <returns>Stile Component</returns>
    Public Property RightStile As StileAndRailStile
        Get
            Return oRightStile
        End Get
        Set(value As StileAndRailStile)
            oRightStile = value
            Me.OnPropertyChanged("RightStile")
        End Set
    End Property

    ''' <summary>
    ''' Opening Configuration Component
    ''' </summary>
    ''' <value>Configuration Panel Component</value>
    ''' <returns>Configuration Panel Component</returns>
    Public Property OpeningConfiguration As SnRConfigurationPanelParametric
        Get
            Return oOpeningConfiguration
        End Get
        Set(value As SnRConfigurationPanelParametric)
            oOpeningConfiguration = value
            Me.OnPropertyChanged("OpeningConfiguration")
        End Set
    End Property

#End Region

#Region "Auto-Generate Stuff"


    ''' <summary>
    ''' Automatically generate the StileAndRailSlab from the shape settings inherited from the GeneralShapeParenet
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <returns>Boolean</returns>
    Public Property AutoGenerateFromShape As Boolean
        Get
            Return bAutoGenerateFromShape
        End Get
        Set(value As Boolean)
            ' Recalculate reads the flag on each call, so a change takes effect on the next
            ' recalculation.
            bAutoGenerateFromShape = value
            Me.OnPropertyChanged("AutoGenerateFromShape")
        End Set
    End Property


    ''' <summary>
    ''' All the possible Generated Rails. Will maintain sub-divisions of the One-Piece Rail depending on shape
    ''' </summary>
    ''' <value>Rail Array</value>
    ''' <returns>Rail Array</returns>
    Public Property GeneratedRails As StileAndRailRail()
        Get
            Return oGeneratedRails
        End Get
        Set(value As StileAndRailRail())
            ' Replacing the array leaves the previous members undisposed; only Dispose disposes
            ' the array held at that time.
            oGeneratedRails = value
            Me.OnPropertyChanged("GeneratedRails")
        End Set
    End Property

    ''' <summary>
    ''' All the possible Generated Stiles. Will maintain sub-divisions of the One-Piece Stile depending on shape
    ''' </summary>
    ''' <value>Stile Array</value>
    ''' <returns>Stile Array</returns>
    Public Property GeneratedStiles As StileAndRailStile()
        Get
            Return oGeneratedStiles
        End Get
        Set(value As StileAndRailStile())
            oGeneratedStiles = value
            Me.OnPropertyChanged("GeneratedStiles")
        End Set
    End Property

    ''' <summary>
    ''' Define the Offset Settings for Auto-Generating Members
    ''' </summary>
    ''' <value>Offset Settings</value>
    ''' <returns>Offset Settings</returns>
    Public Property AutoGenerateOffsets As OffsetSettings
        Get
            Return oAutoGenerateOffsets
        End Get
        Set(value As OffsetSettings)
            oAutoGenerateOffsets = value
            Me.OnPropertyChanged("AutoGenerateOffsets")
        End Set
    End Property

#End Region

#Region "Parent Door"

    Public Property ParentDoor As StileAndRailDoor
        Get
            Return oParentDoor
        End Get
        Set(value As StileAndRailDoor)
            ' Set from outside this class; a slab with no door skips the door-system recalculation
            ' and returns Nothing from GetParentDoorSystem.
            oParentDoor = value
            Me.OnPropertyChanged("ParentDoor")
        End Set
    End Property

#End Region

#End Region

#Region "Constructor"
    Public Sub New()
        ' Every new slab gets this layer and order 100 for drawing and selection, including the
        ' default slab built in AppendCustomSerialization and the copies made by Clone and
        ' DrawComponentBreakout.
        DrawingSettings.LayerName = "Slab"
        DrawingSettings.LayerDrawOrder = 100
        DrawingSettings.SelectionOrder = 100
    End Sub

#End Region

#Region "Methods"

#Region "Dispose"
    Public Overrides Sub Dispose()
        ' The base is disposed first; then each owned member and every entry of both generated
        ' arrays is disposed and its field cleared, so a second Dispose finds Nothing and skips
        ' them.
        MyBase.Dispose()
        If Not IsNothing(oHeadRail) Then
            oHeadRail.Dispose()
            oHeadRail = Nothing
        End If
        If Not IsNothing(oSillRail) Then
            oSillRail.Dispose()
            oSillRail = Nothing
        End If
        If Not IsNothing(oLeftStile) Then
            oLeftStile.Dispose()
            oLeftStile = Nothing
        End If
        If Not IsNothing(oRightStile) Then
            oRightStile.Dispose()
            oRightStile = Nothing
        End If
        If Not IsNothing(oOpeningConfiguration) Then
            oOpeningConfiguration.Dispose()
            oOpeningConfiguration = Nothing
        End If

        If Not IsNothing(oGeneratedRails) Then
            For Each oGR As StileAndRailRail In oGeneratedRails
                oGR.Dispose()
            Next
            oGeneratedRails = Nothing
        End If

        If Not IsNothing(oGeneratedStiles) Then
            For Each oGS As StileAndRailStile In oGeneratedStiles
                oGS.Dispose()
            Next
            oGeneratedStiles = Nothing
        End If

        ' The door is a back reference, not owned here, so it is released without being disposed.
        oParentDoor = Nothing
    End Sub
#End Region

#Region "Recalculate"

    ''' <summary>
    ''' The steps must run in this order: left stile, right stile, head rail, sill rail, opening.
    ''' The rails read both stiles' face dimensions, and the opening reads all four members'
    ''' components. Each member is first drawn as a rectangle that overhangs the slab, then replaced
    ''' by its intersection with the slab outline, so a shaped slab clips its members to its edges.
    ''' Every member is created when it is Nothing, so the opening step can rely on all four.
    ''' </summary>
    Private Sub StandardRecalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        Dim oTempParam As AAdvacnedDrawingParametric = Nothing
        Dim oTempResult As AAdvacnedDrawingParametric = Nothing

        'Left Stile
        If Information.IsNothing(LeftStile) Then
            ' A new stile starts with its own default FaceDimension, which sets the width of the
            ' trial rectangle.
            LeftStile = New StileAndRailStile
            oTempParam = New GeneralShapeParametric
            oTempParam.Shape = ExtendedShapes.StandardVerticalRect
            oTempParam.StartX = StartX
            ' The rectangle starts 100 below the slab and is 200 taller, so it overhangs both ends
            ' by 100; for a rectangular slab with StartY 0 and Height 2000 it spans -100 to 2100,
            ' and the intersection trims it back to 0 to 2000.
            oTempParam.StartY = StartY - 100
            oTempParam.FaceDimension = LeftStile.FaceDimension
            oTempParam.Height = Me.Height + 200
            oTempParam.Recalculate()
            oTempResult = oTempParam.GetIntersectionObject(Me)
            ' When the intersection returns nothing, the stile keeps its previous geometry, which
            ' for a new stile is its default.
            If Not IsNothing(oTempResult) Then
                LeftStile.CopyFromExisting(oTempResult)
                LeftStile.RecalcuatePropertiesFromComponents()
            End If
            ' The parent link and the added notification happen only when the member is created
            ' here, not on later recalculations.
            LeftStile.ParentSlab = Me
            Me.OnSubParametricAdded(Me, LeftStile)
        Else
            oTempParam = New GeneralShapeParametric
            ' Copying the existing stile first carries its other settings into the trial shape
            ' before the position and size fields are overwritten.
            oTempParam.CopyFromExisting(LeftStile)
            oTempParam.Shape = ExtendedShapes.StandardVerticalRect
            oTempParam.StartX = StartX
            oTempParam.StartY = StartY - 100
            oTempParam.FaceDimension = LeftStile.FaceDimension
            oTempParam.Height = Me.Height + 200
            oTempParam.Recalculate()
            oTempResult = oTempParam.GetIntersectionObject(Me)
            If Not IsNothing(oTempResult) Then
                LeftStile.CopyFromExisting(oTempResult)
                LeftStile.RecalcuatePropertiesFromComponents()
            End If
        End If
        oTempParam = Nothing
        oTempResult = Nothing
        'Right Stile
        If Information.IsNothing(RightStile) Then
            RightStile = New StileAndRailStile
            oTempParam = New GeneralShapeParametric
            oTempParam.Shape = ExtendedShapes.StandardVerticalRect
            ' The right stile sits flush with the right edge: StartX 0, Width 900 and a face
            ' dimension of 4 give a StartX of 896.
            oTempParam.StartX = StartX + Width - RightStile.FaceDimension
            oTempParam.StartY = StartY - 100
            oTempParam.FaceDimension = RightStile.FaceDimension
            oTempParam.Height = Me.Height + 200
            oTempParam.Recalculate()
            oTempResult = oTempParam.GetIntersectionObject(Me)
            If Not IsNothing(oTempResult) Then
                RightStile.CopyFromExisting(oTempResult)
                RightStile.RecalcuatePropertiesFromComponents()
            End If
            RightStile.ParentSlab = Me
            Me.OnSubParametricAdded(Me, RightStile)
        Else
            oTempParam = New GeneralShapeParametric
            oTempParam.CopyFromExisting(RightStile)
            oTempParam.Shape = ExtendedShapes.StandardVerticalRect
            oTempParam.StartX = StartX + Width - RightStile.FaceDimension
            oTempParam.StartY = StartY - 100
            oTempParam.FaceDimension = RightStile.FaceDimension
            oTempParam.Height = Me.Height + 200
            oTempParam.Recalculate()
            oTempResult = oTempParam.GetIntersectionObject(Me)
            If Not IsNothing(oTempResult) Then
                RightStile.CopyFromExisting(oTempResult)
                RightStile.RecalcuatePropertiesFromComponents()
            End If
        End If

        oTempParam = Nothing
        oTempResult = Nothing
        'Head Rail
        If Information.IsNothing(HeadRail) Then
            HeadRail = New StileAndRailRail
            oTempParam = New StileAndRailRail
            oTempParam.Shape = ExtendedShapes.StandardHorizontalRect
            ' The head rail runs between the two stiles: with StartX 0, Width 900 and both faces
            ' 4, it starts at 4 and its width is 900 - 4 - 4 = 892.
            oTempParam.StartX = StartX + LeftStile.FaceDimension
            ' The rail's top edge meets the slab's top edge; its StartY is the slab top minus the
            ' rail's own height.
            oTempParam.StartY = StartY + Height - HeadRail.Height
            oTempParam.Width = StartX + Width - RightStile.FaceDimension - oTempParam.StartX
            ' The trial rectangle's face dimension is the rail's plus 100, so it is larger than
            ' the rail before the intersection trims it.
            oTempParam.FaceDimension = HeadRail.FaceDimension + 100
            oTempParam.Recalculate()
            oTempResult = oTempParam.GetIntersectionObject(Me)
            If Not IsNothing(oTempResult) Then
                HeadRail.CopyFromExisting(oTempResult)
                HeadRail.RecalcuatePropertiesFromComponents()
            Else
                HeadRail.StartX = StartX + LeftStile.FaceDimension
                HeadRail.StartY = StartY + Height - HeadRail.Height
                HeadRail.Width = StartX + Width - RightStile.FaceDimension - oTempParam.StartX
                HeadRail.FaceDimension = HeadRail.FaceDimension
                HeadRail.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
            End If
            HeadRail.ParentSlab = Me
            Me.OnSubParametricAdded(Me, HeadRail)
        Else
            oTempParam = New GeneralShapeParametric
            oTempParam.CopyFromExisting(HeadRail)
            ' Unlike the stile branches, the existing rail's Shape is kept from the copy and not
            ' reset to a horizontal rectangle.
            oTempParam.StartX = StartX + LeftStile.FaceDimension
            oTempParam.StartY = StartY + Height - HeadRail.Height
            oTempParam.Width = StartX + Width - RightStile.FaceDimension - oTempParam.StartX
            oTempParam.FaceDimension = HeadRail.FaceDimension + 100
            oTempParam.Recalculate()
            oTempResult = oTempParam.GetIntersectionObject(Me)
            If Not IsNothing(oTempResult) Then
                HeadRail.CopyFromExisting(oTempResult)
                HeadRail.RecalcuatePropertiesFromComponents()
            Else
                HeadRail.StartX = StartX + LeftStile.FaceDimension
                HeadRail.StartY = StartY + Height - HeadRail.Height
                HeadRail.Width = StartX + Width - RightStile.FaceDimension - oTempParam.StartX
                HeadRail.FaceDimension = HeadRail.FaceDimension
                HeadRail.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
            End If
        End If
        oTempParam = Nothing
        oTempResult = Nothing
        'Sill Rail
        If Information.IsNothing(SillRail) Then
            SillRail = New StileAndRailRail
            oTempParam = New GeneralShapeParametric
            oTempParam.Shape = ExtendedShapes.StandardHorizontalRect
            oTempParam.StartX = StartX + LeftStile.FaceDimension
            ' The sill's trial rectangle starts 100 below the slab and is 100 deeper than the
            ' rail, so it overhangs the bottom edge before clipping.
            oTempParam.StartY = StartY - 100
            oTempParam.Width = StartX + Width - RightStile.FaceDimension - oTempParam.StartX
            oTempParam.FaceDimension = 100 + SillRail.FaceDimension
            oTempParam.Recalculate()
            oTempResult = oTempParam.GetIntersectionObject(Me)
            If Not IsNothing(oTempResult) Then
                SillRail.CopyFromExisting(oTempResult)
                SillRail.RecalcuatePropertiesFromComponents()
            Else
                ' The fallback puts the sill exactly on the slab bottom, without the 100 overhang
                ' used for the trial shape.
                SillRail.StartX = StartX + LeftStile.FaceDimension
                SillRail.StartY = StartY
                SillRail.Width = StartX + Width - RightStile.FaceDimension - oTempParam.StartX
                SillRail.FaceDimension = SillRail.FaceDimension
                SillRail.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
            End If
            SillRail.ParentSlab = Me
            Me.OnSubParametricAdded(Me, SillRail)
        Else
            oTempParam = New GeneralShapeParametric
            oTempParam.CopyFromExisting(SillRail)
            oTempParam.StartX = StartX + LeftStile.FaceDimension
            oTempParam.StartY = StartY - 100
            oTempParam.Width = StartX + Width - RightStile.FaceDimension - oTempParam.StartX
            oTempParam.FaceDimension = 100 + SillRail.FaceDimension
            oTempParam.Recalculate()
            oTempResult = oTempParam.GetIntersectionObject(Me)
            If Not IsNothing(oTempResult) Then
                SillRail.CopyFromExisting(oTempResult)
                SillRail.RecalcuatePropertiesFromComponents()
            Else
                SillRail.StartX = StartX + LeftStile.FaceDimension
                SillRail.StartY = StartY
                SillRail.Width = StartX + Width - RightStile.FaceDimension - oTempParam.StartX
                SillRail.FaceDimension = SillRail.FaceDimension
                SillRail.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
            End If
        End If
        oTempParam = Nothing
        oTempResult = Nothing
        'Opening Configuration
        If Information.IsNothing(OpeningConfiguration) Then
            ' The opening is filled against the slab's reversed outline components plus every
            ' member's components, so it takes the space bounded by all of them.
            Dim oComps As New List(Of IComponent)
            OpeningConfiguration = New SnRConfigurationPanelParametric
            'Add all the Slab Components together
            oComps.AddRange(GetReversedComponents)
            oComps.AddRange(HeadRail.Components)
            oComps.AddRange(SillRail.Components)
            oComps.AddRange(LeftStile.Components)
            oComps.AddRange(RightStile.Components)

            ' The point handed to the fill lies 0.1 inside the corner of the left stile and the
            ' sill rail: with StartX and StartY at 0 and both widths 4, it is (4.1, 4.1).
            oTempResult = OpeningConfiguration.GetFilledObject(oComps.ToArray, New PointD(StartX + LeftStile.Width + 0.1, StartY + SillRail.Height + 0.1))

            ' If the fill returns nothing, the opening keeps its previous shape; a new opening
            ' still gets its parent links and the added notification.
            If Not IsNothing(oTempResult) Then
                OpeningConfiguration.SimpleCopyFromExisting(oTempResult)
                OpeningConfiguration.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
            End If

            OpeningConfiguration.ParentParametric = Me
            OpeningConfiguration.ParentSlab = Me
            Me.OnSubParametricAdded(Me, OpeningConfiguration)

        Else
            Dim oComps As New List(Of IComponent)
            'Add all the Slab Components together
            oComps.AddRange(GetReversedComponents)
            oComps.AddRange(HeadRail.Components)
            oComps.AddRange(SillRail.Components)
            oComps.AddRange(LeftStile.Components)
            oComps.AddRange(RightStile.Components)
            oTempResult = OpeningConfiguration.GetFilledObject(oComps.ToArray, New PointD(StartX + LeftStile.Width + 0.1, StartY + SillRail.Height + 0.1))

            If Not IsNothing(oTempResult) Then
                OpeningConfiguration.SimpleCopyFromExisting(oTempResult)
                OpeningConfiguration.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
            End If
        End If
    End Sub

    ''' <summary>
    ''' For each line and arc of the slab outline, a band of the side's offset width is built and
    ''' sorted as a stile or a rail. Vertical lines give stiles, horizontal lines give rails, other
    ''' lines give diagonal rails, and arcs at the head or sill give rails. The first band found for
    ''' each side becomes that side's fixed member. Stiles are then stretched and clipped to the
    ''' outline, and every rail is carved by every stile. Last, the opening is built from the offset
    ''' shape rather than from the members.
    ''' </summary>
    Private Sub AutoRecalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        'First get the list of Generated Railstiles
        Dim oGenRails As New List(Of StileAndRailRail)
        Dim oGenStiles As New List(Of StileAndRailStile)
        Dim oGenDiagRails As New List(Of StileAndRailRail)
        Dim oLocationMembers As New Dictionary(Of ComponentLocations, AAdvacnedDrawingParametric)

        For Each oComp As IComponent In Me.Components
            Dim oRailStile As AAdvacnedDrawingParametric = Nothing
            ' Components whose location is not in any of the four groups below keep this width of
            ' 4.
            Dim oOffset As Double = 4
            Select Case oComp.ComponentLocation
                Case ComponentLocations.Head, ComponentLocations.LeftHead, ComponentLocations.RightHead
                    ' When HeadRail is already set its face dimension is read here, and the
                    ' same holds for sill, left and right; a missing member keeps the offset.
                    ' This overwrites AutoGenerateOffsets, so offsets set by hand or loaded
                    ' are replaced by the member face dimensions for every side the outline
                    ' has with an existing member.
                    If Not IsNothing(Me.HeadRail) Then Me.AutoGenerateOffsets.TopOffset = Me.HeadRail.FaceDimension
                Case ComponentLocations.Sill, ComponentLocations.LeftSill, ComponentLocations.RightSill
                    If Not IsNothing(Me.SillRail) Then Me.AutoGenerateOffsets.BottomOffset = Me.SillRail.FaceDimension
                Case ComponentLocations.LeftSide
                    If Not IsNothing(Me.LeftStile) Then Me.AutoGenerateOffsets.LeftSideOffset = Me.LeftStile.FaceDimension
                Case ComponentLocations.RightSide
                    If Not IsNothing(Me.RightStile) Then Me.AutoGenerateOffsets.RightSideOffset = Me.RightStile.FaceDimension
            End Select

            ' Picks the band width for this component's side from the offsets, which the previous
            ' block may just have updated.
            Select Case oComp.ComponentLocation
                Case ComponentLocations.Head, ComponentLocations.LeftHead, ComponentLocations.RightHead
                    oOffset = Me.AutoGenerateOffsets.TopOffset
                Case ComponentLocations.Sill, ComponentLocations.LeftSill, ComponentLocations.RightSill
                    oOffset = Me.AutoGenerateOffsets.BottomOffset
                Case ComponentLocations.LeftSide
                    oOffset = Me.AutoGenerateOffsets.LeftSideOffset
                Case ComponentLocations.RightSide
                    oOffset = Me.AutoGenerateOffsets.RightSideOffset
            End Select

            Select Case oComp.ComponentType
                Case ComponentTypes.Line
                    Dim oLine As LineComponent = oComp
                    'First try as fixed StileAndRailDoor
                    If Math.Abs(oComp.StartPoint.X - oComp.EndPoint.X) < 0.001 Then
                        oRailStile = New StileAndRailStile
                    ElseIf Math.Abs(oComp.StartPoint.Y - oComp.EndPoint.Y) < 0.001 Then
                        oRailStile = New StileAndRailRail
                    Else
                        oRailStile = New StileAndRailRail
                    End If
                    Dim oVec As VectorComponent = oLine.GetVector
                    Dim oOffsetVec As New VectorComponent
                    ' The offset vector has the band width as its length and points a quarter turn
                    ' clockwise from the line; if Direction is the usual angle from +X, a line
                    ' from (0,0) to (0,1000) has direction π/2, so the offset points along +X and
                    ' gives a band from x = 0 to x = 4.
                    oOffsetVec.GenerateFromMagnitudeAndDirection(oOffset, oVec.Direction - (Math.PI / 2))

                    ' The four lines form a closed loop: the original line, across to the offset
                    ' end, back along the offset line, then across to the original start. Each
                    ' line starts at the previous line's end point.
                    oRailStile.Components.Add(New LineComponent(oLine.StartPoint, oLine.EndPoint, False))
                    oRailStile.Components.Add(New LineComponent(oRailStile.Components(oRailStile.Components.Count - 1).EndPoint, oOffsetVec.GetDestinationPoint(oLine.EndPoint), False))
                    oRailStile.Components.Add(New LineComponent(oRailStile.Components(oRailStile.Components.Count - 1).EndPoint, oOffsetVec.GetDestinationPoint(oLine.StartPoint), False))
                    oRailStile.Components.Add(New LineComponent(oRailStile.Components(oRailStile.Components.Count - 1).EndPoint, oLine.StartPoint, False))

                    ' Position and size are recomputed from the new loop before it is classified
                    ' and stored.
                    oRailStile.RecalcuatePropertiesFromComponents()
                    If Math.Abs(oComp.StartPoint.X - oComp.EndPoint.X) < 0.001 Then
                        'Vertical - Stiles
                        oGenStiles.Add(oRailStile)
                    ElseIf Math.Abs(oComp.StartPoint.Y - oComp.EndPoint.Y) < 0.001 Then
                        'Horizontal - Rails
                        oGenRails.Add(oRailStile)
                    Else
                        'Diagonal - Rails
                        oGenDiagRails.Add(oRailStile)
                    End If

                Case ComponentTypes.Radius
                    Dim oRad As RadiusComponent = oComp
                    ' bIsRail is set only from the sign of the sweep, the same way in every
                    ' branch; it then decides whether the second arc grows to radius plus offset
                    ' (positive sweep) or shrinks to radius minus offset.
                    Dim bIsRail As Boolean = False
                    Select Case CType(oRad, RadiusComponent).ComponentLocation
                        Case ComponentLocations.Head, ComponentLocations.LeftHead, ComponentLocations.RightHead
                            oRailStile = New StileAndRailRail
                            If oRad.SweepAngle > 0 Then bIsRail = True
                        Case ComponentLocations.Sill, ComponentLocations.LeftSill, ComponentLocations.RightSill
                            oRailStile = New StileAndRailRail
                            If oRad.SweepAngle > 0 Then bIsRail = True
                        Case Else
                            oRailStile = New StileAndRailStile
                            If oRad.SweepAngle > 0 Then bIsRail = True
                    End Select

                    Dim oORad As New RadiusComponent   'Outer Radius
                    Dim oIRad As New RadiusComponent   'Inner Radius
                    Dim oOuterL As New LineComponent
                    Dim oInnerL As New LineComponent

                    Select Case CType(oRad, RadiusComponent).ComponentLocation
                        Case ComponentLocations.Head, ComponentLocations.LeftHead, ComponentLocations.RightHead
                            'Generate Outer Component
                            oORad = New RadiusComponent(oRad.Radius, oRad.BrabeRen, oRad.StartAngle, oRad.EndAngle, ComponentLocations.Head)
                            'Corresponding Lines
                            oOuterL.ComponentLocation = ComponentLocations.LeftSide
                            oOuterL.StartPoint = New PointD(oORad.StartPoint.X, oORad.StartPoint.Y + 100)
                            oOuterL.EndPoint = New PointD(oORad.StartPoint.X, oORad.StartPoint.Y - 100)

                            oInnerL.ComponentLocation = ComponentLocations.RightSide
                            oInnerL.StartPoint = New PointD(oORad.EndPoint.X, oORad.EndPoint.Y + 100)
                            oInnerL.EndPoint = New PointD(oORad.EndPoint.X, oORad.EndPoint.Y - 100)

                            If bIsRail Then
                                ' The inner arc's starting angle range is only provisional; each
                                ' angle is replaced by the direction from oORad.BrabeRen to where
                                ' the arc crosses a guide, so the band's ends line up vertically
                                ' with the outer arc's ends. If there are several crossings, the
                                ' last one wins; if there are none, the provisional angle stays.
                                oIRad = New RadiusComponent(oRad.Radius + oOffset, oRad.BrabeRen, Math.PI, Math.PI * 2, ComponentLocations.Sill)
                                For Each oIntPt As PointD In oIRad.GetIntersectionPoints(oInnerL)
                                    '' We have to know how to adjust the angle
                                    Dim oVec As New VectorComponent
                                    oVec.GenerateFromStartPointEndPoint(oORad.BrabeRen, oIntPt)
                                    oIRad.StartAngle = oVec.Direction
                                Next
                                For Each oIntPt As PointD In oIRad.GetIntersectionPoints(oOuterL)
                                    '' We have to know how to adjust the angle
                                    Dim oVec As New VectorComponent
                                    oVec.GenerateFromStartPointEndPoint(oORad.BrabeRen, oIntPt)
                                    oIRad.EndAngle = oVec.Direction
                                Next

                            Else
                                oIRad = New RadiusComponent(oRad.Radius - oOffset, oRad.BrabeRen, 0, Math.PI, ComponentLocations.Sill)
                                For Each oIntPt As PointD In oIRad.GetIntersectionPoints(oInnerL)
                                    '' We have to know how to adjust the angle
                                    Dim oVec As New VectorComponent
                                    oVec.GenerateFromStartPointEndPoint(oORad.BrabeRen, oIntPt)
                                    oIRad.StartAngle = oVec.Direction
                                Next
                                For Each oIntPt As PointD In oIRad.GetIntersectionPoints(oOuterL)
                                    '' We have to know how to adjust the angle
                                    Dim oVec As New VectorComponent
                                    oVec.GenerateFromStartPointEndPoint(oORad.BrabeRen, oIntPt)
                                    oIRad.EndAngle = oVec.Direction
                                Next
                            End If

                        Case Else
                            ' Sills, and arcs on the sides, which become stiles.
                            oIRad = New RadiusComponent(oRad.Radius, oRad.BrabeRen, oRad.StartAngle, oRad.EndAngle, ComponentLocations.Sill)
                            If bIsRail Then
                                oORad = New RadiusComponent(oRad.Radius + oOffset, oRad.BrabeRen, oRad.EndAngle, oRad.StartAngle, ComponentLocations.Head)
                            Else
                                oORad = New RadiusComponent(oRad.Radius - oOffset, oRad.BrabeRen, oRad.EndAngle, oRad.StartAngle, ComponentLocations.Head)
                            End If
                    End Select

                    ' Loop order: a line from the inner end to the outer start, the outer arc, a
                    ' line from the outer end to the inner start, then the inner arc.
                    oRailStile.Components.Add(New LineComponent(oIRad.EndPoint, oORad.StartPoint, ComponentLocations.LeftSide, False))
                    oRailStile.Components.Add(oORad)
                    oRailStile.Components.Add(New LineComponent(oORad.EndPoint, oIRad.StartPoint, ComponentLocations.RightSide, False))
                    oRailStile.Components.Add(oIRad)
                    oRailStile.RecalcuatePropertiesFromComponents()

                    ' The band width is stored directly as the face dimension after the properties
                    ' are recomputed from the components.
                    oRailStile.FaceDimension = oOffset
                    ' An arc on a side is a stile, which reaches its side's member below. It is kept
                    ' out of the generated stiles, as those are stretched and rebuilt from a
                    ' straight shape.
                    If TypeOf oRailStile Is StileAndRailRail Then oGenRails.Add(oRailStile)

            End Select

            ' Only the first band per side is kept as a candidate for the fixed member; LeftHead
            ' and RightHead count as Head, and LeftSill and RightSill count as Sill, so later
            ' bands on the same side stay only in the generated lists.
            If Not IsNothing(oRailStile) Then
                Select Case oComp.ComponentLocation
                    Case ComponentLocations.Head, ComponentLocations.LeftHead, ComponentLocations.RightHead
                        If Not oLocationMembers.ContainsKey(ComponentLocations.Head) Then
                            oLocationMembers.Add(ComponentLocations.Head, oRailStile)
                        End If
                    Case ComponentLocations.Sill, ComponentLocations.LeftSill, ComponentLocations.RightSill
                        If Not oLocationMembers.ContainsKey(ComponentLocations.Sill) Then
                            oLocationMembers.Add(ComponentLocations.Sill, oRailStile)
                        End If
                    Case ComponentLocations.LeftSide
                        If Not oLocationMembers.ContainsKey(ComponentLocations.LeftSide) Then
                            oLocationMembers.Add(ComponentLocations.LeftSide, oRailStile)
                        End If
                    Case ComponentLocations.RightSide
                        If Not oLocationMembers.ContainsKey(ComponentLocations.RightSide) Then
                            oLocationMembers.Add(ComponentLocations.RightSide, oRailStile)
                        End If
                End Select
            End If
        Next

        ' Each stile gets the same 100 overhang at both ends as in the standard path and is
        ' clipped to the outline. Every rail, straight or diagonal, is then carved by that stile,
        ' so by the end of the loop each rail has had all the stiles removed from it.
        For Each oGenS As StileAndRailStile In oGenStiles
            'First try as fixed StileAndRailDoor
            Dim oTempResultS As AAdvacnedDrawingParametric
            oGenS.StartY -= 100
            oGenS.Height += 200

            oGenS.Recalculate()
            oTempResultS = oGenS.GetIntersectionObject(Me)
            If Not IsNothing(oTempResultS) Then
                oGenS.CopyFromExisting(oTempResultS)
            End If
            For Each oGenR As StileAndRailRail In oGenRails
                Dim oTempResultR As AAdvacnedDrawingParametric
                oTempResultR = oGenR.GetCarvedObject(oGenS)
                If Not IsNothing(oTempResultR) Then
                    oGenR.CopyFromExisting(oTempResultR)
                End If
            Next
            For Each oGenDR As StileAndRailRail In oGenDiagRails
                Dim oTempResultR As AAdvacnedDrawingParametric
                oTempResultR = oGenDR.GetCarvedObject(oGenS)
                If Not IsNothing(oTempResultR) Then
                    oGenDR.CopyFromExisting(oTempResultR)
                End If
            Next
        Next

        ' The generated rails array holds the horizontal and arc rails first, then the diagonal
        ' ones.
        Dim oGenRailStiles As New List(Of StileAndRailRail)
        oGenRailStiles.AddRange(oGenRails)
        oGenRailStiles.AddRange(oGenDiagRails)
        Me.GeneratedRails = oGenRailStiles.ToArray
        Me.GeneratedStiles = oGenStiles.ToArray

        ' The chosen band takes the current offset as its face dimension. An existing fixed member
        ' copies the band, so the same object stays in place; otherwise the band object itself
        ' becomes the member and is then also an entry of a generated array.
        If oLocationMembers.ContainsKey(ComponentLocations.Head) Then
            oLocationMembers(ComponentLocations.Head).FaceDimension = Me.AutoGenerateOffsets.TopOffset
            If IsNothing(Me.HeadRail) Then
                Me.HeadRail = oLocationMembers(ComponentLocations.Head)
            Else
                Me.HeadRail.CopyFromExisting(oLocationMembers(ComponentLocations.Head))
            End If
        End If

        If oLocationMembers.ContainsKey(ComponentLocations.Sill) Then
            oLocationMembers(ComponentLocations.Sill).FaceDimension = Me.AutoGenerateOffsets.BottomOffset
            If IsNothing(Me.SillRail) Then
                Me.SillRail = oLocationMembers(ComponentLocations.Sill)
            Else
                Me.SillRail.CopyFromExisting(oLocationMembers(ComponentLocations.Sill))
            End If
        End If

        If oLocationMembers.ContainsKey(ComponentLocations.LeftSide) Then
            oLocationMembers(ComponentLocations.LeftSide).FaceDimension = Me.AutoGenerateOffsets.LeftSideOffset
            If IsNothing(Me.LeftStile) Then
                Me.LeftStile = oLocationMembers(ComponentLocations.LeftSide)
            Else
                Me.LeftStile.CopyFromExisting(oLocationMembers(ComponentLocations.LeftSide))
            End If
        End If

        If oLocationMembers.ContainsKey(ComponentLocations.RightSide) Then
            oLocationMembers(ComponentLocations.RightSide).FaceDimension = Me.AutoGenerateOffsets.RightSideOffset
            If IsNothing(Me.RightStile) Then
                Me.RightStile = oLocationMembers(ComponentLocations.RightSide)
            Else
                Me.RightStile.CopyFromExisting(oLocationMembers(ComponentLocations.RightSide))
            End If
        End If

        ' The opening is built from the shape GenerateOffsetShape returns for the current offsets,
        ' not from the members' components as in the standard path.
        If IsNothing(Me.OpeningConfiguration) Then
            Me.OpeningConfiguration = New SnRConfigurationPanelParametric
            Me.OpeningConfiguration.SimpleCopyFromExisting(GenerateOffsetShape(Me.AutoGenerateOffsets))
            Me.OpeningConfiguration.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
            Me.OpeningConfiguration.ParentParametric = Me
            Me.OpeningConfiguration.ParentSlab = Me
        Else
            Me.OpeningConfiguration.SimpleCopyFromExisting(GenerateOffsetShape(Me.AutoGenerateOffsets))
            Me.OpeningConfiguration.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
        End If

    End Sub

    ''' <summary>
    ''' There are four steps. First the outline components are rebuilt from Shape through a
    ''' temporary GeneralShapeParametric, replacing them only when generation reports success; a
    ''' Blank shape keeps the current components and only refreshes the derived properties. Next
    ''' comes the standard or auto member rebuild. Then the door system recalculates if a stile or
    ''' rail triggered this call. Last, the recalculated event is raised in every case.
    ''' </summary>
    Public Overrides Sub Recalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        'General Shape Parametric - Components
        If Not Me.Shape = ExtendedShapes.Blank Then
            Dim oTempShape As GeneralShapeParametric = New GeneralShapeParametric
            oTempShape.CopyFromExisting(Me)
            If oTempShape.GenerateComponentsFromShape Then
                Me.Components.Clear()
                Me.Components.AddRange(oTempShape.Components)
                'Update the base Shaping Settings - Dimensions/Locations
                Me.RecalcuatePropertiesFromComponents()

            End If
        Else
            Me.RecalcuatePropertiesFromComponents()
        End If

        If Not AutoGenerateFromShape Then
            StandardRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        Else
            AutoRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        End If

        'Fire a recalc or complete event
        If RecalculationDirection = RecalculationDirections.FromChild Then
            ' On the FromChild path LastRecalculationSource must not be Nothing, since its Type is
            ' read without a check.
            Select Case (LastRecalculationSource.Type)
                Case AdvancedDrawingParametricTypes.Stile, AdvancedDrawingParametricTypes.Rail
                    If Not Information.IsNothing(ParentDoor) AndAlso Not Information.IsNothing(ParentDoor.ParentDoorSystem) Then
                        ' A change coming up from a child stile or rail recalculates the whole
                        ' door system, reached through ParentDoor; with no door or no door system,
                        ' this step is skipped.
                        ParentDoor.ParentDoorSystem.Recalculate()
                    End If
            End Select
        End If
        Me.OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)
    End Sub

    Public Function GetParentDoorSystem() As StileAndRailDoorSystem
        ' The lookup is delegated to the door, so a slab with no door returns Nothing.
        If Not Information.IsNothing(ParentDoor) Then
            Return ParentDoor.GetParentDoorSystem
        Else
            Return Nothing
        End If
    End Function

#End Region

#Region "Drawing Routines"
    Public Overrides ReadOnly Property Type As AdvancedDrawingParametricTypes
        Get
            ' Callers use this type code and the sub-unit code below to recognise a stile-and-rail
            ' slab.
            Return AdvancedDrawingParametricTypes.SnRSlab
        End Get
    End Property

    Public Overrides ReadOnly Property SubUnitType As SubUnitTypes
        Get
            Return SubUnitTypes.SnRSlab
        End Get
    End Property

    ''' <summary>
    ''' The base layers come first. Children are added only when DrawChildrenParametrics is set, in
    ''' this order: left stile, right stile, head rail, sill rail, opening, generated rails,
    ''' generated stiles. Any member that is Nothing or not ValidForDrawing is skipped. The same
    ''' oALLayers reference is passed to every child.
    ''' </summary>
    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As ArrayList = Nothing) As ArrayList
        Dim oAl As New ArrayList
        oAl.AddRange(MyBase.DrawMeLayers(oALLayers))
        If Me.DrawChildrenParametrics Then
            If Not Information.IsNothing(LeftStile) AndAlso LeftStile.ValidForDrawing Then
                oAl.AddRange(LeftStile.DrawMeLayers(oALLayers))
            End If
            If Not Information.IsNothing(RightStile) AndAlso RightStile.ValidForDrawing Then
                oAl.AddRange(RightStile.DrawMeLayers(oALLayers))
            End If
            If Not Information.IsNothing(HeadRail) AndAlso HeadRail.ValidForDrawing Then
                oAl.AddRange(HeadRail.DrawMeLayers(oALLayers))
            End If
            If Not Information.IsNothing(SillRail) AndAlso SillRail.ValidForDrawing Then
                oAl.AddRange(SillRail.DrawMeLayers(oALLayers))
            End If
            If Not Information.IsNothing(OpeningConfiguration) AndAlso OpeningConfiguration.ValidForDrawing Then
                oAl.AddRange(OpeningConfiguration.DrawMeLayers(oALLayers))
            End If
            If Not Information.IsNothing(GeneratedRails) AndAlso GeneratedRails.Length > 0 Then
                For Each oGR As StileAndRailRail In GeneratedRails
                    If oGR.ValidForDrawing Then
                        oAl.AddRange(oGR.DrawMeLayers(oALLayers))
                    End If
                Next
            End If
            If Not Information.IsNothing(GeneratedStiles) AndAlso GeneratedStiles.Length > 0 Then
                For Each oGS As StileAndRailStile In GeneratedStiles
                    If oGS.ValidForDrawing Then
                        oAl.AddRange(oGS.DrawMeLayers(oALLayers))
                    End If
                Next
            End If
        End If
        Return oAl
    End Function

    ''' <summary>
    ''' Works on a clone moved so its start point sits at (XLocation, YLocation), and draws it. Its
    ''' members are then laid out in a column to the right at X plus width plus 5, each one first
    ''' moved down by its height plus 5. XLocation is restored before returning, but YLocation is
    ''' left at the bottom of the column, so the caller continues below. For example, a slab 900
    ''' wide at X 0 puts its members at X 905, and a head rail 4 high starting at Y 0 is drawn at Y
    ''' -9. Child breakouts also receive X and Y by reference and can move them further.
    ''' </summary>
    Public Overrides Function DrawComponentBreakout(ByRef XLocation As Double, ByRef YLocation As Double, ByVal DrawReporting As Boolean, ByVal ReportingSettings As StandardDimensionReportingLocations) As System.Collections.ArrayList
        Dim oAlReturn As New ArrayList
        Dim oCopy As New StileAndRailSlab
        oCopy.CopyFromExisting(Me)
        oCopy.Translate(New PointD(oCopy.StartX, oCopy.StartY), New PointD(XLocation, YLocation))
        oAlReturn.AddRange(oCopy.DrawMeLayers(Nothing))
        XLocation += oCopy.Width + 5
        If Not IsNothing(oCopy.HeadRail) Then
            YLocation -= (oCopy.HeadRail.Height + 5)
            oAlReturn.AddRange(oCopy.HeadRail.DrawComponentBreakout(XLocation, YLocation, DrawReporting, ReportingSettings))
        End If
        If Not IsNothing(oCopy.SillRail) Then
            YLocation -= (oCopy.SillRail.Height + 5)
            oAlReturn.AddRange(oCopy.SillRail.DrawComponentBreakout(XLocation, YLocation, DrawReporting, ReportingSettings))
        End If
        If Not IsNothing(oCopy.LeftStile) Then
            YLocation -= (oCopy.LeftStile.Height + 5)
            oAlReturn.AddRange(oCopy.LeftStile.DrawComponentBreakout(XLocation, YLocation, DrawReporting, ReportingSettings))
        End If
        If Not IsNothing(oCopy.RightStile) Then
            YLocation -= (oCopy.RightStile.Height + 5)
            oAlReturn.AddRange(oCopy.RightStile.DrawComponentBreakout(XLocation, YLocation, DrawReporting, ReportingSettings))
        End If
        If Not IsNothing(oCopy.GeneratedRails) Then
            For Each oGR As StileAndRailRail In oCopy.GeneratedRails
                YLocation -= (oGR.Height + 5)
                oAlReturn.AddRange(oGR.DrawComponentBreakout(XLocation, YLocation, DrawReporting, ReportingSettings))
            Next
        End If
        If Not IsNothing(oCopy.GeneratedStiles) Then
            For Each oGS As StileAndRailStile In oCopy.GeneratedStiles
                YLocation -= (oGS.Height + 5)
                oAlReturn.AddRange(oGS.DrawComponentBreakout(XLocation, YLocation, DrawReporting, ReportingSettings))
            Next
        End If
        If Not IsNothing(oCopy.OpeningConfiguration) Then
            YLocation -= (oCopy.OpeningConfiguration.Height + 5)
            oAlReturn.AddRange(oCopy.OpeningConfiguration.DrawComponentBreakout(XLocation, YLocation, DrawReporting, ReportingSettings))
        End If
        ' This undoes the earlier shift to the right, so any X change made by the child breakouts
        ' remains.
        XLocation -= (oCopy.Width + 5)
        If DrawReporting Then
            oAlReturn.AddRange(oCopy.DrawDimensionReports(ReportingSettings))
        End If
        Return oAlReturn
    End Function


#End Region

#Region "CopyObject"
    ''' <summary>
    ''' Deep copy: each member and each generated entry is cloned, so the copy shares no member
    ''' objects with the source, and a member that is Nothing in the source becomes Nothing here.
    ''' The private fields are written directly, so no property-change notifications are raised.
    ''' </summary>
    Public Sub CopyFromExisting(ByVal SourceObject As StileAndRailSlab)
        MyBase.CopyFromExisting(SourceObject)
        If Not IsNothing(SourceObject.oHeadRail) Then
            Me.oHeadRail = SourceObject.oHeadRail.Clone()
        Else
            Me.oHeadRail = Nothing
        End If
        If Not IsNothing(SourceObject.oSillRail) Then
            Me.oSillRail = SourceObject.oSillRail.Clone()
        Else
            Me.oSillRail = Nothing
        End If
        If Not IsNothing(SourceObject.oLeftStile) Then
            Me.oLeftStile = SourceObject.oLeftStile.Clone()
        Else
            Me.oLeftStile = Nothing
        End If
        If Not IsNothing(SourceObject.oRightStile) Then
            Me.oRightStile = SourceObject.oRightStile.Clone()
        Else
            Me.oRightStile = Nothing
        End If
        If Not IsNothing(SourceObject.oOpeningConfiguration) Then
            Me.oOpeningConfiguration = SourceObject.oOpeningConfiguration.Clone()
        Else
            Me.oOpeningConfiguration = Nothing
        End If
        Me.bAutoGenerateFromShape = SourceObject.bAutoGenerateFromShape
        If Not IsNothing(SourceObject.oGeneratedRails) Then
            Dim oList As New List(Of StileAndRailRail)
            For Each oGR As StileAndRailRail In SourceObject.oGeneratedRails
                oList.Add(oGR.Clone)
            Next
            Me.oGeneratedRails = oList.ToArray
        Else
            Me.oGeneratedRails = Nothing
        End If
        If Not IsNothing(SourceObject.oGeneratedStiles) Then
            Dim oList As New List(Of StileAndRailStile)
            For Each oGS As StileAndRailStile In SourceObject.oGeneratedStiles
                oList.Add(oGS.Clone)
            Next
            Me.oGeneratedStiles = oList.ToArray
        Else
            Me.oGeneratedStiles = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The new slab gets the constructor's layer settings, which the base copy may then overwrite.
    ''' </summary>
    Public Function Clone() As StileAndRailSlab
        Dim oReturn As New StileAndRailSlab
        oReturn.CopyFromExisting(Me)
        Return oReturn
    End Function

#End Region

#Region "Custom Serialization"

    ''' <summary>
    ''' Each present member is written as a named element that wraps its raw serialization, and
    ''' ForStandard and ForHashCode are passed down. The flag and the offsets are written only when
    ''' they differ from a freshly constructed slab. The two generated-array elements are always
    ''' written, and are empty when the array is Nothing.
    ''' </summary>
    Public Overrides Sub AppendCustomSerialization(Writer As Xml.XmlWriter, ForStandard As Boolean, ForHashCode As Boolean)
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)
        'Added Serialization for Standard Comparison
        Dim oDefaultStileandRailSlab As New StileAndRailSlab

        If Not IsNothing(Me.oHeadRail) Then
            Writer.WriteStartElement("HeadRail")
            Writer.WriteRaw(Me.oHeadRail.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If

        If Not IsNothing(Me.oSillRail) Then
            Writer.WriteStartElement("SillRail")
            Writer.WriteRaw(Me.oSillRail.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If

        If Not IsNothing(Me.oLeftStile) Then
            Writer.WriteStartElement("LeftStile")
            Writer.WriteRaw(Me.oLeftStile.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If

        If Not IsNothing(Me.oRightStile) Then
            Writer.WriteStartElement("RightStile")
            Writer.WriteRaw(Me.oRightStile.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If

        If Not IsNothing(Me.oOpeningConfiguration) Then
            Writer.WriteStartElement("OpeningConfiguration")
            Writer.WriteRaw(Me.oOpeningConfiguration.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If

        If bAutoGenerateFromShape <> oDefaultStileandRailSlab.bAutoGenerateFromShape Then
            Writer.WriteStartElement("AutoGenerateFromShape")
            Writer.WriteAttributeString("Value", Me.bAutoGenerateFromShape.ToString)
            Writer.WriteEndElement()
        End If

        Writer.WriteStartElement("GeneratedRails")
        If Not IsNothing(Me.oGeneratedRails) Then
            For Each oGR As StileAndRailRail In Me.oGeneratedRails
                Writer.WriteRaw(oGR.GetSerialization(ForStandard, ForHashCode))
            Next
        End If
        Writer.WriteEndElement()

        Writer.WriteStartElement("GeneratedStiles")
        If Not IsNothing(Me.oGeneratedStiles) Then
            For Each oGS As StileAndRailStile In Me.oGeneratedStiles
                Writer.WriteRaw(oGS.GetSerialization(ForStandard, ForHashCode))
            Next
        End If
        Writer.WriteEndElement()

        If Me.oAutoGenerateOffsets <> oDefaultStileandRailSlab.oAutoGenerateOffsets Then
            Writer.WriteStartElement("AutoGenerateOffsets")
            Writer.WriteAttributeString("Value", Me.oAutoGenerateOffsets.ToString)
            Writer.WriteEndElement()
        End If

    End Sub

    ''' <summary>
    ''' Dispatches on the element name. A fixed member reuses the existing object when there is one,
    ''' gets its parent links before loading, and loads from the node's first child, which holds the
    ''' raw serialization the writer wrapped. Only messages from generated-member loads and from the
    ''' base are added to the returned string.
    ''' </summary>
    Public Overrides Function LoadCustomSerialization(SourceNode As Xml.XmlNode, FoundStandardValue As String, CheckPKUpdate As Boolean) As String
        Dim strReturn As String = ""
        Select Case SourceNode.Name
            Case "HeadRail"
                If IsNothing(oHeadRail) Then oHeadRail = New StileAndRailRail
                oHeadRail.ParentSlab = Me
                Me.oHeadRail.LoadSerialization(SourceNode.FirstChild, CheckPKUpdate)

            Case "SillRail"
                If IsNothing(oSillRail) Then oSillRail = New StileAndRailRail
                oSillRail.ParentSlab = Me
                Me.oSillRail.LoadSerialization(SourceNode.FirstChild, CheckPKUpdate)

            Case "LeftStile"
                If IsNothing(oLeftStile) Then oLeftStile = New StileAndRailStile
                oLeftStile.ParentSlab = Me
                Me.oLeftStile.LoadSerialization(SourceNode.FirstChild, CheckPKUpdate)

            Case "RightStile"
                If IsNothing(oRightStile) Then oRightStile = New StileAndRailStile
                oRightStile.ParentSlab = Me
                Me.oRightStile.LoadSerialization(SourceNode.FirstChild, CheckPKUpdate)

            Case "OpeningConfiguration"
                If IsNothing(oOpeningConfiguration) Then oOpeningConfiguration = New SnRConfigurationPanelParametric
                oOpeningConfiguration.ParentParametric = Me
                oOpeningConfiguration.ParentSlab = Me
                Me.oOpeningConfiguration.LoadSerialization(SourceNode.FirstChild, CheckPKUpdate)
            Case "AutoGenerateFromShape"
                ' With an empty value the current setting is kept, so a missing value leaves the
                ' default in place.
                If FoundStandardValue.Length > 0 Then
                    Me.bAutoGenerateFromShape = Boolean.Parse(FoundStandardValue)
                End If
            Case "GeneratedRails"
                Dim oList As New List(Of StileAndRailRail)
                For Each oChildNode As Xml.XmlNode In SourceNode.ChildNodes
                    Dim oGR As New StileAndRailRail
                    oGR.ParentSlab = Me
                    strReturn &= oGR.LoadSerialization(oChildNode, CheckPKUpdate)
                    oList.Add(oGR)
                Next
                ' An empty element leaves the existing array as it is rather than clearing it.
                If oList.Count > 0 Then
                    Me.oGeneratedRails = oList.ToArray
                End If
            Case "GeneratedStiles"
                Dim oList As New List(Of StileAndRailStile)
                For Each oChildNode As Xml.XmlNode In SourceNode.ChildNodes
                    Dim oGS As New StileAndRailStile
                    oGS.ParentSlab = Me
                    strReturn &= oGS.LoadSerialization(oChildNode, CheckPKUpdate)
                    oList.Add(oGS)
                Next
                If oList.Count > 0 Then
                    Me.oGeneratedStiles = oList.ToArray
                End If
            Case "AutoGenerateOffsets"
                If FoundStandardValue.Length > 0 Then
                    Me.oAutoGenerateOffsets = OffsetSettings.Parse(FoundStandardValue)
                End If
            Case Else
                ' Element names not handled here, including the base class's own, fall through to
                ' the base loader.
                strReturn &= MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)
        End Select
        Return strReturn
    End Function

    ''' <summary>
    ''' Returns the base children first, then each owned member in field order, each followed by its
    ''' own descendants when the search is recursive; members that are Nothing are skipped.
    ''' </summary>
    Public Overrides Function GetChildADPs(SearchRecursively As Boolean) As AAdvacnedDrawingParametric()
        Dim oReturn As New List(Of AAdvacnedDrawingParametric)
        oReturn.AddRange(MyBase.GetChildADPs(SearchRecursively))
        If Not IsNothing(Me.oHeadRail) Then
            oReturn.Add(Me.oHeadRail)
            If SearchRecursively Then
                oReturn.AddRange(Me.oHeadRail.GetChildADPs(SearchRecursively))
            End If
        End If
        If Not IsNothing(Me.oSillRail) Then
            oReturn.Add(Me.oSillRail)
            If SearchRecursively Then
                oReturn.AddRange(Me.oSillRail.GetChildADPs(SearchRecursively))
            End If
        End If
        If Not IsNothing(Me.oLeftStile) Then
            oReturn.Add(Me.oLeftStile)
            If SearchRecursively Then
                oReturn.AddRange(Me.oLeftStile.GetChildADPs(SearchRecursively))
            End If
        End If
        If Not IsNothing(Me.oRightStile) Then
            oReturn.Add(Me.oRightStile)
            If SearchRecursively Then
                oReturn.AddRange(Me.oRightStile.GetChildADPs(SearchRecursively))
            End If
        End If
        If Not IsNothing(Me.oOpeningConfiguration) Then
            oReturn.Add(Me.oOpeningConfiguration)
            If SearchRecursively Then
                oReturn.AddRange(Me.oOpeningConfiguration.GetChildADPs(SearchRecursively))
            End If
        End If
        If Not IsNothing(Me.oGeneratedRails) Then
            For Each oGR As StileAndRailRail In Me.oGeneratedRails
                oReturn.Add(oGR)
                If SearchRecursively Then
                    oReturn.AddRange(oGR.GetChildADPs(SearchRecursively))
                End If
            Next
        End If
        If Not IsNothing(Me.oGeneratedStiles) Then
            For Each oGS As StileAndRailStile In Me.oGeneratedStiles
                oReturn.Add(oGS)
                If SearchRecursively Then
                    oReturn.AddRange(oGS.GetChildADPs(SearchRecursively))
                End If
            Next
        End If
        Return oReturn.ToArray
    End Function
#End Region

#End Region

#Region "Structures"

    Public Structure AvailableVertexMiteringPoints
        Dim SourceVertex As PointD
        Dim MiteringPoint As PointD
    End Structure

#End Region

End Class
