' Decides which grille application choices and grille questions a window shows, and builds grid
' lite details from CNC data with offsets. GrilleAppAndPatternFiltering_Grids is the main path. It
' reads the window's current answers and product checks and raises five local hide flags. It
' applies those flags to each entry of AllGrilleApps by its GAI code. It then passes lists of
' internal-only app and pattern codes to the two ValidateInternalAnswers routines, which hide
' those entries for non-internal users unless they are the current selection. The flags and lists
' live only for one call, so the order of the rules inside it decides the outcome.
Partial Public Class GrilleAppQuestionFiltering_Grids
    Inherits VSAPKLibrary

    Public LiteCountInfo As LiteCountStuff

    ''' <summary>
    ''' Creates a fresh LiteCountStuff on each call and lets CalcLitesFromCNCWithOffsets fill it
    ''' from the sub-unit and offsets. Only its oGlassGrilleCNC is returned, and the public
    ''' LiteCountInfo field is not read or written.
    ''' </summary>
    Public Function GetTDLDetails(ByRef oGlassSubUnit As Window, ByVal Offsets As OffsetSettings) As GlassGrilleCNC

        Dim results As New LiteCountStuff

        CalcLitesFromCNCWithOffsets(oGlassSubUnit, results, Offsets)

        Return results.oGlassGrilleCNC

    End Function

    ''' <summary>
    ''' Recomputes on every call the visibility of the grille type and pattern questions and of each
    ''' grille app choice. Hide flags start False and are only raised, with one exception for
    ''' retrofit viewport sashes. A later rule can therefore hide a choice but cannot bring back one
    ''' an earlier rule hid. When the window has no current grille app, only the glass question
    ''' relabelling and the final hide-all checks run.
    ''' </summary>
    Public Sub GrilleAppAndPatternFiltering_Grids(ByVal SourceWindow As AWindow)
        'INPUT: Grille Question Group, Grille App Question, Source Window Object (to get to parentWindowset)
        'Lots of logic here implementing GrilleApp Hiding logic...

        Dim GrilleQuestionGroup As GrilleQuestionGroup = SourceWindow.GrilleQuestionGroup
        Dim GrilleApp As AGrilleApp = SourceWindow.Grilleapp

        ' Store Internal Only Attributes in InternalAnswers
        ' After shaping down the Grille App list for standard end users reset the Grille App choice if it is not contained within the InternalAnswers ArrayList
        Dim InternalAnswersGrilleApp As New List(Of Integer)
        Dim InternalAnswersGrillePattern As New List(Of Integer)

        Dim CurrentGrillePattern As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        Dim CurrentPanelSticking As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Sticking", True)

        Dim bHideGrilleAppForComponentParts_Stops As Boolean
        Dim bHideGrilleAppForComponentParts_ExtensionJambs As Boolean
        Dim bHideGrilleAppForComponentParts_OperatorCovers As Boolean
        Dim bShowAllGrilleAppForNKPDL As Boolean
        Dim bIsFieldService As Boolean

        Dim bHideWoodGrilleApps As Boolean = False
        Dim bHideNoGrilleApp As Boolean = False
        Dim bHideConstructionGrids As Boolean = False
        Dim bHideTrueDividedLiteGridApp As Boolean = False
        Dim bHideInterGridApp As Boolean = False

        ' Both questions are shown up front so each call starts from a visible state; later steps
        ' may hide them again.
        GrilleQuestionGroup.GrilleTypeQuestion.Visible = True
        GrilleQuestionGroup.GrillePatternQuestion.Visible = True

        ' When this kit check is true, the product group used for the attribute lookups is forced
        ' to "PDL". Later steps then hide wood applique, interior grids, true divided lites and No
        ' Grilles. Construction grids are the only one of the five codes this flag does not hide
        ' itself.
        bShowAllGrilleAppForNKPDL = CSSharedFunctions.CC_IsComponentPartsPDLKit(SourceWindow)

        bHideGrilleAppForComponentParts_ExtensionJambs = CSSharedFunctions.CC_IsComponentPartsExtensionJambs(SourceWindow)
        bHideGrilleAppForComponentParts_Stops = CSSharedFunctions.CC_IsComponentPartsStops(SourceWindow)
        bHideGrilleAppForComponentParts_OperatorCovers = CSSharedFunctions.CC_IsComponentPartsOperatorCover(SourceWindow)

        bIsFieldService = CSSharedFunctions.CC_IsFieldService(SourceWindow)

        ' Field service is cleared whenever any component-part flag is set, so the component-part
        ' hide-all near the end applies to field service orders too.
        If bIsFieldService Then
            If bHideGrilleAppForComponentParts_Stops Or bHideGrilleAppForComponentParts_OperatorCovers Or bHideGrilleAppForComponentParts_ExtensionJambs Then
                bIsFieldService = False
            End If
        End If

        'CR 25651 - add functionality to hide pattern if app is ZERO - Ribbon Changes
        If GrilleApp IsNot Nothing Then
            ' The pattern question set here can be overwritten by the sub-unit walk below if this
            ' window itself has a sub-unit name.
            If GrilleApp.DisplayName = "None" Then
                GrilleQuestionGroup.GrillePatternQuestion.Visible = False
            Else
                GrilleQuestionGroup.GrillePatternQuestion.Visible = True
            End If


            ' First hides the pattern question on this window's whole sub-unit tree
            ' unconditionally. Then each sub-unit of the parent windowset is walked again with
            ' HideGrillePattern True only when the app is "None". As a result, a "Door System"
            ' sub-unit gets its pattern question back when a real app is chosen.
            RemoveAppPatternFromAllSubunits(SourceWindow, True)
            'Me build option seems to have an issue with this and removes the grille apps on the lite sash for some reason.  So only run this on the frame.

            If SourceWindow.ParentWindowset IsNot Nothing Then
                For Each oWin As Window In SourceWindow.ParentWindowset.SubUnits
                    RemoveAppPatternFromAllSubunits(oWin, GrilleApp.DisplayName = "None")

                Next
            End If
        End If

        If GrilleApp IsNot Nothing Then

            'Set rule conditions here...
            Dim CurrentUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)

            ' Attribute-table lookups run only for unit types that are not accessory-only kits and
            ' not component parts. For the excluded cases the four flags stay False here, and only
            ' the later rules decide them.
            If CurrentUnitType <> "Grille Only" And _
            CurrentUnitType <> "Screen Only" And _
            CurrentUnitType <> "Combination Only" And _
            CurrentUnitType <> "Jambliner Only" And _
            CurrentUnitType <> "Head / Sill Track Only" And _
            CurrentUnitType <> "Evo Operator Conversion Kit" And _
            Not bHideGrilleAppForComponentParts_Stops And _
            Not bHideGrilleAppForComponentParts_OperatorCovers And _
            Not bHideGrilleAppForComponentParts_ExtensionJambs Then
                Dim ProductGroup As String = GetGroupName(SourceWindow)

                ' Forcing the group to "PDL" makes the kit read the PDL row of the attribute table
                ' instead of its own group.
                If bShowAllGrilleAppForNKPDL Then ProductGroup = "PDL"

                ' Each lookup hides its app unless the attribute comes back exactly "True"; any
                ' other value hides it.
                If PK_LookupAttribute(SourceWindow, "165", ProductGroup, "Wood Removable", "-") <> "True" Then
                    bHideWoodGrilleApps = True
                End If

                If PK_LookupAttribute(SourceWindow, "165", ProductGroup, "Grids In Airspace", "-") <> "True" Then
                    bHideInterGridApp = True
                End If

                If PK_LookupAttribute(SourceWindow, "165", ProductGroup, "Performance Divided Lites", "-") <> "True" Then
                    bHideConstructionGrids = True
                End If

                If PK_LookupAttribute(SourceWindow, "165", ProductGroup, "True Divided Lites", "-") <> "True" Then
                    bHideTrueDividedLiteGridApp = True
                End If

                ' Placed after the construction-grid lookup so it can undo that hide. Later rules,
                ' such as obscure glass patterns or the Milenix glass checks, can still set it
                ' again.
                If CurrentUnitType = "Sash Only" And CurrentGrillePattern = "Viewport" Then
                    'Special exception for viewports on retrofit sashes (which are considered lights cut which normally prevents
                    'construction grids from appearing as a grille app choice)
                    bHideConstructionGrids = False
                    bHideTrueDividedLiteGridApp = True
                End If
            End If

            Dim Performance As String = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True)

            ' This is a substring test. Any Performance value containing "Impact", "Hurricane
            ' Zone" or "High" hides true divided lites, and that includes a value such as
            ' "Non-Impact".
            If Performance.Contains("Impact") Or Performance.Contains("Hurricane Zone") Or Performance.Contains("High") Then

                bHideTrueDividedLiteGridApp = True

            End If

            ' Overrides by unit type; "Complete Unit", "Mull Kit", "Parts Only" and any unlisted
            ' type keep the flags earlier rules set. Example: "Frame Only" hides wood, interior
            ' and construction grids whatever the lookups returned. With an "Impact" performance
            ' it also loses true divided lites, so every app but No Grilles is hidden and both
            ' questions are hidden further down.
            Select Case CurrentUnitType

                Case "Complete Unit"
                    'Show All
                Case "Mull Kit"
                    'Show All
                Case "Parts Only"
                    'Show All
                Case "Frame Only"
                    bHideWoodGrilleApps = True
                    bHideInterGridApp = True
                    bHideConstructionGrids = True
                Case "Sash Only"
                    bHideWoodGrilleApps = True
                Case "Glass Only"
                    bHideWoodGrilleApps = True
                    bHideTrueDividedLiteGridApp = True
                Case "Grille Only"
                    bHideInterGridApp = True
                    bHideConstructionGrids = True
                    bHideTrueDividedLiteGridApp = True
                Case "Screen Only"
                    bHideWoodGrilleApps = True
                    bHideInterGridApp = True
                    bHideConstructionGrids = True
                    bHideTrueDividedLiteGridApp = True

                Case "Combination Only"
                    bHideWoodGrilleApps = True
                    bHideInterGridApp = True
                    bHideConstructionGrids = True
                    bHideTrueDividedLiteGridApp = True
                Case "Jambliner Only"
                    bHideWoodGrilleApps = True
                    bHideInterGridApp = True
                    bHideConstructionGrids = True
                    bHideTrueDividedLiteGridApp = True
                Case "Head / Sill Track Only"
                    bHideWoodGrilleApps = True
                    bHideInterGridApp = True
                    bHideConstructionGrids = True
                    bHideTrueDividedLiteGridApp = True
                Case "Stationary Astragal Only"
                    bHideWoodGrilleApps = True
                    bHideInterGridApp = True
                    bHideConstructionGrids = True
                    bHideTrueDividedLiteGridApp = True
                Case "Evo Operator Conversion Kit"
                    bHideWoodGrilleApps = True
                    bHideInterGridApp = True
                    bHideConstructionGrids = True
                    bHideTrueDividedLiteGridApp = True
            End Select

            ' Applied after the unit-type cases, so the kit hides these three apps whatever its
            ' unit type.
            If bShowAllGrilleAppForNKPDL Then
                bHideWoodGrilleApps = True
                bHideInterGridApp = True
                bHideTrueDividedLiteGridApp = True
            End If

            ' These door types lose true divided lites whenever their sash material answer is
            ' exactly "Extruded".
            If CC_IsExteriorDoor(SourceWindow) Or _
                CC_IsFoldingDoorOrWindow(SourceWindow) Or _
                CC_IsSlidingDoor(SourceWindow) Or CC_IsPivotDoor(SourceWindow) Then
                Dim SashMaterial_ED As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
                If SashMaterial_ED = "Extruded" Then
                    bHideTrueDividedLiteGridApp = True
                End If
            End If

            Dim PanelThickness As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Thickness", True)
            Dim bIsTripleGlazed As Boolean = CC_IsTripleGlazed(SourceWindow)
            Dim bIsXLCasement As Boolean = CC_IsXLCasement(SourceWindow)
            Dim bIsEPCasement As Boolean = CC_IsEPCasement(SourceWindow)
            ' Panel thickness is matched by substring on its inch text. XL and EP casements hide
            ' wood applique too, but a triple glazed unit is exempt from this whole rule.
            If (PanelThickness.Contains("2 1/4""") Or PanelThickness.Contains("2 1/8""") Or (bIsXLCasement Or bIsEPCasement)) And Not bIsTripleGlazed Then
                bHideWoodGrilleApps = True
            End If

            'triple glazed 1 & 3/8 units are allowed to have heritage muttii up to 2 & 1/4" thick.

            If CC_IsTripleGlazed(SourceWindow) Then
                ' Triple glazed units keep interior grids only when one of these checks passes;
                ' the empty Then branch means keep. The CC_IsWindquest check counts unless
                ' Performance is exactly "Non-Impact" on a unit that is not a sliding door.
                If CC_Is138Thick(SourceWindow) Or CC_IsVistaLuxe(SourceWindow) _
                        Or CC_IsForgent(SourceWindow) Or (CC_IsWindquest(SourceWindow) _
                        And Not (Performance = "Non-Impact" And Not CC_IsSlidingDoor(SourceWindow))
                    ) Then

                Else
                    bHideInterGridApp = True
                End If
            End If

            ' Every glass sub-unit is checked, and a single match on any of them hides the app for
            ' the whole window. Glass patterns are matched by substring.
            For Each oGlass As AWindow In FindSubUnits(SourceWindow, "Glass")
                Dim PatternName As String = GetQuestionCurrentBackEndValue(oGlass, "Glass", "Glass Pattern", True)
                If PatternName.Contains("Rain") Or PatternName.Contains("Flutex") Or PatternName.Contains("Reeded") Or PatternName.Contains("Aqualite") Then
                    bHideConstructionGrids = True
                End If
                Dim ObscureGlassType As String = GetQuestionCurrentBackEndValue(oGlass, "Glass", "Obscure / Opaque Glass", True)
                If ObscureGlassType.Contains("Spandrel") Then
                    bHideTrueDividedLiteGridApp = True
                End If
            Next


            If CC_IsNewKDoorPanels(SourceWindow) Then


                Dim SashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
                Dim PanelStyle As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True)

                ' On Fiberglass K door panels wood applique is always hidden. The Milenix glass
                ' checks then decide whether PDL units lose No Grilles and interior grids, or
                ' non-PDL units lose construction grids.
                If SashMaterial = "Fiberglass" Then
                    ' CR 22679-allow construction grids on fiberglass frames
                    bHideWoodGrilleApps = True
                    If CC_KDoorMilenixGlassPDL(SourceWindow) Then
                        bHideNoGrilleApp = True
                        bHideInterGridApp = True
                    ElseIf CC_KDoorMilenixGlassNonPDL(SourceWindow) Then
                        bHideConstructionGrids = True
                    ElseIf PanelStyle = "3-15" Or PanelStyle = "3C-15" Then
                        ' These panel styles hide interior grids only when neither Milenix glass
                        ' check above matched.
                        bHideInterGridApp = True
                    End If
                End If
            End If


            ' Commercial doors lose true divided lites regardless of the attribute lookups.
            If CC_IsCommercialDoor(SourceWindow) Then bHideTrueDividedLiteGridApp = True

            ' set bHideInterGridApp = true for doors with thick dbl glass
            If CC_Is118ThickDBL(SourceWindow) Then
                bHideInterGridApp = True
            End If

            ' It is not possible to apply screen to a grille, even if grille type = grille only.  Based on CR#8513
            ' Busisness moved to hide apps based on possible screen conditions to PK1 (Clean Out Grille Apps)


            For Each oGrilleApp As AGrilleApp In SourceWindow.AllGrilleApps
                ' Applies the flags by GAI code. No Grilles is the only app set both ways; the
                ' other four are only ever set hidden, so one hidden before this call stays
                ' hidden. Apps with other codes are left untouched.
                Select Case oGrilleApp.GAI

                    Case 0 ' No Grilles
                        If bHideNoGrilleApp Then
                            oGrilleApp.Visible = False
                        Else
                            oGrilleApp.Visible = True
                        End If
                    Case 5 ' Wood Applique
                        If bHideWoodGrilleApps Then oGrilleApp.Visible = False

                    Case 10 ' Interior Grid
                        If bHideInterGridApp Then oGrilleApp.Visible = False

                        ' The interior-grid help image is set whether or not the app ends up
                        ' visible.
                        oGrilleApp.HelpImage = "QA\Milenix\Images\ALL_GRIDTYPE\GIA.jpg"

                        If CC_IsVistaLuxe(SourceWindow) Then
                            ' Marks interior grids as internal-only when the CC_IsVistaLuxe check
                            ' passes. The validation below then hides this app from non-internal
                            ' users unless it is already the current choice.
                            InternalAnswersGrilleApp.Add(oGrilleApp.GAI)
                        End If

                    Case 15 ' Construction Grids
                        If bHideConstructionGrids Then oGrilleApp.Visible = False

                        ' Only the help image changes here; visibility still comes from the
                        ' construction-grid flag.
                        If CC_IsVistaLuxeAL(SourceWindow) Then
                            oGrilleApp.HelpImage = "QA\Milenix\Images\ALL_GRIDTYPE\VLALPDL.jpg"
                        End If

                    Case 20 ' True Divided Lite
                        If bHideTrueDividedLiteGridApp Then oGrilleApp.Visible = False

                        If CC_IsPivotDoor(SourceWindow) And Not CC_IsVistaLuxeAL(SourceWindow) Then
                            ' True divided lites become internal-only on pivot doors, except when
                            ' the CC_IsVistaLuxeAL check also passes.
                            InternalAnswersGrilleApp.Add(oGrilleApp.GAI)
                        End If
                End Select
            Next

            'DECLARES MANUALLY CREATED INTERNAL ONLY GRILLE APP ID NUMBERS

            'VLA issue because it is not built with current model of "Internal Grille Apps' Like Forgent
            ValidateInternalAnswers_GrilleApp(SourceWindow, InternalAnswersGrilleApp)

            'Radius head hack for CR 36157
            'Grids in airspace-make invisible and stop and prevent any changes in violation of production working model
            If CC_IsForgent(SourceWindow) And CC_IsRadiusHead(SourceWindow) And GrilleApp.GAI = 15 Then
                ' These pattern codes become internal-only only while the current app code is 15.
                ' They are passed to the pattern validation unchanged.
                InternalAnswersGrillePattern.AddRange(New Integer() {2, 3, 10, 1302, 1303, 1310})
            End If


            'See CR 36754, 36168--published all flat and raised pattern for FSC XLA Lites.
            If CC_IsForgent(SourceWindow) Or CC_IsFSCExteriorDoor(SourceWindow) Or CC_IsFSCSwingingDoorTransom(SourceWindow) Or CC_IsFSCSlidingDoor(SourceWindow) Or CC_IsFSCSlidingDoorTransom(SourceWindow) Then
                ' Pattern code 20 is added for any window passing one of these checks, alongside
                ' any codes from the rule above.
                InternalAnswersGrillePattern.Add(20)
            End If

            ' Runs after both pattern rules have filled the list. It changes nothing when the
            ' window has no current grille pattern.
            ValidateInternalAnswers_GrillePattern(SourceWindow, InternalAnswersGrillePattern)
            ' Set when any of apps 5, 10, 15 or 20 is still visible after all the hiding above; No
            ' Grilles does not count.
            Dim bAtLeastOneGrilleAppIsVis As Boolean = False
            ' Set only when wood applique (code 5) is visible; it drives the removal of No Grilles
            ' for Grille Only units below.
            Dim bGrilleTypeONLYCaseAndInterGridVis As Boolean = False

            'This was only used for Grille only unit type
            For Each oGrilleApp As AGrilleApp In SourceWindow.AllGrilleApps
                'Note that the grille pattern question is going to control the data in this case.  Show everyting and let the pattern clean it.
                Select Case oGrilleApp.GAI
                    Case 5 ' Wood Applique
                        If oGrilleApp.Visible Then
                            bAtLeastOneGrilleAppIsVis = True
                            bGrilleTypeONLYCaseAndInterGridVis = True
                        End If

                    Case 10 ' Interior Grid
                        If oGrilleApp.Visible Then
                            bAtLeastOneGrilleAppIsVis = True
                        End If

                    Case 15 ' Construction Grids
                        If oGrilleApp.Visible Then
                            bAtLeastOneGrilleAppIsVis = True
                        End If

                    Case 20 ' True Divided Lite
                        If oGrilleApp.Visible Then
                            bAtLeastOneGrilleAppIsVis = True
                        End If

                End Select
            Next

            ' With none of the four grid apps left visible, both questions are hidden even if No
            ' Grilles is visible.
            If Not bAtLeastOneGrilleAppIsVis Then
                'hide the entire question group if no grilles app available
                GrilleQuestionGroup.GrilleTypeQuestion.Visible = False
                GrilleQuestionGroup.GrillePatternQuestion.Visible = False
            Else
                For Each oGrilleApp As AGrilleApp In SourceWindow.AllGrilleApps
                    Select Case oGrilleApp.GAI

                        Case 0 ' No Grilles

                            ' Example: a "Grille Only" unit skips the lookups, and its case above
                            ' hides interior, construction and true-divided-lite grids. If wood
                            ' applique survives, No Grilles is removed, leaving wood applique as
                            ' the only one of the five codes visible.
                            If bGrilleTypeONLYCaseAndInterGridVis _
                                And CurrentUnitType = "Grille Only" _
                                Then
                                oGrilleApp.Visible = False 'Remove no grilles in grille only units...
                            End If

                    End Select
                Next
            End If

            ' Runs last in the app filtering, so for the kit it overrides the No Grilles
            ' visibility set earlier.
            If bShowAllGrilleAppForNKPDL Then
                For Each oGrilleApp As AGrilleApp In SourceWindow.AllGrilleApps
                    Select Case oGrilleApp.GAI

                        Case 0 ' No Grilles
                            oGrilleApp.Visible = False
                    End Select
                Next
            End If
        End If

        '29718 change question names
        'CR 32773 - Add Bring through questions when Vista Luxe PDL is selected 
        'CR 33916 - added foreach loop to cahnge lables for Vista Luxe Grids
        For Each oglass As Glass In SourceWindow.glass
            ' Relabels the two bring-through questions on every glass of the window, even when no
            ' grille app is selected. The Nothing checks guard each question lookup.
            If oglass.Questions.Count > 0 Then
                Dim vertical As Question = oglass.Questions("Bring Vertical Bars Through")
                If vertical IsNot Nothing Then
                    vertical.DisplayName = "Align Vertical Bars"
                End If
                Dim horizontal As Question = oglass.Questions("Bring Horizontal Bars Through")
                If horizontal IsNot Nothing Then
                    horizontal.DisplayName = "Align Horizontal Bars"
                End If

            End If
        Next

        ' The field-service flag was cleared earlier whenever any component-part flag is set, so
        ' this block runs whenever any of the three is set. It resets the current app to the first
        ' entry of AllGrilleApps and then hides every question in the group.
        If (bHideGrilleAppForComponentParts_Stops Or bHideGrilleAppForComponentParts_OperatorCovers Or bHideGrilleAppForComponentParts_ExtensionJambs) _
            And Not bIsFieldService Then
            If SourceWindow IsNot Nothing Then
                If SourceWindow.Grilleapp IsNot Nothing Then
                    If SourceWindow.AllGrilleApps IsNot Nothing Then
                        If SourceWindow.AllGrilleApps.Item(0) IsNot Nothing Then
                            SourceWindow.Grilleapp = SourceWindow.AllGrilleApps.Item(0)
                        End If
                    End If
                End If
            End If
            GrilleQuestionGroup.HideAllQuestions()
        End If

        ' Runs last, so these item kinds end with every grille question hidden regardless of all
        ' the filtering above.
        If CC_IsOtherMilenixItem(SourceWindow) Or CC_IsOtherMilenixPart(SourceWindow) Or CC_IsTestItem(SourceWindow) _
            Or CC_IsStandAloneComponentPartsAstragal(SourceWindow) Or CC_IsSpecialOrderItem(SourceWindow) Then
            GrilleQuestionGroup.HideAllQuestions()
        End If
    End Sub

    ''' <summary>
    ''' Hides internal-only grille apps, listed by GAI code, from users the CC_IsInternal check
    ''' rejects. An internal app that is the current selection stays visible for those users unless
    ''' a user-triggered sync flag is True in the property bag. Example: the list holds 10 and the
    ''' current app is 10 with no flag, so 10 stays visible and the icon shows. Once another app is
    ''' chosen, the next call hides 10.
    ''' </summary>
    Private Sub ValidateInternalAnswers_GrilleApp(ByVal SourceWindow As AWindow, ByVal InternalAnswersBackendNames As List(Of Integer))

        Dim GrilleQuestionGroup As GrilleQuestionGroup = SourceWindow.GrilleQuestionGroup
        Dim GrilleApp As AGrilleApp = SourceWindow.Grilleapp
        Dim CustomerWS As Windowset

        ' Without a question group or a current app there is nothing to compare against, so
        ' nothing changes.
        If GrilleQuestionGroup Is Nothing Or GrilleApp Is Nothing Then Exit Sub

        ' The customer windowset is the parent windowset of the window returned by
        ' GetParentWindow; its ID forms the property bag key below.
        CustomerWS = CSSharedFunctions.GetParentWindow(SourceWindow).ParentWindowset

        Dim bIsInternal As Boolean = CSSharedFunctions.CC_IsInternal(SourceWindow)

        Dim bShowInternalIcon As Boolean = False
        For Each oGrilleApp As AGrilleApp In SourceWindow.AllGrilleApps

            Dim InternalItem As Boolean = False

            If InternalAnswersBackendNames.Contains(oGrilleApp.GAI) Then
                InternalItem = True
            End If

            If InternalItem = True Then
                If GrilleApp.GAI = oGrilleApp.GAI Then
                    ' the default grille type is the internal answer, show icon even for non-RG users
                    If Not bIsInternal Then
                        Dim bSavedStateNotDisplayed As Boolean = False

                        If SourceWindow.ParentWindowset.PropertyBag IsNot Nothing Then
                            Dim bUserMadeChangeInQuoteRefresh As Boolean = False

                            If CustomerWS IsNot Nothing Then
                                ' The key is the customer windowset ID plus a fixed suffix. A
                                ' stored value that CBool turns into True hides the current
                                ' internal app for this non-internal user.
                                Dim strPBagKey As String = CustomerWS.ID.ToString & " User Triggered PK205 SyncWindowset"
                                If SourceWindow.ParentWindowset.PropertyBag.Contains(strPBagKey) Then
                                    Dim PK205ValObject As Object = SourceWindow.ParentWindowset.PropertyBag.Item(strPBagKey)
                                    Dim ItemChanged As Boolean = CBool(PK205ValObject)
                                    If ItemChanged = True Then
                                        bUserMadeChangeInQuoteRefresh = True
                                    End If
                                End If
                            End If

                            If bUserMadeChangeInQuoteRefresh Then
                                bSavedStateNotDisplayed = True
                            End If

                        End If

                        '' This part is for newly added window and they have the default saved state as internal item
                        If bSavedStateNotDisplayed Then
                            oGrilleApp.Visible = False
                        End If
                    End If

                    ' Only this branch raises the flag, so the question-level icon appears only
                    ' when the current app is internal and still visible.
                    If oGrilleApp.Visible Then bShowInternalIcon = True
                Else
                    If Not bIsInternal Then
                        ' Internal apps that are not the current choice are hidden for
                        ' non-internal users; internal users keep seeing them.
                        oGrilleApp.Visible = False
                    End If
                End If

                ' Internal apps get the internal icon and text whether they are visible or not.
                ' Apps not in the list get their display name as help text.
                oGrilleApp.HelpImage = "QA\Milenix\Images\General\InternalIcon.jpg"
                oGrilleApp.HelpDescription = "Selection only available for authorized Milenix Team Members"
            Else
                oGrilleApp.HelpDescription = oGrilleApp.DisplayName
            End If
        Next

        ' Clearing the info link fields when no internal app is shown removes an icon left on the
        ' question by an earlier call.
        If bShowInternalIcon Then

            GrilleQuestionGroup.GrilleTypeQuestion.InfoLinkIconURL = "QA\Milenix\Images\General\InternalIcon.jpg"
            GrilleQuestionGroup.GrilleTypeQuestion.InfoLinkToolTipMessage = "Selection only available for authorized Milenix Team Members"
            GrilleQuestionGroup.GrilleTypeQuestion.InfoLinkURL = GetInfoLinkURL("Internalinfolink.pdf")
        Else
            GrilleQuestionGroup.GrilleTypeQuestion.InfoLinkIconURL = ""
            GrilleQuestionGroup.GrilleTypeQuestion.InfoLinkToolTipMessage = ""
            GrilleQuestionGroup.GrilleTypeQuestion.InfoLinkURL = ""
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the grille app validation for patterns, matched by GPI code. It differs in two ways.
    ''' It also needs a current pattern, and the current internal pattern is hidden for non-internal
    ''' users when either of two property bag flags is True. Patterns not in the list keep their
    ''' existing help description.
    ''' </summary>
    Private Sub ValidateInternalAnswers_GrillePattern(ByVal SourceWindow As AWindow, ByVal InternalAnswersBackendNames As List(Of Integer))

        Dim GrilleQuestionGroup As GrilleQuestionGroup = SourceWindow.GrilleQuestionGroup
        Dim GrilleApp As AGrilleApp = SourceWindow.Grilleapp
        Dim GrillePattern As AGrillePattern = SourceWindow.Grillepattern
        Dim ParentWindow As AWindow
        Dim CustomerWS As Windowset

        ' Returns without changes if the question group, the current app or the current pattern is
        ' missing.
        If GrilleQuestionGroup Is Nothing Or GrilleApp Is Nothing Or GrillePattern Is Nothing Then Exit Sub

        ParentWindow = CSSharedFunctions.GetParentWindow(SourceWindow)
        CustomerWS = ParentWindow.ParentWindowset

        Dim bIsInternal As Boolean = CSSharedFunctions.CC_IsInternal(SourceWindow)

        Dim bShowInternalIcon As Boolean = False
        For Each oGrillePattern As AGrillePattern In SourceWindow.AllGrillePatterns

            Dim InternalItem As Boolean = False

            If InternalAnswersBackendNames.Contains(oGrillePattern.GPI) Then
                InternalItem = True
            End If

            If InternalItem = True Then
                If GrillePattern.GPI = oGrillePattern.GPI Then

                    ' the default grille pattern is the internal answer, show icon even for non-RG users
                    If Not bIsInternal Then
                        Dim bSavedStateNotDisplayed As Boolean = False
                        If SourceWindow.ParentWindowset.PropertyBag IsNot Nothing Then
                            Dim bUserMadeChangeInQuoteRefresh As Boolean = False
                            ' This key uses the window's own ID, unlike the second key, which uses
                            ' the customer windowset ID. Either flag being True is enough to hide
                            ' the current internal pattern.
                            Dim strPBagKey As String = SourceWindow.ID.ToString & " User Triggered PK210.AfterGrilleAppChangedLogic"

                            If SourceWindow.ParentWindowset.PropertyBag.Contains(strPBagKey) Then

                                Dim PK210PBagValObject As Object = SourceWindow.ParentWindowset.PropertyBag.Item(strPBagKey)
                                Dim UserChanged210AppChangedLogic As Boolean = CBool(PK210PBagValObject)

                                If UserChanged210AppChangedLogic = True Then
                                    bUserMadeChangeInQuoteRefresh = True
                                End If
                            End If

                            If CustomerWS IsNot Nothing Then
                                strPBagKey = CustomerWS.ID.ToString & " User Triggered PK205 SyncWindowset"
                                If SourceWindow.ParentWindowset.PropertyBag.Contains(strPBagKey) Then
                                    Dim PK205ValObject As Object = SourceWindow.ParentWindowset.PropertyBag.Item(strPBagKey)
                                    Dim ItemChanged As Boolean = CBool(PK205ValObject)
                                    If ItemChanged = True Then
                                        bUserMadeChangeInQuoteRefresh = True
                                    End If
                                End If
                            End If

                            If bUserMadeChangeInQuoteRefresh Then
                                bSavedStateNotDisplayed = True
                            End If

                        End If

                        '' This part is for newly added window and they have the default saved state as internal item
                        If bSavedStateNotDisplayed Then
                            oGrillePattern.Visible = False
                        End If
                    End If

                    ' As with apps, only a visible current internal pattern turns on the pattern
                    ' question's internal info link.
                    If oGrillePattern.Visible Then bShowInternalIcon = True
                Else
                    ' if end user password, hide internal items
                    If Not bIsInternal Then
                        oGrillePattern.Visible = False
                    End If
                End If

                oGrillePattern.HelpImage = "QA\Milenix\Images\General\InternalIcon.jpg"
                oGrillePattern.HelpDescription = "Selection only available for authorized Milenix Team Members"
            End If
        Next

        ' The link fields are cleared otherwise, so an icon set by an earlier call does not
        ' linger.
        If bShowInternalIcon Then

            GrilleQuestionGroup.GrillePatternQuestion.InfoLinkIconURL = "QA\Milenix\Images\General\InternalIcon.jpg"
            GrilleQuestionGroup.GrillePatternQuestion.InfoLinkToolTipMessage = "Selection only available for authorized Milenix Team Members"
            GrilleQuestionGroup.GrillePatternQuestion.InfoLinkURL = GetInfoLinkURL("Internalinfolink.pdf")
        Else
            GrilleQuestionGroup.GrillePatternQuestion.InfoLinkIconURL = ""
            GrilleQuestionGroup.GrillePatternQuestion.InfoLinkToolTipMessage = ""
            GrilleQuestionGroup.GrillePatternQuestion.InfoLinkURL = ""
        End If
    End Sub

    ''' <summary>
    ''' Recursively sets pattern question visibility on a window and all its descendants, depth
    ''' first. A window with an empty or missing SubUnitName is left as is, but its children are
    ''' still visited. Example: with HideGrillePattern False, a "Door System" sub-unit shows its
    ''' pattern question while any other named sub-unit hides it. With True, every named sub-unit
    ''' hides it.
    ''' </summary>
    Private Sub RemoveAppPatternFromAllSubunits(ByVal SourceWindow As Window, Optional ByVal HideGrillePattern As Boolean = True)

        If Len(SourceWindow.SubUnitName) > 0 Then
            If SourceWindow.SubUnitName = "Door System" And Not HideGrillePattern Then
                SourceWindow.GrilleQuestionGroup.GrillePatternQuestion.Visible = True
            Else
                SourceWindow.GrilleQuestionGroup.GrillePatternQuestion.Visible = False
            End If
        End If

        For Each oSubUnit As Window In SourceWindow.SubUnits
            RemoveAppPatternFromAllSubunits(oSubUnit, HideGrillePattern)
        Next
    End Sub

    ''' <summary>
    ''' Applies each filter to the same grille app one after another in the listed order, with none
    ''' skipped.
    ''' </summary>
    Public Sub FilterIBPs(ByVal SourceGA As AGrilleApp)
        FilterWoodExteriorBar(SourceGA)
        FilterInteriorBarProfile(SourceGA)
        FilterBarSize(SourceGA)
        FilterInternalSpacers(SourceGA)
        FilterBarProfile(SourceGA)
        FilterCustomBarProfileInterior(SourceGA)
        FilterBumpOns(SourceGA)
        FilterCustomBarSize(SourceGA)
        FilterBarDepth(SourceGA)
        FilterBarShelf(SourceGA)
    End Sub

End Class 'GrilleAppQuestionFiltering_Grids
