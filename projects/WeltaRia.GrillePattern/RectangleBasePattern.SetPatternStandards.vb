Partial Public MustInherit Class RectangleBasePattern
    Inherits PatternLibrary


#Region "Setting and Getting Pattern Standards etc"

#Region "   Over-riden Sub Procedures that affect Pattern settings for Standards"

    ''' <summary>
    ''' Applies the standard wide, high and cross spacing answers. It does nothing when there
    ''' are no standard properties or the current answer is not typical.
    ''' </summary>
    Public Overrides Sub SetPatternStandards(ByVal SourceGlass As Glass)
        'we will automatically set to standard configuration 
        Dim oStandards As JoineryInfoRectangle = GetJoineryTypeForPatternRectangle(SourceGlass)
        Dim QuestionToUse As Question
        Dim AnswerToUse As Answer
        Dim oStandardProps As StandardsPropertiesRectangle = GetStandardPatternPropertiesRectangle(SourceGlass)

        If oStandardProps Is Nothing Then Exit Sub
        If oStandardProps.IsCurrentAnswerTypical = False Then Exit Sub

        '   set number of lites ( Number High and Number Wide 
        QuestionToUse = SourceGlass.Questions("Number Wide")
        If QuestionToUse IsNot Nothing Then
            ' Answers are looked up by the standard number. If no answer matches, the question
            ' keeps its current answer.
            AnswerToUse = QuestionToUse.Answers(oStandardProps.NumberWide)
            If AnswerToUse IsNot Nothing Then
                QuestionToUse.SetCurrentAnswerAndAnsweredBy(AnswerToUse, AnsweredBy.PatternCode)
            End If
        End If

        QuestionToUse = SourceGlass.Questions("Number High")
        If QuestionToUse IsNot Nothing Then
            AnswerToUse = QuestionToUse.Answers(oStandardProps.NumberHigh)
            If AnswerToUse IsNot Nothing Then
                QuestionToUse.SetCurrentAnswerAndAnsweredBy(AnswerToUse, AnsweredBy.PatternCode)
            End If

        End If

        ' Grille Bar Spacing is set only for Cross patterns.
        If oStandards.PatternType = PatternTypes.Cross Then
            QuestionToUse = SourceGlass.Questions("Grille Bar Spacing")
            If QuestionToUse IsNot Nothing Then
                QuestionToUse.SetCurrentFloatValueAndAnsweredBy(oStandardProps.Standard_Cross_Size, AnsweredBy.PatternCode)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The base call runs first, so the fixed Cross values below replace whatever it set.
    ''' </summary>
    Public Overrides Sub AfterGetStandardPatternProperties(ByVal SourceGlass As Glass, ByRef oStandardProperties As StandardsProperties)
        MyBase.AfterGetStandardPatternProperties(SourceGlass, oStandardProperties)
        Dim Standards As JoineryInfoRectangle
        Standards = GetJoineryTypeForPatternRectangle(SourceGlass)

        If Standards.PatternType = PatternTypes.Cross Then
            ' A Cross standard is always 2 wide by 2 high.
            oStandardProperties.NumberWide = 2
            oStandardProperties.NumberHigh = 2
        End If
    End Sub

#End Region

    '***************************************
    '*   Over-riden Sub Procedures that use joinery settings from the Pattern Tab
    '*   Section Start  *     *****************

    Public Overrides Sub AfterSetJoineryTypeForPattern(ByVal SourceWindow As AWindow, ByVal SourceGlass As Glass, ByRef JoineryI As JoineryInfo)
        ' The base settings are applied first. The defaults below only fill values that are
        ' still unset.
        MyBase.AfterSetJoineryTypeForPattern(SourceWindow, SourceGlass, JoineryI)

        'do settings for ones that have not been explicitly set by user or code from Prism to here
        ' MinDLODistance etc
        'Segmentation, CustomizeSegListArray
        '   cast to Rectangle Pattern
        Dim oRectPatternJoinery As JoineryInfoRectangle

        oRectPatternJoinery = CType(JoineryI, JoineryInfoRectangle)


        '   Wide High Reference if not hard accounted, change to not affect bar locations from Drawings
        If oRectPatternJoinery.WideHighReference = WideHighReference.SkewedMatch Then

            ' SkewedMatch is kept only for Diamond. CalcNumLites uses SkewedMatch only in the
            ' Diamond branch.
            If oRectPatternJoinery.PatternType <> PatternTypes.Diamond Then

                oRectPatternJoinery.WideHighReference = WideHighReference.Inner

            End If

        End If

        '   if no MinDLODistance set, just set to app's standard
        If oRectPatternJoinery.MinDLODistance = 0 Then oRectPatternJoinery.MinDLODistance = Grilleapp.MinDistance

        ' This must follow the MinDLODistance default. First defaults to MinDLODistance and is
        ' capped at it; for example, 0.5 and 0.75 give 0.5.
        If oRectPatternJoinery.MinDLODistance_First = 0 Or oRectPatternJoinery.MinDLODistance_First > oRectPatternJoinery.MinDLODistance Then
            oRectPatternJoinery.MinDLODistance_First = oRectPatternJoinery.MinDLODistance
        End If

        ' A -99 in either value marks both as unset, and both are then recomputed. For
        ' example, head 1.0 and sill 0.5 give a height offset of 0.75.
        If oRectPatternJoinery.LightSpeedHeightOffset_ForAnswerVis = -99 Or oRectPatternJoinery.LightSpeedWidthOffset_ForAnswerVis = -99 Then
            'average two lightspeed offsets for answer vis
            oRectPatternJoinery.LightSpeedHeightOffset_ForAnswerVis = (oRectPatternJoinery.LightSpeed_HeadOffset + oRectPatternJoinery.LightSpeed_SillOffset) / 2
            oRectPatternJoinery.LightSpeedWidthOffset_ForAnswerVis = oRectPatternJoinery.LightSpeedWidthOffset
        End If

        ' The checkrail falls back to the bar thickness only when the app supplies a positive
        ' one.
        If oRectPatternJoinery.CheckrailThickness <= 0 AndAlso Grilleapp.BarThickness > 0 Then
            'set checkrail to bar thickness
            oRectPatternJoinery.CheckrailThickness = Grilleapp.BarThickness

        End If

        ' This must follow the checkrail default so that the division thickness can pick it
        ' up.
        If oRectPatternJoinery.CheckRailThickness_ForDivision <= 0 AndAlso oRectPatternJoinery.CheckrailThickness > 0 Then oRectPatternJoinery.CheckRailThickness_ForDivision = oRectPatternJoinery.CheckrailThickness


    End Sub

#End Region

#Region "Calculations for Pattern"

#Region "Calculate Numbers for Lite Counter"

    ''' <summary>
    ''' Calculate number of lites to update  question: Number of Lites
    ''' </summary>
    ''' <param name="SourceGlass"></param>
    ''' <remarks></remarks>
    Public Overrides Sub CalcNumLites(ByVal SourceGlass As Glass)


        'do the Rectangle pattern type calcs

        Dim oJoinery As JoineryInfoRectangle = GetJoineryTypeForPatternRectangle(SourceGlass)
        Dim NumLites As New LiteCounts

        Dim oCompSegs As CompSegment()
        Dim oCompSettings As CompSettings

        Dim NumberWide, NumberHigh As Integer
        Dim Temp, Temp2 As Integer

        Dim RadialHorizOnHeadOrSill As Boolean = False

        Dim FirstQuestion, SecondQuestion As Question

        'added criteria if horizontal bar type = match head -> set radlites to 0, & tall rectlites to total of them
        Dim oRadSeg As CompSegment()
        Dim oCompSeg As CompSegment
        Dim RadHorizLites As Integer

        ' The TDL path counts the panes the bars actually cut. The other path works from the
        ' Number Wide and Number High answers.
        If oJoinery.LiteCounterSettings.CountTDLLites Then
            CalcNumLitesTDL(Me, SourceGlass, NumLites, oJoinery)
        Else
            ' CInt rounds fractional answers to the nearest integer.
            NumberWide = CInt(SourceGlass.Questions("Number Wide").CurrentFloatValue)
            NumberHigh = CInt(SourceGlass.Questions("Number High").CurrentFloatValue)

            'calc for pattern types
            If oJoinery.PatternType = PatternTypes.Rectangle Or oJoinery.PatternType = PatternTypes.Cross Or
                   oJoinery.PatternType = PatternTypes.PrairieSDH Or oJoinery.PatternType = PatternTypes.PerimeterSDH Then
                If oJoinery.WideHighReference = WideHighReference.Inner Then

                    Temp = CInt(SourceGlass.Questions("Number Wide").CurrentFloatValue * SourceGlass.Questions("Number High").CurrentFloatValue)
                Else
                    'outer dims, so add 1 to wide and high numbers
                    Temp = CInt((SourceGlass.Questions("Number Wide").CurrentFloatValue + 1) * (SourceGlass.Questions("Number High").CurrentFloatValue + 1))

                End If
                Temp2 = Temp

            ElseIf oJoinery.PatternType = PatternTypes.Diamond Then
                If SourceGlass.Questions("Grille Division Type").CurrentStringValue = "None" Then
                    'just single lite
                    Temp = 1
                Else
                    If oJoinery.WideHighReference = WideHighReference.Outer Then
                        'add 1 to wide and high numbers
                        NumberWide += 1
                        NumberHigh += 1
                    ElseIf oJoinery.WideHighReference = WideHighReference.SkewedMatch Then
                        'get custom touches in direction diamond goes
                        Me.CalcNumtouches(NumberWide, NumberHigh, oJoinery)
                    End If

                    ' Diamond pane count for W by H touches: 2*W*H + W + H. For example, 2 by
                    ' 2 gives 8 + 2 + 2 = 12 panes.
                    Temp = (2 * NumberWide * NumberHigh) + NumberWide + NumberHigh
                    ' fewer lites if user wants to skip corner diamond bars
                    If oJoinery.SkipDiamondCornerBars Then
                        ' Skipping the corner bars overrides the count above with W*H + 1. For
                        ' example, 2 by 2 gives 5.
                        Temp = (NumberWide * NumberHigh) + 1
                    End If
                End If
                Temp2 = Temp
            End If

            'new section for radial bar lights attached to head or sill and recttall lites
            SecondQuestion = SourceGlass.Questions("Horizontal Bar Type")
            If Not IsNothing(SecondQuestion) AndAlso Not IsNothing(SecondQuestion.CurrentAnswer) Then
                oRadSeg = GetCompSegments(SourceGlass.GlassSegments, SourceGlass.GlassShape, SourceGlass.GlassFacing)
                If Not IsNothing(oRadSeg) Then
                    oCompSegs = CalcCompLengths(oRadSeg, oCompSettings)
                End If

                ' If no segments were found, oCompSegs stays Nothing and no radial check is
                ' made.
                If Not IsNothing(oCompSegs) Then
                    For Each oCompSeg In oCompSegs
                        Select Case SecondQuestion.CurrentAnswer.BackendName
                            Case "Match Head"
                                If oCompSeg.Orientation = DrawSurroundRoutines.Orientation.Top Then
                                    If Not IsNothing(oCompSeg.RadSeg) Then RadialHorizOnHeadOrSill = True
                                End If
                            Case "Match Sill"
                                If oCompSeg.Orientation = DrawSurroundRoutines.Orientation.Bottom Then
                                    If Not IsNothing(oCompSeg.RadSeg) Then RadialHorizOnHeadOrSill = True
                                End If
                        End Select
                    Next
                End If
            End If

            ' A radial head or sill bar moves every lite, including rectangle and cross lites,
            ' into RadLites, and RectLites becomes 0.
            If RadialHorizOnHeadOrSill Then
                'all lites will be designated as Radlites, even Rect & Cross ones
                RadHorizLites = Temp2
                Temp2 = 0
            End If

            NumLites.RadLites = RadHorizLites
            NumLites.RectLites = Temp2

        End If


        'if questions separtors divisiontype is "none" then set all of numlites to 0
        FirstQuestion = SourceGlass.Questions("Grille Division Type")
        If Not IsNothing(FirstQuestion) Then
            If Not IsNothing(FirstQuestion.CurrentAnswer) Then
                ' This runs after both counting paths, so a division type of "None" zeroes the
                ' TDL counts as well.
                If FirstQuestion.CurrentAnswer.BackendName = "None" Then
                    NumLites.GothicLites = 0
                    NumLites.RadLites = 0
                    NumLites.RectLites = 0
                    NumLites.ScallopLites = 0
                End If
            End If
        End If

        ' The total is recomputed after any zeroing so that it always equals the sum of the
        ' parts.
        NumLites.TotalLites = NumLites.GothicLites + NumLites.RadLites + NumLites.RectLites + NumLites.ScallopLites

        'set lite counter question with calculated # 
        'shouldn't have to worry about lite counter settings here like in super class - should calc correctly
        Try
            ' Any exception in this block is swallowed. Values set before the failing line
            ' stay applied.
            SourceGlass.Questions("Number of Lites").SetCurrentFloatValueAndAnsweredBy(NumLites.TotalLites, AnsweredBy.PatternCode)
            SourceGlass.Questions("Number of Rectangle Lites").SetCurrentFloatValueAndAnsweredBy(NumLites.RectLites, AnsweredBy.PatternCode)
            SourceGlass.Questions("Number of Radius Lites").SetCurrentFloatValueAndAnsweredBy(NumLites.RadLites, AnsweredBy.PatternCode)
            'just shows the computational lite counter result
            SourceGlass.Questions("Number of Lites").Visible = False
            SourceGlass.Questions("Number of Rectangle Lites").Visible = False
            SourceGlass.Questions("Number of Radius Lites").Visible = False

            'Just temp so can see how much computation might be necessary
            If DebugMode = True Then
                SourceGlass.Questions("Number of Lites").Visible = True
                SourceGlass.Questions("Number of Rectangle Lites").Visible = True
                SourceGlass.Questions("Number of Radius Lites").Visible = True
                SourceGlass.Questions("Number of Lites").Locked = True
                SourceGlass.Questions("Number of Rectangle Lites").Locked = True
                SourceGlass.Questions("Number of Radius Lites").Locked = True
            End If
        Catch
            'already warned in superclass
        End Try


    End Sub

    ''' <summary>
    ''' Counts panes by cutting the glass with the bars whose midpoints lie in the DO. A pane
    ''' containing any arc counts as radial, otherwise as rectangular.
    ''' </summary>
    Private Sub CalcNumLitesTDL(ByVal oGP As AGrillePattern,
                                 ByVal oGlass As Glass,
                                 ByRef LiteCounter As LiteCounts,
                                 ByVal TempJoinery As JoineryInfo)

        Dim TDLs As TDLGlassList
        Dim RadialLitesInGlass As Boolean

        Dim TestForArc As ZALDETIA.Controls.RenderControl.Primes.DrawArc
        Dim RadialVerticalGrilleBars As New GrilleBarList
        Dim RectVerticalGrilleBars As New GrilleBarList
        Dim MinTDLWidth, MinTDLHeight As Single
        Dim bar As GrilleBar


        For Each bar In oGP.GrilleBars
            Dim CompareDelta As Single = 0.0625 '1/16 - tolerance for comparisons

            'correct startY end Y if necessary
            If bar.GrilleBarType = GrilleBarTypes.Vertical Then
                ' Vertical bars are ordered so that DrawStartY is not greater than DrawEndY.
                If bar.DrawStartY > bar.DrawEndY Then
                    Dim Swapper As Single = bar.DrawStartY
                    bar.DrawStartY = bar.DrawEndY
                    bar.DrawEndY = Swapper
                End If
            End If

            Dim TestBarX, TestBarY As Single
            ' A bar is tested by its midpoint. It counts when the midpoint is inside the DO
            ' rectangle grown by CompareDelta on every side.
            TestBarX = bar.DrawStartX + ((bar.DrawEndX - bar.DrawStartX) / 2)
            TestBarY = bar.DrawStartY + ((bar.DrawEndY - bar.DrawStartY) / 2)

            '     Is bar inside glass DO?  or ON (with tolerance)
            '     Use oGlass.DOStart etc
            If TestBarX + CompareDelta >= oGlass.DOStartX And TestBarX - CompareDelta <= oGlass.DOStartX + oGlass.DOWidth _
                And TestBarY + CompareDelta >= oGlass.DOStartY And TestBarY - CompareDelta <= oGlass.DOStartY + oGlass.DOHeight Then
                '    'always include checkrail bars
                If bar.GrilleBarType = GrilleBarTypes.Checkrail Then
                    RectVerticalGrilleBars.Add(bar)
                End If
                RadialVerticalGrilleBars.Add(bar)

            End If

        Next

        MinTDLHeight = 0.1 '' 1/10 inch
        MinTDLWidth = 0.1


        ' Only RadialVerticalGrilleBars is passed here. Panes narrower or shorter than 0.1 are
        ' not generated.
        TDLs = oGlass.GenerateTDLGlass(RadialVerticalGrilleBars, MinTDLWidth, MinTDLHeight, False)


        If Not IsNothing(TDLs) Then
            If TDLs.Count > 0 Then
                For Each oTDL As TDLGlass In TDLs
                    RadialLitesInGlass = False
                    For Each layer As ZALDETIA.Controls.RenderControl.Primes.LayerContainer In oTDL.oPC.oLayers
                        For Each Prim As Object In layer.oPrimes
                            Try
                                ' The cast throws for anything that is not a DrawArc. The
                                ' empty Catch skips those primitives.
                                TestForArc = CType(Prim, ZALDETIA.Controls.RenderControl.Primes.DrawArc)

                                If Not IsNothing(TestForArc) Then
                                    RadialLitesInGlass = True
                                    ' This leaves only the primitive loop. The flag stays True
                                    ' while the remaining layers are scanned.
                                    Exit For
                                End If


                            Catch ex As Exception

                            End Try

                        Next

                    Next
                    ' Each pane is counted once.
                    If RadialLitesInGlass Then
                        LiteCounter.RadLites += 1
                    Else
                        LiteCounter.RectLites += 1
                    End If


                Next
            End If

        End If

        ' LiteCounter is ByRef, so the caller sees these counts.
        LiteCounter.TotalLites = LiteCounter.GothicLites + LiteCounter.RadLites _
              + LiteCounter.RectLites + LiteCounter.ScallopLites

    End Sub


#End Region

#End Region

#Region "Standard Configuration Check"

    ''' <summary>
    ''' Validate Configuration Standard  (sets current answer with patterncode & standard number wide or high & equal spacing) 
    ''' </summary>
    ''' <param name="SourceGlass"></param>
    ''' <remarks></remarks>
    Public Overrides Sub ValidateConfigurationIsStandard(ByVal SourceGlass As Glass)

        '    'FB2058-  add new checks
        '    ' since all antique dos same need to compare previous lite's wide & high to standards etc
        '    ' Comparison should be made on the Lower whole grille and not the module
        '''''''
        ' Div type, DOs all same

        'UPDATE:
        'Standard, Standard Number Wide, Standard Number High, Standard Number of Lites, Equal Spacing

        MyBase.ValidateConfigurationIsStandard(SourceGlass)

        Dim FeatureWidth, FeatureHeight, BarThick As Single
        Dim LiteNumbHigh, LiteNumbWide As Integer

        Dim DOHeight, DOWidth, DOStartingX, DOStartingY As Single
        Dim oStandardsRect As StandardsPropertiesRectangle
        Dim startH As Double
        Dim Answer As Question
        Dim BarHoriz As GrilleBar
        Dim BarVert As GrilleBar

        Dim bMustCheckVerticals As Boolean
        Dim bMustCheckHoriz As Boolean
        Dim bIsStandard As Boolean
        Dim GrilleHorizBarsToCheck As New GrilleBarList
        Dim GrilleVertBarsToCheck As New GrilleBarList
        Dim oRectJoinery As JoineryInfoRectangle = GetJoineryTypeForPatternRectangle(SourceGlass)
        Dim bStandardNumWide As Boolean = False
        Dim bStandardNumHigh As Boolean = False

        bIsStandard = True
        LiteNumbHigh = 0
        LiteNumbWide = 0

        oStandardsRect = GetStandardPatternPropertiesRectangle(SourceGlass)


        BarThick = Grilleapp.BarThickness

        '    'added for FB1631 - since bar locations are exact distances from the edge of the glass in GirllePattern object...
        '    'need to see if user wants to pattern bars through
        '    'do we just want to know IF we are going to bring bars through
        '    'or if we should actually check to see if bars will be brought through -if we just need #1 we can change it 
        bMustCheckVerticals = False
        Answer = SourceGlass.Questions("Bring Vertical Bars Through")
        If Not IsNothing(Answer) Then
            ' The check is done on "Yes", on a visible "Custom Aligned", or when all DOs are
            ' the same and this is not the first glass. The bars to compare come from the
            ' previous lite.
            If Answer.CurrentStringValue = "Yes" Or (Answer.CurrentStringValue = "Custom Aligned" And Answer.Visible) Or (oRectJoinery.AllDOsSame = True And (SourceGlass IsNot glass(0))) Then
                bMustCheckVerticals = True
                'get previous lite's vertical bars
                GrilleVertBarsToCheck = GetPreviousVerticalGrilleBars(SourceGlass)
            End If
        End If

        bMustCheckHoriz = False
        Answer = SourceGlass.Questions("Bring Horizontal Bars Through")
        If Not IsNothing(Answer) Then
            If Answer.CurrentStringValue = "Yes" Or (Answer.CurrentStringValue = "Custom Aligned" And Answer.Visible) Or (oRectJoinery.AllDOsSame = True And (SourceGlass IsNot glass(0))) Then
                bMustCheckHoriz = True
                'get previous lite's horizontal bars
                GrilleHorizBarsToCheck = GetPreviousHorizontalGrilleBars(SourceGlass)
            End If
        End If

        ''''''''''''     check Wide and Hi
        ' Also want to check for equal spacing here for wide and high number

        '**********  First find Number of lites in Facet Wide
        '''''''        '   divided up equally horizontally each lite will have dimension of .....  
        LiteNumbWide = Convert.ToInt32(SourceGlass.Questions("Number Wide").CurrentFloatValue)
        LiteNumbHigh = Convert.ToInt32(SourceGlass.Questions("Number High").CurrentFloatValue)

        'get outer dimensions of glass DO
        GetDOWidth(SourceGlass, window, DOWidth, DOStartingX, oRectJoinery)
        GetDOHeight(SourceGlass, window, DOHeight, DOStartingY, oRectJoinery)

        If oStandardsRect IsNot Nothing AndAlso oStandardsRect.NumberWide = LiteNumbWide Then
            bStandardNumWide = True
        End If
        If oStandardsRect IsNot Nothing AndAlso oStandardsRect.NumberHigh = LiteNumbHigh Then
            bStandardNumHigh = True
        End If

        Select Case oRectJoinery.PatternType
            Case PatternTypes.Cross
                Answer = SourceGlass.Questions("Grille Bar Spacing")
                If Not IsNothing(Answer) AndAlso oStandardsRect IsNot Nothing Then
                    ' The spacing may differ from the standard by at most 1/128.
                    If Math.Abs(oStandardsRect.Standard_Cross_Size - Answer.CurrentFloatValue) > 0.0078125 Then
                        'cross dimensions don't match standard
                        bIsStandard = False
                    End If
                End If
        End Select

        ' Standard requires both the wide and high counts to match. For Cross, the bar spacing
        ' must also match.
        bIsStandard = bIsStandard And bStandardNumWide And bStandardNumHigh

        If bIsStandard Then
            SourceGlass.Questions("Standard").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Standard").Answers("Yes"), AnsweredBy.PatternCode)

        Else
            SourceGlass.Questions("Standard").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Standard").Answers("No"), AnsweredBy.PatternCode)

        End If

        '  final check if horizontal bars don't match, break loops to save time
        Dim y As Double
        Dim bCheckPreviousBars As Boolean
        Dim multiplesoffset As Single
        Dim eqspacingerror As Single
        ' When rounding is on and the tolerance is small enough that CInt rounds it to 0, the
        ' match window is twice that tolerance. Otherwise it is 5% of the bar thickness; for
        ' example, a 0.75 bar gives 0.0375.
        If (oRectJoinery.RoundBarXLocationsfromGlass Or oRectJoinery.RoundBarYLocationsfromGlass) And CInt(oRectJoinery.RoundBarLocationsTolerance) = 0 Then
            eqspacingerror = 2 * oRectJoinery.RoundBarLocationsTolerance
        Else
            eqspacingerror = BarThick * 0.05
        End If
        ' This starts True so that the vertical check still runs when the horizontal check is
        ' skipped. If neither check runs, Equal Spacing is answered with True.
        bCheckPreviousBars = True

        If bMustCheckHoriz Then
            If oRectJoinery.DivisionType = DivisionType.Consolidate Then
                ' With Consolidate, bar widths are taken out before dividing. For example,
                ' DOHeight 30, bar 1 and 3 high give (30 - 2) / 3 = 9.333 per lite. Otherwise
                ' each lite is 30 / 3 = 10.
                FeatureHeight = (DOHeight - (BarThick * (LiteNumbHigh - 1))) / LiteNumbHigh
            Else
                FeatureHeight = DOHeight / LiteNumbHigh
            End If
            startH = DOStartingY

            ' The loop runs once per interior bar, so it runs LiteNumbHigh - 1 times. With one
            ' lite high it does not run and the flag keeps its value.
            For y = 0 To LiteNumbHigh - 2


                'start distance at bar thickness if must pattern bars through
                If oRectJoinery.DivisionType = DivisionType.Consolidate Then
                    ' With Consolidate, the first bar center sits one lite plus half a bar
                    ' from the start. Each later bar adds a lite plus a whole bar. For
                    ' example, 9.333 + 0.5 = 9.833, then 9.833 + 10.333 = 20.167.
                    If y = 0 Then
                        multiplesoffset = (FeatureHeight + (BarThick / 2))
                        startH += multiplesoffset
                    Else
                        multiplesoffset = (FeatureHeight + BarThick)
                        startH += (FeatureHeight + BarThick)
                    End If

                Else
                    If y = 0 Then
                        multiplesoffset = FeatureHeight
                        startH += FeatureHeight

                    Else
                        multiplesoffset = FeatureHeight
                        startH += FeatureHeight

                    End If
                End If

                'just reset each time through the y loop - only set to false if below loop finds match
                bCheckPreviousBars = False

                For Each BarHoriz In GrilleHorizBarsToCheck
                    'no  Bar Thickness

                    If startH + eqspacingerror > BarHoriz.DrawStartY And startH - eqspacingerror < BarHoriz.DrawStartY Then
                        bCheckPreviousBars = True
                        Exit For
                    End If


                Next
                ' At the first unmatched position the flag stays False, which makes Equal
                ' Spacing False.
                If Not bCheckPreviousBars Then
                    'already know it's not standard
                    Exit For
                End If


            Next
        End If

        ' final check if vertical bars don't match break loops to save time
        If bMustCheckVerticals = True And bCheckPreviousBars Then
            If oRectJoinery.DivisionType = DivisionType.Consolidate Then
                FeatureWidth = (DOWidth - BarThick * (LiteNumbWide - 1)) / LiteNumbWide
            Else
                FeatureWidth = DOWidth / LiteNumbWide
            End If

            ' startH is reused here to hold the X position of the vertical bars.
            startH = DOStartingX

            For y = 0 To LiteNumbWide - 2

                If oRectJoinery.DivisionType = DivisionType.Consolidate Then
                    If y = 0 Then
                        multiplesoffset = (FeatureWidth + (BarThick / 2))
                        startH += multiplesoffset
                    Else
                        multiplesoffset = (FeatureWidth + BarThick)
                        startH += (FeatureWidth + BarThick)
                    End If

                Else
                    If y = 0 Then
                        multiplesoffset = FeatureWidth

                        startH += FeatureWidth

                    Else

                        multiplesoffset = FeatureWidth

                        startH += FeatureWidth

                    End If
                End If

                'just reset each time through the y loop - only set to false if below loop finds match
                bCheckPreviousBars = False
                For Each BarVert In GrilleVertBarsToCheck
                    If startH + eqspacingerror > BarVert.DrawStartX And startH - eqspacingerror < BarVert.DrawStartX Then
                        bCheckPreviousBars = True
                        Exit For
                    End If
                Next

                If bCheckPreviousBars = False Then
                    'already know it's not standard
                    Exit For
                End If

            Next
        End If


        'update equal spacing answer
        SourceGlass.Questions("Equal Spacing").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Equal Spacing").Answers(bCheckPreviousBars), AnsweredBy.PatternCode)


        Dim bCompareValue As Single = 0
        '    If configuation is standard answer the question
        If bIsStandard Then
            If oRectJoinery.WideHighReference = WideHighReference.Inner Then
                SourceGlass.Questions("Standard Number Wide").SetCurrentFloatValueAndAnsweredBy(oStandardsRect.NumberWide, AnsweredBy.PatternCode)
                SourceGlass.Questions("Standard Number High").SetCurrentFloatValueAndAnsweredBy(oStandardsRect.NumberHigh, AnsweredBy.PatternCode)
                SourceGlass.Questions("Standard Number of Lites").SetCurrentFloatValueAndAnsweredBy(oStandardsRect.NumberWide * oStandardsRect.NumberHigh, AnsweredBy.PatternCode)
            Else
                'increment standards by one since will have an extra lite
                SourceGlass.Questions("Standard Number Wide").SetCurrentFloatValueAndAnsweredBy(oStandardsRect.NumberWide, AnsweredBy.PatternCode)
                SourceGlass.Questions("Standard Number High").SetCurrentFloatValueAndAnsweredBy(oStandardsRect.NumberHigh, AnsweredBy.PatternCode)
                ' Only the lite count gets one extra per direction. For example, a 2 by 3
                ' standard gives 3*4 = 12, matching the outer count in CalcNumLites.
                SourceGlass.Questions("Standard Number of Lites").SetCurrentFloatValueAndAnsweredBy((oStandardsRect.NumberWide + 1) * (oStandardsRect.NumberHigh + 1), AnsweredBy.PatternCode)
            End If
        Else
            ' When the configuration is not standard, all three standard answers are zeroed.
            SourceGlass.Questions("Standard Number Wide").SetCurrentFloatValueAndAnsweredBy(0, AnsweredBy.PatternCode)
            SourceGlass.Questions("Standard Number High").SetCurrentFloatValueAndAnsweredBy(0, AnsweredBy.PatternCode)
            SourceGlass.Questions("Standard Number of Lites").SetCurrentFloatValueAndAnsweredBy(0, AnsweredBy.PatternCode)
        End If


    End Sub


#End Region

End Class
