' For every unit position up to iWindowCount, decides which of three price mods apply to that unit
' and sets them on its PriceModContainer from m_lUnitPriceMods, logging each applied value with
' AddPricingHistory. Each rule is one AND-chain, or several OR'd AND-chains, over custom
' conditions whose results are cached on the unit's WindowInfo_PB8 together with a not-set flag. A
' condition computed by one rule is therefore reused by every later check for the same unit. The
' Half Pair charge comes from a pricing attribute lookup, while Base Price and Astragal come from
' named custom values, and Base Price is rounded before it is set. The unit list, window infos and
' grille-app infos are read in step by the same index, and the window-set scan runs before the
' rules for each unit.
Option Strict Off
Option Explicit On

Imports System
Imports System.Drawing
Imports System.Math
Imports System.Windows.Forms

Imports ZALDETIA.Debugging.EventLogging
Imports ZALDETIA.Services.FileManagement
Imports ZALDETIA.Services.Graphics
Imports ZALDETIA.Services.WordProcessing

Imports ZALDETIA.UserInterface
Imports ZALDETIA.UserInterface.UIControls
Imports System.Collections.Generic

Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing

	#Region "PriceMod"

	''' <summary>
	''' Sets up to three price mods on each unit's container: a Half Pair charge, a Base Price
	''' (sash-only or frame-only) and an Astragal price. Every value set is also written to the
	''' pricing history. Each rule is a chain of cached custom conditions, and a later rule never
	''' reads an earlier rule's result.
	''' </summary>
	<JitInPKCaching>
	Private Sub GeneratePriceMods_PB8_S47(ByVal iWindowCount As Int32, _
                          ByVal iMullCount As Int32, _
                          ByVal iWindowsetCount As Int32, _
                          ByVal oWrap As AVSAWrapping, _
                          ByVal wrapProps As WrapInfo_PB8, _
                          ByVal lWsInfos() As WindowSetInfo_PB8, _
                          ByVal lMullInfos() As MullInfo_PB8, _
                          ByVal lWinInfos() As WindowInfo_PB8, _
                          ByVal lGaInfos() As GrilleAppInfo_PB8, _
                          ByVal lGlassInfos()() As GlassInfo_PB8, _
                          ByVal lSlabInfos()() As SlabInfo_PB8, _
                          ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8) 'Performance Booster 8

		' The counter is both the position in the per-unit collections and the unit index passed
		' to AddPricingHistory, so history entries refer to positions in lWinInfos.
		Dim iWindowloop As Int32 = 0

		Dim iSlabCount As Int32

		Dim iWoodPanelCount As Int32

		Dim iGaIndex As Int32

		Dim iMullIndex As Int32

		Dim fUnitPriceModValue As Single

		Dim fUnitQty As Single

		Dim fWinQty As Single

		Dim fMullQty As Single

		Dim fGaQty As Single

		Dim oBracketPMContainer As PriceMods

		Dim fValueInFeet As Single

		Dim oGa As GrilleApp

		' Shared by all three rules. Each apply block assigns it from its own lookup or custom
		' value before using it, so one rule's amount never carries into another rule's
		' SetPriceModValue call.
		Dim fPriceModValue As Single

		Dim fPriceModExtCost As Single

		Dim fPriceModQty As Single

		Dim fGrilleAppPriceWholeGUnit As Single

		Dim fGrilleAppPriceForGaQty As Single

		Dim sFirstCharOfPartNo As String

		Dim iPriceAttr As Int32 = 0

		Dim sAttributes() As String

		Dim sLookupName As String

		Dim sPartNumber As String

		Dim sDescription As String

		Dim sCategory As String

		Dim oPricingValues As CST_PriceValues.CST_PriceValuesRow

		Dim bIsHardwarePriceMod As Boolean

		Dim bIsLouverPriceMod As Boolean

		Dim bIsLouverKitReturnSpring As Boolean

		Dim iMyPriceBookId As Int32

		Dim sPartNumForOperator As String

		Dim bIsQuantityZero As Boolean

		' Indexed by window position together with lWinInfos and lGaInfos, so all three must hold
		' at least iWindowCount entries in the same order.
		Dim oPriceMods As List(Of PriceModContainer) = m_lUnitPriceMods

		' Passed into every CustomCondition and CustomValue parameter object as the unit's
		' context, and also the object whose named price mods are set, so conditions and values
		' are evaluated against the same container that receives the result.
		Dim oPriceModContainer As PriceModContainer

		' All condition caching in the loop reads and writes through this variable, so the CF_
		' results and CFNotSet_ flags it holds are what later links in the same unit's pass see.
		Dim winInfo As WindowInfo_PB8

		Dim mullInfo As MullInfo_PB8

		Dim wsInfo As WindowSetInfo_PB8
		' Carries the outcome of the current chain, and its value on reaching each apply block
		' decides whether that price mod is set. The Base Price and Astragal rules begin with a
		' plain assignment, so a True left over from an earlier rule never leaks into them.
		Dim bValue As Boolean

		Dim grilleAppInfo As GrilleAppInfo_PB8

		' Holds the key passed to LookupPricingAttr. It is read from the unit only after the Half
		' Pair rule has passed.
		Dim sQV16PricingLookupAnswer As String

		Dim sOperator As String

		Dim sExAttr As String

		Dim sPriceModPartNo As String

		Dim fExtCost As Single

		' VB names are not case-sensitive, so fPriceModValueOriginal and fPriceModvalueORIGINAL
		' below are this same variable.
		Dim fPriceModValueORIGINAL As Single

		' With iWindowCount of zero the loop body never runs and no price mods are set.
		For iWindowloop = 0 To iWindowCount - 1

			' A list shorter than iWindowCount raises ArgumentOutOfRangeException here, and short
			' arrays on the next two lines raise IndexOutOfRangeException. Either way the failure
			' comes before any price mod for that position is set.
			oPriceModContainer = oPriceMods(iWindowloop)
			' The entry at this position must not be Nothing, because the window-set scan and
			' every condition below read or write its fields.
			winInfo = lWinInfos(iWindowloop)
			grilleAppInfo = lGaInfos(iWindowloop)
			' The first window set that contains the unit wins. If none contains it, wsInfo keeps
			' the value from the previous unit, or Nothing for the first unit.
			For iMullIndex = 0 To iWindowsetCount - 1
                ' Each lWsInfos entry up to iWindowsetCount must be non-null and have a windowSet,
                ' or this line raises NullReferenceException. Membership is tested with the
                ' Windows collection's Contains against the unit's oWindow.
                If lWsInfos(iMullIndex).windowSet.Windows.Contains(winInfo.oWindow) Then
                    wsInfo = lWsInfos(iMullIndex)
                    ' Leaving at the first match means that, if a window appeared in two sets, the
                    ' lower index is kept.
                    Exit For
                End If
            Next

			' Half Pair rule: six AND-chains joined by OR. Each later chain runs only when the
			' ones before it came out False. Every chain requires a size answer other than
			' "Oversized", a loose sash, a MajestaDH unit and a non-vinyl unit. This first chain
			' also needs double-hung and SU top.
			bValue = Not winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
			' Because = binds tighter than Not, the assignment above is Not (answer =
			' "Oversized"). A False here skips every link of this chain, so none of its custom
			' conditions are computed.
			If bValue Then
                ' Each condition is computed at most once per unit. The CFNotSet flag marks it as
                ' not yet evaluated, and later checks in this pass reuse the cached CF value.
                ' Because the chain short-circuits, conditions that are never reached are never
                ' evaluated.
                If winInfo.CFNotSet_IsDoubleHung Then
                    ' A new parameter object is created for each call, carrying this unit's
                    ' container and m_iPriceBookID, and the Boolean result is stored on the unit
                    ' before the flag is cleared.
                    winInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    ' The flag is cleared only after the call returns. If CustomCondition throws,
                    ' the condition stays marked not set and is computed again the next time it is
                    ' checked.
                    winInfo.CFNotSet_IsDoubleHung = False
                End If
                bValue = winInfo.CF_IsDoubleHung
            End If
            If bValue Then
                If winInfo.CFNotSet_IsLooseSash Then
                    winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseSash = False
                End If
                bValue = winInfo.CF_IsLooseSash
            End If
            If bValue Then
                If winInfo.CFNotSet_IsMajestaDH Then
                    winInfo.CF_IsMajestaDH = CustomCondition("IsMajestaDH", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsMajestaDH = False
                End If
                bValue = winInfo.CF_IsMajestaDH
            End If
            If bValue Then
                If winInfo.CFNotSet_IsSUTop Then
                    winInfo.CF_IsSUTop = CustomCondition("IsSUTop", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsSUTop = False
                End If
                ' Example: a double-hung, loose-sash MajestaDH unit that is SU bottom ends this
                ' chain here with bValue False, and IsVinyl is not evaluated yet.
                bValue = winInfo.CF_IsSUTop
            End If
            If bValue Then
                If winInfo.CFNotSet_IsVinyl Then
                    winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsVinyl = False
                End If
                ' Parsed as bValue = (CF_IsVinyl = False), so the chain passes only for non-vinyl
                ' units.
                bValue = winInfo.CF_IsVinyl = False
            End If
			' Same as the first chain but with SU bottom in place of SU top. The size test is
			' repeated because only the custom conditions are cached.
			If Not bValue Then
				' Continuing that example, this chain takes the double-hung, loose-sash and
				' MajestaDH answers from the cache and calls CustomCondition only for IsSUBottom
				' and then IsVinyl. A non-vinyl result makes bValue True, and the four later
				' chains are skipped.
				bValue = Not winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
				If bValue Then
                    If winInfo.CFNotSet_IsDoubleHung Then
                        winInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsDoubleHung = False
                    End If
                    bValue = winInfo.CF_IsDoubleHung
                End If
                If bValue Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    bValue = winInfo.CF_IsLooseSash
                End If
                If bValue Then
                    If winInfo.CFNotSet_IsMajestaDH Then
                        winInfo.CF_IsMajestaDH = CustomCondition("IsMajestaDH", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsMajestaDH = False
                    End If
                    bValue = winInfo.CF_IsMajestaDH
                End If
                If bValue Then
                    If winInfo.CFNotSet_IsSUBottom Then
                        winInfo.CF_IsSUBottom = CustomCondition("IsSUBottom", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsSUBottom = False
                    End If
                    bValue = winInfo.CF_IsSUBottom
                End If
                If bValue Then
                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    bValue = winInfo.CF_IsVinyl = False
                End If
			End If
			' Single-hung in place of double-hung, with SU top.
			If Not bValue Then
				' Here loose sash and MajestaDH are tested before IsSingleHung. A unit already
				' cached as not a loose sash therefore leaves this chain without IsSingleHung ever
				' being called.
				bValue = Not winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
				If bValue Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    bValue = winInfo.CF_IsLooseSash
                End If
                If bValue Then
                    If winInfo.CFNotSet_IsMajestaDH Then
                        winInfo.CF_IsMajestaDH = CustomCondition("IsMajestaDH", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsMajestaDH = False
                    End If
                    bValue = winInfo.CF_IsMajestaDH
                End If
                If bValue Then
                    If winInfo.CFNotSet_IsSingleHung Then
                        winInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsSingleHung = False
                    End If
                    ' Nothing in this chain excludes units that tested double-hung earlier.
                    ' Passing depends on the IsSingleHung answer itself.
                    bValue = winInfo.CF_IsSingleHung
                End If
                If bValue Then
                    If winInfo.CFNotSet_IsSUTop Then
                        winInfo.CF_IsSUTop = CustomCondition("IsSUTop", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsSUTop = False
                    End If
                    bValue = winInfo.CF_IsSUTop
                End If
                If bValue Then
                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    bValue = winInfo.CF_IsVinyl = False
                End If
			End If
			' Single-hung with SU bottom.
			If Not bValue Then
				' By this point most links are cache hits: loose sash, MajestaDH and IsSingleHung
				' come from the third chain when it got that far, and IsSUBottom comes from the
				' second chain when it got that far.
				bValue = Not winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
				If bValue Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    bValue = winInfo.CF_IsLooseSash
                End If
                If bValue Then
                    If winInfo.CFNotSet_IsMajestaDH Then
                        winInfo.CF_IsMajestaDH = CustomCondition("IsMajestaDH", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsMajestaDH = False
                    End If
                    bValue = winInfo.CF_IsMajestaDH
                End If
                If bValue Then
                    If winInfo.CFNotSet_IsSingleHung Then
                        winInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsSingleHung = False
                    End If
                    bValue = winInfo.CF_IsSingleHung
                End If
                If bValue Then
                    If winInfo.CFNotSet_IsSUBottom Then
                        winInfo.CF_IsSUBottom = CustomCondition("IsSUBottom", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsSUBottom = False
                    End If
                    bValue = winInfo.CF_IsSUBottom
                End If
                If bValue Then
                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    bValue = winInfo.CF_IsVinyl = False
                End If
			End If
			' Sash kit with SU top. These last two chains do not test double-hung or single-hung.
			If Not bValue Then
				' The sash kit test takes the place of the hung-type test. A unit that failed only
				' on double-hung or single-hung in the earlier chains can still pass here if
				' IsSashKit is True.
				bValue = Not winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
				If bValue Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    bValue = winInfo.CF_IsLooseSash
                End If
                If bValue Then
                    If winInfo.CFNotSet_IsMajestaDH Then
                        winInfo.CF_IsMajestaDH = CustomCondition("IsMajestaDH", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsMajestaDH = False
                    End If
                    bValue = winInfo.CF_IsMajestaDH
                End If
                If bValue Then
                    If winInfo.CFNotSet_IsSashKit Then
                        winInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsSashKit = False
                    End If
                    bValue = winInfo.CF_IsSashKit
                End If
                If bValue Then
                    If winInfo.CFNotSet_IsSUTop Then
                        winInfo.CF_IsSUTop = CustomCondition("IsSUTop", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsSUTop = False
                    End If
                    bValue = winInfo.CF_IsSUTop
                End If
                If bValue Then
                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    bValue = winInfo.CF_IsVinyl = False
                End If
			End If
			' Sash kit with SU bottom.
			If Not bValue Then
				' Final alternative of the Half Pair rule. If it also fails, bValue stays False
				' and no Half Pair value is set or logged for this unit, so this method leaves any
				' existing "Half Pair" entry on the container untouched.
				bValue = Not winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
				If bValue Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    bValue = winInfo.CF_IsLooseSash
                End If
                If bValue Then
                    If winInfo.CFNotSet_IsMajestaDH Then
                        winInfo.CF_IsMajestaDH = CustomCondition("IsMajestaDH", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsMajestaDH = False
                    End If
                    bValue = winInfo.CF_IsMajestaDH
                End If
                If bValue Then
                    If winInfo.CFNotSet_IsSashKit Then
                        winInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsSashKit = False
                    End If
                    bValue = winInfo.CF_IsSashKit
                End If
                If bValue Then
                    If winInfo.CFNotSet_IsSUBottom Then
                        winInfo.CF_IsSUBottom = CustomCondition("IsSUBottom", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsSUBottom = False
                    End If
                    bValue = winInfo.CF_IsSUBottom
                End If
                If bValue Then
                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    bValue = winInfo.CF_IsVinyl = False
                End If
			End If
			' The charge comes from a pricing attribute lookup keyed by the unit's pricing lookup
			' answer and the current price book.
			If bValue Then

				' Read only after one of the six chains has passed. The answer is the lookup key
				' for the attribute row.
				sQV16PricingLookupAnswer = winInfo.QV16_Unit_PricingLookupAnswer

				sOperator = String.Empty

				' The attribute name is a fixed string, so every unit that passes looks up the
				' same attribute. Results differ only by the unit's pricing lookup answer and the
				' price book.
				sExAttr = "DH Sash Half Pair Charge Magnum 2017"

				' DirectCast needs this instance to be a VSAPKLibrary at run time and throws
				' InvalidCastException otherwise. The empty operator and "0" are passed unchanged
				' for every unit.
				fPriceModValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sExAttr, "0", sQV16PricingLookupAnswer, sOperator, m_iPriceBookID)

				' The Half Pair value is not rounded, so the recorded original and the applied
				' value are equal.
				fPriceModValueOriginal = fPriceModValue
				' Half Pair is the only price mod this rule sets, and it goes on the same
				' container that served as the conditions' context.
				oPriceModContainer.SetPriceModValue("Half Pair", fPriceModValue)

				' Each of the four history calls uses -1 for the sub-unit arguments, "=" as the
				' operator and its own constant code, so an entry's code identifies which block
				' wrote it.
				AddPricingHistory("Half Pair", fPriceModValue, iWindowloop, -1, CType(-1, SubUnitTypes), -1, "=", 87210, fPriceModvalueORIGINAL, False)

			End If

			' Sash-only Base Price rule. It needs all of the following: not Forgent, a loose sash,
			' not multi-slide, a sliding door, a sub-unit that includes the sash, and not vinyl.
			' This block starts by assigning bValue, so it does not depend on the Half Pair
			' result.
			If winInfo.CFNotSet_IsForgent Then
                ' IsForgent is the first link of this rule and is computed here whenever the unit
                ' has no cached answer yet. The frame-only rule below reuses the cached result.
                winInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                winInfo.CFNotSet_IsForgent = False
            End If
            ' Parsed as CF_IsForgent = False, so a Forgent unit ends this rule at its first link
            ' without any further condition being computed.
            bValue = winInfo.CF_IsForgent = False
			If bValue Then
				If winInfo.CFNotSet_IsLooseSash Then
                    winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseSash = False
                End If
                bValue = winInfo.CF_IsLooseSash
            End If
            If bValue Then
                If winInfo.CFNotSet_IsMultiSlide Then
                    winInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsMultiSlide = False
                End If
                ' Negated link: a multi-slide unit fails here, and this rule then does not compute
                ' the sliding-door and sub-unit tests.
                bValue = winInfo.CF_IsMultiSlide = False
            End If
            If bValue Then
                If winInfo.CFNotSet_IsSlidingDoor Then
                    winInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsSlidingDoor = False
                End If
                ' When this link is reached, the cached sliding-door answer is reused by the first
                ' Astragal chain.
                bValue = winInfo.CF_IsSlidingDoor
            End If
            If bValue Then
                If winInfo.CFNotSet_IsSubUnitIncludedSash Then
                    winInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsSubUnitIncludedSash = False
                End If
                bValue = winInfo.CF_IsSubUnitIncludedSash
            End If
            If bValue Then
                If winInfo.CFNotSet_IsVinyl Then
                    winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsVinyl = False
                End If
                bValue = winInfo.CF_IsVinyl = False
            End If
            ' The custom value is captured before rounding, so the history keeps both the
            ' unrounded and the applied price.
            If bValue Then
				' CustomValue is called only after every link above is True. It receives a fresh
				' parameter object with the same container and price book as the conditions.
				fPriceModValue = CustomValue("ReturnSashOnlyPrice", New CustomPricingValueParam(oPriceModContainer, m_iPriceBookID))

				fPriceModValueOriginal = fPriceModValue

				' Rounded with a step of 1, while the frame-only price below uses 0.05.
				fPriceModValue = Round(fPriceModValue, 1, RoundingDirections.Nearest)
				' Example: with a step of 1 and Nearest, a custom value of 412.3 is set as 412,
				' while 412.3 is kept as the original for the history.
				oPriceModContainer.SetPriceModValue("Base Price", fPriceModValue)

				' Logged under code 87211 with the unrounded original, so the history shows both
				' the applied price and the value it came from.
				AddPricingHistory("Base Price", fPriceModValue, iWindowloop, -1, CType(-1, SubUnitTypes), -1, "=", 87211, fPriceModvalueORIGINAL, False)

			End If
			' Frame-only Base Price rule. It excludes 4500, exterior, folding, Forgent, interior,
			' lift-and-slide, multi-slide, pivot and vinyl units, and requires a loose frame. Most
			' links are negations, so any True condition ends the chain.
			If winInfo.CFNotSet_Is4500 Then
                ' Is4500 starts this chain. A 4500 unit fails at once, and this rule computes none
                ' of the other frame conditions for it.
                winInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                winInfo.CFNotSet_Is4500 = False
            End If
            bValue = winInfo.CF_Is4500 = False
            If bValue Then
                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                ' Example: an exterior door leaves here with bValue False. Folding, interior,
                ' lift-and-slide, loose frame, multi-slide and pivot are then left uncomputed by
                ' this rule.
                bValue = winInfo.CF_IsExteriorDoor = False
            End If
            If bValue Then
                If winInfo.CFNotSet_IsFoldingDoorOrWindow Then
                    winInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsFoldingDoorOrWindow = False
                End If
                bValue = winInfo.CF_IsFoldingDoorOrWindow = False
            End If
            If bValue Then
                If winInfo.CFNotSet_IsForgent Then
                    winInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsForgent = False
                End If
                ' The sash-only rule evaluated IsForgent unconditionally above, so this link
                ' always reads the cached value and never calls CustomCondition.
                bValue = winInfo.CF_IsForgent = False
            End If
            If bValue Then
                If winInfo.CFNotSet_IsInteriorDoor Then
                    winInfo.CF_IsInteriorDoor = CustomCondition("IsInteriorDoor", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsInteriorDoor = False
                End If
                bValue = winInfo.CF_IsInteriorDoor = False
            End If
            If bValue Then
                If winInfo.CFNotSet_IsLiftandSlide Then
                    winInfo.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsLiftandSlide = False
                End If
                bValue = winInfo.CF_IsLiftandSlide = False
            End If
            If bValue Then
                If winInfo.CFNotSet_IsLooseFrame Then
                    winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrame = False
                End If
                ' The one positive link in this rule. After passing the exclusions so far, the
                ' unit must be a loose frame, and a False here stops the chain before multi-slide,
                ' pivot and vinyl.
                bValue = winInfo.CF_IsLooseFrame
            End If
            If bValue Then
                If winInfo.CFNotSet_IsMultiSlide Then
                    winInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsMultiSlide = False
                End If
                ' Multi-slide is already cached here if the sash-only rule reached its third link
                ' for this unit.
                bValue = winInfo.CF_IsMultiSlide = False
            End If
            If bValue Then
                If winInfo.CFNotSet_IsPivotDoor Then
                    winInfo.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsPivotDoor = False
                End If
                bValue = winInfo.CF_IsPivotDoor = False
            End If
            If bValue Then
                If winInfo.CFNotSet_IsVinyl Then
                    winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsVinyl = False
                End If
                bValue = winInfo.CF_IsVinyl = False
            End If
            ' This rule runs after the sash-only rule. When both match, the frame-only
            ' SetPriceModValue call on "Base Price" comes last, and both are logged.
            If bValue Then
				' Evaluated regardless of the sash-only result, so a unit matching both rules gets
				' two CustomValue calls.
				fPriceModValue = CustomValue("ReturnFrameOnlyPrice", New CustomPricingValueParam(oPriceModContainer, m_iPriceBookID))

				fPriceModValueOriginal = fPriceModValue

				' The unrounded value stays in fPriceModValueOriginal for the history entry.
				fPriceModValue = Round(fPriceModValue, 0.05, RoundingDirections.Nearest)
				' Example: with a step of 0.05 and Nearest, a frame-only value of 57.42 is set as
				' 57.40.
				oPriceModContainer.SetPriceModValue("Base Price", fPriceModValue)

				' Code 87212 distinguishes this entry from the sash-only one written under 87211.
				AddPricingHistory("Base Price", fPriceModValue, iWindowloop, -1, CType(-1, SubUnitTypes), -1, "=", 87212, fPriceModvalueORIGINAL, False)

			End If

			' Astragal rule: nine alternative chains tried in order until one passes. This first
			' one needs a loose astragal on a non-vinyl sliding door.
			If winInfo.CFNotSet_IsLooseAstragal Then
                ' IsLooseAstragal is evaluated unconditionally at the start of the Astragal rule,
                ' so every later astragal link that tests it reads the cached value.
                winInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                winInfo.CFNotSet_IsLooseAstragal = False
            End If
            bValue = winInfo.CF_IsLooseAstragal
            If bValue Then
                If winInfo.CFNotSet_IsSlidingDoor Then
                    winInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsSlidingDoor = False
                End If
                bValue = winInfo.CF_IsSlidingDoor
            End If
            If bValue Then
                If winInfo.CFNotSet_IsVinyl Then
                    winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsVinyl = False
                End If
                bValue = winInfo.CF_IsVinyl = False
            End If
			' Exterior door with a loose astragal, non-vinyl.
			If Not bValue Then
                ' Exterior door is already cached if the frame-only rule reached its second link,
                ' which it does for any unit not cached as 4500.
                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                bValue = winInfo.CF_IsExteriorDoor
                If bValue Then
                    ' Always a cache hit, since the first Astragal chain computed IsLooseAstragal
                    ' before this point.
                    If winInfo.CFNotSet_IsLooseAstragal Then
                        winInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseAstragal = False
                    End If
                    bValue = winInfo.CF_IsLooseAstragal
                End If
                If bValue Then
                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    bValue = winInfo.CF_IsVinyl = False
                End If
			End If
			' Folding door or window with a loose astragal. This chain and the next five do not
			' test vinyl.
			If Not bValue Then
                ' Folding is already cached if the frame-only rule got past its exterior-door
                ' link.
                If winInfo.CFNotSet_IsFoldingDoorOrWindow Then
                    winInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsFoldingDoorOrWindow = False
                End If
                bValue = winInfo.CF_IsFoldingDoorOrWindow
                If bValue Then
                    If winInfo.CFNotSet_IsLooseAstragal Then
                        winInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseAstragal = False
                    End If
                    bValue = winInfo.CF_IsLooseAstragal
                End If
			End If
			' A complete folding unit qualifies without any astragal condition.
			If Not bValue Then
                ' IsCompleteUnit is first computed here for units that reach this chain. The
                ' complete multi-slide chain below reuses it.
                If winInfo.CFNotSet_IsCompleteUnit Then
                    winInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsCompleteUnit = False
                End If
                bValue = winInfo.CF_IsCompleteUnit
                If bValue Then
                    If winInfo.CFNotSet_IsFoldingDoorOrWindow Then
                        winInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    bValue = winInfo.CF_IsFoldingDoorOrWindow
                End If
			End If
			' The hardware answer counts only when it is "Yes" and its question is visible.
			' AndAlso skips the visibility check when the answer is anything else. The unit must
			' also be folding and have a loose sash.
			If Not bValue Then
                ' The hardware answer and its visibility are not cached, so the multi-slide
                ' hardware chain below repeats both checks.
                bValue = (winInfo.QV38_HardwareAccessories_WithAstragalAnswer = "Yes" AndAlso IsVisible(winInfo.Q38_HardwareAccessories_WithAstragal))
                If bValue Then
                    If winInfo.CFNotSet_IsFoldingDoorOrWindow Then
                        winInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    bValue = winInfo.CF_IsFoldingDoorOrWindow
                End If
                If bValue Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    bValue = winInfo.CF_IsLooseSash
                End If
			End If
			' Loose astragal on a multi-slide unit.
			If Not bValue Then
                ' Loose astragal is a cached value here, so at most the multi-slide condition
                ' needs computing.
                If winInfo.CFNotSet_IsLooseAstragal Then
                    winInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseAstragal = False
                End If
                bValue = winInfo.CF_IsLooseAstragal
                If bValue Then
                    If winInfo.CFNotSet_IsMultiSlide Then
                        winInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsMultiSlide = False
                    End If
                    ' Unlike in the sash-only and frame-only rules, multi-slide is a required
                    ' positive condition here. Multi-slide units that those rules excluded can
                    ' still receive an Astragal price.
                    bValue = winInfo.CF_IsMultiSlide
                End If
			End If
			' A complete multi-slide unit qualifies.
			If Not bValue Then
                ' Reuses the complete-unit answer from the folding chain above, which computed it
                ' whenever that chain was reached.
                If winInfo.CFNotSet_IsCompleteUnit Then
                    winInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsCompleteUnit = False
                End If
                bValue = winInfo.CF_IsCompleteUnit
                If bValue Then
                    If winInfo.CFNotSet_IsMultiSlide Then
                        winInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsMultiSlide = False
                    End If
                    bValue = winInfo.CF_IsMultiSlide
                End If
			End If
			' Astragal requested through the visible hardware question on a loose-sash multi-slide
			' unit.
			If Not bValue Then
                ' Both the answer comparison and IsVisible are evaluated again here rather than
                ' reused from the folding chain.
                bValue = (winInfo.QV38_HardwareAccessories_WithAstragalAnswer = "Yes" AndAlso IsVisible(winInfo.Q38_HardwareAccessories_WithAstragal))
                If bValue Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    bValue = winInfo.CF_IsLooseSash
                End If
                If bValue Then
                    If winInfo.CFNotSet_IsMultiSlide Then
                        winInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsMultiSlide = False
                    End If
                    bValue = winInfo.CF_IsMultiSlide
                End If
			End If
			' Exterior door with a loose stationary astragal, non-vinyl.
			If Not bValue Then
                ' Exterior door is always cached by this point. The second Astragal chain
                ' evaluates it first whenever it runs, and this chain runs only after that one
                ' failed.
                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                bValue = winInfo.CF_IsExteriorDoor
                If bValue Then
                    If winInfo.CFNotSet_IsLooseStationaryAstragal Then
                        winInfo.CF_IsLooseStationaryAstragal = CustomCondition("IsLooseStationaryAstragal", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseStationaryAstragal = False
                    End If
                    ' IsLooseStationaryAstragal appears only in this chain and is computed here
                    ' only for exterior doors.
                    bValue = winInfo.CF_IsLooseStationaryAstragal
                End If
                If bValue Then
                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    bValue = winInfo.CF_IsVinyl = False
                End If
			End If
			' The astragal price is applied as returned by the custom value, with no rounding.
			If bValue Then
				' Reached when any one of the nine chains passed. Which chain passed does not
				' change the amount, since the same custom value is used for all of them.
				fPriceModValue = CustomValue("ReturnAstragalOnlyPrice", New CustomPricingValueParam(oPriceModContainer, m_iPriceBookID))

				fPriceModValueOriginal = fPriceModValue
				' The container's "Astragal" entry receives the custom value exactly as returned.
				oPriceModContainer.SetPriceModValue("Astragal", fPriceModValue)

				' Logged under code 87213, with the same number passed as both applied value and
				' original.
				AddPricingHistory("Astragal", fPriceModValue, iWindowloop, -1, CType(-1, SubUnitTypes), -1, "=", 87213, fPriceModvalueORIGINAL, False)

			End If

		Next


	End Sub


	#End Region

End Class
