' Recalculates the custom bar positions that a grille keeps as numbered glass questions ("Vertical
' Specify n", "Horizontal Specify n"). Values marked as changed stay locked, and the rest of the
' daylight opening is divided evenly among the other modules. A single routine reads the daylight
' opening, loads the per-index "Changed" flag questions into Boolean buffers, clears them when the
' division type or bar count changes, and locks the question just edited. It then branches on the
' "Custom Specify Type" answer to convert the stored values, spread the free space and write the
' values back, and finally copies the buffers into the flag questions. When locked values leave no
' room, it clears the flags and reruns itself, with the class flag RecallValidateSpecifyOptions
' limiting the depth.
Imports System.Math
Imports ZALDETIA.DataLayer
Imports ZALDETIA.Production.Interface.DataServices
Imports ZALDETIA.Renderer
Imports ZALDETIA.ShapeDrivers
Imports ZALDETIA.Tools
Imports ZALDETIA.UnitTesting
Imports ZALDETIA.Production

Partial Public Class GP25
    Inherits clsGrillePattern

    ''' <summary>
    ''' Works in place on oGlass: every result is written into its questions and nothing is
    ''' returned. oChangedQ is the question whose edit triggered the call, and oPrevChangedQ is
    ''' compared with it as the earlier answer. Either may be Nothing; then no value is newly locked
    ''' and the direction-flip step is skipped. Slot 0 of each buffer array below is never used,
    ''' because question indices start at 1.
    ''' </summary>
    Private Sub ValidateSpecifyOptions(ByVal oGlass As Glass, Optional ByVal oChangedQ As Question = Nothing, Optional ByVal oPrevChangedQ As Question = Nothing)

        Dim OffsetX As Single
        Dim DOHeight As Single
        Dim DOStartX As Single
        Dim DOStartY As Single
        Dim DOWidth As Single
        Dim bChangedVertical() As Boolean
        Dim bChangedHorizontal() As Boolean
        Dim tmpCDIArray() As Single = Nothing
        Dim ModuleSize As Single
        Dim ModulesFit As Integer
        Dim SpanOffset As Single = 0.0!
        Dim i As Integer
        Dim iCurrentBar As Integer

        ' OffsetX is only handed to PopulateBarThicknesses. It is zero for equal centerlines, one
        ' bar thickness for equal daylights, and stays at the Single default of zero for any other
        ' division type.
        If (JoineryI.DivisionType = DivisionType.Equal_CenterLines) Then
            OffsetX = 0.0!
        ElseIf (JoineryI.DivisionType = DivisionType.Equal_Daylights) Then
            OffsetX = Grilleapp.BarThickness
        End If
        ' DOStartX, DOWidth, DOStartY and DOHeight are assigned nowhere else in this method, so
        ' every daylight-opening figure used below comes from these two calls.
        Call GetDOWidth(oGlass, window, DOStartX, DOWidth, JoineryI)
        Call GetDOHeight(oGlass, window, DOStartY, DOHeight, JoineryI)

        If bChangedVertical Is Nothing Or bChangedHorizontal Is Nothing Then
            ReDim bChangedVertical(0)
            ReDim bChangedHorizontal(0)
        End If
        Dim NumMullionHorizontal As Integer
        Dim NumMullionVertical As Integer
        ' NumMullionHorizontal is the number of modules across the width and NumMullionVertical
        ' the number up the height. With a daylight-opening reference the answers are used as they
        ' are; otherwise one is added, so a "Number Wide" of 3 gives 4 modules. These counts size
        ' the flag buffers and the dimension arrays below.
        If JoineryI.WideHighReference = WideHighReference.Daylight_Opening Then
            NumMullionHorizontal = oGlass.Questions("Number Wide").CurrentFloatValue
            NumMullionVertical = oGlass.Questions("Number High").CurrentFloatValue
        Else
            NumMullionHorizontal = CInt(oGlass.Questions("Number Wide").CurrentFloatValue) + 1
            NumMullionVertical = CInt(oGlass.Questions("Number High").CurrentFloatValue) + 1
        End If

        Dim JustChanged As Boolean
        ' The direction-flip step runs only when the edit was to "Custom Specify Type" or "Custom
        ' Specify Direction" and an earlier answer is available to compare against.
        If Not oChangedQ Is Nothing AndAlso (oChangedQ.BackendName = "Custom Specify Type" Or oChangedQ.BackendName = "Custom Specify Direction") AndAlso Not IsNothing(oPrevChangedQ) Then
            JustChanged = False
            ' Switching between the two daylight-opening types, in either direction, counts as a
            ' flip of the vertical order.
            If oChangedQ.CurrentStringValue = "Daylight Opening (Left to Right, Top to Bottom)" And oPrevChangedQ.CurrentStringValue = "Daylight Opening" Then
                JustChanged = True
            ElseIf oChangedQ.CurrentStringValue = "Daylight Opening" And oPrevChangedQ.CurrentStringValue = "Daylight Opening (Left to Right, Top to Bottom)" Then
                JustChanged = True
            ElseIf oChangedQ.BackendName = "Custom Specify Direction" Then
                ' VB evaluates And before Or, so this is true when the direction moved from
                ' "Bottom to Top" to "Top to Bottom" or back, whatever the left-right part of the
                ' answer says.
                If InStr(oChangedQ.CurrentStringValue, "Top to Bottom") > 0 And InStr(oPrevChangedQ.CurrentStringValue, "Bottom to Top") > 0 Or InStr(oPrevChangedQ.CurrentStringValue, "Top to Bottom") > 0 And InStr(oChangedQ.CurrentStringValue, "Bottom to Top") > 0 Then
                    JustChanged = True
                End If
            End If
            ' On a flip the horizontal lock flags are mirrored, so that flag 1 moves to the last
            ' index and the last flag moves to index 1.
            If JustChanged Then
                Dim bReverseList() As Boolean

                ' The two coordinate types listed here get one slot fewer than the module count,
                ' and the other types get one slot per module. With 3 modules, the upper bounds
                ' are 2 and 3 respectively.
                If oGlass.Questions("Custom Specify Type").CurrentStringValue = "CL Coordinates from OS Glass (Baseline)" Or oGlass.Questions("Custom Specify Type").CurrentStringValue = "CL Coordinates from OS Unit" Then
                    ReDim bReverseList(NumMullionVertical - 1)
                Else
                    ReDim bReverseList(NumMullionVertical)
                End If
                ' The flags are read into a separate buffer first, so the mirrored write below
                ' never reads a flag it has already overwritten. A missing question leaves its
                ' slot False.
                For i = 1 To UBound(bReverseList)
                    If Not oGlass.Questions.Item("Horizontal Changed " & i) Is Nothing Then
                        If oGlass.Questions.Item("Horizontal Changed " & i).CurrentStringValue = "True" Then
                            bReverseList(i) = True
                        Else
                            bReverseList(i) = False
                        End If
                    End If
                Next
                ' Index i receives the entry at UBound - (i - 1). With an upper bound of 3, flag 1
                ' takes entry 3, flag 2 keeps entry 2 and flag 3 takes entry 1. A False left by a
                ' missing question is what moves to the mirrored index.
                For i = 1 To UBound(bReverseList)
                    If Not oGlass.Questions.Item("Horizontal Changed " & i) Is Nothing Then
                        oGlass.Questions.Item("Horizontal Changed " & i).CurrentStringValue = bReverseList(UBound(bReverseList) - (i - 1)).ToString
                    End If
                Next
                ' SetSpecifyValues runs after the flags are mirrored and before they are reloaded
                ' into the buffers below, so those buffers see the reversed flags.
                SetSpecifyValues(oGlass)
            End If
        End If
        '***************************************************
        'Set fixed values based on division type (SDH or Perimeter)
        If JoineryI.PatternType = PatternTypes.PrairieSDH Then
            If Not IsNothing(oGlass) Then
                ' The preset layout is applied only when both prairie sizes are positive;
                ' otherwise the stored specify values are left as they are. Every value set here
                ' is also marked changed, so the spreading below keeps it locked.
                If JoineryI.PrairieSize_Vert > 0.0! And JoineryI.PrairieSize_Horz > 0.0! Then
                    oGlass.Questions("Custom Specify Type").CurrentAnswer = oGlass.Questions("Custom Specify Type").Answers("CL Coordinates from OS Glass (Continuous)")
                    oGlass.Questions("Checkrail Bar Number").CurrentAnswer = oGlass.Questions("Checkrail Bar Number").Answers("3")
                    oGlass.Questions("Vertical Specify 1").CurrentFloatValue = JoineryI.PrairieSize_Vert
                    oGlass.Questions("Vertical Changed 1").CurrentStringValue = "True"
                    ' The middle vertical value takes what the two prairie strips leave of the
                    ' glass width: a width of 36 with a vertical size of 3 gives 36 - 6 = 30.
                    oGlass.Questions("Vertical Specify 2").CurrentFloatValue = (oGlass.Width - (JoineryI.PrairieSize_Vert * 2))
                    oGlass.Questions("Vertical Changed 2").CurrentStringValue = "True"
                    oGlass.Questions("Horizontal Specify 1").CurrentFloatValue = JoineryI.PrairieSize_Horz
                    oGlass.Questions("Horizontal Changed 1").CurrentStringValue = "True"
                    ' Entries 2 and 5 each take half the glass height less two horizontal sizes. A
                    ' height of 40 with a size of 2 gives 20 - 4 = 16, while entries 1, 3 and 4
                    ' get 2.
                    oGlass.Questions("Horizontal Specify 2").CurrentFloatValue = (oGlass.Height / 2 - (JoineryI.PrairieSize_Horz * 2))
                    oGlass.Questions("Horizontal Changed 2").CurrentStringValue = "True"
                    oGlass.Questions("Horizontal Specify 3").CurrentFloatValue = JoineryI.PrairieSize_Horz
                    oGlass.Questions("Horizontal Changed 3").CurrentStringValue = "True"
                    oGlass.Questions("Horizontal Specify 4").CurrentFloatValue = JoineryI.PrairieSize_Horz
                    oGlass.Questions("Horizontal Changed 4").CurrentStringValue = "True"
                    oGlass.Questions("Horizontal Specify 5").CurrentFloatValue = (oGlass.Height / 2 - (JoineryI.PrairieSize_Horz * 2))
                    oGlass.Questions("Horizontal Changed 5").CurrentStringValue = "True"
                End If
            End If

        ElseIf JoineryI.PatternType = PatternTypes.PerimeterSDH Then
            If Not IsNothing(oGlass) Then
                ' Same pattern as the prairie branch, but with checkrail bar number 2 and three
                ' horizontal values instead of five.
                If JoineryI.PrairieSize_Vert > 0.0! And JoineryI.PrairieSize_Horz > 0.0! Then
                    oGlass.Questions("Custom Specify Type").CurrentAnswer = oGlass.Questions("Custom Specify Type").Answers("CL Coordinates from OS Glass (Continuous)")
                    oGlass.Questions("Checkrail Bar Number").CurrentAnswer = oGlass.Questions("Checkrail Bar Number").Answers("2")
                    oGlass.Questions("Vertical Specify 1").CurrentFloatValue = JoineryI.PrairieSize_Vert
                    oGlass.Questions("Vertical Changed 1").CurrentStringValue = "True"
                    oGlass.Questions("Vertical Specify 2").CurrentFloatValue = (oGlass.Width - (JoineryI.PrairieSize_Vert * 2))
                    oGlass.Questions("Vertical Changed 2").CurrentStringValue = "True"
                    oGlass.Questions("Horizontal Specify 1").CurrentFloatValue = JoineryI.PrairieSize_Horz
                    oGlass.Questions("Horizontal Changed 1").CurrentStringValue = "True"
                    ' Entries 2 and 3 each take half the glass height less one horizontal size. A
                    ' height of 40 with a size of 2 gives 18, so the three entries read 2, 18, 18.
                    oGlass.Questions("Horizontal Specify 2").CurrentFloatValue = (oGlass.Height / 2 - (JoineryI.PrairieSize_Horz))
                    oGlass.Questions("Horizontal Changed 2").CurrentStringValue = "True"
                    oGlass.Questions("Horizontal Specify 3").CurrentFloatValue = (oGlass.Height / 2 - (JoineryI.PrairieSize_Horz))
                    oGlass.Questions("Horizontal Changed 3").CurrentStringValue = "True"
                End If
            End If
        End If
        '***************************************************

        Dim bResetChanged As Boolean = False

        ' Vertical lock flags are cleared when the division type is not a "Specify" type, unless
        ' the joinery forces custom specify. They are also cleared when "Number Wide" was just
        ' edited, so a new module count starts with no locked vertical values.
        If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") <= 0 Then
            If Not JoineryI.AlwaysUseCustomSpecify Then
                bResetChanged = True
            End If
        ElseIf Not oChangedQ Is Nothing Then
            If oChangedQ.BackendName = "Number Wide" Then
                bResetChanged = True
            End If
        End If
        ' One slot per module across the width, indices 1 to NumMullionHorizontal; this resizing
        ' replaces the one-slot placeholder made above.
        ReDim bChangedVertical(NumMullionHorizontal)
        If bResetChanged Then
            i = 1
            ' The loop runs until a name is no longer found in Questions, so it clears every
            ' existing flag, including any beyond the current module count.
            Do While Not oGlass.Questions("Vertical Changed " & i) Is Nothing
                oGlass.Questions("Vertical Changed " & i).CurrentStringValue = "False"
                i = i + 1
            Loop
        End If
        ' Flags whose question is missing stay False in the buffer.
        For i = 1 To UBound(bChangedVertical)
            If Not oGlass.Questions("Vertical Changed " & i) Is Nothing Then
                If oGlass.Questions("Vertical Changed " & i).CurrentStringValue = "True" Then
                    bChangedVertical(i) = True
                Else
                    bChangedVertical(i) = False
                End If
            End If
        Next

        ' Same rule for the horizontal flags, triggered by "Number High" instead of "Number Wide".
        bResetChanged = False
        If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") <= 0 Then
            If Not JoineryI.AlwaysUseCustomSpecify Then
                bResetChanged = True
            End If
        ElseIf Not oChangedQ Is Nothing Then
            If oChangedQ.BackendName = "Number High" Then
                bResetChanged = True
            End If
        End If
        ' One slot per module up the height, indices 1 to NumMullionVertical.
        ReDim bChangedHorizontal(NumMullionVertical)
        If bResetChanged Then
            i = 1
            ' As for the vertical flags, clearing continues until a flag name is not found.
            Do While Not oGlass.Questions("Horizontal Changed " & i) Is Nothing
                oGlass.Questions("Horizontal Changed " & i).CurrentStringValue = "False"
                i = i + 1
            Loop
        End If
        For i = 1 To UBound(bChangedHorizontal)
            If Not oGlass.Questions("Horizontal Changed " & i) Is Nothing Then
                If oGlass.Questions("Horizontal Changed " & i).CurrentStringValue = "True" Then
                    bChangedHorizontal(i) = True
                Else
                    bChangedHorizontal(i) = False
                End If
            End If
        Next

        ' The edited value is marked locked only in the buffer. The buffer is written back to the
        ' flag questions at the end, so a value the user just entered survives the spreading that
        ' follows and stays locked in later calls.
        If Not oChangedQ Is Nothing Then

            If InStr(oChangedQ.BackendName, "Vertical") > 0 Then
                i = 1
                Do While Not oGlass.Questions("Vertical Specify " & i) Is Nothing
                    ' Only an exact "Vertical Specify n" name matches, so edits to other questions
                    ' whose names contain "Vertical", such as the changed flags, mark nothing. The
                    ' search stops at the first missing index.
                    If "Vertical Specify " & i = oChangedQ.BackendName Then
                        bChangedVertical(i) = True
                        Exit Do
                    End If
                    i = i + 1
                Loop
            End If

            If InStr(oChangedQ.BackendName, "Horizontal") > 0 Then
                i = 1
                Do While Not oGlass.Questions("Horizontal Specify " & i) Is Nothing
                    If "Horizontal Specify " & i = oChangedQ.BackendName Then
                        bChangedHorizontal(i) = True
                        Exit Do
                    End If
                    i = i + 1
                Loop
            End If

        End If
        ' sVertDirectionChoice holds the "Custom Specify Type" answer and selects the coordinate
        ' form for both directions below. sHorzDirectionChoice only decides whether the horizontal
        ' list is read in reverse.
        Dim sVertDirectionChoice As String = oGlass.Questions("Custom Specify Type").CurrentStringValue
        Dim sHorzDirectionChoice As String
        ' The direction question may be absent from a glass, so a default is derived from the type
        ' answer instead.
        If Not oGlass.Questions("Custom Specify Direction") Is Nothing Then
            sHorzDirectionChoice = oGlass.Questions("Custom Specify Direction").CurrentStringValue
        Else
            ' Without a direction question the order is bottom to top, except for the daylight
            ' type that names top to bottom.
            sHorzDirectionChoice = "Left to Right, Bottom to Top"
            If sVertDirectionChoice = "Daylight Opening (Left to Right, Top to Bottom)" Then sHorzDirectionChoice = "Left to Right, Top to Bottom"
        End If
        ' Any other type answer skips recalculation entirely; only the flag write-back at the end
        ' still runs.
        Select Case sVertDirectionChoice

            ' These four types convert every stored value into a clear daylight span, share the
            ' free width among unlocked modules, and convert back. "Daylight" types store spans as
            ' they are, while the "Glass" and "Unit" types store centerline distances measured
            ' from the glass or window edge.
            Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
                ' Calculates vertical bar positions

                ModulesFit = NumMullionHorizontal
                ' Entries 1 to ModulesFit each hold one module's span. tmpCDIArray entry k - 1 is
                ' used as the bar between module k and module k + 1, so the first and last modules
                ' each touch one bar and the rest touch two.
                Dim VerticalDimensions(ModulesFit) As Single

                'Configures bar thicknesses
                tmpCDIArray = PopulateBarThicknesses(oGlass, JoineryI, "Vertical", NumMullionHorizontal - 2, OffsetX, SpanOffset)

                'Populates array of bar locations
                For iCurrentBar = 1 To UBound(VerticalDimensions)

                    'Sets location of second bar from bottom of glass
                    If iCurrentBar = 1 Then
                        If InStr(sVertDirectionChoice, "Daylight") > 0 Then
                            VerticalDimensions(iCurrentBar) = oGlass.Questions("Vertical Specify " & iCurrentBar).CurrentFloatValue
                        ElseIf InStr(sVertDirectionChoice, "Glass") > 0 Then
                            ' For the glass type, the first value is a centerline distance from
                            ' the glass edge. Adding glass StartX and subtracting DOStartX moves
                            ' it to the daylight edge, and half the first bar is removed. With
                            ' StartX 0, DOStartX 1, a value of 10 and a bar of 1, the span is 10 +
                            ' 0 - 1 - 0.5 = 8.5.
                            VerticalDimensions(iCurrentBar) = oGlass.Questions("Vertical Specify " & iCurrentBar).CurrentFloatValue + oGlass.StartX - DOStartX - tmpCDIArray(iCurrentBar - 1) / 2.0!
                        Else
                            ' The unit type does the same conversion, measured from the window
                            ' edge instead of the glass edge.
                            VerticalDimensions(iCurrentBar) = oGlass.Questions("Vertical Specify " & iCurrentBar).CurrentFloatValue + Me.window.StartX - DOStartX - tmpCDIArray(iCurrentBar - 1) / 2.0!
                        End If

                        'Sets location of second from top bar
                    ElseIf iCurrentBar = UBound(VerticalDimensions) Then
                        If InStr(sVertDirectionChoice, "Daylight") > 0 Then
                            VerticalDimensions(iCurrentBar) = oGlass.Questions("Vertical Specify " & iCurrentBar).CurrentFloatValue
                        ElseIf InStr(sVertDirectionChoice, "Glass") > 0 Then
                            ' The last module is measured in from the far side: the gap between
                            ' the daylight end and the glass end is added, and half the last bar
                            ' is removed.
                            VerticalDimensions(iCurrentBar) = oGlass.Questions("Vertical Specify " & iCurrentBar).CurrentFloatValue + (DOStartX + DOWidth) - oGlass.StartX - oGlass.Width - tmpCDIArray(UBound(tmpCDIArray)) / 2.0!
                        Else
                            VerticalDimensions(iCurrentBar) = oGlass.Questions("Vertical Specify " & iCurrentBar).CurrentFloatValue + (DOStartX + DOWidth) - Me.window.StartX - Me.window.Width - tmpCDIArray(UBound(tmpCDIArray)) / 2.0!
                        End If

                        'Sets location for bars between bottom & second from bottom
                    Else
                        If InStr(sVertDirectionChoice, "Daylight") > 0 Then
                            VerticalDimensions(iCurrentBar) = oGlass.Questions("Vertical Specify " & iCurrentBar).CurrentFloatValue
                        ElseIf InStr(sVertDirectionChoice, "Glass") > 0 Then
                            ' Middle values are centerline-to-centerline distances, so half of
                            ' each neighbouring bar is taken off. A value of 12 between bars of 1
                            ' gives a span of 11.
                            VerticalDimensions(iCurrentBar) = oGlass.Questions("Vertical Specify " & iCurrentBar).CurrentFloatValue - (tmpCDIArray(iCurrentBar - 1) / 2 + tmpCDIArray(iCurrentBar - 2) / 2)
                        Else
                            VerticalDimensions(iCurrentBar) = oGlass.Questions("Vertical Specify " & iCurrentBar).CurrentFloatValue - (tmpCDIArray(iCurrentBar - 1) / 2 + tmpCDIArray(iCurrentBar - 2) / 2)
                        End If

                    End If

                Next iCurrentBar

                ' SpaceToSpan first sums the spans of locked modules and then becomes the daylight
                ' width left for the free ones. ModulesToSpan counts the locked modules.
                Dim SpaceToSpan As Single = 0.0!
                Dim ModulesToSpan As Integer = 0

                For iCurrentBar = 1 To UBound(bChangedVertical)
                    If bChangedVertical(iCurrentBar) = True Then
                        SpaceToSpan = SpaceToSpan + VerticalDimensions(iCurrentBar)
                        ' For equal centerlines with a daylight type, a locked module also claims
                        ' bar width: half a bar for either end module and one whole bar elsewhere.
                        ' The equal-daylights branch adds nothing.
                        If JoineryI.DivisionType = DivisionType.Equal_CenterLines And InStr(sVertDirectionChoice, "Daylight") > 0 Then
                            If iCurrentBar = 1 Or iCurrentBar = UBound(bChangedVertical) Then
                                SpaceToSpan = SpaceToSpan + tmpCDIArray(iCurrentBar - 1) / 2
                            Else
                                SpaceToSpan = SpaceToSpan + tmpCDIArray(iCurrentBar - 1)
                            End If
                        ElseIf JoineryI.DivisionType = DivisionType.Equal_Daylights Then
                        End If
                        ModulesToSpan = ModulesToSpan + 1
                    End If
                Next
                ' Example: DOWidth 30, SpanOffset 0 and three modules with module 1 locked at 10
                ' under equal daylights leave 20 for the two free modules.
                SpaceToSpan = DOWidth - SpanOffset - SpaceToSpan

                ' AndAlso binds tighter than OrElse. The fallback runs when there is more than one
                ' module and all of them are locked, or when the locked spans use up a non-zero
                ' daylight width. A single locked module on its own does not trigger it.
                If ModulesToSpan > 1 AndAlso ModulesToSpan = ModulesFit OrElse SpaceToSpan <= 0.0! AndAlso DOWidth > 0.0! Then
                    ' All vertical lock flags are cleared in the questions before the rerun, so
                    ' the rerun starts with only the edited question marked locked.
                    ReDim bChangedVertical(ModulesFit)

                    For iCurrentBar = 0 To UBound(bChangedVertical)
                        oGlass.Questions.Item("Vertical Changed " & iCurrentBar + 1).CurrentStringValue = "False"
                    Next
                    ' RecallValidateSpecifyOptions limits the reruns. The first fallback sets it
                    ' and reruns with the same questions, so the edited value stays locked. If
                    ' that rerun falls back too, it reruns once more with no questions, which
                    ' locks nothing, and that level's own fallback does not recurse. At most three
                    ' levels therefore run.
                    If RecallValidateSpecifyOptions Then
                        If Not oChangedQ Is Nothing OrElse Not oPrevChangedQ Is Nothing Then ValidateSpecifyOptions(oGlass, Nothing, Nothing)
                    Else
                        RecallValidateSpecifyOptions = True
                        ValidateSpecifyOptions(oGlass, oChangedQ, oPrevChangedQ)
                    End If
                    ' Each level clears the guard on its way out, so the next outside call starts
                    ' fresh. Returning here skips the horizontal pass and the flag write-back of
                    ' this level, which the rerun has already performed.
                    RecallValidateSpecifyOptions = False
                    Return
                End If

                ' ModulesToSpan now counts the free modules. When none are free, the stored
                ' vertical values are not rewritten.
                ModulesToSpan = ModulesFit - ModulesToSpan
                If ModulesToSpan > 0 Then
                    ' Each free module gets an equal share: 20 over two modules gives 10.
                    ModuleSize = SpaceToSpan / ModulesToSpan

                    For iCurrentBar = 1 To UBound(bChangedVertical)
                        ' Free modules take the share before the conversion back to the stored
                        ' form below.
                        If (bChangedVertical(iCurrentBar) = False) And UBound(VerticalDimensions) >= iCurrentBar Then
                            VerticalDimensions(iCurrentBar) = ModuleSize
                        End If

                        If InStr(sVertDirectionChoice, "Daylight") > 0 Then
                            ' With a daylight type, only free modules are adjusted. Under equal
                            ' centerlines, the share is reduced by the same bar widths that were
                            ' added for locked modules.
                            If JoineryI.DivisionType = DivisionType.Equal_CenterLines And bChangedVertical(iCurrentBar) = False Then
                                If iCurrentBar = 1 Then
                                    VerticalDimensions(iCurrentBar) = VerticalDimensions(iCurrentBar) - tmpCDIArray(0) / 2
                                ElseIf iCurrentBar = UBound(bChangedVertical) Then
                                    VerticalDimensions(iCurrentBar) = VerticalDimensions(iCurrentBar) - tmpCDIArray(UBound(tmpCDIArray)) / 2
                                Else
                                    VerticalDimensions(iCurrentBar) = VerticalDimensions(iCurrentBar) - tmpCDIArray(iCurrentBar - 1)
                                End If
                            End If
                        ElseIf InStr(sVertDirectionChoice, "Glass") > 0 Then
                            ' For the glass type, every module, locked or free, goes through the
                            ' reverse of the read conversion. The 8.5 span from the earlier
                            ' example comes back as 8.5 - 0 + 1 + 0.5 = 10.
                            If iCurrentBar = 1 Then
                                VerticalDimensions(iCurrentBar) = VerticalDimensions(iCurrentBar) - oGlass.StartX + DOStartX + tmpCDIArray(iCurrentBar - 1) / 2
                            ElseIf iCurrentBar = UBound(bChangedVertical) Then
                                VerticalDimensions(iCurrentBar) = VerticalDimensions(iCurrentBar) - (DOStartX + DOWidth) + oGlass.StartX + oGlass.Width + tmpCDIArray(UBound(tmpCDIArray)) / 2
                            Else
                                VerticalDimensions(iCurrentBar) = VerticalDimensions(iCurrentBar) + (tmpCDIArray(iCurrentBar - 1) / 2 + tmpCDIArray(iCurrentBar - 2) / 2)
                            End If
                        Else
                            ' For the unit type, equal daylights reverses the full conversion with
                            ' window edges and half bars. Other division types shift only the two
                            ' end modules by the window-to-daylight gap and leave the middle
                            ' modules unchanged.
                            If JoineryI.DivisionType = DivisionType.Equal_Daylights Then
                                If iCurrentBar = 1 Then
                                    VerticalDimensions(iCurrentBar) = VerticalDimensions(iCurrentBar) - Me.window.StartX + DOStartX + tmpCDIArray(iCurrentBar - 1) / 2
                                ElseIf iCurrentBar = UBound(bChangedVertical) Then
                                    VerticalDimensions(iCurrentBar) = VerticalDimensions(iCurrentBar) - (DOStartX + DOWidth) + Me.window.StartX + Me.window.Width + tmpCDIArray(UBound(tmpCDIArray)) / 2
                                Else
                                    VerticalDimensions(iCurrentBar) = VerticalDimensions(iCurrentBar) + (tmpCDIArray(iCurrentBar - 1) / 2 + tmpCDIArray(iCurrentBar - 2) / 2)
                                End If
                            Else
                                If iCurrentBar = 1 Then
                                    VerticalDimensions(iCurrentBar) = VerticalDimensions(iCurrentBar) - Me.window.StartX + DOStartX
                                ElseIf iCurrentBar = UBound(bChangedVertical) Then
                                    VerticalDimensions(iCurrentBar) = VerticalDimensions(iCurrentBar) - (DOStartX + DOWidth) + Me.window.StartX + Me.window.Width
                                End If
                            End If
                        End If
                    Next

                    ' All entries, locked ones included, are written to the vertical specify
                    ' questions.
                    For iCurrentBar = 1 To UBound(VerticalDimensions)
                        oGlass.Questions("Vertical Specify " & iCurrentBar).CurrentFloatValue = VerticalDimensions(iCurrentBar)
                    Next
                End If

                ' Calculates horizontal bar positions

                tmpCDIArray = PopulateBarThicknesses(oGlass, JoineryI, "Horizontal", NumMullionVertical - 2, OffsetX, SpanOffset)

                ' The horizontal pass repeats the vertical one using heights and the horizontal
                ' flags; tmpCDIArray has just been rebuilt for horizontal bars.
                ModulesFit = NumMullionVertical
                Dim HorizontalDimensions(ModulesFit) As Single

                Dim iRevertedIndex As Integer
                ' iRevertedIndex maps each position, counted from StartY, to a question index.
                ' Bottom to top keeps the index, and any other direction mirrors it, so with four
                ' modules position 1 reads "Horizontal Specify 4".
                For iCurrentBar = 1 To UBound(HorizontalDimensions)
                    'Allows reversal of list for when horizontal division is specified from top to bottom
                    If InStr(sHorzDirectionChoice, "Bottom to Top") > 0 Then
                        iRevertedIndex = iCurrentBar
                    Else
                        iRevertedIndex = UBound(HorizontalDimensions) + 1 - iCurrentBar
                    End If

                    'Sets location of second bar from bottom of glass
                    If iCurrentBar = 1 Then
                        ' Edge offsets and bar halves follow the position counted from StartY,
                        ' while the value is read from and stored at the mapped question index.
                        If InStr(sVertDirectionChoice, "Daylight") > 0 Then
                            HorizontalDimensions(iRevertedIndex) = oGlass.Questions("Horizontal Specify " & iRevertedIndex).CurrentFloatValue
                        ElseIf InStr(sVertDirectionChoice, "Glass") > 0 Then
                            HorizontalDimensions(iRevertedIndex) = oGlass.Questions("Horizontal Specify " & iRevertedIndex).CurrentFloatValue + oGlass.StartY - DOStartY - tmpCDIArray(iCurrentBar - 1) / 2.0!
                        Else
                            HorizontalDimensions(iRevertedIndex) = oGlass.Questions("Horizontal Specify " & iRevertedIndex).CurrentFloatValue + Me.window.StartY - DOStartY - tmpCDIArray(iCurrentBar - 1) / 2.0!
                        End If

                        'Sets location of second from top bar
                    ElseIf iCurrentBar = UBound(HorizontalDimensions) Then
                        If InStr(sVertDirectionChoice, "Daylight") > 0 Then
                            HorizontalDimensions(iRevertedIndex) = oGlass.Questions("Horizontal Specify " & iRevertedIndex).CurrentFloatValue
                        ElseIf InStr(sVertDirectionChoice, "Glass") > 0 Then
                            ' The last position is measured in from the glass or window top,
                            ' mirroring the first.
                            HorizontalDimensions(iRevertedIndex) = oGlass.Questions("Horizontal Specify " & iRevertedIndex).CurrentFloatValue + (DOStartY + DOHeight) - oGlass.StartY - oGlass.Height - tmpCDIArray(UBound(tmpCDIArray)) / 2.0!
                        Else
                            HorizontalDimensions(iRevertedIndex) = oGlass.Questions("Horizontal Specify " & iRevertedIndex).CurrentFloatValue + (DOStartY + DOHeight) - Me.window.StartY - Me.window.Height - tmpCDIArray(UBound(tmpCDIArray)) / 2.0!
                        End If

                        'Sets location for bars between bottom & second from bottom
                    Else
                        If InStr(sVertDirectionChoice, "Daylight") > 0 Then
                            HorizontalDimensions(iRevertedIndex) = oGlass.Questions("Horizontal Specify " & iRevertedIndex).CurrentFloatValue
                        Else
                            ' Here the glass and unit types share one rule for middle modules.
                            HorizontalDimensions(iRevertedIndex) = oGlass.Questions("Horizontal Specify " & iRevertedIndex).CurrentFloatValue - (tmpCDIArray(iCurrentBar - 1) / 2 + tmpCDIArray(iCurrentBar - 2) / 2)
                        End If
                    End If
                Next

                ' Locked spans are summed by question index, as in the vertical pass.
                SpaceToSpan = 0.0!
                ModulesToSpan = 0

                For iCurrentBar = 1 To UBound(bChangedHorizontal)
                    If bChangedHorizontal(iCurrentBar) = True Then
                        SpaceToSpan = SpaceToSpan + HorizontalDimensions(iCurrentBar)
                        If JoineryI.DivisionType = DivisionType.Equal_CenterLines And InStr(sVertDirectionChoice, "Daylight") > 0 Then
                            If iCurrentBar = 1 Or iCurrentBar = UBound(bChangedHorizontal) Then
                                SpaceToSpan = SpaceToSpan + tmpCDIArray(iCurrentBar - 1) / 2
                            Else
                                SpaceToSpan = SpaceToSpan + tmpCDIArray(iCurrentBar - 1)
                            End If
                        ElseIf JoineryI.DivisionType = DivisionType.Equal_Daylights Then
                        End If
                        ModulesToSpan = ModulesToSpan + 1
                    End If
                Next
                ' Example: DOHeight 40, SpanOffset 0 and locked spans totalling 15 leave 25 for
                ' the free modules.
                SpaceToSpan = DOHeight - SpanOffset - SpaceToSpan

                ' Same fallback and recursion limit as the vertical pass. By this point, this
                ' level has already written its vertical specify values.
                If ModulesToSpan > 1 AndAlso ModulesToSpan = ModulesFit OrElse SpaceToSpan <= 0.0! AndAlso DOHeight > 0.0! Then
                    ReDim bChangedHorizontal(ModulesFit)
                    For iCurrentBar = 0 To UBound(bChangedHorizontal)
                        oGlass.Questions.Item("Horizontal Changed " & iCurrentBar + 1).CurrentStringValue = "False"
                    Next
                    If RecallValidateSpecifyOptions Then
                        If Not oChangedQ Is Nothing OrElse Not oPrevChangedQ Is Nothing Then ValidateSpecifyOptions(oGlass, Nothing, Nothing)
                    Else
                        RecallValidateSpecifyOptions = True
                        ValidateSpecifyOptions(oGlass, oChangedQ, oPrevChangedQ)
                    End If
                    RecallValidateSpecifyOptions = False
                    Return
                End If

                ' When no horizontal module is free, the stored horizontal values are not
                ' rewritten.
                ModulesToSpan = ModulesFit - ModulesToSpan

                If ModulesToSpan > 0 Then
                    ModuleSize = SpaceToSpan / ModulesToSpan

                    For iCurrentBar = 1 To UBound(bChangedHorizontal)
                        ' The same index mapping as in the read loop decides which question each
                        ' position reads and writes.
                        If InStr(sHorzDirectionChoice, "Bottom to Top") > 0 Then
                            iRevertedIndex = iCurrentBar
                        Else
                            iRevertedIndex = UBound(bChangedHorizontal) + 1 - iCurrentBar
                        End If
                        If bChangedHorizontal(iRevertedIndex) = False And UBound(HorizontalDimensions) >= iRevertedIndex Then
                            HorizontalDimensions(iRevertedIndex) = ModuleSize
                        End If

                        ' With daylight types and equal centerlines, free entries lose half a bar
                        ' at the ends and the two neighbouring half bars elsewhere.
                        If InStr(sVertDirectionChoice, "Daylight") > 0 Then
                            If JoineryI.DivisionType = DivisionType.Equal_CenterLines And bChangedHorizontal(iRevertedIndex) = False Then
                                If iCurrentBar = 1 Then
                                    HorizontalDimensions(iRevertedIndex) = HorizontalDimensions(iRevertedIndex) - tmpCDIArray(0) / 2
                                ElseIf iCurrentBar = UBound(bChangedHorizontal) Then
                                    HorizontalDimensions(iRevertedIndex) = HorizontalDimensions(iRevertedIndex) - tmpCDIArray(UBound(tmpCDIArray)) / 2
                                Else
                                    HorizontalDimensions(iRevertedIndex) = HorizontalDimensions(iRevertedIndex) - (tmpCDIArray(iCurrentBar - 1) / 2 + tmpCDIArray(iCurrentBar - 2) / 2)
                                End If
                            End If
                        ElseIf InStr(sVertDirectionChoice, "Glass") > 0 Then
                            ' The glass type reverses the read conversion for every entry, using
                            ' StartY and the glass height.
                            If iCurrentBar = 1 Then
                                HorizontalDimensions(iRevertedIndex) = HorizontalDimensions(iRevertedIndex) - oGlass.StartY + DOStartY + tmpCDIArray(iCurrentBar - 1) / 2
                            ElseIf iCurrentBar = UBound(bChangedHorizontal) Then
                                HorizontalDimensions(iRevertedIndex) = HorizontalDimensions(iRevertedIndex) - (DOStartY + DOHeight) + oGlass.StartY + oGlass.Height + tmpCDIArray(UBound(tmpCDIArray)) / 2
                            Else
                                HorizontalDimensions(iRevertedIndex) = HorizontalDimensions(iRevertedIndex) + (tmpCDIArray(iCurrentBar - 1) / 2 + tmpCDIArray(iCurrentBar - 2) / 2)
                            End If
                        Else
                            ' The unit type follows the vertical pass: a full reversal for equal
                            ' daylights, and only end shifts by the window gap otherwise.
                            If JoineryI.DivisionType = DivisionType.Equal_Daylights Then
                                If iCurrentBar = 1 Then
                                    HorizontalDimensions(iRevertedIndex) = HorizontalDimensions(iRevertedIndex) - Me.window.StartY + DOStartY + tmpCDIArray(iCurrentBar - 1) / 2
                                ElseIf iCurrentBar = UBound(bChangedHorizontal) Then
                                    HorizontalDimensions(iRevertedIndex) = HorizontalDimensions(iRevertedIndex) - (DOStartY + DOHeight) + Me.window.StartY + Me.window.Height + tmpCDIArray(UBound(tmpCDIArray)) / 2
                                Else
                                    HorizontalDimensions(iRevertedIndex) = HorizontalDimensions(iRevertedIndex) + (tmpCDIArray(iCurrentBar - 1) / 2 + tmpCDIArray(iCurrentBar - 2) / 2)
                                End If
                            Else
                                If iCurrentBar = 1 Then
                                    HorizontalDimensions(iRevertedIndex) = HorizontalDimensions(iRevertedIndex) - Me.window.StartY + DOStartY
                                ElseIf iCurrentBar = UBound(bChangedHorizontal) Then
                                    HorizontalDimensions(iRevertedIndex) = HorizontalDimensions(iRevertedIndex) - (DOStartY + DOHeight) + Me.window.StartY + Me.window.Height
                                End If
                            End If
                        End If
                    Next

                    ' All horizontal entries, locked ones included, are written back in
                    ' question-index order.
                    For iCurrentBar = 1 To UBound(HorizontalDimensions)
                        oGlass.Questions("Horizontal Specify " & iCurrentBar).CurrentFloatValue = HorizontalDimensions(iCurrentBar)
                    Next
                End If

            ' The baseline type stores cumulative centerline coordinates from the glass edge. A
            ' direction is recomputed evenly only when none of its flags is set; a single locked
            ' flag leaves that direction's stored values as they are.
            Case "CL Coordinates from OS Glass (Baseline)"
                Dim bCalculateVertical As Boolean = True
                Dim bCalculateHorizontal As Boolean = True

                'Based on current value of the changed flags, determine if the bar positions in that direction should be calculated

                ' If bCalculateVertical, then calculate the horizontal positions
                ' and keep the vertical positions fixed
                For iCurrentBar = 1 To UBound(bChangedVertical)
                    If bChangedVertical(iCurrentBar) Then
                        bCalculateVertical = False
                        Exit For
                    End If
                Next

                If bCalculateVertical Then
                    tmpCDIArray = PopulateBarThicknesses(oGlass, JoineryI, "Vertical", NumMullionHorizontal - 2, OffsetX, SpanOffset)

                    If JoineryI.WideHighReference = WideHighReference.Daylight_Opening Then
                        ' ModuleSize is the daylight width after SpanOffset, split evenly. One is
                        ' added to the answer outside a daylight-opening reference, which matches
                        ' the module count used for the buffers.
                        ModuleSize = (DOWidth - SpanOffset) / oGlass.Questions("Number Wide").CurrentFloatValue
                    Else
                        ModuleSize = (DOWidth - SpanOffset) / (oGlass.Questions("Number Wide").CurrentFloatValue + 1)
                    End If

                    ' Example: glass StartX 0, width 32, DOStartX 1, DOWidth 30, SpanOffset 0 and
                    ' two modules give a ModuleSize of 15 and a first value of 15 - 0 + 1 = 16.
                    oGlass.Questions("Vertical Specify 1").CurrentFloatValue = ModuleSize - oGlass.StartX + DOStartX

                    ' Each value adds one module to the previous one. The last also adds the gap
                    ' from the daylight end to the glass end, so in the example value 2 is 16 + 15
                    ' - 31 + 0 + 32 = 32. With a single module, only the first value is set.
                    For iCurrentBar = 2 To UBound(bChangedVertical)
                        If iCurrentBar = UBound(bChangedVertical) Then
                            oGlass.Questions("Vertical Specify " & iCurrentBar).CurrentFloatValue = oGlass.Questions("Vertical Specify " & iCurrentBar - 1).CurrentFloatValue + ModuleSize - (DOStartX + DOWidth) + oGlass.StartX + oGlass.Width
                        Else
                            oGlass.Questions("Vertical Specify " & iCurrentBar).CurrentFloatValue = oGlass.Questions("Vertical Specify " & iCurrentBar - 1).CurrentFloatValue + ModuleSize
                        End If
                    Next

                End If
                ' If bCalculateHorizontal, then calculate the vertical positions
                ' and keep the horizontal positions fixed
                For iCurrentBar = 1 To UBound(bChangedHorizontal)
                    If bChangedHorizontal(iCurrentBar) Then
                        bCalculateHorizontal = False
                        Exit For
                    End If
                Next

                ' The horizontal values follow the same cumulative rule along the height, starting
                ' from glass StartY.
                If bCalculateHorizontal Then
                    tmpCDIArray = PopulateBarThicknesses(oGlass, JoineryI, "Horizontal", NumMullionVertical - 2, OffsetX, SpanOffset)

                    If JoineryI.WideHighReference = WideHighReference.Daylight_Opening Then
                        ModuleSize = (DOHeight - SpanOffset) / oGlass.Questions("Number High").CurrentFloatValue
                    Else
                        ModuleSize = (DOHeight - SpanOffset) / (oGlass.Questions("Number High").CurrentFloatValue + 1)
                    End If

                    ' The first horizontal value is one module past the daylight bottom, measured
                    ' from glass StartY.
                    oGlass.Questions("Horizontal Specify 1").CurrentFloatValue = ModuleSize - oGlass.StartY + DOStartY

                    For iCurrentBar = 2 To UBound(bChangedHorizontal)
                        If iCurrentBar = UBound(bChangedHorizontal) Then
                            ' The last horizontal value adds the gap between the daylight top and
                            ' the glass top.
                            oGlass.Questions("Horizontal Specify " & iCurrentBar).CurrentFloatValue = oGlass.Questions("Horizontal Specify " & iCurrentBar - 1).CurrentFloatValue + ModuleSize - (DOStartY + DOHeight) + oGlass.StartY + oGlass.Height
                        Else
                            oGlass.Questions("Horizontal Specify " & iCurrentBar).CurrentFloatValue = oGlass.Questions("Horizontal Specify " & iCurrentBar - 1).CurrentFloatValue + ModuleSize
                        End If
                    Next

                End If

            ' The unit type stores absolute centerline coordinates. The first bar sits one module
            ' plus half a bar past DOStartX, and each following bar sits one module plus two half
            ' bars past the previous one.
            Case "CL Coordinates from OS Unit"
                Dim bCalculateVertical As Boolean = True
                Dim bCalculateHorizontal As Boolean = True

                'Based on current value of the changed flags, determine if the bar positions in that direction should be calculated

                ' If bCalculateVertical, then calculate the horizontal positions
                ' and keep the vertical positions fixed
                For iCurrentBar = 1 To UBound(bChangedVertical)
                    If bChangedVertical(iCurrentBar) Then
                        bCalculateVertical = False
                        Exit For
                    End If
                Next

                If bCalculateVertical Then
                    tmpCDIArray = PopulateBarThicknesses(oGlass, JoineryI, "Vertical", NumMullionHorizontal - 2, OffsetX, SpanOffset)

                    If JoineryI.WideHighReference = WideHighReference.Daylight_Opening Then
                        ModuleSize = (DOWidth - SpanOffset) / oGlass.Questions("Number Wide").CurrentFloatValue
                    Else
                        ModuleSize = (DOWidth - SpanOffset) / (oGlass.Questions("Number Wide").CurrentFloatValue + 1)
                    End If

                    ' Example: DOStartX 2, DOWidth 32, SpanOffset 2 and three modules give a
                    ' ModuleSize of 10. With bars of 1, the values are 2 + 10 + 0.5 = 12.5 and
                    ' 12.5 + 10 + 1 = 23.5, leaving 10 from the second bar's face at 24 to the
                    ' daylight end at 34.
                    oGlass.Questions("Vertical Specify 1").CurrentFloatValue = DOStartX + ModuleSize + tmpCDIArray(0) / 2

                    ' The loop stops one short of the module count, because N modules need N - 1
                    ' bars; the last index is left untouched.
                    For iCurrentBar = 2 To UBound(bChangedVertical) - 1
                        oGlass.Questions("Vertical Specify " & iCurrentBar).CurrentFloatValue = oGlass.Questions("Vertical Specify " & iCurrentBar - 1).CurrentFloatValue + ModuleSize + (tmpCDIArray(iCurrentBar - 1) / 2 + tmpCDIArray(iCurrentBar - 2) / 2)
                    Next
                End If
                ' If bCalculateHorizontal, then calculate the vertical positions
                ' and keep the horizontal positions fixed
                For iCurrentBar = 1 To UBound(bChangedHorizontal)
                    If bChangedHorizontal(iCurrentBar) Then
                        bCalculateHorizontal = False
                        Exit For
                    End If
                Next

                ' As with the vertical values, one locked horizontal flag leaves all horizontal
                ' values as stored.
                If bCalculateHorizontal Then
                    tmpCDIArray = PopulateBarThicknesses(oGlass, JoineryI, "Horizontal", NumMullionVertical - 2, OffsetX, SpanOffset)

                    If JoineryI.WideHighReference = WideHighReference.Daylight_Opening Then
                        ModuleSize = (DOHeight - SpanOffset) / oGlass.Questions("Number High").CurrentFloatValue
                    Else
                        ModuleSize = (DOHeight - SpanOffset) / (oGlass.Questions("Number High").CurrentFloatValue + 1)
                    End If

                    oGlass.Questions("Horizontal Specify 1").CurrentFloatValue = DOStartY + ModuleSize + tmpCDIArray(0) / 2

                    ' Horizontal bars are placed the same way up from DOStartY, again stopping one
                    ' index short of the module count.
                    For iCurrentBar = 2 To UBound(bChangedHorizontal) - 1
                        oGlass.Questions("Horizontal Specify " & iCurrentBar).CurrentFloatValue = oGlass.Questions("Horizontal Specify " & iCurrentBar - 1).CurrentFloatValue + ModuleSize + (tmpCDIArray(iCurrentBar - 1) / 2 + tmpCDIArray(iCurrentBar - 2) / 2)
                    Next

                End If

        End Select


        'Reassign CurrentStringValue to flags from array buffers
        For iCurrentBar = 1 To UBound(bChangedVertical)
            ' The buffers become the stored flags, including the lock for the edited question.
            ' Indices whose flag question is missing are skipped.
            If Not oGlass.Questions("Vertical Changed " & iCurrentBar) Is Nothing Then
                oGlass.Questions("Vertical Changed " & iCurrentBar).CurrentStringValue = bChangedVertical(iCurrentBar).ToString
            End If
        Next

        ' The horizontal buffer is written back the same way, so flags cleared or mirrored earlier
        ' in this call stay as they are now.
        For iCurrentBar = 1 To UBound(bChangedHorizontal)
            If Not oGlass.Questions("Horizontal Changed " & iCurrentBar) Is Nothing Then
                oGlass.Questions("Horizontal Changed " & iCurrentBar).CurrentStringValue = bChangedHorizontal(iCurrentBar).ToString
            End If
        Next

    End Sub

End Class
