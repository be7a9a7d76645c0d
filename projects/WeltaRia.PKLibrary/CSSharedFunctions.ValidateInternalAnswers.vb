Imports System.Web
Imports ZALDETIA.VSAPLibrary
Imports TormeVex
Imports System.Xml

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

    Public Const MilenixInternalQAIconURL_Default As String = "QA\Milenix\Images\General\DefaultInternalIcon.jpg"

    ''' <summary>
    ''' Method for use in PK205.  Adds Milenix tags as required to internal options
    ''' </summary>
    ''' <param name="SourceWindow">AWindow to test</param>
    ''' <param name="oQuestion">The Question to check for internal answers</param>
    ''' <param name="InternalAnswersBackendNames">The list of additional internal answers used in Milenix (listed as strings of the backend names)</param>
    ''' <param name="DefaultInternalAnswersBackendNames">The list of default internal answers used in Milenix - answers which are set up always to be visible to specific people/logins</param>
    ''' <remarks></remarks>
    Public Shared Sub ValidateInternalAnswers(ByVal SourceWindow As AWindow, ByRef oQuestion As Question, ByVal InternalAnswersBackendNames As List(Of String), ByVal DefaultInternalAnswersBackendNames As List(Of String))
        ' Any Nothing argument leaves everything unchanged.
        If SourceWindow Is Nothing Or oQuestion Is Nothing Or InternalAnswersBackendNames Is Nothing Or DefaultInternalAnswersBackendNames Is Nothing Then Exit Sub
        Dim internalquestionAnswer As Answer = oQuestion.CurrentAnswer

        Dim bUserIsAuthorized, bComponentBackOrder, bAddedBlankAnswers, bOptionVisible, bDefaultOptionVisible As Boolean
        bUserIsAuthorized = CC_IsInternal(SourceWindow)
        bComponentBackOrder = CC_IsAuthComponentBackOrder(SourceWindow)
        bOptionVisible = False
        bDefaultOptionVisible = False
        bAddedBlankAnswers = False

        ' Built once per call and used both to tag internal answers and to recognise the link to
        ' remove, so both uses see the same value.
        Dim InternalInfoLink As String = GetInfoLinkURL("Internalinfolink.pdf")

        'Loop through answer list to verify that full list of internal answers are visible
        'Hide or Show Non Default Internal Answers
        For Each Ans As Answer In oQuestion.GetVisibleAnswers
            ' True as soon as one visible answer is not internal, meaning a public option exists
            ' to fall back on. Example: visible {"Std", "IntA"} with internal {"IntA"} gives True.
            ' Visible {"IntA"} alone, or no visible answers, leaves it False.
            If Not InternalAnswersBackendNames.Contains(Ans.BackendName) Then bAddedBlankAnswers = True
        Next

        ' Iterates all answers, hidden ones included, so tags are also set on answers that become
        ' visible later.
        For Each ans As Answer In oQuestion.Answers
            If InternalAnswersBackendNames.Contains(ans.BackendName) Then
                'Reset the icon, message and heading for Internal Options
                If DefaultInternalAnswersBackendNames.Contains(ans.BackendName) Then
                    ans.InfoLinkIconURL = MilenixInternalQAIconURL_Default
                Else
                    ans.InfoLinkIconURL = MilenixInternalQAIconURL
                End If
                ans.InfoLinkToolTipMessage = MilenixInternalQAMessage
                ans.InfoLinkURL = InternalInfoLink

                'Code to hide internal answers to users not authorized to see them
                'Code to automatically remove hidden internal answer selection in window currentanswer
                If bUserIsAuthorized = False OrElse (ans.BackendName = "Component Back-Order" And bComponentBackOrder = False) Then
                    ' The answer held in internalquestionAnswer is never hidden on this branch, so
                    ' an existing internal selection survives for an unauthorised user.
                    If internalquestionAnswer Is Nothing OrElse internalquestionAnswer.BackendName <> ans.BackendName Then
                        ' A default internal answer stays visible when no public option exists, so
                        ' the question still has something to show. Other internal answers are
                        ' hidden either way.
                        If bAddedBlankAnswers OrElse DefaultInternalAnswersBackendNames.Contains(ans.BackendName) = False Then
                            ans.Visible = False
                        End If
                    ElseIf Not internalquestionAnswer Is Nothing AndAlso internalquestionAnswer.BackendName = ans.BackendName AndAlso bAddedBlankAnswers = False AndAlso DefaultInternalAnswersBackendNames.Contains(ans.BackendName) = True Then
                        ' When the current answer is a default internal one and no public option
                        ' exists, the whole question is hidden instead of the answer.
                        oQuestion.Visible = False
                    End If

                    'Automatically resets current answer to a default option selected by admin, if available
                    Dim ht As Hashtable = SourceWindow.ParentWindowset.PropertyBag
                    If ht IsNot Nothing Then
                        ' The key is the windowset ID followed by a fixed suffix. It must match
                        ' the key written elsewhere character for character, or the user-triggered
                        ' branch never runs.
                        Dim htKey As String = SourceWindow.ParentWindowset.ID.ToString() & " User Triggered PK205 SyncWindowset"
                        If ht.Contains(htKey) = True Then
                            Dim htValue = ht(htKey)
                            ' CType throws if the stored value cannot convert to Boolean, so
                            ' whatever writes this key must store a Boolean or a convertible
                            ' value.
                            Dim bUserTriggered As Boolean = CType(htValue, Boolean)
                            If bUserTriggered Then
                                ' Marking the hidden current answer as answered by User lets the
                                ' AnsweredBy test after the loop switch it to a public answer.
                                If oQuestion.CurrentAnswer IsNot Nothing AndAlso oQuestion.CurrentAnswer Is ans Then oQuestion.AnsweredBy = AnsweredBy.User
                                If bAddedBlankAnswers Then
                                    ' In a user-triggered sync with a public option available, the
                                    ' internal answer is hidden even if it is the current one.
                                    ans.Visible = False
                                Else
                                    If DefaultInternalAnswersBackendNames.Contains(ans.BackendName) Then
                                        If oQuestion.CurrentAnswer IsNot Nothing Then
                                            ' Only the local tracker moves to this default
                                            ' internal answer, and oQuestion.CurrentAnswer is
                                            ' unchanged. The tracker then drives the question
                                            ' icon, and later answers in the loop are compared
                                            ' against it.
                                            If DefaultInternalAnswersBackendNames.Contains(oQuestion.CurrentAnswerBackendName) = False Then internalquestionAnswer = ans
                                        End If
                                    Else
                                        ans.Visible = False
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                'Detects if an internal option is currently chosen for question infolink changes
                If internalquestionAnswer IsNot Nothing AndAlso internalquestionAnswer.BackendName = ans.BackendName AndAlso ans.Visible Then
                    ' Flags are set only when the tracked answer is this one and is still visible
                    ' after hiding, so a hidden selection leaves no question icon.
                    If DefaultInternalAnswersBackendNames.Contains(ans.BackendName) Then
                        bDefaultOptionVisible = True
                    Else
                        bOptionVisible = True
                    End If
                End If

            Else
                'Resets the icon, message and heading for non Internal Options
                If ans.InfoLinkIconURL = MilenixInternalQAIconURL Or ans.InfoLinkIconURL = MilenixInternalQAIconURL_Default Then ans.InfoLinkIconURL = Nothing
                ' Only values this method sets are cleared, so infolinks that other code placed on
                ' public answers are kept.
                If ans.InfoLinkToolTipMessage = MilenixInternalQAMessage Then ans.InfoLinkToolTipMessage = Nothing
                If ans.InfoLinkURL = InternalInfoLink Then ans.InfoLinkURL = Nothing
            End If
        Next

        'Resets the icon, message and heading if visible options are no longer internal
        'Otherwise, logic to set up icon, message and heading for the question
        If bOptionVisible Or bDefaultOptionVisible Then
            ' The default icon wins when both a default and a non-default internal answer were
            ' flagged.
            If bDefaultOptionVisible Then
                oQuestion.InfoLinkIconURL = MilenixInternalQAIconURL_Default
            Else
                oQuestion.InfoLinkIconURL = MilenixInternalQAIconURL
            End If
            oQuestion.InfoLinkToolTipMessage = MilenixInternalQAMessage
            oQuestion.InfoLinkURL = InternalInfoLink
        Else
            ' Same rule as for answers: only the values set here are removed from the question.
            If oQuestion.InfoLinkIconURL = MilenixInternalQAIconURL Or oQuestion.InfoLinkIconURL = MilenixInternalQAIconURL_Default Then oQuestion.InfoLinkIconURL = Nothing
            If oQuestion.InfoLinkToolTipMessage = MilenixInternalQAMessage Then oQuestion.InfoLinkToolTipMessage = Nothing
            If oQuestion.InfoLinkURL = InternalInfoLink Then oQuestion.InfoLinkURL = Nothing
        End If

        'Forces default answer change for bAnsweredByNEW = False
        'Forces default answer change if current answer is not visible
        If oQuestion.Visible = True Then
            ' A public answer is forced when there is no current answer, when the current one is
            ' hidden, or when an internal answer was picked by User or PK while ParentCommon is
            ' set.
            If oQuestion.CurrentAnswer Is Nothing OrElse Not oQuestion.CurrentAnswer.Visible OrElse _
                (InternalAnswersBackendNames.Contains(oQuestion.CurrentAnswerBackendName) AndAlso Not SourceWindow.ParentCommon Is Nothing AndAlso (oQuestion.AnsweredBy = AnsweredBy.User Or oQuestion.AnsweredBy = AnsweredBy.PK)) Then
                ' Set when any visible answer is internal. Without one there is nothing to move
                ' away from.
                Dim bInternalOption As Boolean = False

                For Each ans As Answer In oQuestion.GetVisibleAnswers
                    If InternalAnswersBackendNames.Contains(ans.BackendName) Then
                        bInternalOption = True
                    End If
                Next

                ' Switches only when both a public and an internal answer are visible. The first
                ' visible public answer in GetVisibleAnswers order is chosen.
                If bAddedBlankAnswers AndAlso bInternalOption Then
                    For Each ans As Answer In oQuestion.GetVisibleAnswers
                        If Not InternalAnswersBackendNames.Contains(ans.BackendName) Then
                            oQuestion.CurrentAnswer = ans
                            Exit Sub
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Method for use in PK205.  Adds Milenix tags as required to internal options
    ''' </summary>
    ''' <param name="SourceMull">Mull to test for milenix internal options and answeredby PK</param>
    ''' <param name="SourceWindowGroup">WindowGroup to test</param>
    ''' <param name="oQuestion">The ExtensibleMullQuestion to check for internal answers</param>
    ''' <param name="InternalAnswersBackendNames">Collection of answer backendnames to hide from end user</param>
    ''' <remarks></remarks>
    Public Shared Sub ValidateInternalAnswers(ByVal SourceMull As Mull, ByVal SourceWindowGroup As AWindowGroup, ByRef oQuestion As ExtensibleMullQuestion, ByVal InternalAnswersBackendNames As List(Of String))
        ' An empty default list makes every internal answer non-default. For unauthorised users,
        ' each one not currently selected is hidden, and the question itself is never hidden.
        ValidateInternalAnswers(SourceMull, SourceWindowGroup, oQuestion, InternalAnswersBackendNames, New List(Of String))
    End Sub

    ''' <summary>
    ''' Method for use in PK205.  Adds Milenix tags as required to internal options
    ''' </summary>
    ''' <param name="SourceMull">Mull to test for milenix internal options and answeredby PK</param>
    ''' <param name="SourceWindowGroup">WindowGroup to test</param>
    ''' <param name="oQuestion">The ExtensibleMullQuestion to check for internal answers</param>
    ''' <param name="InternalAnswersBackendNames">Collection of answer backendnames to hide from end user</param>
    ''' <param name="DefaultInternalAnswersBackendNames">List of internal answer backendnames that are used in javascript to be visible at all times</param>
    ''' <remarks></remarks>
    Public Shared Sub ValidateInternalAnswers(ByVal SourceMull As Mull, ByVal SourceWindowGroup As AWindowGroup, ByRef oQuestion As ExtensibleMullQuestion, ByVal InternalAnswersBackendNames As List(Of String), ByVal DefaultInternalAnswersBackendNames As List(Of String))
        If SourceMull Is Nothing Or SourceWindowGroup Is Nothing Or oQuestion Is Nothing Or InternalAnswersBackendNames Is Nothing Or DefaultInternalAnswersBackendNames Is Nothing Then Exit Sub
        Dim SourceWindow As AWindow = Nothing
        ' Authorisation is read from the first window of the first windowset only. A group with no
        ' windowsets or no windows exits without changes.
        If SourceWindowGroup.WindowSets.Count > 0 AndAlso SourceWindowGroup.WindowSets(0).Windows.Count > 0 Then SourceWindow = SourceWindowGroup.WindowSets(0).Windows(0)
        If SourceWindow Is Nothing Then Exit Sub

        ' Without a VisualIndicator on the Mull, nothing is changed.
        If SourceMull.VisualIndicator Is Nothing Then Exit Sub

        Dim internalquestionAnswer As ExtensibleMullAnswer = oQuestion.CurrentAnswer

        Dim bUserIsAuthorized, bComponentBackOrder, bAddedBlankAnswers As Boolean
        bUserIsAuthorized = CC_IsInternal(SourceWindow)
        bComponentBackOrder = CC_IsAuthComponentBackOrder(SourceWindow)
        Dim bOptionVisible, bDefaultOptionVisible As Boolean
        bOptionVisible = False
        bDefaultOptionVisible = False
        bAddedBlankAnswers = False

        Dim InternalInfoLink As String = GetInfoLinkURL("Internalinfolink.pdf")

        For Each Ans As ExtensibleMullAnswer In oQuestion.GetVisibleAnswers
            If Not InternalAnswersBackendNames.Contains(Ans.BackendName) Then bAddedBlankAnswers = True
        Next

        ' Same rules as the Question overload above, applied to ExtensibleMullAnswer items.
        For Each ans As ExtensibleMullAnswer In oQuestion.Answers
            If InternalAnswersBackendNames.Contains(ans.BackendName) Then
                If DefaultInternalAnswersBackendNames.Contains(ans.BackendName) Then
                    ans.InfoLinkIconURL = MilenixInternalQAIconURL_Default
                Else
                    ans.InfoLinkIconURL = MilenixInternalQAIconURL
                End If
                ans.InfoLinkToolTipMessage = MilenixInternalQAMessage
                ans.InfoLinkURL = InternalInfoLink

                If bUserIsAuthorized = False OrElse (ans.BackendName = "Component Back-Order" And bComponentBackOrder = False) Then
                    If internalquestionAnswer Is Nothing OrElse internalquestionAnswer.BackendName <> ans.BackendName Then
                        If bAddedBlankAnswers OrElse DefaultInternalAnswersBackendNames.Contains(ans.BackendName) = False Then
                            ans.Visible = False
                        End If
                    ElseIf Not internalquestionAnswer Is Nothing AndAlso internalquestionAnswer.BackendName = ans.BackendName AndAlso bAddedBlankAnswers = False AndAlso DefaultInternalAnswersBackendNames.Contains(ans.BackendName) = True Then
                        oQuestion.Visible = False
                    End If

                    'Automatically resets current answer to a default option selected by admin, if available
                    Dim ht As Hashtable = SourceWindow.ParentWindowset.PropertyBag
                    If ht IsNot Nothing Then
                        Dim htKey As String = SourceWindow.ParentWindowset.ID.ToString() & " User Triggered PK205 SyncWindowset"
                        If ht.Contains(htKey) = True Then
                            Dim htValue = ht(htKey)
                            Dim bUserTriggered As Boolean = CType(htValue, Boolean)
                            If bUserTriggered Then
                                If oQuestion.CurrentAnswer IsNot Nothing AndAlso oQuestion.CurrentAnswer Is ans Then oQuestion.AnsweredBy = AnsweredBy.User
                                If bAddedBlankAnswers Then
                                    ans.Visible = False
                                Else
                                    If DefaultInternalAnswersBackendNames.Contains(ans.BackendName) Then
                                        If oQuestion.CurrentAnswer IsNot Nothing Then
                                            If DefaultInternalAnswersBackendNames.Contains(oQuestion.CurrentAnswerBackendName) = False Then internalquestionAnswer = ans
                                        End If
                                    Else
                                        ans.Visible = False
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                If Not internalquestionAnswer Is Nothing AndAlso internalquestionAnswer.BackendName = ans.BackendName AndAlso ans.Visible Then
                    If DefaultInternalAnswersBackendNames.Contains(ans.BackendName) Then
                        bDefaultOptionVisible = True
                    Else
                        bOptionVisible = True
                    End If
                End If

            Else
                If ans.InfoLinkIconURL = MilenixInternalQAIconURL Or ans.InfoLinkIconURL = MilenixInternalQAIconURL_Default Then ans.InfoLinkIconURL = Nothing
                If ans.InfoLinkToolTipMessage = MilenixInternalQAMessage Then ans.InfoLinkToolTipMessage = Nothing
                If ans.InfoLinkURL = InternalInfoLink Then ans.InfoLinkURL = Nothing
            End If
        Next

        If bOptionVisible Or bDefaultOptionVisible Then
            If bDefaultOptionVisible Then
                oQuestion.InfoLinkIconURL = MilenixInternalQAIconURL_Default
            Else
                oQuestion.InfoLinkIconURL = MilenixInternalQAIconURL
            End If
            oQuestion.InfoLinkToolTipMessage = MilenixInternalQAMessage
            oQuestion.InfoLinkURL = InternalInfoLink
        Else
            If oQuestion.InfoLinkIconURL = MilenixInternalQAIconURL Or oQuestion.InfoLinkIconURL = MilenixInternalQAIconURL_Default Then oQuestion.InfoLinkIconURL = Nothing
            If oQuestion.InfoLinkToolTipMessage = MilenixInternalQAMessage Then oQuestion.InfoLinkToolTipMessage = Nothing
            If oQuestion.InfoLinkURL = InternalInfoLink Then oQuestion.InfoLinkURL = Nothing
        End If

        If oQuestion.Visible = True Then
            If oQuestion.CurrentAnswer Is Nothing OrElse Not oQuestion.CurrentAnswer.Visible OrElse _
                (InternalAnswersBackendNames.Contains(oQuestion.CurrentAnswerBackendName) AndAlso Not SourceWindow.ParentCommon Is Nothing AndAlso (oQuestion.AnsweredBy = AnsweredBy.User Or oQuestion.AnsweredBy = AnsweredBy.PK)) Then
                Dim bInternalOption As Boolean = False

                For Each ans As ExtensibleMullAnswer In oQuestion.GetVisibleAnswers
                    If InternalAnswersBackendNames.Contains(ans.BackendName) Then
                        bInternalOption = True
                    End If
                Next

                If bAddedBlankAnswers AndAlso bInternalOption Then
                    For Each ans As ExtensibleMullAnswer In oQuestion.GetVisibleAnswers
                        If Not InternalAnswersBackendNames.Contains(ans.BackendName) Then
                            oQuestion.CurrentAnswer = ans
                            Exit Sub
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Method for use in PK205.  Adds Milenix tags as required to internal options
    ''' </summary>
    ''' <param name="SourceWindow">AWindow to test for parent window location</param>
    ''' <param name="oDimension">Dimension to test for milenix internal options</param>
    ''' <param name="InternalAnswersBackendNames">Collection of answer backendnames to hide from end user</param>
    ''' <remarks></remarks>
    Public Shared Sub ValidateInternalAnswers(ByVal SourceWindow As AWindow, ByRef oDimension As Dimension, ByVal InternalAnswersBackendNames As List(Of String), ByVal bEnforceAnsweredBy As Boolean)
        ' There is no default list here. Internal answers never get the default icon, the
        ' dimension is never hidden, and "Component Back-Order" gets no separate check.
        If SourceWindow Is Nothing Or oDimension Is Nothing Or InternalAnswersBackendNames Is Nothing Then Exit Sub
        Dim internalDimAnswer As Answer = oDimension.CurrentAnswer

        Dim bUserIsAuthorized, bOptionVisible, bAddedBlankAnswers As Boolean
        bUserIsAuthorized = CC_IsInternal(SourceWindow)
        bOptionVisible = False
        bAddedBlankAnswers = False

        Dim InternalInfoLink As String = GetInfoLinkURL("Internalinfolink.pdf")

        For Each Ans As Answer In oDimension.Answers.GetVisibleAnswers
            If Not InternalAnswersBackendNames.Contains(Ans.BackendName) Then bAddedBlankAnswers = True
        Next

        For Each ans As Answer In oDimension.Answers
            If InternalAnswersBackendNames.Contains(ans.BackendName) Then
                'Reset the icon, message and heading for Internal Options
                ans.InfoLinkIconURL = MilenixInternalQAIconURL
                ans.InfoLinkToolTipMessage = MilenixInternalQAMessage
                ans.InfoLinkURL = InternalInfoLink

                'Code to hide internal answers to users not authorized to see them
                'Code to automatically remove hidden internal answer selection in window currentanswer
                If bUserIsAuthorized = False Then
                    If internalDimAnswer Is Nothing OrElse internalDimAnswer.BackendName <> ans.BackendName Then
                        ' The current answer is kept. Other internal answers are hidden only when
                        ' a public option exists; otherwise all stay visible.
                        If bAddedBlankAnswers Then ans.Visible = False
                    End If
                    'Automatically resets current answer to a default option selected by admin, if available
                    Dim ht As Hashtable = SourceWindow.ParentWindowset.PropertyBag
                    If ht IsNot Nothing Then
                        Dim htKey As String = SourceWindow.ParentWindowset.ID.ToString() & " User Triggered PK205 SyncWindowset"
                        If ht.Contains(htKey) = True Then
                            Dim htValue = ht(htKey)
                            Dim bUserTriggered As Boolean = CType(htValue, Boolean)
                            If bUserTriggered Then
                                If oDimension.CurrentAnswer IsNot Nothing AndAlso oDimension.CurrentAnswer Is ans Then oDimension.AnsweredBy = AnsweredBy.User
                                ' In a user-triggered sync this also hides the current answer when
                                ' a public option exists.
                                If bAddedBlankAnswers Then ans.Visible = False
                            End If
                        End If
                    End If
                End If

                'Detects if an internal option is currently chosen for question infolink changes
                If Not internalDimAnswer Is Nothing AndAlso internalDimAnswer.BackendName = ans.BackendName AndAlso ans.Visible Then
                    bOptionVisible = True
                End If

            Else
                'Resets the icon, message and heading for non Internal Options
                If ans.InfoLinkIconURL = MilenixInternalQAIconURL Then ans.InfoLinkIconURL = Nothing
                If ans.InfoLinkToolTipMessage = MilenixInternalQAMessage Then ans.InfoLinkToolTipMessage = Nothing
                If ans.InfoLinkURL = InternalInfoLink Then ans.InfoLinkURL = Nothing
            End If
        Next

        'Resets the icon, message and heading if visible options are no longer internal
        'Otherwise, logic to set up icon, message and heading for the dimension
        If bOptionVisible Then
            oDimension.InfoLinkIconURL = MilenixInternalQAIconURL
            oDimension.InfoLinkToolTipMessage = MilenixInternalQAMessage
            oDimension.InfoLinkURL = InternalInfoLink
        Else
            If oDimension.InfoLinkIconURL = MilenixInternalQAIconURL Then oDimension.InfoLinkIconURL = Nothing
            If oDimension.InfoLinkToolTipMessage = MilenixInternalQAMessage Then oDimension.InfoLinkToolTipMessage = Nothing
            If oDimension.InfoLinkURL = InternalInfoLink Then oDimension.InfoLinkURL = Nothing
        End If

        'Forces default answer change for bAnsweredByNEW = False
        'Forces default answer change if current answer is not visible
        If bEnforceAnsweredBy = True AndAlso oDimension.Visible Then
            ' Reached only when the caller passes bEnforceAnsweredBy as True.
            If oDimension.CurrentAnswer Is Nothing OrElse Not oDimension.CurrentAnswer.Visible OrElse _
                (InternalAnswersBackendNames.Contains(oDimension.CurrentAnswerBackendName) AndAlso Not SourceWindow.ParentCommon Is Nothing AndAlso (oDimension.AnsweredBy = AnsweredBy.User Or oDimension.AnsweredBy = AnsweredBy.PK)) Then
                Dim bInternalOption As Boolean = False

                For Each ans As Answer In oDimension.Answers.GetVisibleAnswers
                    If InternalAnswersBackendNames.Contains(ans.BackendName) Then bInternalOption = True
                Next

                If bAddedBlankAnswers AndAlso bInternalOption Then
                    For Each ans As Answer In oDimension.Answers.GetVisibleAnswers
                        If Not InternalAnswersBackendNames.Contains(ans.BackendName) Then
                            oDimension.CurrentAnswer = ans
                            Exit Sub
                        End If
                    Next
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Method for use in PK205.  Adds Milenix tags as required to internal options
    ''' </summary>
    ''' <param name="oWindowSet">Windowset to test for milenix internal options</param>
    ''' <param name="oQuestion">The Question to check for internal answers</param>
    ''' <param name="InternalAnswersBackendNames">Collection of answer backendnames to hide from end user</param>
    ''' <remarks></remarks>
    Public Shared Sub ValidateInternalAnswersWS(ByVal oWindowSet As Windowset, ByRef oQuestion As Question, ByVal InternalAnswersBackendNames As List(Of String), ByVal DefaultInternalAnswersBackendNames As List(Of String))
        ' oWindowSet and oQuestion are dereferenced without a check, so callers must pass non-null
        ' values.
        Dim internalquestionAnswer As Answer = oQuestion.CurrentAnswer
        Dim bOptionVisible, bDefaultOptionVisible, bAddedBlankAnswers As Boolean

        ' Authorisation comes from the windowset's user object, not from a window.
        Dim bUserIsAuthorized As Boolean = IsUserAuthorized_InternalOptions(oWindowSet.UserObject)
        ' This is always False here, so "Component Back-Order" goes through the hiding rules even
        ' for authorised users.
        Dim bComponentBackOrder As Boolean = False
        bDefaultOptionVisible = False
        bOptionVisible = False
        bAddedBlankAnswers = False
        Dim InternalInfoLink As String = GetInfoLinkURL("Internalinfolink.pdf")

        For Each Ans As Answer In oQuestion.GetVisibleAnswers
            If Not InternalAnswersBackendNames.Contains(Ans.BackendName) Then bAddedBlankAnswers = True
        Next

        'This resets the default answer if the the answer that was set as the current answer is not visible anymore (in XML pre-processing)
        If oQuestion.CurrentAnswer IsNot Nothing AndAlso oQuestion.CurrentAnswer.Visible = False Then oQuestion.CurrentAnswer.Visible = True

        ' The current answer was just made visible, and the hiding branch skips the answer
        ' matching internalquestionAnswer, so an existing selection stays selectable.
        For Each ans As Answer In oQuestion.Answers
            If InternalAnswersBackendNames.Contains(ans.BackendName) Then
                'Reset the icon, message and heading for Internal Options
                If DefaultInternalAnswersBackendNames.Contains(ans.BackendName) Then
                    ans.InfoLinkIconURL = MilenixInternalQAIconURL_Default
                Else
                    ans.InfoLinkIconURL = MilenixInternalQAIconURL
                End If
                ans.InfoLinkToolTipMessage = MilenixInternalQAMessage
                ans.InfoLinkURL = InternalInfoLink

                'Code to hide internal answers to users not authorized to see them
                'Code to automatically remove hidden internal answer selection in window currentanswer
                If bUserIsAuthorized = False OrElse (ans.BackendName = "Component Back-Order" And bComponentBackOrder = False) Then
                    If internalquestionAnswer Is Nothing OrElse internalquestionAnswer.BackendName <> ans.BackendName Then
                        If bAddedBlankAnswers OrElse DefaultInternalAnswersBackendNames.Contains(ans.BackendName) = False Then ans.Visible = False
                    Else
                        ' This variant has no user-triggered sync and never changes the current
                        ' answer. It only hides the question.
                        If DefaultInternalAnswersBackendNames.Contains(ans.BackendName) = True AndAlso bAddedBlankAnswers = False Then oQuestion.Visible = False
                    End If
                End If

                'Detects if an internal option is currently chosen for question infolink changes
                If Not internalquestionAnswer Is Nothing AndAlso internalquestionAnswer.BackendName = ans.BackendName AndAlso ans.Visible Then
                    If DefaultInternalAnswersBackendNames.Contains(ans.BackendName) Then
                        bDefaultOptionVisible = True
                    Else
                        bOptionVisible = True
                    End If
                End If

            Else
                'Resets the icon, message and heading for non Internal Options
                If ans.InfoLinkIconURL = MilenixInternalQAIconURL Or ans.InfoLinkIconURL = MilenixInternalQAIconURL_Default Then ans.InfoLinkIconURL = Nothing
                If ans.InfoLinkToolTipMessage = MilenixInternalQAMessage Then ans.InfoLinkToolTipMessage = Nothing
                If ans.InfoLinkURL = InternalInfoLink Then ans.InfoLinkURL = Nothing

            End If
        Next

        'Resets the icon, message and heading if visible options are no longer internal
        'Otherwise, logic to set up icon, message and heading for the question
        If bOptionVisible Or bDefaultOptionVisible Then
            If bDefaultOptionVisible Then
                oQuestion.InfoLinkIconURL = MilenixInternalQAIconURL_Default
            Else
                oQuestion.InfoLinkIconURL = MilenixInternalQAIconURL
            End If
            oQuestion.InfoLinkToolTipMessage = MilenixInternalQAMessage
            oQuestion.InfoLinkURL = InternalInfoLink
        Else
            If oQuestion.InfoLinkIconURL = MilenixInternalQAIconURL Or oQuestion.InfoLinkIconURL = MilenixInternalQAIconURL_Default Then oQuestion.InfoLinkIconURL = Nothing
            If oQuestion.InfoLinkToolTipMessage = MilenixInternalQAMessage Then oQuestion.InfoLinkToolTipMessage = Nothing
            If oQuestion.InfoLinkURL = InternalInfoLink Then oQuestion.InfoLinkURL = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Doubles each apostrophe, so it's becomes it''s. No other character is altered.
    ''' </summary>
    Public Shared Function EscapeForSQL(ByVal strString As Object) As String

        ' Replace apostrophes with double-apostrophes for SQL inserts
        strString = Replace(strString, "'", "''")

        Return strString

    End Function

    ''' <summary>
    ''' Finds the highest level parentwindow of the AWindow or lowest level subunit that matches the subunit type filter.
    ''' ParentSubUnitType filter is optional and if ignored will find the highest parent window available.
    ''' </summary>
    ''' <param name="ParentSubUnitType">
    ''' SubUnitTypes that need to be the parent of the SourceWindow
    ''' Returns first location found going up the parent chain
    ''' </param>
    ''' <param name="SourceWindow"></param>
    ''' <returns>
    ''' Returns the subunit location if found.
    ''' Returns the highest level window in the parent schema if no match is found.
    ''' Returns Nothing if SourceWindow is Nothing
    ''' </returns>
    ''' <remarks></remarks>
    Public Shared Function GetParentWindow(ByVal SourceWindow As AWindow, Optional ByVal ParentSubUnitType As SubUnitTypes = 0) As AWindow
        ' Starts at SourceWindow, so a window with no parent is returned as is, and Nothing in
        ' gives Nothing out.
        Dim oParentWindow As AWindow = SourceWindow

        If Not oParentWindow Is Nothing Then
            'get the top most parent window
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow

                ' The filter is tested only after stepping up, so SourceWindow itself never
                ' matches. With no match, the topmost window is returned.
                If ParentSubUnitType <> SubUnitTypes.None AndAlso oParentWindow.SubUnitType = ParentSubUnitType Then
                    Exit Do
                End If
            Loop
        End If

        Return oParentWindow
    End Function

    ''' <summary>
    ''' Return the stile and rail railblank overlap value. 
    ''' </summary>
    ''' <param name="oLibrary"></param>
    ''' <param name="SourceWindow">Stile or Bottom Rail Railblank in virtual or draft with the assembly parent connected</param>
    ''' <returns>Value of the overlap. 0 returned if error getting the value</returns>
    ''' <remarks></remarks>
    Public Shared Function GetStileAndRailPanelOverlap(ByVal oLibrary As WeltaRia.AVSALibrary, ByVal SourceWindow As WeltaRia.AWindow) As Single
        Dim returnval As Single = 0.0
        ' Any non-numeric result, including Nothing, yields 0, so a real overlap of 0 cannot be
        ' told apart from a failed lookup.
        Dim objectreturned As Object = oLibrary.RunPKLibraryClassFunction(1010, "WindowDimensionFiltering_LiftAndSlide", "CSGetRightConnectorOverlap", New Object() {SourceWindow})

        If IsNumeric(objectreturned) Then
            returnval = CType(objectreturned, Single)
        End If

        Return returnval
    End Function

    ''' <summary>
    ''' Calculates the offset value for the Stile when no backing is present
    ''' </summary>
    ''' <param name="oStile">window of the stile to check</param>
    ''' <returns>0 if cylinder params do not exist, otherwise value of offset from baseline placement to front of groove (negative offset return)</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function GetSRLockStileOffset(ByVal oStile As AWindow) As Single
        ' Passes False as the second argument of the two-argument overload.
        Return GetSRLockStileOffset(oStile, False)
    End Function

End Class
