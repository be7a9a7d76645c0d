' Filters a window's custom glass type, custom spacer, custom glazing bead and high altitude
' questions by setting their visibility, locks, answers and some values from the window's current
' back-end answers. The three custom filters share one pattern. A "Custom" choice shows the main
' question. An internal user then sees the approval question: a "Yes" approval locks and stamps
' the approved-by question and reveals the vendor, cost and lead-time questions, while "No" clears
' the stamp; other users only get a locked, read-only view of an existing "Yes" approval. High
' altitude works out an altitude key and either hides its question or shows only the answers that
' an attribute lookup marks "True". Each filter ends by validating its questions, but a Nothing
' question makes it return before any change or validation.
Option Strict Off
Option Explicit On

Imports TormeVex
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Glass
	Inherits VSAPKLibrary

#Region "Filtering Subroutines"

    ''' <summary>
    ''' Reads glass choices mostly from the topmost window in the chain and drives the twelve custom
    ''' glass type questions passed ByRef. If any question is Nothing the sub returns at once, so
    ''' none is shown, locked or validated. Nothing here sets Visible to False, so a question that
    ''' no branch reaches keeps the visibility it had on entry.
    ''' </summary>
    Private Sub FilterCustomGlassType(ByRef SourceWindow As WeltaRia.AWindow, ByRef CustomGlassType As Question, ByRef CustomGlassTypeApproval As Question, ByRef CustomGlassTypeApprovedBy As Question, ByRef CustomGlassTypeApprovedByNotes As Question, ByRef CustomGlassTypeWeight As Question, ByRef CustomGlassTypeThickness As Question, ByRef CustomGlassTypeVendor As Question, ByRef CustomGlassTypeVendorQuote As Question, ByRef CustomGlassTypeCost As Question, ByRef CustomGlassTypeListAddon As Question, ByRef CustomGlassTypeShipCost As Question, ByRef CustomGlassTypeQuoteLeadTime As Question)

        'Validate the input values
        If CustomGlassType Is Nothing Then Exit Sub
        If CustomGlassTypeApproval Is Nothing Then Exit Sub
        If CustomGlassTypeApprovedBy Is Nothing Then Exit Sub
        If CustomGlassTypeApprovedByNotes Is Nothing Then Exit Sub
        If CustomGlassTypeWeight Is Nothing Then Exit Sub
        If CustomGlassTypeThickness Is Nothing Then Exit Sub
        If CustomGlassTypeVendor Is Nothing Then Exit Sub
        If CustomGlassTypeVendorQuote Is Nothing Then Exit Sub
        If CustomGlassTypeCost Is Nothing Then Exit Sub
        If CustomGlassTypeListAddon Is Nothing Then Exit Sub
        If CustomGlassTypeShipCost Is Nothing Then Exit Sub
        If CustomGlassTypeQuoteLeadTime Is Nothing Then Exit Sub

        Dim Internal As Boolean
        Dim Custom As Boolean
        Dim StandAloneCP As Boolean

        ' With Option Strict Off, the AWindow argument converts implicitly to Window here. The
        ' loop then follows ParentWindow until it reaches a window with no parent, so most reads
        ' below come from the topmost window of a nested unit.
        Dim LocalSourceWindow As WeltaRia.Window = SourceWindow

        Do Until LocalSourceWindow.ParentWindow Is Nothing
            LocalSourceWindow = LocalSourceWindow.ParentWindow
        Loop

        'Declare necessary local variables
        Dim SpacerCutoutsType As String
        Dim GlassThickness As String
        Dim GlassThicknessBE As String
        Dim GlassType As String
        Dim GlassSize As String
        Dim ThicknessBE As String
        Dim PanelStyle As String
        Dim ApprovalSelected As String
        Dim ApprovedBySelected As String
        ' Loop variable for the thickness answers, reused by the For Each below.
        Dim CurrentGlassThicknessAnswer As Answer

        With LocalSourceWindow
            ' The GlassThickness question fills GlassThicknessBE, while the Glass question fills
            ' GlassThickness; both are tested when choosing the thickness key.
            GlassThicknessBE = CSSharedFunctions.GetQuestionCurrentBackEndValue(LocalSourceWindow, CommonConstants.QuestionNames.Glass.Section, CommonConstants.QuestionNames.Glass.GlassThickness, True, )
            GlassThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(LocalSourceWindow, CommonConstants.QuestionNames.Glass.Section, CommonConstants.QuestionNames.Glass.Glass, True, )
            ' Glass type alone is read from SourceWindow rather than the topmost window, so it
            ' reflects the window this filter was called for.
            GlassType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, CommonConstants.QuestionNames.Glass.Section, CommonConstants.QuestionNames.Glass.GlassType, True, )
            GlassSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(LocalSourceWindow, CommonConstants.QuestionNames.Glass.Section, CommonConstants.QuestionNames.Glass.GlassSize, True, )
            ' Internal holds the CC_IsCustomUnit result and Custom holds the CC_IsOtherShape
            ' result. The internal-user test below is a separate CC_IsInternal call on
            ' SourceWindow.
            Internal = CSSharedFunctions.CC_IsCustomUnit(LocalSourceWindow)
            Custom = CSSharedFunctions.CC_IsOtherShape(LocalSourceWindow)
            StandAloneCP = CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(LocalSourceWindow)
            PanelStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(LocalSourceWindow, CommonConstants.QuestionNames.Unit.Section, CommonConstants.QuestionNames.Unit.PanelStyle, True, )
        End With

        ' Start both empty so they have defined values when the thickness branch is skipped.
        ThicknessBE = ""
        SpacerCutoutsType = ""

        ' Or does not short-circuit, so GlassSize.Contains is evaluated even when the glass type
        ' is already "Custom". Either condition opens the whole custom glass type block.
        If GlassType = "Custom" Or GlassSize.Contains("Custom Decorative Glass") Then
            CustomGlassType.Visible = True
            ' Only internal users get the editable approval flow; everyone else falls to the Else
            ' branch, which can only display an approval already given.
            If CSSharedFunctions.CC_IsInternal(SourceWindow) Then
                CustomGlassTypeApproval.Visible = True
                ' Passes True as the fourth argument, whereas the non-internal branch passes
                ' False; both compare the result with "Yes".
                ApprovalSelected = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, CommonConstants.QuestionNames.Glass.Section, CommonConstants.QuestionNames.Glass.CustomGlassTypeApproval, True, )
                If CustomGlassTypeApprovedBy IsNot Nothing Then
                    ' Capture the approved-by text before any change so that the stamp below is
                    ' written only when it was blank.
                    ApprovedBySelected = CustomGlassTypeApprovedBy.CurrentStringValue()
                    ' Only the exact values "Yes" and "No" act here; any other approval value,
                    ' such as none yet, leaves every dependent question untouched.
                    If ApprovalSelected = "Yes" Then
                        CustomGlassTypeApprovedBy.Visible = True
                        ' Approved-by is locked with CommonLocked set to NoLock, while the notes
                        ' question below is unlocked with CommonLock.Common.
                        CustomGlassTypeApprovedBy.Locked = True
                        CustomGlassTypeApprovedBy.CommonLocked = CommonLock.NoLock
                        CustomGlassTypeWeight.Visible = True
                        ' The stamp is written once: on later runs the approved-by text is
                        ' non-empty and is kept, so re-filtering does not change the recorded user
                        ' and time.
                        If ApprovedBySelected = "" Then
                            ' The stamp comes from the custom string "ReturnUserTimeStamp", built
                            ' with the topmost window and its ParentCommon.
                            CustomGlassTypeApprovedBy.CurrentStringValue = CSSharedFunctions.CustomString("ReturnUserTimeStamp", LocalSourceWindow.ParentCommon, LocalSourceWindow)
                        End If
                        CustomGlassTypeApprovedByNotes.Visible = True
                        CustomGlassTypeApprovedByNotes.Locked = False
                        CustomGlassTypeApprovedByNotes.CommonLocked = CommonLock.Common
                        ' The thickness question is offered only for a standard unit. A custom
                        ' unit, an other shape, stand-alone component-parts glass or the "Custom
                        ' Panel Style w/ Glass" panel style all skip it, while the vendor and cost
                        ' questions below still show.
                        If Internal = False And Custom = False And StandAloneCP = False And PanelStyle <> "Custom Panel Style w/ Glass" Then
                            CustomGlassTypeThickness.Visible = True
                            ' Single wins over Triple: a Glass value containing "Single" gives
                            ' "Single" even when the thickness is "Triple Glazed". Anything not
                            ' matched, including an empty thickness, falls to "Double".
                            If GlassThickness.Contains("Single") Or GlassThicknessBE = "Single Glazed" Then
                                ThicknessBE = "Single"
                            ElseIf GlassThicknessBE = "Triple Glazed" Then
                                ThicknessBE = "Triple"
                            Else
                                ThicknessBE = "Double"
                            End If
                            ' The If/ElseIf/Else above always assigns a non-empty key, so this
                            ' test always passes when reached.
                            If ThicknessBE <> "" Then
                                ' Hide every answer first and then show back only those the lookup
                                ' approves, so answers shown on an earlier run for another
                                ' thickness do not linger.
                                CustomGlassTypeThickness.HideAllAnswers()
                                For Each CurrentGlassThicknessAnswer In CustomGlassTypeThickness.Answers
                                    ' Looks up table "373" with the thickness key and the answer's
                                    ' back-end name, with "-" as the default. For example, with
                                    ' key "Triple" an answer is shown only if the lookup returns
                                    ' exactly "True"; the default "-" or any other text keeps it
                                    ' hidden.
                                    SpacerCutoutsType = CommonConstants.PK_LookupAttribute(SourceWindow, "373", ThicknessBE, CurrentGlassThicknessAnswer.BackendName, "-")
                                    If SpacerCutoutsType = "True" Then
                                        CurrentGlassThicknessAnswer.Visible = True
                                    End If
                                Next
                            End If
                        End If
                        ' The list add-on question is not among those made visible here; it is
                        ' only passed to validation at the end.
                        CustomGlassTypeVendor.Visible = True
                        CustomGlassTypeVendorQuote.Visible = True
                        CustomGlassTypeCost.Visible = True
                        CustomGlassTypeShipCost.Visible = True
                        CustomGlassTypeQuoteLeadTime.Visible = True
                    ElseIf ApprovalSelected = "No" Then
                        ' A "No" approval clears any earlier stamp, so switching back to "Yes"
                        ' later writes a fresh user and time stamp.
                        CustomGlassTypeApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' Non-internal users see approved-by and notes only once an approval of "Yes"
                ' exists. Both are locked with NoLock, so they are read-only, and the vendor, cost
                ' and thickness questions stay as they were.
                If CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, CommonConstants.QuestionNames.Glass.Section, CommonConstants.QuestionNames.Glass.CustomGlassTypeApproval, False, ) = "Yes" Then
                    CustomGlassTypeApprovedBy.Visible = True
                    CustomGlassTypeApprovedBy.Locked = True
                    CustomGlassTypeApprovedBy.CommonLocked = CommonLock.NoLock
                    CustomGlassTypeApprovedByNotes.Visible = True
                    CustomGlassTypeApprovedByNotes.Locked = True
                    CustomGlassTypeApprovedByNotes.CommonLocked = CommonLock.NoLock
                End If
            End If
        End If

        ' Validation runs for all twelve questions on every call that passed the Nothing checks,
        ' including when the glass is not custom, and only after all the visibility, lock and
        ' value changes above.
        ValidateCurrentQuestion(CustomGlassType)
        ValidateCurrentQuestion(CustomGlassTypeApproval)
        ValidateCurrentQuestion(CustomGlassTypeApprovedBy)
        ValidateCurrentQuestion(CustomGlassTypeApprovedByNotes)
        ValidateCurrentQuestion(CustomGlassTypeWeight)
        ValidateCurrentQuestion(CustomGlassTypeThickness)
        ValidateCurrentQuestion(CustomGlassTypeVendor)
        ValidateCurrentQuestion(CustomGlassTypeVendorQuote)
        ValidateCurrentQuestion(CustomGlassTypeCost)
        ValidateCurrentQuestion(CustomGlassTypeListAddon)
        ValidateCurrentQuestion(CustomGlassTypeShipCost)
        ValidateCurrentQuestion(CustomGlassTypeQuoteLeadTime)
    End Sub

    ''' <summary>
    ''' Uses the same approval flow as the custom glass type filter, but for the spacer and without
    ''' a walk up the window chain: every read, and the stamp's ParentCommon, uses SourceWindow
    ''' itself. If any of the nine questions is Nothing, the sub ends before any change or
    ''' validation.
    ''' </summary>
    Private Sub FilterCustomGlassSpacer(ByRef SourceWindow As WeltaRia.AWindow, ByRef CustomGlassSpacer As Question, ByRef CustomGlassSpacerApproval As Question, ByRef CustomGlassSpacerApprovedBy As Question, ByRef CustomGlassSpacerApprovedByNotes As Question, ByRef CustomGlassSpacerVendor As Question, ByRef CustomGlassSpacerVendorQuote As Question, ByRef CustomGlassSpacerListAddon As Question, ByRef CustomGlassSpacerShipListAddon As Question, ByRef CustomGlassSpacerLeadTime As Question)

        If CustomGlassSpacer Is Nothing Then Exit Sub
        If CustomGlassSpacerApproval Is Nothing Then Exit Sub
        If CustomGlassSpacerApprovedBy Is Nothing Then Exit Sub
        If CustomGlassSpacerApprovedByNotes Is Nothing Then Exit Sub
        If CustomGlassSpacerVendor Is Nothing Then Exit Sub
        If CustomGlassSpacerVendorQuote Is Nothing Then Exit Sub
        If CustomGlassSpacerListAddon Is Nothing Then Exit Sub
        If CustomGlassSpacerShipListAddon Is Nothing Then Exit Sub
        If CustomGlassSpacerLeadTime Is Nothing Then Exit Sub

        Dim GlassSpacer As String
        Dim ApprovalSelected As String
        Dim ApprovedBySelected As String

        GlassSpacer = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, CommonConstants.QuestionNames.Glass.Section, CommonConstants.QuestionNames.Glass.GlassSpacer, True, )
        ' Only the exact back-end value "Custom" opens the block; any other spacer choice goes
        ' straight to validation.
        If GlassSpacer = "Custom" Then
            CustomGlassSpacer.Visible = True
            If CSSharedFunctions.CC_IsInternal(SourceWindow) Then
                CustomGlassSpacerApproval.Visible = True
                ApprovalSelected = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, CommonConstants.QuestionNames.Glass.Section, CommonConstants.QuestionNames.Glass.CustomGlassSpacerApproval, True, )
                If CustomGlassSpacerApprovedBy IsNot Nothing Then
                    ' Captured before the stamp so that an existing approver is kept on re-runs.
                    ApprovedBySelected = CustomGlassSpacerApprovedBy.CurrentStringValue()
                    If ApprovalSelected = "Yes" Then
                        CustomGlassSpacerApprovedBy.Visible = True
                        CustomGlassSpacerApprovedBy.Locked = True
                        CustomGlassSpacerApprovedBy.CommonLocked = CommonLock.NoLock
                        ' A blank approved-by value is stamped once; a filled one is left as it
                        ' is.
                        If ApprovedBySelected = "" Then
                            CustomGlassSpacerApprovedBy.CurrentStringValue = CSSharedFunctions.CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        End If
                        CustomGlassSpacerApprovedByNotes.Visible = True
                        CustomGlassSpacerApprovedByNotes.Locked = False
                        CustomGlassSpacerApprovedByNotes.CommonLocked = CommonLock.Common
                        ' On "Yes", the vendor, quote, list add-on, ship add-on and lead-time
                        ' questions become visible. Unlike the glass type's thickness question,
                        ' they have no unit-type gate.
                        CustomGlassSpacerVendor.Visible = True
                        CustomGlassSpacerVendorQuote.Visible = True
                        CustomGlassSpacerListAddon.Visible = True
                        CustomGlassSpacerShipListAddon.Visible = True
                        CustomGlassSpacerLeadTime.Visible = True
                    ElseIf ApprovalSelected = "No" Then
                        ' "No" clears the stamp so that a later "Yes" records a fresh one.
                        CustomGlassSpacerApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' Non-internal users get a read-only view of an existing "Yes" approval; the
                ' vendor and cost questions are not shown to them.
                If CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, CommonConstants.QuestionNames.Glass.Section, CommonConstants.QuestionNames.Glass.CustomGlassSpacerApproval, False, ) = "Yes" Then
                    CustomGlassSpacerApprovedBy.Visible = True
                    CustomGlassSpacerApprovedBy.Locked = True
                    CustomGlassSpacerApprovedBy.CommonLocked = CommonLock.NoLock
                    CustomGlassSpacerApprovedByNotes.Visible = True
                    CustomGlassSpacerApprovedByNotes.Locked = True
                    CustomGlassSpacerApprovedByNotes.CommonLocked = CommonLock.NoLock
                End If
            End If
        End If

        ' Runs for all nine questions whether or not the spacer is custom, after every change
        ' above.
        ValidateCurrentQuestion(CustomGlassSpacer)
        ValidateCurrentQuestion(CustomGlassSpacerApproval)
        ValidateCurrentQuestion(CustomGlassSpacerApprovedBy)
        ValidateCurrentQuestion(CustomGlassSpacerApprovedByNotes)
        ValidateCurrentQuestion(CustomGlassSpacerVendor)
        ValidateCurrentQuestion(CustomGlassSpacerVendorQuote)
        ValidateCurrentQuestion(CustomGlassSpacerListAddon)
        ValidateCurrentQuestion(CustomGlassSpacerShipListAddon)
        ValidateCurrentQuestion(CustomGlassSpacerLeadTime)
    End Sub

    ''' <summary>
    ''' Follows the spacer's pattern for the glazing bead and adds a profile question, which
    ''' non-internal users also see, locked, once approval is "Yes". If any of the ten questions is
    ''' Nothing, the sub ends before any change or validation.
    ''' </summary>
    Private Sub FilterCustomGlazingBead(ByRef SourceWindow As WeltaRia.AWindow, ByRef CustomGlazingBead As Question, ByRef CustomGlazingBeadApproval As Question, ByRef CustomGlazingBeadApprovedBy As Question, ByRef CustomGlazingBeadApprovedByNotes As Question, ByRef CustomGlazingBeadVendor As Question, ByRef CustomGlazingBeadVendorQuote As Question, ByRef CustomGlazingBeadListAddon As Question, ByRef CustomGlazingBeadShipListAddon As Question, ByRef CustomGlazingBeadLeadTime As Question, ByRef CustomGlazingBeadProfile As Question)

        If CustomGlazingBead Is Nothing Then Exit Sub
        If CustomGlazingBeadApproval Is Nothing Then Exit Sub
        If CustomGlazingBeadApprovedBy Is Nothing Then Exit Sub
        If CustomGlazingBeadApprovedByNotes Is Nothing Then Exit Sub
        If CustomGlazingBeadVendor Is Nothing Then Exit Sub
        If CustomGlazingBeadVendorQuote Is Nothing Then Exit Sub
        If CustomGlazingBeadListAddon Is Nothing Then Exit Sub
        If CustomGlazingBeadShipListAddon Is Nothing Then Exit Sub
        If CustomGlazingBeadLeadTime Is Nothing Then Exit Sub
        If CustomGlazingBeadProfile Is Nothing Then Exit Sub

        Dim GlazingBead As String
        Dim ApprovalSelected As String
        Dim ApprovedBySelected As String

        GlazingBead = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, CommonConstants.QuestionNames.Glass.Section, CommonConstants.QuestionNames.Glass.GlazingBead, True, )
        ' Only the exact back-end value "Custom" opens the block.
        If GlazingBead = "Custom" Then
            CustomGlazingBead.Visible = True
            If CSSharedFunctions.CC_IsInternal(SourceWindow) Then
                CustomGlazingBeadApproval.Visible = True
                ApprovalSelected = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, CommonConstants.QuestionNames.Glass.Section, CommonConstants.QuestionNames.Glass.CustomGlazingBeadApproval, True, )
                If CustomGlazingBeadApprovedBy IsNot Nothing Then
                    ' Read before the stamp so that an existing approver is kept when the filter
                    ' runs again.
                    ApprovedBySelected = CustomGlazingBeadApprovedBy.CurrentStringValue()
                    If ApprovalSelected = "Yes" Then
                        CustomGlazingBeadApprovedBy.Visible = True
                        CustomGlazingBeadApprovedBy.Locked = True
                        CustomGlazingBeadApprovedBy.CommonLocked = CommonLock.NoLock
                        ' Stamp only a blank approved-by, so the first approver and time are the
                        ' ones kept.
                        If ApprovedBySelected = "" Then
                            CustomGlazingBeadApprovedBy.CurrentStringValue = CSSharedFunctions.CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        End If
                        CustomGlazingBeadApprovedByNotes.Visible = True
                        CustomGlazingBeadApprovedByNotes.Locked = False
                        CustomGlazingBeadApprovedByNotes.CommonLocked = CommonLock.Common
                        ' With approval, internal users also get the bead profile, the vendor and
                        ' vendor quote, and the cost and lead time questions.
                        CustomGlazingBeadProfile.Visible = True
                        CustomGlazingBeadVendor.Visible = True
                        CustomGlazingBeadVendorQuote.Visible = True
                        CustomGlazingBeadListAddon.Visible = True
                        CustomGlazingBeadShipListAddon.Visible = True
                        CustomGlazingBeadLeadTime.Visible = True
                    ElseIf ApprovalSelected = "No" Then
                        ' A "No" approval clears the stamp, so a later "Yes" writes a fresh one.
                        CustomGlazingBeadApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' Non-internal users see approved-by, notes and profile only after a "Yes"
                ' approval, with all three locked with NoLock.
                If CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, CommonConstants.QuestionNames.Glass.Section, CommonConstants.QuestionNames.Glass.CustomGlazingBeadApproval, False, ) = "Yes" Then
                    CustomGlazingBeadApprovedBy.Visible = True
                    CustomGlazingBeadApprovedBy.Locked = True
                    CustomGlazingBeadApprovedBy.CommonLocked = CommonLock.NoLock
                    CustomGlazingBeadApprovedByNotes.Visible = True
                    CustomGlazingBeadApprovedByNotes.Locked = True
                    CustomGlazingBeadApprovedByNotes.CommonLocked = CommonLock.NoLock
                    CustomGlazingBeadProfile.Visible = True
                    CustomGlazingBeadProfile.Locked = True
                    CustomGlazingBeadProfile.CommonLocked = CommonLock.NoLock
                End If
            End If
        End If

        ' Runs whether or not the bead is custom, after all the visibility, lock and value changes
        ' above.
        ValidateCurrentQuestion(CustomGlazingBead)
        ValidateCurrentQuestion(CustomGlazingBeadApproval)
        ValidateCurrentQuestion(CustomGlazingBeadApprovedBy)
        ValidateCurrentQuestion(CustomGlazingBeadApprovedByNotes)
        ValidateCurrentQuestion(CustomGlazingBeadVendor)
        ValidateCurrentQuestion(CustomGlazingBeadVendorQuote)
        ValidateCurrentQuestion(CustomGlazingBeadListAddon)
        ValidateCurrentQuestion(CustomGlazingBeadShipListAddon)
        ValidateCurrentQuestion(CustomGlazingBeadLeadTime)
    End Sub

    ''' <summary>
    ''' Works out an altitude key, either "NO", "HA" or "MTN AIR", and then either hides the high
    ''' altitude question or limits its answers to those that an attribute lookup marks "True". The
    ''' question's Visible is only ever set to False here, never to True. SourceWindow is taken
    ''' ByVal here, unlike the other filters.
    ''' </summary>
    Private Sub FilterHighAltitude(ByVal SourceWindow As WeltaRia.AWindow, ByRef HighAltitude As Question)
        'get all variables for use across whole sub
        Dim IsProblemPanelStyle As Boolean
        Dim Is4500Fixed As Boolean
        Dim GlassThickness As String
        Dim GlassPackage As String
        Dim Altitude As String
        Dim Piecesofglass As String
        Dim Piecesofglassreq As Single
        Dim glasssize As String
        Dim UnitType As String
        Dim PanelStyle As String
        Dim PTACLouver As String
        Dim SashMaterial As String
        Dim CustomGlazingBead As Boolean
        Dim CustomPDLKit As Boolean
        Dim CustomSaddle As Boolean
        Dim CustomStops As Boolean
        Dim Custom As Boolean
        Dim Other As Boolean
        Dim StandAloneCP As Boolean
        Dim DoubleHungUnit As Boolean
        Dim SingleHungUnit As Boolean
        Dim DoubleHungBayUnit As Boolean
        Dim SingleSliderUnit As Boolean
        Dim OnDevServer As Boolean
        Dim Vinyl As Boolean

        ' A Nothing question ends the sub before any reads or validation.
        If HighAltitude Is Nothing Then Exit Sub

        ' Altitude starts empty, meaning high altitude is not ruled out; only the checks below set
        ' "NO".
        Altitude = ""
        Dim CurrentValue As String = ""

        UnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, CommonConstants.QuestionNames.Unit.Section, CommonConstants.QuestionNames.Unit.UnitType, True, )
        GlassPackage = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, CommonConstants.QuestionNames.Unit.Section, CommonConstants.QuestionNames.Unit.UnitPackage, True, )
        GlassThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, CommonConstants.QuestionNames.Glass.Section, CommonConstants.QuestionNames.Glass.Glass, True, )
        glasssize = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, CommonConstants.QuestionNames.Glass.Section, CommonConstants.QuestionNames.Glass.GlassSize, True, )
        Piecesofglass = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, CommonConstants.QuestionNames.ItemInformation.Section, CommonConstants.QuestionNames.ItemInformation.PiecesofGlassRequired, True, )
        ' Frac2Num converts the pieces-of-glass text to a number for the zero test in the final
        ' hide condition.
        Piecesofglassreq = CommonConstants.Frac2Num(Piecesofglass)
        PTACLouver = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, CommonConstants.QuestionNames.ptac.Section, CommonConstants.QuestionNames.ptac.Louver, True, )

        Is4500Fixed = CSSharedFunctions.CC_Is4500Fixed(SourceWindow)
        SashMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, CommonConstants.QuestionNames.Unit.Section, CommonConstants.QuestionNames.Unit.SashMaterial, True, )
        PanelStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, CommonConstants.QuestionNames.Unit.Section, CommonConstants.QuestionNames.Unit.PanelStyle, True, )
        IsProblemPanelStyle = CSSharedFunctions.CC_IsNewKDoorPanels(SourceWindow)
        CustomStops = CSSharedFunctions.CC_IsComponentPartsStops(SourceWindow)
        CustomGlazingBead = CSSharedFunctions.CC_IsComponentPartsGlazingBead(SourceWindow)
        CustomPDLKit = CSSharedFunctions.CC_IsComponentPartsPDLKit(SourceWindow)
        CustomSaddle = CSSharedFunctions.CC_IsComponentPartsSaddle(SourceWindow)
        Custom = CSSharedFunctions.CC_IsCustomUnit(SourceWindow)
        Other = CSSharedFunctions.CC_IsOtherShape(SourceWindow)
        StandAloneCP = CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(SourceWindow)
        DoubleHungUnit = CSSharedFunctions.CC_IsDoubleHung(SourceWindow)
        SingleHungUnit = CSSharedFunctions.CC_IsSingleHung(SourceWindow)
        DoubleHungBayUnit = CSSharedFunctions.CC_IsDoubleHungBay(SourceWindow)
        SingleSliderUnit = CSSharedFunctions.CC_IsSingleSlider(SourceWindow)
        OnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
        Vinyl = CSSharedFunctions.CC_IsVinyl(SourceWindow)

        ' Glass values with no glass, or with single glazed glass, rule out high altitude whatever
        ' the unit type is.
        If GlassThickness = "No Glass - Open for Insulated" Or GlassThickness = "No Glass - Open for Single Glazed" _
        Or GlassThickness = "No Glass - Open for Triple Glazed" Or _
        GlassThickness = "Single Glazed" Or GlassThickness = "No Glass" Then
            Altitude = "NO"
        ElseIf UnitType = "Frame Only" Or UnitType = "Grille Only" _
        Or UnitType = "Screen Only" Or UnitType = "Combination Only" _
        Or UnitType = "Jambliner Only" Or UnitType = "Head / Sill Track Only" _
        Or UnitType = "Astragal Only" Or UnitType = "Stationary Astragal Only" Or (Is4500Fixed And PTACLouver.Contains("Blank-Off")) Then
            ' Accessory-only unit types also rule it out, and so does a 4500 fixed unit whose PTAC
            ' louver contains "Blank-Off".
            Altitude = "NO"
        ElseIf CustomStops = True Or CustomGlazingBead = True _
        Or CustomPDLKit = True Then
            ' Component-parts stops, glazing bead or PDL kit rule it out too; component-parts
            ' saddles are handled only by the final hide.
            Altitude = "NO"
        End If

        ' For a vinyl frame-only double hung, single hung, single slider or double hung bay unit
        ' when the user is on the dev server, this clears Altitude whatever set it. Example: such
        ' a unit first gets "NO" from the unit-type check, is reset to "", and then becomes "HA"
        ' or "MTN AIR" below, so its answers are filtered instead of the question being hidden.
        If OnDevServer = True And Vinyl = True And UnitType = "Frame Only" And (DoubleHungUnit = True Or SingleHungUnit = True Or SingleSliderUnit = True Or DoubleHungBayUnit = True) Then
            If HighAltitude Is Nothing Then
            Else
                Altitude = ""
            End If
        End If

        ' Any value other than "NO" becomes a lookup key: "MTN AIR" for the "Mountain Air Package"
        ' unit package and "HA" for every other package, including an empty one. After this block
        ' Altitude is always "NO", "HA" or "MTN AIR".
        If Altitude <> "NO" Then
            If GlassPackage <> "Mountain Air Package" Then
                Altitude = "HA"
            ElseIf GlassPackage = "Mountain Air Package" Then
                Altitude = "MTN AIR"
            End If
        End If

        ' "NO" hides the question and leaves its answers as they were.
        If Altitude = "NO" Then
            HighAltitude.Visible = False
        End If

        CurrentValue = ""
        ' Because Altitude is never empty by this point, this block runs for "HA" and "MTN AIR".
        If (Altitude <> "" And Altitude <> "NO") Then
            If HighAltitude Is Nothing Then
            Else
                ' Hide all answers first so that answers shown for a different key on an earlier
                ' run do not linger.
                HighAltitude.HideAllAnswers()
                Dim tempanswer As Answer
                For Each tempanswer In HighAltitude.Answers
                    ' Looks up table "207" keyed by the altitude key and each answer's back-end
                    ' name, with "-" as the default. For example, with "MTN AIR" an answer shows
                    ' only if that lookup returns exactly "True".
                    CurrentValue = CommonConstants.PK_LookupAttribute(SourceWindow, "207", Altitude, tempanswer.BackendName, "-")
                    If CurrentValue = "True" Then
                        tempanswer.Visible = True
                    End If
                Next
            End If
        End If

        ' This runs after the answer filtering, so it hides the question even when answers were
        ' just made visible. It hides for three cases: a custom unit or other shape whose pieces
        ' of glass required converts to 0; a new K door panel in Fiberglass, unless the glass size
        ' contains Milenix Glass or the panel style is the custom style with glass; and
        ' component-parts saddles.
        If (((Custom = True Or Other = True) And Piecesofglassreq = 0) Or (IsProblemPanelStyle = True And SashMaterial = "Fiberglass" And Not (glasssize.Contains("Milenix Glass") Or PanelStyle = "Custom Panel Style w/ Glass")) Or CustomSaddle = True) AndAlso Not (HighAltitude Is Nothing) Then
            HighAltitude.Visible = False
        End If

        ' Validation runs on every call that got past the Nothing check, whether the question
        ' ended up visible or hidden.
        ValidateCurrentQuestion(HighAltitude)
    End Sub
#End Region

End Class
