' Supplies the GP25 grille pattern's helpers for placing bars from previous points and for
' building the per-glass question lists and keeping them in step. Selected connection points
' become zero-width vertical bars inside a glass opening. Those bars can then be passed to
' CustomizePreviousBars, or mirrored so they sit symmetrically across the window.
' Validate_Questions builds one master question list and rebuilds any glass whose questions differ
' from it, keeping current answers by backend name; the m_Validate_Questions_Called flag stops it
' from running again until a glass has no questions. ValidateGAIandGlass and SetStandardNum then
' lock or unlock Grille Division Type per glass and pick Number Wide and Number High answers by
' the names that Validate_Questions created, so they rely on it having run first.
#Region "Imports"
Imports System.Math
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.ClassLibrary
#End Region

Partial Public Class GP25
    Inherits clsGrillePattern

#Region "Private Functions"

    ''' <summary>
    ''' Turns each non-Nothing point in SelectedConnectionPoints whose X lies strictly inside the
    ''' glass daylight opening into a bar with DrawStartX = DrawEndX = X. Both ends of the range
    ''' DOStartX to DOStartX + DOWidth are excluded. For example, with DOStartX 10 and DOWidth 40,
    ''' points at X 10, 25 and 50 give a single bar at 25. Only X is checked, and an empty list is
    ''' returned when no point qualifies.
    ''' </summary>
    Private Function GetPreviousPoints(ByVal oGlass As Glass) As GrilleBarList
        Dim oGB As GrilleBar
        Dim NewGBList As New GrilleBarList
        Dim oCP As Point

        For Each oCP In SelectedConnectionPoints
            If Not oCP Is Nothing Then
                If oCP.X > oGlass.DOStartX And oCP.X < (oGlass.DOStartX + oGlass.DOWidth) Then
                    oGB = New GrilleBar
                    oGB.DrawStartX = oCP.X
                    oGB.DrawEndX = oCP.X
                    oGB.GrilleBarType = GrilleBarTypes.NoType
                    NewGBList.Add(oGB)
                End If
            End If
        Next

        Return NewGBList

    End Function

    ''' <summary>
    ''' Passes a copy of the previous bars, together with window and JoineryI, to
    ''' CustomizePreviousBars and returns its result when that is not Nothing. An empty PrevGBList
    ''' skips the call. In that case, and when the call returns Nothing, the original PrevGBList
    ''' itself is returned.
    ''' </summary>
    Private Function GetCustomPreviousBars(ByVal oglass As Glass, _
                                           ByVal PrevGBList As GrilleBarList, _
                                           ByRef JoineryI As JoineryInfo) As GrilleBarList

        Dim NewGBList As GrilleBarList
        Dim OldGBList As New GrilleBarList

        If PrevGBList.Count > 0 Then
            ' The copy is a separate list holding the same bar objects. Adding or removing items
            ' in it does not change PrevGBList, but changes made to the bars themselves do reach
            ' it.
            OldGBList.AddRange(PrevGBList)
            NewGBList = CType(CustomizePreviousBars(oglass, window, OldGBList, JoineryI), GrilleBarList)
            If Not IsNothing(NewGBList) Then GetCustomPreviousBars = NewGBList
        End If
        ' The function's return variable is still Nothing here whenever no customized list was
        ' assigned above, which produces the fallback.
        If IsNothing(GetCustomPreviousBars) Then GetCustomPreviousBars = PrevGBList

    End Function

    ''' <summary>
    ''' Makes the previous bar positions symmetric about the centre of window, not of oGlass.
    ''' Positions are sorted, and each pair taken from opposite ends gets the average of its two
    ''' distances from the nearer window edge, set that far in from each edge. A Nothing list, or
    ''' one with fewer than two bars, comes back unchanged. Otherwise new NoType bars are returned
    ''' in ascending X order, not in the input order.
    ''' </summary>
    Private Function GetAdjustedAlignmentPreviousBars(ByVal oGlass As Glass, _
                                                         ByRef PrevGBList As GrilleBarList, _
                                                         ByRef JoineryI As JoineryInfo) As GrilleBarList

        Dim SortedPoints() As Single
        Dim AdjustedPoints() As Single
        Dim i As Integer
        Dim oGBList As GrilleBarList
        Dim oGB As GrilleBar

        ' Adjust previous points of alignment to account for even spacing if they move.
        If Not PrevGBList Is Nothing Then
            ' A single bar is returned where it is; it is not moved to the window centre.
            If PrevGBList.Count > 1 Then
                ReDim SortedPoints(0 To PrevGBList.Count - 1)
                ReDim AdjustedPoints(0 To PrevGBList.Count - 1)


                ' Only DrawStartX is read, so each bar is treated as a vertical line at one X.
                For i = 0 To UBound(SortedPoints)
                    SortedPoints(i) = PrevGBList(i).DrawStartX
                Next

                Array.Sort(SortedPoints)

                ' CInt rounds halves to even, so with 4 points the loop runs i = 0 to 2 and the
                ' middle pair is computed twice; both passes give the same values because each
                ' pass sets a point and its mirror. With an odd count the middle point pairs with
                ' itself and lands on the exact centre.
                For i = 0 To CInt(UBound(SortedPoints) / 2)
                    ' Example: window StartX 0, Width 100, sorted points 10, 50, 80. For i = 0 the
                    ' gaps are 10 and 100 - 80 = 20, which average to 15, so the outer points
                    ' become 15 and 85. For i = 1 both gaps are 50, so the middle point stays at
                    ' 50.
                    AdjustedPoints(i) = window.StartX + ((SortedPoints(i) - window.StartX) + ((window.StartX + window.Width) - SortedPoints(UBound(SortedPoints) - i))) / 2
                    AdjustedPoints(UBound(AdjustedPoints) - i) = (window.StartX + window.Width) - (AdjustedPoints(i) - window.StartX)
                Next

                oGBList = New GrilleBarList

                For i = 0 To UBound(AdjustedPoints)
                    oGB = New GrilleBar(GrilleBarTypes.NoType)
                    oGB.DrawStartX = AdjustedPoints(i)
                    oGB.DrawEndX = AdjustedPoints(i)
                    oGBList.Add(oGB)
                Next

                GetAdjustedAlignmentPreviousBars = oGBList
            Else
                GetAdjustedAlignmentPreviousBars = PrevGBList
            End If
        Else
            GetAdjustedAlignmentPreviousBars = PrevGBList
        End If

    End Function

    ''' <summary>
    ''' Sets a glass's division answers from GetStandardNum. Its Boolean result decides whether the
    ''' glass is treated as standard, and the arrays passed to it supply the wide count (first
    ''' entry) and the high counts. A negative GlassNum leaves every question untouched, though
    ''' GetStandardNum is still called.
    ''' </summary>
    Private Sub SetStandardNum(ByVal GlassNum As Integer)
        Dim i As Integer
        Dim oAnswer, oAnswer2 As Answer
        Dim oQ As Question
        Dim bStandard As Boolean
        Dim sWinNum(0 To 1) As Integer
        Dim sHeightNum(0 To 1) As Integer

        bStandard = GetStandardNum(GlassNum, sWinNum, sHeightNum)

        If GlassNum >= 0 Then
            If Not bStandard Then
                ' Hiding Typical keeps it from being offered for a non-standard glass. A glass
                ' already on Typical is moved to Custom, while None or Custom Specify is left as
                ' it is.
                With glass(GlassNum)
                    'turn typical answer invisible for this glass
                    oQ = .Questions.Item("Grille Division Type")
                    oAnswer = oQ.Answers.Item("Typical")
                    oAnswer.Visible = False
                    If oQ.CurrentAnswer Is oAnswer Then  ' If they didn't want to go typical then it must have been custom
                        oQ.CurrentAnswer = oQ.Answers.Item("Custom")
                    End If
                    oQ = Nothing
                End With
            Else
                With glass(GlassNum)

                    'set number wide
                    oQ = .Questions.Item("Number Wide")
                    ' Answers of Number Wide and Number High are named by their counts ("0" to
                    ' "20", as built in Validate_Questions), so each count is looked up by its
                    ' string form.
                    oAnswer = oQ.Answers.Item(CStr(sWinNum(0)))
                    If Not IsNothing(oQ) And Not IsNothing(oAnswer) Then
                        oAnswer.Visible = True
                        oQ.CurrentAnswer = oAnswer
                    End If

                    'set number high
                    oQ = .Questions.Item("Number High")
                    If Not IsNothing(oQ) Then
                        Dim sAnswerCount As Single = 0
                        ' Every positive high count is made visible so each standard choice can be
                        ' picked, but only the first, sHeightNum(0), becomes the current answer.
                        For i = 0 To UBound(sHeightNum)
                            If sHeightNum(i) > 0 Then
                                oAnswer2 = oQ.Answers.Item(sHeightNum(i).ToString)
                                If Not IsNothing(oAnswer2) Then
                                    oAnswer2.Visible = True
                                End If
                                sAnswerCount += 1
                            End If
                        Next
                        oQ.CurrentAnswer = oQ.Answers.Item(CStr(sHeightNum(0)))
                    End If
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Decides for each glass whether Grille Division Type is usable. Every glass starts marked
    ''' True, and the ValidateGAIandGlass overload that takes the array can clear entries. A glass
    ''' still True with the question visible is unlocked. If that question was locked on None, it
    ''' first moves to Typical, with SetStandardNum then filling the counts, or to Custom when
    ''' Typical is hidden. A glass marked False is forced to None and locked.
    ''' </summary>
    Private Sub ValidateGAIandGlass()
        Dim TempArray(0 To glass.Count - 1) As Boolean
        Dim i As Integer
        Dim oQ As Question

        For i = 0 To UBound(TempArray)
            TempArray(i) = True
        Next

        ' Arrays are reference types, so element changes made by the overload are seen below
        ' whether it takes the array ByVal or ByRef.
        ValidateGAIandGlass(TempArray)

        For i = 0 To glass.Count - 1
            oQ = glass.Item(i).Questions.Item("Grille Division Type")
            If TempArray(i) Then
                If oQ.Visible Then
                    ' Only a locked question still on None gets a new answer; an unlocked question
                    ' answered None keeps that answer.
                    If oQ.Locked Then
                        If oQ.CurrentAnswer Is oQ.Answers.Item("None") Then
                            If oQ.Answers.Item("Typical").Visible Then
                                oQ.CurrentAnswer = oQ.Answers.Item("Typical")
                                SetStandardNum(i)
                            Else
                                oQ.CurrentAnswer = oQ.Answers.Item("Custom")
                            End If
                        End If
                    End If
                    oQ.Locked = False
                End If
            Else
                oQ.CurrentAnswer = oQ.Answers.Item("None")
                oQ.Locked = True
            End If
        Next

    End Sub

#End Region

#Region "Protected Functions"

    ''' <summary>
    ''' Builds the grille's master question list and makes every glass's questions match it. The
    ''' rebuild runs only while m_Validate_Questions_Called is False, which is forced whenever any
    ''' glass has no questions. The flag is set True at the end either way.
    ''' </summary>
    Private Sub Validate_Questions()
        Dim oGlass As Glass
        Dim i As Integer
        Dim oProjectQuestionList As QuestionList
        Dim bEqual As Boolean
        Dim oAnswer As Answer
        Dim oQ, oTempQ As Question
        Dim strType As String
        Dim oQTS As QtsQuestionList
        Dim oQtsQs As QuestionStructure
        Dim tempAns As Answer
        Dim tempAnsStruct As AnswerStructure
        Dim strName() As String
        Dim strvalue() As String
        Dim strName2() As String
        Dim strvalue2() As String


        'this line is necessary to get bevels and other dependent glass information to show up on standard load

        If Not grilleEngine Is Nothing Then
            ' Steps are set up only once; later calls leave an engine that already has steps
            ' alone.
            If grilleEngine.Steps.Count = 0 Then
                grilleEngine.SetupSteps()
            End If
        End If

        ' A single glass with an empty question list is enough to force a full rebuild for all
        ' glasses.
        For i = 0 To window.glass.Count - 1
            If window.glass.Item(i).Questions.Count = 0 Then m_Validate_Questions_Called = False
        Next

        If Not m_Validate_Questions_Called Then
            oProjectQuestionList = New QuestionList
            oQTS.alQTS = New ArrayList

            ' Definitions are first collected as QuestionStructure values in oQTS.alQTS and turned
            ' into Question objects further down. Grille Division Type ends up with 24 answers:
            ' Typical, hidden Typical 1 to Typical 20, Custom, None and Custom Specify.
            oQtsQs = CreateQuestionStructure("Grille Division Type", QuestionTypes.radiobutton, True)
            AddAnswerToQuestionStructure(oQtsQs, "Typical", True)
            For i = 1 To 20
                AddAnswerToQuestionStructure(oQtsQs, "Typical " & i, False)
            Next i
            AddAnswerToQuestionStructure(oQtsQs, "Custom", True)
            AddAnswerToQuestionStructure(oQtsQs, "None", True)
            AddAnswerToQuestionStructure(oQtsQs, "Custom Specify", True)
            oQTS.alQTS.Add(oQtsQs)

            oQtsQs = CreateQuestionStructure("Bring Vertical Bars Through", QuestionTypes.radiobutton, True)
            AddAnswerToQuestionStructure(oQtsQs, "Yes", True)
            AddAnswerToQuestionStructure(oQtsQs, "No", True)
            AddAnswerToQuestionStructure(oQtsQs, "Custom Aligned", True)
            oQTS.alQTS.Add(oQtsQs)

            oQtsQs = CreateQuestionStructure("Horizontal Daylight Opening", QuestionTypes.floatingnumber, False)
            oQTS.alQTS.Add(oQtsQs)

            oQtsQs = CreateQuestionStructure("Vertical Daylight Opening", QuestionTypes.floatingnumber, False)
            oQTS.alQTS.Add(oQtsQs)

            'ticketgp33
            oQtsQs = CreateQuestionStructure("Number Wide", QuestionTypes.integernumber, True)
            ' The Integer i becomes the answer name, giving names "0" to "20", each with
            ' FloatValue i; SetStandardNum finds counts by these names.
            For i = 0 To 20
                AddAnswerToQuestionStructure(oQtsQs, i, True, i)
            Next i
            oQTS.alQTS.Add(oQtsQs)

            oQtsQs = CreateQuestionStructure("Vertical Bar Type", QuestionTypes.radiobutton, False)
            AddAnswerToQuestionStructure(oQtsQs, "Rectangle", True)
            AddAnswerToQuestionStructure(oQtsQs, "Match Side", True)
            oQTS.alQTS.Add(oQtsQs)

            oQtsQs = CreateQuestionStructure("Bring Horizontal Bars Through", QuestionTypes.radiobutton, True)
            AddAnswerToQuestionStructure(oQtsQs, "Yes", True)
            AddAnswerToQuestionStructure(oQtsQs, "No", True)
            oQTS.alQTS.Add(oQtsQs)

            oQtsQs = CreateQuestionStructure("Number High", QuestionTypes.integernumber, True)
            For i = 0 To 20
                AddAnswerToQuestionStructure(oQtsQs, i, True, i)
            Next i
            oQTS.alQTS.Add(oQtsQs)

            oQtsQs = CreateQuestionStructure("Grille Bar Spacing", QuestionTypes.floatingnumber, False)
            oQTS.alQTS.Add(oQtsQs)

            oQtsQs = CreateQuestionStructure("Horizontal Bar Type", QuestionTypes.radiobutton, False)
            AddAnswerToQuestionStructure(oQtsQs, "Rectangle", True)
            AddAnswerToQuestionStructure(oQtsQs, "Match Head", True)
            AddAnswerToQuestionStructure(oQtsQs, "Match Sill", True)
            oQTS.alQTS.Add(oQtsQs)

            oQtsQs = CreateQuestionStructure("X Pattern Division Height", QuestionTypes.floatingnumber, True)
            oQTS.alQTS.Add(oQtsQs)

            oQtsQs = CreateQuestionStructure("Checkrail Orientation", QuestionTypes.radiobutton, True)
            AddAnswerToQuestionStructure(oQtsQs, "Vertical", True)
            AddAnswerToQuestionStructure(oQtsQs, "N/A", True)
            AddAnswerToQuestionStructure(oQtsQs, "Horizontal", True)
            oQTS.alQTS.Add(oQtsQs)

            oQtsQs = CreateQuestionStructure("Checkrail Bar Number", QuestionTypes.integernumber, True)
            ' Checkrail Bar Number starts at 1, so unlike Number Wide and Number High it has no
            ' zero answer.
            For i = 1 To 20
                AddAnswerToQuestionStructure(oQtsQs, i, True, i)
            Next i
            oQTS.alQTS.Add(oQtsQs)

            oQtsQs = CreateQuestionStructure("Custom Specify Type", QuestionTypes.radiobutton, False)
            AddAnswerToQuestionStructure(oQtsQs, "Daylight Opening (Left to Right, Top to Bottom)", True)
            AddAnswerToQuestionStructure(oQtsQs, "Daylight Opening", True)
            AddAnswerToQuestionStructure(oQtsQs, "CL Coordinates from OS Unit (Continuous)", True)
            AddAnswerToQuestionStructure(oQtsQs, "CL Coordinates from OS Unit", True)
            AddAnswerToQuestionStructure(oQtsQs, "CL Coordinates from OS Glass (Continuous)", True)
            AddAnswerToQuestionStructure(oQtsQs, "CL Coordinates from OS Glass (Baseline)", True)
            AddAnswerToQuestionStructure(oQtsQs, "Hub(s) Width", True)
            AddAnswerToQuestionStructure(oQtsQs, "Outside to Outside", True)
            oQTS.alQTS.Add(oQtsQs)

            oQtsQs = CreateQuestionStructure("Custom Specify Direction", QuestionTypes.radiobutton, False)
            AddAnswerToQuestionStructure(oQtsQs, "Left to Right, Bottom to Top", True)
            AddAnswerToQuestionStructure(oQtsQs, "Left to Right, Top to Bottom", True)
            oQTS.alQTS.Add(oQtsQs)

            ' Each numbered specify value from 1 to 20 is paired with a static text question of
            ' the same number.
            For i = 1 To 20
                oQTS.alQTS.Add(CreateQuestionStructure("Vertical Specify " & i, QuestionTypes.floatingnumber, False))
                oQTS.alQTS.Add(CreateQuestionStructure("Vertical Changed " & i, QuestionTypes.statictext, False))
            Next i

            For i = 1 To 20
                oQTS.alQTS.Add(CreateQuestionStructure("Horizontal Specify " & i, QuestionTypes.floatingnumber, False))
                oQTS.alQTS.Add(CreateQuestionStructure("Horizontal Changed " & i, QuestionTypes.statictext, False))
            Next i

            Dim j As Integer
            ' Pass 0 adds Vertical Applied 1 to 20 and pass 1 adds Horizontal Applied 1 to 20,
            ' each a Yes/No radio question.
            For j = 0 To 1
                If j = 0 Then
                    strType = "Vertical"
                Else
                    strType = "Horizontal"
                End If
                For i = 1 To 20
                    oQtsQs = CreateQuestionStructure(strType & " Applied " & i, QuestionTypes.radiobutton, False)
                    AddAnswerToQuestionStructure(oQtsQs, "Yes", True)
                    AddAnswerToQuestionStructure(oQtsQs, "No", True)
                    oQTS.alQTS.Add(oQtsQs)
                Next i
            Next j

            oQTS.alQTS.Add(CreateQuestionStructure("XLocations", QuestionTypes.statictext, False))
            oQTS.alQTS.Add(CreateQuestionStructure("Pattern Limitations", QuestionTypes.statictext, False))
            oQtsQs = CreateQuestionStructure("Equal Spacing", QuestionTypes.radiobutton, False)
            AddAnswerToQuestionStructure(oQtsQs, "True", True)
            AddAnswerToQuestionStructure(oQtsQs, "False", True)
            oQTS.alQTS.Add(oQtsQs)
            oQTS.alQTS.Add(CreateQuestionStructure("Number of Lites", QuestionTypes.floatingnumber, False))
            oQTS.alQTS.Add(CreateQuestionStructure("Number of Rectangle Lites", QuestionTypes.floatingnumber, False))
            oQTS.alQTS.Add(CreateQuestionStructure("Number of Radius Lites", QuestionTypes.floatingnumber, False))

            'ticketGP19
            oQTS.alQTS.Add(CreateQuestionStructure("Standard Name", QuestionTypes.statictext, False))
            oQtsQs = CreateQuestionStructure("Standard", QuestionTypes.radiobutton, False)
            AddAnswerToQuestionStructure(oQtsQs, "Yes", True)
            AddAnswerToQuestionStructure(oQtsQs, "No", True)
            oQTS.alQTS.Add(oQtsQs)
            oQTS.alQTS.Add(CreateQuestionStructure("Standard Number High", QuestionTypes.floatingnumber, False))
            oQTS.alQTS.Add(CreateQuestionStructure("Standard Number Wide", QuestionTypes.floatingnumber, False))
            oQTS.alQTS.Add(CreateQuestionStructure("Standard Number of Lites", QuestionTypes.floatingnumber, False))

            'Load questions to the grille as a whole.

            oProjectQuestionList = New QuestionList

            ' Each question gets a BackendName equal to its name, and the glass comparison and
            ' value restoring below match questions by that name. Answers get a StringValue equal
            ' to their name and take their FloatValue and visibility from the structure.
            For Each oQtsQs In oQTS.alQTS
                oQ = New Question(oQtsQs.Name, oQtsQs.QuestionType, oQtsQs.Visible, True, True)
                oQ.BackendName = oQtsQs.Name
                If Not oQtsQs.Answers Is Nothing Then
                    For Each tempAnsStruct In oQtsQs.Answers
                        tempAns = New Answer(tempAnsStruct.Name)
                        tempAns.FloatValue = tempAnsStruct.FloatValue
                        tempAns.StringValue = tempAnsStruct.Name
                        tempAns.Visible = tempAnsStruct.Visible
                        oQ.Answers.Add(tempAns)
                    Next
                End If
                oProjectQuestionList.Add(oQ)
            Next oQtsQs

            Questions = oProjectQuestionList

            For Each oGlass In glass
                ' bEqual is set True when the glass's questions differ from the master: a
                ' different count, a missing question, a different answer count or a missing
                ' answer. Any one of these triggers a rebuild of that glass.
                bEqual = False
                If oGlass.Questions.Count <> oProjectQuestionList.Count Then
                    bEqual = True
                Else
                    For Each oTempQ In oProjectQuestionList
                        If oGlass.Questions.Item(oTempQ.BackendName) Is Nothing Then
                            bEqual = True
                            Exit For
                        ElseIf oTempQ.Answers.Count <> oGlass.Questions.Item(oTempQ.BackendName).Answers.Count Then
                            bEqual = True
                            Exit For
                        Else
                            For Each oAnswer In oTempQ.Answers
                                If oGlass.Questions.Item(oTempQ.BackendName).Answers.Item(oAnswer.BackendName) Is Nothing Then
                                    bEqual = True
                                    Exit For
                                End If
                            Next
                        End If
                        If bEqual Then Exit For
                    Next
                End If

                If bEqual Then
                    ' Index 0 of both arrays stays empty and is skipped by the length check below.
                    ' Each later slot holds a backend name and its current value as text: the
                    ' float value, the static text, or the current answer's backend name.
                    ReDim strName(0)
                    ReDim strvalue(0)
                    For Each oTempQ In oGlass.Questions
                        ReDim Preserve strName(UBound(strName) + 1)
                        ReDim Preserve strvalue(UBound(strvalue) + 1)
                        strName(UBound(strName)) = oTempQ.BackendName
                        Select Case oTempQ.QuestionType
                            Case QuestionTypes.floatingnumber
                                strvalue(UBound(strvalue)) = oTempQ.CurrentFloatValue
                            Case QuestionTypes.statictext
                                strvalue(UBound(strvalue)) = oTempQ.CurrentStringValue
                            Case Else
                                If Not oTempQ.CurrentAnswer Is Nothing Then
                                    strvalue(UBound(strvalue)) = oTempQ.CurrentAnswer.BackendName
                                End If
                        End Select
                    Next

                    ' The glass's old list is replaced by a clone of the master, and the saved
                    ' values are then written back onto questions that still exist under the same
                    ' name.
                    oGlass.Questions = CType(oProjectQuestionList.Clone, QuestionList)
                    ' A glass with no shape yet takes the window's type.
                    If oGlass.GlassShape = WindowTypes.NoType Then oGlass.GlassShape = window.WindowType

                    For i = 0 To UBound(strName)
                        ' Empty values are not restored, so a radio question with no current
                        ' answer and blank static text keep the clone's defaults. A float is
                        ' restored only if the saved text is numeric, and a saved answer only if
                        ' the new question still has an answer with that name.
                        If Len(strName(i)) > 0 And Len(strvalue(i)) > 0 Then
                            If Not oGlass.Questions.Item(strName(i)) Is Nothing Then
                                Select Case oGlass.Questions.Item(strName(i)).QuestionType
                                    Case QuestionTypes.floatingnumber
                                        If IsNumeric(strvalue(i)) Then
                                            oGlass.Questions.Item(strName(i)).CurrentFloatValue = CSng(strvalue(i))
                                        End If
                                    Case QuestionTypes.statictext
                                        oGlass.Questions.Item(strName(i)).CurrentStringValue = strvalue(i)
                                    Case Else
                                        If oGlass.Questions.Item(strName(i)).Answers.Count > 0 Then
                                            If Not oGlass.Questions.Item(strName(i)).Answers.Item(strvalue(i)) Is Nothing Then
                                                oGlass.Questions.Item(strName(i)).CurrentAnswer = oGlass.Questions.Item(strName(i)).Answers.Item(strvalue(i))
                                            End If
                                        End If
                                End Select
                            End If
                        End If
                    Next
                End If
            Next oGlass

            ' Repeats the compare, save, replace and restore steps against the Questions property
            ' instead of the local list. Each glass therefore matches whatever Questions returns
            ' after the assignment above.
            For Each oGlass In glass
                bEqual = False
                If oGlass.Questions.Count <> Questions.Count Then
                    bEqual = True
                Else
                    For Each oTempQ In Questions
                        If oGlass.Questions.Item(oTempQ.BackendName) Is Nothing Then
                            bEqual = True
                            Exit For
                        ElseIf oTempQ.Answers.Count <> oGlass.Questions.Item(oTempQ.BackendName).Answers.Count Then
                            bEqual = True
                            Exit For
                        Else
                            For Each oAnswer In oTempQ.Answers
                                If oGlass.Questions.Item(oTempQ.BackendName).Answers.Item(oAnswer.BackendName) Is Nothing Then
                                    bEqual = True
                                    Exit For
                                End If
                            Next
                        End If
                        If bEqual Then Exit For
                    Next
                End If

                If bEqual Then
                    ReDim strName2(0)
                    ReDim strvalue2(0)
                    For Each oTempQ In oGlass.Questions
                        ReDim Preserve strName2(UBound(strName2) + 1)
                        ReDim Preserve strvalue2(UBound(strvalue2) + 1)
                        strName2(UBound(strName2)) = oTempQ.BackendName
                        Select Case oTempQ.QuestionType
                            Case QuestionTypes.floatingnumber
                                strvalue2(UBound(strvalue2)) = oTempQ.CurrentFloatValue
                            Case QuestionTypes.statictext
                                strvalue2(UBound(strvalue2)) = oTempQ.CurrentStringValue
                            Case Else
                                If Not oTempQ.CurrentAnswer Is Nothing Then
                                    strvalue2(UBound(strvalue2)) = oTempQ.CurrentAnswer.BackendName
                                End If
                        End Select
                    Next

                    oGlass.Questions = CType(Questions.Clone, QuestionList)
                    If oGlass.GlassShape = WindowTypes.NoType Then oGlass.GlassShape = window.WindowType

                    For i = 0 To UBound(strName2)
                        If Len(strName2(i)) > 0 And Len(strvalue2(i)) > 0 Then
                            If Not oGlass.Questions.Item(strName2(i)) Is Nothing Then
                                Select Case oGlass.Questions.Item(strName2(i)).QuestionType
                                    Case QuestionTypes.floatingnumber
                                        If IsNumeric(strvalue2(i)) Then
                                            oGlass.Questions.Item(strName2(i)).CurrentFloatValue = CSng(strvalue2(i))
                                        End If
                                    Case QuestionTypes.statictext
                                        oGlass.Questions.Item(strName2(i)).CurrentStringValue = strvalue2(i)
                                    Case Else
                                        If oGlass.Questions.Item(strName2(i)).Answers.Count > 0 Then
                                            If Not oGlass.Questions.Item(strName2(i)).Answers.Item(strvalue2(i)) Is Nothing Then
                                                oGlass.Questions.Item(strName2(i)).CurrentAnswer = oGlass.Questions.Item(strName2(i)).Answers.Item(strvalue2(i))
                                            End If
                                        End If
                                End Select
                            End If
                        End If
                    Next

                End If

            Next oGlass
        End If

        ' Set even when the rebuild was skipped, so later calls skip it until a glass again has an
        ' empty question list.
        m_Validate_Questions_Called = True

    End Sub

    ''' <summary>
    ''' Returns a value-type definition with its name, type and visibility set. Answers stays
    ''' Nothing until AddAnswerToQuestionStructure first adds to it, so numeric and text questions
    ''' with no answers get no answer list, and the conversion loop skips them.
    ''' </summary>
    Public Function CreateQuestionStructure(ByVal strName As String, _
                                            ByVal eQuestionType As QuestionTypes, _
                                            ByVal bVisible As Boolean) As GP25.QuestionStructure
        Dim TempQS As QuestionStructure

        TempQS.Name = strName
        TempQS.QuestionType = eQuestionType
        TempQS.Visible = bVisible

        CreateQuestionStructure = TempQS

    End Function

    ''' <summary>
    ''' Adds an answer with FloatValue 0, for answers that are named rather than numbered.
    ''' </summary>
    Private Sub AddAnswerToQuestionStructure(ByRef tempQts As GP25.QuestionStructure, _
                                             ByVal strName As String, _
                                             ByVal bVis As Boolean)
        AddAnswerToQuestionStructure(tempQts, strName, bVis, 0)
    End Sub

    ''' <summary>
    ''' The structure is passed ByRef, so the list created on the first call is stored in the
    ''' caller's variable rather than in a copy. Later copies of that structure, such as the one
    ''' added to alQTS, share the same answer list.
    ''' </summary>
    Private Sub AddAnswerToQuestionStructure(ByRef tempQts As GP25.QuestionStructure, _
                                             ByVal strName As String, _
                                             ByVal bVis As Boolean, _
                                             ByVal sFloatValue As Single)
        Dim oAnswerStruct As AnswerStructure

        ' The list is created here on first use, so only structures that receive at least one
        ' answer have one.
        If tempQts.Answers Is Nothing Then
            tempQts.Answers = New ArrayList
        End If

        oAnswerStruct.Name = strName
        oAnswerStruct.Visible = bVis
        oAnswerStruct.FloatValue = sFloatValue
        tempQts.Answers.Add(oAnswerStruct)
    End Sub

#End Region

End Class
