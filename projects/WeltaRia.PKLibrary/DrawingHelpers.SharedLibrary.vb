Imports System.Drawing
Imports ZALDETIA.Controls

Partial Public Class SharedLibrary
    Inherits VSAPKLibrary
    ''' <exclude/>
    Partial Public Class DrawingHelpers
        Inherits VSACommon

#Region "Drawing Helper Region Enumerations"
        ''' <summary>
        ''' Chooses how RadiusSpecification changes RadiiOffset. AlphaRadius lowers it, BetaRadius
        ''' raises it, and NotSpecified leaves it as passed.
        ''' </summary>
        Public Enum TraversingRadiusSpecificationTypes
            NotSpecified = 0
            AlphaRadius = 1
            BetaRadius = 2
        End Enum
#End Region ''Enumerations

#Region "Helper Functions Region"

#Region "GenerateUniformTraversingCurveList(...)"
        ''' <exclude/> ''' <summary>Generates a collection of RadiusComponents that represents an equally-inflected curve plane that is derived from a reference line.</summary>
        ''' <param name="ReferenceLine">The reference line along which the traversing curve is to be constructed.</param> 
        ''' <param name="Frequency">The number of segments (curvature) to be introduced.</param> 
        ''' <param name="InvertCurve">Designates whether the first segment is to be inverted from the reference starting geometry or not.</param>
        ''' <returns>Returns a collection of RadiusComponent objects that represent the desired curve plane.</returns>
        Public Shared Function GenerateUniformTraversingCurveList(
                ByVal ReferenceLine As LineComponent,
                ByVal Frequency As Integer,
                ByVal InvertCurve As Boolean) As RadiusComponent()
            ' NotSpecified with a zero RadiusSpecification means RadiiOffset (here 0) is used
            ' unchanged.
            Return GenerateUniformTraversingCurveList(ReferenceLine, Frequency, 0.0R, 0.0R, TraversingRadiusSpecificationTypes.NotSpecified, InvertCurve)
        End Function
        ''' <exclude/> ''' <summary>Generates a collection of RadiusComponents that represents an equally-inflected curve plane that is derived from a reference line.</summary>
        ''' <param name="ReferenceLine">The reference line along which the traversing curve is to be constructed.</param> 
        ''' <param name="Frequency">The number of segments (curvature) to be introduced.</param> 
        ''' <param name="RadiiOffset">The offset radius length that is to be considered making the traversing curve per the desired standard.</param> 
        ''' <param name="InvertCurve">Designates whether the first segment is to be inverted from the reference starting geometry or not.</param>
        ''' <returns>Returns a collection of RadiusComponent objects that represent the desired curve plane.</returns>
        Public Shared Function GenerateUniformTraversingCurveList(
                ByVal ReferenceLine As LineComponent,
                ByVal Frequency As Integer,
                ByVal RadiiOffset As Double,
                ByVal InvertCurve As Boolean) As RadiusComponent()
            ' NotSpecified means RadiusSpecification is ignored and RadiiOffset is used unchanged.
            Return GenerateUniformTraversingCurveList(ReferenceLine, Frequency, RadiiOffset, 0.0R, TraversingRadiusSpecificationTypes.NotSpecified, InvertCurve)
        End Function
        ''' <exclude/> ''' <summary>Generates a collection of RadiusComponents that represents an equally-inflected curve plane that is derived from a reference line.</summary>
        ''' <param name="ReferenceLine">The reference line along which the traversing curve is to be constructed.</param> 
        ''' <param name="Frequency">The number of segments (curvature) to be introduced.</param> 
        ''' <param name="RadiiOffset">The offset radius length that is to be considered making the traversing curve per the desired standard.</param> 
        ''' <param name="RadiusSpecification">Represents either the distance component to the first radii of the curve plane (Alpha) or the length of the first radius (Beta), of the constructed curve plane.</param> 
        ''' <param name="RadiusSpecificationType">Designates whether the RadiusSpecification represents an Alpha or Beta radius.</param> 
        ''' <param name="InvertCurve">Designates whether the first segment is to be inverted from the reference starting geometry or not.</param>
        ''' <returns>Returns a collection of RadiusComponent objects that represent the desired curve plane.</returns>
        Public Shared Function GenerateUniformTraversingCurveList(
                ByVal ReferenceLine As LineComponent,
                ByVal Frequency As Integer,
                ByVal RadiiOffset As Double,
                ByVal RadiusSpecification As Double,
                ByVal RadiusSpecificationType As TraversingRadiusSpecificationTypes,
                ByVal InvertCurve As Boolean) As RadiusComponent()
            Dim oReferenceStartPointList As New List(Of PointD)
            ' The curve is laid out along +X from the start point and rotated into place at the
            ' end, so the line's direction is read here.
            Dim VectorToClear As VectorComponent = ReferenceLine.GetVector()
            Dim oSourceRadii As RadiusComponent()


            Dim StartFilletAngle As Double = Math.PI
            Dim EndFilletAngle As Double = 2 * Math.PI
            ' Frequency must be at least 1. With 0 the loop adds nothing, and reading the first
            ' point below throws.
            For I As Integer = 0 To Frequency - 1
                ' Each point sits at the middle of its segment. For Length 100 and Frequency 4 the
                ' segment is 25, so X is StartX + 12.5, 37.5, 62.5 and 87.5.
                Dim Temp_XValue As Double = ReferenceLine.StartX + ((ReferenceLine.Length / Frequency) * (I + 1)) - ((ReferenceLine.Length / Frequency) / 2)
                Dim Temp_YValue As Double
                ' Points alternate one segment length above and below the line. InvertCurve only
                ' decides whether the first point goes below instead of above.
                If InvertCurve = True Then
                    If I Mod 2 = 0 Then
                        Temp_YValue = ReferenceLine.StartY - (ReferenceLine.Length / Frequency)
                    Else
                        Temp_YValue = ReferenceLine.StartY + (ReferenceLine.Length / Frequency)
                    End If
                Else
                    If I Mod 2 = 0 Then
                        Temp_YValue = ReferenceLine.StartY + (ReferenceLine.Length / Frequency)
                    Else
                        Temp_YValue = ReferenceLine.StartY - (ReferenceLine.Length / Frequency)
                    End If
                End If
                ' The adjustment is made once, from the first point, and the adjusted RadiiOffset
                ' is then used for every radius.
                Select Case RadiusSpecificationType
                    Case TraversingRadiusSpecificationTypes.AlphaRadius
                        If I = 0 Then
                            ' For Length 100 and Frequency 4 the first point is (12.5, 25) from
                            ' the start, about 27.95 away, plus RadiiOffset.
                            Dim Temp_ReferenceDelta As Double = Math.Sqrt(Math.Pow(Temp_XValue - ReferenceLine.StartX, 2) + Math.Pow(Temp_YValue - ReferenceLine.StartY, 2)) + RadiiOffset
                            ' The absolute difference is taken, so Alpha always shrinks and Beta
                            ' always grows the offset, whichever side the specification is on.
                            Dim DeltaComp As Double = Math.Abs(RadiusSpecification - Temp_ReferenceDelta)
                            RadiiOffset = RadiiOffset - DeltaComp
                        End If
                    Case TraversingRadiusSpecificationTypes.BetaRadius
                        If I = 0 Then
                            Dim Temp_ReferenceDelta As Double = Math.Sqrt(Math.Pow(Temp_XValue - ReferenceLine.StartX, 2) + Math.Pow(Temp_YValue - ReferenceLine.StartY, 2)) + RadiiOffset
                            Dim DeltaComp As Double = Math.Abs(RadiusSpecification - Temp_ReferenceDelta)
                            RadiiOffset = RadiiOffset + DeltaComp
                        End If
                End Select
                oReferenceStartPointList.Add(New PointD(Temp_XValue, Temp_YValue))
            Next
            ' The ratio is the horizontal run over the widened radius. It must stay within -1..1,
            ' or Acos returns NaN.
            StartFilletAngle = Math.Acos((oReferenceStartPointList(0).X - ReferenceLine.StartX) / (Math.Sqrt(Math.Pow(oReferenceStartPointList(0).X - ReferenceLine.StartX, 2) + Math.Pow(oReferenceStartPointList(0).Y - ReferenceLine.StartY, 2)) + RadiiOffset))
            ' The line's end is taken as StartX + Length, which holds because the layout is still
            ' unrotated here.
            EndFilletAngle = Math.Acos(((ReferenceLine.StartX + ReferenceLine.Length) - oReferenceStartPointList(oReferenceStartPointList.Count - 1).X) / (Math.Sqrt(Math.Pow((ReferenceLine.StartX + ReferenceLine.Length) - oReferenceStartPointList(oReferenceStartPointList.Count - 1).X, 2) + Math.Pow(oReferenceStartPointList(oReferenceStartPointList.Count - 1).Y - ReferenceLine.StartY, 2)) + RadiiOffset))
            ' The quadrant comes from the side each end point lies on. The last point's side
            ' follows from the parity of Frequency, because the points alternate.
            If InvertCurve = True Then
                StartFilletAngle = Math.PI - StartFilletAngle
                If Frequency Mod 2 = 0 Then
                    EndFilletAngle = (2 * Math.PI) - EndFilletAngle
                Else
                    EndFilletAngle = 0.0R + EndFilletAngle
                End If
            Else
                StartFilletAngle = Math.PI + StartFilletAngle
                If Frequency Mod 2 = 0 Then

                    EndFilletAngle = 0.0R + EndFilletAngle
                Else

                    EndFilletAngle = (2 * Math.PI) - EndFilletAngle
                End If
            End If

            ' Radii are built in the unrotated frame, using the adjusted RadiiOffset and the end
            ' angles.
            oSourceRadii = GenerateTraversingCurveList(oReferenceStartPointList.ToArray, InvertCurve, StartFilletAngle, EndFilletAngle, RadiiOffset)
            For Each objRadius As RadiusComponent In oSourceRadii
                ' Every radius turns about the reference start point by the same angle, so
                ' relative positions survive the move onto the real line.
                objRadius.Rotate(New PointD(ReferenceLine.StartX, ReferenceLine.StartY), VectorToClear.Direction)
            Next
            Return oSourceRadii
        End Function
#End Region

#Region "ModifyTraversingCurveListRadii(...)"
        ''' <exclude/> ''' <summary>Modifies the radii of a given TraversingCurveList while maintaning the transition radii - tangent intersections.</summary>
        '''<param name="SourceRadiusComponents">The source TraversingCurveList RadiusComponents that are to be modified. The array is expected to return in an ordered state.</param>
        '''<param name="RadiusOffsetAmount">The amount the radii is to be extended (positive values) or compacted (negative values).</param>
        ''' <returns>Returns the RadiusComponents with modified lengths, otherwise it returns nothing.</returns>
        Public Shared Function ModifyTraversingCurveListRadii(
                 ByVal SourceRadiusComponents As RadiusComponent(),
                 ByVal RadiusOffsetAmount As Double) As RadiusComponent()
            Dim returnRadiusComponents As New List(Of RadiusComponent)

            For I As Integer = 0 To UBound(SourceRadiusComponents)
                Dim SourceRadius As RadiusComponent = SourceRadiusComponents(I)
            Next
            If returnRadiusComponents.Count > 0 Then
                Return returnRadiusComponents.ToArray
            Else
                Return Nothing
            End If
        End Function
#End Region

#Region "GetSweepDistanceFromStart(...)"
        Public Shared Function GetSweepDistanceFromStart(ByVal SourceRadius As RadiusComponent, ByVal SourcePoint As PointD) As Double
            ' A point farther than this from the circle is treated as off the arc, and the
            ' function returns -1.
            Const ACCEPTABLE_DISTANCE As Double = 0.001
            Dim Temp_SourcePointVector As New VectorComponent
            Temp_SourcePointVector.GenerateFromStartPointEndPoint(SourceRadius.BrabeRen, SourcePoint)
            If System.Math.Abs(Temp_SourcePointVector.Magnitude - SourceRadius.Radius) < ACCEPTABLE_DISTANCE Then
                'this occurs if the point is on the arc
                'get the relative start and end angles so that empty space is accounted for
                If SourceRadius.IsHyperExtended = True Then
                    Dim Temp_StartVector As New VectorComponent
                    Dim Temp_EndVector As New VectorComponent
                    Temp_StartVector.GenerateFromMagnitudeAndDirection(SourceRadius.Radius, SourceRadius.StartAngle)
                    Temp_EndVector.GenerateFromMagnitudeAndDirection(SourceRadius.Radius, SourceRadius.EndAngle)
                    If SourceRadius.SweepAngle > 0 Then
                        ' With a positive sweep, a point direction below the start has wrapped
                        ' past 2π, so 2π is added before measuring.
                        If Temp_SourcePointVector.Direction < Temp_StartVector.AbsoluteDirection - 0.0001 And Temp_SourcePointVector.Direction < Temp_EndVector.AbsoluteDirection + 0.0001 Then
                            Return System.Math.Abs(Temp_SourcePointVector.Direction + (2 * System.Math.PI) - Temp_StartVector.AbsoluteDirection)
                        ElseIf Temp_SourcePointVector.Direction > Temp_StartVector.AbsoluteDirection - 0.0001 Then
                            Return System.Math.Abs(Temp_SourcePointVector.Direction - Temp_StartVector.AbsoluteDirection)
                        Else
                            Return -1
                        End If
                    Else
                        ' Mirror of the positive-sweep case: a point direction above the start has
                        ' wrapped, so 2π is subtracted.
                        If Temp_SourcePointVector.Direction > Temp_StartVector.AbsoluteDirection + 0.0001 And Temp_SourcePointVector.Direction > Temp_EndVector.AbsoluteDirection - 0.0001 Then
                            Return System.Math.Abs(Temp_SourcePointVector.Direction - (2 * System.Math.PI) - Temp_StartVector.AbsoluteDirection)
                        ElseIf Temp_SourcePointVector.Direction < Temp_StartVector.AbsoluteDirection + 0.0001 Then
                            Return System.Math.Abs(Temp_SourcePointVector.Direction - Temp_StartVector.AbsoluteDirection)
                        Else
                            Return -1
                        End If
                    End If
                Else

                    ' 0 and 2π are the same direction. The point's direction is snapped to
                    ' whichever of the two the arc's start or end angle uses, so the range tests
                    ' match.
                    If System.Math.Abs(Temp_SourcePointVector.Direction) < 0.0001 And (System.Math.Abs(SourceRadius.StartAngle - (2 * System.Math.PI)) < 0.0001 Or System.Math.Abs(SourceRadius.EndAngle - (2 * System.Math.PI)) < 0.0001) Then
                        Temp_SourcePointVector.Direction = (2 * System.Math.PI)
                    ElseIf System.Math.Abs(Temp_SourcePointVector.Direction - (2 * System.Math.PI)) < 0.0001 And (System.Math.Abs(SourceRadius.StartAngle) < 0.0001 Or System.Math.Abs(SourceRadius.EndAngle) < 0.0001) Then
                        Temp_SourcePointVector.Direction = 0.0R
                    End If

                    ' Stays -1 unless IsPointOnLine accepts the point.
                    Dim RadiusOffset As Double = -1
                    Dim AbsAngle As Double = -1
                    If SourceRadius.IsPointOnLine(SourcePoint) = True Then
                        ' Start angles outside 0..2π are matched by shifting the point's direction
                        ' by 2π into the arc's own range. For start -0.5 and direction 6.0,
                        ' AbsAngle is about -0.283, giving 0.217.
                        If SourceRadius.SweepAngle > 0 And SourceRadius.StartAngle < 0 And Temp_SourcePointVector.Direction > SourceRadius.StartAngle + (2 * Math.PI) - 0.0001 Then

                            AbsAngle = Temp_SourcePointVector.Direction - (2 * Math.PI)
                        ElseIf SourceRadius.SweepAngle > 0 And SourceRadius.StartAngle > (2 * Math.PI) And Temp_SourcePointVector.Direction > SourceRadius.StartAngle - (2 * Math.PI) - 0.0001 Then
                            AbsAngle = Temp_SourcePointVector.Direction + (2 * Math.PI)
                        ElseIf SourceRadius.SweepAngle < 0 And SourceRadius.StartAngle > (2 * Math.PI) And Temp_SourcePointVector.Direction < SourceRadius.StartAngle - (2 * Math.PI) + 0.0001 Then
                            AbsAngle = Temp_SourcePointVector.Direction + (2 * Math.PI)
                        ElseIf SourceRadius.SweepAngle < 0 And SourceRadius.StartAngle < 0 And Temp_SourcePointVector.Direction < SourceRadius.StartAngle + (2 * Math.PI) + 0.0001 Then
                            AbsAngle = Temp_SourcePointVector.Direction - (2 * Math.PI)
                        Else
                            AbsAngle = Temp_SourcePointVector.Direction
                        End If
                        ' The result is an angle in radians from the start angle, not an arc
                        ' length. Multiply by Radius for the distance along the curve.
                        RadiusOffset = System.Math.Abs(SourceRadius.StartAngle - AbsAngle)
                    End If
                    If SourceRadius.SweepAngle > 0 Then
                        If Temp_SourcePointVector.Direction > SourceRadius.StartAngle - 0.0001 And Temp_SourcePointVector.Direction < SourceRadius.EndAngle + 0.0001 Then
                            System.Math.Abs(Temp_SourcePointVector.Direction - SourceRadius.StartAngle)
                        End If
                    Else
                        If Temp_SourcePointVector.Direction < SourceRadius.StartAngle + 0.0001 And Temp_SourcePointVector.Direction > SourceRadius.EndAngle - 0.0001 Then
                            System.Math.Abs(Temp_SourcePointVector.Direction - SourceRadius.StartAngle)
                        End If
                    End If
                    Return RadiusOffset
                End If
            End If

            Return -1
        End Function
#End Region

#Region "ParsePointD(...)"
        Public Shared Function ParsePointD(ByVal SourceString As String, ByVal Provider As IFormatProvider) As PointD
            Dim pointdFound As PointD = PointD.Empty
            ' Expects the layout written by PointDToString: the X value ends at the first "|" and
            ' the Y value at the first "}".
            Dim XIndexStart As Integer = SourceString.IndexOf("X=") + 2
            Dim YIndexStart As Integer = SourceString.IndexOf("Y=") + 2

            ' The same Provider used to write the text must be passed here, or the decimal
            ' separator will not match.
            Return New PointD(Double.Parse(SourceString.Substring(XIndexStart, SourceString.IndexOf("|") - XIndexStart), Provider), Double.Parse(SourceString.Substring(YIndexStart, SourceString.IndexOf("}") - YIndexStart), Provider))
        End Function
#End Region

#Region "PointDToString(...)"
        Public Shared Function PointDToString(ByVal SourcePoint As PointD, ByVal Provider As IFormatProvider) As String
            ' "|" separates the values because a comma would clash with cultures that use a
            ' decimal comma.
            Return "{X=" & SourcePoint.X.ToString(Provider) & "|Y=" & SourcePoint.Y.ToString(Provider) & "}"
        End Function
#End Region

#End Region

#Region "OffsettedCurve Helper Functions"

#Region "GenerateSimplifiedPrimesLayer(...)"
        ''' <exclude/> ''' <summary>Generates a simplified primes collection by approximating possible spline elements with their respective line segments.</summary> 
        ''' <param name="SourceLayer">The source LayerContainer that is to be simplified.</param> 
        ''' <returns>Returns a simplified LayerContainer.</returns>
        Public Function GenerateSimplifiedPrimesLayer(ByVal SourceLayer As RenderControl.Primes.LayerContainer) As RenderControl.Primes.LayerContainer
            ' The new layer keeps only the source name. Line primes are added as they are, without
            ' copying.
            Dim LayerToReturn As New RenderControl.Primes.LayerContainer(SourceLayer.sLayerName)
            For Each PrimeItem As RenderControl.Primes.ADrawItems In SourceLayer.oPrimes
                Dim oTempPrimeCollection As New List(Of RenderControl.Primes.ADrawItems)
                ' Matching is by exact runtime type name, so a subclass with another name falls
                ' through. Prime types other than the three listed are not carried over.
                Select Case PrimeItem.GetType().Name
                    Case "DrawLine"
                        oTempPrimeCollection.Add(PrimeItem)
                    Case "DrawArc"
                        oTempPrimeCollection.Add(PrimeItem)
                    Case "DrawRegion"
                        ' A region is split into separate lines and arcs, drawn in the layer
                        ' colour with the region's line style.
                        Dim oDrawRegion As RenderControl.Primes.DrawRegion = PrimeItem
                        For Each RegionItem As RenderControl.Primes.DrawRegion.RegionItem In oDrawRegion.RegionItems
                            Select Case RegionItem.Type
                                Case RenderControl.Primes.DrawRegion.RegionType.Line
                                    Dim LineRegion As RenderControl.Primes.DrawRegion.RegionLine = RegionItem.Item
                                    oTempPrimeCollection.Add(New RenderControl.Primes.DrawLine(LineRegion.X1, LineRegion.Y1, LineRegion.X2, LineRegion.Y2, 0, SourceLayer.color, oDrawRegion.LineStyle))
                                Case RenderControl.Primes.DrawRegion.RegionType.Arc
                                    Dim ArgRegion As RenderControl.Primes.DrawRegion.RegionArc = RegionItem.Item
                                    ' The angular sense is flipped: the start becomes 360 minus
                                    ' the start, and the region's second angle is taken away as a
                                    ' sweep. Start 30 and 90 become 330 and 240.
                                    oTempPrimeCollection.Add(RenderControl.Primes.DrawArc.GenerateFromAbsoluteStartEndAngles(ArgRegion.CenterX, ArgRegion.CenterY, ArgRegion.Radius, (360 - ArgRegion.StartAngle), (360 - ArgRegion.StartAngle) - ArgRegion.EndAngle, False, 0, SourceLayer.color, oDrawRegion.LineStyle))
                            End Select
                        Next
                End Select
                For Each tmpHolder As RenderControl.Primes.ADrawItems In oTempPrimeCollection
                    LayerToReturn.AddPrime(tmpHolder)
                Next
            Next
            Return LayerToReturn
        End Function
#End Region

#Region "OffsettedPrimeGeneration"
        ''' <exclude/> ''' <summary>Generates an uniformly-offsetted LayerContainer from a given source LayerContainer.</summary> 
        ''' <param name="SourceLayer">The source LayerContainer that is to be offsetted.</param> 
        ''' <param name="OffsetAmount">The offset amount to be considered to generate the offset shape.</param> 
        ''' <param name="OffsettedLayerName">The desired name of the offsetted layer container.</param> 
        ''' <returns>Returns an uniformly-offsetted LayerContainer.</returns>
        Public Function GenerateUniformOffsettedLayer(ByVal SourceLayer As RenderControl.Primes.LayerContainer, ByVal OffsetAmount As Double, ByVal OffsettedLayerName As String) As RenderControl.Primes.LayerContainer
            ' Default tolerances are 0.01 for lines and 0.00001 for angles.
            Return GenerateUniformOffsettedLayer(SourceLayer, OffsetAmount, OffsettedLayerName, 0.01, 0.00001)
        End Function

        ''' <exclude/> ''' <summary>Generates an uniformly-offsetted LayerContainer from a given source LayerContainer.</summary> 
        ''' <param name="SourceLayer">The source LayerContainer that is to be offsetted.</param> 
        ''' <param name="OffsetAmount">The offset amount to be considered to generate the offset shape.</param> 
        ''' <param name="OffsettedLayerName">The desired name of the offsetted layer container.</param> 
        ''' <returns>Returns an uniformly-offsetted LayerContainer.</returns>
        Public Function GenerateUniformOffsettedLayer(ByVal SourceLayer As RenderControl.Primes.LayerContainer, ByVal OffsetAmount As Double, ByVal OffsettedLayerName As String, ByVal LineTolerance As Double, ByVal AngleTolerance As Double) As RenderControl.Primes.LayerContainer
            Dim LayerToReturn As New RenderControl.Primes.LayerContainer(OffsettedLayerName)
            ' Flattening runs first, so regions reach the sort and offset steps as plain lines and
            ' arcs.
            Dim OffsettedPrimes() As RenderControl.Primes.ADrawItems = SGFunctions.GetOffsettedPrimes(SGFunctions.GetSortedPrimes(SGFunctions.GetPrimes(Me.GenerateSimplifiedPrimesLayer(SourceLayer)), LineTolerance, AngleTolerance, Nothing, Nothing), OffsetAmount, LineTolerance, AngleTolerance, Nothing, Nothing)
            ' All offset primes are gathered into one region, so the result is a single shape.
            Dim DrawRegionHolder As New RenderControl.Primes.DrawRegion()
            For Each PrimeItem As RenderControl.Primes.ADrawItems In OffsettedPrimes
                Select Case PrimeItem.GetType().Name
                    Case "DrawLine"
                        Dim HolderLine As RenderControl.Primes.DrawLine = PrimeItem
                        DrawRegionHolder.AddLine(HolderLine.X1, HolderLine.Y1, HolderLine.X2, HolderLine.Y2)
                    Case "DrawArc"
                        Dim HolderArc As RenderControl.Primes.DrawArc = PrimeItem
                        ' Degrees are turned into radians. The arc starts at EndAngleRaw and
                        ' sweeps StartAngle minus EndAngle, then both are narrowed to Single.
                        DrawRegionHolder.AddArc(HolderArc.CenterX, HolderArc.CenterY, HolderArc.Radius, CSng(HolderArc.EndAngleRaw * (System.Math.PI / 180)), CSng((HolderArc.StartAngleRaw - HolderArc.EndAngleRaw) * (System.Math.PI / 180)))
                End Select
            Next
            LayerToReturn.oPrimes.Add(DrawRegionHolder)
            Return LayerToReturn
        End Function
#End Region

#End Region

    End Class
End Class
