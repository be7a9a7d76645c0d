' Decides which hardware-accessory questions and answers are offered for a window or door. Each
' Filter_ method reads the unit's current back-end answers and CC_ product flags through
' CSSharedFunctions, then switches its question, or single answers of it, on or off. Most of the
' methods then hand the question to ValidateCurrentQuestion, and several first pass a list of
' internal answers to ValidateInternalAnswers. The methods share no state: each takes its question
' ByRef and returns at once when it is Nothing. None of them resets visibility at the start, so a
' question keeps its earlier visibility unless a rule here changes it, and within a method the
' order of the If blocks decides which rule wins.
Imports System.Data.SqlClient
Imports WeltaRia
Imports ZALDETIA.xmlDepot

Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Valid starts True and every rule below can only clear it, so the rules are independent of
    ''' each other. When Valid ends False the whole question is hidden. When it stays True, the
    ''' question's visibility is left as it was, and at most its No answer is hidden.
    ''' </summary>
    Private Sub Filter_CrankCoverandHandle(ByVal SourceWindow As AWindow, ByRef CrankCoverandHandle As Question)
        If CrankCoverandHandle Is Nothing Then Exit Sub

        Dim IsVinyl As Boolean
        Dim IsAwning As Boolean
        Dim IsCasement As Boolean
        Dim IsCasementBow As Boolean
        Dim IsCasementBay As Boolean
        Dim IsUltra As Boolean
        Dim IsFrenchCasement As Boolean
        Dim IsVistaLuxe As Boolean
        Dim IsVistaLuxeAL As Boolean
        Dim IsVivante As Boolean

        Dim unitType As String
        Dim unitModel As String
        Dim CrankCoverandHandleResponse As String
        Dim HandleType As String
        Dim CustLockResponse As String

        Dim WindowType As WindowTypes


        Dim Valid As Boolean = True

        IsCasement = CSSharedFunctions.CC_IsCasement(SourceWindow)
        IsCasementBow = CSSharedFunctions.CC_IsCasementBow(SourceWindow)
        IsCasementBay = CSSharedFunctions.CC_IsCasementBay(SourceWindow)
        IsFrenchCasement = CSSharedFunctions.CC_IsFrenchCasement(SourceWindow)
        IsAwning = CSSharedFunctions.CC_IsAwning(SourceWindow)
        IsVinyl = CSSharedFunctions.CC_IsVinyl(SourceWindow)
        IsVistaLuxe = CSSharedFunctions.CC_IsVistaLuxe(SourceWindow)
        IsVistaLuxeAL = CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow)
        IsVivante = CSSharedFunctions.CC_IsVivante(SourceWindow)

        unitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, VSACommon.VSA_GroupName_Unit, VSACommon.VSA_QuestionName_UnitType)
        unitModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, VSACommon.VSA_GroupName_Unit, VSACommon.VSA_QuestionName_UnitModel)
        ' This value is the current back-end answer of the Window Hardware question, although it
        ' is compared below with handle-type constants. The Window Handle Type answer is read
        ' separately into HandleType.
        CrankCoverandHandleResponse = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, VSACommon.VSA_GroupName_HardwareAccessories, VSACommon.VSA_QuestionName_HA_WindowHardware)
        HandleType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, VSACommon.VSA_GroupName_HardwareAccessories, VSACommon.VSA_QuestionName_HA_WindowHandleType)
        ' The custodial lock question is looked up by its literal name rather than by a VSACommon
        ' constant, so renaming that question would leave this lookup returning a different value.
        CustLockResponse = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, VSACommon.VSA_GroupName_HardwareAccessories, "Custodial Lock")


        WindowType = SourceWindow.WindowType



        ' Either flag disqualifies the unit outright, and none of the later rules can set Valid
        ' back to True.
        If IsVivante = True Or IsVistaLuxeAL = True Then Valid = False

        'Only display if the answer is Complete Unit, Mullkit, or Frame Only
        If Not (unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_CompleteUnit Or _
                unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_MullKitComponentUnit Or _
                unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_FrameOnly) Then
            ' For example, a Sash Only casement fails this test and has the question hidden, even
            ' though it passes the casement-family test below.
            Valid = False
        End If

        'Display only if ir is casment, French, Awning, CasementBow or casemetBay
        If Not (IsCasement Or IsFrenchCasement Or IsAwning Or IsCasementBay Or IsCasementBow) Then
            ' A unit is kept only if at least one of the five casement or awning family flags is
            ' set, so sliders and other unit types fail here.
            Valid = False
        End If

        'Do not display if it is Push Out - Y
        If unitModel.Contains(VSACommon.VSA_QuestionAnswer_PushOut_Yes) Or _
           CrankCoverandHandleResponse.Contains(VSACommon.VSA_QuestionAnswer_WindowHandleType_ElectronicOperator) Then
            ' Both tests are substring matches. Any model value containing the push-out Yes text,
            ' or any hardware answer containing the electronic-operator text, clears Valid.
            Valid = False
        End If

        'BUG#21486 - Vinyl should not go thorough patches of the Window Hardware question
        If IsVinyl Then Valid = False


        'TFS#5236 - Start
        If (IsVistaLuxe = True) And ((IsCasement = True) Or (IsAwning = True)) And ((CrankCoverandHandleResponse = VSACommon.VSA_QuestionAnswer_WindowHandleType_Standard) Or (CrankCoverandHandleResponse = VSACommon.VSA_QuestionAnswer_WindowHandleType_Evo)) Then Valid = False

        'BUG#14090
        If (WindowType = WindowTypes.PassiveArchitectural) And ((IsCasement = True) Or (IsAwning = True)) Then Valid = False
        'TFS#5236 - End

        If CrankCoverandHandle IsNot Nothing Then

            ' Worked case: a non-vinyl casement Complete Unit with IsVistaLuxe set and Window
            ' Hardware answered Standard or Evo ends with Valid False. The same unit answered with
            ' any other hardware value keeps Valid True, unless its WindowType is
            ' PassiveArchitectural.
            If Valid = False Then
                ' This only hides the question. Nothing in this method sets Visible to True, so a
                ' question shown earlier stays shown when Valid is True.
                CrankCoverandHandle.Visible = Valid
            Else
                ' Substring test on the custodial-lock answer. On a match only the Window Hardware
                ' No answer is hidden, and the question itself keeps its current visibility.
                If CustLockResponse.Contains(VSACommon.VSA_QuestionAnswer_CustomLock_Yes) Then
                    CrankCoverandHandle.Answers.SetVisible(False, VSACommon.VSA_QuestionAnswer_WindowHardware_No)
                End If
            End If
        End If

        ' Validation runs whatever Valid decided, including right after the question was hidden.
        Me.ValidateCurrentQuestion(CrankCoverandHandle)

    End Sub

    ''' <summary>
    ''' This method only ever turns the question on. The first branch covers non-vinyl Sash Only
    ''' units of the casement family or any slider whose window hardware is not No Hardware. The
    ''' ElseIf branch is tried only when the first fails, and covers IsVistaLuxe casements and
    ''' awnings ordered as Complete Unit or Mull Kit whose hinging is not "S". Answers collected in
    ''' InternalAnswerList are passed with the question to ValidateInternalAnswers even when the
    ''' list is empty.
    ''' </summary>
    Private Sub Filter_ApplyHardware(ByVal SourceWindow As AWindow, ByRef ApplyHardware As Question)
        If ApplyHardware Is Nothing Then Exit Sub

        Dim InternalAnswerList As New List(Of String)

        Dim IsCasement As Boolean
        Dim IsAwning As Boolean
        Dim IsFrenchCasement As Boolean
        Dim IsCasementBow As Boolean
        Dim IsCasementBay As Boolean
        Dim IsExteriorDoor As Boolean
        Dim IsOnDevS As Boolean
        Dim IsAllStat As Boolean
        Dim IsCompHardwareBackOrder As Boolean

        Dim IsVinyl As Boolean

        Dim unitType As String
        Dim hinging As String
        Dim crankCover As String
        Dim windowHandle As String

        Dim vintage As String
        Dim unitModel As String

        Dim IsSingleSlider As Boolean
        Dim IsDoubleSlider As Boolean
        Dim IsTripleSlider As Boolean
        Dim IsQuadSlider As Boolean

        unitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, VSACommon.VSA_GroupName_Unit, VSACommon.VSA_QuestionName_UnitType)
        hinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, VSACommon.VSA_GroupName_Unit, VSACommon.VSA_QuestionName_UnitHinging)
        ' This reads the Window Hardware answer, which is compared below with the No Hardware
        ' handle-type constant.
        windowHandle = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, VSACommon.VSA_GroupName_HardwareAccessories, VSACommon.VSA_QuestionName_HA_WindowHardware)

        IsVinyl = CSSharedFunctions.CC_IsVinyl(SourceWindow)
        IsCasement = CSSharedFunctions.CC_IsCasement(SourceWindow)
        IsFrenchCasement = CSSharedFunctions.CC_IsFrenchCasement(SourceWindow)
        IsAwning = CSSharedFunctions.CC_IsAwning(SourceWindow)
        IsCasementBow = CSSharedFunctions.CC_IsCasementBow(SourceWindow)
        IsCasementBay = CSSharedFunctions.CC_IsCasementBay(SourceWindow)
        IsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
        IsAllStat = CSSharedFunctions.CC_IsAllStat(SourceWindow)
        IsOnDevS = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
        IsCompHardwareBackOrder = CSSharedFunctions.CC_IsAuthComponentBackOrder(SourceWindow)
        Dim IsVistaLuxe As Boolean = CSSharedFunctions.CC_IsVistaLuxe(SourceWindow)

        IsSingleSlider = CSSharedFunctions.CC_IsSingleSliding(SourceWindow)
        IsDoubleSlider = CSSharedFunctions.CC_IsDoubleSliding(SourceWindow)
        IsTripleSlider = CSSharedFunctions.CC_IsTripleSliding(SourceWindow)
        IsQuadSlider = CSSharedFunctions.CC_IsQuadSliding(SourceWindow)

        vintage = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, VSACommon.VSA_GroupName_Unit, VSACommon.VSA_QuestionName_UnitVintage)
        unitModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, VSACommon.VSA_GroupName_Unit, VSACommon.VSA_QuestionName_UnitModel)


        'All windows should answered Yes
        If IsVinyl = False _
        And unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_SashOnly _
        And windowHandle <> VSACommon.VSA_QuestionAnswer_WindowHandleType_NoHardware _
        And (IsCasement Or IsFrenchCasement Or IsAwning Or IsCasementBow Or IsCasementBay _
             Or IsSingleSlider Or IsDoubleSlider Or IsTripleSlider Or IsQuadSlider) Then 'When selected no hardware in window handle type in previous question

            ' The Nothing check lets this step run on a question that does not list the component
            ' back-order answer.
            ApplyHardware.Visible = True

            If Not ApplyHardware.Answers(VSACommon.VSA_QuestionAnswer_ComponentBackOrder) Is Nothing Then
                ApplyHardware.Answers(VSACommon.VSA_QuestionAnswer_ComponentBackOrder).Visible = False
            End If

            'TFS#5307
            If Not (IsSingleSlider Or IsDoubleSlider Or IsTripleSlider Or IsQuadSlider) Then
                ' Sliders add no internal answer. A double-slider sash leaves the list empty,
                ' while a casement sash adds the Apply Hardware Yes answer.
                InternalAnswerList.Add(VSACommon.VSA_QuestionAnswer_ApplyHardware_Yes)
            End If

            'TFS#11412
            If unitModel = VSACommon.VSA_QuestionAnswer_PushOut_Yes And vintage = VSACommon.VSA_QuestionAnswer_Vintage_Pre907 And unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_SashOnly Then
                ' The model test is exact equality, not the substring test used in
                ' Filter_CrankCoverandHandle. A push-out, pre-907 sash keeps the question visible
                ' with Yes hidden, while Yes may still be in InternalAnswerList from the step
                ' above.
                If Not ApplyHardware.Answers(VSACommon.VSA_QuestionAnswer_ApplyHardware_Yes) Is Nothing Then
                    ApplyHardware.Answers(VSACommon.VSA_QuestionAnswer_ApplyHardware_Yes).Visible = False
                End If
            End If
            'end TFS#11412

        ElseIf IsVistaLuxe = True And (IsCasement = True Or IsAwning = True) Then
            'TFS#5235 - Start
            If (unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_CompleteUnit Or _
                unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_MullKitComponentUnit) _
                And (hinging <> "S") Then
                ' Only hinging "S" excludes the unit; any other hinging value passes.
                ApplyHardware.Visible = True
                If Not ApplyHardware.Answers(VSACommon.VSA_QuestionAnswer_ApplyHardware_No) Is Nothing Then
                    ' Hiding No means these units cannot pick No, while the question stays
                    ' visible.
                    ApplyHardware.Answers(VSACommon.VSA_QuestionAnswer_ApplyHardware_No).Visible = False
                End If

                'TFS#5235 - Add Component Back-Order to internal list
                If Not ApplyHardware.Answers(VSACommon.VSA_QuestionAnswer_ComponentBackOrder) Is Nothing Then
                    ' Back-order is listed as an internal answer only if the question offers it,
                    ' using the same Nothing test as the hiding step in the first branch.
                    InternalAnswerList.Add(VSACommon.VSA_QuestionAnswer_ComponentBackOrder)
                End If
                'TFS#5235 - End
            End If

        End If

        ' This runs after both branches, even when neither matched and the list is empty.
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, ApplyHardware, InternalAnswerList)

        ' This overload receives SourceWindow, unlike the single-argument form used by the
        ' lock-height filters.
        ValidateCurrentQuestion(ApplyHardware, SourceWindow)
    End Sub

    ''' <summary>
    ''' Inside the unit-type block each door family can switch the question on. A later rule hides
    ''' it for corner sections, IsVivante units and electronic hardware, and the pivot-door rule
    ''' after that can switch it on again. It then lists internal answers for CC_Is54Internal units.
    ''' When QA translation cases 33 or 62 are allowed, it copies a height chosen from the 54 Lock
    ''' or Handle Location answer into CurrentAnswer.
    ''' </summary>
    Private Sub Filter_LockHeight(ByVal SourceWindow As AWindow, ByRef LockHeight As Question)
        If LockHeight Is Nothing Then Exit Sub

        Dim IsStorm As Boolean
        Dim IsExteriorDoor As Boolean
        Dim IsFrenchHinged As Boolean
        Dim IsOnDevS As Boolean
        Dim IsAllStat As Boolean

        Dim unitType As String
        Dim unitModel As String

        Dim IsVinyl As Boolean
        Dim IsSlidingDoor As Boolean
        Dim IsMultiSlide As Boolean
        Dim IsPivotDoor As Boolean
        Dim IsInternal As Boolean
        Dim IsCornerSection As Boolean
        Dim IsLiftandSlide As Boolean
        'TFS#5286 Add use selects the Middle lock INTL option to avoid validation error
        Dim InternalAnswerList As New List(Of String)
        Dim doorHardwareResponse As String
        Dim doorHandleLoc As String
        Dim UnitSubType As String
        Dim WinQOwner As WeltaRia.QuestionGroup
        Dim QWinScreenType As WeltaRia.Question

        Dim WinCanPrj As WeltaRia.QuestionGroup
        Dim QCushionRemovalOption As WeltaRia.Question

        'Begin QA translate
        Dim ItemArray As Array
        'Hardware-Accessories SubType
        Dim WinQOwnerHA As WeltaRia.QuestionGroup
        Dim QWinScreenType54Lock As WeltaRia.Question
        Dim QWinScreenTypeHL As WeltaRia.Question
        'End QA translate

        Dim IsVistaLuxeAL As Boolean
        Dim IsVivante As Boolean

        unitModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, VSACommon.VSA_GroupName_Unit, VSACommon.VSA_QuestionName_UnitModel)
        unitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, VSACommon.VSA_GroupName_Unit, VSACommon.VSA_QuestionName_UnitType)
        doorHardwareResponse = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, VSACommon.VSA_GroupName_HardwareAccessories, VSACommon.VSA_QuestionName_HA_DoorHardware)
        doorHandleLoc = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, VSACommon.VSA_GroupName_HardwareAccessories, VSACommon.VSA_QuestionName_HA_DoorHandleType)
        UnitSubType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, VSACommon.VSA_GroupName_Unit, VSACommon.VSA_QuestionName_UnitSubType)

        IsOnDevS = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
        IsVinyl = CSSharedFunctions.CC_IsVinyl(SourceWindow)
        IsFrenchHinged = CSSharedFunctions.CC_IsFrenchHinged(SourceWindow)
        IsSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
        IsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
        IsMultiSlide = CSSharedFunctions.CC_IsMultiSlide(SourceWindow)
        IsPivotDoor = CSSharedFunctions.CC_IsPivotDoor(SourceWindow)
        IsInternal = CSSharedFunctions.CC_IsInternal(SourceWindow)
        IsCornerSection = CSSharedFunctions.CC_IsCornerSection(SourceWindow)
        IsLiftandSlide = CSSharedFunctions.CC_IsLiftandSlide(SourceWindow)
        IsVistaLuxeAL = CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow)
        IsVivante = CSSharedFunctions.CC_IsVivante(SourceWindow)
        IsAllStat = CSSharedFunctions.CC_IsAllStat(SourceWindow)

        ' IsVistaLuxeAL units leave here before any visibility change, so neither
        ' ValidateInternalAnswers nor ValidateCurrentQuestion runs for them.
        If IsVistaLuxeAL Then Exit Sub

        ' Five unit types qualify, including Sash Only and Astragal Only, and vinyl units skip
        ' every show rule in this block.
        If (unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_CompleteUnit Or unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_MullKitComponentUnit Or unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_FrameOnly Or unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_SashOnly Or unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_AstragalOnly) And IsVinyl = False Then

            If IsSlidingDoor = True Then
                ' For sliding doors, an empty hardware answer or the Viewport model keeps the
                ' question hidden, in addition to the two no-lock answers.
                If Not (doorHardwareResponse = VSACommon.VSA_QuestionAnswer_DoorHardware_NoLockNoPrep Or _
                        doorHardwareResponse = VSACommon.VSA_QuestionAnswer_DoorHardware_NoLockCustomPrep Or _
                        doorHardwareResponse = "" Or unitModel = "Viewport") Then
                    LockHeight.Visible = True
                End If
            End If

            If IsExteriorDoor = True Then
                ' Both branches exclude the same three no-lock answers, so French hinging gives
                ' the same result for this question. Unlike the sliding-door and multi-slide
                ' tests, there is no empty-answer test here.
                If IsFrenchHinged = True Then
                    If Not (doorHardwareResponse = VSACommon.VSA_QuestionAnswer_DoorHardware_NoLockNoPrep Or _
                        doorHardwareResponse = VSACommon.VSA_QuestionAnswer_DoorHardware_NoLockCustomPrep Or _
                            doorHardwareResponse = VSACommon.VSA_QuestionAnswer_DoorHardware_NoLockDisplayBoreOptions) Then
                        LockHeight.Visible = True
                    End If
                Else
                    If Not (doorHardwareResponse = VSACommon.VSA_QuestionAnswer_DoorHardware_NoLockNoPrep Or _
                        doorHardwareResponse = VSACommon.VSA_QuestionAnswer_DoorHardware_NoLockCustomPrep Or _
                        doorHardwareResponse = VSACommon.VSA_QuestionAnswer_DoorHardware_NoLockDisplayBoreOptions) Then
                        LockHeight.Visible = True
                    End If
                End If

            End If

            If IsMultiSlide = True Then
                If Not (doorHardwareResponse = VSACommon.VSA_QuestionAnswer_DoorHardware_NoLockNoPrep Or _
                        doorHardwareResponse = VSACommon.VSA_QuestionAnswer_DoorHardware_NoLockCustomPrep Or _
                        doorHardwareResponse = "") Then
                    LockHeight.Visible = True
                End If

            End If

            ' Lift-and-slide hinging comes from a named CustomString routine rather than the Unit
            ' Hinging answer, and only the test below reads it.
            Dim strHingeType As String = CSSharedFunctions.CustomString("ReturnLSUnitHinging", SourceWindow.ParentCommon, SourceWindow)

            ' And binds tighter than Or in Visual Basic, so this condition means Complete Unit, or
            ' Mull Kit, or Sash Only with UnitSubType "All". A Sash Only unit of any other subtype
            ' fails.
            If (IsLiftandSlide = True) And _
               (unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_CompleteUnit Or unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_MullKitComponentUnit Or unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_SashOnly And UnitSubType = "All") Then


                ' The question is shown only when the hinge is not "S", a door handle type has
                ' been answered and IsAllStat is clear.
                If strHingeType <> "S" Then
                    If doorHandleLoc <> "" Then
                        If IsAllStat = False Then
                            LockHeight.Visible = True
                        End If
                    End If
                End If
            End If


        End If

        'TFS#5414
        If (IsExteriorDoor And IsCornerSection) Or _
           (IsVivante) Or _
           (doorHardwareResponse.Contains("Electronic")) Then
            ' This block sits outside the unit-type block, so it also hides a question shown
            ' earlier. For example, an exterior corner-section door made visible by the
            ' exterior-door test ends hidden.
            LockHeight.Visible = False
        End If

        'Bug#15615 - Added check to validate lock heights for Pivot Door
        If IsPivotDoor = True Then
            If IsVistaLuxeAL = False Then
                ' Contains matches any hardware answer that includes the NoLock text, so no
                ' no-lock variant shows the question here. Because this runs after the hide rule
                ' above, a pivot door with electronic hardware lacking that text ends visible.
                If Not (doorHardwareResponse.Contains(VSACommon.VSA_QuestionAnswer_DoorHardware_NoLock)) Then
                    LockHeight.Visible = True

                    ' The keys are the literal texts 54" Lock Height and 16" Lock Height, since a
                    ' doubled quote inside a Visual Basic string is one quote character.
                    If Not LockHeight.Answers("54"" Lock Height") Is Nothing Then
                        LockHeight.Answers("54"" Lock Height").Visible = False
                    End If

                    If Not LockHeight.Answers("16"" Lock Height") Is Nothing Then
                        LockHeight.Answers("16"" Lock Height").Visible = False
                    End If
                End If
            End If
        End If
        'End Bug#15615

        'TFS#5286 Add validation to avoid error message for those katana doors that has automatic 54" locks
        'Change made on 08/23/12
        If (CSSharedFunctions.CC_Is54Internal(SourceWindow)) And _
           (IsLiftandSlide = False) Then
            ' Both heights are listed for CC_Is54Internal units except lift-and-slide ones. For
            ' those units, the 16-inch height can still be chosen from the handle location below.
            InternalAnswerList.Add(VSACommon.VSA_QuestionAnswer_LockHeight_Inch54)
            InternalAnswerList.Add(VSACommon.VSA_QuestionAnswer_LockHeight_Inch16)
        End If


        'Begin QA translate change set - VSA_HA_54Lock - BZ#33
        If CSSharedFunctions.QATranslate_IsTranslateAllowed(SourceWindow, 33) = True Then

            ' Case 33: a 54 Lock answer equal to the Window Hardware Yes constant selects the
            ' 54-inch height, and No selects Standard. Any other answer, or no current answer,
            ' leaves LockHeight unchanged.
            WinQOwnerHA = SourceWindow.QuestionGroups(VSACommon.VSA_GroupName_HardwareAccessories)
            If Not WinQOwnerHA Is Nothing Then
                QWinScreenType54Lock = WinQOwnerHA.Questions(VSACommon.VSA_QuestionName_HA_54Lock)
                If Not QWinScreenType54Lock Is Nothing Then
                    If Not QWinScreenType54Lock.CurrentAnswer Is Nothing Then
                        If QWinScreenType54Lock.CurrentAnswerBackendName = VSACommon.VSA_QuestionAnswer_WindowHardware_Yes Then
                            If Not LockHeight.Answers(VSACommon.VSA_QuestionAnswer_LockHeight_Inch54) Is Nothing Then
                                LockHeight.CurrentAnswer = LockHeight.Answers(VSACommon.VSA_QuestionAnswer_LockHeight_Inch54)
                                ' The copied answer is recorded as answered by the user, whether
                                ' or not LockHeight is visible at this point.
                                LockHeight.AnsweredBy = AnsweredBy.User
                            End If
                        ElseIf QWinScreenType54Lock.CurrentAnswerBackendName = VSACommon.VSA_QuestionAnswer_WindowHardware_No Then
                            If Not LockHeight.Answers(VSACommon.VSA_QuestionAnswer_LockHeight_Standard) Is Nothing Then
                                LockHeight.CurrentAnswer = LockHeight.Answers(VSACommon.VSA_QuestionAnswer_LockHeight_Standard)
                                LockHeight.AnsweredBy = AnsweredBy.User
                            End If
                        End If
                    End If
                End If
            End If
        End If

        If CSSharedFunctions.QATranslate_IsTranslateAllowed(SourceWindow, 62) = True Then

            ' Case 62 applies to lift-and-slide units only. A handle location of 39-1/2, 28-1/2 or
            ' 16 selects the lock height of the same figure, and any other location changes
            ' nothing.
            If IsLiftandSlide And IsVistaLuxeAL = False Then
                WinQOwnerHA = SourceWindow.QuestionGroups(VSACommon.VSA_GroupName_HardwareAccessories)
                If Not WinQOwnerHA Is Nothing Then
                    QWinScreenTypeHL = WinQOwnerHA.Questions(VSACommon.VSA_QuestionName_HA_HandleLocation)
                    If Not QWinScreenTypeHL Is Nothing Then
                        If Not QWinScreenTypeHL.CurrentAnswer Is Nothing Then
                            If QWinScreenTypeHL.CurrentAnswerBackendName = VSACommon.VSA_QuestionAnswer_HandleLocation_39_1_2 Then
                                If Not LockHeight.Answers(VSACommon.VSA_QuestionAnswer_LockHeight_39_1_2) Is Nothing Then
                                    LockHeight.CurrentAnswer = LockHeight.Answers(VSACommon.VSA_QuestionAnswer_LockHeight_39_1_2)
                                    LockHeight.AnsweredBy = AnsweredBy.User
                                End If
                            ElseIf QWinScreenTypeHL.CurrentAnswerBackendName = VSACommon.VSA_QuestionAnswer_HandleLocation_28_1_2 Then
                                If Not LockHeight.Answers(VSACommon.VSA_QuestionAnswer_LockHeight_28_1_2) Is Nothing Then
                                    LockHeight.CurrentAnswer = LockHeight.Answers(VSACommon.VSA_QuestionAnswer_LockHeight_28_1_2)
                                    LockHeight.AnsweredBy = AnsweredBy.User
                                End If
                            ElseIf QWinScreenTypeHL.CurrentAnswerBackendName = VSACommon.VSA_QuestionAnswer_HandleLocation_16 Then
                                If Not LockHeight.Answers(VSACommon.VSA_QuestionAnswer_LockHeight_Inch16) Is Nothing Then
                                    LockHeight.CurrentAnswer = LockHeight.Answers(VSACommon.VSA_QuestionAnswer_LockHeight_Inch16)
                                    LockHeight.AnsweredBy = AnsweredBy.User
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If


        'End QA translate

        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, LockHeight, InternalAnswerList)

        ' This runs after ValidateInternalAnswers has received the list, using the single-argument
        ' form.
        ValidateCurrentQuestion(LockHeight)
    End Sub


    ''' <summary>
    ''' This method mirrors Filter_LockHeight's unit-type and door-family rules for the 54-inch lock
    ''' question. One difference is that a French-hinged exterior door shows it only when the door
    ''' hardware answer contains the flush-bolt text. The other is that it has no pivot,
    ''' lift-and-slide or QA translation steps, and its internal answer is the Window Hardware Yes
    ''' constant.
    ''' </summary>
    Private Sub Filter_LockHeight54(ByVal SourceWindow As AWindow, ByRef LockHeight54 As Question)
        If LockHeight54 Is Nothing Then Exit Sub

        Dim IsStorm As Boolean
        Dim IsExteriorDoor As Boolean
        Dim IsFrenchHinged As Boolean
        Dim IsOnDevS As Boolean

        Dim unitType As String
        Dim unitModel As String

        Dim IsVinyl As Boolean
        Dim IsSlidingDoor As Boolean
        Dim IsMultiSlide As Boolean
        Dim IsInternal As Boolean
        Dim IsCornerSection As Boolean
        Dim InternalAnswerList As New List(Of String)


        Dim IsVistaLuxeAL As Boolean
        Dim IsVivante As Boolean

        Dim doorHardwareResponse As String

        unitModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, VSACommon.VSA_GroupName_Unit, VSACommon.VSA_QuestionName_UnitModel)
        unitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, VSACommon.VSA_GroupName_Unit, VSACommon.VSA_QuestionName_UnitType)

        doorHardwareResponse = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, VSACommon.VSA_GroupName_HardwareAccessories, VSACommon.VSA_QuestionName_HA_DoorHardware)

        IsOnDevS = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
        IsVinyl = CSSharedFunctions.CC_IsVinyl(SourceWindow)
        IsFrenchHinged = CSSharedFunctions.CC_IsFrenchHinged(SourceWindow)
        IsSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
        IsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
        IsMultiSlide = CSSharedFunctions.CC_IsMultiSlide(SourceWindow)
        IsInternal = CSSharedFunctions.CC_IsInternal(SourceWindow)
        IsCornerSection = CSSharedFunctions.CC_IsCornerSection(SourceWindow)
        IsVistaLuxeAL = CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow)
        IsVivante = CSSharedFunctions.CC_IsVivante(SourceWindow)

        'This is used in Hardware Accessories question - 82 - OE#2905
        If IsVistaLuxeAL Then Exit Sub

        If (unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_CompleteUnit Or unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_MullKitComponentUnit Or unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_FrameOnly Or unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_SashOnly Or unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_AstragalOnly) And IsVinyl = False Then

            If IsSlidingDoor = True Then
                If Not (doorHardwareResponse = VSACommon.VSA_QuestionAnswer_DoorHardware_NoLockNoPrep Or doorHardwareResponse = VSACommon.VSA_QuestionAnswer_DoorHardware_NoLockCustomPrep Or doorHardwareResponse = "" Or unitModel = "Viewport") Then
                    LockHeight54.Visible = True
                End If
            End If

            If IsExteriorDoor = True Then
                If IsFrenchHinged = True Then
                    ' This is a substring test: any hardware answer containing the flush-bolt text
                    ' qualifies, and the no-lock exclusions used for other exterior doors are not
                    ' checked here.
                    If doorHardwareResponse.Contains(VSACommon.VSA_QuestionAnswer_DoorHardware_FlushBolt) Then
                        LockHeight54.Visible = True
                    End If
                Else
                    If Not (doorHardwareResponse = VSACommon.VSA_QuestionAnswer_DoorHardware_NoLockNoPrep Or doorHardwareResponse = VSACommon.VSA_QuestionAnswer_DoorHardware_NoLockCustomPrep Or doorHardwareResponse = VSACommon.VSA_QuestionAnswer_DoorHardware_NoLockDisplayBoreOptions) Then
                        LockHeight54.Visible = True
                    End If
                End If

            End If

            If IsMultiSlide = True Then
                If Not (doorHardwareResponse = VSACommon.VSA_QuestionAnswer_DoorHardware_NoLockNoPrep Or doorHardwareResponse = VSACommon.VSA_QuestionAnswer_DoorHardware_NoLockCustomPrep Or doorHardwareResponse = "") Then
                    LockHeight54.Visible = True
                End If

            End If
        End If

        ' This runs after every show rule, so corner-section exterior doors, IsVivante units and
        ' hardware containing "Electronic" always end hidden.
        If (IsExteriorDoor = True And IsCornerSection = True) Or (IsVivante = True) Or (doorHardwareResponse.Contains("Electronic")) Then
            LockHeight54.Visible = False
        End If

        'TFS#5286 Add validation to avoid error message for those katana doors that has automatic 54" locks
        'Change made on 08/23/12
        If (CSSharedFunctions.CC_Is54Internal(SourceWindow)) Then
            ' The internal answer here is the Window Hardware Yes constant rather than a
            ' lock-height constant.
            InternalAnswerList.Add(VSACommon.VSA_QuestionAnswer_WindowHardware_Yes)
        End If
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, LockHeight54, InternalAnswerList)

        ValidateCurrentQuestion(LockHeight54)
    End Sub

    ''' <summary>
    ''' Three exclusive branches choose the backset answers: point-lock hardware, bored exterior or
    ''' folding units, and bored pivot doors. A unit matching none of them keeps its current
    ''' visibility. Inside the first branch, later narrowing steps replace earlier ones, and
    ''' electronic hardware hides the question whichever branch ran.
    ''' </summary>
    Private Sub Filter_Backset(ByVal SourceWindow As AWindow, ByRef Backset As Question)
        If Backset Is Nothing Then Exit Sub

        Dim IsExteriorDoor As Boolean

        'BUG#16372 - French hinged question
        Dim IsFrenchHinged As Boolean
        Dim IsFoldingDoorOrWindow As Boolean
        Dim IsPivotDoor As Boolean
        Dim hardwareBackset As String

        Dim unitType As String

        'BUG#12668
        Dim doorHardwareResponse As String
        Dim boring As String
        Dim IsUltra As Boolean
        Dim IsFSCExteriorDoor As Boolean

        Dim hinging As String
        Dim IsOnDevS As Boolean
        Dim IsUnder338Stile As Boolean
        Dim IsUnder5Stile As Boolean

        'duplicate window options
        Dim fcSOInfo As Boolean
        Dim pivotSOInfo As Boolean

        Dim IsVistaLuxeAL As Boolean

        unitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, VSACommon.VSA_GroupName_Unit, VSACommon.VSA_QuestionName_UnitType)
        doorHardwareResponse = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, VSACommon.VSA_GroupName_HardwareAccessories, VSACommon.VSA_QuestionName_HA_DoorHardware)
        ' Boring is read by its literal question name, and its answer is matched by substring
        ' against the one-hole and two-hole bore options.
        boring = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, VSACommon.VSA_GroupName_HardwareAccessories, "Boring")
        hinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, VSACommon.VSA_GroupName_Unit, VSACommon.VSA_QuestionName_UnitHinging)

        IsUltra = CSSharedFunctions.CC_IsUltra(SourceWindow)
        IsOnDevS = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
        IsUnder338Stile = CSSharedFunctions.CC_IsUnder338Stile(SourceWindow)
        IsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
        IsFSCExteriorDoor = CSSharedFunctions.CC_IsFSCExteriorDoor(SourceWindow)
        IsFoldingDoorOrWindow = CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)
        IsUnder5Stile = CSSharedFunctions.CC_IsUnder5Stile(SourceWindow)
        IsPivotDoor = CSSharedFunctions.CC_IsPivotDoor(SourceWindow)
        IsVistaLuxeAL = CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow)

        'duplicate window options
        fcSOInfo = False
        ' Both flags are reset before the helper call. pivotSOInfo, as the helper leaves it,
        ' excludes folding units from the first branch.
        pivotSOInfo = False

        GetFoldingDoorWindowSashOnlyInfo_DoorHardware(SourceWindow, fcSOInfo, pivotSOInfo)

        ' This branch needs Complete Unit, Mull Kit or Sash Only. It also needs an exterior door
        ' not hinged SDLT, a folding unit without pivotSOInfo, or a non-AL pivot door. Finally,
        ' the hardware must contain Multi-Point or the single-point text.
        If (unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_CompleteUnit Or unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_MullKitComponentUnit Or unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_SashOnly) And ((IsExteriorDoor = True And hinging <> VSACommon.VSA_QuestionAnswer_UnitHinging_SDLT) Or (IsFoldingDoorOrWindow = True And pivotSOInfo = False) Or (IsPivotDoor = True And IsVistaLuxeAL = False)) And (doorHardwareResponse.Contains("Multi-Point") Or doorHardwareResponse.Contains(VSACommon.VSA_QuestionAnswer_DoorHardware_SinglePoint)) Then
            Backset.Visible = True
            ' Point-lock hardware drops the 2-3/8 and 2-3/4 answers and leaves every other answer
            ' as it was.
            Backset.Answers(VSACommon.VSA_QuestionAnswer_Backset_2_3_8).Visible = False
            Backset.Answers(VSACommon.VSA_QuestionAnswer_Backset_2_3_4).Visible = False

            'newly added for BUG#12668
            'If window was UNDER 338 then set the ONLY option of 35mm
            If IsUnder338Stile = True Then
                ' HideAllAnswers followed by one Visible leaves 35 as the only choice.
                Backset.HideAllAnswers()
                Backset.Answers(VSACommon.VSA_QuestionAnswer_Backset_35).Visible = True
            End If

            'Newly added to default to 45mm for French Hinged
            'BUG#12668 - Software should default to 45mm for French Hinged
            If IsUltra = True And IsFSCExteriorDoor = True Then
                ' This runs after the stile check, so a unit that is both under the 338 stile and
                ' an Ultra FSC exterior door ends with only 45 offered.
                Backset.HideAllAnswers()
                Backset.Answers(VSACommon.VSA_QuestionAnswer_Backset_45).Visible = True

            End If

            'BUG#15524

            If IsPivotDoor = True And IsVistaLuxeAL = False Then
                ' This is the last narrowing step: a non-AL pivot door ends with exactly 45 and
                ' 60, replacing any 35-only or 45-only result above.
                Backset.HideAllAnswers()
                Backset.Answers(VSACommon.VSA_QuestionAnswer_Backset_45).Visible = True
                Backset.Answers(VSACommon.VSA_QuestionAnswer_Backset_60).Visible = True
            End If


        ElseIf (unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_CompleteUnit Or unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_MullKitComponentUnit Or unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_SashOnly) And (IsExteriorDoor = True Or IsFoldingDoorOrWindow = True) And (boring.Contains(VSACommon.VSA_QuestionAnswer_BoreOption_Bore1Hole) Or boring.Contains(VSACommon.VSA_QuestionAnswer_BoreOption_Bore2Holes)) Then
            ' This branch is reached only when the point-lock branch failed, so bore options count
            ' only for units without multi-point or single-point hardware.
            Backset.Visible = True
            Backset.HideAllAnswers()
            Backset.Answers(VSACommon.VSA_QuestionAnswer_Backset_2_3_8).Visible = True
            Backset.Answers(VSACommon.VSA_QuestionAnswer_Backset_2_3_4).Visible = True

            If IsUnder5Stile = True Then
                ' Example: an under-5 stile exterior door bored with one hole is left with 2-3/8
                ' as its only backset.
                Backset.Answers(VSACommon.VSA_QuestionAnswer_Backset_2_3_4).Visible = False
            End If

            'BUG#15524
        ElseIf (unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_CompleteUnit Or unitType = VSACommon.VSA_QuestionAnswer_SubUnitType_SashOnly) And IsPivotDoor = True And IsVistaLuxeAL = False And (boring.Contains(VSACommon.VSA_QuestionAnswer_BoreOption_Bore1Hole) Or boring.Contains(VSACommon.VSA_QuestionAnswer_BoreOption_Bore2Holes)) Then
            ' This is tried only when the branch above failed, so a pivot door that also counts as
            ' exterior or folding takes that branch instead. This branch also excludes Mull Kit
            ' units.
            Backset.Visible = True
            Backset.HideAllAnswers()
            Backset.Answers(VSACommon.VSA_QuestionAnswer_Backset_2_3_8).Visible = True
        End If


        If doorHardwareResponse.Contains("Electronic") Then
            ' This check comes last, so electronic hardware hides the question whichever branch
            ' made it visible.
            Backset.Visible = False
        End If

        ' Validation runs even when no branch matched and the question kept its earlier state.
        ValidateCurrentQuestion(Backset, SourceWindow)
    End Sub
End Class
