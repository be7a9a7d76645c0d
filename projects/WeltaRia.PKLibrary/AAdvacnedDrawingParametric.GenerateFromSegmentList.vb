' Builds and inspects parametric outline shapes made of line and arc components.
' GenerateFromSegmentList turns raw segments into a GeneralShapeParametric in two passes. The
' first pass takes the bounding box, builds the components and counts facing votes. The second
' pass finds the shortest straight head and side lengths, and the shape then derives its metadata
' and remaining properties. GetMeasurementTypesForShape gives the measurements each shape kind
' needs, and GetUnavailableDimensionsList removes from such a list the ones this instance already
' has a positive value for. The GC_ methods append pieces to oComponents in the order left side,
' head, right side, sill, and read StartX, StartY, Width, Height, FaceDimension and Radius, so
' those must be set before they run.
#Region "Imports directives"
Imports System.Drawing
Imports System.Math
Imports System.Runtime.InteropServices
Imports TormeVex.DrawingCommonLibrary
Imports ZALDETIA.Interface.Base
Imports ZALDETIA.Interface.CommonInterface
Imports ZALDETIA.Interface.StyleInterface
#End Region

Partial Public MustInherit Class AAdvacnedDrawingParametric
	Inherits ASerializableADP
	Implements IAdvancedDrawingParametric, System.ComponentModel.INotifyPropertyChanged

#Region "Variables"
	'Parameters of the shape
#End Region

#Region "Methods"

	''' <summary>
	''' Works in two passes over the same array: the first fixes StartX, StartY, Width and Height,
	''' and the second depends on the final Width and Height to judge which straight edges are
	''' shorter than the full span. Facing is set by majority vote only after
	''' GenerateMetadataInformation, and RecalcuatePropertiesFromComponents runs last on the
	''' finished component list.
	''' </summary>
	Public Shared Function GenerateFromSegmentList(ByVal SourceCompSegs() As CompSegment) As GeneralShapeParametric
		Dim retShape As New GeneralShapeParametric
		' Facing votes per value. Only these three keys exist, so any GetFacing result outside
		' them makes the indexer used for "+= 1" throw KeyNotFoundException.
		Dim dicFacing As New Dictionary(Of FacingTypes, Integer)
		dicFacing.Add(FacingTypes.Neither, 0)
		dicFacing.Add(FacingTypes.NotSpecified, 0)
		dicFacing.Add(FacingTypes.Both, 0)

		' Sentinels: MaxValue lets the first real coordinate win the minimum search, and MinValue
		' lets the first real span win the maximum search. With an empty array the loop body never
		' runs and these sentinels stay in place.
		retShape.StartX = Double.MaxValue
		retShape.StartY = Double.MaxValue
		retShape.Width = Double.MinValue
		retShape.Height = Double.MinValue
		retShape.ShortSide = Double.MinValue
		retShape.HeadLength = Double.MinValue

		retShape.Facing = FacingTypes.NotSpecified

		retShape.Components.Clear()
		For Each oCompSeg In SourceCompSegs
			' A positive OSRadius marks an arc; otherwise the segment is treated as a straight
			' line.
			If oCompSeg.OSRadius > 0 Then
				Dim StartPoint = oCompSeg.StartPoint
				Dim EndPoint = oCompSeg.EndPoint

				' StartX and StartY are the running minimum over segment end points only. An arc's
				' bulge never lowers them, even though its RadiusBox is used for the spans below.
				If StartPoint.X < retShape.StartX Then retShape.StartX = StartPoint.X
				If EndPoint.X < retShape.StartX Then retShape.StartX = EndPoint.X
				If StartPoint.Y < retShape.StartY Then retShape.StartY = StartPoint.Y
				If EndPoint.Y < retShape.StartY Then retShape.StartY = EndPoint.Y

				' The width is measured from the current minimum StartX to a RadiusBox corner, so
				' the arc's bulge can widen the shape. Because of the ElseIf, the start corner is
				' checked only when the end corner did not already enlarge Width. Example: StartX
				' 0, RadiusBox X from 2 to 10, Width 4 gives |0 - 10| = 10, so Width becomes 10.
				If Math.Abs(retShape.StartX - oCompSeg.RadiusBox.EndPoint.X) > retShape.Width Then
					retShape.Width = Math.Abs(retShape.StartX - oCompSeg.RadiusBox.EndPoint.X)
				ElseIf Math.Abs(retShape.StartX - oCompSeg.RadiusBox.StartPoint.X) > retShape.Width Then
					retShape.Width = Math.Abs(retShape.StartX - oCompSeg.RadiusBox.StartPoint.X)
				End If
				' Same running-span rule for Height, taken against the RadiusBox corners' Y
				' values.
				If Math.Abs(retShape.StartY - oCompSeg.RadiusBox.EndPoint.Y) > retShape.Height Then
					retShape.Height = Math.Abs(retShape.StartY - oCompSeg.RadiusBox.EndPoint.Y)
				ElseIf Math.Abs(retShape.StartY - oCompSeg.RadiusBox.StartPoint.Y) > retShape.Height Then
					retShape.Height = Math.Abs(retShape.StartY - oCompSeg.RadiusBox.StartPoint.Y)
				End If

				retShape.Components.Add(New RadiusComponent(oCompSeg))
			Else
				Dim StartPoint = oCompSeg.StartPoint
				Dim EndPoint = oCompSeg.EndPoint

				If StartPoint.X < retShape.StartX Then retShape.StartX = StartPoint.X
				If EndPoint.X < retShape.StartX Then retShape.StartX = EndPoint.X
				If StartPoint.Y < retShape.StartY Then retShape.StartY = StartPoint.Y
				If EndPoint.Y < retShape.StartY Then retShape.StartY = EndPoint.Y

				' Straight segments widen the span only through their two end points, again
				' checking the start point only when the end point did not win.
				If Math.Abs(retShape.StartX - EndPoint.X) > retShape.Width Then
					retShape.Width = Math.Abs(retShape.StartX - EndPoint.X)
				ElseIf Math.Abs(retShape.StartX - StartPoint.X) > retShape.Width Then
					retShape.Width = Math.Abs(retShape.StartX - StartPoint.X)
				End If
				If Math.Abs(retShape.StartY - EndPoint.Y) > retShape.Height Then
					retShape.Height = Math.Abs(retShape.StartY - EndPoint.Y)
				ElseIf Math.Abs(retShape.StartY - StartPoint.Y) > retShape.Height Then
					retShape.Height = Math.Abs(retShape.StartY - StartPoint.Y)
				End If


				retShape.Components.Add(New LineComponent(oCompSeg))
			End If

			' Inspects the component just appended. Only pieces located at Head, LeftSide or
			' RightSide cast a facing vote; sills and other locations are ignored.
			Select Case retShape.Components(retShape.Components.Count - 1).ComponentType
				Case ComponentTypes.Line
					Select Case CType(retShape.Components(retShape.Components.Count - 1), LineComponent).ComponentLocation
						Case ComponentLocations.Head, ComponentLocations.LeftSide, ComponentLocations.RightSide
							dicFacing(CType(retShape.Components(retShape.Components.Count - 1), LineComponent).GetFacing()) += 1
					End Select
				Case ComponentTypes.Radius
					Select Case CType(retShape.Components(retShape.Components.Count - 1), RadiusComponent).ComponentLocation
						Case ComponentLocations.Head, ComponentLocations.LeftSide, ComponentLocations.RightSide
							dicFacing(CType(retShape.Components(retShape.Components.Count - 1), RadiusComponent).GetFacing()) += 1
							' Radius is overwritten by every voting arc, so the last such arc in
							' the array decides the value.
							retShape.Radius = CType(retShape.Components(retShape.Components.Count - 1), RadiusComponent).Radius
					End Select
			End Select
		Next

#Region "ShortSides, HeadLength, ..."
		' Second pass. Arc segments only load their points and change nothing. A straight segment
		' counts as horizontal or vertical when its Y or X values differ by under 0.001.
		For Each oSeg In SourceCompSegs
			Dim StartPoint As Point
			Dim EndPoint As Point
			If oSeg.OSRadius > 0 Then
				StartPoint = oSeg.StartPoint
				EndPoint = oSeg.EndPoint
			Else
				StartPoint = oSeg.StartPoint
				EndPoint = oSeg.EndPoint
				' A horizontal edge shorter than the full Width is a HeadLength candidate, and the
				' shortest one wins. Example: Width 30 with horizontal edges of 30 and 12: the 30
				' edge fails "< Width", so HeadLength becomes 12.
				If Math.Abs(StartPoint.Y - EndPoint.Y) < 0.001 AndAlso Math.Abs(StartPoint.X - EndPoint.X) < retShape.Width Then
					' A value still above Double.MinValue means an earlier candidate was already
					' stored; otherwise the first candidate is taken as is.
					If retShape.HeadLength > Double.MinValue Then
						If Math.Abs(StartPoint.X - EndPoint.X) < retShape.HeadLength Then retShape.HeadLength = Math.Abs(StartPoint.X - EndPoint.X)
					Else
						retShape.HeadLength = Math.Abs(StartPoint.X - EndPoint.X)
					End If
				End If
				' Vertical edges shorter than the full Height feed ShortSide the same way, keeping
				' the minimum.
				If Math.Abs(StartPoint.X - EndPoint.X) < 0.001 AndAlso Math.Abs(StartPoint.Y - EndPoint.Y) < retShape.Height Then
					If retShape.ShortSide > Double.MinValue Then
						If Math.Abs(StartPoint.Y - EndPoint.Y) < retShape.ShortSide Then retShape.ShortSide = Math.Abs(StartPoint.Y - EndPoint.Y)
					Else
						retShape.ShortSide = Math.Abs(StartPoint.Y - EndPoint.Y)
					End If
				End If
			End If

		Next
#End Region

		retShape.GenerateMetadataInformation()

		' Only Neither and Both are compared. A tie, including zero votes for both, leaves Facing
		' at NotSpecified, and NotSpecified votes never affect the result.
		If dicFacing(FacingTypes.Neither) > dicFacing(FacingTypes.Both) Then
			retShape.Facing = FacingTypes.Neither
		ElseIf dicFacing(FacingTypes.Both) > dicFacing(FacingTypes.Neither) Then
			retShape.Facing = FacingTypes.Both
		End If

		retShape.RecalcuatePropertiesFromComponents()

		Return retShape
	End Function

	''' <summary>
	''' Copies the requested list, so the caller's list is left unchanged. StartX and StartY are
	''' always dropped. Every other type is dropped only when this instance already holds a positive
	''' value for it, or for FacingDirection any value but NotSpecified. What remains are the
	''' measurements still missing. IndexOf and RemoveAt drop only the first occurrence, so
	''' duplicates survive. Example: {Width, Height, Radius} with Width 10, Height 0, Radius 5
	''' returns {Height}.
	''' </summary>
	Private Function GetUnavailableDimensionsList(ByVal TargetDimensions As List(Of ExtendedMeasurementTypes))
		Dim retList As New List(Of ExtendedMeasurementTypes)(TargetDimensions)
		Dim nIndex = retList.IndexOf(ExtendedMeasurementTypes.StartX)
		If nIndex >= 0 Then retList.RemoveAt(nIndex)
		nIndex = retList.IndexOf(ExtendedMeasurementTypes.StartY)
		If nIndex >= 0 Then retList.RemoveAt(nIndex)
		nIndex = retList.IndexOf(ExtendedMeasurementTypes.Width)
		If nIndex >= 0 AndAlso Width > 0 Then retList.RemoveAt(nIndex)
		nIndex = retList.IndexOf(ExtendedMeasurementTypes.Height)
		If nIndex >= 0 AndAlso Height > 0 Then retList.RemoveAt(nIndex)
		nIndex = retList.IndexOf(ExtendedMeasurementTypes.ShortSide)
		If nIndex >= 0 AndAlso ShortSide > 0 Then retList.RemoveAt(nIndex)
		nIndex = retList.IndexOf(ExtendedMeasurementTypes.HeadLength)
		If nIndex >= 0 AndAlso HeadLength > 0 Then retList.RemoveAt(nIndex)
		nIndex = retList.IndexOf(ExtendedMeasurementTypes.Radius)
		If nIndex >= 0 AndAlso Radius > 0 Then retList.RemoveAt(nIndex)
		nIndex = retList.IndexOf(ExtendedMeasurementTypes.Face)
		If nIndex >= 0 AndAlso FaceDimension > 0 Then retList.RemoveAt(nIndex)
		nIndex = retList.IndexOf(ExtendedMeasurementTypes.FacingDirection)
		If nIndex >= 0 AndAlso Facing <> FacingTypes.NotSpecified Then retList.RemoveAt(nIndex)
		nIndex = retList.IndexOf(ExtendedMeasurementTypes.HorizontalDistance)
		If nIndex >= 0 AndAlso HorizontalDistance > 0 Then retList.RemoveAt(nIndex)

		Return retList
	End Function

	''' <summary>
	''' Instance form; it forwards this object's Shape to the shared mapping below.
	''' </summary>
	Public Overloads Function GetMeasurementTypesForShape() As List(Of ExtendedMeasurementTypes)
		Return GetMeasurementTypesForShape(Shape)
	End Function
	''' <summary>
	''' Fixed mapping from shape kind to the measurements needed to define it. Each list starts with
	''' the box values (Width and/or Height, StartX, StartY), and shape-specific extras follow. The
	''' capacity of 16 only presizes the list. Any shape not listed reaches Case Else and throws
	''' NotImplementedException, so a new enum member must be added here before it can be
	''' dimensioned.
	''' </summary>
	Public Overloads Shared Function GetMeasurementTypesForShape(ByVal SourceShape As ExtendedShapes) As List(Of ExtendedMeasurementTypes)
		Dim retList As New List(Of ExtendedMeasurementTypes)(16)

		Select Case SourceShape
			Case ExtendedShapes.NotSpecified, ExtendedShapes.Rectangle, ExtendedShapes.Octagon, ExtendedShapes.IsoscelesTriangle, ExtendedShapes.Hexagon, ExtendedShapes.StandardRect
				retList.Add(ExtendedMeasurementTypes.Width)
				retList.Add(ExtendedMeasurementTypes.Height)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
			Case ExtendedShapes.RightTriangle
				retList.Add(ExtendedMeasurementTypes.Width)
				retList.Add(ExtendedMeasurementTypes.Height)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
				retList.Add(ExtendedMeasurementTypes.FacingDirection)
			Case ExtendedShapes.ExtendedRightTriangle
				retList.Add(ExtendedMeasurementTypes.Width)
				retList.Add(ExtendedMeasurementTypes.Height)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
				retList.Add(ExtendedMeasurementTypes.FacingDirection)
				retList.Add(ExtendedMeasurementTypes.ShortSide)
			Case ExtendedShapes.ExtendedIsoscelesTriangle
				retList.Add(ExtendedMeasurementTypes.Width)
				retList.Add(ExtendedMeasurementTypes.Height)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
				retList.Add(ExtendedMeasurementTypes.ShortSide)
			Case ExtendedShapes.ClippedCorner
				retList.Add(ExtendedMeasurementTypes.Width)
				retList.Add(ExtendedMeasurementTypes.Height)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
				retList.Add(ExtendedMeasurementTypes.FacingDirection)
				retList.Add(ExtendedMeasurementTypes.ShortSide)
				retList.Add(ExtendedMeasurementTypes.HeadLength)
			Case ExtendedShapes.DoubleClippedCorner
				retList.Add(ExtendedMeasurementTypes.Width)
				retList.Add(ExtendedMeasurementTypes.Height)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
				retList.Add(ExtendedMeasurementTypes.ShortSide)
				retList.Add(ExtendedMeasurementTypes.HeadLength)
			Case ExtendedShapes.Diamond
				retList.Add(ExtendedMeasurementTypes.Width)
				retList.Add(ExtendedMeasurementTypes.Height)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
			Case ExtendedShapes.HalfRound, ExtendedShapes.Eyebrow
				retList.Add(ExtendedMeasurementTypes.Width)
				retList.Add(ExtendedMeasurementTypes.Height)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
				retList.Add(ExtendedMeasurementTypes.Radius)
			Case ExtendedShapes.ExtendedHalfRound, ExtendedShapes.ExtendedEyebrow
				retList.Add(ExtendedMeasurementTypes.Width)
				retList.Add(ExtendedMeasurementTypes.Height)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
				retList.Add(ExtendedMeasurementTypes.Radius)
				retList.Add(ExtendedMeasurementTypes.ShortSide)
			Case ExtendedShapes.QuarterRound, ExtendedShapes.QuarterEyebrow
				retList.Add(ExtendedMeasurementTypes.Width)
				retList.Add(ExtendedMeasurementTypes.Height)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
				retList.Add(ExtendedMeasurementTypes.FacingDirection)
				retList.Add(ExtendedMeasurementTypes.Radius)
			Case ExtendedShapes.ExtendedQuarterRound, ExtendedShapes.ExtendedQuarterEyebrow
				retList.Add(ExtendedMeasurementTypes.Width)
				retList.Add(ExtendedMeasurementTypes.Height)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
				retList.Add(ExtendedMeasurementTypes.FacingDirection)
				retList.Add(ExtendedMeasurementTypes.Radius)
				retList.Add(ExtendedMeasurementTypes.ShortSide)
			Case ExtendedShapes.GothicEyebrow
				retList.Add(ExtendedMeasurementTypes.Width)
				retList.Add(ExtendedMeasurementTypes.Height)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
				retList.Add(ExtendedMeasurementTypes.Radius)
			Case ExtendedShapes.ExtendedGothicEyebrow
				retList.Add(ExtendedMeasurementTypes.Width)
				retList.Add(ExtendedMeasurementTypes.Height)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
				retList.Add(ExtendedMeasurementTypes.Radius)
				retList.Add(ExtendedMeasurementTypes.ShortSide)
			' A full circle is defined by position and Radius alone, with no Width or Height.
			Case ExtendedShapes.FullCircle
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
				retList.Add(ExtendedMeasurementTypes.Radius)
			Case ExtendedShapes.ExtendedInverseEyebrow
				retList.Add(ExtendedMeasurementTypes.Width)
				retList.Add(ExtendedMeasurementTypes.Height)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
				retList.Add(ExtendedMeasurementTypes.Radius)
			Case ExtendedShapes.ExtendedOgeeEyebrow
				retList.Add(ExtendedMeasurementTypes.Width)
				retList.Add(ExtendedMeasurementTypes.Height)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
				retList.Add(ExtendedMeasurementTypes.Radius)
				retList.Add(ExtendedMeasurementTypes.ShortSide)
			' Rail profiles from here on mostly take Face, the rail thickness read as
			' FaceDimension by the GC_ methods, and many need no Height.
			Case ExtendedShapes.ArchOutArchIn, ExtendedShapes.ArchOutRectIn, ExtendedShapes.RectOutArchIn, ExtendedShapes.InvArchOutInvArchIn, ExtendedShapes.InvArchOutRectIn, ExtendedShapes.RectOutInvArchIn, ExtendedShapes.ArchOutInvArchIn, ExtendedShapes.OgeeOutOgeeIn, ExtendedShapes.OgeeOutRectIn, ExtendedShapes.RectOutOgeeIn, ExtendedShapes.InvOgeeOutInvOgeeIn, ExtendedShapes.InvOgeeOutRectIn, ExtendedShapes.RectOutInvOgeeIn, ExtendedShapes.OgeeOutInvOgeeIn, ExtendedShapes.InvOgeeOutOgeeIn
				retList.Add(ExtendedMeasurementTypes.Width)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
				retList.Add(ExtendedMeasurementTypes.Radius)
				retList.Add(ExtendedMeasurementTypes.Face)
			Case ExtendedShapes.QuarterArchOutQuarterArchIn, ExtendedShapes.QuarterArchOutRectIn, ExtendedShapes.RectOutQuarterArchIn, ExtendedShapes.InvQuarterArchOutInvQuarterArchIn, ExtendedShapes.InvQuarterArchOutRectIn, ExtendedShapes.RectOutInvQuarterArchIn, ExtendedShapes.QuarterArchOutInvQuarterArchIn, ExtendedShapes.HalfOgeeOutHalfOgeeIn
				retList.Add(ExtendedMeasurementTypes.Width)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
				retList.Add(ExtendedMeasurementTypes.Radius)
				retList.Add(ExtendedMeasurementTypes.Face)
				retList.Add(ExtendedMeasurementTypes.FacingDirection)
			Case ExtendedShapes.FrenchOgeeOutFrenchOgeeIn, ExtendedShapes.FrenchOgeeOutRectIn, ExtendedShapes.RectOutFrenchOgeeIn
				retList.Add(ExtendedMeasurementTypes.Width)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
				retList.Add(ExtendedMeasurementTypes.Face)
				retList.Add(ExtendedMeasurementTypes.FacingDirection)
			Case ExtendedShapes.StandardHorizontalRect
				retList.Add(ExtendedMeasurementTypes.Width)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
				retList.Add(ExtendedMeasurementTypes.Face)
			' The vertical rail needs Height and Face but no Width, matching
			' GC_StandardVerticalRect, which reads only Height and FaceDimension.
			Case ExtendedShapes.StandardVerticalRect
				retList.Add(ExtendedMeasurementTypes.Height)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
				retList.Add(ExtendedMeasurementTypes.Face)
			Case ExtendedShapes.BulletRail
				retList.Add(ExtendedMeasurementTypes.Width)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
				retList.Add(ExtendedMeasurementTypes.Face)
				retList.Add(ExtendedMeasurementTypes.Radius)
			Case ExtendedShapes.ArchDefRectOutArchDefRectIn
				retList.Add(ExtendedMeasurementTypes.Width)
				retList.Add(ExtendedMeasurementTypes.Height)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
				retList.Add(ExtendedMeasurementTypes.Face)
				retList.Add(ExtendedMeasurementTypes.Radius)
				retList.Add(ExtendedMeasurementTypes.HorizontalDistance)
			Case ExtendedShapes.TrueCircleRail
				retList.Add(ExtendedMeasurementTypes.Width)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
				retList.Add(ExtendedMeasurementTypes.Radius)
			Case ExtendedShapes.PeakedOutInvPeakedIn
				retList.Add(ExtendedMeasurementTypes.Width)
				retList.Add(ExtendedMeasurementTypes.Height)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
				retList.Add(ExtendedMeasurementTypes.Face)
			Case ExtendedShapes.ScallopOutInvScallopIn
				retList.Add(ExtendedMeasurementTypes.Width)
				retList.Add(ExtendedMeasurementTypes.Height)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
				retList.Add(ExtendedMeasurementTypes.Radius)
			Case ExtendedShapes.RectOutDoubleArchIn
				retList.Add(ExtendedMeasurementTypes.Width)
				retList.Add(ExtendedMeasurementTypes.StartX)
				retList.Add(ExtendedMeasurementTypes.StartY)
				retList.Add(ExtendedMeasurementTypes.Face)
				retList.Add(ExtendedMeasurementTypes.Radius)
				retList.Add(ExtendedMeasurementTypes.HorizontalDistance)
			Case Else
				Throw New NotImplementedException("Shape " & SourceShape.ToString & " has not been implemented for dimensioning")
		End Select

		Return retList
	End Function

#Region "GenerateComponents..."
#Region "Rail"
	''' <summary>
	''' Builds a closed rectangle FaceDimension wide and Height tall with its lower left corner at
	''' (StartX, StartY). The head end X works out to StartX + FaceDimension, because the left side
	''' ends at X = StartX. Example: StartX 5, StartY 0, FaceDimension 3, Height 10 gives (5,0) to
	''' (5,10) to (8,10) to (8,0) and back to (5,0). It always returns True.
	''' </summary>
	Private Function GC_StandardVerticalRect() As Boolean
		oComponents.Add(New LineComponent(New PointD(StartX, StartY), New PointD(StartX, StartY + Height), ComponentLocations.LeftSide, False))
		oComponents.Add(New LineComponent(New PointD(oComponents(oComponents.Count - 1).EndPoint.X, oComponents(oComponents.Count - 1).EndPoint.Y), New PointD(StartX + (FaceDimension - (oComponents(oComponents.Count - 1).EndPoint.X - StartX)), StartY + Height), ComponentLocations.Head, False))
		oComponents.Add(New LineComponent(New PointD(oComponents(oComponents.Count - 1).EndPoint.X, oComponents(oComponents.Count - 1).EndPoint.Y), New PointD(StartX + FaceDimension, StartY), ComponentLocations.RightSide, False))
		oComponents.Add(New LineComponent(New PointD(oComponents(oComponents.Count - 1).EndPoint.X, oComponents(oComponents.Count - 1).EndPoint.Y), New PointD(StartX, StartY), ComponentLocations.Sill, False))

		Return True
	End Function
	''' <summary>
	''' Same rectangle laid flat: Width wide and FaceDimension tall, chained piece to piece from
	''' each last end point.
	''' </summary>
	Private Function GC_StandardHorizontalRect() As Boolean
		oComponents.Add(New LineComponent(New PointD(StartX, StartY), New PointD(StartX, StartY + FaceDimension), ComponentLocations.LeftSide, False))
		oComponents.Add(New LineComponent(New PointD(oComponents(oComponents.Count - 1).EndPoint.X, oComponents(oComponents.Count - 1).EndPoint.Y), New PointD(StartX + (Width - (oComponents(oComponents.Count - 1).EndPoint.X - StartX)), StartY + FaceDimension), ComponentLocations.Head, False))
		oComponents.Add(New LineComponent(New PointD(oComponents(oComponents.Count - 1).EndPoint.X, oComponents(oComponents.Count - 1).EndPoint.Y), New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False))
		oComponents.Add(New LineComponent(New PointD(oComponents(oComponents.Count - 1).EndPoint.X, oComponents(oComponents.Count - 1).EndPoint.Y), New PointD(StartX, StartY), ComponentLocations.Sill, False))

		Return True
	End Function
	''' <summary>
	''' The inner arc, which acts as the sill, is fitted through the bottom corners with Radius and
	''' runs from right to left. The outer arc is made concentric by copying BrabeRen and growing
	''' the radius by FaceDimension. Its angles are set so its chord still spans Width. Width / 2
	''' must not exceed compHead.Radius, or Acos returns NaN.
	''' </summary>
	Private Function GC_ArchOutArchIn() As Boolean
		Dim compHead As New RadiusComponent(ComponentLocations.Head)
		Dim compSill As RadiusComponent

		'Generating the inner arc
		compSill = New RadiusComponent(ComponentLocations.Sill)
		compSill.CalculateFromStartPointEndPointRadius(New PointD(StartX + Width, StartY), New PointD(StartX, StartY), Radius)

		'Generating the outer arc
		compHead.Radius = compSill.Radius + FaceDimension
		compHead.BrabeRen = compSill.BrabeRen
		' The angles are symmetric about PI / 2. Example: Width 20 and head radius 12 give
		' StartAngle = Acos(10 / 12) ≈ 0.586 and EndAngle ≈ PI - 0.586 ≈ 2.556.
		compHead.StartAngle = Acos(Width / 2 / compHead.Radius)
		compHead.EndAngle = PI - Acos(Width / 2 / compHead.Radius)

		'Creating left side and head
		oComponents.Add(New LineComponent(compSill.EndPoint, compHead.EndPoint, ComponentLocations.LeftSide, False))
		' A reversed copy of the head is added, not compHead itself. The right side is still built
		' from compHead.StartPoint, so it depends on the unreversed angles set above.
		oComponents.Add(compHead.GenerateReverseLine())
		'Right side and sill
		oComponents.Add(New LineComponent(compHead.StartPoint, compSill.StartPoint, ComponentLocations.RightSide, False))
		oComponents.Add(compSill)

		Return True
	End Function
	''' <summary>
	''' Straight sill and sides FaceDimension tall, with an arched head fitted through the two top
	''' corners. The arc is computed from right to left and then reversed before it is added.
	''' </summary>
	Private Function GC_ArchOutRectIn() As Boolean
		Dim compRad As RadiusComponent

		'Creating left side
		oComponents.Add(New LineComponent(New PointD(StartX, StartY), New PointD(StartX, StartY + FaceDimension), ComponentLocations.LeftSide, False))
		'Creating head
		compRad = New RadiusComponent(ComponentLocations.Head)
		compRad.CalculateFromStartPointEndPointRadius(New PointD(StartX + Width, StartY + FaceDimension), New PointD(StartX, StartY + FaceDimension), Radius)
		compRad = compRad.GenerateReverseLine()
		oComponents.Add(compRad)

		'Creating right side
		oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False))
		'Creating sill
		oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), New PointD(StartX, StartY), ComponentLocations.Sill, False))

		Return True
	End Function
	''' <summary>
	''' Rectangular outside with an arched sill. The arc is computed first from the bottom corners,
	''' right to left, but appended last so the sill closes the loop after the right side.
	''' </summary>
	Private Function GC_RectOutArchIn() As Boolean
		Dim compRad As New RadiusComponent(ComponentLocations.Sill)

		compRad.CalculateFromStartPointEndPointRadius(New PointD(StartX + Width, StartY), New PointD(StartX, StartY), Radius)

		'Creating left side
		oComponents.Add(New LineComponent(New PointD(StartX, StartY), New PointD(StartX, StartY + FaceDimension), ComponentLocations.LeftSide, False))
		'Creating head
		oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), New PointD(StartX + Width, StartY + FaceDimension), ComponentLocations.Head, False))
		'Creating right side
		oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False))
		'Creating inner sill
		oComponents.Add(compRad)

		Return True
	End Function
	''' <summary>
	''' Inverted arch rail. The head arc is fitted from left to right through the bottom corners.
	''' The sill arc is concentric, FaceDimension larger, and kept on the lower half between PI and
	''' 2 * PI. The whole outline is then shifted vertically.
	''' </summary>
	Private Function GC_InvArchOutInvArchIn() As Boolean
		Dim bUsePositiveAngle As Boolean = False
		Dim compHead As New RadiusComponent(ComponentLocations.Head)
		Dim compSill As RadiusComponent

		'Generating the outer arc
		compSill = New RadiusComponent(ComponentLocations.Sill)
		compHead.CalculateFromStartPointEndPointRadius(New PointD(StartX, StartY), New PointD(StartX + Width, StartY), Radius)
		' Moves an end angle at or below zero up by a full turn, so 0 becomes 2 * PI and the arc's
		' angle range stays increasing from StartAngle.
		If compHead.EndAngle <= 0 Then compHead.EndAngle += 2 * PI
		'Generating the inner arc
		compSill.Radius = compHead.Radius + FaceDimension
		compSill.BrabeRen = compHead.BrabeRen
		' Symmetric about 3 * PI / 2 so the chord spans Width. Example: Width 20 and sill radius
		' 12 give PI + 0.586 to 2 * PI - 0.586.
		compSill.StartAngle = PI + Acos(Width / 2 / compSill.Radius)
		compSill.EndAngle = 2 * PI - Acos(Width / 2 / compSill.Radius)

		' The box is taken before the reversed copy is added and before translation. Its Bottom is
		' the reference that gets moved to StartY below.
		Dim radiusBox = compSill.GetRadiusBox()

		'Creating left side and head
		oComponents.Add(New LineComponent(compSill.StartPoint, compHead.StartPoint, ComponentLocations.LeftSide, False))
		oComponents.Add(compHead)
		'Right side and sill
		oComponents.Add(New LineComponent(compHead.EndPoint, compSill.EndPoint, ComponentLocations.RightSide, False))
		oComponents.Add(compSill.GenerateReverseLine)

		' Each component is translated from (0, radiusBox.Bottom) to (0, StartY), so the sill
		' arc's lowest box edge lines up with StartY.
		For Each oComp In oComponents
			oComp.Translate(New PointD(0, radiusBox.Bottom), New PointD(0, StartY))
		Next

		Return True
	End Function
	''' <summary>
	''' Straight sill and sides, with an inverted arched head fitted left to right at height
	''' FaceDimension.
	''' </summary>
	Private Function GC_InvArchOutRectIn() As Boolean
		Dim compRad As RadiusComponent

		'Creating head
		compRad = New RadiusComponent(ComponentLocations.Head)
		compRad.CalculateFromStartPointEndPointRadius(New PointD(StartX, StartY + FaceDimension), New PointD(StartX + Width, StartY + FaceDimension), Radius)
		' Only when the sweep is exactly PI in absolute value, a half circle, is EndAngle forced
		' to 2 * PI. Near values are left as computed.
		If Abs(compRad.SweepAngle) = PI Then compRad.EndAngle = 2 * PI

		oComponents.Add(New LineComponent(New PointD(StartX, StartY), New PointD(StartX, StartY + FaceDimension), ComponentLocations.LeftSide, False))
		oComponents.Add(compRad)
		oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False))
		oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), New PointD(StartX, StartY), ComponentLocations.Sill, False))

		Return True
	End Function
	''' <summary>
	''' Rectangular outside with an inverted arch sill. The arc is fitted left to right through the
	''' bottom corners, then reversed.
	''' </summary>
	Private Function GC_RectOutInvArchIn() As Boolean
		Dim compRad As New RadiusComponent(ComponentLocations.Sill)

		compRad.CalculateFromStartPointEndPointRadius(New PointD(StartX, StartY), New PointD(StartX + Width, StartY), Radius)
		' An end angle within 0.0001 of zero is snapped to 2 * PI before reversing, so the
		' reversed arc keeps an increasing angle range.
		If Abs(compRad.EndAngle - 0) < 0.0001 Then compRad.EndAngle = 2 * PI
		compRad = compRad.GenerateReverseLine

		Dim radiusbox = compRad.GetRadiusBox()

		'Creating left side
		oComponents.Add(New LineComponent(New PointD(StartX, StartY), New PointD(StartX, StartY + FaceDimension), ComponentLocations.LeftSide, False))
		'Creating head
		oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), New PointD(StartX + Width, StartY + FaceDimension), ComponentLocations.Head, False))
		'Creating right side
		oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False))
		'Creating inner radius
		oComponents.Add(compRad)

		' Every item in Components is translated from (0, StartY) to (0, StartY + the arc box
		' height), moving the outline up by the depth of the inverted arc.
		For Each oComp In Components
			oComp.Translate(New PointD(0, StartY), New PointD(0, StartY + Abs(compRad.GetRadiusBox().Height)))
		Next

		Return True
	End Function
#End Region

#End Region
#End Region


End Class
