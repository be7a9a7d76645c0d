' Adjusts two per-window price modifiers. Each window's "Square Foot" value may be scaled by a
' custom factor, and its "Perimeter Foot" amount may be added into "Base Price". For every window
' index, the matching PriceModContainer and WindowInfo_PB7 are read, and a chain of route tests
' decides whether each adjustment applies. Named custom conditions are asked through
' CustomCondition, and each answer is memoized in a CF_ field with a paired CFNotSet_ flag, so
' later tests for the same window reuse it instead of asking again. Each adjustment that applies
' is written back to the container and logged through AddPricingHistory.
Option Strict Off
Option Explicit On

Imports System

Imports ZALDETIA.DataServices.EngineeringData
Imports ZALDETIA.DataServices.CatalogDatabase
Imports ZALDETIA.DataServices.ManufacturingData
Imports ZALDETIA.DataServices.FabricationAliasSet
Imports ZALDETIA.DataServices.SupportData
Imports ZALDETIA.DataServices.Notes
Imports ZALDETIA.DataServices.Gold

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


#Region "PK Cache-In Paste-able Pricing Function"
		''' <summary>
		''' For each window the square-foot step runs before the base-price step. The base-price
		''' route starts a fresh test instead of reusing the square-foot result, so the two
		''' adjustments are decided independently. Windows are addressed by index, so
		''' m_lUnitPriceMods, lWinInfos and lGaInfos need at least iWindowCount entries at matching
		''' positions, and lWsInfos needs at least iWindowsetCount. A window count of zero or less
		''' skips the loop entirely.
		''' </summary>
		<JitInPKCaching()> _
		Private Sub GeneratePriceMods_PB7_S36(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos As WindowSetInfo_PB7(), ByVal lMullInfos As MullInfo_PB7(), ByVal lWinInfos As WindowInfo_PB7(), ByVal lGaInfos As GrilleAppInfo_PB7(), ByVal lGlassInfos As GlassInfo_PB7()(), ByVal lSlabInfos As SlabInfo_PB7()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB7()())
		  
		  '** Perimeter Base Route **
		  Dim oWindowSet As WindowSetInfo_PB7 = Nothing
		  '** Loop through all the windows **
		  Dim iWindowIdx As Integer
		  'VOPS-4677: variable declarations
		  Dim TMPRouteToTest As Boolean
		  ' tmpWinInfo carries the cached condition answers for the current window, and every
		  ' route test below reads and writes them through this variable.
		  Dim tmpWinInfo As WindowInfo_PB7
		  Dim tmpGAInfo As GrilleAppInfo_PB7
		  Dim tmpWSInfo As WindowSetInfo_PB7
		  ' Index iWindowIdx ties together the container, the window info and the grille info, so
		  ' all three must describe the same unit.
		  For iWindowIdx = 0 To iWindowCount - 1
		    ' Every price change for this window is read from and written into this container, and
		    ' the container is also handed to each custom condition and value.
		    Dim oContainer As PriceModContainer = m_lUnitPriceMods.Item(iWindowIdx)
		    '** Get objects **
		    tmpWinInfo = lWinInfos(iWindowIdx)
		    tmpGAInfo = lGaInfos(iWindowIdx)
		    ' Searches the window sets in index order for one whose Windows collection contains
		    ' this window.
		    For iWindowsetIdx As Integer = 0 To iWindowsetCount - 1
		      tmpWSInfo = lWsInfos(iWindowsetIdx)
		      ' Exit For stops at the first set that contains the window, so if a window appeared
		      ' in more than one set, the lowest index would win.
		      If tmpWSInfo.windowSet.Windows.Contains(tmpWinInfo.oWindow) Then
		        oWindowSet = lWsInfos(iWindowsetIdx)
		        Exit For
		      End If
		    Next
		    '***************************************************
		    '** PERIMETER SPECIAL SQFT - KVW - 1 *** (66) *** VOPS-4677 *** MUST COPY INTO BASE 7
		    '***************************************************
		    TMPRouteToTest = tmpWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
		    ' Each following step runs only while TMPRouteToTest is still True, so a group is an
		    ' AND chain that stops at its first failing condition, and the conditions after that
		    ' failure are never asked. The answer is cached per window: CFNotSet_X True means X
		    ' has not been asked yet, so CustomCondition is called, the answer is stored in CF_X,
		    ' and the flag is cleared.
		    If TMPRouteToTest Then
		      If tmpWinInfo.CFNotSet_IsCasementAwningPicture Then
		        ' Each custom condition gets a fresh parameter object that wraps this window's
		        ' container and the current price book ID.
		        tmpWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		        tmpWinInfo.CFNotSet_IsCasementAwningPicture = False
		      End If
		      ' First group: Oversized, casement/awning picture, not loose glass, rectangle,
		      ' vinyl, and not a pocket replacement.
		      TMPRouteToTest = tmpWinInfo.CF_IsCasementAwningPicture
		    End If
		    If TMPRouteToTest Then
		      If tmpWinInfo.CFNotSet_IsLooseGlass Then
		        tmpWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		        tmpWinInfo.CFNotSet_IsLooseGlass = False
		      End If
		      ' Negated test: a window for which IsLooseGlass answers True fails this group.
		      TMPRouteToTest = Not tmpWinInfo.CF_IsLooseGlass
		    End If
		    If TMPRouteToTest Then
		      If tmpWinInfo.CFNotSet_IsRectangle Then
		        tmpWinInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		        tmpWinInfo.CFNotSet_IsRectangle = False
		      End If
		      TMPRouteToTest = tmpWinInfo.CF_IsRectangle
		    End If
		    If TMPRouteToTest Then
		      If tmpWinInfo.CFNotSet_IsVinyl Then
		        tmpWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		        tmpWinInfo.CFNotSet_IsVinyl = False
		      End If
		      TMPRouteToTest = tmpWinInfo.CF_IsVinyl
		    End If
		    If TMPRouteToTest Then
		      If tmpWinInfo.CFNotSet_KVWPocketReplacement Then
		        tmpWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		        tmpWinInfo.CFNotSet_KVWPocketReplacement = False
		      End If
		      TMPRouteToTest = Not tmpWinInfo.CF_KVWPocketReplacement
		    End If
		    ' The groups below are alternatives. Each one is tried only while every earlier group
		    ' has failed. The first group that passes leaves TMPRouteToTest True, and all later
		    ' groups are skipped, which gives an OR over AND chains.
		    If Not TMPRouteToTest Then
		      ' Each alternative restarts from the plain string equality with "Oversized", which
		      ' fails for any other answer text.
		      TMPRouteToTest = tmpWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
		      If TMPRouteToTest Then
		        ' Conditions that an earlier group already asked come from the cache here. For
		        ' example, if group one stopped at IsCasementAwningPicture, IsLooseGlass was never
		        ' asked, so a True IsCasementAwningTransom makes this group the first to call it.
		        If tmpWinInfo.CFNotSet_IsCasementAwningTransom Then
		          tmpWinInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsCasementAwningTransom = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsCasementAwningTransom
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsLooseGlass Then
		          tmpWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsLooseGlass = False
		        End If
		        TMPRouteToTest = Not tmpWinInfo.CF_IsLooseGlass
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsRectangle Then
		          tmpWinInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsRectangle = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsRectangle
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsVinyl Then
		          tmpWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsVinyl = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsVinyl
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_KVWPocketReplacement Then
		          tmpWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_KVWPocketReplacement = False
		        End If
		        TMPRouteToTest = Not tmpWinInfo.CF_KVWPocketReplacement
		      End If
		    End If
		    ' Third alternative: the casement/awning test is replaced by IsDoubleHungStudio, and
		    ' the remaining checks are the same.
		    If Not TMPRouteToTest Then
		      TMPRouteToTest = tmpWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsDoubleHungStudio Then
		          tmpWinInfo.CF_IsDoubleHungStudio = CustomCondition("IsDoubleHungStudio", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsDoubleHungStudio = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsDoubleHungStudio
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsLooseGlass Then
		          tmpWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsLooseGlass = False
		        End If
		        TMPRouteToTest = Not tmpWinInfo.CF_IsLooseGlass
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsRectangle Then
		          tmpWinInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsRectangle = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsRectangle
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsVinyl Then
		          tmpWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsVinyl = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsVinyl
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_KVWPocketReplacement Then
		          tmpWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_KVWPocketReplacement = False
		        End If
		        TMPRouteToTest = Not tmpWinInfo.CF_KVWPocketReplacement
		      End If
		    End If
		    ' Here loose glass and rectangle are tested before IsSingleHungStudio. When an early
		    ' step fails, this order decides which CustomCondition calls are actually made.
		    If Not TMPRouteToTest Then
		      TMPRouteToTest = tmpWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsLooseGlass Then
		          tmpWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsLooseGlass = False
		        End If
		        TMPRouteToTest = Not tmpWinInfo.CF_IsLooseGlass
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsRectangle Then
		          tmpWinInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsRectangle = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsRectangle
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsSingleHungStudio Then
		          tmpWinInfo.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsSingleHungStudio = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsSingleHungStudio
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsVinyl Then
		          tmpWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsVinyl = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsVinyl
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_KVWPocketReplacement Then
		          tmpWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_KVWPocketReplacement = False
		        End If
		        TMPRouteToTest = Not tmpWinInfo.CF_KVWPocketReplacement
		      End If
		    End If
		    ' Alternative for double-hung transoms, with the same loose-glass, rectangle, vinyl
		    ' and pocket checks.
		    If Not TMPRouteToTest Then
		      TMPRouteToTest = tmpWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsDoubleHungTransom Then
		          tmpWinInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsDoubleHungTransom = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsDoubleHungTransom
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsLooseGlass Then
		          tmpWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsLooseGlass = False
		        End If
		        TMPRouteToTest = Not tmpWinInfo.CF_IsLooseGlass
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsRectangle Then
		          tmpWinInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsRectangle = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsRectangle
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsVinyl Then
		          tmpWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsVinyl = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsVinyl
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_KVWPocketReplacement Then
		          tmpWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_KVWPocketReplacement = False
		        End If
		        TMPRouteToTest = Not tmpWinInfo.CF_KVWPocketReplacement
		      End If
		    End If
		    ' Alternative for single-hung transoms; the type check sits after loose glass and
		    ' rectangle, as in the single-hung studio group.
		    If Not TMPRouteToTest Then
		      TMPRouteToTest = tmpWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsLooseGlass Then
		          tmpWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsLooseGlass = False
		        End If
		        TMPRouteToTest = Not tmpWinInfo.CF_IsLooseGlass
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsRectangle Then
		          tmpWinInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsRectangle = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsRectangle
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsSingleHungTransom Then
		          tmpWinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsSingleHungTransom = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsSingleHungTransom
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsVinyl Then
		          tmpWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsVinyl = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsVinyl
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_KVWPocketReplacement Then
		          tmpWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_KVWPocketReplacement = False
		        End If
		        TMPRouteToTest = Not tmpWinInfo.CF_KVWPocketReplacement
		      End If
		    End If
		    ' Alternative for swinging-door transoms, ordered like the single-hung transom group.
		    If Not TMPRouteToTest Then
		      TMPRouteToTest = tmpWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsLooseGlass Then
		          tmpWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsLooseGlass = False
		        End If
		        TMPRouteToTest = Not tmpWinInfo.CF_IsLooseGlass
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsRectangle Then
		          tmpWinInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsRectangle = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsRectangle
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsSwingingDoorTransom Then
		          tmpWinInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsSwingingDoorTransom = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsSwingingDoorTransom
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsVinyl Then
		          tmpWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsVinyl = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsVinyl
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_KVWPocketReplacement Then
		          tmpWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_KVWPocketReplacement = False
		        End If
		        TMPRouteToTest = Not tmpWinInfo.CF_KVWPocketReplacement
		      End If
		    End If
		    ' Last alternative that needs IsVinyl: sliding-door transoms.
		    If Not TMPRouteToTest Then
		      TMPRouteToTest = tmpWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsLooseGlass Then
		          tmpWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsLooseGlass = False
		        End If
		        TMPRouteToTest = Not tmpWinInfo.CF_IsLooseGlass
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsRectangle Then
		          tmpWinInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsRectangle = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsRectangle
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsSlidingDoorTransom Then
		          tmpWinInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsSlidingDoorTransom = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsSlidingDoorTransom
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsVinyl Then
		          tmpWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsVinyl = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsVinyl
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_KVWPocketReplacement Then
		          tmpWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_KVWPocketReplacement = False
		        End If
		        TMPRouteToTest = Not tmpWinInfo.CF_KVWPocketReplacement
		      End If
		    End If
		    ' The next three groups start from plain field checks (series 32, hinging answer "S"
		    ' on a visible hinging question, Oversized) before any custom condition. Unlike the
		    ' groups above, they do not test IsVinyl.
		    If Not TMPRouteToTest Then
		      ' AndAlso short-circuits, so IsVisible is consulted only when the series is 32 and
		      ' the hinging answer is "S".
		      TMPRouteToTest = tmpWinInfo.iSeriesID = 32 AndAlso tmpWinInfo.QV20_Unit_HingingAnswer = "S" AndAlso IsVisible(tmpWinInfo.Q20_Unit_Hinging)
		      TMPRouteToTest = TMPRouteToTest AndAlso tmpWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsAwning Then
		          tmpWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsAwning = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsAwning
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsLooseGlass Then
		          tmpWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsLooseGlass = False
		        End If
		        TMPRouteToTest = Not tmpWinInfo.CF_IsLooseGlass
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsRectangle Then
		          tmpWinInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsRectangle = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsRectangle
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_KVWPocketReplacement Then
		          tmpWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_KVWPocketReplacement = False
		        End If
		        TMPRouteToTest = Not tmpWinInfo.CF_KVWPocketReplacement
		      End If
		    End If
		    ' Same gate as the awning group, but the custom condition here is IsCasement.
		    If Not TMPRouteToTest Then
		      TMPRouteToTest = tmpWinInfo.iSeriesID = 32 AndAlso tmpWinInfo.QV20_Unit_HingingAnswer = "S" AndAlso IsVisible(tmpWinInfo.Q20_Unit_Hinging)
		      TMPRouteToTest = TMPRouteToTest AndAlso tmpWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsCasement Then
		          tmpWinInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsCasement = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsCasement
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsLooseGlass Then
		          tmpWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsLooseGlass = False
		        End If
		        TMPRouteToTest = Not tmpWinInfo.CF_IsLooseGlass
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsRectangle Then
		          tmpWinInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsRectangle = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsRectangle
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_KVWPocketReplacement Then
		          tmpWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_KVWPocketReplacement = False
		        End If
		        TMPRouteToTest = Not tmpWinInfo.CF_KVWPocketReplacement
		      End If
		    End If
		    ' Bay gate: the product type must be Bay, the series 32, and the frame width strictly
		    ' greater than 36 on a visible width field. A width of exactly 36 fails, while 37
		    ' passes.
		    If Not TMPRouteToTest Then
		      TMPRouteToTest = tmpWinInfo.iPType = ProductTypes.Bay AndAlso tmpWinInfo.iSeriesID = 32 AndAlso tmpWinInfo.DV19_FrameWidthValue > 36 AndAlso IsVisible(tmpWinInfo.D19_FrameWidthFree)
		      ' The hinging and Oversized checks are added only after the bay and width checks
		      ' pass, continuing the same short-circuit chain.
		      TMPRouteToTest = TMPRouteToTest AndAlso tmpWinInfo.QV20_Unit_HingingAnswer = "S" AndAlso IsVisible(tmpWinInfo.Q20_Unit_Hinging)
		      TMPRouteToTest = TMPRouteToTest AndAlso tmpWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsCasementBay Then
		          tmpWinInfo.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsCasementBay = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsCasementBay
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsLooseGlass Then
		          tmpWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsLooseGlass = False
		        End If
		        TMPRouteToTest = Not tmpWinInfo.CF_IsLooseGlass
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsRectangle Then
		          tmpWinInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsRectangle = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsRectangle
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_KVWPocketReplacement Then
		          tmpWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_KVWPocketReplacement = False
		        End If
		        TMPRouteToTest = Not tmpWinInfo.CF_KVWPocketReplacement
		      End If
		    End If
		    ' TMPRouteToTest is True here only if one of the eleven groups above passed.
		    If TMPRouteToTest Then
		      Dim dRetVal As Single
		      Dim dOldDelta As Single

		      ' The factor comes from the custom value routine, which receives this window's
		      ' container and the price book ID.
		      dRetVal = CustomValue("ReturnSpecialSqFtChargeKVW", New CustomPricingValueParam(oContainer, m_iPriceBookID))
		      ' dOldDelta keeps the factor itself, not the previous square-foot price, and that
		      ' factor is what goes into the history entry.
		      dOldDelta = dRetVal
		      ' Scales the container's current "Square Foot" value, so whatever value the
		      ' container holds at this point is multiplied. For example, a factor of 1.1 on 3.47
		      ' gives 3.817.
		      dRetVal *= oContainer.GetPriceModValue("Square Foot")
		      ' The product is passed to Round with a step of 0.05 and an upward direction; a
		      ' value such as 3.817 goes in as is.
		      dRetVal = Round(dRetVal, 0.05, RoundingDirections.Up)
		      ' The rounded value replaces the old square-foot modifier in the container.
		      oContainer.SetPriceModValue("Square Foot", dRetVal)
		      ' Logs the new value with the "x" operator marker, matching the multiplication, and
		      ' the factor as the delta for this window index.
		      AddPricingHistory("Square Foot", dRetVal, iWindowIdx, _
		        -1, SubUnitTypes.UNDEFINED, -1, "x", 85773, dOldDelta, _
		        True)
		    End If
		    'VOPS-4677: unrem/assign the tmproutetotest from the base route
		    If tmpWinInfo.CFNotSet_Is4500 Then
		      ' Base-price route. Is4500 is always resolved here, outside any condition, so by the
		      ' second alternative below its cached answer is always available.
		      tmpWinInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		      tmpWinInfo.CFNotSet_Is4500 = False
		    End If
		    ' TMPRouteToTest is overwritten from scratch here, so the square-foot outcome above
		    ' has no influence on the base-price decision.
		    TMPRouteToTest = Not tmpWinInfo.CF_Is4500
		    If TMPRouteToTest Then
		      If tmpWinInfo.CFNotSet_IsForgent Then
		        tmpWinInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		        tmpWinInfo.CFNotSet_IsForgent = False
		      End If
		      ' IsForgent is asked only for windows that are not 4500, and both alternatives reach
		      ' it under that same condition.
		      TMPRouteToTest = Not tmpWinInfo.CF_IsForgent
		    End If
		    If TMPRouteToTest Then
		      If tmpWinInfo.CFNotSet_IsLooseGlass Then
		        tmpWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		        tmpWinInfo.CFNotSet_IsLooseGlass = False
		      End If
		      TMPRouteToTest = Not tmpWinInfo.CF_IsLooseGlass
		    End If
		    If TMPRouteToTest Then
		      If tmpWinInfo.CFNotSet_IsSpecialRadius Then
		        tmpWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		        tmpWinInfo.CFNotSet_IsSpecialRadius = False
		      End If
		      ' The first alternative requires IsSpecialRadius; if it fails, IsVinyl is not asked
		      ' in this alternative.
		      TMPRouteToTest = tmpWinInfo.CF_IsSpecialRadius
		    End If
		    If TMPRouteToTest Then
		      If tmpWinInfo.CFNotSet_IsVinyl Then
		        tmpWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		        tmpWinInfo.CFNotSet_IsVinyl = False
		      End If
		      TMPRouteToTest = tmpWinInfo.CF_IsVinyl
		    End If
		    ' The second alternative replaces IsSpecialRadius with GeoPrice and keeps the other
		    ' checks. Consider a window that is not 4500, not Forgent, not loose glass, not
		    ' special radius, but GeoPrice. It fails at IsSpecialRadius, then passes here by
		    ' reusing the cached 4500, Forgent and loose-glass answers. IsVinyl is called only if
		    ' it was not cached earlier.
		    If Not TMPRouteToTest Then
		      If tmpWinInfo.CFNotSet_GeoPrice Then
		        tmpWinInfo.CF_GeoPrice = CustomCondition("GeoPrice", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		        tmpWinInfo.CFNotSet_GeoPrice = False
		      End If
		      ' A False GeoPrice ends the chain, leaving TMPRouteToTest False, so no base-price
		      ' change is made.
		      TMPRouteToTest = tmpWinInfo.CF_GeoPrice
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_Is4500 Then
		          tmpWinInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_Is4500 = False
		        End If
		        ' This always reads the cached answer, because Is4500 was resolved unconditionally
		        ' before the first alternative.
		        TMPRouteToTest = Not tmpWinInfo.CF_Is4500
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsForgent Then
		          tmpWinInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsForgent = False
		        End If
		        TMPRouteToTest = Not tmpWinInfo.CF_IsForgent
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsLooseGlass Then
		          tmpWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsLooseGlass = False
		        End If
		        ' Reaching this step means Is4500 and IsForgent both answered False, just as the
		        ' first alternative required before asking about loose glass, so this answer is
		        ' already cached.
		        TMPRouteToTest = Not tmpWinInfo.CF_IsLooseGlass
		      End If
		      If TMPRouteToTest Then
		        If tmpWinInfo.CFNotSet_IsVinyl Then
		          tmpWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
		          tmpWinInfo.CFNotSet_IsVinyl = False
		        End If
		        TMPRouteToTest = tmpWinInfo.CF_IsVinyl
		      End If
		    End If
		    '***************************************************
		    '** PERIMETER BASE ** (67) *** VOPS-4677 *** MUST COPY INTO BASE 7
		    '***************************************************
		    If TMPRouteToTest Then
		      ' Single arithmetic is used for the sum, so decimal amounts like 12.40 are carried
		      ' only approximately until rounding.
		      Dim dRetVal As Single
		      Dim dOldDelta As Single

		      ' dOldDelta records the perimeter amount being added, which becomes the delta in the
		      ' history entry.
		      dRetVal = oContainer.GetPriceModValue("Perimeter Foot")
		      dOldDelta = dRetVal
		      ' Adds the existing base price to the perimeter amount; for example, 12.40 plus
		      ' 250.25 gives 262.65.
		      dRetVal += oContainer.GetPriceModValue("Base Price")
		      ' The sum is passed to Round with a step of 1 and an upward direction.
		      dRetVal = Round(dRetVal, 1, RoundingDirections.Up)
		      ' The rounded total replaces the container's "Base Price" modifier.
		      oContainer.SetPriceModValue("Base Price", dRetVal)
		      ' Logs the new base price with the "+" operator marker, the perimeter amount as the
		      ' delta, and False in the final argument where the square-foot entry passes True.
		      AddPricingHistory("Base Price", dRetVal, iWindowIdx, _
		        -1, SubUnitTypes.UNDEFINED, -1, "+", 85774, dOldDelta, _
		        False)
		    End If
		  Next iWindowIdx

		End Sub
#End Region

    End Class
