' Fills in the Gothic grille questions on a glass and derives lite counts and bars from them.
' SetPatternStandards pushes the standard answers into the questions, CalcNumLites turns the
' resulting bars into gothic and rectangle lite counts, and ValidateConfigurationIsStandard
' compares the chosen Number Wide and Number High against the same standards. ApplyGothicPattern
' builds the surround bars for the exterior, internal and interior grilles, and places the
' cut-length glasses in the layout properties before the horizontal, vertical and gothic bars are
' applied. The questions are reached by their display names, so every method here depends on those
' names existing on the glass.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Drawing
Imports SharedLibrary
Imports WeltaRia
Imports System.Drawing.Drawing2D

#Region "GothicPatterns"
Partial Public MustInherit Class GothicBasePattern
    Inherits PatternLibrary

    ''' <summary>
    ''' Writes the standard answers onto the glass's questions, marked as answered automatically,
    ''' but only when standard properties are found for the glass and the current answer counts as
    ''' typical. Otherwise every question keeps its present answer.
    ''' </summary>
    Public Overrides Sub SetPatternStandards(ByVal SourceGlass As Glass)
        Dim oJoinery As JoineryInfoGothic
        ' The joinery is read here only for UnlockLowerPattern, which decides below whether Number
        ' High may be overwritten.
        oJoinery = GetJoineryTypeForPatternGothic(SourceGlass)

        Dim StandardProperties As StandardsPropertiesGothic
        StandardProperties = GetStandardPatternPropertiesGothic(SourceGlass)
        If Not StandardProperties Is Nothing Then
            If StandardProperties.IsCurrentAnswerTypical Then
                ' Horizontal Bars is changed only when the standard names a value and the question
                ' exists and offers that answer, so an unknown value leaves the user's choice in
                ' place.
                If Len(StandardProperties.HorizontalBars) > 0 And Not SourceGlass.Questions("Horizontal Bars") Is Nothing AndAlso SourceGlass.Questions("Horizontal Bars").Answers(StandardProperties.HorizontalBars) IsNot Nothing Then
                    SourceGlass.Questions("Horizontal Bars").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Horizontal Bars").Answers(StandardProperties.HorizontalBars), AnsweredBy.Auto)
                End If

                ' Lower Rectangle Pattern is reset to No first, so a glass whose standard has no
                ' rectangle grid never keeps an earlier Yes.
                SourceGlass.Questions("Lower Rectangle Pattern").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Lower Rectangle Pattern").Answers("No"), AnsweredBy.Auto)

                ' Yes needs both dimensions: a standard of 3 wide and 0 high leaves the pattern at
                ' No but still sets Number Wide below.
                If StandardProperties.NumberWide > 0 And StandardProperties.NumberHigh > 0 Then
                    SourceGlass.Questions("Lower Rectangle Pattern").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Lower Rectangle Pattern").Answers("Yes"), AnsweredBy.Auto)
                End If

                If StandardProperties.NumberWide > 0 Then
                    SourceGlass.Questions("Number Wide").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Number Wide").Answers(CStr(StandardProperties.NumberWide)), AnsweredBy.Auto)
                End If

                If StandardProperties.NumberHigh > 0 Then
                    ' When the joinery unlocks the lower pattern, the row count is left to the
                    ' user even if the standard gives one.
                    If Not oJoinery.UnlockLowerPattern Then
                        SourceGlass.Questions("Number High").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Number High").Answers(CStr(StandardProperties.NumberHigh)), AnsweredBy.Auto)
                    End If
                End If

                If StandardProperties.NumberofGothicLites > 0 Then
                    SourceGlass.Questions("Number of Gothic Lites").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Number of Gothic Lites").Answers(CStr(StandardProperties.NumberofGothicLites)), AnsweredBy.Auto)
                End If

                ' The options are reset to Normal before the standard value is tried, so a
                ' standard without a known option ends at Normal instead of a stale choice.
                If Not SourceGlass.Questions("Additional Rectangle Options") Is Nothing Then
                    SourceGlass.Questions("Additional Rectangle Options").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Additional Rectangle Options").Answers("Normal"), AnsweredBy.Auto)
                    If Len(StandardProperties.AdditionalRectOptions) > 0 AndAlso SourceGlass.Questions("Additional Rectangle Options").Answers(StandardProperties.AdditionalRectOptions) IsNot Nothing Then
                        SourceGlass.Questions("Additional Rectangle Options").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Additional Rectangle Options").Answers(StandardProperties.AdditionalRectOptions), AnsweredBy.Auto)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hands back a new Gothic standards object built from the glass, so callers that only know the
    ''' base type still get the Gothic properties.
    ''' </summary>
    Public Overrides Function GetStandardsPropertiesClassForPattern(ByVal SourceGlass As Glass) As BasePatternLibrary.StandardsProperties
        Dim props = New StandardsPropertiesGothic(SourceGlass)
        Return props
    End Function

    ''' <summary>
    ''' Counts the gothic lites from the vertical bars lying in the glass opening and the rectangle
    ''' lites from Number Wide times Number High. It stores the counts and their sum in three
    ''' hidden, locked questions.
    ''' </summary>
    Public Overrides Sub CalcNumLites(ByVal oGlass As Glass)
        Dim WindowType As FacingTypes
        Dim oGl As WeltaRia.WindowTypes
        ' oGl receives the window type that chooses, further down, whether the rectangle lites are
        ' counted without checking Lower Rectangle Pattern.
        Call GetGlassShape(oGlass, oGl, WindowType)

        Dim intCount As Integer
        Dim oCurrentBarList As GrilleBarList
        Dim oBar As GrilleBar
        Dim oNextBar As GrilleBar
        Dim v_OUSpace As Single
        Dim h_OUSpace As Single
        Dim oCornerBarHit() As Integer = Nothing
        Dim oJoinery As JoineryInfoGothic
        Dim NumberInHeight As Single
        Dim BrabeRen As Point

        oCurrentBarList = New GrilleBarList
        oJoinery = Nothing
        oJoinery = GetJoineryTypeForPatternGothic(oGlass)
        Dim NumberInWidth As Single
        Dim Quest As WeltaRia.Question

        Quest = oGlass.Questions.Item("Number Wide")
        Dim NumberOfGothicLites As Single
        Dim NumberOfRectangleLites As Single

        ' Without a Number Wide question, NumberInWidth and the gothic count stay at zero, so the
        ' rectangle count computed below is also zero.
        If Not IsNothing(Quest) Then
            NumberInWidth = CInt(Quest.CurrentFloatValue)
            ' Only vertical bars whose midpoint lies strictly inside the DO rectangle are kept;
            ' bars on its edge or outside are ignored for counting.
            For Each oBar In Me.GrilleBars
                If oBar.GrilleBarType = GrilleBarTypes.VerticalBar Then
                    v_OUSpace = (oBar.DrawStartX + ((oBar.DrawEndX - oBar.DrawStartX) / 2))
                    h_OUSpace = (oBar.DrawStartY + ((oBar.DrawEndY - oBar.DrawStartY) / 2))
                    If v_OUSpace > oGlass.DOStartX And v_OUSpace < (oGlass.DOStartX + oGlass.DOWidth) And h_OUSpace > oGlass.DOStartY And h_OUSpace < (oGlass.DOStartY + oGlass.DOHeight) Then
                        oCurrentBarList.Add(oBar)
                    End If
                End If
            Next


            Dim barIndex As Integer = 0


            ' The base gothic count is twice the column count less one: 3 wide gives 5 lites. It
            ' stays 0 when no vertical bar lies inside the opening.
            If oCurrentBarList.Count > 0 Then
                NumberOfGothicLites = (NumberInWidth * 2) - 1
            End If

            ' A valid corner gothic adds 2 lites, even when no bar was found above.
            If oJoinery.CornerGothicValid Then
                NumberOfGothicLites = NumberOfGothicLites + 2
            End If

            ' For each bar, oCornerBarHit gets one more slot at the same index as the bar, and
            ' that slot counts how many other bars it meets at a valid radius-radius point.
            For Each oBar In oCurrentBarList
                ReDim Preserve oCornerBarHit(0 To barIndex)
                barIndex = barIndex + 1
                Dim point2Angle As Double = 0
                Dim intercepAngle As Double = 0
                For Each oNextBar In oCurrentBarList
                    If oNextBar IsNot oBar AndAlso oNextBar.GrilleBarType = GrilleBarTypes.VerticalBar Then
                        BrabeRen = Nothing
                        ' Yields the point where the two bars' radii meet, if any; the pair is
                        ' tested only when that point exists.
                        BrabeRen = DrawSurroundRoutines.GetRadiusRadiusConnection(oBar, oNextBar, oGlass)
                        If BrabeRen IsNot Nothing Then
                            Dim sweepAngle As Double
                            Dim startAngle As Double
                            Dim sweepAngle2 As Double
                            Dim startAngle2 As Double
                            Dim interceptAngle As Double = 0
                            DrawSurroundRoutines.GetStartSweepAngle(oBar, startAngle, sweepAngle)
                            DrawSurroundRoutines.GetStartSweepAngle(oNextBar, startAngle2, sweepAngle2)
                            ' A zero start or sweep angle is replaced by the angle that one bar
                            ' thickness subtends on this bar's radius, Asin(thickness / radius),
                            ' so a zero-width arc can still contain the point.
                            interceptAngle = Math.Asin(GrilleApp.BarThickness / oBar.Radius)
                            If startAngle = 0 Then startAngle += interceptAngle
                            If sweepAngle = 0 Then sweepAngle += interceptAngle
                            If startAngle2 = 0 Then startAngle2 += interceptAngle
                            If sweepAngle2 = 0 Then sweepAngle2 += interceptAngle
                            ' The meeting point's angle is measured from each bar's own centre, to
                            ' be compared with that bar's own start and sweep.
                            point2Angle = SharedLibrary.DrawingHelpers.GetAngle(oBar.CenterX, oBar.CenterY, BrabeRen.X, BrabeRen.Y)
                            intercepAngle = SharedLibrary.DrawingHelpers.GetAngle(oNextBar.CenterX, oNextBar.CenterY, BrabeRen.X, BrabeRen.Y)

                            ' The point counts for the first bar only if its angle lies strictly
                            ' inside the bar's arc, its X lies between the bar's draw ends in
                            ' either direction, and its Y lies strictly between the ends once half
                            ' a bar thickness is trimmed from each.
                            If point2Angle > startAngle And point2Angle < startAngle + sweepAngle And (BrabeRen.X <= oBar.DrawStartX And BrabeRen.X >= oBar.DrawEndX Or BrabeRen.X <= oBar.DrawEndX And BrabeRen.X >= oBar.DrawStartX) And (BrabeRen.Y < oBar.DrawStartY - GrilleApp.BarThickness / 2 And BrabeRen.Y > oBar.DrawEndY + (GrilleApp.BarThickness / 2) Or BrabeRen.Y < oBar.DrawEndY - (GrilleApp.BarThickness / 2) And BrabeRen.Y > oBar.DrawStartY + GrilleApp.BarThickness / 2) Then
                                ' The same three tests are repeated on the other bar; a hit is
                                ' recorded for the outer bar only when the point lies on both.
                                If intercepAngle > startAngle2 And intercepAngle < startAngle2 + sweepAngle2 And (BrabeRen.X <= oNextBar.DrawStartX And BrabeRen.X >= oNextBar.DrawEndX Or BrabeRen.X <= oNextBar.DrawEndX And BrabeRen.X >= oNextBar.DrawStartX) And (BrabeRen.Y < oNextBar.DrawStartY - GrilleApp.BarThickness / 2 And BrabeRen.Y > oNextBar.DrawEndY + (GrilleApp.BarThickness / 2) Or BrabeRen.Y < oNextBar.DrawEndY - (GrilleApp.BarThickness / 2) And BrabeRen.Y > oNextBar.DrawStartY + GrilleApp.BarThickness / 2) Then
                                    oCornerBarHit(barIndex - 1) += 1
                                End If
                            End If
                        End If
                    End If
                Next
            Next

            Dim v_Num As Integer
            ' Each pass counts the bars that still have hits and takes one hit off each. An even
            ' count adds half of it as lites: hits [1,1] add 1 in the first pass. Hits [1,1,2]
            ' give an odd 3 and then an odd 1, so they add nothing. The loop ends on the first
            ' pass that finds no hits, and also at once when no bars were collected.
            Do
                v_Num = 0
                If Not IsNothing(oCornerBarHit) Then


                    For intCount = 0 To UBound(oCornerBarHit)

                        If oCornerBarHit(intCount) >= 1 Then
                            v_Num = v_Num + 1
                            oCornerBarHit(intCount) -= 1
                        End If
                    Next
                    ' A zero count is even as well, so the final pass adds 0.
                    If v_Num Mod 2 = 0 Then
                        NumberOfGothicLites = NumberOfGothicLites + CInt(v_Num / 2)
                    End If
                End If
            Loop Until v_Num = 0

        End If

        ' For double-hung windows the rectangle lites are always counted; for any other type only
        ' when Lower Rectangle Pattern is Yes. For example, 3 wide and 2 high gives 6.
        Select Case oGl
            Case WeltaRia.WindowTypes.DoubleHung
                Quest = oGlass.Questions.Item("Number High")
                If Not IsNothing(Quest) Then
                    NumberInHeight = CInt(Quest.CurrentFloatValue)
                    NumberOfRectangleLites = NumberInWidth * NumberInHeight
                End If
            Case Else
                ' This question is read without a null check, so other window types need a Lower
                ' Rectangle Pattern question on the glass.
                If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                    Quest = oGlass.Questions.Item("Number High")
                    If Not IsNothing(Quest) Then
                        NumberInHeight = CInt(Quest.CurrentFloatValue)
                        NumberOfRectangleLites = NumberInWidth * NumberInHeight
                    End If
                End If
        End Select


        Dim quest1 As WeltaRia.Question
        ' A division type whose backend name is None zeroes both counts, overriding everything
        ' counted above.
        quest1 = oGlass.Questions("Grille Division Type")
        If Not quest1 Is Nothing Then
            If Not quest1.CurrentAnswer Is Nothing Then
                If quest1.CurrentAnswer.BackendName = "None" Then
                    NumberOfGothicLites = 0
                    NumberOfRectangleLites = 0
                End If
            End If
        End If

        ' The counts are written as automatic answers and then hidden and locked, so they cannot
        ' be edited by the user.
        Quest = oGlass.Questions.Item("Number of Gothic Lites")
        If Not IsNothing(Quest) Then
            Quest.SetCurrentFloatValueAndAnsweredBy(NumberOfGothicLites, AnsweredBy.Auto)
            Quest.Visible = False
            Quest.Locked = True
        End If

        Quest = oGlass.Questions.Item("Number of Rectangle Lites")
        If Not IsNothing(Quest) Then
            Quest.SetCurrentFloatValueAndAnsweredBy(NumberOfRectangleLites, AnsweredBy.Auto)
            Quest.Visible = False
            Quest.Locked = True
        End If


        ' The total is the sum of the two counts, for example 5 gothic and 6 rectangle lites give
        ' 11.
        Quest = oGlass.Questions.Item("Number of Lites")
        If Not IsNothing(Quest) Then

            Quest.SetCurrentFloatValueAndAnsweredBy(NumberOfRectangleLites + NumberOfGothicLites, AnsweredBy.Auto)
            Quest.Visible = False
            Quest.Locked = True
        End If

        ' This runs after the hiding above, so in debug mode the three count questions end up
        ' visible but still locked.
        If DebugMode Then
            Quest = oGlass.Questions.Item("Number of Gothic Lites")
            If Not IsNothing(Quest) Then
                Quest.Visible = True
            End If

            Quest = oGlass.Questions.Item("Number of Rectangle Lites")
            If Not IsNothing(Quest) Then
                Quest.Visible = True
            End If

            Quest = oGlass.Questions.Item("Number of Lites")
            If Not IsNothing(Quest) Then
                Quest.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The base method runs first and this override then replaces the config string when both
    ''' dimensions exceed 1; otherwise the base string stands.
    ''' </summary>
    Public Overrides Sub SetConfigString(ByVal SourceGlass As Glass)
        MyBase.SetConfigString(SourceGlass)
        ' The string is the lite total followed by "L:", so 3 wide by 2 high gives "6L:". A grid
        ' with a dimension of 1 keeps the base string.
        If SourceGlass.Questions("Number Wide").CurrentFloatValue > 1 And SourceGlass.Questions("Number High").CurrentFloatValue > 1 Then
            SourceGlass.Questions("Grille Config String").SetCurrentStringValueAndAnsweredBy(SourceGlass.Questions("Number Wide").CurrentFloatValue * SourceGlass.Questions("Number High").CurrentFloatValue & "L:", AnsweredBy.Auto)
        End If
    End Sub

    ''' <summary>
    ''' Sets Standard to Yes or No after the base validation has run, using the same Gothic standard
    ''' properties that SetPatternStandards applies.
    ''' </summary>
    Public Overrides Sub ValidateConfigurationIsStandard(ByVal SourceGlass As Glass)
        MyBase.ValidateConfigurationIsStandard(SourceGlass)
        Dim StandardProperties As BasePatternLibrary.StandardsProperties = Nothing
        StandardProperties = GetStandardPatternPropertiesGothic(SourceGlass)

        Dim ColStandard As Boolean
        Dim RowStandard As Boolean

        ' A hidden dimension counts as standard without any check. A visible one is standard only
        ' if standard properties exist and its value equals theirs.
        If SourceGlass.Questions("Number Wide").Visible = True Then
            If StandardProperties IsNot Nothing AndAlso SourceGlass.Questions("Number Wide").CurrentFloatValue = StandardProperties.NumberWide Then ColStandard = True
        Else
            ColStandard = True
        End If

        If SourceGlass.Questions("Number High").Visible = True Then
            If StandardProperties IsNot Nothing AndAlso SourceGlass.Questions("Number High").CurrentFloatValue = StandardProperties.NumberHigh Then RowStandard = True
        Else
            RowStandard = True
        End If

        ' Both dimensions must pass, so with no standard properties and both questions visible the
        ' result is No. With both hidden it is Yes.
        If ColStandard = True And RowStandard = True Then
            SourceGlass.Questions("Standard").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Standard").Answers("Yes"), AnsweredBy.Auto)
        Else
            SourceGlass.Questions("Standard").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Standard").Answers("No"), AnsweredBy.Auto)
        End If
    End Sub

    ''' <summary>
    ''' Builds the whole Gothic grille for the glass. Surround bars come first, and they also fix
    ''' the surround and spacer glasses stored in the layout properties. The horizontal, vertical
    ''' and gothic bars are applied next and added to GrilleBars.
    ''' </summary>
    Private Sub ApplyGothicPattern(ByVal oGlass As Glass)
        Dim props As ApplyLayoutPropertiesGothic
        Dim oJoinery As JoineryInfoGothic = Nothing
        Dim oBar As GrilleBar = Nothing
        props = CalculateApplyLayoutProperties(oGlass)
        oJoinery = GetJoineryTypeForPatternGothic(oGlass)

        Dim oList As GrilleBarList
        oList = New GrilleBarList
        Dim OASegmentList As SegmentList
        OASegmentList = New SegmentList

        'Set the surround barlist


        Dim hasSurround As Boolean
        ' The surround branch builds three bar lists. The exterior settings give oGBList, the
        ' internal settings give internalBarList, and the interior settings give oList, the one
        ' that becomes the visible surround. All three share OASegmentList.
        hasSurround = GrillePatternHelperFunctions.UnitHasSurround(CType(oJoinery, BasePatternLibrary.JoineryInfo))
        If hasSurround Then
            OASegmentList = New SegmentList
            Dim internalBarList As GrilleBarList
            Dim oGBList As GrilleBarList
            internalBarList = New GrilleBarList
            oGBList = New GrilleBarList

            'Set the settings of the exterior grille in another variable.
            Dim EStruc As BasePatternLibrary.SurroundSettings
            EStruc = Nothing
            EStruc = oJoinery.ExteriorGrilles.SurroundSettings
            ' The exterior surround is drawn only when its settings have a surround; otherwise
            ' oGBList stays empty.
            If EStruc.HasSurround Then
                EStruc.SurroundHeadOffsetfromDLO = oJoinery.ExteriorGrilles.CopingOffsetHead
                EStruc.SurroundSideOffsetfromDLO = oJoinery.ExteriorGrilles.CopingOffsetSide
                EStruc.SurroundSillOffsetfromDLO = oJoinery.ExteriorGrilles.CopingOffsetSill

                'if the surround is coped then the grillebar should not be copied. therefore set the copingoffset to zero.
                oJoinery.ExteriorGrilles.CopingOffsetSill = 0
                oJoinery.ExteriorGrilles.CopingOffsetSide = 0
                oJoinery.ExteriorGrilles.CopingOffsetHead = 0
                Select Case oJoinery.ExteriorGrilles.CopingStartPoint
                    Case BasePatternLibrary.DivisionStartPointEnum.Exterior
                    Case BasePatternLibrary.DivisionStartPointEnum.Interior
                        'we may need to adjust the location of the bars. adjust with the width of the sruround
                        EStruc.SurroundHeadOffsetfromDLO = EStruc.SurroundHeadOffsetfromDLO + EStruc.SurroundHeadWidth
                        EStruc.SurroundSideOffsetfromDLO = EStruc.SurroundSideOffsetfromDLO + EStruc.SurroundSideWidth
                        EStruc.SurroundSillOffsetfromDLO = EStruc.SurroundSillOffsetfromDLO + EStruc.SurroundSillWidth
                End Select

                ' The returned bars are later attached, by position, as air-space segments of the
                ' interior surround bars.
                oGBList = DrawSurroundRoutines.DrawSurround(oGlass, EStruc.SurroundSillOffsetfromDLO, EStruc.SurroundSideOffsetfromDLO, EStruc.SurroundHeadOffsetfromDLO, EStruc.SurroundSillWidth, EStruc.SurroundSideWidth, EStruc.SurroundHeadWidth, OASegmentList, oJoinery.ExteriorGrilles.CopingStartPoint)
            End If

            EStruc = Nothing

            Dim IStruc As BasePatternLibrary.SurroundSettings
            IStruc = Nothing

            IStruc = oJoinery.InternalGrilles.SurroundSettings
            If IStruc.HasSurround Then

                IStruc.SurroundHeadOffsetfromDLO = oJoinery.InternalGrilles.CopingOffsetHead
                IStruc.SurroundSideOffsetfromDLO = oJoinery.InternalGrilles.CopingOffsetSide
                IStruc.SurroundSillOffsetfromDLO = oJoinery.InternalGrilles.CopingOffsetSill

                'if the surround is coped then the grillebar should not be copied. therefore set the copingoffset to zero.
                oJoinery.InternalGrilles.CopingOffsetSill = 0
                oJoinery.InternalGrilles.CopingOffsetSide = 0
                oJoinery.InternalGrilles.CopingOffsetHead = 0
                Select Case oJoinery.InternalGrilles.CopingStartPoint
                    Case BasePatternLibrary.DivisionStartPointEnum.Exterior
                    Case BasePatternLibrary.DivisionStartPointEnum.Interior
                        'we may need to adjust the location of the bars. adjust with the width of the sruround
                        IStruc.SurroundHeadOffsetfromDLO = IStruc.SurroundHeadOffsetfromDLO + IStruc.SurroundHeadWidth
                        IStruc.SurroundSideOffsetfromDLO = IStruc.SurroundSideOffsetfromDLO + IStruc.SurroundSideWidth
                        IStruc.SurroundSillOffsetfromDLO = IStruc.SurroundSillOffsetfromDLO + IStruc.SurroundSillWidth
                End Select

                ' The returned bars are later attached, by position, as internal segments of the
                ' interior surround bars.
                internalBarList = DrawSurroundRoutines.DrawSurround(oGlass, IStruc.SurroundSillOffsetfromDLO, IStruc.SurroundSideOffsetfromDLO, IStruc.SurroundHeadOffsetfromDLO, IStruc.SurroundSillWidth, IStruc.SurroundSideWidth, IStruc.SurroundHeadWidth, OASegmentList, oJoinery.InternalGrilles.CopingStartPoint)
            End If
            IStruc = Nothing

            Dim IntiStruc As BasePatternLibrary.SurroundSettings
            IntiStruc = Nothing
            IntiStruc = oJoinery.InteriorGrilles.SurroundSettings
            ' Unlike the exterior and internal cases, the interior offsets are added to the
            ' offsets already in the settings, and this block runs without a HasSurround check.
            IntiStruc.SurroundHeadOffsetfromDLO = IntiStruc.SurroundHeadOffsetfromDLO + oJoinery.InteriorGrilles.CopingOffsetHead
            IntiStruc.SurroundSideOffsetfromDLO = IntiStruc.SurroundSideOffsetfromDLO + oJoinery.InteriorGrilles.CopingOffsetSide
            IntiStruc.SurroundSillOffsetfromDLO = IntiStruc.SurroundSillOffsetfromDLO + oJoinery.InteriorGrilles.CopingOffsetSill


            'if the surround is coped then the grillebar should not be copied. therefore set the copingoffset to zero.
            oJoinery.InteriorGrilles.CopingOffsetSill = 0
            oJoinery.InteriorGrilles.CopingOffsetSide = 0
            oJoinery.InteriorGrilles.CopingOffsetHead = 0
            Select Case oJoinery.InteriorGrilles.CopingStartPoint
                Case BasePatternLibrary.DivisionStartPointEnum.Exterior
                Case BasePatternLibrary.DivisionStartPointEnum.Interior
                    'we may need to adjust the location of the bars. adjust with the width of the sruround
                    IntiStruc.SurroundHeadOffsetfromDLO = IntiStruc.SurroundHeadOffsetfromDLO + IntiStruc.SurroundHeadWidth
                    IntiStruc.SurroundSideOffsetfromDLO = IntiStruc.SurroundSideOffsetfromDLO + IntiStruc.SurroundSideWidth
                    IntiStruc.SurroundSillOffsetfromDLO = IntiStruc.SurroundSillOffsetfromDLO + IntiStruc.SurroundSillWidth
            End Select


            ' The first draw always starts from the exterior. The draw below replaces it with the
            ' interior coping start point only when the interior grille draws its bars to cut
            ' length.
            oList = DrawSurroundRoutines.DrawSurround(oGlass, IntiStruc.SurroundSillOffsetfromDLO, IntiStruc.SurroundSideOffsetfromDLO, IntiStruc.SurroundHeadOffsetfromDLO, IntiStruc.SurroundSillWidth, IntiStruc.SurroundSideWidth, IntiStruc.SurroundHeadWidth, OASegmentList, BasePatternLibrary.DivisionStartPointEnum.Exterior)
            If oJoinery.InteriorGrilles.DrawGrilleBars = True And oJoinery.InteriorGrilles.DrawToCutLength = True Then
                oList = DrawSurroundRoutines.DrawSurround(oGlass, IntiStruc.SurroundSillOffsetfromDLO, IntiStruc.SurroundSideOffsetfromDLO, IntiStruc.SurroundHeadOffsetfromDLO, IntiStruc.SurroundSillWidth, IntiStruc.SurroundSideWidth, IntiStruc.SurroundHeadWidth, OASegmentList, oJoinery.InteriorGrilles.CopingStartPoint)
            End If

            ' Without an interior surround the bars stay in oList but lose their segments, so they
            ' carry only the segments attached below.
            If Not IntiStruc.HasSurround Then
                For Each oBar In oList
                    oBar.GrilleBarSegments.Clear()
                Next
            End If
            IntiStruc = Nothing


            If Not IsNothing(oList) Then

                ' Segments are paired by index, so they are copied only when both lists have the
                ' same number of bars; any mismatch skips the copy entirely.
                If Not IsNothing(oGBList) AndAlso oGBList.Count = oList.Count Then
                    Dim intcount As Integer
                    For intcount = 0 To oGBList.Count - 1
                        Dim BarList As GrilleBar
                        Dim GBList As GrilleBar
                        BarList = oList.Item(intcount)
                        GBList = oGBList.Item(intcount)
                        If Not IsNothing(BarList) AndAlso Not IsNothing(GBList) Then
                            BarList.GrilleBarSegmentsAirSpace.AddRange(GBList.GrilleBarSegments)
                        End If
                    Next
                End If

                If Not IsNothing(internalBarList) AndAlso internalBarList.Count = oList.Count Then
                    Dim intcount As Integer
                    For intcount = 0 To internalBarList.Count - 1
                        Dim BarList As GrilleBar
                        Dim GBList As GrilleBar
                        BarList = oList.Item(intcount)
                        GBList = internalBarList.Item(intcount)
                        If Not IsNothing(BarList) AndAlso Not IsNothing(GBList) Then
                            BarList.GrilleBarSegmentsInternal.AddRange(GBList.GrilleBarSegments)
                        End If
                    Next
                End If

            End If


            ' When surround segments were collected, a new glass takes its DO bounds from them and
            ' copies the source glass's facing, shape, segments and size. It becomes the surround
            ' glass in the layout properties.
            If OASegmentList.Count > 0 Then
                props.oSurroundGlass = New Glass
                DrawSurroundRoutines.GetOAValues(OASegmentList, props.oSurroundGlass.DOStartX, props.oSurroundGlass.DOStartY, props.oSurroundGlass.DOWidth, props.oSurroundGlass.DOHeight)
                props.oSurroundGlass.GlassFacing = oGlass.GlassFacing
                props.oSurroundGlass.GlassSegments = oGlass.GlassSegments
                props.oSurroundGlass.GlassShape = oGlass.GlassShape
                props.oSurroundGlass.Height = oGlass.Height
                props.oSurroundGlass.StartX = oGlass.StartX
                props.oSurroundGlass.StartY = oGlass.StartY
                props.oSurroundGlass.Width = oGlass.Width
                props.oSurroundGlass.DOSegments = OASegmentList
            End If
        Else
            ' Without a surround, the interior cut-length glass serves as the surround glass, but
            ' only when the interior grille draws to cut length.
            If oJoinery.InteriorGrilles.DrawToCutLength Then
                GrillePatternHelperFunctions.GetCutLengthGlass(oGlass, oJoinery.InteriorGrilles)

                props.oSurroundGlass = oJoinery.InteriorGrilles.Glass
            End If
        End If


        ' The spacer glass is set only for an internal grille that has a thickness and draws to
        ' cut length; otherwise props keeps whatever CalculateApplyLayoutProperties put there.
        If oJoinery.InternalGrilles.BarThickness > 0 And oJoinery.InternalGrilles.DrawToCutLength = True Then
            GrillePatternHelperFunctions.GetCutLengthGlass(oGlass, oJoinery.InternalGrilles)
            props.oSpacerGlass = oJoinery.InternalGrilles.Glass
        End If
        ' The exterior cut-length glass is computed in every case, before any bars are applied.
        GrillePatternHelperFunctions.GetCutLengthGlass(oGlass, oJoinery.ExteriorGrilles)

        ' The surround and spacer glasses are stored in props before it is passed to these three
        ' calls. The bar lists they fill are combined below in the same order: horizontal,
        ' vertical, then gothic.
        ApplyHorizontalBars(oGlass, props)
        ApplyVerticalBars(oGlass, props)
        ApplyGothicBars(oGlass, props)
        ' The combined list is cleared first, so it holds only the bars built in this call before
        ' they are added to GrilleBars.
        props.oGBList.Clear()
        props.oGBList.AddRange(props.HorizontalBarList)
        props.oGBList.AddRange(props.VerticalBarList)
        props.oGBList.AddRange(props.GothicBarList)
        Dim TDLList As ArrayList
        ' The TDL glass is generated from the combined bars only when the joinery asks for it.
        If oJoinery.TDLSettings.HasTDLGlass Then TDLList = oGlass.GenerateTDLGlass(props.oGBList, oJoinery.TDLSettings.TDLGlassOffsetfromGlass, oJoinery.TDLSettings.TDLGlassOffsetfromCLGrille)
        Me.GrilleBars.AddRange(props.oGBList)
        Me.SetSpecifyValues(oGlass)

        ' The surround bars in oList are added only if some bar already in GrilleBars has its
        ' midpoint inside the DO rectangle, edges included. The loop stops at the first such bar,
        ' so the surround is added at most once.
        hasSurround = GrillePatternHelperFunctions.UnitHasSurround(oJoinery)
        If hasSurround Then
            For Each oBar In Me.GrilleBars
                Dim CenterX As Single
                Dim CenterY As Single
                CenterX = oBar.DrawStartX + ((oBar.DrawEndX - oBar.DrawStartX) / 2)
                CenterY = oBar.DrawStartY + ((oBar.DrawEndY - oBar.DrawStartY) / 2)
                If CenterX >= oGlass.DOStartX And CenterX <= (oGlass.DOStartX + oGlass.DOWidth) _
                AndAlso CenterY >= oGlass.DOStartY And CenterY <= (oGlass.DOStartY + oGlass.DOHeight) Then
                    Me.GrilleBars.AddRange(oList)
                    Exit For
                End If
            Next
        End If
    End Sub
End Class
#End Region
