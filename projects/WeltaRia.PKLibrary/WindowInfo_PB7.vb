' Resolves one window's "Species-Finish-Color" questions and records the current answer backend
' name of each question it finds. InitQuestions2 does this in three passes over the same instance
' fields. First it indexes this window's group by question name. Then it asks the parent window,
' through FindQuestion, for each field that is still Nothing. Last, it reads
' CurrentAnswerBackendName from every field that ended up set into the QV field with the same
' number. The only input is oWindow, and the group, Q and QV fields are the only members this
' method assigns. Each pass depends on the results of the one before it, so the order is fixed.
Imports WeltaRia

Partial Public Class GeneratedScript_Pricing
Inherits NonCS_Pricing
    Partial Private Class WindowInfo_PB7
        ''' <summary>
        ''' InitQuestions2 takes no arguments and returns nothing. Its whole result is the state it
        ''' leaves in the group field, the 53 Q fields and their QV partners. Being Private, it can
        ''' be called only from code inside WindowInfo_PB7. The JitInPKCaching attribute is metadata
        ''' on the method, and nothing in this body reads it or depends on it. The caller must set
        ''' oWindow before the call for any field to change.
        ''' </summary>
        <WeltaRia.JitInPKCaching>
        Private Sub InitQuestions2()
            ' With no window, nothing in this method is assigned. The group, Q and QV fields all
            ' keep whatever they held before the call.
            If oWindow Is Nothing Then Return
            ' If this returns Nothing, the block below is skipped and every Q field keeps its
            ' value from before this call. The fields are not reset to Nothing here. The group
            ' field itself is left Nothing in that case, so other code reading it has to check.
            Me.Group10_SpeciesFinishColor = oWindow.QuestionGroups("Species-Finish-Color")
            ' When the group exists, every Q field below is overwritten, with Nothing for any
            ' question the group lacks. That Nothing is what lets the parent fallback below fill
            ' the gap. The fallback cannot run first: this block would then overwrite its results.
            If Me.Group10_SpeciesFinishColor IsNot Nothing Then
                ' Each question name appears three times in this method: here, in the parent
                ' fallback and in the answer copy. Adding or renaming a question means changing
                ' all three places with identical text, including characters such as "&" and "/".
                ' A mismatch makes the two lookups resolve different questions, or none.
                Me.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies = Me.Group10_SpeciesFinishColor.Questions("Extension Jamb & Head and/or Seat Board Species")
                ' Q12 shares its long prefix with Q11 and differs only in the final word, Finish
                ' against Species. Each line in this block writes a distinct field from the same
                ' group. The 53 lines are therefore independent, and their order can change
                ' without changing the result, as long as each field keeps its own question name.
                Me.Q12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinish = Me.Group10_SpeciesFinishColor.Questions("Extension Jamb & Head and/or Seat Board Finish")
                ' Field numbers jump from 12 to 73 here and skip in other places too. The number
                ' is the only link between a Q field and its QV partner in the copy pass. The
                ' numbers need not be consecutive, but each must stay unique within this method.
                Me.Q73_SpeciesFinishColor_ScreenColor = Me.Group10_SpeciesFinishColor.Questions("Screen Color")
                ' Exterior Color is a separate question from the more specific exterior frame,
                ' sash, divided lite bar and head track color questions further down. Each has its
                ' own field, and filling one does nothing to the others.
                Me.Q74_SpeciesFinishColor_ExteriorColor = Me.Group10_SpeciesFinishColor.Questions("Exterior Color")
                ' Exterior Sash Finish here and Interior Sash Finish at Q206 differ only in their
                ' first word. Pasting the same string into both lines would point both fields at
                ' one question and leave the other question unresolved.
                Me.Q144_SpeciesFinishColor_ExteriorSashFinish = Me.Group10_SpeciesFinishColor.Questions("Exterior Sash Finish")
                ' Exterior Coating is resolved on its own line, apart from the three Exterior
                ' Coating color questions at Q241 to Q243. The method never checks whether one of
                ' them was found before it looks up the others.
                Me.Q169_SpeciesFinishColor_ExteriorCoating = Me.Group10_SpeciesFinishColor.Questions("Exterior Coating")
                Me.Q192_SpeciesFinishColor_CombinationColor = Me.Group10_SpeciesFinishColor.Questions("Combination Color")
                ' Fingerjoints here and Fingerjoint Exterior Mull Casing on the next line differ
                ' in plural and suffix. Each string has to be typed exactly as the group names its
                ' question.
                Me.Q197_SpeciesFinishColor_Fingerjoints = Me.Group10_SpeciesFinishColor.Questions("Fingerjoints")
                Me.Q198_SpeciesFinishColor_FingerjointExteriorMullCasing = Me.Group10_SpeciesFinishColor.Questions("Fingerjoint Exterior Mull Casing")
                Me.Q201_SpeciesFinishColor_WireBrushedFrame = Me.Group10_SpeciesFinishColor.Questions("Wire Brushed Frame")
                Me.Q204_SpeciesFinishColor_GridsInAirspaceBarColor = Me.Group10_SpeciesFinishColor.Questions("Grids In Airspace Bar Color")
                Me.Q205_SpeciesFinishColor_SaddleMaterial = Me.Group10_SpeciesFinishColor.Questions("Saddle Material")
                Me.Q206_SpeciesFinishColor_InteriorSashFinish = Me.Group10_SpeciesFinishColor.Questions("Interior Sash Finish")
                ' Change Species is looked up like any other question. Nothing in this method
                ' branches on its answer, so the species questions that follow are resolved
                ' whatever it holds.
                Me.Q207_SpeciesFinishColor_ChangeSpecies = Me.Group10_SpeciesFinishColor.Questions("Change Species")
                ' Species is the shortest name in the group, and several other names end in it,
                ' such as Sash Species and Frame Species. Each line still names exactly one
                ' question, so every longer name needs a line of its own.
                Me.Q208_SpeciesFinishColor_Species = Me.Group10_SpeciesFinishColor.Questions("Species")
                Me.Q209_SpeciesFinishColor_SashSpecies = Me.Group10_SpeciesFinishColor.Questions("Sash Species")
                Me.Q210_SpeciesFinishColor_FrameSpecies = Me.Group10_SpeciesFinishColor.Questions("Frame Species")
                Me.Q211_SpeciesFinishColor_ExtensionJambSpecies = Me.Group10_SpeciesFinishColor.Questions("Extension Jamb Species")
                ' Names with a slash, such as Interior Casing/Accessories Species, keep the slash
                ' in the string, while the field name drops it. The group is searched by the
                ' string, not by the field name.
                Me.Q212_SpeciesFinishColor_InteriorCasingAccessoriesSpecies = Me.Group10_SpeciesFinishColor.Questions("Interior Casing/Accessories Species")
                Me.Q213_SpeciesFinishColor_StopSpecies = Me.Group10_SpeciesFinishColor.Questions("Stop Species")
                Me.Q214_SpeciesFinishColor_PocketFillerSpecies = Me.Group10_SpeciesFinishColor.Questions("Pocket Filler Species")
                ' This name appears again as a literal in the parent pass. A typo in this copy
                ' alone changes only the own-group lookup, while the parent pass keeps using its
                ' own spelling of the string.
                Me.Q215_SpeciesFinishColor_InteriorFrameNosingCoverSpecies = Me.Group10_SpeciesFinishColor.Questions("Interior Frame Nosing Cover Species")
                Me.Q216_SpeciesFinishColor_ScreenSpecies = Me.Group10_SpeciesFinishColor.Questions("Screen Species")
                Me.Q217_SpeciesFinishColor_ExteriorCasingAccessoriesSpecies = Me.Group10_SpeciesFinishColor.Questions("Exterior Casing/Accessories Species")
                Me.Q218_SpeciesFinishColor_JamblinerCover = Me.Group10_SpeciesFinishColor.Questions("Jambliner Cover")
                Me.Q219_SpeciesFinishColor_ExtensionJambFinish = Me.Group10_SpeciesFinishColor.Questions("Extension Jamb Finish")
                Me.Q220_SpeciesFinishColor_InteriorColor = Me.Group10_SpeciesFinishColor.Questions("Interior Color")
                Me.Q221_SpeciesFinishColor_InteriorFrameColor = Me.Group10_SpeciesFinishColor.Questions("Interior Frame Color")
                Me.Q222_SpeciesFinishColor_InteriorSashColor = Me.Group10_SpeciesFinishColor.Questions("Interior Sash Color")
                Me.Q223_SpeciesFinishColor_InteriorDividedLiteBarColor = Me.Group10_SpeciesFinishColor.Questions("Interior Divided Lite Bar Color")
                ' Numbering goes from Q223 to Q225 with no Q224, and later from Q243 to Q245 with
                ' no Q244. The same gaps appear in the fallback and copy passes, so the three
                ' lists stay in step.
                Me.Q225_SpeciesFinishColor_InteriorFilmFrameColor = Me.Group10_SpeciesFinishColor.Questions("Interior Film Frame Color")
                Me.Q226_SpeciesFinishColor_InteriorFilmSashColor = Me.Group10_SpeciesFinishColor.Questions("Interior Film Sash Color")
                Me.Q227_SpeciesFinishColor_ScreenFinishColor = Me.Group10_SpeciesFinishColor.Questions("Screen Finish Color")
                ' Unit Finish and Unit Color are distinct questions with distinct fields, and
                ' neither is derived from the other here.
                Me.Q228_SpeciesFinishColor_UnitFinish = Me.Group10_SpeciesFinishColor.Questions("Unit Finish")
                Me.Q229_SpeciesFinishColor_UnitColor = Me.Group10_SpeciesFinishColor.Questions("Unit Color")
                Me.Q230_SpeciesFinishColor_ExteriorFrameColor = Me.Group10_SpeciesFinishColor.Questions("Exterior Frame Color")
                Me.Q231_SpeciesFinishColor_ExteriorSashColor = Me.Group10_SpeciesFinishColor.Questions("Exterior Sash Color")
                Me.Q232_SpeciesFinishColor_ExteriorDividedLiteBarColor = Me.Group10_SpeciesFinishColor.Questions("Exterior Divided Lite Bar Color")
                Me.Q233_SpeciesFinishColor_ExteriorHeadTrackColor = Me.Group10_SpeciesFinishColor.Questions("Exterior Head Track Color")
                Me.Q234_SpeciesFinishColor_ExteriorCasingAccessoriesColor = Me.Group10_SpeciesFinishColor.Questions("Exterior Casing/Accessories Color")
                Me.Q235_SpeciesFinishColor_ExteriorFeatureColor = Me.Group10_SpeciesFinishColor.Questions("Exterior Feature Color")
                Me.Q236_SpeciesFinishColor_ExteriorFeatureFrameColor = Me.Group10_SpeciesFinishColor.Questions("Exterior Feature Frame Color")
                Me.Q237_SpeciesFinishColor_ExteriorFeatureSashColor = Me.Group10_SpeciesFinishColor.Questions("Exterior Feature Sash Color")
                Me.Q238_SpeciesFinishColor_ExteriorFilmFrameColor = Me.Group10_SpeciesFinishColor.Questions("Exterior Film Frame Color")
                Me.Q239_SpeciesFinishColor_ExteriorFilmSashColor = Me.Group10_SpeciesFinishColor.Questions("Exterior Film Sash Color")
                Me.Q240_SpeciesFinishColor_ExteriorFilmCasingAccessoriesColor = Me.Group10_SpeciesFinishColor.Questions("Exterior Film Casing/Accessories Color")
                Me.Q241_SpeciesFinishColor_ExteriorCoatingFrameColor = Me.Group10_SpeciesFinishColor.Questions("Exterior Coating Frame Color")
                Me.Q242_SpeciesFinishColor_ExteriorCoatingSashColor = Me.Group10_SpeciesFinishColor.Questions("Exterior Coating Sash Color")
                Me.Q243_SpeciesFinishColor_ExteriorCoatingCasingAccessoriesColor = Me.Group10_SpeciesFinishColor.Questions("Exterior Coating Casing/Accessories Color")
                Me.Q245_SpeciesFinishColor_InteriorFinish = Me.Group10_SpeciesFinishColor.Questions("Interior Finish")
                Me.Q246_SpeciesFinishColor_ExteriorFeature = Me.Group10_SpeciesFinishColor.Questions("Exterior Feature")
                ' Wood Treatment and FSC Unit carry the highest numbers, 270 and 271. They still
                ' belong to the same single group, because every lookup in this block reads
                ' Group10_SpeciesFinishColor and no other group.
                Me.Q270_SpeciesFinishColor_WoodTreatment = Me.Group10_SpeciesFinishColor.Questions("Wood Treatment")
                ' Worked example: a group that holds 50 of the 53 names leaves 3 fields Nothing
                ' after this line. With a parent window present, the next block then makes exactly
                ' 3 FindQuestion calls, one for each of those fields.
                Me.Q271_SpeciesFinishColor_FSCUnit = Me.Group10_SpeciesFinishColor.Questions("FSC Unit")
            End If
            ' The parent is asked only for fields that are still Nothing after the own-group
            ' lookup. A question present on this window therefore always wins over the parent's
            ' question of the same name. Without a parent, missing questions stay Nothing and
            ' their QV fields are not touched below.
            If oWindow.ParentWindow IsNot Nothing Then
                ' The same grp variable is passed to every FindQuestion call below. This method
                ' never reads it afterwards. It reads only the question field passed as the last
                ' argument.
                Dim grp As QuestionGroup = Nothing
                ' For example, if this window's group has no "Extension Jamb & Head and/or Seat
                ' Board Species", the field is Nothing after the lookup above. This call then asks
                ' the parent's "Species-Finish-Color" group for the same name. The group name here
                ' must match the one used for the own-group lookup.
                If Me.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Species", grp, Me.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies)
                ' Q12 is taken from the parent only when the own group left it Nothing, whatever
                ' happened to Q11. This window may supply Q11 while the parent supplies Q12, so
                ' one window's fields can mix questions from two windows.
                If Me.Q12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinish Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Finish", grp, Me.Q12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinish)
                ' The same pattern holds for every line in this block: the guard tests the field
                ' that is passed last, and both strings repeat the names used above. Copying a
                ' line and changing only one of the three leaves a question looked up under the
                ' wrong name, or a field filled from the parent even when the window has its own.
                If Me.Q73_SpeciesFinishColor_ScreenColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Screen Color", grp, Me.Q73_SpeciesFinishColor_ScreenColor)
                If Me.Q74_SpeciesFinishColor_ExteriorColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Color", grp, Me.Q74_SpeciesFinishColor_ExteriorColor)
                ' When the own group was not found at all, the fields are not cleared first. A
                ' field still set from an earlier call is then not Nothing, and its guard skips
                ' the parent. In that case only fields that were already Nothing before the call
                ' reach FindQuestion.
                If Me.Q144_SpeciesFinishColor_ExteriorSashFinish Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Sash Finish", grp, Me.Q144_SpeciesFinishColor_ExteriorSashFinish)
                If Me.Q169_SpeciesFinishColor_ExteriorCoating Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Coating", grp, Me.Q169_SpeciesFinishColor_ExteriorCoating)
                ' Combination Color is requested under the same group name as every other line,
                ' and this block never asks the parent for a different group.
                If Me.Q192_SpeciesFinishColor_CombinationColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Combination Color", grp, Me.Q192_SpeciesFinishColor_CombinationColor)
                If Me.Q197_SpeciesFinishColor_Fingerjoints Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Fingerjoints", grp, Me.Q197_SpeciesFinishColor_Fingerjoints)
                If Me.Q198_SpeciesFinishColor_FingerjointExteriorMullCasing Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Fingerjoint Exterior Mull Casing", grp, Me.Q198_SpeciesFinishColor_FingerjointExteriorMullCasing)
                If Me.Q201_SpeciesFinishColor_WireBrushedFrame Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Wire Brushed Frame", grp, Me.Q201_SpeciesFinishColor_WireBrushedFrame)
                If Me.Q204_SpeciesFinishColor_GridsInAirspaceBarColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Grids In Airspace Bar Color", grp, Me.Q204_SpeciesFinishColor_GridsInAirspaceBarColor)
                If Me.Q205_SpeciesFinishColor_SaddleMaterial Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Saddle Material", grp, Me.Q205_SpeciesFinishColor_SaddleMaterial)
                If Me.Q206_SpeciesFinishColor_InteriorSashFinish Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Interior Sash Finish", grp, Me.Q206_SpeciesFinishColor_InteriorSashFinish)
                If Me.Q207_SpeciesFinishColor_ChangeSpecies Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Change Species", grp, Me.Q207_SpeciesFinishColor_ChangeSpecies)
                ' If FindQuestion returns a value, each line here discards it. The only outcome
                ' this method uses is whether the field passed last is set when the block ends.
                If Me.Q208_SpeciesFinishColor_Species Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Species", grp, Me.Q208_SpeciesFinishColor_Species)
                If Me.Q209_SpeciesFinishColor_SashSpecies Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Sash Species", grp, Me.Q209_SpeciesFinishColor_SashSpecies)
                If Me.Q210_SpeciesFinishColor_FrameSpecies Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Frame Species", grp, Me.Q210_SpeciesFinishColor_FrameSpecies)
                If Me.Q211_SpeciesFinishColor_ExtensionJambSpecies Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Extension Jamb Species", grp, Me.Q211_SpeciesFinishColor_ExtensionJambSpecies)
                If Me.Q212_SpeciesFinishColor_InteriorCasingAccessoriesSpecies Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Interior Casing/Accessories Species", grp, Me.Q212_SpeciesFinishColor_InteriorCasingAccessoriesSpecies)
                If Me.Q213_SpeciesFinishColor_StopSpecies Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Stop Species", grp, Me.Q213_SpeciesFinishColor_StopSpecies)
                If Me.Q214_SpeciesFinishColor_PocketFillerSpecies Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Pocket Filler Species", grp, Me.Q214_SpeciesFinishColor_PocketFillerSpecies)
                ' The calls run top to bottom, one for each Nothing field. The block therefore
                ' makes no calls when the own group supplied all 53 questions, and up to 53 calls
                ' when every field is Nothing.
                If Me.Q215_SpeciesFinishColor_InteriorFrameNosingCoverSpecies Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Interior Frame Nosing Cover Species", grp, Me.Q215_SpeciesFinishColor_InteriorFrameNosingCoverSpecies)
                If Me.Q216_SpeciesFinishColor_ScreenSpecies Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Screen Species", grp, Me.Q216_SpeciesFinishColor_ScreenSpecies)
                If Me.Q217_SpeciesFinishColor_ExteriorCasingAccessoriesSpecies Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Casing/Accessories Species", grp, Me.Q217_SpeciesFinishColor_ExteriorCasingAccessoriesSpecies)
                If Me.Q218_SpeciesFinishColor_JamblinerCover Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Jambliner Cover", grp, Me.Q218_SpeciesFinishColor_JamblinerCover)
                If Me.Q219_SpeciesFinishColor_ExtensionJambFinish Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Extension Jamb Finish", grp, Me.Q219_SpeciesFinishColor_ExtensionJambFinish)
                If Me.Q220_SpeciesFinishColor_InteriorColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Interior Color", grp, Me.Q220_SpeciesFinishColor_InteriorColor)
                If Me.Q221_SpeciesFinishColor_InteriorFrameColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Interior Frame Color", grp, Me.Q221_SpeciesFinishColor_InteriorFrameColor)
                If Me.Q222_SpeciesFinishColor_InteriorSashColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Interior Sash Color", grp, Me.Q222_SpeciesFinishColor_InteriorSashColor)
                If Me.Q223_SpeciesFinishColor_InteriorDividedLiteBarColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Interior Divided Lite Bar Color", grp, Me.Q223_SpeciesFinishColor_InteriorDividedLiteBarColor)
                If Me.Q225_SpeciesFinishColor_InteriorFilmFrameColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Interior Film Frame Color", grp, Me.Q225_SpeciesFinishColor_InteriorFilmFrameColor)
                If Me.Q226_SpeciesFinishColor_InteriorFilmSashColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Interior Film Sash Color", grp, Me.Q226_SpeciesFinishColor_InteriorFilmSashColor)
                If Me.Q227_SpeciesFinishColor_ScreenFinishColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Screen Finish Color", grp, Me.Q227_SpeciesFinishColor_ScreenFinishColor)
                ' The group and question strings on each line are literals repeated in place, not
                ' taken from the field or from a shared constant. Renaming a field therefore
                ' changes nothing about which question is looked up.
                If Me.Q228_SpeciesFinishColor_UnitFinish Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Unit Finish", grp, Me.Q228_SpeciesFinishColor_UnitFinish)
                If Me.Q229_SpeciesFinishColor_UnitColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Unit Color", grp, Me.Q229_SpeciesFinishColor_UnitColor)
                If Me.Q230_SpeciesFinishColor_ExteriorFrameColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Frame Color", grp, Me.Q230_SpeciesFinishColor_ExteriorFrameColor)
                If Me.Q231_SpeciesFinishColor_ExteriorSashColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Sash Color", grp, Me.Q231_SpeciesFinishColor_ExteriorSashColor)
                If Me.Q232_SpeciesFinishColor_ExteriorDividedLiteBarColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Divided Lite Bar Color", grp, Me.Q232_SpeciesFinishColor_ExteriorDividedLiteBarColor)
                ' Exterior Head Track Color has no interior counterpart in this list. Each line
                ' stands alone, and nothing here requires interior and exterior questions to come
                ' in pairs.
                If Me.Q233_SpeciesFinishColor_ExteriorHeadTrackColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Head Track Color", grp, Me.Q233_SpeciesFinishColor_ExteriorHeadTrackColor)
                If Me.Q234_SpeciesFinishColor_ExteriorCasingAccessoriesColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Casing/Accessories Color", grp, Me.Q234_SpeciesFinishColor_ExteriorCasingAccessoriesColor)
                If Me.Q235_SpeciesFinishColor_ExteriorFeatureColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Feature Color", grp, Me.Q235_SpeciesFinishColor_ExteriorFeatureColor)
                If Me.Q236_SpeciesFinishColor_ExteriorFeatureFrameColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Feature Frame Color", grp, Me.Q236_SpeciesFinishColor_ExteriorFeatureFrameColor)
                If Me.Q237_SpeciesFinishColor_ExteriorFeatureSashColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Feature Sash Color", grp, Me.Q237_SpeciesFinishColor_ExteriorFeatureSashColor)
                If Me.Q238_SpeciesFinishColor_ExteriorFilmFrameColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Film Frame Color", grp, Me.Q238_SpeciesFinishColor_ExteriorFilmFrameColor)
                If Me.Q239_SpeciesFinishColor_ExteriorFilmSashColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Film Sash Color", grp, Me.Q239_SpeciesFinishColor_ExteriorFilmSashColor)
                If Me.Q240_SpeciesFinishColor_ExteriorFilmCasingAccessoriesColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Film Casing/Accessories Color", grp, Me.Q240_SpeciesFinishColor_ExteriorFilmCasingAccessoriesColor)
                If Me.Q241_SpeciesFinishColor_ExteriorCoatingFrameColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Coating Frame Color", grp, Me.Q241_SpeciesFinishColor_ExteriorCoatingFrameColor)
                ' The three Exterior Coating color lookups are separate, so the parent may supply
                ' any subset of them, including just the sash color.
                If Me.Q242_SpeciesFinishColor_ExteriorCoatingSashColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Coating Sash Color", grp, Me.Q242_SpeciesFinishColor_ExteriorCoatingSashColor)
                If Me.Q243_SpeciesFinishColor_ExteriorCoatingCasingAccessoriesColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Coating Casing/Accessories Color", grp, Me.Q243_SpeciesFinishColor_ExteriorCoatingCasingAccessoriesColor)
                If Me.Q245_SpeciesFinishColor_InteriorFinish Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Interior Finish", grp, Me.Q245_SpeciesFinishColor_InteriorFinish)
                If Me.Q246_SpeciesFinishColor_ExteriorFeature Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Exterior Feature", grp, Me.Q246_SpeciesFinishColor_ExteriorFeature)
                If Me.Q270_SpeciesFinishColor_WoodTreatment Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Wood Treatment", grp, Me.Q270_SpeciesFinishColor_WoodTreatment)
                ' FSC Unit is the last parent lookup. After this line a field can be Nothing only
                ' if neither this window's group nor the parent lookup produced the question, or
                ' if there is no parent.
                If Me.Q271_SpeciesFinishColor_FSCUnit Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "FSC Unit", grp, Me.Q271_SpeciesFinishColor_FSCUnit)
            End If
            ' This pass must come after both lookups. Run earlier, it would miss every question
            ' found only on the parent. A QV field is written only when its question was found.
            ' Otherwise it keeps whatever it held before this call, which may come from an earlier
            ' window.
            If Me.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies IsNot Nothing Then Me.QV11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpeciesAnswer = Me.Q11_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardSpecies.CurrentAnswerBackendName
            ' When the question came from the parent, the stored value is the parent question's
            ' current answer, not one specific to this window.
            If Me.Q12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinish IsNot Nothing Then Me.QV12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinishAnswer = Me.Q12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinish.CurrentAnswerBackendName
            ' For example, if "Screen Color" is found neither on this window nor on its parent,
            ' the screen color field is Nothing and the screen color answer field is left as it
            ' was.
            If Me.Q73_SpeciesFinishColor_ScreenColor IsNot Nothing Then Me.QV73_SpeciesFinishColor_ScreenColorAnswer = Me.Q73_SpeciesFinishColor_ScreenColor.CurrentAnswerBackendName
            ' Each line of this pass tests its own Q field and nothing else. A Nothing in one
            ' field skips only that answer, and the other answers are still stored.
            If Me.Q74_SpeciesFinishColor_ExteriorColor IsNot Nothing Then Me.QV74_SpeciesFinishColor_ExteriorColorAnswer = Me.Q74_SpeciesFinishColor_ExteriorColor.CurrentAnswerBackendName
            ' The QV field is assigned from CurrentAnswerBackendName once per call. This method
            ' does not assign it again until it runs next, even if the question's answer changes
            ' in the meantime.
            If Me.Q144_SpeciesFinishColor_ExteriorSashFinish IsNot Nothing Then Me.QV144_SpeciesFinishColor_ExteriorSashFinishAnswer = Me.Q144_SpeciesFinishColor_ExteriorSashFinish.CurrentAnswerBackendName
            If Me.Q169_SpeciesFinishColor_ExteriorCoating IsNot Nothing Then Me.QV169_SpeciesFinishColor_ExteriorCoatingAnswer = Me.Q169_SpeciesFinishColor_ExteriorCoating.CurrentAnswerBackendName
            If Me.Q192_SpeciesFinishColor_CombinationColor IsNot Nothing Then Me.QV192_SpeciesFinishColor_CombinationColorAnswer = Me.Q192_SpeciesFinishColor_CombinationColor.CurrentAnswerBackendName
            ' Every line reads the same property, CurrentAnswerBackendName. Reading a different
            ' property on one line would make that QV field hold a different kind of value from
            ' its neighbours.
            If Me.Q197_SpeciesFinishColor_Fingerjoints IsNot Nothing Then Me.QV197_SpeciesFinishColor_FingerjointsAnswer = Me.Q197_SpeciesFinishColor_Fingerjoints.CurrentAnswerBackendName
            If Me.Q198_SpeciesFinishColor_FingerjointExteriorMullCasing IsNot Nothing Then Me.QV198_SpeciesFinishColor_FingerjointExteriorMullCasingAnswer = Me.Q198_SpeciesFinishColor_FingerjointExteriorMullCasing.CurrentAnswerBackendName
            If Me.Q201_SpeciesFinishColor_WireBrushedFrame IsNot Nothing Then Me.QV201_SpeciesFinishColor_WireBrushedFrameAnswer = Me.Q201_SpeciesFinishColor_WireBrushedFrame.CurrentAnswerBackendName
            If Me.Q204_SpeciesFinishColor_GridsInAirspaceBarColor IsNot Nothing Then Me.QV204_SpeciesFinishColor_GridsInAirspaceBarColorAnswer = Me.Q204_SpeciesFinishColor_GridsInAirspaceBarColor.CurrentAnswerBackendName
            If Me.Q205_SpeciesFinishColor_SaddleMaterial IsNot Nothing Then Me.QV205_SpeciesFinishColor_SaddleMaterialAnswer = Me.Q205_SpeciesFinishColor_SaddleMaterial.CurrentAnswerBackendName
            If Me.Q206_SpeciesFinishColor_InteriorSashFinish IsNot Nothing Then Me.QV206_SpeciesFinishColor_InteriorSashFinishAnswer = Me.Q206_SpeciesFinishColor_InteriorSashFinish.CurrentAnswerBackendName
            ' The Change Species answer is stored like the others, after all questions were
            ' resolved. It therefore has no effect on which species questions this call found.
            If Me.Q207_SpeciesFinishColor_ChangeSpecies IsNot Nothing Then Me.QV207_SpeciesFinishColor_ChangeSpeciesAnswer = Me.Q207_SpeciesFinishColor_ChangeSpecies.CurrentAnswerBackendName
            ' The answer field names pair one-to-one with the question field names, keyed by the
            ' same number. A new question needs a matching answer field and a line here, or its
            ' answer is never stored.
            If Me.Q208_SpeciesFinishColor_Species IsNot Nothing Then Me.QV208_SpeciesFinishColor_SpeciesAnswer = Me.Q208_SpeciesFinishColor_Species.CurrentAnswerBackendName
            ' Each field ends up in one of four cases: the own group found it, the parent found
            ' it, the Q field still holds a question from before the call, or the field stayed
            ' Nothing. Only the last case leaves the QV field untouched. In the third case the
            ' answer is read from the question left by an earlier call.
            If Me.Q209_SpeciesFinishColor_SashSpecies IsNot Nothing Then Me.QV209_SpeciesFinishColor_SashSpeciesAnswer = Me.Q209_SpeciesFinishColor_SashSpecies.CurrentAnswerBackendName
            If Me.Q210_SpeciesFinishColor_FrameSpecies IsNot Nothing Then Me.QV210_SpeciesFinishColor_FrameSpeciesAnswer = Me.Q210_SpeciesFinishColor_FrameSpecies.CurrentAnswerBackendName
            If Me.Q211_SpeciesFinishColor_ExtensionJambSpecies IsNot Nothing Then Me.QV211_SpeciesFinishColor_ExtensionJambSpeciesAnswer = Me.Q211_SpeciesFinishColor_ExtensionJambSpecies.CurrentAnswerBackendName
            If Me.Q212_SpeciesFinishColor_InteriorCasingAccessoriesSpecies IsNot Nothing Then Me.QV212_SpeciesFinishColor_InteriorCasingAccessoriesSpeciesAnswer = Me.Q212_SpeciesFinishColor_InteriorCasingAccessoriesSpecies.CurrentAnswerBackendName
            If Me.Q213_SpeciesFinishColor_StopSpecies IsNot Nothing Then Me.QV213_SpeciesFinishColor_StopSpeciesAnswer = Me.Q213_SpeciesFinishColor_StopSpecies.CurrentAnswerBackendName
            If Me.Q214_SpeciesFinishColor_PocketFillerSpecies IsNot Nothing Then Me.QV214_SpeciesFinishColor_PocketFillerSpeciesAnswer = Me.Q214_SpeciesFinishColor_PocketFillerSpecies.CurrentAnswerBackendName
            If Me.Q215_SpeciesFinishColor_InteriorFrameNosingCoverSpecies IsNot Nothing Then Me.QV215_SpeciesFinishColor_InteriorFrameNosingCoverSpeciesAnswer = Me.Q215_SpeciesFinishColor_InteriorFrameNosingCoverSpecies.CurrentAnswerBackendName
            If Me.Q216_SpeciesFinishColor_ScreenSpecies IsNot Nothing Then Me.QV216_SpeciesFinishColor_ScreenSpeciesAnswer = Me.Q216_SpeciesFinishColor_ScreenSpecies.CurrentAnswerBackendName
            If Me.Q217_SpeciesFinishColor_ExteriorCasingAccessoriesSpecies IsNot Nothing Then Me.QV217_SpeciesFinishColor_ExteriorCasingAccessoriesSpeciesAnswer = Me.Q217_SpeciesFinishColor_ExteriorCasingAccessoriesSpecies.CurrentAnswerBackendName
            If Me.Q218_SpeciesFinishColor_JamblinerCover IsNot Nothing Then Me.QV218_SpeciesFinishColor_JamblinerCoverAnswer = Me.Q218_SpeciesFinishColor_JamblinerCover.CurrentAnswerBackendName
            If Me.Q219_SpeciesFinishColor_ExtensionJambFinish IsNot Nothing Then Me.QV219_SpeciesFinishColor_ExtensionJambFinishAnswer = Me.Q219_SpeciesFinishColor_ExtensionJambFinish.CurrentAnswerBackendName
            ' Interior Color and the more specific interior frame, sash and bar colors below are
            ' stored in separate QV fields. None is copied into another when it is missing.
            If Me.Q220_SpeciesFinishColor_InteriorColor IsNot Nothing Then Me.QV220_SpeciesFinishColor_InteriorColorAnswer = Me.Q220_SpeciesFinishColor_InteriorColor.CurrentAnswerBackendName
            If Me.Q221_SpeciesFinishColor_InteriorFrameColor IsNot Nothing Then Me.QV221_SpeciesFinishColor_InteriorFrameColorAnswer = Me.Q221_SpeciesFinishColor_InteriorFrameColor.CurrentAnswerBackendName
            If Me.Q222_SpeciesFinishColor_InteriorSashColor IsNot Nothing Then Me.QV222_SpeciesFinishColor_InteriorSashColorAnswer = Me.Q222_SpeciesFinishColor_InteriorSashColor.CurrentAnswerBackendName
            If Me.Q223_SpeciesFinishColor_InteriorDividedLiteBarColor IsNot Nothing Then Me.QV223_SpeciesFinishColor_InteriorDividedLiteBarColorAnswer = Me.Q223_SpeciesFinishColor_InteriorDividedLiteBarColor.CurrentAnswerBackendName
            If Me.Q225_SpeciesFinishColor_InteriorFilmFrameColor IsNot Nothing Then Me.QV225_SpeciesFinishColor_InteriorFilmFrameColorAnswer = Me.Q225_SpeciesFinishColor_InteriorFilmFrameColor.CurrentAnswerBackendName
            If Me.Q226_SpeciesFinishColor_InteriorFilmSashColor IsNot Nothing Then Me.QV226_SpeciesFinishColor_InteriorFilmSashColorAnswer = Me.Q226_SpeciesFinishColor_InteriorFilmSashColor.CurrentAnswerBackendName
            If Me.Q227_SpeciesFinishColor_ScreenFinishColor IsNot Nothing Then Me.QV227_SpeciesFinishColor_ScreenFinishColorAnswer = Me.Q227_SpeciesFinishColor_ScreenFinishColor.CurrentAnswerBackendName
            If Me.Q228_SpeciesFinishColor_UnitFinish IsNot Nothing Then Me.QV228_SpeciesFinishColor_UnitFinishAnswer = Me.Q228_SpeciesFinishColor_UnitFinish.CurrentAnswerBackendName
            If Me.Q229_SpeciesFinishColor_UnitColor IsNot Nothing Then Me.QV229_SpeciesFinishColor_UnitColorAnswer = Me.Q229_SpeciesFinishColor_UnitColor.CurrentAnswerBackendName
            If Me.Q230_SpeciesFinishColor_ExteriorFrameColor IsNot Nothing Then Me.QV230_SpeciesFinishColor_ExteriorFrameColorAnswer = Me.Q230_SpeciesFinishColor_ExteriorFrameColor.CurrentAnswerBackendName
            If Me.Q231_SpeciesFinishColor_ExteriorSashColor IsNot Nothing Then Me.QV231_SpeciesFinishColor_ExteriorSashColorAnswer = Me.Q231_SpeciesFinishColor_ExteriorSashColor.CurrentAnswerBackendName
            If Me.Q232_SpeciesFinishColor_ExteriorDividedLiteBarColor IsNot Nothing Then Me.QV232_SpeciesFinishColor_ExteriorDividedLiteBarColorAnswer = Me.Q232_SpeciesFinishColor_ExteriorDividedLiteBarColor.CurrentAnswerBackendName
            If Me.Q233_SpeciesFinishColor_ExteriorHeadTrackColor IsNot Nothing Then Me.QV233_SpeciesFinishColor_ExteriorHeadTrackColorAnswer = Me.Q233_SpeciesFinishColor_ExteriorHeadTrackColor.CurrentAnswerBackendName
            ' Slashes and ampersands appear only in the lookup strings, and both Q and QV field
            ' names drop them. The number is the reliable way to match a question string to its
            ' answer field.
            If Me.Q234_SpeciesFinishColor_ExteriorCasingAccessoriesColor IsNot Nothing Then Me.QV234_SpeciesFinishColor_ExteriorCasingAccessoriesColorAnswer = Me.Q234_SpeciesFinishColor_ExteriorCasingAccessoriesColor.CurrentAnswerBackendName
            If Me.Q235_SpeciesFinishColor_ExteriorFeatureColor IsNot Nothing Then Me.QV235_SpeciesFinishColor_ExteriorFeatureColorAnswer = Me.Q235_SpeciesFinishColor_ExteriorFeatureColor.CurrentAnswerBackendName
            If Me.Q236_SpeciesFinishColor_ExteriorFeatureFrameColor IsNot Nothing Then Me.QV236_SpeciesFinishColor_ExteriorFeatureFrameColorAnswer = Me.Q236_SpeciesFinishColor_ExteriorFeatureFrameColor.CurrentAnswerBackendName
            If Me.Q237_SpeciesFinishColor_ExteriorFeatureSashColor IsNot Nothing Then Me.QV237_SpeciesFinishColor_ExteriorFeatureSashColorAnswer = Me.Q237_SpeciesFinishColor_ExteriorFeatureSashColor.CurrentAnswerBackendName
            If Me.Q238_SpeciesFinishColor_ExteriorFilmFrameColor IsNot Nothing Then Me.QV238_SpeciesFinishColor_ExteriorFilmFrameColorAnswer = Me.Q238_SpeciesFinishColor_ExteriorFilmFrameColor.CurrentAnswerBackendName
            If Me.Q239_SpeciesFinishColor_ExteriorFilmSashColor IsNot Nothing Then Me.QV239_SpeciesFinishColor_ExteriorFilmSashColorAnswer = Me.Q239_SpeciesFinishColor_ExteriorFilmSashColor.CurrentAnswerBackendName
            If Me.Q240_SpeciesFinishColor_ExteriorFilmCasingAccessoriesColor IsNot Nothing Then Me.QV240_SpeciesFinishColor_ExteriorFilmCasingAccessoriesColorAnswer = Me.Q240_SpeciesFinishColor_ExteriorFilmCasingAccessoriesColor.CurrentAnswerBackendName
            If Me.Q241_SpeciesFinishColor_ExteriorCoatingFrameColor IsNot Nothing Then Me.QV241_SpeciesFinishColor_ExteriorCoatingFrameColorAnswer = Me.Q241_SpeciesFinishColor_ExteriorCoatingFrameColor.CurrentAnswerBackendName
            If Me.Q242_SpeciesFinishColor_ExteriorCoatingSashColor IsNot Nothing Then Me.QV242_SpeciesFinishColor_ExteriorCoatingSashColorAnswer = Me.Q242_SpeciesFinishColor_ExteriorCoatingSashColor.CurrentAnswerBackendName
            If Me.Q243_SpeciesFinishColor_ExteriorCoatingCasingAccessoriesColor IsNot Nothing Then Me.QV243_SpeciesFinishColor_ExteriorCoatingCasingAccessoriesColorAnswer = Me.Q243_SpeciesFinishColor_ExteriorCoatingCasingAccessoriesColor.CurrentAnswerBackendName
            If Me.Q245_SpeciesFinishColor_InteriorFinish IsNot Nothing Then Me.QV245_SpeciesFinishColor_InteriorFinishAnswer = Me.Q245_SpeciesFinishColor_InteriorFinish.CurrentAnswerBackendName
            ' Worked path for Exterior Feature when this window has it: the first pass sets Q246,
            ' the parent guard sees a non-Nothing field and skips FindQuestion, and this line
            ' stores this window's answer in QV246.
            If Me.Q246_SpeciesFinishColor_ExteriorFeature IsNot Nothing Then Me.QV246_SpeciesFinishColor_ExteriorFeatureAnswer = Me.Q246_SpeciesFinishColor_ExteriorFeature.CurrentAnswerBackendName
            ' Wood Treatment is handled exactly like the other 52 lines of this pass. No answer is
            ' checked, trimmed or defaulted before it is assigned, so whatever the property
            ' returns on a found question goes straight into QV270.
            If Me.Q270_SpeciesFinishColor_WoodTreatment IsNot Nothing Then Me.QV270_SpeciesFinishColor_WoodTreatmentAnswer = Me.Q270_SpeciesFinishColor_WoodTreatment.CurrentAnswerBackendName
            ' After this line every QV field holds either the answer of the question resolved in
            ' this call or the value it had before the call. Callers cannot tell the two apart
            ' from the field alone. To detect that a question is absent, they must check the
            ' matching Q field for Nothing.
            If Me.Q271_SpeciesFinishColor_FSCUnit IsNot Nothing Then Me.QV271_SpeciesFinishColor_FSCUnitAnswer = Me.Q271_SpeciesFinishColor_FSCUnit.CurrentAnswerBackendName
        End Sub
    End Class


End Class
