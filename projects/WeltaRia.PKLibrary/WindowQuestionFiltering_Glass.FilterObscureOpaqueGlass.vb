' Decides whether the obscure/opaque glass question is shown for a window, and which of its
' answers are visible. Most back-end answers and product checks are read from the topmost parent
' window, but the glass colour comes from the window passed in. For any colour other than "Art",
' two flags (obscure allowed, opaque allowed) start true and are cleared by glass, spacer, coating
' and performance rules. The flags map to a filter key, and each answer is kept only if the
' attribute lookup for that key returns "True". Later checks can still hide or re-show the whole
' question, a myQ window can have an answer preset, and validation runs last.
Partial Public Class WindowQuestionFiltering_Glass
    Inherits VSAPKLibrary

#Region "Filter Obscure or Opaque Glass Procedure"
    Private Sub FilterObscureOpaqueGlass(ByVal SourceWindow As AWindow, ByRef ObscureOpaqueGlass As Question)
        Dim bIsCGImyQ As Boolean
        Dim bIs4500Fixed As Boolean
        Dim bIsBulkPaint As Boolean
        Dim bIsBulkFasteners As Boolean
        Dim bIsFrameComponent As Boolean
        Dim bIsSashComponent As Boolean
        Dim bIsStops As Boolean
        Dim bIsOperatorCover As Boolean
        Dim bIsGlazingBead As Boolean
        Dim bIsComponentPartsHardwareNoGlass As Boolean
        Dim bIsComponentPartsExtCasing As Boolean
        Dim bIsComponentPartsIntCasing As Boolean
        Dim bIsComponentPartsExtensionJambs As Boolean
        Dim bIsComponentPartsWeatherstrip As Boolean
        Dim bIsComponentPartsOutSaddle As Boolean
        Dim bIsComponentPartsMiscKit As Boolean
        Dim bIsComponentPartsPDLKit As Boolean
        Dim bIsComponentPartsOtherComponent As Boolean
        Dim bIsLatitude As Boolean
        Dim bIsDoubleHung As Boolean
        Dim bIsSingleHung As Boolean
        Dim bIsDoubleHungBay As Boolean
        Dim bIsSingleHungBay As Boolean
        Dim bIsPocketWindow As Boolean
        Dim bIsSingleSlider As Boolean
        Dim bIsNewKDWithNoStainsOrWavyRolled As Boolean
        Dim bIsUserOnDevServer As Boolean
        Dim bIsVinyl As Boolean
        Dim bGUI_IsCustomUnit As Boolean
        Dim bIsOtherShape As Boolean
        Dim bIsSAC As Boolean

        Dim strGlassType As String
        Dim strOtherGlass As String
        Dim strGlassSpacer As String
        Dim strGlassPreserves As String
        Dim strBEUnitType As String
        Dim strBEPanelStyle As String
        Dim strBEPerformance As String
        Dim strBEModel As String
        Dim strBESubUnitType As String
        Dim strBEWindowPanelQty As String
        Dim sngBEGlassPanelQty As Single
        Dim strBEPTACLouver As String
        Dim strGlassSize As String
        Dim strBESashMaterial As String

        ' With no question object there is nothing to filter, so the method leaves before it does
        ' any back-end reads.
        If ObscureOpaqueGlass Is Nothing Then
            Exit Sub
        End If

        ' Get Current BackEnd Answer for the Window Panel Qty Question and source window.

        Dim BeAttribute As String

        ' Unit-level answers live on the outermost window, so the loop climbs ParentWindow links
        ' until it reaches a window without a parent. A window that is already the root is used as
        ' is.
        Dim RootWindow As Window = SourceWindow

        'Finds the root window of current SourceWindow.
        Do Until RootWindow.ParentWindow Is Nothing
            RootWindow = RootWindow.ParentWindow
        Loop

        strGlassType = CSSharedFunctions.GetQuestionCurrentBackEndValue(RootWindow, "Glass", "Glass Type", True, "")
        strOtherGlass = CSSharedFunctions.GetQuestionCurrentBackEndValue(RootWindow, "Glass", "Other Glass", True, "")
        strGlassSpacer = CSSharedFunctions.GetQuestionCurrentBackEndValue(RootWindow, "Glass", "Glass Spacer", True, "")
        strGlassPreserves = CSSharedFunctions.GetQuestionCurrentBackEndValue(RootWindow, "Glass", "Glass Preserve / Neat+ Coating", True, "")
        ' This is the only glass value read from SourceWindow rather than the root. The
        ' colour/type code of the selected sub-window drives the rule selection below.
        BeAttribute = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Type", True, "")
        strBEUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(RootWindow, "Unit", "Unit Type", True, "")
        strBEPanelStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(RootWindow, "Unit", "Panel Style", True, "")
        strBEPerformance = CSSharedFunctions.GetQuestionCurrentBackEndValue(RootWindow, "Performance", "Performance", True, "")
        strBEModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(RootWindow, "Unit", "Model", True, "")
        strBESubUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(RootWindow, "Unit", "Sub Unit Type", True, "")
        strBEWindowPanelQty = CSSharedFunctions.GetQuestionCurrentBackEndValue(RootWindow, "Item Information", "Number of Pieces of Glass Required", True, "")
        ' The piece count is stored as text and converted to a number here. It is only used later:
        ' a custom or other-shape unit whose count is 0 has the question hidden.
        sngBEGlassPanelQty = CommonConstants.Frac2Num(strBEWindowPanelQty)
        strBEPTACLouver = CSSharedFunctions.GetQuestionCurrentBackEndValue(RootWindow, "PTAC", "PTAC Louver", True, "")
        strGlassSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(RootWindow, "Glass", "Glass Size", True, "")
        strBESashMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(RootWindow, "Unit", "Sash Material", True, "")

        bIsNewKDWithNoStainsOrWavyRolled = CSSharedFunctions.CC_IsNewKDoorPanels(SourceWindow)
        bIs4500Fixed = CSSharedFunctions.CC_Is4500Fixed(SourceWindow)
        bIsLatitude = CSSharedFunctions.CC_IsLatitude(RootWindow)
        bIsDoubleHung = CSSharedFunctions.CC_IsDoubleHung(RootWindow)
        bIsSingleHung = CSSharedFunctions.CC_IsSingleHung(RootWindow)
        bIsDoubleHungBay = CSSharedFunctions.CC_IsDoubleHungBay(RootWindow)
        bIsSingleHungBay = CSSharedFunctions.CC_IsSingleHungBay(RootWindow)
        bIsPocketWindow = CSSharedFunctions.CC_IsPocketWindow(RootWindow)
        bIsSingleSlider = CSSharedFunctions.CC_IsSingleSlider(RootWindow)
        bIsUserOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(RootWindow)
        bIsVinyl = CSSharedFunctions.CC_IsVinyl(RootWindow)
        bGUI_IsCustomUnit = CSSharedFunctions.CC_IsCustomUnit(RootWindow)
        bIsOtherShape = CSSharedFunctions.CC_IsOtherShape(RootWindow)
        bIsSAC = CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(RootWindow)
        bIsCGImyQ = CSSharedFunctions.CC_IsCGImyQ(RootWindow)
        bIsComponentPartsHardwareNoGlass = CSSharedFunctions.CC_IsComponentPartsHardwareNoGlass(RootWindow)
        bIsComponentPartsExtCasing = CSSharedFunctions.CC_IsComponentPartsExtCasing(RootWindow)
        bIsComponentPartsIntCasing = CSSharedFunctions.CC_IsComponentPartsIntCasing(RootWindow)
        bIsComponentPartsExtensionJambs = CSSharedFunctions.CC_IsComponentPartsExtensionJambs(RootWindow)
        bIsComponentPartsWeatherstrip = CSSharedFunctions.CC_IsComponentPartsWeatherstrip(RootWindow)
        bIsBulkPaint = CSSharedFunctions.CC_IsBulkPaint(RootWindow)
        bIsBulkFasteners = CSSharedFunctions.CC_IsBulkFastenersAdhesives(RootWindow)
        bIsFrameComponent = CSSharedFunctions.CC_IsComponentPartsFrameComponents(RootWindow)
        bIsSashComponent = CSSharedFunctions.CC_IsComponentPartsSashComponents(RootWindow)
        bIsStops = CSSharedFunctions.CC_IsComponentPartsStops(RootWindow)
        bIsOperatorCover = CSSharedFunctions.CC_IsComponentPartsOperatorCover(RootWindow)
        bIsGlazingBead = CSSharedFunctions.CC_IsComponentPartsGlazingBead(RootWindow)
        bIsComponentPartsPDLKit = CSSharedFunctions.CC_IsComponentPartsPDLKit(RootWindow)
        bIsComponentPartsOtherComponent = CSSharedFunctions.CC_IsComponentPartsOtherComponent(RootWindow)
        bIsComponentPartsMiscKit = CSSharedFunctions.CC_IsComponentPartsMiscKit(RootWindow)
        bIsComponentPartsOutSaddle = CSSharedFunctions.CC_IsComponentPartsSaddle(RootWindow)

        'If the glass type of the source window is not Art

        If BeAttribute <> "Art" Then
            Dim strQnVisibility As String
            Dim bIsObscure As Boolean
            Dim bIsOpaque As Boolean

            'True for all glass type options for this question filtering
            strQnVisibility = ""
            bIsObscure = True
            bIsOpaque = True

            Select Case BeAttribute
                ' Each listed laminated code always loses opaque. It keeps obscure unless the root
                ' glass type contains "Solar" or the other-glass answer contains "LoE".
                Case "Lami36",
                    "Lami36-TE",
                    "Lami37",
                    "Lami37-TE",
                    "Lami46",
                    "Lami46-TE",
                    "Lami60",
                    "Lami61",
                    "Lami62",
                    "Lami63",
                    "Lami64",
                    "Lami65",
                    "Lami66",
                    "Lami67",
                    "Lami69",
                    "Lami70",
                    "Lami71",
                    "Lami72",
                    "Lami73",
                    "Lami74",
                    "Lami80",
                    "Lami80-TE",
                    "Lami81",
                    "Lami81-TE",
                    "Lami84",
                    "Lami85",
                    "Lami85-TE"
                    'if user is obscure, cannot use tempered opaque
                    bIsOpaque = False
                    'if solar or loE is selected, cannot use obscure
                    If strGlassType.Contains("Solar") or strOtherGlass.Contains("LoE") Then
                        bIsObscure = False
                    End If

                Case Else
                    ' Outside the laminated codes, a "Therma Plus" glass type or a unit that
                    ' passes the CC_Is118ThickDBL check allows neither option.
                    If strGlassType.Contains("Therma Plus") or CSSharedFunctions.CC_Is118ThickDBL(RootWindow) Then
                        bIsObscure = False
                        bIsOpaque = False
                    End If
                    ' An empty preserve answer counts the same as the explicit "No Preserve or
                    ' Neat+ Coating" answer. Any other coating value removes both options.
                    If strGlassPreserves <> "No Preserve or Neat+ Coating" And strGlassPreserves <> ""
                        bIsObscure = False
                        bIsOpaque = False
                    End If
                    If strGlassType.Contains("Solar") or strOtherGlass.Contains("LoE") Then

                        'if solar or loE is selected, cannot use obscure with any color except clear, and cannot use opaque
                        bIsOpaque = False
                        If BeAttribute <> "Clear"
                            bIsObscure = False
                        End If
                    End If
                    If strGlassType = "Single Glazed" Then

                        'if single glassed, cannot use obscure with any color except clear, and cannot use opaque
                        bIsOpaque = False
                        If BeAttribute <> "Clear"
                            bIsObscure = False
                        End If
                    End If
                    ' VB And binds tighter than Or, so this reads ((spacer not Mill Finish and not
                    ' Black) or colour not Clear) and not single glazed. Example: Clear glass with
                    ' a "Black" spacer, double glazed, keeps opaque. A tinted colour loses it.
                    If (strGlassSpacer <> "Mill Finish" and strGlassSpacer <> "Black" Or BeAttribute <> "Clear") and strGlassType <> "Single Glazed"
                        'if spacer is NOT mill finish or black or glass is NOT clear, and not single glazed, cannot use opaque
                        bIsOpaque = False

                    Else If strGlassType = "Single Glazed" and BeAttribute = "Clear"
                        'if single glazed and clear, opaque is allowed
                        bIsOpaque = True
                    End If


                    ' This runs after the spacer branch, so an impact or hurricane performance
                    ' value clears both flags whatever the earlier checks decided.
                    If strBEPerformance.Contains("Impact Missile") Or strBEPerformance.Contains("Hurricane Zone") Then
                        bIsObscure = False
                        bIsOpaque = False
                    End If

            End Select

            ' Worked keys: Clear, Mill Finish spacer, double glazed, no coating or Solar gives
            ' both flags true, so "ObOp4". A tinted non-laminated colour gives "ObOp2". A
            ' laminated code with Solar gives "ObOp1".
            If Not RootWindow.SeriesName.Contains("Advantage") Then
                ' Build the string corresponding to the appropriate filter on the back-end
                If Not bIsObscure And Not bIsOpaque Then
                    strQnVisibility = "ObOp1"
                Else If Not bIsOpaque
                    strQnVisibility = "ObOp2"
                Else If Not bIsObscure
                    strQnVisibility = "ObOp3"
                Else
                    strQnVisibility = "ObOp4"
                End If

                ' On Latitude units with single glazing, the computed key is replaced by "None",
                ' which is passed to the lookup as is.
                If bIsLatitude and strGlassType = "Single Glazed" Then
                    strQnVisibility = "None"
                End If
            End If

            ' Show the Question
            ObscureOpaqueGlass.Visible = True
            ' Every answer is hidden first, so only answers the lookup approves end up visible. An
            ' answer is never left visible from a previous pass.
            ObscureOpaqueGlass.HideAllAnswers()

            ' Screen all the answers to find the ones allowed by the filter
            If strQnVisibility <> ""
                For Each ObscureOpaqueGlassAns As Answer In ObscureOpaqueGlass.Answers
                    ' Each answer's back-end name is looked up in table "98" under the chosen key,
                    ' with "-" as the fallback argument. Only an exact "True" result makes the
                    ' answer visible.
                    Dim ObscureOpaqueGlassBEAttrib As String = CommonConstants.PK_LookupAttribute(SourceWindow, "98", strQnVisibility, ObscureOpaqueGlassAns.BackendName, "-")
                    If ObscureOpaqueGlassBEAttrib = "True" Then
                        ObscureOpaqueGlassAns.Visible = True
                    End If
                Next
            End If

        End If

        ' For any of these component-part or bulk product types, every answer is hidden, even
        ' after filtering above. The question itself stays visible unless the next check hides it.
        If bIsComponentPartsHardwareNoGlass or bIsComponentPartsExtCasing or _
           bIsComponentPartsIntCasing or bIsComponentPartsExtensionJambs or _
           bIsBulkFasteners or bIsBulkPaint or bIsFrameComponent or bIsSashComponent or _
           bIsComponentPartsWeatherstrip or bIsOperatorCover or bIsGlazingBead or _
           bIsComponentPartsPDLKit or bIsComponentPartsOtherComponent or _
           bIsComponentPartsMiscKit or bIsStops or bIsComponentPartsOutSaddle
            ObscureOpaqueGlass.HideAllAnswers()
        End If

        ' Don't show question if Glass Type contains "No Glass", Unit Type is "Grille Only", "Frame Only", "Screen Only", "Astragal Only",
        ' "Stationary Astragal Only", "Head / Sill Track Only", "Combination Only", "Jambliner Only" without balances, or custom unit

        If strGlassType.Contains("No Glass") or strBEUnitType = "Grille Only" or _
           strBEUnitType = "Frame Only" And Not (bIsDoubleHung or bIsSingleHung or bIsDoubleHungBay or bIsSingleHungBay or bIsPocketWindow) Or _
           strBEUnitType = "Screen Only" or strBEUnitType = "Astragal Only" Or strBEUnitType = "Stationary Astragal Only" Or _
           strBEUnitType = "Head / Sill Track Only" Or strBEUnitType = "Combination Only" or _
           strBEUnitType = "Jambliner Only" And (strBESubUnitType = "All w/o Balances" Or strBESubUnitType = "Left w/o Balances" Or strBESubUnitType = "Right w/o Balances") Or _
           (RootWindow.SeriesName.Contains("Advantage") and (strBEModel = "Flush" or strBEModel = "Rustic" or strBEModel = "Basic")) Or _
           (bIs4500Fixed and strBEPTACLouver.Contains("Blank-Off")) Or (bGUI_IsCustomUnit or bIsOtherShape) And (sngBEGlassPanelQty = 0) Or _
           (BeAttribute = "Custom") Then

            ObscureOpaqueGlass.Visible = False
        End If

        ' This runs after the hide check, so on a dev server a vinyl "Frame Only" hung, bay or
        ' single-slider unit gets the question shown again. Single sliders are not in the
        ' hung/pocket exclusion above.
        If bIsUserOnDevServer and bIsVinyl and strBEUnitType = "Frame Only" And _
           (bIsDoubleHung or bIsSingleHung or bIsSingleSlider or bIsDoubleHungBay)
            ObscureOpaqueGlass.Visible = True
        End If

        ' This check comes after the dev-server re-show, so a fiberglass-sash unit matching it
        ' stays hidden. The unit must be a new-door-panel or myQ window that lacks "Milenix Glass"
        ' in the size and is not the custom glass panel style.
        If strBESashMaterial = "Fiberglass" and (bIsNewKDWithNoStainsOrWavyRolled or bIsCGImyQ) and _
            strGlassSize.Contains("Milenix Glass") = False and _
            strBEPanelStyle <> "Custom Panel Style w/ Glass"
            ObscureOpaqueGlass.Visible = False
        End If
        ' If this question exists
        ' and the window is a CGI myQ window
        If Not ObscureOpaqueGlass Is Nothing Then
            ' The myQ check here uses SourceWindow, while the earlier myQ flag was taken from the
            ' root window.
            If CSSharedFunctions.CC_IsCGImyQ(SourceWindow) Then
                Dim myQPetAttr As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "myQ Pet Portal", "Glass", True, "")
                ' The pet-portal glass answer decides the preset. When it contains "Obscure", the
                ' current answer is forced and marked as set by filtering, regardless of the
                ' visibility set above.
                If myQPetAttr.Contains("Obscure") Then
                    ' Set the Glass option to "Pattern (Obscure)"
                    ObscureOpaqueGlass.SetCurrentAnswer("Pattern (Obscure)")
                    ObscureOpaqueGlass.AnsweredBy = AnsweredBy.Filtering
                End If
            End If
        End If

        ' Validation runs only after every visibility change and the optional preset, so it sees
        ' the question's final state.
        ValidateCurrentQuestion(ObscureOpaqueGlass, SourceWindow)

    End Sub
#End Region


End Class
