' RegionComponent models a filled region whose outline is a list of child line and arc components.
' It builds that list from render-control DrawRegion data, from raw region items or from another
' region, and turns it back into a DrawRegion for display with GeneratePrime. Flips, rotations,
' translations and matrix transforms are passed on to each child, and serialization writes a Color
' element followed by each child's own XML. Members that only make sense for a single segment
' (points, length, intersections, DXF and XAML paths) return Nothing, False or zero here.
Imports ZALDETIA.Controls.RenderControl.Primes
Imports System.Drawing.Drawing2D
Imports WeltaRia
Imports System.Xml
Imports System.Xml.XPath
Imports System.Text
Imports TormeVex

Public Class RegionComponent
    Inherits ASerializableADP
    Implements IComponent

    ''' <summary>
    ''' Identifier exposed through IComponent.ID; empty until assigned or copied by Copy.
    ''' </summary>
    Private strID As String = String.Empty
    ''' <summary>
    ''' Ordered child outline; the Components setter swaps this reference, so a caller that passes
    ''' in a list shares it with the region.
    ''' </summary>
    Private oComponents As New List(Of IComponent)
    ''' <summary>
    ''' Default white, which is also the ARGB given to children created before any other color is
    ''' set; GeneratePrime uses it for both fill and outline.
    ''' </summary>
    Private oFillColor As System.Drawing.Color = Color.White
    ''' <summary>
    ''' Set only by the CompSegment constructor, the property setter or Copy.
    ''' </summary>
    Private oComponentLocation As ComponentLocations
    ''' <summary>
    ''' Backing Boolean for the Object-typed KeepColorWhenSelected property.
    ''' </summary>
    Private bKeepColorWhenSelected As Boolean = False

    Public Sub New()
    End Sub

    Public Sub New(ByVal SourceCompSeg As CompSegment)
        Me.New
        Me.StartPoint = New PointD(SourceCompSeg.StartPoint.X, SourceCompSeg.StartPoint.Y)
        Me.EndPoint = New PointD(SourceCompSeg.EndPoint.X, SourceCompSeg.EndPoint.Y)
        ' Converts the segment's orientation to a location through LineComponent's shared helper;
        ' this is the only value this constructor gives the region.
        Me.ComponentLocation = LineComponent.GetComponentLocationFromCompSegOrientation(SourceCompSeg.Orientation)
    End Sub
    ''' <summary>
    ''' Constructor used to create a new instance from existing regionItems.
    ''' </summary>
    ''' <param name="newComponents">Arraylist of RegionItems from a Region tool.</param>
    Public Sub New(ByVal newComponents As ArrayList)
        Me.New
        ' Dispatch is on the exact runtime type, so a subclass of RegionLine or RegionArc falls to
        ' Case Else.
        For Each regionItem As Object In newComponents
            Select Case regionItem.GetType
                Case GetType(ZALDETIA.Controls.RenderControl.Primes.DrawRegion.RegionLine)
                    Dim rLine As ZALDETIA.Controls.RenderControl.Primes.DrawRegion.RegionLine = CType(regionItem, ZALDETIA.Controls.RenderControl.Primes.DrawRegion.RegionLine)
                    ' The new line carries the current FillColor, which is still the default white
                    ' in this constructor, so its ARGB is -1.
                    Dim lineComp As New LineComponent(New PointD(rLine.X1, rLine.Y1), New PointD(rLine.X2, rLine.Y2), Me.FillColor.ToArgb, False)
                    Me.Components.Add(lineComp)
                Case GetType(ZALDETIA.Controls.RenderControl.Primes.DrawRegion.RegionArc)
                    Dim rArc As ZALDETIA.Controls.RenderControl.Primes.DrawRegion.RegionArc = CType(regionItem, ZALDETIA.Controls.RenderControl.Primes.DrawRegion.RegionArc)
                    ' Radius, center, start angle and end angle are passed in this order to the
                    ' RadiusComponent constructor.
                    Dim arcComp As New RadiusComponent(rArc.Radius, New PointD(rArc.CenterX, rArc.CenterY), rArc.StartAngle, rArc.EndAngle, Me.FillColor.ToArgb)
                    Me.Components.Add(arcComp)
                Case Else
                    ' Any other item is added unchanged and must convert to IComponent; under late
                    ' binding an item that doesn't would raise InvalidCastException here.
                    Me.Components.Add(regionItem)
            End Select
        Next
    End Sub

    Public Sub New(ByVal newComponents As ArrayList, ByVal newColor As Integer)
        Me.New
        ' The color is set before the loop so every child built below carries newColor; for
        ' example &HFFFF0000 gives red lines and arcs.
        Me.FillColor = Color.FromArgb(newColor)
        For Each regionItem As Object In newComponents
            Select Case regionItem.GetType
                Case GetType(ZALDETIA.Controls.RenderControl.Primes.DrawRegion.RegionLine)
                    Dim rLine As ZALDETIA.Controls.RenderControl.Primes.DrawRegion.RegionLine = CType(regionItem, ZALDETIA.Controls.RenderControl.Primes.DrawRegion.RegionLine)
                    Dim lineComp As New LineComponent(New PointD(rLine.X1, rLine.Y1), New PointD(rLine.X2, rLine.Y2), Me.FillColor.ToArgb, False)
                    Me.Components.Add(lineComp)
                Case GetType(ZALDETIA.Controls.RenderControl.Primes.DrawRegion.RegionArc)
                    Dim rArc As ZALDETIA.Controls.RenderControl.Primes.DrawRegion.RegionArc = CType(regionItem, ZALDETIA.Controls.RenderControl.Primes.DrawRegion.RegionArc)
                    Dim arcComp As New RadiusComponent(rArc.Radius, New PointD(rArc.CenterX, rArc.CenterY), rArc.StartAngle, rArc.EndAngle, Me.FillColor.ToArgb)
                    Me.Components.Add(arcComp)
                Case Else
                    Me.Components.Add(regionItem)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Constructor used to create a new instance from existing regionItems.
    ''' </summary>
    ''' <param name="SourceDrawRegion">Filled DrawRegion from the Render Control.</param>
    Public Sub New(ByVal SourceDrawRegion As ZALDETIA.Controls.RenderControl.Primes.DrawRegion)
        Me.New
        Dim regionItem As ZALDETIA.Controls.RenderControl.Primes.DrawRegion.RegionItem
        ' Dispatch here is on the item's Type value rather than its runtime type, and items that
        ' are neither Line nor Arc are skipped.
        For Each regionItem In SourceDrawRegion.RegionItems
            Select Case regionItem.Type
                Case DrawRegion.RegionType.Line
                    Dim rLine As ZALDETIA.Controls.RenderControl.Primes.DrawRegion.RegionLine = CType(regionItem.Item, ZALDETIA.Controls.RenderControl.Primes.DrawRegion.RegionLine)
                    Dim lineComp As New LineComponent(New PointD(rLine.X1, rLine.Y1), New PointD(rLine.X2, rLine.Y2), Me.FillColor.ToArgb, False)
                    Me.Components.Add(lineComp)
                Case DrawRegion.RegionType.Arc
                    Dim rArc As ZALDETIA.Controls.RenderControl.Primes.DrawRegion.RegionArc = CType(regionItem.Item, ZALDETIA.Controls.RenderControl.Primes.DrawRegion.RegionArc)
                    Dim arcComp As New RadiusComponent(rArc.Radius, New PointD(rArc.CenterX, rArc.CenterY), rArc.StartAngle, rArc.EndAngle, Me.FillColor.ToArgb)
                    Me.Components.Add(arcComp)
            End Select
        Next
        ' The source fill is copied only after the loop, so the children built above keep the
        ' default white ARGB while the region itself takes the source fill.
        Me.FillColor = SourceDrawRegion.Fill
        KeepColorWhenSelected = SourceDrawRegion.KeepColorWhenSelected
    End Sub

    Public Sub New(ByVal SourceItem As RegionComponent)
        ' Field initializers have already created an empty list, so Clear has nothing to remove;
        ' ID and ComponentLocation are not copied by this constructor.
        Me.Components.Clear()
        ' Only Line and Radius children are copied, each through its own copy constructor;
        ' children of any other type are left out.
        For Each RegComponent As IComponent In SourceItem.Components
            Select Case RegComponent.ComponentType
                Case ComponentTypes.Line
                    Me.Components.Add(New LineComponent(DirectCast(RegComponent, LineComponent)))
                Case ComponentTypes.Radius
                    Me.Components.Add(New RadiusComponent(DirectCast(RegComponent, RadiusComponent)))
            End Select
        Next
        Me.FillColor = SourceItem.FillColor
        Me.KeepColorWhenSelected = SourceItem.KeepColorWhenSelected
    End Sub

    Public Property KeepColorWhenSelected As Object Implements IComponent.KeepColorWhenSelected
        Get
            Return bKeepColorWhenSelected
        End Get
        Set(value As Object)
            ' The value is implicitly converted to Boolean, so a value that cannot convert raises
            ' an exception.
            bKeepColorWhenSelected = value
        End Set
    End Property

    Public Property ComponentLocation As ComponentLocations Implements IComponent.ComponentLocation
        Get
            Return oComponentLocation
        End Get
        Set(value As ComponentLocations)
            oComponentLocation = value
        End Set
    End Property

    Public ReadOnly Property ComponentType As ComponentTypes Implements IComponent.ComponentType
        Get
            ' Always Region; Copy relies on this value before casting a source to RegionComponent.
            Return ComponentTypes.Region
        End Get
    End Property

    Public Sub FlipHorizontally(ReferencePoint As PointD) Implements IComponent.FlipHorizontally
        ' Every child is flipped in place about the same reference point, so the outline keeps its
        ' shape relative to that point.
        For Each oComp In Me.oComponents
            oComp.FlipHorizontally(ReferencePoint)
        Next
    End Sub

    Public Sub FlipVertically(ReferencePoint As PointD) Implements IComponent.FlipVertically
        For Each oComp In Me.oComponents
            oComp.FlipVertically(ReferencePoint)
        Next
    End Sub

    Public Function GenerateGeneralPrimeList() As ADrawItems() Implements IComponent.GenerateGeneralPrimeList
        ' Wraps the single DrawRegion in a one-element array.
        Return {Me.GeneratePrime}
    End Function

    Public Function GeneratePrime() As ZALDETIA.Controls.RenderControl.Primes.DrawRegion
        Dim oDraw As New ZALDETIA.Controls.RenderControl.Primes.DrawRegion()

        ' Lines and arcs are appended in list order; children of other types add nothing to the
        ' drawn region.
        For Each oComp As IComponent In Me.Components
            Select Case oComp.ComponentType
                Case ComponentTypes.Line
                    Dim sLine As LineComponent = DirectCast(oComp, LineComponent)
                    oDraw.AddLine(sLine.StartX, sLine.StartY, sLine.EndX, sLine.EndY)
                Case ComponentTypes.Radius
                    Dim sRad As RadiusComponent = DirectCast(oComp, RadiusComponent)
                    ' The arc takes the X and Y of the radius component's BrabeRen, followed by
                    ' the radius and both angles.
                    oDraw.AddArc(sRad.BrabeRen.X, sRad.BrabeRen.Y, sRad.Radius, sRad.StartAngle, sRad.EndAngle)
            End Select
        Next

        oDraw.Fill = Me.FillColor
        oDraw.FillPrime = PrimeFill.Fill
        ' Outline and fill use the same color, so the region draws as one solid shape.
        oDraw.LineColor = Me.FillColor
        oDraw.KeepColorWhenSelected = Me.KeepColorWhenSelected
        Return oDraw
    End Function

    Public Function GenerateSegment() As ISegment Implements IComponent.GenerateSegment
        ' A region has no single segment, so callers must handle Nothing.
        Return Nothing
    End Function

    Public Function GetAllPoints() As List(Of PointD) Implements IComponent.GetAllPoints
        Dim oPoints As New List(Of PointD)
        For Each oComp As IComponent In Me.Components
            ' Child point lists are concatenated without removing duplicates, so a point returned
            ' by two children appears twice.
            oPoints.AddRange(oComp.GetAllPoints())
        Next
        Return oPoints
    End Function

    Public Function GetFacing() As FacingTypes Implements IComponent.GetFacing
        Return FacingTypes.None
    End Function

    Public Function GetIntersectionPoints(ByVal CompairComponent As IComponent) As List(Of PointD) Implements IComponent.GetIntersectionPoints
        ' Intersections are not computed for regions; the result is Nothing, not an empty list.
        Return Nothing
    End Function

    Public Function GetIntersectionPoints(ByVal CompairComponents() As IComponent) As List(Of PointD) Implements IComponent.GetIntersectionPoints
        Return Nothing
    End Function

    Public Function GetPerpendicularNormalComponent(ByVal Magnitude As Double, ByVal Offset As Double) As LineComponent Implements IComponent.GetPerpendicularNormalComponent
        Return Nothing
    End Function

    Overloads Function GetTransformedComponent(ByVal ConversionMatrix As Matrix) As IComponent Implements IComponent.GetTransformedComponent
        ' Delegates with FlipMatrix set to False.
        Return Me.GetTransformedComponent(ConversionMatrix, False)
    End Function

    Overloads Function GetTransformedComponent(ByVal ConversionMatrix As Matrix, ByVal FlipMatrix As Boolean) As IComponent Implements IComponent.GetTransformedComponent
        ' The copy constructor carries over color and the selection flag, then the next line
        ' replaces its deep-copied children with a fresh list.
        Dim sRetRegion As New RegionComponent(Me)
        sRetRegion.Components = New List(Of IComponent)
        For Each oComp In Me.Components
            ' Each transformed child is added in original order, so GeneratePrime on the result
            ' draws the outline in the same sequence; this region's own list is not changed.
            sRetRegion.Components.Add(oComp.GetTransformedComponent(ConversionMatrix, FlipMatrix))
        Next
        Return sRetRegion
    End Function

    Public Property ID As String Implements IComponent.ID
        Get
            Return Me.strID
        End Get
        Set(ByVal value As String)
            Me.strID = value
        End Set
    End Property

    Public Property FillColor As System.Drawing.Color
        Get
            Return Me.oFillColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            Me.oFillColor = value
        End Set
    End Property

    Public Property Components As List(Of IComponent)
        Get
            Return Me.oComponents
        End Get
        Set(ByVal value As List(Of IComponent))
            Me.oComponents = value
        End Set
    End Property

    Public Function IsPointOnLine(ByVal SourcePoint As PointD) As Boolean Implements IComponent.IsPointOnLine
        ' A region never reports a point as on its line.
        Return False
    End Function

    Public ReadOnly Property Length As Double Implements IComponent.Length
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property MidPoint As PointD Implements IComponent.MidPoint
        Get
            Return Nothing
        End Get
    End Property

    Public Sub Rotate(PivotPoint As PointD, Radians As Double) Implements IComponent.Rotate
        For Each oComp As IComponent In Me.Components
            oComp.Rotate(PivotPoint, Radians)
        Next
    End Sub

    Public Property StartPoint As PointD Implements IComponent.StartPoint
        Get
            ' A region has no single start or end point: reads return Nothing and writes store
            ' nothing.
            Return Nothing
        End Get
        Set(value As PointD)

        End Set
    End Property
    Public Property EndPoint As PointD Implements IComponent.EndPoint
        Get
            Return Nothing
        End Get
        Set(value As PointD)

        End Set
    End Property

    Public Sub Translate(Referencepoint As PointD, DestinationPoint As PointD) Implements IComponent.Translate
        For Each oComp As IComponent In Me.Components
            ' Every child moves by the same reference-to-destination pair, so the region moves
            ' rigidly.
            oComp.Translate(Referencepoint, DestinationPoint)
        Next
    End Sub
    ''' <summary>
    ''' Serializing a component.
    ''' </summary>
    ''' <returns>Components serialization string.</returns>
    Overrides Function GetSerialization(ForStandard As Boolean, ForHashCode As Boolean) As String Implements IComponent.GetSerialization
        Dim builder As New StringBuilder
        ' Output goes into the StringBuilder using the shared writer settings from
        ' XmlSettingHelper.
        Dim xmlW As XmlWriter = XmlWriter.Create(builder, XmlSettingHelper.GetSettings)

        xmlW.WriteStartElement("RegionComponent")

        xmlW.WriteStartElement("Color", Nothing)
        ' Color is stored as a signed ARGB integer; opaque white, for example, is written as -1.
        xmlW.WriteAttributeString("Value", Me.FillColor.ToArgb.ToString)
        xmlW.WriteEndElement()

        For Each cmp As IComponent In Me.Components
            ' Each child's XML is inserted raw without escaping, so it must already be a
            ' well-formed element such as LineComponent or RadiusComponent, matching what
            ' LoadSerialization reads back.
            xmlW.WriteRaw(cmp.GetSerialization(ForStandard, ForHashCode))
        Next

        xmlW.WriteEndElement()
        ' Flush and Close must run before the builder is read, or buffered output would be missing
        ' from the result.
        xmlW.Flush()
        xmlW.Close()

        Return builder.ToString
    End Function
    ''' <summary>
    ''' Loading the components from a XML string.
    ''' </summary>
    Overrides Function LoadSerialization(ADPSerialization As String, CheckPKUpdate As Boolean) As String
        Dim objDoc As New XmlDocument
        ' Parses the whole string and hands the root element to the node overload, so malformed
        ' XML throws from LoadXml.
        objDoc.LoadXml(ADPSerialization)
        Return Me.LoadSerialization(objDoc.DocumentElement, CheckPKUpdate)
    End Function
    ''' <summary>
    ''' Loading the components from a XML node.
    ''' </summary>
    ''' <param name="CheckPKUpdate">Indicates of the instance should compare properties for Enum names changed.</param>
    Overrides Function LoadSerialization(ADPNode As XmlNode, CheckPKUpdate As Boolean) As String
        Dim strResults As String = ""
        ' A node with any other name is ignored, leaving the instance unchanged and returning an
        ' empty string.
        If ADPNode.Name = "RegionComponent" Then
            For Each objNode As XmlNode In ADPNode.ChildNodes
                Dim strValue As String = ""
                ' Children without a Value attribute keep an empty strValue; only Color uses it.
                If Not IsNothing(objNode.Attributes.Item("Value")) Then
                    strValue = objNode.Attributes.Item("Value").Value
                End If
                Select Case objNode.Name
                    Case "Color"
                        ' CInt of the stored ARGB text; a Color element with no Value attribute
                        ' gives an empty string, which CInt cannot convert.
                        Me.FillColor = System.Drawing.Color.FromArgb(CInt(strValue))
                    Case "LineComponent"
                        Dim LineS As New LineComponent()
                        LineS.LoadSerialization(objNode, CheckPKUpdate)
                        ' Loaded children are appended, not substituted, so loading into a region
                        ' that already has children keeps the old ones as well.
                        Me.Components.Add(LineS)
                    Case "RadiusComponent"
                        Dim RadS As New RadiusComponent()
                        RadS.LoadSerialization(objNode, CheckPKUpdate)
                        Me.Components.Add(RadS)
                End Select
            Next
        End If
        ' Always returns an empty string; the results returned by child loads are not collected.
        Return strResults
    End Function
    ''' <summary>
    ''' Copy values to this instance from the Source instance provided.  Return false if unsuccessful
    ''' </summary>
    ''' <param name="SourceComponent">The component instance to copy from</param>
    ''' <returns>Boolean indicating if successfull or not</returns>
    Function Copy(SourceComponent As IComponent) As Boolean Implements IComponent.Copy
        Dim bolRetVal As Boolean = False

        ' ID and location are copied from any component type, so a non-region source changes these
        ' two values even though Copy returns False.
        Me.ID = SourceComponent.ID
        Me.ComponentLocation = SourceComponent.ComponentLocation
        If SourceComponent.ComponentType = ComponentTypes.Region Then
            Dim oRegion As RegionComponent = DirectCast(SourceComponent, RegionComponent)
            Me.FillColor = oRegion.FillColor
            Me.KeepColorWhenSelected = oRegion.KeepColorWhenSelected
            ' Existing children are cleared and Line and Radius children are deep-copied; children
            ' of other types are not carried over.
            Me.Components.Clear()
            For Each RegComponent As IComponent In oRegion.Components
                Select Case RegComponent.ComponentType
                    Case ComponentTypes.Line
                        Me.Components.Add(New LineComponent(DirectCast(RegComponent, LineComponent)))
                    Case ComponentTypes.Radius
                        Me.Components.Add(New RadiusComponent(DirectCast(RegComponent, RadiusComponent)))
                End Select
            Next
            bolRetVal = True
        End If

        Return bolRetVal
    End Function

    Public Function UpdateStartPoint(NewPoint As PointD) As Boolean Implements IComponent.UpdateStartPoint
        ' Region endpoints cannot be moved, so both update methods report False.
        Return False
    End Function

    Public Function UpdateEndPoint(NewPont As PointD) As Boolean Implements IComponent.UpdateEndPoint
        Return False
    End Function

    Public Function GetDXFPathString(LayerName As String) As String Implements IComponent.GetDXFPathString
        ' No DXF path is produced for a region; the result is Nothing.
        Return Nothing
    End Function

    Public Function GetXAMLPathString() As String Implements IComponent.GetXAMLPathString
        ' No XAML path is produced for a region; the result is Nothing.
        Return Nothing
    End Function

End Class
