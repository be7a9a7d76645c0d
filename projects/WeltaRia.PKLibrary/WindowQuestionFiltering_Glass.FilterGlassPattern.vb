' Narrows the answers offered by two glass questions on a window, using the window's size and
' shape, the unit's glass choices and traits read from other questions. FilterGlassPattern first
' climbs to the top-level parent window and reads its back-end answer values. When the obscure
' pattern is chosen, it hides patterns that fail size limits or clash with the low-E type, triple
' glazing, a Forgent unit or the laminate code. It then moves a selection away from answers it
' always hides, applies a rule for one unit type, and calls ValidateInternalAnswers and then
' ValidateCurrentQuestion. FilterLaminateWhichPane uses the same climb to the parent window but
' only ever shows its question and hides one answer; neither method hides the question itself.
Option Strict Off
Option Explicit On

Partial Public Class WindowQuestionFiltering_Glass
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Filter the glass pattern
    ''' </summary>
    ''' <param name="SourceWindow"></param>
    ''' <param name="GlassPattern"></param>
    ''' <remarks></remarks>
    Private Sub FilterGlassPattern(ByVal SourceWindow As AWindow, ByRef GlassPattern As Question)
        ' A missing question ends the method before any filtering, so neither validation call at
        ' the end runs for it.
        If GlassPattern Is Nothing Then Exit Sub

        'Exit if no window or unit (detect by looking for a parent windowset)
        Dim ParentUnit As Window = SourceWindow
        ' Follows ParentWindow links until it reaches the root window. That root is used both for
        ' the windowset check and for the unit-level questions read below. SourceWindow itself
        ' must not be Nothing here.
        Do Until ParentUnit.ParentWindow Is Nothing
            ParentUnit = ParentUnit.ParentWindow
        Loop
        ' If the root's windowset holds no windows, the method exits without remapping or
        ' validating the current answer.
        If ParentUnit.ParentWindowset.Windows.Count = 0 Then Exit Sub

        'get current glass pattern
        Dim CurrentBEValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Obscure / Opaque Glass", True, "")
        ' Passed to ValidateInternalAnswers at the end. In this method only "Custom" is ever
        ' added, and only for a Forgent unit with an obscure pattern.
        Dim ValidAnswers As New List(Of String)

        'Do obscure stuff
        If CurrentBEValue = "Pattern (Obscure)" Then
            Dim Is78Thick As Boolean
            Dim IsTripleGlazed, Is4500, IsForgent As Boolean
            ' Set only by the GlassType Select Case below. Any glass type not listed there leaves
            ' it False.
            Dim PatternIsInstalled As Boolean = False
            Dim GlassType As String
            Dim AlliedEdge As String

            'determine filtering
            Dim Is1In As Boolean = True
            ' Every allowance flag starts True, meaning the pattern fits. The size checks below
            ' can only clear a flag, never set it back.
            Dim Is11in2 As Boolean = True
            Dim Is21in8 As Boolean = True
            Dim Is24in As Boolean = True
            Dim Is38in As Boolean = True
            Dim IsVertical34in As Boolean = True
            Dim IsHorizontal34in As Boolean = True
            Dim Is62 As Boolean = True
            Dim IsAqualite As Boolean = True


            ' These unit traits are read from the root window, not from SourceWindow.
            IsTripleGlazed = CC_IsTripleGlazed(ParentUnit)

            Is78Thick = CC_Is78Thick(ParentUnit)
            Is4500 = CC_Is4500(ParentUnit)
            IsForgent = CC_IsForgent(ParentUnit)

            'get glass type (backend) and allied edge presence (question exists or not)
            GlassType = GetQuestionCurrentBackEndValue(ParentUnit, "Glass", "Glass", True, "")
            ' When the main glass answer is "Other", the real type comes from the "Other Glass"
            ' question. The Select Case below then matches either source the same way.
            If GlassType = "Other" Then
                GlassType = GetQuestionCurrentBackEndValue(ParentUnit, "Glass", "Other Glass", True, "")
            End If
            ' The laminate code comes from SourceWindow's own "Glass Type" answer. A value that is
            ' not one of the listed Lami names matches no Case below, so no laminate-based hiding
            ' happens.
            AlliedEdge = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Type", True, "")

            'show the question and filter glaze pattern
            GlassPattern.Visible = True
            ' Circle windows get their own limits. Most of them are 2 larger than the non-circle
            ' ones; the 5/32" Rain width-and-height pair and the Pattern 62 single-side cap differ
            ' from that pattern.
            If SourceWindow.Shape = WindowTypes.Circle Then
                ' And binds tighter than Or in VB, so this reads (W>46 And H>46) Or W>82 Or H>82.
                ' A 50x40 circle keeps the 1/8" chips because 40 is not above 46. A 50x50 or a
                ' 30x83 circle loses them.
                If System.Convert.ToSingle(SourceWindow.Width) > 46 And System.Convert.ToSingle(SourceWindow.Height) > 46 _
                    Or System.Convert.ToSingle(SourceWindow.Width) > 82 Or System.Convert.ToSingle(SourceWindow.Height) > 82 Then
                    Is1In = False
                End If
                If System.Convert.ToSingle(SourceWindow.Width) > 58 And System.Convert.ToSingle(SourceWindow.Height) > 58 _
                    Or System.Convert.ToSingle(SourceWindow.Width) > 82 Or System.Convert.ToSingle(SourceWindow.Height) > 82 Then
                    Is11in2 = False
                End If
                ' Unlike the neighbouring checks, this one caps width at 70 but height at 82, so
                ' the limit is not symmetric.
                If System.Convert.ToSingle(SourceWindow.Width) > 58 And System.Convert.ToSingle(SourceWindow.Height) > 58 _
                    Or System.Convert.ToSingle(SourceWindow.Width) > 70 Or System.Convert.ToSingle(SourceWindow.Height) > 82 Then
                    Is21in8 = False
                End If
                If System.Convert.ToSingle(SourceWindow.Width) > 61 And System.Convert.ToSingle(SourceWindow.Height) > 61 _
                    Or System.Convert.ToSingle(SourceWindow.Width) > 86 Or System.Convert.ToSingle(SourceWindow.Height) > 86 Then
                    Is24in = False
                End If
                If System.Convert.ToSingle(SourceWindow.Width) > 94 And System.Convert.ToSingle(SourceWindow.Height) > 94 _
                    Or System.Convert.ToSingle(SourceWindow.Width) > 128 Or System.Convert.ToSingle(SourceWindow.Height) > 128 Then
                    Is38in = False
                End If
                '3/4" Vertical reeded (checking arch width and combined height, since horizontalish reeds)
                If System.Convert.ToSingle(SourceWindow.Width) > 68 Or System.Convert.ToSingle(SourceWindow.Height) > 98 Then
                    IsVertical34in = False
                End If
                '3/4" Horizontal reeded (checking arch height and combined width, since verticalish reeds)
                If System.Convert.ToSingle(SourceWindow.Width) > 98 Or System.Convert.ToSingle(SourceWindow.Height) > 68 Then
                    IsHorizontal34in = False
                End If
                ' For a circle, Pattern 62 caps a single side at 96. For other shapes the cap is
                ' 80, well below the usual 2-less pattern.
                If System.Convert.ToSingle(SourceWindow.Width) > 70 And System.Convert.ToSingle(SourceWindow.Height) > 70 _
                    Or System.Convert.ToSingle(SourceWindow.Width) > 96 Or System.Convert.ToSingle(SourceWindow.Height) > 96 Then
                    Is62 = False
                End If
                If System.Convert.ToSingle(SourceWindow.Width) > 70 And System.Convert.ToSingle(SourceWindow.Height) > 70 _
                    Or System.Convert.ToSingle(SourceWindow.Width) > 94 Or System.Convert.ToSingle(SourceWindow.Height) > 94 Then
                    IsAqualite = False
                End If
            Else
                ' Non-circle limits. The same And-before-Or grouping applies to each condition in
                ' this branch.
                If System.Convert.ToSingle(SourceWindow.Width) > 44 And System.Convert.ToSingle(SourceWindow.Height) > 44 _
                    Or System.Convert.ToSingle(SourceWindow.Width) > 80 Or System.Convert.ToSingle(SourceWindow.Height) > 80 Then
                    Is1In = False
                End If
                If System.Convert.ToSingle(SourceWindow.Width) > 56 And System.Convert.ToSingle(SourceWindow.Height) > 56 _
                    Or System.Convert.ToSingle(SourceWindow.Width) > 80 Or System.Convert.ToSingle(SourceWindow.Height) > 80 Then
                    Is11in2 = False
                End If
                If System.Convert.ToSingle(SourceWindow.Width) > 58 And System.Convert.ToSingle(SourceWindow.Height) > 58 _
                    Or System.Convert.ToSingle(SourceWindow.Width) > 68 Or System.Convert.ToSingle(SourceWindow.Height) > 80 Then
                    Is21in8 = False
                End If
                If System.Convert.ToSingle(SourceWindow.Width) > 59 And System.Convert.ToSingle(SourceWindow.Height) > 59 _
                    Or System.Convert.ToSingle(SourceWindow.Width) > 84 Or System.Convert.ToSingle(SourceWindow.Height) > 84 Then
                    Is24in = False
                End If
                If System.Convert.ToSingle(SourceWindow.Width) > 92 And System.Convert.ToSingle(SourceWindow.Height) > 92 _
                    Or System.Convert.ToSingle(SourceWindow.Width) > 126 Or System.Convert.ToSingle(SourceWindow.Height) > 126 Then
                    Is38in = False
                End If
                '3/4" Vertical reeded (checking arch width and combined height, since horizontalish reeds)
                If System.Convert.ToSingle(SourceWindow.Width) > 66 Or System.Convert.ToSingle(SourceWindow.Height) > 96 Then
                    IsVertical34in = False
                End If
                '3/4" Horizontal reeded (checking arch height and combined width, since verticalish reeds)
                If System.Convert.ToSingle(SourceWindow.Width) > 96 Or System.Convert.ToSingle(SourceWindow.Height) > 66 Then
                    IsHorizontal34in = False
                End If
                ' A 70x40 rectangle passes here (40≤68, neither side over 80). A 70x70 rectangle
                ' fails here.
                If System.Convert.ToSingle(SourceWindow.Width) > 68 And System.Convert.ToSingle(SourceWindow.Height) > 68 _
                    Or System.Convert.ToSingle(SourceWindow.Width) > 80 Or System.Convert.ToSingle(SourceWindow.Height) > 80 Then
                    Is62 = False
                End If
                If System.Convert.ToSingle(SourceWindow.Width) > 68 And System.Convert.ToSingle(SourceWindow.Height) > 68 _
                    Or System.Convert.ToSingle(SourceWindow.Width) > 92 Or System.Convert.ToSingle(SourceWindow.Height) > 92 Then
                    IsAqualite = False
                End If
            End If

            ' One cleared flag can hide several answers: two for Is1In and three for Is11in2. Each
            ' lookup is tested for Nothing because a question may not carry every pattern.
            If Not Is1In Then
                If Not GlassPattern.Answers("1/8"" Single Glue Chip") Is Nothing Then GlassPattern.Answers("1/8"" Single Glue Chip").Visible = False
                If Not GlassPattern.Answers("1/8"" Double Glue Chip") Is Nothing Then GlassPattern.Answers("1/8"" Double Glue Chip").Visible = False
            End If
            If Not Is11in2 Then
                If Not GlassPattern.Answers("1/8"" Aquatex") Is Nothing Then GlassPattern.Answers("1/8"" Aquatex").Visible = False
                If Not GlassPattern.Answers("5/32"" Industrex") Is Nothing Then GlassPattern.Answers("5/32"" Industrex").Visible = False
                If Not GlassPattern.Answers("3/16"" Flutex") Is Nothing Then GlassPattern.Answers("3/16"" Flutex").Visible = False
            End If
            ' AndAlso skips the answer lookups entirely while the flag is still True.
            If Not Is21in8 AndAlso Not GlassPattern.Answers("5/32"" Rain") Is Nothing Then GlassPattern.Answers("5/32"" Rain").Visible = False
            If Not Is38in AndAlso Not GlassPattern.Answers("Frosted Matte") Is Nothing Then GlassPattern.Answers("Frosted Matte").Visible = False
            If Not IsVertical34in AndAlso Not GlassPattern.Answers("5/32"" Vertical Reeded (7/16"")") Is Nothing Then GlassPattern.Answers("5/32"" Vertical Reeded (7/16"")").Visible = False
            If Not IsHorizontal34in AndAlso Not GlassPattern.Answers("5/32"" Horizontal Reeded (7/16"")") Is Nothing Then GlassPattern.Answers("5/32"" Horizontal Reeded (7/16"")").Visible = False
            If Not Is62 AndAlso Not GlassPattern.Answers("Pattern 62") Is Nothing Then GlassPattern.Answers("Pattern 62").Visible = False
            If Not IsAqualite AndAlso Not GlassPattern.Answers("Aqualite") Is Nothing Then GlassPattern.Answers("Aqualite").Visible = False

            'Remove patterns for certain low-E glass and triple-glazed units
            Select Case GlassType
                ' The two dual low-E types always mark the pattern as installed. The solar types
                ' below do so only on triple-glazed units.
                Case "H-K LoE 240 surface #2/LoE 180 surface #5", "Non-H-K LoE surface #2/LoE 180 surface #5"
                    PatternIsInstalled = True
                Case "Solar Low-E", "Solar Control Low-E", "Solar Increased Control Low-E", "Solar Gain Low-E", "Solar Advanced Control Low-E"
                    If IsTripleGlazed Then
                        PatternIsInstalled = True
                    End If
                Case Else
            End Select
            ' And binds tighter than Or, so this reads PatternIsInstalled Or (triple And 7/8
            ' thick) Or Solar Gain Low-E. That means Solar Gain Low-E hides these four patterns
            ' even on units that are not triple glazed.
            If PatternIsInstalled = True Or IsTripleGlazed = True And Is78Thick = True Or GlassType = "Solar Gain Low-E" Then
                If Not GlassPattern.Answers("5/32"" Rain") Is Nothing Then GlassPattern.Answers("5/32"" Rain").Visible = False
                If Not GlassPattern.Answers("3/16"" Flutex") Is Nothing Then GlassPattern.Answers("3/16"" Flutex").Visible = False
                If Not GlassPattern.Answers("5/32"" Vertical Reeded (7/16"")") Is Nothing Then GlassPattern.Answers("5/32"" Vertical Reeded (7/16"")").Visible = False
                If Not GlassPattern.Answers("5/32"" Horizontal Reeded (7/16"")") Is Nothing Then GlassPattern.Answers("5/32"" Horizontal Reeded (7/16"")").Visible = False
            End If
            ' A triple-glazed 7/8 thick unit also loses these three patterns, on top of the four
            ' hidden above.
            If IsTripleGlazed = True And Is78Thick = True Then
                If Not GlassPattern.Answers("1/8"" Aquatex") Is Nothing Then GlassPattern.Answers("1/8"" Aquatex").Visible = False
                If Not GlassPattern.Answers("5/32"" Industrex") Is Nothing Then GlassPattern.Answers("5/32"" Industrex").Visible = False
                If Not GlassPattern.Answers("Aqualite") Is Nothing Then GlassPattern.Answers("Aqualite").Visible = False
            End If

            'Remove Aquatex and Industrex for Forgent units
            If IsForgent Then
                If Not GlassPattern.Answers("1/8"" Aquatex") Is Nothing Then GlassPattern.Answers("1/8"" Aquatex").Visible = False
                If Not GlassPattern.Answers("5/32"" Industrex") Is Nothing Then GlassPattern.Answers("5/32"" Industrex").Visible = False
                ' Forgent units add "Custom" to the list handed to ValidateInternalAnswers.
                ValidAnswers.Add("Custom")
            End If

            ' Only the listed Lami codes enter this block. Each inner If hides its group of
            ' patterns unless the code appears in that group's exception list. "Lami63" keeps
            ' Rain, the reeded patterns and Industrex, but loses Aquatex, Single Glue Chip,
            ' Frosted Matte, 1/4" Frosted Matte and Aqualite. "Lami84" appears in no exception
            ' list, so it loses every group.
            Select Case AlliedEdge
                Case "Lami36", "Lami36-TE", "Lami37", "Lami37-TE", "Lami38-TE", "Lami46", "Lami46-TE", "Lami48", "Lami60", "Lami61", "Lami62", _
                    "Lami63", "Lami64", "Lami65", "Lami66", "Lami67", "Lami68-TE", "Lami69", "Lami70", "Lami71", "Lami72", "Lami73", "Lami74", _
                    "Lami80", "Lami80-TE", "Lami81", "Lami81-TE", "Lami83", "Lami84", "Lami85", "Lami85-TE"
                    ' Codes in this list keep Aquatex, Single Glue Chip and Frosted Matte.
                    If AlliedEdge <> "Lami36" And AlliedEdge <> "Lami36-TE" And AlliedEdge <> "Lami60" And AlliedEdge <> "Lami61" And _
                    AlliedEdge <> "Lami62" And AlliedEdge <> "Lami64" And AlliedEdge <> "Lami66" And AlliedEdge <> "Lami69" And AlliedEdge <> "Lami72" And _
                    AlliedEdge <> "Lami73" And AlliedEdge <> "Lami74" And AlliedEdge <> "Lami80" And AlliedEdge <> "Lami80-TE" Then
                        If Not GlassPattern.Answers("1/8"" Aquatex") Is Nothing Then GlassPattern.Answers("1/8"" Aquatex").Visible = False
                        If Not GlassPattern.Answers("1/8"" Single Glue Chip") Is Nothing Then GlassPattern.Answers("1/8"" Single Glue Chip").Visible = False
                        If Not GlassPattern.Answers("Frosted Matte") Is Nothing Then GlassPattern.Answers("Frosted Matte").Visible = False
                    End If

                    ' Codes in this list keep Rain, both reeded patterns and Industrex.
                    If AlliedEdge <> "Lami37" And AlliedEdge <> "Lami37-TE" And AlliedEdge <> "Lami63" And AlliedEdge <> "Lami65" And AlliedEdge <> "Lami85" And AlliedEdge <> "Lami85-TE" Then
                        If Not GlassPattern.Answers("5/32"" Rain") Is Nothing Then GlassPattern.Answers("5/32"" Rain").Visible = False
                        If Not GlassPattern.Answers("5/32"" Vertical Reeded (7/16"")") Is Nothing Then GlassPattern.Answers("5/32"" Vertical Reeded (7/16"")").Visible = False
                        If Not GlassPattern.Answers("5/32"" Horizontal Reeded (7/16"")") Is Nothing Then GlassPattern.Answers("5/32"" Horizontal Reeded (7/16"")").Visible = False
                        If Not GlassPattern.Answers("5/32"" Industrex") Is Nothing Then GlassPattern.Answers("5/32"" Industrex").Visible = False
                    End If

                    ' Codes in this list keep 1/4" Frosted Matte.
                    If AlliedEdge <> "Lami46" And AlliedEdge <> "Lami46-TE" And AlliedEdge <> "Lami67" And AlliedEdge <> "Lami70" And AlliedEdge <> "Lami81" And AlliedEdge <> "Lami81-TE" Then
                        If Not GlassPattern.Answers("1/4"" Frosted Matte") Is Nothing Then GlassPattern.Answers("1/4"" Frosted Matte").Visible = False
                    End If

                    ' Codes in this list keep Aqualite.
                    If AlliedEdge <> "Lami38-TE" And AlliedEdge <> "Lami48" And AlliedEdge <> "Lami68-TE" And AlliedEdge <> "Lami83" Then
                        If Not GlassPattern.Answers("Aqualite") Is Nothing Then GlassPattern.Answers("Aqualite").Visible = False
                    End If
            End Select
        End If

        'Lami pattern changes
        If Not GlassPattern Is Nothing Then
            ' From here on the code runs whatever the obscure choice was. Double Glue Chip is
            ' always hidden below, so a current Double selection moves to Single Glue Chip. This
            ' move does not check whether Single was itself hidden by the size check.
            If Not GlassPattern.CurrentAnswer Is Nothing Then
                If GlassPattern.CurrentAnswerBackendName = "1/8"" Double Glue Chip" Then
                    If Not GlassPattern.Answers("1/8"" Single Glue Chip") Is Nothing Then
                        GlassPattern.CurrentAnswer = GlassPattern.Answers("1/8"" Single Glue Chip")
                    End If
                End If
            End If

            ' Hidden with no condition, after the remap above, so the remap step sees the old
            ' selection before it disappears.
            If Not GlassPattern.Answers("1/8"" Double Glue Chip") Is Nothing Then GlassPattern.Answers("1/8"" Double Glue Chip").Visible = False
        End If
        If Not GlassPattern Is Nothing Then
            If Not GlassPattern.CurrentAnswer Is Nothing Then
                ' A current Flutex selection moves to "Custom". Flutex is then hidden with no
                ' condition.
                If GlassPattern.CurrentAnswerBackendName = "3/16"" Flutex" Then
                    If Not GlassPattern.Answers("Custom") Is Nothing Then
                        GlassPattern.CurrentAnswer = GlassPattern.Answers("Custom")
                    End If
                End If
            End If

            If Not GlassPattern.Answers("3/16"" Flutex") Is Nothing Then GlassPattern.Answers("3/16"" Flutex").Visible = False
        End If
        If Not GlassPattern Is Nothing Then
            If Not GlassPattern.CurrentAnswer Is Nothing Then
                ' The same remap-then-hide step, here for Industrex.
                If GlassPattern.CurrentAnswerBackendName = "5/32"" Industrex" Then
                    If Not GlassPattern.Answers("Custom") Is Nothing Then
                        GlassPattern.CurrentAnswer = GlassPattern.Answers("Custom")
                    End If
                End If
            End If

            If Not GlassPattern.Answers("5/32"" Industrex") Is Nothing Then GlassPattern.Answers("5/32"" Industrex").Visible = False
        End If
        If Not GlassPattern Is Nothing Then
            If Not GlassPattern.CurrentAnswer Is Nothing Then
                ' The same remap-then-hide step, here for Aquatex.
                If GlassPattern.CurrentAnswerBackendName = "1/8"" Aquatex" Then
                    If Not GlassPattern.Answers("Custom") Is Nothing Then
                        GlassPattern.CurrentAnswer = GlassPattern.Answers("Custom")
                    End If
                End If
            End If

            If Not GlassPattern.Answers("1/8"" Aquatex") Is Nothing Then GlassPattern.Answers("1/8"" Aquatex").Visible = False
        End If
        If Not GlassPattern Is Nothing Then
            If Not GlassPattern.CurrentAnswer Is Nothing Then
                ' A current 1/4" Frosted Matte selection moves to plain Frosted Matte. This
                ' happens even if Frosted Matte was hidden by the size or laminate checks.
                If GlassPattern.CurrentAnswerBackendName = "1/4"" Frosted Matte" Then
                    If Not GlassPattern.Answers("Frosted Matte") Is Nothing Then
                        GlassPattern.CurrentAnswer = GlassPattern.Answers("Frosted Matte")
                    End If
                End If
            End If

            If Not GlassPattern.Answers("1/4"" Frosted Matte") Is Nothing Then GlassPattern.Answers("1/4"" Frosted Matte").Visible = False
        End If
        ' Rain is not always hidden, so this step differs from the ones above. It moves to
        ' "Custom" only when Rain is the current answer, Rain is hidden, and Custom is visible. A
        ' 60x60 circle clears Is21in8, so a current Rain answer there ends up on Custom.
        If Not GlassPattern Is Nothing Then
            If Not GlassPattern.CurrentAnswer Is Nothing Then
                If Not GlassPattern.CurrentAnswer.Visible Then
                    If GlassPattern.CurrentAnswerBackendName = "5/32"" Rain" Then
                        If Not GlassPattern.Answers("Custom") Is Nothing Then
                            If GlassPattern.Answers("Custom").Visible Then
                                GlassPattern.CurrentAnswer = GlassPattern.Answers("Custom")
                            End If
                        End If
                    End If
                End If
            End If
        End If

        'pribenia myq
        '6537: PRIBENIA : Update the "Default Answer" for the Glass in the Swing Door Unit to "Pattern 62"
        If Not GlassPattern Is Nothing AndAlso CC_IsCGImyQ(SourceWindow) Then
            ' String.Contains is case-sensitive, so only back-end values holding "Obscure" in that
            ' exact casing trigger the rule.
            Dim backendValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "myQ Pet Portal", "Glass", True, "")
            If backendValue.Contains("Obscure") Then
                'Manually set the answer to Pattern 62 if
                '> the unit is a pribenia myq unit
                '> the myQ Pet Portal is Like Obscure or Obscure
                GlassPattern.SetCurrentAnswer("Pattern 62")
                ' Runs right after the forced answer, so the answer is marked as set by a rule
                ' rather than by the user.
                GlassPattern.AnsweredBy = AnsweredBy.Rule
            End If
        End If

        ' ValidAnswers is empty here unless the Forgent branch ran.
        ValidateInternalAnswers(SourceWindow, GlassPattern, ValidAnswers)

        ' Runs after the internal check, on every path that got past the windowset test, including
        ' windows with no obscure pattern.
        ValidateCurrentQuestion(GlassPattern, SourceWindow)

    End Sub

    ''' <summary>
    ''' Filter the laminate stuff (are we laminating and which pane)
    ''' </summary>
    ''' <param name="SourceWindow"></param>
    ''' <param name="LaminateWhichPane"></param>
    ''' <remarks></remarks>
    Private Sub FilterLaminateWhichPane(ByVal SourceWindow As AWindow, ByRef LaminateWhichPane As Question)
        ' A missing question ends the method at once.
        If LaminateWhichPane Is Nothing Then Exit Sub

        ' IsLaminated holds the unit's "Glass" back-end value, which is compared with "Insulated"
        ' below. LaminationType holds the unit's "Model" value.
        Dim IsLaminated As String, Glass As String, LaminationType As String, ParentUnit As Window
        Dim isDev As Boolean, isDoor As Boolean, IsVinyl As Boolean

        'get basic info and current lami pattern, if any
        ParentUnit = SourceWindow
        ' The same climb to the root window as in FilterGlassPattern. Unlike that method, there is
        ' no empty-windowset check here.
        Do Until ParentUnit.ParentWindow Is Nothing
            ParentUnit = ParentUnit.ParentWindow
        Loop
        ' The "Glass" and "Model" answers come from the root window. The "Glass Type" answer comes
        ' from SourceWindow itself.
        IsLaminated = GetQuestionCurrentBackEndValue(ParentUnit, "Glass", "Glass", True, "")
        Glass = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Type", True, "")
        LaminationType = GetQuestionCurrentBackEndValue(ParentUnit, "Unit", "Model", True, "")
        isDev = CC_IsUserOnDevServer(ParentUnit)
        isDoor = CC_IsDoor(ParentUnit)
        IsVinyl = CC_IsVinyl(SourceWindow)

        'show lami question on non-vinyls when insulated with 1/4" laminate
        If IsLaminated = "Insulated" And Glass = "1/4"" Laminated" And Not IsVinyl And isDev = True Then
            LaminateWhichPane.Visible = True
            ' Door units and "Traditional" models lose the "Both Panes" answer. Nothing in this
            ' method makes that answer visible again.
            If isDoor = True Or LaminationType = "Traditional" Then
                If Not LaminateWhichPane.Answers("Both Panes") Is Nothing Then LaminateWhichPane.Answers("Both Panes").Visible = False
            End If
        End If

    End Sub


End Class
