' Decides, for one window in a configured unit, whether each of five unit questions is shown and
' which of its answers are offered. Each filter reads current back-end answers, some from the
' given window and some from the top-most window reached through ParentWindow, and combines them
' with CC_ product checks. It then sets the question's Visible flag and which answers are visible.
' Within a filter, a later HideAllAnswers block replaces whatever an earlier block offered.
' Several filters read answers such as Sash Construction and Panel Groove, which other filters in
' this group restrict, so results follow whatever those answers currently hold.
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Unit
    Inherits WeltaRia.VSAPKLibrary

#Region " 0084 : Sash Construction "

    ''' <summary>
    ''' Filters the sash construction question. It is shown only for panel-bearing units, then
    ''' narrowed to one answer in several product cases. SashConstruction is ByRef, but only its
    ''' members are changed.
    ''' </summary>
    Private Sub FilterSashConstruction(ByVal SourceWindow As AWindow, ByRef SashConstruction As Question)
        ' A missing question ends the method early, so ValidateCurrentQuestion is not reached in
        ' that case.
        If SashConstruction Is Nothing = True Then Exit Sub
        'Question: 0046

        Dim blnExteriorDoor As Boolean
        Dim blnFoldingDoorOrWindow As Boolean
        Dim blnMultiSlide As Boolean
        Dim blnSlidingDoor As Boolean
        Dim blnPivotDoor As Boolean
        Dim blnUltra As Boolean
        Dim blnUltraPro As Boolean
        Dim blnUserOnDevServer As Boolean
        Dim blnVivante As Boolean
        Dim blnGlazingBead As Boolean

        ' Climbs the ParentWindow chain to the top-most window, because panel and sash answers are
        ' read from there. SourceWindow must not be Nothing, since its ParentWindow is read at
        ' once.
        Dim wndParentWindow As Window = SourceWindow
        Do While Not wndParentWindow.ParentWindow Is Nothing
            wndParentWindow = wndParentWindow.ParentWindow
        Loop
        'Constant strings section
        Dim strUnitType As String
        Dim strPanelStyle As String
        Dim strPanelProfile As String
        Dim strSashMaterial As String
        Dim strModel As String
        Dim strPerformance As String
        Dim strSticking As String


        'Gather information about the window (could possibly save time with information from an answer only one time)
        strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        ' Panel Style, Panel Profile, Sash Material and Panel Sticking come from the top-most
        ' window, while Unit Type, Model and Performance come from SourceWindow itself.
        strPanelStyle = GetQuestionCurrentBackEndValue(wndParentWindow, "Unit", "Panel Style", True)
        strPanelProfile = GetQuestionCurrentBackEndValue(wndParentWindow, "Unit", "Panel Profile", True)
        strSashMaterial = GetQuestionCurrentBackEndValue(wndParentWindow, "Unit", "Sash Material", True)
        strModel = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        strPerformance = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True)
        strSticking = GetQuestionCurrentBackEndValue(wndParentWindow, "Unit", "Panel Sticking", True)

        blnExteriorDoor = CC_IsExteriorDoor(SourceWindow)
        blnFoldingDoorOrWindow = CC_IsFoldingDoorOrWindow(SourceWindow)
        blnMultiSlide = CC_IsMultiSlide(SourceWindow)
        blnSlidingDoor = CC_IsSlidingDoor(SourceWindow)
        blnPivotDoor = CC_IsPivotDoor(SourceWindow)
        blnUltra = CC_IsVistaLuxeAL(SourceWindow)
        blnUltraPro = False 'Ultra Pro no longer exists
        blnUserOnDevServer = CC_IsUserOnDevServer(SourceWindow)
        blnVivante = CC_IsVivante(SourceWindow)
        blnGlazingBead = CC_IsComponentPartsGlazingBead(SourceWindow)


        REM 02-08-06 makes the actual feature non-functional for ultra pro window, but this perform displays the proper answer if users switch to an ultra
        REM from a different series when details are already on a ultra pro
        If blnPivotDoor = True And blnUltra = False Then blnUltraPro = True

        'If the current unit has a window component and the unit contains a panel(not a full glass or full grille or all lite, full light, full lite, etc) then these options are avaiable
        If (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Sash Only" Or strUnitType = "Glass Only" Or strUnitType = "Grille Only" Or blnGlazingBead) And _
            (strPanelStyle.Contains("Panel") Or strPanelStyle.Contains("Over 1 Lite") Or (strModel = "Craftsman" And strPanelStyle <> "Full Lite")) Then
            ' Example: Unit Type "Sash Only" and Panel Style "2 Panels Over 1 Lite" satisfy both
            ' halves of the condition, since the style contains "Panel". A Craftsman model with
            ' "Full Lite" fails unless the style contains "Panel" or "Over 1 Lite".
            SashConstruction.Visible = True

            'Fix for case # W07655
            If strSashMaterial = "Extruded" Or _
                strPerformance.Contains("Impact") Or _
                strPerformance.Contains("Hurricane Zone") Or blnVivante Or blnUltraPro Or _
                strSticking = "Ovolo Sticking" Or strSticking = "Square Sticking" Or _
                ((blnMultiSlide Or blnSlidingDoor) And strPanelStyle.Contains("Custom") = False) Then
                ' Any one of the listed conditions is enough to leave "Fixed Panel" as the only
                ' offered answer. For sliding and multi-slide units, a Custom panel style is
                ' exempt from this.
                SashConstruction.HideAllAnswers()
                SashConstruction.Answers.SetVisible(True, "Fixed Panel")
            End If
            ' This runs after the Fixed Panel block, so for a style such as "2 Panels Over 1 Lite"
            ' with Extruded material only "Match Fixed Panel" remains.
            If strPanelStyle.Contains("Over 1 Lite") Then
                SashConstruction.HideAllAnswers()
                SashConstruction.Answers.SetVisible(True, "Match Fixed Panel")
            End If
            ' An All Glass profile hides the whole question last, overriding the Visible = True
            ' set above.
            If strPanelProfile = "All Glass" Then SashConstruction.Visible = False
        End If
        ' Validation runs whether or not the question ended up visible.
        Me.ValidateCurrentQuestion(SashConstruction, SourceWindow)
    End Sub

#End Region

#Region " 0144 : Fixed Panel Glazing Bead "

    ''' <summary>
    ''' Shows the fixed panel glazing bead question only for Heritage or Ultra series panels built
    ''' as Fixed Panel. strSeries is supplied by the caller rather than read here.
    ''' </summary>
    Private Sub FilterFixedPanelGlazingBead(ByVal SourceWindow As AWindow, ByVal strSeries As String, ByRef FixedPanelGlazingBead As Question)
        If FixedPanelGlazingBead Is Nothing = True Then Exit Sub
        'Question: 0144

        Dim blnExteriorDoor As Boolean
        Dim blnFoldingDoorOrWindow As Boolean
        Dim blnUserOnDevServer As Boolean
        Dim blnGlazingBead As Boolean

        ' Walks up to the top-most window, where Panel Style, Sash Construction and Sash Material
        ' are read.
        Dim wndParentWindow As Window = SourceWindow
        Do While Not wndParentWindow.ParentWindow Is Nothing
            wndParentWindow = wndParentWindow.ParentWindow
        Loop

        'Verify PanelConstruction
        Dim strUnitType As String
        Dim strPanelStyle As String
        Dim strSashConstruction As String
        Dim strSashMaterial As String
        Dim strModel As String
        Dim strPerformance As String
        Dim strRaisedMoulding As String

        strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        strPanelStyle = GetQuestionCurrentBackEndValue(wndParentWindow, "Unit", "Panel Style", True)
        ' This reads the current Sash Construction answer, which FilterSashConstruction may have
        ' limited to "Fixed Panel".
        strSashConstruction = GetQuestionCurrentBackEndValue(wndParentWindow, "Unit", "Sash Construction", True)
        strSashMaterial = GetQuestionCurrentBackEndValue(wndParentWindow, "Unit", "Sash Material", True)
        strModel = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        strPerformance = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True)
        strRaisedMoulding = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Raised Moulding", True)


        blnExteriorDoor = CC_IsExteriorDoor(SourceWindow)
        blnFoldingDoorOrWindow = CC_IsFoldingDoorOrWindow(SourceWindow)
        blnUserOnDevServer = CC_IsUserOnDevServer(SourceWindow)
        blnGlazingBead = CC_IsComponentPartsGlazingBead(SourceWindow)

        ' Both series names must match exactly. Any other series leaves Visible untouched.
        If strSeries = "Heritage Series" Or strSeries = "Ultra Series" Then
            ' Panel styles are matched exactly here, not with Contains. For example, "1 Panel Over
            ' 1 Lite" does not qualify, but "1 Panel Over 2 Panels" does.
            If strPanelStyle = "Full Panel" Or _
                        strPanelStyle = "6 Panels" Or _
                        strPanelStyle = "8 Panels" Or _
                        strPanelStyle = "1 Panel Over 1 Panel" Or _
                        strPanelStyle = "1 Panel Over 2 Panels" Or _
                        strPanelStyle = "2 Panels Over 2 Panels" Or _
                        strPanelStyle = "Custom Panel Style w/o Glass" Then

                ' All three must hold. Raised Moulding comes from SourceWindow and must be exactly
                ' "None", so an empty answer does not qualify.
                If strSashConstruction = "Fixed Panel" And _
                strRaisedMoulding = "None" And _
                strModel <> "Craftsman" Then

                    FixedPanelGlazingBead.Visible = True

                End If

            End If

        End If

        ' Validates even when the question stays hidden.
        Me.ValidateCurrentQuestion(FixedPanelGlazingBead, SourceWindow)

    End Sub

#End Region

#Region " 0148 : Panel Groove "

    ''' <summary>
    ''' Shows panel groove options for door and window types whose Wood or Extruded sash holds a
    ''' panel. It then narrows the answers by material, model and moulding.
    ''' </summary>
    Private Sub FilterPanelGroove(ByVal SourceWindow As AWindow, ByRef PanelGroove As Question)
        If PanelGroove Is Nothing = True Then Exit Sub
        'Question: 0148

        Dim blnExteriorDoor As Boolean
        Dim blnFoldingDoorOrWindow As Boolean
        Dim blnMultiSlide As Boolean
        Dim blnSlidingDoor As Boolean
        Dim wndParentWindow As Window = SourceWindow
        Do While Not wndParentWindow.ParentWindow Is Nothing
            wndParentWindow = wndParentWindow.ParentWindow
        Loop
        'Constant strings section
        Dim strUnitType As String
        Dim strPanelStyle As String
        Dim strPanelProfile As String
        Dim strRaisedMoulding As String
        Dim strSashMaterial As String
        Dim strModel As String
        'End constant strings section




        'Gather information about the window (could possibly save time with information from an answer only one time)
        strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        strPanelStyle = GetQuestionCurrentBackEndValue(wndParentWindow, "Unit", "Panel Style", True)
        strPanelProfile = GetQuestionCurrentBackEndValue(wndParentWindow, "Unit", "Panel Profile", True)
        strRaisedMoulding = GetQuestionCurrentBackEndValue(wndParentWindow, "Unit", "Raised Moulding", True)
        strSashMaterial = GetQuestionCurrentBackEndValue(wndParentWindow, "Unit", "Sash Material", True)
        strModel = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)

        ' Any one of these four flags satisfies the first part of the show condition below.
        blnExteriorDoor = CC_IsExteriorDoor(SourceWindow)
        blnFoldingDoorOrWindow = CC_IsFoldingDoorOrWindow(SourceWindow)
        blnMultiSlide = CC_IsMultiSlide(SourceWindow)
        blnSlidingDoor = CC_IsSlidingDoor(SourceWindow)

        'Decide which filters to apply
        'only show this question if:
        'If the current unit is an exterior door or a folding door or window
        'and the current unit has a window component and the unit contains a panel(not a full glass or full grille) then these options are avaiable
        'and the sash material is Wood or Extruded
        If (blnExteriorDoor Or blnFoldingDoorOrWindow Or blnMultiSlide Or blnSlidingDoor) _
        And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Sash Only") _
        And (strSashMaterial = "Wood" Or strSashMaterial = "Extruded") _
        And (strPanelStyle.Contains("Panel") Or strModel = "Craftsman" And strPanelStyle <> "Full Lite") Then
            ' In the condition above, And binds tighter than Or. The last clause therefore reads
            ' as Contains("Panel") Or (Craftsman And not "Full Lite").
            PanelGroove.Visible = True
            ' Extruded material limits the answers to interior-only grooves plus "No Grooves".
            If strSashMaterial = "Extruded" Then
                PanelGroove.HideAllAnswers()
                PanelGroove.Answers.SetVisible(True, "Beaded Groove (Interior)")
                PanelGroove.Answers.SetVisible(True, "V-Groove (Interior)")
                PanelGroove.Answers.SetVisible(True, "No Grooves")
            End If
            ' The Craftsman block runs after the Extruded one and calls HideAllAnswers again. An
            ' Extruded Craftsman therefore ends with the exterior-and-interior answers, whichever
            ' branch is taken.
            If strModel = "Craftsman" Then
                If strPanelStyle = "PA 4661" Or _
                    strPanelStyle = "PA 4982" Or _
                    strPanelStyle = "PR 4661" Or _
                    strPanelStyle = "PR 4982" Or _
                    strPanelStyle = "PL 4082" Or _
                    strPanelStyle = "S 4082" Or _
                    strPanelStyle = "PAS 4982" Or _
                    strPanelStyle = "PAS 4661" Or _
                    strPanelStyle.Contains("Custom") Then
                    PanelGroove.HideAllAnswers()
                    PanelGroove.Answers.SetVisible(True, "Beaded Groove (Exterior and Interior)")
                    PanelGroove.Answers.SetVisible(True, "V-Groove (Exterior and Interior)")
                    PanelGroove.Answers.SetVisible(True, "No Grooves")
                Else
                    PanelGroove.HideAllAnswers()
                    PanelGroove.Answers.SetVisible(True, "Beaded Groove (Exterior and Interior)")
                    PanelGroove.Answers.SetVisible(True, "V-Groove (Exterior and Interior)")
                    PanelGroove.Answers.SetVisible(True, "No Grooves")
                End If
            End If
            ' An empty Raised Moulding answer counts the same as "None". For example, Flat with
            ' "Ogee profile (Interior)" leaves only "No Grooves".
            If strPanelProfile = "Flat" And Not (strRaisedMoulding = "None" Or strRaisedMoulding = "") Then
                PanelGroove.HideAllAnswers()
                PanelGroove.Answers.SetVisible(True, "No Grooves")
            End If
        End If
        ' This check sits outside the outer If, so All Glass hides the question even when the show
        ' condition failed.
        If strPanelProfile = "All Glass" Then
            PanelGroove.Visible = False
        End If
        Me.ValidateCurrentQuestion(PanelGroove, SourceWindow)
    End Sub

#End Region

#Region " 0149 : Panel Groove Direction "

    ''' <summary>
    ''' Shows the groove direction question once a real groove has been chosen. It reads Panel
    ''' Groove from SourceWindow, not from the top-most window, and only ever raises Visible.
    ''' </summary>
    Private Sub FilterPanelGrooveDirection(ByVal SourceWindow As AWindow, ByRef PanelGrooveDirection As Question)
        If PanelGrooveDirection Is Nothing = True Then Exit Sub
        'Question: 0149

        'Constant strings section
        Dim strPanelGroove As String
        'End constant strings section

        'Gather information about the window (could possibly save time with information from an answer only one time)
        strPanelGroove = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Groove", True)

        'Decide which filters to apply
        If Not (strPanelGroove = "" Or strPanelGroove = "No Grooves") Then PanelGrooveDirection.Visible = True

        ' Unlike the sash construction and glazing bead filters, this passes Nothing rather than
        ' SourceWindow to ValidateCurrentQuestion.
        Me.ValidateCurrentQuestion(PanelGrooveDirection, Nothing)
    End Sub

#End Region

#Region " 0151 : Raised Moulding "

    ''' <summary>
    ''' Shows the raised moulding question for exterior doors with panels built as Fixed Panel.
    ''' Extruded sash narrows its answers to two.
    ''' </summary>
    Private Sub FilterRaisedMoulding(ByVal SourceWindow As AWindow, ByRef RaisedMoulding As Question)
        If RaisedMoulding Is Nothing = True Then Exit Sub
        'Question: 0151

        Dim blnExteriorDoor As Boolean
        Dim blnFoldingDoorOrWindow As Boolean
        Dim blnUltra As Boolean
        Dim blnUserOnDevServer As Boolean
        Dim blnVivante As Boolean
        Dim wndParentWindow As Window = SourceWindow
        Do While Not wndParentWindow.ParentWindow Is Nothing
            wndParentWindow = wndParentWindow.ParentWindow
        Loop
        blnExteriorDoor = CC_IsExteriorDoor(SourceWindow)
        blnFoldingDoorOrWindow = CC_IsFoldingDoorOrWindow(SourceWindow)
        blnUserOnDevServer = CC_IsUserOnDevServer(SourceWindow)
        blnUltra = CC_IsUltra(SourceWindow)
        blnVivante = CC_IsVivante(SourceWindow)

        'Constant strings section
        Dim strUnitType As String
        Dim strPanelStyle As String
        Dim strSashConstruction As String
        Dim strSashMaterial As String
        'End constant strings section

        'Gather information about the window (could possibly save time with information from an answer only one time)
        strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        ' Panel Style, Sash Construction and Sash Material come from the top-most window. Sash
        ' Construction is the answer FilterSashConstruction restricts.
        strPanelStyle = GetQuestionCurrentBackEndValue(wndParentWindow, "Unit", "Panel Style", True)
        strSashConstruction = GetQuestionCurrentBackEndValue(wndParentWindow, "Unit", "Sash Construction", True)
        strSashMaterial = GetQuestionCurrentBackEndValue(wndParentWindow, "Unit", "Sash Material", True)

        'Decide which filters to apply
        'only show this question if:
        'If the current unit is an exterior door
        'and the current unit has a window component and the unit contains a panel(not a full glass or full grille) then these options are avaiable
        'and Fixed Panel
        If blnExteriorDoor And _
        (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Sash Only") And _
        strPanelStyle.Contains("Panel") And _
        strSashConstruction = "Fixed Panel" Then
            ' Panel Style is matched with Contains("Panel") here, which also accepts styles like
            ' "2 Panels Over 1 Lite".
            RaisedMoulding.Visible = True
            ' For Extruded sash only "Ogee profile (Interior)" and "None" remain.
            If strSashMaterial = "Extruded" Then
                RaisedMoulding.HideAllAnswers()
                RaisedMoulding.Answers.SetVisible(True, "Ogee profile (Interior)")
                RaisedMoulding.Answers.SetVisible(True, "None")
            End If
        End If
        Me.ValidateCurrentQuestion(RaisedMoulding, Nothing)
    End Sub

#End Region

#Region " 0196 : Modify Window Stiles and Rails "

    ''' <summary>
    ''' Offers stile and rail modification on transom units, only when both the dev-server flag and
    ''' the internal flag are set.
    ''' </summary>
    Private Sub FilterModifyWindowStilesandRails(ByVal SourceWindow As AWindow, ByRef ModifyWindowStilesandRails As Question)
        If ModifyWindowStilesandRails Is Nothing = True Then Exit Sub
        'Question: 0196

        Dim blnDHProduct As Boolean
        Dim blnInternal As Boolean
        Dim blnSlidingDoorTransom As Boolean
        Dim blnSwingingDoorTransom As Boolean
        Dim blnUserOnDevServer As Boolean
        Dim blnWindow As Boolean

        Dim wndParentWindow As Window = SourceWindow
        Do While Not wndParentWindow.ParentWindow Is Nothing
            wndParentWindow = wndParentWindow.ParentWindow
        Loop
        'Constant strings section
        Dim strUnitType As String
        Dim strSashMaterial As String
        Dim strModel As String
        Dim strNumberofSashinTransomFrame As String
        'End constant strings section




        'Gather information about the window (could possibly save time with information from an answer only one time)
        strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        strSashMaterial = GetQuestionCurrentBackEndValue(wndParentWindow, "Unit", "Sash Material", True)
        strModel = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        strNumberofSashinTransomFrame = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Number of Sash in Transom Frame", True)

        blnWindow = CC_IsWindow(SourceWindow)
        blnDHProduct = CC_IsDHProduct(SourceWindow)
        blnInternal = CC_IsInternal(SourceWindow)
        blnUserOnDevServer = CC_IsUserOnDevServer(SourceWindow)
        blnSwingingDoorTransom = CC_IsSwingingDoorTransom(SourceWindow)
        blnSlidingDoorTransom = CC_IsSlidingDoorTransom(SourceWindow)


        ' When either flag is False, nothing inside runs and the question is only validated.
        If blnUserOnDevServer = True And blnInternal = True Then
            If blnSwingingDoorTransom And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Sash Only") And (strModel = "Match Traditional Profile" Or strModel = "Match Inswing Door Profile") Then
                ModifyWindowStilesandRails.Visible = True
                ' Hiding "Yes" leaves the question visible with its remaining answers. With 4 sash
                ' in one frame, "Yes" is always hidden here.
                If ((strNumberofSashinTransomFrame = "2 Sash in 1 Frame" Or strNumberofSashinTransomFrame = "3 Sash in 1 Frame") And blnUserOnDevServer = False) Or strNumberofSashinTransomFrame = "4 Sash in 1 Frame" Then
                    ModifyWindowStilesandRails.Answers.SetVisible(False, "Yes")
                End If
            End If

            ' This check is independent of the swinging-door one above, so either transom type
            ' alone can make the question visible.
            If blnSlidingDoorTransom And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Sash Only") And (strModel = "Match Sliding Door Profile") Then
                ModifyWindowStilesandRails.Visible = True
            End If

        End If

        ' Nothing is passed as the window here, as in the other later filters.
        Me.ValidateCurrentQuestion(ModifyWindowStilesandRails, Nothing)
    End Sub

#End Region

End Class
