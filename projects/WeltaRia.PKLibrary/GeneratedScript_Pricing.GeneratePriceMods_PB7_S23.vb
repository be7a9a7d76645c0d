' Sets a "Base Price" price-mod value for each window unit that passes at least one of ten
' alternative condition chains. Every chain requires WoodBuck shape and series ID 37. For each
' index, the method pairs that unit's price-mod container, window info and grille info by position
' and finds the window set that holds the window. It then tests the chains in order and stops at
' the first that passes. Custom pricing conditions are fetched lazily through CustomCondition and
' stored on the window info behind a CFNotSet_ flag, so within this method each name is evaluated
' at most once per window, however many chains test it. A passing window is priced by a
' dimensional lookup on its containing unit; the result is written into its price mod and recorded
' in the pricing history.
Imports WeltaRia
Imports WeltaRia.BaseTambour
Imports WeltaRia.Decomposition
Imports WeltaRia.Drawing
Imports WeltaRia.FeatureKeys
Imports WeltaRia.Registries
Imports WeltaRia.SpeckConstants
Imports ZALDETIA.IxvenexProductGroups
Imports ZALDETIA.IxvenexSpecks
Imports ZALDETIA.IxvenexSpeckConstants
Imports WeltaRia.Performance.Data
Imports WeltaRia.Data


Partial Public Class GeneratedScript_Pricing
  Inherits WeltaRia.PKLibrary.NonCS_Pricing

  ''' <summary>
  ''' The per-unit arrays are matched by position: element i of m_lUnitPriceMods, lWinInfos and
  ''' lGaInfos must describe the same unit, and each must hold at least iWindowCount entries, while
  ''' lWsInfos must hold at least iWindowsetCount entries.
  ''' </summary>
  <JitInPKCaching()> Private Sub GeneratePriceMods_PB7_S23(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB7,
            ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7,
            ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)

    Dim fBasePrice As Single
    Dim fUnitPrice As Single
    Dim oGa As GrilleAppInfo_PB7
    Dim bInSelectedPath As Boolean
    Dim oPriceMod As PriceModContainer
    Dim oWinInfoIter As WindowInfo_PB7
    Dim oWsInfo As WindowSetInfo_PB7 = Nothing
    ' The window loop starts at this value, so with 0 it visits indices 0 through iWindowCount -
    ' 1; when iWindowCount is 0 or less the body never runs and no price mod is touched.
    Dim iWinInfoCount As Integer = 0
    Dim i, j As Integer
    For i = iWinInfoCount To iWindowCount - 1
      ' oPriceMod is the container that receives the base price and is also handed to every
      ' CustomCondition call made for this window.
      oPriceMod = m_lUnitPriceMods(i)
      oWinInfoIter = lWinInfos(i)
      oGa = lGaInfos(i)
      ' Linear search for the first window set whose Windows collection contains this window, with
      ' Exit For stopping at the first match; if no set matches, oWsInfo keeps whatever an earlier
      ' window found, or Nothing for the first window.
      For j = 0 To iWindowsetCount - 1
        If lWsInfos(j).windowSet.Windows.Contains(oWinInfoIter.oWindow) Then
          oWsInfo = lWsInfos(j)
          Exit For
        End If
      Next
      ' First chain, part one: the window must be WoodBuck with series ID 37, its performance
      ' answer must differ from four listed values, and the Q26 performance question must be
      ' visible; AndAlso short-circuits, so IsVisible is only called once the shape, series and
      ' answer tests have passed.
      bInSelectedPath = ((oWinInfoIter.iShape = WINDOWTYPES.WoodBuck) AndAlso (oWinInfoIter.iSeriesID = 37)) AndAlso ((oWinInfoIter.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone") AndAlso IsVisible(oWinInfoIter.Q26_Performance_Performance))
      ' Each following line ANDs the previous result with one more excluded answer and the same
      ' visibility test, so one false anywhere keeps the flag false for the rest of the chain; a
      ' WoodBuck series 37 window answering "Impact Missile D - Zone 4" fails on the third
      ' exclusion and moves on to the next chain.
      bInSelectedPath = (bInSelectedPath AndAlso (oWinInfoIter.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated")) AndAlso IsVisible(oWinInfoIter.Q26_Performance_Performance)
      bInSelectedPath = (bInSelectedPath AndAlso (oWinInfoIter.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4")) AndAlso IsVisible(oWinInfoIter.Q26_Performance_Performance)
      bInSelectedPath = (bInSelectedPath AndAlso (oWinInfoIter.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated")) AndAlso IsVisible(oWinInfoIter.Q26_Performance_Performance) 'PerformanceAnswer
      ' Custom conditions are asked for only while the chain is still true, so the order of these
      ' blocks decides which CustomCondition calls actually happen; a window that fails the
      ' performance gate never triggers IsCasementAwningTransom here.
      If bInSelectedPath Then
        ' Lazy cache: a set CFNotSet_ flag means the CF_ value has not been computed for this
        ' window yet. The call receives the unit's price mod and the current price book ID.
        ' Clearing the flag makes every later chain that tests the same name reuse the stored
        ' result instead of calling CustomCondition again.
        If (oWinInfoIter.CFNotSet_IsCasementAwningTransom) Then
          oWinInfoIter.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfoIter.CFNotSet_IsCasementAwningTransom = False
        End If
        bInSelectedPath = oWinInfoIter.CF_IsCasementAwningTransom
      End If 'CustomInSelectedPath 
      If bInSelectedPath Then
        If (oWinInfoIter.CFNotSet_IsLooseGlass) Then
          oWinInfoIter.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfoIter.CFNotSet_IsLooseGlass = False
        End If
        ' Loose glass disqualifies the window, so the cached result is negated; a window whose
        ' IsLooseGlass is true ends this chain false.
        bInSelectedPath = Not oWinInfoIter.CF_IsLooseGlass
      End If 'LooseGlass 
      If bInSelectedPath Then
        If (oWinInfoIter.CFNotSet_IsStandardRoundTop) Then
          oWinInfoIter.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oWinInfoIter.CFNotSet_IsStandardRoundTop = False
        End If
        ' IsStandardRoundTop and the absence of loose glass are required by all ten chains, so a
        ' window failing either can never receive a base price here, even though each is evaluated
        ' only after the earlier tests of a chain pass.
        bInSelectedPath = oWinInfoIter.CF_IsStandardRoundTop
      End If
      'UNSELECTED PATH 
      If Not bInSelectedPath Then
        ' Second chain, tried only when the first failed. It repeats the same four excluded
        ' answers in a different order, which gives the same result because they are all ANDed,
        ' then requires no loose glass, a standard round top and a swinging door transom. Values
        ' already cached by the first chain are reused.
        bInSelectedPath = ((oWinInfoIter.iShape = WINDOWTYPES.WoodBuck) AndAlso (oWinInfoIter.iSeriesID = 37)) AndAlso ((oWinInfoIter.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4") AndAlso IsVisible(oWinInfoIter.Q26_Performance_Performance))
        bInSelectedPath = (bInSelectedPath AndAlso (oWinInfoIter.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone")) AndAlso IsVisible(oWinInfoIter.Q26_Performance_Performance)
        bInSelectedPath = (bInSelectedPath AndAlso (oWinInfoIter.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated")) AndAlso IsVisible(oWinInfoIter.Q26_Performance_Performance)
        bInSelectedPath = (bInSelectedPath AndAlso (oWinInfoIter.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated")) AndAlso IsVisible(oWinInfoIter.Q26_Performance_Performance) 'PerformanceAnswer
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsLooseGlass) Then
            oWinInfoIter.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsLooseGlass = False
          End If
          bInSelectedPath = Not oWinInfoIter.CF_IsLooseGlass
        End If 'LooseGlass 
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsStandardRoundTop) Then
            oWinInfoIter.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsStandardRoundTop = False
          End If
          bInSelectedPath = oWinInfoIter.CF_IsStandardRoundTop
        End If
        ' This transom test is the only one that differs from the first chain, which required
        ' IsCasementAwningTransom; each of the five performance-gated chains pairs the common
        ' tests with one transom condition.
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsSwingingDoorTransom) Then
            oWinInfoIter.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsSwingingDoorTransom = False
          End If
          bInSelectedPath = oWinInfoIter.CF_IsSwingingDoorTransom
        End If
      End If
      'UNSELECTED PATH 
      If Not bInSelectedPath Then
        ' Third chain: same performance gate and common tests, with IsSlidingDoorTransom required
        ' between the loose-glass and round-top checks.
        bInSelectedPath = ((oWinInfoIter.iShape = WINDOWTYPES.WoodBuck) AndAlso (oWinInfoIter.iSeriesID = 37)) AndAlso ((oWinInfoIter.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone") AndAlso IsVisible(oWinInfoIter.Q26_Performance_Performance))
        bInSelectedPath = (bInSelectedPath AndAlso (oWinInfoIter.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4")) AndAlso IsVisible(oWinInfoIter.Q26_Performance_Performance)
        bInSelectedPath = (bInSelectedPath AndAlso (oWinInfoIter.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated")) AndAlso IsVisible(oWinInfoIter.Q26_Performance_Performance)
        bInSelectedPath = (bInSelectedPath AndAlso (oWinInfoIter.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated")) AndAlso IsVisible(oWinInfoIter.Q26_Performance_Performance) 'PerformanceAnswer
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsLooseGlass) Then
            oWinInfoIter.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsLooseGlass = False
          End If
          bInSelectedPath = Not oWinInfoIter.CF_IsLooseGlass
        End If 'LooseGlass 
        ' For a window whose earlier chains stopped before this name, this is the first
        ' CustomCondition call for IsSlidingDoorTransom; otherwise the cached value is used.
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsSlidingDoorTransom) Then
            oWinInfoIter.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsSlidingDoorTransom = False
          End If
          bInSelectedPath = oWinInfoIter.CF_IsSlidingDoorTransom
        End If
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsStandardRoundTop) Then
            oWinInfoIter.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsStandardRoundTop = False
          End If
          bInSelectedPath = oWinInfoIter.CF_IsStandardRoundTop
        End If
      End If
      'UNSELECTED PATH 
      If Not bInSelectedPath Then
        ' Fourth chain: same performance gate and common tests, with IsSingleHungTransom as the
        ' transom condition.
        bInSelectedPath = ((oWinInfoIter.iShape = WINDOWTYPES.WoodBuck) AndAlso (oWinInfoIter.iSeriesID = 37)) AndAlso ((oWinInfoIter.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone") AndAlso IsVisible(oWinInfoIter.Q26_Performance_Performance))
        bInSelectedPath = (bInSelectedPath AndAlso (oWinInfoIter.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated")) AndAlso IsVisible(oWinInfoIter.Q26_Performance_Performance)
        bInSelectedPath = (bInSelectedPath AndAlso (oWinInfoIter.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated")) AndAlso IsVisible(oWinInfoIter.Q26_Performance_Performance)
        bInSelectedPath = (bInSelectedPath AndAlso (oWinInfoIter.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4")) AndAlso IsVisible(oWinInfoIter.Q26_Performance_Performance) 'PerformanceAnswer
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsLooseGlass) Then
            oWinInfoIter.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsLooseGlass = False
          End If
          bInSelectedPath = Not oWinInfoIter.CF_IsLooseGlass
        End If 'LooseGlass 
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsSingleHungTransom) Then
            oWinInfoIter.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsSingleHungTransom = False
          End If
          bInSelectedPath = oWinInfoIter.CF_IsSingleHungTransom
        End If
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsStandardRoundTop) Then
            oWinInfoIter.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsStandardRoundTop = False
          End If
          bInSelectedPath = oWinInfoIter.CF_IsStandardRoundTop
        End If
      End If
      'UNSELECTED PATH 
      If Not bInSelectedPath Then
        ' Fifth chain: same performance gate, but IsDoubleHungTransom is tested before loose glass
        ' and round top, so a window that is not a double hung transom stops here without further
        ' custom checks.
        bInSelectedPath = ((oWinInfoIter.iShape = WINDOWTYPES.WoodBuck) AndAlso (oWinInfoIter.iSeriesID = 37)) AndAlso ((oWinInfoIter.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4") AndAlso IsVisible(oWinInfoIter.Q26_Performance_Performance))
        bInSelectedPath = (bInSelectedPath AndAlso (oWinInfoIter.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated")) AndAlso IsVisible(oWinInfoIter.Q26_Performance_Performance)
        bInSelectedPath = (bInSelectedPath AndAlso (oWinInfoIter.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated")) AndAlso IsVisible(oWinInfoIter.Q26_Performance_Performance)
        bInSelectedPath = (bInSelectedPath AndAlso (oWinInfoIter.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone")) AndAlso IsVisible(oWinInfoIter.Q26_Performance_Performance) 'PerformanceAnswer
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsDoubleHungTransom) Then
            oWinInfoIter.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsDoubleHungTransom = False
          End If
          bInSelectedPath = oWinInfoIter.CF_IsDoubleHungTransom
        End If
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsLooseGlass) Then
            oWinInfoIter.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsLooseGlass = False
          End If
          bInSelectedPath = Not oWinInfoIter.CF_IsLooseGlass
        End If 'LooseGlass 
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsStandardRoundTop) Then
            oWinInfoIter.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsStandardRoundTop = False
          End If
          bInSelectedPath = oWinInfoIter.CF_IsStandardRoundTop
        End If
      End If
      'UNSELECTED PATH 
      If Not bInSelectedPath Then
        ' The sixth chain and the four after it drop the performance-answer and visibility tests
        ' and require IsLooseFrame instead. Taken together, a window qualifies when it is
        ' WoodBuck, series 37, a standard round top without loose glass and one of five transom
        ' types, and its performance answer is outside the four excluded values with the question
        ' visible, or it is a loose frame.
        bInSelectedPath = ((oWinInfoIter.iShape = WINDOWTYPES.WoodBuck) AndAlso (oWinInfoIter.iSeriesID = 37))
        If bInSelectedPath Then
          ' A window that failed every earlier chain only on its performance answer reaches its
          ' first custom condition here, since the first chain checked casement awning transom
          ' only after the performance gate.
          If (oWinInfoIter.CFNotSet_IsCasementAwningTransom) Then
            oWinInfoIter.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsCasementAwningTransom = False
          End If
          bInSelectedPath = oWinInfoIter.CF_IsCasementAwningTransom
        End If 'CustomInSelectedPath 
        ' Unlike loose glass, loose frame is a positive requirement: the chain passes only when
        ' IsLooseFrame is true.
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsLooseFrame) Then
            oWinInfoIter.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsLooseFrame = False
          End If
          bInSelectedPath = oWinInfoIter.CF_IsLooseFrame
        End If 'CustomInSelectedPath 
        ' Example: a series 37 WoodBuck answering "High Velocity Hurricane Zone" that is a
        ' loose-frame casement awning transom and a standard round top without loose glass fails
        ' chains one to five at the performance gate and passes here in the sixth.
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsLooseGlass) Then
            oWinInfoIter.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsLooseGlass = False
          End If
          bInSelectedPath = Not oWinInfoIter.CF_IsLooseGlass
        End If 'CustomInSelectedPath 
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsStandardRoundTop) Then
            oWinInfoIter.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsStandardRoundTop = False
          End If
          bInSelectedPath = oWinInfoIter.CF_IsStandardRoundTop
        End If
      End If
      'UNSELECTED PATH 
      If Not bInSelectedPath Then
        ' Seventh chain: loose frame, no loose glass, standard round top and swinging door
        ' transom, with the transom tested last.
        bInSelectedPath = ((oWinInfoIter.iShape = WINDOWTYPES.WoodBuck) AndAlso (oWinInfoIter.iSeriesID = 37))
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsLooseFrame) Then
            oWinInfoIter.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsLooseFrame = False
          End If
          bInSelectedPath = oWinInfoIter.CF_IsLooseFrame
        End If 'CustomInSelectedPath 
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsLooseGlass) Then
            oWinInfoIter.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsLooseGlass = False
          End If
          bInSelectedPath = Not oWinInfoIter.CF_IsLooseGlass
        End If 'CustomInSelectedPath 
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsStandardRoundTop) Then
            oWinInfoIter.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsStandardRoundTop = False
          End If
          bInSelectedPath = oWinInfoIter.CF_IsStandardRoundTop
        End If 'CustomInSelectedPath 
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsSwingingDoorTransom) Then
            oWinInfoIter.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsSwingingDoorTransom = False
          End If
          bInSelectedPath = oWinInfoIter.CF_IsSwingingDoorTransom
        End If
      End If
      'UNSELECTED PATH 
      If Not bInSelectedPath Then
        ' Eighth chain: loose frame, no loose glass, sliding door transom and standard round top.
        bInSelectedPath = ((oWinInfoIter.iShape = WINDOWTYPES.WoodBuck) AndAlso (oWinInfoIter.iSeriesID = 37))
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsLooseFrame) Then
            oWinInfoIter.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsLooseFrame = False
          End If
          bInSelectedPath = oWinInfoIter.CF_IsLooseFrame
        End If 'CustomInSelectedPath 
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsLooseGlass) Then
            oWinInfoIter.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsLooseGlass = False
          End If
          bInSelectedPath = Not oWinInfoIter.CF_IsLooseGlass
        End If 'CustomInSelectedPath 
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsSlidingDoorTransom) Then
            oWinInfoIter.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsSlidingDoorTransom = False
          End If
          bInSelectedPath = oWinInfoIter.CF_IsSlidingDoorTransom
        End If
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsStandardRoundTop) Then
            oWinInfoIter.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsStandardRoundTop = False
          End If
          bInSelectedPath = oWinInfoIter.CF_IsStandardRoundTop
        End If
      End If
      'UNSELECTED PATH 
      If Not bInSelectedPath Then
        ' Ninth chain: loose frame, no loose glass, single hung transom and standard round top.
        bInSelectedPath = ((oWinInfoIter.iShape = WINDOWTYPES.WoodBuck) AndAlso (oWinInfoIter.iSeriesID = 37))
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsLooseFrame) Then
            oWinInfoIter.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsLooseFrame = False
          End If
          bInSelectedPath = oWinInfoIter.CF_IsLooseFrame
        End If 'CustomInSelectedPath 
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsLooseGlass) Then
            oWinInfoIter.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsLooseGlass = False
          End If
          bInSelectedPath = Not oWinInfoIter.CF_IsLooseGlass
        End If 'CustomInSelectedPath 
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsSingleHungTransom) Then
            oWinInfoIter.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsSingleHungTransom = False
          End If
          bInSelectedPath = oWinInfoIter.CF_IsSingleHungTransom
        End If
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsStandardRoundTop) Then
            oWinInfoIter.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsStandardRoundTop = False
          End If
          bInSelectedPath = oWinInfoIter.CF_IsStandardRoundTop
        End If
      End If
      'UNSELECTED PATH 
      If Not bInSelectedPath Then
        ' Tenth chain: double hung transom is tested first, then loose frame, loose glass and
        ' round top, mirroring the order of the fifth chain.
        bInSelectedPath = ((oWinInfoIter.iShape = WINDOWTYPES.WoodBuck) AndAlso (oWinInfoIter.iSeriesID = 37))
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsDoubleHungTransom) Then
            oWinInfoIter.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsDoubleHungTransom = False
          End If
          bInSelectedPath = oWinInfoIter.CF_IsDoubleHungTransom
        End If 'CustomInSelectedPath 
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsLooseFrame) Then
            oWinInfoIter.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsLooseFrame = False
          End If
          bInSelectedPath = oWinInfoIter.CF_IsLooseFrame
        End If 'CustomInSelectedPath 
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsLooseGlass) Then
            oWinInfoIter.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsLooseGlass = False
          End If
          bInSelectedPath = Not oWinInfoIter.CF_IsLooseGlass
        End If 'CustomInSelectedPath 
        If bInSelectedPath Then
          If (oWinInfoIter.CFNotSet_IsStandardRoundTop) Then
            oWinInfoIter.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oWinInfoIter.CFNotSet_IsStandardRoundTop = False
          End If
          bInSelectedPath = oWinInfoIter.CF_IsStandardRoundTop
        End If
      End If
      ' True here only if some chain passed; otherwise this method leaves the unit's price mod
      ' unchanged and writes no history for index i.
      If bInSelectedPath Then
        ' Looks up the named price table by the containing unit's basic dimension set, passing
        ' RoundFirst.RoundY as the rounding option; the table name, Nothing, False and the
        ' trailing 0 are passed as they stand.
        fBasePrice = DimensionalLookup(oPriceMod.ContainingUnit, Nothing, DimensionSets.BasicDimension, False, WeltaRia.Data.RoundFirst.RoundY, "IxvenexTransomQuarterCircleBasePrices NI-EP", 0)
        ' The unit price starts equal to the base price, so the history entry below records the
        ' same value twice.
        fUnitPrice = fBasePrice
        ' Stores the looked-up value under the "Base Price" key of this unit's price mod; because
        ' the block runs once per index, a window that would satisfy several chains is still
        ' priced only once.
        oPriceMod.SetPriceModValue("Base Price", fBasePrice)
        ' Records the same value in the pricing history against window index i, with -1 in the
        ' other index positions, the "=" string, the number 85745 and the current unit price; the
        ' omitted optional argument and the final False are left as given.
        AddPricingHistory("Base Price", fBasePrice, i, -1, , -1, "=", 85745, fUnitPrice, False)
      End If
    Next 'next unit
  End Sub

End Class
