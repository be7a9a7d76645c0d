' Helpers that size radius grille bars and choose hub settings, plus the nested data types and the
' CNC-to-lite builder that go with them. GetFENMEROGlassShape picks a window shape from the glass,
' its answers and the window proportions. SetStandardHubSettings stores that shape as HubShape,
' may adjust it, adds a width-band lookup key and then looks up the standard hub settings.
' GetRadiusBarProperties reads that HubShape and fills a HubValues from one radius bar's segments.
' Its radius, width and height values are filled only where the matching setting is positive.
' GlassGrilleCNC runs a fixed sequence of parsing steps from its constructors to turn CNC segments
' into sorted TDL lites.
Imports WeltaRia
Partial Public Class GrilleAppQuestionFiltering_Grids
    Inherits VSAPKLibrary


    ''' <summary>
    ''' Fills CurrentHubValues from one bar, using oHubSettings.HubValues as switches: major/minor
    ''' radius, center-to-center width and height are each recomputed only when the matching setting
    ''' is above zero, and fields that are not switched on are left as they were. It returns at once
    ''' when the bar or its GrilleBar is Nothing. It also returns early when oGlass is Nothing, but
    ''' only in the elliptical height branches. ow is read only for the thickness fallback and the
    ''' LaGuardiaMinorSpring center test.
    ''' </summary>
    Private Sub GetRadiusBarProperties(ByVal radbar As GrilleBarBom, ByVal ow As AWindow, ByVal oGlass As Glass, ByVal CurrentHubValues As HubValues, ByVal oHubSettings As HubSettings)


        'if new gettings calculations for Laguardia and other new window types, check the gettings code - the radbar mods are done there
        '#930


        Dim threshold As Single = 1 / 32.0          'set up threshold value for Round Corners check
        Dim BarThickness As Single = 0
        ' Half a degree expressed in radians, about 0.0087.
        Dim tolerance As Object = 0.5 / 180 * System.Math.PI

        Dim radsegments As List(Of RadiusSegment)
        Dim radsegment As RadiusSegment = Nothing
        ' StartP and EndP are reused: the width section fills them from the draw points, then the
        ' height section refills them from the bar end points.
        Dim StartP As Point
        Dim EndP As Point

        'START 1821
        If radbar Is Nothing Then Exit Sub
        'START 1873
        If radbar.GrilleBar Is Nothing Then Exit Sub
        'END 1873
        BarThickness = radbar.BarThickness
        ' A bar with no positive thickness of its own takes the grille app thickness, so the
        ' half-thickness offsets below never see zero from an unset bar.
        If BarThickness <= 0 Then BarThickness = ow.Grilleapp.BarThickness
        ' The shape stored by SetStandardHubSettings; the width and height sections branch on it.
        Dim fenmero As WindowTypes = oHubSettings.HubShape

        'Start 1963
        'reorder so computations on CenterX, bug 1339, 1340, 1341, 1342, 1343
        If oHubSettings.HubValues.MajorRadius > 0 Or oHubSettings.HubValues.MinorRadius > 0 Then
            ' Only radius segments are gathered; line segments play no part in the radius values.
            radsegments = New List(Of RadiusSegment)
            For Each Seg As ISegment In radbar.GrilleBar.GrilleBarSegments
                Select Case Seg.SegmentType
                    Case SegmentTypes.RadiusSegment
                        radsegment = CType(Seg, RadiusSegment)
                        radsegments.Add(radsegment)
                End Select
            Next

            ' These sentinels stay in place if no radius segment survives the filtering below.
            ' MajorRadius would then become Single.MinValue plus half a thickness, and MinorRadius
            ' would become Single.MaxValue plus half a thickness.
            Dim largestradius As Single = Single.MinValue
            Dim smallestradius As Single = Single.MaxValue
            Dim similarRadii As New List(Of RadiusSegment)
            Dim otherRadsegment As RadiusSegment
            ' Concentric filter: for every pair of distinct arcs that share an exact center, the
            ' larger one is marked for removal. For example, radii 10 and 11 on one center leave
            ' only 10. The pair is visited in both orders, so 11 is listed twice. Arcs with equal
            ' radius on one center are never marked, so both stay.
            For Each radsegment In radsegments
                For Each otherRadsegment In radsegments

                    'Start 1873 - bug 1339
                    If (radsegment IsNot otherRadsegment) AndAlso (radsegment.CenterX = otherRadsegment.CenterX AndAlso radsegment.CenterY = otherRadsegment.CenterY) Then
                        If radsegment.Radius > otherRadsegment.Radius Then similarRadii.Add(radsegment)
                        If otherRadsegment.Radius > radsegment.Radius Then similarRadii.Add(otherRadsegment)
                    End If
                    'end 1873
                Next

            Next

            ' One Remove call runs per listed entry. When an arc is listed twice, the second call
            ' finds nothing and the list is left unchanged.
            For Each radsegment In similarRadii
                radsegments.Remove(radsegment)
            Next

            ' The smallest radius is kept as well as the largest so that MinorRadius can be set.
            ' Both come from the arcs left after the concentric filter.
            For Each radsegment In radsegments
                largestradius = Math.Max(radsegment.Radius, largestradius)
                'why do we need to test min radius if max radius is used for arch and gal - bc we have to figure out if the arch or gal is a spring or lunette
                'but the find routines are in arch and gal, not here
                smallestradius = Math.Min(radsegment.Radius, smallestradius)
            Next
            ' Half the bar thickness is added to move from the arc to the bar's outer edge: a
            ' surviving radius of 20 with a thickness of 0.75 gives 20.375.
            CurrentHubValues.MajorRadius = largestradius + BarThickness / 2
            'START 1873
            'bug 1342
            CurrentHubValues.MinorRadius = smallestradius + BarThickness / 2

            'END 1873
        End If

        'get center to center length
        'this is the spacing in between multiple structures - ie sologram - could be thought of as the stem thickness
        StartP = Nothing
        EndP = Nothing

        'set up value for shapes
        'bug 881
        If oHubSettings.HubValues.CenterToCenterHubWidth > 0 Then
            ' The draw start and end points are the default span when fewer than two line segments
            ' exist.
            StartP = New Point(radbar.GrilleBar.DrawStartX, radbar.GrilleBar.DrawStartY)
            EndP = New Point(radbar.GrilleBar.DrawEndX, radbar.GrilleBar.DrawEndY)
            'The following code was designed to fix bug 5743,
            'but actually created a problem bug 5763, so thus the code was changed
            Dim linethingy As LineSegment = Nothing
            Dim linethingy2 As LineSegment = Nothing
            ' Only the first two line segments in list order are used; any further line segments
            ' are ignored.
            For Each seg As ISegment In radbar.GrilleBar.GrilleBarSegments
                Select Case seg.SegmentType
                    Case SegmentTypes.LineSegment
                        If linethingy Is Nothing Then
                            linethingy = CType(seg, LineSegment)
                        ElseIf linethingy2 Is Nothing Then
                            linethingy2 = CType(seg, LineSegment)
                        End If
                End Select
            Next
            ' With two line segments, each X is replaced by the horizontal midpoint of its line.
            ' For example, a line from x=10 to x=4 gives 4 + 6/2 = 7. Y values are left from the
            ' draw points and do not enter the width.
            If Not linethingy Is Nothing AndAlso Not linethingy2 Is Nothing Then
                Dim xVal As Single = Single.MaxValue
                Dim largestXVal As Single = Single.MinValue
                xVal = Math.Min(linethingy.StartX, linethingy.EndX)
                largestXVal = Math.Max(linethingy.StartX, linethingy.EndX)
                StartP.X = xVal + Math.Abs(xVal - largestXVal) / 2
                xVal = Single.MaxValue
                largestXVal = Single.MinValue
                xVal = Math.Min(linethingy2.StartX, linethingy2.EndX)
                largestXVal = Math.Max(linethingy2.StartX, linethingy2.EndX)
                EndP.X = xVal + Math.Abs(xVal - largestXVal) / 2
            End If

            '#930
            CurrentHubValues.CenterToCenterHubWidth = System.Math.Abs(EndP.X - StartP.X)
            'bug 881
            Select Case fenmero
                Case WindowTypes.LaGuardiaMinorArch
                    ' LaGuardiaMinorArch replaces the measured span with the diameter at the bar's
                    ' center line. For example, OSRadius 12 with thickness 1 gives (12 - 0.5) * 2
                    ' = 23.
                    CurrentHubValues.CenterToCenterHubWidth = (radbar.OSRadius - (radbar.BarThickness / 2)) * 2        'bug 969
                Case WindowTypes.LaGuardiaMinorSpring
                    ' LaGuardiaMinorSpring keeps the measured span but removes one full bar
                    ' thickness, so 30 with thickness 1 becomes 29.
                    CurrentHubValues.CenterToCenterHubWidth = CurrentHubValues.CenterToCenterHubWidth - BarThickness
            End Select
        End If

        'get height
        If oHubSettings.HubValues.HubHeight > 0 Then
            ' By default the height is the vertical distance between the bar's end points, always
            ' zero or more because of Abs.
            StartP = New Point(radbar.StartX, radbar.StartY)
            EndP = New Point(radbar.EndX, radbar.EndY)
            CurrentHubValues.HubHeight = System.Math.Abs(EndP.Y - StartP.Y)
            ' Only a bar whose ends are within 1/32 of the same height gets a shape-specific
            ' height. For any other bar, or any shape not listed below, the end-point height
            ' stands.
            If CurrentHubValues.HubHeight - 0 < threshold Then
                Select Case fenmero
                    Case WindowTypes.Elliptical
                        '3/4/07 need to look at the sloped value, not the bar end point 
                        'rewriting to find the y values 
                        '11/22/07 Bug 1504
                        'get the draw start and end points

                        If oGlass Is Nothing Then Exit Sub
                        ' The start Y begins as the glass DOStartY and is replaced by the first
                        ' segment's start point whenever the bar has segments.
                        Dim Elipsestart As Single = 0
                        Dim ElipseEnd As Single = 0

                        Elipsestart = oGlass.DOStartY
                        If radbar.GrilleBar.GrilleBarSegments.Count > 0 Then
                            Dim p As System.Drawing.PointF = radbar.GrilleBar.GrilleBarSegments(0).GetStartPoint
                            Elipsestart = p.Y
                        End If
                        ' The end is the grille bar's center Y plus its radius. The height is
                        ' replaced only when the bar's CenterY is less than the start Y. For
                        ' example, a start of 5 and an end of 10 + 8 = 18 give a height of 13.
                        ElipseEnd = radbar.GrilleBar.CenterY + radbar.GrilleBar.Radius
                        If radbar.CenterY < Elipsestart Then CurrentHubValues.HubHeight = ElipseEnd - Elipsestart

                    Case WindowTypes.LaGuardiaMinorSpring
                        ' Only arcs centered exactly on the window's horizontal middle are kept.
                        ' For example, StartX 0 and Width 40 keep arcs with CenterX 20. The test
                        ' is an exact Single comparison, so a center that is off by rounding is
                        ' dropped.
                        radsegments = New List(Of RadiusSegment)
                        For Each Seg As ISegment In radbar.GrilleBar.GrilleBarSegments
                            Select Case Seg.SegmentType
                                Case SegmentTypes.RadiusSegment
                                    radsegment = CType(Seg, RadiusSegment)
                                    'bug#710
                                    If radsegment.CenterX = (ow.StartX + (ow.Width / 2)) Then
                                        radsegments.Add(radsegment)
                                    End If
                            End Select
                        Next

                        ' This is the same concentric filter as for the radii: of two arcs on one
                        ' center, only the smaller survives.
                        Dim similarRadii As New List(Of RadiusSegment)
                        Dim otherRadsegment As RadiusSegment

                        For Each radsegment In radsegments
                            For Each otherRadsegment In radsegments
                                If (radsegment IsNot otherRadsegment) AndAlso (radsegment.CenterX = otherRadsegment.CenterX AndAlso radsegment.CenterY = otherRadsegment.CenterY) Then
                                    If radsegment.Radius > otherRadsegment.Radius Then similarRadii.Add(radsegment)
                                    If otherRadsegment.Radius > radsegment.Radius Then similarRadii.Add(otherRadsegment)
                                End If
                            Next
                        Next

                        For Each radsegment In similarRadii
                            radsegments.Remove(radsegment)
                        Next

                        ' An arc whose start angle is under pi adds its CenterY + Radius to the
                        ' top extreme; any other arc adds its CenterY - Radius to the bottom
                        ' extreme. For example, center 10 radius 5 at angle 0 and center 8 radius
                        ' 4 at angle 3.5 give 15 - 4 = 11. If either group is empty, its sentinel
                        ' stays in the subtraction.
                        Dim largestY As Single = Single.MinValue
                        Dim smallestY As Single = Single.MaxValue
                        For Each radsegment In radsegments
                            If radsegment.StartAngle < Math.PI Then
                                largestY = Math.Max(radsegment.CenterY + radsegment.Radius, largestY)
                            Else
                                smallestY = Math.Min(radsegment.CenterY - radsegment.Radius, smallestY)
                            End If
                        Next

                        CurrentHubValues.HubHeight = largestY - smallestY


                    Case WindowTypes.PrimeEllipticalB
                        '11/21/07 Bug 1506
                        'get the draw start and end points
                        If oGlass Is Nothing Then Exit Sub
                        ' starty becomes the lowest start Y over every segment. With no segments
                        ' it stays Single.MaxValue.
                        Dim starty As Single = Single.MaxValue
                        Dim EndY As Single = 0
                        If radbar.GrilleBar.GrilleBarSegments.Count > 0 Then
                            Dim test As ISegment
                            For Each test In radbar.GrilleBar.GrilleBarSegments
                                starty = Math.Min(test.GetStartPoint.Y, starty)
                            Next
                        End If
                        EndY = radbar.GrilleBar.CenterY + radbar.GrilleBar.Radius
                        ' The end is the grille bar's center Y plus radius. The height is replaced
                        ' only when the bar's CenterY is less than the lowest start Y.
                        If radbar.CenterY < starty Then CurrentHubValues.HubHeight = EndY - starty
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Picks the shape used as HubShape. Without glass it is simply the window shape. With glass it
    ''' starts from the glass shape, may map it to a counterpart when the lower rectangle pattern is
    ''' answered No, and may finally be overridden by the window proportion test.
    ''' </summary>
    Private Function GetFENMEROGlassShape(ByVal oGlass As Glass, ByVal window As AWindow) As WindowTypes
        GetFENMEROGlassShape = window.Shape

        Dim q As Question
        If Not oGlass Is Nothing Then
            GetFENMEROGlassShape = oGlass.GlassShape

            ' The result is checked for Nothing before use, so the glass may lack this question
            ' without error.
            q = oGlass.Questions("Lower Rectangle Pattern")
            ' Only the exact answer text "No" triggers the mapping. Any other answer, or no
            ' answer, keeps the glass shape.
            If Not q Is Nothing AndAlso q.CurrentStringValue = "No" Then
                'pick off all grilles that put in the notch lower rectangle path
                Select Case GetFENMEROGlassShape
                    Case WindowTypes.PrimeElliptical
                        '22=WindowTypes.PrimeElliptical T
                        '21 = WindowTypes.PrimeElliptical B()
                        GetFENMEROGlassShape = WindowTypes.PrimeEllipticalB
                    Case WindowTypes.VictorianGothic
                        '16=WindowTypes.VictorianGothic
                        '18=WindowTypes.Elliptical
                        GetFENMEROGlassShape = WindowTypes.Elliptical
                    Case WindowTypes.WideCapped
                        '27=WindowTypes.WideCapped
                        '26=WindowTypes.GGO_Capped
                        GetFENMEROGlassShape = WindowTypes.GGO_Capped
                    Case WindowTypes.FourInOneRectangle
                        '14=WindowTypes.FourInOneRectangle
                        '12=WindowTypes.FourPanelRectangle
                        GetFENMEROGlassShape = WindowTypes.FourPanelRectangle
                    Case WindowTypes.PrimeArchedDiamond
                        '24=WindowTypes.PrimeArchedDiamond
                        '23=WindowTypes.SquaredArchedDiamond
                        GetFENMEROGlassShape = WindowTypes.SquaredArchedDiamond
                    Case WindowTypes.HorizontalOval
                        '17=WindowTypes.HorizontalOval
                        '19=WindowTypes.VerticalOval
                        GetFENMEROGlassShape = WindowTypes.VerticalOval
                    Case WindowTypes.HorizontalOblong
                        '15=WindowTypes.HorizontalOblong
                        '13=WindowTypes.VerticalOblong
                        GetFENMEROGlassShape = WindowTypes.VerticalOblong
                End Select
            End If

            'for grilles that have a rectangle base and dont declare the w:h:t correctly
            Dim TheFENMERO As WindowTypes = window.Shape
            ' This test reads the window's shape, not the glass-derived result above, so it can
            ' override any mapping just made. It only runs when glass is present.
            Select Case TheFENMERO
                Case WindowTypes.Elliptical
                    ' A window whose width is twice its height within 0.25 is treated as a
                    ' rectangle. For example, width 48 and height 24.1 give |24 - 24.1| = 0.1, so
                    ' FourPanelRectangle is used.
                    Dim ds As Single = 0.25     'set up delta value
                    'If the Width/2.0 = height ( within a .25 tolerance ) 
                    'then we know that we will call a square
                    If Math.Abs(window.Width / 2 - window.Height) <= ds Then
                        GetFENMEROGlassShape = WindowTypes.FourPanelRectangle
                    End If
            End Select
        End If
    End Function

    ''' <summary>
    ''' The shape is derived from oHubSettings.oGlass and oHubSettings.window, but the width band
    ''' reads the window parameter. HubShape and ExtraLookupParam must both be set before
    ''' LookupStandardHubSettings at the end, which reads the finished settings.
    ''' </summary>
    Private Sub SetStandardHubSettings(ByVal window As AWindow, ByRef oHubSettings As HubSettings)
        oHubSettings.HubShape = GetFENMEROGlassShape(oHubSettings.oGlass, oHubSettings.window)
        
        'changes made to allow normal rb's with JE's
        'identified the problem is the work type.  The fenmero sets work type at the glass level
        'the grille was given a standard work type of A. there should be no work type for a standard 
        'set the hub shape to not be based on work type

        Dim q As Question
        ' For these four shapes, a glass whose "Radius Bar Type" answer has the backend name
        ' "Normal" is sized as a plain Elliptical. When there is no glass, q stays Nothing and the
        ' shape is kept.
        Select Case oHubSettings.HubShape
            Case WindowTypes.PrimeEllipticalB, WindowTypes.PrimeElliptical, WindowTypes.SquaredArchedDiamond, WindowTypes.PrimeArchedDiamond
                If Not oHubSettings.oGlass Is Nothing Then q = oHubSettings.oGlass.Questions("Radius Bar Type")
                If Not q Is Nothing AndAlso Not q.CurrentAnswer Is Nothing AndAlso q.CurrentAnswer.BackendName = "Normal" Then
                    oHubSettings.HubShape = WindowTypes.Elliptical
                End If
        End Select

        '#958

        Select Case oHubSettings.window.Grilleapp.GAI
            ' Only these two GAI values add a width band, and only for rectangle and vertical
            ' oblong hubs. Every other hub is looked up without ExtraLookupParam being set here.
            Case 20, 5
                Select Case oHubSettings.HubShape
                    Case WindowTypes.FourPanelRectangle, WindowTypes.VerticalOblong
                        Dim shapeW As Single = window.Width
                        ' Bands are split at 24 and 90, with each boundary going to the upper
                        ' band. Width 24 gives "<90", width 36 gives "<90", and width 90 gives
                        ' ">=90".
                        If (shapeW < 24) Then
                            oHubSettings.ExtraLookupParam = "HubRange <24"
                        ElseIf (shapeW < 90) Then
                            oHubSettings.ExtraLookupParam = "HubRange <90"
                        Else
                            oHubSettings.ExtraLookupParam = "HubRange >=90"
                        End If
                End Select
        End Select
        ' This must stay last so the lookup sees the final shape and band key.
        oHubSettings.LookupStandardHubSettings()
    End Sub

    ''' <summary>
    ''' Orders notch locations by Length alone. Nothing sorts before any notch and two Nothings are
    ''' equal. For example, lengths 3 and 5 compare as -1 when ascending and 1 when descending.
    ''' </summary>
    Public Class NotchCompare : Implements System.Collections.Generic.IComparer(Of NotchLocation)
        Private _sortOrder As eSortOrder
        Public Property SortOrder() As eSortOrder
            Get
                Return _sortOrder
            End Get
            Set(ByVal Value As eSortOrder)
                _sortOrder = Value
            End Set
        End Property


        ''' <summary>
        ''' With no argument the order is ascending.
        ''' </summary>
        Public Sub New()
            Me.New(eSortOrder.Ascending)
        End Sub

        Public Sub New(ByVal sortOrder As eSortOrder)
            _sortOrder = sortOrder
        End Sub

        Public Function Compare(ByVal x As NotchLocation, ByVal y As NotchLocation) As Integer Implements System.Collections.Generic.IComparer(Of NotchLocation).Compare
            If x Is Nothing AndAlso y Is Nothing Then Return 0
            If x Is Nothing Then Return -1
            If y Is Nothing Then Return 1

            Dim xLength As Single = x.Length
            Dim yLength As Single = y.Length


            ' None makes every pair equal, so sorting with it leaves no defined order by length.
            If Me.SortOrder = eSortOrder.None OrElse xLength = yLength Then
                Return 0
            ElseIf xLength > yLength Then
                If Me.SortOrder = eSortOrder.Ascending Then
                    Return 1
                Else
                    Return -1
                End If
            Else
                If Me.SortOrder = eSortOrder.Ascending Then
                    Return -1
                Else
                    Return 1
                End If
            End If
        End Function
    End Class
    ''' <summary>
    ''' Bill-of-material data for one grille bar. GetRadiusBarProperties reads its GrilleBar,
    ''' BarThickness, OSRadius, end points and CenterY.
    ''' </summary>
    Public Class GrilleBarBom
        Public BarAngle As Double
        Public Quantity As Integer
        Public BarCutAngle() As Single
        Public OSRadius As Single
        Public ISRadius As Single
        Private _Notches As List(Of NotchLocation)
        Public Property Notches() As List(Of NotchLocation)
            Get
                ' The list is created on first read, so reading Notches never yields Nothing, even
                ' after Nothing has been assigned to it.
                If _Notches Is Nothing Then
                    _Notches = New List(Of NotchLocation)()
                End If
                Return _Notches
            End Get
            Set(ByVal Value As List(Of NotchLocation))
                _Notches = Value
            End Set
        End Property
        Public NumberOfNotches As NumberOfNotches
        Public Length As Single
        Public StartX As Double
        Public StartY As Double
        Public EndX As Double
        Public EndY As Double
        Public CenterX As Double
        Public CenterY As Double
        Public BarType As GrilleBarTypes
        Public BarType_Radius As RadiusGrilleBarBOMType
        Public BarThickness As Single
        Public EndWorkType As EndWorkTypes
        Public GrilleBar As GrilleBar
        Public BarIsWideCheckrail As Boolean
        Public bStartSplit As Boolean
        Public bEndSplit As Boolean
        Public StartCopeAngle As Single
        Public EndCopeAngle As Single
    End Class
    ''' <summary>
    ''' One notch on a bar; Length is the key NotchCompare sorts by.
    ''' </summary>
    Public Class NotchLocation
        Public x As Single
        Public y As Single
        Public Length As Single
        Public CutAngle As Single
        Public NotchType As NotchTypes
        Public NotchCenterP As Point
        Public NotchWidth As Single
        Public NotchBarThickness As Single
        Public GrilleBar As GrilleBar
        Public BarIsWideCheckrail As Boolean
    End Class
    ''' <summary>
    ''' Grille settings carried by value. Because this is a structure, a collection created by the
    ''' getter is stored only in the instance the getter ran on. Reading the property through a copy
    ''' creates a new collection each time.
    ''' </summary>
    Public Structure GrilleSettings
        Public Coping_Offset_4_Sides As Single
        Public Coping_Offset As OffsetOrientation
        Public Glass_Based As Boolean
        Public Stem_Thickness_X_Intersection As Single
        Public Stem_Thickness_X_Intersection_WideCR As Single
        Public Stem_Thickness_T_Intersection As Single
        Public Radius_Stem_Thickness As Single
        Public ParseSettings As ParseSettings
        Public Bar_Width_4_Length_Calc As Single
        Public Bar_Width_4_Length_Calc_at_T_Intersection As Single
        Public BarEdgeToStemOffsetForLength As Single
        Public BarThickness As Single
        Public HasGrilles As Boolean
        Public SplitBarAtWideCheckRail As Boolean
        Public CopingAngleBar As Single
        Public CopingAngleSash As Single
        Private _GrilleDrawingSettings As DrawingDimensionPropertiesCollection
        Public Property GrilleDrawingSettings() As DrawingDimensionPropertiesCollection
            Get
                If _GrilleDrawingSettings Is Nothing Then
                    _GrilleDrawingSettings = New DrawingDimensionPropertiesCollection()
                End If
                Return _GrilleDrawingSettings
            End Get
            Set(ByVal Value As DrawingDimensionPropertiesCollection)
                _GrilleDrawingSettings = Value
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' Drawing options for grille dimensions. Each enum field defaults to its first member (None,
    ''' Center_Of_Bar, Continuous_And_Baseline, Glass) until set.
    ''' </summary>
    Public Class DrawingDimensionProperties
        Public DimensionStartPoint As DimensionStartPointEnum
        Public RadiusDimensionLocation As RadiusDimensionLocationEnum
        Public NotchLocation As NotchLocationEnum
        Public DrawCutAngles As Boolean
        Public LayerName As String
        Public DrawSpokeLengths As Boolean
        Public DrawGrilleDimensions As Boolean
        Public GrilleDimensionType As GrilleDimensionTypes

        'Start 2064 - 07/26/13
        Public Enum RadiusDimensionLocationEnum
            None
            Outside_Radius
            Center
            Inside_Radius
        End Enum
        Public Enum NotchLocationEnum
            Center_Of_Bar
            Notch_Reported_In_BOM
        End Enum
        Public Enum GrilleDimensionTypes
            Continuous_And_Baseline
            Continuous_Only
            Baseline_Only
        End Enum
        Public Enum DimensionStartPointEnum
            Glass
            Daylight_Opening
            End_Of_Bar
        End Enum
        'End 2064 - 07/26/13
    End Class

    ''' <summary>
    ''' A typed list over CollectionBase. Add accepts only DrawingDimensionProperties, so the cast
    ''' in Item always succeeds. An index outside the list throws from the underlying list.
    ''' </summary>
    Public Class DrawingDimensionPropertiesCollection
        Inherits System.Collections.CollectionBase
        Public Sub Add(ByVal mulladj As DrawingDimensionProperties)

            List.Add(mulladj)

        End Sub
        Default Public Overloads Overridable ReadOnly Property Item(ByVal index As Integer) As DrawingDimensionProperties
            Get

                Return CType(List.Item(index), DrawingDimensionProperties)

            End Get

        End Property

    End Class
    Partial Public Class GlassGrilleCNC
        Private m_oWindow As AWindow
        Private m_oGlass As Glass

        ''' <summary>
        ''' Every segment list and the lite list are created empty on first read, so their getters
        ''' never return Nothing.
        ''' </summary>
        Private m_alAllDLOSegments As SegmentList
        Private m_alSplitDLOSegments As SegmentList

        Private m_alCNCSegments As SegmentList
        Private m_alAllCNCSegments As SegmentList
        Private m_alCNCEndCapSegments As SegmentList

        Private m_alTDLLite As List(Of TDLLite)

        Private m_iTotalLiteCount As Integer
        Private m_iRadiusLiteCount As Integer
        Private m_iRectangelLiteCount As Integer
        Private m_iPolygonLiteCount As Integer

        Private m_alGrilleBars As GrilleBarList
        ''' <summary>
        ''' Both tolerances are set in BuildTDLFromCNC, not in the field declarations.
        ''' </summary>
        Private m_ArcTol As Single          'increased arc tolerance
        Private m_LineTol As Single     'decreased line tolerance 
        Private _DuplicateTDLLites As List(Of TDLLite)

        ''' <summary>
        ''' Unlike the other lists, this one has no lazy creation and stays Nothing until assigned.
        ''' </summary>
        Public Property DuplicateTDLLites() As List(Of TDLLite)
            Get
                Return _DuplicateTDLLites
            End Get
            Set(ByVal Value As List(Of TDLLite))
                _DuplicateTDLLites = Value
            End Set
        End Property

        Private Property oWindow() As AWindow
            Get
                Return m_oWindow
            End Get
            Set(ByVal Value As AWindow)
                m_oWindow = Value
            End Set
        End Property

        Public Property oGlass() As Glass
            Get
                Return m_oGlass
            End Get
            Set(ByVal Value As Glass)
                m_oGlass = Value
            End Set
        End Property

        Public Property AllDLOSegments() As SegmentList
            Get
                If IsNothing(m_alAllDLOSegments) Then
                    m_alAllDLOSegments = New SegmentList
                End If
                Return m_alAllDLOSegments
            End Get
            Set(ByVal Value As SegmentList)
                m_alAllDLOSegments = Value
            End Set
        End Property

        Public Property SplitDLOSegments() As SegmentList
            Get
                If IsNothing(m_alSplitDLOSegments) Then
                    m_alSplitDLOSegments = New SegmentList
                End If
                Return m_alSplitDLOSegments
            End Get
            Set(ByVal Value As SegmentList)
                m_alSplitDLOSegments = Value
            End Set
        End Property

        Public Property CNCSegments() As SegmentList
            Get
                If IsNothing(m_alCNCSegments) Then
                    m_alCNCSegments = New SegmentList
                End If
                Return m_alCNCSegments
            End Get
            Set(ByVal Value As SegmentList)
                m_alCNCSegments = Value
            End Set
        End Property

        Public Property AllCNCSegments() As SegmentList
            Get
                If IsNothing(m_alAllCNCSegments) Then
                    m_alAllCNCSegments = New SegmentList
                End If
                Return m_alAllCNCSegments
            End Get
            Set(ByVal Value As SegmentList)
                m_alAllCNCSegments = Value
            End Set
        End Property

        Public Property CNCEndCapSegments() As SegmentList
            Get
                If IsNothing(m_alCNCEndCapSegments) Then
                    m_alCNCEndCapSegments = New SegmentList
                End If
                Return m_alCNCEndCapSegments
            End Get
            Set(ByVal Value As SegmentList)
                m_alCNCEndCapSegments = Value
            End Set
        End Property

        Public Property TDLLites() As List(Of TDLLite)
            Get
                If IsNothing(m_alTDLLite) Then
                    m_alTDLLite = New List(Of TDLLite)
                End If
                Return m_alTDLLite
            End Get
            Set(ByVal Value As List(Of TDLLite))
                m_alTDLLite = Value
            End Set
        End Property

        Private Property GrilleBars() As GrilleBarList
            Get
                If IsNothing(m_alGrilleBars) Then
                    m_alGrilleBars = New GrilleBarList
                End If
                Return m_alGrilleBars
            End Get
            Set(ByVal Value As GrilleBarList)
                m_alGrilleBars = Value
            End Set
        End Property

        ''' <summary>
        ''' Computed on each read from the three per-type counts, so it changes whenever CountLites
        ''' or a caller sets those counts.
        ''' </summary>
        Public ReadOnly Property TotalLiteCount() As Integer
            Get
                Return RadiusLiteCount + RectangelLiteCount + PolygonLiteCount
            End Get
        End Property

        Public Property RadiusLiteCount() As Integer
            Get
                Return m_iRadiusLiteCount
            End Get
            Set(ByVal Value As Integer)
                m_iRadiusLiteCount = Value
            End Set
        End Property

        Public Property RectangelLiteCount() As Integer
            Get
                Return m_iRectangelLiteCount
            End Get
            Set(ByVal Value As Integer)
                m_iRectangelLiteCount = Value
            End Set
        End Property

        Public Property PolygonLiteCount() As Integer
            Get
                Return m_iPolygonLiteCount
            End Get
            Set(ByVal Value As Integer)
                m_iPolygonLiteCount = Value
            End Set
        End Property

        Private _Offsets As OffsetSettings

        Public Property Offsets() As OffsetSettings
            Get
                Return _Offsets
            End Get
            Set(ByVal Value As OffsetSettings)
                _Offsets = Value
            End Set
        End Property


        ''' <summary>
        ''' All constructors end in BuildTDLFromCNC. The overloads without offsets pass a new
        ''' OffsetSettings.
        ''' </summary>
        Public Sub New(ByVal CurrentWindow As AWindow, ByVal CurrentGlass As Glass, ByVal OriginalCNCSegments As SegmentList)
            Me.New(CurrentWindow, CurrentGlass, OriginalCNCSegments, New OffsetSettings)
        End Sub

        Public Sub New(ByVal CurrentWindow As AWindow, ByVal CurrentGlass As Glass, ByVal OriginalCNCSegments As SegmentList, ByVal Offsets As OffsetSettings)
            BuildTDLFromCNC(CurrentWindow, CurrentGlass, OriginalCNCSegments, Offsets)
        End Sub

        ''' <summary>
        ''' A render layer is first converted to a segment list so that it goes through the same
        ''' build as a plain segment list.
        ''' </summary>
        Public Sub New(ByVal CurrentWindow As AWindow, ByVal CurrentGlass As Glass, ByVal CNCLayer As ZALDETIA.Controls.RenderControl.Primes.LayerContainer, ByVal Offsets As OffsetSettings)

            'Start bug# 1543
            Dim CurrentSegments As SegmentList = ConvertLayerToSegments(CNCLayer)
            BuildTDLFromCNC(CurrentWindow, CurrentGlass, CurrentSegments, Offsets)
            'End bug# 1543
        End Sub

        Public Sub New(ByVal CurrentWindow As AWindow, ByVal CurrentGlass As Glass, ByVal CNCLayer As ZALDETIA.Controls.RenderControl.Primes.LayerContainer)
            Me.New(CurrentWindow, CurrentGlass, CNCLayer, New OffsetSettings)
        End Sub


        ''' <summary>
        ''' The steps below run in a fixed order, each working on the lists the previous one left.
        ''' End caps are removed before TDL segments are combined, and DLO segments are parsed
        ''' before they are combined with TDL segments. CurrentGlass must not be Nothing, because
        ''' its DOSegments are read at once. Calling this again appends to the existing
        ''' AllCNCSegments.
        ''' </summary>
        Public Sub BuildTDLFromCNC(ByVal CurrentWindow As AWindow, ByVal CurrentGlass As Glass, ByVal OriginalCNCSegments As SegmentList, ByVal oOffsets As OffsetSettings)

            'put the offsets in a local variable, so they can be persisted on the class
            'as the inverse of what is passed in, so that they correspond to the cncSegments that are stored
            ' on the class, not the orginal values "passed" in
            Offsets = oOffsets.GenerateInverseOffsetSettings()

            m_oWindow = CurrentWindow
            m_oGlass = CurrentGlass

            AllDLOSegments = m_oGlass.DOSegments      'Need to parse All the DLO Segments into sqaures

            ' The line tolerance is 1/128 of a unit. The arc tolerance is half a degree expressed
            ' in radians.
            m_LineTol = 1 / 128  '0.0078125
            m_ArcTol = 0.5 / 180 * Math.PI  '0.004363323

            AllCNCSegments.AddRange(OriginalCNCSegments)        'Copy all CNC Segments in the list for Parsing
            SplitCNCSegments()
            ' When splitting yields no CNC segments, no lites are built and every lite count stays
            ' as it was, but Offsets is still stored.
            If CNCSegments.Count > 0 Then
                GetGlassGrilleBars()        'Fiqure out the grille bar polyline
                RemoveEndCaps()             'Figure out if there are any end caps and remove them 
                ResetDLOSegmentsBasedOnEndCaps()
                CombineTDLSegments()        'combine all TDL segments into polyline segments
                ParseDLOSegments()          'Parse the DLO segments to make sure there are no extras when doing compares
                removeEndCapDLOSegs()
                CombineDLOWithTDL()         'Combine any TDL segments that went outside the DLO
                CombineDLOWithDLO()         'Combine any DLO segments split by a polyline 
                RemoveDuplicates()          'Remove any duplicate lites
                TrimTDLs()
                CountLites()
                BuildTDLADPs(Offsets)
            End If
        End Sub

        ''' <summary>
        ''' Every lite receives the same Offsets object before building its ADP. Sorting waits until
        ''' all lites are built, and it uses TDLLite's own default ordering.
        ''' </summary>
        Private Sub BuildTDLADPs(ByVal Offsets As OffsetSettings)
            For Each tdl As TDLLite In TDLLites
                tdl.Offsets = Offsets
                tdl.BuildADP()
            Next

            'Start 1911
            TDLLites.Sort()
        End Sub

    End Class


End Class
