Option Explicit On
Option Strict On
Imports TormeVex
Imports ZALDETIA.[Interface]
Imports WeltaRia
Partial Public Class SharedLibrary
    Inherits VSAPKLibrary
    Partial Public Class MathHelpers
        ''' <summary>
        ''' NotSpecified also covers points too close to the line to decide, not only points
        ''' exactly on it.
        ''' </summary>
        Public Enum LeftOrRight
            NotSpecified = 0
            Left = 1
            Right = 2
        End Enum
        Public Enum NegativeNumberRoundingOptions
            UpToZero = 0
            UpFromZero = 1
        End Enum

        'Determines if a point is right or left of a line.
        Public Shared Function IsPointLeftOrRightOfLine(ByVal LineStartPoint As PointD, ByVal LineEndPoint As PointD, ByVal TestPoint As PointD) As LeftOrRight
            'Calculate the results
            Dim CalculationResults As Double = (LineEndPoint.X - LineStartPoint.X) * (TestPoint.Y - LineStartPoint.Y) - (TestPoint.X - LineStartPoint.X) * (LineEndPoint.Y - LineStartPoint.Y)

            'Check to see if the line and the point are too close to the same point to get an accurate calculation.  If they are, exit the function.
            If System.Math.Abs(CalculationResults) < 0.001 Then Return LeftOrRight.NotSpecified

            'If calculations yield a positive number, the point passed is left of the line.  A positive number indicates a counter-clockwise
            'rotation from the start point to the end point and to the test point.
            If CalculationResults > 0 Then Return LeftOrRight.Left

            'If calucations are less than zero, the point is right of the point.  A negative number means that the start vector must
            'be rotated clockwise to align with the end vector.  This indicates the test point is to the right of the line.
            If CalculationResults < 0 Then Return LeftOrRight.Right

            'Otherwise, value can't be determined - This is because the calculation yielded 0, wich can happens when LineStartPoint, LineEndPoint
            'and TestPoint are in a straight line
            Return LeftOrRight.NotSpecified
        End Function
        ''' <summary>
        ''' Compares the angle's magnitude with zero within 0.0001 radians, so the sign is
        ''' ignored. With MatchOnTwoPi false, a full turn does not count as zero. With it true,
        ''' whole turns are stripped first.
        ''' </summary>
        Public Shared Function AngleIsZero(ByVal Radians As Double, ByVal MatchOnTwoPi As Boolean) As Boolean
            'Get the absolute value of the radians so it is easier to work with.  
            Radians = System.Math.Abs(Radians)

            'If the MatchOnTwoPi flag is set, then reduce the value by 2Pi radians while it is larger than 2Pi.
            'This value will be compared with 0 and the return value set accordingly.
            If MatchOnTwoPi Then
                While Radians > 6.2830853071795865
                    ' Abs keeps the value non-negative if a subtraction overshoots below zero,
                    ' so the loop ends at a value no larger than the limit.
                    Radians = System.Math.Abs(Radians - (Math.PI * 2))
                End While
            End If

            'Set the return value, based on whether or not the radians passed indicate a value of zero.
            Return (Radians < 0.0001)
        End Function
        ''' <summary>
        ''' Tolerance is per axis, so the match region is a square, not a circle. Points 0.0009
        ''' apart on both axes are equal even though their distance is about 0.00127.
        ''' </summary>
        Public Shared Function PointsAreEqual(ByVal Point1 As PointD, ByVal Point2 As PointD) As Boolean
            Return (Math.Abs(Point1.X - Point2.X) < 0.001 AndAlso Math.Abs(Point1.Y - Point2.Y) < 0.001)

        End Function
        ''' <summary>
        ''' Ray-casting test that counts edges crossed by a ray from SourcePoint toward positive
        ''' X; an odd count means inside. Only consecutive pairs form edges, so the closing edge
        ''' is tested only if OuterPoints repeats its first vertex at the end. Fewer than two
        ''' points give 0.
        ''' </summary>
        Public Shared Function GetCrossingNumber(ByVal SourcePoint As PointD, ByVal OuterPoints As PointD()) As Integer
            Dim EdgeCount As Integer = 0
            ' Coordinates are snapped to a 0.001 grid first, so values that differ only by
            ' floating noise compare as equal in the Y tests below.
            Dim SourcePreformatted As PointD = New PointD(Round(SourcePoint.X, 0.001, GeneralMath.RoundDirection.Closest), Round(SourcePoint.Y, 0.001, GeneralMath.RoundDirection.Closest))
            Dim OuterPreformatted As New List(Of PointD)

            For Each CurrentPoint As PointD In OuterPoints
                OuterPreformatted.Add(New PointD(Round(CurrentPoint.X, 0.001, GeneralMath.RoundDirection.Closest), Round(CurrentPoint.Y, 0.001, GeneralMath.RoundDirection.Closest)))
            Next

            For Index As Integer = 0 To OuterPreformatted.Count - 2
                ' The lower end is inclusive and the upper end exclusive, so a ray passing
                ' exactly through a shared vertex counts one of the two edges, not both.
                ' Horizontal edges never pass, which keeps the divisor below nonzero.
                If ((OuterPreformatted(Index).Y <= SourcePreformatted.Y) And (OuterPreformatted(Index + 1).Y > SourcePreformatted.Y)) Or _
                    ((OuterPreformatted(Index).Y > SourcePreformatted.Y And OuterPreformatted(Index + 1).Y <= SourcePreformatted.Y)) Then

                    ' Fraction along the edge where it reaches the ray's Y. For example, edge
                    ' (0,0)-(10,10) at Y = 4 gives 0.4 and a crossing X of 4.
                    Dim Test As Double = (SourcePreformatted.Y - OuterPreformatted(Index).Y) / (OuterPreformatted(Index + 1).Y - OuterPreformatted(Index).Y)

                    If (SourcePreformatted.X < OuterPreformatted(Index).X + Test * (OuterPreformatted(Index + 1).X - OuterPreformatted(Index).X)) Then EdgeCount += 1
                End If
            Next

            Return EdgeCount
        End Function
        ''' <summary>
        ''' Winding-number test over the same vertex list, without grid snapping. An upward edge
        ''' with the point on its left adds one; a downward edge with the point on its right
        ''' subtracts one. Nonzero means inside. The closing edge needs the first vertex
        ''' repeated, and points within the side-test tolerance of an edge add nothing.
        ''' </summary>
        Public Shared Function GetWindingNumber(ByVal SourcePoint As PointD, ByVal OuterPoints As PointD()) As Integer
            Dim EdgeCount As Integer = 0

            For Index As Integer = 0 To OuterPoints.Length - 2
                If OuterPoints(Index).Y <= SourcePoint.Y Then
                    If OuterPoints(Index + 1).Y > SourcePoint.Y AndAlso IsPointLeftOrRightOfLine(OuterPoints(Index), OuterPoints(Index + 1), SourcePoint) = LeftOrRight.Left Then EdgeCount += 1
                Else
                    If OuterPoints(Index + 1).Y <= SourcePoint.Y AndAlso IsPointLeftOrRightOfLine(OuterPoints(Index), OuterPoints(Index + 1), SourcePoint) = LeftOrRight.Right Then EdgeCount -= 1
                End If
            Next

            Return EdgeCount
        End Function
        ''' <summary>
        ''' Rounds to the nearest Tolerance step, then trims floating noise to as many decimals
        ''' as Tolerance shows. For example, Tolerance 0.125 prints as "0.125" with the decimal
        ''' at index 1 and length 5, so 3 decimals are kept.
        ''' </summary>
        Public Shared Function RoundToFraction(ByVal Value As Single, ByVal Tolerance As Single) As Single
            'Round the original value, based on the tolerance increment.
            Dim RoundedValue As Single = GeneralMath.Round(Value, Tolerance, GeneralMath.RoundDirection.Closest)

            'Create a temporary string using the tolerance string to figure out how many decimal places the tolerance number has.
            Dim TempString As String = Tolerance.ToString(System.Globalization.CultureInfo.InvariantCulture)
            ' Invariant culture guarantees "." as the separator whatever the user's locale. A
            ' comma would make IndexOf miss and keep 0 decimals.
            Dim DecimalIndex As Integer = TempString.IndexOf(".")
            Dim DecimalPlaces As Integer = 0

            'If the temporary string indicates an index of a decimal point, then set the DecimalPlaces variable
            'to the length of the string minus the index of the decimal point minus 1.
            If DecimalIndex >= 0 Then
                DecimalPlaces = TempString.Length - DecimalIndex - 1
            End If

            'Round the number to the needed amount of decimal places.
            RoundedValue = CSng(System.Math.Round(RoundedValue, DecimalPlaces))

            'Return the new value.
            Return RoundedValue
        End Function
        ''' <summary>
        ''' Euclidean distance; gives the same result as GetDistanceBetweenPoints.
        ''' </summary>
        Public Shared Function Calculate2DMagnitude(ByVal PointOne As PointD, ByVal PointTwo As PointD) As Double

            'Calculate the delta between the two points.
            Dim Delta As PointD

            Delta.X = PointTwo.X - PointOne.X
            Delta.Y = PointTwo.Y - PointOne.Y

            'Calculate the resulting distance
            Return Math.Sqrt(Delta.X * Delta.X + Delta.Y * Delta.Y)
        End Function
        ''' <summary>
        ''' The numerator is not passed through Abs, so the result may be negative. A
        ''' zero-length line makes the denominator 0 and the result non-finite.
        ''' </summary>
        Public Shared Function CalculatePointToLineDistance(ByVal SourcePoint As PointD, ByVal SourceLineStartPoint As PointD, ByVal SourceLineEndPoint As PointD) As Double
            Dim A As Double = SourceLineStartPoint.Y - SourceLineEndPoint.Y
            Dim B As Double = SourceLineEndPoint.X - SourceLineStartPoint.X
            Dim C As Double = SourceLineStartPoint.X * SourceLineEndPoint.Y - SourceLineEndPoint.X * SourceLineStartPoint.Y

            Return (A * SourcePoint.X + B * SourcePoint.Y + C) / System.Math.Sqrt((System.Math.Pow(System.Math.Abs(A), 2)) + System.Math.Pow(B, 2))
        End Function
        Public Shared Function GetDistanceBetweenPoints(ByVal PointOne As PointD, ByVal PointTwo As PointD) As Double
            Return System.Math.Sqrt((System.Math.Pow(PointTwo.X - PointOne.X, 2)) + System.Math.Pow(PointTwo.Y - PointOne.Y, 2))
        End Function
        ''' <summary>
        ''' Returns the angle in radians, from 0 up to but not including 2π, measured
        ''' counterclockwise from positive X. For example, (-1, 1) gives Atan(-1) + π = 3π/4.
        ''' For X = 0, division gives ±Infinity, which Atan maps to ±π/2. The zero vector gives
        ''' NaN.
        ''' </summary>
        Public Shared Function GetVectorArcTan(ByVal SourceVector As PointD) As Double
            Dim ReturnValue As Double

            If SourceVector.X < 0 AndAlso SourceVector.Y >= 0 Then
                ReturnValue = System.Math.Atan(SourceVector.Y / SourceVector.X) + Math.PI
            ElseIf SourceVector.X < 0 AndAlso SourceVector.Y < 0 Then
                ReturnValue = System.Math.Atan(SourceVector.Y / SourceVector.X) + Math.PI
            ElseIf SourceVector.X >= 0 AndAlso SourceVector.Y < 0 Then
                ReturnValue = System.Math.Atan(SourceVector.Y / SourceVector.X) + (2 * Math.PI)
            Else
                ReturnValue = System.Math.Atan(SourceVector.Y / SourceVector.X)
            End If

            Return ReturnValue

        End Function
        ''' <summary>
        ''' Orders points by ascending VectorComponent.Direction around BrabeRen. The output
        ''' always has the same length as the input, and an empty array returns an empty array.
        ''' </summary>
        Public Shared Function GetSortedPointsClockwise(ByVal BrabeRen As PointD, ByVal SourcePoints As PointD()) As PointD()
            Dim SourceDirectionArray(UBound(SourcePoints)) As Double
            Dim I As Integer
            Dim CurrentVector As VectorComponent

            'Get a list of the directions so that we can sort
            'them later.  This also insures that all of the
            'direction values will be positive.
            For I = 0 To UBound(SourcePoints)
                CurrentVector = New VectorComponent
                CurrentVector.GenerateFromStartPointEndPoint(BrabeRen, SourcePoints(I))
                SourceDirectionArray(I) = CurrentVector.Direction
            Next

            'Sort a copy of the points by their directions, so each
            'position holds its own point, including points sharing
            'a direction from BrabeRen.
            Dim SortedPoints As PointD() = CType(SourcePoints.Clone(), PointD())
            Array.Sort(SourceDirectionArray, SortedPoints)

            'Return the points in directional order.
            Return SortedPoints
        End Function
        ''' <summary>
        ''' Polygon centroid by the shoelace formula. It works for either winding because the
        ''' signed area divides the signed sums. For example, the unit square
        ''' (0,0),(1,0),(1,1),(0,1) gives area 1 and centroid (0.5, 0.5). Zero area, from
        ''' collinear points or fewer than three, gives non-finite results.
        ''' </summary>
        Public Shared Function CalculateCenterOfMass(ByVal SourceVerticies As PointD()) As PointD
            'Create a default point to store the centroid.
            Dim ReturnValue As PointD = PointD.Empty

            'First, create a copy of the verticies and increase the size of the array by one.  Values will be passed back
            'into the array later in the function so that the area calculation can be completed.
            ReDim Preserve SourceVerticies(SourceVerticies.Length)

            'Matching values are added to the last element in the array
            SourceVerticies(SourceVerticies.Length - 1) = SourceVerticies(0)

            'Calculate the area.  
            Dim Area As Double = 0

            ' ReDim Preserve gave this parameter a new array, so the caller's array is not
            ' extended. The appended copy of the first vertex supplies the closing edge, and
            ' stopping at Length - 2 keeps I + 1 in range.
            For I As Integer = 0 To SourceVerticies.Length - 2
                Area += (SourceVerticies(I).X * SourceVerticies(I + 1).Y) - (SourceVerticies(I + 1).X * SourceVerticies(I).Y)
            Next
            ' Signed area: positive for counterclockwise vertex order, negative for clockwise.
            Area *= 0.5

            For I As Integer = 0 To SourceVerticies.Length - 2
                ReturnValue.X += (SourceVerticies(I).X + SourceVerticies(I + 1).X) * (SourceVerticies(I).X * SourceVerticies(I + 1).Y - SourceVerticies(I + 1).X * SourceVerticies(I).Y)
            Next

            ' Cx is the sum divided by 6 × Area; in the square example, 3 / 6 = 0.5.
            ReturnValue.X = ReturnValue.X * (1 / (6 * Area))

            For I As Integer = 0 To SourceVerticies.Length - 2
                ReturnValue.Y += (SourceVerticies(I).Y + SourceVerticies(I + 1).Y) * (SourceVerticies(I).X * SourceVerticies(I + 1).Y - SourceVerticies(I + 1).X * SourceVerticies(I).Y)
            Next

            ReturnValue.Y = ReturnValue.Y * (1 / (6 * Area))

            'Return the calculated value for the centroid.
            Return ReturnValue
        End Function
    End Class
    Public Class StatusReportingHelpers
        Public Structure StandardTextAttribute
            Public Label As String
            Public Value As String

            Public Sub New(ByVal NewLabel As String, ByVal NewValue As String)
                Label = NewLabel
                Value = NewValue
            End Sub
        End Structure

        Public Shared Function GenerateAttributeLookupReport(ByVal SourceGroupID As Integer, ByVal AttributeOne As String, ByVal AttributeTwo As String, ByVal AttributeThree As String) As String
            Dim ReturnString As String = ""

            Return ReturnString
        End Function
        Public Shared Function GenerateDetailedWindowsetTemplateInformation(ByVal SourceWindowset As AWindowset) As String
            Dim ReturnString As String = ""

            Return ReturnString
        End Function

        Public Shared Function GenerateDetailedWindowTemplateInformation(ByVal SourceWindow As AWindow) As String
            Dim ReturnString As String = ""

            Return ReturnString
        End Function
        Public Shared Function GenerateDetailedAnswerReport(ByVal SourceAnswer As Answer) As String
            Dim ReturnString As String = ""

            Return ReturnString
        End Function

        Public Shared Function GenerateDetailedQuestionReport(ByVal SourceQuestion As Question) As String
            Dim ReturnString As String = ""

            Return ReturnString
        End Function

        Public Shared Function GenerateDetailedDimensionReport(ByVal SourceDimension As Dimension) As String
            Dim ReturnString As String = ""

            Return ReturnString
        End Function

        Public Shared Function GenerateDetailedMullReport(ByVal SourceMull As Mull) As String
            Dim ReturnString As String = ""

            Return ReturnString
        End Function

        Public Shared Function GenerateDetailedTemplateReport(ByVal Templates As WindowTemplateCombo) As String
            Dim ReturnString As String = ""

            Return ReturnString
        End Function

        Public Shared Function GenerateDetailedBayPropertiesReport(ByVal SourceBayProperties As BayCalculationProperties) As String
            Dim ReturnString As String = ""

            Return ReturnString
        End Function

        Public Shared Function GenerateDetailedBowPropertiesReport(ByVal SourceBowProperties As BowCalculationProperties) As String
            Dim ReturnString As String = ""

            Return ReturnString
        End Function

        Public Shared Function GenerateSimpleWindowTypeReport(ByVal SourceWindow As AWindow) As String
            Dim ReturnString As String = ""

            Return ReturnString
        End Function

        Public Shared Function GenerateQuestionChangeReport(ByVal NewQuestion As Question, ByVal OldQuestion As Question) As String
            Dim ReturnString As String = ""

            Return ReturnString
        End Function

        Public Shared Function GenerateDimensionChangeReport(ByVal NewDimension As Dimension, ByVal OldDimension As Dimension) As String
            Dim ReturnString As String = ""

            Return ReturnString
        End Function

        Public Shared Function GenerateMullTypeChangeReport(ByVal OldMull As Mull, ByVal NewMull As Mull, ByVal SourceWindowset As AWindowset) As String
            Dim ReturnString As String = ""

            Return ReturnString
        End Function

        Public Shared Function GenerateMullOptionChangeReport(ByVal OldMull As Mull, ByVal NewMull As Mull, ByVal SourceWindowset As AWindowset) As String
            Dim ReturnString As String = ""

            Return ReturnString
        End Function
        Public Shared Function GenerateWindowTransformReport(ByVal window As WeltaRia.AWindow, ByVal NewTemplates As WeltaRia.WindowTemplateCombo, ByVal OldTemplates As WeltaRia.WindowTemplateCombo) As String
            Dim ReturnString As String = ""

            Return ReturnString
        End Function

        Public Shared Function GenerateDetailedDrawingInfoReport(ByVal SourceDrawingInformation As DrawingInformation) As String
            Dim ReturnString As String = ""

            Return ReturnString
        End Function

        Public Shared Function GenerateDetailedDrawingParametricParametersReport(ByVal SourceParametricParameters As ParametricParameterList) As String
            Dim ReturnString As String = ""

            Return ReturnString
        End Function

        ''' <summary>
        ''' Joins "Label:  Value" pairs with CRLF and no trailing line break. For example,
        ''' ("W","36"),("H","48") gives "W:  36" &amp; vbCrLf &amp; "H:  48". No arguments give
        ''' an empty string.
        ''' </summary>
        Public Shared Function GenerateTextBlockFromStandardAttributes(ByVal ParamArray SourceAttributes() As StandardTextAttribute) As String
            Dim ReturnString As String = ""
            Dim I As Integer

            For I = 0 To UBound(SourceAttributes)
                ReturnString &= SourceAttributes(I).Label & ":  " & SourceAttributes(I).Value
                If I < UBound(SourceAttributes) Then
                    ReturnString &= vbCrLf
                End If
            Next

            Return ReturnString
        End Function

        ''' <summary>
        ''' Same joining for plain strings. The result is always a String despite the Object
        ''' return type. SourceList must not be Nothing.
        ''' </summary>
        Public Shared Function GenerateFromGeneralStringList(ByVal SourceList As List(Of String)) As Object
            Dim ReturnString As String = ""
            Dim I As Integer
            For I = 0 To SourceList.Count - 1
                ReturnString &= SourceList(I)
                If I < (SourceList.Count - 1) Then
                    ReturnString &= vbCrLf
                End If
            Next

            Return ReturnString
        End Function

    End Class

    Public Enum NameTypes
        DisplayName = 0
        BackendName = 1
    End Enum

    Public Enum GlassLocations
        NotSpecified = 0
        Top = 1
        Bottom = 2
        Left = 3
        Right = 4
        Center = 5
        LeftCenter = 6
        RightCenter = 7
        TopCenter = 8
        BottomCenter = 9
        Unknown = 10
        If_Applicable = 11
    End Enum

    Structure AdvPerformanceCounter
        Public PerfMon As CommonLibrary.ParadigmPerformance
        Public Running As Boolean
    End Structure
End Class
