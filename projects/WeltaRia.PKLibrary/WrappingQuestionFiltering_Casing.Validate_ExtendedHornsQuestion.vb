' Decides which Casing-Jambs-Trim questions and answers to show for a sub-mull group of units.
' Each Validate_ method reads saved backend answers from SourceWrap and scans every unit in
' oSMG.WIDs to set flags. It then turns the question's Visible on or off and shows or hides
' individual answers. Later steps override earlier ones, so the order of checks decides the
' outcome. Most methods finish with ValidateInternalAnswers and/or ValidateCurrentQuestion on the
' adjusted question. Custom Horn Size and Sill Nosing Cut Back Size read the saved Extended Horns
' answer, so they follow whatever value is stored there.
Imports WeltaRia
Imports WeltaRia.VSAWrapping

Partial Public Class WrappingQuestionFiltering_Casing
    Inherits VSAPKLibrary

#Region "Casing-Jambs-Trim : Extended Horns"


    ''' <summary>
    ''' Only ever switches ExtendedHorns.Visible on (the first block) or off (the later blocks); it
    ''' never resets it first. The final visibility is whatever the question held on entry, modified
    ''' by these steps in order.
    ''' </summary>
    Private Sub Validate_ExtendedHornsQuestion(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByVal SillNosing As Question, ByRef ExtendedHorns As Question)
        ' A group without this question has nothing to validate, so the method returns before any
        ' answer lookup.
        If ExtendedHorns Is Nothing Then Exit Sub

        Dim bExteriorCasingOn As Boolean = False
        Dim bBrickmouldOn As Boolean = False
        Dim bFinwidth As Boolean = False
        Dim bInterior As Boolean = False
        Dim bExtendedHorns As Boolean = False
        Dim bAnyForgent As Boolean = False
        Dim bExterior As Boolean = False
        Dim bLinealBulkProduct As Boolean = False
        Dim bComponentPartsOnly As Boolean = False
        Dim bSlidingDoor As Boolean = False
        Dim bSteel As Boolean = False
        Dim strSillNosingTypeOnUnit As String = ""
        Dim strSillNosingTypeOnMull As String = ""
        Dim istrSillSelkection As String = ""
        Dim strConstructionType As String

        Dim istrSashMaterial As String
        Dim strExtendHornSelection As String = ""
        ' The unit-level Sill Nosing and Door Sill values and the casing selection are read once
        ' from SourceWrap, before the per-unit scan. The loop below combines them with per-unit
        ' checks.
        strSillNosingTypeOnUnit = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Sill Nosing")
        strSillNosingTypeOnMull = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Door Sill")
        istrSillSelkection = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Exterior Casing/Accessories")
        strExtendHornSelection = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Floor Sill on Bottommost Window(s)")


        ' Each flag is sticky. One matching unit in the group is enough to set it, and no later
        ' unit clears it.
        For i As Int32 = 0 To oSMG.WIDs.Count - 1
            strConstructionType = GetQuestionCurrentBackEndValue(oSMG.WIDs.Item(i), "Unit", "Construction Type")
            istrSashMaterial = GetQuestionCurrentBackEndValue(oSMG.WIDs.Item(i), "Unit", "Sash Material")
            If strConstructionType = "Finished Frame" Then bExteriorCasingOn = True
            ' bInterior is set only for non-vinyl units that are exterior or sliding doors, and
            ' bSlidingDoor is recorded only inside that case. A vinyl sliding door leaves both
            ' flags False.
            If Not CC_IsVinyl(oSMG.WIDs.Item(i)) And (CC_IsExteriorDoor(oSMG.WIDs.Item(i)) Or CC_IsSlidingDoor(oSMG.WIDs.Item(i))) Then
                bInterior = True
                If CC_IsSlidingDoor(oSMG.WIDs.Item(i)) Then bSlidingDoor = True
            End If
            ' Nested single-line If. A folding unit sets bBrickmouldOn only when a Door Sill value
            ' is chosen and it does not contain "Recessed". For example, Door Sill "" leaves the
            ' flag False.
            If CC_IsFoldingDoorOrWindow(oSMG.WIDs.Item(i)) Then If Not (strSillNosingTypeOnMull = "" Or strSillNosingTypeOnMull.Contains("Recessed")) Then bBrickmouldOn = True
            If CC_IsLinealBulkParts(oSMG.WIDs.Item(i)) Then bLinealBulkProduct = True
            If CC_IsComponentParts(oSMG.WIDs.Item(i)) Then bComponentPartsOnly = True
            If CC_IsVinyl(oSMG.WIDs.Item(i)) Then bFinwidth = True
            If CC_IsVivante(oSMG.WIDs.Item(i)) Then bExtendedHorns = True
            If CC_IsVistaLuxe(oSMG.WIDs.Item(i)) Then bExterior = True
            If CC_IsAnyForgent(oSMG.WIDs.Item(i)) Then bAnyForgent = True
            If istrSashMaterial.Contains("Steel") Then bSteel = True
        Next

        ' Both halves must hold. First, either a sill nosing other than the four excluded values
        ' is chosen, or one of the three unit flags forces it. Second, SillNosing is already
        ' visible or the same flags apply. Example: Sill Nosing "" with no flags fails the first
        ' half, and Visible is left unchanged.
        If (Not (strSillNosingTypeOnUnit = "No Sill Nosing" Or strSillNosingTypeOnUnit = "" Or strSillNosingTypeOnUnit = "2"" Offset Frame Adapter (BU375)" Or _
              strSillNosingTypeOnUnit = "Exterior Frame Extrusion Sill Nosing") Or bExteriorCasingOn Or (bInterior And Not strSillNosingTypeOnMull = "No Sill") Or bBrickmouldOn) AndAlso _
              (SillNosing.Visible = True Or bExteriorCasingOn Or (bInterior And Not strSillNosingTypeOnMull = "No Sill") Or bBrickmouldOn) Then
            ExtendedHorns.Visible = True
        End If
        ' Runs after the show step, so component parts on a door, or VistaLuxe without brickmould
        ' or sliding door, hides the question even when the block above just showed it.
        If ((bComponentPartsOnly And bInterior) Or (bExterior And Not (bBrickmouldOn Or bSlidingDoor))) Then ExtendedHorns.Visible = False


        ' Vivante units limit the answers to "No" alone. Later answer hides can only remove
        ' answers, so "No" stays the only choice unless the ValidateInternalAnswers call at the
        ' end changes it.
        If bExtendedHorns = True Then
            ExtendedHorns.HideAllAnswers()
            ExtendedHorns.Answers.Item("No").Visible = True
        End If
        ' Any real casing selection (anything except "No Casing" or empty) removes "Cut Flush with
        ' Box". The Nothing check lets the question exist without that answer.
        If Not (istrSillSelkection = "No Casing" Or istrSillSelkection = "") Then
            If Not ExtendedHorns.Answers.Item("Cut Flush with Box") Is Nothing Then ExtendedHorns.Answers.Item("Cut Flush with Box").Visible = False
        End If
        ' Same casing test as above, widened by bFinwidth: a vinyl unit also removes "Cut Sill
        ' Nosing Back from Box", even with no casing.
        If (Not (istrSillSelkection = "No Casing" Or istrSillSelkection = "")) Or (bFinwidth) Then
            If Not ExtendedHorns.Answers.Item("Cut Sill Nosing Back from Box") Is Nothing Then ExtendedHorns.Answers.Item("Cut Sill Nosing Back from Box").Visible = False
        End If

        If bSteel = True Then
            ExtendedHorns.HideAllAnswers()
            ExtendedHorns.Answers.Item("No").Visible = True
        End If
        ' Names collected here are passed to ValidateInternalAnswers; Forgent units add "Custom".
        Dim c_Extendedhorns_internalAnswersToHide As New List(Of String)
        If bAnyForgent Then c_Extendedhorns_internalAnswersToHide.Add("Custom")

        ' Any non-empty Floor Sill on Bottommost Window(s) value again limits the answers to "No".
        ' This undoes any answer-level changes made above.
        If strExtendHornSelection <> "" Then
            ExtendedHorns.HideAllAnswers()
            ExtendedHorns.Answers.Item("No").Visible = True
        End If

        ' Last visibility check: lineal bulk product hides the question regardless of every
        ' earlier step.
        If bLinealBulkProduct Then
            ExtendedHorns.Visible = False
        End If

        ' Uses the first unit in oSMG.WIDs as the reference for internal answers, so the group is
        ' expected to hold at least one unit.
        ValidateInternalAnswers(oSMG.WIDs.Item(0), ExtendedHorns, c_Extendedhorns_internalAnswersToHide)
        ValidateCurrentQuestion(ExtendedHorns)
    End Sub


    ''' <summary>
    ''' Shows the size question only when the stored Extended Horns answer is "Custom". The result
    ''' depends on Extended Horns already being saved in SourceWrap.
    ''' </summary>
    Private Sub Validate_CustomExtendedHornsSize(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef CustomHornSize As Question)
        If CustomHornSize Is Nothing Then Exit Sub
        Dim strExtendHornSelection As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Extended Horns")
        If strExtendHornSelection = "Custom" Then
            CustomHornSize.Visible = True
        End If
        ValidateCurrentQuestion(CustomHornSize)
    End Sub

    ''' <summary>
    ''' Mirrors the custom-size check: the cut-back size question appears only for the "Cut Sill
    ''' Nosing Back from Box" Extended Horns answer.
    ''' </summary>
    Private Sub Validate_SillNosingCutBackSize(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef SillNosingCutBackSize As Question)
        If SillNosingCutBackSize Is Nothing Then Exit Sub
        Dim strExtendHornSelection As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Extended Horns")
        If strExtendHornSelection = "Cut Sill Nosing Back from Box" Then
            SillNosingCutBackSize.Visible = True
        End If
        ValidateCurrentQuestion(SillNosingCutBackSize)
    End Sub
#End Region

#Region "Casing-Jambs-Trim : Apply Exterior Casing"

    ''' <summary>
    ''' Builds two flags that decide answer visibility. bNeedToHideNoAnswer removes "No", and
    ''' bNeedToChangeValuetoYes removes "Yes". Because of how bNeedToHideNoAnswer is set, the two
    ''' are never both True. Special cases (WP180 Brickmould, part-only products, back-order) are
    ''' applied afterwards.
    ''' </summary>
    Private Sub Validate_ApplyExteriorCasingQuestion(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef ApplyExteriorCasing As Question)
        If ApplyExteriorCasing Is Nothing Then Exit Sub
        'Variables
        Dim bNeedToHideNoAnswer As Boolean = False
        Dim bNeedToChangeValuetoYes As Boolean = False
        Dim bForgent As Boolean
        Dim bWindquest As Boolean
        Dim bTeutonic As Boolean
        Dim bInterior As Boolean

        Dim bVinyl As Boolean
        Dim bComponentParts As Boolean
        Dim bLinealBulkProduct As Boolean

        Dim bNoSill As Boolean
        Dim bComponentPartsBackOrder As Boolean

        Dim bOtherShape As Boolean
        Dim bComponentPartsSillOnly As Boolean

        Dim bSlidingDoor As Boolean
        Dim strSillNosingTypeOnUnit As String
        Dim strExteriorCasingType As String
        Dim strReplacementPrep As String
        Dim strExtendedHorns As String
        Dim strPlacement As String

        Dim c_ApplyExteriorCasing_InternalAnswersToHide As New List(Of String)
        Dim oWindowList As New WindowList
        strSillNosingTypeOnUnit = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Sill Nosing")
        strExteriorCasingType = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Exterior Casing/Accessories")
        strExtendedHorns = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Extended Horns")
        strPlacement = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Casing Placement")
        'Check for replacement unit options

        bNoSill = False
        bInterior = False
        bSlidingDoor = False
        bVinyl = False
        bComponentParts = False
        bComponentPartsSillOnly = False
        bLinealBulkProduct = False
        ' Replacement Prep is fetched through the question object itself rather than by group and
        ' question name as on the lines above.
        strReplacementPrep = GetQuestionCurrentBackEndValue(SourceWrap.QuestionGroups.Item("Casing-Jambs-Trim").Questions.Item("Replacement Prep"))
        bWindquest = False
        bForgent = False
        bTeutonic = False
        bComponentPartsBackOrder = False
        bOtherShape = False
        For i As Integer = 0 To oSMG.WIDs.Count - 1
            Dim strSeriesName As String = oSMG.WIDs.Item(i).SeriesName.ToString
            If strSeriesName = "Windquest Series" Then bWindquest = True
            If strSeriesName = "Forgent Series" Then bForgent = True
            If strSeriesName = "Teutonic Series" Then bTeutonic = True
            ' Despite its name, this holds each unit's Model value. A "Replacement : 3 1/4" Frame"
            ' model marks the group as bNoSill.
            Dim ReplacementPrep As Object = GetQuestionCurrentBackEndValue(oSMG.WIDs.Item(i), "Unit", "Model")
            If ReplacementPrep = "Replacement : 3 1/4"" Frame" Then bNoSill = True
            If CC_IsExteriorDoor(oSMG.WIDs.Item(i)) Then bInterior = True
            If CC_IsSlidingDoor(oSMG.WIDs.Item(i)) Then bSlidingDoor = True
            If CC_IsVinyl(oSMG.WIDs.Item(i)) Then bVinyl = True
            If CC_IsComponentParts(oSMG.WIDs.Item(i)) Then bComponentParts = True
            If CC_IsLinealBulkParts(oSMG.WIDs.Item(i)) Then bLinealBulkProduct = True
            If CC_IsComponentPartsSillOnly(oSMG.WIDs.Item(i)) Then bComponentPartsSillOnly = True
            If CC_IsAuthComponentBackOrder(oSMG.WIDs.Item(i)) Then bComponentPartsBackOrder = True
            If CC_IsOtherShape(oSMG.WIDs.Item(i)) Then bOtherShape = True
        Next
        ' Mull rules apply only when the group has mulls; MullTypes.None entries are skipped.
        If (Not oSMG.Mulls Is Nothing AndAlso oSMG.Mulls.Count > 0) Then
            For Each oMull As WeltaRia.Mull In oSMG.Mulls
                If oMull.MullType <> MullTypes.None Then
                    ' For Windquest, any real mull that is not a Jamb_Interlock with a "Standard
                    ' Mull" option, or that has no option selected, sets the flag. The Head_Sill
                    ' check below is not applied to Windquest.
                    If bWindquest = True Then
                        If oMull.MullType <> MullTypes.Jamb_Interlock OrElse oMull.SelectedMullOption Is Nothing OrElse oMull.SelectedMullOption.BackendName <> "Standard Mull" Then
                            bNeedToChangeValuetoYes = True
                        End If
                    ElseIf oMull.MullType = MullTypes.Head_Sill Then
                        ' Outside Windquest, only Head_Sill mulls matter, and they set the flag
                        ' unless their selected option's backend name contains "Corner".
                        If oMull.SelectedMullOption Is Nothing OrElse Not oMull.SelectedMullOption.BackendName.Contains("Corner") Then
                            bNeedToChangeValuetoYes = True
                        End If
                    End If
                End If
            Next
        End If
        ' Teutonic puts "Yes" on the internal-hide list for ValidateInternalAnswers; it does not
        ' hide the answer directly.
        If bTeutonic = True Then
            c_ApplyExteriorCasing_InternalAnswersToHide.Add("Yes")

        End If
        ' With no casing, "Casing Prep Only" or empty casing, the question appears only if a sill
        ' nosing other than "No Sill Nosing" is chosen. The flag checks in the Else branch are
        ' skipped in that case.
        If strExteriorCasingType = "No Casing" Or strExteriorCasingType = "Casing Prep Only" Or strExteriorCasingType = "" Then
            If strSillNosingTypeOnUnit <> "No Sill Nosing" And strSillNosingTypeOnUnit <> "" Then ApplyExteriorCasing.Visible = True
        Else
            ApplyExteriorCasing.Visible = True
            ' VB's And binds tighter than Or, so the door/vinyl test reads (bInterior Or
            ' bSlidingDoor) And bVinyl. Example: a vinyl sliding door sets the flag, but a
            ' non-vinyl one does not.
            If bNoSill = True Or (bInterior = True Or bSlidingDoor = True) And bVinyl = True Or strReplacementPrep.Contains("Remove Fin") Or strExteriorCasingType = "Frame Expander" Or strExteriorCasingType = "2"" Offset Frame Adapter (BU374)" Then
                bNeedToChangeValuetoYes = True
            Else
                If bWindquest = True And strExteriorCasingType.Contains("Brickmould") = False Then
                    bNeedToChangeValuetoYes = True
                ElseIf bForgent = True Then
                    bNeedToChangeValuetoYes = True
                ElseIf strExteriorCasingType = "Flat Casing (BU916)" Or strExteriorCasingType = "Stucco Return (BU910)" Or strExteriorCasingType = "Flat Casing (BU911)" Or strExteriorCasingType = "3"" Flat Trim (BU944)" Then
                    bNeedToChangeValuetoYes = True
                End If
            End If
        End If
        ' Vinyl units with a "6" on Each Side" or "Custom" horn answer set the flag even when the
        ' casing branch above did not.
        If (bVinyl = True) Then
            If (strExtendedHorns = "6"" on Each Side" Or strExtendedHorns = "Custom") Then
                bNeedToChangeValuetoYes = True
            End If
        End If

        ' "No" is hidden only for "No Head" placements where the flag above stayed False. For
        ' example, a "No Head" placement with a Forgent unit keeps "No" and loses "Yes" instead.
        If strPlacement.Contains("No Head") Then
            If bNeedToChangeValuetoYes = False Then bNeedToHideNoAnswer = True
        End If

        ' Answer hides happen only on a visible question; a hidden question keeps its answers
        ' untouched.
        If ApplyExteriorCasing.Visible = True Then
            If bNeedToHideNoAnswer = True Then
                If Not ApplyExteriorCasing.Answers.Item("No") Is Nothing Then ApplyExteriorCasing.Answers.Item("No").Visible = False
            End If
            If bNeedToChangeValuetoYes = True Then
                If Not ApplyExteriorCasing.Answers.Item("Yes") Is Nothing Then ApplyExteriorCasing.Answers.Item("Yes").Visible = False
            End If
        End If
        'WP180 Brickmould
        If strExteriorCasingType = "WP180 Brickmould" Then
            ' WP180 Brickmould overrides the hides above and leaves "Yes" as the only shown
            ' answer.
            ApplyExteriorCasing.HideAllAnswers()
            ApplyExteriorCasing.Answers.Item("Yes").Visible = True
        End If
        ' Component parts, lineal bulk, sill-only parts or other shapes hide the question after
        ' all answer work, so they win over the WP180 case too.
        If Not ApplyExteriorCasing Is Nothing AndAlso (bComponentParts = True Or bLinealBulkProduct = True Or bComponentPartsSillOnly = True Or bOtherShape = True) Then

            ApplyExteriorCasing.Visible = False
        End If
        ' VisibleAnswerCount is checked before "Component Back-Order" is turned on. A hidden
        ' question, or one left with no answers, never gains that answer.
        If ApplyExteriorCasing.VisibleAnswerCount = 0 Or ApplyExteriorCasing.Visible = False Then
            If Not ApplyExteriorCasing.Answers.Item("Component Back-Order") Is Nothing Then ApplyExteriorCasing.Answers.Item("Component Back-Order").Visible = False
        Else
            If Not ApplyExteriorCasing.Answers.Item("Component Back-Order") Is Nothing Then
                ApplyExteriorCasing.Answers.Item("Component Back-Order").Visible = True
                ' After showing "Component Back-Order", its name also goes on the internal-hide
                ' list, so ValidateInternalAnswers makes the final call for the first unit.
                c_ApplyExteriorCasing_InternalAnswersToHide.Add("Component Back-Order")
            End If
        End If
        ValidateInternalAnswers(oSMG.WIDs.Item(0), ApplyExteriorCasing, c_ApplyExteriorCasing_InternalAnswersToHide)
        ValidateCurrentQuestion(ApplyExteriorCasing)
    End Sub
#End Region
#Region "Casing-Jambs-Trim: End Caps"
    ''' <summary>
    ''' Shows End Caps only for non-vinyl component-part casing with a matching piece and sill
    ''' nosing code. It returns early, without ValidateCurrentQuestion, when bExtCasing is False.
    ''' </summary>
    Private Sub Validate_EndCapsQuestion(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef EndCaps As Question)
        If EndCaps Is Nothing Then Exit Sub
        Dim bExtCasing As Boolean = False
        Dim bVinyl As Boolean = False

        Dim strSillNosing As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Sill Nosing")
        Dim strWhichPiece As String = ""

        Dim oWin As Window
        ' Each pass overwrites both flags instead of OR-ing them, so after the loop they hold the
        ' last unit's values.
        For Each oWin In oSMG.WIDs
            bExtCasing = CC_IsComponentPartsExtCasing(oWin)
            bVinyl = CC_IsVinyl(oWin)
        Next
        ' Likewise strWhichPiece ends holding the last unit's "Which Piece" value.
        For ctr As Int32 = 0 To oSMG.WIDs.Count - 1
            strWhichPiece = GetQuestionCurrentBackEndValue(oSMG.WIDs.Item(ctr), "Unit", "Which Piece")
        Next
        If bExtCasing = False Then Exit Sub

        If bExtCasing = True And bVinyl = False Then
            ' The piece must be "Complete Set" or "Sill", and the sill nosing must contain one of
            ' three codes. For example, "Sill" with a nosing containing "B8310" shows the
            ' question.
            If (strWhichPiece = "Complete Set" Or strWhichPiece = "Sill") And (strSillNosing.Contains("B8309") Or strSillNosing.Contains("B8310") Or strSillNosing.Contains("B8321")) Then
                EndCaps.Visible = True
            End If
        End If

        ValidateCurrentQuestion(EndCaps, SourceWrap, oSMG)
    End Sub
#End Region

#Region "Casing-Jambs-Trim: Prep Brickmould for J-Channel"
    ''' <summary>
    ''' strSeries is passed in by the caller rather than read from the units here.
    ''' </summary>
    Private Sub Validate_PrepBrickmouldforJchannel(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByVal strSeries As String, ByRef PrepBrickmouldforJchannel As Question)
        If PrepBrickmouldforJchannel Is Nothing Then
            Exit Sub
        End If
        ' Only Latitude and Teutonic series can show this question, and only for casing names
        ' containing "Brickmould" or "Flat Casing".
        If strSeries = "Latitude Series" Or strSeries = "Teutonic Series" Then
            Dim strSilCasingType As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Exterior Casing/Accessories")
            If strSilCasingType.Contains("Brickmould") Or strSilCasingType.Contains("Flat Casing") Then
                PrepBrickmouldforJchannel.Visible = True
            End If
        End If
        ' Teutonic removes "Yes" whether or not the question was made visible.
        If strSeries = "Teutonic Series" Then
            PrepBrickmouldforJchannel.Answers.SetVisible(False, "Yes")
        End If
        ValidateCurrentQuestion(PrepBrickmouldforJchannel, SourceWrap, oSMG)
    End Sub
#End Region


#Region "Casing-Jambs-Trim: Prep for Installation"
    ''' <summary>
    ''' Per-unit scans set flags for the series gate. The answer set, product type and part checks
    ''' then use only the first unit.
    ''' </summary>
    Private Sub Validate_PrepForInstallation(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByVal strSeries As String, ByRef PrepInstallation As Question)
        If PrepInstallation Is Nothing Then
            Exit Sub
        End If
        ' The 4500 check is taken from the first unit only, not from every unit in the group.
        Dim b4500 As Boolean = CC_Is4500(oSMG.WIDs.Item(0))
        Dim bSlidingDoorCount As Boolean = False
        Dim bSlidingDoorPanels As Boolean = False
        Dim bBowBay As Boolean = False
        Dim bSlidingDoorTransom As Boolean = False
        Dim bSlidFSCSlidingDoor As Boolean = False
        Dim bSlidFSCSlidingDoortransom As Boolean = False
        For i As Int32 = 0 To oSMG.WIDs.Count - 1
            Dim strProductModel As Object = GetQuestionCurrentBackEndValue(oSMG.WIDs.Item(i), "Unit", "Model")
            ' The model value is declared As Object, so Contains is resolved at run time. Any
            ' model containing "Replacement" sets bSlidingDoorCount.
            If strProductModel.contains("Replacement") Then bSlidingDoorCount = True
            If CC_IsBowBay(oSMG.WIDs.Item(i)) Then bBowBay = True
            If CC_IsSlidingDoorTransom(oSMG.WIDs.Item(i)) Then bSlidingDoorTransom = True
            If CC_IsSlidingDoor(oSMG.WIDs.Item(i)) Then
                Dim PanelCount As Single = 0
                ' PanelCount stays 0 when the unit has no parent windowset or no "Number of Panels
                ' Wide" layout question. In that case the 1-4 range test below fails.
                If Not oSMG.WIDs.Item(i).ParentWindowset Is Nothing AndAlso Not oSMG.WIDs.Item(i).ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing Then
                    PanelCount = oSMG.WIDs.Item(i).ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
                End If
                If PanelCount = 1 Or PanelCount = 2 Or PanelCount = 3 Or PanelCount = 4 Then
                    bSlidingDoorPanels = True

                End If
            End If
            If CC_IsFSCSlidingDoor(oSMG.WIDs.Item(i)) Then bSlidFSCSlidingDoor = True
            If CC_IsFSCSlidingDoorTransom(oSMG.WIDs.Item(i)) Then bSlidFSCSlidingDoortransom = True
        Next
        ' Gate reads: a listed series, or a 4500 unit with a 1-4 panel sliding door or sliding
        ' door transom, or any FSC sliding door/transom. Example: a 4500 unit with a 2-panel door
        ' passes whatever strSeries is.
        If strSeries = "Latitude Series" Or strSeries = "Windquest Series" Or strSeries = "Forgent Series" Or (b4500 = True And (bSlidingDoorPanels = True Or bSlidingDoorTransom = True) Or (bSlidFSCSlidingDoor = True Or bSlidFSCSlidingDoortransom = True)) Then
            Dim bComponentParts As Boolean = False
            Dim bComponentPartsExtensionJambs As Boolean = False
            Dim bLinealBulkProduct As Boolean = False
            Dim strProductType As String = oSMG.WIDs.Item(0).ProductType.ToString
            If CC_IsComponentParts(oSMG.WIDs.Item(0)) Then bComponentParts = True
            If CC_IsComponentPartsExtensionJambs(oSMG.WIDs.Item(0)) Then bComponentPartsExtensionJambs = True
            If CC_IsLinealBulkParts(oSMG.WIDs.Item(0)) Then bLinealBulkProduct = True

            PrepInstallation.Visible = True
            ' All answers are hidden first, so only the answers re-shown by the branch below
            ' remain.
            PrepInstallation.HideAllAnswers()
            If strSeries = "Forgent Series" Or (bSlidFSCSlidingDoor = True Or bSlidFSCSlidingDoortransom = True) Then
                If Not PrepInstallation.Answers.Item("Yes") Is Nothing Then PrepInstallation.Answers.Item("Yes").Visible = True
                If Not PrepInstallation.Answers.Item("No (with Integral Fin)") Is Nothing Then PrepInstallation.Answers.Item("No (with Integral Fin)").Visible = True
                ' When translation is allowed for the first unit, a current answer of plain "No"
                ' is moved to "No (with Integral Fin)", but only if that answer exists and was
                ' just made visible.
                If ((strSeries = "Forgent Series" AndAlso QATranslate_IsTranslateAllowed(oSMG.WIDs(0), 28)) Or ((bSlidFSCSlidingDoor = True Or bSlidFSCSlidingDoortransom = True) AndAlso QATranslate_IsTranslateAllowed(oSMG.WIDs(0), 59))) Then
                    If Not PrepInstallation.CurrentAnswer Is Nothing Then
                        If PrepInstallation.CurrentAnswerBackendName = "No" Then
                            If Not PrepInstallation.Answers.Item("No (with Integral Fin)") Is Nothing AndAlso PrepInstallation.Answers.Item("No (with Integral Fin)").Visible = True Then
                                PrepInstallation.CurrentAnswer = PrepInstallation.Answers.Item("No (with Integral Fin)")
                            End If
                        End If
                    End If
                End If
            ElseIf bSlidingDoorCount = True Then
                If Not PrepInstallation.Answers.Item("Yes") Is Nothing Then PrepInstallation.Answers.Item("Yes").Visible = True
                If Not PrepInstallation.Answers.Item("No") Is Nothing Then PrepInstallation.Answers.Item("No").Visible = True
            ElseIf bBowBay = True Then
                If Not PrepInstallation.Answers.Item("No") Is Nothing Then PrepInstallation.Answers.Item("No").Visible = True
            Else
                If Not PrepInstallation.Answers.Item("Yes") Is Nothing Then PrepInstallation.Answers.Item("Yes").Visible = True
                If Not PrepInstallation.Answers.Item("No") Is Nothing Then PrepInstallation.Answers.Item("No").Visible = True
            End If
            ' Swinging-door product types lose "Yes" after any branch, including the Forgent/FSC
            ' one.
            If strProductType.Contains("SwingingDoor") Then
                If Not PrepInstallation.Answers.Item("Yes") Is Nothing Then PrepInstallation.Answers.Item("Yes").Visible = False
            End If
            ' Component parts or lineal bulk hide the question, except that extension-jamb
            ' component parts bring it back.
            If bComponentParts = True Or bLinealBulkProduct = True Then
                PrepInstallation.Visible = False
                If bComponentPartsExtensionJambs = True Then
                    PrepInstallation.Visible = True
                End If
            End If
        End If
        ' Runs even when the series gate failed, so the question is still validated with whatever
        ' visibility it had on entry.
        ValidateCurrentQuestion(PrepInstallation, SourceWrap, oSMG)
    End Sub
#End Region
End Class
