' Three private validators adjust which answers of one casing question are shown, then hand that
' question to ValidateCurrentQuestion. Each takes the source wrapping, a sub-mull group whose WIDs
' are scanned unit by unit, and a series name. Per-unit tests are read from the "Unit"/"Model" and
' "Performance"/"Performance" back-end values and from CSSharedFunctions classifiers, and are
' folded into group-wide flags. The two prep validators filter only when the wrapping's "Prep for
' Installation" back-end value is "Yes". They then pick a code and show each answer for which
' PK_LookupAttribute on the first unit with "138" returns "True".
Imports System
Imports ZALDETIA.Fit
Imports ZALDETIA.Fit.FittingEntities
Imports ZALDETIA.FitUI
Imports ZALDETIA.Fit.Configuration
Imports ZALDETIA.Fit.Manufacturing
Imports System.Math
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.CommonFunctions
Imports MullHelpers = WeltaRia.PKLibrary.Mulls
Imports System.Collections.Generic
' This partial class contains functions to filter and validate wrapping questions unique to the 1007 price key
Partial Public Class WrappingQuestionFiltering_Casing
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Filters the installation method answers only for Teutonic Series groups, then runs internal
    ''' answer validation and ValidateCurrentQuestion for every series. When the question is Nothing
    ''' it returns before any validation.
    ''' </summary>
    Private Sub Validate_InstallationMethod(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByVal strSeries As String, ByRef InstallationMethod As Question)

        If InstallationMethod Is Nothing Then
            Exit Sub
        End If

        '''--------Validate Internal Answers
        Dim strErrorList As New List(Of String)

        ' Other series skip the flag scan and visibility changes and go straight to internal
        ' validation.
        If strSeries = "Teutonic Series" Then
            Dim bEuropean As Boolean = False
            Dim bBlast, bImpact, bFSCSlidingDoor, bFSCSlidingDoorTransom, bEntranceDoor As Boolean
            Dim bTiltSlide As Boolean = False
            Dim bNoFin As Boolean = False
            bBlast = False
            bImpact = False
            bEntranceDoor = False
            bFSCSlidingDoor = False
            bFSCSlidingDoorTransom = False

            Dim strSeriesUnit, strSeriesPerf As String

            ' Flags are only ever switched on inside the loop, so a single matching unit sets the
            ' flag for the whole group; with no units every flag stays False.
            For i As Integer = 0 To oSMG.WIDs.Count - 1

                strSeriesUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Model")
                strSeriesPerf = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Performance", "Performance")

                If strSeriesUnit.Contains("European") Then
                    bEuropean = True
                End If
                ' VB's And binds tighter than Or, so this reads as "No Fin" Or (exterior door And
                ' "with Fin"), not (either text) And exterior door.
                If strSeriesUnit.Contains("No Fin") Or CSSharedFunctions.CC_IsExteriorDoor(oSMG.WIDs(i)) And strSeriesUnit.Contains("with Fin") Then
                    bNoFin = True
                End If
                If CSSharedFunctions.CC_IsTiltSlideDoor(oSMG.WIDs(i)) Then
                    bTiltSlide = True
                End If
                If strSeriesPerf.Contains("Blast") Then
                    bBlast = True
                End If
                If strSeriesPerf.Contains("Impact") Or strSeriesPerf.Contains("Hurricane Zone") Then
                    bImpact = True
                End If
                If CSSharedFunctions.CC_IsTeutonicEntranceDoor(oSMG.WIDs(i)) Then
                    bEntranceDoor = True
                End If
                If CSSharedFunctions.CC_IsFSCSlidingDoor(oSMG.WIDs(i)) Then
                    bFSCSlidingDoor = True
                End If
                If CSSharedFunctions.CC_IsFSCSlidingDoorTransom(oSMG.WIDs(i)) Then
                    bFSCSlidingDoorTransom = True
                End If
            Next

            ' Visibility is set back to True on every pass, so hiding from an earlier run does not
            ' carry over unless a flag below hides it again.
            InstallationMethod.Visible = True

            ' A blast-rated unit anywhere in the group hides both the clip and the nailing fin
            ' answers; each lookup is checked for Nothing because the answer may not exist on this
            ' question.
            If bBlast Then
                If InstallationMethod.Answers("Installation Clip") IsNot Nothing Then
                    InstallationMethod.Answers("Installation Clip").Visible = False
                End If
                If InstallationMethod.Answers("Nailing Fin") IsNot Nothing Then
                    InstallationMethod.Answers("Nailing Fin").Visible = False
                End If
            End If

            ' Entrance doors hide only the installation clip, leaving other answers as they are.
            If bEntranceDoor Then
                If InstallationMethod.Answers("Installation Clip") IsNot Nothing Then
                    InstallationMethod.Answers("Installation Clip").Visible = False
                End If
            End If

            ' Any FSC sliding door or sliding door transom hides the whole question, yet the
            ' answer-level filtering below still runs on it.
            If bFSCSlidingDoor Or bFSCSlidingDoorTransom Then
                InstallationMethod.Visible = False
            End If

            ' The nailing fin answer is hidden for every Teutonic group, whatever the flags are.
            If InstallationMethod.Answers("Nailing Fin") IsNot Nothing Then
                InstallationMethod.Answers("Nailing Fin").Visible = False
            End If

        End If

        '-----START INTERNAL DEPENDENCY FILTERING-----

        '-----PERFORM QUESTION CLEANUP AND ALSO CONSOLIDATE ALL QUESTIONS-----
        CSSharedFunctions.ValidateInternalAnswers(oSMG.WIDs(0), InstallationMethod, strErrorList)

        '-----END INTERNAL DEPENDENCY FILTERING-----

        ValidateCurrentQuestion(InstallationMethod, SourceWrap, oSMG)

    End Sub

    ''' <summary>
    ''' Chooses a replacement prep code from the mix of units in the group and shows only the
    ''' answers the price-key attribute lookup marks "True" for that code. When the wrapping's "Prep
    ''' for Installation" value is not "Yes", the answers are left as they are and the question is
    ''' only validated.
    ''' </summary>
    Private Sub Validate_ReplacementPrepQuestion(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByVal strSeries As String, ByRef ReplacementPrep As Question)

        ' Both a Nothing question and the series exit below return without calling
        ' ValidateCurrentQuestion.
        If ReplacementPrep Is Nothing Then
            Exit Sub
        End If

        'Covers all products
        If strSeries = "Forgent Series" Or strSeries = "Teutonic Series" Then Exit Sub


        Dim strVSAPUnit As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Prep for Installation")
        Dim strPlane As String
        Dim bReplacement As Boolean
        Dim b31h, bCasement, bSH, bDH, bSHStudio, bDHStudio, bSHTrans, bDHTrans, bPR1, bPR8, bDS, bTS, bSS, bPS, bNailing, bCasePic, bCaseTrans, bAwn, bJambliner, bEnergyPerformance As Boolean
        Dim fPanelsWide As Single
        Dim strBackend As String
        Dim iPanel As Integer
        Dim strSeriesUnit, strSeriesPerf As String
        Dim fMaxHeight, fMaxWidth As Single
        Dim bDoorFunction, bJambSl4Panel, bJambRectOnly, bJambFullCircleOval As Boolean

        If strVSAPUnit = "Yes" Then

            strPlane = ""
            bReplacement = False
            b31h = False
            ' bPR1 starts True and is cleared by any unit that is not a 3 1/4 double hung studio
            ' or transom, so it stays True only when all units qualify. Example: a 3 1/4 DH studio
            ' plus a 3 1/4 double slider gives False on the slider, so bPR1 ends False.
            bPR1 = True
            bDH = False
            bSH = False
            bDHStudio = False
            bSHStudio = False
            bDHTrans = False
            bSHTrans = False
            bDS = False
            bTS = False
            bSS = False
            bPS = False
            bCasement = False
            bAwn = False
            bCasePic = False
            bCaseTrans = False
            bNailing = False
            bDoorFunction = False
            bJambliner = False
            bJambSl4Panel = False
            bPR8 = False
            bEnergyPerformance = False
            ' bJambRectOnly likewise starts True and is cleared by the first unit whose Shape text
            ' is not "Rectangle".
            bJambRectOnly = True
            bJambFullCircleOval = False
            fMaxWidth = 0
            fMaxHeight = 0

            For iPanel = 0 To oSMG.WIDs.Count - 1

                strSeriesUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(iPanel), "Unit", "Model")
                strSeriesPerf = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(iPanel), "Performance", "Performance")

                If strSeriesUnit.Contains("Replacement") Then
                    bReplacement = True
                End If
                If strSeriesUnit.Contains("3 1/4") Then
                    b31h = True
                End If

                ' The empty Then branch keeps bPR1 unchanged for qualifying units; only the Else
                ' side writes to it.
                If strSeriesUnit.Contains("3 1/4") And (CSSharedFunctions.CC_IsDoubleHungStudio(oSMG.WIDs(iPanel)) Or CSSharedFunctions.CC_IsDoubleHungTransom(oSMG.WIDs(iPanel))) Then
                Else
                    bPR1 = False
                End If


                If strSeriesPerf.Contains("Impact Missile") Or strSeriesPerf.Contains("Hurricane Zone") Then
                    bPR8 = True
                End If

                If strSeriesPerf.Contains("Energy Performance") Then
                    bEnergyPerformance = True
                End If

                If CSSharedFunctions.CC_IsVinyl(oSMG.WIDs(iPanel)) Then
                    bJambliner = True
                End If

                'following options are also needed for casement/awning pictures and transoms
                If CSSharedFunctions.CC_IsCasement(oSMG.WIDs(iPanel)) Then
                    bCasement = True
                End If

                If CSSharedFunctions.CC_IsAwning(oSMG.WIDs(iPanel)) Then
                    bCasement = True
                End If

                If CSSharedFunctions.CC_IsCasementAwningPicture(oSMG.WIDs(iPanel)) Then
                    bCasePic = True
                End If

                If CSSharedFunctions.CC_IsCasementAwningTransom(oSMG.WIDs(iPanel)) Then
                    bCaseTrans = True
                End If


                If CSSharedFunctions.CC_IsDoubleHung(oSMG.WIDs(iPanel)) Then
                    bDH = True
                End If

                If CSSharedFunctions.CC_IsSingleHung(oSMG.WIDs(iPanel)) Then
                    bSH = True
                End If
                If CSSharedFunctions.CC_IsDoubleHungStudio(oSMG.WIDs(iPanel)) Then
                    bDHStudio = True
                End If
                If CSSharedFunctions.CC_IsSingleHungStudio(oSMG.WIDs(iPanel)) Then
                    bSHStudio = True
                End If
                If CSSharedFunctions.CC_IsDoubleHungTransom(oSMG.WIDs(iPanel)) Then
                    bDHTrans = True
                End If
                If CSSharedFunctions.CC_IsSingleHungTransom(oSMG.WIDs(iPanel)) Then
                    bSHTrans = True
                End If
                If CSSharedFunctions.CC_IsDoubleSlider(oSMG.WIDs(iPanel)) Then
                    bDS = True
                End If
                If CSSharedFunctions.CC_IsTripleSlider(oSMG.WIDs(iPanel)) Then
                    bTS = True
                End If
                If CSSharedFunctions.CC_IsSingleSlider(oSMG.WIDs(iPanel)) Then
                    bSS = True
                End If
                If CSSharedFunctions.CC_IsPictureSlider(oSMG.WIDs(iPanel)) Then
                    bPS = True
                End If


                If CSSharedFunctions.CC_IsExteriorDoor(oSMG.WIDs(iPanel)) Then   'Exterior Door
                    bNailing = True

                End If

                If CSSharedFunctions.CC_IsSlidingDoor(oSMG.WIDs(iPanel)) Then   'Sliding Door
                    bDoorFunction = True

                    'For the FSC Sliding Door with 4 wide panels only
                    fPanelsWide = 0
                    ' The panel count comes from the parent windowset's "Number of Panels Wide"
                    ' layout question and stays 0 when the windowset or question is missing, so
                    ' only an explicit value of 4 sets the four-panel flag.
                    If Not oSMG.WIDs(iPanel).ParentWindowset Is Nothing Then
                        If Not oSMG.WIDs(iPanel).ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then

                            fPanelsWide = oSMG.WIDs(iPanel).ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue

                        End If
                    End If

                    If fPanelsWide = 4 Then
                        bJambSl4Panel = True
                    End If
                End If


                If oSMG.WIDs(iPanel).Shape.ToString <> "Rectangle" Then
                    bJambRectOnly = False
                End If
                If CSSharedFunctions.CC_IsFullCircleOval(oSMG.WIDs(iPanel)) Then
                    bJambFullCircleOval = True
                End If
                fMaxWidth = oSMG.WIDs(iPanel).Width
                fMaxHeight = oSMG.WIDs(iPanel).Height

            Next

            'Current values for the replacement prep question are "Remove original window" or "Cut out deteriorated portions of original window 1/2" Max"
            If strSeries = "Windquest Series" And bReplacement Then
                If bDoorFunction Then
                    strPlane = "PR8"
                Else
                    strPlane = "PR2"
                End If
            ElseIf bReplacement Then
                If (bDH Or bDHStudio Or bDHTrans Or bDS Or bTS) And b31h And Not bPR1 Then
                    strPlane = "PR3"
                ElseIf bCasement Or bAwn Or bCasePic Or bCaseTrans Or bPR1 Then
                    strPlane = "PR1"
                ElseIf bDoorFunction Then
                    strPlane = "PR8"
                Else
                    strPlane = "PR2"
                End If
            ElseIf bNailing Then
                strPlane = "INST6"
            Else
                strPlane = "DRILL"
            End If


            ReplacementPrep.Visible = True
            ' All answers are hidden first so that only those the lookup approves become visible;
            ' without this, answers shown on an earlier pass would stay visible.
            ReplacementPrep.HideAllAnswers()

            For Each ans As Answer In ReplacementPrep.Answers
                ' An answer is shown only when the returned string equals "True" exactly; any
                ' other result, including the "-" argument's fallback, leaves it hidden.
                strBackend = CommonConstants.PK_LookupAttribute(oSMG.WIDs(0), "138", strPlane, ans.BackendName, "-")

                If strBackend = "True" Then
                    ans.Visible = True
                End If


                If ans.Visible = True Then

                    'Hide head expander on non-rectangular vinyl units and frame expander on full circle/oval vinyl units
                    If bJambliner Then
                        ' For vinyl units, head expanders are dropped when any unit is
                        ' non-rectangular, and frame expanders when any unit is a full circle or
                        ' oval.
                        If (Not bJambRectOnly And ans.BackendName.Contains("Head Expander")) OrElse (bJambFullCircleOval And ans.BackendName.Contains("Frame Expander")) Then
                            ans.Visible = False
                        End If
                    End If

                End If
            Next

            ' This pass applies the head expander rule to every answer, whether or not the lookup
            ' made it visible.
            If bJambliner And Not bJambRectOnly Then
                For Each ans As Answer In ReplacementPrep.Answers
                    If (ans.BackendName.Contains("Head Expander")) Then
                        ans.Visible = False
                    End If
                Next
            End If
        End If
        ' Runs whether or not the answers were filtered above.
        ValidateCurrentQuestion(ReplacementPrep, SourceWrap, oSMG)

    End Sub

    ''' <summary>
    ''' Handles the prep question for Forgent and Teutonic Series, the two series the replacement
    ''' prep validator returns early for. It picks one code per series and shows the answers whose
    ''' attribute lookup is "True", then always runs ValidateCurrentQuestion unless the question is
    ''' Nothing.
    ''' </summary>
    Private Sub Validate_InstallationPrep(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByVal strSeries As String, ByRef InstallationPrep As Question)

        If InstallationPrep Is Nothing Then
            Exit Sub
        End If

        Dim strVSAPUnit As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Prep for Installation")
        Dim strCurrentValue As String = ""
        Dim bReplacement As Boolean = False
        Dim strBackend As String
        Dim i As Integer
        Dim strSeriesUnit, strSeriesPerf As String

        ' Filtering happens only for those two series with "Prep for Installation" set to "Yes";
        ' otherwise the answers are left as they are before validation.
        If (strSeries = "Forgent Series" Or strSeries = "Teutonic Series") And strVSAPUnit = "Yes" Then
            ' Only the model text decides bReplacement; the performance value is read but does not
            ' affect the choice.
            For i = 0 To oSMG.WIDs.Count - 1
                strSeriesUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Model")
                strSeriesPerf = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Performance", "Performance")

                If strSeriesUnit.Contains("Replacement") Then
                    bReplacement = True
                End If
            Next

            ' Teutonic always ends as PR11. Forgent always ends as PR13, because the assignment
            ' after this If overrides whichever of PR10 or PR12 was chosen.
            If strSeries = "Teutonic Series" Then
                strCurrentValue = "PR11"
            ElseIf bReplacement Then
                strCurrentValue = "PR10"
            Else
                strCurrentValue = "PR12"
            End If

            If strSeries = "Forgent Series" Then strCurrentValue = "PR13"


            InstallationPrep.Visible = True
            ' Hiding everything first means only answers approved for the chosen code stay
            ' visible.
            InstallationPrep.HideAllAnswers()

            For Each ans As Answer In InstallationPrep.Answers
                ' The lookup uses the first unit of the group, so the group must hold at least one
                ' unit when filtering runs.
                strBackend = CommonConstants.PK_LookupAttribute(oSMG.WIDs(0), "138", strCurrentValue, ans.BackendName, "-")

                If strBackend = "True" Then
                    ans.Visible = True
                End If
            Next

        End If

        ValidateCurrentQuestion(InstallationPrep, SourceWrap, oSMG)

    End Sub

End Class
