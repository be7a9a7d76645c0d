' GP1305 is a ladder grille pattern. On setup it puts each glass at a 4-by-4 grid with every
' "Applied" question answered "No". When joinery is set, it chooses a maximum DLO distance from
' the spacer type, bar size and grille application. It then relabels each "Applied" question on
' the glass as a choice between the first and second bar sizes, and switches to a craftsman check
' rail when a second bar size is chosen. Every value read goes through
' GetQuestionCurrentBackEndValue, which first runs ValidateCurrentAnswer2, so reading a question
' can change its current answer.
Imports System.Linq
Imports WeltaRia
Imports System
Imports System.Data.SqlClient
Imports System.Math


Public Class GP1305
    Inherits LadderBasePattern

    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' The base setup runs first, so the 4-by-4 grid and the "No" answers set here override any
    ''' defaults it applies. Any question whose backend name contains "Applied" is affected, not
    ''' only one question.
    ''' </summary>
    Public Overrides Sub InitializeForPattern()
        MyBase.InitializeForPattern()
        For Each oglass As Glass In glass
            oglass.Questions("Number Wide").CurrentAnswer = oglass.Questions("Number Wide").Answers("4")
            oglass.Questions("Number High").CurrentAnswer = oglass.Questions("Number High").Answers("4")
            For Each oq As Question In oglass.Questions
                If oq.BackendName.Contains("Applied") Then
                    For Each oa As Answer In oq.Answers
                        If oa.BackendName = "No" Then oq.CurrentAnswer = oa
                    Next
                End If
            Next
        Next
    End Sub

    Public Overrides Sub SetJoineryTypeForPattern(ByVal SourceWindow As AWindow, ByVal SourceGlass As Glass, ByRef JoineryI As BasePatternLibrary.JoineryInfo)
        MyBase.SetJoineryTypeForPattern(SourceWindow, SourceGlass, JoineryI)
        Dim oQ As WeltaRia.Question
        Dim lDesc As String
        Dim strBarNo As String
        Dim strBarSize As String
        Dim strCusBarNo As String
        Dim dBarSize As Single
        Dim strcusBarSize As String
        Dim strSpacerType As String
        Dim oA As Answer
        Dim JoineryTLadder As LadderBasePattern.JoineryInfoLadder = JoineryI

        ' Each read passes True, so a hidden question yields "" unless its CommonLogicValue is
        ' SkipValidationContinueLogic. An empty result then takes the same branches as "None"
        ' below.
        strBarSize = GetQuestionCurrentBackEndValue(Me.Grilleapp.Questions("Bar Size"), True)
        strBarNo = GetQuestionCurrentBackEndValue(Me.Grilleapp.Questions("Second Bar Size"), True)
        strCusBarNo = GetQuestionCurrentBackEndValue(Me.Grilleapp.Questions("Custom Bar Size"), True)
        strcusBarSize = GetQuestionCurrentBackEndValue(Me.Grilleapp.Questions("Custom Second Bar Size"), True)
        strSpacerType = GetQuestionCurrentBackEndValue(Me.Grilleapp.Questions("Internal Spacers"), True)

        ' A spacer counts as present only when it is neither "None" nor "". For example, a spacer
        ' with bar size 5/8" gives 48, and any other bar size gives 68. With no spacer, the value
        ' is set only when GAI is 10; otherwise MaxDLODistance keeps whatever the base call left.
        If Not (strSpacerType = "None") And (Not strSpacerType = "") Then
            If strBarSize = "5/8""" Then
                JoineryTLadder.MaxDLODistance = 48
            Else
                JoineryTLadder.MaxDLODistance = 68
            End If
        Else
            If Me.Grilleapp.GAI = 10 Then
                If strBarSize.Contains("Profile") Then
                    JoineryTLadder.MaxDLODistance = 68
                Else
                    JoineryTLadder.MaxDLODistance = 48
                End If
            End If
        End If

        With JoineryTLadder
            .CustomSpecifyValid = True
        End With

        For Each oQ In SourceGlass.Questions
            If oQ.BackendName.Contains("Applied") Then
                ' The description is added as a prefix only when the display name does not already
                ' contain it, so repeated calls do not stack it. The "Applied" to "Bar"
                ' replacement follows, so the prefix sits before the renamed text.
                lDesc = GetGlassDescription(SourceGlass, Me.window.glass, Me.window, JoineryI)
                If Not lDesc Is Nothing Then
                    If Not lDesc = "" Then
                        If Not oQ.DisplayName.Contains(lDesc) Then oQ.DisplayName = lDesc + " " + oQ.DisplayName
                    End If
                End If
                oQ.DisplayName = oQ.DisplayName.Replace("Applied", "Bar")
                oQ.Locked = False

                For Each oA In oQ.Answers
                    ' "Yes" shows the second bar size and "No" shows the first. A literal "Custom"
                    ' is swapped for the matching custom size value. Orders 10 and 20 put "No"
                    ' before "Yes". The help image comes from the matching bar-size answer only
                    ' when that question and its answer exist.
                    If oA.BackendName = "Yes" Then
                        oA.DisplayName = strBarNo
                        If oA.DisplayName = "Custom" Then oA.DisplayName = strcusBarSize
                        oA.Order = 20
                        If Not Me.Grilleapp.Questions("Second Bar Size") Is Nothing Then
                            If Not Me.Grilleapp.Questions("Second Bar Size").CurrentAnswer Is Nothing Then oA.HelpImage = Me.Grilleapp.Questions("Second Bar Size").CurrentAnswer.HelpImage
                        End If
                    ElseIf oA.BackendName = "No" Then
                        oA.DisplayName = strBarSize
                        If oA.DisplayName = "Custom" Then oA.DisplayName = strCusBarNo
                        oA.Order = 10
                        If Not Me.Grilleapp.Questions("Bar Size") Is Nothing Then
                            If Not Me.Grilleapp.Questions("Bar Size").CurrentAnswer Is Nothing Then oA.HelpImage = Me.Grilleapp.Questions("Bar Size").CurrentAnswer.HelpImage
                        End If
                    End If
                Next
            End If
        Next

        ' The check rail thickness comes from the second bar size, or from the custom second size
        ' when "Custom" is chosen. Setting all three check-rail fields turns the second bar into a
        ' craftsman check rail.
        If Not (strBarNo = "None") And (Not strBarNo = "") Then
            dBarSize = Me.Grilleapp.Questions("Second Bar Size").CurrentFloatValue
            If strBarNo = "Custom" Then
                dBarSize = Me.Grilleapp.Questions("Custom Second Bar Size").CurrentFloatValue
            End If
            JoineryTLadder.CheckRailSetup = LadderBasePattern.CheckRailSetups.Craftsman
            JoineryTLadder.CraftsmanCheckRailThickness = dBarSize
            JoineryTLadder.CraftsmanCheckRail = True
        End If

    End Sub

    ''' <summary>
    ''' Returns "" when the question is Nothing, or when the visibility check is on and the question
    ''' is hidden without SkipValidationContinueLogic. strStringValue is still filled in those
    ''' hidden cases, because it is assigned before the check.
    ''' </summary>
    Public Function GetQuestionCurrentBackEndValue(ByVal oQ As WeltaRia.Question, Optional ByVal bCheckVisiblity As Boolean = False, Optional ByRef strStringValue As String = "") As String

        If Not oQ Is Nothing Then
            ValidateCurrentAnswer2(oQ)
            strStringValue = oQ.CurrentAnswerBackendName
            If bCheckVisiblity Then
                If oQ.Visible Or oQ.CommonLogicValue = CommonLogicValues.SkipValidationContinueLogic Then
                    Return strStringValue
                End If
            Else
                Return strStringValue
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' If the current answer is hidden, switch to the first visible answer. The current answer is
    ''' matched by reference when one is set, otherwise by string value. If no answer is visible,
    ''' the current answer stays as it was. The loop stops at the first answer that matches.
    ''' </summary>
    Private Sub ValidateCurrentAnswer2(ByVal oQ As WeltaRia.Question)
        For Each oA As Answer In oQ.Answers
            If Not IsNothing(oQ.CurrentAnswer) Then
                If oQ.CurrentAnswer Is oA Then
                    If Not oA.Visible Then
                        For Each oNSA As Answer In oQ.Answers
                            If oNSA.Visible Then
                                oQ.CurrentAnswer = oNSA
                                Exit For
                            End If
                        Next
                        Exit For
                    Else
                        Exit For
                    End If
                End If
            End If
            ' The string-value match runs only when no current answer is set. If a current answer
            ' is set but is not among the answers, the loop ends with no change.
            If IsNothing(oQ.CurrentAnswer) AndAlso oQ.CurrentStringValue = oA.StringValue Then
                If Not oA.Visible Then
                    For Each oNSA As Answer In oQ.Answers
                        If oNSA.Visible Then
                            oQ.CurrentAnswer = oNSA
                            Exit For
                        End If
                    Next
                    Exit For
                Else
                    Exit For
                End If
            End If
        Next
        Exit Sub
    End Sub

End Class
