' Builds sunburst grille answers and counts from a glass's question answers, together with the
' window and grille settings held on the instance. The springline routine resolves the numbering
' direction through GetSpecifyDirection and fills daylight-opening sizes through GetDOHeight. It
' then rewrites one horizontal specify answer so that it is measured from the springline.
' GetNumberCSQuestionsVisibleWideHigh first takes raw lite counts from GetNumberLitesWideHigh and
' then reduces them to the number of custom-specify questions to show. The two remaining routines
' return geometric sizes: the daylight-opening height below the springline and the solid hub width
' and height.
Imports System.Math
Imports ZALDETIA.Interface
Imports TormeVex.ConstantsDefaultsVariance
Imports System.Drawing.Drawing2D
Imports ZALDETIA.WindowsClassLibrary
Imports ZALDETIA.WindowsClassLibrary.ToolkitDraw

Partial Public MustInherit Class SunburstBasePattern
    Inherits PatternLibrary

#Region " Set Spring line Horizontal Changed "

    ''' <summary>
    ''' Acts only on semicircle SD glass, and every other shape falls through untouched. For the
    ''' daylight-opening and continuous centerline specify types, it picks the horizontal specify
    ''' question for the springline row, marks it "Soft True" and stores a value measured from the
    ''' springline instead of from the bottom.
    ''' </summary>
    Private Sub SetSpringlineHorizontalChanged(ByVal oGlass As Glass, ByVal JoineryType As JoineryInfoSunburst)

        Dim LowerHeight, LowerDLO, SpringLineHeight As Single
        Dim LowerNumberLites As Integer
        Dim SpecifyType As String = oGlass.Questions.Item("Custom Specify Type").CurrentStringValue

        Dim oDirection As String = GetSpecifyDirection(oGlass)

        Dim TotalDOWidth, TotalDOHeight, BarEdecement As Single

        Select Case oGlass.GlassShape
            Case WindowTypes.sbwSemicircleSD
                ' Bottom-to-top numbering puts the springline row last, so Number High = 2 gives
                ' question index 3. Top-to-bottom numbering always uses index 1.
                If InStr(oDirection, "Bottom to Top") > 0 Then
                    LowerNumberLites = oGlass.Questions.Item("Number High").CurrentFloatValue + 1
                Else
                    LowerNumberLites = 1

                End If
                ' Fills TotalDOHeight and TotalDOWidth by reference, and these feed the
                ' daylight-opening case below.
                GetDOHeight(oGlass, Me.window, TotalDOHeight, TotalDOWidth, JoineryType)

                If JoineryType.DivisionType = BasePatternLibrary.DivisionType.Flat Then
                    BarEdecement = Me.Grilleapp.BarThickness
                End If

                Select Case SpecifyType
                    Case "Daylight Opening", _
                            "Daylight Opening (Left to Right, Top to Bottom)", _
                            "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
                        ' A question already answered "True" is left alone, so only unset or soft
                        ' answers are rewritten on each call. If the question is missing, the
                        ' whole update is skipped.
                        If Not oGlass.Questions.Item("Horizontal Changed " & LowerNumberLites) Is Nothing _
                                    AndAlso Not oGlass.Questions.Item("Horizontal Changed " & LowerNumberLites).CurrentStringValue = "True" Then
                            oGlass.Questions.Item("Horizontal Changed " & LowerNumberLites).SetCurrentStringValueAndAnsweredBy("Soft True", AnsweredBy.UserAnswer)
                            ' For a semicircle, the springline sits one radius (half the width)
                            ' below the top. For example, height 60 and width 40 give a springline
                            ' height of 60 - 20 = 40.
                            Select Case oGlass.GlassShape
                                Case WindowTypes.sbwSemicircleSD
                                    SpringLineHeight = Me.window.Height - Me.window.Width / 2
                                Case WindowTypes.sbwQuarterCircleSD
                                    SpringLineHeight = Me.window.Dimensions.FindByType(MeasurementTypes.SpringingLineToBottom).Value
                                Case WindowTypes.sbwBullNose
                                    SpringLineHeight = Me.window.Dimensions.FindByType(MeasurementTypes.SpringingLineToBottom).Value
                            End Select
                            ' A zero or negative springline height, as in a unit no taller than
                            ' half its width, leaves the specify answer untouched.
                            If SpringLineHeight > 0 Then
                                Select Case SpecifyType
                                    Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
                                        ' The daylight-opening value combines the sizes returned
                                        ' by GetDOHeight, taken relative to the window's StartY
                                        ' and reduced by half a bar thickness.
                                        oGlass.Questions.Item("Horizontal Specify " & LowerNumberLites).SetCurrentFloatValueAndAnsweredBy(TotalDOHeight + TotalDOWidth - Me.window.StartY - Me.Grilleapp.BarThickness / 2, AnsweredBy.UserAnswer)
                                    Case "CL Coordinates from OS Glass (Continuous)"
                                        ' This is the top edge of the glass, measured from the
                                        ' window's StartY.
                                        oGlass.Questions.Item("Horizontal Specify " & LowerNumberLites).SetCurrentFloatValueAndAnsweredBy(oGlass.StartY + oGlass.Height - Me.window.StartY, AnsweredBy.UserAnswer)
                                    Case "CL Coordinates from OS Unit (Continuous)"

                                        ' The StartY terms cancel, so this is the window height.
                                        ' After the springline height is subtracted it becomes
                                        ' width / 2, for example 20 for a unit 40 wide.
                                        oGlass.Questions.Item("Horizontal Specify " & LowerNumberLites).SetCurrentFloatValueAndAnsweredBy(Me.window.StartY + Me.window.Height - Me.window.StartY, AnsweredBy.UserAnswer)
                                End Select


                                ' Subtracting after the set call turns the bottom-referenced value
                                ' into a height above the springline. The plain assignment keeps
                                ' the user-answer flag set just above.
                                oGlass.Questions.Item("Horizontal Specify " & LowerNumberLites).CurrentFloatValue = oGlass.Questions.Item("Horizontal Specify " & LowerNumberLites).CurrentFloatValue - SpringLineHeight
                            End If
                        End If
                End Select
            Case Else

        End Select

    End Sub


#End Region

    ''' <summary>
    ''' Returns the Custom Specify Direction answer when that question exists. Otherwise it defaults
    ''' to bottom-to-top, and switches to top-to-bottom only when the effective specify type is the
    ''' top-to-bottom daylight variant.
    ''' </summary>
    Private Function GetSpecifyDirection(ByVal oGlass As Glass) As String
        Dim SpecifyType, oDirection As String
        SpecifyType = oGlass.Questions.Item("Custom Specify Type").CurrentStringValue
        ' Hub width and outside-to-outside types fall back to the lower rectangle's specify type
        ' to decide the default direction.
        If SpecifyType = "Hub(s) Width" Or SpecifyType = "Outside to Outside" Then
            SpecifyType = oGlass.Questions.Item("Lower Rectangle Specify Type").CurrentStringValue
        End If
        If Not oGlass.Questions.Item("Custom Specify Direction") Is Nothing Then
            oDirection = oGlass.Questions.Item("Custom Specify Direction").CurrentStringValue
        Else
            oDirection = "Left to Right, Bottom to Top"
            If SpecifyType = "Daylight Opening (Left to Right, Top to Bottom)" Then oDirection = "Left to Right, Top to Bottom"

        End If
        Return oDirection

    End Function

    ''' <summary>
    ''' Turns the lite counts from GetNumberLitesWideHigh into the number of custom-specify
    ''' questions across and up. ShouldBeVisble reports whether the Custom Specify Type question
    ''' itself is visible.
    ''' </summary>
    Private Sub GetNumberCSQuestionsVisibleWideHigh(ByVal oGlass As Glass, ByRef NumVisQWide As Integer, ByRef NumVisQHigh As Integer, _
                        ByVal JoineryI As JoineryInfoSunburst, Optional ByRef ShouldBeVisble As Boolean = False)
        GetNumberLitesWideHigh(oGlass, NumVisQWide, NumVisQHigh, JoineryI)
        Dim SpecifyType As String
        SpecifyType = oGlass.Questions.Item("Custom Specify Type").CurrentStringValue
        If oGlass.Questions.Item("Custom Specify Type").Visible Then
            ShouldBeVisble = True
        Else
            ShouldBeVisble = False
        End If
        Select Case SpecifyType

            ' Baseline coordinates take one value per interior bar, so n lites give n - 1
            ' questions.
            Case "CL Coordinates from OS Glass (Baseline)", "CL Coordinates from OS Unit"
                NumVisQWide = NumVisQWide - 1
            Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)", _
                    "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"

                Select Case oGlass.GlassShape
                    Case WindowTypes.sbwEndCutOff, WindowTypes.sbwSemicircleSD, WindowTypes.sbwEndCutOffSD, WindowTypes.sbwTriangle, _
                        WindowTypes.sbwFullEllipseSD, WindowTypes.sbwDome, WindowTypes.sbwEyebrow, WindowTypes.sbwFullEllipse, _
                        WindowTypes.sbwTrapezoid, WindowTypes.sbwBullNose
                        ' For these shapes a single lite produces no width question at all.
                        If NumVisQWide = 1 Then
                            NumVisQWide = 0
                        End If
                    Case WindowTypes.sbwTopCutOff, WindowTypes.sbwQuarterCircleSD, _
                WindowTypes.sbwTopCutOffSD, WindowTypes.sbwQuarterEllipseSD, _
                WindowTypes.sbwQuarterEllipse, WindowTypes.sbwEyebrowTopCutOff
                '' OK as is


                End Select
            Case "Hub(s) Width", "Outside to Outside"
                Select Case oGlass.GlassShape
                    Case WindowTypes.sbwTopCutOff, WindowTypes.sbwQuarterCircleSD, WindowTypes.sbwTopCutOffSD, WindowTypes.sbwQuarterEllipseSD _
                            , WindowTypes.sbwQuarterEllipse, WindowTypes.sbwEyebrowTopCutOff _
                            , WindowTypes.sbwExpandible _
                            , WindowTypes.sbwDoubleCircle

                        ' Quarter and top cut-off shapes are not reduced by half, so each interior
                        ' bar keeps its own question.
                        NumVisQWide = NumVisQWide - 1
                    Case Else
                        ' Other shapes are counted on one half only: 7 lites give (7 - 1) / 2 = 3,
                        ' and 8 lites give 8 / 2 - 1 = 3.
                        If NumVisQWide Mod 2 = 1 Then
                            NumVisQWide = (NumVisQWide - 1) / 2
                        Else
                            NumVisQWide = (NumVisQWide / 2) - 1
                        End If
                End Select
        End Select

        ' When a lower rectangle pattern is on, height questions follow the rectangle's specify
        ' type instead of the hub-based type.
        If Not oGlass.Questions.Item("Lower Rectangle Specify Type") Is Nothing AndAlso ((SpecifyType = "Hub(s) Width" Or SpecifyType = "Outside to Outside") And _
                oGlass.Questions.Item("Lower Rectangle Pattern").CurrentStringValue = "Yes") Then
            SpecifyType = oGlass.Questions.Item("Lower Rectangle Specify Type").CurrentStringValue
        End If

        Select Case SpecifyType
            Case "CL Coordinates from OS Glass (Baseline)", "CL Coordinates from OS Unit"
                NumVisQHigh = NumVisQHigh - 1
            Case "CL Coordinates from OS Glass (Continuous)", _
                 "CL Coordinates from OS Unit (Continuous)", "Daylight Opening", _
                 "Daylight Opening (Left to Right, Top to Bottom)"
                ''OK as is
            Case "Hub(s) Width", "Outside to Outside"
                ' Hub-based types show no height questions. The exception is full ellipses with
                ' elliptical radius bars, which reuse the already-reduced width count.
                NumVisQHigh = 0
                Select Case oGlass.GlassShape
                    Case WindowTypes.sbwFullEllipseSD, WindowTypes.sbwFullEllipse
                        If oGlass.Questions.Item("Radius Bar Type").CurrentStringValue = "Elliptical" Then
                            NumVisQHigh = NumVisQWide
                        End If
                End Select
        End Select
        ' This test checks the window type rather than the glass shape. The perimeter option with
        ' a lower rectangle adds two width questions.
        If Me.window.WindowType = WindowTypes.sbwEllipseSD _
                AndAlso Not oGlass.Questions("Additional Rectangle Options") Is Nothing _
                AndAlso oGlass.Questions("Additional Rectangle Options").Visible _
                AndAlso InStr(oGlass.Questions.Item("Additional Rectangle Options").CurrentStringValue, "Perim") > 0 _
                AndAlso oGlass.Questions.Item("Lower Rectangle Pattern").CurrentStringValue = "Yes" _
                Then
            NumVisQWide = NumVisQWide + 2

        End If
    End Sub

    ''' <summary>
    ''' Derives lite counts from the radius-bar, hub and lower-rectangle answers for the shape that
    ''' GetGlassShape reports. Both counts are ByRef, so any shape or branch that assigns nothing
    ''' leaves the caller's value unchanged.
    ''' </summary>
    Private Sub GetNumberLitesWideHigh(ByVal oGlass As Glass, ByRef NumLitesWide As Integer, ByRef NumLitesHigh As Integer, _
                            ByVal JoineryT As JoineryInfoSunburst)
        Dim WindowType As WindowTypes
        GetGlassShape(oGlass, WindowType)
        Select Case WindowType
            Case WindowTypes.sbwBullNose, WindowTypes.sbwEyebrow, _
                    WindowTypes.sbwEyebrowEndCutOff, WindowTypes.sbwEyebrowTopCutOff, WindowTypes.sbwEndCutOff, _
                     WindowTypes.sbwEndCutOffSD, WindowTypes.sbwTopCutOff, WindowTypes.sbwTopCutOffSD, _
                                        WindowTypes.sbwTrapezoid

                Select Case oGlass.Questions.Item("Hub Type").CurrentStringValue
                    Case "Open Hub"
                        ' With 3 radius bars, an open hub gives 7 lites wide, while a closed or
                        ' other hub gives 8.
                        NumLitesWide = oGlass.Questions.Item("Number Of Radius Bars").CurrentFloatValue * 2 + 1
                    Case "Closed Hub"
                        NumLitesWide = oGlass.Questions.Item("Number Of Radius Bars").CurrentFloatValue * 2 + 2
                    Case Else
                        NumLitesWide = oGlass.Questions.Item("Number Of Radius Bars").CurrentFloatValue * 2 + 2
                End Select
                ' Only elliptical radius bars make eyebrow and bullnose heights match the width.
                ' Top and end cut-offs get one lite more than the radius bars, and the other
                ' shapes in this group keep the incoming height.
                If WindowType = WindowTypes.sbwEyebrow Or WindowType = WindowTypes.sbwBullNose Then
                    If Not oGlass.Questions.Item("Radius Bar Type") Is Nothing AndAlso oGlass.Questions.Item("Radius Bar Type").CurrentStringValue = "Elliptical" Then
                        NumLitesHigh = NumLitesWide
                    End If
                ElseIf WindowType = WindowTypes.sbwTopCutOff Or WindowType = WindowTypes.sbwEndCutOff Then
                    NumLitesHigh = oGlass.Questions.Item("Number Of Radius Bars").CurrentFloatValue + 1

                End If

            Case WindowTypes.sbwSemicircleSD, WindowTypes.sbwQuarterEllipseSD, WindowTypes.sbwExpandible, WindowTypes.sbwQuarterCircleSD
                ' A ladder pattern whose horizontal bars answer lacks "Bottom" is fixed at three
                ' lites wide.
                If JoineryT.PatternTypeInfo = PatternType.Ladder And InStr(oGlass.Questions("Horizontal Bars").CurrentStringValue, "Bottom") = 0 Then
                    NumLitesWide = 3
                ElseIf oGlass.Questions.Item("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                    ' CParallel uses Number Wide as given and LParallel adds one. Any other
                    ' reference leaves NumLitesWide as it came in.
                    If JoineryT.WideHighReference = BasePatternLibrary.WideHighReference.CParallel Then
                        NumLitesWide = oGlass.Questions.Item("Number Wide").CurrentFloatValue
                    ElseIf JoineryT.WideHighReference = BasePatternLibrary.WideHighReference.LParallel Then
                        NumLitesWide = oGlass.Questions.Item("Number Wide").CurrentFloatValue + 1

                    End If

                ElseIf oGlass.Questions.Item("Number Of Radius Bars").CurrentFloatValue > 0 Then
                    Select Case oGlass.Questions.Item("Hub Type").CurrentStringValue
                        Case "Open Hub"
                            NumLitesWide = oGlass.Questions.Item("Number Of Radius Bars").CurrentFloatValue * 2 + 1
                        Case Else
                            NumLitesWide = oGlass.Questions.Item("Number Of Radius Bars").CurrentFloatValue * 2 + 2
                    End Select

                End If
                If oGlass.Questions.Item("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                    NumLitesHigh = oGlass.Questions.Item("Number High").CurrentFloatValue
                    ' From the outer case, only Expandible, SemicircleSD and the two quarter
                    ' shapes reach here. Expandible adds radius bars + 1, semicircle adds nothing
                    ' and the quarter shapes add one.
                    Select Case WindowType
                        Case WindowTypes.sbwEllipseSD, WindowTypes.sbwExpandible
                            NumLitesHigh = NumLitesHigh + oGlass.Questions.Item("Number Of Radius Bars").CurrentFloatValue + 1
                        Case WindowTypes.sbwSemicircleSD
                        Case WindowTypes.sbwQuarterCircleSD, WindowTypes.sbwQuarterEllipseSD, WindowTypes.sbwFullCircleSD _
                                , WindowTypes.sbwFullEllipseSD, WindowTypes.sbwFullCircle, WindowTypes.sbwFullEllipse

                            NumLitesHigh = NumLitesHigh + 1


                    End Select

                Else
                    ' Without a lower rectangle, these shapes have no lites counted in height.
                    NumLitesHigh = 0
                End If


            Case WindowTypes.sbwDome, WindowTypes.sbwPalladianStyle, WindowTypes.sbwTriangleDomeTopCutOff
                ' Dome-type shapes use radius bars + 1 both ways, for example 3 by 3 for two
                ' radius bars.
                NumLitesWide = oGlass.Questions.Item("Number Of Radius Bars").CurrentFloatValue + 1
                NumLitesHigh = oGlass.Questions.Item("Number Of Radius Bars").CurrentFloatValue + 1
            Case WindowTypes.sbwTriangleEndCutOff, WindowTypes.sbwTriangleTopCutOff, WindowTypes.sbwTriangle
                ' A triangle ladder is fixed at two lites wide, and its height stacks Number High
                ' on top of radius bars + 1.
                If JoineryT.PatternTypeInfo = PatternType.Ladder And InStr(oGlass.Questions("Horizontal Bars").CurrentStringValue, "Bottom") = 0 Then
                    NumLitesWide = 2
                    NumLitesHigh = oGlass.Questions.Item("Number High").CurrentFloatValue
                    NumLitesHigh = NumLitesHigh + oGlass.Questions.Item("Number Of Radius Bars").CurrentFloatValue + 1
                ElseIf oGlass.Questions.Item("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                    If JoineryT.WideHighReference = BasePatternLibrary.WideHighReference.CParallel Then
                        NumLitesWide = oGlass.Questions.Item("Number Wide").CurrentFloatValue
                    ElseIf JoineryT.WideHighReference = BasePatternLibrary.WideHighReference.LParallel Then
                        NumLitesWide = oGlass.Questions.Item("Number Wide").CurrentFloatValue + 1

                    End If

                    NumLitesHigh = oGlass.Questions.Item("Number High").CurrentFloatValue
                    NumLitesHigh = NumLitesHigh + oGlass.Questions.Item("Number Of Radius Bars").CurrentFloatValue + 1
                Else
                    ' Plain triangles are square in lites, for example 3 by 3 for two radius bars.
                    NumLitesWide = oGlass.Questions.Item("Number Of Radius Bars").CurrentFloatValue + 1
                    NumLitesHigh = NumLitesWide
                End If
        End Select

    End Sub

#Region " Get SpecifyDLO Width Height "
    ''' <summary>
    ''' Returns in DLOHeight the glass daylight-opening height, reduced for semicircle and
    ''' quarter-circle SD glass and shifted by the springline bar offset from the joinery settings.
    ''' </summary>
    Private Sub GetSpecifyDLOWidthHeight(ByVal oGlass As Glass, ByRef DLOHeight As Single)

        Dim JoineryT As JoineryInfoSunburst = GetJoineryTypeForPatternSunburst(oGlass)

        Dim BarThickness As Single = Me.Grilleapp.BarThickness

        Dim HeightFromTop As Single

        ' The top-glass measurement is preferred, and cut-off windows fall back to the
        ' springline-to-bottom dimension. Otherwise HeightFromTop stays zero.
        If Not Me.window.Dimensions.FindByType(MeasurementTypes.HeightFromTopGlassXtoTop) Is Nothing Then
            HeightFromTop = Me.window.Dimensions.FindByType(MeasurementTypes.HeightFromTopGlassXtoTop).Value
        ElseIf (Me.window.WindowType = WindowTypes.sbwEndCutOff Or Me.window.WindowType = WindowTypes.sbwTopCutOff) _
                AndAlso Not Me.window.Dimensions.FindByType(MeasurementTypes.SpringingLineToBottom) Is Nothing Then
            HeightFromTop = Me.window.Dimensions.FindByType(MeasurementTypes.SpringingLineToBottom).Value
        End If

        DLOHeight = oGlass.DOHeight
        Select Case oGlass.GlassShape
            Case WindowTypes.sbwEyebrow, WindowTypes.sbwEndCutOffSD, WindowTypes.sbwBullNose

            Case WindowTypes.sbwSemicircleSD
                ' Removing the radius leaves the straight leg. For example, DOHeight 50, DOWidth
                ' 40 and an offset of 0.5 give 50 - 20 + 0.5 = 30.5.
                DLOHeight = DLOHeight - oGlass.DOWidth / 2
                DLOHeight = DLOHeight + JoineryT.SpringlineBarOffset
            Case WindowTypes.sbwEyebrowTopCutOff, WindowTypes.sbwTopCutOffSD

            Case WindowTypes.sbwQuarterCircleSD
                ' Takes the window bottom minus the window width and adds HeightFromTop. The
                ' result is then made relative to the glass daylight-opening start and shifted by
                ' the springline bar offset.
                DLOHeight = Me.window.StartY + Me.window.Height - Me.window.Width + HeightFromTop - oGlass.DOStartY + JoineryT.SpringlineBarOffset

        End Select

    End Sub
#End Region

    ''' <summary>
    ''' Gives the solid hub's width and height in SHWidth and SHHeight. These are computed from the
    ''' hub radius and offsets when a radius is set, and copied from explicit settings otherwise.
    ''' </summary>
    Private Sub GetStandardSpecifyHubWidthHeight(ByVal oGlass As Glass, ByRef JoineryT As JoineryInfoSunburst, _
                                                ByRef SHWidth As Single, ByRef SHHeight As Single)
        Dim WindowType As WindowTypes

        ' A glass shape of zero falls back to the window's type.
        If oGlass.GlassShape = 0 Then
            WindowType = Me.window.WindowType
        Else
            WindowType = oGlass.GlassShape
        End If

        If JoineryT.SolidhubSettings.SolidHubRadius > 0 Then
            Select Case WindowType
                Case WindowTypes.sbwEndCutOff, WindowTypes.sbwSemicircleSD, WindowTypes.sbwEndCutOffSD, WindowTypes.sbwTriangle, _
                        WindowTypes.sbwDome, WindowTypes.sbwEyebrow, WindowTypes.sbwTrapezoid, WindowTypes.sbwBullNose
                    ' For centered shapes, the height is the part of the radius above the offset
                    ' and the width is the chord at that offset. With r = 5 and offset 3, this
                    ' gives height 2 and width 8.
                    SHHeight = JoineryT.SolidhubSettings.SolidHubRadius - JoineryT.SolidhubSettings.SolidHubOffsetFromDO
                    SHWidth = 2 * Sqrt(JoineryT.SolidhubSettings.SolidHubRadius ^ 2 - JoineryT.SolidhubSettings.SolidHubOffsetFromDO ^ 2)
                Case WindowTypes.sbwTopCutOff, WindowTypes.sbwQuarterCircleSD, WindowTypes.sbwTopCutOffSD, _
                    WindowTypes.sbwQuarterEllipseSD, WindowTypes.sbwQuarterEllipse, _
                        WindowTypes.sbwEyebrowTopCutOff
                    With JoineryT
                        ' Quarter shapes measure to one side only. With r = 5, offset 3 and X
                        ' offset 0, height = 5 - 3 = 2 and width = 4 - 0 = 4. An offset larger
                        ' than the radius makes Sqrt return NaN.
                        SHHeight = Sqrt(.SolidhubSettings.SolidHubRadius ^ 2 - .SolidhubSettings.SolidHubXOffsetFromDO ^ 2) - .SolidhubSettings.SolidHubOffsetFromDO
                        SHWidth = Sqrt(.SolidhubSettings.SolidHubRadius ^ 2 - .SolidhubSettings.SolidHubOffsetFromDO ^ 2) - .SolidhubSettings.SolidHubXOffsetFromDO
                    End With
                Case WindowTypes.sbwTriangleDomeTopCutOff, WindowTypes.sbwPalladianStyle, _
                        WindowTypes.sbwSemiEllipseSD

                ' Full shapes set only the width, to the diameter, and SHHeight keeps the caller's
                ' value. The triangle, Palladian and semi-ellipse cases above assign neither
                ' value.
                Case WindowTypes.sbwFullCircle, WindowTypes.sbwFullEllipseSD, WindowTypes.sbwFullEllipse
                    With JoineryT
                        SHWidth = 2 * .SolidhubSettings.SolidHubRadius
                    End With


            End Select
        Else
            ' Without a hub radius, the configured width and height are copied unchanged for every
            ' shape.
            SHWidth = JoineryT.SolidhubSettings.SolidHubWidth
            SHHeight = JoineryT.SolidhubSettings.SolidHubHeight
        End If

    End Sub


End Class
