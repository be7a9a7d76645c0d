' Narrows the hardware color question for one configured window or door to the colors its hardware
' allows, then adjusts the chosen answer and whether the question is shown.
' Filter_HardwareColorQuestion reads the current backend values of the unit and hardware
' questions, asks CSSharedFunctions for a set of classification flags, and derives series and
' model flags of its own. A long ElseIf chain turns these into one hardware type code. When a code
' is found, every answer is hidden and only those the attribute lookup marks True for that code
' are shown again. Later blocks hide or force individual colors, move the current answer to a
' replacement color, and decide whether the whole question is hidden. The extra answer names
' collected along the way and the question are then passed to the two validation calls, which run
' last.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports TormeVex
Imports ZALDETIA.ComponentLibrary
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Hardware_Accessories

    Inherits WeltaRia.VSAPKLibrary


    ''' <summary>
    ''' HardwareColor is changed in place: its answers' Visible flags, its own Visible flag, its
    ''' CurrentAnswer and, in the lift and slide case, its AnsweredBy. SourceWindow supplies every
    ''' input value and classification flag, through the shared helpers and its question groups.
    ''' </summary>
    Private Sub Filter_HardwareColorQuestion(ByVal SourceWindow As AWindow, ByRef HardwareColor As WeltaRia.Question)
        ' With no question to filter there is nothing to do, so the method returns before any
        ' lookup runs and before the validation calls at the end.
        If HardwareColor Is Nothing Then
            Return
        End If
        ' HideHardwareColor is set by the decision chain near the end and is only ever applied as
        ' hiding; nothing in this method sets the question itself back to visible.
        Dim HideHardwareColor As Boolean
        Dim IsVinylFlag As Boolean
        Dim IsWindquestFlag As Boolean, IsLatitudeFlag As Boolean, IsForgentFlag As Boolean, IsUltraFlag As Boolean
        Dim IsHeritageFlag As Boolean, IsClassicFlag As Boolean
        Dim IsVistaLuxeCollectionALFlag As Boolean, IsVistaLuxeFlag As Boolean, IsVivanteFlag As Boolean
        Dim IsPushOutOpeningTypeFlag As Boolean
        Dim IsHighQualityVentSashFlag As Boolean
        Dim IsVinylWindowFlag As Boolean
        Dim IsOperatorWindowFlag As Boolean
        Dim IsVinylDoorFlag As Boolean
        ' AnswerList collects answer backend names that some hardware type branches add, such as
        ' Chrome - PVD for XD1 or the seven VistaLuxe finishes for BW1. It is handed to
        ' CSSharedFunctions.ValidateInternalAnswers at the end and stays empty when no such branch
        ' matches.
        Dim AnswerList As New List(Of String)

        ' Every derived flag starts False, so only the test below that sets it can make it True.
        IsVinylFlag = False
        IsWindquestFlag = False
        IsLatitudeFlag = False
        IsForgentFlag = False
        IsUltraFlag = False
        IsVistaLuxeFlag = False
        IsVistaLuxeCollectionALFlag = False
        IsHeritageFlag = False
        IsClassicFlag = False
        IsVivanteFlag = False
        IsPushOutOpeningTypeFlag = False
        IsHighQualityVentSashFlag = False
        IsVinylWindowFlag = False
        IsOperatorWindowFlag = False
        IsVinylDoorFlag = False

        Dim ComponentPart As String
        Dim HandleType As String
        Dim DoorHardware As String
        ' HardwareType starts empty. If it is still empty after the selection chain, the color
        ' lookup is skipped and the answers keep the visibility they had on entry.
        Dim HardwareType As String = ""
        Dim Hinging As String
        Dim ModelBackendValue As String
        Dim NiteLatchFallProtect As String
        Dim PrimaryOperation As String
        Dim Thickness As String
        Dim SwingingScreen As String
        Dim LockStyle As String
        Dim SubUnitType As String
        ' AttributeValue is reused by two lookups, the per-answer color test and the component
        ' part test, and each overwrites it before reading.
        Dim AttributeValue As String = ""
        Dim UnitType As String
        Dim WindowHandleType As String
        Dim WindowHardware As String
        Dim WithHardware As String
        Dim HardwareQuestionGroup As QuestionGroup
        Dim DoorHardwareColor As Question
        ' FixedValue is used only by the Sash Only 4500 sliding door rule in the decision chain.
        Dim FixedValue As String

        ' Get the needed question values
        ModelBackendValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
        UnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        SubUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True, "")
        ComponentPart = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part", True, "")
        PrimaryOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True, "")
        Hinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
        DoorHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True, "")
        HandleType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Handle Type", True, "")
        LockStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Lock Style", True, "")
        WindowHandleType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Handle Type", True, "")
        WindowHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Hardware", True, "")
        WithHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "With Hardware", True, "")
        NiteLatchFallProtect = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Nite Latch/Fall Protection", True, "")
        SwingingScreen = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen", True, "")
        Thickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Thickness", True, "")

        'Run Test Rules to load all flags before checking them.
        Dim IsInswingCasementFlag As Boolean = CSSharedFunctions.CC_IsInswingCasement(SourceWindow)
        ' All classification flags are computed up front, whether or not the branch that reads
        ' them is reached, so every CC_ helper listed here runs on each call.
        Dim IsInswingFrenchCasementFlag As Boolean = CSSharedFunctions.CC_IsInswingFrenchCasement(SourceWindow)
        Dim IsAwningFlag As Boolean = CSSharedFunctions.CC_IsAwning(SourceWindow)
        Dim IsExteriorDoorFlag As Boolean = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
        Dim IsSlidingDoorFlag As Boolean = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
        Dim IsLiftAndSlideFlag As Boolean = CSSharedFunctions.CC_IsLiftandSlide(SourceWindow)
        Dim IsMultiSlideFlag As Boolean = CSSharedFunctions.CC_IsMultiSlide(SourceWindow)
        Dim IsPivotDoorFlag As Boolean = CSSharedFunctions.CC_IsPivotDoor(SourceWindow)
        Dim IsPocketWindowFlag As Boolean = CSSharedFunctions.CC_IsPocketWindow(SourceWindow)
        Dim IsSashKitFlag As Boolean = CSSharedFunctions.CC_IsSashKit(SourceWindow)
        Dim IsDoubleHungFlag As Boolean = CSSharedFunctions.CC_IsDoubleHung(SourceWindow)
        Dim IsDoubleSliderFlag As Boolean = CSSharedFunctions.CC_IsDoubleSlider(SourceWindow)
        Dim IsTripleSliderFlag As Boolean = CSSharedFunctions.CC_IsTripleSlider(SourceWindow)
        Dim IsSingleSlidingFlag As Boolean = CSSharedFunctions.CC_IsSingleSliding(SourceWindow)
        Dim IsDoubleSlidingFlag As Boolean = CSSharedFunctions.CC_IsDoubleSliding(SourceWindow)
        Dim IsTripleSlidingFlag As Boolean = CSSharedFunctions.CC_IsTripleSliding(SourceWindow)
        Dim IsQuadSlidingFlag As Boolean = CSSharedFunctions.CC_IsQuadSliding(SourceWindow)
        Dim IsSingleHungFlag As Boolean = CSSharedFunctions.CC_IsSingleHung(SourceWindow)
        Dim IsSingleSliderFlag As Boolean = CSSharedFunctions.CC_IsSingleSlider(SourceWindow)
        Dim IsPictureSliderFlag As Boolean = CSSharedFunctions.CC_IsPictureSlider(SourceWindow)
        Dim IsForgentSlidingWindowFlag As Boolean = CSSharedFunctions.CC_IsForgentSlidingWindow(SourceWindow)
        Dim IsForgentTripleSlidingWindowFlag As Boolean = CSSharedFunctions.CC_IsForgentTripleSlidingWindow(SourceWindow)
        Dim IsDoubleHungBayFlag As Boolean = CSSharedFunctions.CC_IsDoubleHungBay(SourceWindow)
        Dim IsSingleHungBayFlag As Boolean = CSSharedFunctions.CC_IsSingleHungBay(SourceWindow)
        Dim IsCasementFlag As Boolean = CSSharedFunctions.CC_IsCasement(SourceWindow)
        Dim IsFrenchCasementFlag As Boolean = CSSharedFunctions.CC_IsFrenchCasement(SourceWindow)
        Dim IsCasementBayFlag As Boolean = CSSharedFunctions.CC_IsCasementBay(SourceWindow)
        Dim IsCasementBowFlag As Boolean = CSSharedFunctions.CC_IsCasementBow(SourceWindow)
        Dim IsStatSashFlag As Boolean = CSSharedFunctions.CC_IsStatSash(SourceWindow)
        Dim IsAllStatFlag As Boolean = CSSharedFunctions.CC_IsAllStat(SourceWindow)
        Dim IsFoldingDoorOrWindowFlag As Boolean = CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)
        Dim IsSingleManualFlag As Boolean = CSSharedFunctions.CC_IsSingleManual(SourceWindow)
        Dim IsDoubleManualFlag As Boolean = CSSharedFunctions.CC_IsDoubleManual(SourceWindow)
        Dim IsVentCSAWGroupFlag As Boolean = CSSharedFunctions.CC_IsVentCSAWGroup(SourceWindow)
        Dim IsBasementFlag As Boolean = CSSharedFunctions.CC_IsBasement(SourceWindow)
        Dim IsComponentPartsHardwareFlag As Boolean = CSSharedFunctions.CC_IsComponentPartsHardware(SourceWindow)
        Dim IsComponentPartsFlag As Boolean = CSSharedFunctions.CC_IsComponentParts(SourceWindow)
        Dim Is4500Flag As Boolean = CSSharedFunctions.CC_Is4500(SourceWindow)
        Dim IsTiltTurnFlag As Boolean = CSSharedFunctions.CC_IsTiltTurn(SourceWindow)
        Dim IsTiltSlideDoorFlag As Boolean = CSSharedFunctions.CC_IsTiltSlideDoor(SourceWindow)
        Dim IsInternalFlag As Boolean = CSSharedFunctions.CC_IsInternal(SourceWindow)
        Dim IsCornerSectionFlag As Boolean = CSSharedFunctions.CC_IsCornerSection(SourceWindow)
        Dim IsTeutonicEntranceDoorFlag As Boolean = CSSharedFunctions.CC_IsTeutonicEntranceDoor(SourceWindow)
        Dim IsVentingSideliteFlag As Boolean = CSSharedFunctions.CC_IsVentingSidelite(SourceWindow)
        Dim IsUserOnDevServerFlag As Boolean = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
        ' IsChestnutBronzeAuthorized feeds only the Chestnut Bronze rule near the end.
        Dim IsChestnutBronzeAuthorized As Boolean = CSSharedFunctions.CC_IsChestnutBronzeAuthorized(SourceWindow)
        Dim IsFSCExteriorDoorFlag As Boolean = CSSharedFunctions.CC_IsFSCExteriorDoor(SourceWindow)
        Dim IsFSCSlidingDoorFlag As Boolean = CSSharedFunctions.CC_IsFSCSlidingDoor(SourceWindow)
        Dim IsOctagonFlag As Boolean = CSSharedFunctions.CC_IsOctagon(SourceWindow)
        Dim IsAshleyNortonFlag As Boolean = CSSharedFunctions.CC_IsAshleyNorton(SourceWindow)

        ' IsVinylFlag groups three series by a substring of SeriesName, plus whatever CC_Is4500
        ' reports. It is computed apart from the series flags below, so a Windquest unit has both
        ' IsVinylFlag and IsWindquestFlag set.
        If SourceWindow.SeriesName.ToString.Contains("Windquest") Or SourceWindow.SeriesName.ToString.Contains("Latitude") Or SourceWindow.SeriesName.ToString.Contains("Forgent") Or Is4500Flag Then
            IsVinylFlag = True
        End If
        ' Contains matches any model whose backend value includes Push Out, for example EP Push
        ' Out, while the Viewport test below must match exactly.
        If ModelBackendValue.Contains("Push Out") Then
            IsPushOutOpeningTypeFlag = True
        End If
        If ModelBackendValue = "Viewport" Then
            IsHighQualityVentSashFlag = True
        End If

        'Flag definitions for all the product lines
        If SourceWindow.SeriesName.ToString.Contains("Windquest") Then
            ' Only the first matching substring sets a series flag, so at most one of these nine
            ' flags is True. Order matters: a VistaLuxe Collection AL series name also contains
            ' VistaLuxe and is caught by the earlier test, leaving IsVistaLuxeFlag False for it.
            IsWindquestFlag = True
        ElseIf SourceWindow.SeriesName.ToString.Contains("Latitude") Then
            IsLatitudeFlag = True
        ElseIf SourceWindow.SeriesName.ToString.Contains("Forgent") Then
            IsForgentFlag = True
        ElseIf SourceWindow.SeriesName.ToString.Contains("Ultra") Then
            IsUltraFlag = True
        ElseIf SourceWindow.SeriesName.ToString.Contains("Heritage") Then
            IsHeritageFlag = True
        ElseIf SourceWindow.SeriesName.ToString.Contains("Classic") Then
            IsClassicFlag = True
        ElseIf SourceWindow.SeriesName.ToString.Contains("VistaLuxe Collection AL") Then
            IsVistaLuxeCollectionALFlag = True
        ElseIf SourceWindow.SeriesName.ToString.Contains("VistaLuxe") Then
            IsVistaLuxeFlag = True
        ElseIf SourceWindow.SeriesName.ToString.Contains("Vivante") Then
            IsVivanteFlag = True
        End If

        'Is Vinyl Window
        If IsDoubleHungFlag Or IsDoubleSliderFlag Or IsTripleSliderFlag Or IsSingleHungFlag Or IsSingleSliderFlag Or IsPictureSliderFlag Or IsDoubleHungBayFlag Or IsSingleHungBayFlag Or IsPocketWindowFlag Or IsSingleSlidingFlag Then
            ' Because of the ElseIf, the three groups are exclusive: a unit classified as a hung,
            ' slider or pocket window is never also marked as an operator window or vinyl door
            ' here, even if other CC_ flags are set.
            IsVinylWindowFlag = True
        ElseIf IsAwningFlag Or IsCasementFlag Or IsFrenchCasementFlag Or IsCasementBowFlag Or IsCasementBayFlag Or IsInswingCasementFlag Or IsInswingFrenchCasementFlag Then
            IsOperatorWindowFlag = True

        'Is Vinyl Door
        ElseIf IsExteriorDoorFlag And Not IsVentingSideliteFlag Or IsSlidingDoorFlag Or IsLiftAndSlideFlag Or IsMultiSlideFlag Or IsTiltSlideDoorFlag Or IsFoldingDoorOrWindowFlag And IsVistaLuxeCollectionALFlag Then
            ' And binds tighter than Or, so this reads: exterior door that is not a venting
            ' sidelite, or sliding, lift and slide, multi-slide or tilt slide door, or folding
            ' unit in the VistaLuxe Collection AL series. A venting sidelite therefore counts as a
            ' vinyl door only through one of the other terms.
            IsVinylDoorFlag = True
        End If

        ' Determine the hardware type used to look up the allowed colors
        If IsVistaLuxeCollectionALFlag And Not IsMultiSlideFlag Then
            ' For VistaLuxe Collection AL units other than multi-slide, a Crank Out model always
            ' maps to VLAL3. Otherwise doors (exterior, folding, pivot, lift and slide) are keyed
            ' on the door handle type and windows on the window handle type: a handle containing
            ' Purity gives VLAL1A, any handle other than exactly Dallas gives VLAL1B, and Dallas
            ' gives VLAL1C. An empty handle value is not Dallas, so it gives VLAL1B.
            If ModelBackendValue = "Crank Out" Then
                HardwareType = "VLAL3"
            ElseIf IsExteriorDoorFlag Or IsFoldingDoorOrWindowFlag Or IsPivotDoorFlag Or IsLiftAndSlideFlag Then
                If HandleType.Contains("Purity") Then
                    HardwareType = "VLAL1A"
                ElseIf HandleType <> "Dallas" Then
                    HardwareType = "VLAL1B"
                Else
                    HardwareType = "VLAL1C"
                End If
            ElseIf WindowHandleType.Contains("Purity") Then
                HardwareType = "VLAL1A"
            ElseIf WindowHandleType <> "Dallas" Then
                HardwareType = "VLAL1B"
            Else
                HardwareType = "VLAL1C"
            End If
        ElseIf IsVistaLuxeCollectionALFlag And IsMultiSlideFlag Then
            HardwareType = "VLAL2"
        ElseIf IsUltraFlag And IsFSCExteriorDoorFlag Then
            ' Each ElseIf from here on is tried only when all tests above it failed, so order
            ' decides precedence: an Ultra FSC exterior door gets FSC-XD even if its handle is one
            ' of the BW1 names below, and a more specific test must stay ahead of a broader one.
            HardwareType = "FSC-XD"
        ElseIf IsUltraFlag And IsFSCSlidingDoorFlag And DoorHardware = "Multi-Point Lock w/ Keyed Cylinder" Then
            ' Ultra FSC sliding doors map only for these three exact DoorHardware values; any
            ' other value falls through to the later sliding door tests.
            HardwareType = "FSC-SP3"
        ElseIf IsUltraFlag And IsFSCSlidingDoorFlag And (DoorHardware = "Single Point Lock w/ Keyed Cylinder" Or DoorHardware = "Single Point Lock w/o Keyed Cylinder") Then
            HardwareType = "FSC-SP5"
        ElseIf HandleType = "Boulder" Or HandleType = "Lakeshore" Or HandleType = "Santa Monica" Or HandleType = "Richland" Or HandleType = "Concord" Or HandleType = "Cody" Or HandleType = "Bristol" Or HandleType = "Kensington" Then
            ' The BW1 handle names apply to any series or unit kind that the branches above did
            ' not catch.
            HardwareType = "BW1"
            ' Folding doors with manual operation and a chosen color package override BW1 with
            ' FD1- followed by the package backend name, so package X gives FD1-X. Specify Colors
            ' or an empty package keeps BW1.
            If IsFoldingDoorOrWindowFlag And (IsSingleManualFlag Or IsDoubleManualFlag) Then
                Dim HardwareColorPackage As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color Package", True, "")
                If Not (HardwareColorPackage = "Specify Colors" Or HardwareColorPackage = "") Then
                    HardwareType = "FD1-" & HardwareColorPackage
                End If
            End If
            ' For VistaLuxe these seven finish names are added to AnswerList for the validation
            ' call at the end, in addition to the BW1 lookup rather than instead of it.
            If IsVistaLuxeFlag Then
                AnswerList.Add("Antique Brass")
                AnswerList.Add("Antique Nickel")
                AnswerList.Add("Bright Brass - PVD")
                AnswerList.Add("Dull (Brushed) Chrome")
                AnswerList.Add("Satin Brass")
                AnswerList.Add("Oil Rubbed")
                AnswerList.Add("Smoky Gray (Distressed)")
            End If
        ElseIf IsSingleSlidingFlag Or IsDoubleSlidingFlag Or IsTripleSlidingFlag Or IsQuadSlidingFlag Then
            HardwareType = "SL1"
        ElseIf IsVivanteFlag Then
            HardwareType = "ARI"
        ElseIf IsForgentFlag And ModelBackendValue.Contains("Glastra/Wood") And (IsCasementFlag Or IsAwningFlag) Then
            If WindowHardware.Contains("Ashlar") Then
                HardwareType = "FORGENT-ASHLAR"
            Else
                HardwareType = "FORGENT-CSMT"
            End If
        ElseIf IsForgentFlag Then
            If WindowHardware.Contains("Ashlar") Then
                HardwareType = "FORGENT-ASHLAR"
            Else
                HardwareType = "FORGENT"
            End If
        ElseIf IsBasementFlag Then
            HardwareType = "BS"
        ElseIf LockStyle = "Spoon" Then
            HardwareType = "Spoon"
        ElseIf (IsVinylWindowFlag Or IsSashKitFlag) And Not IsVinylFlag And Not (ModelBackendValue = "Traditional") And Not (ModelBackendValue = "Magnum") And Not (ModelBackendValue = "Old World Classic") And Not IsPocketWindowFlag And Not (LockStyle = "Spoon") Then
            HardwareType = "SW1"
        ElseIf IsVinylWindowFlag And (Not IsSashKitFlag And Not (UnitType = "Sash Only")) And (ModelBackendValue = "Traditional" Or ModelBackendValue = "Magnum" Or ModelBackendValue = "Old World Classic" Or IsPocketWindowFlag) Then
            HardwareType = "SW3"
        ElseIf (IsVinylWindowFlag And UnitType = "Sash Only" Or IsSashKitFlag) And (ModelBackendValue = "Traditional" Or ModelBackendValue = "Magnum" Or ModelBackendValue = "Old World Classic" Or IsPocketWindowFlag) Then
            HardwareType = "SW3-DHSASH"
        ElseIf IsVinylWindowFlag And IsLatitudeFlag And Not IsSingleHungFlag And Not IsSingleSliderFlag And Not IsPictureSliderFlag And Not IsSingleHungBayFlag Then
            HardwareType = "SW4"
        ElseIf IsVinylWindowFlag Then
            HardwareType = "WQ2"
        ElseIf WindowHardware.Contains("Ashlar") Then
            HardwareType = "SW7"
        ElseIf IsAwningFlag And WindowHardware.Contains("Electronic Operator") Then
            HardwareType = "AEO"
        ElseIf (IsCasementFlag Or IsAwningFlag) And ModelBackendValue = "Crank Out" And IsOctagonFlag Then
            HardwareType = "OCT"
        ElseIf IsOperatorWindowFlag And Not IsVinylFlag And Not IsPushOutOpeningTypeFlag And Not IsInswingCasementFlag And Not IsInswingFrenchCasementFlag And Not IsUltraFlag And Not IsVistaLuxeFlag Then
            HardwareType = "SW1"
        ElseIf IsOperatorWindowFlag And IsLatitudeFlag Then
            HardwareType = "SW2"
        ElseIf IsOperatorWindowFlag And IsWindquestFlag Then
            HardwareType = "SW2"
        ElseIf IsOperatorWindowFlag And (IsInswingCasementFlag Or IsInswingFrenchCasementFlag) And Not IsPushOutOpeningTypeFlag Then
            HardwareType = "IC1"
        ElseIf IsOperatorWindowFlag And IsPushOutOpeningTypeFlag Then
            HardwareType = "PO1"
        ElseIf IsOperatorWindowFlag And (IsUltraFlag Or IsAwningFlag) And Not IsVistaLuxeFlag Then
            HardwareType = "SW3"
        ElseIf IsOperatorWindowFlag And IsVistaLuxeFlag And WindowHardware = "Standard" Then
            HardwareType = "SW5"
        ElseIf IsOperatorWindowFlag And IsVistaLuxeFlag And WindowHardware = "Standard - Encore" Then
            HardwareType = "SW3"
        ElseIf IsVistaLuxeFlag And WindowHardware = "Evo" Then
            HardwareType = "SW6"
        ElseIf IsVinylDoorFlag And (IsSlidingDoorFlag And (DoorHardware = "Dual Point Flush Pull Lock w/ Keyed Cylinder" Or DoorHardware = "Dual Point Flush Pull Lock w/o Keyed Cylinder") Or IsMultiSlideFlag And DoorHardware = "Dual Point Lock" And (HandleType = "Flush w/ Keyed Cylinder" Or HandleType = "Flush w/o Keyed Cylinder" Or HandleType = "Flush Pull w/o Keyed Cylinder")) Then
            HardwareType = "MS3"
        ElseIf IsVinylDoorFlag And IsMultiSlideFlag And (HandleType = "Lever w/ Keyed Cylinder" Or HandleType = "Lever w/o Keyed Cylinder") Then
            HardwareType = "SP3"
        ElseIf IsVinylDoorFlag And IsMultiSlideFlag And (HandleType = "Dallas w/ Keyed Cylinder" Or HandleType = "Dallas w/o Keyed Cylinder") Then
            HardwareType = "MS-DAL"
        ElseIf IsVinylDoorFlag And IsMultiSlideFlag And DoorHardware.Contains("Multi-Point") And HandleType = "Flush w/o Keyed Cylinder" Then
            HardwareType = "MS1"
        ElseIf IsVinylDoorFlag And IsMultiSlideFlag And DoorHardware.Contains("Single Point") And HandleType = "Flush w/ Keyed Cylinder" Then
            HardwareType = "MS2"
        ElseIf IsVistaLuxeFlag And IsSlidingDoorFlag And DoorHardware.Contains("Madison") Or IsMultiSlideFlag And DoorHardware.Contains("Dual") And HandleType.Contains("Madison") Then
            HardwareType = "MS-MAD"
        ElseIf IsExteriorDoorFlag And IsAshleyNortonFlag Then
            HardwareType = "AN1"
        ElseIf IsVinylDoorFlag And Not IsVinylFlag And IsExteriorDoorFlag And Not (DoorHardware = "Multi-Point Lock w/ Dummy Set" Or HandleType = "Verona" Or HandleType = "Dallas") Then
            HardwareType = "XD1"
            AnswerList.Add("Chrome - PVD")
        ElseIf IsVinylDoorFlag And Not IsVinylFlag And IsExteriorDoorFlag And DoorHardware = "Multi-Point Lock w/ Dummy Set" Then
            HardwareType = "MPTD"
            AnswerList.Add("Chrome - PVD")
        ElseIf IsVinylDoorFlag And IsExteriorDoorFlag And HandleType = "Verona" Then
            HardwareType = "XD3"
        ElseIf IsVinylDoorFlag And IsExteriorDoorFlag And HandleType = "Dallas" And Not IsVistaLuxeFlag Then
            HardwareType = "XD4"
        ElseIf IsVinylDoorFlag And IsExteriorDoorFlag And HandleType = "Dallas" And IsVistaLuxeFlag Then
            HardwareType = "XD4"
            AnswerList.Add("Bright Brass - PVD")
            AnswerList.Add("Smoky Gray - PVD")
        ElseIf IsVinylDoorFlag And IsVinylFlag And IsExteriorDoorFlag And Not Is4500Flag Then
            HardwareType = "XD2"
        ElseIf IsVinylDoorFlag And Not IsVinylFlag And IsSlidingDoorFlag And Not IsHighQualityVentSashFlag And DoorHardware = "Pre-#404 Multi-Point Lock w/o Keyed Cylinder" Then
            HardwareType = "SP1-PRE404"
        ElseIf IsVinylDoorFlag And Not IsVinylFlag And Not IsClassicFlag And IsSlidingDoorFlag And Not IsHighQualityVentSashFlag And DoorHardware = "Multi-Point Lock w/o Keyed Cylinder" Then
            HardwareType = "SP1"
        ElseIf IsVinylDoorFlag And Not IsVinylFlag And Not IsClassicFlag And IsSlidingDoorFlag And Not IsHighQualityVentSashFlag And DoorHardware = "#404 Multi-Point Lock w/o Keyed Cylinder" Then
            HardwareType = "SP1"
        ElseIf IsVinylDoorFlag And Not IsVinylFlag And IsMultiSlideFlag And (DoorHardware = "Madison Dual Point Lock w/ Keyed Cylinder" Or DoorHardware = "Madison Dual Point Lock w/o Keyed Cylinder") Then
            HardwareType = "SP1"
        ElseIf IsVinylDoorFlag And Not IsVinylFlag And Not IsClassicFlag And IsSlidingDoorFlag And Not IsHighQualityVentSashFlag And DoorHardware = "Single Point Lock w/o Keyed Cylinder" Then
            HardwareType = "SP9"
        ElseIf IsVinylDoorFlag And Not IsVinylFlag And IsSlidingDoorFlag And Not IsHighQualityVentSashFlag And (DoorHardware = "C Handle Single Point Lock" Or DoorHardware = "C Handle Dual Point Lock") Then
            HardwareType = "SP3-C-HANDLE"
        ElseIf IsVinylDoorFlag And Not IsVinylFlag And Not IsClassicFlag And IsSlidingDoorFlag And Not IsHighQualityVentSashFlag And DoorHardware = "Multi-Point Lock w/ Keyed Cylinder" Then
            HardwareType = "SP3"
        ElseIf IsVinylDoorFlag And Not IsVinylFlag And Not IsClassicFlag And IsSlidingDoorFlag And Not IsHighQualityVentSashFlag And DoorHardware = "#404 Multi-Point Lock w/ Keyed Cylinder" Then
            HardwareType = "SP3"
        ElseIf IsVinylDoorFlag And Not IsVinylFlag And Not IsClassicFlag And IsSlidingDoorFlag And Not IsHighQualityVentSashFlag And DoorHardware = "Single Point Lock w/ Keyed Cylinder" Then
            HardwareType = "SP5"
        ElseIf IsVinylDoorFlag And Not IsVinylFlag And IsSlidingDoorFlag And (DoorHardware = "Madison Dual Point Lock w/ Keyed Cylinder" Or DoorHardware = "Madison Dual Point Lock w/o Keyed Cylinder") Then
            HardwareType = "SP1"
        ElseIf IsVinylDoorFlag And Not IsVinylFlag And Not IsClassicFlag And IsSlidingDoorFlag And Not IsHighQualityVentSashFlag And DoorHardware.Contains("Dallas") Then
            HardwareType = "SP11"
        ElseIf IsVinylDoorFlag And Not IsVinylFlag And Not IsClassicFlag And IsSlidingDoorFlag And Not IsHighQualityVentSashFlag And DoorHardware.Contains("Allure") Then
            HardwareType = "SP12"
        ElseIf IsVinylDoorFlag And Not IsVinylFlag And Not IsClassicFlag And IsSlidingDoorFlag And Not IsHighQualityVentSashFlag And DoorHardware.Contains("Square") Then
            HardwareType = "SP13"
        ElseIf IsVinylDoorFlag And Not IsVinylFlag And IsSlidingDoorFlag And Not (DoorHardware = "") Then
            HardwareType = "VP1"
        ElseIf IsVinylDoorFlag And IsVinylFlag And IsSlidingDoorFlag And Not IsWindquestFlag And Not Is4500Flag And (DoorHardware = "Single Point Lock w/o Keyed Cylinder" Or DoorHardware = "Dual Point w/o Keyed Cylinder") Then
            HardwareType = "SP2"
        ElseIf IsVinylDoorFlag And IsVinylFlag And IsSlidingDoorFlag And Not IsWindquestFlag And Not Is4500Flag And (DoorHardware = "Single Point Lock w/ Keyed Cylinder" Or DoorHardware = "Dual Point w/ Keyed Cylinder") Then
            HardwareType = "SP6"
        ElseIf IsVinylDoorFlag And IsVinylFlag And IsSlidingDoorFlag And IsWindquestFlag Then
            HardwareType = "WQ1"
        ElseIf IsVinylDoorFlag And IsLiftAndSlideFlag Then
            ' Lift and slide doors get no hardware type
        ElseIf IsFoldingDoorOrWindowFlag And (IsSingleManualFlag Or IsDoubleManualFlag) Then
            ' A vinyl lift and slide door stops at the empty branch just above and keeps no
            ' hardware type. Manual folding units reaching here have no BW1 handle. With no color
            ' package chosen the handle picks XD3, XD4, AN1 or XD1 as for exterior doors;
            ' otherwise FD1- plus the package name is used.
            Dim HardwareColorPackage As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color Package", True, "")
            If HardwareColorPackage = "Specify Colors" Or HardwareColorPackage = "" Then
                If HandleType = "Verona" Then
                    HardwareType = "XD3"
                ElseIf HandleType = "Dallas" Then
                    HardwareType = "XD4"
                ElseIf IsAshleyNortonFlag Then
                    HardwareType = "AN1"
                Else
                    HardwareType = "XD1"
                End If
            Else
                HardwareType = "FD1-" & HardwareColorPackage
            End If
        ElseIf Is4500Flag And IsTiltSlideDoorFlag And DoorHardware = "Exterior Pull" Then
            ' For 4500 units: a tilt slide with Exterior Pull gives 4500TS, and other 4500 doors
            ' that are neither Teutonic entrance doors nor sliding doors give 4500. A Teutonic
            ' entrance door with Von Duprin gives 4500ENT. Sliding doors use the handle type
            ' backend name itself as the lookup key, so an empty handle leaves HardwareType empty
            ' and skips the lookup.
            HardwareType = "4500TS"
        ElseIf IsVinylDoorFlag And Is4500Flag And Not IsTeutonicEntranceDoorFlag And Not IsSlidingDoorFlag Then
            HardwareType = "4500"
        ElseIf Is4500Flag And IsTeutonicEntranceDoorFlag And DoorHardware = "Von Duprin Hardware" Then
            HardwareType = "4500ENT"
        ElseIf Is4500Flag And IsSlidingDoorFlag Then
            HardwareType = HandleType
        ElseIf IsVentingSideliteFlag And PrimaryOperation = "Inswing" And HandleType = "Aria" Then
            ' Venting sidelites are keyed by operation: inswing by the Aria or Uno handle,
            ' outswing by the exact door hardware name, reusing the SW3 and PO1 codes of the
            ' window rules.
            HardwareType = "VSL1"
        ElseIf IsVentingSideliteFlag And PrimaryOperation = "Inswing" And HandleType = "Uno" Then
            HardwareType = "VSL2"
        ElseIf IsVentingSideliteFlag And PrimaryOperation = "Outswing" And DoorHardware = "706 Casement Multi-Point" Then
            HardwareType = "SW3"
        ElseIf IsVentingSideliteFlag And PrimaryOperation = "Outswing" And DoorHardware = "Single Point Pushout Locks" Then
            HardwareType = "PO1"
        ElseIf IsPivotDoorFlag And Not IsVistaLuxeCollectionALFlag Then
            ' Pivot doors outside VistaLuxe Collection AL: the square full-length pull gives PVT
            ' for any series. VistaLuxe gives PVTVLCOMP-M/S and adds Bright Brass - PVD, and every
            ' other series gives PVT-M/S and adds Chrome - PVD.
            If HandleType = "Square Full Length Lock Pull" Then
                HardwareType = "PVT"
            ElseIf IsVistaLuxeFlag Then
                HardwareType = "PVTVLCOMP-M/S"
                AnswerList.Add("Bright Brass - PVD")
            Else
                HardwareType = "PVT-M/S"
                AnswerList.Add("Chrome - PVD")
            End If
        End If

        ' Show only the colors allowed for the hardware type
        If Not (HardwareType = "") And HardwareColor IsNot Nothing Then
            ' All answers are hidden first, then each one is looked up under "121" with the
            ' hardware type and the answer's backend name. Only an exact "True" result shows it
            ' again, so any other result, including no entry, leaves the answer hidden.
            HardwareColor.HideAllAnswers()
            For Each HardwareColorAnswer As Answer In HardwareColor.Answers
                AttributeValue = CommonConstants.PK_LookupAttribute(SourceWindow, "121", HardwareType, HardwareColorAnswer.BackendName, "-")
                If AttributeValue = "True" Then
                    HardwareColorAnswer.Visible = True
                End If
            Next
        End If

        ' For Heritage and Classic Crank Out units both chrome answers are hidden. First, when
        ' QATranslate_IsTranslateAllowed returns True for 15 and the current answer is one of
        ' them, it moves to Custom Hardware Color if that answer exists and is visible. AndAlso
        ' keeps Answers("Custom Hardware Color") from being dereferenced when it is Nothing.
        If (IsHeritageFlag Or IsClassicFlag) And ModelBackendValue = "Crank Out" Then
            If CSSharedFunctions.QATranslate_IsTranslateAllowed(SourceWindow, 15) AndAlso HardwareColor.CurrentAnswer IsNot Nothing AndAlso (HardwareColor.CurrentAnswerBackendName = "Chrome" Or HardwareColor.CurrentAnswerBackendName = "Dull (Brushed) Chrome") AndAlso HardwareColor.Answers("Custom Hardware Color") IsNot Nothing AndAlso HardwareColor.Answers("Custom Hardware Color").Visible Then
                HardwareColor.CurrentAnswer = HardwareColor.Answers("Custom Hardware Color")
            End If
            If HardwareColor.Answers("Chrome") IsNot Nothing Then
                HardwareColor.Answers("Chrome").Visible = False
            End If
            If HardwareColor.Answers("Dull (Brushed) Chrome") IsNot Nothing Then
                HardwareColor.Answers("Dull (Brushed) Chrome").Visible = False
            End If
        End If

        ' Swinging screen only units of the casement, awning and venting sidelite kinds hide the
        ' whole question. The decision block at the end only ever hides, so this stays in force.
        If UnitType = "Screen Only" And (IsAwningFlag Or IsCasementFlag Or IsFrenchCasementFlag Or IsCasementBayFlag Or IsCasementBowFlag Or IsVentingSideliteFlag) And SwingingScreen = "Swinging Screen" Then
            HardwareColor.Visible = False
        End If

        ' Tilt-turn units hide the question unless they belong to VistaLuxe Collection AL.
        If Not IsVistaLuxeCollectionALFlag And IsTiltTurnFlag Then
            HardwareColor.Visible = False
        End If

        ' A current answer of Oil Rubbed Brass is moved to Oil Rubbed when that answer exists.
        If HardwareColor.CurrentAnswer IsNot Nothing AndAlso HardwareColor.CurrentAnswerBackendName = "Oil Rubbed Brass" AndAlso HardwareColor.Answers("Oil Rubbed") IsNot Nothing Then
            HardwareColor.CurrentAnswer = HardwareColor.Answers("Oil Rubbed")
        End If

        ' For exterior doors outside VistaLuxe Collection AL, other than the venting sidelite
        ' handles and hardware and the BW1 type, plain finishes move to their PVD counterparts.
        ' For example, Satin Nickel becomes Satin Nickel - PVD when that answer exists and is
        ' otherwise left as is. Each test re-reads CurrentAnswer, so the order of the five checks
        ' does not matter.
        If (IsExteriorDoorFlag And Not IsVistaLuxeCollectionALFlag) AndAlso (Not (HandleType = "Aria" Or HandleType = "Uno" Or DoorHardware = "706 Casement Multi-Point" Or DoorHardware = "Single Point Pushout Locks") And Not (HardwareType = "BW1")) Then
            If HardwareColor.CurrentAnswer IsNot Nothing AndAlso HardwareColor.CurrentAnswerBackendName = "Bright Brass" AndAlso HardwareColor.Answers("Bright Brass - PVD") IsNot Nothing Then
                HardwareColor.CurrentAnswer = HardwareColor.Answers("Bright Brass - PVD")
            End If
            If HardwareColor.CurrentAnswer IsNot Nothing AndAlso HardwareColor.CurrentAnswerBackendName = "Satin Nickel" AndAlso HardwareColor.Answers("Satin Nickel - PVD") IsNot Nothing Then
                HardwareColor.CurrentAnswer = HardwareColor.Answers("Satin Nickel - PVD")
            End If
            If HardwareColor.CurrentAnswer IsNot Nothing AndAlso HardwareColor.CurrentAnswerBackendName = "Antique Nickel" AndAlso HardwareColor.Answers("Antique Nickel - PVD") IsNot Nothing Then
                HardwareColor.CurrentAnswer = HardwareColor.Answers("Antique Nickel - PVD")
            End If
            If HardwareColor.CurrentAnswer IsNot Nothing AndAlso HardwareColor.CurrentAnswerBackendName = "Chrome" AndAlso HardwareColor.Answers("Chrome - PVD") IsNot Nothing Then
                HardwareColor.CurrentAnswer = HardwareColor.Answers("Chrome - PVD")
            End If
            If HardwareColor.CurrentAnswer IsNot Nothing AndAlso HardwareColor.CurrentAnswerBackendName = "Dull (Brushed) Chrome" AndAlso HardwareColor.Answers("Dull (Brushed) Chrome - PVD") IsNot Nothing Then
                HardwareColor.CurrentAnswer = HardwareColor.Answers("Dull (Brushed) Chrome - PVD")
            End If
        End If

        ' Verona exterior doors move chrome and White answers to Custom Hardware Color. Because
        ' this runs after the PVD block above, a current Chrome answer may first become Chrome -
        ' PVD there and then Custom Hardware Color here.
        If IsExteriorDoorFlag AndAlso HandleType = "Verona" Then
            If HardwareColor.CurrentAnswer IsNot Nothing AndAlso HardwareColor.CurrentAnswerBackendName = "Chrome - PVD" AndAlso HardwareColor.Answers("Custom Hardware Color") IsNot Nothing Then
                HardwareColor.CurrentAnswer = HardwareColor.Answers("Custom Hardware Color")
            End If
            If HardwareColor.CurrentAnswer IsNot Nothing AndAlso HardwareColor.CurrentAnswerBackendName = "Dull (Brushed) Chrome - PVD" AndAlso HardwareColor.Answers("Custom Hardware Color") IsNot Nothing Then
                HardwareColor.CurrentAnswer = HardwareColor.Answers("Custom Hardware Color")
            End If
            If HardwareColor.CurrentAnswer IsNot Nothing AndAlso HardwareColor.CurrentAnswerBackendName = "White" AndAlso HardwareColor.Answers("Custom Hardware Color") IsNot Nothing Then
                HardwareColor.CurrentAnswer = HardwareColor.Answers("Custom Hardware Color")
            End If
        End If

        ' Thickness is compared with backend strings that include the inch mark, written as
        ' doubled quotes. These remaps target the same two answers the block further down hides,
        ' and they run first, so a current Antique Brass or Antique Nickel - PVD answer moves to
        ' Custom Hardware Color.
        If (IsExteriorDoorFlag Or IsFoldingDoorOrWindowFlag) And (Thickness = "2 1/4""" Or Thickness = "2 1/8""") And (HandleType = "Toronto" Or HandleType = "Munchen" Or HandleType = "Verona") Then
            If HardwareColor.CurrentAnswer IsNot Nothing AndAlso HardwareColor.CurrentAnswerBackendName = "Antique Brass" AndAlso HardwareColor.Answers("Custom Hardware Color") IsNot Nothing Then
                HardwareColor.CurrentAnswer = HardwareColor.Answers("Custom Hardware Color")
            End If
            If HardwareColor.CurrentAnswer IsNot Nothing AndAlso HardwareColor.CurrentAnswerBackendName = "Antique Nickel - PVD" AndAlso HardwareColor.Answers("Custom Hardware Color") IsNot Nothing Then
                HardwareColor.CurrentAnswer = HardwareColor.Answers("Custom Hardware Color")
            End If
        End If

        ' Non-vinyl sliding doors whose hardware includes Multi-Point Lock move the three plain
        ' finishes to their PVD counterparts, in the same way as the exterior door block.
        If Not IsVinylFlag And IsSlidingDoorFlag And DoorHardware.Contains("Multi-Point Lock") Then
            If HardwareColor.CurrentAnswer IsNot Nothing AndAlso HardwareColor.CurrentAnswerBackendName = "Bright Brass" AndAlso HardwareColor.Answers("Bright Brass - PVD") IsNot Nothing Then
                HardwareColor.CurrentAnswer = HardwareColor.Answers("Bright Brass - PVD")
            End If
            If HardwareColor.CurrentAnswer IsNot Nothing AndAlso HardwareColor.CurrentAnswerBackendName = "Satin Nickel" AndAlso HardwareColor.Answers("Satin Nickel - PVD") IsNot Nothing Then
                HardwareColor.CurrentAnswer = HardwareColor.Answers("Satin Nickel - PVD")
            End If
            If HardwareColor.CurrentAnswer IsNot Nothing AndAlso HardwareColor.CurrentAnswerBackendName = "Antique Nickel" AndAlso HardwareColor.Answers("Antique Nickel - PVD") IsNot Nothing Then
                HardwareColor.CurrentAnswer = HardwareColor.Answers("Antique Nickel - PVD")
            End If
        End If

        ' 4500 tilt slide doors with Exterior Pull hardware move Medium Bronze to Grey Brown and
        ' Silver to White, each only when the target answer exists.
        If Is4500Flag And IsTiltSlideDoorFlag And DoorHardware.Contains("Exterior Pull") Then
            If HardwareColor.CurrentAnswer IsNot Nothing AndAlso HardwareColor.CurrentAnswerBackendName = "Medium Bronze" AndAlso HardwareColor.Answers("Grey Brown") IsNot Nothing Then
                HardwareColor.CurrentAnswer = HardwareColor.Answers("Grey Brown")
            End If
            If HardwareColor.CurrentAnswer IsNot Nothing AndAlso HardwareColor.CurrentAnswerBackendName = "Silver" AndAlso HardwareColor.Answers("White") IsNot Nothing Then
                HardwareColor.CurrentAnswer = HardwareColor.Answers("White")
            End If
        End If

        ' Chestnut Bronze stays visible only when it is authorized and the unit is a casement,
        ' casement bay, casement bow or awning that is either Ultra or VistaLuxe with Encore
        ' window hardware. And binds tighter than Or inside, so Ultra needs no Encore. This can
        ' only hide the answer, never show it.
        If HardwareColor.Answers("Chestnut Bronze") IsNot Nothing AndAlso (Not IsChestnutBronzeAuthorized Or Not ((IsUltraFlag Or IsVistaLuxeFlag And WindowHardware.Contains("Encore")) And (IsCasementFlag Or IsCasementBayFlag Or IsCasementBowFlag Or IsAwningFlag))) Then
            HardwareColor.Answers("Chestnut Bronze").Visible = False
        End If

        ' French casements other than push-out models lose Oil Rubbed.
        If HardwareColor.Answers("Oil Rubbed") IsNot Nothing AndAlso (IsFrenchCasementFlag And Not IsPushOutOpeningTypeFlag) Then
            HardwareColor.Answers("Oil Rubbed").Visible = False
        End If

        ' Chrome is hidden for hung, slider and pocket windows or sash kits of the Traditional,
        ' Old World Classic and Magnum models, and for pocket windows, matching the units routed
        ' to SW3 and SW3-DHSASH.
        If HardwareColor.Answers("Chrome") IsNot Nothing AndAlso ((IsVinylWindowFlag Or IsSashKitFlag) And (ModelBackendValue = "Traditional" Or ModelBackendValue = "Old World Classic" Or ModelBackendValue = "Magnum" Or IsPocketWindowFlag)) Then
            HardwareColor.Answers("Chrome").Visible = False
        End If

        If (IsExteriorDoorFlag Or IsFoldingDoorOrWindowFlag) And (Thickness = "2 1/4""" Or Thickness = "2 1/8""") And (HandleType = "Toronto" Or HandleType = "Munchen" Or HandleType = "Verona") Then
            If HardwareColor.Answers("Antique Brass") IsNot Nothing Then
                HardwareColor.Answers("Antique Brass").Visible = False
            End If
            If HardwareColor.Answers("Antique Nickel - PVD") IsNot Nothing Then
                HardwareColor.Answers("Antique Nickel - PVD").Visible = False
            End If
        End If

        ' Madison dual point hardware hides three finishes and forces White and Dull (Brushed)
        ' Chrome - PVD visible, even if the lookup hid them, because this runs after the lookup.
        If DoorHardware = "Madison Dual Point Lock w/ Keyed Cylinder" Or DoorHardware = "Madison Dual Point Lock w/o Keyed Cylinder" Then
            If HardwareColor.Answers("Smoky Gray - PVD") IsNot Nothing Then
                HardwareColor.Answers("Smoky Gray - PVD").Visible = False
            End If
            If HardwareColor.Answers("Antique Nickel - PVD") IsNot Nothing Then
                HardwareColor.Answers("Antique Nickel - PVD").Visible = False
            End If
            If HardwareColor.Answers("Oil Rubbed") IsNot Nothing Then
                HardwareColor.Answers("Oil Rubbed").Visible = False
            End If
            If HardwareColor.Answers("White") IsNot Nothing Then
                HardwareColor.Answers("White").Visible = True
            End If
            If HardwareColor.Answers("Dull (Brushed) Chrome - PVD") IsNot Nothing Then
                HardwareColor.Answers("Dull (Brushed) Chrome - PVD").Visible = True
            End If
        End If

        ' These two handle pairs each lose the other material family's finishes: Churchill and
        ' Hampton hide the Solid Brass colors, and Bauhaus and Chester hide the Solid Bronze
        ' colors.
        If HandleType = "Churchill" Or HandleType = "Hampton" Then
            If HardwareColor.Answers("Flat Black - Solid Brass") IsNot Nothing Then
                HardwareColor.Answers("Flat Black - Solid Brass").Visible = False
            End If
            If HardwareColor.Answers("Polished Chrome - Solid Brass") IsNot Nothing Then
                HardwareColor.Answers("Polished Chrome - Solid Brass").Visible = False
            End If
            If HardwareColor.Answers("Satin Nickel - Solid Brass") IsNot Nothing Then
                HardwareColor.Answers("Satin Nickel - Solid Brass").Visible = False
            End If
            If HardwareColor.Answers("Dark Oil Rubbed - Solid Brass") IsNot Nothing Then
                HardwareColor.Answers("Dark Oil Rubbed - Solid Brass").Visible = False
            End If
        ElseIf HandleType = "Bauhaus" Or HandleType = "Chester" Then
            If HardwareColor.Answers("Dark Bronze - Solid Bronze") IsNot Nothing Then
                HardwareColor.Answers("Dark Bronze - Solid Bronze").Visible = False
            End If
            If HardwareColor.Answers("Matte Black - Solid Bronze") IsNot Nothing Then
                HardwareColor.Answers("Matte Black - Solid Bronze").Visible = False
            End If
            If HardwareColor.Answers("White Bronze - Solid Bronze") IsNot Nothing Then
                HardwareColor.Answers("White Bronze - Solid Bronze").Visible = False
            End If
        End If

        ' Component parts hardware
        If IsComponentPartsHardwareFlag AndAlso HardwareColor IsNot Nothing Then
            ' For component part hardware, the lookup under "295" on the part name decides whether
            ' the question is shown at all, and any result other than "True" hides it. The
            ' part-specific branches below may then replace the visible answer set, whatever the
            ' lookup decided.
            AttributeValue = CommonConstants.PK_LookupAttribute(SourceWindow, "295", ComponentPart, "-", "-")
            If AttributeValue <> "True" Then
                HardwareColor.Visible = False
            End If
            ' For vinyl operator windows, Handle Cover keeps White, Beige and Clay (Rustic),
            ' Folding Handle keeps White and Beige, and the ADA parts keep White and Clay
            ' (Rustic). Footbolt With Keeper keeps all three on any vinyl unit, not only operator
            ' windows.
            If ComponentPart = "Handle Cover" And IsVinylFlag And IsOperatorWindowFlag Then
                HardwareColor.HideAllAnswers()
                If HardwareColor.Answers("White") IsNot Nothing Then
                    HardwareColor.Answers("White").Visible = True
                End If
                If HardwareColor.Answers("Beige") IsNot Nothing Then
                    HardwareColor.Answers("Beige").Visible = True
                End If
                If HardwareColor.Answers("Clay (Rustic)") IsNot Nothing Then
                    HardwareColor.Answers("Clay (Rustic)").Visible = True
                End If
            ElseIf ComponentPart = "Folding Handle" And IsVinylFlag And IsOperatorWindowFlag Then
                HardwareColor.HideAllAnswers()
                If HardwareColor.Answers("White") IsNot Nothing Then
                    HardwareColor.Answers("White").Visible = True
                End If
                If HardwareColor.Answers("Beige") IsNot Nothing Then
                    HardwareColor.Answers("Beige").Visible = True
                End If
            ElseIf (ComponentPart = "ADA Cover" Or ComponentPart = "ADA Handle" Or ComponentPart = "ADA Cover Left") And IsVinylFlag And IsOperatorWindowFlag Then
                HardwareColor.HideAllAnswers()
                If HardwareColor.Answers("White") IsNot Nothing Then
                    HardwareColor.Answers("White").Visible = True
                End If
                If HardwareColor.Answers("Clay (Rustic)") IsNot Nothing Then
                    HardwareColor.Answers("Clay (Rustic)").Visible = True
                End If
            ElseIf ComponentPart = "Footbolt With Keeper" And IsVinylFlag Then
                HardwareColor.HideAllAnswers()
                If HardwareColor.Answers("White") IsNot Nothing Then
                    HardwareColor.Answers("White").Visible = True
                End If
                If HardwareColor.Answers("Beige") IsNot Nothing Then
                    HardwareColor.Answers("Beige").Visible = True
                End If
                If HardwareColor.Answers("Clay (Rustic)") IsNot Nothing Then
                    HardwareColor.Answers("Clay (Rustic)").Visible = True
                End If
            ElseIf ComponentPart.Contains("Handleset") And IsSlidingDoorFlag And Not IsVinylFlag Then
                If HardwareColor.Answers("Guts Only") IsNot Nothing Then
                    HardwareColor.Answers("Guts Only").Visible = False
                End If
            ElseIf ComponentPart = "Keeper" And (IsAwningFlag Or IsCasementFlag Or IsCasementBayFlag Or IsCasementBowFlag) And Not ModelBackendValue.Contains("Push Out") Then
                HardwareColor.HideAllAnswers()
            ElseIf IsFoldingDoorOrWindowFlag And ComponentPart.Contains("Hinge") Then
                HardwareColor.HideAllAnswers()
            End If
        End If

        ' Lift and slide doors take the door hardware color
        If CSSharedFunctions.QATranslate_IsTranslateAllowed(SourceWindow, 62) AndAlso (IsLiftAndSlideFlag And Not IsVistaLuxeCollectionALFlag) Then
            ' The door hardware color's backend name is copied onto this question when an answer
            ' with the same backend name exists, and the answer is marked as chosen by the user.
            ' Nothing changes when the group, the question, its answer or the matching answer is
            ' missing. The lift and slide flag also hides this question in the decision chain
            ' below, so the copied value is carried while the question is hidden.
            HardwareQuestionGroup = SourceWindow.QuestionGroups("Hardware-Accessories")
            If HardwareQuestionGroup IsNot Nothing Then
                DoorHardwareColor = HardwareQuestionGroup.Questions("Door Hardware Color")
                If DoorHardwareColor IsNot Nothing AndAlso DoorHardwareColor.CurrentAnswer IsNot Nothing AndAlso HardwareColor.Answers(DoorHardwareColor.CurrentAnswerBackendName) IsNot Nothing Then
                    HardwareColor.CurrentAnswer = HardwareColor.Answers(DoorHardwareColor.CurrentAnswerBackendName)
                    HardwareColor.AnsweredBy = AnsweredBy.User
                End If
            End If
        End If

        ' Decide whether the hardware color question is hidden
        HideHardwareColor = False
        If HardwareColor IsNot Nothing Then
            ' The chain stops at the first rule that applies. Every branch but one sets hiding, so
            ' their order does not change the result. The Sash Only 4500 sliding branch can end
            ' the chain without hiding, and then none of the later rules are checked.
            If IsVivanteFlag And (UnitType = "Frame Only" And IsExteriorDoorFlag Or UnitType = "Sash Only" And Not IsExteriorDoorFlag) Then
                HideHardwareColor = True
            ElseIf WindowHardware.Contains("Prep") Or DoorHardware.Contains("Prep") Or DoorHardware.Contains("No Lock") Or DoorHardware.Contains("Guts Only") Then
                HideHardwareColor = True
            ElseIf Not (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only" Or UnitType = "Frame Only" Or UnitType = "Component Part Kit" Or UnitType = "Evo Operator Conversion Kit" Or UnitType = "Screen Only" And (ModelBackendValue = "Push Out" Or ModelBackendValue = "EP Push Out") And SwingingScreen = "Swinging Screen") Then
                HideHardwareColor = True
            ElseIf IsComponentPartsFlag And Not IsComponentPartsHardwareFlag Then
                HideHardwareColor = True
            ElseIf SourceWindow.SeriesName.ToString.Contains("Advantage") Or ModelBackendValue = "Majesta" Then
                HideHardwareColor = True
            ElseIf UnitType = "Sash Only" And Not (SubUnitType = "All") And IsVinylFlag And Not (IsDoubleHungFlag Or IsSingleHungFlag Or IsDoubleSliderFlag Or IsTripleSliderFlag Or IsSingleSliderFlag Or IsPictureSliderFlag Or IsBasementFlag Or IsForgentSlidingWindowFlag Or IsForgentTripleSlidingWindowFlag) And Not (Is4500Flag And IsSlidingDoorFlag) Then
                HideHardwareColor = True
            ElseIf UnitType = "Sash Only" And Not (SubUnitType = "All") And Is4500Flag And IsSlidingDoorFlag Then
                ' Hinging and SubUnitType are looked up under "288", and only the exact result
                ' Fixed hides the question. Any other result leaves it shown and ends the chain.
                FixedValue = ""
                If UnitType = "Sash Only" And Not (SubUnitType = "All") Then
                    FixedValue = CommonConstants.PK_LookupAttribute(SourceWindow, "288", Hinging, SubUnitType, "-")
                End If
                If FixedValue = "Fixed" Then
                    HideHardwareColor = True
                End If
            ElseIf UnitType = "Frame Only" And IsVinylFlag And WithHardware = "No" And Not (NiteLatchFallProtect = "Yes") Then
                HideHardwareColor = True
            ElseIf UnitType = "Frame Only" And IsVinylFlag And IsVinylWindowFlag Then
                HideHardwareColor = True
            ElseIf UnitType = "Frame Only" And Not IsVinylFlag And Not IsSlidingDoorFlag And Not IsVentCSAWGroupFlag And Not IsInswingCasementFlag And Not IsInswingFrenchCasementFlag Then
                HideHardwareColor = True
            ElseIf UnitType = "Sash Only" And Not (SubUnitType = "All") And Not IsVinylFlag And (IsVentCSAWGroupFlag Or IsMultiSlideFlag) Then
                HideHardwareColor = True
            ElseIf IsFoldingDoorOrWindowFlag And Not IsSingleManualFlag And Not IsDoubleManualFlag And Not IsVistaLuxeCollectionALFlag Then
                HideHardwareColor = True
            ElseIf IsStatSashFlag Or IsAllStatFlag And IsMultiSlideFlag Then
                HideHardwareColor = True
            ElseIf IsLiftAndSlideFlag Then
                HideHardwareColor = True
            ElseIf UnitType = "Frame Only" And Not (IsSlidingDoorFlag Or IsOperatorWindowFlag) Then
                HideHardwareColor = True
            ElseIf WindowHandleType.Contains("No Handle - Guts Only") Then
                HideHardwareColor = True
            ElseIf HandleType.Contains("Custom") Or HandleType.Contains("No Handle") Then
                HideHardwareColor = True
            ElseIf IsFoldingDoorOrWindowFlag And IsComponentPartsHardwareFlag And ComponentPart.Contains("Hinge") Then
                HideHardwareColor = True
            ElseIf IsExteriorDoorFlag And IsCornerSectionFlag Then
                HideHardwareColor = True
            ElseIf IsFrenchCasementFlag And UnitType = "Sash Only" Then
                HideHardwareColor = True
            ElseIf ModelBackendValue = "Viewport" And UnitType = "Frame Only" Then
                HideHardwareColor = True
            ElseIf UnitType = "Sill Only" Then
                HideHardwareColor = True
            ElseIf DoorHardware = "Undecided" Then
                HideHardwareColor = True
            End If
            ' This override runs after the chain and turns hiding off for vinyl frame-only single
            ' hung and single slider units, whatever rule set it. For example, the vinyl window
            ' frame-only rule above hides a single hung, and this turns that back off. It cannot
            ' undo a Visible = False applied earlier in the method.
            If UnitType = "Frame Only" And IsVinylFlag And (IsSingleHungFlag Or IsSingleSliderFlag) Then
                HideHardwareColor = False
            End If
        End If

        If HardwareColor IsNot Nothing Then
            ' Only hiding is applied. When HideHardwareColor is False, the question's Visible flag
            ' is left as set earlier.
            If HideHardwareColor Then
                HardwareColor.Visible = False
            End If
        End If

        ' Both validations run last, so they see the final answer visibility and current answer.
        ' AnswerList carries the names added by the hardware type branches and is empty when none
        ' were added.
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, HardwareColor, AnswerList)
        ValidateCurrentQuestion(HardwareColor, SourceWindow)
    End Sub

End Class
