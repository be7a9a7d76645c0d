Imports System.Math
Imports ZALDETIA.DataAccessInterface
Imports VB = Microsoft.VisualBasic
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.BasePatternLibrary
Imports SQL = ZALDETIA.DataAccessInterface.DataAccessInterface

Partial Public MustInherit Class RectangleBasePattern
    Inherits PatternLibrary
#Region " Control Methods "

    ''' <summary>
    ''' This sets which Number Wide and Number High answers fit the DO size and lite limits. It then
    ''' narrows the diamond, checkrail, daylight opening and applied-bar questions to match.
    ''' </summary>
    Private Sub SetAnswerVisibility(ByVal oGlass As Glass)

        Dim nNumAns As Integer
        Dim oAnsList As AnswerList
        Dim x As Integer

        Dim CurControlQ As Question
        Dim JoineryInfo As JoineryInfoRectangle
        Dim oAnswer As Answer

        Dim TempVal As Single
        Dim DOVal As Single

        JoineryInfo = GetJoineryTypeForPatternRectangle(oGlass)

        'windowwidth snd high for answer visibility is the diff btwn shadowline and DO minus the difference in these offsets

        Dim NumQ As Question
        Dim GlassPanelWidth As Single
        Dim GlassPanelHeight As Single
        Dim Count_high As Integer
        For Count_high = 0 To 1
            x = 0

            ''''''preserve these values because they are passed ByRef later and 
            ''''''changed to 0 via GetDOWidth & GetDOHeight calls below.
            Dim OffsetSave As Single() = New Single(2) {}
            OffsetSave(0) = JoineryInfo.LightSpeedWidthOffset
            OffsetSave(1) = JoineryInfo.LightSpeed_SillOffset
            OffsetSave(2) = JoineryInfo.LightSpeed_HeadOffset

            ''''''now set the offsets back to their imports from the field          
            JoineryInfo.LightSpeedWidthOffset = JoineryInfo.LightSpeedWidthOffset_ForAnswerVis
            ' Sill and head both take the same height offset while answer visibility is worked
            ' out.
            JoineryInfo.LightSpeed_SillOffset = JoineryInfo.LightSpeedHeightOffset_ForAnswerVis
            JoineryInfo.LightSpeed_HeadOffset = JoineryInfo.LightSpeedHeightOffset_ForAnswerVis

            Dim TheQ As Question
            If Count_high = 0 Then
                TheQ = oGlass.Questions("Number Wide")
                GetDOWidth(oGlass, window, GlassPanelWidth, DOVal, JoineryInfo)
                'Check, do all glass have the same DO width? If so, use the smallest glass
                'so we ensure that all glass has valid patterns
                If JoineryInfo.AllDOsSame Then
                    Dim SmallestGlass As Glass = Nothing
                    Dim TestGlass As Glass
                    ' This picks the glass with the smallest Width; on a tie the first one found
                    ' is kept. With an empty list the DO value from oGlass stands.
                    For Each TestGlass In glass
                        If Not SmallestGlass Is Nothing Then
                            If TestGlass.Width < SmallestGlass.Width Then
                                SmallestGlass = TestGlass
                            End If
                        Else
                            SmallestGlass = TestGlass
                        End If
                    Next
                    If Not SmallestGlass Is Nothing Then GetDOWidth(SmallestGlass, window, GlassPanelWidth, DOVal, JoineryInfo)
                End If
                nNumAns = 1

            Else
                TheQ = oGlass.Questions("Number High")
                GetDOHeight(oGlass, window, GlassPanelHeight, DOVal, JoineryInfo)
                If JoineryInfo.AllDOsSame Then
                    Dim SmallestGlass As Glass = Nothing
                    Dim TestGlass As Glass
                    For Each TestGlass In glass
                        If Not SmallestGlass Is Nothing Then
                            If TestGlass.Height < SmallestGlass.Height Then
                                SmallestGlass = TestGlass
                            End If
                        Else
                            SmallestGlass = TestGlass
                        End If
                    Next
                    If Not SmallestGlass Is Nothing Then GetDOHeight(SmallestGlass, window, GlassPanelHeight, DOVal, JoineryInfo)
                End If
                nNumAns = 1
            End If
            'retrieve original questions values
            JoineryInfo.LightSpeedWidthOffset = OffsetSave(0)
            JoineryInfo.LightSpeed_SillOffset = OffsetSave(1)
            JoineryInfo.LightSpeed_HeadOffset = OffsetSave(2)

            If Not IsNothing(oGlass.Questions("Grille Division Type")) Then
                If oGlass.Questions("Grille Division Type").CurrentStringValue = "None" Then nNumAns = 1
            End If

            oAnsList = TheQ.Answers
            ' These start values mean "no limit found" until the loop finds a failing count.
            Dim low As Integer = Integer.MaxValue
            Dim high As Integer = Integer.MinValue

            For x = 1 To oAnsList.Count
                '' '''*******************************************************************************************************
                ''' This control had been "CheckAllDLO" so that it calulated correctly if both directions. So the value passed in may
                ''' not be the correct panel size, so lets get it.
                ''' 
                ''' This is done so that we can determine which DO width is the smallest, if controlling for vertical division
                ''' which requires the DO width. If controlling for horizontal division, then the DO height must be used. A change was
                ''' completed that compares the long side of the DO to the short side of the DO (.DOHeight, .DOWidth) and determines
                ''' which number of wides/highs equals the shortest. Instead of comparing the dimensioins of the sticks to determine
                ''' wide and high settings.
                ''' 
                ''' This is implaied because the check rails have not yet been set to anything. So this is true because the check rail
                ''' number q's should be called after the wide/high q's
                ''' 
                ''' This means the wides are driving the spacing of the bars, which according to the formula MAX one control per glass 
                ''' per joinery type end up with the same number of bars, would mean that the shortest dimension of DO values should be used
                ''' 
                ''' *******************************************************************************************************

                TempVal = CType(IIf(JoineryInfo.DivisionType = DivisionType.CombinationbarsIL, (DOVal - Grilleapp.BarThickness * (x - 1)) / x, DOVal / x - Grilleapp.BarThickness), Single)

                'The sharedLibrary and database have DLO information. Passed in from here.
                Dim MaxDLO As Single = JoineryInfo.MaxDLODistance
                Dim MinDLO As Single = JoineryInfo.MinDLODistance
                'If the bars are the first and last bar of the glass, then use these Minimum values.
                If x < 3 Then
                    MinDLO = JoineryInfo.MinDLODistance_First
                End If

                ' low becomes the smallest lite count whose lite is under the minimum by more than
                ' 0.00001. Lites only shrink as x grows, so every count from low up is too small.
                ' If no count fails, low stays at Integer.MaxValue and nothing is hidden for the
                ' minimum.
                If (TempVal < MinDLO AndAlso Abs(TempVal - MinDLO) > 0.00001) Then low = Min(x, low)
                ' high becomes the largest lite count whose lite is over the maximum by more than
                ' 1/128. Counts at or below it give lites that are too large. A MaxDLO of zero or
                ' less turns this check off.
                If (MaxDLO > 0 AndAlso TempVal > MaxDLO AndAlso Abs(TempVal - MaxDLO) > 1.0# / 128.0#) Then high = Max(x, high)

            Next

            ' An X pattern overrides the computed limit, so the minimum check never decides the
            ' cutoff in that case.
            If JoineryInfo.XPatternValid Then low = 2

            Select Case JoineryInfo.WideHighReference
                Case WideHighReference.High
                    ' With the High reference, answer values are one less than the lite count x
                    ' (the diamond code adds 1 back). So nNumAns and low are shifted down to match
                    ' the answer values.
                    nNumAns -= 1
                    low -= 1
            End Select

            For x = 0 To oAnsList.Count
                oAnswer = Nothing
                oAnswer = oAnsList.Item(CStr(x))

                If Not oAnswer Is Nothing Then
                    ' Answers below low stay visible, and the nNumAns answer is always kept.
                    ' Others are hidden. A current answer that falls on a hidden value is moved to
                    ' low - 1, the largest count that still passes the minimum.
                    If oAnswer.FloatValue < low Then
                        oAnswer.Visible = True
                    ElseIf oAnswer.FloatValue = nNumAns Then
                        oAnswer.Visible = True
                    Else
                        If TheQ.CurrentFloatValue = oAnswer.FloatValue AndAlso oAnswer.FloatValue >= low Then
                            TheQ.SetCurrentAnswerAndAnsweredBy(TheQ.Answers.Item(CStr(low - 1)), AnsweredBy.Rule)
                        End If
                        oAnswer.Visible = False
                    End If

                    ' This runs after the minimum rule, so the maximum rule can also hide the
                    ' nNumAns answer. The current answer is not moved here.
                    If (oAnswer.Visible) AndAlso oAnswer.FloatValue <= high Then
                        oAnswer.Visible = False
                    End If
                End If
            Next
            ValidateCurrentAnswer(TheQ)
        Next

        If JoineryInfo.WideHighReference = WideHighReference.Wide Then
            ' Under the Wide reference, 0 means no lites and is never offered in either direction.
            If TryCast(oGlass.Questions("Number Wide").Answers(0), Answer) IsNot Nothing Then
                oGlass.Questions("Number Wide").Answers(0).Visible = False
            End If
            If TryCast(oGlass.Questions("Number High").Answers(0), Answer) IsNot Nothing Then
                oGlass.Questions("Number High").Answers(0).Visible = False
            End If
        End If

        ' AN-13129 : Now that low pattern (which includes 0W, 0H) is visible for all pattern in portrait, we need to enforce 1W, 1H for rectangle pattern. May add other pattern for later version.
        Select Case JoineryInfo.PatternType
            Case PatternTypes.Diamond ' Diamond must be 3,3, 4,3 ect...do not change them.
            Case Else
                'AN-12286: when the div was none, and no vertical or horizontal div (in PREP) was done, 
                'then the vertical and horizontal dimeniosn pictures were displayed with a grid. 
                If oGlass.Questions("Grille Division Type").CurrentStringValue = "None" Then
                Else
                    If JoineryInfo.WideHighReference = WideHighReference.Wide Then
                        ' A single lite both ways would show no grid. So 1 high is hidden, and 2
                        ' is offered if nothing else is left.
                        If oGlass.Questions("Number Wide").CurrentFloatValue = 1 Then
                            oGlass.Questions("Number High").Answers("1").Visible = False
                            If oGlass.Questions("Number High").VisibleAnswerCount = 0 Then oGlass.Questions("Number High").Answers("2").Visible = True
                        End If
                    ElseIf JoineryInfo.WideHighReference = WideHighReference.High Then
                        ' This is the same rule in High-reference values, where 0 means a single
                        ' lite.
                        If oGlass.Questions("Number Wide").CurrentFloatValue = 0 Then
                            oGlass.Questions("Number High").Answers("0").Visible = False
                            If oGlass.Questions("Number High").VisibleAnswerCount = 0 Then oGlass.Questions("Number High").Answers("1").Visible = True
                        End If
                    End If
                End If

        End Select
        ValidateCurrentAnswer(oGlass.Questions("Number Wide"))
        ValidateCurrentAnswer(oGlass.Questions("Number High"))

        ' Hide the final answer if there is already a single wide or high for rectangle patterns
        ' Rectangle - J.52.1
        If JoineryInfo.PatternType = PatternTypes.Rectangle Or JoineryInfo.PatternType = PatternTypes.PrairieSDH Or JoineryInfo.PatternType = PatternTypes.PerimeterSDH Then
            ' WideHighIndex is the answer value that means a single lite: 1 under Wide and 0 under
            ' High.
            Dim WideHighIndex As Integer = 1
            If JoineryInfo.WideHighReference = WideHighReference.High Then
                WideHighIndex = 0
            End If


            ' When wide is a single lite, the single-lite high answer is hidden. If high was on
            ' it, the first visible high answer is taken.
            If oGlass.Questions("Grille Division Type").CurrentStringValue <> "None" AndAlso oGlass.Questions("Number Wide").CurrentFloatValue = WideHighIndex Then
                oGlass.Questions("Number High").Answers(CStr(WideHighIndex)).Visible = False
                If oGlass.Questions("Number High").CurrentFloatValue = WideHighIndex Then
                    Dim oQAnswer As Answer
                    For Each oQAnswer In oGlass.Questions("Number High").Answers
                        If oQAnswer.Visible Then
                            oGlass.Questions("Number High").SetCurrentAnswerAndAnsweredBy(oQAnswer)
                            Exit For
                        End If
                    Next
                End If
            End If
        End If

        ' DIAMOND  (LAYOUT ANGLE)
        If JoineryInfo.PatternType = PatternTypes.Diamond Then
            'This controls the Lite by Lite layout

            Dim NumHigh As Integer
            Dim NumWide As Integer


            ' NumWide and NumHigh are always lite counts here; High-reference answers are one
            ' less.
            If JoineryInfo.WideHighReference = WideHighReference.Wide Then
                NumWide = CType(oGlass.Questions("Number Wide").CurrentFloatValue, Integer)
            Else
                NumWide = CType(oGlass.Questions("Number Wide").CurrentFloatValue, Integer) + 1
            End If
            Dim LiteWidth As Single = (oGlass.DOWidth - Grilleapp.BarThickness * (NumWide - 1)) / NumWide

            Dim xCord() As Single
            ' xCord holds NumWide + 1 entries: the DO start, each bar centre, then the DO end,
            ' which overwrites the last computed centre.
            ReDim xCord(NumWide)
            If NumWide > 0 Then
                xCord(0) = oGlass.DOStartX
                xCord(1) = oGlass.DOStartX + LiteWidth + (Grilleapp.BarThickness / 2)
                For x = 2 To NumWide
                    xCord(x) = xCord(x - 1) + LiteWidth + Grilleapp.BarThickness
                Next
                xCord(UBound(xCord)) = oGlass.DOStartX + oGlass.DOWidth
            End If

            NumQ = oGlass.Questions("Number High")

            ' For each high answer, calculate the angle
            Dim i As Integer
            Dim oAllowedAnswer As Answer

            For Each oAllowedAnswer In NumQ.Answers
                If oAllowedAnswer.BackendName <> "Unanswered" Then
                    If JoineryInfo.WideHighReference = WideHighReference.Wide Then
                        NumHigh = CType(oAllowedAnswer.FloatValue, Integer)
                    Else
                        NumHigh = CType(oAllowedAnswer.FloatValue, Integer) + 1
                    End If
                    If NumHigh >= 1 Then
                        Dim LiteHeight As Single = (oGlass.DOHeight - Grilleapp.BarThickness * (NumHigh - 1)) / NumHigh

                        Dim yCord() As Single
                        ReDim yCord(NumHigh)
                        yCord(0) = oGlass.DOStartY
                        yCord(1) = oGlass.DOStartY + LiteHeight + (Grilleapp.BarThickness / 2)
                        Dim y As Integer
                        For y = 2 To NumHigh - 1
                            yCord(y) = yCord(y - 1) + LiteHeight + Grilleapp.BarThickness
                        Next
                        yCord(UBound(yCord)) = oGlass.DOStartY + oGlass.DOHeight
                        ' There is one diagonal per lite wide plus one per lite high, less one:
                        ' NumWide + NumHigh - 1.
                        Dim numPoints As Integer = UBound(xCord)
                        numPoints += UBound(yCord) - 1
                        Dim angles() As Single
                        Dim x1 As Single
                        Dim x2 As Single
                        Dim y1 As Single
                        Dim y2 As Single
                        ReDim angles(numPoints)
                        ' Each diagonal starts on the DOStartX edge (walking up through yCord) or
                        ' the DOStartY edge. It ends on the far Y edge or the far X edge, so the
                        ' lines sweep corner to corner across the grid.
                        For x = 1 To numPoints
                            If x <= UBound(yCord) Then
                                x1 = oGlass.DOStartX
                                y1 = yCord(UBound(yCord) - x)
                            Else
                                x1 = xCord(x - UBound(yCord))
                                y1 = oGlass.DOStartY
                            End If
                            If x <= UBound(xCord) Then
                                x2 = xCord(x)
                                y2 = oGlass.DOStartY + oGlass.DOHeight
                            Else
                                x2 = oGlass.DOStartX + oGlass.DOWidth
                                y2 = yCord(UBound(yCord) - (x - UBound(xCord)))
                            End If
                            angles(x) = CType(SharedLibrary.DrawingHelpers.GetAngle(x1, y1, x2, y2), Single)
                        Next
                        Dim AlwaysValid As Boolean = True

                        ' Every pair of diagonals is checked, including a diagonal with itself.
                        ' One failing pair hides that high answer.
                        For x = 1 To UBound(angles)
                            For i = x To UBound(angles)
                                AlwaysValid = ValidateDiamondAngle(angles(x), angles(i), JoineryInfo.DiamondMinAngle)
                                If Not AlwaysValid Then Exit For
                            Next

                            If Not AlwaysValid Then Exit For
                        Next

                        If Not AlwaysValid Then
                            oAllowedAnswer.Visible = False
                        End If
                    Else
                        oAllowedAnswer.Visible = False
                    End If
                End If

            Next
        End If

        'Check rail logic
        CurControlQ = oGlass.Questions("Checkrail Orientation")
        If Not IsNothing(CurControlQ) Then

            For Each oAnswer In CurControlQ.Answers
                Select Case JoineryInfo.CheckrailSetup
                    Case CheckRailSetups.Horizontal
                        If oAnswer.BackendName = "Horizontal" Then
                            oAnswer.Visible = True
                        Else
                            oAnswer.Visible = False
                        End If
                    Case CheckRailSetups.Vertical
                        If oAnswer.BackendName = "Vertical" Then
                            oAnswer.Visible = True
                        Else
                            oAnswer.Visible = False
                        End If
                    Case CheckRailSetups.VerticalAndHorizontal
                        oAnswer.Visible = False
                        If oAnswer.BackendName = "Horizontal" Then
                            ' Under VerticalAndHorizontal, an orientation is offered only when
                            ' that direction has more than one division.
                            If oGlass.Questions("Number High").CurrentFloatValue > 1 Then oAnswer.Visible = True
                        ElseIf oAnswer.BackendName = "Vertical" Then
                            If oGlass.Questions("Number Wide").CurrentFloatValue > 1 Then oAnswer.Visible = True
                        Else
                            oAnswer.Visible = False
                        End If
                End Select
                ' The "No" answer is set visible after the setup switch, so it is offered in every
                ' setup.
                If oAnswer.DisplayName = "No" Then oAnswer.Visible = True
            Next
            ValidateCurrentAnswer(CurControlQ)

            Dim CheckrailBarCount As Single
            ' For any other orientation, such as "No", the count stays 0, so no bar number answers
            ' are shown.
            Select Case CurControlQ.CurrentStringValue
                Case "Horizontal"
                    CheckrailBarCount = oGlass.Questions("Number High").CurrentFloatValue
                Case "Vertical"
                    CheckrailBarCount = oGlass.Questions("Number Wide").CurrentFloatValue
            End Select

            Select Case JoineryInfo.WideHighReference
                Case WideHighReference.Wide
                    ' With the Wide reference the value counts lites, so bars are one fewer.
                    ' Example: 4 high gives 3 checkrail bars.
                    CheckrailBarCount -= 1 'If lites are wide, then we don't show the last one.
                Case WideHighReference.High
            End Select

            CurControlQ = oGlass.Questions("Checkrail Bar Number")
            If Not IsNothing(CurControlQ) Then
                CurControlQ.HideAllAnswers() 'Make all answers invisible
                Dim ix As Integer
                For ix = 1 To CInt(CheckrailBarCount) 'Then make only the allowed ones visible
                    If Not IsNothing(CurControlQ.Answers(CStr(ix))) Then CurControlQ.Answers(CStr(ix)).Visible = True
                Next

                'Auto select the middle, if it makes sense to do so. AN-12234
                If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Typical") > 0 Then
                    ' CheckrailBarCount + 1 <> 1 just means at least one checkrail bar.
                    If CheckrailBarCount + 1 <> 1 _
                    AndAlso JoineryInfo.CheckrailThickness > 0 _
                    AndAlso (JoineryInfo.CheckrailSetup = CheckRailSetups.Horizontal _
                    Or JoineryInfo.CheckrailSetup = CheckRailSetups.VerticalAndHorizontal) Then
                        ' Trying to set middle to current answer in random cases and errors out the model. Assigning
                        ' to default (answered by coded) because this is what it is. AN-13538
                        Try
                            ' The middle bar is CInt((count + 1) / 2), and CInt rounds halves to
                            ' even. A count of 3 gives 2, 4 gives 2 (from 2.5), and 6 gives 4
                            ' (from 3.5). Any error from the lookup or the set is swallowed, and
                            ' the current answer stays as it was.
                            CurControlQ.SetCurrentAnswerAndAnsweredBy(CurControlQ.Answers(CInt((CheckrailBarCount + 1) / 2).ToString()))
                        Catch
                            ' AN-13867/AN-14390 
                            ' I'm fine with calcultor defaulting to nothing here 
                            ' in the case where the glass has a number of check 
                            ' rails (bars) that won't have a middle position.
                        End Try
                    End If
                End If
            End If
        End If

        'Daylight Openings
        Select Case JoineryInfo.PatternType
            Case PatternTypes.PrairieSDH, PatternTypes.PerimeterSDH
                If Not IsNothing(oGlass.Questions("Vertical Daylight Opening")) Then
                    oGlass.Questions("Vertical Daylight Opening").Visible = True
                End If
                If Not IsNothing(oGlass.Questions("Horizontal Daylight Opening")) Then
                    oGlass.Questions("Horizontal Daylight Opening").Visible = True
                End If
        End Select

        x = 1
        ' The applied questions are numbered 1, 2, 4, 8 and so on. The loop stops at the first
        ' missing power of two.
        Do Until (IsNothing(oGlass.Questions("Horizontal Applied " & CStr(x))))
            CurControlQ = oGlass.Questions("Horizontal Applied " & CStr(x))
            If Not IsNothing(CurControlQ) Then
                If JoineryInfo.HasCheckrail AndAlso JoineryInfo.CheckrailSetup = CheckRailSetups.SelectperBar Then
                    CurControlQ.ShowAllAnswers()
                    ValidateCurrentAnswer(CurControlQ)
                End If
            End If
            x = x * 2
        Loop

        x = 1
        Do Until (IsNothing(oGlass.Questions("Vertical Applied " & CStr(x))))
            CurControlQ = oGlass.Questions("Vertical Applied " & CStr(x))
            If Not IsNothing(CurControlQ) Then
                If JoineryInfo.HasCheckrail AndAlso JoineryInfo.CheckrailSetup = CheckRailSetups.SelectperBar Then
                    CurControlQ.ShowAllAnswers()
                    ValidateCurrentAnswer(CurControlQ)
                End If
            End If
            x = x * 2
        Loop

    End Sub

#End Region
#Region " Standard Pattern Methods "

    Public Overrides Sub SetDefaultVisibility(ByVal SourceGlass As Glass)
        '*******************************************************************************************************
        'Description:   Setting default visibility of q's based on information other than joinery strings 
        '*******************************************************************************************************
        MyBase.SetDefaultVisibility(SourceGlass)

        Dim i As Integer = 0
        Dim TheQ As Question = Nothing
        Dim JoineryInfo As JoineryInfoRectangle = Nothing
        JoineryInfo = GetJoineryTypeForPatternRectangle(SourceGlass)

        i = 1
        Dim IsVisibleDefault As Boolean = False
        For Each oGlass As Glass In glass
            IsVisibleDefault = False
            ' Under AllDOsSame, the renamed questions show by default only on the first glass in
            ' the list. Otherwise they show on every glass. An empty glass list leaves them
            ' hidden.
            If (oGlass Is SourceGlass AndAlso i = 1) Or Not JoineryInfo.AllDOsSame Then
                IsVisibleDefault = True
                Exit For
            End If
            i += 1
        Next

        Dim QSet As List(Of String) = GetQuestionsToRename(SourceGlass)

        For Each TheQName As String In QSet
            TheQ = SourceGlass.Questions(TheQName)
            If Not TheQ Is Nothing Then

                TheQ.Visible = IsVisibleDefault
            End If
        Next
    End Sub

    Public Overrides Function GetGlassDescription(ByVal oGlass As Glass, ByVal FullGlassList As GlassList, ByVal oWindow As AWindow, ByRef Joinery As JoineryInfo) As String
        Dim JoineryInfo As JoineryInfoRectangle = GetJoineryTypeForPatternRectangle(oGlass)

        ''''''If the DOs are the same, we will just name the pattern simply. 
        If JoineryInfo.AllDOsSame Then
            Return ""
        Else

            Return MyBase.GetGlassDescription(oGlass, FullGlassList, oWindow, Joinery)
        End If

    End Function

    Private Function ValidateDiamondAngle(ByVal BarXAngle As Single, ByVal BaryAngle As Single, ByVal MinAngle As Single) As Boolean
        Dim Angle3 As Single
        Dim Angle1 As Single
        Dim Angle2 As Single
        ' MinAngle arrives in degrees and is turned into radians; 30 degrees gives 0.5236. The bar
        ' angles are compared against PI, so they are treated as radians.
        MinAngle = CType(MinAngle / 360 * 2.0# * PI, Single)
        'We need to know the angle at which the corner intersects our other bar
        Angle1 = CType(BaryAngle, Single)
        Angle2 = CType(BarXAngle, Single)

        ' calculate the angle in the corner.
        Angle3 = CType(PI - ((Angle1 + Angle2)), Single)

        Dim Angle4 As Single
        Angle4 = CType(PI - Angle3, Single)

        Dim AllValid As Boolean = True

        If Angle3 < MinAngle Or Angle4 < MinAngle Then
            AllValid = False
        ElseIf Angle3 > PI Or Angle4 > PI Then

            AllValid = False

        Else
            AllValid = True
        End If

        Return AllValid
    End Function

#End Region

End Class
