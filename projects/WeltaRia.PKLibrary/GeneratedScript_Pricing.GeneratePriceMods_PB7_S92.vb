' Adds a hardware price adder to each window's unit price modifications when its door hardware and
' handle answers match one of eleven accepted combinations and its custom product conditions
' agree. For each window index the method takes the price-mod container, window info and grille
' app info from arrays read at the same index. It then finds the first window set that holds the
' window and tries the rule blocks in order until one passes. Custom conditions are asked through
' CustomCondition only when a block reaches them, and the answer is cached on the window info with
' a CFNotSet_ flag so later blocks reuse it. When a block passes, the amount looked up from a
' pricing table keyed by the door hardware answer is added to the container's Hardware value and
' recorded with AddPricingHistory.
Imports System.Math
Imports WeltaRia.PKLibrary.VistaMath


Partial Public Class GeneratedScript_Pricing
  Inherits NonCS_Pricing


  ''' <summary>
  ''' iWindowCount and iWindowsetCount bound the two loops, so m_lUnitPriceMods, lWinInfos and
  ''' lGaInfos need at least iWindowCount entries and lWsInfos at least iWindowsetCount. With an
  ''' iWindowCount of zero the outer loop does not run and nothing is priced.
  ''' </summary>
  <WeltaRia.JitInPKCaching()> _
  Private Sub GeneratePriceMods_PB7_S92(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, _
                       ByVal wrapProps As WrapInfo_PB7, _
                       ByVal lWsInfos() As WindowSetInfo_PB7, _
                       ByVal lMullInfos() As MullInfo_PB7, _
                       ByVal lWinInfos() As WindowInfo_PB7, _
                       ByVal lGaInfos() As GrilleAppInfo_PB7, _
                       ByVal lGlassInfos()() As GlassInfo_PB7, _
                       ByVal lSlabInfos()() As SlabInfo_PB7, _
                       ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)


    ' Running adder for the Hardware bucket: it starts as the table lookup, then the container's
    ' existing Hardware value is added before the sum is stored back.
    Dim dUnitPriceAdd As Single
    ' Keeps the raw table amount on its own, taken before the existing value is added, so the
    ' history entry can show both the contribution and the new total.
    Dim dPrice As Single

    Dim oGaInfo As GrilleAppInfo_PB7

    ' Primary lookup key, set to the window's door hardware answer, so each accepted hardware text
    ' selects its own row.
    Dim sPointSearch As String
    ' Secondary lookup key, left empty for this adder.
    Dim sSecondarySearch As String
    ' Name of the pricing table that LookupPricingAttr reads; it is fixed for this adder.
    Dim sOutput As String
    ' Becomes True once any rule block matches for the current window. Each later block runs only
    ' while it is still False, so the blocks act as an OR of ANDed conditions and the first match
    ' wins.
    Dim bPriceAvailable As Boolean

    ' PERF: Moved declaration of loop variable outside of loops
    Dim lPriceModIndex As Integer

    ' Per-window price-mod container. It is passed to every CustomCondition call as context and
    ' receives the Hardware adder when a block passes.
    Dim oPriceMod As NonCS_Pricing.PriceModContainer

    Dim oSelWinInfo As WindowInfo_PB7
    ' Window set that contains the current window. It is declared outside the window loop, so it
    ' changes only when a set matches.
    Dim oSelWs As WindowSetInfo_PB7 = Nothing



    'remember that an accurate accounting of price is made for each window.
    For lPriceModIndex = 0 To iWindowCount - 1

      ' m_lUnitPriceMods, lWinInfos and lGaInfos are all read at lPriceModIndex, so they must list
      ' the same windows in the same order.
      oPriceMod = m_lUnitPriceMods(lPriceModIndex)

      oSelWinInfo = lWinInfos(lPriceModIndex) 'window info is tied to the root collection of windows from the wrap
      oGaInfo = lGaInfos(lPriceModIndex)

      Dim lWindowsetIndex As Integer

      'each window is tied back to its window set so we know through which group it was quoted
      'this is a way in which the "groups" can carry extension info
      'we look through the window sets until we find the selected window
      'then we break our search and keep the oSelWs in a state which
      'matches the selected window.
      For lWindowsetIndex = 0 To iWindowsetCount - 1
        ' Contains tests whether the window object itself is in the set's Windows collection. If a
        ' window is in two sets, Exit For keeps the one with the lower index.
        If lWsInfos(lWindowsetIndex).windowSet.Windows.Contains(oSelWinInfo.oWindow) Then
          oSelWs = lWsInfos(lWindowsetIndex)
          Exit For
        End If
      Next

      'If Checks go after this line


      bPriceAvailable = (oSelWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oSelWinInfo.Q112_HardwareAccessories_DoorHardware))
      ' Block 1 needs Single Point Lock and No Handle - Guts Only. The hardware test on the line
      ' above overwrites bPriceAvailable and this line ANDs in the handle test. Each answer counts
      ' only when IsVisible reports its question as visible.
      bPriceAvailable = (bPriceAvailable AndAlso oSelWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oSelWinInfo.Q113_HardwareAccessories_DoorHandleType))
      ' Product conditions are consulted only after both answers match, so a window with other
      ' hardware never triggers a CustomCondition call in this block.
      If bPriceAvailable Then
        ' Lazy cache: a True CFNotSet_IsExteriorDoor means the condition has not been answered for
        ' this window info. After one CustomCondition call the result is stored in
        ' CF_IsExteriorDoor and the flag is cleared, so later blocks read the stored value. Every
        ' CF_ condition below follows the same pattern.
        If oSelWinInfo.CFNotSet_IsExteriorDoor Then
          oSelWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oSelWinInfo.CFNotSet_IsExteriorDoor = False
        End If
        ' Exterior door is a positive requirement, while loose frame, loose sill and vinyl below
        ' must all be False.
        bPriceAvailable = oSelWinInfo.CF_IsExteriorDoor
      End If
      ' Each check runs only while the block still passes, so a failed check skips the
      ' CustomCondition calls after it. For example, a window that is not an exterior door never
      ' asks IsLooseFrame in this block.
      If bPriceAvailable Then
        If oSelWinInfo.CFNotSet_IsLooseFrame Then
          oSelWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oSelWinInfo.CFNotSet_IsLooseFrame = False
        End If
        bPriceAvailable = Not oSelWinInfo.CF_IsLooseFrame
      End If
      If bPriceAvailable Then
        If oSelWinInfo.CFNotSet_IsLooseSill Then
          oSelWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oSelWinInfo.CFNotSet_IsLooseSill = False
        End If
        bPriceAvailable = Not oSelWinInfo.CF_IsLooseSill
      End If
      If bPriceAvailable Then
        If oSelWinInfo.CFNotSet_IsVinyl Then
          oSelWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
          oSelWinInfo.CFNotSet_IsVinyl = False
        End If
        ' The block has passed only if the window is an exterior door and is not a loose frame,
        ' not a loose sill and not vinyl.
        bPriceAvailable = Not oSelWinInfo.CF_IsVinyl
      End If

      ' Block 2 uses the same handle and product checks as block 1, with the Dummy Set hardware
      ' text. It runs only when block 1 failed, and any conditions block 1 already answered are
      ' read back from the window info rather than asked again.
      If Not bPriceAvailable Then
        bPriceAvailable = (oSelWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Dummy Set" AndAlso IsVisible(oSelWinInfo.Q112_HardwareAccessories_DoorHardware))
        bPriceAvailable = (bPriceAvailable AndAlso oSelWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oSelWinInfo.Q113_HardwareAccessories_DoorHandleType))
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsExteriorDoor Then
            oSelWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsExteriorDoor = False
          End If
          bPriceAvailable = oSelWinInfo.CF_IsExteriorDoor
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsLooseFrame Then
            oSelWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsLooseFrame = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsLooseFrame
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsLooseSill Then
            oSelWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsLooseSill = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsLooseSill
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsVinyl Then
            oSelWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsVinyl = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsVinyl
        End If
      End If

      ' Block 3 uses the 2 Point Flush Bolt hardware text, with the same handle answer and product
      ' checks as block 1.
      If Not bPriceAvailable Then
        bPriceAvailable = (oSelWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(oSelWinInfo.Q112_HardwareAccessories_DoorHardware))
        bPriceAvailable = (bPriceAvailable AndAlso oSelWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oSelWinInfo.Q113_HardwareAccessories_DoorHandleType))
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsExteriorDoor Then
            oSelWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsExteriorDoor = False
          End If
          bPriceAvailable = oSelWinInfo.CF_IsExteriorDoor
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsLooseFrame Then
            oSelWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsLooseFrame = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsLooseFrame
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsLooseSill Then
            oSelWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsLooseSill = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsLooseSill
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsVinyl Then
            oSelWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsVinyl = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsVinyl
        End If
      End If

      ' Block 4 repeats block 1's hardware and handle texts but requires a folding door or window
      ' instead of an exterior door. Worked case: Single Point Lock, Guts Only, not an exterior
      ' door but folding, and not a loose frame, loose sill or vinyl. Block 1 fails at its
      ' exterior-door check before asking IsLooseFrame, and blocks 2 and 3 fail on the hardware
      ' text. This block then passes after asking IsFoldingDoorOrWindow, IsLooseFrame, IsLooseSill
      ' and IsVinyl.
      If Not bPriceAvailable Then
        bPriceAvailable = (oSelWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oSelWinInfo.Q112_HardwareAccessories_DoorHardware))
        bPriceAvailable = (bPriceAvailable AndAlso oSelWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oSelWinInfo.Q113_HardwareAccessories_DoorHandleType))
        If bPriceAvailable Then
          ' Blocks 1 to 3 never ask IsFoldingDoorOrWindow, so its cache flag is set the first time
          ' a window reaches this check.
          If oSelWinInfo.CFNotSet_IsFoldingDoorOrWindow Then
            oSelWinInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsFoldingDoorOrWindow = False
          End If
          bPriceAvailable = oSelWinInfo.CF_IsFoldingDoorOrWindow
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsLooseFrame Then
            oSelWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsLooseFrame = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsLooseFrame
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsLooseSill Then
            oSelWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsLooseSill = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsLooseSill
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsVinyl Then
            oSelWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsVinyl = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsVinyl
        End If
      End If

      ' Block 5 uses the 2 Pt Flush Bolt & Dummy Set text. This literal spells "2 Pt" where block
      ' 3 spells "2 Point", and each answer is compared with = only against its own literal.
      If Not bPriceAvailable Then
        bPriceAvailable = (oSelWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Pt Flush Bolt & Dummy Set" AndAlso IsVisible(oSelWinInfo.Q112_HardwareAccessories_DoorHardware))
        bPriceAvailable = (bPriceAvailable AndAlso oSelWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oSelWinInfo.Q113_HardwareAccessories_DoorHandleType))
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsExteriorDoor Then
            oSelWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsExteriorDoor = False
          End If
          bPriceAvailable = oSelWinInfo.CF_IsExteriorDoor
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsLooseFrame Then
            oSelWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsLooseFrame = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsLooseFrame
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsLooseSill Then
            oSelWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsLooseSill = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsLooseSill
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsVinyl Then
            oSelWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsVinyl = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsVinyl
        End If
      End If

      ' Blocks 6 to 10 mirror blocks 1 to 5 in the same order, with the same hardware texts and
      ' product checks. They require the handle answer No Handle - Guts Only - No Prep - Stat.
      ' Appearance instead; this is block 6.
      If Not bPriceAvailable Then
        bPriceAvailable = (oSelWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oSelWinInfo.Q112_HardwareAccessories_DoorHardware))
        bPriceAvailable = (bPriceAvailable AndAlso oSelWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oSelWinInfo.Q113_HardwareAccessories_DoorHandleType))
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsExteriorDoor Then
            oSelWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsExteriorDoor = False
          End If
          bPriceAvailable = oSelWinInfo.CF_IsExteriorDoor
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsLooseFrame Then
            oSelWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsLooseFrame = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsLooseFrame
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsLooseSill Then
            oSelWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsLooseSill = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsLooseSill
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsVinyl Then
            oSelWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsVinyl = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsVinyl
        End If
      End If

      ' Block 7 is the No Prep counterpart of block 2 and uses the Dummy Set hardware text.
      If Not bPriceAvailable Then
        bPriceAvailable = (oSelWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Dummy Set" AndAlso IsVisible(oSelWinInfo.Q112_HardwareAccessories_DoorHardware))
        bPriceAvailable = (bPriceAvailable AndAlso oSelWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oSelWinInfo.Q113_HardwareAccessories_DoorHandleType))
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsExteriorDoor Then
            oSelWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsExteriorDoor = False
          End If
          bPriceAvailable = oSelWinInfo.CF_IsExteriorDoor
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsLooseFrame Then
            oSelWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsLooseFrame = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsLooseFrame
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsLooseSill Then
            oSelWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsLooseSill = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsLooseSill
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsVinyl Then
            oSelWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsVinyl = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsVinyl
        End If
      End If

      ' Block 8 is the No Prep counterpart of block 3 and uses the 2 Point Flush Bolt hardware
      ' text.
      If Not bPriceAvailable Then
        bPriceAvailable = (oSelWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(oSelWinInfo.Q112_HardwareAccessories_DoorHardware))
        bPriceAvailable = (bPriceAvailable AndAlso oSelWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oSelWinInfo.Q113_HardwareAccessories_DoorHandleType))
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsExteriorDoor Then
            oSelWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsExteriorDoor = False
          End If
          bPriceAvailable = oSelWinInfo.CF_IsExteriorDoor
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsLooseFrame Then
            oSelWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsLooseFrame = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsLooseFrame
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsLooseSill Then
            oSelWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsLooseSill = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsLooseSill
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsVinyl Then
            oSelWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsVinyl = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsVinyl
        End If
      End If

      ' Block 9 is the No Prep counterpart of block 4; it requires a folding door or window rather
      ' than an exterior door.
      If Not bPriceAvailable Then
        bPriceAvailable = (oSelWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oSelWinInfo.Q112_HardwareAccessories_DoorHardware))
        bPriceAvailable = (bPriceAvailable AndAlso oSelWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oSelWinInfo.Q113_HardwareAccessories_DoorHandleType))
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsFoldingDoorOrWindow Then
            oSelWinInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsFoldingDoorOrWindow = False
          End If
          bPriceAvailable = oSelWinInfo.CF_IsFoldingDoorOrWindow
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsLooseFrame Then
            oSelWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsLooseFrame = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsLooseFrame
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsLooseSill Then
            oSelWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsLooseSill = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsLooseSill
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsVinyl Then
            oSelWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsVinyl = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsVinyl
        End If
      End If

      ' Block 10 is the No Prep counterpart of block 5 and uses the 2 Pt Flush Bolt & Dummy Set
      ' hardware text.
      If Not bPriceAvailable Then
        bPriceAvailable = (oSelWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Pt Flush Bolt & Dummy Set" AndAlso IsVisible(oSelWinInfo.Q112_HardwareAccessories_DoorHardware))
        bPriceAvailable = (bPriceAvailable AndAlso oSelWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oSelWinInfo.Q113_HardwareAccessories_DoorHandleType))
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsExteriorDoor Then
            oSelWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsExteriorDoor = False
          End If
          bPriceAvailable = oSelWinInfo.CF_IsExteriorDoor
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsLooseFrame Then
            oSelWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsLooseFrame = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsLooseFrame
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsLooseSill Then
            oSelWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsLooseSill = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsLooseSill
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsVinyl Then
            oSelWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsVinyl = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsVinyl
        End If
      End If

      ' Block 11 uses Single Point Lock with Guts Only again, with a different product rule. It
      ' has no exterior-door or folding check; the window must not be a loose frame or loose sill,
      ' must be a pivot door, and must be neither vinyl nor VistaLuxeAL. A pivot door that failed
      ' block 1 for not being an exterior door, and block 4 for not being folding, can still
      ' qualify here.
      If Not bPriceAvailable Then
        bPriceAvailable = (oSelWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oSelWinInfo.Q112_HardwareAccessories_DoorHardware))
        bPriceAvailable = (bPriceAvailable AndAlso oSelWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oSelWinInfo.Q113_HardwareAccessories_DoorHandleType))
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsLooseFrame Then
            oSelWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsLooseFrame = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsLooseFrame
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsLooseSill Then
            oSelWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsLooseSill = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsLooseSill
        End If
        If bPriceAvailable Then
          ' Pivot door is the positive requirement of this block and is asked only after both
          ' loose checks have passed.
          If oSelWinInfo.CFNotSet_IsPivotDoor Then
            oSelWinInfo.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsPivotDoor = False
          End If
          bPriceAvailable = oSelWinInfo.CF_IsPivotDoor
        End If
        If bPriceAvailable Then
          If oSelWinInfo.CFNotSet_IsVinyl Then
            oSelWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsVinyl = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsVinyl
        End If
        If bPriceAvailable Then
          ' IsVistaLuxeAL is asked only in this block, as its last check.
          If oSelWinInfo.CFNotSet_IsVistaLuxeAL Then
            oSelWinInfo.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New NonCS_Pricing.CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
            oSelWinInfo.CFNotSet_IsVistaLuxeAL = False
          End If
          bPriceAvailable = Not oSelWinInfo.CF_IsVistaLuxeAL
        End If
      End If

      ' True here means one of the eleven blocks passed. Otherwise this method adds nothing for
      ' the window and does not touch its container.
      If bPriceAvailable Then

        ' The hardware answer itself is the lookup key, so the different accepted hardware texts
        ' select different rows. The handle answer does not affect the lookup.
        sPointSearch = oSelWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer 'find key
        sSecondarySearch = String.Empty
        sOutput = "Hardware - Swing Door Single-Pt Guts Only Add 2017"

        ' The same m_iPriceBookID that was passed to CustomCondition selects the price book for
        ' this lookup, so the conditions and the amount come from one book.
        dUnitPriceAdd = DataAccess.LookupPricingAttr(sOutput, "0", sPointSearch, sSecondarySearch, m_iPriceBookID) 'run lookup of table
        dPrice = dUnitPriceAdd 'modify here to manipulate price
        ' Adds the table amount to any Hardware value the container already holds, so the adder
        ' accumulates instead of replacing it. Example: a lookup of 45 with an existing Hardware
        ' value of 20 gives a dUnitPriceAdd of 65, which is stored, while dPrice stays 45.
        dUnitPriceAdd += oPriceMod.GetPriceModValue("Hardware")
        oPriceMod.SetPriceModValue("Hardware", dUnitPriceAdd) 'sets price adder to unit
        ' The history entry records the new Hardware total from dUnitPriceAdd and the lookup
        ' amount alone from dPrice for this window index. The -1 arguments and the numeric id are
        ' passed as fixed values.
        AddPricingHistory("Hardware", dUnitPriceAdd, lPriceModIndex, -1, CType(-1, SubUnitTypes), -1, "+", 86057, dPrice, False)


      End If


    Next


  End Sub

End Class
