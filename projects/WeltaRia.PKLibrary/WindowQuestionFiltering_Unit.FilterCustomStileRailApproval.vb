' Sets the visibility, locking and answers of four groups of window questions: custom stile/rail
' approval, custom panel style approval, sash style and bottom rail. Each filter takes a source
' window and its questions by reference. It leaves early, with no validation, if a question it
' needs is missing. Otherwise it reads back-end answers from that window, from its topmost parent
' window and from its first glass sub-unit, then turns questions on according to unit-type checks
' from CSSharedFunctions. Every filter that gets past its guards ends by calling
' ValidateCurrentQuestion on each question it was given, so this runs after all visibility and
' answer changes.
Imports System.Data.SqlClient
Imports WeltaRia.VSAPKLibrary
Imports ZALDETIA.WindowClassLibrary
Imports TormeVex.RoutedDataObject
Imports SharedFunctions = WeltaRia.VSAPKLibrary.CSSharedFunctions
Imports CSSD = WeltaRia.PKLibrary.CSSharedFunctions.ComponentSwitches
Imports CC = WeltaRia.VSAPKLibrary.CommonConstants
Imports TormeVex


Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

#Region " Filter Methods "
    ''' <summary>
    ''' Shows and fills the custom stile/rail approval questions for sliding and multi-slide doors.
    ''' Afterwards it copies the approval answers held on the unit's first glass sash onto any other
    ''' sash being filtered, so all sashes carry one approval.
    ''' </summary>
    Private Sub FilterCustomStileRailApproval(ByVal SourceWindow As ParadigmPlus.AWindow, _
                                              ByRef CustomStileRailApproval As ParadigmPlus.Question, _
                                              ByRef CustomStileRailApprovedBy As ParadigmPlus.Question, _
                                              ByRef CustomStileRailApprovedByNotes As ParadigmPlus.Question,
                                              ByRef CustomStileRailVendor As ParadigmPlus.Question,
                                              ByRef CustomStileRailVendorQuote As ParadigmPlus.Question,
                                              ByRef CustomStileRailListAddon As ParadigmPlus.Question,
                                              ByRef CustomStileRailShipListAddon As ParadigmPlus.Question,
                                              ByRef CustomStileRailLeadTime As ParadigmPlus.Question)
        ' All eight questions must exist; if any one is Nothing the sub returns before any
        ' visibility change or validation happens.
        If CustomStileRailApproval Is Nothing Then Exit Sub
        If CustomStileRailApprovedBy Is Nothing Then Exit Sub
        If CustomStileRailApprovedByNotes Is Nothing Then Exit Sub
        If CustomStileRailVendor Is Nothing Then Exit Sub
        If CustomStileRailVendorQuote Is Nothing Then Exit Sub
        If CustomStileRailListAddon Is Nothing Then Exit Sub
        If CustomStileRailShipListAddon Is Nothing Then Exit Sub
        If CustomStileRailLeadTime Is Nothing Then Exit Sub

        ' Only assigned inside the internal or external branch, so it is read only after one of
        ' them has set it.
        Dim CustomStileRailApprovalValue As String
        ' The rail and stile values default to empty so that, when no glass sub-unit is found,
        ' their Contains("Custom") tests below are simply False.
        Dim BottomRail12Value As String = ""
        Dim TopRailValue As String = ""
        Dim LeftStileValue As String = ""
        Dim RightStileValue As String = ""

        ' which field triggers this filtering method
        Dim IsSliderDoor As Boolean
        Dim IsMultiSlide As Boolean
        Dim IsSwingingDoorTransom As Boolean

        ' does the condition exists based on the trigger field
        Dim ShowCustomCS As Boolean


        'get the header window
        Dim HeaderWindow As ParadigmPlus.Window = CType(SourceWindow, ParadigmPlus.Window)
        ' Walks ParentWindow links up to the root window; the Panel Style checked below comes from
        ' that header, not from the source window.
        Do Until HeaderWindow.ParentWindow Is Nothing
            HeaderWindow = CType(HeaderWindow.ParentWindow, ParadigmPlus.Window)
        Loop


        ' Read from the header window, so all sashes under one unit see the same panel style.
        Dim PanelStyleValue As String = GetQuestionCurrentBackEndValue(HeaderWindow, "Unit", "Panel Style")

        'get sash windows
        Dim SashWindow As ParadigmPlus.Window
        Dim SashList As New ParadigmPlus.WindowList
        ' Collects the glass sub-units under the source window; only the first one found is read
        ' below.
        For Each SashWindow In FindSubUnits(SourceWindow, "Glass")
            SashList.Add(SashWindow)
        Next

        ' Example: if the first glass sash has Specify Top Rail set to a value containing
        ' "Custom", TopRailValue contains "Custom" and a sliding door gets ShowCustomCS = True.
        If SashList.Count > 0 Then
            TopRailValue = GetQuestionCurrentBackEndValue(SashList(0), "Unit", "Specify Top Rail")
            LeftStileValue = GetQuestionCurrentBackEndValue(SashList(0), "Unit", "Specify Left Stile")
            RightStileValue = GetQuestionCurrentBackEndValue(SashList(0), "Unit", "Specify Right Stile")
            BottomRail12Value = GetQuestionCurrentBackEndValue(SashList(0), "Unit", "Specify Bottom Rail")
        End If

        IsSliderDoor = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
        IsMultiSlide = CSSharedFunctions.CC_IsMultiSlide(SourceWindow)
        IsSwingingDoorTransom = CSSharedFunctions.CC_IsSwingingDoorTransom(SourceWindow)
        ShowCustomCS = False


        ' Units that are neither sliding doors nor multi-slides skip all of this and go straight
        ' to validation. String.Contains is case-sensitive, so "custom" in lower case would not
        ' trigger.
        If IsSliderDoor Or IsMultiSlide Then
            If PanelStyleValue.Contains("Specify") Or BottomRail12Value.Contains("Custom") Or TopRailValue.Contains("Custom") Or LeftStileValue.Contains("Custom") Or RightStileValue.Contains("Custom") Then ShowCustomCS = True
            If ShowCustomCS Then 'Defect #12269: This should only apply if the Unit is a Slider or Multi-Slide Door.
                ' Internal users see the approval question itself and manage the approved-by
                ' stamp; external users only see the result of an existing approval.
                If CSSharedFunctions.CC_IsInternal(SourceWindow) Then
                    CustomStileRailApproval.Visible = True
                    CustomStileRailApprovalValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Custom Stile/Rail Approval")

                    If CustomStileRailApprovedBy IsNot Nothing Then

                        ' Captured before any change so that an existing stamp is kept on later
                        ' passes and only an empty field is filled.
                        Dim CustomCSRApprovedByCurrent As String = CustomStileRailApprovedBy.CurrentStringValue
                        ' "Yes" stamps and shows the approval detail questions; "No" clears the
                        ' stamp so a later "Yes" produces a fresh one. Any other value, such as
                        ' empty, leaves the stamp and the other questions as they are.
                        If CustomStileRailApprovalValue = "Yes" Then
                            CustomStileRailApprovedBy.Visible = True
                            CustomStileRailApprovedBy.Locked = True
                            CustomStileRailApprovedBy.CommonLocked = CommonLock.Enforce
                            If CustomCSRApprovedByCurrent = "" Then
                                ' The stamp comes from CustomString keyed "ReturnUserTimeStamp",
                                ' which needs the window's ParentCommon as a VSACommon; the cast
                                ' fails if ParentCommon is another type.
                                CustomStileRailApprovedBy.CurrentStringValue = CSSharedFunctions.CustomString("ReturnUserTimeStamp", CType(SourceWindow.ParentCommon, VSACommon), SourceWindow)
                            End If


                            ' Internal users may edit the notes, so they are unlocked with
                            ' CommonLock.Skip, unlike the external branch, which enforces the
                            ' lock.
                            CustomStileRailApprovedByNotes.Visible = True
                            CustomStileRailApprovedByNotes.Locked = False
                            CustomStileRailApprovedByNotes.CommonLocked = CommonLock.Skip


                            CustomStileRailVendor.Visible = True
                            CustomStileRailVendorQuote.Visible = True
                            CustomStileRailListAddon.Visible = True
                            CustomStileRailShipListAddon.Visible = True
                            CustomStileRailLeadTime.Visible = True
                        ElseIf CustomStileRailApprovalValue = "No" Then
                            CustomStileRailApprovedBy.CurrentStringValue = ""
                        End If

                    End If
                Else
                    ' Uses the overload with a trailing False. The approval question itself is not
                    ' made visible here, and vendor, quote, add-on and lead-time questions are
                    ' left as they were.
                    CustomStileRailApprovalValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Custom Stile/Rail Approval", False)
                    If CustomStileRailApprovalValue = "Yes" Then
                        CustomStileRailApprovedBy.Visible = True
                        CustomStileRailApprovedBy.Locked = True
                        CustomStileRailApprovedBy.CommonLocked = CommonLock.Enforce

                        CustomStileRailApprovedByNotes.Visible = True
                        CustomStileRailApprovedByNotes.Locked = True
                        CustomStileRailApprovedByNotes.CommonLocked = CommonLock.Enforce
                    End If
                End If
            End If

            ' Second pass: copies approval answers from the unit's master sash. It runs only when
            ' the custom condition above held.
            If ShowCustomCS = True Then
                ' The list is rebuilt from the header's glass sashes only.
                SashList = New ParadigmPlus.WindowList
                For Each SashWindow In FindSubUnits(HeaderWindow, "Glass")
                    SashList.Add(SashWindow)
                Next

                ' The first sash is the source of the copied answers, so when it is itself being
                ' filtered nothing is copied; the Is test compares references, not contents.
                If SashList.Count > 0 AndAlso Not (SourceWindow Is SashList(0)) Then
                    Dim CustomStileRailStyleAproval As String = ""
                    Dim CustomStileRailStyleApprovedBy As String = ""
                    Dim CustomStileRailStyleApprovedByNotes As String = ""
                    Dim CustomStileRailVendorValue As String = ""
                    Dim CustomStileRailQuoteVendor As String = ""
                    Dim CustomStileRailListAdd As String = ""
                    ' Each question is looked up before reading. A question missing on the master
                    ' sash leaves its value empty, and that field is then not copied.
                    If Not SashList(0).QuestionGroups("Unit") Is Nothing Then
                        If Not SashList(0).QuestionGroups("Unit").Questions("Custom Stile/Rail Approval") Is Nothing Then
                            CustomStileRailStyleAproval = GetQuestionCurrentBackEndValue(SashList(0), "Unit", "Custom Stile/Rail Approval")

                        End If

                        If Not SashList(0).QuestionGroups("Unit").Questions("Custom Stile/Rail Approved By") Is Nothing Then
                            CustomStileRailStyleApprovedBy = GetQuestionCurrentBackEndValue(SashList(0), "Unit", "Custom Stile/Rail Approved By")
                        End If
                        If Not SashList(0).QuestionGroups("Unit").Questions("Custom Stile/Rail Approval Comments") Is Nothing Then
                            CustomStileRailStyleApprovedByNotes = GetQuestionCurrentBackEndValue(SashList(0), "Unit", "Custom Stile/Rail Approval Comments")

                        End If
                        If Not SashList(0).QuestionGroups("Unit").Questions("Custom Stile/Rail Vendor") Is Nothing Then
                            CustomStileRailVendorValue = GetQuestionCurrentBackEndValue(SashList(0), "Unit", "Custom Stile/Rail Vendor")


                        End If
                        If Not SashList(0).QuestionGroups("Unit").Questions("Custom Stile/Rail Quote# from Vendor") Is Nothing Then
                            CustomStileRailQuoteVendor = GetQuestionCurrentBackEndValue(SashList(0), "Unit", "Custom Stile/Rail Quote# from Vendor")

                        End If
                        If Not SashList(0).QuestionGroups("Unit").Questions("Custom Stile/Rail List Add-on") Is Nothing Then
                            CustomStileRailListAdd = GetQuestionCurrentBackEndValue(SashList(0), "Unit", "Custom Stile/Rail List Add-on")
                        End If

                    End If
                    ' Only non-empty master values are copied. Single sliders also get the copied
                    ' question locked with CommonLock.Enforce; multi-slides receive the value but
                    ' it stays editable.
                    If CustomStileRailStyleAproval <> "" Then
                        CustomStileRailApproval.SetCurrentAnswer(CustomStileRailStyleAproval)
                        If IsMultiSlide = False Then
                            CustomStileRailApproval.Locked = True
                            CustomStileRailApproval.CommonLocked = CommonLock.Enforce
                        End If

                    End If
                    If CustomStileRailStyleApprovedBy <> "" Then
                        CustomStileRailApprovedBy.SetCurrentAnswer(CustomStileRailStyleApprovedBy)
                        If IsMultiSlide = False Then
                            CustomStileRailApprovedBy.Locked = True
                            CustomStileRailApprovedBy.CommonLocked = CommonLock.Enforce
                        End If
                    End If
                    If CustomStileRailStyleApprovedByNotes <> "" Then
                        CustomStileRailApprovedByNotes.SetCurrentAnswer(CustomStileRailStyleApprovedByNotes)
                        If IsMultiSlide = False Then
                            CustomStileRailApprovedByNotes.Locked = True
                            CustomStileRailApprovedByNotes.CommonLocked = CommonLock.Enforce
                        End If
                    End If
                    If CustomStileRailVendorValue <> "" Then
                        CustomStileRailVendor.SetCurrentAnswer(CustomStileRailVendorValue)
                        If IsMultiSlide = False Then
                            CustomStileRailVendor.Locked = True
                            CustomStileRailVendor.CommonLocked = CommonLock.Enforce
                        End If
                    End If
                    If CustomStileRailQuoteVendor <> "" Then
                        CustomStileRailVendorQuote.SetCurrentAnswer(CustomStileRailQuoteVendor)
                        If IsMultiSlide = False Then
                            CustomStileRailVendorQuote.Locked = True
                            CustomStileRailVendorQuote.CommonLocked = CommonLock.Enforce
                        End If
                    End If
                    If CustomStileRailListAdd <> "" Then
                        CustomStileRailListAddon.SetCurrentAnswer(CustomStileRailListAdd)
                        If IsMultiSlide = False Then
                            CustomStileRailListAddon.Locked = True
                            CustomStileRailListAddon.CommonLocked = CommonLock.Enforce
                        End If
                    End If

                End If
            End If

        End If

        ' Runs for all eight questions whatever branch was taken, including units that are not
        ' sliders.
        ValidateCurrentQuestion(CustomStileRailApproval)
        ValidateCurrentQuestion(CustomStileRailApprovedBy)
        ValidateCurrentQuestion(CustomStileRailApprovedByNotes)
        ValidateCurrentQuestion(CustomStileRailVendor)
        ValidateCurrentQuestion(CustomStileRailVendorQuote)
        ValidateCurrentQuestion(CustomStileRailListAddon)
        ValidateCurrentQuestion(CustomStileRailShipListAddon)
        ValidateCurrentQuestion(CustomStileRailLeadTime)
    End Sub
    ''' <summary>
    ''' Same approval pattern as the stile/rail filter, but triggered by the source window's own
    ''' Panel Style. It makes the CustomPanelStyle question visible for both internal and external
    ''' users, and has no sash copying step.
    ''' </summary>
    Private Sub FilterCustomPanelStyle(ByVal SourceWindow As ParadigmPlus.Window, _
                                       ByRef CustomPanelStyle As ParadigmPlus.Question, _
                                       ByRef CustomPanelStyleApproval As ParadigmPlus.Question,
                                       ByRef CustomPanelStyleApprovedBy As ParadigmPlus.Question,
                                       ByRef CustomPanelStyleApprovedByNotes As ParadigmPlus.Question,
                                       ByRef CustomPanelStyleVendor As ParadigmPlus.Question,
                                       ByRef CustomPanelStyleVendorQuote As ParadigmPlus.Question,
                                       ByRef CustomPanelStyleListAddon As ParadigmPlus.Question,
                                       ByRef CustomPanelStyleShipListAddon As ParadigmPlus.Question,
                                       ByRef CustomPanelStyleLeadTime As ParadigmPlus.Question)
        ' All nine questions must exist, or the sub exits before visibility changes and
        ' validation.
        If CustomPanelStyle Is Nothing Then Exit Sub
        If CustomPanelStyleApproval Is Nothing Then Exit Sub
        If CustomPanelStyleApprovedBy Is Nothing Then Exit Sub
        If CustomPanelStyleApprovedByNotes Is Nothing Then Exit Sub
        If CustomPanelStyleVendor Is Nothing Then Exit Sub
        If CustomPanelStyleVendorQuote Is Nothing Then Exit Sub
        If CustomPanelStyleListAddon Is Nothing Then Exit Sub
        If CustomPanelStyleShipListAddon Is Nothing Then Exit Sub
        If CustomPanelStyleLeadTime Is Nothing Then Exit Sub

        Dim PanelStyleValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style")
        Dim CustomPanelStyleApprovalValue As String
        Dim CustomPanelStyleApprovedByCurrent As String

        ' Example: a panel style of "Custom Arch" passes this test, while a value containing only
        ' "Specify" does not, unlike the stile/rail trigger above.
        If PanelStyleValue.Contains("Custom") Then
            CustomPanelStyle.Visible = True
            ' Internal users see and drive the approval; the approved-by stamp is written only
            ' when empty and cleared on "No".
            If CSSharedFunctions.CC_IsInternal(SourceWindow) Then
                CustomPanelStyleApproval.Visible = True
                CustomPanelStyleApprovalValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Custom Panel Style Approval")

                If CustomPanelStyleApprovedBy IsNot Nothing Then

                    CustomPanelStyleApprovedByCurrent = CustomPanelStyleApprovedBy.CurrentStringValue
                    If CustomPanelStyleApprovalValue = "Yes" Then
                        CustomPanelStyleApprovedBy.Visible = True
                        CustomPanelStyleApprovedBy.Locked = True
                        CustomPanelStyleApprovedBy.CommonLocked = CommonLock.Enforce
                        ' Keeps any existing stamp, so re-running the filter does not overwrite
                        ' who approved it.
                        If CustomPanelStyleApprovedByCurrent = "" Then
                            CustomPanelStyleApprovedBy.CurrentStringValue = CSSharedFunctions.CustomString("ReturnUserTimeStamp", CType(SourceWindow.ParentCommon, VSACommon), SourceWindow)
                        End If


                        CustomPanelStyleApprovedByNotes.Visible = True
                        ' Notes stay editable for internal users via CommonLock.Skip; the external
                        ' branch below locks them with Enforce.
                        CustomPanelStyleApprovedByNotes.Locked = False
                        CustomPanelStyleApprovedByNotes.CommonLocked = CommonLock.Skip


                        CustomPanelStyleVendor.Visible = True
                        CustomPanelStyleVendorQuote.Visible = True
                        CustomPanelStyleListAddon.Visible = True
                        CustomPanelStyleShipListAddon.Visible = True
                        CustomPanelStyleLeadTime.Visible = True
                    ElseIf CustomPanelStyleApprovalValue = "No" Then
                        CustomPanelStyleApprovedBy.CurrentStringValue = ""
                    End If

                End If
            Else
                ' External users see approved-by and notes read-only, and only when the approval
                ' is already "Yes"; the approval question itself stays as it was.
                CustomPanelStyleApprovalValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Custom Panel Style Approval", False)
                If CustomPanelStyleApprovalValue = "Yes" Then
                    CustomPanelStyleApprovedBy.Visible = True
                    CustomPanelStyleApprovedBy.Locked = True
                    CustomPanelStyleApprovedBy.CommonLocked = CommonLock.Enforce

                    CustomPanelStyleApprovedByNotes.Visible = True
                    CustomPanelStyleApprovedByNotes.Locked = True
                    CustomPanelStyleApprovedByNotes.CommonLocked = CommonLock.Enforce
                End If
            End If
        End If

        ' Validation covers every question passed in, whether or not the panel style is custom.
        ValidateCurrentQuestion(CustomPanelStyle)
        ValidateCurrentQuestion(CustomPanelStyleApproval)
        ValidateCurrentQuestion(CustomPanelStyleApprovedBy)
        ValidateCurrentQuestion(CustomPanelStyleApprovedByNotes)
        ValidateCurrentQuestion(CustomPanelStyleVendor)
        ValidateCurrentQuestion(CustomPanelStyleVendorQuote)
        ValidateCurrentQuestion(CustomPanelStyleListAddon)
        ValidateCurrentQuestion(CustomPanelStyleShipListAddon)
        ValidateCurrentQuestion(CustomPanelStyleLeadTime)

    End Sub
    ''' <summary>
    ''' Decides whether the Sash Style question shows and, for certain door and tilt types, narrows
    ''' its answers to those allowed for a chosen sash profile key.
    ''' </summary>
    Private Sub FilterSashStyle(ByVal SourceWindow As ParadigmPlus.AWindow, _
                                ByRef SashStyle As ParadigmPlus.Question)
        If SashStyle Is Nothing Then Exit Sub

        Dim Is4500Fixed As Boolean = CSSharedFunctions.CC_Is4500Fixed(CType(SourceWindow, Window))
        Dim IsTiltTurn As Boolean = CSSharedFunctions.CC_IsTiltTurn(CType(SourceWindow, Window))
        Dim IsTiltSlideDoor As Boolean = CSSharedFunctions.CC_IsTiltSlideDoor(CType(SourceWindow, Window))
        Dim IsExteriorDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(CType(SourceWindow, Window))
        Dim IsTeutonicEntranceDoor As Boolean = CSSharedFunctions.CC_IsTeutonicEntranceDoor(CType(SourceWindow, Window))
        Dim ISSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(CType(SourceWindow, Window))
        Dim ISSlidingDoorTransom As Boolean = CSSharedFunctions.CC_IsSlidingDoorTransom(CType(SourceWindow, Window))

        'get unit type
        Dim UnitTypeValue As String = GetQuestionCurrentBackEndValue(CType(SourceWindow, AWindow), "Unit", "Unit Type")
        Dim PerformanceValue As String = GetQuestionCurrentBackEndValue(CType(SourceWindow, AWindow), "Performance", "Performance")
        Dim SashStyleValue As String = ""

        'get number of panels wide
        Dim NumberOfPanelsWide As Single
        ' Stays 0 when there is no parent windowset or no layout question "Number of Panels Wide";
        ' in that case the Zsash1 branch cannot match.
        If SourceWindow.ParentWindowset IsNot Nothing AndAlso SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
            NumberOfPanelsWide = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If

        ' Shown for the listed unit types unless the unit is a 4500 fixed unit or a sliding door.
        ' VB's And and Or evaluate both sides, so every comparison is made.
        If Not Is4500Fixed And (UnitTypeValue = "Complete Unit" Or UnitTypeValue = "Mull Kit" Or UnitTypeValue = "Sash Only" Or UnitTypeValue = "Glass Only" Or UnitTypeValue = "Screen Only" Or UnitTypeValue = "Frame Only" Or UnitTypeValue = "Component Part Kit") Then
            If Not ISSlidingDoor Then
                SashStyle.Visible = True
            End If
        End If

        ' The branches are tested in order and the first match wins. Example: tilt-turn with
        ' "Blast Mitigation" gives "94Tsash". A tilt-slide door with "Commercial Performance" and
        ' 2 panels gives "Zsash1"; with 3 panels that performance contains neither "Impact" nor
        ' "Hurricane Zone", so it falls to "74Zsash".
        If IsTiltTurn And PerformanceValue = "Blast Mitigation" Then
            SashStyleValue = "94Tsash"
        ElseIf IsTiltTurn And (PerformanceValue.Contains("Impact") Or PerformanceValue.Contains("Hurricane Zone") Or PerformanceValue = "Commercial Performance") Then
            SashStyleValue = "60Zsash"
            'BEGIN defect 9340: Sash Style  Filtering Based on Number of Panels Wide
        ElseIf IsTiltSlideDoor And PerformanceValue = "Commercial Performance" And NumberOfPanelsWide = 2 Then
            SashStyleValue = "Zsash1"
        ElseIf IsTiltSlideDoor And (PerformanceValue.Contains("Impact") Or (PerformanceValue.Contains("Hurricane Zone"))) Then
            SashStyleValue = "98Zsash"
        ElseIf IsTiltSlideDoor Then
            'END defect 9340.
            SashStyleValue = "74Zsash"
        ElseIf IsExteriorDoor And (PerformanceValue = "Commercial Performance" Or PerformanceValue = "Impact Missile D - Zone 4" Or PerformanceValue.Contains("Hurricane Zone")) Or IsTeutonicEntranceDoor Then
            SashStyleValue = "118Tsash"
        ElseIf IsExteriorDoor Then
            SashStyleValue = "Tsash"
        End If

        ' With no profile key chosen, the answers keep their current visibility. Otherwise all
        ' answers are hidden first and only those the lookup approves are shown again.
        If Not SashStyle Is Nothing And SashStyleValue <> "" Then
            SashStyle.HideAllAnswers()
            For Each SashStyleAnw As ParadigmPlus.Answer In SashStyle.Answers
                ' Uses attribute table "319" with the profile key and the answer's back-end name,
                ' with "-" as the final argument. An answer is shown only when the result is
                ' exactly "True".
                Dim FilterAttributeWindowProfile As String = PK_LookupAttribute(SourceWindow, "319", SashStyleValue, SashStyleAnw.BackendName, "-")
                If FilterAttributeWindowProfile = "True" Then
                    SashStyleAnw.Visible = True
                End If


            Next


        End If

        ' Comes after the earlier visibility and answer steps, so sliding doors and sliding-door
        ' transoms always end with the question hidden.
        If ISSlidingDoor Or ISSlidingDoorTransom Then
            If Not SashStyle Is Nothing Then SashStyle.Visible = False
        End If

        ' Validation is passed the window as well as the question.
        ValidateCurrentQuestion(SashStyle, CType(SourceWindow, ParadigmPlus.Window))
    End Sub
    ''' <summary>
    ''' Shows the Bottom Rail 12 question for two cases. The first is a 4500 exterior door with
    ''' "Commercial Performance". The second is a Teutonic entrance door whose unit type is Complete
    ''' Unit, Mull Kit, Sash Only or Glass Only.
    ''' </summary>
    Private Sub FilterBottomRail12(ByVal SourceWindow As ParadigmPlus.AWindow, _
                                ByRef BottomRail12 As ParadigmPlus.Question)
        If BottomRail12 Is Nothing Then Exit Sub

        Dim Is4500 As Boolean = CSSharedFunctions.CC_Is4500(CType(SourceWindow, Window))
        Dim IsExteriorDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(CType(SourceWindow, Window))
        Dim IsTeutonicEntranceDoor As Boolean = CSSharedFunctions.CC_IsTeutonicEntranceDoor(CType(SourceWindow, Window))

        'get unit type
        Dim UnitTypeValue As String = GetQuestionCurrentBackEndValue(CType(SourceWindow, AWindow), "Unit", "Unit Type")
        Dim PerformanceValue As String = GetQuestionCurrentBackEndValue(CType(SourceWindow, AWindow), "Performance", "Performance")

        Dim IsUserOnDevserver As Boolean = CSSharedFunctions.CC_IsUserOnDevServer(CType(SourceWindow, Window))

        ' When neither case holds, the visibility is not changed here, so whatever state the
        ' question already had is kept.
        If (Is4500 And IsExteriorDoor And PerformanceValue = "Commercial Performance") Or (IsTeutonicEntranceDoor And (UnitTypeValue = "Complete Unit" Or UnitTypeValue = "Mull Kit" Or UnitTypeValue = "Sash Only" Or UnitTypeValue _
                                                                                                               = "Glass Only")) Then BottomRail12.Visible = True


        ' Validation runs whether or not the question was made visible.
        ValidateCurrentQuestion(BottomRail12, CType(SourceWindow, ParadigmPlus.Window))
    End Sub
#End Region 'Filter Methods/QuestionVisibility

End Class 'WindowQuestionFiltering
