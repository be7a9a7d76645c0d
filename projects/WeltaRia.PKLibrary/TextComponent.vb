' Represents a single piece of drawing text, such as a dimension label, as an IComponent that
' keeps one anchor point, a string, an angle in whole degrees, a size and a colour. It can be
' built from segments, render primes or another TextComponent, and turned back into a DrawText
' prime for display. It can also be written out as a DXF TEXT entity, a XAML move command or an
' XML fragment that LoadSerialization reads back. Most of the geometric IComponent members do
' nothing or return Nothing, because text has no end point or length.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Drawing
Imports System.Drawing.Drawing2D

''' <summary>
''' Defines Text Components used for dimension lines and texts
''' </summary>
''' <remarks>CAUTION: TextComponents are also used to define the FormList FieldRange keywords which can contain commas. Therefore you should NOT SET up
''' CDATA values for TextComponent since cdata value either have a comma or semicolon causing seriailization errors!!</remarks>
Public Class TextComponent
	Inherits WeltaRia.ASerializableADP
	Implements IComponent

	''' <summary>
	''' Passed to the DrawText constructor in GeneratePrime as the font face; copied by the copy
	''' constructor and Copy, but not written by GetSerialization.
	''' </summary>
	Public DefaultPrimeFace As String = "Courier New" 'this is used when generating the TEXT primes
	Public DefaultPrimeStyle As Int32 = 0 'this is used when generating the TEXT primes
	Private strID As String = String.Empty
	Private oStartPoint As PointD
	Private strText As String = String.Empty
	Private iAngle As Int32 = 0
	Private sSize As Single = 0.1
	Private oColor As Color = Color.White
	Private oComponentLocation As ComponentLocations
	Private bKeepColorWhenSelected As Boolean = True

	Public Sub New()
		MyBase.New()
	End Sub
	Public Sub New(ByVal NewStartPoint As PointD, ByVal NewComponentLocation As ComponentLocations)
		Me.New()
		Me.StartPoint = NewStartPoint
		Me.ComponentLocation = NewComponentLocation
	End Sub
	''' <summary>
	''' Build TextComponent from CompSegment used for dimensions and textss
	''' </summary>
	''' <param name="SourceCompSeg"></param>
	''' <remarks>The StartPoint is already reset so it can be used for dimensions meaning the offset is already subtracted</remarks>
	Public Sub New(ByVal SourceCompSeg As CompSegment)
		Me.New()
		' A new PointD is built from the segment's X and Y, so later moves of this text do not
		' change the segment's point.
		Me.StartPoint = New PointD(SourceCompSeg.StartPoint.X, SourceCompSeg.StartPoint.Y)
		Me.ComponentLocation = LineComponent.GetComponentLocationFromCompSegOrientation(SourceCompSeg.Orientation)
	End Sub
	Public Sub New(ByVal NewStartPoint As PointD, ByVal NewText As String, ByVal NewAngle As Int32, ByVal NewSize As Single)
		Me.New()
		Me.StartPoint = NewStartPoint
		Me.Text = NewText
		Me.Angle = NewAngle
		Me.Size = NewSize
	End Sub
	''' <summary>
	''' NewColor is read as a packed ARGB integer, so &amp;HFFFF0000 gives opaque red and 0 gives
	''' fully transparent black.
	''' </summary>
	Public Sub New(ByVal NewStartPoint As PointD, ByVal NewText As String, ByVal NewAngle As Int32, ByVal NewSize As Single, ByVal NewColor As Int32)
		Me.New()
		Me.StartPoint = NewStartPoint
		Me.Text = NewText
		Me.Angle = NewAngle
		Me.Size = NewSize
		Me.Color = Color.FromArgb(NewColor)
	End Sub

	Public Sub New(ByVal SourceDrawText As ZALDETIA.Controls.RenderControl.Primes.DrawText)
		Me.New()
		Me.StartPoint = New PointD(SourceDrawText.X1, SourceDrawText.Y1)
		Me.Text = SourceDrawText.TextToDraw
		Me.Angle = SourceDrawText.Angle
		Me.Size = SourceDrawText.Size
		Me.Color = SourceDrawText.FontColor
		Me.KeepColorWhenSelected = SourceDrawText.KeepColorWhenSelected
	End Sub

	Public Sub New(ByVal SourceDrawDimensionLine As ZALDETIA.Controls.RenderControl.Primes.DrawDimensionLine)
		Me.New()
		' The anchor is moved down and left by the dimension size on both axes, e.g. X1=10, Y1=5,
		' Size=0.1 gives (9.9, 4.9).
		Me.StartPoint = New PointD(SourceDrawDimensionLine.X1 - SourceDrawDimensionLine.Size, SourceDrawDimensionLine.Y1 - SourceDrawDimensionLine.Size)
		Me.Text = SourceDrawDimensionLine.DimensionText
		' Math.Atan2 returns radians between -π and π, converted here to whole degrees, so a
		' horizontal line gives 0. A zero-length line gives 0.
		Me.Angle = CInt(Math.Atan2(SourceDrawDimensionLine.Y2 - SourceDrawDimensionLine.Y1, SourceDrawDimensionLine.X2 - SourceDrawDimensionLine.X1) * 180.0 / Math.PI)
		Me.Size = SourceDrawDimensionLine.Size
		Me.Color = SourceDrawDimensionLine.FontColor
	End Sub

	''' <summary>
	''' Copies the backing fields directly, including ID, so the new component matches the source in
	''' everything shown here; GetTransformedComponent relies on this and then replaces only the
	''' start point.
	''' </summary>
	Public Sub New(ByVal SourceItem As TextComponent)
		Me.New()
		'Copy all values
		Me.DefaultPrimeFace = SourceItem.DefaultPrimeFace
		Me.DefaultPrimeStyle = SourceItem.DefaultPrimeStyle
		Me.oStartPoint = SourceItem.oStartPoint
		Me.oComponentLocation = SourceItem.ComponentLocation
		Me.strID = SourceItem.strID
		Me.strText = SourceItem.strText
		Me.iAngle = SourceItem.iAngle
		Me.sSize = SourceItem.sSize
		Me.oColor = SourceItem.Color
		Me.KeepColorWhenSelected = SourceItem.KeepColorWhenSelected
	End Sub

	''' <summary>
	''' Typed as Object to satisfy IComponent; the getter hands back the stored Boolean boxed.
	''' </summary>
	Public Property KeepColorWhenSelected As Object Implements IComponent.KeepColorWhenSelected
		Get
			Return bKeepColorWhenSelected
		End Get
		Set(ByVal value As Object)
			' CBool accepts Booleans, numbers and strings such as "True"; other values raise
			' InvalidCastException and leave the old value in place.
			bKeepColorWhenSelected = CBool(value)
		End Set
	End Property

#Region " IComponent Implementations "

#Region " Properties "
	Public Property ComponentLocation() As ComponentLocations Implements IComponent.ComponentLocation
		Get
			Return oComponentLocation
		End Get
		Set(ByVal value As ComponentLocations)
			oComponentLocation = value
		End Set
	End Property
	Public ReadOnly Property ComponentType() As ComponentTypes Implements IComponent.ComponentType
		Get
			Return ComponentTypes.Text
		End Get
	End Property

	Public Property EndPoint() As PointD Implements IComponent.EndPoint
		Get
			' Text has only an anchor, so there is no end point to report.
			Return Nothing
		End Get
		Set(ByVal value As PointD)
			' Any code that sets EndPoint on every component in a list will throw here when it
			' reaches a TextComponent.
			Throw New NotSupportedException("TextComponent does not support setting EndPoint")
		End Set
	End Property
#End Region 'Properties
#Region " Mehtods "
	<Obsolete("Not used for TextComponent")> _
	Public Sub FlipHorizontally(ByVal ReferencePoint As PointD) Implements IComponent.FlipHorizontally
	End Sub
	<Obsolete("Not used for TextComponent")> _
	Public Sub FlipVertically(ByVal ReferencePoint As PointD) Implements IComponent.FlipVertically
	End Sub

	Public Function GenerateGeneralPrimeList() As ZALDETIA.Controls.RenderControl.Primes.ADrawItems() Implements IComponent.GenerateGeneralPrimeList
		' Text always yields exactly one prime, so the array has length one.
		Return (New ZALDETIA.Controls.RenderControl.Primes.ADrawItems() {Me.GeneratePrime()})
	End Function
	Public Function GeneratePrime() As ZALDETIA.Controls.RenderControl.Primes.DrawText
		Dim oDrawText As ZALDETIA.Controls.RenderControl.Primes.DrawText
		' The prime is drawn Size units left and below the anchor, e.g. anchor (10, 5) with Size
		' 0.1 draws at (9.9, 4.9).
		oDrawText = New ZALDETIA.Controls.RenderControl.Primes.DrawText(CSng(StartPoint.X - Me.Size), CSng(StartPoint.Y - Me.Size), Me.Size, Me.Color, Me.Text, DefaultPrimeFace, 0, DefaultPrimeStyle)
		oDrawText.ScaleSize = True
		oDrawText.RotateAtCorner = False
		oDrawText.Angle = Me.Angle
		' For rotated text X1 moves left by another Size, so the example above ends at X1 = 9.8;
		' an angle of 0 keeps 9.9.
		If oDrawText.Angle <> 0 Then
			oDrawText.X1 -= Me.Size 'this adjustment is to counter the Angle!=0 which RotateText uses
		End If
		oDrawText.KeepColorWhenSelected = CBool(Me.KeepColorWhenSelected)
		Return oDrawText
	End Function
	Public Function GenerateSegment() As ISegment Implements IComponent.GenerateSegment
		Return Nothing
	End Function
	Public Function GetAllPoints() As System.Collections.Generic.List(Of PointD) Implements IComponent.GetAllPoints
		Dim oPoints As New Generic.List(Of PointD)
		' The anchor is the only point, so the list always holds one entry.
		oPoints.Add(Me.StartPoint)
		Return oPoints
	End Function
	Public Function GetFacing() As FacingTypes Implements IComponent.GetFacing
		Return FacingTypes.Parallel
	End Function
	<Obsolete("Not used for TextComponent")> _
	Public Function GetIntersectionPoints(ByVal CompairComponent As IComponent) As System.Collections.Generic.List(Of PointD) Implements IComponent.GetIntersectionPoints
		Return Nothing
	End Function
	<Obsolete("Not used for TextComponent")> _
	Public Function GetIntersectionPoints(ByVal CompairComponents() As IComponent) As System.Collections.Generic.List(Of PointD) Implements IComponent.GetIntersectionPoints
		Return Nothing
	End Function
	Public Function GetPerpendicularNormalComponent(ByVal Magnitude As Double, ByVal Offset As Double) As LineComponent Implements IComponent.GetPerpendicularNormalComponent
		Return Nothing
	End Function
	Public Function GetTransformedComponent(ByVal ConversionMatrix As Drawing2D.Matrix) As IComponent Implements IComponent.GetTransformedComponent
		Return GetTransformedComponent(ConversionMatrix, False)
	End Function
	''' <summary>
	''' Only the anchor goes through the matrix, so a translation by (5, 0) moves (1, 2) to (6, 2),
	''' but Angle and Size stay as they were under rotating or scaling matrices, and FlipMatrix has
	''' no effect.
	''' </summary>
	Public Function GetTransformedComponent(ByVal ConversionMatrix As Drawing2D.Matrix, ByVal FlipMatrix As Boolean) As IComponent Implements IComponent.GetTransformedComponent
		Dim oText As New TextComponent(Me)
		Dim oPointFs() As PointF
		' The matrix works on PointF, so the coordinates pass through single precision before
		' being stored back in a PointD.
		oPointFs = New PointF() {Me.StartPoint.GeneratePointF} 'new points
		ConversionMatrix.TransformPoints(oPointFs) 'translate points
		oText.StartPoint = New PointD(oPointFs(0))
		Return oText
	End Function

	Public Property ID() As String Implements IComponent.ID
		Get
			Return Me.strID
		End Get
		Set(ByVal value As String)
			Me.strID = value
		End Set
	End Property
	Public Property Text() As String
		Get
			Return Me.strText
		End Get
		Set(ByVal value As String)
			Me.strText = value
		End Set
	End Property
	Public Property Angle() As Int32
		Get
			Return Me.iAngle
		End Get
		Set(ByVal value As Int32)
			Me.iAngle = value
		End Set
	End Property
	Public Property Size() As Single
		Get
			Return Me.sSize
		End Get
		Set(ByVal value As Single)
			Me.sSize = value
		End Set
	End Property
	Public Property Color() As Drawing.Color
		Get
			Return oColor
		End Get
		Set(ByVal value As Drawing.Color)
			Me.oColor = value
		End Set
	End Property


	<Obsolete("Not used for TextComponent")> _
	Public Function IsPointOnLine(ByVal SourcePoint As PointD) As Boolean Implements IComponent.IsPointOnLine
		Return False
	End Function
	Public ReadOnly Property Length() As Double Implements IComponent.Length
		Get
			' Returning Nothing from a Double property yields 0.0.
			Return Nothing
		End Get
	End Property
	Public ReadOnly Property MidPoint() As PointD Implements IComponent.MidPoint
		Get
			Return Nothing
		End Get
	End Property
	<Obsolete("Not used for TextComponent")> _
	Public Sub Rotate(ByVal PivotPoint As PointD, ByVal Radians As Double) Implements IComponent.Rotate
	End Sub
	Public Property StartPoint() As PointD Implements IComponent.StartPoint
		Get
			Return Me.oStartPoint
		End Get
		Set(ByVal value As PointD)
			Me.oStartPoint = value
		End Set
	End Property
	''' <summary>
	''' The body is empty, so calling this leaves the text where it is; moving it goes through
	''' UpdateStartPoint, StartPoint or GetTransformedComponent.
	''' </summary>
	Public Sub Translate(ByVal Referencepoint As PointD, ByVal DestinationPoint As PointD) Implements IComponent.Translate
	End Sub
	Public Function Copy(ByVal SourceComponent As IComponent) As Boolean Implements IComponent.Copy
		Dim bReturnValue As Boolean = False
		' ID and ComponentLocation are taken from any component, even when the rest is skipped and
		' False is returned.
		Me.ID = SourceComponent.ID
		Me.ComponentLocation = SourceComponent.ComponentLocation
		' Only when the source reports the Text type are the text fields copied and True returned;
		' for any other type this component keeps its own point, text and style.
		If SourceComponent.ComponentType = ComponentTypes.Text Then
			Dim oTextComponent As TextComponent
			oTextComponent = CType(SourceComponent, TextComponent)
			Me.DefaultPrimeFace = oTextComponent.DefaultPrimeFace
			Me.DefaultPrimeStyle = oTextComponent.DefaultPrimeStyle
			Me.StartPoint = oTextComponent.StartPoint
			Me.Text = oTextComponent.Text
			Me.Angle = oTextComponent.Angle
			Me.Size = oTextComponent.Size
			Me.Color = oTextComponent.Color
			Me.KeepColorWhenSelected = oTextComponent.KeepColorWhenSelected
			bReturnValue = True
		End If
		Return bReturnValue
	End Function
	Public Function UpdateStartPoint(ByVal NewPoint As PointD) As Boolean Implements IComponent.UpdateStartPoint
		Me.StartPoint = NewPoint
		Return True
	End Function
	<Obsolete("Not used for TextComponent")> _
	Public Function UpdateEndPoint(ByVal NewPont As PointD) As Boolean Implements IComponent.UpdateEndPoint
		Return False
	End Function

	''' <summary>
	''' Generates the Path String for this LineSement
	''' </summary>
	''' <returns>The Path String for this LineSegment</returns>
	''' <remarks></remarks>
	Public Function GetDXFPathString(ByVal LayerName As String) As String Implements IComponent.GetDXFPathString
		Dim strPathString As String
		Dim ColorStr As String
		ColorStr = ZALDETIA.Controls.RenderControl.Primes.MyUtility.Color2ACI(Me.Color)
		' Writes DXF group-code pairs: 0 names the entity as TEXT, 8 gives the layer, 62 the ACI
		' colour number from Color2ACI, and 100 the subclass markers.
		strPathString = "  0" & vbCrLf & "TEXT" & vbCrLf & "100" & vbCrLf & "AcDbEntity" & vbCrLf & "  8" & vbCrLf & LayerName & vbCrLf & " 62" + vbCrLf + ColorStr + vbCrLf + "100" & vbCrLf & "AcDbText" & vbCrLf
		' Group codes 10 and 20 hold the anchor X and Y, 50 the angle in degrees, 40 the height
		' and 1 the string; the invariant culture keeps the decimal point, so a size of 0.1 is
		' written as 0.1 and not 0,1.
		strPathString += " 10" & vbCrLf & Me.StartPoint.X.ToString(System.Globalization.CultureInfo.InvariantCulture) & vbCrLf & " 20" & vbCrLf & Me.StartPoint.Y.ToString(System.Globalization.CultureInfo.InvariantCulture) & vbCrLf & " 50" & vbCrLf & Me.Angle.ToString(System.Globalization.CultureInfo.InvariantCulture) & vbCrLf & " 40" & vbCrLf & Me.Size.ToString(System.Globalization.CultureInfo.InvariantCulture) & vbCrLf & " 1" & vbCrLf & Me.Text.ToString(System.Globalization.CultureInfo.InvariantCulture) & vbCrLf
		Return strPathString
	End Function

	Public Function GetXAMLPathString() As String Implements IComponent.GetXAMLPathString
		Dim strPathString As String
		' Emits only a move command with Y negated and three decimals, e.g. anchor (1.5, 2) gives
		' "M 1.500,-2.000 ", so no visible stroke comes from text.
		strPathString = "M " & Me.StartPoint.X.ToString("F3", System.Globalization.CultureInfo.InvariantCulture) & "," & (Me.StartPoint.Y * -1).ToString("F3", System.Globalization.CultureInfo.InvariantCulture) & " "
		Return strPathString
	End Function

#End Region 'Methods

#End Region '(IComponent)

#Region " ASerializableRO Implementations "

	''' <summary>
	''' The output is the same whatever ForStandard and ForHashCode are, and holds only anchor,
	''' location, text and colour; Angle, Size, ID, font settings and KeepColorWhenSelected are not
	''' written, so they keep their current values when the XML is loaded.
	''' </summary>
	Public Overrides Function GetSerialization(ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean) As String Implements IComponent.GetSerialization
		Dim sbXML As New StringBuilder()
		Dim writer As XmlWriter = XmlWriter.Create(sbXML, TormeVex.XmlSettingHelper.GetSettings())
		writer.WriteStartElement("TextComponent")
		writer.WriteStartElement("StartPoint")
		writer.WriteAttributeString("Value", SharedLibrary.DrawingHelpers.PointDToString(oStartPoint, System.Globalization.CultureInfo.InvariantCulture))
		writer.WriteEndElement()
		writer.WriteStartElement("ComponentLocation")
		' The enum is stored as its integer value, which LoadSerialization casts back.
		writer.WriteAttributeString("Value", CInt(oComponentLocation).ToString())
		writer.WriteEndElement()
		writer.WriteStartElement("Text")
		' The text goes into an attribute, which XmlWriter escapes, so commas and quotes in
		' FieldRange keywords survive without CDATA.
		writer.WriteAttributeString("Value", strText)
		writer.WriteEndElement()
		writer.WriteStartElement("Color")
		' ToArgb gives a signed integer, e.g. Color.White is written as -1.
		writer.WriteAttributeString("Value", oColor.ToArgb().ToString())
		writer.WriteEndElement()
		writer.WriteEndElement()
		' Flush and Close must run before reading sbXML, or buffered output would be missing from
		' the returned string.
		writer.Flush()
		writer.Close()
		Return sbXML.ToString()
	End Function

	Public Overrides Function LoadSerialization(ByVal ADPSerialization As String, ByVal CheckPKUpdate As Boolean) As String
		Dim docXML As New XmlDocument()
		' LoadXml raises XmlException on malformed input before any field is changed.
		docXML.LoadXml(ADPSerialization)
		Return LoadSerialization(docXML.DocumentElement, CheckPKUpdate)
	End Function

	''' <summary>
	''' Fields are assigned directly, bypassing the property setters; CheckPKUpdate has no effect,
	''' and the result is always an empty string in this code.
	''' </summary>
	Public Overrides Function LoadSerialization(ByVal ADPNode As XmlNode, ByVal CheckPKUpdate As Boolean) As String
		Dim strResult As String = "" 'return value='"" if successful; Else GetSerializationPropertyName | TypeParseErrorMessage
		' A node with another name leaves this component unchanged and still returns an empty
		' string.
		If ADPNode.Name = "TextComponent" Then
			For Each ADPChildNode As XmlNode In ADPNode.ChildNodes
				Dim strPropertyValueStr As String = ""
				' A child without a Value attribute is handled with an empty string, which CInt
				' rejects for ComponentLocation and Color with InvalidCastException.
				If Not IsNothing(ADPChildNode.Attributes("Value")) Then
					strPropertyValueStr = ADPChildNode.Attributes("Value").Value
				End If
				' Unknown child names are skipped, and any element that is absent leaves its field
				' unchanged.
				Select Case ADPChildNode.Name
					Case "StartPoint"
						oStartPoint = SharedLibrary.DrawingHelpers.ParsePointD(strPropertyValueStr, System.Globalization.CultureInfo.InvariantCulture)
					Case "ComponentLocation"
						oComponentLocation = CType(CInt(strPropertyValueStr), ComponentLocations)
					Case "Text"
						strText = strPropertyValueStr
					Case "Color"
						oColor = Color.FromArgb(CInt(strPropertyValueStr))
				End Select
			Next
		End If
		Return strResult
	End Function
#End Region '(ASerializableRO)
End Class 'TextComponent
