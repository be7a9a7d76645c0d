' Brings one window's species, finish and color question group up to date by running a fixed
' sequence of validators and filters over it. The single method looks up every question it needs
' by its displayed text, then hands those Question objects to the class's Validate_ and Filter
' routines in an order where each later step works on the values and visibility the earlier ones
' left. After the per-question passes it runs a tab-wide validation, syncs the match-all triples,
' and filters each custom color or species family together with its approval and vendor questions.
' Last, item-type checks can hide the whole group, hide all but a kept list, or rerun the FSC,
' wood treatment and custom color passes.
Partial Public Class WindowQuestionFiltering_Species_Finish_Color
  Inherits WeltaRia.VSAPKLibrary

#Region " Window "
  Public Sub FilterColorQuestions(ByVal SourceWindow As WeltaRia.AWindow)
    ' Every question lookup below goes through this one group, fetched by its exact name. The
    ' astragal type and the four hardware questions near the end are the exception: they come from
    ' the Hardware-Accessories group of the same window.
    Dim colorGroup As WeltaRia.QuestionGroup = SourceWindow.QuestionGroups("Species-Finish-Color")

    ' A window without this group gets no color filtering at all. The method returns before any
    ' lookup, so none of the validators, hiding rules or FSC and wood treatment passes run.
    If colorGroup Is Nothing Then
      Exit Sub
    End If

    ' Product type and series name are turned into strings once and shared. Series name goes to
    ' six validators: exterior color, VLAL, interior finish, grids-in-airspace, screen color and
    ' screen track. Product type reaches only the screen color validator.
    Dim strProductType As String = SourceWindow.ProductType.ToString
    Dim strSeriesName As String = SourceWindow.SeriesName.ToString

    ' Exterior Items

    Dim ctlUnitColor As WeltaRia.Question = colorGroup.Questions("Unit Color")
    ' The custom unit color question and its eight follow-ups are passed together into
    ' Validate_UnitColor, along with the unit color and sealer questions. The follow-ups are
    ' approval, approver, comments, vendor, quote, the two add-ons and lead time. Each lookup uses
    ' the exact question text, including marks such as "Quote#".
    Dim ctlCustomUnitColor As WeltaRia.Question = colorGroup.Questions("Custom Unit Color")
    Dim ctlCustomUnitColorApproval As WeltaRia.Question = colorGroup.Questions("Custom Unit Color Approval")
    Dim ctlCustomUnitColorApprovedBy As WeltaRia.Question = colorGroup.Questions("Custom Unit Color Approved By")
    Dim ctlCustomUnitColorApprovalComments As WeltaRia.Question = colorGroup.Questions("Custom Unit Color Approval Comments")
    Dim ctlCustomUnitColorVendor As WeltaRia.Question = colorGroup.Questions("Custom Unit Color Vendor")
    Dim ctlCustomUnitColorQuote As WeltaRia.Question = colorGroup.Questions("Custom Unit Color Quote# from Vendor")
    Dim ctlCustomUnitColorListAddOn As WeltaRia.Question = colorGroup.Questions("Custom Unit Color List Add-on")
    Dim ctlCustomUnitColorShippingSetupListAddOn As WeltaRia.Question = colorGroup.Questions("Custom Unit Color Shipping/Setup List Add-on")
    ' This lead time text carries "(Days)" in parentheses. The custom exterior, interior and GIA
    ' families spell it "LeadTime Days" instead, so each family's text has to be copied as written
    ' rather than built from a common pattern.
    Dim ctlCustomUnitColorVendorQuoteLeadTimeDays As WeltaRia.Question = colorGroup.Questions("Custom Unit Color Vendor Quote Lead Time (Days)")

    ' Finish is read only by Validate_VLALFinishColorQuestions, together with the exterior and
    ' interior color questions.
    Dim ctlExteriorFinish As WeltaRia.Question = colorGroup.Questions("Finish")   ' 7/31/17   PJB, PJF alu
    ' The sealer travels with unit color into Validate_UnitColor, so both are settled before the
    ' exterior finish type pass runs.
    Dim ctlUnitFinishSealer As WeltaRia.Question = colorGroup.Questions("Unit Finish Sealer")

    ' Exterior Finish Type is the whole-unit finish. It feeds Validate_ExteriorFinishTypeQuestion
    ' along with the sash, frame, casing, divided lite bar and margin cover finishes. It is later
    ' synced with the frame and sash finishes, and it is one of the four whole-unit questions a
    ' panel insert keeps.
    Dim ctlExteriorFinishType As WeltaRia.Question = colorGroup.Questions("Exterior Finish Type")
    Dim ctlExteriorSashFinish As WeltaRia.Question = colorGroup.Questions("Exterior Sash Finish")
    Dim ctlExteriorFrameFinish As WeltaRia.Question = colorGroup.Questions("Exterior Frame Finish")
    Dim ctlExteriorCasingFinish As WeltaRia.Question = colorGroup.Questions("Exterior Casing Finish")
    Dim ctlExteriorMullCoverFinish As WeltaRia.Question = colorGroup.Questions("Exterior Mull Cover(s) Finish")

    ' Margin cover finish has no validator of its own here. It is handled inside the exterior
    ' finish type call, so its behaviour depends on that call.
    Dim ctlExteriorMarginCoverFinish As WeltaRia.Question = colorGroup.Questions("Exterior Margin Cover Finish")

    ' Divided lite bar finish reaches Validate_ExteriorFinishTypeQuestion next to the exterior bar
    ' material question. Validate_ExteriorBarMaterial has already processed that question by the
    ' time the finish type call runs.
    Dim ctlExteriorDividedLiteBarFinish As WeltaRia.Question = colorGroup.Questions("Exterior Divided Lite Bar Finish")
    ' Head track finish has its own pass. It runs straight after the finish type call and before
    ' the For Exterior Unit Finish question is validated.
    Dim ctlExteriorHeadTrackFinish As WeltaRia.Question = colorGroup.Questions("Exterior Head Track Finish")
    Dim ctlForExteriorUnitFinish As WeltaRia.Question = colorGroup.Questions("For Exterior Unit Finish")
    ' Several steps read Exterior Color: the base color, exterior color and VLAL validators, the
    ' exterior color sync with frame and sash color, and the panel insert keep list. Changing how
    ' it is looked up affects all of them.
    Dim ctlExteriorColor As WeltaRia.Question = colorGroup.Questions("Exterior Color")
    ' The ten Milenix color code questions, five exterior and five interior, are passed to several
    ' validators and filters below. Each later call sees what the earlier ones left behind.
    Dim ctl1stCustomExteriorMilenixColorCode As WeltaRia.Question = colorGroup.Questions("1st Custom Exterior Milenix Color Code")
    ' The five exterior code questions go first to Validate_ExteriorColorQuestions, then to the
    ' custom screen color validator, Validate_CustomColorQuestions and FilterCustomScreenColor, in
    ' that order. A stand-alone wood part runs Validate_CustomColorQuestions on them once more at
    ' the very end.
    Dim ctl2ndCustomExteriorMilenixColorCode As WeltaRia.Question = colorGroup.Questions("2nd Custom Exterior Milenix Color Code")
    Dim ctl3rdCustomExteriorMilenixColorCode As WeltaRia.Question = colorGroup.Questions("3rd Custom Exterior Milenix Color Code")
    Dim ctl4thCustomExteriorMilenixColorCode As WeltaRia.Question = colorGroup.Questions("4th Custom Exterior Milenix Color Code")
    Dim ctl5thCustomExteriorMilenixColorCode As WeltaRia.Question = colorGroup.Questions("5th Custom Exterior Milenix Color Code")
    ' The five interior code questions are first seen by Validate_InteriorCasingColor, early in
    ' the sequence. After that they go to Validate_InteriorCasingColor2, the custom screen color
    ' validator, Validate_CustomColorQuestions and FilterCustomScreenColor.
    Dim ctl1stCustomInteriorMilenixColorCode As WeltaRia.Question = colorGroup.Questions("1st Custom Interior Milenix Color Code")
    Dim ctl2ndCustomInteriorMilenixColorCode As WeltaRia.Question = colorGroup.Questions("2nd Custom Interior Milenix Color Code")
    Dim ctl3rdCustomInteriorMilenixColorCode As WeltaRia.Question = colorGroup.Questions("3rd Custom Interior Milenix Color Code")
    Dim ctl4thCustomInteriorMilenixColorCode As WeltaRia.Question = colorGroup.Questions("4th Custom Interior Milenix Color Code")
    Dim ctl5thCustomInteriorMilenixColorCode As WeltaRia.Question = colorGroup.Questions("5th Custom Interior Milenix Color Code")
    ' Match All Exterior Colors is validated after the base color and before the exterior color
    ' questions. The exterior color pass therefore starts from an already checked match-all
    ' answer.
    Dim ctlExteriorMatchAllColors As WeltaRia.Question = colorGroup.Questions("Match All Exterior Colors")
    ' Exterior sash and frame color are passed to Validate_ExteriorColorQuestions. Afterwards they
    ' form the exterior color triple handed to SyncMatchAllColors, so the sync sees whatever the
    ' validator left in them.
    Dim ctlExteriorSashColor As WeltaRia.Question = colorGroup.Questions("Exterior Sash Color")
    Dim ctlExteriorFrameColor As WeltaRia.Question = colorGroup.Questions("Exterior Frame Color")
    ' Exterior and interior grain fill are validated together in one call, placed after the custom
    ' coating color check.
    Dim ctlExteriorGrainFill As WeltaRia.Question = colorGroup.Questions("Exterior Grain Fill")
    ' The lookup text is just "Base Color", without the Exterior prefix the variable carries.
    ' Validate_BaseColor also receives Exterior Color, and it runs before both the exterior
    ' match-all and exterior color validators.
    Dim ctlExteriorBaseColor As WeltaRia.Question = colorGroup.Questions("Base Color")
    ' Head track color is validated on its own, after the second mull cover color pass and before
    ' the exterior feature questions.
    Dim ctlExteriorHeadTrackColor As WeltaRia.Question = colorGroup.Questions("Exterior Head Track Color")
    ' Casing/accessories color has no separate validator. It is one of the many questions handed
    ' to Validate_ExteriorColorQuestions.
    Dim ctlExteriorCasingAndAccessoriesColor As WeltaRia.Question = colorGroup.Questions("Exterior Casing/Accessories Color")
    ' Mull cover color is validated twice. The first run comes before the exterior color
    ' questions. The second comes after the exterior color, VLAL and astragal color steps, so it
    ' works on what those calls left.
    Dim ctlExteriorMullCoversColor As WeltaRia.Question = colorGroup.Questions("Exterior Mull Cover(s) Color")
    ' Margin cover color is not validated by itself. It travels with the exterior astragal color
    ' into Validate_AstragalColor.
    Dim ctlExteriorMarginCoverColor As WeltaRia.Question = colorGroup.Questions("Exterior Margin Cover Color")
    ' The coating questions run in three steps before any plain exterior color validator: first
    ' the coating itself, then the coating match-all, then the coating colors.
    Dim ctlExteriorCoating As WeltaRia.Question = colorGroup.Questions("Exterior Coating")
    ' Despite its variable name, this holds the "Match All Exterior Coating Colors" question. It
    ' is validated between the coating question and the coating colors.
    Dim ctlMatchAllExteriorCollingColors As WeltaRia.Question = colorGroup.Questions("Match All Exterior Coating Colors")
    ' Coating color, frame color and sash color also form the first triple passed to
    ' SyncMatchAllColors. Coating sync therefore happens before the plain exterior color sync.
    Dim ctlExteriorCoatingColor As WeltaRia.Question = colorGroup.Questions("Exterior Coating Color")
    Dim ctlExteriorCoatingSashColor As WeltaRia.Question = colorGroup.Questions("Exterior Coating Sash Color")
    Dim ctlExteriorCoatingFrameColor As WeltaRia.Question = colorGroup.Questions("Exterior Coating Frame Color")
    ' The coating divided lite bar color is passed to the coating color validator between the sash
    ' color and the frame color.
    Dim ctlExteriorCoatingDividedLiteBarColor As WeltaRia.Question = colorGroup.Questions("Exterior Coating Divided Lite Bar Color")
    Dim ctlExteriorCoatingCasingAccessoriesColor As WeltaRia.Question = colorGroup.Questions("Exterior Coating Casing/Accessories Color")
    ' Despite the variable names, this holds the "Exterior Feature" question, and the next one
    ' holds "Match All Exterior Feature Colors". The feature steps run in that order, followed by
    ' the feature color, sash color and frame color.
    Dim ctlExteriorFeatureFinishType As WeltaRia.Question = colorGroup.Questions("Exterior Feature")
    Dim ctlExteriorFeatureFinishTypeColorSpecific As WeltaRia.Question = colorGroup.Questions("Match All Exterior Feature Colors")
    Dim ctlExteriorFeatureColor As WeltaRia.Question = colorGroup.Questions("Exterior Feature Color")
    Dim ctlExteriorFeatureSashColor As WeltaRia.Question = colorGroup.Questions("Exterior Feature Sash Color")
    Dim ctlExteriorFeatureFrameColor As WeltaRia.Question = colorGroup.Questions("Exterior Feature Frame Color")
    ' The film removal question is passed to Validate_UnitFaceProtectiveFilmApplied, which runs
    ' right after the wire brushed filter.
    Dim ctlUnitFaceProtectiveFilmRemoved As WeltaRia.Question = colorGroup.Questions("Unit Face Protective Film Removed")
    ' Louver color and its custom counterpart are validated in one call. The custom louver
    ' question has no approval or vendor questions and no separate filter.
    Dim ctlLouverColor As WeltaRia.Question = colorGroup.Questions("PTAC Louver Color")
    Dim ctlCustomLouverColor As WeltaRia.Question = colorGroup.Questions("Custom PTAC Louver Color")
    ' Screen track color uses the series name and runs after the custom screen color validator,
    ' before the screen finish questions.
    Dim ctlScreenTrackColor As WeltaRia.Question = colorGroup.Questions("Screen Track Color")
    ' Screen finish and then screen finish color are validated in that order. The custom screen
    ' finish color and its approval questions are filtered much later, with the other custom
    ' families.
    Dim ctlScreenFinish As WeltaRia.Question = colorGroup.Questions("Screen Finish")
    Dim ctlScreenFinishColor As WeltaRia.Question = colorGroup.Questions("Screen Finish Color")
    Dim ctlCustomScreenFinishColor As WeltaRia.Question = colorGroup.Questions("Custom Screen Finish Color")
    ' Exterior astragal color is validated right after the VLAL finish and color pass.
    Dim ctlExteriorAstragalColor As WeltaRia.Question = colorGroup.Questions("Exterior Astragal Color")
    ' Combination color and its custom questions are handled inside
    ' Validate_ExteriorColorQuestions rather than by a separate filter. The custom questions are
    ' approval, approver, comments and the two add-ons.
    Dim ctlCombinationColor As WeltaRia.Question = colorGroup.Questions("Combination Color")
    Dim ctlCustomCombinationColor As WeltaRia.Question = colorGroup.Questions("Custom Combination Color")
    Dim ctlCustomCombinationColorApproval As WeltaRia.Question = colorGroup.Questions("Custom Combination Color Approval")
    Dim ctlCustomCombinationColorApprovedBy As WeltaRia.Question = colorGroup.Questions("Custom Combination Color Approved By")
    Dim ctlCustomCombinationColorApprovalComments As WeltaRia.Question = colorGroup.Questions("Custom Combination Color Approval Comments")
    Dim ctlCustomCombinationColorVendorListAddOn As WeltaRia.Question = colorGroup.Questions("Custom Combination Color List Add-on")
    ' This text ends in "List Add" without "-on", unlike the other shipping/setup add-on lookups,
    ' so it has to stay exactly as written.
    Dim ctlCustomCombinationColorVendorShippingSetupListAddOn As WeltaRia.Question = colorGroup.Questions("Custom Combination Color Shipping/Setup List Add")

    ' This holds the "Exterior Divided Lite Bar Color" question, which
    ' Validate_ExteriorColorQuestions receives among its many arguments.
    Dim ctlExteriorExtrudedDividedLiteBarColor As WeltaRia.Question = colorGroup.Questions("Exterior Divided Lite Bar Color")
    ' GIA bar color gets two separate passes. Validate_GridsInAirspaceColorQuestion checks the bar
    ' color using the series name. Later, FilterCustomGIABarColor handles the custom bar color and
    ' its eight follow-ups.
    Dim ctlGridsInAirspaceBarColor As WeltaRia.Question = colorGroup.Questions("Grids In Airspace Bar Color")
    Dim ctlCustomGIABarColor As WeltaRia.Question = colorGroup.Questions("Custom GIA Bar Color")
    Dim ctlCustomGIABarColorApproval As WeltaRia.Question = colorGroup.Questions("Custom GIA Bar Color Approval")
    Dim ctlCustomGIABarColorApprovedBy As WeltaRia.Question = colorGroup.Questions("Custom GIA Bar Color Approved By")
    Dim ctlCustomGIABarColorApprovalComments As WeltaRia.Question = colorGroup.Questions("Custom GIA Bar Color Approval Comments")
    Dim ctlCustomGIABarColorVendor As WeltaRia.Question = colorGroup.Questions("Custom GIA Bar Color Vendor")
    Dim ctlCustomGIABarColorQuote As WeltaRia.Question = colorGroup.Questions("Custom GIA Bar Color Quote# from Vendor")
    Dim ctlCustomGIABarColorListAddOn As WeltaRia.Question = colorGroup.Questions("Custom GIA Bar Color List Add-on")
    Dim ctlCustomGIABarColorShippingSetupListAddOn As WeltaRia.Question = colorGroup.Questions("Custom GIA Bar Color Shipping/Setup List Add-on")
    Dim ctlCustomGIABarColorVendorQuoteLeadTimeDays As WeltaRia.Question = colorGroup.Questions("Custom GIA Bar Color Vendor Quote LeadTime Days")
    ' The custom exterior color family is passed, together with the matching interior family, into
    ' one Validate_CustomColorQuestions call. The family is the parent, five numbered colors, five
    ' code questions, approval, vendor, quote, add-ons and lead time. Panel inserts keep every
    ' member of both families in their visible list.
    Dim ctlCustomExteriorColor As WeltaRia.Question = colorGroup.Questions("Custom Exterior Color")
    Dim ctl1stCustomExteriorColor As WeltaRia.Question = colorGroup.Questions("1st Custom Exterior Color")
    Dim ctl2ndCustomExteriorColor As WeltaRia.Question = colorGroup.Questions("2nd Custom Exterior Color")
    Dim ctl3rdCustomExteriorColor As WeltaRia.Question = colorGroup.Questions("3rd Custom Exterior Color")
    Dim ctl4thCustomExteriorColor As WeltaRia.Question = colorGroup.Questions("4th Custom Exterior Color")
    Dim ctl5thCustomExteriorColor As WeltaRia.Question = colorGroup.Questions("5th Custom Exterior Color")
    Dim ctlCustomExteriorColorApproval As WeltaRia.Question = colorGroup.Questions("Custom Exterior Color Approval")
    Dim ctlCustomExteriorColorApprovedBy As WeltaRia.Question = colorGroup.Questions("Custom Exterior Color Approved By")
    Dim ctlCustomExteriorColorApprovalComments As WeltaRia.Question = colorGroup.Questions("Custom Exterior Color Approval Comments")
    Dim ctlCustomExteriorColorVendor As WeltaRia.Question = colorGroup.Questions("Custom Exterior Color Vendor")
    Dim ctlCustomExteriorColorQuote As WeltaRia.Question = colorGroup.Questions("Custom Exterior Color Quote# from Vendor")
    Dim ctlCustomExteriorColorPdlExtrudedParts As WeltaRia.Question = colorGroup.Questions("Custom Exterior Color Code - PDL/Extruded Parts")
    Dim ctlCustomExteriorColorWoodParts As WeltaRia.Question = colorGroup.Questions("Custom Exterior Color Code - Wood Parts")
    Dim ctlCustomExteriorColorFrame As WeltaRia.Question = colorGroup.Questions("Custom Exterior Color Code - Frame")
    Dim ctlCustomExteriorColorSash As WeltaRia.Question = colorGroup.Questions("Custom Exterior Color Code - Sash")
    Dim ctlCustomExteriorColorListAddOn As WeltaRia.Question = colorGroup.Questions("Custom Exterior Color List Add-on")
    Dim ctlCustomExteriorColorShippingSetupListAddOn As WeltaRia.Question = colorGroup.Questions("Custom Exterior Color Shipping/Setup List Add-on")
    Dim ctlCustomExteriorColorVendorQuoteLeadTimeDays As WeltaRia.Question = colorGroup.Questions("Custom Exterior Color Vendor Quote LeadTime Days")
    ' Custom exterior coating color is checked twice in the main flow.
    ' Validate_CustomCoatingColorQuestions checks it alone, then FilterCustomExteriorCoatingColor
    ' handles it with its approval, vendor, quote, code and lead time questions. A stand-alone
    ' wood part repeats the first check at the end.
    Dim ctlCustomExteriorCoatingColor As WeltaRia.Question = colorGroup.Questions("Custom Exterior Coating Color")
    ' Exterior film frame, sash and casing colors share one validator, and the interior film frame
    ' and sash colors share the next. Both run after grain fill.
    Dim ctlExteriorFilmFrameColor As WeltaRia.Question = colorGroup.Questions("Exterior Film Frame Color")
    Dim ctlExteriorFilmSashColor As WeltaRia.Question = colorGroup.Questions("Exterior Film Sash Color")
    Dim ctlExteriorFilmCasingColor As WeltaRia.Question = colorGroup.Questions("Exterior Film Casing/Accessories Color")
    Dim ctlInteriorFilmFrameColor As WeltaRia.Question = colorGroup.Questions("Interior Film Frame Color")
    Dim ctlInteriorFilmSashColor As WeltaRia.Question = colorGroup.Questions("Interior Film Sash Color")
    ' Interior Items
    Dim ctlInteriorFinish As WeltaRia.Question = colorGroup.Questions("Interior Finish")
    ' Match All Interior Colors is validated after the interior finish questions and before the
    ' interior color questions. The color pass therefore starts from a checked match-all answer.
    Dim ctlMatchAllInteriorColors As WeltaRia.Question = colorGroup.Questions("Match All Interior Colors")
    Dim ctlInteriorSashFinish As WeltaRia.Question = colorGroup.Questions("Interior Sash Finish")
    Dim ctlInteriorFrameFinish As WeltaRia.Question = colorGroup.Questions("Interior Frame Finish")
    Dim ctlInteriorGrainFill As WeltaRia.Question = colorGroup.Questions("Interior Grain Fill")
    Dim ctlInteriorCasingAndAccessoriesFinish As WeltaRia.Question = colorGroup.Questions("Interior Casing/Accessories Finish")
    ' Grille Finish has no Interior prefix in its text. It is still passed to
    ' Validate_InteriorFinishQuestions with the interior sash, frame and divided lite bar
    ' finishes.
    Dim ctlInteriorGrilleFinish As WeltaRia.Question = colorGroup.Questions("Grille Finish")
    Dim ctlInteriorDividedLiteBarFinish As WeltaRia.Question = colorGroup.Questions("Interior Divided Lite Bar Finish")
    ' The custom casing/accessories finish is validated in the same call as the standard
    ' casing/accessories finish. That call comes right after the casing species check.
    Dim ctlInteriorCustomCasingAndAccessoriesFinish As WeltaRia.Question = colorGroup.Questions("Custom Interior Casing/Accessories Finish")
    ' Interior Color passes through several steps: the VLAL pass, the interior color validator,
    ' the interior color sync with frame and sash, and the panel insert keep list.
    Dim ctlInteriorColor As WeltaRia.Question = colorGroup.Questions("Interior Color")
    Dim ctlInteriorSashColor As WeltaRia.Question = colorGroup.Questions("Interior Sash Color")
    Dim ctlInteriorFrameColor As WeltaRia.Question = colorGroup.Questions("Interior Frame Color")

    ' This holds "Interior Divided Lite Bar Color". Validate_InteriorFinishColorQuestions receives
    ' it together with Extension Jamb Color, and Extension Jamb Color is then validated again by
    ' its own call with its custom counterpart.
    Dim ctlInteriorExtrudedColor As WeltaRia.Question = colorGroup.Questions("Interior Divided Lite Bar Color")
    ' The casing/accessories color and its custom counterpart are validated early, together with
    ' the five interior code questions. The custom one is filtered again near the end with its
    ' approval and vendor questions.
    Dim ctlInteriorCasingAndAccessoriesColor As WeltaRia.Question = colorGroup.Questions("Interior Casing/Accessories Color")
    Dim ctlInteriorCustomCasingAndAccessoriesColor As WeltaRia.Question = colorGroup.Questions("Custom Interior Casing/Accessories Color")
    ' Interior Casing Color is a separate question from the casing/accessories color.
    ' Validate_InteriorCasingColor2 handles it after the head/seat board steps, using the same
    ' five interior code questions.
    Dim ctlInteriorCasingColor As WeltaRia.Question = colorGroup.Questions("Interior Casing Color")
    ' Exterior and then interior cap glaze color each have their own validator. Both run after the
    ' custom euro hinge questions.
    Dim ctlExteriorCapGlazeColor As WeltaRia.Question = colorGroup.Questions("Exterior Cap Glaze Color")
    Dim ctlInteriorCapGlazeColor As WeltaRia.Question = colorGroup.Questions("Interior Cap Glaze Color")
    ' Wood species color match is validated just before the combined custom exterior and interior
    ' color pass.
    Dim ctlWoodSpeciesColorMatch As WeltaRia.Question = colorGroup.Questions("Wood Species Color Match")
    Dim ctlCustomInteriorColor As WeltaRia.Question = colorGroup.Questions("Custom Interior Color")

    Dim ctl1stCustomInteriorColor As WeltaRia.Question = colorGroup.Questions("1st Custom Interior Color")
    Dim ctl2ndCustomInteriorColor As WeltaRia.Question = colorGroup.Questions("2nd Custom Interior Color")
    Dim ctl3rdCustomInteriorColor As WeltaRia.Question = colorGroup.Questions("3rd Custom Interior Color")
    Dim ctl4thCustomInteriorColor As WeltaRia.Question = colorGroup.Questions("4th Custom Interior Color")
    Dim ctl5thCustomInteriorColor As WeltaRia.Question = colorGroup.Questions("5th Custom Interior Color")
    Dim ctlCustomInteriorColorApproval As WeltaRia.Question = colorGroup.Questions("Custom Interior Color Approval")
    Dim ctlCustomInteriorColorApprovedBy As WeltaRia.Question = colorGroup.Questions("Custom Interior Color Approved By")
    Dim ctlCustomInteriorColorApprovalComments As WeltaRia.Question = colorGroup.Questions("Custom Interior Color Approval Comments")
    Dim ctlCustomInteriorColorVendor As WeltaRia.Question = colorGroup.Questions("Custom Interior Color Vendor")
    Dim ctlCustomInteriorColorQuote As WeltaRia.Question = colorGroup.Questions("Custom Interior Color Quote# from Vendor")
    Dim ctlCustomInteriorColorFrame As WeltaRia.Question = colorGroup.Questions("Custom Interior Color Code - Frame")
    Dim ctlCustomInteriorColorSash As WeltaRia.Question = colorGroup.Questions("Custom Interior Color Code - Sash")
    Dim ctlCustomInteriorColorDividedLiteBar As WeltaRia.Question = colorGroup.Questions("Custom Interior Color Code - Divided Lite Bar")
    Dim ctlCustomInteriorColorListAddOn As WeltaRia.Question = colorGroup.Questions("Custom Interior Color List Add-on")
    Dim ctlCustomInteriorColorShippingSetupListAddOn As WeltaRia.Question = colorGroup.Questions("Custom Interior Color Shipping/Setup List Add-on")
    Dim ctlCustomInteriorColorVendorQuoteLeadTimeDays As WeltaRia.Question = colorGroup.Questions("Custom Interior Color Vendor Quote LeadTime Days")
    ' Extension jamb finish is read twice. Validate_ExtensionJambSpecies receives it early on, and
    ' Validate_ExtensionJambFinish handles it again with its custom finish after the interior
    ' color pass.
    Dim ctlExtensionJambFinish As WeltaRia.Question = colorGroup.Questions("Extension Jamb Finish")
    Dim ctlCustomExtensionJambFinish As WeltaRia.Question = colorGroup.Questions("Custom Extension Jamb Finish")
    ' Extension jamb color is read by the interior color validator, then by its own validator with
    ' the custom color. The custom color is finally filtered with its approval, vendor, quote and
    ' lead time questions.
    Dim ctlExtensionJambColor As WeltaRia.Question = colorGroup.Questions("Extension Jamb Color")
    Dim ctlCustomExtensionJambColor As WeltaRia.Question = colorGroup.Questions("Custom Extension Jamb Color")
    '-- Species
    Dim ctlChangeSpecies As WeltaRia.Question = colorGroup.Questions("Change Species")
    ' Change Species, Change Frame Species and Saddle Material go to Validate_ChangeSpecies. It is
    ' the first validator after the FSC and wood treatment filters.
    Dim ctlChangeFrameSpecies As WeltaRia.Question = colorGroup.Questions("Change Frame Species")
    Dim ctlSaddleMaterial As WeltaRia.Question = colorGroup.Questions("Saddle Material")
    Dim ctlExteriorBarMaterial As WeltaRia.Question = colorGroup.Questions("Exterior Bar Material")
    Dim ctlInteriorBarMaterial As WeltaRia.Question = colorGroup.Questions("Interior Bar Material")
    ' Species is one of the thirteen species questions that Validate_Species receives. Within this
    ' section, only it and Change Species are kept in the panel insert list.
    Dim ctlItemSpecies As WeltaRia.Question = colorGroup.Questions("Species")
    Dim ctlSashSpecies As WeltaRia.Question = colorGroup.Questions("Sash Species")
    Dim ctlFrameSpecies As WeltaRia.Question = colorGroup.Questions("Frame Species")
    Dim ctlBasic49JambSpecies As WeltaRia.Question = colorGroup.Questions("Basic 4-9/16 Jamb Species")
    Dim ctlBlindstopSpecies As WeltaRia.Question = colorGroup.Questions("Blindstop Species")
    Dim ctlInside12HeadJambSpecies As WeltaRia.Question = colorGroup.Questions("Inside 1/2 Head Jamb Species")
    Dim ctlInsideStopsSpecies As WeltaRia.Question = colorGroup.Questions("Inside Stops Species")
    Dim ctlOutsideFillerSpecies As WeltaRia.Question = colorGroup.Questions("Outside Jamb Filler Species")
    ' Screen species is in the Validate_Species call and is then validated alone by
    ' Validate_ScreenSpecies straight after, so the second pass starts from the first one's
    ' result.
    Dim ctlScreenSpecies As WeltaRia.Question = colorGroup.Questions("Screen Species")
    ' Custom Species is validated by Validate_Species_CustomSpeciesQuestion and then filtered with
    ' its approval, vendor, quote, add-on and lead time questions. Both steps run after the
    ' match-all syncs.
    Dim ctlCustomSpecies As WeltaRia.Question = colorGroup.Questions("Custom Species")
    ' Grille species is validated on its own, right after the screen species pass.
    Dim ctlGrilleSpecies As WeltaRia.Question = colorGroup.Questions("Grille Species")
    Dim ctlAstragalSpecies As WeltaRia.Question = colorGroup.Questions("Astragal Species")
    Dim ctlStopSpecies As WeltaRia.Question = colorGroup.Questions("Stop Species")
    Dim ctlGlazingBeadSpecies As WeltaRia.Question = colorGroup.Questions("Glazing Bead Species")
    ' Pocket filler species, finish and color are validated as one triple in a single call.
    Dim ctlPocketFillerSpecies As WeltaRia.Question = colorGroup.Questions("Pocket Filler Species")
    Dim ctlPocketFillerFinish As WeltaRia.Question = colorGroup.Questions("Pocket Filler Finish")
    Dim ctlPocketFillerColor As WeltaRia.Question = colorGroup.Questions("Pocket Filler Color")
    ' Interior frame nosing cover species, finish and color form one triple. That triple is
    ' validated right after the pocket filler triple.
    Dim ctlInteriorFrameNosingCoverSpecies As WeltaRia.Question = colorGroup.Questions("Interior Frame Nosing Cover Species")
    Dim ctlInteriorFrameNosingCoverFinish As WeltaRia.Question = colorGroup.Questions("Interior Frame Nosing Cover Finish")
    Dim ctlInteriorFrameNosingCoverColor As WeltaRia.Question = colorGroup.Questions("Interior Frame Nosing Cover Color")
    ' Interior casing/accessories species is validated before the casing finish and casing color
    ' calls that follow it.
    Dim ctlInteriorCasingAndAccessoriesSpecies As WeltaRia.Question = colorGroup.Questions("Interior Casing/Accessories Species")
    ' Exterior casing/accessories species is included in the Validate_Species call, not given its
    ' own validator.
    Dim ctlExteriorCasingAndAccessoriesSpecies As WeltaRia.Question = colorGroup.Questions("Exterior Casing/Accessories Species")


    ' Finger Joints section
    Dim ctlFingerjoints As WeltaRia.Question = colorGroup.Questions("Fingerjoints")
    ' The overall Fingerjoints question and its thirteen per-part questions are passed as one set
    ' to Validate_Fingerjoints. That call runs after the feature and louver steps.
    Dim ctlFingerjointSash As WeltaRia.Question = colorGroup.Questions("Fingerjoint Sash")
    Dim ctlFingerjointFrame As WeltaRia.Question = colorGroup.Questions("Fingerjoint Frame")
    Dim ctlFingerjointExtCasing As WeltaRia.Question = colorGroup.Questions("Fingerjoint Exterior Casing/Accessories")
    Dim ctlFingerjointStiles As WeltaRia.Question = colorGroup.Questions("Fingerjoint Stiles")
    Dim ctlFingerjointSaddle As WeltaRia.Question = colorGroup.Questions("Fingerjoint Saddle")
    Dim ctlFingerjointHeadJamb As WeltaRia.Question = colorGroup.Questions("Fingerjoint Head Jamb")
    Dim ctlFingerjointSideJamb As WeltaRia.Question = colorGroup.Questions("Fingerjoint Side Jamb")
    Dim ctlFingerjointSill As WeltaRia.Question = colorGroup.Questions("Fingerjoint Sill")
    Dim ctlFingerjointBlindstop As WeltaRia.Question = colorGroup.Questions("Fingerjoint Blindstop")
    Dim ctlFingerjointOutsideFiller As WeltaRia.Question = colorGroup.Questions("Fingerjoint Outside Filler")
    Dim ctlFingerjointSillNosing As WeltaRia.Question = colorGroup.Questions("Fingerjoint Sill Nosing")
    Dim ctlFingerjointExteriorMullCasing As WeltaRia.Question = colorGroup.Questions("Fingerjoint Exterior Mull Casing")
    Dim ctlFingerjointScreenPost As WeltaRia.Question = colorGroup.Questions("Fingerjoint Screen Post")

    ' The head/seat board species is validated before the head/seat board finish and color. The
    ' finish-and-color call then receives finish, color, custom color and custom finish, in that
    ' order.
    Dim ctlExtensionJambHeadSeatBoardSpecies As WeltaRia.Question = colorGroup.Questions("Extension Jamb & Head and/or Seat Board Species")
    Dim ctlExtensionJambHeadSeatBoardFinish As WeltaRia.Question = colorGroup.Questions("Extension Jamb & Head and/or Seat Board Finish")
    Dim ctlCustomExtensionJambHeadSeatBoardFinish As WeltaRia.Question = colorGroup.Questions("Custom Ext. Jamb & Head and/or Seat Board Finish")
    Dim ctlExtensionJambHeadSeatBoardColor As WeltaRia.Question = colorGroup.Questions("Extension Jamb & Head and/or Seat Board Color")
    Dim ctlCustomExtensionJambHeadSeatBoardColor As WeltaRia.Question = colorGroup.Questions("Custom Ext. Jamb & Head and/or Seat Board Color")
    ' Jamb type is validated after the second interior casing color pass and before the GIA color
    ' question.
    Dim ctlJambType As WeltaRia.Question = colorGroup.Questions("Jamb Type")
    Dim ctlExtensionJambSpecies As WeltaRia.Question = colorGroup.Questions("Extension Jamb Species")
    ' The jambliner cover, balance cover and interior sill track cover run one after another,
    ' after the astragal type check.
    Dim ctlJamblinerCover As WeltaRia.Question = colorGroup.Questions("Jambliner Cover")
    ' Left unassigned here because the question lives in the Hardware-Accessories group. It is
    ' filled in only when that group exists, just before it is validated.
    Dim ctlAstragalType As WeltaRia.Question
    Dim ctlBalanceCover As WeltaRia.Question = colorGroup.Questions("Balance Cover")
    Dim ctlInteriorSillTrackCover As WeltaRia.Question = colorGroup.Questions("Interior Sill Track Cover")
    ' FSC Unit and FSC List Price go to FilterFSCUnit at the very start. The same filter runs
    ' again later for other shapes and stand-alone wood parts, after the group may have been
    ' hidden.
    Dim ctlFSCUnit As WeltaRia.Question = colorGroup.Questions("FSC Unit")
    ' FSC Mixed Credit is not passed to any filter in the main flow. It appears in the panel
    ' insert keep list.
    Dim ctlFSCMixedCredit As WeltaRia.Question = colorGroup.Questions("FSC Mixed Credit")
    Dim ctlFSCListPrice As WeltaRia.Question = colorGroup.Questions("FSC List Price")
    ' Wood treatment is filtered first, and then its two no-treatment follow-ups are filtered
    ' against it. Both calls run before any species validator.
    Dim ctlWoodTreatment As WeltaRia.Question = colorGroup.Questions("Wood Treatment")
    Dim ctlNoWoodTreatmentListPrice As WeltaRia.Question = colorGroup.Questions("No Wood Treatment List Price")
    ' Despite its variable name, this holds the lead time question of the no wood treatment pair,
    ' not a list price.
    Dim ctlNoWoodTreatmentList As WeltaRia.Question = colorGroup.Questions("No Wood Treatment Quote Lead Time (Days)")
    ' Vinyls color is validated after the protective film question and before the weatherstrip
    ' colors.
    Dim ctlVinylsColor As WeltaRia.Question = colorGroup.Questions("Vinyls Color")
    ' Wire brushed panel and frame are filtered together in one call.
    Dim ctlWireBrushedPanel As WeltaRia.Question = colorGroup.Questions("Wire Brushed Panel")
    Dim ctlWireBrushedFrame As WeltaRia.Question = colorGroup.Questions("Wire Brushed Frame")
    ' The three weatherstrip questions each have their own validator, run one after another:
    ' weatherstrip, vertical weatherstrip, then interlock and weatherstrip.
    Dim ctlWeatherstripColor As WeltaRia.Question = colorGroup.Questions("Weatherstrip Color")
    Dim ctlVerticalWeatherstripColor As WeltaRia.Question = colorGroup.Questions("Vertical Weatherstrip Color")
    Dim ctlInterlockandWeatherstripColor As WeltaRia.Question = colorGroup.Questions("Interlock and Weatherstrip Color")

    ' Frame and sash extrusion finish are validated in one call, then frame and sash extrusion
    ' color in the next. In both calls the frame question is passed before the sash question.
    Dim ctlExteriorSterlingSashExtrusionFinish As WeltaRia.Question = colorGroup.Questions("Exterior Sterling Sash Extrusion Finish")
    Dim ctlExteriorSterlingFrameExtrusionFinish As WeltaRia.Question = colorGroup.Questions("Exterior Sterling Frame Extrusion Finish")
    Dim ctlExteriorSterlingSashExtrusionColor As WeltaRia.Question = colorGroup.Questions("Exterior Sterling Sash Extrusion Color")
    Dim ctlExteriorSterlingFrameExtrusionColor As WeltaRia.Question = colorGroup.Questions("Exterior Sterling Frame Extrusion Color")

    ' The display unit color scheme is the last per-question validator before the tab-wide
    ' validation.
    Dim ctlDisplayUnitColorScheme As WeltaRia.Question = colorGroup.Questions("Display Unit Color Scheme")

    ' Euro hinge color is validated first. Then the custom euro hinge color is validated with its
    ' approval, approver and comments questions, in the next call.
    Dim ctlEuroHingeColor As WeltaRia.Question = colorGroup.Questions("Euro Hinge Color")
    Dim ctlCustomEuroHingeColor As WeltaRia.Question = colorGroup.Questions("Custom Euro Hinge Color")
    Dim ctlCustomEuroHingeColorApproval As WeltaRia.Question = colorGroup.Questions("Custom Euro Hinge Color Approval")
    Dim ctlCustomEuroHingeColorApprovedBy As WeltaRia.Question = colorGroup.Questions("Custom Euro Hinge Color Approved By")
    Dim ctlCustomEuroHingeColorApprovalComments As WeltaRia.Question = colorGroup.Questions("Custom Euro Hinge Color Approval Comments")
    ' Substitute pine veneer is validated after the screen finish color, and it is the single
    ' question in the last group of the panel insert keep list.
    Dim ctlSubstitutePineVeneer As WeltaRia.Question = colorGroup.Questions("Substitute Pine Veneer on Painted Surfaces")
    ' The custom species follow-ups use "Custom Species Approval" and similar texts, without the
    ' word Color that appears in their variable names.
    Dim ctlCustomSpeciesColorApproval As WeltaRia.Question = colorGroup.Questions("Custom Species Approval")
    Dim ctlCustomSpeciesColorApprovedBy As WeltaRia.Question = colorGroup.Questions("Custom Species Approved By")
    Dim ctlCustomSpeciesColorApprovalComments As WeltaRia.Question = colorGroup.Questions("Custom Species Approval Comments")
    Dim ctlCustomSpeciesVendor As WeltaRia.Question = colorGroup.Questions("Custom Species Vendor")
    Dim ctlCustomSpeciesQuote As WeltaRia.Question = colorGroup.Questions("Custom Species Quote# from Vendor")
    Dim ctlCustomSpeciesListAddOn As WeltaRia.Question = colorGroup.Questions("Custom Species List Add-on")
    Dim ctlCustomSpeciesShippingSetupListAddOn As WeltaRia.Question = colorGroup.Questions("Custom Species Shipping/Setup List Add-on")
    ' This text includes "Milenix" and "(Days)", unlike the other custom species questions.
    Dim ctlCustomSpeciesMilenixVendorQuoteLeadTimeDays As WeltaRia.Question = colorGroup.Questions("Custom Species Milenix Vendor Quote Lead Time (Days)")

    ' The custom exterior coating color follow-ups are passed to FilterCustomExteriorCoatingColor
    ' after the custom species and head/seat filters.
    Dim ctlCustomExteriorCoatingColorApproval As WeltaRia.Question = colorGroup.Questions("Custom Exterior Coating Color Approval")
    Dim ctlCustomExteriorCoatingColorApprovedBy As WeltaRia.Question = colorGroup.Questions("Custom Exterior Coating Color Approved By")
    Dim ctlCustomExteriorCoatingColorApprovalComments As WeltaRia.Question = colorGroup.Questions("Custom Exterior Coating Color Approval Comments")
    Dim ctlCustomExteriorCoatingColorVendor As WeltaRia.Question = colorGroup.Questions("Custom Exterior Coating Color Vendor")
    ' The code question sits between the quote and lead time questions in the coating filter call.
    ' That argument order differs from the order these variables are declared in.
    Dim ctlCustomExteriorCoatingColorCode As WeltaRia.Question = colorGroup.Questions("Custom Exterior Coating Color Code")     'Change interface for Forgent - 12/10/2012
    Dim ctlCustomExteriorCoatingColorQuoteNumberFromVendor As WeltaRia.Question = colorGroup.Questions("Custom Exterior Coating Color Quote# from Vendor")
    Dim ctlCustomCoatingColorVendorQuoteLeadTimeDays As WeltaRia.Question = colorGroup.Questions("Custom Coating Color Vendor Quote Lead Time (Days)")

    ' The custom extension jamb color follow-ups are filtered right after the coating family and
    ' before the GIA family.
    Dim ctlCustomExtensionJambColorApproval As WeltaRia.Question = colorGroup.Questions("Custom Extension Jamb Color Approval")
    Dim ctlCustomExtensionJambColorApprovedBy As WeltaRia.Question = colorGroup.Questions("Custom Extension Jamb Color Approved By")
    Dim ctlCustomExtensionJambColorApprovalComments As WeltaRia.Question = colorGroup.Questions("Custom Extension Jamb Color Approval Comments")
    Dim ctlCustomExtensionJambColorVendor As WeltaRia.Question = colorGroup.Questions("Custom Extension Jamb Color Vendor")
    Dim ctlCustomExtensionJambColorQuoteNumberFromVendor As WeltaRia.Question = colorGroup.Questions("Custom Extension Jamb Color Quote# from Vendor")
    ' This lead time text begins "Custom Jamb Color", not "Custom Extension Jamb Color", so it
    ' does not follow the pattern of the rest of this family.
    Dim ctlCustomExtensionJambColorVendorQuoteLeadTimeDays As WeltaRia.Question = colorGroup.Questions("Custom Jamb Color Vendor Quote Lead Time (Days)")

    ' Screen color is validated using product type and series name. The custom screen color is
    ' then validated with all ten code questions, long before the custom screen filter runs.
    Dim ctlScreenColor As WeltaRia.Question = colorGroup.Questions("Screen Color")
    Dim ctlCustomScreenColor As WeltaRia.Question = colorGroup.Questions("Custom Screen Color")
    Dim ctlCustomScreenColorApproval As WeltaRia.Question = colorGroup.Questions("Custom Screen Color Approval")
    Dim ctlCustomScreenColorApprovedBy As WeltaRia.Question = colorGroup.Questions("Custom Screen Color Approved By")
    Dim ctlCustomScreenColorApprovalComments As WeltaRia.Question = colorGroup.Questions("Custom Screen Color Approval Comments")
    Dim ctlCustomScreenColorVendor As WeltaRia.Question = colorGroup.Questions("Custom Screen Color Vendor")
    Dim ctlCustomScreenColorQuoteNumberFromVendor As WeltaRia.Question = colorGroup.Questions("Custom Screen Color Quote# from Vendor")
    Dim ctlCustomScreenColorVendorListAddOn As WeltaRia.Question = colorGroup.Questions("Custom Screen Color List Add-on")
    Dim ctlCustomScreenColorVendorShippingSetupListAddOn As WeltaRia.Question = colorGroup.Questions("Custom Screen Color Shipping/Setup List Add-on")
    Dim ctlCustomScreenColorVendorQuoteLeadTimeDays As WeltaRia.Question = colorGroup.Questions("Custom Screen Color Vendor Quote Lead Time (Days)")
    ' The custom screen finish family has approval, approver, comments and lead time questions
    ' only. Its filter receives no vendor, quote or add-on questions.
    Dim ctlCustomScreenFinishColorApproval As WeltaRia.Question = colorGroup.Questions("Custom Screen Finish Color Approval")
    Dim ctlCustomScreenFinishColorApprovedBy As WeltaRia.Question = colorGroup.Questions("Custom Screen Finish Color Approved By")
    Dim ctlCustomScreenFinishColorApprovalComments As WeltaRia.Question = colorGroup.Questions("Custom Screen Finish Color Approval Comments")
    Dim ctlCustomScreenFinishColorVendorQuoteLeadTimeDays As WeltaRia.Question = colorGroup.Questions("Cust Scrn Finish Color Vendor Quote LeadTime(Days)") 'Change interface for Aluminum - 12/7/2011

    ' The custom jamb and head/seat color follow-ups are filtered together with the custom
    ' head/seat board color question, just after the custom species filter.
    Dim ctlCustomJambHeadSeatColorApproval As WeltaRia.Question = colorGroup.Questions("Custom Jamb & Head/Seat Color Approval")
    Dim ctlCustomJambHeadSeatColorApprovedBy As WeltaRia.Question = colorGroup.Questions("Custom Jamb & Head/Seat Color Approved By")
    Dim ctlCustomJambHeadSeatColorApprovalComments As WeltaRia.Question = colorGroup.Questions("Custom Jamb & Head/Seat Color Approval Comments")
    Dim ctlCustomJambHeadSeatColorVendor As WeltaRia.Question = colorGroup.Questions("Custom Jamb & Head/Seat Color Vendor")
    Dim ctlCustomJambHeadSeatColorQuoteNumberFromVendor As WeltaRia.Question = colorGroup.Questions("Custom Jamb & Head/Seat Color Quote# from Vendor")
    Dim ctlCustomJambHeadSeatColorVendorQuoteLeadTimeDays As WeltaRia.Question = colorGroup.Questions("Cust Jmb/H/S Color Vendor Quote Lead Time (Days)") 'Change interface for Aluminum - 12/7/2011

    ' The custom interior casing follow-ups are filtered last of all the custom families. They are
    ' paired with the custom casing/accessories color question.
    Dim ctlCustomInteriorCasingColorApproval As WeltaRia.Question = colorGroup.Questions("Custom Interior Casing Color Approval")
    Dim ctlCustomInteriorCasingColorApprovedBy As WeltaRia.Question = colorGroup.Questions("Custom Interior Casing Color Approved By")
    Dim ctlCustomInteriorCasingColorApprovalComments As WeltaRia.Question = colorGroup.Questions("Custom Interior Casing Color Approval Comments")
    Dim ctlCustomInteriorCasingColorVendor As WeltaRia.Question = colorGroup.Questions("Custom Interior Casing Color Vendor")
    Dim ctlCustomInteriorCasingColorQuoteNumberFromVendor As WeltaRia.Question = colorGroup.Questions("Custom Interior Casing Color Quote# from Vendor")
    Dim ctlCustomInteriorCasingColorVendorQuoteLeadTimeDays As WeltaRia.Question = colorGroup.Questions("Cust Int Csg Color Vendor Quote Lead Time (Days)") 'Change interface for Aluminum - 12/7/2011

    '*********************
    'FSC logic - 12/01/2010
    '*********************
    FilterFSCUnit(SourceWindow, ctlFSCUnit, ctlFSCListPrice)

    '********************************
    'New Wood Treatment logic - 1/14/2011
    '********************************
    FilterWoodTreatment(SourceWindow, ctlWoodTreatment)
    ' FilterNoWoodTreatmentQuestions runs after FilterWoodTreatment, so it reads the wood
    ' treatment question as that filter left it.
    Me.FilterNoWoodTreatmentQuestions(SourceWindow, ctlWoodTreatment, ctlNoWoodTreatmentListPrice, ctlNoWoodTreatmentList)

    '-- These functions can change the visibility of custom questions
    '-- so these need to be run before functions that run on bases of existing questions
    Validate_ChangeSpecies(SourceWindow, ctlChangeSpecies, ctlChangeFrameSpecies, ctlSaddleMaterial)

    '-- Validate current species
    Validate_Species(SourceWindow, ctlItemSpecies, ctlSashSpecies, ctlFrameSpecies, ctlBasic49JambSpecies, ctlBlindstopSpecies, ctlInside12HeadJambSpecies, ctlInsideStopsSpecies, ctlOutsideFillerSpecies, ctlAstragalSpecies, ctlStopSpecies, ctlGlazingBeadSpecies, ctlExteriorCasingAndAccessoriesSpecies, ctlScreenSpecies)

    ' Runs after Validate_Species, which already received the screen species question, so this
    ' pass starts from that result.
    Validate_ScreenSpecies(SourceWindow, ctlScreenSpecies)
    ' Grille species is checked alone and is not part of the thirteen-question species call above.
    Validate_GrilleSpecies(SourceWindow, ctlGrilleSpecies)
    ' Exterior bar material is validated before Validate_ExteriorFinishTypeQuestion, which
    ' receives this same question as one of its arguments.
    Validate_ExteriorBarMaterial(SourceWindow, ctlExteriorBarMaterial)
    ' Interior bar material is validated here only. No later call in this method receives it.
    Validate_InteriorBarMaterial(SourceWindow, ctlInteriorBarMaterial)

    '-- Validate Interior Pocket Filler
    Validate_PocketFillerSpeciesFinishColor(SourceWindow, ctlPocketFillerSpecies, ctlPocketFillerFinish, ctlPocketFillerColor)
    '-- Validate Interior Frame Nosing Cover
    Validate_InteriorFrameNosingCoverSpeciesFinishColor(SourceWindow, ctlInteriorFrameNosingCoverSpecies, ctlInteriorFrameNosingCoverFinish, ctlInteriorFrameNosingCoverColor)
    '-- Validate Extension jamb questions
    Validate_ExtensionJambSpecies(SourceWindow, ctlExtensionJambSpecies, ctlExtensionJambFinish)
    '-- Validate New Interior Casing and Accessories Species Question
    Validate_InteriorCasingSpecies(SourceWindow, ctlInteriorCasingAndAccessoriesSpecies)
    '-- Validate New Interior Casing and Accessories Finish and Color Questions
    Validate_InteriorCasingFinishQuestion(SourceWindow, ctlInteriorCasingAndAccessoriesFinish, ctlInteriorCustomCasingAndAccessoriesFinish)
    '-- Validate New Interior Casing and Accessories Color Question
    Validate_InteriorCasingColor(SourceWindow, ctlInteriorCasingAndAccessoriesColor, ctlInteriorCustomCasingAndAccessoriesColor, ctl1stCustomInteriorMilenixColorCode, ctl2ndCustomInteriorMilenixColorCode, ctl3rdCustomInteriorMilenixColorCode, ctl4thCustomInteriorMilenixColorCode, ctl5thCustomInteriorMilenixColorCode)
    '-- Filter Exterior Unit Color Questions
    Validate_UnitColor(SourceWindow, ctlUnitColor, ctlUnitFinishSealer, ctlCustomUnitColor, ctlCustomUnitColorApproval, ctlCustomUnitColorApprovedBy, ctlCustomUnitColorApprovalComments, ctlCustomUnitColorVendor, ctlCustomUnitColorQuote, ctlCustomUnitColorListAddOn, ctlCustomUnitColorShippingSetupListAddOn, ctlCustomUnitColorVendorQuoteLeadTimeDays)
    '-- Validate Finish Type Question
    Validate_ExteriorFinishTypeQuestion(SourceWindow, ctlExteriorFinishType, ctlExteriorSashFinish, ctlExteriorFrameFinish, ctlExteriorCasingFinish, ctlExteriorDividedLiteBarFinish, ctlExteriorBarMaterial, ctlExteriorMarginCoverFinish)
    '-- Validate Exterior Head Track Finish
    Validate_ExteriorHeadTrackFinishTypeQuestion(SourceWindow, ctlExteriorHeadTrackFinish)
    '-- Validate for Exterior and Unit Finish Color Questions
    Validate_ForExteriorUnitFinishQuestion(SourceWindow, ctlForExteriorUnitFinish)
    '-- Validate Coating Question
    Validate_ExteriorCoatingQuestion(SourceWindow, ctlExteriorCoating)
    '-- Validate Match All Coating Color Question
    Validate_MatchAllExteriorCoatingColorQuestion(SourceWindow, ctlMatchAllExteriorCollingColors)
    '-- Validate Exterior Coating Color Question
    Validate_ExteriorCoatingColorQuestion(SourceWindow, ctlExteriorCoatingColor, ctlExteriorCoatingSashColor, ctlExteriorCoatingDividedLiteBarColor, ctlExteriorCoatingFrameColor, ctlExteriorCoatingCasingAccessoriesColor)
    '-- Validate Base Color Question
    Validate_BaseColor(SourceWindow, ctlExteriorBaseColor, ctlExteriorColor)
    '-- Validate Match All Color Question
    Validate_MatchAllExteriorColorQuestion(SourceWindow, ctlExteriorMatchAllColors)
    '-- Validate Exterior Mull Covers Color Question
    Validate_ExteriorMullCoversColorQuestion(SourceWindow, ctlExteriorMullCoversColor)
    '-- Validate Exterior Color Question
    Validate_ExteriorColorQuestions(SourceWindow, strSeriesName, ctlExteriorColor, ctl1stCustomExteriorMilenixColorCode, ctl2ndCustomExteriorMilenixColorCode, ctl3rdCustomExteriorMilenixColorCode, ctl4thCustomExteriorMilenixColorCode, ctl5thCustomExteriorMilenixColorCode, ctlExteriorSashColor, ctlExteriorFrameColor, ctlCombinationColor, ctlCustomCombinationColor, ctlCustomCombinationColorApproval, ctlExteriorExtrudedDividedLiteBarColor, ctlExteriorCasingAndAccessoriesColor, ctlCustomCombinationColorApprovedBy, ctlCustomCombinationColorApprovalComments, ctlCustomCombinationColorVendorListAddOn, ctlCustomCombinationColorVendorShippingSetupListAddOn)
    '-- Validate VLAL finish/color question
    Validate_VLALFinishColorQuestions(SourceWindow, strSeriesName, ctlExteriorFinish, ctlExteriorColor, ctlInteriorColor)
    '-- Validate Exterior Astragal Color Question
    Validate_AstragalColor(SourceWindow, ctlExteriorAstragalColor, ctlExteriorMarginCoverColor)
    '-- Validate Exterior Mull Covers Color Question
    Validate_ExteriorMullCoversColorQuestion(SourceWindow, ctlExteriorMullCoversColor)
    '-- Validate Exterior Head Track Color Question
    Validate_ExteriorHeadTrackColorQuestion(SourceWindow, ctlExteriorHeadTrackColor)
    '-- Validate Exterior Feature Question
    Validate_ExteriorFeatureQuestion(SourceWindow, ctlExteriorFeatureFinishType)
    '-- Validate Match All Exterior Feature Color Question
    Validate_MatchAllExteriorFeatureColorQuestion(SourceWindow, ctlExteriorFeatureFinishTypeColorSpecific)
    '-- Validate Exterior Feature Color Question
    Validate_ExteriorFeatureColorQuestion(SourceWindow, ctlExteriorFeatureColor, ctlExteriorFeatureSashColor, ctlExteriorFeatureFrameColor)
    '-- Validate PTAC Louver Color Question
    Validate_PTACLouverColorQuestion(SourceWindow, ctlLouverColor, ctlCustomLouverColor)
    '-- Validate Fingerjoints
    Validate_Fingerjoints(SourceWindow, ctlFingerjoints, ctlFingerjointSash, ctlFingerjointFrame, ctlFingerjointExtCasing, ctlFingerjointStiles, ctlFingerjointSaddle, ctlFingerjointHeadJamb, ctlFingerjointSideJamb, ctlFingerjointSill, ctlFingerjointBlindstop, ctlFingerjointOutsideFiller, ctlFingerjointSillNosing, ctlFingerjointExteriorMullCasing, ctlFingerjointScreenPost)
    '-- Validate Interior Finish Questions
    Validate_InteriorFinishQuestions(SourceWindow, strSeriesName, ctlInteriorFinish, ctlInteriorSashFinish, ctlInteriorFrameFinish, ctlInteriorGrilleFinish, ctlInteriorDividedLiteBarFinish)
    '-- Validate Match All Interior Colors Question
    Validate_MatchInteriorColorsQuestion(SourceWindow, ctlMatchAllInteriorColors)
    '-- Validate Interior Color Questions
    Validate_InteriorFinishColorQuestions(SourceWindow, ctlInteriorColor, ctlInteriorSashColor, ctlInteriorFrameColor, ctlInteriorExtrudedColor, ctlExtensionJambColor)
    '-- Validate Extension Jamb Finish
    Validate_ExtensionJambFinish(SourceWindow, ctlExtensionJambFinish, ctlCustomExtensionJambFinish)
    '-- Validate Extension Jamb Color
    Validate_ExtensionJambColor(SourceWindow, ctlExtensionJambColor, ctlCustomExtensionJambColor)

    '-- Validate that AL Custom chips DO NOT show
    Validate_CustomCoatingColorQuestions(SourceWindow, ctlCustomExteriorCoatingColor)
    '-- Validate the information is not lost on toggling the MilenixGrain option
    Validate_GrainFill(SourceWindow, ctlExteriorGrainFill, ctlInteriorGrainFill)
    '-- Validate Exterior Film color questions
    Validate_ExteriorFilmColor(SourceWindow, ctlExteriorFilmFrameColor, ctlExteriorFilmSashColor, ctlExteriorFilmCasingColor)
    '-- Validate Interior Film color questions
    Validate_InteriorFilmColor(SourceWindow, ctlInteriorFilmFrameColor, ctlInteriorFilmSashColor)
    '-- Validate Head/Seat board Species, Finish and Color Questions
    Validate_HeadSeatSpecies(SourceWindow, ctlExtensionJambHeadSeatBoardSpecies)             'Must be before H/S Fin/Col 2 for Forgent blood-brain barrier - 10/23/2012
    ' The custom color question passed here is filtered again later with its approval, vendor,
    ' quote and lead time questions.
    Validate_HeadSeatFinishAndColor(SourceWindow, ctlExtensionJambHeadSeatBoardFinish, ctlExtensionJambHeadSeatBoardColor, ctlCustomExtensionJambHeadSeatBoardColor, ctlCustomExtensionJambHeadSeatBoardFinish) 'Must be after H/S Span for Forgent blood-brain barrier - 10/23/2012
    '-- Validate Interior Casing & Accessories Color Question
    Validate_InteriorCasingColor2(SourceWindow, ctlInteriorCasingColor, ctl1stCustomInteriorMilenixColorCode, ctl2ndCustomInteriorMilenixColorCode, ctl3rdCustomInteriorMilenixColorCode, ctl4thCustomInteriorMilenixColorCode, ctl5thCustomInteriorMilenixColorCode)
    '-- Validate Jamb Type selection question
    Validate_JambType(SourceWindow, ctlJambType)
    '-- Validate GIA color Question
    Validate_GridsInAirspaceColorQuestion(SourceWindow, strSeriesName, ctlGridsInAirspaceBarColor)
    '-- Validate Screen Color Question
    Validate_ScreenColorQuestion(SourceWindow, strProductType, strSeriesName, ctlScreenColor)
    '-- Validate Custom Screen Color questions
    Validate_CustomScreenColorQuestion(SourceWindow, ctlCustomScreenColor, ctl1stCustomExteriorMilenixColorCode, ctl2ndCustomExteriorMilenixColorCode, ctl3rdCustomExteriorMilenixColorCode, ctl4thCustomExteriorMilenixColorCode, ctl5thCustomExteriorMilenixColorCode, ctl1stCustomInteriorMilenixColorCode, ctl2ndCustomInteriorMilenixColorCode, ctl3rdCustomInteriorMilenixColorCode, ctl4thCustomInteriorMilenixColorCode, ctl5thCustomInteriorMilenixColorCode)
    '-- Validate Screen Track Color Question
    Validate_ScreenTrackColorQuestion(SourceWindow, strSeriesName, ctlScreenTrackColor)
    '-- Validate Screen finish question
    Validate_ScreenFinishQuestion(SourceWindow, ctlScreenFinish)
    '-- Validate Screen finish Color Question
    Validate_ScreenFinishColorQuestion(SourceWindow, ctlScreenFinishColor)
    '-- Validate Substitute Pine Veneer Question
    Validate_SubstitutePineVeneerQuestion(SourceWindow, ctlSubstitutePineVeneer)
    '-- Validate Euro Hinge Color Question
    Validate_EuroHingeColorQuestion(SourceWindow, ctlEuroHingeColor)
    '-- Validate Custom Euro Hinge Color Stuff
    Validate_CustomEuroHingeColorQuestion(SourceWindow, ctlCustomEuroHingeColor, ctlCustomEuroHingeColorApproval, ctlCustomEuroHingeColorApprovedBy, ctlCustomEuroHingeColorApprovalComments)
    '-- Validate Exterior Cap Glaze Color
    Validate_ExteriorCapGlazeColorQuestion(SourceWindow, ctlExteriorCapGlazeColor)
    '-- Validate Interior Cap Glaze Color
    Validate_InteriorCapGlazeColorQuestion(SourceWindow, ctlInteriorCapGlazeColor)
    '-- Validate Wood Species Color Match
    Validate_WoodSpeciesColorMatch(SourceWindow, ctlWoodSpeciesColorMatch)
    '-- Validate Custom Color stuff
    Validate_CustomColorQuestions(SourceWindow, ctlCustomExteriorColor, ctl1stCustomExteriorColor, ctl2ndCustomExteriorColor, ctl3rdCustomExteriorColor, ctl4thCustomExteriorColor, ctl5thCustomExteriorColor, ctl1stCustomExteriorMilenixColorCode, ctl2ndCustomExteriorMilenixColorCode, ctl3rdCustomExteriorMilenixColorCode, ctl4thCustomExteriorMilenixColorCode, ctl5thCustomExteriorMilenixColorCode, ctlCustomExteriorColorApproval, ctlCustomExteriorColorApprovedBy, ctlCustomExteriorColorApprovalComments, ctlCustomExteriorColorVendor, ctlCustomExteriorColorQuote, ctlCustomExteriorColorListAddOn, ctlCustomExteriorColorShippingSetupListAddOn, ctlCustomExteriorColorVendorQuoteLeadTimeDays, ctlCustomInteriorColor, ctl1stCustomInteriorColor, ctl2ndCustomInteriorColor, ctl3rdCustomInteriorColor, ctl4thCustomInteriorColor, ctl5thCustomInteriorColor, ctl1stCustomInteriorMilenixColorCode, ctl2ndCustomInteriorMilenixColorCode, ctl3rdCustomInteriorMilenixColorCode, ctl4thCustomInteriorMilenixColorCode, ctl5thCustomInteriorMilenixColorCode, ctlCustomInteriorColorApproval, ctlCustomInteriorColorApprovedBy, ctlCustomInteriorColorApprovalComments, ctlCustomInteriorColorVendor, ctlCustomInteriorColorQuote, ctlCustomInteriorColorListAddOn, ctlCustomInteriorColorShippingSetupListAddOn, ctlCustomInteriorColorVendorQuoteLeadTimeDays)

    '-- Validate Astragal Type - not a Color question but tough to fit in a tab by it self; so validate it here
    If SourceWindow.QuestionGroups.Item("Hardware-Accessories") Is Nothing = False Then
      ' The question is fetched only once the hardware group is known to exist. It is then handed
      ' to ValidateCurrentQuestion as found, with no check of its own.
      ctlAstragalType = SourceWindow.QuestionGroups.Item("Hardware-Accessories").Questions.Item("Astragal Type")
      ValidateCurrentQuestion(ctlAstragalType, SourceWindow)
    End If

    '-- Validate jambliner cover question
    Validate_JamblinerCoverQuestion(SourceWindow, ctlJamblinerCover)

    '-- Filter Balance Cover Question
    Filter_BalanceCoverQuestion(SourceWindow, ctlBalanceCover)

    '-- Validate the Sill Track Cover question
    Validate_SillTrackCover(SourceWindow, ctlInteriorSillTrackCover)

    ' Wire brushed panel and frame are filtered in one call, late in the sequence and after the
    ' sill track cover.
    FilterWireBrushedPanel(SourceWindow, ctlWireBrushedPanel, ctlWireBrushedFrame)
    Validate_UnitFaceProtectiveFilmApplied(SourceWindow, ctlUnitFaceProtectiveFilmRemoved)

    '-- Vinyls Color
    Validate_VinylsColorQuestion(SourceWindow, ctlVinylsColor)

    '-- Weatherstrip colors
    Validate_WeatherstripColorQuestion(SourceWindow, ctlWeatherstripColor)
    Validate_VerticalWeatherstripColor(SourceWindow, ctlVerticalWeatherstripColor)
    Validate_InterlockandWeatherstripColorQuestion(SourceWindow, ctlInterlockandWeatherstripColor)

    '-- Exterior Sterling extrusion finish and color
    Validate_ExteriorSterlingExtrusionFinishQuestion(SourceWindow, ctlExteriorSterlingFrameExtrusionFinish, ctlExteriorSterlingSashExtrusionFinish)
    Validate_ExteriorSterlingExtrusionColorQuestion(SourceWindow, ctlExteriorSterlingFrameExtrusionColor, ctlExteriorSterlingSashExtrusionColor)

    'Display Colors
    Validate_DisplayUnitColorSchemeQuestion(SourceWindow, ctlDisplayUnitColorScheme)

    ' The tab-wide validation takes only the window. It runs after every per-question validator
    ' and before the match-all syncs and the custom family filters.
    ValidateSpecies_Finish_Color_Tab(SourceWindow)

    '-- Synch Match All Interior and Exterior color questions
    SyncMatchAllColors(SourceWindow, colorGroup, ctlExteriorCoatingColor, ctlExteriorCoatingFrameColor, ctlExteriorCoatingSashColor)
    ' Each sync receives the group plus a whole-unit question followed by its frame and sash
    ' counterparts. The coating triple is synced first, then exterior color, exterior finish,
    ' interior color and interior finish.
    SyncMatchAllColors(SourceWindow, colorGroup, ctlExteriorColor, ctlExteriorFrameColor, ctlExteriorSashColor)
    SyncMatchAllColors(SourceWindow, colorGroup, ctlExteriorFinishType, ctlExteriorFrameFinish, ctlExteriorSashFinish)
    SyncMatchAllColors(SourceWindow, colorGroup, ctlInteriorColor, ctlInteriorFrameColor, ctlInteriorSashColor)
    SyncMatchAllColors(SourceWindow, colorGroup, ctlInteriorFinish, ctlInteriorFrameFinish, ctlInteriorSashFinish)


    '-- Validate Custom Species question
    Validate_Species_CustomSpeciesQuestion(SourceWindow, ctlCustomSpecies)
    ' The custom family filters run after the syncs. Each receives a custom question followed by
    ' its approval questions and, for most families, vendor and quote questions, so each filter
    ' sees the parent value left by every earlier pass.
    FilterCustomSpecies(SourceWindow, ctlCustomSpecies, ctlCustomSpeciesColorApproval, ctlCustomSpeciesColorApprovedBy, ctlCustomSpeciesColorApprovalComments, ctlCustomSpeciesVendor, ctlCustomSpeciesQuote, ctlCustomSpeciesListAddOn, ctlCustomSpeciesShippingSetupListAddOn, ctlCustomSpeciesMilenixVendorQuoteLeadTimeDays)
    FilterCustomExtensionJambHeadSeatColor(SourceWindow, ctlCustomExtensionJambHeadSeatBoardColor, ctlCustomJambHeadSeatColorApproval, ctlCustomJambHeadSeatColorApprovedBy, ctlCustomJambHeadSeatColorApprovalComments, ctlCustomJambHeadSeatColorVendor, ctlCustomJambHeadSeatColorQuoteNumberFromVendor, ctlCustomJambHeadSeatColorVendorQuoteLeadTimeDays)
    FilterCustomExteriorCoatingColor(SourceWindow, ctlCustomExteriorCoatingColor, ctlCustomExteriorCoatingColorApproval, ctlCustomExteriorCoatingColorApprovedBy, ctlCustomExteriorCoatingColorApprovalComments, ctlCustomExteriorCoatingColorVendor, ctlCustomExteriorCoatingColorQuoteNumberFromVendor, ctlCustomExteriorCoatingColorCode, ctlCustomCoatingColorVendorQuoteLeadTimeDays)
    FilterCustomExtensionJambColor(SourceWindow, ctlCustomExtensionJambColor, ctlCustomExtensionJambColorApproval, ctlCustomExtensionJambColorApprovedBy, ctlCustomExtensionJambColorApprovalComments, ctlCustomExtensionJambColorVendor, ctlCustomExtensionJambColorQuoteNumberFromVendor, ctlCustomExtensionJambColorVendorQuoteLeadTimeDays)
    ' The GIA filter receives the custom bar color and its eight follow-ups. The bar color
    ' question itself was validated earlier with the series name.
    FilterCustomGIABarColor(SourceWindow, ctlCustomGIABarColor, ctlCustomGIABarColorApproval, ctlCustomGIABarColorApprovedBy, ctlCustomGIABarColorApprovalComments, ctlCustomGIABarColorVendor, ctlCustomGIABarColorQuote, ctlCustomGIABarColorListAddOn, ctlCustomGIABarColorShippingSetupListAddOn, ctlCustomGIABarColorVendorQuoteLeadTimeDays)
    ' Custom screen color receives the same ten Milenix color code questions that the earlier
    ' screen, casing and custom color calls already worked on. Whatever those calls set is the
    ' starting point here.
    FilterCustomScreenColor(SourceWindow, ctlCustomScreenColor, ctl1stCustomExteriorMilenixColorCode, ctl2ndCustomExteriorMilenixColorCode, ctl3rdCustomExteriorMilenixColorCode, ctl4thCustomExteriorMilenixColorCode, ctl5thCustomExteriorMilenixColorCode, ctl1stCustomInteriorMilenixColorCode, ctl2ndCustomInteriorMilenixColorCode, ctl3rdCustomInteriorMilenixColorCode, ctl4thCustomInteriorMilenixColorCode, ctl5thCustomInteriorMilenixColorCode, ctlCustomScreenColorApproval, ctlCustomScreenColorApprovedBy, ctlCustomScreenColorApprovalComments, ctlCustomScreenColorVendor, ctlCustomScreenColorQuoteNumberFromVendor, ctlCustomScreenColorVendorListAddOn, ctlCustomScreenColorVendorShippingSetupListAddOn, ctlCustomScreenColorVendorQuoteLeadTimeDays)
    ' The custom screen finish filter receives approval, approver, comments and lead time, and no
    ' vendor questions.
    FilterCustomScreenFinishColor(SourceWindow, ctlCustomScreenFinishColor, ctlCustomScreenFinishColorApproval, ctlCustomScreenFinishColorApprovedBy, ctlCustomScreenFinishColorApprovalComments, ctlCustomScreenFinishColorVendorQuoteLeadTimeDays)
    ' The custom casing/accessories color filtered here is the one Validate_InteriorCasingColor
    ' checked near the start.
    FilterCustomInteriorCasingColor(SourceWindow, ctlInteriorCustomCasingAndAccessoriesColor, ctlCustomInteriorCasingColorApproval, ctlCustomInteriorCasingColorApprovedBy, ctlCustomInteriorCasingColorApprovalComments, ctlCustomInteriorCasingColorVendor, ctlCustomInteriorCasingColorQuoteNumberFromVendor, ctlCustomInteriorCasingColorVendorQuoteLeadTimeDays)

    'Adding Hardware-Accessories - Auxiliary Security Lock and Hardware Color Question for Forgent Windows and Doors
    If SourceWindow.QuestionGroups.Item("Hardware-Accessories") Is Nothing = False Then
      ' Each hardware question repeats the group check, and the lookup inside runs only when the
      ' group exists. A window without that group skips all four of these validations.
      Dim ctlHardwareColor As WeltaRia.Question = SourceWindow.QuestionGroups("Hardware-Accessories").Questions("Hardware Color")
      ValidateCurrentQuestion(ctlHardwareColor, SourceWindow)
    End If

    If SourceWindow.QuestionGroups.Item("Hardware-Accessories") Is Nothing = False Then
      Dim ctlHandleColor As WeltaRia.Question = SourceWindow.QuestionGroups("Hardware-Accessories").Questions("Handle Color")
      ValidateCurrentQuestion(ctlHandleColor, SourceWindow)
    End If

    If SourceWindow.QuestionGroups.Item("Hardware-Accessories") Is Nothing = False Then
      Dim ctlHingeCoverColor As WeltaRia.Question = SourceWindow.QuestionGroups("Hardware-Accessories").Questions("Hinge Cover Color")
      ValidateCurrentQuestion(ctlHingeCoverColor, SourceWindow)
    End If

    If SourceWindow.QuestionGroups.Item("Hardware-Accessories") Is Nothing = False Then
      Dim ctlAuxiliarySecurityLock As WeltaRia.Question = SourceWindow.QuestionGroups("Hardware-Accessories").Questions("Auxiliary Security Lock")
      ValidateCurrentQuestion(ctlAuxiliarySecurityLock, SourceWindow)
    End If

    '***********************************
    'Concerned Customer Color Filtering
    '***********************************
    If CSSharedFunctions.CC_IsOtherMilenixItem(SourceWindow) Or _
       CSSharedFunctions.CC_IsOtherMilenixPart(SourceWindow) Or _
       (CSSharedFunctions.CC_IsOtherShape(SourceWindow) And (CSSharedFunctions.CC_IsForgent(SourceWindow) Or CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow))) Or _
       CSSharedFunctions.CC_IsCustomUnit(SourceWindow) Or _
       CSSharedFunctions.CC_IsTestItem(SourceWindow) Or _
       CSSharedFunctions.CC_IsSpecialOrderItem(SourceWindow) Or _
       (CSSharedFunctions.CC_IsStandAloneComponentParts(SourceWindow) And Not (CSSharedFunctions.CC_IsStandAloneComponentPartsScreen(SourceWindow) Or CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(SourceWindow) Or CSSharedFunctions.CC_IsStandAloneComponentPartsPanelInsert(SourceWindow))) Then

      ' Hiding here comes after every validator, so for these item kinds it overrides any
      ' visibility set above. An other shape triggers it only when one of the two CC_Is checks
      ' beside it also holds. A stand-alone component part triggers it unless it is a screen,
      ' glass or panel insert.
      colorGroup.HideAllQuestions()
    End If

    ' Panel inserts escaped the hide-all above, so this block trims the group instead. Questions
    ' missing from the list are hidden, and listed ones keep the visibility the validators gave
    ' them.
    If CSSharedFunctions.CC_IsStandAloneComponentPartsPanelInsert(SourceWindow) Then
      '-- Create a new list - dont add unexp to Q3 to make visible again..
      Dim m_newList As WeltaRia.QuestionList = New WeltaRia.QuestionList
      ' The kept list covers FSC, wood treatment, species, the custom species family, the four
      ' whole-unit finish and color questions, both custom color families, and substitute pine
      ' veneer.
      With m_newList
        .AddRange(New WeltaRia.Question() _
                           {ctlFSCUnit, ctlFSCListPrice, ctlFSCMixedCredit, ctlFSCListPrice})
        .AddRange(New WeltaRia.Question() _
                           {ctlWoodTreatment, ctlNoWoodTreatmentListPrice, ctlNoWoodTreatmentList})
        .AddRange(New WeltaRia.Question() _
                           {ctlChangeSpecies, ctlItemSpecies})
        .AddRange(New WeltaRia.Question() _
                           {ctlCustomSpecies, ctlCustomSpeciesColorApproval, ctlCustomSpeciesColorApprovedBy, ctlCustomSpeciesColorApprovalComments, ctlCustomSpeciesVendor, ctlCustomSpeciesQuote, ctlCustomSpeciesListAddOn, ctlCustomSpeciesShippingSetupListAddOn, ctlCustomSpeciesMilenixVendorQuoteLeadTimeDays})
        .AddRange(New WeltaRia.Question() _
                           {ctlExteriorFinishType, ctlExteriorColor, ctlInteriorFinish, ctlInteriorColor})

        .AddRange(New WeltaRia.Question() _
                            {ctlCustomExteriorColor, ctl1stCustomExteriorColor, ctl2ndCustomExteriorColor, ctl3rdCustomExteriorColor, ctl4thCustomExteriorColor, ctl5thCustomExteriorColor, ctl1stCustomExteriorMilenixColorCode, ctl2ndCustomExteriorMilenixColorCode, ctl3rdCustomExteriorMilenixColorCode, ctl4thCustomExteriorMilenixColorCode, ctl5thCustomExteriorMilenixColorCode, ctlCustomExteriorColorApproval, ctlCustomExteriorColorApprovedBy, ctlCustomExteriorColorApprovalComments, ctlCustomExteriorColorVendor, ctlCustomExteriorColorQuote, ctlCustomExteriorColorListAddOn, ctlCustomExteriorColorShippingSetupListAddOn, ctlCustomExteriorColorVendorQuoteLeadTimeDays, ctlCustomInteriorColor, ctl1stCustomInteriorColor, ctl2ndCustomInteriorColor, ctl3rdCustomInteriorColor, ctl4thCustomInteriorColor, ctl5thCustomInteriorColor, ctl1stCustomInteriorMilenixColorCode, ctl2ndCustomInteriorMilenixColorCode, ctl3rdCustomInteriorMilenixColorCode, ctl4thCustomInteriorMilenixColorCode, ctl5thCustomInteriorMilenixColorCode, ctlCustomInteriorColorApproval, ctlCustomInteriorColorApprovedBy, ctlCustomInteriorColorApprovalComments, ctlCustomInteriorColorVendor, ctlCustomInteriorColorQuote, ctlCustomInteriorColorListAddOn, ctlCustomInteriorColorShippingSetupListAddOn, ctlCustomInteriorColorVendorQuoteLeadTimeDays})

        .AddRange(New WeltaRia.Question() _
                           {ctlSubstitutePineVeneer})

      End With

      'Now hide everything but what is in the new list from the panelinsert questiongroup
      For Each questionToCheck As WeltaRia.Question In colorGroup.Questions
        ' Membership is tested against the Question objects looked up above, so the list has to
        ' hold those same objects.
        If Not m_newList.Contains(questionToCheck) Then
          ' The loop only ever hides questions and never sets one visible.
          questionToCheck.Visible = False
        End If
      Next
    End If

    '-- Show/Hide Other Item Description Field for Other Shapes
    If CSSharedFunctions.CC_IsOtherShape(SourceWindow) Then
      ' For other shapes, the description question is shown after any hide-all, so an other shape
      ' whose group was just hidden still shows it. The Nothing check covers groups that lack this
      ' question.
      If Not colorGroup.Questions("Other Species-Finish-Color Description") Is Nothing Then
        colorGroup.Questions("Other Species-Finish-Color Description").Visible = True
      End If

      '-- Set FSC Description On Demand Questions
      ctlFSCUnit = colorGroup.Questions("FSC Unit")
      ' FSC filtering is repeated on the state left after hiding. Only FSC Unit and the list price
      ' reach the filter.
      ctlFSCMixedCredit = colorGroup.Questions("FSC Mixed Credit")

      FilterFSCUnit(SourceWindow, ctlFSCUnit, ctlFSCListPrice)
    End If

    '-- SAC wood parts in Doors
    '-- PJF/PJB 18878, apply wood conventions to "wood parts"
    '-- These items should have one species, finish, color for all wood pieces
    If CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(SourceWindow) Then
      ' Only wood parts that have the first custom exterior color question get the custom color
      ' and custom coating passes again. The check looks at that one question alone.
      If Not ctl1stCustomExteriorColor Is Nothing Then
        ' Repeated after the hiding rules above, so the custom color families are validated once
        ' more on the state they left.
        Validate_CustomColorQuestions(SourceWindow, ctlCustomExteriorColor, ctl1stCustomExteriorColor, ctl2ndCustomExteriorColor, ctl3rdCustomExteriorColor, ctl4thCustomExteriorColor, ctl5thCustomExteriorColor, ctl1stCustomExteriorMilenixColorCode, ctl2ndCustomExteriorMilenixColorCode, ctl3rdCustomExteriorMilenixColorCode, ctl4thCustomExteriorMilenixColorCode, ctl5thCustomExteriorMilenixColorCode, ctlCustomExteriorColorApproval, ctlCustomExteriorColorApprovedBy, ctlCustomExteriorColorApprovalComments, ctlCustomExteriorColorVendor, ctlCustomExteriorColorQuote, ctlCustomExteriorColorListAddOn, ctlCustomExteriorColorShippingSetupListAddOn, ctlCustomExteriorColorVendorQuoteLeadTimeDays, ctlCustomInteriorColor, ctl1stCustomInteriorColor, ctl2ndCustomInteriorColor, ctl3rdCustomInteriorColor, ctl4thCustomInteriorColor, ctl5thCustomInteriorColor, ctl1stCustomInteriorMilenixColorCode, ctl2ndCustomInteriorMilenixColorCode, ctl3rdCustomInteriorMilenixColorCode, ctl4thCustomInteriorMilenixColorCode, ctl5thCustomInteriorMilenixColorCode, ctlCustomInteriorColorApproval, ctlCustomInteriorColorApprovedBy, ctlCustomInteriorColorApprovalComments, ctlCustomInteriorColorVendor, ctlCustomInteriorColorQuote, ctlCustomInteriorColorListAddOn, ctlCustomInteriorColorShippingSetupListAddOn, ctlCustomInteriorColorVendorQuoteLeadTimeDays)
        Validate_CustomCoatingColorQuestions(SourceWindow, ctlCustomExteriorCoatingColor)
      End If

      '-- FSC
      ctlFSCUnit = colorGroup.Questions("FSC Unit")
      ctlFSCMixedCredit = colorGroup.Questions("FSC Mixed Credit")
      FilterFSCUnit(SourceWindow, ctlFSCUnit, ctlFSCListPrice)

      '-- Wood Treatment is N/A
      ctlWoodTreatment = colorGroup.Questions("Wood Treatment")
      ctlNoWoodTreatmentListPrice = colorGroup.Questions("No Wood Treatment List Price")
      ctlNoWoodTreatmentList = colorGroup.Questions("No Wood Treatment Quote Lead Time (Days)")
      FilterWoodTreatment(SourceWindow, ctlWoodTreatment)
      Me.FilterNoWoodTreatmentQuestions(SourceWindow, ctlWoodTreatment, ctlNoWoodTreatmentListPrice, ctlNoWoodTreatmentList)
    End If

  End Sub
#End Region
End Class
