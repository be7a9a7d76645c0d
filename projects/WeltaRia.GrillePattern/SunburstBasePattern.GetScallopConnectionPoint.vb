' Finds where a grille bar meets the edges of a scallop's glass, and adjusts glass shapes and
' their left or right facing for sunburst patterns. GetScallopConnectionPoint may split the bar at
' its midpoint, then fillets each piece against every glass segment and gathers each endpoint the
' fillet moved as a candidate. CreateComparePoint pairs each candidate with the reference point
' and its distance from FindDistanceBetweenPoints, and the nearest candidate is returned. GetRPO
' reads a radius from the window's dimensions, with a height-based formula for one corner style,
' and GetGlassShape refines the shape the base class reports using the glass's questions before
' deriving facing from the window or the glass's position.
Imports System.Math
Imports WeltaRia
Imports System.String
Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.Win32

Partial Public MustInherit Class SunburstBasePattern
    Inherits PatternLibrary

#Region "Functions that aid all pattern parts"

    ''' <summary>
    ''' Returns the candidate endpoint closest to ComparePoint. When the scallop structure, the bar
    ''' or the glass is Nothing, or no fillet moves any endpoint, no candidate is gathered and
    ''' result keeps its Nothing initial value.
    ''' </summary>
    Private Function GetScallopConnectionPoint(ByVal TempJoinery As SunburstBasePattern.JoineryInfoSunburst, ByVal oGB As GrilleBar, ByVal ComparePoint As Point) As Point
        ' Stays Nothing until the first candidate arrives, then grows by one slot per candidate
        ' through ReDim Preserve, so its upper bound always indexes the newest entry.
        Dim infoPoint As ComparePoint()
        Dim DrawnBar As GrilleBar
        Dim segment As ISegment
        Dim segment1 As ISegment = Nothing
        Dim segment2 As ISegment
        Dim segment4 As ISegment = Nothing
        Dim segment5 As ISegment
        Dim flag As Boolean
        Dim ob As LineSegment = Nothing
        Dim seg As LineSegment
        Dim oGlass As Glass
        Dim ScallopStruct As BasePatternLibrary.BaseGrilleStructure = Nothing
        Dim point1 As Point
        Dim result As Point = Nothing
        Dim DrawnBars As New GrilleBarList
        infoPoint = Nothing
        ScallopStruct = TempJoinery.ScallopJoinery.ScallopStruct
        If Not IsNothing(ScallopStruct) AndAlso Not IsNothing(oGB) Then

            oGlass = ScallopStruct.Glass
            If Not IsNothing(oGlass) Then
                Select Case oGlass.GlassShape
                    Case WindowTypes.HEXAGON, WindowTypes.OCTAGON, _
                            WindowTypes.PENTAGON, WindowTypes.RADIUS_BOTTOM_LEFT
                        ' Only a bar touching at both ends is split in two; a bar touching at one
                        ' end or neither is tested whole.
                        If oGB.StartTouch And oGB.EndTouch Then
                            DrawnBar = New GrilleBar(oGB.GrilleBarType)
                            ' Each axis starts at the midpoint of the bar. For a bar from (10,4)
                            ' to (50,4), the midpoint is (30,4). The pieces run (30,4)-(10,4) and
                            ' (30,4)-(50,4).
                            DrawnBar.DrawStartX = (oGB.DrawStartX + oGB.DrawEndX) / 2
                            DrawnBar.DrawStartY = (oGB.DrawStartY + oGB.DrawEndY) / 2
                            DrawnBar.DrawEndX = oGB.DrawStartX
                            DrawnBar.DrawEndY = oGB.DrawStartY
                            ' FlangeB pieces take the bar's own start X and FlangeL pieces its
                            ' start Y in place of the midpoint value. For other types, a vertical
                            ' bar (equal X) or a horizontal bar (equal Y) gets that coordinate
                            ' straight from the bar instead of from the averaged value.
                            Select Case DrawnBar.GrilleBarType
                                Case GrilleBarTypes.FlangeB
                                    DrawnBar.DrawStartX = oGB.DrawStartX
                                Case GrilleBarTypes.FlangeL
                                    DrawnBar.DrawStartY = oGB.DrawStartY
                                Case Else
                                    If oGB.DrawStartX = oGB.DrawEndX Then
                                        DrawnBar.DrawStartX = oGB.DrawStartX
                                    End If
                                    If oGB.DrawStartY = oGB.DrawEndY Then
                                        DrawnBar.DrawStartY = oGB.DrawStartY
                                    End If
                            End Select
                            DrawnBars.Add(DrawnBar)
                            ' Second piece runs from the midpoint to the bar's end and follows the
                            ' same flange and axis rules as the first.
                            DrawnBar = New GrilleBar(oGB.GrilleBarType)
                            DrawnBar.DrawStartX = (oGB.DrawStartX + oGB.DrawEndX) / 2
                            DrawnBar.DrawStartY = (oGB.DrawStartY + oGB.DrawEndY) / 2
                            DrawnBar.DrawEndX = oGB.DrawEndX
                            DrawnBar.DrawEndY = oGB.DrawEndY
                            Select Case DrawnBar.GrilleBarType
                                Case GrilleBarTypes.FlangeB
                                    DrawnBar.DrawStartX = oGB.DrawStartX
                                Case GrilleBarTypes.FlangeL
                                    DrawnBar.DrawStartY = oGB.DrawStartY
                                Case Else
                                    If oGB.DrawStartX = oGB.DrawEndX Then
                                        DrawnBar.DrawStartX = oGB.DrawStartX
                                    End If
                                    If oGB.DrawStartY = oGB.DrawEndY Then
                                        DrawnBar.DrawStartY = oGB.DrawStartY
                                    End If
                            End Select
                            DrawnBars.Add(DrawnBar)
                        Else
                            DrawnBars.Add(oGB)

                        End If
                    ' These radius and pentagon shapes, like any shape not listed above, keep the
                    ' bar whole.
                    Case WindowTypes.BOTTOM_LEFT_RADIUS_CORNERS, WindowTypes.BOTTOM_RIGHT_RADIUS_CORNERS, _
                    WindowTypes.RADIUS_BOTTOM_RIGHT, WindowTypes.RADIUS_CORNERS, WindowTypes.RADIUS_TOP_LEFT, _
                    WindowTypes.RADIUS_BOTTOM_LEFT, WindowTypes.BOTTOM_RADIUS, WindowTypes.PENTAGON_A, WindowTypes.PENTAGON_B, _
                    WindowTypes.PENTAGON_C, WindowTypes.PENTAGON_D, WindowTypes.PENTAGON_HALLOW_FULLY_LITTED, _
                    WindowTypes.RADIUS_LEFT, WindowTypes.RADIUS_RIGHT, WindowTypes.RADIUS_TOP_RIGHT, WindowTypes.TOP_RADIUS
                        DrawnBars.Add(oGB)
                    Case Else
                        DrawnBars.Add(oGB)
                End Select
                ' Each bar piece is tested against every segment of the glass outline, and
                ' candidates from all pieces and segments go into one list.
                For Each DrawnBar In DrawnBars
                    If Not IsNothing(DrawnBar) Then
                        segment1 = New LineSegment(DrawnBar.DrawStartX, DrawnBar.DrawStartY, DrawnBar.DrawEndX, DrawnBar.DrawEndY)
                        segment4 = segment1.CloneMe
                        ob = segment1.CloneMe
                    End If
                    For Each segment In oGlass.DOSegments
                        If Not IsNothing(DrawnBar) Then
                            ' segment1, segment4 and ob are rebuilt from the bar for every glass
                            ' segment, so each fillet starts from the bar's own line and ob holds
                            ' the endpoints that results are compared against.
                            segment1 = New LineSegment(DrawnBar.DrawStartX, DrawnBar.DrawStartY, DrawnBar.DrawEndX, DrawnBar.DrawEndY)
                            segment4 = segment1.CloneMe
                            ob = segment1.CloneMe
                        End If
                        ' Both fillet calls work on clones of the glass segment, segment2 and
                        ' segment5, one clone per call.
                        segment2 = segment.CloneMe()
                        segment5 = segment.CloneMe()
                        flag = False
                        If Not flag Then
                            ' First fillet passes the bar line first; any endpoint of segment1
                            ' that no longer matches ob afterward counts as a candidate connection
                            ' point.
                            DrawSurroundRoutines.Fillet(segment1, segment2, True)
                            seg = segment1
                            Dim blnConnected As Boolean = True
                            ' The empty Then branch means an unchanged start point adds nothing.
                            ' Coordinates are compared exactly, so even a tiny shift counts as
                            ' moved.
                            If (ob.StartX = seg.StartX And ob.StartY = seg.StartY) Then
                            Else
                                Dim xPos, yPos As Single
                                xPos = seg.StartX
                                yPos = seg.StartY
                                point1 = New Point(xPos, yPos)
                                If IsNothing(infoPoint) Then
                                    ReDim infoPoint(0)
                                Else
                                    ReDim Preserve infoPoint(UBound(infoPoint) + 1)
                                End If
                                ' Each candidate is stored together with its distance from
                                ' ComparePoint, so the final pass needs no further geometry.
                                infoPoint(UBound(infoPoint)) = CreateComparePoint(ComparePoint, point1)
                            End If
                            If (ob.EndX = seg.EndX And ob.EndY = seg.EndY) Then
                            Else
                                Dim xPos, yPos As Single
                                xPos = seg.EndX
                                yPos = seg.EndY
                                point1 = New Point(xPos, yPos)
                                If IsNothing(infoPoint) Then
                                    ReDim infoPoint(0)
                                Else
                                    ReDim Preserve infoPoint(UBound(infoPoint) + 1)
                                End If
                                infoPoint(UBound(infoPoint)) = CreateComparePoint(ComparePoint, point1)
                            End If
                            ' Second fillet repeats the test with the argument order swapped,
                            ' glass clone first and bar clone second, and reads the bar clone
                            ' segment4, so one glass segment can yield up to four candidates.
                            DrawSurroundRoutines.Fillet(segment5, segment4, True)
                            seg = segment4
                            blnConnected = True
                            If (ob.StartX = seg.StartX And ob.StartY = seg.StartY) Then
                            Else
                                Dim xPos, yPos As Single
                                xPos = seg.StartX
                                yPos = seg.StartY
                                point1 = New Point(xPos, yPos)
                                If IsNothing(infoPoint) Then
                                    ReDim infoPoint(0)
                                Else
                                    ReDim Preserve infoPoint(UBound(infoPoint) + 1)
                                End If
                                infoPoint(UBound(infoPoint)) = CreateComparePoint(ComparePoint, point1)
                            End If
                            If (ob.EndX = seg.EndX And ob.EndY = seg.EndY) Then
                            Else
                                Dim xPos, yPos As Single
                                xPos = seg.EndX
                                yPos = seg.EndY
                                point1 = New Point(xPos, yPos)
                                If IsNothing(infoPoint) Then
                                    ReDim infoPoint(0)
                                Else
                                    ReDim Preserve infoPoint(UBound(infoPoint) + 1)
                                End If
                                infoPoint(UBound(infoPoint)) = CreateComparePoint(ComparePoint, point1)
                            End If
                        End If
                    Next
                Next
            End If
        End If

        ' Now get all the compare points and seee when the smallest distance is
        Dim tempDistance As Single = 999999.0!
        Dim TempComparePoint As ComparePoint
        If Not IsNothing(infoPoint) Then

            'Now we get the shorted distance and obtain the point that relates to this

            For Each TempComparePoint In infoPoint
                ' The strict less-than keeps the first of equal distances, and a candidate at
                ' 999999 or farther is never chosen. For distances 12, 5 and 5 the first 5 wins
                ' and its Point2, the moved endpoint, is returned.
                If TempComparePoint.DistanceBetweenPoints < tempDistance Then
                    tempDistance = TempComparePoint.DistanceBetweenPoints
                    result = TempComparePoint.Point2
                End If
            Next


        End If
        Return result
    End Function

    ''' <summary>
    ''' Straight-line distance: for (1,2) and (4,6) the differences are 3 and 4, giving the square
    ''' root of 9 + 16, which is 5. Abs does not change the result because the differences are
    ''' squared.
    ''' </summary>
    Private Function FindDistanceBetweenPoints(ByVal point1 As Point, ByVal point2 As Point) As Single
        Dim result As Single
        Dim FirstX As Single = point1.X
        Dim SecondX As Single = point2.X
        Dim xDifference As Single
        Dim FirstY As Single = point1.Y
        Dim SecondY As Single = point2.Y
        Dim yDifference As Single
        xDifference = Abs(FirstX - SecondX)
        yDifference = Abs(FirstY - SecondY)
        result = Convert.ToSingle(Sqrt(((xDifference) ^ 2) + ((yDifference) ^ 2)))
        Return result
    End Function

    ''' <summary>
    ''' Point1 holds the reference point and Point2 the candidate, and GetScallopConnectionPoint
    ''' returns Point2 of the nearest pair.
    ''' </summary>
    Private Function CreateComparePoint(ByVal oPoint1 As Point, ByVal oPoint2 As Point) As ComparePoint
        Dim result As New ComparePoint
        result.Point1 = oPoint1
        result.Point2 = oPoint2
        Dim value As Single
        value = FindDistanceBetweenPoints(oPoint1, oPoint2)
        result.DistanceBetweenPoints = value
        Return result
    End Function

    ''' <summary>
    ''' A Radius_Of_Peak dimension takes priority. Failing that, the two bottom radius corner shapes
    ''' fall back to Radius_of_Left_Corner_Stiles, and any other case leaves result at 0.
    ''' </summary>
    Private Function GetRPO() As Single
        Dim result As Single
        If Not IsNothing(window.Dimensions.FindByType(MeasurementTypes.Radius_Of_Peak)) Then
            result = window.Dimensions.FindByType(MeasurementTypes.Radius_Of_Peak).Value
        ElseIf window.WindowType = WindowTypes.BOTTOM_LEFT_RADIUS_CORNERS _
        Or window.WindowType = WindowTypes.BOTTOM_RIGHT_RADIUS_CORNERS Then
            If Not IsNothing(window.Dimensions.FindByType(MeasurementTypes.Radius_of_Left_Corner_Stiles)) Then
                result = window.Dimensions.FindByType(MeasurementTypes.Radius_of_Left_Corner_Stiles).Value
            End If
        End If

        ' For BOTTOM_LEFT_RADIUS_CORNERS this replaces any value found above. Division binds
        ' first: Height 60 and Width 40 give 60 - 20 = 40.
        If (window.WindowType = WindowTypes.BOTTOM_LEFT_RADIUS_CORNERS) Then
            result = window.Height - window.Width / 2
        End If

        Return result
    End Function

#End Region

    ''' <summary>
    ''' Shape and Facing start from what the base class reports and are then adjusted in place, so
    ''' later steps see the earlier changes.
    ''' </summary>
    Public Overrides Sub GetGlassShape(ByVal SourceGlass As Glass, ByRef Shape As WindowTypes, _
    ByRef Facing As FacingTypes)
        MyBase.GetGlassShape(SourceGlass, Shape, Facing)
        ''correct utlization of new rectangle glass shape
        ''then override and set facing
        If Shape = WindowTypes.RECTANGLE Then
            ' A positive FloatValue in the Rectangle Shape Type answer replaces RECTANGLE with the
            ' shape whose enum value it holds; zero, a negative value, or a missing question or
            ' answer keeps RECTANGLE.
            If Not IsNothing(SourceGlass.Questions("Rectangle Shape Type")) AndAlso Not IsNothing(SourceGlass.Questions("Rectangle Shape Type").CurrentAnswer) Then
                If SourceGlass.Questions("Rectangle Shape Type").CurrentAnswer.FloatValue > 0 Then
                    Shape = SourceGlass.Questions("Rectangle Shape Type").CurrentAnswer.FloatValue
                End If
            End If
        End If
        ' A No answer maps every pentagon variant to BOTTOM_RADIUS, including a pentagon just
        ' chosen from the rectangle answer.
        If SourceGlass.Questions.Item("Lower Rectangle Pattern").CurrentStringValue = "No" Then
            Select Case Shape
                Case WindowTypes.PENTAGON_A, WindowTypes.PENTAGON_B, _
                        WindowTypes.PENTAGON_C, WindowTypes.PENTAGON_D, _
                        WindowTypes.PENTAGON_HALLOW_FULLY_LITTED, WindowTypes.PENTAGON
                    Shape = WindowTypes.BOTTOM_RADIUS
            End Select
        End If
        ' Only the listed shapes get a left or right facing; any other shape gets None, replacing
        ' whatever the base class set.
        Select Case Shape
            Case WindowTypes.BOTTOM_LEFT_RADIUS_CORNERS, WindowTypes.BOTTOM_RIGHT_RADIUS_CORNERS, _
                    WindowTypes.RADIUS_BOTTOM_RIGHT, WindowTypes.RADIUS_CORNERS, WindowTypes.RADIUS_TOP_LEFT, _
                    WindowTypes.RADIUS_BOTTOM_LEFT, WindowTypes.BOTTOM_RADIUS, WindowTypes.PENTAGON_A, WindowTypes.PENTAGON_B, _
                    WindowTypes.PENTAGON_C, WindowTypes.PENTAGON_D, WindowTypes.PENTAGON_HALLOW_FULLY_LITTED, _
                    WindowTypes.RADIUS_LEFT, WindowTypes.RADIUS_RIGHT, WindowTypes.RADIUS_TOP_RIGHT, _
                    WindowTypes.TOP_RADIUS, WindowTypes.RECTANGLE, WindowTypes.PENTAGON, WindowTypes.QUATREFOIL_BOTTOM_RADIUS
                If window.Facing = FacingTypes.None Then
                    ' The glass faces the side of the window it starts in. With window StartX 0
                    ' and Width 100, a glass at StartX 30 faces Left, while one at exactly 50
                    ' faces Right because the test is strictly less-than.
                    If SourceGlass.StartX < window.StartX + window.Width / 2 Then
                        Facing = FacingTypes.Left
                    Else
                        Facing = FacingTypes.Right
                    End If
                Else
                    Facing = window.Facing
                End If
            Case Else
                Facing = FacingTypes.None
        End Select
    End Sub

End Class
