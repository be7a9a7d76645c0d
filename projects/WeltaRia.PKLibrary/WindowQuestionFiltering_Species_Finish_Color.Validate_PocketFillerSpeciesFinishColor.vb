' Decides which species, finish and color answers are shown on a window's Species-Finish-Color
' questions. Each validator works out a rule ID from product checks and current back-end values.
' It hides every answer on the species question, then re-shows each answer for which
' PK_LookupAttribute on table "76" with that rule ID and the answer's back-end name returns
' "True". The pocket filler and nosing cover validators also show a color question and filter its
' answers through ValidateColorAnswersFromTable when the finish is one of six listed values. Each
' validator calls ValidateCurrentQuestion after all visibility changes. The extension jamb
' validator then copies one window's species to the other windows of its group and locks them.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports ZALDETIA.Language
Imports ZALDETIA.Protocol.BackEnd
Imports ZALDETIA.Protocol.Common
Imports ZALDETIA.Protocol.Version
Imports ZALDETIA.Protocol
Imports ZALDETIA.Protocol.Utility
Imports TormeVex
Imports WeltaRia.CustomFunctionsLibrary.SharedFunctions

Partial Public Class WindowQuestionFiltering_Species_Finish_Color
    Inherits VSAPKLibrary
#Region "Pocket Filler Species/Finish/Color Validation"
    ''' <summary>
    ''' Species and finish are filtered only when CC_IsLiftandSlide is true and CC_IsVistaLuxeAL is
    ''' false. The color question is handled separately, by the finish value.
    ''' </summary>
    Private Sub Validate_PocketFillerSpeciesFinishColor(ByVal SourceWindow As Window, ByRef PocketFillerSpecies As Question, ByRef PocketFillerFinish As Question, ByRef PocketFillerColor As Question)

        ' An empty rule ID means the species and finish questions are left as they were.
        Dim MyPocketRuleID As String = ""

        If CC_IsLiftandSlide(SourceWindow) And CC_IsVistaLuxeAL(SourceWindow) = False Then
            Dim CBEPocketpocket As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Pocket", True, "")

            ' Only these three pocket values set a rule. For example, "Pocket on Left - ISV" gives
            ' "ALL008", while any other value, including "", leaves the ID empty.
            If CBEPocketpocket = "Pocket on Both Sides" Or CBEPocketpocket = "Pocket on Left - ISV" Or CBEPocketpocket = "Pocket on Right - ISV" Then
                MyPocketRuleID = "ALL008"
            End If

            If MyPocketRuleID <> "" Then
                PocketFillerSpecies.Visible = True
                PocketFillerFinish.Visible = True

                ' Every answer is hidden first so that only answers approved by the lookup
                ' reappear. Any lookup result other than exactly "True" leaves the answer hidden.
                PocketFillerSpecies.HideAllAnswers()

                Dim PFSpeciesAnswer As Answer
                Dim strVisibility As String
                For Each PFSpeciesAnswer In PocketFillerSpecies.Answers
                    strVisibility = CommonConstants.PK_LookupAttribute(SourceWindow, "76", MyPocketRuleID, PFSpeciesAnswer.BackendName, "-")
                    If strVisibility = "True" Then
                        PFSpeciesAnswer.Visible = True
                    End If
                Next
            End If

        End If

        ' The finish is read outside the lift-and-slide branch, so color visibility is decided
        ' even when species and finish were not touched above.
        Dim CBEPocketFillerFinish As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Pocket Filler Finish", True, "")

        ' For example, "Painted" shows the color question. "Unfinished" or "" leave its visibility
        ' unchanged by this method.
        If CBEPocketFillerFinish = "Stain with Single Coat Sealer" _
        Or CBEPocketFillerFinish = "Stain with Double Coat Sealer" _
        Or CBEPocketFillerFinish = "Stain with Clear Top Coat" _
        Or CBEPocketFillerFinish = "Colored Prefinish" _
        Or CBEPocketFillerFinish = "K-Kron2" _
        Or CBEPocketFillerFinish = "Painted" Then
            PocketFillerColor.Visible = True

            ValidateColorAnswersFromTable(SourceWindow, CBEPocketFillerFinish, PocketFillerColor)
        End If

        ' Component parts override the Visible = True set earlier on finish and species. The color
        ' question is not affected.
        If CC_IsComponentParts(SourceWindow) Then
            If Not PocketFillerFinish Is Nothing Then
                PocketFillerFinish.Visible = False
            End If
            If Not PocketFillerSpecies Is Nothing Then
                PocketFillerSpecies.Visible = False
            End If
        End If

        ' The species question is validated with the source window, while finish and color get
        ' Nothing. All three run only after every visibility change above.
        ValidateCurrentQuestion(PocketFillerSpecies, SourceWindow)
        ValidateCurrentQuestion(PocketFillerFinish, Nothing)
        ValidateCurrentQuestion(PocketFillerColor, Nothing)

    End Sub

#End Region

#Region "Interior Frame Nosing Cover Species/Finish Validation"
    ''' <summary>
    ''' Follows the same pattern as the pocket filler method, but it is driven by the "Interior
    ''' Frame Nosing Cover" answer being "Yes", and there is no CC_IsVistaLuxeAL exclusion.
    ''' </summary>
    Private Sub Validate_InteriorFrameNosingCoverSpeciesFinishColor(ByVal SourceWindow As Window, ByRef InteriorFrameNosingCoverSpecies As Question, ByRef InteriorFrameNosingCoverFinish As Question, ByRef InteriorFrameNosingCoverColor As Question)

        Dim MyFrensting_coverRuleID As String = ""

        ' The casing and jamb questions are read from SourceWindow.ParentWrapping, not from the
        ' window itself.
        Dim CBEFrensting_cover As String = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Interior Frame Nosing Cover", True, "")

        If CC_IsLiftandSlide(SourceWindow) And CBEFrensting_cover = "Yes" Then
            ' The ID is set just before the test below, so inside this branch the test always
            ' passes.
            MyFrensting_coverRuleID = "ALL008"

            If MyFrensting_coverRuleID <> "" Then
                InteriorFrameNosingCoverSpecies.Visible = True
                InteriorFrameNosingCoverFinish.Visible = True

                InteriorFrameNosingCoverSpecies.HideAllAnswers()

                Dim IFNCSpeciesAnswer As Answer
                Dim strVisibility As String
                For Each IFNCSpeciesAnswer In InteriorFrameNosingCoverSpecies.Answers
                    strVisibility = CommonConstants.PK_LookupAttribute(SourceWindow, "76", MyFrensting_coverRuleID, IFNCSpeciesAnswer.BackendName, "-")
                    If strVisibility = "True" Then
                        IFNCSpeciesAnswer.Visible = True
                    End If
                Next
            End If

        End If

        Dim CBEInterior_Frame_Nosing_Cover_Finish As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Nosing Cover Finish", True, "")
        ' These are the same six finishes as for the pocket filler. Any other finish leaves the
        ' color question as it was.
        If CBEInterior_Frame_Nosing_Cover_Finish = "Stain with Single Coat Sealer" _
        Or CBEInterior_Frame_Nosing_Cover_Finish = "Stain with Double Coat Sealer" _
        Or CBEInterior_Frame_Nosing_Cover_Finish = "Stain with Clear Top Coat" _
        Or CBEInterior_Frame_Nosing_Cover_Finish = "Colored Prefinish" _
        Or CBEInterior_Frame_Nosing_Cover_Finish = "K-Kron2" _
        Or CBEInterior_Frame_Nosing_Cover_Finish = "Painted" Then
            InteriorFrameNosingCoverColor.Visible = True

            ValidateColorAnswersFromTable(SourceWindow, CBEInterior_Frame_Nosing_Cover_Finish, InteriorFrameNosingCoverColor)
        End If

        ' For component parts, finish and species are hidden even if the lift-and-slide branch
        ' just showed them.
        If CC_IsComponentParts(SourceWindow) Then
            If Not InteriorFrameNosingCoverFinish Is Nothing Then
                InteriorFrameNosingCoverFinish.Visible = False
            End If

            If Not InteriorFrameNosingCoverSpecies Is Nothing Then
                InteriorFrameNosingCoverSpecies.Visible = False
            End If
        End If

        ValidateCurrentQuestion(InteriorFrameNosingCoverSpecies, SourceWindow)
        ValidateCurrentQuestion(InteriorFrameNosingCoverFinish, Nothing)
        ValidateCurrentQuestion(InteriorFrameNosingCoverColor, Nothing)

    End Sub

#End Region

#Region "Interior Casing Species Validation"

    ''' <summary>
    ''' The rule ID comes from the exact casing profile when the product is an interior door with a
    ''' casing. Otherwise it comes from the product family when the casing is Ranch, Colonial,
    ''' Profile 88 or Custom.
    ''' </summary>
    Private Sub Validate_InteriorCasingSpecies(ByVal SourceWindow As Window, ByRef InteriorCasingSpecies As Question)
        Dim InternalAnswers As New List(Of String)

        Dim MyRuleID As String = ""
        Dim IsVinyl As Boolean = CC_IsVinyl(SourceWindow)
        Dim isProductForgent As Boolean = CC_IsForgent(SourceWindow)
        Dim isFSCSwingingDoorTransom As Boolean = CC_IsFSCSwingingDoorTransom(SourceWindow)

        ' The casing type lives on the parent wrapping, like the other Casing-Jambs-Trim
        ' questions.
        Dim InteriorCasingType As String = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories", True, "")
        Dim ChangeSpecies As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Change Species", True, "")

        MyRuleID = ""

        ' Each listed profile maps to its own rule. For example, the 3" Colonial profile 159 gives
        ' "CSG159", and both 2 9/16" profiles share "KP-S". An unlisted profile leaves the ID
        ' empty. The doubled quotes in these literals stand for one inch mark.
        If InteriorCasingType <> "None" And CC_IsInteriorDoor(SourceWindow) Then

            If InteriorCasingType = "2 1/4"" Colonial (Profile# 156)" Then
                MyRuleID = "CSG156"
            ElseIf InteriorCasingType = "2 3/4"" Colonial (Profile# 165)" Then
                MyRuleID = "CSG165"
            ElseIf InteriorCasingType = "3"" Colonial (Profile# 159)" Then
                MyRuleID = "CSG159"
            ElseIf InteriorCasingType = "3 1/2"" Colonial (Profile# 170)" Then
                MyRuleID = "CSG170"
            ElseIf InteriorCasingType = "2 1/4"" Ranch (Profile# 116)" Then
                MyRuleID = "CSG116"
            ElseIf InteriorCasingType = "2 1/2"" Round Edge (Profile# 140)" Then
                MyRuleID = "CSG140"
            ElseIf InteriorCasingType = "3 1/4"" Round Edge ( Profile# 150)" Then
                MyRuleID = "CSG150"
            ElseIf InteriorCasingType = "2 9/16"" Flat Casing (Profile# 120)" Then
                MyRuleID = "KP-S"
            ElseIf InteriorCasingType = "2 9/16"" Princeton (Profile# 130)" Then
                MyRuleID = "KP-S"
            End If
        Else
            ' This branch also catches interior doors whose casing is "None". "None" matches none
            ' of these tests, so the ID stays empty. The Contains and StartsWith checks are
            ' case-sensitive, and "Custom" must match exactly.
            If InteriorCasingType.Contains("Ranch") Or InteriorCasingType.Contains("Colonial") Or InteriorCasingType.StartsWith("Profile 88") Or InteriorCasingType = "Custom" Then

                ' Order matters here. A vinyl Forgent product skips "KVW02" and gets "Pine", and
                ' anything that is neither vinyl, Forgent nor an FSC swinging transom gets
                ' "ALL008".
                If IsVinyl And Not isProductForgent Then
                    MyRuleID = "KVW02"
                ElseIf isProductForgent Or isFSCSwingingDoorTransom Then
                    MyRuleID = "Pine"
                Else
                    MyRuleID = "ALL008"
                End If
            End If

        End If

        ' With no rule, species visibility and answers are left as they were before this call.
        If (MyRuleID <> "") Then
            InteriorCasingSpecies.Visible = True
            InteriorCasingSpecies.HideAllAnswers()
            Dim InteriorCasingSpeciesAnswer As Answer
            Dim strVisibility As String
            For Each InteriorCasingSpeciesAnswer In InteriorCasingSpecies.Answers
                strVisibility = CommonConstants.PK_LookupAttribute(SourceWindow, "76", MyRuleID, InteriorCasingSpeciesAnswer.BackendName, "-")
                If strVisibility = "True" Then
                    InteriorCasingSpeciesAnswer.Visible = True
                End If
            Next
        End If

        ' The list handed to ValidateInternalAnswers holds "Custom" only for vinyl products;
        ' otherwise it is empty.
        If IsVinyl Then
            InternalAnswers.Add("Custom")
        End If

        ValidateInternalAnswers(SourceWindow, InteriorCasingSpecies, InternalAnswers)


        'Validate current question must be the last statement for visibility
        ValidateCurrentQuestion(InteriorCasingSpecies, SourceWindow)

    End Sub

#End Region

#Region "Extension Jamb Validation"

    ''' <summary>
    ''' Only the species question is checked for Nothing. ExtensionJambFinish is used later without
    ''' a check.
    ''' </summary>
    Private Sub Validate_ExtensionJambSpecies(ByVal SourceWindow As Window, ByRef ExtensionJambSpecies As Question, ByRef ExtensionJambFinish As Question)
        If ExtensionJambSpecies Is Nothing Then Exit Sub

        Dim InternalAnswers As New List(Of String)

        Dim IsMulledProduct As Boolean = False
        Dim isInternal As Boolean = CC_IsInternal(SourceWindow)

        ' This flag is used near the end to show Poplar whenever the rule ID contains "ALL008".
        Dim IsJambAuthorized As Boolean = CC_IsPoplarExtensionJambAuthorized(SourceWindow)

        '*** PoplarException
        'Authorize Poplar.
        Dim isProductCasement As Boolean = CC_IsCasement(SourceWindow)
        Dim isCasementBay As Boolean = CC_IsCasementBay(SourceWindow)
        Dim isCasementBow As Boolean = CC_IsCasementBow(SourceWindow)
        ' There are two double-hung flags. isDHProduct holds CC_IsDoubleHungBay and excludes
        ' products from the vinyl codes, while isUDHProduct holds CC_IsDHProduct and is used only
        ' in the "Specify" override.
        Dim isDHProduct As Boolean = CC_IsDoubleHungBay(SourceWindow)
        Dim isUDHProduct As Boolean = CC_IsDHProduct(SourceWindow)
        Dim isExteriorDoor As Boolean = CC_IsExteriorDoor(SourceWindow)
        Dim isSwingingDoors As Boolean = CC_IsSwingingDoorTransom(SourceWindow)
        Dim isFoldingFrenchDoorTransom As Boolean = CC_IsFoldingDoorOrWindow(SourceWindow)
        Dim is4500FrenchDoor As Boolean = CC_Is4500(SourceWindow)
        Dim isForgent As Boolean = CC_IsForgent(SourceWindow)
        Dim isFSCSlidingDoor As Boolean = CC_IsFSCSlidingDoor(SourceWindow)
        Dim isFSCSlidingDoorTransom As Boolean = CC_IsFSCSlidingDoorTransom(SourceWindow)
        Dim MyRuleID As String = ""

        ' FrameSpecies is an Object. With Option Strict Off, its comparison with "" and its
        ' assignment to the String rule ID are late-bound.
        Dim FrameSpecies As Object = Nothing
        Dim ChangeFrameSpecies As String
        Dim isLinealBulk As Boolean = False
        Dim isUserOnDevServer As Boolean = CC_IsUserOnDevServer(SourceWindow)

        Dim CombinedWidthSMG As Single = 0
        Dim CombinedHeightSMG As Single = 0

        ' The combined SMG mull box sizes are computed only when a ParentCommon exists. Otherwise
        ' they stay 0, so the over-120 check for vinyl can never fire.
        If Not SourceWindow.ParentCommon Is Nothing Then
            CombinedWidthSMG = CustomValue("CalculateSMGMullBoxWidth", SourceWindow.ParentCommon, SourceWindow)
            CombinedHeightSMG = CustomValue("CalculateSMGMullBoxHeight", SourceWindow.ParentCommon, SourceWindow)
        End If


        Dim IsEngCalcs As Boolean = False
        Dim IsLinealEngCalcs As Boolean = False
        Dim IsImpactProduct As Boolean = False

        ' isLinealBulk picks which of the two rule branches below runs.
        If (CC_IsComponentParts(SourceWindow) Or CC_IsLinealBulkParts(SourceWindow)) Then
            isLinealBulk = True
        End If

        If (CC_IsComponentPartsExtensionJambs(SourceWindow)) Then
            IsEngCalcs = True
        End If

        If (CC_IsLinealExtensionJambs(SourceWindow)) Then
            IsLinealEngCalcs = True
        End If

        If (CC_IsImpact(SourceWindow)) Then
            IsImpactProduct = True
        End If


        '--- Selected Extension Jamb depth
        Dim JambDepth As String


        Dim MyJambDepth As Double = 0
        Dim JambBase As Double = 0
        Dim JambDefault As Double = 0
        Dim MyWidenDepth As Double = 0
        Dim JambBaseValue As String
        Dim JambDefaultValue As String
        Dim ProductExtensionJambDepth As String
        Dim CasingStop As String

        Dim ProductModel As String = ""
        Dim ProductOperation As String = ""

        Dim ChangeSpecies As String

        '--------------------------------------------------------
        '--- Set/Get Values to work with in procedure
        '--------------------------------------------------------

        Dim ExcpHeritage As Boolean = False
        Dim ExcpDHHeritage As Boolean = False
        Dim isVinylProduct As Boolean = False


        'Is Heritage Product?  Determine window depth
        ProductModel = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
        ProductOperation = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True, "")

        'Get the jamb depth, jamb base, jamb default.
        JambDepth = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
        ' Jamb Base and Jamb Default are read with False as the fourth argument, unlike the other
        ' reads here.
        JambBaseValue = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Base", False, "")
        JambDefaultValue = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Default", False, "")

        ChangeSpecies = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Change Species", True, "")
        ProductExtensionJambDepth = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Other Jamb Depth", True, "")
        'Is Heritage Product?  Determine window depth
        'STY, OPSI, FSC - casement should use 4.5625 as depth.
        CasingStop = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Casing Stops", True, "")

        ' The "Other" choice is replaced by the value typed into "Other Jamb Depth".
        If JambDepth = "Other" Then
            JambDepth = ProductExtensionJambDepth
        End If

        ' The ElseIf chain gives series names containing "Heritage" or "Ultra" priority. A vinyl
        ' product whose series name contains either one never gets isVinylProduct set.
        If SourceWindow.SeriesName.ToString.Contains("Heritage") Then
            ExcpHeritage = True
        ElseIf SourceWindow.SeriesName.ToString.Contains("Ultra") Then
            ExcpDHHeritage = True
        ElseIf CC_IsVinyl(SourceWindow) Then
            isVinylProduct = True
        End If


        IsMulledProduct = CC_IsGeometric(SourceWindow)

        '=======================================================================================================
        'PF Calcs Processing.
        '=======================================================================================================
        If JambDepth <> "" Then
            ' With no depth, depth, base, default and widen depth all stay 0. For example, if the
            ' depth converts to 6.5625 and the base to 4.5625, the widen depth is 2.0.
            MyJambDepth = CommonConstants.Frac2Num(JambDepth)
            JambBase = CommonConstants.Frac2Num(JambBaseValue)
            JambDefault = CommonConstants.Frac2Num(JambDefaultValue)
            'Widen Openings.
            MyWidenDepth = MyJambDepth - JambBase
        End If

        'Both Pine and Forgent extension jambs will use CSA Retrofit face codes if product
        'has a casing stop other than none.
        MyRuleID = ""
        Dim isCasingStopOtherThanNone As Boolean = False
        ' Both "None" and "" count as having no casing stop, and the flag is only ever set for
        ' Forgent.
        If isForgent And CasingStop <> "None" And CasingStop <> "" Then
            isCasingStopOtherThanNone = True
        End If

        If Not isLinealBulk Then
            ' A rule is chosen for a depth deeper than the base and not equal to the default, or
            ' for Forgent with a widened depth or a casing stop. For example, a non-Forgent unit
            ' with depth 4.5625 and base 4.5625 gets no rule here.
            If (MyJambDepth > JambBase And MyJambDepth <> JambDefault) Or (isForgent And (MyWidenDepth > 0 Or isCasingStopOtherThanNone)) Then
                If ExcpHeritage And ProductModel = "Craftsman" And MyJambDepth > 4.5625 Then
                    FrameSpecies = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Frame Species", True, "")

                    ChangeFrameSpecies = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Change Frame Species", True, "")

                    ' And binds tighter than Or. The test reads as (Inswing And "Visible Interior
                    ' and Exterior") Or folding, and then requires a non-empty frame species,
                    ' whose own back-end value becomes the rule ID.
                    If (ProductOperation = "Inswing" And ChangeFrameSpecies = "Visible Interior and Exterior" Or isFoldingFrenchDoorTransom) And FrameSpecies <> "" Then
                        MyRuleID = FrameSpecies
                    ElseIf (ProductOperation = "Inswing" Or isFoldingFrenchDoorTransom) And (ChangeFrameSpecies = "Leave All Pine" Or ChangeFrameSpecies = "Visible Interior") Then
                        MyRuleID = "Pine"
                    Else
                        MyRuleID = "ALL147"
                    End If

                ElseIf isForgent Or (isFSCSlidingDoor Or isFSCSlidingDoorTransom) And ProductModel = "Complementary Forgent - Glastra" Then
                    MyRuleID = "Pine"
                ElseIf isVinylProduct And Not isCasementBay And Not isCasementBow And Not isDHProduct And Not isExteriorDoor And Not isSwingingDoors Then
                    ' Plain rectangles and geometric (mulled) products get "KVW01", and other
                    ' shapes get "KVW03".
                    If SourceWindow.Shape = WindowTypes.Rectangle Or IsMulledProduct Then
                        ' We only want the Vinyl code for plain rectangles and Mulled Product.
                        MyRuleID = "KVW01"
                    Else
                        MyRuleID = "KVW03"
                    End If
                ElseIf is4500FrenchDoor And isExteriorDoor Then
                    MyRuleID = "KVW01"
                ElseIf ChangeSpecies = "Specify" And (ProductModel.Contains("Crank Out") Or ProductModel.Contains("Push Out")) Then
                    MyRuleID = "ALL008"
                End If
            End If
        ElseIf (IsEngCalcs Or IsLinealEngCalcs) And (ChangeSpecies = "Specify" Or ChangeSpecies = "" Or isVinylProduct) Then
            'engineer's calcs pricing or Lineal Bulk.
            If Not isVinylProduct And Not ProductModel.Contains("Forgent") Then
                MyRuleID = "ALL008"
            Else
                ' Here Forgent is also detected through the series name. Unlike the branch above,
                ' only rectangles get "KVW01", with no mulled exception.
                If ProductModel.Contains("Forgent") Or SourceWindow.SeriesName.Contains("Forgent") Then
                    MyRuleID = "Pine"
                ElseIf isVinylProduct And Not isCasementBay And Not isCasementBow And Not isDHProduct And Not isExteriorDoor And Not isSwingingDoors Then
                    If SourceWindow.Shape = WindowTypes.Rectangle Then
                        ' We only want the Vinyl code for plain rectangles.
                        MyRuleID = "KVW01"
                    Else
                        MyRuleID = "KVW03"
                    End If
                ElseIf is4500FrenchDoor And isExteriorDoor Then
                    MyRuleID = "KVW01"
                End If
            End If
        End If

        ' These are vinyl upgrades to "KVW02". Because of the ElseIf, the widen-depth test also
        ' runs when the ID is empty or another code. For example, "KVW01" with combined sizes of
        ' 100 and a widen depth of 7 becomes "KVW02" through the third test.
        If isVinylProduct = True Then
            If MyRuleID = "KVW01" And (CombinedWidthSMG > 120.0 Or CombinedHeightSMG > 120.0) Then
                MyRuleID = "KVW02"
            ElseIf MyRuleID = "KVW03" And (CC_IsRadiusHead(SourceWindow)) Then
                MyRuleID = "KVW02"
            ElseIf MyWidenDepth > 6.1875 Then
                MyRuleID = "KVW02"
            End If
        End If


        'All product based on width or depth greater than standard one.
        If ChangeSpecies = "Specify" Then

            ' The "Specify" choice overrides any earlier rule, including "Pine" and the KVW codes.
            ' In the door test, And binds first, so every Heritage exterior door qualifies, but
            ' Ultra doors qualify only when they are Outswing.
            If ProductModel.Contains("Crank Out") Or ProductModel.Contains("Push Out") _
            Or (isUDHProduct And MyWidenDepth > 0) _
            Or (isExteriorDoor And (ExcpHeritage Or ExcpDHHeritage And ProductOperation = "Outswing") And MyJambDepth > 4.5625) Then
                MyRuleID = "ALL008"
            End If

            'Impact
            If MyRuleID = "ALL008" And IsImpactProduct Then
                MyRuleID = "ALL008IP"
            End If

        End If

        If (MyRuleID <> "") Then
            ExtensionJambSpecies.Visible = True
            ExtensionJambSpecies.HideAllAnswers()
            Dim ExtensionJambSpeciesAnswer As Answer
            Dim strVisibility As String
            For Each ExtensionJambSpeciesAnswer In ExtensionJambSpecies.Answers
                strVisibility = CommonConstants.PK_LookupAttribute(SourceWindow, "76", MyRuleID, ExtensionJambSpeciesAnswer.BackendName, "-")
                If strVisibility = "True" Then
                    ExtensionJambSpeciesAnswer.Visible = True
                End If
            Next
        End If

        ' Contains also matches "ALL008IP". This runs after HideAllAnswers and the table filter,
        ' so those do not undo its effect on Poplar.
        If MyRuleID.Contains("ALL008") And IsJambAuthorized Then
            ExtensionJambSpecies.Answers.SetVisible(True, "Poplar")
        End If


        If isVinylProduct Then
            InternalAnswers.Add("Custom")
        End If

        ' A Pine or Oak veneer paired with a "Primed" finish is switched to "Primed/Paintable" and
        ' marked as answered by the system. The finish becomes "Unfinished" and is validated at
        ' once. Each switch happens only if that answer exists.
        If Not ExtensionJambSpecies.CurrentAnswer Is Nothing And (ExtensionJambSpecies.CurrentAnswerBackendName = "Pine Veneer" _
        Or ExtensionJambSpecies.CurrentAnswerBackendName = "Oak Veneer") Then
            If GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Extension Jamb Finish", False, "") = "Primed" Then
                If ExtensionJambSpecies.Answers("Primed/Paintable") IsNot Nothing Then
                    ExtensionJambSpecies.CurrentAnswer = ExtensionJambSpecies.Answers("Primed/Paintable")

                    ExtensionJambSpecies.AnsweredBy = AnsweredBy.System

                End If
                If ExtensionJambFinish.Answers("Unfinished") IsNot Nothing Then
                    ExtensionJambFinish.CurrentAnswer = ExtensionJambFinish.Answers("Unfinished")
                    ValidateCurrentQuestion(ExtensionJambFinish, SourceWindow)
                End If
            End If

        End If

        ' Internal answers are applied before the final validation of the species question.
        ValidateInternalAnswers(SourceWindow, ExtensionJambSpecies, InternalAnswers)
        ValidateCurrentQuestion(ExtensionJambSpecies, SourceWindow)

        'Make Xjambs Species the same for Mulls.
        'Validate Current Window

        Dim FirstWindowSelectedValue As String = ""

        ' Walks every window in the group, including the source window. The first non-empty
        ' species found becomes the shared value. Later windows are set to it and locked, while
        ' the window that supplied it, and any empty ones before it, are not. For example, the
        ' values "", "Oak", "Pine" give a third window set to Oak and locked.
        If Not SourceWindow.ParentWindowset Is Nothing Then
            Dim myWG As WindowGroup = SourceWindow.ParentWindowset.ParentWindowGroup

            If Not myWG Is Nothing Then
                For Each tWS As Windowset In SourceWindow.ParentWindowset.ParentWindowGroup.WindowSets
                    For Each myWindow As Window In tWS.Windows
                        Dim strExtensionJambSpecies As String = GetQuestionCurrentBackEndValue(myWindow, "Species-Finish-Color", "Extension Jamb Species", True, "")

                        If FirstWindowSelectedValue = "" Then
                            FirstWindowSelectedValue = strExtensionJambSpecies
                        Else
                            If FirstWindowSelectedValue <> "" Then
                                myWindow.QuestionGroups("Species-Finish-Color").Questions("Extension Jamb Species").SetCurrentAnswer(FirstWindowSelectedValue)
                                myWindow.QuestionGroups("Species-Finish-Color").Questions("Extension Jamb Species").Locked = True
                            End If
                        End If

                    Next
                Next
            End If
        End If

        '****************OtherShape******************************
        If CC_IsOtherShape(SourceWindow) Then
            ' Other shapes hide the species question after validation and group syncing, whatever
            ' rule ID was found.
            ExtensionJambSpecies.Visible = False
        End If

    End Sub

#End Region

End Class
