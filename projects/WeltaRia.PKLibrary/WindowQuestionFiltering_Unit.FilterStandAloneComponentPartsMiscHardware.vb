' Narrows the answer lists of standalone component-part items, either miscellaneous window or door
' hardware or paint and stain, by looking them up in attribute tables, and then fills in the
' matching part number, description and lead time. Each step hides every answer of a question,
' shows only those whose backend name matches a row returned by a query, and validates the
' question. It then reads that question's current value back from the window to build the next
' query. Because of this the order is fixed: Hardware Type feeds Color, and both feed Part Number;
' Finish Type feeds Color, those two feed Size, and all three feed Part Number. The Question
' objects are passed by reference and changed in place, while the selected values come from
' SourceWindow under the "Component Parts" group.
Imports WeltaRia.Common
Imports WeltaRia
Imports ZALDETIA.Data

Partial Public Class WindowQuestionFiltering_Unit : Inherits VSAPKLibrary

#Region "Standalone Component Parts"

    ''' <summary>
    ''' Runs only when the window is a standalone miscellaneous window or door hardware item.
    ''' Otherwise, or when any listed question except ProfileNumber is Nothing, it returns without
    ''' touching any question. The part number is not picked by the user; it is looked up from the
    ''' current Hardware Type and Color.
    ''' </summary>
    Private Sub FilterStandAloneComponentPartsMiscHardware(ByVal SourceWindow As AWindow, _
                       ByRef Color As Question, _
                       ByRef PartNumber As Question, _
                       ByRef BasePartNumber As Question, _
                       ByRef ProfileNumber As Question, _
                       ByRef PartDescription As Question, _
                       ByRef PartLeadTime As Question, _
                       ByRef Quantity As Question, _
                       ByRef ADA As Question, _
                       ByRef HardwareType As Question)

        ' All eight checks must pass. ProfileNumber is not tested here and is only handed to
        ' ValidateCurrentQuestion at the end.
        If Color Is Nothing Then Exit Sub
        If ADA Is Nothing Then Exit Sub
        If Quantity Is Nothing Then Exit Sub
        If PartNumber Is Nothing Then Exit Sub
        If BasePartNumber Is Nothing Then Exit Sub
        If PartDescription Is Nothing Then Exit Sub
        If PartLeadTime Is Nothing Then Exit Sub
        If HardwareType Is Nothing Then Exit Sub

        Dim IsStandAloneCPMiscWinHardware As Boolean
        Dim IsStandAloneCPMiscDoorHardware As Boolean

        Dim IsOnDevServer As Boolean

        Dim KitchenPullout_Backsplash As String
        Dim KitchenPullout_Rail As String
        Dim KitchenPullout_Drawer As String


        Dim LoopAnswerKey As String
        Dim ProductFilterText As String
        Dim LoopAnswerValue As String
        Dim VendorAnswerValue As String
        Dim ProductAnswerS As String

        LoopAnswerKey = "-"

        KitchenPullout_Backsplash = "-"
        KitchenPullout_Drawer = "-"
        KitchenPullout_Rail = "-"

        ProductFilterText = ""
        ProductAnswerS = ""
        VendorAnswerValue = ""
        LoopAnswerValue = ""

        Dim NewContentL3 As String

        ' Both flags are read from the window; when both are true, the window-hardware content
        ' type below takes precedence.
        IsStandAloneCPMiscWinHardware = CSSharedFunctions.CC_IsStandAloneComponentPartsMiscWindowHardware(SourceWindow)
        IsStandAloneCPMiscDoorHardware = CSSharedFunctions.CC_IsStandAloneComponentPartsMiscDoorHardware(SourceWindow)

        IsOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)


        If IsStandAloneCPMiscWinHardware = False And IsStandAloneCPMiscDoorHardware = False Then Exit Sub

        NewContentL3 = ""

        ' NewContentL3 becomes the Content Type filter for the Hardware Type query. Because of the
        ' ElseIf, only window hardware types are offered when both flags are set.
        If IsStandAloneCPMiscWinHardware = True Then
            NewContentL3 = "Miscellaneous Window Hardware"
        ElseIf IsStandAloneCPMiscDoorHardware = True Then
            NewContentL3 = "Miscellaneous Door Hardware"
        End If

        Dim LoopDS As System.Data.DataTable = Nothing
        Dim LoopDR As System.Data.DataRow = Nothing
        Dim LoopStrSQL As String

        Dim LoopAnswer As Answer

        If (HardwareType Is Nothing) = False Then

            ' Every answer is hidden first, so after the loop the visible answers are exactly
            ' those that matched a row. The question itself is made visible only when at least one
            ' answer matched; otherwise its visibility is left as it was.
            HardwareType.Answers.HideAllAnswers()

            Dim HardwareTypeFound As Boolean
            HardwareTypeFound = False

            'Fill Hardware Type
            LoopStrSQL = "SELECT [Hardware Type] FROM [Milenix_CompParts_MiscHardware]"
            ' GROUP BY yields one row per distinct Hardware Type for the content type, and each
            ' answer is checked against that set.
            LoopStrSQL = LoopStrSQL & " WHERE [Content Type] = '" & CSSharedFunctions.EscapeForSQL(NewContentL3) & "'"
            LoopStrSQL = LoopStrSQL & " GROUP BY [Hardware Type]"

            ' Cleared before every fill, so a table from an earlier query cannot stand in if the
            ' fill leaves the variable unchanged.
            LoopDS = Nothing
            FillAttributeDataset(LoopStrSQL, LoopDS)

            For Each LoopAnswer In HardwareType.Answers
                LoopAnswerValue = LoopAnswer.BackendName
                ' Answers whose backend name is "N/A" are never made visible by this loop, so they
                ' stay hidden after HideAllAnswers.
                If LoopAnswerValue <> "N/A" Then
                    ' The filter is an expression over the columns of LoopDS; for example, backend
                    ' name Hinge gives [Hardware Type] = 'Hinge'.
                    ProductFilterText = "[Hardware Type] = '" & CSSharedFunctions.EscapeForSQL(LoopAnswerValue) & "'"


                    If ComponentPart_CheckIfAnswerValid(ProductFilterText, LoopDS) = True Then
                        HardwareTypeFound = True
                        LoopAnswer.Visible = True
                    End If


                End If

            Next

            If (HardwareTypeFound = True) Then
                HardwareType.Visible = True
            End If

        End If
        ' Each question is validated after its answers are filtered and before its value is read
        ' back for the next step.
        ValidateCurrentQuestion(HardwareType, Nothing)


        'Get Hardware Type
        Dim CurrentHardwareType As String
        ' The value comes from the window by group and question name, not from the HardwareType
        ' parameter. It drives both the Color query and the Part Number query.
        CurrentHardwareType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Hardware Type", True, "")


        If (Color Is Nothing) = False Then
            Color.Answers.HideAllAnswers()

            Dim ColorControlFound As Boolean
            ColorControlFound = False

            'Fill Color Control
            LoopStrSQL = "SELECT [Color] FROM [Milenix_CompParts_MiscHardware]"
            ' LIKE with a trailing % is a prefix match: a current type of Hinge also admits colors
            ' from rows whose type is Hinge Pin. An empty current type matches every row, so every
            ' color in the table can be offered.
            LoopStrSQL = LoopStrSQL & " WHERE [Hardware Type] LIKE '" & CSSharedFunctions.EscapeForSQL(CurrentHardwareType) & "%'"
            LoopStrSQL = LoopStrSQL & " GROUP BY [Color]"

            LoopDS = Nothing
            FillAttributeDataset(LoopStrSQL, LoopDS)

            For Each LoopAnswer In Color.Answers
                LoopAnswerKey = LoopAnswer.BackendName
                If LoopAnswerKey <> "N/A" Then
                    ProductFilterText = "[Color] = '" & CSSharedFunctions.EscapeForSQL(LoopAnswerKey) & "'"


                    If ComponentPart_CheckIfAnswerValid(ProductFilterText, LoopDS) = True Then
                        ColorControlFound = True
                        LoopAnswer.Visible = True
                    End If

                End If
            Next
            If ColorControlFound Then
                Color.Visible = True
            End If
        End If

        ValidateCurrentQuestion(Color, Nothing)


        'Get Color
        Dim CurrentColorControl As String
        CurrentColorControl = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Color", True, "")

        'Fill Quantity
        If (Quantity Is Nothing) = False Then
            ' Quantity has no lookup; it is simply shown whenever it exists.
            Quantity.Visible = True
        End If
        ValidateCurrentQuestion(Quantity, Nothing)

        If (PartNumber Is Nothing) = False And (BasePartNumber Is Nothing) = False Then

            PartNumber.Answers.HideAllAnswers()
            BasePartNumber.Answers.HideAllAnswers()

            Dim PartNumberControlFound As Boolean
            PartNumberControlFound = False
            Dim PartNumberValueFound As Boolean
            PartNumberValueFound = False

            Dim LoopPartNum As String = ""
            Dim LoopProfile As String = ""

            'Fill Part Number
            LoopStrSQL = "SELECT [Part Number] FROM [Milenix_CompParts_MiscHardware]"
            ' Unlike the Color query, this one uses exact equality on both Hardware Type and
            ' Color, so an empty selection finds only rows whose column is itself empty.
            LoopStrSQL = LoopStrSQL & " WHERE [Part Number] <> ''"
            LoopStrSQL = LoopStrSQL & " AND [Hardware Type] = '" & CSSharedFunctions.EscapeForSQL(CurrentHardwareType) & "'"
            LoopStrSQL = LoopStrSQL & " AND [Color] = '" & CSSharedFunctions.EscapeForSQL(CurrentColorControl) & "'"

            LoopDS = Nothing
            FillAttributeDataset(LoopStrSQL, LoopDS)

            If Not (LoopDS Is Nothing) Then
                If LoopDS.Rows.Count > 0 Then
                    PartNumberControlFound = True
                    PartNumberValueFound = True
                    ' Only the first returned row is used. With no ORDER BY, the database decides
                    ' which row comes first when several match.
                    LoopPartNum = LoopDS.Rows(0)("Part Number").ToString()

                    If LoopPartNum <> "" Then

                        ' The first Profile found for that part number in the general
                        ' component-parts table is kept in LoopProfile.
                        LoopStrSQL = "SELECT [Profile] FROM [Milenix_CompParts]"
                        LoopStrSQL = LoopStrSQL & " WHERE [Part Number] = '" & CSSharedFunctions.EscapeForSQL(LoopPartNum) & "'"
                        LoopDS = Nothing
                        FillAttributeDataset(LoopStrSQL, LoopDS)
                        If Not (LoopDS Is Nothing) Then
                            If LoopDS.Rows.Count > 0 Then
                                LoopProfile = LoopDS.Rows(0)("Profile").ToString()
                            End If
                        End If

                    End If

                End If
            End If

            If PartNumberControlFound = True Then

                PartNumber.Visible = True
                If (BasePartNumber Is Nothing) = False Then
                    ' BasePartNumber receives the full value as found, before any -Dup trimming,
                    ' while PartNumber below gets the trimmed one.
                    BasePartNumber.CurrentStringValue = LoopPartNum
                End If

                If Not (PartNumber Is Nothing) Then
                    If LoopPartNum.Contains("-Dup") Then
                        ' A part number containing -Dup is cut to its first seven characters with
                        ' trailing spaces removed; for example, 1234567-Dup2 becomes 1234567.
                        LoopPartNum = RTrim(Left(LoopPartNum, 7))
                    End If
                    PartNumber.CurrentStringValue = LoopPartNum
                    PartNumber.Locked = True
                    PartNumber.CommonLocked = False
                    Dim strOtherPartData As String()
                    Dim PartnumberDescription As String
                    Dim PartNumberLeadTime As String
                    ' PKOtherPartData returns fields separated by |. Field 0 is used as the
                    ' description and field 3 as the lead time.
                    strOtherPartData = Split(CSSharedFunctions.PKOtherPartData(SourceWindow, LoopPartNum), "|")
                    ' UBound > 0 needs at least two fields, so a result with no | in it leaves the
                    ' description untouched.
                    If UBound(strOtherPartData) > 0 Then
                        PartnumberDescription = Trim(strOtherPartData(0))
                        ' UNKNOWN and empty text count as no description, so PartDescription keeps
                        ' whatever visibility and value it had.
                        If PartnumberDescription <> "UNKNOWN" And PartnumberDescription <> "" Then
                            PartDescription.Visible = True
                            PartDescription.CurrentStringValue = PartnumberDescription
                            PartDescription.Locked = True
                            PartDescription.CommonLocked = False
                        End If
                    End If

                    ' UBound > 3 needs at least five fields; for A|B|C|14|D the upper bound is 4
                    ' and the lead time is 14.
                    If UBound(strOtherPartData) > 3 Then
                        PartNumberLeadTime = Trim(strOtherPartData(3))
                        ' The text is trimmed first, so " 0 " also counts as zero. UNKNOWN and 0
                        ' leave PartLeadTime untouched; any other text goes through CSng, which
                        ' raises InvalidCastException if it is not numeric.
                        If PartNumberLeadTime <> "UNKNOWN" And PartNumberLeadTime <> "0" Then
                            PartLeadTime.Visible = True
                            PartLeadTime.CurrentFloatValue = CSng(PartNumberLeadTime)
                            PartLeadTime.Locked = True
                            PartLeadTime.CommonLocked = False
                        End If
                    End If


                End If

            End If

            ' PartNumber is shown whether or not a row was found, so the user sees either the
            ' looked-up number or the customer-service message below.
            PartNumber.Visible = True

            ' With no matching row, the part number text becomes a fixed message telling the user
            ' to contact customer service, and it is locked like a real part number.
            If PartNumberValueFound = False Then
                LoopPartNum = "Part Not in Sharepoint - Contact Customer Service"
                PartNumberValueFound = True
            End If

            If Not (PartNumber Is Nothing) Then
                ' When a part was found, this writes the already-trimmed LoopPartNum again, so the
                ' value and lock state match what was set above.
                PartNumber.CurrentStringValue = LoopPartNum
                PartNumber.Locked = True
                PartNumber.CommonLocked = False
            End If




        End If

        'Validate
        ValidateCurrentQuestion(PartNumber, Nothing)
        ' These run even when the Part Number block was skipped, so PartDescription and
        ' PartLeadTime are validated whether or not the lookup changed them.
        ValidateCurrentQuestion(BasePartNumber, Nothing)
        ValidateCurrentQuestion(ProfileNumber, Nothing)
        ValidateCurrentQuestion(PartDescription, Nothing)
        ValidateCurrentQuestion(PartLeadTime, Nothing)

    End Sub

    ''' <summary>
    ''' Runs only for a standalone paint or stain item, and returns early when FinishType, Color,
    ''' Size or Quantity is Nothing. The cascade is Finish Type, Color, the custom-color approval
    ''' questions, Size, then Part Number. Every step after Finish Type filters on the values
    ''' selected in the steps before it.
    ''' </summary>
    Private Sub FilterStandAloneComponentPartsStain(ByVal SourceWindow As AWindow, _
                       ByRef FinishType As Question, _
                       ByRef Color As Question, _
                       ByRef Size As Question, _
                       ByRef CustomColor As Question, _
                       ByRef CustomColorApproval As Question, _
                       ByRef CustomColorApprovedBy As Question, _
                       ByRef CustomColorApprovalComments As Question, _
                       ByRef CustomColorVendor As Question, _
                       ByRef CustomColorQuoteFromVendor As Question, _
                       ByRef CustomMilenixColorCode As Question, _
                       ByRef CustomColorListAddon As Question, _
                       ByRef CustomColorShippingSetupListAddon As Question, _
                       ByRef CustomColorVendorQuoteLeadTimeDays As Question, _
                       ByRef PartNumber As Question, _
                       ByRef BasePartNumber As Question, _
                       ByRef ProfileNumber As Question, _
                       ByRef PartDescription As Question, _
                       ByRef PartLeadTime As Question, _
                       ByRef Quantity As Question)

        If FinishType Is Nothing Then Exit Sub
        If Color Is Nothing Then Exit Sub
        If Size Is Nothing Then Exit Sub
        If Quantity Is Nothing Then Exit Sub

        Dim IsStandAloneCPStain As Boolean

        Dim StainWindow_Backsplash As String
        Dim StainWindow_Rail As String
        Dim ProductAnswerS As String
        Dim StainWindow_Vendor As String


        Dim LoopAnswerKey As String
        Dim ProductFilterText As String
        Dim LoopAnswerValue As String
        Dim VendorAnswerValue As String
        LoopAnswerKey = "-"

        StainWindow_Backsplash = "-"
        ProductAnswerS = "-"
        StainWindow_Rail = "-"
        StainWindow_Vendor = "-"

        ProductFilterText = ""
        VendorAnswerValue = ""
        LoopAnswerValue = ""

        Dim SelectedCustomColorApproval As String
        Dim SelectedCustomColorApprovedBy As String

        Dim FilteringPerformed As Boolean = False

        ' When this is false nothing below runs, so no question is hidden, shown or validated by
        ' this method.
        IsStandAloneCPStain = CSSharedFunctions.CC_IsStandAloneComponentPartsStain(SourceWindow)

        If IsStandAloneCPStain = True Then

            FilteringPerformed = True

            Dim LoopAnswerList As List(Of String)
            LoopAnswerList = New List(Of String)

            Dim LoopDS As System.Data.DataTable = Nothing
            Dim LoopDR As System.Data.DataRow = Nothing
            Dim LoopStrSQL As String
            Dim LoopAnswer As Answer

            Dim GetSelectedFinishType As String
            Dim GetSelectedColor As String
            Dim SelectedSize As String

            Dim CheckFinishType As Boolean

            CheckFinishType = True

            If FilteringPerformed = True Then

                If IsStandAloneCPStain = True Then


                    ' These questions are shown before their answers are filtered. Unlike the
                    ' hardware method, a question here stays visible even when none of its answers
                    ' matches a row.
                    FinishType.Visible = True
                    Color.Visible = True
                    Size.Visible = True


                    PartNumber.Visible = True

                End If

            End If
            If CheckFinishType = True Then

                'Fill Finish Type
                If (FinishType Is Nothing) = False Then
                    FinishType.HideAllAnswers()
                End If

                Dim FinishTypeFound As Boolean
                FinishTypeFound = False

                LoopStrSQL = "SELECT [Finish Type] FROM [Milenix_CompParts_PaintStain]"
                ' The Finish Type list does not depend on any other selection, which makes it the
                ' root of this cascade.
                LoopStrSQL = LoopStrSQL & " WHERE [Finish Type] <> ''"
                LoopStrSQL = LoopStrSQL & " GROUP BY [Finish Type]"

                LoopDS = Nothing
                FillAttributeDataset(LoopStrSQL, LoopDS)

                For Each LoopAnswer In FinishType.Answers
                    ProductAnswerS = LoopAnswer.BackendName
                    If ProductAnswerS <> "N/A" Then
                        ProductFilterText = "[Finish Type] = '" & CSSharedFunctions.EscapeForSQL(ProductAnswerS) & "'"
                        If ComponentPart_CheckIfAnswerValid(ProductFilterText, LoopDS) = True Then
                            FinishTypeFound = True
                            LoopAnswer.Visible = True
                        End If
                    End If
                Next

                If FinishTypeFound = True Then
                    FinishType.Visible = True
                End If

                ' The two finish types listed here are handed to ValidateInternalAnswers after the
                ' table filter has set each answer's visibility.
                LoopAnswerList.Add("Anodized")
                LoopAnswerList.Add("Mica 70% Fluoropolymer")
                CSSharedFunctions.ValidateInternalAnswers(SourceWindow, FinishType, LoopAnswerList)


                ValidateCurrentQuestion(FinishType, Nothing)


            End If

            'Get Finish Type
            GetSelectedFinishType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Finish Type", True, "")

            If CheckFinishType = True Then


                'Fill Color
                If (Color Is Nothing) = False Then
                    Color.Answers.HideAllAnswers()


                    Dim ColorFound As Boolean
                    ColorFound = False

                    LoopStrSQL = "SELECT [Color] FROM [Milenix_CompParts_PaintStain]"
                    ' This is the same prefix match as in the hardware method: an empty Finish
                    ' Type matches every row, so every color in the table can be offered.
                    LoopStrSQL = LoopStrSQL & " WHERE [Finish Type] LIKE '" & CSSharedFunctions.EscapeForSQL(GetSelectedFinishType) & "%'"
                    LoopStrSQL = LoopStrSQL & " GROUP BY [Color]"

                    LoopDS = Nothing
                    FillAttributeDataset(LoopStrSQL, LoopDS)

                    For Each LoopAnswer In Color.Answers
                        LoopAnswerKey = LoopAnswer.BackendName
                        If LoopAnswerKey <> "N/A" Then
                            ProductFilterText = "[Color] = '" & CSSharedFunctions.EscapeForSQL(LoopAnswerKey) & "'"
                            If ComponentPart_CheckIfAnswerValid(ProductFilterText, LoopDS) = True Then
                                ColorFound = True
                                LoopAnswer.Visible = True
                            End If
                        End If
                    Next

                    If ColorFound = True Then
                        Color.Visible = True
                    End If
                End If

            End If

            ValidateCurrentQuestion(Color, Nothing)

            'Get Color
            GetSelectedColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Color", True, "")

            ' Any color whose backend value contains Custom opens the custom-color questions, for
            ' example Custom or Custom Match. The color-code question further down needs the value
            ' to be exactly Custom.
            If GetSelectedColor.Contains("Custom") = True Then
                If Not (CustomColor Is Nothing) Then
                    CustomColor.Visible = True
                End If
                ' Internal users can set the approval; others see it read-only once approved.
                If Not (CustomColorApproval Is Nothing) And CSSharedFunctions.CC_IsInternal(SourceWindow) Then
                    CustomColorApproval.Visible = True

                    SelectedCustomColorApproval = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Custom Color Approval", True, "")

                    If (CustomColorApprovedBy Is Nothing) = False Then
                        ' The previous approver text is captured before anything is written, so
                        ' that a stamp already present is kept.
                        SelectedCustomColorApprovedBy = CustomColorApprovedBy.CurrentStringValue


                        'Before reseting the checkbox to the authorized person.
                        If SelectedCustomColorApproval = "Yes" Then
                            CustomColorApprovedBy.Visible = True 'When Internal Color Specialist Releases a query this is were this needs to be
                            CustomColorApprovedBy.Locked = True
                            CustomColorApprovedBy.CommonLocked = False
                            ' The stamp from CustomString is written only when the field is empty,
                            ' so re-running the filter keeps the first approver and time.
                            If SelectedCustomColorApprovedBy = "" Then
                                CustomColorApprovedBy.CurrentStringValue = CSSharedFunctions.CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                            End If

                            ' With approval Yes, an internal user can still edit the approval
                            ' comments; the Else branch below shows the same comments locked.
                            CustomColorApprovalComments.Visible = True
                            CustomColorApprovalComments.Locked = False
                            CustomColorApprovalComments.CommonLocked = CommonLock.Unlocked

                            CustomColorListAddon.Visible = True


                            If GetSelectedColor = "Custom" Then
                                ' Contains("70%") covers Mica 70% Fluoropolymer and any other 70%
                                ' finish, and Contains("Stain") covers every stain finish. The
                                ' remaining finishes must match exactly.
                                If GetSelectedFinishType.Contains("70%") Or GetSelectedFinishType = "K-Kron2" Or GetSelectedFinishType = "Polyester" Or GetSelectedFinishType = "Anodized" Or GetSelectedFinishType = "Kynar" Or GetSelectedFinishType.Contains("Stain") Or GetSelectedFinishType = "Interior Paint" Or GetSelectedFinishType = "Colored Prefinish" Then
                                    CustomMilenixColorCode.Visible = True
                                End If
                            End If

                        ElseIf SelectedCustomColorApproval = "No" Then
                            ' Clearing the approver when approval is No means a later Yes gets a
                            ' fresh stamp, because the stamp is written only into an empty field.
                            CustomColorApprovedBy.CurrentStringValue = ""
                        End If


                    End If
                Else
                    ' Non-internal users, and any user when CustomColorApproval is Nothing, see
                    ' the approver and comments only once the stored approval is Yes, and both are
                    ' locked. The fourth argument here is False rather than True.
                    If CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Custom Color Approval", False, "") = "Yes" Then
                        CustomColorApprovedBy.Visible = True 'When Internal Color Specialist Releases a query this is were this needs to be
                        CustomColorApprovedBy.Locked = True
                        CustomColorApprovedBy.CommonLocked = False
                        CustomColorApprovalComments.Visible = True
                        CustomColorApprovalComments.Locked = True
                        CustomColorApprovalComments.CommonLocked = False
                    End If

                End If

            End If


            ' Color is validated a second time, after the custom-color questions have been shown
            ' or left hidden.
            ValidateCurrentQuestion(Color, Nothing)


            If CheckFinishType = True Then
                'Fill Size Control
                If (Size Is Nothing) = False Then
                    Size.Answers.HideAllAnswers()
                    LoopStrSQL = "SELECT [Size] FROM [Milenix_CompParts_PaintStain]"
                    LoopStrSQL = LoopStrSQL & " WHERE [Size] <> ''"
                    ' Size uses exact equality on Finish Type and Color, so it lists only sizes
                    ' for the exact pair selected, unlike the prefix match used for Color.
                    LoopStrSQL = LoopStrSQL & " AND [Finish Type] = '" & CSSharedFunctions.EscapeForSQL(GetSelectedFinishType) & "'"
                    LoopStrSQL = LoopStrSQL & " AND [Color] = '" & CSSharedFunctions.EscapeForSQL(GetSelectedColor) & "'"

                    LoopDS = Nothing
                    FillAttributeDataset(LoopStrSQL, LoopDS)

                    Dim SizeFound As Boolean

                    SizeFound = False

                    For Each LoopAnswer In Size.Answers
                        ' StainWindow_Backsplash is reused here to hold each Size answer's backend
                        ' name.
                        StainWindow_Backsplash = LoopAnswer.BackendName
                        If StainWindow_Backsplash <> "N/A" Then
                            ProductFilterText = "[Size] = '" & CSSharedFunctions.EscapeForSQL(StainWindow_Backsplash) & "'"

                            If ComponentPart_CheckIfAnswerValid(ProductFilterText, LoopDS) = True Then
                                SizeFound = True
                                LoopAnswer.Visible = True
                            End If
                        End If
                    Next

                    If SizeFound = True Then
                        Size.Visible = True
                    End If

                    ValidateCurrentQuestion(Size, Nothing)

                End If

            End If

            'Fill Quantity
            If (Quantity Is Nothing) = False Then
                ' As in the hardware method, Quantity has no lookup and is shown whenever it
                ' exists.
                Quantity.Visible = True
            End If
            ValidateCurrentQuestion(Quantity, Nothing)

            'Get SIZE
            SelectedSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Size", True, "")

            If CheckFinishType = True Then

                If (PartNumber Is Nothing = False) And (BasePartNumber Is Nothing = False) Then
                    PartNumber.Answers.HideAllAnswers()
                    BasePartNumber.Answers.HideAllAnswers()

                    Dim PartNumberControlFound As Boolean
                    PartNumberControlFound = False
                    Dim PartNumberValueFound As Boolean
                    PartNumberValueFound = False

                    Dim LoopPartNum As String = ""
                    Dim LoopProfile As String = ""
                    LoopStrSQL = "SELECT [Part Number] FROM [Milenix_CompParts_PaintStain]"
                    LoopStrSQL = LoopStrSQL & " WHERE [Part Number] <> ''"
                    LoopStrSQL = LoopStrSQL & " AND [Finish Type] = '" & CSSharedFunctions.EscapeForSQL(GetSelectedFinishType) & "'"
                    LoopStrSQL = LoopStrSQL & " AND [Color] = '" & CSSharedFunctions.EscapeForSQL(GetSelectedColor) & "'"
                    ' Finish Type, Color and Size must all match exactly. As before, only the
                    ' first row is used, and no ORDER BY fixes which row that is.
                    LoopStrSQL = LoopStrSQL & " AND [Size] = '" & CSSharedFunctions.EscapeForSQL(SelectedSize) & "'"

                    LoopDS = Nothing
                    FillAttributeDataset(LoopStrSQL, LoopDS)

                    If Not (LoopDS Is Nothing) Then
                        If LoopDS.Rows.Count > 0 Then
                            PartNumberControlFound = True
                            PartNumberValueFound = True
                            LoopPartNum = LoopDS.Rows(0)("Part Number").ToString()

                            If LoopPartNum <> "" Then

                                LoopStrSQL = "SELECT [Profile] FROM [Milenix_CompParts]"
                                LoopStrSQL = LoopStrSQL & " WHERE [Part Number] = '" & CSSharedFunctions.EscapeForSQL(LoopPartNum) & "'"
                                LoopDS = Nothing
                                FillAttributeDataset(LoopStrSQL, LoopDS)
                                If Not (LoopDS Is Nothing) Then
                                    If LoopDS.Rows.Count > 0 Then
                                        LoopProfile = LoopDS.Rows(0)("Profile").ToString()
                                    End If
                                End If

                            End If

                        End If
                    End If

                    If PartNumberControlFound = True Then

                        PartNumber.Visible = True
                        If (BasePartNumber Is Nothing) = False Then
                            ' BasePartNumber keeps the untrimmed value; the -Dup trimming below
                            ' applies only to PartNumber.
                            BasePartNumber.CurrentStringValue = LoopPartNum
                        End If

                        If Not (PartNumber Is Nothing) Then
                            If LoopPartNum.Contains("-Dup") Then
                                LoopPartNum = RTrim(Left(LoopPartNum, 7))
                            End If
                            PartNumber.CurrentStringValue = LoopPartNum
                            PartNumber.Locked = True
                            PartNumber.CommonLocked = False
                            Dim strOtherPartData As String()
                            Dim PartnumberDescription As String
                            Dim PartNumberLeadTime As String
                            ' The field layout and bounds checks are the same as in the hardware
                            ' method: two fields for a description, five for a lead time.
                            strOtherPartData = Split(CSSharedFunctions.PKOtherPartData(SourceWindow, LoopPartNum), "|")
                            If UBound(strOtherPartData) > 0 Then
                                PartnumberDescription = Trim(strOtherPartData(0))
                                If PartnumberDescription <> "UNKNOWN" And PartnumberDescription <> "" Then
                                    PartDescription.Visible = True
                                    PartDescription.CurrentStringValue = PartnumberDescription
                                    PartDescription.Locked = True
                                    PartDescription.CommonLocked = False
                                End If
                            End If

                            If UBound(strOtherPartData) > 3 Then
                                PartNumberLeadTime = Trim(strOtherPartData(3))
                                If PartNumberLeadTime <> "UNKNOWN" And PartNumberLeadTime <> "0" Then
                                    PartLeadTime.Visible = True
                                    PartLeadTime.CurrentFloatValue = CSng(PartNumberLeadTime)
                                    PartLeadTime.Locked = True
                                    PartLeadTime.CommonLocked = False
                                End If
                            End If

                        End If

                    End If

                    ' PartNumber is shown unconditionally here too, carrying either the trimmed
                    ' part number or the customer-service message.
                    PartNumber.Visible = True

                    If PartNumberValueFound = False Then
                        LoopPartNum = "Part Not in Sharepoint - Contact Customer Service"
                        PartNumberValueFound = True
                    End If

                    If Not (PartNumber Is Nothing) Then
                        PartNumber.CurrentStringValue = LoopPartNum
                        PartNumber.Locked = True
                        PartNumber.CommonLocked = False
                    End If
                    ' This block runs only when a part was found. BasePartNumber keeps the full
                    ' value set above, and PKOtherPartData is queried with the trimmed part number.
                    If PartNumberControlFound = True Then

                        PartNumber.Visible = True
                        ' BasePartNumber was already set above when a part was found, so this
                        ' writes only when that earlier value was empty.
                        If (BasePartNumber Is Nothing) = False AndAlso BasePartNumber.CurrentStringValue = "" Then
                            BasePartNumber.CurrentStringValue = LoopPartNum
                        End If

                        If Not (PartNumber Is Nothing) Then
                            ' LoopPartNum is already trimmed at this point. Cutting a
                            ' seven-character value to seven characters leaves it unchanged, so
                            ' PartNumber gets the same text.
                            If LoopPartNum.Contains("-Dup") Then
                                LoopPartNum = RTrim(Left(LoopPartNum, 7))
                            End If
                            PartNumber.CurrentStringValue = LoopPartNum
                            PartNumber.Locked = True
                            PartNumber.CommonLocked = False
                            Dim strOtherPartData As String()
                            Dim PartnumberDescription As String
                            Dim PartNumberLeadTime As String
                            strOtherPartData = Split(CSSharedFunctions.PKOtherPartData(SourceWindow, LoopPartNum), "|")
                            If UBound(strOtherPartData) > 0 Then
                                PartnumberDescription = Trim(strOtherPartData(0))
                                If PartnumberDescription <> "UNKNOWN" And PartnumberDescription <> "" Then
                                    PartDescription.Visible = True
                                    PartDescription.CurrentStringValue = PartnumberDescription
                                    PartDescription.Locked = True
                                    PartDescription.CommonLocked = False
                                End If
                            End If

                            If UBound(strOtherPartData) > 3 Then
                                PartNumberLeadTime = Trim(strOtherPartData(3))
                                If PartNumberLeadTime <> "UNKNOWN" And PartNumberLeadTime <> "0" Then
                                    PartLeadTime.Visible = True
                                    PartLeadTime.CurrentFloatValue = CSng(PartNumberLeadTime)
                                    PartLeadTime.Locked = True
                                    PartLeadTime.CommonLocked = False
                                End If
                            End If
                        End If
                    End If

                End If
            End If

            ' These final validations sit inside the stain check, so when the window is not a
            ' stain item this method validates none of the questions.
            ValidateCurrentQuestion(Size, Nothing)
            ValidateCurrentQuestion(PartNumber, Nothing)
            ValidateCurrentQuestion(BasePartNumber, Nothing)
            ValidateCurrentQuestion(ProfileNumber, Nothing)
            ValidateCurrentQuestion(PartDescription, Nothing)
            ValidateCurrentQuestion(PartLeadTime, Nothing)
        End If
    End Sub

#End Region

End Class
