' Builds a cross buck layout inside a parent shape: two diagonal rails, each RailThickness wide,
' crossing at the middle of the parent's bounding box, and four panels filling the quadrants the
' rails leave. Recalculate creates any missing rail or panel parametric on first use. It then
' draws each rail as a four-sided strip around one diagonal of the parent's bounding box, cuts the
' parent by the Alpha rail, and cuts each resulting piece by the Beta rail to get the panels. The
' six children live in private fields that Dispose, CopyFromExisting, AppendCustomSerialization,
' LoadCustomSerialization and GetChildADPs all visit in the same order: Alpha, Beta, then Q1 to
' Q4. Recalculate needs ParentParametric set; without it the children are left untouched and only
' OnRecalculated is called.
Imports System.Collections.Generic
Imports System
Imports ZALDETIA.Parametrics

''' <summary>
''' Special configuration parametric for cross buck flourescent sign bases
''' </summary>
''' <remarks></remarks>
Public Class CrossBuckConfigurationParametric
    Inherits SpecialConfigurationParametric

#Region "Child Parametrics"


#Region "Rails"
    ''' <summary>
    ''' AlphaRail
    ''' </summary>
    Public Property AlphaRail() As AAdvacnedDrawingParametric
        Get
            Return oAlphaRail
        End Get
        Set(ByVal value As AAdvacnedDrawingParametric)
            oAlphaRail = value
            OnPropertyChanged("AlphaRail")
        End Set
    End Property
    ''' <summary>
    ''' Stays Nothing until Recalculate runs with a parent, CopyFromExisting copies from a source
    ''' that has one, or an AlphaRail element is loaded. Recalculate builds it as a
    ''' GeneralShapeParametric around the StartX,StartY to opposite-corner diagonal.
    ''' </summary>
    Private oAlphaRail As AAdvacnedDrawingParametric = Nothing

    ''' <summary>
    ''' BetaRail
    ''' </summary>
    Public Property BetaRail() As AAdvacnedDrawingParametric
        Get
            Return oBetaRail
        End Get
        Set(ByVal value As AAdvacnedDrawingParametric)
            oBetaRail = value
            OnPropertyChanged("BetaRail")
        End Set
    End Property
    ''' <summary>
    ''' Built like the Alpha rail, but around the other diagonal, which runs from the bottom-left to
    ''' the top-right corner of the parent's box.
    ''' </summary>
    Private oBetaRail As AAdvacnedDrawingParametric = Nothing
#End Region

#Region "Cross Buck Panels"
    ''' <summary>
    ''' Q1 Panel
    ''' </summary>
    Public Property Q1Panel() As AAdvacnedDrawingParametric
        Get
            Return oQ1Panel
        End Get
        Set(ByVal value As AAdvacnedDrawingParametric)
            oQ1Panel = value
            OnPropertyChanged("Q1Panel")
        End Set
    End Property
    ''' <summary>
    ''' Receives the third piece (index 2) from the subdivision in Recalculate, not the first.
    ''' </summary>
    Private oQ1Panel As AAdvacnedDrawingParametric = Nothing

    ''' <summary>
    ''' Q2 Panel
    ''' </summary>
    Public Property Q2Panel() As AAdvacnedDrawingParametric
        Get
            Return oQ2Panel
        End Get
        Set(ByVal value As AAdvacnedDrawingParametric)
            oQ2Panel = value
            OnPropertyChanged("Q2Panel")
        End Set
    End Property
    ''' <summary>
    ''' Receives the first piece (index 0) from the subdivision in Recalculate.
    ''' </summary>
    Private oQ2Panel As AAdvacnedDrawingParametric = Nothing

    ''' <summary>
    ''' Q3 Panel
    ''' </summary>
    Public Property Q3Panel() As AAdvacnedDrawingParametric
        Get
            Return oQ3Panel
        End Get
        Set(ByVal value As AAdvacnedDrawingParametric)
            oQ3Panel = value
            OnPropertyChanged("Q3Panel")
        End Set
    End Property
    ''' <summary>
    ''' Receives the second piece (index 1) from the subdivision in Recalculate.
    ''' </summary>
    Private oQ3Panel As AAdvacnedDrawingParametric = Nothing

    ''' <summary>
    ''' Q4 Panel
    ''' </summary>
    Public Property Q4Panel() As AAdvacnedDrawingParametric
        Get
            Return oQ4Panel
        End Get
        Set(ByVal value As AAdvacnedDrawingParametric)
            oQ4Panel = value
            OnPropertyChanged("Q4Panel")
        End Set
    End Property
    ''' <summary>
    ''' Receives the fourth piece (index 3) from the subdivision in Recalculate.
    ''' </summary>
    Private oQ4Panel As AAdvacnedDrawingParametric = Nothing
#End Region
#End Region

#Region "Properties"
    ''' <summary>
    ''' Get/Set the thickness of the rails
    ''' </summary>
    Public Property RailThickness() As Double
        Get
            Return dRailThickness
        End Get
        Set(ByVal value As Double)
            dRailThickness = value
            OnPropertyChanged("RailThickness")
        End Set
    End Property
    ''' <summary>
    ''' Full rail width in drawing units. Recalculate offsets each side of a diagonal by half of it,
    ''' so the default 3 puts the rail edges 1.5 either side of the centreline.
    ''' </summary>
    Private dRailThickness As Double = 3
#End Region

#Region "Overrides/Overloads"
    ''' <summary>
    ''' Get the standard special type
    ''' </summary>
    Public Overrides ReadOnly Property StandardSpecialPanelType() As SpecialConfigurationParametric.StandardSpecialTypes
        Get
            Return StandardSpecialTypes.CrossBuck
        End Get
    End Property

    ''' <summary>
    ''' Dispose of this ADP
    ''' </summary>
    Public Overrides Sub Dispose()
        ' Base disposal runs first. Then each child that exists is disposed and its field is
        ' cleared, so a second Dispose skips those children.
        MyBase.Dispose()

        If Not IsNothing(oAlphaRail) Then
            oAlphaRail.Dispose()
            oAlphaRail = Nothing
        End If
        If Not IsNothing(oBetaRail) Then
            oBetaRail.Dispose()
            oBetaRail = Nothing
        End If
        If Not IsNothing(oQ1Panel) Then
            oQ1Panel.Dispose()
            oQ1Panel = Nothing
        End If
        If Not IsNothing(oQ2Panel) Then
            oQ2Panel.Dispose()
            oQ2Panel = Nothing
        End If
        If Not IsNothing(oQ3Panel) Then
            oQ3Panel.Dispose()
            oQ3Panel = Nothing
        End If
        If Not IsNothing(oQ4Panel) Then
            oQ4Panel.Dispose()
            oQ4Panel = Nothing
        End If

    End Sub

#End Region

#Region "Contructor"
    ''' <summary>
    ''' Default constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' The specifications object is built with this instance. The typed
        ' CalculationSpecifications property below stores it in the base property.
        CalculationSpecifications = New CrossBuckConfigurationCalculationSpecifications(Me)
    End Sub
#End Region

#Region "Recalculation"
    ''' <summary>
    ''' The master drawing function
    ''' </summary>
    ''' <param name="RecalculationSource">The ADP that originated this recalculation</param>
    ''' <param name="LastRecalculationSource">The ADP that last caused a recalculation (goes away after immediate recalc is finished</param>
    ''' <param name="RecalculationDirection">The direction this recalculation came from</param>
    Public Overrides Sub Recalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        ' Without a parent there is no outline to split, so the whole layout step is skipped and
        ' any existing children keep their earlier geometry.
        If Not IsNothing(ParentParametric) Then
            Dim oLine1 As New LineComponent  'top left - bottom right
            Dim oLine2 As New LineComponent  'top right - bottom left
            Dim oVector1 As New VectorComponent
            Dim oVector2 As New VectorComponent

            Dim oVector3 As New VectorComponent
            Dim oVector4 As New VectorComponent

            'Get Axes
            Dim oAxisPoints = ParentParametric.GetAllVerticies()


            'Offset the axes
            ParentParametric.GenerateOffsetShape(New OffsetSettings(0.1, 0.1, 0.1, 0.1))


            'First thing is to get the rails correctly
            Dim ptIntersection As New PointD
            Dim oBoundsIntersections As New List(Of IComponent)
            Dim lngIntersectionIndex As Long
            Dim oBoundsComponents As New List(Of IComponent)
            Dim oAxisEdge As New LineComponent

            Dim oParametrics As New List(Of AAdvacnedDrawingParametric)

            Dim oFill As AAdvacnedDrawingParametric = Nothing


            ' Each missing child is created with AutoCalculateShape switched off before it is
            ' reported once through OnSubParametricAdded. A child that was loaded or copied
            ' earlier is reused as is.
            If IsNothing(oAlphaRail) Then
                oAlphaRail = New GeneralShapeParametric
                oAlphaRail.AutoCalculateShape = False
                OnSubParametricAdded(Me, oAlphaRail)
            End If

            If IsNothing(oBetaRail) Then
                oBetaRail = New GeneralShapeParametric
                oBetaRail.AutoCalculateShape = False
                OnSubParametricAdded(Me, oBetaRail)
            End If

            If IsNothing(oQ1Panel) Then
                ' Panels are SnRGlassPanelParametric instances, the same type
                ' LoadCustomSerialization creates for the Q elements.
                oQ1Panel = New SnRGlassPanelParametric
                oQ1Panel.AutoCalculateShape = False
                OnSubParametricAdded(Me, oQ1Panel)
            End If

            If IsNothing(oQ2Panel) Then
                oQ2Panel = New SnRGlassPanelParametric
                oQ2Panel.AutoCalculateShape = False
                OnSubParametricAdded(Me, oQ2Panel)
            End If

            If IsNothing(oQ3Panel) Then
                oQ3Panel = New SnRGlassPanelParametric
                oQ3Panel.AutoCalculateShape = False
                OnSubParametricAdded(Me, oQ3Panel)
            End If

            If IsNothing(oQ4Panel) Then
                oQ4Panel = New SnRGlassPanelParametric
                oQ4Panel.AutoCalculateShape = False
                OnSubParametricAdded(Me, oQ4Panel)
            End If

            'First ID the rail edges

            oLine1.StartPoint = New PointD(ParentParametric.StartX, ParentParametric.StartY)
            ' Line1 runs from (StartX, StartY) to the opposite corner; for a box at (0,0) sized 40
            ' by 20 it goes from (0,0) to (40,20).
            oLine1.EndPoint = New PointD(ParentParametric.StartX + ParentParametric.Width, ParentParametric.StartY + ParentParametric.Height)

            ' Line2 is the other diagonal, from (0,20) to (40,0) in the same example.
            oLine2.StartPoint = New PointD(ParentParametric.StartX, ParentParametric.StartY + ParentParametric.Height)
            oLine2.EndPoint = New PointD(ParentParametric.StartX + ParentParametric.Width, ParentParametric.StartY)

            'Extend the lines to intersect easier
            oVector1.GenerateFromStartPointEndPoint(oLine1.StartPoint, oLine1.EndPoint)
            ' Each diagonal is lengthened by 100 at both ends along its own direction, so the rail
            ' strips reach past the parent outline before the fill step. In the 40 by 20 example,
            ' Line1 grows from about 44.7 long to about 244.7.
            oVector1.Magnitude = 100
            oLine1.EndPoint = oVector1.GetDestinationPoint(oLine1.EndPoint)
            ' Adding pi reverses the vector, so the same magnitude of 100 pushes the start point
            ' backwards.
            oVector1.Direction += Math.PI
            oLine1.StartPoint = oVector1.GetDestinationPoint(oLine1.StartPoint)

            ' The same vector object is regenerated for the second diagonal, so its magnitude has
            ' to be set to 100 again.
            oVector1.GenerateFromStartPointEndPoint(oLine2.StartPoint, oLine2.EndPoint)
            oVector1.Magnitude = 100
            oLine2.EndPoint = oVector1.GetDestinationPoint(oLine2.EndPoint)
            oVector1.Direction += Math.PI
            oLine2.StartPoint = oVector1.GetDestinationPoint(oLine2.StartPoint)

            ' Only the last point returned is kept. Two crossing diagonals give one point, the box
            ' centre, which is (20,10) in the example. If none is returned, ptIntersection stays
            ' the PointD created above.
            For Each pt In oLine1.GetIntersectionPoints(oLine2)
                ptIntersection = pt
            Next


            ' - Create rails
            '-Alpha
            oVector2.GenerateFromStartPointEndPoint(oLine1.StartPoint, oLine1.EndPoint)
            ' Vector2 is the half-thickness offset on one side of the diagonal (direction plus
            ' pi/2) and Vector3 the offset on the other side (minus pi/2). With thickness 3, the
            ' strip's long edges lie 1.5 either side of the centreline.
            oVector2.GenerateFromMagnitudeAndDirection(RailThickness / 2, oVector2.Direction + (Math.PI / 2))
            oVector3.GenerateFromStartPointEndPoint(oLine1.StartPoint, oLine1.EndPoint)
            oVector3.GenerateFromMagnitudeAndDirection(RailThickness / 2, oVector3.Direction - (Math.PI / 2))

            ''Update the shape's components
            oAlphaRail.Components.Clear()
            ' The four edges are traced in order: one long side from start to end, across the end,
            ' the other long side from end back to start, and across the start. This closes a
            ' rectangle around the extended diagonal.
            oAlphaRail.Components.Add(New LineComponent(oVector2.GetDestinationPoint(oLine1.StartPoint), oVector2.GetDestinationPoint(oLine1.EndPoint), False))
            oAlphaRail.Components.Add(New LineComponent(oVector2.GetDestinationPoint(oLine1.EndPoint), oVector3.GetDestinationPoint(oLine1.EndPoint), False))
            oAlphaRail.Components.Add(New LineComponent(oVector3.GetDestinationPoint(oLine1.EndPoint), oVector3.GetDestinationPoint(oLine1.StartPoint), False))
            oAlphaRail.Components.Add(New LineComponent(oVector3.GetDestinationPoint(oLine1.StartPoint), oVector2.GetDestinationPoint(oLine1.StartPoint), False))

            ' The reversed parent outline and the reversed rail edges together bound the region
            ' passed to GetFilledObject. The seed point is the diagonals' crossing, which lies
            ' inside the strip.
            oBoundsComponents = New List(Of IComponent)
            oBoundsComponents.AddRange(ParentParametric.GetReversedComponents)
            oBoundsComponents.AddRange(oAlphaRail.GetReversedComponents)

            oFill = oAlphaRail.GetFilledObject(oBoundsComponents.ToArray, ptIntersection)

            ' If no fill comes back, the rail keeps the unclipped strip components set above and
            ' is not recalculated here.
            If Not IsNothing(oFill) Then
                oAlphaRail.CopyFromExisting(oFill)
                ' The rail is recalculated with the caller's source and direction. The panels
                ' below are instead passed Me and FromParent.
                oAlphaRail.Recalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)
            End If

            '-Beta
            oVector2.GenerateFromStartPointEndPoint(oLine2.StartPoint, oLine2.EndPoint)
            oVector2.GenerateFromMagnitudeAndDirection(RailThickness / 2, oVector2.Direction + (Math.PI / 2))
            oVector3.GenerateFromStartPointEndPoint(oLine2.StartPoint, oLine2.EndPoint)
            oVector3.GenerateFromMagnitudeAndDirection(RailThickness / 2, oVector3.Direction - (Math.PI / 2))

            ''Update the shape's components
            oBetaRail.Components.Clear()
            oBetaRail.Components.Add(New LineComponent(oVector2.GetDestinationPoint(oLine2.StartPoint), oVector2.GetDestinationPoint(oLine2.EndPoint), False))
            oBetaRail.Components.Add(New LineComponent(oVector2.GetDestinationPoint(oLine2.EndPoint), oVector3.GetDestinationPoint(oLine2.EndPoint), False))
            oBetaRail.Components.Add(New LineComponent(oVector3.GetDestinationPoint(oLine2.EndPoint), oVector3.GetDestinationPoint(oLine2.StartPoint), False))
            oBetaRail.Components.Add(New LineComponent(oVector3.GetDestinationPoint(oLine2.StartPoint), oVector2.GetDestinationPoint(oLine2.StartPoint), False))

            oBoundsComponents = New List(Of IComponent)
            oBoundsComponents.AddRange(ParentParametric.GetReversedComponents)
            oBoundsComponents.AddRange(oBetaRail.GetReversedComponents)

            oFill = oBetaRail.GetFilledObject(oBoundsComponents.ToArray, ptIntersection)

            If Not IsNothing(oFill) Then
                oBetaRail.CopyFromExisting(oFill)
                oBetaRail.Recalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)
            End If

            '' Code Debug Area
            Dim oVert, oHor, oBoundaryLine As LineComponent
            Dim oIntersections As List(Of PointD)
            oVert = New LineComponent
            oHor = New LineComponent

            oBoundaryLine = New LineComponent
            oBoundaryLine.StartPoint = New PointD(ptIntersection.X, -100)
            oBoundaryLine.EndPoint = New PointD(ptIntersection.X, 100)
            oIntersections = oBoundaryLine.GetIntersectionPoints(oAlphaRail.Components.ToArray)
            If oIntersections.Count = 2 Then
                oVert.EndPoint = oIntersections(0)
                oVert.EndPoint = oIntersections(1)
            End If


            oBoundaryLine.StartPoint = New PointD(-100, ptIntersection.Y)
            oBoundaryLine.EndPoint = New PointD(100, ptIntersection.Y)
            oIntersections = oBoundaryLine.GetIntersectionPoints(oAlphaRail.Components.ToArray)
            If oIntersections.Count = 2 Then
                oHor.EndPoint = oIntersections(0)
                oHor.EndPoint = oIntersections(1)
            End If


            oBoundsComponents = New List(Of IComponent)
            oBoundsComponents.AddRange(ParentParametric.GetReversedComponents)

            oBoundsComponents.AddRange(oAlphaRail.Components)
            oBoundsComponents.AddRange(oBetaRail.Components)


            oParametrics = New List(Of AAdvacnedDrawingParametric)
            ' The parent is split along the Alpha rail, then each resulting piece is split along
            ' the Beta rail, each call passing 0.1 and a new empty point list. All final pieces
            ' are collected in the order they come back.
            For Each oFoundADP In ParentParametric.GetSubdividedADP(oAlphaRail, 0.1, New List(Of PointD))
                For Each oFoundADP2 In oFoundADP.GetSubdividedADP(oBetaRail, 0.1, New List(Of PointD))
                    oParametrics.Add(oFoundADP2)
                Next
            Next


            ' Only indices 0 to 3 are used, mapped in turn to Q2, Q3, Q1 and Q4. Extra pieces are
            ' ignored, and if fewer than four come back, the unmatched panels keep their previous
            ' geometry.
            For i = 0 To oParametrics.Count - 1
                Select Case i
                    Case 0
                        oQ2Panel.CopyFromExisting(oParametrics(i))
                        ' Passing Me as the last source with FromParent marks the panel's
                        ' recalculation as driven from this configuration rather than from the
                        ' original caller.
                        oQ2Panel.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
                    Case 1
                        oQ3Panel.CopyFromExisting(oParametrics(i))
                        oQ3Panel.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
                    Case 2
                        oQ1Panel.CopyFromExisting(oParametrics(i))
                        oQ1Panel.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
                    Case 3
                        oQ4Panel.CopyFromExisting(oParametrics(i))
                        oQ4Panel.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
                End Select
            Next

            ' The child list is rebuilt on every run in a fixed order, rails first and then Q1 to
            ' Q4, whichever subdivision piece each panel came from.
            ChildParametrics.Clear()

            ChildParametrics.Add(oAlphaRail)
            ChildParametrics.Add(oBetaRail)
            ChildParametrics.Add(oQ1Panel)
            ChildParametrics.Add(oQ2Panel)
            ChildParametrics.Add(oQ3Panel)
            ChildParametrics.Add(oQ4Panel)
        End If

        ' Called whether or not a parent was present, with the arguments exactly as received.
        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)
    End Sub
#End Region

#Region "CopyFromExisting/Clone"
    ''' <summary>
    ''' Copy settings from existing object
    ''' </summary>
    ''' <param name="SourceObject">Object to copy properties from</param>
    Public Overloads Sub CopyFromExisting(ByVal SourceObject As CrossBuckConfigurationParametric)
        'Copy base properties
        MyBase.CopyFromExisting(SourceObject)

        'Copy components
        If Not IsNothing(SourceObject.oAlphaRail) Then
            ' Each source child is replaced by its Clone instead of being shared. A child that is
            ' Nothing in the source clears the matching field here, so no earlier child survives
            ' the copy.
            oAlphaRail = SourceObject.oAlphaRail.Clone
        Else
            oAlphaRail = Nothing
        End If

        If Not IsNothing(SourceObject.oBetaRail) Then
            oBetaRail = SourceObject.oBetaRail.Clone
        Else
            oBetaRail = Nothing
        End If

        If Not IsNothing(SourceObject.oQ1Panel) Then
            oQ1Panel = SourceObject.oQ1Panel.Clone
        Else
            oQ1Panel = Nothing
        End If

        If Not IsNothing(SourceObject.oQ2Panel) Then
            oQ2Panel = SourceObject.oQ2Panel.Clone
        Else
            oQ2Panel = Nothing
        End If

        If Not IsNothing(SourceObject.oQ3Panel) Then
            oQ3Panel = SourceObject.oQ3Panel.Clone
        Else
            oQ3Panel = Nothing
        End If

        If Not IsNothing(SourceObject.oQ4Panel) Then
            oQ4Panel = SourceObject.oQ4Panel.Clone
        Else
            oQ4Panel = Nothing
        End If

    End Sub


    ''' <summary>
    ''' Clone this object by copying properties and sub paramters to a new object
    ''' </summary>
    ''' <returns></returns>
    Public Overloads Function Clone() As CrossBuckConfigurationParametric
        ' The new instance already holds its own specifications from the constructor before
        ' CopyFromExisting copies base properties and clones the children into it.
        Dim oToReturn As New CrossBuckConfigurationParametric

        oToReturn.CopyFromExisting(Me)

        Return oToReturn

    End Function
#End Region

#Region "Serialization Custom"

    ''' <summary>
    ''' Get/Set the calculation specifications for this adp
    ''' </summary>
    Public Overloads Property CalculationSpecifications() As CrossBuckConfigurationCalculationSpecifications
        Get
            ' Returns the base value as the cross buck specifications type; the constructor stores
            ' an object of that type there.
            Return MyBase.CalculationSpecifications
        End Get
        Set(ByVal NewValue As CrossBuckConfigurationCalculationSpecifications)
            MyBase.CalculationSpecifications = NewValue
        End Set
    End Property

    ''' <summary>
    ''' Serialize Child parametrics
    ''' </summary>
    ''' <param name="Writer">The XML writer stream being used to write this item</param>
    ''' <param name="ForStandard">Flag to indicate that this serialization is to be part of a standard description</param>
    ''' <param name="ForHashCode">Flag to indicate that this serialization is to be used to calculate a ADP Hashcode (not to be deserialized)</param>
    ''' <remarks></remarks>
    Public Overrides Sub AppendCustomSerialization(ByVal Writer As System.Xml.XmlWriter, ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean)
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        'Save components
        If Not IsNothing(oAlphaRail) Then
            ' Each existing child is written as an element named after its property, wrapping the
            ' child's own serialization as raw XML. Children that are Nothing produce no element,
            ' so they stay Nothing after a load.
            Writer.WriteStartElement("AlphaRail")
            Writer.WriteRaw(oAlphaRail.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If
        If Not IsNothing(oBetaRail) Then
            Writer.WriteStartElement("BetaRail")
            Writer.WriteRaw(oBetaRail.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If
        If Not IsNothing(oQ1Panel) Then
            Writer.WriteStartElement("Q1Panel")
            Writer.WriteRaw(oQ1Panel.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If
        If Not IsNothing(oQ2Panel) Then
            Writer.WriteStartElement("Q2Panel")
            Writer.WriteRaw(oQ2Panel.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If
        If Not IsNothing(oQ3Panel) Then
            Writer.WriteStartElement("Q3Panel")
            Writer.WriteRaw(oQ3Panel.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If
        If Not IsNothing(oQ4Panel) Then
            Writer.WriteStartElement("Q4Panel")
            Writer.WriteRaw(oQ4Panel.GetSerialization(ForStandard, ForHashCode))
            Writer.WriteEndElement()
        End If
        ' Written on every call, as a Value attribute produced by Double.ToString.
        Writer.WriteStartElement("RailThickness")
        Writer.WriteAttributeString("Value", dRailThickness.ToString)
        Writer.WriteEndElement()

    End Sub

    ''' <summary>
    ''' Load specific custom serialization, and pass actions not handled to base class
    ''' </summary>
    ''' <param name="SourceNode">XML node containing the serialization to be loaded</param>
    ''' <param name="FoundStandardValue">Any result from the standard value read</param>
    ''' <returns>True if load correctly</returns>
    ''' <remarks></remarks>
    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, ByVal CheckPKUpdate As Boolean) As String
        ' Whatever each LoadSerialization or the base call returns is appended to strAns and
        ' handed back to the caller.
        Dim strAns As String = ""
        Select Case SourceNode.Name
            Case "AlphaRail"
                Dim oToAdd As New GeneralShapeParametric
                ' The child is read from the element's first child node, which matches the single
                ' raw block that AppendCustomSerialization writes inside each element.
                strAns &= oToAdd.LoadSerialization(SourceNode.FirstChild, CheckPKUpdate)
                oAlphaRail = oToAdd
            Case "BetaRail"
                Dim oToAdd As New GeneralShapeParametric
                strAns &= oToAdd.LoadSerialization(SourceNode.FirstChild, CheckPKUpdate)
                oBetaRail = oToAdd
            Case "Q1Panel"
                Dim oToAdd As New SnRGlassPanelParametric
                strAns &= oToAdd.LoadSerialization(SourceNode.FirstChild, CheckPKUpdate)
                oQ1Panel = oToAdd
            Case "Q2Panel"
                Dim oToAdd As New SnRGlassPanelParametric
                strAns &= oToAdd.LoadSerialization(SourceNode.FirstChild, CheckPKUpdate)
                oQ2Panel = oToAdd
            Case "Q3Panel"
                Dim oToAdd As New SnRGlassPanelParametric
                strAns &= oToAdd.LoadSerialization(SourceNode.FirstChild, CheckPKUpdate)
                oQ3Panel = oToAdd
            Case "Q4Panel"
                Dim oToAdd As New SnRGlassPanelParametric
                strAns &= oToAdd.LoadSerialization(SourceNode.FirstChild, CheckPKUpdate)
                oQ4Panel = oToAdd
            Case "RailThickness"
                ' The thickness comes from FoundStandardValue, not from the node itself. An empty
                ' value leaves the current thickness, such as the default 3, and a non-numeric
                ' value makes Double.Parse throw.
                If FoundStandardValue.Length > 0 Then
                    dRailThickness = Double.Parse(FoundStandardValue)
                End If
            Case Else
                ' Any element name not handled above goes to the base class.
                strAns &= MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)
        End Select

        Return strAns

    End Function
#End Region

#Region "Child Parametric Support"
    ''' <summary>
    ''' Return The child ADPs for this ADP
    ''' </summary>
    ''' <param name="SearchRecursively">If true searches child parametrics of child parametrics</param>
    ''' <returns>Child PK parametrics</returns>
    Public Overrides Function GetChildADPs(ByVal SearchRecursively As Boolean) As AAdvacnedDrawingParametric()
        ' Starts from the base class's children, then adds each existing rail and panel in the
        ' fixed order. When SearchRecursively is true, each child is immediately followed by its
        ' own descendants.
        Dim oToReturn As New List(Of AAdvacnedDrawingParametric)(MyBase.GetChildADPs(SearchRecursively))
        'add alphaRail if exists
        If Not IsNothing(oAlphaRail) Then
            oToReturn.Add(oAlphaRail)
            If SearchRecursively Then
                oToReturn.AddRange(oAlphaRail.GetChildADPs(SearchRecursively))
            End If
        End If
        If Not IsNothing(oBetaRail) Then
            oToReturn.Add(oBetaRail)
            If SearchRecursively Then
                oToReturn.AddRange(oBetaRail.GetChildADPs(SearchRecursively))
            End If
        End If
        If Not IsNothing(oQ1Panel) Then
            oToReturn.Add(oQ1Panel)
            If SearchRecursively Then
                oToReturn.AddRange(oQ1Panel.GetChildADPs(SearchRecursively))
            End If
        End If
        If Not IsNothing(oQ2Panel) Then
            oToReturn.Add(oQ2Panel)
            If SearchRecursively Then
                oToReturn.AddRange(oQ2Panel.GetChildADPs(SearchRecursively))
            End If
        End If
        If Not IsNothing(oQ3Panel) Then
            oToReturn.Add(oQ3Panel)
            If SearchRecursively Then
                oToReturn.AddRange(oQ3Panel.GetChildADPs(SearchRecursively))
            End If
        End If
        If Not IsNothing(oQ4Panel) Then
            oToReturn.Add(oQ4Panel)
            If SearchRecursively Then
                oToReturn.AddRange(oQ4Panel.GetChildADPs(SearchRecursively))
            End If
        End If
        Return oToReturn.ToArray
    End Function
#End Region

End Class
