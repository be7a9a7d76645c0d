' Draws a four-sash, one-frame unit by turning the window's answers into member sizes and passing
' them to the "QuadDoor" parametric. The single method runs in a fixed order. It clears the old
' primes, gives the parametric the frame size and origin, and reads each glass sub-unit's rail and
' stile answers into four-slot arrays. It then chooses sizes by door kind, operation, series,
' panel style and profile, and turns them into one glass width and a set of offsets. After the
' parametric draws, the window takes back its glass list, and the shape, grille and sub-unit steps
' work on that list, so they must stay after the draw.
#Region " Imports "

Imports WeltaRia
Imports System.Math
Imports ZALDETIA.Debug.EventLogging.Log
Imports ZALDETIA.PerfAnalyzer.PAClass
Imports ZALDETIA.RenderControl
Imports System.Threading.Thread
Imports System.Windows.Forms.Cursor

#End Region

Partial Public Class DrawingOverrideFunctions
    Inherits VSAPKLibrary

#Region " Supported Path Functions "

#Region " Sliding Door "

    ''' <summary>
    ''' Draws one frame holding four sashes. It works out the rail, stile and interlock sizes for
    ''' the series and operation, turns them into the glass size and offsets on the "QuadDoor"
    ''' parametric, draws it, and then brings the grille pattern and sub-units into line with the
    ''' new glass.
    ''' </summary>
    Public Sub Draw4Sash1FrameProduct(ByVal SourceWindow As Window)

        ' The old primes are cleared first because the drawing loop further down only adds primes
        ' and never removes any.
        ClearAllPrimes(SourceWindow)

        ' Set once from CC_IsSwingingDoorTransom and read only by the test that picks the
        ' swinging-door sizes.
        Dim isJson As Boolean

        ' Set from CC_IsSlidingDoorTransom. It matters only when isJson is false, because it
        ' guards the ElseIf.
        Dim isSlide As Boolean

        ' Every size this method works out ends up as a named parameter on this one object. The
        ' same object draws the unit and holds the glass list during the draw.
        Dim QuadDoorParametric As Parametric

        ' The parametric gets the frame size and start point here. Every glass figure is added to
        ' it later, once the member sizes are settled.
        QuadDoorParametric = DataAccess.GetParametric("QuadDoor")

        ' SourceWindow.Width also starts the Proportion figure further down, so the frame width
        ' given here and the width shared out among the glass are the same value.
        QuadDoorParametric.AddParameter("Frame Width", SourceWindow.Width)

        ' No height is worked out in this method. Vertical sizes reach the parametric only through
        ' the sill and head offsets added later.
        QuadDoorParametric.AddParameter("Frame Height", SourceWindow.Height)

        ' The start point is copied from the window, so the drawn objects land at the window's own
        ' position and not at a fixed origin.
        QuadDoorParametric.AddParameter("StartX", SourceWindow.StartX)

        QuadDoorParametric.AddParameter("StartY", SourceWindow.StartY)

        ' The question is looked up on the window itself, not on a sub-unit, so one answer decides
        ' between uniform and per-sash sizes for all four sashes.
        Dim TransomQuestion As Dimension
        ' Compared later against exact text. "No" and "" choose uniform sizes in every branch, and
        ' in the transom-profile branch "Regular Stiles" and "Wide Stiles" do too. Any other
        ' answer switches to the per-sash arrays.
        Dim TransomMemberPosition As String = ""
        ' Holds a left stile answer across the sub-unit loop. Its only read is the test against
        ' "3""" in the transom-profile branch.
        Dim LeftStileChoice As String = ""
        Dim RightStileChoice As String = ""

        ' TransomMemberPosition stays "" unless the question and its answer both exist and are
        ' visible. Every branch below treats "" the same as "No", so a hidden question means
        ' uniform member sizes.
        TransomQuestion = SourceWindow.Dimensions("Modify Window Stiles and Rails")  ' take Docoration from transom and apply to 4 sash in 1 frame sashes also
        ' Each nested test guards the dereference in the next one, so a missing question or answer
        ' leaves the position empty instead of raising an error. Both the question and its answer
        ' must be visible.
        If Not TransomQuestion Is Nothing Then
            If TransomQuestion.Visible = True Then
                If Not TransomQuestion.CurrentAnswer Is Nothing Then
                    If TransomQuestion.CurrentAnswer.Visible = True Then
                        TransomMemberPosition = TransomQuestion.CurrentAnswer.ToString
                    End If
                End If
            End If
        End If

        ' VB array bounds are inclusive, so each of these arrays holds four slots, 0 to 3, one per
        ' sash.
        Dim BottomSashArray(3) As String
        ' The string arrays keep answer text for comparison with the "Standard ..." names, and the
        ' Single arrays keep the matching sizes. Slot 0 feeds the Sash1 variables, slot 1 the
        ' Sash2 variables, and so on.
        Dim TopSashArray(3) As String
        Dim LeftStileSashArray(3) As String
        Dim RightStileSashArray(3) As String
        ' Head and Sill hold the top and bottom rail sizes, and LeftStile and RightStile the stile
        ' sizes. The per-sash branches read them only when the slot's text is not one of the
        ' standard or wide names.
        Dim Head(3) As Single
        Dim Sill(3) As Single
        Dim LeftStile(3) As Single
        Dim RightStile(3) As Single
        ' GlassCount is the slot index for the sub-unit being read. Slots that never get a reading
        ' stay at 0 (or Nothing for the string arrays).
        Dim GlassCount As Integer = 0

        ' The order of the returned sub-units decides which sash each reading fills. The first
        ' sub-unit fills slot 0 and so drives Sash1, and Sash1 and Sash2 are the only sashes whose
        ' rails and stiles reach the offsets.
        For Each SubUnit As AWindow In CommonConstants.FindSubUnits(SourceWindow, "Glass")
            ' Only sub-units that have glass are read. The slot still moves on for the others (see
            ' the increment below), so the slot index is the sub-unit's position in the list, not
            ' a count of glazed sub-units.
            If SubUnit.glass.Count > 0 Then

                ' The same lookup is repeated at every level, and each test guards the next
                ' dereference. A top rail that is missing, unanswered or hidden leaves both slots
                ' untouched.
                If Not SubUnit.Dimensions("Window Top Rail") Is Nothing Then
                    If Not SubUnit.Dimensions("Window Top Rail").CurrentAnswer Is Nothing Then
                        If SubUnit.Dimensions("Window Top Rail").Visible Then
                            ' The text is stored so the per-sash branches can tell standard
                            ' answers from others. In VB a Nothing slot compares equal to "", so
                            ' it never matches "Standard Top Rail", and that sash takes Head,
                            ' which is still 0. For example, an outswing Heritage sash 1 with a
                            ' hidden top rail in the per-sash branch gets a head offset of 0 - 0.5
                            ' + 1.125 = 0.625.
                            TopSashArray(GlassCount) = SubUnit.Dimensions("Window Top Rail").CurrentAnswer.ToString
                            ' A "Custom" answer carries no size of its own. The size then comes
                            ' from the matching "Specify ..." question. If that question is
                            ' missing, hidden or unanswered, the slot keeps 0.
                            If SubUnit.Dimensions("Window Top Rail").CurrentAnswer.ToString <> "Custom" Then
                                ' A non-"Custom" answer keeps its own FloatValue. When the text is
                                ' "Standard Top Rail", the per-sash branches replace this value
                                ' with a constant, so it counts only for other answer texts.
                                Head(GlassCount) = SubUnit.Dimensions("Window Top Rail").CurrentAnswer.FloatValue
                            Else
                                ' The Specify question must exist, have an answer and be visible
                                ' before its FloatValue is used. For example, a "Custom" top rail
                                ' whose Specify answer has a FloatValue of 3.5 sets Head to 3.5,
                                ' and in a per-sash branch that sash's top becomes 3.5.
                                If Not SubUnit.Dimensions("Specify Window Top Rail") Is Nothing Then
                                    If Not SubUnit.Dimensions("Specify Window Top Rail").CurrentAnswer Is Nothing Then
                                        If SubUnit.Dimensions("Specify Window Top Rail").Visible Then
                                            Head(GlassCount) = SubUnit.Dimensions("Specify Window Top Rail").CurrentAnswer.FloatValue
                                        End If
                                    End If
                                End If

                            End If
                        End If
                    End If
                End If

                ' Bottom rails follow the top-rail pattern step for step, filling BottomSashArray
                ' and Sill. The per-sash branches compare them against "Standard Bottom Rail".
                If Not SubUnit.Dimensions("Window Bottom Rail") Is Nothing Then
                    If Not SubUnit.Dimensions("Window Bottom Rail").CurrentAnswer Is Nothing Then
                        If SubUnit.Dimensions("Window Bottom Rail").Visible Then
                            BottomSashArray(GlassCount) = SubUnit.Dimensions("Window Bottom Rail").CurrentAnswer.ToString
                            If SubUnit.Dimensions("Window Bottom Rail").CurrentAnswer.ToString <> "Custom" Then
                                Sill(GlassCount) = SubUnit.Dimensions("Window Bottom Rail").CurrentAnswer.FloatValue
                            Else
                                If Not SubUnit.Dimensions("Specify Window Bottom Rail") Is Nothing Then
                                    If Not SubUnit.Dimensions("Specify Window Bottom Rail").CurrentAnswer Is Nothing Then
                                        If SubUnit.Dimensions("Specify Window Bottom Rail").Visible Then
                                            Sill(GlassCount) = SubUnit.Dimensions("Specify Window Bottom Rail").CurrentAnswer.FloatValue
                                        End If
                                    End If
                                End If

                            End If
                        End If
                    End If
                End If

                ' Left stiles follow the same pattern into LeftStileSashArray and LeftStile. The
                ' one extra step is that the answer text is also recorded for the inset rule.
                If Not SubUnit.Dimensions("Window Left Stile") Is Nothing Then
                    If Not SubUnit.Dimensions("Window Left Stile").CurrentAnswer Is Nothing Then
                        ' This is read before the Visible check and is overwritten on every
                        ' sub-unit. The last sub-unit with an answer wins, and that value drives
                        ' the "3""" inset rule in the transom-profile branch.
                        LeftStileChoice = SubUnit.Dimensions("Window Left Stile").CurrentAnswer.ToString
                        ' A hidden left stile leaves its slots empty even though LeftStileChoice
                        ' was just updated. An empty slot then takes the custom path with a size
                        ' of 0 in the per-sash branches.
                        If SubUnit.Dimensions("Window Left Stile").Visible Then
                            LeftStileSashArray(GlassCount) = SubUnit.Dimensions("Window Left Stile").CurrentAnswer.ToString
                            If SubUnit.Dimensions("Window Left Stile").CurrentAnswer.ToString <> "Custom" Then
                                LeftStile(GlassCount) = SubUnit.Dimensions("Window Left Stile").CurrentAnswer.FloatValue
                            Else
                                If Not SubUnit.Dimensions("Specify Window Left Stile") Is Nothing Then
                                    If Not SubUnit.Dimensions("Specify Window Left Stile").CurrentAnswer Is Nothing Then
                                        If SubUnit.Dimensions("Specify Window Left Stile").Visible Then
                                            LeftStile(GlassCount) = SubUnit.Dimensions("Specify Window Left Stile").CurrentAnswer.FloatValue
                                        End If
                                    End If
                                End If
                            End If

                        End If

                    End If
                End If

                ' Right stiles mirror the left stiles, filling RightStileSashArray and RightStile.
                ' In the swinging per-sash branches the right stile also decides that sash's
                ' interlock.
                If Not SubUnit.Dimensions("Window Right Stile") Is Nothing Then
                    If Not SubUnit.Dimensions("Window Right Stile").CurrentAnswer Is Nothing Then
                        ' Like LeftStileChoice, this keeps only the last sub-unit's answer, hidden
                        ' or not.
                        RightStileChoice = SubUnit.Dimensions("Window Right Stile").CurrentAnswer.ToString
                        ' Only a visible right stile fills the slots. A hidden one leaves the text
                        ' Nothing and the size 0.
                        If SubUnit.Dimensions("Window Right Stile").Visible Then
                            RightStileSashArray(GlassCount) = SubUnit.Dimensions("Window Right Stile").CurrentAnswer.ToString

                            If SubUnit.Dimensions("Window Right Stile").CurrentAnswer.ToString <> "Custom" Then
                                RightStile(GlassCount) = SubUnit.Dimensions("Window Right Stile").CurrentAnswer.FloatValue
                            Else
                                If Not SubUnit.Dimensions("Specify Window Right Stile") Is Nothing Then
                                    If Not SubUnit.Dimensions("Specify Window Right Stile").CurrentAnswer Is Nothing Then
                                        If SubUnit.Dimensions("Specify Window Right Stile").Visible Then
                                            RightStile(GlassCount) = SubUnit.Dimensions("Specify Window Right Stile").CurrentAnswer.FloatValue
                                        End If
                                    End If
                                End If
                            End If

                        End If
                    End If
                End If

            End If
            ' The increment runs for every matched sub-unit, glazed or not. A glazed sub-unit past
            ' the fourth would index beyond the four-slot arrays.
            GlassCount = GlassCount + 1
        Next SubUnit
        ' All these Singles start at 0, as VB gives them, and the branches below fill only the
        ' ones they need. Anything a branch skips enters the figures as 0.
        Dim Railframewidth As Single
        Dim Pinnedstilewidth As Single
        ' Each sash has a top, bottom, left and right member size. All eight stiles are subtracted
        ' in the Proportion.
        Dim Sash1Top As Single
        Dim Sash1Bottom As Single
        Dim Sash1Left As Single
        Dim Sash1Right As Single
        Dim Sash2Top As Single
        Dim Sash2Bottom As Single
        Dim Sash2Left As Single
        Dim Sash2Right As Single
        Dim Sash3Top As Single
        Dim Sash3Bottom As Single
        Dim Sash3Left As Single
        Dim Sash3Right As Single
        Dim Sash4Top As Single
        Dim Sash4Bottom As Single
        Dim Sash4Left As Single
        Dim Sash4Right As Single
        ' Three interlock values are kept. All three are subtracted from the glass width, but only
        ' Sash1Interlock and Sash2Interlock are halved into offsets.
        Dim Sash1Interlock As Single
        Dim Sash2Interlock As Single
        Dim Sash3Interlock As Single

        ' The insets are set only in the sliding branch, where they act as the standard stile and
        ' rail size. The swinging branches leave them at 0 and never read them.
        Dim Railframeinset As Single
        Dim Pinnedstileinset As Single

        ' Read only by the sliding branch, as the size for wide stiles.
        Dim ORFrameWidth As Single

        ' Both values are back-end answers from the "Unit" group. They are compared below against
        ' exact text such as "Wide Stiles" and "Outswing".
        Dim PanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True)
        ' Both answers are fetched once before any branching, so every branch sees the same
        ' values.
        Dim operation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True)

        ' The swinging test is checked first, so if both tests are true the sliding sizes are
        ' never used. If neither is true, every member size stays 0. In that case each "minus 0.5"
        ' in the glass figures goes negative: a 96 wide frame gives a proportion of (96 + 4) / 4 =
        ' 25 and offsets of -0.5.
        isJson = CSSharedFunctions.CC_IsSwingingDoorTransom(SourceWindow)
        isSlide = CSSharedFunctions.CC_IsSlidingDoorTransom(SourceWindow)

        ' Read straight from the question's CurrentStringValue, not through the shared helper used
        ' for the other "Unit" answers.
        Dim sashProfile As String = ""

        ' Each level guards the next lookup, so a missing group or Profile question leaves the
        ' profile empty.
        If Not SourceWindow.QuestionGroups("Unit") Is Nothing Then

            If Not SourceWindow.QuestionGroups("Unit").Questions("Profile") Is Nothing Then

                If SourceWindow.QuestionGroups("Unit").Questions("Profile").Visible Then
                    ' sashProfile stays "" unless the Profile question exists and is visible. An
                    ' empty profile skips the transom-profile override further down.
                    sashProfile = SourceWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString
                End If
            End If

        End If

        ' Within the swinging branch the operation answer picks one of two size sets. The
        ' transom-profile block at the end of this branch can then replace them.
        If isJson Then

            ' "Outswing" uses series-specific sizes. Any other operation uses the fixed 0.8125
            ' frame sizes in the Else part.
            If operation = "Outswing" Then
                ' Outswing series other than these two fall through to one fixed set of 2.4375
                ' sizes with no interlocks.
                If SourceWindow.SeriesName = "Heritage Series" Or SourceWindow.SeriesName = "Ultra Series" Then

                    ' Here only the pinned width depends on the series: 1.125 for Heritage and
                    ' 1.1875 for Ultra. The side width is chosen below together with the stile
                    ' sizes.
                    If SourceWindow.SeriesName = "Heritage Series" Then
                        ' Pinnedstilewidth is added at the sill and head glass offsets, and
                        ' Railframewidth at the side offset.
                        Pinnedstilewidth = 1.125
                    Else
                        Pinnedstilewidth = 1.1875
                    End If

                    ' Uniform case: every sash gets the same sizes, chosen by panel style and
                    ' series. Any other answer switches to per-sash sizes.
                    If TransomMemberPosition = "No" Or TransomMemberPosition = "" Then

                        ' Wide stiles always give a 1.1875 side width and 4.53125 stiles, plus
                        ' nonzero interlocks: 1.0625 for Heritage, 1 otherwise. Regular stiles
                        ' give zero interlocks, so the glass width grows by the difference.
                        If PanelStyle = "Wide Stiles" Then
                            ' A wide stile always pairs with a 1.1875 side width. So Heritage wide
                            ' stiles use 1.1875 at the sides but keep 1.125 at sill and head.
                            Railframewidth = 1.1875

                            Sash1Left = 4.53125
                            Sash1Right = 4.53125
                            Sash2Left = 4.53125
                            Sash2Right = 4.53125
                            Sash3Left = 4.53125
                            Sash3Right = 4.53125
                            Sash4Left = 4.53125
                            Sash4Right = 4.53125
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                Sash1Interlock = 1.0625
                                Sash2Interlock = 1.0625
                                Sash3Interlock = 1.0625
                            Else
                                Sash1Interlock = 1
                                Sash2Interlock = 1
                                Sash3Interlock = 1
                            End If
                        Else
                            ' Only with regular stiles does the side width depend on the series:
                            ' 1.125 for Heritage, 1.1875 otherwise.
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                Railframewidth = 1.125

                                Sash1Left = 2.4375
                                Sash1Right = 2.4375
                                Sash2Left = 2.4375
                                Sash2Right = 2.4375
                                Sash3Left = 2.4375
                                Sash3Right = 2.4375
                                Sash4Left = 2.4375
                                Sash4Right = 2.4375
                            Else
                                ' For Ultra the side width equals the pinned width, so the side,
                                ' sill and head offsets all add the same 1.1875.
                                Railframewidth = 1.1875

                                Sash1Left = 2.625
                                Sash1Right = 2.625
                                Sash2Left = 2.625
                                Sash2Right = 2.625
                                Sash3Left = 2.625
                                Sash3Right = 2.625
                                Sash4Left = 2.625
                                Sash4Right = 2.625
                            End If

                            ' With no interlocks, the three interlock terms drop out of the width.
                            ' The fixed and operating interlock offsets then become plain stile
                            ' sizes less 0.5, for example 2.625 - 0.5 = 2.125 for Ultra.
                            Sash1Interlock = 0
                            Sash2Interlock = 0
                            Sash3Interlock = 0

                        End If

                        ' Rails here depend only on the series, not on the panel style: 2.4375 for
                        ' Heritage and 2.625 for Ultra, for all four sashes. For example, an Ultra
                        ' uniform unit gets a fixed sill offset of 2.625 - 0.5 + 1.1875 = 3.3125.
                        If SourceWindow.SeriesName = "Heritage Series" Then
                            Sash1Top = 2.4375
                            Sash1Bottom = 2.4375
                            Sash2Top = 2.4375
                            Sash2Bottom = 2.4375
                            Sash3Top = 2.4375
                            Sash3Bottom = 2.4375
                            Sash4Top = 2.4375
                            Sash4Bottom = 2.4375
                        Else
                            Sash1Top = 2.625
                            Sash1Bottom = 2.625
                            Sash2Top = 2.625
                            Sash2Bottom = 2.625
                            Sash3Top = 2.625
                            Sash3Bottom = 2.625
                            Sash4Top = 2.625
                            Sash4Bottom = 2.625
                        End If

                    Else
                        'Top
                        If TopSashArray(0) = "Standard Top Rail" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                Sash1Top = 2.4375
                            Else
                                Sash1Top = 2.625
                            End If
                        Else
                            Sash1Top = Head(0)
                        End If

                        If TopSashArray(1) = "Standard Top Rail" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                Sash2Top = 2.4375
                            Else
                                Sash2Top = 2.625
                            End If
                        Else
                            Sash2Top = Head(1)
                        End If

                        If TopSashArray(2) = "Standard Top Rail" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                Sash3Top = 2.4375
                            Else
                                Sash3Top = 2.625
                            End If
                        Else
                            Sash3Top = Head(2)
                        End If

                        If TopSashArray(3) = "Standard Top Rail" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                Sash4Top = 2.4375
                            Else
                                Sash4Top = 2.625
                            End If
                        Else
                            Sash4Top = Head(3)
                        End If

                        'Bottom
                        If BottomSashArray(0) = "Standard Bottom Rail" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                Sash1Bottom = 2.4375
                            Else
                                Sash1Bottom = 2.625
                            End If
                        Else
                            Sash1Bottom = Sill(0)
                        End If

                        If BottomSashArray(1) = "Standard Bottom Rail" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                Sash2Bottom = 2.4375
                            Else
                                Sash2Bottom = 2.625
                            End If
                        Else
                            Sash2Bottom = Sill(1)
                        End If

                        If BottomSashArray(2) = "Standard Bottom Rail" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                Sash3Bottom = 2.4375
                            Else
                                Sash3Bottom = 2.625
                            End If
                        Else
                            Sash3Bottom = Sill(2)
                        End If

                        If BottomSashArray(3) = "Standard Bottom Rail" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                Sash4Bottom = 2.4375
                            Else
                                Sash4Bottom = 2.625
                            End If
                        Else
                            Sash4Bottom = Sill(3)
                        End If

                        'Left
                        If LeftStileSashArray(0) = "Standard Left Regular Stile" Or LeftStileSashArray(0) = "Standard Left Stile" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                Sash1Left = 2.4375
                            Else
                                Sash1Left = 2.625
                            End If
                        ElseIf LeftStileSashArray(0) = "Standard Left Wide Stile" Then
                            Sash1Left = 4.53125
                        Else
                            Sash1Left = LeftStile(0)
                        End If

                        ' In this branch Railframewidth is set only by sash 1's right stile:
                        ' 1.1875 for the wide stile, and otherwise by series. The stile choices of
                        ' the other sashes leave it alone.
                        If RightStileSashArray(0) = "Standard Right Regular Stile" Or RightStileSashArray(0) = "Standard Right Stile" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                Sash1Right = 2.4375
                                Railframewidth = 1.125
                            Else
                                Sash1Right = 2.625
                                Railframewidth = 1.1875
                            End If
                            ' A standard right stile carries no interlock, whatever the series.
                            Sash1Interlock = 0
                        ElseIf RightStileSashArray(0) = "Standard Right Wide Stile" Then
                            Sash1Right = 4.53125
                            Railframewidth = 1.1875
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                Sash1Interlock = 1.0625
                            Else
                                Sash1Interlock = 1
                            End If
                        Else
                            ' A custom right stile takes the size read from the sub-unit, carries
                            ' no interlock, and sets the side width by series, just as a standard
                            ' stile does.
                            Sash1Right = RightStile(0)
                            Sash1Interlock = 0
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                Railframewidth = 1.125
                            Else
                                Railframewidth = 1.1875
                            End If
                        End If

                        ' Sashes 2 to 4 repeat sash 1's left-stile rule, each from its own slot.
                        If LeftStileSashArray(1) = "Standard Left Regular Stile" Or LeftStileSashArray(1) = "Standard Left Stile" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                Sash2Left = 2.4375
                            Else
                                Sash2Left = 2.625
                            End If
                        ElseIf LeftStileSashArray(1) = "Standard Left Wide Stile" Then
                            Sash2Left = 4.53125
                        Else
                            Sash2Left = LeftStile(1)
                        End If

                        ' From sash 2 on, a right stile sets only its own size and interlock.
                        ' Railframewidth keeps the value sash 1 gave it.
                        If RightStileSashArray(1) = "Standard Right Regular Stile" Or RightStileSashArray(1) = "Standard Right Stile" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                Sash2Right = 2.4375
                            Else
                                Sash2Right = 2.625
                            End If
                            Sash2Interlock = 0

                        ElseIf RightStileSashArray(1) = "Standard Right Wide Stile" Then

                            Sash2Right = 4.53125
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                Sash2Interlock = 1.0625
                            Else
                                Sash2Interlock = 1
                            End If
                        Else
                            Sash2Right = RightStile(1)
                            Sash2Interlock = 0

                        End If

                        If LeftStileSashArray(2) = "Standard Left Regular Stile" Or LeftStileSashArray(2) = "Standard Left Stile" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                Sash3Left = 2.4375
                            Else
                                Sash3Left = 2.625
                            End If
                        ElseIf LeftStileSashArray(2) = "Standard Left Wide Stile" Then
                            Sash3Left = 4.53125
                        Else
                            Sash3Left = LeftStile(2)
                        End If

                        If RightStileSashArray(2) = "Standard Right Regular Stile" Or RightStileSashArray(2) = "Standard Right Stile" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                Sash3Right = 2.4375
                            Else
                                Sash3Right = 2.625
                            End If
                            Sash3Interlock = 0

                        ElseIf RightStileSashArray(2) = "Standard Right Wide Stile" Then
                            Sash3Right = 4.53125
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                Sash3Interlock = 1.0625
                            Else
                                Sash3Interlock = 1
                            End If
                        Else
                            Sash3Right = RightStile(2)
                            Sash3Interlock = 0

                        End If

                        ' Sash 4's left stile follows the same three-way rule as the other sashes.
                        If LeftStileSashArray(3) = "Standard Left Regular Stile" Or LeftStileSashArray(3) = "Standard Left Stile" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                Sash4Left = 2.4375
                            Else
                                Sash4Left = 2.625
                            End If
                        ElseIf LeftStileSashArray(3) = "Standard Left Wide Stile" Then
                            Sash4Left = 4.53125
                        Else
                            Sash4Left = LeftStile(3)
                        End If

                        ' There are only three interlock values for four sashes, so sash 4's right
                        ' stile sets no interlock.
                        If RightStileSashArray(3) = "Standard Right Regular Stile" Or RightStileSashArray(3) = "Standard Right Stile" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                Sash4Right = 2.4375
                            Else
                                Sash4Right = 2.625
                            End If
                        ElseIf RightStileSashArray(3) = "Standard Right Wide Stile" Then
                            Sash4Right = 4.53125
                        Else
                            Sash4Right = RightStile(3)
                        End If
                    End If


                Else
                    ' Outswing outside Heritage and Ultra: every member is 2.4375, both frame
                    ' widths are 1.125, and there are no interlocks.
                    Railframewidth = 1.125
                    Pinnedstilewidth = 1.125

                    Sash1Left = 2.4375
                    Sash1Right = 2.4375
                    Sash2Left = 2.4375
                    Sash2Right = 2.4375
                    Sash3Left = 2.4375
                    Sash3Right = 2.4375
                    Sash4Left = 2.4375
                    Sash4Right = 2.4375
                    Sash1Interlock = 0
                    Sash2Interlock = 0
                    Sash3Interlock = 0

                    Sash1Top = 2.4375
                    Sash1Bottom = 2.4375
                    Sash2Top = 2.4375
                    Sash2Bottom = 2.4375
                    Sash3Top = 2.4375
                    Sash3Bottom = 2.4375
                    Sash4Top = 2.4375
                    Sash4Bottom = 2.4375

                End If
            Else
                ' For a non-outswing swinging door, both frame widths are 0.8125 whatever the
                ' stile and rail choices.
                Pinnedstilewidth = 0.8125
                Railframewidth = 0.8125

                ' This is the uniform case for non-outswing swinging doors. The stiles follow the
                ' panel style here and the rails follow the series below.
                If TransomMemberPosition = "No" Or TransomMemberPosition = "" Then

                    If PanelStyle = "Wide Stiles" Then

                        Sash1Left = 4.53125
                        Sash1Right = 4.53125
                        Sash2Left = 4.53125
                        Sash2Right = 4.53125
                        Sash3Left = 4.53125
                        Sash3Right = 4.53125
                        Sash4Left = 4.53125
                        Sash4Right = 4.53125
                        ' Wide stiles bring 0.8125 interlocks. Regular stiles leave them at 0.
                        Sash1Interlock = 0.8125
                        Sash2Interlock = 0.8125
                        Sash3Interlock = 0.8125

                    Else

                        ' Regular stiles here are 2.4375 in every series. In the outswing branch
                        ' Ultra regular stiles are 2.625.
                        Sash1Left = 2.4375
                        Sash1Right = 2.4375
                        Sash2Left = 2.4375
                        Sash2Right = 2.4375
                        Sash3Left = 2.4375
                        Sash3Right = 2.4375
                        Sash4Left = 2.4375
                        Sash4Right = 2.4375
                        Sash1Interlock = 0
                        Sash2Interlock = 0
                        Sash3Interlock = 0

                    End If

                    ' Ultra rails start at 2.625 and drop to 2.4375 only for "Regular Stiles".
                    ' Every other series always gets 2.4375 rails.
                    If SourceWindow.SeriesName = "Ultra Series" Then
                        Sash1Top = 2.625
                        Sash1Bottom = 2.625
                        Sash2Top = 2.625
                        Sash2Bottom = 2.625
                        Sash3Top = 2.625
                        Sash3Bottom = 2.625
                        Sash4Top = 2.625
                        Sash4Bottom = 2.625
                        If PanelStyle = "Regular Stiles" Then
                            Sash1Top = 2.4375
                            Sash1Bottom = 2.4375
                            Sash2Top = 2.4375
                            Sash2Bottom = 2.4375
                            Sash3Top = 2.4375
                            Sash3Bottom = 2.4375
                            Sash4Top = 2.4375
                            Sash4Bottom = 2.4375
                        End If
                    Else
                        Sash1Top = 2.4375
                        Sash1Bottom = 2.4375
                        Sash2Top = 2.4375
                        Sash2Bottom = 2.4375
                        Sash3Top = 2.4375
                        Sash3Bottom = 2.4375
                        Sash4Top = 2.4375
                        Sash4Bottom = 2.4375
                    End If
                Else
                    'Top
                    If TopSashArray(0) = "Standard Top Rail" Then
                        Sash1Top = 2.4375
                    Else
                        Sash1Top = Head(0)
                    End If

                    If TopSashArray(1) = "Standard Top Rail" Then
                        Sash2Top = 2.4375
                    Else
                        Sash2Top = Head(1)
                    End If

                    If TopSashArray(2) = "Standard Top Rail" Then
                        Sash3Top = 2.4375
                    Else
                        Sash3Top = Head(2)
                    End If

                    If TopSashArray(3) = "Standard Top Rail" Then
                        Sash4Top = 2.4375
                    Else
                        Sash4Top = Head(3)
                    End If

                    'Bottom
                    If BottomSashArray(0) = "Standard Bottom Rail" Then
                        Sash1Bottom = 2.4375
                    Else
                        Sash1Bottom = Sill(0)
                    End If

                    If BottomSashArray(1) = "Standard Bottom Rail" Then
                        Sash2Bottom = 2.4375
                    Else
                        Sash2Bottom = Sill(1)
                    End If

                    If BottomSashArray(2) = "Standard Bottom Rail" Then
                        Sash3Bottom = 2.4375
                    Else
                        Sash3Bottom = Sill(2)
                    End If

                    If BottomSashArray(3) = "Standard Bottom Rail" Then
                        Sash4Bottom = 2.4375
                    Else
                        Sash4Bottom = Sill(3)
                    End If

                    'Left
                    If LeftStileSashArray(0) = "Standard Left Regular Stile" Or LeftStileSashArray(0) = "Standard Left Stile" Then
                        Sash1Left = 2.4375
                    ElseIf LeftStileSashArray(0) = "Standard Left Wide Stile" Then
                        Sash1Left = 4.53125
                        ' Only Ultra with a wide left stile raises that sash's standard rails to
                        ' 2.625, and custom rails keep their read sizes. This must come after the
                        ' rail assignments above, or those would set the rails back to 2.4375. For
                        ' example, this gives sash 1 a fixed sill offset of 2.625 - 0.5 + 0.8125 =
                        ' 2.9375.
                        If SourceWindow.SeriesName = "Ultra Series" Then
                            If TopSashArray(0) = "Standard Top Rail" Then
                                Sash1Top = 2.625
                            End If
                            If BottomSashArray(0) = "Standard Bottom Rail" Then
                                Sash1Bottom = 2.625
                            End If
                        End If
                    Else
                        Sash1Left = LeftStile(0)
                    End If

                    ' A wide right stile again carries the interlock, here 0.8125. Standard and
                    ' custom right stiles carry none.
                    If RightStileSashArray(0) = "Standard Right Regular Stile" Or RightStileSashArray(0) = "Standard Right Stile" Then
                        Sash1Right = 2.4375
                        Sash1Interlock = 0

                    ElseIf RightStileSashArray(0) = "Standard Right Wide Stile" Then

                        Sash1Right = 4.53125
                        Sash1Interlock = 0.8125
                    Else
                        Sash1Right = RightStile(0)
                        Sash1Interlock = 0
                    End If

                    ' Sashes 2 to 4 repeat sash 1's rules, including the Ultra wide-stile rail
                    ' raise, each from its own slot.
                    If LeftStileSashArray(1) = "Standard Left Regular Stile" Or LeftStileSashArray(1) = "Standard Left Stile" Then
                        Sash2Left = 2.4375
                    ElseIf LeftStileSashArray(1) = "Standard Left Wide Stile" Then
                        Sash2Left = 4.53125
                        If SourceWindow.SeriesName = "Ultra Series" Then
                            If TopSashArray(1) = "Standard Top Rail" Then
                                Sash2Top = 2.625
                            End If
                            If BottomSashArray(1) = "Standard Bottom Rail" Then
                                Sash2Bottom = 2.625
                            End If
                        End If

                    Else
                        Sash2Left = LeftStile(1)
                    End If

                    ' Sash 2's interlock is the one halved onto the operating astragal offset, so
                    ' a wide right stile on sash 2 adds 0.8125 / 2 = 0.40625 there.
                    If RightStileSashArray(1) = "Standard Right Regular Stile" Or RightStileSashArray(1) = "Standard Right Stile" Then
                        Sash2Right = 2.4375
                        Sash2Interlock = 0

                    ElseIf RightStileSashArray(1) = "Standard Right Wide Stile" Then

                        Sash2Right = 4.53125
                        Sash2Interlock = 0.8125
                    Else
                        Sash2Right = RightStile(1)
                        Sash2Interlock = 0
                    End If

                    If LeftStileSashArray(2) = "Standard Left Regular Stile" Or LeftStileSashArray(2) = "Standard Left Stile" Then
                        Sash3Left = 2.4375
                    ElseIf LeftStileSashArray(2) = "Standard Left Wide Stile" Then
                        Sash3Left = 4.53125
                        If SourceWindow.SeriesName = "Ultra Series" Then
                            If TopSashArray(2) = "Standard Top Rail" Then
                                Sash3Top = 2.625
                            End If
                            If BottomSashArray(2) = "Standard Bottom Rail" Then
                                Sash3Bottom = 2.625
                            End If
                        End If

                    Else
                        Sash3Left = LeftStile(2)
                    End If

                    If RightStileSashArray(2) = "Standard Right Regular Stile" Or RightStileSashArray(2) = "Standard Right Stile" Then
                        Sash3Right = 2.4375
                        Sash3Interlock = 0

                    ElseIf RightStileSashArray(2) = "Standard Right Wide Stile" Then

                        Sash3Right = 4.53125
                        Sash3Interlock = 0.8125
                    Else
                        Sash3Right = RightStile(2)
                        Sash3Interlock = 0

                    End If

                    If LeftStileSashArray(3) = "Standard Left Regular Stile" Or LeftStileSashArray(3) = "Standard Left Stile" Then
                        Sash4Left = 2.4375
                    ElseIf LeftStileSashArray(3) = "Standard Left Wide Stile" Then
                        Sash4Left = 4.53125
                        If SourceWindow.SeriesName = "Ultra Series" Then
                            If TopSashArray(3) = "Standard Top Rail" Then
                                Sash4Top = 2.625
                            End If
                            If BottomSashArray(3) = "Standard Bottom Rail" Then
                                Sash4Bottom = 2.625
                            End If
                        End If
                    Else
                        Sash4Left = LeftStile(3)
                    End If

                    ' Sash 4's right stile sets only its own size, because there is no fourth
                    ' interlock.
                    If RightStileSashArray(3) = "Standard Right Regular Stile" Or RightStileSashArray(3) = "Standard Right Stile" Then
                        Sash4Right = 2.4375

                    ElseIf RightStileSashArray(3) = "Standard Right Wide Stile" Then

                        Sash4Right = 4.53125
                    Else
                        Sash4Right = RightStile(3)
                    End If
                End If
            End If

            ' This block runs after the operation-specific sizes and replaces them. Moving it
            ' earlier would let those sizes overwrite it. It applies only to swinging doors with
            ' one of the four listed profiles when CC_RunTransomProfiles is true.
            If sashProfile <> "" Then
                ' The profile must match one of four exact strings. Any other profile, or a false
                ' result from CC_RunTransomProfiles, keeps the operation-based sizes. AndAlso
                ' skips the profile tests when the first call is false.
                If CSSharedFunctions.CC_RunTransomProfiles(SourceWindow) AndAlso _
                (sashProfile = "UID134" Or sashProfile = "URID134" Or sashProfile = "UID214" Or sashProfile = "URID214") Then 'Transom
                    ' With these profiles the frame widths are 0.875, and every interlock is
                    ' 0.8125 whatever the stile choice.
                    Pinnedstilewidth = 0.875
                    Railframewidth = 0.875

                    ' These interlocks are forced even for regular stiles, so in this branch the
                    ' width always loses 3 × 0.8125 = 2.4375.
                    Sash1Interlock = 0.8125
                    Sash2Interlock = 0.8125
                    Sash3Interlock = 0.8125

                    ' The inset is 1/16 = 0.0625. A last-read left stile answer of "3""" raises it
                    ' to 5/32 = 0.15625. It is taken off custom left stiles only; right stiles are
                    ' never reduced.
                    Dim PiniestileFrameinsetWd As Single = 1.0 / 16.0

                    If LeftStileChoice = "3""" Then
                        PiniestileFrameinsetWd = 5.0 / 32.0
                    End If

                    ' Unlike the other branches, "Regular Stiles" and "Wide Stiles" answers here
                    ' also choose the uniform sizes, and "Wide Stiles" forces wide stiles even
                    ' when the panel style is regular.
                    If TransomMemberPosition = "No" Or TransomMemberPosition = "" Or TransomMemberPosition = "Regular Stiles" Or TransomMemberPosition = "Wide Stiles" Then

                        ' Either the panel style or the transom answer can choose wide stiles.
                        ' Only when neither is "Wide Stiles" do the regular sizes apply.
                        If PanelStyle = "Wide Stiles" Or TransomMemberPosition = "Wide Stiles" Then
                            Sash1Left = 4.53125
                            Sash1Right = 4.53125
                            Sash2Left = 4.53125
                            Sash2Right = 4.53125
                            Sash3Left = 4.53125
                            Sash3Right = 4.53125
                            Sash4Left = 4.53125
                            Sash4Right = 4.53125

                        Else
                            ' Regular stiles with these profiles are 2.625, not the 2.4375 of the
                            ' non-outswing sizes they replace. For example, a 96 wide unit gives
                            ' (96 - 1.75 - 2.4375 - 8 × 2.125) / 4 = 74.8125 / 4 = 18.703125.
                            Sash1Left = 2.625
                            Sash1Right = 2.625
                            Sash2Left = 2.625
                            Sash2Right = 2.625
                            Sash3Left = 2.625
                            Sash3Right = 2.625
                            Sash4Left = 2.625
                            Sash4Right = 2.625

                        End If

                        ' With these profiles every top and bottom rail is 2.625, whatever the
                        ' series.
                        Sash1Top = 2.625
                        Sash1Bottom = 2.625
                        Sash2Top = 2.625
                        Sash2Bottom = 2.625
                        Sash3Top = 2.625
                        Sash3Bottom = 2.625
                        Sash4Top = 2.625
                        Sash4Bottom = 2.625
                    Else
                        'Top
                        If TopSashArray(0) = "Standard Top Rail" Then
                            Sash1Top = 2.625
                        Else
                            Sash1Top = Head(0)
                        End If

                        If TopSashArray(1) = "Standard Top Rail" Then
                            Sash2Top = 2.625
                        Else
                            Sash2Top = Head(1)
                        End If

                        If TopSashArray(2) = "Standard Top Rail" Then
                            Sash3Top = 2.625
                        Else
                            Sash3Top = Head(2)
                        End If

                        If TopSashArray(3) = "Standard Top Rail" Then
                            Sash4Top = 2.625
                        Else
                            Sash4Top = Head(3)
                        End If

                        'Bottom
                        If BottomSashArray(0) = "Standard Bottom Rail" Then
                            Sash1Bottom = 2.625
                        Else
                            Sash1Bottom = Sill(0)
                        End If

                        If BottomSashArray(1) = "Standard Bottom Rail" Then
                            Sash2Bottom = 2.625
                        Else
                            Sash2Bottom = Sill(1)
                        End If

                        If BottomSashArray(2) = "Standard Bottom Rail" Then
                            Sash3Bottom = 2.625
                        Else
                            Sash3Bottom = Sill(2)
                        End If

                        If BottomSashArray(3) = "Standard Bottom Rail" Then
                            Sash4Bottom = 2.625
                        Else
                            Sash4Bottom = Sill(3)
                        End If

                        'Left
                        If LeftStileSashArray(0) = "Standard Left Regular Stile" Or LeftStileSashArray(0) = "Standard Left Stile" Then
                            Sash1Left = 2.625
                        ElseIf LeftStileSashArray(0) = "Standard Left Wide Stile" Then
                            Sash1Left = 4.53125
                        Else
                            ' For example, a custom left stile of 3 with the "3""" answer gives 3
                            ' - 0.15625 = 2.84375.
                            Sash1Left = LeftStile(0) - PiniestileFrameinsetWd
                        End If

                        ' Right stiles use the same standard and wide sizes but keep custom sizes
                        ' whole.
                        If RightStileSashArray(0) = "Standard Right Regular Stile" Or RightStileSashArray(0) = "Standard Right Stile" Then
                            Sash1Right = 2.625
                        ElseIf RightStileSashArray(0) = "Standard Right Wide Stile" Then
                            Sash1Right = 4.53125
                        Else
                            Sash1Right = RightStile(0)
                        End If

                        If LeftStileSashArray(1) = "Standard Left Regular Stile" Or LeftStileSashArray(1) = "Standard Left Stile" Then
                            Sash2Left = 2.625
                        ElseIf LeftStileSashArray(1) = "Standard Left Wide Stile" Then
                            Sash2Left = 4.53125
                        Else
                            Sash2Left = LeftStile(1) - PiniestileFrameinsetWd
                        End If

                        If RightStileSashArray(1) = "Standard Right Regular Stile" Or RightStileSashArray(1) = "Standard Right Stile" Then
                            Sash2Right = 2.625
                        ElseIf RightStileSashArray(1) = "Standard Right Wide Stile" Then
                            Sash2Right = 4.53125
                        Else
                            Sash2Right = RightStile(1)
                        End If

                        If LeftStileSashArray(2) = "Standard Left Regular Stile" Or LeftStileSashArray(2) = "Standard Left Stile" Then
                            Sash3Left = 2.625
                        ElseIf LeftStileSashArray(2) = "Standard Left Wide Stile" Then
                            Sash3Left = 4.53125
                        Else
                            Sash3Left = LeftStile(2) - PiniestileFrameinsetWd
                        End If

                        If RightStileSashArray(2) = "Standard Right Regular Stile" Or RightStileSashArray(2) = "Standard Right Stile" Then
                            Sash3Right = 2.625
                        ElseIf RightStileSashArray(2) = "Standard Right Wide Stile" Then
                            Sash3Right = 4.53125
                        Else
                            Sash3Right = RightStile(2)
                        End If

                        If LeftStileSashArray(3) = "Standard Left Regular Stile" Or LeftStileSashArray(3) = "Standard Left Stile" Then
                            Sash4Left = 2.625
                        ElseIf LeftStileSashArray(3) = "Standard Left Wide Stile" Then
                            Sash4Left = 4.53125
                        Else
                            Sash4Left = LeftStile(3) - PiniestileFrameinsetWd
                        End If

                        If RightStileSashArray(3) = "Standard Right Regular Stile" Or RightStileSashArray(3) = "Standard Right Stile" Then
                            Sash4Right = 2.625
                        ElseIf RightStileSashArray(3) = "Standard Right Wide Stile" Then
                            Sash4Right = 4.53125
                        Else
                            Sash4Right = RightStile(3)
                        End If
                    End If
                End If

            End If

        ElseIf isSlide Then
            ' Sliding defaults: frame widths 1.125, inset 2 + 63/64 = 2.984375, wide stile 4.625,
            ' and no interlocks. In VB "/" is floating division, so 63 / 64 is 0.984375, not 0.
            Dim SashMaterialOption As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
            Sash1Interlock = 0.0
            Sash2Interlock = 0.0
            Sash3Interlock = 0.0
            Railframewidth = 1.125
            Pinnedstilewidth = 1.125
            Pinnedstileinset = (2 + 63 / 64)
            Railframeinset = (2 + 63 / 64)
            ORFrameWidth = 4.625

            ' The series is checked before the material, so VistaLuxe Collection keeps 1.1875 /
            ' 3.125 / 5.125 even with extruded sashes. Other series with "Extruded" get 1.1875 /
            ' 2.625 / 4.53125.
            If SourceWindow.SeriesName = "VistaLuxe Collection" Then
                Railframewidth = 1.1875
                Pinnedstilewidth = 1.1875
                ' 3 + 1 / 8 = 3.125 is used for both the stile and the rail inset.
                Pinnedstileinset = (3 + 1 / 8)
                Railframeinset = (3 + 1 / 8)
                ORFrameWidth = 5.125
            Else
                If SashMaterialOption = "Extruded" Then
                    Railframewidth = 1.1875
                    Pinnedstilewidth = 1.1875
                    ' 2 + 5 / 8 = 2.625. This matches the swinging doors' standard Ultra member
                    ' size, while the frame widths become 1.1875.
                    Pinnedstileinset = (2 + 5 / 8)
                    Railframeinset = (2 + 5 / 8)
                    ORFrameWidth = 4.53125
                End If
            End If

            ' Uniform sliding sizes: stiles use ORFrameWidth for wide stiles and Railframeinset
            ' otherwise, and rails always use Pinnedstileinset. The two insets are equal in every
            ' case above.
            If TransomMemberPosition = "No" Or TransomMemberPosition = "" Then

                ' Wide stiles take ORFrameWidth. For example, a VistaLuxe Collection unit 96 wide
                ' gives (96 - 2.375 - 8 × 4.625) / 4 = 56.625 / 4 = 14.15625.
                If PanelStyle = "Wide Stiles" Then
                    Sash1Left = ORFrameWidth
                    Sash1Right = ORFrameWidth
                    Sash2Left = ORFrameWidth
                    Sash2Right = ORFrameWidth
                    Sash3Left = ORFrameWidth
                    Sash3Right = ORFrameWidth
                    Sash4Left = ORFrameWidth
                    Sash4Right = ORFrameWidth

                Else

                    ' Regular stiles take the inset. For example, a VistaLuxe Collection unit 96
                    ' wide gives (96 - 2.375 - 8 × 2.625) / 4 = 72.625 / 4 = 18.15625.
                    Sash1Left = Railframeinset
                    Sash1Right = Railframeinset
                    Sash2Left = Railframeinset
                    Sash2Right = Railframeinset
                    Sash3Left = Railframeinset
                    Sash3Right = Railframeinset
                    Sash4Left = Railframeinset
                    Sash4Right = Railframeinset

                End If
                ' Rails equal the stile inset, so they are 2.984375 by default, 3.125 for
                ' VistaLuxe Collection and 2.625 for extruded sashes. Panel style never changes a
                ' sliding rail.
                Sash1Top = Pinnedstileinset
                Sash1Bottom = Pinnedstileinset
                Sash2Top = Pinnedstileinset
                Sash2Bottom = Pinnedstileinset
                Sash3Top = Pinnedstileinset
                Sash3Bottom = Pinnedstileinset
                Sash4Top = Pinnedstileinset
                Sash4Bottom = Pinnedstileinset
            Else
                'Top
                If TopSashArray(0) = "Standard Top Rail" Then
                    Sash1Top = Pinnedstileinset
                Else
                    Sash1Top = Head(0)
                End If

                If TopSashArray(1) = "Standard Top Rail" Then
                    Sash2Top = Pinnedstileinset
                Else
                    Sash2Top = Head(1)
                End If

                If TopSashArray(2) = "Standard Top Rail" Then
                    Sash3Top = Pinnedstileinset
                Else
                    Sash3Top = Head(2)
                End If

                If TopSashArray(3) = "Standard Top Rail" Then
                    Sash4Top = Pinnedstileinset
                Else
                    Sash4Top = Head(3)
                End If

                'Bottom
                If BottomSashArray(0) = "Standard Bottom Rail" Then
                    Sash1Bottom = Pinnedstileinset
                Else
                    Sash1Bottom = Sill(0)
                End If

                If BottomSashArray(1) = "Standard Bottom Rail" Then
                    Sash2Bottom = Pinnedstileinset
                Else
                    Sash2Bottom = Sill(1)
                End If

                If BottomSashArray(2) = "Standard Bottom Rail" Then
                    Sash3Bottom = Pinnedstileinset
                Else
                    Sash3Bottom = Sill(2)
                End If

                If BottomSashArray(3) = "Standard Bottom Rail" Then
                    Sash4Bottom = Pinnedstileinset
                Else
                    Sash4Bottom = Sill(3)
                End If

                'Left
                If LeftStileSashArray(0) = "Standard Left Regular Stile" Or LeftStileSashArray(0) = "Standard Left Stile" Then
                    Sash1Left = Railframeinset
                ElseIf LeftStileSashArray(0) = "Standard Left Wide Stile" Then
                    Sash1Left = ORFrameWidth
                Else
                    Sash1Left = LeftStile(0)
                End If

                If RightStileSashArray(0) = "Standard Right Regular Stile" Or RightStileSashArray(0) = "Standard Right Stile" Then
                    Sash1Right = Railframeinset
                ElseIf RightStileSashArray(0) = "Standard Right Wide Stile" Then
                    Sash1Right = ORFrameWidth
                Else
                    Sash1Right = RightStile(0)
                End If

                If LeftStileSashArray(1) = "Standard Left Regular Stile" Or LeftStileSashArray(1) = "Standard Left Stile" Then
                    Sash2Left = Railframeinset
                ElseIf LeftStileSashArray(1) = "Standard Left Wide Stile" Then
                    Sash2Left = ORFrameWidth
                Else
                    Sash2Left = LeftStile(1)
                End If

                If RightStileSashArray(1) = "Standard Right Regular Stile" Or RightStileSashArray(1) = "Standard Right Stile" Then
                    Sash2Right = Railframeinset
                ElseIf RightStileSashArray(1) = "Standard Right Wide Stile" Then
                    Sash2Right = ORFrameWidth
                Else
                    Sash2Right = RightStile(1)
                End If

                If LeftStileSashArray(2) = "Standard Left Regular Stile" Or LeftStileSashArray(2) = "Standard Left Stile" Then
                    Sash3Left = Railframeinset
                ElseIf LeftStileSashArray(2) = "Standard Left Wide Stile" Then
                    Sash3Left = ORFrameWidth
                Else
                    Sash3Left = LeftStile(2)
                End If

                If RightStileSashArray(2) = "Standard Right Regular Stile" Or RightStileSashArray(2) = "Standard Right Stile" Then
                    Sash3Right = Railframeinset
                ElseIf RightStileSashArray(2) = "Standard Right Wide Stile" Then
                    Sash3Right = ORFrameWidth
                Else
                    Sash3Right = RightStile(2)
                End If

                If LeftStileSashArray(3) = "Standard Left Regular Stile" Or LeftStileSashArray(3) = "Standard Left Stile" Then
                    Sash4Left = Railframeinset
                ElseIf LeftStileSashArray(3) = "Standard Left Wide Stile" Then
                    Sash4Left = ORFrameWidth
                Else
                    Sash4Left = LeftStile(3)
                End If

                If RightStileSashArray(3) = "Standard Right Regular Stile" Or RightStileSashArray(3) = "Standard Right Stile" Then
                    Sash4Right = Railframeinset
                ElseIf RightStileSashArray(3) = "Standard Right Wide Stile" Then
                    Sash4Right = ORFrameWidth
                Else
                    Sash4Right = RightStile(3)
                End If
            End If
        End If
        'Add Base values
        QuadDoorParametric.AddParameter("Proportion Type", "Flanker Glass Width")
        ' Glass width per sash: the frame width, minus both side widths, minus the three
        ' interlocks, minus every stile less 0.5, all divided by 4. For example, a default sliding
        ' unit 96 wide with regular stiles gives (96 - 2.25 - 0 - 8 × 2.484375) / 4 = 73.875 / 4 =
        ' 18.46875.
        QuadDoorParametric.AddParameter("Proportion", CType((SourceWindow.Width - (Railframewidth) - Railframewidth - Sash1Interlock - Sash2Interlock - Sash3Interlock - ((Sash1Left - 0.5) + (Sash1Right - 0.5) + (Sash2Left - 0.5) + (Sash2Right - 0.5) + (Sash3Left - 0.5) + (Sash3Right - 0.5) + (Sash4Left - 0.5) + (Sash4Right - 0.5))) / 4, System.Single))
        ' Only sash 1 (fixed) and sash 2 (operating) sizes feed the offsets. Each member loses
        ' 0.5, the same amount given below as every daylight opening offset from glass. For
        ' example, default sliding: 2.984375 - 0.5 + 1.125 = 3.609375.
        QuadDoorParametric.AddParameter("Glass Fixed Sill Offset", CType(Sash1Bottom - 0.5 + Pinnedstilewidth, System.Single))
        ' The side offset uses Railframewidth. For default sliding both frame widths are 1.125, so
        ' the side and sill offsets are equal. For Heritage outswing wide stiles the side offset
        ' is 4.53125 - 0.5 + 1.1875 = 5.21875.
        QuadDoorParametric.AddParameter("Glass Fixed Side Offset", CType(Sash1Left - 0.5 + Railframewidth, System.Single))
        ' Sash 1's interlock is split in half between this fixed offset and the operating
        ' interlock offset below. For example, Heritage outswing wide stiles: 4.53125 - 0.5 +
        ' 1.0625 / 2 = 4.5625.
        QuadDoorParametric.AddParameter("Glass Fixed Interlock Offset", CType(Sash1Right - 0.5 + (Sash1Interlock / 2), System.Single))
        ' The fixed head offset comes from sash 1's top. For example, for an Ultra outswing
        ' uniform unit it is 2.625 - 0.5 + 1.1875 = 3.3125.
        QuadDoorParametric.AddParameter("Glass Fixed Head Offset", CType(Sash1Top - 0.5 + Pinnedstilewidth, System.Single))
        ' The operating offsets repeat the fixed ones using sash 2's sizes, so a per-sash rail on
        ' sash 2 shows up here.
        QuadDoorParametric.AddParameter("Glass Operating Sill Offset", CType(Sash2Bottom - 0.5 + Pinnedstilewidth, System.Single))
        ' This takes the other half of Sash1Interlock, so the fixed and operating interlock
        ' offsets carry it whole between them. For non-outswing wide stiles both come to 4.53125 -
        ' 0.5 + 0.40625 = 4.4375.
        QuadDoorParametric.AddParameter("Glass Operating Interlock Offset", CType(Sash2Left - 0.5 + (Sash1Interlock / 2), System.Single))
        ' Sash 2's interlock is halved onto the astragal side. Sash 3's interlock enters only the
        ' width above.
        QuadDoorParametric.AddParameter("Glass Operating Astragal Offset", CType(Sash2Right - 0.5 + (Sash2Interlock / 2), System.Single))
        ' The operating head offset comes from sash 2's top plus the pinned width, just as the
        ' fixed head does for sash 1.
        QuadDoorParametric.AddParameter("Glass Operating Head Offset", CType(Sash2Top - 0.5 + Pinnedstilewidth, System.Single))

        ' Every daylight opening sits 0.5 from its glass on all four sides of both the fixed and
        ' the operating sash.
        QuadDoorParametric.AddParameter("Daylight Opening Fixed Sill Offset from Glass", 0.5F)
        QuadDoorParametric.AddParameter("Daylight Opening Fixed Side Offset from Glass", 0.5F)
        QuadDoorParametric.AddParameter("Daylight Opening Fixed Interlock Offset from Glass", 0.5F)
        QuadDoorParametric.AddParameter("Daylight Opening Fixed Head Offset from Glass", 0.5F)

        QuadDoorParametric.AddParameter("Daylight Opening Operating Sill Offset from Glass", 0.5F)
        QuadDoorParametric.AddParameter("Daylight Opening Operating Interlock Offset from Glass", 0.5F)
        QuadDoorParametric.AddParameter("Daylight Opening Operating Astragal Offset from Glass", 0.5F)
        QuadDoorParametric.AddParameter("Daylight Opening Operating Head Offset from Glass", 0.5F)

        ' This text is the same in every branch. The operation answer read earlier only steers the
        ' sizes.
        QuadDoorParametric.AddParameter("Operation", "OOOO")

        If Not IsNothing(QuadDoorParametric) Then
            If Not IsNothing(QuadDoorParametric) Then
                ' Filled by DrawMeLayers. Its objects become the window's primes.
                Dim DrawObjectArray As ArrayList
                ' Created empty here and filled by DrawMeLayers through the argument.
                Dim DirectingVectorArray As New ArrayList

                ' Existing glass is handed to the parametric only when there are exactly four
                ' pieces. Any other count starts from an empty list for the draw.
                If SourceWindow.glass.Count = 4 Then
                    QuadDoorParametric.glass = SourceWindow.glass
                Else
                    ' A fresh list is given for any count other than four, including zero.
                    QuadDoorParametric.glass = New GlassList
                End If
                ' DirectingVectorArray is read after this call. Its entries are added as layers
                ' once all returned objects are added as primes.
                DrawObjectArray = QuadDoorParametric.DrawMeLayers(DirectingVectorArray)

                Dim obj As Object

                ' Primes are added in the order returned, and all of them before any layer.
                For Each obj In DrawObjectArray
                    SourceWindow.oPC.AddPrime(obj)
                Next obj

                For Each obj In DirectingVectorArray
                    SourceWindow.oPC.AddLayer(obj)
                Next obj

                ' The window takes back the parametric's glass list, so the shape change, grille
                ' and sub-unit sync below all work on the glass just drawn.
                SourceWindow.glass = QuadDoorParametric.glass

                ' Read after the draw. Only the exact text "4 Sash in 1 Frame" changes the glass
                ' shape.
                Dim NumTransoms As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Number of Sash in Transom Frame", True)
                ' The shape is set after drawing, so it changes the glass objects now held by the
                ' window. Other answers keep whatever shape the draw produced.
                If NumTransoms = "4 Sash in 1 Frame" Then 'Change shape of glass to Vert Rect
                    Dim g As Glass
                    ' Every glass object now on the window gets VERT_RECT, including any the draw
                    ' created fresh.
                    For Each g In SourceWindow.glass
                        g.GlassShape = WindowTypes.VERT_RECT
                    Next g

                End If

            End If
        End If

        ' The grille is reapplied only when its glass count differs from the window's. With an
        ' equal count the existing pattern is kept as it is. Its glass list is replaced before
        ' applying so that the pattern works on the new glass.
        If Not SourceWindow.Grillepattern Is Nothing AndAlso SourceWindow.glass.Count <> SourceWindow.Grillepattern.glass.Count Then
            SourceWindow.Grillepattern.glass = SourceWindow.glass
            ' The pattern is applied to the window before DrawMe, so the drawing reflects the new
            ' glass list.
            SourceWindow.GrilleEngine.ApplyGrillePatternToWindow(SourceWindow, SourceWindow.Grillepattern)

            SourceWindow.Grillepattern.DrawMe()

        End If

        'Sync Subunits and Glass Objects
        If Not SourceWindow.glass Is Nothing Then
            ' Index i pairs glass i with sub-unit i, so both lists must be in the same order for
            ' each sub-unit to get its own glass.
            For i As Integer = 0 To SourceWindow.glass.Count - 1
                ' Sub-unit i is updated from glass i only when the two counts match. With any
                ' mismatch, no sub-unit is touched.
                If SourceWindow.SubUnits.Count = SourceWindow.glass.Count Then
                    ' Each sub-unit is updated from the glass at the same index.
                    SharedLibrary.UpdateSubUnitFromGlass(SourceWindow.SubUnits(i), SourceWindow.glass(i))
                End If
            Next
        End If

    End Sub

#End Region

#End Region

End Class
