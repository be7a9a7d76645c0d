' Decides which answers of a part-selection question are shown for a unit set up as a component
' part kit, a spring screen conversion kit or a component-part replacement. FilterWhichPiece reads
' the window's classification flags and its "Unit" backend answers once. It then runs a fixed
' series of rules that hide or reveal named answers on the same question object, and later rules
' override earlier ones, so the order of the blocks decides the outcome. Once visibility is
' settled, it hands the question to ValidateCurrentQuestion and then LockUnitComponentPartAnswers,
' so both see the final answer set.
Partial Public Class WindowQuestionFiltering_Unit
    Inherits WeltaRia.VSAPKLibrary

#Region " Private Methods "

    ''' <summary>
    ''' Filters WhichPiece in place for SourceWindow. Although WhichPiece is passed ByRef, the
    ''' reference is never reassigned: only its Visible flag, its answers' Visible flags and, in one
    ''' branch, its CurrentAnswer change. The method returns early, skipping validation and locking,
    ''' when the question is missing or the unit is not a kit or part replacement.
    ''' </summary>
    Private Sub FilterWhichPiece(ByVal SourceWindow As AWindow, _
                           ByRef WhichPiece As Question)

        ' Every later step reads or writes WhichPiece, so a missing question ends the method
        ' before any flag is computed.
        If WhichPiece Is Nothing Then Exit Sub

        ' All classification flags are computed once here and reused by the rules below, so every
        ' rule works from one snapshot of the window. An extra pair of parentheses around
        ' SourceWindow makes Visual Basic pass it as an expression, so a ByRef parameter in a CC_
        ' helper cannot replace the caller's variable.
        Dim IsWS As Boolean = _
            CC_IsComponentPartsWeatherstrip((SourceWindow))
        Dim IsGB As Boolean = _
            CC_IsComponentPartsGlazingBead((SourceWindow))
        Dim IsEJ As Boolean = _
            CC_IsComponentPartsExtensionJambs((SourceWindow))
        Dim IsIC As Boolean = _
            CC_IsComponentPartsIntCasing((SourceWindow))
        Dim IsXC As Boolean = _
            CC_IsComponentPartsExtCasing((SourceWindow))
        Dim IsFC As Boolean = _
            CC_IsComponentPartsFrameComponents((SourceWindow))
        Dim IsSt As Boolean = _
            CC_IsComponentPartsStops((SourceWindow))
        Dim IsOC As Boolean = _
            CC_IsComponentPartsOperatorCover((SourceWindow))
        Dim IsOS As Boolean = _
            CC_IsComponentPartsStopsOperatorCover((SourceWindow))

        ' The hardware, weatherstrip, bead, jamb, casing, frame component, stop and operator cover
        ' flags make up the part categories tested by the visibility gate below. IsVinyl,
        ' IsRadiusHead and IsSpecialGeo drive the material and shape rules near the end.
        Dim IsHW As Boolean = _
            CC_IsComponentPartsHardware((SourceWindow))
        Dim IsVinyl As Boolean = _
            CC_IsVinyl((SourceWindow))
        Dim IsUltra As Boolean = _
            CC_IsUltra((SourceWindow))
        Dim IsRadiusHead As Boolean = _
           CC_IsRadiusHead((SourceWindow))
        Dim IsSpecialGeo As Boolean = _
            CC_IsSpecialGeo((SourceWindow))
        Dim IsExteriorDoor As Boolean = _
            CC_IsExteriorDoor(SourceWindow)
        Dim IsSld As Boolean = _
            CC_IsSlidingDoor((SourceWindow))

        ' The operating-style flags (single hung, double hung, single and double slider, one wide)
        ' and the product-line flags only narrow particular frame component branches, such as the
        ' sash stop cases.
        Dim IsSH As Boolean = _
            CC_IsSingleHung((SourceWindow))
        Dim IsDH As Boolean = _
            CC_IsDoubleHung((SourceWindow))
        Dim IsSSl As Boolean = _
            CC_IsSingleSlider((SourceWindow))
        Dim IsDSl As Boolean = _
            CC_IsDoubleSlider((SourceWindow))
        Dim Is1w As Boolean = _
            CC_IsOneWide((SourceWindow))
        Dim IsLat As Boolean = _
            CC_IsLatitude((SourceWindow))
        Dim IsWINDQUEST As Boolean = _
            CC_IsWindquest((SourceWindow))

        Dim isCasement As Boolean = CC_IsCasementProduct((SourceWindow))

        Dim isFoldingDoorOrWindow As Boolean = CC_IsFoldingDoorOrWindow(SourceWindow)

        Dim isVLDirectSet As Boolean = CC_IsVistaLuxeDirectSet(SourceWindow)

        ' These backend values are compared against exact literal strings below, so if a backend
        ' name changes, the matching rule silently stops firing.
        Dim UnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")

        Dim ComponentPart As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part", True, "")

        Dim Vintage As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage", True, "")

        Dim ReplacementItem As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Item", True, "")

        ' ReplacementPart is tested alongside ComponentPart in the weatherstrip rules, so a
        ' replacement order reaches the same answer sets as a kit order.
        Dim ReplacementPart As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Component Part", True, "")

        ' Only component part kits, spring screen conversion kits and component-part replacement
        ' items go on to be filtered. Any other unit leaves the question exactly as it was, and
        ' neither ValidateCurrentQuestion nor LockUnitComponentPartAnswers is called for it.
        If UnitType <> "Component Part Kit" And _
           UnitType <> "Spring Screen Conversion Kit" And _
           ReplacementItem <> "Component Part Kit" Then Exit Sub

        If ComponentPart = "Hardware" Then
            WhichPiece.Visible = False
        End If

        ' Makes the question visible as a baseline. The hardware and category checks that follow
        ' can hide it again.
        If UnitType = "Component Part Kit" Or _
           UnitType = "Spring Screen Conversion Kit" Or _
           ReplacementItem = "Component Part Kit" Then
            WhichPiece.Visible = True
        End If

        ' Hardware parts get no piece choice, whatever the unit type.
        If IsHW Then WhichPiece.Visible = False

        ' When the unit falls in none of the listed part categories, the question is hidden. The
        ' answer-level rules below still run on it, but the question stays hidden, because nothing
        ' later sets WhichPiece.Visible back to True.
        If Not IsEJ And _
           Not IsGB And _
           Not IsIC And _
           Not IsWS And _
           Not IsXC And _
           Not IsFC And _
           Not IsSt And _
           Not IsOC And _
           Not IsOS And _
           Not IsHW Then

            WhichPiece.Visible = False

        End If

        'Added 7/31/2015 Case 380932 - Disable sash stop head and sides part for production
        'changed when the Bead filter was removed - 8/7/2015

        If isVLDirectSet And IsSt Then
            ' When both isVLDirectSet and IsSt hold, Top, Bottom, Side and both head/side
            ' combinations are hidden. Each answer lookup is tested against Nothing before use, a
            ' pattern repeated throughout, so an answer the question does not carry is simply
            ' skipped instead of being dereferenced.
            If Not WhichPiece.Answers("Top") Is Nothing Then
                WhichPiece.Answers("Top").Visible = False
            End If
            If Not WhichPiece.Answers("Bottom") Is Nothing Then
                WhichPiece.Answers("Bottom").Visible = False
            End If
            If Not WhichPiece.Answers("Head and Sides") Is Nothing Then
                WhichPiece.Answers("Head and Sides").Visible = False
            End If
            If Not WhichPiece.Answers("Head and Side") Is Nothing Then
                WhichPiece.Answers("Head and Side").Visible = False
            End If
            If Not WhichPiece.Answers("Side") Is Nothing Then
                WhichPiece.Answers("Side").Visible = False
            End If
        End If

        ' From here to the final IsFC branch, only the first matching condition applies. Extension
        ' jambs and casings lose Top, Bottom, Side and the head/side combinations. Sill is also
        ' hidden here for exterior doors and folding units, while sliding doors lose their Sill in
        ' a separate rule further down.
        If IsEJ Or IsIC Or IsXC Then
            If Not WhichPiece.Answers("Top") Is Nothing Then
                WhichPiece.Answers("Top").Visible = False
            End If
            If Not WhichPiece.Answers("Bottom") Is Nothing Then
                WhichPiece.Answers("Bottom").Visible = False
            End If
            If Not WhichPiece.Answers("Head and Sides") Is Nothing Then
                WhichPiece.Answers("Head and Sides").Visible = False
            End If
            If Not WhichPiece.Answers("Head and Side") Is Nothing Then
                WhichPiece.Answers("Head and Side").Visible = False
            End If
            If Not WhichPiece.Answers("Side") Is Nothing Then
                WhichPiece.Answers("Side").Visible = False
            End If
            If IsExteriorDoor Or isFoldingDoorOrWindow Then
                If Not WhichPiece.Answers("Sill") Is Nothing Then
                    WhichPiece.Answers("Sill").Visible = False
                End If
            End If
        ElseIf IsGB And IsVinyl Or IsWS And IsVinyl Then
            ' The condition reads as (IsGB And IsVinyl) Or (IsWS And IsVinyl), because And binds
            ' tighter than Or. Vinyl bead or weatherstrip therefore offers only Complete Set.
            ' HideAllAnswers clears every answer first, so the lines that follow act as a
            ' whitelist.
            WhichPiece.HideAllAnswers()
            If Not WhichPiece.Answers("Complete Set") Is Nothing Then
                WhichPiece.Answers("Complete Set").Visible = True
            End If
        ElseIf IsFC And ComponentPart = "Balance Cover" Then
            ' For a Balance Cover, hiding Head, Sill, Top, Bottom, Side and the head/side answers
            ' leaves Left, Right and Complete Set among the answers this method names.
            If Not WhichPiece.Answers("Head") Is Nothing Then
                WhichPiece.Answers("Head").Visible = False
            End If
            If Not WhichPiece.Answers("Sill") Is Nothing Then
                WhichPiece.Answers("Sill").Visible = False
            End If
            If Not WhichPiece.Answers("Top") Is Nothing Then
                WhichPiece.Answers("Top").Visible = False
            End If
            If Not WhichPiece.Answers("Bottom") Is Nothing Then
                WhichPiece.Answers("Bottom").Visible = False
            End If
            If Not WhichPiece.Answers("Head and Sides") Is Nothing Then
                WhichPiece.Answers("Head and Sides").Visible = False
            End If
            If Not WhichPiece.Answers("Head and Side") Is Nothing Then
                WhichPiece.Answers("Head and Side").Visible = False
            End If
            If Not WhichPiece.Answers("Side") Is Nothing Then
                WhichPiece.Answers("Side").Visible = False
            End If
        ElseIf IsFC And ComponentPart = "Head Adapter" Then
            ' For a Head Adapter, every named answer except Head is hidden, so Head is the only
            ' one of them still offered.
            If Not WhichPiece.Answers("Sill") Is Nothing Then
                WhichPiece.Answers("Sill").Visible = False
            End If
            If Not WhichPiece.Answers("Top") Is Nothing Then
                WhichPiece.Answers("Top").Visible = False
            End If
            If Not WhichPiece.Answers("Bottom") Is Nothing Then
                WhichPiece.Answers("Bottom").Visible = False
            End If
            If Not WhichPiece.Answers("Left") Is Nothing Then
                WhichPiece.Answers("Left").Visible = False
            End If
            If Not WhichPiece.Answers("Right") Is Nothing Then
                WhichPiece.Answers("Right").Visible = False
            End If
            If Not WhichPiece.Answers("Complete Set") Is Nothing Then
                WhichPiece.Answers("Complete Set").Visible = False
            End If
            If Not WhichPiece.Answers("Head and Sides") Is Nothing Then
                WhichPiece.Answers("Head and Sides").Visible = False
            End If
            If Not WhichPiece.Answers("Head and Side") Is Nothing Then
                WhichPiece.Answers("Head and Side").Visible = False
            End If
            If Not WhichPiece.Answers("Side") Is Nothing Then
                WhichPiece.Answers("Side").Visible = False
            End If
        ElseIf IsFC And ComponentPart = "Sash Stop" And IsLat And IsDSl Then
            ' Latitude double-slider sash stops are tested before the general Latitude sash stop
            ' branch below. If the two were swapped, this case would never be reached, because the
            ' broader condition would match first. Here Head and Sill are hidden too, leaving
            ' Left, Right and Complete Set.
            If Not WhichPiece.Answers("Top") Is Nothing Then
                WhichPiece.Answers("Top").Visible = False
            End If
            If Not WhichPiece.Answers("Bottom") Is Nothing Then
                WhichPiece.Answers("Bottom").Visible = False
            End If
            If Not WhichPiece.Answers("Head") Is Nothing Then
                WhichPiece.Answers("Head").Visible = False
            End If
            If Not WhichPiece.Answers("Sill") Is Nothing Then
                WhichPiece.Answers("Sill").Visible = False
            End If
            If Not WhichPiece.Answers("Head and Sides") Is Nothing Then
                WhichPiece.Answers("Head and Sides").Visible = False
            End If
            If Not WhichPiece.Answers("Head and Side") Is Nothing Then
                WhichPiece.Answers("Head and Side").Visible = False
            End If
            If Not WhichPiece.Answers("Side") Is Nothing Then
                WhichPiece.Answers("Side").Visible = False
            End If
        ElseIf IsFC And ComponentPart = "Sash Stop" And IsLat Then
            ' Other Latitude sash stops keep Head, Sill, Left, Right and Complete Set. Only Top,
            ' Bottom, Side and the head/side combinations are hidden.
            If Not WhichPiece.Answers("Top") Is Nothing Then
                WhichPiece.Answers("Top").Visible = False
            End If
            If Not WhichPiece.Answers("Bottom") Is Nothing Then
                WhichPiece.Answers("Bottom").Visible = False
            End If
            If Not WhichPiece.Answers("Head and Sides") Is Nothing Then
                WhichPiece.Answers("Head and Sides").Visible = False
            End If
            If Not WhichPiece.Answers("Head and Side") Is Nothing Then
                WhichPiece.Answers("Head and Side").Visible = False
            End If
            If Not WhichPiece.Answers("Side") Is Nothing Then
                WhichPiece.Answers("Side").Visible = False
            End If
        ElseIf IsFC And ComponentPart = "Screen Track" And IsSld And IsVinyl Then
            ' For example, a vinyl sliding door whose ComponentPart is "Screen Track" reaches this
            ' branch: all answers are cleared, and Sill is the single answer shown again.
            WhichPiece.HideAllAnswers()
            If Not WhichPiece.Answers("Sill") Is Nothing Then
                WhichPiece.Answers("Sill").Visible = True
            End If
        ElseIf IsFC And ComponentPart = "Screen Channel" And IsSld And Not IsVinyl Then
            ' Non-vinyl sliding door screen channel is rebuilt from an empty list with Head, Left,
            ' Right and Complete Set.
            WhichPiece.HideAllAnswers()
            If Not WhichPiece.Answers("Head") Is Nothing Then
                WhichPiece.Answers("Head").Visible = True
            End If
            If Not WhichPiece.Answers("Left") Is Nothing Then
                WhichPiece.Answers("Left").Visible = True
            End If
            If Not WhichPiece.Answers("Right") Is Nothing Then
                WhichPiece.Answers("Right").Visible = True
            End If
            If Not WhichPiece.Answers("Complete Set") Is Nothing Then
                WhichPiece.Answers("Complete Set").Visible = True
            End If
            'Begin Window Quest Case 597291 Casement bottom sash doesn't require a 'Sash Stop' part number be in TIMS
        ElseIf IsFC And ComponentPart = "Sash Stop" And IsWINDQUEST And (IsSH Or IsSSl Or IsDH) Then
            ' Reached only when no earlier branch, including both Latitude sash stop cases,
            ' matched. For IsWINDQUEST single hung, single slider or double hung units, Head,
            ' Left, Right and Complete Set remain among the named answers.
            If Not WhichPiece.Answers("Top") Is Nothing Then
                WhichPiece.Answers("Top").Visible = False
            End If
            If Not WhichPiece.Answers("Bottom") Is Nothing Then
                WhichPiece.Answers("Bottom").Visible = False
            End If
            If Not WhichPiece.Answers("Sill") Is Nothing Then
                WhichPiece.Answers("Sill").Visible = False
            End If
            If Not WhichPiece.Answers("Head and Sides") Is Nothing Then
                WhichPiece.Answers("Head and Sides").Visible = False
            End If
            If Not WhichPiece.Answers("Head and Side") Is Nothing Then
                WhichPiece.Answers("Head and Side").Visible = False
            End If
            If Not WhichPiece.Answers("Side") Is Nothing Then
                WhichPiece.Answers("Side").Visible = False
            End If
        ElseIf IsFC And ComponentPart = "Extension Jamb Base" And IsSld Then
            'Added 07/31/2007 Case 380932
            If Not WhichPiece.Answers("Top") Is Nothing Then
                ' Sliding door extension jamb base hides the same answers as the sash stop branch
                ' above, so Head, Left, Right and Complete Set stay available.
                WhichPiece.Answers("Top").Visible = False
            End If
            If Not WhichPiece.Answers("Bottom") Is Nothing Then
                WhichPiece.Answers("Bottom").Visible = False
            End If
            If Not WhichPiece.Answers("Sill") Is Nothing Then
                WhichPiece.Answers("Sill").Visible = False
            End If
            If Not WhichPiece.Answers("Head and Sides") Is Nothing Then
                WhichPiece.Answers("Head and Sides").Visible = False
            End If
            If Not WhichPiece.Answers("Head and Side") Is Nothing Then
                WhichPiece.Answers("Head and Side").Visible = False
            End If
            If Not WhichPiece.Answers("Side") Is Nothing Then
                WhichPiece.Answers("Side").Visible = False
            End If

        ElseIf IsFC And ComponentPart = "Interior Stop" And IsSld And Not Is1w Then
            ' Sliding door interior stop on a unit that is not one wide hides Top, Bottom, Sill,
            ' Side and the head/side combinations.
            If Not WhichPiece.Answers("Top") Is Nothing Then
                WhichPiece.Answers("Top").Visible = False
            End If
            If Not WhichPiece.Answers("Bottom") Is Nothing Then
                WhichPiece.Answers("Bottom").Visible = False
            End If
            If Not WhichPiece.Answers("Head and Sides") Is Nothing Then
                WhichPiece.Answers("Head and Sides").Visible = False
            End If
            If Not WhichPiece.Answers("Head and Side") Is Nothing Then
                WhichPiece.Answers("Head and Side").Visible = False
            End If
            If Not WhichPiece.Answers("Sill") Is Nothing Then
                WhichPiece.Answers("Sill").Visible = False
            End If
            If Not WhichPiece.Answers("Side") Is Nothing Then
                WhichPiece.Answers("Side").Visible = False
            End If
        ElseIf IsFC And (ComponentPart = "Interior Stop" Or _
                         ComponentPart = "Blindstop") And IsSld And Is1w Then

            ' The one-wide case also covers Blindstop, and it hides the same answers as the
            ' interior stop branch above.
            If Not WhichPiece.Answers("Top") Is Nothing Then
                WhichPiece.Answers("Top").Visible = False
            End If
            If Not WhichPiece.Answers("Bottom") Is Nothing Then
                WhichPiece.Answers("Bottom").Visible = False
            End If
            If Not WhichPiece.Answers("Head and Sides") Is Nothing Then
                WhichPiece.Answers("Head and Sides").Visible = False
            End If
            If Not WhichPiece.Answers("Head and Side") Is Nothing Then
                WhichPiece.Answers("Head and Side").Visible = False
            End If
            If Not WhichPiece.Answers("Sill") Is Nothing Then
                WhichPiece.Answers("Sill").Visible = False
            End If
            If Not WhichPiece.Answers("Side") Is Nothing Then
                WhichPiece.Answers("Side").Visible = False
            End If
        ElseIf IsSld And (ComponentPart = "Parting Stop" Or _
                          ComponentPart = "Parting Stop Base" Or _
                          ComponentPart = "Parting Stop Cap") Then

            ' Sliding door parting stops drop Top, Bottom, Sill, Left, Right, Complete Set and
            ' "Head and Sides", leaving "Head and Side", Head and Side. IsFC is not required here,
            ' so this branch also catches other categories with these part names that no earlier
            ' branch took.
            If Not WhichPiece.Answers("Top") Is Nothing Then
                WhichPiece.Answers("Top").Visible = False
            End If
            If Not WhichPiece.Answers("Bottom") Is Nothing Then
                WhichPiece.Answers("Bottom").Visible = False
            End If
            If Not WhichPiece.Answers("Head and Sides") Is Nothing Then
                WhichPiece.Answers("Head and Sides").Visible = False
            End If
            If Not WhichPiece.Answers("Sill") Is Nothing Then
                WhichPiece.Answers("Sill").Visible = False
            End If
            If Not WhichPiece.Answers("Left") Is Nothing Then
                WhichPiece.Answers("Left").Visible = False
            End If
            If Not WhichPiece.Answers("Right") Is Nothing Then
                WhichPiece.Answers("Right").Visible = False
            End If
            If Not WhichPiece.Answers("Complete Set") Is Nothing Then
                WhichPiece.Answers("Complete Set").Visible = False
            End If

            ' Complete Set was just hidden, so a current answer of Complete Set would point at an
            ' invisible choice. In that case the current answer moves to "Head and Side", when the
            ' question has that answer. This is the only place the method assigns CurrentAnswer
            ' itself.
            If Not WhichPiece Is Nothing Then
                If Not WhichPiece.CurrentAnswer Is Nothing Then
                    If WhichPiece.CurrentAnswerBackendName = "Complete Set" Then
                        If Not WhichPiece.Answers("Head and Side") Is Nothing Then
                            WhichPiece.CurrentAnswer = WhichPiece.Answers("Head and Side")
                        End If
                    End If
                End If
            End If
        ElseIf IsFC Then
            ' Any other frame component part is left with no visible answers. The question itself
            ' may still be visible.
            WhichPiece.HideAllAnswers()
        End If

        ' Runs after the chain, so it applies on top of whichever branch matched. Stops and
        ' stop/operator cover parts lose Top, Bottom, Side and the head/side combinations, except
        ' on spring screen conversion kits, which the next block handles.
        If (IsSt Or IsOS) And Not UnitType = "Spring Screen Conversion Kit" Then
            If Not WhichPiece.Answers("Top") Is Nothing Then
                WhichPiece.Answers("Top").Visible = False
            End If
            If Not WhichPiece.Answers("Bottom") Is Nothing Then
                WhichPiece.Answers("Bottom").Visible = False
            End If
            If Not WhichPiece.Answers("Head and Sides") Is Nothing Then
                WhichPiece.Answers("Head and Sides").Visible = False
            End If
            If Not WhichPiece.Answers("Head and Side") Is Nothing Then
                WhichPiece.Answers("Head and Side").Visible = False
            End If
            If Not WhichPiece.Answers("Side") Is Nothing Then
                WhichPiece.Answers("Side").Visible = False
            End If
        End If

        ' Overrides everything above for spring screen conversion kits, leaving Complete Set as
        ' the only answer. The bead, weatherstrip, sill and shape rules below can still change the
        ' list.
        If UnitType = "Spring Screen Conversion Kit" Then
            WhichPiece.HideAllAnswers()
            If Not WhichPiece.Answers("Complete Set") Is Nothing Then
                WhichPiece.Answers("Complete Set").Visible = True
            End If
        End If

        ' Glazing bead with ComponentPart "Bead for All" is limited to Complete Set. For non-vinyl
        ' bead, the next block rebuilds the list anyway.
        If IsGB And ComponentPart = "Bead for All" Then
            WhichPiece.HideAllAnswers()
            If Not WhichPiece.Answers("Complete Set") Is Nothing Then
                WhichPiece.Answers("Complete Set").Visible = True
            End If
        End If

        ' Non-vinyl glazing bead replaces the whole list with Horizontal, Vertical, Complete Set,
        ' Top, Bottom, Left and Right. Every other unit, vinyl bead included, has Horizontal and
        ' Vertical hidden by the Else branch, so those two answers can only be visible for
        ' non-vinyl glazing bead.
        If IsGB And Not IsVinyl Then

            WhichPiece.HideAllAnswers()
            If Not WhichPiece.Answers("Horizontal") Is Nothing Then
                WhichPiece.Answers("Horizontal").Visible = True
            End If
            If Not WhichPiece.Answers("Vertical") Is Nothing Then
                WhichPiece.Answers("Vertical").Visible = True
            End If
            If Not WhichPiece.Answers("Complete Set") Is Nothing Then
                WhichPiece.Answers("Complete Set").Visible = True
            End If
            If Not WhichPiece.Answers("Top") Is Nothing Then
                WhichPiece.Answers("Top").Visible = True
            End If
            If Not WhichPiece.Answers("Bottom") Is Nothing Then
                WhichPiece.Answers("Bottom").Visible = True
            End If
            If Not WhichPiece.Answers("Left") Is Nothing Then
                WhichPiece.Answers("Left").Visible = True
            End If
            If Not WhichPiece.Answers("Right") Is Nothing Then
                WhichPiece.Answers("Right").Visible = True
            End If
        Else
            If Not WhichPiece.Answers("Horizontal") Is Nothing Then
                WhichPiece.Answers("Horizontal").Visible = False
            End If
            If Not WhichPiece.Answers("Vertical") Is Nothing Then
                WhichPiece.Answers("Vertical").Visible = False
            End If
        End If

        ' Non-vinyl weatherstrip is rebuilt according to product style. Casement is tested first,
        ' then sliding door, then folding door or window, so a unit matching more than one style
        ' uses the earliest. A non-vinyl weatherstrip unit matching none of the three keeps its
        ' earlier answers.
        If IsWS And Not IsVinyl Then

            If isCasement Then

                WhichPiece.HideAllAnswers()
                ' Casement frame weatherstrip gives non-Ultra units "Head and Sides" plus Sill,
                ' and Ultra units Complete Set, Sill and Head. Sash weatherstrip gets Complete Set
                ' only, and any other part is left with an empty list after HideAllAnswers.
                If (ComponentPart = "Frame Weatherstrip" Or ReplacementPart = "Frame Weatherstrip") And Not IsUltra Then
                    If Not WhichPiece.Answers("Head and Sides") Is Nothing Then
                        WhichPiece.Answers("Head and Sides").Visible = True
                    End If
                    If Not WhichPiece.Answers("Sill") Is Nothing Then
                        WhichPiece.Answers("Sill").Visible = True
                    End If
                ElseIf (ComponentPart = "Frame Weatherstrip" Or ReplacementPart = "Frame Weatherstrip") And IsUltra Then
                    If Not WhichPiece.Answers("Complete Set") Is Nothing Then
                        WhichPiece.Answers("Complete Set").Visible = True
                    End If
                    If Not WhichPiece.Answers("Sill") Is Nothing Then
                        WhichPiece.Answers("Sill").Visible = True
                    End If
                    If Not WhichPiece.Answers("Head") Is Nothing Then
                        WhichPiece.Answers("Head").Visible = True
                    End If

                ElseIf ComponentPart = "Sash Weatherstrip" Or ReplacementPart = "Sash Weatherstrip" Then
                    If Not WhichPiece.Answers("Complete Set") Is Nothing Then
                        WhichPiece.Answers("Complete Set").Visible = True
                    End If
                End If

            ElseIf IsSld Then

                ' Sliding door frame weatherstrip shows "Head and Side", "Head" and "Side". Sill
                ' is added only when Vintage is exactly "Pre-#306". Any other weatherstrip part on
                ' a sliding door ends with no visible answers.
                WhichPiece.HideAllAnswers()
                'updated 8/30/2013 - Case 524651 - Weatherstrip Sill section should now be visible for Sliding door aluminum components
                If ComponentPart = "Frame Weatherstrip" Or ReplacementPart = "Frame Weatherstrip" Then
                    If Not WhichPiece.Answers("Head and Side") Is Nothing Then
                        WhichPiece.Answers("Head and Side").Visible = True
                    End If
                    If Not WhichPiece.Answers("Head") Is Nothing Then
                        WhichPiece.Answers("Head").Visible = True
                    End If
                    If Not WhichPiece.Answers("Side") Is Nothing Then
                        WhichPiece.Answers("Side").Visible = True
                    End If
                    ''Added check for pre-#306 weatherstrip to add sill part for 982 product
                    If Vintage = "Pre-#306" Then
                        If Not WhichPiece.Answers("Sill") Is Nothing Then
                            WhichPiece.Answers("Sill").Visible = True
                        End If
                    End If
                End If
            ElseIf isFoldingDoorOrWindow Then
                ' Folding units with frame weatherstrip get Head, Side, Complete Set and Sill.
                ' Other folding weatherstrip parts end with an empty list.
                WhichPiece.HideAllAnswers()
                If ComponentPart = "Frame Weatherstrip" Or ReplacementPart = "Frame Weatherstrip" Then
                    If Not WhichPiece.Answers("Head") Is Nothing Then
                        WhichPiece.Answers("Head").Visible = True
                    End If
                    If Not WhichPiece.Answers("Side") Is Nothing Then
                        WhichPiece.Answers("Side").Visible = True
                    End If
                    If Not WhichPiece.Answers("Complete Set") Is Nothing Then
                        WhichPiece.Answers("Complete Set").Visible = True
                    End If
                    If Not WhichPiece.Answers("Sill") Is Nothing Then
                        WhichPiece.Answers("Sill").Visible = True
                    End If
                End If
            End If
        End If

        ' Jambs and casings on sliding and exterior doors lose Sill here, after the bead and
        ' weatherstrip rules. The first branch of the chain hid Sill only for exterior doors and
        ' folding units, so this is where sliding doors lose it.
        If (IsSld Or IsExteriorDoor) And (IsEJ Or IsXC Or IsIC) Then
            If Not WhichPiece.Answers("Sill") Is Nothing Then
                WhichPiece.Answers("Sill").Visible = False
            End If
        End If

        ' Radius Piece Only is withdrawn from every unit without a radius head. Both radius blocks
        ' below require IsRadiusHead, and the special geometry blocks never show this answer, so
        ' nothing shows it again for such a unit.
        If Not IsRadiusHead Then
            If Not WhichPiece.Answers("Radius Piece Only") Is Nothing Then
                WhichPiece.Answers("Radius Piece Only").Visible = False
            End If
        End If

        ' Vinyl radius-head units are reduced to Radius Piece Only and Complete Set, discarding
        ' whatever the category rules above produced.
        If IsRadiusHead And IsVinyl Then
            WhichPiece.HideAllAnswers()
            If Not WhichPiece.Answers("Radius Piece Only") Is Nothing Then
                WhichPiece.Answers("Radius Piece Only").Visible = True
            End If
            If Not WhichPiece.Answers("Complete Set") Is Nothing Then
                WhichPiece.Answers("Complete Set").Visible = True
            End If
        End If

        ' Vinyl special geometry units get Complete Set alone. This block runs after the
        ' radius-head block, so a vinyl unit flagged as both radius head and special geometry ends
        ' with only Complete Set.
        If IsSpecialGeo And IsVinyl Then
            WhichPiece.HideAllAnswers()
            If Not WhichPiece.Answers("Complete Set") Is Nothing Then
                WhichPiece.Answers("Complete Set").Visible = True
            End If
        End If

        ' Non-vinyl shaped units are filtered by SourceWindow.Shape. Each Select Case is a
        ' separate statement, so a shape listed in two of them passes through both, in order.
        If Not IsVinyl Then

            If IsSpecialGeo Then
                ' Vertical and seven-sided octagons offer Complete Set, Sill, Left and Right.
                Select Case SourceWindow.Shape
                    Case WindowTypes.OctagonVertical, WindowTypes.Octagon7Sided
                        WhichPiece.HideAllAnswers()
                        If Not WhichPiece.Answers("Complete Set") Is Nothing Then
                            WhichPiece.Answers("Complete Set").Visible = True
                        End If
                        If Not WhichPiece.Answers("Sill") Is Nothing Then
                            WhichPiece.Answers("Sill").Visible = True
                        End If
                        If Not WhichPiece.Answers("Left") Is Nothing Then
                            WhichPiece.Answers("Left").Visible = True
                        End If
                        If Not WhichPiece.Answers("Right") Is Nothing Then
                            WhichPiece.Answers("Right").Visible = True
                        End If
                End Select

                ' Square and diamond octagons and pentagons offer the same set, plus Head.
                Select Case SourceWindow.Shape
                    Case WindowTypes.OctagonSquare, WindowTypes.OctagonDiamond, WindowTypes.Pentagon
                        WhichPiece.HideAllAnswers()
                        If Not WhichPiece.Answers("Complete Set") Is Nothing Then
                            WhichPiece.Answers("Complete Set").Visible = True
                        End If
                        If Not WhichPiece.Answers("Sill") Is Nothing Then
                            WhichPiece.Answers("Sill").Visible = True
                        End If
                        If Not WhichPiece.Answers("Left") Is Nothing Then
                            WhichPiece.Answers("Left").Visible = True
                        End If
                        If Not WhichPiece.Answers("Right") Is Nothing Then
                            WhichPiece.Answers("Right").Visible = True
                        End If
                        If Not WhichPiece.Answers("Head") Is Nothing Then
                            WhichPiece.Answers("Head").Visible = True
                        End If
                End Select
            End If

            If IsRadiusHead Then

                ' Quarter-round radius heads offer Complete Set, Side, Radius Piece Only and Sill.
                Select Case SourceWindow.Shape
                    Case WindowTypes.QtrRnd
                        WhichPiece.HideAllAnswers()
                        If Not WhichPiece.Answers("Complete Set") Is Nothing Then
                            WhichPiece.Answers("Complete Set").Visible = True
                        End If
                        If Not WhichPiece.Answers("Side") Is Nothing Then
                            WhichPiece.Answers("Side").Visible = True
                        End If
                        If Not WhichPiece.Answers("Radius Piece Only") Is Nothing Then
                            WhichPiece.Answers("Radius Piece Only").Visible = True
                        End If
                        If Not WhichPiece.Answers("Sill") Is Nothing Then
                            WhichPiece.Answers("Sill").Visible = True
                        End If
                End Select

                ' Quarter-octagon units offer Complete Set, Radius Piece Only, Left, Right and
                ' Sill.
                Select Case SourceWindow.Shape
                    Case WindowTypes.QtrOct
                        WhichPiece.HideAllAnswers()
                        If Not WhichPiece.Answers("Complete Set") Is Nothing Then
                            WhichPiece.Answers("Complete Set").Visible = True
                        End If
                        If Not WhichPiece.Answers("Radius Piece Only") Is Nothing Then
                            WhichPiece.Answers("Radius Piece Only").Visible = True
                        End If
                        If Not WhichPiece.Answers("Left") Is Nothing Then
                            WhichPiece.Answers("Left").Visible = True
                        End If
                        If Not WhichPiece.Answers("Right") Is Nothing Then
                            WhichPiece.Answers("Right").Visible = True
                        End If
                        If Not WhichPiece.Answers("Sill") Is Nothing Then
                            WhichPiece.Answers("Sill").Visible = True
                        End If
                End Select

                ' Quarter-pentagon units offer Complete Set, Radius Piece Only and Sill.
                Select Case SourceWindow.Shape
                    Case WindowTypes.QtrPent
                        WhichPiece.HideAllAnswers()
                        If Not WhichPiece.Answers("Complete Set") Is Nothing Then
                            WhichPiece.Answers("Complete Set").Visible = True
                        End If
                        If Not WhichPiece.Answers("Radius Piece Only") Is Nothing Then
                            WhichPiece.Answers("Radius Piece Only").Visible = True
                        End If
                        If Not WhichPiece.Answers("Sill") Is Nothing Then
                            WhichPiece.Answers("Sill").Visible = True
                        End If
                End Select

                ' ThreeSixteenths uses the same list as the quarter-octagon case.
                Select Case SourceWindow.Shape
                    Case WindowTypes.ThreeSixteenths
                        WhichPiece.HideAllAnswers()
                        If Not WhichPiece.Answers("Complete Set") Is Nothing Then
                            WhichPiece.Answers("Complete Set").Visible = True
                        End If
                        If Not WhichPiece.Answers("Radius Piece Only") Is Nothing Then
                            WhichPiece.Answers("Radius Piece Only").Visible = True
                        End If
                        If Not WhichPiece.Answers("Left") Is Nothing Then
                            WhichPiece.Answers("Left").Visible = True
                        End If
                        If Not WhichPiece.Answers("Right") Is Nothing Then
                            WhichPiece.Answers("Right").Visible = True
                        End If
                        If Not WhichPiece.Answers("Sill") Is Nothing Then
                            WhichPiece.Answers("Sill").Visible = True
                        End If
                End Select

                ' TrapBowV3 appears here and again two blocks down. For example, a non-vinyl
                ' radius-head TrapBowV3 unit is first rebuilt here to Complete Set, Radius Piece
                ' Only, Sill and Side. The trapezoid-bow block then hides Head, which is already
                ' hidden, and shows Radius Piece Only again, so the second pass leaves the list
                ' unchanged.
                Select Case SourceWindow.Shape
                    Case WindowTypes.TwoSegBow, WindowTypes.TrapBowV3
                        WhichPiece.HideAllAnswers()
                        If Not WhichPiece.Answers("Complete Set") Is Nothing Then
                            WhichPiece.Answers("Complete Set").Visible = True
                        End If
                        If Not WhichPiece.Answers("Radius Piece Only") Is Nothing Then
                            WhichPiece.Answers("Radius Piece Only").Visible = True
                        End If
                        If Not WhichPiece.Answers("Sill") Is Nothing Then
                            WhichPiece.Answers("Sill").Visible = True
                        End If
                        If Not WhichPiece.Answers("Side") Is Nothing Then
                            WhichPiece.Answers("Side").Visible = True
                        End If
                End Select

                ' This block and the next two do not call HideAllAnswers, so they only adjust the
                ' list left by earlier rules: Head is removed and Radius Piece Only is added. For
                ' example, a non-vinyl glazing bead eyebrow unit keeps Horizontal, Vertical,
                ' Complete Set, Top, Bottom, Left and Right from the bead rule, and gains Radius
                ' Piece Only.
                Select Case SourceWindow.Shape
                    Case WindowTypes.Eyebrow, WindowTypes.Segment, WindowTypes.Ellipse, WindowTypes.Gothic
                        If Not WhichPiece.Answers("Head") Is Nothing Then
                            WhichPiece.Answers("Head").Visible = False
                        End If
                        If Not WhichPiece.Answers("Radius Piece Only") Is Nothing Then
                            WhichPiece.Answers("Radius Piece Only").Visible = True
                        End If
                End Select

                ' Applies the same adjustment to the trapezoid-bow variants. TrapBowV3 has already
                ' been rebuilt by the two-segment bow block above.
                Select Case SourceWindow.Shape
                    Case WindowTypes.TrapBowV1, WindowTypes.TrapBowV3, WindowTypes.TrapBowV2
                        If Not WhichPiece.Answers("Head") Is Nothing Then
                            WhichPiece.Answers("Head").Visible = False
                        End If
                        If Not WhichPiece.Answers("Radius Piece Only") Is Nothing Then
                            WhichPiece.Answers("Radius Piece Only").Visible = True
                        End If
                End Select

                ' Half trapezoid units also lose Left and Right, besides Head.
                Select Case SourceWindow.Shape
                    Case WindowTypes.TrapHalf
                        If Not WhichPiece.Answers("Head") Is Nothing Then
                            WhichPiece.Answers("Head").Visible = False
                        End If
                        If Not WhichPiece.Answers("Left") Is Nothing Then
                            WhichPiece.Answers("Left").Visible = False
                        End If
                        If Not WhichPiece.Answers("Right") Is Nothing Then
                            WhichPiece.Answers("Right").Visible = False
                        End If
                        If Not WhichPiece.Answers("Radius Piece Only") Is Nothing Then
                            WhichPiece.Answers("Radius Piece Only").Visible = True
                        End If
                End Select

                ' Half circles and half rounds end with Complete Set only. This is the last
                ' visibility rule before the question is validated and its answers are locked.
                Select Case SourceWindow.Shape
                    Case WindowTypes.HalfCircle, WindowTypes.HalfRound
                        WhichPiece.HideAllAnswers()
                        If Not WhichPiece.Answers("Complete Set") Is Nothing Then
                            WhichPiece.Answers("Complete Set").Visible = True
                        End If
                End Select

            End If

        End If

        '7/30/2019 - Changed call from private method to public class method since this handles more than just
        '      filtering the answers available.
        ValidateCurrentQuestion(WhichPiece, Nothing)

        'Case 419302/419312 When a component part is selected disallow the selection of the Complete Set or Set answers downstream
        LockUnitComponentPartAnswers(SourceWindow, WhichPiece)

    End Sub

#End Region

End Class
