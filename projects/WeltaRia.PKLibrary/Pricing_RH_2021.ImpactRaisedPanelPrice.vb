' Adds up price add-ons for door and window units: raised wood panels in exterior slab doors,
' setup and install for sliding and lift-and-slide doors, frame setup, installation prep and stool
' prep, bottom bevel, and folding door frame and hardware. Each function reads back-end question
' answers from the window, its topmost parent window or that window's parent wrapping. It gets the
' price book from the window's library object and sums rows from LookupPricingAttr, keyed by a
' hardware multiplier code and up to three more keys. The two casing-prep functions charge only
' when called with the first window of a sub-mull group, so calling them for every window does not
' double the charge. Charges by area or length are rounded up to the next 0.05 through
' MathHelpers.Round.
Imports TormeVex
Imports WeltaRia.PKLibrary.SharedLibrary


Partial Public Class Pricing_RH_2021 : Inherits VSAPKLibrary

#Region "Price Functions"


  ''' <summary>
  ''' Returns 0 unless the slab sub-unit counts as an included sash. For an exterior door whose
  ''' Panel Style is anything but Full Lite, it adds the fixed row 246 charge and then a square-foot
  ''' charge from row 247, summed over every Wood Panel sub-unit of the slab.
  ''' </summary>
  Private Function ImpactRaisedPanelPrice(ByVal oCommon As VSACommon, ByVal oSlabSU As Window) As Single
    ' Calc for Raised Panels in Slab Doors (swing and slider)
    Dim OD As Object
    Dim OI As Object
    OD = 0
    OI = 0
    '*************************************************************
    'GET ALL QUESTIONS, VALUES AND FLAGS
    ImpactRaisedPanelPrice = 0

    If CC_IsSubUnitIncludedSash(oSlabSU) Then
      Dim oWindow As Window = oSlabSU
      ' Climb to the root window, because the price book, the exterior-door check and the Panel
      ' Style answer all come from the top-level unit, not from the slab.
      Do While Not oWindow.ParentWindow Is Nothing
        oWindow = oWindow.ParentWindow
      Loop

      Dim nPriceBook As Integer = GetPriceBookID(oWindow.LibraryObject)
      Dim bIsExteriorDoor As Boolean = CC_IsExteriorDoor(oWindow)


      Dim sDoorPanelStyle As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True)


      'CHECK FOR FULL LITE
      If bIsExteriorDoor AndAlso sDoorPanelStyle <> "Full Lite" Then
        ' Square feet summed across all wood panels found under the slab, then priced once and
        ' rounded once.
        Dim Total1 As Single = 0
        ImpactRaisedPanelPrice += oCommon.LookupPricingAttr("Yes", "246", "-", "-", nPriceBook) 'ADD hardware mutiplier 246 - to unit

        'finds the subunits called wood panel
        For Each oSU As AWindow In CommonConstants.FindSubUnits(oSlabSU, "Wood Panel")
          ' One inch comes off each side before dividing by 144 square inches per square foot,
          ' e.g. a 25 x 37 panel gives 24 * 36 = 864, and 864 / 144 = 6 sq ft.
          Total1 = Total1 + ((oSU.Width - 1) * (oSU.Height - 1)) / 144 'sqft / 1 wood panel
        Next 'oSU As AWindow in FindSubUnits(oSlabSU, "Wood Panel")
        'ADD price for add sqft
        ImpactRaisedPanelPrice += (MathHelpers.Round(Total1 * oCommon.LookupPricingAttr("Yes", "247", "-", "-", nPriceBook), 0.05, GeneralMath.RoundDirection.Up))
      End If 'If bIsExteriorDoor
    End If 'CC_IsSubUnitIncludedSash

  End Function 'ImpactRaisedPanelPrice


  ''' <summary>
  ''' Sliding doors get up to three charges (rows 295, 296, 441). Lift-and-slide doors that are not
  ''' sliding doors get row 297. nNumberPanelsWide stays 0 when there is no parent windowset or no
  ''' Number of Panels Wide question.
  ''' </summary>
  Private Function SetUpInstallPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
    Dim nPriceBook As Integer = GetPriceBookID(oWindow.LibraryObject)
    Dim nNumberPanelsWide As Single
    SetUpInstallPrice = 0.0
    Dim bIsSlidingDoor As Boolean = CC_IsSlidingDoor(oWindow)
    Dim bIsLiftandSlide As Boolean = CC_IsLiftandSlide(oWindow)
    Dim bIsFSCSlidingDoor As Boolean = CC_IsFSCSlidingDoor(oWindow)
    Dim sDoorFAQ As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Assembly")
    Dim sDoorPerfQuest As String = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance")
    ' The impact flag is passed as the fourth key of row 296, so impact and non-impact setups
    ' price from different rows.
    Dim bImpact As Boolean = sDoorPerfQuest.StartsWith("Impact Missile") Or sDoorPerfQuest.Contains("Hurricane Zone")
    ' Both the windowset and its layout question are checked first, so a stand-alone window reads
    ' the panel count as 0 instead of failing.
    If Not oWindow.ParentWindowset Is Nothing AndAlso Not oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
      nNumberPanelsWide = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
    End If
    Dim sSeriesName = oWindow.SeriesName
    Dim UltraSeries As Boolean = sSeriesName = "Ultra Series"

    ' A one-panel Teutonic slider drops to the Else branch. There the panel-count check also
    ' excludes it, so it gets no setup charge at all.
    If bIsSlidingDoor And Not (sSeriesName = "Teutonic Series" And nNumberPanelsWide = 1.0F) Then
      'FSC, Slider Level 1  NOTE: OKD SLDRS DONT RECEIVE AN INSTALL SETUP CHARGE
      If Not (sDoorFAQ = "Frame Knocked Down") And Not (sDoorFAQ = "Frame Knocked Down - Panel(s) Loose") And Not UltraSeries Then
        SetUpInstallPrice += oCommon.LookupPricingAttr(sSeriesName, "295", "-", "-", nPriceBook) 'ADD hardware mutiplier 295 - to unit, Setup Install Charge
      End If
      ' Teutonic FSC sliders never get row 296. For the rest, row 296 applies only when the Frame
      ' Assembly answer contains Frame Setup and, with the panel count and answer as keys.
      If Not (sSeriesName = "Teutonic Series" And bIsFSCSlidingDoor) Then
        If sDoorFAQ.Contains("Frame Setup and") Then
          SetUpInstallPrice += oCommon.LookupPricingAttr(nNumberPanelsWide, "296", sDoorFAQ, bImpact, nPriceBook) 'ADD hardware mutiplier 296 - to unit,
        End If
      End If

      ' The panels-loose answer does not contain Frame Setup and, so a Latitude unit gets either
      ' row 296 or row 441, never both.
      If sSeriesName.Contains("Latitude") And sDoorFAQ = "Frame Setup - Panel(s) Loose" Then
        SetUpInstallPrice += oCommon.LookupPricingAttr(nNumberPanelsWide, "441", "-", "-", nPriceBook)
      End If
    Else
      ' A panel count of 0 (question missing) still passes this check, so such units are charged
      ' row 297 unless the frame is knocked down.
      If bIsLiftandSlide And Not (nNumberPanelsWide = 1.0F) Then
        'L&S
        If Not sDoorFAQ = "Frame Knocked Down" Then
          SetUpInstallPrice += oCommon.LookupPricingAttr("Yes", "297", "-", "-", nPriceBook) 'ADD hardware mutiplier 297 - to unit, Setup Install Charge
        End If

      End If
    End If

  End Function 'SetUpInstallPrice

  ''' <summary>
  ''' Charges row 386 only on an exact Frame Setup answer; longer answers that start with Frame
  ''' Setup get nothing here.
  ''' </summary>
  Private Function SetUpFramePrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
    Dim nPriceBook As Integer = GetPriceBookID(oWindow.LibraryObject)
    SetUpFramePrice = 0.0
    Dim sFAQ As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Assembly")
    If sFAQ = "Frame Setup" Then
      SetUpFramePrice += oCommon.LookupPricingAttr("Yes", "386", "-", "-", nPriceBook) 'ADD hardware mutiplier 386 - to unit, Setup Install Charge Without Impact
    End If
  End Function 'SetUpFramePrice

  ''' <summary>
  ''' The casing questions live on the top window's parent wrapping. The function returns 0 when
  ''' that group is missing or shows no visible questions. It scans every window in the sub-mull
  ''' group to decide whether the general row 309 charge applies, then adds a head expander charge
  ''' and a series-keyed 309 charge.
  ''' </summary>
  Private Function PrepForInstallationPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
    PrepForInstallationPrice = 0.0
    Dim nPriceBook As Integer = GetPriceBookID(oWindow.LibraryObject)
    Dim oTopWindow As Window = oWindow
    Do While Not oTopWindow.ParentWindow Is Nothing
      oTopWindow = oTopWindow.ParentWindow
    Loop
    Dim oCasingQG As QuestionGroup = oTopWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
    If oCasingQG Is Nothing OrElse Not oCasingQG.HasVisibleQuestions Then Return PrepForInstallationPrice
    Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)
    'SHOULD NOT BE CALLED FOR EVERY WINDOW IN SUB-MULL , ONLY CALL ONES PER SUBMULL
    If Not oSMG Is Nothing AndAlso oSMG.WIDs.Count > 0 Then
      If oWindow IsNot oSMG.WIDs(0) Then Return 0
    Else
      Return 999998
    End If
    Dim sPrepInstallation As String = GetQuestionCurrentBackEndValue(oTopWindow.ParentWrapping, "Casing-Jambs-Trim", "Prep For Installation")
    Dim sReplacementPrep As String = GetQuestionCurrentBackEndValue(oTopWindow.ParentWrapping, "Casing-Jambs-Trim", "Replacement Prep")
    Dim sInstallationPrep As String = GetQuestionCurrentBackEndValue(oTopWindow.ParentWrapping, "Casing-Jambs-Trim", "Installation Prep")
    'CHARGE IF ANY WINDOWS IN SUB MULL ARE REPLACEMENT OR NEW
    Dim sModel As String
    Dim bIsReplacement As Boolean = False
    Dim bIsSunLitethatNeedsPrep As Boolean = False
    Dim bIsWQFinSub As Boolean = False
    Dim bIsSquare As Boolean
    ' A Replacement model counts only when CC_IsSpecialRadius or CC_IsSlidingDoor is true for it;
    ' a New Construction model always counts. One qualifying window is enough to charge the whole
    ' group.
    For Each oDOOR As Window In oSMG.WIDs
      sModel = GetQuestionCurrentBackEndValue(oDOOR, "Unit", "Model")
      bIsSquare = CC_IsSpecialRadius(oDOOR)
      If oDOOR.SeriesName = "Windquest Series" Then
        bIsWQFinSub = True
      End If
      If sModel.Contains("Replacement") Then
        If bIsSquare Or CC_IsSlidingDoor(oDOOR) Then
          bIsReplacement = True
        End If
      ElseIf sModel = "New Construction" Then
        bIsSunLitethatNeedsPrep = True
      End If
    Next 'Window

    If sPrepInstallation = "Yes" And (bIsSunLitethatNeedsPrep Or bIsReplacement) Then
      PrepForInstallationPrice += oCommon.LookupPricingAttr("Yes", "309", "-", "-", nPriceBook) 'ADD hardware mutiplier 309 - to unit, Prep Change
    End If

    'Head Expander
    If sReplacementPrep.Contains("Head Expander") Then
      ' Row 525 is a per-foot rate applied to the mull box width in inches. For example, 72 in at
      ' a rate of 3.00 gives 72 * 3.00 / 12 = 18.00, then rounded up to the next 0.05.
      Dim dMullBoxLen As Single = CSSharedFunctions.CustomValue("CalculateSMGMullBoxWidth", oCommon, oWindow)
      PrepForInstallationPrice += MathHelpers.Round(dMullBoxLen * oCommon.LookupPricingAttr("Yes", "525", "-", "-", nPriceBook) / 12, 0.05, GeneralMath.RoundDirection.Up)
    End If

    ' The series comes from the window passed in, which by now is the group's first window, and
    ' Contains matches any series name that includes the word.
    Dim sSeries As String = oWindow.SeriesName
    ' Forgent and Teutonic series add a series-keyed 309 charge on top of the general prep charge.
    ' For Forgent, the drill-only answer uses its own row.
    If sSeries.Contains("Forgent") Then
      If sPrepInstallation = "Yes" Then
        ' The Installation Prep answer picks the Drill row only for Forgent; Teutonic has one row
        ' whatever that answer is.
        If sInstallationPrep = "Drill for Installation Only" Then
          PrepForInstallationPrice += oCommon.LookupPricingAttr("Yes", "309", "Forgent", "Drill", nPriceBook) 'ADD hardware mutiplier 309 - to unit, Forgent Prep Change
        Else
          PrepForInstallationPrice += oCommon.LookupPricingAttr("Yes", "309", "Forgent", "-", nPriceBook) 'ADD hardware mutiplier 309 - to unit, Forgent Prep Change
        End If
      End If 'sPrepInstallation = "Yes"
    ElseIf sSeries.Contains("Teutonic") Then
      If sPrepInstallation = "Yes" Then
        PrepForInstallationPrice += oCommon.LookupPricingAttr("Yes", "309", "Teutonic", "-", nPriceBook) 'ADD hardware mutiplier 309 - to unit, Teutonic Prep Change
      End If 'sPrepInstallation = "Yes"
    End If
  End Function 'PrepForInstallationPrice

  ''' <summary>
  ''' Uses the same top-window lookup, casing group check and once-per-group rule as
  ''' PrepForInstallationPrice, with 999998 returned when no group is found. When Stool Prep is Yes,
  ''' row 358 is added once for each qualifying window in the group.
  ''' </summary>
  Private Function StoolPrepPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
    StoolPrepPrice = 0.0
    Dim nPriceBook As Integer = GetPriceBookID(oWindow.LibraryObject)
    Dim oTopWindow As Window = oWindow
    Do While Not oTopWindow.ParentWindow Is Nothing
      oTopWindow = oTopWindow.ParentWindow
    Loop
    Dim oCasingQG As QuestionGroup = oTopWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
    If oCasingQG Is Nothing OrElse Not oCasingQG.HasVisibleQuestions Then Return StoolPrepPrice
    Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)
    'SHOULD NOT BE CALLED FOR EVERY WINDOW IN SUB-MULL , ONLY CALL ONES PER SUBMULL
    If Not oSMG Is Nothing AndAlso oSMG.WIDs.Count > 0 Then
      If oWindow IsNot oSMG.WIDs(0) Then Return 0
    Else
      Return 999998
    End If
    'We dont need an upcharge for stool prep when the windows below are transoms
    Dim sPrepForStool As String = GetQuestionCurrentBackEndValue(oTopWindow.ParentWrapping, "Casing-Jambs-Trim", "Stool Prep")
    If sPrepForStool = "Yes" Then
      Dim bIsDoubleHung As Boolean
      Dim bIsDblSngTransom As Boolean
      Dim bIsDoorTransom As Boolean
      Dim bIsSldVTransom As Boolean
      Dim sModel As String
      For Each oSMGWindow As Window In oSMG.WIDs
        bIsDoubleHung = CC_IsDoubleHungProduct(oSMGWindow)
        bIsDblSngTransom = CC_IsDoubleSingleHungTransom(oSMGWindow)
        bIsDoorTransom = CC_IsSwingingDoorTransom(oSMGWindow)
        bIsSldVTransom = CC_IsSlidingDoorTransom(oSMGWindow)
        sModel = GetQuestionCurrentBackEndValue(oSMGWindow, "Unit", "Model")
        ' And binds tighter than Or, so this reads as (double hung or double/single hung transom,
        ' and model not Old World Classic) or swinging door transom or sliding door transom.
        If (bIsDoubleHung Or bIsDblSngTransom) And Not sModel = "Old World Classic" Or bIsDoorTransom Or bIsSldVTransom Then
          ' Only windows with no bottom mull, or with a bottom mull left unanswered, are charged,
          ' so each window stacked on another unit adds nothing.
          If oSMGWindow.BottomMull Is Nothing OrElse oSMGWindow.BottomMull.CurrentAnswer Is Nothing Then
            StoolPrepPrice += oCommon.LookupPricingAttr("Yes", "358", "-", "-", nPriceBook) 'ADD hardware mutiplier 358 - to unit, Stool Prep Change
          End If
        End If
      Next 'Window In oSMG.WIDs
    End If 'sPrepForStool = "Yes"

  End Function 'StoolPrepPrice

  ''' <summary>
  ''' Adds up to two row 411 charges, one keyed Sash and one keyed Jambliner; a complete unit always
  ''' gets both.
  ''' </summary>
  Private Function BottomBevelPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
    BottomBevelPrice = 0.0
    Dim nPriceBook As Integer = GetPriceBookID(oWindow.LibraryObject)
    Dim bHasCustomSize As Boolean = CC_CustomHeight(oWindow)
    Dim bIsCompleteUnit As Boolean = CC_IsCompleteUnit(oWindow)
    Dim bIsLooseSash As Boolean = CC_IsLooseSash(oWindow)
    Dim bIsLooseJambliner As Boolean = CC_IsLooseJambliner(oWindow)
    Dim bIsSUAll As Boolean = CC_IsSUAll(oWindow)
    Dim bIsSUBottom As Boolean = CC_IsSUBottom(oWindow)
    Dim sJambliner As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Jambliner")

    ' A loose sash gets the sash bevel only when CC_IsSUAll or CC_IsSUBottom is true for it.
    If bIsCompleteUnit Or (bIsLooseSash And (bIsSUAll Or bIsSUBottom)) Then
      BottomBevelPrice += oCommon.LookupPricingAttr("Sash", "411", "-", "-", nPriceBook) 'ADD hardware mutiplier 411 - to unit, Bottom Bevel
    End If
    ' Jambliner bevel: a loose jambliner only when its height is not custom, or a loose sash only
    ' when a real jambliner was chosen (neither blank nor No Jambliner).
    If bIsCompleteUnit Or (bIsLooseJambliner And Not bHasCustomSize) Or (bIsLooseSash And (sJambliner <> "" And sJambliner <> "No Jambliner")) Then
      BottomBevelPrice += oCommon.LookupPricingAttr("Jambliner", "411", "-", "-", nPriceBook) 'ADD hardware mutiplier 411
    End If
  End Function 'BottomBevelPrice

  ''' <summary>
  ''' Prices the folding frame by perimeter in feet, using the row 491 rate keyed Window for folding
  ''' windows and Door otherwise. For example, 96 x 80 gives (96 + 80) * 2 / 12 = 29.333 ft, and at
  ''' a rate of 10 that is 293.333, rounded up to 293.35.
  ''' </summary>
  Private Function FDFramePrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
    FDFramePrice = 0
    Dim nPriceBook As Integer = GetPriceBookID(oWindow.LibraryObject)
    Dim nWidthFtx As Single
    Dim nHeightFtx As Single
    Dim nPerimeterFtx As Single
    Dim sFD As String
    nWidthFtx = oWindow.Width
    nHeightFtx = oWindow.Height
    nPerimeterFtx = (nWidthFtx + nHeightFtx) * 2 / 12
    sFD = "Door"
    If CC_IsFoldingWindow(oWindow) Then
     sFD = "Window"
    End If
    FDFramePrice = MathHelpers.Round(nPerimeterFtx * oCommon.LookupPricingAttr(sFD, "491", "-", "-", nPriceBook), 0.05, GeneralMath.RoundDirection.Up) 'ADD hardware mutiplier 491
  End Function 'FDFramePrice

  ''' <summary>
  ''' Prices folding door panel hardware. A complete unit, or a loose sash with the folding kit, is
  ''' priced from base, height and flush bolt rows; any other loose sash is priced from prep and
  ''' part rows. This whole block is skipped when Stationary Panels is Yes, but the panel stay
  ''' charge at the end applies in every case.
  ''' </summary>
  Private Function FDHardwarePrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
    FDHardwarePrice = 0
    Dim nPriceBook As Integer = GetPriceBookID(oWindow.LibraryObject)
    Dim sDoorPanelsIO As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Floating Panels")
    Dim sDoorPanelsST As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Stationary Panels")
    Dim sDoorPerfQuest As String = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance")
    Dim sDoorHWRFSCFoldingKit As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Include Folding Hardware Kit")
    Dim sDoorHWRStileLockPrimPanel As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Stile Locks on Primary Panel")
    Dim sDoorHWRFSTopFlushBoltP1 As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Top Flush Bolts")
    Dim sDoorHWRFSC As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Bottom Flush Bolts")
    Dim sDoorHWRStileLock As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Stile Locks")
    Dim sDoorHWRPullHandle As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Pull Handle(s)")
    Dim sDoorHWRPStay As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Panel Stay")
    Dim bIsCompleteUnit As Boolean = CC_IsCompleteUnit(oWindow)
    Dim bIsLooseSash As Boolean = CC_IsLooseSash(oWindow)
    Dim bIsSUAll As Boolean = CC_IsSUAll(oWindow)
    ' The panel height comes from the first glass panel sub-unit. With no glass panels it stays 0,
    ' which falls into the shortest flush bolt position.
    Dim oSubunitList As WindowList = oWindow.SubUnits.GetByType(SubUnitTypes.GlassPanel)
    Dim sFDType As String
    Dim nWidth As Integer
    Dim nHeight As Single = 0
    Dim nFlushBoltPrep As Integer
    Dim nStileLocksPrep As Integer
    Dim nFlushPullPrep As Integer
    Dim sStileLockLF As String
    Dim sStileLockRF As String

    If oSubunitList.Count > 0 Then
      nHeight = oSubunitList(0).Height
    End If
    nWidth = 0
    If Not oWindow.ParentWindowset Is Nothing AndAlso Not oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
      ' The Single float panel count is narrowed to Integer here and is used as the per-panel
      ' multiplier throughout.
      nWidth = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
    End If
    If sDoorPanelsST <> "Yes" Then

      If bIsCompleteUnit Or (bIsLooseSash And sDoorHWRFSCFoldingKit.StartsWith("Yes")) Then
        sFDType = "Door"
        If CC_IsFoldingWindow(oWindow) Then
          sFDType = "Window"
        End If
        Dim sFDforBasePrice = "-"
        ' The HP base row is used only with more than one panel and a High Performance or Impact
        ' performance answer.
        If nWidth > 1 And (sDoorPerfQuest.StartsWith("High Performance") Or sDoorPerfQuest.Contains("Impact")) Then
          sFDforBasePrice = "HP"
        End If

        FDHardwarePrice += (nWidth * oCommon.LookupPricingAttr("Base", "493", sFDType, sFDforBasePrice, nPriceBook))
        ' A single panel with no stile lock answer scales the base total by a multiplier row
        ' instead of adding to it.
        If nWidth = 1 And sDoorHWRStileLock = "" Then
          FDHardwarePrice = (FDHardwarePrice * oCommon.LookupPricingAttr("1WideNoStileLockBaseMultiplier", "493", "-", "-", nPriceBook))
        End If

        ' Panels 102 in or taller that have stile locks add a height charge for each panel.
        If nHeight >= 102 And sDoorHWRStileLock <> "" Then
          FDHardwarePrice += (nWidth * oCommon.LookupPricingAttr("HeightAdd", "493", "-", "-", nPriceBook))
        End If

        If sDoorHWRFSTopFlushBoltP1 <> "" Then
          Dim sStileLockPosition1 As String = ""
          ' Maps the glass height to the standard top flush bolt position, e.g. a height of 90 is
          ' not 82 or less but is under 96, so it gives 17 23/32.
          Select Case nHeight
            Case Is <= 82
              sStileLockPosition1 = "7 31/64"""
            Case Is < 96
              sStileLockPosition1 = "17 23/32"""
            Case Is < 102
              sStileLockPosition1 = "23 5/8"""
            Case Else
              sStileLockPosition1 = "39 3/8"""
          End Select

          ' A chosen position shorter than or equal to the standard adds nothing. A longer one
          ' adds every length band it crosses: standard 7 31/64 with 39 3/8 chosen passes all
          ' three checks below and adds the 190-450, 450-600 and 600-1000 rows, each times nWidth
          ' and the bolt count.
          If sDoorHWRFSTopFlushBoltP1 <> sStileLockPosition1 Then
            Dim nNumberOfFlushBoltAdd As Integer = 1
            ' High performance and impact units carry two flush bolts per panel, so each band is
            ' charged twice.
            If sDoorPerfQuest.StartsWith("High Performance") Or sDoorPerfQuest.Contains("Impact") Then
              nNumberOfFlushBoltAdd = 2
            End If
            If sStileLockPosition1 = "7 31/64""" And (sDoorHWRFSTopFlushBoltP1 = "17 23/32""" Or sDoorHWRFSTopFlushBoltP1 = "23 5/8""" Or sDoorHWRFSTopFlushBoltP1 = "39 3/8""") Then
              FDHardwarePrice += (nWidth * (nNumberOfFlushBoltAdd * oCommon.LookupPricingAttr("FlushBoltAdd", "493", "190-450", "-", nPriceBook)))
            End If

            If (sStileLockPosition1 = "7 31/64""" Or sStileLockPosition1 = "17 23/32""") And (sDoorHWRFSTopFlushBoltP1 = "23 5/8""" Or sDoorHWRFSTopFlushBoltP1 = "39 3/8""") Then
              FDHardwarePrice += (nWidth * (nNumberOfFlushBoltAdd * oCommon.LookupPricingAttr("FlushBoltAdd", "493", "450-600", "-", nPriceBook)))
            End If
            If (sStileLockPosition1 = "7 31/64""" Or sStileLockPosition1 = "17 23/32""" Or sStileLockPosition1 = "23 5/8""") And sDoorHWRFSTopFlushBoltP1 = "39 3/8""" Then
              FDHardwarePrice += (nWidth * (nNumberOfFlushBoltAdd * oCommon.LookupPricingAttr("FlushBoltAdd", "493", "600-1000", "-", nPriceBook)))
            End If

          End If
        End If
      ElseIf bIsLooseSash Then
        ' A loose sash without the folding kit pays the folding kit prep once, or once per panel
        ' when CC_IsSUAll is true for it.
        nFlushBoltPrep = 1
        If bIsSUAll Then
          nFlushBoltPrep = nWidth
        End If
        FDHardwarePrice += (nFlushBoltPrep * oCommon.LookupPricingAttr("FoldingKitPrep", "493", "-", "-", nPriceBook)) 'Add price for Folding Kit Prep, not the installation
        ' The stile lock count starts at 1. When CC_IsSUAll is true it becomes every panel for
        ' high performance or impact, half the panels for floating panels (4 wide gives 2), or
        ' otherwise a count from the left and right panel answers.
        If sDoorHWRStileLock.Contains("Flush Bolts") Or sDoorHWRStileLock.Contains("Concealed Shoot Bolts") Then
          nStileLocksPrep = 1
          If bIsSUAll Then
            If (sDoorPerfQuest.StartsWith("High Performance") Or sDoorPerfQuest.Contains("Impact")) Then
              nStileLocksPrep = nWidth
            Else
              If sDoorPanelsIO = "Yes" Then
                nStileLocksPrep = (nWidth / 2)
              Else
                Dim nOPNROLs As Integer = 0
                Dim nOPNRORs As Integer = 0
                Dim sOPNROLs As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Left Panels")
                Dim sOPNRORs As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Right Panels")
                If IsNumeric(sOPNROLs) Then
                  nOPNROLs = CInt(sOPNROLs)
                End If

                If IsNumeric(sOPNRORs) Then
                  nOPNRORs = CInt(sOPNRORs)
                End If

                ' Each side needs one lock per two panels, rounded up, e.g. 3 left and 2 right
                ' give 2 + 1 = 3, or 2 when the primary panel has no stile lock. Non-numeric
                ' answers count as 0.
                nStileLocksPrep = Math.Ceiling(nOPNROLs / 2) + Math.Ceiling(nOPNRORs / 2)
                If sDoorHWRStileLockPrimPanel = "No" Then
                  nStileLocksPrep -= 1
                End If
              End If
            End If
          End If
          FDHardwarePrice += (nStileLocksPrep * oCommon.LookupPricingAttr("StileLocksPrep", "493", "-", "-", nPriceBook)) 'Add price for Folding Kit Prep, not the installation

          ' Answers containing Prep pay only the prep row. Other answers also pay the hardware
          ' row, plus a length add when flush bolts are set at 39 3/8.
          If Not sDoorHWRStileLock.Contains("Prep") Then
            FDHardwarePrice += (nStileLocksPrep * oCommon.LookupPricingAttr("StileLocks", "493", "-", "-", nPriceBook)) 'Add price for Folding Kit
            If sDoorHWRStileLock = "Flush Bolts" And sDoorHWRFSTopFlushBoltP1 = "39 3/8""" Then
              FDHardwarePrice += (nStileLocksPrep * oCommon.LookupPricingAttr("StileLocksAdd", "493", "1000", "-", nPriceBook)) 'Add price for Folding Kit length 1000 plus
            End If
          End If

        End If


        ' Flush pulls are counted as 1, or 2 when both primary and secondary are chosen. Prep-only
        ' answers skip the part price.
        If sDoorHWRPullHandle.Contains("Flush Pull") Then
          nFlushPullPrep = 1
          If sDoorHWRPullHandle.Contains("Primary and Secondary") Then
            nFlushPullPrep = 2
          End If
          FDHardwarePrice += (nFlushPullPrep * oCommon.LookupPricingAttr("FlushPullPrep", "493", "-", "-", nPriceBook)) 'Add price for Folding Kit Prep, not the installation
          If Not sDoorHWRPullHandle.Contains("Prep") Then
            FDHardwarePrice += (nFlushPullPrep * oCommon.LookupPricingAttr("FlushPull", "493", "-", "-", nPriceBook)) 'Add price for Folding Kit
          End If
        End If

      End If
    End If 'sDoorPanelsST <> "Yes"


    ' Each side with an odd panel count from 3 to 15 adds one PanelStay row, and 1 or even counts
    ' add nothing. For example, 3 left and 4 right give one charge.
    If sDoorHWRPStay <> "None" And sDoorHWRPStay <> "" Then
      sStileLockLF = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Left Panels")
      sStileLockRF = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Right Panels")
      Select Case sStileLockLF
        Case "3", "5", "7", "9", "11", "13", "15"
          FDHardwarePrice += (oCommon.LookupPricingAttr("PanelStay", "493", "-", "-", nPriceBook))
      End Select

      Select Case sStileLockRF
        Case "3", "5", "7", "9", "11", "13", "15"
          FDHardwarePrice += (oCommon.LookupPricingAttr("PanelStay", "493", "-", "-", nPriceBook))
      End Select
    End If
  End Function 'FDHardwarePrice

#End Region 'Price Functions

End Class
