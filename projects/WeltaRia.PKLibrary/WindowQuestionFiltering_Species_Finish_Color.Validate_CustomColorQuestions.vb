' Shows the custom colour follow-up questions for the unit in SourceWindow and, for internal
' users, runs an approval step for those colours. One private sub reads the current back-end
' answer of every exterior and interior colour field, then makes the nth custom colour question
' visible when any field holds the matching "nth Custom Color" label. When any field holds a
' custom value at all, internal users see the approval question; an approval of "Yes" stamps the
' approver, opens the notes, and shows the add-on questions and the colour code question of each
' used slot. Other users only see an approval already on record, read-only. Exterior and interior
' run as two parallel passes, and each question is handed to ValidateCurrentQuestion only after
' all visibility, lock and value changes.
Imports WeltaRia
Imports WeltaRia.CSShared
Partial Public Class WindowQuestionFiltering_Species_Finish_Color
    Inherits VSAPKLibrary


#Region ""
    ''' <summary>
    ''' Works on Question objects the caller has already looked up. Answers are read through
    ''' SourceWindow, not from these objects; the one exception is the approved-by text. Visible is
    ''' only ever set to True here and never to False, so a question this method does not show keeps
    ''' the visibility it had on entry. All parameters are ByRef, but none is reassigned in the
    ''' body; only their properties change.
    ''' </summary>
    Private Sub Validate_CustomColorQuestions(ByVal SourceWindow As WeltaRia.AWindow, ByRef CustomExteriorColor As Question, ByRef FirstCustomExteriorColor As Question, ByRef SecondCustomExteriorColor As Question, ByRef ThirdCustomExteriorColor As Question, ByRef FourthCustomExteriorColor As Question, ByRef FifthCustomExteriorColor As Question, ByRef FirstCustomExteriorMilenixColorCode As Question, ByRef SecondCustomExteriorMilenixColorCode As Question, ByRef ThirdCustomExteriorMilenixColorCode As Question, ByRef FourthCustomExteriorMilenixColorCode As Question, ByRef FifthCustomExteriorMilenixColorCode As Question, ByRef CustomExteriorColorApproval As Question, ByRef CustomExteriorColorApprovedBy As Question, ByRef CustomExteriorColorApprovedByNotes As Question, ByRef CustomExteriorColorVendor As Question, ByRef CustomExteriorColorVendorQuote As Question, ByRef CustomExteriorColorListAddon As Question, ByRef CustomExteriorColorShipListAddon As Question, ByRef CustomExteriorColorLeadTime As Question, ByRef CustomInteriorColor As Question, ByRef FirstCustomInteriorColor As Question, ByRef SecondCustomInteriorColor As Question, ByRef ThirdCustomInteriorColor As Question, ByRef FourthCustomInteriorColor As Question, ByRef FifthCustomInteriorColor As Question, ByRef FirstCustomInteriorMilenixColorCode As Question, ByRef SecondCustomInteriorMilenixColorCode As Question, ByRef ThirdCustomInteriorMilenixColorCode As Question, ByRef FourthCustomInteriorMilenixColorCode As Question, ByRef FifthCustomInteriorMilenixColorCode As Question, ByRef CustomInteriorColorApproval As Question, ByRef CustomInteriorColorApprovedBy As Question, ByRef CustomInteriorColorApprovedByNotes As Question, ByRef CustomInteriorColorVendor As Question, ByRef CustomInteriorColorVendorQuote As Question, ByRef CustomInteriorColorListAddon As Question, ByRef CustomInteriorColorShipListAddon As Question, ByRef CustomInteriorColorLeadTime As Question)

        ' If any guarded question is Nothing, the method ends before a single answer is read, so
        ' no visibility, lock, value or validation change happens at all. Six parameters have no
        ' guard: CustomExteriorColor, CustomExteriorColorLeadTime, CustomInteriorColor,
        ' CustomInteriorColorVendor, CustomInteriorColorVendorQuote and
        ' CustomInteriorColorLeadTime.
        If FirstCustomExteriorColor Is Nothing Then Exit Sub
        If SecondCustomExteriorColor Is Nothing Then Exit Sub
        If ThirdCustomExteriorColor Is Nothing Then Exit Sub
        If FourthCustomExteriorColor Is Nothing Then Exit Sub
        If FifthCustomExteriorColor Is Nothing Then Exit Sub
        If FirstCustomExteriorMilenixColorCode Is Nothing Then Exit Sub
        If SecondCustomExteriorMilenixColorCode Is Nothing Then Exit Sub
        If ThirdCustomExteriorMilenixColorCode Is Nothing Then Exit Sub
        If FourthCustomExteriorMilenixColorCode Is Nothing Then Exit Sub
        If FifthCustomExteriorMilenixColorCode Is Nothing Then Exit Sub
        If FirstCustomInteriorMilenixColorCode Is Nothing Then Exit Sub
        If SecondCustomInteriorMilenixColorCode Is Nothing Then Exit Sub
        If ThirdCustomInteriorMilenixColorCode Is Nothing Then Exit Sub
        If FourthCustomInteriorMilenixColorCode Is Nothing Then Exit Sub
        If FifthCustomInteriorMilenixColorCode Is Nothing Then Exit Sub
        If CustomExteriorColorApproval Is Nothing Then Exit Sub
        If CustomExteriorColorApprovedBy Is Nothing Then Exit Sub
        If CustomExteriorColorApprovedByNotes Is Nothing Then Exit Sub
        If CustomExteriorColorVendor Is Nothing Then Exit Sub
        If CustomExteriorColorVendorQuote Is Nothing Then Exit Sub
        If CustomExteriorColorListAddon Is Nothing Then Exit Sub
        If CustomExteriorColorShipListAddon Is Nothing Then Exit Sub
        If FirstCustomInteriorColor Is Nothing Then Exit Sub
        If SecondCustomInteriorColor Is Nothing Then Exit Sub
        If ThirdCustomInteriorColor Is Nothing Then Exit Sub
        If FourthCustomInteriorColor Is Nothing Then Exit Sub
        If FifthCustomInteriorColor Is Nothing Then Exit Sub
        If CustomInteriorColorApproval Is Nothing Then Exit Sub
        If CustomInteriorColorApprovedBy Is Nothing Then Exit Sub
        If CustomInteriorColorApprovedByNotes Is Nothing Then Exit Sub
        If CustomInteriorColorListAddon Is Nothing Then Exit Sub
        If CustomInteriorColorShipListAddon Is Nothing Then Exit Sub

        ' Each answer is read once, up front, through GetQuestionCurrentBackEndValue with the
        ' group name, the question label and True. The slot tests below compare only these strings
        ' and never re-read the window. Variable names do not always match the label read:
        ' strExteriorFrameColorValue holds "Exterior Color", strExteriorFrameColorValuesss holds
        ' "Exterior Frame Color", strExteriorSillColorValuesss holds "Exterior Head Track Color"
        ' and strExteriorRailingCoverColorValue holds "Exterior Margin Cover Color".
        Dim strExteriorColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Match All Exterior Colors", True)
        Dim strExteriorFrameColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color", True)
        Dim strExteriorSashColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Color", True)
        Dim strExteriorFrameColorValuesss As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Color", True)
        Dim strExteriorSillColorValuesss As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Head Track Color", True)
        Dim strExteriorCasingAccessorriesColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Casing/Accessories Color", True)
        Dim strExteriorDLBbarColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Divided Lite Bar Color", True)
        Dim strCombinationColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Combination Color", True)
        Dim strScreenFrameColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Screen Color", True)
        Dim strScreenSashColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Screen Finish Color", True)
        ' This one answer comes from the "Hardware-Accessories" group instead of
        ' "Species-Finish-Color".
        Dim strScreenValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen", True)
        Dim strExteriorSashFrameMullCoversColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Mull Cover(s) Color", True)
        Dim strExteriorAstragalColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Astragal Color", True)
        Dim strExteriorRailingCoverColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Margin Cover Color", True)
        Dim strEuroHingeColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Euro Hinge Color", True)
        Dim strExteriorFeatureValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Feature", True)
        Dim strExteriorFeatureColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Feature Color", True)
        Dim strExteriorFeatureSashColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Feature Sash Color", True)
        Dim strExteriorFeatureFrameColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Feature Frame Color", True)
        Dim strExteriorFilmSashColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Film Sash Color", True)
        Dim strExteriorFilmFrameColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Film Frame Color", True)
        Dim strExteriorFilmCasingAcessoriesColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Film Casing/Accessories Color", True)
        ' The interior sash finish and frame finish answers feed only the interior approval gate
        ' further down; no numbered interior slot test reads them.
        Dim strInteriorSashFinishColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Sash Finish", True)
        Dim strInteriorFrameFinishColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Finish", True)
        Dim strInteriorColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Color", True)
        Dim strInteriorSashColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Sash Color", True)
        Dim strInteriorFrameColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Color", True)
        Dim strInteriorDLBbarColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Divided Lite Bar Color", True)
        Dim strInteriorCasingColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Casing Color", True)
        Dim strPocketFillerColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Pocket Filler Color", True)
        Dim strInteriorFrameNosingCoverValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Nosing Cover Color", True)
        Dim strInteriorFilmSashColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Film Sash Color", True)
        Dim strInteriorFilmFrameColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Film Frame Color", True)
        ' The wood counter gap cover colour is the "Color" answer of the "Component Parts" group.
        ' It counts toward the exterior slots when the Location answer in strComponentParts is
        ' "Exterior Part", and toward the interior slots when it is "Interior Part".
        Dim strWoodCounterGapCoverColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Color", True)
        Dim strUnitModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        Dim strSashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
        Dim strUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim strGrilleApp As String = GetGrilleAppBackEndValue(SourceWindow)
        Dim strComponentParts As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Location", True)
        Dim booIsFoldingDoorOrWindow As Boolean = CC_IsFoldingDoorOrWindow(SourceWindow)
        Dim booIsDoubleHung As Boolean = CC_IsDoubleHung(SourceWindow)
        Dim booIsSingleHung As Boolean = CC_IsSingleHung(SourceWindow)
        Dim booIsDoubleHungBay As Boolean = CC_IsDoubleHungBay(SourceWindow)
        Dim booIsSingleHungBay As Boolean = CC_IsSingleHungBay(SourceWindow)
        Dim booIs4500 As Boolean = CC_Is4500(SourceWindow)
        Dim booIs4500Fixed As Boolean = CC_Is4500Fixed(SourceWindow)
        Dim booIsComponentPartsWoodPart As Boolean = CC_IsStandAloneComponentPartsWoodPart(SourceWindow)
        Dim booIsDevEnvironment As Boolean = CC_IsUserOnDevServer(SourceWindow)
        ' booInteriorObscure starts False and can only be raised by the unit-type test below. It
        ' decides on which side, exterior or interior, a custom Screen Color value counts in the
        ' numbered slot tests.
        Dim booInteriorObscure As Boolean = False
        Dim booIsScreen As Boolean = False

        ' OrElse stops at the first test that returns True, so later CC_ calls are skipped once
        ' one matches. Inside the bracketed terms, And and Or do not short-circuit, so every call
        ' in a term runs once that term is reached. Those terms need CC_IsTiltTurn and CC_IsUltra
        ' both True, or CC_IsTiltTurn or CC_IsTiltSlideDoor together with CC_Is4500.
        If CC_IsInswingCasement(SourceWindow) OrElse
        CC_IsInswingFrenchCasement(SourceWindow) OrElse
        CC_IsDoubleHung(SourceWindow) OrElse
        CC_IsSingleHung(SourceWindow) OrElse
        CC_IsDoubleHungBay(SourceWindow) OrElse
        CC_IsSingleHungBay(SourceWindow) OrElse
        CC_IsDoubleSlider(SourceWindow) OrElse
        CC_IsTripleSlider(SourceWindow) OrElse
        CC_IsSingleSlider(SourceWindow) OrElse
        CC_IsSingleSliding(SourceWindow) OrElse
        CC_IsDoubleSliding(SourceWindow) OrElse
        CC_IsTripleSliding(SourceWindow) OrElse
        CC_IsQuadSliding(SourceWindow) OrElse
        CC_IsForgentSlidingWindow(SourceWindow) OrElse
        CC_IsForgentTripleSlidingWindow(SourceWindow) OrElse
        CC_IsExteriorDoor(SourceWindow) OrElse
        CC_IsSlidingDoor(SourceWindow) OrElse
        CC_IsPocketWindow(SourceWindow) OrElse
        (CC_IsTiltTurn(SourceWindow) And CC_IsUltra(SourceWindow)) OrElse
        ((CC_IsTiltTurn(SourceWindow) Or CC_IsTiltSlideDoor(SourceWindow)) And CC_Is4500(SourceWindow)) OrElse
        CC_IsScreenOnExterior(SourceWindow) Then
            ' With this flag True, the exterior slot tests accept a custom Screen Color value and
            ' the interior slot tests, which need it False, ignore it.
            booInteriorObscure = True
        End If
        ' VB ranks And above Or, so each "X And Y" pair here is one grouped term. The screen frame
        ' term counts only when booInteriorObscure is True. The wood counter gap cover term counts
        ' only when Location is exactly "Exterior Part". Every other term is enough by itself. Or
        ' does not short-circuit, so all comparisons run. Example: Exterior Sash Color = "1st
        ' Custom Color" makes the test True whatever the other fields hold.
        If strExteriorFrameColorValue = "1st Custom Color" Or
                strExteriorSashColorValue = "1st Custom Color" Or
                strExteriorFrameColorValuesss = "1st Custom Color" Or
                strExteriorSillColorValuesss = "1st Custom Color" Or
                strExteriorCasingAccessorriesColorValue = "1st Custom Color" Or
                strExteriorDLBbarColorValue = "1st Custom Color" Or
                strExteriorFeatureColorValue = "1st Custom Color" Or
                strExteriorFeatureFrameColorValue = "1st Custom Color" Or
                strExteriorFeatureSashColorValue = "1st Custom Color" Or
                strExteriorFilmFrameColorValue = "1st Custom Color" Or
                strExteriorFilmSashColorValue = "1st Custom Color" Or
                strExteriorFilmCasingAcessoriesColorValue = "1st Custom Color" Or
                strExteriorAstragalColorValue = "1st Custom Color" Or
                strExteriorRailingCoverColorValue = "1st Custom Color" Or
                strScreenFrameColorValue = "1st Custom Color" And booInteriorObscure Or
                strEuroHingeColorValue = "1st Custom Color" Or
                strCombinationColorValue = "1st Custom Color" Or
                strWoodCounterGapCoverColor = "1st Custom Color" And strComponentParts = "Exterior Part" Or
                strExteriorSashFrameMullCoversColorValue = "1st Custom Color" Then
            ' Several exterior fields can share the first custom colour, and they still raise just
            ' this one question.
            FirstCustomExteriorColor.Visible = True
        End If
        ' Same fields and grouping as the first slot, compared with "2nd Custom Color". Equality
        ' is exact, so a value that merely contains that text, such as one with extra words around
        ' it, does not match.
        If strExteriorFrameColorValue = "2nd Custom Color" Or
                strExteriorSashColorValue = "2nd Custom Color" Or
                strExteriorFrameColorValuesss = "2nd Custom Color" Or
                strExteriorSillColorValuesss = "2nd Custom Color" Or
                strExteriorCasingAccessorriesColorValue = "2nd Custom Color" Or
                strExteriorDLBbarColorValue = "2nd Custom Color" Or
                strExteriorFeatureColorValue = "2nd Custom Color" Or
                strExteriorFeatureFrameColorValue = "2nd Custom Color" Or
                strExteriorFeatureSashColorValue = "2nd Custom Color" Or
                strExteriorFilmFrameColorValue = "2nd Custom Color" Or
                strExteriorFilmSashColorValue = "2nd Custom Color" Or
                strExteriorFilmCasingAcessoriesColorValue = "2nd Custom Color" Or
                strExteriorAstragalColorValue = "2nd Custom Color" Or
                strExteriorRailingCoverColorValue = "2nd Custom Color" Or
                strScreenFrameColorValue = "2nd Custom Color" And booInteriorObscure Or
                strEuroHingeColorValue = "2nd Custom Color" Or
                strCombinationColorValue = "2nd Custom Color" Or
                strWoodCounterGapCoverColor = "2nd Custom Color" And strComponentParts = "Exterior Part" Or
                strExteriorSashFrameMullCoversColorValue = "2nd Custom Color" Then
            SecondCustomExteriorColor.Visible = True
        End If
        ' Third slot; same fields and grouping as the first two.
        If strExteriorFrameColorValue = "3rd Custom Color" Or
                strExteriorSashColorValue = "3rd Custom Color" Or
                strExteriorFrameColorValuesss = "3rd Custom Color" Or
                strExteriorSillColorValuesss = "3rd Custom Color" Or
                strExteriorCasingAccessorriesColorValue = "3rd Custom Color" Or
                strExteriorDLBbarColorValue = "3rd Custom Color" Or
                strExteriorFeatureColorValue = "3rd Custom Color" Or
                strExteriorFeatureFrameColorValue = "3rd Custom Color" Or
                strExteriorFeatureSashColorValue = "3rd Custom Color" Or
                strExteriorFilmFrameColorValue = "3rd Custom Color" Or
                strExteriorFilmSashColorValue = "3rd Custom Color" Or
                strExteriorFilmCasingAcessoriesColorValue = "3rd Custom Color" Or
                strExteriorAstragalColorValue = "3rd Custom Color" Or
                strExteriorRailingCoverColorValue = "3rd Custom Color" Or
                strScreenFrameColorValue = "3rd Custom Color" And booInteriorObscure Or
                strEuroHingeColorValue = "3rd Custom Color" Or
                strCombinationColorValue = "3rd Custom Color" Or
                strWoodCounterGapCoverColor = "3rd Custom Color" And strComponentParts = "Exterior Part" Or
                strExteriorSashFrameMullCoversColorValue = "3rd Custom Color" Then

            ' Shown when at least one exterior field picks the third custom colour.
            ThirdCustomExteriorColor.Visible = True
        End If
        ' The fourth and fifth slot tests list the same fields as the first three except the
        ' exterior film sash, film frame and film casing/accessories values, which they do not
        ' check.
        If strExteriorFrameColorValue = "4th Custom Color" Or
                strExteriorSashColorValue = "4th Custom Color" Or
                strExteriorFrameColorValuesss = "4th Custom Color" Or
                strExteriorSillColorValuesss = "4th Custom Color" Or
                strExteriorCasingAccessorriesColorValue = "4th Custom Color" Or
                strExteriorDLBbarColorValue = "4th Custom Color" Or
                strExteriorFeatureColorValue = "4th Custom Color" Or
                strExteriorFeatureFrameColorValue = "4th Custom Color" Or
                strExteriorFeatureSashColorValue = "4th Custom Color" Or
                strExteriorAstragalColorValue = "4th Custom Color" Or
                strExteriorRailingCoverColorValue = "4th Custom Color" Or
                strScreenFrameColorValue = "4th Custom Color" And booInteriorObscure Or
                strEuroHingeColorValue = "4th Custom Color" Or
                strCombinationColorValue = "4th Custom Color" Or
                strWoodCounterGapCoverColor = "4th Custom Color" And strComponentParts = "Exterior Part" Or
                strExteriorSashFrameMullCoversColorValue = "4th Custom Color" Then
            ' Shown when at least one listed exterior field picks the fourth custom colour.
            FourthCustomExteriorColor.Visible = True
        End If
        ' Fifth slot; same fields as the fourth.
        If strExteriorFrameColorValue = "5th Custom Color" Or
                strExteriorSashColorValue = "5th Custom Color" Or
                strExteriorFrameColorValuesss = "5th Custom Color" Or
                strExteriorSillColorValuesss = "5th Custom Color" Or
                strExteriorCasingAccessorriesColorValue = "5th Custom Color" Or
                strExteriorDLBbarColorValue = "5th Custom Color" Or
                strExteriorFeatureColorValue = "5th Custom Color" Or
                strExteriorFeatureFrameColorValue = "5th Custom Color" Or
                strExteriorFeatureSashColorValue = "5th Custom Color" Or
                strExteriorAstragalColorValue = "5th Custom Color" Or
                strExteriorRailingCoverColorValue = "5th Custom Color" Or
                strScreenFrameColorValue = "5th Custom Color" And booInteriorObscure Or
                strEuroHingeColorValue = "5th Custom Color" Or
                strCombinationColorValue = "5th Custom Color" Or
                strWoodCounterGapCoverColor = "5th Custom Color" And strComponentParts = "Exterior Part" Or
                strExteriorSashFrameMullCoversColorValue = "5th Custom Color" Then
            FifthCustomExteriorColor.Visible = True
        End If
        ' This gate uses Contains("Custom") rather than the numbered labels, so any value holding
        ' that substring opens the approval logic, whether it names a slot or not. The Location
        ' term uses Contains("Exterior") rather than equality with "Exterior Part", and the screen
        ' frame term still needs booInteriorObscure True. Example: Exterior Casing/Accessories
        ' Color = "3rd Custom Color" passes here, so an internal user sees the approval question
        ' even when no other field is custom.
        If strExteriorFrameColorValue.Contains("Custom") Or
            strExteriorSashColorValue.Contains("Custom") Or
            strExteriorFrameColorValuesss.Contains("Custom") Or
            strExteriorSillColorValuesss.Contains("Custom") Or
            strExteriorCasingAccessorriesColorValue.Contains("Custom") Or
            strExteriorDLBbarColorValue.Contains("Custom") Or
            strExteriorFeatureColorValue.Contains("Custom") Or
            strExteriorFeatureFrameColorValue.Contains("Custom") Or
            strExteriorFeatureSashColorValue.Contains("Custom") Or
            strExteriorFilmFrameColorValue.Contains("Custom") Or
            strExteriorFilmSashColorValue.Contains("Custom") Or
            strExteriorFilmCasingAcessoriesColorValue.Contains("Custom") Or
            strExteriorFeatureFrameColorValue.Contains("Custom") Or
            strExteriorFeatureSashColorValue.Contains("Custom") Or
            strExteriorAstragalColorValue.Contains("Custom") Or
            strScreenFrameColorValue.Contains("Custom") And booInteriorObscure Or
            strEuroHingeColorValue.Contains("Custom") Or
            strCombinationColorValue.Contains("Custom") Or
            strWoodCounterGapCoverColor.Contains("Custom") And strComponentParts.Contains("Exterior") Or
            strExteriorSashFrameMullCoversColorValue.Contains("Custom") Or
            strExteriorRailingCoverColorValue.Contains("Custom") Then
            ' Internal users get the approval question itself and the Yes/No handling below.
            ' Everyone else goes to the Else branch, where only the approved-by and notes
            ' questions can appear, and both are locked there.
            If CC_IsInternal(SourceWindow) = True Then
                ' Shown to internal users whenever any exterior field is custom, whatever its
                ' current answer.
                CustomExteriorColorApproval.Visible = True
                With SourceWindow
                    Dim Value As String
                    Dim strApprovedBy As String
                    ' The approval answer is read fresh from the window with True as the last
                    ' argument, the same form used for the colour answers. The Else branch reads
                    ' it with False.
                    Value = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Custom Exterior Color Approval", True)
                    If CustomExteriorColorApprovedBy IsNot Nothing Then
                        ' Captured before the Yes branch changes anything, so an approver already
                        ' on record is kept rather than restamped on every run.
                        strApprovedBy = CustomExteriorColorApprovedBy.CurrentStringValue
                        ' Only the exact answers "Yes" and "No" act. Any other answer, empty
                        ' included, leaves the approved-by, notes, add-on and colour code
                        ' questions as they were.
                        If Value = "Yes" Then
                            CustomExteriorColorApprovedBy.Visible = True
                            ' The approved-by field gets Locked True with CommonLocked 0, the same
                            ' pairing the non-internal branch uses. The notes below get the
                            ' opposite pairing, Locked False with CommonLocked 1.
                            CustomExteriorColorApprovedBy.Locked = True
                            CustomExteriorColorApprovedBy.CommonLocked = 0
                            If strApprovedBy = "" Then
                                ' The stamp comes from CustomString with the "ReturnUserTimeStamp"
                                ' key. It is written only when the field was empty on entry, so
                                ' the first run after approval records it and later runs leave it
                                ' unchanged until a "No" clears it.
                                CustomExteriorColorApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                            End If
                            CustomExteriorColorApprovedByNotes.Visible = True
                            ' The notes are unlocked only on this internal, approved path; every
                            ' other path that shows them locks them.
                            CustomExteriorColorApprovedByNotes.Locked = False
                            CustomExteriorColorApprovedByNotes.CommonLocked = 1

                            ' Both add-on questions appear as soon as approval is "Yes", whichever
                            ' slot or slots are in use.
                            CustomExteriorColorListAddon.Visible = True
                            CustomExteriorColorShipListAddon.Visible = True
                            ' These colour code tests repeat the exterior slot tests with one
                            ' difference in grouping: the screen frame term carries no
                            ' booInteriorObscure condition, so any custom Screen Color value
                            ' counts here. The wood counter gap cover term still needs Location
                            ' "Exterior Part".
                            If strExteriorFrameColorValue = "1st Custom Color" Or
                        strExteriorSashColorValue = "1st Custom Color" Or
                        strExteriorFrameColorValuesss = "1st Custom Color" Or
                        strExteriorSillColorValuesss = "1st Custom Color" Or
                        strExteriorCasingAccessorriesColorValue = "1st Custom Color" Or
                        strExteriorDLBbarColorValue = "1st Custom Color" Or
                        strExteriorFeatureColorValue = "1st Custom Color" Or
                        strExteriorFeatureFrameColorValue = "1st Custom Color" Or
                        strExteriorFeatureSashColorValue = "1st Custom Color" Or
                        strExteriorFilmFrameColorValue = "1st Custom Color" Or
                        strExteriorFilmSashColorValue = "1st Custom Color" Or
                        strExteriorFilmCasingAcessoriesColorValue = "1st Custom Color" Or
                        strExteriorAstragalColorValue = "1st Custom Color" Or
                        strScreenFrameColorValue = "1st Custom Color" Or
                        strEuroHingeColorValue = "1st Custom Color" Or
                        strCombinationColorValue = "1st Custom Color" Or
                        strWoodCounterGapCoverColor = "1st Custom Color" And strComponentParts = "Exterior Part" Or
                        strExteriorSashFrameMullCoversColorValue = "1st Custom Color" Or
                        strExteriorRailingCoverColorValue = "1st Custom Color" Then
                                ' A colour code question therefore needs an internal user, an
                                ' approval of "Yes" and a field that picks this slot.
                                FirstCustomExteriorMilenixColorCode.Visible = True
                            End If
                            ' Second slot colour code; same fields as the first.
                            If strExteriorFrameColorValue = "2nd Custom Color" Or
                        strExteriorSashColorValue = "2nd Custom Color" Or
                        strExteriorFrameColorValuesss = "2nd Custom Color" Or
                        strExteriorSillColorValuesss = "2nd Custom Color" Or
                        strExteriorCasingAccessorriesColorValue = "2nd Custom Color" Or
                        strExteriorDLBbarColorValue = "2nd Custom Color" Or
                        strExteriorFeatureColorValue = "2nd Custom Color" Or
                        strExteriorFeatureFrameColorValue = "2nd Custom Color" Or
                        strExteriorFeatureSashColorValue = "2nd Custom Color" Or
                        strExteriorFilmFrameColorValue = "2nd Custom Color" Or
                        strExteriorFilmSashColorValue = "2nd Custom Color" Or
                        strExteriorFilmCasingAcessoriesColorValue = "2nd Custom Color" Or
                        strExteriorAstragalColorValue = "2nd Custom Color" Or
                        strScreenFrameColorValue = "2nd Custom Color" Or
                        strEuroHingeColorValue = "2nd Custom Color" Or
                        strCombinationColorValue = "2nd Custom Color" Or
                        strWoodCounterGapCoverColor = "2nd Custom Color" And strComponentParts = "Exterior Part" Or
                        strExteriorSashFrameMullCoversColorValue = "2nd Custom Color" Or
                        strExteriorRailingCoverColorValue = "2nd Custom Color" Then
                                SecondCustomExteriorMilenixColorCode.Visible = True
                            End If
                            ' Third slot colour code; same fields as the first two.
                            If strExteriorFrameColorValue = "3rd Custom Color" Or
                        strExteriorSashColorValue = "3rd Custom Color" Or
                        strExteriorFrameColorValuesss = "3rd Custom Color" Or
                        strExteriorSillColorValuesss = "3rd Custom Color" Or
                        strExteriorCasingAccessorriesColorValue = "3rd Custom Color" Or
                        strExteriorDLBbarColorValue = "3rd Custom Color" Or
                        strExteriorFeatureColorValue = "3rd Custom Color" Or
                        strExteriorFeatureFrameColorValue = "3rd Custom Color" Or
                        strExteriorFeatureSashColorValue = "3rd Custom Color" Or
                        strExteriorFilmFrameColorValue = "3rd Custom Color" Or
                        strExteriorFilmSashColorValue = "3rd Custom Color" Or
                        strExteriorFilmCasingAcessoriesColorValue = "3rd Custom Color" Or
                        strExteriorAstragalColorValue = "3rd Custom Color" Or
                        strScreenFrameColorValue = "3rd Custom Color" Or
                        strEuroHingeColorValue = "3rd Custom Color" Or
                        strCombinationColorValue = "3rd Custom Color" Or
                        strWoodCounterGapCoverColor = "3rd Custom Color" And strComponentParts = "Exterior Part" Or
                        strExteriorSashFrameMullCoversColorValue = "3rd Custom Color" Or
                        strExteriorRailingCoverColorValue = "3rd Custom Color" Then

                                ThirdCustomExteriorMilenixColorCode.Visible = True
                            End If
                            ' Like the fourth and fifth slot tests, the fourth and fifth colour
                            ' code tests leave out the three exterior film colour values.
                            If strExteriorFrameColorValue = "4th Custom Color" Or
                        strExteriorSashColorValue = "4th Custom Color" Or
                        strExteriorFrameColorValuesss = "4th Custom Color" Or
                        strExteriorSillColorValuesss = "4th Custom Color" Or
                        strExteriorCasingAccessorriesColorValue = "4th Custom Color" Or
                        strExteriorDLBbarColorValue = "4th Custom Color" Or
                        strExteriorFeatureColorValue = "4th Custom Color" Or
                        strExteriorFeatureFrameColorValue = "4th Custom Color" Or
                        strExteriorFeatureSashColorValue = "4th Custom Color" Or
                        strExteriorAstragalColorValue = "4th Custom Color" Or
                        strScreenFrameColorValue = "4th Custom Color" Or
                        strEuroHingeColorValue = "4th Custom Color" Or
                        strCombinationColorValue = "4th Custom Color" Or
                        strWoodCounterGapCoverColor = "4th Custom Color" And strComponentParts = "Exterior Part" Or
                        strExteriorSashFrameMullCoversColorValue = "4th Custom Color" Or
                        strExteriorRailingCoverColorValue = "4th Custom Color" Then
                                FourthCustomExteriorMilenixColorCode.Visible = True
                            End If
                            ' Fifth slot colour code; same fields as the fourth.
                            If strExteriorFrameColorValue = "5th Custom Color" Or
                        strExteriorSashColorValue = "5th Custom Color" Or
                        strExteriorFrameColorValuesss = "5th Custom Color" Or
                        strExteriorSillColorValuesss = "5th Custom Color" Or
                        strExteriorCasingAccessorriesColorValue = "5th Custom Color" Or
                        strExteriorDLBbarColorValue = "5th Custom Color" Or
                        strExteriorFeatureColorValue = "5th Custom Color" Or
                        strExteriorFeatureFrameColorValue = "5th Custom Color" Or
                        strExteriorFeatureSashColorValue = "5th Custom Color" Or
                        strExteriorAstragalColorValue = "5th Custom Color" Or
                        strScreenFrameColorValue = "5th Custom Color" Or
                        strEuroHingeColorValue = "5th Custom Color" Or
                        strCombinationColorValue = "5th Custom Color" Or
                        strWoodCounterGapCoverColor = "5th Custom Color" And strComponentParts = "Exterior Part" Or
                        strExteriorSashFrameMullCoversColorValue = "5th Custom Color" Or
                        strExteriorRailingCoverColorValue = "5th Custom Color" Then
                                FifthCustomExteriorMilenixColorCode.Visible = True
                            End If

                        ElseIf Value = "No" Then
                            ' A "No" clears any recorded approver, so a later "Yes" stamps a fresh
                            ' one. The field's visibility and locks are not changed here.
                            CustomExteriorColorApprovedBy.CurrentStringValue = ""
                        End If
                    End If
                End With
            Else
                ' Non-internal path: nothing is unlocked. If an approval of "Yes" is already on
                ' record, the approver and notes are shown with Locked True and CommonLocked 0.
                ' The approval question, add-ons and colour code questions stay as they were.
                With SourceWindow
                    ' This read passes False as the last argument, unlike the True used everywhere
                    ' else in the method.
                    If GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Custom Exterior Color Approval", False) = "Yes" Then
                        CustomExteriorColorApprovedBy.Visible = True
                        CustomExteriorColorApprovedBy.Locked = True
                        CustomExteriorColorApprovedBy.CommonLocked = 0

                        CustomExteriorColorApprovedByNotes.Visible = True
                        CustomExteriorColorApprovedByNotes.Locked = True
                        CustomExteriorColorApprovedByNotes.CommonLocked = 0
                    End If
                End With

            End If
        End If
        ' The interior pass mirrors the exterior one. The screen frame term needs
        ' booInteriorObscure False, so in the slot tests a custom Screen Color counts on one side
        ' only. Screen Finish Color counts here with no condition, and the wood counter gap cover
        ' needs Location "Interior Part". Example: where booInteriorObscure is True, Screen Color
        ' = "1st Custom Color" shows FirstCustomExteriorColor and not this question.
        If strInteriorColorValue = "1st Custom Color" Or
            strInteriorSashColorValue = "1st Custom Color" Or
            strInteriorFrameColorValue = "1st Custom Color" Or
            strInteriorFilmSashColorValue = "1st Custom Color" Or
            strInteriorFilmFrameColorValue = "1st Custom Color" Or
            strInteriorDLBbarColorValue = "1st Custom Color" Or
            strInteriorCasingColorValue = "1st Custom Color" Or
            strPocketFillerColorValue = "1st Custom Color" Or
            strInteriorFrameNosingCoverValue = "1st Custom Color" Or
            strScreenFrameColorValue = "1st Custom Color" And Not booInteriorObscure Or
            strScreenSashColorValue = "1st Custom Color" Or
            strWoodCounterGapCoverColor = "1st Custom Color" And strComponentParts = "Interior Part" Then
            ' Shown when at least one listed interior field picks the first custom colour.
            FirstCustomInteriorColor.Visible = True
        End If

        ' From the second slot on, the interior tests leave out the interior film sash and film
        ' frame values; only the first slot, the first colour code and the approval gate check
        ' them.
        If strInteriorColorValue = "2nd Custom Color" Or
            strInteriorSashColorValue = "2nd Custom Color" Or
            strInteriorFrameColorValue = "2nd Custom Color" Or
            strInteriorDLBbarColorValue = "2nd Custom Color" Or
            strInteriorCasingColorValue = "2nd Custom Color" Or
            strPocketFillerColorValue = "2nd Custom Color" Or
            strInteriorFrameNosingCoverValue = "2nd Custom Color" Or
            strScreenFrameColorValue = "2nd Custom Color" And Not booInteriorObscure Or
            strScreenSashColorValue = "2nd Custom Color" Or
            strWoodCounterGapCoverColor = "2nd Custom Color" And strComponentParts = "Interior Part" Then
            SecondCustomInteriorColor.Visible = True
        End If
        ' Third interior slot; same fields as the second.
        If strInteriorColorValue = "3rd Custom Color" Or
            strInteriorSashColorValue = "3rd Custom Color" Or
            strInteriorFrameColorValue = "3rd Custom Color" Or
            strInteriorDLBbarColorValue = "3rd Custom Color" Or
            strInteriorCasingColorValue = "3rd Custom Color" Or
            strPocketFillerColorValue = "3rd Custom Color" Or
            strInteriorFrameNosingCoverValue = "3rd Custom Color" Or
            strScreenFrameColorValue = "3rd Custom Color" And Not booInteriorObscure Or
            strScreenSashColorValue = "3rd Custom Color" Or
            strWoodCounterGapCoverColor = "3rd Custom Color" And strComponentParts = "Interior Part" Then
            ThirdCustomInteriorColor.Visible = True
        End If
        ' Fourth interior slot; same fields as the second.
        If strInteriorColorValue = "4th Custom Color" Or
            strInteriorSashColorValue = "4th Custom Color" Or
            strInteriorFrameColorValue = "4th Custom Color" Or
            strInteriorDLBbarColorValue = "4th Custom Color" Or
            strInteriorCasingColorValue = "4th Custom Color" Or
            strPocketFillerColorValue = "4th Custom Color" Or
            strInteriorFrameNosingCoverValue = "4th Custom Color" Or
            strScreenFrameColorValue = "4th Custom Color" And Not booInteriorObscure Or
            strScreenSashColorValue = "4th Custom Color" Or
            strWoodCounterGapCoverColor = "4th Custom Color" And strComponentParts = "Interior Part" Then
            FourthCustomInteriorColor.Visible = True
        End If
        ' Fifth interior slot; same fields as the second.
        If strInteriorColorValue = "5th Custom Color" Or
            strInteriorSashColorValue = "5th Custom Color" Or
            strInteriorFrameColorValue = "5th Custom Color" Or
            strInteriorDLBbarColorValue = "5th Custom Color" Or
            strInteriorCasingColorValue = "5th Custom Color" Or
            strPocketFillerColorValue = "5th Custom Color" Or
            strInteriorFrameNosingCoverValue = "5th Custom Color" Or
            strScreenFrameColorValue = "5th Custom Color" And Not booInteriorObscure Or
            strScreenSashColorValue = "5th Custom Color" Or
            strWoodCounterGapCoverColor = "5th Custom Color" And strComponentParts = "Interior Part" Then
            FifthCustomInteriorColor.Visible = True
        End If
        ' The interior gate adds Interior Frame Finish and Interior Sash Finish, which no numbered
        ' slot test reads, so a custom finish alone can show the approval question while no
        ' interior colour slot appears. Location is matched with Contains("Interior").
        If strInteriorColorValue.Contains("Custom") Or
            strInteriorSashColorValue.Contains("Custom") Or
            strInteriorFrameColorValue.Contains("Custom") Or
            strInteriorFilmSashColorValue.Contains("Custom") Or
            strInteriorFilmFrameColorValue.Contains("Custom") Or
            strInteriorDLBbarColorValue.Contains("Custom") Or
            strInteriorCasingColorValue.Contains("Custom") Or
            strPocketFillerColorValue.Contains("Custom") Or
            strInteriorFrameNosingCoverValue.Contains("Custom") Or
            strScreenFrameColorValue.Contains("Custom") And Not booInteriorObscure Or
            strScreenSashColorValue.Contains("Custom") Or
            strWoodCounterGapCoverColor.Contains("Custom") And strComponentParts.Contains("Interior") Or
            strInteriorFrameFinishColorValue.Contains("Custom") Or
            strInteriorSashFinishColorValue.Contains("Custom") Then
            ' Same approval flow as the exterior side, applied to the interior questions.
            If CC_IsInternal(SourceWindow) = True Then
                CustomInteriorColorApproval.Visible = True
                With SourceWindow
                    Dim Value As String
                    Dim strApprovedBy As String
                    ' Read with True, as on the exterior side; the Else branch reads it with
                    ' False.
                    Value = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Custom Interior Color Approval", True)
                    If CustomInteriorColorApprovedBy IsNot Nothing Then
                        ' Captured before any change, so an existing interior approver is kept.
                        strApprovedBy = CustomInteriorColorApprovedBy.CurrentStringValue
                        If Value = "Yes" Then
                            CustomInteriorColorApprovedBy.Visible = True
                            CustomInteriorColorApprovedBy.Locked = True
                            CustomInteriorColorApprovedBy.CommonLocked = 0
                            If strApprovedBy = "" Then
                                ' Stamped only when the field was empty on entry, the same rule as
                                ' the exterior approved-by field.
                                CustomInteriorColorApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                            End If
                            CustomInteriorColorApprovedByNotes.Visible = True
                            CustomInteriorColorApprovedByNotes.Locked = False
                            ' Notes open for editing only here, with CommonLocked 1 paired with
                            ' Locked False.
                            CustomInteriorColorApprovedByNotes.CommonLocked = 1

                            ' Both interior add-on questions appear once approval is "Yes",
                            ' whichever slot is in use.
                            CustomInteriorColorListAddon.Visible = True
                            CustomInteriorColorShipListAddon.Visible = True
                            ' Unlike the interior slot tests, the screen frame term here has no
                            ' booInteriorObscure condition, so any custom Screen Color value
                            ' counts.
                            If strInteriorColorValue = "1st Custom Color" Or
                    strInteriorSashColorValue = "1st Custom Color" Or
                    strInteriorFrameColorValue = "1st Custom Color" Or
                    strInteriorFilmSashColorValue = "1st Custom Color" Or
                    strInteriorFilmFrameColorValue = "1st Custom Color" Or
                    strInteriorDLBbarColorValue = "1st Custom Color" Or
                    strInteriorCasingColorValue = "1st Custom Color" Or
                    strPocketFillerColorValue = "1st Custom Color" Or
                    strInteriorFrameNosingCoverValue = "1st Custom Color" Or
                    strScreenFrameColorValue = "1st Custom Color" Or
                    strScreenSashColorValue = "1st Custom Color" Or
                    strWoodCounterGapCoverColor = "1st Custom Color" And strComponentParts = "Interior Part" Then
                                FirstCustomInteriorMilenixColorCode.Visible = True
                            End If

                            ' The second to fifth interior colour code tests leave out the
                            ' interior film values, matching the second to fifth interior slot
                            ' tests.
                            If strInteriorColorValue = "2nd Custom Color" Or
                    strInteriorSashColorValue = "2nd Custom Color" Or
                    strInteriorFrameColorValue = "2nd Custom Color" Or
                    strInteriorDLBbarColorValue = "2nd Custom Color" Or
                    strInteriorCasingColorValue = "2nd Custom Color" Or
                    strPocketFillerColorValue = "2nd Custom Color" Or
                    strInteriorFrameNosingCoverValue = "2nd Custom Color" Or
                    strScreenFrameColorValue = "2nd Custom Color" Or
                    strScreenSashColorValue = "2nd Custom Color" Or
                    strWoodCounterGapCoverColor = "2nd Custom Color" And strComponentParts = "Interior Part" Then
                                SecondCustomInteriorMilenixColorCode.Visible = True
                            End If

                            If strInteriorColorValue = "3rd Custom Color" Or
                                strInteriorSashColorValue = "3rd Custom Color" Or
                                strInteriorFrameColorValue = "3rd Custom Color" Or
                                strInteriorDLBbarColorValue = "3rd Custom Color" Or
                                strInteriorCasingColorValue = "3rd Custom Color" Or
                                strPocketFillerColorValue = "3rd Custom Color" Or
                                strInteriorFrameNosingCoverValue = "3rd Custom Color" Or
                                strScreenFrameColorValue = "3rd Custom Color" Or
                                strScreenSashColorValue = "3rd Custom Color" Or
                                strWoodCounterGapCoverColor = "3rd Custom Color" And strComponentParts = "Interior Part" Then
                                ThirdCustomInteriorMilenixColorCode.Visible = True
                            End If

                            If strInteriorColorValue = "4th Custom Color" Or
                    strInteriorSashColorValue = "4th Custom Color" Or
                    strInteriorFrameColorValue = "4th Custom Color" Or
                    strInteriorDLBbarColorValue = "4th Custom Color" Or
                    strInteriorCasingColorValue = "4th Custom Color" Or
                    strPocketFillerColorValue = "4th Custom Color" Or
                    strInteriorFrameNosingCoverValue = "4th Custom Color" Or
                    strScreenFrameColorValue = "4th Custom Color" Or
                    strScreenSashColorValue = "4th Custom Color" Or
                    strWoodCounterGapCoverColor = "4th Custom Color" And strComponentParts = "Interior Part" Then
                                FourthCustomInteriorMilenixColorCode.Visible = True
                            End If

                            If strInteriorColorValue = "5th Custom Color" Or
                    strInteriorSashColorValue = "5th Custom Color" Or
                    strInteriorFrameColorValue = "5th Custom Color" Or
                    strInteriorDLBbarColorValue = "5th Custom Color" Or
                    strInteriorCasingColorValue = "5th Custom Color" Or
                    strPocketFillerColorValue = "5th Custom Color" Or
                    strInteriorFrameNosingCoverValue = "5th Custom Color" Or
                    strScreenFrameColorValue = "5th Custom Color" Or
                    strScreenSashColorValue = "5th Custom Color" Or
                    strWoodCounterGapCoverColor = "5th Custom Color" And strComponentParts = "Interior Part" Then
                                FifthCustomInteriorMilenixColorCode.Visible = True
                            End If
                        ElseIf Value = "No" Then
                            ' A "No" clears the interior approver; any other answer leaves it.
                            CustomInteriorColorApprovedBy.CurrentStringValue = ""
                        End If
                    End If
                End With
            Else
                ' Non-internal users see only an interior approval already on record, with both
                ' questions locked.
                With SourceWindow
                    ' Read with False, as in the exterior Else branch.
                    If GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Custom Interior Color Approval", False) = "Yes" Then
                        CustomInteriorColorApprovedBy.Visible = True
                        CustomInteriorColorApprovedBy.Locked = True
                        CustomInteriorColorApprovedBy.CommonLocked = 0
                        CustomInteriorColorApprovedByNotes.Visible = True
                        CustomInteriorColorApprovedByNotes.Locked = True
                        CustomInteriorColorApprovedByNotes.CommonLocked = 0
                    End If
                End With
            End If
        End If

        ' Each guarded question and CustomInteriorColor is validated here, whether or not it was
        ' made visible. These calls come only after all the visibility, lock and value changes
        ' above. CustomExteriorColor and the vendor, vendor quote and lead time questions are not
        ' among them.
        ValidateCurrentQuestion(FirstCustomExteriorColor)
        ValidateCurrentQuestion(SecondCustomExteriorColor)
        ValidateCurrentQuestion(ThirdCustomExteriorColor)
        ValidateCurrentQuestion(FourthCustomExteriorColor)
        ValidateCurrentQuestion(FifthCustomExteriorColor)
        ValidateCurrentQuestion(FirstCustomExteriorMilenixColorCode)
        ValidateCurrentQuestion(SecondCustomExteriorMilenixColorCode)
        ValidateCurrentQuestion(ThirdCustomExteriorMilenixColorCode)
        ValidateCurrentQuestion(FourthCustomExteriorMilenixColorCode)
        ValidateCurrentQuestion(FifthCustomExteriorMilenixColorCode)
        ValidateCurrentQuestion(FirstCustomInteriorMilenixColorCode)
        ValidateCurrentQuestion(SecondCustomInteriorMilenixColorCode)
        ValidateCurrentQuestion(ThirdCustomInteriorMilenixColorCode)
        ValidateCurrentQuestion(FourthCustomInteriorMilenixColorCode)
        ValidateCurrentQuestion(FifthCustomInteriorMilenixColorCode)
        ValidateCurrentQuestion(CustomExteriorColorApproval)
        ValidateCurrentQuestion(CustomExteriorColorApprovedBy)
        ValidateCurrentQuestion(CustomExteriorColorApprovedByNotes)
        ValidateCurrentQuestion(CustomExteriorColorListAddon)
        ValidateCurrentQuestion(CustomExteriorColorShipListAddon)

        ' The interior group follows the same order as the exterior group, with
        ' CustomInteriorColor added at its head.
        ValidateCurrentQuestion(CustomInteriorColor)
        ValidateCurrentQuestion(FirstCustomInteriorColor)
        ValidateCurrentQuestion(SecondCustomInteriorColor)
        ValidateCurrentQuestion(ThirdCustomInteriorColor)
        ValidateCurrentQuestion(FourthCustomInteriorColor)
        ValidateCurrentQuestion(FifthCustomInteriorColor)
        ValidateCurrentQuestion(CustomInteriorColorApproval)
        ValidateCurrentQuestion(CustomInteriorColorApprovedBy)
        ValidateCurrentQuestion(CustomInteriorColorApprovedByNotes)
        ValidateCurrentQuestion(CustomInteriorColorListAddon)
        ValidateCurrentQuestion(CustomInteriorColorShipListAddon)

    End Sub
#End Region

End Class
