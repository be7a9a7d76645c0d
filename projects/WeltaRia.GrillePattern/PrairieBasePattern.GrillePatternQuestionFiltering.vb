' Decides, whenever a pattern question on one glass is about to be answered, which grille
' questions and answers that glass shows, locks or forces, and recomputes its bar daylight
' openings and bar spacing. After the base filtering, it reads joinery settings and works through
' fixed stages: bring-through None, custom specify, bar openings and their minimum, bar
' directions, ladder counts, shape and space limits, supports, spokes, Frank and octagon
' questions. Later stages read answers and visibility left by earlier ones, so their order
' matters. State is shared through every glass's Questions collection, Me.window and Me.Grilleapp.
#Region " Option Statements "

Option Explicit On
Option Strict On

#End Region

#Region " Imports Statements "

Imports WeltaRia
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports GrilleImportBase
Imports WeltaRia.GrilleCommonLibrary
Imports WeltaRia.BasePatternLibrary
Imports WeltaRia.GPatternLibrary
Imports WeltaRia.Grilles4CommonLibrary
Imports ZALDETIA.VisualBasic6DotNetLibrary
Imports WeltaRia.DrawingShapesLibrary
Imports WeltaRia.GrillePattern.DrawSurroundRoutines
Imports WeltaRia.CompCommonRoutines
Imports WeltaRia.Grilles4BusinessLogic

#End Region


Partial Public MustInherit Class PrairieBasePattern
    Inherits PatternLibrary


#Region " Overrides "

#Region "GrillePatternQuestionFiltering"

    ''' <summary>
    ''' This function will be called from Paradigm+ when one of the pattern
    ''' questions is going to be answered
    ''' </summary>
    ''' <param name="SourceGlass"></param>
    ''' <remarks></remarks>
    Public Overrides Sub GrillePatternQuestionFiltering(ByVal SourceGlass As Glass)
        ' The base filtering runs first, and everything below may change the visibility, locks or
        ' answers it leaves, so the results set here take precedence over anything the base sets
        ' on the same questions.
        MyBase.GrillePatternQuestionFiltering(SourceGlass)

        Dim AllCustom As Boolean 'Holds whether every glass has a custom division type
        Dim AllDOsSame As Boolean 'Holds whether all the DO's of the sections are the same
        Dim FirstGlass As Boolean ' Holds whether or not this is the first glass object
        Dim ProcessedGlass As Boolean
        Dim basicOffsets As CompSettings
        Dim jint As Single
        Dim BarGap As Single 'Variable used to hold the bar gap for the object
        Dim GlassDivisionType As BasePatternLibrary.DivisionType 'This holds the glass division type for the object
        Dim Vert_Max As Single, Vert_Min As Single 'Variables used to hold the max/min section sizes
        Dim Horiz_Max As Single, Horiz_Min As Single 'Variables used to hold the max/min section sizes
        Dim DivisionStartPoint As DivisionStartPointEnum
        Dim segs As SegmentList
        Dim BarDLO As Single 'Daylight opening of the bars for the current pass
        Dim UseGlassSegments As Boolean
        Dim StopProcessing As Boolean
        Dim LadderContentsType As String 'Holds the current answer of the horizontal bars
        Dim i As Integer 'Just an iterator
        ' Joinery info is fetched here and again further down for the same glass; MinLimit,
        ' MaxLimit and AllDOsSame are taken from this first result.
        Dim JoineryInfo As JoineryInfoPrairie = GetJoineryTypeForPatternPrairie(SourceGlass) 'Holds the joinery type for the object
        Dim MaxDivisions As Single
        Dim MaxLimit As Single 'Maximum daylight opening for the object
        Dim MinCenterDLO As Single 'Minimum center daylight opening for the current pass
        Dim MinLimit As Single 'Minimum daylight opening for the object
        Dim blnBringThrough As Boolean 'Variable used to hold whether or not to show the Bring Through flag
        Dim GlassCount As Integer 'Count of the glass objects
        Dim TempAnswer As Answer
        Dim TempAnswer2 As Answer
        Dim TempQuestion As Question = Nothing
        TempAnswer = Nothing
        TempAnswer2 = Nothing
        AllDOsSame = False

        'Get the daylight opening of the object
        GetDOWidth(SourceGlass, Me.window, Horiz_Min, Horiz_Max, JoineryInfo)
        ' GetDOWidth and GetDOHeight are handed the min and max pairs to fill. Later code treats
        ' each Min as a start coordinate and Min plus Max as the far edge, e.g. Horiz_Min 10 and
        ' Horiz_Max 24 put the far edge at 34.
        GetDOHeight(SourceGlass, Me.window, Vert_Min, Vert_Max, JoineryInfo)

        AllCustom = True
        Dim Comps() As CompSegment
        Dim gsegs As SegmentList
        Dim LightSpeed_HeadOffset, LightSpeed_SillOffset As Single
        Dim AvailableSpace As Single
        Dim CurrentGlass As Glass

        ' Scans each glass's "Grille Division Type" answer and stops at the first one that does
        ' not contain "Custom", using a case-sensitive InStr; AllCustom ends True only if every
        ' glass's answer contains it, and also when there are no glasses at all.
        For Each CurrentGlass In Me.glass
            TempQuestion = CurrentGlass.Questions("Grille Division Type")
            If InStr(TempQuestion.CurrentStringValue, "Custom") = 0 Then
                AllCustom = False
                Exit For
            End If
        Next

        'StopProcessing means that we are going to skip the 'no glass can be larger than a section issue
        StopProcessing = True

        'Holds whether the DO's of all the sections are the same
        AllDOsSame = JoineryInfo.AllDOsSame

        'set counts of important variables doing processing of questions
        GlassCount = Me.glass.Count
        i = 1

        'set daylight opening min and max for object
        MinLimit = JoineryInfo.MinDaylightOpening
        ' MinLimit is the floor that the bar daylight openings are raised to further down, and in
        ' the OS-frame branch it also seeds the computed bar spacing.
        MaxLimit = JoineryInfo.MaxDaylightOpening

        'Only the first glass gives error messages and limits certain division types
        FirstGlass = True
        ' With a single glass it always counts as first; with two or more, only the glass that is
        ' the very same object as glass(0) counts, so a different instance at the same position
        ' does not.
        If Me.glass.Count >= 2 Then
            If SourceGlass Is Me.glass(0) Then
                FirstGlass = True
            Else
                FirstGlass = False
            End If
        End If

        'get joinery for current glass
        JoineryInfo = GetJoineryTypeForPatternPrairie(SourceGlass)

        'create variables for easier reading
        DivisionStartPoint = CType(JoineryInfo.DivisionStartPoint, DivisionStartPointEnum)
        ' DivisionStartPoint and GlassDivisionType are local copies that the custom specify answer
        ' can override further down while JoineryInfo keeps its own values, so code that reads
        ' JoineryInfo.DivisionStartPoint or DivisionEndPoint directly does not see those
        ' overrides.
        GlassDivisionType = JoineryInfo.DivisionEndPoint
        Dim HorzGlassSectionContents As String 'Holds the current answer of the vertical bars
        Dim LightSpeedWidthOffset As Single = JoineryInfo.LightSpeedWidthOffset
        LightSpeed_SillOffset = JoineryInfo.LightSpeed_SillOffset
        LightSpeed_HeadOffset = JoineryInfo.LightSpeed_HeadOffset

        'Grab the appropriate sets of segments based on the starting point
        If DivisionStartPoint = DivisionStartPointEnum.Based_From_DaylightOpening Then
            ' The segment set follows the start point: daylight-opening segments for a DO start
            ' and glass segments for a glass start.
            segs = SourceGlass.DOSegments
        ElseIf DivisionStartPoint = DivisionStartPointEnum.Based_From_Glass Then
            segs = SourceGlass.GlassSegments
        ElseIf DivisionStartPoint = DivisionStartPointEnum.Based_From_OS_Frame Then
            If JoineryInfo.DivisionStartPoint = DivisionStartPointEnum.Based_From_Glass Then
                segs = SourceGlass.GlassSegments
            Else ' base from DO
                segs = SourceGlass.DOSegments
            End If
        End If

        'Grab the segments used for the comp segments
        gsegs = New SegmentList
        ' Comp segments come from the DO segments for DO and OS-frame starts and from the glass
        ' segments for any other start; the resulting Comps feed the radius checks on horizontal
        ' bars in the two-pass loop below.
        Select Case CType(JoineryInfo.DivisionStartPoint, DivisionStartPointEnum)
            Case DivisionStartPointEnum.Based_From_DaylightOpening
                gsegs = SourceGlass.DOSegments
            Case DivisionStartPointEnum.Based_From_OS_Frame
                gsegs = SourceGlass.DOSegments
            Case Else
                gsegs = SourceGlass.GlassSegments
        End Select

        'Get the proper CompSegments array based on the settings chosen for the divisions
        Comps = GetCompSegments(gsegs, SourceGlass.GlassShape, SourceGlass.GlassFacing)

        'Set the basic offsets needed for the glasses in question
        basicOffsets = New CompSettings()
        ' The light-speed offsets are passed in negated, e.g. a head offset of 0.5 becomes HeadO
        ' -0.5, before CalcCompLengths sets each comp's length from these settings.
        basicOffsets.HeadO = -LightSpeed_HeadOffset
        basicOffsets.SideO = -LightSpeedWidthOffset
        basicOffsets.SillO = -LightSpeed_SillOffset

        'Set the length of each comp segment properly based on the offsets coming in
        Comps = CalcCompLengths(Comps, basicOffsets)

        ' Bring-through "None" is offered whenever there are several glasses, except on a glass
        ' that starts where the last glass starts, where it stays offered only if an earlier glass
        ' already has grilles. Glasses are matched by start point, not by object.
        blnBringThrough = False
        Dim Index As Integer
        Dim GoOnSecondtime As Boolean
        Dim OneGlass As Glass
        Dim LadderCountsLocked, CustomLadderCountsLocked As Boolean
        Dim ValidForTube As Boolean
        Dim RS As RadiusSegment
        Dim LegalMessage As Boolean
        Dim IllegalMessage As Boolean
        Dim Comp As CompSegment
        Dim TempGlass As Glass
        Dim HorizontalBarsQuestion, VerticalBarsQuestion, TempQuestion2, TempQuestion3 As Question
        Dim NumberSpokes As Integer
        Dim LadderSettings As LadderSegs
        Dim GlassFirstSpacer As Glass
        Dim dicAlreadySetQuestions As Dictionary(Of String, Boolean)

        'Determine bring thru visibility. Only do this if more than one glass
        If GlassCount = 1 Then
            'only one glass
            blnBringThrough = False
        Else
            'count of glass greater than one so first set visibility to 'true'
            blnBringThrough = True

            'determine if current glass is the last in list
            If SourceGlass.StartX = Me.glass(Me.glass.Count - 1).StartX And SourceGlass.StartY = Me.glass(Me.glass.Count - 1).StartY Then
                'current glass is start of last step
                blnBringThrough = False

                ' Walks the glasses in order up to the first whose start point equals the
                ' source's; if any glass before it has a division type other than "None", the flag
                ' goes back to True. Example: None then Typical before the source gives True,
                ' while None then None leaves it False.
                For Index = 0 To Me.glass.Count - 1
                    If SourceGlass.StartX = Me.glass(Index).StartX And SourceGlass.StartY = Me.glass(Index).StartY Then
                        'we have the current glass, get out of here.
                        Exit For
                    End If
                    'check for previous step that is visible
                    If Me.glass(Index).Questions("Grille Division Type").CurrentStringValue <> "None" Then
                        blnBringThrough = True
                        Exit For
                    End If
                Next
            End If
        End If

        ' When all daylight openings are alike, "None" is hidden on every glass regardless of its
        ' position.
        If AllDOsSame = True Then
            blnBringThrough = False
        End If

        'set visibility on answer
        SourceGlass.Questions("Grille Division Type").Answers("None").Visible = blnBringThrough

        'If we cannot see the bringthrough none, then set the current answer
        'to the first answer that is visible
        If SourceGlass.Questions("Grille Division Type").Answers("None").Visible = False _
            AndAlso SourceGlass.Questions("Grille Division Type").CurrentStringValue = "None" Then
            ' Falls back to the first visible answer in collection order, marked as answered by
            ' the system; if no answer is visible, "None" stays current.
            For Each TempAnswer In SourceGlass.Questions("Grille Division Type").Answers
                If TempAnswer.Visible Then
                    SourceGlass.Questions("Grille Division Type").SetCurrentAnswerAndAnsweredBy(TempAnswer, AnsweredBy.System)
                    Exit For
                End If
            Next
        End If

        ' The division type question is always shown, whatever the base filtering set.
        SourceGlass.Questions("Grille Division Type").Visible = True

        'Then filter the custom specify answers if the custom answer is given
        If SourceGlass.Questions("Grille Division Type").CurrentStringValue = "Custom Specify" Then
            'Set the visibility of the question if the joinery is valid
            If JoineryInfo.CustomSpecifyValid Then
                ' Custom Specify Type is shown only for the exact answer "Custom Specify" and only
                ' when the joinery allows it; every other division type hides it.
                SourceGlass.Questions("Custom Specify Type").Visible = True
            Else
                SourceGlass.Questions("Custom Specify Type").Visible = False
            End If
        Else
            SourceGlass.Questions("Custom Specify Type").Visible = False
        End If

        'Set the glass division type properly based on what the custom specify type is
        If SourceGlass.Questions("Custom Specify Type").Visible Then
            ' Each recognised custom specify answer replaces both the local start point and the
            ' division type, e.g. "CL Coordinates from OS Unit" gives an OS-frame start with
            ' centerline division; an unrecognised answer keeps the joinery's values.
            Select Case SourceGlass.Questions("Custom Specify Type").CurrentStringValue
                Case "CL Coordinates from Glass"
                    DivisionStartPoint = DivisionStartPointEnum.Based_From_Glass
                    GlassDivisionType = BasePatternLibrary.DivisionType.Based_from_Centerline_of_Joinery
                Case "CL Coordinates from OS Unit"
                    DivisionStartPoint = DivisionStartPointEnum.Based_From_OS_Frame
                    GlassDivisionType = BasePatternLibrary.DivisionType.Based_from_Centerline_of_Joinery
                Case "Daylight Opening"
                    DivisionStartPoint = DivisionStartPointEnum.Based_From_DaylightOpening
                    GlassDivisionType = BasePatternLibrary.DivisionType.Based_From_DaylightOpening
                Case "CL Coordinates from Daylight Opening"
                    DivisionStartPoint = DivisionStartPointEnum.Based_From_DaylightOpening
                    GlassDivisionType = BasePatternLibrary.DivisionType.Based_from_Centerline_of_Joinery
            End Select
        End If

        ' Only an OS-frame start turns glass segments off, and that is what enables the bar
        ' spacing and bar daylight opening calculation below.
        If DivisionStartPoint = DivisionStartPointEnum.Based_From_OS_Frame Then UseGlassSegments = False Else UseGlassSegments = True

        If UseGlassSegments = False Then
            GoOnSecondtime = False

            ' BarGap starts as the bar spacing answer, and when the joinery's own end point is the
            ' daylight opening half a bar thickness comes off, e.g. spacing 3 with thickness 0.75
            ' gives 2.625. This tests JoineryInfo, so a custom specify override does not affect
            ' it.
            BarGap = SourceGlass.Questions("Grille Bar Spacing").CurrentFloatValue
            If JoineryInfo.DivisionEndPoint = BasePatternLibrary.DivisionType.Based_From_DaylightOpening Then
                BarGap -= Me.Grilleapp.BarThickness / 2
            End If

            'Set the vertical and horizontal DO depending on if we are going from glass or DO
            If JoineryInfo.DivisionStartPoint = DivisionStartPointEnum.Based_From_Glass Then
                Horiz_Min = SourceGlass.StartX
                Horiz_Max = SourceGlass.Width
                Vert_Min = SourceGlass.StartY
                Vert_Max = SourceGlass.Height
            Else
                Horiz_Min = SourceGlass.DOStartX
                Horiz_Max = SourceGlass.DOWidth
                Vert_Min = SourceGlass.DOStartY
                Vert_Max = SourceGlass.DOHeight
            End If

            'This just limits them from extending past the edge of the OS Unit
            If BarGap - (Vert_Min - Me.window.StartY) > 0 Then
                SourceGlass.Questions("Horizontal Bar Daylight Opening").SetCurrentFloatValueAndAnsweredBy(BarGap - (Vert_Min - Me.window.StartY), AnsweredBy.System)
                SourceGlass.Questions("Horizontal Bar Daylight Opening").CurrentFloatValue -= JoineryInfo.LightSpeed_SillOffset
            ElseIf BarGap - (Me.window.StartY + Me.window.Height - Vert_Min - Vert_Max) > 0 Then
                SourceGlass.Questions("Horizontal Bar Daylight Opening").SetCurrentFloatValueAndAnsweredBy(BarGap - (Me.window.StartY + Me.window.Height - Vert_Min - Vert_Max), AnsweredBy.System)
                SourceGlass.Questions("Horizontal Bar Daylight Opening").CurrentFloatValue -= JoineryInfo.LightSpeed_HeadOffset
            ElseIf SourceGlass.StartX = Me.glass(0).StartX And SourceGlass.StartY = Me.glass(0).StartY Then
                ' When BarGap fits inside both edge gaps and this glass starts where glass(0)
                ' starts, the spacing is rebuilt from the smaller gap as MinLimit plus that gap
                ' plus half a thickness, taking the far-edge gap on a tie. Example: MinLimit 1,
                ' gaps 2 and 5, thickness 0.75 give spacing 3.375, and every other glass gets
                ' 3.375 too.
                If Vert_Min - Me.window.StartY < Me.window.StartY + Me.window.Height - Vert_Min - Vert_Max Then
                    SourceGlass.Questions("Grille Bar Spacing").SetCurrentFloatValueAndAnsweredBy(MinLimit + (Vert_Min - Me.window.StartY) + (Me.Grilleapp.BarThickness / 2), AnsweredBy.System)
                Else
                    SourceGlass.Questions("Grille Bar Spacing").SetCurrentFloatValueAndAnsweredBy(MinLimit + (Me.window.StartY + Me.window.Height - Vert_Min - Vert_Max) + (Me.Grilleapp.BarThickness / 2), AnsweredBy.System)
                End If

                ' BarGap is recomputed from the new spacing minus half a thickness, e.g. 3.375
                ' becomes 3.0, so that the vertical edge tests below use the updated value.
                BarGap = CType(SourceGlass.Questions("Grille Bar Spacing").CurrentFloatValue - (Me.Grilleapp.BarThickness / 2), Single)
                'Setting bar gaps for all glasses based on the first glass's bar gap
                For Index = 1 To Me.glass.Count - 1
                    Me.glass(Index).Questions("Grille Bar Spacing").SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions("Grille Bar Spacing").CurrentFloatValue, AnsweredBy.System)
                Next

            Else
                ' Glasses that are not at glass(0)'s position and have no edge overlap copy
                ' glass(0)'s horizontal bar daylight opening and then subtract their own sill
                ' offset, so the result depends on the value glass(0) holds at this moment.
                SourceGlass.Questions("Horizontal Bar Daylight Opening").SetCurrentFloatValueAndAnsweredBy(Me.glass(0).Questions("Horizontal Bar Daylight Opening").CurrentFloatValue, AnsweredBy.System)
                SourceGlass.Questions("Horizontal Bar Daylight Opening").CurrentFloatValue -= JoineryInfo.LightSpeed_SillOffset
            End If
            ' The vertical bar daylight opening repeats the edge tests against the window's StartX
            ' side and its far side, subtracting the width offset on either side; with no overlap
            ' it copies this glass's horizontal bar daylight opening unchanged.
            If BarGap - (Horiz_Min - Me.window.StartX) > 0 Then
                SourceGlass.Questions("Vertical Bar Daylight Opening").SetCurrentFloatValueAndAnsweredBy(BarGap - (Horiz_Min - Me.window.StartX), AnsweredBy.System)
                SourceGlass.Questions("Vertical Bar Daylight Opening").CurrentFloatValue -= JoineryInfo.LightSpeedWidthOffset
            ElseIf BarGap - (Me.window.StartX + Me.window.Width - Horiz_Min - Horiz_Max) > 0 Then
                SourceGlass.Questions("Vertical Bar Daylight Opening").SetCurrentFloatValueAndAnsweredBy(BarGap - (Me.window.StartX + Me.window.Width - Horiz_Min - Horiz_Max), AnsweredBy.System)
                SourceGlass.Questions("Vertical Bar Daylight Opening").CurrentFloatValue -= JoineryInfo.LightSpeedWidthOffset
            Else
                SourceGlass.Questions("Vertical Bar Daylight Opening").SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions("Horizontal Bar Daylight Opening").CurrentFloatValue, AnsweredBy.System)
            End If
        End If

        'Now reset the DLO of the front facing side based on the DivisionStartPoint
        jint = SourceGlass.Questions("Vertical Bar Daylight Opening").CurrentFloatValue

        ' A zero or negative vertical bar daylight opening skips the minimum check entirely.
        If jint > 0 Then
            'Subtract off the difference between the daylight opening and the glass face vertically
            If DivisionStartPoint = DivisionStartPointEnum.Based_From_Glass Then
                ' For a glass start, jint drops by the glass-to-DO gap and gains back the width
                ' offset, e.g. 2 - (0.5 - 0.1) = 1.6.
                jint -= (SourceGlass.DOStartX - SourceGlass.StartX) - JoineryInfo.LightSpeedWidthOffset
            End If

            'Handle the condition for setting the bar gap from the correct place
            If GlassDivisionType = BasePatternLibrary.DivisionType.Based_from_Centerline_of_Joinery Then
                ' For centerline division half a bar thickness comes off before jint is compared
                ' with MinLimit, e.g. 1.6 - 0.375 = 1.225 with thickness 0.75.
                jint -= Me.Grilleapp.BarThickness / 2
            End If

            ' A shortfall is made up by setting the vertical daylight opening to MinLimit and then
            ' adding back the glass-to-DO gap (without the width offset) and the half thickness
            ' taken off above. With an OS-frame start the same shortfall is also added to the bar
            ' spacing and to the horizontal daylight opening, e.g. MinLimit 1 and jint 0.7 add 0.3
            ' to each.
            If jint < MinLimit Then
                If UseGlassSegments = False Then
                    SourceGlass.Questions("Grille Bar Spacing").SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions("Grille Bar Spacing").CurrentFloatValue + (MinLimit - jint), AnsweredBy.System)
                    ' From the glass at glass(0)'s position, the raised spacing is copied to every
                    ' glass, itself included.
                    If SourceGlass.StartX = Me.glass(0).StartX And SourceGlass.StartY = Me.glass(0).StartY Then
                        For Each OneGlass In Me.glass
                            OneGlass.Questions("Grille Bar Spacing").SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions("Grille Bar Spacing").CurrentFloatValue, AnsweredBy.System)
                        Next
                    End If
                    SourceGlass.Questions("Horizontal Bar Daylight Opening").SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions("Horizontal Bar Daylight Opening").CurrentFloatValue + (MinLimit - jint), AnsweredBy.System)
                End If
                SourceGlass.Questions("Vertical Bar Daylight Opening").SetCurrentFloatValueAndAnsweredBy(MinLimit, AnsweredBy.System)

                'After this is all taken care of, add back in the amount based on where
                'the starting point for the bars is located
                If DivisionStartPoint = DivisionStartPointEnum.Based_From_Glass Then
                    SourceGlass.Questions("Vertical Bar Daylight Opening").CurrentFloatValue += (SourceGlass.DOStartX - SourceGlass.StartX)
                End If

                If GlassDivisionType = BasePatternLibrary.DivisionType.Based_from_Centerline_of_Joinery Then
                    'This lengthens it so that it extends to the edge of the glass
                    SourceGlass.Questions("Vertical Bar Daylight Opening").CurrentFloatValue += Me.Grilleapp.BarThickness / 2
                End If
            ElseIf jint > MaxLimit Then
            End If
        End If

        ' The horizontal daylight opening goes through the same adjustments on the vertical axis
        ' using the sill offset, but an OS-frame shortfall is added to the spacing and to the
        ' vertical daylight opening, and the spacing is not copied to the other glasses.
        jint = SourceGlass.Questions("Horizontal Bar Daylight Opening").CurrentFloatValue

        If jint > 0 Then
            If DivisionStartPoint = DivisionStartPointEnum.Based_From_Glass Then
                jint -= (SourceGlass.DOStartY - SourceGlass.StartY) - JoineryInfo.LightSpeed_SillOffset
            End If

            If GlassDivisionType = BasePatternLibrary.DivisionType.Based_from_Centerline_of_Joinery Then
                jint -= Me.Grilleapp.BarThickness / 2
            End If

            If jint < MinLimit Then
                If UseGlassSegments = False Then
                    SourceGlass.Questions("Grille Bar Spacing").SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions("Grille Bar Spacing").CurrentFloatValue + (MinLimit - jint), AnsweredBy.System)
                    SourceGlass.Questions("Vertical Bar Daylight Opening").SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions("Vertical Bar Daylight Opening").CurrentFloatValue + (MinLimit - jint), AnsweredBy.System)
                End If
                SourceGlass.Questions("Horizontal Bar Daylight Opening").SetCurrentFloatValueAndAnsweredBy(MinLimit, AnsweredBy.System)

                'After this is all taken care of, add back in the amount based on where
                'the starting point for the bars is located
                If DivisionStartPoint = DivisionStartPointEnum.Based_From_Glass Then
                    SourceGlass.Questions("Horizontal Bar Daylight Opening").CurrentFloatValue += (SourceGlass.DOStartY - SourceGlass.StartY)
                End If

                If GlassDivisionType = BasePatternLibrary.DivisionType.Based_from_Centerline_of_Joinery Then
                    'This lengthens it so that it extends to the edge of the glass
                    SourceGlass.Questions("Horizontal Bar Daylight Opening").CurrentFloatValue += Me.Grilleapp.BarThickness / 2
                End If
            ElseIf jint > MaxLimit Then
            End If
        End If

        'Vertical Bars Question
        SourceGlass.Questions("Vertical Bars").Answers.ShowAllAnswers()
        ' Each bar question starts with all its answers shown and is then passed to
        ' FilterUnanswered with the joinery info; the shape and space rules below narrow from this
        ' point, except where an answer is explicitly made visible again.
        FilterUnanswered(SourceGlass, SourceGlass.Questions("Vertical Bars"), JoineryInfo)

        'Horizontal Bars Question
        SourceGlass.Questions("Horizontal Bars").Answers.ShowAllAnswers()
        FilterUnanswered(SourceGlass, SourceGlass.Questions("Horizontal Bars"), JoineryInfo)

        ' CompareMethod.Text makes this test case-insensitive, and it also matches "Typical
        ' Perimeter"; any typical division shows both bar questions but locks them, together with
        ' whichever count, Frank and octagon questions exist on the glass.
        If InStr(SourceGlass.Questions("Grille Division Type").CurrentStringValue, "Typical", CompareMethod.Text) > 0 Then
            'set vertical and then horizontal questions
            TempQuestion = SourceGlass.Questions("Vertical Bars")
            TempQuestion.Visible = True
            TempQuestion.Locked = True

            TempQuestion = SourceGlass.Questions("Horizontal Bars")
            TempQuestion.Visible = True
            TempQuestion.Locked = True

            If SourceGlass.Questions("Number of Spokes") IsNot Nothing Then
                SourceGlass.Questions("Number of Spokes").Locked = True
                SourceGlass.Questions("Number of Spokes").Visible = False
            End If

            If SourceGlass.Questions("Number Wide") IsNot Nothing Then
                SourceGlass.Questions("Number Wide").Locked = True
            End If

            If SourceGlass.Questions("Number High") IsNot Nothing Then
                SourceGlass.Questions("Number High").Locked = True
            End If

            TempQuestion = SourceGlass.Questions("Frank Lite Size")
            If Not IsNothing(TempQuestion) Then
                TempQuestion.Locked = True
            End If

            TempQuestion = SourceGlass.Questions("Full Vertical Bar")
            If Not IsNothing(TempQuestion) Then
                TempQuestion.Locked = True
            End If

            TempQuestion = SourceGlass.Questions("Full Horizontal Bar")
            If Not IsNothing(TempQuestion) Then
                TempQuestion.Locked = True
            End If

            Try
                ' Frank, Prairie and DblPrairie patterns hide the four ladder count questions,
                ' while other pattern types lock and show them. A missing question throws inside
                ' the Try, and the empty Catch silently skips the rest of the block.
                Select Case JoineryInfo.PatternType
                    Case PrairieBasePattern.PatternTypes.Frank, PrairieBasePattern.PatternTypes.Prairie, PrairieBasePattern.PatternTypes.DblPrairie
                        LadderCountsLocked = False
                    Case Else
                        LadderCountsLocked = True
                        SourceGlass.Questions("Ladder Count Head").Locked = LadderCountsLocked
                        SourceGlass.Questions("Ladder Count Left").Locked = LadderCountsLocked
                        SourceGlass.Questions("Ladder Count Right").Locked = LadderCountsLocked
                        SourceGlass.Questions("Ladder Count Sill").Locked = LadderCountsLocked
                End Select

                SourceGlass.Questions("Ladder Count Head").Visible = LadderCountsLocked
                SourceGlass.Questions("Ladder Count Left").Visible = LadderCountsLocked
                SourceGlass.Questions("Ladder Count Right").Visible = LadderCountsLocked
                SourceGlass.Questions("Ladder Count Sill").Visible = LadderCountsLocked
            Catch

            End Try

            TempQuestion = SourceGlass.Questions("Octagon Pattern Type")
            If TempQuestion IsNot Nothing Then
                TempQuestion.Locked = True
            End If

            ' On glasses after the first, the division type question is locked when the joinery
            ' asks for it, so on those glasses it cannot be edited.
            If FirstGlass = False Then
                'lock the division type question from glasses after the first
                If JoineryInfo.LockMultiDLODivisionType Then
                    SourceGlass.Questions("Grille Division Type").Locked = True
                End If
            End If

        Else
            ' UCase turns both cases into case-insensitive exact matches; "Custom Specify" matches
            ' neither, so for it the bar questions are left as they are.
            Select Case UCase(SourceGlass.Questions("Grille Division Type").CurrentStringValue)
                Case UCase("Custom")
                    SourceGlass.Questions("Vertical Bars").Visible = True
                    SourceGlass.Questions("Vertical Bars").Locked = False
                    SourceGlass.Questions("Horizontal Bars").Visible = True
                    SourceGlass.Questions("Horizontal Bars").Locked = False

                    'If the Horizontal Bars is None and not the Grille Division Type, then
                    'force Vert Bar to be answered with first visible item
                    If SourceGlass.Questions("Grille Division Type").CurrentStringValue <> "None" _
                       AndAlso SourceGlass.Questions("Horizontal Bars").CurrentStringValue = "None" Then
                        SourceGlass.Questions("Vertical Bars").Answers("None").Visible = False
                        If SourceGlass.Questions("Vertical Bars").CurrentStringValue = "None" Then
                            For Each TempAnswer In SourceGlass.Questions("Vertical Bars").Answers
                                If TempAnswer.Visible Then
                                    SourceGlass.Questions("Vertical Bars").SetCurrentAnswerAndAnsweredBy(TempAnswer, AnsweredBy.System)
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    If SourceGlass.Questions("Number of Spokes") IsNot Nothing Then
                        SourceGlass.Questions("Number of Spokes").Locked = False
                    End If

                    If SourceGlass.Questions("Number Wide") IsNot Nothing Then
                        SourceGlass.Questions("Number Wide").Locked = False
                    End If

                    If SourceGlass.Questions("Number High") IsNot Nothing Then
                        SourceGlass.Questions("Number High").Locked = False
                    End If

                    TempQuestion = SourceGlass.Questions("Frank Lite Size")
                    If Not IsNothing(TempQuestion) Then
                        TempQuestion.Locked = False
                    End If

                    TempQuestion = SourceGlass.Questions("Full Vertical Bar")
                    If Not IsNothing(TempQuestion) Then
                        TempQuestion.Locked = False
                    End If

                    TempQuestion = SourceGlass.Questions("Full Horizontal Bar")
                    If Not IsNothing(TempQuestion) Then
                        TempQuestion.Locked = False
                    End If

                    Try
                        ' Under a custom division, ladder counts are unlocked for pattern types
                        ' other than Frank, Prairie and DblPrairie, and for those three nothing is
                        ' changed here; errors from missing questions are swallowed.
                        Select Case JoineryInfo.PatternType
                            Case PrairieBasePattern.PatternTypes.Frank, PrairieBasePattern.PatternTypes.Prairie, PrairieBasePattern.PatternTypes.DblPrairie
                                CustomLadderCountsLocked = False
                            Case Else
                                CustomLadderCountsLocked = False
                                SourceGlass.Questions("Ladder Count Head").Locked = CustomLadderCountsLocked
                                SourceGlass.Questions("Ladder Count Left").Locked = CustomLadderCountsLocked
                                SourceGlass.Questions("Ladder Count Right").Locked = CustomLadderCountsLocked
                                SourceGlass.Questions("Ladder Count Sill").Locked = CustomLadderCountsLocked
                        End Select
                    Catch
                    End Try

                    TempQuestion = SourceGlass.Questions("Octagon Pattern Type")
                    If TempQuestion IsNot Nothing Then
                        TempQuestion.Locked = False
                    End If

                ' Division type "None" hides both bar questions and forces them to their "None"
                ' answers.
                Case UCase("None")
                    SourceGlass.Questions("Vertical Bars").Visible = False
                    SourceGlass.Questions("Vertical Bars").SetCurrentAnswerAndAnsweredBy( _
                              SourceGlass.Questions("Vertical Bars").Answers("None"), AnsweredBy.System)

                    SourceGlass.Questions("Horizontal Bars").Visible = False
                    SourceGlass.Questions("Horizontal Bars").SetCurrentAnswerAndAnsweredBy( _
                              SourceGlass.Questions("Horizontal Bars").Answers("None"), AnsweredBy.System)

            End Select
        End If

        'set visibility off ladder counts before throwing into check box area
        HorzGlassSectionContents = _
            SourceGlass.Questions("Vertical Bars").CurrentStringValue
        ' HorzGlassSectionContents holds the Vertical Bars answer and LadderContentsType holds the
        ' Horizontal Bars answer; the ladder rules below look for "Left", "Right" and "Center" in
        ' the first and for "Top", "Bottom" and "Center" in the second.
        LadderContentsType = _
            SourceGlass.Questions("Horizontal Bars").CurrentStringValue

        Try
            ' Every ladder count question is hidden and has its answers reset and refiltered
            ' before the pattern-specific rules run; a missing question ends the block at that
            ' point and leaves the later questions untouched.
            SourceGlass.Questions("Ladder Count").Visible = False

            SourceGlass.Questions("Ladder Count Head").Visible = False
            SourceGlass.Questions("Ladder Count Head").ShowAllAnswers()
            FilterUnanswered(SourceGlass, SourceGlass.Questions("Ladder Count Head"), JoineryInfo)

            SourceGlass.Questions("Ladder Count Left").Visible = False
            SourceGlass.Questions("Ladder Count Left").ShowAllAnswers()
            FilterUnanswered(SourceGlass, SourceGlass.Questions("Ladder Count Left"), JoineryInfo)
            SourceGlass.Questions("Ladder Count Right").Visible = False
            SourceGlass.Questions("Ladder Count Right").ShowAllAnswers()
            FilterUnanswered(SourceGlass, SourceGlass.Questions("Ladder Count Right"), JoineryInfo)
            SourceGlass.Questions("Ladder Count Sill").Visible = False
            SourceGlass.Questions("Ladder Count Sill").ShowAllAnswers()
            FilterUnanswered(SourceGlass, SourceGlass.Questions("Ladder Count Sill"), JoineryInfo)
        Catch
        End Try

        Select Case JoineryInfo.PatternType
            ' For the ladder pattern, a count question is shown only for a side that has bars, and
            ' its "0" answer is hidden. Example: Horizontal Bars "Top & Bottom" shows the head and
            ' sill counts; "Centered" also contains "Center", so the sill count is shown and
            ' relabelled "Center Horizontal Bar Count".
            Case PrairieBasePattern.PatternTypes.Ladder
                Try
                    'set ladder counts if possible
                    SourceGlass.Questions("Ladder Count").Visible = False
                    If InStr(LadderContentsType, "Top") > 0 Then
                        TempQuestion = SourceGlass.Questions("Ladder Count Head")
                        If Not IsNothing(TempQuestion) Then
                            TempQuestion.Visible = True
                            TempQuestion.Answers("0").Visible = False
                        End If
                    End If

                    If InStr(LadderContentsType, "Bottom") > 0 Or InStr(LadderContentsType, "Center") > 0 Then
                        TempQuestion = SourceGlass.Questions("Ladder Count Sill")
                        If Not IsNothing(TempQuestion) Then

                            TempQuestion.Visible = True
                            TempQuestion.Answers("0").Visible = False

                            ' The label is reset to the backend name first, so a "Center" label
                            ' from an earlier pass does not remain after the answer changes.
                            TempQuestion.DisplayName = TempQuestion.BackendName

                            If InStr(LadderContentsType, "Center") > 0 Then
                                TempQuestion.DisplayName = "Center Horizontal Bar Count"
                            End If

                        End If
                    End If

                    If InStr(HorzGlassSectionContents, "Left") > 0 Or InStr(HorzGlassSectionContents, "Center") > 0 Then
                        TempQuestion = SourceGlass.Questions("Ladder Count Left")
                        If Not IsNothing(TempQuestion) Then
                            TempQuestion.Visible = True
                            TempQuestion.Answers("0").Visible = False

                            TempQuestion.DisplayName = TempQuestion.BackendName

                            If InStr(HorzGlassSectionContents, "Center") > 0 Then
                                TempQuestion.DisplayName = "Center Vertical Bar Count"
                            End If
                        End If
                    End If

                    If InStr(HorzGlassSectionContents, "Right") > 0 Then
                        TempQuestion = SourceGlass.Questions("Ladder Count Right")
                        If Not IsNothing(TempQuestion) Then
                            TempQuestion.Visible = True
                            TempQuestion.Answers("0").Visible = False
                        End If
                    End If

                    Select Case SourceGlass.GlassShape
                        ' On these shapes the left and right counts are locked and follow the head
                        ' count, matched by backend name, and only when the side question has an
                        ' answer of that name; a head question with no current answer throws, and
                        ' the empty Catch ends the block.
                        Case WindowTypes.EgyptianTemple_Frank, WindowTypes.Trapezoid, WindowTypes.EquilateralTriangle
                            'These are all left = right glass counts
                            Dim lc_head_question As Question = SourceGlass.Questions("Ladder Count Head")
                            If Not IsNothing(lc_head_question) Then
                                TempQuestion = SourceGlass.Questions("Ladder Count Left")
                                If Not IsNothing(TempQuestion) Then
                                    TempQuestion.Locked = True
                                    'make sure that the proper answer is set the same as the head's answer
                                    If Not IsNothing(TempQuestion.Answers(lc_head_question.CurrentAnswer.BackendName)) Then
                                        TempQuestion.SetCurrentAnswerAndAnsweredBy(TempQuestion.Answers(lc_head_question.CurrentAnswer.BackendName), AnsweredBy.System)
                                    End If
                                End If
                                TempQuestion = SourceGlass.Questions("Ladder Count Right")
                                If Not IsNothing(TempQuestion) Then
                                    TempQuestion.Locked = True
                                    'make sure that the proper answer is set the same as the head's answer
                                    If Not IsNothing(TempQuestion.Answers(lc_head_question.CurrentAnswer.BackendName)) Then
                                        TempQuestion.SetCurrentAnswerAndAnsweredBy(TempQuestion.Answers(lc_head_question.CurrentAnswer.BackendName), AnsweredBy.System)
                                    End If
                                End If
                            End If
                        Case WindowTypes.Gable_2
                            'Based upon the facing of the window, the other side follows the head
                            Dim lc_head_question As Question = Nothing
                            Dim lc_other_quest As Question = Nothing
                            lc_head_question = SourceGlass.Questions("Ladder Count Head")
                            If Not IsNothing(lc_head_question) Then
                                ' For Gable_2, only one side follows the head, chosen by the
                                ' window's facing: the left count when it faces left, the right
                                ' count when it faces right, and neither for any other facing.
                                Select Case Me.window.Facing
                                    Case FacingTypes.Facing_Left_90_Down
                                        lc_other_quest = SourceGlass.Questions("Ladder Count Left")
                                    Case FacingTypes.Facing_Right_90_Up
                                        lc_other_quest = SourceGlass.Questions("Ladder Count Right")
                                End Select
                                If Not IsNothing(lc_other_quest) Then
                                    lc_other_quest.Locked = True
                                    If Not IsNothing(lc_other_quest.Answers(lc_head_question.CurrentAnswer.BackendName)) Then
                                        lc_other_quest.SetCurrentAnswerAndAnsweredBy(lc_other_quest.Answers(lc_head_question.CurrentAnswer.BackendName), AnsweredBy.System)
                                    End If
                                End If
                            End If
                    End Select
                Catch
                End Try
            ' Prairie and Frank use one ladder and DblPrairie uses two; that overall count is
            ' copied to all four side counts.
            Case PrairieBasePattern.PatternTypes.Prairie, PrairieBasePattern.PatternTypes.DblPrairie, PrairieBasePattern.PatternTypes.Frank
                Try
                    Select Case JoineryInfo.PatternType
                        Case PrairieBasePattern.PatternTypes.Prairie, PrairieBasePattern.PatternTypes.Frank
                            SourceGlass.Questions("Ladder Count").SetCurrentFloatValueAndAnsweredBy(1, AnsweredBy.System)
                        Case PrairieBasePattern.PatternTypes.DblPrairie
                            SourceGlass.Questions("Ladder Count").SetCurrentFloatValueAndAnsweredBy(2, AnsweredBy.System)
                    End Select

                    SourceGlass.Questions("Ladder Count Head").SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions("Ladder Count").CurrentFloatValue, AnsweredBy.System)
                    SourceGlass.Questions("Ladder Count Left").SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions("Ladder Count").CurrentFloatValue, AnsweredBy.System)
                    SourceGlass.Questions("Ladder Count Right").SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions("Ladder Count").CurrentFloatValue, AnsweredBy.System)
                    SourceGlass.Questions("Ladder Count Sill").SetCurrentFloatValueAndAnsweredBy(SourceGlass.Questions("Ladder Count").CurrentFloatValue, AnsweredBy.System)
                Catch
                End Try
        End Select

        If Me.glass.Count > 0 Then
            ' Joinery info is read again after the bar and ladder answers above may have changed;
            ' every step from here on uses this result.
            JoineryInfo = GetJoineryTypeForPatternPrairie(SourceGlass)
        End If

        Select Case SourceGlass.GlassShape
            ' These shapes lose all three side-based vertical answers, leaving only Centered and
            ' None among the vertical answers this method names.
            Case WindowTypes.DiamondFrame_4, WindowTypes.TriangularArch4, WindowTypes.Frank_Arch_D, WindowTypes.Half_Round, WindowTypes.Gothic_5_Heart, WindowTypes.Hexagon_Peak, WindowTypes.Trapezoid, WindowTypes.GothicArch_2, WindowTypes.Rectangle_3, WindowTypes.Pentagon_Left, WindowTypes.Pentagon_Right, WindowTypes.Hexagon_3
                SourceGlass.Questions("Vertical Bars").Answers("Left & Right").Visible = False
                SourceGlass.Questions("Vertical Bars").Answers("Left Only").Visible = False
                SourceGlass.Questions("Vertical Bars").Answers("Right Only").Visible = False

            Case WindowTypes.EllipticalArch_2, WindowTypes.Pentagon, WindowTypes.DiamondFrame_6, WindowTypes.EllipticalArch, WindowTypes.Gothic_1, WindowTypes.Frank_Arch_J
                SourceGlass.Questions("Vertical Bars").Answers("Left & Right").Visible = False
                ' And binds tighter than Or, so the glass's own facing decides and the window's
                ' facing is used only when the glass has none; facing left hides "Left Only", and
                ' any other result hides "Right Only".
                If SourceGlass.GlassFacing = FacingTypes.Facing_Left_90_Down Or SourceGlass.GlassFacing = FacingTypes.None And Me.window.Facing = FacingTypes.Facing_Left_90_Down Then
                    SourceGlass.Questions("Vertical Bars").Answers("Left Only").Visible = False
                Else
                    SourceGlass.Questions("Vertical Bars").Answers("Right Only").Visible = False
                End If

            Case WindowTypes.EgyptianTemple_Frank, WindowTypes.EquilateralTriangle
                ' With a top bar on these shapes, only "Left & Right" and "Centered" are left
                ' among the vertical answers this method names.
                If InStr(SourceGlass.Questions("Horizontal Bars").CurrentStringValue, "Top") > 0 Then
                    SourceGlass.Questions("Vertical Bars").Answers("Left Only").Visible = False
                    SourceGlass.Questions("Vertical Bars").Answers("Right Only").Visible = False
                    SourceGlass.Questions("Vertical Bars").Answers("None").Visible = False
                End If

            Case WindowTypes.Gable_2
                If InStr(SourceGlass.Questions("Horizontal Bars").CurrentStringValue, "Top") > 0 Then
                    ' Gable_2 with a top bar keeps only the single side the glass faces, or the
                    ' side the window faces if the glass has no facing; with neither facing left
                    ' nor right, nothing is hidden.
                    If SourceGlass.GlassFacing = FacingTypes.Facing_Left_90_Down Or SourceGlass.GlassFacing = FacingTypes.None And Me.window.Facing = FacingTypes.Facing_Left_90_Down Then
                        SourceGlass.Questions("Vertical Bars").Answers("Right Only").Visible = False
                        SourceGlass.Questions("Vertical Bars").Answers("None").Visible = False
                    ElseIf SourceGlass.GlassFacing = FacingTypes.Facing_Right_90_Up Or SourceGlass.GlassFacing = FacingTypes.None And Me.window.Facing = FacingTypes.Facing_Right_90_Up Then
                        SourceGlass.Questions("Vertical Bars").Answers("Left Only").Visible = False
                        SourceGlass.Questions("Vertical Bars").Answers("None").Visible = False
                    End If
                End If
        End Select

        ' Pass 0 handles vertical bars across the width and pass 1 handles horizontal bars across
        ' the height, each with its own bar daylight opening, minimum center space and both-sides
        ' answer ("Left & Right" or "Top & Bottom").
        For Index = 0 To 1
            ProcessedGlass = False
            If Index = 0 Then
                If DivisionStartPoint = DivisionStartPointEnum.Based_From_Glass Then
                    AvailableSpace = SourceGlass.Width
                Else
                    AvailableSpace = SourceGlass.DOWidth
                End If
                BarDLO = SourceGlass.Questions("Vertical Bar Daylight Opening").CurrentFloatValue
                ' BarDLO loses half a bar thickness for centerline division, matching the
                ' adjustment made to jint above.
                If GlassDivisionType = BasePatternLibrary.DivisionType.Based_from_Centerline_of_Joinery Then
                    BarDLO -= Me.Grilleapp.BarThickness / 2
                End If
                MinCenterDLO = JoineryInfo.MinCenterVerticalDLO
                TempQuestion = SourceGlass.Questions("Vertical Bars")
                TempAnswer = TempQuestion.Answers("Left & Right")
            ElseIf Index = 1 Then
                If DivisionStartPoint = DivisionStartPointEnum.Based_From_Glass Then
                    AvailableSpace = SourceGlass.Height
                Else
                    AvailableSpace = SourceGlass.DOHeight
                End If
                BarDLO = SourceGlass.Questions("Horizontal Bar Daylight Opening").CurrentFloatValue
                If GlassDivisionType = BasePatternLibrary.DivisionType.Based_from_Centerline_of_Joinery Then
                    BarDLO -= Me.Grilleapp.BarThickness / 2
                End If
                MinCenterDLO = JoineryInfo.MinCenterHorizontalDLO
                TempQuestion = SourceGlass.Questions("Horizontal Bars")
                TempAnswer = TempQuestion.Answers("Top & Bottom")
            End If

            'don't set the 'both' answer invisible or else we lose what was set above
            'then set center joinery answer visible/invalid depending on space
            If Not (TempQuestion Is Nothing) AndAlso Not (TempAnswer Is Nothing) AndAlso TempAnswer.Visible Then
                'determine space available left over after both bars
                AvailableSpace = AvailableSpace - 2 * BarDLO - 2 * Me.Grilleapp.BarThickness

                ' The space left between two bars is the available size minus both bar daylight
                ' openings and both thicknesses, e.g. width 30, BarDLO 3 and thickness 0.75 leave
                ' 22.5. This only runs while the both-sides answer is still visible, so rules
                ' above that hid it are kept. Centered is hidden first and shown again only when
                ' the joinery says it is always valid, except on EgyptianTemple_Frank with a top
                ' bar.
                TempAnswer2 = TempQuestion.Answers("Centered")
                TempAnswer2.Visible = False
                If JoineryInfo.CenterValid = CenterValidTypes.Always Then
                    Select Case SourceGlass.GlassShape
                        Case WindowTypes.EgyptianTemple_Frank
                            If InStr(SourceGlass.Questions("Horizontal Bars").CurrentStringValue, "Top") = 0 Then
                                TempAnswer2.Visible = True
                            End If
                        Case Else
                            TempAnswer2.Visible = True
                    End Select
                End If

                ' Too little center space hides the both-sides answer and, for
                ' Only_When_Both_are_Not, shows Centered; a current both-sides answer moves to
                ' Centered and a pattern limitation is recorded. If Centered stays hidden, the
                ' sweep for invisible answers further down replaces it again.
                If AvailableSpace < MinCenterDLO Then
                    If JoineryInfo.CenterValid = CenterValidTypes.Only_When_Both_are_Not Then
                        TempAnswer2.Visible = True
                    End If
                    TempAnswer.Visible = False

                    If TempQuestion.CurrentAnswer Is TempAnswer Then
                        TempQuestion.SetCurrentAnswerAndAnsweredBy(TempAnswer2, AnsweredBy.System)
                        'Inform the user that both bars cannot be placed in this daylight opening
                        GrillePatternHelperFunctions.AddPatternLimitation(SourceGlass, "Both bars not valid")
                    End If

                Else
                    ' Otherwise, for horizontal bars on joinery where head and sill intersection
                    ' is invalid, each comp that has a radius and a radius segment is tested
                    ' against the arc.
                    ValidForTube = False

                    If JoineryInfo.HeadSillIntersectionInvalid AndAlso Index = 1 AndAlso Not IsNothing(Comps) Then
                        For Each Comp In Comps
                            If Comp.OSRadius > 0 And Not IsNothing(Comp.RadSeg) Then
                                RS = Comp.RadSeg

                                Select Case SourceGlass.GlassShape
                                    Case WindowTypes.EllipticalArch_7
                                        'The DLO for the top and bottom has to fit within the elliptical area
                                        Dim CenterX As Single
                                        Dim CenterY As Single
                                        Dim Dist As Single
                                        Dim Dist1 As Single
                                        Dim Dist2 As Single
                                        Dim ArcY As Single
                                        CenterX = RS.CenterX
                                        CenterY = RS.CenterY
                                        Dist = CenterX - Horiz_Min
                                        ' Dist is the horizontal distance from the arc center to
                                        ' the opening's start. When OSRadius less BarDLO and a
                                        ' thickness is no more than Dist, ArcY is the arc height
                                        ' for radius OSRadius less BarDLO, taken BarDLO in from
                                        ' the far edge. With a bottom bar, ArcY less a thickness
                                        ' below Vert_Min plus BarDLO, a thickness and MinDistance
                                        ' sets LegalMessage; without one, ArcY below Vert_Min plus
                                        ' MinDistance sets IllegalMessage. A negative square-root
                                        ' argument yields NaN, so every comparison is False and no
                                        ' flag is set.
                                        If (Comp.OSRadius - BarDLO - Me.Grilleapp.BarThickness) ^ 2 <= Dist ^ 2 Then
                                            ValidForTube = True
                                            If CenterY <= Vert_Min Then
                                                ArcY = Convert.ToSingle(CenterY + Math.Sqrt((Comp.OSRadius - BarDLO) ^ 2 - (Horiz_Min + Horiz_Max - BarDLO - CenterX) ^ 2))

                                                If InStr(SourceGlass.Questions("Horizontal Bars").CurrentStringValue, "Bottom") > 0 Then
                                                    If ArcY - Me.Grilleapp.BarThickness < Vert_Min + BarDLO + Me.Grilleapp.BarThickness + Me.Grilleapp.MinDistance Then
                                                        LegalMessage = True
                                                    End If
                                                ElseIf ArcY < Vert_Min + Me.Grilleapp.MinDistance Then
                                                    IllegalMessage = True
                                                End If
                                            End If
                                        Else
                                            ' Otherwise Dist1 and Dist2 are the arc heights at the
                                            ' opening's start for radii OSRadius-BarDLO-thickness
                                            ' and OSRadius-BarDLO, shifted to be measured from
                                            ' Vert_Min. Example: OSRadius 20, BarDLO 3, thickness
                                            ' 1, Dist 10, CenterY 5 and Vert_Min 10 give Dist1 of
                                            ' about 7.49 and Dist2 of about 8.75, so neither flag
                                            ' is set; a Dist1 below 4 would mark the tube valid
                                            ' with LegalMessage.
                                            Dist1 = CSng(Math.Sqrt((Comp.OSRadius - BarDLO - Me.Grilleapp.BarThickness) ^ 2 - Dist ^ 2))
                                            Dist2 = CSng(Math.Sqrt((Comp.OSRadius - BarDLO) ^ 2 - Dist ^ 2))

                                            If Dist1 > 0 Then
                                                Dist1 -= Vert_Min
                                                Dist1 += CenterY
                                                Dist2 -= Vert_Min
                                                Dist2 += CenterY
                                            End If
                                            If Dist1 < BarDLO + Me.Grilleapp.BarThickness Then
                                                ValidForTube = True
                                                LegalMessage = True
                                            ElseIf Dist2 <= 0 Then
                                                IllegalMessage = True
                                            End If
                                        End If
                                    Case WindowTypes.ArchPointedGothic_8
                                        'The DLO for the top and bottom has to fit within the arch,
                                        'measured from the side the window faces
                                        Dim CenterX As Single
                                        Dim CenterY As Single
                                        Dim Dist As Single
                                        Dim Dist1 As Single
                                        Dim ArcY As Single
                                        CenterX = RS.CenterX
                                        CenterY = RS.CenterY
                                        ' The gothic arch measures Dist from the opening's start,
                                        ' or from its far edge when the window faces right, and
                                        ' compares absolute values. In its first branch the tube
                                        ' is not marked valid, and a Dist1 at or below zero sets
                                        ' IllegalMessage even if LegalMessage was also set.
                                        Dist = CenterX - Horiz_Min
                                        Select Case Me.window.Facing
                                            Case FacingTypes.Facing_Right_90_Up
                                                Dist = CenterX - (Horiz_Min + Horiz_Max)
                                        End Select
                                        If Math.Abs(Comp.OSRadius - BarDLO - Me.Grilleapp.BarThickness) <= Math.Abs(Dist) Then
                                            If CenterY <= Vert_Min Then
                                                ArcY = Convert.ToSingle(CenterY + Math.Sqrt((Comp.OSRadius - BarDLO) ^ 2 - (Horiz_Min + Horiz_Max - BarDLO - CenterX) ^ 2))
                                                If InStr(SourceGlass.Questions("Horizontal Bars").CurrentStringValue, "Bottom") > 0 Then
                                                    If ArcY < Vert_Min + BarDLO + Me.Grilleapp.BarThickness + Me.Grilleapp.MinDistance Then
                                                        IllegalMessage = True
                                                    End If
                                                ElseIf ArcY < Vert_Min + Me.Grilleapp.MinDistance Then
                                                    IllegalMessage = True
                                                End If
                                            End If
                                        Else
                                            Dist1 = CSng(Math.Sqrt((Comp.OSRadius - BarDLO - Me.Grilleapp.BarThickness) ^ 2 - Dist ^ 2))
                                            If Dist1 > 0 Then
                                                Dist1 -= Vert_Min
                                                Dist1 += CenterY
                                            End If
                                            If Dist1 < BarDLO + Me.Grilleapp.BarThickness Then
                                                ValidForTube = True
                                                LegalMessage = True
                                            End If
                                            If Dist1 <= 0 Then
                                                IllegalMessage = True
                                            End If
                                        End If
                                End Select

                                ' These flags are only ever set to True within this method, so
                                ' once set they act on every later radius comp as well.
                                ' IllegalMessage hides vertical "Left & Right"; because And binds
                                ' before Or, EllipticalArch_7 hides both single-side answers,
                                ' while ArchPointedGothic_8 hides only the side that matches the
                                ' glass or window facing. LegalMessage hides "Top & Bottom" and
                                ' "Bottom Only".
                                If IllegalMessage Then
                                    SourceGlass.Questions("Vertical Bars").Answers("Left & Right").Visible = False
                                    If SourceGlass.GlassShape = WindowTypes.EllipticalArch_7 Or SourceGlass.GlassShape = WindowTypes.ArchPointedGothic_8 And (SourceGlass.GlassFacing = FacingTypes.Facing_Left_90_Down Or Me.window.Facing = FacingTypes.Facing_Left_90_Down) Then
                                        SourceGlass.Questions("Vertical Bars").Answers("Left Only").Visible = False
                                    End If
                                    If SourceGlass.GlassShape = WindowTypes.EllipticalArch_7 Or SourceGlass.GlassShape = WindowTypes.ArchPointedGothic_8 And (SourceGlass.GlassFacing = FacingTypes.Facing_Right_90_Up Or Me.window.Facing = FacingTypes.Facing_Right_90_Up) Then
                                        SourceGlass.Questions("Vertical Bars").Answers("Right Only").Visible = False
                                    End If
                                ElseIf LegalMessage Then
                                    'Don't let them set it to both
                                    TempAnswer.Visible = False
                                    'Don't let them set the answer to bottom only
                                    SourceGlass.Questions("Horizontal Bars").Answers("Bottom Only").Visible = False
                                End If
                            End If
                        Next
                    End If

                    ' When no comp marked the tube valid, the both-sides answer is shown again
                    ' and, for Only_When_Both_are_Not, Centered is hidden and a current Centered
                    ' is moved back to both sides; a valid tube leaves any hiding done by the
                    ' flags in place.
                    If ValidForTube = False Then
                        If JoineryInfo.CenterValid = CenterValidTypes.Only_When_Both_are_Not Then
                            TempAnswer2.Visible = False
                        End If
                        TempAnswer.Visible = True
                        If Not TempAnswer2.Visible AndAlso TempQuestion.CurrentAnswer Is TempAnswer2 Then
                            TempQuestion.SetCurrentAnswerAndAnsweredBy(TempAnswer, AnsweredBy.System)
                        End If
                    End If
                End If

            End If

            ' Cleared so that the next pass starts with no question or answer carried over from
            ' this one.
            TempQuestion = Nothing
            TempAnswer = Nothing
        Next

        '***************************************************************************************

        TempQuestion = SourceGlass.Questions("Grille Division Type")

        'If typical perimeter visible, then set appropriate glasses to this setting; otherwise, reset current answer to 'Typical'
        If Not TempQuestion.Answers("Typical Perimeter") Is Nothing Then
            ' Typical Perimeter follows the joinery's PerimeterValid; when it is hidden while
            ' being the current answer, the division type question is passed to
            ' ValidateCurrentAnswer.
            If JoineryInfo.PerimeterValid Then
                TempQuestion.Answers("Typical Perimeter").Visible = True
            Else
                TempQuestion.Answers("Typical Perimeter").Visible = False
                If TempQuestion.CurrentStringValue = "Typical Perimeter" Then
                    GrillePatternHelperFunctions.ValidateCurrentAnswer(TempQuestion)
                End If
            End If

            ' If Typical Perimeter is offered but either both-sides bar answer has been hidden,
            ' plain Typical is hidden, and a current Typical moves every glass, not only this one,
            ' to Typical Perimeter.
            If TempQuestion.Answers("Typical Perimeter").Visible AndAlso _
                (Not SourceGlass.Questions("Horizontal Bars").Answers("Top & Bottom").Visible Or Not SourceGlass.Questions("Vertical Bars").Answers("Left & Right").Visible) Then
                TempQuestion.Answers("Typical").Visible = False
                If TempQuestion.CurrentStringValue = "Typical" Then
                    'reset to typical perimeter
                    For Each TempGlass In Me.glass
                        TempGlass.Questions("Grille Division Type").SetCurrentAnswerAndAnsweredBy( _
                                                TempGlass.Questions("Grille Division Type").Answers("Typical Perimeter"), AnsweredBy.System)
                    Next
                End If
            End If
        End If

        'set centered visibility
        If SourceGlass.GlassShape = WindowTypes.RectangularArchFrank_D Or SourceGlass.GlassShape = WindowTypes.Rectangle Then
            ' Horizontal Centered survives only on Rectangle and RectangularArchFrank_D, and there
            ' only while Top & Bottom is visible or both single-side answers are; vertical
            ' Centered follows the same rule on every shape. Example: on a Pentagon, a Centered
            ' answer shown by the space check above is hidden again here.
            If (SourceGlass.Questions("Horizontal Bars").Answers("Top Only").Visible = False Or _
                SourceGlass.Questions("Horizontal Bars").Answers("Bottom Only").Visible = False) And _
                SourceGlass.Questions("Horizontal Bars").Answers("Top & Bottom").Visible = False Then

                SourceGlass.Questions("Horizontal Bars").Answers("Centered").Visible = False
            End If
        Else
            SourceGlass.Questions("Horizontal Bars").Answers("Centered").Visible = False
        End If
        If (SourceGlass.Questions("Vertical Bars").Answers("Left Only").Visible = False Or _
                SourceGlass.Questions("Vertical Bars").Answers("Right Only").Visible = False) And _
                SourceGlass.Questions("Vertical Bars").Answers("Left & Right").Visible = False Then
            SourceGlass.Questions("Vertical Bars").Answers("Centered").Visible = False
        End If

        '***************************************************************************************

        'Set the visibility of the answers based on previous answers of the questions
        Select Case SourceGlass.GlassShape
            Case WindowTypes.EgyptianTemple_Frank, WindowTypes.EquilateralTriangle
                ' The remaining shape rules narrow the horizontal answers: triangle-like shapes
                ' with a top bar lose Bottom Only and None, Half_Round and Hexagon_Peak keep only
                ' Top Only among the answers this method names, and Octagon loses both single-side
                ' answers.
                If InStr(SourceGlass.Questions("Horizontal Bars").CurrentStringValue, "Top") > 0 Then
                    SourceGlass.Questions("Horizontal Bars").Answers("Bottom Only").Visible = False
                    SourceGlass.Questions("Horizontal Bars").Answers("None").Visible = False
                End If

            Case WindowTypes.Half_Round, WindowTypes.Hexagon_Peak
                SourceGlass.Questions("Horizontal Bars").Answers("Top & Bottom").Visible = False
                SourceGlass.Questions("Horizontal Bars").Answers("Bottom Only").Visible = False
                SourceGlass.Questions("Horizontal Bars").Answers("None").Visible = False

            Case WindowTypes.Octagon
                TempQuestion = SourceGlass.Questions("Horizontal Bars")
                If TempQuestion IsNot Nothing Then
                    TempQuestion.Answers("Top Only").Visible = False
                    TempQuestion.Answers("Bottom Only").Visible = False
                End If

        End Select

        'Check vert & horiz answers: if the current answer is invisible,
        'set the current answer to the first visible one that is not Centered
        For Index = 0 To 1
            ' A current bar answer that is now hidden, matched by StringValue against
            ' CurrentStringValue, is replaced by the first visible answer in collection order
            ' whose backend name is not "Centered"; if there is no such answer, the hidden answer
            ' stays current.
            If Index = 0 Then
                TempQuestion = SourceGlass.Questions("Vertical Bars")
            Else
                TempQuestion = SourceGlass.Questions("Horizontal Bars")
            End If

            For Each TempAnswer In TempQuestion.Answers
                If TempAnswer.StringValue = TempQuestion.CurrentStringValue Then
                    If TempAnswer.Visible = False Then
                        'The answer we are on is invisible so lets find a replacement
                        For Each TempAnswer2 In TempQuestion.Answers
                            If TempAnswer2.Visible = True And Not TempAnswer2.BackendName = "Centered" Then
                                TempQuestion.SetCurrentAnswerAndAnsweredBy(TempAnswer2, AnsweredBy.System)
                                Exit For
                            End If
                        Next
                    End If

                End If

            Next

        Next

        '***************************************************************************************

        'Set the visibility of the Number Wide Question
        TempQuestion = SourceGlass.Questions("Number Wide")
        If Not IsNothing(TempQuestion) Then
            ' Number Wide starts hidden and is relabelled on each pass. It is shown only when
            ' supports are allowed, vertical bars are not "Centered", horizontal bars are not
            ' "None" and the support purpose includes horizontal parts; a "Centered" vertical
            ' answer forces it to "0" instead.
            TempQuestion.DisplayName = "Number of Support Bars Wide"

            TempQuestion.Visible = False

            If JoineryInfo.SupportBarsValid = SupportBarsValid.MidBarSupport Or JoineryInfo.SupportBarsValid = SupportBarsValid.StubSupports Or _
               JoineryInfo.SupportBarsValid = SupportBarsValid.FullSupports Or JoineryInfo.SupportBarsValid = SupportBarsValid.OptionalSupports Then

                'if vertical bars is center only, then no supports
                If SourceGlass.Questions("Vertical Bars") IsNot Nothing AndAlso _
                   SourceGlass.Questions("Vertical Bars").CurrentAnswer IsNot Nothing AndAlso _
                   SourceGlass.Questions("Vertical Bars").CurrentAnswerBackendName = "Centered" Then

                    TempQuestion.SetCurrentAnswerAndAnsweredBy(TempQuestion.Answers("0"), AnsweredBy.System)

                Else 'If not center only vertical bars
                    HorizontalBarsQuestion = SourceGlass.Questions("Horizontal Bars")

                    If HorizontalBarsQuestion IsNot Nothing AndAlso _
                       HorizontalBarsQuestion.CurrentAnswerBackendName <> "None" Then

                        Select Case JoineryInfo.SupportBarPurpose
                            Case SupportBarOrientations.AllComponents, SupportBarOrientations.SillOnly, _
                                 SupportBarOrientations.HorizontalComponentsOnly, _
                                 SupportBarOrientations.Headonly, SupportBarOrientations.SillAndSides
                                TempQuestion.Visible = True

                                Select Case JoineryInfo.SupportBarsValid
                                    Case SupportBarsValid.None, SupportBarsValid.StubSupports, SupportBarsValid.OptionalSupports, SupportBarsValid.MidBarSupport
                                        ' The allowed count comes from the DO width as one less
                                        ' than GetMaxNum for that width and the minimum distance,
                                        ' so a result of 5 leaves answers 0 to 4 visible;
                                        ' trapezoids and equilateral triangles with no bottom bar,
                                        ' checked case-insensitively, allow only 0.
                                        BarGap = SourceGlass.DOWidth

                                        MaxDivisions = CType(GetMaxNum(BarGap, Me.Grilleapp.MinDistance) - 1, Single)

                                        Select Case SourceGlass.GlassShape

                                            Case WindowTypes.Trapezoid, WindowTypes.EquilateralTriangle
                                                If InStr(LadderContentsType, "bottom", CompareMethod.Text) = 0 Then
                                                    MaxDivisions = 0

                                                End If
                                        End Select

                                        For Each TempAnswer In TempQuestion.Answers
                                            TempAnswer.Visible = False
                                            If TempAnswer.FloatValue <= MaxDivisions Then
                                                TempAnswer.Visible = True

                                            End If
                                        Next

                                    ' Of the support values that reach this point, FullSupports
                                    ' lands here and allows only 0 or 1.
                                    Case Else
                                        'either no bar or safe bar
                                        TempQuestion.HideAllAnswers()
                                        TempQuestion.Answers("0").Visible = True
                                        TempQuestion.Answers("1").Visible = True

                                End Select

                        End Select
                    End If
                End If

            End If

            ' Frank patterns that allow extra vertical bars show the question under its backend
            ' name, replacing the support-bar label and the visibility set above; every other case
            ' passes it to ValidateCurrentAnswer.
            If JoineryInfo.PatternType = PrairieBasePattern.PatternTypes.Frank AndAlso _
               JoineryInfo.FrankSettings.AllowExtraVerticalBars Then
                TempQuestion.DisplayName = TempQuestion.BackendName
                TempQuestion.Visible = True
            Else
                GrillePatternHelperFunctions.ValidateCurrentAnswer(TempQuestion)
            End If

        End If
        '***************************************************************************************
        'Set the visibility of the Number High Question
        TempQuestion = SourceGlass.Questions("Number High")
        ' Number High mirrors Number Wide with the axes swapped: it needs horizontal bars other
        ' than "Centered", vertical bars other than "None", and a vertical answer containing Left
        ' or Right before it is shown, and both shape groups apply that same test.
        If Not IsNothing(TempQuestion) Then

            TempQuestion.DisplayName = "Number of Support Bars High"
            TempQuestion.Visible = False

            If JoineryInfo.SupportBarsValid = SupportBarsValid.MidBarSupport Or JoineryInfo.SupportBarsValid = SupportBarsValid.StubSupports Or _
               JoineryInfo.SupportBarsValid = SupportBarsValid.FullSupports Or JoineryInfo.SupportBarsValid = SupportBarsValid.OptionalSupports Then
                'if horizontal bars is center only, then no supports
                If SourceGlass.Questions("Horizontal Bars") IsNot Nothing AndAlso _
                   SourceGlass.Questions("Horizontal Bars").CurrentAnswer IsNot Nothing AndAlso _
                   SourceGlass.Questions("Horizontal Bars").CurrentAnswerBackendName = "Centered" Then

                    TempQuestion.SetCurrentAnswerAndAnsweredBy(TempQuestion.Answers("0"), AnsweredBy.System)

                Else 'If not center only horizontal bars
                    VerticalBarsQuestion = SourceGlass.Questions("Vertical Bars")
                    If VerticalBarsQuestion IsNot Nothing AndAlso _
                       VerticalBarsQuestion.CurrentAnswerBackendName <> "None" Then
                        Select Case JoineryInfo.SupportBarPurpose
                            Case SupportBarOrientations.AllComponents, SupportBarOrientations.VerticalComponentsOnly, SupportBarOrientations.SillAndSides
                                'Allow visibility in cases where we have allcomps, vertical only, and sill and sides
                                Select Case SourceGlass.GlassShape

                                    Case WindowTypes.RectangularArchFrank_D, WindowTypes.Pentagon, WindowTypes.Gable_2, _
                                         WindowTypes.EllipticalArch_7, WindowTypes.ArchPointedGothic_8, WindowTypes.DiamondFrame_6, _
                                         WindowTypes.EllipticalArch, WindowTypes.Eyebrow_Arch_kb
                                        If Not IsNothing(SourceGlass.Questions("Vertical Bars")) Then
                                            If InStr(SourceGlass.Questions("Vertical Bars").CurrentStringValue, "Left") > 0 _
                                            Or InStr(SourceGlass.Questions("Vertical Bars").CurrentStringValue, "Right") > 0 Then
                                                TempQuestion.Visible = True

                                            End If
                                        End If

                                    Case Else
                                        If Not IsNothing(SourceGlass.Questions("Vertical Bars")) AndAlso _
                                           (InStr(SourceGlass.Questions("Vertical Bars").CurrentStringValue, "Left") > 0 _
                                           Or InStr(SourceGlass.Questions("Vertical Bars").CurrentStringValue, "Right") > 0) Then
                                            TempQuestion.Visible = True

                                        End If
                                End Select
                                Select Case JoineryInfo.SupportBarsValid
                                    Case SupportBarsValid.None

                                    Case Else

                                        BarGap = SourceGlass.DOHeight

                                        ' Answers up to one less than GetMaxNum for the DO height
                                        ' stay visible, and any such answer also shows the
                                        ' question, so it can appear even when the Left/Right test
                                        ' above left it hidden.
                                        MaxDivisions = CType(GetMaxNum(BarGap, Me.Grilleapp.MinDistance) - 1, Single)

                                        For Each TempAnswer In TempQuestion.Answers
                                            TempAnswer.Visible = False
                                            If TempAnswer.FloatValue <= MaxDivisions Then
                                                TempQuestion.Visible = True
                                                TempAnswer.Visible = True
                                            End If
                                        Next
                                End Select
                        End Select
                    End If
                End If
            End If
            ' Number High is validated whatever branch ran above, whereas Number Wide is validated
            ' only outside the Frank extra-bars case.
            GrillePatternHelperFunctions.ValidateCurrentAnswer(TempQuestion)

        End If

        '***************************************************************************************
        'Set the visibility of the Support Bars Question
        TempQuestion = SourceGlass.Questions("Support Bars")
        If Not IsNothing(TempQuestion) Then
            'Set to be invisible on creation
            TempQuestion.Visible = False

            If JoineryInfo.SupportBarsValid = SupportBarsValid.OptionalSupports Then

                ' Support Bars is offered only for optional supports on a non-typical division,
                ' and only once Number Wide or Number High is visible with a count above zero;
                ' AndAlso binds before OrElse, so each side of the OrElse is tested as a unit. It
                ' must run after those two questions are settled, and typical divisions lock it.
                If InStr(SourceGlass.Questions("Grille Division Type").CurrentAnswerBackendName, "Typical", CompareMethod.Text) = 0 Then

                    TempQuestion2 = SourceGlass.Questions("Number Wide")
                    TempQuestion3 = SourceGlass.Questions("Number High")

                    If Not TempQuestion2 Is Nothing AndAlso _
                       TempQuestion2.Visible AndAlso _
                       TempQuestion2.CurrentFloatValue > 0 _
                       OrElse Not TempQuestion3 Is Nothing AndAlso _
                       TempQuestion3.Visible AndAlso _
                       TempQuestion3.CurrentFloatValue > 0 Then

                        TempQuestion.Locked = False
                        TempQuestion.Visible = True
                        TempQuestion.ShowAllAnswers()
                        FilterUnanswered(SourceGlass, TempQuestion, JoineryInfo)
                    End If

                Else
                    TempQuestion.Locked = True
                End If

            End If

        End If

        '***************************************************************************************
        'Number of Spokes Question
        If SourceGlass.Questions("Number of Spokes") IsNot Nothing Then
            SourceGlass.Questions("Number of Spokes").Visible = False
            ' Spokes start hidden, and with no spoke options the answer is forced to "0". On the
            ' listed shapes with a top bar, Draw1Spoke forces "1" while the question stays hidden;
            ' otherwise it is shown with a shape-based maximum. Listed shapes without a top bar
            ' keep their current answer while hidden, and all other shapes are forced to "0".
            If JoineryInfo.SpokeOptions = SpokeOptionsEnum.NA Then
                'No Spokes options. So set current answer to 0, but don't make it visible.
                SourceGlass.Questions("Number of Spokes").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Number of Spokes").Answers("0"), AnsweredBy.System)
            Else
                Select Case SourceGlass.GlassShape
                    Case WindowTypes.TriangularArch4, WindowTypes.Pentagon, WindowTypes.EgyptianTemple_Frank, WindowTypes.Gable_2, _
                         WindowTypes.EllipticalArch_7, WindowTypes.ArchPointedGothic_8, WindowTypes.Frank_Arch_D, WindowTypes.DiamondFrame_6, _
                         WindowTypes.Half_Round, WindowTypes.Hexagon_Peak
                        If InStr(SourceGlass.Questions("Horizontal Bars").CurrentStringValue, "Top") > 0 Then
                            If JoineryInfo.SpokeOptions = SpokeOptionsEnum.Draw1Spoke Then
                                SourceGlass.Questions("Number of Spokes").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Number of Spokes").Answers("1"), AnsweredBy.System)
                            Else
                                SourceGlass.Questions("Number of Spokes").Visible = True

                                'First determine the potential max number of spokes
                                Select Case SourceGlass.GlassShape
                                    Case WindowTypes.TriangularArch4, WindowTypes.EgyptianTemple_Frank, WindowTypes.EllipticalArch_7, WindowTypes.Frank_Arch_D, _
                                         WindowTypes.Half_Round, WindowTypes.Gothic_5_Heart, WindowTypes.Circle, WindowTypes.Hexagon_Peak, _
                                         WindowTypes.Trapezoid, WindowTypes.EquilateralTriangle
                                        ' The maximum is 8 for the shapes listed here and 3 for
                                        ' the others that reach this point (Pentagon, Gable_2,
                                        ' ArchPointedGothic_8 and DiamondFrame_6); a visible
                                        ' Support Bars question answered "Full Supports" drops it
                                        ' to 0.
                                        NumberSpokes = 8
                                    Case Else
                                        NumberSpokes = 3
                                End Select

                                If JoineryInfo.SupportBarsValid = SupportBarsValid.OptionalSupports AndAlso _
                                   Not IsNothing(SourceGlass.Questions("Support Bars")) AndAlso _
                                   SourceGlass.Questions("Support Bars").Visible AndAlso _
                                   SourceGlass.Questions("Support Bars").CurrentAnswer.BackendName = "Full Supports" Then
                                    NumberSpokes = 0
                                End If

                                For Each TempAnswer In SourceGlass.Questions("Number of Spokes").Answers
                                    If TempAnswer.FloatValue <= NumberSpokes Then
                                        TempAnswer.Visible = True

                                        Select Case SourceGlass.GlassShape
                                            ' Half_Round and Hexagon_Peak allow only 4, 6 or 8
                                            ' within the maximum, so with Full Supports, where the
                                            ' maximum is 0, none of their answers is left visible.
                                            Case WindowTypes.Half_Round, WindowTypes.Hexagon_Peak
                                                Select Case TempAnswer.FloatValue
                                                    Case 4, 6, 8
                                                    Case Else
                                                        TempAnswer.Visible = False
                                                End Select
                                        End Select
                                    Else
                                        TempAnswer.Visible = False
                                    End If
                                Next
                                ' GetCompanyMaximums runs on the glass after the shape limits are
                                ' applied and before the current spoke answer is validated.
                                GetCompanyMaximums(SourceGlass)
                                GrillePatternHelperFunctions.ValidateCurrentAnswer(SourceGlass.Questions("Number of Spokes"))
                            End If
                        End If

                    Case Else
                        SourceGlass.Questions("Number of Spokes").SetCurrentAnswerAndAnsweredBy(SourceGlass.Questions("Number of Spokes").Answers("0"), AnsweredBy.System)

                End Select
            End If

            ' A hidden spokes question gets its full answer list back and is refiltered, so
            ' answers hidden above do not stay hidden while the question itself is not shown.
            If SourceGlass.Questions("Number of Spokes").Visible = False Then
                SourceGlass.Questions("Number of Spokes").ShowAllAnswers()
                FilterUnanswered(SourceGlass, SourceGlass.Questions("Number of Spokes"), JoineryInfo)
            End If
        End If
        '***************************************************************************************

        'Make full horizontal bar invisible unless joint is Frank Pattern
        TempQuestion = SourceGlass.Questions("Full Horizontal Bar")
        If Not IsNothing(TempQuestion) Then
            TempQuestion.Visible = False
            ' Full Horizontal Bar is shown only for Frank patterns, except LitePattern12, which
            ' instead forces "No" and keeps it hidden; non-Frank patterns keep whatever answer it
            ' had.
            If JoineryInfo.PatternType = PrairieBasePattern.PatternTypes.Frank Then
                Select Case JoineryInfo.FrankSettings.FrankType
                    Case PrairieBasePattern.FLWType.LitePattern12
                        TempQuestion.SetCurrentAnswerAndAnsweredBy(TempQuestion.Answers("No"), AnsweredBy.System)
                    Case Else
                        TempQuestion.Visible = True
                End Select
            End If
        End If

        'Make Full Vertical bar invisible unless joint is Frank Pattern
        TempQuestion = SourceGlass.Questions("Full Vertical Bar")

        If Not IsNothing(TempQuestion) Then
            TempQuestion.Visible = False
            ' Full Vertical Bar follows the same scheme, with LitePattern14 and LitePattern12
            ' forcing "Yes".
            If JoineryInfo.PatternType = PrairieBasePattern.PatternTypes.Frank Then
                Select Case JoineryInfo.FrankSettings.FrankType
                    Case PrairieBasePattern.FLWType.LitePattern14, PrairieBasePattern.FLWType.LitePattern12
                        TempQuestion.SetCurrentAnswerAndAnsweredBy(TempQuestion.Answers("Yes"), AnsweredBy.System)
                    Case Else
                        TempQuestion.Visible = True
                End Select
            End If
        End If

        '***************************************************************************************

        'Show the lite size only for Frank patterns that are not LitePattern12
        TempQuestion = SourceGlass.Questions("Frank Lite Size")
        If Not IsNothing(TempQuestion) Then
            TempQuestion.Visible = False
            ' Frank Lite Size is shown only for Frank patterns other than LitePattern12 whose
            ' settings mark the size as visible.
            If JoineryInfo.PatternType = PrairieBasePattern.PatternTypes.Frank AndAlso _
                   JoineryInfo.FrankSettings.FrankType <> PrairieBasePattern.FLWType.LitePattern12 AndAlso _
                   JoineryInfo.FrankSettings.FrankSizeVisible Then

                TempQuestion.Visible = True
            End If
        End If

        'For Frank patterns, only both-sided bars are allowed
        If JoineryInfo.PatternType = PrairieBasePattern.PatternTypes.Frank AndAlso _
           SourceGlass.Questions("Grille Division Type").CurrentStringValue <> "None" Then

            ' A Frank pattern with a division type other than "None" leaves "Left & Right" as the
            ' only vertical answer this method names, and locks it. Horizontal bars lose Bottom
            ' Only, Centered and None, and Top Only as well unless the Frank type is Custom, and
            ' they are locked unless it is Custom. These hides come after the sweep for invisible
            ' current answers above, which is not repeated here.
            TempQuestion = SourceGlass.Questions("Vertical Bars")
            If Not IsNothing(TempQuestion) Then
                TempQuestion.Answers("Left Only").Visible = False
                TempQuestion.Answers("Right Only").Visible = False
                TempQuestion.Answers("Centered").Visible = False
                TempQuestion.Answers("None").Visible = False
                TempQuestion.Locked = True
            End If

            TempQuestion = SourceGlass.Questions("Horizontal Bars")
            If Not IsNothing(TempQuestion) Then
                Select Case JoineryInfo.FrankSettings.FrankType
                    Case PrairieBasePattern.FLWType.Custom
                    Case Else
                        TempQuestion.Answers("Top Only").Visible = False
                End Select
                TempQuestion.Answers("Bottom Only").Visible = False
                TempQuestion.Answers("Centered").Visible = False
                TempQuestion.Answers("None").Visible = False
            End If

            Select Case JoineryInfo.FrankSettings.FrankType
                Case PrairieBasePattern.FLWType.Custom
                Case Else
                    TempQuestion.Locked = True
            End Select

        End If

        '***************************************************************************************

        'Set the visibility of the Octagon Pattern Type Question answers
        TempQuestion = SourceGlass.Questions("Octagon Pattern Type")
        If TempQuestion IsNot Nothing Then
            'Set to be invisible on creation
            TempQuestion.Visible = False
            ' All answers are hidden first, so only those shown again in the loop are offered; any
            ' backend name not handled below stays hidden.
            TempQuestion.HideAllAnswers()

            For Each TempAnswer In TempQuestion.Answers
                Select Case TempAnswer.BackendName
                    Case "Normal"
                        TempAnswer.Visible = True
                    Case "Vertical and Horizontal Bars Only"
                        TempAnswer.Visible = True
                    Case "Angled Bars Cut Down"
                        LadderSettings = New LadderSegs
                        GetLadderCount(SourceGlass, LadderSettings)
                        ' "Angled Bars Cut Down" is offered only when GetLadderCount gives the
                        ' same positive count on all four sides, e.g. 2, 2, 2, 2; counts of 2, 2,
                        ' 1, 1 keep it hidden.
                        If LadderSettings.Head > 0 AndAlso LadderSettings.Sill > 0 _
                            AndAlso LadderSettings.RightSide > 0 AndAlso LadderSettings.LeftSide > 0 _
                            AndAlso LadderSettings.Head = LadderSettings.Sill _
                            AndAlso LadderSettings.LeftSide = LadderSettings.RightSide _
                            AndAlso LadderSettings.Head = LadderSettings.LeftSide Then

                            TempAnswer.Visible = True
                        End If
                End Select
            Next

            ' The octagon pattern question itself is shown only for Octagon glass when the joinery
            ' allows octagon settings, while its answers are prepared regardless.
            If JoineryInfo.AllowOctagonSettings Then
                Select Case SourceGlass.GlassShape
                    Case WindowTypes.Octagon
                        TempQuestion.Visible = True

                End Select
            End If
        End If

        StopProcessing = False

        'set the visibility of the Bring Through question
        SetBringThroughVisibility(SourceGlass)

        'set the answers visibility for the spacers sizes questions
        SetDOSizeVisibility(UseGlassSegments)

        'if all of the lite patterns are the same and there's more than one spacer,
        'hide questions and answers based on pattern in the first spacer
        If AllDOsSame AndAlso Me.glass.Count - 1 >= 1 Then

            ' With alike openings and at least two glasses, every question on the other glasses is
            ' hidden, and a dictionary keyed by backend name records whether each was visible on
            ' any of them. The first glass then shows each recorded question that was visible
            ' there or on any other glass. Example: "Number High" hidden on glass 0 but visible on
            ' glass 2 ends up visible on glass 0 and hidden on glass 2. Questions whose names
            ' appear only on the first glass are left unchanged.
            GlassFirstSpacer = Nothing
            GlassFirstSpacer = Me.glass(0)
            dicAlreadySetQuestions = New Dictionary(Of String, Boolean)

            'go through the glasses except for the first and set all of the questions to invisible
            For i = Me.glass.Count - 1 To 1 Step -1
                CurrentGlass = Me.glass(i)
                For Each TempQuestion In CurrentGlass.Questions
                    'if this is the first time we're setting it and visibility, store.
                    If Not dicAlreadySetQuestions.ContainsKey(TempQuestion.BackendName) Then dicAlreadySetQuestions(TempQuestion.BackendName) = TempQuestion.Visible
                    'remember whether the question was visible on any spacer
                    dicAlreadySetQuestions(TempQuestion.BackendName) = If(((dicAlreadySetQuestions(TempQuestion.BackendName) = False) AndAlso (TempQuestion.Visible = False)), False, True)
                    'set visibility
                    TempQuestion.Visible = False
                Next
            Next

            'reset the visibility of questions based on first piece
            For Each TempQuestion In GlassFirstSpacer.Questions
                'make sure it's in the list and set visibility.
                If dicAlreadySetQuestions.ContainsKey(TempQuestion.BackendName) Then TempQuestion.Visible = If(((dicAlreadySetQuestions(TempQuestion.BackendName) = False) AndAlso (TempQuestion.Visible = False)), False, True)
            Next

        End If

        ' Answer visibility and current answers are settled last, after every visibility change
        ' above, including the merge onto the first glass.
        SetAnswerVisibility(SourceGlass)

        GrillePatternHelperFunctions.ValidateCurrentAnswers(SourceGlass)
    End Sub

#End Region


#End Region


End Class
