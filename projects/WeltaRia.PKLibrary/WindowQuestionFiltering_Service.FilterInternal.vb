' Decides which questions in an item's internal-use question group are shown, locked, filled or
' cleared. The decision rests on flags about the source window's product line, unit type and user.
' FilterInternal classifies the window once up front, then runs a fixed series of blocks. Each
' block may reveal questions, stamp approver fields with a user/time string, clear stale values,
' or hide the whole group. A later block can undo what an earlier one did, so the order of the
' blocks decides the result. Along the way it validates or hides glass sub-units' drawing-number
' question, narrows manufacturing-location answers from a part lookup, and caches a sales-order
' lookup in the window's property bag under a key built from the window ID.
Imports WeltaRia.VSAPKLibraryCode
Imports TormeVex
Imports WeltaRia.PKLibrary.SharedLibrary
Partial Public Class WindowQuestionFiltering_Service
    Inherits VSAPKLibrary

    ''' <summary>
    ''' The group is changed only through its members and is never reassigned, so passing it ByRef
    ''' does not change the caller's reference. A Nothing group ends the call before any flag is
    ''' computed.
    ''' </summary>
    Private Sub FilterInternal(ByVal SourceWindow As AWindow, ByRef oInternalGroup As QuestionGroup)
        If oInternalGroup Is Nothing Then
            Exit Sub
        End If
        ' Every product and user flag is computed once, before any answer is changed. All blocks
        ' below therefore test the same classification, even though some of them change answers
        ' along the way.
        Dim bIsInternal As Boolean = CC_IsInternal(SourceWindow)
        Dim bIsVinyl As Boolean = CC_IsVinyl(SourceWindow)
        Dim bIs4500 As Boolean = CC_Is4500(SourceWindow)
        Dim bIsForgent As Boolean = CC_IsForgent(SourceWindow)
        Dim bIsFSCSlidingDoor As Boolean = CC_IsFSCSlidingDoor(SourceWindow)
        Dim bIsFSCSlidingDoorTransom As Boolean = CC_IsFSCSlidingDoorTransom(SourceWindow)
        Dim bIsVistaLuxe As Boolean = CC_IsVistaLuxe(SourceWindow)
        Dim bIsVistaLuxeAL As Boolean = CC_IsVistaLuxeAL(SourceWindow)
        Dim bIsUltra As Boolean = CC_IsUltra(SourceWindow)
        Dim bIsHeritage As Boolean = CC_IsHeritage(SourceWindow)
        Dim bIsVistaLuxeDirectSet As Boolean = CC_IsVistaLuxeDirectSet(SourceWindow)
        Dim bIsFoldingDoorOrWindow As Boolean = CC_IsFoldingDoorOrWindow(SourceWindow)
        Dim bIsFoldingDoor As Boolean = CC_IsFoldingDoor(SourceWindow)
        Dim bIsSlidingDoor As Boolean = CC_IsSlidingDoor(SourceWindow)
        Dim bIsSlidingDoorTransom As Boolean = CC_IsSlidingDoorTransom(SourceWindow)
        Dim bIsSwingingDoorTransom As Boolean = CC_IsSwingingDoorTransom(SourceWindow)
        Dim bIsLiftandSlide As Boolean = CC_IsLiftandSlide(SourceWindow)
        Dim bIsExteriorDoor As Boolean = CC_IsExteriorDoor(SourceWindow)
        Dim bIsInswingCasement As Boolean = CC_IsInswingCasement(SourceWindow)
        Dim bIsAllStat As Boolean = CC_IsAllStat(SourceWindow)
        Dim bIsRectangle As Boolean = CC_IsRectangle(SourceWindow)
        Dim bIsMultiSlide As Boolean = CC_IsMultiSlide(SourceWindow)
        Dim bIsCustomUnit As Boolean = CC_IsCustomUnit(SourceWindow)
        Dim bIsOtherShape As Boolean = CC_IsOtherShape(SourceWindow)
        Dim bIsNewKDoorPanels As Boolean = CC_IsNewKDoorPanels(SourceWindow)
        Dim bIsOtherMilenixItem As Boolean = CC_IsOtherMilenixItem(SourceWindow)
        Dim bIsOtherMilenixPart As Boolean = CC_IsOtherMilenixPart(SourceWindow)
        Dim bIsTestItem As Boolean = CC_IsTestItem(SourceWindow)
        Dim bisStandAloneComponentPartsWoodPart As Boolean = CC_IsStandAloneComponentPartsWoodPart(SourceWindow)
        Dim bIsUserOnDevServer As Boolean = CC_IsUserOnDevServer(SourceWindow)
        Dim bIsMilenixProductRunningBOM As Boolean = CC_IsMilenixProductRunningBOM(SourceWindow)
        Dim bIsRunBOM As Boolean = CC_RunBOM(SourceWindow)
        Dim bIsStandAloneComponentParts As Boolean = CC_IsStandAloneComponentParts(SourceWindow)
        Dim bIsStandAloneConfiguredHardwareParts As Boolean = CC_IsStandAloneConfiguredHardwareParts(SourceWindow)
        Dim bIsStandAloneComponentPartsGlass As Boolean = CC_IsStandAloneComponentPartsGlass(SourceWindow)
        Dim bIsByPartNumber As Boolean = CC_IsByPartNumber(SourceWindow)
        Dim bIsComponentPartKit As Boolean = CC_IsComponentPartKit(SourceWindow)

        ' These unit answers are read before any change is made. Later blocks compare sModel,
        ' sUnitType and sSashMaterial against exact, case-sensitive strings.
        Dim sUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim sModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        Dim sHinging As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)
        Dim sTransomDoor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Transom for Which Door", True)
        Dim sSideliteDoor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sidelite for Which Door", True)
        Dim sMakeDirectSet As String = GetQuestionCurrentBackEndValue(SourceWindow, "Internal Use", "Make Direct Set with Wood Core", True)
        Dim sSashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)

        ' For this kind of component part the group is left exactly as passed in: nothing is
        ' shown, hidden or reset. Because the exit comes after the reads above, those calls still
        ' run for such windows.
        If CC_IsComponentPartsOtherComponent(SourceWindow) Then
            Exit Sub
        End If

        ' bIsVistaLuxeAL2 gives a second way into the final block. A stand-alone glass part counts
        ' only when its minimum-rating answer equals the tested string exactly. It can then
        ' qualify even while bIsVistaLuxeAL is false.
        Dim bIsVistaLuxeAL2 As Boolean = False
        If bIsStandAloneComponentPartsGlass Then
            Dim sComponentPartsMinGlass As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Minimum DP Rating For Glass", False)
            If sComponentPartsMinGlass = "VistaLuxe AL" Then
                bIsVistaLuxeAL2 = True
            End If
        End If

        ' When a reset is allowed, the size-approval question is set to the answer whose backend
        ' name is "No" before anything reads it. The loop keeps scanning after a match, so if
        ' several answers had that backend name the last one would win.
        If CC_ResetAllowed(SourceWindow) Then
            For Each oAnswer As Answer In oInternalGroup.Questions.Item("Approve Size Limitations").Answers
                If oAnswer.BackendName = "No" Then
                    oInternalGroup.Questions.Item("Approve Size Limitations").CurrentAnswer = oAnswer
                End If
            Next
        End If

        ' Internal users get the editable approval flow, except on other items and parts. Everyone
        ' else can only see an approval that is already "Yes", and in that case the comments stay
        ' locked.
        If bIsInternal And Not (bIsOtherMilenixItem Or bIsOtherMilenixPart) Then
            Dim LAsz As String = GetQuestionCurrentBackEndValue(SourceWindow, "Internal Use", "Approve Size Limitations", True)
            oInternalGroup.Questions.Item("Approve Size Limitations").Visible = True
            If LAsz = "Yes" Then
                If Not oInternalGroup.Questions.Item("Size Limitation Approved By") Is Nothing Then
                    Dim sTemp As String = oInternalGroup.Questions.Item("Size Limitation Approved By").CurrentStringValue
                    oInternalGroup.Questions.Item("Size Limitation Approved By").Visible = True
                    oInternalGroup.Questions.Item("Size Limitation Approved By").Locked = True
                    oInternalGroup.Questions.Item("Size Limitation Approved By").CommonLocked = CommonLock.UNLOCKED
                    ' The approver field is stamped only while it is blank, so the first
                    ' approver's stamp survives every later pass. The "No" branch below empties
                    ' it, so a fresh approval gets a new stamp.
                    If sTemp = "" Then
                        oInternalGroup.Questions.Item("Size Limitation Approved By").CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                    End If
                End If

                If Not oInternalGroup.Questions.Item("Size Limitation Approval Comments") Is Nothing Then
                    oInternalGroup.Questions.Item("Size Limitation Approval Comments").Visible = True
                    ' Here the comments question is unlocked and marked calculated, so internal
                    ' approvers can edit it. The external branch below locks the same question
                    ' instead.
                    oInternalGroup.Questions.Item("Size Limitation Approval Comments").Locked = False
                    oInternalGroup.Questions.Item("Size Limitation Approval Comments").CommonLocked = CommonLock.CALCULATED
                End If

                If Not oInternalGroup.Questions.Item("Size Limitation List Add-on") Is Nothing Then
                    oInternalGroup.Questions.Item("Size Limitation List Add-on").Visible = True
                End If

            ElseIf LAsz = "No" Then
                oInternalGroup.Questions.Item("Size Limitation Approved By").CurrentStringValue = ""
            End If
        ElseIf GetQuestionCurrentBackEndValue(SourceWindow, "Internal Use", "Approve Size Limitations", False) = "Yes" Then
            oInternalGroup.Questions.Item("Size Limitation Approved By").Visible = True
            oInternalGroup.Questions.Item("Size Limitation Approved By").Locked = True
            oInternalGroup.Questions.Item("Size Limitation Approved By").CommonLocked = CommonLock.UNLOCKED

            oInternalGroup.Questions.Item("Size Limitation Approval Comments").Visible = True
            oInternalGroup.Questions.Item("Size Limitation Approval Comments").Locked = True
            oInternalGroup.Questions.Item("Size Limitation Approval Comments").CommonLocked = CommonLock.UNLOCKED
        End If

        ' Every question revealed in this block is internal-only, because the matching Else hides
        ' the whole group for external users.
        If bIsInternal Then
            If Not bIsVinyl Then
                If Not oInternalGroup.Questions.Item("Hide Line") Is Nothing Then
                    oInternalGroup.Questions.Item("Hide Line").Visible = True
                End If
            End If

            ' The order-change question appears only once a quote exists and its status has moved
            ' past a new quote. A missing library object or quote simply skips it.
            If Not LibraryObject Is Nothing Then
                If Not LibraryObject.Quote Is Nothing Then
                    If LibraryObject.Quote.Status <> Quotation.QuoteStatus.New_quote Then
                        If Not oInternalGroup.Questions.Item("Order Change") Is Nothing Then
                            oInternalGroup.Questions.Item("Order Change").Visible = True
                        End If
                    End If
                End If
            End If

            If Not oInternalGroup.Questions.Item("Note to Manufacturing") Is Nothing Then
                oInternalGroup.Questions.Item("Note to Manufacturing").Visible = True
            End If
            If bIsVinyl Then
                If Not oInternalGroup.Questions.Item("Note to Purchasing") Is Nothing Then
                    oInternalGroup.Questions.Item("Note to Purchasing").Visible = True
                End If
            End If
            If Not oInternalGroup.Questions.Item("Flag for Custom Solutions Photo") Is Nothing Then
                oInternalGroup.Questions.Item("Flag for Custom Solutions Photo").Visible = True
            End If
            If Not oInternalGroup.Questions.Item("Flag for Scheduling Review") Is Nothing Then
                oInternalGroup.Questions.Item("Flag for Scheduling Review").Visible = True
            End If

            ' Answering Yes to order change reveals its detail and cost questions. Non-vinyl items
            ' also get the wood, metal and prefinish cost questions.
            If GetQuestionCurrentBackEndValue(SourceWindow, "Internal Use", "Order Change", True) = "Yes" Then
                If Not oInternalGroup.Questions.Item("Order Change Type") Is Nothing Then
                    oInternalGroup.Questions.Item("Order Change Type").Visible = True
                End If
                If Not oInternalGroup.Questions.Item("Order Change Description") Is Nothing Then
                    oInternalGroup.Questions.Item("Order Change Description").Visible = True
                End If

                ' Processed-by follows the same stamp-once pattern as the approver fields:
                ' visible, locked, and filled with the user/time string only while empty. Nothing
                ' in this method empties it when order change goes back to No.
                Dim oQuestion As Question
                oQuestion = oInternalGroup.Questions.Item("Order Change Processed By")
                If (Not oQuestion Is Nothing) Then
                    oQuestion.Visible = True
                    Dim sTemp As String = oQuestion.CurrentStringValue
                    oQuestion.Visible = True
                    oQuestion.Locked = True
                    oQuestion.CommonLocked = CommonLock.UNLOCKED
                    If sTemp = "" Then
                        oQuestion.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                    End If
                End If

                If Not oInternalGroup.Questions.Item("Order Already Released to Production") Is Nothing Then
                    oInternalGroup.Questions.Item("Order Already Released to Production").Visible = True
                End If
                If Not oInternalGroup.Questions.Item("Special Order Parts Already Purchased") Is Nothing Then
                    oInternalGroup.Questions.Item("Special Order Parts Already Purchased").Visible = True
                End If
                If Not oInternalGroup.Questions.Item("Order Change Administrative Charge") Is Nothing Then
                    oInternalGroup.Questions.Item("Order Change Administrative Charge").Visible = True
                End If
                If Not oInternalGroup.Questions.Item("Milenix Glass Cost") Is Nothing Then
                    oInternalGroup.Questions.Item("Milenix Glass Cost").Visible = True
                End If
                If Not oInternalGroup.Questions.Item("Milenix Drawings Cost") Is Nothing Then
                    oInternalGroup.Questions.Item("Milenix Drawings Cost").Visible = True
                End If
                If Not oInternalGroup.Questions.Item("Milenix Purchased Parts Cost") Is Nothing Then
                    oInternalGroup.Questions.Item("Milenix Purchased Parts Cost").Visible = True
                End If
                If Not oInternalGroup.Questions.Item("Milenix Other Cost") Is Nothing Then
                    oInternalGroup.Questions.Item("Milenix Other Cost").Visible = True
                End If
                If Not bIsVinyl Then
                    If Not oInternalGroup.Questions.Item("Milenix Wood Parts Cost") Is Nothing Then
                        oInternalGroup.Questions.Item("Milenix Wood Parts Cost").Visible = True
                    End If
                    If Not oInternalGroup.Questions.Item("Milenix Metal Cost") Is Nothing Then
                        oInternalGroup.Questions.Item("Milenix Metal Cost").Visible = True
                    End If
                    If Not oInternalGroup.Questions.Item("Milenix Prefinish Cost") Is Nothing Then
                        oInternalGroup.Questions.Item("Milenix Prefinish Cost").Visible = True
                    End If
                End If

            End If

            'reyna pro 509, 3/3/2021
            'ITEM-186, 2/25/2022
            If GetQuestionCurrentBackEndValue(SourceWindow, "Internal Use", "Note to Manufacturing", True) = "Yes" Then
                ' Both branches reveal the same notes question, so the vinyl test does not change
                ' the outcome here.
                If Not bIsVinyl Then
                    If Not oInternalGroup.Questions.Item("Manufacturing Notes") Is Nothing Then
                        oInternalGroup.Questions.Item("Manufacturing Notes").Visible = True
                    End If
                Else
                    If Not oInternalGroup.Questions.Item("Manufacturing Notes") Is Nothing Then
                        oInternalGroup.Questions.Item("Manufacturing Notes").Visible = True
                    End If
                End If

            End If

            ' Vinyl items keep a separate purchasing note, revealed when its flag is Yes. For
            ' other items the purchasing text is merged into the manufacturing note below.
            Dim sNoteToPurchasing As String = GetQuestionCurrentBackEndValue(SourceWindow, "Internal Use", "Note to Purchasing", True)
            If bIsVinyl Then
                If sNoteToPurchasing = "Yes" Then
                    If Not oInternalGroup.Questions.Item("Purchasing Notes") Is Nothing Then
                        oInternalGroup.Questions.Item("Purchasing Notes").Visible = True
                    End If
                End If
                'if this this not for Vinyl, I feel this is a work around.  This will be removed once the Purchasing User Delivery date is added to the Data model for REynaPro
            ElseIf Not oInternalGroup.Questions.Item("Manufacturing Notes") Is Nothing Then
                If Not oInternalGroup.Questions.Item("Purchasing Notes") Is Nothing Then
                    Dim sManufacturingNotes As String = oInternalGroup.Questions.Item("Manufacturing Notes").CurrentStringValue
                    Dim sPurchasingNotes As String = oInternalGroup.Questions.Item("Purchasing Notes").CurrentStringValue
                    'if the purchasing note is already added lets not add it again
                    If Not sManufacturingNotes.Contains(sPurchasingNotes.Trim()) Then
                        'if the manufacturing note needs a "-", lets add it in.
                        If sManufacturingNotes <> "" Then
                            oInternalGroup.Questions.Item("Manufacturing Notes").CurrentStringValue = oInternalGroup.Questions.Item("Manufacturing Notes").CurrentStringValue & " - "
                        End If
                        'add the purchasing note into the manufactuing notes
                        oInternalGroup.Questions.Item("Manufacturing Notes").CurrentStringValue = oInternalGroup.Questions.Item("Manufacturing Notes").CurrentStringValue & sPurchasingNotes.Trim()
                        oInternalGroup.Questions.Item("Purchasing Notes").CurrentStringValue = ""
                        oInternalGroup.Questions.Item("Note to Manufacturing").CurrentAnswer = oInternalGroup.Questions.Item("Note to Manufacturing").Answers.Item("Yes")
                    End If
                End If
            End If

            'task 12397
            For Each oGlassWindow As AWindow In FindSubUnits(SourceWindow, "Glass")
                Dim oGlassGroup As QuestionGroup = oGlassWindow.QuestionGroups.Item("Internal Use")

                If Not oGlassGroup Is Nothing Then
                    Dim oGlassDrawingQuestion As Question = oGlassGroup.Questions.Item("Glass Drawing#")
                    If Not oGlassDrawingQuestion Is Nothing Then
                        ValidateGlassDrawingFreeText(oGlassDrawingQuestion)
                        ValidateCurrentQuestion(oGlassDrawingQuestion, oGlassWindow)
                    End If
                End If
            Next

        ElseIf Not bIsInternal Then
            ' External users lose every question in the group here. Later blocks that do not
            ' require bIsInternal can still change state afterwards: no-charge for authorised
            ' users, existing approvals, copper and manufacturing-location answers.
            oInternalGroup.HideAllQuestions()
            For Each oGlassWindow As AWindow In FindSubUnits(SourceWindow, "Glass")
                Dim oGlassGroup As QuestionGroup = oGlassWindow.QuestionGroups.Item("Internal Use")

                If Not oGlassGroup Is Nothing Then
                    Dim oGlassDrawingQuestion As Question = oGlassGroup.Questions.Item("Glass Drawing#")
                    If Not oGlassDrawingQuestion Is Nothing Then
                        ' The drawing-number text is still validated for external users even
                        ' though the question is then hidden.
                        ValidateGlassDrawingFreeText(oGlassDrawingQuestion)
                        oGlassDrawingQuestion.Visible = False
                    End If
                End If
            Next

        End If

        If bIsInternal Then
            ' Chargeable is offered only on field-service items that are neither custom units nor
            ' other shapes.
            If CC_IsFieldService(SourceWindow) Then
                If (Not bIsCustomUnit) And (Not bIsOtherShape) Then
                    If Not oInternalGroup.Questions.Item("Chargeable") Is Nothing Then
                        oInternalGroup.Questions.Item("Chargeable").Visible = True
                    End If
                End If
            End If
        End If

        If bIsInternal Then
            ' And binds tighter than the trailing Or. The model comparison on its own therefore
            ' shows the question, whatever the product line or door type.
            If (bIsUltra Or bIsHeritage) And (bIsSlidingDoor Or bIsExteriorDoor Or bIsNewKDoorPanels Or bIsSwingingDoorTransom Or bIsSlidingDoorTransom) Or sModel = "XL Sterling" Then
                If Not oInternalGroup.Questions.Item("Factory Mulled To MacPac Order# & Line#") Is Nothing Then
                    oInternalGroup.Questions.Item("Factory Mulled To MacPac Order# & Line#").Visible = True
                End If
            End If
        End If

        ' OrElse lets users authorised for no-charge see this question even though the external
        ' branch above hid the whole group.
        If bIsInternal OrElse CC_IsAuthNoCharge(SourceWindow) Then
            'PI154 - Make question visible
            If Not oInternalGroup.Questions.Item("No Charge") Is Nothing Then
                oInternalGroup.Questions.Item("No Charge").Visible = True
            End If
            If GetQuestionCurrentBackEndValue(SourceWindow, "Internal Use", "No Charge", True) = "Yes" Then
                If Not oInternalGroup.Questions.Item("No Charge Approval Reason") Is Nothing Then
                    oInternalGroup.Questions.Item("No Charge Approval Reason").Visible = True
                End If
                If Not oInternalGroup.Questions.Item("No Charge Approval Comments") Is Nothing Then
                    oInternalGroup.Questions.Item("No Charge Approval Comments").Visible = True
                End If
                ' The net effect is the stamp-once pattern: visible, locked, and filled with the
                ' user/time string only while blank. Nothing here empties it when No Charge is
                ' answered No.
                If Not oInternalGroup.Questions.Item("No Charge Approved By") Is Nothing Then
                    oInternalGroup.Questions.Item("No Charge Approved By").Visible = True
                    Dim oQuestion As Question
                    oQuestion = oInternalGroup.Questions.Item("No Charge Approved By")
                    If (Not oQuestion Is Nothing) Then
                        oQuestion.Visible = True
                        Dim sTemp As String = oQuestion.CurrentStringValue
                        oQuestion.Visible = True
                        oQuestion.Locked = True
                        oQuestion.CommonLocked = CommonLock.UNLOCKED
                        If sTemp = "" Then
                            oQuestion.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        End If
                    End If
                End If

            End If
        End If

        If bIsInternal Then

            ' Custom approval applies only to custom-process units. Yes stamps the approver once,
            ' opens the comments for editing, and reveals vendor, quote, add-on and lead-time
            ' questions. No empties the stamp, so a later approval is stamped anew.
            Dim bIsSpecialOrderUnit As Boolean = CC_IsCustomProcessUnit(SourceWindow)
            Dim sCustomUnitApproval As String = GetQuestionCurrentBackEndValue(SourceWindow, "Internal Use", "Custom Unit Approval", True)

            If bIsSpecialOrderUnit Then
                If Not oInternalGroup.Questions.Item("Custom Unit Approval") Is Nothing Then
                    oInternalGroup.Questions.Item("Custom Unit Approval").Visible = True
                End If
                If sCustomUnitApproval = "Yes" Then
                    If Not oInternalGroup.Questions.Item("Custom Unit Approved By") Is Nothing Then
                        Dim sTemp As String = oInternalGroup.Questions.Item("Custom Unit Approved By").CurrentStringValue
                        oInternalGroup.Questions.Item("Custom Unit Approved By").Visible = True
                        oInternalGroup.Questions.Item("Custom Unit Approved By").Locked = True
                        oInternalGroup.Questions.Item("Custom Unit Approved By").CommonLocked = CommonLock.UNLOCKED
                        If sTemp = "" Then
                            oInternalGroup.Questions.Item("Custom Unit Approved By").CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        End If
                    End If

                    If Not oInternalGroup.Questions.Item("Custom Unit Approval Comments") Is Nothing Then
                        oInternalGroup.Questions.Item("Custom Unit Approval Comments").Visible = True
                        oInternalGroup.Questions.Item("Custom Unit Approval Comments").Locked = False
                        oInternalGroup.Questions.Item("Custom Unit Approval Comments").CommonLocked = CommonLock.CALCULATED
                    End If

                    If Not oInternalGroup.Questions.Item("Custom Unit Vendor") Is Nothing Then
                        oInternalGroup.Questions.Item("Custom Unit Vendor").Visible = True
                    End If

                    If Not oInternalGroup.Questions.Item("Custom Unit Quote# from Vendor") Is Nothing Then
                        oInternalGroup.Questions.Item("Custom Unit Quote# from Vendor").Visible = True
                    End If

                    If Not oInternalGroup.Questions.Item("Custom Unit List Add-on") Is Nothing Then
                        oInternalGroup.Questions.Item("Custom Unit List Add-on").Visible = True
                    End If

                    If Not oInternalGroup.Questions.Item("Custom Unit Shipping/Setup List Add-on") Is Nothing Then
                        oInternalGroup.Questions.Item("Custom Unit Shipping/Setup List Add-on").Visible = True
                    End If

                    If Not oInternalGroup.Questions.Item("Custom Unit Milenix Vendor Quote Lead Time (Days)") Is Nothing Then
                        oInternalGroup.Questions.Item("Custom Unit Milenix Vendor Quote Lead Time (Days)").Visible = True
                    End If

                ElseIf sCustomUnitApproval = "No" Then
                    oInternalGroup.Questions.Item("Custom Unit Approved By").CurrentStringValue = ""
                End If
            End If

            ' For interior doors, every direct sub-unit is checked, not only the ones found as
            ' glass. Its drawing-number text is validated and the question hidden. This runs after
            ' the glass loop above, so it overrides whatever that validation left visible.
            If CC_IsInteriorDoor(SourceWindow) Then
                For Each oGlwd As Window In SourceWindow.SubUnits
                    Dim oGlassGroup As QuestionGroup = oGlwd.QuestionGroups.Item("Internal Use")
                    If Not oGlassGroup Is Nothing Then
                        Dim oGlassDrawingQuestion As Question = oGlassGroup.Questions.Item("Glass Drawing#")
                        If Not oGlassDrawingQuestion Is Nothing Then
                            ValidateGlassDrawingFreeText(oGlassDrawingQuestion)
                            oGlassGroup.Questions.Item("Glass Drawing#").Visible = False
                        End If
                    End If
                Next
            End If
        Else
            ' External users only see a custom-unit approval that is already Yes, with the
            ' approver and comments locked. Neither field is stamped nor cleared on this path.
            Dim sCustomUnitApproval As String = GetQuestionCurrentBackEndValue(SourceWindow, "Internal Use", "Custom Unit Approval", False)
            If sCustomUnitApproval = "Yes" Then

                oInternalGroup.Questions.Item("Custom Unit Approved By").Visible = True
                oInternalGroup.Questions.Item("Custom Unit Approved By").Locked = True
                oInternalGroup.Questions.Item("Custom Unit Approved By").CommonLocked = CommonLock.UNLOCKED

                oInternalGroup.Questions.Item("Custom Unit Approval Comments").Visible = True
                oInternalGroup.Questions.Item("Custom Unit Approval Comments").Locked = True
                oInternalGroup.Questions.Item("Custom Unit Approval Comments").CommonLocked = CommonLock.UNLOCKED
            End If
        End If

        ' The copper questions are fetched once here. Any of them may be Nothing, and each is
        ' checked before use.
        Dim CopperQuestion As Question = oInternalGroup.Questions.Item("Copper Unit Approval")
        Dim CopperApprovedBy As Question = oInternalGroup.Questions.Item("Copper Unit Approved By")
        Dim CopperVinylComments As Question = oInternalGroup.Questions.Item("Copper Unit Approval Comments")
        Dim QuestCopperUnitVendor As Question = oInternalGroup.Questions.Item("Copper Unit Vendor")
        Dim CopperUnitQuote As Question = oInternalGroup.Questions.Item("Copper Unit Quote# from Vendor")
        Dim CopperUnitPerimFoot As Question = oInternalGroup.Questions.Item("Unit Perimeter Foot")

        Dim CopperListAddOn As Question = oInternalGroup.Questions.Item("Copper Unit List Add-on")
        Dim CopperUnitShippingSetup As Question = oInternalGroup.Questions.Item("Copper Unit Shipping/Setup List Add-on")
        Dim CopperUnitLeadTime As Question = oInternalGroup.Questions.Item("Copper Unit Milenix Vendor Quote Lead Time (Days)")

        Dim bIsCopperUnit As Boolean = CC_IsCopperUnit(SourceWindow)
        ' On copper units, internal users see the approval question. Everyone else has it forced
        ' to "No". It is then validated with no window passed.
        If bIsCopperUnit Then

            If CopperQuestion IsNot Nothing Then
                If bIsInternal Then
                    CopperQuestion.Visible = True
                Else
                    CopperQuestion.SetCurrentAnswer("No")
                End If

                ValidateCurrentQuestion(CopperQuestion, Nothing)

            End If

            Dim sCopperUnitApproval As String = GetQuestionCurrentBackEndValue(SourceWindow, "Internal Use", "Copper Unit Approval", True)
            If sCopperUnitApproval = "Yes" Then
                If CopperApprovedBy IsNot Nothing Then
                    CopperApprovedBy.Visible = True
                    CopperApprovedBy.Locked = True
                    CopperApprovedBy.CommonLocked = CommonLock.UNLOCKED
                    ' Stamp-once again: the approver keeps the first user/time string for as long
                    ' as the approval stays Yes.
                    If CopperApprovedBy.CurrentStringValue = "" Then
                        CopperApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                    End If
                End If
                If CopperVinylComments IsNot Nothing Then
                    CopperVinylComments.Visible = True
                    CopperVinylComments.Locked = False
                    CopperVinylComments.CommonLocked = CommonLock.CALCULATED
                End If
                If QuestCopperUnitVendor IsNot Nothing Then
                    QuestCopperUnitVendor.Visible = True
                End If
                If CopperUnitQuote IsNot Nothing Then
                    CopperUnitQuote.Visible = True
                End If
                If CopperUnitPerimFoot IsNot Nothing Then
                    CopperUnitPerimFoot.Visible = True
                    CopperUnitPerimFoot.Locked = True
                    CopperUnitPerimFoot.CommonLocked = CommonLock.UNLOCKED
                    ' Recomputed on every pass while approved, so it follows size changes.
                    ' Example: width 36 and height 48 give (36+48)*2/12 = 14.0, stored as "14".
                    ' Width 37 gives 170/12 ≈ 14.17, rounded upward with step 1 to 15.
                    CopperUnitPerimFoot.CurrentStringValue = CStr(MathHelpers.Round((SourceWindow.Width + SourceWindow.Height) * 2.0F / 12.0F, 1.0F, GeneralMath.RoundDirection.Up))

                End If

                If CopperListAddOn IsNot Nothing Then
                    CopperListAddOn.Visible = True
                End If
                If CopperUnitShippingSetup IsNot Nothing Then
                    CopperUnitShippingSetup.Visible = True
                End If
                If CopperUnitLeadTime IsNot Nothing Then
                    CopperUnitLeadTime.Visible = True
                End If


            ElseIf sCopperUnitApproval = "No" Or bIsInternal = False Then
                If CopperApprovedBy IsNot Nothing Then
                    CopperApprovedBy.CurrentStringValue = ""
                End If
            End If

        Else
            ' Non-copper units always have the copper approval reset to "No", so an item that
            ' stops being copper drops its old approval answer.
            If CopperQuestion IsNot Nothing Then
                CopperQuestion.SetCurrentAnswer("No")
            End If
        End If

        ' Test items end with an empty group. Everything the blocks above made visible is hidden,
        ' and glass drawing numbers are validated and then hidden. Only the blocks after this one
        ' can reveal questions on test items.
        If bIsTestItem Then
            oInternalGroup.HideAllQuestions()
            For Each oGlassWindow As AWindow In FindSubUnits(SourceWindow, "Glass")
                Dim oGlassGroup As QuestionGroup = oGlassWindow.QuestionGroups.Item("Internal Use")

                If Not oGlassGroup Is Nothing Then
                    Dim oGlassDrawingQuestion As Question = oGlassGroup.Questions.Item("Glass Drawing#")
                    If Not oGlassDrawingQuestion Is Nothing Then
                        ValidateGlassDrawingFreeText(oGlassDrawingQuestion)
                        oGlassDrawingQuestion.Visible = False
                    End If
                End If
            Next
        End If

        ' Paint-shop questions are only for internal vinyl "other" items. Deliver-to and lead time
        ' follow unless the colour is exactly "None", so a blank colour answer also shows them.
        If bIsInternal And bIsVinyl And bIsOtherMilenixItem Then
            If Not oInternalGroup.Questions.Item("Paint Shop-Color") Is Nothing Then
                oInternalGroup.Questions.Item("Paint Shop-Color").Visible = True
            End If
            'This question is placed here because it would surely get interferred with when skipped questions are fired
            If Not GetQuestionCurrentBackEndValue(SourceWindow, "Internal Use", "Paint Shop-Color", True) = "None" Then
                If Not oInternalGroup.Questions.Item("Paint Shop-Deliver To") Is Nothing Then
                    oInternalGroup.Questions.Item("Paint Shop-Deliver To").Visible = True
                End If
                If Not oInternalGroup.Questions.Item("Paint Shop-Color Lead Time (Days)") Is Nothing Then
                    oInternalGroup.Questions.Item("Paint Shop-Color Lead Time (Days)").Visible = True
                End If
            End If
        End If

        ' The wood-core question requires the user's security XML to contain the token as a plain
        ' substring; no XML parsing is done. It also requires an internal, rectangular direct-set
        ' unit of type Complete Unit or Mull Kit.
        If Not LibraryObject Is Nothing Then
            If Not LibraryObject.UserObject Is Nothing Then
                If Not LibraryObject.UserObject.SecurityXML Is Nothing Then
                    If LibraryObject.UserObject.SecurityXML.Contains("Milenix_WoodCore") Then
                        If bIsInternal And bIsVistaLuxeDirectSet And bIsRectangle And (sUnitType = "Complete Unit" Or sUnitType = "Mull Kit") Then
                            If Not oInternalGroup.Questions.Item("Make Direct Set with Wood Core") Is Nothing Then
                                oInternalGroup.Questions.Item("Make Direct Set with Wood Core").Visible = True
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Extrusion splicing applies to three unit types outright. Sash-only units qualify only
        ' when the sash material is "Extruded".
        If bIsInternal And (bIsVistaLuxe Or bIsUltra Or bIsVistaLuxeAL) And (sUnitType = "Complete Unit" Or sUnitType = "Frame Only" Or sUnitType = "Mull Kit" Or (sUnitType = "Sash Only" And sSashMaterial = "Extruded")) Then
            If Not oInternalGroup.Questions.Item("When Necessary, Splice Extrusions") Is Nothing Then
                oInternalGroup.Questions.Item("When Necessary, Splice Extrusions").Visible = True
            End If
        End If

        ' Wood splicing applies to anything that is not a stand-alone component part, and to
        ' stand-alone wood parts. Items with the bIsVistaLuxeAL flag are excluded.
        If bIsInternal And (Not bIsStandAloneComponentParts Or bisStandAloneComponentPartsWoodPart) And Not bIsVistaLuxeAL Then
            If Not oInternalGroup.Questions.Item("When Necessary, Splice Wood Parts") Is Nothing Then
                oInternalGroup.Questions.Item("When Necessary, Splice Wood Parts").Visible = True
            End If
        End If

        If bIsInternal And (bIsStandAloneComponentParts Or bIsComponentPartKit Or bIsByPartNumber) Then
            If Not oInternalGroup.Questions.Item("Route to Displays") Is Nothing Then
                oInternalGroup.Questions.Item("Route to Displays").Visible = True
            End If
        End If

        ' Only the question's visibility is internal-only. The answer narrowing below runs for
        ' every user whenever the question exists.
        If bIsStandAloneConfiguredHardwareParts Or bIsByPartNumber Then
            If Not oInternalGroup.Questions.Item("Manufacturing Location") Is Nothing Then
                'display to internal only

                If bIsInternal Then
                    oInternalGroup.Questions.Item("Manufacturing Location").Visible = True
                End If

                'determine if mfg. location is known
                Dim sPartNumber As String = ""
                Dim sManufacturingLocation As String = ""

                ' Configured hardware reads its part number from the "Component Parts" group, and
                ' by-part-number items read it from the "Part" group. A missing group, question or
                ' value leaves the part number empty.
                If bIsStandAloneConfiguredHardwareParts Then
                    If Not SourceWindow.QuestionGroups.Item("Component Parts") Is Nothing Then
                        If Not SourceWindow.QuestionGroups.Item("Component Parts").Questions.Item("Part Number") Is Nothing Then
                            If Not SourceWindow.QuestionGroups.Item("Component Parts").Questions.Item("Part Number").CurrentStringValue Is Nothing Then
                                sPartNumber = SourceWindow.QuestionGroups.Item("Component Parts").Questions.Item("Part Number").CurrentStringValue.ToString
                            End If
                        End If
                    End If
                Else
                    If Not SourceWindow.QuestionGroups.Item("Part") Is Nothing Then
                        If Not SourceWindow.QuestionGroups.Item("Part").Questions.Item("Part Number") Is Nothing Then
                            If Not SourceWindow.QuestionGroups.Item("Part").Questions.Item("Part Number").CurrentStringValue Is Nothing Then
                                sPartNumber = SourceWindow.QuestionGroups.Item("Part").Questions.Item("Part Number").CurrentStringValue.ToString
                            End If
                        End If
                    End If
                End If

                ' The default-location lookup is skipped for an empty part number.
                If sPartNumber <> "" Then
                    sManufacturingLocation = GetPartDefaultManufacturingLocation(SourceWindow.ParentCommon, SourceWindow, sPartNumber)
                End If

                ' A result of "" or "Unknown" leaves the answer list untouched. Any other result
                ' hides all answers and then shows only the matching one, so users can pick only
                ' the part's default location.
                If Not sManufacturingLocation = "" And Not sManufacturingLocation = "Unknown" Then
                    oInternalGroup.Questions.Item("Manufacturing Location").HideAllAnswers()
                    oInternalGroup.Questions.Item("Manufacturing Location").Answers.SetVisible(True, sManufacturingLocation)
                End If

            End If
        End If

        ' The sales-order block runs for internal users on items that are not a BOM run, or that
        ' are other items. Items with the bIsVistaLuxeAL flag are excluded.
        If bIsInternal And (Not bIsRunBOM Or bIsOtherMilenixItem) And Not bIsVistaLuxeAL Then
            Dim sSalesOrderNumber As String = ""
            If Not oInternalGroup.Questions.Item("MacPac Sales Order Number") Is Nothing Then
                oInternalGroup.Questions.Item("MacPac Sales Order Number").Visible = True
                If Not oInternalGroup.Questions.Item("MacPac Sales Order Number").CurrentStringValue Is Nothing Then
                    sSalesOrderNumber = oInternalGroup.Questions.Item("MacPac Sales Order Number").CurrentStringValue.ToString
                End If
            End If

            Dim sSalesOrderLineNumber As String = ""
            If Not oInternalGroup.Questions.Item("MacPac Sales Order Line Number") Is Nothing Then
                oInternalGroup.Questions.Item("MacPac Sales Order Line Number").Visible = True
                If Not oInternalGroup.Questions.Item("MacPac Sales Order Line Number").CurrentStringValue Is Nothing Then
                    sSalesOrderLineNumber = oInternalGroup.Questions.Item("MacPac Sales Order Line Number").CurrentStringValue.ToString
                End If
            End If

            ' A lookup needs both the order and line numbers and a property bag; otherwise the
            ' result stays empty. The result is cached per window as a three-item list: order,
            ' line, result. Example: cached ["1001","2","P|D"] with the same numbers reuses "P|D"
            ' without a lookup. Changing the line to "3" triggers a fresh lookup and refills the
            ' list.
            Dim sMacPacInfo As String = ""
            If sSalesOrderNumber <> "" And sSalesOrderLineNumber <> "" Then
                If SourceWindow.PropertyBag IsNot Nothing Then
                    If SourceWindow.PropertyBag.ContainsKey("MacPacInfo::" & SourceWindow.ID.ToString) Then
                        Dim aInfo As List(Of String) = SourceWindow.PropertyBag.Item("MacPacInfo::" & SourceWindow.ID.ToString)
                        'Decided to use a safety net of 3 to express SO and SOL to run the SObyPass
                        'Otherwise it will resume the original LookupMacPacSOInfo
                        If aInfo.Count = 3 AndAlso aInfo(0) = sSalesOrderNumber AndAlso aInfo(1) = sSalesOrderLineNumber Then
                            sMacPacInfo = SourceWindow.PropertyBag.Item("MacPacInfo::" & SourceWindow.ID.ToString)(2)
                        Else
                            sMacPacInfo = LookupMacPacSOInfo(SourceWindow, sSalesOrderNumber, sSalesOrderLineNumber)
                            ' Clear and AddRange change the stored list itself, so the cached
                            ' entry is replaced without adding the key again.
                            SourceWindow.PropertyBag.Item("MacPacInfo::" & SourceWindow.ID.ToString).Clear()
                            SourceWindow.PropertyBag.Item("MacPacInfo::" & SourceWindow.ID.ToString).AddRange({sSalesOrderNumber, sSalesOrderLineNumber, sMacPacInfo})
                        End If
                    Else
                        sMacPacInfo = LookupMacPacSOInfo(SourceWindow, sSalesOrderNumber, sSalesOrderLineNumber)
                        AddToPropertyBag(SourceWindow.PropertyBag, "MacPacInfo::" & SourceWindow.ID.ToString, New List(Of String)({sSalesOrderNumber, sSalesOrderLineNumber, sMacPacInfo}))
                    End If
                End If
            End If
            ' The result is split on "|" into part number, description, maintenance date/time and
            ' user. Each field is filled, trimmed, shown and locked only when the array reaches
            ' past it, so a result with no "|" fills nothing. "P|D" fills only the part number.
            ' "P|D|T|U" fills all four. Five or more pieces fill the first three but not the user,
            ' which needs UBound exactly 3.
            If sMacPacInfo <> "" Then
                Dim sMacPacInfoArray() As String = Split(sMacPacInfo, "|")
                If UBound(sMacPacInfoArray) > 0 Then
                    If Not oInternalGroup.Questions.Item("MacPac Part Number") Is Nothing Then
                        oInternalGroup.Questions.Item("MacPac Part Number").CurrentStringValue = Trim(sMacPacInfoArray(0))
                        oInternalGroup.Questions.Item("MacPac Part Number").Visible = True
                        oInternalGroup.Questions.Item("MacPac Part Number").Locked = True
                    End If
                End If
                If UBound(sMacPacInfoArray) > 1 Then
                    If Not oInternalGroup.Questions.Item("MacPac Description") Is Nothing Then
                        oInternalGroup.Questions.Item("MacPac Description").CurrentStringValue = Trim(sMacPacInfoArray(1))
                        oInternalGroup.Questions.Item("MacPac Description").Visible = True
                        oInternalGroup.Questions.Item("MacPac Description").Locked = True
                    End If
                End If
                If UBound(sMacPacInfoArray) > 2 Then
                    If Not oInternalGroup.Questions.Item("MacPac Maintenance Date and Time") Is Nothing Then
                        oInternalGroup.Questions.Item("MacPac Maintenance Date and Time").CurrentStringValue = Trim(sMacPacInfoArray(2))
                        oInternalGroup.Questions.Item("MacPac Maintenance Date and Time").Visible = True
                        oInternalGroup.Questions.Item("MacPac Maintenance Date and Time").Locked = True
                    End If
                End If
                If UBound(sMacPacInfoArray) = 3 Then
                    If Not oInternalGroup.Questions.Item("MacPac Maintenance User") Is Nothing Then
                        oInternalGroup.Questions.Item("MacPac Maintenance User").CurrentStringValue = Trim(sMacPacInfoArray(3))
                        oInternalGroup.Questions.Item("MacPac Maintenance User").Visible = True
                        oInternalGroup.Questions.Item("MacPac Maintenance User").Locked = True
                    End If
                End If
            End If
        End If

        'ReynaPro 220 start
        If bIsInternal AndAlso (bIsVistaLuxeAL OrElse bIsVistaLuxeAL2) Then
            If Not oInternalGroup.Questions.Item("ReynaPro Quotation Number") Is Nothing Then
                oInternalGroup.Questions.Item("ReynaPro Quotation Number").Visible = True
            End If

            If Not oInternalGroup.Questions.Item("ReynaPro Position") Is Nothing Then
                oInternalGroup.Questions.Item("ReynaPro Position").Visible = True
            End If

            If Not oInternalGroup.Questions.Item("ReynaPro Field") Is Nothing Then
                oInternalGroup.Questions.Item("ReynaPro Field").Visible = True
            End If

            If bIsVistaLuxeAL2 Then
                If Not oInternalGroup.Questions.Item("Glass Packaging") Is Nothing Then
                    oInternalGroup.Questions.Item("Glass Packaging").Visible = True
                End If
            Else
                If Not oInternalGroup.Questions.Item("VistaLuxe Collection AL Price") Is Nothing Then
                    oInternalGroup.Questions.Item("VistaLuxe Collection AL Price").Visible = True
                End If
            End If
        End If
        'ReynaPro 220 end


    End Sub


End Class
