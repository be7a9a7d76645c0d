' Holds nested data classes and helpers inside the shared-functions class. Most are plain property
' bags for ratings, finishes, mull and wrapping data, BOM instructions, API settings and
' certification values. The rest compare numbers with a tolerance and arrange windows into a grid.
' WindowRows groups a window list into rows by distinct StartY values. WindowColumns builds those
' rows, keeps them in alWindowRows, and then refills its own collection with columns keyed on
' StartX. NumberComparisons passes each comparison to a ToleranceNumberComparison instance, and
' RadiusDLOBoundingBoxProperties holds extents that start at sentinel values.
Option Strict Off
Option Explicit On

Imports System.Math
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports WeltaRia
Imports ADODB
Imports ZALDETIA.Interface
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Web.Extensions
Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Regions"

#Region "Max Rating"
    ''' <summary>
    ''' Max Rating
    ''' </summary>
    Partial Public Class MaxRatingProperties

        Private _SizeRangeCombinations As List(Of SizeRange)
        Public Property SizeRangeCombinations() As List(Of SizeRange)
            Get

                ' The list is created on first read, so the getter never returns Nothing, even
                ' after Nothing was assigned through the setter.
                If _SizeRangeCombinations Is Nothing Then
                    _SizeRangeCombinations = New List(Of SizeRange)()
                End If

                Return _SizeRangeCombinations

            End Get
            Set(ByVal value As List(Of SizeRange))
                _SizeRangeCombinations = value
            End Set
        End Property

    End Class
#End Region
#Region "Max Rating"
    ''' <summary>
    ''' Max Rating
    ''' </summary>
    Public Class SizeRange
        ''' <summary>
        ''' Both flags start False and nothing in this class sets them, so they are set by whoever
        ''' holds the SizeRange.
        ''' </summary>
        Public WidthExceeded As Boolean
        Public HeightExceeded As Boolean
        Public width As Single
        Public Height As Single

        ''' <summary>
        ''' Stores the two dimensions as given with no range check, so zero or negative sizes are
        ''' kept.
        ''' </summary>
        Public Sub New(ByVal NewWidth As Single, ByVal NewHeight As Single)
            width = NewWidth
            Height = NewHeight
        End Sub
    End Class
#End Region
#Region "Milenix Finished Furniture"
    ''' <summary>
    ''' Milenix Finished Furniture
    ''' </summary>
    Public Class MilenixSpeciesFinishColorInfo
        ''' <summary>
        ''' Each field starts as an empty string rather than Nothing, so reading an unset field
        ''' needs no null check. The DW_ prefixed fields form a second set that parallels the plain
        ''' fields below in name.
        ''' </summary>
        Public DW_Material As String = ""
        Public DW_Finish As String = ""
        Public DW_Color As String = ""
        Public DW_ColorAbbreviation As String = ""
        Public DW_ColorCode As String = ""
        Public DW_ColorFinish As String = ""

        Public Species As String = ""
        Public Finish As String = ""
        Public Color As String = ""
        Public Color_QA As String = ""
        Public ColorAbbreviation As String = ""
        Public ColorCode As String = ""
        Public ColorFinish As String = ""
        Public BaseColor As String = ""
    End Class
#End Region

#Region "MilenixSteelKneeWallMullInfo"
    ''' <summary>
    ''' MilenixSteelKneeWallMullInfo
    ''' </summary>
    Public Class MilenixSteelKneeWallMullInfo
        ''' <summary>
        ''' The four window lists are created with the object, so callers can add to them without
        ''' checking for Nothing.
        ''' </summary>
        Public LeftWindows As New WindowList
        Public RightWindows As New WindowList
        Public TopWindows As New WindowList
        Public BottomWindows As New WindowList

        Public sExtendEnd1 As Single = 0.0#
        Public sExtendEnd2 As Single = 0.0#
        Public sNominalLength As Single = 0.0#

        ''' <summary>
        ''' These four flags cover each pairing of surface A or B with end 1 or 2, and all start
        ''' False.
        ''' </summary>
        Public bKneeWallOnSurfaceA_End1 As Boolean = False
        Public bKneeWallOnSurfaceA_End2 As Boolean = False
        Public bKneeWallOnSurfaceB_End1 As Boolean = False
        Public bKneeWallOnSurfaceB_End2 As Boolean = False

        Public bKneeWallCrossesFieldMullEnd1 As Boolean = False
        Public bKneeWallCrossesFieldMullEnd2 As Boolean = False

        Public strVisualIndicator As String = ""
    End Class
#End Region

#Region "MilenixSteelMullInfoForAnchorPlateRecessedAtSill"
    Public Class MilenixSteelMullInfoForAnchorPlateRecessedAtSill
        ''' <summary>
        ''' All three lists are created eagerly and start empty.
        ''' </summary>
        Public WindowsWithRecessOnLeft As New WindowList
        Public WindowsWithRecessOnRight As New WindowList
        Public MullsWithRecessOnSill As New MullList
    End Class
#End Region

#Region "GeoBomInstruction"
    Public Class GeoBomInstruction
        Implements IEquatable(Of MultilevelBomInstruction)

        ''' <summary>
        ''' This nested delegate shadows System.Func inside this class. Formula is typed with it,
        ''' taking a CompSegment and returning a string.
        ''' </summary>
        Delegate Function Func(Of T, TResult)(ByVal arg As T) As TResult

        Public Name As String
        Public DefaultValue As String
        Public Formula As Func(Of CompSegment, String)

        ''' <summary>
        ''' Every constructor chains down to the three-argument one. An overload given no formula
        ''' gets NoOp, and one given no name or default gets String.Empty, so Formula is Nothing
        ''' only if Nothing is passed explicitly.
        ''' </summary>
        Public Sub New()
            Me.New(String.Empty)
        End Sub

        Public Sub New(ByVal name As String)
            Me.New(name, String.Empty)
        End Sub

        Public Sub New(ByVal name As String, ByVal defaultValue As String)
            Me.New(name, defaultValue, AddressOf NoOp)
        End Sub

        Public Sub New(ByVal name As String, ByVal formula As Func(Of CompSegment, String))
            Me.New(name, String.Empty, formula)
        End Sub

        Public Sub New(ByVal name As String, ByVal defaultValue As String, ByVal formula As Func(Of CompSegment, String))
            Me.Name = name
            Me.DefaultValue = defaultValue
            Me.Formula = formula
        End Sub

        ''' <summary>
        ''' Fallback formula: it ignores the segment and yields an empty string.
        ''' </summary>
        Private Shared Function NoOp(ByVal value As CompSegment) As String
            Return String.Empty
        End Function

        ''' <summary>
        ''' Equality looks only at Name, so two instructions with the same name but different
        ''' defaults or formulas count as equal.
        ''' </summary>
        Public Overloads Function Equals(ByVal other As MultilevelBomInstruction) As Boolean Implements IEquatable(Of MultilevelBomInstruction).Equals
            Return other.Name = Name
        End Function
    End Class

#End Region

#Region "MilenixAdvancedWrappingInfo"
    Public Class MilenixAdvancedWrappingInfo

        ''' <summary>
        ''' oSegs starts as Nothing while both window-list lists are created up front, so code
        ''' reading oSegs must check for Nothing.
        ''' </summary>
        Public oSegs As CompSegment() = Nothing
        Public oSegsWindowLists As New List(Of WindowList)
        Public oSegsWindowListsCW As New List(Of WindowList)

    End Class
#End Region

#Region "MilenixLineSegmentComparer"
    Public Class MilenixLineSegmentComparer
        Public bOverlap As Boolean = False
        Public bAlign As Boolean = False
    End Class
#End Region


#Region "CustomWebAPISettings"
    ''' <summary>
    ''' Get information for custom web API
    ''' </summary>
    Public Class CustomWebAPISettings
        ''' <summary>
        ''' Every setting starts as String.Empty, so an unconfigured field reads as empty rather
        ''' than Nothing.
        ''' </summary>
        Public URL As String = String.Empty
        Public TokenURL As String = String.Empty
        Public GrantType As String = String.Empty
        Public SystemKey As String = String.Empty
        Public UserID As String = String.Empty
        Public Password As String = String.Empty
        Public Environment As String = String.Empty
    End Class
#End Region
#End Region

    'Tolerance number
    Public Class ToleranceNumberComparison
        ''' <summary>
        ''' Tolerance width: values closer than this count as equal, and a tolerance of zero reduces
        ''' every comparison to an exact one.
        ''' </summary>
        Private _value As Double
        Public Sub New(ByVal value As Double)
            _value = value
        End Sub

        ''' <summary>
        ''' The a = b test comes first so that equal infinities count as equal, even though their
        ''' difference is NaN. Otherwise the difference must be strictly below the tolerance. With
        ''' tolerance 0.01, 2.005 and 2.0 are equal, while 2.02 and 2.0 are not.
        ''' </summary>
        Friend Function IsEqual(ByVal a As Double, ByVal b As Double) As Boolean
            Return a = b OrElse Math.Abs(a - b) < _value
        End Function

        ''' <summary>
        ''' This is the exact logical negation of IsEqual, so for any pair exactly one of the two
        ''' returns True.
        ''' </summary>
        Friend Function IsNotEqual(ByVal a As Double, ByVal b As Double) As Boolean
            Return Not (a = b OrElse Math.Abs(a - b) < _value)
        End Function
    End Class

    'Tolerance number comparisions
    Public Class NumberComparisons
        ''' <summary>
        ''' Each operator takes the tolerance object as a parameter, so one helper serves many
        ''' tolerances; e must not be Nothing.
        ''' </summary>
        Public Shared Function EQ(ByVal a As Double, ByVal b As Double, ByVal e As ToleranceNumberComparison) As Boolean
            Return e.IsEqual(a, b)
        End Function

        ''' <summary>
        ''' LE and GE accept values inside the tolerance band as equal before falling back to strict
        ''' ordering. With tolerance 0.01, LE(3.005, 3.0) is True although 3.005 is larger.
        ''' </summary>
        Public Shared Function LE(ByVal a As Double, ByVal b As Double, ByVal e As ToleranceNumberComparison) As Boolean
            Return e.IsEqual(a, b) OrElse a < b
        End Function

        Public Shared Function GE(ByVal a As Double, ByVal b As Double, ByVal e As ToleranceNumberComparison) As Boolean
            Return e.IsEqual(a, b) OrElse a > b
        End Function

        Public Shared Function NE(ByVal a As Double, ByVal b As Double, ByVal e As ToleranceNumberComparison) As Boolean
            Return e.IsNotEqual(a, b)
        End Function

        ''' <summary>
        ''' LT and GT first exclude pairs inside the band, so LT(2.995, 3.0) with tolerance 0.01 is
        ''' False. Together, LT, EQ and GT match each pair of finite numbers exactly once.
        ''' </summary>
        Public Shared Function LT(ByVal a As Double, ByVal b As Double, ByVal e As ToleranceNumberComparison) As Boolean
            Return e.IsNotEqual(a, b) AndAlso a < b
        End Function

        Public Shared Function GT(ByVal a As Double, ByVal b As Double, ByVal e As ToleranceNumberComparison) As Boolean
            Return e.IsNotEqual(a, b) AndAlso a > b
        End Function
    End Class

    ''' <summary>
    ''' Each element of this collection is a WindowList holding the windows that share one StartY
    ''' value.
    ''' </summary>
    Public Class WindowRows
        Inherits CollectionBase

        Protected m_oWindowGroup As AWindowGroup
        ''' <summary>
        ''' These are Friend so WindowColumns can copy the counts onto its alWindowRows instance.
        ''' They are set only in BuildRows and BuildColumns.
        ''' </summary>
        Friend m_iNumWide As Integer
        Friend m_iNumHigh As Integer

        Public ReadOnly Property NumberHigh() As Integer
            Get
                Return Me.m_iNumHigh
            End Get
        End Property

        Public ReadOnly Property NumberWide() As Integer
            Get
                Return Me.m_iNumWide
            End Get
        End Property

        ''' <summary>
        ''' Nothing is ignored, so this method never puts a Nothing row into the collection.
        ''' </summary>
        Public Sub Add(ByVal aWindowRow As WindowList)
            If Not IsNothing(aWindowRow) Then Me.List.Add(aWindowRow)
        End Sub

        Default Public Overridable ReadOnly Property Item(ByVal index As Integer) As WindowList
            Get
                Return DirectCast(List(index), WindowList)
            End Get
        End Property

        ''' <summary>
        ''' Returns the first row that contains the window. If no row holds it, a new one-window
        ''' list is returned but not added to the collection, so changes to that list don't affect
        ''' the grid.
        ''' </summary>
        Default Public Overridable ReadOnly Property Item(ByVal windowToFind As AWindow) As WindowList
            Get
                For Each row As WindowList In List
                    If row.Contains(windowToFind) Then Return row
                Next
                Dim result As WindowList = New WindowList()
                result.Add(windowToFind)
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Default constructor
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' m_oWindowGroup is kept only when building from a group; the list constructor leaves it
        ''' Nothing. BuildRows is Overridable, so a subclass override runs from here.
        ''' </summary>
        Public Sub New(ByVal oWindowGroup As AWindowGroup)
            Me.m_oWindowGroup = oWindowGroup
            Me.BuildRows(oWindowGroup)
        End Sub

        Public Sub New(ByVal alWindows As WindowList)
            Me.BuildRows(alWindows)
        End Sub

        ''' <summary>
        ''' Uses the row's first window, which is the first in input order with that StartY and not
        ''' necessarily the leftmost. An index at or beyond Count, an empty row or a missing window
        ''' gives 0. Elements must be Window objects because of the DirectCast.
        ''' </summary>
        Public Function GetRowStartX(ByVal iRowIndex As Integer) As Double
            If Me.Count > iRowIndex Then
                Dim aWindowRow As WindowList = Me.Item(iRowIndex)
                If Not aWindowRow Is Nothing AndAlso aWindowRow.Count > 0 Then
                    Dim oWindow As Window = DirectCast(aWindowRow(0), Window)
                    If Not oWindow Is Nothing Then
                        Return oWindow.StartX
                    End If
                End If
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Mirrors GetRowStartX, using the row's last window and its EndX.
        ''' </summary>
        Public Function GetRowEndX(ByVal iRowIndex As Integer) As Double
            If Me.Count > iRowIndex Then
                Dim aWindowRow As WindowList = Me.Item(iRowIndex)
                If Not aWindowRow Is Nothing AndAlso aWindowRow.Count > 0 Then
                    Dim oWindow As Window = DirectCast(aWindowRow(aWindowRow.Count - 1), Window)
                    If Not oWindow Is Nothing Then
                        Return oWindow.EndX
                    End If
                End If
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Goes through the list overload, so an override of that overload, as in WindowColumns,
        ''' also handles group input.
        ''' </summary>
        Public Overridable Sub BuildRows(ByVal oWindowGroup As AWindowGroup)
            Me.BuildRows(oWindowGroup.GetAllWindows())
        End Sub

        ''' <summary>
        ''' Rows are rebuilt from scratch: each distinct StartY value, sorted ascending, becomes one
        ''' row. Windows are matched by exact equality, with no tolerance. For example, windows at
        ''' (StartX, StartY) of (0,0), (40,0) and (0,30) give NumberWide 2, NumberHigh 2, row 0 with
        ''' two windows and row 1 with one.
        ''' </summary>
        Public Overridable Sub BuildRows(ByVal alWindows As WindowList)
            Dim i As Integer
            Dim aTempWindows As WindowList
            Dim oWindow As AWindow
            Dim sX() As Double = Nothing
            Dim sY() As Double = Nothing

            Me.GetWindowRowLocations(alWindows, sX, sY)
            Me.m_iNumWide = sX.Length
            Me.m_iNumHigh = sY.Length
            ' Clearing here makes a repeated call replace the previous rows rather than append to
            ' them.
            Me.List.Clear()
            For i = 0 To UBound(sY)
                aTempWindows = New WindowList()
                Dim sYLoc As Double = sY(i) 'Get the Row's Y Location
                For Each oWindow In alWindows
                    ' Within a row, windows keep the order they had in alWindows.
                    If oWindow.StartY = sYLoc Then aTempWindows.Add(oWindow)
                Next
                Me.Add(aTempWindows)
            Next
        End Sub

        ''' <summary>
        ''' Collects the distinct StartY and StartX values as hashtable keys, copies them into the
        ''' ByRef arrays and sorts each ascending. An empty list yields zero-length arrays, because
        ''' each array is re-dimensioned to the key count minus one.
        ''' </summary>
        Public Sub GetWindowRowLocations(ByVal oWindowList As WindowList, ByRef ColumnXLoc() As Double, ByRef RowYLoc() As Double)
            Dim oBaseWindow As Window = Nothing
            Dim htYLocations As New Hashtable
            Dim htXLocations As New Hashtable
            Dim alWindowCenters As New ArrayList
            Dim nCounter As Integer
            Dim i As Integer
            Dim sRowCount As Integer
            Dim sColumnCount As Integer
            Dim sRowLoc As Single
            Dim oWindow As Window

            If Not IsNothing(oWindowList) Then
                For Each oWindow In oWindowList
                    If Not htYLocations.ContainsKey(oWindow.StartY) Then htYLocations.Add(oWindow.StartY, oWindow.StartY)
                    If oWindow.StartX = 0 And oWindow.StartY = 0 Then
                        oBaseWindow = oWindow
                    End If
                    nCounter += 1
                    If Not htXLocations.ContainsKey(oWindow.StartX) Then htXLocations.Add(oWindow.StartX, oWindow.StartX)
                Next oWindow
                sRowCount = htYLocations.Count
                sColumnCount = htXLocations.Count
                If Not IsNothing(htYLocations) AndAlso Not IsNothing(htXLocations) Then
                    ReDim Preserve RowYLoc(htYLocations.Keys.Count - 1)
                    ReDim Preserve ColumnXLoc(htXLocations.Keys.Count - 1)
                    i = 0
                    ' Hashtable key order is arbitrary, which is why both arrays are sorted after
                    ' copying.
                    For Each sRowLoc In htYLocations.Keys
                        RowYLoc(i) = sRowLoc
                        i = i + 1
                    Next
                    Array.Sort(RowYLoc)
                    i = 0
                    For Each sRowLoc In htXLocations.Keys
                        ColumnXLoc(i) = sRowLoc
                        i = i + 1
                    Next
                    Array.Sort(ColumnXLoc)

                End If
            End If

        End Sub

    End Class

    ''' <summary>
    ''' Builds the same rows as WindowRows and keeps them in alWindowRows. It then fills its own
    ''' collection with columns, one WindowList per distinct StartX in ascending order.
    ''' </summary>
    Public Class WindowColumns
        Inherits WindowRows

        Private _WindowRows As WindowRows
        Public Property alWindowRows() As WindowRows
            Get
                ' Created lazily, so reading alWindowRows before any build returns an empty
                ' WindowRows instead of Nothing.
                If _WindowRows Is Nothing Then
                    _WindowRows = New WindowRows()
                End If
                Return _WindowRows
            End Get
            Set(ByVal Value As WindowRows)
                _WindowRows = Value
            End Set
        End Property

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Constructor that takes an AWindowGroup
        ''' </summary>
        Public Sub New(ByVal oWindowGroup As AWindowGroup)
            ' These constructors run after the parameterless base constructor, so the grid is
            ' built only once, by this class's BuildRows override.
            Me.m_oWindowGroup = oWindowGroup
            Me.BuildRows(oWindowGroup)
        End Sub

        Public Sub New(ByVal alWindows As WindowList)
            Me.BuildRows(alWindows)
        End Sub

        Public Overrides Sub BuildRows(ByVal alWindows As WindowList)
            'Create a base list of rows (akin to building regular rows)
            MyBase.BuildRows(alWindows)
            'Reset the column to write to column values, and copy the row values from the base

            Me.alWindowRows = New WindowRows()
            ' The rows are shared, not copied: alWindowRows holds the same WindowList objects this
            ' collection held before BuildColumns clears it. The counts are assigned on each pass,
            ' so with no rows they stay at zero on alWindowRows.
            For Each row As WindowList In Me.List
                Me.alWindowRows.Add(row)
                Me.alWindowRows.m_iNumHigh = Me.NumberHigh
                Me.alWindowRows.m_iNumWide = Me.NumberWide

            Next

            ' Recomputes the distinct locations and overwrites the counts with the same values
            ' before grouping by X.
            Me.BuildColumns(alWindows)
        End Sub

        Public Sub BuildColumns(ByVal windowgroup As AWindowGroup)
            BuildColumns(windowgroup.GetAllWindows())
        End Sub

        ''' <summary>
        ''' Same grouping as BuildRows but keyed on StartX, again by exact equality. With the
        ''' earlier example, column 0 holds the windows at (0,0) and (0,30), and column 1 holds
        ''' (40,0).
        ''' </summary>
        Public Sub BuildColumns(ByVal alwindows As WindowList)
            Dim i As Integer
            Dim aTempWindows As WindowList
            Dim oWindow As AWindow
            Dim sx() As Double = Nothing
            Dim sY() As Double = Nothing

            Me.GetWindowRowLocations(alwindows, sx, sY)
            Me.m_iNumWide = sx.Length
            Me.m_iNumHigh = sY.Length

            Me.List.Clear()
            For i = 0 To UBound(sx)
                aTempWindows = New WindowList()
                Dim sYLoc As Double = sx(i) 'Get the Column's X Location
                For Each oWindow In alwindows
                    If oWindow.StartX = sYLoc Then aTempWindows.Add(oWindow)
                Next
                Me.Add(aTempWindows)
            Next
        End Sub

    End Class

    Public Class CertificationInfoProperties
        Public RDTestNo As String
        Public A44005 As String
        Public A44008 As String
        Public ASTME As String
        Public TestReportNo As String
        Public HallMarkNo As String
        Public FloridaApprovalNo As String
        Public TexasDeptNo As String
        Public MiamiDadeApprovalNo As String
        Public MetricNegativeDP As String
        Public MetricPositiveDP As String
        Public MetricA44005 As String
        Public MetricA44008 As String
        Public WaterResistance As String
        Public CanadaAirInfiltration As String

        Public ExtraField As String
        Public Sub New()
        End Sub

        Public Sub New(ByVal strExtraField As String)
            ParseExtraField(strExtraField)
        End Sub

        ''' <summary>
        ''' Splits on commas, trims each piece and assigns it by position from 0 to 13; pieces past
        ''' position 13 are ignored. Fields are not cleared first, so a shorter string leaves the
        ''' later fields with their previous values. For example, "R-1, 25 ,30" sets RDTestNo to
        ''' "R-1", A44005 to "25" and A44008 to "30".
        ''' </summary>
        Public Sub ParseExtraField(ByVal strExtraField As String)
            ExtraField = strExtraField
            Dim Values() As String = Split(strExtraField, ",")
            If Not Values Is Nothing AndAlso Values.Length > 0 Then
                For index As Integer = 0 To Values.Length - 1
                    Select Case index
                        Case 0 : RDTestNo = Trim(Values(index))
                        Case 1 : A44005 = Trim(Values(index))
                        Case 2 : A44008 = Trim(Values(index))
                        Case 3 : ASTME = Trim(Values(index))
                        Case 4 : TestReportNo = Trim(Values(index))
                        Case 5 : HallMarkNo = Trim(Values(index))
                        Case 6 : FloridaApprovalNo = Trim(Values(index))
                        Case 7 : TexasDeptNo = Trim(Values(index))
                        Case 8 : MiamiDadeApprovalNo = Trim(Values(index))
                        Case 9 : MetricNegativeDP = Trim(Values(index))
                        Case 10 : MetricPositiveDP = Trim(Values(index))
                        Case 11 : MetricA44008 = Trim(Values(index))
                        Case 12 : WaterResistance = Trim(Values(index))
                        Case 13 : CanadaAirInfiltration = Trim(Values(index))
                    End Select

                Next
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Tracks the extents of a set of windows: left and right X, top and bottom Y, and the smallest
    ''' DLO width. Top is the larger Y value.
    ''' </summary>
    Public Class RadiusDLOBoundingBoxProperties

        Public LeftMostX As Single
        Public RightMostX As Single

        Public TopMostY As Single
        Public BottomMostY As Single


        Public SmallestDLOWidth As Single

        ''' <summary>
        ''' A stored zero means unset, and the getter then falls back to SmallestDLOWidth, which is
        ''' Single.MaxValue after a reset. Setting zero restores this fallback.
        ''' </summary>
        Private _SharedDLOWidth As Single
        Public Property SharedDLOWidth As Single
            Get
                If _SharedDLOWidth = 0 Then
                    Return SmallestDLOWidth
                Else
                    Return _SharedDLOWidth
                End If
            End Get
            Set(value As Single)
                _SharedDLOWidth = value
            End Set
        End Property

        ''' <summary>
        ''' This list and the one below are created on first read, so their getters never return
        ''' Nothing.
        ''' </summary>
        Private _SharedRadiusWindows As WindowList
        Public Property SharedRadiusWindows As WindowList
            Get
                If _SharedRadiusWindows Is Nothing Then
                    _SharedRadiusWindows = New WindowList()
                End If
                Return _SharedRadiusWindows
            End Get
            Set(value As WindowList)
                _SharedRadiusWindows = value
            End Set
        End Property


        Private _SharedGlassSubunits As WindowList
        Public Property SharedGlassSubunits As WindowList
            Get
                If _SharedGlassSubunits Is Nothing Then
                    _SharedGlassSubunits = New WindowList()
                End If

                Return _SharedGlassSubunits
            End Get
            Set(value As WindowList)
                _SharedGlassSubunits = value
            End Set
        End Property


        Public Sub New()
            Me.ResetBoundingBox()
        End Sub

        ''' <summary>
        ''' Each extent starts at the opposite extreme, so any real coordinate taken through Min or
        ''' Max replaces it. TopMostY begins at Single.MinValue because the top is the largest Y.
        ''' </summary>
        Public Sub ResetBoundingBox()
            LeftMostX = Single.MaxValue
            RightMostX = Single.MinValue

            TopMostY = Single.MinValue
            BottomMostY = Single.MaxValue

            SmallestDLOWidth = Single.MaxValue
        End Sub

        ''' <summary>
        ''' Width is 0 until both X extents have left their sentinels; for example, LeftMostX 12 and
        ''' RightMostX 60 give 48.
        ''' </summary>
        Public ReadOnly Property OverallWidth() As Single
            Get
                If LeftMostX <> Single.MaxValue AndAlso RightMostX <> Single.MinValue Then
                    Return RightMostX - LeftMostX
                Else
                    Return 0
                End If
            End Get
        End Property

        ''' <summary>
        ''' Height is top minus bottom, so TopMostY 50 and BottomMostY 10 give 40. It is 0 while
        ''' either Y extent still holds its sentinel.
        ''' </summary>
        Public ReadOnly Property OverallHeight() As Single
            Get
                If BottomMostY <> Single.MaxValue AndAlso TopMostY <> Single.MinValue Then
                    Return TopMostY - BottomMostY
                Else
                    Return 0
                End If
            End Get
        End Property


    End Class

End Class
