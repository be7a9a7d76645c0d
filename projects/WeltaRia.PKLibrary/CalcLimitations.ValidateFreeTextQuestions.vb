' Validates user-entered question values on a configuration held in a WeltaRia.VSACommon, and
' reports each failure by passing a message to AddWindowLimitation_Hard. Free-text questions are
' checked for characters outside ASCII, custom note questions for a slash, custom add-on prices
' for a numeric value within plus or minus 999,998, and custom lead times for a whole number of
' days no greater than 180. Each check has variants that reach the question through the top-level
' windows, the common wrapping question groups, sub-unit windows from
' CommonConstants.FindSubUnits, glass objects, or a window's Grilleapp. Within one call, only the
' first failing question produces a limitation.
Imports System.Text
Imports ZALDETIA.DataServices.Common

Partial Public Class CalcLimitations
    Inherits GeneratedScript_CalcLimitations

#Region " Text Validation "

    ''' <summary>
    ''' Checks one question, passed in by the caller, for characters that ASCII cannot represent. A
    ''' Nothing question is ignored, and the question object is only read, never replaced, despite
    ''' being ByRef.
    ''' </summary>
    Private Sub ValidateFreeTextQuestions(ByVal Common As WeltaRia.VSACommon, ByRef oQuestion As WeltaRia.Question)

        If IsNothing(oQuestion) = False Then

            ' Only visible, unlocked free-text questions that hold a non-Nothing value are
            ' checked; hidden or locked ones pass silently whatever they contain.
            If oQuestion.QuestionType = WeltaRia.QuestionTypes.FreeText AndAlso oQuestion.Visible = True AndAlso Not oQuestion.CurrentStringValue Is Nothing AndAlso oQuestion.Locked = False Then
                ' Both fallbacks replace unencodable characters with an empty string, so they are
                ' dropped rather than turned into a placeholder. A round trip of "Café" therefore
                ' gives "Caf", and any difference from the original proves a non-ASCII character
                ' was present.
                Dim orgEncoding As Encoding = Encoding.GetEncoding( _
                Encoding.ASCII.CodePage, New EncoderReplacementFallback(""), New DecoderReplacementFallback(""))
                ' Encodes to ASCII bytes and decodes back; the result is the original text minus
                ' every character outside the ASCII range.
                Dim cleanString As String = orgEncoding.GetString(orgEncoding.GetBytes(oQuestion.CurrentStringValue))

                ' Equal strings mean every character survived, so no limitation is raised; an
                ' all-ASCII value always takes this path.
                If cleanString <> oQuestion.CurrentStringValue Then
                    ' Builds the list of offending characters by subtraction: starting from the
                    ' original, every occurrence of each surviving character is deleted, leaving
                    ' only the dropped ones in their original order, repeats included. For "Café
                    ' crème" the kept characters C, a, f, space, c, r, m, e are removed and "éè"
                    ' remains. Replace compares binary by default, so 'C' and 'c' are removed
                    ' separately.
                    Dim strInvalidCharacters As String = oQuestion.CurrentStringValue
                    For Each c As Char In cleanString
                        strInvalidCharacters = Replace(strInvalidCharacters, c, "")
                    Next
                    ' The question's BackendName leads the message so the user can tell which
                    ' question holds the characters shown in the parentheses.
                    Dim strWinLimit As String = oQuestion.BackendName + ": This question contains invalid characters, please change/remove the following characters within the parentheses (" + _
                                        strInvalidCharacters + ")"
                    AddWindowLimitation_Hard(strWinLimit, Common)
                End If
            End If

        End If

    End Sub

#End Region

#Region " Validate Custom Notes "
    ''' <summary>
    ''' Looks up the named note question in the named question group of every top-level window and
    ''' rejects a value containing "/". Windows lacking the group or question, and hidden questions,
    ''' are skipped.
    ''' </summary>
    Private Sub ValidateCustomNoteWindow(ByVal Common As WeltaRia.VSACommon, ByVal strNoteQuestionGroup As String, ByVal strNoteQuestion As String)

        ' lblnAddedLimitation makes sure at most one limitation is added per call, even when
        ' several windows hold a bad value.
        Dim lblnAddedLimitation As Boolean = False
        ' Once set, lblnDetectedInvalidValue stays True for the rest of the loop; together with
        ' lblnAddedLimitation it lets only the first failure through.
        Dim lblnDetectedInvalidValue As Boolean = False
        Dim oInvalidValueQuestion As WeltaRia.Question = Nothing

        For i As Integer = 0 To Common.Windows.Count - 1

            ' Declared inside the loop so it resets for each window; each window's value is judged
            ' on its own, and a message from an earlier window cannot leak into a later one.
            Dim strErrorMessage As String = ""
            ' The group is looked up by name on the window's QuestionGroups; a Nothing result
            ' means the window has no such group, and the window is passed over.
            Dim oQuestionGroup As WeltaRia.QuestionGroup = Common.Windows(i).QuestionGroups(strNoteQuestionGroup)
            If IsNothing(oQuestionGroup) = False Then
                Dim oQuestion As WeltaRia.Question = oQuestionGroup.Questions(strNoteQuestion)
                If IsNothing(oQuestion) = False AndAlso oQuestion.Visible = True Then
                    Dim strValue As String = oQuestion.CurrentStringValue
                    ' The slash rule applies only when the question name itself contains "Custom"
                    ' (case-sensitive). For example, "CustomNote" holding "a/b" fails, while a
                    ' question named "Note" holding "a/b" passes. A Nothing value never fails.
                    If (Not strValue Is Nothing AndAlso strValue.Contains("/")) And (strNoteQuestion.Contains("Custom")) Then
                        strErrorMessage = "The / character is not valid in the " & strNoteQuestion & " question."
                        oInvalidValueQuestion = oQuestion
                    End If
                End If
            End If

            ' A non-empty message is the only signal that this window failed; the flag then stays
            ' set for all later windows.
            If strErrorMessage <> "" Then
                lblnDetectedInvalidValue = True
            End If

            ' The first failing window adds its message and sets lblnAddedLimitation. Later
            ' windows are still scanned but add nothing, so if windows 0 and 2 both fail, only
            ' window 0's message is reported.
            If lblnDetectedInvalidValue = True And lblnAddedLimitation = False Then
                lblnAddedLimitation = True
                AddWindowLimitation_Hard(strErrorMessage, Common)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Runs the same slash check once, against the shared wrapping question group in
    ''' Common.WrappingQuestionGroups instead of per window. With no loop, at most one limitation
    ''' can result, and the flags only mirror the shape of the other variants.
    ''' </summary>
    Private Sub ValidateCustomNoteWrapping(ByVal Common As WeltaRia.VSACommon, ByVal strNoteQuestionGroup As String, ByVal strNoteQuestion As String)

        Dim lblnAddedLimitation As Boolean = False
        Dim lblnDetectedInvalidValue As Boolean = False
        Dim oInvalidValueQuestion As WeltaRia.Question = Nothing


        Dim strErrorMessage As String = ""
        ' Wrapping groups sit on Common itself, so a missing group (Nothing) means nothing is
        ' checked and no limitation is added.
        Dim oQuestionGroup As WeltaRia.QuestionGroup = Common.WrappingQuestionGroups(strNoteQuestionGroup)
        If IsNothing(oQuestionGroup) = False Then
            Dim oQuestion As WeltaRia.Question = oQuestionGroup.Questions(strNoteQuestion)
            If IsNothing(oQuestion) = False AndAlso oQuestion.Visible = True Then
                Dim strValue As String = oQuestion.CurrentStringValue
                If (Not strValue Is Nothing AndAlso strValue.Contains("/")) And (strNoteQuestion.Contains("Custom")) Then
                    strErrorMessage = "The / character is not valid in the " & strNoteQuestion & " question."
                    oInvalidValueQuestion = oQuestion
                End If
            End If
        End If

        If strErrorMessage <> "" Then
            lblnDetectedInvalidValue = True
        End If

        If lblnDetectedInvalidValue = True And lblnAddedLimitation = False Then
            lblnAddedLimitation = True
            AddWindowLimitation_Hard(strErrorMessage, Common)
        End If

    End Sub


    ''' <summary>
    ''' Applies the slash check to sub-unit windows. For each top-level window,
    ''' CommonConstants.FindSubUnits is called with strSubUnit, and each window it returns is
    ''' searched for the named group and question.
    ''' </summary>
    Private Sub ValidateCustomNoteSubUnit(ByVal Common As WeltaRia.VSACommon, ByVal strNoteQuestionGroup As String, ByVal strNoteQuestion As String, ByVal strSubUnit As String)

        Dim lblnAddedLimitation As Boolean = False
        Dim lblnDetectedInvalidValue As Boolean = False
        Dim oInvalidValueQuestion As WeltaRia.Question = Nothing

        For x As Integer = 0 To Common.Windows.Count - 1

            ' The outer loop walks the top-level windows; this inner loop walks whatever sub-unit
            ' windows FindSubUnits returns for the current one. An empty result simply skips that
            ' top-level window.
            For Each oWin As WeltaRia.Window In CommonConstants.FindSubUnits(Common.Windows(x), strSubUnit)

                ' Reset per sub-unit window, so each sub-unit is judged separately while the flags
                ' outside both loops span the whole call.
                Dim strErrorMessage As String = ""
                Dim oQuestionGroup As WeltaRia.QuestionGroup = oWin.QuestionGroups(strNoteQuestionGroup)
                If IsNothing(oQuestionGroup) = False Then
                    Dim oQuestion As WeltaRia.Question = oQuestionGroup.Questions(strNoteQuestion)
                    If IsNothing(oQuestion) = False AndAlso oQuestion.Visible = True Then
                        Dim strValue As String = oQuestion.CurrentStringValue
                        If (Not strValue Is Nothing AndAlso strValue.Contains("/")) And (strNoteQuestion.Contains("Custom")) Then
                            strErrorMessage = "The / character is not valid in the " & strNoteQuestion & " question."
                            oInvalidValueQuestion = oQuestion
                        End If
                    End If
                End If

                If strErrorMessage <> "" Then
                    lblnDetectedInvalidValue = True
                End If

                ' The one-limitation rule spans both loops: the first failing sub-unit of any
                ' top-level window is the only one reported.
                If lblnDetectedInvalidValue = True And lblnAddedLimitation = False Then
                    lblnAddedLimitation = True
                    AddWindowLimitation_Hard(strErrorMessage, Common)
                End If

            Next

        Next

    End Sub


    ''' <summary>
    ''' Applies the slash check to glass objects. There is no question group here; the question is
    ''' looked up by name directly on each glass's Questions, for every glass of every "Glass"
    ''' sub-unit window.
    ''' </summary>
    Private Sub ValidateCustomNoteGlassObject(ByVal Common As WeltaRia.VSACommon, ByVal strNoteQuestion As String)

        Dim lblnAddedLimitation As Boolean = False
        Dim lblnDetectedInvalidValue As Boolean = False
        Dim oInvalidValueQuestion As WeltaRia.Question = Nothing

        For i As Integer = 0 To Common.Windows.Count - 1

            ' The sub-unit name is fixed to "Glass" here instead of coming from the caller.
            For Each oWin As WeltaRia.Window In CommonConstants.FindSubUnits(Common.Windows(i), "Glass")

                ' Windows whose glass collection is empty are skipped before any lookup.
                If oWin.glass.Count > 0 Then
                    For Each oGlass As WeltaRia.Glass In oWin.glass
                        Dim strErrorMessage As String = ""
                        ' A glass lacking the named question yields Nothing and is passed over by
                        ' the next check.
                        Dim oQuestion As WeltaRia.Question = oGlass.Questions(strNoteQuestion)
                        If IsNothing(oQuestion) = False AndAlso oQuestion.Visible = True Then
                            Dim strValue As String = oQuestion.CurrentStringValue
                            If (Not strValue Is Nothing AndAlso strValue.Contains("/")) And (strNoteQuestion.Contains("Custom")) Then
                                strErrorMessage = "The / character is not valid in the " & strNoteQuestion & " question."
                                oInvalidValueQuestion = oQuestion
                            End If
                        End If

                        If strErrorMessage <> "" Then
                            lblnDetectedInvalidValue = True
                        End If

                        ' As in the other variants, only the first failing glass across all
                        ' windows adds a limitation.
                        If lblnDetectedInvalidValue = True And lblnAddedLimitation = False Then
                            lblnAddedLimitation = True
                            AddWindowLimitation_Hard(strErrorMessage, Common)
                        End If
                    Next
                End If
            Next

        Next

    End Sub

#End Region

#Region " Validate Custom Addon Price "

    ''' <summary>
    ''' Checks the named add-on price question in every top-level window. The value must be numeric
    ''' and lie within the inclusive range -999,998 to 999,998.
    ''' </summary>
    Private Sub ValidateCustomAddonPriceWindow(ByRef Common As WeltaRia.VSACommon, ByVal strAddonQuestionGroup As String, ByVal strAddonQuestion As String)

        Dim lblnAddedLimitation As Boolean = False
        Dim lblnDetectedInvalidValue As Boolean = False
        Dim oInvalidValueQuestion As WeltaRia.Question = Nothing

        For i As Integer = 0 To Common.Windows.Count - 1

            Dim strErrorMessage As String = ""
            Dim oQuestionGroup As WeltaRia.QuestionGroup = Common.Windows(i).QuestionGroups(strAddonQuestionGroup)
            If IsNothing(oQuestionGroup) = False Then
                Dim oQuestion As WeltaRia.Question = oQuestionGroup.Questions(strAddonQuestion)
                If IsNothing(oQuestion) = False AndAlso oQuestion.Visible = True Then
                    Dim strValue As String = oQuestion.CurrentStringValue
                    ' IsNumeric rejects Nothing and empty strings, so a visible but blank price is
                    ' reported as not a valid number rather than ignored.
                    If IsNumeric(strValue) Then
                        ''check amount value for acceptable range -999,998 to +999,998
                        Dim decValue As Decimal = 0
                        Dim IsDecimal As Boolean = True
                        ' CDec can still throw on text that IsNumeric accepts, for example when
                        ' the magnitude is beyond what Decimal holds. The exception is caught, and
                        ' the value is reported as out of range instead of the error propagating.
                        Try
                            decValue = CDec(strValue)
                        Catch ex As Exception
                            'NOTE: This error is handled below by an additional error message
                            IsDecimal = False
                        End Try

                        If IsDecimal Then
                            decValue = CDec(strValue)

                            ' The bounds are inclusive: -999998 and 999998 pass, while 999998.01
                            ' or -999999 fail with the out-of-range message.
                            If decValue < -999998 Or decValue > 999998 Then
                                strErrorMessage = "At least one dollar amount in the " & strAddonQuestion & " question is outside of the range of acceptable values."
                                oInvalidValueQuestion = oQuestion
                            End If
                        Else
                            ' Reached only when the conversion threw, so an unconvertible numeric
                            ' string gets the same out-of-range wording as a value past the
                            ' limits.
                            strErrorMessage = "At least one dollar amount in the " & strAddonQuestion & " question is outside of the range of acceptable values."
                            oInvalidValueQuestion = oQuestion
                        End If
                    Else
                        ' Text that is not numeric at all, such as "12a" or an empty entry, gets
                        ' the not-a-valid-number message.
                        strErrorMessage = "At least one dollar amount in the " & strAddonQuestion & " question is not a valid number."
                        oInvalidValueQuestion = oQuestion
                    End If
                End If
            End If

            If strErrorMessage <> "" Then
                lblnDetectedInvalidValue = True
            End If

            ' Only the first window with a bad price adds a limitation; its message is the one the
            ' user sees.
            If lblnDetectedInvalidValue = True And lblnAddedLimitation = False Then
                lblnAddedLimitation = True
                AddWindowLimitation_Hard(strErrorMessage, Common)
            End If

        Next

    End Sub

    ''' <summary>
    ''' The wrapping variant of the price check reads a single question from
    ''' Common.WrappingQuestionGroups. Its messages begin "A dollar amount" rather than "At least
    ''' one dollar amount", since only one question is involved.
    ''' </summary>
    Private Sub ValidateCustomAddonPriceWrapping(ByRef Common As WeltaRia.VSACommon, ByVal strAddonQuestionGroup As String, ByVal strAddonQuestion As String)
        Dim lblnAddedLimitation As Boolean = False
        Dim lblnDetectedInvalidValue As Boolean = False
        Dim oInvalidValueQuestion As WeltaRia.Question = Nothing

        Dim strErrorMessage As String = ""
        Dim oQuestionGroup As WeltaRia.QuestionGroup = Common.WrappingQuestionGroups(strAddonQuestionGroup)
        If IsNothing(oQuestionGroup) = False Then
            Dim oQuestion As WeltaRia.Question = oQuestionGroup.Questions(strAddonQuestion)
            If IsNothing(oQuestion) = False AndAlso oQuestion.Visible = True Then
                Dim strValue As String = oQuestion.CurrentStringValue
                ' Nothing or an empty value fails this test and falls through to the
                ' not-a-valid-number message.
                If IsNumeric(strValue) Then
                    ''check amount value for acceptable range -999,998 to +999,998
                    Dim decValue As Decimal = 0
                    Dim IsDecimal As Boolean = True
                    Try
                        decValue = CDec(strValue)
                    Catch ex As Exception
                        IsDecimal = False
                    End Try

                    If IsDecimal Then
                        decValue = CDec(strValue)
                        ' Same inclusive limits as the window variant: 999998 passes, 999999
                        ' fails.
                        If decValue < -999998 Or decValue > 999998 Then
                            strErrorMessage = "A dollar amount in the " & strAddonQuestion & " question is outside of the range of acceptable values."
                            oInvalidValueQuestion = oQuestion
                        End If
                    Else
                        strErrorMessage = "A dollar amount in the " & strAddonQuestion & " question is outside of the range of acceptable values."
                        oInvalidValueQuestion = oQuestion
                    End If
                Else
                    strErrorMessage = "A dollar amount in the " & strAddonQuestion & " question is not a valid number."
                    oInvalidValueQuestion = oQuestion
                End If
            End If
        End If

        If strErrorMessage <> "" Then
            lblnDetectedInvalidValue = True
        End If

        If lblnDetectedInvalidValue = True And lblnAddedLimitation = False Then
            lblnAddedLimitation = True
            AddWindowLimitation_Hard(strErrorMessage, Common)
        End If
    End Sub

    ''' <summary>
    ''' Applies the price check to each sub-unit window that CommonConstants.FindSubUnits returns
    ''' for strSubUnit, under every top-level window.
    ''' </summary>
    Private Sub ValidateCustomAddonPriceSubUnit(ByRef Common As WeltaRia.VSACommon, ByVal strAddonQuestionGroup As String, ByVal strAddonQuestion As String, ByVal strSubUnit As String)

        Dim lblnAddedLimitation As Boolean = False
        Dim lblnDetectedInvalidValue As Boolean = False
        Dim oInvalidValueQuestion As WeltaRia.Question = Nothing

        For x As Integer = 0 To Common.Windows.Count - 1

            For Each oWin As WeltaRia.Window In CommonConstants.FindSubUnits(Common.Windows(x), strSubUnit)

                ' Per-sub-unit reset, so each sub-unit's price is judged on its own; the flags
                ' declared above the loops still allow only one limitation per call.
                Dim strErrorMessage As String = ""
                Dim oQuestionGroup As WeltaRia.QuestionGroup = oWin.QuestionGroups(strAddonQuestionGroup)
                If IsNothing(oQuestionGroup) = False Then
                    Dim oQuestion As WeltaRia.Question = oQuestionGroup.Questions(strAddonQuestion)
                    If IsNothing(oQuestion) = False AndAlso oQuestion.Visible = True Then
                        Dim strValue As String = oQuestion.CurrentStringValue
                        If IsNumeric(strValue) Then
                            ''check amount value for acceptable range -999,998 to +999,998
                            Dim decValue As Decimal = 0
                            Dim IsDecimal As Boolean = True
                            Try
                                decValue = CDec(strValue)
                            Catch ex As Exception
                                'NOTE: This error is handled below by an additional error message
                                IsDecimal = False
                            End Try

                            If IsDecimal Then
                                decValue = CDec(strValue)

                                ' Values on either side of the inclusive ±999,998 limits fail
                                ' here; a thrown conversion is handled in the Else below.
                                If decValue < -999998 Or decValue > 999998 Then
                                    strErrorMessage = "At least one dollar amount in the " & strAddonQuestion & " question is outside of the range of acceptable values."
                                    oInvalidValueQuestion = oQuestion
                                End If
                            Else
                                strErrorMessage = "At least one dollar amount in the " & strAddonQuestion & " question is outside of the range of acceptable values."
                                oInvalidValueQuestion = oQuestion
                            End If
                        Else
                            strErrorMessage = "At least one dollar amount in the " & strAddonQuestion & " question is not a valid number."
                            oInvalidValueQuestion = oQuestion
                        End If
                    End If
                End If

                If strErrorMessage <> "" Then
                    lblnDetectedInvalidValue = True
                End If

                ' The first failing sub-unit across all top-level windows supplies the single
                ' message.
                If lblnDetectedInvalidValue = True And lblnAddedLimitation = False Then
                    lblnAddedLimitation = True
                    AddWindowLimitation_Hard(strErrorMessage, Common)
                End If

            Next

        Next
    End Sub
    ''' <summary>
    ''' Applies the price check to the named question on each glass object of each "Glass" sub-unit,
    ''' looked up directly on the glass's Questions without a question group.
    ''' </summary>
    Private Sub ValidateCustomAddonPriceGlassObject(ByRef Common As WeltaRia.VSACommon, ByVal strAddonQuestion As String)

        Dim lblnAddedLimitation As Boolean = False
        Dim lblnDetectedInvalidValue As Boolean = False
        Dim oInvalidValueQuestion As WeltaRia.Question = Nothing

        For i As Integer = 0 To Common.Windows.Count - 1

            ' Items from FindSubUnits are taken here as WeltaRia.AWindow, whereas the note glass
            ' variant takes them as WeltaRia.Window.
            For Each oWin As WeltaRia.AWindow In CommonConstants.FindSubUnits(Common.Windows(i), "Glass")
                If oWin.glass.Count > 0 Then
                    For Each oGlass As WeltaRia.Glass In oWin.glass
                        Dim strErrorMessage As String = ""
                        ' A glass without the named question returns Nothing and is skipped by the
                        ' visibility check that follows.
                        Dim oQuestion As WeltaRia.Question = oGlass.Questions(strAddonQuestion)
                        If IsNothing(oQuestion) = False AndAlso oQuestion.Visible = True Then
                            Dim strValue As String = oQuestion.CurrentStringValue
                            If IsNumeric(strValue) Then
                                ''check amount value for acceptable range -999,998 to +999,998
                                Dim decValue As Decimal = 0
                                Dim IsDecimal As Boolean = True
                                Try
                                    decValue = CDec(strValue)
                                Catch ex As Exception
                                    'NOTE: This error is handled below by an additional error message
                                    IsDecimal = False
                                End Try

                                If IsDecimal Then
                                    decValue = CDec(strValue)

                                    If decValue < -999998 Or decValue > 999998 Then
                                        strErrorMessage = "At least one dollar amount in the " & strAddonQuestion & " question is outside of the range of acceptable values."
                                        oInvalidValueQuestion = oQuestion
                                    End If
                                Else
                                    strErrorMessage = "At least one dollar amount in the " & strAddonQuestion & " question is outside of the range of acceptable values."
                                    oInvalidValueQuestion = oQuestion
                                End If
                            Else
                                strErrorMessage = "At least one dollar amount in the " & strAddonQuestion & " question is not a valid number."
                                oInvalidValueQuestion = oQuestion
                            End If
                        End If

                        If strErrorMessage <> "" Then
                            lblnDetectedInvalidValue = True
                        End If

                        ' Only the first failing glass in the whole configuration produces a
                        ' limitation.
                        If lblnDetectedInvalidValue = True And lblnAddedLimitation = False Then
                            lblnAddedLimitation = True
                            AddWindowLimitation_Hard(strErrorMessage, Common)
                        End If
                    Next
                End If
            Next

        Next
    End Sub
    ''' <summary>
    ''' Applies the price check to the named question on each top-level window's Grilleapp object.
    ''' Windows without a Grilleapp are skipped before any lookup.
    ''' </summary>
    Private Sub ValidateCustomAddonPriceGrilleApp(ByRef Common As WeltaRia.VSACommon, ByVal strAddonQuestion As String)

        Dim lblnAddedLimitation As Boolean = False
        Dim lblnDetectedInvalidValue As Boolean = False
        Dim oInvalidValueQuestion As WeltaRia.Question = Nothing

        For i As Integer = 0 To Common.Windows.Count - 1
            ' Guards the Grilleapp.Questions access below; a window with no Grilleapp contributes
            ' nothing.
            If Not Common.Windows(i).Grilleapp Is Nothing Then
                Dim strErrorMessage As String = ""
                Dim oQuestion As WeltaRia.Question = Common.Windows(i).Grilleapp.Questions(strAddonQuestion)
                If IsNothing(oQuestion) = False AndAlso oQuestion.Visible = True Then
                    Dim strValue As String = oQuestion.CurrentStringValue
                    If IsNumeric(strValue) Then
                        ''check amount value for acceptable range -999,998 to +999,998
                        Dim decValue As Decimal = 0
                        Dim IsDecimal As Boolean = True
                        Try
                            decValue = CDec(strValue)
                        Catch ex As Exception
                            'NOTE: This error is handled below by an additional error message
                            IsDecimal = False
                        End Try

                        If IsDecimal Then
                            decValue = CDec(strValue)

                            ' Same inclusive ±999,998 limits as the other price variants.
                            If decValue < -999998 Or decValue > 999998 Then
                                strErrorMessage = "At least one dollar amount in the " & strAddonQuestion & " question is outside of the range of acceptable values."
                                oInvalidValueQuestion = oQuestion
                            End If
                        Else
                            strErrorMessage = "At least one dollar amount in the " & strAddonQuestion & " question is outside of the range of acceptable values."
                            oInvalidValueQuestion = oQuestion
                        End If
                    Else
                        strErrorMessage = "At least one dollar amount in the " & strAddonQuestion & " question is not a valid number."
                        oInvalidValueQuestion = oQuestion
                    End If
                End If

                If strErrorMessage <> "" Then
                    lblnDetectedInvalidValue = True
                End If

                ' Only the first Grilleapp with a bad price is reported.
                If lblnDetectedInvalidValue = True And lblnAddedLimitation = False Then
                    lblnAddedLimitation = True
                    AddWindowLimitation_Hard(strErrorMessage, Common)
                End If
            End If
        Next
    End Sub

#End Region

#Region " Validation Procs for Lead Time "

    ''' <summary>
    ''' Checks the named lead-time question in every top-level window. The value is read as a float
    ''' rather than a string and must be a whole number of days no greater than 180.
    ''' </summary>
    Private Sub ValidateCustomLeadtime(ByRef Common As WeltaRia.VSACommon, ByVal strLeadtimeQuestionGroup As String, ByVal strLeadtimeQuestion As String)

        Dim lblnAddedLimitation As Boolean = False
        Dim lblnDetectedInvalidValue As Boolean = False
        Dim oInvalidValueQuestion As WeltaRia.Question = Nothing

        For i As Integer = 0 To Common.Windows.Count - 1

            Dim strErrorMessage As String = ""
            Dim oQuestionGroup As WeltaRia.QuestionGroup = Common.Windows(i).QuestionGroups(strLeadtimeQuestionGroup)
            If IsNothing(oQuestionGroup) = False Then
                Dim oQuestion As WeltaRia.Question = oQuestionGroup.Questions(strLeadtimeQuestion)
                If IsNothing(oQuestion) = False AndAlso oQuestion.Visible = True Then
                    ' The value comes from CurrentFloatValue, not CurrentStringValue, and is
                    ' converted to Decimal so the whole-number test below compares exactly.
                    Dim decValue As Decimal = CDec(oQuestion.CurrentFloatValue)
                    If IsNumeric(decValue) Then
                        ' Int rounds toward negative infinity, so any fractional value differs
                        ' from its Int. For example, 2.5 gives 2, and -2.5 gives -3; both fail as
                        ' not integer. Whole values are then compared with 180: 180 passes and 181
                        ' fails. Zero and negative whole numbers pass both tests.
                        If Int(decValue) <> decValue Then
                            strErrorMessage = "Lead time entered in the " & strLeadtimeQuestion & " question must be an integer (days)."
                            oInvalidValueQuestion = oQuestion
                        ElseIf Int(decValue) > 180 Then
                            strErrorMessage = "Lead time entered in the " & strLeadtimeQuestion & " question is greater than 180 days.  Please review and enter an appropriate lead lime 180 days or less."
                            oInvalidValueQuestion = oQuestion
                        End If
                    Else
                        strErrorMessage = "Lead time entered in the " & strLeadtimeQuestion & " question is not a valid number."
                        oInvalidValueQuestion = oQuestion
                    End If
                End If
            End If

            If strErrorMessage <> "" Then
                lblnDetectedInvalidValue = True
            End If

            ' The first window with a bad lead time adds the only limitation for this call.
            If lblnDetectedInvalidValue = True And lblnAddedLimitation = False Then
                lblnAddedLimitation = True
                AddWindowLimitation_Hard(strErrorMessage, Common)
            End If

        Next
    End Sub


    ''' <summary>
    ''' Applies the lead-time rules to each sub-unit window returned by CommonConstants.FindSubUnits
    ''' for strSubUnit, under every top-level window.
    ''' </summary>
    Private Sub ValidateCustomLeadtimeSubUnit(ByRef Common As WeltaRia.VSACommon, ByVal strLeadtimeQuestionGroup As String, ByVal strLeadtimeQuestion As String, ByVal strSubUnit As String)

        Dim lblnAddedLimitation As Boolean = False
        Dim lblnDetectedInvalidValue As Boolean = False
        Dim oInvalidValueQuestion As WeltaRia.Question = Nothing

        For x As Integer = 0 To Common.Windows.Count - 1

            For Each oWin As WeltaRia.Window In CommonConstants.FindSubUnits(Common.Windows(x), strSubUnit)

                Dim strErrorMessage As String = ""
                Dim oQuestionGroup As WeltaRia.QuestionGroup = oWin.QuestionGroups(strLeadtimeQuestionGroup)
                If IsNothing(oQuestionGroup) = False Then
                    Dim oQuestion As WeltaRia.Question = oQuestionGroup.Questions(strLeadtimeQuestion)
                    If IsNothing(oQuestion) = False AndAlso oQuestion.Visible = True Then
                        ' As in the window variant, the float value is read and converted to
                        ' Decimal before the integer and 180-day tests.
                        Dim decValue As Decimal = CDec(oQuestion.CurrentFloatValue)
                        If IsNumeric(decValue) Then
                            If Int(decValue) <> decValue Then
                                strErrorMessage = "Lead time entered in the " & strLeadtimeQuestion & " question must be an integer (days)."
                                oInvalidValueQuestion = oQuestion
                            ElseIf Int(decValue) > 180 Then
                                strErrorMessage = "Lead time entered in the " & strLeadtimeQuestion & " question is greater than 180 days.  Please review and enter an appropriate lead lime 180 days or less."
                                oInvalidValueQuestion = oQuestion
                            End If
                        Else
                            strErrorMessage = "Lead time entered in the " & strLeadtimeQuestion & " question is not a valid number."
                            oInvalidValueQuestion = oQuestion
                        End If
                    End If
                End If

                If strErrorMessage <> "" Then
                    lblnDetectedInvalidValue = True
                End If

                ' Across all top-level windows and their sub-units, only the first failing lead
                ' time is reported.
                If lblnDetectedInvalidValue = True And lblnAddedLimitation = False Then
                    lblnAddedLimitation = True
                    AddWindowLimitation_Hard(strErrorMessage, Common)
                End If

            Next

        Next
    End Sub


    ''' <summary>
    ''' Runs the lead-time rules once, against the shared wrapping question group on Common, so at
    ''' most one question is examined and at most one limitation results.
    ''' </summary>
    Private Sub ValidateCustomLeadtimeWrapping(ByRef Common As WeltaRia.VSACommon, ByVal strLeadtimeQuestionGroup As String, ByVal strLeadtimeQuestion As String)
        Dim lblnAddedLimitation As Boolean = False
        Dim lblnDetectedInvalidValue As Boolean = False
        Dim oInvalidValueQuestion As WeltaRia.Question = Nothing

        Dim strErrorMessage As String = ""
        Dim oQuestionGroup As WeltaRia.QuestionGroup = Common.WrappingQuestionGroups(strLeadtimeQuestionGroup)
        If IsNothing(oQuestionGroup) = False Then
            Dim oQuestion As WeltaRia.Question = oQuestionGroup.Questions(strLeadtimeQuestion)
            If IsNothing(oQuestion) = False AndAlso oQuestion.Visible = True Then
                Dim decValue As Decimal = CDec(oQuestion.CurrentFloatValue)
                If IsNumeric(decValue) Then
                    ' A fractional value such as 3.75 fails as not integer; a whole value such as
                    ' 200 falls through to the 180-day test and fails there.
                    If Int(decValue) <> decValue Then
                        strErrorMessage = "Lead time entered in the " & strLeadtimeQuestion & " question must be an integer (days)."
                        oInvalidValueQuestion = oQuestion
                    ElseIf Int(decValue) > 180 Then
                        strErrorMessage = "Lead time entered in the " & strLeadtimeQuestion & " question is greater than 180 days.  Please review and enter an appropriate lead lime 180 days or less."
                        oInvalidValueQuestion = oQuestion
                    End If
                Else
                    strErrorMessage = "Lead time entered in the " & strLeadtimeQuestion & " question is not a valid number."
                    oInvalidValueQuestion = oQuestion
                End If
            End If
        End If

        If strErrorMessage <> "" Then
            lblnDetectedInvalidValue = True
        End If

        If lblnDetectedInvalidValue = True And lblnAddedLimitation = False Then
            lblnAddedLimitation = True
            AddWindowLimitation_Hard(strErrorMessage, Common)
        End If
    End Sub

    ''' <summary>
    ''' Applies the lead-time rules to the named question on every glass object of every "Glass"
    ''' sub-unit, looked up directly on each glass's Questions.
    ''' </summary>
    Private Sub ValidateCustomLeadtimeGlassObject(ByRef Common As WeltaRia.VSACommon, ByVal strLeadtimeQuestion As String)

        Dim lblnAddedLimitation As Boolean = False
        Dim lblnDetectedInvalidValue As Boolean = False
        Dim oInvalidValueQuestion As WeltaRia.Question = Nothing

        For i As Integer = 0 To Common.Windows.Count - 1

            For Each oWin As WeltaRia.AWindow In CommonConstants.FindSubUnits(Common.Windows(i), "Glass")

                ' Sub-unit windows with no glass are skipped.
                If oWin.glass.Count > 0 Then
                    For Each oGlass As WeltaRia.Glass In oWin.glass
                        Dim strErrorMessage As String = ""
                        Dim oQuestion As WeltaRia.Question = oGlass.Questions(strLeadtimeQuestion)
                        If IsNothing(oQuestion) = False AndAlso oQuestion.Visible = True Then
                            Dim decValue As Decimal = CDec(oQuestion.CurrentFloatValue)
                            If IsNumeric(decValue) Then
                                If Int(decValue) <> decValue Then
                                    strErrorMessage = "Lead time entered in the " & strLeadtimeQuestion & " question must be an integer (days)."
                                    oInvalidValueQuestion = oQuestion
                                ElseIf Int(decValue) > 180 Then
                                    strErrorMessage = "Lead time entered in the " & strLeadtimeQuestion & " question is greater than 180 days.  Please review and enter an appropriate lead lime 180 days or less."
                                    oInvalidValueQuestion = oQuestion
                                End If
                            Else
                                strErrorMessage = "Lead time entered in the " & strLeadtimeQuestion & " question is not a valid number."
                                oInvalidValueQuestion = oQuestion
                            End If
                        End If

                        If strErrorMessage <> "" Then
                            lblnDetectedInvalidValue = True
                        End If

                        ' Only the first glass with an invalid lead time produces a limitation.
                        If lblnDetectedInvalidValue = True And lblnAddedLimitation = False Then
                            lblnAddedLimitation = True
                            AddWindowLimitation_Hard(strErrorMessage, Common)
                        End If
                    Next
                End If
            Next

        Next
    End Sub

    ''' <summary>
    ''' Applies the lead-time rules to the named question on each top-level window's Grilleapp,
    ''' skipping windows that have none.
    ''' </summary>
    Private Sub ValidateCustomLeadtimeGrilleApp(ByRef Common As WeltaRia.VSACommon, ByVal strLeadtimeQuestion As String)

        Dim lblnAddedLimitation As Boolean = False
        Dim lblnDetectedInvalidValue As Boolean = False
        Dim oInvalidValueQuestion As WeltaRia.Question = Nothing

        For i As Integer = 0 To Common.Windows.Count - 1
            If Not Common.Windows(i).Grilleapp Is Nothing Then
                Dim strErrorMessage As String = ""
                Dim oQuestion As WeltaRia.Question = Common.Windows(i).Grilleapp.Questions(strLeadtimeQuestion)
                If IsNothing(oQuestion) = False AndAlso oQuestion.Visible = True Then
                    ' A value such as 90 passes both tests; 90.5 fails as not integer, and 365
                    ' fails the 180-day limit.
                    Dim decValue As Decimal = CDec(oQuestion.CurrentFloatValue)
                    If IsNumeric(decValue) Then
                        If Int(decValue) <> decValue Then
                            strErrorMessage = "Lead time entered in the " & strLeadtimeQuestion & " question must be an integer (days)."
                            oInvalidValueQuestion = oQuestion
                        ElseIf Int(decValue) > 180 Then
                            strErrorMessage = "Lead time entered in the " & strLeadtimeQuestion & " question is greater than 180 days.  Please review and enter an appropriate lead lime 180 days or less."
                            oInvalidValueQuestion = oQuestion
                        End If
                    Else
                        strErrorMessage = "Lead time entered in the " & strLeadtimeQuestion & " question is not a valid number."
                        oInvalidValueQuestion = oQuestion
                    End If
                End If

                If strErrorMessage <> "" Then
                    lblnDetectedInvalidValue = True
                End If

                ' Only the first Grilleapp with an invalid lead time adds a limitation; later ones
                ' are still scanned but add nothing.
                If lblnDetectedInvalidValue = True And lblnAddedLimitation = False Then
                    lblnAddedLimitation = True
                    AddWindowLimitation_Hard(strErrorMessage, Common)
                End If
            End If
        Next
    End Sub


#End Region

End Class
