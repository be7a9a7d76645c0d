' Sets which answers of a glass's grille questions are shown, chosen or locked, from the size of
' its daylight opening and the JoineryI settings. SetAnswerVisibility runs two passes, Number Wide
' from the opening width and then Number High from its height, hiding counts whose daylights would
' fall outside the minimum and maximum sizes. It then applies the pattern rules, including the
' Diamond angle test through ValidateDiamondAngle, followed by the checkrail choices and the
' per-bar applied questions. SetBringThroughVisibility decides whether horizontal and vertical
' bars returned by GetPreviousHorizontalGrilleBars and GetPreviousVerticalGrilleBars may be
' carried through, and when they are it sets and locks Number High or Number Wide to match their
' count. Both methods work on the shared glass collection, window, JoineryI and Grilleapp members
' and call ValidateCurrentAnswer after changing a question's answers.
Partial Public Class GP25
    Inherits clsGrillePattern

    ''' <summary>
    ''' Number Wide and Number High are narrowed by size in the two-pass loop first, and the
    ''' pattern, Diamond and checkrail sections after it read their current values, so that order
    ''' matters.
    ''' </summary>
    Private Sub SetAnswerVisibility(ByVal oGlass As Glass)

        Dim oQuest As Question = oGlass.Questions("Grille Division Type")
        ' Pass 0 handles Number Wide from the width and pass 1 handles Number High from the
        ' height; the loop stops once pass reaches 2.
        Dim pass As Integer = 0
        Dim i As Integer
        Dim CurrentDistance As Single
        Dim Length As Single
        Dim j As Integer
        Dim SegmentCount As Integer
        Dim BarDistanceEach As Single

        Dim OGlass_One As Glass
        Dim OGlass_Two As Glass
        ' Starts at zero, so when Checkrail Orientation is neither Horizontal nor Vertical the
        ' count stays 0, or becomes -1 after the daylight adjustment, and no Checkrail Bar Number
        ' answer is re-shown.
        Dim Checkrail_Num As Single

        Do
            Dim ofloat_offset() As Single
            Dim Width As Single
            Dim Height As Single
            Dim NumWide As Integer

            ' The three light-speed offsets are saved, replaced by the answer-visibility offsets
            ' while the opening is measured, and put back straight after, so only the measurement
            ' sees the _ForAnswerVis values.
            ReDim ofloat_offset(2)
            ofloat_offset(0) = JoineryI.LightSpeedWidthOffset
            ofloat_offset(1) = JoineryI.LightSpeed_SillOffset
            ofloat_offset(2) = JoineryI.LightSpeed_HeadOffset
            JoineryI.LightSpeedWidthOffset = JoineryI.LightSpeedWidthOffset_ForAnswerVis
            JoineryI.LightSpeed_SillOffset = JoineryI.LightSpeedHeightOffset_ForAnswerVis
            JoineryI.LightSpeed_HeadOffset = JoineryI.LightSpeedHeightOffset_ForAnswerVis
            If pass = 0 Then

                oQuest = oGlass.Questions("Number Wide")

                ' Length, as left by this call, is the span that the daylight sizes below are
                ' computed from.
                GetDOWidth(oGlass, window, Width, Length, JoineryI)
                '.......Checks fro Total Dimensions of DO.....
                If JoineryI.AllDOsSame = True Then
                    ' When all openings share one layout, the narrowest glass in the collection is
                    ' measured instead, so the offered counts fit the smallest opening; on a tie
                    ' the first glass found is kept.
                    For Each OGlass_Two In glass
                        If OGlass_One IsNot Nothing AndAlso OGlass_Two.Width < OGlass_One.Width Then
                            OGlass_One = OGlass_Two
                        ElseIf OGlass_One Is Nothing Then
                            OGlass_One = OGlass_Two
                        End If
                    Next

                    If OGlass_One IsNot Nothing Then
                        GetDOWidth(OGlass_One, window, Width, Length, JoineryI)
                    End If
                End If

                ' NumWide is the answer value kept visible even above the size limit: one
                ' daylight, or zero bars after the Number_Of_Bars shift below.
                NumWide = 1

            Else

                oQuest = oGlass.Questions("Number High")


                GetDOHeight(oGlass, window, Height, Length, JoineryI)

                If JoineryI.AllDOsSame = True Then
                    ' Reset so the search for the lowest glass starts fresh; it matches pass 0 but
                    ' compares Height.
                    OGlass_Two = Nothing
                    For Each OGlass_One In glass
                        If OGlass_Two IsNot Nothing AndAlso OGlass_One.Height < OGlass_Two.Height Then
                            OGlass_Two = OGlass_One
                        ElseIf OGlass_Two Is Nothing Then
                            OGlass_Two = OGlass_One
                        End If
                    Next


                    If OGlass_Two IsNot Nothing Then
                        GetDOHeight(OGlass_Two, window, Height, Length, JoineryI)
                    End If
                End If

                NumWide = 1

            End If


            JoineryI.LightSpeedWidthOffset = ofloat_offset(0)
            JoineryI.LightSpeed_SillOffset = ofloat_offset(1)
            JoineryI.LightSpeed_HeadOffset = ofloat_offset(2)

            If IsNothing(oGlass.Questions("Grille Division Type")) = False Then
                If oGlass.Questions("Grille Division Type").CurrentStringValue = "None" Then
                    NumWide = 1
                End If
            End If
            Dim oanslist As AnswerList = oQuest.Answers
            ' intMaxBars ends as the smallest daylight count that is too small and intMinBars as
            ' the largest that is too large; the sentinels mean no limit was reached.
            Dim intMaxBars As Integer = Integer.MaxValue
            Dim intMinBars As Integer = Integer.MinValue

            ' Here i is a number of daylights, not an answer value. Example with Length 30, bar
            ' thickness 1, equal daylights, minimum 8 and maximum 12: i=1 gives 30 and i=2 gives
            ' 14.5, both over 12, so intMinBars=2; i=3 gives 9.33, inside the range; i=4 gives
            ' 6.75, under 8, so intMaxBars=4.
            For i = 1 To oanslist.Count
                'make all invisible except for smallest value but great than maxbars

                If JoineryI.DivisionType = DivisionType.Equal_Daylights Then
                    ' The bars are taken out of the span before dividing. The other branch divides
                    ' first and then takes one bar off each part, so for Length 30 and bar 1 it
                    ' gives 30/3 - 1 = 9 against 9.33 here.
                    CurrentDistance = (Length - (Grilleapp.BarThickness * (i - 1))) / (i)
                Else
                    CurrentDistance = Length / (i) - Grilleapp.BarThickness
                End If
                Dim minDistance As Single = JoineryI.MinDLODistance
                Dim maxDistance As Single = JoineryI.MaxDLODistance
                ' The first two counts are measured against MinDLODistance_First instead.
                If i < 3 Then
                    minDistance = JoineryI.MinDLODistance_First
                End If
                If CurrentDistance < minDistance Then
                    ' A shortfall of 0.00001 or less counts as meeting the minimum, which absorbs
                    ' Single rounding.
                    If Math.Abs(CurrentDistance - minDistance) > 0.00001 Then
                        intMaxBars = Math.Min(i, intMaxBars)
                    End If
                End If
                ' A maximum of zero or less switches off the upper limit; an excess of up to 1/128
                ' is tolerated.
                If maxDistance > 0 Then
                    If (CurrentDistance > maxDistance) Then
                        If Math.Abs(CurrentDistance - maxDistance) > (1.0! / 128.0!) Then
                            intMinBars = Math.Max(i, intMinBars)
                        End If
                    End If
                End If

            Next


            ' X patterns cap the count at 2 whatever the size.
            If JoineryI.XPatternValid = True Then
                intMaxBars = 2
            End If


            Select Case JoineryI.WideHighReference
                Case WideHighReference.Number_Of_Bars

                    ' Number_Of_Bars answers count bars, one fewer than daylights, so every limit
                    ' shifts down by one; the MinValue sentinel is left alone because subtracting
                    ' from it would overflow.
                    NumWide = NumWide - 1
                    intMaxBars = intMaxBars - 1
                    If intMinBars > Integer.MinValue Then
                        intMinBars = intMinBars - 1
                    End If

                    'This goes through the answer list of "Number Wide" Answers.
                    'If the value is less than the Smallest value of preferences chart,
                    'Then make the value visible equal to True.
            End Select

            For i = 0 To oanslist.Count
                Dim oAns As Answer = Nothing

                oAns = oanslist(i)

                If oAns IsNot Nothing Then
                    ' Continuing the example with daylight counts: intMaxBars 4 keeps 1 to 3, then
                    ' the intMinBars test hides 1 and 2, leaving only 3.
                    If oAns.FloatValue < intMaxBars Then
                        oAns.Visible = True
                    ElseIf oAns.FloatValue = NumWide Then
                        oAns.Visible = True
                    Else
                        ' This replacement happens before the intMinBars test, so the answer it
                        ' picks can still be hidden by that test; ValidateCurrentAnswer runs at
                        ' the end of the pass.
                        If oQuest.CurrentFloatValue = oAns.FloatValue Then
                            If oAns.FloatValue >= intMaxBars Then
                                oQuest.CurrentAnswer = oQuest.Answers(intMaxBars - 1)
                            End If
                        End If
                        oAns.Visible = False
                    End If

                    If oAns.Visible = True Then
                        ' Runs after the maximum rule, so the lower limit overrides both visible
                        ' cases, NumWide included.
                        If oAns.FloatValue <= intMinBars Then
                            oAns.Visible = False
                        End If
                    End If



                End If
            Next

            ' Runs once per pass, first on Number Wide and then on Number High.
            ValidateCurrentAnswer(oQuest)


            pass = pass + 1

        Loop Until pass > 1

        ' With daylight counts, the answer at position 0 of both lists is hidden.
        If JoineryI.WideHighReference = WideHighReference.Daylight_Opening Then
            If Not oGlass.Questions("Number Wide").Answers(0) Is Nothing Then
                oGlass.Questions("Number Wide").Answers(0).Visible = False
            End If

            If Not oGlass.Questions("Number High").Answers(0) Is Nothing Then
                oGlass.Questions("Number High").Answers(0).Visible = False
            End If
        End If

        ' Diamond patterns skip this rule; their Number High answers are filtered by angle further
        ' down.
        Select Case JoineryI.PatternType
            Case PatternTypes.Diamond

            Case Else
                If oGlass.Questions("Grille Division Type").CurrentStringValue <> "None" Then
                    If JoineryI.WideHighReference = WideHighReference.Daylight_Opening Then
                        ' One daylight wide and one high leaves no bars, so High "1" is hidden
                        ' when Wide is 1, and "2" is shown if nothing else remains.
                        If oGlass.Questions("Number Wide").CurrentFloatValue = 1.0F Then
                            oGlass.Questions("Number High").Answers("1").Visible = False
                            If oGlass.Questions("Number High").VisibleAnswerCount = 0 Then
                                oGlass.Questions("Number High").Answers("2").Visible = True
                            End If
                        End If
                    Else
                        'Has the only 2 answers of zero wide. : Code Gen Issue
                        If JoineryI.WideHighReference = WideHighReference.Number_Of_Bars Then
                            ' The bar-count version of the same rule: zero bars wide rules out
                            ' zero bars high, falling back to "1".
                            If oGlass.Questions("Number Wide").CurrentFloatValue = 0.0F Then
                                'makes visible equal false
                                oGlass.Questions("Number High").Answers("0").Visible = False
                                If oGlass.Questions("Number High").VisibleAnswerCount = 0 Then
                                    'if clause is changed to true if AllAnswers.visible = false.:  Should not make a high value equal 0
                                    oGlass.Questions("Number High").Answers("1").Visible = True
                                End If
                            End If
                        End If

                    End If
                End If
        End Select

        ' Both are validated again because the rules above can hide the current answer of either.
        ValidateCurrentAnswer(oGlass.Questions("Number Wide"))
        ValidateCurrentAnswer(oGlass.Questions("Number High"))

        ' For these patterns the same no-bars combination is blocked, and a current Number High
        ' sitting on the blocked value is moved to the first visible answer.
        If JoineryI.PatternType = PatternTypes.Rectangle Or JoineryI.PatternType = PatternTypes.PrairieSDH Or JoineryI.PatternType = PatternTypes.PerimeterSDH Then

            ' The blocked value is 1 for daylight counts and 0 for bar counts.
            Dim IntNotAllowedValue As Integer = 1
            If (JoineryI.WideHighReference = WideHighReference.Number_Of_Bars) Then
                IntNotAllowedValue = 0
            End If

            If oGlass.Questions("Grille Division Type").CurrentStringValue <> "None" Then
                If oGlass.Questions("Number Wide").CurrentFloatValue = IntNotAllowedValue Then
                    oGlass.Questions("Number High").Answers(IntNotAllowedValue).Visible = False

                    If oGlass.Questions("Number High").CurrentFloatValue = IntNotAllowedValue Then

                        For Each oAns As Answer In oGlass.Questions("Number High").Answers
                            If oAns.Visible = True Then
                                oGlass.Questions("Number High").CurrentAnswer = oAns
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        End If

        If JoineryI.PatternType = PatternTypes.Cross Then
            If JoineryI.PatternType = PatternTypes.Cross Then

            End If
        End If

        If JoineryI.PatternType = PatternTypes.Diamond Then
            ' SegmentCount becomes the number of columns: the daylight count itself, or the bar
            ' count plus one. With DOWidth 30, bar 1 and 3 columns, each column is (30 - 2) / 3 =
            ' 9.33.
            SegmentCount = oGlass.Questions("Number Wide").CurrentFloatValue

            '.........................DIAMOND BAR LIKE A MOLECULE RULE.............................
            Dim DiamondAngleOK As Boolean

            'Get Correct amount of segments

            If JoineryI.WideHighReference = WideHighReference.Daylight_Opening Then
                SegmentCount = oGlass.Questions("Number Wide").CurrentFloatValue
            Else
                SegmentCount = CInt(oGlass.Questions("Number Wide").CurrentFloatValue) + 1
            End If
            BarDistanceEach = (oGlass.DOWidth - (Grilleapp.BarThickness * (SegmentCount - 1))) / (SegmentCount)

            ' Holds n+1 points: the left edge, the centre of each bar and the right edge in the
            ' last slot, for example 0, 9.83, 20.17, 30.
            Dim BarXPositions(SegmentCount) As Single

            Try

                BarXPositions(0) = oGlass.DOStartX
                ' Adding half a bar puts this point on the centre line of the first bar.
                BarXPositions(1) = oGlass.DOStartX + BarDistanceEach + Grilleapp.BarThickness / 2

                For j = 2 To SegmentCount
                    BarXPositions(j) = BarXPositions(j - 1) + BarDistanceEach + Grilleapp.BarThickness
                Next
                ' The last slot is forced onto the far edge, replacing what the loop wrote there.
                BarXPositions(UBound(BarXPositions)) = oGlass.DOStartX + oGlass.DOWidth
            Catch
            End Try
            'NumHigh
            oQuest = oGlass.Questions("Number High")

            ' Each Number High answer is tried as a row count; an answer is hidden when its
            ' diamond would have too sharp an angle or fewer than one row, and the rest keep their
            ' visibility.
            For Each oAns As Answer In oQuest.Answers

                SegmentCount = oAns.FloatValue
                If JoineryI.WideHighReference = WideHighReference.Daylight_Opening Then
                    SegmentCount = oAns.FloatValue
                Else
                    SegmentCount = CInt(oAns.FloatValue) + 1
                End If


                If SegmentCount >= 1 Then

                    'calculate corners
                    BarDistanceEach = (oGlass.DOHeight - (Grilleapp.BarThickness * (SegmentCount - 1))) / (SegmentCount)
                    ' Rows are laid out like the columns, but the loop stops at n-1 because slot n
                    ' is set to the far edge just after.
                    Dim BarYPositions(SegmentCount) As Single

                    BarYPositions(0) = oGlass.DOStartY
                    BarYPositions(1) = oGlass.DOStartY + BarDistanceEach + Grilleapp.BarThickness / 2

                    For j = 2 To SegmentCount - 1
                        BarYPositions(j) = BarYPositions(j - 1) + BarDistanceEach + Grilleapp.BarThickness
                    Next
                    BarYPositions(UBound(BarYPositions)) = oGlass.DOStartY + oGlass.DOHeight


                    ' There is one diagonal per column point plus one per row point, less one. For
                    ' example, 3 columns and 2 rows give 3 + 1 = 4 angles in slots 1 to 4, with
                    ' slot 0 unused.
                    Dim AngleCount As Integer = UBound(BarXPositions) + (UBound(BarYPositions) - 1) 'xy points and zerobased so -1
                    Dim BarAngles(AngleCount) As Single
                    Dim X2 As Single
                    Dim X1 As Single
                    Dim Y1 As Single
                    Dim Y2 As Single

                    ' Starts walk the left edge through the row points in reverse and then the
                    ' DOStartY edge; ends walk the DOStartY+DOHeight edge and then the right edge,
                    ' so successive j sweep across the opening.
                    For j = 1 To AngleCount

                        If j <= UBound(BarYPositions) Then '1st angle not based on x just y
                            X1 = oGlass.DOStartX
                            Y1 = BarYPositions(UBound(BarYPositions) - j)
                        Else
                            X1 = BarXPositions(j - UBound(BarYPositions))
                            Y1 = oGlass.DOStartY
                        End If
                        If j <= UBound(BarXPositions) Then '1st angle not based on x just y
                            X2 = BarXPositions(j)
                            Y2 = oGlass.DOStartY + oGlass.DOHeight
                        Else
                            X2 = oGlass.DOStartX + oGlass.DOWidth
                            Y2 = BarYPositions(UBound(BarYPositions) - (j - UBound(BarXPositions)))
                        End If

                        BarAngles(j) = GetAngle(X1, Y1, X2, Y2)
                    Next
                    ' Every pair of angles, each angle with itself included, must pass; the first
                    ' failure leaves both loops.
                    DiamondAngleOK = True
                    For j = 1 To UBound(BarAngles)
                        For i = j To UBound(BarAngles)
                            DiamondAngleOK = ValidateDiamondAngle(BarAngles(j), BarAngles(i), JoineryI.DiamondMinAngle)
                            If DiamondAngleOK = False Then
                                Exit For
                            End If
                        Next
                        If DiamondAngleOK = False Then
                            Exit For
                        End If
                    Next

                    If DiamondAngleOK = False Then
                        oAns.Visible = False
                    End If
                Else
                    oAns.Visible = False
                End If


            Next
        End If

        '.........................end of DIAMOND rule..........................................

        oQuest = oGlass.Questions("Checkrail Orientation")

        ' Without this question the whole checkrail section is skipped.
        If IsNothing(oQuest) = False Then
            For Each oAns As Answer In oQuest.Answers


                ' Horizontal and Vertical setups show only that orientation; with both allowed, an
                ' orientation is offered only when there is more than one division in that
                ' direction.
                Select Case JoineryI.CheckrailSetup
                    Case CheckRailSetups.Horizontal 'Always Horz
                        If oAns.BackendName = "Horizontal" Then
                            oAns.Visible = True
                        Else
                            oAns.Visible = False
                        End If
                    Case CheckRailSetups.Vertical  'Always Vert
                        If oAns.BackendName = "Vertical" Then
                            oAns.Visible = True
                        Else
                            oAns.Visible = False
                        End If
                    Case CheckRailSetups.VerticalAndHorizontal  'both
                        oAns.Visible = False
                        If oAns.BackendName = "Horizontal" Then
                            If oGlass.Questions("Number High").CurrentFloatValue > 1 Then
                                oAns.Visible = True
                            End If
                        Else
                            If oAns.BackendName = "Vertical" Then
                                If oGlass.Questions("Number Wide").CurrentFloatValue > 1 Then
                                    oAns.Visible = True
                                End If
                            Else
                                oAns.Visible = False
                            End If
                        End If

                End Select
                ' The answer displayed as "No" is shown under every setup.
                If oAns.DisplayName = "No" Then
                    oAns.Visible = True
                End If

            Next
            ValidateCurrentAnswer(oQuest)
            ' Checkrail_Num takes the count for the chosen direction; with daylight counts the bar
            ' count is one less, so 3 high gives 2 bar positions.
            Select Case oQuest.CurrentStringValue
                Case "Horizontal"
                    Checkrail_Num = oGlass.Questions("Number High").CurrentFloatValue
                Case "Vertical"
                    Checkrail_Num = oGlass.Questions("Number Wide").CurrentFloatValue
            End Select
            Select Case JoineryI.WideHighReference
                Case WideHighReference.Daylight_Opening
                    Checkrail_Num = Checkrail_Num - 1
                Case WideHighReference.Number_Of_Bars
            End Select

            oQuest = oGlass.Questions("Checkrail Bar Number")

            If IsNothing(oQuest) = False Then
                ' Only answers named "1" up to Checkrail_Num are shown again, and names with no
                ' matching answer are skipped.
                oQuest.HideAllAnswers()
                For i = 1 To CInt(Checkrail_Num)
                    If IsNothing(oQuest.Answers(i.ToString)) = False Then
                        oQuest.Answers(i.ToString).Visible = True
                    End If
                Next
                If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Typical") > 0 Then
                    ' Nothing is preselected when there are no bars.
                    If Checkrail_Num + 1 = 1 Then 'or = some value that has only one...
                    Else

                        If JoineryI.CheckrailThickness > 0 Then
                            If JoineryI.CheckrailSetup = CheckRailSetups.Horizontal Or JoineryI.CheckrailSetup = CheckRailSetups.VerticalAndHorizontal Then

                                Try
                                    ' Preselects the middle bar. CInt rounds halves to even, so 3
                                    ' bars gives 2, 4 bars gives CInt(2.5) = 2 and 5 bars gives 3.
                                    oQuest.CurrentAnswer = oQuest.Answers(CInt((Checkrail_Num + 1) / 2).ToString)
                                Catch

                                End Try
                            End If
                        End If
                    End If
                End If
            End If

        End If

        Select Case JoineryI.PatternType
            Case PatternTypes.PrairieSDH, PatternTypes.PerimeterSDH
                ' SDH patterns show both daylight opening questions where they exist.
                If IsNothing(oGlass.Questions("Vertical Daylight Opening")) = False Then
                    oGlass.Questions("Vertical Daylight Opening").Visible = True
                End If
                If IsNothing(oGlass.Questions("Horizontal Daylight Opening")) = False Then
                    oGlass.Questions("Horizontal Daylight Opening").Visible = True
                End If

        End Select
        i = 1
        ' Walks Horizontal Applied 1, 2 and onward until a number has no question; only under a
        ' per-bar checkrail setup are all of their answers shown again.
        Do Until IsNothing(oGlass.Questions("Horizontal Applied " & i)) = True
            oQuest = oGlass.Questions("Horizontal Applied " & i)
            If IsNothing(oQuest) = False Then
                If JoineryI.HasCheckrail = True Then
                    If JoineryI.CheckrailSetup = CheckRailSetups.SelectperBar Then

                        oQuest.ShowAllAnswers()

                        ValidateCurrentAnswer(oQuest)

                    End If
                End If

            End If

            i = i + 1
        Loop


        i = 1
        ' The same walk for the vertical applied bars.
        Do Until IsNothing(oGlass.Questions("Vertical Applied " & i)) = True
            oQuest = oGlass.Questions("Vertical Applied " & i)
            If IsNothing(oQuest) = False Then
                If JoineryI.HasCheckrail = True Then
                    If JoineryI.CheckrailSetup = CheckRailSetups.SelectperBar Then

                        oQuest.ShowAllAnswers()

                        ValidateCurrentAnswer(oQuest)

                    End If
                End If

            End If

            i = i + 1
        Loop

    End Sub


    ''' <summary>
    ''' Applies only to Custom or Typical division types, and any other type hides both
    ''' bring-through questions and sets them to No. The horizontal half runs first and may fix
    ''' Number High, then the vertical half may fix Number Wide.
    ''' </summary>
    Private Sub SetBringThroughVisibility(ByVal oGlass As Glass, ByVal AllDosSame As Boolean)

        Dim Length As Single
        Dim Height As Single
        Dim DOStartX As Single
        Dim DOStartY As Single
        Dim WideQuestion As Question
        Dim HighQuestion As Question
        Dim CurrentGrilleBarList As GrilleBarList
        Dim Var As Integer
        Dim BarTypeExistsAndIsVisible As Boolean
        Dim BringBarsThroughQuestion As Question

        'Method 2: Just Hide the question we don's want shown, and lock the value equal to that of Glass #1

        GetDOHeight(oGlass, window, DOStartY, Height, JoineryI)
        ' DOStartY and Height, as left by the height call, feed the Cross spacing calculation
        ' below.
        GetDOWidth(oGlass, window, DOStartX, Length, JoineryI)
        Dim GlassCopyAvailable As Boolean = False
        ' When all openings share one layout, a glass whose start lies more than 0.0625 from
        ' glass(0) in X or Y copies glass(0)'s bring-through answers and hides the questions;
        ' glass(0), and any glass within that distance, makes its own choice.
        If AllDosSame = True Then
            If (Math.Abs(oGlass.StartX - Me.glass(0).StartX) <= 0.0625 And Math.Abs(oGlass.StartY - Me.glass(0).StartY) <= 0.0625) = False Then
                GlassCopyAvailable = True
            End If
        End If



        If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Custom") > 0 Or InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Typical") > 0 Then


            Dim PreviousGrilleBarList As GrilleBarList = GetPreviousHorizontalGrilleBars(oGlass)

            Dim PreviousBarsVerifyPointsAreOK As Boolean = ValidatePreviousGrilleBars(oGlass, PreviousGrilleBarList)
            Dim NumberOfPreviousHorizontalPoints As Integer = PreviousGrilleBarList.Count

            BringBarsThroughQuestion = oGlass.Questions("Bring Horizontal Bars Through")
            ' Diamond patterns never carry horizontal bars through; the count is zeroed after
            ' validation, so PreviousBarsVerifyPointsAreOK still reflects the real list.
            If Me.JoineryI.PatternType = PatternTypes.Diamond Then
                NumberOfPreviousHorizontalPoints = 0
            End If
            If GlassCopyAvailable = False Then
                ' When previous bars validate, a hidden or locked question is reopened on Yes.
                ' When they fail, the answer is forced to No, Yes is hidden and the question is
                ' locked. Otherwise Yes is restored if it was hidden and the question stays
                ' unlocked. With no previous bars the question is hidden, unlocked and set to No.
                If NumberOfPreviousHorizontalPoints >= 1 Then
                    If (BringBarsThroughQuestion.Visible = False Or BringBarsThroughQuestion.Locked = True) And PreviousBarsVerifyPointsAreOK = True Then
                        BringBarsThroughQuestion.CurrentAnswer = BringBarsThroughQuestion.Answers("Yes")
                        BringBarsThroughQuestion.Answers("Yes").Visible = True
                        BringBarsThroughQuestion.Locked = False
                    Else
                        If PreviousBarsVerifyPointsAreOK = False Then
                            BringBarsThroughQuestion.CurrentAnswer = BringBarsThroughQuestion.Answers("No")
                            BringBarsThroughQuestion.Answers("Yes").Visible = False
                            BringBarsThroughQuestion.Locked = True
                        Else
                            If PreviousBarsVerifyPointsAreOK = True And BringBarsThroughQuestion.Answers("Yes").Visible = False Then
                                BringBarsThroughQuestion.CurrentAnswer = BringBarsThroughQuestion.Answers("Yes")
                                BringBarsThroughQuestion.Answers("Yes").Visible = True
                                BringBarsThroughQuestion.Locked = False
                            Else
                                BringBarsThroughQuestion.Locked = False
                            End If
                        End If
                    End If
                    BringBarsThroughQuestion.Visible = True
                Else
                    BringBarsThroughQuestion.Visible = False
                    BringBarsThroughQuestion.Locked = False
                    BringBarsThroughQuestion.CurrentAnswer = BringBarsThroughQuestion.Answers("No")
                End If
            Else
                ' The answer is matched by BackendName against whatever glass(0) currently holds.
                BringBarsThroughQuestion.CurrentAnswer = BringBarsThroughQuestion.Answers(glass(0).Questions("Bring Horizontal Bars Through").CurrentAnswer.BackendName)
                BringBarsThroughQuestion.Visible = False
                BringBarsThroughQuestion.Locked = False

            End If


            HighQuestion = oGlass.Questions("Number High")

            If BringBarsThroughQuestion.CurrentStringValue = "Yes" Then

                If JoineryI.PatternType = PatternTypes.Cross Then
                    If oGlass.Questions("Grille Bar Spacing") IsNot Nothing Then
                        oGlass.Questions("Grille Bar Spacing").Locked = True
                        ' -1 marks that no bar has been seen yet, and the largest DrawStartY among
                        ' the previous bars is kept.
                        Dim LargestYDrawStart As Single = -1

                        For Each TestBar As GrilleBar In PreviousGrilleBarList
                            If LargestYDrawStart < 0 Or LargestYDrawStart < TestBar.DrawStartY Then
                                LargestYDrawStart = TestBar.DrawStartY
                            End If
                        Next
                        If LargestYDrawStart > 0 Then
                            ' Distance from the far edge to the centre of that bar; for example
                            ' DOStartY 2, Height 40, largest start 30 and bar 0.75 give 42 - 30 -
                            ' 0.375 = 11.625.
                            oGlass.Questions("Grille Bar Spacing").CurrentFloatValue = DOStartY + Height - LargestYDrawStart - Grilleapp.BarThickness / 2
                        End If
                        ' Cross patterns then take a single horizontal bar whatever the previous
                        ' count was.
                        NumberOfPreviousHorizontalPoints = 1
                    End If

                End If

                ' Number High is picked by position, the bar count itself or one more for
                ' daylights, so 2 previous bars give position 2 or 3; the Horizontal Specify
                ' questions are locked with it.
                If JoineryI.WideHighReference = WideHighReference.Number_Of_Bars Then
                    HighQuestion.CurrentAnswer = HighQuestion.Answers(NumberOfPreviousHorizontalPoints)
                Else
                    HighQuestion.CurrentAnswer = HighQuestion.Answers(NumberOfPreviousHorizontalPoints + 1)
                End If
                HighQuestion.Locked = True
                For Var = 1 To HighQuestion.Answers.Count

                    If oGlass.Questions("Horizontal Specify " & Var) IsNot Nothing Then
                        oGlass.Questions("Horizontal Specify " & Var).Locked = True
                    End If

                Next

            ElseIf InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Custom") > 0 Then

            End If

            BringBarsThroughQuestion = oGlass.Questions("Bring Vertical Bars Through")
            BringBarsThroughQuestion.Locked = False

            ' The vertical list is validated before Diamond patterns swap in an empty list, so
            ' VerticalPointsAreOK can still be True for a diamond.
            Dim PreviousVerticalBarList As GrilleBarList = GetPreviousVerticalGrilleBars(oGlass)

            Dim VerticalPointsAreOK As Boolean = ValidatePreviousGrilleBars(oGlass, PreviousVerticalBarList)
            If Me.JoineryI.PatternType = PatternTypes.Diamond Then
                PreviousVerticalBarList = New GrilleBarList()
            End If
            If GlassCopyAvailable = False Then

                If PreviousVerticalBarList.Count > 0 Then
                    ' Yes becomes the default only when the question was hidden before; a question
                    ' that was already visible keeps its answer.
                    If BringBarsThroughQuestion.Visible = False Then
                        BringBarsThroughQuestion.CurrentAnswer = BringBarsThroughQuestion.Answers("Yes")

                    End If
                    BringBarsThroughQuestion.Visible = True
                Else
                    BringBarsThroughQuestion.Visible = False
                    BringBarsThroughQuestion.CurrentAnswer = BringBarsThroughQuestion.Answers("No")

                End If

            Else
                BringBarsThroughQuestion.CurrentAnswer = BringBarsThroughQuestion.Answers(glass(0).Questions("Bring Vertical Bars Through").CurrentAnswer.BackendName)
                BringBarsThroughQuestion.Visible = False
            End If
            ' The switch to Yes is made only from No and only while Yes is still hidden; Yes is
            ' then shown or hidden according to the validation.
            If VerticalPointsAreOK = True Then
                If BringBarsThroughQuestion.Visible = True And BringBarsThroughQuestion.Answers("Yes").Visible = False And BringBarsThroughQuestion.CurrentStringValue = "No" Then
                    BringBarsThroughQuestion.CurrentAnswer = BringBarsThroughQuestion.Answers("Yes")

                End If
                BringBarsThroughQuestion.Answers("Yes").Visible = True
            Else
                BringBarsThroughQuestion.Answers("Yes").Visible = False
            End If

            ' Custom Aligned is offered from a separate point list, validated the same way, and
            ' VerticalPointsAreOK is reused to hold that result.
            CurrentGrilleBarList = GetPreviousPoints(oGlass)
            VerticalPointsAreOK = ValidatePreviousGrilleBars(oGlass, CurrentGrilleBarList)
            If VerticalPointsAreOK = True Then

                BringBarsThroughQuestion.Answers("Custom Aligned").Visible = True
            Else
                BringBarsThroughQuestion.Answers("Custom Aligned").Visible = False
            End If

            If BringBarsThroughQuestion.Visible = True Then
                ' The flag is set when the current answer is one that is now hidden, and the
                ' question then moves to its first visible answer.
                For Each VerticalAnswer As Answer In BringBarsThroughQuestion.Answers

                    If VerticalAnswer.StringValue = BringBarsThroughQuestion.CurrentStringValue Then
                        If VerticalAnswer.Visible = False Then
                            BarTypeExistsAndIsVisible = True
                        End If
                    End If
                Next
                If BarTypeExistsAndIsVisible = True Then
                    For Each VerticalAnswer As Answer In BringBarsThroughQuestion.Answers
                        If VerticalAnswer.Visible = True Then
                            BringBarsThroughQuestion.CurrentAnswer = VerticalAnswer
                            Exit For
                        End If
                    Next
                End If
            End If
            ' Custom Aligned takes its count from the point list instead of the previous vertical
            ' bars; Number Wide is then set by position as Number High was, and it is locked along
            ' with the Vertical Specify questions.
            If BringBarsThroughQuestion.CurrentStringValue = "Yes" Or BringBarsThroughQuestion.CurrentStringValue = "Custom Aligned" Then
                If BringBarsThroughQuestion.CurrentStringValue = "Custom Aligned" Then
                    PreviousVerticalBarList = CurrentGrilleBarList
                End If
                WideQuestion = oGlass.Questions("Number Wide")
                If JoineryI.WideHighReference = WideHighReference.Number_Of_Bars Then
                    WideQuestion.CurrentAnswer = WideQuestion.Answers(PreviousVerticalBarList.Count)
                Else
                    WideQuestion.CurrentAnswer = WideQuestion.Answers(PreviousVerticalBarList.Count + 1)
                End If

                WideQuestion.Locked = True
                For Var = 1 To WideQuestion.Answers.Count
                    If oGlass.Questions("Vertical Specify " & Var) IsNot Nothing Then
                        oGlass.Questions("Vertical Specify " & Var).Locked = True
                    End If
                Next
            End If
        Else

            ' HighQuestion is reused here for both bring-through questions.
            HighQuestion = oGlass.Questions("Bring Horizontal Bars Through")
            HighQuestion.Visible = False
            HighQuestion.CurrentAnswer = HighQuestion.Answers("No")
            HighQuestion = oGlass.Questions("Bring Vertical Bars Through")
            HighQuestion.Visible = False
            HighQuestion.CurrentAnswer = HighQuestion.Answers("No")


        End If

    End Sub

    ''' <summary>
    ''' The angles are compared against π, so they are in radians, while MinAngle is in degrees and
    ''' is converted (30 becomes 0.5236). Treating the two angles as two corners of a triangle, both
    ''' the third corner π - (a + b) and its supplement a + b must lie between the minimum and π.
    ''' For example, a = b = 0.785 gives 1.571 for both and passes, while a = b = 1.4 leaves 0.342
    ''' and fails.
    ''' </summary>
    Private Function ValidateDiamondAngle(ByVal BarXAngle As Single, ByVal BaryAngle As Single, ByVal MinAngle As Single) As Boolean


        Dim TestAngle As Single = (MinAngle / 360) * (2 * Math.PI)
        Dim ATangent As Single
        Dim BTangent As Single
        Dim CurrentBar As Single

        ATangent = BaryAngle
        BTangent = BarXAngle
        CurrentBar = Math.PI - (ATangent + BTangent)
        Dim CurrentBarMin As Single = Math.PI - CurrentBar
        ValidateDiamondAngle = True
        If (CurrentBar < TestAngle Or CurrentBarMin < TestAngle) Then
            ValidateDiamondAngle = False
        Else
            If CurrentBar > Math.PI Or CurrentBarMin > Math.PI Then
                ValidateDiamondAngle = False
            Else
                ValidateDiamondAngle = True
            End If
        End If

        Return ValidateDiamondAngle

    End Function

End Class
