' Works out, for one glass, the X positions where vertical grille bars already exist in glasses
' that come earlier in the grille engine's steps, so a ladder pattern can line its bars up with
' them. GetPreviousVerticalGrilleBars gathers real bars from earlier windows and adds zero-length
' bars at the middle of gaps between glasses and between adjacent window columns. It then passes
' the list through GetCustomPreviousBars, where a subclass may replace it via
' CustomizePreviousBars. Each position is a GrilleBar whose DrawStartX equals DrawEndX, and
' positions closer than half a bar thickness count as one. The rest validates bar spacing and sets
' question answers for spacing visibility, corner DLO and ladder counts.
Imports TormeVex
Imports ZALDETIA.Interface
Imports ZALDETIA.WindowClassLibrary
Imports ZALDETIA.ClassLibrary

Partial Public MustInherit Class LadderBasePattern
    Inherits PatternLibrary


#Region " Get PreviousGrilleBars "

    ''' <summary>
    ''' Only positions strictly inside oGlass's DO width are returned. bUpperOnly decides which
    ''' touching bars a NewEngland ladder accepts. Without a grille engine, only the custom hook
    ''' runs, on an empty list.
    ''' </summary>
    Public Overridable Function GetPreviousVerticalGrilleBars(ByVal oGlass As Glass, Optional ByVal bUpperOnly As Boolean = True) As GrilleBarList
        Dim PrevGrilleBar As New GrilleBarList
        ' The step scan fills PrevGrilleBarTemp. PrevGrilleBar then receives a copy of those bars
        ' plus the window-gap bars added further down.
        Dim PrevGrilleBarTemp As New GrilleBarList
        Dim aPrevGrilleBar As GrilleBar
        Dim jl As LadderBasePattern.JoineryInfoLadder
        Dim PrevGlass1 As Glass = Nothing
        Dim PrevGlass2 As Glass = Nothing
        Dim ThisGlass As Glass = Nothing
        Dim Bar As Single
        Dim oStep As [Step]
        Dim oWindow As AWindow

        ' Joinery is read before the engine check because the custom hook at the end also needs
        ' it.
        jl = Me.GetJoineryTypeForPatternLadder(oGlass)
        If Not Me.grilleEngine Is Nothing Then
            Bar = MyBase.Grilleapp.BarThickness

            ' The walk ends at the first step whose window has a grille pattern and contains
            ' oGlass, so only bars from windows scanned before that point are gathered.
            For Each oStep In Me.grilleEngine.Steps

                oWindow = oStep.window

                'start get grille bar that spans accross "oGlass"
                If Not oWindow.Grillepattern Is Nothing Then
                    ' ThisGlass is declared outside the method's loops. After this loop it still
                    ' holds the glass where the scan stopped, and the check after the loop reads
                    ' it.
                    For Each ThisGlass In oWindow.glass
                        If ThisGlass Is oGlass Then
                            ' Leaving the loop here keeps ThisGlass equal to oGlass, which ends
                            ' the whole step walk below. Glasses listed after oGlass in this
                            ' window are never scanned.
                            Exit For                 'Dont get bars from same glass
                        End If

                        Dim PointX As Single
                        Dim LeftX1 As Single
                        Dim RightX1 As Single
                        LeftX1 = oWindow.StartX
                        RightX1 = LeftX1 + oWindow.Width

                        For Each aGrilleBar As GrilleBar In oWindow.Grillepattern.GrilleBars
                            Dim bPrevBar As Boolean = True
                            ' A bar belongs to ThisGlass only when its midpoint lies strictly
                            ' inside the DO rectangle shrunk by half a bar on every side. PointX
                            ' is reused for the Y midpoint. Example: DOStartX 10, DOWidth 20 and
                            ' Bar 1 give the open range 10.5 to 29.5, so a midpoint at 10.4 is
                            ' rejected.
                            PointX = aGrilleBar.DrawStartX + ((aGrilleBar.DrawEndX - aGrilleBar.DrawStartX) / 2)
                            If Not (PointX > (ThisGlass.DOStartX + (Bar / 2)) And PointX < (ThisGlass.DOStartX + ThisGlass.DOWidth - (Bar / 2))) Then
                                bPrevBar = False
                            Else
                                PointX = aGrilleBar.DrawStartY + ((aGrilleBar.DrawEndY - aGrilleBar.DrawStartY) / 2)
                                If Not (PointX > (ThisGlass.DOStartY + (Bar / 2)) And PointX < (ThisGlass.DOStartY + ThisGlass.DOHeight - (Bar / 2))) Then
                                    bPrevBar = False
                                End If
                            End If
                            ' This rule applies to NewEngland windows with the same GPI as this
                            ' pattern. VB evaluates And before Or, so the condition has two cases.
                            ' With bUpperOnly, a bar touching only at its start is dropped.
                            ' Without it, a bar touching only at its end is dropped.
                            If jl.LadderType = LadderType.NewEngland And Me.GPI = oWindow.Grillepattern.GPI Then
                                If bUpperOnly And aGrilleBar.StartTouch And Not aGrilleBar.EndTouch _
                                Or Not bUpperOnly And Not aGrilleBar.StartTouch And aGrilleBar.EndTouch Then
                                    bPrevBar = False
                                ElseIf aGrilleBar.StartTouch And aGrilleBar.EndTouch Then
                                    If oWindow.glass.Count = 2 Then
                                        If oWindow.glass(0).DOStartY > oWindow.glass(1).DOStartY + oWindow.glass(1).DOHeight _
                                       Or oWindow.glass(1).DOStartY > oWindow.glass(0).DOStartY + oWindow.glass(0).DOHeight Then
                                            Dim UpperGlass As Boolean = False
                                            If oWindow.glass(0).DOStartY > oWindow.glass(1).DOStartY + oWindow.glass(1).DOHeight Then
                                                If ThisGlass Is oWindow.glass(0) Then
                                                    UpperGlass = True
                                                End If
                                            Else
                                                If ThisGlass Is oWindow.glass(1) Then
                                                    UpperGlass = True
                                                End If
                                            End If
                                            ' The two nested negations drop the bar unless
                                            ' UpperGlass equals bUpperOnly, that is, both True or
                                            ' both False.
                                            If Not (UpperGlass And bUpperOnly) Then
                                                If Not (Not UpperGlass And Not bUpperOnly) Then
                                                    bPrevBar = False
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            ElseIf jl.LadderType = LadderType.NewEngland And Not bUpperOnly Then
                                ' For NewEngland with a different GPI, bars are gathered only in
                                ' upper-only mode.
                                bPrevBar = False
                            End If
                            If bPrevBar Then
                                ' Only vertical bars pass this test, meaning DrawStartX and
                                ' DrawEndX differ by less than half a bar. Their X must also lie
                                ' strictly inside oGlass's DO width, not ThisGlass's.
                                If aGrilleBar.DrawStartX + (Bar / 2) > aGrilleBar.DrawEndX And aGrilleBar.DrawStartX - (Bar / 2) < aGrilleBar.DrawEndX Then
                                    If oGlass.DOStartX < aGrilleBar.DrawStartX And oGlass.DOStartX + oGlass.DOWidth > aGrilleBar.DrawStartX Then
                                        Dim bPBarExisting As Boolean = False
                                        ' Deduplication keeps the first bar found at a position.
                                        ' Example: with Bar 1 and a kept X of 20.0, a bar at 20.3
                                        ' is skipped and one at 20.6 is added.
                                        For Each aPrevGrilleBar In PrevGrilleBarTemp
                                            If aPrevGrilleBar.DrawStartX + (Bar / 2) > aGrilleBar.DrawStartX And aPrevGrilleBar.DrawStartX - (Bar / 2) < aGrilleBar.DrawStartX Then
                                                bPBarExisting = True
                                                Exit For
                                            End If
                                        Next
                                        If Not bPBarExisting Then
                                            PrevGrilleBarTemp.Add(aGrilleBar)
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                End If

                'on the oGlass start calculating the "virtual" grille bar, the end new joinery model engine
                If ThisGlass Is oGlass Then
                    ' ThisGlass equals oGlass here only when the glass loop reached oGlass, so
                    ' oGlass's own window adds no gap bars. A window with no grille pattern leaves
                    ' ThisGlass as set by an earlier step.
                    Exit For
                ElseIf PrevGrilleBarTemp.Count > 0 AndAlso oWindow.glass.Count > 1 Then
                    ' Virtual bars are added only once at least one real bar is known. Each pair
                    ' of glasses in this window that are apart in X yields a candidate at the
                    ' middle of the gap between them.
                    For i As Integer = 0 To oWindow.glass.Count - 1
                        Dim bFailed As Boolean = False
                        For j As Integer = i + 1 To oWindow.glass.Count - 1
                            bFailed = False
                            ' PrevGlass1 becomes the left glass and PrevGlass2 the right one. If
                            ' the two X ranges touch or overlap, the pair is marked failed.
                            If oWindow.glass(i).DOStartX + oWindow.glass(i).DOWidth < oWindow.glass(j).DOStartX Then
                                PrevGlass1 = oWindow.glass(i)
                                PrevGlass2 = oWindow.glass(j)
                            ElseIf oWindow.glass(j).DOStartX + oWindow.glass(j).DOWidth < oWindow.glass(i).DOStartX Then
                                PrevGlass1 = oWindow.glass(j)
                                PrevGlass2 = oWindow.glass(i)
                            Else
                                bFailed = True
                            End If
                            'make sure that the two glasses arent seperated by another glass
                            If bFailed = False Then
                                ' The between-check uses MyBase.glass, this pattern's own glass
                                ' list, rather than the scanned window's glasses. Any glass lying
                                ' wholly inside the gap rejects the pair.
                                For k As Integer = 0 To MyBase.glass.Count - 1
                                    If PrevGlass1.DOStartX + PrevGlass1.DOWidth < MyBase.glass(k).DOStartX And MyBase.glass(k).DOStartX + MyBase.glass(k).DOWidth < PrevGlass2.DOStartX Then
                                        bFailed = True
                                        'dead end, there is another glass between the start 
                                        'glass and the end glass, abort everything
                                    End If
                                Next
                            End If
                            If bFailed = False Then
                                Dim BarPntX As Single
                                ' Example of the gap midpoint: PrevGlass1 starts at 0 with width
                                ' 20 and PrevGlass2 starts at 24, so BarPntX = 20 + (24 - 20) / 2
                                ' = 22.
                                BarPntX = PrevGlass1.DOStartX + PrevGlass1.DOWidth + ((PrevGlass2.DOStartX - (PrevGlass1.DOStartX + PrevGlass1.DOWidth)) / 2)
                                If BarPntX > oGlass.DOStartX And BarPntX < oGlass.DOStartX + oGlass.DOWidth Then
                                    Dim bPBarExisting As Boolean = False
                                    For Each aPrevGrilleBar In PrevGrilleBarTemp
                                        ' The candidate is compared against both real bars and
                                        ' virtual bars already added from earlier pairs.
                                        If aPrevGrilleBar.DrawStartX + (Bar / 2) > BarPntX And aPrevGrilleBar.DrawStartX - (Bar / 2) < BarPntX Then
                                            bPBarExisting = True
                                            Exit For
                                        End If
                                    Next
                                    If Not bPBarExisting Then
                                        'THERE IS A SPACE FOR A NEW GRILLE BAR SEGMENT
                                        Dim aGrilleBar As New GrilleBar
                                        ' A virtual bar has equal start and end X, and no Y is
                                        ' assigned to it.
                                        aGrilleBar.DrawStartX = BarPntX
                                        aGrilleBar.DrawEndX = BarPntX
                                        aGrilleBar.GrilleBarType = GrilleBarTypes.Normal
                                        PrevGrilleBarTemp.Add(aGrilleBar)
                                    End If
                                End If
                            End If
                        Next
                    Next   'for the next two glasses (PrevGlass1 and PrevGlass2 )
                End If
            Next

            For Each aPrevGrilleBar In PrevGrilleBarTemp
                PrevGrilleBar.Add(aPrevGrilleBar)
            Next
            ' Window-gap bars are added only when something was already found, so a glass with no
            ' earlier bars gets none.
            If PrevGrilleBar.Count > 0 Then
                'get the path that travels down the next window to see if there is a grillebar. That 
                'path will serve as a potential point for a bar start/end
                Dim i As Integer = 1
                For Each oWindow In Me.grilleEngine.Windows
                    If i <= (Me.grilleEngine.Windows.Count - 1) Then
                        Dim owindow2 As AWindow = Me.grilleEngine.Windows(i)
                        ' Only neighbours whose first grid positions sit in consecutive columns
                        ' are paired. Example: oWindow StartX 0 and Width 30 with owindow2 StartX
                        ' 34 give halfMargin = 30 + (34 - 0 - 30) / 2 = 32.
                        If oWindow.GridPositions(0).Column + 1 = owindow2.GridPositions(0).Column Then
                            Dim halfMargin As Single = oWindow.StartX + oWindow.Width + ((owindow2.StartX - oWindow.StartX - oWindow.Width) / 2)
                            If oGlass.DOStartX < halfMargin And oGlass.DOStartX + oGlass.DOWidth > halfMargin Then
                                Dim bPBarExisting As Boolean = False
                                For Each aPrevGrilleBar In PrevGrilleBar
                                    If aPrevGrilleBar.DrawStartX + (Bar / 2) > halfMargin And aPrevGrilleBar.DrawStartX - (Bar / 2) < halfMargin Then
                                        bPBarExisting = True
                                        Exit For
                                    End If
                                Next
                                If Not bPBarExisting Then
                                    'THERE IS A SPACE FOR A NEW GRILLE BAR SEGMENT
                                    Dim aGrilleBar As New GrilleBar
                                    aGrilleBar.DrawStartX = halfMargin
                                    aGrilleBar.DrawEndX = halfMargin
                                    aGrilleBar.GrilleBarType = GrilleBarTypes.Normal
                                    PrevGrilleBar.Add(aGrilleBar)
                                End If
                            End If
                        End If
                    End If
                    i += 1
                Next
            End If

        End If

        ' This runs even when there is no grille engine.
        PrevGrilleBar = GetCustomPreviousBars(oGlass, PrevGrilleBar, jl)

        Return PrevGrilleBar
    End Function

    ''' <summary>
    ''' Checks that bar positions in oGBs are at least MinDistance apart. The first bar's type picks
    ''' the axis: Horizontal compares DrawStartY, and any other type compares DrawStartX. An empty
    ''' list returns False, because bMinSegments is set to True only in the non-empty branch.
    ''' </summary>
    Public Overridable Function ValidatePreviousGrilleBars(ByVal oGlass As Glass, ByRef oGBs As GrilleBarList) As Boolean
        Dim PrevGrilleBar As New GrilleBarList
        Dim aPrevGrilleBar As New GrilleBar
        Dim oPrevGrilleBar As New GrilleBar
        Dim Bar As Single
        Dim bMinSegments As Boolean

        Dim jl As LadderBasePattern.JoineryInfoLadder
        jl = Me.GetJoineryTypeForPatternLadder(oGlass)

        If oGBs.Count > 0 Then '2
            Dim MinDist As Single
            MinDist = MyBase.Grilleapp.MinDistance
            Bar = MyBase.Grilleapp.BarThickness

            bMinSegments = True

            If oGBs.Item(0).GrilleBarType = GrilleBarTypes.Horizontal Then
                Dim DOStartY As Single
                Dim DOHeight As Single
                ' DOStartY and DOHeight are first read after this call, so their values come from
                ' GetDOHeight.
                Me.GetDOHeight(oGlass, MyBase.window, DOStartY, DOHeight, jl)
                Dim temp As Single

                For Each aGrilleBar As GrilleBar In oGBs
                    temp = aGrilleBar.DrawStartY
                    ' Single hung windows also need each bar at least MinDist clear of the DO top
                    ' and bottom, measured from the bar's edge. Example: DOStartY 0, DOHeight 40,
                    ' Bar 1 and MinDist 3 with a bar at Y 3 leave 3 - 0 - 0.5 = 2.5, which fails.
                    If MyBase.window.WindowType = WindowTypes.SingleHung Then
                        If temp - DOStartY - (Bar / 2) < MinDist Or DOStartY + DOHeight - temp - (Bar / 2) < MinDist Then
                            bMinSegments = False
                        End If
                    End If

                    ' Each pair of distinct bar objects is compared, so two different bars at the
                    ' same Y fail. A bar is skipped by reference when compared with itself. The
                    ' first failure ends both loops.
                    For Each aGrilleBar2 As GrilleBar In oGBs
                        If Not aGrilleBar2 Is aGrilleBar Then
                            If System.Math.Abs(temp - aGrilleBar2.DrawStartY) < MinDist Then
                                bMinSegments = False
                                Exit For
                            End If
                        End If
                    Next
                    If Not bMinSegments Then
                        Exit For
                    End If
                Next
            Else
                Dim DOStartX As Single
                Dim DOWidth As Single
                Me.GetDOWidth(oGlass, MyBase.window, DOStartX, DOWidth, jl)
                Dim temp As Single
                For Each aGrilleBar As GrilleBar In oGBs
                    temp = aGrilleBar.DrawStartX
                    ' The same pairwise rule is applied to DrawStartX. No edge-distance check is
                    ' made on this axis.
                    For Each aGrilleBar2 As GrilleBar In oGBs
                        If Not aGrilleBar2 Is aGrilleBar Then
                            If System.Math.Abs(temp - aGrilleBar2.DrawStartX) < MinDist Then
                                bMinSegments = False
                                Exit For
                            End If
                        End If
                    Next
                    If Not bMinSegments Then
                        Exit For
                    End If
                Next
            End If
        End If
        Return bMinSegments
    End Function

    ''' <summary>
    ''' Turns the selected connection points into zero-length vertical bars at their X. Only points
    ''' strictly inside oGlass's DO width are kept, and Nothing entries are skipped. Unlike
    ''' GetPreviousVerticalGrilleBars, no deduplication is done.
    ''' </summary>
    Public Overridable Function GetPreviousPoints(ByVal oGlass As Glass) As GrilleBarList
        Dim PrevGrilleBar As New GrilleBarList
        Dim aPrevGrilleBar As GrilleBar
        For Each p As Point In MyBase.SelectedConnectionPoints
            If Not p Is Nothing Then
                If p.X > oGlass.DOStartX And p.X < oGlass.DOStartX + oGlass.DOWidth Then
                    aPrevGrilleBar = New GrilleBar
                    aPrevGrilleBar.DrawStartX = p.X
                    aPrevGrilleBar.DrawEndX = p.X
                    aPrevGrilleBar.GrilleBarType = GrilleBarTypes.Normal
                    PrevGrilleBar.Add(aPrevGrilleBar)
                End If
            End If
        Next
        Return PrevGrilleBar
    End Function


    ''' <summary>
    ''' The hook runs only for a non-empty list, and it is handed a second list filled by AddRange
    ''' rather than PrevGBList itself. A Nothing result falls back to PrevGBList, so an empty input
    ''' comes back as the same list object.
    ''' </summary>
    Private Function GetCustomPreviousBars(ByVal oglass As Glass, ByVal PrevGBList As GrilleBarList, ByVal JoineryI As JoineryInfo) As GrilleBarList
        Dim CustomGB As GrilleBarList
        Dim PrevGB2 As GrilleBarList = Nothing
        Dim PrevGB1 As New GrilleBarList
        If PrevGBList.Count > 0 Then
            PrevGB1.AddRange(PrevGBList)
            CustomGB = Me.CustomizePreviousBars(oglass, MyBase.window, PrevGB1, JoineryI)
            If Not IsNothing(CustomGB) Then
                PrevGB2 = CustomGB
            End If
        End If
        If IsNothing(PrevGB2) Then
            PrevGB2 = PrevGBList
        End If
        Return PrevGB2
    End Function

    ''' <summary>
    ''' A subclass can return its own list here. Returning Nothing, as this base does, keeps the
    ''' default previous bars.
    ''' </summary>
    Overridable Function CustomizePreviousBars(ByVal oGlass As Glass, ByVal CurrentWindow As AWindow, ByVal DefaultPreviousGrilleBars As GrilleBarList, ByVal JoineryI As JoineryInfo) As GrilleBarList
        Return Nothing
    End Function
#End Region


    ''' <summary>
    ''' Pads or cuts the digits after the point to exactly TailLength, without rounding, and
    ''' left-pads the integer part with zeros up to HeadLength. A longer integer part is kept whole.
    ''' Examples: "3.14159" with tail 2 and head 1 gives "3.14"; "5" with tail 3 and head 2 gives
    ''' "05.000"; Nothing with tail 2 and head 1 gives "0.00".
    ''' </summary>
    Function FormatWithDecimal(ByVal Value As String, ByVal TailLength As Integer, ByVal HeadLength As Integer) As String
        Dim ZCharacter As Char = Convert.ToChar("0")
        If Not IsNothing(Value) Then
            Dim indexOfDecimal As Integer = Value.IndexOf(".", 0)
            Dim tail As String
            Dim head As String
            ' A point at index 0 is not greater than 0, so such a value takes the no-decimal
            ' branch.
            If indexOfDecimal > 0 Then
                tail = Value.Substring(indexOfDecimal + 1)
                If tail.Length < TailLength Then
                    tail = tail.PadRight(TailLength, ZCharacter)
                ElseIf tail.Length > TailLength Then
                    tail = tail.Substring(0, TailLength)
                End If
                head = Value.Substring(0, indexOfDecimal).PadLeft(HeadLength, ZCharacter)

            Else
                tail = New String(ZCharacter, TailLength)
                head = Value.PadLeft(HeadLength, ZCharacter)
            End If

            Return head + "." + tail
        End If
        Return New String(ZCharacter, HeadLength) + "." + New String(ZCharacter, TailLength)
    End Function

    ''' <summary>
    ''' Hides Grille Bar Spacing on every glass. It shows the question again only on the last glass,
    ''' and only when any glass uses a Custom division type, either when DOSizing is False or always
    ''' for Ladder joinery. Joinery is read from the first glass only.
    ''' </summary>
    Private Sub SetDOSizeVisibility(ByVal DOSizing As Boolean)
        Dim bIsCustom As Boolean
        Dim isLastGlass As Boolean
        Dim currentGlass As Glass
        Dim JoineryI As JoineryInfoLadder = Me.GetJoineryTypeForPatternLadder(MyBase.glass.Item(0))
        For Each currentGlass In MyBase.glass
            If InStr(currentGlass.Questions("Grille Division Type").CurrentStringValue, "Custom") > 0 Then
                bIsCustom = True
                Exit For
            End If
        Next
        For Each currentGlass In MyBase.glass
            ' The last glass is found by matching the StartX and StartY of the final list entry.
            ' isLastGlass is never reset inside the loop, so once set it stays True for every
            ' later glass.
            If currentGlass.StartX = MyBase.glass(MyBase.glass.Count - 1).StartX And currentGlass.StartY = MyBase.glass(MyBase.glass.Count - 1).StartY Then
                isLastGlass = True
            End If

            If Not currentGlass.Questions("Grille Bar Spacing") Is Nothing Then
                currentGlass.Questions("Grille Bar Spacing").Visible = False
            End If

            If isLastGlass And bIsCustom Then
                If Not DOSizing Then
                    If Not currentGlass.Questions("Grille Bar Spacing") Is Nothing Then
                        currentGlass.Questions("Grille Bar Spacing").Visible = True
                    End If
                End If
                Select Case JoineryI.LadderType
                    Case LadderType.Ladder
                        If Not currentGlass.Questions("Grille Bar Spacing") Is Nothing Then
                            currentGlass.Questions("Grille Bar Spacing").Visible = True
                        End If
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rounds the Corner DLO answer per the joinery settings and raises it to the minimum prairie
    ''' craftsman size if needed. It then copies the value into Prairie_Craftsman_Size and rewrites
    ''' the answer's string form.
    ''' </summary>
    Private Sub SetCornerDLO(ByVal oglass As Glass)
        Dim JoineryI As JoineryInfoLadder = Me.GetJoineryTypeForPatternLadder(oglass)
        Select Case JoineryI.RoundCornerDLO
            ' DecimalPlaces truncates the string form, and the result is written back only when
            ' the truncated text is numeric. Tolerance rounds the float value instead. Any other
            ' RoundCornerDLO leaves the value unchanged.
            Case RoundTypes.DecimalPlaces
                Dim trunc As String = GeneralMath.TruncateDecmial(oglass.Questions("Corner DLO").CurrentStringValue, JoineryI.RoundCornerDLOTol)
                If IsNumeric(trunc) Then
                    oglass.Questions("Corner DLO").SetCurrentFloatValueAndAnsweredBy(CType(trunc, Single), AnsweredBy.System)
                End If
            Case RoundTypes.Tolerance
                oglass.Questions("Corner DLO").SetCurrentFloatValueAndAnsweredBy(GeneralMath.Round(oglass.Questions("Corner DLO").CurrentFloatValue, JoineryI.RoundCornerDLOTol, GeneralMath.RoundDirection.Normal), AnsweredBy.System)
        End Select

        ' With a minimum set, a value at or below it is raised to the minimum. Example: minimum 2
        ' and answer 1.5 give an answer of 2 and a Prairie_Craftsman_Size of 2. With a minimum of
        ' 0 or less, the answer is taken as is.
        If JoineryI.MinPrairieCraftsmanSize > 0 Then
            If oglass.Questions("Corner DLO").CurrentFloatValue > JoineryI.MinPrairieCraftsmanSize Then
                JoineryI.Prairie_Craftsman_Size = oglass.Questions("Corner DLO").CurrentFloatValue
            Else
                oglass.Questions("Corner DLO").SetCurrentFloatValueAndAnsweredBy(JoineryI.MinPrairieCraftsmanSize, AnsweredBy.System)
                JoineryI.Prairie_Craftsman_Size = JoineryI.MinPrairieCraftsmanSize
            End If
        Else
            JoineryI.Prairie_Craftsman_Size = oglass.Questions("Corner DLO").CurrentFloatValue
        End If
        ' The float value is passed where FormatWithDecimal expects a String, so VB converts it
        ' implicitly first. A head length of 1 adds no padding beyond one digit.
        oglass.Questions("Corner DLO").SetCurrentStringValueAndAnsweredBy(FormatWithDecimal(oglass.Questions("Corner DLO").CurrentFloatValue, JoineryI.RoundCornerDLOTol, 1), AnsweredBy.System)
    End Sub

    ''' <summary>
    ''' Reads the five ladder count questions into LadderCount, creating it when the caller passed
    ''' none. Because the parameter is ByRef, the caller sees the new object. For some ladder types
    ''' the counts are then recomputed and written back as system answers.
    ''' </summary>
    Private Sub SetLadderCount(ByVal oglass As Glass, Optional ByRef LadderCount As LadderBasePattern.LadderSegs = Nothing)
        Dim JoineryI As JoineryInfoLadder = Me.GetJoineryTypeForPatternLadder(oglass)
        Dim q As Question
        If IsNothing(LadderCount) Then
            LadderCount = New LadderBasePattern.LadderSegs
        End If
        LadderCount.LadderCount = oglass.Questions("Ladder Count").CurrentFloatValue
        LadderCount.Head = oglass.Questions("Ladder Count Head").CurrentFloatValue
        LadderCount.Sill = oglass.Questions("Ladder Count Sill").CurrentFloatValue
        LadderCount.LeftSide = oglass.Questions("Ladder Count Left").CurrentFloatValue
        LadderCount.RightSide = oglass.Questions("Ladder Count Right").CurrentFloatValue

        Select Case JoineryI.LadderType
            Case LadderType.TopOnly, LadderType.NewEngland, LadderType.BottomOnly
                ' TopOnly enters this branch only with prairie division, while NewEngland and
                ' BottomOnly always enter. The count comes from Number High, one less when it is
                ' referenced along the side; for example, 4 high gives 3.
                If JoineryI.IsDivisionTypePrairie = True Or JoineryI.LadderType = LadderType.NewEngland _
                Or JoineryI.LadderType = LadderType.BottomOnly Then
                    Select Case JoineryI.NumberHighReference
                        Case WideHighReference.AlongTheSide
                            LadderCount.LadderCount = oglass.Questions("Number High").CurrentFloatValue - 1
                        Case Else
                            LadderCount.LadderCount = oglass.Questions("Number High").CurrentFloatValue
                    End Select
                    ' BottomOnly puts the count in the sill, while TopOnly and NewEngland put it
                    ' in the head.
                    Select Case JoineryI.LadderType
                        Case LadderType.BottomOnly
                            LadderCount.Sill = LadderCount.LadderCount
                        Case Else
                            LadderCount.Head = LadderCount.LadderCount
                    End Select

                    ' Answers are looked up by the count's text. Any exception silently ends the
                    ' block, leaving the remaining questions in it unchanged.
                    Try
                        oglass.Questions("Ladder Count Head").SetCurrentAnswerAndAnsweredBy(oglass.Questions("Ladder Count Head").Answers(CStr(LadderCount.Head)), AnsweredBy.System)
                        oglass.Questions("Ladder Count Sill").SetCurrentAnswerAndAnsweredBy(oglass.Questions("Ladder Count Sill").Answers(CStr(LadderCount.Sill)), AnsweredBy.System)
                        oglass.Questions("Ladder Count Left").SetCurrentAnswerAndAnsweredBy(oglass.Questions("Ladder Count Left").Answers(CStr(LadderCount.LeftSide)), AnsweredBy.System)
                        oglass.Questions("Ladder Count Right").SetCurrentAnswerAndAnsweredBy(oglass.Questions("Ladder Count Right").Answers(CStr(LadderCount.RightSide)), AnsweredBy.System)
                    Catch
                    End Try
                End If
            Case LadderType.Empress
                LadderCount.Head = oglass.Questions("Ladder Count Head").CurrentFloatValue
                LadderCount.Sill = oglass.Questions("Ladder Count Sill").CurrentFloatValue
                LadderCount.LeftSide = oglass.Questions("Ladder Count Left").CurrentFloatValue
                LadderCount.RightSide = oglass.Questions("Ladder Count Right").CurrentFloatValue
        End Select

        ' VB evaluates And before Or, so this reads as (prairie and TopOnly, BottomOnly or
        ' NewEngland) or UpperSashPrairie or BottomOnly or LowerSashPrairie. Those cases keep the
        ' counts set above.
        If JoineryI.IsDivisionTypePrairie And (JoineryI.LadderType = LadderType.TopOnly _
                Or JoineryI.LadderType = LadderType.BottomOnly _
                Or JoineryI.LadderType = LadderType.NewEngland) Or JoineryI.LadderType = LadderType.UpperSashPrairie _
                Or JoineryI.LadderType = LadderType.BottomOnly Or JoineryI.LadderType = LadderType.LowerSashPrairie Then
            'do nothing
        ElseIf JoineryI.IsDivisionTypePrairie And JoineryI.LadderType <> LadderType.Empress Then
            ' Other prairie types except Empress rebuild each count as 0 or 1 from the bar
            ' placement answers. Example: a Horizontal Bars value containing both Top and Bottom
            ' gives Head 1 and Sill 1. "Centered" gives Sill 1 only, and a Vertical Bars value of
            ' "Centered" gives LeftSide 1 only.
            LadderCount.Head = 0
            LadderCount.LeftSide = 0
            LadderCount.RightSide = 0
            LadderCount.Sill = 0
            q = oglass.Questions("Horizontal Bars")
            If Not IsNothing(q) Then
                If InStr(q.CurrentStringValue, "Bottom") > 0 Then
                    LadderCount.Sill = 1
                ElseIf q.CurrentStringValue = "Centered" Then
                    LadderCount.Sill = 1
                End If
                If InStr(q.CurrentStringValue, "Top") > 0 Then
                    LadderCount.Head = 1
                End If
            End If
            q = oglass.Questions("Vertical Bars")
            If Not IsNothing(q) Then
                If InStr(q.CurrentStringValue, "Left") > 0 Then
                    LadderCount.LeftSide = 1
                ElseIf q.CurrentStringValue = "Centered" Then
                    LadderCount.LeftSide = 1
                End If
                If InStr(q.CurrentStringValue, "Right") > 0 Then
                    LadderCount.RightSide = 1
                End If
            End If
            Try
                oglass.Questions("Ladder Count Head").SetCurrentAnswerAndAnsweredBy(oglass.Questions("Ladder Count Head").Answers(CStr(LadderCount.Head)), AnsweredBy.System)
                oglass.Questions("Ladder Count Sill").SetCurrentAnswerAndAnsweredBy(oglass.Questions("Ladder Count Sill").Answers(CStr(LadderCount.Sill)), AnsweredBy.System)
                oglass.Questions("Ladder Count Left").SetCurrentAnswerAndAnsweredBy(oglass.Questions("Ladder Count Left").Answers(CStr(LadderCount.LeftSide)), AnsweredBy.System)
                oglass.Questions("Ladder Count Right").SetCurrentAnswerAndAnsweredBy(oglass.Questions("Ladder Count Right").Answers(CStr(LadderCount.RightSide)), AnsweredBy.System)
            Catch
            End Try
        End If
    End Sub
End Class
