' Resolves a fixed set of Species-Finish-Color questions for one window and turns their current
' answers into plain values for the pricing rules. InitQuestions2 first reads the questions from
' the window's own group. It then asks oWindow.ParentWindow, through FindQuestion, for each one
' still Nothing, and finally copies each resolved question's CurrentAnswerBackendName into a QV
' field. The Q fields, the QV fields and Group10_SpeciesFinishColor are fields rather than locals,
' so their values outlive the call and a later call starts from what this one left. The three
' steps must run in that order, because each reads what the step before it wrote.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    Partial Private Class WindowInfo_PB8

        ''' <summary>
        ''' Fills the Species-Finish-Color question fields of this window in three steps. It reads
        ''' the window's own group first, then asks the parent window for any question still
        ''' missing. Last, it copies each found question's CurrentAnswerBackendName into its QV
        ''' field for the pricing rules. A question found nowhere leaves both its Q and QV field as
        ''' they were.
        ''' </summary>
        <WeltaRia.JitInPKCachingAttribute()>
        Private Sub InitQuestions2()

            ' With no window there is nothing to read, so the method returns before assigning any
            ' Q or QV field. Those fields then keep their earlier values.
            If oWindow Is Nothing Then Exit Sub

            ' The group name here and the question names below are repeated word for word in the
            ' parent lookup. A rename has to be made in both places, or the window and the parent
            ' will be searched for different questions.
            Group10_SpeciesFinishColor = oWindow.QuestionGroups("Species-Finish-Color")
            ' When the window has no such group, none of the Q fields is assigned here. Each keeps
            ' its value from before the call and, if that is Nothing, goes on to the parent
            ' lookup.
            If Group10_SpeciesFinishColor IsNot Nothing Then
                ' The group block, the parent block and the answer block each list the same 53
                ' questions in the same order. A question added to one block needs a matching line
                ' in the other two, using the same Q and QV fields. Without that, it will either
                ' never fall back to the parent or never reach pricing.
                Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies = Group10_SpeciesFinishColor.Questions("Extension Jamb & Head and/or Seat Board Species")
                ' Q11 and Q12 are looked up by texts that share the prefix "Extension Jamb & Head
                ' and/or Seat Board" and differ only in their last word. They are separate keys.
                ' Neither is the same question as Extension Jamb Species (Q211) or Extension Jamb
                ' Finish (Q219), so each of the four gets its own field and its own answer.
                Q12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinish = Group10_SpeciesFinishColor.Questions("Extension Jamb & Head and/or Seat Board Finish")
                ' Three screen questions are read in this group: Screen Color here, Screen Species
                ' (Q216) and Screen Finish Color (Q227). Each is resolved on its own. A window can
                ' therefore take its screen color from its own group and its screen species from
                ' the parent, and pricing sees the three answers in separate QV fields.
                Q73_SpeciesFinishColor_ScreenColor = Group10_SpeciesFinishColor.Questions("Screen Color")
                ' Exterior Color (Q74) is apart from the per-part exterior colors further down,
                ' such as Exterior Frame Color (Q230) and Exterior Sash Color (Q231). Resolving
                ' one fills none of the others: each QV field takes only the answer of the single
                ' question whose text it was looked up by.
                Q74_SpeciesFinishColor_ExteriorColor = Group10_SpeciesFinishColor.Questions("Exterior Color")
                Q144_SpeciesFinishColor_ExteriorSashFinish = Group10_SpeciesFinishColor.Questions("Exterior Sash Finish")
                ' Exterior Coating (Q169) is a different question from the three Exterior Coating
                ' ... Color questions (Q241 to Q243). Like every line in this block, the result
                ' overwrites the field whatever it held, so a question kept from an earlier call
                ' is replaced by whatever the group returns for this text now.
                Q169_SpeciesFinishColor_ExteriorCoating = Group10_SpeciesFinishColor.Questions("Exterior Coating")
                Q192_SpeciesFinishColor_CombinationColor = Group10_SpeciesFinishColor.Questions("Combination Color")
                ' Each line here writes only its own Q field and reads no other field. Reordering
                ' lines therefore does not change which question lands in which field; the shared
                ' order only lets the three blocks be compared line by line.
                Q197_SpeciesFinishColor_Fingerjoints = Group10_SpeciesFinishColor.Questions("Fingerjoints")
                Q198_SpeciesFinishColor_FingerjointExteriorMullCasing = Group10_SpeciesFinishColor.Questions("Fingerjoint Exterior Mull Casing")
                Q201_SpeciesFinishColor_WireBrushedFrame = Group10_SpeciesFinishColor.Questions("Wire Brushed Frame")
                Q204_SpeciesFinishColor_GridsInAirspaceBarColor = Group10_SpeciesFinishColor.Questions("Grids In Airspace Bar Color")
                Q205_SpeciesFinishColor_SaddleMaterial = Group10_SpeciesFinishColor.Questions("Saddle Material")
                Q206_SpeciesFinishColor_InteriorSashFinish = Group10_SpeciesFinishColor.Questions("Interior Sash Finish")
                ' Change Species (Q207) and Species (Q208) are resolved independently. If the
                ' window's group has one and not the other, the missing one can come from the
                ' parent, so QV207 and QV208 may describe different windows.
                Q207_SpeciesFinishColor_ChangeSpecies = Group10_SpeciesFinishColor.Questions("Change Species")
                Q208_SpeciesFinishColor_Species = Group10_SpeciesFinishColor.Questions("Species")
                Q209_SpeciesFinishColor_SashSpecies = Group10_SpeciesFinishColor.Questions("Sash Species")
                Q210_SpeciesFinishColor_FrameSpecies = Group10_SpeciesFinishColor.Questions("Frame Species")
                Q211_SpeciesFinishColor_ExtensionJambSpecies = Group10_SpeciesFinishColor.Questions("Extension Jamb Species")
                ' The key keeps the slash in "Interior Casing/Accessories Species", while the
                ' field name drops it. The same holds for the other Casing/Accessories keys (Q217,
                ' Q234, Q240, Q243) and for the "&" and "and/or" in Q11 and Q12. Searching for a
                ' field name will not find the wording that has to be edited.
                Q212_SpeciesFinishColor_InteriorCasingAccessoriesSpecies = Group10_SpeciesFinishColor.Questions("Interior Casing/Accessories Species")
                Q213_SpeciesFinishColor_StopSpecies = Group10_SpeciesFinishColor.Questions("Stop Species")
                Q214_SpeciesFinishColor_PocketFillerSpecies = Group10_SpeciesFinishColor.Questions("Pocket Filler Species")
                Q215_SpeciesFinishColor_InteriorFrameNosingCoverSpecies = Group10_SpeciesFinishColor.Questions("Interior Frame Nosing Cover Species")
                Q216_SpeciesFinishColor_ScreenSpecies = Group10_SpeciesFinishColor.Questions("Screen Species")
                Q217_SpeciesFinishColor_ExteriorCasingAccessoriesSpecies = Group10_SpeciesFinishColor.Questions("Exterior Casing/Accessories Species")
                Q218_SpeciesFinishColor_JamblinerCover = Group10_SpeciesFinishColor.Questions("Jambliner Cover")
                Q219_SpeciesFinishColor_ExtensionJambFinish = Group10_SpeciesFinishColor.Questions("Extension Jamb Finish")
                Q220_SpeciesFinishColor_InteriorColor = Group10_SpeciesFinishColor.Questions("Interior Color")
                Q221_SpeciesFinishColor_InteriorFrameColor = Group10_SpeciesFinishColor.Questions("Interior Frame Color")
                Q222_SpeciesFinishColor_InteriorSashColor = Group10_SpeciesFinishColor.Questions("Interior Sash Color")
                Q223_SpeciesFinishColor_InteriorDividedLiteBarColor = Group10_SpeciesFinishColor.Questions("Interior Divided Lite Bar Color")
                ' The labels in the field names skip here, from Q223 to Q225, and again from Q243
                ' to Q245 below. They are fixed labels, not positions, so their range says nothing
                ' about how many questions are read or in what order.
                Q225_SpeciesFinishColor_InteriorFilmFrameColor = Group10_SpeciesFinishColor.Questions("Interior Film Frame Color")
                Q226_SpeciesFinishColor_InteriorFilmSashColor = Group10_SpeciesFinishColor.Questions("Interior Film Sash Color")
                Q227_SpeciesFinishColor_ScreenFinishColor = Group10_SpeciesFinishColor.Questions("Screen Finish Color")
                ' Unit Finish (Q228) and Unit Color (Q229) sit beside the per-part finishes and
                ' colors rather than standing in for them. If the window's group holds Unit Color
                ' but not Interior Frame Color, only Q221 goes on to the parent, so QV229 and
                ' QV221 can come from different windows.
                Q228_SpeciesFinishColor_UnitFinish = Group10_SpeciesFinishColor.Questions("Unit Finish")
                Q229_SpeciesFinishColor_UnitColor = Group10_SpeciesFinishColor.Questions("Unit Color")
                Q230_SpeciesFinishColor_ExteriorFrameColor = Group10_SpeciesFinishColor.Questions("Exterior Frame Color")
                Q231_SpeciesFinishColor_ExteriorSashColor = Group10_SpeciesFinishColor.Questions("Exterior Sash Color")
                ' The interior and exterior divided lite bar colors (Q223, Q232) are separate from
                ' Grids In Airspace Bar Color (Q204). Each is fetched and answered on its own, and
                ' none falls back to another when it is missing.
                Q232_SpeciesFinishColor_ExteriorDividedLiteBarColor = Group10_SpeciesFinishColor.Questions("Exterior Divided Lite Bar Color")
                Q233_SpeciesFinishColor_ExteriorHeadTrackColor = Group10_SpeciesFinishColor.Questions("Exterior Head Track Color")
                Q234_SpeciesFinishColor_ExteriorCasingAccessoriesColor = Group10_SpeciesFinishColor.Questions("Exterior Casing/Accessories Color")
                Q235_SpeciesFinishColor_ExteriorFeatureColor = Group10_SpeciesFinishColor.Questions("Exterior Feature Color")
                ' Exterior Feature (Q246, near the end) and the three Exterior Feature colors
                ' starting here are looked up one by one. Example: the window's group holds the
                ' three colors but not Exterior Feature, and the parent holds all four. Q235 to
                ' Q237 stay the window's and Q246 becomes the parent's, so QV246 records the
                ' parent's answer beside three window answers.
                Q236_SpeciesFinishColor_ExteriorFeatureFrameColor = Group10_SpeciesFinishColor.Questions("Exterior Feature Frame Color")
                Q237_SpeciesFinishColor_ExteriorFeatureSashColor = Group10_SpeciesFinishColor.Questions("Exterior Feature Sash Color")
                Q238_SpeciesFinishColor_ExteriorFilmFrameColor = Group10_SpeciesFinishColor.Questions("Exterior Film Frame Color")
                Q239_SpeciesFinishColor_ExteriorFilmSashColor = Group10_SpeciesFinishColor.Questions("Exterior Film Sash Color")
                ' The film colors are an interior pair (Q225, Q226) and an exterior trio ending
                ' here. No line depends on another being found, so a Nothing result for one film
                ' color leaves the rest as they came back.
                Q240_SpeciesFinishColor_ExteriorFilmCasingAccessoriesColor = Group10_SpeciesFinishColor.Questions("Exterior Film Casing/Accessories Color")
                Q241_SpeciesFinishColor_ExteriorCoatingFrameColor = Group10_SpeciesFinishColor.Questions("Exterior Coating Frame Color")
                Q242_SpeciesFinishColor_ExteriorCoatingSashColor = Group10_SpeciesFinishColor.Questions("Exterior Coating Sash Color")
                Q243_SpeciesFinishColor_ExteriorCoatingCasingAccessoriesColor = Group10_SpeciesFinishColor.Questions("Exterior Coating Casing/Accessories Color")
                Q245_SpeciesFinishColor_InteriorFinish = Group10_SpeciesFinishColor.Questions("Interior Finish")
                Q246_SpeciesFinishColor_ExteriorFeature = Group10_SpeciesFinishColor.Questions("Exterior Feature")
                Q270_SpeciesFinishColor_WoodTreatment = Group10_SpeciesFinishColor.Questions("Wood Treatment")
                ' These assignments all sit inside the one If. A window that has the group gets
                ' every Q field in the block rewritten, and a window without it gets none
                ' rewritten. No call rewrites only some of them.
                Q271_SpeciesFinishColor_FSCUnit = Group10_SpeciesFinishColor.Questions("FSC Unit")
            End If
            ' Only questions that are still Nothing after the window's own group is read are asked
            ' of the parent, so a question on the window always wins over the parent's copy. This
            ' block has to run after the group lookup above and before the answers are read below.
            ' For example, if the window's group holds "Species" but not "Sash Species" and the
            ' parent holds both, Q208 stays the window's question and Q209 becomes the parent's,
            ' so QV209 later records the parent's answer. With no parent window, a question
            ' missing from the window's group gets no fallback and its answer is not recorded.
            If oWindow.ParentWindow IsNot Nothing Then
                ' DummyQG only receives the group that FindQuestion hands back. It is shared by
                ' every call below and never read, since the question field is all that is kept.
                Dim DummyQG As QuestionGroup
                ' Each line passes the same group name and question text as the matching
                ' assignment in the group block, and fills the same Q field. That way a question
                ' from the parent sits where the window's own would have been.
                If Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Species", DummyQG, Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies)
                ' Q12 falls back to the parent independently of Q11. If the window's group gave
                ' Q11 but not Q12, only Q12 is requested here, and QV11 and QV12 then come from
                ' different windows.
                If Q12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinish Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Finish", DummyQG, Q12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinish)
                If Q73_SpeciesFinishColor_ScreenColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Screen Color", DummyQG, Q73_SpeciesFinishColor_ScreenColor)
                If Q74_SpeciesFinishColor_ExteriorColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Color", DummyQG, Q74_SpeciesFinishColor_ExteriorColor)
                If Q144_SpeciesFinishColor_ExteriorSashFinish Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Sash Finish", DummyQG, Q144_SpeciesFinishColor_ExteriorSashFinish)
                If Q169_SpeciesFinishColor_ExteriorCoating Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Coating", DummyQG, Q169_SpeciesFinishColor_ExteriorCoating)
                If Q192_SpeciesFinishColor_CombinationColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Combination Color", DummyQG, Q192_SpeciesFinishColor_CombinationColor)
                ' Each line is a single-line If whose Then part is the FindQuestion call. When
                ' Q197 already holds a question, FindQuestion is not called for it at all. The
                ' parent is asked only as many times as there are fields still Nothing, and a
                ' window that resolved everything itself causes no calls here.
                If Q197_SpeciesFinishColor_Fingerjoints Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Fingerjoints", DummyQG, Q197_SpeciesFinishColor_Fingerjoints)
                If Q198_SpeciesFinishColor_FingerjointExteriorMullCasing Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Fingerjoint Exterior Mull Casing", DummyQG, Q198_SpeciesFinishColor_FingerjointExteriorMullCasing)
                If Q201_SpeciesFinishColor_WireBrushedFrame Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Wire Brushed Frame", DummyQG, Q201_SpeciesFinishColor_WireBrushedFrame)
                If Q204_SpeciesFinishColor_GridsInAirspaceBarColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Grids In Airspace Bar Color", DummyQG, Q204_SpeciesFinishColor_GridsInAirspaceBarColor)
                If Q205_SpeciesFinishColor_SaddleMaterial Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Saddle Material", DummyQG, Q205_SpeciesFinishColor_SaddleMaterial)
                If Q206_SpeciesFinishColor_InteriorSashFinish Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Interior Sash Finish", DummyQG, Q206_SpeciesFinishColor_InteriorSashFinish)
                If Q207_SpeciesFinishColor_ChangeSpecies Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Change Species", DummyQG, Q207_SpeciesFinishColor_ChangeSpecies)
                ' Species is asked of the parent only when Q208 is still Nothing. The parent's
                ' Change Species (Q207) is requested separately on the line above, so the parent
                ' can supply either, both or neither of the two.
                If Q208_SpeciesFinishColor_Species Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Species", DummyQG, Q208_SpeciesFinishColor_Species)
                If Q209_SpeciesFinishColor_SashSpecies Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Sash Species", DummyQG, Q209_SpeciesFinishColor_SashSpecies)
                If Q210_SpeciesFinishColor_FrameSpecies Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Frame Species", DummyQG, Q210_SpeciesFinishColor_FrameSpecies)
                If Q211_SpeciesFinishColor_ExtensionJambSpecies Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Extension Jamb Species", DummyQG, Q211_SpeciesFinishColor_ExtensionJambSpecies)
                If Q212_SpeciesFinishColor_InteriorCasingAccessoriesSpecies Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Interior Casing/Accessories Species", DummyQG, Q212_SpeciesFinishColor_InteriorCasingAccessoriesSpecies)
                If Q213_SpeciesFinishColor_StopSpecies Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Stop Species", DummyQG, Q213_SpeciesFinishColor_StopSpecies)
                If Q214_SpeciesFinishColor_PocketFillerSpecies Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Pocket Filler Species", DummyQG, Q214_SpeciesFinishColor_PocketFillerSpecies)
                If Q215_SpeciesFinishColor_InteriorFrameNosingCoverSpecies Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Interior Frame Nosing Cover Species", DummyQG, Q215_SpeciesFinishColor_InteriorFrameNosingCoverSpecies)
                If Q216_SpeciesFinishColor_ScreenSpecies Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Screen Species", DummyQG, Q216_SpeciesFinishColor_ScreenSpecies)
                If Q217_SpeciesFinishColor_ExteriorCasingAccessoriesSpecies Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Casing/Accessories Species", DummyQG, Q217_SpeciesFinishColor_ExteriorCasingAccessoriesSpecies)
                If Q218_SpeciesFinishColor_JamblinerCover Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Jambliner Cover", DummyQG, Q218_SpeciesFinishColor_JamblinerCover)
                If Q219_SpeciesFinishColor_ExtensionJambFinish Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Extension Jamb Finish", DummyQG, Q219_SpeciesFinishColor_ExtensionJambFinish)
                If Q220_SpeciesFinishColor_InteriorColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Interior Color", DummyQG, Q220_SpeciesFinishColor_InteriorColor)
                If Q221_SpeciesFinishColor_InteriorFrameColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Interior Frame Color", DummyQG, Q221_SpeciesFinishColor_InteriorFrameColor)
                If Q222_SpeciesFinishColor_InteriorSashColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Interior Sash Color", DummyQG, Q222_SpeciesFinishColor_InteriorSashColor)
                If Q223_SpeciesFinishColor_InteriorDividedLiteBarColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Interior Divided Lite Bar Color", DummyQG, Q223_SpeciesFinishColor_InteriorDividedLiteBarColor)
                If Q225_SpeciesFinishColor_InteriorFilmFrameColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Interior Film Frame Color", DummyQG, Q225_SpeciesFinishColor_InteriorFilmFrameColor)
                If Q226_SpeciesFinishColor_InteriorFilmSashColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Interior Film Sash Color", DummyQG, Q226_SpeciesFinishColor_InteriorFilmSashColor)
                If Q227_SpeciesFinishColor_ScreenFinishColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Screen Finish Color", DummyQG, Q227_SpeciesFinishColor_ScreenFinishColor)
                ' Unit Finish and Unit Color each make their own call. If the parent yields only
                ' Unit Color, Q229 is filled and Q228 stays Nothing. The answer block then writes
                ' QV229 and leaves QV228 as it was.
                If Q228_SpeciesFinishColor_UnitFinish Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Unit Finish", DummyQG, Q228_SpeciesFinishColor_UnitFinish)
                If Q229_SpeciesFinishColor_UnitColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Unit Color", DummyQG, Q229_SpeciesFinishColor_UnitColor)
                If Q230_SpeciesFinishColor_ExteriorFrameColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Frame Color", DummyQG, Q230_SpeciesFinishColor_ExteriorFrameColor)
                If Q231_SpeciesFinishColor_ExteriorSashColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Sash Color", DummyQG, Q231_SpeciesFinishColor_ExteriorSashColor)
                If Q232_SpeciesFinishColor_ExteriorDividedLiteBarColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Divided Lite Bar Color", DummyQG, Q232_SpeciesFinishColor_ExteriorDividedLiteBarColor)
                If Q233_SpeciesFinishColor_ExteriorHeadTrackColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Head Track Color", DummyQG, Q233_SpeciesFinishColor_ExteriorHeadTrackColor)
                If Q234_SpeciesFinishColor_ExteriorCasingAccessoriesColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Casing/Accessories Color", DummyQG, Q234_SpeciesFinishColor_ExteriorCasingAccessoriesColor)
                ' Continuing the Exterior Feature example above: the three color fields already
                ' hold the window's questions, so these three lines make no call. Only the Q246
                ' line further down reaches the parent.
                If Q235_SpeciesFinishColor_ExteriorFeatureColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Feature Color", DummyQG, Q235_SpeciesFinishColor_ExteriorFeatureColor)
                If Q236_SpeciesFinishColor_ExteriorFeatureFrameColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Feature Frame Color", DummyQG, Q236_SpeciesFinishColor_ExteriorFeatureFrameColor)
                If Q237_SpeciesFinishColor_ExteriorFeatureSashColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Feature Sash Color", DummyQG, Q237_SpeciesFinishColor_ExteriorFeatureSashColor)
                If Q238_SpeciesFinishColor_ExteriorFilmFrameColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Film Frame Color", DummyQG, Q238_SpeciesFinishColor_ExteriorFilmFrameColor)
                If Q239_SpeciesFinishColor_ExteriorFilmSashColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Film Sash Color", DummyQG, Q239_SpeciesFinishColor_ExteriorFilmSashColor)
                If Q240_SpeciesFinishColor_ExteriorFilmCasingAccessoriesColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Film Casing/Accessories Color", DummyQG, Q240_SpeciesFinishColor_ExteriorFilmCasingAccessoriesColor)
                If Q241_SpeciesFinishColor_ExteriorCoatingFrameColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Coating Frame Color", DummyQG, Q241_SpeciesFinishColor_ExteriorCoatingFrameColor)
                If Q242_SpeciesFinishColor_ExteriorCoatingSashColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Coating Sash Color", DummyQG, Q242_SpeciesFinishColor_ExteriorCoatingSashColor)
                If Q243_SpeciesFinishColor_ExteriorCoatingCasingAccessoriesColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Coating Casing/Accessories Color", DummyQG, Q243_SpeciesFinishColor_ExteriorCoatingCasingAccessoriesColor)
                If Q245_SpeciesFinishColor_InteriorFinish Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Interior Finish", DummyQG, Q245_SpeciesFinishColor_InteriorFinish)
                If Q246_SpeciesFinishColor_ExteriorFeature Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Feature", DummyQG, Q246_SpeciesFinishColor_ExteriorFeature)
                ' The Is Nothing test checks the field as it stands, not whether this call found
                ' the question. Trace: a first call finds Wood Treatment in the window's group and
                ' sets Q270. A later call on the same object, whose window lacks the group, skips
                ' the group block. Q270 still holds the earlier question, so this line does not
                ' ask the parent, and QV270 is read again from that earlier question.
                If Q270_SpeciesFinishColor_WoodTreatment Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Wood Treatment", DummyQG, Q270_SpeciesFinishColor_WoodTreatment)
                ' After this last call, each Q field holds the window's question, one obtained
                ' from the parent, whatever it held before the call, or Nothing. The answer block
                ' below tells these apart only by Nothing, so it cannot tell which window a QV
                ' value came from.
                If Q271_SpeciesFinishColor_FSCUnit Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "FSC Unit", DummyQG, Q271_SpeciesFinishColor_FSCUnit)
            End If

            ' This block runs last so that questions taken from the parent also give their
            ' answers. A QV field is written only when its question was found on the window or the
            ' parent. Otherwise it is left untouched and keeps whatever value it held before this
            ' call.
            If Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies IsNot Nothing Then QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer = Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies.CurrentAnswerBackendName
            ' CurrentAnswerBackendName is read once, at this point. A later change to the answer
            ' does not reach QV11 until InitQuestions2 runs again, so pricing works from the
            ' answers as they were when this method last ran.
            If Q12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinish IsNot Nothing Then QV12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinishAnswer = Q12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinish.CurrentAnswerBackendName
            ' Each QV field is named after its Q field with an Answer suffix. This line is the
            ' only place in this method that ties QV73 to Q73, so a copied line left with one
            ' label changed would write one question's answer into another's field.
            If Q73_SpeciesFinishColor_ScreenColor IsNot Nothing Then QV73_SpeciesFinishColor_ScreenColorAnswer = Q73_SpeciesFinishColor_ScreenColor.CurrentAnswerBackendName
            If Q74_SpeciesFinishColor_ExteriorColor IsNot Nothing Then QV74_SpeciesFinishColor_ExteriorColorAnswer = Q74_SpeciesFinishColor_ExteriorColor.CurrentAnswerBackendName
            If Q144_SpeciesFinishColor_ExteriorSashFinish IsNot Nothing Then QV144_SpeciesFinishColor_ExteriorSashFinishAnswer = Q144_SpeciesFinishColor_ExteriorSashFinish.CurrentAnswerBackendName
            If Q169_SpeciesFinishColor_ExteriorCoating IsNot Nothing Then QV169_SpeciesFinishColor_ExteriorCoatingAnswer = Q169_SpeciesFinishColor_ExteriorCoating.CurrentAnswerBackendName
            If Q192_SpeciesFinishColor_CombinationColor IsNot Nothing Then QV192_SpeciesFinishColor_CombinationColorAnswer = Q192_SpeciesFinishColor_CombinationColor.CurrentAnswerBackendName
            If Q197_SpeciesFinishColor_Fingerjoints IsNot Nothing Then QV197_SpeciesFinishColor_FingerjointsAnswer = Q197_SpeciesFinishColor_Fingerjoints.CurrentAnswerBackendName
            If Q198_SpeciesFinishColor_FingerjointExteriorMullCasing IsNot Nothing Then QV198_SpeciesFinishColor_FingerjointExteriorMullCasingAnswer = Q198_SpeciesFinishColor_FingerjointExteriorMullCasing.CurrentAnswerBackendName
            If Q201_SpeciesFinishColor_WireBrushedFrame IsNot Nothing Then QV201_SpeciesFinishColor_WireBrushedFrameAnswer = Q201_SpeciesFinishColor_WireBrushedFrame.CurrentAnswerBackendName
            ' A found question always has its QV field written, even when it has no current
            ' answer. QV204 then takes whatever CurrentAnswerBackendName returns in that state and
            ' does not keep its earlier value.
            If Q204_SpeciesFinishColor_GridsInAirspaceBarColor IsNot Nothing Then QV204_SpeciesFinishColor_GridsInAirspaceBarColorAnswer = Q204_SpeciesFinishColor_GridsInAirspaceBarColor.CurrentAnswerBackendName
            If Q205_SpeciesFinishColor_SaddleMaterial IsNot Nothing Then QV205_SpeciesFinishColor_SaddleMaterialAnswer = Q205_SpeciesFinishColor_SaddleMaterial.CurrentAnswerBackendName
            If Q206_SpeciesFinishColor_InteriorSashFinish IsNot Nothing Then QV206_SpeciesFinishColor_InteriorSashFinishAnswer = Q206_SpeciesFinishColor_InteriorSashFinish.CurrentAnswerBackendName
            If Q207_SpeciesFinishColor_ChangeSpecies IsNot Nothing Then QV207_SpeciesFinishColor_ChangeSpeciesAnswer = Q207_SpeciesFinishColor_ChangeSpecies.CurrentAnswerBackendName
            ' QV208 is written from Q208 whichever window it came from. When the window's group
            ' holds Species, QV208 takes the window's answer even if the parent's Species is
            ' answered differently.
            If Q208_SpeciesFinishColor_Species IsNot Nothing Then QV208_SpeciesFinishColor_SpeciesAnswer = Q208_SpeciesFinishColor_Species.CurrentAnswerBackendName
            If Q209_SpeciesFinishColor_SashSpecies IsNot Nothing Then QV209_SpeciesFinishColor_SashSpeciesAnswer = Q209_SpeciesFinishColor_SashSpecies.CurrentAnswerBackendName
            If Q210_SpeciesFinishColor_FrameSpecies IsNot Nothing Then QV210_SpeciesFinishColor_FrameSpeciesAnswer = Q210_SpeciesFinishColor_FrameSpecies.CurrentAnswerBackendName
            If Q211_SpeciesFinishColor_ExtensionJambSpecies IsNot Nothing Then QV211_SpeciesFinishColor_ExtensionJambSpeciesAnswer = Q211_SpeciesFinishColor_ExtensionJambSpecies.CurrentAnswerBackendName
            If Q212_SpeciesFinishColor_InteriorCasingAccessoriesSpecies IsNot Nothing Then QV212_SpeciesFinishColor_InteriorCasingAccessoriesSpeciesAnswer = Q212_SpeciesFinishColor_InteriorCasingAccessoriesSpecies.CurrentAnswerBackendName
            If Q213_SpeciesFinishColor_StopSpecies IsNot Nothing Then QV213_SpeciesFinishColor_StopSpeciesAnswer = Q213_SpeciesFinishColor_StopSpecies.CurrentAnswerBackendName
            If Q214_SpeciesFinishColor_PocketFillerSpecies IsNot Nothing Then QV214_SpeciesFinishColor_PocketFillerSpeciesAnswer = Q214_SpeciesFinishColor_PocketFillerSpecies.CurrentAnswerBackendName
            If Q215_SpeciesFinishColor_InteriorFrameNosingCoverSpecies IsNot Nothing Then QV215_SpeciesFinishColor_InteriorFrameNosingCoverSpeciesAnswer = Q215_SpeciesFinishColor_InteriorFrameNosingCoverSpecies.CurrentAnswerBackendName
            If Q216_SpeciesFinishColor_ScreenSpecies IsNot Nothing Then QV216_SpeciesFinishColor_ScreenSpeciesAnswer = Q216_SpeciesFinishColor_ScreenSpecies.CurrentAnswerBackendName
            ' Each line here tests and reads only its own Q field and writes only its own QV
            ' field, so the order of these lines does not affect any value they write.
            If Q217_SpeciesFinishColor_ExteriorCasingAccessoriesSpecies IsNot Nothing Then QV217_SpeciesFinishColor_ExteriorCasingAccessoriesSpeciesAnswer = Q217_SpeciesFinishColor_ExteriorCasingAccessoriesSpecies.CurrentAnswerBackendName
            If Q218_SpeciesFinishColor_JamblinerCover IsNot Nothing Then QV218_SpeciesFinishColor_JamblinerCoverAnswer = Q218_SpeciesFinishColor_JamblinerCover.CurrentAnswerBackendName
            If Q219_SpeciesFinishColor_ExtensionJambFinish IsNot Nothing Then QV219_SpeciesFinishColor_ExtensionJambFinishAnswer = Q219_SpeciesFinishColor_ExtensionJambFinish.CurrentAnswerBackendName
            If Q220_SpeciesFinishColor_InteriorColor IsNot Nothing Then QV220_SpeciesFinishColor_InteriorColorAnswer = Q220_SpeciesFinishColor_InteriorColor.CurrentAnswerBackendName
            If Q221_SpeciesFinishColor_InteriorFrameColor IsNot Nothing Then QV221_SpeciesFinishColor_InteriorFrameColorAnswer = Q221_SpeciesFinishColor_InteriorFrameColor.CurrentAnswerBackendName
            If Q222_SpeciesFinishColor_InteriorSashColor IsNot Nothing Then QV222_SpeciesFinishColor_InteriorSashColorAnswer = Q222_SpeciesFinishColor_InteriorSashColor.CurrentAnswerBackendName
            If Q223_SpeciesFinishColor_InteriorDividedLiteBarColor IsNot Nothing Then QV223_SpeciesFinishColor_InteriorDividedLiteBarColorAnswer = Q223_SpeciesFinishColor_InteriorDividedLiteBarColor.CurrentAnswerBackendName
            If Q225_SpeciesFinishColor_InteriorFilmFrameColor IsNot Nothing Then QV225_SpeciesFinishColor_InteriorFilmFrameColorAnswer = Q225_SpeciesFinishColor_InteriorFilmFrameColor.CurrentAnswerBackendName
            If Q226_SpeciesFinishColor_InteriorFilmSashColor IsNot Nothing Then QV226_SpeciesFinishColor_InteriorFilmSashColorAnswer = Q226_SpeciesFinishColor_InteriorFilmSashColor.CurrentAnswerBackendName
            If Q227_SpeciesFinishColor_ScreenFinishColor IsNot Nothing Then QV227_SpeciesFinishColor_ScreenFinishColorAnswer = Q227_SpeciesFinishColor_ScreenFinishColor.CurrentAnswerBackendName
            ' A Q228 obtained from the parent is read the same way as one from the window. Its
            ' CurrentAnswerBackendName is taken from the parent's question object, so QV228
            ' reflects the parent's answer at this moment.
            If Q228_SpeciesFinishColor_UnitFinish IsNot Nothing Then QV228_SpeciesFinishColor_UnitFinishAnswer = Q228_SpeciesFinishColor_UnitFinish.CurrentAnswerBackendName
            If Q229_SpeciesFinishColor_UnitColor IsNot Nothing Then QV229_SpeciesFinishColor_UnitColorAnswer = Q229_SpeciesFinishColor_UnitColor.CurrentAnswerBackendName
            If Q230_SpeciesFinishColor_ExteriorFrameColor IsNot Nothing Then QV230_SpeciesFinishColor_ExteriorFrameColorAnswer = Q230_SpeciesFinishColor_ExteriorFrameColor.CurrentAnswerBackendName
            If Q231_SpeciesFinishColor_ExteriorSashColor IsNot Nothing Then QV231_SpeciesFinishColor_ExteriorSashColorAnswer = Q231_SpeciesFinishColor_ExteriorSashColor.CurrentAnswerBackendName
            If Q232_SpeciesFinishColor_ExteriorDividedLiteBarColor IsNot Nothing Then QV232_SpeciesFinishColor_ExteriorDividedLiteBarColorAnswer = Q232_SpeciesFinishColor_ExteriorDividedLiteBarColor.CurrentAnswerBackendName
            If Q233_SpeciesFinishColor_ExteriorHeadTrackColor IsNot Nothing Then QV233_SpeciesFinishColor_ExteriorHeadTrackColorAnswer = Q233_SpeciesFinishColor_ExteriorHeadTrackColor.CurrentAnswerBackendName
            If Q234_SpeciesFinishColor_ExteriorCasingAccessoriesColor IsNot Nothing Then QV234_SpeciesFinishColor_ExteriorCasingAccessoriesColorAnswer = Q234_SpeciesFinishColor_ExteriorCasingAccessoriesColor.CurrentAnswerBackendName
            ' When oWindow is Nothing the method exits before reaching this block, so no QV field
            ' here is touched. Pricing then sees the values left by an earlier call, or the
            ' fields' initial values if there was none.
            If Q235_SpeciesFinishColor_ExteriorFeatureColor IsNot Nothing Then QV235_SpeciesFinishColor_ExteriorFeatureColorAnswer = Q235_SpeciesFinishColor_ExteriorFeatureColor.CurrentAnswerBackendName
            If Q236_SpeciesFinishColor_ExteriorFeatureFrameColor IsNot Nothing Then QV236_SpeciesFinishColor_ExteriorFeatureFrameColorAnswer = Q236_SpeciesFinishColor_ExteriorFeatureFrameColor.CurrentAnswerBackendName
            If Q237_SpeciesFinishColor_ExteriorFeatureSashColor IsNot Nothing Then QV237_SpeciesFinishColor_ExteriorFeatureSashColorAnswer = Q237_SpeciesFinishColor_ExteriorFeatureSashColor.CurrentAnswerBackendName
            If Q238_SpeciesFinishColor_ExteriorFilmFrameColor IsNot Nothing Then QV238_SpeciesFinishColor_ExteriorFilmFrameColorAnswer = Q238_SpeciesFinishColor_ExteriorFilmFrameColor.CurrentAnswerBackendName
            If Q239_SpeciesFinishColor_ExteriorFilmSashColor IsNot Nothing Then QV239_SpeciesFinishColor_ExteriorFilmSashColorAnswer = Q239_SpeciesFinishColor_ExteriorFilmSashColor.CurrentAnswerBackendName
            If Q240_SpeciesFinishColor_ExteriorFilmCasingAccessoriesColor IsNot Nothing Then QV240_SpeciesFinishColor_ExteriorFilmCasingAccessoriesColorAnswer = Q240_SpeciesFinishColor_ExteriorFilmCasingAccessoriesColor.CurrentAnswerBackendName
            If Q241_SpeciesFinishColor_ExteriorCoatingFrameColor IsNot Nothing Then QV241_SpeciesFinishColor_ExteriorCoatingFrameColorAnswer = Q241_SpeciesFinishColor_ExteriorCoatingFrameColor.CurrentAnswerBackendName
            ' Exterior Coating (QV169) is written separately above. A resolved Exterior Coating
            ' with unresolved coating colors leaves QV241 to QV243 at their earlier values.
            If Q242_SpeciesFinishColor_ExteriorCoatingSashColor IsNot Nothing Then QV242_SpeciesFinishColor_ExteriorCoatingSashColorAnswer = Q242_SpeciesFinishColor_ExteriorCoatingSashColor.CurrentAnswerBackendName
            If Q243_SpeciesFinishColor_ExteriorCoatingCasingAccessoriesColor IsNot Nothing Then QV243_SpeciesFinishColor_ExteriorCoatingCasingAccessoriesColorAnswer = Q243_SpeciesFinishColor_ExteriorCoatingCasingAccessoriesColor.CurrentAnswerBackendName
            If Q245_SpeciesFinishColor_InteriorFinish IsNot Nothing Then QV245_SpeciesFinishColor_InteriorFinishAnswer = Q245_SpeciesFinishColor_InteriorFinish.CurrentAnswerBackendName
            If Q246_SpeciesFinishColor_ExteriorFeature IsNot Nothing Then QV246_SpeciesFinishColor_ExteriorFeatureAnswer = Q246_SpeciesFinishColor_ExteriorFeature.CurrentAnswerBackendName
            If Q270_SpeciesFinishColor_WoodTreatment IsNot Nothing Then QV270_SpeciesFinishColor_WoodTreatmentAnswer = Q270_SpeciesFinishColor_WoodTreatment.CurrentAnswerBackendName
            ' After this line, each QV field whose question was resolved carries its current
            ' answer, and the others keep earlier values. A QV field that holds a value therefore
            ' does not prove its question was found on this window or its parent during this call.
            If Q271_SpeciesFinishColor_FSCUnit IsNot Nothing Then QV271_SpeciesFinishColor_FSCUnitAnswer = Q271_SpeciesFinishColor_FSCUnit.CurrentAnswerBackendName

        End Sub


    End Class

End Class
