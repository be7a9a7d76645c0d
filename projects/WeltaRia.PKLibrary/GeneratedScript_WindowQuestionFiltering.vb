' Applies rule-driven changes to one window's configuration questions, its grille patterns and a
' few backend numeric answers. Each public override first runs the base implementation, returns
' early when the window is Nothing, and then builds snapshot objects that resolve question
' references, current answers and window properties once, before any change is made. Chains of OR
' and AND tests over those snapshots decide whether to hide a question, a single answer, a whole
' question group or a grille pattern, or to set an answer. Named custom conditions are evaluated
' lazily through CustomCondition and cached in paired CFNotSet_/CF_ fields on the snapshot, so the
' private helper methods that receive the same snapshot share those results with their caller.
' When debug mode and the history permission are both on, each action is also logged through
' AddQAScriptHistory.
Imports WeltaRia
Imports WeltaRia.VSAPKLibrary


''' <summary>
''' Overrides four hooks of NonCS_WindowQuestionFiltering. Each override calls MyBase before doing
''' anything else, so the base behaviour runs before these rules even when the window argument is
''' Nothing.
''' </summary>
Public Class GeneratedScript_WindowQuestionFiltering
	Inherits NonCS_WindowQuestionFiltering

''' <summary>
''' Hides Unit, Glass and Species-Finish-Color questions, or single answers within them, for one
''' window. WindowQuestionFiltering_S1 runs first on the same WindowInfo_WNF snapshot and prunes the
''' Unit Type answer list. Each block below then recomputes FilterAnswers from scratch, so one
''' block's outcome does not carry into the next. Tape Applied and Glass Pattern on which Surface of
''' Glass are made visible and unlocked. Every other action hides something or calls the
''' FilterAnswersBasedOnGroup custom action.
''' </summary>
<JitInPKCaching> _
Public Overrides Sub WindowQuestionFiltering(ByVal SourceWindow As AWindow)
	' The base filtering runs before the null guard, so it is still called when SourceWindow is
	' Nothing; the rules below then act on whatever state the base left in place.
	MyBase.WindowQuestionFiltering(SourceWindow)


	' Everything after this line dereferences SourceWindow, through ParentWrapping, Grilleapp and
	' ParentWindowset, so a Nothing window has to stop here.
	If SourceWindow Is Nothing Then Return


	Dim Window As AWindow = Nothing
	Dim Wrapping As AVSAWrapping = Nothing
	Dim GA As AGrilleApp = Nothing
	Dim ShowQAScriptDebug As Boolean


	Window = SourceWindow : Wrapping = SourceWindow.ParentWrapping : GA = SourceWindow.Grilleapp 'sets the target window which this action applies to

	' Both IIf branches are constants, so the result is simply DebugMode AndAlso the history
	' permission. When it is False, no AddQAScriptHistory call below runs, but the filtering
	' itself behaves the same.
	ShowQAScriptDebug = IIf(DebugMode AndAlso ParadigmPlusAppConfig.CanViewQAScriptHistory, True, False)


	Dim FilterAnswers As Boolean
	Dim WSG As AWindowGroup = Nothing, ws As AWindowset = Nothing
	ws = SourceWindow.ParentWindowset
	If ws IsNot Nothing Then WSG = ws.ParentWindowGroup
	' The snapshot reads series, shape, product types, configuration, question references and
	' current backend answer names now. Later hides do not refresh these values, so every test
	' below sees the answers as they were on entry to this method.
	Dim winProps As New WindowInfo_WNF(Window)


	' FilterAnswers is set to True just before the test, so S1 runs on every call, and it runs
	' before the blocks below. Condition results it caches on winProps, such as IsVinyl,
	' IsExteriorDoor or IsLiftandSlide, are reused here instead of calling CustomCondition again.
	FilterAnswers = True
	If FilterAnswers Then
		WindowQuestionFiltering_S1(SourceWindow, winProps)
	End If

	' Pattern used for every named condition in this class: CFNotSet_ starts True, so the first
	' use calls CustomCondition with a new parameter wrapping SourceWindow, stores the result in
	' CF_ and clears the flag. Any later use, in this method or in a helper sharing winProps,
	' reads the stored value. A result cached here is not re-evaluated after later hides.
	If winProps.CFNotSet_IsFoldingDoorOrWindow Then winProps.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsFoldingDoorOrWindow = False
	' The Inswing hide is an OR of three AND-groups: a folding door or window for which the
	' negated second condition holds, or an exterior door that IsTwoWide combined with one of two
	' Performance answers. Each later group is tried only while FilterAnswers is still False.
	FilterAnswers = winProps.CF_IsFoldingDoorOrWindow
	If FilterAnswers Then
		' Evaluated only for folding units; for anything else FilterAnswers is already False and
		' this cache entry stays unset.
		If winProps.CFNotSet_IsVistaLuxeAL Then winProps.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsVistaLuxeAL = False
		FilterAnswers = Not winProps.CF_IsVistaLuxeAL
	End If
	If Not FilterAnswers Then
		' A missing Performance question leaves the answer field Nothing, which does not equal
		' this text, so such a window skips the group.
		FilterAnswers = winProps.QV8_Performance_PerformanceAnswer = "Impact Missile D - Zone 4"
		If FilterAnswers Then
			' The exterior-door and two-wide results are cached here, so the Not Rated group below
			' reuses them if it is reached.
			If winProps.CFNotSet_IsExteriorDoor Then winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsExteriorDoor = False
			FilterAnswers = winProps.CF_IsExteriorDoor
		End If
		If FilterAnswers Then
			If winProps.CFNotSet_IsTwoWide Then winProps.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsTwoWide = False
			FilterAnswers = winProps.CF_IsTwoWide
		End If
	End If
	' Same AND-group as above with the "Not Rated" Performance answer. If the previous group
	' already reached the exterior-door and two-wide conditions, their cached values are read
	' instead of being evaluated again.
	If Not FilterAnswers Then
		FilterAnswers = winProps.QV8_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated"
		If FilterAnswers Then
			If winProps.CFNotSet_IsExteriorDoor Then winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsExteriorDoor = False
			FilterAnswers = winProps.CF_IsExteriorDoor
		End If
		If FilterAnswers Then
			If winProps.CFNotSet_IsTwoWide Then winProps.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsTwoWide = False
			FilterAnswers = winProps.CF_IsTwoWide
		End If
	End If
	' SetVisible(False, "Inswing") hides just that answer and leaves the Operation question itself
	' shown. The null check skips windows where Operation was found neither on the window nor on
	' its parent window.
	If FilterAnswers AndAlso winProps.Q6_Unit_Operation IsNot Nothing Then
		winProps.Q6_Unit_Operation.Answers.SetVisible(False, "Inswing") 'Unit : Operation
		' Logging runs after the change and only when the debug flag is set. It records the group,
		' question and hidden answer name with the window, so with the flag off a rule leaves no
		' history entry.
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(58595, "Unit", "Operation", "Inswing", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
	End If

	' The whole Operation question is hidden for series 36, for lift-and-slide, sliding-door or
	' multi-slide units, or for any window-type product. The series test comes first, so the three
	' custom conditions are called only for other series and in this order, each only while the
	' previous ones were False.
	FilterAnswers = winProps.iSeriesID = 36
	If Not FilterAnswers Then
		If winProps.CFNotSet_IsLiftandSlide Then winProps.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsLiftandSlide = False
		FilterAnswers = winProps.CF_IsLiftandSlide
	End If
	If Not FilterAnswers Then
		If winProps.CFNotSet_IsSlidingDoor Then winProps.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsSlidingDoor = False
		FilterAnswers = winProps.CF_IsSlidingDoor
	End If
	If Not FilterAnswers Then
		If winProps.CFNotSet_IsMultiSlide Then winProps.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsMultiSlide = False
		FilterAnswers = winProps.CF_IsMultiSlide
	End If
	If Not FilterAnswers Then
		' For a window-type product outside series 39 this alternative is True outright.
		FilterAnswers = winProps.iPType = ProductTypes.WindowType AndAlso winProps.iSeriesID <> 39
	End If
	If Not FilterAnswers Then
		' Example: iPType WindowType with iSeriesID 39 fails the previous alternative, because 39
		' <> 39 is False, and reaches this one. It then hides Operation only when
		' IsSwingingDoorTransom is False.
		FilterAnswers = winProps.iPType = ProductTypes.WindowType AndAlso winProps.iSeriesID = 39
		If FilterAnswers Then
			If winProps.CFNotSet_IsSwingingDoorTransom Then winProps.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsSwingingDoorTransom = False
			FilterAnswers = Not winProps.CF_IsSwingingDoorTransom
		End If
	End If
	' This block and the Inswing block above can both fire for one window; then the answer is
	' hidden and the question that contains it is hidden too.
	If FilterAnswers AndAlso winProps.Q6_Unit_Operation IsNot Nothing Then
		winProps.Q6_Unit_Operation.Visible = False 'Unit : Operation
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(820, "Unit", "Operation", "", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
	End If

	' Panel Thickness is hidden for series 32 or 37, for door-based products other than either
	' transom kind, for window-based products, for Screen Only units, or for lift-and-slide. These
	' tests compare the base product type iBasePType, while the Operation block above compared
	' iPType.
	FilterAnswers = winProps.iSeriesID = 32
	If Not FilterAnswers Then
		FilterAnswers = winProps.iSeriesID = 37
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.iBasePType = ProductTypes.DoorType
		' Both transom conditions must be False for a door to qualify here. A door transom of
		' either kind keeps Panel Thickness unless a later alternative matches, for example a
		' Screen Only unit type.
		If FilterAnswers Then
			If winProps.CFNotSet_IsSlidingDoorTransom Then winProps.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsSlidingDoorTransom = False
			FilterAnswers = Not winProps.CF_IsSlidingDoorTransom
		End If
		If FilterAnswers Then
			If winProps.CFNotSet_IsSwingingDoorTransom Then winProps.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsSwingingDoorTransom = False
			FilterAnswers = Not winProps.CF_IsSwingingDoorTransom
		End If
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.iBasePType = ProductTypes.WindowType
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.QV4_Unit_UnitTypeAnswer = "Screen Only"
	End If
	If Not FilterAnswers Then
		If winProps.CFNotSet_IsLiftandSlide Then winProps.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsLiftandSlide = False
		FilterAnswers = winProps.CF_IsLiftandSlide
	End If
	If FilterAnswers AndAlso winProps.Q9_Unit_PanelThickness IsNot Nothing Then
		winProps.Q9_Unit_PanelThickness.Visible = False 'Unit : Panel Thickness
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(783, "Unit", "Panel Thickness", "", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
	End If

	' Hinging is hidden only for the FullPanel configuration. Any other configuration, including
	' NoSelection, leaves it to the other rules.
	FilterAnswers = winProps.iPConf = ProductConfigurations.FullPanel
	If FilterAnswers AndAlso winProps.Q10_Unit_Hinging IsNot Nothing Then
		winProps.Q10_Unit_Hinging.Visible = False 'Unit : Hinging
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(1134, "Unit", "Hinging", "", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
	End If

	' Unit Notes and Unit Notes Add-on stay visible only when Additional Unit Notes is exactly
	' "Yes". If that question was not found, its answer field stays Nothing, which does not equal
	' "Yes", so both note questions are hidden.
	FilterAnswers = Not (winProps.QV11_Unit_AdditionalUnitNotesAnswer = "Yes")
	If FilterAnswers Then
		If winProps.Q12_Unit_UnitNotes IsNot Nothing Then
			winProps.Q12_Unit_UnitNotes.Visible = False 'Unit : Unit Notes
			If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(26306, "Unit", "Unit Notes", "", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
		End If
		If winProps.Q13_Unit_UnitNotesAddon IsNot Nothing Then
			winProps.Q13_Unit_UnitNotesAddon.Visible = False 'Unit : Unit Notes Add-on
			If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(26796, "Unit", "Unit Notes Add-on", "", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
		End If
	End If

	' Display Unit Add-On1 is hidden when Display Unit1 answers "No" or the series is 32 or 37. A
	' missing Display Unit1 question does not hide it on its own, because Nothing does not equal
	' "No".
	FilterAnswers = winProps.QV14_Unit_DisplayUnit1Answer = "No"
	If Not FilterAnswers Then
		FilterAnswers = winProps.iSeriesID = 32
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.iSeriesID = 37
	End If
	If FilterAnswers AndAlso winProps.Q15_Unit_DisplayUnitAddOn1 IsNot Nothing Then
		winProps.Q15_Unit_DisplayUnitAddOn1.Visible = False 'Unit : Display Unit Add-On1
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(35728, "Unit", "Display Unit Add-On1", "", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
	End If

	' Answer "S" of Hinging is removed only for series 37 casements or awnings. Both alternatives
	' repeat the series test, so IsCasement and IsAwning are evaluated only for series 37 windows.
	FilterAnswers = winProps.iSeriesID = 37
	If FilterAnswers Then
		If winProps.CFNotSet_IsCasement Then winProps.CF_IsCasement = CustomCondition("IsCasement", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsCasement = False
		FilterAnswers = winProps.CF_IsCasement
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.iSeriesID = 37
		If FilterAnswers Then
			If winProps.CFNotSet_IsAwning Then winProps.CF_IsAwning = CustomCondition("IsAwning", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsAwning = False
			FilterAnswers = winProps.CF_IsAwning
		End If
	End If
	If FilterAnswers AndAlso winProps.Q10_Unit_Hinging IsNot Nothing Then
		winProps.Q10_Unit_Hinging.Answers.SetVisible(False, "S") 'Unit : Hinging
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(67270, "Unit", "Hinging", "S", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
	End If

	' Tape Applied is forced visible for a Component Part Kit whose part type is "PDL Kit". Both
	' answers must match; if either question is missing, the comparison fails and Tape Applied
	' stays as earlier filtering left it.
	FilterAnswers = winProps.QV4_Unit_UnitTypeAnswer = "Component Part Kit" AndAlso winProps.QV16_Unit_ComponentPartTypeAnswer = "PDL Kit"
	If FilterAnswers AndAlso winProps.Q17_Unit_TapeApplied IsNot Nothing Then
		' Visible and Locked are both set; setting only Visible would leave any lock applied by
		' earlier filtering in place.
		winProps.Q17_Unit_TapeApplied.Visible = True 'Unit : Tape Applied
		winProps.Q17_Unit_TapeApplied.Locked = False
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(75188, "Unit", "Tape Applied", "", SharedLibrary.QAHistoryActions.MakeVisible, "", Window)
	End If

	' The same Inswing hide as the first block, reached here for series 38. A window can satisfy
	' both rules, in which case the answer is hidden twice and logged twice when debugging.
	FilterAnswers = winProps.iSeriesID = 38
	If FilterAnswers AndAlso winProps.Q6_Unit_Operation IsNot Nothing Then
		winProps.Q6_Unit_Operation.Answers.SetVisible(False, "Inswing") 'Unit : Operation
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(75199, "Unit", "Operation", "Inswing", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
	End If

	' Single Glazed is removed from the Glass answers for series 36 with model Flush, Rustic or
	' Basic. Any other model, including a missing Model question, keeps it.
	FilterAnswers = winProps.iSeriesID = 36 AndAlso winProps.QV18_Unit_ModelAnswer = "Flush"
	If Not FilterAnswers Then
		FilterAnswers = winProps.iSeriesID = 36 AndAlso winProps.QV18_Unit_ModelAnswer = "Rustic"
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.iSeriesID = 36 AndAlso winProps.QV18_Unit_ModelAnswer = "Basic"
	End If
	If FilterAnswers AndAlso winProps.Q20_Glass_Glass IsNot Nothing Then
		winProps.Q20_Glass_Glass.Answers.SetVisible(False, "Single Glazed") 'Glass : Glass
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(652, "Glass", "Glass", "Single Glazed", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
	End If

	' Glazing Bead is hidden by this OR chain. It starts with Frame Only on a non-vinyl unit, then
	' five part-only unit types, then glass-count answers of "0" or "00" paired with IsCustomUnit
	' or IsOtherShape. The glass count is compared as text, so "0" and "00" are distinct answers
	' and each is tested separately.
	FilterAnswers = winProps.QV4_Unit_UnitTypeAnswer = "Frame Only"
	If FilterAnswers Then
		If winProps.CFNotSet_IsVinyl Then winProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsVinyl = False
		FilterAnswers = Not winProps.CF_IsVinyl
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.QV4_Unit_UnitTypeAnswer = "Screen Only"
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.QV4_Unit_UnitTypeAnswer = "Combination Only"
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.QV4_Unit_UnitTypeAnswer = "Jambliner Only"
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.QV4_Unit_UnitTypeAnswer = "Grille Only"
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.QV4_Unit_UnitTypeAnswer = "Astragal Only"
	End If
	If Not FilterAnswers Then
		' The glass count is a backend answer name, not a number. A count answered "0" is tested
		' here and by the other-shape alternative after it, while "00" reaches the two
		' alternatives that follow those.
		FilterAnswers = winProps.QV22_ItemInformation_NumberofPiecesofGlassRequiredAnswer = "0"
		If FilterAnswers Then
			If winProps.CFNotSet_IsCustomUnit Then winProps.CF_IsCustomUnit = CustomCondition("IsCustomUnit", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsCustomUnit = False
			FilterAnswers = winProps.CF_IsCustomUnit
		End If
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.QV22_ItemInformation_NumberofPiecesofGlassRequiredAnswer = "0"
		If FilterAnswers Then
			If winProps.CFNotSet_IsOtherShape Then winProps.CF_IsOtherShape = CustomCondition("IsOtherShape", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsOtherShape = False
			FilterAnswers = winProps.CF_IsOtherShape
		End If
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.QV22_ItemInformation_NumberofPiecesofGlassRequiredAnswer = "00"
		If FilterAnswers Then
			If winProps.CFNotSet_IsCustomUnit Then winProps.CF_IsCustomUnit = CustomCondition("IsCustomUnit", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsCustomUnit = False
			FilterAnswers = winProps.CF_IsCustomUnit
		End If
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.QV22_ItemInformation_NumberofPiecesofGlassRequiredAnswer = "00"
		If FilterAnswers Then
			If winProps.CFNotSet_IsOtherShape Then winProps.CF_IsOtherShape = CustomCondition("IsOtherShape", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsOtherShape = False
			FilterAnswers = winProps.CF_IsOtherShape
		End If
	End If
	If FilterAnswers AndAlso winProps.Q23_Glass_GlazingBead IsNot Nothing Then
		winProps.Q23_Glass_GlazingBead.Visible = False 'Glass : Glazing Bead
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(694, "Glass", "Glazing Bead", "", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
	End If

	' This long OR chain decides whether the FilterAnswersBasedOnGroup custom action runs. It
	' covers part-only unit types, series 36 with model Flush, Rustic or Basic, the three no-glass
	' Glass answers, jambliners without balances, Astragal Only, and glass-count or PTAC
	' combinations tested against the custom-unit, other-shape and Is4500Fixed conditions.
	FilterAnswers = winProps.QV4_Unit_UnitTypeAnswer = "Grille Only"
	If Not FilterAnswers Then
		FilterAnswers = winProps.QV4_Unit_UnitTypeAnswer = "Frame Only"
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.QV4_Unit_UnitTypeAnswer = "Screen Only"
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.QV4_Unit_UnitTypeAnswer = "Combination Only"
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.iSeriesID = 36 AndAlso winProps.QV18_Unit_ModelAnswer = "Flush"
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.iSeriesID = 36 AndAlso winProps.QV18_Unit_ModelAnswer = "Rustic"
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.iSeriesID = 36 AndAlso winProps.QV18_Unit_ModelAnswer = "Basic"
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.QV24_Glass_GlassAnswer = "No Glass - Open for Insulated"
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.QV24_Glass_GlassAnswer = "No Glass - Open for Single Glazed"
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.QV24_Glass_GlassAnswer = "No Glass"
	End If
	If Not FilterAnswers Then
		' The three jambliner alternatives require Unit Type "Jambliner Only" together with one of
		' the sub-unit types ending in "w/o Balances". Other jambliner sub-unit types do not
		' qualify through these alternatives.
		FilterAnswers = winProps.QV4_Unit_UnitTypeAnswer = "Jambliner Only" AndAlso winProps.QV25_Unit_SubUnitTypeAnswer = "All w/o Balances"
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.QV4_Unit_UnitTypeAnswer = "Jambliner Only" AndAlso winProps.QV25_Unit_SubUnitTypeAnswer = "Left w/o Balances"
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.QV4_Unit_UnitTypeAnswer = "Jambliner Only" AndAlso winProps.QV25_Unit_SubUnitTypeAnswer = "Right w/o Balances"
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.QV4_Unit_UnitTypeAnswer = "Astragal Only"
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.QV22_ItemInformation_NumberofPiecesofGlassRequiredAnswer = "0"
		If FilterAnswers Then
			If winProps.CFNotSet_IsCustomUnit Then winProps.CF_IsCustomUnit = CustomCondition("IsCustomUnit", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsCustomUnit = False
			FilterAnswers = winProps.CF_IsCustomUnit
		End If
	End If
	If Not FilterAnswers Then
		' PTAC Louver must be anything other than "No". A missing PTAC question leaves the answer
		' Nothing, which passes this test and defers the decision to Is4500Fixed.
		FilterAnswers = Not (winProps.QV27_PTAC_PTACLouverAnswer = "No")
		If FilterAnswers Then
			If winProps.CFNotSet_Is4500Fixed Then winProps.CF_Is4500Fixed = CustomCondition("Is4500Fixed", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_Is4500Fixed = False
			FilterAnswers = winProps.CF_Is4500Fixed
		End If
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.QV22_ItemInformation_NumberofPiecesofGlassRequiredAnswer = "0"
		If FilterAnswers Then
			If winProps.CFNotSet_IsOtherShape Then winProps.CF_IsOtherShape = CustomCondition("IsOtherShape", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsOtherShape = False
			FilterAnswers = winProps.CF_IsOtherShape
		End If
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.QV22_ItemInformation_NumberofPiecesofGlassRequiredAnswer = "00"
		If FilterAnswers Then
			If winProps.CFNotSet_IsCustomUnit Then winProps.CF_IsCustomUnit = CustomCondition("IsCustomUnit", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsCustomUnit = False
			FilterAnswers = winProps.CF_IsCustomUnit
		End If
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.QV22_ItemInformation_NumberofPiecesofGlassRequiredAnswer = "00"
		If FilterAnswers Then
			If winProps.CFNotSet_IsOtherShape Then winProps.CF_IsOtherShape = CustomCondition("IsOtherShape", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsOtherShape = False
			FilterAnswers = winProps.CF_IsOtherShape
		End If
	End If
	If FilterAnswers Then
		' What the custom action changes is decided by its handler. The tests after this still
		' read the snapshot taken on entry, so they do not see any answer it alters.
		CustomAction("FilterAnswersBasedOnGroup", New CustomWindowQuestionFilterActionParam(SourceWindow))
	End If

	' Glass Pattern on which Surface of Glass is made visible for series 36 with certain glass
	' types. Pantry, Laundry Frosted and Wine Frosted also need model "Select", while Frosted,
	' Pattern 62, Glue Chip, Frosted Beveled, Reeded and Swirl V-Groove need only series 36. Each
	' of the first three alternatives is split over two statements, so the glass type is compared
	' only when series and model already match.
	FilterAnswers = winProps.iSeriesID = 36 AndAlso winProps.QV18_Unit_ModelAnswer = "Select"
	FilterAnswers = FilterAnswers AndAlso winProps.QV28_Glass_GlassTypeAnswer = "Pantry"
	If Not FilterAnswers Then
		FilterAnswers = winProps.iSeriesID = 36 AndAlso winProps.QV18_Unit_ModelAnswer = "Select"
		FilterAnswers = FilterAnswers AndAlso winProps.QV28_Glass_GlassTypeAnswer = "Laundry Frosted"
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.iSeriesID = 36 AndAlso winProps.QV18_Unit_ModelAnswer = "Select"
		FilterAnswers = FilterAnswers AndAlso winProps.QV28_Glass_GlassTypeAnswer = "Wine Frosted"
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.iSeriesID = 36 AndAlso winProps.QV28_Glass_GlassTypeAnswer = "Frosted"
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.iSeriesID = 36 AndAlso winProps.QV28_Glass_GlassTypeAnswer = "Pattern 62"
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.iSeriesID = 36 AndAlso winProps.QV28_Glass_GlassTypeAnswer = "Glue Chip"
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.iSeriesID = 36 AndAlso winProps.QV28_Glass_GlassTypeAnswer = "Frosted Beveled"
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.iSeriesID = 36 AndAlso winProps.QV28_Glass_GlassTypeAnswer = "Reeded"
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.iSeriesID = 36 AndAlso winProps.QV28_Glass_GlassTypeAnswer = "Swirl V-Groove"
	End If
	If FilterAnswers AndAlso winProps.Q29_Glass_GlassPatternonwhichSurfaceofGlass IsNot Nothing Then
		winProps.Q29_Glass_GlassPatternonwhichSurfaceofGlass.Visible = True 'Glass : Glass Pattern on which Surface of Glass
		winProps.Q29_Glass_GlassPatternonwhichSurfaceofGlass.Locked = False
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(795, "Glass", "Glass Pattern on which Surface of Glass", "", SharedLibrary.QAHistoryActions.MakeVisible, "", Window)
	End If

	' A Fiberglass sash hides every question in the Door System and General Sash Or Slab Options
	' groups through HideAllQuestions. Those two groups are looked up on the window itself only,
	' with no parent fallback, so a window lacking a group skips that hide.
	FilterAnswers = winProps.QV30_Unit_SashMaterialAnswer = "Fiberglass"
	If FilterAnswers Then
		If winProps.Group31_DoorSystem IsNot Nothing Then
			winProps.Group31_DoorSystem.Questions.HideAllQuestions() 'Door System
			If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(3383, "Door System", "", "", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
		End If
		If winProps.Group32_GeneralSashOrSlabOptions IsNot Nothing Then
			winProps.Group32_GeneralSashOrSlabOptions.Questions.HideAllQuestions() 'General Sash Or Slab Options
			If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(3382, "General Sash Or Slab Options", "", "", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
		End If
	End If

	' Grille Species is hidden for every unit type except Grille Only, including when the Unit
	' Type question was not found and its answer is Nothing.
	FilterAnswers = Not (winProps.QV4_Unit_UnitTypeAnswer = "Grille Only")
	If FilterAnswers AndAlso winProps.Q34_SpeciesFinishColor_GrilleSpecies IsNot Nothing Then
		winProps.Q34_SpeciesFinishColor_GrilleSpecies.Visible = False 'Species-Finish-Color : Grille Species
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(65439, "Species-Finish-Color", "Grille Species", "", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
	End If

	' Change Species is hidden for Screen Only and Grille Only. A Grille Only unit therefore keeps
	' Grille Species but loses Change Species.
	FilterAnswers = winProps.QV4_Unit_UnitTypeAnswer = "Screen Only"
	If Not FilterAnswers Then
		FilterAnswers = winProps.QV4_Unit_UnitTypeAnswer = "Grille Only"
	End If
	If FilterAnswers AndAlso winProps.Q35_SpeciesFinishColor_ChangeSpecies IsNot Nothing Then
		winProps.Q35_SpeciesFinishColor_ChangeSpecies.Visible = False 'Species-Finish-Color : Change Species
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(65440, "Species-Finish-Color", "Change Species", "", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
	End If

End Sub


''' <summary>
''' Prunes the Unit Type answer list and hides Sash Material, Construction Type and the Outswing
''' answer of Operation. Each block builds Cond through its own OR chain, and named conditions are
''' cached on winProps so WindowQuestionFiltering, which calls this first, reuses them. Only the
''' Unit Type answers named in these blocks are touched.
''' </summary>
<JitInPKCaching> _
Private Sub WindowQuestionFiltering_S1(ByVal SourceWindow As AWindow, winProps As WindowInfo_WNF)
	Dim ShowQAScriptDebug As Boolean
	Dim Window As AWindow = Nothing
	Window = SourceWindow
	' The same flag as in the caller, computed again because it is a local there. The reversed
	' operand order gives the same result.
	ShowQAScriptDebug = IIf(ParadigmPlusAppConfig.CanViewQAScriptHistory AndAlso DebugMode, True, False)

	'Sash Kit
	If winProps.CFNotSet_IsSashKit Then winProps.CF_IsSashKit = CustomCondition("IsSashKit", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsSashKit = False
	' IsSashKit removes the Frame Only answer; its cached value is reused later in this method for
	' the Screen Only and Combination Only rules.
	Dim Cond As Boolean = winProps.CF_IsSashKit
	If Cond AndAlso winProps.Q2_Unit_UnitType IsNot Nothing Then
		winProps.Q2_Unit_UnitType.Answers.SetVisible(False, "Frame Only") 'Unit : Unit Type
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(9900, "Unit", "Unit Type", "Frame Only", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
	End If

	' Cond is set to True unconditionally, so Parts Only is removed from Unit Type for every
	' window that has the question.
	Cond = True
	If Cond AndAlso winProps.Q2_Unit_UnitType IsNot Nothing Then
		winProps.Q2_Unit_UnitType.Answers.SetVisible(False, "Parts Only") 'Unit : Unit Type
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(18737, "Unit", "Unit Type", "Parts Only", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
	End If

	' Glass Only is removed only for series 36.
	Cond = winProps.iSeriesID = 36
	If Cond AndAlso winProps.Q2_Unit_UnitType IsNot Nothing Then
		winProps.Q2_Unit_UnitType.Answers.SetVisible(False, "Glass Only") 'Unit : Unit Type
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(16263, "Unit", "Unit Type", "Glass Only", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
	End If

	' Grille Only is removed when any of the four conditions in this chain holds. The first True
	' result ends the chain, so later conditions may stay unevaluated and uncached for this call.
	If winProps.CFNotSet_IsVinyl Then winProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsVinyl = False
	Cond = winProps.CF_IsVinyl
	If Not Cond Then
		If winProps.CFNotSet_IsInteriorDoor Then winProps.CF_IsInteriorDoor = CustomCondition("IsInteriorDoor", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsInteriorDoor = False
		Cond = winProps.CF_IsInteriorDoor
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsVistaLuxe Then winProps.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsVistaLuxe = False
		Cond = winProps.CF_IsVistaLuxe
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsLiftandSlide Then winProps.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsLiftandSlide = False
		Cond = winProps.CF_IsLiftandSlide
	End If
	If Cond AndAlso winProps.Q2_Unit_UnitType IsNot Nothing Then
		winProps.Q2_Unit_UnitType.Answers.SetVisible(False, "Grille Only") 'Unit : Unit Type
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(16264, "Unit", "Unit Type", "Grille Only", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
	End If

	' Sash Only is removed by this chain. A FullPanel vinyl unit qualifies; otherwise any
	' window-type product outside series 32 qualifies. Within series 32, a window type qualifies
	' unless it is IsDoubleHungStudio, and a shape other than Irregular_Polygon qualifies when it
	' is.
	Cond = winProps.iPConf = ProductConfigurations.FullPanel
	If Cond Then
		If winProps.CFNotSet_IsVinyl Then winProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsVinyl = False
		Cond = winProps.CF_IsVinyl
	End If
	If Not Cond Then
		Cond = winProps.iPType = ProductTypes.WindowType AndAlso winProps.iSeriesID <> 32
	End If
	If Not Cond Then
		Cond = winProps.iPType = ProductTypes.WindowType AndAlso winProps.iSeriesID = 32
		If Cond Then
			If winProps.CFNotSet_IsDoubleHungStudio Then winProps.CF_IsDoubleHungStudio = CustomCondition("IsDoubleHungStudio", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsDoubleHungStudio = False
			Cond = Not winProps.CF_IsDoubleHungStudio
		End If
	End If
	If Not Cond Then
		' Example: a series 32 window-type double hung studio fails the previous alternative,
		' because Not True is False, but passes here when its shape is not Irregular_Polygon. Such
		' a window keeps Sash Only only if its shape is Irregular_Polygon.
		Cond = winProps.iShape <> WindowTypes.Irregular_Polygon AndAlso winProps.iSeriesID = 32
		If Cond Then
			If winProps.CFNotSet_IsDoubleHungStudio Then winProps.CF_IsDoubleHungStudio = CustomCondition("IsDoubleHungStudio", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsDoubleHungStudio = False
			Cond = winProps.CF_IsDoubleHungStudio
		End If
	End If
	If Cond AndAlso winProps.Q2_Unit_UnitType IsNot Nothing Then
		winProps.Q2_Unit_UnitType.Answers.SetVisible(False, "Sash Only") 'Unit : Unit Type
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(9967, "Unit", "Unit Type", "Sash Only", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
	End If

	' Screen Only is removed for one-wide screen-mesh products, series 36, sash kits, door
	' transoms of either kind, lift-and-slide, and one-wide multi-slide units.
	Cond = winProps.iBasePType = ProductTypes.ScreenMeshType
	If Cond Then
		If winProps.CFNotSet_IsOneWide Then winProps.CF_IsOneWide = CustomCondition("IsOneWide", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsOneWide = False
		Cond = winProps.CF_IsOneWide
	End If
	If Not Cond Then
		Cond = winProps.iSeriesID = 36
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsSashKit Then winProps.CF_IsSashKit = CustomCondition("IsSashKit", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsSashKit = False
		Cond = winProps.CF_IsSashKit
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsSwingingDoorTransom Then winProps.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsSwingingDoorTransom = False
		Cond = winProps.CF_IsSwingingDoorTransom
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsSlidingDoorTransom Then winProps.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsSlidingDoorTransom = False
		Cond = winProps.CF_IsSlidingDoorTransom
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsLiftandSlide Then winProps.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsLiftandSlide = False
		Cond = winProps.CF_IsLiftandSlide
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsOneWide Then winProps.CF_IsOneWide = CustomCondition("IsOneWide", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsOneWide = False
		Cond = winProps.CF_IsOneWide
		If Cond Then
			If winProps.CFNotSet_IsMultiSlide Then winProps.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsMultiSlide = False
			Cond = winProps.CF_IsMultiSlide
		End If
	End If
	If Cond AndAlso winProps.Q2_Unit_UnitType IsNot Nothing Then
		winProps.Q2_Unit_UnitType.Answers.SetVisible(False, "Screen Only") 'Unit : Unit Type
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(9883, "Unit", "Unit Type", "Screen Only", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
	End If

	' Combination Only is removed for series 32, 37, 36 or 42, for sash kits and for pocket
	' windows. The sash-kit result is normally already cached by the first block of this method.
	Cond = winProps.iSeriesID = 32
	If Not Cond Then
		Cond = winProps.iSeriesID = 37
	End If
	If Not Cond Then
		Cond = winProps.iSeriesID = 36
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsSashKit Then winProps.CF_IsSashKit = CustomCondition("IsSashKit", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsSashKit = False
		Cond = winProps.CF_IsSashKit
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsPocketWindow Then winProps.CF_IsPocketWindow = CustomCondition("IsPocketWindow", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsPocketWindow = False
		Cond = winProps.CF_IsPocketWindow
	End If
	If Not Cond Then
		Cond = winProps.iSeriesID = 42
	End If
	If Cond AndAlso winProps.Q2_Unit_UnitType IsNot Nothing Then
		winProps.Q2_Unit_UnitType.Answers.SetVisible(False, "Combination Only") 'Unit : Unit Type
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(9440, "Unit", "Unit Type", "Combination Only", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
	End If

	' For a vinyl unit both Jambliner Only and Head / Sill Track Only are removed. Each has its
	' own null check, though both refer to the same question.
	If winProps.CFNotSet_IsVinyl Then winProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsVinyl = False
	Cond = winProps.CF_IsVinyl
	If Cond Then
		If winProps.Q2_Unit_UnitType IsNot Nothing Then
			winProps.Q2_Unit_UnitType.Answers.SetVisible(False, "Jambliner Only") 'Unit : Unit Type
			If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(75123, "Unit", "Unit Type", "Jambliner Only", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
		End If
		If winProps.Q2_Unit_UnitType IsNot Nothing Then
			winProps.Q2_Unit_UnitType.Answers.SetVisible(False, "Head / Sill Track Only") 'Unit : Unit Type
			If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(75120, "Unit", "Unit Type", "Head / Sill Track Only", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
		End If
	End If

	' Astragal Only is removed for one-wide or three-wide multi-slide units, series 38 exterior or
	' tilt-slide doors, and one-wide or two-wide folding units. The series 38 test is repeated in
	' two alternatives, so each door condition is evaluated only for that series.
	If winProps.CFNotSet_IsOneWide Then winProps.CF_IsOneWide = CustomCondition("IsOneWide", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsOneWide = False
	Cond = winProps.CF_IsOneWide
	If Cond Then
		If winProps.CFNotSet_IsMultiSlide Then winProps.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsMultiSlide = False
		Cond = winProps.CF_IsMultiSlide
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsThreeWide Then winProps.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsThreeWide = False
		Cond = winProps.CF_IsThreeWide
		If Cond Then
			If winProps.CFNotSet_IsMultiSlide Then winProps.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsMultiSlide = False
			Cond = winProps.CF_IsMultiSlide
		End If
	End If
	If Not Cond Then
		Cond = winProps.iSeriesID = 38
		If Cond Then
			If winProps.CFNotSet_IsExteriorDoor Then winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsExteriorDoor = False
			Cond = winProps.CF_IsExteriorDoor
		End If
	End If
	If Not Cond Then
		Cond = winProps.iSeriesID = 38
		If Cond Then
			If winProps.CFNotSet_IsTiltSlideDoor Then winProps.CF_IsTiltSlideDoor = CustomCondition("IsTiltSlideDoor", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsTiltSlideDoor = False
			Cond = winProps.CF_IsTiltSlideDoor
		End If
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsOneWide Then winProps.CF_IsOneWide = CustomCondition("IsOneWide", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsOneWide = False
		Cond = winProps.CF_IsOneWide
		If Cond Then
			If winProps.CFNotSet_IsFoldingDoorOrWindow Then winProps.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsFoldingDoorOrWindow = False
			Cond = winProps.CF_IsFoldingDoorOrWindow
		End If
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsTwoWide Then winProps.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsTwoWide = False
		Cond = winProps.CF_IsTwoWide
		If Cond Then
			If winProps.CFNotSet_IsFoldingDoorOrWindow Then winProps.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsFoldingDoorOrWindow = False
			Cond = winProps.CF_IsFoldingDoorOrWindow
		End If
	End If
	If Cond AndAlso winProps.Q2_Unit_UnitType IsNot Nothing Then
		winProps.Q2_Unit_UnitType.Answers.SetVisible(False, "Astragal Only") 'Unit : Unit Type
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(75263, "Unit", "Unit Type", "Astragal Only", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
	End If

	' Sill Only removal starts with an AND chain that is True only when the unit is none of
	' exterior door, folding, lift-and-slide, multi-slide or sliding door. Any one of those makes
	' Cond False and the chain falls through to series 38, or to a vinyl unit for which the
	' following condition is False.
	If winProps.CFNotSet_IsExteriorDoor Then winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsExteriorDoor = False
	Cond = Not winProps.CF_IsExteriorDoor
	If Cond Then
		If winProps.CFNotSet_IsFoldingDoorOrWindow Then winProps.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsFoldingDoorOrWindow = False
		Cond = Not winProps.CF_IsFoldingDoorOrWindow
	End If
	If Cond Then
		If winProps.CFNotSet_IsLiftandSlide Then winProps.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsLiftandSlide = False
		Cond = Not winProps.CF_IsLiftandSlide
	End If
	If Cond Then
		If winProps.CFNotSet_IsMultiSlide Then winProps.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsMultiSlide = False
		Cond = Not winProps.CF_IsMultiSlide
	End If
	If Cond Then
		If winProps.CFNotSet_IsSlidingDoor Then winProps.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsSlidingDoor = False
		Cond = Not winProps.CF_IsSlidingDoor
	End If
	If Not Cond Then
		Cond = winProps.iSeriesID = 38
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsVinyl Then winProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsVinyl = False
		' Example: a vinyl sliding door outside series 38 reaches this test after the AND chain
		' fails, and loses Sill Only unless the next condition holds.
		Cond = winProps.CF_IsVinyl
		If Cond Then
			If winProps.CFNotSet_IsVistaLuxe Then winProps.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsVistaLuxe = False
			Cond = Not winProps.CF_IsVistaLuxe
		End If
	End If
	If Cond AndAlso winProps.Q2_Unit_UnitType IsNot Nothing Then
		winProps.Q2_Unit_UnitType.Answers.SetVisible(False, "Sill Only") 'Unit : Unit Type
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77998, "Unit", "Unit Type", "Sill Only", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
	End If

	' Component Part Kit is removed when any of the three item-kind conditions in this chain
	' holds.
	If winProps.CFNotSet_IsInteriorCasedOpening Then winProps.CF_IsInteriorCasedOpening = CustomCondition("IsInteriorCasedOpening", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsInteriorCasedOpening = False
	Cond = winProps.CF_IsInteriorCasedOpening
	If Not Cond Then
		If winProps.CFNotSet_IsOtherMilenixItem Then winProps.CF_IsOtherMilenixItem = CustomCondition("IsOtherMilenixItem", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsOtherMilenixItem = False
		Cond = winProps.CF_IsOtherMilenixItem
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsOtherMilenixPart Then winProps.CF_IsOtherMilenixPart = CustomCondition("IsOtherMilenixPart", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsOtherMilenixPart = False
		Cond = winProps.CF_IsOtherMilenixPart
	End If
	If Cond AndAlso winProps.Q2_Unit_UnitType IsNot Nothing Then
		winProps.Q2_Unit_UnitType.Answers.SetVisible(False, "Component Part Kit") 'Unit : Unit Type
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(75000, "Unit", "Unit Type", "Component Part Kit", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
	End If

	' Sash Material, through Q3, is hidden for series 36. The Fiberglass test in the caller reads
	' the Sash Material answer from the snapshot, which this hide does not change.
	Cond = winProps.iSeriesID = 36
	If Cond AndAlso winProps.Q3_Unit_SashMaterial IsNot Nothing Then
		winProps.Q3_Unit_SashMaterial.Visible = False 'Unit : Sash Material
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(881, "Unit", "Sash Material", "", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
	End If

	'Unit Type = Sash Only, Glass Only, Grille Only or Combination Only
	Cond = winProps.QV4_Unit_UnitTypeAnswer = "Sash Only"
	If Not Cond Then
		Cond = winProps.QV4_Unit_UnitTypeAnswer = "Glass Only"
	End If
	If Not Cond Then
		Cond = winProps.QV4_Unit_UnitTypeAnswer = "Grille Only"
	End If
	If Not Cond Then
		Cond = winProps.QV4_Unit_UnitTypeAnswer = "Combination Only"
	End If
	' Construction Type is hidden for the four unit types tested above. They are read from QV4,
	' the answer captured at construction, so removing answers from the Unit Type list earlier in
	' this method does not affect this test.
	If Cond AndAlso winProps.Q5_Unit_ConstructionType IsNot Nothing Then
		winProps.Q5_Unit_ConstructionType.Visible = False 'Unit : Construction Type
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(812, "Unit", "Construction Type", "", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
	End If

	' Outswing is removed for series 32 or 37, for Screen Only units that are neither exterior
	' doors nor folding, and for Screen Only exterior doors for which the last condition in this
	' chain holds.
	Cond = winProps.iSeriesID = 32
	If Not Cond Then
		Cond = winProps.iSeriesID = 37
	End If
	If Not Cond Then
		Cond = winProps.QV4_Unit_UnitTypeAnswer = "Screen Only"
		If Cond Then
			If winProps.CFNotSet_IsExteriorDoor Then winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsExteriorDoor = False
			Cond = Not winProps.CF_IsExteriorDoor
		End If
		If Cond Then
			If winProps.CFNotSet_IsFoldingDoorOrWindow Then winProps.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsFoldingDoorOrWindow = False
			Cond = Not winProps.CF_IsFoldingDoorOrWindow
		End If
	End If
	If Not Cond Then
		Cond = winProps.QV4_Unit_UnitTypeAnswer = "Screen Only"
		If Cond Then
			If winProps.CFNotSet_IsExteriorDoor Then winProps.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsExteriorDoor = False
			Cond = winProps.CF_IsExteriorDoor
		End If
		If Cond Then
			If winProps.CFNotSet_IsVistaLuxe Then winProps.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomWindowQuestionFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsVistaLuxe = False
			Cond = winProps.CF_IsVistaLuxe
		End If
	End If
	If Cond AndAlso winProps.Q6_Unit_Operation IsNot Nothing Then
		winProps.Q6_Unit_Operation.Answers.SetVisible(False, "Outswing") 'Unit : Operation
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(9904, "Unit", "Operation", "Outswing", SharedLibrary.QAHistoryActions.MakeInVisible, "", Window)
	End If

End Sub

''' <summary>
''' Adds no rules of its own; it only forwards the grille app to the base implementation.
''' </summary>
<JitInPKCaching> _
Public Overrides Sub GrilleAppQuestionFiltering(ByVal SourceGA As AGrilleApp)
	MyBase.GrilleAppQuestionFiltering(SourceGA)
End Sub


''' <summary>
''' Hides grille patterns in Window.AllGrillePatterns for one window. It builds three snapshots for
''' the grille app, window and windowset, runs S1 and then S2, and then applies its own rules. Every
''' action in this method and its helpers is a hide, and some pattern ids can be hidden by more than
''' one rule.
''' </summary>
<JitInPKCaching> _
Public Overrides Sub GrilleAppAndPatternFiltering(ByVal SourceWindow As AWindow)
	MyBase.GrilleAppAndPatternFiltering(SourceWindow)


	If SourceWindow Is Nothing Then Return


	Dim Window As AWindow = Nothing
	Dim Wrapping As AVSAWrapping = Nothing
	Dim GA As AGrilleApp = Nothing
	Dim ShowQAScriptDebug As Boolean
	Window = SourceWindow : Wrapping = SourceWindow.ParentWrapping : GA = SourceWindow.Grilleapp 'sets the target window which this action applies to

	'------------------------Debug Settings For Script Debugging -----------------------------------------------
	ShowQAScriptDebug = IIf(DebugMode AndAlso ParadigmPlusAppConfig.CanViewQAScriptHistory, True, False)
	'-----------------------------------------------------------------------------------------------------------

	Dim FilterAnswers As Boolean
	Dim WSG As AWindowGroup = Nothing, ws As AWindowset = Nothing
	ws = SourceWindow.ParentWindowset
	If ws IsNot Nothing Then WSG = ws.ParentWindowGroup

	'Create the object that every analyzer will consume
	Dim gaProps As New GrilleAppInfo_GAPF(GA)
	' GA comes from SourceWindow.Grilleapp and ws from ParentWindowset, and either may be Nothing.
	' The snapshot constructors then skip their reads, leaving iGAI and iWSSeries at 0 and the
	' bar-size answer at Nothing, so each test on them is False.
	Dim winProps As New WindowInfo_GAPF(Window)
	Dim wsProps As New WindowSetInfo_GAPF(ws)


	'Begin, set the props to be used for each analyzer
	FilterAnswers = True
	' S1 and S2 run before the rules below and fill the condition cache on winProps. Conditions
	' they reach, such as IsOtherShape and IsGSCustomShape, are read from the cache in this method
	' rather than evaluated again.
	If FilterAnswers Then
		GrilleAppAndPatternFiltering_S1(SourceWindow, gaProps, winProps, wsProps)
		GrilleAppAndPatternFiltering_S2(SourceWindow, gaProps, winProps, wsProps)
	End If

	' Pattern 1315 is hidden by this OR chain. The opening test is True for every shape other than
	' the nine triangular, trapezoid, parallelogram and pie shapes listed, so those windows hide
	' 1315 at once. For a listed shape the chain goes on to the constant pie shapes with a long
	' enough short side, grille app 10, a pencil bar, and so on.
	FilterAnswers = winProps.iShape <> WindowTypes.IrregularParallelogram AndAlso winProps.iShape <> WindowTypes.IrregularRegularTrapezoid AndAlso winProps.iShape <> WindowTypes.Triangular90RightIsoceles AndAlso winProps.iShape <> WindowTypes.TriangularEqualRightTriangle AndAlso winProps.iShape <> WindowTypes.TriangularIsoceles AndAlso winProps.iShape <> WindowTypes.TriangularRight AndAlso winProps.iShape <> WindowTypes.pieRightTriangle AndAlso winProps.iShape <> WindowTypes.pieRightTriangleConst AndAlso winProps.iShape <> WindowTypes.pieTriangleConst
	If Not FilterAnswers Then
		' Example: a pieTriangleConst window with Frame Short Side 4 fails this test and passes
		' the next one. With a short side of 2, or with no Frame Short Side dimension, so that the
		' value stays -1, it has to match a later alternative.
		FilterAnswers = winProps.iShape = WindowTypes.pieRightTriangleConst AndAlso winProps.DV5_FrameShortSideValue > 3
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.iShape = WindowTypes.pieTriangleConst AndAlso winProps.DV5_FrameShortSideValue > 3
	End If
	If Not FilterAnswers Then
		FilterAnswers = gaProps.iGAI = 10
	End If
	If Not FilterAnswers Then
		' The doubled quote in the literal stands for one quote mark, so the answer compared is
		' 5/16 followed by a quote and the word Pencil.
		FilterAnswers = gaProps.QV3_ga_BarSizeAnswer = "5/16"" Pencil"
	End If
	If Not FilterAnswers Then
		' This alternative is an AND of nine negated GS shape conditions. It is True only when the
		' window is none of those shapes; the first one that holds ends the chain with False.
		If winProps.CFNotSet_IsGSEllipticalNoLegs Then winProps.CF_IsGSEllipticalNoLegs = CustomCondition("IsGSEllipticalNoLegs", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSEllipticalNoLegs = False
		FilterAnswers = Not winProps.CF_IsGSEllipticalNoLegs
		If FilterAnswers Then
			If winProps.CFNotSet_IsGSFullCircle Then winProps.CF_IsGSFullCircle = CustomCondition("IsGSFullCircle", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSFullCircle = False
			FilterAnswers = Not winProps.CF_IsGSFullCircle
		End If
		If FilterAnswers Then
			If winProps.CFNotSet_IsGSHalfCircle Then winProps.CF_IsGSHalfCircle = CustomCondition("IsGSHalfCircle", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSHalfCircle = False
			FilterAnswers = Not winProps.CF_IsGSHalfCircle
		End If
		If FilterAnswers Then
			If winProps.CFNotSet_IsGSHalfCircleNoLegs Then winProps.CF_IsGSHalfCircleNoLegs = CustomCondition("IsGSHalfCircleNoLegs", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSHalfCircleNoLegs = False
			FilterAnswers = Not winProps.CF_IsGSHalfCircleNoLegs
		End If
		If FilterAnswers Then
			If winProps.CFNotSet_IsGSOval Then winProps.CF_IsGSOval = CustomCondition("IsGSOval", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSOval = False
			FilterAnswers = Not winProps.CF_IsGSOval
		End If
		If FilterAnswers Then
			If winProps.CFNotSet_IsGSQuarterCircle Then winProps.CF_IsGSQuarterCircle = CustomCondition("IsGSQuarterCircle", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSQuarterCircle = False
			FilterAnswers = Not winProps.CF_IsGSQuarterCircle
		End If
		If FilterAnswers Then
			If winProps.CFNotSet_IsGSQuarterCircleNoLegs Then winProps.CF_IsGSQuarterCircleNoLegs = CustomCondition("IsGSQuarterCircleNoLegs", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSQuarterCircleNoLegs = False
			FilterAnswers = Not winProps.CF_IsGSQuarterCircleNoLegs
		End If
		If FilterAnswers Then
			If winProps.CFNotSet_IsGSQuarterSegmentNoLegs Then winProps.CF_IsGSQuarterSegmentNoLegs = CustomCondition("IsGSQuarterSegmentNoLegs", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSQuarterSegmentNoLegs = False
			FilterAnswers = Not winProps.CF_IsGSQuarterSegmentNoLegs
		End If
		If FilterAnswers Then
			If winProps.CFNotSet_IsGSSegmentNoLegs Then winProps.CF_IsGSSegmentNoLegs = CustomCondition("IsGSSegmentNoLegs", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSSegmentNoLegs = False
			FilterAnswers = Not winProps.CF_IsGSSegmentNoLegs
		End If
	End If
	If Not FilterAnswers Then
		' Half and quarter circles, which fail the nine-way test above, qualify here when the
		' frame short side exceeds 3. A missing dimension keeps the default -1 and fails.
		FilterAnswers = winProps.DV5_FrameShortSideValue > 3
		If FilterAnswers Then
			If winProps.CFNotSet_IsGSHalfCircle Then winProps.CF_IsGSHalfCircle = CustomCondition("IsGSHalfCircle", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSHalfCircle = False
			FilterAnswers = winProps.CF_IsGSHalfCircle
		End If
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.DV5_FrameShortSideValue > 3
		If FilterAnswers Then
			If winProps.CFNotSet_IsGSQuarterCircle Then winProps.CF_IsGSQuarterCircle = CustomCondition("IsGSQuarterCircle", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSQuarterCircle = False
			FilterAnswers = winProps.CF_IsGSQuarterCircle
		End If
	End If
	If Not FilterAnswers Then
		' The panel-style test, the next custom condition, grille app 15 with Is4500Fixed, and
		' IsOtherShape close the chain. Each is tried only while nothing before it matched.
		FilterAnswers = winProps.QV2_Unit_PanelStyleAnswer = "Custom Panel Style w/ Glass"
	End If
	If Not FilterAnswers Then
		If winProps.CFNotSet_IsAnyForgent Then winProps.CF_IsAnyForgent = CustomCondition("IsAnyForgent", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsAnyForgent = False
		FilterAnswers = winProps.CF_IsAnyForgent
	End If
	If Not FilterAnswers Then
		FilterAnswers = gaProps.iGAI = 15
		If FilterAnswers Then
			If winProps.CFNotSet_Is4500Fixed Then winProps.CF_Is4500Fixed = CustomCondition("Is4500Fixed", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_Is4500Fixed = False
			FilterAnswers = winProps.CF_Is4500Fixed
		End If
	End If
	If Not FilterAnswers Then
		If winProps.CFNotSet_IsOtherShape Then winProps.CF_IsOtherShape = CustomCondition("IsOtherShape", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsOtherShape = False
		FilterAnswers = winProps.CF_IsOtherShape
	End If
	If FilterAnswers Then
		' SetVisible takes the pattern id as a number; the history call logs the same id as text
		' in two of its arguments.
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 1315) 'Grilles : Grille Pattern ^^1315
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77947, "Grilles", "Grille Pattern", "1315", SharedLibrary.QAHistoryActions.MakeInVisible, "1315", Window)
	End If

	' Patterns 25 and 1325 are hidden together for pencil bars, GS custom shapes, custom panel
	' style with glass, or either of the two custom conditions that close this chain.
	FilterAnswers = gaProps.QV3_ga_BarSizeAnswer = "5/16"" Pencil"
	If Not FilterAnswers Then
		If winProps.CFNotSet_IsGSCustomShape Then winProps.CF_IsGSCustomShape = CustomCondition("IsGSCustomShape", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSCustomShape = False
		FilterAnswers = winProps.CF_IsGSCustomShape
	End If
	If Not FilterAnswers Then
		FilterAnswers = winProps.QV2_Unit_PanelStyleAnswer = "Custom Panel Style w/ Glass"
	End If
	If Not FilterAnswers Then
		If winProps.CFNotSet_IsAnyForgent Then winProps.CF_IsAnyForgent = CustomCondition("IsAnyForgent", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsAnyForgent = False
		FilterAnswers = winProps.CF_IsAnyForgent
	End If
	If Not FilterAnswers Then
		If winProps.CFNotSet_IsOtherShape Then winProps.CF_IsOtherShape = CustomCondition("IsOtherShape", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsOtherShape = False
		FilterAnswers = winProps.CF_IsOtherShape
	End If
	If FilterAnswers Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 25) 'Grilles : Grille Pattern ^^25
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(36040, "Grilles", "Grille Pattern", "25", SharedLibrary.QAHistoryActions.MakeInVisible, "25", Window)
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 1325) 'Grilles : Grille Pattern ^^1325
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77948, "Grilles", "Grille Pattern", "1325", SharedLibrary.QAHistoryActions.MakeInVisible, "1325", Window)
	End If

	' Pattern 20 is hidden only for windowset series 27 combined with the next condition. A window
	' without a windowset has iWSSeries 0 and does not match.
	FilterAnswers = wsProps.iWSSeries = 27
	If FilterAnswers Then
		If winProps.CFNotSet_IsAnyForgent Then winProps.CF_IsAnyForgent = CustomCondition("IsAnyForgent", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsAnyForgent = False
		FilterAnswers = winProps.CF_IsAnyForgent
	End If
	If FilterAnswers Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 20) 'Grilles : Grille Pattern ^^20
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(79687, "Grilles", "Grille Pattern", "20", SharedLibrary.QAHistoryActions.MakeInVisible, "20", Window)
	End If

	'Is Spoke (GPI != 1)
	If winProps.iGPI <> 1 Then
		' The paired blocks below key on the GPI of the window's grille pattern. For each id N in
		' 1, 15, 11, 12, 2, 10, 5, 25, 3 and 13, pattern N is hidden when iGPI differs from N, and
		' pattern 1300 + N when it equals N. Example: iGPI 11 hides 1, 15, 1311, 12, 2, 10, 5, 25,
		' 3 and 13. A window with no grille pattern keeps iGPI 0 and hides all ten N ids and none
		' of the 13xx ids.
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 1) 'Grilles : Grille Pattern ^^1
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77934, "Grilles", "Grille Pattern", "1", SharedLibrary.QAHistoryActions.MakeInVisible, "1", Window)
	End If
	'Is Spoke (GPI = 1)
	If winProps.iGPI = 1 Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 1301) 'Grilles : Grille Pattern ^^1301
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77972, "Grilles", "Grille Pattern", "1301", SharedLibrary.QAHistoryActions.MakeInVisible, "1301", Window)
	End If

	'Is Forgent (GPI != 15)
	If winProps.iGPI <> 15 Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 15) 'Grilles : Grille Pattern ^^15
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77963, "Grilles", "Grille Pattern", "15", SharedLibrary.QAHistoryActions.MakeInVisible, "15", Window)
	End If
	'Is Forgent (GPI = 15)
	If winProps.iGPI = 15 Then
		' For GPI 15, pattern 1315 is hidden here whether or not the shape chain at the top of
		' this method already hid it.
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 1315) 'Grilles : Grille Pattern ^^1315
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77973, "Grilles", "Grille Pattern", "1315", SharedLibrary.QAHistoryActions.MakeInVisible, "1315", Window)
	End If

	'Is Grid (GPI != 11)
	If winProps.iGPI <> 11 Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 11) 'Grilles : Grille Pattern ^^11
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77964, "Grilles", "Grille Pattern", "11", SharedLibrary.QAHistoryActions.MakeInVisible, "11", Window)
	End If
	'Is Grid (GPI = 11)
	If winProps.iGPI = 11 Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 1311) 'Grilles : Grille Pattern ^^1311
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77974, "Grilles", "Grille Pattern", "1311", SharedLibrary.QAHistoryActions.MakeInVisible, "1311", Window)
	End If

	'Is Writer (GPI != 12)
	If winProps.iGPI <> 12 Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 12) 'Grilles : Grille Pattern ^^12
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77962, "Grilles", "Grille Pattern", "12", SharedLibrary.QAHistoryActions.MakeInVisible, "12", Window)
	End If
	'Is Writer (GPI = 12)
	If winProps.iGPI = 12 Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 1312) 'Grilles : Grille Pattern ^^1312
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77975, "Grilles", "Grille Pattern", "1312", SharedLibrary.QAHistoryActions.MakeInVisible, "1312", Window)
	End If

	'Is Prairie (GPI != 2)
	If winProps.iGPI <> 2 Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 2) 'Grilles : Grille Pattern ^^2
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77961, "Grilles", "Grille Pattern", "2", SharedLibrary.QAHistoryActions.MakeInVisible, "2", Window)
	End If
	'Is Prairie (GPI = 2)
	If winProps.iGPI = 2 Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 1302) 'Grilles : Grille Pattern ^^1302
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77976, "Grilles", "Grille Pattern", "1302", SharedLibrary.QAHistoryActions.MakeInVisible, "1302", Window)
	End If

	'Is SDL (GPI != 10)
	If winProps.iGPI <> 10 Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 10) 'Grilles : Grille Pattern ^^10
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77965, "Grilles", "Grille Pattern", "10", SharedLibrary.QAHistoryActions.MakeInVisible, "10", Window)
	End If
	'Is SDL (GPI = 10)
	If winProps.iGPI = 10 Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 1310) 'Grilles : Grille Pattern ^^1310
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77977, "Grilles", "Grille Pattern", "1310", SharedLibrary.QAHistoryActions.MakeInVisible, "1310", Window)
	End If

	'Is 4472 (GPI != 5)
	If winProps.iGPI <> 5 Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 5) 'Grilles : Grille Pattern ^^5
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77960, "Grilles", "Grille Pattern", "5", SharedLibrary.QAHistoryActions.MakeInVisible, "5", Window)
	End If
	'Is 4472 (GPI = 5)
	If winProps.iGPI = 5 Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 1305) 'Grilles : Grille Pattern ^^1305
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77978, "Grilles", "Grille Pattern", "1305", SharedLibrary.QAHistoryActions.MakeInVisible, "1305", Window)
	End If

	'Is Circular (GPI != 25)
	If winProps.iGPI <> 25 Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 25) 'Grilles : Grille Pattern ^^25
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77936, "Grilles", "Grille Pattern", "25", SharedLibrary.QAHistoryActions.MakeInVisible, "25", Window)
	End If
	'Is Circular (GPI = 25)
	If winProps.iGPI = 25 Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 1325) 'Grilles : Grille Pattern ^^1325
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77979, "Grilles", "Grille Pattern", "1325", SharedLibrary.QAHistoryActions.MakeInVisible, "1325", Window)
	End If

	'Is 4465 (GPI != 3)
	If winProps.iGPI <> 3 Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 3) 'Grilles : Grille Pattern ^^3
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77937, "Grilles", "Grille Pattern", "3", SharedLibrary.QAHistoryActions.MakeInVisible, "3", Window)
	End If
	'Is 4465 (GPI = 3)
	If winProps.iGPI = 3 Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 1303) 'Grilles : Grille Pattern ^^1303
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77980, "Grilles", "Grille Pattern", "1303", SharedLibrary.QAHistoryActions.MakeInVisible, "1303", Window)
	End If

	'Is Modular (GPI != 13)
	If winProps.iGPI <> 13 Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 13) 'Grilles : Grille Pattern ^^13
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77938, "Grilles", "Grille Pattern", "13", SharedLibrary.QAHistoryActions.MakeInVisible, "13", Window)
	End If
	'Is Modular (GPI = 13)
	If winProps.iGPI = 13 Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 1313) 'Grilles : Grille Pattern ^^1313
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77981, "Grilles", "Grille Pattern", "1313", SharedLibrary.QAHistoryActions.MakeInVisible, "1313", Window)
	End If

	' Pattern 3 can be hidden once more when DoubleMarginalWindowTooCurved holds. This condition
	' is cached only here, after all other rules have run.
	If winProps.CFNotSet_DoubleMarginalWindowTooCurved Then winProps.CF_DoubleMarginalWindowTooCurved = CustomCondition("DoubleMarginalWindowTooCurved", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_DoubleMarginalWindowTooCurved = False
	FilterAnswers = winProps.CF_DoubleMarginalWindowTooCurved
	If FilterAnswers Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 3) 'Grilles : Grille Pattern ^^3
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(79737, "Grilles", "Grille Pattern", "3", SharedLibrary.QAHistoryActions.MakeInVisible, "3", Window)
	End If

End Sub


''' <summary>
''' Hides the pattern pairs 1/1301, 5/1305, 2/1302, 3/1303 and 10/1310, and pattern 11 alone, each
''' through its own OR chain. Each chain starts Cond from scratch but shares the condition cache on
''' winProps, so IsGSCustomShape and IsOtherShape are computed once though several chains test them.
''' </summary>
<JitInPKCaching> _
Private Sub GrilleAppAndPatternFiltering_S1(ByVal SourceWindow As AWindow, gaProps As GrilleAppInfo_GAPF, winProps As WindowInfo_GAPF, wsProps As WindowSetInfo_GAPF)

	Dim ShowQAScriptDebug As Boolean
	Dim Window As AWindow = Nothing

	'------------------------Debug Settings For Script Debugging -----------------------------------------------
	ShowQAScriptDebug = IIf(ParadigmPlusAppConfig.CanViewQAScriptHistory AndAlso DebugMode, True, False)
	Window = SourceWindow 'sets the target window which this action applies to

	' Patterns 1 and 1301 are hidden for a GS custom shape, custom panel style with glass,
	' windowset series 27 with two further conditions that must both hold, or IsOtherShape.
	If winProps.CFNotSet_IsGSCustomShape Then winProps.CF_IsGSCustomShape = CustomCondition("IsGSCustomShape", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSCustomShape = False
	Dim Cond As Boolean = winProps.CF_IsGSCustomShape
	If Not Cond Then
		Cond = winProps.QV2_Unit_PanelStyleAnswer = "Custom Panel Style w/ Glass"
	End If
	If Not Cond Then
		Cond = wsProps.iWSSeries = 27
		If Cond Then
			If winProps.CFNotSet_IsAnyForgent Then winProps.CF_IsAnyForgent = CustomCondition("IsAnyForgent", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsAnyForgent = False
			Cond = winProps.CF_IsAnyForgent
		End If
		If Cond Then
			If winProps.CFNotSet_IsRadiusHead Then winProps.CF_IsRadiusHead = CustomCondition("IsRadiusHead", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsRadiusHead = False
			Cond = winProps.CF_IsRadiusHead
		End If
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsOtherShape Then winProps.CF_IsOtherShape = CustomCondition("IsOtherShape", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsOtherShape = False
		Cond = winProps.CF_IsOtherShape
	End If
	If Cond Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 1) 'Grilles : Grille Pattern ^^1
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77899, "Grilles", "Grille Pattern", "1", SharedLibrary.QAHistoryActions.MakeInVisible, "1", Window)
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 1301) 'Grilles : Grille Pattern ^^1301
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77939, "Grilles", "Grille Pattern", "1301", SharedLibrary.QAHistoryActions.MakeInVisible, "1301", Window)
	End If

	'Line 1
	If winProps.CFNotSet_IsGSCustomShape Then winProps.CF_IsGSCustomShape = CustomCondition("IsGSCustomShape", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSCustomShape = False
	' Patterns 5 and 1305 use the same chain as 1 and 1301, except that the series 27 branch needs
	' only its first condition, not also IsRadiusHead.
	Cond = winProps.CF_IsGSCustomShape
	If Not Cond Then
		Cond = winProps.QV2_Unit_PanelStyleAnswer = "Custom Panel Style w/ Glass"
	End If
	If Not Cond Then
		Cond = wsProps.iWSSeries = 27
		If Cond Then
			If winProps.CFNotSet_IsAnyForgent Then winProps.CF_IsAnyForgent = CustomCondition("IsAnyForgent", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsAnyForgent = False
			Cond = winProps.CF_IsAnyForgent
		End If
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsOtherShape Then winProps.CF_IsOtherShape = CustomCondition("IsOtherShape", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsOtherShape = False
		Cond = winProps.CF_IsOtherShape
	End If
	If Cond Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 5) 'Grilles : Grille Pattern ^^5
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77900, "Grilles", "Grille Pattern", "5", SharedLibrary.QAHistoryActions.MakeInVisible, "5", Window)
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 1305) 'Grilles : Grille Pattern ^^1305
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77940, "Grilles", "Grille Pattern", "1305", SharedLibrary.QAHistoryActions.MakeInVisible, "1305", Window)
	End If

	'Line 2
	Cond = winProps.iShape <> WindowTypes.Irregular_Polygon AndAlso gaProps.QV3_ga_BarSizeAnswer = "5/16"" Pencil"
	' The pencil-bar test above applies only to shapes other than Irregular_Polygon. An irregular
	' polygon with a pencil bar falls through to the remaining alternatives, which are the same as
	' those of the 1/1301 chain.
	If Not Cond Then
		If winProps.CFNotSet_IsGSCustomShape Then winProps.CF_IsGSCustomShape = CustomCondition("IsGSCustomShape", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSCustomShape = False
		Cond = winProps.CF_IsGSCustomShape
	End If
	If Not Cond Then
		Cond = winProps.QV2_Unit_PanelStyleAnswer = "Custom Panel Style w/ Glass"
	End If
	If Not Cond Then
		Cond = wsProps.iWSSeries = 27
		If Cond Then
			If winProps.CFNotSet_IsAnyForgent Then winProps.CF_IsAnyForgent = CustomCondition("IsAnyForgent", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsAnyForgent = False
			Cond = winProps.CF_IsAnyForgent
		End If
		If Cond Then
			If winProps.CFNotSet_IsRadiusHead Then winProps.CF_IsRadiusHead = CustomCondition("IsRadiusHead", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsRadiusHead = False
			Cond = winProps.CF_IsRadiusHead
		End If
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsOtherShape Then winProps.CF_IsOtherShape = CustomCondition("IsOtherShape", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsOtherShape = False
		Cond = winProps.CF_IsOtherShape
	End If
	If Cond Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 2) 'Grilles : Grille Pattern ^^2
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(36062, "Grilles", "Grille Pattern", "2", SharedLibrary.QAHistoryActions.MakeInVisible, "2", Window)
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 1302) 'Grilles : Grille Pattern ^^1302
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77941, "Grilles", "Grille Pattern", "1302", SharedLibrary.QAHistoryActions.MakeInVisible, "1302", Window)
	End If

	'Line 3
	Cond = winProps.iShape <> WindowTypes.Irregular_Polygon AndAlso gaProps.QV3_ga_BarSizeAnswer = "5/16"" Pencil"
	' Patterns 3 and 1303 use the pencil test above followed by the single-condition series 27
	' branch, as in the 5/1305 chain.
	If Not Cond Then
		If winProps.CFNotSet_IsGSCustomShape Then winProps.CF_IsGSCustomShape = CustomCondition("IsGSCustomShape", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSCustomShape = False
		Cond = winProps.CF_IsGSCustomShape
	End If
	If Not Cond Then
		Cond = winProps.QV2_Unit_PanelStyleAnswer = "Custom Panel Style w/ Glass"
	End If
	If Not Cond Then
		Cond = wsProps.iWSSeries = 27
		If Cond Then
			If winProps.CFNotSet_IsAnyForgent Then winProps.CF_IsAnyForgent = CustomCondition("IsAnyForgent", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsAnyForgent = False
			Cond = winProps.CF_IsAnyForgent
		End If
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsOtherShape Then winProps.CF_IsOtherShape = CustomCondition("IsOtherShape", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsOtherShape = False
		Cond = winProps.CF_IsOtherShape
	End If
	If Cond Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 3) 'Grilles : Grille Pattern ^^3
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(36063, "Grilles", "Grille Pattern", "3", SharedLibrary.QAHistoryActions.MakeInVisible, "3", Window)
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 1303) 'Grilles : Grille Pattern ^^1303
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77942, "Grilles", "Grille Pattern", "1303", SharedLibrary.QAHistoryActions.MakeInVisible, "1303", Window)
	End If

	'Line 4
	Cond = winProps.iShape = WindowTypes.Ellipse
	' Patterns 10 and 1310 are hidden for ellipse or half-circle shapes, Craftsman model, pencil
	' bars, the two gothic GS shapes, custom panel style, grille app 15 with a further condition,
	' a 2 1/4 bar on grille app 15, grille app 15 with Is4500Fixed, or IsOtherShape.
	If Not Cond Then
		Cond = winProps.iShape = WindowTypes.HalfCircle
	End If
	If Not Cond Then
		Cond = winProps.QV4_Unit_ModelAnswer = "Craftsman"
	End If
	If Not Cond Then
		Cond = gaProps.QV3_ga_BarSizeAnswer = "5/16"" Pencil"
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsGSGothicNoLegs Then winProps.CF_IsGSGothicNoLegs = CustomCondition("IsGSGothicNoLegs", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSGothicNoLegs = False
		Cond = winProps.CF_IsGSGothicNoLegs
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsGSGothic Then winProps.CF_IsGSGothic = CustomCondition("IsGSGothic", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSGothic = False
		Cond = winProps.CF_IsGSGothic
	End If
	If Not Cond Then
		Cond = winProps.QV2_Unit_PanelStyleAnswer = "Custom Panel Style w/ Glass"
	End If
	If Not Cond Then
		Cond = winProps.iShape <> WindowTypes.Triangular90RightIsoceles AndAlso winProps.iShape <> WindowTypes.TriangularEqualRightTriangle AndAlso gaProps.iGAI = 15
		If Cond Then
			If winProps.CFNotSet_IsAnyForgent Then winProps.CF_IsAnyForgent = CustomCondition("IsAnyForgent", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsAnyForgent = False
			Cond = winProps.CF_IsAnyForgent
		End If
	End If
	If Not Cond Then
		' The literal ends with a doubled quote, so it compares against 2 1/4 followed by one
		' quote mark. This alternative matters when the previous grille-app 15 test failed because
		' of the shape: for example, a Triangular90RightIsoceles window on grille app 15 with this
		' bar size is caught here.
		Cond = gaProps.QV3_ga_BarSizeAnswer = "2 1/4""" AndAlso gaProps.iGAI = 15
		If Cond Then
			If winProps.CFNotSet_IsAnyForgent Then winProps.CF_IsAnyForgent = CustomCondition("IsAnyForgent", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsAnyForgent = False
			Cond = winProps.CF_IsAnyForgent
		End If
	End If
	If Not Cond Then
		Cond = gaProps.iGAI = 15
		If Cond Then
			If winProps.CFNotSet_Is4500Fixed Then winProps.CF_Is4500Fixed = CustomCondition("Is4500Fixed", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_Is4500Fixed = False
			Cond = winProps.CF_Is4500Fixed
		End If
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsOtherShape Then winProps.CF_IsOtherShape = CustomCondition("IsOtherShape", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsOtherShape = False
		Cond = winProps.CF_IsOtherShape
	End If
	If Cond Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 10) 'Grilles : Grille Pattern ^^10
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(35240, "Grilles", "Grille Pattern", "10", SharedLibrary.QAHistoryActions.MakeInVisible, "10", Window)
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 1310) 'Grilles : Grille Pattern ^^1310
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77943, "Grilles", "Grille Pattern", "1310", SharedLibrary.QAHistoryActions.MakeInVisible, "1310", Window)
	End If

	'Line 5
	Cond = winProps.iShape = WindowTypes.Ellipse
	' Pattern 11 alone uses the 10/1310 chain without the right-triangle exclusion, without the 2
	' 1/4 bar branch and without the Is4500Fixed branch.
	If Not Cond Then
		Cond = winProps.iShape = WindowTypes.HalfCircle
	End If
	If Not Cond Then
		Cond = winProps.QV4_Unit_ModelAnswer = "Craftsman"
	End If
	If Not Cond Then
		Cond = gaProps.QV3_ga_BarSizeAnswer = "5/16"" Pencil"
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsGSGothicNoLegs Then winProps.CF_IsGSGothicNoLegs = CustomCondition("IsGSGothicNoLegs", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSGothicNoLegs = False
		Cond = winProps.CF_IsGSGothicNoLegs
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsGSGothic Then winProps.CF_IsGSGothic = CustomCondition("IsGSGothic", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSGothic = False
		Cond = winProps.CF_IsGSGothic
	End If
	If Not Cond Then
		Cond = winProps.QV2_Unit_PanelStyleAnswer = "Custom Panel Style w/ Glass"
	End If
	If Not Cond Then
		Cond = gaProps.iGAI = 15
		If Cond Then
			If winProps.CFNotSet_IsAnyForgent Then winProps.CF_IsAnyForgent = CustomCondition("IsAnyForgent", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsAnyForgent = False
			Cond = winProps.CF_IsAnyForgent
		End If
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsOtherShape Then winProps.CF_IsOtherShape = CustomCondition("IsOtherShape", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsOtherShape = False
		Cond = winProps.CF_IsOtherShape
	End If
	If Cond Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 11) 'Grilles : Grille Pattern ^^11
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(35239, "Grilles", "Grille Pattern", "11", SharedLibrary.QAHistoryActions.MakeInVisible, "11", Window)
	End If


End Sub


''' <summary>
''' Continues the grille rules of S1 with the same snapshots and hides 1311, 12/1312, 13/1313 and
''' 15. The conditions it caches on winProps are reused by the caller's own rules afterwards.
''' </summary>
<JitInPKCaching> _
Private Sub GrilleAppAndPatternFiltering_S2(ByVal SourceWindow As AWindow, gaProps As GrilleAppInfo_GAPF, winProps As WindowInfo_GAPF, wsProps As WindowSetInfo_GAPF)

	Dim ShowQAScriptDebug As Boolean
	Dim Window As AWindow = Nothing

	'------------------------Debug Settings For Script Debugging -----------------------------------------------
	ShowQAScriptDebug = IIf(ParadigmPlusAppConfig.CanViewQAScriptHistory AndAlso DebugMode, True, False)
	Window = SourceWindow 'sets the target window which this action applies to

	' The same chain as the one that hides pattern 11 in S1, here hiding 1311, so 11 and 1311 are
	' hidden together whenever it holds. S1 has already cached every custom condition this chain
	' reaches.
	Dim Cond As Boolean = winProps.iShape = WindowTypes.Ellipse
	If Not Cond Then
		Cond = winProps.iShape = WindowTypes.HalfCircle
	End If
	If Not Cond Then
		Cond = winProps.QV4_Unit_ModelAnswer = "Craftsman"
	End If
	If Not Cond Then
		Cond = gaProps.QV3_ga_BarSizeAnswer = "5/16"" Pencil"
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsGSGothicNoLegs Then winProps.CF_IsGSGothicNoLegs = CustomCondition("IsGSGothicNoLegs", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSGothicNoLegs = False
		Cond = winProps.CF_IsGSGothicNoLegs
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsGSGothic Then winProps.CF_IsGSGothic = CustomCondition("IsGSGothic", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSGothic = False
		Cond = winProps.CF_IsGSGothic
	End If
	If Not Cond Then
		Cond = winProps.QV2_Unit_PanelStyleAnswer = "Custom Panel Style w/ Glass"
	End If
	If Not Cond Then
		Cond = gaProps.iGAI = 15
		If Cond Then
			If winProps.CFNotSet_IsAnyForgent Then winProps.CF_IsAnyForgent = CustomCondition("IsAnyForgent", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsAnyForgent = False
			Cond = winProps.CF_IsAnyForgent
		End If
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsOtherShape Then winProps.CF_IsOtherShape = CustomCondition("IsOtherShape", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsOtherShape = False
		Cond = winProps.CF_IsOtherShape
	End If
	If Cond Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 1311) 'Grilles : Grille Pattern ^^1311
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77944, "Grilles", "Grille Pattern", "1311", SharedLibrary.QAHistoryActions.MakeInVisible, "1311", Window)
	End If

	' Patterns 12 and 1312: the opening AND requires a unit that is not custom, not one-wide,
	' IsOtherShape and not two-wide. Failing that, Craftsman, pencil bar, custom panel style, the
	' next cached condition or IsOtherShape qualify. Because IsOtherShape closes the chain, an
	' other-shape unit reaches this hide whatever its width.
	If winProps.CFNotSet_IsCustomUnit Then winProps.CF_IsCustomUnit = CustomCondition("IsCustomUnit", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsCustomUnit = False
	Cond = Not winProps.CF_IsCustomUnit
	If Cond Then
		If winProps.CFNotSet_IsOneWide Then winProps.CF_IsOneWide = CustomCondition("IsOneWide", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsOneWide = False
		Cond = Not winProps.CF_IsOneWide
	End If
	If Cond Then
		If winProps.CFNotSet_IsOtherShape Then winProps.CF_IsOtherShape = CustomCondition("IsOtherShape", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsOtherShape = False
		Cond = winProps.CF_IsOtherShape
	End If
	If Cond Then
		If winProps.CFNotSet_IsTwoWide Then winProps.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsTwoWide = False
		Cond = Not winProps.CF_IsTwoWide
	End If
	If Not Cond Then
		Cond = winProps.QV4_Unit_ModelAnswer = "Craftsman"
	End If
	If Not Cond Then
		Cond = gaProps.QV3_ga_BarSizeAnswer = "5/16"" Pencil"
	End If
	If Not Cond Then
		Cond = winProps.QV2_Unit_PanelStyleAnswer = "Custom Panel Style w/ Glass"
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsAnyForgent Then winProps.CF_IsAnyForgent = CustomCondition("IsAnyForgent", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsAnyForgent = False
		Cond = winProps.CF_IsAnyForgent
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsOtherShape Then winProps.CF_IsOtherShape = CustomCondition("IsOtherShape", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsOtherShape = False
		Cond = winProps.CF_IsOtherShape
	End If
	If Cond Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 12) 'Grilles : Grille Pattern ^^12
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(16943, "Grilles", "Grille Pattern", "12", SharedLibrary.QAHistoryActions.MakeInVisible, "12", Window)
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 1312) 'Grilles : Grille Pattern ^^1312
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77945, "Grilles", "Grille Pattern", "1312", SharedLibrary.QAHistoryActions.MakeInVisible, "1312", Window)
	End If

	' Patterns 13 and 1313 are hidden for Craftsman, pencil bar, custom panel style, the next
	' cached condition, grille app 15 with Is4500Fixed, or IsOtherShape.
	Cond = winProps.QV4_Unit_ModelAnswer = "Craftsman"
	If Not Cond Then
		Cond = gaProps.QV3_ga_BarSizeAnswer = "5/16"" Pencil"
	End If
	If Not Cond Then
		Cond = winProps.QV2_Unit_PanelStyleAnswer = "Custom Panel Style w/ Glass"
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsAnyForgent Then winProps.CF_IsAnyForgent = CustomCondition("IsAnyForgent", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsAnyForgent = False
		Cond = winProps.CF_IsAnyForgent
	End If
	If Not Cond Then
		Cond = gaProps.iGAI = 15
		If Cond Then
			If winProps.CFNotSet_Is4500Fixed Then winProps.CF_Is4500Fixed = CustomCondition("Is4500Fixed", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_Is4500Fixed = False
			Cond = winProps.CF_Is4500Fixed
		End If
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsOtherShape Then winProps.CF_IsOtherShape = CustomCondition("IsOtherShape", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsOtherShape = False
		Cond = winProps.CF_IsOtherShape
	End If
	If Cond Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 13) 'Grilles : Grille Pattern ^^13
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(35241, "Grilles", "Grille Pattern", "13", SharedLibrary.QAHistoryActions.MakeInVisible, "13", Window)
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 1313) 'Grilles : Grille Pattern ^^1313
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(77946, "Grilles", "Grille Pattern", "1313", SharedLibrary.QAHistoryActions.MakeInVisible, "1313", Window)
	End If

	' Pattern 15 uses the same chain as the caller's rule for 1315. Because S2 runs first, the
	' nine GS shape results cached here are what that later chain reads.
	Cond = winProps.iShape <> WindowTypes.IrregularParallelogram AndAlso winProps.iShape <> WindowTypes.IrregularRegularTrapezoid AndAlso winProps.iShape <> WindowTypes.Triangular90RightIsoceles AndAlso winProps.iShape <> WindowTypes.TriangularEqualRightTriangle AndAlso winProps.iShape <> WindowTypes.TriangularIsoceles AndAlso winProps.iShape <> WindowTypes.TriangularRight AndAlso winProps.iShape <> WindowTypes.pieRightTriangle AndAlso winProps.iShape <> WindowTypes.pieRightTriangleConst AndAlso winProps.iShape <> WindowTypes.pieTriangleConst
	If Not Cond Then
		Cond = winProps.iShape = WindowTypes.pieRightTriangleConst AndAlso winProps.DV5_FrameShortSideValue > 3
	End If
	If Not Cond Then
		Cond = winProps.iShape = WindowTypes.pieTriangleConst AndAlso winProps.DV5_FrameShortSideValue > 3
	End If
	If Not Cond Then
		Cond = gaProps.iGAI = 10
	End If
	If Not Cond Then
		Cond = gaProps.QV3_ga_BarSizeAnswer = "5/16"" Pencil"
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsGSEllipticalNoLegs Then winProps.CF_IsGSEllipticalNoLegs = CustomCondition("IsGSEllipticalNoLegs", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSEllipticalNoLegs = False
		Cond = Not winProps.CF_IsGSEllipticalNoLegs
		If Cond Then
			If winProps.CFNotSet_IsGSFullCircle Then winProps.CF_IsGSFullCircle = CustomCondition("IsGSFullCircle", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSFullCircle = False
			Cond = Not winProps.CF_IsGSFullCircle
		End If
		If Cond Then
			If winProps.CFNotSet_IsGSHalfCircle Then winProps.CF_IsGSHalfCircle = CustomCondition("IsGSHalfCircle", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSHalfCircle = False
			Cond = Not winProps.CF_IsGSHalfCircle
		End If
		If Cond Then
			If winProps.CFNotSet_IsGSHalfCircleNoLegs Then winProps.CF_IsGSHalfCircleNoLegs = CustomCondition("IsGSHalfCircleNoLegs", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSHalfCircleNoLegs = False
			Cond = Not winProps.CF_IsGSHalfCircleNoLegs
		End If
		If Cond Then
			If winProps.CFNotSet_IsGSOval Then winProps.CF_IsGSOval = CustomCondition("IsGSOval", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSOval = False
			Cond = Not winProps.CF_IsGSOval
		End If
		If Cond Then
			If winProps.CFNotSet_IsGSQuarterCircle Then winProps.CF_IsGSQuarterCircle = CustomCondition("IsGSQuarterCircle", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSQuarterCircle = False
			Cond = Not winProps.CF_IsGSQuarterCircle
		End If
		If Cond Then
			If winProps.CFNotSet_IsGSQuarterCircleNoLegs Then winProps.CF_IsGSQuarterCircleNoLegs = CustomCondition("IsGSQuarterCircleNoLegs", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSQuarterCircleNoLegs = False
			Cond = Not winProps.CF_IsGSQuarterCircleNoLegs
		End If
		If Cond Then
			If winProps.CFNotSet_IsGSQuarterSegmentNoLegs Then winProps.CF_IsGSQuarterSegmentNoLegs = CustomCondition("IsGSQuarterSegmentNoLegs", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSQuarterSegmentNoLegs = False
			Cond = Not winProps.CF_IsGSQuarterSegmentNoLegs
		End If
		If Cond Then
			If winProps.CFNotSet_IsGSSegmentNoLegs Then winProps.CF_IsGSSegmentNoLegs = CustomCondition("IsGSSegmentNoLegs", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSSegmentNoLegs = False
			Cond = Not winProps.CF_IsGSSegmentNoLegs
		End If
	End If
	If Not Cond Then
		Cond = winProps.DV5_FrameShortSideValue > 3
		If Cond Then
			If winProps.CFNotSet_IsGSHalfCircle Then winProps.CF_IsGSHalfCircle = CustomCondition("IsGSHalfCircle", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSHalfCircle = False
			Cond = winProps.CF_IsGSHalfCircle
		End If
	End If
	If Not Cond Then
		Cond = winProps.DV5_FrameShortSideValue > 3
		If Cond Then
			If winProps.CFNotSet_IsGSQuarterCircle Then winProps.CF_IsGSQuarterCircle = CustomCondition("IsGSQuarterCircle", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsGSQuarterCircle = False
			Cond = winProps.CF_IsGSQuarterCircle
		End If
	End If
	If Not Cond Then
		Cond = winProps.QV2_Unit_PanelStyleAnswer = "Custom Panel Style w/ Glass"
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsAnyForgent Then winProps.CF_IsAnyForgent = CustomCondition("IsAnyForgent", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsAnyForgent = False
		Cond = winProps.CF_IsAnyForgent
	End If
	If Not Cond Then
		Cond = gaProps.iGAI = 15
		If Cond Then
			If winProps.CFNotSet_Is4500Fixed Then winProps.CF_Is4500Fixed = CustomCondition("Is4500Fixed", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_Is4500Fixed = False
			Cond = winProps.CF_Is4500Fixed
		End If
	End If
	If Not Cond Then
		If winProps.CFNotSet_IsOtherShape Then winProps.CF_IsOtherShape = CustomCondition("IsOtherShape", New CustomGrilleFilterConditionParam(SourceWindow)) : winProps.CFNotSet_IsOtherShape = False
		Cond = winProps.CF_IsOtherShape
	End If
	If Cond Then
		If (Window IsNot Nothing) Then Window.AllGrillePatterns.SetVisible(False, 15) 'Grilles : Grille Pattern ^^15
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(20488, "Grilles", "Grille Pattern", "15", SharedLibrary.QAHistoryActions.MakeInVisible, "15", Window)
	End If

End Sub


''' <summary>
''' Sets answers rather than visibility: Radius in Rectangle, Draw Simulated Arch and eight Casing
''' Distance values, each marked AnsweredBy.ProgramLogic. It returns the base result OR'd with a
''' flag that is True when any of these questions now differs from the value captured in the
''' WindowInfo_WNS snapshot before the changes. Example: Casing Distance 1 captured as 0 and set to
''' 0.5 compares 0.5 &lt;&gt; 0, so the function returns True.
''' </summary>
Public Overrides Function WindowQuestionSetting(ByVal SourceWindow As AWindow) As Boolean

	Dim GA As AGrilleApp
	Dim ShowQAScriptDebug As Boolean
	Dim Window As AWindow
	Dim Wrapping As AVSAWrapping
	' The base runs first and its result is kept; when the window is Nothing that result is
	' returned unchanged.
	Dim returnVal As Boolean = MyBase.WindowQuestionSetting(SourceWindow)

	If SourceWindow Is Nothing Then Return returnVal

	Window = Nothing
	Wrapping = Nothing
	GA = Nothing
	Dim FilterAnswers As Boolean
	Dim WSG As AWindowGroup = Nothing, ws As AWindowset = Nothing
	Window = SourceWindow : Wrapping = SourceWindow.ParentWrapping : GA = SourceWindow.Grilleapp 'sets the target window which this action applies to

	'------------------------Debug Settings For Script Debugging -----------------------------------------------
	ShowQAScriptDebug = IIf(DebugMode AndAlso ParadigmPlusAppConfig.CanViewQAScriptHistory, True, False)
	'-----------------------------------------------------------------------------------------------------------

	ws = SourceWindow.ParentWindowset
	If ws IsNot Nothing Then WSG = ws.ParentWindowGroup

	'Create the objects for that every analyzer will consume
	Dim winProps As New WindowInfo_WNS(Window)
	' Both snapshots are built before any answer is set. The change check at the end depends on
	' this, since it compares current answers against these entry values.
	Dim wsProps As New WindowSetInfo_WNS(ws)

	FilterAnswers = True
	' Radius in Rectangle is first forced to "No" for every window that has the question, and the
	' next block may set it to "Yes". Each write is skipped when the current backend name already
	' matches, so an answer that already agrees is not rewritten.
	If FilterAnswers AndAlso winProps.Q2_Glass_RadiusinRectangle IsNot Nothing AndAlso winProps.Q2_Glass_RadiusinRectangle.CurrentAnswerBackendName <> "No" Then
		winProps.Q2_Glass_RadiusinRectangle.SetCurrentAnswerByAnswerNameAndAnsweredBy("No", AnsweredBy.ProgramLogic)
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(78029, "Glass", "Radius in Rectangle", "No", SharedLibrary.QAHistoryActions.ModifyQuestionAnswer, "", Window)
	End If

	' A windowset layout answer of "Yes" overrides the default just set and also sets Draw
	' Simulated Arch to "Yes". Example: a window whose answer was "Yes" on entry goes to "No" and
	' back to "Yes"; it ends equal to its snapshot, so it alone does not make the function return
	' True, though with debugging on both changes are logged.
	FilterAnswers = wsProps.QV3_windowSet_RadiusinRectangleAnswer = "Yes"
	If FilterAnswers Then
		If winProps.Q2_Glass_RadiusinRectangle IsNot Nothing AndAlso winProps.Q2_Glass_RadiusinRectangle.CurrentAnswerBackendName <> "Yes" Then
			winProps.Q2_Glass_RadiusinRectangle.SetCurrentAnswerByAnswerNameAndAnsweredBy("Yes", AnsweredBy.ProgramLogic)
			If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(78030, "Glass", "Radius in Rectangle", "Yes", SharedLibrary.QAHistoryActions.ModifyQuestionAnswer, "", Window)
		End If
		If winProps.Q4_Glass_DrawSimulatedArch IsNot Nothing AndAlso winProps.Q4_Glass_DrawSimulatedArch.CurrentAnswerBackendName <> "Yes" Then
			winProps.Q4_Glass_DrawSimulatedArch.SetCurrentAnswerByAnswerNameAndAnsweredBy("Yes", AnsweredBy.ProgramLogic)
			If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(78031, "Glass", "Draw Simulated Arch", "Yes", SharedLibrary.QAHistoryActions.ModifyQuestionAnswer, "", Window)
		End If
	End If

	' Sub-units named with "Lower" get Draw Simulated Arch "No", and because this runs after the
	' windowset rule it wins over it. IsNullOrEmpty guards IndexOf, which would throw on Nothing;
	' the search ignores case, so names such as "LOWER SASH" or "Lower" match.
	FilterAnswers = (Not String.IsNullOrEmpty(winProps.sSUName)) AndAlso winProps.sSUName.IndexOf("Lower", StringComparison.InvariantCultureIgnoreCase) >= 0
	If FilterAnswers AndAlso winProps.Q4_Glass_DrawSimulatedArch IsNot Nothing AndAlso winProps.Q4_Glass_DrawSimulatedArch.CurrentAnswerBackendName <> "No" Then
		winProps.Q4_Glass_DrawSimulatedArch.SetCurrentAnswerByAnswerNameAndAnsweredBy("No", AnsweredBy.ProgramLogic)
		If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(78032, "Glass", "Draw Simulated Arch", "No", SharedLibrary.QAHistoryActions.ModifyQuestionAnswer, "", Window)
	End If

	'------------User Logic Addition Begin DO NOT DELETE THIS LINE------------
	'------------Place script body here. Do not change the method--------------
	FilterAnswers = True
	' The eight Casing Distance values step by 0.5 from 0.5 to 4. Each is written only when it
	' differs from the current value, but the history entry is logged whenever the question
	' exists, even if nothing was written. These halves are exact in binary floating point, so the
	' inequality tests are not thrown off by rounding.
	If FilterAnswers Then
		If winProps.Q6_BackendQuestions_CasingDistance1FreeNumeric IsNot Nothing Then
			If winProps.Q6_BackendQuestions_CasingDistance1FreeNumeric.CurrentFloatValue <> 0.5 Then
				' The F suffix makes the argument a Single literal, matching the float value the
				' question stores.
				winProps.Q6_BackendQuestions_CasingDistance1FreeNumeric.SetCurrentFloatValueAndAnsweredBy(0.5F, AnsweredBy.ProgramLogic)
			End If
			If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(79705, "Backend Questions", "Casing Distance 1", "", SharedLibrary.QAHistoryActions.ModifyQuestionAnswer, "0.5", Window)
		End If

		If winProps.Q7_BackendQuestions_CasingDistance2FreeNumeric IsNot Nothing Then
			If winProps.Q7_BackendQuestions_CasingDistance2FreeNumeric.CurrentFloatValue <> 1 Then
				winProps.Q7_BackendQuestions_CasingDistance2FreeNumeric.SetCurrentFloatValueAndAnsweredBy(1, AnsweredBy.ProgramLogic)
			End If
			If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(79704, "Backend Questions", "Casing Distance 2", "", SharedLibrary.QAHistoryActions.ModifyQuestionAnswer, "1", Window)
		End If

		If winProps.Q8_BackendQuestions_CasingDistance3FreeNumeric IsNot Nothing Then
			If winProps.Q8_BackendQuestions_CasingDistance3FreeNumeric.CurrentFloatValue <> 1.5 Then
				winProps.Q8_BackendQuestions_CasingDistance3FreeNumeric.SetCurrentFloatValueAndAnsweredBy(1.5F, AnsweredBy.ProgramLogic)
			End If
			If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(79703, "Backend Questions", "Casing Distance 3", "", SharedLibrary.QAHistoryActions.ModifyQuestionAnswer, "1.5", Window)
		End If

		If winProps.Q9_BackendQuestions_CasingDistance4FreeNumeric IsNot Nothing Then
			If winProps.Q9_BackendQuestions_CasingDistance4FreeNumeric.CurrentFloatValue <> 2 Then
				winProps.Q9_BackendQuestions_CasingDistance4FreeNumeric.SetCurrentFloatValueAndAnsweredBy(2, AnsweredBy.ProgramLogic)
			End If
			If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(79702, "Backend Questions", "Casing Distance 4", "", SharedLibrary.QAHistoryActions.ModifyQuestionAnswer, "2", Window)
		End If

		If winProps.Q10_BackendQuestions_CasingDistance5FreeNumeric IsNot Nothing Then
			If winProps.Q10_BackendQuestions_CasingDistance5FreeNumeric.CurrentFloatValue <> 2.5 Then
				winProps.Q10_BackendQuestions_CasingDistance5FreeNumeric.SetCurrentFloatValueAndAnsweredBy(2.5F, AnsweredBy.ProgramLogic)
			End If
			If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(79701, "Backend Questions", "Casing Distance 5", "", SharedLibrary.QAHistoryActions.ModifyQuestionAnswer, "2.5", Window)
		End If

		If winProps.Q11_BackendQuestions_CasingDistance6FreeNumeric IsNot Nothing Then
			If winProps.Q11_BackendQuestions_CasingDistance6FreeNumeric.CurrentFloatValue <> 3 Then
				winProps.Q11_BackendQuestions_CasingDistance6FreeNumeric.SetCurrentFloatValueAndAnsweredBy(3, AnsweredBy.ProgramLogic)
			End If
			If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(79700, "Backend Questions", "Casing Distance 6", "", SharedLibrary.QAHistoryActions.ModifyQuestionAnswer, "3", Window)
		End If

		If winProps.Q12_BackendQuestions_CasingDistance7FreeNumeric IsNot Nothing Then
			If winProps.Q12_BackendQuestions_CasingDistance7FreeNumeric.CurrentFloatValue <> 3.5 Then
				winProps.Q12_BackendQuestions_CasingDistance7FreeNumeric.SetCurrentFloatValueAndAnsweredBy(3.5F, AnsweredBy.ProgramLogic)
			End If
			If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(79699, "Backend Questions", "Casing Distance 7", "", SharedLibrary.QAHistoryActions.ModifyQuestionAnswer, "3.5", Window)
		End If

		If winProps.Q13_BackendQuestions_CasingDistance8FreeNumeric IsNot Nothing Then
			If winProps.Q13_BackendQuestions_CasingDistance8FreeNumeric.CurrentFloatValue <> 4 Then
				winProps.Q13_BackendQuestions_CasingDistance8FreeNumeric.SetCurrentFloatValueAndAnsweredBy(4, AnsweredBy.ProgramLogic)
			End If
			If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(79698, "Backend Questions", "Casing Distance 8", "", SharedLibrary.QAHistoryActions.ModifyQuestionAnswer, "4", Window)
		End If

		' These eight checks repeat the stepped values of 0.5 to 4 above, so after that block
		' they find each value already set and write nothing. With debugging on,
		' each question gets two history entries, one from each block.
		If winProps.Q6_BackendQuestions_CasingDistance1FreeNumeric IsNot Nothing Then
			If winProps.Q6_BackendQuestions_CasingDistance1FreeNumeric.CurrentFloatValue <> 0.5 Then
				winProps.Q6_BackendQuestions_CasingDistance1FreeNumeric.SetCurrentFloatValueAndAnsweredBy(0.5F, AnsweredBy.ProgramLogic)
			End If
			If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(79664, "Backend Questions", "Casing Distance 1", "", SharedLibrary.QAHistoryActions.ModifyQuestionAnswer, "0.5", Window)
		End If

		If winProps.Q7_BackendQuestions_CasingDistance2FreeNumeric IsNot Nothing Then
			If winProps.Q7_BackendQuestions_CasingDistance2FreeNumeric.CurrentFloatValue <> 1 Then
				winProps.Q7_BackendQuestions_CasingDistance2FreeNumeric.SetCurrentFloatValueAndAnsweredBy(1, AnsweredBy.ProgramLogic)
			End If
			If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(79666, "Backend Questions", "Casing Distance 2", "", SharedLibrary.QAHistoryActions.ModifyQuestionAnswer, "1", Window)
		End If

		If winProps.Q8_BackendQuestions_CasingDistance3FreeNumeric IsNot Nothing Then
			If winProps.Q8_BackendQuestions_CasingDistance3FreeNumeric.CurrentFloatValue <> 1.5 Then
				winProps.Q8_BackendQuestions_CasingDistance3FreeNumeric.SetCurrentFloatValueAndAnsweredBy(1.5F, AnsweredBy.ProgramLogic)
			End If
			If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(79667, "Backend Questions", "Casing Distance 3", "", SharedLibrary.QAHistoryActions.ModifyQuestionAnswer, "1.5", Window)
		End If

		If winProps.Q9_BackendQuestions_CasingDistance4FreeNumeric IsNot Nothing Then
			If winProps.Q9_BackendQuestions_CasingDistance4FreeNumeric.CurrentFloatValue <> 2 Then
				winProps.Q9_BackendQuestions_CasingDistance4FreeNumeric.SetCurrentFloatValueAndAnsweredBy(2, AnsweredBy.ProgramLogic)
			End If
			If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(79668, "Backend Questions", "Casing Distance 4", "", SharedLibrary.QAHistoryActions.ModifyQuestionAnswer, "2", Window)
		End If

		If winProps.Q10_BackendQuestions_CasingDistance5FreeNumeric IsNot Nothing Then
			If winProps.Q10_BackendQuestions_CasingDistance5FreeNumeric.CurrentFloatValue <> 2.5 Then
				winProps.Q10_BackendQuestions_CasingDistance5FreeNumeric.SetCurrentFloatValueAndAnsweredBy(2.5F, AnsweredBy.ProgramLogic)
			End If
			If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(79669, "Backend Questions", "Casing Distance 5", "", SharedLibrary.QAHistoryActions.ModifyQuestionAnswer, "2.5", Window)
		End If

		If winProps.Q11_BackendQuestions_CasingDistance6FreeNumeric IsNot Nothing Then
			If winProps.Q11_BackendQuestions_CasingDistance6FreeNumeric.CurrentFloatValue <> 3 Then
				winProps.Q11_BackendQuestions_CasingDistance6FreeNumeric.SetCurrentFloatValueAndAnsweredBy(3, AnsweredBy.ProgramLogic)
			End If
			If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(79670, "Backend Questions", "Casing Distance 6", "", SharedLibrary.QAHistoryActions.ModifyQuestionAnswer, "3", Window)
		End If

		If winProps.Q12_BackendQuestions_CasingDistance7FreeNumeric IsNot Nothing Then
			If winProps.Q12_BackendQuestions_CasingDistance7FreeNumeric.CurrentFloatValue <> 3.5 Then
				winProps.Q12_BackendQuestions_CasingDistance7FreeNumeric.SetCurrentFloatValueAndAnsweredBy(3.5F, AnsweredBy.ProgramLogic)
			End If
			If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(79671, "Backend Questions", "Casing Distance 7", "", SharedLibrary.QAHistoryActions.ModifyQuestionAnswer, "3.5", Window)
		End If

		If winProps.Q13_BackendQuestions_CasingDistance8FreeNumeric IsNot Nothing Then
			If winProps.Q13_BackendQuestions_CasingDistance8FreeNumeric.CurrentFloatValue <> 4 Then
				winProps.Q13_BackendQuestions_CasingDistance8FreeNumeric.SetCurrentFloatValueAndAnsweredBy(4, AnsweredBy.ProgramLogic)
			End If
			If ShowQAScriptDebug Then SharedLibrary.AddQAScriptHistory(79672, "Backend Questions", "Casing Distance 8", "", SharedLibrary.QAHistoryActions.ModifyQuestionAnswer, "4", Window)
		End If
	End If

	'------------User Logic Addition End DO NOT DELETE THIS LINE------------
	'------------Place script body here. Do not change the method-------------
	returnVal = returnVal OrElse (winProps.Q2_Glass_RadiusinRectangle IsNot Nothing AndAlso winProps.Q2_Glass_RadiusinRectangle.CurrentAnswerBackendName <> winProps.QV2_Glass_RadiusinRectangleAnswer)

	' OrElse stops at the first True, so once one difference is found the remaining comparisons
	' are skipped. A missing question does not count as a change: its snapshot field keeps -1 or
	' Nothing but is not compared.
	returnVal = returnVal OrElse (winProps.Q4_Glass_DrawSimulatedArch IsNot Nothing AndAlso winProps.Q4_Glass_DrawSimulatedArch.CurrentAnswerBackendName <> winProps.QV4_Glass_DrawSimulatedArchAnswer)

	' Example: Casing Distance 4 with a value of 2 on entry is left at 2, so its comparison is
	' False and it adds nothing to the result.
	returnVal = returnVal OrElse (winProps.Q6_BackendQuestions_CasingDistance1FreeNumeric IsNot Nothing AndAlso winProps.Q6_BackendQuestions_CasingDistance1FreeNumeric.CurrentFloatValue <> winProps.QV6_BackendQuestions_CasingDistance1FloatValue)

	returnVal = returnVal OrElse (winProps.Q7_BackendQuestions_CasingDistance2FreeNumeric IsNot Nothing AndAlso winProps.Q7_BackendQuestions_CasingDistance2FreeNumeric.CurrentFloatValue <> winProps.QV7_BackendQuestions_CasingDistance2FloatValue)

	returnVal = returnVal OrElse (winProps.Q8_BackendQuestions_CasingDistance3FreeNumeric IsNot Nothing AndAlso winProps.Q8_BackendQuestions_CasingDistance3FreeNumeric.CurrentFloatValue <> winProps.QV8_BackendQuestions_CasingDistance3FloatValue)

	returnVal = returnVal OrElse (winProps.Q9_BackendQuestions_CasingDistance4FreeNumeric IsNot Nothing AndAlso winProps.Q9_BackendQuestions_CasingDistance4FreeNumeric.CurrentFloatValue <> winProps.QV9_BackendQuestions_CasingDistance4FloatValue)

	returnVal = returnVal OrElse (winProps.Q10_BackendQuestions_CasingDistance5FreeNumeric IsNot Nothing AndAlso winProps.Q10_BackendQuestions_CasingDistance5FreeNumeric.CurrentFloatValue <> winProps.QV10_BackendQuestions_CasingDistance5FloatValue)

	returnVal = returnVal OrElse (winProps.Q11_BackendQuestions_CasingDistance6FreeNumeric IsNot Nothing AndAlso winProps.Q11_BackendQuestions_CasingDistance6FreeNumeric.CurrentFloatValue <> winProps.QV11_BackendQuestions_CasingDistance6FloatValue)

	returnVal = returnVal OrElse (winProps.Q12_BackendQuestions_CasingDistance7FreeNumeric IsNot Nothing AndAlso winProps.Q12_BackendQuestions_CasingDistance7FreeNumeric.CurrentFloatValue <> winProps.QV12_BackendQuestions_CasingDistance7FloatValue)

	returnVal = returnVal OrElse (winProps.Q13_BackendQuestions_CasingDistance8FreeNumeric IsNot Nothing AndAlso winProps.Q13_BackendQuestions_CasingDistance8FreeNumeric.CurrentFloatValue <> winProps.QV13_BackendQuestions_CasingDistance8FloatValue)

	Return returnVal
End Function


''' <summary>
''' Snapshot of one window for WindowQuestionFiltering and its helper: scalar window properties,
''' question references resolved on the window first and then on ParentWindow, current backend
''' answers, and the custom-condition cache. The constructor fills everything except the CF_ fields,
''' which the filtering code sets on first use.
''' </summary>
Private Class WindowInfo_WNF
	Public oWindow As AWindow
	''' <summary>
	''' These scalar fields keep their initializers, 0, Custom, None and NoSelection, when oWindow
	''' is Nothing, because InitOtherFields returns early.
	''' </summary>
	Public iSeriesID As Integer

	Public iShape As WindowTypes = WindowTypes.Custom

	Public iPType As ProductTypes = ProductTypes.None

	Public iBasePType As ProductTypes = ProductTypes.None

	Public iPConf As ProductConfigurations = ProductConfigurations.NoSelection

	''' <summary>
	''' Each CFNotSet_ flag starts True, meaning the matching CF_ value has not been computed. The
	''' filtering code clears it after storing the CustomCondition result; until then CF_ holds
	''' False and is read only after the flag check.
	''' </summary>
	Public CFNotSet_IsSashKit As Boolean = True
	Public CF_IsSashKit As Boolean
	Public CFNotSet_IsVinyl As Boolean = True
	Public CF_IsVinyl As Boolean
	Public CFNotSet_IsInteriorDoor As Boolean = True
	Public CF_IsInteriorDoor As Boolean
	Public CFNotSet_IsVistaLuxe As Boolean = True
	Public CF_IsVistaLuxe As Boolean
	Public CFNotSet_IsLiftandSlide As Boolean = True
	Public CF_IsLiftandSlide As Boolean
	Public CFNotSet_IsDoubleHungStudio As Boolean = True
	Public CF_IsDoubleHungStudio As Boolean
	Public CFNotSet_IsOneWide As Boolean = True
	Public CF_IsOneWide As Boolean
	Public CFNotSet_IsSwingingDoorTransom As Boolean = True
	Public CF_IsSwingingDoorTransom As Boolean
	Public CFNotSet_IsSlidingDoorTransom As Boolean = True
	Public CF_IsSlidingDoorTransom As Boolean
	Public CFNotSet_IsMultiSlide As Boolean = True
	Public CF_IsMultiSlide As Boolean
	Public CFNotSet_IsPocketWindow As Boolean = True
	Public CF_IsPocketWindow As Boolean
	Public CFNotSet_IsThreeWide As Boolean = True
	Public CF_IsThreeWide As Boolean
	Public CFNotSet_IsExteriorDoor As Boolean = True
	Public CF_IsExteriorDoor As Boolean
	Public CFNotSet_IsTiltSlideDoor As Boolean = True
	Public CF_IsTiltSlideDoor As Boolean
	Public CFNotSet_IsFoldingDoorOrWindow As Boolean = True
	Public CF_IsFoldingDoorOrWindow As Boolean
	Public CFNotSet_IsTwoWide As Boolean = True
	Public CF_IsTwoWide As Boolean
	Public CFNotSet_IsSlidingDoor As Boolean = True
	Public CF_IsSlidingDoor As Boolean
	Public CFNotSet_IsInteriorCasedOpening As Boolean = True
	Public CF_IsInteriorCasedOpening As Boolean
	Public CFNotSet_IsOtherMilenixItem As Boolean = True
	Public CF_IsOtherMilenixItem As Boolean
	Public CFNotSet_IsOtherMilenixPart As Boolean = True
	Public CF_IsOtherMilenixPart As Boolean
	Public CFNotSet_IsVistaLuxeAL As Boolean = True
	Public CF_IsVistaLuxeAL As Boolean
	Public CFNotSet_IsCasement As Boolean = True
	Public CF_IsCasement As Boolean
	Public CFNotSet_IsAwning As Boolean = True
	Public CF_IsAwning As Boolean
	Public CFNotSet_IsCustomUnit As Boolean = True
	Public CF_IsCustomUnit As Boolean
	Public CFNotSet_IsOtherShape As Boolean = True
	Public CF_IsOtherShape As Boolean
	Public CFNotSet_Is4500Fixed As Boolean = True
	Public CF_Is4500Fixed As Boolean
	''' <summary>
	''' Q fields hold question references and QV fields the backend answer name captured at
	''' construction. A QV field stays Nothing when its question is not found, and only questions
	''' whose answer text is tested have one.
	''' </summary>
	Public Group1_Unit As QuestionGroup
	Public Q2_Unit_UnitType As Question
	Public Q3_Unit_SashMaterial As Question
	Public Q4_Unit_UnitType As Question
	Public QV4_Unit_UnitTypeAnswer As String
	Public Q5_Unit_ConstructionType As Question
	Public Q6_Unit_Operation As Question
	Public Q9_Unit_PanelThickness As Question
	Public Q10_Unit_Hinging As Question
	Public Q11_Unit_AdditionalUnitNotes As Question
	Public QV11_Unit_AdditionalUnitNotesAnswer As String
	Public Q12_Unit_UnitNotes As Question
	Public Q13_Unit_UnitNotesAddon As Question
	Public Q14_Unit_DisplayUnit1 As Question
	Public QV14_Unit_DisplayUnit1Answer As String
	Public Q15_Unit_DisplayUnitAddOn1 As Question
	Public Q16_Unit_ComponentPartType As Question
	Public QV16_Unit_ComponentPartTypeAnswer As String
	Public Q17_Unit_TapeApplied As Question
	Public Q18_Unit_Model As Question
	Public QV18_Unit_ModelAnswer As String
	Public Q25_Unit_SubUnitType As Question
	Public QV25_Unit_SubUnitTypeAnswer As String
	Public Q30_Unit_SashMaterial As Question
	Public QV30_Unit_SashMaterialAnswer As String
	Public Group7_Performance As QuestionGroup
	Public Q8_Performance_Performance As Question
	Public QV8_Performance_PerformanceAnswer As String
	Public Group19_Glass As QuestionGroup
	Public Q20_Glass_Glass As Question
	Public Q23_Glass_GlazingBead As Question
	Public Q24_Glass_Glass As Question
	Public QV24_Glass_GlassAnswer As String
	Public Q28_Glass_GlassType As Question
	Public QV28_Glass_GlassTypeAnswer As String
	Public Q29_Glass_GlassPatternonwhichSurfaceofGlass As Question
	Public Group21_ItemInformation As QuestionGroup
	Public Q22_ItemInformation_NumberofPiecesofGlassRequired As Question
	Public QV22_ItemInformation_NumberofPiecesofGlassRequiredAnswer As String
	Public Group26_PTAC As QuestionGroup
	Public Q27_PTAC_PTACLouver As Question
	Public QV27_PTAC_PTACLouverAnswer As String
	Public Group31_DoorSystem As QuestionGroup
	Public Group32_GeneralSashOrSlabOptions As QuestionGroup
	Public Group33_SpeciesFinishColor As QuestionGroup
	Public Q34_SpeciesFinishColor_GrilleSpecies As Question
	Public Q35_SpeciesFinishColor_ChangeSpecies As Question

	''' <summary>
	''' Copies the scalar window properties used by the series, shape, product-type and
	''' configuration tests, so each is read once per snapshot.
	''' </summary>
	<JitInPKCaching> _
	Private Sub InitOtherFields()
		If oWindow Is Nothing Then Return
		iSeriesID = oWindow.SeriesID
		iShape = oWindow.Shape
		iPType = oWindow.ProductType
		iBasePType = oWindow.BaseProductType
		iPConf = oWindow.ProductConfiguration
	End Sub
	''' <summary>
	''' Initialize Question Group references and Question references for questions in the Unit group from the current window.
	''' </summary>
	''' <remarks>If a question can not be found at the window level, AWindow.ParentWindow is inspected if not Nothing.</remarks>
	<JitInPKCaching> _
	Private Sub InitQuestions1()
		If oWindow Is Nothing Then Return
		Group1_Unit = oWindow.QuestionGroups("Unit")
		If Group1_Unit IsNot Nothing Then
			Q2_Unit_UnitType = Group1_Unit.Questions("Unit Type")
			Q3_Unit_SashMaterial = Group1_Unit.Questions("Sash Material")
			' Q4 looks up the same question name as Q2, and Q30 the same as Q3. The filtering code
			' uses Q2 for hiding Unit Type answers and QV4 for the answer text.
			Q4_Unit_UnitType = Group1_Unit.Questions("Unit Type")
			Q5_Unit_ConstructionType = Group1_Unit.Questions("Construction Type")
			Q6_Unit_Operation = Group1_Unit.Questions("Operation")
			Q9_Unit_PanelThickness = Group1_Unit.Questions("Panel Thickness")
			Q10_Unit_Hinging = Group1_Unit.Questions("Hinging")
			Q11_Unit_AdditionalUnitNotes = Group1_Unit.Questions("Additional Unit Notes")
			Q12_Unit_UnitNotes = Group1_Unit.Questions("Unit Notes")
			Q13_Unit_UnitNotesAddon = Group1_Unit.Questions("Unit Notes Add-on")
			Q14_Unit_DisplayUnit1 = Group1_Unit.Questions("Display Unit1")
			Q15_Unit_DisplayUnitAddOn1 = Group1_Unit.Questions("Display Unit Add-On1")
			Q16_Unit_ComponentPartType = Group1_Unit.Questions("Component Part Type")
			Q17_Unit_TapeApplied = Group1_Unit.Questions("Tape Applied")
			Q18_Unit_Model = Group1_Unit.Questions("Model")
			Q25_Unit_SubUnitType = Group1_Unit.Questions("Sub Unit Type")
			Q30_Unit_SashMaterial = Group1_Unit.Questions("Sash Material")
		End If
		' The parent window is searched only for references still Nothing after the window's own
		' group lookup. The group FindQuestion returns goes into a throwaway local, and the Q
		' field itself receives the question.
		If oWindow.ParentWindow IsNot Nothing Then
			Dim unusedGroup As QuestionGroup = Nothing
			If Q2_Unit_UnitType Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Unit Type", unusedGroup, Q2_Unit_UnitType)
			If Q3_Unit_SashMaterial Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Sash Material", unusedGroup, Q3_Unit_SashMaterial)
			If Q4_Unit_UnitType Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Unit Type", unusedGroup, Q4_Unit_UnitType)
			If Q5_Unit_ConstructionType Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Construction Type", unusedGroup, Q5_Unit_ConstructionType)
			If Q6_Unit_Operation Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Operation", unusedGroup, Q6_Unit_Operation)
			If Q9_Unit_PanelThickness Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Panel Thickness", unusedGroup, Q9_Unit_PanelThickness)
			If Q10_Unit_Hinging Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Hinging", unusedGroup, Q10_Unit_Hinging)
			If Q11_Unit_AdditionalUnitNotes Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Additional Unit Notes", unusedGroup, Q11_Unit_AdditionalUnitNotes)
			If Q12_Unit_UnitNotes Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Unit Notes", unusedGroup, Q12_Unit_UnitNotes)
			If Q13_Unit_UnitNotesAddon Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Unit Notes Add-on", unusedGroup, Q13_Unit_UnitNotesAddon)
			If Q14_Unit_DisplayUnit1 Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Display Unit1", unusedGroup, Q14_Unit_DisplayUnit1)
			If Q15_Unit_DisplayUnitAddOn1 Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Display Unit Add-On1", unusedGroup, Q15_Unit_DisplayUnitAddOn1)
			If Q16_Unit_ComponentPartType Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Component Part Type", unusedGroup, Q16_Unit_ComponentPartType)
			If Q17_Unit_TapeApplied Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Tape Applied", unusedGroup, Q17_Unit_TapeApplied)
			If Q18_Unit_Model Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Model", unusedGroup, Q18_Unit_Model)
			If Q25_Unit_SubUnitType Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Sub Unit Type", unusedGroup, Q25_Unit_SubUnitType)
			If Q30_Unit_SashMaterial Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Sash Material", unusedGroup, Q30_Unit_SashMaterial)
		End If
		' Answers are read after both lookups, so an answer can come from a question found only on
		' the parent window.
		If Q4_Unit_UnitType IsNot Nothing Then QV4_Unit_UnitTypeAnswer = Q4_Unit_UnitType.CurrentAnswerBackendName
		If Q11_Unit_AdditionalUnitNotes IsNot Nothing Then QV11_Unit_AdditionalUnitNotesAnswer = Q11_Unit_AdditionalUnitNotes.CurrentAnswerBackendName
		If Q14_Unit_DisplayUnit1 IsNot Nothing Then QV14_Unit_DisplayUnit1Answer = Q14_Unit_DisplayUnit1.CurrentAnswerBackendName
		If Q16_Unit_ComponentPartType IsNot Nothing Then QV16_Unit_ComponentPartTypeAnswer = Q16_Unit_ComponentPartType.CurrentAnswerBackendName
		If Q18_Unit_Model IsNot Nothing Then QV18_Unit_ModelAnswer = Q18_Unit_Model.CurrentAnswerBackendName
		If Q25_Unit_SubUnitType IsNot Nothing Then QV25_Unit_SubUnitTypeAnswer = Q25_Unit_SubUnitType.CurrentAnswerBackendName
		If Q30_Unit_SashMaterial IsNot Nothing Then QV30_Unit_SashMaterialAnswer = Q30_Unit_SashMaterial.CurrentAnswerBackendName
	End Sub
	''' <summary>
	''' Initialize Question Group references and Question references for questions in the Performance group from the current window.
	''' </summary>
	''' <remarks>If a question can not be found at the window level, AWindow.ParentWindow is inspected if not Nothing.</remarks>
	<JitInPKCaching> _
	Private Sub InitQuestions2()
		If oWindow Is Nothing Then Return
		Group7_Performance = oWindow.QuestionGroups("Performance")
		If Group7_Performance IsNot Nothing Then
			Q8_Performance_Performance = Group7_Performance.Questions("Performance")
		End If
		If oWindow.ParentWindow IsNot Nothing Then
			Dim unusedGroup As QuestionGroup = Nothing
			If Q8_Performance_Performance Is Nothing Then oWindow.ParentWindow.FindQuestion("Performance", "Performance", unusedGroup, Q8_Performance_Performance)
		End If
		If Q8_Performance_Performance IsNot Nothing Then QV8_Performance_PerformanceAnswer = Q8_Performance_Performance.CurrentAnswerBackendName
	End Sub
	''' <summary>
	''' Initialize Question Group references and Question references for questions in the Glass group from the current window.
	''' </summary>
	''' <remarks>If a question can not be found at the window level, AWindow.ParentWindow is inspected if not Nothing.</remarks>
	<JitInPKCaching> _
	Private Sub InitQuestions3()
		If oWindow Is Nothing Then Return
		Group19_Glass = oWindow.QuestionGroups("Glass")
		If Group19_Glass IsNot Nothing Then
			Q20_Glass_Glass = Group19_Glass.Questions("Glass")
			Q23_Glass_GlazingBead = Group19_Glass.Questions("Glazing Bead")
			Q24_Glass_Glass = Group19_Glass.Questions("Glass")
			Q28_Glass_GlassType = Group19_Glass.Questions("Glass Type")
			Q29_Glass_GlassPatternonwhichSurfaceofGlass = Group19_Glass.Questions("Glass Pattern on which Surface of Glass")
		End If
		If oWindow.ParentWindow IsNot Nothing Then
			Dim unusedGroup As QuestionGroup = Nothing
			If Q20_Glass_Glass Is Nothing Then oWindow.ParentWindow.FindQuestion("Glass", "Glass", unusedGroup, Q20_Glass_Glass)
			If Q23_Glass_GlazingBead Is Nothing Then oWindow.ParentWindow.FindQuestion("Glass", "Glazing Bead", unusedGroup, Q23_Glass_GlazingBead)
			If Q24_Glass_Glass Is Nothing Then oWindow.ParentWindow.FindQuestion("Glass", "Glass", unusedGroup, Q24_Glass_Glass)
			If Q28_Glass_GlassType Is Nothing Then oWindow.ParentWindow.FindQuestion("Glass", "Glass Type", unusedGroup, Q28_Glass_GlassType)
			If Q29_Glass_GlassPatternonwhichSurfaceofGlass Is Nothing Then oWindow.ParentWindow.FindQuestion("Glass", "Glass Pattern on which Surface of Glass", unusedGroup, Q29_Glass_GlassPatternonwhichSurfaceofGlass)
		End If
		' Only Q24 and Q28 get answer snapshots. Q20 shares Q24's lookup name and is used only to
		' hide the Single Glazed answer.
		If Q24_Glass_Glass IsNot Nothing Then QV24_Glass_GlassAnswer = Q24_Glass_Glass.CurrentAnswerBackendName
		If Q28_Glass_GlassType IsNot Nothing Then QV28_Glass_GlassTypeAnswer = Q28_Glass_GlassType.CurrentAnswerBackendName
	End Sub
	''' <summary>
	''' Initialize Question Group references and Question references for questions in the Item Information group from the current window.
	''' </summary>
	''' <remarks>If a question can not be found at the window level, AWindow.ParentWindow is inspected if not Nothing.</remarks>
	<JitInPKCaching> _
	Private Sub InitQuestions4()
		If oWindow Is Nothing Then Return
		Group21_ItemInformation = oWindow.QuestionGroups("Item Information")
		If Group21_ItemInformation IsNot Nothing Then
			Q22_ItemInformation_NumberofPiecesofGlassRequired = Group21_ItemInformation.Questions("Number of Pieces of Glass Required")
		End If
		If oWindow.ParentWindow IsNot Nothing Then
			Dim unusedGroup As QuestionGroup = Nothing
			If Q22_ItemInformation_NumberofPiecesofGlassRequired Is Nothing Then oWindow.ParentWindow.FindQuestion("Item Information", "Number of Pieces of Glass Required", unusedGroup, Q22_ItemInformation_NumberofPiecesofGlassRequired)
		End If
		If Q22_ItemInformation_NumberofPiecesofGlassRequired IsNot Nothing Then QV22_ItemInformation_NumberofPiecesofGlassRequiredAnswer = Q22_ItemInformation_NumberofPiecesofGlassRequired.CurrentAnswerBackendName
	End Sub
	''' <summary>
	''' Initialize Question Group references and Question references for questions in the PTAC group from the current window.
	''' </summary>
	''' <remarks>If a question can not be found at the window level, AWindow.ParentWindow is inspected if not Nothing.</remarks>
	<JitInPKCaching> _
	Private Sub InitQuestions5()
		If oWindow Is Nothing Then Return
		Group26_PTAC = oWindow.QuestionGroups("PTAC")
		If Group26_PTAC IsNot Nothing Then
			Q27_PTAC_PTACLouver = Group26_PTAC.Questions("PTAC Louver")
		End If
		If oWindow.ParentWindow IsNot Nothing Then
			Dim unusedGroup As QuestionGroup = Nothing
			If Q27_PTAC_PTACLouver Is Nothing Then oWindow.ParentWindow.FindQuestion("PTAC", "PTAC Louver", unusedGroup, Q27_PTAC_PTACLouver)
		End If
		If Q27_PTAC_PTACLouver IsNot Nothing Then QV27_PTAC_PTACLouverAnswer = Q27_PTAC_PTACLouver.CurrentAnswerBackendName
	End Sub
	''' <summary>
	''' Initialize Question Group references and Question references for questions in the Door System group from the current window.
	''' </summary>
	''' <remarks>If a question can not be found at the window level, AWindow.ParentWindow is inspected if not Nothing.</remarks>
	<JitInPKCaching> _
	Private Sub InitQuestions6()
		' Only the group reference is resolved here, and only on the window itself; it is used for
		' HideAllQuestions, and no questions inside it are looked up.
		If oWindow Is Nothing Then Return
		Group31_DoorSystem = oWindow.QuestionGroups("Door System")
		If Group31_DoorSystem IsNot Nothing Then
		End If
		If oWindow.ParentWindow IsNot Nothing Then
			Dim unusedGroup As QuestionGroup = Nothing
		End If
	End Sub
	''' <summary>
	''' Initialize Question Group references and Question references for questions in the General Sash Or Slab Options group from the current window.
	''' </summary>
	''' <remarks>If a question can not be found at the window level, AWindow.ParentWindow is inspected if not Nothing.</remarks>
	<JitInPKCaching> _
	Private Sub InitQuestions7()
		If oWindow Is Nothing Then Return
		Group32_GeneralSashOrSlabOptions = oWindow.QuestionGroups("General Sash Or Slab Options")
		If Group32_GeneralSashOrSlabOptions IsNot Nothing Then
		End If
		If oWindow.ParentWindow IsNot Nothing Then
			Dim unusedGroup As QuestionGroup = Nothing
		End If
	End Sub
	''' <summary>
	''' Initialize Question Group references and Question references for questions in the Species-Finish-Color group from the current window.
	''' </summary>
	''' <remarks>If a question can not be found at the window level, AWindow.ParentWindow is inspected if not Nothing.</remarks>
	<JitInPKCaching> _
	Private Sub InitQuestions8()
		If oWindow Is Nothing Then Return
		Group33_SpeciesFinishColor = oWindow.QuestionGroups("Species-Finish-Color")
		If Group33_SpeciesFinishColor IsNot Nothing Then
			Q34_SpeciesFinishColor_GrilleSpecies = Group33_SpeciesFinishColor.Questions("Grille Species")
			Q35_SpeciesFinishColor_ChangeSpecies = Group33_SpeciesFinishColor.Questions("Change Species")
		End If
		If oWindow.ParentWindow IsNot Nothing Then
			Dim unusedGroup As QuestionGroup = Nothing
			If Q34_SpeciesFinishColor_GrilleSpecies Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Grille Species", unusedGroup, Q34_SpeciesFinishColor_GrilleSpecies)
			If Q35_SpeciesFinishColor_ChangeSpecies Is Nothing Then oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Change Species", unusedGroup, Q35_SpeciesFinishColor_ChangeSpecies)
		End If
	End Sub

	''' <summary>
	''' Each Init method needs oWindow set first and returns at once when it is Nothing, leaving
	''' every field at its default.
	''' </summary>
	<JitInPKCaching> _
	Public Sub New(ByVal oWindow As AWindow)
		Me.oWindow = oWindow
		InitOtherFields()
		InitQuestions1()
		InitQuestions2()
		InitQuestions3()
		InitQuestions4()
		InitQuestions5()
		InitQuestions6()
		InitQuestions7()
		InitQuestions8()
	End Sub
End Class
''' <summary>
''' Holds only the grille app passed to the constructor; like the other single-field classes that
''' follow, it reads nothing further from it.
''' </summary>
Private Class GrilleAppInfo_WNF
	Public ga As AGrilleApp

	<JitInPKCaching> _
	Public Sub New(ByVal ga As AGrilleApp)
		Me.ga = ga
	End Sub
End Class
Private Class WrapInfo_WNF
	Public oWrap As AVSAWrapping

	<JitInPKCaching> _
	Public Sub New(ByVal oWrap As AVSAWrapping)
		Me.oWrap = oWrap
	End Sub
End Class
Private Class WindowSetInfo_WNF
	Public windowSet As AWindowset

	<JitInPKCaching> _
	Public Sub New(ByVal windowSet As AWindowset)
		Me.windowSet = windowSet
	End Sub
End Class
Private Class WindowInfo_GAF
	Public oWindow As AWindow

	<JitInPKCaching> _
	Public Sub New(ByVal oWindow As AWindow)
		Me.oWindow = oWindow
	End Sub
End Class
Private Class GrilleAppInfo_GAF
	Public ga As AGrilleApp

	<JitInPKCaching> _
	Public Sub New(ByVal ga As AGrilleApp)
		Me.ga = ga
	End Sub
End Class
Private Class WrapInfo_GAF
	Public oWrap As AVSAWrapping

	<JitInPKCaching> _
	Public Sub New(ByVal oWrap As AVSAWrapping)
		Me.oWrap = oWrap
	End Sub
End Class
Private Class WindowSetInfo_GAF
	Public windowSet As AWindowset

	<JitInPKCaching> _
	Public Sub New(ByVal windowSet As AWindowset)
		Me.windowSet = windowSet
	End Sub
End Class
''' <summary>
''' Window snapshot for the grille-pattern rules: shape, the GPI of the grille pattern found on this
''' window or its parent, Panel Style and Model answers, the Frame Short Side dimension value, and
''' the custom-condition cache shared by the caller and its two helpers.
''' </summary>
Private Class WindowInfo_GAPF
	Public oWindow As AWindow

	Public iShape As WindowTypes = WindowTypes.Custom
	''' <summary>
	''' Stays 0 when GetGrillePatternFromThisOrParent returns Nothing, which makes each "GPI differs
	''' from N" rule in the caller fire.
	''' </summary>
	Public iGPI As Integer

	Public CFNotSet_IsGSCustomShape As Boolean = True
	Public CF_IsGSCustomShape As Boolean
	Public CFNotSet_IsAnyForgent As Boolean = True
	Public CF_IsAnyForgent As Boolean
	Public CFNotSet_IsRadiusHead As Boolean = True
	Public CF_IsRadiusHead As Boolean
	Public CFNotSet_IsOtherShape As Boolean = True
	Public CF_IsOtherShape As Boolean
	Public CFNotSet_IsGSGothicNoLegs As Boolean = True
	Public CF_IsGSGothicNoLegs As Boolean
	Public CFNotSet_IsGSGothic As Boolean = True
	Public CF_IsGSGothic As Boolean
	Public CFNotSet_Is4500Fixed As Boolean = True
	Public CF_Is4500Fixed As Boolean
	Public CFNotSet_IsCustomUnit As Boolean = True
	Public CF_IsCustomUnit As Boolean
	Public CFNotSet_IsOneWide As Boolean = True
	Public CF_IsOneWide As Boolean
	Public CFNotSet_IsTwoWide As Boolean = True
	Public CF_IsTwoWide As Boolean
	Public CFNotSet_IsGSEllipticalNoLegs As Boolean = True
	Public CF_IsGSEllipticalNoLegs As Boolean
	Public CFNotSet_IsGSFullCircle As Boolean = True
	Public CF_IsGSFullCircle As Boolean
	Public CFNotSet_IsGSHalfCircle As Boolean = True
	Public CF_IsGSHalfCircle As Boolean
	Public CFNotSet_IsGSHalfCircleNoLegs As Boolean = True
	Public CF_IsGSHalfCircleNoLegs As Boolean
	Public CFNotSet_IsGSOval As Boolean = True
	Public CF_IsGSOval As Boolean
	Public CFNotSet_IsGSQuarterCircle As Boolean = True
	Public CF_IsGSQuarterCircle As Boolean
	Public CFNotSet_IsGSQuarterCircleNoLegs As Boolean = True
	Public CF_IsGSQuarterCircleNoLegs As Boolean
	Public CFNotSet_IsGSQuarterSegmentNoLegs As Boolean = True
	Public CF_IsGSQuarterSegmentNoLegs As Boolean
	Public CFNotSet_IsGSSegmentNoLegs As Boolean = True
	Public CF_IsGSSegmentNoLegs As Boolean
	Public CFNotSet_DoubleMarginalWindowTooCurved As Boolean = True
	Public CF_DoubleMarginalWindowTooCurved As Boolean
	Public Group1_Unit As QuestionGroup
	Public Q2_Unit_PanelStyle As Question
	Public QV2_Unit_PanelStyleAnswer As String
	Public Q4_Unit_Model As Question
	Public QV4_Unit_ModelAnswer As String
	Public D5_FrameShortSideFree As Dimension
	''' <summary>
	''' -1 marks a missing Frame Short Side dimension. Each use tests &gt; 3, so a missing dimension
	''' does not qualify.
	''' </summary>
	Public DV5_FrameShortSideValue As Single = -1

	<JitInPKCaching> _
	Private Sub InitOtherFields()
		If oWindow Is Nothing Then Return
		iShape = oWindow.Shape
		Dim GPA As AGrillePattern = oWindow.GetGrillePatternFromThisOrParent
		If GPA IsNot Nothing Then iGPI = GPA.GPI
	End Sub
	''' <summary>
	''' Initialize Question Group references and Question references for questions in the Unit group from the current window.
	''' </summary>
	''' <remarks>If a question can not be found at the window level, AWindow.ParentWindow is inspected if not Nothing.</remarks>
	<JitInPKCaching> _
	Private Sub InitQuestions1()
		If oWindow Is Nothing Then Return
		Group1_Unit = oWindow.QuestionGroups("Unit")
		If Group1_Unit IsNot Nothing Then
			Q2_Unit_PanelStyle = Group1_Unit.Questions("Panel Style")
			Q4_Unit_Model = Group1_Unit.Questions("Model")
		End If
		If oWindow.ParentWindow IsNot Nothing Then
			Dim unusedGroup As QuestionGroup = Nothing
			If Q2_Unit_PanelStyle Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Panel Style", unusedGroup, Q2_Unit_PanelStyle)
			If Q4_Unit_Model Is Nothing Then oWindow.ParentWindow.FindQuestion("Unit", "Model", unusedGroup, Q4_Unit_Model)
		End If
		If Q2_Unit_PanelStyle IsNot Nothing Then QV2_Unit_PanelStyleAnswer = Q2_Unit_PanelStyle.CurrentAnswerBackendName
		If Q4_Unit_Model IsNot Nothing Then QV4_Unit_ModelAnswer = Q4_Unit_Model.CurrentAnswerBackendName
	End Sub
	''' <summary>
	''' Initialize Dimension fields from the current window.
	''' </summary>
	<JitInPKCaching> _
	Private Sub InitDimensions()
		If oWindow Is Nothing Then Return
		' FindDimension fills D5 when the dimension is found; otherwise D5 stays Nothing and the
		' value keeps -1.
		oWindow.FindDimension("Frame Short Side", D5_FrameShortSideFree)
		If D5_FrameShortSideFree IsNot Nothing Then DV5_FrameShortSideValue = D5_FrameShortSideFree.Value
	End Sub

	<JitInPKCaching> _
	Public Sub New(ByVal oWindow As AWindow)
		Me.oWindow = oWindow
		InitOtherFields()
		InitQuestions1()
		InitDimensions()
	End Sub
End Class
''' <summary>
''' Grille app snapshot: its GAI and the current Bar Size answer, read from the grille app's own
''' questions with no parent fallback. A Nothing grille app leaves iGAI at 0 and the answer at
''' Nothing.
''' </summary>
Private Class GrilleAppInfo_GAPF
	Public ga As AGrilleApp
	Public iGAI As Integer
	Public Q3_ga_BarSize As Question
	Public QV3_ga_BarSizeAnswer As String

	<JitInPKCaching> _
	Private Sub InitOtherFields()
		If ga Is Nothing Then Return
		iGAI = ga.GAI
	End Sub
	<JitInPKCaching> _
	Private Sub InitQuestions1()
		If ga Is Nothing Then Return
		Q3_ga_BarSize = ga.Questions("Bar Size")
		If Q3_ga_BarSize IsNot Nothing Then QV3_ga_BarSizeAnswer = Q3_ga_BarSize.CurrentAnswerBackendName
	End Sub

	<JitInPKCaching> _
	Public Sub New(ByVal ga As AGrilleApp)
		Me.ga = ga
		InitOtherFields()
		InitQuestions1()
	End Sub
End Class
Private Class WrapInfo_GAPF
	Public oWrap As AVSAWrapping

	<JitInPKCaching> _
	Public Sub New(ByVal oWrap As AVSAWrapping)
		Me.oWrap = oWrap
	End Sub
End Class
''' <summary>
''' Holds the windowset series id, left at 0 when the window has no windowset, so the series 27
''' tests fail for such a window.
''' </summary>
Private Class WindowSetInfo_GAPF
	Public windowSet As AWindowset
	Public iWSSeries As Integer

	<JitInPKCaching> _
	Private Sub InitOtherFields()
		If windowSet Is Nothing Then Return
		iWSSeries = windowSet.SeriesID
	End Sub

	<JitInPKCaching> _
	Public Sub New(ByVal windowSet As AWindowset)
		Me.windowSet = windowSet
		InitOtherFields()
	End Sub
End Class
''' <summary>
''' Snapshot for WindowQuestionSetting: the sub-unit name, the two Glass questions and the eight
''' Backend Questions Casing Distance questions, each with its value on entry. The function's return
''' check compares against these entry values after it has written new answers.
''' </summary>
Private Class WindowInfo_WNS
	Public oWindow As AWindow
	Public sSUName As String

	Public Group1_Glass As QuestionGroup
	Public Q2_Glass_RadiusinRectangle As Question
	Public QV2_Glass_RadiusinRectangleAnswer As String
	Public Q4_Glass_DrawSimulatedArch As Question
	Public QV4_Glass_DrawSimulatedArchAnswer As String
	Public Group5_BackendQuestions As QuestionGroup
	Public Q6_BackendQuestions_CasingDistance1FreeNumeric As Question
	''' <summary>
	''' -1 is kept when a Casing Distance question is missing; the return check skips missing
	''' questions, so this default is not compared.
	''' </summary>
	Public QV6_BackendQuestions_CasingDistance1FloatValue As Single = -1
	Public Q7_BackendQuestions_CasingDistance2FreeNumeric As Question
	Public QV7_BackendQuestions_CasingDistance2FloatValue As Single = -1
	Public Q8_BackendQuestions_CasingDistance3FreeNumeric As Question
	Public QV8_BackendQuestions_CasingDistance3FloatValue As Single = -1
	Public Q9_BackendQuestions_CasingDistance4FreeNumeric As Question
	Public QV9_BackendQuestions_CasingDistance4FloatValue As Single = -1
	Public Q10_BackendQuestions_CasingDistance5FreeNumeric As Question
	Public QV10_BackendQuestions_CasingDistance5FloatValue As Single = -1
	Public Q11_BackendQuestions_CasingDistance6FreeNumeric As Question
	Public QV11_BackendQuestions_CasingDistance6FloatValue As Single = -1
	Public Q12_BackendQuestions_CasingDistance7FreeNumeric As Question
	Public QV12_BackendQuestions_CasingDistance7FloatValue As Single = -1
	Public Q13_BackendQuestions_CasingDistance8FreeNumeric As Question
	Public QV13_BackendQuestions_CasingDistance8FloatValue As Single = -1

	<JitInPKCaching> _
	Private Sub InitOtherFields()
		If oWindow Is Nothing Then Return
		sSUName = oWindow.SubUnitName
	End Sub
	''' <summary>
	''' Initialize Question Group references and Question references for questions in the Glass group from the current window.
	''' </summary>
	''' <remarks>If a question can not be found at the window level, AWindow.ParentWindow is inspected if not Nothing.</remarks>
	<JitInPKCaching> _
	Private Sub InitQuestions1()
		If oWindow Is Nothing Then Return
		Group1_Glass = oWindow.QuestionGroups("Glass")
		If Group1_Glass IsNot Nothing Then
			Q2_Glass_RadiusinRectangle = Group1_Glass.Questions("Radius in Rectangle")
			Q4_Glass_DrawSimulatedArch = Group1_Glass.Questions("Draw Simulated Arch")
		End If
		If oWindow.ParentWindow IsNot Nothing Then
			Dim unusedGroup As QuestionGroup = Nothing
			If Q2_Glass_RadiusinRectangle Is Nothing Then oWindow.ParentWindow.FindQuestion("Glass", "Radius in Rectangle", unusedGroup, Q2_Glass_RadiusinRectangle)
			If Q4_Glass_DrawSimulatedArch Is Nothing Then oWindow.ParentWindow.FindQuestion("Glass", "Draw Simulated Arch", unusedGroup, Q4_Glass_DrawSimulatedArch)
		End If
		If Q2_Glass_RadiusinRectangle IsNot Nothing Then QV2_Glass_RadiusinRectangleAnswer = Q2_Glass_RadiusinRectangle.CurrentAnswerBackendName
		If Q4_Glass_DrawSimulatedArch IsNot Nothing Then QV4_Glass_DrawSimulatedArchAnswer = Q4_Glass_DrawSimulatedArch.CurrentAnswerBackendName
	End Sub
	''' <summary>
	''' Initialize Question Group references and Question references for questions in the Backend Questions group from the current window.
	''' </summary>
	''' <remarks>If a question can not be found at the window level, AWindow.ParentWindow is inspected if not Nothing.</remarks>
	<JitInPKCaching> _
	Private Sub InitQuestions2()
		If oWindow Is Nothing Then Return
		Group5_BackendQuestions = oWindow.QuestionGroups("Backend Questions")
		If Group5_BackendQuestions IsNot Nothing Then
			Q6_BackendQuestions_CasingDistance1FreeNumeric = Group5_BackendQuestions.Questions("Casing Distance 1")
			Q7_BackendQuestions_CasingDistance2FreeNumeric = Group5_BackendQuestions.Questions("Casing Distance 2")
			Q8_BackendQuestions_CasingDistance3FreeNumeric = Group5_BackendQuestions.Questions("Casing Distance 3")
			Q9_BackendQuestions_CasingDistance4FreeNumeric = Group5_BackendQuestions.Questions("Casing Distance 4")
			Q10_BackendQuestions_CasingDistance5FreeNumeric = Group5_BackendQuestions.Questions("Casing Distance 5")
			Q11_BackendQuestions_CasingDistance6FreeNumeric = Group5_BackendQuestions.Questions("Casing Distance 6")
			Q12_BackendQuestions_CasingDistance7FreeNumeric = Group5_BackendQuestions.Questions("Casing Distance 7")
			Q13_BackendQuestions_CasingDistance8FreeNumeric = Group5_BackendQuestions.Questions("Casing Distance 8")
		End If
		If oWindow.ParentWindow IsNot Nothing Then
			Dim unusedGroup As QuestionGroup = Nothing
			If Q6_BackendQuestions_CasingDistance1FreeNumeric Is Nothing Then oWindow.ParentWindow.FindQuestion("Backend Questions", "Casing Distance 1", unusedGroup, Q6_BackendQuestions_CasingDistance1FreeNumeric)
			If Q7_BackendQuestions_CasingDistance2FreeNumeric Is Nothing Then oWindow.ParentWindow.FindQuestion("Backend Questions", "Casing Distance 2", unusedGroup, Q7_BackendQuestions_CasingDistance2FreeNumeric)
			If Q8_BackendQuestions_CasingDistance3FreeNumeric Is Nothing Then oWindow.ParentWindow.FindQuestion("Backend Questions", "Casing Distance 3", unusedGroup, Q8_BackendQuestions_CasingDistance3FreeNumeric)
			If Q9_BackendQuestions_CasingDistance4FreeNumeric Is Nothing Then oWindow.ParentWindow.FindQuestion("Backend Questions", "Casing Distance 4", unusedGroup, Q9_BackendQuestions_CasingDistance4FreeNumeric)
			If Q10_BackendQuestions_CasingDistance5FreeNumeric Is Nothing Then oWindow.ParentWindow.FindQuestion("Backend Questions", "Casing Distance 5", unusedGroup, Q10_BackendQuestions_CasingDistance5FreeNumeric)
			If Q11_BackendQuestions_CasingDistance6FreeNumeric Is Nothing Then oWindow.ParentWindow.FindQuestion("Backend Questions", "Casing Distance 6", unusedGroup, Q11_BackendQuestions_CasingDistance6FreeNumeric)
			If Q12_BackendQuestions_CasingDistance7FreeNumeric Is Nothing Then oWindow.ParentWindow.FindQuestion("Backend Questions", "Casing Distance 7", unusedGroup, Q12_BackendQuestions_CasingDistance7FreeNumeric)
			If Q13_BackendQuestions_CasingDistance8FreeNumeric Is Nothing Then oWindow.ParentWindow.FindQuestion("Backend Questions", "Casing Distance 8", unusedGroup, Q13_BackendQuestions_CasingDistance8FreeNumeric)
		End If
		' CurrentFloatValue is read here, before WindowQuestionSetting writes anything, which lets
		' its return check detect the writes.
		If Q6_BackendQuestions_CasingDistance1FreeNumeric IsNot Nothing Then QV6_BackendQuestions_CasingDistance1FloatValue = Q6_BackendQuestions_CasingDistance1FreeNumeric.CurrentFloatValue
		If Q7_BackendQuestions_CasingDistance2FreeNumeric IsNot Nothing Then QV7_BackendQuestions_CasingDistance2FloatValue = Q7_BackendQuestions_CasingDistance2FreeNumeric.CurrentFloatValue
		If Q8_BackendQuestions_CasingDistance3FreeNumeric IsNot Nothing Then QV8_BackendQuestions_CasingDistance3FloatValue = Q8_BackendQuestions_CasingDistance3FreeNumeric.CurrentFloatValue
		If Q9_BackendQuestions_CasingDistance4FreeNumeric IsNot Nothing Then QV9_BackendQuestions_CasingDistance4FloatValue = Q9_BackendQuestions_CasingDistance4FreeNumeric.CurrentFloatValue
		If Q10_BackendQuestions_CasingDistance5FreeNumeric IsNot Nothing Then QV10_BackendQuestions_CasingDistance5FloatValue = Q10_BackendQuestions_CasingDistance5FreeNumeric.CurrentFloatValue
		If Q11_BackendQuestions_CasingDistance6FreeNumeric IsNot Nothing Then QV11_BackendQuestions_CasingDistance6FloatValue = Q11_BackendQuestions_CasingDistance6FreeNumeric.CurrentFloatValue
		If Q12_BackendQuestions_CasingDistance7FreeNumeric IsNot Nothing Then QV12_BackendQuestions_CasingDistance7FloatValue = Q12_BackendQuestions_CasingDistance7FreeNumeric.CurrentFloatValue
		If Q13_BackendQuestions_CasingDistance8FreeNumeric IsNot Nothing Then QV13_BackendQuestions_CasingDistance8FloatValue = Q13_BackendQuestions_CasingDistance8FreeNumeric.CurrentFloatValue
	End Sub

	<JitInPKCaching> _
	Public Sub New(ByVal oWindow As AWindow)
		Me.oWindow = oWindow
		InitOtherFields()
		InitQuestions1()
		InitQuestions2()
	End Sub
End Class
Private Class GrilleAppInfo_WNS
	Public ga As AGrilleApp

	<JitInPKCaching> _
	Public Sub New(ByVal ga As AGrilleApp)
		Me.ga = ga
	End Sub
End Class
Private Class WrapInfo_WNS
	Public oWrap As AVSAWrapping

	<JitInPKCaching> _
	Public Sub New(ByVal oWrap As AVSAWrapping)
		Me.oWrap = oWrap
	End Sub
End Class
''' <summary>
''' Reads the windowset's Radius in Rectangle layout question. With no windowset or no such question
''' the answer stays Nothing, which does not equal "Yes", so the window keeps the "No" default.
''' </summary>
Private Class WindowSetInfo_WNS
	Public windowSet As AWindowset
	Public Q3_windowSet_RadiusinRectangle As Question
	Public QV3_windowSet_RadiusinRectangleAnswer As String

	<JitInPKCaching> _
	Private Sub InitQuestions1()
		If windowSet Is Nothing Then Return
		Q3_windowSet_RadiusinRectangle = windowSet.LayoutQuestions("Radius in Rectangle")
		If Q3_windowSet_RadiusinRectangle IsNot Nothing Then QV3_windowSet_RadiusinRectangleAnswer = Q3_windowSet_RadiusinRectangle.CurrentAnswerBackendName
	End Sub

	<JitInPKCaching> _
	Public Sub New(ByVal windowSet As AWindowset)
		Me.windowSet = windowSet
		InitQuestions1()
	End Sub
End Class

End Class
