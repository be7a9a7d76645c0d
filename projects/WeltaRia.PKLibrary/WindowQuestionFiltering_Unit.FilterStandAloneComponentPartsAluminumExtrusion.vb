' Builds the question form for a stand-alone aluminum extrusion component part: it decides which
' questions and answers are shown, fills in and locks some of them, and validates each in turn.
' The method runs top to bottom in a fixed order: profile entry method, profile, finish type,
' color and custom-color approval, radius, length, sash type, which piece, and then the remaining
' fabrication options. Most questions are validated right after their visibility is set, and their
' stored backend value is then read back with GetQuestionCurrentBackEndValue to drive the next
' step. Profile-specific rules come from hard-coded lists of profile codes and from
' PK_LookupAttribute lookups keyed by the profile. Three lists of allowed backend names are built
' along the way and handed to ValidateInternalAnswers after the main block.
Imports WeltaRia
Imports WeltaRia.CommonForms
Imports ZALDETIA.Win
Imports WeltaRia.MaintenanceUtility
Imports WeltaRia.PluginFramework
Imports WeltaRia.DataAccessFramework

Partial Public Class WindowQuestionFiltering_Unit
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Handles filtering of extrusion component parts questions
    ''' </summary>
    ''' <param name="SourceWindow">The source window</param>
    Private Sub FilterStandAloneComponentPartsAluminumExtrusion(ByVal SourceWindow As AWindow,
                                           ByRef ComponentProfileEntryType As Question,
                                           ByRef ComponentProfileEntry As Question,
                                           ByRef ComponentProfileDescription As Question,
                                           ByRef ComponentProfile As Question,
                                           ByRef DefaultLength As Question,
                                           ByRef Length As Question,
                                           ByRef CutLength As Question,
                                           ByRef MaximumLength As Question,
                                           ByRef SashType As Question,
                                           ByRef WhichPiece As Question,
                                           ByRef NotchforCasing As Question,
                                           ByRef NotchforBackband As Question,
                                           ByRef UsedForExtendedHorns As Question,
                                           ByRef FinishType As Question,
                                           ByRef Color As Question,
                                           ByRef CustomColor As Question,
                                           ByRef CustomColorApproval As Question,
                                           ByRef CustomColorApprovedBy As Question,
                                           ByRef CustomColorApprovalComments As Question,
                                           ByRef CustomColorVendor As Question,
                                           ByRef CustomColorQuoteFromVendor As Question,
                                           ByRef CustomMilenixColorCode As Question,
                                           ByRef CustomColorListAddon As Question,
                                           ByRef CustomColorShippingSetupListAddon As Question,
                                           ByRef CustomColorVendorQuoteLeadTimeDays As Question,
                                           ByRef Radius As Question,
                                           ByRef RadiusDescription As Question,
                                           ByRef TopMiter As Question,
                                           ByRef TypeOfUnit As Question,
                                           ByVal FabForHoles As Question,
                                           ByRef MiterBottomForSill As Question,
                                           ByRef MiterBottomForNosing As Question,
                                           ByRef MiteredEnds As Question,
                                           ByRef PrepforHardware As Question,
                                           ByRef LockHandleLocation As Question,
                                           ByRef PartDescription As Question,
                                           ByRef TapeApplied As Question,
                                           ByRef Quantity As Question)

        Dim CurrentAnswer As Answer
        Dim CurrentProfile As String
        Dim CurrentProfileDescription As String
        Dim CurrentFinishType As String
        Dim CurrentColor As String
        Dim CurrentRadius As String
        Dim CurrentRadiusDescription As String
        Dim CurrentSashType As String
        Dim CurrentWhichPiece As String
        Dim LenghtType As String

        Dim CurrentLength As Single
        Dim DefaultCurrentLength As Single


        Dim CurrentCutLength As Single
        Dim CurrentInternalAnswerValue As String
        Dim PreviousBackendName As String
        Dim TempString1 As String
        Dim TempString2 As String
        Dim ResultBar As Boolean


        ' Any missing question here ends the method before any visibility is changed and before
        ' the closing ValidateInternalAnswers calls. Parameters not in this list are not checked
        ' here.
        If ComponentProfileEntryType Is Nothing Then Exit Sub
        If ComponentProfileEntry Is Nothing Then Exit Sub
        If ComponentProfileDescription Is Nothing Then Exit Sub
        If ComponentProfile Is Nothing Then Exit Sub
        If Length Is Nothing Then Exit Sub
        If CutLength Is Nothing Then Exit Sub
        If SashType Is Nothing Then Exit Sub
        If WhichPiece Is Nothing Then Exit Sub
        If NotchforCasing Is Nothing Then Exit Sub
        If NotchforBackband Is Nothing Then Exit Sub
        If UsedForExtendedHorns Is Nothing Then Exit Sub
        If FinishType Is Nothing Then Exit Sub
        If Color Is Nothing Then Exit Sub
        If Radius Is Nothing Then Exit Sub
        If RadiusDescription Is Nothing Then Exit Sub
        If TopMiter Is Nothing Then Exit Sub
        If TypeOfUnit Is Nothing Then Exit Sub
        If MiterBottomForSill Is Nothing Then Exit Sub
        If MiterBottomForNosing Is Nothing Then Exit Sub
        If FabForHoles Is Nothing Then Exit Sub
        If PrepforHardware Is Nothing Then Exit Sub
        If LockHandleLocation Is Nothing Then Exit Sub
        If PartDescription Is Nothing Then Exit Sub
        If TapeApplied Is Nothing Then Exit Sub
        If Quantity Is Nothing Then Exit Sub

        ' Every visibility rule below is inside this gate. When it is False, only the closing
        ' ValidateInternalAnswers calls run, and they get the three lists while still empty.
        Dim ValidExtrusions As Boolean = CC_IsStandAloneComponentPartsAluminumExtrusion(SourceWindow)


        ' The two server flags are used only to decide whether free-text profile entry is offered.
        Dim IsDevServer As Boolean = CC_IsUserOnDevServer(SourceWindow)
        Dim IsTestServer As Boolean = CC_IsUserOnTestServer(SourceWindow)

        ' These three lists collect backend names for the ValidateInternalAnswers calls at the
        ' end, one list each for Color, ComponentProfile and FinishType. They are filled only
        ' inside the ValidExtrusions block.
        Dim AllowedColorBackendNames As New List(Of String)
        ' This list feeds the ComponentProfile call at the end, even though its name mentions
        ' color. It receives each profile answer whose attribute 439 lookup comes back "False" or
        ' empty.
        Dim AllowedColorBalckendNamesCustom As New List(Of String)
        ' This list only ever receives "Mill Finish", and only when that answer is still visible
        ' after all the finish-type filtering.
        Dim AllowedFinishTypeBackendNames As New List(Of String)

        ' LookUpValue is reused as scratch space by every attribute lookup below, so its value is
        ' only meaningful right after the assignment that set it.
        Dim LookUpValue As String = ""
        If ValidExtrusions = True Then

            If Not (ComponentProfileEntryType Is Nothing) Then
                ComponentProfileEntryType.Visible = True
            End If
            ' On servers that are neither dev nor test, the "Enter Profile" answer is hidden, so
            ' only list selection is offered there.
            If IsDevServer = False And IsTestServer = False Then
                ComponentProfileEntryType.Answers.SetVisible(False, "Enter Profile")
            End If

            ' The entry type is validated before its backend value is read, so LenghtType reflects
            ' the answer as it stands after validation.
            ValidateCurrentQuestion(ComponentProfileEntryType, Nothing)

            ' LenghtType is either "Enter Profile" or "Select Profile from List" in the
            ' comparisons below. Any other value skips both profile branches, and CurrentProfile
            ' then falls back to the entry text.
            LenghtType = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Component Profile Entry Type", True, "")
            ' The expression parses as (ComponentProfileEntry Is Nothing) = False, which is a
            ' not-Nothing test. The same pattern appears throughout this method.
            If ComponentProfileEntry Is Nothing = False AndAlso LenghtType = "Enter Profile" Then
                ComponentProfileEntry.Visible = True
            End If

            ValidateCurrentQuestion(ComponentProfileEntry, Nothing)
            ' The description question is shown only in free-entry mode, because list selection
            ' takes the description from the profile answer itself.
            If ComponentProfileDescription Is Nothing = False AndAlso LenghtType = "Enter Profile" Then
                ComponentProfileDescription.Visible = True
            End If

            ValidateCurrentQuestion(ComponentProfileDescription, Nothing)
            ' In free-entry mode, the typed profile code is checked against the profile data so
            ' the description can be filled in and locked when the two match.
            If LenghtType = "Enter Profile" Then
                If ComponentProfileEntry Is Nothing = False AndAlso ComponentProfileEntry.CurrentStringValue Is Nothing = False AndAlso ComponentProfileEntry.Visible = True Then
                    CurrentProfile = ComponentProfileEntry.CurrentStringValue.ToString()
                    Dim ProfileDescriptionToChk As String
                    Dim ProfileEntryToChk As String

                    ' An empty entry skips the lookup entirely and leaves the description
                    ' question's lock state as it was.
                    If Not CurrentProfile = "" Then
                        Dim TempString As String = ""
                        Dim ResultBar1 As String = "No"
                        Dim CheckProfileBak As Object = False
                        ' PKProfileData returns a "|"-separated string in which element 1 is used
                        ' as the description. If there is no "|" in the result, UBound is 0 and
                        ' the description is left untouched.
                        Dim SplitProfileDescription() As String = Split(PKProfileData(SourceWindow, CurrentProfile), "|")

                        ProfileEntryToChk = CurrentProfile
                        ProfileDescriptionToChk = CurrentProfile
                        ' The entry is written back in upper case, so later comparisons against
                        ' codes such as "BU626" match regardless of how the user typed it.
                        ComponentProfileEntry.CurrentStringValue = ProfileEntryToChk.ToUpper

                        ' Element 1 holds a description that starts with the profile code,
                        ' followed by " - " and the text. The code prefix is cut off so that only
                        ' the text is shown.
                        If UBound(SplitProfileDescription) > 0 Then
                            ProfileDescriptionToChk = Trim(SplitProfileDescription(1))
                            Dim ProfileDescriptionToChk_Unformatted As String = Trim(SplitProfileDescription(1))

                            ' "UNKNOWN" or an empty description means the profile data has nothing
                            ' usable. That case falls to the Else branch, which unlocks the
                            ' description so the user can type it.
                            If Not ProfileDescriptionToChk = "UNKNOWN" And Not ProfileDescriptionToChk = "" Then
                                ' Example with a 4-character code: in "AB12 - TEXT" the "-" is at
                                ' position 6, so the description becomes Mid from 8, which is
                                ' "TEXT", and TempString becomes "AB12".
                                If Mid(ProfileDescriptionToChk, 6, 1) = "-" Then
                                    ProfileDescriptionToChk = Mid(ProfileDescriptionToChk, 8)
                                    TempString = Mid(ProfileDescriptionToChk_Unformatted, 1, 4)
                                ElseIf Mid(ProfileDescriptionToChk, 7, 1) = "-" Then
                                    ' Example with a 5-character code: in "BU022 - SASH" the "-"
                                    ' is at position 7, so the description becomes "SASH" and
                                    ' TempString becomes "BU022". If the "-" is at neither
                                    ' position, TempString stays empty and no match is possible.
                                    ProfileDescriptionToChk = Mid(ProfileDescriptionToChk, 9)
                                    TempString = Mid(ProfileDescriptionToChk_Unformatted, 1, 5)
                                End If

                                ' A typed "bu022" is upper-cased to "BU022" and matches the
                                ' TempString from the example above. That match fills in and locks
                                ' the description.
                                If TempString = ProfileEntryToChk.ToUpper Then
                                    ResultBar1 = "Yes"
                                End If

                                ' When the codes match, the description is filled from the profile
                                ' data and locked. When they do not match, it is left unlocked and
                                ' keeps whatever text it already had.
                                If ResultBar1 = "Yes" Then
                                    ComponentProfileDescription.CurrentStringValue = ProfileDescriptionToChk
                                    ComponentProfileDescription.Locked = True
                                    ComponentProfileDescription.CommonLocked = CommonLock.eUnlocked
                                Else
                                    ' When the code prefix does not match, the description is left
                                    ' for the user and is not overwritten.
                                    ComponentProfileDescription.Locked = False
                                    ComponentProfileDescription.CommonLocked = CommonLock.eUnlocked
                                End If
                            Else
                                ' With no usable profile data, the description is unlocked with an
                                ' override common lock.
                                ComponentProfileDescription.Locked = False
                                ComponentProfileDescription.CommonLocked = CommonLock.eOverride
                                CheckProfileBak = True
                            End If
                        End If
                    End If
                End If
            End If

            ' In list mode, the profile's description is parsed the same way as in free-entry
            ' mode. The parsed text is not assigned to any question in this branch.
            If LenghtType = "Select Profile from List" Then
                If Not (ComponentProfile Is Nothing) Then
                    If ComponentProfile.CurrentStringValue Is Nothing = False AndAlso ComponentProfile.Visible = True Then
                        Dim TempString As String
                        Dim SplitProfileDescription() As String
                        Dim CheckProfileBak As Object

                        ' The current string value of the selected profile is used as the key for
                        ' PKProfileData.
                        TempString = ComponentProfile.CurrentStringValue.ToString()


                        If Not TempString = "" Then
                            CheckProfileBak = False
                            SplitProfileDescription = Split(PKProfileData(SourceWindow, TempString), "|")

                            If UBound(SplitProfileDescription) > 0 Then
                                Dim ProfileDescriptionToChk As String
                                ProfileDescriptionToChk = Trim(SplitProfileDescription(1))


                                If Not ProfileDescriptionToChk = "UNKNOWN" And Not ProfileDescriptionToChk = "" Then
                                    If Mid(ProfileDescriptionToChk, 6, 1) = "-" Then
                                        ProfileDescriptionToChk = Mid(ProfileDescriptionToChk, 8)
                                    ElseIf Mid(ProfileDescriptionToChk, 7, 1) = "-" Then
                                        ProfileDescriptionToChk = Mid(ProfileDescriptionToChk, 9)
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' The profile list is rebuilt on every run: all answers are hidden, and only
                    ' those whose attribute 395 is "True" are shown again.
                    ComponentProfile.Visible = True
                    ComponentProfile.HideAllAnswers()
                    For Each CurrentAnswer In ComponentProfile.Answers
                        ' A profile answer whose attribute 439 lookup is "False" or empty goes
                        ' into the list used by ValidateInternalAnswers for ComponentProfile at
                        ' the end.
                        LookUpValue = PK_LookupAttribute(SourceWindow, "439", CurrentAnswer.BackendName, "-", "-")
                        If LookUpValue = "False" Or LookUpValue = "" Then
                            AllowedColorBalckendNamesCustom.Add(CurrentAnswer.BackendName)
                        End If

                        ' Only an exact "True" from attribute 395 shows the answer. Any other
                        ' value, including empty, leaves it hidden after HideAllAnswers.
                        LookUpValue = PK_LookupAttribute(SourceWindow, "395", CurrentAnswer.BackendName, "-", "-")
                        If LookUpValue = "True" Then
                            CurrentAnswer.Visible = True
                        End If
                    Next
                End If
            End If


            'check if there is a pre-fab color for the selected profile
            If QATranslate_IsTranslateAllowed(SourceWindow, 12) = True AndAlso Not (ComponentProfile.CurrentAnswer) Is Nothing AndAlso ComponentProfile.CurrentAnswerBackendName = "BU825" AndAlso Not (ComponentProfile.Answers("BU941")) Is Nothing AndAlso ComponentProfile.Answers("BU941").Visible = True Then
                ' When translate option 12 is allowed, a current answer of BU825 is swapped for
                ' BU941, but only if BU941 exists and survived the visibility filter above. The
                ' answer is then marked as a system default.
                ComponentProfile.CurrentAnswer = ComponentProfile.Answers("BU941")
                ComponentProfile.AnsweredBy = AnsweredBy.eSystemDefault
            End If
            If QATranslate_IsTranslateAllowed(SourceWindow, 29) = True AndAlso Not (ComponentProfile.CurrentAnswer) Is Nothing AndAlso ComponentProfile.CurrentAnswerBackendName = "B8336" AndAlso Not (ComponentProfile.Answers("B8335")) Is Nothing AndAlso ComponentProfile.Answers("B8335").Visible = True Then
                ' This is the same swap as above under option 29: B8336 becomes B8335 when B8335
                ' is visible.
                ComponentProfile.CurrentAnswer = ComponentProfile.Answers("B8335")
                ComponentProfile.AnsweredBy = AnsweredBy.eSystemDefault
            End If

            If QATranslate_IsTranslateAllowed(SourceWindow, 55) = True AndAlso Not (ComponentProfile.CurrentAnswer) Is Nothing AndAlso ComponentProfile.CurrentAnswerBackendName = "M1037" AndAlso Not (ComponentProfile.Answers("M1255")) Is Nothing AndAlso ComponentProfile.Answers("M1255").Visible = True Then
                ' This is the same swap under option 55: M1037 becomes M1255 when M1255 is
                ' visible.
                ComponentProfile.CurrentAnswer = ComponentProfile.Answers("M1255")
                ComponentProfile.AnsweredBy = AnsweredBy.eSystemDefault
            End If

            ' This validation is the only one in the method that receives SourceWindow instead of
            ' Nothing.
            ValidateCurrentQuestion(ComponentProfile, SourceWindow)
            CurrentProfile = ""

            ' From here on, CurrentProfile is either the backend value of the list answer or the
            ' entry text, which was upper-cased above when it was non-empty.
            If LenghtType = "Select Profile from List" Then
                CurrentProfile = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Component Profile", True, "")
            Else
                CurrentProfile = ComponentProfileEntry.CurrentStringValue
            End If
            ' Leaving here also skips the three closing ValidateInternalAnswers calls, because the
            ' method exits before reaching them.
            If CurrentProfile Is Nothing Then Exit Sub

            ' Attribute 396 returns a "::"-separated string, and its first part becomes the
            ' description when a "::" is present. Example: "ABC::XYZ" gives "ABC".
            LookUpValue = PK_LookupAttribute(SourceWindow, "396", CurrentProfile, "-", "-")
            CurrentProfileDescription = ""
            CurrentFinishType = ""
            CurrentColor = ""
            DefaultCurrentLength = 0
            If Not LookUpValue = "" Then
                ' When there is no "::" in the value, the whole lookup value is used.
                Dim SplitLookupString() As String = Split(LookUpValue, "::")
                If UBound(SplitLookupString) > 0 Then
                    CurrentProfileDescription = SplitLookupString(0)
                Else
                    CurrentProfileDescription = LookUpValue
                End If
            End If
            ' Whatever the attribute 396 lookup produced, CurrentProfileDescription is set to the
            ' profile code here. Every later comparison against codes such as BU022 or MW068
            ' therefore tests the profile code itself.
            CurrentProfileDescription = CurrentProfile

            ' CurrentLength stays 0 unless the group and its "Component Part Length" question both
            ' exist. It is compared with DefaultCurrentLength, which is 0, so the sash and horn
            ' checks below pass for any nonzero length. Example: a length of 36 differs from 0, so
            ' BU306 shows SashType.
            CurrentLength = 0
            If Not (SourceWindow.QuestionGroups("Extrusion Component Parts")) Is Nothing AndAlso Not (SourceWindow.QuestionGroups("Extrusion Component Parts").Questions("Component Part Length")) Is Nothing Then
                CurrentLength = SourceWindow.QuestionGroups("Extrusion Component Parts").Questions("Component Part Length").CurrentFloatValue
            End If


            ' A profile of "Other" skips all finish-type filtering, and the same guard is repeated
            ' on most blocks below.
            If Not (FinishType Is Nothing) And CurrentProfileDescription <> "Other" Then
                ' Three finishes form the baseline, and the later profile lists then narrow them.
                ' The order matters: BU134 is in both the Mica-removal list and the Anodized/Mill
                ' list, and the later HideAllAnswers wins, so BU134 ends with only Anodized and
                ' Mill Finish.
                FinishType.HideAllAnswers()
                ' These three are showing up everywhere.
                FinishType.Answers("70% Fluoropolymer").Visible = True
                FinishType.Answers("Mica 70% Fluoropolymer").Visible = True
                FinishType.Answers("Mill Finish").Visible = True

                FinishType.Visible = True

                ' Anodized is added when attribute 398 for the profile is "True". The lookup key
                ' does not depend on the loop answer, so every pass gives the same result.
                For Each CurrentAnswer In ComponentProfile.Answers
                    LookUpValue = PK_LookupAttribute(SourceWindow, "398", CurrentProfileDescription, "-", "-")
                    If LookUpValue = "True" Then
                        FinishType.Answers("Anodized").Visible = True
                    End If
                Next

                ' For MW068, MW074 and MW075, all three baseline finishes are removed, which
                ' leaves only what attribute 398 added.
                If CurrentProfileDescription = "MW068" Or CurrentProfileDescription = "MW074" Or CurrentProfileDescription = "MW075" Then
                    FinishType.Answers("70% Fluoropolymer").Visible = False
                    FinishType.Answers("Mica 70% Fluoropolymer").Visible = False
                    FinishType.Answers("Mill Finish").Visible = False
                End If
                If CurrentProfileDescription = "B0105" Or CurrentProfileDescription = "B0106" Or CurrentProfileDescription = "BU309" Or CurrentProfileDescription = "B5159" Or CurrentProfileDescription = "BU134" Or CurrentProfileDescription = "B1306" Or CurrentProfileDescription = "B1064" Or CurrentProfileDescription = "MW130" Or CurrentProfileDescription = "MW131" Then
                    FinishType.Answers("Mica 70% Fluoropolymer").Visible = False
                End If
                ' These profiles reset the list to Anodized and Mill Finish, discarding the
                ' baseline and any Anodized result from the lookup above. The Primed and Mill
                ' Finish checks below can still change it.
                If CurrentProfileDescription = "BU605" Or CurrentProfileDescription = "BU702" Or CurrentProfileDescription = "BU333" Or CurrentProfileDescription = "BU134" Or CurrentProfileDescription = "B1016" Or CurrentProfileDescription = "B1018" Or CurrentProfileDescription = "B1089" Or CurrentProfileDescription = "B1111" Or CurrentProfileDescription = "B1090" Or CurrentProfileDescription = "B1014" Or CurrentProfileDescription = "BU679" Or CurrentProfileDescription = "B1010" Or CurrentProfileDescription = "BU643" Then
                    FinishType.HideAllAnswers()
                    FinishType.Answers("Anodized").Visible = True
                    FinishType.Answers("Mill Finish").Visible = True
                End If
                ' These profiles are limited to Mill Finish, though the internal-user check below
                ' can still hide that answer too.
                If CurrentProfileDescription = "BU118" Or CurrentProfileDescription = "BU154" Or CurrentProfileDescription = "BU894" Or CurrentProfileDescription = "BU1010" Or CurrentProfileDescription = "B8303" Or CurrentProfileDescription = "MW029" Or CurrentProfileDescription = "MW031" Or CurrentProfileDescription = "MW032" Or CurrentProfileDescription = "MW034" Then
                    FinishType.HideAllAnswers()
                    FinishType.Answers("Mill Finish").Visible = True
                End If
                ' Primed is offered only when the answer exists in this question and attribute 402
                ' for the profile is "True".
                If FinishType.Answers("Primed") Is Nothing = False Then
                    For Each CurrentAnswer In ComponentProfile.Answers
                        LookUpValue = PK_LookupAttribute(SourceWindow, "402", CurrentProfileDescription, "-", "-")
                        If LookUpValue = "True" Then
                            FinishType.Answers("Primed").Visible = True
                        End If
                    Next
                End If
                ' Attribute 438 being "True" removes Mill Finish, even where a profile list above
                ' had just made it the only answer.
                If FinishType.Answers("Mill Finish") Is Nothing = False Then
                    For Each CurrentAnswer In ComponentProfile.Answers
                        LookUpValue = PK_LookupAttribute(SourceWindow, "438", CurrentProfileDescription, "-", "-")
                        If LookUpValue = "True" Then
                            FinishType.Answers("Mill Finish").Visible = False
                        End If
                    Next
                End If

                ' Mill Finish is hidden from users who are not internal, whatever the profile
                ' lists decided.
                If Not (FinishType.Answers("Mill Finish")) Is Nothing Then
                    If CC_IsInternal(SourceWindow) = False Then
                        FinishType.Answers("Mill Finish").Visible = False
                    End If
                End If

                ' ########################################################################
                ' Mill Finish for Component Parts, shows up for the internal team
                ' ########################################################################
                If FinishType.Answers("Mill Finish").Visible = True Then
                    ' Only a Mill Finish that is still visible after all the filters above is
                    ' added to the FinishType allow list passed to ValidateInternalAnswers.
                    AllowedFinishTypeBackendNames.Add("Mill Finish")
                End If


            End If

            ' FinishType is validated before its value is read, and that value decides which
            ' colors are offered.
            ValidateCurrentQuestion(FinishType, Nothing)
            Dim SelectedFinishtype As String = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Finish Type", True, "")


            ' The color answers are filtered by the finish type that has just been validated.
            If Not (Color Is Nothing) And CurrentProfileDescription <> "Other" Then

                ' With Mill Finish, this method neither shows nor rebuilds the Color answers.
                If Not SelectedFinishtype = "Mill Finish" Then
                    Color.Visible = True
                    Color.HideAllAnswers()

                    ' Each color is shown when attribute 10 for the pair of finish type and color
                    ' backend name is "True". Example: finish "Anodized" with color "Clear" is
                    ' looked up as that pair.
                    For Each CurrentAnswer In Color.Answers

                        LookUpValue = PK_LookupAttribute(SourceWindow, "10", SelectedFinishtype, CurrentAnswer.BackendName, "-")
                        If LookUpValue = "True" Then
                            CurrentAnswer.Visible = True
                        End If
                        ' "Custom" is shown for any finish whose name contains "70%" (both
                        ' fluoropolymer finishes) and for Anodized. This is checked once per color
                        ' but has the same effect each time.
                        If SelectedFinishtype.Contains("70%") = True Or SelectedFinishtype = "Anodized" Then
                            Color.Answers("Custom").Visible = True
                        End If
                        ' Preview images are set per finish family, so the same color name can get
                        ' a different image under another finish.
                        If SelectedFinishtype = "Mica 70% Fluoropolymer" Then
                            Select Case CurrentAnswer.BackendName
                                Case "Autumn Spice", "Cafe Noir", "Cashmere Pearl", "Driftwood", "Espresso", "Golden Harvest", "Hazelnut", "Pearlescent White", "Pesto"
                                    If CurrentAnswer.BackendName = "Autumn Spice" Then
                                        CurrentAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MAS.gif"
                                    ElseIf CurrentAnswer.BackendName = "Cafe Noir" Then
                                        CurrentAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MCN.gif"
                                    ElseIf CurrentAnswer.BackendName = "Cashmere Pearl" Then
                                        CurrentAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MCP.gif"
                                    ElseIf CurrentAnswer.BackendName = "Driftwood" Then
                                        CurrentAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MDW.gif"
                                    ElseIf CurrentAnswer.BackendName = "Espresso" Then
                                        CurrentAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MES.gif"
                                    ElseIf CurrentAnswer.BackendName = "Golden Harvest" Then
                                        CurrentAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MGH.gif"
                                    ElseIf CurrentAnswer.BackendName = "Hazelnut" Then
                                        CurrentAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MHZ.gif"
                                    ElseIf CurrentAnswer.BackendName = "Pearlescent White" Then
                                        CurrentAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MPW.gif"
                                    ElseIf CurrentAnswer.BackendName = "Pesto" Then
                                        CurrentAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MPT.gif"

                                    End If
                            End Select
                        ElseIf SelectedFinishtype = "70% Fluoropolymer" Then
                            Select Case CurrentAnswer.BackendName
                                Case "Antique Red", "Bayleaf", "Butterscotch", "Cape Cod", "Frosted Jade", "Kiwi", "Manchester", "Merlot", "Patriotic Blue", "Pumpkin Spice", "Sand", "Waterford"
                                    If CurrentAnswer.BackendName = "Antique Red" Then
                                        CurrentAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-AR.gif"
                                    ElseIf CurrentAnswer.BackendName = "Bayleaf" Then
                                        CurrentAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-BL.gif"
                                    ElseIf CurrentAnswer.BackendName = "Butterscotch" Then
                                        CurrentAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-BS.gif"
                                    ElseIf CurrentAnswer.BackendName = "Cape Cod" Then
                                        CurrentAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-CC.gif"
                                    ElseIf CurrentAnswer.BackendName = "Frosted Jade" Then
                                        CurrentAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-FJ.gif"
                                    ElseIf CurrentAnswer.BackendName = "Kiwi" Then
                                        CurrentAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-KI.gif"
                                    ElseIf CurrentAnswer.BackendName = "Manchester" Then
                                        CurrentAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MN.gif"
                                    ElseIf CurrentAnswer.BackendName = "Merlot" Then
                                        CurrentAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-ML.gif"
                                    ElseIf CurrentAnswer.BackendName = "Patriotic Blue" Then
                                        CurrentAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-PB.gif"
                                    ElseIf CurrentAnswer.BackendName = "Pumpkin Spice" Then
                                        CurrentAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-PS.gif"
                                    ElseIf CurrentAnswer.BackendName = "Sand" Then
                                        CurrentAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-SN.gif"
                                    ElseIf CurrentAnswer.BackendName = "Waterford" Then
                                        CurrentAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-WF.gif"
                                    End If
                            End Select
                        ElseIf SelectedFinishtype = "Anodized" Then
                            Select Case CurrentAnswer.BackendName
                                Case "Auburn", "Light Bronze", "Medium Bronze"
                                    If CurrentAnswer.BackendName = "Auburn" Then
                                        CurrentAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-AAU.gif"
                                    ElseIf CurrentAnswer.BackendName = "Light Bronze" Then
                                        CurrentAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-ALB.gif"
                                    ElseIf CurrentAnswer.BackendName = "Medium Bronze" Then
                                        CurrentAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-AMB.gif"
                                    End If
                            End Select
                        End If

                    Next

                End If

                ' These profile rules run after the attribute-driven filter and replace its
                ' result. Each one starts with HideAllAnswers, so a profile that matches more than
                ' one rule keeps only the last rule's colors.
                If (CurrentProfileDescription = "BU605" Or CurrentProfileDescription = "BU702" Or CurrentProfileDescription = "B1016" Or CurrentProfileDescription = "B1018" Or CurrentProfileDescription = "B1089" Or CurrentProfileDescription = "B1111" Or CurrentProfileDescription = "B1090" Or CurrentProfileDescription = "B1014" Or CurrentProfileDescription = "BU679") And SelectedFinishtype = "Anodized" Then
                    Color.HideAllAnswers()
                    Color.Answers("Clear").Visible = True
                    Color.Answers("Dark Bronze").Visible = True
                End If
                If CurrentProfileDescription = "BU643" And SelectedFinishtype = "Anodized" Then
                    Color.HideAllAnswers()
                    Color.Answers("Black").Visible = True
                    Color.Answers("Clear").Visible = True
                End If
                If CurrentProfileDescription = "BU333" And SelectedFinishtype = "Anodized" Then
                    Color.HideAllAnswers()
                    Color.Answers("Champagne").Visible = True
                End If
                If CurrentProfileDescription = "BU134" And SelectedFinishtype = "Anodized" Then
                    Color.HideAllAnswers()
                    Color.Answers("Dark Bronze").Visible = True
                End If
                If CurrentProfileDescription = "B1010" And SelectedFinishtype = "Anodized" Then
                    Color.HideAllAnswers()
                    Color.Answers("Clear").Visible = True
                End If
                ' For MW068, MW074 and MW075 with Anodized, Champagne and Brushed Aluminum are
                ' also added to the Color allow list used by ValidateInternalAnswers. Dark Bronze
                ' is shown but not added.
                If (CurrentProfileDescription = "MW068" Or CurrentProfileDescription = "MW074" Or CurrentProfileDescription = "MW075") And SelectedFinishtype = "Anodized" Then
                    Color.HideAllAnswers()
                    Color.Answers("Dark Bronze").Visible = True
                    Color.Answers("Champagne").Visible = True
                    Color.Answers("Brushed Aluminum").Visible = True
                    AllowedColorBackendNames.Add("Champagne")
                    AllowedColorBackendNames.Add("Brushed Aluminum")
                End If
                ' The MW130/MW131 list and the MW035/MW036 list differ only in that the latter
                ' also offers Silver.
                If (CurrentProfileDescription = "MW130" Or CurrentProfileDescription = "MW131") And SelectedFinishtype = "70% Fluoropolymer" Then
                    Color.HideAllAnswers()
                    Color.Answers("Bronze").Visible = True
                    Color.Answers("Cloud").Visible = True
                    Color.Answers("Midnight").Visible = True
                    Color.Answers("Sahara").Visible = True
                End If
                If (CurrentProfileDescription = "MW035" Or CurrentProfileDescription = "MW036") And SelectedFinishtype = "70% Fluoropolymer" Then
                    Color.HideAllAnswers()
                    Color.Answers("Bronze").Visible = True
                    Color.Answers("Cloud").Visible = True
                    Color.Answers("Midnight").Visible = True
                    Color.Answers("Sahara").Visible = True
                    Color.Answers("Silver").Visible = True
                End If

                ' The color is read before Color is validated, so it is the value stored at this
                ' point in the pass.
                Dim SelectedColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Color", True, "")

                ' Filters
                If SelectedColor.Contains("Custom") = True Then
                    ' The match is on "Custom" as a substring, so any color backend name
                    ' containing it opens the custom-color questions. Only exactly "Custom" also
                    ' opens the color-code question.
                    If Not (CustomColor Is Nothing) Then
                        CustomColor.Visible = True
                    End If

                    ' The approval question is shown only to internal users. And evaluates both
                    ' sides, so the internal check runs even when the question is missing.
                    If Not (CustomColorApproval Is Nothing) And CC_IsInternal(SourceWindow) = True Then
                        CustomColorApproval.Visible = True

                        ' A "Yes" approval shows the approver field locked and fills it with a
                        ' user time stamp from CustomString, but only when it is still empty.
                        ' Approval comments stay editable, and the two list add-on questions are
                        ' shown.
                        Dim SelectedColorApproval As String = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Custom Color Approval", True, "")
                        If Not (CustomColorApprovedBy Is Nothing) Then
                            Dim CustomColorApprovedByVal As String = CustomColorApprovedBy.CurrentStringValue ' 7/20/2015 pk2722
                            If SelectedColorApproval = "Yes" Then
                                CustomColorApprovedBy.Visible = True
                                CustomColorApprovedBy.Locked = True
                                CustomColorApprovedBy.CommonLocked = CommonLock.eUnlocked ' 7/21/2015 pk2722
                                ' An existing approver value is kept, so revisiting the form does
                                ' not restamp it.
                                If CustomColorApprovedByVal = "" Then ' 07/30/2015 pk2778
                                    CustomColorApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                                End If
                                ' 07/30/2015 pk2778
                                CustomColorApprovalComments.Visible = True
                                CustomColorApprovalComments.Locked = False ' 07/29/2015 pk2722
                                CustomColorApprovalComments.CommonLocked = CommonLock.eOverride
                                ' The vendor, quote and lead-time questions among the parameters
                                ' are not shown anywhere in this method.
                                CustomColorListAddon.Visible = True
                                CustomColorShippingSetupListAddon.Visible = True
                                ' Shop Made Color Code.
                                If SelectedColor = "Custom" Then
                                    ' The color-code question is shown only when the color backend
                                    ' name is exactly "Custom".
                                    CustomMilenixColorCode.Visible = True
                                End If

                            ElseIf SelectedColorApproval = "No" Then 'pk3152

                                ' A "No" approval clears the approver so that a stale stamp does
                                ' not remain.
                                CustomColorApprovedBy.CurrentStringValue = "" 'pk3152


                            End If

                        End If

                    Else  ' 2016-01-06 If BOM recheck Custom Color Approval PK3327
                        ' This branch runs for users who are not internal, or when the approval
                        ' question is missing. The approval is read with False as the fourth
                        ' argument, unlike the True used elsewhere.
                        Dim SelectedColorApproval As String = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Custom Color Approval", False, "")
                        ' When an existing approval is "Yes", the approver and comments are shown
                        ' and both are locked. The internal path leaves comments unlocked.
                        If SelectedColorApproval = "Yes" Then
                            CustomColorApprovedBy.Visible = True
                            CustomColorApprovedBy.Locked = True
                            CustomColorApprovedBy.CommonLocked = CommonLock.eUnlocked ' 7/21/2015 pk2722
                            CustomColorApprovalComments.Visible = True
                            CustomColorApprovalComments.Locked = True
                            CustomColorApprovalComments.CommonLocked = CommonLock.eUnlocked

                        End If
                    End If
                End If
            End If


            ' Performing validation
            ValidateCurrentQuestion(Color, Nothing)

            ' Radius depends on the stored Which Piece value, and Which Piece is narrowed further
            ' down by the Radius answer, so each reads the other's value as stored when this
            ' method reaches it.
            If Not (Radius Is Nothing) And CurrentProfileDescription <> "Other" Then
                Dim CurrentRadiusWhichPiece As String = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Which Piece", True, "")
                ' Radius is shown for any profile outside this list. A profile inside it still
                ' shows Radius when Which Piece is "Head/Top". Example: B1010 with "Head/Top"
                ' shows Radius.
                If Not (CurrentProfileDescription = "B843" Or CurrentProfileDescription = "BU922" Or CurrentProfileDescription = "B0105" Or CurrentProfileDescription = "B0106" Or CurrentProfileDescription = "BU904" Or CurrentProfileDescription = "BU104" Or CurrentProfileDescription = "BU134" Or CurrentProfileDescription = "B1111" Or CurrentProfileDescription = "B1010" Or CurrentProfileDescription = "B1016" Or CurrentProfileDescription = "B1018" Or CurrentProfileDescription = "B1089" Or CurrentProfileDescription = "B1090" Or CurrentProfileDescription = "B1014" Or CurrentProfileDescription = "BU679" Or CurrentProfileDescription = "MW068" Or CurrentProfileDescription = "MW074" Or CurrentProfileDescription = "MW075" Or CurrentProfileDescription = "MW130" Or CurrentProfileDescription = "MW131") Or (CurrentRadiusWhichPiece = "Head/Top") Then
                    Radius.Visible = True
                    ' MW130 never shows Radius, even with "Head/Top". This test uses
                    ' CurrentProfile, which holds the same code as CurrentProfileDescription here.
                    If CurrentProfile = "MW130" Then
                        Radius.Visible = False
                    End If
                End If
            End If
            ValidateCurrentQuestion(Radius, Nothing)

            ' A "Yes" radius shows the description question below and also suppresses the length
            ' list, top miter, and every Which Piece answer except Head/Top.
            Dim SelectedRadius As String = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Radius", True, "")
            If Not (RadiusDescription Is Nothing) Then
                If SelectedRadius = "Yes" Then
                    RadiusDescription.Visible = True
                End If
            End If
            ValidateCurrentQuestion(RadiusDescription, Nothing)


            ' ResultBar is reset here but not read again in this method.
            ResultBar = False
            CurrentCutLength = 0
            If Not (CurrentProfile Is Nothing) And CurrentProfileDescription <> "Other" Then
                ' BU828, BU859, B8335 and B8336 get no length filtering. B0105 and B0106 go to the
                ' roll branch below.
                If Not (CurrentProfileDescription = "BU828" Or CurrentProfileDescription = "BU859" Or CurrentProfileDescription = "B8335" Or CurrentProfileDescription = "B8336" Or CurrentProfileDescription = "B0105" Or CurrentProfileDescription = "B0106") Then
                    ' A radiused part skips the standard length list altogether.
                    If Not (SelectedRadius = "Yes") Then
                        ' The color key for the default-length lookup is the color backend value.
                        ' " Anodized" is appended for anodized finishes, and "Mill" replaces it
                        ' for Mill Finish or the listed profiles.
                        Dim ColorBak As String = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Color", True, "")
                        Dim DefaultLengtharray() As String
                        If SelectedFinishtype = "Anodized" Then
                            ColorBak = ColorBak & " " & SelectedFinishtype

                        End If
                        ' These profiles always use "Mill" as the color key, whatever finish and
                        ' color are chosen.
                        If SelectedFinishtype = "Mill Finish" Or CurrentProfileDescription = "BU870" Or CurrentProfileDescription = "B8809" Or CurrentProfileDescription = "B8810" Or CurrentProfileDescription = "B8818" Or CurrentProfileDescription = "B8819" Or CurrentProfileDescription = "B8822" Or CurrentProfileDescription = "B8823" Then
                            ColorBak = "Mill"
                        End If
                        ' PKPartsReturnDefaultLengths returns a "|"-separated list of display
                        ' lengths. Splitting an empty string gives one empty element, which is
                        ' what the check below detects.
                        DefaultLengtharray = Split(PKPartsReturnDefaultLengths(SourceWindow, CurrentProfileDescription, ColorBak), "|")
                        ' When no lengths are found, the lookup is retried without the suffix.
                        ' Example: "Clear Anodized" returns nothing, so "Clear" is tried.
                        If DefaultLengtharray.Length = 1 AndAlso DefaultLengtharray(0) = "" Then
                            Dim TempColorBak As String = ColorBak.Replace(" Anodized", "")
                            DefaultLengtharray = Split(PKPartsReturnDefaultLengths(SourceWindow, CurrentProfileDescription, TempColorBak), "|")
                        End If


                        ' Only Length answers whose DisplayName exactly equals a returned entry
                        ' are shown. Entries with no matching answer are ignored.
                        Length.HideAllAnswers()

                        For y As Integer = 0 To UBound(DefaultLengtharray)

                            For Each CurrentAnswer In Length.Answers

                                If CurrentAnswer.DisplayName = DefaultLengtharray(y) Then
                                    CurrentAnswer.Visible = True

                                End If

                            Next
                        Next

                        ' "Specify" is always offered next to the default lengths, so a custom cut
                        ' is possible even when the lookup returns nothing.
                        Length.Answers.SetVisible(True, "Specify")
                        Length.Visible = True
                        ValidateCurrentQuestion(Length, Nothing)
                        ' The length is read after validation, so a selection that is no longer
                        ' visible is not used here.
                        Dim SelectedLength As String = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Length", True, "")
                        If SelectedLength = "Specify" Then
                            CutLength.Visible = True
                            If Not (CutLength Is Nothing) Then
                                ' With "Specify", the cut length comes from the float value of the
                                ' "Cut Length" question.
                                CurrentCutLength = SourceWindow.QuestionGroups("Extrusion Component Parts").Questions("Cut Length").CurrentFloatValue
                            End If


                        ElseIf SelectedLength <> "" Then
                            ' A standard length is converted from its fractional text with
                            ' Frac2Num.
                            CurrentCutLength = Frac2Num(SelectedLength)
                        End If
                    End If
                ElseIf CurrentProfileDescription = "B0105" Or CurrentProfileDescription = "B0106" Then
                    ' B0105 and B0106 are sold only as a 50' roll, and that is the only Length
                    ' answer shown for them.
                    Length.Visible = True
                    Length.HideAllAnswers()
                    Length.Answers.SetVisible(True, "50' Roll")
                End If
            End If

            ' CutLength is validated even when the branch above did not show it.
            ValidateCurrentQuestion(CutLength, Nothing)

            If Not (SashType Is Nothing) And CurrentProfileDescription <> "Other" Then
                ' BU306 shows SashType only when the part length is nonzero, per the CurrentLength
                ' comparison above. BU022, BU024, BU026 and BU028 always show it.
                If CurrentProfileDescription = "BU022" Or CurrentProfileDescription = "BU026" Or CurrentProfileDescription = "BU028" Or CurrentProfileDescription = "BU024" Or (CurrentProfileDescription = "BU306" And Not (CurrentLength = DefaultCurrentLength)) Then
                    SashType.Visible = True
                    ' Each profile gets its own subset of sash positions. BU022 gets all six, and
                    ' BU306 gets only Top and Bottom.
                    If CurrentProfileDescription = "BU026" Then
                        SashType.HideAllAnswers()
                        SashType.Answers("Top Sash").Visible = True
                        SashType.Answers("Slider Inactive Right").Visible = True
                        SashType.Answers("Slider Inactive Left (Reverse)").Visible = True
                    ElseIf CurrentProfileDescription = "BU028" Then
                        SashType.HideAllAnswers()
                        SashType.Answers("Bottom Sash").Visible = True
                        SashType.Answers("Slider Active Right (Reverse)").Visible = True
                        SashType.Answers("Slider Active Left").Visible = True
                    ElseIf CurrentProfileDescription = "BU024" Then
                        SashType.HideAllAnswers()
                        SashType.Answers("Top Sash").Visible = True
                        SashType.Answers("Slider Inactive Right").Visible = True
                        SashType.Answers("Slider Inactive Left (Reverse)").Visible = True
                        SashType.Answers("Slider Active Right (Reverse)").Visible = True
                        SashType.Answers("Slider Active Left").Visible = True
                    ElseIf CurrentProfileDescription = "BU022" Then
                        SashType.HideAllAnswers()
                        SashType.Answers("Top Sash").Visible = True
                        SashType.Answers("Bottom Sash").Visible = True
                        SashType.Answers("Slider Inactive Right").Visible = True
                        SashType.Answers("Slider Inactive Left (Reverse)").Visible = True
                        SashType.Answers("Slider Active Right (Reverse)").Visible = True
                        SashType.Answers("Slider Active Left").Visible = True
                    ElseIf CurrentProfileDescription = "BU306" Then
                        SashType.HideAllAnswers()
                        SashType.Answers("Top Sash").Visible = True
                        SashType.Answers("Bottom Sash").Visible = True
                    End If

                End If
            End If

            ' SashType is validated before Which Piece is built, because the second Which Piece
            ' block reads it.
            ValidateCurrentQuestion(SashType, Nothing)

            If Not (WhichPiece Is Nothing) And CurrentProfileDescription <> "Other" Then
                ' For these profiles all pieces are shown first, and the head and sill are then
                ' removed for most of them. BU013 loses only Sill/Bottom.
                If CurrentProfileDescription = "BU013" Or CurrentProfileDescription = "BU015" Or CurrentProfileDescription = "BU022" Or CurrentProfileDescription = "BU023" Or CurrentProfileDescription = "BU828" Or CurrentProfileDescription = "BU859" Or CurrentProfileDescription = "B1004" Or CurrentProfileDescription = "BU626" Then
                    WhichPiece.Visible = True
                    WhichPiece.ShowAllAnswers()
                    If CurrentProfileDescription = "BU022" Or CurrentProfileDescription = "BU023" Or CurrentProfileDescription = "BU828" Or CurrentProfileDescription = "B1004" Or CurrentProfileDescription = "BU859" Or CurrentProfileDescription = "BU626" Then
                        WhichPiece.Answers("Head/Top").Visible = False
                        WhichPiece.Answers("Sill/Bottom").Visible = False
                    ElseIf CurrentProfileDescription = "BU013" Or CurrentProfileDescription = "BU670" Then
                        WhichPiece.Answers("Sill/Bottom").Visible = False
                    End If
                End If
                ' A "Yes" radius leaves Head/Top as the only answer. This runs for any profile
                ' that is not "Other", but on its own it does not make the question visible.
                If SelectedRadius = "Yes" Then
                    WhichPiece.HideAllAnswers()
                    WhichPiece.Answers("Head/Top").Visible = True
                End If
            End If
            ' The second rule applies when attribute 409 is "True", attribute 410 is not "True",
            ' the profile is not BU306, and the length is "Specify". It starts again from
            ' ShowAllAnswers, so it replaces the answer set from the first block.
            If Not (WhichPiece Is Nothing) And CurrentProfileDescription <> "Other" Then
                Dim CurrentLength1 As String = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Length", True, "")
                If PK_LookupAttribute(SourceWindow, "409", CurrentProfileDescription, "-", "-") = "True" And Not (PK_LookupAttribute(SourceWindow, "410", CurrentProfileDescription, "-", "-") = "True") And Not CurrentProfileDescription = "BU306" And CurrentLength1 = "Specify" Then
                    WhichPiece.Visible = True
                    WhichPiece.ShowAllAnswers()

                    Dim CurrentSashType1 As String = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Sash Type", True, "")
                    Dim CurrentWhichPiece1 As String = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Which Piece", True, "")
                    ' For these profiles only the side pieces remain.
                    If CurrentProfileDescription = "B820S" Or CurrentProfileDescription = "B802S" Or CurrentProfileDescription = "BU023" Or CurrentProfileDescription = "BU828" Or CurrentProfileDescription = "B1004" Or CurrentProfileDescription = "B842S" Or CurrentProfileDescription = "BU325" Or CurrentProfileDescription = "BU312" Or CurrentProfileDescription = "BU336" Or CurrentProfileDescription = "50584" Then
                        WhichPiece.Answers("Head/Top").Visible = False
                        WhichPiece.Answers("Sill/Bottom").Visible = False
                    End If
                    ' For these profiles only the sill is removed, so the head and sides remain.
                    If CurrentProfileDescription = "B821" Or CurrentProfileDescription = "BU920" Or CurrentProfileDescription = "BU013" Or CurrentProfileDescription = "BU024" Or CurrentProfileDescription = "BU300" Or CurrentProfileDescription = "BU608" Or CurrentProfileDescription = "B820" Or CurrentProfileDescription = "BU919" Or CurrentProfileDescription = "B822S" Or CurrentProfileDescription = "B822" Or CurrentProfileDescription = "BU921" Or CurrentProfileDescription = "BU510" Or CurrentProfileDescription = "BU600" Or CurrentProfileDescription = "BU601" Or CurrentProfileDescription = "BU602" Or CurrentProfileDescription = "BU603" Or CurrentProfileDescription = "BU604" Or CurrentProfileDescription = "BU700" Or CurrentProfileDescription = "BU319" Or CurrentProfileDescription = "MW130" Or CurrentProfileDescription = "BU670" Then
                        WhichPiece.Answers("Sill/Bottom").Visible = False
                    End If

                    ' BU022 used as a top or bottom sash loses the head and sill pieces.
                    If CurrentProfileDescription = "BU022" And (CurrentSashType1 = "Top Sash" Or CurrentSashType1 = "Bottom Sash") Then
                        WhichPiece.Answers("Head/Top").Visible = False
                        WhichPiece.Answers("Sill/Bottom").Visible = False
                    End If

                    If CurrentProfileDescription = "BU306" And CurrentSashType1 = "Top Sash" Then
                        WhichPiece.Answers("Sill/Bottom").Visible = False
                    End If

                    If CurrentProfileDescription = "BU306" And CurrentSashType1 = "Bottom Sash" Then
                        WhichPiece.Answers("Head/Top").Visible = False
                        WhichPiece.Answers("Sill/Bottom").Visible = False
                    End If

                    If CurrentProfileDescription = "B8300" Or CurrentProfileDescription = "BU322" Then
                        WhichPiece.Answers("Sill/Bottom").Visible = False
                    End If

                    ' The radius rule is applied again here, because ShowAllAnswers above would
                    ' otherwise bring back the pieces that a radiused part cannot use.
                    If SelectedRadius = "Yes" Then
                        WhichPiece.HideAllAnswers()
                        WhichPiece.Answers("Head/Top").Visible = True
                    End If
                End If
            End If


            ' Which Piece is validated before the type-of-unit and nosing rules read it.
            ValidateCurrentQuestion(WhichPiece, Nothing)

            ' Lookup Question
            If Not (NotchforCasing Is Nothing) And CurrentProfileDescription <> "Other" Then
                ' The casing notch question follows attribute 407. BU893 and BU894 are then
                ' limited to "No Notch" and the two B822 notches.
                If PK_LookupAttribute(SourceWindow, "407", CurrentProfileDescription, "-", "-") = "True" Then
                    NotchforCasing.Visible = True
                    If CurrentProfileDescription = "BU894" Or CurrentProfileDescription = "BU893" Then
                        NotchforCasing.HideAllAnswers()
                        NotchforCasing.Answers("No Notch").Visible = True
                        NotchforCasing.Answers("Notch for B822 3-1/2"" Flat Casing").Visible = True
                        NotchforCasing.Answers("Notch for B822M 3-1/2"" Flat Casing (Mitered)").Visible = True
                    End If
                End If
            End If


            ValidateCurrentQuestion(NotchforCasing, Nothing)

            If Not (NotchforBackband Is Nothing) And CurrentProfileDescription <> "Other" Then
                Dim CurrentNotchforCasing As String = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Notch For Casing", True, "")
                ' The backband question is shown only for the two mitered flat-casing notches.
                If CurrentNotchforCasing = "Notch for B822M 3-1/2"" Flat Casing (Mitered)" Or CurrentNotchforCasing = "Notch for B860M 2"" Flat Casing (Mitered)" Then
                    NotchforBackband.Visible = True
                End If
            End If

            ValidateCurrentQuestion(NotchforBackband, Nothing)

            If Not (UsedForExtendedHorns Is Nothing) And CurrentProfileDescription <> "Other" Then
                ' This question applies only to B8330, and only when the part length is nonzero,
                ' per the comparison noted above.
                If CurrentProfileDescription = "B8330" And Not (CurrentLength = DefaultCurrentLength) Then
                    UsedForExtendedHorns.Visible = True
                End If
            End If

            ValidateCurrentQuestion(UsedForExtendedHorns, Nothing)

            If Not (TopMiter Is Nothing) And CurrentProfileDescription <> "Other" Then
                ' Top miter needs attribute 406 to be "True" and no radius.
                If PK_LookupAttribute(SourceWindow, "406", CurrentProfileDescription, "-", "-") = "True" And Not (SelectedRadius = "Yes") Then
                    TopMiter.Visible = True
                    ' "90 Degree Miter w/ Fab" is kept only for B822, B822S and BU921.
                    If Not (CurrentProfileDescription = "B822" Or CurrentProfileDescription = "B822S" Or CurrentProfileDescription = "BU921") Then

                        TopMiter.Answers("90 Degree Miter w/ Fab").Visible = False
                    End If
                End If
            End If
            ValidateCurrentQuestion(TopMiter, Nothing)

            If Not (TypeOfUnit Is Nothing) And CurrentProfileDescription <> "Other" Then
                Dim WhichPieceTou As String = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Which Piece", True, "")
                ' Type of unit appears only for side pieces of profiles whose attribute 403 is
                ' "True". BU670 and BU902 then offer only the traditional inswing door.
                If (WhichPieceTou = "Left Side (OSV)" Or WhichPieceTou = "Right Side (OSV)") And PK_LookupAttribute(SourceWindow, "403", CurrentProfileDescription, "-", "-") = "True" Then
                    TypeOfUnit.Visible = True
                    TypeOfUnit.ShowAllAnswers()
                    If CurrentProfileDescription = "BU670" Or CurrentProfileDescription = "BU902" Then
                        TypeOfUnit.HideAllAnswers()
                        TypeOfUnit.Answers("Traditional Inswing Door").Visible = True
                    End If
                End If
            End If
            ValidateCurrentQuestion(TypeOfUnit, Nothing)

            If Not (FabForHoles Is Nothing) Then
                ' Holes fabrication applies only to these profiles with a specified length. This
                ' rule has no "Other" guard and reads Length's current string value directly
                ' rather than its backend value.
                If CurrentProfileDescription = "B1010" Or CurrentProfileDescription = "B1014" Or CurrentProfileDescription = "B1016" Or CurrentProfileDescription = "B1018" Or CurrentProfileDescription = "B1089" Or CurrentProfileDescription = "B1090" Or CurrentProfileDescription = "BU679" Then
                    If Length.CurrentStringValue = "Specify" Then
                        FabForHoles.Visible = True
                    End If
                End If
            End If
            ValidateCurrentQuestion(FabForHoles, Nothing)

            If Not (MiterBottomForSill Is Nothing) And CurrentProfileDescription <> "Other" Then
                ' The sill options depend on the "Type of Unit (Bottom Angle)" answer. A Garden
                ' Aire sliding door is limited to Fiberglass.
                Dim TypeOfUnitBotAng As String = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Type of Unit (Bottom Angle)", True, "")
                If TypeOfUnitBotAng = "Traditional Inswing Door" Or TypeOfUnitBotAng = "Manor Outswing Door" Or TypeOfUnitBotAng = "Garden Aire Sliding Door" Then
                    MiterBottomForSill.Visible = True
                    If TypeOfUnitBotAng = "Garden Aire Sliding Door" Then
                        MiterBottomForSill.HideAllAnswers()
                        MiterBottomForSill.Answers("Fiberglass").Visible = True
                    End If
                    ' For the outswing door, the edge-glue wood options are removed.
                    If TypeOfUnitBotAng = "Manor Outswing Door" Then
                        MiterBottomForSill.Answers("Oak - Edge Glue").Visible = False
                        MiterBottomForSill.Answers("Mahogany - Edge Glue").Visible = False
                        MiterBottomForSill.Answers("Mahogany - No Edge Glue").Visible = False
                        ' This test uses the backend name of the list profile answer, not
                        ' CurrentProfile, so in free-entry mode it sees whatever the list question
                        ' currently holds.
                        Select Case ComponentProfile.CurrentAnswerBackendName
                            Case "BU919", "B820", "B860", "BU924", "BU900", "B821", "BU920", "B822", "BU921", "BU917", "BU864", "B842S", "BU865", "BU929", "BU866", "BU942", "B8329"
                                MiterBottomForSill.Answers.SetVisible(False, "Adjustable Wood Cap")
                                MiterBottomForSill.Answers.SetVisible(False, "Fiberglass")
                        End Select
                    End If

                    ' For the inswing door, the plain Oak, Mahogany and Aluminum sills are
                    ' removed.
                    If TypeOfUnitBotAng = "Traditional Inswing Door" Then
                        MiterBottomForSill.Answers("Oak").Visible = False

                        MiterBottomForSill.Answers("Mahogany").Visible = False
                        MiterBottomForSill.Answers("Aluminum").Visible = False
                        ' For the listed profiles the same profile test also removes the ADA
                        ' option and Fiberglass.
                        Select Case ComponentProfile.CurrentAnswerBackendName
                            Case "BU919", "B820", "B860", "BU924", "BU900", "B821", "BU920", "B822", "BU921", "BU917", "BU864", "B842S", "BU865", "BU929", "BU866", "BU942", "B8329"
                                MiterBottomForSill.Answers.SetVisible(False, "ADA-Compliant w/o Thermal Break")
                                MiterBottomForSill.Answers.SetVisible(False, "Fiberglass")
                        End Select
                    End If
                End If
            End If
            ValidateCurrentQuestion(MiterBottomForSill, Nothing)

            If Not (MiterBottomForNosing Is Nothing) And CurrentProfileDescription <> "Other" Then
                Dim WhichPieceNosing As String = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Which Piece", True, "")
                Dim TypeOfUnitNosing As String = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Type of Unit (Bottom Angle)", True, "")

                ' Nosing mitering needs a side piece, attribute 403 set to "True", and a type of
                ' unit of "Window". This shares the side-piece and 403 conditions of the
                ' type-of-unit rule above.
                If (WhichPieceNosing = "Left Side (OSV)" Or WhichPieceNosing = "Right Side (OSV)") And PK_LookupAttribute(SourceWindow, "403", CurrentProfileDescription, "-", "-") = "True" AndAlso TypeOfUnitNosing = "Window" Then
                    MiterBottomForNosing.Visible = True
                End If
            End If
            ValidateCurrentQuestion(MiterBottomForNosing, Nothing)

            If Not (MiteredEnds Is Nothing) And CurrentProfileDescription <> "Other" Then
                ' Mitered ends apply only to B1064.
                If CurrentProfileDescription = "B1064" Then
                    MiteredEnds.Visible = True
                End If
            End If
            ValidateCurrentQuestion(MiteredEnds, Nothing)

            ' Hardware prep and lock handle location apply only to BU626. The lock handle also
            ' needs a prep other than "None" or empty.
            If CurrentProfile = "BU626" Then
                If Not (PrepforHardware Is Nothing) Then
                    PrepforHardware.Visible = True
                End If
            End If
            ValidateCurrentQuestion(PrepforHardware, Nothing)

            Dim CurrentPrepforHardware As String = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Prep for Hardware", True, "")
            ' The prep value is read after PrepforHardware is validated, so a hidden prep reads as
            ' empty and keeps the lock handle hidden.
            If CurrentProfile = "BU626" And Not (CurrentPrepforHardware = "None") And Not (CurrentPrepforHardware = "") Then
                If Not (LockHandleLocation Is Nothing) Then
                    LockHandleLocation.Visible = True
                End If
            End If
            ValidateCurrentQuestion(LockHandleLocation, Nothing)

            ' Tape is offered when a description contains both "PDL" and "BAR", or contains
            ' "K-BAR", or when the profile is B1315. Both the stored description answer and
            ' CustomString("ReturnProfileDescription") are checked. Example: "PDL BAR 1/2"
            ' qualifies.
            Dim ComponentProfileDescriptionData As String = GetQuestionCurrentBackEndValue(SourceWindow, "Extrusion Component Parts", "Component Profile Description", True, "")
            Dim ReturnComponentDescription As String = CustomString("ReturnProfileDescription", SourceWindow.ParentCommon, SourceWindow)
            If (ComponentProfileDescriptionData.Contains("PDL") And ComponentProfileDescriptionData.Contains("BAR")) Or (ReturnComponentDescription.Contains("PDL") And ReturnComponentDescription.Contains("BAR")) Or (ComponentProfileDescriptionData.Contains("K-BAR")) Or (ReturnComponentDescription.Contains("K-BAR")) Or (CurrentProfileDescription = "B1315") Then

                If Not (TapeApplied Is Nothing) Then
                    TapeApplied.Visible = True
                End If

                ' TapeApplied is validated only inside this branch, unlike the other questions,
                ' which are validated whether or not they were shown.
                ValidateCurrentQuestion(TapeApplied, Nothing)
            End If

            ' Quantity is shown for every valid extrusion that gets this far, whatever the
            ' profile.
            If Not (Quantity Is Nothing) Then Quantity.Visible = True
            ValidateCurrentQuestion(Quantity, Nothing)


        End If


        ' These calls run whether or not ValidExtrusions was True, but not after the early exit on
        ' a missing profile. Each question gets its own allow list built above.
        ValidateInternalAnswers(SourceWindow, ComponentProfile, AllowedColorBalckendNamesCustom)
        ValidateInternalAnswers(SourceWindow, FinishType, AllowedFinishTypeBackendNames)
        ValidateInternalAnswers(SourceWindow, Color, AllowedColorBackendNames)

    End Sub

End Class
