Option Explicit On

''' <summary>
''' Contains Sunburst grille patterns code.  SunBurst (French-Style arched on top - parts of circles at top and bottom)
''' </summary>
''' <remarks></remarks>

Imports WeltaRiaPlus.ParadigmPlusPlus_ComponentInterface
Imports TormeVex
Imports WeltaRia

Partial Public MustInherit Class SunburstBasePattern
    Inherits PatternLibrary
#Region "Properties"

#End Region

#Region "Setup an populate the patterns when user selects this pattern"
    Public Overrides Sub SetConfigString(ByVal SourceGlass As WeltaRia.Glass)
        MyBase.SetConfigString(SourceGlass)
        Dim JoineryInfo As JoineryInfoSunburst = Nothing
        JoineryInfo = Me.GetJoineryTypeForPatternSunburst(SourceGlass)  'get the joinery info for the last grille pattern  

        '// create the grille config string
        SourceGlass.Questions("Grille Config String").SetCurrentStringValueAndAnsweredBy(CStr(SourceGlass.Questions("Number of Spokes").CurrentFloatValue) & "S" & CStr(SourceGlass.Questions("Number Of Radius Bars").CurrentFloatValue), AnsweredBy.System)
        ' Any hub other than Open or Split, including an empty answer, gets the "IR" suffix.
        ' Five spokes, two radius bars and an open hub give "5S2R".
        If SourceGlass.Questions("Hub Type").CurrentStringValue = "Open Hub" Then
            SourceGlass.Questions("Grille Config String").SetCurrentStringValueAndAnsweredBy(SourceGlass.Questions("Grille Config String").CurrentStringValue & "R", AnsweredBy.System)
        ElseIf SourceGlass.Questions("Hub Type").CurrentStringValue = "Split Hub" Then
            SourceGlass.Questions("Grille Config String").SetCurrentStringValueAndAnsweredBy(SourceGlass.Questions("Grille Config String").CurrentStringValue & "CR", AnsweredBy.System)
        Else
            SourceGlass.Questions("Grille Config String").SetCurrentStringValueAndAnsweredBy(SourceGlass.Questions("Grille Config String").CurrentStringValue & "IR", AnsweredBy.System)
        End If
        ' IGU references need more than one both wide and high. Otherwise one wide is enough.
        ' With 2 x 2 the code becomes "4L:5S2R".
        If JoineryInfo.WideHighReference = WideHighReference.IGUs Then
            If SourceGlass.Questions("Number Wide").CurrentFloatValue > 1 And SourceGlass.Questions("Number High").CurrentFloatValue > 1 Then
                SourceGlass.Questions("Grille Config String").SetCurrentStringValueAndAnsweredBy(CStr(SourceGlass.Questions("Number Wide").CurrentFloatValue * SourceGlass.Questions("Number High").CurrentFloatValue) & "L:" & SourceGlass.Questions("Grille Config String").CurrentStringValue, AnsweredBy.System)
            End If
        Else
            If SourceGlass.Questions("Number Wide").CurrentFloatValue > 0 And SourceGlass.Questions("Number High").CurrentFloatValue > 1 Then
                SourceGlass.Questions("Grille Config String").SetCurrentStringValueAndAnsweredBy(CStr(SourceGlass.Questions("Number Wide").CurrentFloatValue * SourceGlass.Questions("Number High").CurrentFloatValue) & "L:" & SourceGlass.Questions("Grille Config String").CurrentStringValue, AnsweredBy.System)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Calculate # of Lites 
    ''' </summary>
    ''' <param name="SourceGlass"></param>
    ''' <remarks></remarks>
    Public Overrides Sub CalcNumLites(ByVal SourceGlass As WeltaRia.Glass)
        Dim bSpokes As Boolean
        Dim JoineryInfo As JoineryInfoSunburst = Nothing

        Dim NumRadLites As Single = 0   '// number of Radius lites
        Dim NumRectLites As Single = 0   '// # Rectangle lites
        Dim NumSpiderLites As Single = 0
        Dim NumTotalLites As Single = 0
        Dim FSbar As Single

        'get the joinery info for the last grille pattern 
        JoineryInfo = Me.GetJoineryTypeForPatternSunburst(SourceGlass)

        '//Calculate # of Lites
        If Not SourceGlass.Questions("Number of Lites") Is Nothing Then
            ' Radial lites from spokes are counted only while the spoke question is shown.
            If SourceGlass.Questions("Number of Spokes").Visible Then
                If JoineryInfo.PatternTypeInfo = PatternType.Prairie Then
                    Select Case SourceGlass.GlassShape
                        Case WindowTypes.WedgeOn11, WindowTypes.CircleFan
                            bSpokes = True      'style spokes so calculate # of lites for spokes 
                        Case Else
                    End Select
                ElseIf JoineryInfo.PatternTypeInfo = PatternType.Ladder Then
                    Select Case SourceGlass.GlassShape
                        Case WindowTypes.WedgeOn11, WindowTypes.WedgeOn12
                            bSpokes = True      'style spokes so calculate # of lites for spokes 
                        Case Else
                    End Select
                Else
                    'style spokes so calculate # of lites for spokes 
                    If SourceGlass.Questions("Number Of Radius Bars").Visible = True Then bSpokes = True
                End If

                If bSpokes Then
                    Select Case SourceGlass.GlassShape
                        ' Circle and CircleFan get spokes x radius bars. Other shapes get one
                        ' more column. With 5 spokes and 2 radius bars that is 10 against 12.
                        Case WindowTypes.Circle, WindowTypes.CircleFan
                            '// note:  Per Product Design, no radius lites on a CircleFan or Full circle
                            NumRadLites = SourceGlass.Questions("Number of Spokes").CurrentFloatValue * SourceGlass.Questions("Number Of Radius Bars").CurrentFloatValue
                        Case Else
                            NumRadLites = (SourceGlass.Questions("Number of Spokes").CurrentFloatValue + 1) * SourceGlass.Questions("Number Of Radius Bars").CurrentFloatValue
                    End Select
                End If
            End If

            ' Unlisted hub answers add no hub lites.
            Select Case SourceGlass.Questions("Hub Type").CurrentStringValue
                Case "Closed Hub", "Solid Hub"
                    '// No center radius lite for Solid Hub!
                    Select Case SourceGlass.GlassShape
                        ' A closed or solid hub adds one lite per spoke column, using the same
                        ' circle rule as above. With 5 spokes a circle gets 5 and other shapes
                        ' get 6.
                        Case WindowTypes.Circle, WindowTypes.CircleFan
                            NumRadLites = NumRadLites + SourceGlass.Questions("Number of Spokes").CurrentFloatValue
                        Case Else
                            NumRadLites = NumRadLites + SourceGlass.Questions("Number of Spokes").CurrentFloatValue + 1
                    End Select
                Case "Open Hub", "Small Open Hub"
                    '//No radial lites for small open hub
                    NumRadLites = NumRadLites + 1
                ' A split hub adds 2 lites. Circle and CircleFan add 2 more, for 4 in all.
                Case "Split Hub"
                    NumRadLites = NumRadLites + 2
                    '//Plus CHECK on GrilleDraft. We add 2 more lites for split hubs (3 lites for each half).
                    Select Case SourceGlass.GlassShape
                        Case WindowTypes.Circle, WindowTypes.CircleFan
                            NumRadLites = NumRadLites + 2
                    End Select
                Case "Solid Split Hub"
                    NumRadLites = NumRadLites + 2   ' solid splithub is a semi circle.  Only adds 2
                Case Else
            End Select
            ' A springline ladder bar on WedgeOn11 glass, with a non-ladder pattern, starts
            ' the rectangle count at -1. The additions below add to it, so this step must stay
            ' before the rectangle block.
            If Not IsNothing(SourceGlass.Questions("Springline Type")) Then
                If SourceGlass.Questions("Springline Type").CurrentStringValue = "Ladder Bar" Then
                    '// OK, this is the reason why we are sending single into this function.  
                    '// We need to remove a line of lites for the top rectangle 
                    '// only when this condition is met.  The other spokes in the 
                    '// other patterns (RoundTop, Eyebrow) will not need these ajustments
                    '// because they are already wider than the IGU.
                    Select Case SourceGlass.GlassShape
                        Case WindowTypes.WedgeOn11
                            '// Evidently, with WedgeOn11, the springline is adjusted
                            '// to be slightly longer than the IGU width to allow
                            '// the end of that springline bar to protrude by the amount
                            '// of the spoke thickness.  So, IF (and only if) that pattern
                            '// provides for a ladder bar for the springline, don't
                            '// subtract it from the springline. (10/11/05)
                            If JoineryInfo.PatternTypeInfo <> PatternType.Ladder Then
                                NumRectLites = NumRectLites - 1
                            End If
                    End Select
                End If
            End If

            Select Case SourceGlass.GlassShape
                Case WindowTypes.Rectangle, WindowTypes.WedgeOn11, WindowTypes.WedgeOn12, WindowTypes.WedgeOn3, WindowTypes.Eyebrow, WindowTypes.WedgeOn12Bottom, WindowTypes.RoundTop
                    '//Look for the question, which appears only if we have a rectangle or round top.
                    If SourceGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                        '//Yes, user answered yes on the question, so we do have a rectangle pattern in the bottom.
                        If JoineryInfo.PatternTypeInfo = PatternType.Ladder Then
                            '//All our ladderbars have 1 bar at the top in the grilleapp.
                            '//so that for WedgeOn12s, Eyebrows and RoundTops, the grilleapp assumes the
                            '//ladder bar will go straight across the top, even though we draw it in folowing the curve
                            '//of the glass.
                            '// ALSO, keep in mind that we will draw STRAIGHT spokes at the springline, but we will draw
                            '// curved spokes at the top of the rectangle, so again, they will not match.

                            If SourceGlass.GlassShape = WindowTypes.WedgeOn11 Then
                                '-- Use the highest total dimension for lites for WedgeOn11 glass types.
                                NumRectLites = NumRectLites + (SourceGlass.Questions("Number High").CurrentFloatValue * 2)
                                ' The count is still 0 on this branch, because the -1 above
                                ' only applies to non-ladder patterns. This gives 2 x high x
                                ' radius bars, so high 2 and radius bars 3 give 12.
                                NumRectLites = NumRectLites * SourceGlass.Questions("Number Of Radius Bars").CurrentFloatValue
                                If InStr(SourceGlass.Questions("Horizontal Bars").CurrentStringValue, "Bottom") > 0 And SourceGlass.Questions("Number High").CurrentFloatValue > 1 Then
                                    'If the ladder bar is also the bottom horizontal bar of the tympanium, add the calc from non-ladder bar patterns back in (See ELSE below)
                                    If JoineryInfo.WideHighReference = WideHighReference.IGUs Then
                                        ' With "Bottom" horizontal bars and more than one
                                        ' high, wide less twice the radius bars is added back.
                                        ' Wide 8 and radius bars 3 add 2 for IGUs, or 1
                                        ' otherwise.
                                        NumRectLites = NumRectLites + (SourceGlass.Questions("Number Wide").CurrentFloatValue - (SourceGlass.Questions("Number Of Radius Bars").CurrentFloatValue * 2))
                                    Else
                                        NumRectLites = NumRectLites + ((SourceGlass.Questions("Number Wide").CurrentFloatValue - 1) - (SourceGlass.Questions("Number Of Radius Bars").CurrentFloatValue * 2))
                                    End If
                                End If

                            Else
                                ' Other ladder shapes use high x radius bars, plus wide less
                                ' the radius bars when "Bottom" horizontal bars apply.
                                NumRectLites = NumRectLites + (SourceGlass.Questions("Number High").CurrentFloatValue)
                                NumRectLites = NumRectLites * SourceGlass.Questions("Number Of Radius Bars").CurrentFloatValue
                                If InStr(SourceGlass.Questions("Horizontal Bars").CurrentStringValue, "Bottom") > 0 And SourceGlass.Questions("Number High").CurrentFloatValue > 1 Then
                                    'If the ladder bar is also the bottom horizontal bar of the tympanium, add the calc from non-ladder bar patterns back in (See ELSE below)
                                    If JoineryInfo.WideHighReference = WideHighReference.IGUs Then
                                        NumRectLites = NumRectLites + (SourceGlass.Questions("Number Wide").CurrentFloatValue - SourceGlass.Questions("Number Of Radius Bars").CurrentFloatValue)
                                    Else
                                        NumRectLites = NumRectLites + ((SourceGlass.Questions("Number Wide").CurrentFloatValue) - SourceGlass.Questions("Number Of Radius Bars").CurrentFloatValue)
                                    End If
                                End If
                            End If
                        Else
                            If JoineryInfo.WideHighReference = WideHighReference.IGUs Then
                                ' IGUs give wide x high. Otherwise one more column is counted,
                                ' so 3 wide and 2 high give 6 against 8.
                                NumRectLites = NumRectLites + (SourceGlass.Questions("Number Wide").CurrentFloatValue * SourceGlass.Questions("Number High").CurrentFloatValue)
                            Else
                                'Add 1 bar for IGU
                                NumRectLites = NumRectLites + ((SourceGlass.Questions("Number Wide").CurrentFloatValue + 1) * SourceGlass.Questions("Number High").CurrentFloatValue)
                            End If
                        End If
                        '//Below is for horz in the top springline of the rectangle.
                        '//Do NOT add anything for horizontal bring-through bars because their
                        '//lites are already added in by the Lite Grid with number wide and/or
                        '//number high change.
                    End If

                Case WindowTypes.Full_ellipse
                    If JoineryInfo.WideHighReference = WideHighReference.IGUs Then
                        NumRectLites = NumRectLites + (SourceGlass.Questions("Number Wide").CurrentFloatValue * SourceGlass.Questions("Number High").CurrentFloatValue)
                    Else
                        'Add 1 bar for IGU
                        NumRectLites = NumRectLites + ((SourceGlass.Questions("Number Wide").CurrentFloatValue + 1) * SourceGlass.Questions("Number High").CurrentFloatValue)
                    End If
                Case Else
                    '//Do nothing.
            End Select
            '// Added this because of #461.  Customer is using the Small open hub radial with
            '// the spider lites pattern.  The Spider patterns base Joinery infobase gets
            '// the spider lites from the previous Sunburst joineryinfo. These spider lites
            '// should go in the adjustment, not the "Norm"
            If JoineryInfo.PatternTypeInfo = PatternType.Scallops Then
                Select Case SourceGlass.GlassShape
                    Case WindowTypes.Circle, WindowTypes.CircleFan
                        ' Scallops patterns count one spider lite per spoke column, with one
                        ' extra on non-circular glass.
                        NumSpiderLites = SourceGlass.Questions("Number of Spokes").CurrentFloatValue
                    Case Else
                        NumSpiderLites = SourceGlass.Questions("Number of Spokes").CurrentFloatValue + 1
                End Select
            End If
            '//Bug 937
            '//Include 30 degree spokes in Lite count
            If Not IsNothing(SourceGlass.Questions("Spoke Configuration")) Then
                If SourceGlass.Questions("Spoke Configuration").CurrentStringValue <> "Normal" AndAlso _
                   SourceGlass.Questions("Spoke Configuration").CurrentAnswerBackendName <> "Unanswered" Then
                    ' For 6 spokes, FSbar = 3 + 1 = 4, so 4 radial lites are removed. This
                    ' applies only when the configuration is answered and is not "Normal".
                    FSbar = GeneralMath.Round((SourceGlass.Questions("Number of Spokes").CurrentFloatValue / 2), 0, GeneralMath.RoundDirection.API) + 1
                    '//The radial lites are now a circle of lites, less one because the joining lites are now one.
                    NumRadLites = NumRadLites - FSbar
                End If
            End If
            ' Spokes that are not drawn replace every radial count above, including the hub
            ' lites and the 30 degree subtraction, with a single lite. Spider lites are still
            ' added afterwards.
            If JoineryInfo.DoNotDrawSpokes Then
                '// Weren't drawing the spokes.  So, there is no radius, so let's clear this out.
                NumRadLites = 1
            End If
            ' Full ellipse glass has no radial lites, even when DoNotDrawSpokes is set. This
            ' runs after that check, so it wins.
            Select Case SourceGlass.GlassShape
                Case WindowTypes.Full_ellipse
                    NumRadLites = 0
            End Select

            '//Note:  radial spokes can be in quadrants too, like eyebrow pattern.
            NumRadLites = NumRadLites + NumSpiderLites

            '//Set the total lites to the some of the two.
            If Not IsNothing(SourceGlass.Questions("Number of Radius Lites")) Then SourceGlass.Questions("Number of Radius Lites").SetCurrentFloatValueAndAnsweredBy(NumRadLites, AnsweredBy.System)
            'Make sure we have a visible value to display.
            If Not IsNothing(SourceGlass.Questions("Number of Rectangle Lites")) Then SourceGlass.Questions("Number of Rectangle Lites").SetCurrentFloatValueAndAnsweredBy(NumRectLites, AnsweredBy.System)
            If Not IsNothing(SourceGlass.Questions("Number of Spider Lites")) Then SourceGlass.Questions("Number of Spider Lites").SetCurrentFloatValueAndAnsweredBy(NumSpiderLites, AnsweredBy.System)
            NumTotalLites = NumRadLites + NumRectLites
            If Not IsNothing(SourceGlass.Questions("Number of Lites")) Then SourceGlass.Questions("Number of Lites").SetCurrentFloatValueAndAnsweredBy(NumTotalLites, AnsweredBy.System)

            'Grille Pattern Manager Questions... debug mode only
            SourceGlass.Questions("Number of Radius Lites").Visible = False
            SourceGlass.Questions("Number of Rectangle Lites").Visible = False
            SourceGlass.Questions("Number of Spider Lites").Visible = False
            SourceGlass.Questions("Number of Lites").Visible = False
            If Me.DebugMode = True Then
                SourceGlass.Questions("Number of Radius Lites").Visible = Me.DebugMode
                SourceGlass.Questions("Number of Rectangle Lites").Visible = Me.DebugMode
                SourceGlass.Questions("Number of Spider Lites").Visible = Me.DebugMode
                SourceGlass.Questions("Number of Lites").Visible = Me.DebugMode

                SourceGlass.Questions("Number of Radius Lites").Locked = True
                SourceGlass.Questions("Number of Rectangle Lites").Locked = True
                SourceGlass.Questions("Number of Spider Lites").Locked = True
                SourceGlass.Questions("Number of Lites").Locked = True
            End If
        End If
    End Sub

    Public Overrides Function PopulateStandardPropertiesFromQA(ByVal SourceGlass As WeltaRia.Glass, _
                                                               ByVal oGlassSubunit As WeltaRia.AWindow, _
                                                               ByVal oStandardProperties As StandardsProperties) As Boolean
        Dim bReturn As Boolean = False
        Dim qQuestion As WeltaRia.Question = Nothing
        ' TryCast yields Nothing when the properties are not StandardsPropertiesSunburst.
        Dim oStandardPropertiesSunburst = TryCast(oStandardProperties, SunburstBasePattern.StandardsPropertiesSunburst)
        bReturn = MyBase.PopulateStandardPropertiesFromQA(SourceGlass, oGlassSubunit, oStandardProperties)
        ' Without a subunit, the base result is returned unchanged.
        If oGlassSubunit IsNot Nothing Then
            'Populate the entire set of sunburst properties
            '	(NumberOfRadiusBars, NumberOfSpokes, HubType, SpokeConfig)
            qQuestion = oGlassSubunit.QuestionGroups.FindQuestion("Standard Grille Number of Radius Bars")
            ' A missing radius bar question keeps the base result. A value that is not a whole
            ' number makes Integer.TryParse return False and stops the later steps.
            If qQuestion IsNot Nothing Then
                bReturn = Integer.TryParse(GrillePatternHelperFunctions.GetQuestionNumericValue(qQuestion).ToString(), oStandardPropertiesSunburst.NumberOfRadiusBars)
            End If
            If bReturn = True Then
                qQuestion = oGlassSubunit.QuestionGroups.FindQuestion("Standard Grille Number of Spokes")
                If qQuestion IsNot Nothing Then
                    ' bReturn is already True here, so this is just the TryParse result.
                    bReturn = (If(Integer.TryParse(GrillePatternHelperFunctions.GetQuestionNumericValue(qQuestion).ToString(), oStandardPropertiesSunburst.NumberOfSpokes) = True AndAlso bReturn = True, 1, 0))
                End If
            End If
            If bReturn = True Then
                qQuestion = oGlassSubunit.QuestionGroups.FindQuestion("Standard Grille Hub Type")
                If qQuestion IsNot Nothing Then
                    ' An empty hub answer leaves HubType and bReturn as they were. Any other
                    ' answer resets HubType to None first, and then needs an exact HubTypes
                    ' name.
                    If Len(qQuestion.CurrentAnswerBackendName) > 0 Then
                        oStandardPropertiesSunburst.HubType = HubTypes.None
                        If System.Enum.IsDefined(GetType(HubTypes), qQuestion.CurrentAnswerBackendName) = True Then
                            oStandardPropertiesSunburst.HubType = CType([Enum].Parse(GetType(HubTypes), qQuestion.CurrentAnswerBackendName), HubTypes)
                            bReturn = (If(bReturn, 1, 0))
                        Else
                            bReturn = False
                        End If
                    End If
                End If
            End If
            If bReturn = True Then
                qQuestion = oGlassSubunit.QuestionGroups.FindQuestion("Standard Grille Spoke Configuration")
                If qQuestion IsNot Nothing Then
                    ' Unlike the hub, an empty spoke configuration answer fails the whole
                    ' result.
                    If Len(qQuestion.CurrentAnswerBackendName) > 0 Then
                        oStandardPropertiesSunburst.SpokeConfig = qQuestion.CurrentAnswerBackendName
                        bReturn = (If(bReturn, 1, 0))
                    Else
                        bReturn = False
                    End If
                End If
            End If
            If bReturn = True Then
                ' At least one spoke is required. Zero radius bars are accepted.
                bReturn = If((oStandardPropertiesSunburst.NumberOfSpokes <= 0 OrElse oStandardPropertiesSunburst.NumberOfRadiusBars < 0), 0, 1)
            End If
        End If

        Return bReturn
    End Function
#End Region

#Region "Apply and Publish"
    ''' <summary>
    '''  Populate Application Type object with properties needed to apply a Sunburst grille pattern.
    '''  This function acts on a single glass (single joinery item for multiple dims).
    ''' </summary>
    ''' <param name="oGlass"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CalculateApplyLayoutProperties(ByVal oGlass As WeltaRia.Glass) As ApplyLayoutPropertiesSunburst
        ' The function name acts as the result variable, and the With block fills it in.
        CalculateApplyLayoutProperties = New ApplyLayoutPropertiesSunburst
        Dim JoineryInfo As JoineryInfoSunburst = Nothing
        Dim spr As GrilleBar
        Dim slist As GrilleBarList

        'get the joinery info for the last grille pattern 
        JoineryInfo = Me.GetJoineryTypeForPatternSunburst(oGlass)

        With CalculateApplyLayoutProperties
            ' General values
            .WindowHeight = Me.window.Height
            .WindowWidth = Me.window.Width
            .BarThickness = Me.Grilleapp.BarThickness
            .SprBarThickness = .BarThickness
            .Segments = oGlass.DOSegments
            ' DO segments are the default. Glass segments replace them only when the joinery
            ' divides from the glass.
            If JoineryInfo.DivisionStartPoint = DivisionStartPointEnum.GlassSegments Then
                .Segments = oGlass.GlassSegments
            End If
            GetGlassShape(oGlass, .GlassShape, .GlassFacing)
            ' WedgeOn11 and WedgeOn12 are reduced to WedgeOn1 and WedgeOn2 when the lower
            ' rectangle is off and the question is visible. Every later shape test sees the
            ' reduced shape, so a WedgeOn12 reaches the WedgeOn2 case that sets CheckHorz.
            If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "No" And oGlass.Questions("Lower Rectangle Pattern").Visible = True Then
                Select Case .GlassShape
                    Case WindowTypes.WedgeOn11
                        .GlassShape = WindowTypes.WedgeOn1
                    Case WindowTypes.WedgeOn12
                        .GlassShape = WindowTypes.WedgeOn2
                End Select
            End If

            .HeightO = JoineryInfo.LightSpeedHeightOffset
            .WidthO = JoineryInfo.LightSpeedWidthOffset
            ' Design objects begin x,y and end x,y
            ' WeltaRia.Glass' begin x,y and end x,y                  'this is in window coordinates but adjust to grille coordinates.
            .DOStartX = (oGlass.DOStartX - Me.window.StartX)
            .DOStartY = (oGlass.DOStartY - Me.window.StartY)
            .DOEndX = .DOStartX + oGlass.DOWidth
            .DOEndY = .DOStartY + oGlass.DOHeight
            ' The measured outside radius is used first and the calculated radius second. If
            ' neither is found, RadiusXA and RadiusYA keep their initial values.
            If Not Me.window.Dimensions.FindByType(MeasurementTypes.OutsideRadiusXm) Is Nothing Then
                .RadiusXA = Me.window.Dimensions.FindByType(MeasurementTypes.OutsideRadiusXm).Value
                .RadiusYA = Me.window.Dimensions.FindByType(MeasurementTypes.OutsideRadiusYm).Value
            Else
                If Not Me.window.Dimensions.FindByType(MeasurementTypes.RadiusXc) Is Nothing Then
                    .RadiusXA = Me.window.Dimensions.FindByType(MeasurementTypes.RadiusXc).Value
                    .RadiusYA = Me.window.Dimensions.FindByType(MeasurementTypes.OutsideRadiusYc).Value
                End If
            End If
            ' The radius centre sits RadiusYA from the window start in Y. A start of 10 and a
            ' radius of 30 give -20. This value stays in window coordinates, unlike DOStartX
            ' and DOStartY.
            .RadCenterY = -(.RadiusYA)
            'Bug Fix - Bug 582
            .RadCenterY += Me.window.StartY
            Select Case .GlassFacing
                Case FacingTypes.Left
                    ' Left facing glass puts the centre one radius beyond the window's right
                    ' edge. Right facing glass puts it one radius before the window's left
                    ' edge.
                    .RadCenterX = (Me.window.StartX + .WindowWidth + .RadiusXA)
                Case FacingTypes.Right
                    .RadCenterX = (Me.window.StartX - (.RadiusXA))
                Case Else
                    .RadCenterX = .WindowWidth / 2
            End Select
            '---Bug Fix - Bug 857
            Select Case Me.window.WindowType
                ' This tests the window type, not the glass shape, and centres RoundTop
                ' windows whatever the facing.
                Case WindowTypes.RoundTop
                    .RadCenterX = .WindowWidth / 2
            End Select
            '---End Bug Fix - Bug 857
            .RPO = Me.GetRPO()
            .NumRadius = oGlass.Questions("Number Of Radius Bars").CurrentFloatValue    '//The number of radial bars.
            .NumSpokes = oGlass.Questions("Number of Spokes").CurrentFloatValue
            .NumWide = oGlass.Questions("Number Wide").CurrentFloatValue
            .NumHigh = oGlass.Questions("Number High").CurrentFloatValue
            ' A DO reference counts one more column across. This matches the (wide + 1) used
            ' in the lite count.
            If JoineryInfo.WideHighReference = WideHighReference.DOs Then .NumWide += 1
            '------
            Select Case .GlassShape
                Case WindowTypes.Rectangle, WindowTypes.WedgeOn11, WindowTypes.WedgeOn12, WindowTypes.WedgeOn3, WindowTypes.RoundTop, WindowTypes.Eyebrow, WindowTypes.WedgeOn12Bottom, WindowTypes.Gothic
                    ' This tests only the answer, not the question's visibility. A hidden "No"
                    ' still drops the rectangle rows here, although it did not reduce the
                    ' shape above.
                    If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "No" Then .NumHigh = 0
                Case WindowTypes.Triangle
                    .NumHigh = oGlass.Questions("Number Of Radius Bars").CurrentFloatValue + 1
                Case Else
            End Select

            ' "Closed Hub" maps to None. Any unlisted answer, including "Solid Hub", maps to
            ' SolidHub.
            Select Case oGlass.Questions("Hub Type").CurrentStringValue
                Case "Open Hub"
                    .HubType = HubTypes.OpenHub
                Case "Split Hub"
                    '--Bug 863 Added Split Hub code 
                    .HubType = HubTypes.SplitHub
                Case "Closed Hub"
                    .HubType = HubTypes.None
                Case "Solid Split Hub"
                    .HubType = HubTypes.SplitHubWithSolidHub
                Case "Small Open Hub"
                    .HubType = HubTypes.SmallOpenHub
                Case Else
                    .HubType = HubTypes.SolidHub
            End Select

            ' The horizontal answer counts only while its question is visible.
            If oGlass.Questions("Bring Horizontal Bars Through").CurrentStringValue = "Yes" And oGlass.Questions("Bring Horizontal Bars Through").Visible = True Then
                .BHorzThrough = True
            Else
                .BHorzThrough = False
            End If
            Select Case .GlassShape
                Case WindowTypes.WedgeOn2, WindowTypes.WedgeOn2Straight
                    .CheckHorz = True
                Case WindowTypes.Rectangle
                    '//11/8/2006:  Revision of Sunburst code so that a line of springline lites combined
                    '//can continue the radials down to the horizontal bring through spring or head lites.
                    '//Look for any horizontal bars which go all the way across as this should indicate a branching
                    '//of radials out to this bar.
                    slist = Nothing
                    spr = Nothing
                    ' CheckHorz turns on if any earlier bar is horizontal. The loop does not
                    ' stop early, but the result is the same.
                    slist = Me.GetPreviousHorizontalGrilleBars(oGlass, JoineryInfo)
                    For Each spr In slist
                        If spr.GrilleBarType = GrilleBarTypes.horizontal Then    '//See if we have a continuous bar.
                            .CheckHorz = True
                        End If
                    Next
                Case Else
            End Select

            ' When horizontals are checked and brought through, verticals come through as
            ' well, whatever the vertical question says.
            If .CheckHorz = True And .BHorzThrough = True Then
                .BVertThrough = True
            ElseIf (oGlass.Questions("Bring Vertical Bars Through").CurrentStringValue = "Yes" Or oGlass.Questions("Bring Vertical Bars Through").CurrentStringValue = "Custom Aligned") _
                    And oGlass.Questions("Bring Vertical Bars Through").Visible = True Then
                .BVertThrough = True
            Else
                .BVertThrough = False
            End If

            ' Specify coordinates are fetched for a specified division or when the joinery
            ' always uses custom specify. Otherwise they are fetched for Prairie patterns on
            ' WedgeOn11 or CircleFan, and whenever the hub width is always specified.
            If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Or JoineryInfo.AlwaysUseCustomSpecify = True Then
                Call GetSpecifyCoordinates(oGlass, .SpecifyXLocs, .SpecifyYLocs, .SpecifyUpperYLocs)
            Else
                '//when we have both a rectangle and a radial bar pattern, we provide the advanced option
                'on Sunburst for specified division.  If this is the case, select on the raw rectangle pattern grilleapp.
                If JoineryInfo.PatternTypeInfo = PatternType.Prairie Then
                    Select Case .GlassShape
                        Case WindowTypes.WedgeOn11, WindowTypes.CircleFan
                            Call GetSpecifyCoordinates(oGlass, .SpecifyXLocs, .SpecifyYLocs, .SpecifyUpperYLocs)
                        Case Else
                    End Select
                End If
                ' user may specify a custom rectangle because of the hubWidth value   
                If JoineryInfo.SpecifyHubWidth = SpecifyHubOptions.Always Then
                    Call GetSpecifyCoordinates(oGlass, .SpecifyXLocs, .SpecifyYLocs, .SpecifyUpperYLocs)
                End If
            End If

            'We want to specify for horizontal when we don't want the sunburst to draw up, so we check for specify lines first
            If .SpecifyYLocs IsNot Nothing AndAlso .GlassShape = WindowTypes.WedgeOn2 Then
                'Set to the straight splayed shape.  Some folks are really specific where the lines belong.  
                .GlassShape = WindowTypes.WedgeOn2Straight 'Straight Splayed
            End If
            '////////////////////////


            .SPO = JoineryInfo.SPO
            .APO = JoineryInfo.APO
            .APOx = JoineryInfo.APOx    '//Angled Point Offset specially for the spider offset on spider spoke pattern
            ' A zero or negative multiplier falls back to 1 so that it leaves the radius
            ' unchanged.
            If JoineryInfo.EyebrowMultiplier > 0 Then
                ' Eyebrow and RoundTop radial multiplier
                .RadMultiplier = JoineryInfo.EyebrowMultiplier
            Else
                .RadMultiplier = 1
            End If
            '//Radius for an ellipse
            If JoineryInfo.EllipseMultiplier > 0 Then
                .EllipseMultiplier = JoineryInfo.EllipseMultiplier
            Else
                .EllipseMultiplier = 1
            End If

            ' This receives the partly filled layout object, after the multipliers are set and
            ' before the division sizes are read.
            Call ValidateRadiusJoinerySetting(oGlass, CalculateApplyLayoutProperties)
            Call GetDOWidth(oGlass, Me.window, .DivStartX, .DivWidth, JoineryInfo)
            Call GetDOHeight(oGlass, Me.window, .DivStartY, .DivHeight, JoineryInfo)

            '-- This is a little trick to create the rectangles for our joineries per the BaseJoineryInfo class.
            .DivStartX = .DivStartX - Me.window.StartX
            .DivStartY = .DivStartY - Me.window.StartY
            .TempStartY = .DivStartY + Me.window.StartY
            .TempHeight = .DivHeight
            .TempEndY = .TempStartY + .TempHeight
            ' This runs last, once every layout value above is set.
            Call CalculateInsideRadius(oGlass, CalculateApplyLayoutProperties)
        End With
    End Function
#End Region
End Class
