' Computes a per-unit labor cost figure for a bill of materials assembly, read entirely from the
' first window in the shared VSACommon. Only an assembly named "Unit" on a vinyl window gets a
' nonzero result. A base rate is picked from an ordered If/ElseIf table keyed on series, product
' type and shape predicates. Option-driven adders from the window's question answers are then
' summed onto that base.
Imports WeltaRia
Imports TormeVex

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
	Inherits VSAPKLibrary

#Region " PK Routing functions "

#Region "Labor"

	''' <summary>
	''' Returns the labor value as a Single; any assembly other than "Unit", or a non-vinyl window,
	''' falls straight through and returns 0. Example: a Latitude awning with Sash Limiter and Nite
	''' Latch answered Yes gives 1.08 + 0.04 + 0.07 = 1.19.
	''' </summary>
	Private Function AddLaborAssemblyInstructions(ByVal Common As VSACommon, ByVal oAssembly As MultilevelBom) As Single
		'LABOR

		Dim sAssembly As String = oAssembly.Name

#Region "boolean section"
		' Every flag here is taken from Windows(0) only, so a Common with several windows is
		' costed by its first one.
		Dim IsVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(Common.Windows(0))

		Dim IsAwning As Boolean = CSSharedFunctions.CC_IsAwning(Common.Windows(0))
		Dim IsCasement As Boolean = CSSharedFunctions.CC_IsCasement(Common.Windows(0))
		Dim IsCasementAwningPicture As Boolean = CSSharedFunctions.CC_IsCasementAwningPicture(Common.Windows(0))
		Dim IsCasementAwningTransom As Boolean = CSSharedFunctions.CC_IsCasementAwningTransom(Common.Windows(0))
		Dim IsCasementBay As Boolean = CSSharedFunctions.CC_IsCasementBay(Common.Windows(0))
		Dim IsCasementBow As Boolean = CSSharedFunctions.CC_IsCasementBow(Common.Windows(0))

		Dim IsDoubleHung As Boolean = CSSharedFunctions.CC_IsDoubleHung(Common.Windows(0))
		Dim IsDoubleHungStudio As Boolean = CSSharedFunctions.CC_IsDoubleHungStudio(Common.Windows(0))
		Dim IsDoubleHungTransom As Boolean = CSSharedFunctions.CC_IsDoubleHungTransom(Common.Windows(0))
		Dim IsDoubleHungBay As Boolean = CSSharedFunctions.CC_IsDoubleHungBay(Common.Windows(0))

		Dim IsSingleHung As Boolean = CSSharedFunctions.CC_IsSingleHung(Common.Windows(0))
		Dim IsSingleHungStudio As Boolean = CSSharedFunctions.CC_IsSingleHungStudio(Common.Windows(0))
		Dim IsSingleHungTransom As Boolean = CSSharedFunctions.CC_IsSingleHungTransom(Common.Windows(0))

		Dim IsSingleSlider As Boolean = CSSharedFunctions.CC_IsSingleSlider(Common.Windows(0))
		Dim IsDoubleSlider As Boolean = CSSharedFunctions.CC_IsDoubleSlider(Common.Windows(0))
		Dim IsTripleSlider As Boolean = CSSharedFunctions.CC_IsTripleSlider(Common.Windows(0))
		Dim IsPictureSlider As Boolean = CSSharedFunctions.CC_IsPictureSlider(Common.Windows(0))

		Dim IsRectangle As Boolean = CSSharedFunctions.CC_IsRectangle(Common.Windows(0))
		Dim IsPocketWindow As Boolean = CSSharedFunctions.CC_IsPocketWindow(Common.Windows(0))
		Dim IsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(Common.Windows(0))

		Dim IsSlidingDoorTransom As Boolean = CSSharedFunctions.CC_IsSlidingDoorTransom(Common.Windows(0))
		Dim IsBasement As Boolean = CSSharedFunctions.CC_IsBasement(Common.Windows(0))
		' KVW is used twice below: it picks the 1.42 triple-slider base and also adds a flat 0.5
		' for any Latitude unit.
		Dim KVW As Boolean = CSSharedFunctions.CC_KVWPocketReplacement(Common.Windows(0))

		Dim IsRadiusHead As Boolean = CSSharedFunctions.CC_IsRadiusHead(Common.Windows(0))
		Dim IsGeometric As Boolean = CSSharedFunctions.CC_IsGeometric(Common.Windows(0))
#End Region

		'determine the answers and flip them only once otherwise subtraction may result

		Dim SashLimiter As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Hardware-Accessories", "Sash Limiter", True, "")
		' Each answer is read once into a local so the additions below are applied a single time
		' per call.
		Dim NightLatchorFallProtection As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Hardware-Accessories", "Nite Latch/Fall Protection", True, "")
		Dim LockPushable As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Hardware-Accessories", "Top Sash Handle", True, "")
		Dim PassThru As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Hardware-Accessories", "Pass Thru Option", True, "")


		Dim BalanceCover As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Balance Cover", True, "")

		Dim NonCAPLam As Boolean = False


		Dim NonCapLamiante As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Interior Finish", True, "")

		Dim HorizontalConnection As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Horzizontal Mull", "Connection", True, "")
		Dim VerticalConnection As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Vertical Mull", "Connection", True, "")
		Dim HorizontalType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Horzizontal Mull", "Type", True, "")
		Dim VerticalType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Vertical Mull", "Type", True, "")

		'This filters out Nail Flange and simulated products series
		Dim Series As String = Common.Windows(0).SeriesName.ToString
		' ProductType is compared as text in the table, while other branches use the shared
		' predicates, so both must agree for a branch to match.
		Dim ProductType As String = Common.Windows(0).ProductType.ToString

		' Starting at zero means an unmatched series or product keeps only the adders, if any
		' apply.
		Dim ThisOperationLaborCost As Single = 0.0F


		' All pricing is nested under this test; nothing is added for other assemblies.
		If sAssembly = "Unit" And IsVinyl Then


			' The ElseIf chain stops at the first true branch, so branch order decides overlapping
			' cases and reordering changes prices.
			If Series = "Latitude Series" And IsAwning Then
				ThisOperationLaborCost = 1.08
			ElseIf Series = "Latitude Series" And ProductType = "Casement" And IsRectangle Then
				ThisOperationLaborCost = 1.0
			ElseIf Series = "Latitude Series" And ProductType = "DoubleHung" And Not (IsPocketWindow) Then
				ThisOperationLaborCost = 0.8
			ElseIf Series = "Latitude Series" And IsSingleHung And IsRectangle Then
				ThisOperationLaborCost = 0.59
			ElseIf Series = "Latitude Series" And (IsCasementAwningPicture Or IsCasementAwningTransom Or IsDoubleHungStudio Or IsDoubleHungTransom Or IsSingleHungStudio Or IsSingleHungTransom) Then
				ThisOperationLaborCost = 0.33
			ElseIf Series = "Latitude Series" And IsSingleSlider Then
				ThisOperationLaborCost = 0.5
			ElseIf Series = "Latitude Series" And IsDoubleSlider And Not (IsPocketWindow) Then
				ThisOperationLaborCost = 0.8
			ElseIf Series = "Latitude Series" And IsTripleSlider And KVW Then
				ThisOperationLaborCost = 1.42
			ElseIf Series = "Latitude Series" And IsTripleSlider Then
				ThisOperationLaborCost = 1.25
			ElseIf Series = "Latitude Series" And IsPictureSlider Then
				ThisOperationLaborCost = 1.0
			ElseIf Series = "Latitude Series" And (ProductType = "DoubleHung" Or (IsDoubleSlider)) And IsPocketWindow Then
				ThisOperationLaborCost = 0.96
			ElseIf Series = "Latitude Series" And IsSingleHung And Not (IsRectangle) Then
				ThisOperationLaborCost = 3.09
			ElseIf Series = "Latitude Series" And ProductType = "Casement" And Not (IsRectangle) Then
				ThisOperationLaborCost = 2.5
			ElseIf Series = "Latitude Series" And IsSlidingDoor And ProductType = "SingleSlidingDoor" Then
				ThisOperationLaborCost = 1.3
			ElseIf Series = "Latitude Series" And IsSlidingDoor And ProductType = "DoubleSlidingDoor" Then
				ThisOperationLaborCost = 1.8
			ElseIf Series = "Latitude Series" And IsSlidingDoor And ProductType = "QuadSlidingDoor" Then
				ThisOperationLaborCost = 3.6
			ElseIf Series = "Latitude Series" And IsSlidingDoorTransom Then
				ThisOperationLaborCost = 0.83
			ElseIf Series = "Windquest Series" And IsAwning Then
				ThisOperationLaborCost = 1.66
			ElseIf Series = "Windquest Series" And ProductType = "Casement" Then
				ThisOperationLaborCost = 1.5
			ElseIf Series = "Windquest Series" And ProductType = "DoubleHung" Then
				ThisOperationLaborCost = 1.47
			ElseIf Series = "Windquest Series" And (IsSingleHung) Then
				ThisOperationLaborCost = 1.53
			ElseIf Series = "Windquest Series" And (IsCasementAwningPicture Or IsCasementAwningTransom) Then
				ThisOperationLaborCost = 0.6
			ElseIf Series = "Windquest Series" And ProductType = "SingleSlider" Then
				ThisOperationLaborCost = 1.7
			ElseIf Series = "Latitude Series" And IsBasement And IsRectangle Then
				ThisOperationLaborCost = 0.75
			End If

			' The adders run after the base is chosen and apply even when no base branch matched.
			If Series = "Latitude Series" And KVW Then ThisOperationLaborCost = ThisOperationLaborCost + 0.5	' add if option is true
			' Sash Limiter matches any answer containing "Yes", whereas the other options need an
			' exact "Yes".
			If SashLimiter.Contains("Yes") Then ThisOperationLaborCost = ThisOperationLaborCost + 0.04 'sum of all adds done at end
			If NightLatchorFallProtection = "Yes" Then ThisOperationLaborCost = ThisOperationLaborCost + 0.07 ' for all series by one
			If Series = "Latitude Series" And (LockPushable = "Yes") Then ThisOperationLaborCost = ThisOperationLaborCost + 0.04  ' for Latitude only on any yes option
			If Series = "Latitude Series" And PassThru = "Yes" Then ThisOperationLaborCost = ThisOperationLaborCost + 0.08  ' for Latitude only

			' Both of these Balance Cover answers add the same 0.05.
			If BalanceCover = "Yes" Or BalanceCover = "Balance Cover with Rail Filler" Then ThisOperationLaborCost = ThisOperationLaborCost + 0.05
			If NonCAPLam Then ThisOperationLaborCost = ThisOperationLaborCost + 0.05

			' An Interior Finish of exactly "Interior Laminate" adds 0.42, the largest single
			' adder.
			If NonCapLamiante = "Interior Laminate" Then
				ThisOperationLaborCost = ThisOperationLaborCost + 0.42
			End If

		End If

		' The Single result carries float rounding from the summed adders, e.g. 1.08 + 0.04 may
		' not be exactly 1.12.
		Return ThisOperationLaborCost

	End Function

#End Region

#End Region

End Class
