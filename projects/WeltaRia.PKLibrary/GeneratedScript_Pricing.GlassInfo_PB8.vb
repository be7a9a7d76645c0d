' These nested classes take a snapshot of one window's pricing questions and answers, and of one
' dimension answer, when an object is constructed. Each constructor stores the window and then
' runs a fixed sequence of Init routines. Each routine reads a question group by name from the
' window and takes named questions from it. Any question still missing is then searched for on the
' parent window. Finally the routine copies each found question's CurrentAnswerBackendName into a
' string field. WindowSetInfo_PB8 only keeps the window set it was given.
Imports System.Windows.Forms
Imports ZALDETIA.Data
Imports WeltaRia
Imports ZALDETIA.Language


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

Partial Private Class GlassInfo_PB8 'holds information about the window's and unit's various Questions and Dimensions and their respective responses

	'***** Blocks *****
	Public CFNotSet_IsSubUnitIncludedGrille As Boolean = True
	''' <summary>
	''' Each CFNotSet_ flag starts as True, and none of the Init routines in this class read or
	''' change it.
	''' </summary>
	Public CFNotSet_IsComponentPartsPDLKit As Boolean = True
	Public CFNotSet_IsFieldService As Boolean = True
	Public CFNotSet_IsSubUnitIncludedComponentParts As Boolean = True
	Public CFNotSet_IsCornerSection As Boolean = True
	Public CFNotSet_IsExteriorDoor As Boolean = True
	Public CFNotSet_IsSubUnitIncludedSash As Boolean = True
	Public CFNotSet_IsComponentParts As Boolean = True
	Public CFNotSet_IsVinyl As Boolean = True
	Public CFNotSet_RunNewGlass As Boolean = True
	Public CFNotSet_IsComponentPartKit As Boolean = True
	Public CFNotSet_IsLooseGlass As Boolean = True
	Public CFNotSet_IsLooseGrille As Boolean = True
	Public CFNotSet_IsLooseScreen As Boolean = True
	Public CFNotSet_IsSpringScreenConversionKit As Boolean = True
	Public CFNotSet_IsSlidingDoorTransom As Boolean = True
	Public CFNotSet_IsSlidingDoor As Boolean = True
	Public CFNotSet_TurnedOff As Boolean = True
	Public CFNotSet_IsVistaLuxe As Boolean = True
	Public CFNotSet_IsSubUnitIncludedGlass As Boolean = True
	Public CFNotSet_IsCGIMyQ As Boolean = True
	Public CFNotSet_IsCompleteUnit As Boolean = True
	Public CFNotSet_IsLooseSash As Boolean = True
	Public CFNotSet_IsLooseCombination As Boolean = True
	Public CFNotSet_IsNewKDoorPanels As Boolean = True
	Public CFNotSet_IsStandAloneComponentPartsGlass As Boolean = True
	Public CFNotSet_UnitNotAvailableWithGlass As Boolean = True
	Public CFNotSet_InsulatedGlassUnit As Boolean = True
	Public CFNotSet_IsTripleGlazed As Boolean = True
	Public CFNotSet_IsLooseFrame As Boolean = True
	Public CFNotSet_IsVivante As Boolean = True
	Public CFNotSet_IsForgent As Boolean = True
	Public CFNotSet_Is4500 As Boolean = True
	Public CFNotSet_IsFSCSlidingDoor As Boolean = True
	Public CFNotSet_IsFSCSlidingDoorTransom As Boolean = True

	'***** Questions *****

	'***** Dimension *****

	<JitInPKCaching>
	Private Sub InitQuestions3()
		' With no window, every lookup is skipped, so the question and answer fields keep whatever
		' values they already held.
		If oWindow Is Nothing Then
			Return
		End If
		' The Nothing check on the group means a window without a Glass group goes straight to the
		' parent-window fallback instead of failing.
		Group81_Glass = oWindow.QuestionGroups("Glass")
		If Group81_Glass IsNot Nothing Then
			Q82_Glass_GlazingBead = Group81_Glass.Questions("Glazing Bead")
			Q194_Glass_HighAltitude = Group81_Glass.Questions("High Altitude")
			Q195_Glass_LaminateColorGlassTint = Group81_Glass.Questions("Laminate Color / Glass Tint")
			Q196_Glass_GlassSpacer = Group81_Glass.Questions("Glass Spacer")
			Q277_Glass_Glass = Group81_Glass.Questions("Glass")
		End If
		' Only questions that are still Nothing are searched on the parent, so a question on the
		' window itself always takes priority over the parent's. foundGroup is a shared output
		' slot that nothing reads afterwards.
		If oWindow.ParentWindow IsNot Nothing Then
			Dim foundGroup As QuestionGroup = Nothing
			If Q82_Glass_GlazingBead Is Nothing Then
				' The question field is passed to FindQuestion so the search can fill it in. If
				' the parent has no match, the field stays Nothing and its answer string below is
				' left unset.
				oWindow.ParentWindow.FindQuestion("Glass", "Glazing Bead", foundGroup, Q82_Glass_GlazingBead)
			End If
			If Q194_Glass_HighAltitude Is Nothing Then
				oWindow.ParentWindow.FindQuestion("Glass", "High Altitude", foundGroup, Q194_Glass_HighAltitude)
			End If
			If Q195_Glass_LaminateColorGlassTint Is Nothing Then
				oWindow.ParentWindow.FindQuestion("Glass", "Laminate Color / Glass Tint", foundGroup, Q195_Glass_LaminateColorGlassTint)
			End If
			If Q196_Glass_GlassSpacer Is Nothing Then
				oWindow.ParentWindow.FindQuestion("Glass", "Glass Spacer", foundGroup, Q196_Glass_GlassSpacer)
			End If
			If Q277_Glass_Glass Is Nothing Then
				oWindow.ParentWindow.FindQuestion("Glass", "Glass", foundGroup, Q277_Glass_Glass)
			End If
		End If
		' Answers are read only after both lookups have run, so an answer may belong to the
		' parent's question. For example, if the window's Glass group has "Glazing Bead" but no
		' "Glass", QV82 comes from the window and QV277 from the parent. These are one-time
		' copies, so later answer changes are not seen.
		If Q82_Glass_GlazingBead IsNot Nothing Then
			QV82_Glass_GlazingBeadAnswer = Q82_Glass_GlazingBead.CurrentAnswerBackendName
		End If
		If Q194_Glass_HighAltitude IsNot Nothing Then
			QV194_Glass_HighAltitudeAnswer = Q194_Glass_HighAltitude.CurrentAnswerBackendName
		End If
		If Q195_Glass_LaminateColorGlassTint IsNot Nothing Then
			QV195_Glass_LaminateColorGlassTintAnswer = Q195_Glass_LaminateColorGlassTint.CurrentAnswerBackendName
		End If
		If Q196_Glass_GlassSpacer IsNot Nothing Then
			QV196_Glass_GlassSpacerAnswer = Q196_Glass_GlassSpacer.CurrentAnswerBackendName
		End If
		If Q277_Glass_Glass IsNot Nothing Then
			QV277_Glass_GlassAnswer = Q277_Glass_Glass.CurrentAnswerBackendName
		End If
	End Sub

	<JitInPKCaching>
	Private Sub InitQuestions4()
		If oWindow Is Nothing Then
			Return
		End If
		' This follows the same window-then-parent pattern as the Glass routine, but for the
		' single Performance question.
		Group90_Performance = oWindow.QuestionGroups("Performance")
		If Group90_Performance IsNot Nothing Then
			Q91_Performance_Performance = Group90_Performance.Questions("Performance")
		End If
		If oWindow.ParentWindow IsNot Nothing Then
			Dim foundGroup As QuestionGroup = Nothing
			If Q91_Performance_Performance Is Nothing Then
				oWindow.ParentWindow.FindQuestion("Performance", "Performance", foundGroup, Q91_Performance_Performance)
			End If
		End If
		If Q91_Performance_Performance IsNot Nothing Then
			QV91_Performance_PerformanceAnswer = Q91_Performance_Performance.CurrentAnswerBackendName
		End If
	End Sub

	<JitInPKCaching>
	Private Sub InitQuestions5()
		If oWindow Is Nothing Then
			Return
		End If
		' Group and question names are looked up by exact text, so the hyphen in
		' "Hardware-Accessories" must match the window's group name.
		Group130_HardwareAccessories = oWindow.QuestionGroups("Hardware-Accessories")
		If Group130_HardwareAccessories IsNot Nothing Then
			Q131_HardwareAccessories_CrankCoverandHandle = Group130_HardwareAccessories.Questions("Crank Cover and Handle")
			Q132_HardwareAccessories_HardwareColor = Group130_HardwareAccessories.Questions("Hardware Color")
		End If
		If oWindow.ParentWindow IsNot Nothing Then
			Dim foundGroup As QuestionGroup = Nothing
			If Q131_HardwareAccessories_CrankCoverandHandle Is Nothing Then
				oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Crank Cover and Handle", foundGroup, Q131_HardwareAccessories_CrankCoverandHandle)
			End If
			If Q132_HardwareAccessories_HardwareColor Is Nothing Then
				oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Hardware Color", foundGroup, Q132_HardwareAccessories_HardwareColor)
			End If
		End If
		If Q131_HardwareAccessories_CrankCoverandHandle IsNot Nothing Then
			QV131_HardwareAccessories_CrankCoverandHandleAnswer = Q131_HardwareAccessories_CrankCoverandHandle.CurrentAnswerBackendName
		End If
		If Q132_HardwareAccessories_HardwareColor IsNot Nothing Then
			QV132_HardwareAccessories_HardwareColorAnswer = Q132_HardwareAccessories_HardwareColor.CurrentAnswerBackendName
		End If
	End Sub

	<JitInPKCaching>
	Private Sub InitDimensions()
		If oWindow Is Nothing Then
			Return
		End If
		' Unlike the questions, the dimension is looked up only on the window, with no parent
		' fallback. If it is not found, DV190 is left untouched.
		oWindow.FindDimension("Modify Stiles and Rails", D190_ModifyStilesandRails)
		If D190_ModifyStilesandRails IsNot Nothing Then
			DV190_ModifyStilesandRailsAnswer = D190_ModifyStilesandRails.CurrentAnswerBackendName
		End If
	End Sub

	<JitInPKCaching>
	Public Sub New(oWindow As AWindow)
		' oWindow must be assigned before any Init call, because each routine returns immediately
		' when it is Nothing.
		Me.oWindow = oWindow
		' The Init routines run in a fixed order, and each one fills its own set of group,
		' question and answer fields.
		InitOtherFields()
		InitQuestions1()
		InitQuestions2()
		InitQuestions3()
		InitQuestions4()
		InitQuestions5()
		InitDimensions()
	End Sub

End Class

Private Class WoodPanelInfo_PB8 'holds information about the window's and unit's custom QV  properties for wood fixed panel related code

    ''' <summary>
    ''' This is the window whose questions are read. The constructor sets it before the lookups run.
    ''' </summary>
    Public oWindow As AWindow
	'***** Blocks *****
	Public CFNotSet_IsSubUnitIncludedSash As Boolean = True
	''' <summary>
	''' This defaults to False, alongside its CFNotSet_ partner, which defaults to True. Neither is
	''' set by the code in this class.
	''' </summary>
	Public CF_IsSubUnitIncludedSash As Boolean
    
	'***** Questions *****
	Public Group84_Unit As QuestionGroup
	Public Q85_Unit_FixedPanelGlazingBead As Question
	''' <summary>
	''' This holds the backend answer name, or Nothing if the question was found neither on the
	''' window nor on its parent.
	''' </summary>
	Public QV85_Unit_FixedPanelGlazingBeadAnswer As String
	Public Q88_Unit_PricingLookup As Question
	Public QV88_Unit_PricingLookupAnswer As String
	Public Group86_Glass As QuestionGroup
	Public Q87_Glass_GlazingBead As Question
	Public QV87_Glass_GlazingBeadAnswer As String

	<JitInPKCaching>
	Private Sub InitQuestions1()
		If oWindow Is Nothing Then
			Return
		End If
		' The Unit group supplies the fixed-panel glazing bead and pricing lookup questions. Any
		' that are missing are then searched for under "Unit" on the parent.
		Group84_Unit = oWindow.QuestionGroups("Unit")
		If Group84_Unit IsNot Nothing Then
			Q85_Unit_FixedPanelGlazingBead = Group84_Unit.Questions("Fixed Panel Glazing Bead")
			Q88_Unit_PricingLookup = Group84_Unit.Questions("Pricing Lookup")
		End If
		If oWindow.ParentWindow IsNot Nothing Then
			Dim foundGroup As QuestionGroup = Nothing
			If Q85_Unit_FixedPanelGlazingBead Is Nothing Then
				oWindow.ParentWindow.FindQuestion("Unit", "Fixed Panel Glazing Bead", foundGroup, Q85_Unit_FixedPanelGlazingBead)
			End If
			If Q88_Unit_PricingLookup Is Nothing Then
				oWindow.ParentWindow.FindQuestion("Unit", "Pricing Lookup", foundGroup, Q88_Unit_PricingLookup)
			End If
		End If
		If Q85_Unit_FixedPanelGlazingBead IsNot Nothing Then
			QV85_Unit_FixedPanelGlazingBeadAnswer = Q85_Unit_FixedPanelGlazingBead.CurrentAnswerBackendName
		End If
		If Q88_Unit_PricingLookup IsNot Nothing Then
			QV88_Unit_PricingLookupAnswer = Q88_Unit_PricingLookup.CurrentAnswerBackendName
		End If
	End Sub

	<JitInPKCaching>
	Private Sub InitQuestions2()
		If oWindow Is Nothing Then
			Return
		End If
		' The Glass group's "Glazing Bead" is kept separately from the Unit group's "Fixed Panel
		' Glazing Bead". A window without a Glass group can still get Q87 from its parent.
		Group86_Glass = oWindow.QuestionGroups("Glass")
		If Group86_Glass IsNot Nothing Then
			Q87_Glass_GlazingBead = Group86_Glass.Questions("Glazing Bead")
		End If
		If oWindow.ParentWindow IsNot Nothing Then
			Dim foundGroup As QuestionGroup = Nothing
			If Q87_Glass_GlazingBead Is Nothing Then
				oWindow.ParentWindow.FindQuestion("Glass", "Glazing Bead", foundGroup, Q87_Glass_GlazingBead)
			End If
		End If
		If Q87_Glass_GlazingBead IsNot Nothing Then
			QV87_Glass_GlazingBeadAnswer = Q87_Glass_GlazingBead.CurrentAnswerBackendName
		End If
	End Sub

	<JitInPKCaching>
	Public Sub New(oWindow As AWindow)
		Me.oWindow = oWindow
		' The two Init routines fill separate fields and do not depend on each other, but both
		' need oWindow set first.
		InitQuestions1()
		InitQuestions2()
	End Sub

End Class

''' <summary>
''' This only wraps the window set. No questions or answers are read from it.
''' </summary>
Private Class WindowSetInfo_PB8
	Public windowSet As AWindowset

	<JitInPKCaching>
	Public Sub New(windowSet As AWindowset)
		' The constructor stores the given window set as is and does no lookups.
		Me.windowSet = windowSet
	End Sub
End Class

End Class
