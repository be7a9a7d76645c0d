' Supplies the ladder-specific steps of a grille pattern: a layout pass over the pattern's glass,
' applying the ladder pattern, writing standard answers into a glass's questions, reading standard
' properties from window questions, counting lites and flagging whether a glass matches its
' standard. Every step reads a JoineryInfoLadder from GetJoineryTypeForPatternLadder, and its
' LadderType chooses the branch taken. Most steps that need standards take a
' StandardsPropertiesLadder, from GetStandardPatternPropertiesLadder or as a parameter. The
' questions SetPatternStandards answers (Number Wide, Number High, the Ladder Count questions,
' Horizontal Bars, Vertical Bars) are the ones CalcNumLites and ValidateConfigurationIsStandard
' later read back.
Option Strict Off
Imports System
Imports ZALDETIA.GrilleLibrary.GrilleTypes
Imports ZALDETIA.GrilleLibrary
Imports TormeVex
Imports TormeVex.Geometry
Imports TormeVex.Constants

Partial Public MustInherit Class LadderBasePattern
  Inherits PatternLibrary

#Region " Public Methods "

  ''' <summary>
  ''' Applies layout rules for this pattern
  ''' </summary>
  Public Overrides Sub ApplyLayoutForPattern()
    ' The base layout runs first, even when the guard below then exits.
    MyBase.ApplyLayoutForPattern()
    Dim bInGrillePattern As Boolean
    Dim JoineryI As JoineryInfoLadder = Nothing
    Dim oglass As Glass = Nothing

    ' Or binds tighter than OrElse, so the DisplayName read is reached only when the three earlier
    ' tests are all false, which means Grilleapp is known to be set there.
    If (Me.glass.Count = 0) Or (Me.grilleEngine Is Nothing) Or (Me.Grilleapp Is Nothing) OrElse Grilleapp.DisplayName = "None" Then
      Exit Sub
    End If

    JoineryI = Nothing
    bInGrillePattern = False
    ' Once the guard has passed, Grilleapp is set, glass is non-empty and the name is not "None",
    ' so the flag always ends True here.
    If (Not Me.Grilleapp Is Nothing) And Me.glass.Count > 0 Then
      If (Me.Grilleapp.DisplayName <> "None") Then
        bInGrillePattern = True
      End If
    End If

    If bInGrillePattern Then
      For Each oglass In Me.glass
        JoineryI = GetJoineryTypeForPatternLadder(oglass)
        ' Corner DLO is applied only when all three hold: the joinery enables it, the glass has a
        ' "Corner DLO" question, and that question's value is above zero.
        If JoineryI.ShowCornerDLO Then
          If Not IsNothing(oglass.Questions("Corner DLO")) Then
            If oglass.Questions("Corner DLO").CurrentFloatValue > 0 Then
              SetCornerDLO(oglass)
            End If
          End If
        End If

      Next
    End If

  End Sub

  ''' <summary>
  ''' Calls the function that applies the pattern.
  ''' Overridable because the grid pattern applies the pattern through the
  ''' main questions, but the other grill patterns apply afterwards
  ''' </summary>
  Public Overrides Sub ApplyGrillePattern(ByVal SourceGlass As WeltaRia.Glass)
    ' The base pattern is applied first, and the ladder pattern is then laid over the same glass.
    MyBase.ApplyGrillePattern(SourceGlass)

    Dim bInGrillePattern As Boolean
    bInGrillePattern = False
    ' And does not short-circuit, so glass.Count is read even when Grilleapp is Nothing;
    ' DisplayName is read only inside the nested If.
    If (Not Me.Grilleapp Is Nothing) And Me.glass.Count > 0 Then
      If (Me.Grilleapp.DisplayName <> "None") Then
        bInGrillePattern = True
      End If
    End If
    If bInGrillePattern Then
      ApplyLadderPattern(SourceGlass)
    End If

  End Sub

  ''' <summary>
  ''' Sets the standard values for the pattern questions.  This is for when a new configuration is loading
  ''' and should be set up to follow standard directives.
  ''' </summary>
  Public Overrides Sub SetPatternStandards(ByVal SourceGlass As WeltaRia.Glass)
    If Not SourceGlass Is Nothing Then
      Dim JoineryI As JoineryInfoLadder = GetJoineryTypeForPatternLadder(SourceGlass)
      Dim stdPatternProp As StandardsPropertiesLadder = GetStandardPatternPropertiesLadder(SourceGlass)
      If Not stdPatternProp Is Nothing Then
        ' Answers are written only when standards exist and the current answer is the typical one.
        If stdPatternProp.IsCurrentAnswerTypical Then
          'special for New England and Prairie
          Dim oQtype As Question
          oQtype = SourceGlass.Questions("Grille Division Type")
          If Not IsNothing(oQtype) Then
            ' A division type whose answer contains "Perim" (case-insensitive) takes its bars from
            ' words in the question's DisplayName, and the first match wins in the order Lower,
            ' Upper, Left, Right, Center. For example, a name containing both "Upper" and "Left"
            ' gives Left & Right with Top Only.
            If InStr(oQtype.CurrentStringValue, "Perim", CompareMethod.Text) > 0 Then
              If InStr(oQtype.DisplayName, "Lower", CompareMethod.Text) > 0 Then
                SourceGlass.Questions("Vertical Bars").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Vertical Bars").Answers("Left & Right"), AnsweredBy.EnumValue)

                SourceGlass.Questions("Horizontal Bars").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Horizontal Bars").Answers("Bottom Only"), AnsweredBy.EnumValue)
              ElseIf InStr(oQtype.DisplayName, "Upper", CompareMethod.Text) > 0 Then
                SourceGlass.Questions("Vertical Bars").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Vertical Bars").Answers("Left & Right"), AnsweredBy.EnumValue)
                SourceGlass.Questions("Horizontal Bars").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Horizontal Bars").Answers("Top Only"), AnsweredBy.EnumValue)
              ElseIf InStr(oQtype.DisplayName, "Left", CompareMethod.Text) > 0 Then
                SourceGlass.Questions("Vertical Bars").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Vertical Bars").Answers("Left Only"), AnsweredBy.EnumValue)
                SourceGlass.Questions("Horizontal Bars").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Horizontal Bars").Answers("Top & Bottom"), AnsweredBy.EnumValue)
              ElseIf InStr(oQtype.DisplayName, "Right", CompareMethod.Text) > 0 Then
                SourceGlass.Questions("Vertical Bars").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Vertical Bars").Answers("Right Only"), AnsweredBy.EnumValue)
                SourceGlass.Questions("Horizontal Bars").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Horizontal Bars").Answers("Top & Bottom"), AnsweredBy.EnumValue)
              ElseIf InStr(oQtype.DisplayName, "Center", CompareMethod.Text) > 0 Then ' Centered on both dimensions
                SourceGlass.Questions("Vertical Bars").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Vertical Bars").Answers("None"), AnsweredBy.EnumValue)
                SourceGlass.Questions("Horizontal Bars").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Horizontal Bars").Answers("Top & Bottom"), AnsweredBy.EnumValue)
              Else
                SourceGlass.Questions("Vertical Bars").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Vertical Bars").Answers("Left & Right"), AnsweredBy.EnumValue)
                SourceGlass.Questions("Horizontal Bars").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Horizontal Bars").Answers("Top & Bottom"), AnsweredBy.EnumValue)
              End If
            Else
              ' When the standard bar string is not among this question's answers, Top & Bottom is
              ' used instead, and Vertical Bars falls back to Left & Right in the same way.
              If (SourceGlass.Questions("Horizontal Bars").Answers(stdPatternProp.strHorizontalBars) Is Nothing) Then
                SourceGlass.Questions("Horizontal Bars").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Horizontal Bars").Answers("Top & Bottom"), AnsweredBy.EnumValue)
              Else
                SourceGlass.Questions("Horizontal Bars").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Horizontal Bars").Answers(stdPatternProp.strHorizontalBars), AnsweredBy.EnumValue)
              End If
              If (SourceGlass.Questions("Vertical Bars").Answers(stdPatternProp.strVerticalBars) Is Nothing) Then
                SourceGlass.Questions("Vertical Bars").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Vertical Bars").Answers("Left & Right"), AnsweredBy.EnumValue)
              Else
                SourceGlass.Questions("Vertical Bars").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Vertical Bars").Answers(stdPatternProp.strVerticalBars), AnsweredBy.EnumValue)
              End If
            End If
          End If

          Dim oAnswer As WeltaRia.Answer
          ' The first answer whose numeric value equals the standard count is chosen. When none
          ' matches, the current answer is left as it was.
          For Each oAnswer In SourceGlass.Questions("Ladder Count").Answers
            If oAnswer.FloatValue = stdPatternProp.LadderCount.LadderCount Then
              SourceGlass.Questions("Ladder Count").SetCurrentAnswerAndAnsweredBy(oAnswer, AnsweredBy.EnumValue)
              Exit For
            End If
          Next
          'Sets every ladder piece count.
          Dim enumSides As Integer
          Dim iCurrent As Integer
          ' Index 0 to 3 maps to Head, Sill, Right and Left, and each side gets the first answer
          ' that equals its standard count.
          For enumSides = 0 To 3
            If enumSides = 0 Then oQtype = SourceGlass.Questions("Ladder Count Head") : iCurrent = stdPatternProp.LadderCount.Head
            If enumSides = 1 Then oQtype = SourceGlass.Questions("Ladder Count Sill") : iCurrent = stdPatternProp.LadderCount.Sill
            If enumSides = 2 Then oQtype = SourceGlass.Questions("Ladder Count Right") : iCurrent = stdPatternProp.LadderCount.RightSide
            If enumSides = 3 Then oQtype = SourceGlass.Questions("Ladder Count Left") : iCurrent = stdPatternProp.LadderCount.LeftSide
            For Each oAnswer In oQtype.Answers
              If oAnswer.FloatValue = iCurrent Then
                oQtype.SetCurrentAnswerAndAnsweredBy(oAnswer, AnsweredBy.EnumValue)
                Exit For
              End If
            Next

          Next
          oQtype = SourceGlass.Questions("Number Wide")
          ' Answers are looked up by the text of the number, so a standard NumberWide of 3 selects
          ' the answer keyed "3".
          oAnswer = oQtype.Answers.Item(CStr(stdPatternProp.NumberWide))
          oQtype.SetCurrentAnswerAndAnsweredBy(oAnswer, AnsweredBy.EnumValue)

          oQtype = SourceGlass.Questions("Number High")
          oAnswer = oQtype.Answers.Item(CStr(stdPatternProp.NumberHigh))
          oQtype.SetCurrentAnswerAndAnsweredBy(oAnswer, AnsweredBy.EnumValue)

          ' And binds tighter than Or, so spacing is set for (TopOnly, BottomOnly or NewEngland)
          ' with a Prairie division, and also for BottomOnly with any division.
          If (JoineryI.LadderType = LadderType.TopOnly Or JoineryI.LadderType = LadderType.BottomOnly Or JoineryI.LadderType = LadderType.NewEngland) And JoineryI.IsDivisionTypePrairie Or JoineryI.LadderType = LadderType.BottomOnly Then
            SourceGlass.Questions("Grille Bar Spacing").SetCurrentFloatValueAndAnsweredBy(stdPatternProp.Prairie_Craftsman_Size, AnsweredBy.EnumValue)
          End If
          ' Checkrail spacing is set only for Prairie divisions whose ladder type is
          ' UpperSashPrairie or LowerSashPrairie.
          If JoineryI.IsDivisionTypePrairie Then
            Select Case JoineryI.LadderType
              Case LadderType.UpperSashPrairie, LadderType.LowerSashPrairie
                SourceGlass.Questions("Checkrail Spacing").SetCurrentFloatValueAndAnsweredBy(stdPatternProp.StandardCheckrailSpace, AnsweredBy.EnumValue)
            End Select
          End If
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Sets pattern level numeric value based on JoineryInfoClass values.  Will skip any properties that 
  ''' are a value less than 0.
  ''' </summary>
  Public Overrides Sub AfterGetStandardPatternProperties(ByVal SourceGlass As WeltaRia.Glass, ByRef oStandardProperties As BasePatternLibrary.StandardsProperties)

    MyBase.AfterGetStandardPatternProperties(SourceGlass, oStandardProperties)
    Dim JoineryI As JoineryInfoLadder = GetJoineryTypeForPatternLadder(SourceGlass)
    ' DirectCast requires the properties to be a StandardsPropertiesLadder; any other type throws.
    Dim stdPatternProp As StandardsPropertiesLadder = DirectCast(oStandardProperties, StandardsPropertiesLadder)
    ' The joinery size fills in only when the standard has no positive size, so a positive
    ' standard size always wins.
    If JoineryI.Prairie_Craftsman_Size > 0.0 AndAlso stdPatternProp.Prairie_Craftsman_Size <= 0.0F Then
      stdPatternProp.Prairie_Craftsman_Size = JoineryI.Prairie_Craftsman_Size
    End If
    ' TopOnly and BottomOnly replace whatever bar options were set before, with one horizontal
    ' side and no verticals.
    If JoineryI.LadderType = LadderType.TopOnly Then
      stdPatternProp.HorizontalBars = HorizontalBarOptions.Top_Only
      stdPatternProp.VerticalBars = VerticalBarOptions.None
    ElseIf JoineryI.LadderType = LadderType.BottomOnly Then
      stdPatternProp.HorizontalBars = HorizontalBarOptions.Bottom_Only
      stdPatternProp.VerticalBars = VerticalBarOptions.None
    End If
  End Sub

  Public Overrides Function PopulateStandardPropertiesFromQA(ByVal SourceGlass As WeltaRia.Glass, ByVal oGlassSubunit As WeltaRia.AWindow, ByVal oStandardProperties As BasePatternLibrary.StandardsProperties) As Boolean
    Dim bReturn As Boolean = False
    ' The base result decides whether the bar options below are read at all.
    bReturn = MyBase.PopulateStandardPropertiesFromQA(SourceGlass, oGlassSubunit, oStandardProperties)
    Dim oQuestion As Question = Nothing
    Dim stdProp As StandardsPropertiesLadder = TryCast(oStandardProperties, LadderBasePattern.StandardsPropertiesLadder)
    If Not oGlassSubunit Is Nothing Then
      ' Bar spacing is read whenever the window is present, even if the base call returned False.
      oQuestion = oGlassSubunit.QuestionGroups.FindQuestion("Standard Grille Bar Spacing")
      If Not oQuestion Is Nothing Then
        ' Single.TryParse writes 0 into the size when the text does not parse.
        Single.TryParse(GrillePatternHelperFunctions.GetQuestionNumericValue(oQuestion).ToString(), stdProp.Prairie_Craftsman_Size)
      End If
      If bReturn Then
        oQuestion = oGlassSubunit.QuestionGroups.FindQuestion("Standard Grille Horizontal Bars")
        If (Not oQuestion Is Nothing) Then
          ' The backend name must exactly match a defined enum member name. When it does not, the
          ' result becomes False and the vertical check below is skipped. When the question is
          ' absent, the result is unchanged.
          If System.Enum.IsDefined(GetType(HorizontalBarOptions), oQuestion.CurrentAnswerBackendName) Then
            stdProp.HorizontalBars = CType(System.Enum.Parse(GetType(HorizontalBarOptions), oQuestion.CurrentAnswerBackendName), HorizontalBarOptions)
            bReturn = bReturn And True
          Else
            bReturn = False
          End If
        End If
      End If
      If bReturn Then
        oQuestion = oGlassSubunit.QuestionGroups.FindQuestion("Standard Grille Vertical Bars")
        If (Not oQuestion Is Nothing) Then
          If System.Enum.IsDefined(GetType(VerticalBarOptions), oQuestion.CurrentAnswerBackendName) Then
            stdProp.VerticalBars = CType(System.Enum.Parse(GetType(VerticalBarOptions), oQuestion.CurrentAnswerBackendName), VerticalBarOptions)
            bReturn = bReturn And True
          Else
            bReturn = False
          End If
        End If
      End If
    End If
    ' With no window subunit, the base result comes back as it is.
    Return bReturn
  End Function
  ''' <summary>
  ''' This code is default_copied into each pattern, just the pattern code changes
  ''' </summary>
  ''' <param name="oglass"></param>
  Public Overrides Sub CalcNumLites(ByVal oglass As WeltaRia.Glass)

    Dim numRows As Single
    Dim numCol As Single
    Dim leftnum As Single
    Dim rightnum As Single
    Dim topnum As Single
    Dim bottomnum As Single
    Dim rectnum As Single
    ' The ladder counts are read from the glass's questions into this holder.
    Dim ladderObj As LadderBasePattern.LadderSegs = New LadderBasePattern.LadderSegs
    Dim JoineryI As JoineryInfoLadder = GetJoineryTypeForPatternLadder(oglass)

    ladderObj.LadderCount = CType(oglass.Questions("Ladder Count").CurrentFloatValue, Integer)
    ' And binds tighter than Or here. The override therefore applies to Prairie divisions with
    ' TopOnly, NewEngland or BottomOnly, and to UpperSashPrairie, LowerSashPrairie and BottomOnly
    ' with any division. In those cases the count is one less than Number High.
    If JoineryI.IsDivisionTypePrairie And (JoineryI.LadderType = LadderType.TopOnly Or JoineryI.LadderType = LadderType.NewEngland Or JoineryI.LadderType = LadderType.BottomOnly) _
    Or JoineryI.LadderType = LadderType.UpperSashPrairie Or JoineryI.LadderType = LadderType.BottomOnly Or JoineryI.LadderType = LadderType.LowerSashPrairie Then

        ladderObj.LadderCount = CType(oglass.Questions("Number High").CurrentFloatValue - 1, Integer)
    End If
    topnum = 0.0
    bottomnum = 0.0
    rightnum = 0.0
    leftnum = 0.0
    If Not IsNothing(oglass.Questions("Number of Radius Lites")) Then
      ' Radius lites are always reset to zero, and only the rectangle count below is calculated.
      oglass.Questions("Number of Radius Lites").SetCurrentFloatValueAndAnsweredBy(0.0, AnsweredBy.EnumValue)

    End If

    ' Frank uses fixed counts. With both Full questions "Yes", the parts are 7, 5, 2 and 2, so
    ' topnum becomes 7+5+2+2-1 = 15 and the final count is 15+1 = 16. With neither, the count is
    ' 7+4+1+1-1+1 = 13.
    If JoineryI.LadderType = LadderType.Frank Then
      topnum = 7.0
      bottomnum = 4.0
      leftnum = 1.0
      rightnum = 1.0
      If Not IsNothing(oglass.Questions("Full Vertical Bar")) Then
        If oglass.Questions("Full Vertical Bar").CurrentStringValue = "Yes" Then bottomnum = bottomnum + 1
      End If
      If Not IsNothing(oglass.Questions("Full Horizontal Bar")) Then
        If oglass.Questions("Full Horizontal Bar").CurrentStringValue = "Yes" Then
          leftnum = leftnum + 1
          rightnum = rightnum + 1
        End If
      End If

      ' All Frank pieces are folded into topnum, and the other sides are cleared so the shared sum
      ' below counts them only once.
      topnum = topnum + bottomnum + leftnum + rightnum - 1
      bottomnum = 0
      leftnum = 0
      rightnum = 0
    Else
      numCol = CInt(oglass.Questions("Number Wide").CurrentFloatValue)
      numRows = CInt(oglass.Questions("Number High").CurrentFloatValue)
      ladderObj.Head = CType(oglass.Questions("Ladder Count Head").CurrentFloatValue, Integer)
      ladderObj.Sill = CType(oglass.Questions("Ladder Count Sill").CurrentFloatValue, Integer)
      ladderObj.LeftSide = CType(oglass.Questions("Ladder Count Left").CurrentFloatValue, Integer)
      ladderObj.RightSide = CType(oglass.Questions("Ladder Count Right").CurrentFloatValue, Integer)
      ' An Outside reference adds one to the count, so Number Wide 3 becomes 4 columns.
      If JoineryI.NumberWideReference = WideHighReference.Outside Then
        numCol = numCol + 1
      End If
      If JoineryI.NumberHighReference = WideHighReference.Outside Then
        numRows = numRows + 1
      End If
      ' No CompareMethod is passed to these InStr calls, so the module's Option Compare setting
      ' decides whether "Top", "Bottom", "Left" and "Right" must match case.
      If InStr(oglass.Questions("Horizontal Bars").CurrentStringValue, "Top") > 0 Then
        topnum = numCol * ladderObj.Head
      End If
      If InStr(oglass.Questions("Horizontal Bars").CurrentStringValue, "Bottom") > 0 Then
        bottomnum = numCol * ladderObj.Sill
      End If
      If InStr(oglass.Questions("Vertical Bars").CurrentStringValue, "Left") > 0 Then
        ' Take 4 rows, Head 1, Sill 1, LeftSide 1, with both Top and Bottom present. The side
        ' count is 4 minus 1 squared for the head corner minus 1 squared for the sill corner,
        ' which gives 2.
        leftnum = numRows * ladderObj.LeftSide
        If JoineryI.LadderType <> LadderType.Empress Then
          If InStr(oglass.Questions("Horizontal Bars").CurrentStringValue, "Top") > 0 Then
            leftnum = leftnum - (Math.Pow(ladderObj.Head, 2))
          End If
          If InStr(oglass.Questions("Horizontal Bars").CurrentStringValue, "Bottom") > 0 Then
            leftnum = leftnum - (Math.Pow(ladderObj.Sill, 2))
          End If
        Else
          ' For Empress, the overlap removed is Head times LeftSide instead of the square. With
          ' Head 2 and LeftSide 3 that removes 6, where the square would remove 4.
          If InStr(oglass.Questions("Horizontal Bars").CurrentStringValue, "Top") > 0 Then
            leftnum = leftnum - (ladderObj.Head * ladderObj.LeftSide)
          End If
          If InStr(oglass.Questions("Horizontal Bars").CurrentStringValue, "Bottom") > 0 Then
            leftnum = leftnum - (ladderObj.Sill * ladderObj.LeftSide)
          End If
        End If
      End If
      If InStr(oglass.Questions("Vertical Bars").CurrentStringValue, "Right") > 0 Then
        rightnum = numRows * ladderObj.RightSide
        If JoineryI.LadderType <> LadderType.Empress Then
          If InStr(oglass.Questions("Horizontal Bars").CurrentStringValue, "Top") > 0 Then
            rightnum = rightnum - (Math.Pow(ladderObj.Head, 2))
          End If
          If InStr(oglass.Questions("Horizontal Bars").CurrentStringValue, "Bottom") > 0 Then
            rightnum = rightnum - (Math.Pow(ladderObj.Sill, 2))
          End If
        Else
          If InStr(oglass.Questions("Horizontal Bars").CurrentStringValue, "Top") > 0 Then
            rightnum = rightnum - (ladderObj.Head * ladderObj.RightSide)
          End If
          If InStr(oglass.Questions("Horizontal Bars").CurrentStringValue, "Bottom") > 0 Then
            rightnum = rightnum - (ladderObj.Sill * ladderObj.RightSide)
          End If
        End If

      End If
    End If

    ' For NewEngland the sides are summed without the extra 1. The lower grid is added only when
    ' both Lower questions exist and are visible, or when AllDOsSame is set. If the Lower
    ' questions exist but neither condition holds, the total is replaced by columns times rows.
    If JoineryI.LadderType = LadderType.NewEngland Then

      rectnum = bottomnum + leftnum + rightnum + topnum
      If IsNothing(oglass.Questions("Lower Number Wide")) = False AndAlso IsNothing(oglass.Questions("Lower Number High")) = False Then
        If (oglass.Questions("Lower Number Wide").Visible AndAlso
            oglass.Questions("Lower Number High").Visible) OrElse
          JoineryI.AllDOsSame Then
          rectnum = rectnum + oglass.Questions("Lower Number Wide").CurrentFloatValue * oglass.Questions("Lower Number High").CurrentFloatValue
        Else
          rectnum = numCol * numRows
        End If

      Else
        rectnum = numCol * numRows 'standard new england.
      End If

    Else

      ' Here the pieces are summed plus one. For example, 3 columns, 4 rows and all counts 1 with
      ' bars on every side give 3+3+2+2+1 = 11.
      rectnum = bottomnum + leftnum + rightnum + topnum + 1

    End If

    Select Case JoineryI.LadderType
      Case LadderType.Inverted
        ' Inverted has one fewer lite than the shared formula gives.
        rectnum = rectnum - 1
    End Select

    Dim onumq As Question = oglass.Questions("Grille Division Type")
    If Not onumq Is Nothing Then
      If onumq.CurrentAnswer IsNot Nothing Then
        ' A division type whose backend name is "None" forces the count to zero, whatever was
        ' calculated above.
        If onumq.CurrentAnswer.BackendName = "None" Then
          rectnum = 0
        End If
      End If
    End If

    If Not IsNothing(oglass.Questions("Number of Lites")) Then
      ' The same count is written to both lite questions, each only if it exists on the glass.
      oglass.Questions("Number of Lites").SetCurrentFloatValueAndAnsweredBy(rectnum, AnsweredBy.EnumValue)
    End If
    If Not IsNothing(oglass.Questions("Number of Rectangle Lites")) Then
      oglass.Questions("Number of Rectangle Lites").SetCurrentFloatValueAndAnsweredBy(rectnum, AnsweredBy.EnumValue)
    End If
  End Sub

  ''' <summary>
  ''' Checks to see if the Grille Options are using standard Pattern configuration
  ''' </summary>
  Public Overrides Sub ValidateConfigurationIsStandard(ByVal SourceGlass As WeltaRia.Glass)
    MyBase.ValidateConfigurationIsStandard(SourceGlass)

    Dim bNumberWideIsStd As Boolean = False
    Dim bNumberHighIsStd As Boolean = False
    Dim bIsStandard As Boolean = False
    Dim oQ As Question = Nothing
    Dim iIndex As Integer = 0
    Dim JoineryI As JoineryInfoLadder = GetJoineryTypeForPatternLadder(SourceGlass)
    bIsStandard = True
    ' With no standards, both Number flags stay False, so the glass is marked "No".
    Dim stdPatternProp As StandardsPropertiesLadder = GetStandardPatternPropertiesLadder(SourceGlass)
    If Not stdPatternProp Is Nothing Then
      Select Case JoineryI.LadderType
        ' NewEngland checks width and height counts on their own, and checks each bar question
        ' only while it is visible.
        Case LadderType.NewEngland
          If stdPatternProp.NumberWide = SourceGlass.Questions("Number Wide").CurrentFloatValue Then
            bNumberWideIsStd = True
          End If
          If stdPatternProp.NumberHigh = SourceGlass.Questions("Number High").CurrentFloatValue Then
            bNumberHighIsStd = True
          End If
          oQ = SourceGlass.Questions("Vertical Bars")
          If Not oQ Is Nothing Then
            If oQ.Visible Then
              If stdPatternProp.strVerticalBars <> oQ.CurrentStringValue Then
                bIsStandard = False
              End If
            End If
          End If
          oQ = SourceGlass.Questions("Horizontal Bars")
          If Not oQ Is Nothing Then
            If (oQ.Visible) Then
              If stdPatternProp.strHorizontalBars <> oQ.CurrentStringValue Then
                bIsStandard = False
              End If
            End If
          End If
        Case Else
          ' Other types treat a width as standard only if the vertical bars also match, and a
          ' height only if the horizontal bars also match.
          If stdPatternProp.NumberWide = SourceGlass.Questions("Number Wide").CurrentFloatValue _
AndAlso stdPatternProp.strVerticalBars = SourceGlass.Questions("Vertical Bars").CurrentStringValue Then
            bNumberWideIsStd = True
          End If
          If stdPatternProp.NumberHigh = SourceGlass.Questions("Number High").CurrentFloatValue _
         AndAlso stdPatternProp.strHorizontalBars = SourceGlass.Questions("Horizontal Bars").CurrentStringValue Then
            bNumberHighIsStd = True
          End If
      End Select


      oQ = SourceGlass.Questions("Grille Bar Spacing")
      Dim oglassf As Glass
      If Not oQ Is Nothing Then
        ' When the source question is hidden and AllDOsSame is set, the first visible question on
        ' any glass is used. If none is visible, oQ ends as the last glass's question, which is
        ' still hidden, so the check below is skipped.
        If Not (oQ.Visible) AndAlso JoineryI.AllDOsSame Then ' If the question is not visible, then it should be assumed that the same ladder quantity was used for all the DOs until it is proven otherwise
          ' DirectCast requires this instance to be a clsGrillePattern.
          For Each oglassf In DirectCast(Me, clsGrillePattern).glass
            oQ = oglassf.Questions("Grille Bar Spacing")
            If (Not oQ Is Nothing) AndAlso (oQ.Visible) Then
              Exit For
            End If
          Next
        End If
      End If

      If Not oQ Is Nothing Then
        ' The tolerance is 1/128 = 0.0078125, so 2.005 against a standard of 2 still counts as
        ' standard.
        If (oQ.Visible AndAlso Math.Abs(oQ.CurrentFloatValue - stdPatternProp.Prairie_Craftsman_Size) > (1 / 128)) Then
          bIsStandard = False
        End If
      End If
      oQ = SourceGlass.Questions("Horizontal Bars")
      If Not oQ Is Nothing Then
        ' This uses the same fallback to another glass's visible question as the bar spacing check
        ' above.
        If (Not (oQ.Visible) AndAlso JoineryI.AllDOsSame) Then ' If the question is not visible, then it should be assumed that the same ladder quantity was used for all the DOs until it is proven otherwise
          For Each oglassf In DirectCast(Me, clsGrillePattern).glass
            oQ = oglassf.Questions("Horizontal Bars")
            If Not oQ Is Nothing Then
              If oQ.Visible Then
                Exit For
              End If
            End If
          Next
        End If
      End If
      If Not oQ Is Nothing Then
        If oQ.Visible AndAlso oQ.CurrentStringValue <> stdPatternProp.strHorizontalBars Then
          bIsStandard = False
        End If
      End If
      oQ = SourceGlass.Questions("Vertical Bars")
      If Not oQ Is Nothing Then
        If (Not (oQ.Visible) AndAlso JoineryI.AllDOsSame) Then ' If the question is not visible, then it should be assumed that the same ladder quantity was used for all the DOs until it is proven otherwise
          For Each oglassf In DirectCast(Me, clsGrillePattern).glass
            oQ = oglassf.Questions("Vertical Bars")
            If Not oQ Is Nothing Then
              If oQ.Visible Then
                Exit For
              End If
            End If
          Next

        End If
      End If
      If Not oQ Is Nothing Then
        If oQ.Visible AndAlso oQ.CurrentStringValue <> stdPatternProp.strVerticalBars Then
          bIsStandard = False
        End If
      End If
      ' The total ladder count is compared for every ladder type, not only Empress.
      If stdPatternProp.LadderCount.LadderCount <> SourceGlass.Questions("Ladder Count").CurrentFloatValue Then
        bIsStandard = False
      End If
      Select Case JoineryI.LadderType
        ' Only Empress also requires each side's ladder count to match its standard.
        Case LadderType.Empress
          Dim ladderObj As LadderBasePattern.LadderSegs = New LadderBasePattern.LadderSegs
          ladderObj.LadderCount = CType(SourceGlass.Questions("Ladder Count").CurrentFloatValue, Integer)
          ladderObj.Head = CType(SourceGlass.Questions("Ladder Count Head").CurrentFloatValue, Integer)
          ladderObj.Sill = CType(SourceGlass.Questions("Ladder Count Sill").CurrentFloatValue, Integer)
          ladderObj.LeftSide = CType(SourceGlass.Questions("Ladder Count Left").CurrentFloatValue, Integer)
          ladderObj.RightSide = CType(SourceGlass.Questions("Ladder Count Right").CurrentFloatValue, Integer)
          If ladderObj.LadderCount <> stdPatternProp.LadderCount.LadderCount Then
            bIsStandard = False
          End If
          If ladderObj.LeftSide <> stdPatternProp.LadderCount.LeftSide Then
            bIsStandard = False
          End If
          If ladderObj.RightSide <> stdPatternProp.LadderCount.RightSide Then
            bIsStandard = False
          End If
          If ladderObj.Sill <> stdPatternProp.LadderCount.Sill Then
            bIsStandard = False
          End If
          If ladderObj.Head <> stdPatternProp.LadderCount.Head Then
            bIsStandard = False
          End If
      End Select
    End If
    ' The result is "Yes" only when the width, height and all other checks pass.
    bIsStandard = bNumberHighIsStd And bNumberWideIsStd And bIsStandard
    If bIsStandard Then
      SourceGlass.Questions("Standard").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Standard").Answers("Yes"), AnsweredBy.EnumValue)
    Else
      SourceGlass.Questions("Standard").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Standard").Answers("No"), AnsweredBy.EnumValue)
    End If
  End Sub

  ''' <summary>
  '''  Returns Pattern level JoineryInfoClass define for each pattern
  ''' </summary>
  Public Overrides Function GetJoineryTypeClassForPattern() As BasePatternLibrary.JoineryInfo

    ' A new object is returned on each call, carrying only the Ladder joinery type.
    Dim JoineryI As JoineryInfoLadder = New JoineryInfoLadder
    JoineryI.PatternJoineryType = BasePatternLibrary.BasePatternTypes.Ladder
    Return JoineryI 'pass back only - the JoineryType already understood at this point.
  End Function

  ''' <summary>
  ''' Sets values on the joinery from standard pattern level properties.  
  ''' This is after the properties are retrieved, so won't over-write any existing
  ''' value.
  ''' </summary>
  Public Overrides Sub AfterSetJoineryTypeForPattern(ByVal SourceWindow As WeltaRia.AWindow, ByVal SourceGlass As WeltaRia.Glass, ByRef JoineryI As BasePatternLibrary.JoineryInfo)
    MyBase.AfterSetJoineryTypeForPattern(SourceWindow, SourceGlass, JoineryI)
    ' DirectCast requires the joinery passed in to be a JoineryInfoLadder.
    Dim JoineryI2 As JoineryInfoLadder = DirectCast(JoineryI, JoineryInfoLadder)
    ' A non-positive size defaults to half the glass height, so a glass 30 high gets 15. A
    ' positive size is kept.
    If JoineryI2.Prairie_Craftsman_Size <= 0 Then
      JoineryI2.Prairie_Craftsman_Size = (SourceGlass.Height / 2)
    End If
  End Sub

#End Region

End Class
