' Works out the left, right, top and bottom tip-to-tip offsets of a window for either the Daylite
' or the RoughOpening measurement, and records them on the owning windowset. A window of Nothing
' gets fixed defaults. Otherwise a bypass test on the windowset decides between computing fresh
' values and reading back the values stored in the windowset's "<measurement> <side> Offset"
' dimensions. The computing path first classifies the unit through CSSharedFunctions predicates
' and unit question answers. It then either picks fixed daylight offsets per product family or
' builds rough-opening offsets from casing, sill nosing, back band, floor position and extension
' jamb answers. The computed values are written to those same dimensions, so a later bypassed call
' returns what the last full calculation stored.
Imports WeltaRia.PKLibrary.CommonConstants
Partial Public Class WindowDimensionLogic
    Inherits NonCS_DimensionLogic


    '============================================================================
    ' Function: GetTipToTipOffsetsReturnValue
    ' Description: returns the left, right, top and bottom offsets for the
    '              requested tip-to-tip measurement
    '============================================================================
    Private Function GetTipToTipOffsetsReturnValue(ByVal SourceWindowset As WeltaRia.AWindowset,
                                         ByVal CurrentTipToTipMeasurement As WeltaRia.TipToTipTypes,
                                         ByVal SourceWindow As WeltaRia.AWindow) As OffsetSettings


        'declare a return values
        Dim offsets As New OffsetSettings

        ' With no window nothing can be classified, so only a Daylite request gets values, a
        ' quarter inch on every side. The windowset's stored dimensions are neither read nor
        ' written in this case.
        If SourceWindow Is Nothing Then
            If CurrentTipToTipMeasurement = WeltaRia.TipToTipTypes.Daylite Then
                offsets.LeftSideOffset = 0.25
                offsets.RightSideOffset = 0.25
                offsets.TopOffset = 0.25
                offsets.BottomOffset = 0.25
            End If
            ' Returning here also skips the dimension write-back at the end, so any offsets
            ' already stored on the windowset stay as they were.
            Return offsets
        End If

        '****************************************************************************
        ' obligatory check for being in wrap mode...
        Dim BypassWrapOperation As Boolean = False
        ' A windowset of Nothing never sets the bypass, so it always takes the computing path.
        If SourceWindowset IsNot Nothing Then
            If SourceWindowset.ParentWrapping IsNot Nothing AndAlso _
               SourceWindowset.ParentWrapping.Count = 0 Then
                ' One bypass trigger is a parent wrapping that exists but holds no items. A parent
                ' wrapping of Nothing does not trigger the bypass by itself.
                BypassWrapOperation = True
            End If
            ' The second trigger is a missing parent window group, or one whose
            ' LoadingConfiguration is True. The IsNot Nothing test inside the OrElse only guards
            ' that property read.
            If SourceWindowset.ParentWindowGroup Is Nothing _
            OrElse (SourceWindowset.ParentWindowGroup IsNot Nothing AndAlso SourceWindowset.ParentWindowGroup.LoadingConfiguration) Then
                BypassWrapOperation = True
            End If
            ' Once the windowset's property bag carries the AfterConfigurationLoadedHasRun flag,
            ' any bypass chosen above is cancelled and the offsets are recomputed, even during
            ' loading or with an empty wrapping.
            If BypassWrapOperation AndAlso SharedLibrary.GetPropertyBagFlag(SourceWindowset.PropertyBag, "AfterConfigurationLoadedHasRun") Then BypassWrapOperation = False
        End If
        ' Computing path: classify the unit, derive offsets for the requested measurement, then
        ' store them on the windowset so a later bypassed call can read them back.
        If Not BypassWrapOperation Then
            ' Product-family flags. Several can hold at once; for example, a bow/bay unit is also
            ' tested below for being a double-hung bay. So it is the order of the branches below,
            ' not exclusivity, that decides which offsets win.
            Dim DoubleHungWindow As Boolean
            Dim SingleHungWindow As Boolean
            Dim DoubleSingleHungStudio As Boolean
            Dim DoubleSlider As Boolean
            Dim V_IsTripleSlider As Boolean
            Dim SingleSliding As Boolean
            Dim DoubleSliding As Boolean
            Dim TripleSliding As Boolean
            Dim QuadSliding As Boolean
            Dim PocketWindow As Boolean
            Dim DoubleSingleHungTransom As Boolean
            Dim SwingingDoorTransom As Boolean
            Dim SlidingDoorTransom As Boolean
            Dim InswingFrenchCasement As Boolean
            Dim InswingCasementWindow As Boolean
            Dim CasementWindow As Boolean
            Dim AwningWindow As Boolean
            Dim CasementAwningTransom As Boolean
            Dim CasementAwningPicture As Boolean
            Dim FrenchCasementWindow As Boolean
            Dim CasementBowWindow As Boolean
            Dim CasementBayWindow As Boolean
            Dim DoubleHungBayWindow As Boolean
            Dim V_IsSingleHungBay As Boolean
            Dim TiltTurn As Boolean
            Dim C_IsVinyl As Boolean
            Dim LiftAndSlide As Boolean
            Dim MultiSlide As Boolean
            Dim ExteriorDoor As Boolean
            Dim WindowWithFloorSill As Boolean
            Dim SlidingDoor As Boolean
            Dim FoldingDoorOrWindow As Boolean
            Dim TiltSlideDoor As Boolean
            Dim InteriorBifoldDoor As Boolean
            Dim InteriorByPassDoor As Boolean
            Dim InteriorSwingingDoor As Boolean
            Dim InteriorPocketDoor As Boolean
            Dim BowBay As Boolean
            Dim IsDoor As Boolean

            Dim UnitModelString As String
            Dim UnitOperationString As String
            Dim UnitFrameTypeString As String
            Dim UnitHingingString As String
            Dim SeriesName As String
            Dim Vintage As String

            ' Model and operation flags come from String.Contains, which compares ordinally and
            ' case-sensitively, so an answer must contain the exact word with matching case.
            Dim Magnum As Boolean
            Dim Majesta As Boolean
            Dim OldWorld As Boolean
            Dim Inswing As Boolean
            Dim Outswing As Boolean
            Dim DirectSet As Boolean
            Dim RadiusHead As Boolean
            Dim IsStandAloneComponentPartsGlass As Boolean
            Dim IsStandAloneComponentPartsScreen As Boolean
            Dim IsStandAloneComponentPartsPanelInsert As Boolean
            Dim ComplementaryProducts As Boolean

            '****************************************************************************
            ' configuration flags by category...
            Dim IsPivotDoor As Boolean
            ' IsHDPivotDoor is only consulted inside the pivot door branch of the daylight
            ' offsets, where it replaces the top value.
            Dim IsHDPivotDoor As Boolean
            ' When True, a rough-opening bottom offset that comes out positive receives an extra
            ' 0.03125 at each of the three places this flag is checked.
            Dim HalfInchOperatorFlag As Boolean

            '****************************************************************************
            ' initialize window configuration flags...
            DoubleHungWindow = CSSharedFunctions.CC_IsDoubleHung(SourceWindow)
            SingleHungWindow = CSSharedFunctions.CC_IsSingleHung(SourceWindow)
            DoubleSingleHungStudio = CSSharedFunctions.CC_IsDoubleSingleHungStudio(SourceWindow)
            DoubleSlider = CSSharedFunctions.CC_IsDoubleSlider(SourceWindow)
            V_IsTripleSlider = CSSharedFunctions.CC_IsTripleSlider(SourceWindow)
            SingleSliding = CSSharedFunctions.CC_IsSingleSliding(SourceWindow)
            DoubleSliding = CSSharedFunctions.CC_IsDoubleSliding(SourceWindow)
            TripleSliding = CSSharedFunctions.CC_IsTripleSliding(SourceWindow)
            QuadSliding = CSSharedFunctions.CC_IsQuadSliding(SourceWindow)
            PocketWindow = CSSharedFunctions.CC_IsPocketWindow(SourceWindow)
            DoubleSingleHungTransom = CSSharedFunctions.CC_IsDoubleSingleHungTransom(SourceWindow)
            SwingingDoorTransom = CSSharedFunctions.CC_IsSwingingDoorTransom(SourceWindow)
            SlidingDoorTransom = CSSharedFunctions.CC_IsSlidingDoorTransom(SourceWindow)
            InswingFrenchCasement = CSSharedFunctions.CC_IsInswingFrenchCasement(SourceWindow)
            InswingCasementWindow = CSSharedFunctions.CC_IsInswingCasement(SourceWindow)
            CasementWindow = CSSharedFunctions.CC_IsCasement(SourceWindow)
            AwningWindow = CSSharedFunctions.CC_IsAwning(SourceWindow)
            CasementAwningTransom = CSSharedFunctions.CC_IsCasementAwningTransom(SourceWindow)
            CasementAwningPicture = CSSharedFunctions.CC_IsCasementAwningPicture(SourceWindow)
            FrenchCasementWindow = CSSharedFunctions.CC_IsFrenchCasement(SourceWindow)
            CasementBowWindow = CSSharedFunctions.CC_IsCasementBow(SourceWindow)
            CasementBayWindow = CSSharedFunctions.CC_IsCasementBay(SourceWindow)
            DoubleHungBayWindow = CSSharedFunctions.CC_IsDoubleHungBay(SourceWindow)
            V_IsSingleHungBay = CSSharedFunctions.CC_IsSingleHungBay(SourceWindow)
            TiltTurn = CSSharedFunctions.CC_IsTiltTurn(SourceWindow)
            C_IsVinyl = CSSharedFunctions.CC_IsVinyl(SourceWindow)
            LiftAndSlide = CSSharedFunctions.CC_IsLiftandSlide(SourceWindow)
            MultiSlide = CSSharedFunctions.CC_IsMultiSlide(SourceWindow)
            ExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
            WindowWithFloorSill = CSSharedFunctions.CC_IsWindowWithFloorSill(SourceWindow)
            SlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
            FoldingDoorOrWindow = CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)
            TiltSlideDoor = CSSharedFunctions.CC_IsTiltSlideDoor(SourceWindow)
            InteriorBifoldDoor = CSSharedFunctions.CC_IsInteriorBifoldDoor(SourceWindow)
            InteriorByPassDoor = CSSharedFunctions.CC_IsInteriorByPassDoor(SourceWindow)
            InteriorSwingingDoor = CSSharedFunctions.CC_IsInteriorSwingingDoor(SourceWindow)
            InteriorPocketDoor = CSSharedFunctions.CC_IsInteriorPocketDoor(SourceWindow)
            BowBay = CSSharedFunctions.CC_IsBowBay(SourceWindow)
            ' IsDoor is used only by the raised-unit step near the end, where doors are kept from
            ' taking the top offset at the sill.
            IsDoor = CSSharedFunctions.CC_IsDoor(SourceWindow)

            ' The model, operation, frame type and hinging answers are read once here. They are
            ' reused by the substring flags, the sill nosing subtype choice and the interior
            ' swinging door hinging test.
            UnitModelString = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
            UnitOperationString = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True, "")
            UnitFrameTypeString = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Type", True, "")
            UnitHingingString = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
            ' A model answer can contain more than one of these words, and the flags are tested in
            ' different combinations further down.
            Magnum = UnitModelString.Contains("Magnum")
            Majesta = UnitModelString.Contains("Majesta")
            OldWorld = UnitModelString.Contains("Old World")
            Inswing = UnitOperationString.Contains("Inswing")
            Outswing = UnitOperationString.Contains("Outswing")
            DirectSet = CSSharedFunctions.CC_IsDirectSet(SourceWindow)
            RadiusHead = CSSharedFunctions.CC_IsRadiusHead(SourceWindow)
            IsStandAloneComponentPartsGlass = CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(SourceWindow)
            IsStandAloneComponentPartsScreen = CSSharedFunctions.CC_IsStandAloneComponentPartsScreen(SourceWindow)
            IsStandAloneComponentPartsPanelInsert = CSSharedFunctions.CC_IsStandAloneComponentPartsPanelInsert(SourceWindow)
            ' The series name is compared as an exact string throughout. It drives the operator
            ' shift, custom profile acceptance, reveal overrides, the sill nosing lookup key and
            ' the standard reveals.
            SeriesName = SourceWindow.SeriesName.ToString
            ' Vintage is consulted only by the daylight branch for vinyl double and triple
            ' sliders.
            Vintage = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage", True, "")
            ComplementaryProducts = CSSharedFunctions.CC_IsComplementaryProducts(SourceWindow)
            IsPivotDoor = CSSharedFunctions.CC_IsPivotDoor(SourceWindow)
            IsHDPivotDoor = CSSharedFunctions.CC_IsHDPivotDoor(SourceWindow)

            '****************************************************************************
            ' special case determination that necessitates
            ' the 1/32 inch operator shift to address the nonequivalence
            ' of these products to their set counterparts...
            HalfInchOperatorFlag = False
            ' The shift applies only within one series. Hung and slider units qualify only when
            ' the model contains one of two model words, while any single, double, triple or quad
            ' sliding unit of that series qualifies regardless of model.
            If SeriesName = "Ultra Series" Then
                If (UnitModelString.Contains("Traditional") Or UnitModelString.Contains("Sterling")) _
                AndAlso (DoubleHungWindow Or SingleHungWindow Or DoubleSlider Or V_IsTripleSlider Or DoubleSingleHungStudio _
                 Or DoubleHungBayWindow Or V_IsSingleHungBay) Then
                    HalfInchOperatorFlag = True
                End If
                If (SingleSliding Or DoubleSliding Or TripleSliding Or QuadSliding) Then
                    HalfInchOperatorFlag = True
                End If
            End If

            '****************************************************************************
            '** Square contours (door, window) and door contours **
            Dim SquareFullFrame As Boolean = False
            ' SquareFullFrame marks the square door and window contours and the plain door
            ' contour. On the rough-opening path it makes the bottom take the casing value as if
            ' casing ran on all four sides. A windowset of Nothing gives False.
            SquareFullFrame = SourceWindowset IsNot Nothing AndAlso ((SourceWindowset.Shape = WindowTypes.Contour_Square_Door Or SourceWindowset.Shape = WindowTypes.Contour_Square_Window) Or (SourceWindowset.Shape = WindowTypes.Contour_Door))
            '******************************************
            Select Case CurrentTipToTipMeasurement
                ' Daylite offsets depend only on product family, and the first matching branch
                ' wins. For example, a vinyl double-hung skips the first branch, matches none of
                ' the later tests and ends at the quarter-inch default.
                Case WeltaRia.TipToTipTypes.Daylite
                    'task 4196 floor plan offsets
                    Dim LeftSideOffsetsForFP As Single = 0
                    Dim RightSideOffsetsForFP As Single = 0
                    Dim TopOffsetsForFP As Single = 0
                    Dim BottomOffsetsForFP As Single = 0
                    ' Hung and slider windows that are not vinyl and whose model has neither of
                    ' two model words get a quarter inch on three sides and 0.3125 at the bottom.
                    If (DoubleHungWindow Or SingleHungWindow Or DoubleSingleHungStudio Or DoubleSlider Or V_IsTripleSlider Or SingleSliding Or DoubleSliding Or TripleSliding Or QuadSliding) And
                        Not (C_IsVinyl Or Magnum Or OldWorld) Then
                        LeftSideOffsetsForFP = 0.25
                        RightSideOffsetsForFP = 0.25
                        TopOffsetsForFP = 0.25
                        BottomOffsetsForFP = 0.3125
                    ElseIf PocketWindow Then
                        LeftSideOffsetsForFP = 0.25
                        RightSideOffsetsForFP = 0.25
                    ElseIf LiftAndSlide Then
                        ' Lift-and-slide sides come from GetLSSideOffsetsRO, which is handed the
                        ' windowset and both side variables. Only the top (0.5) and the bottom (0)
                        ' are fixed here.
                        GetLSSideOffsetsRO(SourceWindowset, LeftSideOffsetsForFP, RightSideOffsetsForFP)
                        TopOffsetsForFP = 0.5
                        BottomOffsetsForFP = 0.0
                    ElseIf MultiSlide Then
                        ' Multi-slide units get half an inch on the sides and top and nothing at
                        ' the bottom.
                        LeftSideOffsetsForFP = 0.5
                        RightSideOffsetsForFP = 0.5
                        TopOffsetsForFP = 0.5
                        BottomOffsetsForFP = 0
                    ElseIf IsPivotDoor Then
                        LeftSideOffsetsForFP = 0.25
                        RightSideOffsetsForFP = 0.25
                        TopOffsetsForFP = 0.5
                        BottomOffsetsForFP = 0
                        If IsHDPivotDoor Then
                            'PROE 5926
                            LeftSideOffsetsForFP = 0.25
                            RightSideOffsetsForFP = 0.25
                            TopOffsetsForFP = 1.5
                            BottomOffsetsForFP = 0
                        End If
                    ElseIf BowBay And C_IsVinyl Then
                        LeftSideOffsetsForFP = 0.25
                        RightSideOffsetsForFP = 0.25
                        TopOffsetsForFP = 0.25
                        BottomOffsetsForFP = 0.25
                    ElseIf BowBay Then
                        LeftSideOffsetsForFP = 0.25
                        RightSideOffsetsForFP = 0.25
                        TopOffsetsForFP = 0.25
                        BottomOffsetsForFP = 0.25
                        If DoubleHungBayWindow Or V_IsSingleHungBay Then
                            BottomOffsetsForFP = 0.3125
                        End If
                    ElseIf InteriorBifoldDoor Then
                        LeftSideOffsetsForFP = 0.5
                        RightSideOffsetsForFP = 0.5
                        TopOffsetsForFP = 0.75
                        BottomOffsetsForFP = 0
                    ElseIf InteriorByPassDoor Then
                        LeftSideOffsetsForFP = 0.75
                        RightSideOffsetsForFP = 0.75
                        TopOffsetsForFP = 0.75
                        BottomOffsetsForFP = 0
                    ElseIf InteriorPocketDoor Then
                        LeftSideOffsetsForFP = 0.3125
                        RightSideOffsetsForFP = 0.3125
                        TopOffsetsForFP = 1.0625
                        BottomOffsetsForFP = 0
                    ElseIf InteriorSwingingDoor Then
                        ' Swinging interior doors hinged "AL" or "AR" get 0.625 on each side. Any
                        ' other hinging answer, including an empty one, gets 0.4375.
                        If UnitHingingString = "AL" Or UnitHingingString = "AR" Then
                            LeftSideOffsetsForFP = 0.625
                            RightSideOffsetsForFP = 0.625
                        Else
                            LeftSideOffsetsForFP = 0.4375
                            RightSideOffsetsForFP = 0.4375
                        End If
                        TopOffsetsForFP = 0.75
                        BottomOffsetsForFP = 0
                    ElseIf C_IsVinyl And (DoubleSlider Or V_IsTripleSlider) And Vintage = "1998 Size Spec" Then
                        LeftSideOffsetsForFP = 0.3125
                        RightSideOffsetsForFP = 0.3125
                        TopOffsetsForFP = 0.3125
                        BottomOffsetsForFP = 0.0625
                    ElseIf IsStandAloneComponentPartsGlass Or IsStandAloneComponentPartsScreen Or IsStandAloneComponentPartsPanelInsert Then 'Task# 8406
                        LeftSideOffsetsForFP = 0.0
                        RightSideOffsetsForFP = 0.0
                        TopOffsetsForFP = 0.0
                        BottomOffsetsForFP = 0.0
                    Else 'Default Value
                        LeftSideOffsetsForFP = 0.25
                        RightSideOffsetsForFP = 0.25
                        TopOffsetsForFP = 0.25
                        BottomOffsetsForFP = 0.25
                    End If
                    ' Daylite values are copied out unchanged here. The tilt-slide extension jamb
                    ' adjustment and the dimension write-back after the Select still apply to
                    ' them.
                    offsets.LeftSideOffset = LeftSideOffsetsForFP
                    offsets.RightSideOffset = RightSideOffsetsForFP
                    offsets.TopOffset = TopOffsetsForFP
                    offsets.BottomOffset = BottomOffsetsForFP

                ' Rough opening feeds casing answers from the window's parent wrapping into four
                ' running values: the side offsets, a top value held in SillCasingOffset and a
                ' bottom value held in SillOffset. Later steps add to, replace or clear these
                ' values in a fixed order, so moving a step changes results.
                Case WeltaRia.TipToTipTypes.RoughOpening

                    ' These back-end answer strings stay empty when the window has no parent
                    ' wrapping. That switches off every casing, nosing and back band step below
                    ' and leaves only the even-split fallback.
                    Dim strSillNosing As String = ""
                    Dim strExtCasing As String = ""
                    Dim strFlatCasingWidth As String = ""
                    Dim strLeftSideCasingWidth As String = ""
                    Dim strRightSideCasingWidth As String = ""
                    Dim strHeadCasingWidth As String = ""
                    Dim strSillCasingWidth As String = ""
                    Dim strExteriorJamb As String = ""
                    Dim strExteriorCasingPlacement As String = ""
                    Dim strExteriorMullPost As String = ""

                    'Default variables
                    Dim ExtCasing As Single = 0
                    ' Numeric casing widths, taken from an answer's FloatValue only when that
                    ' answer is visible; otherwise they stay zero.
                    Dim FlatCasingWidth As Single = 0
                    Dim LeftSideCasingWidth As Single = 0
                    Dim RightSideCasingWidth As Single = 0
                    Dim HeadCasingWidth As Single = 0
                    Dim SillCasingWidth As Single = 0

                    'Custom Casing variables
                    Dim IsCustomCasing As Boolean = False
                    ' Custom casing profile values, filled only when IsCustomCasing is set. The
                    ' profile width or UD offset later replaces the casing reveal.
                    Dim CustomCasingProfileProjection As Single = 0
                    Dim CustomCasingProfileThickness As Single = 0
                    Dim CustomCasingProfileWidth As Single = 0
                    Dim CustomCasingProfileUDOffset As Single = 0
                    'Custom Back Band variables
                    Dim IsCustomBackBand As Boolean = False
                    ' Of the custom back band values, only the UD offset is used later, as the
                    ' amount added to each side, the top and possibly the bottom.
                    Dim CustomBackBandProfileProjection As Single = 0
                    Dim CustomBackBandProfileThickness As Single = 0
                    Dim CustomBackBandProfileWidth As Single = 0
                    Dim CustomBackBandProfileUDOffset As Single = 0
                    'Custom Sill Nosing varables
                    Dim IsCustomSillNosing As Boolean = False
                    ' For custom sill nosing, only the width (for one series) or the UD offset
                    ' (for the other) reaches the bottom offset.
                    Dim CustomSillNosingProfileProjection As Single = 0
                    Dim CustomSillNosingProfileThickness As Single = 0
                    Dim CustomSillNosingProfileWidth As Single = 0
                    Dim CustomSillNosingProfileUDOffset As Single = 0

                    ' All casing answers are read through the parent wrapping cast to VSAWrapping,
                    ' and every question read here lives in the "Casing-Jambs-Trim" group.
                    If SourceWindow.ParentWrapping IsNot Nothing Then
                        strSillNosing = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWindow.ParentWrapping, WeltaRia.VSAWrapping), "Casing-Jambs-Trim", "Sill Nosing", True, "")
                        strExtCasing = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWindow.ParentWrapping, WeltaRia.VSAWrapping), "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
                        strFlatCasingWidth = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWindow.ParentWrapping, WeltaRia.VSAWrapping), "Casing-Jambs-Trim", "Flat Casing Width", True, "")
                        strLeftSideCasingWidth = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWindow.ParentWrapping, WeltaRia.VSAWrapping), "Casing-Jambs-Trim", "Flat Casing Width for Left Side", True, "")
                        strRightSideCasingWidth = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWindow.ParentWrapping, WeltaRia.VSAWrapping), "Casing-Jambs-Trim", "Flat Casing Width for Right Side", True, "")
                        strHeadCasingWidth = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWindow.ParentWrapping, WeltaRia.VSAWrapping), "Casing-Jambs-Trim", "Flat Casing Width for Head", True, "")
                        strSillCasingWidth = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWindow.ParentWrapping, WeltaRia.VSAWrapping), "Casing-Jambs-Trim", "Flat Casing Width for Sill", True, "")
                        strExteriorJamb = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWindow.ParentWrapping, WeltaRia.VSAWrapping), "Casing-Jambs-Trim", "Casing All 4 Sides", True, "")
                        strExteriorCasingPlacement = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWindow.ParentWrapping, WeltaRia.VSAWrapping), "Casing-Jambs-Trim", "Casing Placement", True, "")
                        strExteriorMullPost = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWindow.ParentWrapping, WeltaRia.VSAWrapping), "Casing-Jambs-Trim", "Back Band", True, "")

                        ' The question group is fetched by name to reach each question's Visible
                        ' flag and numeric answer, which the back-end strings read above do not
                        ' give.
                        Dim CasingQuestionGroup As WeltaRia.QuestionGroup = SourceWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
                        If CasingQuestionGroup IsNot Nothing Then
                            ' Each width is taken only if its back-end string is non-empty and
                            ' both the question and its current answer are visible. A hidden
                            ' answer therefore leaves the width at zero even when a string was
                            ' read.
                            If strExtCasing <> "" Then
                                Dim ExtCasingQuestion As WeltaRia.Question = CasingQuestionGroup.Questions("Exterior Casing/Accessories")
                                If ExtCasingQuestion IsNot Nothing AndAlso ExtCasingQuestion.Visible AndAlso ExtCasingQuestion.CurrentAnswer IsNot Nothing AndAlso ExtCasingQuestion.CurrentAnswer.Visible Then
                                    ExtCasing = ExtCasingQuestion.CurrentAnswer.FloatValue
                                End If
                            End If
                            If strFlatCasingWidth <> "" Then
                                Dim FlatCasingWidthQuestion As WeltaRia.Question = CasingQuestionGroup.Questions("Flat Casing Width")
                                If FlatCasingWidthQuestion IsNot Nothing AndAlso FlatCasingWidthQuestion.Visible AndAlso FlatCasingWidthQuestion.CurrentAnswer IsNot Nothing AndAlso FlatCasingWidthQuestion.CurrentAnswer.Visible Then
                                    FlatCasingWidth = FlatCasingWidthQuestion.CurrentAnswer.FloatValue
                                End If
                            End If
                            If strLeftSideCasingWidth <> "" Then
                                Dim LeftSideCasingWidthQuestion As WeltaRia.Question = CasingQuestionGroup.Questions("Flat Casing Width for Left Side")
                                If LeftSideCasingWidthQuestion IsNot Nothing AndAlso LeftSideCasingWidthQuestion.Visible AndAlso LeftSideCasingWidthQuestion.CurrentAnswer IsNot Nothing AndAlso LeftSideCasingWidthQuestion.CurrentAnswer.Visible Then
                                    LeftSideCasingWidth = LeftSideCasingWidthQuestion.CurrentAnswer.FloatValue
                                End If
                            End If
                            If strRightSideCasingWidth <> "" Then
                                Dim RightSideCasingWidthQuestion As WeltaRia.Question = CasingQuestionGroup.Questions("Flat Casing Width for Right Side")
                                If RightSideCasingWidthQuestion IsNot Nothing AndAlso RightSideCasingWidthQuestion.Visible AndAlso RightSideCasingWidthQuestion.CurrentAnswer IsNot Nothing AndAlso RightSideCasingWidthQuestion.CurrentAnswer.Visible Then
                                    RightSideCasingWidth = RightSideCasingWidthQuestion.CurrentAnswer.FloatValue
                                End If
                            End If
                            If strHeadCasingWidth <> "" Then
                                Dim HeadCasingWidthQuestion As WeltaRia.Question = CasingQuestionGroup.Questions("Flat Casing Width for Head")
                                If HeadCasingWidthQuestion IsNot Nothing AndAlso HeadCasingWidthQuestion.Visible AndAlso HeadCasingWidthQuestion.CurrentAnswer IsNot Nothing AndAlso HeadCasingWidthQuestion.CurrentAnswer.Visible Then
                                    HeadCasingWidth = HeadCasingWidthQuestion.CurrentAnswer.FloatValue
                                End If
                            End If
                            If strSillCasingWidth <> "" Then
                                Dim SillCasingWidthQuestion As WeltaRia.Question = CasingQuestionGroup.Questions("Flat Casing Width for Sill")
                                If SillCasingWidthQuestion IsNot Nothing AndAlso SillCasingWidthQuestion.Visible AndAlso SillCasingWidthQuestion.CurrentAnswer IsNot Nothing AndAlso SillCasingWidthQuestion.CurrentAnswer.Visible Then
                                    SillCasingWidth = SillCasingWidthQuestion.CurrentAnswer.FloatValue
                                End If
                            End If
                            ' A custom casing counts only for two series, and not for sash-only or
                            ' frame-only configurations. All four profile questions must be
                            ' present, with a projection of at least zero and a positive thickness
                            ' and width.
                            If strExtCasing = "Custom Casing" Then
                                Dim CasingProfileQuestion As WeltaRia.Question = CasingQuestionGroup.Questions("Custom Exterior Casing Profile#")
                                If CasingProfileQuestion IsNot Nothing AndAlso CasingProfileQuestion.Visible AndAlso CasingProfileQuestion.CurrentStringValue.Length > 0 Then
                                    Dim CasingProjectionQuestion As WeltaRia.Question = CasingQuestionGroup.Questions("Custom Exterior Casing Profile Projection")
                                    Dim CasingThicknessQuestion As WeltaRia.Question = CasingQuestionGroup.Questions("Custom Exterior Casing Profile Thickness")
                                    Dim CasingWidthQuestion As WeltaRia.Question = CasingQuestionGroup.Questions("Custom Exterior Casing Profile Width")
                                    Dim CasingUDOffsetQuestion As WeltaRia.Question = CasingQuestionGroup.Questions("Custom Exterior Casing Profile UD Offset")
                                    If (SeriesName = "Heritage Series" Or SeriesName = "Ultra Series") _
                                        And Not (SourceWindow.ProductConfiguration = WeltaRia.ProductConfigurations.SashOnly Or SourceWindow.ProductConfiguration = WeltaRia.ProductConfigurations.FrameOnly) _
                                        AndAlso CasingProjectionQuestion IsNot Nothing AndAlso CasingThicknessQuestion IsNot Nothing _
                                        AndAlso CasingWidthQuestion IsNot Nothing AndAlso CasingUDOffsetQuestion IsNot Nothing _
                                        AndAlso CasingProjectionQuestion.CurrentFloatValue >= 0 AndAlso CasingThicknessQuestion.CurrentFloatValue > 0 _
                                        AndAlso CasingWidthQuestion.CurrentFloatValue > 0 Then
                                        ' One series accepts the profile outright. The other also
                                        ' needs a UD offset from zero up to, but not including,
                                        ' the width: width 4 with UD offset 3.5 is accepted, while
                                        ' UD offset 4 leaves IsCustomCasing False.
                                        If SeriesName = "Heritage Series" OrElse (CasingUDOffsetQuestion.CurrentFloatValue >= 0 AndAlso CasingUDOffsetQuestion.CurrentFloatValue < CasingWidthQuestion.CurrentFloatValue) Then
                                            IsCustomCasing = True
                                            CustomCasingProfileProjection = CasingProjectionQuestion.CurrentFloatValue
                                            CustomCasingProfileThickness = CasingWidthQuestion.CurrentFloatValue
                                            CustomCasingProfileWidth = CasingWidthQuestion.CurrentFloatValue
                                            ' Only the series that passed the UD check keeps its
                                            ' UD offset. For the other series it stays zero, and
                                            ' the profile width is used as the reveal instead.
                                            If SeriesName <> "Heritage Series" Then
                                                CustomCasingProfileUDOffset = CasingUDOffsetQuestion.CurrentFloatValue
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            ' The back band answer is held in strExteriorMullPost. A custom back
                            ' band uses the same series and configuration filter as custom casing,
                            ' but both series check the UD offset, and here the offset may equal
                            ' the width.
                            If strExteriorMullPost = "Custom Back Band" Then
                                Dim BackBandProfileQuestion As WeltaRia.Question = CasingQuestionGroup.Questions("Custom Back Band Profile#")
                                If BackBandProfileQuestion IsNot Nothing AndAlso BackBandProfileQuestion.Visible AndAlso BackBandProfileQuestion.CurrentStringValue.Length > 0 Then
                                    Dim BackBandProjectionQuestion As WeltaRia.Question = CasingQuestionGroup.Questions("Custom Back Band Profile Projection")
                                    Dim BackBandThicknessQuestion As WeltaRia.Question = CasingQuestionGroup.Questions("Custom Back Band Profile Thickness")
                                    Dim BackBandWidthQuestion As WeltaRia.Question = CasingQuestionGroup.Questions("Custom Back Band Profile Width")
                                    Dim BackBandUDOffsetQuestion As WeltaRia.Question = CasingQuestionGroup.Questions("Custom Back Band Profile UD Offset from Casing")
                                    If (SeriesName = "Heritage Series" Or SeriesName = "Ultra Series") _
                                        And Not (SourceWindow.ProductConfiguration = WeltaRia.ProductConfigurations.SashOnly Or SourceWindow.ProductConfiguration = WeltaRia.ProductConfigurations.FrameOnly) _
                                        AndAlso BackBandProjectionQuestion IsNot Nothing AndAlso BackBandThicknessQuestion IsNot Nothing _
                                        AndAlso BackBandWidthQuestion IsNot Nothing AndAlso BackBandUDOffsetQuestion IsNot Nothing _
                                        AndAlso BackBandProjectionQuestion.CurrentFloatValue >= 0 AndAlso BackBandThicknessQuestion.CurrentFloatValue > 0 _
                                        AndAlso BackBandWidthQuestion.CurrentFloatValue > 0 AndAlso BackBandUDOffsetQuestion.CurrentFloatValue >= 0 _
                                        AndAlso BackBandUDOffsetQuestion.CurrentFloatValue <= BackBandWidthQuestion.CurrentFloatValue Then
                                        IsCustomBackBand = True
                                        CustomBackBandProfileProjection = BackBandProjectionQuestion.CurrentFloatValue
                                        CustomBackBandProfileThickness = BackBandWidthQuestion.CurrentFloatValue
                                        CustomBackBandProfileWidth = BackBandWidthQuestion.CurrentFloatValue
                                        CustomBackBandProfileUDOffset = BackBandUDOffsetQuestion.CurrentFloatValue
                                    End If
                                End If
                            End If
                            ' Custom sill nosing is validated like custom casing, including the
                            ' strict UD offset bound for the series that checks it; the thickness
                            ' is kept but not used further.
                            If strSillNosing = "Custom Sill Nosing" Then
                                Dim SillNosingProfileQuestion As WeltaRia.Question = CasingQuestionGroup.Questions("Custom Sill Nosing Profile#")
                                If SillNosingProfileQuestion IsNot Nothing AndAlso SillNosingProfileQuestion.Visible AndAlso SillNosingProfileQuestion.CurrentStringValue.Length > 0 Then
                                    Dim SillNosingProjectionQuestion As WeltaRia.Question = CasingQuestionGroup.Questions("Custom Sill Nosing Profile Projection")
                                    Dim SillNosingThicknessQuestion As WeltaRia.Question = CasingQuestionGroup.Questions("Custom Sill Nosing Profile Thickness")
                                    Dim SillNosingWidthQuestion As WeltaRia.Question = CasingQuestionGroup.Questions("Custom Sill Nosing Profile Width")
                                    Dim SillNosingUDOffsetQuestion As WeltaRia.Question = CasingQuestionGroup.Questions("Custom Sill Nosing Profile UD Offset")
                                    If (SeriesName = "Heritage Series" Or SeriesName = "Ultra Series") _
                                        And Not (SourceWindow.ProductConfiguration = WeltaRia.ProductConfigurations.SashOnly Or SourceWindow.ProductConfiguration = WeltaRia.ProductConfigurations.FrameOnly) _
                                        AndAlso SillNosingProjectionQuestion IsNot Nothing AndAlso SillNosingThicknessQuestion IsNot Nothing _
                                        AndAlso SillNosingWidthQuestion IsNot Nothing AndAlso SillNosingUDOffsetQuestion IsNot Nothing _
                                        AndAlso SillNosingProjectionQuestion.CurrentFloatValue >= 0 AndAlso SillNosingThicknessQuestion.CurrentFloatValue > 0 _
                                        AndAlso SillNosingWidthQuestion.CurrentFloatValue > 0 Then
                                        If SeriesName = "Heritage Series" OrElse (SillNosingUDOffsetQuestion.CurrentFloatValue >= 0 AndAlso SillNosingUDOffsetQuestion.CurrentFloatValue < SillNosingWidthQuestion.CurrentFloatValue) Then
                                            IsCustomSillNosing = True
                                            CustomSillNosingProfileProjection = SillNosingProjectionQuestion.CurrentFloatValue
                                            CustomSillNosingProfileThickness = SillNosingThicknessQuestion.CurrentFloatValue
                                            CustomSillNosingProfileWidth = SillNosingWidthQuestion.CurrentFloatValue
                                            If SeriesName <> "Heritage Series" Then
                                                CustomSillNosingProfileUDOffset = SillNosingUDOffsetQuestion.CurrentFloatValue
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' These four become the left, right, top and bottom offsets. Despite their
                    ' names, SillCasingOffset ends up as the top offset and SillOffset as the
                    ' bottom.
                    Dim LeftSideCasingOffset As Single = 0
                    Dim RightSideCasingOffset As Single = 0
                    Dim SillCasingOffset As Single = 0
                    Dim SillOffset As Single = 0

                    'this will deal with Latitude Sliding Window, 5 tips, fix for task 2332
                    If LiftAndSlide Then
                        ' Lift-and-slide sides come from GetLSSideOffsetsUD with a 0.5 top. These
                        ' are only starting values, which a recognised casing answer below
                        ' overwrites.
                        GetLSSideOffsetsUD(SourceWindowset, LeftSideCasingOffset, RightSideCasingOffset)
                        SillCasingOffset = 0.5
                        SillOffset = 0
                    End If
                    'Multi-slide offset Fix: Proe 4108
                    If MultiSlide Then
                        ' Multi-slide units start with sides from GetMSSideOffsetsUD and a
                        ' negative top of -0.359375. A casing answer can replace that top, and a
                        ' back band can raise it.
                        GetMSSideOffsetsUD(SourceWindowset, LeftSideCasingOffset, RightSideCasingOffset)
                        SillCasingOffset = -0.359375
                        SillOffset = 0
                    End If

                    ' Per-side casing reveals. All four share one value unless per-side widths are
                    ' requested.
                    Dim LeftSideRevealEXT As Single = 0
                    Dim RightSideRevealEXT As Single = 0
                    Dim HeadRevealEXT As Single = 0
                    Dim SillRevealEXT As Single = 0

                    ' With no exterior casing answer the reveals stay zero, and the casing step
                    ' further down is skipped, leaving the starting offsets.
                    If strExtCasing <> "" Then

                        'This will be casing width
                        Dim RevealEXT As Single = 0.0
                        ' The reveal starts as the visible casing answer's numeric value. It may
                        ' then be replaced by a series override, the custom profile or the flat
                        ' casing width, in that order, with the last applicable one winning.
                        RevealEXT = ExtCasing

                        ' Three series use fixed reveals for particular brickmould or flat casing
                        ' choices in place of the answer value.
                        If SeriesName = "Latitude Series" And (strExtCasing = "3 1/2"" Brickmould" Or strExtCasing = "3 1/2"" Flat Casing") Then
                            RevealEXT = 3.34375
                        ElseIf SeriesName = "Forgent Series" And (strExtCasing = "3 1/2"" Brickmould" Or strExtCasing = "3 1/2"" Flat Casing") Then
                            RevealEXT = 3.296875
                        ElseIf SeriesName = "Windquest Series" And strExtCasing = "2"" Brickmould" Then
                            RevealEXT = 1.59375
                        End If
                        ' Negative answer values are clamped to zero. The custom and flat-width
                        ' replacements after this line are not clamped.
                        If RevealEXT < 0 Then RevealEXT = 0
                        If strExtCasing = "Custom Casing" Then 'CODE ADDED FOR REQ/BUG LOG 12362 TO HANDLE PK.433 REGRESSION 
                            ' An accepted custom casing supplies its profile width for one series
                            ' and its UD offset for the other. A custom casing that was not
                            ' accepted keeps the value from above.
                            If IsCustomCasing Then
                                If SeriesName = "Heritage Series" Then
                                    RevealEXT = CustomCasingProfileWidth
                                Else
                                    RevealEXT = CustomCasingProfileUDOffset
                                End If
                            End If
                        End If
                        'CODE ADDED task# 11141
                        'load Left and Right Head casing width
                        If ((strExtCasing = "Special Width Flat Casing") Or (strExtCasing = "Specify Flat Casing Width per Side")) And Not (strFlatCasingWidth = "") Then
                            RevealEXT = FlatCasingWidth
                        End If

                        ' All four sides share the reveal; for example, a 3.5 casing gives 3.5
                        ' left, right, head and sill before the standard reveal is subtracted.
                        LeftSideRevealEXT = RevealEXT
                        RightSideRevealEXT = RevealEXT
                        HeadRevealEXT = RevealEXT
                        SillRevealEXT = RevealEXT
                        'Load each side width if multi side 
                        If strExtCasing = "Specify Flat Casing Width per Side" AndAlso strFlatCasingWidth = "" Then
                            LeftSideRevealEXT = LeftSideCasingWidth
                            RightSideRevealEXT = RightSideCasingWidth
                            HeadRevealEXT = HeadCasingWidth
                            SillRevealEXT = SillCasingWidth
                        End If
                    End If
                    'sill nosing
                    If strSillNosing <> "" Then

                        'determine the sill nosing subtype
                        Dim strSubType1 As String = ""
                        ' The subtype is the first match in this chain, so order matters. A
                        ' non-vinyl unit of one series always gets Nose11, even if it is an
                        ' inswing casement. A transom whose model has one model word and a "Direct
                        ' Set" frame gets Nose13 before the broader Nose10 test.
                        If Not C_IsVinyl Then
                            If SeriesName = "Ultra Series" _
                                Or (SeriesName = "VistaLuxe Collection" And ComplementaryProducts) Then
                                strSubType1 = "Nose11"
                            ElseIf InswingFrenchCasement Or InswingCasementWindow Then
                                strSubType1 = "Nose4"
                            ElseIf DoubleSingleHungTransom And Majesta And UnitFrameTypeString = "Direct Set" Then
                                strSubType1 = "Nose13"
                            ElseIf DoubleSingleHungTransom And (Magnum Or Majesta) Then
                                strSubType1 = "Nose10"
                            ElseIf Magnum Then
                                strSubType1 = "Nose5"
                            ElseIf Majesta Then
                                strSubType1 = "Nose12"
                            ElseIf (SwingingDoorTransom And Outswing) Or SlidingDoorTransom Then
                                strSubType1 = "Nose7"
                            ElseIf ((SwingingDoorTransom And Inswing) Or DoubleSingleHungTransom) And (RadiusHead Or DirectSet) Then
                                strSubType1 = "Nose8"
                            ElseIf (SwingingDoorTransom And Inswing) Or DoubleSingleHungTransom Then
                                strSubType1 = "Nose9"
                            ElseIf OldWorld Then
                                strSubType1 = "Nose6"
                            ElseIf DoubleHungWindow Or SingleHungWindow Or DoubleSingleHungStudio Or DoubleSlider Or V_IsTripleSlider Then
                                strSubType1 = "Nose3"
                            Else
                                strSubType1 = "Nose1"
                            End If
                        Else
                            ' Every vinyl unit uses Nose2, whatever its family or series.
                            strSubType1 = "Nose2"
                        End If
                        ' A validated custom nosing replaces the standard lookup. Otherwise the
                        ' standard value is looked up for the subtype, which the chain above
                        ' always sets.
                        If strSillNosing = "Custom Sill Nosing" And IsCustomSillNosing Then
                            'set entries for lambs tongue...
                            If SeriesName = "Heritage Series" Then
                                ' For one series the subtype selects a negative base that the
                                ' profile width raises, clamped at zero. For example, Nose3 with
                                ' width 1.25 gives -0.875 + 1.25 = 0.375, while width 0.5 gives
                                ' -0.375 and becomes 0.
                                Select Case strSubType1
                                    Case "Nose4" : SillOffset = -0.773
                                    Case "Nose13" : SillOffset = -0.90625
                                    Case "Nose10" : SillOffset = -0.625
                                    Case "Nose5" : SillOffset = -0.951
                                    Case "Nose12" : SillOffset = -0.68
                                    Case "Nose7" : SillOffset = -0.65625
                                    Case "Nose8" : SillOffset = -0.875
                                    Case "Nose9" : SillOffset = -0.76
                                    Case "Nose6" : SillOffset = -0.943
                                    Case "Nose3" : SillOffset = -0.875
                                    Case Else : SillOffset = -0.65625
                                End Select
                                SillOffset += CustomSillNosingProfileWidth
                                If SillOffset < 0 Then SillOffset = 0
                            Else
                                ' The other series takes the profile's UD offset directly as the
                                ' bottom offset, without any base or clamp.
                                SillOffset = CustomSillNosingProfileUDOffset
                            End If
                        ElseIf strSubType1 <> "" Then
                            ' The lookup key is a short series word for two series and "-" for
                            ' every other series.
                            Dim SeriesNameToLookup As String = "-"
                            If SeriesName = "Windquest Series" Then
                                SeriesNameToLookup = "Windquest"
                            ElseIf SeriesName = "Forgent Series" Then
                                SeriesNameToLookup = "Forgent"
                            End If
                            ' PK_LookupAttribute gets the window, a fixed key, the subtype, the
                            ' series key and the nosing answer. Only a non-empty numeric result is
                            ' used; anything else leaves the bottom offset at its starting value.
                            Dim StandardSillNosingValueString As String = PK_LookupAttribute(SourceWindow, "151", strSubType1, SeriesNameToLookup, strSillNosing)
                            If StandardSillNosingValueString <> String.Empty AndAlso IsNumeric(StandardSillNosingValueString) Then
                                SillOffset = CType(StandardSillNosingValueString, Single)
                                ' The shift is added only to a positive looked-up value, so 0.5
                                ' becomes 0.53125 when HalfInchOperatorFlag is set. Zero and
                                ' negative values are left as they are.
                                If SillOffset > 0 And HalfInchOperatorFlag Then
                                    ' only handle addition when prerequisites are met...
                                    ' premise here is that the value will normally be greater than zero...
                                    SillOffset += 0.03125
                                End If
                            End If
                        End If
                    End If

                    'standard reveals are only used for Heritage
                    Dim StandardSideRevealForWindow As Single = 0
                    Dim StandardHeadRevealForWindow As Single = 0
                    If SeriesName = "Heritage Series" Then
                        StandardSideRevealForWindow = CSSharedFunctions.CustomValue("ReturnStandardSideRevealForWindow", SourceWindow.ParentCommon, SourceWindow)
                        StandardHeadRevealForWindow = CSSharedFunctions.CustomValue("ReturnStandardHeadRevealForWindow", SourceWindow.ParentCommon, SourceWindow)
                    End If

                    ' Set when the bottom takes a casing value below, so the raised-unit step
                    ' later does not overwrite that bottom value.
                    Dim TurnOffHalfInchOperator As Boolean = False
                    ' Casing applies for any non-custom casing answer, or for a custom casing that
                    ' passed validation. A custom casing that was not accepted leaves the starting
                    ' offsets untouched.
                    If (strExtCasing <> "Custom Casing" And strExtCasing <> "") _
                        Or (strExtCasing = "Custom Casing" And IsCustomCasing) Then
                        ' Each side becomes the reveal minus the standard reveal, so reveal 3.5
                        ' and standard 0.5 give 3.0. The exception is a positive standard reveal
                        ' meeting a zero reveal, which keeps the earlier value.
                        If Not (StandardSideRevealForWindow > 0 And LeftSideRevealEXT = 0) Then
                            LeftSideCasingOffset = LeftSideRevealEXT - StandardSideRevealForWindow
                        End If
                        If Not (StandardSideRevealForWindow > 0 And RightSideRevealEXT = 0) Then
                            RightSideCasingOffset = RightSideRevealEXT - StandardSideRevealForWindow
                        End If
                        If Not (StandardHeadRevealForWindow > 0 And HeadRevealEXT = 0) Then
                            ' The head reveal becomes the top offset. The bottom takes a casing
                            ' value only when casing runs on all four sides, the frame is a square
                            ' or door contour, or the placement answer includes the sill. A "J"
                            ' Channel casing also qualifies on a unit that is neither an exterior
                            ' door, a floor-sill window nor a sliding door.
                            SillCasingOffset = HeadRevealEXT - StandardHeadRevealForWindow
                            If strExteriorJamb = "Yes" Or SquareFullFrame _
                            Or strExteriorCasingPlacement = "No Head Casing - Sides and Sill" _
                            Or strExteriorCasingPlacement = "Head, Sides, and Sill" _
                            Or (strExtCasing = """J"" Channel" And Not ExteriorDoor And Not WindowWithFloorSill And Not SlidingDoor) Then
                                'No head casing + t2t
                                If Not (StandardHeadRevealForWindow > 0 And SillRevealEXT = 0) Then
                                    SillOffset = SillRevealEXT - StandardHeadRevealForWindow
                                End If
                                ' For example, a sill reveal of 3.5 with the flag set gives a
                                ' bottom offset of 3.53125.
                                If SillOffset > 0 And HalfInchOperatorFlag Then     'when we get here, add 0.03125 if needed
                                    SillOffset += 0.03125
                                End If
                                TurnOffHalfInchOperator = True 'turns off the operator shift in the floor plan check below
                            End If
                        End If
                    End If

                    'Backside checklist added for Bug PK 722.
                    'Check the No Head Casing - Sides and Sill t+t , Head, Sides and Sill only when back band is yes
                    If (strExteriorMullPost.Contains("Yes") Or strExteriorMullPost = "Custom Back Band") AndAlso Not (strExtCasing = "Custom Casing" And Not IsCustomCasing) Then
                        ' A standard back band adds 0.75, while a custom back band adds its UD
                        ' offset, which stays zero if the profile was not accepted.
                        Dim NoHeadCasingTipToTipOffsetSingle As Single = 0.75
                        If strExteriorMullPost = "Custom Back Band" Then
                            NoHeadCasingTipToTipOffsetSingle = CustomBackBandProfileUDOffset
                        End If
                        ' A custom back band that was not accepted clears the sides and top to
                        ' zero instead of adding to them, discarding any casing offsets computed
                        ' above.
                        If strExteriorMullPost = "Custom Back Band" AndAlso Not IsCustomBackBand Then
                            LeftSideCasingOffset = 0
                            RightSideCasingOffset = 0
                            SillCasingOffset = 0
                        Else
                            ' For example, a casing reveal of 3.5 with a standard back band gives
                            ' 4.25 on each side and at the top.
                            LeftSideCasingOffset += NoHeadCasingTipToTipOffsetSingle
                            RightSideCasingOffset += NoHeadCasingTipToTipOffsetSingle
                            SillCasingOffset += NoHeadCasingTipToTipOffsetSingle
                        End If
                        'Add the back band to t2T measurements for No Head Casing - Sides and Sill & Bath set up for headcasing options
                        If (strExteriorJamb = "Yes" Or SquareFullFrame _
                            Or strExteriorCasingPlacement = "No Head Casing - Sides and Sill" _
                            Or strExteriorCasingPlacement = "Head, Sides, and Sill") Then
                            ' The bottom gains the back band only under the sill-casing conditions
                            ' above, minus the "J" Channel case. A custom back band that was not
                            ' accepted zeroes the bottom.
                            If strExteriorMullPost = "Custom Back Band" AndAlso Not IsCustomBackBand Then
                                SillOffset = 0
                            Else
                                SillOffset += NoHeadCasingTipToTipOffsetSingle
                            End If
                        End If
                    End If

                    '****************************************************************************
                    ' units raised above the floor take the head casing offset at the sill
                    Dim CurrentFloorHeight As Single = CSSharedFunctions.CustomValue("ReturnFloorYCoordinate", SourceWindow.ParentCommon, SourceWindow)
                    ' A unit whose StartY is above the floor Y from CustomValue, and not equal to
                    ' it by SinglesAreEqual, takes the top offset as its bottom offset. This does
                    ' not happen when the bottom already took a casing value or the unit is a door
                    ' or a floor-sill window.
                    If Not SinglesAreEqual(SourceWindow.StartY, CurrentFloorHeight) _
                    And SourceWindow.StartY > CurrentFloorHeight _
                    And Not TurnOffHalfInchOperator And Not IsDoor And Not WindowWithFloorSill Then
                        ' This copies the top value before the no-head-casing and drip cap steps
                        ' below change it, so the bottom keeps the earlier top value.
                        SillOffset = SillCasingOffset
                        If SillOffset > 0 And HalfInchOperatorFlag Then     'when we get here, add 0.03125 if needed
                            SillOffset += 0.03125
                        End If
                    End If

                    'remove the sill casing offset if the sill casing is removed, task 495
                    If LiftAndSlide = False AndAlso strExteriorCasingPlacement.Contains("No Head Casing") = True Then
                        SillCasingOffset = 0
                    End If
                    'Winquest/Latitude
                    'Added for Task#    10606
                    'Added for Task#    11150
                    If SeriesName = "Latitude Series" Or SeriesName = "Windquest Series" Then
                        ' For two series, a needed vinyl drip cap adds 0.25 to the top. Because
                        ' this runs after the clearing above, such a unit can end with a top of
                        ' exactly 0.25.
                        If CSSharedFunctions.CC_IsVinylDripCapNeeded(SourceWindow) = True Then
                            SillCasingOffset = SillCasingOffset + 0.25
                        End If
                    End If

                    '****************************************************************************

                    'PK 4639 task
                    If SourceWindow.ParentWrapping Is Nothing Then
                        '****************************************************************************
                        ' split any extra tip-to-tip size evenly between the sides...
                        Dim WSDimension As Dimension
                        ' Without a parent wrapping there are no casing answers, so a stored
                        ' tip-to-tip width larger than the windowset width is split evenly between
                        ' the sides. For example, 40 against a windowset width of 36 gives 2 on
                        ' each side. This runs only when both side offsets are still zero.
                        WSDimension = SourceWindowset.Dimensions("TipToTip Width")
                        If WSDimension IsNot Nothing _
                        AndAlso WSDimension.Value > 0 _
                        AndAlso LeftSideCasingOffset = 0 AndAlso RightSideCasingOffset = 0 Then
                            Dim extra As Single = CType(WSDimension.Value - SourceWindowset.Width, Single)
                            If extra > 0 Then LeftSideCasingOffset = extra / 2 : RightSideCasingOffset = extra / 2
                        End If
                        ' Height works the same way, but only when the top and bottom are both
                        ' zero, and the extra is split between them: 30 against a height of 28
                        ' gives 1 each.
                        WSDimension = SourceWindowset.Dimensions("TipToTip Height")
                        If WSDimension IsNot Nothing _
                        AndAlso WSDimension.Value > 0 _
                        AndAlso SillCasingOffset = 0 AndAlso SillOffset = 0 Then
                            Dim extra As Single = CType(WSDimension.Value - SourceWindowset.Height, Single)
                            If extra > 0 Then
                                SillCasingOffset = extra / 2
                                SillOffset = extra / 2
                            End If
                        End If
                    End If

                    ' Top and bottom come from the variables named for the sill casing and the
                    ' sill, respectively.
                    offsets.LeftSideOffset = LeftSideCasingOffset
                    offsets.RightSideOffset = RightSideCasingOffset
                    offsets.TopOffset = SillCasingOffset
                    offsets.BottomOffset = SillOffset

            End Select

            'task #461: Added a check if it is a tilt slide door, if it is then a quesiton will determine if it is added to the tip to tip
            If TiltSlideDoor And (CurrentTipToTipMeasurement = WeltaRia.TipToTipTypes.RoughOpening Or CurrentTipToTipMeasurement = WeltaRia.TipToTipTypes.Daylite) Then
                ' Tilt-slide doors add 0.78125 to the top, the bottom or both according to the
                ' Frame Extension answer. This applies to both measurement types, after every
                ' other adjustment.
                Dim strExtensionJamb As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWindow.ParentWrapping, WeltaRia.VSAWrapping), "Casing-Jambs-Trim", "Frame Extension", True, "")
                If strExtensionJamb = "Head Only" Or strExtensionJamb = "Head and Sill" Then
                    offsets.TopOffset = offsets.TopOffset + 0.78125
                End If
                If strExtensionJamb = "Sill Only" Or strExtensionJamb = "Head and Sill" Then
                    offsets.BottomOffset = offsets.BottomOffset + 0.78125
                End If
            End If

            ' The final offsets are stored into windowset dimensions named from the enum member
            ' name, such as "RoughOpening Left Offset", and a missing dimension is skipped. These
            ' stored values are what the bypass path reads back.
            Dim WSDim As Dimension = Nothing
            If SourceWindowset IsNot Nothing Then
                WSDim = SourceWindowset.Dimensions(String.Format("{0} {1} Offset",
                                                                 CurrentTipToTipMeasurement.ToString(),
                                                                 "Left"))
                If WSDim IsNot Nothing Then WSDim.Value = CType(offsets.LeftSideOffset, Single)

                WSDim = SourceWindowset.Dimensions(String.Format("{0} {1} Offset",
                                                                 CurrentTipToTipMeasurement.ToString(),
                                                                 "Right"))
                If WSDim IsNot Nothing Then WSDim.Value = CType(offsets.RightSideOffset, Single)

                WSDim = SourceWindowset.Dimensions(String.Format("{0} {1} Offset",
                                                                 CurrentTipToTipMeasurement.ToString(),
                                                                 "Top"))
                If WSDim IsNot Nothing Then WSDim.Value = CType(offsets.TopOffset, Single)

                WSDim = SourceWindowset.Dimensions(String.Format("{0} {1} Offset",
                                                                 CurrentTipToTipMeasurement.ToString(),
                                                                 "Bottom"))
                If WSDim IsNot Nothing Then WSDim.Value = CType(offsets.BottomOffset, Single)

            End If
        Else

            '***************************************************************************
            ' if in wrapmode, properly set offsets based upon existing WS values...
            If SourceWindowset IsNot Nothing Then
                ' Bypass path: no classification is done, and each side is copied from its stored
                ' dimension. A side with no matching dimension keeps the value New OffsetSettings
                ' gave it.
                Dim WSDim As Dimension = Nothing
                WSDim = SourceWindowset.Dimensions(String.Format("{0} {1} Offset",
                                                                 CurrentTipToTipMeasurement.ToString(),
                                                                 "Left"))
                If WSDim IsNot Nothing Then offsets.LeftSideOffset = CType(WSDim.Value, Single)

                WSDim = SourceWindowset.Dimensions(String.Format("{0} {1} Offset",
                                                                 CurrentTipToTipMeasurement.ToString(),
                                                                 "Right"))
                If WSDim IsNot Nothing Then offsets.RightSideOffset = CType(WSDim.Value, Single)

                WSDim = SourceWindowset.Dimensions(String.Format("{0} {1} Offset",
                                                                 CurrentTipToTipMeasurement.ToString(),
                                                                 "Top"))
                If WSDim IsNot Nothing Then offsets.TopOffset = CType(WSDim.Value, Single)

                WSDim = SourceWindowset.Dimensions(String.Format("{0} {1} Offset",
                                                                 CurrentTipToTipMeasurement.ToString(),
                                                                 "Bottom"))
                If WSDim IsNot Nothing Then offsets.BottomOffset = CType(WSDim.Value, Single)

            End If

        End If

        '***************************************************************************
        ' return the derived offset values to the calling routine...
        Return offsets


    End Function


End Class 'WindowDimensionLogic
