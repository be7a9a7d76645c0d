' Shows and locks the part-approval questions of a vinyl extrusion component according to whether
' a typed profile entry resolves to a profile that already has a part approval number. When the
' entry type is "Enter Profile" and no such number is found, internal users get an editable
' approval flow that stamps the approver. Other users see the approver and comments read-only, and
' only once approval is "Yes". All five approval questions are validated at the end, whichever
' branch runs.
Imports WeltaRia
Imports WeltaRia.PKLibrary.CommonConstants
Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

    Private Sub FilterVinylExtrusionComponentProfileApproval(ByVal SourceWindow As WeltaRia.AWindow, ByRef ComponentProfileEntry As Question, _
                                                    ByRef ComponentProfilePartApproval As Question, ByRef ComponentProfilePartApprovedBy As Question, ByRef ComponentProfilePartApprovalComments As Question, ByRef ComponentProfilePartListPrice As Question, ByVal ComponentProfilePartLeadTime As Question)
        ' If any question is missing, the whole filter is abandoned, including the validation
        ' calls at the end.
        If ComponentProfileEntry Is Nothing Then Exit Sub
        If ComponentProfilePartApproval Is Nothing Then Exit Sub
        If ComponentProfilePartApprovedBy Is Nothing Then Exit Sub
        If ComponentProfilePartApprovalComments Is Nothing Then Exit Sub
        If ComponentProfilePartListPrice Is Nothing Then Exit Sub
        If ComponentProfilePartLeadTime Is Nothing Then Exit Sub

        ' The filtering applies only to the "Enter Profile" entry type; any other type goes
        ' straight to validation.
        If GetQuestionCurrentBackEndValue(SourceWindow, "Vinyl Extrusion Component Parts", "Component Profile Entry Type", True, "") = "Enter Profile" Then

            'TOP BRANCH Of FILTERING
            Dim CurrentProfileEntry As String = ComponentProfileEntry.CurrentStringValue.ToString
            Dim IsEntered As String = "No"
            If CurrentProfileEntry <> "" Then
                Dim CurrentProfileAttributeName As String = ""
                Dim SplitProfile() As String
                ' The profile data is split on "|" and its second field (index 1) holds the ID;
                ' with fewer than two fields IsEntered stays "No".
                SplitProfile = Split(PKProfileData(SourceWindow, CurrentProfileEntry), "|", -1, CompareMethod.Binary)
                If UBound(SplitProfile) > 0 Then
                    Dim CurrentIdMKT As String = Trim(SplitProfile(1))
                    Dim CleanedIdMKT As String = Trim(SplitProfile(1))
                    ' An ID of "UNKNOWN" or blank leaves IsEntered as "No".
                    If CurrentIdMKT <> "UNKNOWN" And CurrentIdMKT <> "" Then
                        'Strip the JIT Sequence Numbers
                        If Mid(CurrentIdMKT, 6, 1) = "-" Then
                            ' A dash at position 6 means a four-character prefix: for
                            ' "ABCDx-y1234" the attribute name becomes "ABCD" (taken from the
                            ' untouched copy) and the ID becomes "1234". With no dash at position
                            ' 6 or 7 the name stays empty, so the comparison below cannot match
                            ' the non-empty entry.
                            CurrentIdMKT = Mid(CurrentIdMKT, 8)
                            CurrentProfileAttributeName = Mid(CleanedIdMKT, 1, 4)
                        ElseIf Mid(CurrentIdMKT, 7, 1) = "-" Then
                            CurrentIdMKT = Mid(CurrentIdMKT, 9)
                            CurrentProfileAttributeName = Mid(CleanedIdMKT, 1, 5)
                        End If
                        'Compare
                        If CurrentProfileAttributeName = ComponentProfileEntry.CurrentStringValue Then
                            ' A match means the typed entry equals the profile ID's prefix
                            ' exactly.
                            IsEntered = "Yes"
                        End If
                    End If
                End If
            End If
            Dim PartApprovalNumber As String = ""

            If IsEntered = "Yes" Then
                ' The approval number is looked up under attribute "396" only for a matched entry.
                ' An empty result is treated the same as no match below.
                PartApprovalNumber = PK_LookupAttribute(SourceWindow, "396", CurrentProfileEntry, "-", "-")
            End If
            If IsEntered = "No" Or PartApprovalNumber = "" Then
                ' The approval questions come into play only when no approval number is on file
                ' for the entry.
                Dim IsInternalUser As Boolean = CC_IsInternal(SourceWindow)

                If IsInternalUser = True Then

                    ComponentProfilePartApproval.Visible = True
                    Dim ComponentProfilePartApprovalState As String = GetQuestionCurrentBackEndValue(SourceWindow, "Vinyl Extrusion Component Parts", "Component Profile Part Approval", True, "")
                    If Not (ComponentProfilePartApprovedBy Is Nothing) Then
                        Dim ComponentProfilePartApprovedByCurrentBackendValue As String = ComponentProfilePartApprovedBy.CurrentStringValue
                        If ComponentProfilePartApprovalState = "Yes" Then
                            ComponentProfilePartApprovedBy.Visible = True
                            ComponentProfilePartApprovedBy.Locked = True
                            ComponentProfilePartApprovedBy.CommonLocked = CommonLock.clSystemOverRide
                            ' The approver is stamped with the user timestamp only while it is
                            ' blank, so an existing stamp is kept. Answering "No" clears it, so a
                            ' later "Yes" stamps it again.
                            If ComponentProfilePartApprovedByCurrentBackendValue = "" Then
                                ComponentProfilePartApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                            End If
                            ComponentProfilePartApprovalComments.Visible = True
                            ComponentProfilePartApprovalComments.Locked = False
                            ComponentProfilePartApprovalComments.CommonLocked = CommonLock.clUser
                            ' List price and lead time are shown only to internal users, and only
                            ' after approval is "Yes".
                            ComponentProfilePartListPrice.Visible = True
                            ComponentProfilePartLeadTime.Visible = True
                        ElseIf ComponentProfilePartApprovalState = "No" Then
                            ComponentProfilePartApprovedBy.CurrentStringValue = ""
                        End If
                    End If

                Else

                    ' Non-internal users can only view the approver and comments, both locked with
                    ' a system override, and only when approval is already "Yes".
                    If GetQuestionCurrentBackEndValue(SourceWindow, "Vinyl Extrusion Component Parts", "Component Profile Part Approval", False, "") = "Yes" Then
                        ComponentProfilePartApprovedBy.Visible = True
                        ComponentProfilePartApprovedBy.Locked = True
                        ComponentProfilePartApprovedBy.CommonLocked = CommonLock.clSystemOverRide
                        ComponentProfilePartApprovalComments.Visible = True
                        ComponentProfilePartApprovalComments.Locked = True
                        ComponentProfilePartApprovalComments.CommonLocked = CommonLock.clSystemOverRide
                    End If

                End If
            End If


        End If
        ' Validation runs on every path past the null guards, including when a profile already has
        ' an approval number.
        ValidateCurrentQuestion(ComponentProfilePartApproval, Nothing)
        ValidateCurrentQuestion(ComponentProfilePartApprovedBy, Nothing)
        ValidateCurrentQuestion(ComponentProfilePartApprovalComments, Nothing)
        ValidateCurrentQuestion(ComponentProfilePartListPrice, Nothing)
        ValidateCurrentQuestion(ComponentProfilePartLeadTime, Nothing)
        End Sub

    End Class
