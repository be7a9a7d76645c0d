' Counts glass lites and prepares joinery and standard-pattern settings for a Renaissance grille,
' which is built from radius bars, spokes and a grid of rectangular lites, on triangle, arch and
' circle glass. CalcNumLites first adjusts the wide and high counts using the joinery info. It
' then applies a formula for the shape, corrected by the pattern configuration, and returns total,
' rectangle and radius counts through ByRef parameters. The joinery override clamps spoke angles
' and fills in defaults for coping offsets, bar thickness and border size. The standards overrides
' write a matching standard pattern into the glass questions, read standard values back from a
' subunit's questions, and replace zero spokes or radius bars with defaults.
Imports WeltaRia.IncludedMath
Imports WeltaRia.Interfaces
Imports WeltaRia.PriceMatrix
Imports WeltaRia.SharedObjects
Imports WeltaRia.BasePatternLibrary
Imports WeltaRia.GlassConstants

Partial Public MustInherit Class RenaissanceBasePattern
    Inherits PatternLibrary

#Region "RenaissanceBasePattern declarations and accessors"


#End Region

#Region "CalcNumLites"

    '-----------------------------------------------------------------
    'Name: CalcNumLites
    '
    'Modifications (Date, Reason)
    ' 04/21/06 Updated to include half round and circle pattern style
    '-----------------------------------------------------------------
    Private Overloads Sub CalcNumLites(ByVal oGlass As WeltaRia.Glass,
                    ByVal NumWide As Integer, ByVal NumHigh As Integer, ByVal NumRadius As Integer,
                    ByVal NumSpokes As Integer,
                    ByRef PatternConfiguration As PatternConfiguration, ByRef NumberOfLites As Integer,
                    ByRef NumberOfRectangleLites As Integer, ByRef NumberOfRadiusLites As Integer)

        ' The WideHighReference and HorizontalDivisionReference on this joinery info decide how
        ' NumWide and NumHigh are corrected before any formula runs.
        Dim JI As JoineryInfoRenaissance = GetJoineryTypeForPatternRenaissance(oGlass)
        JI = GetJoineryTypeForPatternRenaissance(oGlass)

        ' All three outputs start at zero, so a glass shape that is not triangle, arch or circle
        ' returns zero counts.
        NumberOfRectangleLites = 0
        NumberOfRadiusLites = 0
        Dim intTmpWideLoc As Integer = 0


        Try
            NumberOfLites = 0
            NumberOfRectangleLites = 0
            NumberOfRadiusLites = 0
        Catch
        End Try


        ' With WidthHeightOutside each count gains one, e.g. NumWide 3 and NumHigh 2 become 4 and
        ' 3. The parameters are ByVal, so the caller's values stay unchanged.
        If JI.WideHighReference = WideHighReference.WidthHeightOutside Then
            NumWide = NumWide + 1
            NumHigh = NumHigh + 1
        End If

        With oGlass
            ' Circles skip the horizontal-division correction, because their count is simply
            ' NumWide * NumHigh.
            If .GlassShape <> WindowTypes.wtCircle Then
                Select Case JI.HorizontalDivisionReference
                    ' Example: NumHigh 4 with NumRadius 1 becomes 3, since the horizontals at the
                    ' radius are not counted as rectangle rows.
                    Case HorizontalDivisionReference.NumberHigh_At_Center
                        ' the horizontals come down the
                        ' middle through the corners
                        NumHigh = NumHigh - NumRadius
                    Case HorizontalDivisionReference.NumberHigh_At_Side
                        'this number represents the
                        ' junction of the horizontal and
                        ' vertical in the corner
                        ' Don't decrement the number high counter...
                    Case HorizontalDivisionReference.NumberHighByRectangle
                        ' the number of horizontals per
                        ' is actually the number of rectangular
                        ' lites and so we increment
                        ' for the additional corner bar
                        NumHigh = NumHigh + 1
                End Select
            End If

            Select Case .GlassShape
                Case WindowTypes.wtTriangle
                    NumberOfLites = (NumWide * (NumHigh + 1)) - 2
                    ' Radius and spoke lites are only counted when there are more than two
                    ' columns. With two or fewer, every lite is rectangular (NumWide * NumHigh)
                    ' and the radius count stays zero.
                    If NumWide > 2 Then
                        Select Case PatternConfiguration
                            Case RenaissanceBasePattern.PatternConfiguration.Standard
                                ' No adjustment
                            Case RenaissanceBasePattern.PatternConfiguration.VerticalsEndAtHorizontal
                                NumberOfLites = NumberOfLites - ((NumWide - 2) - 1)
                            Case RenaissanceBasePattern.PatternConfiguration.Ladder, RenaissanceBasePattern.PatternConfiguration.Border, RenaissanceBasePattern.PatternConfiguration.Ladder_Prairie
                                NumberOfLites = NumberOfLites - (((NumWide - 2) * NumHigh) - 1)
                        End Select

                        ' Worked example used below: NumWide 5, NumHigh 3, NumSpokes 4, NumRadius
                        ' 1 gives 5 * 2 = 10 rectangle lites and (4 + 1) * 1 = 5 radius lites.
                        ' intTmpWideLoc is then 5 - 2 = 3, since the triangle loses a radius
                        ' column on each side.
                        NumberOfRectangleLites = NumWide * (NumHigh - 1)
                        NumberOfRadiusLites = ((NumSpokes + 1) * NumRadius)

                        ' Find the first available location for a
                        ' radius bar (where we will consider verticals
                        ' that end at the horizontal)...
                        intTmpWideLoc = NumWide - (NumRadius * 2)

                        ' Determine if the horizontals are allowed to be accounted for...
                        Select Case PatternConfiguration
                            Case RenaissanceBasePattern.PatternConfiguration.Standard
                                ' No changes
                            Case PatternConfiguration.Ladder, PatternConfiguration.Ladder_Prairie
                                ' Ladder removes the rectangle lites in the columns between the
                                ' radius bars, 10 - 3 * 2 = 4, and adds one radius lite, giving 6.
                                NumberOfRectangleLites = NumberOfRectangleLites - ((intTmpWideLoc) * (NumHigh - 1))
                                NumberOfRadiusLites = NumberOfRadiusLites + 1
                            Case RenaissanceBasePattern.PatternConfiguration.TopHorzLadder
                                ' TopHorzLadder removes only one row of those columns, 10 - 3 = 7,
                                ' and adds one radius lite, giving 6.
                                NumberOfRectangleLites = NumberOfRectangleLites - ((intTmpWideLoc) * 1)
                                NumberOfRadiusLites = NumberOfRadiusLites + 1
                            Case PatternConfiguration.Border
                                ' Border keeps all rectangle lites and only adds one radius lite.
                                NumberOfRadiusLites = NumberOfRadiusLites + 1
                        End Select

                        Select Case PatternConfiguration
                            Case RenaissanceBasePattern.PatternConfiguration.Standard
                                ' Standard adds the free columns to the radius count. In the
                                ' example 5 + 3 = 8, for a total of 10 + 8 = 18.
                                NumberOfRadiusLites = NumberOfRadiusLites + intTmpWideLoc
                            Case RenaissanceBasePattern.PatternConfiguration.Ladder, PatternConfiguration.Border, RenaissanceBasePattern.PatternConfiguration.Ladder_Prairie
                                ' Nothing changes
                            Case RenaissanceBasePattern.PatternConfiguration.VerticalsEndAtHorizontal
                                ' Balance for the verticals that end at the horizontal
                                NumberOfRadiusLites = NumberOfRadiusLites + 1
                            Case RenaissanceBasePattern.PatternConfiguration.ClosedHub, RenaissanceBasePattern.PatternConfiguration.SolidHub, RenaissanceBasePattern.PatternConfiguration.SplitHub
                                ' Nothing changes
                            Case RenaissanceBasePattern.PatternConfiguration.TopHorzLadder
                                ' Nothing changes
                        End Select

                    Else
                        ' We only have two wide...
                        NumberOfLites = NumWide * NumHigh
                        NumberOfRectangleLites = NumberOfLites
                    End If
                    ' The total is always the sum of the two partial counts, for both the wide and
                    ' the narrow case.
                    NumberOfLites = NumberOfRectangleLites + NumberOfRadiusLites

                    ' If the horizontals are modified by a bitmap then not all of the horizontals will actually generate
                    ' glass, so the price lites must be calculated rather than using a simple count
                    Select Case PatternConfiguration
                        ' Hub configurations discard the adjustments above and recount. Radius
                        ' lites become (NumSpokes + 1) * (NumRadius + 1) and rectangle lites
                        ' NumWide * (NumHigh - 1). In the example that gives 5 * 2 = 10 plus 10,
                        ' so 20. This runs even when NumWide is 2 or less.
                        Case PatternConfiguration.ClosedHub, RenaissanceBasePattern.PatternConfiguration.SolidHub, RenaissanceBasePattern.PatternConfiguration.SplitHub
                            Dim intVertLites As Single = (NumSpokes + 1) * NumRadius
                            Select Case PatternConfiguration
                                Case RenaissanceBasePattern.PatternConfiguration.ClosedHub, RenaissanceBasePattern.PatternConfiguration.SolidHub, RenaissanceBasePattern.PatternConfiguration.SplitHub
                                    intVertLites += (NumSpokes + 1)
                            End Select
                            Dim intHorzLites As Single = NumWide * (NumHigh - 1)

                            NumberOfLites = intVertLites + intHorzLites
                            NumberOfRadiusLites = intVertLites
                            NumberOfRectangleLites = intHorzLites
                    End Select
                ' Arch example: NumWide 4, NumHigh 3, NumSpokes 3, NumRadius 1 gives 8 rectangle
                ' lites and 4 radius lites. intTmpWideLoc is then 4 - 1 = 3, because an arch only
                ' has a radius on one side.
                Case WindowTypes.wtArch
                    NumberOfRectangleLites = NumWide * (NumHigh - 1)
                    NumberOfRadiusLites = NumSpokes + 1
                    NumberOfRadiusLites = NumberOfRadiusLites * NumRadius
                    ' Find the first available location for a
                    ' radius bar (where we will consider verticals
                    ' that end at the horizontal)...
                    intTmpWideLoc = NumWide - NumRadius

                    ' need to adjust for standard and transom
                    ' lites separately so that the transom does
                    ' not incorrectly affect the standard
                    Select Case PatternConfiguration
                        Case RenaissanceBasePattern.PatternConfiguration.Standard
                            ' no need to modify counts if the same
                        Case RenaissanceBasePattern.PatternConfiguration.Ladder, RenaissanceBasePattern.PatternConfiguration.Ladder_Prairie
                            ' Ladder on an arch replaces the rectangle count with only the radius
                            ' columns: 1 * 2 = 2. Adding one radius lite gives 5, for a total of 7
                            ' in the example.
                            NumberOfRectangleLites = NumRadius * (NumHigh - 1)
                            NumberOfRadiusLites = NumberOfRadiusLites + 1
                        Case RenaissanceBasePattern.PatternConfiguration.TopHorzLadder
                            ' TopHorzLadder removes one row of free columns, 8 - 3 = 5, and with
                            ' one extra radius lite the total is 10.
                            NumberOfRectangleLites = NumberOfRectangleLites - ((intTmpWideLoc) * 1)
                            NumberOfRadiusLites = NumberOfRadiusLites + 1
                    End Select

                    Select Case PatternConfiguration
                        Case RenaissanceBasePattern.PatternConfiguration.Ladder, RenaissanceBasePattern.PatternConfiguration.Ladder_Prairie
                            ' Nothing changes
                        Case RenaissanceBasePattern.PatternConfiguration.Standard
                            ' Standard adds the free columns to the radius count, 4 + 3 = 7, for a
                            ' total of 15.
                            NumberOfRadiusLites = NumberOfRadiusLites + intTmpWideLoc
                        ' VerticalsEndAtHorizontal adds one radius lite, 5, for a total of 13.
                        ' Border and the hub configurations get no change in this block.
                        Case RenaissanceBasePattern.PatternConfiguration.VerticalsEndAtHorizontal
                            ' Balance for the verticals that end at the horizontal
                            NumberOfRadiusLites = NumberOfRadiusLites + 1

                    End Select
                    NumberOfLites = NumberOfRectangleLites + NumberOfRadiusLites

                    ' If the horizontals are modified by a bitmap then not all of the horizontals will actually generate
                    ' glass, so the price lites must be calculated rather than using a simple count
                    Select Case PatternConfiguration
                        ' As for the triangle, the radius count is rebuilt as (NumSpokes + 1) *
                        ' (NumRadius + 1), e.g. 4 * 2 = 8. Unlike the triangle branch, the
                        ' rectangle count computed above is kept, so the example total is 16.
                        Case PatternConfiguration.ClosedHub, RenaissanceBasePattern.PatternConfiguration.SolidHub, RenaissanceBasePattern.PatternConfiguration.SplitHub
                            Dim intVertLites As Single = (NumSpokes + 1) * NumRadius
                            Select Case PatternConfiguration
                                Case RenaissanceBasePattern.PatternConfiguration.ClosedHub, RenaissanceBasePattern.PatternConfiguration.SolidHub, RenaissanceBasePattern.PatternConfiguration.SplitHub
                                    intVertLites += (NumSpokes + 1)
                            End Select

                            NumberOfLites = intVertLites + NumberOfRectangleLites
                            NumberOfRadiusLites = intVertLites
                    End Select

                Case WindowTypes.wtCircle
                    ' Circle lites are all rectangular. Only the WidthHeightOutside increment can
                    ' change NumWide and NumHigh here.
                    NumberOfLites = NumWide * NumHigh
                    NumberOfRectangleLites = NumberOfLites
            End Select

            'Added Else condition 'None'	3/27/2008
            Dim objGrilleDivisionTypeQ As WeltaRia.Question
            ' A "None" answer to Grille Division Type overrides every shape result with zero. If
            ' the question is missing or unanswered, the computed counts are kept.
            objGrilleDivisionTypeQ = oGlass.Questions("Grille Division Type")
            If Not objGrilleDivisionTypeQ Is Nothing Then
                If Not objGrilleDivisionTypeQ.CurrentAnswer Is Nothing Then
                    If objGrilleDivisionTypeQ.CurrentAnswer.BackendName = "None" Then
                        NumberOfLites = 0
                        NumberOfRadiusLites = 0
                        NumberOfRectangleLites = 0
                    End If
                End If
            End If

        End With
    End Sub

#End Region


#Region "Joinery Type Methods  : Get/Before/AfterSetJoineryType"

    '-----------------------------------------------------------------
    'Name: GetJoineryTypeClassForPattern
    '-----------------------------------------------------------------
    ''' <summary>
    ''' 	Returns the pattern's joinery information (properties) class.
    ''' </summary>
    ''' <returns>	A pattern-specific object of type BasePatternLibrary.JoineryInfo. </returns>
    ''' <remarks></remarks>
    ''' <vsversion>8.0, 9.0</vsversion>
    Public Overrides Function GetJoineryTypeClassForPattern() As BasePatternLibrary.JoineryInfo
        ' The returned object is tagged bptRenaissance as its pattern joinery type.
        Dim JI As JoineryInfoRenaissance = New JoineryInfoRenaissance

        JI.PatternJoineryType = BasePatternTypes.bptRenaissance
        Return JI

    End Function


    '-----------------------------------------------------------------
    'Name: AfterSetJoineryTypeForPattern
    '-----------------------------------------------------------------
    ''' <summary>
    ''' 	Sets joinery type for pattern, Sets Default or Min or max or On_Car when exit from JI
    ''' </summary>
    ''' <param name="SourceWindow"></param>
    ''' <param name="SourceGlass"></param>
    ''' <param name="JoineryI"></param>
    ''' <remarks></remarks>
    ''' <vsversion>8.0, 9.0</vsversion>
    Public Overrides Sub AfterSetJoineryTypeForPattern(ByVal SourceWindow As WeltaRia.AWindow, ByVal SourceGlass As WeltaRia.Glass, ByRef JoineryI As BasePatternLibrary.JoineryInfo)
        ' The base class adjustments run first. The Renaissance rules below then refine the same
        ' object. JoineryI must be a JoineryInfoRenaissance, because TryCast yields Nothing
        ' otherwise and the member access below depends on it.
        MyBase.AfterSetJoineryTypeForPattern(SourceWindow, SourceGlass, JoineryI)
        Dim JoineryRenaissance As JoineryInfoRenaissance = TryCast(JoineryI, JoineryInfoRenaissance)
        Dim Multispoke As Boolean = False
        Dim Spoke As Boolean = False
        Dim FlankSpokeAngle As Single = 0.0F

        ' The branch follows the window type rather than the glass shape, so every glass in a
        ' triangle or arch window gets the spoke-angle limits.
        Select Case [window].WindowType
            Case WindowTypes.wtTriangle, WindowTypes.wtArch
                ' A negative minimum is reset to 0 in this pass and is not raised to
                ' MinimumSpokeAngle. A non-negative value below MinimumSpokeAngle is raised to it,
                ' e.g. 5 becomes 15 when the minimum is 15.
                If JoineryRenaissance.SpecifyMinSpokeAngle < 0 Then
                    JoineryRenaissance.SpecifyMinSpokeAngle = 0
                ElseIf JoineryRenaissance.SpecifyMinSpokeAngle < JoineryRenaissance.MinimumSpokeAngle Then
                    JoineryRenaissance.SpecifyMinSpokeAngle = JoineryRenaissance.MinimumSpokeAngle
                End If
                ' The maximum must lie in (0, 90]. Values such as 0 or 120 become 90.
                If JoineryRenaissance.SpecifyMaxSpokeAngle <= 0 Or JoineryRenaissance.SpecifyMaxSpokeAngle > 90 Then
                    JoineryRenaissance.SpecifyMaxSpokeAngle = 90
                End If

                ' This should be based upon a question...
                If Not IsNothing(SourceGlass.Questions("Flanker Spoke Angle")) Then
                    ' Only a positive flanker angle is clamped into the min and max range and
                    ' written back as a default answer. For example, 10 with a minimum of 20
                    ' becomes 20. A zero or negative answer is left as it is.
                    FlankSpokeAngle = SourceGlass.Questions("Flanker Spoke Angle").CurrentFloatValue

                    ' PD-808
                    If FlankSpokeAngle > 0 Then
                        If FlankSpokeAngle < JoineryRenaissance.SpecifyMinSpokeAngle Then
                            FlankSpokeAngle = JoineryRenaissance.SpecifyMinSpokeAngle
                        ElseIf FlankSpokeAngle > JoineryRenaissance.SpecifyMaxSpokeAngle Then
                            FlankSpokeAngle = JoineryRenaissance.SpecifyMaxSpokeAngle
                        End If

                        'PD-962
                        SourceGlass.Questions("Flanker Spoke Angle").SetCurrentFloatValueAndAnsweredBy(FlankSpokeAngle, AnsweredBy.Default)
                    End If
                End If
            Case Else
                ' Hides the spoke angle on all non-multispoke units...
                JoineryRenaissance.SpecifySpokeAngle = False

        End Select

        If JoineryRenaissance.SpecifySpokeAngleBelowCorner Then
            ' Leave as it is
        Else
            JoineryRenaissance.SpecifySpokeAngleBelowCorner = False
        End If

        ' Added option to use the spoke angle percentage (PD-668)
        If JoineryRenaissance.SpokeAngleType = SpokeAngleType.ProportionedAngles Then
            ' Proportioned spoke angles are switched to equal arch lengths for the hub
            ' configurations, matched by the question's answer text.
            Select Case SourceGlass.Questions("Pattern Configuration").CurrentStringValue
                Case "Closed Hub", "Solid Hub", "Split Hub"
                    JoineryRenaissance.SpokeAngleType = SpokeAngleType.EqualArchLengths
            End Select

            ' PD-889
            If [window].WindowType = WindowTypes.wtTriangle Then
                ' A triangle window made of exactly two arch-shaped glass pieces also gets equal
                ' arch lengths.
                If [window].glass.Count = 2 Then
                    If [window].glass.Item(0).GlassShape = WindowTypes.wtArch And [window].glass.Item(1).GlassShape = WindowTypes.wtArch Then
                        JoineryRenaissance.SpokeAngleType = SpokeAngleType.EqualArchLengths
                    End If
                End If
            End If
        End If

        ' Mitered head and side corners with the spoke lapped to the head force the spoke to meet
        ' above the corner.
        Select Case JoineryRenaissance.TriCornerType
            Case TriCornerConstruction.HeadSideMitered_SpokeLappedToHead
                JoineryRenaissance.CornerSpokeIntersection = CornerSpokeIntersectionType.AboveCorner
        End Select

        ' The general coping offset is copied only when all three specific offsets are zero. If
        ' any one of them is set, none is overwritten.
        If JoineryRenaissance.InteriorGrilles.CopingOffset <> 0 And JoineryRenaissance.InteriorGrilles.CopingOffsetHead = 0 And _
            JoineryRenaissance.InteriorGrilles.CopingOffsetSill = 0 And JoineryRenaissance.InteriorGrilles.CopingOffsetSide = 0 Then
            'Makes sure to copy the values of copingoffset for head, sill and side if empty
            JoineryRenaissance.InteriorGrilles.CopingOffsetHead = JoineryRenaissance.InteriorGrilles.CopingOffset
            JoineryRenaissance.InteriorGrilles.CopingOffsetSill = JoineryRenaissance.InteriorGrilles.CopingOffset
            JoineryRenaissance.InteriorGrilles.CopingOffsetSide = JoineryRenaissance.InteriorGrilles.CopingOffset
        End If

        ' Since the property was moved up to work with the standard sizing...
        JoineryRenaissance.InteriorGrilles.BarThickness = Grilleapp.BarThickness

        ' Set these to default values
        If JoineryRenaissance.MinimumFlankerVertical_fromHorizontalNotch = 0 Then
            ' Zero means unset, so the application minimum distance is used instead.
            JoineryRenaissance.MinimumFlankerVertical_fromHorizontalNotch = Grilleapp.MinDistance
        End If

        ' PD-770
        If JoineryRenaissance.DefaultBorderSize <= 0 And JoineryRenaissance.BorderSize > 0 Then JoineryRenaissance.DefaultBorderSize = 4

        ' Set 'Grille Bar Spacing' answer in glass if it has no value
        ' This is to avoid possible inconsistency in answer value between question and standard pattern properties
        If SourceGlass.Questions.Item("Grille Bar Spacing").CurrentFloatValue <= 0 Then
            ' This runs after the default border size was set to 4 for bordered patterns with no
            ' default. An unanswered spacing question therefore gets the same value that
            ' BorderSize takes below when it is unset.
            SourceGlass.Questions.Item("Grille Bar Spacing").SetCurrentFloatValueAndAnsweredBy(JoineryRenaissance.DefaultBorderSize, AnsweredBy.Default)
        End If

        ' Set the border size if it doesn't have a value
        If JoineryRenaissance.BorderSize <= 0 Then JoineryRenaissance.BorderSize = JoineryRenaissance.DefaultBorderSize

    End Sub

#End Region

#Region "Standards Properties Methods : Get/SetPatternStandards"

    '-----------------------------------------------------------------
    'Name: GetStandardsPropertiesClassForPattern
    '-----------------------------------------------------------------
    ''' <summary>
    ''' 	Returns the pattern's standard pattern properties class.
    ''' </summary>
    ''' <param name="SourceGlass">	The Glass for which the standard pattern properties are needed. </param>
    ''' <returns>	A pattern-specific object of type BasePatternLibrary.StandardsProperties. </returns>
    ''' <remarks></remarks>
    ''' <vsversion>8.0, 9.0</vsversion>
    Public Overrides Function GetStandardsPropertiesClassForPattern(ByVal SourceGlass As WeltaRia.Glass) As BasePatternLibrary.StandardsProperties

        ' The properties object is built for the given glass.
        Return New StandardsPropertiesRenaissance(SourceGlass)

    End Function

    '-----------------------------------------------------------------
    'Name: SetPatternStandards
    '-----------------------------------------------------------------
    ''' <summary>
    ''' 	Sets pattern standards.
    ''' </summary>
    ''' <param name="oGlass">	The Glass to be acted upon. </param>
    ''' <remarks> </remarks>
    ''' <vsversion>8.0, 9.0</vsversion>
    Public Overrides Sub SetPatternStandards(ByVal oGlass As WeltaRia.Glass)
        ' NOTE: Populating the standard pattern properties from
        ' the QandA module logic had to be done in an override
        ' of this method due to the nature of the init logic
        ' in the Grille add-on that overrides the QandA rules.
        ' As a result, the latter are not run before the former
        ' and thus 'Is Current Answer Typical' is never applied.
        Dim JoineryRenaissance As JoineryInfoRenaissance = GetJoineryTypeForPatternRenaissance(oGlass)
        ' The standard pattern is written into the glass questions here, not through the question
        ' rules, as the note above explains.
        Dim StandardPatternPropsRnsnc As StandardsPropertiesRenaissance
        Dim intWindowShapeType As WindowTypes
        ' Glass with an undefined shape falls back to the window type for the checks below.
        If oGlass.GlassShape = WindowTypes.wtUndefined Then
            intWindowShapeType = [window].WindowType
        Else
            intWindowShapeType = oGlass.GlassShape
        End If
        Dim DoubleHorzSplit As Boolean = False
        Dim Horizontal As Boolean = False
        Dim dblWindowWidth As Single = [window].Width
        Dim dblWindowHeight As Single = [window].Height

        'PD-980
        StandardPatternPropsRnsnc = Nothing
        ' When no standard pattern properties are found, the questions are left untouched.
        StandardPatternPropsRnsnc = GetStandardPatternPropertiesRenaissance(oGlass)

        If Not StandardPatternPropsRnsnc Is Nothing Then


            ' Answers are only pushed when the current answer is typical, meaning a standard
            ' exists for this size.
            If StandardPatternPropsRnsnc.IsCurrentAnswerTypical = True Then
                ' found a standard for this size, so
                ' set the actual pattern config
                If StandardPatternPropsRnsnc.NumberWide > 0 Then
                    ' Answers are looked up by the number's text, e.g. NumberWide 3 selects the
                    ' answer keyed "3", so that answer must exist in the question.
                    oGlass.Questions.Item("Number Wide").SetCurrentAnswerAndAnsweredBy(oGlass.Questions.Item("Number Wide").Answers.Item(CStr(StandardPatternPropsRnsnc.NumberWide)), AnsweredBy.Default)
                End If
                ' A NumberHigh of 0 is accepted only with NumberHighByRectangle, where zero still
                ' means one rectangle row. Other references need at least 1. In both cases
                ' UnlockLowerPattern keeps the user's Number High.
                If StandardPatternPropsRnsnc.NumberHigh >= 0 Then
                    If JoineryRenaissance.HorizontalDivisionReference = HorizontalDivisionReference.NumberHighByRectangle Then
                        If Not JoineryRenaissance.UnlockLowerPattern Then
                            oGlass.Questions.Item("Number High").SetCurrentAnswerAndAnsweredBy(oGlass.Questions.Item("Number High").Answers.Item(CStr(StandardPatternPropsRnsnc.NumberHigh)), AnsweredBy.Default)
                        End If
                    ElseIf StandardPatternPropsRnsnc.NumberHigh > 0 Then
                        If Not JoineryRenaissance.UnlockLowerPattern Then
                            oGlass.Questions.Item("Number High").SetCurrentAnswerAndAnsweredBy(oGlass.Questions.Item("Number High").Answers.Item(CStr(StandardPatternPropsRnsnc.NumberHigh)), AnsweredBy.Default)
                        End If
                    End If
                End If
                ' Zero radius bars is a valid standard, but spokes must be positive to be applied.
                If StandardPatternPropsRnsnc.NumRadius >= 0 Then
                    oGlass.Questions.Item("Number Of Radius Bars").SetCurrentAnswerAndAnsweredBy(oGlass.Questions.Item("Number Of Radius Bars").Answers.Item(CStr(StandardPatternPropsRnsnc.NumRadius)), AnsweredBy.Default)
                End If
                If StandardPatternPropsRnsnc.NumSpokes > 0 Then
                    oGlass.Questions.Item("Number of Spokes").SetCurrentAnswerAndAnsweredBy(oGlass.Questions.Item("Number of Spokes").Answers.Item(CStr(StandardPatternPropsRnsnc.NumSpokes)), AnsweredBy.Default)
                End If
                ' Each configuration maps to its answer text. Border has no case here, so the
                ' Pattern Configuration answer is left as it was.
                Select Case StandardPatternPropsRnsnc.PatternConfig
                    Case PatternConfiguration.Standard
                        oGlass.Questions.Item("Pattern Configuration").SetCurrentAnswerAndAnsweredBy(oGlass.Questions.Item("Pattern Configuration").Answers.Item("Standard"), AnsweredBy.Default)
                    Case PatternConfiguration.Ladder
                        oGlass.Questions.Item("Pattern Configuration").SetCurrentAnswerAndAnsweredBy(oGlass.Questions.Item("Pattern Configuration").Answers.Item("Ladder"), AnsweredBy.Default)
                    Case PatternConfiguration.VerticalsEndAtHorizontal
                        oGlass.Questions.Item("Pattern Configuration").SetCurrentAnswerAndAnsweredBy(oGlass.Questions.Item("Pattern Configuration").Answers.Item("Verticals End at Horizontal"), AnsweredBy.Default)
                    Case PatternConfiguration.ClosedHub
                        oGlass.Questions.Item("Pattern Configuration").SetCurrentAnswerAndAnsweredBy(oGlass.Questions.Item("Pattern Configuration").Answers.Item("Closed Hub"), AnsweredBy.Default)
                    Case PatternConfiguration.SolidHub
                        oGlass.Questions.Item("Pattern Configuration").SetCurrentAnswerAndAnsweredBy(oGlass.Questions.Item("Pattern Configuration").Answers.Item("Solid Hub"), AnsweredBy.Default)
                    Case PatternConfiguration.SplitHub
                        oGlass.Questions.Item("Pattern Configuration").SetCurrentAnswerAndAnsweredBy(oGlass.Questions.Item("Pattern Configuration").Answers.Item("Split Hub"), AnsweredBy.Default)
                    Case PatternConfiguration.Ladder_Prairie
                        oGlass.Questions.Item("Pattern Configuration").SetCurrentAnswerAndAnsweredBy(oGlass.Questions.Item("Pattern Configuration").Answers.Item("Ladder Prairie"), AnsweredBy.Default)
                    Case PatternConfiguration.TopHorzLadder
                        oGlass.Questions.Item("Pattern Configuration").SetCurrentAnswerAndAnsweredBy(oGlass.Questions.Item("Pattern Configuration").Answers.Item("Top Horizontal Ladder"), AnsweredBy.Default)
                End Select

                ' Only VerticalsEndAtHorizontal is checked against the answers that were just set.
                ' Ladder, Ladder Prairie and Standard pass through unchanged.
                Select Case (StandardPatternPropsRnsnc.PatternConfig)
                    Case PatternConfiguration.Ladder, PatternConfiguration.Ladder_Prairie
                    Case PatternConfiguration.Standard
                    Case PatternConfiguration.VerticalsEndAtHorizontal
                        ' The effective column count adds one for WidthHeightOutside, mirroring
                        ' CalcNumLites.
                        Dim wide As Single = oGlass.Questions("Number Wide").CurrentFloatValue
                        If JoineryRenaissance.WideHighReference = WideHighReference.WidthHeightOutside Then
                            wide = wide + 1
                        End If
                        Dim high As Single = oGlass.Questions("Number High").CurrentFloatValue
                        ' The effective row count adds 0 at center, 1 at side and 2 by rectangle.
                        ' WidthHeightOutside adds one more, except with NumberHighByRectangle.
                        ' Example: Number High 1, at side, outside reference gives 1 + 1 + 1 = 3.
                        Select Case JoineryRenaissance.HorizontalDivisionReference
                            Case HorizontalDivisionReference.NumberHigh_At_Center
                            Case HorizontalDivisionReference.NumberHigh_At_Side
                                high = high + 1
                            Case HorizontalDivisionReference.NumberHighByRectangle
                                high = high + 2
                        End Select
                        If JoineryRenaissance.WideHighReference = WideHighReference.WidthHeightOutside And JoineryRenaissance.HorizontalDivisionReference <> HorizontalDivisionReference.NumberHighByRectangle Then
                            high = high + 1
                        End If

                        Select Case intWindowShapeType
                            Case WindowTypes.wtArch

                                ' An arch needs at least 3 columns and 3 rows for verticals to end
                                ' at a horizontal. Otherwise the configuration falls back to
                                ' Standard.
                                If wide < 3 Or high < 3 Then
                                    oGlass.Questions.Item("Pattern Configuration").SetCurrentAnswerAndAnsweredBy(oGlass.Questions.Item("Pattern Configuration").Answers.Item("Standard"), AnsweredBy.Default)
                                End If

                            Case WindowTypes.wtTriangle

                                ' A triangle needs at least 4 columns. For example, wide 3 with
                                ' high 5 still falls back to Standard.
                                If wide < 4 Or high < 3 Then
                                    oGlass.Questions.Item("Pattern Configuration").SetCurrentAnswerAndAnsweredBy(oGlass.Questions.Item("Pattern Configuration").Answers.Item("Standard"), AnsweredBy.Default)
                                End If

                        End Select
                End Select

            End If

        End If

    End Sub

#End Region

#Region "AfterGetStandardPatternProperties"

    Public Overrides Sub AfterGetStandardPatternProperties(ByVal SourceGlass As WeltaRia.Glass, ByRef oStandardProperties As BasePatternLibrary.StandardsProperties)
        ' The base class fills the common properties first. The CType requires a
        ' StandardsPropertiesRenaissance.
        MyBase.AfterGetStandardPatternProperties(SourceGlass, oStandardProperties)

        Dim RnsncProperties As StandardsPropertiesRenaissance = CType(oStandardProperties, StandardsPropertiesRenaissance)

        ' Zero spokes defaults to one less than the column count, e.g. NumberWide 4 gives 3
        ' spokes.
        If RnsncProperties.NumSpokes = 0 Then
            RnsncProperties.NumSpokes = RnsncProperties.NumberWide - 1
        End If

        ' Zero radius bars defaults to 1, so a zero radius never leaves this method.
        If RnsncProperties.NumRadius = 0 Then
            RnsncProperties.NumRadius = 1
        End If

    End Sub

#End Region

#Region "Populate Standard Properties From Glass Questions"

    ''' <summary>
    ''' 	Populates a Renaissance-specific standard pattern properties object
    ''' 	from the question set.
    ''' </summary>
    ''' <param name="SourceGlass"></param>
    ''' <param name="oGlassSubunit">	The subunit whose questions are read. </param>
    ''' <param name="oStandardProperties">	The object to populate. </param>
    ''' <returns>	A boolean value indicating success or failure. </returns>
    ''' <remarks></remarks>
    Public Overrides Function PopulateStandardPropertiesFromQA(ByVal SourceGlass As WeltaRia.Glass, ByVal oGlassSubunit As WeltaRia.AWindow, ByVal oStandardProperties As BasePatternLibrary.StandardsProperties) As Boolean
        ' Success starts from the base result, and each later step runs only while success is
        ' still true.
        Dim blnTempSuccess As Boolean = False
        Dim objTempQ As WeltaRia.Question = Nothing
        Dim StdPropRnsnc As StandardsPropertiesRenaissance = TryCast(oStandardProperties, StandardsPropertiesRenaissance)
        ' The base class fills the common properties from the same subunit before the Renaissance
        ' values are read.
        blnTempSuccess = MyBase.PopulateStandardPropertiesFromQA(SourceGlass, oGlassSubunit, oStandardProperties)

        ' Without a subunit, the base result is returned unchanged.
        If Not oGlassSubunit Is Nothing Then

            objTempQ = oGlassSubunit.QuestionGroups.FindQuestion("Standard Grille Number of Radius Bars")
            If Not objTempQ Is Nothing Then
                ' The numeric value is parsed from its text, so a fractional value such as 1.5
                ' fails. On failure Integer.TryParse writes 0 into NumRadius.
                blnTempSuccess = Integer.TryParse(GrillePatternHelperFunctions.GetQuestionNumericValue(objTempQ).ToString, StdPropRnsnc.NumRadius)
            End If

            If blnTempSuccess Then
                objTempQ = oGlassSubunit.QuestionGroups.FindQuestion("Standard Grille Number of Spokes")
                If Not objTempQ Is Nothing Then
                    ' The spokes parse result is combined with the earlier success. A failed parse
                    ' also leaves NumSpokes at 0.
                    blnTempSuccess = Integer.TryParse(GrillePatternHelperFunctions.GetQuestionNumericValue(objTempQ).ToString, StdPropRnsnc.NumSpokes) And blnTempSuccess
                End If
            End If

            If blnTempSuccess Then
                objTempQ = oGlassSubunit.QuestionGroups.FindQuestion("Standard Grille Pattern Config")
                ' A missing question or an empty backend name leaves PatternConfig as it was and
                ' keeps the current success.
                If Not objTempQ Is Nothing AndAlso Len(objTempQ.CurrentAnswerBackendName) > 0 Then

                    StdPropRnsnc.PatternConfig = PatternConfiguration.Standard
                    ' The backend name must match an enum member name exactly, e.g.
                    ' "Ladder_Prairie". An unknown name leaves PatternConfig at Standard and
                    ' reports failure.
                    If [Enum].IsDefined(GetType(PatternConfiguration), objTempQ.CurrentAnswerBackendName) Then
                        StdPropRnsnc.PatternConfig = [Enum].Parse(GetType(PatternConfiguration), objTempQ.CurrentAnswerBackendName)
                        blnTempSuccess = True And blnTempSuccess
                    Else
                        blnTempSuccess = False
                    End If
                End If
            End If

            If blnTempSuccess Then
                ' The final check requires at least one spoke and a non-negative radius count. For
                ' example, spokes 0 with radius 1 returns False.
                blnTempSuccess = (StdPropRnsnc.NumSpokes > 0 And StdPropRnsnc.NumRadius >= 0)
            End If
        End If

        Return blnTempSuccess
    End Function
#End Region

#Region "Flanker Overwrite Methods/Get"

    Private Function FlankerPAOverwritten() As Boolean
        ' Returns the current state of blnFlankerPAOverwritten without changing it.
        Return blnFlankerPAOverwritten
    End Function

#End Region

End Class
