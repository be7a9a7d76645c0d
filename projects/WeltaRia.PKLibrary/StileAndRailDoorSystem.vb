''' <summary>
''' An ADP that serves as the highest level parent/container for Stile and Rail doors in a Door Set
''' </summary>
''' <remarks></remarks>
Public Class StileAndRailDoorSystem
    Inherits AAdvacnedDrawingParametric

#Region "Class-Level Declarations"


    ''List of doors within the system
    Private oDoors As New List(Of StileAndRailDoor)
    ''List of continuous-rails within the system
    Private oContinuousRails As New List(Of SnRContinuousIntermediateRailParametric)
    ''Dictionary of slab-continuous rail links that have been removed
    Private oSlabExclusions As New Dictionary(Of SnRContinuousIntermediateRailParametric, List(Of StileAndRailSlab))

#End Region 'Class-Level Declarations

#Region "Constructors"

    ''' <summary>
    ''' The system is drawn on its own layer. It holds no specification of its own; each continuous
    ''' rail carries the bounds options that Recalculate reads.
    ''' </summary>
    Public Sub New()
        DrawingSettings.LayerName = "Door System"
        DrawingSettings.LayerDrawOrder = 100
        DrawingSettings.SelectionOrder = 100
    End Sub

#End Region 'Constructors

#Region "Dispose Methods"

    ''' <summary>
    ''' Disposes every door and continuous rail and then sets all three collections to Nothing, so
    ''' any later member call that touches them throws NullReferenceException.
    ''' </summary>
    Public Overrides Sub Dispose()
        MyBase.Dispose()

        For Each oSnRDoor As StileAndRailDoor In oDoors
            oSnRDoor.Dispose()
        Next
        oDoors.Clear()
        oDoors = Nothing
        For Each oSnRContinuousRail As SnRContinuousIntermediateRailParametric In oContinuousRails
            oSnRContinuousRail.Dispose()
        Next
        oContinuousRails.Clear()
        oContinuousRails = Nothing

        oSlabExclusions.Clear()
        oSlabExclusions = Nothing
    End Sub

#End Region 'Dispose Methods

#Region "Copy, Clone, and Hash Methods"

    ''' <summary>
    ''' The copy is shallow: the same door and rail objects and the same exclusion List instances
    ''' are shared with the source. Editing or disposing them through either system affects both.
    ''' </summary>
    Public Shadows Sub CopyFromExisting(ByVal SourceObject As StileAndRailDoorSystem)
        MyBase.CopyFromExisting(SourceObject)

        oDoors.Clear()
        For Each oDoor As StileAndRailDoor In SourceObject.Doors
            oDoors.Add(oDoor)
        Next
        oContinuousRails.Clear()
        For Each oContinuousRail As SnRContinuousIntermediateRailParametric In SourceObject.ContinuousRails
            oContinuousRails.Add(oContinuousRail)
        Next
        oSlabExclusions.Clear()
        For Each oSlabExclusion As KeyValuePair(Of SnRContinuousIntermediateRailParametric, List(Of StileAndRailSlab)) In SourceObject.SlabExclusions
            oSlabExclusions.Add(oSlabExclusion.Key, oSlabExclusion.Value)
        Next
    End Sub

    Public Shadows Function Clone() As StileAndRailDoorSystem
        Clone = New StileAndRailDoorSystem
        Clone.CopyFromExisting(Me)
    End Function

#End Region 'Copy, Clone, and Hash Methods

#Region "Main Properties, Child Items, and Methods"

    ''' <summary>
    ''' Returns a new array each call, so adding to or removing from it does not change the system.
    ''' The door objects themselves are shared.
    ''' </summary>
    Public ReadOnly Property Doors() As StileAndRailDoor()
        Get
            Return oDoors.ToArray
        End Get
    End Property

    Public ReadOnly Property ContinuousRails() As SnRContinuousIntermediateRailParametric()
        Get
            Return oContinuousRails.ToArray
        End Get
    End Property

    ''' <summary>
    ''' Returns the live dictionary. Adding slabs to a rail's list here removes those slabs from
    ''' what GetLinkedSlabs reports for that rail.
    ''' </summary>
    Public ReadOnly Property SlabExclusions() As Dictionary(Of SnRContinuousIntermediateRailParametric, List(Of StileAndRailSlab))
        Get
            Return oSlabExclusions
        End Get
    End Property

    ''' <summary>
    ''' Sets the back-reference so the door can reach its system.
    ''' </summary>
    Public Sub AddDoor(ByVal NewDoor As StileAndRailDoor)
        oDoors.Add(NewDoor)
        NewDoor.ParentDoorSystem = Me
    End Sub

    ''' <summary>
    ''' Every rail gets an empty exclusion list, which means it starts linked to every slab. A rail
    ''' added twice makes Dictionary.Add throw after the list has already received it.
    ''' </summary>
    Public Sub AddContinuousRail(ByVal NewRail As SnRContinuousIntermediateRailParametric)
        oContinuousRails.Add(NewRail)
        oSlabExclusions.Add(NewRail, New List(Of StileAndRailSlab))
        NewRail.ParentDoorSystem = Me
    End Sub

    ''' <summary>
    ''' Only empties the list. Doors are neither disposed nor detached from ParentDoorSystem.
    ''' </summary>
    Public Sub ClearDoors()
        oDoors.Clear()
    End Sub

    ''' <summary>
    ''' Before the rails are dropped, every panel rail that inherited from one is unlinked and
    ''' marked as no longer inherited, so no panel rail keeps pointing at a removed continuous rail.
    ''' </summary>
    Public Sub ClearContinuousRails()
        For Each oContinuousRail As SnRContinuousIntermediateRailParametric In oContinuousRails
            If Not IsNothing(oContinuousRail.InheratingIntermediateRails) Then
                For Each oInheritingRail As SnRIntermediateRailParametric In oContinuousRail.InheratingIntermediateRails
                    oInheritingRail.InheritedContinuousRail = Nothing
                    oInheritingRail.IsInheritedFromContinuousRail = False
                Next
            End If
        Next
        oContinuousRails.Clear()
        oSlabExclusions.Clear()
    End Sub

    ''' <summary>
    ''' Computes the span a continuous rail should cover. The horizontal option picks door edges or
    ''' the outer edges of the openings in the leftmost and rightmost doors. The vertical option
    ''' picks door edges or the tightest opening range. An option not handled by either Select
    ''' leaves that axis at its MaxValue/MinValue seeds.
    ''' </summary>
    Public Function GetBoundingRectangle(ByVal SourceVerticalBoundsOption As StileAndRailContinuousRailCalculationSpecifications.RailVerticalBoundsOptions, ByVal SourceHorizontalBoundsOption As StileAndRailContinuousRailCalculationSpecifications.RailHorizontalBoundsOptions) As RectangleF
        Dim dLeft As Double = Double.MaxValue
        Dim dTop As Double = Double.MaxValue
        Dim dRight As Double = Double.MinValue
        Dim dBottom As Double = Double.MinValue

        ' set the x bounds
        Select Case SourceHorizontalBoundsOption
            ' With doors at StartX 0 width 40 and StartX 40 width 40, the span is Left 0 and Right
            ' 80.
            Case StileAndRailContinuousRailCalculationSpecifications.RailHorizontalBoundsOptions.EdgeOfFrame
                For Each oDoor As StileAndRailDoor In oDoors
                    If oDoor.StartX < dLeft Then dLeft = oDoor.StartX
                    If oDoor.StartX + oDoor.Width > dRight Then dRight = oDoor.StartX + oDoor.Width
                Next
            ' The first loop only finds the leftmost and rightmost doors. The bounds are then
            ' reseeded and taken from those doors' opening configurations, whose outermost edges
            ' give the result.
            Case StileAndRailContinuousRailCalculationSpecifications.RailHorizontalBoundsOptions.EdgeOfOuterOpenings
                Dim oLeftDoor As StileAndRailDoor = Nothing
                Dim oRightDoor As StileAndRailDoor = Nothing

                For Each oDoor As StileAndRailDoor In oDoors
                    If oDoor.StartX < dLeft Then
                        dLeft = oDoor.StartX
                        oLeftDoor = oDoor
                    End If
                    If oDoor.StartX + oDoor.Width > dRight Then
                        dRight = oDoor.StartX + oDoor.Width
                        oRightDoor = oDoor
                    End If
                Next

                dLeft = Double.MaxValue
                dRight = Double.MinValue

                If Not IsNothing(oLeftDoor) And Not IsNothing(oRightDoor) Then
                    For Each oSlab As StileAndRailSlab In oLeftDoor.Slabs
                        If Not IsNothing(oSlab.OpeningConfiguration) Then
                            If oSlab.OpeningConfiguration.StartX < dLeft Then dLeft = oSlab.OpeningConfiguration.StartX
                        End If
                    Next
                    For Each oSlab As StileAndRailSlab In oRightDoor.Slabs
                        If Not IsNothing(oSlab.OpeningConfiguration) Then
                            If oSlab.OpeningConfiguration.StartX + oSlab.OpeningConfiguration.Width > dRight Then dRight = oSlab.OpeningConfiguration.StartX + oSlab.OpeningConfiguration.Width
                        End If
                    Next
                End If
        End Select

        ' set the y bounds
        Select Case SourceVerticalBoundsOption
            ' Top takes the smallest StartY and Bottom the largest StartY+Height over all doors.
            Case StileAndRailContinuousRailCalculationSpecifications.RailVerticalBoundsOptions.EdgeOfFrame
                For Each oDoor As StileAndRailDoor In oDoors
                    If oDoor.StartY < dTop Then dTop = oDoor.StartY
                    If oDoor.StartY + oDoor.Height > dBottom Then dBottom = oDoor.StartY + oDoor.Height
                Next
            ' oBottomDoor is the door with the smallest StartY and oTopDoor the one with the
            ' largest end. The reseeding then keeps the largest opening StartY and the smallest
            ' opening end. For example, openings starting at 5 and 10 give a top of 10, so the
            ' range fits inside every opening of those doors.
            Case StileAndRailContinuousRailCalculationSpecifications.RailVerticalBoundsOptions.MinimumOpeningBounds
                Dim oBottomDoor As StileAndRailDoor = Nothing
                Dim oTopDoor As StileAndRailDoor = Nothing

                For Each oDoor As StileAndRailDoor In oDoors
                    If oDoor.StartY < dTop Then
                        dTop = oDoor.StartY
                        oBottomDoor = oDoor
                    End If
                    If oDoor.StartY + oDoor.Height > dBottom Then
                        dBottom = oDoor.StartY + oDoor.Height
                        oTopDoor = oDoor
                    End If
                Next

                dTop = Double.MinValue
                dBottom = Double.MaxValue

                If Not IsNothing(oTopDoor) And Not IsNothing(oBottomDoor) Then
                    For Each oSlab As StileAndRailSlab In oBottomDoor.Slabs
                        If Not IsNothing(oSlab.OpeningConfiguration) Then
                            If oSlab.OpeningConfiguration.StartY > dTop Then dTop = oSlab.OpeningConfiguration.StartY
                        End If
                    Next
                    For Each oSlab As StileAndRailSlab In oTopDoor.Slabs
                        If Not IsNothing(oSlab.OpeningConfiguration) Then
                            If oSlab.OpeningConfiguration.StartY + oSlab.OpeningConfiguration.Height < dBottom Then dBottom = oSlab.OpeningConfiguration.StartY + oSlab.OpeningConfiguration.Height
                        End If
                    Next
                End If
        End Select

        ' dBottom is passed as the top argument and dTop as the bottom, so the rectangle's Top
        ' holds the larger Y, its Bottom the smaller, and its Height comes out negative.
        ' Recalculate reads Top and Bottom in the swapped way, so both places must change
        ' together.
        Return RectangleF.FromLTRB(CType(dLeft, Single), CType(dBottom, Single), CType(dRight, Single), CType(dTop, Single))
    End Function

#End Region 'Main Properties and Child Items

#Region "Door-Curved Opening Methods"

    ''' <summary>
    ''' Returns the smallest sill-rail top edge (StartY+Height) over all slabs, or Double.MaxValue
    ''' when no slab has a sill rail.
    ''' </summary>
    Public Function GetLowestCurvedBound() As Double
        Dim dReturnBound As Double = Double.MaxValue
        For Each oDoor As StileAndRailDoor In Doors
            For Each oSlab As StileAndRailSlab In oDoor.Slabs
                If Not IsNothing(oSlab.SillRail) Then
                    If oSlab.SillRail.StartY + oSlab.SillRail.Height < dReturnBound Then dReturnBound = oSlab.SillRail.StartY + oSlab.SillRail.Height
                End If
            Next
        Next
        Return dReturnBound
    End Function

    ''' <summary>
    ''' Returns the largest head-rail StartY over all slabs, or Double.MinValue when no slab has a
    ''' head rail.
    ''' </summary>
    Public Function GetHighestCurvedBound() As Double
        Dim dReturnBound As Double = Double.MinValue
        For Each oDoor As StileAndRailDoor In Doors
            For Each oSlab As StileAndRailSlab In oDoor.Slabs
                If Not IsNothing(oSlab.HeadRail) Then
                    If oSlab.HeadRail.StartY > dReturnBound Then dReturnBound = oSlab.HeadRail.StartY
                End If
            Next
        Next
        Return dReturnBound
    End Function

    ''' <summary>
    ''' Returns every slab of every door that is not in the rail's exclusion list. A rail with no
    ''' dictionary entry yields an empty array.
    ''' </summary>
    Public Function GetLinkedSlabs(ByVal SourceRail As SnRContinuousIntermediateRailParametric) As StileAndRailSlab()
        Dim oLinkedSlabs As New List(Of StileAndRailSlab)
        If oSlabExclusions.ContainsKey(SourceRail) Then
            For Each oDoor As StileAndRailDoor In oDoors
                For Each oSlab As StileAndRailSlab In oDoor.Slabs
                    If Not oSlabExclusions(SourceRail).Contains(oSlab) Then oLinkedSlabs.Add(oSlab)
                Next
            Next
        End If
        Return oLinkedSlabs.ToArray
    End Function

#End Region 'Door-Curved Opening Methods

#Region "ADP Framework Elements"

    Public Overrides ReadOnly Property Type() As AdvancedDrawingParametricTypes
        Get
            Return AdvancedDrawingParametricTypes.SnRDoorSystem
        End Get
    End Property

    Public Overrides ReadOnly Property SubUnitType() As SubUnitTypes
        Get
            Return SubUnitTypes.StileAndRailDoorSystem
        End Get
    End Property

    ''' <summary>
    ''' Continuous rails are placed and recalculated first, because the slab pass below copies each
    ''' slab's intersection with those rails into its panel rails. OnRecalculated runs last.
    ''' </summary>
    Public Overrides Sub Recalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
#Region "Continuous Rails Recalculation"

        For iRail As Integer = 0 To oContinuousRails.Count - 1
            Dim oRail As SnRContinuousIntermediateRailParametric = oContinuousRails.Item(iRail)

            ' Every rail's horizontal extent comes from the bounding rectangle. Its vertical
            ' position is computed only when it is not fixed.
            Dim oBoundingRectangle As RectangleF = GetBoundingRectangle(oRail.CalculationSpecifications.RailVerticalBoundsOption, oRail.CalculationSpecifications.RailHorizontalBoundsOption)
            oRail.StartX = oBoundingRectangle.Left
            oRail.Width = oBoundingRectangle.Right - oBoundingRectangle.Left

            If Not oRail.FixedPosition Then
#Region "Rail Y-Position Recalculation"

                ' The swap undoes the order GetBoundingRectangle uses, so the top value here is
                ' the smaller Y.
                Dim dRailBoundingRectangleTop As Double = oBoundingRectangle.Bottom
                Dim dRailBoundingRectangleBottom As Double = oBoundingRectangle.Top

                ' Rails are treated as ordered by index from top to bottom. A floating rail is
                ' spaced evenly between the nearest fixed rail above it (or the bounds top) and
                ' the nearest fixed rail below it (or the bounds bottom).
                Dim iLastFixedPositionIndex As Integer = -1
                Dim iNextFixedPositionIndex As Integer = oContinuousRails.Count

                Dim iFloatingSpaces As Integer = 0
                Dim dFloatingSpacing As Double = 0.0

                ' All rails share the half height of rail 0, falling back to its face dimension
                ' when the height is zero. Item(0) always exists inside this loop.
                Dim dHalfRailHeight As Double
                If oContinuousRails.Item(0).Height > 0.0 Then
                    dHalfRailHeight = oContinuousRails.Item(0).Height / 2
                Else
                    dHalfRailHeight = oContinuousRails.Item(0).FaceDimension / 2
                End If

                ' The search starts at iRail itself, but that rail is not fixed here, so the hit
                ' is always an earlier rail. That rail's bottom edge becomes the upper limit.
                For iLastFixedPosRail As Integer = iRail To 0 Step -1
                    If oContinuousRails.Item(iLastFixedPosRail).FixedPosition Then
                        iLastFixedPositionIndex = iLastFixedPosRail
                        dRailBoundingRectangleTop = oContinuousRails.Item(iLastFixedPosRail).StartY + oContinuousRails.Item(iLastFixedPosRail).Height
                        Exit For
                    End If
                Next

                For iNextFixedPosRail As Integer = iRail To oContinuousRails.Count - 1
                    If oContinuousRails.Item(iNextFixedPosRail).FixedPosition Then
                        iNextFixedPositionIndex = iNextFixedPosRail
                        dRailBoundingRectangleBottom = oContinuousRails.Item(iNextFixedPosRail).StartY
                        Exit For
                    End If
                Next

                iFloatingSpaces = (iNextFixedPositionIndex - (iLastFixedPositionIndex + 1))
                ' Worked case with three floating rails, bounds 0 to 100 and half height 2: spaces
                ' = 3-0 = 3 and spacing = (100+2-(0-2))/4 = 26. Rail 1 then centres at -2+26*2 =
                ' 50, so its StartY = 50 minus half its own height.
                dFloatingSpacing = (dRailBoundingRectangleBottom + dHalfRailHeight - (dRailBoundingRectangleTop - dHalfRailHeight)) / (iFloatingSpaces + 1)

                If oRail.Height > 0.0 Then
                    ' Fixed rails earlier in the list have already been placed, so their StartY is
                    ' current when later floating rails read it.
                    oRail.StartY = (dRailBoundingRectangleTop - dHalfRailHeight) + (dFloatingSpacing * (iRail - iLastFixedPositionIndex)) - (oRail.Height / 2)
                Else
                    oRail.StartY = (dRailBoundingRectangleTop - dHalfRailHeight) + (dFloatingSpacing * (iRail - iLastFixedPositionIndex)) - (oRail.FaceDimension / 2)
                End If

#End Region 'Rail Y-Position Recalculation
            End If

            ' The system is passed as the last source, and the direction is FromParent.
            oRail.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
        Next

#End Region 'Continuous Rails Recalculation

#Region "Slab Recalculation"

        ' Inverts the rail-to-slab links into slab-to-rails. Each slab's list keeps rail index
        ' order, which decides the order in which its intermediate items are filled.
        Dim oSnRRailSlabReference As New Dictionary(Of StileAndRailSlab, List(Of SnRContinuousIntermediateRailParametric))
        For iRail As Integer = 0 To oContinuousRails.Count - 1
            For Each oSlab As StileAndRailSlab In GetLinkedSlabs(oContinuousRails.Item(iRail))
                If oSnRRailSlabReference.ContainsKey(oSlab) Then
                    oSnRRailSlabReference.Item(oSlab).Add(oContinuousRails.Item(iRail))
                Else
                    oSnRRailSlabReference.Add(oSlab, New List(Of SnRContinuousIntermediateRailParametric))
                    oSnRRailSlabReference.Item(oSlab).Add(oContinuousRails.Item(iRail))
                End If
            Next
        Next

        ' Each linked slab's opening configuration is forced into ByRow mode. This pass reads
        ' OpeningConfiguration without a Nothing check, unlike GetBoundingRectangle.
        For Each iDoorElement As KeyValuePair(Of StileAndRailSlab, List(Of SnRContinuousIntermediateRailParametric)) In oSnRRailSlabReference
            If iDoorElement.Key.OpeningConfiguration.SnRConfigurationType <> SnRConfigurationPanelParametric.SnRConfigurationTypes.ByRow Then
                iDoorElement.Key.OpeningConfiguration.SnRConfigurationType = SnRConfigurationPanelParametric.SnRConfigurationTypes.ByRow
                iDoorElement.Key.OpeningConfiguration.IntermediateItemCount = 0
            End If

            ' The count starts at one item per linked rail and is reduced below for each rail that
            ' misses the opening. For example, three rails with one miss leave two items, filled
            ' at indices 0 and 1.
            iDoorElement.Key.OpeningConfiguration.IntermediateItemCount = iDoorElement.Value.Count
            Dim iSlabItem As Integer = 0
            For iSlabRail As Integer = 0 To iDoorElement.Value.Count - 1
                Dim oIntersection As AAdvacnedDrawingParametric = iDoorElement.Key.OpeningConfiguration.GetIntersectionObject(iDoorElement.Value.Item(iSlabRail))
                ' A rail that does not intersect this opening lowers the item count by one.
                ' Items are filled from the front, so only unused items remain at the end.
                If Not IsNothing(oIntersection) Then
                    ' The panel rail copies the intersection, is locked in place, and is tied to
                    ' its continuous rail.
                    DirectCast(iDoorElement.Key.OpeningConfiguration.IntermediateItems(iSlabItem), SnRIntermediateRailParametric).SimpleCopyFromExisting(oIntersection)
                    DirectCast(iDoorElement.Key.OpeningConfiguration.IntermediateItems(iSlabItem), SnRIntermediateRailParametric).FixedPosition = True
                    DirectCast(iDoorElement.Key.OpeningConfiguration.IntermediateItems(iSlabItem), SnRIntermediateRailParametric).InheritedContinuousRail = iDoorElement.Value.Item(iSlabRail)
                    DirectCast(iDoorElement.Key.OpeningConfiguration.IntermediateItems(iSlabItem), SnRIntermediateRailParametric).IsInheritedFromContinuousRail = True
                    ' Registering the panel rail on the continuous rail is what lets
                    ' ClearContinuousRails find and unlink it later.
                    iDoorElement.Value.Item(iSlabRail).InheratingIntermediateRails.Add(DirectCast(iDoorElement.Key.OpeningConfiguration.IntermediateItems(iSlabItem), SnRIntermediateRailParametric))
                    DirectCast(iDoorElement.Key.OpeningConfiguration.IntermediateItems(iSlabItem), SnRIntermediateRailParametric).Recalculate()
                    iSlabItem += 1
                Else
                    iDoorElement.Key.OpeningConfiguration.IntermediateItemCount -= 1
                End If
            Next
            ' The opening is recalculated only after all its intermediate items are set.
            iDoorElement.Key.OpeningConfiguration.Recalculate()
        Next

#End Region 'Slab Recalculation

        Call OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)
    End Sub

    ''' <summary>
    ''' Only doors are drawn here, and only when DrawChildrenParametrics is set. Continuous rails
    ''' are not drawn by this method. oALLayers is passed ByRef straight through to each door.
    ''' </summary>
    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As System.Collections.ArrayList = Nothing) As System.Collections.ArrayList
        DrawMeLayers = New System.Collections.ArrayList

        'only do it if it's suppose to be drawn
        If DrawChildrenParametrics Then
            For Each oSnRDoor As StileAndRailDoor In oDoors
                DrawMeLayers.AddRange(oSnRDoor.DrawMeLayers(oALLayers))
            Next
        End If

    End Function

#Region "XML Serialization and Loading"

    ''' <summary>
    ''' Rails are written before doors, each as raw XML from its own serialization. Slab exclusions
    ''' are not written, so a reloaded rail starts linked to every slab.
    ''' </summary>
    Public Overrides Sub AppendCustomSerialization(ByVal Writer As System.Xml.XmlWriter, ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean)
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        'Write with the child doors
        Writer.WriteStartElement("ContinuousRails")
        For Each oSnRContinuousRail As SnRContinuousIntermediateRailParametric In oContinuousRails
            Writer.WriteRaw(oSnRContinuousRail.GetSerialization(ForStandard, ForHashCode))
        Next
        Writer.WriteEndElement()
        Writer.WriteStartElement("Doors")
        For Each oSnRDoor As StileAndRailDoor In oDoors
            Writer.WriteRaw(oSnRDoor.GetSerialization(ForStandard, ForHashCode))
        Next
        Writer.WriteEndElement()

    End Sub

    ''' <summary>
    ''' ParentDoorSystem is set before each child loads, so the child can reach this system while
    ''' loading. Each child's unprocessed text is appended to the result.
    ''' </summary>
    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, ByVal CheckPKUpdate As Boolean) As String
        Dim sNotProcessed As String = ""

        Select Case SourceNode.Name
            Case "Doors"
                For Each nChildNode As Xml.XmlNode In SourceNode.ChildNodes
                    Dim oNewDoor As New StileAndRailDoor
                    oNewDoor.ParentDoorSystem = Me
                    sNotProcessed = sNotProcessed & oNewDoor.LoadSerialization(nChildNode, CheckPKUpdate)
                    oDoors.Add(oNewDoor)
                Next
            Case "ContinuousRails"
                For Each nChildNode As Xml.XmlNode In SourceNode.ChildNodes
                    Dim oNewRail As New SnRContinuousIntermediateRailParametric
                    oNewRail.ParentDoorSystem = Me
                    sNotProcessed = sNotProcessed & oNewRail.LoadSerialization(nChildNode, CheckPKUpdate)
                    ' Matches AddContinuousRail by giving each loaded rail an empty exclusion
                    ' list, so GetLinkedSlabs and Recalculate find an entry for it.
                    oSlabExclusions.Add(oNewRail, New List(Of StileAndRailSlab))
                    oContinuousRails.Add(oNewRail)
                Next
            Case Else
                sNotProcessed = sNotProcessed & MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)
        End Select

        Return sNotProcessed
    End Function

#End Region 'XML Serialization and Loading

    ''' <summary>
    ''' Base results come first, then each door followed by its descendants, then each continuous
    ''' rail followed by its descendants. Descendants are included only when searching recursively.
    ''' </summary>
    Public Overrides Function GetChildADPs(ByVal SearchRecursively As Boolean) As AAdvacnedDrawingParametric()
        'Compile a list object for the results
        Dim oReturn As New List(Of AAdvacnedDrawingParametric)

        'Search the children (&recursively) for IADPs (will include sub-child doors)
        oReturn.AddRange(MyBase.GetChildADPs(SearchRecursively))

        'Add-in the child doors (and add-in sub children if searching recursively)
        For Each oDoor As StileAndRailDoor In oDoors
            oReturn.Add(oDoor)
            If SearchRecursively Then oReturn.AddRange(oDoor.GetChildADPs(SearchRecursively))
        Next

        'Add-in the continuous rails (and add-in sub children if searching recursively)
        For Each oSnRCntRail As SnRContinuousIntermediateRailParametric In oContinuousRails
            oReturn.Add(oSnRCntRail)
            If SearchRecursively Then oReturn.AddRange(oSnRCntRail.GetChildADPs(SearchRecursively))
        Next

        'Return the results
        Return oReturn.ToArray
    End Function

#End Region 'ADP Framework Elements

End Class
