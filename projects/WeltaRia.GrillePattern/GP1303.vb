' Configures a Prairie-style grille pattern that uses extruded stiles and a narrow-edge ladder
' layout. The question filtering pass shows each bar daylight-opening question only when some
' glass has bars other than centered or none. For Fiberglass units with marginal panels it also
' locks the division type. SetJoineryTypeForPattern fills the Prairie joinery info and then calls
' SetupSupportBars, which decides from the grille application and the glass geometry whether
' support bars apply. SetupSupportBars relies on GetLadderCount and the inherited GetDOWidth and
' GetOffsets to measure the usable space between the edge ladders.
Imports WeltaRia.BasePatternLibrary
Imports WeltaRia.ClassLibrary
Imports WeltaRia.NewPatternLibrary
Imports WeltaRia.PatternValidationLibrary

Public Class GP1303
    Inherits PrairieBasePattern

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Runs the base filtering first, so this pass only narrows what the base left visible or
    ''' unlocked.
    ''' </summary>
    Public Overrides Sub GrillePatternQuestionFiltering(SourceGlass As WeltaRia.Glass)
        MyBase.GrillePatternQuestionFiltering(SourceGlass)

        ' Each list gets one entry per glass that has an answered bar question, True when that
        ' glass has bars other than a centered or empty layout.
        Dim Htemp As New List(Of Boolean)
        Dim Vtemp As New List(Of Boolean)

        For Each oGlass As WeltaRia.Glass In MyBase.glass
            Dim barQuestion As WeltaRia.Question = oGlass.Questions("Horizontal Bars")
            If barQuestion IsNot Nothing AndAlso barQuestion.CurrentAnswer IsNot Nothing Then
                Select Case barQuestion.CurrentAnswer.BackendName
                    ' "Centered" and "None" leave no edge bars, so they add no need for a
                    ' daylight-opening entry. Any other answer, such as a side or ladder choice,
                    ' counts as needing one.
                    Case "Centered", "None"
                        Htemp.Add(False)
                    Case Else
                        Htemp.Add(True)
                End Select
            End If
            barQuestion = oGlass.Questions("Vertical Bars")
            If barQuestion IsNot Nothing AndAlso barQuestion.CurrentAnswer IsNot Nothing Then
                Select Case barQuestion.CurrentAnswer.BackendName
                    Case "Centered", "None"
                        Vtemp.Add(False)
                    Case Else
                        Vtemp.Add(True)
                End Select
            End If
            ' All four conditions must hold: a Fiberglass sash, the custom condition returning
            ' true, and a Panel Style help text containing "MARGINAL". Only then is the division
            ' type locked with its Custom answer hidden on every glass.
            If PatternLibrary.GetQuestionCurrentBackEndValue(MyBase.window, "Unit", "Sash Material", True, "") = "Fiberglass" Then
                If PatternLibrary.CallCustomConditionLibrary("IsNewKDoorPanels", MyBase.window) Then
                    If MyBase.window.QuestionGroups("Unit") IsNot Nothing Then
                        If MyBase.window.QuestionGroups("Unit").Questions("Panel Style") IsNot Nothing Then
                            If MyBase.window.QuestionGroups("Unit").Questions("Panel Style").CurrentAnswer IsNot Nothing Then
                                If MyBase.window.QuestionGroups("Unit").Questions("Panel Style").CurrentAnswer.HelpDescription.Contains("MARGINAL") Then
                                    oGlass.Questions("Grille Division Type").Locked = True
                                    oGlass.Questions("Grille Division Type").Answers("Custom").Visible = False
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' Only the last glass in the collection receives the daylight-opening visibility. The
        ' lists built above cover all glasses, so one answer here reflects the whole unit.
        Dim findGlass As WeltaRia.Glass = MyBase.glass(MyBase.glass.Count - 1)
        Dim BarHorizontalDo As WeltaRia.Question = Nothing
        Dim BarverticalDo As WeltaRia.Question = Nothing

        If findGlass Is Nothing = False Then
            BarHorizontalDo = findGlass.Questions("Horizontal Bar Daylight Opening")
            If BarHorizontalDo Is Nothing = False Then
                Dim tempValueBool As Boolean = False
                If Htemp Is Nothing = False Then
                    ' ORs the collected flags, so one True makes the question visible. With lists
                    ' {False, True, False} the question shows, and with an empty list it is
                    ' hidden.
                    For Each tempbool As Boolean In Htemp
                        tempValueBool = tempbool Or tempValueBool
                    Next
                    BarHorizontalDo.Visible = tempValueBool
                End If
            End If
            BarverticalDo = findGlass.Questions("Vertical Bar Daylight Opening")
            If BarverticalDo Is Nothing = False Then
                Dim tempValueBool As Boolean = False
                If Vtemp Is Nothing = False Then
                    For Each tempbool As Boolean In Vtemp
                        tempValueBool = tempbool Or tempValueBool
                    Next
                    BarverticalDo.Visible = tempValueBool
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Fixes the bring-through option and pattern type for this pattern and takes the minimum
    ''' daylight opening from the grille application, then derives the support-bar settings.
    ''' </summary>
    Public Overrides Sub SetJoineryTypeForPattern(SourceWindow As WeltaRia.AWindow, SourceGlass As WeltaRia.Glass, ByRef JoineryI As BasePatternLibrary.JoineryInfo)
        MyBase.SetJoineryTypeForPattern(SourceWindow, SourceGlass, JoineryI)

        Dim tempJI As JoineryInfoPrairie = CType(JoineryI, JoineryInfoPrairie)
        tempJI.BringThroughOption = BringThroughOptions.ExtrudedStiles
        tempJI.PatternType = PatternTypes.NarrowEdgeLadder
        tempJI.MinDaylightOpening = MyBase.Grilleapp.MinDistance

        ' Passes the inherited window rather than the SourceWindow argument.
        SetupSupportBars(tempJI, SourceGlass, window)
    End Sub

    ''' <summary>
    ''' Overrides the base standards with a 4-unit bar-to-bar spacing and daylight-opening size,
    ''' Wood as the standard type, and the standard pattern switched on.
    ''' </summary>
    Public Overrides Sub GetStandardPatternProperties(SourceGlass As WeltaRia.Glass, ByRef oStandardProperties As BasePatternLibrary.StandardsProperties)
        MyBase.GetStandardPatternProperties(SourceGlass, oStandardProperties)
        Dim tempP As StandardsPropertiesPrairie = CType(oStandardProperties, StandardsPropertiesPrairie)
        tempP.StandardBarToBarSpacing = 4
        tempP.StandardDOSize = 4
        tempP.StandardType = StandardOptions.Wood
        tempP.UseStandardPattern = True
    End Sub

    ''' <summary>
    ''' Sets tempJI's support-bar fields and the glass's "Number Wide" answer. Support bars are
    ''' enabled only when the grille application qualifies and the measured spacing between offsets
    ''' exceeds the required daylight opening. Otherwise a wide half or quarter circle falls back to
    ''' spokes or blanket.
    ''' </summary>
    Private Sub SetupSupportBars(ByRef tempJI As JoineryInfoPrairie, ByVal oGlass As WeltaRia.Glass, Window As AWindow)
        Dim DoWidth, Doheight, RightOffset, LeftOffset As Single
        Dim NBLGT, DaylightOpeningIsAGoodSize As Boolean
        ' Starting threshold. The application-type branches below raise it to 68 or reset it to
        ' 48.
        Dim requiredDaylightOpening As Single = 48.0!
        NBLGT = False

        If Window IsNot Nothing AndAlso Window.Grilleapp IsNot Nothing Then
            ' Only NarrowEdgeLadder and InteriorApplied can qualify. Any other application type
            ' leaves the flag False, so support bars stay off and NBLGT stays False.
            Select Case Window.Grilleapp.GAI
                Case GrilleApplication.ApplicationType.NarrowEdgeLadder
                    DaylightOpeningIsAGoodSize = True
                    Dim tempQ As WeltaRia.Question = Window.Grilleapp.Questions("Bar Size")
                    If tempQ IsNot Nothing AndAlso tempQ.CurrentAnswer IsNot Nothing Then
                        If tempQ.CurrentAnswer.BackendName.Contains("Profile") Then
                            requiredDaylightOpening = 68.0!
                        End If
                    End If
                ' Interior applied grilles need 68 by default but drop to 48 for 5/8 bars. They
                ' are disqualified outright when "Internal Spacers" is "None".
                Case GrilleApplication.ApplicationType.InteriorApplied
                    DaylightOpeningIsAGoodSize = True
                    requiredDaylightOpening = 68.0!
                    Dim tempQ As WeltaRia.Question = Window.Grilleapp.Questions("Internal Spacers")
                    If tempQ IsNot Nothing AndAlso tempQ.CurrentAnswer IsNot Nothing Then
                        If tempQ.CurrentAnswer.BackendName = "None" Then
                            DaylightOpeningIsAGoodSize = False
                        End If
                    End If
                    tempQ = Window.Grilleapp.Questions("Bar Size")
                    If tempQ IsNot Nothing AndAlso tempQ.CurrentAnswer IsNot Nothing Then
                        If tempQ.CurrentAnswer.BackendName.Contains("5/8") Then
                            requiredDaylightOpening = 48.0!
                        End If
                    End If
            End Select
        End If

        ' NBLGT marks a half or quarter circle wider than 30. It only changes the result when the
        ' spacing check below fails.
        If DaylightOpeningIsAGoodSize Then
            Select Case oGlass.GlassShape
                Case WeltaRia.WindowTypes.HalfCircle, WeltaRia.WindowTypes.QuarterCircle
                    If oGlass.Width > 30 Then
                        NBLGT = True
                    End If
            End Select

            ' The flag now switches from "application qualifies" to "the geometry fits" and is set
            ' again only by the spacing comparison.
            DaylightOpeningIsAGoodSize = False
            If oGlass IsNot Nothing Then
                Dim tempDOseg As SegmentList = Nothing
                Dim ladders As LadderSegs = Nothing
                Dim tempOffsets As Offsets = Nothing
                Dim x As Double() = Nothing

                ' 0 measures from the daylight-opening segments and 1 from the glass segments. Any
                ' other value passes Nothing to GetOffsets.
                Select Case tempJI.DivisionStartPoint
                    Case 0
                        tempDOseg = oGlass.DOSegments
                    Case 1
                        tempDOseg = oGlass.GlassSegments
                End Select
                GetDOWidth(oGlass, Window, DoWidth, Doheight, tempJI)
                GetLadderCount(oGlass, ladders)
                GetOffsets(oGlass, tempDOseg, ladders, tempJI.DivisionStartPoint, tempJI.DivisionEndPoint, tempOffsets, x)
                ' The names cross over: RightOffset takes the last left offset and LeftOffset the
                ' last right offset. Only their absolute values are used below, so the pairing
                ' does not change the spacing.
                If tempOffsets.LeftOffsets IsNot Nothing Then
                    RightOffset = tempOffsets.LeftOffsets(tempOffsets.LeftOffsets.Length - 1)
                End If
                If tempOffsets.RightOffsets IsNot Nothing Then
                    LeftOffset = tempOffsets.RightOffsets(tempOffsets.RightOffsets.Length - 1)
                End If
                With oGlass
                    Select Case .GlassShape
                        ' Round and hexagonal shapes take both offsets from the last head offset,
                        ' replacing the side values.
                        Case WeltaRia.WindowTypes.Circle, WeltaRia.WindowTypes.HalfCircle, WeltaRia.WindowTypes.Hexagon, WeltaRia.WindowTypes.HalfHexagon, WeltaRia.WindowTypes.GeneralWideWings
                            If tempOffsets.HeadOffsets IsNot Nothing Then
                                RightOffset = tempOffsets.HeadOffsets(tempOffsets.HeadOffsets.Length - 1)
                                LeftOffset = tempOffsets.HeadOffsets(tempOffsets.HeadOffsets.Length - 1)
                            End If
                        Case WeltaRia.WindowTypes.Trapezoid, WeltaRia.WindowTypes.Triangle, WeltaRia.WindowTypes.Arched, WeltaRia.WindowTypes.TriangleTrap
                            ' For sloped shapes the head offset replaces only one side. Down
                            ' facing replaces RightOffset and Up facing replaces LeftOffset, and
                            ' other facings keep the side values.
                            Select Case .GlassFacing
                                Case WeltaRia.FacingTypes.Down
                                    If tempOffsets.HeadOffsets IsNot Nothing Then
                                        RightOffset = tempOffsets.HeadOffsets(tempOffsets.HeadOffsets.Length - 1)
                                    End If
                                Case WeltaRia.FacingTypes.Up
                                    If tempOffsets.HeadOffsets IsNot Nothing Then
                                        LeftOffset = tempOffsets.HeadOffsets(tempOffsets.HeadOffsets.Length - 1)
                                    End If
                            End Select
                    End Select
                End With
                ' Usable spacing is the daylight-opening height minus both offsets and one bar.
                ' With Doheight 100, offsets 10 and -5 and a bar thickness of 1, the spacing is
                ' 84, which passes a 68 requirement. A spacing of exactly 68 does not pass.
                Dim BArSpacing As Single = Doheight - Math.Abs(RightOffset) - Math.Abs(LeftOffset) - Window.Grilleapp.BarThickness
                If BArSpacing > requiredDaylightOpening Then
                    DaylightOpeningIsAGoodSize = True

                End If
            End If
        End If
        ' "Number Wide" is reset to "0" on every call. When support bars apply it becomes "1" and
        ' is hidden, and otherwise its visibility is left as it was.
        Dim tempQuestion As WeltaRia.Question = oGlass.Questions("Number Wide")
        If tempQuestion IsNot Nothing Then
            tempQuestion.CurrentAnswer = tempQuestion.Answers("0")
            If DaylightOpeningIsAGoodSize Then
                tempJI.SupportBarPurpose = SupportBarOrientations.All
                tempJI.SupportBarsValid = SupportBarsValid.All
                tempJI.HorizontalSupportBarDivision = SupportBarDivision.All
                tempJI.VerticalSupportBarDivision = SupportBarDivision.All
                tempQuestion.CurrentAnswer = tempQuestion.Answers("1")
                tempQuestion.Visible = False
            End If
        End If

        ' Spokes or blanket are offered only for the wide round case when support bars were
        ' rejected.
        If NBLGT AndAlso DaylightOpeningIsAGoodSize = False Then
            tempJI.SpokeOptions = SpokeOptionsEnum.SpokesorBlanket
        End If

    End Sub

    ''' <summary>
    ''' Fills ladders with the overall ladder count and a per-side count (head, sill, left, right).
    ''' It reads the bar answers of the glass and the pattern type from GetJoineryTypeForPattern. It
    ''' creates the LadderSegs when the caller passes Nothing.
    ''' </summary>
    Private Sub GetLadderCount(ByVal SourceGlass As WeltaRia.Glass, ByRef ladders As LadderSegs)
        Dim InsertPositionH As Integer
        Dim InsertPositionV As Integer
        Dim Verticals As String
        Dim Horizontals As String
        Dim tempJI As JoineryInfoPrairie = GetJoineryTypeForPattern(SourceGlass)

        If ladders Is Nothing Then
            ladders = New LadderSegs
        End If

        Verticals = SourceGlass.Questions("Vertical Bars").CurrentStringValue
        Horizontals = SourceGlass.Questions("Horizontal Bars").CurrentStringValue

        ' If reading "Ladder Count" throws, for example when the question is absent, one ladder is
        ' assumed.
        Try
            ladders.LadderCount = SourceGlass.Questions("Ladder Count").CurrentFloatValue

        Catch
            ladders.LadderCount = 1
        End Try

        Select Case tempJI.PatternType
            ' Edge-mitred patterns read a separate count question for each side named in the bar
            ' answers and raise zero or negative counts to 1. Sides not named keep whatever values
            ' ladders already held.
            Case PatternTypes.EdgeMitred

                If InStr(Horizontals, "Top") > 0 Then
                    ladders.Head = SourceGlass.Questions("Ladder Count Head").CurrentFloatValue
                    If ladders.Head <= 0 Then
                        ladders.Head = 1
                    End If
                End If
                If InStr(Horizontals, "Bottom") > 0 Then
                    ladders.Sill = SourceGlass.Questions("Ladder Count Sill").CurrentFloatValue
                    If ladders.Sill <= 0 Then
                        ladders.Sill = 1
                    End If
                End If
                ' A centered horizontal bar is counted on the sill, and a centered vertical bar on
                ' the left side.
                If InStr(Horizontals, "Center") > 0 Then
                    ladders.Sill = SourceGlass.Questions("Ladder Count Sill").CurrentFloatValue
                    If ladders.Sill <= 0 Then
                        ladders.Sill = 1
                    End If
                End If
                If InStr(Verticals, "Left") > 0 Then
                    ladders.LeftSide = SourceGlass.Questions("Ladder Count Left").CurrentFloatValue
                    If ladders.LeftSide <= 0 Then
                        ladders.LeftSide = 1
                    End If
                End If
                If InStr(Verticals, "Right") > 0 Then
                    ladders.RightSide = SourceGlass.Questions("Ladder Count Right").CurrentFloatValue
                    If ladders.RightSide <= 0 Then
                        ladders.RightSide = 1
                    End If
                End If
                If InStr(Verticals, "Center") > 0 Then
                    ladders.LeftSide = SourceGlass.Questions("Ladder Count Left").CurrentFloatValue
                    If ladders.LeftSide <= 0 Then
                        ladders.LeftSide = 1
                    End If
                End If
            ' Other patterns give every named side the overall count and zero the rest. With
            ' Horizontals "Top and Bottom" and LadderCount 2, Head and Sill are both 2. "Center"
            ' then overwrites Sill or LeftSide with the same count.
            Case Else
                If InStr(Horizontals, "Top") > 0 Then
                    ladders.Head = ladders.LadderCount
                Else
                    ladders.Head = 0
                End If
                If InStr(Horizontals, "Bottom") > 0 Then
                    ladders.Sill = ladders.LadderCount
                Else
                    ladders.Sill = 0
                End If
                If InStr(Horizontals, "Center") > 0 Then
                    ladders.Sill = ladders.LadderCount
                End If
                If InStr(Verticals, "Left") > 0 Then
                    ladders.LeftSide = ladders.LadderCount
                Else
                    ladders.LeftSide = 0
                End If
                If InStr(Verticals, "Right") > 0 Then
                    ladders.RightSide = ladders.LadderCount
                Else
                    ladders.RightSide = 0
                End If
                If InStr(Verticals, "Center") > 0 Then
                    ladders.LeftSide = ladders.LadderCount
                End If
                If Not tempJI.PatternType = PatternTypes.BarsAtPanelJoints Then
                    ' When support bars are not valid for ladder or quarter use and there is no
                    ' sill support, each insert position is the side count plus one. For example,
                    ' LeftSide 1 and RightSide 1 give InsertPositionV 3.
                    If Not (tempJI.SupportBarsValid = SupportBarsValid.All Or tempJI.SupportBarsValid = SupportBarsValid.Ladder Or tempJI.SupportBarsValid = SupportBarsValid.Quarter Or tempJI.SupportBarsValid = SupportBarsValid.Ladder_and_Quarter) And Not tempJI.SillSupport Then
                        If ladders.LeftSide > 0 Or ladders.RightSide > 0 Then
                            InsertPositionV = ladders.LeftSide + ladders.RightSide + 1
                        End If
                        If ladders.Sill > 0 Or ladders.Head > 0 Then
                            InsertPositionH = ladders.Sill + ladders.Head + 1
                        End If
                    End If
                End If
        End Select
    End Sub

End Class
