' Limits which answers a prairie-style grille offers, based on how many bars fit in the glass
' daylight opening. SetAnswerVisibility first measures the width and then the height. For each it
' derives two bar-count ceilings from bar thickness, minimum distance and minimum daylight
' opening. For the Frank pattern it hides bar-count answers above the ceiling. For the Ladder
' pattern it then applies the stored ceilings to the ladder count questions picked by the current
' bar placements.
Imports System.Math
Imports WeltaRia
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.VisualBasic.Strings

Partial Public MustInherit Class PrairieBasePattern
    Inherits WeltaRia.GrillePattern.PatternLibrary
    ''' <summary>
    ''' The ceilings kept across both passes (HorizDefault, VerticalDefault, MODefault, PODefault)
    ''' are all read by the Ladder section, which is why that section runs only after the direction
    ''' loop.
    ''' </summary>
    Private Sub SetAnswerVisibility(ByVal SourceGlass As WeltaRia.Glass)
        Dim FloatValue As Single
        Dim intcount As Integer
        Dim BarAnyDirection As Integer
        Dim JoineryInfo As JoineryInfoPrairie
        ' First bar count per direction at which evenly spaced panes fall below
        ' Grilleapp.MinDistance; it stays 0 if no count up to 20 does.
        Dim HorizDefault As Integer
        Dim VerticalDefault As Integer
        Dim intBarCount As Integer
        Dim DODimension As Single

        Dim ZeroLengthHorizQuestion As Question = Nothing
        Dim NumDaylightOpeningHorizQuestion As Question = Nothing
        Dim NumWideHorizQuestion As Question = Nothing

        Dim NumberOfBars As Integer
        Dim MODefault As Integer
        Dim PODefault As Integer
        Dim objAnswer As Answer

        Dim BarType As String
        Dim VerticalBarType As String

        Dim MostToBeasAnsVert As Integer
        Dim MostToBeasAnsHoriz As Integer
        Dim NumWideVertQuestion As Question = Nothing
        Dim BarStartingValue As Single
        Dim MinDOValue As Single

        'get the door options
        JoineryInfo = Me.GetJoineryTypeForPatternPrairie(SourceGlass)

        ' Pass 0 works along the width with "Number Wide", pass 1 along the height with "Number
        ' High"; MODefault comes from pass 0 and PODefault from pass 1.
        For BarAnyDirection = 0 To 1
            If BarAnyDirection = 0 Then
                NumWideHorizQuestion = SourceGlass.Questions("Number Wide")
                ZeroLengthHorizQuestion = SourceGlass.Questions("Horizontal Bars")
                NumDaylightOpeningHorizQuestion = SourceGlass.Questions("Vertical Bars")

                Dim GlassToUse As Glass
                Dim dSize As Single
                ' When all daylight openings count as equal, the narrowest glass in Glass (the
                ' shortest in pass 1) goes to GetDOWidth or GetDOHeight along with DODimension,
                ' which starts as this glass's own DO size.
                If JoineryInfo.AllDOsSame = True Then
                    DODimension = SourceGlass.DOWidth
                    dSize = 0
                    GlassToUse = Nothing
                    For Each og As Glass In Glass
                        If GlassToUse Is Nothing OrElse og.Width < GlassToUse.Width Then
                            GlassToUse = og
                        End If
                    Next
                    If Not GlassToUse Is Nothing Then
                        Me.GetDOWidth(GlassToUse, window, dSize, DODimension, JoineryInfo)
                    End If
                Else
                    DODimension = SourceGlass.DOWidth
                End If

            ElseIf BarAnyDirection = 1 Then
                NumWideHorizQuestion = SourceGlass.Questions("Number High")
                ZeroLengthHorizQuestion = SourceGlass.Questions("Vertical Bars")
                NumDaylightOpeningHorizQuestion = SourceGlass.Questions("Horizontal Bars")

                If JoineryInfo.AllDOsSame = True Then
                    DODimension = SourceGlass.DOHeight
                    Dim GlassToUse As Glass
                    Dim dSize As Single
                    dSize = 0
                    GlassToUse = Nothing
                    For Each og As Glass In Glass
                        If GlassToUse Is Nothing OrElse og.Height < GlassToUse.Height Then
                            GlassToUse = og
                        End If
                    Next
                    If Not GlassToUse Is Nothing Then
                        Me.GetDOHeight(GlassToUse, window, dSize, DODimension, JoineryInfo)
                    End If

                Else

                    DODimension = SourceGlass.DOHeight
                End If
            End If

            For intcount = 1 To 20
                ' Width of each of intcount equal panes after subtracting intcount - 1 bar
                ' thicknesses. With DODimension 30, BarThickness 1 and MinDistance 8 this gives
                ' 30, 14.5, 9.33, then 6.75 at intcount 4, so the default is 4.
                FloatValue = (DODimension - (Me.Grilleapp.BarThickness * (intcount - 1))) / intcount
                If FloatValue < Me.Grilleapp.MinDistance Then
                    If BarAnyDirection = 0 Then
                        HorizDefault = intcount
                        Exit For
                    Else
                        VerticalDefault = intcount
                        Exit For
                    End If
                End If
            Next intcount

            'Figure out the most number bars allowed

            'get the values determined by the door options
            MinDOValue = JoineryInfo.MinDaylightOpening
            ' A non-positive minimum falls back to half a bar thickness.
            If MinDOValue <= 0 Then
                MinDOValue = Grilleapp.BarThickness / 2
            End If

            'we also need to worry about the grille bar spacing setting
            If BarAnyDirection = 0 Then
                ' Offset of the first bar in this direction; these questions are indexed directly,
                ' so they must exist on the glass.
                BarStartingValue = SourceGlass.Questions("Vertical Bar Daylight Opening").CurrentFloatValue
            ElseIf BarAnyDirection = 1 Then
                BarStartingValue = SourceGlass.Questions("Horizontal Bar Daylight Opening").CurrentFloatValue
            End If
            If Not IsNothing(SourceGlass.Questions("Grille Bar Spacing")) Then
                Dim GrilleBarSpacing As Single = SourceGlass.Questions("Grille Bar Spacing").CurrentFloatValue
            End If


            ' Frank reserves the offset plus a bar at both ends; other patterns halve the
            ' dimension, remove one offset and bar, and add back half the minimum opening. With
            ' 30, offset 3, thickness 1 and MinDOValue 2, Frank leaves 22, others 15 - 3 = 12.
            If JoineryInfo.PatternType = PatternTypes.Frank Then
                DODimension -= (BarStartingValue + Grilleapp.BarThickness) * 2
            Else
                DODimension /= 2
                DODimension -= (BarStartingValue + Grilleapp.BarThickness - (MinDOValue / 2))
            End If

            ' Counts up until the dimension split intBarCount ways drops below MinDOValue,
            ' stopping at 22 at most. With 22 and MinDOValue 5 the shares are 22, 11, 7.33, 5.5,
            ' then 4.4 at 5, so the ceiling is 5.
            intBarCount = 0
            Do
                intBarCount += 1
                FloatValue = DODimension / intBarCount
                If FloatValue < MinDOValue Or intBarCount > 21 Then
                    If BarAnyDirection = 0 Then
                        MODefault = intBarCount
                    Else
                        PODefault = intBarCount
                    End If

                    ' A negative remaining dimension stops at the first step, so the ceiling drops
                    ' from 1 to 0; exactly zero still yields 1 when MinDOValue is positive.
                    If FloatValue < 0 Then
                        If BarAnyDirection = 0 Then
                            MODefault -= 1
                        Else
                            PODefault -= 1
                        End If
                    End If

                    Exit Do
                End If
            Loop


            Select Case BarAnyDirection
                Case 0
                    NumberOfBars = MODefault
                Case 1
                    NumberOfBars = PODefault
            End Select

            'Now unhide the number em
            If JoineryInfo.PatternType = PrairieBasePattern.PatternTypes.Frank Then
                ' Each answer is shown first and hidden again only if it exceeds this pass's
                ' ceiling, so earlier hidden answers within the limit reappear.
                For Each objAnswer In NumWideHorizQuestion.Answers
                    objAnswer.Visible = True
                    If objAnswer.FloatValue > NumberOfBars Then
                        objAnswer.Visible = False
                    End If
                Next
            End If
        Next

        ' Horizontal-bar ladder counts are limited by PODefault from the height pass
        ' (VerticalDefault when centered), vertical-bar counts by MODefault from the width pass
        ' (HorizDefault when centered). Other pattern types change nothing here.
        If JoineryInfo.PatternType = PrairieBasePattern.PatternTypes.Ladder Then
            'Ladder pattern - okay, where are the bars? according to question one
            BarType = SourceGlass.Questions("Horizontal Bars").CurrentStringValue
            MostToBeasAnsHoriz = PODefault
            ' With no room for any bar along the height, "Top & Bottom" is hidden and the current
            ' answer is revalidated.
            If MostToBeasAnsHoriz = 0 AndAlso Not IsNothing(SourceGlass.Questions("Horizontal Bars").Answers("Top & Bottom")) Then
                SourceGlass.Questions("Horizontal Bars").Answers("Top & Bottom").Visible = False
                Call GrillePatternHelperFunctions.ValidateCurrentAnswer(SourceGlass.Questions("Horizontal Bars"))
                MostToBeasAnsHoriz = PODefault
            End If
            Select Case BarType
                Case "Top & Bottom"
                    ' Head and sill questions share one limit; each has all answers hidden, then
                    ' those up to the limit shown, and a missing question is skipped.
                    For intcount = 0 To 1
                        If intcount = 0 Then
                            ZeroLengthHorizQuestion = SourceGlass.Questions("Ladder Count Head")
                        End If
                        If intcount = 1 Then
                            ZeroLengthHorizQuestion = SourceGlass.Questions("Ladder Count Sill")
                        End If
                        If IsNothing(ZeroLengthHorizQuestion) = False Then
                            ZeroLengthHorizQuestion.Answers.HideAllAnswers()
                            For Each objAnswer In ZeroLengthHorizQuestion.Answers
                                If objAnswer.FloatValue <= MostToBeasAnsHoriz Then
                                    objAnswer.Visible = True
                                End If
                            Next
                        End If
                    Next intcount
                ' A centered ladder uses only the sill count, limited by the spacing-based
                ' VerticalDefault.
                Case "Centered"
                    ZeroLengthHorizQuestion = SourceGlass.Questions("Ladder Count Sill")
                    MostToBeasAnsHoriz = VerticalDefault

                    If IsNothing(ZeroLengthHorizQuestion) = False Then
                        ZeroLengthHorizQuestion.Answers.HideAllAnswers()
                        For Each objAnswer In ZeroLengthHorizQuestion.Answers
                            If objAnswer.FloatValue <= MostToBeasAnsHoriz Then
                                objAnswer.Visible = True
                            End If
                        Next
                    End If
                Case Else
                    MostToBeasAnsHoriz = PODefault
                    ' Other placements match by substring: text containing "Top" picks the head
                    ' count, anything else the sill count.
                    If InStr(BarType, "Top") > 0 Then
                        ZeroLengthHorizQuestion = SourceGlass.Questions("Ladder Count Head")
                    Else
                        ZeroLengthHorizQuestion = SourceGlass.Questions("Ladder Count Sill")
                    End If
                    If IsNothing(ZeroLengthHorizQuestion) = False Then
                        ZeroLengthHorizQuestion.Answers.HideAllAnswers()
                        For Each objAnswer In ZeroLengthHorizQuestion.Answers
                            If objAnswer.FloatValue <= MostToBeasAnsHoriz Then
                                objAnswer.Visible = True
                            End If
                        Next
                    End If
            End Select
            MostToBeasAnsVert = MODefault
            ' With no room for any bar along the width, "Left & Right" is hidden and revalidated
            ' before VerticalBarType is read, so the Select below sees the validated value.
            Select Case MostToBeasAnsVert
                Case 0
                    SourceGlass.Questions("Vertical Bars").Answers("Left & Right").Visible = False
                    Call GrillePatternHelperFunctions.ValidateCurrentAnswer(SourceGlass.Questions("Vertical Bars"))
                    MostToBeasAnsVert = MODefault
            End Select
            VerticalBarType = SourceGlass.Questions("Vertical Bars").CurrentStringValue
            Select Case VerticalBarType

                ' Left and right count questions share the MODefault limit.
                Case "Left & Right"
                    For intcount = 0 To 1
                        If intcount = 0 Then
                            NumWideVertQuestion = SourceGlass.Questions("Ladder Count Left")
                        End If
                        If intcount = 1 Then
                            NumWideVertQuestion = SourceGlass.Questions("Ladder Count Right")
                        End If
                        If IsNothing(NumWideVertQuestion) = False Then
                            NumWideVertQuestion.Answers.HideAllAnswers()
                            For Each objAnswer In NumWideVertQuestion.Answers
                                If objAnswer.FloatValue <= MostToBeasAnsVert Then
                                    objAnswer.Visible = True
                                End If
                            Next
                        End If
                    Next intcount
                Case "Centered"
                    NumWideVertQuestion = SourceGlass.Questions("Ladder Count Left")
                    ' Centered vertical ladders use only the left count, limited by HorizDefault
                    ' from the width pass.
                    MostToBeasAnsVert = HorizDefault
                    If IsNothing(NumWideVertQuestion) = False Then
                        NumWideVertQuestion.Answers.HideAllAnswers()
                        For Each objAnswer In NumWideVertQuestion.Answers
                            If objAnswer.FloatValue <= MostToBeasAnsVert Then
                                objAnswer.Visible = True
                            End If
                        Next
                    End If
                Case Else
                    MostToBeasAnsVert = MODefault
                    ' Placements containing "Right" use the right count, anything else the left.
                    If InStr(VerticalBarType, "Right") > 0 Then
                        NumWideVertQuestion = SourceGlass.Questions("Ladder Count Right")
                    Else
                        NumWideVertQuestion = SourceGlass.Questions("Ladder Count Left")
                    End If
                    If IsNothing(NumWideVertQuestion) = False Then
                        NumWideVertQuestion.Answers.HideAllAnswers()
                        For Each objAnswer In NumWideVertQuestion.Answers
                            If objAnswer.FloatValue <= MostToBeasAnsVert Then
                                objAnswer.Visible = True
                            End If
                        Next
                    End If
            End Select
        ElseIf JoineryInfo.PatternType = PrairieBasePattern.PatternTypes.Prairie Then
        End If

    End Sub
    ''' <summary>
    ''' Returns an empty string when the joinery treats all daylight openings as the same size;
    ''' otherwise defers to the base class with the same arguments.
    ''' </summary>
    Public Overrides Function GetGlassDescription(ByVal oglass As Glass, ByVal FullGlassList As GlassList, ByVal oWindow As AWindow, ByRef Joinery As JoineryInfo) As String
        Dim GrilleType As JoineryInfoPrairie = GetJoineryTypeForPatternPrairie(oglass)
        If GrilleType.AllDOsSame = True Then
            Return ""
        Else
            Return MyBase.GetGlassDescription(oglass, FullGlassList, oWindow, Joinery)
        End If
    End Function
End Class
