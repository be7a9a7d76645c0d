' Controls which questions and answers in the "Vinyl Extrusion Component Parts" group are shown,
' locked and filled when the window is a stand-alone vinyl extrusion component part. The single
' method runs top to bottom. It settles how the profile is chosen, then resolves a part number
' from the profile, extrusion color and length, then fills the profile description. After that it
' filters extrusion color, finish type, color and custom-color approval, length and cut length,
' and finally the notched, unit-type and sash questions that only some profiles use. Each stage
' sets visibility and then calls ValidateCurrentQuestion, and later stages read earlier answers
' back through GetQuestionCurrentBackEndValue, so the stages must stay in this order. Allowed
' extrusion colors and lengths come from the Milenix_CompParts_VinylExtrusion table, matched on
' the profile as a prefix.
Imports WeltaRia.VSACommon
Imports System.Math
Imports System.Windows.Forms

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Each question argument is passed ByRef, but the body only changes properties on the objects
    ''' and never reassigns the references. SourceWindow is used for back-end value lookups and for
    ''' the internal-user, profile-data and timestamp helpers.
    ''' </summary>
    Private Sub FilterStandAloneComponentPartsVinylExtrusion(ByVal SourceWindow As AWindow, ByRef ComponentProfileEntryType As Question, ByRef ComponentProfileEntry As Question, ByRef ComponentProfileDescription As Question, ByRef ComponentProfile As Question, ByRef VinylPartNumber As Question,
                                                    ByRef ExtrusionColor As Question, ByRef FinishType As Question, ByRef Color As Question, ByRef CustomColor As Question, ByRef CustomColorApproval As Question, ByRef CustomColorApprovedBy As Question, ByRef CustomColorApprovalComments As Question, ByRef CustomColorVendor As Question, ByRef CustomColorQuoteFromVendor As Question, ByRef CustomMilenixColorCode As Question, ByRef CustomColorListAddon As Question, ByRef CustomColorShippingSetupListAddon As Question, ByRef CustomColorVendorQuoteLeadTimeDays As Question, ByRef Length As Question, ByRef CutLength As Question,
                                                    ByRef WhichPiece As Question, ByRef Notched As Question, ByRef SashType As Question, ByRef TypeofUnit As Question, ByRef Quantity As Question)

        ' Fifteen questions are required, and if any is Nothing the method changes nothing. The
        ' custom-color questions are not among them.
        If ComponentProfileEntryType Is Nothing Then Exit Sub
        If ComponentProfileEntry Is Nothing Then Exit Sub
        If ComponentProfileDescription Is Nothing Then Exit Sub
        If ComponentProfile Is Nothing Then Exit Sub
        If VinylPartNumber Is Nothing Then Exit Sub
        If ExtrusionColor Is Nothing Then Exit Sub
        If FinishType Is Nothing Then Exit Sub
        If Color Is Nothing Then Exit Sub
        If Length Is Nothing Then Exit Sub
        If CutLength Is Nothing Then Exit Sub
        If WhichPiece Is Nothing Then Exit Sub
        If Notched Is Nothing Then Exit Sub
        If SashType Is Nothing Then Exit Sub
        If TypeofUnit Is Nothing Then Exit Sub
        If Quantity Is Nothing Then Exit Sub

        ' All filtering below happens only when the window is a stand-alone vinyl extrusion
        ' component part; otherwise the method returns without touching any question.
        Dim IsStandAloneComponentPartsVinylExtrusion As Boolean = CSSharedFunctions.CC_IsStandAloneComponentPartsVinylExtrusion(SourceWindow)
        Dim UserOnDevServer As Boolean = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
        Dim temp As String = ""
        Dim PartNo As String = ""
        Dim OldAttribs As New List(Of String)
        Dim NewAttribs As New List(Of String)

        ' ds is reused, first for the part-number lookup and then for each table query in the
        ' color and length loops.
        Dim ds As DataTable = Nothing
        Dim tempprofile As String
        Dim tempStr As String
        Dim UDDA As String

        Dim Sql As String = ""
        Dim sWhere As String = ""
        Dim GridAttribute As String = ""

        If IsStandAloneComponentPartsVinylExtrusion Then
            ' This list is reused: first for the entry type's internal answers, then rebuilt as
            ' the internal-answer list for Length.
            Dim tempAttribList As New List(Of String)
            Dim vinylGroupProfile As String = ""
            Dim vinylCurrentProfile As String = ""
            Dim ProfileDescription As String = ""
            Dim MyExtColor As String = ""
            ' Length of the part-number row chosen so far; 0 means no row has been picked yet.
            Dim MyLen As Single = 0
            Dim fSpecifyLen As Single = 0
            Dim sProfilePartLen As String = ""
            Dim sKind As String = ""
            Dim sWhichPiece As String = ""
            ' Holds the Cut Length value, which is only used as the lookup length when the Length
            ' answer is a Specify choice.
            Dim nUnableToCut As Single = 0
            Dim AttributeValues As String = ""
            Dim strType As String
            Dim IsValid As Boolean = False
            Dim HasRecords As Boolean = False
            Dim CurrBkEndVal As String = ""
            ' Set when a length answer is valid and the profile's rows include one with Unable To
            ' Cut Down = 'Yes'; while it stays False, the 'Specify' length answer is offered.
            Dim IsValidIstVerified As Boolean = False
            Dim bFilterOut As Boolean = False
            Dim ProfileEntered As Boolean = False
            Dim FinishTypeValue As String = ""
            Dim ColorValue As String = ""

            If ComponentProfileEntryType IsNot Nothing Then
                ComponentProfileEntryType.Visible = True
            End If
            tempAttribList.Add("Enter Profile")
            ' The 'Enter Profile' answer is passed to ValidateInternalAnswers as the
            ' internal-answer list for the entry type question.
            ValidateInternalAnswers(SourceWindow, ComponentProfileEntryType, tempAttribList)
            ValidateCurrentQuestion(ComponentProfileEntryType, Nothing)

            ' The entry type is read only after it has gone through ValidateCurrentQuestion. Its
            ' value selects between the typed-profile path ('Enter Profile') and the list path
            ' ('Select Profile from List') for the rest of the method.
            vinylGroupProfile = GetQuestionCurrentBackEndValue(SourceWindow, "Vinyl Extrusion Component Parts", "Component Profile Entry Type", True, "")

            If ComponentProfileEntry IsNot Nothing Then
                ' The free-text profile box is shown only on the typed-profile path.
                If vinylGroupProfile = "Enter Profile" Then
                    ComponentProfileEntry.Visible = True
                End If
            End If
            ValidateCurrentQuestion(ComponentProfileEntry, Nothing)

            ' Working values for the part-number lookup start empty or zero, so a question that is
            ' hidden or missing simply contributes nothing.
            vinylCurrentProfile = ""
            MyExtColor = ""
            sWhichPiece = ""
            ProfileDescription = ""
            sProfilePartLen = ""
            fSpecifyLen = 0
            nUnableToCut = 0
            sKind = ""

            ' Any entry type other than the list choice falls back to the typed entry. A Nothing
            ' typed value becomes an empty string, so the Contains checks below do not fail.
            If vinylGroupProfile = "Select Profile from List" Then
                vinylCurrentProfile = GetQuestionCurrentBackEndValue(SourceWindow, "Vinyl Extrusion Component Parts", "Component Profile", True, "")
            Else
                vinylCurrentProfile = If(ComponentProfileEntry.CurrentStringValue, "")
            End If

            ' Color and which-piece are taken only from visible questions, so a hidden question
            ' gives an empty value to the lookup.
            If ExtrusionColor IsNot Nothing Then
                If ExtrusionColor.Visible = True Then
                    MyExtColor = ExtrusionColor.CurrentStringValue
                End If
            End If

            If WhichPiece IsNot Nothing Then
                If WhichPiece.Visible = True Then
                    sWhichPiece = WhichPiece.CurrentStringValue
                End If
            End If

            If CutLength IsNot Nothing Then
                nUnableToCut = CutLength.CurrentFloatValue
            End If
            If Length IsNot Nothing Then
                sProfilePartLen = Length.CurrentStringValue
            End If

            ' A length answer containing 'Specify' means the length comes from Cut Length;
            ' otherwise the answer text itself is the length. For example, '48' gives 48 through
            ' CSng, and whenever Frac2Num of the same text is numeric, its result replaces the
            ' CSng value.
            If sProfilePartLen.Contains("Specify") Then
                fSpecifyLen = nUnableToCut
            Else
                If IsNumeric(sProfilePartLen) Then
                    fSpecifyLen = CSng(sProfilePartLen)
                End If
                If IsNumeric(CommonConstants.Frac2Num(sProfilePartLen)) Then
                    fSpecifyLen = CommonConstants.Frac2Num(sProfilePartLen)
                End If
            End If

            ' Profiles whose code contains 'MW' use a different color naming. A two-part answer
            ' such as 'Sahara-Bronze' becomes 'Bronze | Sahara', with the order swapped, and the
            ' three-part answers keep their order but use ' | ' separators. Colors not listed pass
            ' through unchanged.
            If vinylCurrentProfile.Contains("MW") Then
                Select Case MyExtColor
                    Case "Sahara-Bronze"
                        MyExtColor = "Bronze | Sahara"
                    Case "Sahara-Midnight"
                        MyExtColor = "Midnight | Sahara"
                    Case "Cloud-Bronze"
                        MyExtColor = "Bronze | Cloud"
                    Case "Cloud-Midnight"
                        MyExtColor = "Midnight | Cloud"
                    Case "Cloud-Silver"
                        MyExtColor = "Silver | Cloud"
                    Case "Cloud-Moondance"
                        MyExtColor = "Moondance | Cloud"
                    Case "Bronze-Sahara-Bronze"
                        MyExtColor = "Bronze | Sahara | Bronze"
                    Case "Midnight-Sahara-Midnight"
                        MyExtColor = "Midnight | Sahara | Midnight"
                End Select

                ' For these listed MW profiles a two-tone color becomes three-tone by repeating
                ' the first color. So profile 'MW006' with answer 'Sahara-Bronze' ends as 'Bronze
                ' | Sahara | Bronze'. 'Bronze | Cloud' and 'Midnight | Cloud' have no three-tone
                ' form here and stay two-part.
                Select Case vinylCurrentProfile
                    Case "MW006", "MW008", "MW009", "MW017", "MW014", "MW042", "MW011", "MW018", "MW040", _
                    "MW044", "MW045", "MW112", "MW121", "MW122", "MW123", "MW124", "MW125", "MW126"
                        Select Case MyExtColor
                            Case "Bronze | Sahara"
                                MyExtColor = "Bronze | Sahara | Bronze"
                            Case "Midnight | Sahara"
                                MyExtColor = "Midnight | Sahara | Midnight"
                            Case "Silver | Cloud"
                                MyExtColor = "Silver | Cloud | Silver"
                            Case "Moondance | Cloud"
                                MyExtColor = "Moondance | Cloud | Moondance"
                        End Select

                End Select
            End If

            ' ### Determine Profile Part Number with profile, ext. color, and length
            If ExtrusionColor IsNot Nothing Then
                If ExtrusionColor.Visible = True Then
                    ' Wood wrap colors lose their first ten characters ('Wood Wrap ' with its
                    ' trailing space). So 'Wood Wrap Red Oak' becomes 'Red Oak', which is then
                    ' shortened to 'Oak'.
                    If MyExtColor.StartsWith("Wood Wrap") = True Then
                        MyExtColor = Mid(MyExtColor, 11)
                        If MyExtColor = "Red Oak" Then
                            MyExtColor = "Oak"
                        End If
                    End If
                End If
            End If

            ' Looks up candidate part numbers for the profile, adjusted color and length; among
            ' the returned rows the shortest Length wins. A Tenon Type 'LS' row counts only when
            ' the which-piece answer contains 'Left', and an 'RS' row only when it contains
            ' 'Right'. Other tenon types, or an empty which-piece answer, accept any row. For
            ' example, untagged rows of length 144 and 96 give the 96 row's Code.
            ds = BOM_GetPaintedExtrusionPartNumber(Me.LibraryObject, vinylCurrentProfile, MyExtColor, fSpecifyLen)
            MyLen = 0
            sKind = ""
            If ds IsNot Nothing Then
                For Each row As DataRow In ds.Rows
                    If row IsNot Nothing Then
                        ' MyLen = 0 lets the first row in. After that only a strictly shorter row
                        ' replaces the choice, so on equal lengths the earlier row is kept.
                        If MyLen = 0 Or row("Length") < MyLen Then
                            If sWhichPiece <> "" AndAlso row("Tenon Type") IsNot Nothing Then
                                sKind = row("Tenon Type")
                                Select Case sKind
                                    Case "LS"
                                        If sWhichPiece.Contains("Left") Then
                                            PartNo = row("Code")
                                            MyLen = CSng(row("Length"))
                                        End If
                                    Case "RS"
                                        If sWhichPiece.Contains("Right") Then
                                            PartNo = row("Code")
                                            MyLen = CSng(row("Length"))
                                        End If
                                    Case Else
                                        PartNo = row("Code")
                                        MyLen = CSng(row("Length"))
                                End Select
                            Else
                                PartNo = row("Code")
                                MyLen = CSng(row("Length"))
                            End If
                        End If
                    End If
                Next row
            End If

            ' The chosen code is written to the part number question, and the question is locked
            ' and made visible.
            If PartNo IsNot Nothing Or PartNo <> "" Then
                Dim strValue As String = PartNo

                VinylPartNumber.CurrentStringValue = strValue
                VinylPartNumber.Locked = True
                VinylPartNumber.CommonLocked = CommonLock.NotLocked
                VinylPartNumber.Visible = True
            End If

            ValidateCurrentQuestion(VinylPartNumber, Nothing)

            ' The description is shown only on the typed-profile path; on the list path its
            ' visibility is not changed here.
            If ComponentProfileDescription IsNot Nothing Then
                If vinylGroupProfile = "Enter Profile" Then
                    ComponentProfileDescription.Visible = True
                End If
            End If
            ValidateCurrentQuestion(ComponentProfileDescription, Nothing)

            ' Fills the description for a typed profile. PKProfileData's result is split on '|',
            ' and its second field holds 'code - description' text. With 'ABCD - Desc' the dash is
            ' the sixth character, giving code 'ABCD' and description 'Desc'. With 'ABCDE - Desc'
            ' it is the seventh, giving 'ABCDE' and 'Desc'.
            If vinylGroupProfile = "Enter Profile" Then
                If ComponentProfileEntry IsNot Nothing Then
                    If Not ComponentProfileEntry.CurrentStringValue Is Nothing Then
                        If ComponentProfileEntry.Visible = True Then
                            tempStr = ComponentProfileEntry.CurrentStringValue.ToString
                            If tempStr <> "" Then
                                Dim ItemCodeCheck As String = ""
                                Dim tempCheck As String = "No"
                                ProfileEntered = False
                                Dim part() As String
                                part = Split(PKProfileData(SourceWindow, tempStr), "|")
                                Dim EnterProfile As String = tempStr
                                ' The typed profile is upper-cased and written back to the entry
                                ' question, and that upper-cased text is what the code from the
                                ' data is compared with.
                                tempStr = EnterProfile.ToUpper
                                ComponentProfileEntry.CurrentStringValue = tempStr
                                ' With fewer than two fields there is no profile data, and the
                                ' description's text and lock state stay as they were.
                                If UBound(part) > 0 Then
                                    tempprofile = Trim(part(1))
                                    UDDA = Trim(part(1))
                                    If tempprofile <> "UNKNOWN" And tempprofile <> "" Then
                                        If Mid(tempprofile, 6, 1) = "-" Then
                                            tempprofile = Mid(tempprofile, 8)
                                            ItemCodeCheck = Mid(UDDA, 1, 4)
                                        ElseIf Mid(tempprofile, 7, 1) = "-" Then
                                            tempprofile = Mid(tempprofile, 9)
                                            ItemCodeCheck = Mid(UDDA, 1, 5)
                                        End If
                                        ' The description is filled and locked only when the code
                                        ' from the data equals the typed profile. A mismatch, or a
                                        ' dash in neither position, leaves it unlocked for the
                                        ' user to type.
                                        If ItemCodeCheck = tempStr Then
                                            tempCheck = "Yes"
                                        End If
                                        If tempCheck = "Yes" Then
                                            ComponentProfileDescription.CurrentStringValue = tempprofile
                                            ComponentProfileDescription.Locked = True
                                            ComponentProfileDescription.CommonLocked = CommonLock.NotLocked
                                        Else
                                            ComponentProfileDescription.Locked = False
                                            ComponentProfileDescription.CommonLocked = CommonLock.NotLocked
                                        End If
                                    Else
                                        ' An 'UNKNOWN' or blank lookup leaves the description open
                                        ' for the user, marks it LockedByUser and records that a
                                        ' profile was entered.
                                        ComponentProfileDescription.Locked = False
                                        ComponentProfileDescription.CommonLocked = CommonLock.LockedByUser
                                        ProfileEntered = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' On the list path the profile list question is shown, and its profile data is parsed
            ' with the same dash rules as the typed path.
            If vinylGroupProfile = "Select Profile from List" Then
                If ComponentProfile IsNot Nothing Then
                    If ComponentProfile.CurrentStringValue Is Nothing = False Then
                        If ComponentProfile.Visible = True Then
                            tempStr = ComponentProfile.CurrentStringValue.ToString
                            If tempStr <> "" Then
                                Dim tempCheck As Object = False
                                Dim part() As String
                                part = Split(PKProfileData(SourceWindow, tempStr), "|")
                                If UBound(part) > 0 Then
                                    tempprofile = Trim(part(1))
                                    If tempprofile <> "UNKNOWN" And tempprofile <> "" Then
                                        If Mid(tempprofile, 6, 1) = "-" Then
                                            tempprofile = Mid(tempprofile, 8)
                                        ElseIf Mid(tempprofile, 7, 1) = "-" Then
                                            tempprofile = Mid(tempprofile, 9)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ComponentProfile.Visible = True
                End If
            End If

            ValidateCurrentQuestion(ComponentProfile, Nothing)

            ' The profile is read again, now after ComponentProfile has gone through
            ' ValidateCurrentQuestion. Unlike the first read, the typed value is taken as it is,
            ' so it can be Nothing.
            If vinylGroupProfile = "Select Profile from List" Then
                vinylCurrentProfile = GetQuestionCurrentBackEndValue(SourceWindow, "Vinyl Extrusion Component Parts", "Component Profile", True, "")
            Else
                vinylCurrentProfile = ComponentProfileEntry.CurrentStringValue
            End If

            ' Without a profile none of the remaining questions are filtered, so everything after
            ' this point keeps its previous state.
            If vinylCurrentProfile Is Nothing Then Exit Sub

            ' temp keeps this profile for the exact-match and substring checks that drive finish
            ' type, which piece, notched, unit type, sash and length.
            temp = vinylCurrentProfile

            If ExtrusionColor IsNot Nothing Then
                Dim vinylExtColorTempList As New List(Of String)
                IsValid = False
                HasRecords = False
                CurrBkEndVal = ""
                If ExtrusionColor IsNot Nothing Then
                    ' Extrusion color answers are rebuilt: all are hidden, then each is shown only
                    ' if the table has a row for this profile with that color. LIKE with a
                    ' trailing % matches on prefix, so profile 'B5171' also matches rows whose
                    ' Profile starts with 'B5171' followed by more text. Blank back-end names are
                    ' skipped, and 'N/A' is never shown by this loop.
                    ExtrusionColor.Answers.HideAllAnswers()

                    For Each ans As Answer In ExtrusionColor.Answers

                        CurrBkEndVal = ans.BackendName

                        Sql = "SELECT [Vinyl Extrusion Color] FROM [Milenix_CompParts_VinylExtrusion]"
                        Sql &= "  WHERE [Profile] LIKE '" & EscapeForSQL(vinylCurrentProfile) & "%'"
                        ds = Nothing
                        ' The same query runs for every answer, and ds is cleared first so each
                        ' answer is checked against a freshly filled table.
                        FillAttributeDataset(Sql, ds)

                        If CurrBkEndVal <> "" Then
                            HasRecords = True
                            If CurrBkEndVal <> "N/A" Then
                                sWhere = "[Vinyl Extrusion Color] = '" & EscapeForSQL(CurrBkEndVal) & "'"
                                If ComponentPart_CheckIfAnswerValid(sWhere, ds) = True Then
                                    IsValid = True
                                    ans.Visible = True
                                End If
                            End If
                        End If
                    Next ans

                    ' The question itself is shown only when at least one answer passed the table
                    ' check.
                    If IsValid = True And HasRecords = True Then
                        ExtrusionColor.Visible = True
                    End If

                    ' 'Cloud-Silver' and 'Cloud-Moondance' are passed to ValidateInternalAnswers
                    ' as this question's internal answers.
                    vinylExtColorTempList.Add("Cloud-Silver")
                    vinylExtColorTempList.Add("Cloud-Moondance")
                    ValidateInternalAnswers(SourceWindow, ExtrusionColor, vinylExtColorTempList)

                    ValidateCurrentQuestion(ExtrusionColor, Nothing)
                End If

            End If

            If FinishType IsNot Nothing Then
                ' Finish type choices depend on the profile. A profile containing 'B5134' or
                ' 'B5235' gets seven finishes; one containing 'B0208', 'B5191', 'B5160' or 'B5159'
                ' gets only K-Kron2 and Unfinished. For any other profile every answer stays
                ' hidden and the question is not shown here. Contains is used, so a code inside a
                ' longer profile string matches too.
                FinishType.HideAllAnswers()

                If temp.Contains("B0208") Or temp.Contains("B5191") Or temp.Contains("B5160") Or temp.Contains("B5159") Or temp.Contains("B5134") Or temp.Contains("B5235") Then

                    If temp.Contains("B5134") Or temp.Contains("B5235") Then
                        'Primed Latex
                        FinishType.Answers("Primed Latex").Visible = True
                        'KP2 Primed
                        FinishType.Answers("KP2 Primed").Visible = True
                        'Unfinished
                        FinishType.Answers("Unfinished").Visible = True
                        'Double Coat Clear
                        FinishType.Answers("Double Coat Clear").Visible = True
                        'Stain with Double Coat Sealer
                        FinishType.Answers("Stain with Double Coat Sealer").Visible = True
                        'Colored Prefinish
                        FinishType.Answers("Colored Prefinish").Visible = True
                        'Interior Paint (Forgent Match)
                        FinishType.Answers("Interior Paint (Forgent Match)").Visible = True
                        FinishType.Visible = True
                    Else
                        FinishType.Answers("K-Kron2").Visible = True
                        FinishType.Answers("Unfinished").Visible = True
                        FinishType.Visible = True
                    End If
                End If

                ValidateCurrentQuestion(FinishType, Nothing)
            End If

            ' The finish is read after FinishType's validation; it decides whether Color is
            ' offered and which colors appear.
            FinishTypeValue = GetQuestionCurrentBackEndValue(SourceWindow, "Vinyl Extrusion Component Parts", "Finish Type", True, "")

            If Color IsNot Nothing Then
                ' Color is shown only for the four finishes that take a color. Each color answer
                ' appears when PK_LookupAttribute returns the string 'True' for the finish and
                ' that color's back-end name; any other result leaves it hidden.
                If FinishTypeValue = "K-Kron2" Or FinishTypeValue = "Stain with Double Coat Sealer" _
                    Or FinishTypeValue = "Colored Prefinish" Or FinishTypeValue = "Interior Paint (Forgent Match)" Then
                    Color.Visible = True
                    Color.HideAllAnswers()
                    For Each ans As Answer In Color.Answers
                        GridAttribute = CommonConstants.PK_LookupAttribute(SourceWindow, CStr(10), FinishTypeValue, ans.BackendName, "-")
                        If GridAttribute = "True" Then
                            ans.Visible = True
                        End If
                        ' For K-Kron2, twelve named colors get a swatch help image. The image is
                        ' set whether or not the lookup made that answer visible.
                        If FinishTypeValue = "K-Kron2" Then
                            Select Case ans.BackendName
                                Case "Antique Red", "Bayleaf", "Butterscotch", "Cape Cod", "Frosted Jade", "Kiwi", _
                                    "Manchester", "Merlot", "Patriotic Blue", "Pumpkin Spice", "Sand", "Waterford"
                                    If ans.BackendName = "Antique Red" Then
                                        ans.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-AR.gif"
                                    ElseIf ans.BackendName = "Bayleaf" Then
                                        ans.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-BL.gif"
                                    ElseIf ans.BackendName = "Butterscotch" Then
                                        ans.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-BS.gif"

                                    ElseIf ans.BackendName = "Cape Cod" Then
                                        ans.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-CC.gif"
                                    ElseIf ans.BackendName = "Frosted Jade" Then
                                        ans.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-FJ.gif"
                                    ElseIf ans.BackendName = "Kiwi" Then
                                        ans.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-KI.gif"

                                    ElseIf ans.BackendName = "Manchester" Then
                                        ans.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MN.gif"
                                    ElseIf ans.BackendName = "Merlot" Then
                                        ans.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-ML.gif"
                                    ElseIf ans.BackendName = "Patriotic Blue" Then
                                        ans.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-PB.gif"

                                    ElseIf ans.BackendName = "Pumpkin Spice" Then
                                        ans.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-PS.gif"
                                    ElseIf ans.BackendName = "Sand" Then
                                        ans.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-SN.gif"
                                    ElseIf ans.BackendName = "Waterford" Then
                                        ans.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-WF.gif"
                                    End If
                            End Select
                        End If
                    Next
                End If

                ' Custom-color handling runs for any color whose back-end value contains 'Custom',
                ' even when Color was not shown above.
                ColorValue = GetQuestionCurrentBackEndValue(SourceWindow, "Vinyl Extrusion Component Parts", "Color", True, "")
                If ColorValue.Contains("Custom") Then
                    If CustomColor IsNot Nothing Then
                        CustomColor.Visible = True
                    End If

                    ' Internal users see the approval question. A 'Yes' shows the approver locked,
                    ' stamps it with the user and time from CustomString only if it is still
                    ' empty, and opens the comments and the two list add-ons. A 'No' clears the
                    ' approver, so a later 'Yes' stamps it again.
                    If Not CustomColorApproval Is Nothing And CC_IsInternal(SourceWindow) Then
                        Dim CustomColorApprovalValue As String = ""
                        Dim CustomColorApprovedByValue As String = ""
                        CustomColorApproval.Visible = True
                        CustomColorApprovalValue = GetQuestionCurrentBackEndValue(SourceWindow, "Vinyl Extrusion Component Parts", "Custom Color Approval", True, "")
                        If CustomColorApprovedBy IsNot Nothing Then
                            CustomColorApprovedByValue = CustomColorApprovedBy.CurrentStringValue
                            If CustomColorApprovalValue = "Yes" Then
                                CustomColorApprovedBy.Visible = True
                                CustomColorApprovedBy.Locked = True
                                CustomColorApprovedBy.CommonLocked = CommonLock.NotLocked
                                If CustomColorApprovedByValue = "" Then
                                    CustomColorApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                                End If
                                CustomColorApprovalComments.Visible = True
                                CustomColorApprovalComments.Locked = False
                                CustomColorApprovalComments.CommonLocked = CommonLock.LockedByUser
                                CustomColorListAddon.Visible = True
                                CustomColorShippingSetupListAddon.Visible = True
                                ' The color code question appears only for the exact value
                                ' 'Custom', not for other values that merely contain it.
                                If ColorValue = "Custom" Then
                                    CustomMilenixColorCode.Visible = True
                                End If
                            ElseIf CustomColorApprovalValue = "No" Then
                                CustomColorApprovedBy.CurrentStringValue = ""
                            End If
                        End If
                    ElseIf GetQuestionCurrentBackEndValue(SourceWindow, "Vinyl Extrusion Component Parts", "Custom Color Approval", False, "") = "Yes" Then
                        CustomColorApprovedBy.Visible = True
                        CustomColorApprovedBy.Locked = True
                        CustomColorApprovedBy.CommonLocked = CommonLock.NotLocked
                        CustomColorApprovalComments.Visible = True
                        CustomColorApprovalComments.Locked = True
                        CustomColorApprovalComments.CommonLocked = CommonLock.NotLocked
                    End If
                End If

                ValidateCurrentQuestion(Color, Nothing)
            End If

            If WhichPiece IsNot Nothing Then
                ' Which piece is asked only for profile 'B5171', as an exact match. Its answer is
                ' what the LS/RS tenon choice in the part-number lookup reads.
                If temp = "B5171" Then
                    WhichPiece.Visible = True
                End If

                ValidateCurrentQuestion(WhichPiece, Nothing)
            End If

            ' Flags and the specify length are reset because the extrusion color loop and the
            ' part-number lookup have already used them.
            bFilterOut = False
            fSpecifyLen = 0
            IsValid = False
            HasRecords = False
            IsValidIstVerified = False
            CurrBkEndVal = ""

            ' Lengths are filtered only for a real profile; 'Other' leaves the Length question
            ' untouched here.
            If Not (vinylCurrentProfile Is Nothing Or temp = "Other") Then

                If Not Length Is Nothing Then
                    ' Same table check as for extrusion color, applied to length. For each length
                    ' answer found for the profile, a second check looks for any row in the same
                    ' result with Unable To Cut Down = 'Yes'. That check is not tied to the length
                    ' being tested, so one such row anywhere in the profile's rows sets the flag.
                    Length.Answers.HideAllAnswers()

                    For Each ans As Answer In Length.Answers

                        CurrBkEndVal = ans.BackendName
                        Sql = "SELECT [Vinyl Extrusion Length], [Unable To Cut Down] FROM [Milenix_CompParts_VinylExtrusion]"
                        Sql &= "  WHERE [Profile] LIKE '" & EscapeForSQL(vinylCurrentProfile) & "%'"
                        ds = Nothing
                        FillAttributeDataset(Sql, ds)

                        If CurrBkEndVal <> "" Then
                            HasRecords = True

                            If CurrBkEndVal <> "N/A" Then

                                sWhere = "[Vinyl Extrusion Length] = '" & EscapeForSQL(CurrBkEndVal) & "'"
                                If ComponentPart_CheckIfAnswerValid(sWhere, ds) = True Then
                                    IsValid = True
                                    ans.Visible = True
                                    AttributeValues = "Yes"

                                    sWhere = "[Unable To Cut Down] = '" & EscapeForSQL(AttributeValues) & "'"
                                    If ComponentPart_CheckIfAnswerValid(sWhere, ds) = True Then
                                        IsValidIstVerified = True
                                    End If
                                End If
                            End If
                        End If
                    Next ans

                    ' When lengths exist but no row is marked unable to cut down, the 'Specify'
                    ' answer is also shown.
                    If IsValid = True And HasRecords = True Then
                        Length.Visible = True
                        If IsValidIstVerified = False Then
                            Length.Answers.SetVisible(True, "Specify")
                        End If
                    End If

                    tempAttribList = New List(Of String)
                    Dim IsCVProfile As Boolean = False
                    Dim ProfilePrefix As String = ""
                    ' Profiles starting with 'CV' pass 'Specify' as an internal answer of Length;
                    ' for others the list is empty. Unlike the extrusion color step,
                    ' ValidateCurrentQuestion runs before ValidateInternalAnswers here.
                    ProfilePrefix = Mid(temp, 1, 2)
                    If ProfilePrefix = "CV" Then
                        IsCVProfile = True
                    End If
                    If IsCVProfile Then
                        tempAttribList.Add("Specify")
                    End If

                    ValidateCurrentQuestion(Length, Nothing)
                    ValidateInternalAnswers(SourceWindow, Length, tempAttribList)
                End If
            End If

            ' A 'Specify' length shows Cut Length and takes its number from the window's own Cut
            ' Length question. Any other non-empty length is converted with Frac2Num.
            tempStr = GetQuestionCurrentBackEndValue(SourceWindow, "Vinyl Extrusion Component Parts", "Length", True, "")
            If tempStr = "Specify" Then
                CutLength.Visible = True
                If CutLength IsNot Nothing Then
                    fSpecifyLen = SourceWindow.QuestionGroups("Vinyl Extrusion Component Parts").Questions("Cut Length").CurrentFloatValue
                End If
            ElseIf tempStr <> "" Then
                fSpecifyLen = CommonConstants.Frac2Num(tempStr)
            End If

            ValidateCurrentQuestion(CutLength, Nothing)

            If Notched IsNot Nothing Then
                'Notched
                '~~~~~~~
                'If Component profile = “B5804” or “B5805” or “B5806” or “B5189”: show question.
                '“B5804”       Sash, Interlock Meeting Rail
                '“B5805”       Frame, Interlock Head Rail
                '“B5806”       Frame, Interlock Sill Rail
                '“B5189”       Glazing Stop, Interlock
                If temp = "B5804" Or temp = "B5805" Or temp = "B5806" Or temp = "B5189" Then
                    Notched.Visible = True

                End If
                ValidateCurrentQuestion(Notched, Nothing)
            End If

            If Not TypeofUnit Is Nothing Then
                ' Type of unit is asked only for profiles 'MW012' and 'MW030', as exact matches.
                If temp = "MW012" Or temp = "MW030" Then
                    TypeofUnit.Visible = True
                End If

                ValidateCurrentQuestion(TypeofUnit, Nothing)
            End If

            ' Read after TypeofUnit's validation; it picks the sash answers below.
            strType = GetQuestionCurrentBackEndValue(SourceWindow, "Vinyl Extrusion Component Parts", "Type of Unit", True, "")

            If Not SashType Is Nothing Then
                If temp = "MW012" Or temp = "MW030" Then
                    SashType.Visible = True
                    ' All sash answers are hidden, then the set for the unit type is shown.
                    ' 'Double Hung' gives top and bottom sash, 'Sliding Window' the four fixed or
                    ' active left/right choices, and 'Triple Sliding Window' center and the two
                    ' flankers. Any other unit type leaves the question shown with no answers.
                    SashType.HideAllAnswers()
                    If strType = "Double Hung" Then
                        SashType.Answers.SetVisible(True, "Top Sash")
                        SashType.Answers.SetVisible(True, "Bottom Sash")

                    ElseIf strType = "Sliding Window" Then
                        SashType.Answers.SetVisible(True, "Fixed Right (OSV)")
                        SashType.Answers.SetVisible(True, "Fixed Left (OSV)")
                        SashType.Answers.SetVisible(True, "Active Right (OSV)")
                        SashType.Answers.SetVisible(True, "Active Left (OSV)")

                    ElseIf strType = "Triple Sliding Window" Then
                        SashType.Answers.SetVisible(True, "Center")
                        SashType.Answers.SetVisible(True, "Left Flanker (OSV)")
                        SashType.Answers.SetVisible(True, "Right Flanker (OSV)")
                    End If

                    ' MW030 then loses the top, fixed and center choices. So a Double Hung MW030
                    ' offers only 'Bottom Sash', a sliding one only the two active sashes, and a
                    ' triple sliding one only the two flankers.
                    If temp = "MW030" Then
                        SashType.Answers.SetVisible(False, "Top Sash")
                        SashType.Answers.SetVisible(False, "Fixed Right (OSV)")
                        SashType.Answers.SetVisible(False, "Fixed Left (OSV)")
                        SashType.Answers.SetVisible(False, "Center")
                    End If
                End If

                ValidateCurrentQuestion(SashType, Nothing)
            End If

            If Not Quantity Is Nothing Then
                ' Quantity is always shown for stand-alone vinyl extrusion parts, whatever the
                ' profile.
                Quantity.Visible = True
            End If

            ValidateCurrentQuestion(Quantity, Nothing)

        End If
    End Sub


End Class
