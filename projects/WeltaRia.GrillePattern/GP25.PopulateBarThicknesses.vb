Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports TormeVex
Partial Public Class GP25
    Inherits clsGrillePattern
    'This pattern is for a segmented hub window

#Region "Global Variables"
    'Joinery Info Variable


#End Region

    Private Function PopulateBarThicknesses(ByVal oGlass As Glass, ByRef CurrentJoinery As JoineryInfo, ByVal Orientation As String, ByVal CountToPopulate As Integer, ByVal defaultBarThickness As Single, Optional ByRef TotalBarThickness As Single = 0) As Single()
        'Function initializes an Array of bar thicknesses...
        'This function assumes a square lite and all checkrails that are broken by a muntin or a bar beg are equal to thickness of the muntin and/or different bar type thickness

        Dim aBarT() As Single = Nothing

        'working variables for making the array
        Dim i As Integer = 0

        TotalBarThickness = 0

        ' ReDim takes an upper bound, so the array always holds CountToPopulate + 1 entries. A
        ' count of 3 gives indexes 0 to 3 and reads the questions "<Orientation> Applied 1"
        ' through "<Orientation> Applied 4". A negative count is clamped to 0, so the array
        ' still gets one entry.
        If CountToPopulate < 0 Then
            CountToPopulate = 0
        End If

        'Setting to countToPopulate
        ReDim aBarT(CountToPopulate)

        Dim oQ As Question
        'populating each bar with appropriate thickness
        For i = 0 To UBound(aBarT)
            oQ = Nothing
            oQ = oGlass.Questions(Orientation & " Applied " & i + 1)

            ' When no "Applied" question exists for an index, that entry keeps the Single
            ' default of 0 rather than defaultBarThickness, so it adds nothing to the total.
            If Not oQ Is Nothing Then
                ' Only the backend name "Yes" selects the checkrail thickness; any other
                ' answer uses the default. IIf evaluates both arguments whatever the answer,
                ' and the question must have a current answer.
                aBarT(i) = IIf(oQ.CurrentAnswer.BackendName = "Yes", CurrentJoinery.CheckrailThickness, defaultBarThickness)
            End If

        Next

        'getting the total of the bar widths in aBarT
        TotalBarThickness = TotalBarWidths(aBarT, False, CurrentJoinery)

        Return aBarT

    End Function

    ''' <summary>
    ''' Sums an array of bar widths, and a Nothing array gives 0. The function name serves as
    ''' the running total, which starts at 0.
    ''' </summary>
    Private Function TotalBarWidths(ByVal aBarT() As Single, ByVal ForDivisionCalculations As Boolean, ByRef JoineryI As JoineryInfo) As Single
        'Check for array first!
        '=====================
        If Not aBarT Is Nothing Then
            Dim i As Integer
            Dim CheckRailThickness As Single = 0

            For i = 0 To UBound(aBarT)
                'initialize value
                CheckRailThickness = aBarT(i)

                ' In division calculations, a bar whose width exactly equals the checkrail
                ' thickness is counted at CheckRailThickness_ForDivision instead. This happens
                ' only when that value is positive and differs from the checkrail thickness.
                ' Example: with checkrail 0.75 and for-division 0.5, bars of 0.75 and 1.0 give
                ' 1.5 here but 1.75 otherwise. The match is an exact Single comparison, so any
                ' bar of that width is swapped.
                If ForDivisionCalculations AndAlso JoineryI.CheckRailThickness_ForDivision > 0 AndAlso JoineryI.CheckRailThickness_ForDivision <> JoineryI.CheckrailThickness AndAlso JoineryI.CheckrailThickness = CheckRailThickness Then
                    CheckRailThickness = JoineryI.CheckRailThickness_ForDivision
                End If
                TotalBarWidths += CheckRailThickness
            Next
        End If

        Return TotalBarWidths
    End Function

    ''' <summary>
    ''' The first answer that either is the current answer or has the same string value decides
    ''' the outcome. If that answer is hidden, the first visible answer becomes current; if none
    ''' is visible, nothing changes. When no answer matches, the question is left as it is.
    ''' </summary>
    Private Sub ValidateCurrentAnswer(ByVal oQ As Question)
        'checks if the stringvalue matches a visible answer
        '===================================================
        Dim oA As Answer
        Dim oA2 As Answer

        'Find Matching Answer
        For Each oA In oQ.Answers
            If Not IsNothing(oQ.CurrentAnswer) AndAlso oQ.CurrentAnswer Is oA Then
                If Not oA.Visible Then
                    'If Not matching answer, check if first visible answer is a match
                    'if so set that one as the the answer
                    For Each oA2 In oQ.Answers
                        If oA2.Visible Then
                            oQ.CurrentAnswer = oA2
                            Exit For
                        End If
                    Next
                End If

                'Ending sub since the the current answer is valid
                Exit Sub

            ElseIf oQ.CurrentStringValue = oA.StringValue Then
                If Not oA.Visible Then
                    'If Not matching answer, check if first visible answer is a match
                    'if so set that one as the the answer
                    For Each oA2 In oQ.Answers
                        If oA2.Visible Then
                            oQ.CurrentAnswer = oA2
                            Exit For
                        End If
                    Next
                End If

                'Ending sub since the the current answer is valid
                Exit Sub

            End If
        Next
    End Sub

    ''' <summary>
    ''' Only CBO and RBL questions are checked. A question with no current answer gets the first
    ''' visible one. Otherwise the first answer with the same backend name is checked, and if it
    ''' is hidden, the first visible answer replaces it. With no visible answers or no backend
    ''' name match, the question is unchanged.
    ''' </summary>
    Private Sub ValidateCurrentAnswers(ByVal oGlass As Glass)
        'checks all questions if a current answer is valid
        Dim oQ As Question
        Dim oA As Answer
        Dim oA2 As Answer

        For Each oQ In oGlass.Questions
            Select Case oQ.QuestionType
                Case QuestionTypes.CBO, QuestionTypes.RBL
                    If oQ.CurrentAnswer Is Nothing Then
                        'if no current answer then search for the first visible answer
                        For Each oA In oQ.Answers
                            If oA.Visible Then
                                oQ.CurrentAnswer = oA
                                Exit For
                            End If
                        Next
                    Else
                        'Find Matching Answer
                        For Each oA In oQ.Answers
                            If oA.BackendName = oQ.CurrentAnswer.BackendName Then
                                If Not oA.Visible Then
                                    'If Not matching answer, check if first visible answer is a match
                                    'if so set that one as the the answer
                                    For Each oA2 In oQ.Answers
                                        If oA2.Visible Then
                                            oQ.CurrentAnswer = oA2
                                            Exit For
                                        End If
                                    Next
                                End If

                                'found match
                                Exit For
                            End If
                        Next
                    End If

            End Select
        Next
    End Sub

    ''' <summary>
    ''' Rounds Number to the nearest multiple of RoundTolerance in two steps. It first snaps to
    ''' a 0.00001 grid in Double, so binary noise just below a half step does not decide the
    ''' result, and then rounds to the tolerance. Example: 3.53 with 0.0625 is 56.48 steps,
    ''' which rounds to 56, giving 3.5. Math.Round sends exact halves to the even neighbour, so
    ''' 2.5 steps become 2. A RoundTolerance of 0 gives NaN.
    ''' </summary>
    Public Function RoundNearest(ByVal Number As Single, ByVal RoundTolerance As Single) As Single
        'this function fixes a rounding problem in .net where the place after the half value (i.e 3.5 to 3.49999)
        'is important.  1/16" decimal place is a tolerance being used for this cad window


        Dim Tolerance = 0.00001
        Dim PreCalc As Double

        'This line caused where numbers like 7.312499999999999E-02 to become 7.3125000000000002E-02 and would thereofore not round to 0.0X.
        PreCalc = System.Math.Round(Number / Tolerance) * Tolerance


        Return CType(System.Math.Round(PreCalc / RoundTolerance) * RoundTolerance, Single)

    End Function

    ''' <summary>
    ''' Sets NumLitesWide, and for the rectangle and ellipse-top shapes also NumLitesHigh, from
    ''' the glass questions. Shapes not listed here, and the high count for hub and dome shapes,
    ''' keep whatever the caller passed in.
    ''' </summary>
    Private Sub GetNumberLitesWideHigh(ByVal oGlass As Glass, ByRef NumLitesWide As Integer, ByRef NumLitesHigh As Integer)
        Dim jType As JoineryInfo = GetPatternJoineryType(Nothing)
        Dim sHubType As String

        Select Case window.WindowType
            Case WindowTypes.Triangle_Hub, WindowTypes.Bent_Pentagon_Hub, _
            WindowTypes.Pentagon_Hub, WindowTypes.Hexagon_Hub, WindowTypes.Bent_Hexagon_Hub, _
            WindowTypes.Octagon_Hub

                sHubType = oGlass.Questions("Hub Type").CurrentStringValue

                If sHubType = "Open Hub" Then
                    ' An open hub gives 2n + 1 lites for n radius bars, so 3 bars give 7.
                    ' Closed and any other hub type give 2n + 2, so 8. The Single result is
                    ' converted to Integer on assignment, which rounds halves to even.
                    NumLitesWide = (oGlass.Questions("Number of Radius Bars").CurrentFloatValue * 2) + 1

                ElseIf sHubType = "Closed Hub" Then
                    NumLitesWide = (oGlass.Questions("Number of Radius Bars").CurrentFloatValue * 2) + 2
                Else
                    NumLitesWide = (oGlass.Questions("Number of Radius Bars").CurrentFloatValue * 2) + 2
                End If

            Case WindowTypes.Rectangle_Ellipse_Top, WindowTypes.Rectangle_Bent_Ellipse_Top, _
             WindowTypes.Square_Ellipse_Top, WindowTypes.Square_Bent_Ellipse_Top

                If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                    ' In Number_Of_Bars mode the answer counts bars, so one more lite is
                    ' added: 4 bars give 5 lites. Any other WideHighReference leaves
                    ' NumLitesWide unchanged.
                    If jType.WideHighReference = WideHighReference.Daylight_Opening Then
                        'Use Daylight Opening Measurements
                        NumLitesWide = oGlass.Questions("Number Wide").CurrentFloatValue
                    ElseIf jType.WideHighReference = WideHighReference.Number_Of_Bars Then
                        'Because of the Segmented Window RevCloud pattern we need to add one for the 
                        'number of lites wide, because lower rectangle you base the calculations on the
                        'Radius Box
                        NumLitesWide = CInt(oGlass.Questions("Number Wide").CurrentFloatValue) + 1
                    End If

                Else
                    'calculations are not based on radius box
                    sHubType = oGlass.Questions("Hub Type").CurrentStringValue

                    If sHubType = "Open Hub" Then
                        NumLitesWide = (oGlass.Questions("Number of Radius Bars").CurrentFloatValue * 2) + 1

                    Else
                        NumLitesWide = (oGlass.Questions("Number of Radius Bars").CurrentFloatValue * 2) + 2
                    End If

                End If
                NumLitesHigh = CType(oGlass.Questions("Number High").CurrentFloatValue, Integer)
            Case WindowTypes.Dome_Rectangle, WindowTypes.Dome_Square, WindowTypes.Dome_Ellipse_Circle
                ' Dome shapes have one lite more than radius bars: 5 bars give 6.
                NumLitesWide = (oGlass.Questions("Number of Radius Bars").CurrentFloatValue + 1)

            Case WindowTypes.Rectangle, WindowTypes.Rectangle_Bent_Sides, WindowTypes.Square
                If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                    If jType.WideHighReference = WideHighReference.Daylight_Opening Then
                        'Use Daylight Opening Measurements
                        NumLitesWide = oGlass.Questions("Number Wide").CurrentFloatValue
                    ElseIf jType.WideHighReference = WideHighReference.Number_Of_Bars Then
                        'Because of the Segmented Window RevCloud pattern we need to add one for the 
                        'number of lites wide, because lower rectangle you base the calculations on the
                        'Radius Box
                        NumLitesWide = CInt(oGlass.Questions("Number Wide").CurrentFloatValue) + 1
                    End If
                Else
                    'calculations are not based on radius box
                    NumLitesWide = (oGlass.Questions("Number of Radius Bars").CurrentFloatValue + 1)
                End If
                NumLitesHigh = CType(oGlass.Questions("Number High").CurrentFloatValue, Integer)
        End Select
    End Sub

    Private Sub GetSpecifyDLOWidthHeight(ByVal oGlass As Glass, ByRef DLOHeight As Single)
        Dim jType As JoineryInfo = GetPatternJoineryType(Nothing)
        Dim ShapeSizeH As Single = Grilleapp.BarThickness
        Dim BarSizeH As Single

        If Not window.Dimensions.FindByType(MeasurementTypes.DaylightOpening) Is Nothing Then
            'Daylight Opening Height
            BarSizeH = window.Dimensions.FindByType(MeasurementTypes.DaylightOpening).Value
        ElseIf (window.WindowType = WindowTypes.Rectangle_Ellipse_Top Or window.WindowType = WindowTypes.Rectangle_Bent_Ellipse_Top) AndAlso _
        (Not window.Dimensions.FindByType(MeasurementTypes.Height) Is Nothing) Then

            BarSizeH = window.Dimensions.FindByType(MeasurementTypes.Height).Value
        End If

        DLOHeight = oGlass.DOHeight
    End Sub

    ''' <summary>
    ''' Finds the daylight opening start X and width from the glass segments offset by the
    ''' joinery head, side and sill offsets, then lets OverrideDOWidth replace them. Results
    ''' come back through DOStartX and DOWidth.
    ''' </summary>
    Private Function GetDOWidth(ByVal oGlass As Glass, ByVal owindow As AWindow, ByRef DOStartX As Single, ByRef DOWidth As Single, ByRef JoineryI As JoineryInfo) As Single

        'Window Width Adjustments
        Dim WindowWidthOffset As Single = 0
        Dim WindowHeightOffset As Single = 0
        Dim WindowSillOffset As Single = 0

        'Settings - from basic comp input
        Dim CompS As CompSettings
        Dim GlassX As Single, GlassY As Single
        Dim GlassWidth As Single, GlassHeight As Single
        Dim CompSegments() As CompSegment
        Dim CalcSegments() As CompSegment = Nothing
        Dim GlassSegments As SegmentList
        Dim ShapeSizeH As Single
        Dim BarSizeH As Single
        Dim BarSizeW As Single

        Dim LEGSizeW As Single
        Dim DOSt As Single, DOWd As Single

        If Not owindow.Dimensions.FindByType(MeasurementTypes.DaylightOpening) Is Nothing Then
            BarSizeH = owindow.Dimensions.FindByType(MeasurementTypes.DaylightOpening).Value
        ElseIf Not owindow.Dimensions.FindByType(MeasurementTypes.Height) Is Nothing Then

            BarSizeH = owindow.Dimensions.FindByType(MeasurementTypes.Height).Value
        End If


        If Not owindow.Dimensions.FindByType(MeasurementTypes.RadiusBoxWidth) Is Nothing Then
            BarSizeW = owindow.Dimensions.FindByType(MeasurementTypes.RadiusBoxWidth).Value
            LEGSizeW = owindow.Dimensions.FindByType(MeasurementTypes.FrameWidth).Value
        ElseIf Not owindow.Dimensions.FindByType(MeasurementTypes.RadiusBoxWidth) Is Nothing Then
            BarSizeW = owindow.Dimensions.FindByType(MeasurementTypes.RadiusBoxWidth).Value
            LEGSizeW = owindow.Dimensions.FindByType(MeasurementTypes.FrameWidth).Value
        End If


        If Not owindow.Dimensions.FindByType(MeasurementTypes.RoughOpening) Is Nothing Then
            ShapeSizeH = owindow.Dimensions.FindByType(MeasurementTypes.RoughOpening).Value 'Window Dimension
        End If

        'Determine GlassX and GlassY for glass area

        If JoineryI.DivisionStartPoint = DivisionStartPointEnum.Daylight_Opening Then
            GlassX = oGlass.DOStartX - owindow.StartX
            GlassY = oGlass.DOStartY - owindow.StartY
        Else
            GlassX = oGlass.StartX - owindow.StartX
            GlassY = oGlass.StartY - owindow.StartY
        End If

        'Determine GlassWidth and GlassHeight for glass area
        If JoineryI.DivisionStartPoint = DivisionStartPointEnum.Daylight_Opening Then
            GlassWidth = oGlass.DOWidth
            GlassHeight = oGlass.DOHeight
            GlassSegments = oGlass.DOSegments
        Else
            GlassWidth = oGlass.Width
            GlassHeight = oGlass.Height
            GlassSegments = oGlass.GlassSegments
        End If

        'Setting Variables to get segments
        WindowWidthOffset = JoineryI.LightSpeedWidthOffset
        WindowSillOffset = JoineryI.LightSpeed_SillOffset
        WindowHeightOffset = JoineryI.LightSpeed_HeadOffset

        'Negative values because Get CompSegments - expects negative values for offset.
        CompS.HeadO = -WindowHeightOffset
        CompS.SideO = -WindowWidthOffset
        CompS.SillO = -WindowSillOffset

        If Not IsNothing(GlassSegments) Then
            CompSegments = GetCompSegments(GlassSegments, oGlass.GlassShape, oGlass.GlassFacing)

            CalcSegments = CalcCompLengths(CompSegments, CompS)
        End If

        ' Only the first calculated segment's overall start and width are used; with no
        ' segments, both outputs become 0.
        If Not IsNothing(CalcSegments) AndAlso CalcSegments.Length > 0 Then
            DOSt = CalcSegments(0).OAStartX
            DOWd = CalcSegments(0).OAWidth
        End If

        DOStartX = DOSt
        DOWidth = DOWd
        ' Runs last so that a "Match Side" answer replaces the width taken from the first
        ' segment.
        OverrideDOWidth(oGlass, owindow, DOStartX, DOWidth, JoineryI)
    End Function

    ''' <summary>
    ''' For "Match Side", the width becomes the X span of all sill segment endpoints: a sill
    ''' running from X 2 to X 30 gives start 2 and width 28. Other answers, or a missing
    ''' question or answer, leave the incoming values.
    ''' </summary>
    Private Sub OverrideDOWidth(ByVal oglass As Glass, ByVal owindow As AWindow, ByRef DOStartX As Single, ByRef DoWidth As Single, ByRef JoineryI As JoineryInfo)
        'Implement if there is a special width calculation.
        Dim oQ As Question

        oQ = oglass.Questions("Vertical Bar Type")
        Dim CompS As CompSettings

        If Not IsNothing(oQ) AndAlso Not IsNothing(oQ.CurrentAnswer) Then
            Select Case oQ.CurrentAnswer.BackendName
                ' which option is selected against "Vertical Bar Type"
                ' if it is Match Side the calculate special from match side
                Case "Match Side"
                    ' Initialization
                    Dim CompSegment() As CompSegment = Nothing
                    Dim GlassSegments As SegmentList = Nothing
                    Dim CompSegments() As CompSegment = Nothing
                    Dim csComp As CompSegment = Nothing

                    If JoineryI.DivisionStartPoint = DivisionStartPointEnum.Daylight_Opening Then
                        GlassSegments = oglass.DOSegments
                    Else
                        GlassSegments = oglass.GlassSegments
                    End If

                    ' Assigning the sign because the calcofset function expects -ve of what is required
                    CompS.HeadO = -JoineryI.LightSpeed_HeadOffset
                    CompS.SideO = -JoineryI.LightSpeedWidthOffset
                    CompS.SillO = -JoineryI.LightSpeed_SillOffset

                    If Not IsNothing(GlassSegments) Then
                        CompSegments = GetCompSegments(GlassSegments, oglass.GlassShape, oglass.GlassFacing)
                        If Not CompSegments Is Nothing Then CompSegment = CalcCompLengths(CompSegments, CompS)
                    End If

                    Dim DOSt, DOEnd As Single
                    ' Starting at the extreme Single values lets the first sill endpoint set
                    ' both bounds. With no sill segment they stay put, so DOStartX becomes
                    ' Single.MaxValue and the width overflows to negative infinity.
                    DOSt = Single.MaxValue
                    DOEnd = Single.MinValue
                    If Not IsNothing(CompSegment) Then
                        For Each csComp In CompSegment
                            Select Case csComp.Orientation
                                Case CSOrientation.Sill
                                    DOSt = Math.Min(DOSt, csComp.StartPoint.X)
                                    DOEnd = Math.Max(DOEnd, csComp.StartPoint.X)
                                    DOSt = Math.Min(DOSt, csComp.EndPoint.X)
                                    DOEnd = Math.Max(DOEnd, csComp.EndPoint.X)
                            End Select
                        Next csComp
                    End If

                    DOStartX = DOSt
                    DoWidth = DOEnd - DOSt
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Finds the daylight opening start Y and height from the glass segments offset by the
    ''' joinery head, side and sill offsets. OverrideDOHeight then replaces them for a matched
    ''' horizontal bar type. Results come back through DOStartY and DOHeight.
    ''' </summary>
    Private Function GetDOHeight(ByVal oGlass As Glass, ByVal owindow As AWindow, ByRef DOStartY As Single, ByRef DOHeight As Single, ByRef JoineryI As JoineryInfo) As Single
        Dim WindowWidthOffset As Single = 0
        Dim WindowHeightOffset As Single = 0
        Dim WindowSillOffset As Single = 0

        'Settings - from basic comp input
        Dim CompS As CompSettings
        Dim GlassX As Single, GlassY As Single
        Dim GlassWidth As Single, GlassHeight As Single
        Dim CompSegment() As CompSegment
        Dim CompSegments() As CompSegment = Nothing
        Dim GlassSegments As SegmentList
        Dim ShapeSizeH As Single
        Dim BarSizeH As Single
        Dim LegSizeH As Single
        Dim BarSizeW As Single

        Dim DOHt As Single, DOStY As Single, DOSt As Single, DOEnd As Single

        If Not owindow.Dimensions.FindByType(MeasurementTypes.DaylightOpening) Is Nothing Then
            BarSizeH = owindow.Dimensions.FindByType(MeasurementTypes.DaylightOpening).Value
        ElseIf Not owindow.Dimensions.FindByType(MeasurementTypes.Height) Is Nothing Then
            BarSizeH = owindow.Dimensions.FindByType(MeasurementTypes.Height).Value
        End If


        If Not owindow.Dimensions.FindByType(MeasurementTypes.RadiusBoxWidth) Is Nothing Then
            BarSizeW = owindow.Dimensions.FindByType(MeasurementTypes.RadiusBoxWidth).Value
            LegSizeH = owindow.Dimensions.FindByType(MeasurementTypes.FrameWidth).Value
        ElseIf Not owindow.Dimensions.FindByType(MeasurementTypes.RadiusBoxWidth) Is Nothing Then
            BarSizeW = owindow.Dimensions.FindByType(MeasurementTypes.RadiusBoxWidth).Value
            LegSizeH = owindow.Dimensions.FindByType(MeasurementTypes.FrameWidth).Value
        End If


        If Not owindow.Dimensions.FindByType(MeasurementTypes.RoughOpening) Is Nothing Then
            ShapeSizeH = owindow.Dimensions.FindByType(MeasurementTypes.RoughOpening).Value 'Window Dimension
        End If


        'Determine GlassX and GlassY for glass area
        If JoineryI.DivisionStartPoint = DivisionStartPointEnum.Daylight_Opening Then
            GlassX = oGlass.DOStartX - owindow.StartX
            GlassY = oGlass.DOStartY - owindow.StartY
        Else
            GlassX = oGlass.StartX - owindow.StartX
            GlassY = oGlass.StartY - owindow.StartY
        End If

        'Determine GlassWidth and GlassHeight for glass area
        If JoineryI.DivisionStartPoint = DivisionStartPointEnum.Daylight_Opening Then
            GlassWidth = oGlass.DOWidth
            GlassHeight = oGlass.DOHeight
            GlassSegments = oGlass.DOSegments
        Else
            GlassWidth = oGlass.Width
            GlassHeight = oGlass.Height
            GlassSegments = oGlass.GlassSegments
        End If

        'Setting Variables to get segments
        WindowWidthOffset = JoineryI.LightSpeedWidthOffset
        WindowSillOffset = JoineryI.LightSpeed_SillOffset
        WindowHeightOffset = JoineryI.LightSpeed_HeadOffset

        'Negative values because Get CompSegments - expects negative values for offset.
        CompS.HeadO = -WindowHeightOffset
        CompS.SideO = -WindowWidthOffset
        CompS.SillO = -WindowSillOffset

        Dim oCompSegment As CompSegment

        If Not IsNothing(GlassSegments) Then
            CompSegment = GetCompSegments(GlassSegments, oGlass.GlassShape, oGlass.GlassFacing)

            '<=== Call function to calculate Segments ===>

            CompSegments = CalcCompLengths(CompSegment, CompS)
        End If

        If Not IsNothing(CompSegments) Then
            'Modify to account only for the offset in Y direction
            If CompSegments.Length > 0 Then
                DOHt = CompSegments(0).OAHeight
                DOStY = CompSegments(0).OAStartY
            End If

            DOSt = -999
            DOEnd = -999
            Dim DOSLine As Single

            For Each oCompSegment In CompSegments
                DOSLine = -999
                Select Case oCompSegment.Orientation
                    Case CSOrientation.Sill
                        'Searches for the sill line of the Daylight Opening
                        DOSLine = oCompSegment.StartPoint.Y
                        If DOSLine < oCompSegment.EndPoint.Y Then DOSLine = oCompSegment.EndPoint.Y
                        If Not IsNothing(oCompSegment.RadSeg) Then
                            DOSLine = oCompSegment.RadiusBox.EndPoint.Y
                        End If
                        If DOSt < DOSLine Then DOSt = DOSLine
                    Case CSOrientation.Head
                        'Searches for maximum of Daylight Opening
                        DOSLine = oCompSegment.StartPoint.Y
                        If DOSLine < oCompSegment.EndPoint.Y Then DOSLine = oCompSegment.EndPoint.Y
                        If Not IsNothing(oCompSegment.RadSeg) Then
                            DOSLine = oCompSegment.RadiusBox.EndPoint.Y
                        End If
                        If DOEnd < DOSLine Then DOEnd = DOSLine
                End Select


            Next oCompSegment
            DOHeight = DOEnd - DOSt
        End If

        ' The outputs hold the first segment's overall start Y and height, or 0 when there are
        ' no segments, before the override runs.
        DOStartY = DOStY
        DOHeight = DOHt
        'Override DO Height if the bar type is equal to the opposite span
        OverrideDOHeight(oGlass, owindow, DOStartY, DOHeight, JoineryI)

    End Function

    ''' <summary>
    ''' For "Match Head" or "Match Sill", the height becomes the span between the sill and head
    ''' lines. Other answers, or a missing question, answer or segment list, leave the incoming
    ''' values.
    ''' </summary>
    Private Function OverrideDOHeight(ByVal oGlass As Glass, ByVal owindow As AWindow, ByRef DOStartY As Single, ByRef DOHeight As Single, ByRef JoineryI As JoineryInfo) As Single
        'Setting Variables to get segments

        Dim CompS As CompSettings

        'Determine GlassWidth and GlassHeight for glass area
        Dim GlassWidth As Single, GlassHeight As Single
        If JoineryI.DivisionStartPoint = DivisionStartPointEnum.Daylight_Opening Then
            GlassWidth = oGlass.DOWidth
            GlassHeight = oGlass.DOHeight
        Else
            GlassWidth = oGlass.Width
            GlassHeight = oGlass.Height
        End If
        Dim CompSegment() As CompSegment = Nothing
        Dim CompSegments() As CompSegment = Nothing
        Dim CurrentSegment As CompSegment = Nothing
        Dim CalcHeight As Single = Nothing
        Dim GlassSegments As SegmentList = Nothing

        If JoineryI.DivisionStartPoint = DivisionStartPointEnum.Daylight_Opening Then
            GlassSegments = oGlass.DOSegments
        Else
            GlassSegments = oGlass.GlassSegments
        End If

        'Negative values because Get CompSegments - expects negative values for offset.
        CompS.HeadO = -JoineryI.LightSpeed_HeadOffset
        CompS.SideO = -JoineryI.LightSpeedWidthOffset
        CompS.SillO = -JoineryI.LightSpeed_SillOffset

        Dim oqbt As Question

        If Not GlassSegments Is Nothing Then
            CompSegment = GetCompSegments(GlassSegments, oGlass.GlassShape, oGlass.GlassFacing)

            If CompSegment IsNot Nothing Then CompSegments = CalcCompLengths(CompSegment, CompS)

            If Not CompSegments Is Nothing Then
                oqbt = oGlass.Questions("Horizontal Bar Type")
                If Not oqbt Is Nothing AndAlso Not oqbt.CurrentAnswer Is Nothing Then
                    Dim DOSLine As Single
                    Dim DOEnd As Single
                    Dim DOSt As Single

                    Select Case oqbt.CurrentAnswer.BackendName
                        'which option is selected against "Horizontal Bar Type", if it is Match Head the calculate DOHeight based on length of bar type selected and the Match Head option


                        Case "Match Head", "Match Sill"

                            Select Case oGlass.GlassShape
                                ' Square-based shapes use the Y span of all left side
                                ' endpoints instead. A left side from Y 0 to Y 36 gives start
                                ' 0 and height 36. With no left side segment, the start stays
                                ' Single.MaxValue and the height overflows to negative
                                ' infinity.
                                Case WindowTypes.Square_Ellipse_Top, WindowTypes.Square_Bent_Ellipse_Top, WindowTypes.Dome_Square
                                    DOSt = Single.MaxValue
                                    DOEnd = Single.MinValue

                                    For Each CurrentSegment In CompSegments
                                        Select Case CurrentSegment.Orientation
                                            Case CSOrientation.LeftSide
                                                DOSt = Math.Min(DOSt, CurrentSegment.StartPoint.Y)
                                                DOEnd = Math.Max(DOEnd, CurrentSegment.StartPoint.Y)
                                                DOSt = Math.Min(DOSt, CurrentSegment.EndPoint.Y)
                                                DOEnd = Math.Max(DOEnd, CurrentSegment.EndPoint.Y)

                                        End Select
                                    Next CurrentSegment

                                Case Else

                                    ' For other shapes, each line is the larger endpoint Y of
                                    ' a head or sill segment, or the radius box end Y when the
                                    ' segment has a radius. The highest sill line becomes the
                                    ' start and the highest head line the end, so sill 2 and
                                    ' head 40 give start 2 and height 38. The -999 seeds stay
                                    ' in any bound that has no matching segment.
                                    DOSt = -999
                                    DOEnd = -999

                                    For Each CurrentSegment In CompSegments

                                        DOSLine = -999

                                        Select Case CurrentSegment.Orientation
                                            Case CSOrientation.Sill, CSOrientation.Head
                                                DOSLine = CurrentSegment.StartPoint.Y
                                                If DOSLine < CurrentSegment.EndPoint.Y Then DOSLine = CurrentSegment.EndPoint.Y
                                                If Not IsNothing(CurrentSegment.RadSeg) Then
                                                    DOSLine = CurrentSegment.RadiusBox.EndPoint.Y
                                                End If
                                        End Select

                                        ' Segments other than head and sill keep DOSLine at
                                        ' -999, which never raises either bound above its -999
                                        ' seed.
                                        Select Case CurrentSegment.Orientation
                                            Case CSOrientation.Head
                                                If DOEnd < DOSLine Then DOEnd = DOSLine
                                            Case CSOrientation.Sill
                                                If DOSt < DOSLine Then DOSt = DOSLine
                                        End Select
                                    Next CurrentSegment
                            End Select

                            DOHeight = DOEnd - DOSt
                            DOStartY = DOSt

                    End Select
                End If
            End If
        End If

    End Function

End Class
