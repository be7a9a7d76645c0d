' Decides which answers a wrapping's Casing question offers, and which answer it holds, from the
' units in a mull group and a series string. Validate_CasingQuestion first scans every unit in
' oSMG.WIDs once and folds per-unit tests into flags that become true when any unit matches. Later
' steps read only those flags, the series string and a few values taken from the first unit or
' from the wrapping's "Casing-Jambs-Trim" group. The flags either hide the whole question or
' choose a case-size key, and that key drives a per-answer lookup, followed by targeted hides and
' forced current answers. Both methods end with ValidateCurrentQuestion, so every visibility
' change and forced answer has to come before that call.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports TormeVex
Imports ZALDETIA.User
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Partial Public Class WrappingQuestionFiltering_Casing
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Casing is passed ByRef and its visibility, answers and current answer are changed in place.
    ''' A Nothing question returns at once with no other effect. The code reads oSMG.WIDs(0) outside
    ''' the loop, so it assumes the group holds at least one unit.
    ''' </summary>
    Private Sub Validate_CasingQuestion(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByVal strSeries As String, ByRef Casing As Question)
        If Casing Is Nothing Then Exit Sub
        ' Only "Custom Casing" is ever added to this list, and only for vinyl units with a visible
        ' question; the list is passed to ValidateInternalAnswers at the end.
        Dim lstAllowedCasingStyles As New List(Of String)
        Dim blnHasClad As Boolean = False
        Dim blnHasReplacement As Boolean = False
        Dim blnMustFL As Boolean = False
        Dim blnHasPocketWindow As Boolean = False
        Dim blnHasCasementAwning As Boolean = False
        Dim blnHasExteriorDoor As Boolean = False
        Dim blnHasSwingingDoorTransom As Boolean = False
        Dim blnHasFSCExteriorDoor As Boolean = False
        Dim blnHasFSCSwingingDoorTransom As Boolean = False
        Dim blnHasSlidingDoor As Boolean = False
        Dim blnHasSlidingDoorTransom As Boolean = False
        Dim blnHasFSCSlidingDoor As Boolean = False
        Dim blnHasFSCSlidingDoorTransom As Boolean = False
        Dim blnHasSingleSliding As Boolean = False
        Dim blnHasDoubleSliding As Boolean = False
        Dim blnHasTripleSliding As Boolean = False
        Dim blnHasQuadSliding As Boolean = False
        Dim blnHasBayBow As Boolean = False
        Dim blnHasOverOver As Boolean = False
        Dim blnHasLiftandSlide As Boolean = False
        Dim blnHasMultiSlide As Boolean = False
        Dim blnHasFoldingDoorOrWindow As Boolean = False
        Dim blnHasSteel As Boolean = False
        Dim blnHasBasicFrame As Boolean = False
        Dim blnHasSmallUltraOval As Boolean = False
        Dim blnHasVinyl As Boolean = False
        Dim blnIsRectangle As Boolean = True
        Dim blnHasRadiusHead As Boolean = False
        Dim blnIsGeometric As Boolean = False
        Dim blnHasInternal As Boolean = False
        Dim blnIsUserOnDevServer As Boolean = False
        Dim blnIsPhase2 As Boolean = False
        Dim blnHasComponentPartsExtCasing As Boolean = False
        Dim blnHasComponentParts As Boolean = False
        Dim blnHasComponentPartsExtensionJambs As Boolean = False
        Dim blnHasLinealBulkParts As Boolean = False
        Dim blnHasLinealExteriorCasing As Boolean = False
        Dim blnHasAccent As Boolean = False
        Dim blnHasPivotDoor As Boolean = False
        Dim blnHasVistaLuxeAL As Boolean = False
        Dim blnHasComplementary As Boolean = False

        With SourceWrap


            ' The "Replacement Prep" and "Installation Prep" values are used only in the vinyl
            ' expander test, which matches when either one contains "Expander".
            Dim PrepforInstallation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(.QuestionGroups("Casing-Jambs-Trim").Questions("Replacement Prep"))
            Dim SiteCondition As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(.QuestionGroups("Casing-Jambs-Trim").Questions("Installation Prep"))
            ' Unit type and piece are read from the first unit only, so a mixed group is judged by
            ' its first member for these two values.
            Dim componentPart As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "Unit", "Unit Type")

            Dim WhichPiece As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "Unit", "Which Piece")

            ' Inside this loop each flag is only ever set to True, never reset, so unit order does
            ' not matter and a flag means "at least one unit matches".
            For i As Integer = 0 To oSMG.WIDs.Count - 1
                Dim MahoganyCladTrim As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Clad Profile")
                Dim FrameSill As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Model")
                Dim SashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Sash Material")
                Dim ConstructionType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Construction Type")
                Dim FrameConstruction As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Frame Style")


                If MahoganyCladTrim = "Yes" Then
                    blnHasClad = True
                End If
                ' These are case-sensitive substring tests on the Model value, so any model text
                ' containing "3 1/4" sets blnMustFL.
                If FrameSill.Contains("3 1/4") Then blnMustFL = True
                If FrameSill.Contains("Replacement") Then blnHasReplacement = True
                If CSSharedFunctions.CC_IsPocketWindow(oSMG.WIDs(i)) Then blnHasPocketWindow = True
                If CSSharedFunctions.CC_IsCasement(oSMG.WIDs(i)) Then blnHasCasementAwning = True
                If CSSharedFunctions.CC_IsAwning(oSMG.WIDs(i)) Then blnHasCasementAwning = True
                If CSSharedFunctions.CC_IsCasementAwningPicture(oSMG.WIDs(i)) Then blnHasCasementAwning = True
                If CSSharedFunctions.CC_IsCasementAwningTransom(oSMG.WIDs(i)) Then blnHasCasementAwning = True
                If CSSharedFunctions.CC_IsExteriorDoor(oSMG.WIDs(i)) Then blnHasExteriorDoor = True
                If CSSharedFunctions.CC_IsSwingingDoorTransom(oSMG.WIDs(i)) Then blnHasSwingingDoorTransom = True
                If CSSharedFunctions.CC_IsFSCExteriorDoor(oSMG.WIDs(i)) Then blnHasFSCExteriorDoor = True
                If CSSharedFunctions.CC_IsFSCSwingingDoorTransom(oSMG.WIDs(i)) Then blnHasFSCSwingingDoorTransom = True
                If CSSharedFunctions.CC_IsSlidingDoor(oSMG.WIDs(i)) Then blnHasSlidingDoor = True
                If CSSharedFunctions.CC_IsSlidingDoorTransom(oSMG.WIDs(i)) Then blnHasSlidingDoorTransom = True
                If CSSharedFunctions.CC_IsFSCSlidingDoor(oSMG.WIDs(i)) Then blnHasFSCSlidingDoor = True
                If CSSharedFunctions.CC_IsFSCSlidingDoorTransom(oSMG.WIDs(i)) Then blnHasFSCSlidingDoorTransom = True
                If CSSharedFunctions.CC_IsSingleSliding(oSMG.WIDs(i)) Then blnHasSingleSliding = True
                If CSSharedFunctions.CC_IsDoubleSliding(oSMG.WIDs(i)) Then blnHasDoubleSliding = True
                If CSSharedFunctions.CC_IsTripleSliding(oSMG.WIDs(i)) Then blnHasTripleSliding = True
                If CSSharedFunctions.CC_IsQuadSliding(oSMG.WIDs(i)) Then blnHasQuadSliding = True
                If CSSharedFunctions.CC_IsLiftandSlide(oSMG.WIDs(i)) Then blnHasLiftandSlide = True
                If CSSharedFunctions.CC_IsMultiSlide(oSMG.WIDs(i)) Then blnHasMultiSlide = True
                If CSSharedFunctions.CC_IsFoldingDoorOrWindow(oSMG.WIDs(i)) Then blnHasFoldingDoorOrWindow = True
                If CSSharedFunctions.CC_IsCasementBay(oSMG.WIDs(i)) Then blnHasBayBow = True
                If CSSharedFunctions.CC_IsCasementBow(oSMG.WIDs(i)) Then blnHasBayBow = True
                If CSSharedFunctions.CC_IsDoubleHungBay(oSMG.WIDs(i)) Then blnHasBayBow = True
                If CSSharedFunctions.CC_IsSingleHungBay(oSMG.WIDs(i)) Then blnHasBayBow = True
                ' Over/over is detected from the unit's ProductConfiguration directly rather than
                ' through a CSSharedFunctions helper.
                If oSMG.WIDs(i).ProductConfiguration = ProductConfigurations.OverOver Then blnHasOverOver = True
                If CSSharedFunctions.CC_IsVinyl(oSMG.WIDs(i)) Then blnHasVinyl = True
                If CSSharedFunctions.CC_IsInternal(oSMG.WIDs(i)) Then blnHasInternal = True
                If CSSharedFunctions.CC_IsUserOnDevServer(oSMG.WIDs(i)) Then blnIsUserOnDevServer = True
                If CSSharedFunctions.CC_IsPhase2(oSMG.WIDs(i)) Then blnIsPhase2 = True
                If CSSharedFunctions.CC_IsComponentPartsExtCasing(oSMG.WIDs(i)) Then blnHasComponentPartsExtCasing = True
                If CSSharedFunctions.CC_IsComponentParts(oSMG.WIDs(i)) Then blnHasComponentParts = True
                If CSSharedFunctions.CC_IsComponentPartsExtensionJambs(oSMG.WIDs(i)) Then blnHasComponentPartsExtensionJambs = True
                If CSSharedFunctions.CC_IsLinealExteriorCasing(oSMG.WIDs(i)) Then blnHasLinealExteriorCasing = True
                If CSSharedFunctions.CC_IsLinealBulkParts(oSMG.WIDs(i)) Then blnHasLinealBulkParts = True
                If ConstructionType = "Basic Frame" Then blnHasBasicFrame = True
                ' The shape enum is compared by its string name.
                If oSMG.WIDs(i).Shape.ToString <> "Rectangle" Then blnIsRectangle = False
                If CSSharedFunctions.CC_IsRadiusHead(oSMG.WIDs(i)) Then blnHasRadiusHead = True
                If CSSharedFunctions.CC_IsGeometric(oSMG.WIDs(i)) Then blnIsGeometric = True
                If FrameConstruction = "Accent Plus" Or FrameConstruction = "Accent 2.0" Then blnHasAccent = True
                If SashMaterial.Contains("Steel") Then blnHasSteel = True
                If CSSharedFunctions.CC_IsPivotDoor(oSMG.WIDs(i)) Then blnHasPivotDoor = True
                If CSSharedFunctions.CC_IsVistaLuxeAL(oSMG.WIDs(i)) Then blnHasVistaLuxeAL = True
                If CSSharedFunctions.CC_IsComplementaryProducts(oSMG.WIDs(i)) Then blnHasComplementary = True

                ' All three conditions must hold for the same unit: an oval 18 wide in the Ultra
                ' series sets the flag, while one exactly 20 wide does not, because the test is
                ' strictly below 20.
                If CSSharedFunctions.CC_IsOval(oSMG.WIDs(i)) And strSeries = "Ultra Series" And oSMG.WIDs(i).Width < 20 Then blnHasSmallUltraOval = True
            Next i


            ' The hide conditions form a first-match chain. Once the question is hidden, none of
            ' the answer-level filtering in the Else runs, but the frame-radius check and every
            ' step after End With still run.
            If strSeries = "Classic Series" Or strSeries = "Advantage Series" Or blnHasClad Or blnHasLiftandSlide Or blnHasMultiSlide Then
                Casing.Visible = False

            ElseIf blnHasComponentParts And Not blnHasComponentPartsExtCasing And Not (blnHasComponentPartsExtensionJambs And strSeries = "Windquest Series") Then
                Casing.Visible = False

            ElseIf blnHasLinealBulkParts And Not blnHasLinealExteriorCasing Then
                Casing.Visible = False

            ElseIf componentPart <> "Complete Unit" And componentPart <> "Mull Kit" And componentPart <> "Frame Only" And componentPart <> "Parts Only" And componentPart <> "Sill Only" And componentPart <> "Component Part Kit" And Not blnHasLinealExteriorCasing Then
                Casing.Visible = False
            Else

                ' The case-size key is picked by a first-match chain, so branch order decides
                ' ties. A pocket window wins over every series, and an Ultra group with an FSC
                ' door gets "FSC" even if it also has a small oval.
                Dim strCaseSize As String = ""

                ' This value is compared only with "Yes" in the Windquest branch, where it picks
                ' WQ1 over WQ2.
                Dim CaseDepth As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Prep for Installation")

                If blnHasPocketWindow Then
                    strCaseSize = "PDH"
                ElseIf strSeries = "Ultra Series" And (blnHasFSCExteriorDoor Or blnHasFSCSlidingDoor Or blnHasFSCSlidingDoorTransom Or blnHasFSCSwingingDoorTransom) Then
                    strCaseSize = "FSC"

                ElseIf strSeries = "VistaLuxe Collection" And (blnHasFoldingDoorOrWindow Or blnHasSlidingDoor Or blnHasSlidingDoorTransom Or blnHasSingleSliding Or blnHasDoubleSliding Or blnHasTripleSliding Or blnHasQuadSliding) Then
                    strCaseSize = "NO"
                ElseIf strSeries = "Heritage Series" And blnHasBasicFrame = False And blnHasSteel = False Then
                    strCaseSize = "ALL020"
                ElseIf strSeries = "Heritage Series" And blnHasSteel = True Then
                    strCaseSize = "ST"
                ElseIf strSeries = "Ultra Series" And blnHasSmallUltraOval = False Then
                    strCaseSize = "ALL024"
                ElseIf strSeries = "Ultra Series" And blnHasSmallUltraOval Then
                    strCaseSize = "ALL024-SRC"
                ElseIf strSeries = "Celko Series" Then
                    strCaseSize = "ALL028"

                ElseIf blnHasVinyl And (PrepforInstallation.Contains("Expander") Or SiteCondition.Contains("Expander")) Then
                    strCaseSize = "NO"

                ElseIf blnHasReplacement And (strSeries = "Latitude Series" And (blnMustFL Or blnHasCasementAwning)) Then
                    strCaseSize = "ALL027"

                ElseIf strSeries = "Latitude Series" And Not (blnHasSlidingDoor Or blnHasExteriorDoor Or blnHasSwingingDoorTransom Or blnHasBayBow) Then
                    strCaseSize = "ALL029"

                ElseIf strSeries = "Latitude Series" And Not (blnHasExteriorDoor Or blnHasSwingingDoorTransom Or blnHasBayBow) Then
                    strCaseSize = "ALL119"

                ElseIf strSeries = "Latitude Series" And blnHasBayBow = False Then
                    strCaseSize = "ALL030"

                ElseIf strSeries = "Windquest Series" And CaseDepth = "Yes" Then
                    strCaseSize = "WQ1"
                ElseIf strSeries = "Windquest Series" Then
                    strCaseSize = "WQ2"
                ElseIf strSeries = "VistaLuxe Collection" And blnHasAccent = False Then
                    strCaseSize = "ALL031"
                ElseIf strSeries = "VistaLuxe Collection" And blnHasAccent Then
                    strCaseSize = "ALL032"
                ElseIf strSeries = "Teutonic Series" And blnHasFSCSlidingDoor = False And blnHasFSCSlidingDoorTransom = False Then
                    strCaseSize = "4500"
                ElseIf strSeries = "Forgent Series" And oSMG.WIDs(0).Shape = WindowTypes.FI Then
                    strCaseSize = "NO"
                ElseIf strSeries = "Forgent Series" And blnHasRadiusHead = True Then
                    strCaseSize = "FG1"
                ElseIf strSeries = "Forgent Series" Or strSeries = "Teutonic Series" And (blnHasFSCSlidingDoor = True Or blnHasFSCSlidingDoorTransom = True) Then
                    strCaseSize = "FG"
                Else
                    strCaseSize = "NO"
                End If


                ' Reaching the Else with bulk parts means a lineal exterior casing unit is
                ' present, because the earlier bulk-parts branch hides the question otherwise. The
                ' series alone then replaces the key, and a series not listed keeps the key chosen
                ' above.
                If blnHasLinealBulkParts = True Then
                    If strSeries = "Latitude Series" And blnHasLinealExteriorCasing = True Then
                        strCaseSize = "COMP-LAT1"
                    ElseIf strSeries = "Windquest Series" And blnHasLinealExteriorCasing = True Then
                        strCaseSize = "COMP-WQ1"
                    ElseIf strSeries = "Heritage Series" And blnHasLinealExteriorCasing = True Then
                        strCaseSize = "COMP-HER1"
                    ElseIf strSeries = "Ultra Series" And blnHasLinealExteriorCasing = True Then
                        strCaseSize = "COMP-ULTRA1"

                    End If
                End If

                'hide all answers
                Casing.HideAllAnswers()


                For Each asw As Answer In Casing.Answers

                    ' The lookup is keyed by the first unit, the case-size key and the answer's
                    ' backend name. An answer is shown only when the result is exactly "True", so
                    ' any other result, including for a "NO" key, leaves it hidden.
                    Dim AnswerSeriesAllowed As String = CommonConstants.PK_LookupAttribute(oSMG.WIDs(0), "14", strCaseSize, asw.BackendName, "-")
                    If AnswerSeriesAllowed = "True" Then asw.Visible = True


                    ' Chr(34) is a double quote, so these backend names are compared as, for
                    ' example, 2" Brickmould. Only vinyl groups get these help images, and other
                    ' answers keep whatever image they already had.
                    If blnHasVinyl = True Then
                        If asw.BackendName = "2" & Chr(34) & " Brickmould" Or asw.BackendName = "2 1/8" & Chr(34) & " Brickmould" Then
                            asw.HelpImage = "QA\Milenix\Images\Vinyl Accessories\2BM.gif"
                        ElseIf asw.BackendName = "3 1/2" & Chr(34) & " Brickmould" Then
                            asw.HelpImage = "QA\Milenix\Images\Vinyl Accessories\3.5BM.gif"
                        ElseIf asw.BackendName = "3 1/2" & Chr(34) & " Flat Casing" Then
                            asw.HelpImage = "QA\Milenix\Images\Vinyl Accessories\3.5FC.gif"
                        ElseIf asw.BackendName = "Baltimore Brickmould" Then
                            asw.HelpImage = "QA\Milenix\Images\Vinyl Accessories\BaltimoreBM.gif"
                        End If
                    End If

                Next asw

                ' The hides below run after the lookup, so they can only narrow what it allowed
                ' and the lookup cannot show these answers again.
                If blnHasVinyl = True And blnHasRadiusHead = True And strSeries <> "Forgent Series" Then


                    If Not Casing.Answers("Frame Expander") Is Nothing Then
                        Casing.Answers("Frame Expander").Visible = False
                    End If
                End If

                'hide casing prep only
                If strSeries = "Ultra Series" And blnIsPhase2 = False Then
                    If Not Casing.Answers("Casing Prep Only") Is Nothing Then
                        Casing.Answers("Casing Prep Only").Visible = False
                    End If
                End If

                'add custom casing answer
                If blnHasVinyl = True Then
                    ' The custom style is added only while the question is still visible when this
                    ' runs.
                    If Casing.Visible = True Then
                        lstAllowedCasingStyles.Add("Custom Casing")
                    End If

                End If

                ' Exterior Frame Extrusion is hidden for Forgent radius heads, for any geometric
                ' unit, and for Teutonic groups with an FSC sliding door or transom.
                If (strSeries = "Forgent Series" AndAlso blnHasRadiusHead = True) Or (blnIsGeometric = True) Or (strSeries = "Teutonic Series" And (blnHasFSCSlidingDoor = True Or blnHasFSCSlidingDoorTransom = True)) Then
                    If Not Casing.Answers("Exterior Frame Extrusion") Is Nothing Then
                        Casing.Answers("Exterior Frame Extrusion").Visible = False
                    End If
                End If
                'Sill Only Changes - #185219
                If blnHasComponentPartsExtCasing = True Then
                    ' For exterior-casing component parts, "No Casing" stays available only when
                    ' the first unit's piece is "Sill".
                    If WhichPiece <> "Sill" Then
                        If Not Casing.Answers("No Casing") Is Nothing Then Casing.Answers("No Casing").Visible = False
                    End If
                End If


                'V2 - do not allow user to choose radius casing in either width - only custom width
                If blnHasRadiusHead = True Then Casing.Answers.SetVisible(False, "Specify Flat Casing Width per Side")

                ' Radius heads, bay/bow and over/over groups all lose the 3" flat trim answer.
                If blnHasRadiusHead = True Or blnHasBayBow = True Or blnHasOverOver = True Then
                    Casing.Answers.SetVisible(False, "3" & Chr(34) & " Flat Trim (BU944)")

                End If


            End If


            ' This runs whether or not the question was hidden above. The Nothing check
            ' short-circuits the read of Value, and a Latitude radius head with a frame radius of
            ' 16 hides the 3 1/2" flat casing, while 17.75 keeps it.
            If Not oSMG.WIDs(0).Dimensions("Frame Radius") Is Nothing AndAlso strSeries = "Latitude Series" And blnHasRadiusHead = True AndAlso oSMG.WIDs(0).Dimensions("Frame Radius").Value < 17.75 Then
                Casing.Answers("3 1/2" & Chr(34) & " Flat Casing").Visible = False
            End If


        End With


        'hide 2" casing per teutonic customer
        If strSeries = "Teutonic Series" AndAlso Casing.CurrentAnswer IsNot Nothing AndAlso Casing.CurrentAnswerBackendName = "2 1/8" & Chr(34) & " Brickmould" Then
            If Casing.Answers("No Casing") IsNot Nothing Then
                Casing.CurrentAnswer = Casing.Answers("No Casing")
            End If
        End If

        ' Unlike the Teutonic swap, this accent swap from BU911 to BU916 happens only when the
        ' BU916 answer exists and is visible, so the lookup's result decides it.
        If CSSharedFunctions.QATranslate_IsTranslateAllowed(oSMG.WIDs(0), PSS_BasicSashFrameType.Casing) = True Then
            If blnHasAccent = True Then
                If Casing.CurrentAnswer IsNot Nothing Then
                    If Casing.CurrentAnswerBackendName = "Flat Casing (BU911)" Then
                        If Casing.Answers("Flat Casing (BU916)") IsNot Nothing Then
                            If Casing.Answers("Flat Casing (BU916)").Visible Then
                                Casing.CurrentAnswer = Casing.Answers("Flat Casing (BU916)")
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Pivot door groups of complementary products without the VistaLuxe AL flag are cut down
        ' to "No Casing" alone. The current answer is not changed in this block.
        If blnHasPivotDoor = True And blnHasVistaLuxeAL = False And blnHasComplementary = True Then
            If Casing.Answers IsNot Nothing AndAlso Casing.Answers("No Casing") IsNot Nothing Then
                Casing.HideAllAnswers()
                Casing.Answers("No Casing").Visible = True
            End If
        End If

        'Begin changes made in conjunction with CR4285/ZALDETIA-2740 - Optis Door Core
        If (Casing IsNot Nothing AndAlso CSSharedFunctions.CC_IsCGImyQ(oSMG.WIDs(0))) Then
            'Import the myQtalk question, if it's more than just a pure "No Casing," switch it out for standard casing.
            Dim strMyQTalk As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "myQ Pet Portal", "Would you like casing around the door frame?")

            If strMyQTalk = "2" & Chr(34) & " Brickmould" Then
                ' The series is taken from the first unit's SeriesName here, not from strSeries,
                ' which selects the brickmould answer name to set.
                If oSMG.WIDs(0).SeriesName = "Ultra Series" Then
                    Casing.SetCurrentAnswer("2" & Chr(34) & " Standard Brickmould (B820/BU919)")
                Else
                    Casing.SetCurrentAnswer("Standard Brickmould")
                End If
                ' AnsweredBy is set to AutoFill so the answer is recorded as filled in by this
                ' rule rather than picked by the user.
                Casing.AnsweredBy = AnsweredBy.AutoFill
            ElseIf strMyQTalk = "No Casing" Then
                Casing.SetCurrentAnswer("No Casing")
                Casing.AnsweredBy = AnsweredBy.AutoFill
            End If
        End If
        'End of changes for CR4285/ZALDETIA-2740 - Optis Door Core


        CSSharedFunctions.ValidateInternalAnswers(oSMG.WIDs(0), Casing, lstAllowedCasingStyles)
        ' ValidateCurrentQuestion runs last so that it sees the final visibility and current
        ' answer left by every step above.
        ValidateCurrentQuestion(Casing, SourceWrap, oSMG)


    End Sub
    ''' <summary>
    ''' The question is only ever made visible here, never hidden, so when the casing answer is not
    ''' "Custom Casing" its visibility stays as it was on entry. The answer is read from the
    ''' wrapping's "Exterior Casing/Accessories" question, and a Nothing question returns at once.
    ''' </summary>
    Private Sub Validate_CustomExteriorCasing(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef CustomExteriorCasing As Question)
        If CustomExteriorCasing Is Nothing Then Exit Sub
        If CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Exterior Casing/Accessories") = "Custom Casing" Then CustomExteriorCasing.Visible = True

        ' Unlike the casing method, this calls ValidateCurrentQuestion with the question alone.
        ValidateCurrentQuestion(CustomExteriorCasing)
    End Sub

End Class
