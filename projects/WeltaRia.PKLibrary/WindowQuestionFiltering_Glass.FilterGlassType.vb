' Filters which answers of a quote item's glass question are visible, and corrects or defaults its
' chosen answer, using the item's other answers and product flags. FilterGlassType first climbs to
' the top-level window and reads unit, glass, performance and package answers and a large set of
' CC_ product flags. It then boils these down to one lookup code in TempStr. Next it hides every
' glass answer and re-shows those that PK table 98 allows for that code. Lami, tint, size, door
' and component-part rules follow in a fixed order, so a later rule overrides an earlier one. The
' question then goes to the validation helpers, and for Advantage Series units with several glass
' sub units the first sub unit's choice is copied and locked.
Partial Public Class WindowQuestionFiltering_Glass
    Inherits WeltaRia.VSAPKLibrary

#Region "GLASS FILTERING"

    ''' <summary>
    ''' GlassType, ObscureOpaqueGlass and GlassPattern are ByRef but are only changed through their
    ''' members, never reassigned. Any of the three may be Nothing, and each use is guarded.
    ''' SourceWindow is the unit being edited, which may be a child of a larger unit.
    ''' </summary>
    Private Sub FilterGlassType(ByVal SourceWindow As WeltaRia.AWindow, _
                                ByRef GlassType As WeltaRia.Question, _
                                ByRef ObscureOpaqueGlass As WeltaRia.Question, _
                                ByRef GlassPattern As WeltaRia.Question)

        ' code to look up other values in the item being quoted and filter out the values that should not be shown
        Dim IsWindquest As Boolean = False
        ' Declared As Object but holds a Boolean flag. It becomes True for a Windquest single hung
        ' that is over 42 wide or over 72 tall, and it steers the ALL047 branch of the lookup
        ' code.
        Dim windquesthead As Object = False
        ' Object holding a Boolean flag that is set when PK table 103 marks this width and height.
        ' When True, it keeps windows out of the ALL045, ALL055 and ALL046 codes.
        Dim LookupAttribute1505 As Object = False
        Dim ImpactCategory As Boolean = False
        Dim BlastCategory As Boolean = False
        ' Set only for models whose name contains "EP Crank Out" or "XL Crank Out". It blocks the
        ' ALL045 code, which sends those models to ALL055 or a later branch.
        Dim EP_IncreaseLimitCrank As Boolean
        ' True when the performance category contains "Energy Performance" and the unit is
        ' Windquest. It forces the triple glazing codes even when glass thickness is not "Triple
        ' Glazed".
        Dim Energy_Performance_4500_SH_RH As Boolean
        Dim GlassLookupAnswer As String = ""
        Dim strUnitType As String
        Dim strSubUnitType As String
        Dim strPanel As String
        Dim strSashMat As String
        Dim strGlass As String
        Dim strGlassSpacer As String
        Dim strGlassThickness As String
        Dim strGlassSize As String
        Dim strFracGlassThickness As String
        ' Despite its name, this holds the numeric value of the "Number of Pieces of Glass
        ' Required" answer. Zero hides the glass question for custom and other-shape units.
        Dim strFracGlassThickAsNum As Single
        Dim strGlazingBead As String
        Dim strFrameType As String
        Dim strNumGlass As String
        Dim strGlassPreserve As String
        Dim strUnitPackage As String
        Dim strNominalSize As String
        Dim strModel As String
        Dim strSashSpecies As String
        Dim strPTACLouver As String
        Dim strPerformanceCat As String
        Dim IsNewKDoorPanels As Boolean
        Dim IsSingleHung As Boolean
        Dim IsSingleSlider As Boolean
        Dim IsDoubleHung As Boolean
        Dim IsSingleHungBay As Boolean
        Dim IsDoubleHungBay As Boolean
        Dim IsVinyl As Boolean
        Dim IsUserOnDevServer As Boolean
        Dim IsInternal As Boolean
        Dim Is78Thick As Boolean
        Dim IsLatitude As Boolean
        Dim IsFourFiveHundredFixed As Boolean
        Dim IsPocketWindow As Boolean
        Dim IsInteriorDoor As Boolean
        Dim IsExteriorDoor As Boolean
        Dim IsFoldingDoorOrWindow As Boolean
        Dim IsCustomUnit As Boolean
        Dim IsOtherShape As Boolean
        Dim IsStandAloneComponentPartsGlass As Boolean
        Dim IsFSCSlidingDoor As Boolean
        Dim IsFSCExteriorDoor As Boolean
        Dim IsFSCSlidingDoorTransom As Boolean
        Dim IsFSCSwingingDoorTransom As Boolean
        Dim IsForgent As Boolean
        Dim IsAnyForgent As Boolean
        Dim IsFoldingDoor As Boolean
        Dim IsSlidingDoor As Boolean
        Dim IsSingleSliding As Boolean
        Dim IsDoubleSliding As Boolean
        Dim IsTripleSliding As Boolean
        Dim IsQuadSliding As Boolean
        Dim IsTripleSlider As Boolean
        Dim IsDoubleSlider As Boolean
        Dim IsAmendment4500DHGroup As Boolean
        Dim IsAmendment4500SHGroup As Boolean
        Dim IsAmendment4500SashKit As Boolean
        Dim IsLiftandSlide As Boolean
        Dim IsMultiSlide As Boolean
        Dim IsTripleGlazed As Boolean
        ' Number of panels wide from the parent window set's layout. It stays 0 when there is no
        ' parent set or no such question. It only matters for interior 1 Lite doors, where it
        ' separates INT2 from ALL52.
        Dim dblNumPanelsWide As Single
        Dim IsDoubleSingleHungStudio As Boolean
        Dim IsDoubleSingleHungTransom As Boolean
        Dim IsVivante As Boolean
        Dim IsCGImyQ As Boolean
        Dim IsComponentPartsHardwareNoGlass As Boolean
        Dim IsComponentPartsExtCasing As Boolean
        Dim IsComponentPartsIntCasing As Boolean
        Dim IsComponentPartsExtensionJambs As Boolean
        Dim IsComponentPartsWeatherstrip As Boolean
        Dim IsBulkPaint As Boolean
        Dim IsBulkFasteners As Boolean
        Dim IsComponentPartsFrameComponents As Boolean
        Dim IsComponentPartsSashComponents As Boolean
        Dim IsComponentPartsStops As Boolean
        Dim IsComponentPartsOperatorCover As Boolean
        Dim IsComponentPartsGlazingBead As Boolean
        Dim IsComponentPartsPDLKit As Boolean
        Dim IsComponentPartsOtherComponent As Boolean
        Dim IsComponentPartsMiscKit As Boolean
        Dim IsComponentPartsSaddle As Boolean
        Dim IsComponentPartsStopsNeedGlassOption As Boolean
        ' Starts True for triple glazed units and is cleared when the first glass piece is small.
        ' A False value forces the TPLGLZ1 code.
        Dim cboxSizeCheck As Boolean
        Dim sglWidth As Single
        Dim sglHeight As Single
        ' Holds the LamiTypeVisible result for the Forgent impact-zone rule, which sets a Lami
        ' answer either visible or hidden.
        Dim LamiVisible As Boolean
        ' The top-level window. Every question answer below is read from it, while some CC_ flags
        ' are computed from SourceWindow itself.
        Dim thisWindow As WeltaRia.Window
        'Set this to the highest parent window
        thisWindow = SourceWindow
        ' Walks up the ParentWindow chain until it reaches a window with no parent. A sub unit's
        ' glass is therefore filtered by the whole unit's answers, not by its own section.
        While Not (thisWindow.ParentWindow Is Nothing)
            thisWindow = thisWindow.ParentWindow
        End While

        ' The glass lookup code. If it is still empty after all the code rules, the
        ' answer-visibility block is skipped and the answers keep their current visibility.
        Dim TempStr As String = ""
        ' Derived from the glass thickness answer below. It is only used by the Lami58 rule near
        ' the end.
        Dim IsDoubleGlazed As Boolean

        ' Answer names passed to ValidateInternalAnswers. Only Forgent units add to it, with
        ' "Custom".
        Dim thisGlassList As New List(Of String)

        'determine where to look for the glass/performance category questions below
        strUnitType = GetQuestionCurrentBackEndValue(thisWindow, "Unit", "Unit Type", True, "")

        ' Get the sub unit type
        strSubUnitType = GetQuestionCurrentBackEndValue(thisWindow, "Unit", "Sub Unit Type", True, "")

        ' Performance category text. Substring tests on it decide ImpactCategory, BlastCategory
        ' and the Energy Performance flag, and exact values appear in the Lami rules.
        strPerformanceCat = GetQuestionCurrentBackEndValue(thisWindow, "Performance", "Performance", True, "")

        strPanel = GetQuestionCurrentBackEndValue(thisWindow, "Unit", "Panel Style", True, "")

        strSashMat = GetQuestionCurrentBackEndValue(thisWindow, "Unit", "Sash Material", True, "")

        ' Backend name of the currently chosen glass. It is compared against many literal names in
        ' the code rules, so a renamed answer silently changes which code is picked.
        strGlass = GetQuestionCurrentBackEndValue(thisWindow, "Glass", "Glass", True, "")
        ' When the glass answer is "Other", the real choice lives in the "Other Glass" question.
        ' strGlass is replaced so that every later rule sees that value.
        If strGlass = "Other" Then
            strGlass = GetQuestionCurrentBackEndValue(thisWindow, "Glass", "Other Glass", True, "")
        End If

        strGlassSpacer = GetQuestionCurrentBackEndValue(thisWindow, "Glass", "Glass Spacer", True, "")

        strGlassThickness = GetQuestionCurrentBackEndValue(thisWindow, "Glass", "Glass Thickness", True, "")

        strGlassSize = GetQuestionCurrentBackEndValue(thisWindow, "Glass", "Glass Size", True, "")

        strFracGlassThickness = GetQuestionCurrentBackEndValue(thisWindow, "Glass", "Fractional Glass Thickness", True, "")

        ' Only checked for the substring "with Neat+ Coating", which hides all tinted answers.
        strGlassPreserve = GetQuestionCurrentBackEndValue(thisWindow, "Glass", "Glass Preserve / Neat+ Coating", True, "")

        ' "Secure Glazed" skips the table 98 lookup for every answer. It also makes the "Custom"
        ' answer eligible to be shown.
        strGlazingBead = GetQuestionCurrentBackEndValue(thisWindow, "Glass", "Glazing Bead", True, "")

        ' Used with StartsWith("1-6") and StartsWith("3-0") to spot narrow interior 1 Lite doors.
        strNominalSize = GetQuestionCurrentBackEndValue(thisWindow, "Unit", "Nominal Size", False, "")

        strUnitPackage = GetQuestionCurrentBackEndValue(thisWindow, "Unit", "Unit Package", True, "")

        strModel = GetQuestionCurrentBackEndValue(thisWindow, "Unit", "Model", True, "")

        strSashSpecies = GetQuestionCurrentBackEndValue(thisWindow, "Species-Finish-Color", "Sash Species", False, "")

        ' A value containing "Blank-Off" on a 4500 fixed unit hides the whole glass question.
        strPTACLouver = GetQuestionCurrentBackEndValue(thisWindow, "PTAC", "PTAC Louver", True, "")

        ' Read as text, then converted by Frac2Num into strFracGlassThickAsNum.
        strNumGlass = GetQuestionCurrentBackEndValue(thisWindow, "Item Information", "Number of Pieces of Glass Required", True, "")

        ' Get Frame type
        strFrameType = GetQuestionCurrentBackEndValue(thisWindow, "Unit", "Frame Type", True, "")

        ' Get the number of pieces of glass as a number
        strFracGlassThickAsNum = Frac2Num(strNumGlass)

        ' Get whether or not this is a window or door or whatever...
        IsNewKDoorPanels = CC_IsNewKDoorPanels(SourceWindow)
        ' Get the single hung flag
        IsSingleHung = CC_IsSingleHung(thisWindow)

        ' Get the single slider flag
        IsSingleSlider = CC_IsSingleSlider(thisWindow)

        ' Get the double hung flag
        IsDoubleHung = CC_IsDoubleHung(thisWindow)

        ' Get the double hung bay flag
        IsDoubleHungBay = CC_IsDoubleHungBay(thisWindow)

        ' Get the single hung bay flag
        IsSingleHungBay = CC_IsSingleHungBay(thisWindow)

        ' Get whether or not this is a pocket window
        IsPocketWindow = CC_IsPocketWindow(thisWindow)

        ' Get whether or not this is an Interior Door
        IsInteriorDoor = CC_IsInteriorDoor(thisWindow)

        ' Use utility function to determine whether or not this is an Exterior Door
        IsExteriorDoor = CC_IsExteriorDoor(thisWindow)

        ' Use utility function to determine whether or not this is a Folding Door or Window
        IsFoldingDoorOrWindow = CC_IsFoldingDoorOrWindow(thisWindow)

        ' Use utility function to determine whether or not this is a Folding door
        IsFoldingDoor = CC_IsFoldingDoor(thisWindow)

        ' Use utility function to determine whether or not this is a Sliding Door
        IsSlidingDoor = CC_IsSlidingDoor(thisWindow)

        ' Use utility function to determine whether or not this is a Lift & Slide
        IsLiftandSlide = CC_IsLiftandSlide(thisWindow)

        ' Use utility function to determine whether or not this is a Multi-Slide
        IsMultiSlide = CC_IsMultiSlide(thisWindow)

        ' Determines if this is triple glazed
        IsTripleGlazed = CC_IsTripleGlazed(thisWindow)

        ' Vinyl units skip the Lami re-show rule. On the dev server, vinyl frame-only hung and
        ' slider units get the glass question shown again.
        IsVinyl = CC_IsVinyl(thisWindow)

        'utility function to identify if user is on dev server
        IsUserOnDevServer = CC_IsUserOnDevServer(thisWindow)

        ' Internal product case
        IsInternal = CC_IsInternal(thisWindow)

        ' Determine if this is a 78 thick unit
        Is78Thick = CC_Is78Thick(thisWindow)

        ' Determine if this is a Latitude unit
        IsLatitude = CC_IsLatitude(thisWindow)

        ' is this a custom shape?
        IsCustomUnit = CC_IsCustomUnit(thisWindow)

        ' is this an other shape?
        IsOtherShape = CC_IsOtherShape(thisWindow)

        ' is this a Stand Alone Glass?
        IsStandAloneComponentPartsGlass = CC_IsStandAloneComponentPartsGlass(thisWindow)

        ' is this a 4500 Fixed Window?
        IsFourFiveHundredFixed = CC_Is4500Fixed(SourceWindow)

        ' is this a FSC Prehung doors?
        IsFSCSlidingDoor = CC_IsFSCSlidingDoor(SourceWindow)
        ' The four FSC prehung flags and the four sliding flags below all exclude a unit from the
        ' Lami re-show rule unless it is stand-alone glass.
        IsFSCExteriorDoor = CC_IsFSCExteriorDoor(SourceWindow)
        IsFSCSlidingDoorTransom = CC_IsFSCSlidingDoorTransom(SourceWindow)
        IsFSCSwingingDoorTransom = CC_IsFSCSwingingDoorTransom(SourceWindow)

        ' 4500 Forgent
        IsAnyForgent = CC_IsAnyForgent(SourceWindow)
        ' IsForgent is read but not used in this method; Forgent handling relies on IsAnyForgent
        ' and the series name.
        IsForgent = CC_IsForgent(SourceWindow)
        IsSingleSliding = CC_IsSingleSliding(SourceWindow)
        IsDoubleSliding = CC_IsDoubleSliding(SourceWindow)
        IsTripleSliding = CC_IsTripleSliding(SourceWindow)
        IsQuadSliding = CC_IsQuadSliding(SourceWindow)
        ' The slider, hung-group, sash-kit, studio and transom flags below only feed the Lami58
        ' rule, which is applied when translation rule 34 is allowed.
        IsTripleSlider = CC_IsTripleSlider(thisWindow)
        IsDoubleSlider = CC_IsDoubleSlider(thisWindow)
        IsAmendment4500DHGroup = CC_IsDHGroup(thisWindow)
        IsAmendment4500SHGroup = CC_IsSHGroup(thisWindow)
        IsAmendment4500SashKit = CC_IsSashKit(thisWindow)
        IsDoubleSingleHungStudio = CC_IsDoubleSingleHungStudio(thisWindow)
        IsDoubleSingleHungTransom = CC_IsDoubleSingleHungTransom(thisWindow)
        IsVivante = CC_IsVivante(thisWindow)
        ' This flag blocks Lami58 from switching to Custom and, for fiberglass, helps hide the
        ' glass question. The pet-portal rule at the end calls CC_IsCGImyQ again with SourceWindow
        ' rather than reusing this value.
        IsCGImyQ = CC_IsCGImyQ(thisWindow)

        ' First set the boolean for which glass is selected
        Dim IsSingle As Boolean
        ' Single glazed when the thickness answer says so. If the thickness answer is empty, it
        ' falls back to the glass answer itself being "Single Glazed".
        IsSingle = False

        ' Example: thickness "" with glass "Single Glazed" gives IsSingle True. Thickness "Double
        ' Glazed" with the same glass gives False, because the thickness answer wins whenever it
        ' is set.
        If strGlassThickness = "Single Glazed" Then
            IsSingle = True
        ElseIf strGlassThickness = "" Then
            ' If no thickness, then check glassType
            If strGlass = "Single Glazed" Then
                IsSingle = True
            End If
        End If

        ' Anything that is neither single nor triple glazed counts as double glazed
        IsDoubleGlazed = False
        ' Double glazed is the default. Example: thickness "" with glass "Clear" gives True, while
        ' thickness "Triple Glazed" gives False.
        If strGlassThickness = "Double Glazed" Then
            IsDoubleGlazed = True
        ElseIf Not IsSingle And Not strGlassThickness = "Triple Glazed" Then
            IsDoubleGlazed = True
        End If

        ' These component-part and bulk flags are used together near the end. When any of them is
        ' set, all glass answers are hidden, unless the part is Stops that needs a glass option.
        IsComponentPartsHardwareNoGlass = CC_IsComponentPartsHardwareNoGlass(thisWindow)

        IsComponentPartsExtCasing = CC_IsComponentPartsExtCasing(thisWindow)

        IsComponentPartsIntCasing = CC_IsComponentPartsIntCasing(thisWindow)

        IsComponentPartsExtensionJambs = CC_IsComponentPartsExtensionJambs(thisWindow)

        IsComponentPartsWeatherstrip = CC_IsComponentPartsWeatherstrip(thisWindow)

        IsBulkPaint = CC_IsBulkPaint(thisWindow)

        IsBulkFasteners = CC_IsBulkFastenersAdhesives(thisWindow)

        IsComponentPartsFrameComponents = CC_IsComponentPartsFrameComponents(thisWindow)
        IsComponentPartsSashComponents = CC_IsComponentPartsSashComponents(thisWindow)

        IsComponentPartsStops = CC_IsComponentPartsStops(thisWindow)

        IsComponentPartsOperatorCover = CC_IsComponentPartsOperatorCover(thisWindow)

        IsComponentPartsGlazingBead = CC_IsComponentPartsGlazingBead(thisWindow)

        IsComponentPartsPDLKit = CC_IsComponentPartsPDLKit(thisWindow)

        IsComponentPartsOtherComponent = CC_IsComponentPartsOtherComponent(thisWindow)

        IsComponentPartsMiscKit = CC_IsComponentPartsMiscKit(thisWindow)

        IsComponentPartsSaddle = CC_IsComponentPartsSaddle(thisWindow)

        ' Reads SourceWindow rather than the top window. It is the one exception that keeps Stops
        ' parts able to offer glass.
        IsComponentPartsStopsNeedGlassOption = CC_IsComponentPartsStopsNeedGlassOption(SourceWindow)

        'determine the impact status of the unit to determine whether to look in the impact or non-impact table
        If (strPerformanceCat.Contains("Impact") Or strPerformanceCat.Contains("Hurricane Zone")) And (Not strPerformanceCat = "Non-Impact") Then
            ' Example: "Impact Missile D - Zone 4" sets the flag. "Non-Impact" also contains
            ' "Impact" but is excluded by the exact comparison.
            ImpactCategory = True
        End If

        If strPerformanceCat.Contains("Blast") Then
            ' Blast units share the impact path. Either flag sends the code to IPLami or IPLamiSGL
            ' instead of the ALL and INT codes.
            BlastCategory = True
        End If

        'determines if this is a Windquest unit
        If SourceWindow.SeriesName.ToString().Contains("Windquest") Then
            ' The series name is tested on SourceWindow with Contains, so any series whose name
            ' includes "Windquest" matches.
            IsWindquest = True
        End If

        'a windquest single hung wider than 42" or taller than 72"
        If IsSingleHung And IsWindquest And (SourceWindow.Width > 42 Or SourceWindow.Height > 72) Then
            ' Example: a Windquest single hung 40 wide by 74 tall sets the flag, because 74 > 72.
            ' One that is 42 by 72 does not, because both limits are strict.
            windquesthead = True
        End If

        'determines if an item is a 1505
        If PK_LookupAttribute(SourceWindow, "103", SourceWindow.Width.ToString(), SourceWindow.Height.ToString(), "-") = "True" Then
            ' PK table 103 is keyed by the width and height as text, with "-" as the last
            ' argument. Only the exact string "True" sets the flag.
            LookupAttribute1505 = True
        End If

        'determines if this is an EP or XL crank out model
        EP_IncreaseLimitCrank = False
        ' The Nothing check keeps Contains from being called on a null string.
        If Not strModel Is Nothing Then
            ' Substring match, so any model name that includes either phrase counts.
            If strModel.Contains("EP Crank Out") Or strModel.Contains("XL Crank Out") Then
                EP_IncreaseLimitCrank = True
            End If
        End If

        'Flag for Energy Performance 4500 Single Hungs and Righthands
        Energy_Performance_4500_SH_RH = False
        ' The Nothing check keeps Contains from being called on a null string.
        If Not strPerformanceCat Is Nothing Then
            If strPerformanceCat.Contains("Energy Performance") And IsWindquest Then
                Energy_Performance_4500_SH_RH = True
            End If
        End If

        ' Make sure that parentwindowset is not nothing.
        If Not SourceWindow.ParentWindowset Is Nothing Then
            'need to determine how many panels wide the window is
            If Not SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                ' Taken from the parent window set's layout questions. It stays 0 when the
                ' question is absent, which in turn makes the narrow-door test fail.
                dblNumPanelsWide = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        ' Internal filter applies if the unit is internal, or always while defaulting
        Dim IsDefaulting As Boolean = True

        ' Default the obscure and pattern questions when Pattern 62 glass is chosen
        If ((IsInternal) Or (IsDefaulting)) AndAlso GlassType IsNot Nothing AndAlso GlassType.CurrentAnswer IsNot Nothing AndAlso GlassType.CurrentAnswer.BackendName = "Pattern 62" Then
            ' Because IsDefaulting is always True here, this block runs whenever "Pattern 62" is
            ' the current glass answer. It fills in the obscure and pattern questions only when no
            ' preferred answer is set, so an explicit preference is never overwritten.
            If ObscureOpaqueGlass IsNot Nothing Then
                If ObscureOpaqueGlass.PreferredAnswer = "" Then
                    ObscureOpaqueGlass.SetCurrentAnswer("Pattern (Obscure)")
                End If
            End If
            If GlassPattern IsNot Nothing Then
                If GlassPattern.PreferredAnswer = "" Then
                    GlassPattern.SetCurrentAnswer("Pattern 62")
                End If
            End If
        End If

        ' Determine the glass lookup code used to query the PK table
        If ImpactCategory = False And BlastCategory = False Then
            ' Custom, other-shape and stand-alone glass get a code from glass thickness alone.
            ' This happens only when thickness is exactly Double, Single or Triple Glazed;
            ' otherwise they fall through to the general rules.
            If (IsCustomUnit Or IsOtherShape Or IsStandAloneComponentPartsGlass) And strGlassThickness = "Double Glazed" Then
                TempStr = "CU-DBL"
            ElseIf (IsCustomUnit Or IsOtherShape Or IsStandAloneComponentPartsGlass) And strGlassThickness = "Single Glazed" Then
                TempStr = "CU-SGL"
            ElseIf (IsCustomUnit Or IsOtherShape Or IsStandAloneComponentPartsGlass) And strGlassThickness = "Triple Glazed" Then
                TempStr = "CU-TPL"
            ElseIf strGlass <> "H-K LoE 240 Insulated" And strGlass <> "Solar Advanced Control Low-E" And IsTripleGlazed = False And strGlass <> "Single Glazed" _
                And (IsExteriorDoor = False And IsFoldingDoorOrWindow = False And IsSlidingDoor = False And IsLiftandSlide = False And IsMultiSlide = False) _
                And Not LookupAttribute1505 And IsInteriorDoor = False And Not windquesthead And EP_IncreaseLimitCrank = False Then
                ' The first branch that matches wins. Example: a non-impact window, not a door,
                ' with "Clear" glass, not triple glazed, not an EP or XL crank and not flagged by
                ' table 103, gets ALL045.
                TempStr = "ALL045" ' Use this for queries in the PK
            ElseIf strGlass <> "H-K LoE 240 Insulated" And strGlass <> "Solar Advanced Control Low-E" And IsTripleGlazed = False _
                And (IsExteriorDoor = False And IsFoldingDoorOrWindow = False And IsSlidingDoor = False And IsLiftandSlide = False And IsMultiSlide = False) _
                And Not LookupAttribute1505 And IsInteriorDoor = False And Not windquesthead Then
                ' Same as ALL045 but allows "Single Glazed" glass and EP or XL crank models.
                ' Example: a crank-out with "Clear" glass lands here.
                TempStr = "ALL055"
            ElseIf (IsExteriorDoor = False And IsFoldingDoorOrWindow = False And IsSlidingDoor = False And IsLiftandSlide = False And IsMultiSlide = False) _
                And Not LookupAttribute1505 And IsInteriorDoor = False And Not windquesthead Then
                ' Non-door windows that reach this branch have H-K LoE 240 Insulated or Solar
                ' Advanced Control Low-E glass, or are triple glazed. Table 103 units and
                ' Windquest heads are excluded.
                TempStr = "ALL046"
            ElseIf windquesthead Then
                ' Windquest single hungs over the size limit get their own code, ahead of any door
                ' rule.
                TempStr = "ALL047"
            ElseIf strGlass <> "H-K LoE 240 Insulated" And strGlass <> "Solar Advanced Control Low-E" And IsTripleGlazed = False And IsInteriorDoor = False Then
                ' Doors other than interior doors, and table 103 units, with normal glass get
                ' ALL135; the special Low-E and triple glazed ones get ALL136 below.
                TempStr = "ALL135"
            ElseIf IsInteriorDoor = False Then
                TempStr = "ALL136"
            ElseIf strPanel = "5 Lite" Or strPanel = "6 Lite" Or strPanel = "10 Lite" Or strPanel = "12 Lite" Or strPanel = "15 Lite" Or strPanel = "18 Lite" _
               Or strPanel = "12L1TH" Or strPanel = "15L1TH" Then
                ' From here on only interior doors remain, and the code is chosen by panel style.
                ' An unlisted panel style leaves TempStr empty.
                TempStr = "INT1"
            ElseIf strPanel = "1 Lite" And Not ((strNominalSize.StartsWith("1-6") And dblNumPanelsWide = 1) Or (strNominalSize.StartsWith("3-0") And dblNumPanelsWide = 2)) Then
                ' NOTE:  This is if an item is internal and the door is not a narrow single or a pair of narrow panels
                TempStr = "INT2"
            ElseIf strPanel = "1 Lite" Then
                ' Reaching here with "1 Lite" means a narrow door. Example: nominal size starting
                ' "1-6" with 1 panel wide, or "3-0" with 2 panels wide, gets ALL52 instead of
                ' INT2.
                TempStr = "ALL52"
            ElseIf strPanel = "9 Lite Prairie" Then
                TempStr = "INT3"
            ElseIf strPanel = "1L1TH" Or strPanel = "1LA1TH" Or strPanel = "2L1TH" Or strPanel = "2LA1TH" Or _
              strPanel = "1L2TH" Or strPanel = "1LA2TH" Or strPanel = "2L2TH" Or strPanel = "2LA2TH" Then
                TempStr = "INT4"
            ElseIf strPanel = "10 Lite V-Groove" Or strPanel = "15 Lite V-Groove" Then
                ' The V-Groove panels use the answer names "Clear" and "Frosted" directly as
                ' lookup codes.
                TempStr = "Clear"
            ElseIf strPanel = "9 Lite Prairie V-Groove" Then
                TempStr = "Frosted"
            End If
        ElseIf strGlassThickness = "Single Glazed" Or strGlass = "Single Glazed" Then
            ' Impact or blast units use the laminated codes, with the single glazed variant chosen
            ' by either the thickness or the glass answer.
            TempStr = "IPLamiSGL"
        Else
            TempStr = "IPLami"
        End If

        If IsLatitude And strGlassThickness = "Single Glazed" Then
            ' Latitude single glazed overrides any earlier code, including the impact codes.
            TempStr = "Clear"
        End If

        If CC_Is118ThickDBL(thisWindow) Then
            ' Overrides every code chosen above. It runs before the Therma Plus step, whose list
            ' does not include ALL099, so ALL099 never gets "-TP".
            TempStr = "ALL099"
        End If

        ' Add the -TP option to the Low-E's with Therma Plus
        If (strGlass = "Solar Low-E with Therma Plus" Or strGlass = "Solar Control Low-E with Therma Plus" Or _
            strGlass = "Solar Increased Control Low-E with Therma Plus" Or strGlass = "Solar Advanced Control Low-E with Therma Plus") And _
            (TempStr = "ALL045" Or TempStr = "ALL046" Or TempStr = "ALL055" Or TempStr = "ALL135" Or TempStr = "CU-DBL") Then
            ' Example: ALL045 with "Solar Control Low-E with Therma Plus" becomes "ALL045-TP".
            ' Codes outside the listed five keep their name.
            TempStr = TempStr & "-TP"
        End If

        ' A unit package replaces any code chosen above, including a "-TP" suffix.
        If strUnitPackage = "Mountain Air Package" Then
            TempStr = "MTN AIR"
        ElseIf strUnitPackage = "Improved Energy Package" Then
            TempStr = "IE"
        End If

        ' Triple glazed and Energy Performance 4500 units use the triple glazing codes
        If strGlassThickness = "Triple Glazed" Or Energy_Performance_4500_SH_RH Then
            ' The triple glazing codes below can override even the package codes. If no glass name
            ' matches and the glass is not small, the earlier code stays.
            cboxSizeCheck = True

            ' Size filtering for triple glazed glass
            If SourceWindow.glass.Count <> 0 Then
                ' Only the first glass piece is measured. With no glass pieces, cboxSizeCheck
                ' stays True.
                sglWidth = SourceWindow.glass.Item(0).Width
                sglHeight = SourceWindow.glass.Item(0).Height

                ' And binds tighter than Or, so the diagonal limit applies only to the third
                ' group. Example: 5 by 10 matches the first group. 8 by 12 has a diagonal of about
                ' 14.4, under 18, and matches. 10 by 20 has a diagonal of about 22.4 and stays
                ' True.
                If (sglWidth < 6 And sglHeight < 11) Or
                    (sglWidth < 11 And sglHeight < 6) Or
                    ((sglWidth < 11 And sglHeight >= 6) Or (sglHeight < 11 And sglWidth >= 6)) _
                        And Math.Sqrt(sglWidth * sglWidth + sglHeight * sglHeight) < 18 Then
                    cboxSizeCheck = False
                End If
            End If

            ' And binds tighter than Or, so small glass (cboxSizeCheck False) gets TPLGLZ1
            ' whatever the glass name is.
            If IsTripleGlazed And (strGlass = "Solar Low-E" Or strGlass = "Solar Gain Low-E" Or strGlass = "Solar Control Low-E" Or strGlass = "Solar Increased Control Low-E" Or strGlass = "Solar Advanced Control Low-E") Or Not (cboxSizeCheck) Then
                TempStr = "TPLGLZ1"
            ElseIf strGlass = "Non-H-K LoE surface #2/LoE 180 surface #5" Then
                TempStr = "TPLGLZ2"
            ElseIf strGlass = "H-K LoE 270 surface #2/Non-H-K LoE surface #5" Or strGlass = "H-K LoE 240 surface #2/Non-H-K LoE surface #5" Or strGlass = "H-K LoE 366 surface #2/Non-H-K LoE surface #5" Or strGlass = "H-K LoE 340 surface #2/Non-H-K LoE surface #5" Then
                TempStr = "TPLGLZ3"
            End If
        End If

        ' Nothing below changes visibility when no code was found or there is no glass question.
        ' An interior door with an unlisted panel style keeps its answers as they were.
        If TempStr <> "" And Not GlassType Is Nothing Then

            ' Hide all glass answers. The ones the PK table allows will be shown again
            GlassType.HideAllAnswers()
            ' PK Table Lookup to show / hide glass associated with the index
            For Each thisAnswer As WeltaRia.Answer In GlassType.Answers
                Dim map98Filter As String

                ' Secure Glazed skips the table 98 lookup, so answers stay hidden unless a later
                ' Lami, Custom or Forgent rule shows them again.
                If strGlazingBead <> "Secure Glazed" Then

                    ' PK table 98 is keyed by the lookup code and the answer's backend name. Only
                    ' the string "True" allows the answer.
                    GlassLookupAnswer = PK_LookupAttribute(
                        thisWindow,
                        "98",
                        TempStr,
                        thisAnswer.BackendName,
                        "-")
                    ' Check to see if the item should be shown

                    If GlassLookupAnswer = "True" Then
                        map98Filter = thisAnswer.BackendName

                        Select Case map98Filter
                            ' Tinted answers are shown only when the unit is internal or
                            ' defaulting; since IsDefaulting is always True, they are always shown
                            ' here.
                            Case "1/4"" Solar Cool Bronze", "1/4"" Solar Cool Grey", "1/4"" Graylite 14", "Green"
                                ' Tinted products
                                If IsInternal Or IsDefaulting Then
                                    thisAnswer.Visible = True
                                End If

                                ' A custom, other-shape or stand-alone single glazed unit may keep
                                ' a 1/4" tinted answer only if its fractional thickness is exactly
                                ' 1/4".
                                If (IsCustomUnit Or IsOtherShape Or IsStandAloneComponentPartsGlass) And strGlassThickness = "Single Glazed" And thisAnswer.BackendName.Contains("1/4""") Then
                                    If strFracGlassThickness <> "1/4""" Then
                                        thisAnswer.Visible = False
                                    End If
                                End If

                            Case "Pattern 62"
                                ' With IsDefaulting always True, the first part is always False,
                                ' so Pattern 62 is re-shown only for interior doors.
                                If Not (IsInternal Or IsDefaulting) Or IsInteriorDoor Then
                                    thisAnswer.Visible = True
                                End If

                            Case "Art"
                                If IsInternal Or IsDefaulting Then
                                    ' Art is shown only when the chosen glass is "Insulated".
                                    If strGlass = "Insulated" Then
                                        thisAnswer.Visible = True
                                    End If
                                End If

                            Case Else
                                ' Any other answer that table 98 allows is shown.
                                thisAnswer.Visible = True

                        End Select

                        ' No Lamis with Therma Plus on custom, other shape or component part glass
                        If thisAnswer.BackendName.Contains("Lami") And strGlass.Contains("Therma") And (IsCustomUnit Or IsOtherShape Or IsStandAloneComponentPartsGlass) Then
                            ' These two checks run after the Select, so they can hide an answer
                            ' the table allowed. Custom, other-shape and stand-alone glass lose
                            ' Lamis with Therma glass.
                            thisAnswer.Visible = False
                        End If

                        ' For the same shape group this also hides every Lami, plus every answer
                        ' when single glazed at 3/8", 7/16", 1/2" or 9/16".
                        If (thisAnswer.BackendName.Contains("Lami") Or ((strFracGlassThickness = "3/8""" Or strFracGlassThickness = "7/16""" Or strFracGlassThickness = "1/2""" Or strFracGlassThickness = "9/16""") And strGlassThickness = "Single Glazed")) And (IsCustomUnit Or IsOtherShape Or IsStandAloneComponentPartsGlass) Then
                            thisAnswer.Visible = False
                        End If

                        ' Help images for the interior door glass
                        If IsInteriorDoor Then
                            ' The help images depend on panel style and sash species. They are set
                            ' only for interior doors and only for answers the table allowed.
                            If thisAnswer.BackendName = "Clear" And (strPanel = "10 Lite V-Groove" Or strPanel = "15 Lite V-Groove") Then
                                thisAnswer.HelpImage = "QA\Milenix\Images\Glass\IntdoorFauxVGroove.gif"
                            ElseIf thisAnswer.BackendName = "Frosted" And strPanel = "9 Lite Prairie V-Groove" Then
                                thisAnswer.HelpImage = "QA\Milenix\Images\Glass\IntdoorFauxPrairieVGroove.gif"
                            ElseIf thisAnswer.BackendName = "Pantry" And strSashSpecies = "Pine" Then
                                thisAnswer.HelpImage = "QA\Milenix\Images\Glass\IntdoorPinePantry.gif"
                            ElseIf thisAnswer.BackendName = "Pantry" And Not strSashSpecies = "Pine" Then
                                thisAnswer.HelpImage = "QA\Milenix\Images\Glass\IntdoorPantry.gif"
                            End If
                        End If

                    End If

                End If ' strGlazingBead <> "Secure Glazed"

                ' And binds tighter than Or, so stand-alone component glass always enters this
                ' block, whatever the other flags are. The block runs even for Secure Glazed and
                ' can show a Lami that table 98 did not allow.
                If Not IsVinyl And Not ImpactCategory And Not IsFSCSlidingDoor And Not IsFSCExteriorDoor And Not IsFSCSlidingDoorTransom And Not IsFSCSwingingDoorTransom And Not IsSingleSliding And Not IsDoubleSliding And Not IsTripleSliding And Not IsQuadSliding Or IsStandAloneComponentPartsGlass Then
                    ' Check the Lami type against the performance category
                    If thisAnswer.BackendName.Contains("Lami") Then
                        ' LamiTypeVisible decides by the answer name for the top window. It can
                        ' only turn a Lami on here.
                        If LamiTypeVisible(thisWindow, thisAnswer.BackendName) Then
                            thisAnswer.Visible = True
                        End If
                    End If

                    ' Custom glass only applies to Secure Glazed
                    If strGlazingBead = "Secure Glazed" Then
                        ' This runs inside the answer loop but is idempotent. "Custom" is shown
                        ' for Secure Glazed even when table 98 never reaches it.
                        If GlassType.Answers("Custom") IsNot Nothing Then
                            GlassType.Answers("Custom").Visible = True
                        End If
                    End If
                End If

                ' Outside impact categories, and when not on the dev server, these listed Lamis
                ' are always hidden, whatever earlier rules did.
                If Not ImpactCategory And Not IsUserOnDevServer Then
                    Select Case thisAnswer.BackendName
                        Case "Lami55", "Lami55-TE", "Lami56", "Lami56-TE", "Lami57", "Lami57-TE", "Lami72", "Lami73", "Lami80", "Lami80-TE", "Lami81", "Lami81-TE", "Lami82", "Lami83", "Lami84", "Lami85", "Lami85-TE"
                            thisAnswer.Visible = False
                    End Select
                End If

                ' Solar Increased Control glass hides every Lami. This covers the stand-alone
                ' case, because it runs after the re-show rule.
                If strGlass.Contains("Solar Increased Control") AndAlso thisAnswer.BackendName.Contains("Lami") Then
                    thisAnswer.Visible = False
                End If

                ' Champagne spacers hide Lamis unless the performance category is "Standard
                ' Performance" or empty.
                If strGlassSpacer = "Champagne" And thisAnswer.BackendName.Contains("Lami") And Not strPerformanceCat = "Standard Performance" And Not strPerformanceCat = "" Then
                    thisAnswer.Visible = False
                End If

                ' For Forgent Series in Impact Missile D - Zone 4, LamiTypeVisible alone decides
                ' each Lami, both showing and hiding. This undoes the hides from the three rules
                ' above.
                If SourceWindow.SeriesName = "Forgent Series" AndAlso strPerformanceCat = "Impact Missile D - Zone 4" AndAlso thisAnswer.BackendName.Contains("Lami") Then
                    LamiVisible = LamiTypeVisible(thisWindow, thisAnswer.BackendName)
                    If LamiVisible Then
                        thisAnswer.Visible = True
                    Else
                        thisAnswer.Visible = False
                    End If
                End If

            Next 'answers loop

            ' Size limits for the tinted glass
            Dim SolarCoolSizeOK As Boolean = True
            ' Each flag turns False when the unit passes that tint's size limit; the limits for
            ' non-rectangles are 2 smaller.
            Dim GrayliteSizeOK As Boolean = True
            Dim LargeSizeOK As Boolean = True
            Dim IsGrilleAppTwenty As Boolean = False
            ' Grille application "20" skips every size limit. It cannot skip the Neat+ or oversize
            ' test below.
            If thisWindow.Grilleapp IsNot Nothing AndAlso thisWindow.Grilleapp.GAI = "20" Then
                IsGrilleAppTwenty = True
            End If

            Dim HideTintedGlass As Boolean = False
            If SourceWindow.Shape = WeltaRia.WindowTypes.Rectangle And Not IsGrilleAppTwenty Then
                ' Example: 72 by 72 is too big for Solar Cool because both sides exceed 70. 72 by
                ' 60 is fine, since only one side exceeds 70 and neither exceeds 128.
                If SourceWindow.Width > 70 And SourceWindow.Height > 70 Or SourceWindow.Width > 128 Or SourceWindow.Height > 128 Then
                    SolarCoolSizeOK = False
                End If
                If SourceWindow.Width > 63 And SourceWindow.Height > 63 Or SourceWindow.Width > 94 Or SourceWindow.Height > 94 Then
                    GrayliteSizeOK = False
                End If
                ' The area test is in square feet. Example: 60 by 80 is 4800 / 144 = 33.3, which
                ' exceeds 33.
                If SourceWindow.Width > 60 And SourceWindow.Height > 60 Or SourceWindow.Width > 110 Or SourceWindow.Height > 110 Or SourceWindow.Width * SourceWindow.Height / 144 > 33 Then
                    LargeSizeOK = False
                End If
            ElseIf Not IsGrilleAppTwenty Then
                If SourceWindow.Width > 68 And SourceWindow.Height > 68 Or SourceWindow.Width > 126 Or SourceWindow.Height > 126 Then
                    SolarCoolSizeOK = False
                End If
                If SourceWindow.Width > 61 And SourceWindow.Height > 61 Or SourceWindow.Width > 92 Or SourceWindow.Height > 92 Then
                    GrayliteSizeOK = False
                End If
                If SourceWindow.Width > 60 And SourceWindow.Height > 60 Or SourceWindow.Width > 110 Or SourceWindow.Height > 110 Or SourceWindow.Width * SourceWindow.Height / 144 > 33 Then
                    LargeSizeOK = False
                End If
            End If

            If strGlassPreserve.Contains("with Neat+ Coating") Then
                HideTintedGlass = True
            End If

            ' Tints are hidden for a Neat+ coating, or for rectangles above 94 by 94 or over 128
            ' on either side. Example: 100 by 90 keeps them. Unlike the limits above, this test
            ' ignores the grille application.
            If strGlassPreserve.Contains("with Neat+ Coating") Or (SourceWindow.Shape = WeltaRia.WindowTypes.Rectangle And (SourceWindow.Width > 94 And SourceWindow.Height > 94 Or SourceWindow.Width > 128 Or SourceWindow.Height > 128)) Or (Not SourceWindow.Shape = WeltaRia.WindowTypes.Rectangle And (SourceWindow.Width > 92 And SourceWindow.Height > 92 Or SourceWindow.Width > 126 Or SourceWindow.Height > 126)) Then
                HideTintedGlass = True
            End If

            ' And binds tighter than Or, so Solar Cool is hidden when it is too big, or for any 78
            ' thick triple glazed unit.
            If Not SolarCoolSizeOK Or IsTripleGlazed And Is78Thick Then
                If GlassType.Answers("1/4"" Solar Cool Bronze") IsNot Nothing Then
                    GlassType.Answers("1/4"" Solar Cool Bronze").Visible = False
                End If
                If GlassType.Answers("1/4"" Solar Cool Grey") IsNot Nothing Then
                    GlassType.Answers("1/4"" Solar Cool Grey").Visible = False
                End If
            End If

            ' Graylite follows the same pattern with its own size limit.
            If Not GrayliteSizeOK Or IsTripleGlazed And Is78Thick Then
                If GlassType.Answers("1/4"" Graylite 14") IsNot Nothing Then
                    GlassType.Answers("1/4"" Graylite 14").Visible = False
                End If
            End If

            ' The 1/4" Laminated answer is hidden for 78 thick triple glazed units and for Solar
            ' Gain Low-E glass.
            If IsTripleGlazed And Is78Thick Or strGlass = "Solar Gain Low-E" Then
                If GlassType.Answers("1/4"" Laminated") IsNot Nothing Then
                    GlassType.Answers("1/4"" Laminated").Visible = False
                End If
            End If

            ' Plain and 1/4" tints are hidden together. Each lookup is checked for Nothing because
            ' not every product carries every answer.
            If HideTintedGlass Then
                If GlassType.Answers("Bronze") IsNot Nothing Then
                    GlassType.Answers("Bronze").Visible = False
                End If
                If GlassType.Answers("Grey") IsNot Nothing Then
                    GlassType.Answers("Grey").Visible = False
                End If
                If GlassType.Answers("Green") IsNot Nothing Then
                    GlassType.Answers("Green").Visible = False
                End If
                If GlassType.Answers("1/4"" Solar Cool Bronze") IsNot Nothing Then
                    GlassType.Answers("1/4"" Solar Cool Bronze").Visible = False
                End If
                If GlassType.Answers("1/4"" Solar Cool Grey") IsNot Nothing Then
                    GlassType.Answers("1/4"" Solar Cool Grey").Visible = False
                End If
                If GlassType.Answers("1/4"" Graylite 14") IsNot Nothing Then
                    GlassType.Answers("1/4"" Graylite 14").Visible = False
                End If
            End If

            If IsAnyForgent Then
                ' Forgent units pass "Custom" to ValidateInternalAnswers and never offer Art.
                thisGlassList.Add("Custom")
                If GlassType.Answers("Art") IsNot Nothing Then
                    GlassType.Answers("Art").Visible = False
                End If
            End If

        End If 'TempStr <> ""

        ' Component parts without glass get no glass answers
        If IsComponentPartsHardwareNoGlass Or IsComponentPartsExtCasing Or IsComponentPartsIntCasing Or IsComponentPartsExtensionJambs Or IsBulkFasteners Or IsBulkPaint Or IsComponentPartsFrameComponents Or IsComponentPartsSashComponents Or IsComponentPartsWeatherstrip Or IsComponentPartsOperatorCover Or IsComponentPartsGlazingBead _
            Or (IsComponentPartsStops AndAlso Not IsComponentPartsStopsNeedGlassOption) Or IsComponentPartsOtherComponent Or IsComponentPartsMiscKit Or IsComponentPartsPDLKit Or IsComponentPartsSaddle Then
            ' The question stays visible but with no visible answers. This runs even when TempStr
            ' was empty.
            If Not GlassType Is Nothing Then GlassType.HideAllAnswers()
        End If

        If (strUnitType = "Screen Only" Or strUnitType = "Frame Only" And Not (IsDoubleHung Or IsSingleHung Or IsDoubleHungBay Or IsSingleHungBay Or IsPocketWindow) Or strUnitType = "Grille Only" Or strUnitType = "Combination Only" Or strUnitType = "Astragal Only" Or strUnitType = "Stationary Astragal Only" Or strGlass.Contains("No Glass") _
            Or strUnitType = "Jambliner Only" And (strSubUnitType = "All w/o Balances" Or strSubUnitType = "Left w/o Balances" Or strSubUnitType = "Right w/o Balances") _
            Or (IsCustomUnit Or IsOtherShape) And strFracGlassThickAsNum = 0 Or IsFourFiveHundredFixed And strPTACLouver.Contains("Blank-Off")) And Not GlassType Is Nothing Then
            ' This hides the whole question, unlike HideAllAnswers. Frame Only hides it only for
            ' units that are not hung or pocket windows, and custom or other shapes hide it when
            ' the glass-piece count converts to 0.
            GlassType.Visible = False
        End If

        ' Runs after the hide rule above, so on the dev server vinyl frame-only hung, slider and
        ' double hung bay units get the question back.
        If IsUserOnDevServer And IsVinyl And strUnitType = "Frame Only" And (IsDoubleHung Or IsSingleHung Or IsSingleSlider Or IsDoubleHungBay) And Not GlassType Is Nothing Then
            GlassType.Visible = True
        End If

        ' Stand-alone glass always shows the question, overriding the hide rules above.
        If IsStandAloneComponentPartsGlass And Not GlassType Is Nothing Then
            GlassType.Visible = True
        End If

        ' This runs last among the visibility rules, so it wins over them. Fiberglass new door
        ' panels and myQ units hide glass unless the glass size mentions Milenix Glass or the
        ' panel style is custom with glass.
        If strSashMat = "Fiberglass" And (IsNewKDoorPanels Or IsCGImyQ) And Not (strGlassSize.Contains("Milenix Glass") Or strPanel = "Custom Panel Style w/ Glass") Then
            If Not GlassType Is Nothing Then GlassType.Visible = False
        End If

        ' Doors cannot keep these Lamis - switch them to Custom
        If (IsExteriorDoor Or IsSlidingDoor Or IsMultiSlide Or IsFoldingDoor) AndAlso GlassType IsNot Nothing AndAlso GlassType.CurrentAnswer IsNot Nothing AndAlso _
            (GlassType.CurrentAnswerBackendName = "Lami20" Or GlassType.CurrentAnswerBackendName = "Lami21" Or GlassType.CurrentAnswerBackendName = "Lami23" Or GlassType.CurrentAnswerBackendName = "Lami24" Or _
             GlassType.CurrentAnswerBackendName = "Lami25" Or GlassType.CurrentAnswerBackendName = "Lami28" Or GlassType.CurrentAnswerBackendName = "Lami36" Or GlassType.CurrentAnswerBackendName = "Lami37" Or _
             GlassType.CurrentAnswerBackendName = "Lami41" Or GlassType.CurrentAnswerBackendName = "Lami43" Or GlassType.CurrentAnswerBackendName = "Lami46" Or GlassType.CurrentAnswerBackendName = "Lami49" Or _
             GlassType.CurrentAnswerBackendName = "Lami50" Or GlassType.CurrentAnswerBackendName = "Lami60" Or GlassType.CurrentAnswerBackendName = "Lami62" Or GlassType.CurrentAnswerBackendName = "Lami63" Or _
             GlassType.CurrentAnswerBackendName = "Lami64" Or GlassType.CurrentAnswerBackendName = "Lami66") Then
            ' Doors holding one of the listed Lamis are moved to Custom, but only if that answer
            ' exists; otherwise the current answer stays.
            If GlassType.Answers("Custom") IsNot Nothing Then
                GlassType.CurrentAnswer = GlassType.Answers("Custom")
            End If
        End If

        ' The Lami58 switch applies only when translation rule 34 is allowed for this unit.
        If QATranslate_IsTranslateAllowed(SourceWindow, 34) Then
            If (Not GlassType Is Nothing AndAlso Not GlassType.CurrentAnswer Is Nothing) And GlassType.CurrentAnswerBackendName = "Lami58" Then
                ' Lami58 moves to Custom only for double glazed units that are not lift-and-slide,
                ' double or triple sliders, Traditional hung groups, new door panels or Craftsman.
                If Not (IsLiftandSlide Or IsDoubleSlider Or IsTripleSlider Or ((IsAmendment4500DHGroup Or IsAmendment4500SHGroup Or IsAmendment4500SashKit Or IsDoubleSingleHungStudio Or IsDoubleSingleHungTransom) And strModel.Contains("Traditional")) Or IsNewKDoorPanels Or strModel = "Craftsman") And IsDoubleGlazed Then
                    ' It also keeps Lami58 for direct set frames, XL or EP crank and push out
                    ' models, and Vivante.
                    If Not ((strFrameType = "OGEE Direct Set" Or strFrameType = "Beveled Direct Set" Or strFrameType = "Direct Set" Or strModel.Contains("XL Crank Out") Or strModel.Contains("EP Crank Out") Or strModel.Contains("EP Push Out") Or IsVivante) And IsDoubleGlazed) Then
                        If GlassType.Answers("Custom") IsNot Nothing Then
                            GlassType.CurrentAnswer = GlassType.Answers("Custom")
                        End If
                    End If
                End If
            End If
        End If

        If Not GlassType Is Nothing Then
            ' Pet portal glass answers containing "Clear" or "Obscure" force the main glass to
            ' Clear. The answer is marked as set by the filter.
            If CC_IsCGImyQ(SourceWindow) Then
                Dim pet_glass_pref As String = GetQuestionCurrentBackEndValue(SourceWindow, "myQ Pet Portal", "Glass", True, "")
                'If the pet portal glass is Clear or Obscure then default to Clear
                If pet_glass_pref.Contains("Clear") Or pet_glass_pref.Contains("Obscure") Then
                    GlassType.SetCurrentAnswer("Clear")
                    GlassType.AnsweredBy = AnsweredBy.Filter
                End If
            End If
        End If

        ' Both validators run only after every visibility and answer change above, so they see the
        ' final state of the question.
        ValidateInternalAnswers(SourceWindow, GlassType, thisGlassList)
        ' Call the validate question function
        ValidateCurrentQuestion(GlassType, SourceWindow)

        'Set the entire glass section to match
        'so if you have a unit with several glass sections, they should share the same lites
        If thisWindow.SeriesName = "Advantage Series" Then

            ' For an Advantage Series unit, every glass sub unit after the first copies the first
            ' sub unit's Glass Type answer. The copy happens only when that answer exists and is
            ' visible here, and the question is then locked.
            If Not GlassType Is Nothing Then
                Dim ParentSubUnitList As New WindowList
                For Each SubUnit As WeltaRia.Window In FindSubUnits(thisWindow, "Glass")
                    ParentSubUnitList.Add(SubUnit)
                Next

                ' With one glass sub unit, or when editing the first one, nothing is copied or
                ' locked.
                If ParentSubUnitList.Count > 1 Then
                    If Not SourceWindow Is ParentSubUnitList(0) Then
                        'Should match the first unit's lite type
                        Dim masterGlass As String = GetQuestionCurrentBackEndValue(ParentSubUnitList(0), "Glass", "Glass Type", True, "")
                        ' An empty master answer leaves this sub unit unchanged.
                        If masterGlass <> "" Then
                            If Not GlassType.Answers(masterGlass) Is Nothing Then
                                If GlassType.Answers(masterGlass).Visible = True Then
                                    GlassType.SetCurrentAnswer(masterGlass)
                                    GlassType.Locked = True
                                End If
                            End If
                        End If

                    End If
                End If
            End If
        End If

    End Sub

#End Region

End Class
