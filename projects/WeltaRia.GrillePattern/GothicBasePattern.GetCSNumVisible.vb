' Works out how many grille lites show on gothic-shaped glass, and where the springline horizontal
' sits, from the glass's question answers; it also declares the gothic data classes used by the
' pattern. GetCSNumVisible turns Number Wide and Number High, the specify types and the lower
' rectangle answers into adjusted counts, returned through its ByRef parameters.
' SetSpringlineHorizontalChanged chooses the horizontal index at the springline from the specify
' direction. It then writes a System-answered position for that horizontal. It and GetRPO both
' read the class's shared window field for dimensions and shape.
Imports System.Math
Imports WeltaRia

Partial Public MustInherit Class GothicBasePattern
    Inherits PatternLibrary

#Region "Gothic Integrated Interior"

    ''' <summary>
    ''' Intermediate values stay in locals and are copied to the ByRef outputs only at the end.
    ''' SpecifyType stays empty unless Grille Division Type contains "Specify", and in that case the
    ''' Case Else branches set both counts to 0.
    ''' </summary>
    Private Sub GetCSNumVisible(ByVal oGlass As Glass, ByRef NumVisWide As Integer, ByRef NumVisHigh As Integer, ByVal joinery As JoineryInfo)
        Dim NumVisHigh2 As Integer
        Dim NumVisWide2 As Integer
        Dim PhantomPattern As Boolean
        Dim SpecifyType As String = String.Empty
        Dim lrpattern As Question
        lrpattern = oGlass.Questions("Lower Rectangle Pattern")
        ' A phantom lower pattern is detected by substring, so any visible answer containing
        ' "Phantom" counts.
        If Not IsNothing(lrpattern) AndAlso lrpattern.Visible = True AndAlso InStr(lrpattern.CurrentStringValue, "Phantom") > 0 Then
            PhantomPattern = True
        End If
        GrillePatternHelperFunctions.ValidateCurrentAnswer(oGlass.Questions("Custom Specify Type"))
        If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Then
            SpecifyType = oGlass.Questions("Custom Specify Type").CurrentStringValue
        End If
        ' CType to Integer rounds rather than truncates, so a float answer of 2.5 becomes 2 and
        ' 3.5 becomes 4.
        NumVisWide2 = CType(oGlass.Questions("Number Wide").CurrentFloatValue, Integer)
        NumVisHigh2 = CType(oGlass.Questions("Number High").CurrentFloatValue, Integer)
        ' Section-based wide/high references count one more column than the answer gives. The
        ' baseline CL cases below subtract it again, so for them the net change is zero.
        If joinery.WideHighReference = BasePatternLibrary.WideHighReference.WideHighSections Then
            NumVisWide2 = NumVisWide2 + 1
        End If
        Select Case SpecifyType
            Case "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)"
                NumVisWide2 = (NumVisWide2 - 1)
            Case "Daylight Opening"
            Case "Daylight Opening (Left to Right, Top to Bottom)"
            Case "CL Coordinates from OS Glass (Continuous)"
            Case "CL Coordinates from OS Unit (Continuous)"
            ' Hub and outside-to-outside counts are halved. For example, 6 gives 6/2-1 = 2 and 5
            ' gives (5-1)/2 = 2, so adjacent even and odd answers can yield the same count.
            Case "Hub(s) Width", "Outside to Outside"
                Select Case NumVisWide2 Mod 2
                    Case 0
                        NumVisWide2 = CType((NumVisWide2 / 2), Integer) - 1
                    Case 1
                        NumVisWide2 = CType(((NumVisWide2 - 1) / 2), Integer)
                    Case Else
                End Select
            Case Else
                NumVisWide2 = 0
        End Select
        ' For hub types, the height is then governed by the lower rectangle's own specify type
        ' when that question exists. If that answer matches none of the cases below, the height
        ' becomes 0; if the question is absent, the height is left as answered.
        If (SpecifyType = "Hub(s) Width" Or SpecifyType = "Outside to Outside") And Not oGlass.Questions("Lower Rectangle Specify Type") Is Nothing Then
            SpecifyType = oGlass.Questions("Lower Rectangle Specify Type").CurrentStringValue
        End If
        Select Case SpecifyType
            Case "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)"
                ' Baseline CL counts drop one row unless a lower rectangle is present ("Yes") or
                ' phantom. For example, Number High 3 with lower pattern "No" gives 2.
                If (IsNothing(lrpattern) OrElse lrpattern.CurrentStringValue <> "Yes") And PhantomPattern = False Then
                    NumVisHigh2 = CType((NumVisHigh2 - 1), Integer)
                End If
            Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
                ' AndAlso binds tighter than Or here, so a phantom lower pattern adds one row even
                ' when "Lower Rectangle Pattern" is hidden or not "Yes".
                If Not IsNothing(lrpattern) AndAlso lrpattern.CurrentStringValue = "Yes" AndAlso lrpattern.Visible = True Or PhantomPattern = True Then
                    NumVisHigh2 = CType((NumVisHigh2 + 1), Integer)
                End If
            Case "Hub(s) Width", "Outside to Outside"
            Case Else
                NumVisHigh2 = 0
        End Select

        NumVisWide = NumVisWide2
        NumVisHigh = NumVisHigh2

    End Sub

    Private Sub SetSpringlineHorizontalChanged(ByVal oGlass As Glass)
        Dim ShapeType As WindowTypes
        Dim FacingType As FacingTypes
        Dim NotIMPs As Integer
        Dim JoineryInfo As GothicBasePattern.JoineryInfoGothic

        Dim divisioninterval1 As Single
        Dim DOHeight As Single
        Dim thickness As Single

        JoineryInfo = GetJoineryTypeForPatternGothic(oGlass)
        GetGlassShape(oGlass, ShapeType, FacingType)

        Dim SpecifyType As String = oGlass.Questions("Custom Specify Type").CurrentStringValue
        Dim SpecifyDirection As String
        If Not oGlass.Questions("Custom Specify Direction") Is Nothing Then
            SpecifyDirection = oGlass.Questions("Custom Specify Direction").CurrentStringValue
        Else
            SpecifyDirection = "Left to Right, Bottom to Top"
            If SpecifyType = "Daylight Opening (Left to Right, Top to Bottom)" Then
                SpecifyDirection = "Left to Right, Top to Bottom"
            End If
        End If
        Select Case ShapeType

            Case WindowTypes.Gothic4SplinePoint, WindowTypes.Gothic3SplinePointed, WindowTypes.GothicRectangle, WindowTypes.Gothic3SplineRound, WindowTypes.GothicCornerLeft, WindowTypes.GothicCornerRight, WindowTypes.GothicFullCircle
                ' Counting bottom to top, the springline horizontal is the one above all Number
                ' High rows, so Number High 3 selects index 4. Counting top to bottom, it is the
                ' first horizontal.
                If InStr(SpecifyDirection, "Bottom to Top") > 0 Then
                    NotIMPs = CInt(oGlass.Questions("Number High").CurrentFloatValue + 1)
                Else
                    NotIMPs = 1
                End If

                ' DOHeight and divisioninterval1 are passed through GetDOHeight and are used
                ' afterwards for the daylight opening position.
                GetDOHeight(oGlass, window, DOHeight, divisioninterval1, JoineryInfo)

                If JoineryInfo.DivisionType = BasePatternLibrary.DivisionType.Muntins Then
                    thickness = Grilleapp.BarThickness
                End If
                Select Case SpecifyType
                    ' Only daylight-opening and continuous CL types get a springline position.
                    ' Baseline and hub types leave the questions untouched.
                    Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
                        If Not oGlass.Questions("Horizontal Changed " & NotIMPs) Is Nothing Then
                            ' The "Soft True" flag is set whenever the indexed Horizontal Changed
                            ' question exists, even for shapes where test stays 0 and no position
                            ' is written.
                            oGlass.Questions("Horizontal Changed " & NotIMPs).SetCurrentStringValueAndAnsweredBy("Soft True", AnsweredBy.System)

                            Dim test As Single
                            ' Only three shapes give test a value. The rectangle, three-spline
                            ' round and corner gothic shapes leave it at 0, which skips the
                            ' position update.
                            Select Case ShapeType

                                Case WindowTypes.Gothic4SplinePoint
                                    ' For a four-spline pointed window, height 60 and width 40
                                    ' give test = 60 - 20 = 40.
                                    test = (window.Height - (window.Width / 2))
                                Case WindowTypes.Gothic3SplinePointed
                                    test = (window.Dimensions.FindByType(MeasurementTypes.GothicRadius).Value)
                                Case WindowTypes.GothicFullCircle
                                    test = window.Dimensions.FindByType(MeasurementTypes.GothicRadius).Value
                            End Select
                            If test > 0 Then
                                Select Case SpecifyType
                                    Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
                                        ' Every branch measures from window.StartY. The
                                        ' unit-continuous branch therefore reduces to
                                        ' window.Height, and the glass-continuous branch to the
                                        ' glass top's offset from the window's StartY.
                                        oGlass.Questions("Horizontal Specify " & NotIMPs).SetCurrentFloatValueAndAnsweredBy((divisioninterval1 + DOHeight - window.StartY), AnsweredBy.System)
                                    Case "CL Coordinates from OS Glass (Continuous)"
                                        oGlass.Questions("Horizontal Specify " & NotIMPs).SetCurrentFloatValueAndAnsweredBy((((oGlass.StartY + oGlass.Height) - window.StartY)), AnsweredBy.System)
                                    Case "CL Coordinates from OS Unit (Continuous)"
                                        oGlass.Questions("Horizontal Specify " & NotIMPs).SetCurrentFloatValueAndAnsweredBy((((window.StartY + (window.Height)) - window.StartY)), AnsweredBy.System)
                                End Select

                                ' The gothic head size is subtracted after the base value is
                                ' written. With the unit-continuous example (height 60, test 40),
                                ' the horizontal lands at 20. This assignment sets
                                ' CurrentFloatValue directly instead of going through
                                ' SetCurrentFloatValueAndAnsweredBy.
                                oGlass.Questions("Horizontal Specify " & NotIMPs).CurrentFloatValue = oGlass.Questions("Horizontal Specify " & NotIMPs).CurrentFloatValue - test

                            End If
                        End If

                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Returns 0 when the window has no Radius dimension and is neither a two-spline pointed nor a
    ''' round-top gothic with a GothicRadius.
    ''' </summary>
    Private Function GetRPO() As Single

        Dim RPO As Single
        If (Not (window.Dimensions.FindByType(MeasurementTypes.Radius) Is Nothing)) Then
            RPO = window.Dimensions.FindByType(MeasurementTypes.Radius).Value
        ElseIf (window.WindowType = WindowTypes.Gothic2SplinePoint Or window.WindowType = WindowTypes.GothicRoundTop) AndAlso Not window.Dimensions.FindByType(MeasurementTypes.GothicRadius) Is Nothing Then
            RPO = window.Dimensions.FindByType(MeasurementTypes.GothicRadius).Value
        End If
        ' For two-spline pointed windows, any radius read above is overwritten with height minus
        ' half width. For example, height 50 and width 40 give 30.
        If (window.WindowType = WindowTypes.Gothic2SplinePoint) Then
            RPO = (window.Height - (window.Width / 2))
        End If
        Return RPO
    End Function

#Region "Structures"

    ''' <summary>
    ''' Extends the base joinery settings with gothic values such as radius, step, offset and
    ''' lower-rectangle flags. These are filled in via GetJoineryTypeForPatternGothic.
    ''' </summary>
    Public Class JoineryInfoGothic
        Inherits BasePatternLibrary.JoineryInfo
        Public EyebrowMultiplier As Single
        Public LowerRectangleMinimumDLOLegHeight As Single
        Public SpringlineBarOffset As Single
        Public LowerRectangleYes_NoValid As Boolean
        Public PhantomSpringlineBarValid As Boolean
        Public UnlockLowerPattern As Boolean
        Public GothicRadius As Single
        Public GothicYStart As Single
        Public GothicYOffset As Single
        Public GothicNoCross As Boolean
        Public GothicHeadOffset As Single
        Public GothicStemThickness As Single
        Public GothicStartstep As Single
        Public GothicEndStep As Single
        Public GothicStepDistance As Single
        Public GothicStepIncrement As Single
        Public CornerGothicValid As Boolean
        Public CornerGothicOffset As Single
        Public VertToSpringline As Boolean
        Public MatchTopEdgeDLO As Boolean
        Public MatchDLOOffset As Single
        Public MinDistanceToRadius As Single
        Public RectangleAppliedAsSunburst As Boolean
        Public GothicDivisionRatio As Single
    End Class

    Public Class StandardsPropertiesGothic
        Inherits BasePatternLibrary.StandardsProperties
        Public NumberofGothicLites As Integer
        Public HorizontalBars As String
        Public AdditionalRectOptions As String

        ''' <summary>
        ''' Passes the glass to the base constructor only. The gothic fields start at their
        ''' defaults.
        ''' </summary>
        Public Sub New(ByVal CurrentGlass As Glass)
            MyBase.New(CurrentGlass)
        End Sub

    End Class

    ''' <summary>
    ''' Holds the working state for laying out a gothic pattern: window dimensions, bar thicknesses,
    ''' temporary bounds, the springline bar, and separate lists for all, horizontal, vertical and
    ''' gothic bars.
    ''' </summary>
    Public Class ApplyLayoutPropertiesGothic
        Inherits BasePatternLibrary.ApplyLayoutProperties
        Public WindowWidth As Single
        Public WindowHeight As Single
        Public DivBarThickness As Single
        Public BarThickness As Single
        Public SprBarThickness As Single
        Public PhantomSprlineBar As Boolean
        Public TempStartY As Single
        Public TempEndY As Single
        Public TempWidth As Single
        Public TempHeight As Single
        Public TempSide As Single
        Public RPO As Single
        Public Segments As SegmentList
        Public HeightO As Single                                'convex/concave
        Public WidthO As Single                                 'convex/concave 
        Public oSurroundGlass As Glass
        Public oSpacerGlass As Glass

        ''' <summary>
        ''' Each instance creates its own empty bar lists, so separate layout runs do not share
        ''' bars.
        ''' </summary>
        Public oGBList As New GrilleBarList
        Public HorizontalBarList As New GrilleBarList
        Public VerticalBarList As New GrilleBarList
        Public GothicBarList As New GrilleBarList

        Public OrigSprLineBar As GrilleBar
        Public sprlinebar As GrilleBar
        Public BarStartX As Single
        Public BarStartY As Single
        Public BarEndX As Single
        Public BarEndY As Single
    End Class
#End Region

#End Region

End Class
