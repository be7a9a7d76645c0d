' Adjusts each window's Base Price with vinyl sash-only and frame-only pricing when the window's
' product and options match. For each window index, the method takes the price mod container and
' the window info at that index. It then runs four rule blocks in a fixed order. Each block ORs
' several alternatives, each alternative ANDs custom conditions, and a match looks up a table
' value keyed by the window's unit-size answer. The first block adds that value to Base Price and
' the other three multiply Base Price by theirs; each change goes to AddPricingHistory. Condition
' answers are cached on the window info through paired CF_ and CFNotSet_ fields, so within this
' method each named condition is computed at most once per window.
Option Strict Off
Option Explicit On

Imports System
Imports VB = Microsoft.VisualBasic

Imports WeltaRia.SharedDataAccess
Imports WeltaRia.PKDataAccess
Imports WeltaRia.Exceptions
Imports WeltaRia.PKConstants
Imports WeltaRia.PECasement
Imports WeltaRia.PEConstants

Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing
	
	
	''' <summary>
	''' Needs m_lUnitPriceMods, lWinInfos and lGaInfos to hold at least iWindowCount entries, with
	''' the same index naming the same window in each, and lWsInfos to hold iWindowsetCount entries.
	''' A window count of zero skips the loop and changes nothing.
	''' </summary>
	<JitInPKCachingAttribute()>  _
	Private Sub GeneratePriceMods_PB8_S147(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps as WrapInfo_PB8, ByVal lWsInfos As WindowSetInfo_PB8(), ByVal lMullInfos As MullInfo_PB8(), ByVal lWinInfos As WindowInfo_PB8(), ByVal lGaInfos As GrilleAppInfo_PB8(), ByVal lGlassInfos As GlassInfo_PB8()(), ByVal lSlabInfos As SlabInfo_PB8()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB8()())

		' Holds the new Base Price before it is written back. It is a Single, and with Option
		' Strict Off the lookup result and GetPriceModValue are converted to it implicitly, with
		' no compile-time check.
		Dim iOdds As Single
		' Keeps the raw table value apart from the computed price, so each history entry can
		' record both the addend or factor and the resulting Base Price.
		Dim iMults As Single
		
		Dim ga As GrilleAppInfo_PB8
		Dim sUnitSize As String
		Dim sSubUnitSize As String
		Dim sLookupName As String
		' Each block's first alternative assigns this flag on every path, so a match in one block
		' never carries into the next block.
		Dim bConditionSatisfied As Boolean
		' This is the current window's own container: it is read, updated in place, and passed to
		' every CustomCondition call for the window.
		Dim pmodContainer As PriceModContainer
	Dim win As WindowInfo_PB8
		Dim ws As WindowSetInfo_PB8 = Nothing
		' The window index also goes to AddPricingHistory, which ties each history entry to the
		' window's position.
		Dim iWindowCtr As Integer = 0
		Dim iWindowsetCtr As Integer

		'is called once for each window
		For iWindowCtr = 0 To iWindowCount - 1
			
			' Set pmods to hold this window's price mods
			pmodContainer = m_lUnitPriceMods(iWindowCtr)

			'Set win to hold this win's info
			win = lWinInfos(iWindowCtr)

			'Set ga to hold this win's grille app info
			ga = lGaInfos(iWindowCtr)
			
			' Find window set corresponding to this window
			For iWindowsetCtr = 0 To iWindowsetCount - 1
				' Linear scan in which the first window set whose Windows collection holds this
				' window's oWindow is taken, and Exit For ends the scan there.
				If lWsInfos(iWindowsetCtr).windowSet.Windows.Contains(win.oWindow) Then
					ws = lWsInfos(iWindowsetCtr)
					Exit For
				End If
			Next

			#Region " New condition specific pricing code (Condition 71set for PriceMods) (Property Setting 341 for LookupDblParam (VinylSashMult)) (Property Setting 485 for AffectedPriceMod) (Premod 2573 for Value) (Premod 87056 for Percent) (Property Setting Group 0 for PricingQual1 ( All insides are: '')) (Condition 1074, Rule 96 for Modifier1Question (QV16_Unit_PricingLookupAnswer)) (Condition 1515, Rule 96 for Modifier1Answer (0)) "

			' default all condition answers
			If win.CFNotSet_IsDoubleHung Then
				' Caching step: while CFNotSet_ is True, CustomCondition runs once with a new
				' param carrying this window's container and price book, and its answer is stored
				' in CF_. Clearing the flag makes every later alternative and block read the
				' stored answer instead of calling again.
				win.CF_IsDoubleHung = CustomCondition( "IsDoubleHung", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
				win.CFNotSet_IsDoubleHung = False
			End If
			' First alternative: double-hung, not Forgent, loose sash, SU top and vinyl. The
			' nested Ifs stop at the first failed test, so for a window whose IsDoubleHung is
			' False only that condition is computed here. IsForgent and the later tests stay
			' uncomputed until some later alternative needs them.
			If win.CF_IsDoubleHung Then
				If win.CFNotSet_IsForgent Then
					win.CF_IsForgent = CustomCondition( "IsForgent", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
					win.CFNotSet_IsForgent = False
				End If
				' The test is negated here: this path needs IsForgent to be False.
				If Not win.CF_IsForgent Then
					If win.CFNotSet_IsLooseSash Then
						win.CF_IsLooseSash = CustomCondition( "IsLooseSash", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
						win.CFNotSet_IsLooseSash = False
					End If
					If win.CF_IsLooseSash Then
						If win.CFNotSet_IsSUTop Then
							win.CF_IsSUTop = CustomCondition( "IsSUTop", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
							win.CFNotSet_IsSUTop = False
						End If
						If win.CF_IsSUTop Then
							If win.CFNotSet_IsVinyl Then
								win.CF_IsVinyl = CustomCondition( "IsVinyl", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
								win.CFNotSet_IsVinyl = False
							End If
							'fire if above condition satisfied
							bConditionSatisfied = win.CF_IsVinyl
						Else
							bConditionSatisfied = False
						End If
					Else
						bConditionSatisfied = False
					End If
				Else
					bConditionSatisfied = False
				End If
			Else
				bConditionSatisfied = False
			End If
			' Runs only when the first alternative failed. The double-hung, Forgent and loose-sash
			' answers were settled by the first alternative whenever they pass, so they now come
			' from the cache.
			If Not bConditionSatisfied Then 'check next condtion
				If win.CFNotSet_IsDoubleHung Then
					win.CF_IsDoubleHung = CustomCondition( "IsDoubleHung", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
					win.CFNotSet_IsDoubleHung = False
				End If
				If win.CF_IsDoubleHung Then
					If win.CFNotSet_IsForgent Then
						win.CF_IsForgent = CustomCondition( "IsForgent", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
						win.CFNotSet_IsForgent = False
					End If
					If Not win.CF_IsForgent Then
						If win.CFNotSet_IsLooseSash Then
							win.CF_IsLooseSash = CustomCondition( "IsLooseSash", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
							win.CFNotSet_IsLooseSash = False
						End If
						If win.CF_IsLooseSash Then
							' Only the SU bottom test is new to this alternative, and it is
							' reached only by double-hung, non-Forgent, loose-sash windows that
							' failed the SU top or vinyl test.
							If win.CFNotSet_IsSUBottom Then
								win.CF_IsSUBottom = CustomCondition( "IsSUBottom", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
								win.CFNotSet_IsSUBottom = False
							End If
							If win.CF_IsSUBottom Then
								If win.CFNotSet_IsVinyl Then
									win.CF_IsVinyl = CustomCondition( "IsVinyl", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
									win.CFNotSet_IsVinyl = False
								End If
								'fire if above condition satisfied
								bConditionSatisfied = win.CF_IsVinyl
							Else
								bConditionSatisfied = False
							End If
						Else
							bConditionSatisfied = False
						End If
					Else
						bConditionSatisfied = False
					End If
				Else
					bConditionSatisfied = False
				End If
			End If
			' Third alternative uses double slider in place of double-hung, with SU left. A
			' double-slider window gets here after both double-hung alternatives failed at their
			' first test.
			If Not bConditionSatisfied Then 'check next condtion
				If win.CFNotSet_IsDoubleSlider Then
					win.CF_IsDoubleSlider = CustomCondition( "IsDoubleSlider", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
					win.CFNotSet_IsDoubleSlider = False
				End If
				If win.CF_IsDoubleSlider Then
					If win.CFNotSet_IsForgent Then
						win.CF_IsForgent = CustomCondition( "IsForgent", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
						win.CFNotSet_IsForgent = False
					End If
					If Not win.CF_IsForgent Then
						If win.CFNotSet_IsLooseSash Then
							win.CF_IsLooseSash = CustomCondition( "IsLooseSash", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
							win.CFNotSet_IsLooseSash = False
						End If
						If win.CF_IsLooseSash Then
							' SU left is first computed here for double sliders. The fifth and
							' seventh alternatives reuse this answer when they reach the same
							' test.
							If win.CFNotSet_IsSULeft Then
								win.CF_IsSULeft = CustomCondition( "IsSULeft", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
								win.CFNotSet_IsSULeft = False
							End If
							If win.CF_IsSULeft Then
								If win.CFNotSet_IsVinyl Then
									win.CF_IsVinyl = CustomCondition( "IsVinyl", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
									win.CFNotSet_IsVinyl = False
								End If
								'fire if above condition satisfied
								bConditionSatisfied = win.CF_IsVinyl
							Else
								bConditionSatisfied = False
							End If
						Else
							bConditionSatisfied = False
						End If
					Else
						bConditionSatisfied = False
					End If
				Else
					bConditionSatisfied = False
				End If
			End If
			' Fourth alternative is the same as the third except that it tests SU right instead of
			' SU left.
			If Not bConditionSatisfied Then 'check next condtion
				If win.CFNotSet_IsDoubleSlider Then
					win.CF_IsDoubleSlider = CustomCondition( "IsDoubleSlider", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
					win.CFNotSet_IsDoubleSlider = False
				End If
				If win.CF_IsDoubleSlider Then
					If win.CFNotSet_IsForgent Then
						win.CF_IsForgent = CustomCondition( "IsForgent", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
						win.CFNotSet_IsForgent = False
					End If
					If Not win.CF_IsForgent Then
						If win.CFNotSet_IsLooseSash Then
							win.CF_IsLooseSash = CustomCondition( "IsLooseSash", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
							win.CFNotSet_IsLooseSash = False
						End If
						If win.CF_IsLooseSash Then
							If win.CFNotSet_IsSURight Then
								win.CF_IsSURight = CustomCondition( "IsSURight", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
								win.CFNotSet_IsSURight = False
							End If
							If win.CF_IsSURight Then
								If win.CFNotSet_IsVinyl Then
									win.CF_IsVinyl = CustomCondition( "IsVinyl", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
									win.CFNotSet_IsVinyl = False
								End If
								'fire if above condition satisfied
								bConditionSatisfied = win.CF_IsVinyl
							Else
								bConditionSatisfied = False
							End If
						Else
							bConditionSatisfied = False
						End If
					Else
						bConditionSatisfied = False
					End If
				Else
					bConditionSatisfied = False
				End If
			End If
			' Fifth alternative has no leading product test: it checks Forgent, loose sash and SU
			' left before the triple-slider test. Test order does not change the AND result, only
			' which conditions get computed, so reordering changes how often CustomCondition is
			' called.
			If Not bConditionSatisfied Then 'check next condtion
				If win.CFNotSet_IsForgent Then
					win.CF_IsForgent = CustomCondition( "IsForgent", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
					win.CFNotSet_IsForgent = False
				End If
				If Not win.CF_IsForgent Then
					If win.CFNotSet_IsLooseSash Then
						win.CF_IsLooseSash = CustomCondition( "IsLooseSash", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
						win.CFNotSet_IsLooseSash = False
					End If
					If win.CF_IsLooseSash Then
						If win.CFNotSet_IsSULeft Then
							win.CF_IsSULeft = CustomCondition( "IsSULeft", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
							win.CFNotSet_IsSULeft = False
						End If
						If win.CF_IsSULeft Then
							' Triple slider is tested after the side test, so a window that is not
							' loose sash or not SU left never has IsTripleSlider computed by this
							' alternative.
							If win.CFNotSet_IsTripleSlider Then
								win.CF_IsTripleSlider = CustomCondition( "IsTripleSlider", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
								win.CFNotSet_IsTripleSlider = False
							End If
							If win.CF_IsTripleSlider Then
								If win.CFNotSet_IsVinyl Then
									win.CF_IsVinyl = CustomCondition( "IsVinyl", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
									win.CFNotSet_IsVinyl = False
								End If
								'fire if above condition satisfied
								bConditionSatisfied = win.CF_IsVinyl
							Else
								bConditionSatisfied = False
							End If
						Else
							bConditionSatisfied = False
						End If
					Else
						bConditionSatisfied = False
					End If
				Else
					bConditionSatisfied = False
				End If
			End If
			' Sixth alternative is the same as the fifth except that it tests SU right.
			If Not bConditionSatisfied Then 'check next condtion
				If win.CFNotSet_IsForgent Then
					win.CF_IsForgent = CustomCondition( "IsForgent", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
					win.CFNotSet_IsForgent = False
				End If
				If Not win.CF_IsForgent Then
					If win.CFNotSet_IsLooseSash Then
						win.CF_IsLooseSash = CustomCondition( "IsLooseSash", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
						win.CFNotSet_IsLooseSash = False
					End If
					If win.CF_IsLooseSash Then
						If win.CFNotSet_IsSURight Then
							win.CF_IsSURight = CustomCondition( "IsSURight", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
							win.CFNotSet_IsSURight = False
						End If
						If win.CF_IsSURight Then
							If win.CFNotSet_IsTripleSlider Then
								win.CF_IsTripleSlider = CustomCondition( "IsTripleSlider", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
								win.CFNotSet_IsTripleSlider = False
							End If
							If win.CF_IsTripleSlider Then
								If win.CFNotSet_IsVinyl Then
									win.CF_IsVinyl = CustomCondition( "IsVinyl", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
									win.CFNotSet_IsVinyl = False
								End If
								'fire if above condition satisfied
								bConditionSatisfied = win.CF_IsVinyl
							Else
								bConditionSatisfied = False
							End If
						Else
							bConditionSatisfied = False
						End If
					Else
						bConditionSatisfied = False
					End If
				Else
					bConditionSatisfied = False
				End If
			End If
			' Seventh alternative tests picture slider before the side test, the reverse of the
			' triple-slider pair, so IsPictureSlider is computed for every non-Forgent loose-sash
			' window that reaches this point.
			If Not bConditionSatisfied Then 'check next condtion
				If win.CFNotSet_IsForgent Then
					win.CF_IsForgent = CustomCondition( "IsForgent", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
					win.CFNotSet_IsForgent = False
				End If
				If Not win.CF_IsForgent Then
					If win.CFNotSet_IsLooseSash Then
						win.CF_IsLooseSash = CustomCondition( "IsLooseSash", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
						win.CFNotSet_IsLooseSash = False
					End If
					If win.CF_IsLooseSash Then
						If win.CFNotSet_IsPictureSlider Then
							win.CF_IsPictureSlider = CustomCondition( "IsPictureSlider", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
							win.CFNotSet_IsPictureSlider = False
						End If
						If win.CF_IsPictureSlider Then
							If win.CFNotSet_IsSULeft Then
								win.CF_IsSULeft = CustomCondition( "IsSULeft", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
								win.CFNotSet_IsSULeft = False
							End If
							If win.CF_IsSULeft Then
								If win.CFNotSet_IsVinyl Then
									win.CF_IsVinyl = CustomCondition( "IsVinyl", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
									win.CFNotSet_IsVinyl = False
								End If
								'fire if above condition satisfied
								bConditionSatisfied = win.CF_IsVinyl
							Else
								bConditionSatisfied = False
							End If
						Else
							bConditionSatisfied = False
						End If
					Else
						bConditionSatisfied = False
					End If
				Else
					bConditionSatisfied = False
				End If
			End If
			' Last alternative of the first block: picture slider with SU right. If it also fails,
			' the flag stays False and Base Price is left unchanged by this block.
			If Not bConditionSatisfied Then 'check next condtion
				If win.CFNotSet_IsForgent Then
					win.CF_IsForgent = CustomCondition( "IsForgent", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
					win.CFNotSet_IsForgent = False
				End If
				If Not win.CF_IsForgent Then
					If win.CFNotSet_IsLooseSash Then
						win.CF_IsLooseSash = CustomCondition( "IsLooseSash", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
						win.CFNotSet_IsLooseSash = False
					End If
					If win.CF_IsLooseSash Then
						If win.CFNotSet_IsPictureSlider Then
							win.CF_IsPictureSlider = CustomCondition( "IsPictureSlider", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
							win.CFNotSet_IsPictureSlider = False
						End If
						If win.CF_IsPictureSlider Then
							If win.CFNotSet_IsSURight Then
								win.CF_IsSURight = CustomCondition( "IsSURight", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
								win.CFNotSet_IsSURight = False
							End If
							If win.CF_IsSURight Then
								If win.CFNotSet_IsVinyl Then
									win.CF_IsVinyl = CustomCondition( "IsVinyl", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
									win.CFNotSet_IsVinyl = False
								End If
								'fire if above condition satisfied
								bConditionSatisfied = win.CF_IsVinyl
							Else
								bConditionSatisfied = False
							End If
						Else
							bConditionSatisfied = False
						End If
					Else
						bConditionSatisfied = False
					End If
				Else
					bConditionSatisfied = False
				End If
			End If

			' fire pricing action if any conditions were satisfied
			If bConditionSatisfied Then
				' Initalize unit mult and per unit odds to lookup
				sUnitSize = win.QV16_Unit_PricingLookupAnswer
				' Sub-unit size is empty, so the lookup is keyed on the table name, the fixed "0"
				' answer, the window's unit-size answer and the price book.
				sSubUnitSize = String.Empty
				sLookupName = "Sash Only - Vinyl Single DH-SL-TSL Sash Add-On"
				' Calculate final mult and odds values. To lookup differently pass a premod value for the Part type instead of -1 below
				iMults = DataAccess.LookupPricingAttr( sLookupName, "0", sUnitSize, sSubUnitSize, m_iPriceBookID )
				' Additive step: the table value is added to the current Base Price. For example,
				' a Base Price of 250 with a table value of 40 becomes 290. Because this block
				' runs before the three multiplying blocks, a later multiplier in the same pass
				' scales the sum, e.g. 290 × 1.1 = 319.
				iOdds = iMults
				iOdds = iOdds + pmodContainer.GetPriceModValue("Base Price")
				pmodContainer.SetPriceModValue( "Base Price", iOdds )
				' Records the "+" operator with the table value and the new price, so the history
				' shows how this block changed Base Price.
				AddPricingHistory( "Base Price", iOdds, iWindowCtr, -1, CType(-1,SubUnitTypes), -1, "+", 87056, iMults, False)
			End If

			#End Region

			#Region " New condition specific pricing code (Condition 75set for PriceMods) (Property Setting 341 for LookupDblParam (VinylSashMult)) (Property Setting 486 for AffectedPriceMod) (Premod 2573 for Value) (Premod 87057 for Percent) (Property Setting Group 0 for PricingQual1 ( All insides are: '')) (Condition 1076, Rule 96 for Modifier1Question (QV16_Unit_PricingLookupAnswer)) (Condition 1515, Rule 96 for Modifier1Answer (0)) "

			' default all condition answers
			If win.CFNotSet_IsCasementProduct Then
				' A condition first computed in this block receives the container as already
				' changed by the first block, so any condition that reads price mods sees the
				' updated Base Price.
				win.CF_IsCasementProduct = CustomCondition( "IsCasementProduct", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
				win.CFNotSet_IsCasementProduct = False
			End If
			' Second block, first alternative: casement product, not Forgent, loose frame and
			' vinyl. IsForgent and IsVinyl may already be cached from the first block and are then
			' reused without a call.
			If win.CF_IsCasementProduct Then
				If win.CFNotSet_IsForgent Then
					win.CF_IsForgent = CustomCondition( "IsForgent", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
					win.CFNotSet_IsForgent = False
				End If
				If Not win.CF_IsForgent Then
					If win.CFNotSet_IsLooseFrame Then
						win.CF_IsLooseFrame = CustomCondition( "IsLooseFrame", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
						win.CFNotSet_IsLooseFrame = False
					End If
					If win.CF_IsLooseFrame Then
						If win.CFNotSet_IsVinyl Then
							win.CF_IsVinyl = CustomCondition( "IsVinyl", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
							win.CFNotSet_IsVinyl = False
						End If
						'fire if above condition satisfied
						bConditionSatisfied = win.CF_IsVinyl
					Else
						bConditionSatisfied = False
					End If
				Else
					bConditionSatisfied = False
				End If
			Else
				bConditionSatisfied = False
			End If
			If Not bConditionSatisfied Then 'check next condtion
                ' Gate for the second and third alternatives: the glass answer must equal "No
                ' Glass" and the glass question must be visible. AndAlso calls IsVisible only when
                ' the answer matches. If the gate fails, the flag is set False without computing
                ' any custom condition.
                If win.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(win.Q23_Glass_Glass) Then
                        If win.CFNotSet_IsCasementAwningTransom Then
							win.CF_IsCasementAwningTransom = CustomCondition( "IsCasementAwningTransom", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
							win.CFNotSet_IsCasementAwningTransom = False
						End If
						' The transom path does not test loose frame: it needs only not Forgent
						' and vinyl once the glass gate has passed.
						If win.CF_IsCasementAwningTransom Then
                            If win.CFNotSet_IsForgent Then
                                win.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(pmodContainer, m_iPriceBookID))
                                win.CFNotSet_IsForgent = False
                            End If
                            If Not win.CF_IsForgent Then
								If win.CFNotSet_IsVinyl Then
									win.CF_IsVinyl = CustomCondition( "IsVinyl", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
									win.CFNotSet_IsVinyl = False
								End If
								'fire if above condition satisfied
								bConditionSatisfied = win.CF_IsVinyl
							Else
								bConditionSatisfied = False
							End If
						Else
							bConditionSatisfied = False
						End If
					Else
						bConditionSatisfied = False
					End If
				End If
			' Third alternative repeats the glass gate and differs from the second only by testing
			' casement-awning picture instead of transom.
			If Not bConditionSatisfied Then 'check next condtion
                If win.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(win.Q23_Glass_Glass) Then
                        If win.CFNotSet_IsCasementAwningPicture Then
							win.CF_IsCasementAwningPicture = CustomCondition( "IsCasementAwningPicture", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
							win.CFNotSet_IsCasementAwningPicture = False
						End If
						If win.CF_IsCasementAwningPicture Then
                            If win.CFNotSet_IsForgent Then
                                win.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(pmodContainer, m_iPriceBookID))
                                win.CFNotSet_IsForgent = False
                            End If
                            If Not win.CF_IsForgent Then
								If win.CFNotSet_IsVinyl Then
									win.CF_IsVinyl = CustomCondition( "IsVinyl", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
									win.CFNotSet_IsVinyl = False
								End If
								'fire if above condition satisfied
								bConditionSatisfied = win.CF_IsVinyl
							Else
								bConditionSatisfied = False
							End If
						Else
							bConditionSatisfied = False
						End If
					Else
						bConditionSatisfied = False
					End If
				End If

			' fire pricing action if any conditions were satisfied
			If bConditionSatisfied Then
				' Initalize unit mult and per unit odds to lookup
				sUnitSize = win.QV16_Unit_PricingLookupAnswer
				sSubUnitSize = String.Empty
				' This block and the next two read different alternatives, but each fires at most
				' once per window, because the pricing action sits after all of a block's
				' alternatives.
				sLookupName = "Frame Only Multiplier - Vinyl CS\AW"
				' Calculate final mult and odds values. To lookup differently pass a premod value for the Part type instead of -1 below
				iMults = DataAccess.LookupPricingAttr( sLookupName, "0", sUnitSize, sSubUnitSize, m_iPriceBookID )
				iOdds = iMults
				' Multiplicative step: Base Price becomes the table value times the current Base
				' Price. For example, 290 × 1.15 = 333.5, kept as a Single. A table value of 1
				' leaves the price unchanged and 0 sets it to 0.
				iOdds = iOdds * pmodContainer.GetPriceModValue("Base Price")
				pmodContainer.SetPriceModValue( "Base Price", iOdds )
				' Records the "x" operator, so the history shows this block applied a factor
				' rather than an amount.
				AddPricingHistory( "Base Price", iOdds, iWindowCtr, -1, CType(-1,SubUnitTypes), -1, "x", 87057, iMults, False)
			End If

			#End Region

			#Region " New condition specific pricing code (Condition 76set for PriceMods) (Property Setting 341 for LookupDblParam (VinylSashMult)) (Property Setting 487 for AffectedPriceMod) (Premod 2573 for Value) (Premod 87058 for Percent) (Property Setting Group 0 for PricingQual1 ( All insides are: '')) (Condition 1077, Rule 96 for Modifier1Question (QV16_Unit_PricingLookupAnswer)) (Condition 1515, Rule 96 for Modifier1Answer (0)) "

			' default all condition answers
			If win.CFNotSet_IsDHProduct Then
				win.CF_IsDHProduct = CustomCondition( "IsDHProduct", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
				win.CFNotSet_IsDHProduct = False
			End If
			' Third block has the same shape as the second, with a double-hung product in place of
			' a casement product in the first alternative.
			If win.CF_IsDHProduct Then
				If win.CFNotSet_IsForgent Then
					win.CF_IsForgent = CustomCondition( "IsForgent", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
					win.CFNotSet_IsForgent = False
				End If
				If Not win.CF_IsForgent Then
					If win.CFNotSet_IsLooseFrame Then
						win.CF_IsLooseFrame = CustomCondition( "IsLooseFrame", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
						win.CFNotSet_IsLooseFrame = False
					End If
					If win.CF_IsLooseFrame Then
						If win.CFNotSet_IsVinyl Then
							win.CF_IsVinyl = CustomCondition( "IsVinyl", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
							win.CFNotSet_IsVinyl = False
						End If
						'fire if above condition satisfied
						bConditionSatisfied = win.CF_IsVinyl
					Else
						bConditionSatisfied = False
					End If
				Else
					bConditionSatisfied = False
				End If
			Else
				bConditionSatisfied = False
			End If
			If Not bConditionSatisfied Then 'check next condtion
                ' Same glass gate as the second block, here followed by the double/single-hung
                ' studio test with not Forgent and vinyl.
                If win.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(win.Q23_Glass_Glass) Then
                        If win.CFNotSet_IsDoubleSingleHungStudio Then
							win.CF_IsDoubleSingleHungStudio = CustomCondition( "IsDoubleSingleHungStudio", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
							win.CFNotSet_IsDoubleSingleHungStudio = False
						End If
						If win.CF_IsDoubleSingleHungStudio Then
                            If win.CFNotSet_IsForgent Then
                                win.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(pmodContainer, m_iPriceBookID))
                                win.CFNotSet_IsForgent = False
                            End If
                            If Not win.CF_IsForgent Then
								If win.CFNotSet_IsVinyl Then
									win.CF_IsVinyl = CustomCondition( "IsVinyl", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
									win.CFNotSet_IsVinyl = False
								End If
								'fire if above condition satisfied
								bConditionSatisfied = win.CF_IsVinyl
							Else
								bConditionSatisfied = False
							End If
						Else
							bConditionSatisfied = False
						End If
					Else
						bConditionSatisfied = False
					End If
				End If
			If Not bConditionSatisfied Then 'check next condtion
                If win.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(win.Q23_Glass_Glass) Then
                        ' Last alternative of the third block: the same gate with the
                        ' double/single-hung transom test.
                        If win.CFNotSet_IsDoubleSingleHungTransom Then
							win.CF_IsDoubleSingleHungTransom = CustomCondition( "IsDoubleSingleHungTransom", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
							win.CFNotSet_IsDoubleSingleHungTransom = False
						End If
						If win.CF_IsDoubleSingleHungTransom Then
                            If win.CFNotSet_IsForgent Then
                                win.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(pmodContainer, m_iPriceBookID))
                                win.CFNotSet_IsForgent = False
                            End If
                            If Not win.CF_IsForgent Then
								If win.CFNotSet_IsVinyl Then
									win.CF_IsVinyl = CustomCondition( "IsVinyl", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
									win.CFNotSet_IsVinyl = False
								End If
								'fire if above condition satisfied
								bConditionSatisfied = win.CF_IsVinyl
							Else
								bConditionSatisfied = False
							End If
						Else
							bConditionSatisfied = False
						End If
					Else
						bConditionSatisfied = False
					End If
				End If

			' fire pricing action if any conditions were satisfied
			If bConditionSatisfied Then
				' Initalize unit mult and per unit odds to lookup
				sUnitSize = win.QV16_Unit_PricingLookupAnswer
				sSubUnitSize = String.Empty
				' This is the same table name the fourth block uses, so both blocks read the same
				' value for a given unit-size answer.
				sLookupName = "Frame Only Multiplier - Vinyl DH\SH\DS\TPL"
				' Calculate final mult and odds values. To lookup differently pass a premod value for the Part type instead of -1 below
				iMults = DataAccess.LookupPricingAttr( sLookupName, "0", sUnitSize, sSubUnitSize, m_iPriceBookID )
				iOdds = iMults
				iOdds = iOdds * pmodContainer.GetPriceModValue("Base Price")
				pmodContainer.SetPriceModValue( "Base Price", iOdds )
				AddPricingHistory( "Base Price", iOdds, iWindowCtr, -1, CType(-1,SubUnitTypes), -1, "x", 87058, iMults, False)
			End If

			#End Region

			#Region " New condition specific pricing code (Condition 77set for PriceMods) (Property Setting 341 for LookupDblParam (VinylSashMult)) (Property Setting 488 for AffectedPriceMod) (Premod 2573 for Value) (Premod 87059 for Percent) (Property Setting Group 0 for PricingQual1 ( All insides are: '')) (Condition 1078, Rule 96 for Modifier1Question (QV16_Unit_PricingLookupAnswer)) (Condition 1515, Rule 96 for Modifier1Answer (0)) "

			' default all condition answers
			If win.CFNotSet_IsBasement Then
				' Fourth block has a single alternative: basement, loose frame and vinyl.
				win.CF_IsBasement = CustomCondition( "IsBasement", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
				win.CFNotSet_IsBasement = False
			End If
			' Unlike the other blocks, this one does not test IsForgent, so a Forgent window can
			' still match here.
			If win.CF_IsBasement Then
				If win.CFNotSet_IsLooseFrame Then
					win.CF_IsLooseFrame = CustomCondition( "IsLooseFrame", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
					win.CFNotSet_IsLooseFrame = False
				End If
				If win.CF_IsLooseFrame Then
					If win.CFNotSet_IsVinyl Then
						win.CF_IsVinyl = CustomCondition( "IsVinyl", New CustomPricingConditionParam( pmodContainer, m_iPriceBookID ) )
						win.CFNotSet_IsVinyl = False
					End If
					'fire if above condition satisfied
					bConditionSatisfied = win.CF_IsVinyl
				Else
					bConditionSatisfied = False
				End If
			Else
				bConditionSatisfied = False
			End If

			' fire pricing action if any conditions were satisfied
			If bConditionSatisfied Then
				' Initalize unit mult and per unit odds to lookup
				sUnitSize = win.QV16_Unit_PricingLookupAnswer
				sSubUnitSize = String.Empty
				' Same table as the third block: if a window matches both blocks, Base Price is
				' multiplied by the same value twice, e.g. 200 × 1.2 × 1.2 = 288.
				sLookupName = "Frame Only Multiplier - Vinyl DH\SH\DS\TPL"
				' Calculate final mult and odds values. To lookup differently pass a premod value for the Part type instead of -1 below
				iMults = DataAccess.LookupPricingAttr( sLookupName, "0", sUnitSize, sSubUnitSize, m_iPriceBookID )
				iOdds = iMults
				' Reads Base Price after any changes made by the earlier blocks for this window,
				' so this factor applies to the accumulated result.
				iOdds = iOdds * pmodContainer.GetPriceModValue("Base Price")
				pmodContainer.SetPriceModValue( "Base Price", iOdds )
				' Uses its own premod number, distinct from the third block's, so their history
				' entries can be told apart even though both use the same table.
				AddPricingHistory( "Base Price", iOdds, iWindowCtr, -1, CType(-1,SubUnitTypes), -1, "x", 87059, iMults, False)
			End If

			#End Region

		Next		'next window
	End Sub
	
End Class
