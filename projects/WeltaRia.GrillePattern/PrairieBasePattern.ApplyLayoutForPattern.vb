' Decides, for prairie-based grille patterns, when a grille pattern is applied to glass, how the
' shared joinery settings are prepared and normalized, and whether a glass's current answers match
' its standard pattern. GetJoineryTypeClassForPattern creates the JoineryInfoPrairie object. The
' Before and After joinery hooks receive that object ByRef, cast it back to JoineryInfoPrairie and
' adjust its fields in place. ValidateConfigurationIsStandard reads the joinery and standard
' properties for the glass, compares them with the glass's question answers and records the
' verdict in the "Standard" question. Both the joinery hooks and the validation call their base
' implementation first.
Option Explicit On
Option Strict On

Partial Public MustInherit Class PrairieBasePattern
    Inherits PatternLibrary

#Region "GrillePattern Overrides"
    ''' <summary>
    ''' Adds nothing to the base layout step; it only forwards the call.
    ''' </summary>
    Public Overrides Sub ApplyLayoutForPattern()
        MyBase.ApplyLayoutForPattern()
    End Sub
    ''' <summary>
    ''' The pattern is applied only when a grille application is set, this object's own glass
    ''' collection is not empty, and the grille application's display name is not "None".
    ''' SourceGlass itself is not part of the test and is only passed on to ApplyPrairiePattern.
    ''' </summary>
    Public Overrides Sub ApplyGrillePattern(ByVal SourceGlass As Glass)
        Dim returnBool As Boolean = False
        If Me.Grilleapp Is Nothing = False And Me.glass.Count > 0 Then
            If Me.Grilleapp.DisplayName <> "None" Then
                returnBool = True
            End If
        End If

        If True = returnBool Then
            ApplyPrairiePattern(SourceGlass)
        End If
    End Sub
    ''' <summary>
    ''' Runs after the base hook, so the negative bar thickness placed on InternalGrilles replaces
    ''' whatever the base assigned. The CType cast throws unless JoineryI really is a
    ''' JoineryInfoPrairie, such as the one built by GetJoineryTypeClassForPattern.
    ''' </summary>
    Public Overrides Sub BeforeSetJoineryTypeForPattern(ByVal SourceWindow As AWindow, ByVal SourceGlass As Glass, ByRef JoineryI As BasePatternLibrary.JoineryInfo)
        MyBase.BeforeSetJoineryTypeForPattern(SourceWindow, SourceGlass, JoineryI)
        Dim JoinInfoPrairie As PrairieBasePattern.JoineryInfoPrairie
        JoinInfoPrairie = CType(JoineryI, PrairieBasePattern.JoineryInfoPrairie)
        With JoinInfoPrairie
            .InternalGrilles.BarThickness = -99.0F
        End With
    End Sub
    ''' <summary>
    ''' Normalizes the prairie joinery settings in a fixed order. The Frank branch further down
    ''' deliberately comes after the support-bar defaults, so it overrides any purpose chosen there.
    ''' </summary>
    Public Overrides Sub AfterSetJoineryTypeForPattern(ByVal SourceWindow As AWindow, ByVal SourceGlass As Glass, ByRef JoineryI As BasePatternLibrary.JoineryInfo)
        MyBase.AfterSetJoineryTypeForPattern(SourceWindow, SourceGlass, JoineryI)

        Dim JoinInfoPrairie As PrairieBasePattern.JoineryInfoPrairie
        JoinInfoPrairie = CType(JoineryI, PrairieBasePattern.JoineryInfoPrairie)
        Select Case SourceGlass.GlassShape
            Case WindowTypes.ArchedHead
            Case WindowTypes.FixedArc, WindowTypes.EyeBrow, WindowTypes.RadiusDOME, WindowTypes.GOTHICDOME
            Case WindowTypes.Octagon
            Case WindowTypes.Pentagon
                'Pentagon is vertical only, so the 
                'internal and perimeter grilles are the same perim grilles.
            Case WindowTypes.HexA
                'HexA (Point Top 'sort of like a pentagon, so the Internal
                'and Perimeter grilles are straight from the grilleapp.
            Case WindowTypes.Paneled
        End Select

        ' Stub supports with no stated purpose default to sill-only supports. Any purpose that is
        ' already set is kept.
        If JoinInfoPrairie.SupportBarsValid = PrairieBasePattern.SupportBarsValid.StubSupports Then
            Select Case JoinInfoPrairie.SupportBarPurpose
                Case PrairieBasePattern.SupportBarOrientations.None
                    JoinInfoPrairie.SupportBarPurpose = PrairieBasePattern.SupportBarOrientations.SillOnly
            End Select
        End If

        ' Optional supports become full supports only when the "Support Bars" question exists, has
        ' an answer, and that answer's backend name is "Full Supports". In every other case the
        ' existing purpose stays.
        If JoinInfoPrairie.SupportBarsValid = PrairieBasePattern.SupportBarsValid.OptionalSupports Then
            Dim supportBarQuestion As Question = SourceGlass.Questions("Support Bars")
            Dim varSupportBarAnswer As String
            If IsNothing(supportBarQuestion) = False AndAlso IsNothing(supportBarQuestion.CurrentAnswer) = False Then
                varSupportBarAnswer = supportBarQuestion.CurrentAnswer.BackendName
                Select Case varSupportBarAnswer
                    Case "Full Supports"
                        JoinInfoPrairie.SupportBarPurpose = PrairieBasePattern.SupportBarOrientations.AllComponents
                End Select
            End If
        End If

        ' A single CopingOffset is copied to head, sill and side only when all three are still
        ' zero. Example: CopingOffset 0.5 with all three at 0 gives 0.5 for each. If Head is
        ' already 0.25, nothing is copied, and Sill and Side stay 0.
        If JoinInfoPrairie.InteriorGrilles.CopingOffset <> 0 And JoinInfoPrairie.InteriorGrilles.CopingOffsetHead = 0 And JoinInfoPrairie.InteriorGrilles.CopingOffsetSill = 0 And JoinInfoPrairie.InteriorGrilles.CopingOffsetSide = 0 Then
            JoinInfoPrairie.InteriorGrilles.CopingOffsetHead = JoinInfoPrairie.InteriorGrilles.CopingOffset
            JoinInfoPrairie.InteriorGrilles.CopingOffsetSill = JoinInfoPrairie.InteriorGrilles.CopingOffset
            JoinInfoPrairie.InteriorGrilles.CopingOffsetSide = JoinInfoPrairie.InteriorGrilles.CopingOffset
        End If

        ' The interior bar thickness always comes from the current grille application, whatever
        ' was set before.
        JoinInfoPrairie.InteriorGrilles.BarThickness = Me.Grilleapp.BarThickness

        ' Frank patterns carry no support bars, spokes or sill support. This clears anything the
        ' support-bar steps above just set.
        Select Case JoinInfoPrairie.PatternType
            Case PrairieBasePattern.PatternTypes.Frank
                JoinInfoPrairie.SupportBarPurpose = PrairieBasePattern.SupportBarOrientations.None
                JoinInfoPrairie.SupportBarsValid = PrairieBasePattern.SupportBarsValid.None
                JoinInfoPrairie.SpokeOptions = PrairieBasePattern.SpokeOptionsEnum.NA
                JoinInfoPrairie.SillSupport = False
        End Select

        ' Applies the same fan-out rule as the coping offsets. A nonzero LightSpeedHeightOffset
        ' fills head and sill only while both are still zero.
        If JoinInfoPrairie.LightSpeedHeightOffset <> 0 And JoinInfoPrairie.LightSpeed_HeadOffset = 0 And JoinInfoPrairie.LightSpeed_SillOffset = 0 Then
            JoinInfoPrairie.LightSpeed_HeadOffset = JoinInfoPrairie.LightSpeedHeightOffset
            JoinInfoPrairie.LightSpeed_SillOffset = JoinInfoPrairie.LightSpeedHeightOffset
        End If

        Select Case SourceGlass.GlassShape
            Case WindowTypes.HalfRound, WindowTypes.GOTHICTOP, WindowTypes.TRAPEZOID
                'For these shapes with mid bar supports,
                'there's only one vertical and one hori bar.
                'Do Hori bars instead of suppport bars (round top half grillework)
                Select Case JoinInfoPrairie.SupportBarsValid
                    Case PrairieBasePattern.SupportBarsValid.MidBarSupport
                        ' For these shapes with mid-bar support, the "Number Wide" and "Number
                        ' High" questions are forced to answer "0" and hidden. The answers are
                        ' recorded as previous CAD values, so the user cannot add grid bars
                        ' alongside the single horizontal and vertical bar.
                        SourceGlass.Questions("Number Wide").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Number Wide").Answers("0"), AnsweredBy.PreviousCADValue)
                        SourceGlass.Questions("Number Wide").Visible = False
                        SourceGlass.Questions("Number High").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Number High").Answers("0"), AnsweredBy.PreviousCADValue)
                        SourceGlass.Questions("Number High").Visible = False
                End Select

        End Select
        ' AllDOsSame is turned off only when the window has at most one glass. With more glass it
        ' keeps whatever value it already had.
        If SourceWindow.glass.Count > 1 Then
        Else        'only do it for one window
            JoinInfoPrairie.AllDOsSame = False
        End If
    End Sub

    ''' <summary>
    ''' Builds the joinery object that the Before and After hooks cast back to JoineryInfoPrairie,
    ''' tagged as prairie-based.
    ''' </summary>
    Public Overrides Function GetJoineryTypeClassForPattern() As BasePatternLibrary.JoineryInfo
        Dim JoinInfoPrairie As New PrairieBasePattern.JoineryInfoPrairie
        JoinInfoPrairie.PatternJoineryType = PatternLibrary.BasePatternTypes.PRAIRIE_BASED
        Return JoinInfoPrairie
    End Function
    ''' <summary>
    ''' Starts from a failing verdict and passes it through a chain of checks. Any mismatch sets
    ''' GrillesOK to False, and nothing sets it back to True once the first block has run. A check
    ''' whose question is missing generally counts as a match, except for the spoke check, which
    ''' requires its question.
    ''' </summary>
    Public Overrides Sub ValidateConfigurationIsStandard(ByVal SourceGlass As Glass)
        MyBase.ValidateConfigurationIsStandard(SourceGlass)

        Dim GrillesOK As Boolean = False
        Dim strVertBarQ As String = ""
        Dim strHorzBarQ As String = ""
        Dim tmpQuest As New Question
        Dim JoineryI As PrairieBasePattern.JoineryInfoPrairie
        Dim StdPatternInfo As PrairieBasePattern.StandardsPropertiesPrairie
        Dim VertBarQ As String = ""
        Dim HorzBarQ As String = ""

        JoineryI = GetJoineryTypeForPatternPrairie(SourceGlass)
        StdPatternInfo = Nothing
        StdPatternInfo = GetStandardPatternPropertiesPrairie(SourceGlass)

        ' "Standard" is set to "No" before any lookups. If a later step throws, the glass is
        ' therefore left marked not standard.
        SourceGlass.Questions("Standard").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Standard").Answers("No"), AnsweredBy.PreviousCADValue)

        strVertBarQ = SourceGlass.Questions("Vertical Bars").CurrentStringValue
        strHorzBarQ = SourceGlass.Questions("Horizontal Bars").CurrentStringValue
        ' Turns answer text into enum-style names for comparison with ToString of the standard
        ' values. " & " must be replaced before single spaces: "Left & Right" becomes
        ' "Left_And_Right", while the reverse order would give "Left_&_Right".
        VertBarQ = Replace(strVertBarQ, " & ", "_And_")
        VertBarQ = Replace(VertBarQ, " ", "_")
        HorzBarQ = Replace(strHorzBarQ, " & ", "_And_")
        HorzBarQ = Replace(HorzBarQ, " ", "_")
        GrillesOK = False
        'Check to see if vert and horz bar answers match with standard
        If VertBarQ = StdPatternInfo.StandardVertBars.ToString Then
            If HorzBarQ = StdPatternInfo.StandardHorzBars.ToString Then
                ' The spoke count must match exactly. If there is no "Number of Spokes" question,
                ' GrillesOK stays False even when both bar answers match.
                tmpQuest = SourceGlass.Questions("Number of Spokes")
                If IsNothing(tmpQuest) = False Then
                    If tmpQuest.CurrentFloatValue = StdPatternInfo.StandardNumberOfSpokes Then
                        GrillesOK = True
                    End If
                End If
            End If
        End If

        'For some flat Prairie, check DO size
        If GrillesOK = True And JoineryI.PatternType = PatternTypes.Prairie AndAlso JoineryI.DOSizing = True Then
            ' Both daylight openings must be within 0.25 of the standard size. Example: a standard
            ' of 4.0 with a horizontal opening of 4.2 and a vertical opening of 3.7 fails on the
            ' vertical, since 0.3 > 0.25. A standard size of 0 or less skips the check.
            If StdPatternInfo.StandardDOSize > 0 And (Math.Abs(StdPatternInfo.StandardDOSize - SourceGlass.Questions("Horizontal Bar Daylight Opening").CurrentFloatValue) > 0.25 Or Math.Abs(StdPatternInfo.StandardDOSize - SourceGlass.Questions("Vertical Bar Daylight Opening").CurrentFloatValue) > 0.25) Then
                GrillesOK = False
            End If
        End If

        If GrillesOK = True Then
            Select Case JoineryI.PatternType
                ' If "Number Wide" is missing, that check is skipped. If "Number High" is missing,
                ' Exit Select ends the branch. Both cases leave the verdict unchanged.
                Case PatternTypes.Prairie, PatternTypes.DblPrairie
                    tmpQuest = SourceGlass.Questions("Number Wide")
                    If IsNothing(tmpQuest) = False Then
                        If tmpQuest.CurrentFloatValue <> StdPatternInfo.NumberWide Then
                            GrillesOK = False
                        End If
                    End If
                    tmpQuest = SourceGlass.Questions("Number High")
                    If IsNothing(tmpQuest) = True Then
                        Exit Select
                    End If
                    If tmpQuest.CurrentFloatValue <> StdPatternInfo.NumberHigh Then
                        GrillesOK = False
                    End If
                ' Frank patterns repeat the daylight-opening tolerance check without the DOSizing
                ' condition the Prairie check needs.
                Case PatternTypes.Frank
                    'for Frank patterns with same given DO size 
                    If StdPatternInfo.StandardDOSize > 0 And (Math.Abs(StdPatternInfo.StandardDOSize - SourceGlass.Questions("Horizontal Bar Daylight Opening").CurrentFloatValue) > 0.25 Or Math.Abs(StdPatternInfo.StandardDOSize - SourceGlass.Questions("Vertical Bar Daylight Opening").CurrentFloatValue) > 0.25) Then
                        GrillesOK = False
                    End If

                    '**If a Frank with MergeBars = True, then the "full flanking bars" q's don't exist. i.e. forget them
                    Select Case StdPatternInfo.StandardFrankType
                        'If it is a Diamondlite then do the following...
                        'Question is, is dependant on Vaccum taper, so first check to see if it even exists
                        Case PrairieBasePattern.FLWType.LitePattern14, PrairieBasePattern.FLWType.LitePattern12
                            ' These lite patterns fail only on an explicit "No" to "Full Vertical
                            ' Bar". A missing question or any other answer passes.
                            tmpQuest = SourceGlass.Questions("Full Vertical Bar")
                            If IsNothing(tmpQuest) = False Then
                                Select Case tmpQuest.CurrentStringValue
                                    Case "No"
                                        'Then Frank is NOT standard, since Diamondlite standards must have a full vertical bar (a tapered bar not running the full length is not a diamondlite).
                                        GrillesOK = False
                                End Select
                            End If
                        Case Else
                            'frank, diamondframe
                            'else if not a Diamondlite, then do the normal check
                            tmpQuest = SourceGlass.Questions("Full Horizontal Bar")
                            If IsNothing(tmpQuest) = False Then
                                Select Case tmpQuest.CurrentStringValue
                                    Case "Yes"
                                        If StdPatternInfo.StandardFrankFullHorizontalBar = False Then GrillesOK = False
                                    Case "No"
                                        If StdPatternInfo.StandardFrankFullHorizontalBar Then GrillesOK = False
                                End Select
                            End If
                            tmpQuest = SourceGlass.Questions("Full Vertical Bar")
                            If IsNothing(tmpQuest) = False Then
                                Select Case tmpQuest.CurrentStringValue
                                    Case "Yes"
                                        If StdPatternInfo.StandardFrankFullVerticalBar = False Then GrillesOK = False
                                    Case "No"
                                        If StdPatternInfo.StandardFrankFullVerticalBar Then GrillesOK = False
                                End Select
                            End If
                    End Select

                    ' Extra vertical bars are compared only when the standard gives a positive
                    ' count. CInt rounds the float answer to the nearest integer before the
                    ' comparison, so 3.4 compares as 3.
                    If JoineryI.FrankSettings.AllowExtraVerticalBars = True Then
                        If StdPatternInfo.StandardFrankNumWide > 0 Then
                            'check "Number Wide" question
                            tmpQuest = SourceGlass.Questions("Number Wide")
                            If tmpQuest Is Nothing = False Then
                                If CInt(tmpQuest.CurrentFloatValue) <> StdPatternInfo.StandardFrankNumWide Then
                                    GrillesOK = False
                                End If
                            End If
                        End If
                    End If
                    Exit Select
                Case PatternTypes.Ladder
                    Dim tmpLadds As New LadderSegs
                    ' GetLadderCount fills tmpLadds with the ladder count on each side of this
                    ' glass.
                    Call GetLadderCount(SourceGlass, tmpLadds)
                    ' Any positive per-side standard count marks a partial ladder, and each side
                    ' must then match its own value, zeros included. Otherwise the single
                    ' LadderCount must match on all four sides. For example, LadderCount 2 needs
                    ' head, left, right and sill each to be 2.
                    If (StdPatternInfo.standardLadders.Head > 0 Or StdPatternInfo.standardLadders.RightSide > 0 Or StdPatternInfo.standardLadders.LeftSide > 0 Or StdPatternInfo.standardLadders.Sill > 0) Then
                        'for partial ladders
                        If StdPatternInfo.standardLadders.Head <> tmpLadds.Head Then GrillesOK = False
                        If StdPatternInfo.standardLadders.LeftSide <> tmpLadds.LeftSide Then GrillesOK = False
                        If StdPatternInfo.standardLadders.RightSide <> tmpLadds.RightSide Then GrillesOK = False
                        If StdPatternInfo.standardLadders.Sill <> tmpLadds.Sill Then GrillesOK = False
                    Else
                        'for full ladders
                        If StdPatternInfo.standardLadders.LadderCount <> tmpLadds.Head Then GrillesOK = False
                        If StdPatternInfo.standardLadders.LadderCount <> tmpLadds.LeftSide Then GrillesOK = False
                        If StdPatternInfo.standardLadders.LadderCount <> tmpLadds.RightSide Then GrillesOK = False
                        If StdPatternInfo.standardLadders.LadderCount <> tmpLadds.Sill Then GrillesOK = False
                    End If
            End Select
        End If

        ' Writes the final verdict, recorded as a previous CAD value like the earlier "No".
        If GrillesOK = True Then
            SourceGlass.Questions("Standard").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Standard").Answers("Yes"), AnsweredBy.PreviousCADValue)
        Else
            SourceGlass.Questions("Standard").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Standard").Answers("No"), AnsweredBy.PreviousCADValue)
        End If
    End Sub
    ''' <summary>
    ''' Adds nothing of its own; it only forwards to the base.
    ''' </summary>
    Public Overrides Sub SetConfigString(ByVal SourceGlass As WeltaRia.Glass)
        MyBase.SetConfigString(SourceGlass)
    End Sub
#End Region

End Class
