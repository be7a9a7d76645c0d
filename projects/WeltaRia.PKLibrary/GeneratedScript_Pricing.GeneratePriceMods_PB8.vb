' Builds price modifications for the current windows by first wrapping each pricing source in a
' cache object, then passing those caches to seven step methods. The sources are shared state: the
' window list and window sets in m_Common, plus the mull, windowset and per-window unit price mod
' lists. Per-window caches sit in arrays indexed by window position, and glass, slab and wood
' panel caches sit in jagged arrays indexed by window and then by sub-unit.
Imports WeltaRia.PKLibrary.PKDataProviders
Imports ZALDETIA.DataAccessInterface
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.ControlChars
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    <JitInPKCaching()> Public Sub GeneratePriceMods_PB8()
        ' If there are no windows, no price mods apply here
        If m_Common.Windows.Count = 0 Then
            Return
        End If

        ' The counts are read once and passed down, so every step method sees the sizes the arrays
        ' were built with.
        Dim iNumWindows As Integer = m_Common.Windows.Count
        Dim iNumMullPMs As Integer = m_lMullPriceMods.Count
        Dim iNumWSPMs As Integer = m_lWindowsetPriceMods.Count

        ' Make various temp caching objects for values we get from the wrapping
        Dim wrap As AVSAWrapping = m_Common.Windows(0).ParentWrapping
        Dim wrapInfo As New WrapInfo_PB8(wrap)
        Dim windowSetInfo As WindowSetInfo_PB8 = Nothing
        ' With zero window sets the upper bound is -1, which gives an empty array rather than an
        ' error, so the loop below does not run. The mull array behaves the same way when there
        ' are no mull price mods.
        Dim windowSetPriceMods(m_Common.WindowSets.Count - 1) As WindowSetInfo_PB8
        Dim i As Integer
        For i = 0 To m_Common.WindowSets.Count - 1
            windowSetPriceMods(i) = New WindowSetInfo_PB8(m_Common.WindowSets(i))
        Next
        Dim mullPriceMods(iNumMullPMs - 1) As MullInfo_PB8
        Dim iMullPM As Integer
        Dim iWin As Integer
        For iMullPM = 0 To iNumMullPMs - 1
            ' Each cache wraps the containing mull, kept at the same position as its price mod in
            ' m_lMullPriceMods.
            mullPriceMods(iMullPM) = New MullInfo_PB8(m_lMullPriceMods(iMullPM).ContainingMull)
        Next iMullPM
        Dim windowPriceMods(iNumWindows - 1) As WindowInfo_PB8
        Dim grilleappPriceMods(iNumWindows - 1) As GrilleAppInfo_PB8
        Dim glassPriceMods(iNumWindows - 1)() As GlassInfo_PB8
        Dim slabPriceMods(iNumWindows - 1)() As SlabInfo_PB8
        Dim wpPriceMods(iNumWindows - 1)() As WoodPanelInfo_PB8
        Dim win As AWindow
        Dim pm As PriceModContainer
        Dim WUPM As PriceModContainer
        Dim iNumSubUnitsOfType As Integer
        Dim iSU As Integer
        For iWin = 0 To iNumWindows - 1
            win = m_Common.Windows(iWin)
            windowPriceMods(iWin) = New WindowInfo_PB8(win)
            grilleappPriceMods(iWin) = New GrilleAppInfo_PB8(win.Grilleapp)
            ' m_lUnitPriceMods is read by the same index as m_Common.Windows, so the two lists
            ' must line up one entry per window.
            WUPM = m_lUnitPriceMods(iWin)

            ' Cache pricemods for all glass on window (if any)
            iNumSubUnitsOfType = WUPM.lSubUnits(SubUnitTypes.Glass).Count
            ' A sub-unit count of zero gives an empty inner array, so every window still has a
            ' non-null row for the step methods to walk.
            ReDim glassPriceMods(iWin)(iNumSubUnitsOfType - 1)
            For iSU = 0 To iNumSubUnitsOfType - 1
                pm = WUPM.lSubUnits(SubUnitTypes.Glass)(iSU)
                ' The cache wraps the unit that owns the price mod and keeps its position in
                ' lSubUnits.
                glassPriceMods(iWin)(iSU) = New GlassInfo_PB8(pm.ContainingUnit)
            Next iSU

            ' Cache pricemods for all slabs on window (if any)
            iNumSubUnitsOfType = WUPM.lSubUnits(SubUnitTypes.eSlab).Count
            ReDim slabPriceMods(iWin)(iNumSubUnitsOfType - 1)
            For iSU = 0 To iNumSubUnitsOfType - 1
                pm = WUPM.lSubUnits(SubUnitTypes.eSlab)(iSU)
                slabPriceMods(iWin)(iSU) = New SlabInfo_PB8(pm.ContainingUnit)
            Next iSU

            ' Cache pricemods for all wood panels on window (if any)
            iNumSubUnitsOfType = WUPM.lSubUnits(SubUnitTypes.eWoodPanel).Count
            ReDim wpPriceMods(iWin)(iNumSubUnitsOfType - 1)
            For iSU = 0 To iNumSubUnitsOfType - 1
                pm = WUPM.lSubUnits(SubUnitTypes.eWoodPanel)(iSU)
                wpPriceMods(iWin)(iSU) = New WoodPanelInfo_PB8(pm.ContainingUnit)
            Next iSU
        Next iWin

        Dim bOKtoUse As Boolean = True

        If bOKtoUse Then
            ' All seven calls receive the same arrays and caches, so the objects built above are
            ' reused rather than rebuilt. S157 runs first, then S151 through S156 in ascending
            ' order.
            GeneratePriceMods_PB8_S157(iNumWindows, iNumMullPMs, iNumWSPMs, wrap, wrapInfo,
                                       windowSetPriceMods, mullPriceMods, windowPriceMods,
                                       grilleappPriceMods, glassPriceMods, slabPriceMods, wpPriceMods)
            GeneratePriceMods_PB8_S151(iNumWindows, iNumMullPMs, iNumWSPMs, wrap, wrapInfo,
                                       windowSetPriceMods, mullPriceMods, windowPriceMods,
                                       grilleappPriceMods, glassPriceMods, slabPriceMods, wpPriceMods)
            GeneratePriceMods_PB8_S152(iNumWindows, iNumMullPMs, iNumWSPMs, wrap, wrapInfo,
                                       windowSetPriceMods, mullPriceMods, windowPriceMods,
                                       grilleappPriceMods, glassPriceMods, slabPriceMods, wpPriceMods)
            GeneratePriceMods_PB8_S153(iNumWindows, iNumMullPMs, iNumWSPMs, wrap, wrapInfo,
                                       windowSetPriceMods, mullPriceMods, windowPriceMods,
                                       grilleappPriceMods, glassPriceMods, slabPriceMods, wpPriceMods)
            GeneratePriceMods_PB8_S154(iNumWindows, iNumMullPMs, iNumWSPMs, wrap, wrapInfo,
                                       windowSetPriceMods, mullPriceMods, windowPriceMods,
                                       grilleappPriceMods, glassPriceMods, slabPriceMods, wpPriceMods)
            GeneratePriceMods_PB8_S155(iNumWindows, iNumMullPMs, iNumWSPMs, wrap, wrapInfo,
                                       windowSetPriceMods, mullPriceMods, windowPriceMods,
                                       grilleappPriceMods, glassPriceMods, slabPriceMods, wpPriceMods)
            GeneratePriceMods_PB8_S156(iNumWindows, iNumMullPMs, iNumWSPMs, wrap, wrapInfo,
                                       windowSetPriceMods, mullPriceMods, windowPriceMods,
                                       grilleappPriceMods, glassPriceMods, slabPriceMods, wpPriceMods)
        End If
    End Sub
End Class
