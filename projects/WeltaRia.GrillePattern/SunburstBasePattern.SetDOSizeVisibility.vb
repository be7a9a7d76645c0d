' Sets which grille questions each glass shows, what they answer and whether they are locked,
' using the grille bars found by the GetPrevious… helpers and the joinery info for the glass.
' SetDOSizeVisibility handles the daylight-opening and bar-spacing questions across all glasses.
' SetBringThroughVisibility first settles "Bring Horizontal Bars Through", then reuses the same
' variable for "Bring Vertical Bars Through", and copies bar counts into "Number High", "Number
' Wide" and "Number Of Radius Bars". It ends by calling SetAnswerVisibility. The remaining helpers
' find a maximum bar count that fits a length, sort scallop points by bar angle, and get a Y
' location for the lower rectangle pattern.
Imports System.Math
Imports TormeVex
Imports ZALDETIA.Windows.Utilities
Imports ZALDETIA.RouterRenderControls
Imports ZALDETIA.RouterRenderControls.CSGClasses
Imports WeltaRia
Imports WeltaRia.BasePattern

Partial Public MustInherit Class SunburstBasePattern
    Inherits PatternLibrary

    ''' <summary>
    ''' Shows the sizing questions only when some glass has a Custom division type, and only from
    ''' the glass placed where the last glass starts; DOSizing picks the daylight-opening pair over
    ''' the bar-spacing question.
    ''' </summary>
    Private Sub SetDOSizeVisibility(ByVal DOSizing As Boolean)
        Dim bgridbarsVisible As Boolean = False
        Dim blastglass As Boolean = False
        'Find if any glasses mention custom if so then do this otherwise exit
        Dim oglass As Glass
        ' InStr returns the 1-based position of a match or 0, so any division type containing
        ' "Custom" (such as "Custom Aligned") counts, and one match is enough.
        For Each oglass In Me.glass
            If InStr(oglass.Questions("Grille Division Type").CurrentStringValue, "Custom") > 0 Then
                bgridbarsVisible = True
                Exit For
            End If
        Next

        For Each oglass In Me.glass
            ' The flag is never reset inside the loop, so once a glass matches the start point of
            ' the last glass, it and every glass after it in the collection count as the last
            ' glass.
            If oglass.StartX = Me.glass(Me.glass.Count - 1).StartX And oglass.StartY = Me.glass(Me.glass.Count - 1).StartY Then
                blastglass = True
            End If
            ' Every glass hides all three questions first, so a glass that fails the test below
            ' ends up with none of them shown.
            oglass.Questions("Vertical Bar Daylight Opening").Visible = False
            oglass.Questions("Horizontal Bar Daylight Opening").Visible = False
            ' "Grille Bar Spacing" may be absent from a glass's Questions and is checked for
            ' Nothing; the two daylight-opening questions are used without a check.
            If Not oglass.Questions("Grille Bar Spacing") Is Nothing Then oglass.Questions("Grille Bar Spacing").Visible = False
            If (blastglass And bgridbarsVisible) Then
                If DOSizing Then
                    oglass.Questions("Vertical Bar Daylight Opening").Visible = True
                    oglass.Questions("Horizontal Bar Daylight Opening").Visible = True
                Else
                    If Not oglass.Questions("Grille Bar Spacing") Is Nothing Then oglass.Questions("Grille Bar Spacing").Visible = True
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Decides the horizontal answer, which can force the vertical one to "No" through
    ''' bVNBMoreThanOne. Bar counts are then copied into locked count questions, and an answer that
    ''' is now hidden is replaced by the first visible one.
    ''' </summary>
    Public Overridable Sub SetBringThroughVisibility(ByVal oGlass As Glass)

        Dim wintype As WindowTypes
        Dim gshape As FacingTypes
        Dim bLowerRecIsYes As Boolean
        Dim Int_WideBarNum As Integer
        Dim Int_RadiusBarNum As Integer
        Dim Int_WideBarNum_ALIGNED As Integer
        Dim Int_RadiusBarNum_ALIGNED As Integer
        Dim AlignOption As HubTypes
        Dim AlignOption_ALIGNED As HubTypes
        ' wintype is not assigned anywhere else in this method, so every shape test below depends
        ' on what GetGlassShape leaves in it.
        GetGlassShape(oGlass, wintype, gshape)

        Dim vergrillebars As GrilleBarList
        Dim oJoineryInfo As JoineryInfoSunburst = GetJoineryTypeForPatternSunburst(oGlass)
        Dim BarThickness As Single = Me.Grilleapp.BarThickness
        Dim questBringHorzBring As Question
        Dim grillebar As GrilleBar
        Dim nextquest As Question
        Dim hgrillebars As GrilleBarList
        Dim vgrillebars As GrilleBarList
        Dim iPrevBars As Integer '<- Previous # Of Bars
        Dim btypicallayout As Boolean = False

        ' Select Case True takes the first true case, so an exact "Typical" stops at the empty
        ' first case and leaves btypicallayout False; only values that contain "Typical" without
        ' equalling it set it.
        Select Case True
            Case oGlass.Questions("Grille Division Type").CurrentStringValue = "Typical"

            Case InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Typical") > 0
                btypicallayout = True
            Case oGlass.Questions("Grille Division Type").CurrentStringValue = "None"
                bLowerRecIsYes = True
        End Select

        Dim bVertical As Boolean
        Dim bHorizontal As Boolean
        ' HorizontalBarsOnly sets bHorizontal, and VerticalBarsOnly sets bVertical. Any other
        ' option leaves both False, which skips the count checks below.
        Select Case oJoineryInfo.BringThroughOption
            ' Both flags copy btypicallayout, so the Number High and Number Wide checks below run
            ' only for a division type that contains "Typical" but is not exactly "Typical".
            Case BasePatternLibrary.BringThroughOptions.BothHorAndVertBars
                bHorizontal = btypicallayout
                bVertical = btypicallayout
            Case BasePatternLibrary.BringThroughOptions.HorizontalBarsOnly
                bVertical = False
                bHorizontal = btypicallayout
            Case BasePatternLibrary.BringThroughOptions.VerticalBarsOnly
                bVertical = btypicallayout
                bHorizontal = False
        End Select

        'For Radius Bar
        Dim showradiusbars As Boolean = oGlass.Questions("Number Of Radius Bars").Visible

        'For Wide Bars
        Dim showwidebars As Boolean = oGlass.Questions("Number Wide").Visible

        'HORIZONTAL - Bring Through Horizontals 
        hgrillebars = Me.GetPreviousHorizontalGrilleBars(oGlass, oJoineryInfo)
        ' Holds the count of bars returned for the horizontal direction; it is recounted below for
        ' some window types, so later uses may hold a narrower count.
        iPrevBars = hgrillebars.Count

        questBringHorzBring = oGlass.Questions("Bring Horizontal Bars Through")
        Dim Validatehgrillebars As Boolean
        Dim bVNBMoreThanOne As Boolean

        ' With no earlier horizontal bars the question is hidden and forced to "No" in the Else
        ' branch.
        If iPrevBars >= 1 Then

            ' A question that was hidden gets "Yes" by the program before it is shown, so showing
            ' it never leaves a stale answer; a division type of "None" keeps it hidden.
            If questBringHorzBring.Visible = False Then
                questBringHorzBring.SetCurrentAnswerAndAnsweredBy(questBringHorzBring.Answers("Yes"), AnsweredBy.Program)
            End If

            questBringHorzBring.Answers("Yes").Visible = True
            questBringHorzBring.Visible = Not bLowerRecIsYes
            questBringHorzBring.Locked = False

            Select Case wintype
                Case WindowTypes.THREE_SIDED_CURVED_RADIUS_TOP, WindowTypes.FOUR_SIDED_CURVED_RADIUS_TOP
                    nextquest = oGlass.Questions("Lower Rectangle Pattern")

                    ' For curved radius tops with no lower rectangle pattern, a single RADIUS_BAR
                    ' among the earlier bars is enough to hide "Yes" and switch the answer to
                    ' "No".
                    If Not IsNothing(nextquest) Then
                        If nextquest.CurrentStringValue = "No" Then
                            For Each grillebar In hgrillebars
                                Select Case grillebar.GrilleBarType
                                    Case GrilleBarTypes.RADIUS_BAR
                                        questBringHorzBring.Answers("Yes").Visible = False
                                        If questBringHorzBring.CurrentStringValue = "Yes" Then
                                            questBringHorzBring.SetCurrentAnswerAndAnsweredBy(questBringHorzBring.Answers("No"), AnsweredBy.Program)
                                        End If
                                End Select
                            Next
                        End If
                    End If
            End Select


            If bHorizontal Then

                'Must track Wide bars for Bring Horz Bars to be forced yes
                If oGlass.Questions("Number High").CurrentFloatValue <> iPrevBars Then
                    questBringHorzBring.Answers("Yes").Visible = False
                    If questBringHorzBring.CurrentStringValue = "Yes" Then
                        questBringHorzBring.SetCurrentAnswerAndAnsweredBy(questBringHorzBring.Answers("No"), AnsweredBy.Program)
                    End If
                End If
            End If
        Else
            questBringHorzBring.Visible = False
            questBringHorzBring.SetCurrentAnswerAndAnsweredBy(questBringHorzBring.Answers("No"), AnsweredBy.Program)
        End If

        If questBringHorzBring.CurrentStringValue = "Yes" Then
            ' Two-sided straight or angle-top windows set this flag, which later forces the
            ' vertical bring-through to "No".
            If wintype = WindowTypes.TWO_SIDED_STRAIGHTSIDE Or wintype = WindowTypes.TWO_SIDED_ANGLE_TOP Then
                bVNBMoreThanOne = True
            End If

            If showwidebars Then
                nextquest = oGlass.Questions("Number High")
                ' With HighisInclusive, three-sided curved tops use the bar count as is,
                ' four-sided shapes count only RADIUS_BAR entries, and other shapes add one; two
                ' earlier bars give "2", the RADIUS_BAR count, or "3".
                If oJoineryInfo.WideHighReference = BasePatternLibrary.WideHighReference.HighisInclusive Then
                    Select Case wintype
                        Case WindowTypes.THREE_SIDED_CURVED_RADIUS_TOP
                            nextquest.SetCurrentAnswerAndAnsweredBy(nextquest.Answers(CStr(iPrevBars)), AnsweredBy.Program)

                        Case WindowTypes.FOUR_SIDED, WindowTypes.FOUR_SIDED_CURVED_RADIUS_TOP
                            iPrevBars = 0
                            For Each grillebar In hgrillebars
                                Select Case grillebar.GrilleBarType
                                    Case GrilleBarTypes.RADIUS_BAR
                                        iPrevBars = iPrevBars + 1
                                End Select
                            Next
                            nextquest.SetCurrentAnswerAndAnsweredBy(nextquest.Answers(CStr(iPrevBars)), AnsweredBy.Program)

                        Case Else
                            nextquest.SetCurrentAnswerAndAnsweredBy(nextquest.Answers(CStr(iPrevBars + 1)), AnsweredBy.Program)
                    End Select
                Else
                    nextquest.SetCurrentAnswerAndAnsweredBy(nextquest.Answers(CStr(iPrevBars + 1)), AnsweredBy.Program)


                    ' This test reads the window's own type rather than wintype, and for a fixed
                    ' window with a rectangle applied as sunburst it replaces the answer just set
                    ' with the plain count.
                    If Me.window.WindowType = WindowTypes.FIXED_WINDOW And oJoineryInfo.RectangleAppliedasSunburst Then
                        nextquest.SetCurrentAnswerAndAnsweredBy(nextquest.Answers(CStr(iPrevBars)), AnsweredBy.Program)
                    End If

                End If

                nextquest.Locked = True '<-changed this from false
                Select Case wintype

                    ' Reuses iPrevBars to count RADIUS_WIDE_BAR entries, so the count from above
                    ' is lost for the rest of this branch.
                    Case WindowTypes.FOUR_SIDED_CURVED_RADIUS_TOP
                        iPrevBars = 0
                        For Each grillebar In hgrillebars
                            Select Case grillebar.GrilleBarType
                                Case GrilleBarTypes.RADIUS_WIDE_BAR
                                    iPrevBars = iPrevBars + 1
                            End Select
                        Next
                        nextquest = oGlass.Questions("Number Of Radius Bars")
                        If Not IsNothing(nextquest) Then
                            If iPrevBars > 0 Then
                                nextquest.SetCurrentAnswerAndAnsweredBy(nextquest.Answers(CStr(iPrevBars)), AnsweredBy.Program)
                                nextquest.Locked = True '<-changed this from false
                            End If
                        End If


                        nextquest = oGlass.Questions("Number Wide")
                        If Not IsNothing(nextquest) Then
                            ' With HighisInclusive one is added before the test, so one radius
                            ' wide bar gives 2 and sets "Number Wide"; with HighisExclusive one
                            ' bar gives 1 and leaves it alone.
                            Select Case oJoineryInfo.WideHighReference
                                Case BasePatternLibrary.WideHighReference.HighisInclusive
                                    iPrevBars = iPrevBars + 1
                                Case BasePatternLibrary.WideHighReference.HighisExclusive
                            End Select
                            If iPrevBars > 1 Then
                                nextquest.SetCurrentAnswerAndAnsweredBy(nextquest.Answers(CStr(iPrevBars)), AnsweredBy.Program)
                                nextquest.Locked = True '<-changed this from false
                                ' Setting the flag here makes the vertical section force its own
                                ' answer to "No".
                                bVNBMoreThanOne = True
                            End If
                        End If
                End Select
            Else
                'Set Answer for Radius Bar
                nextquest = oGlass.Questions("Number Of Radius Bars")
                ' Without wide bars the full count of earlier horizontal bars goes to "Number Of
                ' Radius Bars", with no Nothing check on the question or the answer.
                nextquest.SetCurrentAnswerAndAnsweredBy(nextquest.Answers(CStr(iPrevBars)), AnsweredBy.Program)
                nextquest.Locked = True '<-changed this from false
            End If

        End If 'questBringHorzBring.CurrentStringValue = "Yes"

        'VERTICAL - Bring Through Verticals;
        questBringHorzBring = oGlass.Questions("Bring Vertical Bars Through")
        ' From here questBringHorzBring holds the vertical question; every later use, including
        ' the Custom Aligned handling and the final count copying, acts on that question.
        questBringHorzBring.Locked = False
        vgrillebars = Me.GetPreviousVerticalGrilleBars(oGlass, oJoineryInfo)
        ' Int_WideBarNum, Int_RadiusBarNum and AlignOption are not assigned anywhere else in this
        ' method, so the count checks and copies below depend on what this call leaves in them.
        Validatehgrillebars = Me.ValidatePreviousGrilleBars(oGlass, vgrillebars, Int_WideBarNum, Int_RadiusBarNum, AlignOption)
        If bVertical And Validatehgrillebars Then
            If showwidebars Then
                Dim iCurWide As Integer = System.Convert.ToInt32(oGlass.Questions("Number Wide").CurrentFloatValue)
                Select Case oJoineryInfo.WideHighReference
                    Case BasePatternLibrary.WideHighReference.HighisExclusive
                        ' With HighisExclusive the current count is raised by one before
                        ' comparing; "Number Wide" at 2 must then match 3.
                        iCurWide += 1
                End Select
                If Int_WideBarNum <> iCurWide Then
                    Validatehgrillebars = False
                End If
            Else
                ' Without wide bars the comparison is against the radius bar count instead.
                If Int_RadiusBarNum <> oGlass.Questions("Number Of Radius Bars").CurrentFloatValue Then
                    Validatehgrillebars = False
                End If
            End If
        End If
        ' When the horizontal pass did not set the flag, the question is offered if there are
        ' earlier vertical bars, with the same "Yes" preset as the horizontal question.
        If bVNBMoreThanOne = False Then
            If vgrillebars.Count > 0 Then
                If Not questBringHorzBring.Visible Then
                    questBringHorzBring.SetCurrentAnswerAndAnsweredBy(questBringHorzBring.Answers("Yes"), AnsweredBy.Program)
                End If
                questBringHorzBring.Visible = Not bLowerRecIsYes
            Else
                questBringHorzBring.Visible = False
                questBringHorzBring.SetCurrentAnswerAndAnsweredBy(questBringHorzBring.Answers("No"), AnsweredBy.Program)
            End If

            If Validatehgrillebars Then
                ' If "Yes" had been hidden and the answer sat on "No", it is switched back to
                ' "Yes" as the option becomes valid again.
                If questBringHorzBring.Answers("Yes").Visible = False And questBringHorzBring.CurrentStringValue = "No" Then
                    questBringHorzBring.SetCurrentAnswerAndAnsweredBy(questBringHorzBring.Answers("Yes"), AnsweredBy.Program)
                End If
                questBringHorzBring.Answers("Yes").Visible = True
            Else
                questBringHorzBring.Answers("Yes").Visible = False
            End If
        Else
            ' Here the answer is always "No"; a valid layout still shows the question locked so it
            ' can be seen but not changed.
            questBringHorzBring.SetCurrentAnswerAndAnsweredBy(questBringHorzBring.Answers("No"), AnsweredBy.Program)
            If Validatehgrillebars Then
                questBringHorzBring.Answers("Yes").Visible = True
                questBringHorzBring.Visible = True
                questBringHorzBring.Locked = True
            Else
                questBringHorzBring.Visible = False
            End If
        End If
        'CUSTOM ALIGNED;
        vergrillebars = Me.GetPreviousPoints(oGlass)
        'Get the histroy of custom Layout
        Validatehgrillebars = Me.ValidatePreviousGrilleBars(oGlass, vergrillebars, Int_WideBarNum_ALIGNED, Int_RadiusBarNum_ALIGNED, AlignOption_ALIGNED)
        ' The Custom Aligned counts go into separate _ALIGNED variables, so the vertical counts
        ' checked above are kept for the "Yes" branch below.
        If Validatehgrillebars Then
            questBringHorzBring.Answers("Custom Aligned").Visible = True
        Else
            questBringHorzBring.Answers("Custom Aligned").Visible = False
        End If
        If questBringHorzBring.Visible Then
            Dim questans As Answer
            Dim IsValidAnswerVis As Boolean = False
            ' The flag is set when the current answer is hidden, not when it is visible.
            For Each questans In questBringHorzBring.Answers
                If questans.StringValue = questBringHorzBring.CurrentStringValue Then
                    If Not questans.Visible Then
                        IsValidAnswerVis = True
                    End If
                End If
            Next
            ' A hidden current answer is replaced by the first visible answer in collection order;
            ' if no answer is visible the current one stays.
            If IsValidAnswerVis Then
                For Each questans In questBringHorzBring.Answers
                    If questans.Visible Then
                        questBringHorzBring.SetCurrentAnswerAndAnsweredBy(questans, AnsweredBy.Program)
                        Exit For
                    End If
                Next
            End If

        End If
        If questBringHorzBring.CurrentStringValue = "Yes" Then
            nextquest = oGlass.Questions("Number Wide")
            If showwidebars Then
                If oJoineryInfo.WideHighReference = BasePatternLibrary.WideHighReference.HighisInclusive Then
                    ' With HighisExclusive the copied count is one less; 4 wide bars give "3", 4
                    ' with inclusive gives "4".
                    nextquest.SetCurrentAnswerAndAnsweredBy(nextquest.Answers(CStr(Int_WideBarNum)), AnsweredBy.Program)
                Else
                    nextquest.SetCurrentAnswerAndAnsweredBy(nextquest.Answers(CStr(Int_WideBarNum - 1)), AnsweredBy.Program)
                End If
                nextquest.Locked = True
            End If
            Dim bVisibleNumberofRadiusBarAnswers As Boolean
            ' The listed four- and three-sided shapes copy the radius count only when "Lower
            ' Rectangle Pattern" is "No"; every other shape always copies it.
            Select Case wintype
                Case WindowTypes.FOUR_SIDED, WindowTypes.THREE_SIDED_CURVED_RADIUS_TOP _
                , WindowTypes.FOUR_SIDED_CURVED_RADIUS_TOP, WindowTypes.THREE_SIDED _
                , WindowTypes.FOUR_SIDED_SRT, WindowTypes.FOUR_SIDED_BOW _
                , WindowTypes.THREE_SIDED_TRAPEZOID
                    nextquest = oGlass.Questions("Lower Rectangle Pattern")

                    If Not IsNothing(nextquest) Then
                        If nextquest.CurrentStringValue = "No" Then
                            bVisibleNumberofRadiusBarAnswers = True
                        End If
                    End If

                Case WindowTypes.THREE_SIDED_POLYGON, WindowTypes.BOW, _
                     WindowTypes.BAY, WindowTypes.THREE_SIDED_ANGLE_TOP, _
                     WindowTypes.THREE_SIDED_ANGLE_BOTTOM, WindowTypes.BOW_ANGLE_BOTTOM
                    bVisibleNumberofRadiusBarAnswers = True

                Case Else
                    bVisibleNumberofRadiusBarAnswers = True
            End Select
            If bVisibleNumberofRadiusBarAnswers Then
                'Set Answer for Radius Bar

                nextquest = oGlass.Questions("Number Of Radius Bars")
                ' A negative count skips the copy; a hidden matching answer falls back to "0", and
                ' the question is locked even when no matching answer exists.
                If showradiusbars And Int_RadiusBarNum >= 0 Then
                    If Not nextquest.Answers(CStr(Int_RadiusBarNum)) Is Nothing Then
                        If nextquest.Answers(CStr(Int_RadiusBarNum)).Visible Then
                            nextquest.SetCurrentAnswerAndAnsweredBy(nextquest.Answers(CStr(Int_RadiusBarNum)), AnsweredBy.Program)
                        Else
                            nextquest.SetCurrentAnswerAndAnsweredBy(nextquest.Answers(CStr(0)), AnsweredBy.Program)
                        End If

                    End If
                    nextquest.Locked = True '<-changed this from false
                End If
            End If
        Else
            If questBringHorzBring.CurrentStringValue = "Custom Aligned" Then
                nextquest = oGlass.Questions("Number Wide")
                If showwidebars Then
                    If oJoineryInfo.WideHighReference = BasePatternLibrary.WideHighReference.HighisInclusive Then
                        nextquest.SetCurrentAnswerAndAnsweredBy(nextquest.Answers(CStr(Int_WideBarNum_ALIGNED)), AnsweredBy.Program)
                    Else
                        nextquest.SetCurrentAnswerAndAnsweredBy(nextquest.Answers(CStr(Int_WideBarNum_ALIGNED - 1)), AnsweredBy.Program)
                    End If
                    nextquest.Locked = True
                End If
                nextquest = oGlass.Questions("Number Of Radius Bars")
                If showradiusbars Then
                    ' Unlike the "Yes" branch, the aligned radius count is used without checking
                    ' that the answer exists or is visible.
                    nextquest.SetCurrentAnswerAndAnsweredBy(nextquest.Answers(CStr(Int_RadiusBarNum_ALIGNED)), AnsweredBy.Program)
                    nextquest.Locked = True
                End If
            End If
        End If

        ' Runs last so it sees every answer and lock set above.
        SetAnswerVisibility(oGlass)


    End Sub

    ''' <summary>
    ''' Estimates how many gaps of at least MinLength, separated by bars of BarThickness, fit in
    ''' DOLength.
    ''' </summary>
    Private Function GetMaxNum(ByVal DOLength As Single, ByVal MinLength As Single) As Integer
        Dim BarThickness As Single = Me.Grilleapp.BarThickness
        Dim iMaxNum As Integer
        ' If converting the quotient throws, such as when MinLength + BarThickness is zero, the
        ' error is swallowed and 0 is returned.
        Try
            ' Assigning the quotient to Integer rounds instead of truncating; DOLength 28,
            ' BarThickness 1 and MinLength 5 give 29/6 = 4.83, which rounds to 5.
            iMaxNum = (DOLength + BarThickness) / (MinLength + BarThickness)
            ' Rounding up can overshoot, so the opening is rechecked: (28 - 1*4)/5 = 4.8 is below
            ' 5, giving 4; only one step back is taken.
            If (DOLength - BarThickness * (iMaxNum - 1)) / iMaxNum < MinLength Then
                iMaxNum = iMaxNum - 1
            End If
        Catch
        End Try

        Return iMaxNum
    End Function

    ''' <summary>
    ''' Returns the largest answer count whose bar spacing still meets the joinery's minimum, trying
    ''' counts from 1 up to the number of answers on the question.
    ''' </summary>
    Private Function GetMaxNum(ByVal DOLength As Single, ByVal oQuestion As Question, ByRef JoineryI As JoineryInfoSunburst) As Integer
        Dim DO_Length As Single = DOLength
        Dim BarThickness As Single = Me.Grilleapp.BarThickness
        Dim bardistance As Single
        Dim i As Integer
        Dim ministwidehigh As Single
        ' Spaced division shares the length between i openings and i-1 bars; the other kind
        ' subtracts a bar from each i-th share. The first two counts use MinDLODistance_First.
        For i = 1 To oQuestion.Answers.Count
            If JoineryI.DivisionType = BasePatternLibrary.DivisionType.Spaced Then
                bardistance = (DO_Length - Me.Grilleapp.BarThickness * (i - 1)) / i
            Else
                bardistance = DO_Length / i - Me.Grilleapp.BarThickness
            End If
            ministwidehigh = JoineryI.MinDLODistance
            If i < 3 Then ministwidehigh = JoineryI.MinDLODistance_First
            If bardistance < ministwidehigh Then
                ' The tolerance keeps a spacing that misses the minimum only by rounding noise
                ' from ending the search.
                If Abs(bardistance - ministwidehigh) > 0.00001 Then
                    Exit For
                End If
            End If
        Next
        ' After Exit For, i is the first count that fails, so i - 1 is the last that passes; DO
        ' 20, bar 1, Spaced, min 5 gives 20, 9.5, 6, 4.25, returning 3. A full loop returns the
        ' answer count, and no answers returns 0.
        Return i - 1
    End Function

    ''' <summary>
    ''' Sorts the points in place between inLow and inHigh by ascending Barangle; both bounds must
    ''' be valid indices.
    ''' </summary>
    Private Sub QuickSortNumbers(ByRef varray() As ScallopPoint, ByVal inLow As Integer, ByVal inHigh As Integer)
        Dim pivot As Single
        Dim tmpSwap As Single
        Dim j As Integer
        Dim i As Integer = inLow
        j = inHigh
        ' The midpoint comes from floating division rounded to an index, so 0 and 3 pick index 2.
        pivot = varray((inLow + inHigh) / 2).Barangle

        While (i <= j)
            ' The bound checks stop the scans at the ends of the range.
            While (varray(i).Barangle < pivot And i < inHigh)
                i = i + 1
            End While

            While (pivot < varray(j).Barangle And j > inLow)
                j = j - 1
            End While

            If (i <= j) Then
                ' Only Barangle, x and y are swapped field by field; any other member of
                ' ScallopPoint stays at its index.
                tmpSwap = varray(i).Barangle
                varray(i).Barangle = varray(j).Barangle
                varray(j).Barangle = tmpSwap

                tmpSwap = varray(i).x
                varray(i).x = varray(j).x
                varray(j).x = tmpSwap

                tmpSwap = varray(i).y
                varray(i).y = varray(j).y
                varray(j).y = tmpSwap

                i = i + 1
                j = j - 1
            End If

        End While

        ' Each side left unsorted by the partition is sorted by recursion.
        If (inLow < j) Then QuickSortNumbers(varray, inLow, j)
        If (i < inHigh) Then QuickSortNumbers(varray, i, inHigh)

    End Sub

    ''' <summary>
    ''' Only for curved radius, SRT and bow shapes whose lower rectangle pattern is "Yes" (any case)
    ''' does this return a Y location; every other path reaches End Function and returns 0.
    ''' </summary>
    Private Function GetTempSide(ByVal oglass As Glass, ByVal owindow As AWindow, ByVal joinerytype As JoineryInfoSunburst) As Single

        Dim windowshape As WindowTypes
        GetGlassShape(oglass, windowshape)
        Select Case windowshape
            Case WindowTypes.THREE_SIDED_CURVED_RADIUS_TOP, WindowTypes.FOUR_SIDED_CURVED_RADIUS_TOP, WindowTypes.FOUR_SIDED_SRT, WindowTypes.FOUR_SIDED_BOW
                If UCase(oglass.Questions("Lower Rectangle Pattern").CurrentStringValue) = UCase("Yes") Then
                    Dim hoez As Integer
                    ' The float answer is rounded into an Integer count of bars.
                    hoez = oglass.Questions("Number High").CurrentFloatValue
                    If joinerytype.WideHighReference = BasePatternLibrary.WideHighReference.HighisExclusive Then
                    End If
                    Return GetSprBarYLoc(oglass, window, joinerytype, hoez)
                End If
        End Select

    End Function

End Class
