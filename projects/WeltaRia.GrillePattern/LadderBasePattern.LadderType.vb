' Defines the ladder grille enums, the per-joinery ladder settings, the per-side ladder counts and
' the ladder standards properties, plus a private routine that pairs each bar index with a
' thickness and a location. GetActualBarThicknessAndLocation reads ladder counts and bar options
' from the glass questions and works out which bar indices belong to the sill/head (or left/right)
' ladders and which are centre bars. It then emits one BarToThickness record per bar. Several
' properties use a sentinel value for "not set" and fall back to another value on read, so reading
' a property can return something other than what was last written.
Imports WeltaRia
Imports System.Math
Imports BasePatternLibrary.BasePatternLibrary

Partial Public MustInherit Class LadderBasePattern
    Inherits PatternLibrary
#Region "Ladder Enums"

    ''' <summary>
    ''' Members are numbered implicitly from 0 (Ladder 0 through BottomOnly 7). The explicit alias
    ''' below means LowerSashPrairie continues at 8.
    ''' </summary>
    Public Enum LadderType
        Ladder
        TopOnly
        Empress
        Frank
        Inverted 'fl32070 1/30/2013 Inverted ladder type that 'hangs' the ladder from the top
        UpperSashPrairie  ' / FL33513 4/18/2014 -- Allow different division types for each ladder type.
        NewEngland            ' FL34216 6/27/2014
        BottomOnly ' 32329 7/29/2013 UCP - TopOnly and TopOnly_Prairie cannot be the Same Value as Prairie is now a Division Type and Inverted will be a Ladder Type
        ''' <summary>
        ''' Shares the value 7 with BottomOnly, so any test or Select Case on either name also
        ''' matches the other.
        ''' </summary>
        TopOnly_Prairie = BottomOnly 'FL32329 7/25/2013
        LowerSashPrairie
    End Enum

    ''' <summary>
    ''' Prairie_Equal_CenterLines counts as both a prairie type and an equal centre-lines type in
    ''' the two IsDivisionType properties of JoineryInfoLadder.
    ''' </summary>
    Public Enum DivisionType 'fl24192 11/2/11
        'Choose either Prairie Style (Creating from Daylight) or Equal Distribution Style (Creating on Center)
        Equal_Daylights
        Equal_CenterLines
        Prairie
        Prairie_Equal_CenterLines 'FL33548 2/27/2014 Did not rename a Prairie_Equal_CenterLines
    End Enum

    Public Enum OctagonDivisionType
        FollowDivisionType
        ThreeDivsionToCorners
        DivisionFromCorners
    End Enum

    ''' <summary>
    ''' Values are spaced by 5 rather than numbered consecutively, so anything stored or compared
    ''' numerically must use these exact numbers.
    ''' </summary>
    Public Enum Prairie_Craftsman_StartEndPoints
        OutsideUnit_CenterOfBar = 0
        DaylightOpening_DaylightOpening = 5
        DaylightOpening_CenterOfBar = 10
        ActualGlass_CenterOfBar = 15 'This option will use center of bar, but the start or end point will be moved out if needed
        ActualGlass_DaylightOpening = 20 'This option will use center of bar, but the start or end point will be moved out if needed
        DaylightOpening_TopOfBar = 25
    End Enum

    Public Enum StandardPrairieOptions 'FL23835/FL24360 7/27/11
        Prairie
        Perimeter
    End Enum

    Public Enum FLWType
        LitePattern13 = 1 '3 3/16ths grille width
        LitePattern14 = 2
    End Enum

    Public Enum CheckRailSetups
        Horizontal 'all bars same stock sizing
        SelectperBar
        Craftsman
    End Enum

    ''' <summary>
    ''' None is 0, so a default-initialised RoundCornerDLO means no rounding. Tolerance is meant to
    ''' be paired with RoundCornerDLOTol.
    ''' </summary>
    Public Enum RoundTypes 'FL33702/FL33992 08/27/2014 Not stored in Standards
        'Rounding Standards for nice example.  rounds to decimal place or nearest tolerance
        None
        DecimalPlaces = 5
        Tolerance = 10
    End Enum
    ''' <summary>
    ''' No member has the value 0, so a default-initialised CenterValid field holds a value matching
    ''' neither named option.
    ''' </summary>
    Public Enum CenterValidTypes
        Always = 1
        Only_When_Both_are_Not = 5
    End Enum

    ''' <summary>
    ''' ConvertEnumToString turns these names into display text, for example Left_And_Right into
    ''' "Left &amp; Right". That text matches the case labels tested in
    ''' GetActualBarThicknessAndLocation.
    ''' </summary>
    Public Enum VerticalBarOptions
        Left_And_Right
        Left_Only
        Right_Only
        None '3/4/2013: 32454
    End Enum

    ''' <summary>
    ''' Converted the same way, for example Top_And_Bottom becomes "Top &amp; Bottom" and
    ''' Bottom_Only becomes "Bottom Only".
    ''' </summary>
    Public Enum HorizontalBarOptions
        Top_And_Bottom
        Top_Only
        Bottom_Only
        None '3/4/2013: 32454
    End Enum
#End Region

#Region "Ladder JoineryInfoLadder Class"
    ''' <summary>
    ''' Extends the base joinery settings with ladder-specific public fields. The properties below
    ''' turn sentinel or zero stored values into fallbacks when read.
    ''' </summary>
    Public Class JoineryInfoLadder
        Inherits BasePatternLibrary.JoineryInfo

        Public AllDOsSame As Boolean
        Public DoSizing As Boolean
        Public OctagonDivision As OctagonDivisionType
        Public EqualDivisionBarThickness As Single
        Public DivisionType As LadderBasePattern.DivisionType
        Public CraftsmanCheckRail As Boolean
        Public CraftsmanCheckRailThickness As Single
        Public CheckRailSetup As LadderBasePattern.CheckRailSetups
        Private _CraftsmanCheckRailThickness_ForDivision As Single
        Public LadderType As LadderBasePattern.LadderType
        Public FrankType As LadderBasePattern.FLWType
        Public Prairie_Craftsman_Size As Single
        Public Prairie_Craftsman_StartEndPoint As Prairie_Craftsman_StartEndPoints
        Public CraftsmanMiddle As Boolean
        Public CenterValid As CenterValidTypes
        Public ShowCornerDLO As Boolean
        Public ValidateCorner As Boolean
        Public MinPrairieCraftsmanSize As Single
        Public MinCenterHorizontalDLO As Single 'FL33926 08/09/2014
        Public MinCenterVerticalDLO As Single 'FL33926 08/09/2014
        Public MinGrilleBarSpacing As Single           'For Horizontal Spacing Calcs, we look at the first and last height and get the smallest
        Public MinDLODistance As Single
        Private _MaxDLODistance As Single      'For Horizontal Spacing Calcs, we look at the first and last height and get the largest
        Public MaxGrilleBarSpacingLimitationValue As Single
        ''' <summary>
        ''' -1 is not a named member; it marks "not set" so the getter can fall back to
        ''' WideHighReference.
        ''' </summary>
        Private _NumberWideReference As WideHighReference = CType(-1, WideHighReference)
        Private _NumberHighReference As WideHighReference = CType(-1, WideHighReference)
        Public RoundCornerDLO As RoundTypes
        Public RoundCornerDLOTol As Single
        Public PerimeterValid As Boolean

        ''' <summary>
        ''' True for both Prairie and Prairie_Equal_CenterLines, so callers need not test the
        ''' combined type separately.
        ''' </summary>
        Public ReadOnly Property IsDivisionTypePrairie() As Boolean
            Get
                Return (DivisionType = DivisionType.Prairie OrElse DivisionType = DivisionType.Prairie_Equal_CenterLines)
            End Get
        End Property

        Public ReadOnly Property IsDivisionTypeEqualCenterLines() As Boolean
            Get
                Return (DivisionType = DivisionType.Equal_CenterLines OrElse DivisionType = DivisionType.Prairie_Equal_CenterLines)
            End Get
        End Property

        ''' <summary>
        ''' A stored value of zero or less is treated as unset. Example: stored 0 with
        ''' CraftsmanCheckRailThickness 0.75 reads back as 0.75; stored 0 with
        ''' CraftsmanCheckRailThickness 0 reads back as 0.
        ''' </summary>
        Public Property CraftsmanCheckRailThickness_ForDivision() As Single
            Get
                If _CraftsmanCheckRailThickness_ForDivision <= 0 AndAlso CraftsmanCheckRailThickness > 0 Then
                    Return CraftsmanCheckRailThickness
                Else
                    Return _CraftsmanCheckRailThickness_ForDivision
                End If
            End Get
            Set(value As Single)
                _CraftsmanCheckRailThickness_ForDivision = value
            End Set
        End Property

        ' We do not own the value for this property
        Public Property MaxDLODistance() As Single
            Get
                ' A stored 0 reads back as Single.MinValue, the most negative Single, rather than
                ' 0. Any other stored value, including negatives, is returned unchanged.
                If _MaxDLODistance = 0 Then 'Jira-226 05/13/17
                    Return Single.MinValue
                Else
                    Return _MaxDLODistance
                End If
            End Get
            Set(ByVal value As Single)
                _MaxDLODistance = value
            End Set
        End Property
        Public Property NumberWideReference() As WideHighReference
            Get
                ' Only the -1 sentinel triggers the fallback. Any value written through the
                ' setter, including 0, is returned as stored.
                If _NumberWideReference = CType(-1, WideHighReference) Then
                    Return WideHighReference
                Else
                    Return _NumberWideReference
                End If
            End Get
            Set(value As WideHighReference)
                _NumberWideReference = value
            End Set
        End Property

        Public Property NumberHighReference() As WideHighReference
            Get
                If _NumberHighReference = CType(-1, WideHighReference) Then
                    Return WideHighReference
                Else
                    Return _NumberHighReference
                End If
            End Get
            Set(value As WideHighReference)
                _NumberHighReference = value
            End Set
        End Property


    End Class
    ''' <summary>
    ''' Holds ladder counts per side of the unit. Each side defaults to LadderCount until it is
    ''' assigned its own value.
    ''' </summary>
    Public Class LadderSegs
        Public LadderCount As Integer = 1
        ''' <summary>
        ''' Int32.MinValue marks a side as unset. Assigning any other value, even 0, overrides the
        ''' LadderCount fallback.
        ''' </summary>
        Private _Head As Integer = Int32.MinValue
        Private _LeftSide As Integer = Int32.MinValue
        Private _RightSide As Integer = Int32.MinValue
        Private _Sill As Integer = Int32.MinValue
        Public Property Head() As Integer
            Get
                ' Example: LadderCount 2 and Head never set gives Head 2. If LadderCount is 0 or
                ' negative, an unset Head reads as Int32.MinValue.
                If _Head = Int32.MinValue AndAlso LadderCount > 0 Then
                    Return LadderCount
                Else
                    Return _Head
                End If
            End Get
            Set(ByVal value As Integer)
                _Head = value
            End Set
        End Property
        Public Property LeftSide() As Integer
            Get
                ' Same fallback rule as Head, applied to the left side.
                If _LeftSide = Int32.MinValue AndAlso LadderCount > 0 Then
                    Return LadderCount
                Else
                    Return _LeftSide
                End If
            End Get
            Set(ByVal value As Integer)
                _LeftSide = value
            End Set
        End Property
        Public Property RightSide() As Integer
            Get
                ' Same fallback rule as Head, applied to the right side.
                If _RightSide = Int32.MinValue AndAlso LadderCount > 0 Then
                    Return LadderCount
                Else
                    Return _RightSide
                End If
            End Get
            Set(ByVal value As Integer)
                _RightSide = value
            End Set
        End Property
        Public Property Sill() As Integer
            Get
                ' Same fallback rule as Head, applied to the sill.
                If _Sill = Int32.MinValue AndAlso LadderCount > 0 Then
                    Return LadderCount
                Else
                    Return _Sill
                End If
            End Get
            Set(ByVal value As Integer)
                _Sill = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Adds ladder settings to the base standards properties and exposes bar options as display
    ''' text for saving.
    ''' </summary>
    Public Class StandardsPropertiesLadder
        Inherits BasePatternLibrary.StandardsProperties

        Private _LadderCount As LadderSegs
        Public Property LadderCount() As LadderSegs
            Get
                ' Created lazily, so the getter never returns Nothing. Assigning Nothing just
                ' causes a fresh default LadderSegs, with LadderCount 1, on the next read.
                If _LadderCount Is Nothing Then _LadderCount = New LadderSegs()
                Return _LadderCount
            End Get
            Set(ByVal value As LadderSegs)
                _LadderCount = value
            End Set
        End Property

        Public HorizontalBars As HorizontalBarOptions
        Public VerticalBars As VerticalBarOptions 'MS-540
        ''' <summary>
        ''' Starts at Single.MinValue rather than 0, so 0 remains a distinct, explicitly set value.
        ''' </summary>
        Public Prairie_Craftsman_Size As Single = Single.MinValue
        Public StandardCheckrailSpace As Single

        'Ticket #34475 - Saving standards does not save the Sill count in regard to the ladder count.
        Public ReadOnly Property strVerticalBars() As String
            Get
                ' Example: VerticalBars = Left_Only gives "Left Only".
                Return ConvertEnumToString(VerticalBars.ToString())
            End Get
        End Property
        'Ticket #34475 - Saving standards does not save the Sill count in regard to the ladder count.
        Public ReadOnly Property strHorizontalBars() As String
            Get
                Return ConvertEnumToString(HorizontalBars.ToString())
            End Get
        End Property

        Private Function ConvertEnumToString(ByVal strTemp As String) As String 'Ticket #34475 - Saving standards does not save the Sill count in regard to the ladder count.
            ' An empty string skips the replacements and is returned as is. Underscores become
            ' spaces first, then every "And" becomes "&", so Top_And_Bottom goes to "Top And
            ' Bottom" and then "Top & Bottom". The "And" replacement is case-sensitive and applies
            ' anywhere in the text.
            If Len(strTemp) > 0 Then
                'convert back to normal text from enum
                strTemp = Replace(strTemp.ToString(), "_", " ")
                strTemp = Replace(strTemp, "And", "&")
            End If
            Return strTemp
        End Function

        Public Sub New(ByVal CurrentGlass As Glass) 'FL33508 - Added to retrieve the current glass.
            MyBase.New(CurrentGlass)
        End Sub

    End Class

#End Region


    ''' <summary>
    ''' One bar's index, thickness and location as produced by GetActualBarThicknessAndLocation.
    ''' Location stays 0 when no matching entry exists in the locations array.
    ''' </summary>
    Private Class BarToThickness
        Public BarNum As Integer
        Public BarThickness As Single
        Public BarLocation As Single
    End Class

    ''' <summary>
    ''' Returns Nothing for the ladder types listed below or when oGlass is Nothing; otherwise
    ''' returns a list, which can be empty. BarOrientation must be "Horizontal" or "Vertical"; any
    ''' other text leaves every range at 0. alActualBarThickness needs at least ActualNumDivisions -
    ''' 1 entries, or indexing it fails. A bar is added only when its thickness is positive or
    ''' GetAllBarThicknesses is True.
    ''' </summary>
    Private Function GetActualBarThicknessAndLocation(ByVal oGlass As Glass, ByVal JoineryI As JoineryInfoLadder, ByVal BarOrientation As String, ByVal ActualNumDivisions As Integer, _
    ByVal ActualNumBars As Integer, ByVal alActualBarThickness() As Single, ByVal alBarLocations() As Single, ByVal GetAllBarThicknesses As Boolean) As List(Of BarToThickness)


        Dim alBarsToThickness As New List(Of BarToThickness)
        Dim BarToThicknessI As BarToThickness = Nothing

        'FL32981 4/3/2014 These ladder types can't figure out all the below sub cases for the BarToThickness Class
        Select Case JoineryI.LadderType
            ' Because TopOnly_Prairie has the same value as BottomOnly, it also returns Nothing
            ' here.
            Case LadderType.Frank, LadderType.Inverted, LadderType.UpperSashPrairie, LadderType.NewEngland, LadderType.BottomOnly 'fl32070 1/30/2013 Inverted Ladder type that hangs the ladder from the top
                Return Nothing

            Case Else

                If oGlass Is Nothing Then Return Nothing
                ' A one-element array makes UBound 0. The index guards below then skip every
                ' location, leaving each BarLocation at 0 instead of failing.
                If alBarLocations Is Nothing Then
                    ReDim alBarLocations(0)
                End If

                Dim ActualUnit As LadderSegs = New LadderSegs()
                ' All five counts are set explicitly from the questions, so the LadderSegs
                ' fallbacks apply only if a question yields Int32.MinValue. CInt rounds to the
                ' nearest whole number, with halves going to the even number.
                ActualUnit.LadderCount = CInt(oGlass.Questions("Ladder Count").CurrentFloatValue)
                ActualUnit.Head = CInt(oGlass.Questions("Ladder Count Head").CurrentFloatValue)
                ActualUnit.Sill = CInt(oGlass.Questions("Ladder Count Sill").CurrentFloatValue)
                ActualUnit.LeftSide = CInt(oGlass.Questions("Ladder Count Left").CurrentFloatValue)
                ActualUnit.RightSide = CInt(oGlass.Questions("Ladder Count Right").CurrentFloatValue)

                ' The orientation below decides which option string selects the ladder bars and
                ' which governs the centre bars: horizontal bars use "Horizontal Bars" and
                ' vertical bars use "Vertical Bars".
                Dim strBars As String = oGlass.Questions("Horizontal Bars").CurrentStringValue
                Dim strCenterBars As String = oGlass.Questions("Vertical Bars").CurrentStringValue
                Dim strBarsToChange As String = ""
                Dim strCenterBarsToChange As String = ""
                Dim ActualStartBar As Integer = 0 'FL23013
                Dim ActualBar As Integer = 0 'FL23013
                Dim ActualNumTotalBar As Integer = 0
                Dim EndIncrement As Integer = 0
                Dim StartTobeChangedBars As Integer = 0
                Dim EndTobeChangedBars As Integer = 0
                Select Case BarOrientation
                    Case "Horizontal"
                        ' Example: 6 divisions, Sill 1, Head 1. EndIncrement = 6 - 2 - 1 = 3,
                        ' StartTobeChangedBars = 1 + 3 = 4, EndTobeChangedBars = 0. Bar 0 is the
                        ' sill ladder, bar 4 the head ladder, and bars 1 to 3 are centre bars.
                        EndIncrement = ActualNumDivisions - (ActualUnit.Sill + ActualUnit.Head) - 1
                        StartTobeChangedBars = ActualUnit.Sill + EndIncrement
                        ' With no sill ladder, EndTobeChangedBars becomes -1 and the head range
                        ' starts at bar 0, so every bar index falls into the head range.
                        If JoineryI.LadderType = LadderType.TopOnly AndAlso JoineryI.IsDivisionTypePrairie Then
                            EndIncrement = 0
                            StartTobeChangedBars = 0
                            ActualUnit.Sill = 0
                        End If
                        EndTobeChangedBars = ActualUnit.Sill - 1
                        strBarsToChange = strBars
                        strCenterBarsToChange = strCenterBars
                        ActualNumTotalBar = ActualUnit.Sill + ActualUnit.Head
                    Case "Vertical"
                        ' Left side plays the sill's role and right side the head's. The two
                        ' option strings are swapped relative to the horizontal case.
                        EndIncrement = ActualNumDivisions - (ActualUnit.LeftSide + ActualUnit.RightSide) - 1
                        StartTobeChangedBars = ActualUnit.LeftSide + EndIncrement
                        EndTobeChangedBars = ActualUnit.LeftSide - 1
                        strBarsToChange = strCenterBars
                        strCenterBarsToChange = strBars
                        ActualNumTotalBar = ActualUnit.LeftSide + ActualUnit.RightSide
                End Select

                ' Bars are indexed 0 to ActualNumDivisions - 2, one per internal division line.
                ' With one division or fewer, the loop does not run and the list is empty.
                For ActualBar = 0 To ActualNumDivisions - 2

                    BarToThicknessI = New BarToThickness()
                    BarToThicknessI.BarNum = ActualBar

                    Select Case strBarsToChange
                        Case "Top & Bottom", "Left & Right"
                            If ActualBar >= 0 AndAlso ActualBar <= EndTobeChangedBars Then
                                ' Thickness is read at the bar's own index, but the location is
                                ' read one entry further on.
                                BarToThicknessI.BarThickness = alActualBarThickness(ActualBar)

                                ActualStartBar = ActualBar + 1  '1230 5.32
                                If ActualStartBar <= UBound(alBarLocations) Then
                                    BarToThicknessI.BarLocation = alBarLocations(ActualStartBar)
                                End If
                            End If

                            If ActualBar >= StartTobeChangedBars Then
                                BarToThicknessI.BarThickness = alActualBarThickness(ActualBar)
                                'FL23013
                                ActualStartBar = (StartTobeChangedBars) + (ActualBar - EndIncrement - EndTobeChangedBars)
                                ' Recomputes the index when the locations array is not sized
                                ' ActualNumDivisions or the first result is below 1. For bar 4 in
                                ' the example this gives 6 - 4 - (4 - 4) = 2.
                                If ((ActualNumDivisions - 1) <> UBound(alBarLocations)) OrElse (ActualStartBar < 1) Then
                                    ActualStartBar = ActualNumDivisions - (StartTobeChangedBars) - ((StartTobeChangedBars) - ActualBar)
                                End If
                                If ActualStartBar <= UBound(alBarLocations) Then
                                    BarToThicknessI.BarLocation = alBarLocations(ActualStartBar)
                                End If
                            End If

                            Select Case strCenterBarsToChange
                                Case "None"
                                Case Else
                                    ' Centre bars lie strictly between the two ladder ranges. They
                                    ' are taken only when ActualNumBars exceeds the ladder bar
                                    ' total, which is 2 in the example.
                                    If ActualBar > EndTobeChangedBars AndAlso ActualBar < StartTobeChangedBars AndAlso ActualNumBars > ActualNumTotalBar Then
                                        BarToThicknessI.BarThickness = alActualBarThickness(ActualBar)
                                        'FL23013
                                        '1230 5.32
                                        ActualStartBar = ActualBar + 1
                                        If ActualStartBar <= UBound(alBarLocations) Then
                                            BarToThicknessI.BarLocation = alBarLocations(ActualStartBar)
                                        End If
                                    End If
                            End Select

                        ' Only the head (or right) ladder range is taken here, plus any centre
                        ' bars below it. Bars in the sill or left range get no thickness.
                        Case "Top Only", "Right Only"
                            If ActualBar >= StartTobeChangedBars Then
                                BarToThicknessI.BarThickness = alActualBarThickness(ActualBar)
                                'FL23013
                                ActualStartBar = (StartTobeChangedBars) + (ActualBar - EndIncrement - EndTobeChangedBars)
                                '4/18/2014 33422, need the same case to check that the first bar lines up with the actual bar
                                If ((ActualNumDivisions - 1) <> UBound(alBarLocations)) OrElse (ActualStartBar < 0) OrElse (If(BarOrientation = "Vertical", ActualUnit.LeftSide, ActualUnit.Sill) <= 0 AndAlso strCenterBarsToChange = "None") Then
                                    ActualStartBar = ActualNumDivisions - (StartTobeChangedBars) - (ActualNumDivisions - ActualBar) + 1
                                End If
                                If ActualStartBar <= UBound(alBarLocations) Then
                                    BarToThicknessI.BarLocation = alBarLocations(ActualStartBar)
                                End If
                            End If

                            Select Case strCenterBarsToChange
                                Case "None"
                                Case Else
                                    ' Every bar below the head range counts as a centre bar here,
                                    ' since this case has no sill range to exclude.
                                    If ActualBar < StartTobeChangedBars AndAlso ActualNumBars > ActualNumTotalBar Then
                                        BarToThicknessI.BarThickness = alActualBarThickness(ActualBar)
                                        '1230 5.32
                                        ActualStartBar = ActualBar + 1
                                        If ActualStartBar <= UBound(alBarLocations) Then
                                            BarToThicknessI.BarLocation = alBarLocations(ActualStartBar)
                                        End If
                                    End If
                            End Select

                        ' Only the sill (or left) ladder range is taken here, plus centre bars
                        ' above it. This case never reads StartTobeChangedBars.
                        Case "Bottom Only", "Left Only"
                            If ActualBar >= 0 AndAlso ActualBar <= EndTobeChangedBars Then
                                BarToThicknessI.BarThickness = alActualBarThickness(ActualBar)
                                ActualStartBar = ActualBar + 1  '1230 5.32
                                If ActualStartBar <= UBound(alBarLocations) Then
                                    BarToThicknessI.BarLocation = alBarLocations(ActualStartBar)
                                End If
                            End If

                            Select Case strCenterBarsToChange
                                Case "None"
                                Case Else
                                    ' Every bar above the sill range counts as a centre bar,
                                    ' including bars that would be head-ladder bars in the "Top &
                                    ' Bottom" case.
                                    If ActualBar > EndTobeChangedBars AndAlso ActualNumBars > ActualNumTotalBar Then
                                        BarToThicknessI.BarThickness = alActualBarThickness(ActualBar)
                                        'FL23013
                                        ActualStartBar = ActualBar + 1  '1230 5.32
                                        If ActualStartBar <= UBound(alBarLocations) Then
                                            BarToThicknessI.BarLocation = alBarLocations(ActualStartBar)
                                        End If
                                    End If
                            End Select

                        ' Every bar gets its thickness and a location at index bar + 1. Option
                        ' text matching no case leaves the thickness at 0, so such bars appear
                        ' only when GetAllBarThicknesses is True.
                        Case "None", "Centered"

                            BarToThicknessI.BarThickness = alActualBarThickness(ActualBar)
                            ActualStartBar = ActualBar + 1  '1230 5.32
                            If ActualStartBar <= UBound(alBarLocations) Then
                                BarToThicknessI.BarLocation = alBarLocations(ActualStartBar)
                            End If
                    End Select
                    ' Zero or negative thicknesses are dropped unless the caller asks for every
                    ' bar. BarNum keeps the original index, so the list indices can have gaps.
                    If BarToThicknessI.BarThickness > 0 OrElse GetAllBarThicknesses Then
                        alBarsToThickness.Add(BarToThicknessI)
                    End If
                Next
                Return alBarsToThickness
        End Select

    End Function

#Region "Miscellaneous Enum"

    ''' <summary>
    ''' Glass is 0, so a default-initialised value of this enum means Glass even though it is listed
    ''' second.
    ''' </summary>
    Public Enum InternalStartPointEnum
        Daylight_Opening = 5
        Glass = 0
    End Enum

#End Region

End Class
