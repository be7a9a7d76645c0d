' For each window of a unit, checks whether its door hardware answer is one of twelve listed
' choices and whether the same six custom conditions hold; when both are true, adds a looked-up
' price to that window's "Hardware" price modifier and logs the change in pricing history.
' Per-window data comes from parallel arrays indexed by window position, with m_lUnitPriceMods
' supplying the price modifier container. Each custom condition is computed once and cached on the
' WindowInfo_PB7 object through a pair of CF_ and CFNotSet_ fields, and every later rule block
' reuses the cached value. The rule blocks run in a fixed order and share one result flag, so the
' first block that succeeds ends the search and the pricing step runs at most once per window.
Partial Public Class GeneratedScript_Pricing
    Inherits WeltaRia.PKLibrary.NonCS_Pricing

    ''' <summary>
    ''' Runs the window loop from 0 to iWindowCount - 1, so a count of zero or less prices nothing.
    ''' m_lUnitPriceMods, lWinInfos and lGaInfos must each hold at least iWindowCount entries, and
    ''' lWsInfos at least iWindowsetCount, or the indexing throws. The only side effects are the
    ''' lazily filled CF_ caches on each window, the addition to the container's "Hardware" value,
    ''' and one pricing history entry for each window that matches.
    ''' </summary>
    <JitInPKCachingAttribute()> _
  Private Sub GeneratePriceMods_PB7_S106(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, _
    ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, _
    ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)

    ' Holds the looked-up amount by itself, before the container's existing "Hardware" value is
    ' added. AddPricingHistory receives it as the "before" figure.
    Dim dUnitPriceModValueBefore As Single
    ' Holds the looked-up amount plus the container's existing "Hardware" value; this total is
    ' written back to the container and logged.
    Dim dUnitPriceModValueAfter As Single
    ' Filled from lGaInfos(k) for every window, so lGaInfos must be at least as long as the window
    ' count even though the pricing step below does not use the value.
    Dim oCurGrilleAppInfo As GrilleAppInfo_PB7
    ' Despite the i prefix this is a String that holds the window's current door hardware answer
    ' text, which is passed to the price lookup.
    Dim iCurQ112_HardwareAccessories_DoorHardwareAnswer As String
    ' Grouped answer text for the lookup; the pricing step always sets it to String.Empty.
    Dim iCurQ112_HardwareAccessories_DoorHardwareAnswerGrouped As String
    ' Group lead answer text for the lookup; the pricing step also always sets it to String.Empty.
    Dim iCurQ112_HardwareAccessories_DoorHardwareAnswerGroupLeadAnswer As String
    ' Carries the result of the rule block being tested. Each block after the first runs only
    ' while this is False, so once a block sets it True it stays True for the rest of the window
    ' and triggers the pricing step.
    Dim booIfResult As Boolean
    ' The price modifier container for window k. It is passed into every CustomCondition call and
    ' is the object whose "Hardware" value is increased.
    Dim oCurPriceModContainer As PriceModContainer
    ' The WindowInfo_PB7 for window k. It supplies the answer text and visibility question and
    ' also stores the cached condition results.
    Dim oCurWindowInfo As WindowInfo_PB7
    ' Set to Nothing only once, before the window loop. When no windowset contains the current
    ' window, it keeps the value found for the previous window, or Nothing for the first window.
    Dim oCurWindowSetInfo As WindowSetInfo_PB7 = Nothing
    ' k indexes m_lUnitPriceMods, lWinInfos and lGaInfos together, so these arrays must be aligned
    ' by window position.
    For k As Integer = 0 To iWindowCount - 1
      ' populate some vars specific to the current window
      oCurPriceModContainer = m_lUnitPriceMods(k)
      oCurWindowInfo = lWinInfos(k)
      ' Read for every window; an array shorter than iWindowCount throws here.
      oCurGrilleAppInfo = lGaInfos(k)

      ' find the current windowset on the current window (needed for backwards compatibility 
      ' CF_Is methods)
      For l As Integer = 0 To iWindowsetCount - 1
        ' Scans the windowsets in array order and keeps the first one whose Windows collection
        ' contains this window. Exit For stops the scan, so a window listed in two sets resolves
        ' to the earlier set.
        If lWsInfos(l).windowSet.Windows.Contains(oCurWindowInfo.oWindow) Then
          oCurWindowSetInfo = lWsInfos(l)
          Exit For
        End If
      Next

      ' #404 Multi - Point Prep  (built)
      'RULE#: BAOCTM00008291   Created: 07/06/2008   Modified: 02/29/2011
      ' Defect #: 00072166 - Removed "Aluminum" criteria (Reference defect #00072078)
      ' #404 Multi - Point Prep
      booIfResult = (oCurWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(oCurWindowInfo.Q112_HardwareAccessories_DoorHardware))
      ' First rule: the answer must equal "Multi-Point Prep" and the hardware question must be
      ' visible. AndAlso calls IsVisible only when the text matches. A Nothing answer compares as
      ' an empty string in Visual Basic, so it fails here rather than throwing.
      If booIfResult Then
        ' Lazy cache: a True CFNotSet_ flag means the condition has not been computed for this
        ' window yet. The value is computed once by name, stored in CF_, and the flag is cleared
        ' so every later block reuses the stored value instead of calling CustomCondition again.
        If oCurWindowInfo.CFNotSet_IsComponentPartsSillOnly Then
          ' CustomCondition evaluates the named condition against a new parameter object that
          ' carries this window's container and the class's price book ID.
          oCurWindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
          oCurWindowInfo.CFNotSet_IsComponentPartsSillOnly = False
        End If
        ' The rule needs the window not to be sill-only component parts, so a True cached value
        ' makes the rule fail.
        booIfResult = Not oCurWindowInfo.CF_IsComponentPartsSillOnly
      End If
      ' Reached only if the earlier checks passed. When a check fails, the remaining conditions
      ' are never evaluated for this block, and their CustomCondition calls are skipped unless a
      ' later block needs them.
      If booIfResult Then
        If oCurWindowInfo.CFNotSet_IsFourWide Then
          oCurWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
          oCurWindowInfo.CFNotSet_IsFourWide = False
        End If
        ' Unlike the previous check, this one must be True: the window has to be four-wide.
        booIfResult = oCurWindowInfo.CF_IsFourWide
      End If
      If booIfResult Then
        If oCurWindowInfo.CFNotSet_IsLooseAstragal Then
          oCurWindowInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
          oCurWindowInfo.CFNotSet_IsLooseAstragal = False
        End If
        ' A loose astragal makes the rule fail.
        booIfResult = Not oCurWindowInfo.CF_IsLooseAstragal
      End If
      If booIfResult Then
        If oCurWindowInfo.CFNotSet_IsLooseSash Then
          oCurWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
          oCurWindowInfo.CFNotSet_IsLooseSash = False
        End If
        ' A loose sash makes the rule fail.
        booIfResult = Not oCurWindowInfo.CF_IsLooseSash
      End If
      If booIfResult Then
        If oCurWindowInfo.CFNotSet_IsSlidingDoor Then
          oCurWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
          oCurWindowInfo.CFNotSet_IsSlidingDoor = False
        End If
        ' The window has to be a sliding door; this is the second of the two positive conditions.
        booIfResult = oCurWindowInfo.CF_IsSlidingDoor
      End If
      If booIfResult Then
        If oCurWindowInfo.CFNotSet_IsVinyl Then
          oCurWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
          oCurWindowInfo.CFNotSet_IsVinyl = False
        End If
        ' A vinyl window makes the rule fail. Example: a visible "Multi-Point Prep" answer on a
        ' four-wide sliding door that is not sill-only, not a loose astragal or sash, and not
        ' vinyl leaves booIfResult True, so every later block is skipped.
        booIfResult = Not oCurWindowInfo.CF_IsVinyl
      End If

      ' #406 No Lock - No Prep  (built)
      'RULE#: BAOCTM00015641   Created: 07/02/2010   Modified: 02/07/2011
      ' Defect #: 00071235 - Rules with lock works for Windows & Doors (aluminum) (Reference defect #00070812)
      ' Rule BAOCTM00015641.vb
      ' Rule BAOCTM00015641_20092051648167589.vb
      ' Rule BAOCTM00015641_20092051716394869.vb
      ' #406 No Lock - No Prep
      If Not booIfResult Then
        ' Second rule: the answer must be "No Lock - No Prep", the question must be visible, and
        ' iSeriesID must not be 29. No other block checks the series. A window whose first-block
        ' answer matched but whose condition failed arrives here and fails on the text comparison.
        booIfResult = (oCurWindowInfo.iSeriesID <> 29 AndAlso oCurWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "No Lock - No Prep" AndAlso IsVisible(oCurWindowInfo.Q112_HardwareAccessories_DoorHardware))
        If booIfResult Then
          ' If the first block already computed the sill-only condition, the flag is already False
          ' and the cached value is used without another CustomCondition call.
          If oCurWindowInfo.CFNotSet_IsComponentPartsSillOnly Then
            oCurWindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsComponentPartsSillOnly = False
          End If
          ' The same six conditions with the same polarity as the first block follow, so only the
          ' answer text and the series check set this block apart.
          booIfResult = Not oCurWindowInfo.CF_IsComponentPartsSillOnly
        End If
        If booIfResult Then
          ' Four-wide is computed here only if no earlier block reached this check for this
          ' window.
          If oCurWindowInfo.CFNotSet_IsFourWide Then
            oCurWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsFourWide = False
          End If
          ' Must be four-wide.
          booIfResult = oCurWindowInfo.CF_IsFourWide
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsLooseAstragal Then
            oCurWindowInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsLooseAstragal = False
          End If
          ' Must not be a loose astragal.
          booIfResult = Not oCurWindowInfo.CF_IsLooseAstragal
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsLooseSash Then
            oCurWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsLooseSash = False
          End If
          ' Must not be a loose sash.
          booIfResult = Not oCurWindowInfo.CF_IsLooseSash
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsSlidingDoor Then
            oCurWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsSlidingDoor = False
          End If
          ' Must be a sliding door.
          booIfResult = oCurWindowInfo.CF_IsSlidingDoor
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsVinyl Then
            oCurWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsVinyl = False
          End If
          ' Must not be vinyl; when this leaves booIfResult True, the window is priced from the
          ' "No Lock - No Prep" answer.
          booIfResult = Not oCurWindowInfo.CF_IsVinyl
        End If
      End If

      ' #403 Single Point Prep  (built)
      'RULE#: BAOCTM00025880   Created: 02/07/2011   Modified: 02/10/2011
      ' Defect #: NA
      ' #403 Single Point Prep
      If Not booIfResult Then
        ' Third rule: the answer must be "Single Point Prep" with the question visible. It has no
        ' series restriction.
        booIfResult = (oCurWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep" AndAlso IsVisible(oCurWindowInfo.Q112_HardwareAccessories_DoorHardware))
        If booIfResult Then
          ' By this point some of these conditions may already be cached from the earlier blocks,
          ' depending on how far those blocks got.
          If oCurWindowInfo.CFNotSet_IsComponentPartsSillOnly Then
            oCurWindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsComponentPartsSillOnly = False
          End If
          ' The conditions are identical to the other blocks, so for a given window they give the
          ' same result in every block. Only the answer comparison can let a later block succeed
          ' where an earlier one failed.
          booIfResult = Not oCurWindowInfo.CF_IsComponentPartsSillOnly
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsFourWide Then
            oCurWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsFourWide = False
          End If
          ' Must be four-wide.
          booIfResult = oCurWindowInfo.CF_IsFourWide
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsLooseAstragal Then
            oCurWindowInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsLooseAstragal = False
          End If
          ' Must not be a loose astragal.
          booIfResult = Not oCurWindowInfo.CF_IsLooseAstragal
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsLooseSash Then
            oCurWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsLooseSash = False
          End If
          ' Must not be a loose sash.
          booIfResult = Not oCurWindowInfo.CF_IsLooseSash
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsSlidingDoor Then
            oCurWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsSlidingDoor = False
          End If
          ' Must be a sliding door.
          booIfResult = oCurWindowInfo.CF_IsSlidingDoor
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsVinyl Then
            oCurWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsVinyl = False
          End If
          ' Must not be vinyl.
          booIfResult = Not oCurWindowInfo.CF_IsVinyl
        End If
      End If

      '#404 Multi-Point Prep  (built)
      'RULE#: BAOCTM00036249   Created: 09/07/2012   Modified: 10/29/2012
      ' Defect #: 00084640 conversion from mpp to quickfings "404 multi-point prep"
      ' #404 Multi - Point Prep
      If Not booIfResult Then
        ' Fourth rule: the answer must be exactly "#404 Multi-Point Prep", with the prefix.
        ' Because equality is exact, this block matches a different stored answer from the first
        ' block's "Multi-Point Prep", and each answer can only succeed in its own block.
        booIfResult = (oCurWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "#404 Multi-Point Prep" AndAlso IsVisible(oCurWindowInfo.Q112_HardwareAccessories_DoorHardware))
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsComponentPartsSillOnly Then
            oCurWindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsComponentPartsSillOnly = False
          End If
          ' Must not be sill-only component parts.
          booIfResult = Not oCurWindowInfo.CF_IsComponentPartsSillOnly
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsFourWide Then
            oCurWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsFourWide = False
          End If
          ' Must be four-wide.
          booIfResult = oCurWindowInfo.CF_IsFourWide
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsLooseAstragal Then
            oCurWindowInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsLooseAstragal = False
          End If
          ' Must not be a loose astragal.
          booIfResult = Not oCurWindowInfo.CF_IsLooseAstragal
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsLooseSash Then
            oCurWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsLooseSash = False
          End If
          ' Must not be a loose sash.
          booIfResult = Not oCurWindowInfo.CF_IsLooseSash
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsSlidingDoor Then
            oCurWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsSlidingDoor = False
          End If
          ' Must be a sliding door.
          booIfResult = oCurWindowInfo.CF_IsSlidingDoor
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsVinyl Then
            oCurWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsVinyl = False
          End If
          ' Must not be vinyl.
          booIfResult = Not oCurWindowInfo.CF_IsVinyl
        End If
      End If

      ' Allure Single Point Lock w/ Guts Only  (built)
      'RULE#: BAOCTM00030741   Created: 11/15/2011   Modified: 09/12/2012
      ' Defect #: 00081781
      ' Allure Single Point Lock w/ Guts Only
      If Not booIfResult Then
        ' Fifth rule: tests the next literal answer with the same visibility check. Because the
        ' answer strings differ, at most one of these comparisons can be True for a given window.
        booIfResult = (oCurWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Allure Single Point Lock w/ Guts Only" AndAlso IsVisible(oCurWindowInfo.Q112_HardwareAccessories_DoorHardware))
        If booIfResult Then
          ' Reuses the cached sill-only result if an earlier block computed it.
          If oCurWindowInfo.CFNotSet_IsComponentPartsSillOnly Then
            oCurWindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsComponentPartsSillOnly = False
          End If
          ' Must not be sill-only component parts.
          booIfResult = Not oCurWindowInfo.CF_IsComponentPartsSillOnly
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsFourWide Then
            oCurWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsFourWide = False
          End If
          ' Must be four-wide.
          booIfResult = oCurWindowInfo.CF_IsFourWide
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsLooseAstragal Then
            oCurWindowInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsLooseAstragal = False
          End If
          ' Must not be a loose astragal.
          booIfResult = Not oCurWindowInfo.CF_IsLooseAstragal
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsLooseSash Then
            oCurWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsLooseSash = False
          End If
          ' Must not be a loose sash.
          booIfResult = Not oCurWindowInfo.CF_IsLooseSash
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsSlidingDoor Then
            oCurWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsSlidingDoor = False
          End If
          ' Must be a sliding door.
          booIfResult = oCurWindowInfo.CF_IsSlidingDoor
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsVinyl Then
            oCurWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsVinyl = False
          End If
          ' Must not be vinyl.
          booIfResult = Not oCurWindowInfo.CF_IsVinyl
        End If
      End If

      ' Allure Single Point Prep  (built)
      'RULE#: BAOCTM00029754   Created: 08/22/2011   Modified: 08/23/2011
      ' Defect #: NA
      ' ZZZ Allure Single Point Prep
      If Not booIfResult Then
        ' Sixth rule: another single-point prep answer with the same visibility check and the same
        ' six conditions.
        booIfResult = (oCurWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Allure Single Point Prep" AndAlso IsVisible(oCurWindowInfo.Q112_HardwareAccessories_DoorHardware))
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsComponentPartsSillOnly Then
            oCurWindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsComponentPartsSillOnly = False
          End If
          ' Must not be sill-only component parts.
          booIfResult = Not oCurWindowInfo.CF_IsComponentPartsSillOnly
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsFourWide Then
            oCurWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsFourWide = False
          End If
          ' Must be four-wide.
          booIfResult = oCurWindowInfo.CF_IsFourWide
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsLooseAstragal Then
            oCurWindowInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsLooseAstragal = False
          End If
          ' Must not be a loose astragal.
          booIfResult = Not oCurWindowInfo.CF_IsLooseAstragal
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsLooseSash Then
            oCurWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsLooseSash = False
          End If
          ' Must not be a loose sash.
          booIfResult = Not oCurWindowInfo.CF_IsLooseSash
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsSlidingDoor Then
            oCurWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsSlidingDoor = False
          End If
          ' Must be a sliding door.
          booIfResult = oCurWindowInfo.CF_IsSlidingDoor
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsVinyl Then
            oCurWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsVinyl = False
          End If
          ' Must not be vinyl.
          booIfResult = Not oCurWindowInfo.CF_IsVinyl
        End If
      End If

      ' C Handle Single Point Prep  (built)
      'RULE#: BAOCTM00035315   Created: 07/01/2012   Modified: 07/02/2012
      ' Defect #: NA
      ' C Handle Single Point Prep
      If Not booIfResult Then
        ' Seventh rule: the answer must be "C Handle Single Point Prep" with the question visible.
        booIfResult = (oCurWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "C Handle Single Point Prep" AndAlso IsVisible(oCurWindowInfo.Q112_HardwareAccessories_DoorHardware))
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsComponentPartsSillOnly Then
            oCurWindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsComponentPartsSillOnly = False
          End If
          ' Must not be sill-only component parts.
          booIfResult = Not oCurWindowInfo.CF_IsComponentPartsSillOnly
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsFourWide Then
            oCurWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsFourWide = False
          End If
          ' Must be four-wide.
          booIfResult = oCurWindowInfo.CF_IsFourWide
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsLooseAstragal Then
            oCurWindowInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsLooseAstragal = False
          End If
          ' Must not be a loose astragal.
          booIfResult = Not oCurWindowInfo.CF_IsLooseAstragal
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsLooseSash Then
            oCurWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsLooseSash = False
          End If
          ' Must not be a loose sash.
          booIfResult = Not oCurWindowInfo.CF_IsLooseSash
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsSlidingDoor Then
            oCurWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsSlidingDoor = False
          End If
          ' Must be a sliding door.
          booIfResult = oCurWindowInfo.CF_IsSlidingDoor
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsVinyl Then
            oCurWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsVinyl = False
          End If
          ' Must not be vinyl.
          booIfResult = Not oCurWindowInfo.CF_IsVinyl
        End If
      End If

      '#401 Dallas Multi-Point Prep  (built)
      'RULE#: BAOCTM00028117   Created: 04/27/2011   Modified: 07/14/2011
      ' Defect #:NA
      '#401 Dallas Multi-Point Prep
      If Not booIfResult Then
        ' Eighth rule: tests a multi-point prep answer text with the same visibility check. The
        ' literal has no "#401" prefix even though the heading comment above shows one.
        booIfResult = (oCurWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dallas Multi-Point Prep" AndAlso IsVisible(oCurWindowInfo.Q112_HardwareAccessories_DoorHardware))
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsComponentPartsSillOnly Then
            oCurWindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsComponentPartsSillOnly = False
          End If
          ' Must not be sill-only component parts.
          booIfResult = Not oCurWindowInfo.CF_IsComponentPartsSillOnly
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsFourWide Then
            oCurWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsFourWide = False
          End If
          ' Must be four-wide.
          booIfResult = oCurWindowInfo.CF_IsFourWide
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsLooseAstragal Then
            oCurWindowInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsLooseAstragal = False
          End If
          ' Must not be a loose astragal.
          booIfResult = Not oCurWindowInfo.CF_IsLooseAstragal
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsLooseSash Then
            oCurWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsLooseSash = False
          End If
          ' Must not be a loose sash.
          booIfResult = Not oCurWindowInfo.CF_IsLooseSash
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsSlidingDoor Then
            oCurWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsSlidingDoor = False
          End If
          ' Must be a sliding door.
          booIfResult = oCurWindowInfo.CF_IsSlidingDoor
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsVinyl Then
            oCurWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsVinyl = False
          End If
          ' Must not be vinyl.
          booIfResult = Not oCurWindowInfo.CF_IsVinyl
        End If
      End If

      '#302 Dual Point Flush Pull Prep  (built)
      'RULE#: BAOCTM00029389   Created: 07/21/2011   Modified: 02/29/2012
      ' Defect #: 00078706
      '#302 Dual Point Flush Pull Prep
      If Not booIfResult Then
        ' Ninth rule: the answer must be "Dual Point Flush Pull Prep" with the question visible.
        ' As with the other literals, the "#302" in the heading is not part of the compared text.
        booIfResult = (oCurWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dual Point Flush Pull Prep" AndAlso IsVisible(oCurWindowInfo.Q112_HardwareAccessories_DoorHardware))
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsComponentPartsSillOnly Then
            oCurWindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsComponentPartsSillOnly = False
          End If
          ' Must not be sill-only component parts.
          booIfResult = Not oCurWindowInfo.CF_IsComponentPartsSillOnly
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsFourWide Then
            oCurWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsFourWide = False
          End If
          ' Must be four-wide.
          booIfResult = oCurWindowInfo.CF_IsFourWide
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsLooseAstragal Then
            oCurWindowInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsLooseAstragal = False
          End If
          ' Must not be a loose astragal.
          booIfResult = Not oCurWindowInfo.CF_IsLooseAstragal
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsLooseSash Then
            oCurWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsLooseSash = False
          End If
          ' Must not be a loose sash.
          booIfResult = Not oCurWindowInfo.CF_IsLooseSash
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsSlidingDoor Then
            oCurWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsSlidingDoor = False
          End If
          ' Must be a sliding door.
          booIfResult = oCurWindowInfo.CF_IsSlidingDoor
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsVinyl Then
            oCurWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsVinyl = False
          End If
          ' Must not be vinyl.
          booIfResult = Not oCurWindowInfo.CF_IsVinyl
        End If
      End If

      ' Madison Dual Point Prep  (built)
      'RULE#: COM1701   Created: N/A   Modified: 11/08/2011
      ' Defect #: NA
      ' Madison Dual Point Prep
      If Not booIfResult Then
        ' Tenth rule: tests a dual point prep answer text with the same visibility check and the
        ' same six conditions.
        booIfResult = (oCurWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Madison Dual Point Prep" AndAlso IsVisible(oCurWindowInfo.Q112_HardwareAccessories_DoorHardware))
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsComponentPartsSillOnly Then
            oCurWindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsComponentPartsSillOnly = False
          End If
          ' Must not be sill-only component parts.
          booIfResult = Not oCurWindowInfo.CF_IsComponentPartsSillOnly
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsFourWide Then
            oCurWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsFourWide = False
          End If
          ' Must be four-wide.
          booIfResult = oCurWindowInfo.CF_IsFourWide
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsLooseAstragal Then
            oCurWindowInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsLooseAstragal = False
          End If
          ' Must not be a loose astragal.
          booIfResult = Not oCurWindowInfo.CF_IsLooseAstragal
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsLooseSash Then
            oCurWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsLooseSash = False
          End If
          ' Must not be a loose sash.
          booIfResult = Not oCurWindowInfo.CF_IsLooseSash
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsSlidingDoor Then
            oCurWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsSlidingDoor = False
          End If
          ' Must be a sliding door.
          booIfResult = oCurWindowInfo.CF_IsSlidingDoor
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsVinyl Then
            oCurWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsVinyl = False
          End If
          ' Must not be vinyl.
          booIfResult = Not oCurWindowInfo.CF_IsVinyl
        End If
      End If

      '#402 Square Single Point Lock w/ Guts Only  (built)
      'RULE#: COM1423   Created: N/A   Modified: 04/29/2011
      ' Defect #: NA
      '#402 Square Single Point Lock w/ Guts Only
      If Not booIfResult Then
        ' Eleventh rule: the answer must be "Square Single Point Lock w/ Guts Only" with the
        ' question visible.
        booIfResult = (oCurWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Single Point Lock w/ Guts Only" AndAlso IsVisible(oCurWindowInfo.Q112_HardwareAccessories_DoorHardware))
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsComponentPartsSillOnly Then
            oCurWindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsComponentPartsSillOnly = False
          End If
          ' Must not be sill-only component parts.
          booIfResult = Not oCurWindowInfo.CF_IsComponentPartsSillOnly
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsFourWide Then
            oCurWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsFourWide = False
          End If
          ' Must be four-wide.
          booIfResult = oCurWindowInfo.CF_IsFourWide
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsLooseAstragal Then
            oCurWindowInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsLooseAstragal = False
          End If
          ' Must not be a loose astragal.
          booIfResult = Not oCurWindowInfo.CF_IsLooseAstragal
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsLooseSash Then
            oCurWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsLooseSash = False
          End If
          ' Must not be a loose sash.
          booIfResult = Not oCurWindowInfo.CF_IsLooseSash
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsSlidingDoor Then
            oCurWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsSlidingDoor = False
          End If
          ' Must be a sliding door.
          booIfResult = oCurWindowInfo.CF_IsSlidingDoor
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsVinyl Then
            oCurWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsVinyl = False
          End If
          ' Must not be vinyl.
          booIfResult = Not oCurWindowInfo.CF_IsVinyl
        End If
      End If

      '#401 Single Point Prep  (built)
      'RULE#: COM1421   Created: N/A   Modified: 10/29/2012
      ' Defect #: NA
      If Not booIfResult Then
        ' Twelfth and last rule: the code compares against "Square Single Point Prep", not the
        ' "Single Point Prep" text in the heading above. If this block also fails, booIfResult
        ' stays False and the window gets no hardware price.
        booIfResult = (oCurWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Single Point Prep" AndAlso IsVisible(oCurWindowInfo.Q112_HardwareAccessories_DoorHardware))
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsComponentPartsSillOnly Then
            oCurWindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsComponentPartsSillOnly = False
          End If
          ' Must not be sill-only component parts.
          booIfResult = Not oCurWindowInfo.CF_IsComponentPartsSillOnly
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsFourWide Then
            oCurWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsFourWide = False
          End If
          ' Must be four-wide.
          booIfResult = oCurWindowInfo.CF_IsFourWide
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsLooseAstragal Then
            oCurWindowInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsLooseAstragal = False
          End If
          ' Must not be a loose astragal.
          booIfResult = Not oCurWindowInfo.CF_IsLooseAstragal
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsLooseSash Then
            oCurWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsLooseSash = False
          End If
          ' Must not be a loose sash.
          booIfResult = Not oCurWindowInfo.CF_IsLooseSash
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsSlidingDoor Then
            oCurWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsSlidingDoor = False
          End If
          ' Must be a sliding door.
          booIfResult = oCurWindowInfo.CF_IsSlidingDoor
        End If
        If booIfResult Then
          If oCurWindowInfo.CFNotSet_IsVinyl Then
            oCurWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oCurPriceModContainer, m_iPriceBookID))
            oCurWindowInfo.CFNotSet_IsVinyl = False
          End If
          ' Must not be vinyl; this is the final condition that can enable pricing.
          booIfResult = Not oCurWindowInfo.CF_IsVinyl
        End If
      End If

      ' Runs at most once per window because all twelve blocks share booIfResult. It prices from
      ' whatever answer text the window holds, which is one of the twelve literals, since only a
      ' matching comparison can set the flag.
      If booIfResult Then
        ' establish vars specific to the current row
        'get the current AttributeAnswer text (and grouped answer text if applicable)
        iCurQ112_HardwareAccessories_DoorHardwareAnswer = oCurWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer
        ' The grouped answer and the group lead answer are both passed to the lookup as
        ' String.Empty, so the lookup uses only the plain answer text.
        iCurQ112_HardwareAccessories_DoorHardwareAnswerGrouped = String.Empty
        iCurQ112_HardwareAccessories_DoorHardwareAnswerGroupLeadAnswer = String.Empty

        ' Looks up a Single price for pricing attribute "1743" in the current price book, keyed by
        ' the answer text. Argument order is group lead answer, attribute ID, answer, grouped
        ' answer, price book.
        dUnitPriceModValueAfter = Me.DataAccess.LookupPricingAttr(iCurQ112_HardwareAccessories_DoorHardwareAnswerGroupLeadAnswer, "1743", iCurQ112_HardwareAccessories_DoorHardwareAnswer, iCurQ112_HardwareAccessories_DoorHardwareAnswerGrouped, m_iPriceBookID)

        ' Records the looked-up amount alone before it is combined with the container's current
        ' value.
        dUnitPriceModValueBefore = dUnitPriceModValueAfter
        ' Adds the container's existing "Hardware" value. Example: a lookup of 25 with an existing
        ' Hardware value of 10 gives before = 25 and after = 35.
        dUnitPriceModValueAfter += oCurPriceModContainer.GetPriceModValue("Hardware")
        ' Writes the total back. Any amounts other code has already added to "Hardware" are kept,
        ' because this step adds to the existing value instead of replacing it.
        oCurPriceModContainer.SetPriceModValue("Hardware", dUnitPriceModValueAfter)
        ' Logs the "Hardware" change with the new total, the window index k as a Single, three -1
        ' values (one cast to WeltaRia.SubUnitTypes), the "+" operator, the fixed ID 86136, the
        ' looked-up amount as the before figure, and False. In the example above it logs 35 with a
        ' before figure of 25.
        AddPricingHistory("Hardware", dUnitPriceModValueAfter, CType(k, Single), CType(-1, Single), CType(-1, WeltaRia.SubUnitTypes), CType(-1, Single), "+", 86136, dUnitPriceModValueBefore, False)
      End If
    Next
  End Sub

End Class
