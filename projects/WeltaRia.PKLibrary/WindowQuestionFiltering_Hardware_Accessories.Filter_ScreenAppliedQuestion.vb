' Decides which screen, storm-window and custom combination glass questions are shown for a
' window, and which of their answers are offered. Each filter reads the current back-end values of
' other questions through GetQuestionCurrentBackEndValue and the CC_ product checks, then changes
' the visibility, answers or lock state of the Question passed in, and ends by calling
' ValidateCurrentQuestion on it. The filters read each other's answers: insert glass type and mesh
' type read "Storm Window Combination", and the custom glass group reads "Storm Window Insert
' Glass Type", so each result depends on those answers being current. Only
' Filter_ScreenAppliedQuestion hides questions as well as showing them; the storm-window filters
' only set Visible to True or leave it as it was.
Imports ZALDETIA.UI.WindowsForms
Imports TormeVex
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits WeltaRia.VSAPKLibrary

#Region "Filter Functions by: Hardware-Accessories"

    Private Sub Filter_ScreenAppliedQuestion(ByVal SourceWindow As AWindow, ByRef ScreenApplied As Question)
        ' Exit at once when no question is passed, because everything below dereferences
        ' ScreenApplied.
        If ScreenApplied Is Nothing = True Then Exit Sub
        Dim bIsHeritage As Boolean
        Dim bIsUltra As Boolean
        Dim bIs4500 As Boolean
        Dim bIsForgent As Boolean
        Dim bIsVivante As Boolean
        Dim bIsVinyl As Boolean
        Dim bIsWindquest As Boolean
        Dim bIsLatitude As Boolean
        Dim bIsInternal As Boolean
        Dim bIsSlidingDoor As Boolean
        Dim bIsCasement As Boolean
        Dim bIsAwning As Boolean
        Dim bIsFrenchCasement As Boolean
        Dim bIsCasementBay As Boolean
        Dim bIsCasementBow As Boolean
        Dim bIsUserOnDevServer As Boolean
        Dim bIsVentingSidelite As Boolean
        Dim bIsRadiusHead As Boolean = False
        Dim bIsNextToNextToEnd = False
        Dim sQuantity As String = ""
        Dim sAns As String = ""
        Dim sList As New List(Of String)
        Dim sCurrentFrameBESetting As String
        Dim sUnitType As String
        Dim sUnitModel As String
        Dim sUnitScreen As String
        Dim sUnitSashRemoval As Object
        Dim pAns As Answer
        '// Forms any appropriate Information captured from frame setup side.
        sCurrentFrameBESetting = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Assembly")
        '// Form the Unit Assembly
        sUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        ' The product and series checks run once here, so the branches below test plain booleans
        ' instead of calling the CC_ helpers again.
        bIsHeritage = CC_IsHeritage(SourceWindow)
        bIsUltra = CC_IsUltra(SourceWindow)
        bIs4500 = CC_Is4500(SourceWindow)
        bIsForgent = CC_IsForgent(SourceWindow)
        bIsVivante = CC_IsVivante(SourceWindow)
        bIsVinyl = CC_IsVinyl(SourceWindow)
        bIsWindquest = CC_IsWindquest(SourceWindow)
        bIsLatitude = CC_IsLatitude(SourceWindow)
        bIsInternal = CC_IsInternal(SourceWindow)
        bIsSlidingDoor = CC_IsSlidingDoor(SourceWindow)
        bIsCasement = CC_IsCasement(SourceWindow)
        bIsAwning = CC_IsAwning(SourceWindow)
        bIsFrenchCasement = CC_IsFrenchCasement(SourceWindow)
        bIsCasementBay = CC_IsCasementBay(SourceWindow)
        bIsCasementBow = CC_IsCasementBow(SourceWindow)
        bIsUserOnDevServer = CC_IsUserOnDevServer(SourceWindow)
        bIsVentingSidelite = CC_IsVentingSidelite(SourceWindow)
        ' A geometric unit sets the same flag as a radius head, so in the Select Case below both
        ' get "Y" instead of "N" for full screens.
        If CC_IsRadiusHead(SourceWindow) Or CC_IsGeometric(SourceWindow) Then
            bIsRadiusHead = True
        End If

        ' Each level is checked separately because the window may have no parent windowset and the
        ' layout may lack the question. A value of exactly 4 panels wide sets bIsNextToNextToEnd,
        ' which forces "N" for vinyl units in the next branch.
        If (SourceWindow.ParentWindowset IsNot Nothing) Then
            If (SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing = False) Then
                If (CType((SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide")), Question).CurrentFloatValue = 4) Then
                    bIsNextToNextToEnd = True
                End If
            End If
        End If
        '// Form the Model/Sub-Unit
        sUnitScreen = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen")
        sUnitModel = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
        ' This value is kept in an Object and is only ever compared with "Yes" in the
        ' vinyl/retractable branch.
        sUnitSashRemoval = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Retractable Screen with Recessed Head Location")
        ' sQuantity becomes the row key for the attribute lookup in the answer loop. It is chosen
        ' by one of three branches: DoublePG products that are not sliding doors, vinyl units or
        ' retractable screens, and every other unit.
        If SourceWindow.ProductType.ToString().Contains(ProductTypes.DoublePG.ToString()) = True And bIsSlidingDoor = False Then
            '// Hide Screen Applied
            ScreenApplied.Visible = False
            If (sUnitScreen = "Swinging Screen" Or sUnitScreen = "Sliding Screen" Or sUnitScreen = "Screen") Or sUnitScreen = "Pleated Retractable Sliding Screen" Then
                '// Show Screen Applied
                ScreenApplied.Visible = True

                ' For example, a venting sidelite with "Swinging Screen" gets "Y", while the same
                ' sidelite with "Sliding Screen" gets "N".
                If bIsVentingSidelite = True And sUnitScreen = "Swinging Screen" Then
                    sQuantity = "Y"
                Else
                    sQuantity = "N"
                End If
            End If
        ElseIf bIsVinyl Or sUnitScreen = "Retractable Screen" Then
            ' Jambs Applied is read from the parent wrapping, not from the window, so the
            ' wrapping's Casing-Jambs-Trim answers drive this test.
            Dim sJambsApplied As String = GetQuestionCurrentBackEndValue(CType(SourceWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jambs Applied")
            ' In VB, And binds tighter than Or, so this reads as (retractable screen and (no jambs
            ' or a Sterling model)) or (four panels wide and vinyl). A non-vinyl four-wide unit
            ' with a retractable screen on applied jambs falls through to the later tests.
            If (sUnitScreen = "Retractable Screen") And (sJambsApplied = "No" Or sUnitModel = "Sterling" Or sUnitModel = "XL Sterling") Or bIsNextToNextToEnd And bIsVinyl = True Then
                sQuantity = "N"
            ElseIf bIsInternal And bIsVinyl And Not bIs4500 And Not bIsForgent = True Then
                sQuantity = "BL2"
                ' Each name added to sList is handed to ValidateInternalAnswers at the end.
                sList.Add("No-At No Charge")
            ElseIf bIs4500 Then
                sQuantity = "N"
            ElseIf bIsForgent Then
                sQuantity = "BL3"
            ElseIf sUnitScreen = "Retractable Screen" And sUnitSashRemoval = "Yes" Then
                sQuantity = "Y"
            Else
                sQuantity = "BL1"
            End If
        Else

            Select Case sUnitScreen
                ' Prep-only, no-screen and empty screen values all map to "None", so a unit with
                ' no screen answer yet still runs the lookup loop.
                Case "Full Screen Prep Only", "Half Screen Prep Only", "Prep Only", "Rectractable Screen Prep", "Sliding Screen Prep", "Swinging Screen Prep", "No Screen - No Prep", "No Screen", ""
                    sQuantity = "None"
                Case Else
                    ' For example, a rectangular casement with "Swinging Screen" gives True and
                    ' Not(False), so "N". A radius head with a full screen fails the first part,
                    ' so "Y". Any unit with model "Push Out" and "Swinging Screen" gets "Y",
                    ' whatever its shape.
                    If (bIsRadiusHead = False Or sUnitScreen.Contains("Half")) And Not ((sUnitModel = "Push Out" Or sUnitModel = "EP Push Out") And sUnitScreen = "Swinging Screen") Then
                        sQuantity = "N"
                    Else
                        sQuantity = "Y"
                    End If
            End Select
        End If
        ' This runs after all three branches and replaces whatever key they chose, including a
        ' DoublePG result, and it offers "Yes" to the internal validation.
        If sUnitScreen = "Retractable Screen" And (sUnitModel = "Sterling" Or sUnitModel = "XL Sterling") Then
            sQuantity = "BL4"
            sList.Add("Yes")
        End If
        If sQuantity <> "" And ScreenApplied Is Nothing = False Then
            ' All answers are hidden, then each one is shown again only when PK_LookupAttribute
            ' returns "True" for table "135", row sQuantity and the answer's back-end name as the
            ' column.
            ScreenApplied.HideAllAnswers()
            For Each pAns In ScreenApplied.Answers
                sAns = PK_LookupAttribute(SourceWindow, "135", sQuantity, pAns.BackendName, "-")
                If sAns = "True" Then pAns.Visible = True
                If ScreenApplied Is Nothing = False Then
                    ' These checks do not depend on pAns, so every pass of the loop gives the same
                    ' result. No-screen and prep values hide the whole question, and vinyl frames
                    ' shipped knocked down or with loose panels lose the "Yes" answer.
                    If sUnitScreen = "No Screen" Or sUnitScreen = "Swinging Screen Prep" Or sUnitScreen = "Retractable Screen Prep" Then
                        ScreenApplied.Visible = False
                    ElseIf bIsVinyl And (sCurrentFrameBESetting = "Frame Knocked Down" Or sCurrentFrameBESetting = "Frame Setup - Panel(s) Loose" Or sCurrentFrameBESetting = "Frame Knocked Down - Panel(s) Loose") Then
                        ScreenApplied.Answers.SetVisible(False, "Yes")
                    End If
                End If
            Next
        End If
        ' For vinyl "BL1" and "BL2" keys, "Yes" and "No-At No Charge" are hidden after the lookup,
        ' whatever the table allowed.
        If (bIsVinyl = True) And (sQuantity = "BL1" Or sQuantity = "BL2") Then
            With ScreenApplied
                .Answers.SetVisible(False, "Yes")
                .Answers.SetVisible(False, "No-At No Charge")
            End With
        End If
        If ScreenApplied Is Nothing = False Then
            ' Only complete units, mull kits and non-vinyl frame-only units keep the question
            ' visible. For example, a vinyl "Frame Only" unit is hidden here.
            If Not (sUnitType = "Complete Unit" Or sUnitType = "Mull Kit" Or (sUnitType = "Frame Only" And Not bIsVinyl)) Then
                ScreenApplied.Visible = False
            End If
            If bIsVinyl = True And sUnitType = "Component Part Kit" Then
                ScreenApplied.Visible = False
            End If
        End If
        If ScreenApplied Is Nothing = False Then
            ' For Ultra or Heritage push-out casements, awnings or French casements with a
            ' swinging screen, the answers are narrowed to "No" when the jamb is too shallow or
            ' there are no applied jambs.
            If (bIsUltra Or bIsHeritage = True) And _
                (sUnitModel = "Push Out" Or sUnitModel = "EP Push Out") And _
                (sUnitScreen = "Swinging Screen") And _
                    (bIsCasement Or bIsAwning Or bIsFrenchCasement) Then

                ' The default of 99 means a missing jamb depth passes both depth limits, so only
                ' Jambs Applied = "No" can restrict a unit with no depth.
                Dim dJambDepth As Decimal = 99
                Dim sJambDepth As String = GetQuestionCurrentBackEndValue(CType(SourceWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth")
                Dim sJambsApplied As String = GetQuestionCurrentBackEndValue(CType(SourceWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jambs Applied")
                If sJambDepth <> "" Then
                    dJambDepth = Frac2Num(sJambDepth)
                End If
                ' Ultra needs at least 3.75 and Heritage at least 4. For example, a depth of 3.8
                ' leaves Ultra unrestricted but restricts Heritage.
                If ((bIsUltra) And (dJambDepth < 3.75)) Or _
                    ((bIsHeritage = True) And (dJambDepth < 4)) Or _
                    ((sJambsApplied = "No")) Then
                    'Hide all answers
                    ScreenApplied.HideAllAnswers()
                    'Show "No"
                    ScreenApplied.Answers.SetVisible(True, "No")

                End If

            End If
        End If

        ' "Component Back-Order" follows the question's state: it is hidden when the question is
        ' hidden or has no visible answers, and otherwise shown and added to sList.
        If ScreenApplied.VisibleAnswerCount() = 0 Or Not ScreenApplied.Visible Then
            If ScreenApplied.Answers("Component Back-Order") IsNot Nothing Then
                ScreenApplied.Answers("Component Back-Order").Visible = False
            End If
        Else
            If ScreenApplied.Answers("Component Back-Order") IsNot Nothing Then
                ScreenApplied.Answers("Component Back-Order").Visible = True
                sList.Add("Component Back-Order")
            End If
        End If
        ' ValidateInternalAnswers gets every answer name gathered above, then the question is
        ' validated against the window.
        ValidateInternalAnswers(SourceWindow, ScreenApplied, sList)

        ValidateCurrentQuestion(ScreenApplied, SourceWindow)

    End Sub


    ''' <summary>
    ''' sVisible starts as "Yes" and each rule below can only turn it to "No". The question is only
    ''' ever made visible here, never hidden, so a failed rule leaves Visible as it was on entry.
    ''' </summary>
    Private Sub Filter_StormWindowCombination(ByVal SourceWindow As AWindow, ByRef StormWindowCombination As Question)
        If StormWindowCombination Is Nothing = True Then Exit Sub
        Dim bIsPocketWindow As Boolean
        Dim bIsSashKit As Boolean
        Dim bIsRectangle As Boolean
        Dim sVisible As String
        Dim sSeriesName As String = SourceWindow.SeriesName.ToString
        Dim sUnitModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
        Dim sUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim sScreen As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen")
        Dim sBothSashStationary As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Both Sash Stationary")

        bIsPocketWindow = CC_IsPocketWindow(SourceWindow)
        bIsSashKit = CC_IsSashKit(SourceWindow)
        bIsRectangle = CC_IsRectangle(SourceWindow)

        sVisible = "Yes"

        ' The series is matched by substring, so any series name containing one of these words is
        ' excluded.
        If sSeriesName.Contains("Latitude") _
            Or sSeriesName.Contains("Windquest") _
            Or sSeriesName.Contains("Advantage") _
            Or sSeriesName.Contains("Forgent") _
            Or sSeriesName.Contains("VistaLuxe") Then

            sVisible = "No"
        End If

        If (sUnitModel = "Magnum") Or _
            (sUnitModel = "Old World Classic") Or _
            (sUnitModel = "Majesta") Or _
            (sUnitModel = "XL Sterling") Or _
            (sUnitModel = "#916") Then

            sVisible = "No"
        End If

        ' Pocket windows, sash kits and units with both sashes stationary are excluded whatever
        ' their series or model.
        If bIsPocketWindow = True Or bIsSashKit = True Or sBothSashStationary = "Yes" Then
            sVisible = "No"
        End If

        ' A real screen blocks the combination unless the unit type is "Combination Only". For
        ' example, a "Complete Unit" with "Swinging Screen" stays not visible.
        If sScreen <> "No Screen" And sScreen <> "No Screen - No Prep" And sUnitType <> "Combination Only" Then
            sVisible = "No"
        End If

        If sUnitType <> "Complete Unit" And sUnitType <> "Mull Kit" _
            And sUnitType <> "Frame Only" And sUnitType <> "Combination Only" Then
            sVisible = "No"
        End If
        ' Only rectangular units can show the question; this runs last but, like the rest, can
        ' only set "No".
        If bIsRectangle = False Then
            sVisible = "No"
        End If
        If StormWindowCombination Is Nothing = False And sVisible = "Yes" Then
            StormWindowCombination.Visible = True
        End If
        ' This runs whatever sVisible is, so for "Combination Only" the answers are narrowed to
        ' "Yes" even when the question was not made visible above.
        If StormWindowCombination Is Nothing = False And sUnitType = "Combination Only" Then
            StormWindowCombination.HideAllAnswers()
            If StormWindowCombination.Answers("Yes") Is Nothing = False Then
                StormWindowCombination.Answers("Yes").Visible = True
            End If
        End If
        ValidateCurrentQuestion(StormWindowCombination)

    End Sub

    ''' <summary>
    ''' Reads the current "Storm Window Combination" answer, so the result depends on that
    ''' question's value at the moment of the call.
    ''' </summary>
    Private Sub Filter_StormWindowInsertGlassType(ByVal SourceWindow As AWindow, ByRef StormWindowInsertGlassType As Question)
        If StormWindowInsertGlassType Is Nothing = True Then Exit Sub
        Dim sUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim sSubUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type")
        Dim sStormWindowCombination As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Storm Window Combination")
        Dim sVisible As String

        sVisible = "No"

        ' AndAlso skips the sub-unit test for other unit types. The combination answer counts only
        ' for complete units and mull kits. For example, a "Combination Only" unit with sub unit
        ' type "Screen Insert" stays hidden even when the combination answer is "Yes".
        If (sUnitType = "Combination Only" Or _
            sUnitType = "Complete Unit" Or _
            sUnitType = "Mull Kit") AndAlso _
            (sSubUnitType.Contains("Glass") Or _
            sSubUnitType = "Complete Combination" Or _
            (sStormWindowCombination = "Yes" And (sUnitType = "Complete Unit" Or sUnitType = "Mull Kit"))) Then

            sVisible = "Yes"

        End If
        If StormWindowInsertGlassType Is Nothing = False And sVisible = "Yes" Then
            StormWindowInsertGlassType.Visible = True
        End If

        ValidateCurrentQuestion(StormWindowInsertGlassType)

    End Sub
    ''' <summary>
    ''' Handles nine related questions together; if any one is Nothing, the method returns before
    ''' changing or validating any of them.
    ''' </summary>
    Private Sub Filter_CustomStormWindowGlassTypeQuestion(ByVal SourceWindow As AWindow, _
                                               ByRef CustomComboGlsType As Question, _
                                               ByRef CustomComboGlsTypeApproval As Question, _
                                               ByRef CustomComboGlsTypeApprovedBy As Question, _
                                               ByRef CustomComboGlsTypeApprovedByNotes As Question, _
                                               ByRef CustomComboGlsTypeVendor As Question, _
                                               ByRef CustomComboGlsTypeVendorQuote As Question, _
                                               ByRef CustomComboGlsTypeListAddon As Question, _
                                               ByRef CustomComboGlsTypeShipListAddon As Question, _
                                               ByRef CustomComboGlsTypeLeadTime As Question)
        If CustomComboGlsType Is Nothing = True Then Exit Sub
        If CustomComboGlsTypeApproval Is Nothing = True Then Exit Sub
        If CustomComboGlsTypeApprovedBy Is Nothing = True Then Exit Sub
        If CustomComboGlsTypeApprovedByNotes Is Nothing = True Then Exit Sub
        If CustomComboGlsTypeVendor Is Nothing = True Then Exit Sub
        If CustomComboGlsTypeVendorQuote Is Nothing = True Then Exit Sub
        If CustomComboGlsTypeListAddon Is Nothing = True Then Exit Sub
        If CustomComboGlsTypeShipListAddon Is Nothing = True Then Exit Sub
        If CustomComboGlsTypeLeadTime Is Nothing = True Then Exit Sub

        Dim sInsertGlassType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Storm Window Insert Glass Type")
        Dim sCustomComboGlsTypeApproval As String
        Dim sCustomComboGlsTypeApprovedBy As String

        ' Only a "Custom" insert glass type shows the group; any other value goes straight to
        ' validation with visibility untouched.
        If sInsertGlassType = "Custom" Then
            CustomComboGlsType.Visible = True

            ' Internal users see the approval question; an approval of "Yes" also shows the
            ' approver, notes, vendor, quote, add-on and lead-time questions.
            If CC_IsInternal(SourceWindow) Then
                CustomComboGlsTypeApproval.Visible = True

                sCustomComboGlsTypeApproval = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Combo Gls Type Approval")

                If CustomComboGlsTypeApprovedBy Is Nothing = False Then
                    sCustomComboGlsTypeApprovedBy = CustomComboGlsTypeApprovedBy.CurrentStringValue
                    If sCustomComboGlsTypeApproval = "Yes" Then
                        CustomComboGlsTypeApprovedBy.Visible = True
                        CustomComboGlsTypeApprovedBy.Locked = True
                        CustomComboGlsTypeApprovedBy.CommonLocked = CommonLock.Common_Unlocked
                        ' The approver is stamped only when empty, so an existing approver is kept
                        ' on later passes, while an approval of "No" clears it.
                        If sCustomComboGlsTypeApprovedBy = "" Then CustomComboGlsTypeApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        CustomComboGlsTypeApprovedByNotes.Visible = True
                        CustomComboGlsTypeApprovedByNotes.Locked = False
                        CustomComboGlsTypeApprovedByNotes.CommonLocked = CommonLock.Common_Partial_Locked
                        CustomComboGlsTypeVendor.Visible = True
                        CustomComboGlsTypeVendorQuote.Visible = True
                        CustomComboGlsTypeListAddon.Visible = True
                        CustomComboGlsTypeShipListAddon.Visible = True
                        CustomComboGlsTypeLeadTime.Visible = True
                    ElseIf sCustomComboGlsTypeApproval = "No" Then
                        CustomComboGlsTypeApprovedBy.CurrentStringValue = ""
                    End If

                End If


            Else

                ' Non-internal users read the approval with an extra False argument; on "Yes" they
                ' see the approver and notes locked, and the vendor and pricing questions are not
                ' shown.
                If GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Combo Gls Type Approval", False) = "Yes" Then
                    CustomComboGlsTypeApprovedBy.Visible = True
                    CustomComboGlsTypeApprovedBy.Locked = True
                    CustomComboGlsTypeApprovedBy.CommonLocked = CommonLock.Common_Unlocked
                    CustomComboGlsTypeApprovedByNotes.Visible = True
                    CustomComboGlsTypeApprovedByNotes.Locked = True
                    CustomComboGlsTypeApprovedByNotes.CommonLocked = CommonLock.Common_Unlocked
                End If

            End If

        End If

        ' All nine questions are validated on every call, including when the insert glass type is
        ' not "Custom".
        ValidateCurrentQuestion(CustomComboGlsType)
        ValidateCurrentQuestion(CustomComboGlsTypeApproval)
        ValidateCurrentQuestion(CustomComboGlsTypeApprovedBy)
        ValidateCurrentQuestion(CustomComboGlsTypeApprovedByNotes)
        ValidateCurrentQuestion(CustomComboGlsTypeVendor)
        ValidateCurrentQuestion(CustomComboGlsTypeVendorQuote)
        ValidateCurrentQuestion(CustomComboGlsTypeListAddon)
        ValidateCurrentQuestion(CustomComboGlsTypeShipListAddon)
        ValidateCurrentQuestion(CustomComboGlsTypeLeadTime)

    End Sub

    ''' <summary>
    ''' Works the same way as the insert glass type filter, except that the sub unit type must
    ''' contain "Screen Insert" instead of "Glass".
    ''' </summary>
    Private Sub Filter_StormWindowMeshType(ByVal SourceWindow As AWindow, ByRef StormWindowMeshType As Question)
        If StormWindowMeshType Is Nothing = True Then Exit Sub
        Dim sUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim sSubUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type")
        Dim sStormWindowCombination As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Storm Window Combination")
        Dim sVisible As String

        sVisible = "No"

        If (sUnitType = "Combination Only" Or _
            sUnitType = "Complete Unit" Or _
            sUnitType = "Mull Kit") AndAlso _
            (sSubUnitType.Contains("Screen Insert") Or _
            sSubUnitType = "Complete Combination" Or _
            (sStormWindowCombination = "Yes" And (sUnitType = "Complete Unit" Or sUnitType = "Mull Kit"))) Then

            sVisible = "Yes"

        End If
        If StormWindowMeshType Is Nothing = False And sVisible = "Yes" Then
            StormWindowMeshType.Visible = True
        End If
        ValidateCurrentQuestion(StormWindowMeshType)

    End Sub



#End Region


End Class
