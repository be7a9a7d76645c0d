' Holds the Prairie grille pattern's settings (joinery flags, per-side ladder counts, standard
' sizes with fallbacks) and the helpers that turn glass questions and window mulls into bar
' layouts. GetPerimeterBarConfig picks bar sides from the division type question's display name,
' then narrows them through the CompareBarOptions overloads and writes the result into a
' StandardsPropertiesPrairie. IsSupportBar fills a fresh LadderSegs through GetLadderCount and
' hands it to GetOffsets. It then tests whether a bar lies inside the daylight opening once that
' opening is shrunk by the outer offsets and one bar thickness. The helpers share the class's
' glass collection, window and Grilleapp.BarThickness, which GetMaxNum, GetEqualDivisions and
' IsSupportBar all use as the bar width.
Imports System.Collections.Generic

Imports WeltaRia
Imports ZALDETIA.Framework
Imports ZALDETIA.Tools
Imports ZALDETIA.UdtLibrary
Imports ZALDETIA.BusinessEntityPlus
Imports WeltaRia.GrillePattern.PrairieBasePattern
Imports WeltaRia.GrillePattern.BasePatternLibrary

Partial Public MustInherit Class PrairieBasePattern
    Inherits PatternLibrary

    ''' <summary>
    ''' Prairie-only settings layered on JoineryInfo, with no defaults beyond each type's own. In
    ''' this file PatternType drives question visibility and ladder handling, SupportBarsValid and
    ''' SillSupport are read by GetLadderCount, and DivisionEndPoint, along with the inherited
    ''' DivisionStartPoint, chooses the segment list and division mode in IsSupportBar.
    ''' </summary>
    Public Class JoineryInfoPrairie
        Inherits JoineryInfo
        Public AllDOsSame As Boolean
        Public MinDaylightOpening As Single
        Public MaxDaylightOpening As Single
        Public MinCenterVerticalDLO As Single
        Public MinCenterHorizontalDLO As Single
        Public PerimeterValid As Boolean
        Public CenterValid As CenterValidTypes
        Public DivisionEndPoint As DivisionType
        Public VerticalAlignmentTolerance As Single
        Public HorizontalAlignmentTolerance As Single
        Public DOSizing As Boolean
        Public upperGlassVertOffset As Single
        Public SpokeOptions As SpokeOptionsEnum
        Public SplitSillBar As Boolean
        Public SillSupport As Boolean
        Public SupportBarPurpose As SupportBarOrientations
        Public VerticalSupportBarDivision As SupportBarDivision
        Public HorizontalSupportBarDivision As SupportBarDivision
        Public SupportBarCustomization As SupportBarCustomizationPerShape
        Public SupportBarsValid As PrairieBasePattern.SupportBarsValid
        Public PatternType As PatternTypes
        Public LockMultiDLODivisionType As Boolean
        Public FrankSettings As FrankSetting
        Public HeadSillIntersectionInvalid As Boolean
        Public SpokeAngleType As SpokeAngleTypes
        Public FrankDivType As FrankHorBarDivisionType
        Public AllowOctagonSettings As Boolean
    End Class

    ''' <summary>
    ''' Ladder counts for each side of a glass, each paired with the shared LadderCount as a
    ''' fallback. The backing fields start at 0, not Integer.MinValue, so a side falls back only
    ''' after it has been explicitly set to Integer.MinValue. For example, with LadderCount 3, a new
    ''' instance reports Head as 0, but after Head = Integer.MinValue it reports 3.
    ''' </summary>
    Public Class LadderSegs
        Private _Head As Integer
        Public Property Head() As Integer
            Get
                ' The fallback also needs LadderCount above zero; with LadderCount 0 a side set to
                ' Integer.MinValue returns Integer.MinValue itself.
                If _Head = Integer.MinValue AndAlso LadderCount > 0 Then
                    Return LadderCount
                Else
                    Return _Head
                End If
            End Get
            Set(ByVal value As Integer)
                _Head = value
            End Set
        End Property
        Private _LeftSide As Integer
        Public Property LeftSide() As Integer
            Get
                If _LeftSide = Integer.MinValue AndAlso LadderCount > 0 Then
                    Return LadderCount
                Else
                    Return _LeftSide
                End If
            End Get
            Set(ByVal value As Integer)
                _LeftSide = value
            End Set
        End Property
        Private _RightSide As Integer
        Public Property RightSide() As Integer
            Get
                If _RightSide = Integer.MinValue AndAlso LadderCount > 0 Then
                    Return LadderCount
                Else
                    Return _RightSide
                End If
            End Get
            Set(ByVal value As Integer)
                _RightSide = value
            End Set
        End Property
        Private _Sill As Integer
        Public Property Sill() As Integer
            Get
                If _Sill = Integer.MinValue AndAlso LadderCount > 0 Then
                    Return LadderCount
                Else
                    Return _Sill
                End If
            End Get
            Set(ByVal value As Integer)
                _Sill = value
            End Set
        End Property
        ''' <summary>
        ''' Shared count used by every side's fallback; GetLadderCount loads it from the "Ladder
        ''' Count" question, or uses 1 when reading that question throws.
        ''' </summary>
        Public LadderCount As Integer
    End Class
    ''' <summary>
    ''' Standard layout options for one glass; the separate vertical and horizontal daylight opening
    ''' sizes fall back to StandardDOSize until they are given their own values.
    ''' </summary>
    Public Class StandardsPropertiesPrairie
        Inherits StandardsProperties
        Public StandardType As StandardOptions
        Public StandardHorzBars As HorizontalBarOptions
        Public StandardVertBars As VerticalBarOptions
        Public StandardDOSize As Single
        ''' <summary>
        ''' Single.MinValue marks the value as unset, so the getter returns StandardDOSize while it
        ''' is positive and 0 otherwise. For example, StandardDOSize 2.5 gives 2.5, and
        ''' StandardDOSize -1 gives 0. Assigning Single.MinValue again restores the fallback.
        ''' </summary>
        Private _StandardVertDOSize As Single = Single.MinValue
        Public Property StandardVertDOSize() As Single
            Get
                If _StandardVertDOSize = Single.MinValue Then
                    If StandardDOSize > 0 Then
                        Return StandardDOSize
                    Else
                        Return 0
                    End If
                Else
                    Return _StandardVertDOSize
                End If
            End Get
            Set(ByVal value As Single)
                _StandardVertDOSize = value
            End Set
        End Property
        ''' <summary>
        ''' Same unset rule as the vertical size: Single.MinValue means use StandardDOSize when it
        ''' is positive, else 0.
        ''' </summary>
        Private _StandardHorzDOSize As Single = Single.MinValue
        Public Property StandardHorzDOSize() As Single
            Get
                If _StandardHorzDOSize = Single.MinValue Then
                    If StandardDOSize > 0 Then
                        Return StandardDOSize
                    Else
                        Return 0
                    End If
                Else
                    Return _StandardHorzDOSize
                End If
            End Get
            Set(ByVal value As Single)
                _StandardHorzDOSize = value
            End Set
        End Property
        Public StandardBarToBarSpacing As Single
        Private _standardLadders As LadderSegs
        Public Property standardLadders() As LadderSegs
            Get
                ' Lazy creation means the getter never hands back Nothing, even after Nothing has
                ' been assigned; the next read builds a fresh LadderSegs with all sides at 0.
                If _standardLadders Is Nothing Then _standardLadders = New LadderSegs
                Return _standardLadders
            End Get
            Set(ByVal Value As LadderSegs)
                _standardLadders = Value
            End Set
        End Property
        Public StandardNumberOfSpokes As Integer
        Public StandardOctagonSetting As OctagonPatternTypes
        Public StandardFrankNumWide As Integer
        Public StandardFrankSize As Single
        Public StandardFrankType As FLWType
        Public StandardFrankFullVerticalBar As Boolean
        Public StandardFrankFullHorizontalBar As Boolean
        Public Sub New(ByVal CurrentGlass As Glass)
            MyBase.New(CurrentGlass)
        End Sub
    End Class
#Region "Enumerations"
    ''' <summary>
    ''' The explicit values skip 2, so the implicit members continue from 3: NotApplicable is 4,
    ''' BottomOfDO is 5 and BottomOfUnit is 6. Any stored numbers must keep these exact values.
    ''' </summary>
    Public Enum DivisionStartPointEnum
        Based_From_DaylightOpening = 0
        Based_From_Glass = 1
        Based_From_OS_Frame = 3
        NotApplicable
        BottomOfDO
        BottomOfUnit
    End Enum

    Public Enum FrankDivisionEndPoint
        DLO = 0
        CenterLine = 5
    End Enum
    Public Enum FLWType
        LitePattern13 = 0
        LitePattern14 = 1
        LitePattern12 = 5
        Custom = 10
    End Enum
    ''' <summary>
    ''' ExtrudedStiles has no explicit value, so it takes 11, one past MustMatchAnyGDT.
    ''' </summary>
    Public Enum BringThroughOptions
        MustMatch = 0
        CanDiffer = 5
        MustMatchAnyGDT = 10
        ExtrudedStiles
    End Enum
    Public Enum CenterValidTypes
        Only_When_Both_are_Not = 0
        Always = 1
    End Enum
#End Region
    ''' <summary>
    ''' Shows or hides the daylight opening and bar spacing questions on every glass. The first loop
    ''' sets PerimDOsOnly if any glass's division type contains "Custom", and that flag applies to
    ''' all glass.
    ''' </summary>
    Private Sub SetDOSizeVisibility(ByVal DOSizing As Boolean)
        Dim PerimDOsOnly As Boolean
        For Each gls As WeltaRia.Glass In Me.glass
            If InStr(gls.Questions.Item("Grille Division Type").CurrentStringValue, "Custom") > 0 Then
                PerimDOsOnly = True
                Exit For
            End If
        Next
        ' Each glass starts with the three questions hidden, so only glass passing every test
        ' below has any of them shown again.
        For Each gls As WeltaRia.Glass In Me.glass
            Dim NotBottomGlass As Boolean
            ' The flag is set only for the glass whose StartX and StartY both equal those of the
            ' last glass in the collection; any other glass keeps all three questions hidden.
            If gls.StartX = Me.glass(glass.Count - 1).StartX And gls.StartY = Me.glass(glass.Count - 1).StartY Then
                NotBottomGlass = True
            End If
            Dim tempJbi As PrairieBasePattern.JoineryInfoPrairie = GetJoineryTypeForPatternPrairie(gls)
            gls.Questions.Item("Vertical Bar Daylight Opening").Visible = False
            gls.Questions.Item("Horizontal Bar Daylight Opening").Visible = False
            ' "Grille Bar Spacing" is checked for Nothing at every use, so glass without that
            ' question is still handled; the other two questions are used without a check.
            If gls.Questions.Item("Grille Bar Spacing") IsNot Nothing Then gls.Questions.Item("Grille Bar Spacing").Visible = False
            ' A glass whose division type is exactly "None" keeps every question hidden even when
            ' the other tests pass.
            If NotBottomGlass And PerimDOsOnly And gls.Questions.Item("Grille Division Type").CurrentStringValue <> "None" Then
                If DOSizing = True Then
                    gls.Questions.Item("Vertical Bar Daylight Opening").Visible = True
                    gls.Questions.Item("Horizontal Bar Daylight Opening").Visible = True
                ElseIf gls.Questions.Item("Grille Bar Spacing") IsNot Nothing Then
                    gls.Questions.Item("Grille Bar Spacing").Visible = True
                End If
                ' For DblPrairie and Ladder patterns the spacing question is shown even when
                ' DOSizing is True, so both daylight opening questions and the spacing question
                ' end up visible.
                Select Case tempJbi.PatternType
                    Case PrairieBasePattern.PatternTypes.DblPrairie, PrairieBasePattern.PatternTypes.Ladder
                        If gls.Questions.Item("Grille Bar Spacing") IsNot Nothing Then gls.Questions.Item("Grille Bar Spacing").Visible = True
                End Select
            End If
        Next
    End Sub
    ''' <summary>
    ''' Finds how many panes, each at least MinLength wide, fit in DOLength when bars of the current
    ''' thickness sit between them. The estimate (L + b) / (m + b) is rounded by CInt to the nearest
    ''' whole number, banker's style at .5, and can overshoot by one, which the width check then
    ''' corrects.
    ''' </summary>
    Private Function GetMaxNum(ByVal DOLength As Single, ByVal MinLength As Single) As Integer
        Dim BarWidth As Single = Me.Grilleapp.BarThickness
        Dim MaxNum As Integer

        MaxNum = CInt((DOLength + BarWidth) / (MinLength + BarWidth))

        ' Worked example with DOLength 34, bar 1 and MinLength 5: the estimate is 35 / 6 = 5.83,
        ' which rounds to 6. The pane width is (34 - 5) / 6 = 4.83, below 5, so the result drops
        ' to 5 panes of 6. Only one step down is ever taken.
        If ((DOLength - BarWidth * (MaxNum - 1)) / MaxNum) < MinLength Then
            MaxNum = MaxNum - 1
        End If

        GetMaxNum = MaxNum

    End Function
    ''' <summary>
    ''' Chooses which perimeter sides get bars for a glass and stores them in oStandards. Only
    ''' fields of oStandards are set; the reference itself is never replaced. If the "Grille
    ''' Division Type" question is Nothing, both directions keep their full defaults.
    ''' </summary>
    Public Overridable Sub GetPerimeterBarConfig(ByVal oWindow As WeltaRia.AWindow, ByVal oglass As WeltaRia.Glass, ByRef oStandards As StandardsPropertiesPrairie)
        Dim HorzBars As HorizontalBarOptions = HorizontalBarOptions.Top_And_Bottom
        Dim VertBars As VerticalBarOptions = VerticalBarOptions.Left_And_Right
        Dim basQuest As WeltaRia.Question = oglass.Questions.Item("Grille Division Type")

        If Not basQuest Is Nothing Then
            ' The display-name tests run in this order and are case-insensitive, so a name
            ' containing both "Center" and "Left" gets the Center layout. Any name matching none
            ' of the words keeps all four sides.
            If InStr(basQuest.DisplayName, "Center", CompareMethod.Text) > 0 Then
                VertBars = VerticalBarOptions.None
                HorzBars = HorizontalBarOptions.Top_And_Bottom
            ElseIf InStr(basQuest.DisplayName, "Lower", CompareMethod.Text) > 0 Then
                VertBars = VerticalBarOptions.Left_And_Right
                HorzBars = HorizontalBarOptions.Bottom_Only
            ElseIf InStr(basQuest.DisplayName, "Upper", CompareMethod.Text) > 0 Then
                VertBars = VerticalBarOptions.Left_And_Right
                HorzBars = HorizontalBarOptions.Top_Only
            ElseIf InStr(basQuest.DisplayName, "Left", CompareMethod.Text) > 0 Then
                VertBars = VerticalBarOptions.Left_Only
                HorzBars = HorizontalBarOptions.Top_And_Bottom
            ElseIf InStr(basQuest.DisplayName, "Right", CompareMethod.Text) > 0 Then
                VertBars = VerticalBarOptions.Right_Only
                HorzBars = HorizontalBarOptions.Top_And_Bottom
            Else
                VertBars = VerticalBarOptions.Left_And_Right
                HorzBars = HorizontalBarOptions.Top_And_Bottom
            End If
        End If

        ' Only in PerimeterAroundUnits mode do neighbouring mulls strip bars, and a side with a
        ' mull loses its bar. For example, an "Upper" glass with only a bottom mull goes from
        ' Top_Only to Top_Only (the horizontal pass keeps it), while a right mull alone turns
        ' Left_And_Right into Left_Only.
        If oStandards.StandardType = StandardOptions.PerimeterAroundUnits Then
            If oWindow.LeftMull Is Nothing AndAlso oWindow.RightMull Is Nothing Then
                CompareBarOptions(VertBars, VerticalBarOptions.Left_And_Right)
            ElseIf oWindow.LeftMull Is Nothing AndAlso Not oWindow.RightMull Is Nothing Then
                CompareBarOptions(VertBars, VerticalBarOptions.Left_Only)
            ElseIf Not oWindow.LeftMull Is Nothing AndAlso oWindow.RightMull Is Nothing Then
                CompareBarOptions(VertBars, VerticalBarOptions.Right_Only)
            ElseIf Not oWindow.LeftMull Is Nothing AndAlso Not oWindow.RightMull Is Nothing Then
                CompareBarOptions(VertBars, VerticalBarOptions.None)
            End If
            If oWindow.TopMull Is Nothing AndAlso oWindow.BottomMull Is Nothing Then
                CompareBarOptions(HorzBars, HorizontalBarOptions.Top_And_Bottom)
            ElseIf oWindow.TopMull Is Nothing AndAlso Not oWindow.BottomMull Is Nothing Then
                CompareBarOptions(HorzBars, HorizontalBarOptions.Top_Only)
            ElseIf Not oWindow.TopMull Is Nothing AndAlso oWindow.BottomMull Is Nothing Then
                CompareBarOptions(HorzBars, HorizontalBarOptions.Bottom_Only)
            ElseIf Not oWindow.TopMull Is Nothing AndAlso Not oWindow.BottomMull Is Nothing Then
                CompareBarOptions(HorzBars, HorizontalBarOptions.None)
            End If
        End If
        oStandards.StandardHorzBars = HorzBars
        oStandards.StandardVertBars = VertBars

    End Sub
    ''' <summary>
    ''' Sets BaseBarOption to the sides the two vertical options have in common. For example,
    ''' Left_And_Right with Right_Only gives Right_Only, and Left_Only with Right_Only gives None.
    ''' </summary>
    Private Sub CompareBarOptions(ByRef BaseBarOption As VerticalBarOptions, ByVal NewBarOption As VerticalBarOptions)
        Dim RetBarOption As VerticalBarOptions
        ' This first Select is what makes a None argument win. The inner Selects below have no
        ' None case, so without it a base of Left_And_Right combined with None would fall through
        ' with RetBarOption still at its zero value.
        Select Case NewBarOption
            Case VerticalBarOptions.None
                RetBarOption = VerticalBarOptions.None
        End Select
        Select Case BaseBarOption
            Case VerticalBarOptions.Left_And_Right
                Select Case NewBarOption
                    Case VerticalBarOptions.Left_And_Right
                        RetBarOption = VerticalBarOptions.Left_And_Right
                    Case VerticalBarOptions.Left_Only
                        RetBarOption = VerticalBarOptions.Left_Only
                    Case VerticalBarOptions.Right_Only
                        RetBarOption = VerticalBarOptions.Right_Only
                End Select
            Case VerticalBarOptions.Right_Only
                Select Case NewBarOption
                    Case VerticalBarOptions.Left_And_Right
                        RetBarOption = VerticalBarOptions.Right_Only
                    Case VerticalBarOptions.Left_Only
                        RetBarOption = VerticalBarOptions.None
                    Case VerticalBarOptions.Right_Only
                        RetBarOption = VerticalBarOptions.Right_Only
                End Select
            Case VerticalBarOptions.Left_Only
                Select Case NewBarOption
                    Case VerticalBarOptions.Left_And_Right
                        RetBarOption = VerticalBarOptions.Left_Only
                    Case VerticalBarOptions.Left_Only
                        RetBarOption = VerticalBarOptions.Left_Only
                    Case VerticalBarOptions.Right_Only
                        RetBarOption = VerticalBarOptions.None
                End Select
            Case VerticalBarOptions.None
                RetBarOption = VerticalBarOptions.None
        End Select
        BaseBarOption = RetBarOption
    End Sub
    ''' <summary>
    ''' Horizontal counterpart of the vertical overload, with the same rules: the result keeps only
    ''' the sides present in both options, so Top_Only with Bottom_Only gives None, and a None
    ''' argument always gives None.
    ''' </summary>
    Private Sub CompareBarOptions(ByRef BaseBarOption As HorizontalBarOptions, ByVal NewBarOption As HorizontalBarOptions)
        Dim RetBarOption As HorizontalBarOptions
        Select Case NewBarOption
            Case HorizontalBarOptions.None
                RetBarOption = HorizontalBarOptions.None
        End Select
        Select Case BaseBarOption
            Case HorizontalBarOptions.Top_And_Bottom
                Select Case NewBarOption
                    Case HorizontalBarOptions.Top_And_Bottom
                        RetBarOption = HorizontalBarOptions.Top_And_Bottom
                    Case HorizontalBarOptions.Bottom_Only
                        RetBarOption = HorizontalBarOptions.Bottom_Only
                    Case HorizontalBarOptions.Top_Only
                        RetBarOption = HorizontalBarOptions.Top_Only
                End Select
            Case HorizontalBarOptions.Bottom_Only
                Select Case NewBarOption
                    Case HorizontalBarOptions.Top_And_Bottom
                        RetBarOption = HorizontalBarOptions.Bottom_Only
                    Case HorizontalBarOptions.Bottom_Only
                        RetBarOption = HorizontalBarOptions.Bottom_Only
                    Case HorizontalBarOptions.Top_Only
                        RetBarOption = HorizontalBarOptions.None
                End Select
            Case HorizontalBarOptions.Top_Only
                Select Case NewBarOption
                    Case HorizontalBarOptions.Top_And_Bottom
                        RetBarOption = HorizontalBarOptions.Top_Only
                    Case HorizontalBarOptions.Bottom_Only
                        RetBarOption = HorizontalBarOptions.None
                    Case HorizontalBarOptions.Top_Only
                        RetBarOption = HorizontalBarOptions.Top_Only
                End Select
            Case HorizontalBarOptions.None
                RetBarOption = HorizontalBarOptions.None
        End Select
        BaseBarOption = RetBarOption
    End Sub
    ''' <summary>
    ''' Returns True when a bar cannot be used as built. A bar with no segments is always flagged.
    ''' On parallelogram glass nothing else is checked, and on other shapes only arc segments of
    ''' curved horizontal bars are examined.
    ''' </summary>
    Private Function CheckBarProblems(ByVal oglass As WeltaRia.Glass, ByVal oGrilleBar As WeltaRia.GrilleBar) As Boolean
        Dim ReturnValue As Boolean = False
        With oGrilleBar
            If .GrilleBarSegments.Count = 0 Then Return True 'Check to see if the Bar has enough segments to work with.
            Select Case oglass.GlassShape
                Case WeltaRia.WindowTypes.ParallelogramType

                Case Else
                    Select Case .GrilleBarType
                        Case WeltaRia.GrilleBarTypes.CurvedHorizontalBar
                            For Each sg As WeltaRia.ISegment In .GrilleBarSegments
                                Select Case sg.SegmentType
                                    Case WeltaRia.SegmentTypes.ArcSegmentType
                                        Dim tsg As WeltaRia.RadiusSegment = sg
                                        ' Both the angle and the limit are rounded to three places
                                        ' before comparing, so 3.1594 rounds to 3.159 and passes
                                        ' while 3.1596 rounds to 3.160 and is flagged. The same
                                        ' applies on the negative side.
                                        If Math.Round(tsg.EndAngle, 3) > Math.Round(3.159045946109736, 3) Or Math.Round(tsg.EndAngle, 3) < Math.Round(-3.159045946109736, 3) Then
                                            '               181.0$                                        -181.0$
                                            ReturnValue = True
                                        End If
                                End Select
                            Next
                    End Select
            End Select

        End With
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Fills ladders with per-side ladder counts for SourceGlass. A Nothing argument is replaced,
    ''' and because the parameter is ByRef the caller receives the new object. The per-side float
    ''' question values are stored into Integer properties, so they are rounded to whole numbers.
    ''' </summary>
    Private Sub GetLadderCount(ByVal SourceGlass As Glass, ByRef ladders As LadderSegs)
        Dim JoineryI As PrairieBasePattern.JoineryInfoPrairie = GetJoineryTypeForPatternPrairie(SourceGlass)
        If ladders Is Nothing Then ladders = New LadderSegs
        Dim VertBarMode As String = SourceGlass.Questions.Item("Vertical Bars").CurrentStringValue
        Dim HorzBarMode As String = SourceGlass.Questions.Item("Horizontal Bars").CurrentStringValue
        ' Any exception while reading "Ladder Count" leaves a count of 1, so every later fallback
        ' and copy sees at least one ladder in that case.
        Try
            ladders.LadderCount = SourceGlass.Questions.Item("Ladder Count").CurrentFloatValue
        Catch
            ladders.LadderCount = 1
        End Try
        Dim TotalLadderHorzSeg, TotalLadderVertSeg As Integer
        Select Case JoineryI.PatternType
            ' For Ladder patterns each side named in the bar mode questions reads its own
            ' question, and zero or negative answers become 1. Sides not named keep their earlier
            ' values, which are 0 on a new LadderSegs. "Center" modes write Sill and LeftSide.
            Case PrairieBasePattern.PatternTypes.Ladder
                If InStr(HorzBarMode, "Top") > 0 Then
                    ladders.Head = SourceGlass.Questions.Item("Ladder Count Head").CurrentFloatValue
                    If ladders.Head <= 0 Then ladders.Head = 1
                End If
                If InStr(HorzBarMode, "Bottom") > 0 Then
                    ladders.Sill = SourceGlass.Questions.Item("Ladder Count Sill").CurrentFloatValue
                    If ladders.Sill <= 0 Then ladders.Sill = 1
                End If
                If InStr(HorzBarMode, "Center") > 0 Then
                    ladders.Sill = SourceGlass.Questions.Item("Ladder Count Sill").CurrentFloatValue
                    If ladders.Sill <= 0 Then ladders.Sill = 1
                End If
                If InStr(VertBarMode, "Left") > 0 Then
                    ladders.LeftSide = SourceGlass.Questions.Item("Ladder Count Left").CurrentFloatValue
                    If ladders.LeftSide <= 0 Then ladders.LeftSide = 1
                End If
                If InStr(VertBarMode, "Right") > 0 Then
                    ladders.RightSide = SourceGlass.Questions.Item("Ladder Count Right").CurrentFloatValue
                    If ladders.RightSide <= 0 Then ladders.RightSide = 1
                End If
                If InStr(VertBarMode, "Center") > 0 Then
                    ladders.LeftSide = SourceGlass.Questions.Item("Ladder Count Left").CurrentFloatValue
                    If ladders.LeftSide <= 0 Then ladders.LeftSide = 1
                End If
            ' Other patterns copy LadderCount to every side named in the mode strings and set the
            ' rest to 0. The "Center" checks come after the Bottom and Left checks, so they can
            ' still set Sill or LeftSide when those words are absent. For example, mode "Center"
            ' with LadderCount 2 gives Sill 2.
            Case Else
                If InStr(HorzBarMode, "Top") > 0 Then
                    ladders.Head = ladders.LadderCount
                Else
                    ladders.Head = 0
                End If
                If InStr(HorzBarMode, "Bottom") > 0 Then
                    ladders.Sill = ladders.LadderCount
                Else
                    ladders.Sill = 0
                End If
                If InStr(HorzBarMode, "Center") > 0 Then
                    ladders.Sill = ladders.LadderCount
                End If
                If InStr(VertBarMode, "Left") > 0 Then
                    ladders.LeftSide = ladders.LadderCount
                Else
                    ladders.LeftSide = 0
                End If
                If InStr(VertBarMode, "Right") > 0 Then
                    ladders.RightSide = ladders.LadderCount
                Else
                    ladders.RightSide = 0
                End If
                If InStr(VertBarMode, "Center") > 0 Then
                    ladders.LeftSide = ladders.LadderCount
                End If
                If Not JoineryI.PatternType = PrairieBasePattern.PatternTypes.Frank Then
                    Select Case JoineryI.SupportBarsValid
                        Case PrairieBasePattern.SupportBarsValid.StubSupports, PrairieBasePattern.SupportBarsValid.FullSupports, PrairieBasePattern.SupportBarsValid.OptionalSupports, PrairieBasePattern.SupportBarsValid.MidBarSupport
                        Case Else
                            If JoineryI.SillSupport = True Then Exit Sub
                            If ladders.LeftSide > 0 Or ladders.RightSide > 0 Then TotalLadderVertSeg = ladders.LeftSide + ladders.RightSide + 1
                            If ladders.Sill > 0 Or ladders.Head > 0 Then TotalLadderHorzSeg = ladders.Sill + ladders.Head + 1
                    End Select
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Decides whether a drawn bar counts as a support bar. The first test accepts a bar that
    ''' misses touching at either end when all four of its draw coordinates are positive. Otherwise
    ''' the bar must lie strictly inside the daylight opening, shrunk on each side by that side's
    ''' offset plus one bar thickness.
    ''' </summary>
    Private Function IsSupportBar(ByVal oGlass As Glass, ByVal TempPrevGB As GrilleBar, ByVal JoineryI As PrairieBasePattern.JoineryInfoPrairie) As Boolean
        Dim StartB As Boolean = False
        Dim EndB As Boolean = False
        If TempPrevGB.EndTouch = True Then EndB = True
        If TempPrevGB.StartTouch = True Then StartB = True
        If EndB = False Or StartB = False Then
            If TempPrevGB.DrawEndX > 0 AndAlso TempPrevGB.DrawEndY > 0 _
              AndAlso TempPrevGB.DrawStartX > 0 AndAlso TempPrevGB.DrawStartY > 0 Then
                Return True
            End If
        End If
        Dim StartPoint As DivisionStartPointEnum = JoineryI.DivisionStartPoint
        Dim EndPoint As DivisionType = JoineryI.DivisionEndPoint


        '--------------------Set DO Length and Height
        Dim DoHeight As Single
        Dim DoLength As Single
        Dim DoStartY As Single
        Dim DoStartX As Single
        Dim DoEndX As Single
        Dim TempOffs As Offsets
        TempOffs = New Offsets
        Dim StuffArray() As Double = Nothing
        Dim TempLadder As New LadderSegs
        Dim ListToSend As SegmentList = Nothing
        ' The division start point picks which outline GetOffsets measures from: the daylight
        ' opening segments or the glass segments.
        If StartPoint = DivisionStartPointEnum.Based_From_DaylightOpening Then
            ListToSend = oGlass.DOSegments
        ElseIf StartPoint = DivisionStartPointEnum.Based_From_Glass Then
            ListToSend = oGlass.GlassSegments
        ElseIf StartPoint = DivisionStartPointEnum.Based_From_OS_Frame Then
            If JoineryI.DivisionStartPoint = BasePatternLibrary.DivisionStartPointEnum.Based_From_Glass Then
                ListToSend = oGlass.GlassSegments
            Else
                ListToSend = oGlass.DOSegments
            End If
        End If


        ' GetLadderCount must run before GetOffsets, so that the offsets are computed from this
        ' glass's per-side ladder counts rather than an empty LadderSegs.
        GetLadderCount(oGlass, TempLadder)
        GetOffsets(oGlass, ListToSend, TempLadder, StartPoint, EndPoint, TempOffs, StuffArray)

        Dim TopDOOffset As Single
        Dim BottomDOOffset As Single
        Dim leftDoOffset As Single
        Dim RightDoOffset As Single
        '-------------------------------------Find DO Points

        Select Case TempPrevGB.GrilleBarType
            Case GrilleBarTypes.HorizontalBar
                GetDOHeight(oGlass, Me.window, DoStartY, DoHeight, JoineryI)
                ' The last entry of each offsets array gives the margin for that edge. A Nothing
                ' or empty array leaves the margin at 0, so the test then uses bar thickness
                ' alone.
                If TempOffs.HeadOffsets IsNot Nothing AndAlso TempOffs.HeadOffsets.Length > 0 Then TopDOOffset = Math.Abs(TempOffs.HeadOffsets(UBound(TempOffs.HeadOffsets)))
                If TempOffs.SillOffsets IsNot Nothing AndAlso TempOffs.SillOffsets.Length > 0 Then BottomDOOffset = Math.Abs(TempOffs.SillOffsets(UBound(TempOffs.SillOffsets)))
                ' Worked example with DoStartY 0, DoHeight 40, both margins 5 and bar thickness 1:
                ' a horizontal bar qualifies only when 6 < DrawStartY < 34.
                If TempPrevGB.DrawStartY > DoStartY + BottomDOOffset + Me.Grilleapp.BarThickness() Then
                    If TempPrevGB.DrawStartY < DoStartY + DoHeight - (TopDOOffset + Me.Grilleapp.BarThickness()) Then
                        Return True
                    End If
                End If
                ' Exit Function returns False for horizontal bars outside that band; bar types
                ' other than horizontal and vertical also return False.
                Exit Function
            Case GrilleBarTypes.VerticalBar
                GetDOWidth(oGlass, Me.window, DoStartX, DoEndX, JoineryI)
                If TempOffs.LeftOffsets IsNot Nothing AndAlso TempOffs.LeftOffsets.Length > 0 Then leftDoOffset = Math.Abs(TempOffs.LeftOffsets(UBound(TempOffs.LeftOffsets)))
                If TempOffs.RightOffsets IsNot Nothing AndAlso TempOffs.RightOffsets.Length > 0 Then RightDoOffset = Math.Abs(TempOffs.RightOffsets(UBound(TempOffs.RightOffsets)))
                If TempPrevGB.DrawStartX > DoStartX + leftDoOffset + Me.Grilleapp.BarThickness() Then
                    ' The upper bound adds DoEndX, as returned by GetDOWidth, to DoStartX and then
                    ' subtracts the right margin plus bar thickness.
                    If TempPrevGB.DrawStartX < DoStartX + DoEndX - (RightDoOffset + Me.Grilleapp.BarThickness()) Then
                        Return True
                    End If
                End If
        End Select
        Return False
    End Function
    ''' <summary>
    ''' Returns the centre positions of the bars that split TotalDist into numDivisions panes,
    ''' measured from startPoint, so n panes give n - 1 positions. Division types other than the two
    ''' handled return an empty list.
    ''' </summary>
    Private Function GetEqualDivisions(ByVal division As DivisionType, ByVal numDivisions As Single, ByVal TotalDist As Single, ByVal startPoint As Single) As Generic.List(Of Single)
        Dim retList As New System.Collections.Generic.List(Of Single)
        Dim FreeSpace As Single
        Dim barThickness As Single = Me.Grilleapp.BarThickness
        Dim TotalBarSpace As Single = barThickness * (numDivisions - 1)
        Dim i As Integer
        Select Case division
            Case DivisionType.InsideToInside
                ' Bar widths are taken out first, so each pane is the clear gap between bars. For
                ' example, TotalDist 31, four panes and bar thickness 1 give gaps of (31 - 3) / 4
                ' = 7 and centres at 7.5, 15.5 and 23.5 from the start point.
                FreeSpace = (TotalDist - TotalBarSpace) / numDivisions
                retList.Add(startPoint + FreeSpace + (barThickness / 2))

                For i = 1 To System.Convert.ToInt32(numDivisions - 2)
                    retList.Add(retList(i - 1) + FreeSpace + (barThickness / 2) + (barThickness / 2))

                Next
            Case DivisionType.CenterToCenter
                ' Here the bars themselves are ignored, and centres sit at even fractions of
                ' TotalDist: 30 split in three gives 10 and 20 from the start point.
                FreeSpace = TotalDist / numDivisions
                retList.Add(startPoint + FreeSpace)

                For i = 1 To System.Convert.ToInt32(numDivisions - 2)
                    retList.Add(retList(i - 1) + FreeSpace)

                Next
        End Select
        Return retList
    End Function
    ''' <summary>
    ''' Returns True as soon as the window's grille has any curved horizontal bar touching at
    ''' exactly one end and prevGB also touches at exactly one end. prevGB's own bar type is not
    ''' checked. With no such curved bar the function falls through and returns the default False.
    ''' </summary>
    Private Function IsSpringLineBar(ByVal oWindow As WeltaRia.AWindow, ByVal prevGB As WeltaRia.GrilleBar) As Boolean
        For Each sGB As WeltaRia.GrilleBar In oWindow.Grillepattern.GrilleBars
            If sGB.GrilleBarType = WeltaRia.GrilleBarTypes.CurvedHorizontalBar Then
                If (sGB.EndTouch = True And sGB.StartTouch = False) Or (sGB.EndTouch = False And sGB.StartTouch = True) Then
                    If (prevGB.EndTouch = True And prevGB.StartTouch = False) Or (prevGB.EndTouch = False And prevGB.StartTouch = True) Then
                        Return True
                    End If
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' Overridable hook that does nothing here; subclasses can apply their own limits to the glass.
    ''' </summary>
    Public Overridable Sub GetCompanyMaximums(ByVal oGlass As WeltaRia.Glass)
    End Sub
    ''' <summary>
    ''' The base version sets no return value, so it returns Nothing; callers receive a bar list
    ''' only from a subclass override.
    ''' </summary>
    Public Overridable Function CustomizePreviousBars(ByVal oGlass As WeltaRia.Glass, ByVal window As WeltaRia.AWindow, ByVal DefaultPrevGBs As WeltaRia.GrilleBarList, ByVal JoineryI As BasePatternLibrary.JoineryInfo) As WeltaRia.GrilleBarList
    End Function
End Class
