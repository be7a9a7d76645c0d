' Filters the questions of the Hardware-Accessories page for a window: each Filter_ method takes
' the window and one Question, and returns at once if the question is Nothing. Otherwise it reads
' the current back-end values of other questions through GetQuestionCurrentBackEndValue, together
' with the CC_ series checks, and from them turns the question or some of its answers visible or
' hidden. The color filters narrow their answers by hiding all of them, then re-showing each
' answer whose attribute lookup in a numbered table returns "True". Each method calls
' ValidateCurrentQuestion on its question after all of its visibility changes. The methods keep no
' fields of their own and share only the window and question passed in.
Imports TormeVex
Imports ZALDETIA.PK200.PKLibrary
Imports ZALDETIA.PK2.PKLibrary
Imports ZALDETIA.PK3.PKLibrary
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits WeltaRia.VSAPKLibrary

    '==================================================
    'Hardware-Accessories Page
    '==================================================
#Region "Hardware-Accessories Page"

    ''' <summary>
    ''' FilterHandlePullsColor
    ''' </summary>
    ''' <param name="SourceWindow"></param>
    ''' <param name="PullHandlesColor"></param>
    ''' <remarks></remarks>
    Private Sub Filter_PullHandlesColor(ByVal SourceWindow As AWindow, ByRef PullHandlesColor As Question)
        ' Every method in this region starts with this guard because the question may be absent
        ' from the page; returning early also skips validation.
        If PullHandlesColor Is Nothing Then Exit Sub

        Dim strHardwarePackageColor As String
        Dim strPullHandleColor As String = ""
        Dim strPullHandle As String
        Dim strPullHandleColorAttribute As String = ""
        Dim PullHandlecolorAnswer As Answer
        Dim strLookupPullHandleCodeColor As String = "-"
        Dim isFoldingWindow As Boolean

        isFoldingWindow = CC_IsFoldingDoorOrWindow(SourceWindow)

        ' Both values come from the Hardware-Accessories page, and the rules below treat an empty
        ' value as no pull handle or no package color.
        strPullHandle = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Pull Handle(s)", True, "")
        strHardwarePackageColor = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color Package", True, "")

        ' The question is turned on only for folding units with a real pull handle, so an empty
        ' value, "None" or any value containing "Prep" leaves it untouched. The method never sets
        ' Visible to False, so in those cases the question keeps whatever visibility it already
        ' had. The package color is copied only inside this branch, so answers are never narrowed
        ' on non-folding units.
        If isFoldingWindow And Not (strPullHandle = "" Or strPullHandle = "None" Or strPullHandle.Contains("Prep")) Then
            PullHandlesColor.Visible = True
            If strHardwarePackageColor <> "" Then
                strPullHandleColor = strHardwarePackageColor
            End If
        End If

        ' When a color is known, all answers are hidden and each one is shown again only if lookup
        ' table "306", keyed by that color and the answer's back-end name, returns exactly "True".
        ' Any other result keeps the answer hidden, and with no color the answer list is left as
        ' it was.
        If strPullHandleColor <> "" Then
            PullHandlesColor.HideAllAnswers()
            For Each PullHandlecolorAnswer In PullHandlesColor.Answers
                strPullHandleColorAttribute = PK_LookupAttribute(SourceWindow, "306", strPullHandleColor, PullHandlecolorAnswer.BackendName, strLookupPullHandleCodeColor)
                If strPullHandleColorAttribute = "True" Then
                    PullHandlecolorAnswer.Visible = True
                End If
            Next
        End If

        ' Validation runs whether or not anything changed above.
        ValidateCurrentQuestion(PullHandlesColor, Nothing)

    End Sub

    ''' <summary>
    ''' FilterHandleStyle - locking style - Open/Close Only or Rotating
    ''' </summary>
    ''' <param name="SourceWindow"></param>
    ''' <param name="HandleStyle"></param>
    ''' <remarks></remarks>
    Private Sub Filter_HandleStyle(ByVal SourceWindow As AWindow, ByRef HandleStyle As Question)
        If HandleStyle Is Nothing Then Exit Sub


        Dim isUltra As Boolean
        Dim isTiltTurn As Boolean
        Dim isComponentParts As Boolean
        ' Advantage-series windows hide the question; the check is a substring test on the series
        ' name.
        If Not HandleStyle Is Nothing And (SourceWindow.SeriesName.ToString.Contains("Advantage")) Then
            HandleStyle.Visible = False
        End If
        isUltra = CC_IsUltra(SourceWindow)
        isTiltTurn = CC_IsTiltTurn(SourceWindow)
        isComponentParts = CC_IsComponentParts(SourceWindow)
        ' This show rule runs after the Advantage hide, so a window that matches both ends up
        ' visible.
        If Not HandleStyle Is Nothing And isTiltTurn And isUltra And Not isComponentParts Then
            HandleStyle.Visible = True

        End If

        ValidateCurrentQuestion(HandleStyle, Nothing)
    End Sub

    ''' <summary>
    ''' FilterHandleStyle - locking style - Turn Lock, DirgentKeyed, Lockout
    ''' </summary>
    ''' <param name="SourceWindow"></param>
    ''' <param name="LockType"></param>
    ''' <remarks></remarks>
    Private Sub Filter_LockType(ByVal SourceWindow As AWindow, ByRef LockType As Question)
        If LockType Is Nothing Then Exit Sub

        Dim TiltTurnUnits As Boolean
        Dim isUltra As Boolean

        Dim strUnitType As String
        Dim strHandleStyle As String
        Dim strHinging As String
        TiltTurnUnits = CC_IsTiltTurn(SourceWindow)
        isUltra = CC_IsUltra(SourceWindow)
        strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        strHinging = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
        strHandleStyle = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Handle Style", True, "")
        ' Shown only for Ultra tilt-turn units whose Handle Style is "Dirigent Keyed" and whose
        ' unit type is one of the three listed; otherwise visibility is left unchanged.
        If TiltTurnUnits And isUltra And strHandleStyle = "Dirigent Keyed" And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Sash Only") Then
            LockType.Visible = True

        End If

        ' Answer filtering runs whatever the question's visibility. TL and TR keep both answers,
        ' VH hides "Lock Out", and any other hinging value, empty included, hides "Turn Lock".
        If strHinging = "TR" Or strHinging = "TL" Or strHinging = "VH" Then
            If strHinging = "VH" Then
                LockType.Answers.SetVisible(False, "Lock Out")
            End If
        Else
            LockType.Answers.SetVisible(False, "Turn Lock")
        End If
        ValidateCurrentQuestion(LockType, Nothing)

    End Sub

    ''' <summary>
    ''' FilterHandleColor
    ''' </summary>
    ''' <param name="SourceWindow"></param>
    ''' <param name="HandleColor"></param>
    ''' <remarks></remarks>
    Private Sub Filter_HandleColor(ByVal SourceWindow As AWindow, ByRef HandleColor As Question)
        If HandleColor Is Nothing Then Exit Sub

        Dim strLookupHandlePkgCodeColor As String
        Dim strHandlecolorAttribute As String
        Dim isHeritage4950 As Boolean
        Dim isUltra As Boolean
        Dim is4500 As Boolean
        Dim isTiltTurn As Boolean
        Dim HandleColorAnswer As Answer
        Dim isLuxeVista As Boolean
        Dim strUnitType As String
        Dim strCustodialLock As String
        strLookupHandlePkgCodeColor = ""
        strHandlecolorAttribute = ""


        'CC 1202
        'CC 1243
        'CD -3163
        'clpt 430 changes
        'CD-4657, Update Recessed Pull Delegates
        'CD-5025, Add Handle Color to Delegates
        'CD-6140, Removed all vars/logic for handle color pkg in H/W Access-Delegates
        'changes due to CD 1298
        'Changes due to CD-3723 - Handle Color pkg Not working for H/W Lock Type = Dirigent Keyed
        'CD-7509, CD-6757
        ' CD-8420
        'CD-10170, Handle Color Package is not correctly
        'changes done for CD:10398,CD:10329
        'CD-12861 Issue with HTT
        'CD-12308 Handle Color pkg population of HTT/4950
        'PBI96154 CD-10525 Handle Color Pkg for UTT, 4500, and 4500 CL
        'CD-27136 starts
        isTiltTurn = CC_IsTiltTurn(SourceWindow)
        isHeritage4950 = CC_IsHeritage(SourceWindow)
        isUltra = CC_IsUltra(SourceWindow)
        is4500 = CC_Is4500(SourceWindow)
        isLuxeVista = CC_IsVistaLuxeAL((SourceWindow))
        strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")

        'CD-27136 ends
        strCustodialLock = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custodial Lock", True, "")
        ' Tilt-turn units of the three listed unit types turn the question on, unless
        ' CC_IsVistaLuxeAL is true.
        If isTiltTurn And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Sash Only") And isLuxeVista = False Then
            HandleColor.Visible = True
        End If

        ' The lookup key comes from the first matching series, so a window flagged both Heritage
        ' and Ultra uses "HTT". A 4500 tilt-turn unit with Custodial Lock "Yes - Keyed Alike" gets
        ' "4500Custodial", and any other 4500 gets "4500". If no series matches, the key stays
        ' empty and the answers are not narrowed.
        If isHeritage4950 Then
            strLookupHandlePkgCodeColor = "HTT"
        ElseIf isUltra Then
            strLookupHandlePkgCodeColor = "UTT"
        ElseIf is4500 And isTiltTurn And strCustodialLock = "Yes - Keyed Alike" Then
            strLookupHandlePkgCodeColor = "4500Custodial"
        ElseIf is4500 Then
            strLookupHandlePkgCodeColor = "4500"
        End If
        'CD-37994
        If Not strLookupHandlePkgCodeColor = "" And Not HandleColor Is Nothing Then
            HandleColor.HideAllAnswers()
            For Each HandleColorAnswer In HandleColor.Answers
                ' Table "318" decides each answer with the same pattern as the pull-handle filter:
                ' all answers are hidden first, then re-shown only on an exact "True".
                strHandlecolorAttribute = PK_LookupAttribute(SourceWindow, "318", strLookupHandlePkgCodeColor, HandleColorAnswer.BackendName, "-")

                If strHandlecolorAttribute = "True" Then
                    HandleColorAnswer.Visible = True
                End If
            Next
        End If
        ' This runs after the lookup, so "No Handle" is hidden for every unit type except "Sash
        ' Only" even when table "318" allowed it. The Nothing check avoids failing when that
        ' answer is absent.
        If strUnitType <> "Sash Only" Then
            If Not HandleColor.Answers("No Handle") Is Nothing Then
                HandleColor.Answers("No Handle").Visible = False

            End If
        End If


        ' Unlike most filters here, this one passes the window to validation.
        ValidateCurrentQuestion(HandleColor, SourceWindow)

    End Sub

    ''' <summary>
    ''' FilterHingeCoverColor - visibility of question based on answers of other questions
    ''' </summary>
    ''' <param name="SourceWindow"></param>
    ''' <param name="HingeCoverColor"></param>
    ''' <remarks></remarks>
    Private Sub Filter_HingeCoverColor(ByVal SourceWindow As AWindow, ByRef HingeCoverColor As Question)
        If HingeCoverColor Is Nothing Then Exit Sub

        'Changes due to CD 3147 - Populate 4500 CL hinge cover colors
        'Changes due to CD-3363
        Dim TiltTurnUnits As Boolean
        Dim strUnitType As String
        Dim is4500 As Boolean
        Dim strLookupHandleAccessories As String
        Dim strHandlecolorAttribute As String
        Dim HandleColorAnswer As Answer
        Dim HeritageUnits As Boolean
        strLookupHandleAccessories = ""
        strHandlecolorAttribute = ""

        TiltTurnUnits = CC_IsTiltTurn(SourceWindow)
        HeritageUnits = CC_IsHeritage(SourceWindow)
        is4500 = CC_Is4500(SourceWindow)
        strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        ' Shown for tilt-turn units that are Heritage or 4500 and of the three listed unit types.
        If TiltTurnUnits And (HeritageUnits Or is4500) And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Sash Only") Then
            HingeCoverColor.Visible = True
        End If
        ' Heritage takes priority over 4500 for the key into table "326". The key does not depend
        ' on tilt-turn, so a Heritage window narrows its answers even when the question was not
        ' made visible here.
        If HeritageUnits Then
            strLookupHandleAccessories = "TT"
        ElseIf is4500 Then
            strLookupHandleAccessories = "4500"

        End If

        If Not strLookupHandleAccessories = "" And Not HingeCoverColor Is Nothing Then
            HingeCoverColor.HideAllAnswers()
            For Each HandleColorAnswer In HingeCoverColor.Answers
                strHandlecolorAttribute = PK_LookupAttribute(SourceWindow, "326", strLookupHandleAccessories, HandleColorAnswer.BackendName, "-")
                If strHandlecolorAttribute = "True" Then
                    HandleColorAnswer.Visible = True
                End If
            Next
        End If
        ' "No Hinge Cover" is removed only for Heritage tilt-turn units that are not "Sash Only";
        ' 4500 units keep it whenever the lookup allows it.
        If strUnitType <> "Sash Only" And (TiltTurnUnits And HeritageUnits) Then
            If Not HingeCoverColor.Answers("No Hinge Cover") Is Nothing Then
                HingeCoverColor.Answers("No Hinge Cover").Visible = False
            End If
        End If

        ValidateCurrentQuestion(HingeCoverColor, SourceWindow)

    End Sub

    ''' <summary>
    ''' Filter_SecurityLockTiltTurn
    ''' </summary>
    ''' <param name="SourceWindow"></param>
    ''' <param name="SecurityLockTiltTurn"></param>
    ''' <remarks></remarks>
    Private Sub Filter_SecurityLockTiltTurn(ByVal SourceWindow As AWindow, ByRef SecurityLockTiltTurn As Question)
        If SecurityLockTiltTurn Is Nothing Then Exit Sub

        'Changes for CD-2987
        Dim TiltTurnUnits As Boolean
        Dim isHeritage As Boolean
        Dim strUnitType As String
        Dim strHingingVal As String

        TiltTurnUnits = CC_IsTiltTurn(SourceWindow)
        isHeritage = CC_IsHeritage(SourceWindow)
        strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        strHingingVal = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
        ' Requires a Heritage tilt-turn unit of a listed unit type with hinging TL, TR, IL or IR.
        ' For example, a Heritage tilt-turn complete unit with VH hinging is left unchanged.
        If TiltTurnUnits And isHeritage And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Sash Only") Then
            'CD-3158 - CD-3677
            If strHingingVal = "TL" Or strHingingVal = "TR" Or strHingingVal = "IL" Or strHingingVal = "IR" Then
                SecurityLockTiltTurn.Visible = True
            End If

        End If

        ValidateCurrentQuestion(SecurityLockTiltTurn, Nothing)

    End Sub

    ''' <summary>
    ''' Friction Limiters for Tilt Turn Series
    ''' </summary>
    ''' <param name="SourceWindow"></param>
    ''' <param name="FrictionLimiterTiltTurn"></param>
    ''' <remarks></remarks>
    Private Sub Filter_FrictionLimiterTiltTurn(ByVal SourceWindow As AWindow, ByRef FrictionLimiterTiltTurn As Question)
        If FrictionLimiterTiltTurn Is Nothing Then Exit Sub

        Dim TiltTurnUnits As Boolean
        Dim strUnitType As String
        Dim strConstructionType As String
        Dim strHinging As String
        Dim strFrictionLimiterVal As String
        ' Starts as "No" and becomes "Yes" only when a width threshold below is met; here only
        ' "Complete Unit" and "Mull Kit" qualify, so "Sash Only" never does.
        strFrictionLimiterVal = "No"
        TiltTurnUnits = CC_IsTiltTurn(SourceWindow)

        strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        strConstructionType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Construction Type", True, "")
        strHinging = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
        ' Finished Frame and Flush Unit need a width of at least 25.1875, Basic Frame needs at
        ' least 29.1875, and in every case hinging must be TL, TR, IL or IR. For example, a unit
        ' 27 wide with TL hinging qualifies as Finished Frame but not as Basic Frame, and exactly
        ' 25.1875 qualifies because the test is >=. Any other construction type never qualifies.
        If TiltTurnUnits And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit") Then
            'CD-3995- Start
            If strConstructionType = "Finished Frame" Then
                If SourceWindow.Width >= 25.1875 And (strHinging = "TL" Or strHinging = "TR") Then
                    strFrictionLimiterVal = "Yes"
                ElseIf SourceWindow.Width >= 25.1875 And (strHinging = "IL" Or strHinging = "IR") Then
                    strFrictionLimiterVal = "Yes"

                End If
            ElseIf strConstructionType = "Basic Frame" Then
                If SourceWindow.Width >= 29.1875 And (strHinging = "TL" Or strHinging = "TR") Then
                    strFrictionLimiterVal = "Yes"
                ElseIf SourceWindow.Width >= 29.1875 And (strHinging = "IL" Or strHinging = "IR") Then
                    strFrictionLimiterVal = "Yes"

                End If
            ElseIf strConstructionType = "Flush Unit" Then
                If SourceWindow.Width >= 25.1875 And (strHinging = "TL" Or strHinging = "TR") Then
                    strFrictionLimiterVal = "Yes"
                ElseIf SourceWindow.Width >= 25.1875 And (strHinging = "IL" Or strHinging = "IR") Then
                    strFrictionLimiterVal = "Yes"

                End If
            End If
            'CD-3995-End
        End If
        If strFrictionLimiterVal = "Yes" Then
            FrictionLimiterTiltTurn.Visible = True
        End If
        ' This check is separate from the threshold check and is not limited by tilt-turn or unit
        ' type. A Flush Unit wider than 48 (strictly, so 48 itself is excluded) with TL, TR, TNL,
        ' TNR, IL or IR hinging loses the "No" answer, so a flush unit 50 wide with TL hinging
        ' must take another answer.
        If strConstructionType = "Flush Unit" And SourceWindow.Width > 48 And (strHinging = "TL" Or strHinging = "TR" Or strHinging = "TNL" Or strHinging = "TNR" Or strHinging = "IL" Or strHinging = "IR") Then
            FrictionLimiterTiltTurn.Answers.SetVisible(False, "No")

        End If
        ValidateCurrentQuestion(FrictionLimiterTiltTurn, Nothing)

    End Sub

    ''' <summary>
    ''' Sash Limiters for Hopper Only Units
    ''' </summary>
    ''' <param name="SourceWindow"></param>
    ''' <param name="SashLimiterHopper"></param>
    ''' <remarks></remarks>
    Private Sub Filter_SashLimiterHopper(ByVal SourceWindow As AWindow, ByRef SashLimiterHopper As Question)
        If SashLimiterHopper Is Nothing Then Exit Sub

        Dim TiltTurnUnits As Boolean
        Dim strHinging As String

        TiltTurnUnits = CC_IsTiltTurn(SourceWindow)

        strHinging = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
        ' Only tilt-turn units with VH hinging turn this question on; all others keep their
        ' existing visibility.
        If TiltTurnUnits And strHinging = "VH" Then
            SashLimiterHopper.Visible = True

        End If
        ValidateCurrentQuestion(SashLimiterHopper, Nothing)
    End Sub


#End Region


End Class
