' Works out how many lites wide and high a ladder-style grille divides a glass into, and how thick
' each bar between them is. It reads the glass's question answers together with the joinery
' settings returned by GetJoineryTypeForPatternLadder. Division counts start from the Number Wide
' and Number High answers. They are replaced by ladder counts when a specify division has changed
' members and the ladder type allows it. getBarthickness yields one entry per interior bar, and
' TotalBarWidths sums such an array, optionally counting check rails at their division thickness.
Imports System.Math
Imports WeltaRia

Partial Public MustInherit Class LadderBasePattern : Inherits PatternLibrary


    ''' <summary>
    ''' Passes AccountForSpecify as False, so for the Ladder type the specify checks below never
    ''' replace the counts.
    ''' </summary>
    Public Sub GetDivisionWideHigh(ByVal oGlass As WeltaRia.Glass, ByRef ActualWide As Integer, ByRef ActualHigh As Integer, Optional ByRef ActualLowerWide As Integer = Nothing)
        GetDivisionWideHigh(oGlass, ActualWide, ActualHigh, False, ActualLowerWide)
    End Sub

    Public Sub GetDivisionWideHigh(ByVal oGlass As WeltaRia.Glass, ByRef ActualWide As Integer, ByRef ActualHigh As Integer, ByVal AccountForSpecify As Boolean, Optional ByRef ActualLowerWide As Integer = Nothing)
        Dim bVertSpecify As Boolean, bHorzSpecify As Boolean, iSpecifyCounter As Integer

        Dim JoineryI As JoineryInfoLadder = GetJoineryTypeForPatternLadder(oGlass)

        ' With an OuterFrame reference the answer is the lite count itself; any other reference
        ' treats the answer as a bar count, so there is one more lite than the answer, e.g. an
        ' answer of 3 gives 4.
        Select Case JoineryI.NumberWideReference
            Case WideHighReference.OuterFrame 'this is the only one that is being used right now for sure
                ActualWide = oGlass.Questions("Number Wide").CurrentFloatValue
                ActualLowerWide = oGlass.Questions("Lower Number Wide").CurrentFloatValue


            Case Else
                'Make changes based on Number Wide Reference
                'If Bars(2, 2, ... is 3, then it actually represent a 4x4
                ActualWide = CInt(oGlass.Questions("Number Wide").CurrentFloatValue) + 1
                ActualLowerWide = CInt(oGlass.Questions("Lower Number Wide").CurrentFloatValue) + 1

        End Select

        ' Only a division type whose text contains "Specify" can override the wide count, and only
        ' the upper width; ActualLowerWide keeps the value set above.
        If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Then
            bVertSpecify = False
            iSpecifyCounter = 1
            ' Walks Vertical Specify 1, 2 and so on until the first index that has no question.
            ' The first visible one whose matching Vertical Changed answer is "TRUE", in any
            ' letter case, marks the division as specified and ends the scan.
            While Not ((oGlass.Questions("Vertical Specify " & CStr(iSpecifyCounter))) Is Nothing)
                If oGlass.Questions("Vertical Specify " & CStr(iSpecifyCounter)).Visible Then
                    If UCase(oGlass.Questions("Vertical Changed " & CStr(iSpecifyCounter)).CurrentStringValue) = "TRUE" Then
                        bVertSpecify = True
                        Exit While
                    End If
                End If
                iSpecifyCounter = iSpecifyCounter + 1
            End While

            ' NewEngland always ignores a specified vertical division, and Ladder honours it only
            ' when the caller passes AccountForSpecify. Any other ladder type keeps the scan
            ' result.
            Select Case JoineryI.LadderType
                Case LadderType.NewEngland
                    bVertSpecify = False


                Case LadderType.Ladder
                    'Only Add % if number of Members is specified
                    If Not AccountForSpecify Then
                        bVertSpecify = False
                    End If

            End Select
            'Start from 1 and add the ladder counts on the left and right, plus 1 when centered
            If bVertSpecify = True Then
                ' Counts are rebuilt only when there are no horizontal bars. The Vertical Bars
                ' text is searched for substrings, so "Left & Right" with Ladder Count Left 2 and
                ' Ladder Count Right 3 gives 1 + 2 + 3 = 6.
                Select Case oGlass.Questions("Horizontal Bars").CurrentStringValue
                    Case "None"
                        ActualWide = 1
                        If InStr(oGlass.Questions("Vertical Bars").CurrentStringValue, "Left") > 0 Then
                            ActualWide = ActualWide + CInt(oGlass.Questions("Ladder Count Left").CurrentFloatValue * 1)
                        End If

                        If InStr(oGlass.Questions("Vertical Bars").CurrentStringValue, "Right") > 0 Then
                            ActualWide = ActualWide + CInt(oGlass.Questions("Ladder Count Right").CurrentFloatValue * 1)
                        End If

                        If InStr(oGlass.Questions("Vertical Bars").CurrentStringValue, "Centered") > 0 Then ActualWide = ActualWide + 1
                End Select
            End If

        End If

        ' Same rule as the width: OuterFrame uses Number High as it stands, and any other
        ' reference adds one.
        Select Case JoineryI.NumberHighReference
            Case WideHighReference.OuterFrame 'this is the only one that is being used right now

                ActualHigh = oGlass.Questions("Number High").CurrentFloatValue

            Case Else
                'Make changes based on Number Wide Reference
                'If Bars(2, 2, ... is 3, then it actually represent a 4x4
                ActualHigh = CInt(oGlass.Questions("Number High").CurrentFloatValue) + 1

        End Select

        ' Mirrors the vertical scan for the height, using the Horizontal Specify and Horizontal
        ' Changed questions.
        If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Then
            bHorzSpecify = False
            iSpecifyCounter = 1
            While Not ((oGlass.Questions("Horizontal Specify " & CStr(iSpecifyCounter))) Is Nothing)
                If oGlass.Questions("Horizontal Specify " & CStr(iSpecifyCounter)).Visible Then
                    If UCase(oGlass.Questions("Horizontal Changed " & CStr(iSpecifyCounter)).CurrentStringValue) = "TRUE" Then
                        bHorzSpecify = True
                        Exit While
                    End If
                End If
                iSpecifyCounter = iSpecifyCounter + 1
            End While

            Select Case JoineryI.LadderType
                Case LadderType.NewEngland
                    bHorzSpecify = False


                Case LadderType.Ladder
                    'Only Add % if number of Members is specified
                    If Not AccountForSpecify Then
                        bHorzSpecify = False
                    End If


                ' Unlike the width, TopOnly keeps a specified height only for a prairie division
                ' type.
                Case LadderType.TopOnly
                    If JoineryI.IsDivisionTypePrairie = False Then
                        bHorzSpecify = False
                    End If
            End Select
            'Start from 1 and add the ladder counts at the head and sill, plus 1 when centered
            If bHorzSpecify = True Then
                ' With no vertical bars the height becomes 1, plus Ladder Count Head for "Top",
                ' plus Ladder Count Sill for "Bottom", plus 1 for "Centered"; e.g. Top with a head
                ' count of 2 gives 3.
                Select Case oGlass.Questions("Vertical Bars").CurrentStringValue
                    Case "None"
                        ActualHigh = 1
                        If InStr(oGlass.Questions("Horizontal Bars").CurrentStringValue, "Top") > 0 Then ActualHigh = ActualHigh + CInt(oGlass.Questions("Ladder Count Head").CurrentFloatValue * 1)
                        If InStr(oGlass.Questions("Horizontal Bars").CurrentStringValue, "Bottom") > 0 Then ActualHigh = ActualHigh + CInt(oGlass.Questions("Ladder Count Sill").CurrentFloatValue * 1)
                        If InStr(oGlass.Questions("Horizontal Bars").CurrentStringValue, "Centered") > 0 Then ActualHigh = ActualHigh + 1
                End Select
            End If

        End If

    End Sub

    ''' <summary>
    ''' Computes lite counts from a single Ladder Count answer rather than per-side counts. It adds
    ''' one to a count whose reference is RoughOpening, instead of using the OuterFrame test above.
    ''' </summary>
    Private Sub GetActualLitesWideHigh(ByVal oGlass As WeltaRia.Glass, ByRef NumWide As Integer, ByRef NumHigh As Integer)
        NumWide = oGlass.Questions("Number Wide").CurrentFloatValue
        NumHigh = oGlass.Questions("Number High").CurrentFloatValue

        Dim JoineryI As JoineryInfoLadder = GetJoineryTypeForPatternLadder(oGlass)

        If JoineryI.NumberWideReference = WideHighReference.RoughOpening Then NumWide = NumWide + 1
        If JoineryI.NumberHighReference = WideHighReference.RoughOpening Then NumHigh = NumHigh + 1

        ' For TopOnly, BottomOnly and NewEngland with a specify division, only the height is
        ' replaced, by Ladder Count + 1, and the width keeps its earlier value.
        If (JoineryI.LadderType = LadderType.TopOnly Or JoineryI.LadderType = LadderType.BottomOnly Or JoineryI.LadderType = LadderType.BottomOnly Or JoineryI.LadderType = LadderType.NewEngland) And InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Then
            NumHigh = CInt(oGlass.Questions("Ladder Count").CurrentFloatValue) + 1
        Else

            ' Here Vertical Bars must match exactly. "Left & Right" with a ladder count of 2 gives
            ' 2 * 2 + 1 = 5 lites wide, a single side or Centered gives 3, and any other answer
            ' leaves the width unchanged.
            If oGlass.Questions("Horizontal Bars").CurrentStringValue = "None" Then
                Select Case oGlass.Questions("Vertical Bars").CurrentStringValue
                    Case "Left & Right"
                        NumWide = oGlass.Questions("Ladder Count").CurrentFloatValue * 2 + 1

                    Case "Left Only", "Right Only", "Centered"
                        NumWide = oGlass.Questions("Ladder Count").CurrentFloatValue + 1
                End Select
            End If
            ' Same for the height, so when both bar answers are "None" neither count changes.
            If oGlass.Questions("Vertical Bars").CurrentStringValue = "None" Then
                Select Case oGlass.Questions("Horizontal Bars").CurrentStringValue
                    Case "Top & Bottom"
                        NumHigh = oGlass.Questions("Ladder Count").CurrentFloatValue * 2 + 1

                    Case "Top Only", "Bottom Only", "Centered"
                        NumHigh = oGlass.Questions("Ladder Count").CurrentFloatValue + 1
                End Select
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the thickness of each bar, starting at entry 0.
    ''' </summary>
    ''' <param name="orientation">Horizontal/Vertical</param>
    Public Function getBarthickness(ByVal oGlass As WeltaRia.Glass, ByVal orientation As String, ByVal ActualNumWideHigh As Integer, Optional ByVal bReturnBottomToTop As Boolean = False) As Single()
        Dim BarThick() As Single = Nothing
        Dim JoineryI As JoineryInfoLadder = GetJoineryTypeForPatternLadder(oGlass), iCount As Integer

        ' There is one entry per interior bar, since ActualNumWideHigh lites have
        ' ActualNumWideHigh - 1 bars. So 4 lites give entries 0 to 2, and entry n - 1 holds bar n,
        ' whose questions use the 1-based index n. Each entry starts at Grilleapp.BarThickness.
        For iCount = 1 To ActualNumWideHigh - 1
            ReDim Preserve BarThick(iCount - 1)
            BarThick(iCount - 1) = Grilleapp.BarThickness

            If JoineryI.CraftsmanCheckRail Then
                ' In per-bar mode a bar becomes a check rail only when its "<orientation> Applied
                ' n" question exists, is visible and is answered Yes. A missing or hidden question
                ' keeps the default thickness.
                If JoineryI.CheckRailSetup = CheckRailSetups.SelectperBar Then
                    If Not IsNothing(oGlass.Questions(orientation & " Applied " & CStr(iCount))) Then
                        If oGlass.Questions(orientation & " Applied " & CStr(iCount)).Visible Then
                            If oGlass.Questions(orientation & " Applied " & CStr(iCount)).CurrentAnswer.BackendName = "Yes" Then
                                BarThick(iCount - 1) = JoineryI.CraftsmanCheckRailThickness
                            End If
                        End If
                    End If
                Else
                    'Then this is a check rail option strictly for the backend question ONLY
                    If JoineryI.CraftsmanCheckRailThickness > 0 Then
                        ' Otherwise the check rail is fixed. Only the first horizontal bar of a
                        ' prairie TopOnly, BottomOnly or NewEngland ladder gets the check-rail
                        ' thickness, and only when that thickness is positive.
                        If JoineryI.IsDivisionTypePrairie And (JoineryI.LadderType = LadderType.TopOnly Or JoineryI.LadderType = LadderType.BottomOnly Or JoineryI.LadderType = LadderType.NewEngland) Then
                            If orientation = "Horizontal" And iCount = 1 Then
                                BarThick(iCount - 1) = JoineryI.CraftsmanCheckRailThickness
                            End If
                        End If
                    End If
                End If
            End If
        Next iCount

        ' With fewer than two lites the loop adds nothing. A zero-filled array of
        ' ActualNumWideHigh + 1 entries is then returned instead of Nothing, e.g. two zero entries
        ' for one lite.
        If BarThick Is Nothing Then ReDim BarThick(ActualNumWideHigh)

        getBarthickness = BarThick

    End Function

    ''' <summary>
    ''' Sums the bar thicknesses; a Nothing array leaves the function's default return of 0.
    ''' </summary>
    Private Function TotalBarWidths(ByVal aBarT() As Single, ByVal ForDivisionCalculations As Boolean, ByRef JoineryI As JoineryInfoLadder) As Single
        If aBarT Is Nothing = False Then
            Dim iCount As Integer
            For iCount = 0 To UBound(aBarT)
                Dim Thickness As Single = aBarT(iCount)
                ' For division maths, when a positive division thickness differs from the
                ' check-rail thickness, any entry equal to the check-rail thickness is counted at
                ' the division thickness. E.g. bars 0.75, 1.5 and 0.75, with a check rail of 1.5
                ' and a division thickness of 1.0, total 2.5.
                If ForDivisionCalculations Then
                    If JoineryI.CraftsmanCheckRailThickness_ForDivision > 0 AndAlso JoineryI.CraftsmanCheckRailThickness_ForDivision <> JoineryI.CraftsmanCheckRailThickness Then
                        If JoineryI.CraftsmanCheckRailThickness = Thickness Then
                            Thickness = JoineryI.CraftsmanCheckRailThickness_ForDivision
                        End If
                    End If
                End If
                TotalBarWidths = TotalBarWidths + Thickness
            Next iCount
        End If
    End Function

End Class
