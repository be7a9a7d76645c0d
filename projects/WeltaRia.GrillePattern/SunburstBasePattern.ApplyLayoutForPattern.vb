' Implements the sunburst-family grille pattern steps that plug into the PatternLibrary base flow.
' ApplyGrillePattern runs the base step, then the specify visibility and validation, then builds
' the sunburst geometry. AfterSetJoineryTypeForPattern edits the JoineryInfoSunburst options
' against the glass shape and the glass questions, falling back to supported choices and filling
' unset sizes. SetPatternStandards writes a typical standard's counts and hub type into the glass
' questions. ValidateConfigurationIsStandard compares those questions against the same standards,
' sets "Standard" to Yes or No, and publishes the standard values and a lite count.
Option Explicit On 

Imports ZALDETIA.BasicShapesCommandLibrary
Imports System.Runtime.InteropServices


Imports WeltaRia.GrilleAppCommandLibrary
Imports ZALDETIA.vb6
Partial Public MustInherit Class SunburstBasePattern
    Inherits PatternLibrary

#Region "Patters Specific Function OverRides"

    Public Overrides Sub ApplyLayoutForPattern()
        'Inherit patterns should implement this
        'Also, if there is no special customization needed
        'for an inheriting class, call mybase.Apply Layout
        'to call this normal pattern reset subroutine
        MyBase.ApplyLayoutForPattern()

    End Sub


    ''' <summary>
    ''' The base step runs first, and visibility is set before validation runs. Both run before
    ''' ApplySunburstPattern, so the build reads the options as they stand after these two steps.
    ''' </summary>
    Public Overrides Sub ApplyGrillePattern(ByVal SourceGlass As Glass)
        MyBase.ApplyGrillePattern(SourceGlass)

        SetSpecifyVisibility(SourceGlass)
        ValidateSpecifyOptions(SourceGlass)

        'Build the new pattern of the source glass
        ApplySunburstPattern(SourceGlass)

    End Sub



    ''' <summary>
    ''' Runs after the base has set the joinery. Each block either moves an option the glass shape
    ''' does not support to a fallback, or fills a value left unset. The object is edited in place
    ''' through the cast, so the caller's joinery sees every change. If NOAUTOMATIONPOPUPS is
    ''' defined, only the base call is compiled.
    ''' </summary>
    Public Overrides Sub AfterSetJoineryTypeForPattern(ByVal SourceWindow As AWindow, ByVal SourceGlass As Glass, ByRef SourceJoineryI As BasePatternLibrary.JoineryInfo)
        MyBase.AfterSetJoineryTypeForPattern(SourceWindow, SourceGlass, SourceJoineryI)
#If Not NOAUTOMATIONPOPUPS Then

        Dim GQ As Question = Nothing
        Dim LowRectQ As Question = Nothing
        Dim Ai As Answer
        'Setup the Joinery
        With DirectCast(SourceJoineryI, JoineryInfoSunburst)

            'Setup Radius Bar Center Point If Not Set
            If .Radius_Center_Point_Offset_Y < -99 Then
                ' A Y offset below -99 counts as unset and takes the general offset. For example,
                ' -100 becomes whatever Radius_Center_Point_Offset holds.
                .Radius_Center_Point_Offset_Y = .Radius_Center_Point_Offset
            End If

            'Fix to Default to Sunburst When Prairie is Selected in an Incompatible Glass Shape
            If .PatternTypeInfo = PatternType.Prairie Then
                ' An empty Case keeps the current value. Prairie survives only on Circle and
                ' Eyebrow glass; every other shape falls back to Sunburst.
                Select Case SourceGlass.GlassShape
                    Case WindowTypes.Circle, WindowTypes.Eyebrow
                    Case Else
                        .PatternTypeInfo = PatternType.Sunburst
                End Select
            ElseIf .PatternTypeInfo = PatternType.Ladder Then
                ' Ladder survives only on Circle and Semicircle glass; any other shape falls back
                ' to Sunburst.
                Select Case SourceGlass.GlassShape
                    Case WindowTypes.Circle, WindowTypes.Semicircle
                    Case Else
                        .PatternTypeInfo = PatternType.Sunburst
                End Select
            End If

            Select Case .SpokeAngleType
                Case SpokeAngleType.EqualArchOnArc
                    ' EqualArchOnArc is kept only for SegmentalArch glass; other shapes use
                    ' EqualArchLengths.
                    Select Case SourceGlass.GlassShape
                        Case WindowTypes.SegmentalArch
                        Case Else
                            .SpokeAngleType = SpokeAngleType.EqualArchLengths
                    End Select
            End Select

            Select Case .SpokeJoinery
                Case SpokeJoinery.Arrayed_From_Sill
                    ' Arrayed_From_Sill is kept only for the five round shapes listed; any other
                    ' shape becomes a plain Array.
                    Select Case SourceGlass.GlassShape
                        Case WindowTypes.Circle, WindowTypes.Quarter_Circle, WindowTypes.Quarter_Round, _
                            WindowTypes.Ellipse, WindowTypes.Eyebrow

                        Case Else
                            .SpokeJoinery = SpokeJoinery.Array
                    End Select

                Case SpokeJoinery.Arrayed_From_Inside_Hub
                    ' Arrayed_From_Inside_Hub is kept only on the two top-rectangle shapes.
                    ' Otherwise it becomes StandardSpoke, which the stem-width check below then
                    ' sees. For example, on Circle glass it falls to StandardSpoke and a non-zero
                    ' stem width is kept.
                    Select Case SourceGlass.GlassShape
                        Case WindowTypes.Circle_Top_Rectangle, WindowTypes.Ellipse_Top_Rectangle

                        Case Else
                            .SpokeJoinery = SpokeJoinery.StandardSpoke
                    End Select
            End Select

            ' A stem width is kept only with StandardSpoke on the listed shapes. Any other
            ' joinery, or any unlisted shape, clears it to 0.
            If .SpokeJoineryStemWidth <> 0 Then
                If .SpokeJoinery = SpokeJoinery.StandardSpoke Then
                    Select Case SourceGlass.GlassShape
                        Case WindowTypes.Circle, WindowTypes.Semicircle, WindowTypes.Ellipse_Top_Rectangle, _
                        WindowTypes.Circle_Top_Rectangle, WindowTypes.Ellipse_Bottom_Rectangle, WindowTypes.Circle_Bottom_Rectangle, _
                        WindowTypes.Eyebrow, WindowTypes.TrapezoidPie, WindowTypes.PentagonPie
                        Case Else
                            .SpokeJoineryStemWidth = 0
                    End Select
                Else
                    .SpokeJoineryStemWidth = 0
                End If
            End If

            'Set hub width specify to no hub specify if value is standards only and glass is not a standard
            If .SpecifyHubWidth = SpecifyHubOptions.StandardsOnly Then
                ' Matches on the answer text containing "Custom"; any other division type turns
                ' off hub width specify.
                If InStr(SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue, "Custom") > 0 Then
                    .SpecifyHubWidth = SpecifyHubOptions.Always
                Else
                    .SpecifyHubWidth = SpecifyHubOptions.NoHubSpecify
                End If
            End If

            'If no hub width is used due to value (standards only) or not enough radius bars or no radius bars, set no hub.
            If .SpecifyHubWidth = SpecifyHubOptions.Always Or .SpecifyHubWidth = SpecifyHubOptions.StandardsOnly Then
                ' Hub width specify needs at least one entry per radius bar and Circle or Ellipse
                ' glass. For example, with 3 radius bars and 2 values, or with no array at all, it
                ' becomes NoHubSpecify.
                If Not .HubWidthSpecifyValues Is Nothing AndAlso _
                .HubWidthSpecifyValues.Length >= SourceGlass.Questions.Item("Number Of Radius Bars").CurrentFloatValue Then
                    Select Case SourceGlass.GlassShape
                        Case WindowTypes.Ellipse, WindowTypes.Circle
                        Case Else
                            .SpecifyHubWidth = SpecifyHubOptions.NoHubSpecify
                    End Select
                Else
                    .SpecifyHubWidth = SpecifyHubOptions.NoHubSpecify
                End If
            End If
            ' Solid hub sizes at or below zero default to an eighth of the window. For example, a
            ' window 48 high gives a height and major radius of 6.
            If .SolidhubSettings.SolidHubValid Then
                If .SolidhubSettings.SolidHubHeight <= 0.0F Then .SolidhubSettings.SolidHubHeight = window.Height / 8.0F
                If .SolidhubSettings.SolidHubMjrRadius <= 0.0F Then .SolidhubSettings.SolidHubMjrRadius = window.Height / 8.0F
                If .SolidhubSettings.SolidHubWidth <= 0.0F Then .SolidhubSettings.SolidHubWidth = window.Width / 8.0F
                If .SolidhubSettings.SolidHubRadius <= 0.0F Then .SolidhubSettings.SolidHubRadius = window.Width / 8.0F
                If .SolidhubSettings.MultiRadiusValid Then
                    ' With multi-radius on, a visible, positive "Solid Hub Radius" answer replaces
                    ' the radius, even one that was already set.
                    GQ = SourceGlass.Questions.Item("Solid Hub Radius")
                    If Not IsNothing(GQ) AndAlso Not IsNothing(GQ.CurrentAnswer) _
                        AndAlso GQ.CurrentAnswer.Visible AndAlso GQ.CurrentAnswer.FloatValue > 0.0F Then
                        .SolidhubSettings.SolidHubRadius = GQ.CurrentAnswer.FloatValue
                    End If
                End If
            End If
            LowRectQ = SourceGlass.Questions.Item("Lower Rectangle Specify Type")
            ' Copies label and visibility from each "Custom Specify Type" answer to the same-named
            ' answer of "Lower Rectangle Specify Type", so the two lists match. Names missing from
            ' the lower list are skipped.
            For Each Ai In SourceGlass.Questions.Item("Custom Specify Type").Answers
                If Not LowRectQ.Answers.Item(Ai.BackendName) Is Nothing Then
                    LowRectQ.Answers.Item(Ai.BackendName).DisplayName = Ai.DisplayName
                    LowRectQ.Answers.Item(Ai.BackendName).Visible = Ai.Visible
                End If
            Next

            ' The small open hub radius is kept only for these round or arched shapes; any other
            ' shape gets -1.
            If SourceGlass.GlassShape = WindowTypes.Circle OrElse _
                   SourceGlass.GlassShape = WindowTypes.Ellipse OrElse _
                   SourceGlass.GlassShape = WindowTypes.Eyebrow OrElse _
                   SourceGlass.GlassShape = WindowTypes.Semicircle OrElse _
                   SourceGlass.GlassShape = WindowTypes.SegmentalArch OrElse _
                   SourceGlass.GlassShape = WindowTypes.Quarter_Circle OrElse _
                   SourceGlass.GlassShape = WindowTypes.Quarter_Round OrElse _
                   SourceGlass.GlassShape = WindowTypes.Circle_Circle OrElse _
                   SourceGlass.GlassShape = WindowTypes.Ellipse_Ellipse OrElse _
                   SourceGlass.GlassShape = WindowTypes.Circle_Top_Rectangle OrElse _
                    SourceGlass.GlassShape = WindowTypes.Ellipse_Top_Rectangle Then
            Else
                .SmallOpenHubSettings.HubRadius = -1.0F
            End If

            ' Keeps the minimum lower-rectangle leg height from falling below one bar thickness.
            If .LowerRectangleMinimumDLOLegHeight < GrilleApp.BarThickness Then .LowerRectangleMinimumDLOLegHeight = GrilleApp.BarThickness

            ' A single coping offset is spread to head, sill and side only when all three are
            ' still zero. For example, 0.25 with all sides at 0 gives 0.25 on each, but a head
            ' already at 0.1 blocks the copy.
            If .InteriorGrilles.CopingOffset <> 0.0F And .InteriorGrilles.CopingOffsetHead = 0.0F And .InteriorGrilles.CopingOffsetSill = 0.0F And .InteriorGrilles.CopingOffsetSide = 0.0F Then
                .InteriorGrilles.CopingOffsetHead = .InteriorGrilles.CopingOffset
                .InteriorGrilles.CopingOffsetSill = .InteriorGrilles.CopingOffset
                .InteriorGrilles.CopingOffsetSide = .InteriorGrilles.CopingOffset
            End If
            ' A bar thickness at or below zero takes the application-wide bar thickness.
            If .InteriorGrilles.BarThickness <= 0.0F Then .InteriorGrilles.BarThickness = GrilleApp.BarThickness

            ' Same spreading rule and bar thickness default as the interior grilles, applied to
            ' the exterior set.
            If .ExteriorGrilles.CopingOffset <> 0.0F And .ExteriorGrilles.CopingOffsetHead = 0.0F And .ExteriorGrilles.CopingOffsetSill = 0.0F And .ExteriorGrilles.CopingOffsetSide = 0.0F Then
                .ExteriorGrilles.CopingOffsetHead = .ExteriorGrilles.CopingOffset
                .ExteriorGrilles.CopingOffsetSill = .ExteriorGrilles.CopingOffset
                .ExteriorGrilles.CopingOffsetSide = .ExteriorGrilles.CopingOffset
            End If
            If .ExteriorGrilles.BarThickness <= 0.0F Then .ExteriorGrilles.BarThickness = GrilleApp.BarThickness

            ' Resolves this option into a concrete method: False gives RotatedPlyCurve and True
            ' gives Standard. After this block it never stays FollowMinorRadCenterYonSprLine.
            If .EllipticalCalculationMethod = EllipticalCalculationOptions.FollowMinorRadCenterYonSprLine Then
                If .MinorRadCenterYonSprLine = False Then
                    .EllipticalCalculationMethod = EllipticalCalculationOptions.RotatedPlyCurve
                Else
                    .EllipticalCalculationMethod = EllipticalCalculationOptions.Standard
                End If
            End If
            If .EllipticalCalculationMethod = EllipticalCalculationOptions.Proportion_from_Frame Then
                ' Checks the window's type, not the glass shape. Proportion_from_Frame stays only
                ' on a Circle_Circle window.
                If window.WindowType <> WindowTypes.Circle_Circle Then
                    .EllipticalCalculationMethod = EllipticalCalculationOptions.Standard
                End If
            End If

            ' Scallop coping offsets are spread only when drawing to cut length, with the same
            ' all-zero rule used for the grilles.
            If .ScallopJoinery.ScallopStruct.DrawToCutLength = True Then
                With .ScallopJoinery.ScallopStruct
                    If .CopingOffset <> 0.0F And .CopingOffsetHead = 0.0F And .CopingOffsetSide = 0.0F And .CopingOffsetSill = 0.0F Then
                        .CopingOffsetHead = .CopingOffset
                        .CopingOffsetSide = .CopingOffset
                        .CopingOffsetSill = .CopingOffset
                    End If
                End With
            End If

            ' Any division type whose text contains "Specify", or a forced custom specify, zeroes
            ' the springline bar offset.
            If InStr(SourceGlass.Questions.Item("Grille Division Type").CurrentStringValue, "Specify") > 0 _
                Or .AlwaysUseCustomSpecify = True Then
                .SpringlineBarOffset = 0.0F
            End If
        End With
#End If
    End Sub


    ''' <summary>
    ''' Returns a new sunburst-tagged joinery object on each call.
    ''' </summary>
    Public Overrides Function GetJoineryTypeClassForPattern() As BasePatternLibrary.JoineryInfo
        Dim GJ As New JoineryInfoSunburst
        GJ.PatternJoineryType = BasePatternTypes.Sunburst
        Return GJ
    End Function
    ''' <summary>
    ''' Builds new standards properties from the given glass on each call.
    ''' </summary>
    Public Overrides Function GetStandardsPropertiesClassForPattern(ByVal SourceGlass As Glass) As BasePatternLibrary.StandardsProperties
        Dim GS As New StandardsPropertiesSunburst(SourceGlass)
        Return GS
    End Function
    ''' <summary>
    ''' Acts only when standards exist and the current answer is typical. Each write is marked as
    ''' answered by application logic, and absent or non-positive counts leave their questions
    ''' alone.
    ''' </summary>
    Public Overrides Sub SetPatternStandards(ByVal SourceGlass As Glass)
        Dim GJ As JoineryInfoSunburst = Me.GetJoineryTypeForPatternSunburst(SourceGlass)
        Dim Gs As StandardsPropertiesSunburst = Me.GetStandardPatternPropertiesSunburst(SourceGlass)
        If Not Gs Is Nothing AndAlso Gs.IsCurrentAnswerTypical = True Then
            'NumberDown=>Number High
            'NumberAcross=>Number Wide
            'NumberSpokes=>number spokes
            'NumberRadiusBars=>Number of Radius Bars
            If Len(Gs.HorizontalBars) > 0 And Not SourceGlass.Questions.Item("Horizontal Bars") Is Nothing _
                                        AndAlso Not SourceGlass.Questions.Item("Horizontal Bars").Answers.Item(Gs.HorizontalBars) Is Nothing Then
                SourceGlass.Questions.Item("Horizontal Bars").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.Item("Horizontal Bars").Answers.Item(Gs.HorizontalBars), AnsweredBy.ApplicationLogic)
            End If
            ' Lower Rectangle Pattern is reset to "No" and becomes "Yes" only when both counts are
            ' positive. For example, wide 3 and high 0 stays "No".
            SourceGlass.Questions.Item("Lower Rectangle Pattern").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.Item("Lower Rectangle Pattern").Answers.Item("No"), AnsweredBy.ApplicationLogic)
            If Gs.NumberWide > 0 And Gs.NumberHigh > 0 Then SourceGlass.Questions.Item("Lower Rectangle Pattern").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.Item("Lower Rectangle Pattern").Answers.Item("Yes"), AnsweredBy.ApplicationLogic)
            If Gs.NumberWide > 0 Then
                'We need this hack due to a dumb bug that set number wide to 5 things that it shouldnt
                If GJ.UnlockLowerPattern = False OrElse Gs.NumberOfRadiusBars > 0 OrElse GJ.UnlockLowerPatternSettings.LockNumberWide = True Then
                    SourceGlass.Questions.Item("Number Wide").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.Item("Number Wide").Answers(Gs.NumberWide), AnsweredBy.ApplicationLogic)
                End If
            End If
            If Gs.NumberHigh > 0 Then
                'We need this hack due to a dumb bug that set number high to 5 things that it shouldnt
                If GJ.UnlockLowerPattern = False OrElse GJ.UnlockLowerPatternSettings.LockNumberHigh = True Then
                    SourceGlass.Questions.Item("Number High").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.Item("Number High").Answers(Gs.NumberHigh), AnsweredBy.ApplicationLogic)
                End If
            End If
            ' Zero radius bars with any hub except solid forces the standard's hub to None, which
            ' is written as "Closed Hub". For example, 0 bars with OpenHub gives "Closed Hub".
            If Gs.NumberOfRadiusBars >= 0 Then
                SourceGlass.Questions.Item("Number Of Radius Bars").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.Item("Number Of Radius Bars").Answers(Gs.NumberOfRadiusBars), AnsweredBy.ApplicationLogic)
                If Gs.NumberOfRadiusBars = 0 And Gs.HubType <> HubTypes.SolidHub Then
                    Gs.HubType = HubTypes.None
                End If
                ' This HubTypes-to-answer-name mapping is repeated in
                ' ValidateConfigurationIsStandard both ways, so the names must stay in step.
                If Gs.HubType = HubTypes.OpenHub Then
                    SourceGlass.Questions.Item("Hub Type").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.Item("Hub Type").Answers.Item("Open Hub"), AnsweredBy.ApplicationLogic)
                ElseIf Gs.HubType = HubTypes.SplitHub Then
                    SourceGlass.Questions.Item("Hub Type").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.Item("Hub Type").Answers.Item("Split Hub"), AnsweredBy.ApplicationLogic)
                ElseIf Gs.HubType = HubTypes.None Then
                    SourceGlass.Questions.Item("Hub Type").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.Item("Hub Type").Answers.Item("Closed Hub"), AnsweredBy.ApplicationLogic)
                ElseIf Gs.HubType = HubTypes.SolidHub Then
                    SourceGlass.Questions.Item("Hub Type").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.Item("Hub Type").Answers.Item("Solid Hub"), AnsweredBy.ApplicationLogic)
                ElseIf Gs.HubType = HubTypes.SplitHubWithSolidHub Then
                    SourceGlass.Questions.Item("Hub Type").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.Item("Hub Type").Answers.Item("Solid Split Hub"), AnsweredBy.ApplicationLogic)
                ElseIf Gs.HubType = HubTypes.SmallOpenHub Then
                    SourceGlass.Questions.Item("Hub Type").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.Item("Hub Type").Answers.Item("Small Open Hub"), AnsweredBy.ApplicationLogic)
                End If
            End If
            ' Selects the answer named after the enum member and skips NotSet.
            If Len(CInt(Gs.RadiusBarType)) > 0 AndAlso Gs.RadiusBarType <> RadiusBarTypes.NotSet AndAlso Len(Gs.RadiusBarType.ToString) > 0 Then
                SourceGlass.Questions.Item("Radius Bar Type").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.Item("Radius Bar Type").Answers(Gs.RadiusBarType.ToString), AnsweredBy.ApplicationLogic)
            End If
            ' Zero spokes is a valid standard and is written; only negative counts are skipped.
            If Gs.NumberOfSpokes >= 0 Then
                SourceGlass.Questions.Item("Number of Spokes").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.Item("Number of Spokes").Answers(Gs.NumberOfSpokes), AnsweredBy.ApplicationLogic)
            End If
            If SourceGlass.Questions.Item("Spoke Configuration") IsNot Nothing Then
                ' An empty or unknown spoke configuration falls back to "Normal".
                If Len(Gs.SpokeConfig) > 0 AndAlso Not SourceGlass.Questions.Item("Spoke Configuration").Answers.Item(Gs.SpokeConfig) Is Nothing Then
                    SourceGlass.Questions.Item("Spoke Configuration").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.Item("Spoke Configuration").Answers.Item(Gs.SpokeConfig), AnsweredBy.ApplicationLogic)
                Else
                    SourceGlass.Questions.Item("Spoke Configuration").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.Item("Spoke Configuration").Answers.Item("Normal"), AnsweredBy.ApplicationLogic)
                End If
            End If
            If SourceGlass.Questions.Item("Additional Rectangle Options") IsNot Nothing Then
                ' Resets to "Normal" first, so a standard without a matching option never leaves
                ' an old answer in place.
                SourceGlass.Questions.Item("Additional Rectangle Options").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.Item("Additional Rectangle Options").Answers.Item("Normal"), AnsweredBy.ApplicationLogic)
                If Len(Gs.AdditionalRectOptions) > 0 AndAlso Not SourceGlass.Questions.Item("Additional Rectangle Options").Answers.Item(Gs.AdditionalRectOptions) Is Nothing Then
                    SourceGlass.Questions.Item("Additional Rectangle Options").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions.Item("Additional Rectangle Options").Answers.Item(Gs.AdditionalRectOptions), AnsweredBy.ApplicationLogic)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Each of five checks counts as matched when its question is hidden. "Standard" becomes "Yes"
    ''' only when all five match.
    ''' </summary>
    Public Overrides Sub ValidateConfigurationIsStandard(ByVal oGlass As Glass)
        MyBase.ValidateConfigurationIsStandard(oGlass)

        Dim GJ As JoineryInfoSunburst = Me.GetJoineryTypeForPatternSunburst(oGlass)
        Dim Gs As StandardsPropertiesSunburst = Me.GetStandardPatternPropertiesSunburst(oGlass)
        Dim HubTypeMatched As Boolean
        Dim NumberHighMatched As Boolean
        Dim NumberWideMatched As Boolean
        Dim NumberRadiusBarsMatched As Boolean
        Dim NumberOfSpokesMatched As Boolean

        'Number Wide
        If oGlass.Questions("Number Wide").Visible = True Then
            If oGlass.Questions("Number Wide").CurrentFloatValue = Gs.NumberWide Then
                NumberWideMatched = True
            End If
        Else
            NumberWideMatched = True
        End If

        'Number High
        If oGlass.Questions("Number High").Visible = True Then
            If oGlass.Questions("Number High").CurrentFloatValue = Gs.NumberHigh Then
                NumberHighMatched = True
            ElseIf GJ.UnlockLowerPattern = True Then
                ' With the lower pattern unlocked, a differing Number High still matches when the
                ' division type text contains "Typical".
                If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Typical") > 0 Then
                    NumberHighMatched = True
                End If
            End If
        Else
            NumberHighMatched = True
        End If

        'Horizontal Bar
        If Len(Gs.HorizontalBars) > 0 And Not oGlass.Questions.Item("Horizontal Bars") Is Nothing _
            AndAlso oGlass.Questions.Item("Horizontal Bars").CurrentStringValue <> Gs.HorizontalBars Then
            ' A Horizontal Bars mismatch fails the Number High check even when Number High is
            ' hidden or equal.
            NumberHighMatched = False
        End If

        'Number of Radius Bars
        If oGlass.Questions("Number Of Radius Bars").Visible = True Then
            If oGlass.Questions("Number Of Radius Bars").CurrentFloatValue = Gs.NumberOfRadiusBars Then
                NumberRadiusBarsMatched = True
            End If
        Else
            NumberRadiusBarsMatched = True
        End If

        'Number Of Spokes
        If oGlass.Questions("Number of Spokes").Visible = True Then
            If oGlass.Questions("Number of Spokes").CurrentFloatValue = Gs.NumberOfSpokes Then
                NumberOfSpokesMatched = True
            End If
        Else
            NumberOfSpokesMatched = True
        End If

        'Hub Type
        If oGlass.Questions("Hub Type").Visible = True Then
            ' Any hub answer outside these six names, or paired with another hub type, leaves the
            ' hub unmatched.
            If oGlass.Questions("Hub Type").CurrentStringValue = "Open Hub" And Gs.HubType = HubTypes.OpenHub Then
                HubTypeMatched = True
            ElseIf oGlass.Questions("Hub Type").CurrentStringValue = "Split Hub" And Gs.HubType = HubTypes.SplitHub Then
                HubTypeMatched = True
            ElseIf oGlass.Questions("Hub Type").CurrentStringValue = "Closed Hub" And Gs.HubType = HubTypes.None Then
                HubTypeMatched = True
            ElseIf oGlass.Questions("Hub Type").CurrentStringValue = "Solid Hub" And Gs.HubType = HubTypes.SolidHub Then
                HubTypeMatched = True
            ElseIf oGlass.Questions("Hub Type").CurrentStringValue = "Solid Split Hub" And Gs.HubType = HubTypes.SplitHubWithSolidHub Then
                HubTypeMatched = True
            ElseIf oGlass.Questions("Hub Type").CurrentStringValue = "Small Open Hub" And Gs.HubType = HubTypes.SmallOpenHub Then
                HubTypeMatched = True
            End If
        Else
            HubTypeMatched = True
        End If

        ' For example, when every visible question matches but there are 5 spokes against a
        ' standard of 4, "Standard" is set to "No".
        If NumberWideMatched And NumberHighMatched And NumberRadiusBarsMatched And NumberOfSpokesMatched And HubTypeMatched Then
            oGlass.Questions("Standard").SetCurrentAnswerAndAnsweredBy(oGlass.Questions.Item("Standard").Answers.Item("Yes"), 1)
        Else
            oGlass.Questions("Standard").SetCurrentAnswerAndAnsweredBy(oGlass.Questions.Item("Standard").Answers.Item("No"), 1)
        End If

        'Add in the custom standard values for size specify
        oGlass.Questions.Item("Standard Number Wide").SetCurrentFloatValueAndAnsweredBy(Gs.NumberWide, 1)
        oGlass.Questions.Item("Standard Number High").SetCurrentFloatValueAndAnsweredBy(Gs.NumberHigh, 1)
        oGlass.Questions.Item("Standard Number of Radius Bars").SetCurrentFloatValueAndAnsweredBy(Gs.NumberOfRadiusBars, 1)
        oGlass.Questions.Item("Standard Number of Spokes").SetCurrentFloatValueAndAnsweredBy(Gs.NumberOfSpokes, 1)
        ' Like the standard counts above, the standard hub type is written on every call, matched
        ' or not. A hub type outside these six cases leaves the question unchanged.
        Select Case Gs.HubType
            Case HubTypes.None
                oGlass.Questions.Item("Standard Hub Type").SetCurrentStringValueAndAnsweredBy("Closed Hub", 1)
            Case HubTypes.OpenHub
                oGlass.Questions.Item("Standard Hub Type").SetCurrentStringValueAndAnsweredBy("Open Hub", 1)
            Case HubTypes.SolidHub
                oGlass.Questions.Item("Standard Hub Type").SetCurrentStringValueAndAnsweredBy("Solid Hub", 1)
            Case HubTypes.SplitHub
                oGlass.Questions.Item("Standard Hub Type").SetCurrentStringValueAndAnsweredBy("Split Hub", 1)
            Case HubTypes.SplitHubWithSolidHub
                oGlass.Questions.Item("Standard Hub Type").SetCurrentStringValueAndAnsweredBy("Solid Split Hub", 1)
            Case HubTypes.SmallOpenHub
                oGlass.Questions.Item("Standard Hub Type").SetCurrentStringValueAndAnsweredBy("Small Open Hub", 1)
        End Select

        'Number of Lites for Standard Specify
        If Not oGlass.Questions.Item("Standard Number of Lites") Is Nothing Then
            Dim NoOfLites As Single
            ' The base count is one wedge per spoke gap per radius-bar ring. For example, 4 spokes
            ' and 2 radius bars give 5 × 2 = 10.
            NoOfLites = (Gs.NumberOfSpokes + 1) * Gs.NumberOfRadiusBars
            ' A closed or solid hub adds a full ring of spokes + 1, an open or small open hub adds
            ' 1, and a split hub adds 2. Continuing the example, an open hub gives 11.
            Select Case Gs.HubType
                Case HubTypes.None, HubTypes.SolidHub
                    NoOfLites = NoOfLites + (Gs.NumberOfSpokes + 1)
                Case HubTypes.OpenHub, HubTypes.SmallOpenHub
                    NoOfLites = NoOfLites + 1
                Case HubTypes.SplitHub, HubTypes.SplitHubWithSolidHub
                    NoOfLites = NoOfLites + 2
            End Select
            ' Uses the window's type. Only rectangular windows add the lower grid: with
            ' Interior_Openings, 3 wide and 2 high add 6; otherwise (3+1) × (2+1) adds 12.
            Select Case window.WindowType
                Case WindowTypes.Rectangle, WindowTypes.Square, WindowTypes.CasementLT, WindowTypes.Parallelogram, WindowTypes.Trapezoid_Rectangle_Sides, WindowTypes.Quarter_Round_Rectangle
                    If GJ.WideHighReference = BasePatternLibrary.WideHighReference.Interior_Openings Then
                        NoOfLites = NoOfLites + (Gs.NumberWide * Gs.NumberHigh)
                    Else
                        NoOfLites = NoOfLites + ((Gs.NumberWide + 1) * (Gs.NumberHigh + 1))
                    End If
            End Select
            ' Scallops add one more lite per spoke gap, spokes + 1.
            If GJ.PatternTypeInfo = PatternType.Scallops Then
                NoOfLites = NoOfLites + (Gs.NumberOfSpokes + 1)
            End If
            oGlass.Questions.Item("Standard Number of Lites").SetCurrentFloatValueAndAnsweredBy(NoOfLites, 1)
        End If
    End Sub

#End Region

End Class
