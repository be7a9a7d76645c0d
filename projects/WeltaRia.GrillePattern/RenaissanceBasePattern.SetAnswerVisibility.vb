' Recomputes which answers the grille pattern questions offer for a glass, from its shape, its
' joinery info and how many bars fit across its width and height. SetAnswerVisibility works
' through Pattern Configuration, Number Wide, Number High, Number Of Radius Bars and Number of
' Spokes in that order, since later bounds read the current values that earlier steps may have
' just reset. GetMaxNum turns a length into a bar count, and the overridable GetCompanyMaximums
' may supply caps. When a current answer falls outside its new range, it is moved to the nearest
' bound, flagged as answered by code.
Imports WeltaRia

Partial Public MustInherit Class RenaissanceBasePattern
    Inherits PatternLibrary

    ''' <summary>
    ''' Shows or hides answers on the glass's questions and clamps current answers into range. Each
    ''' numeric question gets a low bound from its configuration and shape and a high bound from the
    ''' space available. Answers outside that range are hidden, and values the user can no longer
    ''' pick are replaced. The questions are read by name, so they are expected on the glass under
    ''' exactly these keys.
    ''' </summary>
    Private Sub SetAnswerVisibility(ByVal oglass As Glass)
        Dim JInfo As JoineryInfoRenaissance = GetJoineryTypeForPatternRenaissance(oglass)
        Dim CurrentNumber As Integer

        Dim MaxNum As Single
        Dim MaxNum2 As Single

        Dim DONumWide As Single
        Dim DONumWide2 As Single
        Dim DONumHigh As Single
        Dim DONumHigh2 As Single
        Dim DONumHigh3 As Single
        Dim RadiusNumHigh As Single
        Dim RadiusNumHigh2 As Single

        Dim MinWidth As Single
        Dim MinHeight As Single
        Dim MaxRadiusBars As Single
        Dim MinInch As Single
        Dim LowSelectedValue As Single

        Dim UpdateQuestion As Question
        Dim oAnswer1 As Answer
        Dim oAnswer As Answer

        Dim i As Integer
        ' DirectCast needs this instance to really be a clsGrillePattern, or it throws. The same
        ' cast is used below for the window and the bar thickness.
        Dim MinDistance As Single = DirectCast(Me, clsGrillePattern).Grilleapp.MinDistance

        'radius bars
        Dim NegativeBars As Single

        ' The three values are passed by reference and start at zero. The base override leaves
        ' them at zero, so only a derived class can set company caps on wide count, high count and
        ' radius bars.
        GetCompanyMaximums(oGlass, MinWidth, MinHeight, MaxRadiusBars)

        JInfo = GetJoineryTypeForPatternRenaissance(oGlass)

        Select Case oGlass.GlassShape
            Case WindowTypes.TriRadialCar
            Case WindowTypes.HexaMeasureTopBottom
            Case WindowTypes.QuadRadialCar
            Case WindowTypes.RaisedArchRectCar
            Case WindowTypes.HexaRadialCar
            Case WindowTypes.OctaRadialCar
            Case WindowTypes.OctCamber8Car
            Case WindowTypes.SixRadialHeptaCar
            Case WindowTypes.OctCamber6Car
            Case WindowTypes.RoundLatticePickets6Car
            Case WindowTypes.PentRadialCar
            Case WindowTypes.RoundLatticePickets7Car
            Case WindowTypes.HexaFanCar
            Case WindowTypes.ArchedRadialArchaeologyCar
            Case WindowTypes.OctCamber4Car
        End Select
        ' Each configuration answer is first hidden, then shown only if the joinery info allows
        ' it. Ladder Prairie is always hidden here. A missing question or answer is skipped.
        UpdateQuestion = oGlass.Questions("Pattern Configuration")
        If Not IsNothing(UpdateQuestion) Then
            oAnswer = UpdateQuestion.Answers("Closed Hub")
            If Not (IsNothing(oAnswer)) Then
                oAnswer.Visible = False
                If JInfo.ClosedHubValid Then
                    oAnswer.Visible = True
                End If
            End If

            oAnswer = UpdateQuestion.Answers("Border")
            If Not (IsNothing(oAnswer)) Then
                oAnswer.Visible = False
                If JInfo.BorderValid Then
                    oAnswer.Visible = True
                End If
            End If

            oAnswer = UpdateQuestion.Answers("Top Horizontal Ladder")
            If Not (IsNothing(oAnswer)) Then
                oAnswer.Visible = False
                If JInfo.TopHorizontalLadderValid Then
                    oAnswer.Visible = True
                End If
            End If


            oAnswer = UpdateQuestion.Answers("Split Hub")
            If Not (IsNothing(oAnswer)) Then
                oAnswer.Visible = False
                If JInfo.SplitHubValid Then
                    oAnswer.Visible = True
                End If
            End If
            oAnswer = UpdateQuestion.Answers("Ladder Prairie")
            If Not (IsNothing(oAnswer)) Then
                oAnswer.Visible = False
            End If
        End If

        ''Set the low number in case it has been changed.

        UpdateQuestion = oGlass.Questions("Number Wide")

        ' Builds the lowest allowed Number Wide. Perimeter allows 1. Hub and Verticals End at
        ' Horizontal need 4, other configurations need 3. OctaRadialCar uses the radius bar count
        ' plus 2 instead, or 2 for the other configurations. This path reads Pattern Configuration
        ' with no Nothing check, so that question must exist for non-Perimeter shapes.
        Select Case oGlass.GlassShape
            Case WindowTypes.Perimeter
                LowSelectedValue = 1
            Case Else
                Select Case oGlass.Questions("Pattern Configuration").CurrentStringValue
                    Case "Verticals End at Horizontal"
                        LowSelectedValue = 4
                        Select Case oGlass.GlassShape
                            Case WindowTypes.OctaRadialCar
                                LowSelectedValue = oGlass.Questions("Number Of Radius Bars").CurrentFloatValue + 2
                        End Select
                    Case "Closed Hub", "Solid Hub", "Split Hub"
                        LowSelectedValue = 4
                        Select Case oGlass.GlassShape
                            Case WindowTypes.OctaRadialCar
                                LowSelectedValue = oGlass.Questions("Number Of Radius Bars").CurrentFloatValue + 2
                        End Select
                    Case Else
                        LowSelectedValue = 3
                        Select Case oGlass.GlassShape
                            Case WindowTypes.OctaRadialCar, WindowTypes.Perimeter
                                LowSelectedValue = 2
                        End Select
                End Select
        End Select
        ' Only a bound of exactly 3 is lowered, so two-wide joinery on a Standard layout allows 2.
        ' The High reference then takes one more off. For example, Standard with two-wide and High
        ' gives 3, then 2, then 1.
        If JInfo.TwoWideVisible And LowSelectedValue = 3 Then
            Select Case oGlass.GlassShape
                Case WindowTypes.OctaRadialCar
                Case Else
                    LowSelectedValue = LowSelectedValue - 1
            End Select
        End If
        If JInfo.WideHighReference = BasePatternLibrary.WideHighReference.High Then
            LowSelectedValue = LowSelectedValue - 1
        End If

        ' MinInch is a second floor, used to clamp MaxNum and to hide hub answers. It copies the
        ' bound after the High adjustment and is lowered again for High. For example, Closed Hub
        ' with High gives LowSelectedValue 3 and MinInch 2.
        MinInch = LowSelectedValue

        Select Case oGlass.GlassShape
            Case WindowTypes.OctaRadialCar
                MinInch = 2
        End Select

        If JInfo.WideHighReference = BasePatternLibrary.WideHighReference.High Then
            MinInch = MinInch - 1
        End If

        ' The Number Wide question must exist, since its Visible flag is read directly.
        If UpdateQuestion.Visible Then
            ' The width ceiling is the count of bars that fit across DOWidth with MinDistance
            ' spacing. A positive company value only lowers it.
            MaxNum = GetMaxNum(oGlass.DOWidth, MinDistance)

            If MinWidth > 0 And MaxNum > MinWidth Then
                MaxNum = MinWidth
            End If
            ' For hub layouts counted from the centre, the wide count is kept below the height's
            ' own count. For example, a width max of 9 and a height max of 7 gives 6.
            Select Case JInfo.HorizontalDivisionReference
                Case HorizontalDivisionReference.NumberHigh_At_Center
                    Select Case oGlass.Questions("Pattern Configuration").CurrentStringValue
                        Case "Closed Hub", "Solid Hub", "Split Hub"
                            MaxNum2 = GetMaxNum(oGlass.Height, MinDistance)
                            If MaxNum > MaxNum2 Then
                                MaxNum = MaxNum2 - 1
                            End If
                    End Select
            End Select

            If Not IsNothing(oGlass.Questions("Pattern Configuration")) Then
                Select Case oGlass.Questions("Pattern Configuration").CurrentStringValue
                    ' Border always allows up to 4 wide, replacing the computed ceiling.
                    Case "Border"
                        MaxNum = 4
                End Select
            End If

            ' The ceiling is raised to MinInch so the visible range has at least its lower end.
            If MaxNum < MinInch Then
                MaxNum = MinInch
            End If
            If MaxNum > 0 Then
                ' Unanswered is left alone. Any other answer outside LowSelectedValue..MaxNum is
                ' hidden. If it is the current one, the question moves to the answer keyed by the
                ' bound's text, such as "6". QuestionChangeLogic and DefaultNumSpokes are then
                ' rerun with that count, so dependent questions follow.
                For Each oAnswer In UpdateQuestion.Answers
                    If oAnswer.BackendName <> "Unanswered" Then
                        If oAnswer.FloatValue > MaxNum Then
                            oAnswer.Visible = False
                            If UpdateQuestion.CurrentFloatValue = oAnswer.FloatValue Then
                                UpdateQuestion.SetCurrentAnswerAndAnsweredBy(UpdateQuestion.Answers(CStr(MaxNum)), AnsweredBy.Code)
                                QuestionChangeLogic(UpdateQuestion, UpdateQuestion)
                                DefaultNumSpokes(oGlass, CInt(MaxNum))
                            End If
                        ElseIf oAnswer.FloatValue < LowSelectedValue Then
                            oAnswer.Visible = False
                            If UpdateQuestion.CurrentFloatValue = oAnswer.FloatValue Then
                                UpdateQuestion.SetCurrentAnswerAndAnsweredBy(UpdateQuestion.Answers(CStr(LowSelectedValue)), AnsweredBy.Code)
                                QuestionChangeLogic(UpdateQuestion, UpdateQuestion)
                                DefaultNumSpokes(oGlass, CInt(LowSelectedValue))
                            End If
                        Else
                            oAnswer.Visible = True
                            ' In-range hub answers must also match the parity of the reference.
                            ' Low keeps even counts, so 5 is hidden. High keeps odd counts, since
                            ' (v+1)/2 is whole only for odd v, so 4 is hidden. Values under
                            ' MinInch are hidden too. This test keys on the window's type, not the
                            ' glass shape.
                            Select Case oGlass.Questions("Pattern Configuration").CurrentStringValue
                                Case "Closed Hub", "Solid Hub", "Split Hub"
                                    Select Case DirectCast(Me, clsGrillePattern).window.WindowType
                                        Case WindowTypes.OctaRadialCar
                                            If oAnswer.FloatValue < MinInch Then
                                                oAnswer.Visible = False
                                            End If
                                        Case Else
                                            If oAnswer.FloatValue / 2 <> CInt(oAnswer.FloatValue / 2) And JInfo.WideHighReference = BasePatternLibrary.WideHighReference.Low Then
                                                oAnswer.Visible = False
                                            ElseIf (oAnswer.FloatValue + 1) / 2 <> CInt((oAnswer.FloatValue + 1) / 2) And JInfo.WideHighReference = BasePatternLibrary.WideHighReference.High Then
                                                oAnswer.Visible = False
                                            ElseIf oAnswer.FloatValue < MinInch Then
                                                oAnswer.Visible = False
                                            End If
                                    End Select
                            End Select
                        End If
                    End If
                Next oAnswer
            End If
        End If

        ' Number High follows the same pattern, but only when the question is visible. The bound
        ' is reset to 0, so configurations not listed, such as Solid Hub, start from 0.
        UpdateQuestion = oGlass.Questions("Number High")

        If UpdateQuestion.Visible Then
            LowSelectedValue = 0
            Select Case oGlass.GlassShape
                Case WindowTypes.Perimeter
                    LowSelectedValue = 1
                Case Else
                    Select Case oGlass.Questions("Pattern Configuration").CurrentStringValue
                        Case "Verticals End at Horizontal"
                            LowSelectedValue = 3
                            Select Case JInfo.HorizontalDivisionReference
                                Case HorizontalDivisionReference.NumberHigh_At_Center
                                    LowSelectedValue = oGlass.Questions("Number Of Radius Bars").CurrentFloatValue + 2
                            End Select
                        Case "Standard", "Ladder", "Border", "Ladder Prairie"
                            LowSelectedValue = 2
                        Case "Top Horizontal Ladder"
                            LowSelectedValue = 4
                        Case "Closed Hub", "Split Hub"
                            LowSelectedValue = 2
                            Select Case JInfo.HorizontalDivisionReference
                                Case HorizontalDivisionReference.NumberHigh_At_Center
                                    LowSelectedValue = oGlass.Questions("Number Of Radius Bars").CurrentFloatValue + 1
                            End Select
                    End Select
                    ' The bound is lowered by 1 for NumberHigh_At_Side and by 2 for
                    ' NumberHighByRectangle. For example, Standard by rectangle gives 2 - 2 = 0,
                    ' and 1 below that again under the High reference.
                    Select Case JInfo.HorizontalDivisionReference
                        Case HorizontalDivisionReference.NumberHigh_At_Center
                        Case HorizontalDivisionReference.NumberHigh_At_Side
                            LowSelectedValue = LowSelectedValue - 1
                        Case HorizontalDivisionReference.NumberHighByRectangle
                            LowSelectedValue = LowSelectedValue - 2
                    End Select
            End Select
            If JInfo.WideHighReference = BasePatternLibrary.WideHighReference.High Then
                LowSelectedValue = LowSelectedValue - 1
            End If
            ' With equal division from the centre, the available height is DONumHigh after
            ' GetDOHeight. Otherwise it comes from the window's BottomtoAccessory dimension, for
            ' the listed shapes only. Any other shape, or a missing dimension, leaves 0, and the
            ' Number High filtering below is skipped.
            If JInfo.HorizontalDivisionType = HorizontalDivisionType.EqualDivisionfromCenter Then
                GetDOHeight(oGlass, DirectCast(Me, clsGrillePattern).window, DONumHigh2, DONumHigh, JInfo)
                DONumHigh3 = DONumHigh
            Else
                If Not IsNothing(DirectCast(Me, clsGrillePattern).window.Dimensions.FindByType(MeasurementTypes.BottomtoAccessory)) Then
                    Select Case oGlass.GlassShape
                        Case WindowTypes.PentRadialCar
                            DONumHigh3 = DirectCast(Me, clsGrillePattern).window.Dimensions.FindByType(MeasurementTypes.BottomtoAccessory).Value
                        Case WindowTypes.Perimeter, WindowTypes.HexaRadialCar
                            DONumHigh3 = DirectCast(Me, clsGrillePattern).window.Dimensions.FindByType(MeasurementTypes.BottomtoAccessory).Value
                        Case WindowTypes.NoneditedFanFrontCar
                            DONumHigh3 = DirectCast(Me, clsGrillePattern).window.Dimensions.FindByType(MeasurementTypes.BottomtoAccessory).Value
                        Case WindowTypes.QuadRadialCar
                            DONumHigh3 = DirectCast(Me, clsGrillePattern).window.Dimensions.FindByType(MeasurementTypes.BottomtoAccessory).Value
                        Case WindowTypes.HexaFanCar
                            DONumHigh3 = DirectCast(Me, clsGrillePattern).window.Dimensions.FindByType(MeasurementTypes.BottomtoAccessory).Value
                        Case WindowTypes.OctaRadialCar
                            DONumHigh3 = DirectCast(Me, clsGrillePattern).window.Dimensions.FindByType(MeasurementTypes.BottomtoAccessory).Value
                        Case WindowTypes.RaisedArchRectCar
                            DONumHigh3 = DirectCast(Me, clsGrillePattern).window.Dimensions.FindByType(MeasurementTypes.BottomtoAccessory).Value
                    End Select
                End If
            End If
            If DONumHigh3 > 0 Then
                If JInfo.HorizontalDivisionType <> HorizontalDivisionType.EqualDivisionfromCenter Then
                    ' The raw dimension is measured from the window. So the glass's offset from
                    ' the window start, half a bar and the joinery's light height offset are taken
                    ' off. For example, 40 - (3 - 1) - 0.5 - 1 gives 36.5.
                    DONumHigh3 = DONumHigh3 - (oGlass.DOStartY - DirectCast(Me, clsGrillePattern).window.StartY) - (DirectCast(Me, clsGrillePattern).Grilleapp.BarThickness / 2) - JInfo.LightSpeedHeightOffset
                End If
                MaxNum = GetMaxNum(DONumHigh3, MinDistance)
                ' The ceiling is raised to the low bound so the range is never empty before the
                ' configuration adjustments.
                If MaxNum <= LowSelectedValue Then
                    MaxNum = LowSelectedValue
                End If
                ' These adjustments come after that floor, so the ceiling can end below
                ' LowSelectedValue. Border fixes 3, less 1 at the side or 2 by rectangle. Other
                ' configurations only take 2 off by rectangle.
                If oGlass.GlassShape <> WindowTypes.Perimeter Then
                    If Not IsNothing(oGlass.Questions("Pattern Configuration")) Then
                        Select Case oGlass.Questions("Pattern Configuration").CurrentStringValue
                            Case "Border"
                                MaxNum = 3
                                Select Case JInfo.HorizontalDivisionReference
                                    Case HorizontalDivisionReference.NumberHigh_At_Center
                                    Case HorizontalDivisionReference.NumberHigh_At_Side
                                        MaxNum = MaxNum - 1
                                    Case HorizontalDivisionReference.NumberHighByRectangle
                                        MaxNum = MaxNum - 2
                                End Select
                            Case Else
                                Select Case JInfo.HorizontalDivisionReference
                                    Case HorizontalDivisionReference.NumberHigh_At_Center
                                    Case HorizontalDivisionReference.NumberHigh_At_Side
                                    Case HorizontalDivisionReference.NumberHighByRectangle
                                        MaxNum = MaxNum - 2
                                End Select
                        End Select
                    End If
                End If
                ' The filter also runs when both bounds are 0, so a zero-only range is applied.
                ' Unlike Number Wide, a hidden current value is moved only if it isn't Unanswered,
                ' and no change logic is rerun.
                If MaxNum > 0 Or (MaxNum = 0 And LowSelectedValue = 0) Then
                    For Each oAnswer In UpdateQuestion.Answers
                        If oAnswer.BackendName <> "Unanswered" Then
                            If oAnswer.FloatValue > MaxNum Then
                                oAnswer.Visible = False
                                If UpdateQuestion.CurrentFloatValue = oAnswer.FloatValue Then
                                    If UpdateQuestion.CurrentAnswerBackendName <> "Unanswered" Then
                                        UpdateQuestion.SetCurrentAnswerAndAnsweredBy(UpdateQuestion.Answers(CStr(MaxNum)), AnsweredBy.Code)
                                    End If
                                End If
                            ElseIf oAnswer.FloatValue < LowSelectedValue Then
                                oAnswer.Visible = False
                                If UpdateQuestion.CurrentFloatValue = oAnswer.FloatValue Then
                                    If UpdateQuestion.CurrentAnswerBackendName <> "Unanswered" Then
                                        UpdateQuestion.SetCurrentAnswerAndAnsweredBy(UpdateQuestion.Answers(CStr(LowSelectedValue)), AnsweredBy.Code)
                                    End If
                                End If
                            Else
                                oAnswer.Visible = True
                            End If
                        End If
                    Next oAnswer
                End If
            End If
        End If

        ' Recomputed from the full width without the company cap. Only the Case Else branch below
        ' uses it, as the default radius bar limit.
        MaxNum = GetMaxNum(oGlass.DOWidth, MinDistance)

        ' -1 means skip the generic radius bar filter at the end. The radial branches reset it to
        ' -1 after doing their own filtering.
        NegativeBars = -1

        Select Case oGlass.GlassShape
            Case WindowTypes.TriRadialCar, WindowTypes.QuadRadialCar, WindowTypes.HexaRadialCar, WindowTypes.OctCamber8Car, WindowTypes.OctCamber6Car, WindowTypes.RoundLatticePickets6Car, WindowTypes.PentRadialCar, WindowTypes.ArchedRadialArchaeologyCar
                ' All radius bar answers are hidden, then the first NegativeBars are shown again.
                ' The count is half of Number Wide, rounded down, less one for an even count.
                ' Under Low, 6 wide gives 2 and 7 wide gives 3. Under High, the count is worked
                ' out from wide + 1, so 5 gives 2 and 6 gives 3.
                oGlass.Questions("Number Of Radius Bars").HideAllAnswers()
                If JInfo.WideHighReference = BasePatternLibrary.WideHighReference.Low Then
                    If (oGlass.Questions("Number Wide").CurrentFloatValue / 2) = CInt(oGlass.Questions("Number Wide").CurrentFloatValue / 2) Then
                        NegativeBars = (oGlass.Questions("Number Wide").CurrentFloatValue / 2) - 1
                    Else
                        NegativeBars = (oGlass.Questions("Number Wide").CurrentFloatValue - 1) / 2
                    End If
                Else
                    If ((oGlass.Questions("Number Wide").CurrentFloatValue + 1) / 2) = CInt((oGlass.Questions("Number Wide").CurrentFloatValue + 1) / 2) Then
                        NegativeBars = (oGlass.Questions("Number Wide").CurrentFloatValue + 1) / 2 - 1
                    Else
                        NegativeBars = (oGlass.Questions("Number Wide").CurrentFloatValue + 1 - 1) / 2
                    End If
                End If
                ' A missing maximum becomes 1, except for hubs. There it stays at zero or below,
                ' so no radius bar answer is shown and the question is locked.
                If JInfo.MaxNumberOfRadiusBars <= 0 Then
                    Select Case oGlass.Questions("Pattern Configuration").CurrentStringValue
                        Case "Closed Hub", "Solid Hub", "Split Hub"
                            'hub with even number of spokes can be a problem
                        Case Else
                            JInfo.MaxNumberOfRadiusBars = 1
                    End Select
                End If
                If NegativeBars > JInfo.MaxNumberOfRadiusBars Then
                    NegativeBars = JInfo.MaxNumberOfRadiusBars
                End If
                ' From the centre, there can be at most one fewer radius bar than Number High,
                ' which counts one more under High. If Number High is missing, the count stays 0
                ' and the cap becomes -1.
                If Not IsNothing(oGlass.Questions("Number High")) Then
                    RadiusNumHigh = oGlass.Questions("Number High").CurrentFloatValue
                    If JInfo.WideHighReference = BasePatternLibrary.WideHighReference.High Then
                        RadiusNumHigh = RadiusNumHigh + 1
                    End If
                End If
                If Not IsNothing(oGlass.Questions("Number Wide")) Then
                    DONumWide = oGlass.Questions("Number Wide").CurrentFloatValue
                End If
                Select Case JInfo.HorizontalDivisionReference
                    Case HorizontalDivisionReference.NumberHigh_At_Center
                        If NegativeBars > RadiusNumHigh - 1 Then
                            NegativeBars = RadiusNumHigh - 1
                        End If
                End Select
                CurrentNumber = 0
                ' Answers "1" up to the count are shown when they exist. With one visible answer
                ' or none, the question is locked.
                For i = 1 To NegativeBars
                    If Not oGlass.Questions("Number Of Radius Bars").Answers(CStr(i)) Is Nothing Then
                        oGlass.Questions("Number Of Radius Bars").Answers(CStr(i)).Visible = True
                        CurrentNumber += 1
                    End If
                Next
                If CurrentNumber <= 1 Then
                    oGlass.Questions("Number Of Radius Bars").Locked = True
                End If
                ' If the current value's answer is now hidden, each visible answer is set in turn,
                ' so the last visible one in collection order ends up current. If no answer
                ' matches the current value, nothing changes.
                For Each oAnswer In oGlass.Questions("Number Of Radius Bars").Answers
                    If oAnswer.FloatValue = oGlass.Questions("Number Of Radius Bars").CurrentFloatValue Then
                        If oAnswer.Visible Then

                        Else
                            For Each oAnswer1 In oGlass.Questions("Number Of Radius Bars").Answers
                                If oAnswer1.Visible Then
                                    oGlass.Questions("Number Of Radius Bars").SetCurrentAnswerAndAnsweredBy(oAnswer1, AnsweredBy.Code)
                                End If
                            Next
                        End If
                        Exit For
                    End If
                Next

                NegativeBars = -1

            Case WindowTypes.OctaRadialCar
                oGlass.Questions("Number Of Radius Bars").HideAllAnswers()
                If JInfo.WideHighReference = BasePatternLibrary.WideHighReference.Low Then
                    ' OctaRadialCar allows wide - 1 bars under Low, or wide under High. From the
                    ' centre this is capped by Number High, less 1 under Low, and then by the
                    ' joinery maximum. For example, 5 wide, 3 high, Low, max 4 gives 4, then 2.
                    ' Verticals End at Horizontal from the centre then gives 1.
                    NegativeBars = oGlass.Questions("Number Wide").CurrentFloatValue - 1
                Else
                    NegativeBars = oGlass.Questions("Number Wide").CurrentFloatValue
                End If
                If JInfo.MaxNumberOfRadiusBars <= 0 Then
                    JInfo.MaxNumberOfRadiusBars = 1
                End If
                CurrentNumber = 0

                If Not IsNothing(oGlass.Questions("Number High")) Then
                    RadiusNumHigh2 = oGlass.Questions("Number High").CurrentFloatValue
                End If
                If Not IsNothing(oGlass.Questions("Number Wide")) Then
                    DONumWide2 = oGlass.Questions("Number Wide").CurrentFloatValue
                End If
                Select Case JInfo.HorizontalDivisionReference
                    Case HorizontalDivisionReference.NumberHigh_At_Center
                        If NegativeBars > RadiusNumHigh2 - 1 Then
                            Select Case JInfo.WideHighReference
                                Case BasePatternLibrary.WideHighReference.Low
                                    NegativeBars = RadiusNumHigh2 - 1
                                Case BasePatternLibrary.WideHighReference.High
                                    NegativeBars = RadiusNumHigh2
                            End Select
                        End If
                End Select
                If NegativeBars > JInfo.MaxNumberOfRadiusBars Then
                    NegativeBars = JInfo.MaxNumberOfRadiusBars
                End If
                Select Case oGlass.Questions("Pattern Configuration").CurrentStringValue
                    Case "Closed Hub", "Solid Hub", "Split Hub"
                        ' Hub layouts replace all the caps above with the Number Wide value
                        ' itself.
                        NegativeBars = oGlass.Questions("Number Wide").CurrentFloatValue
                    Case "Verticals End at Horizontal"
                        Select Case JInfo.HorizontalDivisionReference
                            Case HorizontalDivisionReference.NumberHigh_At_Center
                                NegativeBars = NegativeBars - 1
                        End Select
                End Select

                For i = 1 To NegativeBars
                    If Not oGlass.Questions("Number Of Radius Bars").Answers(CStr(i)) Is Nothing Then
                        oGlass.Questions("Number Of Radius Bars").Answers(CStr(i)).Visible = True
                        CurrentNumber += 1
                    End If
                Next
                If CurrentNumber <= 1 Then
                    oGlass.Questions("Number Of Radius Bars").Locked = True
                End If
                For Each oAnswer In oGlass.Questions("Number Of Radius Bars").Answers
                    If oAnswer.FloatValue = oGlass.Questions("Number Of Radius Bars").CurrentFloatValue Then
                        If oAnswer.Visible Then

                        Else
                            For Each oAnswer1 In oGlass.Questions("Number Of Radius Bars").Answers
                                If oAnswer1.Visible Then
                                    oGlass.Questions("Number Of Radius Bars").SetCurrentAnswerAndAnsweredBy(oAnswer1, AnsweredBy.Code)
                                End If
                            Next
                        End If
                        Exit For
                    End If
                Next

                NegativeBars = -1
            Case Else
                ' Other shapes allow one less than the number of bars that fit across the width.
                NegativeBars = MaxNum - 1
        End Select

        CurrentNumber = 0

        If NegativeBars >= 0 Then
            ' A company maximum of 0 or more caps the count. A negative one leaves it uncapped.
            If NegativeBars > MaxRadiusBars And MaxRadiusBars >= 0 Then NegativeBars = MaxRadiusBars

            If NegativeBars >= 0 Then
                ' Every answer above the count is hidden. A hidden current value moves to the
                ' answer keyed by the count. The rest are shown and counted, and one visible
                ' answer or none locks the question.
                For Each oAnswer In oGlass.Questions("Number Of Radius Bars").Answers
                    If oAnswer.FloatValue > NegativeBars Then
                        oAnswer.Visible = False
                        If oAnswer.FloatValue = oGlass.Questions("Number Of Radius Bars").CurrentFloatValue Then
                            oGlass.Questions("Number Of Radius Bars").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Number Of Radius Bars").Answers(CStr(NegativeBars)), AnsweredBy.Code)
                        End If
                    Else
                        oAnswer.Visible = True
                        CurrentNumber += 1
                    End If
                Next oAnswer
            End If
            If CurrentNumber <= 1 Then
                oGlass.Questions("Number Of Radius Bars").Locked = True
            End If
        End If

        ' Split Hub keeps only odd spoke counts of 5 or more. For example, 4 and 6 are hidden. 5
        ' and 7 keep whatever visibility they had, since this step never sets Visible to True.
        ' Values are rounded by CInt first.
        Select Case oGlass.Questions("Pattern Configuration").CurrentStringValue
            Case "Split Hub"
                UpdateQuestion = oGlass.Questions("Number of Spokes")
                If Not IsNothing(UpdateQuestion) Then
                    For Each oAnswer In UpdateQuestion.Answers
                        Select Case CInt(oAnswer.FloatValue)
                            Case Is >= 5
                                Select Case CInt(oAnswer.FloatValue) Mod 2
                                    Case 0
                                        oAnswer.Visible = False
                                    Case 1
                                End Select
                            Case Else
                                oAnswer.Visible = False
                        End Select
                    Next
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Hook for company caps on wide count, high count and radius bars. The base body is empty, so
    ''' every argument keeps the value the caller passed in.
    ''' </summary>
    Public Overridable Sub GetCompanyMaximums(ByVal oGlass As Glass, ByRef NumberWide As Single, ByRef NumberHigh As Single, ByRef NumberOfRadiusBars As Single)

    End Sub
    Private Function GetMaxNum(ByVal DOLength As Single, ByVal MinLength As Single) As Integer
        Dim BarWidth As Single
        Dim MaxNum As Integer

        ' The bar thickness counts between bars, so n bars with n - 1 gaps of at least MinLength
        ' fit when n*MinLength + (n-1)*BarWidth <= DOLength.
        BarWidth = DirectCast(Me, clsGrillePattern).Grilleapp.BarThickness

        Try
            ' CInt rounds to the nearest whole number, so the estimate can be one too many. For
            ' example, length 32, bar 1, spacing 4 gives 33/5 = 6.6, rounded to 7.
            MaxNum = CInt((DOLength + BarWidth) / (MinLength + BarWidth))
            ''added to compensate for rounding errors
            If ((DOLength - (BarWidth * (MaxNum - 1))) / MaxNum) < MinLength Then
                ' The check tests the real spacing of the estimate. For 7 bars, (32 - 6)/7 = 3.71
                ' is under 4, so the result drops to 6. For length 30, 31/5 = 6.2 gives 6, and (30
                ' - 5)/6 = 4.17 passes.
                MaxNum -= 1
            End If
        Catch
        End Try
        ' If the conversion throws, for example when MinLength + BarWidth is 0, the exception is
        ' swallowed and 0 is returned.
        Return MaxNum
    End Function

End Class
