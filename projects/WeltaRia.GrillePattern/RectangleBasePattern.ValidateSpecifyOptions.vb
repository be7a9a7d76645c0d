' Recomputes the grille division values stored on a glass's questions, meaning the
' 'Vertical/Horizontal Specify n' sizes and their 'Changed' lock flags, after a user edit.
' ValidateSpecifyOptions first reads the joinery settings and the span to divide (jd/jw across,
' jt/jh up). It then seeds fixed layouts for prairie and perimeter patterns and rebuilds the lock
' flags from the questions plus the entry just edited. For Daylight and Continuous types it turns
' stored values into clear widths, shares what locked divisions leave among the free ones,
' converts back and writes the results; Baseline and Unit types get even spacing only when nothing
' is locked. When locked sizes leave no room it clears every lock and runs itself again, guarded
' by the RecallValidateSpecifyOptions flag, and at the end it writes the lock flags back and
' restores any joinery start point and offsets it overrode.
Imports System.Math

Imports WeltaRia
Imports WeltaRia.Configuration
Imports ParadigmPlusCommon
Imports ParadigmPlusCommon.DraftingPatterns
Imports ParadigmPlusEO.DBAccess
Imports RenderControl.ShapeInfo

Partial Public MustInherit Class RectangleBasePattern
    Inherits PatternLibrary

#Region "Specify Code"

    ''' <summary>
    ''' oGlass is dereferenced before any null test, so it must be set. oChangedQ and oPrevChangedQ
    ''' may be Nothing; then no entry is newly locked from the edit and a too-small result is not
    ''' reverted. The method calls itself when locked sizes overflow, and the nested runs share the
    ''' RecallValidateSpecifyOptions field.
    ''' </summary>
    Public Overrides Sub ValidateSpecifyOptions(ByVal oGlass As WeltaRia.Glass, ByVal oChangedQ As Question, ByVal oPrevChangedQ As Question)
        '---------------------------------------------------------------------------------------------
        ' Procedure : ValidateSpecifyOptions
        ' Purpose   : This Sub will run the overridden validations on Specify Division Types
        '             and Directions and line up the Divisions for the
        '             new specified values
        ' Arguments : oGlass - Currently active Glass
        '             oChangedQ - The Question that has changed through user input
        '             oPrevChangedQ - The previous state of the changed Question
        '---------------------------------------------------------------------------------------------
        Dim HorzChanged() As Boolean = Nothing
        Dim VertChanged() As Boolean = Nothing
        ' Working division values, indexed from 1 with slot 0 unused. After the vertical pass it
        ' is resized and reused for the horizontal entries, so vertical results are written to the
        ' questions before the horizontal pass begins.
        Dim VertSpecify() As Single = Nothing
        ' Bar widths indexed from 0. Division i lies between bars i-2 and i-1, so the first
        ' division touches bar 0 and the last touches the final bar.
        Dim VerticalPosts() As Single = Nothing
        Dim HorizontalPosts() As Single = Nothing
        ' Thickness passed to PopulateBarThicknesses; it stays 0 unless the division type is
        ' VinylMuttin.
        Dim lastH As Single = 0
        ' LastBar first counts locked divisions and is then reused as the count of free ones.
        Dim i, LastBar, NumBars, NumVert, NumHorz As Integer
        Dim Leftover As Single ' The distance of leftover glass
        Dim AverageDiv As Single ' The average division size
        Dim totalBarsH, totalBarsV As Integer
        Dim LastPostH, lastPostV As Single
        Dim FirstPostH, firstPostV As Single
        Dim ch As Boolean = False
        Dim cv As Boolean = False
        Dim cjh As Jambs
        Dim cjv As Jambs
        ' Starts at 0 and is passed to every PopulateBarThicknesses call; it is taken off the span
        ' before the leftover or the even spacing is worked out.
        Dim PdgValue As Single = 0
        ' ct (the type text) picks the conversion branch, and cd (the direction text) decides
        ' which end horizontal numbering starts from.
        Dim ct As String
        Dim cd As String
        Dim nemp, ntot As Integer

        ' Every later step reads this joinery info: division type, wide/high reference, pattern
        ' type, prairie sizes and the smallest allowed daylight value.
        Dim JoineryInfo As JoineryInfoRectangle = Me.GetJoineryTypeForPatternRectangle(oGlass)

        If JoineryInfo.DivisionType = DivisionType.TrueDLO Then
            lastH = 0
        ElseIf JoineryInfo.DivisionType = DivisionType.VinylMuttin Then
            lastH = Me.Grilleapp.BarThickness
        End If

        ' The start point and the four offsets are saved here because the next block may overwrite
        ' them on JoineryInfo. The block at the end of the method puts them back when
        ' tofsetTheStartPoint is set.
        Dim jisp As BasePatternLibrary.DivisionStartPointEnum = JoineryInfo.DivisionStartPoint
        Dim jiasho As Single = JoineryInfo.LightSpeed_HeadOffset
        Dim jiaslo As Single = JoineryInfo.LightSpeed_LeftOffset
        Dim jiaslf As Single = JoineryInfo.LightSpeed_SillOffset
        Dim jiasro As Single = JoineryInfo.LightSpeed_RightOffset

        Dim tofsetTheStartPoint As Boolean = False
        ' When the custom specify daylight types should be treated as TrueDLO, measuring starts
        ' from the outside edge's inside point with no offsets. GetDOWidth and GetDOHeight below
        ' see these overridden values.
        If ShouldCustomSpecifyDLOTypesUseTrueDLO(oGlass, JoineryInfo) Then
            JoineryInfo.DivisionStartPoint = BasePatternLibrary.DivisionStartPointEnum.OutsideEdgeInsidePoint
            JoineryInfo.LightSpeed_HeadOffset = 0
            JoineryInfo.LightSpeed_LeftOffset = 0
            JoineryInfo.LightSpeed_SillOffset = 0
            JoineryInfo.LightSpeed_RightOffset = 0
            tofsetTheStartPoint = True
        End If

        Dim jd As Single
        Dim jw As Single
        Dim ResultSideD As Single
        ' jd and jw are read afterwards as the left coordinate and the width of the span being
        ' divided, so jd + jw is its right coordinate.
        GetDOWidth(oGlass, Me.window, jd, jw, JoineryInfo)
        Dim jh As Single
        Dim jt As Single
        Dim ResultTB As Single
        ' jt and jh play the same role vertically: jt is the starting coordinate and jt + jh the
        ' far one, matched against StartY and StartY + Height.
        GetDOHeight(oGlass, Me.window, jt, jh, JoineryInfo)

        If (VertChanged Is Nothing Or HorzChanged Is Nothing) Then
            ReDim VertChanged(0)
            ReDim HorzChanged(0)
        End If

        ' Totals are counts of divisions. When Number Wide/High already counts divisions it is
        ' used as is; otherwise one is added, so 3 bars give 4 divisions.
        If JoineryInfo.WideHighReference = WideHighReference.BarNumberAsNumberOfGrilleDivisions Then
            totalBarsV = oGlass.Questions("Number Wide").CurrentFloatValue
            totalBarsH = oGlass.Questions("Number High").CurrentFloatValue
        Else
            totalBarsV = CInt(oGlass.Questions("Number Wide").CurrentFloatValue) + 1
            totalBarsH = CInt(oGlass.Questions("Number High").CurrentFloatValue) + 1
        End If

        ' The direction was changed but not the change depends on open 

        If oChangedQ IsNot Nothing AndAlso (oChangedQ.BackendName = "Custom Specify Type" Or oChangedQ.BackendName = _
              "Custom Specify Direction") AndAlso Not IsNothing(oPrevChangedQ) Then
            ' Only two kinds of change reverse the vertical numbering and need the horizontal
            ' locks flipped: a switch between the two Daylight Opening types, or a direction
            ' change between top-to-bottom and bottom-to-top.
            Dim changed As Boolean = False

            If oChangedQ.CurrentStringValue = "Daylight Opening (Left to Right, Top to Bottom)" And oPrevChangedQ.CurrentStringValue = "Daylight Opening" Then
                changed = True
            ElseIf oChangedQ.CurrentStringValue = "Daylight Opening" And oPrevChangedQ.CurrentStringValue = "Daylight Opening (Left to Right, Top to Bottom)" Then
                changed = True
            ElseIf oChangedQ.BackendName = "Custom Specify Direction" Then
                ' And binds tighter than Or here, so either order of the two direction texts
                ' counts as a change.
                If InStr(oChangedQ.CurrentStringValue, "Top to Bottom") > 0 And InStr(oPrevChangedQ.CurrentStringValue, "Bottom to Top") > 0 Or _
                        InStr(oPrevChangedQ.CurrentStringValue, "Top to Bottom") > 0 And InStr(oChangedQ.CurrentStringValue, "Bottom to Top") > 0 Then
                    changed = True
                End If
            End If
            If changed Then
                ' Update Changed Questions so that PlaceDivisions does not recalc lastPostH
                If oGlass.Questions("Custom Specify Type").CurrentStringValue = "CL Coordinates from OS Glass (Baseline)" Or oGlass.Questions("Custom Specify Type").CurrentStringValue = "CL Coordinates from OS Unit" Then
                    ' For the Baseline and Unit coordinate types only totalBarsH - 1 flags are
                    ' flipped.
                    ReDim HorzChanged(totalBarsH - 1)
                Else
                    ReDim HorzChanged(totalBarsH)
                End If
                For i = 1 To UBound(HorzChanged)
                    If oGlass.Questions("Horizontal Changed " & CType(i, String)) IsNot Nothing Then
                        If oGlass.Questions("Horizontal Changed " & CType(i, String)).CurrentStringValue = "True" Then
                            HorzChanged(i) = True
                        Else
                            HorzChanged(i) = False
                        End If
                    End If
                Next
                For i = 1 To UBound(HorzChanged)
                    If Not oGlass.Questions("Horizontal Changed " & CType(i, String)) Is Nothing Then
                        ' Flags are written back in reverse so each lock follows its division:
                        ' with four flags, question 1 gets flag 4, question 2 gets flag 3, and so
                        ' on. The read loop above finishes first, so no flag is overwritten before
                        ' it is copied.
                        oGlass.Questions("Horizontal Changed " & CType(i, String)).SetCurrentStringValueAndAnsweredBy(HorzChanged(UBound(HorzChanged) - (i - 1)).ToString, AnsweredBy.Default)
                    End If
                Next
                ' SetSpecifyValues runs after the reversed flags are stored, so it sees the
                ' flipped locks.
                SetSpecifyValues(oGlass)
            End If
        End If

        ' Prairie layouts are forced whenever both prairie sizes are positive. The type becomes
        ' Continuous with checkrail bar 3, and every entry set here is marked locked so the
        ' sharing below keeps it.
        If JoineryInfo.PatternType = PatternTypes.PrairieSDH Then
            If IsNothing(oGlass) = False Then
                If JoineryInfo.PrairieSize_Vert > 0 And JoineryInfo.PrairieSize_Horz > 0 Then
                    oGlass.Questions("Custom Specify Type").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Custom Specify Type").Answers("CL Coordinates from OS Glass (Continuous)"), AnsweredBy.Default)
                    oGlass.Questions("Checkrail Bar Number").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Checkrail Bar Number").Answers("3"), AnsweredBy.Default)
                    oGlass.Questions("Vertical Specify 1").SetCurrentFloatValueAndAnsweredBy(JoineryInfo.PrairieSize_Vert, AnsweredBy.Default)
                    oGlass.Questions("Vertical Changed 1").SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.Default)
                    oGlass.Questions("Vertical Specify 2").SetCurrentFloatValueAndAnsweredBy(oGlass.Width - JoineryInfo.PrairieSize_Vert * 2, AnsweredBy.Default)
                    oGlass.Questions("Vertical Changed 2").SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.Default)
                    oGlass.Questions("Horizontal Specify 1").SetCurrentFloatValueAndAnsweredBy(JoineryInfo.PrairieSize_Horz, AnsweredBy.Default)
                    oGlass.Questions("Horizontal Changed 1").SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.Default)
                    ' With a height of 40 and a horizontal prairie size of 3, entries 1 to 5
                    ' become 3, 14, 3, 3 and 14. Vertical entry 2 is the width less two prairie
                    ' sizes, so a width of 30 with size 4 gives 22.
                    oGlass.Questions("Horizontal Specify 2").SetCurrentFloatValueAndAnsweredBy(oGlass.Height / 2 - JoineryInfo.PrairieSize_Horz * 2, AnsweredBy.Default)
                    oGlass.Questions("Horizontal Changed 2").SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.Default)

                    oGlass.Questions("Horizontal Specify 3").SetCurrentFloatValueAndAnsweredBy(JoineryInfo.PrairieSize_Horz, AnsweredBy.Default)
                    oGlass.Questions("Horizontal Changed 3").SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.Default)
                    oGlass.Questions("Horizontal Specify 4").SetCurrentFloatValueAndAnsweredBy(JoineryInfo.PrairieSize_Horz, AnsweredBy.Default)
                    oGlass.Questions("Horizontal Changed 4").SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.Default)
                    oGlass.Questions("Horizontal Specify 5").SetCurrentFloatValueAndAnsweredBy(oGlass.Height / 2 - JoineryInfo.PrairieSize_Horz * 2, AnsweredBy.Default)
                    oGlass.Questions("Horizontal Changed 5").SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.Default)
                End If
            End If
        ElseIf JoineryInfo.PatternType = PatternTypes.PerimeterSDH Then
            ' Perimeter layouts follow the same pattern with checkrail bar 2 and three horizontal
            ' entries: with height 40 and size 3 they become 3, 17 and 17.
            If IsNothing(oGlass) = False Then
                If JoineryInfo.PrairieSize_Vert > 0 And JoineryInfo.PrairieSize_Horz > 0 Then
                    oGlass.Questions("Custom Specify Type").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Custom Specify Type").Answers("CL Coordinates from OS Glass (Continuous)"), AnsweredBy.Default)
                    oGlass.Questions("Checkrail Bar Number").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Checkrail Bar Number").Answers("2"), AnsweredBy.Default)
                    oGlass.Questions("Vertical Specify 1").SetCurrentFloatValueAndAnsweredBy(JoineryInfo.PrairieSize_Vert, AnsweredBy.Default)
                    oGlass.Questions("Vertical Changed 1").SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.Default)
                    oGlass.Questions("Vertical Specify 2").SetCurrentFloatValueAndAnsweredBy(oGlass.Width - JoineryInfo.PrairieSize_Vert * 2, AnsweredBy.Default)
                    oGlass.Questions("Vertical Changed 2").SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.Default)
                    oGlass.Questions("Horizontal Specify 1").SetCurrentFloatValueAndAnsweredBy(JoineryInfo.PrairieSize_Horz, AnsweredBy.Default)
                    oGlass.Questions("Horizontal Changed 1").SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.Default)

                    oGlass.Questions("Horizontal Specify 2").SetCurrentFloatValueAndAnsweredBy(oGlass.Height / 2 - JoineryInfo.PrairieSize_Horz, AnsweredBy.Default)
                    oGlass.Questions("Horizontal Changed 2").SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.Default)
                    oGlass.Questions("Horizontal Specify 3").SetCurrentFloatValueAndAnsweredBy(oGlass.Height / 2 - JoineryInfo.PrairieSize_Horz, AnsweredBy.Default)
                    oGlass.Questions("Horizontal Changed 3").SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.Default)
                End If
            End If

        End If

        ' Vertical locks are cleared in two cases. One is a division type that is not a Specify
        ' type, unless AlwaysUseCustomSpecify is set; the other is a change to Number Wide. Either
        ' way every division is shared evenly again.
        Dim RecalVertical As Boolean = False
        If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") <= 0 Then
            If Not JoineryInfo.AlwaysUseCustomSpecify Then
                RecalVertical = True
            End If
        ElseIf Not oChangedQ Is Nothing AndAlso oChangedQ.BackendName = "Number Wide" Then
            RecalVertical = True
        End If
        ' Slot 0 is unused, and flags for entries that have no question stay False.
        ReDim VertChanged(totalBarsV)
        If RecalVertical Then
            i = 1
            ' Clears stored flags from entry 1 up to the first missing question, which can go past
            ' totalBarsV.
            Do While oGlass.Questions("Vertical Changed " & CType(i, String)) IsNot Nothing
                oGlass.Questions("Vertical Changed " & CType(i, String)).SetCurrentStringValueAndAnsweredBy("False", AnsweredBy.Default)
                i += 1
            Loop
        End If
        For i = 1 To UBound(VertChanged)
            If Not oGlass.Questions("Vertical Changed " & CType(i, String)) Is Nothing Then
                If oGlass.Questions("Vertical Changed " & CType(i, String)).CurrentStringValue = "True" Then
                    VertChanged(i) = True
                Else
                    VertChanged(i) = False
                End If
            End If
        Next

        ' Same rules for the horizontal locks, keyed on Number High.
        Dim RecalHorizontal As Boolean = False
        If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") <= 0 Then
            If Not JoineryInfo.AlwaysUseCustomSpecify Then
                RecalHorizontal = True
            End If
        ElseIf Not oChangedQ Is Nothing AndAlso oChangedQ.BackendName = "Number High" Then
            RecalHorizontal = True
        End If

        ReDim HorzChanged(totalBarsH)
        If RecalHorizontal Then
            i = 1
            Do While oGlass.Questions("Horizontal Changed " & CType(i, String)) IsNot Nothing
                oGlass.Questions("Horizontal Changed " & CType(i, String)).SetCurrentStringValueAndAnsweredBy("False", AnsweredBy.Default)
                i += 1
            Loop
        End If
        For i = 1 To UBound(HorzChanged)
            If Not oGlass.Questions("Horizontal Changed " & CType(i, String)) Is Nothing Then
                If oGlass.Questions("Horizontal Changed " & CType(i, String)).CurrentStringValue = "True" Then
                    HorzChanged(i) = True
                Else
                    HorzChanged(i) = False
                End If
            End If
        Next

        ' The entry the user just edited is locked even if its stored flag was False, so the
        ' sharing treats it as fixed. Only a 'Vertical Specify n' or 'Horizontal Specify n' name
        ' matches; other names containing the word walk the entries without marking any.
        If Not oChangedQ Is Nothing Then
            If InStr(oChangedQ.BackendName, "Vertical") > 0 Then
                i = 1
                Do While oGlass.Questions("Vertical Specify " & CType(i, String)) IsNot Nothing
                    If "Vertical Specify " & CType(i, String) = oChangedQ.BackendName Then
                        VertChanged(i) = True
                        Exit Do
                    End If
                    i += 1
                Loop
            End If
            If InStr(oChangedQ.BackendName, "Horizontal") > 0 Then
                i = 1
                Do While oGlass.Questions("Horizontal Specify " & CType(i, String)) IsNot Nothing
                    If "Horizontal Specify " & CType(i, String) = oChangedQ.BackendName Then
                        HorzChanged(i) = True
                        Exit Do
                    End If
                    i += 1
                Loop
            End If
        End If

        ' The type is read once here, and the Select and every Daylight/Glass text test below use
        ' this copy.
        ct = oGlass.Questions("Custom Specify Type").CurrentStringValue

        ' Without a direction question the direction follows the type: bottom-to-top, except for
        ' the top-to-bottom Daylight Opening type.
        If Not oGlass.Questions("Custom Specify Direction") Is Nothing Then
            cd = oGlass.Questions("Custom Specify Direction").CurrentStringValue
        Else
            cd = "Left to Right, Bottom to Top"
            If ct = "Daylight Opening (Left to Right, Top to Bottom)" Then
                cd = "Left to Right, Top to Bottom"
            End If
        End If

        ' Daylight and Continuous types share space between locked and free divisions. Baseline
        ' and Unit types only lay out even spacing when nothing is locked. Any other type changes
        ' no values here, but its flags are still written back below.
        Select Case ct
            Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
                NumBars = totalBarsV
                ReDim VertSpecify(NumBars)

                ' Bar widths are fetched before the conversion because Glass and Unit values are
                ' stored including half of each adjacent bar.
                VerticalPosts = PopulateBarThicknesses(oGlass, JoineryInfo, "Vertical", totalBarsV - 2, lastH, PdgValue)

                ' Turns each stored value into a clear width. Daylight values are used as stored,
                ' Glass values are offset from the glass edge and Unit values from the window
                ' edge. For example, a stored first entry of 5 with StartX 2, jd 3 and a bar 1
                ' wide gives 5 + 2 - 3 - 0.5 = 3.5.
                For i = 1 To UBound(VertSpecify)
                    If i = 1 Then
                        If InStr(ct, "Daylight") > 0 Then
                            VertSpecify(i) = oGlass.Questions("Vertical Specify " & CType(i, String)).CurrentFloatValue
                        ElseIf InStr(ct, "Glass") > 0 Then
                            VertSpecify(i) = oGlass.Questions("Vertical Specify " & CType(i, String)).CurrentFloatValue + oGlass.StartX - jd - VerticalPosts(i - 1) / 2
                        Else
                            VertSpecify(i) = oGlass.Questions("Vertical Specify " & CType(i, String)).CurrentFloatValue + window.StartX - jd - VerticalPosts(i - 1) / 2
                        End If
                    ElseIf i = UBound(VertSpecify) Then
                        If InStr(ct, "Daylight") > 0 Then
                            VertSpecify(i) = oGlass.Questions("Vertical Specify " & CType(i, String)).CurrentFloatValue
                        ElseIf InStr(ct, "Glass") > 0 Then
                            ' The last entry measures from the far side. The gap between the
                            ' span's right side (jd + jw) and the glass's right side (StartX +
                            ' Width) is taken off, along with half the last bar.
                            VertSpecify(i) = oGlass.Questions("Vertical Specify " & CType(i, String)).CurrentFloatValue + (jd + jw) - oGlass.StartX - oGlass.Width - VerticalPosts(UBound(VerticalPosts)) / 2
                        Else
                            VertSpecify(i) = oGlass.Questions("Vertical Specify " & CType(i, String)).CurrentFloatValue + (jd + jw) - window.StartX - window.Width - VerticalPosts(UBound(VerticalPosts)) / 2
                        End If
                    Else
                        If InStr(ct, "Daylight") > 0 Then
                            VertSpecify(i) = oGlass.Questions("Vertical Specify " & CType(i, String)).CurrentFloatValue
                        ElseIf InStr(ct, "Glass") > 0 Then
                            ' Middle entries lose half of each bar on either side, so a stored 10
                            ' between two bars 1 wide becomes 9.
                            VertSpecify(i) = oGlass.Questions("Vertical Specify " & CType(i, String)).CurrentFloatValue - (VerticalPosts(i - 1) / 2 + VerticalPosts(i - 2) / 2)
                        Else
                            VertSpecify(i) = oGlass.Questions("Vertical Specify " & CType(i, String)).CurrentFloatValue - (VerticalPosts(i - 1) / 2 + VerticalPosts(i - 2) / 2)
                        End If
                    End If
                Next

                ' Snapshot of the stored values before this edit, kept in stored form so it can be
                ' written back unchanged if the new layout is too small.
                Dim VertSpecifyOrig() As Single = VertSpecify.Clone
                For i = 1 To UBound(VertSpecifyOrig)
                    VertSpecifyOrig(i) = oGlass.Questions("Vertical Specify " & CType(i, String)).CurrentFloatValue
                Next
                If Not oChangedQ Is Nothing AndAlso oChangedQ.DisplayName.Contains("Vertical Specify") AndAlso oPrevChangedQ IsNot Nothing Then
                    ' The entry number is the text after the prefix, so 'Vertical Specify 3' gives
                    ' 3, and that entry gets its previous value back.
                    Dim index As Integer = Integer.Parse(oChangedQ.BackendName.Remove(0, "Vertical Specify ".Length))
                    VertSpecifyOrig(index) = oPrevChangedQ.CurrentFloatValue
                End If

                Leftover = 0
                ' Find out how much leftover there is
                LastBar = 0
                For i = 1 To UBound(VertChanged)
                    If VertChanged(i) Then
                        Leftover += VertSpecify(i)
                        ' For TrueDLO with a Daylight type, a locked width also claims its bar
                        ' share: half a bar at either end and a full bar (posts(i-1)) in the
                        ' middle.
                        If JoineryInfo.DivisionType = DivisionType.TrueDLO And InStr(ct, "Daylight") > 0 Then
                            If i = 1 Or i = UBound(VertChanged) Then 
                                Leftover += VerticalPosts(i - 1) / 2
                            Else
                                Leftover += VerticalPosts(i - 1)
                            End If
                        ElseIf JoineryInfo.DivisionType = DivisionType.VinylMuttin Then
                        End If
                        LastBar += 1
                    End If
                Next
                ' Leftover is the span left for free divisions. With jw 40, PdgValue 0 and one
                ' locked middle division of 10 next to a 1-wide bar under TrueDLO Daylight, it is
                ' 40 - 11 = 29.
                Leftover = jw - PdgValue - Leftover

                ' AndAlso binds tighter than OrElse. The locks are therefore reset when there is
                ' more than one division and all are locked, or when locked widths use up a span
                ' of positive width.
                If LastBar > 1 AndAlso LastBar = NumBars OrElse Leftover <= 0 AndAlso jw > 0 Then
                    ' All locks are cleared, both in the array and in the stored questions, before
                    ' the run is repeated.
                    ReDim VertChanged(NumBars)
                    For i = 0 To UBound(VertChanged)
                        oGlass.Questions("Vertical Changed " & CType(i + 1, String)).SetCurrentStringValueAndAnsweredBy("False", AnsweredBy.Default)
                    Next
                    ' RecallValidateSpecifyOptions tells a nested run from the first one. The
                    ' first overflow raises it and repeats the run with the same questions, so
                    ' only the just-edited entry is locked. If that still overflows, the run is
                    ' repeated with no questions, so nothing is locked, and a run without
                    ' questions never repeats itself.
                    If RecallValidateSpecifyOptions Then
                        If Not oChangedQ Is Nothing AndAlso Not oPrevChangedQ Is Nothing Then
                            ValidateSpecifyOptions(oGlass, Nothing, Nothing)
                        End If
                    Else
                        RecallValidateSpecifyOptions = True
                        ValidateSpecifyOptions(oGlass, oChangedQ, oPrevChangedQ)
                    End If
                    ' The flag is lowered before leaving. The rest of this run, including the
                    ' horizontal pass and the final flag write-back, is skipped.
                    RecallValidateSpecifyOptions = False
                    Exit Sub
                Else
                    ' Free divisions are the ones not locked; when none are free, nothing is
                    ' written for this direction.
                    LastBar = NumBars - LastBar
                    If LastBar > 0 Then


                        ' Continuing the example, 29 shared among 3 free divisions gives about
                        ' 9.67 each.
                        AverageDiv = Leftover / LastBar
                        For i = 1 To UBound(VertChanged)
                            If Not VertChanged(i) And (UBound(VertSpecify) >= i) Then
                                VertSpecify(i) = AverageDiv
                            End If

                            ' Turns widths back into the stored form, reversing the conversion
                            ' above. For TrueDLO Daylight, only free divisions lose their bar
                            ' share, so 18 becomes 17 for a middle division with a 1 wide bar.
                            ' Glass and Unit types convert every entry.
                            If InStr(ct, "Daylight") > 0 Then
                                If JoineryInfo.DivisionType = DivisionType.TrueDLO And VertChanged(i) = False Then
                                    If i = 1 Then
                                        VertSpecify(i) = VertSpecify(i) - VerticalPosts(0) / 2
                                    ElseIf i = UBound(VertChanged) Then
                                        VertSpecify(i) = VertSpecify(i) - VerticalPosts(UBound(VerticalPosts)) / 2
                                    Else
                                        VertSpecify(i) = VertSpecify(i) - VerticalPosts(i - 1)
                                    End If
                                End If
                            ElseIf InStr(ct, "Glass") > 0 Then
                                If i = 1 Then
                                    ' Reverses the Glass conversion above, so 3.5 with StartX 2,
                                    ' jd 3 and a 1-wide bar returns to 5. Locked entries go
                                    ' through it too, which restores their stored form.
                                    VertSpecify(i) = VertSpecify(i) - oGlass.StartX + jd + VerticalPosts(i - 1) / 2
                                ElseIf i = UBound(VertChanged) Then
                                    VertSpecify(i) = VertSpecify(i) - (jd + jw) + oGlass.StartX + oGlass.Width + VerticalPosts(UBound(VerticalPosts)) / 2
                                Else
                                    VertSpecify(i) = VertSpecify(i) + (VerticalPosts(i - 1) / 2 + VerticalPosts(i - 2) / 2)
                                End If
                            Else
                                ' Unit values are converted back against the window edge,
                                ' mirroring the Unit conversion above.
                                If JoineryInfo.DivisionType = BasePatternLibrary.DivisionType.VinylMuttin Then
                                    If i = 1 Then
                                        VertSpecify(i) = VertSpecify(i) - window.StartX + jd + VerticalPosts(i - 1) / 2
                                    ElseIf i = UBound(VertChanged) Then
                                        VertSpecify(i) = VertSpecify(i) - (jd + jw) + window.StartX + window.Width + VerticalPosts(UBound(VerticalPosts)) / 2
                                    Else
                                        VertSpecify(i) = VertSpecify(i) + (VerticalPosts(i - 1) / 2 + VerticalPosts(i - 2) / 2)
                                    End If
                                Else
                                    If i = 1 Then
                                        VertSpecify(i) = VertSpecify(i) - window.StartX + jd + VerticalPosts(i - 1) / 2
                                    ElseIf i = UBound(VertChanged) Then
                                        VertSpecify(i) = VertSpecify(i) - (jd + jw) + window.StartX + window.Width + VerticalPosts(UBound(VerticalPosts)) / 2
                                    Else
                                        VertSpecify(i) = VertSpecify(i) + (VerticalPosts(i - 1) / 2 + VerticalPosts(i - 2) / 2)
                                    End If
                                End If
                            End If
                        Next

                        ' The check runs after the conversion back, so the values compared with
                        ' MinDLODistance are in stored form.
                        Dim VertspecifyTooSmall As Boolean = False
                        For i = 1 To UBound(VertSpecify)
                            If VertSpecify(i) < JoineryInfo.MinDLODistance Then
                                VertspecifyTooSmall = True
                                Exit For
                            End If
                        Next

                        ' A too-small result is only reverted when both questions are given; a run
                        ' without questions writes it anyway.
                        If VertspecifyTooSmall AndAlso Not oChangedQ Is Nothing And Not oPrevChangedQ Is Nothing Then
                            VertSpecify = VertSpecifyOrig
                        End If

                        ' Every vertical entry is written, locked ones included.
                        For i = 1 To UBound(VertSpecify)
                            oGlass.Questions("Vertical Specify " & CType(i, String)).SetCurrentFloatValueAndAnsweredBy(VertSpecify(i), AnsweredBy.Default)
                        Next

                    End If
                End If

                ' The horizontal pass reuses VertSpecify, resized to totalBarsH entries.
                HorizontalPosts = PopulateBarThicknesses(oGlass, JoineryInfo, "Horizontal", totalBarsH - 2, lastH, PdgValue)
                NumBars = totalBarsH
                ReDim VertSpecify(NumBars)
                For i = 1 To UBound(VertSpecify)
                    ' Position i counts from the StartY side, and nemp is the entry number. Bottom
                    ' to Top keeps them equal; otherwise numbering is reversed, so with 4
                    ' divisions position 1 is entry 4. Bar widths follow position and question
                    ' values follow entry.
                    If InStr(cd, "Bottom to Top") > 0 Then
                        nemp = i
                    Else
                        nemp = UBound(VertSpecify) + 1 - i
                    End If

                    If i = 1 Then
                        If InStr(ct, "Daylight") > 0 Then
                            VertSpecify(nemp) = oGlass.Questions("Horizontal Specify " & CType(nemp, String)).CurrentFloatValue
                        ElseIf InStr(ct, "Glass") > 0 Then
                            ' Same offsets as the vertical pass, using StartY and jt in place of
                            ' StartX and jd.
                            VertSpecify(nemp) = oGlass.Questions("Horizontal Specify " & CType(nemp, String)).CurrentFloatValue + oGlass.StartY - jt - HorizontalPosts(i - 1) / 2
                        Else
                            VertSpecify(nemp) = oGlass.Questions("Horizontal Specify " & CType(nemp, String)).CurrentFloatValue + window.StartY - jt - HorizontalPosts(i - 1) / 2
                        End If
                    ElseIf i = UBound(VertSpecify) Then
                        If InStr(ct, "Daylight") > 0 Then
                            VertSpecify(nemp) = oGlass.Questions("Horizontal Specify " & CType(nemp, String)).CurrentFloatValue
                        ElseIf InStr(ct, "Glass") > 0 Then
                            VertSpecify(nemp) = oGlass.Questions("Horizontal Specify " & CType(nemp, String)).CurrentFloatValue + (jt + jh) - oGlass.StartY - oGlass.Height - HorizontalPosts(UBound(HorizontalPosts)) / 2
                        Else
                            VertSpecify(nemp) = oGlass.Questions("Horizontal Specify " & CType(nemp, String)).CurrentFloatValue + (jt + jh) - window.StartY - window.Height - HorizontalPosts(UBound(HorizontalPosts)) / 2
                        End If
                    Else
                        If InStr(ct, "Daylight") > 0 Then
                            VertSpecify(nemp) = oGlass.Questions("Horizontal Specify " & CType(nemp, String)).CurrentFloatValue
                        Else
                            ' Glass and Unit middle entries both lose half of each adjacent bar;
                            ' the Daylight branch above keeps the stored value.
                            VertSpecify(nemp) = oGlass.Questions("Horizontal Specify " & CType(nemp, String)).CurrentFloatValue - (HorizontalPosts(i - 1) / 2 + HorizontalPosts(i - 2) / 2)
                        End If
                    End If
                Next

                ' Stored-form snapshot for reverting, with the edited entry given its previous
                ' value, as in the vertical pass.
                Dim VertSpecifyOrig2() As Single = VertSpecify.Clone
                For i = 1 To UBound(VertSpecifyOrig2)
                    VertSpecifyOrig2(i) = oGlass.Questions("Horizontal Specify " & CType(i, String)).CurrentFloatValue
                Next
                If Not oChangedQ Is Nothing AndAlso oChangedQ.DisplayName.Contains("Horizontal Specify") AndAlso oPrevChangedQ IsNot Nothing Then
                    Dim index As Integer = Integer.Parse(oChangedQ.BackendName.Remove(0, "Horizontal Specify ".Length))
                    VertSpecifyOrig2(index) = oPrevChangedQ.CurrentFloatValue
                End If


                Leftover = 0
                ' Find out how much leftover there is
                LastBar = 0
                ' Locked heights are summed as in the vertical pass, with their bar shares for
                ' TrueDLO Daylight, then taken together with PdgValue off jh.
                For i = 1 To UBound(HorzChanged)
                    If HorzChanged(i) Then
                        Leftover += VertSpecify(i)
                        If JoineryInfo.DivisionType = DivisionType.TrueDLO And InStr(ct, "Daylight") > 0 Then
                            If i = 1 Or i = UBound(HorzChanged) Then
                                Leftover += HorizontalPosts(i - 1) / 2
                            Else
                                Leftover += HorizontalPosts(i - 1)
                            End If
                        ElseIf JoineryInfo.DivisionType = DivisionType.VinylMuttin Then
                        End If
                        LastBar += 1
                    End If
                Next
                Leftover = jh - PdgValue - Leftover

                ' Same reset rule and nested run as the vertical pass, using jh and the horizontal
                ' locks.
                If LastBar > 1 AndAlso LastBar = NumBars OrElse Leftover <= 0 AndAlso jh > 0 Then
                    ReDim HorzChanged(NumBars)
                    For i = 0 To UBound(HorzChanged)
                        oGlass.Questions("Horizontal Changed " & CType(i + 1, String)).SetCurrentStringValueAndAnsweredBy("False", AnsweredBy.Default)
                    Next
                    If RecallValidateSpecifyOptions Then
                        If Not oChangedQ Is Nothing AndAlso Not oPrevChangedQ Is Nothing Then
                            ValidateSpecifyOptions(oGlass, Nothing, Nothing)
                        End If

                    Else
                        RecallValidateSpecifyOptions = True
                        ValidateSpecifyOptions(oGlass, oChangedQ, oPrevChangedQ)
                    End If
                    RecallValidateSpecifyOptions = False
                    Exit Sub
                Else
                    LastBar = NumBars - LastBar
                    If LastBar > 0 Then
                        ' For example, jh 30 with 2 of 5 entries locked at 6 each and no bar share
                        ' leaves 18, so each of the 3 free entries gets 6.
                        AverageDiv = Leftover / LastBar
                        For i = 1 To UBound(HorzChanged)
                            ' Positions are walked in the same order as the forward conversion, so
                            ' the end cases use the right bars.
                            If InStr(cd, "Bottom to Top") > 0 Then
                                nemp = i
                            Else
                                nemp = UBound(HorzChanged) + 1 - i
                            End If

                            If Not HorzChanged(nemp) And (UBound(VertSpecify) >= nemp) Then
                                VertSpecify(nemp) = AverageDiv
                            End If

                            If InStr(ct, "Daylight") > 0 Then
                                If JoineryInfo.DivisionType = DivisionType.TrueDLO And HorzChanged(nemp) = False Then
                                    If i = 1 Then
                                        VertSpecify(nemp) = VertSpecify(nemp) - HorizontalPosts(0) / 2
                                    ElseIf i = UBound(HorzChanged) Then
                                        VertSpecify(nemp) = VertSpecify(nemp) - HorizontalPosts(UBound(HorizontalPosts)) / 2
                                    Else
                                        ' A TrueDLO Daylight middle entry loses half of each
                                        ' neighbouring bar, so 18 between bars 1 and 0.5 wide
                                        ' becomes 17.25.
                                        VertSpecify(nemp) = VertSpecify(nemp) - (HorizontalPosts(i - 1) / 2 + HorizontalPosts(i - 2) / 2)
                                    End If
                                End If
                            ElseIf InStr(ct, "Glass") > 0 Then
                                If i = 1 Then
                                    ' Reverses the Glass offset from the glass's StartY edge;
                                    ' locked entries are converted back as well.
                                    VertSpecify(nemp) = VertSpecify(nemp) - oGlass.StartY + jt + HorizontalPosts(i - 1) / 2
                                ElseIf i = UBound(HorzChanged) Then
                                    VertSpecify(nemp) = VertSpecify(nemp) - (jt + jh) + oGlass.StartY + oGlass.Height + HorizontalPosts(UBound(HorizontalPosts)) / 2
                                Else
                                    VertSpecify(nemp) = VertSpecify(nemp) + (HorizontalPosts(i - 1) / 2 + HorizontalPosts(i - 2) / 2)
                                End If
                            Else
                                If JoineryInfo.DivisionType = BasePatternLibrary.DivisionType.VinylMuttin Then
                                    If i = 1 Then
                                        VertSpecify(nemp) = VertSpecify(nemp) - window.StartY + jt + HorizontalPosts(i - 1) / 2
                                    ElseIf i = UBound(HorzChanged) Then
                                        VertSpecify(nemp) = VertSpecify(nemp) - (jt + jh) + window.StartY + window.Height + HorizontalPosts(UBound(HorizontalPosts)) / 2
                                    Else
                                        VertSpecify(nemp) = VertSpecify(nemp) + (HorizontalPosts(i - 1) / 2 + HorizontalPosts(i - 2) / 2)
                                    End If
                                Else
                                    If i = 1 Then
                                        VertSpecify(nemp) = VertSpecify(nemp) - window.StartY + jt + HorizontalPosts(i - 1) / 2
                                    ElseIf i = UBound(HorzChanged) Then
                                        VertSpecify(nemp) = VertSpecify(nemp) - (jt + jh) + window.StartY + window.Height + HorizontalPosts(UBound(HorizontalPosts)) / 2
                                    Else
                                        VertSpecify(nemp) = VertSpecify(nemp) + (HorizontalPosts(i - 1) / 2 + HorizontalPosts(i - 2) / 2)
                                    End If
                                End If
                            End If
                        Next

                        ' Same minimum check as the vertical pass, on stored-form values.
                        Dim VertspecifyTooSmall As Boolean = False
                        For i = 1 To UBound(VertSpecify)
                            If VertSpecify(i) < JoineryInfo.MinDLODistance Then
                                VertspecifyTooSmall = True
                                Exit For
                            End If
                        Next

                        If VertspecifyTooSmall AndAlso Not oChangedQ Is Nothing And Not oPrevChangedQ Is Nothing Then
                            VertSpecify = VertSpecifyOrig2
                        End If

                        ' Horizontal entries are written in entry order, locked ones included.
                        For i = 1 To UBound(VertSpecify)
                            oGlass.Questions("Horizontal Specify " & CType(i, String)).SetCurrentFloatValueAndAnsweredBy(VertSpecify(i), AnsweredBy.Default)
                        Next
                    End If
                End If

            ' Values here are running coordinates, each entry being the previous one plus a
            ' division. They are only rebuilt when no entry in that direction is locked; otherwise
            ' they stay as stored.
            Case "CL Coordinates from OS Glass (Baseline)"
                ' For Vertical Direction
                Dim OnlyChangedQ As Boolean = True
                ' OnlyChangedQ ends True only if no lock flag is set.
                For i = 1 To UBound(VertChanged)
                    If VertChanged(i) Then
                        OnlyChangedQ = False
                        Exit For
                    End If
                Next
                If OnlyChangedQ Then
                    VerticalPosts = PopulateBarThicknesses(oGlass, JoineryInfo, "Vertical", totalBarsV - 2, lastH, PdgValue)
                    If JoineryInfo.WideHighReference = WideHighReference.BarNumberAsNumberOfGrilleDivisions Then
                        ' Even share of the span less PdgValue: with jw 40, PdgValue 0 and Number
                        ' Wide 3 counting bars, 40 / 4 = 10.
                        AverageDiv = (jw - PdgValue) / oGlass.Questions("Number Wide").CurrentFloatValue
                    Else
                        AverageDiv = (jw - PdgValue) / (oGlass.Questions("Number Wide").CurrentFloatValue + 1)
                    End If
                    ' The first entry is relative to the glass's left edge. With AverageDiv 10,
                    ' StartX 2 and jd 3 it is 10 - 2 + 3 = 11, and the following entries are 21,
                    ' 31 and so on.
                    oGlass.Questions("Vertical Specify 1").SetCurrentFloatValueAndAnsweredBy(AverageDiv - oGlass.StartX + jd, AnsweredBy.Default)

                    i = 2
                    ' Each entry reads the one just written, so entries are set in ascending
                    ' order. The last entry also takes off the gap between the span's right side
                    ' and the glass's right side.
                    Do While i <= UBound(VertChanged)
                        If i = UBound(VertChanged) Then
                            oGlass.Questions("Vertical Specify " & CType(i, String)).SetCurrentFloatValueAndAnsweredBy(oGlass.Questions("Vertical Specify " & CType(i - 1, String)).CurrentFloatValue + AverageDiv - (jd + jw) + oGlass.StartX + oGlass.Width, AnsweredBy.Default)
                        Else
                            oGlass.Questions("Vertical Specify " & CType(i, String)).SetCurrentFloatValueAndAnsweredBy(oGlass.Questions("Vertical Specify " & CType(i - 1, String)).CurrentFloatValue + AverageDiv, AnsweredBy.Default)
                        End If
                        i += 1
                    Loop
                End If
                ' For Horizontal Direction  CL Coordinates from OS Glass (Baseline)
                OnlyChangedQ = True
                For i = 1 To UBound(HorzChanged)
                    If HorzChanged(i) Then
                        OnlyChangedQ = False
                        Exit For
                    End If
                Next
                If OnlyChangedQ Then
                    ' The horizontal entries are rebuilt the same way from jh, jt and the glass's
                    ' StartY and Height.
                    HorizontalPosts = PopulateBarThicknesses(oGlass, JoineryInfo, "Horizontal", totalBarsH - 2, lastH, PdgValue)
                    If JoineryInfo.WideHighReference = WideHighReference.BarNumberAsNumberOfGrilleDivisions Then
                        AverageDiv = (jh - PdgValue) / oGlass.Questions("Number High").CurrentFloatValue
                    Else
                        AverageDiv = (jh - PdgValue) / (oGlass.Questions("Number High").CurrentFloatValue + 1)
                    End If

                    oGlass.Questions("Horizontal Specify 1").SetCurrentFloatValueAndAnsweredBy(AverageDiv - oGlass.StartY + jt, AnsweredBy.Default)

                    i = 2
                    Do While i <= UBound(HorzChanged)
                        If i = UBound(HorzChanged) Then
                            oGlass.Questions("Horizontal Specify " & CType(i, String)).SetCurrentFloatValueAndAnsweredBy(oGlass.Questions("Horizontal Specify " & CType(i - 1, String)).CurrentFloatValue + AverageDiv - (jt + jh) + oGlass.StartY + oGlass.Height, AnsweredBy.Default)
                        Else
                            oGlass.Questions("Horizontal Specify " & CType(i, String)).SetCurrentFloatValueAndAnsweredBy(oGlass.Questions("Horizontal Specify " & CType(i - 1, String)).CurrentFloatValue + AverageDiv, AnsweredBy.Default)
                        End If
                        i += 1
                    Loop
                End If
            ' Unit values start from jd and add half of each bar crossed, so bar widths enter the
            ' arithmetic here, unlike in the Baseline case.
            Case "CL Coordinates from OS Unit"
                ' For Vertical Direction
                Dim OnlyChangedQ As Boolean = True
                For i = 1 To UBound(VertChanged)
                    If VertChanged(i) Then
                        OnlyChangedQ = False
                        Exit For
                    End If
                Next

                If OnlyChangedQ Then
                    VerticalPosts = PopulateBarThicknesses(oGlass, JoineryInfo, "Vertical", totalBarsV - 2, lastH, PdgValue)
                    If JoineryInfo.WideHighReference = WideHighReference.BarNumberAsNumberOfGrilleDivisions Then
                        AverageDiv = (jw - PdgValue) / oGlass.Questions("Number Wide").CurrentFloatValue
                    Else
                        AverageDiv = (jw - PdgValue) / (oGlass.Questions("Number Wide").CurrentFloatValue + 1)
                    End If

                    ' With jd 3, AverageDiv 10 and bars 1 wide, entry 1 is 3 + 10 + 0.5 = 13.5 and
                    ' entry 2 is 13.5 + 10 + 1 = 24.5.
                    oGlass.Questions("Vertical Specify 1").SetCurrentFloatValueAndAnsweredBy(jd + AverageDiv + VerticalPosts(0) / 2, AnsweredBy.Default)

                    i = 2
                    ' The loop stops one short of the last entry, which keeps its stored value.
                    Do While i <= UBound(VertChanged) - 1
                        oGlass.Questions("Vertical Specify " & CType(i, String)).SetCurrentFloatValueAndAnsweredBy( _
                            oGlass.Questions("Vertical Specify " & CType(i - 1, String)).CurrentFloatValue + AverageDiv + _
                            (VerticalPosts(i - 1) / 2 + VerticalPosts(i - 2) / 2), AnsweredBy.Default)
                        i += 1
                    Loop
                End If
                ' For Horizontal Direction
                OnlyChangedQ = True
                For i = 1 To UBound(HorzChanged)
                    If HorzChanged(i) Then
                        OnlyChangedQ = False
                        Exit For
                    End If
                Next
                If OnlyChangedQ Then
                    HorizontalPosts = PopulateBarThicknesses(oGlass, JoineryInfo, "Horizontal", totalBarsH - 2, lastH, PdgValue)
                    If JoineryInfo.WideHighReference = WideHighReference.BarNumberAsNumberOfGrilleDivisions Then
                        AverageDiv = (jh - PdgValue) / oGlass.Questions("Number High").CurrentFloatValue
                    Else
                        AverageDiv = (jh - PdgValue) / (oGlass.Questions("Number High").CurrentFloatValue + 1)
                    End If

                    ' Horizontal Unit entries are rebuilt the same way from jt, AverageDiv and the
                    ' horizontal bars.
                    oGlass.Questions("Horizontal Specify 1").SetCurrentFloatValueAndAnsweredBy(jt + AverageDiv + HorizontalPosts(0) / 2, AnsweredBy.Default)

                    i = 2
                    Do While i <= UBound(HorzChanged) - 1
                        oGlass.Questions("Horizontal Specify " & CType(i, String)).SetCurrentFloatValueAndAnsweredBy( _
                            oGlass.Questions("Horizontal Specify " & CType(i - 1, String)).CurrentFloatValue + AverageDiv + ( _
                                HorizontalPosts(i - 1) / 2 + HorizontalPosts(i - 2) / 2), AnsweredBy.Default)
                        i += 1

                    Loop
                End If
        End Select
        ' Lock flags are stored as Boolean.ToString text, 'True' or 'False', which is the same
        ' text compared when they are read back.
        For i = 1 To UBound(VertChanged)
            If Not oGlass.Questions("Vertical Changed " & CType(i, String)) Is Nothing Then
                oGlass.Questions("Vertical Changed " & CType(i, String)).SetCurrentStringValueAndAnsweredBy(VertChanged(i).ToString, AnsweredBy.Default)
            End If
        Next
        For i = 1 To UBound(HorzChanged)
            If Not oGlass.Questions("Horizontal Changed " & CType(i, String)) Is Nothing Then
                oGlass.Questions("Horizontal Changed " & CType(i, String)).SetCurrentStringValueAndAnsweredBy(HorzChanged(i).ToString, AnsweredBy.Default)
            End If
        Next

        ' Restores the start point and offsets saved before the override.
        If tofsetTheStartPoint = True Then
            JoineryInfo.DivisionStartPoint = jisp
            JoineryInfo.LightSpeed_HeadOffset = jiasho
            JoineryInfo.LightSpeed_LeftOffset = jiaslo
            JoineryInfo.LightSpeed_SillOffset = jiaslf
            JoineryInfo.LightSpeed_RightOffset = jiasro
        End If

    End Sub

#End Region


End Class ' RectangleBasePattern (clsPatterns.vb)
