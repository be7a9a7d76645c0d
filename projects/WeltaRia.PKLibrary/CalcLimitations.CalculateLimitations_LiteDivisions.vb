' Checks every window of a configuration against grille and lite-division rules and records the
' resulting limitations. The single method walks common.Windows in separate sections. Each section
' resets the shared flags (blnMin, and in places blnCP or blnError), scans the windows or their
' glass sub units, and then adds at most one message per flag through AddWindowLimitation_Soft,
' _Hard or _ManufacturerNote. Answers are mostly read through CSSharedFunctions helpers as
' back-end values, except where DisplayName or CurrentAnswer.ToString is compared. No section uses
' another section's result, so their order only decides the order in which messages are added.
Option Strict Off
Option Explicit On

Partial Public Class CalcLimitations
    Inherits GeneratedScript_CalcLimitations

    ''' <summary>
    ''' Every section reuses blnMin as its trigger flag, so it must be set back to False before each
    ''' scan; without that reset, a True left over from an earlier section would fire the next
    ''' section's message as well.
    ''' </summary>
    Private Sub CalculateLimitations_LiteDivisions(ByVal common As VSACommon, ByRef strOverrideSize As String)

        'Temp variables used to get the glass questions in the loop for units.

        Dim blnMin As Boolean
        Dim blnCP As Boolean
        Dim strLiteDivision As String

        blnMin = False

        Dim strSeriesName As String
        ' The series name comes from the first window only and later gates one check for the whole
        ' list, so the method expects common.Windows to hold at least one window.
        strSeriesName = common.Windows(0).SeriesName.ToString
        strLiteDivision = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Unit Type", True, "")

        ' #892150 Run the grille limitation in grille Application QuestionFiltering Template
        For Each tempWindow As Window In common.Windows
            ' Grille limitations are handed off per window through
            ' LibraryObject.RunPKLibraryClassFunction, naming the class
            ' GrilleAppQuestionFiltering_Grids and the function RunGrilleLimitations, with the
            ' window as the sole argument. Windows with no grille application, no pattern, or a
            ' pattern without bars are skipped, and AndAlso keeps GrilleBars from being read on a
            ' missing pattern.
            If tempWindow.grilleapp IsNot Nothing AndAlso tempWindow.grillepattern IsNot Nothing AndAlso tempWindow.grillepattern.GrilleBars.Count > 0 Then
                LibraryObject.RunPKLibraryClassFunction(1008, "GrilleAppQuestionFiltering_Grids", "RunGrilleLimitations", New Object() {tempWindow})
            End If
        Next

        blnMin = False
        Dim i As Integer
        Dim glassWindow As AWindow
        For i = 0 To common.Windows.Count - 1
            ' Only the first Glass of each glass sub unit is inspected. A 'Bring ... Through'
            ' question counts only when the question and its current answer are both visible and
            ' the answer displays 'No'. Each nested If checks for Nothing before the next property
            ' is read.
            For Each glassWindow In CommonConstants.FindSubUnits(common.Windows(i), "Glass")
                If glassWindow.glass.Count > 0 Then
                    If glassWindow.glass(0).Questions("Bring Vertical Bars Through") IsNot Nothing Then
                        If glassWindow.glass(0).Questions("Bring Vertical Bars Through").CurrentAnswer IsNot Nothing Then
                            If glassWindow.glass(0).Questions("Bring Vertical Bars Through").Visible = True AndAlso glassWindow.glass(0).Questions("Bring Vertical Bars Through").CurrentAnswer.Visible = True Then
                                If glassWindow.glass(0).Questions("Bring Vertical Bars Through").CurrentAnswer.DisplayName = "No" Then
                                    blnMin = True
                                    ' Exit For leaves only the sub-unit loop, so the window loop
                                    ' keeps running, but blnMin is already True and the note is
                                    ' added only once after the loops.
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                    ' Reached only when the vertical question did not trigger, since a vertical
                    ' 'No' exits the loop before this check.
                    If glassWindow.glass(0).Questions("Bring Horizontal Bars Through") IsNot Nothing Then
                        If glassWindow.glass(0).Questions("Bring Horizontal Bars Through").CurrentAnswer IsNot Nothing Then
                            If glassWindow.glass(0).Questions("Bring Horizontal Bars Through").Visible = True AndAlso glassWindow.glass(0).Questions("Bring Horizontal Bars Through").CurrentAnswer.Visible = True Then
                                If glassWindow.glass(0).Questions("Bring Horizontal Bars Through").CurrentAnswer.DisplayName = "No" Then
                                    blnMin = True
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If
            Next glassWindow
        Next

        If blnMin = True Then
            ' One soft note covers the whole list, however many sub units answered 'No'.
            AddWindowLimitation_Soft("Note: Align Vertical and/or Horizontal Bars has been been changed to 'No'  Please be sure to review bar placements and alignment.", common)
        End If

        'Add limitation that says manufacturer note for color grille bars (#822625)

        blnMin = False
        ' The three flags are gathered across all windows, not within one window. The note needs
        ' some PDL window to pass CC_IsForgentCasementAwningDirectSet. It also needs a different
        ' PDL window that passes the casement, awning or casement-awning-picture test and has a
        ' glazing bead that is neither 'Pine' nor empty.
        If CSSharedFunctions.CC_IsForgent(CType(common.Windows(0), Window)) Then
            Dim bln_ForgentCAD As Boolean = False
            Dim bln_totherGA As Boolean = False
            Dim bln_totherGP As Boolean = False
            Dim strGlazingBeadType As String

            For intLoop_Grille = 0 To common.Windows.Count - 1
                Dim strGATypeBackend As String = CSSharedFunctions.GetGrilleAppBackEndValue(common.Windows(intLoop_Grille).grilleapp)

                If strGATypeBackend = "Performance Divided Lites" Then

                    'Forgent Casement, Awning, and Direct Set
                    If CSSharedFunctions.CC_IsForgentCasementAwningDirectSet(CType(common.Windows(intLoop_Grille), Window)) Then
                        bln_ForgentCAD = True


                        'Forgent Casement and Awning
                    ElseIf CSSharedFunctions.CC_IsCasement(common.Windows(intLoop_Grille)) Or CSSharedFunctions.CC_IsAwning(common.Windows(intLoop_Grille)) Or CSSharedFunctions.CC_IsCasementAwningPicture(common.Windows(intLoop_Grille)) Then
                        ' Because of the ElseIf, a window that passed the first test never reaches
                        ' this branch, so this flag and the bead flag must come from a window that
                        ' failed it.
                        bln_totherGA = True
                        strGlazingBeadType = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intLoop_Grille), "Glass", "Glazing Bead", True, "")

                        ' An empty bead value is treated the same as 'Pine' and leaves the flag
                        ' False.
                        If strGlazingBeadType <> "Pine" And strGlazingBeadType <> "" Then
                            bln_totherGP = True

                        End If

                    End If
                End If
            Next

            ' Example: window 1 passes the direct-set test and window 2 is a casement with a
            ' non-Pine bead; all three flags end True and the note is added once.
            If (bln_ForgentCAD = True And bln_totherGA = True And bln_totherGP = True) Then
                blnMin = True
            End If

            If blnMin = True Then

                AddWindowLimitation_ManufacturerNote("By selecting non-Pine Glazing Bead, interior PDL bars will not be pine except for the Direct Set.", common)

            End If
        End If

        'Add the limitation for 2 bar patterns where one applied = Yes and the other No 
        'This limitation is currently only enforced for Performance Divided Lites 
        blnMin = False
        Dim strSecondBarSize As String
        ' Hard rule for two bar sizes on PDL windows: among the visible questions whose back-end
        ' name contains 'Applied', across all glass of the window, there must be at least one
        ' 'Yes' and at least one 'No'.
        For intLoop_Grille = 0 To common.Windows.Count - 1
            Dim intYesCount As Single
            Dim intNoCount As Single

            Dim strGATypeBackend As String = CSSharedFunctions.GetGrilleAppBackEndValue(common.Windows(intLoop_Grille).grilleapp)

            If strGATypeBackend = "Performance Divided Lites" Then
                strSecondBarSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intLoop_Grille).GrilleApp.Questions("Second Bar Size"), True, "")

                ' 'None' or an empty value means no second bar size, so the rule does not apply;
                ' windows whose pattern is GPI 20 are skipped as well.
                If strSecondBarSize <> "None" And strSecondBarSize <> "" Then
                    If common.Windows(intLoop_Grille).grillepattern.GPI <> 20 Then

                        ' VB keeps a loop-local variable's value between iterations, so this
                        ' explicit reset is what stops one window's counts from adding to the next
                        ' window's.
                        intYesCount = 0
                        intNoCount = 0
                        For Each g As Glass In common.Windows(intLoop_Grille).glass
                            For Each q As Question In g.Questions
                                If (q.BackendName.Contains("Applied") And q.Visible = True) Then

                                    If q.CurrentAnswer.ToString = "Yes" Then
                                        intYesCount += 1
                                    ElseIf q.CurrentAnswer.ToString = "No" Then
                                        intNoCount += 1
                                    End If

                                End If
                            Next
                        Next

                        ' Example: three visible Applied questions all 'Yes' give 3 and 0, which
                        ' triggers; 'Yes', 'No', 'Yes' give 2 and 1, which passes. A window with
                        ' no visible Applied questions leaves both counts at zero and also
                        ' triggers. Answers other than 'Yes' or 'No' are not counted.
                        If intYesCount = 0 Or intNoCount = 0 Then
                            blnMin = True
                            ' One failing window is enough for the single hard limitation, so the
                            ' scan stops there.
                            Exit For
                        End If

                    End If
                End If
            End If
        Next

        If blnMin = True Then
            AddWindowLimitation_Hard("At least one bar must have a different size applied to it vs. the other bars when selecting two bar sizes.", common)
        End If

        ' Copper PDL is only available in 1 1/8" bar size.
        blnMin = False
        ' A solid copper exterior bar finish on a PDL window is an error unless Bar Size is
        ' exactly 1 1/8 inch. The check runs only when CC_IsUserOnDevServer is True for the window
        ' and Unit Type is one of the listed values; 'Component Part Kit' counts only with a 'PDL
        ' Kit' component part type.
        For intLoop_Grille = 0 To common.Windows.Count - 1

            Dim blnVinyl As Boolean = CSSharedFunctions.CC_IsClassic(common.Windows(intLoop_Grille))
            Dim blnProductXML As Boolean = CSSharedFunctions.CC_IsUserOnDevServer(CType(common.Windows(intLoop_Grille), Window))
            Dim strComponentPartTyp As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intLoop_Grille), "Unit", "Component Part Type", True, "")
            Dim strGATypeBackend As String = CSSharedFunctions.GetGrilleAppBackEndValue(common.Windows(intLoop_Grille).grilleapp)
            Dim strBarSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intLoop_Grille).GrilleApp.Questions("Bar Size"), True, "")
            Dim strBarMaterialType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intLoop_Grille), "Species-Finish-Color", "Exterior Divided Lite Bar Finish", True, "")
            ' Unit Type is read again for each window here, replacing the first-window value read
            ' at the top.
            strLiteDivision = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intLoop_Grille), "Unit", "Unit Type", True, "")

            If blnProductXML = True AndAlso (strLiteDivision = "Complete Unit" Or strLiteDivision = "Mull Kit" Or strLiteDivision = "Sash Only" Or (strLiteDivision = "Component Part Kit" And strComponentPartTyp = "PDL Kit")) Then
                If strGATypeBackend = "Performance Divided Lites" Then
                    ' The doubled quote is VB's escape inside a string literal, so this compares
                    ' against 1 1/8 followed by an inch mark.
                    If Not strBarSize = "1 1/8""" Then
                        If strBarMaterialType = "Solid Copper" Then
                            blnMin = True
                        End If
                    End If
                End If
            End If
        Next

        If blnMin = True Then
            AddWindowLimitation_Hard("Copper PDL is only available in 1 1/8"" bar size.", common)
        End If

        'VistaLuxe POL Exterior bar manufacturer note

        blnMin = False
        ' Runs only when the first window's series name matches the literal, and then checks every
        ' window in the list.
        If strSeriesName = "VistaLuxe Collection" Then
            For intLoop_Grille = 0 To common.Windows.Count - 1
                Dim strGATypeBackend As String = CSSharedFunctions.GetGrilleAppBackEndValue(common.Windows(intLoop_Grille).grilleapp)
                Dim dblexteriorbar As Single
                Dim dblinteriorbar As Single
                Dim strbarsize As String
                Dim strbarsize2 As String

                If strGATypeBackend = "Performance Divided Lites" Then
                    strbarsize = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intLoop_Grille).GrilleApp.Questions("Bar Size"), True, "")
                    strbarsize2 = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intLoop_Grille).GrilleApp.Questions("Second Bar Size"), True, "")

                    ' A primary bar size of 2 1/4 or 4 1/2 inch triggers at once. Otherwise, a
                    ' second bar size in the listed set triggers only if the pattern is not GPI 20
                    ' and at least one visible Applied question answers 'Yes'. Example: Bar Size 1
                    ' 1/8, Second Bar Size 1 3/8, one Applied 'Yes' gives the note.
                    If strbarsize = "2 1/4""" Or strbarsize = "4 1/2""" Then
                        blnMin = True
                        Exit For
                    ElseIf strbarsize2 = "1 3/8""" Or strbarsize2 = "2 1/4""" Or strbarsize2 = "4 1/2""" Then
                        If common.Windows(intLoop_Grille).grillepattern.GPI <> 20 Then

                            dblinteriorbar = 0
                            ' The count is reset for each window that reaches it, since loop-local
                            ' variables keep their value between iterations.
                            dblexteriorbar = 0
                            For Each g As Glass In common.Windows(intLoop_Grille).glass
                                For Each q As Question In g.Questions
                                    If (q.BackendName.Contains("Applied") And q.Visible = True) Then
                                        If q.CurrentAnswer.ToString = "Yes" Then
                                            dblexteriorbar += 1
                                        End If

                                    End If
                                Next
                            Next

                            If dblexteriorbar > 0 Then
                                blnMin = True
                                Exit For
                            End If

                        End If

                    End If
                End If
            Next
        End If

        If blnMin = True Then
            AddWindowLimitation_ManufacturerNote("VistaLuxe products utilizing Performance Divided Lite bar sizes of 1 3/8"" or 2 1/4"" or 4 1/2"" may have a composite material for the exterior bar.", common)
        End If

        ' Add Limitation for Marvel Electronic Operator (#937662)

        blnMin = False
        ' Only awning windows are checked. The hardware test is a substring match, so any Window
        ' Hardware value containing the operator name counts, together with a 'Wood Removable'
        ' grille application.
        For intLoop_AWN = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsAwning(common.Windows(intLoop_AWN)) Then
                Dim window_Hardware As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(intLoop_AWN), "Hardware-Accessories", "Window Hardware", True, "")
                Dim strGATypeBackEnd As String = CSSharedFunctions.GetGrilleAppBackEndValue(common.Windows(intLoop_AWN).grilleapp)

                If strGATypeBackEnd = "Wood Removable" And window_Hardware.Contains("Marvel Electronic Operator") Then
                    blnMin = True
                End If
            End If
        Next

        If blnMin = True Then
            AddWindowLimitation_Hard("Wood Grilles are not available with Marvel Electronic Operator. The grille interferes wth the operator cover.", common)
        End If

        'Add limitation for "Drill for Installation Only" for Glastra/Wood Radius Head with PDL - Forgent (#1002337)

        blnMin = False
        For Each w As Window In common.Windows
            Dim blnRadius As Boolean = CSSharedFunctions.CC_IsRadiusHead(w)
            Dim strGATypeBackEnd As String = CSSharedFunctions.GetGrilleAppBackEndValue(w.grilleapp)
            ' Installation Prep is read from the window's parent wrapping, cast to VSAWrapping,
            ' while Model and the radius test come from the window itself.
            Dim strInstallationPrep As String = CType(CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(w.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Installation Prep", True, ""), String)
            Dim strModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(w, AWindow), "Unit", "Model", True, "")


            ' All four conditions must hold on the same window; Model and Installation Prep are
            ' substring matches.
            If strModel.Contains("Glastra/Wood") And blnRadius = True And strGATypeBackEnd = "Performance Divided Lites" And strInstallationPrep.Contains("Drill") Then
                blnMin = True
            End If

        Next

        If blnMin = True Then
            AddWindowLimitation_Hard("Due to the construction of a Radius or Geometeric Glastra/Wood with Performance Divided Lites, the option of 'Drill for Installation Only' is not a valid installation method.", common)
        End If

        'Add Manufacturer Note 

        'This Manufacturer Note should pop up when users have pattern selection that includes spandrel glass added as a sub unit

        blnMin = False

        For intLoop_Grille = 0 To common.Windows.Count - 1
            For Each w As Window In common.Windows(intLoop_Grille).SubUnits
                ' Each sub unit's Obscure / Opaque Glass answer is tested, but the
                ' grille-application condition is read from the parent window.
                Dim strObscureOpaqueGlass As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(w, AWindow), "Glass", "Obscure / Opaque Glass", True, "")

                ' The IsNot Nothing test comes first, so GAI is never read from a missing grille
                ' application. A spandrel sub unit under a parent with GAI 15 is enough for the
                ' note.
                If Not (common.Windows(intLoop_Grille).grilleapp Is Nothing) AndAlso common.Windows(intLoop_Grille).grilleapp.GAI = 15 AndAlso strObscureOpaqueGlass = "Spandrel (Opaque)" Then
                    blnMin = True

                End If
            Next
        Next

        If blnMin = True Then
            AddWindowLimitation_ManufacturerNote("Performance Divided Lite failure may occur on Spandrel Glass due to heat build up on the glass.", common)
        End If

        'Add limitation for "Diamond Pattern selected"
        blnMin = False
        For Each w As Window In common.Windows
            If Not w.grilleapp Is Nothing AndAlso Not w.grillepattern Is Nothing Then
                ' Flags a window whose pattern is GPI 25 or 1325 unless its grille application is
                ' GAI 5; both objects must exist for the test to run.
                If w.grilleapp.GAI <> 5 And (w.grillepattern.GPI = 25 Or w.grillepattern.GPI = 1325) Then
                    blnMin = True
                End If
            End If
        Next

        If blnMin = True Then
            AddWindowLimitation_Soft("Note: Diamond lites selected.  Pricing is provided assuming pattern and component lengths associated are available.  For firm availability and pricing, submit detailed requirements prior to sending to Milenix.", common)
        End If

        'Add limitation when exterior and/or interior bars are composites

        blnMin = False
        blnCP = False
        For Each w As Window In common.Windows
            ' Vinyl windows are skipped. The exterior and interior checks set separate flags, so
            ' one window can produce both notes, and each note is added at most once.
            If CSSharedFunctions.CC_IsVinyl(w) = False Then
                If CSSharedFunctions.CC_CheckIfPVCPDLBars(CType(w, AWindow), "Exterior") = True Then
                    blnMin = True
                End If
                If CSSharedFunctions.CC_CheckIfPVCPDLBars(CType(w, AWindow), "Interior") = True Then
                    blnCP = True
                End If
            End If
        Next

        If blnMin = True Then
            AddWindowLimitation_Soft("Note: At least 1 selected Performance Divided Lite bar pattern as standard will have a composite material for the exterior bar.", common)
        End If

        If blnCP = True Then
            AddWindowLimitation_Soft("Note: At least 1 selected Performance Divided Lite bar pattern as standard will have a composite material for the interior bar.", common)
        End If

        'The subunit selected should be present in the selected Unit Type
        Dim sSubUnitName As String
        Dim blnError As Boolean
        blnError = False

        blnMin = False
        Dim strError As String
        Dim strSubUnitType As String

        For i = 0 To common.Windows.Count - 1
            strError = ""
            ' Sub Unit Type and Unit Type are read per window. The check applies only to 'Grille
            ' Only' units whose glass sub unit has a Grille Division Type back-end answer of
            ' 'None'.
            strSubUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Sub Unit Type", True, "")
            strLiteDivision = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Unit Type", True, "")

            ' strError is overwritten by each matching sub unit, so when several match, the last
            ' one's message is the one kept for this window.
            For Each w As Window In common.Windows(i).SubUnits
                If Not w.glass Is Nothing Then
                    If w.glass.Count > 0 Then
                        sSubUnitName = w.SubUnitName.ToString()

                        ' strLiteDivision holds the Unit Type read for this window at the top
                        ' of this loop.
                        If strLiteDivision = "Grille Only" Then
                            If Not w.glass(0).Questions("Grille Division Type") Is Nothing AndAlso
                                    Not w.glass(0).Questions("Grille Division Type").CurrentAnswer Is Nothing Then
                                If w.glass(0).Questions("Grille Division Type").CurrentAnswerBackendName = "None" Then
                                    ' With Sub Unit Type 'All', any listed glass or slab name is
                                    ' an error. Otherwise only the sub unit at the chosen position
                                    ' is. Example: Sub Unit Type 'Left & Right', sub unit 'Right
                                    ' Glass', division 'None' gives the second message.
                                    If strSubUnitType = "All" And (sSubUnitName = "Upper Glass" Or sSubUnitName = "Lower Glass" Or sSubUnitName = "Left Glass" Or sSubUnitName = "Right Glass" Or sSubUnitName = "Center Glass" Or sSubUnitName = "Left Center Glass" Or sSubUnitName = "Right Center Glass" Or sSubUnitName = "Left Slab" Or sSubUnitName = "Right Slab" Or sSubUnitName = "Center Slab" Or sSubUnitName = "Left Center Slab" Or sSubUnitName = "Right Center Slab") Then
                                        strError = "Cannot have Grille Division Type = None when Sub Unit Type = All."
                                    ElseIf (strSubUnitType = "Top" And sSubUnitName = "Upper Glass") Or
                                    (strSubUnitType = "Bottom" And sSubUnitName = "Lower Glass") Or
                                    (strSubUnitType = "Left" And sSubUnitName = "Left Glass") Or
                                    (strSubUnitType = "Right" And sSubUnitName = "Right Glass") Or
                                    (strSubUnitType = "Left & Right" And (sSubUnitName = "Left Glass" Or sSubUnitName = "Right Glass")) Or
                                    (strSubUnitType = "Center" And sSubUnitName = "Center Glass") Or
                                    (strSubUnitType = "Left Center" And sSubUnitName = "Left Center Glass") Or
                                    (strSubUnitType = "Right Center" And sSubUnitName = "Right Center Glass") Or
                                    (strSubUnitType = "Left" And sSubUnitName = "Left Slab") Or
                                    (strSubUnitType = "Right" And sSubUnitName = "Right Slab") Or
                                    (strSubUnitType = "Center" And sSubUnitName = "Center Slab") Or
                                    (strSubUnitType = "Left Center" And sSubUnitName = "Left Center Slab") Or
                                    (strSubUnitType = "Right Center" And sSubUnitName = "Right Center Slab") Then

                                        strError = "Grille Division Type cannot be None for corresponding Sub Unit Type."
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

            Next

            If strError <> "" Then
                blnError = True
            End If

            ' blnError stays True once set and blnMin stays True after the first report, so only
            ' the first window with an error adds the hard limitation; later windows' messages are
            ' not added.
            If blnError = True And blnMin = False Then
                blnMin = True

                AddWindowLimitation_Hard(strError, common)
            End If
        Next

        blnMin = False
        blnError = False

        For i = 0 To common.Windows.Count - 1
            strError = ""
            ' Same reporting pattern, but as a manufacturer note: windows whose grille application
            ' is not GAI 0 are scanned for glass that is not WindowTypes.Rectangular and uses a
            ' 'Custom Specify' division.
            If Not common.Windows(i).grilleapp Is Nothing AndAlso common.Windows(i).grilleapp.GAI <> 0 Then
                Dim dlocolllection As New WeltaRia.WindowList
                ' The sub units are copied into a WindowList so they can be walked by index;
                ' Nothing entries and sub units without glass are skipped below.
                For Each w As Window In CommonConstants.FindSubUnits(common.Windows(i), "Glass")
                    dlocolllection.Add(w)
                Next

                If dlocolllection.Count > 0 Then
                    For intLoop_Glass = 0 To dlocolllection.Count - 1
                        If Not dlocolllection(intLoop_Glass) Is Nothing AndAlso Not dlocolllection(intLoop_Glass).glass.Count = 0 Then
                            If Not dlocolllection(intLoop_Glass).glass(0).GlassShape = WindowTypes.Rectangular Then
                                If Not dlocolllection(intLoop_Glass).glass(0).Questions("Grille Division Type") Is Nothing AndAlso
                                    Not dlocolllection(intLoop_Glass).glass(0).Questions("Grille Division Type").CurrentAnswer Is Nothing Then
                                    If dlocolllection(intLoop_Glass).glass(0).Questions("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                                        strError = "When specifying bar placement for a non-rectagular unit the DLO references may/will not match rectangular units of the same size"

                                    End If
                                End If
                            End If
                        End If
                    Next

                End If
            End If

            If strError <> "" Then
                blnError = True
            End If

            If blnError = True And blnMin = False Then
                blnMin = True

                AddWindowLimitation_ManufacturerNote(strError, common)
            End If
        Next


        ' If the number of lites specified within the GAD is 1, throw a limitation.
        blnMin = False
        blnError = False

        For i = 0 To common.Windows.Count - 1
            strError = ""
            ' Applies to grille applications GAI 5, 10 or 15 whose pattern is GPI 20. For every
            ' Glass of every glass sub unit, the visible 'Number of ... Lites' answers, including
            ' the two diamond counts, are summed.
            If Not common.Windows(i).grilleapp Is Nothing AndAlso (common.Windows(i).grilleapp.GAI = 5 Or common.Windows(i).grilleapp.GAI = 15 Or common.Windows(i).grilleapp.GAI = 10) Then
                If Not common.Windows(i).grillepattern Is Nothing AndAlso common.Windows(i).grillepattern.GPI = 20 Then
                    For Each w As AWindow In CommonConstants.FindSubUnits(common.Windows(i), "Glass")
                        If Not w.glass Is Nothing Then
                            For Each g As Glass In w.glass
                                ' The total restarts at zero for each Glass, so lites on different
                                ' glass are never added together.
                                Dim dblNumberOfLites As Integer = 0
                                Dim qNumberOfALites As Question = g.Questions("Number of A Lites")
                                Dim qNumberOfBLites As Question = g.Questions("Number of B Lites")
                                Dim qNumberOfCLites As Question = g.Questions("Number of C Lites")
                                Dim qNumberOfDLites As Question = g.Questions("Number of D Lites")
                                Dim qNumberOfELites As Question = g.Questions("Number of E Lites")
                                Dim qNumberOfFLites As Question = g.Questions("Number of F Lites")
                                Dim qNumberOfGLites As Question = g.Questions("Number of Diamond Polygon Lites")
                                Dim qNumberOfHLites As Question = g.Questions("Number of Diamond Radius Lites")

                                If Not qNumberOfALites Is Nothing AndAlso qNumberOfALites.Visible = True Then
                                    dblNumberOfLites = dblNumberOfLites + qNumberOfALites.CurrentFloatValue
                                End If
                                If Not qNumberOfBLites Is Nothing AndAlso qNumberOfBLites.Visible = True Then
                                    dblNumberOfLites = dblNumberOfLites + qNumberOfBLites.CurrentFloatValue
                                End If
                                If Not qNumberOfCLites Is Nothing AndAlso qNumberOfCLites.Visible = True Then
                                    dblNumberOfLites = dblNumberOfLites + qNumberOfCLites.CurrentFloatValue
                                End If
                                If Not qNumberOfDLites Is Nothing AndAlso qNumberOfDLites.Visible = True Then
                                    dblNumberOfLites = dblNumberOfLites + qNumberOfDLites.CurrentFloatValue
                                End If
                                If Not qNumberOfELites Is Nothing AndAlso qNumberOfELites.Visible = True Then
                                    dblNumberOfLites = dblNumberOfLites + qNumberOfELites.CurrentFloatValue
                                End If
                                If Not qNumberOfFLites Is Nothing AndAlso qNumberOfFLites.Visible = True Then
                                    dblNumberOfLites = dblNumberOfLites + qNumberOfFLites.CurrentFloatValue
                                End If
                                If Not qNumberOfGLites Is Nothing AndAlso qNumberOfGLites.Visible = True Then
                                    dblNumberOfLites = dblNumberOfLites + qNumberOfGLites.CurrentFloatValue
                                End If
                                If Not qNumberOfHLites Is Nothing AndAlso qNumberOfHLites.Visible = True Then
                                    dblNumberOfLites = dblNumberOfLites + qNumberOfHLites.CurrentFloatValue
                                End If

                                ' Only a total of exactly 1 is an error. A = 1 with the rest
                                ' hidden triggers; A = 1 and B = 1 gives 2 and passes; no visible
                                ' count questions gives 0 and passes.
                                If dblNumberOfLites = 1 Then
                                    strError = "When specifying 'Number of Lites', there must be a total of at least 2 lites for Lite Divisions that require bars"
                                End If
                            Next

                        End If
                    Next
                End If
            End If

            If strError <> "" Then
                blnError = True
            End If

            ' As in the earlier sections, only the first window with an error adds the hard
            ' limitation.
            If blnError = True And blnMin = False Then
                blnMin = True

                AddWindowLimitation_Hard(strError, common)
            End If
        Next

        'Add Limitation to show if Grille Name starts with "Typical" to show Manufacturer Note
        'Assign Boolean if Grille Name Starts with "Typical"
        Dim blnTypicalFound As Boolean
        Dim aGrids As WeltaRia.WindowList = New WeltaRia.WindowList
        blnTypicalFound = False
        ' Any visible Grille Division Type whose back-end answer starts with 'Typical' is enough
        ' for one note. It is read on the first glass of any glass sub unit, in a window whose
        ' grille application is not GAI 0.
        For i = 0 To common.Windows.Count - 1
            If Not common.Windows(i).grilleapp Is Nothing AndAlso common.Windows(i).grilleapp.GAI <> 0 Then
                For Each w As AWindow In CommonConstants.FindSubUnits(common.Windows(i), "Glass")
                    If w.glass.Count > 0 Then
                        Dim qGrilleName As Question = w.glass(0).Questions("Grille Division Type")
                        If Not qGrilleName Is Nothing AndAlso Not qGrilleName.CurrentAnswer Is Nothing AndAlso qGrilleName.Visible AndAlso qGrilleName.CurrentAnswerBackendName.StartsWith("Typical") Then
                            blnTypicalFound = True
                            ' Exit For leaves only the sub-unit loop; the window loop keeps going
                            ' but never clears the flag.
                            Exit For
                        End If
                    End If
                Next
            End If
        Next

        If blnTypicalFound = True Then
            AddWindowLimitation_ManufacturerNote("Individual Grille Division Type defaults may not always align with each other in certain mull/stack configurations. Please check layouts for acceptability and adjust if necessary.", common)
        End If

    End Sub

End Class
