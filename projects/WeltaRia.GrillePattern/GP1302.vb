''' <summary>
''' GP1302 is a prairie grille pattern that adjusts its base pattern's question filtering, joinery
''' setup, standard properties and carried-over bars. Question filtering records, for each glass,
''' whether its horizontal and vertical bar answers are off-centre. It locks the grille division
''' type for certain door types, runs the base filtering again, and then shows the daylight-opening
''' questions on the last glass. Joinery setup sets the minimum daylight opening and passes the
''' joinery info to SetupSupportBars. That method decides from the grille application, bar size,
''' spacers, glass shape and offsets whether full support bars fit. GetLadderCount supplies it with
''' per-side ladder counts.
''' </summary>
Public Class GP1302
    Inherits PrairieBasePattern
#Region "Constructor"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Overridable Subs and Functions"
    ''' <summary>
    ''' Sets question visibility and locks across every glass, calling the base filtering twice:
    ''' once at the start and once between the two glass loops.
    ''' </summary>
    Public Overrides Sub GrillePatternQuestionFiltering(ByVal SourceGlass As WeltaRia.Glass)
        MyBase.GrillePatternQuestionFiltering(SourceGlass)


#Region "Get Doors"
        ' AnswerList1 collects one flag per glass for horizontal bars and AnswerList does the same
        ' for vertical bars. A glass whose bar question is missing or unanswered adds no entry.
        Dim AnswerList1 As New List(Of Boolean)
        Dim AnswerList As New List(Of Boolean)


        ' These door conditions are evaluated once per call and reused by both glass loops.
        Dim IsUltraDoor As Boolean = PatternLibrary.CallCustomConditionLibrary("IsUltra", window)
        Dim IsFSCExteriorDoors As Boolean = PatternLibrary.CallCustomConditionLibrary("IsFSCExteriorDoor", window)
        Dim IsFSCSwinginDoortransom As Boolean = PatternLibrary.CallCustomConditionLibrary("IsFSCSwingingDoorTransom", window)
        Dim IsFSCSlidingDoor As Boolean = PatternLibrary.CallCustomConditionLibrary("IsFSCSlidingDoor", window)
        Dim IsFSCSlidingDoorTransom As Boolean = PatternLibrary.CallCustomConditionLibrary("IsFSCSlidingDoorTransom", window)
        Dim bIsKDoor As Boolean = PatternLibrary.CallCustomConditionLibrary("IsNewKDoorPanels", window)
        For Each SGlass As Glass In glass
            Dim oQuestion As Question = Nothing
            oQuestion = SGlass.Questions.Item("Horizontal Bars")
            If Not oQuestion Is Nothing AndAlso Not oQuestion.CurrentAnswer Is Nothing Then
                ' "Centered" and "None" record False; any other backend name records True and
                ' makes the matching daylight opening question visible later.
                Select Case oQuestion.CurrentAnswer.BackendName
                    Case "Centered", "None"
                        AnswerList1.Add(False)
                    Case Else
                        AnswerList1.Add(True)
                End Select
            End If
            oQuestion = SGlass.Questions.Item("Vertical Bars")
            If Not oQuestion Is Nothing AndAlso Not oQuestion.CurrentAnswer Is Nothing Then
                Select Case oQuestion.CurrentAnswer.BackendName
                    Case "Centered", "None"
                        AnswerList.Add(False)
                    Case Else
                        AnswerList.Add(True)
                End Select
            End If

            ' The new K-door panel check comes first, so the Ultra/FSC branch below is only tried
            ' for glass that is not a new K door.
            If PatternLibrary.CallCustomConditionLibrary("IsNewKDoorPanels", window) Then


                If Not (window.QuestionGroups.Item("Unit") Is Nothing) Then

                    If Not (window.QuestionGroups("Unit").Questions.Item("Panel Style") Is Nothing) Then


                        If Not (window.QuestionGroups("Unit").Questions.Item("Panel Style").CurrentAnswer Is Nothing) Then


                            ' Only when the unit's panel style help text contains "MARGINAL" is
                            ' the division type locked and its Custom answer hidden.
                            If window.QuestionGroups("Unit").Questions.Item("Panel Style").CurrentAnswer.HelpDescription.Contains("MARGINAL") Then
                                SGlass.Questions.Item("Grille Division Type").Locked = True
                                SGlass.Questions.Item("Grille Division Type").Answers.Item("Custom").Visible = False
                                ' The current answer is re-checked after Custom is hidden, so the
                                ' question does not keep a choice the user can no longer see.
                                GrillePatternHelperFunctions.ValidateCurrentAnswer(SGlass.Questions.Item("Grille Division Type"))
                            End If

                        End If

                    End If
                End If


            ElseIf IsUltraDoor And (IsFSCExteriorDoors Or IsFSCSwinginDoortransom Or IsFSCSlidingDoor Or IsFSCSlidingDoorTransom) And (Grilleapp.GAI = 10 Or Grilleapp.GAI = 15) Then


                ' This branch is reached for Ultra doors of any of the four FSC door kinds when
                ' GAI is 10 or 15. The And/Or operators evaluate every operand, but all of them
                ' are booleans computed earlier.
                SGlass.Questions.Item("Grille Division Type").Answers.Item("Custom").Visible = False
                SGlass.Questions.Item("Grille Division Type").Locked = True
                GrillePatternHelperFunctions.ValidateCurrentAnswer(SGlass.Questions.Item("Grille Division Type"))
            End If


        Next
#End Region
        ' The second base call comes after the first loop, so the loop below must apply the lock
        ' and the Custom hiding again to leave them in force at the end.
        MyBase.GrillePatternQuestionFiltering(SourceGlass)
        ' This loop repeats the first loop's door rules without re-validating the current answer
        ' and without collecting bar flags.
        For Each SGlass As Glass In glass

            If PatternLibrary.CallCustomConditionLibrary("IsNewKDoorPanels", window) Then


                If Not (window.QuestionGroups.Item("Unit") Is Nothing) Then

                    If Not (window.QuestionGroups("Unit").Questions.Item("Panel Style") Is Nothing) Then


                        If Not (window.QuestionGroups("Unit").Questions.Item("Panel Style").CurrentAnswer Is Nothing) Then


                            If window.QuestionGroups("Unit").Questions.Item("Panel Style").CurrentAnswer.HelpDescription.Contains("MARGINAL") Then
                                SGlass.Questions.Item("Grille Division Type").Locked = True
                                SGlass.Questions.Item("Grille Division Type").Answers.Item("Custom").Visible = False
                            End If

                        End If

                    End If
                End If


            ElseIf IsUltraDoor And (IsFSCExteriorDoors Or IsFSCSwinginDoortransom Or IsFSCSlidingDoor Or IsFSCSlidingDoorTransom) And (Grilleapp.GAI = 10 Or Grilleapp.GAI = 15) Then


                SGlass.Questions.Item("Grille Division Type").Answers.Item("Custom").Visible = False
                SGlass.Questions.Item("Grille Division Type").Locked = True
            End If
        Next

        ' The daylight opening questions are shown or hidden only on the last glass, using the
        ' flags gathered from all glass.
        Dim OGlass As Glass = glass.Item(glass.Count - 1)
        If Not OGlass Is Nothing Then
            Dim oQuestion As Question = Nothing
            oQuestion = OGlass.Questions.Item("Horizontal Bar Daylight Opening")
            If Not oQuestion Is Nothing Then
                Dim bAnswer As Boolean = False
                If Not AnswerList1 Is Nothing Then
                    ' The loop ORs the flags together, so a single off-centre glass shows the
                    ' question. For example, [False, True] gives True, while an empty list leaves
                    ' it False and hidden.
                    For Each blnValue As Boolean In AnswerList1
                        bAnswer = blnValue Or bAnswer
                    Next
                    oQuestion.Visible = bAnswer
                End If
            End If
            oQuestion = OGlass.Questions.Item("Vertical Bar Daylight Opening")
            If Not oQuestion Is Nothing Then
                Dim bAnswer As Boolean = False
                If Not AnswerList Is Nothing Then
                    For Each blnValue As Boolean In AnswerList
                        bAnswer = blnValue Or bAnswer
                    Next
                    oQuestion.Visible = bAnswer
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Takes the joinery info the base method filled in, narrows it to the prairie type, and adds
    ''' the minimum daylight opening and the support bar settings.
    ''' </summary>
    Public Overrides Sub SetJoineryTypeForPattern(ByVal SourceWindow As WeltaRia.AWindow, ByVal SourceGlass As WeltaRia.Glass, ByRef JoineryI As BasePatternLibrary.JoineryInfo)
        MyBase.SetJoineryTypeForPattern(SourceWindow, SourceGlass, JoineryI)

        ' DirectCast throws if the base supplied a joinery object that is not JoineryInfoPrairie.
        Dim myJI As JoineryInfoPrairie = DirectCast(JoineryI, JoineryInfoPrairie)
        myJI.MinDaylightOpening = Grilleapp.MinDistance

        ' This runs after the base call, so the DivisionStartPoint and DivisionEndPoint read
        ' inside SetupSupportBars are the ones the base set.
        SetupSupportBars(myJI, SourceGlass, window)

    End Sub

    ''' <summary>
    ''' Overrides the base standard properties with a daylight opening size of 4 and one spoke, and
    ''' turns on use of the standard pattern.
    ''' </summary>
    Public Overrides Sub GetStandardPatternProperties(ByVal SourceGlass As WeltaRia.Glass, ByRef oStandardProperties As BasePatternLibrary.StandardsProperties)
        MyBase.GetStandardPatternProperties(SourceGlass, oStandardProperties)
        Dim myStdProp As StandardsPropertiesPrairie = CType(oStandardProperties, StandardsPropertiesPrairie)
        myStdProp.StandardDOSize = 4
        myStdProp.StandardNumberOfSpokes = 1
        oStandardProperties.UseStandardPattern = True
    End Sub
    ''' <summary>
    ''' Returns the bars carried over from a previous layout. If the base returns Nothing, the
    ''' supplied defaults are used. For Stile products, a list that starts with a Cross bar is
    ''' replaced by an empty list; only the first bar is checked.
    ''' </summary>
    Public Overrides Function CustomizePreviousBars(ByVal oglass As Glass, ByVal window As AWindow, ByVal DefaultPrevGBs As GrilleBarList, ByVal JoineryI As BasePatternLibrary.JoineryInfo) As GrilleBarList
        Dim PrevGBs As GrilleBarList
        PrevGBs = MyBase.CustomizePreviousBars(oglass, window, DefaultPrevGBs, JoineryI)
        If PrevGBs Is Nothing Then PrevGBs = DefaultPrevGBs
        If window.ProductType.ToString.Contains("Stile") Then
            If PrevGBs.Count > 0 Then
                If PrevGBs(0).GrilleBarType = GrilleBarTypes.Cross Then
                    PrevGBs = New GrilleBarList
                End If
            End If
        End If
        Return PrevGBs
    End Function

    ''' <summary>
    ''' First decides from the grille application whether support bars are allowed and what clear
    ''' span they need. It then checks the glass span against that minimum. It writes the result
    ''' into the joinery info, into the "Number Wide" answer and, for large round glass without
    ''' support bars, into the spoke options.
    ''' </summary>
    Private Sub SetupSupportBars(ByRef tempJI As JoineryInfoPrairie, ByVal oGlass As Glass, ByVal Window As AWindow)
        Dim UseSupportBars As Boolean = False
        ' 48 is the default minimum clear span; the grille application cases below may raise it to
        ' 68 or set it back to 48.
        Dim MinSupportBarLength As Single = 48
        Dim Left As Single
        Dim Right As Single
        Dim GP1302ForM243 As Boolean = False

        If Window IsNot Nothing Then
            If Window.Grilleapp IsNot Nothing Then
                ' Only GAI 10 and 15 allow support bars; any other value, or a missing window or
                ' Grilleapp, leaves UseSupportBars False.
                Select Case Window.Grilleapp.GAI
                    Case 10
                        UseSupportBars = True
                        Dim oGBstyle As Question = Window.Grilleapp.Questions("Bar Size")
                        If Not oGBstyle Is Nothing Then
                            If Not oGBstyle.CurrentAnswer Is Nothing Then
                                ' Under GAI 10, a bar size containing "Profile" needs the longer
                                ' 68 span.
                                If oGBstyle.CurrentAnswer.BackendName.Contains("Profile") Then
                                    MinSupportBarLength = 68
                                End If
                            End If
                        End If
                    ' Under GAI 15, the span starts at 68. Internal spacers answered "None"
                    ' disable support bars, and a bar size containing "5/8" brings the span back
                    ' to 48.
                    Case 15 ' custom

                        UseSupportBars = True
                        MinSupportBarLength = 68
                        Dim oIntGridType As Question = Window.Grilleapp.Questions("Internal Spacers")
                        If Not oIntGridType Is Nothing Then
                            If Not oIntGridType.CurrentAnswer Is Nothing Then
                                If oIntGridType.CurrentAnswer.BackendName = "None" Then
                                    UseSupportBars = False
                                End If
                            End If
                        End If

                        Dim oGBstyle As Question = Window.Grilleapp.Questions("Bar Size")
                        If Not oGBstyle Is Nothing Then
                            If Not oGBstyle.CurrentAnswer Is Nothing Then
                                If oGBstyle.CurrentAnswer.BackendName.Contains("5/8") Then
                                    MinSupportBarLength = 48
                                End If
                            End If
                        End If

                End Select
            End If
        End If

        If UseSupportBars Then

            Select Case oGlass.GlassShape

                ' A circle or segment wider than 30 (not equal to 30) is flagged so that it gets
                ' full spokes at the end if support bars are finally refused.
                Case WindowTypes.Circle, WindowTypes.Segment
                    If oGlass.Width > 30 Then
                        GP1302ForM243 = True
                    End If

            End Select

            'if it does not meet criteria, reset constants for UseSupportBars
            UseSupportBars = False

            ' UseSupportBars has just been reset, so from here it becomes True again only when the
            ' measured span clears the minimum.
            If Not oGlass Is Nothing Then
                Dim mySegs As SegmentList = Nothing
                Dim ladders As LadderSegs = Nothing
                Dim YS As Single, Xs As Single
                Dim MyOffsets As PrairieBasePattern.Offsets = Nothing
                ' The division start point decides whether offsets are measured from the daylight
                ' opening segments or the glass segments; any other value leaves mySegs as
                ' Nothing.
                Select Case tempJI.DivisionStartPoint
                    Case BasePatternLibrary.DivisionStartPointEnum.DOSegments
                        mySegs = oGlass.DOSegments
                    Case BasePatternLibrary.DivisionStartPointEnum.GlassSegments
                        mySegs = oGlass.GlassSegments
                End Select

                ' Xs, as used below, is the width that the span check starts from.
                Call GetDOWidth(oGlass, Window, YS, Xs, tempJI)

                Call GetLadderCount(oGlass, ladders)
                Call GetOffsets(oGlass, mySegs, ladders, tempJI.DivisionStartPoint, tempJI.DivisionEndPoint, MyOffsets, Nothing)


                If MyOffsets.LeftOffsets IsNot Nothing Then
                    ' The last entry of each side's offset array is used. A side whose array is
                    ' Nothing keeps its default value of 0.
                    Left = MyOffsets.LeftOffsets(MyOffsets.LeftOffsets.Length - 1)
                End If
                If MyOffsets.RightOffsets IsNot Nothing Then
                    Right = MyOffsets.RightOffsets(MyOffsets.RightOffsets.Length - 1)
                End If

                Select Case oGlass.GlassShape
                    ' For these polygon shapes, the last head offset replaces both side offsets.
                    Case WindowTypes.Triangle, WindowTypes.Parallelogram, WindowTypes.Trapezoid, WindowTypes.Pentagon, WindowTypes.Hexagon
                        If MyOffsets.HeadOffsets IsNot Nothing Then
                            Left = MyOffsets.HeadOffsets(MyOffsets.HeadOffsets.Length - 1)
                            Right = MyOffsets.HeadOffsets(MyOffsets.HeadOffsets.Length - 1)
                        End If

                    Case WindowTypes.Trapezoid_Half, WindowTypes.Trapezoid_Rectangle, WindowTypes.Triangle_Half, WindowTypes.HalfMoon
                        ' For half shapes, the facing decides which side takes the last head
                        ' offset: North replaces Left, South replaces Right, and other facings
                        ' keep the side offsets.
                        Select Case oGlass.GlassFacing
                            Case FacingTypes.North
                                If MyOffsets.HeadOffsets IsNot Nothing Then
                                    Left = MyOffsets.HeadOffsets(MyOffsets.HeadOffsets.Length - 1)

                                End If
                            Case FacingTypes.South
                                If MyOffsets.HeadOffsets IsNot Nothing Then
                                    Right = MyOffsets.HeadOffsets(MyOffsets.HeadOffsets.Length - 1)

                                End If
                        End Select
                End Select

                ' Absolute values are used, so offset signs do not matter. For example, Xs 100,
                ' Left 10, Right -12 and bar thickness 1 give 77, which is more than 68, so
                ' support bars are used.
                Dim newheight As Single = Xs - Math.Abs(Left) - Math.Abs(Right) - Window.Grilleapp.BarThickness '  distance between bars
                If newheight > MinSupportBarLength Then UseSupportBars = True
            End If
        End If

        Dim WideQuestion As Question
        WideQuestion = oGlass.Questions("Number Wide")
        If Not WideQuestion Is Nothing Then
            ' "Number Wide" is always reset to "0" first, so a glass that no longer qualifies
            ' loses an earlier support bar answer.
            WideQuestion.CurrentAnswer = WideQuestion.Answers("0")
            If UseSupportBars Then

                ' Qualifying glass gets full support bars in both orientations, with "Number Wide"
                ' set to "1" and hidden.
                tempJI.SupportBarPurpose = PrairieBasePattern.SupportBarOrientations.Both
                tempJI.SupportBarsValid = PrairieBasePattern.SupportBarsValid.Full
                tempJI.HorizontalSupportBarDivision = PrairieBasePattern.SupportBarDivision.Full
                tempJI.VerticalSupportBarDivision = PrairieBasePattern.SupportBarDivision.Full
                WideQuestion.CurrentAnswer = WideQuestion.Answers("1")
                WideQuestion.Visible = False

            End If
        End If

        ' Large circles and segments that do not get support bars fall back to full spokes.
        If GP1302ForM243 AndAlso Not UseSupportBars Then
            tempJI.SpokeOptions = PrairieBasePattern.SpokeOptionsEnum.Full
        End If

    End Sub
    ''' <summary>
    ''' Fills the ladder counts for the head, sill and both sides, using the bar answers as strings
    ''' and the pattern type taken from this glass's joinery info.
    ''' </summary>
    Private Sub GetLadderCount(ByVal SourceGlass As Glass, ByRef ladders As LadderSegs)
        Dim tempJI As JoineryInfoPrairie = DirectCast(GetJoineryTypeForPattern(SourceGlass), JoineryInfoPrairie)
        Dim VerticalBars As String = ""
        Dim HorizontalBars As String
        If ladders Is Nothing Then
            ladders = New LadderSegs
        End If

        VerticalBars = SourceGlass.Questions("Vertical Bars").CurrentStringValue
        HorizontalBars = SourceGlass.Questions("Horizontal Bars").CurrentStringValue
        Dim VerticalLadder As Integer
        Dim HorizontalLadder As Integer
        ' A missing or unreadable "Ladder Count" question is caught, and the shared count falls
        ' back to 1.
        Try


            ladders.LadderCount = SourceGlass.Questions("Ladder Count").CurrentFloatValue
        Catch
            ladders.LadderCount = 1
        End Try

        Select Case tempJI.PatternType
            ' For this pattern type, each side reads its own ladder question, and a count of zero
            ' or less is raised to 1. A side whose bar answer lacks the keyword is left unchanged.
            Case PatternTypes.AllPrairies_with_VariAll_Style_With_No_Intermediate_Spokes_Option, 10
                If InStr(HorizontalBars, "Top") > 0 Then
                    ladders.Head = SourceGlass.Questions("Ladder Count Head").CurrentFloatValue
                    If ladders.Head <= 0 Then ladders.Head = 1
                End If
                If InStr(HorizontalBars, "Bottom") > 0 Then
                    ladders.Sill = SourceGlass.Questions("Ladder Count Sill").CurrentFloatValue
                    If ladders.Sill <= 0 Then ladders.Sill = 1
                End If
                ' A horizontal "Center" answer is stored in the sill count, and a vertical
                ' "Center" answer in the left side count.
                If InStr(HorizontalBars, "Center") > 0 Then
                    ladders.Sill = SourceGlass.Questions("Ladder Count Sill").CurrentFloatValue
                    If ladders.Sill <= 0 Then ladders.Sill = 1
                End If
                If InStr(VerticalBars, "Left") > 0 Then
                    ladders.LeftSide = SourceGlass.Questions("Ladder Count Left").CurrentFloatValue
                    If ladders.LeftSide <= 0 Then ladders.LeftSide = 1
                End If
                If InStr(VerticalBars, "Right") > 0 Then
                    ladders.RightSide = SourceGlass.Questions("Ladder Count Right").CurrentFloatValue
                    If ladders.RightSide <= 0 Then ladders.RightSide = 1
                End If
                If InStr(VerticalBars, "Center") > 0 Then
                    ladders.LeftSide = SourceGlass.Questions("Ladder Count Left").CurrentFloatValue
                    If ladders.LeftSide <= 0 Then ladders.LeftSide = 1
                End If


            ' For all other patterns, every side named in the bar answers takes the shared
            ' LadderCount. Sides that are not named are cleared, because assigning Nothing gives
            ' the field's default value. For example, an answer containing both "Top" and "Bottom"
            ' with a LadderCount of 2 gives Head 2 and Sill 2.
            Case Else

                If InStr(HorizontalBars, "Top") > 0 Then
                    ladders.Head = ladders.LadderCount
                Else
                    ladders.Head = Nothing
                End If
                If InStr(HorizontalBars, "Bottom") > 0 Then
                    ladders.Sill = ladders.LadderCount
                Else
                    ladders.Sill = Nothing
                End If
                ' "Center" is checked after "Bottom", so it sets Sill to the shared count even
                ' when "Bottom" is absent.
                If InStr(HorizontalBars, "Center") > 0 Then
                    ladders.Sill = ladders.LadderCount
                End If
                If InStr(VerticalBars, "Left") > 0 Then
                    ladders.LeftSide = ladders.LadderCount
                Else
                    ladders.LeftSide = Nothing
                End If
                If InStr(VerticalBars, "Right") > 0 Then
                    ladders.RightSide = ladders.LadderCount
                Else
                    ladders.RightSide = Nothing
                End If
                If InStr(VerticalBars, "Center") > 0 Then
                    ladders.LeftSide = ladders.LadderCount
                End If

                If tempJI.PatternType <> PatternTypes.PerkinsDividedLight_SimulatedDivided_TriangleWithAllStyles Then
                    If Not (tempJI.SupportBarsValid = SupportBarsValid.Full Or tempJI.SupportBarsValid = SupportBarsValid.Bottom Or tempJI.SupportBarsValid = SupportBarsValid.Middle Or tempJI.SupportBarsValid = SupportBarsValid.Top) And Not tempJI.SillSupport Then

                        If (ladders.LeftSide > 0 Or ladders.RightSide > 0) Then
                            VerticalLadder = ladders.LeftSide + ladders.RightSide + 1
                        End If

                        If ladders.Sill > 0 Or ladders.Head > 0 Then
                            HorizontalLadder = ladders.Sill + ladders.Head + 1
                        End If

                    End If
                End If

        End Select


    End Sub

#End Region

End Class
