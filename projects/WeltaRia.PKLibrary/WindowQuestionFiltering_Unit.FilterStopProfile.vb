' Filters the choices and visibility of three window questions (stop profile, unit package and
' construction type) from the window's current backend answers and the product flags read through
' CSSharedFunctions. Each filter first gathers flags and answer strings. It then hides whole
' questions or single answers, and in places reveals only the answers that a PK_LookupAttribute
' table marks "True" for a chosen answer code. Each filter ends with ValidateCurrentQuestion. The
' construction-type filter also walks every window in the source window's group and copies the
' first non-empty construction type into the later windows, and the stop-profile filter syncs its
' question to corner units.
Imports ZALDETIA.Barcode
Imports ZALDETIA.ComponentManager
Imports TormeVex
Imports ZALDETIA.DataAccessLayer
Imports WeltaRia
Imports ZALDETIA.ServerProxy
Imports ZALDETIA.TimingLayer
Imports ZALDETIA.VisualBasic
Imports ZALDETIA.VisualBasic.DBMigration
Imports ZALDETIA.Wizard

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

#Region " Private Methods "


    ''' <summary>
    ''' Works in stages: it reads the model, unit type, frame type and product flags, then either
    ''' hides the whole question when the product gate fails or picks an answer code. With a code,
    ''' it reveals only the answers that lookup table 308 enables and then applies fixed per-answer
    ''' overrides. Validation and corner syncing run on every path once StopProfile is non-null;
    ''' StopProfile is changed only through its properties.
    ''' </summary>
    Private Sub FilterStopProfile(ByVal SourceWindow As AWindow, ByVal strSeries As String, ByRef StopProfile As Question)
        If StopProfile Is Nothing Then Exit Sub
        Dim bolIsInteriorSwingingDoor As Boolean
        Dim bolIsInteriorPocketDoor As Boolean
        Dim bolIsCasementProduct As Boolean
        Dim bolIsAwning As Boolean
        Dim bolIsDoubleSingleHungStudio As Boolean
        Dim bolIsDoubleSingleHungTransom As Boolean
        Dim bolIsDoorTransom As Boolean
        Dim bolIsDoorReplacementWithSashSet As Boolean
        Dim bolIsInswingCasement As Boolean
        Dim bolIsInswingFrenchCasement As Boolean
        Dim bolIsSwingingDoorTransom As Boolean
        Dim bolIsSlidingDoorTransom As Boolean
        Dim bolIsVinyl As Boolean
        Dim bolIsVistaLuxeAL As Boolean
        Dim bolIsVistaLuxeDirectSet As Boolean
        Dim strUnit As String = ""
        Dim strUnitType As String = ""
        Dim strFrameType As String = ""
        Dim bolIsMiteredCorner As Boolean
        Dim bolIsBoxedCornerPost As Boolean
        Dim bolIsVistaLuxeWoodCore As Boolean
        Dim bolisdevserver As Boolean

        ' These three backend values drive every string test below; models are matched as exact
        ' strings, except "Push Out", which is matched as a substring.
        strUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
        strUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        strFrameType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Type")

        bolIsInteriorSwingingDoor = CSSharedFunctions.CC_IsInteriorSwingingDoor(SourceWindow)
        bolIsInteriorPocketDoor = CSSharedFunctions.CC_IsInteriorPocketDoor(SourceWindow)
        bolIsCasementProduct = CSSharedFunctions.CC_IsCasementProduct(SourceWindow)
        bolIsAwning = CSSharedFunctions.CC_IsAwning(SourceWindow)
        bolIsDoubleSingleHungStudio = CSSharedFunctions.CC_IsDoubleSingleHungStudio(SourceWindow)
        bolIsDoubleSingleHungTransom = CSSharedFunctions.CC_IsDoubleSingleHungTransom(SourceWindow)
        bolIsInswingCasement = CSSharedFunctions.CC_IsInswingCasement(SourceWindow)
        bolIsInswingFrenchCasement = CSSharedFunctions.CC_IsInswingFrenchCasement(SourceWindow)
        bolIsSwingingDoorTransom = CSSharedFunctions.CC_IsSwingingDoorTransom(SourceWindow)
        bolIsSlidingDoorTransom = CSSharedFunctions.CC_IsSlidingDoorTransom(SourceWindow)
        bolIsVinyl = CSSharedFunctions.CC_IsVinyl(SourceWindow)
        bolIsVistaLuxeAL = CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow)
        bolIsVistaLuxeDirectSet = CSSharedFunctions.CC_IsVistaLuxeDirectSet(SourceWindow)
        bolIsMiteredCorner = CSSharedFunctions.CC_IsMiteredCorner(SourceWindow)
        bolIsBoxedCornerPost = CSSharedFunctions.CC_IsBoxedCornerPost(SourceWindow)
        bolIsVistaLuxeWoodCore = CSSharedFunctions.CC_IsVistaLuxeWoodCore(SourceWindow)
        bolisdevserver = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)

        ' A sliding or swinging transom matched to a crank-out or push-out casement profile counts
        ' as a casement from here on, so it can pass the product gate and receive the
        ' "CasementProduct" code.
        If (bolIsSlidingDoorTransom Or bolIsSwingingDoorTransom) _
        And (strUnit = "Match Crank Out Profile" Or strUnit = "Match Push Out Profile" Or strUnit = "Match XL Crank Out Profile" Or strUnit = "Match EP Crank Out Profile" Or strUnit = "Match EP Push Out Profile") Then
            bolIsCasementProduct = True
        End If

        ' A door transom is a sliding, swinging, studio or hung transom matched to a traditional
        ' or Sterling profile; it selects "DHProduct" and exempts the unit from the impact-rating
        ' Square hiding.
        bolIsDoorTransom = False
        If (bolIsSlidingDoorTransom Or bolIsSwingingDoorTransom Or bolIsDoubleSingleHungStudio Or bolIsDoubleSingleHungTransom) _
        And ((strUnit = "Match Traditional Profile") Or (strUnit = "Match Sterling Profile") Or (strUnit = "Match XL Sterling Profile")) Then
            bolIsDoorTransom = True
        End If

        bolIsDoorReplacementWithSashSet = CBool("False")

        ' This needs a sliding transom matched to the sliding door profile, or a swinging transom
        ' matched to an inswing or outswing door profile, and also the frame type "Sash Set"; it
        ' selects "DRProduct".
        If ((bolIsSlidingDoorTransom And strUnit = "Match Sliding Door Profile") _
        Or (bolIsSwingingDoorTransom And (strUnit = "Match Inswing Door Profile" Or strUnit = "Match Outswing Door Profile"))) _
        And strFrameType = "Sash Set" Then
            bolIsDoorReplacementWithSashSet = CBool("True")
        End If

        ' VB binds Not before And before Or, so this reads as (any of the five product kinds, not
        ' inswing or inswing French casement, not vinyl, not VistaLuxe AL, and not "Glass Only")
        ' Or VistaLuxe direct set. A VistaLuxe direct set therefore enters even when it is glass
        ' only or vinyl, and failing the test hides the whole question.
        If ((bolIsInteriorSwingingDoor Or bolIsInteriorPocketDoor Or bolIsCasementProduct Or bolIsDoorTransom Or bolIsDoorReplacementWithSashSet) And _
           Not bolIsInswingCasement And Not bolIsInswingFrenchCasement And Not bolIsVinyl And Not bolIsVistaLuxeAL And Not strUnitType = "Glass Only" Or bolIsVistaLuxeDirectSet) Then

            Dim answCode As String = ""
            Dim strHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging")
            Dim strPerformance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance")
            Dim strHardware As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen")

            Dim bolIsDirectSet As Boolean
            Dim bolIsComponentParts As Boolean
            Dim bolIsComponentPartsStops As Boolean
            Dim bolIsComponentPartsStopsOperatorCover As Boolean
            Dim bolCasementTransomPicture As Boolean
            Dim bolIsVistaLuxe As Boolean
            Dim bolIsUltra As Boolean
            Dim bolIsHeritage As Boolean
            Dim bolIsClassic As Boolean
            Dim bolIsVivante As Boolean
            Dim bolIsFrenchCasement As Boolean
            Dim bolIsSpringScreenConversionKit As Boolean

            bolIsDirectSet = CSSharedFunctions.CC_IsDirectSet(SourceWindow)
            bolIsComponentParts = CSSharedFunctions.CC_IsComponentParts(SourceWindow)
            bolIsComponentPartsStops = CSSharedFunctions.CC_IsComponentPartsStops(SourceWindow)
            bolIsComponentPartsStopsOperatorCover = CSSharedFunctions.CC_IsComponentPartsStopsOperatorCover(SourceWindow)
            bolCasementTransomPicture = CSSharedFunctions.CC_IsCasementTransomPicture(SourceWindow)
            bolIsVistaLuxe = CSSharedFunctions.CC_IsVistaLuxe(SourceWindow)
            bolIsUltra = CSSharedFunctions.CC_IsUltra(SourceWindow)
            bolIsHeritage = CSSharedFunctions.CC_IsHeritage(SourceWindow)
            bolIsClassic = CSSharedFunctions.CC_IsClassic(SourceWindow)
            bolIsVivante = CSSharedFunctions.CC_IsVivante(SourceWindow)
            bolIsFrenchCasement = CSSharedFunctions.CC_IsFrenchCasement(SourceWindow)
            bolIsSpringScreenConversionKit = CSSharedFunctions.CC_IsSpringScreenConversionKit(SourceWindow)
            ' Vivante hides the question, but filtering goes on, and the French casement rule
            ' further down can make it visible again.
            If bolIsVivante Then
                StopProfile.Visible = False
            End If

            ' Only these five unit types get a base code, and the first matching product kind
            ' wins. An interior door outside the exact "Advantage Series" string falls through to
            ' the remaining checks, and the VistaLuxe block below can overwrite the code.
            If (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Frame Only" Or strUnitType = "Parts Only" Or strUnitType = "Component Part Kit") Then
                If (bolIsInteriorSwingingDoor Or bolIsInteriorPocketDoor) And strSeries = "Advantage Series" Then
                    answCode = "IntDoor"
                ElseIf bolIsCasementProduct And Not strUnit.Contains("Push Out") And Not bolIsInswingCasement And Not bolIsInswingFrenchCasement And Not bolIsVistaLuxe Then
                    answCode = "CasementProduct"
                ElseIf bolIsVistaLuxe Then
                    answCode = "VistaLuxe"
                ElseIf bolIsDoorTransom Then
                    answCode = "DHProduct"
                ElseIf bolIsDoorReplacementWithSashSet Then
                    answCode = "DRProduct"
                End If
            End If

            ' bolYes stays True unless a mitered-corner VistaLuxe direct set has a fractional
            ' glass thickness other than 7/8", 1 3/8" or blank; only then is the direct-set code
            ' withheld.
            Dim bolYes As Boolean = True

            'If VistaLuxe AL then only filter down if set is 7/8 or 1 3/8 thick is there currently not lip for this frame.  Also if ever Slip Sash is a Screen only Unit then do not filter Profile down.
            If bolIsVistaLuxe Then
                ' A direct set that lost bolYes falls through to the screen/glass-only and hinging
                ' tests and otherwise keeps the code chosen above. For example, a mitered Complete
                ' Unit with 1" glass and hinging other than "S" keeps "VistaLuxe" instead of
                ' "VistaLuxeDS".
                If bolIsVistaLuxeDirectSet Then
                    If bolIsMiteredCorner Then
                        Dim strBackendFracThickVal As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Fractional Glass Thickness")
                        If strBackendFracThickVal = "7/8""" Or strBackendFracThickVal = "1 3/8""" Or strBackendFracThickVal = "" Then
                            'Do nothing as this thickness is allowed to have a lip.
                        Else
                            bolYes = False
                        End If
                    End If
                End If

                'Filter VLAL set first so that only one lip choice makes it called to the QAF
                If bolIsVistaLuxeDirectSet And bolYes Then
                    Dim strGrille As String = CSSharedFunctions.GetGrilleAppBackEndValue(SourceWindow)
                    'If GrillePattern = performance grille then change answdown xtion to PDL because there is no PDL egsech in vl window
                    If strGrille = "Performance Divided Lites" Then
                        answCode = "VistaLuxeDSPDL"
                    Else
                        answCode = "VistaLuxeDS"
                    End If
                ElseIf (strUnitType = "Screen Only" Or strUnitType = "Glass Only") Then
                    ' Screen-only and glass-only units get the plain VistaLuxe code here, even
                    ' though the unit-type list above gives them no code.
                    answCode = "VistaLuxe"
                ElseIf (bolIsAwning Or bolIsCasementProduct) And strHinging = "S" Then
                    ' The hinging must be exactly "S"; "SS" does not match, so such a unit keeps
                    ' its earlier code.
                    answCode = "VistaLuxeMarvel"
                End If
            ElseIf bolIsCasementProduct AndAlso bolIsUltra AndAlso bolIsDirectSet AndAlso Not (strPerformance.Contains("Impact") Or strPerformance.Contains("Hurricane")) And bolYes Then
                ' This branch is only reached for non-VistaLuxe units. Performance values
                ' containing "Impact" or "Hurricane" anywhere block the Ultra direct-set codes and
                ' leave the earlier code in place.
                Dim strGrille As String = CSSharedFunctions.GetGrilleAppBackEndValue(SourceWindow)
                'If GrillePattern = performance grille then change answdown xtion to PDL because there is no PDL egsech in vl window
                If strGrille = "Performance Divided Lites" Then
                    answCode = "UltraDSPDL"
                Else
                    answCode = "UltraDS"
                End If
            End If
            ' Every answer is hidden first, so an empty code leaves all answers hidden, apart from
            ' any that the Stepped rule below shows again.
            StopProfile.HideAllAnswers()

            If answCode <> "" Then
                For Each answ As Answer In StopProfile.Answers
                    ' Table 308 is keyed by answer code and answer backend name, and only the
                    ' exact string "True" reveals the answer.
                    Dim answCodeValue As String = PK_LookupAttribute(SourceWindow, "308", answCode, answ.BackendName, "-")
                    If answCodeValue = "True" Then
                        answ.Visible = True
                    End If
                Next
            End If

            '===================== case2341 =====================================================

            If strUnit.Contains("Push Out") Then
                ' These hides run after the lookup and override it, so push-out models never offer
                ' Beveled, Commercial (Round Edge) or Colonial. An answer the question lacks is
                ' skipped.
                If StopProfile.Answers("Beveled") Is Nothing Then
                Else
                    StopProfile.Answers("Beveled").Visible = False
                End If
                If StopProfile.Answers("Commercial (Round Edge)") Is Nothing Then
                Else
                    StopProfile.Answers("Commercial (Round Edge)").Visible = False
                End If
                If StopProfile.Answers("Colonial") Is Nothing Then
                Else
                    StopProfile.Answers("Colonial").Visible = False
                End If
            End If

            ' Ratings containing "Impact Missile D" or "Hurricane Zone" remove both square
            ' profiles, except for door transoms and door replacements with sash sets.
            If (strPerformance.Contains("Impact Missile D") Or strPerformance.Contains("Hurricane Zone")) And Not bolIsDoorTransom And Not bolIsDoorReplacementWithSashSet Then
                If Not StopProfile Is Nothing Then
                    If StopProfile.Answers("Square") Is Nothing Then
                    Else
                        StopProfile.Answers("Square").Visible = False
                    End If
                    If StopProfile.Answers("Square (Match Marvel Operator)") Is Nothing Then
                    Else
                        StopProfile.Answers("Square (Match Marvel Operator)").Visible = False
                    End If
                End If
            End If

            If StopProfile IsNot Nothing Then
                If StopProfile.Answers("Square") IsNot Nothing Then
                    If (strPerformance.Contains("Impact Missile D") Or strPerformance.Contains("Hurricane Zone")) And Not bolIsDoorTransom And Not bolIsDoorReplacementWithSashSet Then
                        StopProfile.Answers("Square").Visible = False
                    End If
                End If
            End If
            '=========================================================================================================

            If StopProfile IsNot Nothing Then
                ' Component parts other than stops, or stops with operator cover, do not use this
                ' question, so it is hidden whatever answers remain.
                If bolIsComponentParts And Not bolIsComponentPartsStops And Not bolIsComponentPartsStopsOperatorCover Then
                    StopProfile.Visible = False
                End If
            End If

            If StopProfile IsNot Nothing Then
                ' By precedence this reads: spring screen conversion kit, or (Ultra, Heritage or
                ' Classic, not push-out, not direct set, casement or French casement, and one of
                ' four unit types). Matching units get Stepped shown regardless of the lookup, and
                ' all other units lose Stepped.
                If bolIsSpringScreenConversionKit Or _
                    (bolIsUltra Or bolIsHeritage Or bolIsClassic) And Not strUnit.Contains("Push Out") And Not bolIsDirectSet And _
                    (bolIsCasementProduct Or bolIsFrenchCasement) And _
                    (strUnitType = "Component Part Kit" Or strUnitType = "Complete Unit" Or strUnitType = "Frame Only" Or strUnitType = "Mull Kit") Then

                    If StopProfile.Answers("Stepped") Is Nothing Then
                    Else
                        StopProfile.Answers("Stepped").Visible = True
                    End If
                    ' This forces the question visible and undoes any earlier Vivante or
                    ' component-parts hiding.
                    If bolIsFrenchCasement Then
                        StopProfile.Visible = True
                    End If
                    If (bolIsSpringScreenConversionKit Or _
                        (strUnitType = "Component Part Kit" Or strUnitType = "Complete Unit" Or strUnitType = "Frame Only" Or strUnitType = "Mull Kit")) Then
                        If StopProfile.Answers("Beveled") Is Nothing Then
                        Else
                            StopProfile.Answers("Beveled").Visible = False
                        End If
                        ' With real hinging (not "S", "SS" or blank) and a screen value other than
                        ' no screen or retractable, Stepped is shown and Square removed, on top of
                        ' the Beveled removal above.
                        If strHinging <> "S" And strHinging <> "SS" And strHinging <> "" _
                        And strHardware <> "No Screen - No Prep" And strHardware <> "Retractable Screen" And strHardware <> "Retractable Screen Prep" Then
                            'This condition is placed because for FC with no screen no primed alum based on feedback
                            'since 315037 their are only two options stepped and beveled. Hence Always select stepped. so hiding beveled profile. 32670
                            If StopProfile.Answers("Stepped") Is Nothing Then
                            Else
                                StopProfile.Answers("Stepped").Visible = True
                            End If
                            If StopProfile.Answers("Square") Is Nothing Then
                            Else
                                StopProfile.Answers("Square").Visible = False
                            End If
                        Else
                            ' This is reached when the hinging is "S", "SS" or blank, or when
                            ' there is no screen or a retractable one. The question is hidden only
                            ' for a screened unit whose hinging is "SS" or blank and that is not a
                            ' casement transom picture or door transom. For example, "SS" with any
                            ' other screen value hides it, while "S" keeps it.
                            If strHardware <> "No Screen - No Prep" And strHardware <> "Retractable Screen" And strHardware <> "Retractable Screen Prep" _
                            And Not bolCasementTransomPicture And Not bolIsSlidingDoorTransom And Not bolIsSwingingDoorTransom And strHinging <> "S" Then
                                StopProfile.Visible = False
                            End If
                        End If
                    End If
                Else
                    If StopProfile.Answers("Stepped") Is Nothing Then
                    Else
                        StopProfile.Answers("Stepped").Visible = False
                    End If
                End If
            End If
        Else
            ' Units outside the product gate never see this question.
            If Not StopProfile Is Nothing Then
                StopProfile.Visible = False
            End If
        End If
        ' This runs on every path after all visibility changes, so it sees the final state of the
        ' question and its answers.
        ValidateCurrentQuestion(StopProfile, SourceWindow)

        ' The corner flags were read before the gate, so syncing happens whether or not the
        ' question was filtered or hidden. It passes the Unit group and this question's backend
        ' name.
        If bolIsMiteredCorner Or bolIsBoxedCornerPost Then
            SyncCornerUnitQA(SourceWindow, "Unit", StopProfile.BackendName)
        End If
    End Sub

    ''' <summary>
    ''' Chooses one of three codes ("All", "MtnAir" or "No") and reveals only the answers that
    ''' lookup table 205 enables for it; "No" also hides the whole question.
    ''' </summary>
    Private Sub FilterUnitPackage(ByVal SourceWindow As AWindow, ByRef UnitPackage As Question)
        If Not UnitPackage Is Nothing Then
            Dim bolIsUltra As Boolean = CSSharedFunctions.CC_IsUltra(SourceWindow)
            Dim bolIsCasementProduct As Boolean = CSSharedFunctions.CC_IsCasementProduct(SourceWindow)
            Dim bolIsDoubleHung As BomAssemblyTypes = CSSharedFunctions.CC_IsDoubleHung(SourceWindow)
            Dim bolIsSingleHung As BomAssemblyTypes = CSSharedFunctions.CC_IsSingleHung(SourceWindow)
            Dim bolIsBay As BomAssemblyTypes = CSSharedFunctions.CC_IsBay(SourceWindow)
            Dim bolIsDoorTransom As BomAssemblyTypes = CSSharedFunctions.CC_IsDoubleSingleHungTransom(SourceWindow)
            Dim bolIsDoubleSingleHungStudio As BomAssemblyTypes = CSSharedFunctions.CC_IsDoubleSingleHungStudio(SourceWindow)
            Dim strUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
            Dim strPerformance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance")
            Dim answerCode As String = ""
            ' The Ultra tests here accept "Sash Only" among the unit types. A casement in the
            ' Backdoor product configuration does not get "All" and falls through to the hung,
            ' transom, studio and bay test.
            If (bolIsUltra = True And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Frame Only" Or strUnitType = "Sash Only") And (bolIsCasementProduct = True) And SourceWindow.ProductConfiguration <> ProductConfigurations.Backdoor) Then ' If Ultra is selected in performance then
                answerCode = "All" 'Show All MTN Air Options 
            ElseIf ((bolIsUltra = True And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Frame Only" Or strUnitType = "Sash Only")) And (bolIsDoubleHung Or bolIsSingleHung Or bolIsDoorTransom _
                    Or bolIsDoubleSingleHungStudio Or bolIsBay)) Then
                answerCode = "MtnAir" 'Only Show Marvine Mtn Air Options
            Else
                answerCode = "No"
            End If

            ' These ratings are exact strings, unlike the substring tests in FilterStopProfile, so
            ' another Impact Missile D value leaves the code unchanged, while any value containing
            ' "Hurricane Zone" forces "No".
            If (strPerformance = "Impact Missile D - Zone 3" Or strPerformance = "Impact Missile D - Zone 3 - Not Rated" Or _
            strPerformance = "Impact Missile D - Zone 4" Or strPerformance = "Impact Missile D - Zone 4 - Not Rated" Or strPerformance = "Impact Missile D - Zone 4 - Dade County" Or strPerformance.Contains("Hurricane Zone")) Then
                answerCode = "No"
            End If

            ' Every branch above sets a non-empty code, so this filtering always runs.
            If answerCode <> "" Then
                UnitPackage.HideAllAnswers()
                For Each answ As Answer In UnitPackage.Answers
                    Dim answCodeValue As String = PK_LookupAttribute(SourceWindow, "205", answerCode, answ.BackendName, "-")
                    If answCodeValue = "True" Then
                        answ.Visible = True
                    End If
                Next
            End If

            ' With "No", any answers the table enables for "No" are still revealed, but the whole
            ' question is hidden.
            If answerCode = "" Or answerCode = "No" Then
                UnitPackage.Visible = False
            End If
        End If
        ValidateCurrentQuestion(UnitPackage)
    End Sub

    ''' <summary>
    ''' Hides answers by product line and hides the question for 4500 and VistaLuxe AL units. It
    ''' then copies the first answered construction type across the window group, and last leaves
    ''' the question visible only for tilt-turn units.
    ''' </summary>
    Private Sub FilterConstructionType(ByVal SourceWindow As AWindow, ByRef ConstructionType As Question)
        If ConstructionType Is Nothing Then Exit Sub
        Dim bolIs4500 As Boolean
        Dim bolIsTiltTurn As Boolean
        Dim bolIsVistaLuxeAL As Boolean
        Dim bolIsUltra As Boolean = CSSharedFunctions.CC_IsUltra(SourceWindow)
        bolIs4500 = CSSharedFunctions.CC_Is4500(SourceWindow)
        bolIsVistaLuxeAL = CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow)
        bolIsTiltTurn = CSSharedFunctions.CC_IsTiltTurn(SourceWindow)
        Dim bolIsComponentPartsExtCasing As Boolean = CSSharedFunctions.CC_IsComponentPartsExtCasing(SourceWindow)
        ' Ultra offers Flush Unit but neither Basic Frame nor Finished Frame, and every other
        ' product offers the frames but not Flush Unit.
        If (bolIsUltra = True) Then
            If Not ConstructionType.Answers("Basic Frame") Is Nothing Then ConstructionType.Answers("Basic Frame").Visible = False
            If Not ConstructionType.Answers("Finished Frame") Is Nothing Then ConstructionType.Answers("Finished Frame").Visible = False
        ElseIf (bolIsUltra = False) Then
            If Not ConstructionType.Answers("Flush Unit") Is Nothing Then ConstructionType.Answers("Flush Unit").Visible = False
        End If
        ' This runs after the Ultra rule, so exterior-casing component parts lose Basic Frame
        ' either way.
        If (bolIsComponentPartsExtCasing = True) Then
            If Not ConstructionType.Answers("Basic Frame") Is Nothing Then ConstructionType.Answers("Basic Frame").Visible = False
        End If
        ' These units never show the question, and the tilt-turn rule below can only hide it,
        ' never show it again.
        If (bolIs4500 = True Or bolIsVistaLuxeAL = True) Then
            ConstructionType.Visible = False
        End If

        'Start fix to auto-fill same value throughout window set
        'This code will go through all the windews and if the first windows constrruction type
        'is !user set then it will injection constuction type value in the other windows 

        Dim strFirstWindowConstructionType As String = ""
        Dim SourceWindowGroup As WindowGroup
        Dim SourceWindowSet As Windowset
        Dim CurWindow As Window
        ' A window with no parent window set, or whose set has no group, skips syncing.
        If Not SourceWindow.ParentWindowset Is Nothing Then
            SourceWindowGroup = SourceWindow.ParentWindowset.ParentWindowGroup
            If Not SourceWindowGroup Is Nothing Then
                ' Windows are visited set by set in collection order. The first window with a
                ' non-empty construction type becomes the source, and its question is only marked
                ' web-locked. Every later window with a visible Construction Type question gets
                ' the same answer and is fully locked, while windows before the source stay
                ' untouched. For example, values blank, "Flush Unit" and "Basic Frame" give the
                ' third window "Flush Unit".
                For Each SourceWindowSet In SourceWindow.ParentWindowset.ParentWindowGroup.WindowSets
                    For Each CurWindow In SourceWindowSet.Windows
                        Dim strCurrentWindowConstructionType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CurWindow, "Unit", "Construction Type")
                        Dim answcode As String = ""

                        If strFirstWindowConstructionType = "" Then
                            If strCurrentWindowConstructionType <> "" Then
                                strFirstWindowConstructionType = strCurrentWindowConstructionType
                                If CurWindow.QuestionGroups("Unit") IsNot Nothing Then
                                    If CurWindow.QuestionGroups("Unit").Questions("Construction Type") IsNot Nothing Then
                                        CurWindow.QuestionGroups("Unit").Questions("Construction Type").CommonLocked = CommonLock.Web
                                    End If
                                End If
                            End If
                        ElseIf strFirstWindowConstructionType <> "" Then
                            'check to ensure if question is visible before answering otherwise error out #new ciriticial fix
                            answcode = strFirstWindowConstructionType
                            If CurWindow.QuestionGroups("Unit") IsNot Nothing Then
                                If CurWindow.QuestionGroups("Unit").Questions("Construction Type") IsNot Nothing AndAlso CurWindow.QuestionGroups("Unit").Questions("Construction Type").Visible = True Then
                                    CurWindow.QuestionGroups("Unit").Questions("Construction Type").SetCurrentAnswer(answcode)
                                    CurWindow.QuestionGroups("Unit").Questions("Construction Type").Locked = True
                                    CurWindow.QuestionGroups("Unit").Questions("Construction Type").CommonLocked = CommonLock.All
                                End If
                            End If
                        End If

                    Next

                Next
            End If
        End If
        ' This final override runs after syncing: whatever the earlier rules left, the question
        ' stays visible only for tilt-turn units.
        If Not ConstructionType Is Nothing Then
            If bolIsTiltTurn = False Then
                ConstructionType.Visible = False
            End If
        End If
        ' This runs even for a hidden question, after all visibility and group changes.
        ValidateCurrentQuestion(ConstructionType)

    End Sub

#End Region

End Class
