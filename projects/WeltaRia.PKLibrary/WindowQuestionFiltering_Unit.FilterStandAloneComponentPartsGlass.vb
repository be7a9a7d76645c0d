' Decides which questions on stand-alone component-part windows are shown, locked or filled in,
' based on the window type and on back-end values already chosen in the "Component Parts" group.
' Each filter first returns early when a required question is missing or the window is not of the
' matching stand-alone kind. It then sets visibility, answer lists and locks, and only afterwards
' calls ValidateCurrentQuestion on the affected questions. The filters chain on earlier answers:
' panel insert material drives the profile questions, the wood and bead profiles drive the custom
' approval questions, and unit of measure drives box quantity. Allowed quantity answers come from
' PK_LookupAttribute, and complementary items come from a parts table keyed by the base part
' number, copied into up to ten numbered slots.
Imports WeltaRia
Imports WeltaRia.PK2.CSSharedFunctions
Imports WeltaRia.Common
Imports TormeVex.ZALDETIAArrayList
Imports ZALDETIA.DataAccess.Interface
Imports System.Data
Imports System.Data.SqlClient

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

#Region "Filtering"


    ''' <summary>
    '''     Filter Stand Alone Component Parts windows for Fiberglass Shapes/Custom Shapes
    ''' </summary>
    ''' <param name="SourceWindow">The window to be filtered</param>
    ''' <param name="MinimumGlassDP">The Question to be filtered, Minimum Glass, mandatory</param>
    ''' <param name="CustomShapeDescription">The Question to be filtered, Custom Shape Description, mandatory</param>
    ''' <remarks></remarks>
    Private Sub FilterStandAloneComponentPartsGlass(ByVal SourceWindow As AWindow, _
                                            ByRef MinimumGlassDP As Question, _
                                            ByRef CustomShapeDescription As Question)
        ' Shows Minimum Glass on stand-alone glass windows, and also shows Custom Shape
        ' Description when the parent window set's name contains "Custom". Nothing is hidden here,
        ' so both questions otherwise keep the visibility they already had.
        Dim bIsStandAloneComponentPartsGlass As Boolean

        ' Both questions are required. If either is missing, the method returns without validating
        ' anything.
        If MinimumGlassDP Is Nothing Or CustomShapeDescription Is Nothing Then
            Return
        End If

        ' The window type is checked once, and the result decides whether any question is touched.
        bIsStandAloneComponentPartsGlass = CC_IsStandAloneComponentPartsGlass(SourceWindow)

        ' A window that is not stand-alone glass leaves both questions untouched and unvalidated.
        If Not bIsStandAloneComponentPartsGlass Then
            Return
        End If

        If bIsStandAloneComponentPartsGlass Then
            MinimumGlassDP.Visible = True

            ' String.Contains is a case-sensitive ordinal match. A window set named "Custom
            ' Shapes" shows the description, while one named "Fiberglass Shapes" or "custom
            ' shapes" does not.
            If SourceWindow.ParentWindowset.Name.Contains("Custom") = True Then
                CustomShapeDescription.Visible = True
            End If
        End If

        ' Validation runs after visibility is settled, and it covers the description even when
        ' that question stayed hidden.
        ValidateCurrentQuestion(MinimumGlassDP, Nothing)
        ValidateCurrentQuestion(CustomShapeDescription, Nothing)
    End Sub

    ''' <summary>
    '''     Filter Stand Alone Component Parts windows for Panel Inserts
    ''' </summary>
    ''' <param name="SourceWindow">The window to be filtered</param>
    ''' <param name="CustomShapeDescription">The Question to be filtered, Custom Shape Description, mandatory</param>
    ''' <param name="PanelInsertMaterial">The Question to be filtered, Panel Insert Material, mandatory</param>
    ''' <param name="WoodPanelInsertProfile">The Question to be filtered, Wood Panel Insert Profile, mandatory</param>
    ''' <remarks></remarks>
    Private Sub FilterStandAloneComponentPartsPanelInsert(ByVal SourceWindow As AWindow, _
                                                           ByRef CustomShapeDescription As Question, _
                                                           ByRef PanelInsertMaterial As Question, _
                                                           ByRef PanelInsertConstruction As Question, _
                                                           ByRef WoodPanelInsertProfile As Question, _
                                                           ByRef MetalPanelInsertProfile As Question, _
                                                           ByRef InsertBeadProfile As Question)
        ' Walks a chain of dependent questions: material decides which profile questions appear,
        ' the wood profile decides whether construction appears, and construction decides whether
        ' the insert bead appears. Each step reads the back-end value of the earlier question only
        ' after that question has been shown and validated.
        Dim sPanelInsertConstruction As String
        Dim sPanelInsertMaterial As String
        Dim sWoodPanelInsertProfile As String

        ' Five of the six questions are required, and any missing one ends the method before
        ' anything is shown. InsertBeadProfile alone may be Nothing and is checked where it is
        ' used.
        If CustomShapeDescription Is Nothing Then
            Return
        End If
        If PanelInsertMaterial Is Nothing Then
            Return
        End If
        If PanelInsertConstruction Is Nothing Then
            Return
        End If
        If WoodPanelInsertProfile Is Nothing Then
            Return
        End If
        If MetalPanelInsertProfile Is Nothing Then
            Return
        End If

        ' Only stand-alone panel insert windows continue. Other windows leave every question
        ' untouched and unvalidated.
        If Not CC_IsStandAloneComponentPartsPanelInsert(SourceWindow) Then
            Return
        End If

        ' Uses the same case-sensitive "Custom" window-set test as the glass filter. The
        ' description is validated whether or not it was shown.
        If SourceWindow.ParentWindowset.Name.Contains("Custom") = True Then
            CustomShapeDescription.Visible = True
        End If
        ValidateCurrentQuestion(CustomShapeDescription, Nothing)

        'Panel Insert Material
        PanelInsertMaterial.Visible = True
        ValidateCurrentQuestion(PanelInsertMaterial, Nothing)

        ' This is read after the material question was made visible and validated, and every later
        ' branch compares against this string.
        sPanelInsertMaterial = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Panel Insert Material", True, "")

        ' Only the mixed metal/wood material shows the metal profile, and it hides that question's
        ' "Custom" answer.
        If sPanelInsertMaterial = "Metal Exterior/Wood Interior" Then
            MetalPanelInsertProfile.Visible = True
            MetalPanelInsertProfile.Answers.SetVisible(False, "Custom")
        End If
        ' The info link and validation apply to the metal profile for every material, even when it
        ' stays hidden.
        MetalPanelInsertProfile.InfoLinkURL = GetInfoLinkURL("UltraPanelProfiles.pdf")
        ValidateCurrentQuestion(MetalPanelInsertProfile, Nothing)

        'Panel Insert Profile  
        If sPanelInsertMaterial = "Metal Exterior/Wood Interior" Or sPanelInsertMaterial = "Wood Exterior/Interior" Then
            WoodPanelInsertProfile.Visible = True

            ' Only the mixed material reaches this block, because the outer test admits just the
            ' two listed materials.
            If sPanelInsertMaterial <> "Wood Exterior/Interior" Then
                WoodPanelInsertProfile.Answers.SetVisible(False, "1 1/4"" Hip Raised Panel (Type 1)")
                WoodPanelInsertProfile.Answers.SetVisible(False, "1 1/4"" Flat Panel (Type 3)")
                WoodPanelInsertProfile.Answers.SetVisible(False, "1 3/4"" Hip Raised Panel (Type 10)")
                WoodPanelInsertProfile.Answers.SetVisible(False, "1 3/4"" Flat Panel (Type 11)")
            End If

            ' HideAllAnswers runs after the per-material hiding. For "Metal Exterior/Wood
            ' Interior", four standard answers are hidden, then every answer is hidden, then only
            ' "Custom - Raised" and "Custom - Flat" are shown. "Wood Exterior/Interior" skips the
            ' four calls and ends with the same two answers visible.
            WoodPanelInsertProfile.HideAllAnswers()
            WoodPanelInsertProfile.Answers.SetVisible(True, "Custom - Raised")
            WoodPanelInsertProfile.Answers.SetVisible(True, "Custom - Flat")
        End If
        ValidateCurrentQuestion(WoodPanelInsertProfile, Nothing)

        ' A non-empty wood profile that does not contain "Custom" shows Panel Insert Construction.
        ' An empty value, or any "Custom" answer, leaves construction as it was.
        sWoodPanelInsertProfile = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Wood Panel Insert Profile", True, "")

        If sWoodPanelInsertProfile <> "" And sWoodPanelInsertProfile.Contains("Custom") = False Then
            PanelInsertConstruction.Visible = True
            ' With the mixed material, the "Floating Panel" construction answer is hidden. The
            ' wood-only branch changes nothing.
            If sPanelInsertMaterial = "Metal Exterior/Wood Interior" Then
                PanelInsertConstruction.Answers.SetVisible(False, "Floating Panel")
            ElseIf sPanelInsertMaterial = "Wood Exterior/Interior" Then
            End If
        End If
        ValidateCurrentQuestion(PanelInsertConstruction, Nothing)

        ' Any construction other than "Floating Panel", including an empty value, shows the bead
        ' profile.
        sPanelInsertConstruction = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Panel Insert Construction", True, "")

        ' InsertBeadProfile is optional. When it is Nothing, it is neither shown nor validated.
        If InsertBeadProfile IsNot Nothing Then
            If sPanelInsertConstruction <> "Floating Panel" Then
                InsertBeadProfile.Visible = True
            End If
            ValidateCurrentQuestion(InsertBeadProfile, Nothing)
        End If
    End Sub

    ''' <summary>
    '''     Filter Stand Alone Component Parts windows for Custom Wood Insert
    ''' </summary>
    ''' <param name="SourceWindow">The window to be filtered</param>
    ''' <param name="CustomWoodInsert">The Question to be filtered, Custom Wood Insert, mandatory</param>
    ''' <param name="CustomWoodInsertApproval">The Question to be filtered, Custom Wood Insert Approval, mandatory</param>
    ''' <param name="CustomWoodInsertApprovedBy">The Question to be filtered, Custom Wood Insert Approved By, mandatory</param>
    ''' <param name="CustomWoodInsertVendor">The Question to be filtered, CustomWoodInsert Vendor, mandatory</param>
    ''' <param name="CustomWoodInsertVendorQuote">The Question to be filtered, Custom Wood Insert Vendor Quote, mandatory</param>
    ''' <param name="CustomWoodInsertListAddon">The Question to be filtered, Custom Wood Insert List Add-On(%), mandatory</param>
    ''' <param name="CustomWoodInsertShipListAddon">The Question to be filtered, Custom Wood Insert Shp/Hndlg Add-On(%), mandatory</param>
    ''' <param name="CustomWoodInsertLeadTime">The Question to be filtered, Custom Wood Insert Lead Time (in working days), mandatory</param>
    ''' <param name="CustomWoodInsertProfile">The Question to be filtered, Custom Wood Insert Profile, mandatory</param>
    ''' <remarks></remarks>
    Private Sub FilterCustomWoodInsert(ByRef SourceWindow As AWindow, _
                                         ByRef CustomWoodInsert As Question, _
                                         ByRef CustomWoodInsertApproval As Question, _
                                         ByRef CustomWoodInsertApprovedBy As Question, _
                                         ByRef CustomWoodInsertApprovedByNotes As Question, _
                                         ByRef CustomWoodInsertVendor As Question, _
                                         ByRef CustomWoodInsertVendorQuote As Question, _
                                         ByRef CustomWoodInsertListAddon As Question, _
                                         ByRef CustomWoodInsertShipListAddon As Question, _
                                         ByRef CustomWoodInsertLeadTime As Question, _
                                         ByRef CustomWoodInsertProfile As Question)
        ' Controls the custom wood insert questions, which apply only when the wood panel insert
        ' profile contains "Custom". When CC_IsInternal is true, the approval question is shown
        ' and its answer stamps or clears the approver. Otherwise, the approval details appear
        ' read-only, and only when the stored approval is "Yes".
        Dim sWoodPanelInsertProfile As String
        Dim sCustomWoodInsertApproval As String
        Dim sCustomWoodInsertApprovedBy As String

        ' All ten questions are required. A single missing question returns before any is shown or
        ' validated.
        If CustomWoodInsert Is Nothing Then
            Return
        End If
        If CustomWoodInsertApproval Is Nothing Then
            Return
        End If
        If CustomWoodInsertApprovedBy Is Nothing Then
            Return
        End If
        If CustomWoodInsertApprovedByNotes Is Nothing Then
            Return
        End If
        If CustomWoodInsertVendor Is Nothing Then
            Return
        End If
        If CustomWoodInsertVendorQuote Is Nothing Then
            Return
        End If
        If CustomWoodInsertListAddon Is Nothing Then
            Return
        End If
        If CustomWoodInsertShipListAddon Is Nothing Then
            Return
        End If
        If CustomWoodInsertLeadTime Is Nothing Then
            Return
        End If
        If CustomWoodInsertProfile Is Nothing Then
            Return
        End If

        sWoodPanelInsertProfile = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Wood Panel Insert Profile", True, "")

        ' Contains is case-sensitive. "Custom - Raised" and "Custom - Flat" both qualify, while an
        ' empty profile does not.
        If sWoodPanelInsertProfile.Contains("Custom") Then
            CustomWoodInsert.Visible = True

            If CC_IsInternal(SourceWindow) Then
                CustomWoodInsertApproval.Visible = True
                ' The fourth argument here is True, while the non-internal branch below passes
                ' False. This value decides whether the approver is stamped or cleared.
                sCustomWoodInsertApproval = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Custom Wood Insert Approval", True, "")
                If CustomWoodInsertApprovedBy IsNot Nothing Then
                    sCustomWoodInsertApprovedBy = CustomWoodInsertApprovedBy.CurrentStringValue
                    If sCustomWoodInsertApproval = "Yes" Then
                        CustomWoodInsertApprovedBy.Visible = True
                        CustomWoodInsertApprovedBy.Locked = True
                        CustomWoodInsertApprovedBy.CommonLocked = CommonLock.PKLockByPKRelations
                        ' Only an empty Approved By is filled with the "ReturnUserTimeStamp"
                        ' custom string, so running the filter again after approval keeps the
                        ' first stamp.
                        If sCustomWoodInsertApprovedBy = "" Then
                            CustomWoodInsertApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        End If
                        ' Notes are left editable after approval, while Approved By above is
                        ' locked.
                        CustomWoodInsertApprovedByNotes.Visible = True
                        CustomWoodInsertApprovedByNotes.Locked = False
                        CustomWoodInsertApprovedByNotes.CommonLocked = CommonLock.PKUnlocked

                        ' Profile, list add-on, shipping add-on and lead time appear only on
                        ' approval "Yes". Vendor and vendor quote are never made visible in this
                        ' method; they are only validated.
                        CustomWoodInsertProfile.Visible = True
                        CustomWoodInsertListAddon.Visible = True
                        CustomWoodInsertShipListAddon.Visible = True
                        CustomWoodInsertLeadTime.Visible = True
                    ElseIf sCustomWoodInsertApproval = "No" Then
                        ' An approval of "No" clears the stamp, so a later "Yes" goes through the
                        ' empty check above and stamps again.
                        CustomWoodInsertApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                'Set As Info Only For SMW/SMP Importing Purposes
                If GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Custom Wood Insert Approval", False, "") = "Yes" Then
                    ' Outside CC_IsInternal, approval "Yes" shows the approver, notes and profile
                    ' but locks all three, notes included.
                    CustomWoodInsertApprovedBy.Visible = True
                    CustomWoodInsertApprovedBy.Locked = True
                    CustomWoodInsertApprovedBy.CommonLocked = CommonLock.PKLockByPKRelations
                    CustomWoodInsertApprovedByNotes.Visible = True
                    CustomWoodInsertApprovedByNotes.Locked = True
                    CustomWoodInsertApprovedByNotes.CommonLocked = CommonLock.PKLockByPKRelations

                    CustomWoodInsertProfile.Visible = True
                    CustomWoodInsertProfile.Locked = True
                    CustomWoodInsertProfile.CommonLocked = CommonLock.PKLockByPKRelations
                End If
            End If
        Else
            'Not applicable. Do nothing.
        End If

        ' All ten questions are validated on every path, including the not-applicable one where
        ' none were shown.
        ValidateCurrentQuestion(CustomWoodInsert, Nothing)
        ValidateCurrentQuestion(CustomWoodInsertApproval, Nothing)
        ValidateCurrentQuestion(CustomWoodInsertApprovedBy, Nothing)
        ValidateCurrentQuestion(CustomWoodInsertApprovedByNotes, Nothing)
        ValidateCurrentQuestion(CustomWoodInsertVendor, Nothing)
        ValidateCurrentQuestion(CustomWoodInsertVendorQuote, Nothing)
        ValidateCurrentQuestion(CustomWoodInsertListAddon, Nothing)
        ValidateCurrentQuestion(CustomWoodInsertShipListAddon, Nothing)
        ValidateCurrentQuestion(CustomWoodInsertLeadTime, Nothing)
        ValidateCurrentQuestion(CustomWoodInsertProfile, Nothing)
    End Sub

    ''' <summary>
    '''     Filter Stand Alone Component Parts windows for Insert Bead
    ''' </summary>
    ''' <param name="SourceWindow">The window to be filtered</param>
    ''' <param name="CustomInsertBead">The Question to be filtered, Custom Insert Bead, mandatory</param>
    ''' <param name="CustomInsertBeadApproval">The Question to be filtered, Custom Insert Bead Approval, mandatory</param>
    ''' <param name="CustomInsertBeadApprovedBy">The Question to be filtered, Custom Insert Bead Approved By, mandatory</param>
    ''' <param name="CustomInsertBeadVendor">The Question to be filtered, Custom Insert Bead Vendor, mandatory</param>
    ''' <param name="CustomInsertBeadVendorQuote">The Question to be filtered, Custom Insert Bead Vendor Quote, mandatory</param>
    ''' <param name="CustomInsertBeadListAddon">The Question to be filtered, Custom Insert Bead List Add-On(%), mandatory</param>
    ''' <param name="CustomInsertBeadShipListAddon">The Question to be filtered, Custom Insert Bead Shp/Hndlg Add-On(%), mandatory</param>
    ''' <param name="CustomInsertBeadLeadTime">The Question to be filtered, Custom Insert Bead Lead Time (in working days), mandatory</param>
    ''' <param name="CustomInsertBeadProfile">The Question to be filtered, Custom Insert Bead Profile, mandatory</param>
    ''' <remarks></remarks>
    Private Sub FilterCustomInsertBead(ByRef SourceWindow As AWindow, _
                                         ByRef CustomInsertBead As Question, _
                                         ByRef CustomInsertBeadApproval As Question, _
                                         ByRef CustomInsertBeadApprovedBy As Question, _
                                         ByRef CustomInsertBeadApprovedByNotes As Question, _
                                         ByRef CustomInsertBeadVendor As Question, _
                                         ByRef CustomInsertBeadVendorQuote As Question, _
                                         ByRef CustomInsertBeadListAddon As Question, _
                                         ByRef CustomInsertBeadShipListAddon As Question, _
                                         ByRef CustomInsertBeadLeadTime As Question, _
                                         ByRef CustomInsertBeadProfile As Question)
        ' Mirrors FilterCustomWoodInsert step for step, keyed on the "Insert Bead Profile" answer
        ' and the Custom Insert Bead questions. Keeping the two approval flows in step means
        ' editing both.
        Dim sInsertBeadProfile As String
        Dim sCustomInsertBeadApproval As String
        Dim sCustomInsertBeadApprovedBy As String

        If CustomInsertBead Is Nothing Then
            Return
        End If
        If CustomInsertBeadApproval Is Nothing Then
            Return
        End If
        If CustomInsertBeadApprovedBy Is Nothing Then
            Return
        End If
        If CustomInsertBeadApprovedByNotes Is Nothing Then
            Return
        End If
        If CustomInsertBeadVendor Is Nothing Then
            Return
        End If
        If CustomInsertBeadVendorQuote Is Nothing Then
            Return
        End If
        If CustomInsertBeadListAddon Is Nothing Then
            Return
        End If
        If CustomInsertBeadShipListAddon Is Nothing Then
            Return
        End If
        If CustomInsertBeadLeadTime Is Nothing Then
            Return
        End If
        If CustomInsertBeadProfile Is Nothing Then
            Return
        End If

        sInsertBeadProfile = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Insert Bead Profile", True, "")

        ' Any bead profile containing "Custom" turns on the custom bead block. Other values leave
        ' every question as it was, apart from validation.
        If sInsertBeadProfile.Contains("Custom") Then
            CustomInsertBead.Visible = True

            ' The internal branch shows the approval question and acts on its "Yes" or "No"
            ' answer.
            If CC_IsInternal(SourceWindow) Then
                CustomInsertBeadApproval.Visible = True
                sCustomInsertBeadApproval = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Custom Insert Bead Approval", True, "")
                If CustomInsertBeadApprovedBy IsNot Nothing Then
                    sCustomInsertBeadApprovedBy = CustomInsertBeadApprovedBy.CurrentStringValue
                    If sCustomInsertBeadApproval = "Yes" Then
                        CustomInsertBeadApprovedBy.Visible = True
                        CustomInsertBeadApprovedBy.Locked = True
                        CustomInsertBeadApprovedBy.CommonLocked = CommonLock.PKLockByPKRelations
                        ' The approver is stamped only when empty, as in the wood insert flow. A
                        ' "No" below clears it, so the next "Yes" stamps again.
                        If sCustomInsertBeadApprovedBy = "" Then
                            CustomInsertBeadApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        End If
                        CustomInsertBeadApprovedByNotes.Visible = True
                        CustomInsertBeadApprovedByNotes.Locked = False
                        CustomInsertBeadApprovedByNotes.CommonLocked = CommonLock.PKUnlocked

                        CustomInsertBeadProfile.Visible = True
                        CustomInsertBeadListAddon.Visible = True
                        CustomInsertBeadShipListAddon.Visible = True
                        CustomInsertBeadLeadTime.Visible = True
                    ElseIf sCustomInsertBeadApproval = "No" Then
                        CustomInsertBeadApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                'Set As Info Only For SMW/SMP Importing Purposes
                If GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Custom Insert Bead Approval", False, "") = "Yes" Then
                    ' Non-internal windows show approver, notes and profile locked when the stored
                    ' approval is "Yes".
                    CustomInsertBeadApprovedBy.Visible = True
                    CustomInsertBeadApprovedBy.Locked = True
                    CustomInsertBeadApprovedBy.CommonLocked = CommonLock.PKLockByPKRelations
                    CustomInsertBeadApprovedByNotes.Visible = True
                    CustomInsertBeadApprovedByNotes.Locked = True
                    CustomInsertBeadApprovedByNotes.CommonLocked = CommonLock.PKLockByPKRelations

                    CustomInsertBeadProfile.Visible = True
                    CustomInsertBeadProfile.Locked = True
                    CustomInsertBeadProfile.CommonLocked = CommonLock.PKLockByPKRelations
                End If
            End If
        Else
            'Not applicable. Do nothing.
        End If


        ' All ten are validated regardless of which branch ran.
        ValidateCurrentQuestion(CustomInsertBead, Nothing)
        ValidateCurrentQuestion(CustomInsertBeadApproval, Nothing)
        ValidateCurrentQuestion(CustomInsertBeadApprovedBy, Nothing)
        ValidateCurrentQuestion(CustomInsertBeadApprovedByNotes, Nothing)
        ValidateCurrentQuestion(CustomInsertBeadVendor, Nothing)
        ValidateCurrentQuestion(CustomInsertBeadVendorQuote, Nothing)
        ValidateCurrentQuestion(CustomInsertBeadListAddon, Nothing)
        ValidateCurrentQuestion(CustomInsertBeadShipListAddon, Nothing)
        ValidateCurrentQuestion(CustomInsertBeadLeadTime, Nothing)
        ValidateCurrentQuestion(CustomInsertBeadProfile, Nothing)
    End Sub

    ''' <summary>
    '''     Filter Stand Alone Component Parts windows for Quantity
    ''' </summary>
    ''' <param name="SourceWindow">The window to be filtered</param>
    ''' <param name="UnitofMeasure">The Question to be filtered, Unit of Measure, mandatory</param>
    ''' <param name="BoxQuantity">The Question to be filtered, Box QUantity, mandatory</param>
    ''' <remarks></remarks>
    Private Sub FilterStandAloneComponentPartsQuantity(ByVal SourceWindow As AWindow, _
                                        ByRef UnitofMeasure As Question, _
                                        ByRef BoxQuantity As Question)

        ' Limits the Unit of Measure and Box Quantity answers for stand-alone clips, screws,
        ' silicone, coil stock and stain. The matching type picks two lookup keys, and each
        ' answer's back-end name is tested through PK_LookupAttribute. Only answers whose lookup
        ' returns "True" are shown. Box Quantity is filtered only when the stored unit is "Box".
        Dim bIsStandaloneClip As Boolean
        Dim bIsStandaloneScrews As Boolean
        Dim bIsStandaloneSilicone As Boolean
        Dim bIsStandaloneStain As Boolean
        Dim bIsSelectedAnswerThere As Boolean
        Dim bIsBoxChecked As Boolean
        Dim bIsStandaloneCoilStock As Boolean

        Dim sClipType As String
        Dim sSize As String
        Dim vAttribute332 As Object
        Dim sSize412 As Object
        Dim sUnitofMeasure As String
        Dim sAttribute331 As String

        ' Both questions are required, and a missing one ends the method without validation.
        If UnitofMeasure Is Nothing Then
            Return
        End If

        If BoxQuantity Is Nothing Then
            Return
        End If

        bIsSelectedAnswerThere = False
        bIsBoxChecked = False

        ' All five type checks run before the exit test, and the branch below picks one of them.
        bIsStandaloneClip = CC_IsStandAloneComponentPartsClips(SourceWindow)
        bIsStandaloneScrews = CC_IsStandAloneComponentPartsScrews(SourceWindow)
        bIsStandaloneSilicone = CC_IsStandAloneComponentPartsSilicone(SourceWindow)
        bIsStandaloneCoilStock = CC_IsStandAloneComponentPartsCoilStock(SourceWindow)
        bIsStandaloneStain = CC_IsStandAloneComponentPartsStain(SourceWindow)

        ' These are read before the type test so the clip and coil-stock branches can use them as
        ' the second lookup key.
        sClipType = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Clip Type", True, "")
        sSize = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Size", True, "")

        ' When none of the five stand-alone types applies, the method ends here, before unit of
        ' measure or box quantity is touched and before either is validated. Past this point
        ' the lookup keys are set from the matching type.
        If Not (bIsStandaloneSilicone = True Or bIsStandaloneClip = True Or bIsStandaloneStain = True Or bIsStandaloneCoilStock = True Or bIsStandaloneScrews = True) Then
            Exit Sub
        End If

        ' The second key stays "-" for screws, silicone and stain, which pass no size.
        vAttribute332 = "-"
        sSize412 = "-"

        ' The branch order sets precedence when more than one type check is true: screws wins over
        ' clips, clips over silicone, and so on. For example, a clip window with Clip Type "X"
        ' looks up with "Clips" and "X", and a coil-stock window with Size "Y" uses "Coil Stock"
        ' and "Y".
        If bIsStandaloneScrews Then
            vAttribute332 = "Screws"
        ElseIf bIsStandaloneClip = True Then
            vAttribute332 = "Clips"
            sSize412 = sClipType
        ElseIf bIsStandaloneSilicone = True Then
            vAttribute332 = "Silicone"
        ElseIf bIsStandaloneCoilStock = True Then
            vAttribute332 = "Coil Stock"
            sSize412 = sSize
        ElseIf bIsStandaloneStain = True Then
            vAttribute332 = "Stain"
        End If

        ' This is set unconditionally, so the block below runs for every stand-alone type that
        ' passed the exit above.
        bIsBoxChecked = True

        If bIsBoxChecked = True Then
            sUnitofMeasure = ""
            ' vAttribute332 holds at least "-" at this point, so this test always passes.
            If vAttribute332 IsNot Nothing Then
                ' Every answer is hidden first, and the loop re-shows only the answers the lookup
                ' accepts. If none are accepted, the question is not made visible here.
                UnitofMeasure.HideAllAnswers()
                For Each ans As Answer In UnitofMeasure.Answers
                    ' Attribute "332" is looked up per answer using the type key, the size key and
                    ' the answer's back-end name. Only the exact string "True" counts as a match.
                    sUnitofMeasure = CommonConstants.PK_LookupAttribute(SourceWindow, "332", vAttribute332, sSize412, ans.BackendName)
                    'If the correct answer is selected then 332 equals 412 now
                    If sUnitofMeasure = "True" Then
                        UnitofMeasure.Visible = True
                        ans.Visible = True
                    End If
                Next
            End If
        End If

        ' Box Quantity depends on the unit just filtered. Any stored unit other than "Box" leaves
        ' Box Quantity alone apart from validation.
        If GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Unit of Measure", True, "") = "Box" Then
            bIsSelectedAnswerThere = True
        End If

        If bIsSelectedAnswerThere = True Then
            sAttribute331 = ""

            If vAttribute332 IsNot Nothing Then
                BoxQuantity.HideAllAnswers()
                For Each ans As Answer In BoxQuantity.Answers
                    ' Follows the same pattern with attribute "331": hide all answers, then
                    ' re-show those whose lookup returns "True".
                    sAttribute331 = CommonConstants.PK_LookupAttribute(SourceWindow, "331", vAttribute332, sSize412, ans.BackendName)
                    If sAttribute331 = "True" Then
                        BoxQuantity.Visible = True
                        ans.Visible = True
                    End If
                Next
            End If
        End If

        ' Validation happens only on the stand-alone paths, because the early exit above skips it.
        ValidateCurrentQuestion(UnitofMeasure, Nothing)
        ValidateCurrentQuestion(BoxQuantity, Nothing)

    End Sub

    ''' <summary>
    ''' Fills up to ten complementary item slots for stand-alone door handle sets, hinges, locking
    ''' hardware, window operating hardware or strikes. Child parts come from the complementary
    ''' table joined to the parts table for the window's base part number, and row n-1 feeds slot n.
    ''' Each found slot shows its Included question. When Included is "Yes", the slot's part number,
    ''' description and scaled quantity are filled and locked.
    ''' </summary>
    Private Sub FilterStandAloneComponentPartsComplementaryItems(ByVal SourceWindow As AWindow, ByVal oComponentPartsGroup As QuestionGroup)
        Dim bStandaloneDHS As Boolean
        Dim bStandaloneDH As Boolean
        Dim bStandaloneDLH As Boolean
        Dim bStandaloneWOH As Boolean
        Dim bStandaloneDS As Boolean
        Dim bIsUserOnDevServer As Boolean

        bStandaloneDHS = CC_IsStandAloneComponentPartsDoorHandleSets(SourceWindow)
        bStandaloneDH = CC_IsStandAloneComponentPartsDoorHinges(SourceWindow)
        bStandaloneDLH = CC_IsStandAloneComponentPartsDoorLockingHardware(SourceWindow)
        bStandaloneWOH = CC_IsStandAloneComponentPartsWindowOperatingHardware(SourceWindow)
        bStandaloneDS = CC_IsStandAloneComponentPartsDoorStrikes(SourceWindow)

        ' If none of the five hardware types applies, the method returns before any slot question
        ' is validated.
        If bStandaloneDHS = False And bStandaloneDH = False And bStandaloneDLH = False And bStandaloneWOH = False And bStandaloneDS = False Then
            Exit Sub
        End If

        bIsUserOnDevServer = CC_IsUserOnDevServer(SourceWindow)

        Dim sSQL As String
        Dim oCompItems As DataTable

        Dim bChildPartFound As Boolean
        Dim sChildPartNumber As String
        Dim sChildPartDescription As String
        Dim sChildPartQuantity As Single

        Dim sBasePartNumber As String

        Dim sActivePanel As String
        Dim sPanelThickness As String
        Dim sUnitOperation As String

        Dim nMaxCompComponentParts As Integer

        Dim qCompItemIncluded As Question
        Dim qCompItemPartNumber As Question
        Dim qCompItemDescription As Question
        Dim qCompItemQuantity As Question

        Dim sCompItemIncluded As String
        Dim sWantedBackendName As String

        Dim nQuantity As Single

        '/ Retrieve Component Parts Calculate Information
        sSQL = ""

        'Default Value if no base part number
        sBasePartNumber = ""

        ' The base part number stays empty when the group or question is missing, and then no
        ' query is run.
        If (SourceWindow.QuestionGroups.Item("Component Parts") IsNot Nothing AndAlso _
            SourceWindow.QuestionGroups.Item("Component Parts").Questions.Item("Base Part Number") IsNot Nothing) Then
            sBasePartNumber = SourceWindow.QuestionGroups.Item("Component Parts").Questions.Item("Base Part Number").CurrentStringValue
        End If

        ' These two base part numbers end the method before any lookup or slot handling.
        If sBasePartNumber = "Hardware-Baldwin" Or sBasePartNumber = "Hardware-AshleyNorton" Then
            Exit Sub
        End If

        If sBasePartNumber <> "" Then
            sSQL = "SELECT CP.[ID]"
            sSQL = sSQL + " ,CP.[Part Number]"
            sSQL = sSQL + " ,CP.[Description]"
            sSQL = sSQL + " ,CP.[Price]"
            sSQL = sSQL + " ,CP.[Profile]"
            sSQL = sSQL + " ,CPC.[Quantity]"

            sSQL = sSQL + " FROM [Milenix_CompParts_Complementary] CPC"
            sSQL = sSQL + " JOIN [Milenix_CompParts] CP"

            sSQL = sSQL + " ON CPC.[Child Part Number] = CP.[Part Number]"

            ' The base part number goes through EscapeForSQL before being placed inside the quoted
            ' literal. The filter matches the parent part number in the complementary table, and
            ' the join supplies each child's description.
            sSQL = sSQL + " WHERE CPC.[Part Number] = '" & EscapeForSQL(sBasePartNumber) & "'" 'Part Number of the Parent Component

            oCompItems = Nothing

            ' The rows read below come from oCompItems after this call. Without a base part number
            ' the call is skipped and oCompItems stays Nothing, so no slot finds a child part.
            Call FillAttributeDataset(sSQL, oCompItems)
        End If

        '/ Setup variables
        nQuantity = 1

        ' Quantity defaults to 1 when its question is missing, and it multiplies each child
        ' quantity below.
        If (SourceWindow.QuestionGroups.Item("Component Parts") IsNot Nothing AndAlso _
            SourceWindow.QuestionGroups.Item("Component Parts").Questions.Item("Quantity") IsNot Nothing) Then
            nQuantity = SourceWindow.QuestionGroups.Item("Component Parts").Questions.Item("Quantity").CurrentFloatValue
        End If

        ' Slots run from 1 to 10. Rows beyond the tenth are never used, and slots past the row
        ' count find no child part.
        nMaxCompComponentParts = 10
        For nCpIndex As Integer = 1 To nMaxCompComponentParts

            ' Slot questions are found by name. For n = 4, the questions are "Complementary Item
            ' #4 Included", "Item #4", "Item #4 Description" and "Item #4 Quantity".
            qCompItemIncluded = oComponentPartsGroup.Questions.Item("Complementary Item #" & nCpIndex & " Included")
            qCompItemPartNumber = oComponentPartsGroup.Questions.Item("Item #" & nCpIndex)
            qCompItemDescription = oComponentPartsGroup.Questions.Item("Item #" & nCpIndex & " Description")
            qCompItemQuantity = oComponentPartsGroup.Questions.Item("Item #" & nCpIndex & " Quantity")

            ' A slot missing any of its four questions is skipped whole, without validation.
            If qCompItemIncluded Is Nothing Then
                Continue For
            End If

            If qCompItemPartNumber Is Nothing Then
                Continue For
            End If

            If qCompItemDescription Is Nothing Then
                Continue For
            End If

            If qCompItemQuantity Is Nothing Then
                Continue For
            End If

            ' These values are reset for each slot so a previous row's values never carry over.
            bChildPartFound = False
            sChildPartNumber = ""
            sChildPartDescription = ""
            sChildPartQuantity = 0.0
            ' Slot n reads row n-1. With 3 rows, slots 1 to 3 get parts and slots 4 to 10 are left
            ' not found.
            If oCompItems IsNot Nothing AndAlso oCompItems.Rows.Count >= nCpIndex Then
                bChildPartFound = True
                sChildPartNumber = oCompItems.Rows(nCpIndex - 1)("Part Number").ToString()
                sChildPartDescription = oCompItems.Rows(nCpIndex - 1)("Description").ToString()
                ' The text is assigned to a Single through VB's implicit conversion, so the column
                ' has to hold a number.
                sChildPartQuantity = oCompItems.Rows(nCpIndex - 1)("Quantity").ToString()
            End If

            ' hide the Child Part if the Description contains the words "INSWING" or "OUTSWING" and it is not the correct one
            If bStandaloneDHS AndAlso (sChildPartDescription.Contains("HANDLE EXTENSION") Or sChildPartDescription.Contains("HANDLE EXTENDER")) Then

                ' get the Unit Operation
                sUnitOperation = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Unit Operation", True, "")

                ' get the Panel Thickness
                sPanelThickness = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Panel Thickness", True, "")

                'get the Active Panel
                sActivePanel = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Active Panel", True, "")

                ' For example, with Panel Thickness "2 1/4"", a Unit Operation containing
                ' "Inswing" and a description of "HANDLE EXTENSION OUTSWING", the slot is dropped.
                ' A 1 3/4" panel drops every extension, and other thicknesses keep it.
                If sPanelThickness = "2 1/4""" Or sPanelThickness = "2 1/8""" Then

                    'check for any swing
                    If sUnitOperation.Contains("Inswing") And Not sChildPartDescription.Contains("INSWING") Then
                        bChildPartFound = False
                    ElseIf sUnitOperation.Contains("Outswing") And Not sChildPartDescription.Contains("OUTSWING") Then
                        bChildPartFound = False
                    End If

                ElseIf sPanelThickness = "1 3/4""" Then 'Else for 1 3/4
                    ' this is a 1 3/4 thickness, do not show extensions
                    bChildPartFound = False
                End If
            End If


            ' Only found slots are shown. qCompItemIncluded was already checked for Nothing above.
            If bChildPartFound = True AndAlso qCompItemIncluded IsNot Nothing Then
                qCompItemIncluded.Visible = True

                ' When QATranslate_IsTranslateAllowed passes, the slot's "Complementary Items n
                ' Wanted" answer is copied onto Included. This happens only if Included has an
                ' answer with that back-end name and that answer is visible.
                If QATranslate_IsTranslateAllowed(SourceWindow, 40) Then
                    If (SourceWindow.QuestionGroups.Item("Component Parts") IsNot Nothing AndAlso _
                         SourceWindow.QuestionGroups.Item("Component Parts").Questions.Item("Complementary Items " & nCpIndex & " Wanted") IsNot Nothing) Then
                        sWantedBackendName = SourceWindow.QuestionGroups.Item("Component Parts").Questions.Item("Complementary Items " & nCpIndex & " Wanted").CurrentAnswerBackendName
                        If qCompItemIncluded.Answers.Item(sWantedBackendName) IsNot Nothing AndAlso _
                            qCompItemIncluded.Answers.Item(sWantedBackendName).Visible = True Then
                            qCompItemIncluded.CurrentAnswer = qCompItemIncluded.Answers.Item(sWantedBackendName)
                        End If
                    End If
                End If

            End If

            ' Included is validated on every pass, including slots with no child part.
            ValidateCurrentQuestion(qCompItemIncluded, Nothing)

            If bChildPartFound = True Then

                ' The answer is read by name from the "Complementary Parts" group, while the slot
                ' questions come from oComponentPartsGroup.
                sCompItemIncluded = GetQuestionCurrentBackEndValue(SourceWindow, "Complementary Parts", "Complementary Item #" & nCpIndex & " Included", True, "")

                ' Part number, description and quantity appear, filled and locked, only when
                ' Included is "Yes". An empty description or a zero quantity leaves that question
                ' as it was.
                If sCompItemIncluded = "Yes" Then
                    qCompItemPartNumber.Visible = True

                    If qCompItemPartNumber IsNot Nothing Then
                        qCompItemPartNumber.CurrentStringValue = sChildPartNumber
                        qCompItemPartNumber.Locked = True
                        qCompItemPartNumber.CommonLocked = CommonLock.PKLockByPKRelations

                        If sChildPartDescription <> "" Then
                            qCompItemDescription.Visible = True
                            qCompItemDescription.CurrentStringValue = sChildPartDescription
                            qCompItemDescription.Locked = True
                            qCompItemDescription.CommonLocked = CommonLock.PKLockByPKRelations
                        End If

                        If sChildPartQuantity <> "0" Then
                            qCompItemQuantity.Visible = True
                            ' The child quantity is multiplied by the window quantity, so 2 per
                            ' set with Quantity 3 stores 6.
                            qCompItemQuantity.CurrentFloatValue = sChildPartQuantity * nQuantity
                            qCompItemQuantity.Locked = True
                            qCompItemQuantity.CommonLocked = CommonLock.PKLockByPKRelations
                        End If

                    End If
                End If

            End If
            ' All three detail questions are validated for every slot that has its questions,
            ' whether or not a child part was found.
            ValidateCurrentQuestion(qCompItemPartNumber, Nothing)
            ValidateCurrentQuestion(qCompItemDescription, Nothing)
            ValidateCurrentQuestion(qCompItemQuantity, Nothing)
        Next

    End Sub


#End Region
End Class
