' Provides shared Sunburst pattern behavior on top of PatternLibrary: typed accessors that narrow
' the base joinery and standards lookups to their Sunburst types, and a question-change handler.
' The handler first lets the base class process the change. When the change came from the first
' glass, it copies the division type and counts to the other glasses. Finally it derives dependent
' answers, such as the radius bar count, the Hub Type lock and the solid hub height, on the glass
' that holds the question.
#Region "Option Statements"

Option Strict On
Option Explicit On 
Option Compare Binary

#End Region

#Region "Imports Statements"

Imports System
Imports System.Math
Imports CommonGlassPattern
Imports ZALDETIA.Patterns.Common
Imports ZALDETIA.Patterns.CommonGlass
Imports ZALDETIA.Patterns.Common.PanUtilities
Imports ZALDETIA.Patterns.Diamond
Imports ZALDETIA.Patterns.Common.Exceptions


#End Region

Partial Public MustInherit Class SunburstBasePattern
    Inherits PatternLibrary

#Region "Events Code"

#End Region

#Region "Pattern Definitions Code"

#End Region


#Region "Specify Hub Var Code"

    'Our own variable to determine whether or not to recall the values entered
    'for the center window size.

    Public RecallValidateSpecifyOptions As Boolean = False

#End Region

#Region "Standards Static Variables Code"
#End Region

#Region "Get Standards Code"

    'Returns the Joinery Object
    Protected Function GetJoineryTypeForPatternSunburst(ByVal SourceGlass As Glass) As JoineryInfoSunburst
        ' TryCast yields Nothing instead of throwing when the base lookup returns an object that
        ' is not a JoineryInfoSunburst, so callers can receive Nothing.
        Return TryCast(GetJoineryTypeForPattern(SourceGlass), JoineryInfoSunburst)
    End Function

    'Returns the Standards Properties
    Protected Function GetStandardPatternPropertiesSunburst(ByVal SourceGlass As Glass) As StandardsPropertiesSunburst
        ' As with the joinery accessor, a standards object of any other type comes back as
        ' Nothing.
        Return TryCast(GetStandardPatternProperties(SourceGlass), StandardsPropertiesSunburst)
    End Function

#End Region

#Region "Initialize For Pattern Code"

    'Called once per Grille pattern after the questions (after this method is called, the framework will read 
    'the Dependencies.txt file and setup all the question relationships)
    Public Overrides Sub InitializeForPattern()
        MyBase.InitializeForPattern()
    End Sub

#End Region

#Region "Question Change Logic Code"

    Public Overrides Sub QuestionChangeLogicForPattern(ByVal ChangedQuestion As Question, ByVal OrigQuestion As Question)
        Dim J As Glass = Nothing
        Dim joinery As JoineryInfoSunburst
        Dim CGlass As Glass = Nothing
        Dim CQuestion As Question = Nothing
        Dim FirstTimeEach As Boolean
        Dim WindowNumberTotal As Integer

        ' The question is passed over to be changed to all of the glasses in the grille pattern.
        MyBase.QuestionChangeLogicForPattern(ChangedQuestion, OrigQuestion)

        joinery = Nothing

        CGlass = Nothing
        CQuestion = Nothing

        ' FirstTimeEach stays True only when the first glass in the collection holds this exact
        ' question instance, compared by reference; a match on a later glass, or no match at all,
        ' leaves it False.
        FirstTimeEach = True

        'To find the correct glass (top or base glass) to assign the question data
        For Each CGlass In glass
            If CGlass.Questions(ChangedQuestion.BackendName) Is ChangedQuestion Then
                Exit For
            Else
                FirstTimeEach = False
            End If
        Next CGlass

        'We Need to Distribute the answers of the Combination Patterns to all the glasses
        If FirstTimeEach Then
            ' Only these three questions are propagated. FirstTimeEach doubles as a
            ' first-iteration flag so the loop skips the source glass and copies the answer, by
            ' its backend name, to each other glass.
            Select Case ChangedQuestion.BackendName
                Case "Grille Division Type", "Number Wide", "Number High"
                    For Each CGlass In Me.glass
                        If Not FirstTimeEach Then
                            CQuestion = CGlass.Questions(ChangedQuestion.BackendName)
                            ' An unlocked copy always takes the new answer; a locked copy is
                            ' overwritten only for Grille Division Type with an answer other than
                            ' None, so locks still hold for the counts and for a None division.
                            If Not CQuestion.Locked Then
                                CQuestion.SetCurrentAnswerAndAnsweredBy(CQuestion.Answers(ChangedQuestion.CurrentAnswer.BackendName), AnsweredBy.ByPattern)
                            ElseIf ChangedQuestion.BackendName = "Grille Division Type" AndAlso ChangedQuestion.CurrentAnswer.BackendName <> "None" Then
                                CQuestion.SetCurrentAnswerAndAnsweredBy(CQuestion.Answers(ChangedQuestion.CurrentAnswer.BackendName), AnsweredBy.ByPattern)
                            End If
                        End If
                        FirstTimeEach = False
                    Next CGlass
            End Select
        End If

        ' The dependent rules below run on the glass FindQuestionOnGlass returns; when it returns
        ' Nothing, none of them run.
        J = FindQuestionOnGlass(ChangedQuestion, glass)
        If J IsNot Nothing Then

            joinery = GetJoineryTypeForPatternSunburst(J)


            ' Both sides are upper-cased, so backend names match regardless of case.
            Select Case UCase(ChangedQuestion.BackendName)

                Case UCase("Rectangle Shape Type")
                    ' InStr is case-sensitive here under Option Compare Binary, so only the exact
                    ' substring Extended forces Lower Rectangle Pattern to Yes.
                    If InStr(ChangedQuestion.CurrentStringValue, "Extended") > 0 Then
                        J.Questions("Lower Rectangle Pattern").SetCurrentAnswerAndAnsweredBy(J.Questions("Lower Rectangle Pattern").Answers("Yes"), AnsweredBy.ByPattern)
                    End If

                Case UCase("Number Wide")
                    If J.Questions("Lower Rectangle Pattern").Visible Or J.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                        WindowNumberTotal = 0
                        WindowNumberTotal = CInt(J.Questions("Number Wide").CurrentFloatValue)
                        ' A rabbet-inside reference counts one more opening than the entered
                        ' Number Wide.
                        If joinery.WideHighReference = WideHighReference.RabbetInside Then WindowNumberTotal += 1
                        ' Here we are verifying the glass is not a straight sided shape
                        If J.Questions("Number Of Radius Bars").CurrentFloatValue <> 0 Then
                            Select Case J.GlassShape
                                Case WindowTypes.eleven_HalfCircle, WindowTypes.ellipse_90_Degree, WindowTypes.ellipse_180_Degree, _
                                WindowTypes.ellipse_90_Degree_Octagonal, WindowTypes.ellipse_180_Degree_Octagonal
                                    ' For these curved shapes the bar count is about half the
                                    ' openings: an even total drops one (6 gives 2 bars), an odd
                                    ' total gives (total - 1) / 2 (7 gives 3), and the number is
                                    ' turned into text to pick the matching answer.
                                    If (WindowNumberTotal / 2) = CInt(WindowNumberTotal / 2) Then
                                        J.Questions("Number Of Radius Bars").SetCurrentAnswerAndAnsweredBy(J.Questions("Number Of Radius Bars").Answers(CStr((WindowNumberTotal / 2 - 1))), AnsweredBy.ByPattern)
                                    Else
                                        J.Questions("Number Of Radius Bars").SetCurrentAnswerAndAnsweredBy(J.Questions("Number Of Radius Bars").Answers(CStr((WindowNumberTotal - 1) / 2)), AnsweredBy.ByPattern)
                                    End If
                                Case Else
                                    ' Other shapes get one bar fewer than the openings, so 6
                                    ' openings give 5 bars.
                                    J.Questions("Number Of Radius Bars").SetCurrentAnswerAndAnsweredBy(J.Questions("Number Of Radius Bars").Answers(CStr(WindowNumberTotal - 1)), AnsweredBy.ByPattern)
                            End Select
                        End If
                    End If

                Case UCase("Number Of Radius Bars")
                    If CInt(J.Questions("Number Of Radius Bars").CurrentFloatValue) > 0 Then
                        ' Hub Type is unlocked once any radius bars exist; this handler does not
                        ' lock it again when the count returns to zero.
                        J.Questions("Hub Type").Locked = False
                    End If

                Case UCase("Solid Hub Specify Width")
                    Dim WidthAnswer As Single
                    Dim HeightAnswer As Single
                    ' The two locals are passed to GetStandardSpecifyHubWidthHeight with height
                    ' before width, and their values afterward set the scale factor below.
                    Call GetStandardSpecifyHubWidthHeight(J, joinery, HeightAnswer, WidthAnswer)
                    ' The height is the entered width scaled by WidthAnswer / HeightAnswer, so a
                    ' width of 4 with WidthAnswer 2 and HeightAnswer 1 gives a height of 8.
                    J.Questions("Solid Hub Specify Height").SetCurrentFloatValueAndAnsweredBy((J.Questions("Solid Hub Specify Width").CurrentFloatValue * WidthAnswer / HeightAnswer), AnsweredBy.ByPattern)

            End Select

        End If

    End Sub

#End Region

End Class
