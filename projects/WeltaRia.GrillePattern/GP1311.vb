' Configures a sunburst grille pattern for arched, radius and trapezoid-topped glass by adjusting
' the question model and the joinery data inherited from SunburstBasePattern. InitializeForPattern
' sets starting answers. GrillePatternQuestionFiltering and GetCompanyMaximums then narrow the
' answers on offer, and GetStandardPatternProperties decides whether a standard spoke count
' applies. SetJoineryTypeForPattern fills a JoineryInfoSunburst by calling
' SetSpringlineBarSettings, StandardSpokeAngles and SetRadiusSpokeSettings in that order, and
' later steps read or overwrite what earlier ones set. Most decisions use GetFENMEROGlassShape,
' which turns a lower-rectangle shape into its arch-only counterpart when "Lower Rectangle
' Pattern" is "No".
Option Strict Off
Imports System.Math
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.PatternLibrary
Imports WeltaRia.GrillePatternHelperFunctions


''' <summary>
''' Every override here calls its base implementation. All but GrillePatternQuestionFiltering call
''' it first, so this class only adjusts what the base produced. The inherited window and Grilleapp
''' objects hold the state that all methods share.
''' </summary>
Public Class GP1311
    Inherits SunburstBasePattern

    Public Sub New()
    End Sub


    ''' <summary>
    ''' Runs the base initialization, then sets starting answers on every glass in three passes:
    ''' first visible answer per choice question, per-shape counts, then "Lower Rectangle Pattern".
    ''' A final separate loop then forces "Lower Rectangle Pattern" to "Yes" on every glass.
    ''' </summary>
    Public Overrides Sub InitializeForPattern()
        Dim oGlass As Glass
        Dim oQuestion As Question
        Dim oSplitBarOption As Question
        Dim intI As Integer

        MyBase.InitializeForPattern()

        For Each oGlass In glass

            ' The "Open Hub" answer is made visible before the default-answer loop below, so it
            ' can be picked as the first visible answer. GrillePatternQuestionFiltering hides it
            ' again later.
            oGlass.Questions("Hub Type").Answers("Open Hub").Visible = True

            ' Each multiple-choice or radio question gets its first visible answer as the current
            ' answer. A question with no visible answer keeps whatever current answer it already
            ' had.
            For Each oQuestion In oGlass.Questions
                If oQuestion.QuestionType = QuestionTypes.MULTIPLECHOICE Or oQuestion.QuestionType = QuestionTypes.MULTIPLECHOICERADIO Then
                    For intI = 0 To oQuestion.Answers.Count - 1
                        If oQuestion.Answers(intI).Visible = True Then
                            oQuestion.CurrentAnswer = oQuestion.Answers.Item(intI)
                            Exit For
                        End If
                    Next
                End If

            Next

            ' Answers are looked up by their string key, so CStr(2) looks up the answer keyed "2".
            ' Shapes not listed here, such as STILTED being grouped with DOUBLERADIUS while
            ' RECTANGLE only sets width and height, keep whatever the loop above chose for the
            ' other counts.
            Select Case oGlass.GlassShape
                Case WindowTypes.RECTANGLE
                    oGlass.Questions("Number Wide").CurrentAnswer = oGlass.Questions("Number Wide").Answers(CStr(2))
                    oGlass.Questions("Number High").CurrentAnswer = oGlass.Questions("Number High").Answers(CStr(2))
                Case WindowTypes.ROUNDTOP, WindowTypes.ARCHTOP, WindowTypes.FOURCENTERED, WindowTypes.QUATREFOIL
                    'set # of radius bars to '1' and spokes to '3'
                    oGlass.Questions("Number of Radius Bars").CurrentAnswer = oGlass.Questions("Number of Radius Bars").Answers(CStr(1))
                    oGlass.Questions("Number of Spokes").CurrentAnswer = oGlass.Questions("Number of Spokes").Answers(CStr(3))
                Case WindowTypes.RADIUSTOP
                    'set # of radius bars to '1' and spokes to '3' | w:3 h:2
                    oGlass.Questions("Number of Radius Bars").CurrentAnswer = oGlass.Questions("Number of Radius Bars").Answers(CStr(1))
                    oGlass.Questions("Number of Spokes").CurrentAnswer = oGlass.Questions("Number of Spokes").Answers(CStr(3))
                    oGlass.Questions("Number Wide").CurrentAnswer = oGlass.Questions("Number Wide").Answers(CStr(3))
                    oGlass.Questions("Number High").CurrentAnswer = oGlass.Questions("Number High").Answers(CStr(2))
                Case WindowTypes.DOMETRAPEZOID, WindowTypes.SEMICIRCLETRAPEZOID, WindowTypes.QUATREFOILTRAPEZOID
                    'set # of radius bars to '1' and spokes to '3' | w:4 h:2
                    oGlass.Questions("Number of Radius Bars").CurrentAnswer = oGlass.Questions("Number of Radius Bars").Answers(CStr(1))
                    oGlass.Questions("Number of Spokes").CurrentAnswer = oGlass.Questions("Number of Spokes").Answers(CStr(3))
                    oGlass.Questions("Number Wide").CurrentAnswer = oGlass.Questions("Number Wide").Answers(CStr(4))
                    oGlass.Questions("Number High").CurrentAnswer = oGlass.Questions("Number High").Answers(CStr(2))
                ' These shapes start with no radius bars and four spokes. This matches
                ' GetCompanyMaximums, which also allows 4 spokes for them.
                Case WindowTypes.TOPHALFCIRCLE, WindowTypes.EYEBROW
                    'set # of radius bars to '0' and spokes to '4'
                    oGlass.Questions("Number of Radius Bars").CurrentAnswer = oGlass.Questions("Number of Radius Bars").Answers(CStr(0))
                    oGlass.Questions("Number of Spokes").CurrentAnswer = oGlass.Questions("Number of Spokes").Answers(CStr(4))
                Case WindowTypes.DOUBLERADIUS, WindowTypes.STILTED, WindowTypes.STILTEDCIRCLE
                    'set # of radius bars to '1' and spokes to '1'
                    oGlass.Questions("Number of Radius Bars").CurrentAnswer = oGlass.Questions("Number of Radius Bars").Answers(CStr(1))
                    oGlass.Questions("Number of Spokes").CurrentAnswer = oGlass.Questions("Number of Spokes").Answers(CStr(1))
                Case WindowTypes.CIRCLETOP, WindowTypes.SEMIOCTAGONTRAPEZOID, WindowTypes.STILTCIRCLETOP
                    'set # of radius bars to '1' and spokes to '1' | w:2 h:2
                    oGlass.Questions("Number of Radius Bars").CurrentAnswer = oGlass.Questions("Number of Radius Bars").Answers(CStr(1))
                    oGlass.Questions("Number of Spokes").CurrentAnswer = oGlass.Questions("Number of Spokes").Answers(CStr(1))
                    oGlass.Questions("Number Wide").CurrentAnswer = oGlass.Questions("Number Wide").Answers(CStr(2))
                    oGlass.Questions("Number High").CurrentAnswer = oGlass.Questions("Number High").Answers(CStr(2))
            End Select

            ' Arch-only shapes default to "No" and shapes with a rectangular lower section default
            ' to "Yes". The second group is the same set of shapes that GetFENMEROGlassShape
            ' remaps when the answer is "No".
            Select Case oGlass.GlassShape
                Case WindowTypes.ROUNDTOP, WindowTypes.DOUBLERADIUS, WindowTypes.ARCHTOP, WindowTypes.STILTED,
                     WindowTypes.TOPHALFCIRCLE, WindowTypes.FOURCENTERED, WindowTypes.STILTEDCIRCLE, WindowTypes.EYEBROW,
                     WindowTypes.QUATREFOIL
                    ' Lower Rectangle Pattern = "No"
                    oGlass.Questions("Lower Rectangle Pattern").CurrentAnswer = oGlass.Questions("Lower Rectangle Pattern").Answers("No")
                Case WindowTypes.RADIUSTOP, WindowTypes.CIRCLETOP, WindowTypes.DOMETRAPEZOID, WindowTypes.SEMIOCTAGONTRAPEZOID,
                     WindowTypes.SEMICIRCLETRAPEZOID, WindowTypes.STILTCIRCLETOP, WindowTypes.QUATREFOILTRAPEZOID
                    ' Lower Rectangle Pattern = "Yes"
                    oGlass.Questions("Lower Rectangle Pattern").CurrentAnswer = oGlass.Questions("Lower Rectangle Pattern").Answers("Yes")
            End Select

        Next


        ' Runs after the loop above has finished, so every glass ends with "Lower Rectangle
        ' Pattern" set to "Yes" and visible, whatever the per-shape choice was.
        For Each oGlass In glass

            oSplitBarOption = oGlass.Questions("Lower Rectangle Pattern")
            oSplitBarOption.CurrentAnswer = oSplitBarOption.Answers("Yes")

            oSplitBarOption.Visible = True

        Next
    End Sub
    
    ''' <summary>
    ''' Reports a DOUBLERADIUS glass whose width and height differ as STILTEDCIRCLE; all other
    ''' shapes keep the base result. For example, a 36 by 24 glass differs by 12, which is above the
    ''' 0.00001 tolerance, so Shape becomes STILTEDCIRCLE, while a 30 by 30 glass stays
    ''' DOUBLERADIUS.
    ''' </summary>
    Public Overrides Sub GetGlassShape(ByVal SourceGlass As Glass, ByRef Shape As WindowTypes, ByRef Facing As FacingTypes)

        MyBase.GetGlassShape(SourceGlass, Shape, Facing)

        If SourceGlass.GlassShape = WindowTypes.DOUBLERADIUS Then
            ' The tolerance absorbs floating-point noise, so that sizes meant to be equal are
            ' treated as a true circle.
            If Abs(SourceGlass.Height - SourceGlass.Width) > 0.00001 Then
                Shape = WindowTypes.STILTEDCIRCLE
            End If
        End If
    End Sub
    ''' <summary>
    ''' Restricts answers for certain product conditions, both before and after the base filtering,
    ''' and then adjusts the hub answers. The same restriction blocks appear on both sides of the
    ''' base call, so they hold both for the base logic and for the final state.
    ''' </summary>
    Public Overrides Sub GrillePatternQuestionFiltering(ByVal SourceGlass As Glass)
        Dim IsUltra As Boolean
        Dim Is4500Fixed As Boolean
        Dim IsFSCExteriorDoor As Boolean
        Dim IsFSCSwingingDoorTransom As Boolean
        Dim IsFSCSlidingDoor As Boolean
        Dim IsFSCSlidingDoorTransom As Boolean
        ' Each flag comes from a named condition in the custom condition library, evaluated
        ' against the inherited window. All six are evaluated every time, whether or not they are
        ' needed.
        IsUltra = CallCustomConditionLibrary("IsUltra", window)
        IsFSCExteriorDoor = CallCustomConditionLibrary("IsFSCExteriorDoor", window)            'PMP-8374
        IsFSCSwingingDoorTransom = CallCustomConditionLibrary("IsFSCSwingingDoorTransom", window)  'PMP-8374
        IsFSCSlidingDoor = CallCustomConditionLibrary("IsFSCSlidingDoor", window)             'PMP-8374
        IsFSCSlidingDoorTransom = CallCustomConditionLibrary("IsFSCSlidingDoorTransom", window)   'PMP-8374
        Is4500Fixed = CallCustomConditionLibrary("Is4500Fixed", window)
        ' VB's And/Or do not short-circuit, so every operand is evaluated. The block applies only
        ' when IsUltra is true, at least one of the four door or transom flags is true, and
        ' Grilleapp.GAI is 10 or 15.
        If IsUltra And (IsFSCExteriorDoor Or IsFSCSwingingDoorTransom Or IsFSCSlidingDoor Or IsFSCSlidingDoorTransom) And (Grilleapp.GAI = 10 Or Grilleapp.GAI = 15) Then
            SourceGlass.Questions("Grille Division Type").Answers("Custom").Visible = False
            SourceGlass.Questions("Grille Division Type").Answers("Custom Specify").Visible = False
            SourceGlass.Questions("Grille Division Type").Locked = True
            SourceGlass.Questions("Bring Vertical Bars Through").Answers("Yes").Visible = False
            SourceGlass.Questions("Bring Vertical Bars Through").Locked = True
            ' HideAllAnswers followed by showing "0" leaves zero as the only radius-bar choice.
            SourceGlass.Questions("Number of Radius Bars").HideAllAnswers()
            SourceGlass.Questions("Number of Radius Bars").Answers("0").Visible = True
            ' Only "Grille Division Type" is validated in this block. The radius-bar question is
            ' validated in the Is4500Fixed block when that block also applies.
            GrillePatternHelperFunctions.ValidateCurrentAnswer(SourceGlass.Questions("Grille Division Type"))
        End If
        If Is4500Fixed And Grilleapp.GAI = 15 Then
            SourceGlass.Questions("Number of Radius Bars").HideAllAnswers()
            SourceGlass.Questions("Number of Radius Bars").Answers("0").Visible = True
            GrillePatternHelperFunctions.ValidateCurrentAnswer(SourceGlass.Questions("Number of Radius Bars"))
        End If
        ' The base filtering runs between the two identical restriction passes, so whatever it
        ' changes on these questions is narrowed again afterwards.
        Call MyBase.GrillePatternQuestionFiltering(SourceGlass)

        ' This is the same restriction as above, re-applied after the base call so that these
        ' answers remain hidden and the questions remain locked in the final state.
        If IsUltra And (IsFSCExteriorDoor Or IsFSCSwingingDoorTransom Or IsFSCSlidingDoor Or IsFSCSlidingDoorTransom) And (Grilleapp.GAI = 10 Or Grilleapp.GAI = 15) Then
            SourceGlass.Questions("Grille Division Type").Answers("Custom").Visible = False
            SourceGlass.Questions("Grille Division Type").Answers("Custom Specify").Visible = False
            SourceGlass.Questions("Grille Division Type").Locked = True
            SourceGlass.Questions("Bring Vertical Bars Through").Answers("Yes").Visible = False
            SourceGlass.Questions("Bring Vertical Bars Through").Locked = True
            SourceGlass.Questions("Number of Radius Bars").HideAllAnswers()
            SourceGlass.Questions("Number of Radius Bars").Answers("0").Visible = True
        End If
        ' Re-applies the zero-only radius-bar choice after the base filtering and validates the
        ' current answer against that single visible answer.
        If Is4500Fixed And Grilleapp.GAI = 15 Then
            SourceGlass.Questions("Number of Radius Bars").HideAllAnswers()
            SourceGlass.Questions("Number of Radius Bars").Answers("0").Visible = True
            GrillePatternHelperFunctions.ValidateCurrentAnswer(SourceGlass.Questions("Number of Radius Bars"))
        End If
        
        'Hub Type
        SourceGlass.Questions("Hub Type").Answers("Open Hub").Visible = False
        ' "Open Hub" is hidden after all other filtering. Only the display name of "Closed Hub"
        ' changes; the answer itself is unchanged.
        SourceGlass.Questions("Hub Type").Answers("Closed Hub").DisplayName = "No Hub"

    End Sub
    ''' <summary>
    ''' Lets the base fill the maxima, then replaces all three with -1. It then sets a radius-bar
    ''' maximum for listed shapes, and rebuilds the visible "Number of Spokes" answers for the glass
    ''' shape.
    ''' </summary>
    Public Overrides Sub GetCompanyMaximums(ByVal oGlass As Glass, ByRef NumberWide As Integer, ByRef NumberHigh As Integer, ByRef NumberOfRadiusBars As Integer)
        MyBase.GetCompanyMaximums(oGlass, NumberWide, NumberHigh, NumberOfRadiusBars)

        ' The base results are overwritten. Shapes that are not matched below, such as RECTANGLE
        ' or STILTED, return -1 for all three values.
        NumberWide = -1
        NumberHigh = -1
        NumberOfRadiusBars = -1

        ' For example, a RADIUSTOP glass returns NumberWide -1, NumberHigh -1 and
        ' NumberOfRadiusBars 2, while a QUATREFOIL glass returns a radius-bar maximum of 0.
        Select Case oGlass.GlassShape
            Case WindowTypes.ROUNDTOP, WindowTypes.DOUBLERADIUS
                NumberOfRadiusBars = 3

            Case WindowTypes.RADIUSTOP
                NumberOfRadiusBars = 2

            Case WindowTypes.CIRCLETOP
                NumberOfRadiusBars = 2

            Case WindowTypes.TOPHALFCIRCLE, WindowTypes.EYEBROW
                NumberOfRadiusBars = 3

            Case WindowTypes.QUATREFOIL, WindowTypes.QUATREFOILTRAPEZOID
                NumberOfRadiusBars = 0

            Case WindowTypes.FOURCENTERED
                NumberOfRadiusBars = 1

        End Select

        Dim oQues As Question
        Dim oAnswer As Answer

        ' The spoke list is rebuilt only when the question is visible; a hidden question keeps its
        ' answers and current answer untouched.
        oQues = oGlass.Questions("Number of Spokes")

        If oQues.Visible = True Then
            ' Everything is hidden first, and then each shape branch re-shows its allowed counts.
            ' A glass shape that matches no branch, such as RECTANGLE, ends up with no visible
            ' spoke answers before validation.
            oQues.HideAllAnswers()

            Select Case oGlass.GlassShape
                Case WindowTypes.FOURCENTERED, WindowTypes.SEMICIRCLETRAPEZOID
                    For Each oAnswer In oQues.Answers
                        ' FloatValue is compared against integer and CSng literals. The list 2, 1,
                        ' 3, 4, 5, 6, 7, 8 therefore shows the answers valued 1 through 8, and
                        ' other values such as 12 stay hidden.
                        Select Case oAnswer.FloatValue
                            Case 2, CSng(1), 3, 4, 5, CSng(6), 7, CSng(8)
                                oAnswer.Visible = True

                            Case Else

                        End Select
                    Next

                Case WindowTypes.DOMETRAPEZOID, WindowTypes.ARCHTOP
                    For Each oAnswer In oQues.Answers
                        Select Case oAnswer.FloatValue
                            Case 2, CSng(1), 3, 4, 5, CSng(6), 7, CSng(8)
                                oAnswer.Visible = True

                            Case Else

                        End Select
                    Next

                ' Half-circle tops allow 4, 6, 8 and 12 spokes, and 16 spokes only when
                ' Grilleapp.GAI is not 10. Any other value stays hidden.
                Case WindowTypes.TOPHALFCIRCLE
                    For Each oAnswer In oQues.Answers
                        Select Case oAnswer.FloatValue
                            Case 4, 6, CSng(8)
                                oAnswer.Visible = True
                            Case CSng(12)
                                oAnswer.Visible = True
                            Case CSng(16)
                                ' For example, with GAI 10 the 16-spoke answer stays hidden, while
                                ' with GAI 15 it is shown.
                                If Grilleapp.GAI <> 10 Then
                                    oAnswer.Visible = True
                                End If
                        End Select
                    Next

                Case WindowTypes.EYEBROW
                    For Each oAnswer In oQues.Answers
                        Select Case oAnswer.FloatValue
                            Case 4, 6, CSng(8)
                                oAnswer.Visible = True
                            Case CSng(12)
                                oAnswer.Visible = True
                            Case CSng(16)
                                If Grilleapp.GAI <> 10 Then
                                    oAnswer.Visible = True
                                End If
                        End Select
                    Next

                Case WindowTypes.QUATREFOIL, WindowTypes.QUATREFOILTRAPEZOID
                    For Each oAnswer In oQues.Answers
                        Select Case oAnswer.FloatValue
                            Case 2, CSng(1), 3, 4, 5, CSng(6), 7, CSng(8)
                                oAnswer.Visible = True

                            Case Else

                        End Select
                    Next

                Case WindowTypes.ROUNDTOP, WindowTypes.RADIUSTOP
                    For Each oAnswer In oQues.Answers
                        Select Case oAnswer.FloatValue
                            Case 2, CSng(1), 3, 4, 5, CSng(6), 7, CSng(8)
                                oAnswer.Visible = True

                            Case Else

                        End Select
                    Next

                ' A double radius glass offers only 1 to 4 spokes, the same range as the
                ' circle-top and stilted group below.
                Case WindowTypes.DOUBLERADIUS
                    For Each oAnswer In oQues.Answers
                        Select Case oAnswer.FloatValue
                            Case 2, CSng(1), 3, 4
                                oAnswer.Visible = True

                            Case Else

                        End Select
                    Next

                Case WindowTypes.CIRCLETOP, WindowTypes.SEMIOCTAGONTRAPEZOID, WindowTypes.STILTED, WindowTypes.STILTEDCIRCLE, WindowTypes.STILTCIRCLETOP
                    For Each oAnswer In oQues.Answers
                        Select Case oAnswer.FloatValue
                            Case 2, CSng(1), 3, 4
                                oAnswer.Visible = True

                            Case Else

                        End Select
                    Next

            End Select

            ' Runs after the visible set has been rebuilt, so the current spoke answer is checked
            ' against the narrowed choices.
            Call oQues.ValidateCurrentAnswer()
        End If
    End Sub



    ''' <summary>
    ''' Fills the sunburst joinery record for one glass. It works out an effective shape,
    ''' elliptical-bar validity and the default spoke angle and joinery, then calls
    ''' SetSpringlineBarSettings, StandardSpokeAngles and SetRadiusSpokeSettings in order. A
    ''' double-radius correction is applied last.
    ''' </summary>
    Public Overrides Sub SetJoineryTypeForPattern(ByVal SourceWindow As AWindow, ByVal SourceGlass As Glass, ByRef JoineryI As JoineryInfo)
        MyBase.SetJoineryTypeForPattern(SourceWindow, SourceGlass, JoineryI)

        Dim CurrentBarSize As String

        ' With Option Strict Off, the JoineryInfo parameter is narrowed implicitly to
        ' JoineryInfoSunburst. This fails at run time if the base passes a different JoineryInfo
        ' type.
        Dim oJI As JoineryInfoSunburst = JoineryI
        Dim LWShape As WindowTypes
        ' Starts from the window's shape, not the glass shape, and is remapped below only when
        ' "Lower Rectangle Pattern" is visible and answered "No".
        LWShape = window.Shape

        If Not SourceGlass Is Nothing Then
            ' The remap requires the question to be visible as well as answered "No", whereas
            ' GetFENMEROGlassShape checks only the answer.
            If SourceGlass.Questions("Lower Rectangle Pattern").Visible = True And SourceGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "No" Then
                ' This uses the same remap table as GetFENMEROGlassShape. Keep the two in step.
                Select Case LWShape
                    Case WindowTypes.SEMICIRCLETRAPEZOID
                        LWShape = WindowTypes.FOURCENTERED
                    Case WindowTypes.DOMETRAPEZOID
                        LWShape = WindowTypes.ARCHTOP
                    Case WindowTypes.QUATREFOILTRAPEZOID
                        LWShape = WindowTypes.QUATREFOIL
                    Case WindowTypes.RADIUSTOP
                        LWShape = WindowTypes.ROUNDTOP
                    Case WindowTypes.STILTCIRCLETOP
                        LWShape = WindowTypes.STILTEDCIRCLE
                    Case WindowTypes.SEMIOCTAGONTRAPEZOID
                        LWShape = WindowTypes.STILTED
                    Case WindowTypes.CIRCLETOP
                        LWShape = WindowTypes.DOUBLERADIUS
                End Select
            End If
        End If

        ' SPOKE_ANGLE is the default. It may be replaced below by SPRING_SPLIT for certain shapes,
        ' and by STATIC_SPLIT in StandardSpokeAngles when standard angles are found.
        oJI.SpokeAngleType = SpokeAngleType.SPOKE_ANGLE

        ' The current "Bar Size" answer's back-end value is read as a string and searched for size
        ' text below.
        CurrentBarSize = GetQuestionCurrentBackEndValue(Grilleapp.Questions("Bar Size"), True, "")

        ' Elliptical bars are valid by default and invalid when GAI is 10. An EYEBROW shape
        ' re-evaluates validity from the bar size instead, so its result does not depend on GAI.
        oJI.EllipticalBarValid = True

        'Elliptical bar
        If Grilleapp.GAI = 10 Then
            oJI.EllipticalBarValid = False
        End If
        If LWShape = WindowTypes.EYEBROW Then
            ' XT 27963
            oJI.EllipticalBarValid = True
            ' The doubled quotes are VB escapes, so the searches are for the text 1" Profile and
            ' 3/4" Profile. Either match, or 5/8" Flat, makes the elliptical bar invalid for an
            ' eyebrow.
            If CurrentBarSize.Contains("1"" Profile") Or CurrentBarSize.Contains("3/4"" Profile") Then
                oJI.EllipticalBarValid = False
            ElseIf CurrentBarSize.Contains("5/8"" Flat") Then
                oJI.EllipticalBarValid = False
            End If
        End If

        'Spoke Angle and shape
        Select Case LWShape
            ' These shapes use SPRING_SPLIT unless StandardSpokeAngles later finds standard angles
            ' and switches the record to STATIC_SPLIT.
            Case WindowTypes.FOURCENTERED, WindowTypes.SEMICIRCLETRAPEZOID, WindowTypes.STILTEDCIRCLE, WindowTypes.STILTCIRCLETOP,
                 WindowTypes.EYEBROW
                oJI.SpokeAngleType = SpokeAngleType.SPRING_SPLIT
        End Select

        ' JOIN_TO_GRILLE is the default. SetRadiusSpokeSettings may switch to JOIN_TO_RADIUS for a
        ' closed hub when GAI is 10.
        oJI.SpokeJoinery = SpokeJoinery.JOIN_TO_GRILLE

        ' Lower-rectangle validity uses the window type rather than the remapped LWShape, so a
        ' "No" answer does not clear it.
        Select Case Me.window.WindowType
            Case WindowTypes.RADIUSTOP, WindowTypes.CIRCLETOP, WindowTypes.DOMETRAPEZOID, WindowTypes.SEMIOCTAGONTRAPEZOID,
                WindowTypes.SEMICIRCLETRAPEZOID, WindowTypes.STILTCIRCLETOP, WindowTypes.QUATREFOILTRAPEZOID
                oJI.LowerRectangleYes_NoValid = True
        End Select

        'PMP-784 Reset the lower rectangle minimum distance to leg
        oJI.LowerRectangleMinimumDLOLegHeight = oJI.MinDLODistance

        ' Custom-specify is always marked valid for this pattern.
        oJI.CustomSpecifyValid = True



        ' For XT 15802, 15856
        SetSpringlineBarSettings(oJI, SourceGlass, Me.window)
        ' Set spoke angle
        StandardSpokeAngles(SourceGlass, Me.window, oJI)
        ' Runs after SetSpringlineBarSettings, which sets the lower-rectangle minimum leg height
        ' to 6 and so replaces the MinDLODistance copy above. It also runs after
        ' StandardSpokeAngles, so the SpokeAngleType it tests in the GAI 10 closed-hub branch
        ' already reflects any STATIC_SPLIT switch.
        SetRadiusSpokeSettings(oJI, SourceGlass, Me.window)

        ' For a double radius window whose glass is not square, a positive spoke offset is
        ' negated. For example, an SPO of 1.5 becomes -1.5, while a zero or negative value is left
        ' as it is.
        If Not Me.window Is Nothing Then
            If Me.window.Shape = WindowTypes.DOUBLERADIUS Then
                If Not SourceGlass Is Nothing Then
                    If Abs(SourceGlass.Width - SourceGlass.Height) > 0.0001 Then
                        If oJI.SPO > 0 Then
                            oJI.SPO *= -1
                        End If
                    End If
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Decides whether a standard pattern applies for the glass and, if so, which spoke and grid
    ''' counts to use. It keys off the shape from GetFENMEROGlassShape and exact window dimensions,
    ''' with Vinyl handled separately.
    ''' </summary>
    Public Overrides Sub GetStandardPatternProperties(ByVal SourceGlass As Glass, ByRef oStandardProperties As StandardsProperties)
        MyBase.GetStandardPatternProperties(SourceGlass, oStandardProperties)

        'Use Standard pattern if values are correct
        Dim StandardsPropsDef As StandardsPropertiesSunburst = oStandardProperties
        ' Standard is assumed first, and each case below either fills in the counts or turns it
        ' off.
        StandardsPropsDef.UseStandardPattern = True

        Dim Height As Single
        Dim Width As Single
        Dim LWShape As WindowTypes
        Dim WindowHeight As String
        Dim WindowWidth As String
        Dim IsVinyl As Boolean

        ' Width and Height are window dimensions held as Single, and the tests below compare them
        ' with exact equality.
        Width = window.Width
        Height = window.Height
        ' Uses the remapped shape. For example, a DOMETRAPEZOID glass answered "No" is judged by
        ' the ARCHTOP rule.
        LWShape = GetFENMEROGlassShape(SourceGlass, window)

        WindowHeight = ""
        ' Reads the call height's display name, or leaves an empty string when either the
        ' dimension or its answer is missing.
        If Not window.Dimensions("Call Height") Is Nothing Then
            If Not window.Dimensions("Call Height").CurrentAnswer Is Nothing Then
                WindowHeight = window.Dimensions("Call Height").CurrentAnswer.DisplayName
            End If
        End If

        WindowWidth = ""
        If Not window.Dimensions("Call Width") Is Nothing Then
            If Not window.Dimensions("Call Width").CurrentAnswer Is Nothing Then
                WindowWidth = window.Dimensions("Call Width").CurrentAnswer.DisplayName
            End If
        End If

        'TT # 12116,12118. When Vinyl is selected Default Standard Grillepatter is Custom Pattern
        IsVinyl = CallCustomConditionLibrary("IsVinyl", window)        'TT 24743

        ' Any shape not listed falls to Case Else and is non-standard. STILTED, QUATREFOIL,
        ' FOURCENTERED and RECTANGLE all take that path.
        Select Case LWShape
            Case WindowTypes.DOUBLERADIUS
                StandardsPropsDef.NumberOfSpokes = 2

            Case WindowTypes.CIRCLETOP
                ' Standard only when the height is exactly 3 more than the width and the product
                ' is not vinyl. For example, Height 27 and Width 24 give 27 - 3 = 24, so the
                ' pattern is standard with 2 spokes.
                If ((Height - 3) = Width) And IsVinyl = False Then
                    StandardsPropsDef.NumberOfSpokes = 2
                    StandardsPropsDef.NumberWide = 0
                    StandardsPropsDef.NumberHigh = 0
                Else
                    ' As a side effect, the non-standard path also sets the glass's "Lower
                    ' Rectangle Pattern" to "Yes".
                    SourceGlass.Questions("Lower Rectangle Pattern").CurrentAnswer = SourceGlass.Questions("Lower Rectangle Pattern").Answers("Yes")
                    StandardsPropsDef.UseStandardPattern = False
                End If

            Case WindowTypes.SEMICIRCLETRAPEZOID
                ' For example, a height of 18 gives 5 spokes and no grid lites, while 18.5 makes
                ' the pattern non-standard.
                If Height <= 18 Then
                    StandardsPropsDef.NumberOfSpokes = 5
                    StandardsPropsDef.NumberWide = 0
                    StandardsPropsDef.NumberHigh = 0
                Else
                    StandardsPropsDef.UseStandardPattern = False
                End If

            Case WindowTypes.TOPHALFCIRCLE    ' TT # 14974
                'TT 24743 start
                If IsVinyl Then
                    StandardsPropsDef.UseStandardPattern = False
                Else
                    StandardsPropsDef.NumberOfSpokes = 8
                End If
                'TT 24743 end
            Case WindowTypes.ROUNDTOP
                StandardsPropsDef.NumberOfSpokes = 3

            Case WindowTypes.RADIUSTOP
                ' Standard when twice (Height - 3) equals Width exactly and the product is not
                ' vinyl. For example, Height 27 and Width 48 give (27 - 3) * 2 = 48.
                If ((Height - 3) * 2) = Width And IsVinyl = False Then
                    StandardsPropsDef.NumberOfSpokes = 3
                    StandardsPropsDef.NumberWide = 0
                    StandardsPropsDef.NumberHigh = 0
                Else
                    StandardsPropsDef.UseStandardPattern = False
                End If

            Case WindowTypes.ARCHTOP
                If IsVinyl Then
                    ' A vinyl arch is standard only when the width is exactly twice the height or
                    ' twice the height plus 0.5. For example, Height 24 is standard at Width 48 or
                    ' 48.5 and non-standard at 49. A non-vinyl arch is always standard with 3
                    ' spokes.
                    If ((Height * 2) + 0.5 = Width) Or (Height * 2) = Width Then
                        StandardsPropsDef.NumberOfSpokes = 3
                    Else
                        StandardsPropsDef.UseStandardPattern = False
                    End If
                Else
                    'TT 24743 start
                    StandardsPropsDef.NumberOfSpokes = 3
                    'TT 24743
                End If

            Case WindowTypes.DOMETRAPEZOID
                ' Only a vinyl dome trapezoid exactly 17.5 high is standard. Every other dome
                ' trapezoid is non-standard.
                If IsVinyl And Height = 17.5 Then
                    StandardsPropsDef.NumberOfSpokes = 5
                Else
                    StandardsPropsDef.UseStandardPattern = False
                End If

            Case WindowTypes.EYEBROW
                If IsVinyl Then
                    StandardsPropsDef.UseStandardPattern = False
                Else
                    StandardsPropsDef.NumberOfSpokes = 8
                End If
            ' All remaining shapes, including any that GetFENMEROGlassShape does not remap, are
            ' non-standard.
            Case Else
                StandardsPropsDef.UseStandardPattern = False
        End Select
    End Sub

    ''' <summary>
    ''' Returns the shape used for standards, spoke angles and offsets. It starts from the glass
    ''' shape, folds each lower-rectangle shape into its arch-only counterpart when the answer is
    ''' "No", and then applies window-shape overrides. With no glass it returns window.Shape
    ''' unchanged.
    ''' </summary>
    Private Function GetFENMEROGlassShape(ByVal oGlass As Glass, ByVal window As AWindow) As WindowTypes
        ' The window shape is the result only when oGlass is Nothing. Otherwise it is replaced on
        ' the next line.
        GetFENMEROGlassShape = window.Shape
        Dim LRP As Question
        If Not oGlass Is Nothing Then
            GetFENMEROGlassShape = oGlass.GlassShape
            LRP = oGlass.Questions("Lower Rectangle Pattern")
            If Not LRP Is Nothing Then
                ' TT3153 "Switch the behind the scene back shape and get rid of the lower rectangular pattern for all other lites"
                If LRP.CurrentStringValue = "No" Then
                    ' This mapping must stay in step with the table in SetJoineryTypeForPattern.
                    ' Shapes not listed here keep the glass shape.
                    Select Case GetFENMEROGlassShape
                        Case WindowTypes.SEMICIRCLETRAPEZOID
                            GetFENMEROGlassShape = WindowTypes.FOURCENTERED
                        Case WindowTypes.DOMETRAPEZOID
                            GetFENMEROGlassShape = WindowTypes.ARCHTOP
                        Case WindowTypes.QUATREFOILTRAPEZOID
                            GetFENMEROGlassShape = WindowTypes.QUATREFOIL
                        Case WindowTypes.RADIUSTOP
                            GetFENMEROGlassShape = WindowTypes.ROUNDTOP
                        Case WindowTypes.STILTCIRCLETOP
                            GetFENMEROGlassShape = WindowTypes.STILTEDCIRCLE
                        Case WindowTypes.SEMIOCTAGONTRAPEZOID
                            GetFENMEROGlassShape = WindowTypes.STILTED
                        Case WindowTypes.CIRCLETOP
                            GetFENMEROGlassShape = WindowTypes.DOUBLERADIUS
                    End Select
                End If
            End If

            ' These window-level checks run after the remap, so they take precedence over it.
            Select Case window.Shape
                Case WindowTypes.ARCHTOP
                    Const FUDGE_FACTOR_TINY_SMALL_NUMBER As Single = .25
                    ' A window whose height is within 0.25 of half its width counts as a round
                    ' top. For example, Width 48 and Height 24.2 give |24 - 24.2| = 0.2, so
                    ' ROUNDTOP is returned, while Height 24.5 keeps the earlier result.
                    If System.Math.Abs(window.Width / 2 - window.Height) <= FUDGE_FACTOR_TINY_SMALL_NUMBER Then
                        'if door radius top and if width/2 = height is always a radius top
                        GetFENMEROGlassShape = WindowTypes.ROUNDTOP
                    End If

                Case WindowTypes.CIRCLETOP
                    Const FRAME_SHORT_SIDE As Single = 2
                    ' The short-side check runs only when GPI equals 1311. A circle-top window
                    ' with a "Frame Short Side" dimension of 2 or less is treated as DOUBLERADIUS.
                    If GPI = 1311 Then
                        If Not window.Dimensions.Item("Frame Short Side") Is Nothing Then
                            If window.Dimensions.Item("Frame Short Side").Value <= FRAME_SHORT_SIDE Then
                                GetFENMEROGlassShape = WindowTypes.DOUBLERADIUS
                            End If
                        End If
                    End If

                ' A double radius glass whose width and height differ by more than 0.0001 becomes
                ' STILTEDCIRCLE, matching GetGlassShape but with a looser tolerance.
                Case WindowTypes.DOUBLERADIUS
                    If Not oGlass Is Nothing Then
                        If oGlass.GlassShape = WindowTypes.DOUBLERADIUS Then
                            If Abs(oGlass.Width - oGlass.Height) > 0.0001 Then
                                GetFENMEROGlassShape = WindowTypes.STILTEDCIRCLE
                            End If
                        End If
                    End If
            End Select
        End If
    End Function
    ''' <summary>
    ''' Sets the springline bar offset to minus half the bar thickness, except for semi-octagon
    ''' trapezoid glass, and always sets the lower-rectangle minimum leg height to 6. oGlass is
    ''' dereferenced without a Nothing check.
    ''' </summary>
    Private Sub SetSpringlineBarSettings(ByRef TempJI As GrillePattern.SunburstBasePattern.JoineryInfoSunburst, _
                                          ByVal oGlass As Glass, _
                                          ByVal window As AWindow)

        ' For SEMIOCTAGONTRAPEZOID the empty case leaves SpringlineBarOffset at whatever value it
        ' already had.
        Select Case oGlass.GlassShape
            Case WeltaRia.WindowTypes.SEMIOCTAGONTRAPEZOID
            Case Else
                ' For example, a bar thickness of 0.75 gives an offset of -0.375.
                TempJI.SpringlineBarOffset = -(window.Grilleapp.BarThickness / 2)
        End Select

        'PMP-784 set the minimum distance to leg for sunbursts to 6
        TempJI.LowerRectangleMinimumDLOLegHeight = 6
    End Sub

    ''' <summary>
    ''' Computes the spoke offsets (SPO, SPOx) and radius centre-point offsets, and for closed hubs
    ''' the joinery and APO values. It picks a formula by Grilleapp.GAI, then by the remapped shape
    ''' group, then by hub type and glass facing. GAI values other than 5, 10, 15 and 20 leave these
    ''' fields unchanged, apart from the final LightSpeed step.
    ''' </summary>
    Private Sub SetRadiusSpokeSettings(ByRef TempJI As GrillePattern.SunburstBasePattern.JoineryInfoSunburst, _
                                       ByVal oGlass As Glass, _
                                       ByVal oWindow As AWindow)

        Dim CurrentGlassShape As WindowTypes
        Dim CustomGlassShape As WindowTypes
        Dim BarWidth As Single = Grilleapp.BarThickness
        Dim DOHeight As Single
        Dim DOWidth As Single
        Dim DOSpokeHeight As Single = 0
        Dim DOSpokeWidth As Single = 0
        Dim RadiusBarOffset As Single = 0
        Dim CurrentSpokeValue As Integer

        DOHeight = 0

        DOWidth = 0

        ' GetRPO supplies the radius-bar placement offset that is subtracted in every height-based
        ' formula below.
        RadiusBarOffset = GetRPO()

        ' These helpers fill DOHeight/DOSpokeHeight and DOWidth/DOSpokeWidth by reference. DOWidth
        ' + DOSpokeWidth feeds the right-hand formulas.
        GetDOHeight(oGlass, oWindow, DOHeight, DOSpokeHeight, TempJI)

        GetDOWidth(oGlass, oWindow, DOWidth, DOSpokeWidth, TempJI)

        GetGlassShape(oGlass, CurrentGlassShape, CType(Nothing, FacingTypes))
        ' Because a "No" answer remaps shapes, glass with a lower rectangle answered "No" falls
        ' into the first, arch-only group below rather than the trapezoid group.
        CustomGlassShape = GetFENMEROGlassShape(oGlass, oWindow)

        ' Get the current hub type since it affects the SPO
        Dim HubType As String
        Dim oHT As Question = oGlass.Questions("Hub Type")
        Dim TempHT As SunburstBasePattern.HubTypes
        ' When the "Hub Type" question is missing, TempHT keeps its default zero value. Any
        ' unrecognised answer text maps to NoHub.
        If Not oHT Is Nothing Then
            HubType = oHT.CurrentStringValue
            Select Case HubType
                Case "Open Hub"            ' Type "1" = Open hub
                    TempHT = SunburstBasePattern.HubTypes.OpenHub
                Case "Split Hub"           ' Type "2" = Split hub
                    TempHT = SunburstBasePattern.HubTypes.SplitHub
                Case "Closed Hub"          ' Type "0" = Closed hub
                    TempHT = SunburstBasePattern.HubTypes.ClosedHub
                Case "Solid Split Hub"     ' Type "4" = Solid Split hub
                    TempHT = SunburstBasePattern.HubTypes.SolidSplitHub
                Case "Small Open Hub"      ' Type "5" = Small open hub
                    TempHT = SunburstBasePattern.HubTypes.SmallOpenHub
                Case Else
                    TempHT = SunburstBasePattern.HubTypes.NoHub
            End Select
        End If

        ' Need to get the current number of spokes selected
        Dim oQ As Question = oGlass.Questions("Number of Spokes")
        If Not oQ Is Nothing Then
            If Not oQ.CurrentAnswer Is Nothing Then
                ' CInt rounds the float value to the nearest integer. CurrentSpokeValue stays 0
                ' when the question or its answer is missing, so no spoke-count case matches.
                CurrentSpokeValue = CInt(oQ.CurrentAnswer.FloatValue)
            End If
        End If

        Select Case Grilleapp.GAI

            Case 5

                ' This arch-only group has its offsets measured from the DO height, or from the DO
                ' width for handed glass.
                Select Case CustomGlassShape
                    Case WindowTypes.ROUNDTOP, WindowTypes.DOUBLERADIUS, WindowTypes.ARCHTOP, WindowTypes.STILTED, WindowTypes.FOURCENTERED, WindowTypes.STILTEDCIRCLE, WindowTypes.QUATREFOIL

                        Select Case TempHT
                            ' For example, DOHeight 20, StartY 2 and an RPO of 6 give SPO = SPOx =
                            ' 12. A left-hand glass with DOWidth 30 and StartX 1 then replaces
                            ' this with 29. Split, solid split and small open hubs skip this block
                            ' and keep their incoming SPO.
                            Case SunburstBasePattern.HubTypes.ClosedHub, SunburstBasePattern.HubTypes.OpenHub, SunburstBasePattern.HubTypes.NoHub
                                ' Set Spoke Offset
                                TempJI.SPO = DOHeight - window.StartY - RadiusBarOffset
                                TempJI.SPOx = TempJI.SPO

                                ' Glass that is neither right-hand nor left-hand keeps the
                                ' height-based value.
                                Select Case oGlass.GlassFacing
                                    Case FacingTypes.RIGHTHAND
                                        TempJI.SPO = window.Width - (DOWidth + DOSpokeWidth)
                                        TempJI.SPOx = TempJI.SPO
                                    Case FacingTypes.LEFTHAND
                                        TempJI.SPO = DOWidth - window.StartX
                                        TempJI.SPOx = TempJI.SPO
                                End Select

                                ' The glass shape can be SEMIOCTAGONTRAPEZOID inside this arch
                                ' group because GetFENMEROGlassShape maps it to STILTED when Lower
                                ' Rectangle Pattern is "No".
                                Select Case oGlass.GlassShape
                                    ' JBCMP-5400 Code added to handle angle where there were no spokes which is impossible
                                    Case WindowTypes.SEMIOCTAGONTRAPEZOID
                                        ' A semi-octagon trapezoid glass reaches this group only
                                        ' through the remap and gets zero offsets, whatever the
                                        ' facing.
                                        TempJI.SPO = 0
                                        TempJI.SPOx = TempJI.SPO

                                End Select 'JBCMP-5400

                        End Select

                        ' Set Radius OffSet
                        TempJI.Radius_Center_Point_Offset = DOHeight - window.StartY - RadiusBarOffset
                        ' The radius centre offset is computed for every hub type and uses the
                        ' same height formula and facing overrides as the spoke offset.
                        TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset

                        Select Case oGlass.GlassFacing
                            Case FacingTypes.RIGHTHAND
                                TempJI.Radius_Center_Point_Offset = window.Width - (DOWidth + DOSpokeWidth)
                                TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset
                            Case FacingTypes.LEFTHAND
                                TempJI.Radius_Center_Point_Offset = DOWidth - window.StartX
                                TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset
                        End Select

                    ' The lower-rectangle group uses offsets derived from bar width rather than
                    ' the DO measurements.
                    Case WindowTypes.RADIUSTOP, WindowTypes.CIRCLETOP, WindowTypes.DOMETRAPEZOID, WindowTypes.SEMIOCTAGONTRAPEZOID, WindowTypes.SEMICIRCLETRAPEZOID, WindowTypes.STILTCIRCLETOP, WindowTypes.QUATREFOILTRAPEZOID

                        'Set the Spoke Width
                        Select Case TempHT
                            ' For example, a bar width of 0.75 gives 0.375 - 0.25 = 0.125 for a
                            ' closed hub and 0.375 for an open hub. Other hub types leave SPO as
                            ' it was.
                            Case SunburstBasePattern.HubTypes.ClosedHub
                                ' JBCMP-1906 - Fix for defect
                                TempJI.SPO = CSng((BarWidth / 2) - 0.25)
                            Case SunburstBasePattern.HubTypes.OpenHub
                                TempJI.SPO = BarWidth / 2
                        End Select

                        ' Only SPOx is moved for handed glass here; SPO keeps the value derived
                        ' from bar width.
                        Select Case oGlass.GlassFacing
                            Case FacingTypes.RIGHTHAND
                                TempJI.SPOx = window.Width - (DOWidth + DOSpokeWidth)
                            Case FacingTypes.LEFTHAND
                                TempJI.SPOx = DOWidth - window.StartX
                        End Select

                        'Radius Bar should not go all the way to corner
                        TempJI.Radius_Center_Point_Offset = CSng((BarWidth / 2) - 0.25)
                        ' The Y offset keeps the bar-width value even when the facing override
                        ' below changes the X offset.
                        TempJI.Radius_Center_Point_Offset_Y = CSng((BarWidth / 2) - 0.25)

                        Select Case oGlass.GlassFacing
                            Case FacingTypes.RIGHTHAND
                                TempJI.Radius_Center_Point_Offset = window.Width - (DOWidth + DOSpokeWidth)
                            Case FacingTypes.LEFTHAND
                                TempJI.Radius_Center_Point_Offset = DOWidth - window.StartX
                        End Select
                End Select



            ' GAI 10 also treats internal spacers as present unless the current answer's back-end
            ' name is "None". A missing question or answer counts as present.
            Case 10
                ' Get Internal spacer. Considered ON, we hide the split on radius when internal spacers is none
                ' Otherwise, the spoke width will constantly change based on whether a spacer is being used
                ' TT 25839 The question of "Internal Spacers" does not apply to  All Custom patterns
                ' set IS to none, so bar 'spacer' field will be .25 off in the params form when no internal spacer

                Dim bIS As Boolean = True
                oQ = Grilleapp.Questions("Internal Spacers")
                If Not oQ Is Nothing AndAlso Not oQ.CurrentAnswer Is Nothing Then              'PMP-5483
                    Select Case oQ.CurrentAnswer.BackendName
                        Case "None"
                            bIS = False
                    End Select
                End If

                Select Case CustomGlassShape
                    ' In this arch-only group, a no-hub glass subtracts 0.25 when spacers are
                    ' present. A closed hub switches to radius joinery, and every other hub uses
                    ' the plain height or width formula.
                    Case WindowTypes.ROUNDTOP, WindowTypes.DOUBLERADIUS, WindowTypes.ARCHTOP, WindowTypes.STILTED, WindowTypes.FOURCENTERED, WindowTypes.STILTEDCIRCLE, WindowTypes.QUATREFOIL

                        Select Case TempHT
                            Case SunburstBasePattern.HubTypes.NoHub
                                ' For example, DOHeight 20, StartY 2 and an RPO of 6 give 11.75
                                ' with spacers and 12 without. A semi-octagon trapezoid glass gets
                                ' -0.25 or 0 instead.
                                If bIS Then
                                    ' Set Spoke Offset
                                    TempJI.SPO = DOHeight - window.StartY - RadiusBarOffset - 0.25       'PMP-5483 
                                    TempJI.SPOx = TempJI.SPO

                                    Select Case oGlass.GlassFacing
                                        Case FacingTypes.RIGHTHAND
                                            TempJI.SPO = window.Width - (DOWidth + DOSpokeWidth) - 0.25         'PMP-5483 
                                            TempJI.SPOx = TempJI.SPO
                                        Case FacingTypes.LEFTHAND
                                            TempJI.SPO = DOWidth - window.StartX - 0.25                        'PMP-5483 
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                    'JBCMP-5400 Code added to handle angle where spokes are in the same position
                                    Select Case oGlass.GlassShape
                                        Case WindowTypes.SEMIOCTAGONTRAPEZOID
                                            TempJI.SPO = -0.25
                                            TempJI.SPOx = TempJI.SPO
                                    End Select      'JBCMP-5400
                                Else
                                    ' Set Spoke Offset
                                    TempJI.SPO = DOHeight - window.StartY - RadiusBarOffset
                                    TempJI.SPOx = TempJI.SPO

                                    Select Case oGlass.GlassFacing
                                        Case FacingTypes.RIGHTHAND
                                            TempJI.SPO = window.Width - (DOWidth + DOSpokeWidth)
                                            TempJI.SPOx = TempJI.SPO
                                        Case FacingTypes.LEFTHAND
                                            TempJI.SPO = DOWidth - window.StartX
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                    Select Case oGlass.GlassShape
                                        ' JBCMP-5400 Code added to handle angle where spokes are in the same position
                                        Case WindowTypes.SEMIOCTAGONTRAPEZOID
                                            TempJI.SPO = 0
                                            TempJI.SPOx = TempJI.SPO

                                    End Select
                                End If

                            Case SunburstBasePattern.HubTypes.ClosedHub
                                ' In this group a closed hub leaves SPO at its incoming value
                                ' unless the 3-spoke override below applies.
                                TempJI.SpokeJoinery = SpokeJoinery.JOIN_TO_RADIUS

                                ' PMP-1210
                                TempJI.APO = 0.140625
                                ' APO and APOx are set to the same fixed value for every closed
                                ' hub under GAI 10, in both shape groups.
                                TempJI.APOx = 0.140625

                                Select Case CustomGlassShape
                                    ' Only a ROUNDTOP effective shape has the closed-hub type and
                                    ' joinery overrides below.
                                    Case WindowTypes.ROUNDTOP

                                        Select Case CurrentSpokeValue
                                            Case 3, 5
                                                Select Case BarWidth
                                                    ' This is an exact Single match, so it takes effect
                                                    ' only when the grille's bar thickness is stored as
                                                    ' exactly 0.625.
                                                    Case 0.625F
                                                        Dim oQuestion As Question
                                                        Dim dblBarColor As String
                                                        dblBarColor = ""
                                                        oQuestion = Me.window.QuestionGroups.FindQuestion("Grids in Airspace Bar Color")
                                                        If Not oQuestion Is Nothing Then
                                                            If Not oQuestion.CurrentAnswer Is Nothing Then
                                                                dblBarColor = oQuestion.CurrentAnswer.BackendName
                                                            End If
                                                        End If
                                                        Select Case dblBarColor
                                                            ' Only these four back-end colour names select the
                                                            ' _62_5 closed-hub type. Any other colour, or a
                                                            ' missing question, keeps the existing type.
                                                            Case "White", "Beige", "Sand", "Rustic"
                                                                TempJI.ClosedHubType = SunburstBasePattern.ClosedHubTypes._62_5
                                                        End Select
                                                End Select
                                        End Select

                                        Select Case CurrentSpokeValue
                                            Case 3
                                                Select Case BarWidth
                                                    ' With 3 spokes and one of these bar widths, joinery
                                                    ' goes back to JOIN_TO_GRILLE and the height-based
                                                    ' spoke offset is used. Facing is not applied, and
                                                    ' SEMIOCTAGONTRAPEZOID gets no zeroing in this
                                                    ' branch.
                                                    Case 0.709F, 0.984F
                                                        TempJI.SpokeJoinery = SpokeJoinery.JOIN_TO_GRILLE
                                                        ' Set Spoke Offset
                                                        TempJI.SPO = DOHeight - window.StartY - RadiusBarOffset
                                                        TempJI.SPOx = TempJI.SPO
                                                End Select

                                        End Select
                                End Select

                            ' Covers open, split, solid split and small open hubs.
                            Case Else
                                ' Set Spoke Offset
                                TempJI.SPO = DOHeight - window.StartY - RadiusBarOffset

                                ' Zeroing before the copy to SPOx keeps both fields at 0 for
                                ' centred glass. The second zeroing after the facing overrides
                                ' does the same for handed glass.
                                Select Case oGlass.GlassShape
                                    ' JBCMP-5400 Code added to handle angle where spokes are in the same position
                                    Case WindowTypes.SEMIOCTAGONTRAPEZOID
                                        TempJI.SPO = 0                                      'JBCMP-5400
                                End Select

                                TempJI.SPOx = TempJI.SPO

                                Select Case oGlass.GlassFacing
                                    Case FacingTypes.RIGHTHAND
                                        TempJI.SPO = window.Width - (DOWidth + DOSpokeWidth)
                                        TempJI.SPOx = TempJI.SPO
                                    Case FacingTypes.LEFTHAND
                                        TempJI.SPO = DOWidth - window.StartX
                                        TempJI.SPOx = TempJI.SPO
                                End Select

                                Select Case oGlass.GlassShape
                                    ' JBCMP-5400 Code added to handle angle where spokes are in the same position
                                    Case WindowTypes.SEMIOCTAGONTRAPEZOID
                                        TempJI.SPO = 0                                      'JBCMP-5400
                                        TempJI.SPOx = TempJI.SPO
                                End Select
                        End Select

                        ' Set Radius OffSet
                        TempJI.Radius_Center_Point_Offset = DOHeight - window.StartY - RadiusBarOffset
                        ' The radius offset is applied for every hub type in this group, including
                        ' closed hubs whose spoke offset was left unchanged.
                        TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset

                        Select Case oGlass.GlassFacing
                            Case FacingTypes.RIGHTHAND
                                TempJI.Radius_Center_Point_Offset = window.Width - (DOWidth + DOSpokeWidth)
                                TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset
                            Case FacingTypes.LEFTHAND
                                TempJI.Radius_Center_Point_Offset = DOWidth - window.StartX
                                TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset
                        End Select

                    ' This lower-rectangle group under GAI 10 sets SPO from bar width and leaves
                    ' SPOx unchanged, except in the closed-hub 3-spoke override.
                    Case WindowTypes.RADIUSTOP, WindowTypes.CIRCLETOP, WindowTypes.DOMETRAPEZOID, WindowTypes.SEMIOCTAGONTRAPEZOID, WindowTypes.SEMICIRCLETRAPEZOID, WindowTypes.STILTCIRCLETOP, WindowTypes.QUATREFOILTRAPEZOID

                        Select Case TempHT
                            Case SunburstBasePattern.HubTypes.NoHub
                                ' For example, a bar width of 0.75 gives 0.125 with spacers and
                                ' 0.375 without.
                                If bIS = True Then
                                    TempJI.SPO = CSng(BarWidth / 2 - 0.25)
                                Else
                                    TempJI.SPO = BarWidth / 2
                                End If

                            Case SunburstBasePattern.HubTypes.ClosedHub
                                ' As in the arch group, a closed hub switches to radius joinery
                                ' and sets APO. SPO keeps its incoming value unless the override
                                ' below fires.
                                TempJI.SpokeJoinery = SpokeJoinery.JOIN_TO_RADIUS

                                ' PMP-1210
                                TempJI.APO = 0.140625
                                TempJI.APOx = 0.140625

                                Select Case CurrentSpokeValue
                                    Case 3, 5
                                        Select Case BarWidth
                                            Case 0.625F
                                                Dim oQuestion As Question
                                                Dim strBarColor As String
                                                strBarColor = ""
                                                oQuestion = Me.window.QuestionGroups.FindQuestion("Grids in Airspace Bar Color")
                                                If Not oQuestion Is Nothing Then
                                                    If Not oQuestion.CurrentAnswer Is Nothing Then
                                                        strBarColor = oQuestion.CurrentAnswer.BackendName
                                                    End If
                                                End If
                                                Select Case strBarColor
                                                    Case "White", "Beige", "Sand", "Rustic"
                                                        TempJI.ClosedHubType = SunburstBasePattern.ClosedHubTypes._62_5
                                                End Select
                                        End Select
                                End Select

                                Select Case CurrentSpokeValue
                                    Case 3
                                        Select Case BarWidth
                                            Case 0.709F, 0.984F
                                                Dim IsSpokeAngle As Boolean
                                                IsSpokeAngle = False
                                                ' SpokeAngleType was already set by
                                                ' SetJoineryTypeForPattern and StandardSpokeAngles.
                                                ' A shape switched to SPRING_SPLIT, or given
                                                ' standard angles, therefore keeps radius joinery
                                                ' here.
                                                Select Case TempJI.SpokeAngleType
                                                    Case SpokeAngleType.SPOKE_ANGLE
                                                        IsSpokeAngle = True
                                                End Select
                                                If IsSpokeAngle Then
                                                    TempJI.SpokeJoinery = SpokeJoinery.JOIN_TO_GRILLE
                                                    TempJI.SPO = BarWidth / 2
                                                    TempJI.SPOx = TempJI.SPO
                                                End If
                                        End Select
                                End Select

                            Case Else
                                ' Open and other hub types use half the bar width with no spacer
                                ' adjustment.
                                TempJI.SPO = BarWidth / 2
                        End Select

                        'Radius Bar should not go all the way to corner
                        TempJI.Radius_Center_Point_Offset = BarWidth / 2
                        ' For handed glass, only the X radius offset is replaced; the Y offset
                        ' stays at half the bar width.
                        TempJI.Radius_Center_Point_Offset_Y = BarWidth / 2

                        Select Case oGlass.GlassFacing
                            Case FacingTypes.RIGHTHAND
                                TempJI.Radius_Center_Point_Offset = window.Width - (DOWidth + DOSpokeWidth)
                            Case FacingTypes.LEFTHAND
                                TempJI.Radius_Center_Point_Offset = DOWidth - window.StartX
                        End Select

                End Select

            ' GAI 15 uses the same spacer test as GAI 10, but it never changes the joinery type or
            ' APO.
            Case 15
                ' Get Internal spacer. Considered ON, we hide the split on radius when internal spacers is none
                ' Otherwise, the spoke width will constantly change based on whether a spacer is being used
                Dim bIS1 As Boolean = True
                oQ = Grilleapp.Questions("Internal Spacers")
                If Not oQ Is Nothing AndAlso Not oQ.CurrentAnswer Is Nothing Then
                    Select Case oQ.CurrentAnswer.BackendName
                        Case "None"
                            bIS1 = False
                    End Select
                End If

                Select Case CustomGlassShape

                    Case WindowTypes.ROUNDTOP, WindowTypes.DOUBLERADIUS, WindowTypes.ARCHTOP, WindowTypes.STILTED, WindowTypes.FOURCENTERED, WindowTypes.STILTEDCIRCLE, WindowTypes.QUATREFOIL
                        Select Case TempHT
                            Case SunburstBasePattern.HubTypes.NoHub
                                If bIS1 = True Then
                                    ' Set Spoke Offset
                                    TempJI.SPO = DOHeight - window.StartY - RadiusBarOffset - 0.25
                                    TempJI.SPOx = TempJI.SPO

                                    Select Case oGlass.GlassFacing
                                        Case FacingTypes.RIGHTHAND
                                            TempJI.SPO = window.Width - (DOWidth + DOSpokeWidth) - 0.25
                                            TempJI.SPOx = TempJI.SPO
                                        Case FacingTypes.LEFTHAND
                                            TempJI.SPO = DOWidth - window.StartX - 0.25
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                    Select Case oGlass.GlassShape
                                        ' JBCMP-5400 Code added to handle angle where spokes are in the same position
                                        Case WindowTypes.SEMIOCTAGONTRAPEZOID
                                            TempJI.SPO = -0.25                              'JBCMP-5400
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                Else
                                    ' Set Spoke Offset
                                    TempJI.SPO = DOHeight - window.StartY - RadiusBarOffset
                                    TempJI.SPOx = TempJI.SPO

                                    Select Case oGlass.GlassFacing
                                        Case FacingTypes.RIGHTHAND
                                            TempJI.SPO = window.Width - (DOWidth + DOSpokeWidth)
                                            TempJI.SPOx = TempJI.SPO
                                        Case FacingTypes.LEFTHAND
                                            TempJI.SPO = DOWidth - window.StartX
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                    Select Case oGlass.GlassShape
                                        ' JBCMP-5400 Code added to handle angle where spokes are in the same position
                                        Case WindowTypes.SEMIOCTAGONTRAPEZOID
                                            TempJI.SPO = 0                                      'JBCMP-5400
                                            TempJI.SPOx = TempJI.SPO

                                    End Select
                                End If


                            ' In this branch a closed hub is handled like NoHub when spacers are
                            ' present, including the 0.25 reduction and the facing overrides.
                            Case SunburstBasePattern.HubTypes.ClosedHub
                                If bIS1 = True Then
                                    ' Set Spoke Offset
                                    TempJI.SPO = DOHeight - window.StartY - RadiusBarOffset - 0.25
                                    TempJI.SPOx = TempJI.SPO

                                    Select Case oGlass.GlassFacing
                                        Case FacingTypes.RIGHTHAND
                                            TempJI.SPO = window.Width - (DOWidth + DOSpokeWidth) - 0.25
                                            TempJI.SPOx = TempJI.SPO
                                        Case FacingTypes.LEFTHAND
                                            TempJI.SPO = DOWidth - window.StartX - 0.25
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                    Select Case oGlass.GlassShape
                                        ' JBCMP-5400 Code added to handle angle where spokes are in the same position
                                        Case WindowTypes.SEMIOCTAGONTRAPEZOID
                                            TempJI.SPO = -0.25                                      'JBCMP-5400
                                            TempJI.SPOx = TempJI.SPO

                                    End Select
                                Else
                                    ' Set Spoke Offset
                                    TempJI.SPO = DOHeight - window.StartY - RadiusBarOffset
                                    TempJI.SPOx = TempJI.SPO

                                    ' Without spacers, a closed hub keeps the height-based offset
                                    ' even for handed glass, because this branch applies no facing
                                    ' override.
                                    Select Case oGlass.GlassShape
                                        ' JBCMP-5400 Code added to handle angle where spokes are in the same position
                                        Case WindowTypes.SEMIOCTAGONTRAPEZOID
                                            TempJI.SPO = 0                                      'JBCMP-5400
                                            TempJI.SPOx = TempJI.SPO

                                    End Select
                                End If

                            Case Else
                                ' Set Spoke Offset
                                TempJI.SPO = DOHeight - window.StartY - RadiusBarOffset
                                TempJI.SPOx = TempJI.SPO

                                Select Case oGlass.GlassFacing
                                    Case FacingTypes.RIGHTHAND
                                        TempJI.SPO = window.Width - (DOWidth + DOSpokeWidth)
                                        TempJI.SPOx = TempJI.SPO
                                    Case FacingTypes.LEFTHAND
                                        TempJI.SPO = DOWidth - window.StartX
                                        TempJI.SPOx = TempJI.SPO
                                End Select
                                Select Case oGlass.GlassShape
                                    ' JBCMP-5400 Code added to handle angle where spokes are in the same position
                                    Case WindowTypes.SEMIOCTAGONTRAPEZOID
                                        TempJI.SPO = 0                                      'JBCMP-5400
                                        TempJI.SPOx = TempJI.SPO

                                End Select

                        End Select

                        ' Set Radius OffSet
                        TempJI.Radius_Center_Point_Offset = DOHeight - window.StartY - RadiusBarOffset
                        TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset

                        Select Case oGlass.GlassFacing
                            Case FacingTypes.RIGHTHAND
                                TempJI.Radius_Center_Point_Offset = window.Width - (DOWidth + DOSpokeWidth)
                                TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset
                            Case FacingTypes.LEFTHAND
                                TempJI.Radius_Center_Point_Offset = DOWidth - window.StartX
                                TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset
                        End Select

                    ' In this group, no-hub and closed-hub glass subtract 0.25 from half the bar
                    ' width when spacers are present, and every other hub uses half the bar width.
                    Case WindowTypes.RADIUSTOP, WindowTypes.CIRCLETOP, WindowTypes.DOMETRAPEZOID, WindowTypes.SEMIOCTAGONTRAPEZOID, WindowTypes.SEMICIRCLETRAPEZOID, WindowTypes.STILTCIRCLETOP, WindowTypes.QUATREFOILTRAPEZOID
                        Select Case TempHT
                            Case SunburstBasePattern.HubTypes.NoHub
                                If bIS1 = True Then
                                    TempJI.SPO = CSng(BarWidth / 2 - 0.25)
                                Else
                                    TempJI.SPO = BarWidth / 2
                                End If
                            Case SunburstBasePattern.HubTypes.ClosedHub
                                If bIS1 = True Then
                                    TempJI.SPO = CSng(BarWidth / 2 - 0.25)
                                Else
                                    TempJI.SPO = BarWidth / 2
                                End If
                            Case Else
                                TempJI.SPO = BarWidth / 2
                        End Select
                        'Radius Bar should not go all the way to corner
                        TempJI.Radius_Center_Point_Offset = BarWidth / 2
                        TempJI.Radius_Center_Point_Offset_Y = BarWidth / 2

                        Select Case oGlass.GlassFacing
                            Case FacingTypes.RIGHTHAND
                                TempJI.Radius_Center_Point_Offset = window.Width - (DOWidth + DOSpokeWidth)
                            Case FacingTypes.LEFTHAND
                                TempJI.Radius_Center_Point_Offset = DOWidth - window.StartX
                        End Select
                End Select

            ' GAI 20 ignores hub type and spacers. Arch-only shapes use the plain height or width
            ' formula, and lower-rectangle shapes set only the radius offset.
            Case 20
                Select Case CustomGlassShape
                    Case WindowTypes.ROUNDTOP, WindowTypes.DOUBLERADIUS, WindowTypes.ARCHTOP, WindowTypes.STILTED, WindowTypes.FOURCENTERED, WindowTypes.STILTEDCIRCLE, WindowTypes.QUATREFOIL
                        Select Case TempHT
                            Case Else
                                ' Set Spoke Offset
                                TempJI.SPO = DOHeight - window.StartY - RadiusBarOffset
                                TempJI.SPOx = TempJI.SPO

                                Select Case oGlass.GlassFacing
                                    Case FacingTypes.RIGHTHAND
                                        TempJI.SPO = window.Width - (DOWidth + DOSpokeWidth)
                                        TempJI.SPOx = TempJI.SPO
                                    Case FacingTypes.LEFTHAND
                                        TempJI.SPO = DOWidth - window.StartX
                                        TempJI.SPOx = TempJI.SPO
                                End Select
                                Select Case oGlass.GlassShape
                                    ' JBCMP-5400 Code added to handle angle where spokes are in the same position
                                    Case WindowTypes.SEMIOCTAGONTRAPEZOID
                                        TempJI.SPO = 0                                      'JBCMP-5400
                                        TempJI.SPOx = TempJI.SPO
                                End Select
                        End Select

                        ' Set Radius OffSet
                        TempJI.Radius_Center_Point_Offset = DOHeight - window.StartY - RadiusBarOffset
                        TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset

                        ' Unlike the other GAI branches, the handed override here updates only the
                        ' X radius offset, so Y keeps the height-based value.
                        Select Case oGlass.GlassFacing
                            Case FacingTypes.RIGHTHAND
                                TempJI.Radius_Center_Point_Offset = window.Width - (DOWidth + DOSpokeWidth)
                            Case FacingTypes.LEFTHAND
                                TempJI.Radius_Center_Point_Offset = DOWidth - window.StartX
                        End Select

                    ' SPO and SPOx are not set in this group, so they keep their incoming values.
                    Case WindowTypes.RADIUSTOP, WindowTypes.CIRCLETOP, WindowTypes.DOMETRAPEZOID, WindowTypes.SEMIOCTAGONTRAPEZOID, WindowTypes.SEMICIRCLETRAPEZOID, WindowTypes.STILTCIRCLETOP, WindowTypes.QUATREFOILTRAPEZOID
                        'Radius Bar should not go all the way to corner
                        TempJI.Radius_Center_Point_Offset = BarWidth / 2
                        TempJI.Radius_Center_Point_Offset_Y = BarWidth / 2

                        Select Case oGlass.GlassFacing
                            Case FacingTypes.RIGHTHAND
                                TempJI.Radius_Center_Point_Offset = window.Width - (DOWidth + DOSpokeWidth)
                            Case FacingTypes.LEFTHAND
                                TempJI.Radius_Center_Point_Offset = DOWidth - window.StartX
                        End Select
                End Select
        End Select

        'Lightspeed offset adjustment code
        Select Case CustomGlassShape
            ' Applied after every GAI branch, but only when the effective shape is still one of
            ' these three. Glass remapped by a "No" answer therefore skips it.
            Case WindowTypes.CIRCLETOP, WindowTypes.SEMIOCTAGONTRAPEZOID, WindowTypes.STILTCIRCLETOP
                TempJI.SPOx -= TempJI.LightSpeedWidthOffset
        End Select

    End Sub

    ''' <summary>
    ''' Looks up standard spoke angles for the shape and spoke count, mirrors them for right-hand
    ''' glass, and stores them as static angles. SpokeAngleType becomes STATIC_SPLIT only when at
    ''' least one angle is found.
    ''' </summary>
    Private Sub StandardSpokeAngles(ByVal oGlass As Glass, ByVal window As AWindow, ByRef TempJI As GrillePattern.SunburstBasePattern.JoineryInfoSunburst)
        Dim Shape As WindowTypes
        Dim NumSpokes As Integer
        Dim Angles As List(Of Double)

        ' Starts from the remapped shape so that a lower-rectangle glass answered "No" uses the
        ' arch-only angle table.
        Shape = GetFENMEROGlassShape(oGlass, window)

        Angles = New List(Of Double)()

        Dim oQuestion As Question
        oQuestion = oGlass.Questions("Number of Spokes")
        If Not oQuestion Is Nothing Then
            If Not oQuestion.CurrentAnswer Is Nothing Then
                ' NumSpokes stays 0 when there is no current answer, so the lookup key becomes "0
                ' Spokes".
                NumSpokes = CInt(oQuestion.CurrentAnswer.FloatValue)
            End If
        End If

        Dim s As String
        Dim Angle As Single

        ' A RADIUSTOP glass uses its own shape even when "No" made GetFENMEROGlassShape return
        ' ROUNDTOP.
        If oGlass.GlassShape = WindowTypes.RADIUSTOP Then
            ' Only RADIUSTOP overrides the remap; other remapped shapes keep their arch-only
            ' counterpart.
            Shape = oGlass.GlassShape
        End If

        s = LookupStandardSpokeAngles(NumSpokes, window, oGlass, Shape)

        If Len(s) > 0 Then
            Dim X As String
            Dim Temps() As String

            ' The lookup string is "::"-separated. For example, "40::90::140" yields 40, 90 and
            ' 140, and empty or non-numeric pieces are skipped.
            Temps = Split(s, "::")
            For Each X In Temps
                If Len(X) > 0 Then
                    If IsNumeric(X) Then
                        Angle = CSng(X)
                        Select Case oGlass.GlassFacing
                            Case FacingTypes.RIGHTHAND
                                ' Right-hand glass mirrors each angle about the vertical, so 40,
                                ' 90, 140 becomes 140, 90, 40 in the same order.
                                Angle = 180 - Angle
                        End Select
                        Angles.Add(Angle)
                    End If
                End If
            Next
        End If

        ReDim TempJI.StaticSpokeAngles(NumSpokes)

        ' The array from the list replaces the ReDim'd array, so its length is the number of
        ' parsed angles rather than NumSpokes.
        TempJI.StaticSpokeAngles = Angles.ToArray()

        ' With no angles found, SpokeAngleType keeps the SPOKE_ANGLE or SPRING_SPLIT value set
        ' earlier.
        If TempJI.StaticSpokeAngles.Length() > 0 Then
            TempJI.SpokeAngleType = SpokeAngleType.STATIC_SPLIT
        End If
    End Sub
    ''' <summary>
    ''' Reads the standard angle string from the window's data access, keyed by category, spoke
    ''' count, shape name and version id. It returns an empty string when nothing is found.
    ''' </summary>
    Private Function LookupStandardSpokeAngles(ByVal NumSpokes As Integer,
                                                ByVal Currentwindow As AWindow,
                                                ByVal CurrentGlass As Glass,
                                                ByVal oGlassShape As WindowTypes) As String

        'Set the text to search for in the datatable
        Const CATEGORY As String = "StandardSpokeAngles"

        Dim CATEGORYITEM As String
        ' For example, 3 spokes gives the category item "3 Spokes".
        CATEGORYITEM = CStr(NumSpokes) & " Spokes"

        Dim ShapeAttribute As String
        ' Enum ToString yields the member name, so a ROUNDTOP shape looks up the attribute
        ' "ROUNDTOP".
        ShapeAttribute = oGlassShape.ToString

        Dim VERSIONID As String
        ' The version id is a fixed string passed straight to LookupAttribute.
        VERSIONID = "251"


        Dim SpokeAngles As String = ""
        If Not Currentwindow Is Nothing Then
            ' The null check is on the Currentwindow parameter, but the lookup goes through the
            ' inherited Me.window.
            SpokeAngles = Me.window.DataAccess.LookupAttribute(CATEGORY, CATEGORYITEM, ShapeAttribute, VERSIONID)
        End If

        'If the window is a roundtop and the glass width >= 44.3125 and the answer is 40/90/140 then return 45/90/135
        If Currentwindow.Shape = WindowTypes.ROUNDTOP And CurrentGlass.Width >= 44.3125 And SpokeAngles = "40::90::140" Then
            SpokeAngles = "45::90::135"
        End If

        'Return the spoke angle from the datatable
        If Len(SpokeAngles) > 0 Then
            Return SpokeAngles
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Returns the radius-bar placement offset. A RADIUSBARPLACEMENTOFFSET dimension is used first.
    ''' Failing that, round-top and double-radius windows fall back to the DLO dimension. The result
    ''' is 0 when neither applies.
    ''' </summary>
    Private Function GetRPO() As Single
        ' PMP-7180
        If Not window.Dimensions.FindByType(MeasurementTypes.RADIUSBARPLACEMENTOFFSET) Is Nothing Then
            ' The explicit placement-offset dimension wins over the DLO fallback for every window
            ' type except ROUNDTOP, which is recalculated below.
            GetRPO = window.Dimensions.FindByType(MeasurementTypes.RADIUSBARPLACEMENTOFFSET).Value

        ElseIf window.WindowType = WindowTypes.ROUNDTOP Or window.WindowType = WindowTypes.DOUBLERADIUS Then
            ' The DLO fallback is used only when no placement-offset dimension exists and the
            ' window is ROUNDTOP or DOUBLERADIUS.
            If Not window.Dimensions.FindByType(MeasurementTypes.DLO) Is Nothing Then
                GetRPO = window.Dimensions.FindByType(MeasurementTypes.DLO).Value
            End If
        End If

        If window.WindowType = WindowTypes.ROUNDTOP Then
            ' This overrides both lookups for round-top windows. For example, Height 30 and Width
            ' 48 give 30 - 24 = 6.
            GetRPO = window.Height - (window.Width / 2)
        End If

    End Function

End Class
