' Computes a suggested answer for a species, finish, color, hardware or astragal question on a
' window from that window's other current answers, and hands it to the dynamic-defaulting setter.
' ValidateCurrentQuestion first runs the shared answer validation and standard filtering on the
' question. Then, when a source window is given and DynamicDefaulting_IsAnsweredByValid passes, it
' branches on the question's BackendName. Each branch is gated by
' DynamicDefaulting_IsDynamicDefaultingAllowed with an integer ID, reads sibling answers through
' GetQuestionCurrentBackEndValue and classifies the window with CC_ predicates, building one
' string. Many branches copy other questions' stored answers, so the result depends on what those
' questions already hold when this runs.
#Region "Imports statements"

Imports WeltaRia
Imports WeltaRia.VSACommon
Imports WeltaRia.Windows
Imports WeltaRia.PKLibrary.SharedLibrary


#End Region

Partial Public Class WindowQuestionFiltering_Species_Finish_Color
    Inherits VSAPKLibrary

#Region "  Q&A Subs  "

    ''' <summary>
    ''' Takes the question ByRef plus an optional window. Without a window, only the shared
    ''' validation and filtering steps run and no dynamic default is computed. A null question
    ''' returns at once, so none of the helpers below ever receive Nothing.
    ''' </summary>
    Private Sub ValidateCurrentQuestion(ByRef oQ As WeltaRia.Question, Optional ByVal SourceWindow As Window = Nothing)
        If (oQ Is Nothing) Then Exit Sub

        ' Validation runs before filtering and both run before any defaulting, so the rules below
        ' see the question as those two helpers left it. IsNomenclatureBrand is evaluated on this
        ' form instance and passed as the second argument.
        QnAHelpers.ValidateCurrentAnswerShared(oQ, IsNomenclatureBrand(Me))
        ' Filtering is applied on every call with a question, including calls with no
        ' SourceWindow, so a caller that only validates still gets a filtered question.
        QnAHelpers.ApplyStandardFiltering(oQ)

        'DynamicDefaulting SourceWindow validation -
        If SourceWindow IsNot Nothing AndAlso DynamicDefaulting_IsAnsweredByValid(oQ, SourceWindow) Then
            ' Every branch starts from this empty string, which is why the many "If
            ' strDefaultAnswer = "" Then" chains act as first-non-empty pickers: the first source
            ' answer with a value wins and later ones are ignored. Only one BackendName branch
            ' runs per call because they form a single ElseIf chain.
            Dim strDefaultAnswer As String = "" 'Initialize the default answer to nothing.

            '<ORDER_ENTRY Specific Code>
            If oQ.BackendName = "Exterior Color" Then 'Exterior  Color 
                ' The Exterior Color branch tries gate ID 159 first; the ID 125 rules further down
                ' run only when this gate refuses. A series name missing from the Select below
                ' leaves the default empty.
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 159) Then '159
                    Select Case SourceWindow.SeriesName
                        Case "Latitude Series", "Windquest Series"
                            ' Latitude, Windquest and Classic all default to White; they sit in
                            ' separate Case clauses but give the same value.
                            strDefaultAnswer = "White"

                        Case "Classic Series"
                            strDefaultAnswer = "White"

                        Case "Ultra Series", "VistaLuxe Collection"
                            strDefaultAnswer = "Ultra Pure White"
                            ' Ultra Series and VistaLuxe Collection start from Ultra Pure White
                            ' and switch to Cloud when any of the four CC_IsFSC checks holds. Or
                            ' evaluates all four calls even after one is true, so each predicate
                            ' runs every time.
                            If CC_IsFSCExteriorDoor(SourceWindow) Or CC_IsFSCSlidingDoor(SourceWindow) Or CC_IsFSCSwingingDoorTransom(SourceWindow) Or CC_IsFSCSlidingDoorTransom(SourceWindow) Then
                                strDefaultAnswer = "Cloud"
                            End If

                        Case "Heritage Series"
                            ' Heritage Series gets a default only when the window's Exterior
                            ' Finish Type is K-Kron2; any other finish, including none, leaves
                            ' Exterior Color empty.
                            Dim strSash As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Finish Type")

                            If strSash = "K-Kron2" Then
                                strDefaultAnswer = "White"
                            End If
                        Case "Vivante Windows and Doors"
                            ' Vivante gets Natural Mahogany with no finish check, unlike Heritage.
                            strDefaultAnswer = "Natural Mahogany"
                        Case "Parts"
                            ' For Parts the default depends on the component parts panel insert
                            ' material: Metal Exterior/Wood Interior gives Ultra Pure White, Wood
                            ' Exterior/Interior repeats the Heritage K-Kron2 rule, and any other
                            ' material, or a part that is not a stand-alone panel insert, leaves
                            ' it empty.
                            If CC_IsStandAloneComponentPartsPanelInsert(SourceWindow) Then
                                Dim strCPInsert As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Panel Insert Material")
                                If strCPInsert = "Metal Exterior/Wood Interior" Then
                                    strDefaultAnswer = "Ultra Pure White"
                                ElseIf strCPInsert = "Wood Exterior/Interior" Then
                                    Dim strSash As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Finish Type")
                                    If strSash = "K-Kron2" Then
                                        strDefaultAnswer = "White"
                                    End If
                                End If
                            End If
                    End Select
                ElseIf DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 125) Then '125
                    ' Vinyl units under ID 125 take the exterior color from the Hardware Color
                    ' answers across the whole window group. The first non-empty hardware color
                    ' found becomes the candidate, and any later non-empty value that differs
                    ' marks the group as mixed.
                    If CC_IsVinyl(SourceWindow) Then
                        Dim blnAllSame As Boolean = True
                        ' Without a parent window set the loop is skipped, blnAllSame stays True
                        ' and the default remains empty.
                        If SourceWindow.ParentWindowset IsNot Nothing Then
                            Dim oWindowGroup As WindowGroup = CType(SourceWindow.ParentWindowset.ParentWindowGroup, WindowGroup)
                            If oWindowGroup IsNot Nothing Then
                                ' Walks every window of every window set in the group,
                                ' SourceWindow included. Empty hardware colors are ignored by both
                                ' tests below, so windows with no Hardware Color answer neither
                                ' set nor contradict the candidate.
                                For Each oWindowset As Windowset In SourceWindow.ParentWindowset.ParentWindowGroup.WindowSets
                                    For Each oWindow As Window In oWindowset.Windows
                                        Dim strHardwareColor As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hardware Color")
                                        ' This comparison runs before the assignment below, so the
                                        ' first non-empty value is not compared against itself;
                                        ' from the next window on it is compared with the
                                        ' candidate. Example: White, empty, White keeps White;
                                        ' White then Clay (Rustic) sets blnAllSame to False.
                                        If strHardwareColor <> "" And strDefaultAnswer <> "" AndAlso strHardwareColor <> strDefaultAnswer Then
                                            blnAllSame = False
                                        End If
                                        If strHardwareColor <> "" And strDefaultAnswer = "" Then
                                            strDefaultAnswer = strHardwareColor
                                        End If
                                    Next
                                Next
                            End If
                        End If
                        ' A mixed group clears the candidate. No Exterior Color default is then
                        ' set, instead of one window's hardware color being picked.
                        If Not blnAllSame Then
                            strDefaultAnswer = ""
                        End If
                    ElseIf SourceWindow.SeriesName = "Classic Series" Then
                        ' Non-vinyl units under ID 125 reuse most of the series mapping from the
                        ' 159 gate, with these differences: Ultra and VistaLuxe never switch to
                        ' Cloud, Vivante shares the Heritage K-Kron2 rule instead of getting
                        ' Natural Mahogany, and Latitude, Windquest and Parts have no case, so
                        ' they stay empty.
                        strDefaultAnswer = "White"
                    ElseIf SourceWindow.SeriesName = "Ultra Series" Or SourceWindow.SeriesName = "VistaLuxe Collection" Then
                        strDefaultAnswer = "Ultra Pure White"
                    ElseIf SourceWindow.SeriesName = "Heritage Series" Or SourceWindow.SeriesName = "Vivante Windows and Doors" Then
                        Dim strSash As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Finish Type")
                        If strSash = "K-Kron2" Then
                            strDefaultAnswer = "White"
                        End If
                    End If
                End If

            ElseIf oQ.BackendName = "Hardware Color" Then 'Hardware Color
                ' Hardware Color tries its gates in the order 1021, 493, 159, 125. Only the first
                ' allowed gate is evaluated. If 1021 is allowed, the 493 rules are skipped even
                ' when they would give a different answer.
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 1021) Then '1021
                    ' Vinyl units derive the hardware color from the Species-Finish-Color answers
                    ' read below. Non-vinyl units derive it from operation type and door hardware
                    ' in the Else part.
                    If CC_IsVinyl(SourceWindow) Then
                        Dim SashColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color")
                        Dim SashCoatingColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating Color")
                        Dim SashCoatingSashColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating Sash Color")
                        Dim FrameColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Color")
                        ' VB gives Or and OrElse the same precedence, so the whole condition is
                        ' one left-to-right disjunction. It is true when any listed operation
                        ' check holds or the product configuration is Stack or Combination.
                        If CC_IsDoubleHung(SourceWindow) _
                        OrElse CC_IsSingleHung(SourceWindow) _
                        OrElse CC_IsDoubleSlider(SourceWindow) _
                        OrElse CC_IsSingleSlider(SourceWindow) _
                        OrElse CC_IsTripleSlider(SourceWindow) _
                        OrElse CC_IsPictureSlider(SourceWindow) _
                        OrElse CC_IsCasement(SourceWindow) _
                        OrElse CC_IsAwning(SourceWindow) _
                        OrElse CC_IsBasement(SourceWindow) _
                        OrElse SourceWindow.ProductConfiguration = ProductConfigurations.Stack _
                        Or SourceWindow.ProductConfiguration = ProductConfigurations.Combination Then
                            ' For hung, slider, picture slider, casement, awning, basement and
                            ' stacked or combination units, a White Ash Laminate interior gives
                            ' White and any other interior color gives Clay (Rustic). With no
                            ' interior color, the hardware copies the exterior color, or falls
                            ' back to White when that is empty too.
                            If FrameColor = "White Ash Laminate" Then
                                strDefaultAnswer = "White"
                            ElseIf FrameColor <> "" Then
                                strDefaultAnswer = "Clay (Rustic)"
                            Else
                                If SashColor <> "" Then
                                    strDefaultAnswer = SashColor
                                Else
                                    strDefaultAnswer = "White"
                                End If
                            End If
                        ElseIf CC_IsSlidingDoor(SourceWindow) Then
                            ' And binds tighter than Or here, so this reads as: (coating sash
                            ' color set and not None) or a coating color is set or an interior
                            ' color is set. Example: coating sash None, coating color empty,
                            ' interior Tan gives Bright Brass; all three empty copies the exterior
                            ' color.
                            If SashCoatingSashColor <> "" And SashCoatingSashColor <> "None" Or SashCoatingColor <> "" Or FrameColor <> "" Then
                                strDefaultAnswer = "Bright Brass"
                            Else
                                If SashColor <> "" Then
                                    strDefaultAnswer = SashColor
                                Else
                                    strDefaultAnswer = "White"
                                End If
                            End If
                        ElseIf CC_IsExteriorDoor(SourceWindow) Then
                            ' Vinyl exterior doors get Bright Brass - PVD. Vinyl units matching
                            ' none of the three groups fall through with an empty default.
                            strDefaultAnswer = "Bright Brass - PVD"
                        End If
                        ' This is the last step for vinyl units. An empty result, a value with no
                        ' entry in oQ.Answers, or an entry that is hidden all become White. OrElse
                        ' stops at the first true test, so the Answers lookup is skipped for an
                        ' empty value and Visible is read only for an entry that exists. Example:
                        ' a copied exterior color with no visible matching answer ends as White.
                        If strDefaultAnswer = "" OrElse oQ.Answers(strDefaultAnswer) Is Nothing OrElse Not (oQ.Answers(strDefaultAnswer).Visible) Then
                            strDefaultAnswer = "White"
                        End If
                    Else
                        ' Door Hardware is read only for the sliding-door test below.
                        ' String.Contains is case-sensitive, so only values containing exactly
                        ' "Multi-Point Lock" qualify.
                        Dim strDoorHW As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware")
                        ' The checks run in order: exterior doors, folding units, pivot doors
                        ' other than VistaLuxe AL, and sliding doors with a multi-point lock all
                        ' get Bright Brass - PVD first. Multi-slide, lift-and-slide and general
                        ' door or inswing casement tests come next. Anything unmatched gets Clay
                        ' (Rustic).
                        If CC_IsExteriorDoor(SourceWindow) _
                        Or CC_IsFoldingDoorOrWindow(SourceWindow) _
                        Or (CC_IsPivotDoor(SourceWindow) And Not CC_IsVistaLuxeAL(SourceWindow)) _
                        Or (CC_IsSlidingDoor(SourceWindow) And strDoorHW.Contains("Multi-Point Lock")) Then
                            strDefaultAnswer = "Bright Brass - PVD"
                        ElseIf CC_IsMultiSlide(SourceWindow) Then
                            ' Multi-slide doors key off Door Handle Type. A handle that matches
                            ' none of the three tests leaves the default empty at this point,
                            ' though the override blocks below may still set it.
                            Dim strDoorHandle As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Handle Type")
                            If strDoorHandle = "Flush w/o Keyed Cylinder" Then
                                strDefaultAnswer = "Bright Gold"
                            ElseIf strDoorHandle = "Flush w/ Keyed Cylinder" Then
                                strDefaultAnswer = "Bright Brass"
                            ElseIf strDoorHandle.Contains("Lever") Then
                                strDefaultAnswer = "Bright Brass - PVD"
                            End If
                        ElseIf CC_IsLiftandSlide(SourceWindow) And Not CC_IsVistaLuxeAL(SourceWindow) Then
                            ' Lift-and-slide units other than VistaLuxe AL get Rustic Umber; the
                            ' ID 493 copy of these rules has no such case.
                            strDefaultAnswer = "Rustic Umber"
                        ElseIf CC_IsDoor(SourceWindow) _
                        Or CC_IsInswingCasement(SourceWindow) _
                        Or CC_IsInswingFrenchCasement(SourceWindow) Then
                            strDefaultAnswer = "Bright Brass"
                        Else
                            strDefaultAnswer = "Clay (Rustic)"
                        End If
                    End If
                    ' From here on the blocks are independent If statements, not ElseIf. Each
                    ' applicable block overwrites what came before, in this order: 4500 tilt-slide
                    ' or exterior door, VistaLuxe, the Old World Classic model, 4500 sliding door,
                    ' then Forgent. That order decides which rule wins when several apply.
                    If CC_Is4500(SourceWindow) And (CC_IsTiltSlideDoor(SourceWindow) Or CC_IsExteriorDoor(SourceWindow)) Then
                        Dim strSC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color")
                        Dim strSFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Feature Color")
                        ' Exterior Color sets a base value: White for White, Med Bronze for Sand
                        ' and Beige. The Exterior Feature Color select then replaces it for Bronze
                        ' or Silver; other values leave the earlier result. Example: Exterior
                        ' White with Feature Silver ends as Silver.
                        Select Case strSC
                            Case "White"
                                strDefaultAnswer = "White"
                            Case "Sand", "Beige"
                                strDefaultAnswer = "Med Bronze"
                        End Select
                        Select Case strSFC
                            Case "Bronze"
                                strDefaultAnswer = "Med Bronze"
                            Case "Silver"
                                strDefaultAnswer = "Silver"
                        End Select
                    End If
                    ' Runs after the 4500 rules, so a VistaLuxe unit gets Matte Black whatever was
                    ' chosen above, unless a later block overrides it.
                    If CC_IsVistaLuxe(SourceWindow) Then
                        strDefaultAnswer = "Matte Black"
                    End If
                    ' The Unit Model is compared for exact equality, so only the value Old World
                    ' Classic forces Bright Brass here.
                    If GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model") = "Old World Classic" Then
                        strDefaultAnswer = "Bright Brass"
                    End If
                    ' For 4500 sliding doors the color comes from Base Color when set, else from
                    ' Exterior Color. The interior film checks then override, with Bronze tested
                    ' last so it beats Midnight when the frame and sash films differ. Example:
                    ' Base empty, Exterior Sand, frame film Midnight gives Clay (Rustic), then
                    ' Matte Black.
                    If CC_Is4500(SourceWindow) And CC_IsSlidingDoor(SourceWindow) Then
                        Dim strBC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Base Color")
                        Dim strSC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color")
                        Dim strIFFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Film Frame Color")
                        Dim strIFSC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Film Sash Color")
                        Dim strCL As String = ""
                        If strBC <> "" Then
                            strCL = strBC
                        ElseIf strSC <> "" Then
                            strCL = strSC
                        End If
                        Select Case strCL
                            Case "Cloud", "White"
                                strDefaultAnswer = "White"
                            Case "Sahara", "Beige", "Sand"
                                strDefaultAnswer = "Clay (Rustic)"
                        End Select
                        If strIFFC = "Midnight" Or strIFSC = "Midnight" Then
                            strDefaultAnswer = "Matte Black"
                        End If
                        If strIFFC = "Bronze" Or strIFSC = "Bronze" Then
                            strDefaultAnswer = "Clay (Rustic)"
                        End If
                    End If

                    ' The Forgent rules run last under this gate and may replace any earlier
                    ' result. Base Color Cloud gives White. Sahara gives Matte Black when Window
                    ' Hardware contains Ashlar and Clay (Rustic) otherwise. Any other Base Color
                    ' keeps the earlier value.
                    If CC_IsForgent(SourceWindow) Then
                        Dim strBC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Base Color")
                        Dim strM As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
                        Dim strIFFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Film Frame Color")
                        Dim strIFSC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Film Sash Color")
                        Dim strIFF As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Finish")
                        Dim strIC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Color")
                        Dim strHard As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Hardware")
                        Select Case strBC
                            Case "Cloud"
                                strDefaultAnswer = "White"
                            Case "Sahara"
                                If strHard.Contains("Ashlar") Then
                                    strDefaultAnswer = "Matte Black"
                                Else
                                    strDefaultAnswer = "Clay (Rustic)"
                                End If
                        End Select
                        ' Glastra/Wood models replace the base-color result. They get White only
                        ' for Interior Paint on a White interior, otherwise the same Ashlar test.
                        ' The film checks after this still override.
                        If strM.Contains("Glastra/Wood") Then
                            If strIFF = "Interior Paint" And strIC = "White" Then
                                strDefaultAnswer = "White"
                            Else
                                If strHard.Contains("Ashlar") Then
                                    strDefaultAnswer = "Matte Black"
                                Else
                                    strDefaultAnswer = "Clay (Rustic)"
                                End If
                            End If
                        End If
                        If strIFFC = "Midnight" Or strIFSC = "Midnight" Then
                            strDefaultAnswer = "Matte Black"
                        End If
                        ' A Bronze interior film repeats the Ashlar test. Because it is checked
                        ' after Midnight, it wins when the two films hold Midnight and Bronze.
                        If strIFFC = "Bronze" Or strIFSC = "Bronze" Then
                            If strHard.Contains("Ashlar") Then
                                strDefaultAnswer = "Matte Black"
                            Else
                                strDefaultAnswer = "Clay (Rustic)"
                            End If
                        End If
                    End If
                ElseIf DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 493) Then '493
                    ' Under ID 493 the vinyl rules and most overrides repeat the 1021 gate, with
                    ' three differences. There is no lift-and-slide case, Forgent Glastra/Wood
                    ' always gives Clay (Rustic), and a Bronze interior film always gives Clay
                    ' (Rustic) without the Ashlar test. The two gates are separate copies, so an
                    ' edit to one does not reach the other.
                    If CC_IsVinyl(SourceWindow) Then
                        Dim SashColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color")
                        Dim SashCoatingColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating Color")
                        Dim SashCoatingSashColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating Sash Color")
                        Dim FrameColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Color")
                        If CC_IsDoubleHung(SourceWindow) _
                        OrElse CC_IsSingleHung(SourceWindow) _
                        OrElse CC_IsDoubleSlider(SourceWindow) _
                        OrElse CC_IsSingleSlider(SourceWindow) _
                        OrElse CC_IsTripleSlider(SourceWindow) _
                        OrElse CC_IsPictureSlider(SourceWindow) _
                        OrElse CC_IsCasement(SourceWindow) _
                        OrElse CC_IsAwning(SourceWindow) _
                        OrElse CC_IsBasement(SourceWindow) _
                        OrElse SourceWindow.ProductConfiguration = ProductConfigurations.Stack _
                        Or SourceWindow.ProductConfiguration = ProductConfigurations.Combination Then
                            If FrameColor = "White Ash Laminate" Then
                                strDefaultAnswer = "White"
                            ElseIf FrameColor <> "" Then
                                strDefaultAnswer = "Clay (Rustic)"
                            Else
                                If SashColor <> "" Then
                                    strDefaultAnswer = SashColor
                                Else
                                    strDefaultAnswer = "White"
                                End If
                            End If
                        ElseIf CC_IsSlidingDoor(SourceWindow) Then
                            If SashCoatingSashColor <> "" And SashCoatingSashColor <> "None" Or SashCoatingColor <> "" Or FrameColor <> "" Then
                                strDefaultAnswer = "Bright Brass"
                            Else
                                If SashColor <> "" Then
                                    strDefaultAnswer = SashColor
                                Else
                                    strDefaultAnswer = "White"
                                End If
                            End If
                        ElseIf CC_IsExteriorDoor(SourceWindow) Then
                            strDefaultAnswer = "Bright Brass - PVD"
                        End If
                        ' Same fallback as under gate 1021: empty, missing or hidden answers for
                        ' vinyl units become White.
                        If strDefaultAnswer = "" OrElse oQ.Answers(strDefaultAnswer) Is Nothing OrElse Not (oQ.Answers(strDefaultAnswer).Visible) Then
                            strDefaultAnswer = "White"
                        End If
                    Else
                        Dim strDoorHW As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware")
                        If CC_IsExteriorDoor(SourceWindow) _
                        Or CC_IsFoldingDoorOrWindow(SourceWindow) _
                        Or (CC_IsPivotDoor(SourceWindow) And Not CC_IsVistaLuxeAL(SourceWindow)) _
                        Or (CC_IsSlidingDoor(SourceWindow) And strDoorHW.Contains("Multi-Point Lock")) Then
                            strDefaultAnswer = "Bright Brass - PVD"
                        ElseIf CC_IsMultiSlide(SourceWindow) Then
                            Dim strDoorHandle As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Handle Type")
                            If strDoorHandle = "Flush w/o Keyed Cylinder" Then
                                strDefaultAnswer = "Bright Gold"
                            ElseIf strDoorHandle = "Flush w/ Keyed Cylinder" Then
                                strDefaultAnswer = "Bright Brass"
                            ElseIf strDoorHandle.Contains("Lever") Then
                                strDefaultAnswer = "Bright Brass - PVD"
                            End If
                        ElseIf CC_IsDoor(SourceWindow) _
                        Or CC_IsInswingCasement(SourceWindow) _
                        Or CC_IsInswingFrenchCasement(SourceWindow) Then
                            strDefaultAnswer = "Bright Brass"
                        Else
                            strDefaultAnswer = "Clay (Rustic)"
                        End If
                    End If
                    If CC_Is4500(SourceWindow) And (CC_IsTiltSlideDoor(SourceWindow) Or CC_IsExteriorDoor(SourceWindow)) Then
                        Dim strSC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color")
                        Dim strSFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Feature Color")
                        Select Case strSC
                            Case "White"
                                strDefaultAnswer = "White"
                            Case "Sand", "Beige"
                                strDefaultAnswer = "Med Bronze"
                        End Select
                        Select Case strSFC
                            Case "Bronze"
                                strDefaultAnswer = "Med Bronze"
                            Case "Silver"
                                strDefaultAnswer = "Silver"
                        End Select
                    End If

                    ' As under gate 1021, VistaLuxe forces Matte Black, then Old World Classic and
                    ' the 4500 sliding door and Forgent blocks may still override it.
                    If CC_IsVistaLuxe(SourceWindow) Then
                        strDefaultAnswer = "Matte Black"
                    End If

                    If GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model") = "Old World Classic" Then
                        strDefaultAnswer = "Bright Brass"
                    End If

                    If CC_Is4500(SourceWindow) And CC_IsSlidingDoor(SourceWindow) Then
                        Dim strBC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Base Color")
                        Dim strSC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color")
                        Dim strIFFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Film Frame Color")
                        Dim strIFSC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Film Sash Color")
                        Dim strCL As String = ""
                        If strBC <> "" Then
                            strCL = strBC
                        ElseIf strSC <> "" Then
                            strCL = strSC
                        End If
                        Select Case strCL
                            Case "Cloud", "White"
                                strDefaultAnswer = "White"
                            Case "Sahara", "Beige", "Sand"
                                strDefaultAnswer = "Clay (Rustic)"
                        End Select
                        If strIFFC = "Midnight" Or strIFSC = "Midnight" Then
                            strDefaultAnswer = "Matte Black"
                        End If
                        If strIFFC = "Bronze" Or strIFSC = "Bronze" Then
                            strDefaultAnswer = "Clay (Rustic)"
                        End If
                    End If

                    ' Unlike the 1021 gate, this Forgent block reads no interior finish or
                    ' interior color. Glastra/Wood models get Clay (Rustic) outright, before the
                    ' film overrides.
                    If CC_IsForgent(SourceWindow) Then
                        Dim strBC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Base Color")
                        Dim strM As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
                        Dim strIFFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Film Frame Color")
                        Dim strIFSC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Film Sash Color")
                        Dim strHard As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Hardware")
                        Select Case strBC
                            Case "Cloud"
                                strDefaultAnswer = "White"
                            Case "Sahara"
                                If strHard.Contains("Ashlar") Then
                                    strDefaultAnswer = "Matte Black"
                                Else
                                    strDefaultAnswer = "Clay (Rustic)"
                                End If
                        End Select
                        If strM.Contains("Glastra/Wood") Then
                            strDefaultAnswer = "Clay (Rustic)"
                        End If
                        If strIFFC = "Midnight" Or strIFSC = "Midnight" Then
                            strDefaultAnswer = "Matte Black"
                        End If
                        If strIFFC = "Bronze" Or strIFSC = "Bronze" Then
                            strDefaultAnswer = "Clay (Rustic)"
                        End If
                    End If
                ElseIf DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 159) Then '159
                ElseIf DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 125) Then '125
                    ' Reached only when gates 1021, 493 and 159 are all refused. Vinyl units read
                    ' Exterior Coating as a Yes flag instead of coating colors, the basement check
                    ' is absent, and there is no White fallback, so an empty exterior color leaves
                    ' the default empty. Non-vinyl doors and inswing casements get Bright Brass,
                    ' and everything else gets Clay (Rustic).
                    If CC_IsVinyl(SourceWindow) Then
                        Dim SashColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color")
                        Dim SashCoating As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating")
                        Dim FrameColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Color")
                        If CC_IsDoubleHung(SourceWindow) _
                        OrElse CC_IsSingleHung(SourceWindow) _
                        OrElse CC_IsDoubleSlider(SourceWindow) _
                        OrElse CC_IsSingleSlider(SourceWindow) _
                        OrElse CC_IsTripleSlider(SourceWindow) _
                        OrElse CC_IsPictureSlider(SourceWindow) _
                        OrElse CC_IsCasement(SourceWindow) _
                        OrElse CC_IsAwning(SourceWindow) _
                        OrElse SourceWindow.ProductConfiguration = ProductConfigurations.Stack _
                        Or SourceWindow.ProductConfiguration = ProductConfigurations.Combination Then
                            strDefaultAnswer = SashColor
                        ElseIf CC_IsSlidingDoor(SourceWindow) Then
                            If SashCoating = "Yes" Or FrameColor <> "" Then
                                strDefaultAnswer = "Bright Brass"
                            Else
                                strDefaultAnswer = SashColor
                            End If
                        ElseIf CC_IsExteriorDoor(SourceWindow) Then
                            strDefaultAnswer = "Bright Brass"
                        End If
                    ElseIf CC_IsDoor(SourceWindow) Or CC_IsInswingCasement(SourceWindow) Or CC_IsInswingFrenchCasement(SourceWindow) Then
                        strDefaultAnswer = "Bright Brass"
                    Else
                        strDefaultAnswer = "Clay (Rustic)"
                    End If
                End If

            ElseIf oQ.BackendName = "Handle Color" Then 'Handle Color
                ' Ultra tilt-turn units get Rustic Umber. 4500 tilt-turn units go through the
                ' block below, which overwrites this if both checks ever hold.
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                    If CC_IsTiltTurn(SourceWindow) And CC_IsUltra(SourceWindow) Then
                        strDefaultAnswer = "Rustic Umber"
                    End If
                    If CC_Is4500(SourceWindow) And CC_IsTiltTurn(SourceWindow) Then
                        Dim strSC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color")
                        Dim strUT As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
                        Dim strFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Color")
                        Select Case strSC
                            Case "White"
                                strDefaultAnswer = "White"
                            Case "Sand", "Beige"
                                strDefaultAnswer = "Med Bronze"
                        End Select
                        ' Interior Color outranks Exterior Color. Any non-empty interior value
                        ' other than Diamond C-0, Silver or White (T) gives Med Bronze; Diamond
                        ' C-0 and Silver give Silver; White (T) gives White. An empty interior
                        ' color keeps the exterior-based choice. Example: Exterior Sand with
                        ' Interior empty gives Med Bronze; with Interior Silver it gives Silver.
                        If strFC <> "Diamond C-0" And strFC <> "Silver" And strFC <> "White (T)" And strFC <> "" Then
                            strDefaultAnswer = "Med Bronze"
                        ElseIf strFC = "Diamond C-0" Or strFC = "Silver" Then
                            strDefaultAnswer = "Silver"
                        ElseIf strFC = "White (T)" Then
                            strDefaultAnswer = "White"
                        End If
                        ' Checked last, so on 4500 tilt-turn windows a Sash Only unit always ends
                        ' with No Handle, whatever the colors.
                        If strUT = "Sash Only" Then
                            strDefaultAnswer = "No Handle"
                        End If
                    End If
                End If

            ElseIf oQ.BackendName = "Hinge Cover Color" Then 'Hinge Cover Color
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                    If CC_Is4500(SourceWindow) And CC_IsTiltTurn(SourceWindow) Then
                        ' Hinge cover color mirrors the current Handle Color answer for White, Med
                        ' Bronze and Silver. Any other handle value, including No Handle or none,
                        ' leaves it empty. It reads the stored answer, so it follows Handle Color
                        ' only once that question holds a value.
                        Dim strHandleColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Handle Color")
                        Select Case strHandleColor
                            Case "White"
                                strDefaultAnswer = "White"
                            Case "Med Bronze"
                                strDefaultAnswer = "Med Bronze"
                            Case "Silver"
                                strDefaultAnswer = "Silver"
                        End Select
                    End If
                End If

            ElseIf oQ.BackendName = "Auxiliary Security Lock" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                    ' Only Forgent or 4500 units that are exactly four panels wide get a lock
                    ' default.
                    If CC_IsForgent(SourceWindow) Or CC_Is4500(SourceWindow) Then
                        ' Declared as Single and left at 0 when there is no parent window set or
                        ' no "Number of Panels Wide" layout question, which then fails the test
                        ' below.
                        Dim intNumberOfPanels As Single

                        ' AndAlso keeps the layout-question lookup from running when
                        ' ParentWindowset is Nothing. The lookup runs twice, once to test for
                        ' Nothing and once to read CurrentFloatValue.
                        If SourceWindow.ParentWindowset IsNot Nothing AndAlso SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                            intNumberOfPanels = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                        End If

                        ' Compares the float value with 4 exactly, so 4.0 matches and values such
                        ' as 3 or 4.5 leave the default empty.
                        If intNumberOfPanels = 4 Then
                            Dim BaseColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Base Color")
                            Dim SashColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color")
                            Dim FrameFilmColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Film Frame Color")
                            Dim ComputedColor As String = ""

                            ' Base Color takes precedence. The Midnight frame-film override is
                            ' considered only when Base Color is set, and Exterior Color is used
                            ' only when Base Color is empty. Example: Base Sahara with frame film
                            ' Midnight gives Matte Black - Both Panels; Base empty with Exterior
                            ' Beige gives Clay (Rustic) - Both Panels.
                            If BaseColor <> "" Then
                                ComputedColor = BaseColor
                                If FrameFilmColor = "Midnight" Then ComputedColor = FrameFilmColor
                            ElseIf SashColor <> "" Then
                                ComputedColor = SashColor
                            End If

                            ' Computed colors outside the three Case groups leave the lock default
                            ' empty.
                            Select Case ComputedColor
                                Case "Cloud", "White"
                                    strDefaultAnswer = "White - Both Panels"
                                Case "Sahara", "Beige", "Sand"
                                    strDefaultAnswer = "Clay (Rustic) - Both Panels"
                                Case "Midnight"
                                    strDefaultAnswer = "Matte Black - Both Panels"
                            End Select
                        End If
                    End If
                End If

            ElseIf oQ.BackendName = "Exterior Frame Color" Then 'Exterior Frame Color
                ' Exterior Frame Color follows the series. Classic gives White. Ultra and
                ' VistaLuxe give Ultra Pure White, or Cloud for the four FSC unit kinds. Heritage
                ' gives White only for a K-Kron2 finish. Vivante gives Natural Mahogany. Other
                ' series stay empty.
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 141) Then '141
                    If SourceWindow.SeriesName = "Classic Series" Then
                        strDefaultAnswer = "White"

                    ElseIf SourceWindow.SeriesName = "Ultra Series" Or SourceWindow.SeriesName = "VistaLuxe Collection" Then
                        strDefaultAnswer = "Ultra Pure White"
                        If CC_IsFSCExteriorDoor(SourceWindow) Or CC_IsFSCSlidingDoor(SourceWindow) Or CC_IsFSCSwingingDoorTransom(SourceWindow) Or CC_IsFSCSlidingDoorTransom(SourceWindow) Then
                            strDefaultAnswer = "Cloud"
                        End If

                    ElseIf SourceWindow.SeriesName = "Heritage Series" Then
                        ' Heritage prefers the Exterior Frame Finish answer and falls back to
                        ' Exterior Finish Type only when that is empty. Example: frame finish
                        ' empty and finish type K-Kron2 gives White.
                        Dim strFrameFinish As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish")
                        If strFrameFinish = "" Then
                            strFrameFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Finish Type")
                        End If
                        If strFrameFinish = "K-Kron2" Then
                            strDefaultAnswer = "White"
                        End If

                    ElseIf SourceWindow.SeriesName = "Vivante Windows and Doors" Then
                        strDefaultAnswer = "Natural Mahogany"
                    End If
                End If

            ElseIf oQ.BackendName = "Exterior Sash Color" Then 'Exterior Sash Color
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 174) Then
                    ' The sash color copies the frame color when one is answered, so frame and
                    ' sash match by default. The series rules below apply only when the frame
                    ' color is empty.
                    Dim strFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Color")

                    If strDefaultAnswer = "" Then strDefaultAnswer = strFC

                    If strDefaultAnswer = "" Then
                        If SourceWindow.SeriesName = "Classic Series" Then
                            strDefaultAnswer = "White"

                        ElseIf SourceWindow.SeriesName = "Ultra Series" Or SourceWindow.SeriesName = "VistaLuxe Collection" Then
                            strDefaultAnswer = "Ultra Pure White"
                            If CC_IsFSCExteriorDoor(SourceWindow) Or CC_IsFSCSlidingDoor(SourceWindow) Or CC_IsFSCSwingingDoorTransom(SourceWindow) Or CC_IsFSCSlidingDoorTransom(SourceWindow) Then
                                strDefaultAnswer = "Cloud"
                            End If

                        ElseIf SourceWindow.SeriesName = "Heritage Series" Then
                            ' Mirrors the frame rule but reads Exterior Sash Finish first, falling
                            ' back to Exterior Finish Type. Vivante and Latitude have no case
                            ' here, so they stay empty when there is no frame color.
                            Dim strSashFinish As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Finish")
                            If strSashFinish = "" Then
                                strSashFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Finish Type")
                            End If
                            If strSashFinish = "K-Kron2" Then
                                strDefaultAnswer = "White"
                            End If
                        End If
                    End If
                End If
            ElseIf oQ.BackendName = "Exterior Margin Cover Finish" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                    ' Margin cover finish takes Exterior Finish Type first, then Exterior Sash
                    ' Finish, and otherwise the literal "Use Q&A Default Values". Example: finish
                    ' type empty and sash finish Stained gives Stained.
                    Dim strSashFinish As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Finish")
                    Dim strExtFinishType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Finish Type")
                    If strDefaultAnswer = "" Then strDefaultAnswer = strExtFinishType
                    If strDefaultAnswer = "" Then strDefaultAnswer = strSashFinish
                    If strDefaultAnswer = "" Then strDefaultAnswer = "Use Q&A Default Values"
                End If
            ElseIf oQ.BackendName = "Exterior Margin Cover Color" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                    Dim strSashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material")
                    Dim strPanelGrain As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Grain")
                    Dim strExtSashColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Color")
                    ' The exterior sash color is copied first and kept unless the finish rule
                    ' below replaces it.
                    If strDefaultAnswer = "" Then strDefaultAnswer = strExtSashColor

                    ' And binds tighter than Or, so this holds for any Wood sash, or for a
                    ' Fiberglass sash whose Panel Grain is Oak. A Fiberglass sash with another
                    ' grain keeps the copied sash color.
                    If strSashMaterial = "Wood" Or strSashMaterial = "Fiberglass" And strPanelGrain = "Oak" Then
                        Dim strExtSashFinish As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Finish")
                        ' The three finish tests are separate Ifs on one value, so at most one
                        ' matches. Unfinished or Double Coat Clear gives Beige, K-Kron2 re-applies
                        ' the sash color, and stained finishes give Undecided. Any other finish
                        ' keeps the copied color.
                        If strExtSashFinish = "Unfinished" Or strExtSashFinish = "Double Coat Clear" Then strDefaultAnswer = "Beige"
                        If strExtSashFinish = "K-Kron2" Then strDefaultAnswer = strExtSashColor
                        If strExtSashFinish = "Stain with Double Coat Sealer" Or strExtSashFinish = "Stained" Then strDefaultAnswer = "Undecided"
                    End If
                End If
            ElseIf oQ.BackendName = "Exterior Coating Sash Color" Then 'Exterior Coating Sash Color
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 141) Then
                    Dim strECFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating Frame Color")
                    ' Coating sash color copies the coating frame color and stays empty when none
                    ' is answered.
                    If strDefaultAnswer = "" Then strDefaultAnswer = strECFC
                End If

            ElseIf oQ.BackendName = "Exterior Film Frame Color" Then 'Exterior Film Frame Color
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                    ' Film frame color is set to None whenever its gate passes. The film sash and
                    ' film casing questions below copy whatever Exterior Film Frame Color
                    ' currently holds.
                    strDefaultAnswer = "None"
                End If

            ElseIf oQ.BackendName = "Exterior Film Sash Color" Then 'Exterior Film Sash Color
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                    Dim strEFFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Film Frame Color")
                    ' Film sash color copies the film frame answer and is empty when that answer
                    ' is empty.
                    If strDefaultAnswer = "" Then strDefaultAnswer = strEFFC
                End If

            ElseIf oQ.BackendName = "Exterior Film Casing/Accessories Color" Then 'Exterior Film Casing/Accessories Color
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                    Dim strEFFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Film Frame Color")
                    If strDefaultAnswer = "" Then strDefaultAnswer = strEFFC
                End If

            ElseIf oQ.BackendName = "Interior Sash Color" Then ' Interior Sash Color
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 141) Then
                    ' Interior sash color copies interior frame color and stays empty without one.
                    Dim IntFrameColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Color")
                    If strDefaultAnswer = "" Then
                        strDefaultAnswer = IntFrameColor
                    End If
                End If

            ElseIf oQ.BackendName = "Exterior Casing/Accessories Color" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 125) Then
                    ' Casing color prefers Exterior Frame Color and falls back to Exterior Color
                    ' when no frame color is set.
                    Dim strFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Color")
                    Dim strSash As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color")

                    If strDefaultAnswer = "" Then strDefaultAnswer = strFC
                    If strDefaultAnswer = "" Then strDefaultAnswer = strSash
                End If

            ElseIf oQ.BackendName = "Exterior Mull Cover(s) Color" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                    ' Same frame-then-exterior fallback as the casing branch, but behind gate ID 0
                    ' instead of 125.
                    Dim strEFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Color")
                    Dim strEC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color")
                    If strDefaultAnswer = "" Then strDefaultAnswer = strEFC
                    If strDefaultAnswer = "" Then strDefaultAnswer = strEC
                End If

            ElseIf oQ.BackendName = "Exterior Coating Casing/Accessories Color" Then 'Exterior Coating Casing/Accessories Color
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 125) Then '125
                    ' Coating casing color prefers the coating frame color, then the overall
                    ' coating color.
                    Dim strECFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating Frame Color")
                    Dim strECC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating Color")
                    If strDefaultAnswer = "" Then strDefaultAnswer = strECFC
                    If strDefaultAnswer = "" Then strDefaultAnswer = strECC
                End If

            ElseIf oQ.BackendName = "Exterior Divided Lite Bar Color" Then 'Exterior Divided Lite Bar Color 
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 143) Then '143
                    ' Bar color takes the first non-empty of sash color, frame color and Exterior
                    ' Color. Example: sash empty and frame Cloud gives Cloud, whatever Exterior
                    ' Color holds.
                    Dim strESC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Color")
                    Dim strEFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Color")
                    Dim strEC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color")
                    If strDefaultAnswer = "" Then strDefaultAnswer = strESC
                    If strDefaultAnswer = "" Then strDefaultAnswer = strEFC
                    If strDefaultAnswer = "" Then strDefaultAnswer = strEC
                End If
            ElseIf oQ.BackendName = "Exterior Coating Divided Lite Bar Color" Then
                '<DynamicDefaulting_%Trigger_AnswerID%>
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 125) Then
                    ' Coating bar color uses the same three-step fallback with coating sash,
                    ' coating frame and coating color.
                    Dim strECSC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating Sash Color")
                    Dim strECFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating Frame Color")
                    Dim strECC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating Color")
                    If strDefaultAnswer = "" Then strDefaultAnswer = strECSC
                    If strDefaultAnswer = "" Then strDefaultAnswer = strECFC
                    If strDefaultAnswer = "" Then strDefaultAnswer = strECC
                End If
                '</DynamicDefaulting_%Trigger_AnswerID%>
            ElseIf oQ.BackendName = "Exterior Finish Type" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 141) Then
                    ' Both exterior finish questions only get the literal "Use Q&A Default Values"
                    ' from this method, and only under gate 141.
                    strDefaultAnswer = "Use Q&A Default Values"
                End If

            ElseIf oQ.BackendName = "Exterior Frame Finish" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 141) Then
                    strDefaultAnswer = "Use Q&A Default Values"
                End If

            ElseIf oQ.BackendName = "Exterior Sash Finish" Then 'Exterior Sash Finish
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 174) Then   '174
                    ' The local strSashFinish actually holds the Exterior Frame Finish answer.
                    ' Together with Exterior Finish Type it feeds the fallbacks at the end of this
                    ' branch.
                    Dim strSashFinish As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish")
                    Dim strExteriorFinishType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Finish Type")
                    Dim blnMultiSlide As Boolean = CC_IsMultiSlide(SourceWindow)
                    Dim blnUltra As Boolean = CC_IsUltra(SourceWindow)

                    ' Non-vinyl exterior doors, folding units and multi-slides with a Wood or
                    ' Fiberglass sash get Unfinished unless Sidelite Operation contains Direct
                    ' Set. A Wood sash on a direct-set sidelite gets Primed Latex. A Fiberglass
                    ' direct-set sidelite gets neither and drops to the fallbacks.
                    If Not CC_IsVinyl(SourceWindow) Then
                        Dim strSashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material")
                        If (CC_IsExteriorDoor(SourceWindow) Or CC_IsFoldingDoorOrWindow(SourceWindow) Or blnMultiSlide) Then
                            Dim strSidelite As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sidelite Operation")
                            If (strSashMaterial = "Wood" Or strSashMaterial = "Fiberglass") And Not strSidelite.Contains("Direct Set") Then
                                strDefaultAnswer = "Unfinished"
                            ElseIf strSidelite.Contains("Direct Set") And strSashMaterial = "Wood" Then
                                strDefaultAnswer = "Primed Latex"
                            End If
                        ElseIf blnUltra And strSashMaterial = "Wood" Then
                            ' Other non-vinyl Ultra units with a Wood sash get K-Kron2.
                            strDefaultAnswer = "K-Kron2"
                        End If
                    End If

                    ' Fallback chain: Exterior Finish Type, then Exterior Frame Finish, then the
                    ' literal. Vinyl units reach this point with the default still empty, so they
                    ' always take this chain.
                    If strDefaultAnswer = "" Then strDefaultAnswer = strExteriorFinishType
                    If strDefaultAnswer = "" Then strDefaultAnswer = strSashFinish
                    If strDefaultAnswer = "" Then strDefaultAnswer = "Use Q&A Default Values"
                Else
                    ' When gate 174 is refused, ID 0 is tried. It copies Exterior Finish Type,
                    ' else Exterior Frame Finish, for non-vinyl units that are not exterior doors,
                    ' folding units, multi-slides, or sliding doors with wide stiles. Excluded
                    ' units get no default.
                    If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then '0
                        ' bolIsSlidingDoor holds the CC_IsExteriorDoor result; the sliding-door
                        ' check is held in bolIsSlideDoor.
                        Dim bolIsSlidingDoor As Boolean = CC_IsExteriorDoor(SourceWindow)
                        Dim bolIsFoldingDoorOrWindow As Boolean = CC_IsFoldingDoorOrWindow(SourceWindow)
                        Dim bolIsSlideDoor As Boolean = CC_IsSlidingDoor(SourceWindow)
                        Dim blnMultiSlide As Boolean = CC_IsMultiSlide(SourceWindow)
                        Dim strOperation As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style")
                        Dim bolIsWideStiles As Boolean = CC_IsWideStiles(SourceWindow)
                        If Not (CC_IsVinyl(SourceWindow)) AndAlso Not (bolIsSlidingDoor Or bolIsFoldingDoorOrWindow Or blnMultiSlide Or (bolIsSlideDoor And bolIsWideStiles)) Then
                            Dim strFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish")
                            Dim strEFT As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Finish Type")
                            If strDefaultAnswer = "" Then strDefaultAnswer = strEFT
                            If strDefaultAnswer = "" Then strDefaultAnswer = strFC
                        End If
                    End If
                End If

            ElseIf oQ.BackendName = "Exterior Divided Lite Bar Finish" Then 'Exterior Divided Lite Bar Finish
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                    Dim strSashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material")
                    Dim strE_S_Finish As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Finish")
                    Dim blnIsNewK As Boolean = CC_IsNewKDoorPanels(SourceWindow)
                    Dim strExtBarMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Bar Material")
                    Dim strExteriorFrameFinish As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish")
                    Dim strExteriorFinishType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Finish Type")
                    Dim blnDirectSet As Boolean = CC_IsDirectSet(SourceWindow)
                    Dim blnIsVivanteDirectSet As Boolean = CC_IsVistaLuxeDirectSet(SourceWindow)
                    Dim blnIsVivanteCasementDirectSet As Boolean = CC_IsVistaLuxeCasementAwningDirectSet(SourceWindow)

                    ' For CC_IsNewKDoorPanels units with a Fiberglass sash, the bar finish follows
                    ' bar material and sash finish. Aluminum bars give 70% Fluoropolymer on
                    ' K-Kron2 and Primed Latex on Unfinished, KP2 Primed or Primed. Wood bars keep
                    ' Unfinished and K-Kron2 and turn Stained into Stain with Double Coat Sealer.
                    ' Unlisted combinations stay empty.
                    If blnIsNewK And strSashMaterial = "Fiberglass" Then
                        If strExtBarMaterial = "Aluminum" And strE_S_Finish = "K-Kron2" Then
                            strDefaultAnswer = "70% Fluoropolymer"
                        ElseIf strExtBarMaterial = "Aluminum" And (strE_S_Finish = "Unfinished" Or strE_S_Finish = "KP2 Primed" Or strE_S_Finish = "Primed") Then
                            strDefaultAnswer = "Primed Latex"
                        ElseIf strExtBarMaterial = "Wood" Then
                            If strE_S_Finish = "Unfinished" Then
                                strDefaultAnswer = "Unfinished"
                            ElseIf strE_S_Finish = "Stained" Then
                                strDefaultAnswer = "Stain with Double Coat Sealer"
                            ElseIf strE_S_Finish = "K-Kron2" Then
                                strDefaultAnswer = "K-Kron2"
                            End If
                        End If
                    ElseIf blnDirectSet Or blnIsVivanteDirectSet Or blnIsVivanteCasementDirectSet Then
                        ' Direct-set units of any of the three kinds copy the frame finish
                        ' instead. The New K test takes precedence when both apply.
                        strDefaultAnswer = strExteriorFrameFinish
                    End If
                End If

            ElseIf oQ.BackendName = "Exterior Casing Finish" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                    ' Casing finish prefers Exterior Frame Finish, then Exterior Finish Type,
                    ' which is the reverse of the order the sash finish fallback uses.
                    Dim strEFF As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish")
                    Dim strEFT As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Finish Type")
                    If strDefaultAnswer = "" Then strDefaultAnswer = strEFF
                    If strDefaultAnswer = "" Then strDefaultAnswer = strEFT
                End If
            ElseIf oQ.BackendName = "Exterior Sterling Sash Extrusion Finish" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                    ' Sterling sash extrusion finish and color each copy the matching frame
                    ' extrusion answer and stay empty without it.
                    Dim strSterling_Sash_Extrusion_Finish As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sterling Frame Extrusion Finish")
                    If strDefaultAnswer = "" Then strDefaultAnswer = strSterling_Sash_Extrusion_Finish
                End If
            ElseIf oQ.BackendName = "Exterior Sterling Sash Extrusion Color" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                    Dim strSterling_Sash_Extrusion_Color As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sterling Frame Extrusion Color")
                    If strDefaultAnswer = "" Then strDefaultAnswer = strSterling_Sash_Extrusion_Color
                End If

            ElseIf oQ.BackendName = "Exterior Head Track Finish" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 141) Then
                    ' Head track finish uses the casing order: frame finish first, then Exterior
                    ' Finish Type.
                    Dim strEHTF As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish")
                    Dim strEFT As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Finish Type")
                    If strDefaultAnswer = "" Then strDefaultAnswer = strEHTF
                    If strDefaultAnswer = "" Then strDefaultAnswer = strEFT
                End If

            ElseIf oQ.BackendName = "Interior Color" Then 'Interior Color
                ' Both interior finishes are read before the gate is checked, so they are fetched
                ' even when defaulting is refused.
                Dim strIFF As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Finish")
                Dim strISF As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Sash Finish")

                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                    ' Only Vivante units with either interior finish set to Stain with Clear Top
                    ' Coat get Natural Mahogany. Every other case leaves Interior Color empty.
                    If CC_IsVivante(SourceWindow) And (strIFF = "Stain with Clear Top Coat" Or strISF = "Stain with Clear Top Coat") Then
                        strDefaultAnswer = "Natural Mahogany"
                    End If
                End If
            ElseIf oQ.BackendName = "Interior Frame Finish" Then 'Interior Frame Finish
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 174) Then
                    ' Interior frame finish gets only the literal, under gate 174.
                    strDefaultAnswer = "Use Q&A Default Values"
                End If

            ElseIf oQ.BackendName = "Interior Sash Finish" Then 'Interior Sash Finish
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 174) Then
                    ' strISF holds the Unit Type answer. Only Complete Unit and Mull Kit get a
                    ' default: first Interior Finish, then Interior Frame Finish, then the
                    ' literal. Other unit types stay empty.
                    Dim strISF As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
                    Dim strIFF As String
                    If strISF = "Complete Unit" Or strISF = "Mull Kit" Then
                        strIFF = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Finish")
                        Dim strINF As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Finish")
                        If strDefaultAnswer = "" Then strDefaultAnswer = strINF
                        If strDefaultAnswer = "" Then strDefaultAnswer = strIFF
                        If strDefaultAnswer = "" Then strDefaultAnswer = "Use Q&A Default Values"
                    End If
                Else
                    ' The gate-0 fallback for Interior Sash Finish mirrors the exterior one, but
                    ' it does not exclude multi-slides and it copies Interior Finish before
                    ' Interior Frame Finish.
                    If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then '0
                        Dim bolIsSlidingDoor As Boolean = CC_IsExteriorDoor(SourceWindow)
                        Dim bolIsFoldingDoorOrWindow As Boolean = CC_IsFoldingDoorOrWindow(SourceWindow)
                        Dim bolIsSlideDoor As Boolean = CC_IsSlidingDoor(SourceWindow)
                        Dim strOperation As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style")
                        Dim bolIsWideStiles As Boolean = CC_IsWideStiles(SourceWindow)
                        If Not (CC_IsVinyl(SourceWindow)) AndAlso Not (bolIsSlidingDoor Or bolIsFoldingDoorOrWindow Or (bolIsSlideDoor And bolIsWideStiles)) Then
                            Dim strINF As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Finish")
                            Dim strIF As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Finish")
                            If strDefaultAnswer = "" Then strDefaultAnswer = strIF
                            If strDefaultAnswer = "" Then strDefaultAnswer = strINF
                        End If
                    End If
                End If

            ElseIf oQ.BackendName = "Extension Jamb Finish" Then
                ' Extension jamb finish applies to Forgent units only. The frame finish is copied
                ' first and Primed Latex is then renamed Primed, because the rename runs after the
                ' copy. An empty frame finish ends as the literal. Example: Interior Frame Finish
                ' Primed Latex gives Primed.
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 1025) Then '1025
                    If CC_IsForgent(SourceWindow) Then
                        Dim strIFF As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Finish")
                        If strDefaultAnswer = "" Then strDefaultAnswer = strIFF
                        If strIFF = "Primed Latex" Then strDefaultAnswer = "Primed"
                        If strDefaultAnswer = "" Then strDefaultAnswer = "Use Q&A Default Values"
                    End If
                End If
            ElseIf oQ.BackendName = "Screen Finish" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                    ' Screen finish copies the interior frame finish and stays empty without one.
                    Dim strIFF As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Finish")
                    If strDefaultAnswer = "" Then strDefaultAnswer = strIFF
                End If

            ElseIf oQ.BackendName = "Screen Finish Color" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                    ' Screen finish color prefers Interior Color, then Interior Frame Color.
                    Dim strIC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Color")
                    Dim strIFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Color")
                    If strDefaultAnswer = "" Then strDefaultAnswer = strIC
                    If strDefaultAnswer = "" Then strDefaultAnswer = strIFC
                End If

            ElseIf oQ.BackendName = "Interior Divided Lite Bar Finish" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                    ' Interior bar finish copies the interior frame finish only for the three
                    ' direct-set kinds; other units stay empty.
                    Dim strIFF As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Finish")
                    Dim blnDirectSet As Boolean = CC_IsDirectSet(SourceWindow)
                    Dim blnIsVivanteDirectSet As Boolean = CC_IsVistaLuxeDirectSet(SourceWindow)
                    Dim blnIsVivanteCasementDirectSet As Boolean = CC_IsVistaLuxeCasementAwningDirectSet(SourceWindow)
                    If blnDirectSet Or blnIsVivanteDirectSet Or blnIsVivanteCasementDirectSet Then
                        strDefaultAnswer = strIFF
                    End If
                End If

            ElseIf oQ.BackendName = "Exterior Cap Glaze Color" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                    ' Cap glaze color always ends as White or Black here. The fifteen light colors
                    ' listed map to White; every other value maps to Black, including an empty one
                    ' wherever a select has no empty case.
                    Dim blnIsVivanteDirectSet As Boolean = CC_IsVivanteDirectSet(SourceWindow)
                    Dim strEFF As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish")
                    Dim strESF As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Finish")
                    Dim strESC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Color")
                    Dim strEFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Color")
                    Dim strEC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color")
                    ' For CC_IsVivanteDirectSet units the frame finish decides first: Primed gives
                    ' White and Stain with Clear Top Coat gives Black. Only other finishes look up
                    ' the frame color list.
                    If blnIsVivanteDirectSet Then
                        If strEFF = "Primed" Then
                            strDefaultAnswer = "White"
                        ElseIf strEFF = "Stain with Clear Top Coat" Then
                            strDefaultAnswer = "Black"
                        Else
                            Select Case strEFC
                                Case "Abalone", "Alabaster", "Beige", "Camel", "Natural Cotton", "Ultra Pure White", "White", "Ivory", "French Vanilla", "Linen", "Ecru", "Seashell", "True White", "Classic White", "Ceramic"
                                    strDefaultAnswer = "White"
                                Case Else
                                    strDefaultAnswer = "Black"
                            End Select
                        End If
                    Else
                        ' Other units start from the sash color and let Exterior Color override it
                        ' when non-empty, since its empty case does nothing. A Primed or
                        ' clear-coat stained sash finish then overrides both. Example: sash color
                        ' empty gives Black, Exterior Linen turns it White, and a Stain with Clear
                        ' Top Coat sash finish ends it Black.
                        Select Case strESC
                            Case "Abalone", "Alabaster", "Beige", "Camel", "Natural Cotton", "Ultra Pure White", "White", "Ivory", "French Vanilla", "Linen", "Ecru", "Seashell", "True White", "Classic White", "Ceramic"
                                strDefaultAnswer = "White"
                            Case Else
                                strDefaultAnswer = "Black"
                        End Select
                        Select Case strEC
                            Case ""
                            Case "Abalone", "Alabaster", "Beige", "Camel", "Natural Cotton", "Ultra Pure White", "White", "Ivory", "French Vanilla", "Linen", "Ecru", "Seashell", "True White", "Classic White", "Ceramic"
                                strDefaultAnswer = "White"
                            Case Else
                                strDefaultAnswer = "Black"
                        End Select

                        If strESF = "Primed" Then strDefaultAnswer = "White"
                        If strESF = "Stain with Clear Top Coat" Then strDefaultAnswer = "Black"
                    End If

                End If

            ElseIf oQ.BackendName = "Interior Cap Glaze Color" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                    Dim blnIsVivanteDirectSet As Boolean = CC_IsVivanteDirectSet(SourceWindow)
                    Dim strIFF As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Finish")
                    Dim strISF As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Sash Finish")
                    Dim strISC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Sash Color")
                    Dim strIFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Color")
                    Dim strIC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Color")
                    ' The interior version uses the same light-color list and the same Primed and
                    ' stain rules for the frame finish on Vivante direct-set units.
                    If blnIsVivanteDirectSet Then
                        If strIFF = "Primed" Then
                            strDefaultAnswer = "White"
                        ElseIf strIFF = "Stain with Clear Top Coat" Then
                            strDefaultAnswer = "Black"
                        Else
                            Select Case strIFC
                                Case "Abalone", "Alabaster", "Beige", "Camel", "Natural Cotton", "Ultra Pure White", "White", "Ivory", "French Vanilla", "Linen", "Ecru", "Seashell", "True White", "Classic White", "Ceramic"
                                    strDefaultAnswer = "White"
                                Case Else
                                    strDefaultAnswer = "Black"
                            End Select
                        End If
                    Else
                        ' Non-direct-set units use only Interior Color, with no empty case, so an
                        ' empty Interior Color gives Black before the sash finish rules. Those
                        ' rules add Unfinished as Black alongside Primed as White and stain as
                        ' Black.
                        Select Case strIC
                            Case "Abalone", "Alabaster", "Beige", "Camel", "Natural Cotton", "Ultra Pure White", "White", "Ivory", "French Vanilla", "Linen", "Ecru", "Seashell", "True White", "Classic White", "Ceramic"
                                strDefaultAnswer = "White"
                            Case Else
                                strDefaultAnswer = "Black"
                        End Select
                        If strISF = "Unfinished" Then strDefaultAnswer = "Black"
                        If strISF = "Primed" Then strDefaultAnswer = "White"
                        If strISF = "Stain with Clear Top Coat" Then strDefaultAnswer = "Black"
                    End If
                End If

            ElseIf oQ.BackendName = "Interior Divided Lite Bar Color" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                    ' Interior bar color uses the first non-empty of sash color, frame color and
                    ' Interior Color.
                    Dim strISC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Sash Color")
                    Dim strIFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Color")
                    Dim strIC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Color")
                    If strDefaultAnswer = "" Then strDefaultAnswer = strISC
                    If strDefaultAnswer = "" Then strDefaultAnswer = strIFC
                    If strDefaultAnswer = "" Then strDefaultAnswer = strIC
                End If

            ElseIf oQ.BackendName = "Grille Finish" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then '0
                    ' Only Complete Unit and Mull Kit units get a grille finish: the interior sash
                    ' finish, else the literal.
                    Dim strWT As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
                    Dim strISF As String
                    If strWT = "Complete Unit" Or strWT = "Mull Kit" Then
                        strISF = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Sash Finish")
                        If strDefaultAnswer = "" Then strDefaultAnswer = strISF
                        If strDefaultAnswer = "" Then strDefaultAnswer = "Use Q&A Default Values"
                    End If
                End If

            ElseIf oQ.BackendName = "Grids In Airspace Bar Color" Then 'Grids In Airspace Bar Color
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 125) Then
                    ' Vinyl units build an exterior and an interior color, translate laminate
                    ' interiors to grille wood names, and combine the two according to the grille
                    ' Bar Size. The 4500 and Forgent blocks that follow are separate Ifs and can
                    ' overwrite this result.
                    If CC_IsVinyl(SourceWindow) Then
                        Dim strEC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color")
                        Dim strESC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating Sash Color")
                        Dim strECFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating Frame Color")
                        Dim strECC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating Color")
                        Dim strIC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Color")
                        Dim strExtColor As String = ""
                        Dim strIntColor As String = ""

                        'Bi-color
                        If strExtColor = "" And strESC <> "None" Then
                            strExtColor = strESC
                        End If
                        If strExtColor = "" And strESC <> "None" And strECFC <> "None" Then
                            strExtColor = strECFC
                        End If
                        If strExtColor = "" Then
                            strExtColor = strECC
                        End If

                        If strExtColor = "" Then
                            strExtColor = strEC
                        End If

                        ' The interior side uses Interior Color and falls back to Exterior Color,
                        ' so a unit with no interior color yields the same name on both sides.
                        If strIntColor = "" Then
                            strIntColor = strIC
                        End If

                        If CC_IsVinyl(SourceWindow) AndAlso strIntColor = "" Then
                            strIntColor = strEC
                        End If


                        'Get the bar material to help censor any invalid combinations
                        Dim strGrilleBarSize As String = GetQuestionCurrentBackEndValue(SourceWindow.Grilleapp, "Bar Size")

                        'Make any interior color wood substitutions before censoring away invalid answers
                        If CC_IsVinyl(SourceWindow) Then
                            ' Laminate names are mapped to the names the grille answers use. The
                            ' oak laminates depend on whether Bar Size contains Flat Wood Grain.
                            ' Example: Natural Oak Laminate with a flat wood grain bar becomes
                            ' Light Wood Grain, otherwise Light Oak. Values not listed pass
                            ' through unchanged.
                            Select Case strIntColor
                                Case "Natural Cherry Laminate"
                                    strIntColor = "Cherry"
                                Case "Dark Oak Laminate"
                                    If strGrilleBarSize.Contains("Flat Wood Grain") Then
                                        strIntColor = "Dark Wood Grain"
                                    Else
                                        strIntColor = "Dark Oak"
                                    End If
                                Case "Natural Oak Laminate"
                                    If strGrilleBarSize.Contains("Flat Wood Grain") Then
                                        strIntColor = "Light Wood Grain"
                                    Else
                                        strIntColor = "Light Oak"
                                    End If
                                Case "White Ash Laminate"
                                    strIntColor = "White"
                            End Select
                        End If


                        ' Bi-color bars get a composed answer of the form "<exterior> Exterior w/
                        ' <interior> Interior", with Dark Oak written as Amber (Dark) Oak.
                        ' Example: exterior White with a Dark Oak Laminate interior on a bar
                        ' without flat wood grain gives White Exterior w/ Amber (Dark) Oak
                        ' Interior. The composed text is not checked against oQ.Answers here.
                        If strGrilleBarSize.Contains("Bi-Color") Then

                            'If the choose part, prevent no-wood answers.. otherwise we have nothing comprable for a db color
                            If strIntColor = "Dark Oak" Then
                                strDefaultAnswer = strExtColor & " Exterior w/ Amber (Dark) Oak Interior"
                            Else
                                strDefaultAnswer = strExtColor & " Exterior w/ " & strIntColor & " Interior"
                            End If
                        ElseIf strGrilleBarSize <> "" Then	'Only one db color

                            'Determine which answer to be set
                            If oQ.Answers(strExtColor) IsNot Nothing AndAlso oQ.Answers(strExtColor).Visible Then

                                ' Single-color bars use the exterior color when oQ.Answers has a
                                ' visible entry for it, otherwise the interior color. With no Bar
                                ' Size answer at all, this block sets nothing.
                                If strDefaultAnswer = "" Then strDefaultAnswer = strExtColor

                            Else	 'Use interior finish

                                If strDefaultAnswer = "" Then strDefaultAnswer = strIntColor

                            End If

                        End If
                    End If
                    '4500 all color rule for exterior color.
                    If CC_Is4500(SourceWindow) Then
                        ' The 4500 block follows the same exterior and interior build as the vinyl
                        ' block, but reads Exterior Feature Sash, Feature Frame and Feature Color
                        ' where the vinyl block reads coating colors.
                        Dim strEC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color")
                        Dim strESC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Feature Sash Color")
                        Dim strEFFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Feature Frame Color")
                        Dim strEFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Feature Color")
                        Dim strIC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Color")
                        Dim strExtColor As String = ""
                        Dim strIntColor As String = ""

                        'Bi-color
                        If strExtColor = "" And strESC <> "None" Then
                            strExtColor = strESC
                        End If
                        If strExtColor = "" And strESC <> "None" And strEFFC <> "None" Then
                            strExtColor = strEFFC
                        End If
                        If strExtColor = "" Then
                            strExtColor = strEFC
                        End If

                        If strExtColor = "" Then
                            strExtColor = strEC
                        End If

                        If strIntColor = "" Then
                            strIntColor = strIC
                        End If

                        If CC_IsVinyl(SourceWindow) AndAlso strIntColor = "" Then
                            strIntColor = strEC
                        End If


                        'Get the bar material to help censor any invalid combinations
                        Dim strGrilleBarSize As String = GetQuestionCurrentBackEndValue(SourceWindow.Grilleapp, "Bar Size")

                        'Make any interior color wood substitutions before censoring away invalid answers
                        If CC_Is4500(SourceWindow) Then
                            ' 4500 laminates map to grille wood names as in the vinyl block, but
                            ' for Rosewood, Mahogany and Golden Oak instead.
                            Select Case strIntColor
                                Case "Rosewood Laminate"
                                    strIntColor = "Cherry"
                                Case "Mahogany Laminate"
                                    If strGrilleBarSize.Contains("Flat Wood Grain") Then
                                        strIntColor = "Dark Wood Grain"
                                    Else
                                        strIntColor = "Dark Oak"
                                    End If
                                Case "Golden Oak Laminate"
                                    If strGrilleBarSize.Contains("Flat Wood Grain") Then
                                        strIntColor = "Light Wood Grain"
                                    Else
                                        strIntColor = "Light Oak"
                                    End If
                            End Select

                            ' Feature colors are mapped to grille colors. The Feature Sash Color
                            ' select runs second and overrides the general Feature Color when both
                            ' match. Example: Feature Color Green with Feature Sash Color Bronze
                            ' gives Rustic.
                            Select Case strEFC
                                Case "Bronze", "Brown", "Sable Brown", "Choco Brown", "Medium Brown", "Shadow Black", "Ceylon C-34"
                                    strDefaultAnswer = "Rustic"
                                Case "Green", "Dark Green"
                                    strDefaultAnswer = "Hartford Green"
                                Case "White", "Cream White"
                                    strDefaultAnswer = "White"
                                Case "Sandlewood", "Burnt Almond (T)", "Burnt Almond (S)", "Pebble Grey", "Desert Clay", "Debert Clay", "Cream"
                                    strDefaultAnswer = "Beige"
                                Case "Red Velvet"
                                    strDefaultAnswer = "Chutney"
                                Case "Silver", "Diamond C-0"
                                    strDefaultAnswer = "Undecided"
                            End Select

                            Select Case strESC
                                Case "Bronze", "Brown", "Sable Brown", "Choco Brown", "Medium Brown", "Shadow Black", "Ceylon C-34"
                                    strDefaultAnswer = "Rustic"
                                Case "Green", "Dark Green"
                                    strDefaultAnswer = "Hartford Green"
                                Case "White", "Cream White"
                                    strDefaultAnswer = "White"
                                Case "Sandlewood", "Burnt Almond (T)", "Burnt Almond (S)", "Pebble Grey", "Desert Clay", "Debert Clay", "Cream"
                                    strDefaultAnswer = "Beige"
                                Case "Red Velvet"
                                    strDefaultAnswer = "Chutney"
                                Case "Silver", "Diamond C-0"
                                    strDefaultAnswer = "Undecided"
                            End Select
                        End If


                        ' The mapping above may already have set a value, so the single-color path
                        ' below only fills an empty default. A bi-color bar, by contrast, replaces
                        ' the mapping with the composed exterior and interior text.
                        If strGrilleBarSize.Contains("Bi-Color") Then

                            'If the choose part, prevent no-wood answers.. otherwise we have nothing comprable for a db color
                            strDefaultAnswer = strExtColor & " Exterior w/ " & strIntColor & " Interior"
                        ElseIf strGrilleBarSize <> "" Then	'Only one db color

                            'Determine which answer to be set
                            If oQ.Answers(strExtColor) IsNot Nothing AndAlso oQ.Answers(strExtColor).Visible Then

                                If strDefaultAnswer = "" Then strDefaultAnswer = strExtColor

                            Else	 'Use interior finish

                                If strDefaultAnswer = "" Then strDefaultAnswer = strIntColor

                            End If

                        End If
                    End If

                    ' Forgent grille colors depend on Model, Bar Size and Base Color. Glastra with
                    ' plain bars maps Cloud to White and Sahara to Sand. Glastra/Wood bi-color
                    ' bars pair the base with Light Oak or Light Wood Grain. Glastra bi-color bars
                    ' pair a Bronze or Midnight film sash with the base. Glastra/Wood wood-grain
                    ' bars get Light Wood Grain. Unmatched cases keep earlier results.
                    If CC_IsForgent(SourceWindow) Then
                        Dim BaseColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Base Color")
                        Dim strESC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Film Sash Color")
                        Dim strEFFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Film Frame Color")
                        Dim strEFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Film Color")
                        Dim strM As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
                        Dim strGT As String = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Thickness")
                        Dim strGrilleBarSize As String = GetQuestionCurrentBackEndValue(SourceWindow.Grilleapp, "Bar Size")
                        ' Doubled quotes are VB escapes for a single quote character, so the
                        ' compared Bar Size values contain an inch mark after 3/4 and 5/8.
                        If strM = "Glastra" And (strGrilleBarSize = "3/4"" Profile" Or strGrilleBarSize = "5/8"" Flat") Then
                            If BaseColor = "Cloud" Then
                                strDefaultAnswer = "White"
                            ElseIf BaseColor = "Sahara" Then
                                strDefaultAnswer = "Sand"
                            End If
                        ElseIf strM = "Glastra/Wood" And (strGrilleBarSize = "3/4"" Profile Bi-Color" Or strGrilleBarSize = "5/8"" Flat Bi-Color") Then
                            If strGrilleBarSize = "3/4"" Profile Bi-Color" Then
                                If BaseColor = "Sahara" Then
                                    strDefaultAnswer = "Sand Exterior w/ Light Oak Interior"
                                ElseIf BaseColor = "Cloud" Then
                                    strDefaultAnswer = "White Exterior w/ Light Oak Interior"
                                End If
                            ElseIf strGrilleBarSize = "5/8"" Flat Bi-Color" Then
                                If BaseColor = "Sahara" Then
                                    strDefaultAnswer = "Sand Exterior w/ Light Wood Grain Interior"
                                ElseIf BaseColor = "Cloud" Then
                                    strDefaultAnswer = "White Exterior w/ Light Wood Grain Interior"
                                End If
                            End If
                        ElseIf strM = "Glastra" And (strGrilleBarSize = "3/4"" Profile Bi-Color" Or strGrilleBarSize = "5/8"" Flat Bi-Color") Then
                            If strESC = "Bronze" And BaseColor = "Cloud" Then
                                strDefaultAnswer = "Rustic Exterior w/ White Interior"
                            ElseIf strESC = "Midnight" And BaseColor = "Cloud" Then
                                strDefaultAnswer = "Black Exterior w/ White Interior"
                            ElseIf strESC = "Bronze" And BaseColor = "Sahara" Then
                                strDefaultAnswer = "Rustic Exterior w/ Sand Interior"
                            ElseIf strESC = "Midnight" And BaseColor = "Sahara" Then
                                strDefaultAnswer = "Black Exterior w/ Sand Interior"
                            End If
                        ElseIf strM = "Glastra/Wood" And (strGrilleBarSize = "3/4"" Profile Wood Grain" Or strGrilleBarSize = "5/8"" Flat Wood Grain") Then
                            strDefaultAnswer = "Light Wood Grain"
                        End If

                        ' Triple-glazed Glastra/Wood units with the 3/4 profile bi-color bar are
                        ' checked after the model rules and switch the interior side to Rustic.
                        ' Example: Base Cloud gives White Exterior w/ Rustic Interior.
                        If strM = "Glastra/Wood" And strGT = "Triple Glazed" And strGrilleBarSize = "3/4"" Profile Bi-Color" Then
                            If BaseColor = "Cloud" Then
                                strDefaultAnswer = "White Exterior w/ Rustic Interior"
                            ElseIf BaseColor = "Sahara" Then
                                strDefaultAnswer = "Sand Exterior w/ Rustic Interior"
                            End If
                        End If
                    End If
                End If
            ElseIf oQ.BackendName = "Screen Color" OrElse oQ.BackendName = "Screen Track Color" Then
                ' Screen Color and Screen Track Color share these rules and differ only in the
                ' gate ID passed: 125 and 110.
                Dim DynamicDefaultingAnswerID As Integer = 125
                If oQ.BackendName = "Screen Track Color" Then
                    DynamicDefaultingAnswerID = 110
                End If
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, DynamicDefaultingAnswerID) Then
                    ' The long list covers hung, slider, sliding, inswing casement, pocket,
                    ' exterior and sliding door units, plus Ultra or 4500 tilt-turn and 4500
                    ' tilt-slide. These take the screen color from the exterior colors. Any other
                    ' unit goes to the Else branch, which uses interior colors or fixed names.
                    If CC_IsInswingCasement(SourceWindow) OrElse CC_IsInswingFrenchCasement(SourceWindow) OrElse CC_IsDoubleHung(SourceWindow) OrElse CC_IsSingleHung(SourceWindow) _
                    OrElse CC_IsDoubleHungBay(SourceWindow) OrElse CC_IsSingleHungBay(SourceWindow) OrElse CC_IsDoubleSlider(SourceWindow) OrElse CC_IsTripleSlider(SourceWindow) _
                    OrElse CC_IsSingleSlider(SourceWindow) OrElse CC_IsSingleSliding(SourceWindow) OrElse CC_IsDoubleSliding(SourceWindow) OrElse CC_IsTripleSliding(SourceWindow) _
                    OrElse CC_IsQuadSliding(SourceWindow) OrElse CC_IsForgentSlidingWindow(SourceWindow) OrElse CC_IsForgentTripleSlidingWindow(SourceWindow) OrElse CC_IsExteriorDoor(SourceWindow) _
                    OrElse CC_IsSlidingDoor(SourceWindow) OrElse CC_IsPocketWindow(SourceWindow) OrElse (CC_IsTiltTurn(SourceWindow) And CC_IsUltra(SourceWindow)) _
                    OrElse ((CC_IsTiltTurn(SourceWindow) Or CC_IsTiltSlideDoor(SourceWindow)) And CC_Is4500(SourceWindow)) Then
                        Dim strECFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating Frame Color")
                        Dim strECC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating Color")
                        Dim strEFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Color")
                        Dim strEC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color")
                        Dim strEFFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Feature Frame Color")
                        Dim strEFeatureC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Feature Color")
                        Dim strBC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Base Color")
                        Dim strEFFrC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Film Frame Color")
                        Dim blnIsFSC As Boolean = CC_IsFSCSlidingDoor(SourceWindow)
                        Dim strHW As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen")

                        ' Takes the first non-empty of coating frame color (skipped when None),
                        ' coating color, frame color and Exterior Color. Example: coating frame
                        ' None, coating empty and frame Cloud gives Cloud, which the non-vinyl
                        ' rename below turns into White.
                        If strDefaultAnswer = "" And strECFC <> "None" Then strDefaultAnswer = strECFC
                        If strDefaultAnswer = "" Then strDefaultAnswer = strECC
                        If strDefaultAnswer = "" Then strDefaultAnswer = strEFC
                        If strDefaultAnswer = "" Then strDefaultAnswer = strEC

                        ' Non-vinyl exterior color names are translated to screen color names;
                        ' names not listed pass through unchanged.
                        If Not CC_IsVinyl(SourceWindow) Then
                            If strDefaultAnswer = "Midnight" Or strDefaultAnswer = "Onyx" Then
                                strDefaultAnswer = "Coal Black"
                            ElseIf strDefaultAnswer = "Ultra Pure White" Or strDefaultAnswer = "Cloud" Then
                                strDefaultAnswer = "White"
                            ElseIf strDefaultAnswer = "Sahara" Then
                                strDefaultAnswer = "Sand"
                            ElseIf strDefaultAnswer = "Bronze" Then
                                strDefaultAnswer = "Truffle"
                            End If
                        End If

                        ' On non-vinyl units a Primed Latex, Unfinished or KP2 Primed exterior
                        ' finish forces White, overriding the copied color. The finish is read
                        ' from Exterior Finish Type, else Exterior Frame Finish.
                        Dim strEFin As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Finish Type")
                        If strEFin = "" Then
                            strEFin = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish")
                        End If

                        If Not CC_IsVinyl(SourceWindow) Then
                            Select Case strEFin
                                Case "Primed Latex", "Unfinished", "KP2 Primed"
                                    strDefaultAnswer = "White"
                            End Select
                        End If

                        '4500 exterior color=exterior frame color
                        If CC_Is4500(SourceWindow) Then
                            ' 4500 units are overridden by the Screen hardware answer. For a plain
                            ' Screen, Exterior Color, Feature Color, Feature Frame Color, Base
                            ' Color and Exterior Film Frame Color apply in that order, each
                            ' replacing the previous result when its value is listed. Example:
                            ' Exterior White with film frame Bronze gives Bronze.
                            If strHW = "Screen" Then
                                Select Case strEC
                                    Case "White"
                                        strDefaultAnswer = "White"
                                    Case "Beige"
                                        strDefaultAnswer = "Beige"
                                    Case "Sand"
                                        strDefaultAnswer = "Sand"
                                End Select

                                Select Case strEFeatureC
                                    Case "Bronze", "Brown", "Ceylon C-34"
                                        strDefaultAnswer = "Commercial Brown"
                                    Case "Burnt Almond (S)", "Burnt Almond (T)"
                                        strDefaultAnswer = "Sand"
                                    Case "Dark Green", "Green"
                                        strDefaultAnswer = "Hartford Green"
                                    Case "Debert Clay"
                                        strDefaultAnswer = "Beige"
                                    Case "Desert Clay", "Pebble Grey"
                                        strDefaultAnswer = "Sand"
                                    Case "Shadow Black", "Midnight"
                                        strDefaultAnswer = "Black"
                                    Case "Silver"
                                        strDefaultAnswer = "Silver 2604"
                                    Case "White (T)"
                                        strDefaultAnswer = "White"
                                    Case "Choco Brown", "Cream", "Cream White", "Diamond C-0", "Medium Brown", "Red Velvet", "Sable Brown", "Sandlewood"
                                        strDefaultAnswer = "Custom"
                                End Select

                                Select Case strEFFC
                                    Case "Bronze", "Brown", "Ceylon C-34"
                                        strDefaultAnswer = "Commercial Brown"
                                    Case "Burnt Almond (S)", "Burnt Almond (T)"
                                        strDefaultAnswer = "Sand"
                                    Case "Dark Green", "Green"
                                        strDefaultAnswer = "Hartford Green"
                                    Case "Debert Clay"
                                        strDefaultAnswer = "Beige"
                                    Case "Desert Clay", "Pebble Grey"
                                        strDefaultAnswer = "Sand"
                                    Case "Shadow Black", "Midnight"
                                        strDefaultAnswer = "Black"
                                    Case "Silver"
                                        strDefaultAnswer = "Silver 2604"
                                    Case "White (T)"
                                        strDefaultAnswer = "White"
                                    Case "Choco Brown", "Cream", "Cream White", "Diamond C-0", "Medium Brown", "Red Velvet", "Sable Brown", "Sandlewood"
                                        strDefaultAnswer = "Custom"
                                End Select

                                Select Case strBC
                                    Case "Cloud"
                                        strDefaultAnswer = "White"
                                    Case "Sahara"
                                        strDefaultAnswer = "Sand"
                                End Select

                                Select Case strEFFrC
                                    Case "Silver"
                                        strDefaultAnswer = "Silver"
                                    Case "Bronze"
                                        strDefaultAnswer = "Bronze"
                                    Case "Midnight"
                                        strDefaultAnswer = "Black"
                                End Select
                            ElseIf strHW = "Retractable Screen" Then
                                ' Retractable screens use the same order with their own target
                                ' names. For example, Sand or Beige becomes Adobe, and Base Sahara
                                ' becomes Desert Tan instead of Sand.
                                Select Case strEC
                                    Case "White"
                                        strDefaultAnswer = "White"
                                    Case "Beige", "Sand"
                                        strDefaultAnswer = "Adobe"
                                End Select

                                Select Case strEFeatureC
                                    Case "Bronze", "Brown", "Ceylon C-34", "Medium Brown"
                                        strDefaultAnswer = "Brownstone"
                                    Case "Debert Clay", "Desert Clay", "Pebble Grey"
                                        strDefaultAnswer = "Adobe"
                                    Case "Cream White", "White (T)"
                                        strDefaultAnswer = "White"
                                    Case "Sandlewood"
                                        strDefaultAnswer = "Desert Tan"
                                    Case "Burnt Almond (S)", "Burnt Almond (T)", "Choco Brown", "Cream", "Dark Green", "Green", "Diamond C-0", "Red Velvet", "Sable Brown", "Shadow Black", "Silver"
                                        strDefaultAnswer = "Custom"
                                End Select

                                Select Case strEFFC
                                    Case "Bronze", "Brown", "Ceylon C-34", "Medium Brown"
                                        strDefaultAnswer = "Brownstone"
                                    Case "Debert Clay", "Desert Clay", "Pebble Grey"
                                        strDefaultAnswer = "Adobe"
                                    Case "Cream White", "White (T)"
                                        strDefaultAnswer = "White"
                                    Case "Sandlewood"
                                        strDefaultAnswer = "Desert Tan"
                                    Case "Burnt Almond (S)", "Burnt Almond (T)", "Choco Brown", "Cream", "Dark Green", "Green", "Diamond C-0", "Red Velvet", "Sable Brown", "Shadow Black", "Silver"
                                        strDefaultAnswer = "Custom"
                                End Select

                                Select Case strBC
                                    Case "Cloud"
                                        strDefaultAnswer = "White"
                                    Case "Sahara"
                                        strDefaultAnswer = "Desert Tan"
                                End Select

                                Select Case strEFFrC
                                    Case "Silver"
                                        strDefaultAnswer = "Silver"
                                    Case "Bronze"
                                        strDefaultAnswer = "Brownstone"
                                    Case "Midnight"
                                        strDefaultAnswer = "Black"
                                End Select
                            ElseIf strHW = "Sliding Screen" And blnIsFSC And CC_Is4500(SourceWindow) Then
                                ' Sliding screens on FSC sliding doors consult only Base Color and
                                ' a Bronze or Midnight film frame. The next branch, for other 4500
                                ' sliding screens, also maps a Silver film to Silver. Any other
                                ' Screen value leaves the renamed exterior color in place.
                                Select Case strBC
                                    Case "Cloud"
                                        strDefaultAnswer = "White"
                                    Case "Sahara"
                                        strDefaultAnswer = "Sand"
                                End Select
                                Select Case strEFFrC
                                    Case "Bronze"
                                        strDefaultAnswer = "Bronze"
                                    Case "Midnight"
                                        strDefaultAnswer = "Black"
                                End Select


                            ElseIf strHW = "Sliding Screen" And CC_Is4500(SourceWindow) Then

                                Select Case strBC
                                    Case "Cloud"
                                        strDefaultAnswer = "White"
                                    Case "Sahara"
                                        strDefaultAnswer = "Sand"
                                End Select
                                Select Case strEFFrC
                                    Case "Bronze"
                                        strDefaultAnswer = "Bronze"
                                    Case "Midnight"
                                        strDefaultAnswer = "Black"
                                    Case "Silver"
                                        strDefaultAnswer = "Silver"
                                End Select
                            End If
                        ElseIf CC_IsForgent(SourceWindow) Then
                            ' Non-4500 Forgent units in the list use Base Color and then film
                            ' frame color, again overriding the copied value.
                            Select Case strBC

                                Case "Cloud"
                                    strDefaultAnswer = "White"
                                Case "Sahara"
                                    strDefaultAnswer = "Sand"
                            End Select
                            Select Case strEFFrC
                                Case "Midnight"
                                    strDefaultAnswer = "Black"
                                Case "Bronze"
                                    strDefaultAnswer = "Bronze"
                            End Select
                        End If
                    Else
                        ' For units outside the list, vinyl non-Forgent units copy Interior Frame
                        ' Color, then Interior Color, then Exterior Color. Forgent units use
                        ' Rustic for Glastra/Wood, or else the base and film rules. The pleated
                        ' retractable screen test is reached only by non-vinyl, non-Forgent units,
                        ' and all remaining units get Rustic.
                        Dim strHW As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen")
                        If CC_IsVinyl(SourceWindow) And Not CC_IsForgent(SourceWindow) Then
                            Dim strIFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Color")
                            Dim strIC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Color")
                            Dim strEC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color")
                            If strDefaultAnswer = "" Then strDefaultAnswer = strIFC
                            If strDefaultAnswer = "" Then strDefaultAnswer = strIC
                            If strDefaultAnswer = "" Then strDefaultAnswer = strEC
                        ElseIf CC_IsForgent(SourceWindow) Then
                            Dim strM As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
                            Dim strBC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Base Color")
                            Dim strIFFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Film Frame Color")
                            If strM.Contains("Glastra/Wood") Then
                                strDefaultAnswer = "Rustic"
                            Else
                                If strBC = "Cloud" Then
                                    strDefaultAnswer = "White"
                                ElseIf strBC = "Sahara" Then
                                    strDefaultAnswer = "Sand"
                                End If
                                If strIFFC = "Midnight" Then
                                    strDefaultAnswer = "Black"
                                End If
                                If strIFFC = "Bronze" Then
                                    strDefaultAnswer = "Bronze"
                                End If
                            End If
                        ElseIf strHW = "Pleated Retractable Sliding Screen" Then

                            ' The screen type comes from CustomString with
                            ' ReturnPleatedRetractableSlidingScreenType. Two kit values give Black
                            ' and the ZigZag value gives Dark Brown. Any other result leaves the
                            ' default empty.
                            Dim strScreenT As String = CustomString("ReturnPleatedRetractableSlidingScreenType", SourceWindow.ParentCommon, SourceWindow)
                            If strScreenT = "Brio T-Kit" Or strScreenT = "Brio L-Kit" Then
                                strDefaultAnswer = "Black"

                            ElseIf strScreenT = "Genius ZigZag" Then
                                strDefaultAnswer = "Dark Brown"
                            End If
                        Else
                            strDefaultAnswer = "Rustic"
                        End If
                    End If

                End If
            ElseIf oQ.BackendName = "Exterior Astragal Color" Then 'Exterior Astragal Color
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                    ' Astragal color copies the sash color, but a Frame Only unit takes the frame
                    ' color instead, even when that is empty.
                    Dim strESC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Color")
                    Dim strEFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Color")
                    Dim strUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
                    If strDefaultAnswer = "" Then strDefaultAnswer = strESC
                    If strUnitType = "Frame Only" Then strDefaultAnswer = strEFC

                End If
            ElseIf oQ.BackendName = "Combination Color" Then
                ' Combination Color repeats the screen color fallback chain and the primed or
                ' unfinished finish rule, without the color-name translations.
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 125) Then '125
                    Dim strECFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating Frame Color")
                    Dim strECC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating Color")
                    Dim strEFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Color")
                    Dim strEC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color")

                    If strDefaultAnswer = "" And strECFC <> "None" Then strDefaultAnswer = strECFC
                    If strDefaultAnswer = "" Then strDefaultAnswer = strECC
                    If strDefaultAnswer = "" Then strDefaultAnswer = strEFC
                    If strDefaultAnswer = "" Then strDefaultAnswer = strEC

                    Dim strFinType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Finish Type")
                    If strFinType = "" Then
                        strFinType = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish")
                    End If

                    If Not CC_IsVinyl(SourceWindow) Then
                        Select Case strFinType
                            Case "Primed Latex", "Unfinished", "KP2 Primed"
                                strDefaultAnswer = "White"
                        End Select
                    End If
                End If
            ElseIf oQ.BackendName = "Wood Treatment" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then '0
                    ' Wood Treatment is defaulted to Yes whenever gate 0 allows it.
                    strDefaultAnswer = "Yes"
                End If

            ElseIf oQ.BackendName = "Euro Hinge Color" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then '0
                    ' Euro hinge color takes the frame color, then Exterior Color, then Undecided,
                    ' so it is never left empty once the gate passes.
                    Dim strEHC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Color")
                    Dim strEC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color")

                    If strDefaultAnswer = "" Then strDefaultAnswer = strEHC
                    If strDefaultAnswer = "" Then strDefaultAnswer = strEC
                    If strDefaultAnswer = "" Then strDefaultAnswer = "Undecided"
                End If

            ElseIf oQ.BackendName = "Sash Species" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then '0
                    Dim strM As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
                    ' The Craftsman model uses the Q&A defaults; every other model, including an
                    ' empty one, gets Pine.
                    If strM = "Craftsman" Then
                        strDefaultAnswer = "Use Q&A Default Values"
                    Else
                        strDefaultAnswer = "Pine"
                    End If
                End If
            ElseIf oQ.BackendName = "Extension Jamb Species" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 166) Then '166
                    ' Vinyl gives Oak Veneer for the extension jamb species, but Oak for the two
                    ' species questions below. The casing question also excludes Forgent units;
                    ' the jamb-and-board question does not.
                    If CC_IsVinyl(SourceWindow) Then
                        strDefaultAnswer = "Oak Veneer"
                    Else
                        strDefaultAnswer = "Pine"
                    End If
                End If
            ElseIf oQ.BackendName = "Jambliner Cover" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then '0
                    Dim strIC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Color")
                    Dim strIF As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Finish")
                    Dim strIFF As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Finish")
                    Dim strIFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Color")

                    ' And binds tighter than Or, so this reads: Colored Prefinish with a Bright
                    ' White interior or frame color, or K-Kron2 with a White interior or frame
                    ' color, or any primed Interior Finish or Interior Frame Finish. Otherwise the
                    ' default stays empty.
                    If strIFF = "Colored Prefinish" And (strIC = "Bright White" Or strIFC = "Bright White") Or strIFF = "K-Kron2" And (strIC = "White" Or strIFC = "White") Or strIF = "Primed Latex" Or strIF = "KP2 Primed" Or strIF = "Primed" Or strIFF = "Primed Latex" Or strIFF = "KP2 Primed" Or strIFF = "Primed" Then
                        strDefaultAnswer = "Use Q&A Default Values"
                    End If
                End If
            ElseIf oQ.BackendName = "Extension Jamb Color" Then
                ' If gate 1025 passes for a non-Forgent unit, no default is set and gate 284 is
                ' not tried, because the ElseIf runs only when 1025 is refused.
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 1025) Then '1025
                    If CC_IsForgent(SourceWindow) Then
                        Dim strIFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Color")
                        Dim strIC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Color")
                        If strDefaultAnswer = "" Then strDefaultAnswer = strIFC
                        If strDefaultAnswer = "" Then strDefaultAnswer = strIC
                        If strDefaultAnswer = "" Then strDefaultAnswer = "Use Q&A Default Values"
                    End If
                ElseIf DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 284) Then '284
                    ' Vinyl units with an Interior Laminate finish map the laminate interior color
                    ' to the wood name without the Laminate suffix. Other colors stay empty, and
                    ' White Ash Laminate has no case.
                    If CC_IsVinyl(SourceWindow) Then
                        Dim strIF As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Finish")
                        If strIF = "Interior Laminate" Then
                            Dim strIC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Color")
                            Select Case strIC
                                Case "Natural Cherry Laminate"
                                    strDefaultAnswer = "Natural Cherry"
                                Case "Dark Oak Laminate"
                                    strDefaultAnswer = "Dark Oak"
                                Case "Natural Oak Laminate"
                                    strDefaultAnswer = "Natural Oak"
                            End Select
                        End If
                    End If
                End If
            ElseIf oQ.BackendName = "Interior Casing/Accessories Species" Then 'Interior Casing/Accessories Species
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 166) Then '166
                    If CC_IsVinyl(SourceWindow) And Not CC_IsForgent(SourceWindow) Then
                        strDefaultAnswer = "Oak"
                    Else
                        strDefaultAnswer = "Pine"
                    End If
                End If
            ElseIf oQ.BackendName = "Extension Jamb & Head and/or Seat Board Species" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 166) Then '166
                    If CC_IsVinyl(SourceWindow) Then
                        strDefaultAnswer = "Oak"
                    Else
                        strDefaultAnswer = "Pine"
                    End If
                End If
            ElseIf oQ.BackendName = "Pocket Filler Species" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then '0
                    ' Pocket filler and nosing cover species both copy the unit's Species answer,
                    ' else the literal.
                    Dim strSpecies As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Species")
                    If strDefaultAnswer = "" Then strDefaultAnswer = strSpecies
                    If strDefaultAnswer = "" Then strDefaultAnswer = "Use Q&A Default Values"
                End If
            ElseIf oQ.BackendName = "Interior Frame Nosing Cover Species" Then 'Interior Frame Nosing Cover Species
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then '0
                    Dim strSpecies As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Species")
                    If strDefaultAnswer = "" Then strDefaultAnswer = strSpecies
                    If strDefaultAnswer = "" Then strDefaultAnswer = "Use Q&A Default Values"
                End If
            ElseIf oQ.BackendName = "Saddle Material" Then 'Saddle Material
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 170) Then '170
                    Dim strUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
                    Dim strSashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material")
                    ' Only a Fiberglass sash on a Glass Only unit gets None; every other
                    ' combination stays empty.
                    If strSashMaterial = "Fiberglass" And strUnitType = "Glass Only" Then strDefaultAnswer = "None"
                End If
            ElseIf oQ.BackendName = "Weatherstrip Color" Then

                ' Gate 1030 takes priority and sets Black; the detailed rules run only under gate
                ' 205.
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 1030) Then
                    strDefaultAnswer = "Black"

                ElseIf DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 205) Then '205
                    If Not CC_IsVinyl(SourceWindow) Then
                        Dim blnExtDoor As Boolean = CC_IsExteriorDoor(SourceWindow)
                        Dim blnFolding As Boolean = CC_IsFoldingDoorOrWindow(SourceWindow)
                        Dim blnInswing As Boolean = CC_IsInswingCasement(SourceWindow)
                        Dim blnFrenchInswing As Boolean = CC_IsInswingFrenchCasement(SourceWindow)
                        Dim blnIsVistaLuxe As Boolean = CC_IsVistaLuxe(SourceWindow)
                        Dim strUnit As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
                        Dim strHinging As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation")
                        Dim strSashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material")

                        ' Non-vinyl exterior doors, folding units and inswing casements start from
                        ' Beige, which the inner rules may replace.
                        If blnExtDoor Or blnFolding Or blnInswing Or blnFrenchInswing Then
                            strDefaultAnswer = "Beige"
                            ' Precedence groups this as (Operation is Inswing and not VistaLuxe)
                            ' or an inswing casement of either kind.
                            If strHinging = "Inswing" And Not blnIsVistaLuxe Or (blnInswing Or blnFrenchInswing) Then
                                Dim strEFFType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Finish Type")
                                Dim strEColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color")
                                Dim strEFFinish As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish")
                                Dim strEFColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Color")
                                Dim strESFinish As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Finish")
                                Dim strESColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Color")
                                Dim strHing As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging")
                                ' strTemp is Exterior Color, else Exterior Frame Color for most
                                ' units, or Exterior Sash Color for Sash Only and Astragal Only
                                ' units.
                                Dim strTemp As String = strEColor
                                If strTemp = "" And Not (strUnit = "Sash Only" Or strUnit = "Astragal Only") Then
                                    strTemp = strEFColor
                                ElseIf strTemp = "" And (strUnit = "Sash Only" Or strUnit = "Astragal Only") Then
                                    strTemp = strESColor
                                End If
                                ' The unit counts as anodized when Exterior Finish Type is
                                ' Anodized, when the frame finish is Anodized on a unit that is
                                ' not Sash Only or Astragal Only, or when the sash finish is
                                ' Anodized on a unit that is. Anodized units get Black for a Black
                                ' color and Rustic for anything else, including an empty color.
                                If strEFFType = "Anodized" Or Not (strUnit = "Sash Only" Or strUnit = "Astragal Only") And strEFFinish = "Anodized" Or (strUnit = "Sash Only" Or strUnit = "Astragal Only") And strESFinish = "Anodized" Then
                                    If strTemp = "Black" Then
                                        strDefaultAnswer = "Black"
                                    Else
                                        strDefaultAnswer = "Rustic"
                                    End If
                                Else
                                    ' For other finishes the color lists apply only when the
                                    ' answer strTemp was drawn from is non-empty. Dark earth tones
                                    ' give Rustic, black and grey shades give Black, and any other
                                    ' color keeps Beige. Example: Complete Unit, Exterior Color
                                    ' empty and frame Truffle gives Rustic.
                                    If strEColor <> "" Or Not (strUnit = "Sash Only" Or strUnit = "Astragal Only") And strEFColor <> "" Or (strUnit = "Sash Only" Or strUnit = "Astragal Only") And strESColor <> "" Then
                                        Select Case strTemp
                                            Case "Rustic", "Hartford Green", "Chutney", "Juniper", "Autumn Oak", "Dark Forest Green", "Merlot", "MudPie", "Antique Red", "Gingersnap", "Slate", "Truffle", "Silverstorm", "Cosmic Gray", "Driftwood", "Night Sky", "Cafe Noir", "Espresso", "Hazelnut", "Roma", "Nutmeg", "Cider", "Bronze", "Copper Canyon"
                                                strDefaultAnswer = "Rustic"
                                            Case "Coal Black", "Sapphire", "Emerald Isle", "Lunar", "Shale", "Shadow", "Anchor Gray", "Coastal Storm", "Onyx", "Corbeau", "Midnight", "Steel Gray"
                                                strDefaultAnswer = "Black"
                                        End Select
                                    End If
                                End If
                            ElseIf blnIsVistaLuxe Then
                                ' Non-inswing VistaLuxe units among these door types get Black in
                                ' place of Beige.
                                strDefaultAnswer = "Black"
                            End If
                        End If
                    End If
                End If

            ElseIf oQ.BackendName = "Vertical Weatherstrip Color" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 1027) Then '1027 
                    ' Vertical weatherstrip follows the jambliner: Black gives Black, and anything
                    ' else, including empty, gives Beige.
                    Dim strJL As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Jambliner")
                    If strJL = "Black" Then
                        strDefaultAnswer = "Black"
                    Else
                        strDefaultAnswer = "Beige"
                    End If
                End If
            ElseIf oQ.BackendName = "Interlock and Weatherstrip Color" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then '0
                    Dim blnHeritage As Boolean = CC_IsHeritage(SourceWindow)
                    Dim blnClassic As Boolean = CC_IsClassic(SourceWindow)
                    Dim blnUltra As Boolean = CC_IsUltra(SourceWindow)
                    Dim blnVivante As Boolean = CC_IsVistaLuxe(SourceWindow)
                    ' Any one of the four series checks gives Black; other units stay empty.
                    If blnHeritage Or blnUltra Or blnClassic Or blnVivante Then
                        strDefaultAnswer = "Black"
                    End If
                End If
            ElseIf oQ.BackendName = "PTAC Louver Color" Then
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then '0
                    Dim strEC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color")
                    Dim strEFC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Feature Color")
                    Dim strBC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Base Color")
                    Dim strEFFrC As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Film Frame Color")
                    Dim blnIsDevServer As Boolean = CC_IsUserOnDevServer(SourceWindow)
                    ' Louver color applies Exterior Color, Feature Color, Base Color and Exterior
                    ' Film Frame Color in that order, each replacing the earlier result when its
                    ' value is listed. Example: Exterior White with Base Sahara ends with the
                    ' Sahara mapping, Taupe (52), not Bone White (24).
                    Select Case strEC
                        Case "Beige"
                            strDefaultAnswer = "Sandstone Kynar (67)"
                        Case "Sand"
                            strDefaultAnswer = "Taupe Kynar (52)"
                        Case "White"
                            strDefaultAnswer = "Bone White Kynar (24)"
                    End Select
                    Select Case strEFC
                        Case "Bronze", "Brown", "Medium Brown", "Ceylon C-34"
                            strDefaultAnswer = "Dark Bronze Kynar (75)"
                        Case "Choco Brown", "Sable Brown"
                            strDefaultAnswer = "Med Bronze Pearledize (72)"
                        Case "Cream"
                            strDefaultAnswer = "Shelburne Kynar (69)"
                        Case "Cream White"
                            strDefaultAnswer = "Herringbone Kynar (37)"
                        Case "Green", "Dark Green"
                            strDefaultAnswer = "Forest Green Kynar (36)"
                        Case "Desert Clay", "Debert Clay"
                            strDefaultAnswer = "Sandstone Kynar (67)"
                        Case "Diamond C-0"
                            strDefaultAnswer = "Bright Silver Pearledize (88)"
                        Case "Burnt Almond (T)", "Burnt Almond (S)", "Pebble Grey", "Sandlewood"
                            strDefaultAnswer = "Taupe Kynar (52)"
                        Case "Red Velvet"
                            strDefaultAnswer = "Coronado Red Kynar (34)"
                        Case "Shadow Black"
                            strDefaultAnswer = "Black Kynar (89)"
                        Case "Silver"
                            strDefaultAnswer = "Warm Silver Pearledize (96)"
                        Case "White (T)"
                            strDefaultAnswer = "Bone White Kynar (24)"
                        Case "Custom"
                            strDefaultAnswer = "Custom"
                    End Select
                    Select Case strBC
                        Case "Cloud"
                            strDefaultAnswer = "Bone White Kynar (24)"
                        Case "Sahara"
                            strDefaultAnswer = "Taupe Kynar (52)"
                    End Select
                    Select Case strEFFrC
                        Case "Silver"
                            strDefaultAnswer = "Warm Silver Pearledize (96)"
                        Case "Bronze"
                            strDefaultAnswer = "Dark Bronze Kynar (75)"
                        Case "Midnight"
                            strDefaultAnswer = "Black Kynar (89)"
                    End Select
                End If

            ElseIf oQ.BackendName = "Astragal Type" Then 'Astragal Type
                ' Astragal type handles units other than Astragal Only first, then Astragal Only
                ' units.
                If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 142) Then '142
                    Dim strScreen As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen")
                    Dim strUnit As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
                    Dim strHingeType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation")
                    Dim strSashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material")
                    Dim strPanelType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Type")
                    Dim strPanelSash As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Grain")
                    Dim strSash As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Finish")

                    Dim blnIsNewK As Boolean = CC_IsNewKDoorPanels(SourceWindow)
                    Dim bln3WD As Boolean = CC_IsThreeWide(SourceWindow)
                    Dim bln4WD As Boolean = CC_IsFourWide(SourceWindow)
                    Dim blnExteriorSidelite As Boolean = CC_IsExteriorDoor(SourceWindow)
                    Dim strScreenTR As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen Track")

                    If strUnit <> "Astragal Only" Then
                        ' Precedence reads ((Ultra with an Extruded sash) or Classic), combined
                        ' with whether the Screen answer contains Sliding Screen. Heritage and
                        ' Ultra Wood sashes get Wood High Profile only with a sliding screen.
                        ' Heritage Extruded follows the aluminum pattern. Anything else gets the
                        ' literal.
                        If (SourceWindow.SeriesName = "Ultra Series" And strSashMaterial = "Extruded" Or SourceWindow.SeriesName = "Classic Series") And Not strScreen.Contains("Sliding Screen") Then
                            strDefaultAnswer = "Aluminum Low Profile"

                        ElseIf (SourceWindow.SeriesName = "Ultra Series" And strSashMaterial = "Extruded" Or SourceWindow.SeriesName = "Classic Series") And strScreen.Contains("Sliding Screen") Then
                            strDefaultAnswer = "Aluminum High Profile"

                        ElseIf (SourceWindow.SeriesName = "Heritage Series" And strSashMaterial = "Wood" Or SourceWindow.SeriesName = "Ultra Series" And strSashMaterial = "Wood") And strScreen.Contains("Sliding Screen") Then
                            strDefaultAnswer = "Wood High Profile"

                        ElseIf SourceWindow.SeriesName = "Heritage Series" And strSashMaterial = "Extruded" And strScreen.Contains("Sliding Screen") Then
                            strDefaultAnswer = "Aluminum High Profile"

                        ElseIf SourceWindow.SeriesName = "Heritage Series" And strSashMaterial = "Extruded" And Not strScreen.Contains("Sliding Screen") Then
                            strDefaultAnswer = "Aluminum Low Profile"
                        Else
                            strDefaultAnswer = "Use Q&A Default Values"
                        End If

                        ' Three- or four-wide exterior door Frame Only units with Screen Track set
                        ' to Yes replace that choice according to series.
                        If blnExteriorSidelite And strUnit = "Frame Only" And (bln3WD Or bln4WD) Then
                            If SourceWindow.SeriesName = "Ultra Series" And strScreenTR = "Yes" Then
                                strDefaultAnswer = "Aluminum High Profile"
                            ElseIf SourceWindow.SeriesName = "Heritage Series" And strScreenTR = "Yes" Then
                                strDefaultAnswer = "Wood High Profile"
                            End If
                        End If

                        ' New K door panels override everything above. A Smooth grain or K-Kron2
                        ' sash gives high or low aluminum profile depending on the screen;
                        ' anything else gives the literal.
                        If blnIsNewK Then
                            If strPanelSash = "Smooth" Or strSash = "K-Kron2" Then
                                If strScreen.Contains("Sliding Screen") Then
                                    strDefaultAnswer = "Aluminum High Profile"
                                Else
                                    strDefaultAnswer = "Aluminum Low Profile"
                                End If
                            Else
                                strDefaultAnswer = "Use Q&A Default Values"
                            End If
                        End If
                    ElseIf strUnit = "Astragal Only" Then
                        ' For Astragal Only units, an inswing Wood astragal is Wood High Profile.
                        ' Fiberglass units without New K panels depend on series and on whether
                        ' Panel Type contains FW or FEW. New K panels use the same rule as above.
                        If strHingeType = "Inswing" And strSashMaterial = "Wood" And strUnit = "Astragal Only" Then
                            strDefaultAnswer = "Wood High Profile"
                        ElseIf strSashMaterial = "Fiberglass" And Not blnIsNewK Then
                            ' Example: Ultra Series with a Panel Type lacking FW and FEW gives
                            ' Aluminum High Profile. A Panel Type with FW and a K-Kron2 sash gives
                            ' the same. FW with any other sash finish falls to Wood High Profile.
                            If SourceWindow.SeriesName = "Heritage Series" And Not (strPanelType.Contains("FW") Or strPanelType.Contains("FEW")) Then
                                strDefaultAnswer = "Wood High Profile"
                            ElseIf SourceWindow.SeriesName = "Ultra Series" And Not (strPanelType.Contains("FW") Or strPanelType.Contains("FEW")) Then
                                strDefaultAnswer = "Aluminum High Profile"
                            ElseIf (strPanelType.Contains("FW") Or strPanelType.Contains("FEW")) And strSash = "K-Kron2" Then
                                strDefaultAnswer = "Aluminum High Profile"
                            Else
                                strDefaultAnswer = "Wood High Profile"
                            End If
                        ElseIf blnIsNewK Then
                            If strPanelSash = "Smooth" Or strSash = "K-Kron2" Then
                                If strScreen.Contains("Sliding Screen") Then
                                    strDefaultAnswer = "Aluminum High Profile"
                                Else
                                    strDefaultAnswer = "Aluminum Low Profile"
                                End If
                            Else
                                strDefaultAnswer = "Use Q&A Default Values"
                            End If
                        End If
                    Else
                        strDefaultAnswer = "Use Q&A Default Values"
                    End If
                End If
            End If

            ' Reached for every BackendName once the SourceWindow check passes, including names
            ' with no branch above. strDefaultAnswer is empty when no gate passed or no rule
            ' matched.
            DynamicDefaulting_SetDynamicDefault(oQ, strDefaultAnswer)

        End If


    End Sub

#End Region

End Class
